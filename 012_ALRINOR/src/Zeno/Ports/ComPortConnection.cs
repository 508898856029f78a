/*
 * Holds the settings of a serial port link to a realtime device as a serializable, cloneable
 * object whose Type always reports ComPort. Each property reads or writes one private field. A new
 * instance defaults to 115200 baud, 8 data bits and one stop bit, with parity and handshake None,
 * the zero values of those enums, and no port name.
 */
using System;
using System.Xml.Serialization;

namespace ALRINOR.Zeno.Ports
{
    /// <summary>
    /// Serializable settings of a serial port connection to a realtime device
    /// </summary>
    [Serializable]
    [XmlType(TypeName = "ComPortConnection", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class ComPortConnection : ISerialPort, ALRINOR.Zeno.GNSS.Realtime.IRealtimeDeviceConnection, ICloneable
    {
        #region Private members
        [XmlElement(ElementName = "PortName")]
        private string m_strPortName;
        [XmlElement(ElementName = "Parity")]
        private System.IO.Ports.Parity m_eParity;
        [XmlElement(ElementName = "Handshake")]
        private System.IO.Ports.Handshake m_eHandshake;
        [XmlElement(ElementName = "BaudRate")]
        private int m_nBaud = 115200;
        [XmlElement(ElementName = "DataBits")]
        private int m_nDataBits = 8;
        [XmlElement(ElementName = "StopBits")]
        private System.IO.Ports.StopBits m_eStopBits = System.IO.Ports.StopBits.One;
        #endregion

        #region Constructors
        /// <summary>
        /// A parameterless constructor is required for XML deserialization.
        /// </summary>
        public ComPortConnection()
        {
        }
        public ComPortConnection(string PortName)
        {
            m_strPortName = PortName;
        }
        #endregion

        #region ISerialPort
        public string PortName
        {
            get { return m_strPortName; }
            set { m_strPortName = value; }
        }

        public int BaudRate
        {
            get { return m_nBaud; }
            set { m_nBaud = value; }
        }

        public int DataBits
        {
            get { return m_nDataBits; }
            set { m_nDataBits = value; }
        }

        public System.IO.Ports.Parity Parity
        {
            get { return m_eParity; }
            set { m_eParity = value; }
        }

        public System.IO.Ports.StopBits StopBits
        {
            get { return m_eStopBits; }
            set { m_eStopBits = value; }
        }

        public System.IO.Ports.Handshake Handshake
        {
            get { return m_eHandshake; }
            set { m_eHandshake = value; }
        }
        #endregion

        #region IRealtimeDeviceConnection
        /// <summary>
        /// Always ComPort, whatever the settings hold.
        /// </summary>
        public ALRINOR.Zeno.GNSS.Realtime.RealtimeDeviceConnectionType Type
        {
            get { return ALRINOR.Zeno.GNSS.Realtime.RealtimeDeviceConnectionType.ComPort; }
        }
        #endregion

        #region ICloneable
        /// <summary>
        /// MemberwiseClone copies every field, and all of them are strings or value types, so the
        /// copy can be changed without affecting the original.
        /// </summary>
        public object Clone()
        {
            return MemberwiseClone();
        }
        #endregion
    }
}
