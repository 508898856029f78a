/*
 * Runs the GNSS settings dialog. It reads a GNSSSettings object and the measurement engine's
 * current device, profile manager and NMEA port manager into the controls. The user can then edit
 * the antenna, quality gates, warning sounds, realtime profiles, geoid model, raw data logging and
 * NMEA output, and the values are written back when OK is pressed. The constructor fills the
 * antenna and profile lists and snapshots each profile's active flag; OnLoad then selects the
 * last-used driver, which through ToggleAntennaSelectionUI rebuilds the visible tabs for that
 * driver and product type. Profile actions (new, load, delete, properties, check) change the
 * shared profile manager at once, so btnCancel_Click only restores active flags from the snapshot.
 * Quality gates, sounds, NMEA intervals and the geoid model are written back only in btnOk_Click.
 * In Survey mode the dialog also subscribes to the device's NMEA messages for a rolling text view
 * and unsubscribes while closing.
 */
using System;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using System.Globalization;
using System.Reflection;
using System.Threading;
using log4net ;

using ALRINOR.Zeno.Components;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.Connections.Forms;
using ALRINOR.Zeno.CoordinateSystem;
using ALRINOR.Zeno.Forms;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.NMEA;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;
using ALRINOR.Zeno.Wizards;
using ALRINOR.Zeno.Wizards.ComPort;
using ALRINOR.Zeno.Wizards.NewProfile;

namespace ALRINOR.Zeno.GNSS
{
    internal partial class GNSSSettingsDialog : FormEx
	{
        /// <summary>
        /// Combo-box item for one NMEA message interval, held in seconds, with NaN meaning the
        /// message is switched off. SetUIProperties adds one set of items to the lists and then
        /// builds new items from the stored settings to select one. A stored value is therefore
        /// selected only when it compares equal, through the struct's value equality on m_dValue,
        /// to an item already in the list.
        /// </summary>
        private struct NMEAMessageIntervalItem
        {
            private double m_dValue;

            /// <summary>
            /// Maps the enum to seconds between messages: Five_Hz gives 0.2 (five a second), One_Hz
            /// gives 1, then 2, 5 and 10. None and any value outside the enum give NaN, which is
            /// the "off" state.
            /// </summary>
            public NMEAMessageIntervalItem(NMEAMessageInterval eMsgInterval)
            {
                switch (eMsgInterval)
                {
                    case NMEAMessageInterval.None:
                        m_dValue = Double.NaN;
                        break;
                    case NMEAMessageInterval.Five_Hz:
                        m_dValue = 0.2;
                        break;
                    case NMEAMessageInterval.One_Hz:
                        m_dValue = 1;
                        break;
                    case NMEAMessageInterval.Exery_Two_Seconds:
                        m_dValue = 2;
                        break;
                    case NMEAMessageInterval.Exery_Five_Seconds:
                        m_dValue = 5;
                        break;
                    case NMEAMessageInterval.Exery_Ten_Seconds:
                        m_dValue = 10;
                        break;
                    default:
                        m_dValue = Double.NaN;
                        break;
                }

            }

            /// <summary>
            /// Wraps an interval read from settings. A stored value that is not one of the six
            /// listed (for example 3) still builds an item, but it matches no combo entry, so
            /// SelectedItem stays null and SetUIProperties falls back to the NaN item.
            /// </summary>
            public NMEAMessageIntervalItem(double dInterval)
            {
                m_dValue = dInterval;
            }

            public double Value
            {
                get
                {
                    return m_dValue;
                }
            }

            /// <summary>
            /// Text shown in the combo boxes. Traced values: NaN gives Resource.ValueNone; values
            /// of one or more are cut to whole seconds, so 2 gives "2s" and 1.5 gives "1s"; values
            /// below one keep one decimal, so 0.2 gives "0.2s".
            /// </summary>
            public override string ToString()
            {
                string strRet;
                if (Double.IsNaN(m_dValue))
                {
                    strRet = Resource.ValueNone;
                }
                else
                {
                    if (m_dValue >= 1)
                        strRet = ((int)m_dValue).ToString();
                    else
                        strRet = string.Format("{0:0.0}", m_dValue);
                    strRet += GNSSSettingsDialog.c_strSeconds;
                }
                return strRet;
            }

        }

        /// <summary>
        /// Combo-box item wrapping a solution type for cmbSolutionLimit; btnOk_Click casts the
        /// selected item back to this struct to read SolutionType.
        /// </summary>
        private struct GNSSSolutionTypeItem
        {
            private GNSSSolutionType m_eSolType;

            public GNSSSolutionTypeItem(GNSSSolutionType eSolType)
            {
                m_eSolType = eSolType;
            }

            public GNSSSolutionType SolutionType
            {
                get
                {
                    return m_eSolType;
                }
            }

            /// <summary>
            /// Code and Fixed share the code text, PhaseFixed has its own, and every other type
            /// shows the navigated text. A stored Fixed is shown on the Code item (index 1 in
            /// SetUIProperties), so pressing OK writes Code back.
            /// </summary>
            public override string ToString()
            {
                string strRet;
                switch (m_eSolType)
                {
                    case GNSSSolutionType.Code:
                    case GNSSSolutionType.Fixed:
                        strRet = Resource.SolutionTypeCode;
                        break;
                    case GNSSSolutionType.PhaseFixed:
                        strRet = Resource.SolutionTypePhaseFixed;
                        break;
                    default:
                        strRet = Resource.SolutionTypeNavigated;
                        break;
                }
                return strRet;
            }
        }

        /// <summary>
        /// Logger handed to AppUtilities.LogError by the catch blocks that log.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType) ;

		/// <summary>
		/// The declared order is relied on. Values 0 to 5 equal the indices of arrMsgInterval in
		/// SetUIProperties, and (int)Five_Hz, which is 1, selects the entry that five of the
		/// message lists skip.
		/// </summary>
		private enum NMEAMessageInterval {None=0,Five_Hz,One_Hz,Exery_Two_Seconds,Exery_Five_Seconds,Exery_Ten_Seconds} ;
        /// <summary>
        /// Row of COM1 in lsvOutputPorts, found while filling the list in Survey mode; it stays -1
        /// when no port is named COM1 or when the list is not filled.
        /// </summary>
        private int m_nCom1ItemIndex = -1;
        /// <summary>
        /// Because the check in m_nmeaMsgSystem_OnNewNMEAMessage is "greater than", the data view
        /// keeps at most nine lines, not eight.
        /// </summary>
        private const int c_nMaxLines = 8;
        /// <summary>
        /// Counts lines in m_strbNmeaMsg. It grows to 9 and then stays there while each new line
        /// pushes out the oldest.
        /// </summary>
        private int m_nLineCount = 0;
        /// <summary>
        /// Replaced by the constructor argument; decides which lists are filled, which tabs appear
        /// and which settings OK writes.
        /// </summary>
        private ProductType m_eAppMode = ProductType.Explorer;

        /// <summary>
        /// Compared with port names to find the COM1 output row and to detect a realtime profile
        /// connected through COM1.
        /// </summary>
        private const string c_strCOM1 = "COM1";
        private const string c_strSeconds = "s";
        private const string c_strNewLine = "\r\n";
        private const string c_strExtXmlFile = ".xml";
        /// <summary>
        /// Bare file name, with no folder, used when the settings hold no sound definition or an
        /// empty file for a warning.
        /// </summary>
        private const string c_strDefaultSoundFile = "Default.wav";
        
        System.Drawing.Imaging.ImageAttributes m_imgAttr = new System.Drawing.Imaging.ImageAttributes();
        
        /// <summary>
        /// Loaded from the settings value under key 15000 and handed to the elevation-angle
        /// control; btnOk_Click stores the control's value back under the same key.
        /// </summary>
        private int m_nCutOffAngle = 0;

        /// <summary>
        /// Rolling text of received NMEA sentences. The device event appends to it, and
        /// UpdateDataView copies it into tbxNmeaMsg on the UI thread.
        /// </summary>
        private System.Text.StringBuilder m_strbNmeaMsg = new StringBuilder();
        /// <summary>
        /// True in Survey mode when the current realtime profile is connected through COM1. The
        /// COM1 output row is then greyed, cannot be checked and cannot be configured. It is
        /// cleared when the profile changes or the correction source is found disconnected.
        /// </summary>
        bool m_bDisableCom1 = false;

        // Fields for Geoid Model
        string m_strGeoidFile = null;

        /// <summary>
        /// Set by OnCurrentProfileChanged. Once true, tpxProperties_Click edits the current profile
        /// without asking for consent and without disconnecting first.
        /// </summary>
        bool m_bIsRTKDisconnected = false;
        /// <summary>
        /// Gates Save, Delete and Properties. The constructor clears it when it had to create the
        /// SBAS profile, and lsvProfiles_SelectedIndexChanged clears it when no row or the row
        /// named SBAS is selected.
        /// </summary>
        bool m_bEditProfileEnabled = true;

        /// <summary>
        /// Settings object supplied by the caller; read in SetUIProperties, edited in place by
        /// btnOk_Click and then saved.
        /// </summary>
        GNSSSettings m_gnssSettings = null;
        /// <summary>
        /// One active flag per profile row, in list order. It is taken after normalisation in the
        /// constructor and kept aligned by the new, load and delete handlers, and btnCancel_Click
        /// writes it back into the profiles.
        /// </summary>
        List<bool> m_lstProfileActiveState = new List<bool>();

        /// <summary>
        /// Target of RemoveProfile, which takes no arguments so that it can run as a ThreadStart;
        /// callers must set this field before starting it.
        /// </summary>
        Guid m_guidProfileIDToRemove;

        /// <summary>
        /// Created in code rather than the designer; the constructor lays it over the sky-view
        /// control, and ToggleAntennaSelectionUI shows at most one of the two.
        /// </summary>
        ElevationAngle m_elevationAngleCtrl = new ElevationAngle();
        /// <summary>
        /// Obstruction as loaded; btnOk_Click compares the sky-view control's value with it to
        /// decide whether to push a new obstruction to the device.
        /// </summary>
        SkyViewObstruction m_eSkyViewObs;
        IRealtimeProfile m_rtProfileSelected = null;

        /// <summary>
        /// Engine-wide manager: ports listed on the NMEA tab are its entries in index order, and OK
        /// saves it.
        /// </summary>
        NMEAOutputPortManager m_nmeaPortManager = null;
        /// <summary>
        /// Engine-wide manager shared with the rest of the program, so changes made here to
        /// profiles take effect immediately, not only on OK.
        /// </summary>
        RealtimeProfileManager m_rtProfileManager = null;

        // Data view event handlers
        private delegate void UpdateDataViewEventHandler();
        /// <summary>
        /// Passed to Invoke so the data view is updated on the UI thread.
        /// </summary>
        private UpdateDataViewEventHandler m_evhUpdateDataView = null;

        // List view event handler : event fired when check status of a profile is changed
        ItemCheckEventHandler m_evhOnListViewItemCheck = null;
        
        // Event handler for external NMEA msg system provider.
        private NMEAMessagingSystemEvents.OnNewNMEAMessageEventHandler m_evhOnNmeaMsg = null;

        // Event fired when the current profile is changed.
        RealtimeProfileManagerEvents.OnCurrentProfileChangedEventHandler m_evhOnCurrentProfileChanged = null;

		/// <summary>
		/// Full paths of the three warning sounds. The text boxes show only the file name, while
		/// playback and btnOk_Click use these full paths.
		/// </summary>
		string m_strNoPosSoundFile = null;
        string m_strDGPSSolLostSoundFile = null;
        string m_strSolChangedSoundFile = null;

        // Native functions of Windows Mobile
        [DllImport("coredll.dll", EntryPoint = "PlaySound")]
        public static extern Int32 PlaySound(string lpszName, IntPtr hModule, Int32 dwFlags);

        // Constant definitions for sound properties
        const Int32 SND_FILENAME = 0x00020000;

        /// <summary>
        /// Used by BrowseSoundFile with CSIDL_WINDOWS to find the initial folder for the sound file
        /// dialog.
        /// </summary>
        [DllImport("coredll.dll", EntryPoint = "SHGetSpecialFolderPath")]
        public static extern Int32 SHGetSpecialFolderPath(IntPtr hwndOwner, StringBuilder lpszPath, Int32 nFolder, bool bCreate);

        const Int32 CSIDL_WINDOWS = 0x0024;
        const Int32 CSIDL_COMMON_DOCUMENTS = 0x002e; //c:\Documents and Settings\All Users\Documents

