/*
 * Defines the GPS almanac record type: Save writes only the base record data and then calls
 * FinalizeRecord. Its public constants are bit masks and shifts for fields packed into single
 * bytes, such as a six-bit PRN under a two-bit data ID.
 */
using System;
using System.IO;

namespace ALRINOR.Zeno.GNSS
{
    internal class AlrinorMdbGPSAlmanacRecord : AlrinorMdbRecord
    {
        const int MAX_PRN_GPS = 32;
        const int MAX_PRN_GLONASS = 24;

        public const int SAT_ALM_PRN_MASK = 0x3f;
        public const int SAT_ALM_DATA_ID_MASK = 0xc0;
        /// <summary>
        /// Each shift pairs with the mask below it: (b &amp; 0x1c) &gt;&gt; 2 gives AF1 bits as
        /// 0–7, and (b &amp; 0xe0) &gt;&gt; 5 gives AF0 bits as 0–7.
        /// </summary>
        public const int SAT_ALM_AF1_LSBS_LSB = 2;
        public const int SAT_ALM_AF1_LSBS_MASK = 0x1c;
        public const int SAT_ALM_AF0_LSBS_LSB = 5;
        public const int SAT_ALM_AF0_LSBS_MASK = 0xe0;

        public override MdbRecordType Type
        {
            get
            {
                return MdbRecordType.GPSAlmanac;
            }
        }

        public override void Save(Stream stm)
        {
            base.Save(stm);

            FinalizeRecord();
        }

        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }
    }
}
