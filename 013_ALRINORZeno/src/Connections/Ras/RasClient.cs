/*
 * Wraps RAS calls and a few registry settings used for dial-up connections on the device. Device
 * and connection enumeration size native struct arrays from a count call, set each element's
 * dwSize, then wrap the results. GetConnection reuses an open connection whose entry name matches.
 * Otherwise it first makes sure a fixed dialing location exists and is current under the user's
 * dial settings, then creates a new connection object. Further helpers read, set and delete the
 * modem dial modifier, and parse modem PDP context replies into context ID and APN pairs.
 */
using System;
using System.Collections.Generic;
using log4net;
using ALRINOR.Windows;
using Microsoft.Win32;

namespace ALRINOR.Zeno.Connections.Ras
{
    /// <summary>
    /// Provides a simple wrapper for the RAS API methods.
    /// </summary>
    internal static class RasClient
    {
        private static readonly ILog log =
            LogManager.GetLogger(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Returns the first device whose name and type both match, ignoring case, or null when
		/// none does.
		/// </summary>
		public static RasDeviceInfo GetDevice(string bluetoothFriendlyName, string devicetype)
		{
			RasDeviceInfo[] devices = GetDevices();
			foreach(RasDeviceInfo device in devices)
			{
				if((string.Compare(bluetoothFriendlyName, device.DeviceName, true) == 0) && (string.Compare(device.DeviceType, devicetype, true) == 0))
				{
					return device;
				}
			}
			return null;
		}

        public static RasDeviceInfo[] GetDevices()
        {
            RasDeviceInfo[] result = new RasDeviceInfo[0];
            int numDeviceInfo;
            int numEntriesAlloc;
            Ras.Check("RasGetDeviceCount", Ras.GetDeviceCount(out numDeviceInfo, out numEntriesAlloc));

            WinNative.RASDEVINFO[] rasDeviceInfoArray = new WinNative.RASDEVINFO[numEntriesAlloc];
            int structSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(WinNative.RASDEVINFO));
            for (int i = 0; i < rasDeviceInfoArray.Length; i++)
            {
                // Each native struct needs dwSize set before the enumeration call fills it.
                rasDeviceInfoArray[i].dwSize = structSize;
            }
            Ras.Check("RasEnumDevices", WinNative.RasEnumDevices(rasDeviceInfoArray, ref numDeviceInfo, ref numEntriesAlloc));
            // The entry count left in numEntriesAlloc after the call decides how many devices are
            // wrapped; zero gives an empty array.
            if (numEntriesAlloc > 0)
            {
                result = new RasDeviceInfo[numEntriesAlloc];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = new RasDeviceInfo(rasDeviceInfoArray[i]);
                }
            }
            return result;
        }

