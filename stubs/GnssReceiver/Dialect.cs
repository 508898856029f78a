// Part of the GNSS receiver stand-in: the command dialects of the receiver families (plain NMEA has none).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace GnssReceiver
{
    /// <summary>Plain NMEA receiver: streams and takes no commands.</summary>
    public class Dialect
    {
        public Receiver Receiver { get; internal set; }
        /// <summary>Settings the controller wrote, by name (upper case).</summary>
        public readonly Dictionary<string, string> Settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public int BatteryPercent = 80;
        public int SignalPercent = 75;

        /// <summary>Called once the receiver is made: the family's talker and sentences.</summary>
        public virtual void Attach() { }

        /// <summary>The answer to one command line, or null.</summary>
        public virtual string Answer(string line) { return null; }

        /// <summary>Takes raw bytes before they are split into lines (a modem's data mode); true when consumed.</summary>
        public virtual bool Raw(byte[] data, int count) { return false; }

        /// <summary>True when text without a line end is already a whole command.</summary>
        public virtual bool Complete(string pending) { return false; }

        protected static string Cut(string line, params string[] starts)
        {
            int best = -1;
            foreach (string s in starts)
            {
                int i = line.IndexOf(s, StringComparison.OrdinalIgnoreCase);
                if (i >= 0 && (best < 0 || i < best)) best = i;
            }
            return best < 0 ? null : line.Substring(best);
        }

        protected string Get(string name, string dflt) { string v; return Settings.TryGetValue(name, out v) ? v : dflt; }

        protected static int Int(string s, int dflt) { int v; return int.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : dflt; }

        /// <summary>Turns sentence output on or off ("GGA", "GSV" …; "ALL" for every kind).</summary>
        protected void Log(string kind, bool on)
        {
            kind = kind.ToUpperInvariant();
            if (kind == "ALL") { if (!on) Receiver.Sentences.Clear(); return; }
            Receiver.Sentences.Remove(kind);
            if (on) { Receiver.Sentences.Add(kind); Receiver.Streaming = true; }
        }
    }

    /// <summary>South/Stonex "SOUTH,…" text commands (binary frames are taken silently); answers "SOUTH,NAME,OK".</summary>
    public class SouthDialect : Dialect
    {
        public override string Answer(string line)
        {
            string c = Cut(line, "SOUTH,");
            if (c == null) return null;
            string[] p = c.Split(',');
            string name = p.Length > 1 ? p[1].ToUpperInvariant() : "";
            switch (name)
            {
                case "CSQ": return "SOUTH,CSQ," + (SignalPercent * 31 / 100) + ",99";
                case "IPSET":
                    Settings["IP"] = p.Length > 2 ? p[2] : ""; Settings["PORT"] = p.Length > 3 ? p[3] : ""; Settings["MOUNT"] = p.Length > 4 ? p[4] : "";
                    break;
                case "USER": Settings["USER"] = c.Substring(11); break;
                case "OPEN":
                    string[] up = Get("USER", ":").Split(new[] { ':' }, 2);
                    string ok = Receiver.ModemConnect(Get("IP", ""), Int(Get("PORT", ""), 0), Get("MOUNT", ""), up[0], up.Length > 1 ? up[1] : "") ? "OK" : "3";
                    return "SOUTH,OPEN," + ok;
                case "CLOSE": Receiver.ModemClose(); break;
            }
            return "SOUTH," + name + ",OK";
        }
    }

    /// <summary>Base of the "@…" dialects: GET answers with a value, SET stores, LOG/UNLOG switch sentences.</summary>
    public abstract class AtDialect : Dialect
    {
        /// <summary>The line with its checksum (XOR of the characters after the leading "@").</summary>
        protected static string Reply(string line)
        {
            int cs = 0;
            for (int i = 1; i < line.Length; i++) cs ^= line[i];
            return line + "*" + cs.ToString("X2");
        }

        protected virtual string Value(string name)
        {
            switch (name)
            {
                case "DEVICE.POWER_LEVEL": return BatteryPercent.ToString(CultureInfo.InvariantCulture);
                case "NETWORK.SIGNAL_LEVEL": return SignalPercent + "%";
                case "NETWORK.CSQ": return (SignalPercent * 31 / 100).ToString(CultureInfo.InvariantCulture);
                case "NETWORK.LOCAL_SP": return "Netz";
                case "NETWORK.STATUS": return "ONLINE";
            }
            return Get(name, "");
        }
    }

    /// <summary>Stonex/GeoMax "GET,…", "SET,…", "LOG,…", "UNLOGALL"; answers "@GNSS,CMD,NAME,OK[,value]*hh".</summary>
    public class GnssDialect : AtDialect
    {

        public override string Answer(string line)
        {
            string c = Cut(line, "GET,", "SET,", "LOG,", "UNLOGALL");
            if (c == null) return null;
            string[] p = c.Split(',');
            string cmd = p[0].ToUpperInvariant();
            string name = p.Length > 1 ? p[1].ToUpperInvariant() : "";
            switch (cmd)
            {
                case "UNLOGALL": Log("ALL", false); return Reply("@GNSS,UNLOGALL,OK");
                case "LOG": Log(name, true); return Reply("@GNSS,LOG," + name + ",OK");
                case "GET": return Reply("@GNSS,GET," + name + ",OK," + Value(name));
                case "SET":
                    Settings[name] = c.Length > 5 + p[1].Length ? c.Substring(5 + p[1].Length) : "";
                    if (name == "NETWORK.RECONNECT")
                    {
                        string[] up = Get("NETWORK.MOUNTPOINTUSERPASS", "|").Split(new[] { '|' }, 2);
                        Receiver.ModemConnect(Get("NETWORK.ADDR", ""), Int(Get("NETWORK.PORT", ""), 0), Get("NETWORK.MOUNTPOINT", ""), up[0], up.Length > 1 ? up[1] : "");
                    }
                    if (name == "NETWORK.DISCONNECT") Receiver.ModemClose();
                    return Reply("@GNSS,SET," + name + ",OK");
            }
            return null;
        }
    }

    /// <summary>South Galaxy "#sic,,get|set|log|unlog,…"; answers "@SIC,,CMD,NAME,OK[,value]*hh"; network.sourcetable and transportation.ntrip.sourcetable are followed by the caster's table.</summary>
    public class SicDialect : AtDialect
    {

        public override string Answer(string line)
        {
            string c = Cut(line, "#sic,,");
            if (c == null) return null;
            string[] p = c.Substring(6).Split(',');
            string cmd = p[0].ToUpperInvariant();
            string name = p.Length > 1 ? p[1].ToUpperInvariant() : "";
            string value = p.Length > 2 ? string.Join(",", p, 2, p.Length - 2) : "";
            switch (cmd)
            {
                case "UNLOG": Log(name, false); break;
                case "LOG": Log(name, true); break;
                case "GET":
                    string reply = Reply("@SIC,,GET," + name + ",OK," + Value(name));
                    // The source table (network. or transportation.ntrip.sourcetable) follows the reply: the modem fetches it from the caster set in network.addr/port.
                    if (!name.EndsWith(".SOURCETABLE")) return reply;
                    return reply + Receiver.NewLine + Receiver.SourceTable(Get("NETWORK.ADDR", ""), Int(Get("NETWORK.PORT", ""), 0));
                case "SET":
                    Settings[name] = value;
                    // allpara (…|ip|port|… from field 6) and transportation.ntrip.workpara (mode|ip|port|…) name the caster too.
                    int k = name == "NETWORK.ALLPARA" ? 6 : name == "TRANSPORTATION.NTRIP.WORKPARA" ? 1 : -1;
                    string[] w = value.Split('|');
                    if (k > 0 && w.Length > k + 1) { Settings["NETWORK.ADDR"] = w[k]; Settings["NETWORK.PORT"] = w[k + 1]; }
                    if (name == "NETWORK.INIT")
                    {
                        // allpara: ||||MODEGPRS|MODENTRIP|ip|port|mount|user:pass|apn|…
                        string[] a = Get("NETWORK.ALLPARA", "").Split('|');
                        if (a.Length > 9)
                        {
                            string[] up = a[9].Split(new[] { ':' }, 2);
                            Receiver.ModemConnect(a[6], Int(a[7], 0), a[8], up[0], up.Length > 1 ? up[1] : "");
                        }
                    }
                    if (name == "NETWORK.CLOSE") Receiver.ModemClose();
                    break;
                default: return null;
            }
            return Reply("@SIC,," + cmd + "," + name + ",OK");
        }
    }
}

