Imports System.Net
Imports System.Net.Sockets
Imports NorbeTia.Schnittstellen
Imports Xunit

''' <summary>
''' Binding to port 0 lets the system pick a free port, which is then read from LocalEndpoint.
''' </summary>
Public Class TcpTests

    ' TCP/IP: open, send, receive and close against a peer on 127.0.0.1.
    <Fact>
    Public Sub Öffnen_Senden_Empfangen_Schließen()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim peer As New Gegenstelle("OK" & vbCr)
        Dim t = peer.Starte(Function() listener.AcceptTcpClient().GetStream())
        Dim tcp As New Schnittstelle_TCP_IP
        Assert.True(tcp.Öffnen("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port))
        Assert.True(tcp.Sende_Daten("GET" & vbCr, 5000))
        Dim Daten As String = ""
        Assert.True(tcp.Empfange_Daten(Daten, 13, 5000))
        ' Unlike the serial receive, the TCP receive keeps the end character in Daten.
        Assert.Equal("OK" & vbCr, Daten)
        tcp.Schließen()
        ' Schließen ends the link, so the peer's drain loop stops, its thread ends and
        ' Ende_gesehen becomes True.
        Assert.True(t.Join(5000))
        Assert.Equal("GET" & vbCr, peer.Anfrage)
        Assert.True(peer.Ende_gesehen)
        ' Sending on a link that is already closed must return False.
        Assert.False(tcp.Sende_Daten("GET" & vbCr, 1000))
        listener.Stop()
    End Sub

    ' Nobody listens on the port: Öffnen reports the error and returns False.
    <Fact>
    Public Sub Öffnen_ohne_Gegenstelle()
        Meldungen.Anmelden()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim Port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        ' Stopping the listener right after taking its port leaves a port where the connect is
        ' refused.
        listener.Stop()
        Assert.False(New Schnittstelle_TCP_IP().Öffnen("127.0.0.1", Port))
        Assert.True(Meldungen.Gemeldet("Fehler beim Öffnen der Schnittstelle (TCP/IP)!"))
    End Sub

    ' The peer closes the link: the read ends with no byte, which is no reply received.
    <Fact>
    Public Sub Empfangen_nach_Ende_der_Verbindung()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim tcp As New Schnittstelle_TCP_IP
        Assert.True(tcp.Öffnen("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port))
        ' Accepting and closing at once ends the link before any byte is sent. The receive must
        ' then return False and leave Daten empty.
        listener.AcceptTcpClient().Close()
        Dim Daten As String = ""
        Assert.False(tcp.Empfange_Daten(Daten, 13, 5000))
        Assert.Equal("", Daten)
        tcp.Schließen()
        listener.Stop()
    End Sub

End Class
