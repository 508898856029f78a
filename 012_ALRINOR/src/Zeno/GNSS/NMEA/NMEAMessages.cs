/*
 * Parses NMEA sentences into typed objects: each IsValid splits the text on ',' and '*', so field
 * n sits at index n and the checksum text lands in the last element, then reads its fields from
 * fixed positions. Any exception while parsing, whether from a sentence too short for an index, a
 * blank integer field or a malformed number, is caught and returned as false. Blank floating
 * fields read as NaN through GGAMessage.ParseDouble, which the other classes share and which also
 * creates the shared m_nfi format. GGAMessage can in addition be filled from its properties and
 * written out as a $GPGGA sentence.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    // The sentence classes that NMEAMessage.CreateObject and the converters create, written after
    // GSTMessage: fields split on ',' and '*', identifier and checksum checked before any field.

    /// <summary>GGA fix quality (field 6).</summary>
    enum NMEAPosSolutionType
    {
        /// <summary>
        /// IsValid casts the field to this enum without checking, so an undeclared quality such as
        /// 6 becomes an unnamed value instead of an error.
        /// </summary>
        NoFix = 0,
        GPSFix = 1,
        /// <summary>
        /// GPS is another name for the value of GPSFix; both compare equal.
        /// </summary>
        GPS = 1,
        DGPS = 2,
        PrecisePositionFix = 3,
        RTKFixedSolution = 4,
        RTKFloatingSolution = 5,
        WAASSolution = 9
    }

    internal class GGAMessage : NMEAMessage, IGGAMessage
    {
        public GGAMessage(string strMsg) { Message = strMsg; }
        public GGAMessage() { }

        public static string MessageIdentifier { get { return "GGA"; } }

        public override bool IsValid(string strMsg)
        {
            try
            {
                // Splitting on '*' as well puts the checksum text in the last element and leaves
                // the last data field free of it.
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                // A blank time means the current UTC time; otherwise zero to three fractional
                // digits are accepted, and ParseExact fills in the current date since the format
                // has none.
                PositionTime = f[1] == "" ? DateTime.UtcNow : DateTime.ParseExact(f[1], new string[] { "HHmmss.ff", "HHmmss.f", "HHmmss.fff", "HHmmss" }, null, DateTimeStyles.None);
                Latitude = ExtractPosition(f[2], f[3]);
                Longitude = ExtractPosition(f[4], f[5]);
                // A blank fix quality throws in int.Parse, so the whole sentence is rejected.
                PositionSolution = (NMEAPosSolutionType)int.Parse(f[6], m_nfi);
                NumUsedSatellites = f[7] == "" ? 0 : int.Parse(f[7], m_nfi);
                HDOP = ParseDouble(f[8]);
                Height = ParseDouble(f[9]);
                // Index 10 and 12 hold the unit letters, so the undulation is read from index 11.
                GeoidUndulation = ParseDouble(f[11]);
                // The age may carry decimals and is truncated: "3.5" becomes 3; blank gives 0.
                AgeOfDifferentialData = f[13] == "" ? 0 : (int)double.Parse(f[13], m_nfi);
                // The station ID is index 14, with the checksum after it at 15; a sentence with
                // fewer fields is rejected by the index error.
                ReferenceStationId = f[14];
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        internal static double ParseDouble(string strVal)
        {
            // A '.' decimal separator makes parsing independent of the machine's culture.
            if (m_nfi == null) { m_nfi = new NumberFormatInfo(); m_nfi.NumberDecimalSeparator = "."; }
            // A blank field gives NaN instead of throwing, so optional values do not invalidate
            // the sentence.
            return strVal == "" ? double.NaN : double.Parse(strVal, m_nfi);
        }

        /// <summary>A sentence built from set fields (the SiRF converter) is compiled on first read.</summary>
        public override string Message
        {
            get
            {
                if (m_strNMEAMessage == null)
                {
                    NumberFormatInfo nfi = new NumberFormatInfo();
                    // Hemisphere letters come from the sign, so a negative latitude writes S;
                    // {6:00} pads satellites to two digits (7 gives "07"), HDOP keeps one decimal
                    // and the heights three, and the age and station fields are left empty.
                    string strMsg = string.Format(nfi, "$GPGGA,{0:HHmmss.ff},{1},{2},{3},{4},{5:D},{6:00},{7:0.0},{8:0.000},M,{9:0.000},M,,",
                        PositionTime, CompilePosition(Latitude, "{0:0000.000000}"), Latitude < 0 ? "S" : "N",
                        CompilePosition(Longitude, "{0:00000.000000}"), Longitude < 0 ? "W" : "E",
                        (int)PositionSolution, NumUsedSatellites, HDOP, Height, GeoidUndulation);
                    AddChecksum(ref strMsg);
                    return strMsg;
                }
                return m_strNMEAMessage;
            }
            // Setting stores through the base class, which the getter returns once the stored text
            // is not null.
            set { base.Message = value; }
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.GGA; } }
        public double Longitude { get; set; }
        public double Latitude { get; set; }
        public double Height { get; set; }
        public double GeoidUndulation { get; set; }
        public double HDOP { get; set; }
        public DateTime PositionTime { get; set; }
        public int NumUsedSatellites { get; set; }
        public int AgeOfDifferentialData { get; set; }
        public string ReferenceStationId { get; set; }
        public NMEAPosSolutionType PositionSolution { get; set; }
    }

    internal class GLLMessage : NMEAMessage, IGLLMessage
    {
        public GLLMessage(string strMsg) { Message = strMsg; }

        public static string MessageIdentifier { get { return "GLL"; } }

        public override bool IsValid(string strMsg)
        {
            try
            {
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                m_dLatitude = ExtractPosition(f[1], f[2]);
                m_dLongitude = ExtractPosition(f[3], f[4]);
                // GLL time accepts zero to two fractional digits; blank means the current UTC
                // time.
                m_dtPositionTime = f[5] == "" ? DateTime.UtcNow : DateTime.ParseExact(f[5], new string[] { "HHmmss.ff", "HHmmss.f", "HHmmss" }, null, DateTimeStyles.None);
                // Only the status "A" counts as valid; any other letter or a blank gives false.
                m_bValid = f[6] == "A";
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.GLL; } }
        public double Longitude { get { return m_dLongitude; } }
        public double Latitude { get { return m_dLatitude; } }
        public DateTime PositionTime { get { return m_dtPositionTime; } }
        public bool Valid { get { return m_bValid; } }

        private double m_dLongitude = double.NaN;
        private double m_dLatitude = double.NaN;
        private DateTime m_dtPositionTime;
        private bool m_bValid;
    }

    internal class GSAMessage : NMEAMessage, IGSAMessage
    {
        public GSAMessage(string strMsg) { Message = strMsg; }

        public static string MessageIdentifier { get { return "GSA"; } }

        public override bool IsValid(string strMsg)
        {
            try
            {
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                // "A" and "M" map to the two modes; anything else, blank included, gives Unknown.
                m_eFixMode = f[1] == "A" ? NMEAPosFixMode.Automatic : (f[1] == "M" ? NMEAPosFixMode.Manual : NMEAPosFixMode.Unknown);
                m_eFixType = (NMEAPosFixType)int.Parse(f[2], m_nfi);
                m_lstUsed = new List<int>();
                // Indexes 3 to 14 are the twelve satellite slots; blank slots are skipped, so the
                // list holds only the satellites named.
                for (int i = 3; i < 15; i++)
                    if (f[i] != "") m_lstUsed.Add(int.Parse(f[i], m_nfi));
                // PDOP, HDOP and VDOP follow the slots at indexes 15 to 17.
                m_dPDOP = GGAMessage.ParseDouble(f[15]);
                m_dHDOP = GGAMessage.ParseDouble(f[16]);
                m_dVDOP = GGAMessage.ParseDouble(f[17]);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.GSA; } }
        public double PDOP { get { return m_dPDOP; } }
        public double HDOP { get { return m_dHDOP; } }
        public double VDOP { get { return m_dVDOP; } }
        public NMEAPosFixMode PosFixMode { get { return m_eFixMode; } }
        public NMEAPosFixType PosFixType { get { return m_eFixType; } }
        public IEnumerable<int> UsedSatellites { get { return m_lstUsed; } }

        private double m_dPDOP = double.NaN, m_dHDOP = double.NaN, m_dVDOP = double.NaN;
        private NMEAPosFixMode m_eFixMode;
        private NMEAPosFixType m_eFixType;
        private List<int> m_lstUsed = new List<int>();
    }

    internal class GSVMessage : NMEAMessage, IGSVMessage
    {
        public GSVMessage(string strMsg) { Message = strMsg; }

        public static string MessageIdentifier { get { return "GSV"; } }

        /// <summary>One satellite of a GSV sentence; the talker ($GP, $GL) gives its system.</summary>
        private class SatInfo : IGNSSSatelliteInfo
        {
            public int SatelliteNr { get; set; }
            public int SignalNoiseRatio { get; set; }
            public int Azimuth { get; set; }
            public int Elevation { get; set; }
            public GNSSSystem Type { get; set; }
        }

        public override bool IsValid(string strMsg)
        {
            try
            {
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                m_nTotalMessages = int.Parse(f[1], m_nfi);
                m_nMessageNumber = int.Parse(f[2], m_nfi);
                m_nSatsInView = int.Parse(f[3], m_nfi);
                // The talker decides the system: "$GL" gives Glonass, every other talker GPS.
                GNSSSystem eSystem = strMsg.StartsWith("$GL") ? GNSSSystem.Glonass : GNSSSystem.GPS;
                m_lstSats = new List<IGNSSSatelliteInfo>();
                // Satellites come in groups of four from index 4; with four satellites the split
                // gives 21 elements, groups start at 4, 8, 12 and 16, and the checksum at 20 is
                // never read as a satellite field.
                for (int i = 4; i + 3 < f.Length; i += 4)
                {
                    // A group with a blank satellite number is skipped; blank elevation, azimuth
                    // or signal-to-noise values read as 0.
                    if (f[i] == "") continue;
                    SatInfo sat = new SatInfo();
                    sat.SatelliteNr = int.Parse(f[i], m_nfi);
                    sat.Elevation = f[i + 1] == "" ? 0 : int.Parse(f[i + 1], m_nfi);
                    sat.Azimuth = f[i + 2] == "" ? 0 : int.Parse(f[i + 2], m_nfi);
                    sat.SignalNoiseRatio = f[i + 3] == "" ? 0 : int.Parse(f[i + 3], m_nfi);
                    sat.Type = eSystem;
                    m_lstSats.Add(sat);
                }
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.GSV; } }
        public int MessageNumber { get { return m_nMessageNumber; } }
        public int TotalNumberOfMessages { get { return m_nTotalMessages; } }
        public int TotalNumberOfSatsInView { get { return m_nSatsInView; } }
        public IEnumerable<IGNSSSatelliteInfo> SatelliteInfo { get { return m_lstSats; } }

        private int m_nMessageNumber, m_nTotalMessages, m_nSatsInView;
        private List<IGNSSSatelliteInfo> m_lstSats = new List<IGNSSSatelliteInfo>();
    }

    internal class RMCMessage : NMEAMessage, IRMCMessage
    {
        public RMCMessage(string strMsg) { Message = strMsg; }

        public static string MessageIdentifier { get { return "RMC"; } }

        public override bool IsValid(string strMsg)
        {
            try
            {
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                // Only the first six digits of the time are used, dropping fractions; a shorter
                // field becomes midnight.
                string strTime = f[1].Length >= 6 ? f[1].Substring(0, 6) : "000000";
                // Date and time are parsed together as ddMMyyHHmmss; a blank date gives the
                // current UTC time and ignores the time field.
                m_dtPositionTime = f[9] == "" ? DateTime.UtcNow : DateTime.ParseExact(f[9] + strTime, "ddMMyyHHmmss", null);
                m_bValid = f[2] == "A";
                m_dLatitude = ExtractPosition(f[3], f[4]);
                m_dLongitude = ExtractPosition(f[5], f[6]);
                // In the standard RMC layout index 7 is speed over ground in knots and index 8 the
                // true track.
                m_dSpeed = GGAMessage.ParseDouble(f[7]);
                m_dTrackTrue = GGAMessage.ParseDouble(f[8]);
                m_dMagVar = GGAMessage.ParseDouble(f[10]);
                // A westerly variation is negated: 3.1 with "W" is stored as -3.1.
                if (!double.IsNaN(m_dMagVar) && f[11] == "W") m_dMagVar = -m_dMagVar;
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.RMC; } }
        public bool Valid { get { return m_bValid; } }
        public double Longitude { get { return m_dLongitude; } }
        public double Latitude { get { return m_dLatitude; } }
        public DateTime PositionTime { get { return m_dtPositionTime; } }
        public double TrackTrue { get { return m_dTrackTrue; } }
        public double SpeedOverGround { get { return m_dSpeed; } }
        public double MagneticVariation { get { return m_dMagVar; } }

        private bool m_bValid;
        private double m_dLongitude = double.NaN, m_dLatitude = double.NaN, m_dTrackTrue = double.NaN, m_dSpeed = double.NaN, m_dMagVar = double.NaN;
        private DateTime m_dtPositionTime;
    }

    internal class VTGMessage : NMEAMessage, IVTGMessage
    {
        public VTGMessage(string strMsg) { Message = strMsg; }

        public static string MessageIdentifier { get { return "VTG"; } }

        public override bool IsValid(string strMsg)
        {
            try
            {
                string[] f = strMsg.Split(',', '*');
                if (!CheckMessageIdentifier(f[0], MessageIdentifier) || !CheckChecksum(strMsg, f[f.Length - 1]))
                    return false;
                // Index 1 is the true track and index 3 the magnetic track.
                m_dTrackTrue = GGAMessage.ParseDouble(f[1]);
                m_dTrackMag = GGAMessage.ParseDouble(f[3]);
                // Index 5 is the speed in knots in the standard VTG layout; the km/h value at
                // index 7 is not read.
                m_dSpeed = GGAMessage.ParseDouble(f[5]);
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        public override NMEAMessageType MessageType { get { return NMEAMessageType.VTG; } }
        public double TrackMag { get { return m_dTrackMag; } }
        public double TrackTrue { get { return m_dTrackTrue; } }
        public double SpeedOverGround { get { return m_dSpeed; } }

        private double m_dTrackMag = double.NaN, m_dTrackTrue = double.NaN, m_dSpeed = double.NaN;
    }
}
