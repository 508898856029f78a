Imports System.IO.Ports
Imports NorbeTia.Schnittstellen
Imports Xunit

''' <summary>
''' A socat pty pair stands in for a real port, so both tests drive Schnittstelle_Seriell directly.
''' </summary>
Public Class SeriellTests

    ' Serial: open, send, receive and close over a socat pty pair.
    <Fact>
    Public Sub Öffnen_Senden_Empfangen_Schließen()
        Using pty As New PtyPaar()
            Dim peer As New Gegenstelle("OK" & vbCr)
            peer.Starte(pty)
            Dim s As New Schnittstelle_Seriell
            Assert.True(s.Öffnen(pty.A, 9600, Parity.None, 8, StopBits.One, Handshake.None))
            Assert.True(s.Offen)
            Assert.True(s.Sende_Daten("GET" & vbCr, 2000))
            Dim Daten As String = ""
            Assert.True(s.Empfange_Daten(Daten, 13, 5000))
            ' The serial receive drops the end character 13, so the peer's "OK" plus CR arrives as
            ' "OK". The TCP receive keeps it.
            Assert.Equal("OK", Daten)
            Assert.Equal("GET" & vbCr, peer.Anfrage)
            s.Schließen()
            Assert.False(s.Offen)
        End Using
    End Sub

    ' A port that does not exist: Öffnen reports it and returns False.
    <Fact>
    Public Sub Öffnen_ohne_Port()
        Meldungen.Anmelden()
        Dim s As New Schnittstelle_Seriell
        ' This device path does not exist, so the failure must show as a message and a port that
        ' is not open.
        Assert.False(s.Öffnen("/dev/ttyNorbeTia_fehlt", 9600, Parity.None, 8, StopBits.One, Handshake.None))
        Assert.False(s.Offen)
        Assert.True(Meldungen.Gemeldet("Fehler beim Öffnen der Schnittstelle (seriell)!"))
    End Sub

End Class
