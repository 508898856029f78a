/*
 * Parses an NMEA GST sentence of position error statistics and exposes its values as read-only
 * properties. IsValid checks the identifier and checksum and, as a side effect, stores the parsed
 * fields. The properties therefore show the last sentence that passed those checks, and any field
 * left empty stays NaN.
 */
using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    internal class GSTMessage : NMEAMessage, IGSTMessage
    {
        public GSTMessage(string strMsg)
        {
            // The sentence is stored through the base-class Message property.
            Message = strMsg;
        }

        public GSTMessage()
        {
        }

        public override bool IsValid(string strMsg)
        {
            bool bSuccess = true;
            try
            {
                // Splitting on both ',' and '*' makes field 0 the sentence identifier and the last
                // field the checksum text after '*'.
                string[] arrStrFields = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(arrStrFields[0], MessageIdentifier) ||
                    !CheckChecksum(strMsg, arrStrFields[arrStrFields.Length - 1]))
                    return false;

                // An empty time field falls back to the current UTC time. Otherwise the text must
                // be exactly six digits, a dot and two digits, such as "172814.00", and the date
                // part comes from the current date.
                m_dtPositionTime = arrStrFields[1] == "" ? DateTime.UtcNow : DateTime.ParseExact(arrStrFields[1], "HHmmss.ff", null);
                // Empty numeric fields become NaN, and the others are parsed with the base-class
                // number format m_nfi.
                m_dStdDevRangeInputs = arrStrFields[2] == "" ? double.NaN : double.Parse(arrStrFields[2], m_nfi);
                m_dStdDevSemiMajorAxis = arrStrFields[3] == "" ? double.NaN : double.Parse(arrStrFields[3], m_nfi);
                m_dStdDevSemiMinorAxis = arrStrFields[4] == "" ? double.NaN : double.Parse(arrStrFields[4], m_nfi);
                m_dOriSemiMajorAxis = arrStrFields[5] == "" ? double.NaN : double.Parse(arrStrFields[5], m_nfi);
                m_dStdDevLat = arrStrFields[6] == "" ? double.NaN : double.Parse(arrStrFields[6], m_nfi);
                m_dStdDevLon = arrStrFields[7] == "" ? double.NaN : double.Parse(arrStrFields[7], m_nfi);
                m_dStdDevHeight = arrStrFields[8] == "" ? double.NaN : double.Parse(arrStrFields[8], m_nfi);
            }
            catch (Exception)
            {
                // Too few fields or an unparsable value lands here. Fields assigned before the
                // failing one keep their new values.
                bSuccess = false;
            }
            return bSuccess;


        }

        #region IGSTMessage Members

        public override NMEAMessageType MessageType
        {
            get
            {
                return NMEAMessageType.GST;
            }
        }

        public double StdDevLat
        {
            get
            {
                return m_dStdDevLat;
            }
        }

        public double StdDevLon
        {
            get
            {
                return m_dStdDevLon;
            }
        }

        public double StdDevHeight
        {
            get
            {
                return m_dStdDevHeight;
            }
        }

        public double OrientationSemiMajorAxis
        {
            get
            {
                return m_dOriSemiMajorAxis;
            }
        }

        public double StdDevSemiMajorAxis
        {
            get
            {
                return m_dStdDevSemiMajorAxis;
            }
        }

        public double StdDevSemiMinorAxis
        {
            get
            {
                return m_dStdDevSemiMinorAxis;
            }
        }

        public double StdDevRangeInputs
        {
            get
            {
                return m_dStdDevRangeInputs;
            }
        }

        public DateTime PositionTime
        {
            get
            {
                return m_dtPositionTime;
            }
        }

        /// <summary>
        /// Position time stays DateTime.MinValue until a sentence is parsed, while the numeric
        /// fields start as NaN.
        /// </summary>
        private DateTime m_dtPositionTime;
        private double m_dStdDevLat = double.NaN;
        private double m_dStdDevLon = double.NaN;
        private double m_dStdDevHeight = double.NaN;
        private double m_dOriSemiMajorAxis = double.NaN;
        private double m_dStdDevSemiMajorAxis = double.NaN;
        private double m_dStdDevSemiMinorAxis = double.NaN;
        private double m_dStdDevRangeInputs = double.NaN;

        #endregion

        /// <summary>
        /// IsValid compares field 0 against this identifier.
        /// </summary>
        public static string MessageIdentifier
        {
            get
            {
                return "GST";
            }
        }
    }
}
