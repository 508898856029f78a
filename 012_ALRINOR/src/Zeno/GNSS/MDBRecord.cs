using System;
using System.IO;
using System.Text;

namespace ALRINOR.Zeno.GNSS
{
    using Data;

    #region Record Type
#if MDBRECORD_OWN_TYPES // built once, from EnumType.cs (the fuller list)
    /// <summary>
    /// Enumeration of record types
    /// </summary>
    enum MdbRecordType
    {
        Unknown = -1,
        /// <summary>
        /// Save writes the type as a single byte, so values must be 0..255. Unknown (-1) cannot be
        /// written or matched.
        /// </summary>
        System = 0xE1,

        Initialization = 78
    }
#endif
    #endregion

    #region Base record class
    /// <summary>
    /// Base class to reprensent an MBD record 
    /// </summary>
    class AlrinorMdbRecord : DataStorageRecord<MdbRecordType>
    {
        #region Constants
        /// <summary>
        /// The 16-bit length follows the two sync bytes.
        /// </summary>
        private const int REC_LEN_INDEX = 2;
        /// <summary>
        /// The header is sync (2) + length (2) + type (1) = 5 bytes.
        /// </summary>
        private const int REC_DATA_INDEX = 5;

        private const byte REC_SYNC_BYTE1 = 0x9c;
        private const byte REC_SYNC_BYTE2 = 0xae;
        #endregion

        #region Base overrides
        /// <summary>
        /// The type of the record
        /// </summary>
        public override MdbRecordType Type
        {
            get { throw new Exception("Override this property!"); }
        }
        /// <summary>
        /// Save the record to the given stream
        /// </summary>
        /// <param name="stm">Stream to save the record to</param>
        public override void Save(Stream stm)
        {
            m_stm = stm;
            // The record start is remembered so FinalizeRecord can seek back and patch the length.
            // The stream must be seekable and readable.
            m_lOfs = (m_stm == null) ? 0 : m_stm.Position;

            Write(REC_SYNC_BYTE1);
            Write(REC_SYNC_BYTE2);
            // Placeholder length, overwritten by FinalizeRecord.
            Write((ushort)0);
            Write((byte)Type);
        }
        /// <summary>
        /// Loads the record from the given stream
        /// </summary>
        /// <param name="stm">Stream to load the record from</param>
        public override void Load(Stream stm)
        {
            m_stm = stm;
            byte[] bySync = new byte[8];

            Read(bySync, 0, 2);
            if (bySync[0] != REC_SYNC_BYTE1 || bySync[1] != REC_SYNC_BYTE2)
                throw new Exception("Synchronization bytes not read");

            ushort unLen;
            // The length is read only to move past it. It is not compared with anything.
            Read(out unLen);

            byte byType;
            Read(out byType);
            if (byType != (byte)Type)
                throw new Exception("Record type mismatch");

        }
        #endregion

        /// <summary>
        /// Load the next generic record from the given stream
        /// </summary>
        /// <param name="stm">Stream to load the record from</param>
        public static AlrinorMdbRecord LoadNextRecord(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");

        }

        /// <summary>
        /// Call this after all fields are written. The length runs from the record start to the
        /// current position, so it includes the header but not the checksum. A header-only record
        /// has length 5.
        /// </summary>
        protected void FinalizeRecord()
        {
            long lDeltaLen = m_stm.Position - m_lOfs;
            // Records over 65535 bytes throw OverflowException.
            if (lDeltaLen < 0 || lDeltaLen > ushort.MaxValue)
                throw new OverflowException();

            ushort unRecLength = (ushort)lDeltaLen;

            Seek(REC_LEN_INDEX, SeekOrigin.Begin);
            Write(unRecLength);

            // ComputeChecksum reads back to the end of the data, so the checksum is appended right
            // after it. With length 5 it sums the 3 bytes from offset 2 (the length and the type).
            Write(ComputeChecksum((ushort)(unRecLength - REC_LEN_INDEX)));
        }

