using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno.Ports
{
    /// <summary>Request block of the Novatel USB adapter driver (read/write IOCTLs).</summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct TransferData
    {
        public int Version;
        public int Timeout;
        public int NoOfBytes;
        public IntPtr lpBuffer;
    }
}
