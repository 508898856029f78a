Imports NorbeTia.Schnittstellen
Imports NorbeTia.Schnittstellen.Schnittstelle_Alrinor_Funk_CS10_CS15.NativeMethods
Imports Xunit

Public Class FunkTests

    ' Radio CS10/CS15: the driver stand-in switches the radio on, the data runs over
    ' the serial line (socat pty pair in place of COM2).
    <Fact>
    Public Sub Öffnen_Senden_Empfangen_Schließen()
        Using pty As New PtyPaar()
            Dim peer As New Gegenstelle("OK" & vbCr)
            peer.Starte(pty)
            Dim funk As New Schnittstelle_Alrinor_Funk_CS10_CS15
            Assert.True(funk.Öffnen(3, pty.A, RadioTransceiverModeT.WithoutHandshakingCS))
            Assert.True(funk.Sende_Daten("GET" & vbCr, 2000))
            Dim Daten As String = ""
            Assert.True(funk.Empfange_Daten(Daten, 13, 5000))
            Assert.Equal("OK", Daten)
            Assert.Equal("GET" & vbCr, peer.Anfrage)
            funk.Schließen()
        End Using
    End Sub

    ' The driver refuses a channel above 15; Öffnen names the call and returns False.
    <Fact>
    Public Sub Öffnen_mit_ungültigem_Kanal()
        Meldungen.Anmelden()
        Assert.False(New Schnittstelle_Alrinor_Funk_CS10_CS15().Öffnen(16, "/dev/null"))
        Assert.True(Meldungen.Gemeldet("SetChannelRadio2450: 16"))
        Assert.True(Meldungen.Gemeldet("INVALID PARAM (4)"))
    End Sub

End Class
