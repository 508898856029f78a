/*
 * Stores a Bluetooth receiver connection as a numeric address that XML serialization keeps, and
 * turns it back into a live device on demand. The Device getter looks the address up among paired
 * radio devices, then among paired modem devices, activates the match and writes its address back.
 */
using ALRINOR.Zeno.Connections.Bluetooth;
using System.Xml.Serialization;
using System;
using ALRINOR.Zeno.Connections;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    [Serializable, XmlType(TypeName = "BluetoothConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    internal class BluetoothConnection : IRealtimeDeviceConnection
    {
        /// <summary>
        /// Not serialized; the Device getter rebuilds it from m_lBluetoothAddress.
        /// </summary>
        [XmlIgnore]
        private BluetoothDevice m_btDevice;

        [XmlElement(ElementName = "BluetoothAddress")]
        private long m_lBluetoothAddress;

        public BluetoothDevice Device
        {
            get
            {
                try
                {
                    // A lookup happens only while no device is cached and the address is positive,
                    // so an address of zero or less never triggers a search.
                    if (m_btDevice == null && m_lBluetoothAddress > 0)
                    {
                        m_btDevice = SearchDevice(GNSSMeasurementEngine.PairedBluetoothDevicesManager.GetPairedRadioDevices(), m_lBluetoothAddress);
                        if (m_btDevice == null)
                        {
                            m_btDevice = SearchDevice(GNSSMeasurementEngine.PairedBluetoothDevicesManager.GetPairedModemDevices(), m_lBluetoothAddress);
                        }
                    }

                    if (m_btDevice != null)
                    {
                        m_btDevice.ActivateDevice();
                        // Refreshes the stored address from the device, so a device assigned
                        // through the setter has its address stored on the next read.
                        m_lBluetoothAddress = m_btDevice.Address;
                    }
                }
                catch
                {
                }
                // Any exception above is dropped, and whatever is cached, possibly null, is
                // returned.
                return m_btDevice;
            }
            set
            {
                m_btDevice = value;
            }
        }

        /// <summary>
        /// Linear scan that returns the first non-null device whose address equals lBTAddress, or
        /// null when none matches.
        /// </summary>
        private BluetoothDevice SearchDevice(BluetoothDevice[] arrBtDevices, long lBTAddress)
        {
            foreach (BluetoothDevice btDevice in arrBtDevices)
            {
                if (btDevice != null && btDevice.Address == lBTAddress)
                {
                    return btDevice;
                }
            }
            return null;
        }

        public RealtimeDeviceConnectionType Type
        {
            get { return RealtimeDeviceConnectionType.Bluetooth; }
        }
    }
}
