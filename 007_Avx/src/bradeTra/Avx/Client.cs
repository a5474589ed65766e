/*
 * Opens a WCF duplex channel to an IAvxCommand service, over a named pipe or TCP as
 * Module1.IsNetTcpUri decides from the built address, with a Callbacks object carrying a native
 * address as the receiver of service calls. CallServer and SetServerCallBack both go through the
 * proxy that OpenClient creates, so OpenClient must succeed first. Failures are reported only
 * through return values (false, -1000, -1), plus a message box when Module1._showMessage is 1. The
 * static allDone event is shared by every instance for the TCP port probe.
 */
using System;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Runtime.InteropServices;
using System.ServiceModel.Description;
using System.Net.Security;
using System.Net.Sockets;
using System.Windows.Forms;

namespace bradeTra.Avx
{
    public class Client
    {
        /// <summary>
        /// Proxy from the last successful OpenClient; the calls below fail into their catch blocks
        /// while it is null.
        /// </summary>
        private IAvxCommand m_pipeProxy;
        private DuplexChannelFactory<IAvxCommand> m_pipeFactory;

        /// <summary>
        /// Receives service callbacks; a new one is made on each OpenClient call.
        /// </summary>
        private Callbacks m_Callback;

        void ShowMessage(string msg)
        {
            if (Module1._showMessage == 1)
            MessageBox.Show(msg);
        }

        /// <summary>
        /// Completes the probe connect started in OpenClient; a failed connect leaves the socket
        /// unconnected, which OpenClient reads as a closed port.
        /// </summary>
        static private void ConnectCallback1(IAsyncResult ar)
        {
            Exception ex = null;
            Socket client = null;
            try
            {

                // Retrieve the socket from the state object.  
                client = (Socket)ar.AsyncState;
                // Complete the connection.  
                client.EndConnect(ar);
            }
            catch (Exception e)
            {
                ex = e;
                if (Module1._showMessage == 1)
                    MessageBox.Show("ConnectCallback\n" + ex.Message);
            }
            // Signalled on success and failure alike, so the waiting OpenClient wakes at once
            // instead of running to its timeout.
            allDone.Set();
        }

