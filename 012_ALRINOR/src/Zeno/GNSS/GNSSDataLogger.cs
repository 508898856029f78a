/*
 * Records a GNSS receiver's raw binary messages into up to two outputs chosen by the
 * CurrentLoggingFormat flags: a raw message file with a ".nov" extension and a measurement
 * database with a ".m00" extension. Setting Device attaches the connection and antenna-change
 * handlers and picks the device's data logging system. StartLogging opens the outputs, writes the
 * database's opening records and subscribes OnNewBinaryMessage. That handler then writes the raw
 * bytes, converts messages into database records and keeps an estimated position accuracy up to
 * date. Point occupation calls move the logging state between Unknown, Static and Kinematic and
 * bracket stored observations with interval records; StopLogging writes the survey end and closes
 * the outputs.
 */
using System;
using System.Runtime.CompilerServices;
using System.IO;
using ALRINOR.Zeno.GNSS.Devices;

namespace ALRINOR.Zeno.GNSS
{
	/// <summary>
	/// Class GNSSDataLogger
	/// </summary>
	internal class GNSSDataLogger : IGNSSRawDataLogging, IGNSSRawDataLoggingEvents, IGNSSJobInfo
	{
		/// <summary>
		/// Builds each handler delegate once and keeps it in a field, so Device, StartLogging and
		/// StopLogging attach and detach these same instances.
		/// </summary>
		public GNSSDataLogger()
		{
			m_evhOnNewBinaryMessage = new GNSSDataLoggingSystemEvents.OnNewBinaryMessageEventHandler(OnNewBinaryMessage);
			m_evhOnGNSSDeviceConnected = new GNSSDeviceEvents.OnConnectedEventHandler(OnGNSSDeviceConnected);
			m_evhOnGNSSDeviceDisconnected = new GNSSDeviceEvents.OnDisconnectedEventHandler(OnGNSSDeviceDisconnected);
			m_evhOnRoverAntennaChanged = new GNSSDeviceEvents.OnRoverAntennaChangedEventHandler(OnRoverAntennaChanged);
			m_evhOnPositionAccuracyChanged = new GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler(OnPositionAccuracyChanged);
		}

		/// <summary>
		/// Detaches from the device's events and closes the outputs on collection; any exception
		/// from CloseStorage is discarded here.
		/// </summary>
		~GNSSDataLogger()
		{
			if(m_GNSSDevice != null)
			{
				m_GNSSDevice.OnConnected -= m_evhOnGNSSDeviceConnected;
				m_GNSSDevice.OnDisconnected -= m_evhOnGNSSDeviceDisconnected;
				m_GNSSDevice.OnRoverAntennaChanged -= m_evhOnRoverAntennaChanged;
			}

			if(m_DataLoggingSystem != null)
			{
				try
				{
					CloseStorage();
				}
				catch {}
			}
		}

