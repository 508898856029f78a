Imports NorbeTia.Tachymeter
Imports Trimble.Ssi.Mock
Imports Xunit

Public Class TrimbleTests

    Public Sub New()
        MockInstrument.TargetInView = True
    End Sub

    ' SDK mock total station: the slope distance gets the selected prism's constant and the ppm
    ' from 20 °C / 1000 hPa (4 ppm): (100 - 0.0344) * (1 + 4E-6).
    <Fact>
    Public Sub Mock_misst_mit_Korrekturen()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        MockInstrument.HorizontalAngle = NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(321.1234)
        MockInstrument.VerticalAngle = NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(99.9876)
        MockInstrument.SlopeDistance = 100.0
        Dim Treiber As New Trimble_MOCK
        Dim Hz, S, V As Double
        Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
        Assert.True(Treiber.Lockstatus())
        Treiber.SchnittstellenManager_schließen()
        Assert.Equal(321.1234, Hz, 9)
        Assert.Equal(99.9876, V, 9)
        Assert.Equal((100.0 - 0.0344) * 1.000004, S, 9)
        Assert.Equal(4.0, Globale_Objekte.Tachymeter_letzte_Messung_PPM)
        Assert.Equal(-0.0344, Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante, 9)
    End Sub

    ' Tracking: after search and lock the SDK's tracking events carry corrected distances; the laser
    ' pointer switches the target to direct reflex.
    <Fact>
    Public Sub Mock_Tracking_und_Laserpointer()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        MockInstrument.HorizontalAngle = NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(10.0)
        MockInstrument.SlopeDistance = 50.0
        Dim Treiber As New Trimble_MOCK
        Try
            Assert.True(Treiber.Trackingmodus_einschalten())
            ' The tracked observations arrive on the instrument's own thread.
            Dim bis As Date = Now.AddSeconds(5)
            While Math.Abs(Treiber.Trackingmodus_R - 10.0) > 0.000000001 AndAlso Now < bis
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(10.0, Treiber.Trackingmodus_R, 9)
            Assert.Equal((50.0 - 0.0344) * 1.000004, Treiber.Trackingmodus_S, 9)
            Assert.True(Treiber.Trackingmodus_ausschalten())
            Assert.False(Treiber.Trackingmodus_aktiv)
            Assert.Equal(0, Treiber.Laserpointer_An_Aus(True))
            Assert.True(Treiber.Laserpointer_Status())
        Finally
            Treiber.SchnittstellenManager_schließen()
        End Try
    End Sub

    ' No target in view: the search and the measurement fail, the SDK's message is shown.
    <Fact>
    Public Sub Kein_Ziel()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        MockInstrument.TargetInView = False
        Dim Treiber As New Trimble_MOCK
        Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
        Treiber.SchnittstellenManager_schließen()
        Assert.Contains(Meldungen, Function(m) m.Contains("E_NoTarget"))
    End Sub

    ' On a system with a decimal point the prism constant -0.0344 is still read as -0.0344 m.
    <Fact>
    Public Sub Mock_Prismenkonstante_bei_Dezimalpunkt()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        MockInstrument.SlopeDistance = 100.0
        Dim Treiber As New Trimble_MOCK
        Dim Hz, S, V As Double
        Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
        Treiber.SchnittstellenManager_schließen()
        Assert.Equal((100.0 - 0.0344) * 1.000004, S, 9)
    End Sub

End Class
