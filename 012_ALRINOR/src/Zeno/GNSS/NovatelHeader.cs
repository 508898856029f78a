namespace ALRINOR.Zeno.GNSS
{
    #region Using directives.

    using System;
    using System.Text;
    using System.IO;
    using ALRINOR.Zeno.Utilities;

    #endregion


    #region NovatelMessageHeader

    /// <summary>
    /// Header of messages sent from recevier to controller.
    /// Note: all messages always have a 28-Byte header.
    /// </summary>
    internal class NovatelMessageHeader
    {
        /// <summary>
        /// Novatel message ID
        /// </summary>
        public UInt16 unMsgID;

        /// <summary>
        /// Identifies the message as an original or layered message.
        /// </summary>
        public byte byMessageType;

        /// <summary>
        /// Port of the message originator, ie COM1, COM2 , COM3, etc.
        /// </summary>
        public byte byPortAddress;

        /// <summary>
        /// Sequence number for long logs.
        /// </summary>
        public UInt16 unSequenceNr;

        /// <summary>
        /// Time receiver is idle 0 to 200 (units are 0.5 seconds).
        /// </summary>
        public byte byIdleTime;

        /// <summary>
        /// Time quality byte.
        /// </summary>
        public byte byTimeStatus;

        /// <summary>
        /// Time stamp that indicates the GPS time at which the logging of data begins.
        /// </summary>
        public GNSSTime MsgTime;

        /// <summary>
        ///  Reports status of the receiver.
        /// </summary>
        public UInt32 ulReceiverStatus;

        /// <summary>
        /// Reserved for internal Novatel use.
        /// </summary>
        public UInt16 unReserved;

        /// <summary>
        /// Revision of the receiver software.
        /// </summary>
        public UInt16 unReceiverSWVersion;
    }
    #endregion

    #region NovatelMessage

    /// <summary>
    /// Novatel message base class.
    /// </summary>
    internal abstract class NovatelMessage : MemoryStream
    {
        /// <summary>
        /// allocate once to not need gc it and not to load it each time
        /// </summary>
        public static byte[] m_byBuffer = new byte[64];

        /// <summary>
        /// Logger is keyed on the header type, not on NovatelMessage.
        /// </summary>
        private static readonly log4net.ILog log =
            log4net.LogManager.GetLogger(typeof(NovatelMessageHeader));


        /// <summary>
        /// Message header.
        /// </summary>
        public NovatelMessageHeader MsgHdr = new NovatelMessageHeader();

        /// <summary>
        /// Binary reader to read the different data types in the correct format 
        /// </summary>
        protected BinaryReader m_BinaryReader;

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public abstract MessageType Type
        {
            // Subclasses map the header message ID to a MessageType.
            get;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        protected NovatelMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        protected NovatelMessage(byte[] Msg)
            :
            base(Msg, 0, Msg.Length, false, true)
        {
        }

        /// <summary>
        /// Reads message header.
        /// </summary>
        public virtual void Read()
        {

            // Skip prefix.
            this.Seek(3, SeekOrigin.Begin);

            // Create binary reader to access the data.
            m_BinaryReader = new BinaryReader(this);

            // Access header.
            m_BinaryReader.ReadByte();

            // Get message ID.
            MsgHdr.unMsgID = m_BinaryReader.ReadUInt16();
            // Get message type.
            MsgHdr.byMessageType = m_BinaryReader.ReadByte();
            // Get port address.
            MsgHdr.byPortAddress = m_BinaryReader.ReadByte();

            // Skip message length.
            m_BinaryReader.ReadUInt16();

            // Get sequence number.
            MsgHdr.unSequenceNr = m_BinaryReader.ReadUInt16();
            // Get idle time.
            MsgHdr.byIdleTime = m_BinaryReader.ReadByte();
            // Get time quality flag.
            MsgHdr.byTimeStatus = m_BinaryReader.ReadByte();

            // Get UTC reference week number.
            MsgHdr.MsgTime.unGPSweek = m_BinaryReader.ReadUInt16();

            // Get UTC reference number in milliseconds.
            MsgHdr.MsgTime.ulGPSMilliSeconds = m_BinaryReader.ReadUInt32();
            // Get receiver status.
            MsgHdr.ulReceiverStatus = m_BinaryReader.ReadUInt32();
            // Get reserved message bytes.
            MsgHdr.unReserved = m_BinaryReader.ReadUInt16();
            // Get RSW software version number.
            MsgHdr.unReceiverSWVersion = m_BinaryReader.ReadUInt16();

            // Initialize time. Create GPS time dependent object only after we know the current time.
            if (MsgHdr.MsgTime.unGPSweek > 0 && MsgHdr.MsgTime.ulGPSMilliSeconds > 0)
            {
                // GNSS time is initialised only from headers whose week and milliseconds are both
                // non-zero, so empty headers do not reset it.
                GNSSTime.Init(MsgHdr.MsgTime.unGPSweek, MsgHdr.MsgTime.ulGPSMilliSeconds);
            }
        }

        /// <summary>
        /// Computes the CRC value of the message.
        /// </summary>
        /// <returns></returns>
        protected UInt64 ComputeCRCValue()
        {
            // GetBuffer returns the whole underlying array, because the stream was built with
            // publiclyVisible true. The CRC covers every byte except the final four, which hold
            // the transmitted CRC.
            byte[] arrData = this.GetBuffer();
            return CRC32.ComputeCRCValue(arrData, arrData.Length - 4);
        }

        /// <summary>
        /// Checks crc of the message.
        /// </summary>
        /// <param name="crc"></param>
        /// <returns></returns>
        protected bool CheckCRCValue(UInt32 crc)
        {
            // The 32-bit received value is widened and compared to the computed value, which never
            // exceeds 32 bits.
            return crc == this.ComputeCRCValue();
        }
    }
    #endregion

    #region NovatelCutOffAngleMessage

    /// <summary>
    /// Holds the angle above the horizontal, in degrees, below which
    /// satellite data will be ignored.
    /// </summary>
    internal class NovatelCutOffAngleMessage : NovatelMessage
    {
        /// <summary>
        /// cut off angle requested
        /// </summary>
        public float fCutOffAngle;

        /// <summary>
        /// Constructor.
        /// </summary>
        private NovatelCutOffAngleMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        public NovatelCutOffAngleMessage(byte[] Msg)
            : base(Msg)
        {
        }

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public override MessageType Type
        {
            get
            {
                MessageType type = MessageType.Unknown;
                // ID 50 is the GPS cut-off angle and ID 735 the GLONASS one; any other ID reports
                // Unknown.
                if (this.MsgHdr.unMsgID == 50)
                {
                    type = MessageType.CutOffAngleGPS;
                }
                else if (this.MsgHdr.unMsgID == 735)
                {
                    type = MessageType.CutOffAngleGlonass;
                }
                return type;
            }
        }

        /// <summary>
        /// Reads the status.
        /// </summary>
        public override void Read()
        {
            base.Read();

            // The float is copied from the raw bytes through the shared static buffer. Because
            // that buffer is shared, concurrent Read calls on different messages can overwrite
            // each other's bytes.
            unsafe
            {
                fixed (byte* Ptrs = &NovatelMessage.m_byBuffer[0])
                {
                    //read
                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    // Reinterprets four bytes in machine byte order; this matches the message only
                    // on a little-endian CPU.
                    this.fCutOffAngle = *((float*)Ptrs);
                }
            }

            // Check the message.
            if (!CheckCRCValue(m_BinaryReader.ReadUInt32()))
            {
                // A CRC mismatch is reported as a plain Exception, after all fields have already
                // been assigned.
                throw new Exception("Corrupt data! CRC check failed");
            }
        }

    }
    #endregion

    #region NovatelBestPositionMessage

    /// <summary>
    /// Holds the best available position information.
    /// </summary>
    internal class NovatelBestPositionMessage : NovatelMessage
    {
        public UInt32 ulSolutionStatus;

        public UInt32 ulPositionType;

        /// <summary>
        /// Latitude in degrees.
        /// </summary>
        public double dLat;

        /// <summary>
        /// Longitude in degrees.
        /// </summary>
        public double dLong;

        /// <summary>
        /// Height above mean sea level in meters.
        /// </summary>
        public double dHeight;

        /// <summary>
        /// Undulation of the geoid from the WGS84 ellipsoid in meters.
        /// The undulation is the height of the geoid above or below the ellipsoid.
        /// A positive value means that the geoid is above the ellipsoid. 
        /// </summary>
        public float fUndulation;

        /// <summary>
        /// Id corresponding to the datum the position is provided in.
        /// </summary>
        public UInt32 ulDatumID;

        /// <summary>
        /// Standard deviation of the latitude solution in meters.
        /// </summary>
        public float fStdDevLat;

        /// <summary>
        /// Standard deviation of the longitude solution in meters.
        /// </summary>
        public float fStdDevLong;

        /// <summary>
        /// Standard deviation of the height solution in meters.
        /// </summary>
        public float fStdDevHeight;

        /// <summary>
        /// Position averaging reference station identification. 
        /// Character array completed with '\0'.
        /// </summary>
        public string strRefStationId;

        /// <summary>
        /// Differential age in seconds.
        /// </summary>
        public float fDifferentialAge;

        /// <summary>
        /// Solution age in seconds.
        /// </summary>
        public float fSolutionAge;

        /// <summary>
        /// Number of satellites tracked.
        /// </summary>
        public byte byNumSatsTracked;

        /// <summary>
        /// Number of satellites used in the solution.
        /// </summary>
        public byte byNumSatsUsed;

        /// <summary>
        /// Number of single-frequency observations.
        /// </summary>
        public byte byNumSingleObs;

        /// <summary>
        /// Number of multi-frequency observations.
        /// </summary>
        public byte byNumMultiObs;

        private NovatelBestPositionMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        public NovatelBestPositionMessage(byte[] Msg)
            :
            base(Msg)
        {
        }

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public override MessageType Type
        {
            get { return (MessageType.BestPosition); }
        }

        /// <summary>
        /// Reads status.
        /// </summary>
        public override void Read()
        {
            base.Read();

            unsafe
            {
                fixed (byte* Ptrs = &NovatelMessage.m_byBuffer[0])
                {
                    // Field order follows the message body layout; one extra or missing read
                    // shifts every later field and the CRC.
                    ulSolutionStatus = m_BinaryReader.ReadUInt32();
                    ulPositionType = m_BinaryReader.ReadUInt32();
                    dLat = m_BinaryReader.ReadDouble();
                    dLong = m_BinaryReader.ReadDouble();
                    dHeight = m_BinaryReader.ReadDouble();

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fUndulation = *((float*)Ptrs);

                    ulDatumID = m_BinaryReader.ReadUInt32();

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fStdDevLat = *((float*)Ptrs);

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fStdDevLong = *((float*)Ptrs);

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fStdDevHeight = *((float*)Ptrs);

                    int i = 0;
                    // Reads through the stream itself, which has the same position as the reader
                    // because the reader does no buffering here. The four-byte station ID ends at
                    // the first zero byte.
                    if (4 != this.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }

                    for (i = 0; i < 4; i++)
                    {
                        if (NovatelMessage.m_byBuffer[i] == 0)
                        {
                            break;
                        }
                    }
                    // An ID with no zero byte keeps all four characters; a leading zero byte gives
                    // an empty string.
                    byte[] arrChars = Encoding.Convert(
                                        Encoding.ASCII, Encoding.Unicode,
                                        NovatelMessage.m_byBuffer, 0, i);
                    strRefStationId = new string(Encoding.Unicode.GetChars(arrChars));

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fDifferentialAge = *((float*)Ptrs);

                    if (4 != m_BinaryReader.Read(NovatelMessage.m_byBuffer, 0, 4))
                    {
                        throw new EndOfStreamException();
                    }
                    fSolutionAge = *((float*)Ptrs);
                }
            }

            byNumSatsTracked = m_BinaryReader.ReadByte();
            byNumSatsUsed = m_BinaryReader.ReadByte();
            byNumSingleObs = m_BinaryReader.ReadByte();
            byNumMultiObs = m_BinaryReader.ReadByte();
            // Four trailing bytes after the satellite counts are skipped so the CRC is read from
            // the right offset.
            m_BinaryReader.ReadUInt32();

            if (!CheckCRCValue(m_BinaryReader.ReadUInt32()))
            {
                throw new Exception("Corrupt data! CRC check failed");
            }
        }
    }
    #endregion

    #region NovatelReceiverStatusMessage

    /// <summary>
    /// Holds the receiver status messages.
    /// </summary>
    internal class NovatelReceiverStatusMessage : NovatelMessage
    {
        /// <summary>
        /// Receiver error flags.
        /// </summary>
        public UInt32 ulReceiverError;

        /// <summary>
        /// Reports the status of the receiver.
        /// </summary>
        public UInt32 ulReceiverStatus;

        private NovatelReceiverStatusMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        public NovatelReceiverStatusMessage(byte[] Msg)
            :
            base(Msg)
        {
        }

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public override MessageType Type
        {
            get { return (MessageType.ReceiverStatus); }
        }

        /// <summary>
        /// Reads status.
        /// </summary>
        public override void Read()
        {
            // This message reads no CRC, so its checksum is never checked.
            base.Read();

            ulReceiverError = m_BinaryReader.ReadUInt32();
            // One 32-bit word between the error and status fields is skipped.
            m_BinaryReader.ReadUInt32();
            ulReceiverStatus = m_BinaryReader.ReadUInt32();
        }
    }
    #endregion

    #region NovatelReceiverStatusEventMessage
    /// <summary>
    /// Reports receiver status changes according to the receiver status event mask.
    /// </summary>
    internal class NovatelReceiverStatusEventMessage : NovatelMessage
    {
        /// <summary>
        /// New receiver error flags.
        /// </summary>
        public UInt32 ulStatusWord;

        /// <summary>
        /// 'bite' that was changed.
        /// </summary>
        public UInt32 ulBitPosition;

        /// <summary>
        /// 0 = 'BIT changed from 1 to 0', else = 'BIT changed from 0 to 1'.
        /// </summary>
        public UInt32 ulEventType;

        private NovatelReceiverStatusEventMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        public NovatelReceiverStatusEventMessage(byte[] Msg)
            :
            base(Msg)
        {
        }

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public override MessageType Type
        {
            get { return (MessageType.ReceiverStatusEvent); }
        }

        /// <summary>
        /// Reads status.
        /// </summary>
        public override void Read()
        {
            base.Read();

            ulStatusWord = m_BinaryReader.ReadUInt32();
            ulBitPosition = m_BinaryReader.ReadUInt32();
            ulEventType = m_BinaryReader.ReadUInt32();

            // Read additional 32 (unused) bits.
            if (32 != this.Read(NovatelMessage.m_byBuffer, 0, 32))
            {
                throw new EndOfStreamException();
            }

            if (!CheckCRCValue(m_BinaryReader.ReadUInt32()))
            {
                throw new Exception("Corrupt data! CRC check failed");
            }
        }
    }
    #endregion

    #region NovatelAntennaTypeMessage
    /// <summary>
    /// Identifies the antenna type as active or passive.
    /// </summary>
    internal class NovatelAntennaTypeMessage : NovatelMessage
    {
        /// <summary>
        /// Antenna type.
        /// </summary>
        public byte byAntennaType;

        public UInt16 unAntennaProfile;

        private NovatelAntennaTypeMessage()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="Msg">Message to be processed.</param>
        public NovatelAntennaTypeMessage(byte[] Msg)
            :
            base(Msg)
        {
        }

        /// <summary>
        /// Novatel message type.
        /// </summary>
        public override MessageType Type
        {
            get { return (MessageType.AntennaType); }
        }

        /// <summary>
        /// Reads status.
        /// </summary>
        public override void Read()
        {
            base.Read();

            byAntennaType = m_BinaryReader.ReadByte();

            // Skip.
            m_BinaryReader.ReadByte();

            unAntennaProfile = m_BinaryReader.ReadUInt16();

            // Check the message.
            if (!CheckCRCValue(m_BinaryReader.ReadUInt32()))
            {
                throw new Exception("Corrupt data! CRC check failed");
            }
        }

    }
    #endregion
}
