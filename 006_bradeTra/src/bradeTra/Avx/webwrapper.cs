using System;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Runtime.InteropServices;

namespace bradeTra.Avx
{
    /// <summary>
    /// Hosts the command service and relays fixed-size command buffers from native code to
    /// connected clients through their callback channels.
    /// </summary>
    public class Server
    {
        AvxCommand m_avxCmd;   // service class
        ServiceHost m_host;

        void ShowMessage(string msg)
        {
            if (Module1._showMessage == 1)
                MessageBox.Show(msg);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public Boolean OpenHost(string UriName, string PipeName, nint p1, nint p2, nint p3, nint p4, nint p5, nint p6)
        {
            // A new service object is created on every call, so any previously registered client
            // callbacks are dropped; the previous host is closed.
            CloseHost();
            m_avxCmd = new AvxCommand();
            try
            {
                m_avxCmd.m_pServerUnmanagedAdress1 = p1; // Setting functionality delegate pointers
                m_avxCmd.m_pServerUnmanagedAdress2 = p2;
                m_avxCmd.m_pServerUnmanagedAdress3 = p3;
                m_avxCmd.m_pServerUnmanagedAdress4 = p4;
                m_avxCmd.m_pServerUnmanagedAdress5 = p5;
                m_avxCmd.m_pServerUnmanagedAdress6 = p6;
                m_avxCmd.m_ClientId = 0;
                m_avxCmd.m_ClientCallBacks = new List<Avx.ClientCallBacks>();

                // The service instance is passed in directly, so the host runs this single object
                // for all sessions.
                m_host = new ServiceHost(m_avxCmd, new Uri(UriName + "/" + PipeName));

                // Configure the service to open a named pipe endpoint
                NetNamedPipeBinding binding1 = null;
                NetTcpBinding binding2 = null;
                ServiceEndpoint ep = null;
                // Module1.IsNetTcpUri selects the transport: 0 gives a named pipe, 1 gives TCP; any other
                // value adds no endpoint and Open is still attempted.
                int isNetTcp = Module1.IsNetTcpUri(UriName);

                if (isNetTcp == 0) //local
                {
                    binding1 = new NetNamedPipeBinding();
                    binding1.Security.Mode = NetNamedPipeSecurityMode.Transport;
                    binding1.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.None;
                    // A 24-hour close timeout keeps shutdown from failing while a long-running
                    // call is still in progress.
                    TimeSpan closetimeout = new TimeSpan(24, 0, 0);
                    binding1.CloseTimeout = closetimeout;
                    ep = m_host.AddServiceEndpoint(typeof(IAvxCommand), binding1, PipeName);
                }
                else if (isNetTcp == 1) //network
                {
                    binding2 = new NetTcpBinding(SecurityMode.Transport);
                    binding2.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.EncryptAndSign;
                    TimeSpan closetimeout = new TimeSpan(24, 0, 0);
                    binding2.CloseTimeout = closetimeout;
                    ep = m_host.AddServiceEndpoint(typeof(IAvxCommand), binding2, PipeName);
                }

                // On failure the exception text, URI and pipe name are joined with '-' and false
                // is returned to the native caller.
                m_host.Open();
                return true;
            }
            catch (Exception ex)
            {
                string comma = "-", msg;
                msg = ex.Message + comma + UriName + comma + PipeName;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
                if (m_host != null)
                    m_host.Abort();
                return false;
            }
        }

        public void CloseHost()
        {
            try
            {
                if (m_host != null)
                    m_host.Close();
            }
            catch (Exception ex)
            {
                ShowMessage("CloseHost\n" + ex.Message);
                m_host.Abort();
            }
        }

        // delegate FUNCTION : caller c code
        // arg1 - data buffer
        // arg2 - command header
        // arg3 - client_id
        public unsafe int CallClient(IntPtr data, Avx.solrevo_WcfCallbackStruct* cmd, int clientId)
        {
            int ret = -1000, hold;
            IntPtr pt;
            byte[] values = null;

            hold = 0;
            try
            {
                int bfrsize = 552;
                values = new byte[bfrsize]; // equals the size of the buffer - 'solrevo_WcfCallbackStruct' + 'solrevo_FunctionBuffer'
                Marshal.Copy(data, values, 0, bfrsize);
                // A copy of the list, as a service call may remove a client meanwhile.
                foreach (var element in m_avxCmd.m_ClientCallBacks.ToArray())
                {
                    int client = element.Id;
                    // A clientId of -99 broadcasts to every registered callback; any other value
                    // stops at the first matching id.
                    if ((client == clientId) || (clientId == -99))
                    { //for specific client -or- broadcast
                        try
                        {
                            ret = element.cb.MyCallbackFunction(ref values, client);
                        }
                        catch (Exception ex) when (clientId == -99)
                        {
                            // a broadcast skips a client that cannot be reached and goes on
                            ShowMessage(ex.Message);
                            continue;
                        }
                        pt = (IntPtr)cmd;

                        // During a broadcast each client's reply overwrites the previous one, so
                        // cmd ends up holding the last client's buffer.
                        Marshal.Copy(values, 0, pt, bfrsize);
                        if (clientId != -99) return ret;
                        else
                        {
                            hold = hold + 1;
                            // In broadcast mode the return value is the number of clients reached,
                            // for example 3 after three callbacks. With none reached it stays -1000.
                            ret = hold;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                string msg;
                msg = ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
            }
            return ret;
        }

        // gets client user name
        // arg1 - callback command header
        public unsafe int GetClient(Avx.solrevo_WcfCallbackStruct* cmd, int action)
        {
            int ret = -1001;

            try
            {
                // action -1 returns number of clients
                // action >= 0 returns client by index

                if (action == -1)
                {
                    ret = m_avxCmd.m_ClientCallBacks.Count;
                }
                else if ((action >= 0) && (action < m_avxCmd.m_ClientCallBacks.Count))
                {
                    // now populate the callback structure
                    ClientCallBacks oCb = m_avxCmd.m_ClientCallBacks[action];
                    IntPtr ptr = Marshal.StringToHGlobalAnsi(oCb.User);
                    sbyte* source = (sbyte*)ptr;
                    sbyte* cursor = source;
                    // The distance is chosen so that each source address plus distance lands at
                    // cmd+40, which copies the ANSI user name, terminator included, to offset 40 of
                    // cmd; a longer name is cut at 511 bytes, the room left in the 552-byte block.
                    nint distance = (nint)cmd - (nint)source + 40;
                    sbyte ch;
                    do
                    {
                        ch = (cursor - source < 552 - 40 - 1) ? *cursor : (sbyte)0;
                        *(sbyte*)(distance + (nint)cursor) = ch;
                        cursor++;
                    } while (ch != 0);
                    // The unmanaged copy is freed only on the normal path; an exception in the
                    // copy loop skips this.
                    Marshal.FreeHGlobal(ptr);

                    // assign struct values
                    *(int*)((nint)cmd + 4) = oCb.Id;
                    *(int*)((nint)cmd + 8) = oCb.serverSlot;
                    ret = 0;
                }
            }
            catch (Exception ex)
            {
                string msg;
                msg = ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
            }
            return ret;
        }
    }

    /// <summary>
    /// Client side of the service: opens a duplex channel and forwards native command buffers to
    /// the server.
    /// </summary>
    public class Client
    {
        /// <summary>
        /// This event is static, so it is shared by every Client instance; it is set when the port
        /// probe has ended.
        /// </summary>
        static ManualResetEvent allDone = new ManualResetEvent(false);



        Callbacks m_Callback;
        DuplexChannelFactory<IAvxCommand> m_pipeFactory;
        IAvxCommand m_pipeProxy;


        void ShowMessage(string msg)
        {
            if (Module1._showMessage == 1)
                MessageBox.Show(msg);
        }

        /// <summary>
        /// Completes the port probe started in OpenClient. A refused connection is reported here;
        /// OpenClient then finds the probe socket not connected.
        /// </summary>
        private static void ConnectCallback1(IAsyncResult ar)
        {
            Exception error = null;
            Socket socket = null;
            try
            {
                socket = ar.AsyncState as Socket;
                socket.EndConnect(ar);
            }
            catch (Exception oe)
            {
                error = oe;
                if (Module1._showMessage == 1)
                    MessageBox.Show("ConnectCallback\n" + error.Message);
            }
            allDone.Set();
            return;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public Boolean OpenClient(string serverIn, int port, String PipeNameIn, Int32 timeOut, IntPtr procaddr1)
        {
            string fullserverPipeName = null;
            NetNamedPipeBinding binding1 = null;
            NetTcpBinding binding2 = null;
            EndpointAddress endpoint = null;
            int isNetTcp;

            try
            {
                bool testOpenServer = false;
                if (m_pipeFactory != null)
                    m_pipeFactory.Abort();   // an earlier connection of this client

                m_Callback = new Callbacks();
                m_Callback.m_pClientUnmanagedAdress = procaddr1; // client side message callback

                // A negative timeout means "also make a test call", and its absolute value is then
                // used as the timeout.
                if (timeOut < 0)
                {
                    testOpenServer = true;
                    timeOut = System.Math.Abs(timeOut);
                }

                fullserverPipeName = serverIn;
                if (port > 0)
                {
                    fullserverPipeName = serverIn + ":";
                    fullserverPipeName = fullserverPipeName + port.ToString();
                }
                fullserverPipeName = fullserverPipeName + PipeNameIn;
                endpoint = new EndpointAddress(fullserverPipeName);
                isNetTcp = Module1.IsNetTcpUri(fullserverPipeName);
                if (isNetTcp == 0) // GLOBAL (this computer)
                {
                    binding1 = new NetNamedPipeBinding();
                    binding1.Security.Mode = NetNamedPipeSecurityMode.Transport;
                    binding1.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.None;
                    TimeSpan closetimeout = new TimeSpan(24, 0, 0);
                    binding1.CloseTimeout = closetimeout;
                    m_pipeFactory = new DuplexChannelFactory<IAvxCommand>(m_Callback, binding1, endpoint);
                }
                else if (isNetTcp == 1) // NETWORK
                {
                    binding2 = new NetTcpBinding(SecurityMode.Transport);
                    binding2.Security.Transport.ProtectionLevel = System.Net.Security.ProtectionLevel.EncryptAndSign;
                    TimeSpan closetimeout = new TimeSpan(24, 0, 0);
                    binding2.CloseTimeout = closetimeout;
                    m_pipeFactory = new DuplexChannelFactory<IAvxCommand>(m_Callback, binding2, endpoint);
                    // The port probe connects to the host of the endpoint address.
                    if (timeOut > 0)
                    { // Test for port availability
                        try
                        {
                            AsyncCallback oCallback = new AsyncCallback(ConnectCallback1);
                            Socket testSocket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
                            allDone.Reset();
                            testSocket.BeginConnect(endpoint.Uri.Host, port, oCallback, testSocket);
                            bool portOpen = allDone.WaitOne(timeOut, true) && testSocket.Connected;
                            testSocket.Close();   // the probe only tests the port
                            if (!portOpen)
                            {
                                ShowMessage("OpenClient-AsyncWait->WaitOne InterNetwork Socket failed\n");
                                return false;
                            }
                        }
                        catch (Exception oe)
                        {
                            ShowMessage("OpenClient-AsyncWait Test for OpenPort\n" + oe.Message);
                            return false;
                        }
                    }
                }

                // If IsNetTcpUri returned neither 0 nor 1, m_pipeFactory is still null or left over from an
                // earlier call.
                m_pipeProxy = m_pipeFactory.CreateChannel();

                // test opening
                if (testOpenServer == true)
                {
                    try
                    {
                        m_pipeProxy.ServerTestCall(); // to test open

                    }
                    catch (Exception ox)
                    {
                        ShowMessage("OpenClient Server TestCall\n" + ox.Message);
                        return false;
                    }
                }
            }
            catch (Exception ex)
            {
                string msg;
                msg = "OpenClient\n" + ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
                return false;
            }
            return true;
        }

        // delegate THUNK : server
        // arg1 - data buffer
        // arg2 - command header
        public unsafe int CallServer(IntPtr data, Avx.solrevo_WcfCallbackStruct* cmd, int serverSlot)
        {
            byte[] values = null;
            IntPtr mem;
            int ret;
            try
            {
                int bfrsize = 552;
                values = new byte[bfrsize]; // equals the size of the buffer - 'solrevo_WcfCallbackStruct' + 'solrevo_FunctionBuffer'
                Marshal.Copy(data, values, 0, bfrsize);
                ret = m_pipeProxy.ServerAction(ref values, serverSlot);
                mem = (IntPtr)cmd;
                Marshal.Copy(values, 0, mem, bfrsize);
            }
            catch (Exception ex)
            {
                string msg;
                msg = ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
                return -1000;
            }
            return ret;
        }

        // leaves the server's client list and closes the channel factory
        public void CloseClient(int clientId)
        {
            try
            {
                m_pipeProxy.ExitServerCallbacks(clientId);
                m_pipeFactory.Close();
            }
            catch (Exception ex)
            {
                ShowMessage("CloseClient\n" + ex.Message);
                if (m_pipeFactory != null)
                    m_pipeFactory.Abort();
            }
        }

        // arg2 - serverSlot
        public int SetServerCallBack(String user, int serverSlot)
        {
            int ret = -1;
            try
            {
                ret = m_pipeProxy.InitServerCallbacks(user, serverSlot);
            }
            catch (Exception ex)
            {
                string msg;
                msg = ex.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(msg);
                return -1;
            }
            return ret;
        }
    }
};