namespace GnssReceiver
{
    /// <summary>Alrinor OWI "$PLEIQ,…"/"$PLEIS,…" (with checksum): echoed as "$PLEIR,…"; NMEA kinds switch
    /// with their rate field, BAT reports the battery in 0.1 V, NET 103 the caster's mount points; after PRT (caster) and NET,102 (mount point and login)
    /// the receiver's modem logs in to the caster.</summary>
    public class OwiDialect : Dialect
    {
        public static readonly string[] Kinds = { "GGA", "GGQ", "GSA", "GSV", "GST", "RMC", "LLQ" };

        public override void Attach()
        {
            Receiver.Talker = "GN";
            Receiver.Sentences.Clear();
            Receiver.Sentences.AddRange(new[] { "GGA", "GGQ", "GSA", "GSV" });
        }

        public override string Answer(string line)
        {
            string c = Cut(line, "$PLEIQ,", "$PLEIS,");
            if (c == null) return null;
            int star = c.IndexOf('*');
            string[] p = (star < 0 ? c : c.Substring(0, star)).Split(',');
            string cmd = p.Length > 1 ? p[1].ToUpperInvariant() : "";
            if (Array.IndexOf(Kinds, cmd) >= 0 && p.Length > 3) Log(cmd, p[3] != "0");
            if (p[0] == "$PLEIS" && p.Length > 2) Settings[cmd + "," + p[2]] = string.Join(",", p, 2, p.Length - 2);
            // PRT,100 names the caster (ip at 5, port at 6); NET,102 the mount point, password and user: the modem logs in.
            if (p[0] == "$PLEIS" && cmd == "NET" && p.Length > 8 && p[2] == "102")
            {
                string[] prt = Get("PRT,100", "").Split(',');
                if (prt.Length > 4) Receiver.ModemConnect(prt[3], Int(prt[4], 0), p[6], p[8], p[7]);
            }
            // NET,0,200,103 asks for the mount points: the modem fetches the source table from the caster of PRT,100.
            if (p[0] == "$PLEIQ" && cmd == "NET" && p.Length > 4 && p[4] == "103")
            {
                string[] prt = Get("PRT,100", "").Split(',');
                var mounts = new List<string>();
                if (prt.Length > 4)
                    foreach (string z in Receiver.SourceTable(prt[3], Int(prt[4], 0)).Split('\n'))
                        if (z.StartsWith("STR;")) mounts.Add(z.Split(';')[1]);
                return Nmea.Sentence("PLEIR,NET,0,103," + string.Join(",", mounts));
            }
            if (cmd == "BAT") return Nmea.Sentence("PLEIR,BAT,OK," + BatteryPercent + ",-1,0,0,1,1");
            p[0] = "PLEIR";
            return Nmea.Sentence(string.Join(",", p) + ",1.0.0F");
        }
    }
}

