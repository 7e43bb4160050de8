/*
 * Holds a full set of wireless module settings as strings, one property per setting, grouped by
 * prefix into mode, serial port, access point, station, network socket and further options. The
 * constructor gives each one a default, and Clone yields a copy to edit.
 */
namespace BelleTo.Net.UsrWifi
{
    public class NetDevParamW
    {
        public string WMode { get; set; }
        public string TMode { get; set; }
        public string UBaud { get; set; }
        public string UData { get; set; }
        public string UStop { get; set; }
        public string UParity { get; set; }
        public string UFlowctrl { get; set; }
        public string UartF { get; set; }
        public string APSsid { get; set; }
        public string APMode { get; set; }
        public string APChannel { get; set; }
        public string APMac { get; set; }
        public string APEncryption { get; set; }
        public string APAlgorithm { get; set; }
        public string APPassword { get; set; }
        public string APIp { get; set; }
        public string APMask { get; set; }
        public string APGateway { get; set; }
        public string APDhcp { get; set; }
        public string APHideSsid { get; set; }
        public string STSsid { get; set; }
        public string STMac { get; set; }
        public string STEncryption { get; set; }
        public string STAlgorithm { get; set; }
        public string STPassword { get; set; }
        public string STAllocation { get; set; }
        public string STIp { get; set; }
        public string STMask { get; set; }
        public string STGateway { get; set; }
        public string STDns { get; set; }
        public string NetMode { get; set; }
        public string NetType { get; set; }
        public string NetPort { get; set; }
        public string NetServerIP { get; set; }
        public string NetDelay { get; set; }
        public string NetCount { get; set; }
        public string EMid { get; set; }
        public string ESqy { get; set; }
        public string EApSta { get; set; }
        public string EPhy { get; set; }
        public string FEPhy { get; set; }
        public string Vew { get; set; }
        public string FVew { get; set; }

        /// <summary>
        /// Each of the properties is given a non-null value here; EMid and APSsid start with the
        /// same name.
        /// </summary>
        public NetDevParamW()
        {

            // AP界面初始化
            WMode = "AP"; // AP Mode
            TMode = "Through"; // Throughput Mode
            UBaud = "57600"; //bit/s
            UData = "8";
            UStop = "1";
            UParity = "NONE";
            UFlowctrl = "NFC";
            UartF = "disable";
            APSsid = "AD-WIFI"; // 无线名称
            APMode = "11BGN"; // 模式
            APChannel = "AUTO"; // 信道
            APMac = "";
            APEncryption = "OPEN"; //加密方式
            APAlgorithm = "NONE"; // 加密算法
            APPassword = "";
            // The access-point side defaults to a fixed address that is also its own gateway, with
            // DHCP on, while the station side defaults to DHCP allocation and still carries static
            // address values.
            APIp = "10.10.100.254"; //本地IP
            APMask = "255.255.255.0"; //子网掩码
            APGateway = "10.10.100.254"; // 网关
            APDhcp = "on";
            APHideSsid = "off"; // 隐藏SSID

            //STA界面初始化
            STSsid = "input_ssid";
            STMac = "";
            STEncryption = "WPA2PSK";
            STAlgorithm = "AES";
            STPassword = "input_key";
            STAllocation = "DHCP";
            STIp = "192.168.2.116";
            STMask = "255.255.255.0";
            STGateway = "192.168.2.1"; // 网关
            STDns = "192.168.2.1";

            NetMode = "Server";
            NetType = "TCP";
            NetPort = "49152";
            NetServerIP = "192.168.2.100";
            NetDelay = "300";
            NetCount = "32";

            ESqy = "100";
            EMid = "AD-WIFI";
            EApSta = "off";
            EPhy = "off";
            FEPhy = "off";

            Vew = "disable";
            FVew = "Disable";
        }

        /// <summary>
        /// Clone
        /// </summary>
        public object Clone()
        {
            // Every member is a string, and strings are immutable, so assigning a property on the
            // copy leaves the original unchanged.
            return this.MemberwiseClone();//浅表拷贝
        }
    }
}
