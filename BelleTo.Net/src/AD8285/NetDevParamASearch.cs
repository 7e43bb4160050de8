/*
 * Builds the search broadcast for one module family and reads a reply into a NetParam, splitting
 * its payload text on commas into IP, MAC, device and version; only a matching reply sets
 * IsBoardCasted and the type.
 */
using System;
using System.Text;

namespace BelleTo.Net.AD8285
{
    /// <summary>
    /// NetDevParamASearch
    /// </summary>
    public class NetDevParamASearch
    {
        /// <summary>
        /// 值
        /// </summary>
        public static int BroadcastPort { get; private set; } = 48899;
        /// <summary>
        /// BroadcastBytes
        /// </summary>
        public static byte[] BroadcastBytes()
        {
            return NetConvert.BuildCmdPacketByte(124, 65535, 231, 50, null);
        }
        /// <summary>
        /// InputData
        /// </summary>
        public static NetParam InputData(NetParam param, byte[] dat)
        {
            param.IsBoardCasted = false;
            // Accepts the reply only when byte 3 is 231 (the value also passed to the broadcast
            // builder), byte 4 is zero, and byte 5 gives a nonzero text length that fits; for
            // example, length 20 needs at least 26 bytes.
            if (dat.Length > 5 && dat[3] == 231 && dat[4] == 0 && dat[5] > 0 && 6 + dat[5] <= dat.Length)
            {
                string[] ping = Encoding.Default.GetString(dat, 6, dat[5]).Split(',');
                if (ping.Length > 0) param.IP = ping[0];
                if (ping.Length > 1) param.MAC = ping[1].Replace(":","").ToUpper();
                if (ping.Length > 2) param.DEV = ping[2];
                if (ping.Length > 3) param.VER = ping[3];
                param.IsBoardCasted = true;
                param.Type = BctType.AD_WIFI;
                return param;
            }
            return param;
        }
    }
}
