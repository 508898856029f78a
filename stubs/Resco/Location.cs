// Stand-in for Resco.Location.GPS.GpsDevice: reads NMEA 0183 sentences from a serial port (the port
// given to Create, else the one named by the environment variable GPS_PORT, baud rate GPS_BAUD or
// 4800) on a background thread and keeps the last position (GGA) and satellites in view (GSV/GGA).
using System;
using System.Globalization;
using System.IO.Ports;
using System.Threading;

namespace Resco.Location.GPS
{
    public class GpsPosition
    {
        public double Latitude { get; internal set; }
        public double Longitude { get; internal set; }
        public double Altitude { get; internal set; }
        public int FixQuality { get; internal set; }
        public int SatellitesInSolution { get; internal set; }
        public DateTime Time { get; internal set; }
    }

    public class GpsDevice : IDisposable
    {
        private readonly string _port;
        private readonly int _baud;
        private SerialPort _serial;
        private Thread _reader;
        private volatile bool _running;

        private GpsDevice(string port, int baud) { _port = port; _baud = baud; }

        public static GpsDevice Create() { return Create(Environment.GetEnvironmentVariable("GPS_PORT")); }
        public static GpsDevice Create(string portName)
        {
            int baud;
            if (!int.TryParse(Environment.GetEnvironmentVariable("GPS_BAUD"), out baud)) baud = 4800;
            return new GpsDevice(portName, baud);
        }

        /// <summary>Last position with a fix, or Nothing before the first fix.</summary>
        public GpsPosition Position { get; private set; }
        public int SatellitesInView { get; private set; }
        public bool IsRunning { get { return _running; } }

        public void Start()
        {
            if (_running) return;
            if (string.IsNullOrEmpty(_port)) throw new InvalidOperationException("No GPS port given (GPS_PORT).");
            _serial = new SerialPort(_port, _baud) { ReadTimeout = 500, NewLine = "\n" };
            _serial.Open();
            _running = true;
            _reader = new Thread(ReadLoop) { IsBackground = true, Name = "GpsDevice" };
            _reader.Start();
        }

        public void Stop()
        {
            _running = false;
            var s = _serial; _serial = null;
            if (s != null) try { s.Close(); } catch (Exception) { }
            if (_reader != null && _reader != Thread.CurrentThread) _reader.Join(1000);
            _reader = null;
        }

        public void Dispose() { Stop(); }

        private void ReadLoop()
        {
            while (_running)
            {
                string line;
                try { line = _serial.ReadLine(); }
                catch (TimeoutException) { continue; }
                catch (Exception) { if (!_running) break; Thread.Sleep(100); continue; }
                try { Parse(line.Trim()); } catch (Exception) { }
            }
        }

        /// <summary>Takes one NMEA sentence; a bad checksum or malformed field leaves the state as it is.</summary>
        internal void Parse(string sentence)
        {
            if (!sentence.StartsWith("$")) return;
            int star = sentence.IndexOf('*');
            string body = star > 0 ? sentence.Substring(1, star - 1) : sentence.Substring(1);
            if (star > 0 && sentence.Length >= star + 3)
            {
                int sum = 0; foreach (char c in body) sum ^= c;
                if (!string.Equals(sum.ToString("X2"), sentence.Substring(star + 1, 2), StringComparison.OrdinalIgnoreCase)) return;
            }
            var f = body.Split(',');
            if (f[0].Length < 5) return;
            string type = f[0].Substring(f[0].Length - 3);
            var inv = CultureInfo.InvariantCulture;
            if (type == "GGA" && f.Length > 9)
            {
                int q; int.TryParse(f[6], out q);
                int sats; int.TryParse(f[7], out sats);
                if (q > 0 && f[2].Length > 0 && f[4].Length > 0)
                {
                    var p = new GpsPosition
                    {
                        Latitude = Degrees(f[2], 2) * (f[3] == "S" ? -1 : 1),
                        Longitude = Degrees(f[4], 3) * (f[5] == "W" ? -1 : 1),
                        Altitude = f[9].Length > 0 ? double.Parse(f[9], inv) : 0,
                        FixQuality = q,
                        SatellitesInSolution = sats,
                        Time = DateTime.UtcNow
                    };
                    Position = p;
                }
                if (sats > SatellitesInView) SatellitesInView = sats;
            }
            else if (type == "GSV" && f.Length > 3)
            {
                int n; if (int.TryParse(f[3], out n)) SatellitesInView = n;
            }
        }

        private static double Degrees(string v, int degDigits)
        {
            double deg = double.Parse(v.Substring(0, degDigits), CultureInfo.InvariantCulture);
            double min = double.Parse(v.Substring(degDigits), CultureInfo.InvariantCulture);
            return deg + min / 60.0;
        }
    }
}
