/*
 * A static front end that owns one transport object (USB, network or serial) and one protocol
 * parser, and sends reader commands through them while waiting briefly for replies. InitSio must
 * run first: it detaches and disconnects any previous transport, creates a new one by number,
 * rewires the events and resets the status flags. Bytes from the transport go to the parser. Each
 * parsed response sets RcpRecvFlag and IsConnectedDevice, then is forwarded to this class's own
 * events. Command methods build a ProtocolPacket and call SendProtocol, which sends it and polls
 * that flag while pumping UI messages, until a reply arrives or the wait ends.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Collections.Generic;
using BelleTo.Sio;
using BelleTo.Rcp;

namespace BelleTo.Demo.Quick
{
    /// <summary>
    /// Every member is static, so the transport, the parser, the flags and the tag table are shared
    /// by all callers in the process.
    /// </summary>
    public class ADComm
    {
        /// <summary>
        /// 添加 Trace 日志信息的辅助方法
        /// </summary>
        /// <param name="text"></param>
        /// <param name="richTextBox"></param>
        public static void AppendTrace(string text, ref RichTextBox richTextBox)
        {
            try
            {
                // Putting the caret at the end before and after the append lets ScrollToCaret
                // bring the newly added line into view.
                richTextBox.SelectionStart = richTextBox.Text.Length;
                richTextBox.SelectionLength = 0;
                richTextBox.AppendText(text + Environment.NewLine);
                richTextBox.SelectionStart = richTextBox.Text.Length;
                richTextBox.SelectionLength = 0;
                richTextBox.ScrollToCaret();
            }
            catch (Exception ex)
            {
                // Any exception here is written to the console and swallowed, so a failed trace
                // line never reaches the caller.
                Console.WriteLine(ex.ToString());
            }
        }
        #region ==========数据块==========

        /// <summary>
        /// 通信类
        /// </summary>
        public static SioBase SioBase = null;
        /// <summary>
        /// Holds the last value passed to InitSio; by that method's switch, 0 selects USB, 1 the
        /// network and 2 a serial port.
        /// </summary>
        public static int CommType = 0;

        /// <summary>
        /// 协议类
        /// </summary>
        public static RcpBase RcpBase = new RcpBase();

        /// <summary>
        /// RCP接收标志（用作发送后等待接收）
        /// </summary>
        protected static bool RcpRecvFlag = false;

        /// <summary>
        /// 已获得读写器基础信息
        /// </summary>
        public static bool IsGetInfomation { get; set; } = false;

        /// <summary>
        /// 已获得设备传来的数据包（可视为已成功连接）
        /// </summary>
        public static bool IsConnectedDevice { get; set; } = false;

        /// <summary>
        /// 存储读到的标签
        /// </summary>
        public static TagsTable TagsList = new TagsTable();

        #endregion

        #region ==========基础通信模块（通信）==========

        /// <summary>
        /// 底层通信错误信息
        /// </summary>
        public static event StatusEventHandler OnStatus;
        /// <summary>
        /// 底层通信接收事件
        /// </summary>
        public static event ReceivedEventHandler OnReceived;

        /// <summary>
        /// 串口是否已开启
        /// </summary>
        /// <returns></returns>
        public static bool IsConnectedSio
        {
            get
            {
                // Reports false both when InitSio has not created a transport yet and when the
                // transport says it is not connected.
                if (SioBase == null) return false;
                if (!SioBase.bConnected) return false;
                return true;
            }
        }

        /// <summary>
        /// 加载事件
        /// </summary>
        protected static void LoadSioEvent()
        {
            if (SioBase != null)
            {
                SioBase.OnStatus += SioBase_OnStatus;
                SioBase.OnReceived += SioBase_OnReceived;
            }
            // Protocol handlers are attached together with the transport handlers, so each unload
            // and load pair leaves exactly one subscription on the shared parser.
            LoadRcpEvent();
        }

        /// <summary>
        /// 卸载事件
        /// </summary>
        protected static void UnloadSioEvent()
        {
            if (SioBase != null)
            {
                SioBase.OnStatus -= SioBase_OnStatus;
                SioBase.OnReceived -= SioBase_OnReceived;
            }
            UnloadRcpEvent();
        }
        protected static void SioBase_OnStatus(object sender, StatusEventArgs e)
        {
            try
            {
                switch ((StatusType)e.Status)
                {
                    case StatusType.Connected:
                        try
                        {
                            int accept_byte = Convert.ToInt32(e.Msg);
                        }
                        catch
                        {
                        }
                        break;
                    case StatusType.ConnectFailed:
                        break;
                    case StatusType.Disconnected:
                        break;
                    case StatusType.DisconnectFailed:
                        break;
                }
                // Status events leave with Id 0 and received-data events with Id 1, so a handler
                // shared by both can tell them apart.
                e.Id = 0;
                OnStatus?.Invoke(sender, e);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
        }

        protected static void SioBase_OnReceived(object sender, ReceivedEventArgs e)
        {
            // The raw bytes go to the parser before the raw-data event is raised to subscribers.
            RcpBase.ReciveBytePkt(e.Data);
            e.Id = 1;
            OnReceived?.Invoke(sender, e);
        }

        /// <summary>
        /// 初始化通讯模块
        /// </summary>
        /// <param name="commtype"></param>
        public static void InitSio(int commtype)
        {
            // The old transport is detached and disconnected before it is replaced; otherwise it
            // could keep raising events into these handlers. With a number other than 0, 1 or 2,
            // the old, now disconnected object stays in SioBase, while CommType still takes the
            // new value.
            UnloadSioEvent();
            DisConnectSio();

            CommType = commtype;
            switch (commtype)
            {
                case 0: SioBase = new SioUsb(); break;
                case 1: SioBase = new SioNet(); break;
                case 2: SioBase = new SioCom(); break;
            }

            LoadSioEvent();
            // A new link starts as not yet having heard from the device.
            InitRcp();
        }

        /// <summary>
        /// 连接串口
        /// </summary>
        public static bool ConnectSio(string hostname, int port)
        {
            if (IsConnectedSio)
            {
                // When already connected this returns true without reconnecting, even if the host
                // or port differs from the open link.
                return IsConnectedSio;
            }

            // SioBase is created by InitSio, which must have been called first.
            return SioBase.Connect(hostname, port);
        }

        /// <summary>
        /// 断开串口
        /// </summary>
        public static void DisConnectSio()
        {
            SioBase?.DisConnect();
        }

        /// <summary>
        /// 发送字节数据帧
        /// </summary>
        public static bool Send(byte[] bytes)
        {
            // Nothing is sent, and false is returned, while the transport is not connected.
            if (!IsConnectedSio)
                return false;
            return SioBase.Send(bytes);
        }
        #endregion

        #region ==========基础通信模块（协议）==========

        /// <summary>
        /// 收发响应事件
        /// </summary>
        public static event ProtocolEventHandler RxRspParsed;
        public static event ProtocolEventHandler TxRspParsed;

        /// <summary>
        /// 初始化通讯模块
        /// </summary>
        protected static void InitRcp()
        {
            RcpRecvFlag = false;
            IsGetInfomation = false;
            IsConnectedDevice = false;
        }

        /// <summary>
        /// 通讯模块，加载响应事件
        /// </summary>
        protected static void LoadRcpEvent()
        {
            if (RcpBase != null)
            {
                RcpBase.RxRspParsed += RcpBase_RxRspParsed;
                RcpBase.TxRspParsed += RcpBase_TxRspParsed;
            }
        }

        /// <summary>
        /// 通讯模块，卸载响应事件
        /// </summary>
        protected static void UnloadRcpEvent()
        {
            if (RcpBase != null)
            {
                RcpBase.RxRspParsed -= RcpBase_RxRspParsed;
                RcpBase.TxRspParsed -= RcpBase_TxRspParsed;
            }
        }
        private static void RcpBase_RxRspParsed(object sender, ProtocolEventArgs e)
        {
            // Any parsed frame sets the flag, whatever its code, so it ends the wait in
            // SendProtocol.
            RcpRecvFlag = true;     // 标志已收到读写器响应或读取到标签
            IsConnectedDevice = true;
            switch (e.Protocol.Code)
            {
                case 0x82:
                    // Masking with 0x7F ignores the top bit of Type, so a Type of 0x80 also
                    // counts, as long as the frame is longer than 30.
                    if ((e.Protocol.Length > 30) && ((e.Protocol.Type & 0x7F) == 0x00))
                {
                    IsGetInfomation = true;
                }

                break;
                default: break;
            }

            RxRspParsed?.Invoke(sender, e);    // 消息向上转发
        }
        private static void RcpBase_TxRspParsed(object sender, ProtocolEventArgs e)
        {
            TxRspParsed?.Invoke(sender, e);    // 消息向上转发
        }
        #endregion

        #region ==========基础通信模块（命令）==========

        /// <summary>
        /// 发送协议数据
        /// </summary>
        /// <param name="protocolPacket"></param>
        /// <returns></returns>
        public static bool SendProtocol(ProtocolPacket protocolPacket)
        {
            if (IsConnectedSio)
            {
                // The flag is cleared before the frame is sent, so a reply handled at once counts.
                RcpRecvFlag = false;
                RcpBase.ShowBytePack(protocolPacket);
                // The result of Send is not checked; a frame that fails to go out simply ends in
                // the timeout below.
                Send(protocolPacket.ToArray());
                // Tracing the countdown: the check fails for 20, 19 and so on down to 1, and
                // succeeds when times reaches 0. That gives at most 21 sleeps of 20 ms, about 420
                // ms, plus the time spent pumping messages.
                int times = 20;
                while (!RcpRecvFlag)
                {
                    System.Threading.Thread.Sleep(20);
                    // Pumping messages lets replies that are delivered through the UI thread be
                    // handled while this loop blocks it. It also means other UI handlers can run
                    // inside this call.
                    Application.DoEvents();
                    if ((times--) <= 0)
                        break;
                }
                // The loop can end by timeout as well, so the flag is checked again to decide the
                // result.
                if (RcpRecvFlag) return true;
            }
            return false;
        }

        /// <summary>
        /// 读取设备基础信息
        /// </summary>
        /// <returns></returns>
        public static bool GetBaseInformation()
        {
            // The reply to this code is the one RcpBase_RxRspParsed checks to set IsGetInfomation.
            return SendProtocol(
                new ProtocolPacket(0x82, 0x32));
        }

        /// <summary>
        /// 读取工作参数
        /// </summary>
        /// <returns></returns>
        public static bool GetBaseParams()
        {
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x81, 0x32));
        }


        /// <summary>
        /// 设置工作参数
        /// </summary>
        /// <param name="bytes">前12个字节为工作参数</param>
        /// <returns></returns>
        public static bool SetBaseParams(byte[] bytes)
        {
            // The bytes are passed on as given; their length is not checked here.
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x81, 0x31, bytes));
        }

        /// <summary>
        /// 实时盘点
        /// </summary>
        /// <returns></returns>
        public static bool InventoryTags()
        {
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x20, 0x00));
        }

        /// <summary>
        /// 选定
        /// </summary>
        /// <param name="epcBytes"></param>
        public static bool SelectMatchEpc(byte[] epcBytes)
        {
            // The payload is one byte chosen by Mode, then the EPC length, then the EPC. For
            // example, a 12-byte EPC in mode 'I' gives 0x00, 0x0C and then the 12 bytes, 14 bytes
            // in all. Null, empty or longer than 16 bytes returns false without sending.
            if (epcBytes == null || epcBytes.Length == 0 || epcBytes.Length > 16) return false;
            List<byte> epc = new List<byte>();
            if (RcpBase.Mode.Equals('I'))
            {
                epc.Add(0x00);
            }
            else
            {
                epc.Add(0x02);
            }
            epc.Add((byte)epcBytes.Length);
            epc.AddRange(epcBytes);
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x2D, 0x00, epc.ToArray()));
        }
        
        /// <summary>
        /// 解除选定
        /// </summary>
        public static bool UnSelectMatchEpc()
        {
            // Uses the same command as SelectMatchEpc with a two-byte payload: 0x01, 0x00 in mode
            // 'I', or 0x00, 0x00 otherwise.
            List<byte> epc = new List<byte>();
            if (RcpBase.Mode.Equals('I'))
            {
                epc.Add(0x01);
            }
            else
            {
                epc.Add(0x00);
            }
            epc.Add(0x00);
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x2D, 0x00, epc.ToArray()));
        }

        /// <summary>
        /// 响应模式命令控制读标签
        /// </summary>
        /// <param name="isContinue"></param>
        /// <returns></returns>
        public static bool ControlAutoReadTags(bool isContinue)
        {
            // The single data byte is 0x01 to continue and 0x00 otherwise.
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x34, 0x00, 
                new byte[] { (byte)(isContinue == true ? 0x01 : 0x00) }));
        }

        /// <summary>
        /// 获取当前发射功率
        /// </summary>
        /// <returns></returns>
        public static bool GetPower()
        {
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x50, 0x00));
        }

        /// <summary>
        /// 设置当前发射功率
        /// </summary>
        /// <returns></returns>
        public static bool SetPower(int power)
        {
            // The cast keeps only the low 8 bits, so a power of 300 would be sent as 44.
            return SendProtocol(
                new ProtocolPacket(RcpBase.Address, 0x51, 0x00, 
                new byte[] { (byte)power }));
        }

        #endregion
    }
}
