// Stand-in for ALRINOR.Windows.WinNative, the Windows CE system calls (coredll.dll, RAS, wininet) of
// the Zeno engine. This machine has no CE device drivers, no RAS and no dial-up: CreateFile finds no
// device, RAS lists no device and no connection, and the tick count is the process's.
using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Windows
{
    public static class WinNative
    {
        private const int ERROR_FILE_NOT_FOUND = 2;
        private const int ERROR_INVALID_HANDLE = 6;
        [ThreadStatic] private static int s_nLastError;

        [StructLayout(LayoutKind.Sequential)]
        public struct SECURITY_ATTRIBUTES
        {
            public int nLength;
            public IntPtr lpSecurityDescriptor;
            public int bInheritHandle;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct OVERLAPPED
        {
            public IntPtr Internal;
            public IntPtr InternalHigh;
            public int Offset;
            public int OffsetHigh;
            public IntPtr hEvent;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct RASDEVINFO
        {
            public int dwSize;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 17)] public string szDeviceType;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 129)] public string szDeviceName;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct RASCONN
        {
            public int dwSize;
            public IntPtr hrasconn;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 21)] public string szEntryName;
        }

        /// <summary>Milliseconds since the system started (GetTickCount of coredll).</summary>
        public static int GetTickCount()
        {
            return Environment.TickCount;
        }

        public static int GetLastError()
        {
            return s_nLastError;
        }

        /// <summary>Opens a CE device ("PIO1:", a USB adapter). None exists here: the call fails as
        /// CE does for a missing device, with INVALID_HANDLE_VALUE and ERROR_FILE_NOT_FOUND.</summary>
        public static IntPtr CreateFile(string lpFileName, int dwDesiredAccess, int dwShareMode,
            ref SECURITY_ATTRIBUTES lpSecurityAttributes, int dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile)
        {
            s_nLastError = ERROR_FILE_NOT_FOUND;
            return new IntPtr(-1);
        }

        public static int CloseHandle(IntPtr hObject)
        {
            s_nLastError = ERROR_INVALID_HANDLE;
            return 0;
        }

        public static int DeviceIoControl(IntPtr hDevice, int dwIoControlCode, IntPtr lpInBuffer, int nInBufferSize,
            IntPtr lpOutBuffer, int nOutBufferSize, ref int lpBytesReturned, ref OVERLAPPED lpOverlapped)
        {
            lpBytesReturned = 0;
            s_nLastError = ERROR_INVALID_HANDLE;
            return 0;
        }

        /// <summary>Lists the RAS devices: none here.</summary>
        public static int RasEnumDevices(RASDEVINFO[] lpRasDevInfo, ref int lpcb, ref int lpcDevices)
        {
            lpcb = 0;
            lpcDevices = 0;
            return 0;
        }

        /// <summary>Lists the active RAS connections: none here.</summary>
        public static int RasEnumConnections(RASCONN[] lprasconn, ref int lpcb, out int lpcConnections)
        {
            lpcConnections = 0;
            return 0;
        }

        /// <summary>wininet's connection state: flags stay 0 (no RAS installed, no modem).</summary>
        public static bool InternetGetConnectedState(ref int lpdwFlags, int dwReserved)
        {
            lpdwFlags = 0;
            return System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable();
        }
    }
}
