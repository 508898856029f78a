Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

Public Class SokkiaTests

    ' Sokkia DX/IX over TCP: Chr(17) measures, the reply holds distance (mm), V and Hz (1/10000 gon).
    <Fact>
    Public Sub DX_misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Sokkia) With {.Hz = 350.1234, .V = 97.0001, .Strecke = 8.765}
            Gerät.StartTcp()
            Dim Treiber As New Sokkia_DX
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(350.1234, Hz, 4)
            Assert.Equal(97.0001, V, 4)
            Assert.Equal(8.765, S, 3)
        End Using
    End Sub

    ' An "E" error in the reply: no values, the Sokkia error code is shown.
    <Fact>
    Public Sub Fehlercode_in_der_Antwort()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Sokkia) With {.Fehlerantwort = ",3,E13,"}
            Gerät.StartTcp()
            Dim Treiber As New Sokkia_DX
            Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            Assert.Contains(Meldungen, Function(m) m.Contains("SOKKIA-Fehlercode") AndAlso m.Contains("E13"))
        End Using
    End Sub

    ' Zenith 100 keeps the vertical angle; when the angle cannot be read, the instrument is not turned.
    <Fact>
    Public Sub DX_Anfahren_ohne_lesbaren_Zenit()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Sokkia) With {.Fehlerantwort = ",3,E13,"}
            Gerät.StartTcp()
            Dim Treiber As New Sokkia_DX
            Treiber.Anfahren(100, 50, 0)
            Treiber.SchnittstellenManager_schließen()
            Assert.DoesNotContain(Gerät.Anfragen, Function(a) a.StartsWith("*DHA"))
        End Using
    End Sub

    ' On a system with a decimal point the prism constant -0.0344 m goes to the IX as -34.4 mm.
    <Fact>
    Public Sub IX_Prismenkonstante_bei_Dezimalpunkt()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Using Gerät As New Tachymeter(Protokoll.Sokkia)
            Gerät.StartTcp()
            Dim Treiber As New Sokkia_IX_Robotik
            Treiber.Messen(Parameter.Messmodus.IR_Standard_I, 0, 0, 0)
            Treiber.SchnittstellenManager_schließen()
            Assert.Contains("*/PG 0,-34.4,", Gerät.Anfragen)
        End Using
    End Sub

End Class
