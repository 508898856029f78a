Imports GnssReceiver
Imports NorbeTia.GPS
Imports Xunit

<Collection("Antenne")>
Public Class NmeaFamilieTests

    ' Plain NMEA over a serial line: the external tool delivers the stand-in's position.
    <Fact>
    Public Sub Externes_Tool_seriell()
        Using pty As New PtyPaar()
            Dim a As New GPS_externes_Tool
            Using r As Receiver = Über_Pty(a, New Dialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Prüfe_Position(Epoche(a), r)
                Assert.True(a.KANN_GST)
                a.Antenne_trennen()
                Assert.False(a.Antenne_verbunden)
            End Using
        End Using
    End Sub

    ' Plain NMEA over the Bluetooth stand-in (Emlid Reach RS2).
    <Fact>
    Public Sub Emlid_Bluetooth()
        Dim a As New GPS_Emlid_Reach_RS2
        Using r As Receiver = Über_Bluetooth(a, New Dialect())
            Assert.True(a.Antenne_verbinden())
            Prüfe_Position(Epoche(a), r)
            a.Antenne_trennen()
        End Using
    End Sub

End Class

<Collection("Antenne")>
Public Class SouthFamilieTests

    ' SOUTH commands (Stonex S9) over a serial line: the receiver's own modem logs in to the caster
    ' with the profile's data and gets the corrections; the driver delivers the position.
    <Fact>
    Public Sub Stonex_S9_seriell_mit_Empfängermodem()
        Dim c As NtripCaster.Caster = Caster_starten()
        Using pty As New PtyPaar()
            Dim a As New GPS_Stonex_S9
            Using r As Receiver = Über_Pty(a, New SouthDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(a.Echtzeitkorrekturen_verbunden)
                Assert.Contains("SOUTH,IPSET,127.0.0.1," & c.Port & ",VRS,", r.Commands)
                Korrekturen_senden(c)
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class GetSetLogFamilieTests

    ' GET/SET/LOG (Stonex S9 III) over Bluetooth with the controller's NTRIP link: the caster's
    ' corrections reach the receiver in the CC 33 frame with length and CRC32.
    <Fact>
    Public Sub Stonex_S9_III_Bluetooth_mit_Controller_NTRIP()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Korrekturen_senden(c)
        Dim a As New GPS_Stonex_S9_III
        Using r As Receiver = Über_Bluetooth(a, New GnssDialect())
            Assert.True(a.Antenne_verbinden())
            Assert.True(a.Echtzeitkorrekturen_verbunden)
            Dim Rahmen As New List(Of Byte) From {&HCC, &H33, 0, 0, 1, 0, CByte(Korrektur.Length), 0}
            Rahmen.AddRange(Korrektur)
            Rahmen.AddRange(BitConverter.GetBytes(NorbeTia.Basis.CRC32.CalculateBlockCRC32(Korrektur)))
            Assert.True(Angekommen(Function() r.Received, Rahmen.ToArray()))
            Prüfe_Position(Epoche(a), r)
            Assert.Equal(0.8F, a.AkkuStatus)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

    ' S9 III with the controller's NTRIP link while the caster sends no corrections: after the
    ' 30 s wait the correction link is not reported as connected.
    <Fact>
    Public Sub Stonex_S9_III_Controller_NTRIP_ohne_Korrekturdaten()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Dim a As New GPS_Stonex_S9_III
        Using r As Receiver = Über_Bluetooth(a, New GnssDialect())
            Assert.True(a.Antenne_verbinden())
            Assert.False(a.Echtzeitkorrekturen_verbunden)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

    ' GeoMax Zenith35 over a serial line: the receiver's own modem gets the corrections.
    <Fact>
    Public Sub Zenith35_seriell_mit_Empfängermodem()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Using pty As New PtyPaar()
            Dim a As New GPS_GeoMax_Zenith35
            Using r As Receiver = Über_Pty(a, New GnssDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class SicFamilieTests

    ' #sic commands (South Galaxy G1) over a serial line: the receiver's own modem gets the corrections.
    <Fact>
    Public Sub Galaxy_G1_seriell_mit_Empfängermodem()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Using pty As New PtyPaar()
            Dim a As New GPS_South_Galaxy_G1
            Using r As Receiver = Über_Pty(a, New SicDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

    ' G1 and G1 Plus mount point lists ("#sic,,get,network.sourcetable", "…,transportation.ntrip.sourcetable").
    <Fact>
    Public Sub Galaxy_G1_Mountpointliste()
        Prüfe_Mountpointliste(New GPS_South_Galaxy_G1, New SicDialect())
        Prüfe_Mountpointliste(New GPS_South_Galaxy_G1_Plus, New SicDialect())
    End Sub

    ' Galaxy G1 Plus over Bluetooth with the controller's NTRIP link: corrections are passed on as they come.
    <Fact>
    Public Sub Galaxy_G1_Plus_Bluetooth_mit_Controller_NTRIP()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Korrekturen_senden(c)
        Dim a As New GPS_South_Galaxy_G1_Plus
        Using r As Receiver = Über_Bluetooth(a, New SicDialect())
            Assert.True(a.Antenne_verbinden())
            Assert.True(Angekommen(Function() r.Received, Korrektur))
            Prüfe_Position(Epoche(a), r)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

    ' Galaxy G1 Plus with the receiver's own modem, whose network replies read "@SIC,0,GET,NAME,value*hh":
    ' the connect type in the last of five fields gives the network type.
    <Fact>
    Public Sub Galaxy_G1_Plus_Netztyp_im_letzten_Feld()
        Dim c As NtripCaster.Caster = Caster_starten()
        Using pty As New PtyPaar()
            Dim a As New GPS_South_Galaxy_G1_Plus
            Using r As Receiver = Über_Pty(a, New SicNetzantwort(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.Equal("4G", a.Verbindungsart_2G_3G_4G)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

    Private Class SicNetzantwort
        Inherits SicDialect
        Public Overrides Function Answer(ByVal line As String) As String
            If line.Contains("get,network.cellular_net.csq") Then Return Reply("@SIC,0,GET,NETWORK.CELLULAR_NET.CSQ,21,21,21,99,99,0,0")
            If line.Contains("get,network.cellular_net.connect_type") Then Return Reply("@SIC,0,GET,NETWORK.CELLULAR_NET.CONNECT_TYPE,LTE")
            Return MyBase.Answer(line)
        End Function
    End Class

    ' South S82 (2013) over a serial line; its mount point list comes from the caster it was connected to.
    <Fact>
    Public Sub S82_2013_seriell()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Using pty As New PtyPaar()
            Dim a As New GPS_South_S82_2013
            Using r As Receiver = Über_Pty(a, New SicDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(a.Echtzeitkorrekturen_verbunden)
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
                Assert.Equal(c.MountPoints, a.Mountpointliste_ermitteln())
            End Using
        End Using
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class OwiFamilieTests

    ' OWI commands ($PLEIQ/$PLEIS, Alrinor GS14) over a serial line: the receiver's own modem gets the corrections.
    <Fact>
    Public Sub GS14_seriell_mit_Empfängermodem()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Using pty As New PtyPaar()
            Dim a As New GPS_Alrinor_GS14
            Using r As Receiver = Über_Pty(a, New OwiDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

    ' GS18: a POS card with the tilt mask but without the clip and tilt fields leaves the reader running.
    <Fact>
    Public Sub GS18_POS_Karte_ohne_Neigungsfelder()
        Dim c As NtripCaster.Caster = Caster_starten()
        Using pty As New PtyPaar()
            Dim a As New GPS_Alrinor_GS18
            Using r As Receiver = Über_Pty(a, New OwiDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                r.ExtraLines = Function(x) {Nmea.Sentence("PLEIR,POS,195506.20,5128.47478,N,01158.27347,E,1,12,0.9,10,0,384,0,0,0")}
                Epoche(a)
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

    ' GS16 mount point list ("$PLEIQ,NET,0,200,103").
    <Fact>
    Public Sub GS16_Mountpointliste()
        Prüfe_Mountpointliste(New GPS_Alrinor_GS16, New OwiDialect())
    End Sub

End Class

<Collection("Antenne")>
Public Class Wiedergabe_Tests

    ' NMEA replay: the dummy antenna plays gps.txt from the program folder in a loop.
    <Fact>
    Public Sub Antennendummy_spielt_gps_txt()
        Dim Datei As String = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "gps.txt")
        IO.File.WriteAllLines(Datei, {"12:00:01 $GPGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*6D",
            "$GPGSA,A,3,04,05,,09,12,,,24,,,,,2.5,1.3,2.1*39", "$GPGST,185015.000,0.243,0.394,0.167,178.959,0.030,0.040,0.050*6D", "Ende"})
        Try
            Dim a As New GPS_Antennendummy
            Globale_Objekte.GPS_Antenne = a
            Assert.True(a.Antenne_verbinden())
            Assert.True(a.KANN_GST AndAlso Not a.KANN_GSV)
            Dim e As GPS_Epoche = Epoche(a)
            Assert.Equal(48.1173, Funktionen.Breite_ToDouble(e.GGA.Daten_GGA.Breite), 4)
            Assert.Equal(0.05, Funktionen.Genauigkeit_Lage(New List(Of GPS_Datensatz) From {e.GST}), 3)
            a.Antenne_trennen()
        Finally
            IO.File.Delete(Datei)
        End Try
    End Sub

    ' An empty file gives no lines; a file with GNGGA only, played after one with GPGGA, still gives its GNGGA.
    <Fact>
    Public Sub Antennendummy_leere_Datei_und_Dateiwechsel()
        Dim Datei As String = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "gps.txt")
        Try
            Dim a As New GPS_Antennendummy
            Globale_Objekte.GPS_Antenne = a
            IO.File.WriteAllText(Datei, "")
            Assert.True(a.Antenne_verbinden())
            Assert.Empty(a.Hole_NMEA_Daten())
            IO.File.WriteAllLines(Datei, {"$GPGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*6D"})
            Assert.True(a.Antenne_verbinden())
            Assert.NotEmpty(a.Hole_NMEA_Daten())
            IO.File.WriteAllLines(Datei, {"$GNGGA,123519,4807.038,N,01131.000,E,4,08,0.9,545.4,M,46.9,M,1.2,0031*73"})
            Assert.True(a.Antenne_verbinden())
            Assert.Contains(a.Hole_NMEA_Daten(), Function(z) z.StartsWith("$GNGGA"))
            a.Antenne_trennen()
        Finally
            IO.File.Delete(Datei)
        End Try
    End Sub

End Class

<Collection("Antenne")>
Public Class GreisFamilieTests

    ' GREIS (Sokkia GCX3) over Bluetooth with the controller's NTRIP link: corrections reach the
    ' receiver framed as ">>LLLc…" with the 8-bit checksum.
    <Fact>
    Public Sub GCX3_Bluetooth_mit_Controller_NTRIP()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Korrekturen_senden(c)
        Dim a As New GPS_SOKKIA_GCX3
        Using r As Receiver = Über_Bluetooth(a, New GreisDialect())
            Assert.True(a.Antenne_verbinden())
            Dim Kopf As Byte() = Text.Encoding.ASCII.GetBytes(">>" & (Korrektur.Length + 3).ToString("X3") & "c")
            Assert.True(Angekommen(Function() r.Received, Kopf.Concat(Korrektur).ToArray()))
            Prüfe_Position(Epoche(a), r)
            Assert.Equal(0.8F, a.AkkuStatus1)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class AltusFamilieTests

    ' Altus APS-NR2 over Bluetooth with the controller's NTRIP link: corrections pass unframed.
    <Fact>
    Public Sub APS_NR2_Bluetooth_mit_Controller_NTRIP()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Korrekturen_senden(c)
        Dim a As New GPS_Altus_APS_NR2
        Using r As Receiver = Über_Bluetooth(a, New AltusDialect() With {.Prompt = "BT01>"})
            Assert.True(a.Antenne_verbinden())
            Assert.True(Angekommen(Function() r.Received, Korrektur))
            Prüfe_Position(Epoche(a), r)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

    ' APS-NR2: the battery block (two batteries of 8 bytes from offset 20, 80 % and 60 %) reaches the
    ' controller in two pieces; both charges are read.
    <Fact>
    Public Sub APS_NR2_Akkublock_in_zwei_Teilen()
        Dim c As NtripCaster.Caster = Caster_starten(True)
        Korrekturen_senden(c)
        Dim a As New GPS_Altus_APS_NR2
        Using r As Receiver = Über_Bluetooth(a, New AltusAkkublockGeteilt() With {.Prompt = "BT01>"})
            Assert.True(a.Antenne_verbinden())
            Assert.Equal(0.8F, a.AkkuStatus1)
            Assert.Equal(0.6F, a.AkkuStatus2)
            a.Antenne_trennen()
        End Using
        c.Stop()
    End Sub

    Private Class AltusAkkublockGeteilt
        Inherits AltusDialect
        Public Overrides Function Answer(ByVal line As String) As String
            If Not line.Contains("BatteryStatus") Then Return MyBase.Answer(line)
            Dim Block(31) As Byte
            Block(0) = &H24 : Block(1) = &H40 : Block(14) = 2 : Block(15) = 8 : Block(20) = 80 : Block(21) = 5 : Block(28) = 60 : Block(29) = 5
            Me.Receiver.SendBytes(Block.Take(16).ToArray())
            Threading.Thread.Sleep(300)
            Me.Receiver.SendBytes(Block.Skip(16).ToArray())
            Return Nothing
        End Function
    End Class

    ' Altus APS3 V2 over a serial line: its G24 modem (AT commands) makes the data call to the caster
    ' of the profile and gets its corrections, then the receiver streams NMEA again.
    <Fact>
    Public Sub APS3_V2_seriell_mit_Modem()
        Dim c As NtripCaster.Caster = Caster_starten()
        Using pty As New PtyPaar()
            Dim a As New GPS_Altus_APS3_V2
            Using r As Receiver = Über_Pty(a, New AltusDialect(), pty)
                Assert.True(a.Antenne_verbinden())
                Assert.True(a.Echtzeitkorrekturen_verbunden)
                Assert.Contains("AT+MIPODM=1,8000,""127.0.0.1""," & c.Port & ",0", r.Commands)
                Korrekturen_senden(c)
                Assert.True(Angekommen(Function() r.ModemCorrections, Korrektur))
                Prüfe_Position(Epoche(a), r)
                a.Antenne_trennen()
            End Using
        End Using
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class TrimbleFamilieTests

    ' Trimble SDK (mock GNSS driver): the RTK survey logs in to the caster and gets its corrections,
    ' the driver turns the SDK's observations into NMEA with the mock receiver's position.
    <Fact>
    Public Sub Trimble_MOCK_mit_NTRIP()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Trimble.Ssi.Mock.MockGnssReceiver.Latitude = 50.1234567
        Dim a As New GPS_Trimble_MOCK
        Globale_Objekte.GPS_Antenne = a
        Assert.True(a.Antenne_verbinden())
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Trimble.Ssi.Mock.MockGnssReceiver.CorrectionBytes = 0 AndAlso sw.ElapsedMilliseconds < 10000
            Threading.Thread.Sleep(100)
        End While
        Assert.True(Trimble.Ssi.Mock.MockGnssReceiver.CorrectionBytes > 0)
        Dim e As GPS_Epoche = Epoche(a)
        Assert.Equal(50.1234567, Funktionen.Breite_ToDouble(e.GGA.Daten_GGA.Breite), 6)
        Assert.Equal(545.4, e.GGA.Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel, 3)
        Assert.Equal(0.8F, a.AkkuStatus1, 3)
        a.Antenne_trennen()
        c.Stop()
    End Sub

End Class

<Collection("Antenne")>
Public Class InternesModulTests

    ' Links a fixed port name of the driver (COM2, COM5 …) in the working folder to a pty end.
    Private Shared Function Verknüpfe(ByVal Port As String, ByVal Ziel As String) As String
        Dim Link As String = IO.Path.Combine(Environment.CurrentDirectory, Port)
        If IO.File.Exists(Link) Then IO.File.Delete(Link)
        Process.Start(New ProcessStartInfo("ln", "-sf " & Ziel & " " & Link.Replace("\", "\\")) With {.UseShellExecute = False}).WaitForExit()
        Return Link
    End Function

    ' The controller's internal GNSS module: on a device it does not know the driver opens COM2.
    ' The program collects the lines while the reader stores new ones: the reader keeps running.
    <Fact>
    Public Sub Internes_Modul_an_COM2()
        Using pty As New PtyPaar()
            Dim Link As String = Verknüpfe("COM2", pty.A)
            Try
                Dim a As New GPS_internes_Modul
                Using r As Receiver = Über_Pty(a, New Dialect(), pty)
                    Assert.True(a.Antenne_verbinden())
                    Dim sw As Stopwatch = Stopwatch.StartNew()
                    While sw.ElapsedMilliseconds < 3000
                        a.Hole_NMEA_Daten()
                    End While
                    Prüfe_Position(Epoche(a), r)
                    a.Antenne_trennen()
                End Using
            Finally
                IO.File.Delete(Link)
            End Try
        End Using
    End Sub

    ' South X6: NMEA from its module on COM5; the driver's own NTRIP client writes the caster's
    ' corrections to the module's correction input on COM4.
    <Fact>
    Public Sub South_X6_mit_NTRIP_an_COM4()
        Dim c As NtripCaster.Caster = Caster_starten()
        Korrekturen_senden(c)
        Using pty As New PtyPaar(), pty4 As New PtyPaar()
            Dim Link5 As String = Verknüpfe("COM5", pty.A), Link4 As String = Verknüpfe("COM4", pty4.A)
            Try
                Dim a As New GPS_South_X6
                Using r As Receiver = Über_Pty(a, New Dialect(), pty), Eingang As Receiver = Receiver.OnPty(pty4.B, New Dialect())
                    Eingang.Streaming = False
                    Assert.True(a.Antenne_verbinden())
                    Assert.True(a.Echtzeitkorrekturen_verbunden)
                    Assert.True(Angekommen(Function() Eingang.Received, Korrektur))
                    Prüfe_Position(Epoche(a), r)
                    a.Antenne_trennen()
                End Using
            Finally
                IO.File.Delete(Link5)
                IO.File.Delete(Link4)
            End Try
        End Using
        c.Stop()
    End Sub

    ' Alrinor GG02/03 through the Zeno engine (013): the engine starts and finds the antenna stand-in
    ' on its default port COM1; the driver then reads the engine's NMEA output (GGA, GSA, GGQ) on COM9.
    <Fact>
    Public Sub GG02_03_über_Zeno_Engine()
        Dim Antenne As New ZenoReceiver.Receiver()
        Using pty As New PtyPaar(), pty9 As New PtyPaar()
            Antenne.Start(pty.B)
            ' The controller's virtual port pair: the engine writes to $device\com64, the driver reads COM9.
            Dim Links As String() = {Verknüpfe("COM1", pty.A), Verknüpfe("COM9", pty9.B), Verknüpfe("$device\com64", pty9.A)}
            Dim a As New GPS_Alrinor_GG02_03
            Globale_Objekte.GPS_Antenne = a
            Try
                Assert.True(a.Antenne_verbinden())
                Assert.True(a.Treiber_initialisiert)
                Assert.True(a.Antenne_verbunden)
                Dim e As GPS_Epoche = Epoche(a)
                Assert.NotNull(e)
                Assert.Equal(Antenne.Latitude, Funktionen.Breite_ToDouble(e.GGA.Daten_GGA.Breite), 6)
                Assert.Equal(Antenne.Longitude, Funktionen.Länge_ToDouble(e.GGA.Daten_GGA.Länge), 6)
                Assert.Equal(Antenne.Height, e.GGA.Daten_GGA.Höhe_über_bzw_unter_Meeresspiegel, 3)
                Assert.Equal(0.9, Funktionen.DOP(New List(Of GPS_Datensatz)(e.GSA), Funktionen.unterstützte_DOP_Werte.HDOP), 1)
                Assert.Equal(1.5 * Math.Sqrt(6), e.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter, 3)
                a.Antenne_trennen()
                Assert.False(a.Antenne_verbunden)
            Finally
                a.Treiber_Deinitialisieren()
                Antenne.Stop()
                For Each l As String In Links ' rm: IO.File under MONO_IOMAP misses a name with a backslash
                    Process.Start(New ProcessStartInfo("rm", "-f " & l.Replace("\", "\\")) With {.UseShellExecute = False}).WaitForExit()
                Next
            End Try
        End Using
    End Sub

End Class