namespace GnssReceiver
{
    /// <summary>GREIS ("%id%set,…", "%%em,,nmea/{…}:1", "%%dm", "print,…", "out,,nmea/GGA"); replies "REnnn…"
    /// with the payload length in hex. Corrections arrive framed as ">>LLLc…" and are only kept.</summary>
    public class GreisDialect : Dialect
    {
        private static string Re(string payload) { return "RE" + payload.Length.ToString("X3") + payload; }

        public override string Answer(string line)
        {
            string c = Cut(line, "%", "print,", "out,");
            if (c == null) return null;
            string id = "";
            if (c.StartsWith("%"))
            {
                int e = c.IndexOf('%', 1);
                if (e < 0) return null;
                id = c.Substring(0, e + 1);
                c = c.Substring(e + 1);
            }
            if (c.StartsWith("print,"))
            {
                string par = c.Substring(6);
                string v = par.EndsWith("pwr/charge/level") ? BatteryPercent.ToString(CultureInfo.InvariantCulture) : Get(par, "");
                return Re(id + " " + v);
            }
            if (c.StartsWith("out,")) return Nmea.Epoch(Receiver, DateTime.UtcNow, new[] { "GGA" })[0];
            if (c.StartsWith("em,"))
            {
                int a = c.IndexOf('{'), b = c.IndexOf('}');
                if (a >= 0 && b > a) foreach (string k in c.Substring(a + 1, b - a - 1).Split(',')) Log(k, true);
            }
            else if (c.StartsWith("dm")) Log("ALL", false);
            else if (c.StartsWith("set,"))
            {
                int k = c.IndexOf(',', 4);
                if (k > 0) Settings[c.Substring(4, k - 4)] = c.Substring(k + 1);
            }
            return Re(id);
        }
    }
}

namespace GnssReceiver
{
    /// <summary>Altus ASCII commands ("setX, a, b", "lstX, …", "gdio" …): answered "$R: &lt;command&gt;" and the port
    /// prompt; setNMEAOutput switches the listed sentences ("none" stops them); "#BBFG"/"#BAFG" report the
    /// right/left battery as "@BB,capacity,charge,…,active"; "AT…" lines go to the APS3's G24 modem, whose data call
    /// (AT+MIPODM) passes the controller's bytes to the caster until "+++" or "SSSSSSSSSS".</summary>
    public class AltusDialect : Dialect
    {
        public string Prompt = "COM1>";

