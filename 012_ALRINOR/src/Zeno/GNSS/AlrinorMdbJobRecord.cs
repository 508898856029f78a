/*
 * Writes a job record to an MDB stream. After the base header it writes the current GNSS week and
 * milliseconds, a zero byte, and the job name, description, creator and agency as fixed-length
 * Unicode fields. Then FinalizeRecord completes the record.
 */
namespace ALRINOR.Zeno.GNSS
{
    #region Using directives.

    using CoordinateSystem;
    using System;
    using System.Text;
    using System.IO;

    #endregion

    #region class AlrinorMdbJobRecord

    /// <summary>
    ///   Encapsulates a record in a MDB file..
    /// </summary>
    internal class AlrinorMdbJobRecord : AlrinorMdbRecord
    {
        #region Constructors

        #endregion

        #region Public fields

        public string strName;
        public string strDescription;
        public string strCreator;
        public string strAgency;
        #endregion

        #region Public members

        public override MdbRecordType Type
        {
            get
            {
                return MdbRecordType.Job;
            }
        }


        public override void Save(Stream stm)
        {
            base.Save(stm);
            // The timestamp is taken when Save runs, so saving the same object twice gives two
            // different times.
            GNSSTime gnsstime = GNSSTime.Now();
            Write(gnsstime.unGPSweek);
            Write(gnsstime.ulGPSMilliSeconds);
            // A single zero byte sits between the time and the name field.
            Write((byte)0);
            // The field lengths are 33, 65, 33 and 33 characters, written in Unicode.
            Write(this.strName, JOB_NAME_LENGTH, Encoding.Unicode);
            Write(this.strDescription, USER_DESCR_LENGTH, Encoding.Unicode);
            Write(this.strCreator, NAME_OF_CREATOR_LENGTH, Encoding.Unicode);
            Write(this.strAgency, NAME_OF_AGENCY_LENGTH, Encoding.Unicode);

            FinalizeRecord();
        }


        public override void Load(Stream stm)
        {
            throw new Exception("The method or operation is not implemented.");
        }

        private const int JOB_NAME_LENGTH = 33;
        private const int USER_DESCR_LENGTH = 65;
        private const int NAME_OF_CREATOR_LENGTH = 33;
        private const int NAME_OF_AGENCY_LENGTH = 33;
        #endregion
    }
    #endregion
}
