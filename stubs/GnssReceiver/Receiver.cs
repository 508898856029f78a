// Stand-in for a GNSS receiver: streams NMEA epochs for the position it is given over a stream (the far end
// of a socat pseudo-terminal, or a TCP connection that the Bluetooth stand-in of stubs/InTheHand opens),
// hands every command line to the family's dialect and writes its answer back, and keeps every byte it
// received (commands and RTK corrections). A dialect may open the receiver's own internet link to an NTRIP
// caster; the corrections it gets are kept in ModemCorrections.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace GnssReceiver
{
    public class Receiver : IDisposable
    {
        // Position and quality figures of the epochs sent.
        public double Latitude = 48.1173, Longitude = 11.5166667, Height = 545.4, Undulation = 46.9;
        public int Quality = 4, Satellites = 9;
        public double Hdop = 0.9, Pdop = 1.6, Vdop = 1.3, SigmaLat = 0.012, SigmaLon = 0.016, SigmaHeight = 0.025;
        public double CorrectionAge = 1.0;
        public string Station = "0031", Talker = "GP";
        /// <summary>Line end of everything sent; the drivers split lines on the platform's line end.</summary>
        public string NewLine = Environment.NewLine;
        public int IntervalMs = 250;
        /// <summary>Sentence kinds sent each epoch while Streaming is on.</summary>
        public readonly List<string> Sentences = new List<string> { "GGA", "GSA", "GSV", "GST" };
        private volatile bool _streaming = true;
        public bool Streaming { get { return _streaming; } set { _streaming = value; } }
        /// <summary>Extra proprietary lines sent with each epoch (e.g. tilt or battery lines), built by the dialect.</summary>
        public Func<Receiver, IEnumerable<string>> ExtraLines;

        public readonly Dialect Dialect;
        private Stream _stream;
        private readonly TcpListener _listener;
        private readonly object _writeLock = new object();
        private readonly MemoryStream _received = new MemoryStream();
        private readonly MemoryStream _modem = new MemoryStream();
        private readonly List<string> _commands = new List<string>();
        private volatile bool _running = true;
        private TcpClient _modemClient;

        private Receiver(Dialect dialect) { Dialect = dialect ?? new Dialect(); Dialect.Receiver = this; Dialect.Attach(); }

        /// <summary>Serves the far end of a pseudo-terminal (a path from socat).</summary>
        public static Receiver OnPty(string path, Dialect dialect)
        {
            var r = new Receiver(dialect);
            r.Run(new FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1));
            return r;
        }

        public int Port { get { return ((IPEndPoint)_listener.LocalEndpoint).Port; } }

        private Receiver(Dialect dialect, TcpListener l) : this(dialect) { _listener = l; }

        /// <summary>Listens on 127.0.0.1 (a free port); each connection the Bluetooth stand-in opens is served in turn.</summary>
        public static Receiver Listening(Dialect dialect)
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            var r = new Receiver(dialect, l);
            var t = new Thread(() =>
            {
                try
                {
                    while (r._running)
                    {
                        TcpClient c = l.AcceptTcpClient();
                        r.Serve(c.GetStream());
                        c.Close();
                    }
                }
                catch (Exception) { }
            }) { IsBackground = true };
            t.Start();
            return r;
        }

        /// <summary>The value of INTHEHAND_BLUETOOTH_DEVICES for this receiver.</summary>
        public string BluetoothSetting(string address, string name) { return address + "|" + Port + "|" + name; }

        private void Run(Stream s)
        {
            new Thread(() => Serve(s)) { IsBackground = true }.Start();
        }

        private void Serve(Stream s)
        {
            _stream = s;
            var streamer = new Thread(() => Stream_(s)) { IsBackground = true };
            streamer.Start();
            var line = new List<byte>();
            var buf = new byte[4096];
            try
            {
                while (_running)
                {
                    int n = s.Read(buf, 0, buf.Length);
                    if (n <= 0) break;
                    lock (_received) _received.Write(buf, 0, n);
                    if (Dialect.Raw(buf, n)) continue;
                    for (int i = 0; i < n; i++)
                    {
                        byte b = buf[i];
                        if (b == 13 || b == 10)
                        {
                            if (line.Count > 0) Command(Encoding.ASCII.GetString(line.ToArray()));
                            line.Clear();
                        }
                        else if (line.Count < 8192) line.Add(b);
                    }
                    string rest = Encoding.ASCII.GetString(line.ToArray());
                    if (Dialect.Complete(rest)) { line.Clear(); Command(rest); }
                }
            }
            catch (Exception) { }
            if (_stream == s) _stream = null;
        }

        private void Command(string line)
        {
            lock (_commands) _commands.Add(line);
            string answer = Dialect.Answer(line);
            if (!string.IsNullOrEmpty(answer)) Send(answer);
        }

        private void Stream_(Stream s)
        {
            while (_running && _stream == s)
            {
                try
                {
                    if (Streaming)
                    {
                        var lines = Nmea.Epoch(this, DateTime.UtcNow, Sentences.ToArray());
                        if (ExtraLines != null) lines.AddRange(ExtraLines(this));
                        Send(string.Join(NewLine, lines.ToArray()));
                    }
                }
                catch (Exception) { return; }
                Thread.Sleep(IntervalMs);
            }
        }

        /// <summary>Writes text (a line end is added) to the controller.</summary>
        public void Send(string text) { SendBytes(Encoding.ASCII.GetBytes(text + NewLine)); }

        public void SendBytes(byte[] data)
        {
            Stream s = _stream;
            if (s == null) return;
            lock (_writeLock) { s.Write(data, 0, data.Length); s.Flush(); }
        }

        /// <summary>Every byte received from the controller so far.</summary>
        public byte[] Received { get { lock (_received) return _received.ToArray(); } }
        public string[] Commands { get { lock (_commands) return _commands.ToArray(); } }
        /// <summary>Corrections the receiver's own modem got from the caster.</summary>
        public byte[] ModemCorrections { get { lock (_modem) return _modem.ToArray(); } }

        /// <summary>The receiver's own internet link: NTRIP 1.0 login; with a mount point the corrections are
        /// kept, without one the source table is passed on to the controller.</summary>
        public bool ModemConnect(string host, int port, string mount, string user, string password)
        {
            ModemClose();
            try
            {
                var c = new TcpClient();
                c.Connect(host, port);
                var ns = c.GetStream();
                string req = "GET /" + mount + " HTTP/1.0\r\nUser-Agent: NTRIP GnssReceiver\r\n" +
                    (string.IsNullOrEmpty(user) ? "" : "Authorization: Basic " + Convert.ToBase64String(Encoding.ASCII.GetBytes(user + ":" + password)) + "\r\n") + "\r\n";
                byte[] r = Encoding.ASCII.GetBytes(req);
                ns.Write(r, 0, r.Length);
                _modemClient = c;
                bool table = string.IsNullOrEmpty(mount);
                var head = new StringBuilder();
                int b;
                while (!head.ToString().EndsWith("\r\n") && (b = ns.ReadByte()) >= 0) head.Append((char)b);
                string status = head.ToString();
                if (table) Send(status.TrimEnd());
                if (!table && !status.StartsWith("ICY 200")) { ModemClose(); return false; }
                new Thread(() =>
                {
                    var buf = new byte[4096];
                    try
                    {
                        int n;
                        while ((n = ns.Read(buf, 0, buf.Length)) > 0)
                        {
                            if (table) { var d = new byte[n]; Array.Copy(buf, d, n); SendBytes(d); }
                            else lock (_modem) _modem.Write(buf, 0, n);
                        }
                    }
                    catch (Exception) { }
                }) { IsBackground = true }.Start();
                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>The caster's source table, fetched by the receiver's modem (an NTRIP request without a mount point).</summary>
        public string SourceTable(string host, int port)
        {
            try
            {
                using (var c = new TcpClient(host, port))
                {
                    byte[] r = Encoding.ASCII.GetBytes("GET / HTTP/1.0\r\nUser-Agent: NTRIP GnssReceiver\r\n\r\n");
                    c.GetStream().Write(r, 0, r.Length);
                    return new StreamReader(c.GetStream(), Encoding.ASCII).ReadToEnd();
                }
            }
            catch (Exception) { return ""; }
        }

        /// <summary>The modem's transparent socket (a data call): what the controller sends goes to host:port;
        /// the first answer line comes back to the controller, the data after it are kept as corrections.</summary>
        public bool ModemOpen(string host, int port)
        {
            ModemClose();
            try
            {
                var c = new TcpClient();
                c.Connect(host, port);
                _modemClient = c;
                var ns = c.GetStream();
                new Thread(() =>
                {
                    var head = new StringBuilder();
                    int b;
                    try
                    {
                        while (!head.ToString().EndsWith("\r\n") && (b = ns.ReadByte()) >= 0) head.Append((char)b);
                        Send(head.ToString().TrimEnd());
                        var buf = new byte[4096];
                        int n;
                        while ((n = ns.Read(buf, 0, buf.Length)) > 0) lock (_modem) _modem.Write(buf, 0, n);
                    }
                    catch (Exception) { }
                }) { IsBackground = true }.Start();
                return true;
            }
            catch (Exception) { return false; }
        }

        public void ModemWrite(byte[] data, int count)
        {
            TcpClient c = _modemClient;
            if (c != null) try { c.GetStream().Write(data, 0, count); } catch (Exception) { }
        }

        public void ModemClose()
        {
            if (_modemClient != null) { try { _modemClient.Close(); } catch (Exception) { } _modemClient = null; }
        }

        public bool ModemOnline { get { return _modemClient != null && _modemClient.Connected; } }

        public void Dispose()
        {
            _running = false;
            ModemClose();
            if (_listener != null) _listener.Stop();
            Stream s = _stream;
            if (s != null) try { s.Close(); } catch (Exception) { }
        }
    }
}
