/*
 * Sends text commands to a wireless module over UDP and waits for any datagram in return. The
 * event handler stores each received datagram in RecvBuff and sets IsReceived. SendAndWaitRecv and
 * ReConfig clear that flag, send, and poll it in 10 ms steps until it is set or their limit runs
 * out.
 */
using System;
using System.Text;
using System.Net;

namespace BelleTo.Net.UsrWifi
{
    public class NetTranW
    {
        public bool IsActive { get { return m_UdpCli.IsStart; } }
        protected NetUdpClient m_UdpCli = new NetUdpClient();
        protected int IsReceived = 0;
        protected int DelayTime = 4000;
        private byte[] RecvBuff = new byte[1024];
        public NetTranW()
        {
            m_UdpCli.NetEvent += new NetEventHandler(UdpCli_NetEvent);
            m_UdpCli.EnableBroadcast = true;
            m_UdpCli.BroadcastPort = NetDevParamWSearch.BroadcastPort;
        }

        private void UdpCli_NetEvent(object sender, NetEventArgs e)
        {
            if (e.Status == NetState.Received)
            {
                // The buffer is replaced, not appended to, so only the latest datagram is kept,
                // and its content is not checked before the flag is set.
                RecvBuff = e.Datagram;
                IsReceived = 1;
            }
        }

        public void Listen(int port)
        {
            Listen("0.0.0.0", port);
        }

        public void Listen(string ip, int port)
        {
            IsReceived = 0;
            Close();
            m_UdpCli.Start(ip, port, "255.255.255.255", 48899);
        }

        public void Close()
        {
            if (m_UdpCli.IsStart)
            {
                m_UdpCli.Close();
            }
        }

        public bool SendAndWaitRecv(NetParam param, ref string rcvData, string sndData, int delaytime)
        {
            int delay = 0;

            IsReceived = 0;
            // A newline is appended to every command; delaytime is in milliseconds, so 1000 gives
            // 100 polls.
            byte[] sndDataByte = System.Text.Encoding.Default.GetBytes(sndData + Environment.NewLine);
            m_UdpCli.Send(param.RemoteIPE, sndDataByte);
            while (IsReceived == 0)
            {
                System.Threading.Thread.Sleep(10);
                delay++;
                if (delay >= delaytime / 10)
                    return false;
            }
            // The whole stored datagram is decoded and every CR and LF removed, so a multi-line
            // reply comes back joined on one line.
            rcvData = System.Text.Encoding.Default.GetString(RecvBuff);

            rcvData = rcvData.Replace("\n", "");
            rcvData = rcvData.Replace("\r", "");
            return true;
        }
        public bool ReConfig(NetParam param)
        {
            int delay = 0;
            IsReceived = 0;
            // First step of a two-step exchange: any datagram received within DelayTime lets the
            // code go on to send "+ok".
            m_UdpCli.Send(param.RemoteIPE, System.Text.Encoding.Default.GetBytes("HF-A11ASSISTHREAD"));

            while (IsReceived == 0)
            {
                System.Threading.Thread.Sleep(10);
                delay++;
                if (delay >= DelayTime / 10) return false ;
            }
            IsReceived = 0;
            delay = 0;
            m_UdpCli.Send(param.RemoteIPE, System.Text.Encoding.Default.GetBytes("+ok"));
            while (IsReceived == 0)
            {
                System.Threading.Thread.Sleep(10);
                delay++;
                // The second wait counts afresh and is half as long as the first.
                if (delay >= DelayTime / 20) return false;
            }
            return true;
        }
        public void Send(string remoteip, int remoteport, byte[] buf)
        {
            IsReceived = 0;
            m_UdpCli.Send(remoteip, remoteport, buf);
        }
        public void Send(IPEndPoint remoteipe, byte[] buf)
        {
            IsReceived = 0;
            m_UdpCli.Send(remoteipe, buf);
        }
    }
}
