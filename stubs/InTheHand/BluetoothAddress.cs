// Stand-in for InTheHand.Net.BluetoothAddress (32feet): a 48-bit device address.
using System;
using System.Globalization;

namespace InTheHand.Net
{
    public sealed class BluetoothAddress
    {
        private readonly long _address;

        public BluetoothAddress(long address)
        {
            _address = address & 0xFFFFFFFFFFFFL;
        }

        public long ToInt64()
        {
            return _address;
        }

        public static BluetoothAddress Parse(string text)
        {
            return new BluetoothAddress(long.Parse(text.Replace(":", "").Replace("-", "").Trim(), NumberStyles.HexNumber, CultureInfo.InvariantCulture));
        }

        // 32feet writes the address as 12 hex digits without separators.
        public override string ToString()
        {
            return _address.ToString("X12", CultureInfo.InvariantCulture);
        }

        public override bool Equals(object obj)
        {
            BluetoothAddress other = obj as BluetoothAddress;
            return other != null && other._address == _address;
        }

        public override int GetHashCode()
        {
            return _address.GetHashCode();
        }
    }
}
