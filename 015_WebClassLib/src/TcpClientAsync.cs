/*
 * ConnectByIp replaces any open connection, and the caller then calls RcvdMessage once to start a
 * read loop that re-arms itself after each block. The field client marks the connection in use;
 * Lost and CloseConnection clear it before closing, so a late callback from an old connection is
 * ignored. All reads share one 4096-byte buffer, and each block is copied out before
 * MessageReceived.
 */
using System;
using System.Net.Sockets;

namespace WebClassLib
{
    /// <summary>
    /// TCP connection to the caster: connects synchronously, then reads asynchronously and raises
    /// MessageReceived for every block. A failed connect or a lost connection raises ClientLost.
    /// </summary>
    public class TcpClientAsync : ITcpClient
    {
        private TcpClient client;
        private readonly byte[] buffer = new byte[4096];

        public event ConnectionLostEventHandler ClientLost;
        public event MessageReceivedEventHandler MessageReceived;
        public event ClientConnectedEventHandler ClientConnected;

        public bool IsConnect
        {
            get { TcpClient c = client; return c != null && c.Connected; }
        }

        public void ConnectByIp(string ip, int port)
        {
            // Closing the previous connection raises ClientLost for it before the new connect is
            // tried.
            CloseConnection();
            TcpClient c = new TcpClient();
            try
            {
                c.Connect(ip, port);
            }
            catch (Exception ex)
            {
                c.Close();
                // The sender is null here because no connection was set up, and client stays null.
                OnClientLost(null, ex.Message);
                return;
            }
            // client is set only after a successful connect, so IsConnect and SendMsg never see an
            // unconnected socket.
            client = c;
            if (ClientConnected != null) ClientConnected(c);
        }

        public void RcvdMessage()
        {
            TcpClient c = client;
            if (c == null || !c.Connected) return;
            try
            {
                // The TcpClient is passed as the async state, so ReadDone knows which connection
                // the data came from even after client has changed.
                c.GetStream().BeginRead(buffer, 0, buffer.Length, ReadDone, c);
            }
            catch (Exception ex)
            {
                Lost(c, ex.Message);
            }
        }

        private void ReadDone(IAsyncResult ar)
        {
            TcpClient c = (TcpClient)ar.AsyncState;
            int n;
            try
            {
                n = c.GetStream().EndRead(ar);
            }
            catch (Exception ex)
            {
                Lost(c, ex.Message);
                return;
            }
            // EndRead returns 0 when the remote side has closed the stream.
            if (n <= 0)
            {
                Lost(c, "connection closed by the caster");
                return;
            }
            // The block is copied because the shared buffer is overwritten by the next read.
            byte[] data = new byte[n];
            Array.Copy(buffer, data, n);
            if (MessageReceived != null) MessageReceived(c, data);
            // Reading goes on only while this is still the current connection. After
            // CloseConnection or a reconnect, the loop stops here.
            if (c == client) RcvdMessage();
        }

        public void SendMsg(byte[] data)
        {
            TcpClient c = client;
            if (c == null) return;
            try
            {
                c.GetStream().Write(data, 0, data.Length);
            }
            catch (Exception ex)
            {
                Lost(c, ex.Message);
            }
        }

        public void CloseConnection()
        {
            TcpClient c = client;
            client = null;
            if (c == null) return;
            c.Close();
            // ClientLost is raised even for a close the caller asked for.
            OnClientLost(c, "connection closed");
        }

        // Reports the loss once, and only for the connection still in use.
        private void Lost(TcpClient c, string info)
        {
            if (c != client) return;
            client = null;
            c.Close();
            OnClientLost(c, info);
        }

        private void OnClientLost(TcpClient c, string info)
        {
            if (ClientLost != null) ClientLost(c, info);
        }
    }
}
