/*
 * Delegate types for the NTRIP client and its TCP link: caster state changes and raw received
 * bytes, and connection events that carry the TcpClient they concern.
 */
using System.Net.Sockets;

namespace WebClassLib
{
    public delegate void GpsNtripAutoConnectEventHandler(int autoNum);
    public delegate void GpsNtripDataReceivedEventHandler(byte[] buffer);
    public delegate void GpsNtripStateChangedEventHandler(GPS_NTRIP_STATE ntripState);
    public delegate void ConnectionLostEventHandler(TcpClient tcpClient, string info);
    public delegate void MessageReceivedEventHandler(TcpClient tcpClient, byte[] buffer);
    public delegate void ClientConnectedEventHandler(TcpClient tcpClient);
}
