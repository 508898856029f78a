// Stand-in for the Windows CE RAS wrapper (ALRINOR.Zeno.Connections.Ras: Ras, RasEntry,
// RasConnection, RasDeviceInfo). This machine has no RAS: no device, no active connection; the
// phone book lives in memory for the process.
using System;
using System.Collections.Generic;
using ALRINOR.Windows;

namespace ALRINOR.Zeno.Connections.Ras
{
    public static class Ras
    {
        /// <summary>Throws for a RAS error code (non-zero) with the function name.</summary>
        public static void Check(string strFunction, int nResult)
        {
            if (nResult != 0)
                throw new InvalidOperationException(strFunction + " failed with error " + nResult);
        }

        public static int GetDeviceCount(out int numDeviceInfo, out int numEntriesAlloc)
        {
            numDeviceInfo = 0;
            numEntriesAlloc = 0;
            return 0;
        }

        public static int GetConnectionCount(out int size, out int count)
        {
            size = 0;
            count = 0;
            return 0;
        }
    }

    public class RasDeviceInfo
    {
        public RasDeviceInfo(WinNative.RASDEVINFO info)
        {
            DeviceName = info.szDeviceName;
            DeviceType = info.szDeviceType;
        }

        public string DeviceName { get; private set; }
        public string DeviceType { get; private set; }
    }

    public class RasConnection
    {
        public RasConnection(string strUser, string strPassword, string strDomain)
        {
            User = strUser;
            Password = strPassword;
            Domain = strDomain;
        }

        public RasConnection(WinNative.RASCONN conn)
        {
            EntryName = conn.szEntryName;
        }

        public string EntryName { get; set; }
        public string User { get; private set; }
        public string Password { get; private set; }
        public string Domain { get; private set; }
    }

    public class RasEntry
    {
        private static readonly Dictionary<string, RasEntry> s_phoneBook = new Dictionary<string, RasEntry>(StringComparer.OrdinalIgnoreCase);

        public string Name { get; set; }

        public static bool Exist(string strEntryName)
        {
            lock (s_phoneBook) return strEntryName != null && s_phoneBook.ContainsKey(strEntryName);
        }

        public static RasEntry[] GetEntries()
        {
            lock (s_phoneBook) return new List<RasEntry>(s_phoneBook.Values).ToArray();
        }

        public static void SetEntry(RasEntry entry)
        {
            lock (s_phoneBook) s_phoneBook[entry.Name] = entry;
        }

        public static void DeleteEntry(string strEntryName)
        {
            lock (s_phoneBook) s_phoneBook.Remove(strEntryName);
        }
    }
}