		/// <summary>
		/// Builds the dialog in a fixed order: designer controls, the antenna list, control values
		/// through SetUIProperties, then the profile list and event subscriptions. Each part is
		/// wrapped in a try, so a failure is logged and the dialog still opens, possibly only
		/// partly filled.
		/// </summary>
		public GNSSSettingsDialog( GNSSSettings gnssSettings, ProductType eAppMode )
        {
            try
            {
                InitializeComponent();
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }

            // Leaves a 15-pixel gap above the sky view; for example, a sky view at top 150 and a
            // list at top 20 give a list height of 115.
            lsvGnssAntennas.Height = skyViewCtrl.Top - (15) - lsvGnssAntennas.Top;
            
            try
            {
				// Tab captions come from resources, except the NMEA caption, which is a literal.
				tbpNmea.Text = "NMEA";
				tbpAntenna.Text = Resource.TAB_NAME_ANTENNA;
				tbpQuality.Text = Resource.TAB_NAME_QUALITY;
                tbpDataView.Text = Resource.TAB_NAME_DATAVIEW;
                tbpRealtime.Text = Resource.TAB_NAME_REALTIME;
                tbpRawData.Text = Resource.TAB_NAME_RAWDATALOG;

                // The elevation-angle control takes the sky view's position, width and anchoring
                // and stays hidden until a driver that needs it is selected.
                tbpAntenna.Controls.Add(m_elevationAngleCtrl);
                m_elevationAngleCtrl.Location = skyViewCtrl.Location;
                m_elevationAngleCtrl.Width = skyViewCtrl.Width;
                m_elevationAngleCtrl.Anchor = skyViewCtrl.Anchor;
                m_elevationAngleCtrl.Visible = false;

                // GNSS antenna list
                ImageList imglAntennas = new ImageList();
                // Shared image list for both the large and small views, with 32×32 driver images.
                imglAntennas.ImageSize = new Size(32, 32);
                
                lsvGnssAntennas.Items.Clear();
                lsvGnssAntennas.LargeImageList = imglAntennas;
                lsvGnssAntennas.SmallImageList = imglAntennas;

                // Only GNSS-type drivers are listed; the Tag of each row holds its driver for
                // OnLoad, ToggleAntennaSelectionUI and btnOk_Click.
                IList<ISurveyDeviceDriver> drivers = GNSSMeasurementEngine.SurveyDeviceDriverFactory.GetDrivers(SurveyDeviceDriverType.Gnss);
                // imgIdx advances only when a row is added, so each row's ImageIndex points at the
                // image added with it. For example, drivers A (installed), B (not installed) and C
                // (installed) give A image 0 and C image 1.
                for (int nIdx = 0, imgIdx = 0; nIdx < drivers.Count; nIdx++)
                {
                    ISurveyDeviceDriver drivDevice = drivers[nIdx];
                    if (drivDevice.IsDriverInstalled())
                    {
                        // In Survey mode the OtherAntenna and SirfStar drivers are left out; other
                        // modes list every installed driver.
                        if (eAppMode != ProductType.Survey ||
                            !((drivDevice.ID == AlrinorSurveyDeviceDriverIDs.GNSS.OtherAntenna) ||
                            (drivDevice.ID == AlrinorSurveyDeviceDriverIDs.GNSS.SirfStar)))
                        {
                            imglAntennas.Images.Add(drivDevice.Image);
                            ListViewItem lvi = new ListViewItem(drivDevice.Name);
                            lvi.ImageIndex = imgIdx++;
                            lvi.Tag = drivDevice;
                            lsvGnssAntennas.Items.Add(lvi);
                        }
                    }
                }

				// Keeps the single column 4 pixels narrower than the list as it resizes.
				lsvGnssAntennas.Resize += new EventHandler( lsvGnssAntennas_Resize) ;
				chdGnssDevices.Width = lsvGnssAntennas.Width - 4 ;

				m_eAppMode = eAppMode ;
				m_gnssSettings = gnssSettings ;

                m_nmeaPortManager = GNSSMeasurementEngine.NMEAOutputPortManager;

                // Attach to NMEA Data Event Handler
                
                if (m_eAppMode == ProductType.Survey)
                {
                    // Only Survey mode subscribes to NMEA messages. If the current device lacks
                    // the events interface, m_evhOnNmeaMsg stays null and
                    // GNSSSettingsDialog_Closing has nothing to remove.
                    m_evhUpdateDataView = new UpdateDataViewEventHandler(UpdateDataView);
                    INMEAMessagingSystemEvents nmeaMsgSystem = GNSSMeasurementEngine.Device as INMEAMessagingSystemEvents;
                    if (nmeaMsgSystem != null)
                    {
                        m_evhOnNmeaMsg = new NMEAMessagingSystemEvents.OnNewNMEAMessageEventHandler ( m_nmeaMsgSystem_OnNewNMEAMessage);
                        nmeaMsgSystem.OnNewNMEAMessage += m_evhOnNmeaMsg;
                    }
                }

                // Set UI properties.
                SetUIProperties();

				// Fills the list view with the profile names stored in the manager
                m_evhOnListViewItemCheck = new ItemCheckEventHandler(lsvProfiles_ItemCheck);
                // The handler is kept in a field so the same delegate can be detached and
                // re-attached around code that sets Checked itself.
                lsvProfiles.ItemCheck += m_evhOnListViewItemCheck;
				m_rtProfileManager = GNSSMeasurementEngine.ProfileManager ;
                // Profiles are loaded from storage only when the manager is empty, so profiles
                // already in memory are not reloaded.
                if (m_rtProfileManager.Count <= 0)
                {
                    m_rtProfileManager.LoadProfiles();
                }
                // If loading still finds none, an SBAS profile is created and profile editing is
                // switched off.
                if (m_rtProfileManager.Count <= 0)
                {
                    GNSSMeasurementEngine.CreateSBASProfile();
                    m_bEditProfileEnabled = false;
                }
				int nProfiles = m_rtProfileManager.Count ;
				// Detached while building rows, because setting lsvi.Checked would call
				// lsvProfiles_ItemCheck, which changes CurrentProfile and unchecks other rows.
				lsvProfiles.ItemCheck -= m_evhOnListViewItemCheck;
				bool bSomeProfileSelected = false;
				m_lstProfileActiveState.Clear();
                for (int nIdx = 0; nIdx < nProfiles; nIdx++)
                {
					IRealtimeProfile rtProfile = m_rtProfileManager[nIdx] ;
                    // A null profile gets no row and no flag, so the list and snapshot can be
                    // shorter than the manager; btnCancel_Click then finds the counts differ and
                    // restores nothing.
                    if (rtProfile != null)
                    {
                        ListViewItem lsvi = new ListViewItem(rtProfile.Name);
                        lsvProfiles.Items.Add(lsvi);
                        lsvi.ForeColor = Color.Black;
                        // At most one profile stays active: the first active one is checked and
                        // shaded, and every later one is switched off. For example, if profiles 2
                        // and 4 are active, row 2 is checked and profile 4 gets Active = false.
                        if (rtProfile.Active && !bSomeProfileSelected)
                        {
                            bSomeProfileSelected = true;
                            lsvi.Checked = true;
                            lsvi.BackColor = Color.Gainsboro;
                        }
                        else
                        {
                            rtProfile.Active = false;
                        }
                        // The snapshot is taken after this normalisation, so Cancel restores the
                        // single-active state rather than the stored one.
                        m_lstProfileActiveState.Add(rtProfile.Active);
                    }
				}
                lsvProfiles.ItemCheck += m_evhOnListViewItemCheck;

                // Only in Survey mode with a connected correction source can COM1 be reserved for
                // the realtime profile.
                if (eAppMode == ProductType.Survey && 
                    GNSSMeasurementEngine.IsRTKSourceConnected()) 
				{
					IRealtimeProfile profile = m_rtProfileManager.CurrentProfile ;
                    // A realtime profile on COM1 blocks that port for NMEA output; other
                    // connection types or port names leave m_bDisableCom1 false.
                    if (profile != null && profile.Device.DeviceConnection is ComPortConnection)
                    {
                        ComPortConnection comPortInfo = (ComPortConnection)profile.Device.DeviceConnection;
                        if (comPortInfo.PortName == c_strCOM1)
                            m_bDisableCom1 = true;
                    }
				}
				m_evhOnCurrentProfileChanged = new RealtimeProfileManagerEvents.OnCurrentProfileChangedEventHandler( OnCurrentProfileChanged ) ; 
				// From now on, any change of current profile marks the RTK source as disconnected
				// and frees COM1; see OnCurrentProfileChanged.
				m_rtProfileManager.OnCurrentProfileChanged += m_evhOnCurrentProfileChanged ;

                // Shows the first tab when the tab control holds any pages; ManageTabPages
                // replaces the page set later, once a driver is selected.
                if (this.tbcSettings.TabPages.Count > 0)
                    this.tbcSettings.SelectedIndex = 0;
                else
                    log.Debug("No tab pages were added");
			}
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
		}

		/// <summary>
		/// Selects the last-used driver's row. Selecting raises SelectedIndexChanged, which runs
		/// ToggleAntennaSelectionUI and so sets the tabs, the antenna combo and the sky-view or
		/// elevation controls. If no row matches, nothing is selected and the designer's tab set
		/// stays.
		/// </summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e) ;
            Guid driver = m_gnssSettings.Devices.GNSSSettings.LastUsedDriverID;

            // OtherAntenna is not listed in Survey mode, so the GG02 driver is selected in its
            // place.
            if (driver == AlrinorSurveyDeviceDriverIDs.GNSS.OtherAntenna &&
                m_eAppMode == ProductType.Survey)
            {
                driver = AlrinorSurveyDeviceDriverIDs.GNSS.GG02;
			}
          
			foreach ( ListViewItem lvi in lsvGnssAntennas.Items )
			{
                ISurveyDeviceDriver driv = lvi.Tag as ISurveyDeviceDriver;

				// Stops at the first row whose driver ID matches.
				if ( driv.ID == driver )
				{
					lvi.Selected = true ;
                    break ;
				}
			}
		}

		/// <summary>
		/// Runs on the UI thread through Invoke and copies the whole buffer; any exception is
		/// discarded.
		/// </summary>
		private void UpdateDataView()
		{
			try
			{
				tbxNmeaMsg.Text = m_strbNmeaMsg.ToString();
			}
			catch {}
		}

