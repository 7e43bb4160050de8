/*
 * Discovers and configures one family of network modules over UDP. NetDevParamCHSearch supplies
 * the search packet and parses search replies into a NetParam. NetDevCommCH lays out every request
 * as a fixed 285-byte frame. NetTranCH sends get and set requests through a NetUdpClient and keeps
 * the three parameter blocks from the last accepted get reply. A change runs GetParam first, then
 * edits ParamPub, ParamPort1 or ParamPort, then calls SaveParam, which writes the three blocks
 * back in the order they were read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Threading;

namespace BelleTo.Net.CH9121
{
    /// <summary>
    /// NetDevParamCHSearch
    /// </summary>
    public class NetDevParamCHSearch
    {
        /// <summary>
        /// 值
        /// </summary>
        public static int BroadcastPort { get; private set; } = 50000;
        /// <summary>
        /// BroadcastBytes
        /// </summary>
        public static byte[] BroadcastBytes()
        {
            return NetDevCommCH.BuildCmdPacketByte(NetDevCommCH.CH9121_CFG_FLAG, NetDevCommCH.CMD_SEARCH, null, null, null);
        }
        /// <summary>
        /// InputData
        /// </summary>
        public static NetParam InputData(NetParam param, byte[] dat)
        {
            param.IsBoardCasted = false;
            // A reply is taken when the tag is in the first 16 bytes and the command byte at offset
            // 16 is the search acknowledgement.
            if (dat.Length > 29 && (Encoding.Default.GetString(dat, 0, 16).Contains(NetDevCommCH.CH9121_CFG_FLAG) && dat[16] == NetDevCommCH.ACK_SEARCH))
            {
                // The reply follows the frame layout of BuildCmdPacketByte: the device MAC sits in
                // the 6-byte slot at 17, and byte 29 is the argument length, whose first 4 bytes
                // are the IPv4 address and the rest the device name.
                int stlen = dat[29];
                // Fewer than 4 argument bytes leaves no room for the address, and the version byte
                // after the arguments must still lie inside the packet; for example, stlen 10 puts
                // the IP at 30-33, a 6-byte name at 34-39 and the version at 40, so at least 41
                // bytes are needed.
                if (stlen < 4 || 30 + stlen >= dat.Length) return param;
                param.MAC = NetConvert.ByteArrayToHexString(dat, 17, 6);
                param.IP = NetConvert.BytesToIP(dat, 30, false);
                param.DEV = Encoding.Default.GetString(dat, 34, stlen - 4);
                if (param.DEV.Contains("CH912"))
                {
                    param.DEV ="AD-NCH";
                }
                // Only the last part comes from the packet; a byte value of 5 gives "1.5".
                param.VER = "1." + dat[30+stlen].ToString();
                param.IsBoardCasted = true;
                param.Type = BctType.CH_NET9121;
                return param;
            }
            return param;
        }
    }

    /// <summary>
    /// NetDevCommCH
    /// </summary>
    public class NetDevCommCH
    {
        /// <summary>
        /// Written at the start of every frame and searched for in replies; its 15 characters are
        /// padded with one zero byte to fill the 16-byte tag field.
        /// </summary>
        public const string CH9121_CFG_FLAG = "CH9121_CFG_FLAG";
        public const byte CMD_SET = 1;
        public const byte CMD_GET = 2;
        public const byte CMD_RESET = 3;
        public const byte CMD_SEARCH = 4;

        /// <summary>
        /// Each ACK value is the matching CMD value with the top bit set; for example, CMD_GET 2
        /// becomes 0x82.
        /// </summary>
        public const byte ACK_SET = 0x81;
        public const byte ACK_GET = 0x82;
        public const byte ACK_RESET = 0x83;
        public const byte ACK_SEARCH = 0x84;
        public const byte NAK_SEARCH = 0xC0;
        public const byte NAK_SET = 0xC1;
        public const byte NAK_GET = 0xC2;

        public NetDevParamCH_HW HWCfg;
        public NetDevParamCH_PORT[] PortCfg;

        /// <summary>
        /// BuildCmdPacketByte
        /// </summary>
        public static byte[] BuildCmdPacketByte(string sflag, byte cmd, string remotemac, string localmac, byte[] ArgByte)
        {
            // Layout: tag at 0-15, command at 16, remote MAC at 17-22, local MAC at 23-28, then,
            // only when arguments are given, a length byte at 29 and the arguments from 30; each
            // field is cut or zero-padded to its width.
            List<byte> dataToSend = new List<byte>();
            byte[] flag = System.Text.Encoding.Default.GetBytes(sflag);
            int i = 0;
            if (flag != null)
            {
                for (i = 0; i < Math.Min(16, flag.Length); i++)
                {
                    dataToSend.Add(flag[i]);
                }
            }
            // i carries over from the copy loop, so only the unfilled tail of the 16-byte field is
            // zeroed; both MAC fields below use the same pattern.
            for (; i < 16; i++)
            {
                dataToSend.Add(0);
            }
            dataToSend.Add(cmd);
            i = 0;
            if (remotemac != null)
            {
                byte[] remoteMacBytes = NetConvert.HexStringToByteArray(remotemac);
                if (remoteMacBytes != null)
                {
                    for (i = 0; i < Math.Min(6, remoteMacBytes.Length); i++)
                    {
                        dataToSend.Add(remoteMacBytes[i]);
                    }
                }
            }
            for (; i < 6; i++)
            {
                dataToSend.Add(0);
            }
            i = 0;
            if (localmac != null)
            {
                byte[] localMacBytes = NetConvert.HexStringToByteArray(localmac);
                if (localMacBytes != null)
                {
                    for (i = 0; i < Math.Min(6, localMacBytes.Length); i++)
                    {
                        dataToSend.Add(localMacBytes[i]);
                    }
                }
            }
            for (; i < 6; i++)
            {
                dataToSend.Add(0);
            }
            if (ArgByte != null)
            {
                // The length byte is the array length cast to byte, and at most 255 argument bytes
                // are copied.
                byte ArgLen = (byte)ArgByte.Length;
                dataToSend.Add(ArgLen);
                for (i = 0; i < Math.Min(255, (int)ArgLen); i++)
                {
                    dataToSend.Add(ArgByte[i]);
                }
            }
            // 16 + 1 + 6 + 6 + 1 + 255 = 285, so the fixed buffer holds the largest frame, and
            // shorter frames go out zero-filled to full length.
            byte[] sndbyte = new byte[285];
            Array.Copy(dataToSend.ToArray(), sndbyte, dataToSend.Count);
            return sndbyte;
        }
    }

    /// <summary>
    /// NetTranCH
    /// </summary>
    public class NetTranCH
    {
        /// <summary>
        /// 获取UDP通讯是否打开状态
        /// </summary>
        public bool IsActive { get { return m_UdpCli.IsStart; } }
        /// <summary>
        /// Overwritten by each accepted get reply and serialized back by SaveParam.
        /// </summary>
        public NetDevParamCH_HW ParamPub = new NetDevParamCH_HW();
        public NetDevParamCH_PORT ParamPort = new NetDevParamCH_PORT();
        public NetDevParamCH_PORT ParamPort1 = new NetDevParamCH_PORT();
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
        /// NetTranCH
        /// </summary>
        public NetTranCH()
        {
            // This handler is the only place IsReceived becomes 1, which ends the wait in
            // SendAndWaitRecv.
            m_UdpCli.NetEvent += new NetEventHandler(UdpCli_NetEvent);
            m_UdpCli.EnableBroadcast = true;
            m_UdpCli.BroadcastPort = NetDevParamCHSearch.BroadcastPort;
        }
        /// <summary>
        /// UdpCli_NetEvent
        /// </summary>
        private void UdpCli_NetEvent(object sender, NetEventArgs e)
        {
            if (e.Status == NetState.Received)
            {
                // Shorter replies are dropped before any field is read, because the blocks are
                // taken from fixed offsets 30, 104 and 169.
                if (e.Datagram.Length < 169 + Marshal.SizeOf(ParamPort)) return;
                if (Encoding.Default.GetString(e.Datagram, 0, 16).Contains(NetDevCommCH.CH9121_CFG_FLAG) && e.Datagram[16] == NetDevCommCH.ACK_GET)
                {
                    Console.WriteLine("recv GetParam: " + NetConvert.ByteArrayToHexString(e.Datagram));
                    this.ParamPub = NetConvert.BytesToStruct<NetDevParamCH_HW>(e.Datagram, 30);
                    this.ParamPort1 = NetConvert.BytesToStruct<NetDevParamCH_PORT>(e.Datagram, 104);
                    this.ParamPort = NetConvert.BytesToStruct<NetDevParamCH_PORT>(e.Datagram, 169);
                    IsReceived = 1;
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
            Close();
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
            // Polls every 10 ms up to DelayTime / 10 times, which is 400 polls for 4000, and
            // returns 10 on timeout; otherwise it returns IsReceived, which is 1.
            int delay = 0;
            IsReceived = 0;
            m_UdpCli.Send(remoteipe, buf);
            while (IsReceived == 0)
            {
                System.Threading.Thread.Sleep(10);
                delay++;
                if (delay >= DelayTime / 10) return 10;
            }
            return IsReceived;
        }
        /// <summary>
        /// GetParam
        /// </summary>
        public int GetParam(NetParam param)
        {
            // Returns 3 without sending when the MAC is empty; the target MAC goes into the
            // remote-MAC field of the frame.
            if (param.MAC.Length == 0) return 3;
            byte[] SendDatGP = NetDevCommCH.BuildCmdPacketByte(NetDevCommCH.CH9121_CFG_FLAG, NetDevCommCH.CMD_GET, param.MAC, null, null);
            Console.WriteLine("send remoteipe: " + param.RemoteIPE.ToString() + "send GetParam: " + NetConvert.ByteArrayToHexString(SendDatGP));
            return SendAndWaitRecv(param.RemoteIPE, SendDatGP);
        }
        /// <summary>
        /// SaveParam
        /// </summary>
        public int SaveParam(NetParam param)
        {
            if (param.MAC.Length == 0) return 3;
            List<byte> Para = new List<byte>();
            // The order phw, ppt1, ppt matches offsets 30, 104 and 169 read by the reply handler.
            byte[] phw= NetConvert.StructToBytes(ParamPub);
            byte[] ppt1 = NetConvert.StructToBytes(ParamPort1);
            byte[] ppt = NetConvert.StructToBytes(ParamPort);
            Para.AddRange(phw);
            Para.AddRange(ppt1);
            Para.AddRange(ppt);
            byte[] SendDatSP = NetDevCommCH.BuildCmdPacketByte(NetDevCommCH.CH9121_CFG_FLAG, NetDevCommCH.CMD_SET, param.MAC, null, Para.ToArray());
            Console.WriteLine("send SetParam: " + NetConvert.ByteArrayToHexString(SendDatSP));
            // Sends without waiting for any reply and returns what NetUdpClient.Send returns.
            return Send(param.RemoteIPE, SendDatSP);
        }

        public void Send(string remoteip, int remoteport, byte[] buf)
        {
            IsReceived = 0;
            m_UdpCli.Send(remoteip, remoteport, buf);
        }
        public int Send(IPEndPoint remoteipe, byte[] buf)
        {
            IsReceived = 0;
            return m_UdpCli.Send(remoteipe, buf);
        }
    }
}
