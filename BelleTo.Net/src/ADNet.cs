using System;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Timers;
using System.Net.NetworkInformation;
using System.Threading;
using System.Collections;
using System.Collections.Generic;
using System.IO.Ports;


namespace BelleTo.Net
{

    /// <summary>
    /// 网络设备信息与参数类
    /// </summary>
    public class NetParam
    {
        /// <summary>
        /// The local IPE
        /// </summary>
        public IPEndPoint LocalIPE = null;
        /// <summary>
        /// The remote IPE
        /// </summary>
        public IPEndPoint RemoteIPE = null;
        /// <summary>
        /// Gets the type string.
        /// </summary>
        /// <value>The type string.</value>
        public string TypeString
        {
            // Maps the device type to a one-letter code. Any type without a case, including NON,
            // gives "NON".
            get
            {
                switch (Type)
                {
                    case BctType.UD_WIFI:
                        return "W";
                    case BctType.UD_NET:
                        return "U";
                    case BctType.AD_WIFI:
                        return "A";
                    case BctType.AD_CAM:
                        return "C";
                    case BctType.AD_NET:
                        return "N";
                    case BctType.MJ_NET:
                        return "M";
                    case BctType.ZL_NET:
                        return "Z";
                    case BctType.CH_NET9121:
                        return "H";
                    default:
                        return "NON";
                }

            }
        }
        /// <summary>
        /// The type
        /// </summary>
        public BctType Type = BctType.NON;
        /// <summary>
        /// The is board casted
        /// </summary>
        public bool IsBoardCasted = false;
        /// <summary>
        /// The ip
        /// </summary>
        public string IP = "";
        /// <summary>
        /// The mac
        /// </summary>
        public string MAC = "";
        /// <summary>
        /// The dev
        /// </summary>
        public string DEV = "";
        /// <summary>
        /// The ver
        /// </summary>
        public string VER = "";
        /// <summary>
        /// The rev
        /// </summary>
        public string REV = "";

