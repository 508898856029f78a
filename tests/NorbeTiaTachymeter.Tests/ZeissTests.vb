Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

Public Class ZeissTests

    ' RecELTA over TCP: FMS, wait for the "A" line, B fetches the record (D, Hz, V at fixed columns).
    <Fact>
    Public Sub RecELTA_misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Zeiss) With {.Hz = 250.25, .V = 95.5555, .Strecke = 42.042}
            Gerät.StartTcp()
            Dim Treiber As New Zeiss_RecELTA
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(250.25, Hz, 4)
            Assert.Equal(95.5555, V, 4)
            Assert.Equal(42.042, S, 3)
        End Using
    End Sub

    ' C/S series over the serial line: the user triggers on the instrument after the hint, then B.
    <Fact>
    Public Sub CS_misst_nach_Auslösung_seriell()
        Dim Port As String = Pty("zeiss")
        Einrichten(Parameter.Verbindung.eVerbindungsart.seriell, Port)
        Using Gerät As New Tachymeter(Protokoll.Zeiss) With {.Hz = 0.5, .V = 120.0, .Strecke = 3.5}
            Gerät.StartSeriell(Port)
            Dim Taste As Prüfstand.Meldung_erschienenEventHandler = Sub(t) If t = "Bitte Messung auslösen!" Then Gerät.Taste_drücken()
            AddHandler Prüfstand.Meldung_erschienen, Taste
            Dim Treiber As New Zeiss_CS
            Dim Hz, S, V As Double
            Dim Ok As Boolean = Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V)
            RemoveHandler Prüfstand.Meldung_erschienen, Taste
            Treiber.SchnittstellenManager_schließen()
            Assert.True(Ok)
            Assert.Equal(0.5, Hz, 4)
            Assert.Equal(120.0, V, 4)
            Assert.Equal(3.5, S, 3)
        End Using
    End Sub

    ' ELTA over the serial line (1200 baud, 7O2): mode, S14 twice, B fetches the record; in angle
    ' mode the "Hz1" record gives the angles and no distance.
    <Fact>
    Public Sub ELTA_misst_seriell()
        Dim Port As String = Pty("elta")
        Einrichten(Parameter.Verbindung.eVerbindungsart.seriell, Port)
        Using Gerät As New Tachymeter(Protokoll.Zeiss) With {.Hz = 312.0625, .V = 98.7654, .Strecke = 17.891}
            Gerät.StartSeriell(Port)
            Dim Treiber As New Zeiss_ELTA
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Assert.Equal({312.0625, 17.891, 98.7654}, {Hz, S, V})
            Assert.True(Treiber.Messen(Parameter.Messmodus.Winkel_W, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal({312.0625, 0, 98.7654}, {Hz, S, V})
        End Using
    End Sub

    ' A record without measurement: RecELTA reports failure.
    <Fact>
    Public Sub Datensatz_ohne_Messwerte()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Zeiss) With {.Fehlerantwort = "For M5|Adr 00001|TI Fehler 31"}
            Gerät.StartTcp()
            Dim Treiber As New Zeiss_RecELTA
            Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
        End Using
    End Sub

End Class
