/*
 * Stores and reads one antenna-type record of an MDB file, built on the shared record base. Save
 * writes the base header, then the antenna flag, name, serial ID, type, IGS name, setup ID,
 * creator and the two offsets, and ends with FinalizeRecord. Load reads the same fields in the
 * same order. It then reads an optional phase-centre block when the content flag asks for one.
 * Strings are fixed-length fields, with the antenna name in Unicode and the serial ID and IGS name
 * in ASCII.
 */
namespace ALRINOR.Zeno.GNSS
{
    #region Using directives.

    using CoordinateSystem;
    using System;
    using System.Text;
    using System.IO;
    using System.Collections.Generic;
    using Utilities;

    #endregion

    #region class AlrinorMdbAntennaTypeRecord

    /// <summary>
    ///   Encapsulates a record in a MDB file..
    /// </summary>
    internal class AlrinorMdbAntennaTypeRecord : AlrinorMdbRecord
    {
        #region Constructors

        #endregion

        #region Public fields

        /// <summary>
        /// These three initial values are what Save writes for a record that was built in code
        /// rather than filled by Load.
        /// </summary>
        public byte byCreator = 1;
        public byte byAntennaType = 90;
        public byte byAntennaContentFlag = 1;
        public string strAntennaName;
        public string strIGSAntennaName;
        public string strAntennaSerialID;
        public byte bySetupID;
        public float fOffsetV;
        public float fOffsetHz;
        public float fL1OffsetE;
        public float fL1OffsetN;
        public float fL1OffsetH;
        public float fL2OffsetE;
        public float fL2OffsetN;
        public float fL2OffsetH;
        /// <summary>
        /// Bit 0x01 says the six per-frequency offsets follow, and bit 0x02 says the
        /// azimuth/elevation correction grid follows; Load reads this byte only when the content
        /// flag has bit 0x02 set.
        /// </summary>
        public byte byPhaseCenterAntennaContentFlag;
        public Int16 nAzimuthInterval;
        public Int16 nElevationInterval;
        /// <summary>
        /// Filled only by Load, each entry being a stored Int16 divided by ten.
        /// </summary>
        public List<double> lstL1Corrections;
        public List<double> lstL2Corrections;

        #endregion

        #region Public members

        public override MdbRecordType Type
        {
            get
            {
                return MdbRecordType.AntennaType;
            }
        }


        public override void Save(Stream stm)
        {
            base.Save(stm);

            // Save writes no phase-centre block, so bit 0x02 is cleared to keep Load from
            // expecting one after the offsets; every other bit is kept as set.
            Write((byte)(this.byAntennaContentFlag & ~0x02));
            Write(this.strAntennaName, ANTENNA_NAME_LENGTH, System.Text.Encoding.Unicode);
            Write(this.strAntennaSerialID, ANTENNA_SERIAL_ID_LENGTH, System.Text.Encoding.ASCII);
            Write(this.byAntennaType);
            Write(this.strIGSAntennaName, IGS_ANTENNA_NAME_LENGTH, System.Text.Encoding.ASCII);
            Write(this.bySetupID);
            Write(this.byCreator);
            Write(this.fOffsetV);
            Write(this.fOffsetHz);

            FinalizeRecord();
        }


        public override void Load(Stream stm)
        {
            base.Load(stm);

            Read(out this.byAntennaContentFlag);
            Read(out this.strAntennaName, ANTENNA_NAME_LENGTH, System.Text.Encoding.Unicode);
            Read(out this.strAntennaSerialID, ANTENNA_SERIAL_ID_LENGTH, System.Text.Encoding.ASCII);
            Read(out this.byAntennaType);
            Read(out this.strIGSAntennaName, IGS_ANTENNA_NAME_LENGTH, System.Text.Encoding.ASCII);
            Read(out this.bySetupID);
            Read(out this.byCreator);
            Read(out this.fOffsetV);
            Read(out this.fOffsetHz);

            // Reset first, so a record without phase-centre data never keeps offsets or
            // corrections from an earlier Load on the same object.
            this.fL1OffsetE = this.fL1OffsetN = this.fL1OffsetH = 0;
            this.fL2OffsetE = this.fL2OffsetN = this.fL2OffsetH = 0;
            this.lstL1Corrections = new List<double>();
            this.lstL2Corrections = new List<double>();
            if ((this.byAntennaContentFlag & 0x02) == 0x02)
            {
                Read(out this.byPhaseCenterAntennaContentFlag);
                if ((this.byPhaseCenterAntennaContentFlag & 0x01) == 0x01)
                {
                    // The stored order is both heights first, then L1 east/north, then L2
                    // east/north, which differs from the field declaration order.
                    Read(out this.fL1OffsetH);
                    Read(out this.fL2OffsetH);
                    Read(out this.fL1OffsetE);
                    Read(out this.fL1OffsetN);
                    Read(out this.fL2OffsetE);
                    Read(out this.fL2OffsetN);
                }
                if (((this.byPhaseCenterAntennaContentFlag & 0x02) == 0x02))
                {
                    Read(out this.nAzimuthInterval);
                    Read(out this.nElevationInterval);
                    Int16 nCount;
                    Read(out nCount);
                    // nCount is a signed Int16, so a zero or negative count adds no corrections.
                    for (int i = 0; i < nCount; i++)
                    {
                        Int16 offset;
                        Read(out offset);
                        // Stored values are tenths, so a raw value of 25 becomes 2.5 and -7
                        // becomes -0.7.
                        lstL1Corrections.Add(offset / 10d);
                        // An L2 value follows each L1 value only when bit 0x01 of the content flag
                        // is clear; otherwise only the L1 list is filled.
                        if ((this.byAntennaContentFlag & 0x01) == 0)
                        {
                            Read(out offset);
                            lstL2Corrections.Add(offset / 10d);
                        }
                    }

                }
            }
        }
        private const int ANTENNA_NAME_LENGTH = 31;
        private const int IGS_ANTENNA_NAME_LENGTH = 32;
        private const int ANTENNA_SERIAL_ID_LENGTH = 32;
        #endregion
    }
    #endregion
}