        private ushort ComputeChecksum(ushort unRecLen)
        {
            // Checksum
            ushort checksum = 0;
            Seek(REC_LEN_INDEX, SeekOrigin.Begin);
            for (ushort i = 0; i < unRecLen; ++i)
                checksum += (ushort)m_stm.ReadByte();
            // The two's complement of the 16-bit sum, so the summed bytes plus the checksum give 0
            // modulo 65536.
            checksum = (ushort)-checksum;

            return checksum;
        }
    }
    #endregion

    #region System record class
    /// <summary>
    /// Class to represent the Alrinor System record in the MBD
    /// </summary>
    class AlrinorMdbSystemRecord : AlrinorMdbRecord
    {
        #region Implement base abstract members
        /// <summary>
        /// The type of the record
        /// </summary>
        public override MdbRecordType Type
        {
			get { return MdbRecordType.System;}
        }

        /// <summary>
        /// Save the record to the given stream
        /// </summary>
        /// <param name="stm">Stream to save the record to</param>
        public override void Save(Stream stm)
        {
            base.Save(stm);

            GNSSTime tmNow = GNSSTime.Now();
            // GPS week first, then milliseconds.
            Write(tmNow.unGPSweek);
            Write(tmNow.ulGPSMilliSeconds);

            Write((byte)0);

            Write(byCharSetId);
            
            Write(unBootRelease);
            Write(unBootVersion);
            Write(unFirmwareRelease);
            Write(unFirmwareVersion);
            Write(unMeRelease);
            Write(unMeVersion);

            Write((byte)0x02);
			Write((byte)0x03);
                               
			Write((ushort)0);

            // The instrument ID is 5 Unicode characters (10 bytes) and the equipment number is 19
            // ASCII bytes. Longer strings throw OverflowException.
            Write(strInstrumentId, MDB_INSTRUMENT_ID_LENGTH, Encoding.Unicode);
            Write(strEquipmentNo, MDB_EQUIPMENT_NO_LENGTH, Encoding.ASCII);
            
            Write(ulSerialNrId);
            Write(bySensorType);
            Write(ulFirmwareBuildNr);
            
            Write((byte)0);
            
            // The empty name writes 49 zero bytes.
            Write("", MDB_SW_NAME_LENGTH, Encoding.ASCII);

            Write((byte)0);
            Write((byte)0);

            // Must come last: it patches the length and appends the checksum after every field.
            FinalizeRecord();
        }
        /// <summary>
        /// Loads the record from the given stream
        /// </summary>
        /// <param name="stm">Stream to load the record from</param>
        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");

        }
        #endregion
        #region System record specific members
        public const int MDB_INSTRUMENT_ID_LENGTH = 5;
        public const int MDB_EQUIPMENT_NO_LENGTH = 19;
        public const int MDB_SW_NAME_LENGTH = 49;

        public byte byCharSetId = 0x00;

        public ushort unBootVersion = 0x0004;
        public ushort unBootRelease = 0x0000;

        public ushort unFirmwareVersion = 0x0006;
        public ushort unFirmwareRelease = 0x0001;

        public ushort unMeVersion = 0x0004;
        public ushort unMeRelease = 0x0000;

        public byte bySensorType = 0x00;

        public uint ulSerialNrId;
        public uint ulFirmwareBuildNr;

        public string strInstrumentId;
        public string strEquipmentNo;
        #endregion
    }
    #endregion

    #region Initialization record class
    /// <summary>
    /// Class to represent the Alrinor Initialization record in the MBD
    /// </summary>
    class AlrinorMdbInitializationRecord : AlrinorMdbRecord
    {
        #region Implement base abstract members
        /// <summary>
        /// The type of the record
        /// </summary>
        public override MdbRecordType Type
        {
           get { return MdbRecordType.Initialization;}
        }

        /// <summary>
        /// Save the record to the given stream
        /// </summary>
        /// <param name="stm">Stream to save the record to</param>
        public override void Save(Stream stm)
        {
            base.Save(stm);

            FinalizeRecord();
        }
        /// <summary>
        /// Loads the record from the given stream
        /// </summary>
        /// <param name="stm">Stream to load the record from</param>
        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");

        }
        #endregion
    }
    #endregion
}
