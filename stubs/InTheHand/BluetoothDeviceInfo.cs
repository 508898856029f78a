// Stand-in for InTheHand.Net.Sockets.BluetoothDeviceInfo (32feet): address and name of a remote device.
namespace InTheHand.Net.Sockets
{
    public class BluetoothDeviceInfo
    {
        private string _deviceName;

        public BluetoothDeviceInfo(BluetoothAddress address)
        {
            DeviceAddress = address;
        }

        public BluetoothAddress DeviceAddress { get; private set; }

        // Like 32feet: a device whose name is not known shows its address.
        public string DeviceName
        {
            get
            {
                if (_deviceName != null) return _deviceName;
                StandInDevice device = StandInDevices.Find(DeviceAddress);
                return device != null ? device.Name : DeviceAddress.ToString();
            }
            set { _deviceName = value; }
        }
    }
}
