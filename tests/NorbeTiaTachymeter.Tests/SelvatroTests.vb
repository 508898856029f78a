Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

Public Class SelvatroTests

    ' Selvatro GTS over TCP: trigger Z34 (with BCC and ETX), then C fetches the record after the ACK.
    <Fact>
    Public Sub GTS_misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Hz = 15.5, .V = 88.1234, .Strecke = 301.002}
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_GTS
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(15.5, Hz, 4)
            Assert.Equal(88.1234, V, 4)
            Assert.Equal(301.002, S, 3)
            Assert.Equal({"Z34093", "C067"}, Gerät.Anfragen.Take(2))
        End Using
    End Sub

    ' GPT9000 over the serial line, angles only (Z10, then a "<" record).
    <Fact>
    Public Sub GPT9000_Winkel_seriell()
        Dim Port As String = Pty("selvatro")
        Einrichten(Parameter.Verbindung.eVerbindungsart.seriell, Port)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Hz = 199.9999, .V = 100.0001}
            Gerät.StartSeriell(Port)
            Dim Treiber As New SELVATRO_GPT9000
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.Winkel_W, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(199.9999, Hz, 4)
            Assert.Equal(100.0001, V, 4)
            Assert.Equal(0.0, S)
        End Using
    End Sub

    ' GPT/PS reflectorless: C10 is acknowledged, then the "Q" record (1/10000 m, 1/100000 gon).
    <Fact>
    Public Sub PS_misst_reflektorlos_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Hz = 333.33333, .V = 66.66666, .Strecke = 12.3456}
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_PS
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.RL_Standard_R, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(333.33333, Hz, 5)
            Assert.Equal(66.66666, V, 5)
            Assert.Equal(12.3456, S, 4)
            Assert.Equal(0.0, Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante)
        End Using
    End Sub

    ' The link drops while the record is fetched: nothing is received, no ACK is sent, Messen fails.
    <Fact>
    Public Sub Verbindung_bricht_ab()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Verbindung_abbrechen = True}
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_GTS
            Assert.False(Treiber.Messen(Parameter.Messmodus.aktueller_Modus, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal({"C067"}, Gerät.Anfragen)
        End Using
    End Sub

    ' The instrument acknowledges C but sends no record: after the receive timeout Messen fails
    ' and acknowledges nothing.
    <Fact>
    Public Sub GTS_Messwert_bleibt_aus()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Fehlerantwort = ""}
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_GTS
            Assert.False(Treiber.Messen(Parameter.Messmodus.aktueller_Modus, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal({"C067"}, Gerät.Anfragen)
        End Using
    End Sub

    ' GPT9000: the link drops while the record is fetched, so Messen fails.
    <Fact>
    Public Sub GPT9000_Verbindung_bricht_ab()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro) With {.Verbindung_abbrechen = True}
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_GPT9000
            Assert.False(Treiber.Messen(Parameter.Messmodus.aktueller_Modus, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
        End Using
    End Sub

    ' GTS stake-out: the distance frame carries its XOR check value with three digits ("002").
    <Fact>
    Public Sub GTS_Anfahren_Prüfzeichen_dreistellig()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.Selvatro)
            Gerät.StartTcp()
            Dim Treiber As New SELVATRO_GTS
            Treiber.Anfahren(100, 0, 1.5)
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal({"LS3044", "LS3+415000mh002", "Z41095"}, Gerät.Anfragen)
        End Using
    End Sub

End Class
