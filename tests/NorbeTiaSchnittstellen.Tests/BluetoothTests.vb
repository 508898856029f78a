Imports System.Net
Imports System.Net.Sockets
Imports InTheHand.Net
Imports NorbeTia.Schnittstellen
Imports Xunit

Public Class BluetoothTests

    Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)

    ' The stand-in device: a listener on 127.0.0.1 under a Bluetooth address and name.
    Public Sub New()
        _listener.Start()
        Environment.SetEnvironmentVariable("INTHEHAND_BLUETOOTH_DEVICES", "000A3A58F310|" & CType(_listener.LocalEndpoint, IPEndPoint).Port & "|TS16 LR")
    End Sub

    ' Bluetooth: open by address, send, receive, close.
    <Fact>
    Public Sub Öffnen_Senden_Empfangen_Schließen()
        Dim peer As New Gegenstelle("OK" & vbCr)
        Dim t = peer.Starte(Function() _listener.AcceptTcpClient().GetStream())
        Dim bt As New Schnittstelle_Bluetooth
        Assert.True(bt.Öffnen(New BluetoothAddress(&HA3A58F310L), "TS16 LR", "", 5000))
        Assert.True(bt.Sende_Daten("GET" & vbCr, 5000))
        Dim Daten As String = ""
        Assert.True(bt.Empfange_Daten(Daten, 13, 5000))
        Assert.Equal("OK" & vbCr, Daten)
        bt.Schließen()
        Assert.True(t.Join(5000))
        Assert.Equal("GET" & vbCr, peer.Anfrage)
        Assert.True(peer.Ende_gesehen)
        Assert.False(bt.Schnittstelle_Geöffnet)
    End Sub

    ' A device that does not answer: the connect times out and Öffnen returns False.
    <Fact>
    Public Sub Öffnen_ohne_Gerät()
        Assert.False(New Schnittstelle_Bluetooth().Öffnen(New BluetoothAddress(&H1122334455L), "", "", 500))
    End Sub

    ' The device ends the link before the end character: the receive stops and closes the link
    ' instead of reading on until the time limit.
    <Fact>
    Public Sub Empfangen_Gerät_trennt_vor_Endzeichen()
        Dim t As New Threading.Thread(Sub()
                                          Using c As TcpClient = _listener.AcceptTcpClient()
                                              Dim b As Integer
                                              Do
                                                  b = c.GetStream().ReadByte()
                                              Loop Until b < 0 OrElse b = 13
                                              c.GetStream().WriteByte(79)
                                          End Using
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Dim bt As New Schnittstelle_Bluetooth
        Assert.True(bt.Öffnen(New BluetoothAddress(&HA3A58F310L), "TS16 LR", "", 5000))
        Assert.True(bt.Sende_Daten("GET" & vbCr, 5000))
        Dim Daten As String = ""
        Assert.False(bt.Empfange_Daten(Daten, 13, 3000))
        Assert.False(bt.Schnittstelle_Geöffnet)
    End Sub

    ' Long-Range-Bluetooth: the device is found by its name and carries bytes both ways.
    <Fact>
    Public Sub LongRange_Suchen_und_über_Namen_verbinden()
        Assert.Contains("TS16 LR", Schnittstelle_ALRINOR_LongRange_Bluetooth.Suche_Bluetooth_Devices())
        Dim peer As New Gegenstelle("OK" & vbCr)
        Dim t = peer.Starte(Function() _listener.AcceptTcpClient().GetStream())
        Dim lr As New Schnittstelle_ALRINOR_LongRange_Bluetooth
        Assert.True(lr.Öffnen("TS16 LR", Nothing))
        Assert.True(lr.Sende_Daten("GET" & vbCr, 5000))
        Dim Daten As String = ""
        Assert.True(lr.Empfange_Daten(Daten, 13, 5000))
        Assert.Equal("OK" & vbCr, Daten)
        lr.Schließen()
        Assert.True(t.Join(5000))
    End Sub

    ' A name that no device in range carries: no connect is tried.
    <Fact>
    Public Sub LongRange_unbekannter_Name()
        Assert.False(New Schnittstelle_ALRINOR_LongRange_Bluetooth().Öffnen("TS99", Nothing))
    End Sub

End Class
