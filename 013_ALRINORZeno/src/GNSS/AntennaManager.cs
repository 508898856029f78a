/*
 * Searches for an external GNSS antenna and reports finds through events. For Bluetooth, it raises
 * one event per paired radio device. For cable, it probes each port with the GNSS drivers and
 * records the first driver that recognises an antenna there, keyed by antenna name.
 * SearchExternalAntenna has to run before SetupConnection, which looks up a name recorded by the
 * latest search and hands that driver and a fresh port to the measurement engine. Stop may be
 * called while a search runs; the volatile flag is checked between devices, ports and drivers. The
 * Resource class serves the dialog's texts from the GNSS resource manager and draws the antenna
 * pictures at run time.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using ALRINOR.Zeno.Connections.Bluetooth;
using ALRINOR.Zeno.Ports;

namespace ALRINOR.Zeno
{
    /// <summary>A process that reports its progress as status messages.</summary>
    interface IStatusIndicatorProcessEvents
    {
        event StatusIndicatorProcessEvents.OnStatusMessageEventHandler OnStatusMessage;
    }
}

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Looks for external antennas: on the serial ports (cable) every GNSS driver asks what answers;
    /// over Bluetooth the paired devices are offered. The antenna the user picks is then set up as
    /// the engine's device.
    /// </summary>
    internal class AntennaManager : IStatusIndicatorProcessEvents
    {
        public enum AntennaConnectionType
        {
            Bluetooth,
            ComPort
        }

        public delegate void OnCableAntennaFoundEventHandler(string PortName, string AntennaName);
        public delegate void OnBluetoothAntennaFoundEventHandler(object Device);

        public event OnCableAntennaFoundEventHandler OnCableAntennaFound;
        public event OnBluetoothAntennaFoundEventHandler OnBluetoothAntennaFound;
        public event StatusIndicatorProcessEvents.OnStatusMessageEventHandler OnStatusMessage;

        private volatile bool m_bStop;
        /// <summary>
        /// Maps antenna name to the driver that recognised it and the port name. The cable search
        /// fills it and SetupConnection reads it. A name found on two ports keeps the later port.
        /// </summary>
        private readonly Dictionary<string, KeyValuePair<ISurveyDeviceDriver, string>> m_dicFound = new Dictionary<string, KeyValuePair<ISurveyDeviceDriver, string>>();
        private readonly List<string> m_lstPorts = new List<string>();

        /// <summary>Ports searched besides the serial ports of the system (e.g. the device's current port).</summary>
        public IList<string> AdditionalPorts { get { return m_lstPorts; } }

        public bool SearchExternalAntenna(AntennaConnectionType eType)
        {
            // Each search starts unstopped and forgets earlier finds, so SetupConnection only sees
            // antennas from the latest cable search.
            m_bStop = false;
            m_dicFound.Clear();
            if (eType == AntennaConnectionType.Bluetooth)
            {
                BluetoothDevice[] arrDevices = GNSSMeasurementEngine.PairedBluetoothDevicesManager.GetPairedRadioDevices();
                foreach (BluetoothDevice dev in arrDevices)
                {
                    if (m_bStop) break;
                    if (OnBluetoothAntennaFound != null) OnBluetoothAntennaFound(dev);
                }
                // Reports whether any paired radio exists, even if Stop ended the event loop
                // early. The found list stays empty, so SetupConnection cannot connect these
                // devices.
                return arrDevices.Length > 0;
            }

            // AdditionalPorts come first, then each system port not already listed. For example,
            // additional {COM5} with system {COM1, COM5} gives COM5, COM1.
            List<string> lstPorts = new List<string>(m_lstPorts);
            foreach (string strPort in SerialPort.GetPortNames())
                if (!lstPorts.Contains(strPort)) lstPorts.Add(strPort);
            foreach (string strPort in lstPorts)
            {
                if (m_bStop) break;
                Status(strPort + " ...");
                // One port object per port, shared by every driver tried on it.
                ComPort port = new ComPort(strPort);
                foreach (ISurveyDeviceDriver drv in GNSSMeasurementEngine.SurveyDeviceDriverFactory.GetDrivers(SurveyDeviceDriverType.GNSS))
                {
                    string strAntenna;
                    IGNSSDeviceDriver gnssDrv = drv as IGNSSDeviceDriver;
                    // Skips drivers that are not GNSS drivers or do not recognise the antenna.
                    // Once one driver recognises it, the break below stops trying further drivers
                    // on this port.
                    if (m_bStop || gnssDrv == null || !gnssDrv.IsConnectedAntennaSupported(port, out strAntenna)) continue;
                    m_dicFound[strAntenna] = new KeyValuePair<ISurveyDeviceDriver, string>(drv, strPort);
                    if (OnCableAntennaFound != null) OnCableAntennaFound(strPort, strAntenna);
                    break;
                }
            }
            // True if at least one antenna was recorded, including ports probed before a Stop.
            return m_dicFound.Count > 0;
        }

        public void Stop()
        {
            m_bStop = true;
        }

        /// <summary>Connects the engine to the antenna found under the name.</summary>
        public bool SetupConnection(string strAntennaName, AntennaConnectionType eType)
        {
            KeyValuePair<ISurveyDeviceDriver, string> found;
            // Only cable finds can be connected. A Bluetooth type, or a name the last search did
            // not record, returns false without touching the engine.
            if (eType != AntennaConnectionType.ComPort || !m_dicFound.TryGetValue(strAntennaName, out found)) return false;
            GNSSMeasurementEngine.UseAntenna(found.Key, new ComPort(found.Value));
            // UseAntenna has already called Connect, so this only reports whether the engine's
            // device ended up connected.
            return GNSSMeasurementEngine.Device.IsConnected();
        }

        private void Status(string strMsg)
        {
            if (OnStatusMessage != null) OnStatusMessage(strMsg);
        }
    }
}

namespace ALRINOR.Zeno.GNSS.Properties
{
    /// <summary>The texts and pictures of the antenna selection dialog.</summary>
    internal static class Resource
    {
        public static string Cable { get { return GNSS.Resource.Cable; } }
        /// <summary>
        /// Each read asks the resource manager again, so the text follows the current UI culture at
        /// the time of the call.
        /// </summary>
        public static string BTN_SEARCH { get { return GNSS.Resource.ResourceManager.GetString("BTN_SEARCH"); } }
        public static string BTN_STOP { get { return GNSS.Resource.ResourceManager.GetString("BTN_STOP"); } }
        public static string MsgActivationDone { get { return GNSS.Resource.ResourceManager.GetString("MsgActivationDone"); } }
        public static string MsgActivationFailed { get { return GNSS.Resource.ResourceManager.GetString("MsgActivationFailed"); } }
        public static string MsgConnectedToAntennaN { get { return GNSS.Resource.ResourceManager.GetString("MsgConnectedToAntennaN"); } }
        public static string MsgFailedToConnectToAntennaN { get { return GNSS.Resource.ResourceManager.GetString("MsgFailedToConnectToAntennaN"); } }
        public static string MsgNoAntennaFound { get { return GNSS.Resource.ResourceManager.GetString("MsgNoAntennaFound"); } }
        public static string MsgSearchingContd { get { return GNSS.Resource.ResourceManager.GetString("MsgSearchingContd"); } }
        public static string MsgSelectAntenna { get { return GNSS.Resource.ResourceManager.GetString("MsgSelectAntenna"); } }
        public static System.Drawing.Bitmap GG02AntennaImageColor { get { return AntennaImage("GG02"); } }
        public static System.Drawing.Bitmap GG03AntennaImageColor { get { return AntennaImage("GG03"); } }

        /// <summary>
        /// Each call builds a new 64×64 bitmap (white ground, a gold ellipse, and the name in bold
        /// below it), which the caller then owns.
        /// </summary>
        private static System.Drawing.Bitmap AntennaImage(string strName)
        {
            System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(64, 64);
            using (System.Drawing.Graphics g = System.Drawing.Graphics.FromImage(bmp))
            using (System.Drawing.Font font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 10f, System.Drawing.FontStyle.Bold))
            {
                g.Clear(System.Drawing.Color.White);
                g.FillEllipse(System.Drawing.Brushes.Gold, 8, 8, 48, 24);
                g.DrawString(strName, font, System.Drawing.Brushes.Black, 10, 38);
            }
            return bmp;
        }
    }
}
