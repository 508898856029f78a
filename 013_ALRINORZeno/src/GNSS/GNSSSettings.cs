using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.IO;
using ALRINOR.Zeno.Ports;
using ALRINOR.Zeno.Utilities;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.CoordinateSystem;
using System.Runtime.CompilerServices;
using System.IO.Ports;
using log4net;

namespace ALRINOR.Zeno.GNSS
{
	/// <summary>
	/// The GNSS settings.
	/// </summary>
	[Serializable]
	[XmlType (TypeName = "GNSSSettings", Namespace = "ALRINOR.Devices.GNSS")]
	internal class GNSSSettings : ISurveyEngineSettings
	{
		/// <summary>	The filename of the xml for the settings. </summary>
		private const string c_strFile = "GNSSSettings.xml";

		/// <summary>	The path for the settings. </summary>
		private string m_strPath;

		/// <summary>	The NMEA settings. </summary>
		private NMEASettings m_NMEASettings = new NMEASettings();

		/// <summary>	The device settings. </summary>
		private DeviceSettings m_DeviceSettings = new DeviceSettings();

		/// <summary>	The general settings. </summary>
		private GeneralSettings m_GeneralSettings = new GeneralSettings();

		/// <summary>	The realtime settings. </summary>
		private RealtimeSettings m_RealtimeSettings = new RealtimeSettings();

		/// <summary>	The coordinate system settings. </summary>
		private CoordinateSystemSettings m_CoordinateSystemSettings = new CoordinateSystemSettings();

		#region public types

		/// <summary>
		/// Persistence container for PortSettings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "Port")]
		public class PortSettings
		{
			/// <summary>	Name of the port (COM1, COM2...). </summary>
			[XmlElement (ElementName = "Name")]
			private string m_strName;


			/// <summary>
			/// Name of the port ("COM1", COM2")
			/// </summary>
			public string Name
			{
				get { return m_strName; }
				set { m_strName = value; }
			}

			/// <summary>
			/// Updates the instance with information from the virtual port
			/// </summary>
			/// <param name="vp"> The virtual port </param>
			/// <remarks>
			///     Initializes the instance with values taken from the virtual port
			/// </remarks>
			public virtual bool Update(IVirtualPort vp)
			{
				// A null port stores an empty name and not null.
				m_strName = vp == null ? "" : vp.PortName;
				return true;
			}

			/// <summary>
			/// Creates a PortSettings for the provided port.
			/// </summary>
			/// <param name="vp">The port</param>
			/// <returns>The PortSettings</returns>
			public static PortSettings CreatePortSettings(IVirtualPort vp)
			{
				PortSettings ps = null;
				try
				{
					if (vp != null)
					{
						// Serial ports get COM settings and every other port kind gets USB
						// settings. Any exception during creation or update returns null, as does
						// a null port.
						if (vp is ISerialPort)
							ps = new COMPortSettings();
						else
							ps = new USBPortSettings();
						ps.Update(vp);
					}
				}
				catch (Exception)
				{
				}
				return ps;
			}
		}

		/// <summary>
		/// Persistence container for COMPortSettings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "COMPort")]
		public class COMPortSettings : PortSettings
		{
			/// <summary>	The parity. </summary>
			[XmlElement (ElementName = "Parity")]
			private Parity m_Parity;

			/// <summary>	The baudrate. </summary>
			[XmlElement (ElementName = "Baudrate")]
			private int m_nBaudrate;

			/// <summary>	The databits. </summary>
			[XmlElement (ElementName = "Databits")]
			private int m_nDatabits;

			/// <summary>	The stopbits. </summary>
			[XmlElement (ElementName = "Stopbits")]
			private StopBits m_Stopbits;

			/// <summary>	The handshake. </summary>
			[XmlElement (ElementName = "Handshake")]
			private Handshake m_Handshake;

			/// <summary>	The bluetooth address. </summary>
			[XmlElement (ElementName = "BluetoothAddress")]
			private long m_lBluetoothAddress;


			/// <summary>
			/// Parity bit for the com-port
			/// </summary>
			public Parity Parity
			{
				get { return m_Parity; }
				set { m_Parity = value; }
			}

			/// <summary>
			/// The Baud-rate of the com-port
			/// </summary>
			public int Baudrate
			{
				get { return m_nBaudrate; }
				set { m_nBaudrate = value; }
			}

			/// <summary>
			/// Databits for the com-port
			/// </summary>
			public int Databits
			{
				get { return m_nDatabits; }
				set { m_nDatabits = value; }
			}

			/// <summary>
			/// Stopbits for the com-port
			/// </summary>
			public StopBits Stopbits
			{
				get { return m_Stopbits; }
				set { m_Stopbits = value; }
			}

			/// <summary>
			/// Handshake for the com-port
			/// </summary>
			public Handshake Handshake
			{
				get { return m_Handshake; }
				set { m_Handshake = value; }
			}

			/// <summary>
			/// Bluetooth address of the device
			/// </summary>
			public long BluetoothAddress
			{
				get { return m_lBluetoothAddress; }
				set { m_lBluetoothAddress = value; }
			}


			/// <summary>
			/// Updates this instance with values from the virtual port
			/// </summary>
			/// <param name="virtualPort"> The virtual port </param>
			/// <remarks>
			///     Overrides base implementation
			/// </remarks>
			public override bool Update(IVirtualPort virtualPort)
			{
				bool bReturn = true;
				try
				{
					// If the base update fails, the serial and Bluetooth fields keep their
					// previous values.
					if (!base.Update(virtualPort))
						return false;

					ISerialPort sp = virtualPort as ISerialPort;
					if (sp != null)
					{
						m_Parity = sp.Parity;
						m_nBaudrate = sp.BaudRate;
						m_nDatabits = sp.DataBits;
						m_Stopbits = sp.StopBits;
						m_Handshake = sp.Handshake;
					}

					// A port can be both serial and Bluetooth, so both checks run one after the
					// other. For a port without Bluetooth the stored address keeps its previous
					// value.
					IBluetoothPort bt = virtualPort as IBluetoothPort;
					if (bt != null)
					{
						m_lBluetoothAddress = bt.Address;
					}
				}
				catch (Exception)
				{
					bReturn = false;
				}
				return bReturn;
			}
		}

