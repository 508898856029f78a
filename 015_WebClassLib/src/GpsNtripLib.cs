using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Net.Sockets;
using System.Threading;
using System.IO;

namespace WebClassLib
{
    public class GpsNtripLib:IGpsNtripLib
    {
        #region

       public bool IsConnect
       {
           // False when no client exists.
           get { return ItcpClient != null && ItcpClient.IsConnect; }
       }

       public GpsNtripInfo gpsNtripInfo { get; set; } 
       public bool AutoConnect { get; set; }

       public bool OnConnnecting { get; set; }

       public GPS_NTRIP_STATE StateOfNtrip { get; set; }

        #endregion
        #region

        public event GpsNtripAutoConnectEventHandler GpsNtripAutoConnect;
        public event GpsNtripDataReceivedEventHandler GpsNtripDataReceived;
        public event GpsNtripStateChangedEventHandler GpsNtripStateChanged;

        #endregion

        #region

        string received;
        private ITcpClient ItcpClient;
        #endregion
        #region
        public GpsNtripLib()
        {
            Initialize();
        }

        private void Initialize()
        {
            this.ItcpClient = new TcpClientAsync();
            this.ItcpClient.ClientLost += new ConnectionLostEventHandler(this.tcpClient_ClientLost);
            this.ItcpClient.MessageReceived += new MessageReceivedEventHandler(this.tcpClient_MessageReceived);
            this.ItcpClient.ClientConnected += new ClientConnectedEventHandler(this.ItcpClient_ClientConnected);
            this.gpsNtripInfo = new GpsNtripInfo();
        }

        private MountPoint[] AnalyzeMountPoint(string sourceTable)
        {
            List<MountPoint> pointList = new List<MountPoint>();
            try
            {
                // Takes the text from the first "STR" up to "ENDSOURCETABLE", and field 1 of each
                // ';'-separated line is the mount point name. A line with no ';' throws on fields[1].
                // The catch then ends the loop and keeps the points already added, so the empty
                // piece after the final newline does no harm.
                string table = sourceTable.Substring(sourceTable.IndexOf("STR"), sourceTable.IndexOf("ENDSOURCETABLE") - sourceTable.IndexOf("STR"));
                char[] split = new char[] { '\n' };
                foreach (var item in table.Split(split))
                {
                    split = new char[] { '\r', '\n' };
                    string line = item.Trim(split);
                    split = new char[] { ';' };
                    string[] fields = line.Split(split);
                    MountPoint point = new MountPoint() { SourcePoint = fields[1] };
                    pointList.Add(point);
                }
            }
            catch { }
            return pointList.ToArray();
        }

        public void Connect(object state)
        {
            this.OnConnnecting = true;
            if (this.ItcpClient == null)
            {
                this.ItcpClient = new TcpClientAsync();
            }
            this.ItcpClient.ConnectByIp(this.gpsNtripInfo.IPstring, this.gpsNtripInfo.Portname);
            this.ItcpClient.RcvdMessage();
            this.OnConnnecting = false;
        }

        public void DisConnect()
        {
            // AutoConnect is cleared before closing, so a ClientLost raised afterwards does not
            // queue a reconnect.
            this.AutoConnect = false;
            if (this.ItcpClient != null)
            {
                this.ItcpClient.CloseConnection();
            }
        }

        private string getGGA(double latitude, double longitude)
        {
            object[] args;
            // Degrees and decimal minutes, e.g. latitude 31.5 gives 31 and 30.0 and prints
            // "3130.0000", and longitude 121.25 prints "12115.0000". The hemisphere is always
            // written as N and E.
            args = new object[] {DateTime.Now,
            Math.Floor(latitude), (latitude-Math.Floor(latitude))*60,  Math.Floor(longitude),  (longitude-Math.Floor(longitude))*60};
            string message = string.Format("$GPGGA,{0:HHmmss.ff},{1:00}{2:00.0000},N,{3:000}{4:00.0000},E,5,07,1.3,22.63,M,0.00,M,02,0000", args);
            return EncryptionString.GetXOR(message, false);
        }
        private string getMessge(string point, string user, string strGGA)
        {
            // A null point requests "GET /", which asks for the source table. A null user leaves
            // the Basic authorization value empty.
            return string.Format("GET /{0}  HTTP/1.1 \r\nUser-Agent: NTRIP GNSSInternetRadio/1.4.11\r\nAccept: */*\r\nAuthorization: Basic {1}\r\n\r\n", point, user);
        }

        private void tcpClient_ClientLost(TcpClient tcpClient, string info)
        {
            this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.DISCONNECT);
            this.ReConnect();
        }

