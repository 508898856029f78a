// Stand-in for the Alrinor GNSS antenna with its Novatel receiver board, as the Zeno GNSS engine
// talks to it: ASCII commands ended by CR LF are answered "<OK" or "<ERROR:...", binary logs
// (sync AA 44 12, 28-byte header, CRC-32) carry the antenna type and the best position, NMEA
// sentences the positions. RTCM 3 frames (preamble D3) after INTERFACEMODE are taken as
// corrections: from then on the position is an RTK fixed solution.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using System.Threading;

namespace ZenoReceiver
{
    public class Receiver
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        private FileStream stream;
        private Thread reader, logger;
        private volatile bool running;
        private readonly object writeLock = new object();
        private readonly HashSet<string> logs = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly List<string> commands = new List<string>();

        /// <summary>Antenna code the board reports (GNSSAntennaCode: GG02plus 0x6C, GG03 0x83, GS0506 0x5A).</summary>
        public byte AntennaCode = 0x83;
        public double Latitude = 47.26543210;
        public double Longitude = 11.39321098;
        public double Height = 574.250;
        public double CutOffAngle = double.NaN;
        public string InterfaceMode = "NONE";
        public int CorrectionBytes;

        public string[] Commands
        {
            get { lock (commands) return commands.ToArray(); }
        }

        public bool RtkFixed
        {
            get { return CorrectionBytes > 0 && InterfaceMode != "NONE"; }
        }

        /// <summary>Opens the receiver's end of the pty pair and starts answering.</summary>
        public void Start(string ptyPath)
        {
            stream = new FileStream(ptyPath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
            running = true;
            reader = new Thread(ReadLoop) { IsBackground = true };
            reader.Start();
            logger = new Thread(LogLoop) { IsBackground = true };
            logger.Start();
        }

        public void Stop()
        {
            running = false;
            try { stream.Close(); } catch (Exception) { }
        }

        private void ReadLoop()
        {
            List<byte> data = new List<byte>();
            byte[] buffer = new byte[512];
            while (running)
            {
                int n;
                try { n = stream.Read(buffer, 0, buffer.Length); }
                catch (Exception) { break; }
                if (n <= 0) { Thread.Sleep(10); continue; }
                for (int i = 0; i < n; i++) data.Add(buffer[i]);
                while (TakeOne(data)) { }
            }
        }

        private bool TakeOne(List<byte> data)
        {
            if (data.Count == 0) return false;
            if (data[0] == 0xD3)
            {
                if (data.Count < 3) return false;
                int length = ((data[1] & 0x03) << 8) | data[2];
                if (data.Count < length + 6) return false;
                data.RemoveRange(0, length + 6);
                // The RTCM 3 CRC is never checked here, and any counted bytes make RtkFixed true
                // at once. A real receiver reaches a fixed solution only from valid corrections,
                // and only after some time.
                if (InterfaceMode != "NONE") CorrectionBytes += length + 6;
                return true;
            }
            int end = data.IndexOf((byte)'\n');
            if (end < 0) return false;
            string line = Encoding.ASCII.GetString(data.GetRange(0, end).ToArray()).Trim();
            data.RemoveRange(0, end + 1);
            if (line.Length > 0) Command(line);
            return true;
        }

        private void Command(string line)
        {
            lock (commands) commands.Add(line);
            string[] w = line.ToUpperInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            switch (w[0])
            {
                case "UNLOGALL":
                    lock (logs) logs.Clear();
                    Reply("<OK");
                    break;
                case "LOG":
                    if (w.Length >= 3 && w[1] == "ANTENNATYPEB" && w[2] == "ONCE")
                        Send(Binary(0x47B, new byte[] { AntennaCode, 0, 0, 0 }));
                    else if (w.Length >= 3)
                    {
                        lock (logs) logs.Add(w[1]);
                        Reply("<OK");
                    }
                    else Reply("<ERROR:Invalid Message ID");
                    break;
                case "UNLOG":
                    bool removed;
                    lock (logs) removed = w.Length > 1 && logs.Remove(w[1]);
                    Reply(removed ? "<OK" : "<ERROR:Message not logged");
                    break;
                case "ECUTOFF":
                    double angle;
                    if (w.Length > 1 && double.TryParse(w[1], NumberStyles.Float, Inv, out angle) && angle >= -5 && angle <= 90)
                    {
                        CutOffAngle = angle;
                        Reply("<OK");
                    }
                    else Reply("<ERROR:Parameter out of range");
                    break;
                case "INTERFACEMODE":
                    InterfaceMode = w.Length > 1 ? w[1] : "NONE";
                    if (InterfaceMode == "NONE") CorrectionBytes = 0;
                    Reply("<OK");
                    break;
                // Here RESET only clears the logs and answers at once; on the Novatel board it
                // restarts the receiver.
                case "RESET":
                    lock (logs) logs.Clear();
                    Reply("<OK");
                    break;
                default:
                    Reply("<ERROR:Invalid Command");
                    break;
            }
        }

        /// <summary>Once a second: every log the controller asked for.</summary>
        private void LogLoop()
        {
            while (running)
            {
                Thread.Sleep(1000);
                string[] active;
                lock (logs) { active = new string[logs.Count]; logs.CopyTo(active); }
                DateTime now = DateTime.UtcNow;
                foreach (string log in active)
                {
                    if (log == "BESTPOSB") Send(Binary(0x2A, BestPosBody()));
                    else if (log == "GPGGA") Reply(Gga(now));
                    else if (log == "GPGSA") Reply(Sentence("GPGSA,A,3,02,05,12,15,24,25,29,,,,,,1.8,0.9,1.5"));
                    else if (log == "GPRMC") Reply(Rmc(now));
                    else if (log == "GPGGQ") Reply(Ggq(now));
                }
            }
        }

        private string Gga(DateTime t)
        {
            return Sentence(string.Format(Inv, "GPGGA,{0:HHmmss.ff},{1},{2},{3},{4},{5},08,0.9,{6:0.000},M,47.120,M,{7},{8}",
                t, Deg(Latitude, 2), Latitude < 0 ? "S" : "N", Deg(Longitude, 3), Longitude < 0 ? "W" : "E",
                RtkFixed ? 4 : 1, Height, RtkFixed ? "1.0" : "", RtkFixed ? "0000" : ""));
        }

        /// <summary>Position with its 3D coordinate quality (the BESTPOS deviations): 3 RTK fixed, 1 navigated.</summary>
        private string Ggq(DateTime t)
        {
            return Sentence(string.Format(Inv, "GPGGQ,{0:HHmmss.ff},{0:MMddyy},{1},{2},{3},{4},{5},08,{6:0.000},{7:0.000},M",
                t, Deg(Latitude, 2), Latitude < 0 ? "S" : "N", Deg(Longitude, 3), Longitude < 0 ? "W" : "E",
                RtkFixed ? 3 : 1, (RtkFixed ? 0.01 : 1.5) * Math.Sqrt(6), Height));
        }

        private string Rmc(DateTime t)
        {
            return Sentence(string.Format(Inv, "GPRMC,{0:HHmmss.ff},A,{1},{2},{3},{4},0.0,0.0,{0:ddMMyy},,",
                t, Deg(Latitude, 2), Latitude < 0 ? "S" : "N", Deg(Longitude, 3), Longitude < 0 ? "W" : "E"));
        }

        private static string Deg(double value, int digits)
        {
            value = Math.Abs(value);
            int deg = (int)value;
            double min = (value - deg) * 60.0;
            return deg.ToString(new string('0', digits), Inv) + min.ToString("00.000000", Inv);
        }

        public static string Sentence(string body)
        {
            int cs = 0;
            foreach (char c in body) cs ^= c;
            return "$" + body + "*" + cs.ToString("X2", Inv);
        }

        private byte[] BestPosBody()
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw = new BinaryWriter(ms);
            bw.Write(0u);                              // solution computed
            bw.Write(RtkFixed ? 50u : 16u);            // NARROW_INT or SINGLE
            bw.Write(Latitude); bw.Write(Longitude); bw.Write(Height);
            bw.Write(47.12f); bw.Write(61u);           // undulation, WGS84
            float sd = RtkFixed ? 0.01f : 1.5f;
            bw.Write(sd); bw.Write(sd); bw.Write(sd * 2);
            bw.Write(Encoding.ASCII.GetBytes("0000"));
            bw.Write(RtkFixed ? 1.0f : 0f); bw.Write(0f);
            bw.Write((byte)10); bw.Write((byte)8); bw.Write((byte)8); bw.Write((byte)0);
            bw.Write(0u);
            return ms.ToArray();
        }

