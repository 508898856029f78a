// Part of the GNSS receiver stand-in: builds the NMEA sentences of one epoch for the position it is given.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace GnssReceiver
{
    public static class Nmea
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        /// <summary>"$" + body + "*" + XOR checksum of body.</summary>
        public static string Sentence(string body)
        {
            int cs = 0;
            foreach (char c in body) cs ^= c;
            return "$" + body + "*" + cs.ToString("X2");
        }

        public static string Lat(double deg)
        {
            double a = Math.Abs(deg); int d = (int)a;
            return d.ToString("00") + ((a - d) * 60).ToString("00.0000000", Inv) + "," + (deg >= 0 ? "N" : "S");
        }

        public static string Lon(double deg)
        {
            double a = Math.Abs(deg); int d = (int)a;
            return d.ToString("000") + ((a - d) * 60).ToString("00.0000000", Inv) + "," + (deg >= 0 ? "E" : "W");
        }

        private static string F(double v, string fmt) { return v.ToString(fmt, Inv); }

        /// <summary>The sentences of one epoch, in the order a receiver sends them.</summary>
        public static List<string> Epoch(Receiver r, DateTime utc, IEnumerable<string> kinds)
        {
            string t = utc.ToString("HHmmss.ff", Inv);
            string date = utc.ToString("ddMMyy", Inv);
            string tk = r.Talker;
            var list = new List<string>();
            foreach (string kind in kinds)
            {
                switch (kind)
                {
                    case "GGA":
                        list.Add(Sentence(tk + "GGA," + t + "," + Lat(r.Latitude) + "," + Lon(r.Longitude) + "," + r.Quality + "," +
                            r.Satellites.ToString("00") + "," + F(r.Hdop, "0.0") + "," + F(r.Height, "0.000") + ",M," + F(r.Undulation, "0.000") +
                            ",M," + (r.Quality >= 2 ? F(r.CorrectionAge, "0.0") : "") + "," + (r.Quality >= 2 ? r.Station : "")));
                        break;
                    case "GSA":
                        var ids = new StringBuilder();
                        // The satellite IDs here are made up (2, 5, 8 and so on), one for each of
                        // the first Satellites slots, and the rest of the 12 fields are left
                        // empty. A real receiver would list the satellites it actually uses in the
                        // fix.
                        for (int i = 0; i < 12; i++) ids.Append(i < r.Satellites ? (i * 3 + 2).ToString("00") : "").Append(',');
                        list.Add(Sentence(tk + "GSA,A,3," + ids + F(r.Pdop, "0.0") + "," + F(r.Hdop, "0.0") + "," + F(r.Vdop, "0.0")));
                        break;
                    case "GSV":
                        int n = r.Satellites, msgs = (n + 3) / 4;
                        for (int m = 0; m < msgs; m++)
                        {
                            var sb = new StringBuilder(tk + "GSV," + msgs + "," + (m + 1) + "," + n.ToString("00"));
                            for (int i = m * 4; i < Math.Min(n, m * 4 + 4); i++)
                                sb.Append(",").Append((i * 3 + 2).ToString("00")).Append(",").Append((15 + i * 7) % 90)
                                  .Append(",").Append(((i * 45) % 360).ToString("000")).Append(",").Append(35 + i % 15);
                            list.Add(Sentence(sb.ToString()));
                        }
                        break;
                    case "GST":
                        list.Add(Sentence(tk + "GST," + t + ",0.5," + F(r.SigmaLat, "0.000") + "," + F(r.SigmaLon, "0.000") + ",0.0," +
                            F(r.SigmaLat, "0.000") + "," + F(r.SigmaLon, "0.000") + "," + F(r.SigmaHeight, "0.000")));
                        break;
                    case "RMC":
                        // This always reports status A with speed and course at 0.0, whatever
                        // position is set. A real receiver reports its actual motion here.
                        list.Add(Sentence(tk + "RMC," + t + ",A," + Lat(r.Latitude) + "," + Lon(r.Longitude) + ",0.0,0.0," + date + ",,,D"));
                        break;
                    case "GGQ":
                        list.Add(Sentence(tk + "GGQ," + t + "," + utc.ToString("MMddyy", Inv) + "," + Lat(r.Latitude) + "," + Lon(r.Longitude) + "," +
                            (r.Quality == 4 ? 3 : r.Quality == 5 ? 2 : Math.Min(r.Quality, 1)) + "," + r.Satellites.ToString("00") + "," +
                            F(Math.Sqrt(r.SigmaLat * r.SigmaLat + r.SigmaLon * r.SigmaLon + r.SigmaHeight * r.SigmaHeight), "0.000") + "," +
                            F(r.Height, "0.000") + ",M"));
                        break;
                    case "LLQ":
                        list.Add(Sentence(tk + "LLQ," + t + "," + date + ",0.0000,M,0.0000,M," +
                            (r.Quality == 4 ? 3 : r.Quality == 5 ? 2 : Math.Min(r.Quality, 1)) + "," + r.Satellites.ToString("00") + "," +
                            F(Math.Sqrt(r.SigmaLat * r.SigmaLat + r.SigmaLon * r.SigmaLon), "0.000") + "," + F(r.Height, "0.000") + ",M"));
                        break;
                }
            }
            return list;
        }
    }
}