        private void ItcpClient_ClientConnected(TcpClient tcpClient)
        {
            this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.CONNECT);
        }

        protected void OnGpsNtripAutoConnect(int autoNum)
        {
            if (this.GpsNtripAutoConnect != null)
            {
                this.GpsNtripAutoConnect(autoNum);
            }
        }

        protected void OnGpsNtripDataReceived(byte[] buffer)
        {
            if (this.GpsNtripDataReceived != null)
            {
                this.GpsNtripDataReceived(buffer);
            }
        }

        protected void OnGpsNtripStateChanged(GPS_NTRIP_STATE ntripState)
        {
            if (this.GpsNtripStateChanged != null)
            {
                // The state is stored in gpsNtripInfo only when a handler is subscribed.
                gpsNtripInfo.ntripState = ntripState;
                this.GpsNtripStateChanged(gpsNtripInfo.ntripState);
            }
        }
        /// <summary>
        /// 分析数据
        /// </summary>
        /// <param name="msg"></param>
        private void ParseMessage(string msg)
        {
            try
            {
                // Chunks build up in received until a marker appears. Only a full source table or an
                // "ICY 200 OK" clears it, so other data stays and is reported as RECEIVE on every
                // chunk.
                this.received += msg;
                // The source table is tested first and needs both markers, so a table split across
                // chunks is parsed only once its end has arrived.
                if (received.Contains("SOURCETABLE 200 OK") && received.Contains("ENDSOURCETABLE"))
                {
                    this.gpsNtripInfo.MountPointArray = AnalyzeMountPoint(received);
                    // A caster answers a login to a mount point it does not serve with its source table.
                    string point = gpsNtripInfo.SelectedPoint;
                    bool unknown = !string.IsNullOrEmpty(point) && !Array.Exists(gpsNtripInfo.MountPointArray, p => p.SourcePoint == point);
                    this.OnGpsNtripStateChanged(unknown ? GPS_NTRIP_STATE.MOUNTPOINT_ERR : GPS_NTRIP_STATE.GETMOUNTPOINT_END);
                    this.received = "";
                }
                else if (received.Contains("ICY 200 OK"))
                {
                    this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.LOGIN);
                    this.received = "";
                }
                else if (received.Contains("401 Unauthorized"))
                {
                    this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.GpsNtripServerLoginError);
                    this.received = "";
                }
                else if (!string.IsNullOrEmpty(received))
                {
                    this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.RECEIVE);
                }
            }
            catch (Exception)
            {
                this.OnGpsNtripStateChanged(GPS_NTRIP_STATE.PARSE_EXCEPTION);
            }
        }
        /// <summary>
        /// Returns null when the file does not exist or on any error.
        /// </summary>
        public static string ReadFromFile(string filename)
        {
            try
            {
                if (File.Exists(filename))
                {
                    StringBuilder stringBuilder = new StringBuilder();
                    StreamReader streamReader = new StreamReader(File.OpenRead(filename));
                    if (streamReader.Peek() != 0)
                        stringBuilder.Append(streamReader.ReadToEnd());
                    streamReader.Close();
                    return stringBuilder.ToString();
                }
                return null;
            }
            catch { }
            return null;
        }

        private void ReConnect()
        {
            // OnConnnecting keeps a lost-connection event from queuing a second Connect while one
            // is still running. Connect ignores the thread-pool state argument.
            if (this.AutoConnect && !this.OnConnnecting)
            {
                ThreadPool.QueueUserWorkItem(this.Connect);
            }
        }

        /// <summary>
        /// 发送nrip登录命令
        /// </summary>
        /// <returns></returns>
        public void SendGetLogin()
        {
            // Connects synchronously on the caller's thread when no connection is open.
            if (!this.IsConnect)
            {
                this.Connect(null);
            }
            string point = gpsNtripInfo.SelectedPoint;
            string id = gpsNtripInfo.Username + ":" + gpsNtripInfo.Password;
            // The credentials go through the system ANSI code page before Base64, e.g. "a:b"
            // becomes "YTpi".
            id = Convert.ToBase64String(Encoding.Default.GetBytes(id));
            this.SendMsg(this.getMessge(point, id, null));
        }

        /// <summary>
        /// 发送nrip请求命令
        /// </summary>
        /// <returns></returns>
        public void SendGetMountPoint()
        {
            if (!this.IsConnect)
            {
                this.Connect(null);
            }
            this.SendMsg(this.getMessge(null, null, null));
        }
        public void SendGGA(string gga)
        {
        }

        public void SendGGAString(double latitude, double longitude)
        {
            this.SendMsg(this.getGGA(latitude, longitude));
        }

        public void SendMsg(string data)
        {
            // Data is dropped without notice when not connected.
            if (this.IsConnect)
            {
                this.ItcpClient.SendMsg(Encoding.Default.GetBytes(data));
            }
        }

        public bool SetPara(string ip, int port, string user, string pwd, string selectMP, bool autoReconnect)
        {
            GpsNtripInfo oldGpsInfo = this.gpsNtripInfo;
            try
            {
                AutoConnect = autoReconnect;
                gpsNtripInfo.IPstring = ip;
                gpsNtripInfo.Portname = port;
                gpsNtripInfo.Username = user;
                gpsNtripInfo.Password = pwd;
                gpsNtripInfo.SelectedPoint = selectMP;
                return true;
            }
            catch(Exception)
            {
                gpsNtripInfo = oldGpsInfo;
                return false;
            }
        }

        public void Start()
        {
            this.SendGetLogin();
        }

        public void Stop()
        {
        }

        private void tcpClient_MessageReceived(TcpClient tcpClient, byte[] buffer)
        {
            // ASCII decoding turns bytes above 0x7F into '?', but the raw buffer is forwarded
            // unchanged before parsing.
            gpsNtripInfo.RcvdString = Encoding.ASCII.GetString(buffer, 0, buffer.Length);
            this.OnGpsNtripDataReceived(buffer);
            this.ParseMessage(gpsNtripInfo.RcvdString);
        }

        /// <summary>
        /// Appends to the file, creating its directory first, and every exception is swallowed.
        /// </summary>
        public static void WriteToFile(string data, string filename)
        {
            try
            {
                string path = System.IO.Path.GetDirectoryName(filename);
                if (!string.IsNullOrEmpty(path) && !Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                StreamWriter myWrite = File.AppendText(filename);
                myWrite.Write(data);
                myWrite.Flush();
                myWrite.Close();
            }
            catch { }
        }
        ~GpsNtripLib()
        {
        }
        #endregion
    }
}
