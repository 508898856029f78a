/*
 * Holds one GLONASS satellite ephemeris and writes it as a record. The caller fills the public
 * fields, then calls Save. Save writes the base record data, a constant leading byte, every field
 * in a fixed order, and finally calls FinalizeRecord. The write order is the record layout, so
 * reordering a field or changing its type changes the bytes produced.
 */
using System;
using System.IO;

namespace ALRINOR.Zeno.GNSS
{
    internal class AlrinorMdbGlonassEphemerisRecord : AlrinorMdbRecord
    {
        public byte bySlotNumber;
        public GNSSTime Time;
        public byte byFreqNumber;
        public byte bySatelliteType;
        public ushort unReferenceWeek;
        public uint ulReferenceTime;
        public int lGPSGlonassTimeOffset;
        public uint ulIssue;
        public uint ulHealth;
        public double dPosX;
        public double dPosY;
        public double dPosZ;
        public double dVelX;
        public double dVelY;
        public double dVelZ;
        public double dLSAccuracyX;
        public double dLSAccuracyY;
        public double dLSAccuracyZ;
        public double dTau;
        public double dDeltaTau;
        public double dFreqCorrectionGamma;
        public uint ulTimeOfFrameStart;
        public uint ulAgeOfData;
        public uint ulFlags;
        public ushort unDateNumber;
        public uint ulTechParameter;
        public uint ulUserRange;

        public override MdbRecordType Type
        {
            get
            {
                return MdbRecordType.GlonassEphemeris;
            }
        }

        public override void Save(Stream stm)
        {
            base.Save(stm);
            // A constant byte of 1 is written ahead of the slot number on every save.
            Write((byte)1);
            Write(bySlotNumber);
            // The time is stored as two consecutive values: the week, then milliseconds within
            // that week.
            Write(Time.unGPSweek);
            Write(Time.ulGPSMilliSeconds);
            Write(byFreqNumber);
            Write(bySatelliteType);
            Write(unReferenceWeek);
            Write(ulReferenceTime);
            // This is the only signed integer field, so a negative offset round-trips as written.
            Write(lGPSGlonassTimeOffset);
            Write(ulIssue);
            Write(ulHealth);
            Write(dPosX);
            Write(dPosY);
            Write(dPosZ);
            Write(dVelX);
            Write(dVelY);
            Write(dVelZ);
            Write(dLSAccuracyX);
            Write(dLSAccuracyY);
            Write(dLSAccuracyZ);
            Write(dTau);
            Write(dDeltaTau);
            Write(dFreqCorrectionGamma);
            Write(ulTimeOfFrameStart);
            Write(ulAgeOfData);
            Write(ulFlags);
            // The last three fields exist only when bit 0 of the satellite type is set, so a
            // reader must test the same bit. For example, type 3 writes them and type 2 does not.
            if ((bySatelliteType & 1) == 1)
            {
                Write(unDateNumber);
                Write(ulTechParameter);
                Write(ulUserRange);
            }
            // FinalizeRecord runs after the last Write, as in the almanac record.
            FinalizeRecord();
        }

        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