        // These settings are common in both Explorer and Survey.
        private void SetUIProperties()
		{
			// Fills every control from m_gnssSettings and the current device; the constructor
			// calls it once, before the profile list is built. The device's connection state is
			// read once here and locks the antenna list, the sky view and the geoid controls while
			// connected. Mode-specific lists are filled only for Survey, and Explorer only reveals
			// the raw data panel.
			try
			{
				IGNSSDevice gnssDevice = GNSSMeasurementEngine.Device ;
				bool bDeviceConnected = (gnssDevice != null && gnssDevice.IsConnected()) ;

				// Common properties
				checkBoxAutoConnect.Checked = m_gnssSettings.Realtime.AutoConnect;

				m_eSkyViewObs = m_gnssSettings.General.Obstruction ;
				skyViewCtrl.Obstruction = m_eSkyViewObs ;

                // Antenna Quality Tab
                // Cutoff angle
                object value;
                ((ISurveyEngineSettings)m_gnssSettings).Get(15000, out value) ;
                // Reset to 0 before converting, so a null or unconvertible stored value leaves the
                // angle at 0.
                m_nCutOffAngle = 0;
                try
                {
                    m_nCutOffAngle = Convert.ToInt32(value);
                }
                catch { }
				m_elevationAngleCtrl.AngleValue = m_nCutOffAngle ;

				// Quality Configuration settings
				double dPDOP = m_gnssSettings.General.QualityGates.GNSS.PDOP ;
				// NaN limits show as empty boxes; btnOk_Click parses an empty box back to NaN, so
				// an unset limit survives the round trip.
				tbxPDOPLimit.Text = Double.IsNaN(dPDOP)?"":dPDOP.ToString() ;
				double dHDOP = m_gnssSettings.General.QualityGates.GNSS.HDOP ;
				tbxHDOPLimit.Text = Double.IsNaN(dHDOP)?"":dHDOP.ToString() ;
				double dPosAccStdDev = m_gnssSettings.General.QualityGates.GNSS.PosAccuracy ;
				tbxPosAccuracy.Text = Double.IsNaN(dPosAccStdDev)?"":dPosAccStdDev.ToString() ;
				double dHgtAccStdDev = m_gnssSettings.General.QualityGates.GNSS.HeightAccuracy ;
				tbxHeightAccuracy.Text = Double.IsNaN(dHgtAccStdDev)?"":dHgtAccStdDev.ToString() ;
				
				// Fill in the combo box with solution types
				cmbSolutionLimit.Items.Add(new GNSSSolutionTypeItem(GNSSSolutionType.Navigated));
				// Items are added in the order Navigated, Code, PhaseFixed, which gives the
				// indices 0, 1 and 2 chosen by the switch below.
				cmbSolutionLimit.Items.Add(new GNSSSolutionTypeItem(GNSSSolutionType.Code));
				cmbSolutionLimit.Items.Add(new GNSSSolutionTypeItem(GNSSSolutionType.PhaseFixed));

				// Code and Fixed select the Code item, PhaseFixed its own item, and any other type
				// selects Navigated.
				switch ( m_gnssSettings.General.QualityGates.GNSS.SolutionType )
				{
					case GNSSSolutionType.Code :
					case GNSSSolutionType.Fixed :
						cmbSolutionLimit.SelectedIndex = 1 ;
						break ;
					case GNSSSolutionType.PhaseFixed :
						cmbSolutionLimit.SelectedIndex = 2 ;
						break ;
					default :
						cmbSolutionLimit.SelectedIndex = 0 ;
						break ;
				}

				// Defaults are set before the lookups. When the dictionary has no entry for a
				// warning, the path stays "Default.wav" and its checkbox keeps the designer state.
				m_strNoPosSoundFile = c_strDefaultSoundFile;
				m_strSolChangedSoundFile = c_strDefaultSoundFile;
				m_strDGPSSolLostSoundFile = c_strDefaultSoundFile;
				// On/Off
				GNSSSettings.SoundDefinition sndDefn;
                Dictionary<GNSSSettings.GeneralSettings.Warnings.Types, GNSSSettings.SoundDefinition> dicSoundDefns = m_gnssSettings.General.SoundDefinitions.GNSSSoundDefinitions;
                // Each warning that has a stored definition takes its file and its on/off flag
                // from the settings.
                if (dicSoundDefns.TryGetValue(GNSSSettings.GeneralSettings.Warnings.Types.NoPosition, out sndDefn))
                {
                    m_strNoPosSoundFile = sndDefn.File;
                    cbxNoPos.Checked = sndDefn.Active;
                }
                if (dicSoundDefns.TryGetValue(GNSSSettings.GeneralSettings.Warnings.Types.SolutionChanged, out sndDefn))
                {
                    m_strSolChangedSoundFile = sndDefn.File;
                    cbxSolChanged.Checked = sndDefn.Active;
                }
                if (dicSoundDefns.TryGetValue(GNSSSettings.GeneralSettings.Warnings.Types.DGPSSolutionLost, out sndDefn))
                {
                    m_strDGPSSolLostSoundFile = sndDefn.File;
                    cbxDGPSSolLost.Checked = sndDefn.Active;
                }

				// File names
				tbxNoPos.Text = string.IsNullOrEmpty(m_strNoPosSoundFile) ? c_strDefaultSoundFile : Path.GetFileName(m_strNoPosSoundFile);
				// An empty stored file shows the default name in the box, but the path field stays
				// empty, so the play button does nothing and OK saves the empty path again.
				tbxSolChanged.Text = string.IsNullOrEmpty(m_strSolChangedSoundFile) ? c_strDefaultSoundFile : Path.GetFileName(m_strSolChangedSoundFile);
				tbxDGPSSolLost.Text = string.IsNullOrEmpty(m_strDGPSSolLostSoundFile) ? c_strDefaultSoundFile : Path.GetFileName(m_strDGPSSolLostSoundFile);

                // Raw data logging settings
                if (gnssDevice is IGNSSDataLoggingSystem)
                {
                    // Raw logging can be ticked only when the device supports data logging and the
                    // settings permit it; otherwise the box is cleared and disabled.
                    chbRawDataLog.Checked = m_gnssSettings.General.LogRawData;
                    chbRawDataLog.Enabled = m_gnssSettings.General.PermitRawDataLogging;
                }
                else
                {
                    // A device without the logging interface cannot log raw data, so the option is
                    // cleared and locked.
                    chbRawDataLog.Checked = false;
                    chbRawDataLog.Enabled = false;
                }

				// Realtime Profiles Settings
				chdProfiles.Width = lsvProfiles.Width - 3;
                // Images
                tpxNewProfile.ForeColor = Color.Transparent;
                tpxLoadProfile.ForeColor = Color.Transparent;
                tpxSaveProfile.ForeColor = Color.Transparent;
                tpxDeleteProfile.ForeColor = Color.Transparent;
                tpxProperties.ForeColor = Color.Transparent;
                tpxNewProfile.Image = Resource.NewProfile;
                tpxLoadProfile.Image = Resource.FolderOpen;
                tpxSaveProfile.Image = Resource.SaveItem;
                tpxSaveProfile.DisabledImage = Resource.DisabledSaveItem; 
				// Uses m_bEditProfileEnabled as it stands at this point; the click handlers check
				// the flag again before acting.
				tpxSaveProfile.Enabled = m_bEditProfileEnabled ;
				tpxDeleteProfile.Image = Resource.DeleteItem;
                tpxDeleteProfile.DisabledImage = Resource.DisabledDeleteItem; 
				tpxDeleteProfile.Enabled = m_bEditProfileEnabled ;
                tpxProperties.Image = Resource.Properties; 
                tpxProperties.DisabledImage = Resource.DisabledProperties; 
				tpxProperties.Enabled = m_bEditProfileEnabled  ;
                tpxPortSettings.Image = Resource.Properties;
                tpxPortSettings.DisabledImage = Resource.DisabledProperties;

                // Geoid Model
                m_strGeoidFile = m_gnssSettings.CoordinateSystem.GeoidModel;
                tpxBrowseGeoidFile.Image = Resource.BrowseFile;
                tpxBrowseGeoidFile.DisabledImage = Resource.BrowseFileDiabled;

                // Uses the real connection state and the stored driver; ToggleAntennaSelectionUI
                // calls it again later with false for the connection state.
                EnableGeoidControls(bDeviceConnected, m_gnssSettings.Devices.GNSSSettings.LastUsedDriverID);

                //************************************
                // Survey and Measure Specific Settings
				if ( m_eAppMode == ProductType.Unknown )
				{
					// An Unknown mode is only logged; neither of the mode branches below then
					// runs.
					log.Error( "Application mode is not set.") ;
				}
                if (m_eAppMode == ProductType.Survey)
                {
                    // The array follows the enum order, so its index equals the enum value.
                    NMEAMessageIntervalItem[] arrMsgInterval = new NMEAMessageIntervalItem[6];
                    arrMsgInterval[0] = new NMEAMessageIntervalItem(NMEAMessageInterval.None);
                    arrMsgInterval[1] = new NMEAMessageIntervalItem(NMEAMessageInterval.Five_Hz);
                    arrMsgInterval[2] = new NMEAMessageIntervalItem(NMEAMessageInterval.One_Hz);
                    arrMsgInterval[3] = new NMEAMessageIntervalItem(NMEAMessageInterval.Exery_Two_Seconds);
                    arrMsgInterval[4] = new NMEAMessageIntervalItem(NMEAMessageInterval.Exery_Five_Seconds);
                    arrMsgInterval[5] = new NMEAMessageIntervalItem(NMEAMessageInterval.Exery_Ten_Seconds);

                    for (int nIdx = 0; nIdx < arrMsgInterval.Length; nIdx++)
                    {
                        // GSA, GSV, RMC, GST and VTG get five entries without 5 Hz; GGA, GLL and
                        // GGQ get all six.
                        if (nIdx != (int)NMEAMessageInterval.Five_Hz)
                        {
                            cmbGSA.Items.Add(arrMsgInterval[nIdx]);
                            cmbGSV.Items.Add(arrMsgInterval[nIdx]);
                            cmbRMC.Items.Add(arrMsgInterval[nIdx]);
                            cmbGST.Items.Add(arrMsgInterval[nIdx]);
                            cmbVTG.Items.Add(arrMsgInterval[nIdx]);
                        }
                        cmbGGA.Items.Add(arrMsgInterval[nIdx]);
                        cmbGLL.Items.Add(arrMsgInterval[nIdx]);
                        cmbGGQ.Items.Add(arrMsgInterval[nIdx]);
                    }

                    // Each stored interval is matched through struct equality; for example, a
                    // stored 2 selects the "2s" entry already in the list.
                    cmbGGA.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GGAInterval);
                    cmbGSA.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GSAInterval);
                    cmbGSV.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GSVInterval);
                    cmbGLL.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GLLInterval);
                    cmbRMC.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.RMCInterval);
                    cmbGGQ.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GGQInterval);
                    cmbGST.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.GSTInterval);
                    cmbVTG.SelectedItem = new NMEAMessageIntervalItem(m_gnssSettings.NMEA.VTGInterval);

                    // When no entry matched, SelectedItem is null; the NaN item, the same value
                    // the None entry holds, is selected instead, so btnOk_Click's casts find an
                    // item.
                    if (cmbGGA.SelectedItem == null)
                        cmbGGA.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbGSA.SelectedItem == null)
                        cmbGSA.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbGSV.SelectedItem == null)
                        cmbGSV.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbGLL.SelectedItem == null)
                        cmbGLL.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbRMC.SelectedItem == null)
                        cmbRMC.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbGGQ.SelectedItem == null)
                        cmbGGQ.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbGST.SelectedItem == null)
                        cmbGST.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);
                    if (cmbVTG.SelectedItem == null)
                        cmbVTG.SelectedItem = new NMEAMessageIntervalItem(Double.NaN);

                    tpxProperties.ForeColor = Color.Transparent;
                    tpxProperties.Image = Resource.Properties; 

                    // Rows are added in port-manager order, so a row's index is the manager index;
                    // tpxPortSettings_Click and btnOk_Click rely on this.
                    m_nmeaPortManager.AddSerialPorts();
                    for (int nIdx = 0; nIdx < m_nmeaPortManager.Count; nIdx++)
                    {
                        INMEALoggingPort nmeaPort = m_nmeaPortManager[nIdx];
                        ListViewItem lsvItem = new ListViewItem(nmeaPort.DisplayName);
                        lsvItem.Checked = nmeaPort.Active;
                        lsvOutputPorts.Items.Add(lsvItem);
                        // Remembers the COM1 row for greying and blocking; if several ports share
                        // that name, the last one wins.
                        if (nmeaPort.PortName == c_strCOM1)
                        {
                            m_nCom1ItemIndex = nIdx;
                        }
                    }
                    chdOutputPorts.Width = lsvOutputPorts.Width - 3;
                }
                else if (m_eAppMode == ProductType.Explorer)
                {
                    // In Explorer mode only the raw data label and panel are revealed here; the
                    // NMEA lists stay empty.
                    lblRawDataLog.Visible = true;
                    pnlRawDataLog.Visible = true;
                }

                // While a device is connected, the driver and sky-view obstruction cannot be
                // changed from this dialog.
                lsvGnssAntennas.Enabled = !bDeviceConnected;
                skyViewCtrl.Enabled = !bDeviceConnected;
			}
			catch ( System.Exception ex )
			{
				AppUtilities.LogError(log, ex );
			}
		}
	
		/// <summary>
		/// Removes the profile named by m_guidProfileIDToRemove. The delete button runs it on a
		/// worker thread, and loading a replacement profile runs it directly. If the profile being
		/// removed is the current one, the correction source is disconnected first; a failure there
		/// is logged and removal still goes ahead.
		/// </summary>
		private void RemoveProfile()
		{
			try
			{
				try
				{
					if ( m_rtProfileManager.CurrentProfile != null )
					{
						if ( m_rtProfileManager.CurrentProfile.ID.CompareTo( m_guidProfileIDToRemove ) == 0 )
						{
							GNSSMeasurementEngine.DisconnectRTKSource() ;
						}
					}
				}
				catch ( System.Exception ex )
				{
					AppUtilities.LogError(log, ex );
				}
				m_rtProfileManager.RemoveProfile( m_guidProfileIDToRemove );
			}
			catch ( System.Exception ex )
			{
				AppUtilities.LogError(log, ex );
			}
		}

		/// <summary>
		/// Saves every profile in the manager and is started on a worker thread by btnOk_Click. Any
		/// exception ends the loop and is discarded, so profiles after the failing one are not
		/// saved.
		/// </summary>
		private void SaveProfiles()
		{
			try
			{
				for ( int nIdx = 0; nIdx < m_rtProfileManager.Count; nIdx++ )
				{
					IRealtimeProfile rtProfile = m_rtProfileManager[nIdx] ;
					rtProfile.Save() ;
				}
			}
			catch {}
		}

		/// <summary>
		/// Draws a one-pixel black frame inside the panel. The width and height are reduced by the
		/// pen width so the right and bottom edges stay visible; a 100×50 panel gets the rectangle
		/// (0, 0, 99, 49).
		/// </summary>
		private void DrawPanelBorder(Panel pnl, PaintEventArgs e)
		{
			try
			{
				int nBorderWidth = 1 ;
				Rectangle rectBorder = new Rectangle(0,0,pnl.Width - nBorderWidth, pnl.Height - nBorderWidth);
				Pen pen = new Pen(Color.Black, nBorderWidth);
				e.Graphics.DrawRectangle(pen, rectBorder);
			}
			catch ( System.Exception )
			{
			}
		}

        /// <summary>
        /// Reacts to a new antenna driver selection. It sets raw-logging availability, chooses the
        /// sky-view or elevation-angle control, and fills and shows the external-antenna combo when
        /// the driver supports more than one antenna. It then resizes the list, rebuilds the tabs
        /// and updates the geoid controls.
        /// </summary>
        private void ToggleAntennaSelectionUI()
        {
            try
            {
                // A change that leaves nothing selected, such as the deselect step of a selection
                // change, keeps the current layout.
                if (lsvGnssAntennas.SelectedIndices.Count == 0)
                {
                    return;
                }

                ISurveyDeviceDriver gnssAntennaDrv
                    = (ISurveyDeviceDriver)lsvGnssAntennas.Items[lsvGnssAntennas.SelectedIndices[0]].Tag;

                // The CS25GNSS driver or any driver whose device supports data logging keeps raw
                // logging available; others clear and lock it.
                if (gnssAntennaDrv.ID == AlrinorSurveyDeviceDriverIDs.GNSS.CS25GNSS ||
                    gnssAntennaDrv.Device is IGNSSDataLoggingSystem)
                {
                    chbRawDataLog.Checked = m_gnssSettings.General.LogRawData;
                    chbRawDataLog.Enabled = m_gnssSettings.General.PermitRawDataLogging;
                }
                else
                {
                    chbRawDataLog.Checked = false;
                    chbRawDataLog.Enabled = false;
                }

                // The ID is formatted upper-case in braces so it can be compared with the literal
                // IDs below.
                string strID = gnssAntennaDrv.ID.ToString("B").ToUpper();
                switch (strID)
                {
                    // This ID shows the sky-view obstruction control.
                    case "{9CFE3188-C33A-412C-A6B7-2EA0F988A681}":
                        skyViewCtrl.Visible = true;
                        m_elevationAngleCtrl.Visible = false;
                        break;
                    // These three IDs show the elevation-angle control instead.
                    case "{BB787B29-838A-448A-A096-79EB1B45866F}":
                    case "{852B3FBC-6877-4EAE-90C1-6A36485F8833}":
                    case "{A895065E-0014-4412-8FAD-26C5C0A52475}":
                        skyViewCtrl.Visible = false;
                        m_elevationAngleCtrl.Visible = true;
                        break;
                    // These two IDs and any unlisted ID hide both controls.
                    case "{4676845E-FBD5-4A92-B3AF-11167AD39AAF}":
                        skyViewCtrl.Visible = false;
                        m_elevationAngleCtrl.Visible = false;
                        break;
                    case "{712BFEA8-9B5A-496E-8CC2-FC1589A796A0}":
                        skyViewCtrl.Visible = false;
                        m_elevationAngleCtrl.Visible = false;
                        break;
                    default:
                        skyViewCtrl.Visible = false;
                        m_elevationAngleCtrl.Visible = false;
                        break;
                }

                IGNSSAntenna[] supportedAntennas = null;
                // Supported antennas...
                IGNSSDeviceDriver gnssDriverWithAntennaSelection = gnssAntennaDrv as IGNSSDeviceDriver;
                if (gnssDriverWithAntennaSelection != null)
                {
                    supportedAntennas = gnssDriverWithAntennaSelection.SupportedAntennas;
                }
                // The combo is shown only for more than one antenna. A single supported antenna is
                // still put into the combo and selected, so btnOk_Click records its code.
                bool bAntennaSelectionUIRequired = (supportedAntennas != null) && supportedAntennas.Length > 1;
                if (supportedAntennas != null)
                {
                    cmbExternalAntenna.Items.Clear();
                    foreach (IGNSSAntenna info in supportedAntennas)
                    {
                        cmbExternalAntenna.Items.Add(info);
                    }
                    // Index 0 is the fallback when the last-used antenna code is not among the
                    // supported ones.
                    int selectedItemIndex = 0;
                    GNSSAntennaCode lastUsedAntennaCode = m_gnssSettings.Devices.GNSSSettings.LastUsedAntenna;
                    for (int itemIndx = 0; itemIndx < cmbExternalAntenna.Items.Count; itemIndx++)
                    {
                        IGNSSAntenna gnssAntenna = (IGNSSAntenna)cmbExternalAntenna.Items[itemIndx];
                        if (gnssAntenna.Code == lastUsedAntennaCode)
                        {
                            selectedItemIndex = itemIndx;
                            break;
                        }
                    }
                    cmbExternalAntenna.SelectedIndex = selectedItemIndex;
                }

                // The list ends 15 pixels above the combo when it is shown, otherwise above the
                // sky view. For example, a combo at top 200 and a list at top 20 give a height of
                // 165.
                lsvGnssAntennas.Height =
                    ((bAntennaSelectionUIRequired) ? cmbExternalAntenna.Top : skyViewCtrl.Top) -
                    (lsvGnssAntennas.Top + 15);

                cmbExternalAntenna.Visible = bAntennaSelectionUIRequired;
                lblExternalAntenna.Visible = bAntennaSelectionUIRequired;

                // Tabs depend only on the driver ID and the product type fixed at construction.
                ManageTabPages(gnssAntennaDrv.ID);
                EnableGeoidControls(false, gnssAntennaDrv.ID);
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
        }

        /// <summary>
        /// Empties the tab control from the last page to the first, then adds the cached pages for
        /// the driver. The same TabPage objects are reused, so values typed on a page survive
        /// switching drivers and back.
        /// </summary>
        private void ManageTabPages(Guid guidSurveyDeviceDriver)
        {
            while (tbcSettings.TabPages.Count > 0)
            {
                tbcSettings.TabPages.RemoveAt(tbcSettings.TabPages.Count - 1);
            }
            List<TabPage> lstTabPages = GetTabPages(guidSurveyDeviceDriver);
            foreach (TabPage tabPage in lstTabPages)
            {
                tbcSettings.TabPages.Add(tabPage);
            }
        }

        /// <summary>
        /// Tab lists cached per driver ID string, each built once by GetTabPages.
        /// </summary>
        private Dictionary<string, List<TabPage>> m_dicTabPages = new Dictionary<string, List<TabPage>>();
        
        // The Antenna tab is always available; further tabs depend on the
        // driver and on the product type.
        private List<TabPage> GetTabPages(Guid guidSurveyDeviceDriver)
        {
            // Same upper-case braced form as in ToggleAntennaSelectionUI, so both switches compare
            // equal strings.
            string strID = guidSurveyDeviceDriver.ToString("B").ToUpper();

            // Built on first use only; later calls return the cached list object itself.
            if (m_dicTabPages.ContainsKey(strID) == false)
            {
                List<TabPage> lstTabPages = new List<TabPage>();

                lstTabPages.Add(tbpAntenna);

                switch (strID)
                {
                    case "{BB787B29-838A-448A-A096-79EB1B45866F}":
                    case "{852B3FBC-6877-4EAE-90C1-6A36485F8833}":
                    case "{9CFE3188-C33A-412C-A6B7-2EA0F988A681}":
                    case "{A895065E-0014-4412-8FAD-26C5C0A52475}":
                        // Explorer gets the coordinate system, realtime and raw data pages, Survey
                        // gets quality, realtime, NMEA and data view, and any other mode keeps
                        // only the antenna page.
                        if (m_eAppMode == ProductType.Explorer)
                        {
                            lstTabPages.Add(tabCrdSystem);
                            lstTabPages.Add(tbpRealtime);
                            lstTabPages.Add(tbpRawData);
                        }
                        else if (m_eAppMode == ProductType.Survey)
                        {
                            lstTabPages.Add(tbpQuality);
                            lstTabPages.Add(tbpRealtime);
                            lstTabPages.Add(tbpNmea);
                            lstTabPages.Add(tbpDataView);
                        }
                        break;

                    case "{4676845E-FBD5-4A92-B3AF-11167AD39AAF}":
                        if (m_eAppMode == ProductType.Explorer)
                        {
                            lstTabPages.Add(tabCrdSystem);
                            lstTabPages.Add(tbpRealtime);
                        }
                        else if (m_eAppMode == ProductType.Survey)
                        {
                            lstTabPages.Add(tbpRealtime);
                        }
                        break;

                    case "{712BFEA8-9B5A-496E-8CC2-FC1589A796A0}":
                        if (m_eAppMode == ProductType.Explorer)
                        {
                            lstTabPages.Add(tabCrdSystem);
                        }
                        break;
                }

                // An unlisted driver ID is cached with the antenna page alone.
                m_dicTabPages.Add(strID, lstTabPages);
            }

            return m_dicTabPages[strID];
        }

        /// <summary>
        /// The geoid checkbox is usable only when the settings permit changes, no antenna is
        /// connected and the driver is not OtherAntenna. The path box and browse button also need a
        /// geoid file already set. OtherAntenna shows an empty path.
        /// </summary>
        private void EnableGeoidControls(bool bAntennaConnected, Guid guidSurveyDeviceDriver)
        {
            // Geoid Model setting
            bool bEnableControls = m_gnssSettings.CoordinateSystem.PermitChanging &&
                !bAntennaConnected && (guidSurveyDeviceDriver != AlrinorSurveyDeviceDriverIDs.GNSS.OtherAntenna);
            cbxGeoidFile.Enabled = bEnableControls;
            // With no file set, only the checkbox is enabled; ticking it enables browsing through
            // cbxGeoidFile_CheckStateChanged.
            if (bEnableControls && string.IsNullOrEmpty(m_strGeoidFile))
            {
                bEnableControls = false;
            }
            tbxGeoidFile.Enabled = bEnableControls;
            tpxBrowseGeoidFile.Enabled = bEnableControls;
            // The text shows the stored path even when the controls are disabled, except for
            // OtherAntenna.
            tbxGeoidFile.Text = (guidSurveyDeviceDriver == AlrinorSurveyDeviceDriverIDs.GNSS.OtherAntenna)
                                    ? "" : m_strGeoidFile;
            if (!string.IsNullOrEmpty(m_strGeoidFile))
            {
                // Selecting the last character scrolls a long path so its end is visible; a
                // 20-character path selects index 19.
                tbxGeoidFile.Select(m_strGeoidFile.Length - 1, 1);
            }

            // Detached while setting Checked, because the handler would clear m_strGeoidFile or
            // rewrite the controls set just above.
            cbxGeoidFile.CheckStateChanged -= new EventHandler(this.cbxGeoidFile_CheckStateChanged);
            cbxGeoidFile.Checked = !string.IsNullOrEmpty(m_strGeoidFile);
            cbxGeoidFile.CheckStateChanged += new EventHandler(this.cbxGeoidFile_CheckStateChanged);
        }

		/// <summary>
		/// Shows an open-file dialog filtered for sound files, starting in the Windows folder. It
		/// returns true only when the user confirms. strFile receives the dialog's FileName even on
		/// cancel, and callers use it only on true.
		/// </summary>
		private bool BrowseSoundFile(out string strFile)
		{
			// Using SHGetSpecialFolderPath to get the path of windows folder not prog scrap since prog scrap
			// includes objectstore path also.
			StringBuilder sb = new StringBuilder(256);
			// The buffer holds 256 characters; a trailing backslash is added when missing before
			// the path is used as InitialDirectory.
			SHGetSpecialFolderPath(System.IntPtr.Zero, sb, CSIDL_WINDOWS, false);
			string strInitDir = sb.ToString();
			if (!strInitDir.EndsWith(@"\"))
				strInitDir += @"\";

			DialogResult ret;
			OpenFileDialog ofd;

			ofd = new OpenFileDialog();
			ofd.Filter = Resource.BrowseSoundFileFilter;
			ofd.InitialDirectory = strInitDir;
			ret = ofd.ShowDialog();

			strFile = ofd.FileName;
			return (ret == DialogResult.OK);
		}

        /// <summary>
        /// Lets a numeric box accept digits, Backspace, and a single decimal separator of the
        /// current culture; every other key is marked handled and so dropped. For example, in a
        /// culture using "." as separator, typing "." into "1.5" is dropped, as is "-", so negative
        /// values cannot be typed.
        /// </summary>
        private void SuppressNonNumericKeys(object sender, KeyPressEventArgs e)
        {
            try
            {
                if (Char.IsNumber(e.KeyChar) || e.KeyChar == (char)Keys.Back)
                    return;

                if (Char.IsPunctuation(e.KeyChar))
                {
                    // Ignore the punctuation only if the TextBox does not already
                    // contain a decimal point
                    string strDecimalPoint = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                    // The key passes only if it is part of the culture's decimal separator and the
                    // box does not yet contain that separator.
                    if ((strDecimalPoint.IndexOf(e.KeyChar) >= 0) && (((TextBox)sender).Text.IndexOf(strDecimalPoint) < 0))
                        return;
                }

                e.Handled = true;
            }
            catch { }
        }

        /// <summary>
        /// Any change of current profile ends the reservation of COM1 and lets tpxProperties_Click
        /// edit without asking first.
        /// </summary>
        private void OnCurrentProfileChanged(IRealtimeProfile rtProfile)
        {
            m_bIsRTKDisconnected = true;
            m_bDisableCom1 = false;
        }

        private void pnlSkyView_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlRawDataLog_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlSelectAntenna_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlMsgIntervals_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlDOPLimits_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlQualityLimits_Paint(object sender, PaintEventArgs e)
        {
            DrawPanelBorder((Panel)sender, e);
        }

        private void pnlToolbar_Paint(object sender, PaintEventArgs e)
        {
        }

		/// <summary>
		/// Attached in InitializeComponent to pnlWarnings.Paint and frames that panel.
		/// </summary>
		private void pnlSoundDefinitions_Paint(object sender, PaintEventArgs e)
		{
			DrawPanelBorder((Panel)sender, e);
		}

        /// <summary>
        /// Creates a profile through the manager before running the wizard, so the wizard fills
        /// that profile object directly. On OK the profile becomes the active, checked top row, and
        /// every other snapshot flag is cleared to match. The wait cursor is restored in finally.
        /// </summary>
        private void tpxNewProfile_Click(object sender, EventArgs e)
        {
            Cursor savedCursor = Cursor.Current;
            try
            {
                IWizard wizard = new NewProfileWizard();
                WizardDialog wizardDlg = new WizardDialog(wizard);
                wizardDlg.Owner = this;
                IRealtimeProfile rtProfile = m_rtProfileManager.CreateProfile();
                wizard.SetObjects(new object[] { m_gnssSettings, rtProfile });
                Cursor.Current = Cursors.Default;
                // The default cursor is set before the wizard runs, and the wait cursor afterwards
                // while the profile is deactivated.
                if (wizardDlg.Run() == DialogResult.OK)
                {
                    ListViewItem lsvi = new ListViewItem(rtProfile.Name);
                    rtProfile.Active = true;
                    // The new row goes to index 0, in line with the snapshot insert below; setting
                    // Checked afterwards runs lsvProfiles_ItemCheck, which makes it current and
                    // unchecks the others.
                    lsvProfiles.Items.Insert(0, lsvi);
                    lsvi.Checked = rtProfile.Active;
                    m_lstProfileActiveState.Insert(0, rtProfile.Active);
                    for (int nIndex = 1; nIndex < m_lstProfileActiveState.Count; nIndex++)
                    {
                        m_lstProfileActiveState[nIndex] = false;
                    }
                }
                Cursor.Current = Cursors.WaitCursor;
                // Deactivate is called whether the wizard ended with OK or not.
                rtProfile.Deactivate();
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
            finally
            {
                Cursor.Current = savedCursor;
            }
        }

        /// <summary>
        /// Imports a profile file. It loads the file into a new profile, asks before replacing a
        /// profile with the same ID or name, and saves the result to the manager's own file
        /// location. It then puts the profile at the top of the manager and list and registers its
        /// server or dial-up station with their managers. A load failure shows a message and leaves
        /// everything unchanged.
        /// </summary>
        private void tpxLoadProfile_Click(object sender, EventArgs e)
        {
            string strFile = "";
            DialogResult ret = DialogResult.Cancel;

            OpenFileDialog ofd = new OpenFileDialog();
            ret = ofd.ShowDialog();

            strFile = ofd.FileName;

            if (ret == DialogResult.OK)
            {
                try
                {
                    bool bExists = false;
                    string strOldName = null;
                    // An empty name after OK ends the import.
                    if (string.IsNullOrEmpty(strFile))
                        return;
                    IRealtimeProfile rtNewProfile = m_rtProfileManager.CreateProfile();
                    // The new profile's own file name is kept so that, after loading from the
                    // chosen file, it can be saved back to its managed location.
                    string strOldFile = rtNewProfile.FileName;
                    rtNewProfile.FileName = strFile;
                    try
                    {
                        rtNewProfile.Load();
                        // A match by ID or by name counts as existing; declining the overwrite
                        // prompt ends the import.
                        if (m_rtProfileManager.ProfileExists(rtNewProfile.ID, rtNewProfile.Name))
                        {
                            if (MessageBox.Show(Resource.MsgProfileExistsOverwrite, Resource.MsgCaptionProfileExists, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) == DialogResult.OK)
                            {
                                bExists = true;
                                // The profile to replace is looked up by ID first, then by the
                                // first profile with the same name.
                                IRealtimeProfile rtProfile = m_rtProfileManager.QueryProfile(rtNewProfile.ID);
                                if (rtProfile == null)
                                {
                                    for (int nIndex = 0; nIndex < m_rtProfileManager.Count; nIndex++)
                                    {
                                        if (m_rtProfileManager[nIndex].Name == rtNewProfile.Name)
                                        {
                                            rtProfile = m_rtProfileManager[nIndex];
                                            break;
                                        }
                                    }
                                }

                                if (rtProfile != null)
                                {
                                    m_guidProfileIDToRemove = rtProfile.ID;
                                    strOldName = rtProfile.Name;
                                    // The old profile is removed synchronously here, unlike the
                                    // delete button, so it is gone before the new one is inserted.
                                    RemoveProfile();
                                }
                            }
                            else
                            {
                                return;
                            }
                        }
                        // The imported profile is saved inactive, under the file name the manager
                        // gave it, not the imported file.
                        rtNewProfile.Active = false;
                        rtNewProfile.FileName = strOldFile;
                        rtNewProfile.Save();
                    }
                    catch
                    {
                        // Any exception in loading, replacing or saving ends up here: the user
                        // sees a message and no row is added.
                        rtNewProfile = null;
                        MessageBox.Show(Resource.MsgProfileLoadFailed, Resource.MsgCaptionLoadProfileFailed, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return;
                    }
                    // All the profiles until here are managed by the manager, no local profiles 
                    // maintained for use.
                    if (rtNewProfile != null)
                    {
                        // The profile goes to manager index 0, matching the row inserted at list
                        // index 0 below.
                        m_rtProfileManager.InsertProfile(0, rtNewProfile);
                        if (bExists)
                        {
                            int nIndex = -1;
                            for (int nItem = 0; nItem < lsvProfiles.Items.Count; nItem++)
                            {
                                ListViewItem lsvi = lsvProfiles.Items[nItem];
                                // The old row is found by the replaced profile's name and removed
                                // together with its snapshot flag.
                                if (lsvi.Text == strOldName)
                                {
                                    nIndex = nItem;
                                    break;
                                }
                            }
                            if (nIndex >= 0)
                            {
                                lsvProfiles.Items.RemoveAt(nIndex);
                                m_lstProfileActiveState.RemoveAt(nIndex);
                            }
                        }
                        // The new row is left unchecked, and its snapshot flag is false because
                        // the profile was saved inactive.
                        ListViewItem lsvItem = new ListViewItem(rtNewProfile.Name);
                        lsvProfiles.Items.Insert(0, lsvItem);
                        m_lstProfileActiveState.Insert(0, rtNewProfile.Active);

                        RealtimeDataServerManager rtDataServerManager = GNSSMeasurementEngine.RealtimeDataServerManager;
                        DialUpStationManager dialUpStationManager = GNSSMeasurementEngine.DialUpStationManager;

						DialUpStation newStation = null;
						RealtimeDataServer newServer = null ;
						IRealtimeDevice rtDevice = rtNewProfile.Device;
						// An internet profile supplies a data server, plus an access point when it
						// dials up; a dial-up profile supplies its reference station. Other types
						// supply neither.
						if (rtNewProfile.Type == RealtimeProfileType.Internet)
						{
							InternetConnection inetConnInfo = (InternetConnection)rtDevice.SourceConnection;
							newServer = inetConnInfo.Server ;
							if (inetConnInfo is InternetConnectionDialUp)
								newStation = ((InternetConnectionDialUp)(inetConnInfo)).AccessPoint;
						}
						else if (rtNewProfile.Type == RealtimeProfileType.Dialup)
						{
							newStation = ((DialUpConnection)(rtDevice.SourceConnection)).ReferenceStation;
						}
                        // When replacing, existing entries with the same IDs are removed first, so
                        // adding does not duplicate them.
                        if (bExists)
                        {
                            if (newServer != null && rtDataServerManager.QueryServer(newServer.ID) != null)
                            {
                                rtDataServerManager.RemoveServer(newServer.ID);
                            }
                            if (newStation != null && dialUpStationManager.QueryStation(newStation.ID) != null)
                            {
                                dialUpStationManager.RemoveStation(newStation.ID);
                            }
                        }
                        // Each added entry is saved through its manager immediately.
                        if (newServer != null)
                        {
                            rtDataServerManager.AddServer(newServer);
                            rtDataServerManager.Save();
                        }
                        if (newStation != null)
                        {
                            dialUpStationManager.AddStation(newStation);
                            dialUpStationManager.Save();
                        }
                    }
                }
                catch (Exception xcp)
                {
                    AppUtilities.LogError(log, xcp);
                }
            }
        }

        /// <summary>
        /// Exports the selected profile to a user-chosen file. The profile's file name is switched
        /// to the chosen path for the save and then restored, so its managed location is unchanged.
        /// </summary>
        private void tpxSaveProfile_Click(object sender, EventArgs e)
        {
            try
            {
                if (!m_bEditProfileEnabled)
                    return;
                ListView.SelectedIndexCollection indices = lsvProfiles.SelectedIndices;
                if (indices.Count <= 0)
                    return;
                string strFile = "";
                DialogResult ret = DialogResult.Cancel;

                SaveFileDialog sfd = new SaveFileDialog();
                ret = sfd.ShowDialog();

                strFile = sfd.FileName;

                if (ret == DialogResult.OK)
                {
                    if (string.IsNullOrEmpty(strFile))
                        return;
                    // The extension check is case-sensitive: "profile.XML" becomes
                    // "profile.XML.xml".
                    if (!strFile.EndsWith(c_strExtXmlFile))
                    {
                        strFile += c_strExtXmlFile;
                    }
                    ListViewItem item = lsvProfiles.Items[indices[0]];
                    // The list row index is used as the manager index; this relies on rows and
                    // manager entries being kept in the same order.
                    IRealtimeProfile rtProfile = m_rtProfileManager[item.Index];
                    string strOldFile = rtProfile.FileName;
                    rtProfile.FileName = strFile;
                    rtProfile.Save();
                    rtProfile.FileName = strOldFile;
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Deletes the selected profile after confirmation. Locked profiles are skipped without any
        /// message.
        /// </summary>
        private void tpxDeleteProfile_Click(object sender, EventArgs e)
        {
            try
            {
                if (!m_bEditProfileEnabled)
                    return;
                ListView.SelectedIndexCollection indices = lsvProfiles.SelectedIndices;
                if (indices.Count <= 0)
                    return;
                int nIndex = indices[0];
                ListViewItem item = lsvProfiles.Items[nIndex];
                IRealtimeProfile rtProfile = m_rtProfileManager[item.Index];

                if (rtProfile.Locked)
                {
                    return;
                }

                // The confirmation defaults to the second button, so pressing Enter cancels.
                if (MessageBox.Show(Resource.DeleteProfileConfirm, Resource.CaptionWarning, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.OK)
                {
                    // The row and its snapshot flag are removed immediately, while the manager
                    // entry is removed on a worker thread through RemoveProfile.
                    lsvProfiles.Items.Remove(item);
                    m_lstProfileActiveState.RemoveAt(nIndex);
                    m_guidProfileIDToRemove = rtProfile.ID;
                    new Thread(new ThreadStart(RemoveProfile)).Start();
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Opens the type-specific properties page for the selected profile. Code profiles and
        /// types without a page are ignored.
        /// </summary>
        private void tpxProperties_Click(object sender, EventArgs e)
        {
            try
            {
                if (!m_bEditProfileEnabled)
                    return;
                if (lsvProfiles.Items.Count <= 0)
                    return;
                if (lsvProfiles.SelectedIndices.Count <= 0)
                    return;
                // Properties of a code profile cannot be edited
                ListViewItem item = lsvProfiles.Items[lsvProfiles.SelectedIndices[0]];
                IRealtimeProfile rtProfile = m_rtProfileManager[item.Index];
                if (rtProfile.Type == RealtimeProfileType.Code)
                {
                    return;
                }

                bool bConsentRecd = false;
                if (m_rtProfileManager.CurrentProfile != null)
                {
                    // Editing the current profile while its correction source is connected needs
                    // consent, and after consent the source is disconnected before the page opens.
                    // Once any profile change has been seen since the dialog opened, no prompt is
                    // shown.
                    if (rtProfile.ID.CompareTo(m_rtProfileManager.CurrentProfile.ID) == 0 &&
                        GNSSMeasurementEngine.IsRTKSourceConnected() && !m_bIsRTKDisconnected)
                    {
                        // Ask for a consent from the user to change the properties. In case the user 
                        // says yes, disconnect first and then apply	
                        DialogResult dlgRes = MessageBox.Show(Resource.EditPropertiesActiveProfile, Resource.CaptionWarning, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                        if (dlgRes != DialogResult.OK)
                        {
                            return;
                        }
                        bConsentRecd = true;
                    }
                }
                if (bConsentRecd)
                {
                    GNSSMeasurementEngine.DisconnectRTKSource();
                }

                IWizardPage wzPropPage = null;

                // Internet, dial-up and radio profiles each get their own page; any other type has
                // none and the method returns.
                switch (rtProfile.Type)
                {
                    case RealtimeProfileType.Internet:
                        wzPropPage = new RTKServerPropertiesWizardPage();
                        break;
                    case RealtimeProfileType.Dialup:
                        wzPropPage = new Wizards.DialUp.DialUpStationDetailsWizardPage(PageOpenMode.Edit);
                        break;
                    case RealtimeProfileType.Radio:
                        wzPropPage = new RadioPropertiesWizardPage();
                        break;
                    default:
                        break;
                }

                if (wzPropPage == null)
                {
                    return;
                }

                wzPropPage.SetObjects(new object[] { rtProfile });
                EditPropertiesWizardDialog EditPropWzndDlg = new EditPropertiesWizardDialog(wzPropPage);
                EditPropWzndDlg.Text = Resource.ProfileProperties;
                DialogResult retRes = EditPropWzndDlg.Run();

                Cursor savedCur = Cursor.Current;
                try
                {
                    Cursor.Current = Cursors.WaitCursor;
                    // OK saves the profile and both station and server managers. Cancel reloads
                    // all three, discarding changes the page made to shared objects.
                    if (retRes == DialogResult.OK)
                    {
                        rtProfile.Save();
                        GNSSMeasurementEngine.DialUpStationManager.Save();
                        GNSSMeasurementEngine.RealtimeDataServerManager.Save();
                    }
                    else
                    {
                        rtProfile.Load();
                        GNSSMeasurementEngine.DialUpStationManager.Load();
                        GNSSMeasurementEngine.RealtimeDataServerManager.Load();
                    }
                }
                catch (Exception ex)
                {
                    AppUtilities.LogError(log, ex);
                }
                finally
                {
                    Cursor.Current = savedCur;
                }
                if (bConsentRecd)
                {
                    m_rtProfileSelected = rtProfile;
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Edits the serial settings of the selected NMEA output port. Port selection is disabled
        /// and only this port is offered. The page edits a clone, so cancelling leaves the port's
        /// settings unchanged; OK assigns the clone.
        /// </summary>
        private void tpxPortSettings_Click(object sender, EventArgs e)
        {
            try
            {
                if (lsvOutputPorts.Items.Count <= 0)
                    return;
                if (lsvOutputPorts.SelectedIndices.Count <= 0)
                    return;
                INMEALoggingPort nmeaLogPort = m_nmeaPortManager[lsvOutputPorts.SelectedIndices[0]];
                ComPortSettingsWizardPage comPg = new ComPortSettingsWizardPage();
                comPg.Title = Resource.TitleNmeaPortSettings;
                comPg.EnablePortSelection = false;
                ListItem[] ports = { new ListItem(nmeaLogPort.DisplayName, nmeaLogPort.DisplayName) };
                comPg.AddPorts(ports);
                ISerialPort portSetting = (ISerialPort)((ComPortConnection)nmeaLogPort.Settings).Clone();
                comPg.PortSettings = portSetting;
                EditPropertiesWizardDialog pgwd = new EditPropertiesWizardDialog(comPg);
                pgwd.Text = Resource.ComPortSettings;
                if (pgwd.Run() == DialogResult.OK)
                {
                    nmeaLogPort.Settings = portSetting;
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

		

        /// <summary>
        /// Writes all dialog values back and saves the settings. It records the chosen driver and
        /// antenna and applies raw logging. It stores quality gates, warning sounds and
        /// auto-connect and applies the sky-view obstruction or cut-off angle. In Survey mode it
        /// also applies NMEA intervals and output ports, then applies the geoid model. Errors are
        /// logged, and the dialog closes in finally unless the chosen driver is not installed.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Cleared only when the selected driver turns out not to be installed; the return then
            // still runs finally, but the dialog stays open.
            bool bCloseDlg = true;
            
            Cursor savedCursor = Cursor.Current;

            try
            {
                Cursor.Current = Cursors.WaitCursor;
                // Find the last selected antenna.
                if (lsvGnssAntennas.SelectedIndices.Count > 0)
                {
                    ISurveyDeviceDriver gnssAntennaDrv = (ISurveyDeviceDriver)lsvGnssAntennas.Items[lsvGnssAntennas.SelectedIndices[0]].Tag;
                    if (!gnssAntennaDrv.IsDriverInstalled())
                    {
                        bCloseDlg = false;
                        MessageBox.Show(Resource.MsgDriverNotSupported, Resource.CapGNSSSettings, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return;
                    }

                    // When the driver changed, a driver without a device object only has its ID
                    // stored, while one with a device is made the engine's current device.
                    if (gnssAntennaDrv.ID != m_gnssSettings.Devices.GNSSSettings.LastUsedDriverID)
                    {
                        if (gnssAntennaDrv.Device == null)
                        {
                            m_gnssSettings.Devices.GNSSSettings.LastUsedDriverID = gnssAntennaDrv.ID;
                        }
                        else
                        {
                            GNSSMeasurementEngine.Device = gnssAntennaDrv.Device as IGNSSDevice;
                        }
                    }

                    // A hidden or empty combo gives null and stores GNSSAntennaCode.Invalid.
                    IGNSSAntenna externallyAttachedGNSSAnt = cmbExternalAntenna.SelectedItem as IGNSSAntenna;
                    m_gnssSettings.Devices.GNSSSettings.LastUsedAntenna =
                        (externallyAttachedGNSSAnt == null) ? GNSSAntennaCode.Invalid : externallyAttachedGNSSAnt.Code;
                }

                IGNSSDevice gnssDevice = GNSSMeasurementEngine.Device;
                IGNSSDeviceConfiguration gnssDevCfg = gnssDevice as IGNSSDeviceConfiguration;

                #region RAW DATA logging settings

                // Raw logging settings are written only when the device supports data logging;
                // otherwise the stored setting is left unchanged.
                if (gnssDevice is IGNSSDataLoggingSystem)
                {
                    bool bLogRawData = chbRawDataLog.Checked;
                    // In Explorer mode a ticked box without permission is refused with a message
                    // and stored as off.
                    if (m_eAppMode == ProductType.Explorer && bLogRawData && m_gnssSettings.General.PermitRawDataLogging == false)
                    {
                        MessageBox.Show(Resource.MsgCannotEnableRawDataLogging,
                            Resource.MsgCaptionRawDataLogging, MessageBoxButtons.OK,
                            MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        bLogRawData = false;
                    }
                    m_gnssSettings.General.LogRawData = bLogRawData;
                    // Stop raw data logging, only if current request is to disable data logging
                    if ((!bLogRawData) && (GNSSMeasurementEngine.DataLogger.IsLogging()))
                    {
                        // Logging is stopped only when the user turned it off; turning it on does
                        // not start logging here.
                        GNSSMeasurementEngine.DataLogger.StopLogging();
                    }
                }
                #endregion

                #region Common for both Explorer and Survey


                // Save abstract profiles.
                new Thread(new ThreadStart(SaveProfiles)).Start();

                #region Quality gates

                // Each gate starts as NaN, and a box that fails to parse keeps NaN, meaning no
                // limit; for example, "" gives NaN and "2.5" gives 2.5 with "." as separator.
                // Profiles were saved on a worker thread just before, in parallel with this code.
                double dPDOP = double.NaN;
                double dHDOP = double.NaN;
                double dSigmaNE = double.NaN;
                double dSigmaH = double.NaN;
                try
                {
                    dPDOP = double.Parse(tbxPDOPLimit.Text);
                }
                catch
                {
                }
                try
                {
                    dHDOP = double.Parse(tbxHDOPLimit.Text);
                }
                catch
                {
                }
                try
                {
                    dSigmaNE = double.Parse(tbxPosAccuracy.Text);
                }
                catch
                {
                }
                try
                {
                    dSigmaH = double.Parse(tbxHeightAccuracy.Text);
                }
                catch
                {
                }

                m_gnssSettings.General.QualityGates.GNSS.PDOP = dPDOP;
                m_gnssSettings.General.QualityGates.GNSS.HDOP = dHDOP;
                m_gnssSettings.General.QualityGates.GNSS.PosAccuracy = dSigmaNE;
                m_gnssSettings.General.QualityGates.GNSS.HeightAccuracy = dSigmaH;
                // The cast expects a GNSSSolutionTypeItem; SetUIProperties always selects one of
                // the three.
                m_gnssSettings.General.QualityGates.GNSS.SolutionType =
                    ((GNSSSolutionTypeItem)cmbSolutionLimit.SelectedItem).SolutionType;

                GNSSSettings.SoundDefinition soundDefn;
                Dictionary<GNSSSettings.GeneralSettings.Warnings.Types, GNSSSettings.SoundDefinition> dicSoundDefns = 
                    m_gnssSettings.General.SoundDefinitions.GNSSSoundDefinitions;

                //No Position
                soundDefn = new GNSSSettings.SoundDefinition(m_strNoPosSoundFile, cbxNoPos.Checked);
                // Each warning's definition is added when missing and replaced when present, using
                // the full path kept in the field.
                if (dicSoundDefns.ContainsKey(GNSSSettings.GeneralSettings.Warnings.Types.NoPosition) == false)
                {
                    dicSoundDefns.Add(GNSSSettings.GeneralSettings.Warnings.Types.NoPosition, soundDefn);
                }
                else
                {
                    dicSoundDefns[GNSSSettings.GeneralSettings.Warnings.Types.NoPosition] = soundDefn;
                }

                //Solution Changed
                soundDefn = new GNSSSettings.SoundDefinition(m_strSolChangedSoundFile, cbxSolChanged.Checked);
                if (dicSoundDefns.ContainsKey(GNSSSettings.GeneralSettings.Warnings.Types.SolutionChanged) == false)
                {
                    dicSoundDefns.Add(GNSSSettings.GeneralSettings.Warnings.Types.SolutionChanged, soundDefn);
                }
                else
                {
                    dicSoundDefns[GNSSSettings.GeneralSettings.Warnings.Types.SolutionChanged] = soundDefn;
                }

                //DGPS Solution lost
                soundDefn = new GNSSSettings.SoundDefinition(m_strDGPSSolLostSoundFile, cbxDGPSSolLost.Checked);
                if (dicSoundDefns.ContainsKey(GNSSSettings.GeneralSettings.Warnings.Types.DGPSSolutionLost) == false)
                {
                    dicSoundDefns.Add(GNSSSettings.GeneralSettings.Warnings.Types.DGPSSolutionLost, soundDefn);
                }
                else
                {
                    dicSoundDefns[GNSSSettings.GeneralSettings.Warnings.Types.DGPSSolutionLost] = soundDefn;
                }

                // Listeners are notified after quality gates and sounds are updated, before the
                // remaining settings are written.
                m_gnssSettings.General.Fire_OnSettingsChanged();
                #endregion

                #region Realtime Settings

                // Auto-connect is stored for both modes.
                m_gnssSettings.Realtime.AutoConnect = checkBoxAutoConnect.Checked;

                #endregion

                #endregion

                #region Explorer specific settings

                // The GS0506 driver uses the sky-view obstruction; any other stored driver ID
                // stores the cut-off angle instead.
                if (m_gnssSettings.Devices.GNSSSettings.LastUsedDriverID == AlrinorSurveyDeviceDriverIDs.GNSS.GS0506)
                {
                    SkyViewObstruction eSkyViewObs = skyViewCtrl.Obstruction;
                    if (gnssDevice != null && gnssDevice.IsConnected())
                    {
                        IRealtimeProfile rtprofile = m_rtProfileManager.CurrentProfile;
                        if (rtprofile != null && rtprofile.Type == RealtimeProfileType.Code)
                        {
                            // With a connected device and a code profile, choosing Medium while
                            // the antenna reports the GS25 configuration first disconnects the
                            // correction source, clears the realtime device and waits 2 seconds.
                            if (eSkyViewObs == SkyViewObstruction.Medium &&
                                ((IAlrinorAntennaConfiguration)gnssDevCfg).AlrinorAntennaConfiguration == AlrinorAntennaConfigType.GNSS_GS25_ANT_CONFIG)
                            {
                                GNSSMeasurementEngine.DisconnectRTKSource();
                                gnssDevCfg.RealtimeDevice = null;
                                Thread.Sleep(2000);
                            }
                        }
                    }
                    // Save the obstruction setting only when it is changed and it is the only thing that is supposed to be changed. 
                    if (m_eSkyViewObs != eSkyViewObs)
                    {
                        try
                        {
                            // The new obstruction is pushed to the device, followed by a 2-second
                            // wait. If that throws, the device is reset. The settings then store
                            // whatever obstruction the device reports.
                            gnssDevCfg.SkyViewConfiguration = eSkyViewObs;
                            Thread.Sleep(2000);
                        }
                        catch
                        {
                            GNSSMeasurementEngine.Device.Reset();
                        }
                        m_gnssSettings.General.Obstruction = gnssDevCfg.SkyViewConfiguration;
                    }
                }
                else
                {
                    // The elevation control's value is stored under key 15000; a failure is
                    // discarded.
                    try
                    {
                        ((ISurveyEngineSettings)m_gnssSettings).Set(15000, m_elevationAngleCtrl.AngleValue);
                    }
                    catch { }
                }

                #endregion

                #region Gga, Gll, Gsa, Gsv, Rmc, Ggq, Gst and Vtg settings
                // NMEA intervals and output ports exist only in Survey mode; the combos are empty
                // otherwise.
                if (m_eAppMode == ProductType.Survey)
                {
                    double dGGAInterval = ((NMEAMessageIntervalItem)cmbGGA.SelectedItem).Value;
                    double dGLLInterval = ((NMEAMessageIntervalItem)cmbGLL.SelectedItem).Value;
                    double dGSAInterval = ((NMEAMessageIntervalItem)cmbGSA.SelectedItem).Value;
                    double dGSVInterval = ((NMEAMessageIntervalItem)cmbGSV.SelectedItem).Value;
                    double dRMCInterval = ((NMEAMessageIntervalItem)cmbRMC.SelectedItem).Value;
                    double dGGQInterval = ((NMEAMessageIntervalItem)cmbGGQ.SelectedItem).Value;
                    double dGSTInterval = ((NMEAMessageIntervalItem)cmbGST.SelectedItem).Value;
                    double dVTGInterval = ((NMEAMessageIntervalItem)cmbVTG.SelectedItem).Value;
                    bool bIsLoggingRateModified = false;

                    // A message counts as changed when the old and new intervals differ and not
                    // both are NaN. Without the NaN guard, NaN != NaN would report a change for a
                    // message that stays off. Traces: stored NaN and chosen NaN gives no change;
                    // stored 1 and chosen 2 gives a change; stored NaN and chosen 1 gives a
                    // change.
                    if ((!Double.IsNaN(dGGAInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GGAInterval)) && 
                        dGGAInterval != m_gnssSettings.NMEA.GGAInterval ||
                        
                        (!double.IsNaN(dGLLInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GLLInterval)) && 
                        dGLLInterval != m_gnssSettings.NMEA.GLLInterval ||
                        
                        (!Double.IsNaN(dGSAInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GSAInterval)) &&
                        dGSAInterval != m_gnssSettings.NMEA.GSAInterval ||
                        
                        (!Double.IsNaN(dGSVInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GSVInterval)) &&
                        dGSVInterval != m_gnssSettings.NMEA.GSVInterval ||
                        
                        (!Double.IsNaN(dRMCInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.RMCInterval)) &&
                        dRMCInterval != m_gnssSettings.NMEA.RMCInterval ||
                        
                        (!Double.IsNaN(dGGQInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GGQInterval)) &&
                        dGGQInterval != m_gnssSettings.NMEA.GGQInterval ||
                        
                        (!Double.IsNaN(dGSTInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.GSTInterval)) &&
                        dGSTInterval != m_gnssSettings.NMEA.GSTInterval ||
                        
                        (!Double.IsNaN(dVTGInterval) ||
                        !Double.IsNaN(m_gnssSettings.NMEA.VTGInterval)) &&
                        dVTGInterval != m_gnssSettings.NMEA.VTGInterval)
                    {
                        bIsLoggingRateModified = true;
                    }

                    // All eight intervals are stored whether or not any changed.
                    m_gnssSettings.NMEA.GGAInterval = dGGAInterval;
                    m_gnssSettings.NMEA.GLLInterval = dGLLInterval;
                    m_gnssSettings.NMEA.GSAInterval = dGSAInterval;
                    m_gnssSettings.NMEA.GSVInterval = dGSVInterval;
                    m_gnssSettings.NMEA.RMCInterval = dRMCInterval;
                    m_gnssSettings.NMEA.GGQInterval = dGGQInterval;
                    m_gnssSettings.NMEA.GSTInterval = dGSTInterval;
                    m_gnssSettings.NMEA.VTGInterval = dVTGInterval;

                    // Rates are sent to the device only after a change. Logging is stopped first,
                    // every rate is set, and logging restarts only when the device is connected.
                    if (bIsLoggingRateModified)
                    {
                        INMEAMessagingSystem nmeaMsgSystem =
                            gnssDevice as INMEAMessagingSystem;
                        if (nmeaMsgSystem != null)
                        {
                            if (nmeaMsgSystem.IsLogging())
                            {
                                nmeaMsgSystem.StopLogging();
                            }
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Gga, m_gnssSettings.NMEA.GGAInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Gll, m_gnssSettings.NMEA.GLLInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Gsa, m_gnssSettings.NMEA.GSAInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Gsv, m_gnssSettings.NMEA.GSVInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Rmc, m_gnssSettings.NMEA.RMCInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Ggq, m_gnssSettings.NMEA.GGQInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Gst, m_gnssSettings.NMEA.GSTInterval);
                            nmeaMsgSystem.SetLoggingRate(NMEAMessageType.Vtg, m_gnssSettings.NMEA.VTGInterval);
                            if (gnssDevice.IsConnected())
                            {
                                nmeaMsgSystem.StartLogging();
                            }
                        }

                    }
                    // NMEA logging ports
                    for (int nIndex = 0; nIndex < lsvOutputPorts.Items.Count; nIndex++)
                    {
                        // Output ports take their active flags from the row checkboxes, by index;
                        // COM1 cannot be checked while it is reserved.
                        m_nmeaPortManager[nIndex].Active = lsvOutputPorts.Items[nIndex].Checked;
                    }

                    // The port manager is saved whenever OK runs in Survey mode.
                    m_nmeaPortManager.Save();
                }
                #endregion

                // Geoid Model
                ICoordinateSystemSupport csys = gnssDevice as ICoordinateSystemSupport;
                // The geoid model is applied only when the settings permit changing it and the
                // device supports a coordinate system.
                if (m_gnssSettings.CoordinateSystem.PermitChanging && csys != null)
                {
                    ICoordinateSystem crdSys = null;
                    // Take existing value if any
                    if (csys.SpatialReference != null)
                    {
                        crdSys = csys.SpatialReference.CoordinateSystem;
                    }
                    // If there's no coordinate system...
                    if (crdSys == null)
                    {
                        // And a model has been defined, create a default coordinate system.
                        if (!string.IsNullOrEmpty(m_strGeoidFile))
                        {
                            // Without an existing coordinate system, a user-defined geographic one
                            // is created, but only when a geoid file is set; otherwise nothing is
                            // applied.
                            ISpatialReferenceFactory srFactory = new SpatialReferenceFactoryClass();
                            csys.SpatialReference = srFactory.CreateGeographicCoordinateSystem(alrinorGeoCSType.UserDefined);
                            crdSys = csys.SpatialReference.CoordinateSystem;
                        }
                    }
                    // Now we should have a valid CS structure
                    if (crdSys != null)
                    {
                        // A null geoid, with no file chosen, removes the model from the datum, and
                        // the settings then store an empty model path.
                        IGeoidModel geoid = null;
                        if (!string.IsNullOrEmpty(m_strGeoidFile))
                        {
                            geoid = new AlrinorGeoidModelClass();
                            geoid.Dataset = m_strGeoidFile;
                        }
                        // A datum without a geoid is defined as a vertical datum carrying the
                        // model; otherwise the existing geoid's model is replaced.
                        IDatum datum = crdSys.Datum;
                        // "Correct" the internal CS structure
                        if (datum.Geoid == null)
                            ((IVerticalDatum)datum).DefineEx("", "", geoid);
                        else
                            datum.Geoid.GeoidModel = geoid;
                        // The spatial reference is assigned back through its setter after its
                        // datum was changed in place.
                        csys.SpatialReference = csys.SpatialReference;

                        // Update settings also
                        m_gnssSettings.CoordinateSystem.GeoidModel = (geoid == null) ? "" : m_strGeoidFile;
                    }

                }

				// The settings are saved last, after every section above has run or thrown.
				m_gnssSettings.Save() ;
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
            finally
            {
                Cursor.Current = savedCursor;

                if (bCloseDlg)
                {
                    Close();
                }
            }
        }

        /// <summary>
        /// Undoes profile activation changes by writing the snapshot back, provided the list and
        /// manager still have the same length. The checked profile becomes current again, and with
        /// no checked profile the current one is cleared. Other profile changes (new, load, delete,
        /// properties) are not undone. The dialog closes in finally.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            try
            {
                if (m_rtProfileManager.Count == m_lstProfileActiveState.Count)
                {
                    for (int nIdx = 0; nIdx < m_rtProfileManager.Count; nIdx++)
                    {
                        bool bChecked = m_lstProfileActiveState[nIdx];
                        m_rtProfileManager[nIdx].Active = bChecked;
                        if (bChecked)
                        {
                            if (m_rtProfileManager.CurrentProfile == null ||
                                m_rtProfileManager.CurrentProfile.ID.CompareTo(m_rtProfileManager[nIdx].ID) != 0)
                            {
                                // CurrentProfile is reassigned only when it differs from the
                                // snapshot's checked profile, so an unchanged selection is left
                                // alone.
                                m_rtProfileManager.CurrentProfile = m_rtProfileManager[nIdx];
                            }
                        }
                    }
                    if (!m_lstProfileActiveState.Contains(true) && m_rtProfileManager.CurrentProfile != null)
                    {
                        m_rtProfileManager.CurrentProfile = null;
                    }
                }
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
            finally
            {
                Close();
            }
        }

        /// <summary>
        /// Makes the profile checkboxes behave like radio buttons. Checking a row makes its profile
        /// current and unchecks, unshades and deactivates every other row. Unchecking clears the
        /// current profile. The snapshot list is not touched, so Cancel can still restore the state
        /// from when the dialog opened.
        /// </summary>
        private void lsvProfiles_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            try
            {
                int nIndex = e.Index;
                IRealtimeProfile rtProfile = m_rtProfileManager[nIndex];
                bool bChecked = (e.NewValue == CheckState.Checked) ? true : false;
                ListViewItem item = lsvProfiles.Items[nIndex];
                item.BackColor = (bChecked) ? Color.Gainsboro : Color.White;
                if (bChecked)
                {
                    m_rtProfileManager.CurrentProfile = rtProfile;
                    // Detached while unchecking the other rows so that this handler does not run
                    // again for each of them.
                    lsvProfiles.ItemCheck -= m_evhOnListViewItemCheck;
                    for (int nSel = 0; nSel < lsvProfiles.Items.Count; nSel++)
                    {
                        if (nSel != nIndex)
                        {
                            ListViewItem lsvi = lsvProfiles.Items[nSel];
                            lsvi.Checked = false;
                            lsvi.BackColor = Color.White;
                            m_rtProfileManager[nSel].Active = false;
                        }
                    }
                    lsvProfiles.ItemCheck += m_evhOnListViewItemCheck;
                }
                else
                {
                    m_rtProfileManager.CurrentProfile = null;
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Enables Save, Delete and Properties only for a selected row whose text is not "SBAS";
        /// with no selection they are disabled, and after an exception they are enabled.
        /// </summary>
        private void lsvProfiles_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                ListView.SelectedIndexCollection indices = lsvProfiles.SelectedIndices;
                if (indices.Count > 0)
                {
                    ListViewItem item = lsvProfiles.Items[indices[0]];

					m_bEditProfileEnabled = (item.Text == "SBAS")?false:true ;
                }
                else
                {
					m_bEditProfileEnabled = false ;
                }
            }
            catch ( Exception xcp )
            {
				m_bEditProfileEnabled = true ;
                AppUtilities.LogError(log, xcp );
            }
			tpxSaveProfile.Enabled = m_bEditProfileEnabled ; 
			tpxDeleteProfile.Enabled = m_bEditProfileEnabled ;
			tpxProperties.Enabled = m_bEditProfileEnabled ; 

        }

        /// <summary>
        /// Receives each NMEA sentence from the device and appends it to the rolling buffer. After
        /// the ninth line, every new sentence first cuts the buffer up to and including its first
        /// line break, so the view stays at nine lines. Invoke then runs UpdateDataView on the UI
        /// thread and waits for it.
        /// </summary>
        private void m_nmeaMsgSystem_OnNewNMEAMessage ( INMEAMessage Message )
		{
			if ( Message != null && !string.IsNullOrEmpty(Message.Message) )
			{
                if (m_nLineCount > c_nMaxLines)
                {
                    m_strbNmeaMsg = m_strbNmeaMsg.Remove(0, m_strbNmeaMsg.ToString().IndexOf(c_strNewLine) + c_strNewLine.Length);
                }
                else
                {
                    m_nLineCount++;
                }
                m_strbNmeaMsg.Append(Message.Message + c_strNewLine);

				this.Invoke( m_evhUpdateDataView ) ;
			}
		}
                    
        /// <summary>
        /// When the NMEA tab is shown, the COM1 row is re-evaluated: the reservation is dropped if
        /// the correction source is no longer connected, and the row is greyed only while reserved.
        /// </summary>
        private void tbcSettings_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (tbcSettings.TabPages.IndexOf(tbpNmea) == tbcSettings.SelectedIndex)
                {
                    if (!GNSSMeasurementEngine.IsRTKSourceConnected())
                    {
                        m_bDisableCom1 = false;
                    }
                    if (m_nCom1ItemIndex >= 0 && lsvOutputPorts.Items.Count > m_nCom1ItemIndex)
                    {
                        lsvOutputPorts.Items[m_nCom1ItemIndex].ForeColor = m_bDisableCom1 ? Color.Gray : Color.Black;
                    }
                }
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
        }

        /// <summary>
        /// Forces the COM1 row back to unchecked while the port is reserved for the realtime
        /// profile; other rows change normally.
        /// </summary>
        private void lsvOutputPorts_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            try
            {
                if (m_bDisableCom1 && e.Index == m_nCom1ItemIndex)
                {
                    e.NewValue = CheckState.Unchecked;
                }
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
        }
		
		/// <summary>
		/// Removes the NMEA subscription made in the constructor, using the engine's current device
		/// at closing time.
		/// </summary>
		private void GNSSSettingsDialog_Closing(object sender, CancelEventArgs e)
		{
            try
            {
                if (m_evhOnNmeaMsg != null)
                {
                    INMEAMessagingSystemEvents nmeaMsgSystem =
                        GNSSMeasurementEngine.Device as INMEAMessagingSystemEvents;

                    if (nmeaMsgSystem != null)
                    {
                        nmeaMsgSystem.OnNewNMEAMessage -= m_evhOnNmeaMsg;
                    }
                }
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
		}

        /// <summary>
        /// Port settings can be edited only with a row selected, and not for the COM1 row while it
        /// is reserved.
        /// </summary>
        private void lsvOutputPorts_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                bool bEnableOutPortConfig = true;
                if (lsvOutputPorts.SelectedIndices.Count <= 0 ||
                    (lsvOutputPorts.SelectedIndices[0] == m_nCom1ItemIndex && m_bDisableCom1))
                {
                    bEnableOutPortConfig = false;
                }
                tpxPortSettings.Enabled = bEnableOutPortConfig;
            }
            catch (Exception xcp)
            {
                AppUtilities.LogError(log, xcp);
            }
        }

        /// <summary>
        /// Keeps the column 4 pixels narrower than the list.
        /// </summary>
        private void lsvProfiles_Resize(object sender, EventArgs e)
        {
            try
            {
                chdProfiles.Width = lsvProfiles.Width - 4;
            }
            catch (Exception){}
        }

        private void lsvGnssAntennas_Resize(object sender, EventArgs e)
        {
            try
            {
                chdGnssDevices.Width = lsvGnssAntennas.Width - 4;
            }
            catch (Exception){}
        }

		private void lsvOutputPorts_Resize ( object sender, EventArgs e )
		{
			try
			{
				chdOutputPorts.Width = lsvOutputPorts.Width - 4 ;
			}
			catch (Exception)
			{
			}
		}

            #region Geoid Model Controls

        // Geoid Model Event Handlers
        private void tpxBrowseGeoidFile_Click(object sender, EventArgs e)
        {
            // Lets the user pick a geoid file, starting in a fixed subfolder of the
            // application-data folder. The file is accepted only when a geoid model built from it
            // reports itself valid; an invalid file shows a message and keeps the previous path.
            // Any exception is discarded.
            try
            {
                string strFile = "";
                DialogResult ret = DialogResult.Cancel;
                string strGeoidDir = "";
                string strAppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) ;
                if (!strAppDataDir.EndsWith("\\"))
                {
                    strAppDataDir += "\\";
                }
                strGeoidDir = strAppDataDir + "Alrinor Geosystems\\Zeno\\GNSS\\Geoid Models";

                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Filter = Resource.BrowseGeoidFileFilter;
                ofd.InitialDirectory = strGeoidDir;
                ret = ofd.ShowDialog();

                strFile = ofd.FileName;

                if (ret == DialogResult.OK)
                {
                    // Checks if the geoid file is a valid file.
                    IGeoidModel geoidModel = new AlrinorGeoidModelClass();
                    geoidModel.Dataset = strFile;

                    if (!geoidModel.IsValid())
                    {
                        MessageBox.Show(Resource.MsgGeoidFileNotValid, Resource.CapGNSSSettings, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                        return;
                    }

                    m_strGeoidFile = strFile;
                    tbxGeoidFile.Text = m_strGeoidFile;
                }
            }
            catch { }
        }

        /// <summary>
        /// Unticking drops the stored geoid file, so OK removes the model. Ticking enables the box
        /// and the browse button, with an empty path until a file is browsed.
        /// </summary>
        private void cbxGeoidFile_CheckStateChanged(object sender, EventArgs e)
        {
            try
            {
                bool bChecked = cbxGeoidFile.Checked;
                if (!bChecked)
                    m_strGeoidFile = null;
                tbxGeoidFile.Enabled = bChecked;
                tbxGeoidFile.Text = (bChecked) ? m_strGeoidFile : "";
                tpxBrowseGeoidFile.Enabled = bChecked;
            }
            catch { }
        }

        private void lsvGnssAntennas_SelectedIndexChanged(object sender, EventArgs e)
        {
            ToggleAntennaSelectionUI();
        }

        /// <summary>
        /// Marks every key except Left, Right, Home and End as handled, so the path is meant to be
        /// set through browsing.
        /// </summary>
        private void tbxGeoidFile_KeyDown(object sender, KeyEventArgs e)
        {
            e.Handled = (e.KeyCode != Keys.Left &&
                            e.KeyCode != Keys.Right &&
                            e.KeyCode != Keys.End &&
                            e.KeyCode != Keys.Home);
        }

            #endregion

            #region NMEA settings event handlers

        private void lblGGQ_ParentChanged(object sender, EventArgs e)
        {
        	
        }

        /// <summary>
        /// When GGQ has an interval other than None, it follows GGA's selection. Together with
        /// cmbGGQ_SelectedIndexChanged this keeps GGA and GGQ equal unless GGQ is off.
        /// </summary>
        private void cmbGGA_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
				    object selVal = cmbGGQ.SelectedItem;
                    if (selVal != null)		// Avoid exceptions
                    {
                        if (!Double.IsNaN(((NMEAMessageIntervalItem)selVal).Value))
                            cmbGGQ.SelectedItem = (NMEAMessageIntervalItem)cmbGGA.SelectedItem;
                    }
            }
            catch { }
        }

        /// <summary>
        /// When GGQ is set to an interval other than None that differs from GGA, GGA is set to the
        /// same item. That change runs the GGA handler, which finds the two equal, so the exchange
        /// ends. For example, with GGA at 1s, choosing 2s for GGQ moves GGA to 2s.
        /// </summary>
        private void cmbGGQ_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
					object selVal = cmbGGQ.SelectedItem;
					object GGAval = cmbGGA.SelectedItem;
					if ( selVal != null && GGAval != null )		// Avoid exceptions
					{
						NMEAMessageIntervalItem selItem =  ( NMEAMessageIntervalItem) selVal;
						if ( !Double.IsNaN( selItem.Value ) )
						{
							if ( ((NMEAMessageIntervalItem)selVal).Value != ((NMEAMessageIntervalItem)GGAval).Value )
								cmbGGA.SelectedItem = (NMEAMessageIntervalItem) cmbGGQ.SelectedItem ;
						}
					}
            }
            catch{}
        }
            #endregion

            #region Numeric text boxes event handlers

        /// <summary>
        /// Shared KeyPress handler for the DOP and accuracy boxes.
        /// </summary>
        private void TextBoxNumeric_OnKeyPress(object sender, KeyPressEventArgs e)
        {
            SuppressNonNumericKeys(sender, e);
        }
		/// <summary>
		/// Each browse handler stores the full path for playback and saving, and shows only the
		/// file name.
		/// </summary>
		private void tpxPosLostBrowse_Click(object sender, EventArgs e)
		{
			string strFile;
			if ( BrowseSoundFile ( out strFile ) )
			{
				m_strNoPosSoundFile = strFile;
				tbxNoPos.Text = Path.GetFileName(m_strNoPosSoundFile);
			}
		}

		private void tpxDGPSSolLostBrowse_Click(object sender, EventArgs e)
		{
			string strFile;
			if ( BrowseSoundFile ( out strFile ) )
			{
				m_strDGPSSolLostSoundFile = strFile;
				tbxDGPSSolLost.Text = Path.GetFileName(m_strDGPSSolLostSoundFile);
			}
		}

		private void tpxSolChangedBrowse_Click(object sender, EventArgs e)
		{
			string strFile;
			if ( BrowseSoundFile ( out strFile ) )
			{
				m_strSolChangedSoundFile = strFile;
				tbxSolChanged.Text = Path.GetFileName(m_strSolChangedSoundFile);
			}
		}

		// Sound playback
		private void tpxPosLostSound_Click(object sender, EventArgs e)
		{
            // Plays the chosen file through PlaySound with SND_FILENAME and no async flag, so the
            // call returns after playback; an empty path plays nothing.
            if (!string.IsNullOrEmpty(m_strNoPosSoundFile))
            {
                PlaySound(m_strNoPosSoundFile, IntPtr.Zero, SND_FILENAME);
            }
		}

		private void tpxDGPSSolLostSound_Click(object sender, EventArgs e)
		{
            if (!string.IsNullOrEmpty(m_strDGPSSolLostSoundFile))
            {
                PlaySound(m_strDGPSSolLostSoundFile, IntPtr.Zero, SND_FILENAME);
            }
		}

		private void tpxSolChangedSound_Click(object sender, EventArgs e)
		{
            if (!string.IsNullOrEmpty(m_strSolChangedSoundFile))
            {
                PlaySound(m_strSolChangedSoundFile, IntPtr.Zero, SND_FILENAME);
            }
		}
            #endregion
	}
}
