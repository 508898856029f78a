// Stand-in for InTheHand.Net.Bluetooth.BluetoothService (32feet): the service class ids in use.
using System;

namespace InTheHand.Net.Bluetooth
{
    public static class BluetoothService
    {
        // Serial Port Profile (SPP), UUID 0x1101 on the Bluetooth base UUID.
        public static readonly Guid SerialPort = new Guid("00001101-0000-1000-8000-00805F9B34FB");
    }
}
