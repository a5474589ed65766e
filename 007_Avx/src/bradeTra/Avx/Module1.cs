/*
 * Bridges unmanaged callers and a WCF duplex channel. The Module1 functions create a Server or
 * Client, store it in the Instance holders, and pass command structs to it, returning -1000 when
 * nothing has been opened yet. On the host, AvxCommand records each client's callback channel and
 * sends every ServerAction to one of six unmanaged function pointers chosen by slot. Callbacks
 * turns a stored unmanaged pointer into a delegate for calls that come back to a client. Failures
 * become -1000, with a message box only while _showMessage is 1.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.ServiceModel;
using bradeTra.Avx;

internal partial class Module1
{
	// Message boxes show only while this is 1; bradeTra_RunServerAsService(1) turns them off.
	internal static int _showMessage = 1;

	internal unsafe static int Jet32InterfaceCB(solrevo_WcfCallbackStruct* cmd, int clientId)
	{
		return 0;
	}

	/// <summary>
	/// Returns true only if Start and the wait of up to 3000 ms for the process to go idle both
	/// finish without throwing; any exception returns false.
	/// </summary>
	internal static bool solrevo_RunProg(string prog, string args, int action)
	{
		bool flag = false;
		try
		{
			using Process process = new Process();
			process.StartInfo.FileName = prog;
			process.StartInfo.Arguments = args;
			process.StartInfo.UseShellExecute = false;
			process.Start();
			process.WaitForInputIdle(3000);
			flag = true;
		}
		catch (Exception ex)
		{
			if (_showMessage == 1)
			{
				System.Windows.Forms.MessageBox.Show(prog + args + "\n" + ex.Message);
			}
		}
		return flag;
	}

	internal static int IsNetTcpUri(string uri)
	{
		int result;
		if (uri.StartsWith("net.tcp:"))
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return result;
	}

	internal static void bradeTra_RunServerAsService(int action)
	{
		int num;
		// Only action 1 changes the flag, setting it to -100. Any other action stores the current
		// value again, so this function can never turn messages back on.
		if (action == 1)
		{
			num = -100;
		}
		else
		{
			num = _showMessage;
		}
		_showMessage = num;
	}

	internal static bool bradeTra_OpenServer(string uriName, string pipeName, nint p1, nint p2, nint p3, nint p4, nint p5, nint p6)
	{
		// Each call puts a new Server in Server.Instance.s1, and the close, call and get functions
		// use that instance afterwards.
		Server.Instance.s1 = new bradeTra.Avx.Server();
		return Server.Instance.s1.OpenHost(uriName, pipeName, p1, p2, p3, p4, p5, p6);
	}

	internal static bool bradeTra_OpenClient(string server, int port, string pipeName, int timeOut, IntPtr clientCallback)
	{
		Client.Instance.c1 = new bradeTra.Avx.Client();
		return Client.Instance.c1.OpenClient(server, port, pipeName, timeOut, clientCallback);
	}

	internal static int bradeTra_SetServerCallBack(string user, int serverSlot)
	{
		int result;
		// -1000 means no client has been opened. The same value also comes back from failed
		// callbacks, so callers can't tell the two cases apart.
		if (Client.Instance.c1 == null)
		{
			result = -1000;
		}
		else
		{
			result = Client.Instance.c1.SetServerCallBack(user, serverSlot);
		}
		return result;
	}

	internal static void bradeTra_CloseServer()
	{
		if (Server.Instance.s1 != null)
		{
			Server.Instance.s1.CloseHost();
		}
	}

	internal unsafe static int bradeTra_CallClient(solrevo_WcfCallbackStruct* cmd, int clientId)
	{
		int result;
		if (Server.Instance.s1 == null)
		{
			result = -1000;
		}
		else
		{
			// The same struct pointer goes to CallClient twice, once as an IntPtr and once as a
			// typed pointer.
			IntPtr cbAdress = (IntPtr)cmd;
			result = Server.Instance.s1.CallClient(cbAdress, cmd, clientId);
		}
		return result;
	}

	internal unsafe static int bradeTra_GetClient(solrevo_WcfCallbackStruct* cmd, int action)
	{
		int result;
		if (Server.Instance.s1 == null)
		{
			result = -1000;
		}
		else
		{
			result = Server.Instance.s1.GetClient(cmd, action);
		}
		return result;
	}

	internal static void bradeTra_CloseClient(int clientId)
	{
		if (Client.Instance.c1 != null)
		{
			Client.Instance.c1.CloseClient(clientId);
		}
	}

	internal unsafe static int bradeTra_CallServer(solrevo_WcfCallbackStruct* cmd, int serverSlot)
	{
		int result;
		if (Client.Instance.c1 == null)
		{
			result = -1000;
		}
		else
		{
			IntPtr clientAdress = (IntPtr)cmd;
			result = Client.Instance.c1.CallServer(clientAdress, cmd, serverSlot);
		}
		return result;
	}
}
namespace bradeTra.Avx
{
	public class Callbacks : ICallbacks
	{
		/// <summary>
		/// Must hold an unmanaged function pointer before MyCallbackFunction runs. It is turned
		/// into a MyAvxCallback delegate again on every call.
		/// </summary>
		public IntPtr m_pClientUnmanagedAdress;

		public virtual int MyCallbackFunction(ref byte[] Values, int clientId)
		{
			int result;
			try
			{
				result = ((MyAvxCallback)Marshal.GetDelegateForFunctionPointer(m_pClientUnmanagedAdress, typeof(MyAvxCallback))).Invoke(Values, clientId);
			}
			catch (Exception ex)
			{
				result = -1000;
				if (Module1._showMessage == 1)
				{
					System.Windows.Forms.MessageBox.Show(ex.Message);
				}
			}
			return result;
		}
	}
	public class ClientCallBacks
	{
		public int Id;
		public int serverSlot;
		public string User;
		public ICallbacks cb;
	}

	/// <summary>
	/// With a single instance and single concurrency, one AvxCommand serves every session and
	/// handles one call at a time. That is the only thing that orders access to m_ClientId and the
	/// list.
	/// </summary>
	[ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single)]
	public class AvxCommand : IAvxCommand
	{
		public int m_ClientId;

		public List<ClientCallBacks> m_ClientCallBacks;

		public nint m_pServerUnmanagedAdress1;

		public nint m_pServerUnmanagedAdress2;

		public nint m_pServerUnmanagedAdress3;

		public nint m_pServerUnmanagedAdress4;

		public nint m_pServerUnmanagedAdress5;

		public nint m_pServerUnmanagedAdress6;

		public virtual int ServerTestCall()
		{
			return 1;
		}

		public virtual int InitServerCallbacks(string user, int serverSlot)
		{
			ICallbacks cb = OperationContext.Current.GetCallbackChannel<ICallbacks>();
			// The counter starts at the int default of 0, so the first registration gets id 1 and
			// the second gets id 2. m_ClientCallBacks must already be assigned.
			m_ClientId = m_ClientId + 1;
			m_ClientCallBacks.Add(new ClientCallBacks { Id = m_ClientId, serverSlot = serverSlot, User = user, cb = cb });
			return m_ClientId;
		}

		public virtual int ServerAction(ref byte[] Values, int serverSlot)
		{
			IntPtr intPtr = default(IntPtr);
			MyAvxCallback myAvxCallback = null;
			int result;
			try
			{
				// Slots 0 and 1 both use the first pointer. Any slot outside 0 to 6 returns -1000
				// at once, before any delegate is built.
				switch (serverSlot)
				{
				case 0:
				case 1:
					intPtr = m_pServerUnmanagedAdress1;
					break;
				case 2:
					intPtr = m_pServerUnmanagedAdress2;
					break;
				case 3:
					intPtr = m_pServerUnmanagedAdress3;
					break;
				case 4:
					intPtr = m_pServerUnmanagedAdress4;
					break;
				case 5:
					intPtr = m_pServerUnmanagedAdress5;
					break;
				case 6:
					intPtr = m_pServerUnmanagedAdress6;
					break;
				default:
					return -1000;
				}
				myAvxCallback = (MyAvxCallback)Marshal.GetDelegateForFunctionPointer(intPtr, typeof(MyAvxCallback));
				// The id passed on is m_ClientId, which is the most recently issued id, not the
				// caller's own.
				result = myAvxCallback(Values, m_ClientId);
			}
			catch (Exception ex)
			{
				result = -1000;
				if (Module1._showMessage == 1)
				{
					System.Windows.Forms.MessageBox.Show(ex.Message);
				}
			}
			return result;
		}

		public virtual int ExitServerCallbacks(int clientId)
		{
			int num = -1000;
			try
			{
				// Returning right after Remove means the loop never advances over the changed
				// list. An unknown id leaves num at -1000.
				foreach (ClientCallBacks current in m_ClientCallBacks)
				{
					if (current.Id == clientId)
					{
						m_ClientCallBacks.Remove(current);
						return clientId;
					}
				}
			}
			catch (Exception ex)
			{
				if (Module1._showMessage == 1)
				{
					System.Windows.Forms.MessageBox.Show(ex.Message);
				}
			}
			return num;
		}
	}
}
