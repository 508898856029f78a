Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

Public Class GSITests

    ' GSI-16 over TCP: GET/M/WI21/WI22/WI31, distance in 1/10 mm.
    <Fact>
    Public Sub TPS1100_misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GSI) With {.Hz = 212.3456, .V = 98.7654, .Strecke = 57.8912}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1100
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(212.3456, Hz, 5)
            Assert.Equal(98.7654, V, 5)
            Assert.Equal(57.8912, S, 4)
            Assert.Contains("SET/160/0", Gerät.Anfragen)
        End Using
    End Sub

    ' T/DI over the serial line: it sends nothing, the block comes when ALL is pressed on the
    ' instrument after the program asks for it (GSI-8 with point number).
    <Fact>
    Public Sub TDI_liest_Block_nach_ALL_Taste_seriell()
        Dim Port As String = Pty("gsi")
        Einrichten(Parameter.Verbindung.eVerbindungsart.seriell, Port)
        Using Gerät As New Tachymeter(Protokoll.GSI) With {.Gsi16 = False, .Hz = 45.5, .V = 102.125, .Strecke = 12.345}
            Gerät.StartSeriell(Port)
            Dim Taste As Prüfstand.Meldung_erschienenEventHandler = Sub(t) If t = "Bitte ALL-Taste drücken" Then Gerät.Taste_drücken()
            AddHandler Prüfstand.Meldung_erschienen, Taste
            Dim Treiber As New Alrinor_TDI
            Dim Hz, S, V As Double
            Dim Ok As Boolean = Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V)
            RemoveHandler Prüfstand.Meldung_erschienen, Taste
            Treiber.SchnittstellenManager_schließen()
            Assert.True(Ok)
            Assert.Equal(45.5, Hz, 5)
            Assert.Equal(102.125, V, 5)
            Assert.Equal(12.345, S, 3)
        End Using
    End Sub

    ' 004 calls modes by its own names; their number decides: modes before Winkel_W take the
    ' distance, the others only the angles.
    <Fact>
    Public Sub Namen_aus_GEOmobile_messen_wie_ihr_Modus()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GSI) With {.Hz = 12.5, .V = 99.5, .Strecke = 23.4567}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1100
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.WinkelUndStrecke, Hz, S, V))
            Assert.Equal(23.4567, S, 4)
            S = 0
            Assert.True(Treiber.Messen(Parameter.Messmodus.Winkelmessung_Satz, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(0.0, S)
            Assert.Equal(12.5, Hz, 5)
            Assert.Contains(Gerät.Anfragen, Function(a) a.StartsWith("GET//WI21/WI22"))
        End Using
    End Sub

    ' The instrument returns a distance of 0 (no reflection): the measurement fails.
    <Fact>
    Public Sub TPS1100_Strecke_0_ist_Fehler()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GSI) With {.Strecke = 0}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1100
            Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            Assert.Contains(Meldungen, Function(m) m.Contains("Strecke <= 0"))
        End Using
    End Sub

    ' A GSI error ("@W427") in the reply: no values, the message shows the reply.
    <Fact>
    Public Sub Fehlercode_in_der_Antwort()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GSI) With {.Fehlerantwort = "@W427"}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1100
            Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            Assert.Contains(Meldungen, Function(m) m.Contains("@W427"))
        End Using
    End Sub

End Class
