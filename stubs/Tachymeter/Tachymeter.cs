// Stand-in for a total station (the instrument at the other end of 009's serial or TCP link).
// It answers each protocol family's requests the way 009's drivers write and read them:
//   GeoCOM  "\n%R1Q,<code>:<args>\r\n" -> "%R1P,0,0:<RC>,<values>\r\n" (angles in radians)
//   GSI     "GET/M/WI21/WI22/WI31", "SET/...", "PASSWORD", "POSIT/A/.." -> GSI-16 ("*") or GSI-8 blocks, "?"
//   Sokkia  Chr(17) / Chr(0) -> "<dist mm 8><V 7> <Hz 7>", other commands -> ACK
//   Selvatro <cmd><BCC><ETX>[CR LF] -> ACK Chr(6)"006" and "?"/"<" records (GTS/CTS) or "Q" records (GPT/PS)
//   Geodimeter "RGD"/"TG" -> "0\r\n<Hz>\r\n<V>\r\n<dist>\r\n>"
//   Zeiss   "FMS"/"FW1" -> "A", "B" -> record with D/Hz/V at fixed columns; ELTA "SM0/ M0n;", "S14" -> record, "B", "Q"
// Hz and V are set in gon, the slope distance in metres.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace NorbeTia.StandIn
{
    public enum Protokoll { GeoCOM, GSI, Sokkia, Selvatro, Geodimeter, Zeiss }

    public sealed class Tachymeter : IDisposable
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        private const char ETX = '\u0003', ACK = '\u0006';
        private readonly List<Stream> _links = new List<Stream>();
        private TcpListener _listener;
        private Process _socat;
        private volatile bool _stop;
        private bool _zuletzt_nur_Winkel;
        private bool _elta_nur_Winkel, _elta_Modus_neu;
        private string _elta_Anzeige;

        public Tachymeter(Protokoll protokoll) { Protokoll = protokoll; }

        public Protokoll Protokoll { get; }
        /// <summary>Horizontal direction in gon.</summary>
        public double Hz { get; set; } = 123.4567;
        /// <summary>Zenith angle in gon.</summary>
        public double V { get; set; } = 99.45;
        /// <summary>Slope distance in metres, prism constant and ppm already applied.</summary>
        public double Strecke { get; set; } = 25.432;
        public double Ppm { get; set; } = 12;
        /// <summary>The instrument's prisms by GeoCOM type (0, 1, …): name and constant in metres.</summary>
        public List<(string Name, double Konstante)> Prismen { get; } = new List<(string, double)>
            { ("Alrinor Circ Prism", 0), ("Alrinor Mini Prism", -0.0175), ("Alrinor Refl Tape", 0.0344), ("Alrinor 360 Prism", 0.0231) };
        /// <summary>Type of the selected prism (GeoCOM BAP_SetPrismType sets it).</summary>
        public int Prismentyp { get; set; } = 1;
        /// <summary>Constant of the selected prism.</summary>
        public double Prismenkonstante
        {
            get => Prismen[Prismentyp].Konstante;
            set => Prismen[Prismentyp] = (Prismen[Prismentyp].Name, value);
        }
        /// <summary>Cross and length inclination in radians.</summary>
        public double Querneigung { get; set; } = 0.00002;
        public double Längsneigung { get; set; } = -0.00001;
        /// <summary>Locked on the prism (GeoCOM AUT_LockIn sets it, turning clears it).</summary>
        public bool Eingeloggt { get; set; }
        /// <summary>ATR switched on (GeoCOM AUT_SetATRStatus sets it).</summary>
        public bool Atr { get; set; }
        /// <summary>GSI blocks with 16 digits ("*" prefix) or with 8 digits.</summary>
        public bool Gsi16 { get; set; } = true;
        /// <summary>Selvatro frames end with ETX only (CTS) instead of ETX CR LF.</summary>
        public bool EtxOhneCrLf { get; set; }
        /// <summary>When set, a measuring request is answered with this text instead of a measurement.</summary>
        public string Fehlerantwort { get; set; }
        /// <summary>When set, a measuring request drops the link (TCP reset).</summary>
        public bool Verbindung_abbrechen { get; set; }
        /// <summary>Every request received, as text without its line end.</summary>
        public List<string> Anfragen { get; } = new List<string>();

        // ---------------------------------------------------------------- links
        public void StartTcp(int port = 50000)
        {
            // The port may still be held by another stand-in for a while: wait up to 30 s for it.
            var sw = Stopwatch.StartNew();
            while (true)
            {
                _listener = new TcpListener(IPAddress.Loopback, port);
                _listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, true);
                try { _listener.Start(); break; }
                catch (SocketException) when (sw.ElapsedMilliseconds < 30000) { Thread.Sleep(200); }
            }
            new Thread(() =>
            {
                while (!_stop)
                {
                    TcpClient c;
                    try { c = _listener.AcceptTcpClient(); } catch { return; }
                    c.NoDelay = true;
                    var s = c.GetStream();
                    lock (_links) _links.Add(s);
                    new Thread(() => Lesen(s, c.Client)) { IsBackground = true }.Start();
                }
            }) { IsBackground = true }.Start();
        }

        /// <summary>Makes a pseudo-terminal pair with socat; the program opens <paramref name="Port"/>.</summary>
        public void StartSeriell(string Port)
        {
            string geraet = Port + ".geraet";
            foreach (var f in new[] { Port, geraet }) if (File.Exists(f)) File.Delete(f);
            _socat = Process.Start(new ProcessStartInfo("socat",
                $"pty,raw,echo=0,link={Port} pty,raw,echo=0,link={geraet}") { UseShellExecute = false });
            var sw = Stopwatch.StartNew();
            while (!(File.Exists(Port) && File.Exists(geraet)) && sw.ElapsedMilliseconds < 5000) Thread.Sleep(20);
            var s = new FileStream(geraet, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
            lock (_links) _links.Add(s);
            new Thread(() => Lesen(s, null)) { IsBackground = true }.Start();
        }

        /// <summary>The instrument's key that sends the current measurement unasked (T/DI "ALL", Zeiss trigger).</summary>
        public void Taste_drücken()
        {
            string block = (Protokoll == Protokoll.Zeiss ? Zeiss_Datensatz() : W8("110001", 1) + Gsi_Block(true, true, true)) + "\r\n";
            lock (_links) foreach (var s in _links) Schreiben(s, block);
        }

        public void Dispose()
        {
            _stop = true;
            try { _listener?.Stop(); } catch { }
            lock (_links) { foreach (var s in _links) try { s.Dispose(); } catch { } _links.Clear(); }
            try { if (_socat != null && !_socat.HasExited) _socat.Kill(); } catch { }
        }

        private void Lesen(Stream s, Socket socket)
        {
            var frame = new StringBuilder();
            var buf = new byte[256];
            try
            {
                while (!_stop)
                {
                    int n = s.Read(buf, 0, buf.Length);
                    if (n <= 0) break;
                    for (int i = 0; i < n; i++)
                    {
                        char c = (char)buf[i];
                        bool ende = c == '\n' || (c == ETX && Protokoll == Protokoll.Selvatro);
                        if (!ende) { if (c != '\r') frame.Append(c); continue; }
                        string anfrage = frame.ToString();
                        frame.Clear();
                        if (anfrage.Length == 0) continue;
                        lock (Anfragen) Anfragen.Add(anfrage);
                        if (Verbindung_abbrechen && Misst(anfrage) && socket != null)
                        {
                            socket.LingerState = new LingerOption(true, 0);
                            socket.Close();
                            return;
                        }
                        var antworten = Antworten(anfrage);
                        for (int k = 0; k < antworten.Count; k++)
                        {
                            if (k > 0) Thread.Sleep(300);
                            Schreiben(s, antworten[k]);
                        }
                    }
                }
            }
            catch (IOException) { }
            catch (ObjectDisposedException) { }
        }

        private static void Schreiben(Stream s, string text)
        {
            var b = Encoding.ASCII.GetBytes(text);
            try { s.Write(b, 0, b.Length); s.Flush(); } catch { }
        }

        private bool Misst(string a)
            => a.StartsWith("%R1Q,17017") || a.StartsWith("%R1Q,2003:1") || a.StartsWith("GET/") || a == "\u0011" || a == "\u0011\u0011"
               || a.StartsWith("C") || a == "RGD" || a == "B" || a == "FMS" || a == "FW1";

        // ---------------------------------------------------------------- answers
        /// <summary>The frames (with their ends) the instrument sends back for one request; none for a request it does not answer.</summary>
        public List<string> Antworten(string a)
        {
            var r = new List<string>();
            if (a.StartsWith("%R1Q,")) { r.Add(GeoCOM(a.Substring(5)) + "\r\n"); return r; }
            switch (Protokoll)
            {
                case Protokoll.GSI: Gsi(a, r); break;
                case Protokoll.Sokkia: Sokkia(a, r); break;
                case Protokoll.Selvatro: Selvatro(a, r); break;
                case Protokoll.Geodimeter: Geodimeter(a, r); break;
                case Protokoll.Zeiss: Zeiss(a, r); break;
            }
            return r;
        }

        private static double Rad(double gon) => gon * Math.PI / 200;
        private static double Gon(double rad) => rad * 200 / Math.PI;
        private static string F(double x) => x.ToString("0.##########", Inv);

        private string GeoCOM(string anfrage)
        {
            int dp = anfrage.IndexOf(':');
            string code = dp < 0 ? anfrage : anfrage.Substring(0, dp);
            string[] arg = dp < 0 ? new string[0] : anfrage.Substring(dp + 1).Split(',');
            string hzv = F(Rad(Hz)) + "," + F(Rad(V));
            string Ok(string werte = null) => "%R1P,0,0:0" + (werte == null ? "" : "," + werte);
            switch (code)
            {
                case "17017": // BAP_MeasDistanceAngle
                    return Fehlerantwort ?? Ok(hzv + "," + F(Strecke) + "," + arg[0]);
                case "2003": // TMC_GetAngle1: Hz, V, accuracy, time, cross and length incline ...
                    if (arg.Length > 0 && arg[0] == "1" && Fehlerantwort != null) return Fehlerantwort;
                    return Ok(hzv + ",0.00001,0," + F(Querneigung) + "," + F(Längsneigung) + ",0.00001,0,0");
                case "2107": return Ok(hzv);                      // TMC_GetAngle5
                case "2108": return Ok(hzv + "," + F(Strecke));   // TMC_GetSimpleMea
                case "9027":                                      // AUT_MakePositioning
                    Hz = Gon(double.Parse(arg[0], Inv)); V = Gon(double.Parse(arg[1], Inv));
                    Eingeloggt = false;
                    return Ok();
                case "9013": Eingeloggt = true; return Ok();       // AUT_LockIn
                case "2151": return Ok(F(Ppm));
                case "2029": return Ok("0.658," + F(1013.25) + ",20,20"); // TMC_GetAtmCorr
                case "17009": return Ok(Prismentyp.ToString(Inv)); // BAP_GetPrismType
                case "17008":                                     // BAP_SetPrismType
                    if (int.Parse(arg[0], Inv) >= Prismen.Count) return "%R1P,0,0:1";
                    Prismentyp = int.Parse(arg[0], Inv); return Ok();
                case "17023":                                     // BAP_GetPrismDef: no such type gives GRC_IVPARAM
                    int typ = int.Parse(arg[0], Inv);
                    return typ < Prismen.Count ? Ok("\"" + Prismen[typ].Name + "\"," + F(Prismen[typ].Konstante) + ",0") : "%R1P,0,0:1";
                case "6021": return Ok(Eingeloggt ? "1" : "0");   // MOT_ReadLockStatus
                case "5039": return Ok("85,1,1");                 // CSV_CheckPower
                case "18005": Atr = arg[0] == "1"; return Ok();   // AUT_SetATRStatus
                case "18006": return Ok(Atr ? "1" : "0");         // AUT_GetATRStatus
                case "18008": case "1058": case "5042": case "2026": return Ok("0");
                default: return Ok();
            }
        }

        /// <summary>GSI block: 16 digits with "*" or 8 digits; angles in 1/100000 gon, distance in 1/10 mm (16) or mm (8).</summary>
        private string Gsi_Block(bool hz, bool v, bool s)
        {
            int n = Gsi16 ? 16 : 8;
            string W(string wi, long wert) => wi + (wert < 0 ? "-" : "+") + Math.Abs(wert).ToString(new string('0', n), Inv) + " ";
            var b = new StringBuilder(Gsi16 ? "*" : "");
            if (hz) b.Append(W("21.324", (long)Math.Round(Hz * 100000)));
            if (v) b.Append(W("22.324", (long)Math.Round(V * 100000)));
            if (s) b.Append(Gsi16 ? W("31..06", (long)Math.Round(Strecke * 10000)) : W("31..00", (long)Math.Round(Strecke * 1000)));
            return b.ToString();
        }

        private void Gsi(string a, List<string> r)
        {
            if (a.StartsWith("GET/M/WI21/WI22/WI31")) r.Add((Fehlerantwort ?? Gsi_Block(true, true, true)) + "\r\n");
            else if (a.StartsWith("GET/M/WI21/WI22") || a.StartsWith("GET//WI21/WI22")) r.Add((Fehlerantwort ?? Gsi_Block(true, true, false)) + "\r\n");
            else if (a.StartsWith("GET//WI22")) r.Add(Gsi_Block(false, true, false) + "\r\n");
            else if (a == "u") r.Add((Fehlerantwort ?? W8("110001", 1) + Gsi_Block(true, true, true)) + "\r\n");   // TC1x00: with point number
            else if (a == "p") r.Add((Fehlerantwort ?? Gsi_Block(true, true, false)) + "\r\n");
            else if (a.StartsWith("POSIT/A/"))
            {
                var t = a.Substring(8).Split('/');
                Hz = double.Parse(t[0], Inv); V = double.Parse(t[1], Inv);
                r.Add("?\r\n");
            }
            else if (a.StartsWith("SET/") || a == "PASSWORD") r.Add("?\r\n");
        }

        private static string W8(string wi, long wert) => wi + "+" + wert.ToString("00000000", Inv) + " ";

        private void Sokkia(string a, List<string> r)
        {
            string Satz(double s) => ((long)Math.Round(s * 1000)).ToString("00000000", Inv)
                                     + ((long)Math.Round(V * 10000)).ToString("0000000", Inv) + " "
                                     + ((long)Math.Round(Hz * 10000)).ToString("0000000", Inv);
            if (a == "\u0011" || a == "\u0011\u0011") r.Add((Fehlerantwort ?? Satz(Strecke)) + "\r\n");
            else if (a == "\u0000") r.Add((Fehlerantwort ?? Satz(0)) + "\r\n");
            else if (a == "*PG") r.Add("=1*PG0," + F(Prismenkonstante * 1000) + ",51.10!\r\n");
            else if (a == "*PA") r.Add("PA1,0,1.5305,0.4680\r\n");
            else if (a.StartsWith("*SJ3")) { r.Add(ACK + "\r\n"); r.Add("OK\r\n"); }
            else if (a == "\u0012") { }
            else r.Add(ACK + "\r\n");
        }

        private static string Bcc(string msg)
        {
            int x = 0;
            foreach (char c in msg) x ^= c;
            return x.ToString("000", Inv);
        }

        private void Selvatro(string a, List<string> r)
        {
            if (a.Length < 4 || a[0] == ACK || a[0] == '\u0002') return;   // ACK of the program, STX requests
            string befehl = a.Substring(0, a.Length - 3);
            string ende = EtxOhneCrLf ? ETX.ToString() : ETX + "\r\n";
            string Rahmen(string t) => t + Bcc(t) + ende;
            string ack = ACK + "006" + ende;
            if (a.Substring(a.Length - 3) != Bcc(befehl)) { r.Add("\u0015" + "021" + ende); return; }   // NAK
            string hz7 = ((long)Math.Round(Hz * 10000)).ToString("0000000", Inv);
            string v7 = ((long)Math.Round(V * 10000)).ToString("0000000", Inv);
            switch (befehl)
            {
                case "Z34": case "Z32": case "ZB0": case "ZB1": _zuletzt_nur_Winkel = false; r.Add(ack); break;
                case "Z10": _zuletzt_nur_Winkel = true; r.Add(ack); break;
                case "C":   // Anzeige abholen (GTS/CTS/GPT9000)
                    r.Add(ack);
                    r.Add(Fehlerantwort ?? (_zuletzt_nur_Winkel
                        ? Rahmen("<" + v7 + "+" + hz7 + "d")
                        : Rahmen("?+" + ((long)Math.Round(Strecke * 1000)).ToString("00000000", Inv) + "m" + v7 + "+" + hz7 + "d")));
                    break;
                case "C10":  // GPT/PS: distance and angles
                    r.Add(ack);
                    r.Add(Fehlerantwort ?? Rahmen("Q" + ((long)Math.Round(Strecke * 10000)).ToString("0000000000", Inv) + "m"
                        + ((long)Math.Round(V * 100000)).ToString("00000000", Inv) + ((long)Math.Round(Hz * 100000)).ToString("000000000", Inv) + "g"));
                    break;
                case "C30":  // GPT/PS: angles
                    r.Add(ack);
                    r.Add(Rahmen("Q" + ((long)Math.Round(V * 100000)).ToString("00000000", Inv) + ((long)Math.Round(Hz * 100000)).ToString("000000000", Inv) + "000000g"));
                    break;
                case "ZBA0": case "ZBA1": break;   // read by nobody
                default: r.Add(ack); break;
            }
        }

        private void Geodimeter(string a, List<string> r)
        {
            if (a == "RGD")
                r.Add(Fehlerantwort ?? ("0\r\n" + Hz.ToString("0.0000", Inv) + "\r\n" + V.ToString("0.0000", Inv) + "\r\n" + Strecke.ToString("0.000", Inv) + "\r\n>"));
            else if (a == "TG") r.Add("0\r\n>");
            else if (a.StartsWith("WG,27=")) Hz = double.Parse(a.Substring(6), Inv);
        }

        /// <summary>Record with "D" at column 37 (distance 39-50), "Hz" at 52 (54-66), "V" at 68 (70-78).</summary>
        private string Zeiss_Datensatz()
        {
            var b = new StringBuilder("For M5|Adr 00001|PI1      NorbeTia 1".PadRight(36));
            b.Append("D ").Append(Strecke.ToString("0.000", Inv).PadLeft(12)).Append(' ');
            b.Append("Hz").Append(Hz.ToString("0.0000", Inv).PadLeft(13)).Append(' ');
            b.Append("V ").Append(V.ToString("0.0000", Inv).PadLeft(9)).Append(" |");
            return b.ToString();
        }

        /// <summary>ELTA record: distance in columns 17-26, Hz 28-37, V 39-48; angles only: "Hz1" at 5, Hz 13-22, V 24-33.</summary>
        private string Elta_Datensatz()
        {
            string W(double x, string f) => x.ToString(f, Inv).PadLeft(10);
            return _elta_nur_Winkel ? "0001" + "Hz1 V1".PadRight(8) + W(Hz, "0.0000") + " " + W(V, "0.0000")
                                    : "0001" + " D  Hz  V".PadRight(12) + W(Strecke, "0.000") + " " + W(Hz, "0.0000") + " " + W(V, "0.0000");
        }

        private void Zeiss(string a, List<string> r)
        {
            if (a == "FMS" || a == "FW1") { r.Add("M\r\n"); r.Add("A\r\n"); }
            // ELTA: "SM0/ M01;" measures distance and angles, "SM0/ M02;" angles only; the S14 key right after it
            // switches the display to that mode, the next one measures and sends the record; B sends it again, Q clears it.
            else if (a.StartsWith("SM0/ M0")) { _elta_nur_Winkel = a.StartsWith("SM0/ M02"); _elta_Modus_neu = true; r.Add(a + "\r\n"); }
            else if (a == "S14")
            {
                r.Add(a + "\r\n");
                if (_elta_Modus_neu) _elta_Modus_neu = false;
                else r.Add((_elta_Anzeige = Fehlerantwort ?? Elta_Datensatz()) + "\r\n");
            }
            else if (a == "Q") _elta_Anzeige = null;
            else if (a == "B") r.Add((Fehlerantwort ?? _elta_Anzeige ?? Zeiss_Datensatz()) + "\r\n");
            else if (a.StartsWith("!Khz")) { Hz = double.Parse(a.Substring(4).Replace("|", " ").Trim().Split(' ')[0], Inv); r.Add("\r\n"); }
        }

        // ---------------------------------------------------------------- program
        /// <summary>Tachymeter &lt;GeoCOM|GSI|Sokkia|Selvatro|Geodimeter|Zeiss&gt; [--tcp PORT] [--seriell PFAD] [--hz GON] [--v GON] [--s M]</summary>
        public static void Main(string[] args)
        {
            var t = new Tachymeter((Protokoll)Enum.Parse(typeof(Protokoll), args[0], true));
            for (int i = 1; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--tcp": t.StartTcp(int.Parse(args[i + 1])); break;
                    case "--seriell": t.StartSeriell(args[i + 1]); break;
                    case "--hz": t.Hz = double.Parse(args[i + 1], Inv); break;
                    case "--v": t.V = double.Parse(args[i + 1], Inv); break;
                    case "--s": t.Strecke = double.Parse(args[i + 1], Inv); break;
                }
            }
            Console.WriteLine($"Tachymeter ({t.Protokoll}) bereit: Hz {t.Hz} gon, V {t.V} gon, S {t.Strecke} m. Enter beendet, T löst aus.");
            string z;
            while ((z = Console.ReadLine()) != null && z.Trim().ToUpper() != "")
                if (z.Trim().ToUpper() == "T") t.Taste_drücken();
            t.Dispose();
        }
    }
}
