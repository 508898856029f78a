// Stand-in for InTheHand.Net.Bluetooth.BluetoothRadio (32feet): the local radio of this machine.
// Its mode is kept in the process (start value from INTHEHAND_BLUETOOTH_RADIO_MODE, default Connectable);
// its address is the hardware address of the first network interface that has one.
using System;
using System.Net.NetworkInformation;

namespace InTheHand.Net.Bluetooth
{
    public class BluetoothRadio
    {
        private static BluetoothRadio _primary;
        private static readonly object _lock = new object();
        private RadioMode _mode;

        private BluetoothRadio()
        {
            string mode = Environment.GetEnvironmentVariable("INTHEHAND_BLUETOOTH_RADIO_MODE");
            _mode = string.IsNullOrEmpty(mode) ? RadioMode.Connectable : (RadioMode)Enum.Parse(typeof(RadioMode), mode, true);
        }

        public static BluetoothRadio PrimaryRadio
        {
            get
            {
                lock (_lock)
                {
                    if (_primary == null) _primary = new BluetoothRadio();
                    return _primary;
                }
            }
        }

        public RadioMode Mode
        {
            get { return _mode; }
            set { _mode = value; }
        }

        public BluetoothAddress LocalAddress
        {
            get
            {
                try
                {
                    foreach (NetworkInterface ni in NetworkInterface.GetAllNetworkInterfaces())
                    {
                        if (ni.NetworkInterfaceType == NetworkInterfaceType.Loopback) continue;
                        byte[] mac = ni.GetPhysicalAddress().GetAddressBytes();
                        if (mac.Length != 6) continue;
                        long value = 0;
                        foreach (byte b in mac) value = (value << 8) | b;
                        if (value != 0) return new BluetoothAddress(value);
                    }
                }
                catch (NetworkInformationException)
                {
                }
                return new BluetoothAddress(0);
            }
        }
    }
}
