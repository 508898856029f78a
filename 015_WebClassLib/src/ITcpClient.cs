/*
 * A TCP link to one host. ConnectByIp opens it, RcvdMessage starts reading, and the events report
 * the connection, received blocks and loss.
 */
namespace WebClassLib
{
    public interface ITcpClient
    {
        bool IsConnect { get; }
        event ConnectionLostEventHandler ClientLost;
        event MessageReceivedEventHandler MessageReceived;
        event ClientConnectedEventHandler ClientConnected;
        void ConnectByIp(string ip, int port);
        void RcvdMessage();
        void SendMsg(byte[] data);
        void CloseConnection();
    }
}