        /// <summary>A binary log: 28-byte header, body, CRC-32 over both.</summary>
        public static byte[] Binary(ushort id, byte[] body)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter bw = new BinaryWriter(ms);
            bw.Write(new byte[] { 0xAA, 0x44, 0x12, 28 });
            bw.Write(id); bw.Write((byte)0); bw.Write((byte)0x20);
            bw.Write((ushort)body.Length); bw.Write((ushort)0); bw.Write((byte)0); bw.Write((byte)180);
            TimeSpan gps = DateTime.UtcNow - new DateTime(1980, 1, 6);
            bw.Write((ushort)(gps.Days / 7));
            bw.Write((uint)((gps.TotalMilliseconds) % (7 * 86400000.0)));
            bw.Write(0u); bw.Write((ushort)0); bw.Write((ushort)1);
            bw.Write(body);
            byte[] msg = ms.ToArray();
            bw.Write(Crc32(msg, msg.Length));
            return ms.ToArray();
        }

        public static uint Crc32(byte[] data, int length)
        {
            uint crc = 0;
            for (int i = 0; i < length; i++)
            {
                uint t = (crc ^ data[i]) & 0xFF;
                for (int j = 0; j < 8; j++) t = (t & 1) != 0 ? (t >> 1) ^ 0xEDB88320u : t >> 1;
                crc = ((crc >> 8) & 0x00FFFFFF) ^ t;
            }
            return crc;
        }

        private void Reply(string line) { Send(Encoding.ASCII.GetBytes(line + "\r\n")); }

        private void Send(byte[] bytes)
        {
            lock (writeLock)
            {
                try { stream.Write(bytes, 0, bytes.Length); stream.Flush(); }
                catch (Exception) { }
            }
        }
    }
}