        /// <summary>
        /// Initializes a new instance of the <see cref="NetParam"/> class.
        /// </summary>
        public NetParam()
        {

        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetParam"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        public NetParam(BctType type)
        {
            // Resets the identity fields so that a reused type starts without stale values. REV is
            // not reset here.
            Type = type;
            IP = "";
            MAC = "";
            DEV = "";
            VER = "";
            IsBoardCasted = false;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NetParam"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="localPoint">The local point.</param>
        /// <param name="endPoint">The end point.</param>
        public NetParam(BctType type, IPEndPoint localPoint, IPEndPoint endPoint)
        {
            Type = type;
            LocalIPE = localPoint;
            RemoteIPE = endPoint;
            IP = "";
            MAC = "";
            DEV = "";
            VER = "";
            IsBoardCasted = false;
        }
        /// <summary>
        /// Sets the information.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="ip">The IP.</param>
        /// <param name="mac">The mac.</param>
        /// <param name="dev">The dev.</param>
        /// <param name="ver">The ver.</param>
        public void SetInfo(BctType type, string ip, string mac, string dev, string ver)
        {
            Type = type;
            IP = ip;
            MAC = mac;
            DEV = dev;
            VER = ver;
        }
        /// <summary>
        /// Matches the specified remote ep.
        /// </summary>
        /// <param name="remoteEP">The remote ep.</param>
        /// <param name="mac">The mac.</param>
        /// <returns>System.Boolean.</returns>
        public bool Match(IPEndPoint remoteEP, string mac)
        {
            // Addresses are compared as strings, and the port must also match. RemoteIPE must be
            // set, or this throws NullReferenceException.
            if (MAC == mac && RemoteIPE.Address.ToString() == remoteEP.Address.ToString() && RemoteIPE.Port == remoteEP.Port)
            {
                return true;
            }
            else
                return false;
        }
        /// <summary>
        /// Matches the specified remoteip.
        /// </summary>
        /// <param name="remoteip">The remoteip.</param>
        /// <param name="mac">The mac.</param>
        /// <returns>System.Boolean.</returns>
        public bool Match(string remoteip, string mac)
        {
            // Same as the endpoint overload, but the port is ignored.
            if (MAC == mac && RemoteIPE.Address.ToString() == remoteip )
            {
                return true;
            }
            else
                return false;
        }
    }

    /// <summary>
    /// NetBroadcast
    /// </summary>
    public class NetBroadcast
    {
        /// <summary>
        /// The NET udp client array
        /// </summary>
        private readonly List<NetUdpClient> NetUdpClientArray = new List<NetUdpClient>();
        /// <summary>
        /// The ip and broadcast
        /// </summary>
        Dictionary<string, string> IpAndBroadcast = new Dictionary<string, string>();

        /// <summary>
        /// Occurs when [net event].
        /// </summary>
        public event NetEventHandler NetEvent;
        /// <summary>
        /// 广播通讯参数集合
        /// </summary>
        /// <value>The BCT parameter array.</value>
        public List<NetParam> BctParamArray = new List<NetParam>();

        /// <summary>
        /// Initializes a new instance of the <see cref="NetBroadcast"/> class.
        /// </summary>
        public NetBroadcast()
        {
        }

        /// <summary>
        /// Initializes the information.
        /// </summary>
        public void InitInfo()
        {
            // Closes and clears every existing client and result first, so calling this again
            // never leaves sockets from a previous run bound.
            Close();
            IpAndBroadcast = NetConvert.GetBroadcastAddress();
            foreach (var tmp in IpAndBroadcast)
            {
                NetUdpClient client = new NetUdpClient()
                {
                    EnableBroadcast = true,
                };
                client.NetEvent += NetUdpClient_NetEvent;
                // Tries local port 60000 on each interface first. If binding fails, it falls back
                // to the first free port from 48893 upward.
                if (!client.Start(tmp.Key, 60000,tmp.Value,48899))
                {
                    client.Start(tmp.Key, NetConvert.GetFirstAvailablePort(48893),tmp.Value,48899);
                }
                NetUdpClientArray.Add(client);
            }         
        }

        /// <summary>
        /// Handles the 事件 of the NetUdpClient control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="NetEventArgs"/> instance containing the event data.</param>
        private void NetUdpClient_NetEvent(object sender, NetEventArgs e)
        {
            // Only datagrams flagged as broadcast replies are parsed into device details; a parsed
            // one goes on as DeviceOn with its NetParam. Every event, parsed or not, is still
            // forwarded to NetEvent subscribers.
            if (e.Status == NetState.Boardcast)
            {
                NetParam param = new NetParam(BctType.NON, e.LocalEP, e.RemoteEP);
                if (RecvBroadcast(ref param, e.Datagram))
                {
                    e.Param = param;
                    e.Status = NetState.DeviceOn;
                    // Each interface's client calls this on its own receive thread.
                    lock (BctParamArray) AddBctParam(param);
                }
            }
            NetEvent?.Invoke(sender, e);
        }
        /// <summary>
        /// Adds the BCT parameter.
        /// 只增加有效，MAC不重复的结果
        /// </summary>
        /// <param name="param">The param.</param>
        private void AddBctParam(NetParam param)
        {
            // A reply is treated as a duplicate only when MAC, remote address and remote port all
            // match an existing entry. The same MAC replying from another port is added again.
            for (int i = 0; i < BctParamArray.Count; i++)
            {
                if (BctParamArray[i].Match(param.RemoteIPE, param.MAC)) return;
            }
            BctParamArray.Add(param);
        }
        /// <summary>
        /// Finds the parameter.
        /// </summary>
        /// <param name="ip">The ip.</param>
        /// <param name="mac">The mac.</param>
        /// <returns>CBctParam.</returns>
        private NetParam FindParam(string ip,string mac)
        {
            // Returns a fresh empty NetParam rather than null when nothing matches, so callers
            // must check its fields to tell a miss from a hit.
            for (int i = 0; i < BctParamArray.Count; i++)
            {
                if (BctParamArray[i].Match(ip, mac)) return BctParamArray[i];
            }
            return new NetParam();
        }

        /// <summary>
        /// Closes this instance.
        /// </summary>
        public void Close()
        {
            for (int i = 0; i < NetUdpClientArray.Count; i++)
            {
                NetUdpClientArray[i].Close();
            }
            NetUdpClientArray.Clear();
            lock (BctParamArray) BctParamArray.Clear();
        }

        /// <summary>
        /// Recvs the broadcast.
        /// </summary>
        /// <param name="param">The parameter.</param>
        /// <param name="datagram">The datagram.</param>
        /// <returns>System.Boolean.</returns>
        private bool RecvBroadcast(ref NetParam param, byte[] datagram)
        {
            // The parsers are tried in this fixed order, and the first one that sets IsBoardCasted
            // wins. Later parsers never see a datagram that an earlier one accepted.
            param = BelleTo.Net.UsrNet.NetDevParamUSearch.InputData(param, datagram);
            if (param.IsBoardCasted) return true;

            param = BelleTo.Net.CH9121.NetDevParamCHSearch.InputData(param, datagram);
            if (param.IsBoardCasted) return true;

            param = BelleTo.Net.AD8285.NetDevParamASearch.InputData(param, datagram);
            if (param.IsBoardCasted) return true;

            param = UsrWifi.NetDevParamWSearch.InputData(param, datagram);
            if (param.IsBoardCasted) return true;

            return false;
        }

        /// <summary>
        /// Broadcasts this instance.
        /// </summary>
        public void Broadcast()
        {
            // Sockets are created lazily on the first broadcast.
            if (NetUdpClientArray.Count == 0)
            {
                InitInfo();
            }
            // Earlier results are discarded before the new search, so the list only holds replies
            // to this round.
            lock (BctParamArray) this.BctParamArray.Clear();
            for (int i = 0; i < NetUdpClientArray.Count; i++)
            {
                NetUdpClientArray[i].Broadcast( UsrNet.NetDevParamUSearch.BroadcastPort, UsrNet.NetDevParamUSearch.BroadcastBytes());
                // The 10 ms pauses space out the four search requests on each interface.
                Thread.Sleep(10);

                NetUdpClientArray[i].Broadcast(CH9121.NetDevParamCHSearch.BroadcastPort, CH9121.NetDevParamCHSearch.BroadcastBytes());
                Thread.Sleep(10);

                NetUdpClientArray[i].Broadcast(UsrWifi.NetDevParamWSearch.BroadcastPort, UsrWifi.NetDevParamWSearch.BroadcastBytes());
                Thread.Sleep(10);

                NetUdpClientArray[i].Broadcast(AD8285.NetDevParamASearch.BroadcastPort, AD8285.NetDevParamASearch.BroadcastBytes());
                Thread.Sleep(10);
            }
        }
    }


    /// <summary>
    /// Class NetConvert.
    /// </summary>
    public class NetConvert
    {
        /// <summary>
        /// 字节数组转结构体
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="body"></param>
        /// <returns></returns>
        public static T BytesToStruct<T>(byte[] body)
        {
            // Reads from the start of the array. body must hold at least Marshal.SizeOf(T) bytes.
            return BytesToStruct<T>(body, 0);
        }
        /// <summary>
        /// Bytes to struct.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="body">The body.</param>
        /// <param name="start"></param>
        /// <returns>``0.</returns>
        public static T BytesToStruct<T>(byte[] body, int start)
        {
            object obj = null;
            // Copies exactly the marshalled size of T starting at start. A shorter array makes
            // Marshal.Copy throw. The unmanaged buffer is freed in every case.
            int rawsize = Marshal.SizeOf(typeof(T));
            IntPtr buffer = Marshal.AllocHGlobal(rawsize);
            try
            {
                Marshal.Copy(body, start, buffer, rawsize);
                obj = Marshal.PtrToStructure(buffer, typeof(T));
            }
            finally
            {
                Marshal.FreeHGlobal(buffer);
            }
            return (T)obj;
        }
        /// <summary>
        /// 把结构体转换为字节数组
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="packet">The packet.</param>
        /// <returns>System.Byte[].</returns>
        public static byte[] StructToBytes<T>(T packet)
        {
            int rawsize = Marshal.SizeOf(typeof(T));
            byte[] rawdatas = new byte[rawsize];
            IntPtr buffer = Marshal.AllocHGlobal(rawsize);
            try
            {
                // Passing true frees any substructures already held in the buffer before writing.
                // The buffer is freed in finally even if marshalling throws.
                Marshal.StructureToPtr(packet, buffer, true);
                Marshal.Copy(buffer, rawdatas, 0, rawsize);
            }
            finally
            {
                Marshal.FreeHGlobal(buffer);
            }
            return rawdatas;
        }
        /// <summary>
        /// Builds the command packet byte.
        /// </summary>
        /// <param name="nHead">The n head.</param>
        /// <param name="nAddr">The n addr.</param>
        /// <param name="nCmd">The n command.</param>
        /// <param name="nMsg">The n MSG.</param>
        /// <param name="ArgByte">The argument byte.</param>
        /// <returns>System.Byte[].</returns>
        public static byte[] BuildCmdPacketByte(byte nHead, int nAddr, byte nCmd, byte nMsg, byte[] ArgByte)
        {
            // Packet layout: head, address low byte, address high byte, command, message, argument
            // count, arguments, then one additive checksum byte over everything before it.
            List<byte> bsend = new List<byte>();
            byte arglen;
            if (ArgByte != null)
            {
                arglen = (byte)ArgByte.Length;
            }
            else
            {
                arglen = 0;
            }
            bsend.Add(nHead);
            //addr
            bsend.Add((byte)nAddr);
            bsend.Add((byte)(nAddr >> 8));

            bsend.Add(nCmd);
            bsend.Add(nMsg);
            bsend.Add(arglen);
            if (arglen > 0) bsend.AddRange(ArgByte);

            // The checksum is computed after every other byte has been added, so it covers the
            // whole packet except itself.
            bsend.Add((byte)NetConvert.XOR(bsend, 0, bsend.Count));
            return bsend.ToArray();
        }

        /// <summary>
        /// 读字符串
        /// </summary>
        /// <returns>The string value at the start index.</returns>
        public static string BytesToAscii(byte[] bytArray, int start = 0)
        {
            // Stops at the first zero byte, or at the array end when there is none. Bytes are
            // decoded with the system's default ANSI code page.
            int i = 0;
            for (i = start; i < bytArray.Length; i++)
                if (bytArray[i] == 0) break;
            return Encoding.Default.GetString(bytArray, start, i - start);
        }

        /// <summary>
        /// 读4字节地址（IP地址或Mac地址）
        /// </summary>
        /// <param name="start">The start.</param>
        /// <param name="reverse">if set to <c>true</c> [reverse].</param>
        /// <returns>System.String.</returns>
        public static string BytesToIP(byte[] bytArray, int start = 0, bool reverse = false)
        {
            if (bytArray == null) {
                return "0.0.0.0";
            }
            if (reverse)
                return bytArray[start + 3].ToString() + "." + bytArray[start + 2].ToString() + "." + bytArray[start + 1].ToString() + "." + bytArray[start].ToString();  //IP
            else
                return bytArray[start].ToString() + "." + bytArray[start + 1].ToString() + "." + bytArray[start + 2].ToString() + "." + bytArray[start + 3].ToString(); //IP
        }
        /// <summary>
        /// Bytes to port.
        /// </summary>
        /// <param name="bytArray">The byt array.</param>
        /// <param name="start">The start.</param>
        /// <param name="reverse">if set to <c>true</c> [reverse].</param>
        /// <returns>System.Int32.</returns>
        public static int BytesToPort(byte[] bytArray, int start = 0, bool reverse = false)
        {
            // By default the first byte is the high byte. Example: 0x1F,0x90 gives 8080. With
            // reverse, the same bytes give 0x901F.
            if (reverse)
                return bytArray[start] + bytArray[start + 1] * 0x100;
            else
                return bytArray[start] * 0x100 + bytArray[start + 1];
        }
        /// <summary>
        /// IP地址转换为4字节
        /// </summary>
        /// <param name="ip">IP地址</param>
        /// <param name="reverse">是否反序，true表示反序，否则是正序</param>
        /// <returns></returns>
        public static byte[] IPToBytes(string ip, bool reverse = false)
        {
            byte[] bytearray = new byte[4];
            // Empty parts are dropped, so "1..2.3.4" counts as four parts. Fewer than four parts
            // throw IndexOutOfRange, and a part above 255 makes Convert.ToByte throw.
            string[] values = ip.Trim().Split(new string[] { "." }, StringSplitOptions.RemoveEmptyEntries);
            if (reverse)
            {
                bytearray[0] = Convert.ToByte(values[3]);
                bytearray[1] = Convert.ToByte(values[2]);
                bytearray[2] = Convert.ToByte(values[1]);
                bytearray[3] = Convert.ToByte(values[0]);
                return bytearray;
            }
            else
            {
                bytearray[0] = Convert.ToByte(values[0]);
                bytearray[1] = Convert.ToByte(values[1]);
                bytearray[2] = Convert.ToByte(values[2]);
                bytearray[3] = Convert.ToByte(values[3]);
                return bytearray;
            }
        }

        /// <summary>
        /// Ports to bytes.
        /// </summary>
        /// <param name="ipport">The ipport.</param>
        /// <param name="reverse">if set to <c>true</c> [reverse].</param>
        /// <returns>System.Byte[].</returns>
        public static byte[] PortToBytes(string ipport, bool reverse = false)
        {
            byte[] bytearray = new byte[2];
            // The port must be 0 to 65535, or Convert.ToByte throws on the high byte. Example:
            // "8080" gives 0x1F,0x90, or 0x90,0x1F with reverse.
            int port = Convert.ToInt32(ipport);
            if (reverse)
            {
                bytearray[0] = Convert.ToByte(port % 0x100);
                bytearray[1] = Convert.ToByte(port / 0x100);
                return bytearray;
            }
            else
            {
                bytearray[0] = Convert.ToByte(port / 0x100);
                bytearray[1] = Convert.ToByte(port % 0x100);
                return bytearray;
            }
        }

        /// <summary>
        /// Gets the random mac.
        /// </summary>
        /// <returns>System.String.</returns>
        public static string GetRandomMac()
        {
            // A new Random per call is time-seeded, so calls made very close together can return
            // the same MAC.
            Random rnd = new Random();
            // Random.Next excludes the upper bound, so the value is 65535 to 16777214 and always
            // fits in three bytes, printed as six hex digits after the fixed prefix.
            int mac = rnd.Next(65535, 16777215);
            byte[] bytearrar = new byte[3];
            bytearrar[0] = (byte)(mac >> 16);
            bytearrar[1] = (byte)(mac >> 8);
            bytearrar[2] = (byte)mac;
            string str = ByteArrayToHexString(bytearrar);
            return "5E45A2" + str.Replace(" ", "");     //MAC
        }
        /// <summary>
        /// Determines whether the specified input is ip.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns><c>true</c> if the specified input is ip; otherwise, <c>false</c>.</returns>
        public static bool IsIPv4( string input)
        {
            // Each octet accepts 0 to 255, including three-digit forms with leading zeros such as
            // "001". Two-digit forms with a leading zero, such as "01", are rejected.
            string pattern = @"^(25[0-5]|2[0-4]\d|[0-1]\d{2}|[1-9]?\d)\.(25[0-5]|2[0-4]\d|[0-1]\d{2}|[1-9]?\d)\.(25[0-5]|2[0-4]\d|[0-1]\d{2}|[1-9]?\d)\.(25[0-5]|2[0-4]\d|[0-1]\d{2}|[1-9]?\d)$";
            Regex reg = new Regex(pattern);
            return reg.IsMatch(input);
        }
        /// <summary>
        /// Determines whether the specified input is hex.
        /// </summary>
        /// <param name="input">The input.</param>
        /// <returns><c>true</c> if the specified input is hex; otherwise, <c>false</c>.</returns>
        public static bool IsHex(string input)
        {
            // An empty string does not match, because at least one hex digit is required.
            string pattern = @"^[A-Fa-f0-9]+$";
            Regex reg = new Regex(pattern);
            return reg.IsMatch(input);
        }

        /// <summary>
        /// Bytes the array to hexadecimal string list.
        /// </summary>
        /// <param name="bytArray">The byt array.</param>
        /// <returns>System.String.</returns>
        public static string ByteArrayToHexString(byte[] bytArray)
        {
            // Each byte becomes exactly two upper-case hex digits with no separator. Example:
            // 0x0A,0xFF gives "0AFF".
            StringBuilder s = new StringBuilder(bytArray.Length * 3);
            foreach (byte byt in bytArray)
            {
                try
                {
                    s.Append(Convert.ToString(byt, 16).PadLeft(2, '0'));
                }
                catch
                {
                }
            }
            return s.ToString().ToUpper();
        }
        /// <summary>
        /// Bytes the array to hexadecimal string list.
        /// </summary>
        /// <param name="bytArray">The byt array.</param>
        /// <returns>System.String.</returns>
        public static string ByteArrayToHexString(char[] bytArray)
        {
            StringBuilder s = new StringBuilder(bytArray.Length * 3);
            // Each char is formatted by its code value, so a char above 0xFF produces more than
            // two digits.
            foreach (int byt in bytArray)
            {
                try
                {
                    s.Append(Convert.ToString(byt, 16).PadLeft(2, '0'));
                }
                catch
                {
                }
            }
            return s.ToString().ToUpper();
        }

        /// <summary>
        /// Bytes the array to hexadecimal string.
        /// </summary>
        /// <param name="bytes">The bytes.</param>
        /// <param name="index">The index.</param>
        /// <param name="count">The count.</param>
        /// <returns>System.String.</returns>
        /// <exception cref="System.Exception"></exception>
        public static string ByteArrayToHexString(byte[] bytes, int index, int count)
        {
            try
            {
                string text = "";
                // Throws if index+count runs past the array. Any failure is rethrown as a plain
                // Exception carrying only the message.
                for (int i = 0; i < count; i++)
                {
                    text += bytes[i + index].ToString("X2");
                }
                return text;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }


        /// <summary>
        /// Hexadecimals the string convert to byte array.
        /// </summary>
        /// <param name="str">The string.</param>
        /// <returns>System.Byte[].</returns>
        /// <exception cref="System.Exception">
        /// string length is odd
        /// </exception>
        public static byte[] HexStringToByteArray(string str)
        {
            try
            {
                // Spaces are removed before the length check, so "0A FF" is accepted. A non-hex
                // pair makes Convert.ToByte throw, and the error is rethrown as a plain Exception
                // with its message.
                str = str.Replace(" ", "");
                if ((str.Length & 0x01) > 0)
                    throw new Exception("string length must be even");
                byte[] bytes = new byte[str.Length / 2];
                for (int i = 0; i < str.Length; i += 2)
                {
                    bytes[i / 2] = Convert.ToByte(str.Substring(i, 2), 16);
                }
                return bytes;
            }
            catch (Exception e)
            {
                throw new Exception(e.Message);
            }
        }

        /// <summary>
        /// XOR验证值
        /// </summary>
        /// <param name="buffer"></param>
        /// <param name="start"></param>
        /// <param name="size"></param>
        /// <returns></returns>
        public static int XOR(byte[] buffer, int start, int size)
        {
            // Despite the name, this is an additive checksum, not an XOR: it sums the bytes mod
            // 256 and returns the two's complement, so the data plus the returned byte sum to 0
            // mod 256. Example: 0x10 and 0x20 sum to 0x30, which returns 0xD0. A zero sum returns
            // 0, never 256.
            int crval = 0;
            for (int i = start; i < start + size; i++)
            {
                crval += buffer[i];
                if (crval >= 256) crval -= 256;
            }
            return (crval == 0) ? 0 : (256 - crval);
        }
        /// <summary>
        /// XORs the specified buffer.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="start">The start.</param>
        /// <param name="size">The size.</param>
        /// <returns>System.Int32.</returns>
        public static int XOR(List<byte> buffer, int start, int size)
        {
            // Same additive checksum as the byte[] overload. The range start..start+size-1 must
            // lie inside the list, or the indexer throws.
            int crval = 0;
            for (int i = start; i < size + start; i++)
            {
                crval += buffer[i];
                if (crval >= 256) crval -= 256;
            }
            return (crval == 0) ? 0 : (256 - crval);
        }
        /// <summary>
        /// XORs the specified buffer.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="size">The size.</param>
        /// <returns><c>true</c> if the check value matches, <c>false</c> otherwise.</returns>
        public static bool XOR(List<byte> buffer, int size)
        {
            // Treats the last of the first size bytes as the checksum of the bytes before it. Any
            // exception, such as size larger than the list or size 0, gives false instead of
            // propagating.
            try
            {
                byte[] bytes = new byte[size];
                for (int i = 0; i < bytes.Length; i++)
                {
                    bytes[i] = buffer[i];
                }
                // Only the low byte of the sum is compared, because XOR never returns more than
                // 255.
                if (XOR(bytes, 0, bytes.Length - 1) == bytes[bytes.Length - 1]) return true;
            }
            catch
            {
            }
            return false;
        }


        /// <summary>
        /// XANDs the specified buffer.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="start">The start.</param>
        /// <param name="size">The size.</param>
        /// <returns>System.Int32.</returns>
        public static int XAND(List<byte> buffer, int start, int size)//与验证
        {
            // Returns the plain sum mod 256 without the complement step. Example: 0x10 and 0x20
            // give 0x30.
            int crval = 0;
            for (int i = start; i < size + start; i++)
            {
                crval += buffer[i];
                if (crval >= 256) crval -= 256;
            }
            return (crval == 0) ? 0 : (crval);
        }


        /// <summary>
        /// CRC验证
        /// </summary>
        /// <param name="buffer"></param>
        /// <returns></returns>
        public static int CRC(byte[] buffer )
        {
            // The register starts at 0xFFFF and each bit step shifts right, XORing with 0xA001
            // when the shifted-out bit is 1. An empty buffer skips the loop and returns 0, not
            // 0xFFFF.
            byte crchi = 0xFF;
            byte crclo = 0xFF;
            UInt16 crcw = 0;
            for (int i = 0; i < buffer.Length; i++)
            {
                crcw = (UInt16)((crchi << 8) | ((byte)(buffer[i] ^ crclo)));

                for (int j = 0; j < 8; j++)
                {
                    if ((crcw % 2) == 1)
                    {
                        crcw >>= 1;
                        crcw ^= 0xA001;
                    }
                    else
                    {
                        crcw >>= 1;
                    }
                }
                crchi = (byte)(crcw >> 8);
                crclo = (byte)crcw;
            }
            // Swaps the two bytes of the register before returning. Example: a register of 0x1234
            // returns 0x3412.
            return (UInt16)((crcw << 8) | ((crcw >> 8) & 0xff)); //调序返回
        }
        /// <summary>
        /// CRC验证
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="start">The start.</param>
        /// <param name="size">The size.</param>
        /// <returns>System.Int32.</returns>
        public static int CRC(byte[] buffer, int start, int size)
        {
            // Same CRC as the whole-buffer overload, restricted to start..start+size-1. That range
            // must be inside the array.
            byte crchi = 0xFF;
            byte crclo = 0xFF;
            UInt16 crcw = 0;
            for (int i = start; i < start + size; i++)
            {
                crcw = (UInt16)((crchi << 8) | ((byte)(buffer[i] ^ crclo)));

                for (int j = 0; j < 8; j++)
                {
                    if ((crcw % 2) == 1)
                    {
                        crcw >>= 1;
                        crcw ^= 0xA001;
                    }
                    else
                    {
                        crcw >>= 1;
                    }
                }
                crchi = (byte)(crcw >> 8);
                crclo = (byte)crcw;
            }
            return (UInt16)((crcw << 8) | ((crcw >> 8) & 0xff)); //调序返回
        }
        /// <summary>
        /// CRCs the specified buffer.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <returns>System.Int32.</returns>
        public static int CRC(List<byte> buffer)
        {
            // Same CRC as the byte[] overload, over every byte in the list.
            byte crchi = 0xFF;
            byte crclo = 0xFF;
            UInt16 crcw = 0;
            for (int i = 0; i < buffer.Count; i++)
            {
                crcw = (UInt16)((crchi << 8) | ((byte)(buffer[i] ^ crclo)));

                for (int j = 0; j < 8; j++)
                {
                    if ((crcw % 2) == 1)
                    {
                        crcw >>= 1;
                        crcw ^= 0xA001;
                    }
                    else
                    {
                        crcw >>= 1;
                    }
                }
                crchi = (byte)(crcw >> 8);
                crclo = (byte)crcw;
            }
            return (UInt16)((crcw << 8) | ((crcw >> 8) & 0xff)); //调序返回
        }
        /// <summary>
        /// CRCs the specified buffer.
        /// </summary>
        /// <param name="buffer">The buffer.</param>
        /// <param name="start">The start.</param>
        /// <param name="size">The size.</param>
        /// <returns>System.Int32.</returns>
        public static int CRC(List<byte> buffer, int start, int size)
        {
            // Same CRC over a slice of the list. The slice must be inside the list.
            byte crchi = 0xFF;
            byte crclo = 0xFF;
            UInt16 crcw = 0;
            for (int i = start; i < start + size; i++)
            {
                crcw = (UInt16)((crchi << 8) | ((byte)(buffer[i] ^ crclo)));

                for (int j = 0; j < 8; j++)
                {
                    if ((crcw % 2) == 1)
                    {
                        crcw >>= 1;
                        crcw ^= 0xA001;
                    }
                    else
                    {
                        crcw >>= 1;
                    }
                }
                crchi = (byte)(crcw >> 8);
                crclo = (byte)crcw;
            }
            return (UInt16)((crcw << 8) | ((crcw >> 8) & 0xff)); //调序返回
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="bytArray">The byt array.</param>
        /// <param name="start">The start.</param>
        /// <param name="length">The length.</param>
        /// <returns>System.Byte[].</returns>
        public static byte[] GetData(List<byte> bytArray,int start,int length)
        {
            // The result always has length bytes. If the source runs short, the copy stops
            // silently and the remaining bytes stay zero.
            byte[] tmp = new byte[length];
            try
            {
                for (int i = 0; i < tmp.Length; i++)
                {
                    tmp[i] = bytArray[start + i];
                }
            }
            catch
            {
            }
            return tmp;
        }

        /// <summary>
        /// Gets the data.
        /// </summary>
        /// <param name="bytArray">The byt array.</param>
        /// <param name="start">The start.</param>
        /// <param name="length">The length.</param>
        /// <returns>System.Byte[].</returns>
        public static byte[] GetData(byte[] bytArray,int start,int length)
        {
            // Same rule as the list overload: bytes past the source end are left as zero.
            byte[] tmp = new byte[length];
            try
            {
                for (int i = 0; i < tmp.Length; i++)
                {
                    tmp[i] = bytArray[start + i];
                }
            }
            catch
            {
            }
            return tmp;
        }

        /// <summary>
        /// Ports the is used.
        /// </summary>
        /// <returns>IList.</returns>
        public static System.Collections.IList PortIsUsed()
        {
            // Gathers ports from TCP listeners, UDP listeners and active TCP connections, for both
            // IPv4 and IPv6. A port can appear more than once.
            IPGlobalProperties ipgp = IPGlobalProperties.GetIPGlobalProperties();
            IPEndPoint[] iep = ipgp.GetActiveTcpListeners();                                       //ipv4&ipv6TCP侦听器
            IPEndPoint[] iep1 = ipgp.GetActiveUdpListeners();                                      //ipv4&ipv6UDP侦听器
            TcpConnectionInformation[] tci = ipgp.GetActiveTcpConnections();          //活动的TCP连接
            System.Collections.IList al = new System.Collections.ArrayList();
            foreach (IPEndPoint ipep in iep)
                al.Add(ipep.Port);
            foreach (IPEndPoint ipep in iep1)
                al.Add(ipep.Port);
            foreach (TcpConnectionInformation tupl in tci)
                al.Add(tupl.LocalEndPoint.Port);
            return al;
        }

        /// <summary>
        /// Ports the is available.
        /// </summary>
        /// <param name="port">The port.</param>
        /// <returns><c>true</c> if available; otherwise, <c>false</c>.</returns>
        public static bool PortIsAvailable(int port)
        {
            // The result is true when the port is absent from the in-use list, meaning it is free.
            bool available = true;
            System.Collections.IList all = NetConvert.PortIsUsed();
            foreach (int tmpport in all)
            {
                if (tmpport == port)
                {
                    available = false;
                    break;
                }

            }
            return available;
        }

        /// <summary>
        /// Gets the first available port.
        /// </summary>
        /// <param name="startPort">The start port.</param>
        /// <returns>System.Int32.</returns>
        public  static int GetFirstAvailablePort(int startPort = 5000)
        {
            int maxport = 60000;
            int minport = 5000;

            // Starts scanning at startPort, but never below 5000. Ports from 60000 upward are
            // never returned, and -1 means nothing was found. Each candidate re-reads the system
            // tables through PortIsAvailable.
            int start = startPort < minport ? minport : startPort;
            for (int i = start; i < maxport; i++)
            {
                if (NetConvert.PortIsAvailable(i))
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// 获取本机IP地址
        /// </summary>
        /// <returns></returns>
        public static List<string> GetIPAddress()
        {
            List<string> ips = new List<string>();
            foreach (NetworkInterface item in NetworkInterface.GetAllNetworkInterfaces())
            {
                // Only interfaces that are up and are not loopback are used, and only their IPv4
                // addresses outside 127.0.x.x.
                if (item.NetworkInterfaceType != NetworkInterfaceType.Loopback && item.OperationalStatus == OperationalStatus.Up)
                {
                    foreach (UnicastIPAddressInformation ip in item.GetIPProperties().UnicastAddresses)
                    {
                        //IPv4
                        if (ip.Address.AddressFamily == AddressFamily.InterNetwork)
                        {
                            if (!ip.Address.ToString().StartsWith("127.0."))
                            {
                               ips.Add(ip.Address.ToString());
                            }
                           
                        }
                    }
                }
            }
            return ips;
        }

        /// <summary>
        /// 计算广播地址
        /// </summary>
        /// <param name="address"></param>
        /// <param name="subnetMask"></param>
        /// <returns></returns>
        /// <exception cref="System.ArgumentException">IP address and subnet mask must be the same length.</exception>
        public static IPAddress GetBroadcastAddress(IPAddress address, IPAddress subnetMask)
        {
            byte[] ipAdressBytes = address.GetAddressBytes();
            byte[] subnetMaskBytes = subnetMask.GetAddressBytes();
            if (ipAdressBytes.Length != subnetMaskBytes.Length) 
                throw new ArgumentException("IP address and subnet mask must be the same length.");

            byte[] broadcastAddress = new byte[ipAdressBytes.Length];
            for (int i = 0; i < broadcastAddress.Length; i++)
            {
                broadcastAddress[i] = (byte)(ipAdressBytes[i] | subnetMaskBytes[i] ^ 255);
            }

            return new IPAddress(broadcastAddress);
        }
        /// <summary>
        /// 获取本机的广播地址
        /// </summary>
        /// <returns>本机IP地址与对应广播地址的集合.</returns>
        public static Dictionary<string, string> GetBroadcastAddress()
        {
            Dictionary<string, string> dics = new Dictionary<string, string>();
            try
            {
                foreach (NetworkInterface item in NetworkInterface.GetAllNetworkInterfaces())
                {
                    if (item.NetworkInterfaceType != NetworkInterfaceType.Loopback && item.OperationalStatus == OperationalStatus.Up)
                    {
                        foreach (UnicastIPAddressInformation ip in item.GetIPProperties().UnicastAddresses)
                        {
                            //IPv4
                            if (ip.Address.AddressFamily == AddressFamily.InterNetwork)
                            {
                                if (!ip.Address.ToString().StartsWith("127.0."))
                                {
                                    // Dictionary.Add throws if the same IPv4 address appears on
                                    // two interfaces. The catch below then returns only the
                                    // entries added so far.
                                    dics.Add(ip.Address.ToString(), GetBroadcastAddress(ip.Address,ip.IPv4Mask).ToString());
                                }

                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // On any failure, the caller receives a partial or empty map rather than an
                // exception.
                Console.WriteLine(ex.ToString());
            }
            return dics;
        }
    }

    /// <summary>
    /// NETEVENT处理委托
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    public delegate void NetEventHandler(object sender, NetEventArgs e);
    /// <summary>
    /// UDP事件参数
    /// </summary>
    public class NetEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        /// <value>The status.</value>
        public NetState Status { get; set; }

        /// <summary>
        /// Gets or sets the local ep.
        /// </summary>
        /// <value>The local ep.</value>
        public IPEndPoint LocalEP { get; set; }

        /// <summary>
        /// Gets or sets the ep.
        /// </summary>
        /// <value>The ep.</value>
        public IPEndPoint RemoteEP { get; set; }
        /// <summary>
        /// Gets or sets the datagram.
        /// </summary>
        /// <value>The datagram.</value>
        public byte[] Datagram { get; set; }
        /// <summary>
        /// Gets or sets the massage.
        /// </summary>
        /// <value>The massage.</value>
        public string Massage { get; set; }

        /// <summary>
        /// Wifi协议解析出的参数
        /// </summary>
        /// <value>The parameter.</value>
        public object Param { get; set; }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetEventArgs"/> class.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <param name="localPoint">The local point.</param>
        /// <param name="endPoint">The end point.</param>
        /// <param name="datagram">The datagram.</param>
        /// <param name="massage">The massage.</param>
        /// <param name="param">WIfi协议解析出的参数.</param>
        public NetEventArgs(NetState status, IPEndPoint localPoint, IPEndPoint endPoint, byte[] datagram, string massage, object param = null)
        {
            // Massage holds the text message. Param is filled in later by NetBroadcast when a
            // reply parses.
            Status = status;
            LocalEP = localPoint;
            RemoteEP = endPoint;
            Datagram = datagram;
            Massage = massage;
            Param = param;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetEventArgs"/> class.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <param name="localPoint">The local point.</param>
        /// <param name="endPoint">The end point.</param>
        /// <param name="datagram">The datagram.</param>
        /// <param name="param">WIfi协议解析出的参数.</param>
        public NetEventArgs(NetState status, IPEndPoint localPoint, IPEndPoint endPoint, byte[] datagram, object param = null)
        {
            Status = status;
            LocalEP = localPoint;
            RemoteEP = endPoint;
            Datagram = datagram;
            Massage = "";
            Param = param;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetEventArgs"/> class.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <param name="message">The message.</param>
        public NetEventArgs(NetState status, string message)
        {
            // Status-only events carry no endpoints or data, so handlers must check for null
            // before reading LocalEP, RemoteEP or Datagram.
            Status = status;
            LocalEP = null;
            RemoteEP = null;
            Datagram = null;
            Massage = message;
            Param = null;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetEventArgs"/> class.
        /// </summary>
        /// <param name="status">The status.</param>
        /// <param name="endPoint">The end point.</param>
        /// <param name="datagram">The datagram.</param>
        /// <param name="param">WIfi协议解析出的参数.</param>
        public NetEventArgs(NetState status,  IPEndPoint endPoint, byte[] datagram, object param = null)
        {
            Status = status;
            LocalEP = null;
            RemoteEP = endPoint;
            Datagram = datagram;
            Massage = "";
            Param = param;
        }
    }

    /// <summary>
    /// NetSendInfo
    /// </summary>
    public class NetSendInfo
    {
        /// <summary>
        /// Gets or sets the remote point.
        /// </summary>
        /// <value>The remote point.</value>
        public IPEndPoint RemotePoint { get; set; }
        /// <summary>
        /// Gets or sets the datagram.
        /// </summary>
        /// <value>The datagram.</value>
        public byte[] Datagram { get; set; }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetSendInfo" /> class.
        /// </summary>
        /// <param name="endPoint">The end point.</param>
        /// <param name="datagram">The datagram.</param>
        public NetSendInfo(IPEndPoint endPoint, byte[] datagram)
        {
            RemotePoint = endPoint;
            Datagram = datagram;
        }
    }


    /// <summary>
    /// UDP类
    /// </summary>
    public class NetUdpClient
    {
        /// <summary>
        /// The server
        /// </summary>
        private UdpClient mServer;
        /// <summary>
        /// The thread
        /// </summary>
        private Thread mThread;
        /// <summary>
        /// Occurs when [net event].
        /// </summary>
        public event NetEventHandler NetEvent;
        /// <summary>
        /// 本地IP地址
        /// </summary>
        /// <value>The local ip.</value>
        public string LocalIP { get; set; } = "127.0.0.1";

        /// <summary>
        /// 本机IP地址清单
        /// </summary>
        /// <value>The local ip address array.</value>
        public List<string> LocalIPAddressArray = new List<string>();
        /// <summary>
        /// 本地端口
        /// </summary>
        /// <value>The port.</value>
        public int LocalPort { get; set; } = 48899;

        /// <summary>
        /// The broadcast address
        /// </summary>
        string BroadcastAddress { get; set; } = "255.255.255.255";

        /// <summary>
        /// The _exit
        /// </summary>
        bool _exit = false;

        /// <summary>
        /// The _ is local
        /// </summary>
        bool _IsBroadcast = false;

        /// <summary>
        /// Gets or sets a value indicating whether [enable broadcast].
        /// </summary>
        /// <value><c>true</c> if [enable broadcast]; otherwise, <c>false</c>.</value>
        public bool EnableBroadcast { get; set; } = false;

        /// <summary>
        /// 是否已经启动
        /// </summary>
        /// <value><c>true</c> if this instance is start; otherwise, <c>false</c>.</value>
        public bool IsStart { get; private set; } = false;

        /// <summary>
        /// Gets or sets the local ep.
        /// </summary>
        /// <value>The local ep.</value>
        public IPEndPoint LocalEP = null;
        /// <summary>
        /// Gets or sets the broadcast ep.
        /// </summary>
        /// <value>The broadcast ep.</value>
        public IPEndPoint BroadcastEP = null;

        /// <summary>
        /// 广播端口
        /// </summary>
        /// <value>The broadcast port.</value>
        public int BroadcastPort { get; set; } = 48899;

        /// <summary>
        /// Gets or sets the send queue.
        /// </summary>
        /// <value>The send queue.</value>
        public Queue<NetSendInfo> SendQueue = new Queue<NetSendInfo>();
        /// <summary>
        /// Initializes a new instance of the <see cref="NetUdpClient"/> class.
        /// </summary>
        public NetUdpClient()
        {
            LocalIPAddressArray = NetConvert.GetIPAddress();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetUdpClient"/> class.
        /// </summary>
        /// <param name="localport">The localport.</param>
        public NetUdpClient(int localport)
        {
            LocalPort = localport;
            LocalIPAddressArray = NetConvert.GetIPAddress();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NetUdpClient"/> class.
        /// </summary>
        /// <param name="localport">The localport.</param>
        /// <param name="localip">The localip.</param>
        public NetUdpClient(int localport, string localip)
        {
            LocalPort = localport;
            LocalIP = localip;
            LocalEP = new IPEndPoint(IPAddress.Parse(LocalIP), LocalPort);
            LocalIPAddressArray = NetConvert.GetIPAddress();
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="NetUdpClient" /> class.
        /// </summary>
        /// <param name="localport">本地端口.</param>
        /// <param name="localip">本地IP地址.</param>
        /// <param name="broadcastport">The broadcast port.</param>
        /// <param name="broadcast">The broadcast.</param>
        public NetUdpClient(int localport, string localip, int broadcastport = 48899, string broadcast = "255.255.255.255")
        {
            LocalPort = localport;
            LocalIP = localip;
            LocalEP = new IPEndPoint(IPAddress.Parse(LocalIP), LocalPort);
            BroadcastPort = broadcastport;
            BroadcastAddress = broadcast;
            BroadcastEP = new IPEndPoint(IPAddress.Parse(BroadcastAddress), BroadcastPort);
            EnableBroadcast = true;
            LocalIPAddressArray = NetConvert.GetIPAddress();
        }
        #region UDP server
        /// <summary>
        /// 启动UDP服务
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            try
            {
                // Binding to LocalEP pins the socket to one interface. Without it, the socket
                // listens on LocalPort on all interfaces.
                if (LocalEP != null)
                {
                    mServer = new UdpClient(LocalEP);
                }
                else
                {
                    mServer = new UdpClient(LocalPort);
                }
            }
            catch (Exception ex)
            {
                // A bind failure is reported through the event and returns false, and no receive
                // thread is started.
                NetEvent?.Invoke(this, new NetEventArgs(NetState.ExceptionDis, "Listen:" + ex.ToString()));
                return false;
            }
            // The socket is non-blocking. The receive loop calls Receive only when Available is
            // above 0.
            mServer.Client.Blocking = false;
            mServer.EnableBroadcast = EnableBroadcast;
            IsStart = true;
            _exit = false;
            // Close sets mThread to null, so a Start after Close creates and starts a fresh
            // thread.
            if (mThread == null) mThread = new Thread(GetUDPData);//开启线程接收数据
            mThread.Start();
            NetEvent?.Invoke(this, new NetEventArgs(NetState.Listen, "Listen succeed!"));
            return true;
        }

        /// <summary>
        /// 启动UDP服务
        /// </summary>
        /// <param name="localport">本地端口.</param>
        /// <param name="localip">本地IP地址.</param>
        /// <param name="broadcastport">The broadcast port.</param>
        /// <param name="broadcast">The broadcast.</param>
        /// <returns>
        ///   <c>true</c> if the specified localip is started, <c>false</c> otherwise.
        /// </returns>
        public bool Start(string localip, int localport = 48899, string broadcast = "255.255.255.255", int broadcastport = 48899)
        {
            LocalPort = localport;
            LocalIP = localip;
            LocalEP = new IPEndPoint(IPAddress.Parse(LocalIP), LocalPort);
            BroadcastPort = broadcastport;
            BroadcastAddress = broadcast;
            BroadcastEP = new IPEndPoint(IPAddress.Parse(BroadcastAddress), BroadcastPort);
            EnableBroadcast = true;
            return Start();
        }

        /// <summary>
        /// 关闭UDP服务
        /// </summary>
        public void Close()
        {
            IsStart = false;
            // The receive thread sees _exit on its next pass and returns. Close does not wait for
            // the thread to end.
            _exit = true;
            mThread = null;
            if(mServer!=null) mServer.Close();
            mServer = null;
            NetEvent?.Invoke(this, new NetEventArgs(NetState.DisListen, "Close Listen!"));
        }

        /// <summary>
        /// 接收UDP数据
        /// </summary>
        private void GetUDPData()
        {
            IPEndPoint endPoint = null;
            while (true)
            {
                try
                {
                    if (IsStart)
                    {
                        if (mServer != null && mServer.Client.Available > 0)
                        {
                            byte[] buffer = mServer.Receive(ref endPoint);
                            // Datagrams from this machine's own addresses are dropped, which keeps
                            // our own broadcasts from being reported as device replies.
                            if (LocalIPAddressArray.Contains(endPoint.Address.ToString()))
                            {
                                continue;
                            }
                            // The status comes from whichever kind of send was queued last, Send
                            // or Broadcast, not from the datagram itself.
                            if (_IsBroadcast)
                            {
                                NetEvent?.Invoke(this, new NetEventArgs(NetState.Boardcast, mServer.Client.LocalEndPoint as IPEndPoint, endPoint, buffer));
                            }
                            else
                            {
                                NetEvent?.Invoke(this, new NetEventArgs(NetState.Received, mServer.Client.LocalEndPoint as IPEndPoint, endPoint, buffer));
                            }
                        }
                        // Sends happen only on this thread, at most one per 10 ms pass, so queued
                        // datagrams go out with a delay. Send and Broadcast fill the queue on the
                        // caller's thread, so it is used under its lock.
                        Thread.Sleep(10);
                        lock (SendQueue)
                        if (SendQueue.Count > 0)
                        {                          
                            if (mServer != null)
                            {
                                NetSendInfo sendInfo = SendQueue.Dequeue();
                                mServer.Send(sendInfo.Datagram, sendInfo.Datagram.Length, sendInfo.RemotePoint);
                            }
                        }
                    }
                    // Reached only after a full pass, so shutdown waits for any receive or send
                    // already in progress.
                    if (_exit) return;
                }
                catch (Exception ex)
                {
                    // Errors are reported and the loop continues, so a single bad receive or send
                    // does not stop the thread.
                    NetEvent?.Invoke(this, new NetEventArgs(NetState.ExceptionDis, "Recv:" + ex.ToString()));
                    if (_exit) return;
                }
            }
        }

        /// <summary>
        /// 发送UDP数据
        /// </summary>
        /// <param name="remoteipe">远程地址</param>
        /// <param name="buf">数据</param>
        /// <returns></returns>
        public int Send(IPEndPoint remoteipe, byte[] buf)
        {
            // Returns -1 when not started or when the queue already holds 100 items. Otherwise it
            // returns the byte count as soon as the datagram is queued, before anything is sent.
            if (!IsStart) return -1;
            // Clearing this flag means replies received after this point are reported as Received
            // rather than Boardcast.
            _IsBroadcast = false;
            try
            {
                if (mServer != null)
                {
                    lock (SendQueue)
                    if (SendQueue.Count < 100)
                    {
                        SendQueue.Enqueue(new NetSendInfo(remoteipe, buf));
                        return buf.Length;
                    }
                }                  
                return -1;
            }
            catch (Exception ex)
            {
                NetEvent?.Invoke(this, new NetEventArgs(NetState.ExceptionDis, "Send:" + ex.ToString()));
                return 0;
            }
        }

        /// <summary>
        /// 发送UDP数据
        /// </summary>
        /// <param name="remoteip">The remoteip.</param>
        /// <param name="remoteport">The remoteport.</param>
        /// <param name="buf">The buf.</param>
        public void Send(string remoteip, int remoteport, byte[] buf)
        {
            IPEndPoint remote = new IPEndPoint(IPAddress.Parse(remoteip), remoteport);
            Send(remote, buf);
        }

        /// <summary>
        /// Broadcasts the specified remoteipe.
        /// </summary>
        /// <param name="remoteipe">The remoteipe.</param>
        /// <param name="buf">The buf.</param>
        private void Broadcast(IPEndPoint remoteipe, byte[] buf)
        {
            // Silently does nothing if the client is not started or broadcast is disabled. When
            // 100 items are already queued, the datagram is dropped.
            if (!IsStart) return;
            if (!EnableBroadcast) return;
            _IsBroadcast = true;
            try
            {
                lock (SendQueue)
                if (SendQueue.Count < 100)     SendQueue.Enqueue(new NetSendInfo(remoteipe, buf));
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                NetEvent?.Invoke(this, new NetEventArgs(NetState.ExceptionDis, "Broadcast:" + ex.ToString()));
            }
        }

        /// <summary>
        /// Broadcasts the specified remoteip.
        /// </summary>
        /// <param name="broadcastAddress">The broadcast address.</param>
        /// <param name="broadcastPort">The broadcast port.</param>
        /// <param name="buf">The buf.</param>
        public void Broadcast(string broadcastAddress, int broadcastPort, byte[] buf)
        {
            IPEndPoint remote = new IPEndPoint(IPAddress.Parse(broadcastAddress), broadcastPort);
            Broadcast(remote, buf);
        }
        /// <summary>
        /// Broadcasts the specified broadcast port.
        /// </summary>
        /// <param name="broadcastPort">The broadcast port.</param>
        /// <param name="buf">The buf.</param>
        public void Broadcast(int broadcastPort,byte[] buf)
        {
            IPEndPoint remote = new IPEndPoint(IPAddress.Parse(BroadcastAddress), broadcastPort);
            Broadcast(remote, buf);
        }
        #endregion

    }

}

namespace BelleTo.Net.UsrWifi
{
    /// <summary>
    /// NetDevParamWSearch
    /// </summary>
    public class NetDevParamWSearch
    {
        /// <summary>
        /// Gets the broadcast port.
        /// </summary>
        /// <value>The broadcast port.</value>
        public static int BroadcastPort { get; private set; } = 48899;

        /// <summary>
        /// Broadcasts the bytes.
        /// </summary>
        /// <returns>System.Byte[].</returns>
        public static byte[] BroadcastBytes()
        {
            // This fixed request text is what is sent for this device type.
            return Encoding.Default.GetBytes("HF-A11ASSISTHREAD");
        }

        /// <summary>
        /// Inputs the data.
        /// </summary>
        /// <param name="param">The parameter.</param>
        /// <param name="dat">The dat.</param>
        /// <returns>CBctParam.</returns>
        public static NetParam InputData(NetParam param, byte[] dat)
        {
            // param is the caller's instance, so the Type change below shows there even when the
            // method returns early.
            param.IsBoardCasted = false;
            string datastr = Encoding.Default.GetString(dat, 0, dat.Length);
            // The reply is expected as comma-separated IP, MAC, DEV, VER, REV.
            string[] arrs = datastr.Split(',');
            try
            {
                //DEV
                if (arrs[2].Contains("AD-WIFI"))
                {
                    param.Type = BctType.UD_WIFI;
                }
                else
                {
                    return param;
                }
            }
            catch
            {
                return param;
            }
            if (arrs.Length >= 1) param.IP = arrs[0];
            // Colons are removed and letters upper-cased, so "ac:cf:23" becomes "ACCF23". This is
            // the form Match compares against.
            if (arrs.Length >= 2) param.MAC = arrs[1].Replace(":", "").ToUpper();
            if (arrs.Length >= 3) param.DEV = arrs[2];
            if (arrs.Length >= 4) param.VER = arrs[3];
            if (arrs.Length >= 5) param.REV = arrs[4];
            param.IsBoardCasted = true;
            return param;
        }
    }
}