        /// <summary>
        /// Returns true once a channel exists (and, if asked, the server answered a test call); any
        /// thrown exception ends in false.
        /// </summary>
        public bool OpenClient(string serverIn, int port, string PipeNameIn, int timeOut, IntPtr procaddr1)
        {
            string connect;
            try
            {
                Boolean testOpenServer = false;
                connect = null;
                // Aborting drops the previous factory and its channels before this client is
                // rebound.
                if (m_pipeFactory != null)
                    m_pipeFactory.Abort();   // an earlier connection of this client
                m_Callback = new Callbacks();
                m_Callback.m_pClientUnmanagedAdress = procaddr1;
                NetNamedPipeBinding pipeBind = null;
                NetTcpBinding tcpBind = null;
                EndpointAddress endPoint = null;

                // A negative timeout asks for a ServerTestCall after opening, e.g. -5000 sets the
                // flag and leaves 5000 ms for the TCP probe.
                if (timeOut < 0)
                {
                    testOpenServer = true;
                    timeOut = System.Math.Abs(timeOut);
                }


                connect = serverIn;
                if (port > 0)
                {
                    connect = serverIn + ":";
                    connect = connect + port.ToString();
                }
                connect = connect + PipeNameIn;

                endPoint = new EndpointAddress(connect);

                int isNetTcp = Module1.IsNetTcpUri(connect);

                if (isNetTcp == 0)
                {
                    pipeBind = new NetNamedPipeBinding();
                    // this allows unmanaged addresses to be pass
                    pipeBind.Security.Mode = NetNamedPipeSecurityMode.Transport;
                    pipeBind.Security.Transport.ProtectionLevel = ProtectionLevel.None;
                    // this sets it to 1 day which we need for debugging  (makes it similar to a MessageBox)
                    System.TimeSpan ts = new System.TimeSpan(24, 0, 0);
                    pipeBind.CloseTimeout = ts;
                    // this connects to the existing pipE! with the address set in argument PipeNameID
                    m_pipeFactory =
                        new DuplexChannelFactory<IAvxCommand>(
                        m_Callback,
                        pipeBind,
                        endPoint);
                }
                else
                if (isNetTcp == 1)
                {
                    tcpBind = new NetTcpBinding(SecurityMode.Transport);
                    tcpBind.Security.Transport.ProtectionLevel = ProtectionLevel.EncryptAndSign;
                    System.TimeSpan ts = new System.TimeSpan(24, 0, 0);
                    tcpBind.CloseTimeout = ts;
                   
                    m_pipeFactory =
                        new DuplexChannelFactory<IAvxCommand>(
                        m_Callback,
                        tcpBind,
                        endPoint);


                    // The raw-socket probe runs only for TCP with a non-zero timeout, to catch an
                    // unreachable port within that time rather than within WCF's own timeouts.
                    if (timeOut > 0)
                    {
                        //Async stuff  to see if remote server port is actually open - if remote, add a timeout in MyAvxSetup.dll
                        try
                        {
                            // Create a TCP/IP socket.  
                            AsyncCallback callback = new AsyncCallback(ConnectCallback1);

                            Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);

                            // Reset before connecting so a signal left from an earlier probe
                            // cannot end this wait early.
                            allDone.Reset();
                            socket.BeginConnect(serverIn, port, callback, socket);
                            // Both are required: the event may be set by a refused connect,
                            // leaving Connected false.
                            Boolean portOpen = allDone.WaitOne(timeOut, true) && socket.Connected;
                            // The probe socket only tests reachability and is closed whatever the
                            // result.
                            socket.Close();
                            if (!portOpen)
                            {
                                //Timed Out or refused==Cannot Open port
                                ShowMessage("OpenClient-AsyncWait->WaitOne InterNetwork Socket failed\n");
                                return (false);
                            }
                        }
                        catch (Exception e)
                        {
                            ShowMessage("OpenClient-AsyncWait Test for OpenPort\n" + e.Message);
                            return (false);
                        }
                    }
                
                }

                m_pipeProxy = m_pipeFactory.CreateChannel();
                if (testOpenServer == true)
                { 
                    try
                    {
                        // A round trip that throws here, e.g. no listener, turns into false
                        // instead of surfacing on the first real call.
                        m_pipeProxy.ServerTestCall();
                    }catch(Exception exa)
                    {
                        ShowMessage("OpenClient Server TestCall\n" + exa.Message);
                        return (false);
                    }
                }
            }
            catch (Exception ex)
            {
                string str = "OpenClient\n" + ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(str);
                return false;
            }
            return (true);
        }

        /// <summary>
        /// Moves exactly 552 bytes, the size of solrevo_WcfCallbackStruct, from data to the server
        /// and the returned bytes into cmd; returns the server's answer or -1000.
        /// </summary>
        unsafe public int CallServer(IntPtr data, solrevo_WcfCallbackStruct* cmd,int serverSlot)
        {
            Byte[] values = null;
            try
            {

                IntPtr pnt;
                Int32 memory = 552;

                values = new Byte[memory];
                
                System.Runtime.InteropServices.Marshal.Copy(data, values, 0, memory);

                // The array is passed by ref, so the server's reply replaces it; a reply shorter
                // than 552 bytes makes the copy back throw, giving -1000.
                Int32 answer = m_pipeProxy.ServerAction(ref values, serverSlot);
                pnt = (IntPtr)cmd;
                System.Runtime.InteropServices.Marshal.Copy(values, 0, pnt, memory);
                return (answer);
            }
            catch (Exception exl)
            {
                System.String str = exl.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(str);
                return (-1000);
            }                    
        }
       
        /// <summary>
        /// Asks the service to register this session's callbacks for user and slot; returns the id
        /// it hands out, or -1 when the call throws.
        /// </summary>
        public Int32 SetServerCallBack(String user, Int32 serverSlot)
        {
            Int32 serverId = -1;
            try
            {
                serverId = m_pipeProxy.InitServerCallbacks(user, serverSlot);

            }
            catch (System.Exception ex)
            {
                string str = ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(str);
                serverId = -1;
            }
            return serverId;
        }

        /// <summary>
        /// Static, so concurrent OpenClient probes on different instances share and can signal each
        /// other's wait.
        /// </summary>
        static System.Threading.ManualResetEvent allDone = new System.Threading.ManualResetEvent(false);  

    }
}
