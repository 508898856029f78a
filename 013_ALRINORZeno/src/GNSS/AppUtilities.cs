using System;
using System.Collections.Generic;
using Microsoft.WindowsCE.Forms;
using System.Diagnostics;
using System.Windows.Forms;

using System.Text.RegularExpressions;
using System.IO.Ports;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.Realtime;
using Microsoft.Win32;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.Utilities;
using Alrinor.Zeno.Geodesy;
using log4net;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Represents a class including utility methods for GNSS applications.
    /// </summary>
    internal class AppUtilities
    {
        /// <summary>
        /// The resource text is read once when the type initializes. A later change of UI culture
        /// does not update it.
        /// </summary>
        private static String m_strOptionAny = Resource.OptionAny;
        private static ILog m_log = LogManager.GetLogger("ALRINOR.Zeno.GNSS.AppUtilities");

        /// <summary>
        /// Creates an instance of the AppUtilities class.
        /// </summary>
        public AppUtilities()
        {
        }

        public static void LogError(ILog log, Exception ex)
        {
            try
            {
                // Failures while logging are swallowed, so reporting an error never throws out of
                // the caller's own catch block.
                log.Error("Exception: Message: " + ex.Message + " StackTrace: " + ex.StackTrace);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Represents InputPanel instance for current WinCE application.
        /// </summary>
        public static InputPanel SoftInputPanel
        {
            get
            {
                // The panel is created lazily and then reused, so every caller shares one
                // InputPanel.
                if (m_inputPanel == null)
                {
                    m_inputPanel = new InputPanel();
                }

                return m_inputPanel;
            }
        }
        public const string SBASProfileName = "SBAS";
        private static InputPanel m_inputPanel;

        /// <summary>
        /// Sets the geoid model for the specified coordinate system device.
        /// </summary>
        /// <param name="crdSysSupport">The coordinate system support of the device.</param>
        /// <param name="strGeoidFile">The geoid file to use. Null is also accepted.</param>
        public static void SetGeoidModelOnDevice(ICoordinateSystemSupport crdSysSupport, String strGeoidFile)
        {
            // A null support object is ignored, so callers may pass a device without coordinate
            // system support.
            if (crdSysSupport == null)
            {
                return;
            }

            ICoordinateSystem sys = null;
            if (crdSysSupport.SpatialReference != null)
            {
                sys = crdSysSupport.SpatialReference.CoordinateSystem;
            }

            // A WGS84 geographic system is created only when the device has none and a geoid file
            // is given. With no system and a null or empty file, the method changes nothing.
            if (sys == null && !String.IsNullOrEmpty(strGeoidFile))
            {
                ISpatialReferenceFactory spRefFactory = new SpatialReferenceFactoryClass();
                crdSysSupport.SpatialReference = spRefFactory.CreateGeographicCoordinateSystem(alrinorGeoCSType.alrinorGeoCS_WGS84);
                sys = crdSysSupport.SpatialReference.CoordinateSystem;
            }

            if (sys != null)
            {
                IGeoidModel geoidModel = null;
                // A null or empty file leaves geoidModel null. It is then written to the datum,
                // which clears any geoid model set before.
                if (!String.IsNullOrEmpty(strGeoidFile))
                {
                    geoidModel = new AlrinorGeoidModelClass();
                    geoidModel.Dataset = strGeoidFile;
                }

                IDatum datum = sys.Datum;
                // With no geoid on the datum, a vertical datum is defined with empty names that
                // carries the model. The cast expects the datum to implement IVerticalDatum. If it
                // does not, "as" yields null and the call throws NullReferenceException, which is
                // not caught here.
                if (datum.Geoid == null)
                {
                    (datum as IVerticalDatum).DefineEx("", "", geoidModel);
                }
                else
                {
                    datum.Geoid.GeoidModel = geoidModel;
                }
                // Assigning the spatial reference to itself makes its setter run again, now with
                // the edited datum. The geoid change above only touches the object reached through
                // sys, so without this line the setter is never called after that change.
                crdSysSupport.SpatialReference = crdSysSupport.SpatialReference;
            }
        }

        /// <summary>
        /// Sets the new parent for an existing window .
        /// </summary>
        /// <param name="hwndChild">The window handle to change its parent.</param>
        /// <param name="hwndNewParent">The window handle of the new parent.</param>
        /// <param name="wizPage">The wizard page wehere the existing window is shown.</param>
        /// <param name="ctrlNewParent">The wizard page user control where the existing window shall be shown.</param>
        public static void SetParent(IntPtr hwndChild, IntPtr hwndNewParent, IWizardPage wizPage, Control ctrlNewParent)
        {
            try
            {
                // Any exception from the native calls is swallowed. The child window may then keep
                // its old parent or position.
                NativeMethods.SetParent(hwndChild, hwndNewParent);
                // This places the child at the new parent's origin, sized to the control's width
                // and height. The last argument asks for a repaint.
                NativeMethods.MoveWindow(hwndChild, 0, 0, ctrlNewParent.Width, ctrlNewParent.Height, 1);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Gets the list of all reference antennas of the device.
        /// </summary>
        /// <returns>An array of reference antennas.</returns>
        public static ListItem[] GetReferenceAntennaList()
        {
            List<ListItem> antList = new List<ListItem>();

            try
            {
                GNSSAntennaFile antFile = ALRINOR.Zeno.Devices.Utilities.AntennaFile;
                IGNSSAntenna ant = null;
                // Reading stops when the file reports no further entry or hands back a null
                // antenna.
                bool bContinue = antFile.ReadFirstAntenna(GNSSAntennaFile.AntennaUsageType.ReferenceAntenna, out ant);
                while (bContinue && ant != null)
                {
                    antList.Add(new ListItem(ant, ant.Name));
                    bContinue = antFile.ReadNextAntenna(GNSSAntennaFile.AntennaUsageType.ReferenceAntenna, out ant);
                }
            }
            catch (Exception ex)
            {
                // If reading fails partway, the antennas read so far are still returned.
                LogError(m_log, ex);
            }

            return antList.ToArray();
        }

        /// <summary>
        /// Gets ListItem for the antenna with the specified name.
        /// </summary>
        /// <param name="strName">The antenna name.</param>
        /// <returns>The corresponding list item.</returns>
        public static ListItem GetReferenceAntennaListItem(String strName)
        {
            // This default, Automatic with a null value, is returned when the name is null or
            // empty, is not found, or the search throws.
            ListItem liAnt = new ListItem(null, Resource.OptionAutomatic);

            try
            {
                if (!String.IsNullOrEmpty(strName))
                {
                    IGNSSAntenna antenna = null;
                    GNSSAntennaFile antFile = ALRINOR.Zeno.Devices.Utilities.AntennaFile;
                    if (antFile.SearchAntennaByName(strName, out antenna))
                    {
                        liAnt.Value = antenna;
                        liAnt.DisplayText = antenna.Name;
                    }
                }
            }
            catch (Exception ex)
            {
                LogError(m_log, ex);
            }
            return liAnt;
        }

        /// <summary>
        /// Returns the registry path of the SimPin key.
        /// </summary>
        public static String SIMPinRegistryPath
        {
            get
            {
                return "\\ControlPanel\\Gprs";
            }
        }
        /// <summary>
        /// Returns the registry value name of the SimPin key.
        /// </summary>
        public static String SIMPinRegistryValueName
        {
            get
            {
                return "SimPin";
            }
        }

        /// <summary>
        /// Reads the system font height from the registry and sets the font adjustment accordingly.
        /// </summary>
        private static void CheckForSystemFont()
        {
            try
            {
                // The flag is set before the registry read, so a failed read is not retried on
                // each property access. After a failure the defaults stay: adjustment 5 and not a
                // big font.
                m_bSystemFontAlreadyRead = true;

                // CreateSubKey opens the key, or creates it if absent. If the "Ht" value is
                // missing, GetValue returns null and ToString throws. The catch below then keeps
                // the defaults.
                using (RegistryKey keySysFont = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(c_strRegKeySysFont))
                {
                    String strHt = keySysFont.GetValue(c_strRegKeyHt).ToString();

                    // The heights are compared as decimal strings, so the stored value must read
                    // exactly "700" or "550" to match.
                    if (strHt == c_nSysFontHtBig.ToString())
                    {
                        m_fFontAdjustment = 5;
                        m_bSystemSetToBigFont = true;
                    }
                    else if (strHt == c_nSysFontHtOpt.ToString())
                    {
                        m_fFontAdjustment = 5;
                        m_bSystemSetToBigFont = true;
                    }
                    keySysFont.Close();
                }
            }
            catch
            {
                //No exception handling required.
            }
        }
        public static bool IsSystemSetToBigFont
        {
            get
            {
                // The registry is read only on the first access of this property or FontReduction.
                // Later registry changes are not seen until restart.
                if (!m_bSystemFontAlreadyRead)
                {
                    CheckForSystemFont();
                }
                return m_bSystemSetToBigFont;
            }
        }
        public static float FontReduction
        {
            get
            {
                // This shares the lazy read with IsSystemSetToBigFont, so whichever property is
                // read first triggers it.
                if (!m_bSystemFontAlreadyRead)
                {
                    CheckForSystemFont();
                }
                return m_fFontAdjustment;
            }
        }
        /// <summary>
        /// Converts the RTK data format listitem to a RTKDataFormat enum value.
        /// </summary>
        /// <param name="rtkDataFormatListItem">The RTK data format EnumListItem instance.</param>
        /// <returns>The corresponding RTKDataFormat enum value.</returns>
        public static RTKDataFormat GetRTKDataFormatEnumValue(EnumListItem rtkDataFormatListItem)
        {
            // Enum.ToObject does not validate. A BaseValue with no matching member yields an
            // undefined RTKDataFormat rather than an error.
            return (RTKDataFormat)Enum.ToObject(typeof(RTKDataFormat), rtkDataFormatListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem of the RTKDataFormat enumeration value.
        /// </summary>
        /// <param name="dataFormat">The RTKDataFormat enumeration value.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetRTKDataFormatListItem(RTKDataFormat dataFormat)
        {
            int nBaseValue = (int)dataFormat;

            // Values with no case return this default-constructed item, not null.
            EnumListItem li = new EnumListItem();

            switch (dataFormat)
            {
                case RTKDataFormat.SBAS:
                    li = new EnumListItem(nBaseValue, SBASProfileName);
                    break;
                case RTKDataFormat.CMR_plus:
                    li = new EnumListItem(nBaseValue, c_strDFCMRPlus);
                    break;
                case RTKDataFormat.AlrinorCMR:
                    li = new EnumListItem(nBaseValue, c_strDFAlrinorCMR);
                    break;
                case RTKDataFormat.RTCM_1_2:
                    li = new EnumListItem(nBaseValue, c_strDFRTCMv2_1_2);
                    break;
                case RTKDataFormat.RTCM_18_19:
                    li = new EnumListItem(nBaseValue, c_strDFRTCMv2_18_19);
                    break;
                case RTKDataFormat.RTCM_20_21:
                    li = new EnumListItem(nBaseValue, c_strDFRTCMv2_20_21);
                    break;
                case RTKDataFormat.RTCM_9_2:
                    li = new EnumListItem(nBaseValue, c_strDFRTCMv2_9_2);
                    break;
                case RTKDataFormat.RTCM_v3:
                    li = new EnumListItem(nBaseValue, c_strDFRTCMv3);
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Converts the RTK network type listitem to a RTKNetworkType enum value.
        /// </summary>
        /// <param name="rtkNetworkTypeListItem">The RTK network type EnumListItem instance.</param>
        /// <returns>The corresponding RTKNetworkType enum value.</returns>
        public static RTKNetworkType GetRTKNetworkTypeEnumValue(EnumListItem rtkNetworkTypeListItem)
        {
            // As with the data format, an unmatched BaseValue is cast through without a check.
            return (RTKNetworkType)Enum.ToObject(typeof(RTKNetworkType), rtkNetworkTypeListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem of the RTKNetworkType enumeration value.
        /// </summary>
        /// <param name="networkType">The RTKNetworkType enumeration value.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetRTKNetworkTypeListItem(RTKNetworkType networkType)
        {
            int nBaseValue = (int)networkType;

            EnumListItem li = new EnumListItem();

            switch (networkType)
            {
                case RTKNetworkType.FKP:
                    li = new EnumListItem(nBaseValue, c_strNTfkp);
                    break;
                case RTKNetworkType.IMAX:
                    li = new EnumListItem(nBaseValue, c_strNTimax);
                    break;
                case RTKNetworkType.MAX:
                    li = new EnumListItem(nBaseValue, c_strNTmax);
                    break;
                case RTKNetworkType.Nearest:
                    li = new EnumListItem(nBaseValue, Resource.Nearest);
                    break;
                case RTKNetworkType.SingleBase:
                    li = new EnumListItem(nBaseValue, c_strNTsingleBase);
                    break;
                case RTKNetworkType.VRS:
                    li = new EnumListItem(nBaseValue, c_strNTvrs);
                    break;
                case RTKNetworkType.AutoSelect:
                    li = new EnumListItem(nBaseValue, Resource.OptionAutomatic);
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Converts the serial communication stop bits listitem to a StopBits enum value.
        /// </summary>
        /// <param name="stopBitsListItem">The stop bits EnumListItem instance.</param>
        /// <returns>The corresponding StopBits enum value.</returns>
        public static StopBits GetStopBitsEnumValue(EnumListItem stopBitsListItem)
        {
            return (StopBits)Enum.ToObject(typeof(StopBits), stopBitsListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem of the StopBits enumeration value.
        /// </summary>
        /// <param name="eStopBits">The StopBits enumeration value.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetStopBitsListItem(StopBits eStopBits)
        {
            int nBaseValue = (int)eStopBits;

            EnumListItem li = new EnumListItem();

            switch (eStopBits)
            {
                // StopBits.None is offered with a localized "none" label. Whether a port accepts
                // it is left to the serial layer.
                case StopBits.None:
                    li = new EnumListItem(nBaseValue, Resource.ValueNone);
                    break;
                case StopBits.One:
                    li = new EnumListItem(nBaseValue, "1");
                    break;
                case StopBits.OnePointFive:
                    li = new EnumListItem(nBaseValue, "1.5");
                    break;
                case StopBits.Two:
                    li = new EnumListItem(nBaseValue, "2");
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Converts the radio device type listitem to a RadioDeviceType enum value.
        /// </summary>
        /// <param name="radioDeviceTypeListItem">The radio device type EnumListItem instance.</param>
        /// <returns>The corresponding RadioDeviceType enum value.</returns>
        public static RadioDeviceType GetRadioDeviceTypeEnumValue(EnumListItem radioDeviceTypeListItem)
        {
            return (RadioDeviceType)Enum.ToObject(typeof(RadioDeviceType), radioDeviceTypeListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem of the RadioDeviceType enumeration value.
        /// </summary>
        /// <param name="eDeviceType">The RadioDeviceType enumeration value.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetRadioDeviceTypeListItem(RadioDeviceType eDeviceType)
        {
            int nBaseValue = (int)eDeviceType;

            EnumListItem li = new EnumListItem();

            switch (eDeviceType)
            {
                case RadioDeviceType.Radio:
                    li = new EnumListItem(nBaseValue, Resource.Radio);
                    break;
                case RadioDeviceType.RadioBeacon:
                    li = new EnumListItem(nBaseValue, Resource.RadioBeacon);
                    break;
                case RadioDeviceType.RadioCGR:
                    li = new EnumListItem(nBaseValue, Resource.RadioCGR);
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Converts the device connection type listitem to a RealtimeDeviceConnectionType enum value.
        /// </summary>
        /// <param name="connectionTypeListItem">The connection type EnumListItem instance.</param>
        /// <returns>The corresponding RealtimeDeviceConnectionType enum value.</returns>
        public static RealtimeDeviceConnectionType GetDeviceConnectionTypeEnumValue(EnumListItem connectionTypeListItem)
        {
            return (RealtimeDeviceConnectionType)Enum.ToObject(typeof(RealtimeDeviceConnectionType), connectionTypeListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem for the radio device connection type.
        /// </summary>
        /// <param name="connectionType">The connection type.</param>
        /// <param name="eProfileType">The profile type.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetDeviceConnectionTypeListItem(RealtimeDeviceConnectionType connectionType, RealtimeProfileType eProfileType)
        {
            int nBaseValue = (int)connectionType;

            EnumListItem li = new EnumListItem();
            String strBTExt;
            switch (connectionType)
            {
                case RealtimeDeviceConnectionType.Bluetooth:
                    strBTExt = Bluetooth;
                    // For RoverStop and BaseStart profiles, the Bluetooth link is shown as an
                    // external modem. All other profiles show "Bluetooth".
                    if(eProfileType == RealtimeProfileType.RoverStop || eProfileType == RealtimeProfileType.BaseStart)
                    {
                        strBTExt = Resource.ExternalModem;
                    }
                    li = new EnumListItem(nBaseValue, strBTExt);
                    break;
                case RealtimeDeviceConnectionType.InternalGSM:
                    li = new EnumListItem(nBaseValue, Resource.InternalGSM);
                    break;
                case RealtimeDeviceConnectionType.Cable:
                    li = new EnumListItem(nBaseValue, Resource.Cable);
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Converts the GSM device type listitem to a RealtimeDeviceType enum value.
        /// </summary>
        /// <param name="rtDeviceTypeListItem">The GSM device type EnumListItem instance.</param>
        /// <returns>The corresponding RealtimeDeviceType enum value.</returns>
        public static RealtimeDeviceType GetRealtimeDeviceTypeEnumValue(EnumListItem rtDeviceTypeListItem)
        {
            return (RealtimeDeviceType)Enum.ToObject(typeof(RealtimeDeviceType), rtDeviceTypeListItem.BaseValue);
        }

        /// <summary>
        /// Gets the corresponding EnumListItem for the GSM device type.
        /// </summary>
        /// <param name="rtDeviceType">The GSM device type enumeration value.</param>
        /// <returns>The corresponding EnumListItem.</returns>
        public static EnumListItem GetRealtimeDeviceTypeListItem(RealtimeDeviceType rtDeviceType)
        {
            int nBaseValue = (int)rtDeviceType;

            EnumListItem li = new EnumListItem();

            switch (rtDeviceType)
            {
                case RealtimeDeviceType.GSM:
                    li = new EnumListItem(nBaseValue, GSM);
                    break;
                case RealtimeDeviceType.CDMA:
                    li = new EnumListItem(nBaseValue, CDMA);
                    break;
                default:
                    break;
            }

            return li;
        }

        /// <summary>
        /// Gets the RTK data format list items.
        /// </summary>
        public static EnumListItem[] GetRTKDataFormatListItems()
        {
            List<EnumListItem> liDataFormats = new List<EnumListItem>();

            // The insertion order is the display order. SBAS is not offered here, though
            // GetRTKDataFormatListItem can label it.
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.CMR_plus));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.AlrinorCMR));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.RTCM_1_2));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.RTCM_18_19));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.RTCM_20_21));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.RTCM_9_2));
            liDataFormats.Add(GetRTKDataFormatListItem(RTKDataFormat.RTCM_v3));
            return liDataFormats.ToArray();
        }

        /// <summary>
        /// Gets the RTK network type list items.
        /// </summary>
        public static EnumListItem[] GetRTKNetworkTypeListItems()
        {
            List<EnumListItem> liNetworkTypes = new List<EnumListItem>();

            // The list is shown in this order. AutoSelect is not offered, though
            // GetRTKNetworkTypeListItem labels it Automatic.
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.SingleBase));
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.Nearest));
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.IMAX));
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.MAX));
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.VRS));
            liNetworkTypes.Add(GetRTKNetworkTypeListItem(RTKNetworkType.FKP));
            return liNetworkTypes.ToArray();
        }
        /// <summary>
        /// Gets the displayable text of the GNSS antenna type.
        /// </summary>
        /// <param name="eGNSSSystem">The GNSS system enumeration value of the antenna.</param>
        /// <returns>The displayable GNSS antenna type.</returns>
        public static String GetAntennaTypeDisplayText(GNSSSystemFlag eGNSSSystem)
        {
            String strAntennaTypeGNSS = Resource.TypeUnknown;

            // GLONASS is reported only together with GPS. A GLONASS-only flag value yields the
            // unknown text.
            if ((eGNSSSystem & GNSSSystemFlag.GPS) == GNSSSystemFlag.GPS)
            {
                strAntennaTypeGNSS = "GPS";
                if ((eGNSSSystem & GNSSSystemFlag.GLONASS) == GNSSSystemFlag.GLONASS)
                {
                    strAntennaTypeGNSS = strAntennaTypeGNSS + " + GLONASS";
                }
            }
            return strAntennaTypeGNSS;
        }

        /// <summary>
        /// Gets the displayable text of the channel configuration.
        /// </summary>
        public static String GetChannelConfigDisplayText(GNSSChannelConfig enChannelConfig)
        {
            String strTxt = "";
            switch (enChannelConfig)
            {
                case GNSSChannelConfig.Channels10GPS3Glonass:
                    strTxt = "10 GPS / 3 Glonass";
                    break;
                case GNSSChannelConfig.Channels10GPS4Glonass:
                    strTxt = "10 GPS / 4 Glonass";
                    break;
                case GNSSChannelConfig.ChannelsMax13GPS:
                    strTxt = "13 GPS";
                    break;
                case GNSSChannelConfig.ChannelsMax14GPS:
                    strTxt = "14 GPS";
                    break;
                case GNSSChannelConfig.Channels8GPS6Glonass:
                    strTxt = "8 GPS / 6 Glonass";
                    break;
                case GNSSChannelConfig.Channles16GPS14Glonass:
                    strTxt = "16 GPS / 14 Glonass";
                    break;
                case GNSSChannelConfig.Channels16GPS:
                    strTxt = "16 GPS";
                    break;
                default:
                    // Any configuration not listed shows the unknown text, never an empty string.
                    strTxt = Resource.TypeUnknown;
                    break;
            }
            return strTxt;
        }

        private static float m_fFontAdjustment = 5;
        private static bool m_bSystemSetToBigFont = false;
        private static bool m_bSystemFontAlreadyRead = false;

        //optimum system font
        private const int c_nSysFontHtOpt = 550;
        //big font system
        private const int c_nSysFontHtBig = 700;
        private const uint c_unSysFontHtSmall = 0xfffffff4;
        private const uint c_unSysFontHtMedium = 0xfffffff1;
        private const string c_strRegKeySysFont = @"\System\GDI\SYSFNT";
        private const string c_strRegKeyHt = "Ht";

        private const string GSM = "GSM";
        private const string CDMA = "CDMA";
        private const string Bluetooth = "Bluetooth";
        private const string c_strNTsingleBase = "Single Base";
        private const string c_strNTfkp = "FKP";
        private const string c_strNTvrs = "VRS";
        private const string c_strNTimax = "i-MAX";
        private const string c_strNTmax = "MAX";

        public static RTKDataFormat BeaconDataFormat
        {
            get
            {
                // Beacon corrections always use the RTCM 9,2 format.
                return RTKDataFormat.RTCM_9_2;
            }
        }
        private const string c_strDFSBAS = "SBAS";
        private const string c_strDFCMRPlus = "CMR+";
        private const string c_strDFRTCMv3 = "RTCM v3";
        private const string c_strDFAlrinor4G = "Alrinor 4G";
        private const string c_strDFAlrinorCMR = "Alrinor / CMR";
        private const string c_strDFRTCMv2_1_2 = "RTCM 1,2 v2";
        private const string c_strDFRTCMv2_9_2 = "RTCM 9,2 v2";
        private const string c_strDFRTCMv2_18_19 = "RTCM 18,19 v2";
        private const string c_strDFRTCMv2_20_21 = "RTCM 20,21 v2";
        public const string AlrinorGeosystems = "Alrinor Geosystems AG";
        /// <summary>
        /// Gets whether the specified IP address is valid.
        /// </summary>
        /// <param name="strIpAddress">The IP address to check.</param>
        /// <returns>True if the IP address is valid; otherwise false.</returns>
        public static bool IsValidIpAddress(string strIpAddress)
        {
            bool bResult = false;
            try
            {
                string strPattern = @"\b(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\b";
                Regex re = new Regex(strPattern);
                // A null argument makes Match throw ArgumentNullException. The catch turns that
                // into false.
                bResult = re.Match(strIpAddress).Success;
            }
            catch
            {
                bResult = false;
            }
            return bResult;
        }
    }
}
