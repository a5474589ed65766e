using System;
using System.Windows.Forms;

/// <summary>
/// Global entry points that native code can reach. Each holds one instance, created when its type
/// is first used.
/// </summary>
public class Server
{
    public static Server Instance => _instance;
    private static Server _instance = new Server();
    public bradeTra.Avx.Server s1;
}

public class Client
{
    public static Client Instance => _instance;
    private static Client _instance = new Client();
    public bradeTra.Avx.Client c1;
}

namespace ZALNOLIA
{
	/// <summary>
	/// This class creates and maintains a Stack and adds
	/// event handlers.
	/// </summary>
	internal class ModuleUninitializer : System.Collections.Stack
	{
		// Lock object for synchronizing protected members.
		static object @lock = new object();

		/// <summary>
		/// Singleton instance of the ModuleUninitializer class.
		/// </summary>
		/// 
		internal static ModuleUninitializer _ModuleUninitializer =
		  new ModuleUninitializer();

		/// <summary>
		/// Adds a new event handler declaration to the set.
		/// </summary>
		[System.Security.SecuritySafeCritical()]
		internal void AddHandler(System.EventHandler handler)
		{
			// Lock just this routine.
			bool lockTaken = false;
			// Prepares the finally block ahead of time so the lock release cannot fail for lack of
			// resources.
			System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
				// Use this instead of "lock" pattern.
				// Note: _ModuleUninitializer is shared DOMAIN-wide!!!

				// Declare a constrained execution region to ensure the lock is taken.
				System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

				// Lock just this routine.
				System.Threading.Monitor.Enter(@lock, ref lockTaken);

				// Prepare the delegate to be propagated between AppDomains.
				System.Runtime.CompilerServices.RuntimeHelpers.PrepareDelegate(handler);

				// The stack is enumerated newest-first, so handlers run in reverse order of
				// registration.
				this.Push(handler);
			}
			finally
			{
				// Release the lock only if we actually acquired it.
				if (lockTaken == true)
				{
					System.Threading.Monitor.Exit(@lock);
				}
			}
		}

		/// <summary>
		/// Explicit static constructor to tell .NET 
		/// not to mark type as beforefieldinit.
		/// </summary>
		[System.Security.SecurityCritical()]
		static ModuleUninitializer()
		{
		}

		/// <summary>
		/// Adds the domain event handlers.
		/// </summary>
		[System.Security.SecuritySafeCritical()]
		private ModuleUninitializer()
		{
			// Prepare the delegate to be propagated between AppDomains.
			System.EventHandler eventHandler = new System.EventHandler(SingletonDomainUnload);

			// Add the event handler to handle domain unloading/shutdown events.
			System.AppDomain.CurrentDomain.DomainUnload += eventHandler;
			// The same handler is attached to both events; when both are raised, the registered
			// handlers run more than once.
			System.AppDomain.CurrentDomain.ProcessExit += eventHandler;
		}

		/// <summary>
		/// Disposes of all of the event handlers in the Stack.
		/// This method is executed inside the Domain Unload event,
		/// and therefore MUST be ConstrainedExecutionRegion(CER)
		/// compliant.
		/// </summary>

		[System.Runtime.ConstrainedExecution.PrePrepareMethod(),
		System.Security.SecurityCritical()]
		private void SingletonDomainUnload(object source,
		  System.EventArgs arguments)
		{
			// Lock just this routine
			bool lockTaken = false;
			System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
				// Use this instead of "lock" pattern
				// Note: _ModuleUninitializer is shared DOMAIN-wide!!!

				// Declare a constrained execution region to ensure the lock is taken.
				System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();

				// Lock just this routine.
				System.Threading.Monitor.Enter(@lock, ref lockTaken);

				// If one handler throws, the remaining handlers do not run, although the lock is
				// still released.
				foreach (System.EventHandler eventHandler in this)
				{
					eventHandler(source, arguments);
				}
			}
			finally
			{
				// Release the lock only if we actually acquired it.
				if (lockTaken == true)
				{
					System.Threading.Monitor.Exit(@lock);
				}
			}
		}
	}
}
