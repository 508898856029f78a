Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

Public Class GeodimeterTests

    ' Geodimeter over TCP: RGD pre-measurements, TG, then RGD reads status, Hz, V and distance.
    <Fact>
    Public Sub misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Geodimeter) With {.Hz = 77.7777, .V = 103.3333, .Strecke = 66.606}
            Gerät.StartTcp()
            Dim Treiber As New Geodimeter
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(77.7777, Hz, 4)
            Assert.Equal(103.3333, V, 4)
            Assert.Equal(66.606, S, 3)
            Assert.Equal({"RGD", "RGD", "TG", "RGD"}, Gerät.Anfragen)
        End Using
    End Sub

    ' The link drops on the first request: a receive error ends the measurement with zeros.
    <Fact>
    Public Sub Empfangsfehler()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Geodimeter) With {.Verbindung_abbrechen = True}
            Gerät.StartTcp()
            Dim Treiber As New Geodimeter
            Dim Hz, S, V As Double
            Assert.False(Treiber.Messen(Parameter.Messmodus.Winkel_W, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal({0.0, 0.0, 0.0}, {Hz, S, V})
            Assert.Equal({"RGD"}, Gerät.Anfragen)
        End Using
    End Sub

End Class
