Imports NorbeTia.StandIn
Imports NorbeTia.Tachymeter
Imports Xunit

''' <summary>
''' Every test calls Einrichten first, so Meldungen is empty and the connection kind, port, de-DE
''' culture and a one-prism list (-0.0344) are set before the Tachymeter and the driver are created;
''' Using disposes the Tachymeter even when an assertion fails.
''' </summary>
Public Class GeoCOMTests

    ' GeoCOM over TCP (127.0.0.1:50000): distance and angles, with the instrument's prism constant
    ' and ppm stored for the measurement.
    <Fact>
    Public Sub TPS1200_misst_über_TCP()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 123.4567, .V = 99.45, .Strecke = 25.432, .Ppm = 12, .Prismenkonstante = -0.0175}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1200
            Dim Hz, S, V As Double
            ' Messen fills Hz, S and V through its ByRef arguments in that order, while the
            ' assertions below compare them with the Tachymeter's Hz, V and Strecke.
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            Treiber.SchnittstellenManager_schließen()
            ' Assert.Equal with a precision rounds both values to that many decimals, so the
            ' angles must match to four places and the distance to three (mm).
            Assert.Equal(123.4567, Hz, 4)
            Assert.Equal(99.45, V, 4)
            Assert.Equal(25.432, S, 3)
            Assert.Equal(12.0, Globale_Objekte.Tachymeter_letzte_Messung_PPM)
            ' The prism list from Einrichten holds -0.0344, so -0.0175 here shows that the stored
            ' constant is the one the instrument reported with the measurement.
            Assert.Equal(-0.0175, Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante, 4)
            ' Anfragen is a collection of request lines, so Contains needs one request equal to
            ' this whole text, including its final parameter.
            Assert.Contains("%R1Q,17017:2", Gerät.Anfragen)
        End Using
    End Sub

    ' The TS driver (Alrinor_TPS_TS_kompatibel) over the serial line: measurement and battery.
    <Fact>
    Public Sub TS_extFunk_misst_seriell()
        ' Pty appends the process id to a name in the temp folder; the same path goes to
        ' Einrichten as COM_Port and to StartSeriell, so both sides use one line.
        Dim Port As String = Pty("geocom")
        Einrichten(Parameter.Verbindung.eVerbindungsart.seriell, Port)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 301.0005, .V = 101.25, .Strecke = 143.217}
            Gerät.StartSeriell(Port)
            Dim Treiber As New Alrinor_TPS_TS_extFunk
            Dim Hz, S, V As Double
            Assert.True(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, Hz, S, V))
            ' The battery state is read over the same open link before it is closed, and compared
            ' to three decimals.
            Assert.Equal(0.85, Treiber.Batteriestatus(), 3)
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(301.0005, Hz, 4)
            Assert.Equal(101.25, V, 4)
            Assert.Equal(143.217, S, 3)
        End Using
    End Sub

    ' The prism list holds the instrument's prisms in the order of their types, named and with
    ' their constants; the types it does not have are left out.
    <Fact>
    Public Sub Prismenliste_in_der_Reihenfolge_des_Instruments()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM)
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1200
            Dim Liste As List(Of Parameter.Prisma_aus_XML) = Treiber.Prismenliste()
            Treiber.SchnittstellenManager_schließen()
            ' The IDs come back as consecutive strings starting at "0", one per prism in the list.
            Assert.Equal({"0", "1", "2", "3"}, Liste.Select(Function(p) p.ID))
            ' In the returned entries Additionskonstante carries the prism name and Bezeichnung
            ' the constant, as these assertions show.
            Assert.Equal({"Alrinor Rundprisma", "Alrinor Miniprisma", "Alrinor Refl. Folie", "Alrinor 360° Prisma"}, Liste.Select(Function(p) p.Additionskonstante))
            ' CDbl reads each text under the current culture, which Einrichten set to de-DE.
            Assert.Equal({0, -0.0175, 0.0344, 0.0231}, Liste.Select(Function(p) CDbl(p.Bezeichnung)))
        End Using
    End Sub

    ' TS driver (Stonex R9): turn to a point and read the angles back, search and lock, ATR, tilt.
    <Fact>
    Public Sub TS_dreht_sucht_und_liest_Neigung()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Querneigung = 0.0001, .Längsneigung = -0.0002}
            Gerät.StartTcp()
            Dim Treiber As New Stonex_R9
            ' The first argument of Anfahren is read back below as V and the second as Hz: 100.5
            ' and 50.25.
            Treiber.Anfahren(100.5, 50.25, 0)
            Dim Hz, V, Quer, Längs As Double
            Assert.True(Treiber.Richtung_und_Zenitwinkel_messen(Hz, V))
            ' Not locked before the search; Prismensuche with an empty text returns 0 and leaves
            ' the lock on.
            Assert.False(Treiber.Lockstatus())
            Assert.Equal(0, Treiber.Prismensuche(""))
            Assert.True(Treiber.Lockstatus())
            Assert.Equal(0, Treiber.ATR_Anzielhilfe_An_Aus(True))
            Assert.True(Treiber.ATR_Anzielhilfe_Status())
            Assert.Equal(0, Treiber.ATR_Anzielhilfe_An_Aus(False))
            Assert.False(Treiber.ATR_Anzielhilfe_Status())
            Assert.True(Treiber.Neigungssensor_ermittle_Position(Quer, Längs))
            Treiber.SchnittstellenManager_schließen()
            Assert.Equal(50.25, Hz, 4)
            Assert.Equal(100.5, V, 4)
            ' The tilts are given to the Tachymeter in radians and come back in gon: 0.0001 × 200
            ' / π ≈ 0.0063662 gon, compared to nine decimals.
            Assert.Equal(0.0001 * 200 / Math.PI, Quer, 9)
            Assert.Equal(-0.0002 * 200 / Math.PI, Längs, 9)
        End Using
    End Sub

    ' TS tracking: lock, continuous distance, the polled values follow the instrument.
    <Fact>
    Public Sub TS_Trackingmodus()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 10.1, .V = 90.2, .Strecke = 5.555}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_TS_extFunk
            Assert.True(Treiber.Trackingmodus_einschalten())
            ' While tracking is on, the three polled values equal the Tachymeter's Hz, V and
            ' Strecke.
            Assert.Equal({10.1, 90.2, 5.555}, {Treiber.Trackingmodus_R, Treiber.Trackingmodus_Z, Treiber.Trackingmodus_S})
            Assert.True(Treiber.Trackingmodus_ausschalten())
            Assert.False(Treiber.Trackingmodus_aktiv)
            Treiber.SchnittstellenManager_schließen()
            ' The request must equal this text exactly, so it carries nothing after the colon.
            Assert.Contains("%R1Q,9013:", Gerät.Anfragen)
        End Using
    End Sub

    ' An error code in the reply: no values, the message names the error.
    <Fact>
    Public Sub Fehlercode_in_der_Antwort()
        Einrichten(Parameter.Verbindung.eVerbindungsart.TCP_IP)
        Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Fehlerantwort = "%R1P,0,0:1285"}
            Gerät.StartTcp()
            Dim Treiber As New Alrinor_TPS_1200
            ' VB accepts literals for ByRef arguments; whatever Messen writes is dropped, and only
            ' the result and the messages are checked.
            Assert.False(Treiber.Messen(Parameter.Messmodus.IR_Standard_F, 0, 0, 0))
            Treiber.SchnittstellenManager_schließen()
            ' The message reaches Meldungen through the handler that Einrichten attached to the
            ' program's message event.
            Assert.Contains(Meldungen, Function(m) m.StartsWith("Fehler bei Streckenmessung!"))
        End Using
    End Sub

End Class