		/// <summary>
		/// Opens only the outputs whose flag is set, naming them StorageName plus an extension; a
		/// null StorageName gives just the extension as the file name. An existing database object
		/// is reused and opened only when closed, and the raw file is opened only once.
		/// </summary>
		private void OpenStorage()
		{
			try
			{
				if((this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) == GNSSLoggingFormat.AlrinorMeasurementDatabase)
				{
					if(m_DataStorage == null)
						m_DataStorage = new MdbDataStorage();
					if(!m_DataStorage.IsOpen())
						m_DataStorage.Open(m_strStorageName+".m00");
				}
				if((this.CurrentLoggingFormat & GNSSLoggingFormat.Novatel) == GNSSLoggingFormat.Novatel)
				{
					if(m_NovatelFileStream == null)
					{
						// OpenOrCreate keeps any existing bytes, and seeking to the end makes new
						// messages append instead of overwriting from offset 0.
						m_NovatelFileStream = File.Open(m_strStorageName+".nov", FileMode.OpenOrCreate, FileAccess.ReadWrite);
						m_NovatelFileStream.Seek(0, SeekOrigin.End);// append
					}
				}
			}
			catch (System.Exception ex)
			{
				// Failures are logged at debug level and rethrown, so StartLogging sees them and
				// does not subscribe or start the device.
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Writes the database's fixed opening sequence in order: header, job, system, survey
		/// start, antenna type and antenna height, then flushes. It needs the device to implement
		/// ISurveyDeviceInfo and IGNSSPositioningSystem and to have a rover antenna.
		/// </summary>
		private void SetupStorage()
		{
			try
			{
				if(m_DataStorage != null && (this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) == GNSSLoggingFormat.AlrinorMeasurementDatabase)
				{
					m_DataStorage.Store(new AlrinorMdbHeaderRecord());

					AlrinorMdbJobRecord JobRecord = new AlrinorMdbJobRecord();
					JobRecord.strName = m_strJobName;
					JobRecord.strDescription = m_strJobDescription;
					JobRecord.strCreator = m_strJobCreator;
					JobRecord.strAgency = m_strJobAgency;
					m_DataStorage.Store(JobRecord);

					AlrinorMdbSystemRecord SystemRecord = new AlrinorMdbSystemRecord();
					ISurveyDeviceInfo DeviceInfo = m_GNSSDevice as ISurveyDeviceInfo;
					string strInstrumentNumber = DeviceInfo.Name;
					// Keeps at most the first five characters of the device name, e.g. "ABCDEFG"
					// becomes "ABCDE"; null, empty or shorter names pass unchanged.
					if(!string.IsNullOrEmpty(strInstrumentNumber) && strInstrumentNumber.Length > 5)
						strInstrumentNumber = strInstrumentNumber.Substring(0, 5);
					SystemRecord.strInstrumentId = strInstrumentNumber;
					SystemRecord.unFirmwareRelease = (ushort)0;
					SystemRecord.unFirmwareVersion = (ushort)0;
					double dFirmwareVersion, dFirmwareVersionIntegralPart;
					try
					{
						// Splits a decimal version string into whole version and thousandths
						// release, e.g. "3.125" gives 3 and 125, and "2.5" gives 2 and 500. A
						// parse failure leaves both at 0.
						dFirmwareVersion = double.Parse(DeviceInfo.FirmwareVersion);
						dFirmwareVersionIntegralPart = Math.Floor(dFirmwareVersion);
						SystemRecord.unFirmwareVersion = (ushort)dFirmwareVersionIntegralPart;
						SystemRecord.unFirmwareRelease = (ushort)Math.Round((dFirmwareVersion-dFirmwareVersionIntegralPart)*1000);
					}
					catch {}
					try
					{
						SystemRecord.strEquipmentNo = DeviceInfo.SerialNumber;
						// The serial id is the number after the first three characters, e.g.
						// "ABC1234" gives 1234. If that fails, the equipment number is already set
						// and the id keeps its default.
						SystemRecord.ulSerialNrId = uint.Parse(DeviceInfo.SerialNumber.Substring(3));
					}
					catch{}
					SystemRecord.bySensorType = (byte)m_GNSSDevice.SensorType;
					m_DataStorage.Store(SystemRecord);

					AlrinorMdbSurveyRecord SurveyRecord = new AlrinorMdbSurveyRecord(SurveyRecordState.SurveyStart);
					m_DataStorage.Store(SurveyRecord);

					IGNSSPositioningSystem DevicePosition = m_GNSSDevice as IGNSSPositioningSystem;
					AlrinorMdbAntennaTypeRecord AntennaInfo = new AlrinorMdbAntennaTypeRecord();
					AntennaInfo.strAntennaName = this.m_GNSSDevice.RoverAntenna.Name;
					AntennaInfo.strIGSAntennaName = this.m_GNSSDevice.RoverAntenna.IGSName;
					AntennaInfo.byAntennaType = (byte)m_GNSSDevice.RoverAntenna.Code;
					bool bDualFrequency = (m_GNSSDevice.RoverAntenna.Type & GNSSAntennaType.L2) == GNSSAntennaType.L2;
					AntennaInfo.byAntennaContentFlag = (bDualFrequency ? (byte) 0 : (byte) 1); // if MessageContentFlag is 0 then observations are available for both L1 and L2
					m_DataStorage.Store(AntennaInfo);

					// Falls back to a height of 0 when no device is set; the value is narrowed to
					// float for the record.
					double dRoverAntennaHeight = (this.m_GNSSDevice != null ? DevicePosition.AntennaHeight : 0);
					AlrinorMdbMovingAntennaHeightRecord AntennaHeightInfo = new AlrinorMdbMovingAntennaHeightRecord((float)dRoverAntennaHeight, true);
					m_DataStorage.Store(AntennaHeightInfo);
					m_DataStorage.Flush();
				}
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Before closing, ends an open interval at the last received observation time and writes a
		/// survey-stop record. The raw file is closed and cleared only when its flag is still set.
		/// </summary>
		private void CloseStorage()
		{
			try
			{
				if((this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) == GNSSLoggingFormat.AlrinorMeasurementDatabase)
				{
					if(m_DataStorage != null && m_DataStorage.IsOpen())
					{
						if(m_bIntervalStarted)
							StoreIntervalRecord(false, m_LastReceivedObsTime);
						AlrinorMdbSurveyRecord SurveyRecord = new AlrinorMdbSurveyRecord(SurveyRecordState.SurveyStop);
						m_DataStorage.Store(SurveyRecord);
						m_DataStorage.Close();
					}
				}
				if((this.CurrentLoggingFormat & GNSSLoggingFormat.Novatel) == GNSSLoggingFormat.Novatel)
				{
					if(m_NovatelFileStream != null)
						m_NovatelFileStream.Close();
					m_NovatelFileStream = null;
				}

				// Cleared whatever the format, so the next OpenStorage creates a new database
				// object.
				m_DataStorage = null;
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Writes an interval start or end marker and records in m_bIntervalStarted whether an
		/// interval is now open. Flag bit 0x02 marks an end and 0x01 the static state: a static
		/// start gives 0x01, and a kinematic end gives 0x02. Only a start asks the storage for a
		/// new interval id. Nothing happens without a database.
		/// </summary>
		private void StoreIntervalRecord(bool bStartInterval, GNSSTime ObsTime)
		{
			try
			{
				if(m_DataStorage != null)
				{
					m_bIntervalStarted = bStartInterval;

					AlrinorMdbIntervalRecord IntervalRecord = new AlrinorMdbIntervalRecord();
					if(bStartInterval)
						m_DataStorage.CreateIntervalID();
					else
						IntervalRecord.byIntervalFlag |= 0x02;	// end
					if(m_eLoggingState == GNSSObservationLoggingState.Static)
						IntervalRecord.byIntervalFlag |= 0x01;	// static is set
					IntervalRecord.ObsStartOrEndTime = ObsTime;
					m_DataStorage.Store(IntervalRecord);
					m_DataStorage.Flush();
				}
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Only one message format is produced, while both logging formats may be combined as
		/// flags.
		/// </summary>
		private static GNSSMessageFormat[] s_arrSupportedMessageFormats = new GNSSMessageFormat[1]{
			GNSSMessageFormat.NovatelBinaryMessageFormat };
		private static GNSSLoggingFormat[] s_arrSupportedLoggingFormats = new GNSSLoggingFormat[]{
			GNSSLoggingFormat.AlrinorMeasurementDatabase, GNSSLoggingFormat.Novatel};

		// event handler implementation
		private void OnNewBinaryMessage(Stream Msg)
		{
			// Handles each incoming message in two independent stages: the raw stage appends
			// validated bytes to the ".nov" file, and the database stage converts and stores the
			// message. Best-position and DOP messages only update the accuracy state and are not
			// stored. Exceptions are logged and not rethrown, so they do not propagate back into
			// the event source.
			try
			{
				// log binary data to the Novatel binary data file
				if(m_NovatelFileStream != null && (this.CurrentLoggingFormat & GNSSLoggingFormat.Novatel) == GNSSLoggingFormat.Novatel)
				{
					byte[] arrBuf = null;
					// ToArray copies the whole memory stream whatever its position; other streams
					// are read from their current position into a buffer sized to their full
					// Length.
					if(Msg is MemoryStream)
						arrBuf = (Msg as MemoryStream).ToArray();
					else
					{
						arrBuf = new byte[Msg.Length];
						Msg.Read(arrBuf, 0, arrBuf.Length);
					}
					// check
					if(!NovatelBinaryMsgFormat.CheckMessage(arrBuf))
					{
						// Returning here also skips the database stage for this message.
						log.Info("Invalid Binary Message received!");
						return;
					}
					m_NovatelFileStream.Write(arrBuf, 0, arrBuf.Length);
					m_NovatelFileStream.Flush();
				}

				// convert to Alrinor MDB records and store them in the storage file
				if(m_DataStorage != null && m_DataStorage.IsOpen() && (this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) == GNSSLoggingFormat.AlrinorMeasurementDatabase)
				{
					// The database stage needs the parsed message object; a plain stream is logged
					// as invalid and dropped.
					NovatelMessage NovMsg = Msg as NovatelMessage;
					if(NovMsg == null)
					{
						log.Info("Invalid Binary Message received!");
						return;
					}

					// some Novatel messages are used only for derived information
					switch(NovMsg.Type)
					{
						// Ephemeris, almanac and ionosphere/UTC messages go on to conversion and
						// storage without checks.
						case MessageType.GPSEphemeris:
						case MessageType.GlonassEphemeris:
						case MessageType.GlonassAlmanac:
						case MessageType.IonoUtc:
						{
							break;
						}
						// Observations are dropped until a point occupation sets Static, or until
						// its stop sets Kinematic.
						case MessageType.Observation:
						{
							// observations are stored only while the logging state is known
							if(m_eLoggingState == GNSSObservationLoggingState.Unknown)
								return;
							break;
						}
						case MessageType.BestPosition:
						{
							NovatelBestPositionMessage BestPosNotice = (NovatelBestPositionMessage)Msg;
							// Solution type 0, a nonzero status or fewer than 4 satellites count
							// as lost tracking. This ends continuous tracking, resets the
							// occupation timer and publishes NaN, and Kinematic drops to Unknown
							// so observations stop being stored.
							if(BestPosNotice.ulPositionType==0 || BestPosNotice.ulSolutionStatus != 0 || BestPosNotice.byNumSatsUsed < 4)
							{
								m_bContinousTracking = false;
								m_PointOccupyStartTime.Reset();
								EstimatedPositionAccuracy = double.NaN;
								if(m_eLoggingState==GNSSObservationLoggingState.Kinematic)
									m_eLoggingState = GNSSObservationLoggingState.Unknown;
							}
							else if(m_bLoggingStarted && double.IsNaN(this.EstimatedPositionAccuracy))
							{
								// Recovers from NaN with the device accuracy capped at the code
								// level: 0.2 stays 0.2, 0.8 becomes 0.5 with single-frequency
								// thresholds, and a NaN device accuracy stays NaN.
								EstimatedPositionAccuracy = (double.IsNaN(m_dPosAccuracy) || m_dPosAccuracy < m_dPosAccuracyCode) ? m_dPosAccuracy : m_dPosAccuracyCode;
							}
							return;
						}
						case MessageType.PseudoRangeDOP:
						{
							// DOP messages refine the estimate only while an occupation timer runs
							// and phase-level tracking has not been reached yet.
							if(!m_bContinousTracking && m_PointOccupyStartTime.IsValid())
							{
								NovatelPseudoRangeDOPMessage PseudoRangeDOPNotice = (NovatelPseudoRangeDOPMessage)Msg;
								if(PseudoRangeDOPNotice.TrackedGPSSatellites < 4)
								{
									m_bContinousTracking = false;
									m_PointOccupyStartTime.Reset();
									EstimatedPositionAccuracy = double.NaN;
									if(m_eLoggingState==GNSSObservationLoggingState.Kinematic)
										m_eLoggingState = GNSSObservationLoggingState.Unknown;
								}
								else
								{
									// Elapsed time in milliseconds since the first static
									// observation of this occupation.
									uint ulElapsedTimeSinceStartOccupation = m_PointOccupyStartTime.TimeSpan(PseudoRangeDOPNotice.MsgHdr.MsgTime);
									if(IsAntennaDualFrequency())
									{
										// Dual frequency: before 8000 ms the capped device
										// accuracy is used; from then on tracking counts as
										// continuous and the phase accuracy 0.03 is published,
										// which ends DOP handling for this occupation.
										if(ulElapsedTimeSinceStartOccupation < m_ulMinTimePhase)
											EstimatedPositionAccuracy = (double.IsNaN(m_dPosAccuracy) || m_dPosAccuracy < m_dPosAccuracyCode) ? m_dPosAccuracy : m_dPosAccuracyCode;
										else
										{
											m_bContinousTracking = true;
											EstimatedPositionAccuracy = m_dPosAccuracyPhase;
										}
									}
									else // single frequency
									{
										// Single frequency reaches phase level 5 s early, at
										// 595000 ms when the threshold is 600000 ms; up to 5000 ms
										// the capped device accuracy is used.
										if(ulElapsedTimeSinceStartOccupation >= m_ulMinTimePhase-5000 /* minus five seconds tolerance*/)
										{
											m_bContinousTracking = true;
											EstimatedPositionAccuracy = m_dPosAccuracyPhase;
										}
										else if(ulElapsedTimeSinceStartOccupation <= m_ulMinTimeCode)
											EstimatedPositionAccuracy = (double.IsNaN(m_dPosAccuracy) || m_dPosAccuracy < m_dPosAccuracyCode) ? m_dPosAccuracy : m_dPosAccuracyCode;
										else if(!double.IsNaN(m_dPosAccuracy))
										{
											// Between those limits the code accuracy shrinks with
											// whole minutes, and in this branch the factor
											// resolves to 0.5. For example, 180000 ms is 3
											// minutes, so with HDOP 1.2 the value is 0.5*1.2/2 =
											// 0.3. It is capped by the device accuracy and
											// published only if lower than the current estimate,
											// and a NaN estimate makes that comparison false.
											int iElapsedTimeSinceStartOccupationInMin = (int)((double)ulElapsedTimeSinceStartOccupation/60000);
											double dPosAccuracyCode = IsAntennaDualFrequency() ? 0.3 : 0.5;// meters/_sqrtSeconds (1/5min, 1/20min)
											double dValue = dPosAccuracyCode*PseudoRangeDOPNotice.dop.fHDOP / Math.Sqrt(iElapsedTimeSinceStartOccupationInMin+1);
											if(dValue> m_dPosAccuracy) 
												dValue = m_dPosAccuracy;
											if(dValue < m_dEstimatedPosAccuracy)
												EstimatedPositionAccuracy = dValue;
										}
										else
											break;
									}
								}
							}
							return;
						}
						default:
						{
							// Every other message type is kept out of the database.
							return;
						}
					}

					// convert the Novatel binary message
					if(NovMsg.MsgHdr.byTimeStatus == 20)
					{
						return;
					}
					AlrinorMdbRecord Rec;
					// Messages that fail conversion are dropped without logging.
					if(!NovatelBinaryMsgFormat.ConvertTo(NovMsg, out Rec))
						return;

					if(Rec is AlrinorMdbObservationRecord)
					{
						AlrinorMdbObservationRecord ObsRec = Rec as AlrinorMdbObservationRecord;
						// Every converted observation updates the time used to close intervals,
						// even if it is throttled below.
						m_LastReceivedObsTime = ObsRec.ObsTime;

						// The first observation after an occupation start, stop or abort opens the
						// new interval at its own time.
						if(m_bStoreIntervalRecord)
						{
							StoreIntervalRecord(true, ObsRec.ObsTime);
							m_bStoreIntervalRecord = false;
						}

						if(m_eLoggingState == GNSSObservationLoggingState.Static)
						{
							// in static state storage is throttled by the GNSS module!
							if(!m_PointOccupyStartTime.IsValid())
								m_PointOccupyStartTime = ObsRec.ObsTime;
						}
						else if(m_eLoggingState == GNSSObservationLoggingState.Kinematic 
							&& m_dLoggingRateKinematic > 1 /*1 Hz*/ 
							&& m_LastStoredObsTime.TimeSpan(ObsRec.ObsTime) < m_dLoggingRateKinematic*1000)
						{
							// ignore less frequent measurements to match the particular logging rate
							return;
						}

						// set flag indicating static/kinematic state
						if(m_eLoggingState == GNSSObservationLoggingState.Static)
							ObsRec.unDataAvailFlag |= 0x0001;

						// Only kept observations move this time, so the throttle measures from the
						// last stored one.
						m_LastStoredObsTime = ObsRec.ObsTime;
					}

					// Records other than observations are stored without throttling.
					m_DataStorage.Store(Rec);
					m_DataStorage.Flush();
				}
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
			}
		}

		/// <summary>
		/// Caches the positioning system's accuracy, which caps the estimate; it is subscribed only
		/// between StartLogging and StopLogging.
		/// </summary>
		private void OnPositionAccuracyChanged(double dPosAccuracy)
		{
			m_dPosAccuracy = dPosAccuracy;
		}

		/// <summary>
		/// Reloads the thresholds for the current antenna, then publishes NaN if there is no data
		/// logging system, or otherwise the capped device accuracy.
		/// </summary>
		private void OnGNSSDeviceConnected()
		{
			this.SetInitialValuesForEstimatedPositionAccuracy();
			if(m_DataLoggingSystem == null)
			{
				EstimatedPositionAccuracy = double.NaN;
				return;
			}
			EstimatedPositionAccuracy = (double.IsNaN(m_dPosAccuracy) || m_dPosAccuracy < m_dPosAccuracyCode) ? m_dPosAccuracy : m_dPosAccuracyCode;
		}

		private void OnGNSSDeviceDisconnected()
		{
			EstimatedPositionAccuracy = double.NaN;
		}

		/// <summary>
		/// Restarts logging on an antenna change, so the database is closed and reopened with new
		/// antenna records and the thresholds are reloaded. Errors are only logged because this
		/// runs from a device event.
		/// </summary>
		private void OnRoverAntennaChanged()
		{
			try
			{
				if(this.IsLogging())
				{
					this.StopLogging();
					this.StartLogging();
				}
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
			}
		}

		/// <summary>
		/// Counts as dual frequency only when both the L1 and L2 bits are set, while SetupStorage's
		/// content flag looks at L2 alone. Any exception, such as a missing device or antenna,
		/// gives false.
		/// </summary>
		private bool IsAntennaDualFrequency()
		{
			bool bDualFrequency = false;
			try
			{
				bDualFrequency = (m_GNSSDevice.RoverAntenna.Type & (GNSSAntennaType.L2| GNSSAntennaType.L1)) == (GNSSAntennaType.L2| GNSSAntennaType.L1);
			}
			catch{}
			return bDualFrequency;
		}

		/// <summary>
		/// Sets the accuracy thresholds: dual frequency reaches phase level after 8 s, at 0.3 m
		/// code and 0.03 m phase; single frequency takes 600 s, at 0.5 m and 0.05 m. With no device
		/// the current values remain, and the field defaults match single frequency.
		/// </summary>
		private void SetInitialValuesForEstimatedPositionAccuracy()
		{
			if(m_GNSSDevice != null)
			{
				if(this.IsAntennaDualFrequency())
				{
					m_ulMinTimeCode = 5000;		// phase range in 5 secs.
					m_ulMinTimePhase = 8*1000;	// phase range after 8 secs.
					m_dPosAccuracyCode = 0.3;	// level off
					m_dPosAccuracyPhase = 0.03;	// level off
				}
				else
				{
					m_ulMinTimeCode = 5000;			// phase range in 5 secs.
					m_ulMinTimePhase = 600*1000;	// phase range after 10 min.
					m_dPosAccuracyCode = 0.5;		// level off
					m_dPosAccuracyPhase = 0.05;	// level off
				}
			}
		}

		/// <summary>
		/// m_dPosAccuracy holds the latest device accuracy, NaN until one is reported;
		/// m_dEstimatedPosAccuracy is the published estimate, normally written through
		/// EstimatedPositionAccuracy.
		/// </summary>
		private double m_dPosAccuracy = double.NaN;
		private double m_dEstimatedPosAccuracy = double.NaN;
		private uint m_ulMinTimeCode = 5000;		// changed at phase tracking
		private uint m_ulMinTimePhase = 600*1000;	// changed at phase tracking
		private double m_dPosAccuracyCode = 0.50;	// ignored if not code solution
		private double m_dPosAccuracyPhase = 0.05;

		#region IGNSSRawDataLogging Members

		public event GNSSRawDataLoggingEvents.OnLoggingStartedEventHandler OnLoggingStarted;

		public event GNSSRawDataLoggingEvents.OnLoggingStoppedEventHandler OnLoggingStopped;

		public event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationStarted;

		/// <summary>
		/// The stopped and aborted events reuse the started event's delegate type.
		/// </summary>
		public event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationStopped;

		public event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationAborted;

		public event GNSSRawDataLoggingEvents.OnEstimatedPositionAccuracyChangedEventHandler OnEstimatedPositionAccuracyChanged;

		public string StorageName
		{
			get
			{
				return m_strStorageName;
			}
			set
			{
				// Locked while logging because the open outputs were named from it; the value has
				// no extension.
				if(this.IsLogging())
					throw new System.Exception("Storage name can not be changed while the system is logging data!");
				m_strStorageName = value;
			}
		}

		/// <summary>
		/// The GNSS survey device actually in use
		/// </summary>
		public IGNSSDevice Device
		{
			get {return m_GNSSDevice;}
			// Refused while logging. The old data logging system is stopped and cleared first, and
			// a device that implements IGNSSDataLoggingSystem without the binary message format
			// then throws. At that point the device and its handlers are unchanged, but the
			// logging system is already null. A device without that interface is accepted with no
			// logging system, so StartLogging opens no outputs.
			set 
			{
				// disconnect from previous device (if there is one)
				if(this.IsLogging())
					throw new System.Exception("Not possible while the system is logging data.");				 

				if(m_DataLoggingSystem != null 
					&& m_DataLoggingSystem.IsLogging())
					m_DataLoggingSystem.StopLogging();
				m_DataLoggingSystem = null;

				IGNSSDevice GNSSDev = value;
				if(GNSSDev != null)
				{
					IGNSSDataLoggingSystem DataLoggingSystem = GNSSDev as IGNSSDataLoggingSystem;
					if(DataLoggingSystem != null)
					{
						bool bFound = false;
						foreach(GNSSMessageFormat Format in DataLoggingSystem.SupportedMessageFormats)
						{
							if(Format == GNSSMessageFormat.NovatelBinaryMessageFormat)
							{
								bFound = true;
								break;
							}
						}
						if(!bFound)
						{
							throw new System.ArgumentException("Raw data logging in novatel format not supported!");
						}
					}
					m_DataLoggingSystem = DataLoggingSystem;
				}

				// Moves the connection, disconnection and antenna handlers from the old device to
				// the new one.
				if(m_GNSSDevice != null)
				{
					m_GNSSDevice.OnConnected -= m_evhOnGNSSDeviceConnected;
					m_GNSSDevice.OnDisconnected -= m_evhOnGNSSDeviceDisconnected;
					m_GNSSDevice.OnRoverAntennaChanged -= m_evhOnRoverAntennaChanged;
				}

				m_GNSSDevice = GNSSDev;

				if(m_GNSSDevice != null)
				{
					m_GNSSDevice.OnConnected += m_evhOnGNSSDeviceConnected;
					m_GNSSDevice.OnDisconnected += m_evhOnGNSSDeviceDisconnected;
					m_GNSSDevice.OnRoverAntennaChanged += m_evhOnRoverAntennaChanged;
				}

				// Thresholds follow the new device's antenna.
				this.SetInitialValuesForEstimatedPositionAccuracy();
			}
		}

		public GNSSObservationLoggingState LoggingState
		{
			// Unknown until an occupation starts, Static during it, and Kinematic after it is
			// stopped. It returns to Unknown after an abort, StopLogging, StartLogging or lost
			// tracking in kinematic.
			get {return m_eLoggingState;}
		}

		/// <summary>
		/// The logging rate in static mode. (0.1 to 600 seconds, specific to the device)
		/// </summary>
		public double LoggingRateStatic
		{
			get {return m_dLoggingRateStatic;}
			set {m_dLoggingRateStatic = value;}
		}

		/// <summary>
		/// The logging rate in kinematic mode. (0.1 to 100 seconds, specific to the device)
		/// </summary>
		public double LoggingRateKinematic
		{
			// In seconds; above 1 it sets the minimum spacing between stored kinematic
			// observations.
			get {return m_dLoggingRateKinematic;}
			set {m_dLoggingRateKinematic = value;}
		}

		/// <summary>
		/// the estimated position accuracy (for optimized averaging)
		/// </summary>
		public double EstimatedPositionAccuracy
		{
			get{return m_dEstimatedPosAccuracy;}
			// Every value is forwarded to the device when it is exactly of that device type and is
			// logged. It is stored and the event raised only on a change between NaN and a number,
			// or by more than 0.01: 0.300 to 0.305 keeps 0.300, and NaN to NaN raises nothing.
			set
			{
				double EstimatedPosAccuracy = value;

				// indicate this only for the Novatel device (called inside)
				if(m_GNSSDevice != null && m_GNSSDevice.GetType() == typeof(GNSSNovatelDevice))
					(m_GNSSDevice as GNSSNovatelDevice).EstimatedPositionAccuracy = EstimatedPosAccuracy;
				// indicate change through the logger event
				if((double.IsNaN(EstimatedPosAccuracy) && !double.IsNaN(m_dEstimatedPosAccuracy))
					|| (!double.IsNaN(EstimatedPosAccuracy) && double.IsNaN(m_dEstimatedPosAccuracy))
					|| (System.Math.Abs(m_dEstimatedPosAccuracy - EstimatedPosAccuracy) > 0.01))
				{
					m_dEstimatedPosAccuracy = EstimatedPosAccuracy;
					if(OnEstimatedPositionAccuracyChanged != null)
						OnEstimatedPositionAccuracyChanged(EstimatedPosAccuracy);
				}
				log.Info(string.Format("EstimatedAccuracy: {0,0:0.000}",EstimatedPosAccuracy));
			}
		}

		/// <summary>
		/// The message formats supported by the GNSS system
		/// </summary>
		public GNSSMessageFormat[] SupportedMessageFormats
		{
			get {return s_arrSupportedMessageFormats;}
		}

		/// <summary>
		/// The format supported by the GNSS logging data system
		/// </summary>
		public GNSSLoggingFormat[] SupportedLoggingFormats
		{
			get {return s_arrSupportedLoggingFormats;}
		}

		/// <summary>
		/// The logging format currently in use.
		/// </summary>
		public GNSSLoggingFormat CurrentLoggingFormat
		{
			get {return m_LogFormat;}
			set 
			{
				// Only the two known flags are allowed and any other bit throws; zero is accepted
				// and selects no output.
				if((value & ~(GNSSLoggingFormat.AlrinorMeasurementDatabase | GNSSLoggingFormat.Novatel)) != 0)
					throw new System.ArgumentException();
				m_LogFormat = value;
			}
		}

		/// <summary>
		/// True only when StartLogging has run and, if a data logging system exists, it still
		/// reports logging; a device that stopped on its own makes this false.
		/// </summary>
		public bool IsLogging()
		{
			if(m_DataLoggingSystem != null)
			{
				if(!m_DataLoggingSystem.IsLogging())
					return false;
			}
			
			return m_bLoggingStarted;
		}

		/// <summary>
		/// With a data logging system, it publishes an initial estimate first: NaN for an unknown
		/// position type, or else the code accuracy. If not yet logging, it opens and seeds the
		/// outputs before subscribing, so the first message finds the database ready. This requires
		/// the device to implement IGNSSPositioningSystem.
		/// </summary>
		public void StartLogging()
		{
			try
			{
				m_bStoreIntervalRecord = false;
				if(m_DataLoggingSystem != null)
				{
					IGNSSPositioningSystem positioningSystem = m_GNSSDevice as IGNSSPositioningSystem;

					EstimatedPositionAccuracy = (positioningSystem.PositionType==PositionType.Unknown) ? double.NaN : m_dPosAccuracyCode;
				
					// Checked before m_bLoggingStarted is set, so this is false on a first start;
					// a repeat call skips the setup but still resets the state to Unknown.
					if(!IsLogging())
					{
						OpenStorage();
						SetupStorage();

						// register callbacks
						m_DataLoggingSystem.OnNewBinaryMessage += m_evhOnNewBinaryMessage;
						positioningSystem.OnPositionAccuracyChanged += m_evhOnPositionAccuracyChanged;

						// start logging
						m_DataLoggingSystem.StartLogging();
					}
				}

				m_bLoggingStarted = true;
				m_eLoggingState = GNSSObservationLoggingState.Unknown;

				if(this.OnLoggingStarted != null)
					this.OnLoggingStarted();
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// While logging, it aborts a static occupation (cancelled point and interval end),
		/// detaches the handlers, stops the device and closes the outputs, then raises the stopped
		/// event. The flag and threshold reset below runs in every case.
		/// </summary>
		public void StopLogging()
		{
			try
			{
				if(IsLogging())
				{
					if(m_eLoggingState == GNSSObservationLoggingState.Static)
					{
						AbortPointOccupation();
					}

					if(m_DataLoggingSystem != null)
					{				
						m_DataLoggingSystem.OnNewBinaryMessage -= m_evhOnNewBinaryMessage;
						if(m_GNSSDevice as IGNSSPositioningSystemEvents != null)
							(m_GNSSDevice as IGNSSPositioningSystemEvents).OnPositionAccuracyChanged -= m_evhOnPositionAccuracyChanged;

						m_DataLoggingSystem.StopLogging();
						CloseStorage();
					}

					if(this.OnLoggingStopped != null)
						this.OnLoggingStopped();
				}

				m_bLoggingStarted = false;
				m_bContinousTracking = false;
				m_bStoreIntervalRecord = false;
				// Written directly, so neither the change event nor the device forwarding happens.
				m_dEstimatedPosAccuracy = double.NaN;
				this.SetInitialValuesForEstimatedPositionAccuracy();
				m_eLoggingState = GNSSObservationLoggingState.Unknown;
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Starts logging if needed, and only then checks the database flag, so logging may already
		/// have started when this throws. It closes any open interval, lets the next observation
		/// open a new one, sets Static and tells the device.
		/// </summary>
		public void StartPointOccupation()
		{
			try
			{
				log.Debug("Point Occupation started");

				if(!IsLogging())
					StartLogging();

				if((this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) != GNSSLoggingFormat.AlrinorMeasurementDatabase)
					throw new System.Exception("Supported for the Alrinor measurement database format only");

				if(m_bIntervalStarted)
					StoreIntervalRecord(false, m_LastReceivedObsTime);

				m_bStoreIntervalRecord = true;
				m_eLoggingState = GNSSObservationLoggingState.Static;

				// fire event notification
				if(OnPointOccupationStarted != null)
					OnPointOccupationStarted();

				// let the device know about the new situation
				(m_GNSSDevice as IGNSSPositioningSystem).StartPointOccupation();
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Requires the database flag. It writes a cancelled-point record and ends the interval at
		/// the last received observation time. Unknown then keeps observations out until the next
		/// occupation, and the device is told.
		/// </summary>
		public void AbortPointOccupation()
		{
			try
			{
				if((this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) != GNSSLoggingFormat.AlrinorMeasurementDatabase)
					throw new System.Exception("Supported for the Alrinor measurement database format only");

				if(m_DataStorage != null)
				{
					m_DataStorage.Store(new AlrinorMdbCanceledPointRecord());
					m_DataStorage.Flush();
					StoreIntervalRecord(false, m_LastReceivedObsTime);
				}

				m_bStoreIntervalRecord = true;
				m_PointOccupyStartTime.Reset();
				m_eLoggingState = GNSSObservationLoggingState.Unknown;

				// fire event notification
				if(OnPointOccupationAborted != null)
					OnPointOccupationAborted();

				// let the device know about the new situation
				(m_GNSSDevice as IGNSSPositioningSystem).AbortPointOccupation();
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		/// <summary>
		/// Gets the device's averaged position and observation, builds a point record from whatever
		/// values are not NaN, and stores it with an interval end. It then switches to Kinematic so
		/// observations are stored under the kinematic rate.
		/// </summary>
		public void StopPointOccupation(uint ulPointNum, string strPointID, out IGNSSPosition Pos, out IGNSSObservation Obs)
		{
			try
			{
				Pos = null;
				Obs = null;

				if((this.CurrentLoggingFormat & GNSSLoggingFormat.AlrinorMeasurementDatabase) != GNSSLoggingFormat.AlrinorMeasurementDatabase)
					throw new System.Exception("Supported for the Alrinor measurement database format only");

				(m_GNSSDevice as IGNSSPositioningSystem).StopPointOccupation(out Pos, out Obs);

				// populate a point and store it to the storages
				AlrinorMdbPointRecord PtRec = new AlrinorMdbPointRecord();
				PtRec.ulOccupationTime = Obs.ObsTimeStatic;
				GNSSTime.Convert(Obs.ObsStartTime, ref PtRec.ObsStartTime);
				PtRec.unPointContentFlag = 0x0001;	// valid record
				PtRec.ulPntNum = ulPointNum;
				PtRec.strPntId = strPointID;
				PtRec.unPointContentFlag |= 0x0002; // valid id
				PtRec.fAntennaHeight = 
					((this.m_GNSSDevice == null)
					? 0
					: (float)(this.m_GNSSDevice as IGNSSPositioningSystem).AntennaHeight);
				PtRec.unPointContentFlag |= 0x0004; // valid antenna height

				PtRec.unConfidenceIndicator = 0;

				double dLatitude = Pos.Latitude;
				double dLongitude = Pos.Longitude;
				double dHeight = Pos.Height;
				// The coordinate block counts as valid if any component is known, and each NaN
				// component keeps the record's default.
				if(!double.IsNaN(dLatitude) || !double.IsNaN(dLongitude) || !double.IsNaN(dHeight))
				{
					if(!double.IsNaN(dLatitude))
						PtRec.dLat = dLatitude;
					if(!double.IsNaN(dLongitude))
						PtRec.dLon = dLongitude;
					if(!double.IsNaN(dHeight))
						PtRec.dHeight = dHeight;

					GNSSSolutionType SolType = Pos.Type;

					// Navigated or rejected solutions get class 40 and all others 35. Subclasses
					// 1, 2 and 3 mark real-time code, float and fixed, and other types get 0.
					PtRec.byCoordClass = (SolType==GNSSSolutionType.Navigated || SolType==GNSSSolutionType.Rejected) ? (byte)40 : (byte)35;
					switch(SolType)
					{
						case GNSSSolutionType.RealTimeCode :
							PtRec.byCoordSubClass = 1; break;
						case GNSSSolutionType.RealTimePhaseFloat :
							PtRec.byCoordSubClass = 2; break;
						case GNSSSolutionType.RealTimePhaseFixed :
							PtRec.byCoordSubClass = 3; break;
						default :
							PtRec.byCoordSubClass = 0; break;
					}

					PtRec.unPointContentFlag |= 0x0010;	// record is valid
				}
				IGNSSPositionQuality PosQuality = Pos as IGNSSPositionQuality;
				double dStdDevHeight = PosQuality.StdDevHeight;
				double dStdDevLatitude = PosQuality.StdDevLatitude;
				double dStdDevLongitude = PosQuality.StdDevLongitude;
				if(!double.IsNaN(dStdDevLatitude) || !double.IsNaN(dStdDevLongitude) || !double.IsNaN(dStdDevHeight))
				{
					PtRec.fM0 = 1.0f;	// fixed
					PtRec.byQxxValidityFlag = 0x00;
					PtRec.unPointContentFlag |= 0x0020;	// record is valid
					if(!double.IsNaN(dStdDevLatitude))
					{
						// Stores variances at indices 0, 3 and 5, e.g. a standard deviation of
						// 0.02 becomes 0.0004, with one validity bit each.
						PtRec.arrQ[0] = (float)(dStdDevLatitude * dStdDevLatitude);
						PtRec.byQxxValidityFlag |= 0x01;	// latitude
					}
					if(!double.IsNaN(dStdDevLongitude))
					{
						PtRec.arrQ[3] = (float)(dStdDevLongitude * dStdDevLongitude);
						PtRec.byQxxValidityFlag |= 0x02;	// longitude
					}
					if(!double.IsNaN(dStdDevHeight))
					{
						PtRec.arrQ[5] = (float)(dStdDevHeight * dStdDevHeight);
						PtRec.byQxxValidityFlag |= 0x04;	// height
					}
				}
				IGNSSPositionDOP PosDOP = Pos as IGNSSPositionDOP;
				double dHDOP = PosDOP.HDOP;
				double dVDOP = PosDOP.VDOP;
				double dTDOP = PosDOP.TDOP;
				if(!double.IsNaN(dHDOP) || !double.IsNaN(dVDOP) || !double.IsNaN(dTDOP))
				{
					PtRec.byDOPValidityFlag = 0x00;
					PtRec.unPointContentFlag |= 0x0080;	// record is valid
					if(!double.IsNaN(dHDOP))
					{
						// DOPs are stored in truncated tenths, e.g. HDOP 1.47 becomes 14.
						PtRec.unHDOP = (ushort)(10 * PosDOP.HDOP);
						PtRec.byDOPValidityFlag |= 0x01;
					}
					if(!double.IsNaN(dVDOP))
					{
						PtRec.unVDOP = (ushort)(10 * PosDOP.VDOP);
						PtRec.byDOPValidityFlag |= 0x02;
					}
					if(!double.IsNaN(dTDOP))
					{
						PtRec.unTDOP = (ushort)(10 * PosDOP.TDOP);
						PtRec.byDOPValidityFlag |= 0x04;
					}
				}

				PtRec.byGNSSContentFlag = 0x00;
				long lNumVisibleSatellites = Obs.NumVisibleSatellites;
				long lNumUsedSatellites = Obs.NumUsedSatellites;
				// Satellite counts are taken from bytes of one value: the total in bits 24–31, GPS
				// in 16–23 and Glonass in 8–15. For example, used 0x0C080400 gives 12 total, 8 GPS
				// and 4 Glonass.
				PtRec.byNumUsedSats = (byte)((lNumUsedSatellites & 0xFF000000)>>24);
				PtRec.byNumAvailableSats = (byte)((lNumVisibleSatellites & 0xFF000000)>>24);
				PtRec.unPointContentFlag |= 0x1100;	// total numbers of used and available satellites

				if((Obs.System & GNSSSystemFlag.GPS) == GNSSSystemFlag.GPS)
				{
					PtRec.byNumAvailableGPSSats = 0; // not until bit 8 is filled
					PtRec.byNumUsedGPSSats = (byte)((lNumUsedSatellites & 0x00FF0000)>>16);
					PtRec.byGNSSContentFlag |= 0x01;	// GPS satellites
				}
				if((Obs.System & GNSSSystemFlag.Glonass) == GNSSSystemFlag.Glonass)
				{
					PtRec.byNumAvailableGlonassSats = 0; // not until bit 8 is filled
					PtRec.byNumUsedGlonassSats = (byte)((lNumUsedSatellites & 0x0000FF00)>>8);
					PtRec.byGNSSContentFlag |= 0x02;	// Glonass satellites
				}

				// Without a database the point is built but not stored, and no interval is closed.
				if(m_DataStorage != null)
				{
					m_DataStorage.Store(PtRec);
					m_DataStorage.Flush();

					StoreIntervalRecord(false, m_LastReceivedObsTime);
				}

				// Without phase-level tracking the estimate returns to the capped device accuracy;
				// otherwise the phase value stays.
				if(m_bContinousTracking == false)
					EstimatedPositionAccuracy = (double.IsNaN(m_dPosAccuracy) || m_dPosAccuracy < m_dPosAccuracyCode) ? m_dPosAccuracy : m_dPosAccuracyCode;
				m_bStoreIntervalRecord = true;
				m_PointOccupyStartTime.Reset();
				m_eLoggingState = GNSSObservationLoggingState.Kinematic;

				// fire event notification
				if(OnPointOccupationStopped != null)
					OnPointOccupationStopped();
			}
			catch (System.Exception ex)
			{
				log.Debug("Exception: StackTrace: " + ex.StackTrace + " Message: " + ex.Message);
				throw ex;
			}
		}

		#endregion

		#region IGNSSJobInfo Members

		string IGNSSJobInfo.Name
		{
			get {return m_strJobName;}
			set {m_strJobName = value;}
		}

		/// <summary>
		/// ASCII description of the job. 
		/// Maximum length is 128 characters.
		/// </summary>
		public string  Description
		{
			get {return m_strJobDescription;}
			set {m_strJobDescription = value;}
		}

		/// <summary>
		/// ASCII name of the job/project creator. 
		/// Maximum length is 32 characters.
		/// </summary>
		public string  Creator
		{
			get {return m_strJobCreator;}
			set {m_strJobCreator = value;}
		}

		#endregion

		/// <summary>
		/// Copied into the job record by SetupStorage at each start of logging; the agency has no
		/// setter in this class.
		/// </summary>
		private string m_strJobName = "GNSS Survey";
		private string m_strJobDescription = "GNSS Survey";
		private string m_strJobCreator = "Example Mapping Ltd";
		private string m_strJobAgency = "Mobile GIS";

		/// <summary>
		/// Set by the first static observation and reset by abort, stop or lost tracking; while
		/// invalid, DOP messages are ignored.
		/// </summary>
		private GNSSTime m_PointOccupyStartTime;
		private bool m_bLoggingStarted = false;
		/// <summary>
		/// True between an interval start record and its end record.
		/// </summary>
		private bool m_bIntervalStarted = false;
		/// <summary>
		/// Set once phase-level accuracy is reached during an occupation, which stops further DOP
		/// refinement.
		/// </summary>
		private bool m_bContinousTracking=false;
		/// <summary>
		/// Asks the next converted observation to open a new interval.
		/// </summary>
		private bool m_bStoreIntervalRecord = false;

		//  the measurement database
		private string m_strStorageName = null;
		private MdbDataStorage m_DataStorage = null;
		private FileStream m_NovatelFileStream = null;
		private double m_dLoggingRateStatic = 1.0;	// 1s
		private double m_dLoggingRateKinematic = 5.0;	// 5s -> limited to 1s in code (1Hz is max)
		private GNSSObservationLoggingState m_eLoggingState = GNSSObservationLoggingState.Unknown;
		/// <summary>
		/// Last stored observation time, used by the kinematic throttle; the next field holds the
		/// last received one, used to close intervals.
		/// </summary>
		private GNSSTime m_LastStoredObsTime = new GNSSTime();
		private GNSSTime m_LastReceivedObsTime = new GNSSTime();

		private static log4net.ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

		private IGNSSDevice m_GNSSDevice = null;

		// implementation of IGNSSDataLoggingSystem
		private IGNSSDataLoggingSystem m_DataLoggingSystem = null;

		GNSSDeviceEvents.OnConnectedEventHandler	m_evhOnGNSSDeviceConnected = null;
		GNSSDeviceEvents.OnDisconnectedEventHandler m_evhOnGNSSDeviceDisconnected = null;
		GNSSDataLoggingSystemEvents.OnNewBinaryMessageEventHandler 
			m_evhOnNewBinaryMessage = null;
		GNSSDeviceEvents.OnRoverAntennaChangedEventHandler m_evhOnRoverAntennaChanged = null;
		GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler
			m_evhOnPositionAccuracyChanged = null;

		/// <summary>
		/// Defaults to the database only; add the raw flag through CurrentLoggingFormat to also
		/// write the ".nov" file.
		/// </summary>
		private GNSSLoggingFormat m_LogFormat = GNSSLoggingFormat.AlrinorMeasurementDatabase;
	}
}
