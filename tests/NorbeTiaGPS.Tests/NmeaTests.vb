Imports NorbeTia.GPS
Imports Xunit

''' <summary>
''' Each test parses one literal sentence into GPS_Datensatz and checks the fields, so the tests
''' share no device, file or state.
''' </summary>
Public Class NmeaTests

    ' GGA gives position, heights and the reference station of the corrections.
    <Fact>
    Public Sub GGA_Position_und_Basisstation()
        ' Latitude 4807.038 is degrees and minutes, so 48 + 7.038/60 = 48.1173, and longitude
        ' 01131.000 gives 11 + 31/60 ≈ 11.5166667. The fields 1.2 and 0031 before the checksum are
        ' the age of the corrections and the station id that VRS returns.
        Dim d As New GPS_Datensatz("$GPGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*6D")
        Assert.True(d.Datensatz_ok)
        Assert.Equal(GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten, d.Art)
        Assert.Equal(GPS_Datensatz.eTalkerID.GP_GPS, d.TalkerID)
        Assert.Equal(48.1173, Funktionen.Breite_ToDouble(d.Daten_GGA.Breite), 4)
        Assert.Equal(11.5166667, Funktionen.Länge_ToDouble(d.Daten_GGA.Länge), 6)
        Assert.Equal(545.4, d.Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel, 6)
        Assert.Equal(46.9, d.Daten_GGA.Geoidundulation, 6)
        Assert.Equal("0031", Funktionen.VRS(New List(Of GPS_Datensatz) From {d}))
        ' The raw time 123519 is hhmmss, so it reads as 12:35:19.
        Assert.Equal("12:35:19", d.Daten_GGA.UTC_Zeit_interpretiert())
    End Sub

    ' A checksum that does not fit leaves the record unparsed.
    <Fact>
    Public Sub Falsche_Prüfsumme()
        ' Only the last checksum digit differs from the first test, so the failure comes from the
        ' checksum alone. Daten_GGA stays Nothing and holds no partial result.
        Dim d As New GPS_Datensatz("$GPGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*6E")
        Assert.False(d.Datensatz_ok)
        Assert.Equal(GPS_Datensatz.mögliche_Arten.nicht_definiert, d.Art)
        Assert.Null(d.Daten_GGA)
    End Sub

    ' GSA: used satellites and DOPs, plain and with the system field of NMEA 4.1.
    <Fact>
    Public Sub GSA_DOP_und_Satelliten()
        ' Empty satellite fields are skipped, so 04, 05, 09, 12 and 24 count as 5. The three
        ' numbers after them are PDOP, HDOP and VDOP.
        Dim a As New GPS_Datensatz("$GPGSA,A,3,04,05,,09,12,,,24,,,,,2.5,1.3,2.1*39")
        Assert.Equal(GPS_Datensatz.mögliche_Arten.GSA_GNSS_DOP_und_aktive_Satelliten, a.Art)
        Assert.Equal(5, a.Daten_GSA.verwendete_Satelliten.Count)
        Assert.Equal(1.3, a.Daten_GSA.HDOP, 6)
        ' The trailing 2 is the system field of NMEA 4.1, and the first satellite, 80, is expected
        ' to be GLONASS.
        Dim b As New GPS_Datensatz("$GNGSA,A,3,80,71,73,,,,,,,,,,1.83,1.09,1.47,2*08")
        Assert.Equal(3, b.Daten_GSA.verwendete_Satelliten.Count)
        Assert.Equal(GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GLONASS, b.Daten_GSA.verwendete_Satelliten(0).Satelliten_Art)
        ' The expected 2.1 and 2.5 are the VDOP and PDOP of a, not of b. Without a kind, DOP is
        ' expected to give the PDOP.
        Assert.Equal(2.1, Funktionen.DOP(New List(Of GPS_Datensatz) From {a, b}, Funktionen.unterstützte_DOP_Werte.VDOP), 6)
        Assert.Equal(2.5, Funktionen.DOP(New List(Of GPS_Datensatz) From {a, b}), 6)
    End Sub

    ' GSV: visible satellites; a mixed talker splits them into GPS and GLONASS.
    <Fact>
    Public Sub GSV_sichtbare_Satelliten()
        ' The fields 3,1,11 mark part 1 of 3 with 11 satellites in view. This part holds four
        ' satellite blocks.
        Dim d As New GPS_Datensatz("$GNGSV,3,1,11,05,40,083,46,70,17,308,41,12,07,344,39,14,22,228,45*63")
        Assert.Equal(11, d.Daten_GSV.Anzahl_theoretisch_sichtbare_Satelliten)
        Assert.Equal(4, d.Daten_GSV.SAT_Daten.Count)
        ' The GN talker is split by satellite number: 05, 12 and 14 go under GPS, and 70 goes
        ' under GLONASS with azimuth 308.
        Dim l = Funktionen.getVorhandeneSatelliten(New List(Of GPS_Datensatz) From {d})
        Assert.Equal(3, l(GPS_Datensatz.eTalkerID.GP_GPS).Count)
        Assert.Equal(70, l(GPS_Datensatz.eTalkerID.GL_GLONASS)(0).Satelliten_Nummer)
        Assert.Equal(308.0, l(GPS_Datensatz.eTalkerID.GL_GLONASS)(0).Azimut_in_Grad)
    End Sub

    ' GST gives the accuracies; it wins over GGQ in Genauigkeit_Lage.
    <Fact>
    Public Sub GST_Genauigkeiten()
        ' The last three figures are the sigmas of latitude, longitude and height. 2D = √(0.03² +
        ' 0.04²) = 0.05, and 3D = √(0.03² + 0.04² + 0.05²) = √0.005 ≈ 0.0707.
        Dim gst As New GPS_Datensatz("$GPGST,185015.000,0.243,0.394,0.167,178.959,0.030,0.040,0.050*6D")
        Dim ggq As New GPS_Datensatz("$GPGGQ,123519.00,121526,4807.0380,N,01131.0000,E,3,08,0.021,545.400,M*06")
        Assert.Equal(0.05, gst.Daten_GST.zweiDimensionaleGenauigkeit, 6)
        Assert.Equal(0.0707, gst.Daten_GST.dreiDimensionaleGenauigkeit, 4)
        ' GGQ comes first in the list, yet the result is GST's 0.05. GGQ's 0.021 counts only when
        ' no GST is present. The height figure is GST's height sigma.
        Dim beide As New List(Of GPS_Datensatz) From {ggq, gst}
        Assert.Equal(0.05, Funktionen.Genauigkeit_Lage(beide), 3)
        Assert.Equal(0.05, Funktionen.Genauigkeit_Höhe(beide), 3)
        Assert.Equal(0.021, Funktionen.Genauigkeit_Lage(New List(Of GPS_Datensatz) From {ggq}), 3)
    End Sub

    ' GGQ and LLQ: fix quality and coordinate quality; RMC is recognised.
    <Fact>
    Public Sub GGQ_LLQ_RMC()
        ' Quality 3 in GGQ maps to a fixed real-time position, and quality 2 in LLQ to a real-time
        ' position that is not fixed.
        Dim ggq As New GPS_Datensatz("$GPGGQ,123519.00,121526,4807.0380,N,01131.0000,E,3,08,0.021,545.400,M*06")
        Assert.Equal(GPS_Datensatz.GGQ.mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_fixiert, ggq.Daten_GGQ.Positionsqualität)
        Dim llq As New GPS_Datensatz("$GPLLQ,123519.00,121526,5345.1234,M,2345.6789,M,2,08,0.035,545.400,M*38")
        Assert.Equal(GPS_Datensatz.LLQ.mögliche_Positionsqualitäten.Echtzeitposition_Mehrdeutigkeit_nicht_fixiert, llq.Daten_LLQ.Positionsqualität)
        Assert.Equal(0.035, llq.Daten_LLQ.Koordinatenqualität_in_Meter, 6)
        Dim rmc As New GPS_Datensatz("$GPRMC,123519,A,4807.038,N,01131.000,E,022.4,084.4,230394,003.1,W*6A")
        Assert.True(rmc.Datensatz_ok)
        Assert.Equal(GPS_Datensatz.mögliche_Arten.RMC_empfohlene_Minimum_spezifische_GNSS_Daten, rmc.Art)
    End Sub

    ' The tilt extension behind |EXT| is split off before the checksum test.
    <Fact>
    Public Sub GGA_mit_Neigung()
        Dim s As String = Funktionen.GGA_Extension("$GPGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*6D", 5.0, 90.0)
        Dim d As New GPS_Datensatz(s)
        Dim ext As GPS_Datensatz.GGA_Extended = DirectCast(d.Daten_GGA, GPS_Datensatz.GGA_Extended)
        Assert.Equal(5.0, ext.TiltAngle)
        Dim Y As Double = 100, X As Double = 200, dZ As Double
        ' With pole length 2.0, the expected values put the whole offset 2·sin 5° ≈ 0.174 on Y
        ' (100 → about 99.826) and leave X at 200.
        Assert.True(Funktionen.GPS_Koordinatenkorrektur(Y, X, dZ, ext, 2.0))
        Assert.Equal(100 - 2 * Math.Sin(5 * Math.PI / 180), Y, 6)
        Assert.Equal(200.0, X, 6)
    End Sub

End Class
