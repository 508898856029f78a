// Part of the 32feet stand-in: the Bluetooth devices "in range". Each one is a TCP listener on
// 127.0.0.1, named in the setting INTHEHAND_BLUETOOTH_DEVICES as "ADDRESS|PORT|NAME;ADDRESS|PORT|NAME"
// (ADDRESS as 12 hex digits, e.g. 000A3A58F310|50123|TS16 LR).
using System;
using System.Collections.Generic;
using System.Globalization;

namespace InTheHand.Net
{
    internal sealed class StandInDevice
    {
        public BluetoothAddress Address;
        public int Port;
        public string Name;
    }

    internal static class StandInDevices
    {
        public const string Setting = "INTHEHAND_BLUETOOTH_DEVICES";

        public static List<StandInDevice> All()
        {
            List<StandInDevice> list = new List<StandInDevice>();
            string value = Environment.GetEnvironmentVariable(Setting);
            if (string.IsNullOrEmpty(value)) return list;
            foreach (string entry in value.Split(';'))
            {
                string[] parts = entry.Split(new char[] { '|' }, 3);
                if (parts.Length < 2 || parts[0].Trim().Length == 0) continue;
                StandInDevice device = new StandInDevice();
                device.Address = BluetoothAddress.Parse(parts[0]);
                device.Port = int.Parse(parts[1].Trim(), CultureInfo.InvariantCulture);
                device.Name = parts.Length > 2 ? parts[2] : device.Address.ToString();
                list.Add(device);
            }
            return list;
        }

        public static StandInDevice Find(BluetoothAddress address)
        {
            if (address == null) return null;
            foreach (StandInDevice device in All())
            {
                if (device.Address.Equals(address)) return device;
            }
            return null;
        }
    }
}
