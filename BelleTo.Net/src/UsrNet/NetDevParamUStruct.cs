using System.Runtime.InteropServices;

namespace BelleTo.Net.UsrNet
{
    /// <summary>
    /// Search reply of a UsrNet module: the 33 bytes that follow the 3-byte header of its 36-byte answer.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct NetDevParamU
    {
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public byte[] RemAddr;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 6)]
        public byte[] MacAddr;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 4)]
        public byte[] FiremwareVer;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 19)]
        public byte[] Title;
    }

    // The settings blocks are carried whole between the module and the caller. NetTranU tells the
    // replies apart by size alone (base + data 128, heart + httpd + httphead 192, MQTT 224), and
    // SetParam sends each with 18 bytes of credentials under a one-byte length.
    // Fixed buffers marshal as zeros when a block is freshly constructed.

    /// <summary>Base settings block (64 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUBase { public fixed byte Data[64]; }

    /// <summary>Data channel settings block (64 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUData { public fixed byte Data[64]; }

    /// <summary>Heartbeat settings block (32 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUHeart { public fixed byte Data[32]; }

    /// <summary>HTTP settings block (32 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUHttpd { public fixed byte Data[32]; }

    /// <summary>HTTP header block (128 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUHttphead { public fixed byte Data[128]; }

    /// <summary>MQTT settings block (224 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamUMQTT { public fixed byte Data[224]; }
}
