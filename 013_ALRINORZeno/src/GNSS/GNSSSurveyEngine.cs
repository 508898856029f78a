using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.CoordinateSystem;

namespace ALRINOR.Zeno.GNSS
{
    //
    // Summary:
    //     GNSS survey engine.
    //
    // Remarks:
    //     This GNSS survey engine provides data access to the GNSS manager. It
    //     should be the entry point to connect Zeno with a GNSS receiver.
    public class GNSSSurveyEngine : 
		ALRINOR.Zeno.ISurveyEngine, 
		ALRINOR.Zeno.ISurveyEngineUI,
		ALRINOR.Zeno.ISurveyEngineSettings,		
		ALRINOR.Zeno.GNSS.IGNSSSurveyEngine ,
		ALRINOR.Zeno.GNSS.IGNSSRawDataLogging,
		ALRINOR.Zeno.GNSS.Realtime.IGNSSRealtimeCorrections

	{
        /// <summary>
        /// Uses the measurement engine's logger name, so its output appears with that engine's log
        /// entries.
        /// </summary>
        private static log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Components.MeasurementEngine");

        #region Constructor
        public GNSSSurveyEngine()
		{
        }
        #endregion

        #region ALRINOR.Zeno.ISurveyEngine implementation
        /// <summary>
        /// Passes through to the static GNSSMeasurementEngine. A value that is not an IGNSSDevice
        /// is stored as null.
        /// </summary>
        public ALRINOR.Zeno.ISurveyDevice Device
		{
			get
			{
				return GNSSMeasurementEngine.Device;
			}			
			set
			{
				GNSSMeasurementEngine.Device = value as IGNSSDevice;
			}

		}


        //
        // Summary:
        //     Spatial reference of the survey engine used in APIs which expect or
        //     provide coordinate calculated by the survey engine, e.g the direct
        //     measurement APIs of the tachymeter.
        public ALRINOR.Zeno.CoordinateSystem.ISpatialReference SpatialReference
		{
			get
			{
				return  GNSSMeasurementEngine.SpatialReference;
			}

			set
			{
				GNSSMeasurementEngine.SpatialReference = value;
			}
		}

        //
        // Summary:
        //     Starts up the survey engine. This method must be called before using
        //     any other methods or properties of the survey engine.
        //
        // Implements:
        //     ALRINOR.Zeno.ISurveyEngine.Startup()
        public void Startup()
        {
            IntPtr desktopHandle = GetDesktopWindow();
            GNSSMeasurementEngine.Startup(desktopHandle, 0);
        }

        //
        // Summary:
        //     Shuts down the measurement engine and releases all allocated memory. The
        //     measurement engine also gets disconnected from the instrument.
        public void Shutdown()
        {
            GNSSMeasurementEngine.Shutdown();
        }

        //
        // Summary:
        //     Gets or sets the LCID representing the current user interface culture
        //     of the survey engine. This is mainly the Locale ID of the user message
        //     language.        
        public int LCID
        {
            get
            {
                return GNSSMeasurementEngine.CurrentUICulture.LCID;
            }

            set
            {
                // Throws for an LCID that the platform has no culture for, and leaves the current
                // culture unchanged.
                GNSSMeasurementEngine.CurrentUICulture = new System.Globalization.CultureInfo(value);
            }
        }

        //
        // Summary:
        //     Provides access to the status bar of the survey engine. Updating the
        //     text of the status bar is the entry point to display status messages
        //     on the application's status bar.
        public ALRINOR.Zeno.ISurveyStatusbar Statusbar
        {
            get
            {
                return GNSSMeasurementEngine.StatusBar;
            }
        }
        #endregion

        #region ALRINOR.Zeno.ISurveyEngineUI implementation
        //
        // Summary:
        //     Shows the about dialog of the survey engine.
        //
        // Implements:
        //     ALRINOR.Zeno.ISurveyEngineUI.ShowAboutDialog(IntPtr)
		public void ShowAboutDialog(IntPtr hwnd)
		{
			GNSSMeasurementEngine.ShowAboutDialog();			
		}

        //
        // Summary:
        //     Shows the general survey engine settings dialog. In case of possible
        //     changes in the survey engine settings this method can be used.
        //
        // Implements:
        //     ALRINOR.Zeno.ISurveyEngineUI.ShowSettingsDialog(IntPtr)
        public void ShowSettingsDialog(IntPtr hwnd)
        {
            GNSSMeasurementEngine.ShowSettingsDialog(null);
        }
        #endregion

        #region ALRINOR.Zeno.ISurveyEngineSettings implementation
        //
        // Summary:
        //     General setup function. It sets certain survey engine settings.
        //
        // Implements:
        //     ALRINOR.Zeno.ISurveyEngineSettings.Set(int, object)
        public void Set(int nID, object objData)
        {
            GNSSMeasurementEngine.Settings.Set(nID, objData);
        }

        //
        // Summary:
        //     General getup function. It read certain survey engine settings.
        //
        // Implements:
        //     ALRINOR.Zeno.ISurveyEngineSettings.Get(int, out object)
        public void Get(int nID, out object objData)
        {
            GNSSMeasurementEngine.Settings.Get(nID, out objData);
        }
        #endregion

        #region IGNSSSurveyEngine specific methods
        //
        // Summary:
        //     Gets or sets the antenna height of the GNSS positioning system.
        public double AntennaHeight
        {

            get
            {
                return 
                    ((ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem)GNSSMeasurementEngine.Device).AntennaHeight;
             }

            set
            {
                ((ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem)GNSSMeasurementEngine.Device).AntennaHeight = value;
            }
        }


        //
        // Summary:
        //     Gets or sets the current rover antenna.
        //
        // Implements:
        //     ALRINOR.Zeno.GNSS.IGNSSSurveyEngine.RoverAntenna
        public IGNSSAntenna RoverAntenna
        {
            get
            {
                return GNSSMeasurementEngine.Device.RoverAntenna;
            }
            
            set
            {
                GNSSMeasurementEngine.Device.RoverAntenna = value;
            }

        }

        //
        // Summary:
        //     Gets or sets the reference antenna type.
        //
        // Implements:
        //     ALRINOR.Zeno.GNSS.IGNSSSurveyEngine.ReferenceAntenna
        public IGNSSAntenna ReferenceAntenna
        {
            get
            {
                return GNSSMeasurementEngine.Device.ReferenceAntenna;
            }

            set
            {
                GNSSMeasurementEngine.Device.ReferenceAntenna = value;
            }

        }

        //
        // Summary:
        //     Search the antenna and set the properies accordingly.
        //
        // Implements:
        //     ALRINOR.Zeno.GNSS.IGNSSSurveyEngine.SearchAntenna()
        public bool SearchAntenna()
        {
            return GNSSMeasurementEngine.SearchAntenna();
        }

        #endregion

        #region IGNSSRawDataLogging
        void IGNSSRawDataLogging.AbortPointOccupation()
        {
            GNSSMeasurementEngine.DataLogger.AbortPointOccupation();
        }

        GNSSLoggingFormat IGNSSRawDataLogging.CurrentLoggingFormat
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.CurrentLoggingFormat;
            }
            set
            {
                GNSSMeasurementEngine.DataLogger.CurrentLoggingFormat = value;
            }
        }

        double IGNSSRawDataLogging.EstimatedPositionAccuracy
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.EstimatedPositionAccuracy;
            }
        }

        bool IGNSSRawDataLogging.IsLogging()
        {
            return GNSSMeasurementEngine.DataLogger.IsLogging();
        }

        double IGNSSRawDataLogging.LoggingRateKinematic
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.LoggingRateKinematic;
            }
            set
            {
                GNSSMeasurementEngine.DataLogger.LoggingRateKinematic = value;
            }
        }

        double IGNSSRawDataLogging.LoggingRateStatic
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.LoggingRateStatic;
            }
            set
            {
                GNSSMeasurementEngine.DataLogger.LoggingRateStatic = value;
            }
        }


        GNSSObservationLoggingState IGNSSRawDataLogging.LoggingState
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.LoggingState;
            }
        }

        void IGNSSRawDataLogging.StartLogging()
        {
            GNSSMeasurementEngine.DataLogger.StartLogging();
        }

        /// <summary>
        /// A rover that isn't logging raw data occupies the point on the receiver itself. Every
        /// other case goes through the data logger.
        /// </summary>
        void IGNSSRawDataLogging.StartPointOccupation()
        {
            if (GNSSMeasurementEngine.ApplicationType == ProductType.Rover && !GNSSMeasurementEngine.Settings.General.LogRawData)
            {
                ((IGNSSPositioningSystem)this.Device).StartPointOccupation();
            }
            else
                GNSSMeasurementEngine.DataLogger.StartPointOccupation();
        }

        void IGNSSRawDataLogging.StopLogging()
        {
            GNSSMeasurementEngine.DataLogger.StopLogging();
        }

        /// <summary>
        /// Must take the same branch as StartPointOccupation. If the raw logging setting or product
        /// type changes during an occupation, Stop goes to a different component than Start did.
        /// The point number and id are used only by the data logger.
        /// </summary>
        void IGNSSRawDataLogging.StopPointOccupation(UInt32 ulPointNum, String strPointID,
                                                     out IGNSSPosition Pos, out IGNSSObservation Obs)
        {
            if (GNSSMeasurementEngine.ApplicationType == ProductType.Rover && !GNSSMeasurementEngine.Settings.General.LogRawData)
            {
                ((IGNSSPositioningSystem)this.Device).StopPointOccupation(out Pos, out Obs);
            }
            else
                GNSSMeasurementEngine.DataLogger.StopPointOccupation(ulPointNum, strPointID,
                                                                   out Pos, out Obs);
        }

        string IGNSSRawDataLogging.StorageName
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.StorageName;
            }
            set
            {
                GNSSMeasurementEngine.DataLogger.StorageName = value;
            }
        }

        GNSSLoggingFormat[] IGNSSRawDataLogging.SupportedLoggingFormats
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.SupportedLoggingFormats;
            }
        }

        GNSSMessageFormat[] IGNSSRawDataLogging.SupportedMessageFormats
        {
            get
            {
                return GNSSMeasurementEngine.DataLogger.SupportedMessageFormats;
            }
        }
        #endregion

        #region IGNSSRealtimeCorrections
        public void Connect()
        {
            GNSSMeasurementEngine.ConnectRTKSource();
        }

        public void Disconnect()
        {
            GNSSMeasurementEngine.DisconnectRTKSource();
        }

        public bool IsConnected()
        {
            return GNSSMeasurementEngine.IsRTKSourceConnected();
        }

        #endregion

        #region DLL import
        /// <summary>
        /// On Windows CE, GetDesktopWindow is exported by coredll.dll rather than user32.dll.
        /// </summary>
        const string User32 = "coredll.dll";
        [DllImport(User32, SetLastError = true)]
        private static extern IntPtr GetDesktopWindow();
        #endregion
    }
}
