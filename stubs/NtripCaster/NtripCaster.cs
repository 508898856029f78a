// Stand-in for an NTRIP caster (NTRIP 1.0 over TCP): serves its source table, checks the Basic
// credentials, streams the correction bytes it is given to the clients of a mount point and records
// the GGA lines they send. Listens on a loopback address only.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace NtripCaster
{
    public class Caster
    {
        private readonly TcpListener listener;
        private readonly List<KeyValuePair<string, NetworkStream>> clients = new List<KeyValuePair<string, NetworkStream>>();
        private readonly List<string> ggaLines = new List<string>();

        public string User { get; set; }
        public string Password { get; set; }
        public List<string> MountPoints { get; private set; }

        /// <summary>Port 0 takes a free port; Port tells which one after Start.</summary>
        public Caster(string address, int port)
        {
            IPAddress ip = IPAddress.Parse(address);
            if (!IPAddress.IsLoopback(ip)) throw new ArgumentException("the caster binds a loopback address only", "address");
            listener = new TcpListener(ip, port);
            MountPoints = new List<string>();
        }

        public int Port
        {
            get { return ((IPEndPoint)listener.LocalEndpoint).Port; }
        }

        public string[] GgaLines
        {
            get { lock (ggaLines) return ggaLines.ToArray(); }
        }

        public void Start()
        {
            listener.Start();
            new Thread(AcceptLoop) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Stop();
            lock (clients)
            {
                foreach (var c in clients) c.Value.Close();
                clients.Clear();
            }
        }

        /// <summary>Sends the bytes to every client logged in to the mount point.</summary>
        public void SendCorrections(string mountPoint, byte[] data)
        {
            lock (clients)
            {
                foreach (var c in clients.ToArray())
                {
                    if (c.Key != mountPoint) continue;
                    try { c.Value.Write(data, 0, data.Length); }
                    catch (Exception) { clients.Remove(c); }
                }
            }
        }

        private void AcceptLoop()
        {
            try
            {
                while (true)
                {
                    TcpClient c = listener.AcceptTcpClient();
                    new Thread(() => Serve(c)) { IsBackground = true }.Start();
                }
            }
            catch (Exception) { }
        }

        private void Serve(TcpClient tcp)
        {
            NetworkStream stream = tcp.GetStream();
            try
            {
                string request = ReadRequest(stream);
                string[] first = request.Split('\n')[0].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                string mount = first.Length > 1 ? first[1].TrimStart('/') : "";
                if (!MountPoints.Contains(mount))
                {
                    // The source table reply carries no Server or Content-Length header, where an
                    // NTRIP 1.0 caster sends both.
                    Write(stream, "SOURCETABLE 200 OK\r\nContent-Type: text/plain\r\n\r\n" + SourceTable());
                    tcp.Close();
                    return;
                }
                string expected = "Authorization: Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(User + ":" + Password));
                // The header must match character for character: "Authorization" and "Basic" in
                // this casing, one space after the colon and nothing after the credentials. HTTP
                // treats header names without regard to case, so a client that writes them another
                // way gets 401 here.
                if (request.IndexOf(expected + "\n", StringComparison.Ordinal) < 0)
                {
                    Write(stream, "HTTP/1.0 401 Unauthorized\r\n\r\n");
                    tcp.Close();
                    return;
                }
                Write(stream, "ICY 200 OK\r\n");
                lock (clients) clients.Add(new KeyValuePair<string, NetworkStream>(mount, stream));
                RecordGga(stream);
            }
            catch (Exception) { }
            tcp.Close();
        }

        private string SourceTable()
        {
            StringBuilder sb = new StringBuilder();
            foreach (string m in MountPoints)
            {
                sb.AppendFormat("STR;{0};{0};RTCM 3.2;;2;GPS+GLO;;DEU;0.00;0.00;1;0;NtripCaster;none;B;N;0;\r\n", m);
            }
            return sb.Append("ENDSOURCETABLE\r\n").ToString();
        }

        // Reads the request up to the blank line that ends its header; lines may end with CR LF or LF
        // alone (a controller under Mono writes Environment.NewLine), and come back ending with LF.
        private static string ReadRequest(NetworkStream stream)
        {
            StringBuilder sb = new StringBuilder();
            while (!sb.ToString().Replace("\r\n", "\n").Contains("\n\n"))
            {
                int b = stream.ReadByte();
                if (b < 0) break;
                sb.Append((char)b);
            }
            return sb.ToString().Replace("\r\n", "\n");
        }

        private void RecordGga(NetworkStream stream)
        {
            StringBuilder line = new StringBuilder();
            int b;
            while ((b = stream.ReadByte()) >= 0)
            {
                if (b != '\n') { line.Append((char)b); continue; }
                string s = line.ToString().Trim();
                line.Length = 0;
                if (s.StartsWith("$") && s.Contains("GGA")) lock (ggaLines) ggaLines.Add(s);
            }
        }

        private static void Write(NetworkStream stream, string text)
        {
            byte[] data = Encoding.ASCII.GetBytes(text);
            stream.Write(data, 0, data.Length);
        }
    }
}
