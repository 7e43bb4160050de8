/*
 * Discovers and configures another family of network modules over UDP. NetDevParamUSearch sends a
 * 4-byte search and parses the fixed 36-byte reply. NetDevParamUPassword packs the MAC, user name
 * and password into the 18-byte block that follows the command byte of each NetTranU request. A
 * request frame is 0xFF, a length byte, a command byte, that block, an optional structure and an
 * XAND check byte; the frame is then sent and the reply awaited. Set, save, restart and reset
 * reuse the credentials stored by the last get call, so a get must come first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.Runtime.InteropServices;

namespace BelleTo.Net.UsrNet
{
    /// <summary>
    /// NetDevParamUSearch
    /// </summary>
    public class NetDevParamUSearch
    {
        /// <summary>
        /// 值
        /// </summary>
        public static int BroadcastPort { get; private set; } = 1500;
        /// <summary>
        /// BroadcastBytes
        /// </summary>
        public static byte[] BroadcastBytes()
        {
            return new byte[4] { 0xFF, 0x01, 0x01, 0x02 };
        }
        /// <summary>
        /// InputData
        /// </summary>
        public static NetParam InputData(NetParam param, byte[] dat)
        {
            // The caller's object is changed here, including IsBoardCasted being cleared when the
            // packet does not match.
            param.IsBoardCasted = false;
            // The length must be exactly 36, and byte 1 repeats it; the NetDevParamU structure is
            // read from offset 3.
            if (dat.Length == 36 && dat[0] == 0xFF && dat[1] == 36 && dat[2] == 0x01)
            {
                NetDevParamU ping = NetConvert.BytesToStruct<NetDevParamU>(dat, 3);
                // IP and firmware version are both formatted with the dotted-address converter, so
                // the version reads like an address.
                param.IP = NetConvert.BytesToIP(ping.RemAddr, 0, false);
                // Any spaces are removed from the hex text.
                param.MAC = NetConvert.ByteArrayToHexString(ping.MacAddr).Replace(" ","");
                param.VER = NetConvert.BytesToIP(ping.FiremwareVer, 0, false);
                // The whole Title field is decoded, including any zero bytes it holds.
                param.DEV = Encoding.Default.GetString(ping.Title, 0, ping.Title.Length);
                param.IsBoardCasted = true;
                param.Type = BctType.UD_NET;
                return param;
            }
            return param;
        }
    }
    /// <summary>
    /// NetDevParamUPassword
    /// </summary>
    public class NetDevParamUPassword
    {
        /// <summary>
        /// ToArray cuts each of the three fields to 6 bytes or pads it with zeros, giving the 18
        /// bytes that Length reports.
        /// </summary>
        byte[] MacAddr;
        byte[] Username;
        byte[] Password;
        /// <summary>
        /// NetDevParamUPassword
        /// </summary>
        public NetDevParamUPassword(string mac,string user,string pwd)
        {
            MacAddr = NetConvert.HexStringToByteArray(mac);
            Username = Encoding.Default.GetBytes(user);
            Password = Encoding.Default.GetBytes(pwd);
        }
        /// <summary>
        /// Length
        /// </summary>
        public int Length { get { return 18; } }
        /// <summary>
        /// ToArray
        /// </summary>
        public byte[] ToArray()
        {
            // For example, the user "admin" is 5 bytes, so one zero byte follows it to fill its
            // 6-byte slot.
            List<byte> Dat = new List<byte>();
            int len = MacAddr.Length;
            if (len > 6) len = 6;
            for (int i = 0; i < len; i++)
            {
                Dat.Add(MacAddr[i]);
            }
            for (int i = len; i < 6; i++)
            {
                Dat.Add(0);
            }
            len = Username.Length;
            if (len > 6) len = 6;
            for (int i = 0; i < len; i++)
            {
                Dat.Add(Username[i]);
            }
            for (int i = len; i < 6; i++)
            {
                Dat.Add(0);
            }
            len = Password.Length;
            if (len > 6) len = 6;
            for (int i = 0; i < len; i++)
            {
                Dat.Add(Password[i]);
            }
            for (int i = len; i < 6; i++)
            {
                Dat.Add(0);
            }
            return Dat.ToArray();
        }
    }

    /// <summary>
    /// NetTranU
    /// </summary>
    public class NetTranU
    {
        /// <summary>
        /// 获取UDP通讯是否打开状态
        /// </summary>
        public bool IsActive { get { return m_UdpCli.IsStart; } }
        /// <summary>
        /// These credentials are kept until a GetParam, GetParamOther or GetParamMqtt call replaces
        /// them; SetParam, SaveParam, RestartParam and ResetParam send whatever is stored here.
        /// </summary>
        private NetDevParamUPassword ParamUPwd = new NetDevParamUPassword("FFFFFFFF", "admin", "admin");
        /// <summary>
        /// Each structure is overwritten by a reply of matching size and serialized by SetParam
        /// under its own command byte.
        /// </summary>
        public NetDevParamUBase ParamUBase = new NetDevParamUBase();
        public NetDevParamUData ParamUData = new NetDevParamUData();
        public NetDevParamUHeart ParamUHeart = new NetDevParamUHeart();
        public NetDevParamUHttpd ParamUHttpd = new NetDevParamUHttpd();
        public NetDevParamUHttphead ParamUHttphead = new NetDevParamUHttphead();
        public NetDevParamUMQTT ParamUMQTT = new NetDevParamUMQTT();
        /// <summary>
        /// m_UdpCli
        /// </summary>
        protected NetUdpClient m_UdpCli = new NetUdpClient();
        /// <summary>
        /// IsReceived
        /// </summary>
        protected int IsReceived = 0;
        /// <summary>
        /// DelayTime
        /// </summary>
        protected int DelayTime = 4000;
        /// <summary>
        /// NetTranU
        /// </summary>
        public NetTranU()
        {
            // This handler is the only writer of a nonzero IsReceived, which ends the polling in
            // SendAndWaitRecv.
            m_UdpCli.NetEvent += new NetEventHandler(UdpCli_NetEvent);
            m_UdpCli.EnableBroadcast = true;
            m_UdpCli.BroadcastPort = NetDevParamUSearch.BroadcastPort;
        }
        /// <summary>
        /// UdpCli_NetEvent
        /// </summary>
        private void UdpCli_NetEvent(object sender, NetEventArgs e)
        {
            if (e.Status == NetState.Received)
            {

                Console.WriteLine("recv Data len: " + e.Datagram.Length.ToString() + " recv data:" + NetConvert.ByteArrayToHexString(e.Datagram));
                // Replies are told apart only by total length, never by a command byte; a datagram
                // whose size equals one of the three structure combinations is read as that
                // combination, back to back from offset 0.
                if (e.Datagram.Length == Marshal.SizeOf(ParamUBase) + Marshal.SizeOf(ParamUData))
                {
                    ParamUBase = NetConvert.BytesToStruct<NetDevParamUBase>(e.Datagram, 0);
                    ParamUData = NetConvert.BytesToStruct<NetDevParamUData>(e.Datagram, Marshal.SizeOf(ParamUBase));
                    IsReceived = 1;
                }
                else if (e.Datagram.Length == Marshal.SizeOf(ParamUHeart) + Marshal.SizeOf(ParamUHttpd) + Marshal.SizeOf(ParamUHttphead))
                {
                    ParamUHeart = NetConvert.BytesToStruct<NetDevParamUHeart>(e.Datagram, 0);
                    ParamUHttpd = NetConvert.BytesToStruct<NetDevParamUHttpd>(e.Datagram, Marshal.SizeOf(ParamUHeart));
                    ParamUHttphead = NetConvert.BytesToStruct<NetDevParamUHttphead>(e.Datagram, Marshal.SizeOf(ParamUHeart) + Marshal.SizeOf(ParamUHttpd));
                    IsReceived = 1;
                }
                else if (e.Datagram.Length == Marshal.SizeOf(ParamUMQTT))
                {
                    this.ParamUMQTT = NetConvert.BytesToStruct<NetDevParamUMQTT>(e.Datagram, 0);
                    IsReceived = 1;
                }
                else
                {
                    // Any other length is treated as a short status reply; below 4 bytes it is
                    // ignored and IsReceived stays 0.
                    if (e.Datagram.Length < 4)
                    {
                        return;
                    }
                    // Byte 3 picks the result: 0x4b sets 1 and 0x50 sets 2, and SendAndWaitRecv
                    // passes that to the caller; other values leave the wait running.
                    if (e.Datagram[0] == 255 && e.Datagram[1] == 0x01 && e.Datagram[3] == 0x4b)
                    {
                        IsReceived = 1;
                    }
                    else if (e.Datagram[0] == 255 && e.Datagram[1] == 0x01 && e.Datagram[3] == 0x50) 
                    {
                        IsReceived = 2;
                    }
                }
            }
        }
        /// <summary>
        /// Listen
        /// </summary>
        public void Listen(int port)
        {
            Listen("0.0.0.0", port);
        }
        /// <summary>
        /// Listen
        /// </summary>
        public void Listen(string ip, int port)
        {
            IsReceived = 0;
            m_UdpCli.Start(ip, port, "255.255.255.255", 48899);
        }
        /// <summary>
        /// Close
        /// </summary>
        public void Close()
        {
            if (m_UdpCli.IsStart)
            {
                m_UdpCli.Close();
            }
        }
        /// <summary>
        /// SendAndWaitRecv
        /// </summary>
        int SendAndWaitRecv(IPEndPoint remoteipe, byte[] buf)
        {
            // Polls every 10 ms up to DelayTime / 10 = 400 times, then stops; the result is 0 on
            // timeout, 1 for a parsed structure reply or the 0x4b status, and 2 for the 0x50
            // status.
            int delay = 0;
            IsReceived = 0;
            m_UdpCli.Send(remoteipe, buf);
            while (IsReceived==0)
            {
                System.Threading.Thread.Sleep(10);
                delay++;
                if (delay >= DelayTime / 10) break;
            }
            return IsReceived;
        }
        /// <summary>
        /// GetParam
        /// </summary>
        public int GetParam(NetParam param, string user, string pwd)
        {
            // Returns 3 without sending when the MAC is empty.
            if (param.MAC.Length == 0) return 3;
            // Replacing ParamUPwd here stores this MAC and login for later set, save, restart and
            // reset calls.
            ParamUPwd = new NetDevParamUPassword(param.MAC, user, pwd);
            // For these requests without a payload, the length byte is 18 + 1 = 19, and the whole
            // frame is 3 + 18 + 1 = 22 bytes.
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 0x03 };
            SendDat.AddRange(ParamUPwd.ToArray());
            // The check byte comes from XAND over the frame so far, called with start 1 and Count
            // - 1, and is appended last.
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send GetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }

        public int GetParamOther(NetParam param, string user, string pwd)
        {
            if (param.MAC.Length == 0) return 3;
            ParamUPwd = new NetDevParamUPassword(param.MAC, user, pwd);
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 0x20 };
            SendDat.AddRange(ParamUPwd.ToArray());
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send GetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        public int GetParamMqtt(NetParam param, string user, string pwd)
        {
            if (param.MAC.Length == 0) return 3;
            ParamUPwd = new NetDevParamUPassword(param.MAC, user, pwd);
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 36 };
            SendDat.AddRange(ParamUPwd.ToArray());
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send GetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        /// <summary>
        /// SetParam
        /// </summary>
        /// <param name="index">0-5</param>
        public int SetParam(NetParam param, int index) {
            // Returns 4 for an index outside 0-5 and 3 for an empty MAC, checked in that order.
            if (index > 5|| index < 0) return 4;
            if (param.MAC.Length == 0) return 3;
            List<byte> SendDat = new List<byte>();
            // Each index sends one structure under its own command byte: 0 base 0x05, 1 data 0x06,
            // 2 heart 0x21, 3 httpd 0x22, 4 httphead 0x23, 5 MQTT 0x25; the length byte is 18 plus
            // the structure size plus 1, so a 100-byte structure gives 119.
            switch (index)
            {
                case 0:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUBase) + 1));
                    SendDat.Add(0x05);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUBase));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
                case 1:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUData) + 1));
                    SendDat.Add(0x06);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUData));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
                case 2:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUHeart) + 1));
                    SendDat.Add(0x21);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUHeart));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
                case 3:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUHttpd) + 1));
                    SendDat.Add(0x22);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUHttpd));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
                case 4:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUHttphead) + 1));
                    SendDat.Add(0x23);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUHttphead));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
                case 5:
                    SendDat.Add(0xFF);
                    SendDat.Add((byte)(ParamUPwd.Length + Marshal.SizeOf(ParamUMQTT) + 1));
                    SendDat.Add(0x25);
                    SendDat.AddRange(ParamUPwd.ToArray());
                    SendDat.AddRange(NetConvert.StructToBytes(ParamUMQTT));
                    SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
                    break;
            }
            Console.WriteLine("send SetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        /// <summary>
        /// SaveParam
        /// </summary>
        public int SaveParam(NetParam param)
        {
            if (param.MAC.Length == 0) return 3;
            // The module answers a save with a short accepted or refused reply.
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 0x04 };
            SendDat.AddRange(ParamUPwd.ToArray());
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send SaveParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        /// <summary>
        /// RestartParam
        /// </summary>
        public int RestartParam(NetParam param)
        {
            if (param.MAC.Length == 0) return 3;
            // Same frame as SaveParam without a payload, with command 0x02; ResetParam below uses
            // 0x0b.
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 0x02 };
            SendDat.AddRange(ParamUPwd.ToArray());
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send ResetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        /// <summary>
        /// ResetParam
        /// </summary>
        public int ResetParam(NetParam param)
        {
            if (param.MAC.Length == 0) return 3;
            List<byte> SendDat = new List<byte> { 0xFF, (byte)(ParamUPwd.Length + 1), 0x0b };
            SendDat.AddRange(ParamUPwd.ToArray());
            SendDat.Add((byte)NetConvert.XAND(SendDat, 1, SendDat.Count - 1));
            Console.WriteLine("send ResetParam: " + NetConvert.ByteArrayToHexString(SendDat.ToArray()));
            return SendAndWaitRecv(param.RemoteIPE, SendDat.ToArray());
        }
        /// <summary>
        /// Send
        /// </summary>
        public void Send(string remoteip,int remoteport,byte[] buf)
        {
            IsReceived = 0;
            m_UdpCli.Send(remoteip, remoteport, buf);
        }
        /// <summary>
        /// Send
        /// </summary>
        public void Send(IPEndPoint remoteipe, byte[] buf)
        {
            IsReceived = 0;
            m_UdpCli.Send(remoteipe, buf);
        }
    }
}
