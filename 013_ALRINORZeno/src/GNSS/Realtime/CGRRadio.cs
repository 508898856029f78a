/*
 * Drives a radio modem over a serial port with text commands. Setting RadioChannel writes a
 * channel command, checks the reply for OK, then queries the frequency and caches it. The serial
 * link is created lazily: DeviceConnection first supplies a connection description with fixed
 * settings, and a SerialPort is then built from that description's name, baud rate, parity, data
 * bits and stop bits. ConfigureDevice opens the port and re-sends the stored channel through the
 * same setter.
 */
using System;
using System.Text;
using System.Threading;
using System.IO.Ports;
using System.Xml.Serialization;
using log4net;

using ALRINOR.Zeno.Ports;
using  ALRINOR.Zeno.GNSS;

namespace  ALRINOR.Zeno.GNSS.Realtime
{
    [Serializable]
    [XmlType(TypeName = "CGRRadio", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    internal class CGRRadio : Radio
    {
        #region Internal Fields
        /// <summary>
        /// Channel number last requested. It is stored before the device confirms it, so a failed
        /// set still leaves the new value here.
        /// </summary>
        [XmlElement(ElementName = "RadioChannel")]
        private int m_nRadioChannel;
        /// <summary>
        /// Frequency parsed from the text before "MHz" in the device reply. It is NaN until a
        /// frequency query succeeds and is reset to NaN on every channel change.
        /// </summary>
        [XmlElement(ElementName = "Frequency")]
        private double m_dFrequency = double.NaN;

        #endregion

        #region Constructors

        public CGRRadio()
        {

        }

        ~CGRRadio()
        {

        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Requires the serial port to exist already, then re-applies the stored channel; any
        /// exception from the channel setter reaches the caller.
        /// </summary>
        public override void ConfigureDevice()
        {
            if (m_SerialPort == null)
            {
                throw new Exception("Serial port not created!");
            }

            log.Debug("Trying to open the port to configure the device");

            if (!m_SerialPort.IsOpen) m_SerialPort.Open();

            log.Debug("Successfully opened the port to configure the device");

            // The configuration is always the same
            this.RadioChannel = m_nRadioChannel;
        }
        #endregion

        #region Public Properties

        public override IRealtimeDeviceConnection DeviceConnection
        {
            get
            {
                // Built once and cached, and the setter below refuses replacement, so 19200 baud,
                // 8 data bits, no parity, one stop bit and no handshake are the settings this
                // radio uses.
                if (m_rtDeviceConnection == null)
                {
                    ISerialPort serialPort = new ComPortConnection("COM6:")
                    {
                        BaudRate = 19200,
                        StopBits = StopBits.One,
                        DataBits = 8,
                        Parity = Parity.None,
                        Handshake = Handshake.None
                    };
                    m_rtDeviceConnection = (IRealtimeDeviceConnection)serialPort;
                }
                return m_rtDeviceConnection;
            }
            set
            {
                throw new Exception("The device connection can not be changed");
            }
        }

        public override Guid ID
        {
            get
            {
                return new Guid("{4DEB9B32-8921-41D8-81DE-9B9F46166042}");
            }
        }
        public override int RadioChannel
        {
            get
            {
                return m_nRadioChannel;
            }
            set
            {
                log.Debug("Trying to set the RadioChannel: " + value.ToString());

                m_nRadioChannel = value;
                // Clearing first means a failed frequency query leaves NaN rather than the
                // previous channel's frequency.
                m_dFrequency = double.NaN;

                if (m_SerialPort == null)
                {
                    ISerialPort serialPort = (ISerialPort)this.DeviceConnection;

                    m_SerialPort = new SerialPort(serialPort.PortName, serialPort.BaudRate, serialPort.Parity, serialPort.DataBits, serialPort.StopBits);
                    // A read with no data waits at most 5 seconds and then throws
                    // TimeoutException; during the channel command that exception reaches the
                    // caller.
                    this.m_SerialPort.ReadTimeout = 5000;
                }
                if (!m_SerialPort.IsOpen) m_SerialPort.Open();

                string strAnswer = "";
                byte[] arrBytes = new byte[4096];

                // Dropping stale input lets the single Read below see only the reply to this
                // command.
                m_SerialPort.DiscardInBuffer();
                m_SerialPort.WriteLine(string.Format("SL$F={0}", m_nRadioChannel));
                // Read returns whatever has arrived, so the pause gives the device time to send
                // its reply before one read of up to 4096 bytes.
                Thread.Sleep(500);

                int n = m_SerialPort.Read(arrBytes, 0, 4096);
                ASCIIEncoding encoding = new ASCIIEncoding();

                strAnswer = encoding.GetString(arrBytes, 0, n);
                log.Debug("Reply from CGR Radio: " + strAnswer);

                // Something went wrong
                if (strAnswer.IndexOf("OK") < 0)
                {
                    throw new Exception("Radio channel could not be set.");
                }
                else
                {
                    log.Debug("Successfully set the RadioChannel");
                    try
                    {
                        log.Debug("Trying to get the frequency");
                        //"SL&FR" Get frequency command
                        this.m_SerialPort.DiscardInBuffer();
                        this.m_SerialPort.WriteLine("SL&FR?");
                        Thread.Sleep(1000);
                        n = m_SerialPort.Read(arrBytes, 0, 4096);
                        encoding = new ASCIIEncoding();
                        strAnswer = encoding.GetString(arrBytes, 0, n);
                        int indexColon = strAnswer.IndexOf("MHz");
                        if (indexColon > 0)
                        {
                            // A reply "458.125MHz" gives 458.125. If "MHz" is missing or at
                            // position 0, the frequency stays NaN.
                            m_dFrequency = Convert.ToDouble(strAnswer.Substring(0, indexColon),
                                System.Globalization.CultureInfo.InvariantCulture);
                        }

                        log.Debug("Frequency: " + m_dFrequency.ToString());
                    }
                    catch (Exception ex)
                    {
                        // Failures of the frequency query are only logged; the channel was already
                        // accepted, and Frequency stays NaN.
                        AppUtilities.LogError(log, ex);
                    }
                }
            }
        }
        public override double Frequency
        {
            get
            {
                return m_dFrequency;
            }
            set
            {
                throw new Exception("not supported");
            }
        }

        [XmlIgnore]
        private static readonly ILog log = LogManager.GetLogger("ALRINOR.Zeno.GNSS.Realtime.Radio");

        #endregion
    }
}