        public override void Attach() { Receiver.Streaming = false; }

        // The APS3's G24 modem behind the daisy chain: AT commands, a data call and a transparent socket (MIPODM).
        private bool _call, _dataMode, _chained;
        private string _tail = "";

        public override bool Raw(byte[] data, int count)
        {
            if (!_dataMode || !_chained) return false;
            // The escapes may come in pieces: look at the last bytes of data mode together.
            _tail += Encoding.ASCII.GetString(data, 0, count);
            if (_tail.Length > 64) _tail = _tail.Substring(_tail.Length - 64);
            if (_tail.Contains("+++")) { _dataMode = false; _tail = ""; Receiver.Send("OK"); return true; }
            // "SSSSSSSSSS" ends the daisy chain: the receiver takes commands again, the call keeps feeding it corrections.
            if (_tail.Contains("SSSSSSSSSS")) { _chained = false; _tail = ""; return false; }
            Receiver.ModemWrite(data, count);
            return true;
        }

        private string Modem(string at)
        {
            string nl = Receiver.NewLine, ok = nl + "OK";
            string u = at.ToUpperInvariant();
            if (u.StartsWith("AT+CGMR?")) return "+CGMR: G24" + ok;
            if (u.StartsWith("AT+CPIN?")) return "+CPIN: READY" + ok;
            if (u.StartsWith("AT+CSQ")) return "+CSQ: " + (SignalPercent * 31 / 100) + ",99" + ok;
            if (u.StartsWith("AT+COPS?")) return "+COPS: 0,0,\"Netz\"" + ok;
            if (u.StartsWith("AT+MIPCALL?")) return (_call ? "+MIPCALL: 1,10.0.0.2" : "+MIPCALL: 0") + ok;
            if (u.StartsWith("AT+MIPCALL=")) { _call = !u.StartsWith("AT+MIPCALL=0"); return "OK" + nl + "+MIPCALL: " + (_call ? "10.0.0.2" : "0"); }
            if (u.StartsWith("AT+MIPCLOSE?")) return (Receiver.ModemOnline ? "+MIPCLOSE: 1" : "+MIPCLOSE: 0") + ok;
            if (u.StartsWith("AT+MIPCLOSE=")) { Receiver.ModemClose(); return "OK"; }
            if (u.StartsWith("AT+MIPODM="))
            {
                // AT+MIPODM=1,8000,"host",port,0
                string[] a = at.Split(',');
                if (!_call || a.Length < 4 || !Receiver.ModemOpen(a[2].Trim('"'), Int(a[3], 0))) return "ERROR";
                _dataMode = true;
                return "+MIPODM: 1,1";
            }
            if (u.StartsWith("ATH")) { Receiver.ModemClose(); _call = false; }
            return "OK";
        }

        public override string Answer(string line)
        {
            string c = line.Trim();
            if (c.StartsWith("+++")) { c = c.Substring(3); if (c.Length == 0) return null; }
            if (c.StartsWith("AT", StringComparison.OrdinalIgnoreCase)) return Modem(c);
            int i0 = c.IndexOf('#');
            if (i0 >= 0)
            {
                string b = c.Substring(i0);
                if (b.StartsWith("#BBFG") || b.StartsWith("#BAFG"))
                    return "@" + b.Substring(1, 2) + ",6600," + (66 * BatteryPercent) + ",0,0,1";
                return null;
            }
            if (c.StartsWith("SSSS")) { _chained = false; return null; }
            if (c.Length == 0 || c.StartsWith("esoc", StringComparison.OrdinalIgnoreCase)) return null;
            foreach (char ch in c) if (ch < 32 || ch > 126) return null;
            string[] p = c.Split(',');
            for (int i = 0; i < p.Length; i++) p[i] = p[i].Trim();
            if (p[0].Equals("setNMEAOutput", StringComparison.OrdinalIgnoreCase) && p.Length > 3)
            {
                if (p[3].Equals("none", StringComparison.OrdinalIgnoreCase)) Log("ALL", false);
                else foreach (string k in p[3].Split('+')) Log(k, true);
            }
            // COM3 set to DC2,DC1 completes the daisy chain: the controller's line goes through to the modem.
            if (p[0].Equals("setDataInOut", StringComparison.OrdinalIgnoreCase) && p.Length > 2 && p[1] == "COM3" && p[2] == "DC2") _chained = true;
            if (p[0].StartsWith("set", StringComparison.OrdinalIgnoreCase)) Settings[p[0] + (p.Length > 1 ? "," + p[1] : "")] = c;
            return "$R: " + c + Receiver.NewLine + "  " + Prompt;
        }
    }
}
