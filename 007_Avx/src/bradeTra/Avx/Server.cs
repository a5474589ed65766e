using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Runtime.InteropServices;
using System.ServiceModel.Description; 
using System.Net.Security;
using System.Windows.Forms;

namespace bradeTra.Avx
{
    public class Server 
    {
        AvxCommand m_avxCmd;
        private ServiceHost m_host;

        void ShowMessage(string msg)
        {
            if (Module1._showMessage == 1)
                MessageBox.Show(msg);
        }

        public bool OpenHost(string UriName, string PipeName, IntPtr p1, IntPtr p2, IntPtr p3, IntPtr p4, IntPtr p5, IntPtr p6)
        {
            NetNamedPipeBinding pipeBind = null;
            NetTcpBinding tcpBind = null;
            ServiceEndpoint ep = null; 
            Boolean answer = false;

            m_avxCmd = new AvxCommand();
            try
            {
                if (m_host != null)
                    m_host.Close();   // the host of an earlier call
                m_avxCmd.m_pServerUnmanagedAdress1 = p1;
                m_avxCmd.m_pServerUnmanagedAdress2 = p2;
                m_avxCmd.m_pServerUnmanagedAdress3 = p3;
                m_avxCmd.m_pServerUnmanagedAdress4 = p4;
                m_avxCmd.m_pServerUnmanagedAdress5 = p5;
                m_avxCmd.m_pServerUnmanagedAdress6 = p6;            
                m_avxCmd.m_ClientId = 0;
                m_avxCmd.m_ClientCallBacks = new List<ClientCallBacks>();
                //for dynamic dlls we cannot say use .Client or .Server (as that will be one value used for all clients and servers)
                //need individual post fixes
                // use  PipeName as assumes each v-dll has a unique one 
                Uri[] base1 = { new Uri(UriName + "/" + PipeName) };
                m_host = new ServiceHost(m_avxCmd,base1);

                int isNetTcp = Module1.IsNetTcpUri(UriName);

                if (isNetTcp == 0)
                {
                    pipeBind = new NetNamedPipeBinding();
                    // this allows unmanaged addresses to  be pass
                    pipeBind.Security.Mode = NetNamedPipeSecurityMode.Transport;
                    pipeBind.Security.Transport.ProtectionLevel = ProtectionLevel.None;
                    // this sets it to 1 day which we need for debugging  (makes it similar to a MessageBox)
                    System.TimeSpan ts = new System.TimeSpan(24, 0, 0);
                    pipeBind.CloseTimeout = ts;

                    // here is the name the client looks for , has matche the uri of the pipeAdd1 and client name 
                    ep = m_host.AddServiceEndpoint(typeof(IAvxCommand), pipeBind, PipeName);
   
                }
                else
                if (isNetTcp == 1)
                {
                    tcpBind = new NetTcpBinding(SecurityMode.Transport);
                    tcpBind.Security.Transport.ProtectionLevel = ProtectionLevel.EncryptAndSign;
                    System.TimeSpan ts = new System.TimeSpan(24, 0, 0);
                    tcpBind.CloseTimeout = ts;
                    ep = m_host.AddServiceEndpoint(typeof(IAvxCommand), tcpBind, PipeName);
                }

                m_host.Open();
                answer = true;
            }
            catch (System.Exception ex)
            {
                System.String seperator = "-";
                System.String stringOut = ex.Message + seperator + UriName + seperator + PipeName;

                if (Module1._showMessage == 1)
                    MessageBox.Show(stringOut);
                if (m_host != null)
                    m_host.Abort();
                return false;
            }
            return answer;
        }
         
        //handled by the clients callback EditDataReceived
        unsafe public  int CallClient(IntPtr  data, solrevo_WcfCallbackStruct* cmd,int clientId)
        {
            Int32 answer = -1000;
            Int32 count = 0; 

            Byte[] s = null;

            try
            {
                IntPtr pnt;
               Int32 memory = 552;
                s = new Byte[memory];
                     
                System.Runtime.InteropServices.Marshal.Copy(data, s, 0, memory);           
                //we are using client offested Ids but such calls only have one client to process
                //so stop searching once found; a copy of the list, as a service call may remove a client meanwhile
                foreach (ClientCallBacks cb in m_avxCmd.m_ClientCallBacks.ToArray())
                {
                    Int32 id = (Int32)cb.Id;
                    //if client Id sent = -99  send callback to all known clients
                    if ((id == clientId) || (clientId == -99))
                    {
                        try
                        {
                            answer = cb.cb.MyCallbackFunction(ref s, id);
                        }
                        catch (System.Exception exc) when (clientId == -99)
                        {
                            //a client that cannot be reached is skipped, the others still get it
                            ShowMessage(exc.Message);
                            continue;
                        }
                        pnt = (IntPtr)cmd;
                        System.Runtime.InteropServices.Marshal.Copy(s, 0, pnt, memory);
                        if (clientId != -99)                            break;                          
                        count += 1; 
                        answer = count;
                    } 
                }
            }
            catch (System.Exception exl)
            {
                System.String str = exl.Message;
                if (Module1._showMessage == 1)
                    MessageBox.Show(str);
            }

            return (answer);
        }
    }
}