		/// <summary>
		/// Persistence container for USBPortSettings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "USBPort")]
		public class USBPortSettings : PortSettings
		{
		}

		/// <summary>
		/// A sound definition
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "SoundDefinition")]
		public class SoundDefinition
		{
			/// <summary>	true if active. </summary>
			[XmlElement (ElementName = "Active")]
			private bool m_bActive;

			/// <summary>	Filename of the file. </summary>
			[XmlElement (ElementName = "File")]
			private string m_strFilename;

			/// <summary>
			/// Creates a new instance of the SoundDefinition class
			/// </summary>
			public SoundDefinition() { }

			/// <summary>
			/// Creates a new instance of the SoundDefinition class
			/// </summary>
			/// <param name="strFile"> The file </param>
			/// <param name="bActive"> true if sound is active</param>
			public SoundDefinition(string strFile, bool bActive)
			{
				this.m_bActive = bActive;
				this.m_strFilename = strFile;
			}

			/// <summary>
			/// true if active
			/// </summary>
			public bool Active
			{
				get { return m_bActive; }
				set { m_bActive = value; }
			}

			/// <summary>
			/// Filename of the file
			/// </summary>
			public string File
			{
				get { return m_strFilename; }
				set { m_strFilename = value; }
			}
		}

		/// <summary>
		/// Device specific persistence container
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "GNSS")]
		public class GNSS
		{
			/// <summary>	The last used driver identifier. </summary>
			[XmlElement (ElementName = "LastUsedDriver")]
			private Guid m_LastUsedDriverID = Guid.Empty;

			/// <summary>	The drivers. </summary>
			[XmlElement (ElementName = "Drivers")]
			private List<Driver> m_lstDrivers = new List<Driver>();

			/// <summary>	The last used antenna. </summary>
			[XmlElement (ElementName = "LastUsedAntenna")]
			private GNSSAntennaCode m_eLastUsedAntenna;

			/// <summary>	The survey device driver. </summary>
			[XmlIgnore]
			private ISurveyDeviceDriver m_surveyDeviceDriver;


			/// <summary>
			/// The last used driver
			/// </summary>
			public Guid LastUsedDriverID
			{
				get { return m_LastUsedDriverID; }
				set
				{
					m_LastUsedDriverID = value;
					// Changing the ID drops the cached driver and resets the engine device, so the
					// next GetSurveyDeviceDriver call resolves the driver again. This also happens
					// when the same ID is assigned again.
					m_surveyDeviceDriver = null;
					GNSSMeasurementEngine.ResetDevice();
				}
			}

			/// <summary>
			/// Last antenna used by the GNSS device
			/// </summary>
			public GNSSAntennaCode LastUsedAntenna
			{
				get { return m_eLastUsedAntenna; }
				set
				{
					if (m_eLastUsedAntenna != value)
					{
						m_eLastUsedAntenna = value;
						IGNSSAntenna antenna = null;
						// An Unknown code, or a code for which the antenna cannot be built, sets
						// the rover antenna on the current device to null.
						if (m_eLastUsedAntenna != GNSSAntennaCode.Unknown)
						{
							try
							{
								antenna = new GNSSAntenna(m_eLastUsedAntenna);
							}
							catch (Exception ex)
							{
								GNSSSettings.log.DebugFormat("Exception in SetLastUsedAntenna: Msg: {0}", ex.Message);
							}
						}
						IGNSSDevice device = GNSSMeasurementEngine.Device;
						if (device != null)
						{
							GNSSMeasurementEngine.Device.RoverAntenna = antenna;
						}
					}
				}
			}

			/// <summary>	Updates the port described by vp. </summary>
			/// <param name="vp">	The vp. </param>
			public void UpdatePort(IVirtualPort vp)
			{
				Driver drv = GetLastUsedDriver();
				if (drv != null)
				{
					PortSettings ps = drv.Port;
					if (vp is ISerialPort)
					{
						// Port settings are replaced only when their type does not match the port
						// kind, so a COM port keeps its stored values until Update overwrites
						// them.
						if (ps == null || ps.GetType() != typeof(COMPortSettings))
						{
							drv.Port = new COMPortSettings();
						}
					}
					else
					{
						// Every port that is not a serial port, including null, is stored as USB
						// port settings.
						if (ps == null || ps.GetType() != typeof(USBPortSettings))
						{
							drv.Port = new USBPortSettings();
						}
					}
					drv.Port.Update(vp);
				}
			}

			/// <summary>
			/// Gets the survey device driver last used
			/// </summary>
			/// <returns>The ISurveyDeviceDriver that was last used by the GNSS device.
			/// If no GNSS device was used before a null is returned.</returns>
			public ISurveyDeviceDriver GetSurveyDeviceDriver()
			{
				try
				{
					// The driver is resolved lazily from the factory only once per ID. A null
					// result is not cached, so the lookup is tried again on the next call.
					if (m_surveyDeviceDriver == null && m_LastUsedDriverID != Guid.Empty)
					{
						m_surveyDeviceDriver = GNSSMeasurementEngine.SurveyDeviceDriverFactory.GetDriverByID(m_LastUsedDriverID);
						if (m_surveyDeviceDriver != null)
						{
							Driver drv = GetLastUsedDriver();
							ISurveyDevice device = m_surveyDeviceDriver.Device;
							if (drv != null && device != null)
							{
								PortSettings ps = drv.Port;
								// The device port is rebuilt from the persisted port settings so
								// the driver reopens the same port it last used. Any failure while
								// resolving or building it leaves the cached driver null.
								if (ps is USBPortSettings)
								{
									device.Port = new USBPort(ps.Name);
								}
								else if (ps is COMPortSettings)
								{
									COMPortSettings cps = (COMPortSettings)ps;
									ComPort cp = new ComPort(ps.Name, cps.Baudrate, cps.Parity, cps.Databits, cps.Stopbits);
									cp.Address = cps.BluetoothAddress;
									device.Port = cp;
								}
							}
						}
					}
				}
				catch (Exception)
				{
					m_surveyDeviceDriver = null;
				}
				return m_surveyDeviceDriver;
			}

			/// <summary>
			/// Sets the survey device driver.
			/// </summary>
			/// <param name="surveyDeviceDriver"> The survey device driver. </param>
			public void SetSurveyDeviceDriver(ISurveyDeviceDriver surveyDeviceDriver)
			{
				m_surveyDeviceDriver = surveyDeviceDriver;
				// A null driver clears the last used ID, so the ID and the cached driver always
				// change together here. Unlike the LastUsedDriverID setter, this does not reset
				// the engine device.
				m_LastUsedDriverID = m_surveyDeviceDriver == null ? Guid.Empty : m_surveyDeviceDriver.ID;
				if (m_LastUsedDriverID != Guid.Empty)
				{
					Driver drv = GetLastUsedDriver();
					if (drv != null)
					{
						IVirtualPort vp = null;
						PortSettings ps = drv.Port;
						// When the stored driver entry has port settings of neither type, vp stays
						// null and the device port is cleared.
						if (ps is USBPortSettings)
						{
							vp = new USBPort(ps.Name);
						}
						else if (ps is COMPortSettings)
						{
							COMPortSettings cps = (COMPortSettings)ps;
							ComPort cp = new ComPort(ps.Name, cps.Baudrate, cps.Parity, cps.Databits, cps.Stopbits);
							cp.Address = cps.BluetoothAddress;
							vp = cp;
						}
						if (surveyDeviceDriver.Device != null)
							surveyDeviceDriver.Device.Port = vp;
					}
					else
					{
						// A driver not yet in the list is added and filled from the live driver,
						// which takes its port settings from the device's current port.
						drv = new Driver();
						m_lstDrivers.Add(drv);
						drv.Update(this.m_surveyDeviceDriver);
					}
				}
			}

			/// <summary>
			/// Gets the last used driver
			/// </summary>
			/// <returns>The driver settings</returns>
			private Driver GetLastUsedDriver()
			{
				Driver drv = null;
				// This is a linear search that stops at the first entry whose ID matches. It
				// returns null when no entry matches, including when the ID is Guid.Empty and no
				// entry has that ID.
				for (int i = 0; i < m_lstDrivers.Count && drv == null; i++)
				{
					drv = m_lstDrivers[i];
					if (m_LastUsedDriverID != drv.ID) // check if it's the right driver
						drv = null;
				}
				return drv;
			}
		}

		/// <summary>
		/// Device driver specific persistence container
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "Driver")]
		public class Driver
		{
			/// <summary>	The identifier. </summary>
			[XmlElement (ElementName = "ID")]
			private Guid m_ID;

			/// <summary>	The driver name. </summary>
			[XmlElement (ElementName = "Name")]
			private string m_strName;

			/// <summary>	The port settings. </summary>
			[XmlElement (ElementName = "Port")]
			private PortSettings m_PortSettings;


			/// <summary>
			/// Driver ID
			/// </summary>
			public Guid ID
			{
				get { return m_ID; }
				set { m_ID = value; }
			}

			/// <summary>
			/// Driver Name
			/// </summary>
			public string Name
			{
				get { return m_strName; }
				set { m_strName = value; }
			}

			/// <summary>
			/// PortSettings of the driver
			/// </summary>
			public PortSettings Port
			{
				get { return m_PortSettings; }
				set { m_PortSettings = value; }
			}


			/// <summary>
			/// Updates the driver instance with information from the 
			/// provided driver instance
			/// </summary>
			/// <param name="drv"> Instance of the ISurveyDeviceDriver to be used for update </param>
			/// <returns>false</returns>
			public bool Update(ISurveyDeviceDriver drv)
			{
				// This method only ever returns false, so callers cannot use the result to tell
				// success from failure.
				bool bReturn = false;
				try
				{
					if (drv != null)
					{
						this.m_ID = drv.ID;
						this.m_strName = drv.Name;
						ISurveyDevice sd = drv.Device;
						// Without a device the port settings are cleared to null.
						this.m_PortSettings = sd == null ? null : PortSettings.CreatePortSettings(sd.Port);
					}
				}
				catch (Exception)
				{
					bReturn = false;
				}
				return bReturn;
			}
		}

		/// <summary>
		/// The device specific settings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "Devices")]
		public class DeviceSettings
		{
			/// <summary>	The device GNSS settings. </summary>
			[XmlElement (ElementName = "GNSS")]
			private GNSS m_GNSSDeviceSettings = new GNSS();


			/// <summary>
			/// Device specific persistence container for GPS
			/// </summary>
			public GNSS GNSSSettings
			{
				get { return this.m_GNSSDeviceSettings; }
				set { this.m_GNSSDeviceSettings = value; }
			}
		}

		/// <summary>
		/// Common GNSS settings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "General")]
		public class GeneralSettings
		{
			/// <summary>	true to log raw data. </summary>
			[XmlElement (ElementName = "LogRawData")]
			private bool m_bLogRawData = true;

			/// <summary>	true to permit raw data logging. </summary>
			[XmlIgnore]
			private bool m_bPermitRawDataLogging = true;

			/// <summary>	The sky view obstruction. </summary>
			[XmlElement (ElementName = "SkyViewObstruction")]
			private SkyViewObstruction m_SkyViewObstruction = SkyViewObstruction.Medium;

			/// <summary>	The logging rate static. </summary>
			[XmlElement (ElementName = "LoggingRateStatic")]
			private double m_dLoggingRateStatic = 1.0;

			/// <summary>	The logging rate kinematic. </summary>
			[XmlElement (ElementName = "LoggingRateKinematic")]
			private double m_dLoggingRateKinematic = 5.0;

			/// <summary>	The cut off angle. </summary>
			[XmlElement (ElementName = "CutOffAngle")]
			private double m_dCutOffAngle = 10.0;

			/// <summary>	The quality gates. </summary>
			[XmlElement (ElementName = "QualityGates")]
			private Quality m_QualityGates = new Quality();

			/// <summary>	The sound definitions. </summary>
			[XmlElement (ElementName = "Warnings")]
			private Warnings m_SoundDefinitions = new Warnings();

			/// <summary>
			/// Will be fired when this instance's configuration has been changed
			/// </summary>
			public event OnSettingsChangedEventHandler OnSettingsChanged;
			public delegate void OnSettingsChangedEventHandler();


			/// <summary>
			/// Will be fired when this instance is about to activate raw data logging
			/// </summary>
			public event OnActivateRawDataLoggingEventHandler OnActivateRawDataLogging;
			public delegate void OnActivateRawDataLoggingEventHandler();


			/// <summary>
			/// Will be fired when this instance is about to deactivate raw data logging
			/// </summary>
			public event OnDeactivateRawDataLoggingEventHandler OnDeactivateRawDataLogging;
			public delegate void OnDeactivateRawDataLoggingEventHandler();


			/// <summary>
			/// true to log raw data
			/// </summary>
			public Boolean LogRawData
			{
				get { return m_bLogRawData; }
				set
				{
					// The device check comes before the equality check, so assigning even the
					// current value throws when the device does not support raw data logging.
					// Deserialization sets the field directly and so bypasses this check.
					if (!(GNSSMeasurementEngine.Device is IGNSSDataLoggingSystem))
					{
						throw new Exception("The selected device does not support raw data logging");
					}
					Boolean newValue = value;
					if (m_bLogRawData != newValue)
					{
						// The field is updated before the event handlers run. Exceptions from the
						// handlers are swallowed, so a failing activation still leaves the flag
						// changed.
						m_bLogRawData = newValue;
						try
						{
							if (m_bLogRawData)
							{
								if (OnActivateRawDataLogging != null)
								{
									OnActivateRawDataLogging();
								}
							}
							else
							{
								if (OnDeactivateRawDataLogging != null)
								{
									OnDeactivateRawDataLogging();
								}
							}
						}
						catch { }
					}
				}
			}

			/// <summary>
			/// true to permit raw data logging
			/// </summary>
			public Boolean PermitRawDataLogging
			{
				get { return m_bPermitRawDataLogging; }
				set { m_bPermitRawDataLogging = value; }
			}

			/// <summary>
			/// Obstruction of the sky view
			/// </summary>
			public SkyViewObstruction Obstruction
			{
				get { return m_SkyViewObstruction; }
				set { m_SkyViewObstruction = value; }
			}

			/// <summary>
			/// Logging Rate for Static
			/// </summary>
			public double LoggingRateStatic
			{
				get { return m_dLoggingRateStatic; }
				set { m_dLoggingRateStatic = value; }
			}

			/// <summary>
			/// Logging Rate for Kinematics
			/// </summary>
			public double LoggingRateKinematic
			{
				get { return m_dLoggingRateKinematic; }
				set { m_dLoggingRateKinematic = value; }
			}

			/// <summary>
			/// Cut off angle for the device
			/// </summary>
			public double CutOffAngle
			{
				get { return m_dCutOffAngle; }
				set { m_dCutOffAngle = value; }
			}

			/// <summary>
			/// Quality gates for GPS
			/// </summary>
			public Quality QualityGates
			{
				get { return m_QualityGates; }
				set { m_QualityGates = value; }
			}

			/// <summary>
			/// Sounds and Warnings
			/// </summary>
			public Warnings SoundDefinitions
			{
				get { return m_SoundDefinitions; }
				set { m_SoundDefinitions = value; }
			}


			/// <summary>
			/// Fires the OnSettingsChanged event
			/// </summary>
			public void Fire_OnSettingsChanged()
			{
				if (OnSettingsChanged != null)
				{
					OnSettingsChanged();
				}
			}

			/// <summary>
			/// Configurator for accuracy gates
			/// </summary>
			[Serializable]
			[XmlType (TypeName = "Quality")]
			public class Quality
			{
				/// <summary>	The gnss quality gates. </summary>
				[XmlElement (ElementName = "GNSS")]
				private GNSSQuality m_GNSSQualityGates = new GNSSQuality();

				public Quality()
				{ }

				/// <summary>
				/// GNSS quality gates
				/// </summary>
				public GNSSQuality GNSS
				{
					get { return m_GNSSQualityGates; }
					set { m_GNSSQualityGates = value; }
				}

				/// <summary>
				/// Quality gate definition for GNSS
				/// </summary>
				[Serializable]
				[XmlType (TypeName = "GNSS")]
				public class GNSSQuality
				{
					/// <summary>	The solution type. </summary>
					[XmlElement (ElementName = "SolutionType")]
					private GNSSSolutionType m_eSolutionType;
					/// <summary>	The pdop. </summary>
					[XmlElement (ElementName = "PDOP")]
					private double m_dPDOP = double.NaN;
					/// <summary>	The hdop. </summary>
					[XmlElement (ElementName = "HDOP")]
					private double m_dHDOP = double.NaN;
					/// <summary>	The position accuracy. </summary>
					[XmlElement (ElementName = "PosAccuracy")]
					private double m_dPosAccuracy = double.NaN;
					/// <summary>	The height accuracy. </summary>
					[XmlElement (ElementName = "HeightAccuracy")]
					private double m_dHeightAccuracy = double.NaN;

					public GNSSQuality()
					{ }

					/// <summary>
					/// Allowable PDOP
					/// </summary>
					public double PDOP
					{
						get { return m_dPDOP; }
						set { m_dPDOP = value; }
					}

					/// <summary>
					/// Allowable HDOP
					/// </summary>
					public double HDOP
					{
						get { return m_dHDOP; }
						set { m_dHDOP = value; }
					}

					/// <summary>
					/// Allowable horizontal accuracy
					/// </summary>
					public double PosAccuracy
					{
						get { return m_dPosAccuracy; }
						set { m_dPosAccuracy = value; }
					}

					/// <summary>
					/// Allowable height accuracy
					/// </summary>
					public double HeightAccuracy
					{
						get { return m_dHeightAccuracy; }
						set { m_dHeightAccuracy = value; }
					}

					/// <summary>
					/// Solution type to provide
					/// </summary>
					public GNSSSolutionType SolutionType
					{
						get { return m_eSolutionType; }
						set { m_eSolutionType = value; }
					}
				}
			}

			/// <summary>
			/// Sound definitions for GNSS
			/// </summary>
			[Serializable]
			[XmlType (TypeName = "Warnings")]
			public class Warnings
			{
				/// <summary>
				/// Types for warnings
				/// </summary>
				internal enum Types
				{
					/// <summary>	An enum constant representing the no position option. </summary>
					NoPosition = 0,
					/// <summary>	An enum constant representing the solution changed option. </summary>
					SolutionChanged,
					/// <summary>	An enum constant representing the DGPS solution lost option. </summary>
					DGPSSolutionLost,
					/// <summary>	An enum constant representing the last warning option. </summary>
					LastWarning
				}

				/// <summary>	The gnss sound definitions. </summary>
				[XmlElement (ElementName = "GNSS")]
				private System.Collections.Generic.Dictionary<Types, SoundDefinition> m_dicGNSSSoundDefinitions =
					new System.Collections.Generic.Dictionary<Types, SoundDefinition>();

				public Warnings(){}

				/// <summary>
				/// GPS sound definitions
				/// </summary>
				public Dictionary<Types, SoundDefinition> GNSSSoundDefinitions
				{
					get { return m_dicGNSSSoundDefinitions; }
					set { m_dicGNSSSoundDefinitions = value; }
				}
			}
		}

		/// <summary>
		/// GNSS Realtime Profile Settings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "Realtime")]
		public class RealtimeSettings
		{
			/// <summary>	The profile order. </summary>
			[XmlElement (ElementName = "ProfileOrder")]
			private List<Guid> m_lstIDs = new List<Guid>();

			/// <summary>	The last used apn. </summary>
			[XmlElement (ElementName = "APN")]
			private String m_strApn;

			/// <summary>	true to automatic connect. </summary>
			[XmlElement (ElementName = "AutoConnect")]
			private Boolean m_bAutoConnect;


			/// <summary>
			/// Stores the profile order for groupbox configuration.
			/// </summary>
			public Guid[] ProfileIDs
			{
				get { return m_lstIDs.ToArray(); }
			}

			/// <summary>	Gets or sets the last used apn. </summary>
			/// <value>	The last used apn. </value>
			public string LastUsedAPN
			{
				get
				{
					return m_strApn;
				}
				set
				{
					m_strApn = value;
				}
			}

			/// <summary>	Gets or sets a value indicating whether this ALRINOR.Zeno.GNSS.GNSSSettings.RealtimeSettings automatic connect. </summary>
			/// <value>	true if automatic connect, false if not. </value>
			public Boolean AutoConnect
			{
				get
				{
					return m_bAutoConnect;
				}
				set
				{
					m_bAutoConnect = value;
				}
			}

			/// <summary>	Refresh profile list. </summary>
			/// <param name="ProfileManager">	Manager for profile. </param>
			public void RefreshProfileList(RealtimeProfileManager ProfileManager)
			{
				// The list is always cleared first, so a null manager leaves an empty profile
				// order.
				m_lstIDs.Clear();
				if (ProfileManager != null)
				{
					for (int i = 0; i < ProfileManager.Count; i++)
					{
						m_lstIDs.Add(ProfileManager[i].ID);
					}
				}
			}
		}

		/// <summary>
		/// NMEA Settings
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "NMEA")]
		public class NMEASettings
		{
			/// <summary>	The gga interval. </summary>
			[XmlElement (ElementName = "GGAInterval")]
			private double m_dGGAInterval = 1.0;

			/// <summary>	The gll interval. </summary>
			[XmlElement (ElementName = "GLLInterval")]
			private double m_dGLLInterval = double.NaN;

			/// <summary>	The gsa interval. </summary>
			[XmlElement (ElementName = "GSAInterval")]
			private double m_dGSAInterval = 2.0;

			/// <summary>	The gsv interval. </summary>
			[XmlElement (ElementName = "GSVInterval")]
			private double m_dGSVInterval = 5.0;

			/// <summary>	The rmc interval. </summary>
			[XmlElement (ElementName = "RMCInterval")]
			private double m_dRMCInterval = 1.0;

			/// <summary>	The ggq interval. </summary>
			[XmlElement (ElementName = "GGQInterval")]
			private double m_dGGQInterval = double.NaN;

			/// <summary>	The gst interval. </summary>
			[XmlElement (ElementName = "GSTInterval")]
			private double m_dGSTInterval = double.NaN;

			/// <summary>	The vtg interval. </summary>
			[XmlElement (ElementName = "VTGInterval")]
			private double m_dVTGInterval = double.NaN;


			/// <summary>	Gets or sets the interval of the gga. </summary>
			/// <value>	The ggainterval. </value>
			public double GGAInterval
			{
				get { return m_dGGAInterval; }
				set { m_dGGAInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the gll. </summary>
			/// <value>	The gllinterval. </value>
			public double GLLInterval
			{
				get { return m_dGLLInterval; }
				set { m_dGLLInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the gsa. </summary>
			/// <value>	The gsainterval. </value>
			public double GSAInterval
			{
				get { return m_dGSAInterval; }
				set { m_dGSAInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the gsv. </summary>
			/// <value>	The gsvinterval. </value>
			public double GSVInterval
			{
				get { return m_dGSVInterval; }
				set { m_dGSVInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the rmc. </summary>
			/// <value>	The rmcinterval. </value>
			public double RMCInterval
			{
				get { return m_dRMCInterval; }
				set { m_dRMCInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the ggq. </summary>
			/// <value>	The ggqinterval. </value>
			public double GGQInterval
			{
				get { return m_dGGQInterval; }
				set { m_dGGQInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the gst. </summary>
			/// <value>	The gstinterval. </value>
			public double GSTInterval
			{
				get { return m_dGSTInterval; }
				set { m_dGSTInterval = value; }
			}

			/// <summary>	Gets or sets the interval of the vtg. </summary>
			/// <value>	The vtginterval. </value>
			public double VTGInterval
			{
				get { return m_dVTGInterval; }
				set { m_dVTGInterval = value; }
			}
		}

		/// <summary>
		/// Common coordinate system settings for GNSS.
		/// </summary>
		[Serializable]
		[XmlType (TypeName = "CoordinateSystem")]
		public class CoordinateSystemSettings
		{
			/// <summary>	The geoid model. </summary>
			[XmlElement (ElementName = "GeoidModel")]
			private String m_strGeoidModel;

			/// <summary>	true to permit changing. </summary>
			[XmlIgnore]
			private bool m_bPermitChanging = true;

			/// <summary>	true if the geoid model is used by ArcPad. </summary>
			[XmlIgnore]
			private bool m_bGeoidModelUsedByArcPad;


			/// <summary>	Gets or sets the name of the geoid model. </summary>
			/// <value>	The geoid model. </value>
			public string GeoidModel
			{
				get
				{
					// A stored value of two double-quote characters stands for an empty model name
					// and is handed back as an empty string, so callers never see the marker; null
					// passes through unchanged as null.
					return (m_strGeoidModel != null && m_strGeoidModel == "\"\"") ? "" : m_strGeoidModel;
				}
				set
				{
					String strValue = value;
					// An empty name is stored as two double-quote characters so that an explicitly
					// empty model survives the XML round trip as a value and is not confused with
					// null; null is stored as null.
					if (strValue != null && strValue.Length == 0)
					{
						strValue = "\"\"";
					}
					m_strGeoidModel = strValue;
				}
			}

			/// <summary>	Gets or sets a value indicating whether this 
			/// 			ALRINOR.Zeno.GNSS.GNSSSettings.CoordinateSystemSettings permit changing. </summary>
			/// <value>	true if permit changing, false if not. </value>
			public bool PermitChanging
			{
				get
				{
					return m_bPermitChanging;
				}
				set
				{
					m_bPermitChanging = value;
				}
			}

			/// <summary>	Gets or sets a value indicating whether this 
			/// 			ALRINOR.Zeno.GNSS.GNSSSettings.CoordinateSystemSettings geoid model used by arc pad. </summary>
			/// <value>	true if geoid model used by arc pad, false if not. </value>
			public bool GeoidModelUsedByArcPad
			{
				get
				{
					return m_bGeoidModelUsedByArcPad;
				}
				set
				{
					m_bGeoidModelUsedByArcPad = value;
				}
			}
		}

		#endregion

		#region Constructor

		/// <summary>
		/// creates a new instance of the GNSSSettings class
		/// </summary>
		public GNSSSettings() { }

		/// <summary>
		/// creates a new instance of the GNSSSettings class
		/// </summary>
		/// <param name="strPath">Path of the settings store location</param>
		public GNSSSettings(String strPath)
		{
			Path = strPath;
		}

		#endregion

		#region public properties

		/// <summary>
		/// Path to the file containing the settings
		/// </summary>
		public string Path
		{
			get { return m_strPath; }
			set { m_strPath = value; }
		}

		/// <summary>
		/// filename of the file containing the settings
		/// </summary>
		public string Filename
		{
			get { return c_strFile; }
		}

		/// <summary>
		/// General GNSS settings
		/// </summary>
		public GeneralSettings General
		{
			get { return m_GeneralSettings; }
		}

		/// <summary>
		/// Device specific settings
		/// </summary>
		public DeviceSettings Devices
		{
			get { return m_DeviceSettings; }
		}

		/// <summary>
		/// Realtime Settings
		/// </summary>
		public RealtimeSettings Realtime
		{
			get { return m_RealtimeSettings; }
		}

		/// <summary>
		/// NMEA Settings
		/// </summary>
		public NMEASettings NMEA
		{
			get { return m_NMEASettings; }
		}

		/// <summary>
		/// Coordinate system settings
		/// </summary>
		public CoordinateSystemSettings CoordinateSystem
		{
			get { return m_CoordinateSystemSettings; }
		}

		#endregion

		#region public functions

		/// <summary>
		/// Loads the settings from the configured file
		/// </summary>
		/// <throws>Serialization exception</throws>
		public void Load()
		{
			// The path is joined with a backslash, so Path is expected without a trailing
			// separator. When no file exists the defaults from the field initializers stay in
			// effect.
			string strFilename = m_strPath + "\\" + c_strFile;
			if (File.Exists(strFilename))
			{
				using (FileStream reader = File.Open(strFilename, FileMode.Open, FileAccess.Read))
				{
					using (XmlFormatter formatter = new XmlFormatter(XmlFormatter.CreateReader(reader)))
					{
						// These types are passed to the formatter for the general, realtime, NMEA
						// and coordinate system sections; a new nested settings type has to be
						// added here or it cannot be read back.
						Type[] arrSectionTypes = new Type[] 
							{
								typeof(SoundDefinition),
								typeof(GeneralSettings),
								typeof(GeneralSettings.Warnings),
								typeof(GeneralSettings.Quality),
								typeof(GeneralSettings.Quality.GNSSQuality),
								typeof(RealtimeSettings),
								typeof(NMEASettings),
								typeof(CoordinateSystemSettings),
								typeof(List<Guid>),
								typeof(Dictionary<GeneralSettings.Warnings.Types, SoundDefinition>),
								typeof(KeyValuePair<GeneralSettings.Warnings.Types, SoundDefinition>)
							};
						Type[] arrDeviceSectionTypes = new Type[] 
							{
								typeof(PortSettings), 
								typeof(COMPortSettings), 
								typeof(USBPortSettings), 
								typeof(GeneralSettings),
								typeof(DeviceSettings),
								typeof(GNSS),
								typeof(Driver),
								typeof(List<Driver>)
							};

						// Each section is read by its element name in the same order Save writes
						// them. A section that comes back null keeps the default instance created
						// in the field initializer, so a partial file leaves the missing sections
						// at their defaults.
						GeneralSettings gsAll = (GeneralSettings)formatter.Deserialize("GeneralSettings", arrSectionTypes);
						if (gsAll != null)
						{
							m_GeneralSettings = gsAll;
						}
						// Device settings use their own type list because the port types are
						// polymorphic; COMPortSettings and USBPortSettings must be known here for
						// a Port element to be read back as the right subclass.
						DeviceSettings ds = (DeviceSettings)formatter.Deserialize("DeviceSettings", arrDeviceSectionTypes);
						if (ds != null)
						{
							m_DeviceSettings = ds;
						}
						RealtimeSettings rs = (RealtimeSettings)formatter.Deserialize("RealtimeSettings", arrSectionTypes);
						if (rs != null)
						{
							m_RealtimeSettings = rs;
						}
						NMEASettings ns = (NMEASettings)formatter.Deserialize("NMEASettings", arrSectionTypes);
						if (ns != null)
						{
							m_NMEASettings = ns;
						}
						CoordinateSystemSettings cs = (CoordinateSystemSettings)formatter.Deserialize("CoordinateSystemSettings", arrSectionTypes);
						if (cs != null)
						{
							m_CoordinateSystemSettings = cs;
						}
					}
				}
			}
		}

		/// <summary>
		/// Saves the settings to the configured file
		/// </summary>
		/// <throws>Serialization exception</throws>
		public void Save()
		{
			string strFilename = m_strPath + "\\" + c_strFile;
			// FileMode.Create truncates any existing file before anything is written, so a
			// serialization failure after this point leaves a partial or empty settings file.
			using (FileStream writer = File.Open(strFilename, FileMode.Create, FileAccess.Write))
			{
				// The profile order is refreshed from the engine's profile manager before writing,
				// so the saved order always reflects the current profiles and not what was loaded.
				m_RealtimeSettings.RefreshProfileList(GNSSMeasurementEngine.ProfileManager);
				using (XmlFormatter formatter = new XmlFormatter(XmlFormatter.CreateWriter(writer)))
				{
					XmlWriter xmlWriter = formatter.Writer;
					// A single Root element wraps the five sections, because an XML document
					// allows only one top-level element.
					xmlWriter.WriteStartElement("Root");
					formatter.Serialize("GeneralSettings", m_GeneralSettings);
					formatter.Serialize("DeviceSettings", m_DeviceSettings);
					formatter.Serialize("RealtimeSettings", m_RealtimeSettings);
					formatter.Serialize("NMEASettings", m_NMEASettings);
					formatter.Serialize("CoordinateSystemSettings", m_CoordinateSystemSettings);
					xmlWriter.WriteEndElement();
					// Flush runs before the formatter and stream are disposed, so the buffered XML
					// reaches the file.
					xmlWriter.Flush();
				}
			}
		}

		/// <summary>
		/// Connects the settings with the engine parameters
		/// </summary>
		/// <param name="nID">The id specifying the setting</param>
		/// <param name="objData">The new setting value</param>
		public void Set(int nID, object objData)
		{
			switch (nID)
			{
				case (int)SettingType.Kind:
					GNSSMeasurementEngine.ApplicationType = (ProductType)objData;
					break;

				case (int)SettingType.LogRawData:
					Boolean bActive = Convert.ToBoolean(objData);
					// The LogRawData setter throws when the current device does not support raw
					// data logging; in that case nothing is stopped and nothing is saved.
					General.LogRawData = bActive;
					if (!bActive)
					{
						// Turning the flag off does not end a logging session by itself, so a
						// running logger is stopped explicitly here.
						if (GNSSMeasurementEngine.DataLogger.IsLogging())
						{
							GNSSMeasurementEngine.DataLogger.StopLogging();
						}
					}
					Save();
					break;

				case (int)SettingType.PermitRawDataLogging:
					General.PermitRawDataLogging = Convert.ToBoolean(objData);
					break;

				case (int)SettingType.GeoidModel:
					// A null value is treated the same as an empty model name.
					String strModelName = objData == null ? "" : (String)objData;
					ICoordinateSystemSupport csNC = GNSSMeasurementEngine.Device as ICoordinateSystemSupport;
					if (csNC == null)
					{
						throw new System.NotSupportedException();
					}
					// The model is applied on the device first. If that throws, the stored model
					// is not changed and nothing is saved.
					AppUtilities.SetGeoidModelOnDevice(csNC, strModelName);
					CoordinateSystem.GeoidModel = strModelName;
					Save();
					break;

				case (int)SettingType.GeoidModelUsedByArcPad:
					ICoordinateSystemSupport csDrv = GNSSMeasurementEngine.Device as ICoordinateSystemSupport;
					if (csDrv != null && csDrv.SpatialReference != null)
					{
						ICoordinateSystem coordinateSystem = csDrv.SpatialReference.CoordinateSystem;
						IDatum datum = coordinateSystem.Datum;
						if (datum != null && datum.Geoid != null)
						{
							// Clearing the geoid model on the datum and assigning the spatial
							// reference back to itself makes the device pick up the change; this
							// only happens when the device supports coordinate systems and has a
							// datum with a geoid.
							datum.Geoid.GeoidModel = null;
							csDrv.SpatialReference = csDrv.SpatialReference; // force update of csDrv
						}
					}
					String strGeoidModelName = objData == null ? "" : (String)objData;
					CoordinateSystem.GeoidModel = strGeoidModelName;
					// GeoidModelUsedByArcPad is set only when a non-empty name is given. Unlike
					// the GeoidModel case this is not saved to file, and GeoidModelUsedByArcPad
					// itself is never written to XML.
					CoordinateSystem.GeoidModelUsedByArcPad = !String.IsNullOrEmpty(strGeoidModelName);
					break;

				case (int)SettingType.PermitChanging:
					bool bChanging = Convert.ToBoolean(objData);
					this.CoordinateSystem.PermitChanging = bChanging;
					// Permitting changes clears the used-by-ArcPad flag, and forbidding them sets
					// it. Neither flag is persisted.
					this.CoordinateSystem.GeoidModelUsedByArcPad = bChanging ? false : true;
					break;

				case (int)SettingType.CutOffAngle:
					double dAngle;
					// Any conversion failure is reported as an invalid cut-off angle. The value is
					// not range-checked here.
					try { dAngle = Convert.ToDouble(objData); }
					catch { throw new Exception("invalid cut-off angle"); }
					IGNSSDeviceConfiguration dev = GNSSMeasurementEngine.Device as IGNSSDeviceConfiguration;
					if (dev == null)
					{
						throw new System.NotSupportedException();
					}
					// The angle is applied to the device before it is stored, so a device that
					// rejects it leaves the stored angle unchanged.
					dev.CutOffAngle = dAngle;
					GNSSMeasurementEngine.Settings.General.CutOffAngle = dAngle;
					Save();
					break;

				case (int)SettingType.AutoConnect:

					bool bConnect;
					try { bConnect = Convert.ToBoolean(objData); }
					catch { throw new Exception("invalid auto connect property"); }
					GNSSMeasurementEngine.Settings.Realtime.AutoConnect = bConnect;
					Save();
					break;

				default:
					// An ID not handled here throws instead of being ignored. Get also handles
					// DeviceGUID, which this method does not accept.
					throw new Exception("Setting not supported");
			}
		}

		/// <summary>
		/// Connects the settings with the engine parameters
		/// </summary>
		/// <param name="nID">The id specifying the setting</param>
		/// <param name="objData">The setting value</param>
		public void Get(int nID, out object objData)
		{
			objData = null;
			GNSSSettings settings = GNSSMeasurementEngine.Settings;
			switch (nID)
			{
				case (int)SettingType.Kind:
					objData = GNSSMeasurementEngine.ApplicationType;
					break;

				case (int)SettingType.DeviceGUID:
					// The driver ID is returned in braced, upper-case form. Guid.Empty is returned
					// in that same form when no driver has been chosen.
					objData = Devices.GNSSSettings.LastUsedDriverID.ToString("B").ToUpper();
					break;

				case (int)SettingType.LogRawData:
					objData = General.LogRawData;
					break;

				case (int)SettingType.PermitRawDataLogging:
					objData = General.PermitRawDataLogging;
					break;

				case (int)SettingType.GeoidModel:
				// Both IDs return the stored geoid model name, which the GeoidModel getter turns
				// into an empty string when the empty marker is stored.
				case (int)SettingType.GeoidModelUsedByArcPad:
					objData = GNSSMeasurementEngine.Settings.CoordinateSystem.GeoidModel;
					break;

				case (int)SettingType.PermitChanging:
					objData = this.CoordinateSystem.PermitChanging;
					break;

				case (int)SettingType.CutOffAngle:
					objData = GNSSMeasurementEngine.Settings.General.CutOffAngle;
					break;

				case (int)SettingType.AutoConnect:
					objData = GNSSMeasurementEngine.Settings.Realtime.AutoConnect;
					break;

				default:
					throw new Exception("Setting not supported");
			}
		}

		#endregion

		private static ILog log =
			LogManager.GetLogger("ALRINOR.Zeno.GNSS.GNSSSettings");
	}
}
