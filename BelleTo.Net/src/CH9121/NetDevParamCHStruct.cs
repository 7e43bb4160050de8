using System.Runtime.InteropServices;

namespace BelleTo.Net.CH9121
{
    // NetTranCH reads the hardware block at 30 and the two port blocks at 104 and 169 of a reply,
    // so the blocks are 74 and 65 bytes; fixed buffers marshal as zeros when freshly constructed.

    /// <summary>Hardware settings block of a CH9121 module (74 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamCH_HW { public fixed byte Data[74]; }

    /// <summary>Settings block of one CH9121 port (65 bytes).</summary>
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public unsafe struct NetDevParamCH_PORT { public fixed byte Data[65]; }
}