		private static void SetDialProperties()
		{
			using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"\ControlPanel\Dial"))
			{
				using (RegistryKey keyLocations = Registry.CurrentUser.CreateSubKey(@"\ControlPanel\Dial\Locations"))
				{
					string[] locationNames = keyLocations.GetValueNames();
					string[] currentLocation = new string[] { "System1300", "G", "G", "G" };
					string subkeyName = null;
					int currentMaximumLocation = 0;
					// Each value name is read as a location number to track the highest one, and a
					// value whose four strings all match currentLocation stops the search with
					// that name.
					foreach (string locationName in locationNames)
					{
						int locationNumber = Convert.ToInt32(locationName);
						if (locationNumber > currentMaximumLocation)
						{
							currentMaximumLocation = locationNumber;
						}
						string[] locationValue = keyLocations.GetValue(locationName) as string[];
						if (locationValue != null && locationValue.Length == currentLocation.Length)
						{
							bool equal = true;
							for (int j = 0; j < locationValue.Length; j++)
							{
								if (locationValue[j] != currentLocation[j])
								{
									equal = false;
									break;
								}
							}
							if (equal)
							{
								subkeyName = locationName;
								break;
							}
						}
					}
					// With no match, the new location takes the next number and HighLocID is set
					// one above it; with names "0" and "1", location "2" is written and HighLocID
					// becomes 3.
					if (subkeyName == null)
					{
						currentMaximumLocation++;
						subkeyName = currentMaximumLocation.ToString();
						keyLocations.SetValue(subkeyName, currentLocation, RegistryValueKind.MultiString);
						currentMaximumLocation++;
						key.SetValue("HighLocID", currentMaximumLocation.ToString(), RegistryValueKind.DWord);
						keyLocations.Flush();
					}
					// CurrentLoc points at the matched or newly written location either way.
					key.SetValue("CurrentLoc", subkeyName, RegistryValueKind.DWord);
					key.Flush();
				}
			}
		}

        public static RasConnection GetConnection(string entryName, string user, string password, string domain)
        {
            int wininetFlags = 0;
            WinNative.InternetGetConnectedState(ref wininetFlags, 0);
            if ((wininetFlags & 0x10) != 0x10) // INTERNET_RAS_INSTALLED
            {
                throw new NotSupportedException();
            }

            RasConnection result = null;
            RasConnection[] rasConnections = GetConnections();
            // The entry name match is exact and case-sensitive. A reused connection keeps its own
            // credentials, and the user, password and domain arguments are used only for a new
            // one.
            foreach (RasConnection test in rasConnections)
            {
                if (test.EntryName == entryName)
                {
                    result = test;
                    break;
                }
            }
            if (result == null)
            {
                // fix \ControlPanel\Dial\Locations. This is needed for bluetooth
                SetDialProperties();

                result = new RasConnection(user, password, domain);
                result.EntryName = entryName;
            }
            return result;
        }

        public static RasConnection[] GetConnections()
        {
            RasConnection[] result = new RasConnection[0];
            int size;
            int count;
            Ras.Check("RasGetConnectionCount", Ras.GetConnectionCount(out size, out count));
            if (count > 0)
            {
                WinNative.RASCONN[] conn = new WinNative.RASCONN[count];
                int rasconnSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(WinNative.RASCONN));
                for (int i = 0; i < conn.Length; i++)
                {
                    conn[i].dwSize = rasconnSize;
                }
                // The buffer size passed is in bytes, count times struct size, and count is then
                // replaced by the number actually returned, which sizes the result.
                size = count * rasconnSize;
                Ras.Check("RasEnumConnections", WinNative.RasEnumConnections(conn, ref size, out count));
                result = new RasConnection[count];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = new RasConnection(conn[i]);
                }
            }
            return result;
        }

        public static bool EntryExist(string entryName)
        {
            return RasEntry.Exist(entryName);
        }

        public static RasEntry[] GetEntries()
        {
            return RasEntry.GetEntries();
        }

        public static void SetEntry(RasEntry entry)
        {
            RasEntry.SetEntry(entry);
        }

        public static void DeleteEntry(string entryName)
        {
            RasEntry.DeleteEntry(entryName);
        }

		public static string GetDialModifier()
		{
            string dialModiferValue;
			// CreateSubKey opens the key, creating it if absent; the result is null when the value
			// is missing or not a string.
			using (RegistryKey unimodemConfig = Registry.LocalMachine.CreateSubKey(@"\Drivers\Unimodem\Config"))
			{
                dialModiferValue = unimodemConfig.GetValue("DialModifier") as string;
            }
            return dialModiferValue;
        }

		public static void SetDialModifier(string command)
		{
			// Null or empty commands are ignored, so clearing the modifier needs
			// DeleteDialModifier.
			if (string.IsNullOrEmpty(command)) { return; }
			using (RegistryKey unimodemConfig = Registry.LocalMachine.CreateSubKey(@"\Drivers\Unimodem\Config"))
			{
                unimodemConfig.SetValue("DialModifier", command, RegistryValueKind.String);
				unimodemConfig.Flush();
			}
		}

		public static void DeleteDialModifier()
		{
			using (RegistryKey unimodemConfig = Registry.LocalMachine.CreateSubKey(@"\Drivers\Unimodem\Config"))
			{
				// Returns without change when no modifier is stored.
				if (unimodemConfig.GetValue("DialModifier") == null) { return; }
				unimodemConfig.DeleteValue("DialModifier");
				unimodemConfig.Flush();
			}
		}

		public static RasPDPContext[] ParsePDPContextString(string answer)
		{
			// Empty input returns null, while input with no usable line returns an empty array.
			if (string.IsNullOrEmpty(answer)) { return null; }

			List<RasPDPContext> pdpContexts = new List<RasPDPContext>();

			string[] lines = answer.Split('\n', '\r');
			foreach (string str in lines)
			{
				if (string.IsNullOrEmpty(str)) { continue; }
				if (str.StartsWith("+CGDCONT:", StringComparison.OrdinalIgnoreCase))
				{
					// +CGDCONT: 1,"IP","internet.t-mobile.net"
					string[] pdp = str.Split(',');
					// Lines are kept only if they have at least three fields, the second is "IP"
					// in quotes (case ignored), and the first field is long enough to hold a digit
					// after the prefix.
					if (pdp.Length < 3 || string.Compare(pdp[1], @"""IP""", true) != 0 || pdp[0].Length < 10) { continue; }
					// For +CGDCONT: 1,"IP","web", pdp[0] is "+CGDCONT: 1", so the cid is " 1",
					// which Convert.ToInt32 reads as 1, and the quotes around "web" are removed to
					// give the APN web.
					string cid = pdp[0].Substring(9);
					string apn = pdp[2].Substring(1, pdp[2].Length - 2);
					if (string.IsNullOrEmpty(apn)) { continue; }
					RasPDPContext pdpContext = new RasPDPContext(
						Convert.ToInt32(cid),
						apn);
					pdpContexts.Add(pdpContext);
				}
			}
			return pdpContexts.ToArray();
		}
	}
}
