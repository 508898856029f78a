Imports System.Windows.Forms
Imports GEO_mobile
Imports NorbeTia.StandIn
Imports Resco.Controls.DetailView
Imports Xunit

''' <summary>Measuring screens against the stand-in devices.</summary>
Public Class MessungTests
    Implements IDisposable

    ''' <summary>After each test: the devices' links closed and the screens and project let go, so
    ''' the next test (of any class) starts as the program does.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Globale_Objekte.Tachymetertreiber IsNot Nothing Then Globale_Objekte.Tachymetertreiber.SchnittstellenManager_schließen()
        Globale_Objekte.Tachymetertreiber = Nothing
        If Globale_Objekte.GPS_Antenne IsNot Nothing AndAlso Globale_Objekte.GPS_Antenne.Antenne_verbunden Then Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
        Globale_Objekte.GPS_Antenne = Nothing
        Globale_Objekte.myfrmPolarPunktBerechnung = Nothing
        Globale_Objekte.myfrmGPSMessung = Nothing
        If Globale_Objekte.myfrmMain Is Nothing AndAlso Globale_Objekte.myfrmParameter IsNot Nothing Then
            Globale_Objekte.myfrmParameter.Dispose()
            Globale_Objekte.myfrmParameter = Nothing
        End If
        Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
        Globale_Objekte.Parameter.Reset()
    End Sub
    ''' <summary>A short press of a button: MouseDown, and MouseUp 100 ms later (the button waits for
    ''' the release in its MouseDown to tell a press from a long press).</summary>
    Private Shared Sub Drücken(f As Object, name As String)
        Dim b As Control = Feld(Of Control)(f, name)
        Dim a As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        Dim los As New Timer With {.Interval = 100}
        AddHandler los.Tick, Sub()
                                 los.Stop()
                                 GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {a})
                             End Sub
        los.Start()
        GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {a})
        Warten(150)
        los.Dispose()
    End Sub

    Private Shared Sub Klicken(f As Object, name As String)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Feld(Of Control)(f, name), {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ' Station 1 (Y 1000, X 2000), orientation on 2 (due north, 100 m); the stand-in reads Hz 50 gon
    ' to 2, so the orientation is 350 gon; new point 10 at Hz 150, V 100, S 50: bearing 100 gon,
    ' Y 1050, X 2000. Staking out 10 with the stand-in at 49.9 m: along 0.100 m, across 0.
    <Fact>
    Public Sub Polarpunkt_messen()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000}, {"2", 1000, 2100})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_1200.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("geocom")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 50, .V = 100, .Strecke = 100}
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Eingeben(f, "txtPNR_1", "1")
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                Warten(200)
                Eingeben(f, "txtPNR_N", "2")
                Eingeben(f, "cmbPunktcode", 2)
                Drücken(f, "cmdMessung_W")
                Warten(3000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
                Dim Orientierung As New List(Of String)
                Dim OK As New Action(Of Form)(Sub(d)
                                                  Orientierung.Add(d.GetType.Name)
                                                  Klicken(d, "cmdOK")
                                              End Sub)
                Dialoge.Antworten(OK)
                Klicken(f, "cmdHinzu")
                Eingeben(f, "txtPNR_N", "10")
                Eingeben(f, "cmbPunktcode", 0)
                Gerät.Hz = 150 : Gerät.Strecke = 50
                Drücken(f, "cmdMessung_W")
                Warten(3000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
                Klicken(f, "cmdHinzu")
                Warten(300)
                Dim p10 As Lage = Funktionen.Ermittle_Punkt_zu_PNR("10").Lagen(0)
                ' Stake out 10 again: the stand-in now reads 49.9 m at Hz 150.
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 2
                Warten(200)
                Eingeben(f, "txtPNR_Absteckung", "10")
                Gerät.Strecke = 49.9
                Drücken(f, "cmdAbsteckung_R")
                Warten(3000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
                Warten(300)
                Dim dQ As String = Feld(Of Item)(f, "HeaderAbsteckungDQ").Text, dL As String = Feld(Of Item)(f, "HeaderAbsteckungDL").Text
                f.Close()
                Assert.Equal({"frmPolarpunktberechnung_Orientierung"}, Orientierung)
                Assert.Equal("0,000", dQ)
                Assert.Equal("0,100", dL)
                Assert.Empty(Dialoge.Ausnahmen)
                Assert.Contains("%R1Q,17017:2", Gerät.Anfragen)
                Assert.Equal(1050.0, p10.Y, 3)
                Assert.Equal(2000.0, p10.X, 3)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub
    ' The Disto type of the project settings is connected as the calculation menu does it
    ' (Disto_initialisieren). "kein Disto" leaves no driver; the Bluetooth LE driver opens no link
    ' (its InitialisiereVerbindung returns False), so the driver is dropped again.
    <Fact>
    Public Sub Disto_aus_Einstellungen_verbinden()
        Projekt_öffnen()
        Funktionen.Disto_initialisieren(Nothing)
        Assert.Null(Globale_Objekte.Disto)
        Globale_Objekte.Parameter.Distotyp = DistoBasis.getDistoname(DistoBasis.eDistotypen.Alrinor_BluetoothLE)
        Funktionen.Disto_initialisieren(Nothing)
        Warten(3000, Function() Globale_Objekte.Disto Is Nothing)
        Assert.Null(Globale_Objekte.Disto)
    End Sub

    ''' <summary>Calls a private method of a program object (what a grid or pick list would trigger).</summary>
    Private Shared Sub Aufrufen(objekt As Object, name As String, ParamArray args() As Object)
        objekt.GetType.GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objekt, args)
    End Sub

    ' In topography mode the polar screen's line dialog (frmLinienerfassung) takes a line
    ' type from Linienarten.G8L; the ticked line goes to the point being measured and the line
    ' types to the project.
    <Fact>
    Public Sub Linienerfassung_im_Polarpunkt()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Dim f As New frmPolarpunktberechnung
            Globale_Objekte.myfrmPolarPunktBerechnung = f
            f.Show()
            Warten(300)
            Eingeben(f, "txtPNR_1", "1")
            Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
            Eingeben(f, "cmbTopografieModus", 1)
            Eingeben(f, "txtPNR_N", "20")
            Dim gesehen As String = Nothing
            Dialoge.Antworten(New Action(Of Form)(Sub(d)
                                                      gesehen = d.GetType.Name
                                                      Aufrufen(d, "Linienart_hinzu", "Kante")
                                                      Aufrufen(d, "Grid_Punkte_CheckBoxEdit", Nothing, Nothing)
                                                      Klicken(d, "cmdOK")
                                                  End Sub))
            Klicken(f, "cmdAGDialog")
            Warten(500, Function() gesehen IsNot Nothing)
            Dim Linien = Feld(Of List(Of Linienerfassung))(f, "_Linienerfassungen")
            f.Close()
            Assert.Equal("frmLinienerfassung", gesehen)
            Assert.Empty(Dialoge.Ausnahmen)
            Assert.Equal("1-Kante", Assert.Single(Linien).Linienart)
            Assert.Equal(Linienerfassung.eLinienfunktion.Linienpunkt, Linien(0).Linienfunktion)
            Assert.Contains("1-Kante", Globale_Objekte.Parameter.Linienerfassung_Linienarten_in_DB)
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' The instrument menu of the TPS 1200 (not telemetry-capable, so its special menu
    ' ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200), opened from the polar screen as a long press
    ' does: the laser pointer command reaches the stand-in (GeoCOM EDM_Laserpointer 1004 with
    ' 1 = on), and "Schließen" ends the menu.
    <Fact>
    Public Sub Tachymetermenü_steuert_Instrument()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_1200.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("geocom_menue")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM)
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Dim Menü As UserControl = Nothing
                Dim Bedienung As New Timer With {.Interval = 300}
                AddHandler Bedienung.Tick, AddressOf New Menübedienung With {.Ende = Sub(m) Menü = m}.Tick
                Bedienung.Start()
                Funktionen.Zeige_TelemetrieTachymeter_Menü(f, False, Nothing)
                Bedienung.Dispose()
                f.Close()
                Assert.IsType(Of ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200)(Menü)
                Assert.Empty(Dialoge.Ausnahmen)
                Assert.Contains("%R1Q,1004:1", Gerät.Anfragen)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' Error path: the instrument set in the settings does not answer (nothing on its
    ' serial line): the driver reports that the line cannot be opened and no values are taken.
    <Fact>
    Public Sub Polarpunkt_ohne_Instrument()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_1200.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("kein_geraet")
            Dim f As New frmPolarpunktberechnung
            Globale_Objekte.myfrmPolarPunktBerechnung = f
            f.Show()
            Warten(300)
            Eingeben(f, "txtPNR_1", "1")
            Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
            Eingeben(f, "txtPNR_N", "5")
            Drücken(f, "cmdMessung_W")
            Warten(20000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
            Dim Strecke As Object = Feld(Of Item)(f, "txtS").Value, Richtung As Object = Feld(Of Item)(f, "txtR").Value
            f.Close()
            Assert.StartsWith("Fehler beim Öffnen der Schnittstelle (seriell)!", Dialoge.Texte(0))
            Assert.Equal(0.0, CDbl(Strecke))
            Assert.Equal(0.0, CDbl(Richtung))
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' Manual entry (ctrlSRZ): with no instrument set ("manuelle Eingabe") the measuring
    ' button asks for distance, direction and zenith angle; the typed values become the point's
    ' measurement.
    <Fact>
    Public Sub Polarpunkt_manuelle_Eingabe()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Dim f As New frmPolarpunktberechnung
            Globale_Objekte.myfrmPolarPunktBerechnung = f
            f.Show()
            Warten(300)
            Eingeben(f, "txtPNR_1", "1")
            Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
            Eingeben(f, "txtPNR_N", "7")
            Dim Eingabe As String = Nothing
            Dialoge.Antworten(New Action(Of Form)(Sub(d)
                                                      Dim srz As Control = d.Controls(0)
                                                      Eingabe = srz.GetType.Name
                                                      Feld(Of Control)(srz, "txtStrecke").Text = "12.345"
                                                      Feld(Of Control)(srz, "txtRichtung").Text = "234.5678"
                                                      Feld(Of Control)(srz, "txtZenit").Text = "101.0000"
                                                      Klicken(srz, "cmdOK")
                                                  End Sub))
            Drücken(f, "cmdMessung_W")
            Warten(3000, Function() Eingabe IsNot Nothing AndAlso Not Feld(Of Boolean)(f, "Messung_läuft"))
            Warten(300)
            Dim Strecke As Double = CDbl(Feld(Of Item)(f, "txtS").Value), Richtung As Double = CDbl(Feld(Of Item)(f, "txtR").Value), Zenit As Double = CDbl(Feld(Of Item)(f, "txtZ").Value)
            f.Close()
            Assert.Equal("ctrlSRZ", Eingabe)
            Assert.Equal({12.345, 234.5678, 101.0}, {Strecke, Richtung, Zenit})
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' Manual entry on a device whose culture writes a decimal point (en-US): the entry dialogs
    ' (ctrlSRZ, the axis stake-out measures, the line offset) give back the values they show.
    <Fact>
    Public Sub Eingabedialoge_mit_Dezimalpunkt()
        Programmstart.Verbinden()
        Dim Kultur As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Using srz As New ctrlSRZ(12.345, 234.5678, 101), Maße As New ctrlAchsabsteckung_Maße(1.25, 26.24, Double.MinValue), Linie As New ctrlLinienerfassung_NurParalleleÄndern With {.Parallelmaß = 1.5}
                Assert.Equal({12.345, 234.5678, 101.0, 1.25, 26.24, 1.5}, {srz.S, srz.R, srz.Z, Maße.Anlegemaß, Maße.Endmaß, Linie.Parallelmaß})
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Kultur
        End Try
    End Sub

    ''' <summary>A socat pty pair: the program opens A, the stand-in B (started here, ended by its id).</summary>
    Private Shared Function Pty_Paar(name As String) As Process
        Dim a As String = Pty(name & "_a"), b As String = Pty(name & "_b")
        Dim socat As Process = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", a, b)) With {.UseShellExecute = False})
        Warten(5000, Function() IO.File.Exists(a) AndAlso IO.File.Exists(b))
        Return socat
    End Function

    ' The receiver chosen in the settings (plain NMEA on a serial port) is connected in
    ' frmGPS_Messung; the screen shows the stand-in's accuracy (position sigmas 0.012 and 0.016 m:
    ' sqrt(0.012² + 0.016²) = 0.020 m) and PDOP 1.6 (the DOP the project checks). Measuring a point needs the GNSS module of
    ' the licence, which no licence here has: the screen refuses RTK corrections (caster stand-in)
    ' and the measurement, and stores no point.
    <Fact>
    Public Sub GNSS_Punkt_messen()
        Dialoge.Starten()
        Dim socat As Process = Nothing
        Try
            Projekt_öffnen({"1", 1000, 2000})
            socat = Pty_Paar("gnss")
            Using r As GnssReceiver.Receiver = GnssReceiver.Receiver.OnPty(Pty("gnss_b"), New GnssReceiver.Dialect())
                If Globale_Objekte.myfrmParameter Is Nothing Then Globale_Objekte.myfrmParameter = New frmParameter(True)
                Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren("externe NMEA-Daten", Pty("gnss_a"))
                Dim f As New frmGPS_Messung
                Globale_Objekte.myfrmGPSMessung = f
                f.Show()
                Warten(500)
                Dim v As Item = Feld(Of Item)(f, "cmdGPS_Antenne_verbinden")
                v.OnClicked(v, New ItemEventArgs(v))
                Warten(1500)
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                Eingeben(f, "txtPNR_N", "30")
                Drücken(f, "cmdMessung_StartStop")
                Warten(3000)
                If Feld(Of Boolean)(f, "Messung_läuft") Then Drücken(f, "cmdMessung_StartStop")
                Warten(1500)
                Dim verbunden As Boolean = Globale_Objekte.GPS_Antenne.Antenne_verbunden
                ' RTK corrections with the profiles as the RTK settings store them, pointing at the caster
                ' stand-in: the GNSS licence module is needed for them too, so no link is made.
                Dim c As New NtripCaster.Caster("127.0.0.1", 0) With {.User = "nutzer", .Password = "geheim"}
                c.MountPoints.Add("VRS")
                c.Start()
                Globale_Objekte.GPS_RTK_Profil = New Global.NorbeTia.GPS.RTK_Profil With {.IP_Adresse = "127.0.0.1", .Port = CStr(c.Port), .Mountpoint = "VRS",
                    .Benutzername = "nutzer", .Kennwort = "geheim", .Korrektursignal = Global.NorbeTia.GPS.GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3}
                Globale_Objekte.GPS_Internetprofil = New Global.NorbeTia.GPS.Internetprofil With {.APN = "internet", .Profilname = "SIM"}
                Dim k As Item = Feld(Of Item)(f, "cmdGPS_Korrekturdaten_verbinden")
                k.OnClicked(k, New ItemEventArgs(k))
                Warten(500)
                c.Stop()
                Dim RTK_verbunden As Boolean = Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_verbunden
                Dim RTK_Meldungen As Integer = Dialoge.Texte.Count
                Dim KQ As String = Feld(Of Item)(f, "txtKQ_2D_3D").Text, DOP As String = Feld(Of Item)(f, "txtDOP").Text
                f.Close()
                Assert.True(verbunden)
                Assert.Equal("0,020", KQ)
                Assert.Equal("1,6", DOP)
                Assert.False(RTK_verbunden)
                Assert.Equal(1, RTK_Meldungen)
                Assert.All(Dialoge.Texte, Sub(s) Assert.StartsWith("Für das Modul 'GPS-Erfassung' liegt keine Lizenz vor!", s))
                Assert.Null(Funktionen.Ermittle_Punkt_zu_PNR("30"))
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Dialoge.Beenden()
            If socat IsNot Nothing AndAlso Not socat.HasExited Then socat.Kill()
        End Try
    End Sub

    ' With the GNSS module a valid licence carries (set in the in-memory licence only): the
    ' stand-in's epochs (48.1173 N, 11.5166667 E) are averaged and the point is stored; by hand
    ' (GRS80, UTM zone 32, Krüger series) E 687299.578, N 5332401.245, so Y 32687299.578 (zone in
    ' front). Height: GGA height + undulation, 545.4 + 46.9 = 592.3 m for the first n1 epochs,
    ' 592.32 m for the rest (averaged). Then the receiver stops sending: after 6 s a new start is
    ' refused.
    <Fact>
    Public Sub GNSS_Punkt_messen_gemittelt()
        Dialoge.Starten()
        Dim socat As Process = Nothing
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Vollversion
            Globale_Objekte.Parameter.GPS_Messung_beenden = False
            socat = Pty_Paar("gnss_m")
            Using r As GnssReceiver.Receiver = GnssReceiver.Receiver.OnPty(Pty("gnss_m_b"), New GnssReceiver.Dialect())
                If Globale_Objekte.myfrmParameter Is Nothing Then Globale_Objekte.myfrmParameter = New frmParameter(True)
                Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren("externe NMEA-Daten", Pty("gnss_m_a"))
                Dim f As New frmGPS_Messung
                Globale_Objekte.myfrmGPSMessung = f
                f.Show()
                Warten(500)
                Dim v As Item = Feld(Of Item)(f, "cmdGPS_Antenne_verbinden")
                v.OnClicked(v, New ItemEventArgs(v))
                Warten(1500)
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                Eingeben(f, "txtPNR_N", "30")
                Drücken(f, "cmdMessung_StartStop")
                Dim GGA = Feld(Of List(Of Global.NorbeTia.GPS.GPS_Datensatz))(f, "_Messung_GGA")
                Warten(5000, Function() GGA.Count >= 2)
                r.Streaming = False
                Warten(700)
                Dim n1 As Integer = GGA.Count
                r.Height = 545.42 : r.Streaming = True
                Warten(5000, Function() GGA.Count >= n1 + 2)
                Drücken(f, "cmdMessung_StartStop")
                Dim n As Integer = GGA.Count
                Klicken(f, "cmdHinzu")
                Warten(300)
                r.Streaming = False
                Warten(7000)
                Drücken(f, "cmdMessung_StartStop")
                Dim läuft As Boolean = Feld(Of Boolean)(f, "Messung_läuft")
                f.Close()
                Dim p As Punkt = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing).Find(Function(q) q.Punktnummer = "30")
                Assert.Equal(32687299.578, p.Lagen(0).Y, 0.002)
                Assert.Equal(5332401.245, p.Lagen(0).X, 0.002)
                Assert.InRange(n1, 1, n - 1)
                Assert.Equal((n1 * 592.3 + (n - n1) * 592.32) / n, p.Höhen(0).ci, 0.0006)
                Assert.False(läuft)
                Assert.StartsWith("Keine aktuellen GPS-Daten vorhanden!", Assert.Single(Dialoge.Texte))
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.keine_Lizenz
            Dialoge.Beenden()
            If socat IsNot Nothing AndAlso Not socat.HasExited Then socat.Kill()
        End Try
    End Sub

    ' RTK: a South Galaxy G1 chosen in the settings on a serial line, with the RTK and
    ' internet profiles pointing at the caster stand-in: connecting the receiver in the GNSS
    ' screen makes the receiver's modem log in to the caster, and the caster's RTCM frames reach it.
    <Fact>
    Public Sub GNSS_RTK_über_Caster()
        Dialoge.Starten()
        Dim socat As Process = Nothing
        Dim c As New NtripCaster.Caster("127.0.0.1", 0) With {.User = "nutzer", .Password = "geheim"}
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Vollversion
            c.MountPoints.Add("VRS")
            c.Start()
            Globale_Objekte.GPS_RTK_Profil = New Global.NorbeTia.GPS.RTK_Profil With {.IP_Adresse = "127.0.0.1", .Port = CStr(c.Port), .Mountpoint = "VRS",
                .Benutzername = "nutzer", .Kennwort = "geheim", .Korrektursignal = Global.NorbeTia.GPS.GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3}
            Globale_Objekte.GPS_Internetprofil = New Global.NorbeTia.GPS.Internetprofil With {.APN = "internet", .Profilname = "SIM"}
            socat = Pty_Paar("gnss_rtk")
            Using r As GnssReceiver.Receiver = GnssReceiver.Receiver.OnPty(Pty("gnss_rtk_b"), New GnssReceiver.SicDialect())
                If Globale_Objekte.myfrmParameter Is Nothing Then Globale_Objekte.myfrmParameter = New frmParameter(True)
                Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren("SOUTH GALAXY G1", Pty("gnss_rtk_a"))
                Dim f As New frmGPS_Messung
                Globale_Objekte.myfrmGPSMessung = f
                f.Show()
                Warten(500)
                Dim v As Item = Feld(Of Item)(f, "cmdGPS_Antenne_verbinden")
                v.OnClicked(v, New ItemEventArgs(v))
                Dim RTCM As Byte() = {&HD3, 0, 2, &H3E, &HD0, 1, 2, 3}
                For i = 1 To 10
                    c.SendCorrections("VRS", RTCM)
                    Warten(300)
                Next
                Dim verbunden As Boolean = Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_verbunden
                Dim Status As String = Feld(Of Item)(f, "HeaderGPS_Korrekturdaten_Status").Text
                f.Close()
                Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                Assert.True(verbunden)
                Assert.StartsWith("verbunden", Status)
                Assert.Contains(BitConverter.ToString(RTCM), BitConverter.ToString(r.ModemCorrections))
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            c.Stop()
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.keine_Lizenz
            Dialoge.Beenden()
            If socat IsNot Nothing AndAlso Not socat.HasExited Then socat.Kill()
        End Try
    End Sub

    ' Point shift: old point 30 lies 0.100 m east of where the stand-in puts it; measured
    ' again by GNSS under the same number, the screen shows the differences, and the point shift
    ' dialog (point ticked) gives a shift of 0.100 m.
    <Fact>
    Public Sub GNSS_Punktverschub()
        Dialoge.Starten()
        Dim socat As Process = Nothing
        Try
            Projekt_öffnen()
            Dim id As Integer = Globale_Objekte.SQL_Datenbankzugriff.setPunkt(New Punkt With {.Punktnummer = "30"})
            Globale_Objekte.SQL_Datenbankzugriff.setLage(New Lage With {.Y = 32687299.678, .X = 5332401.246, .Lagestatus = "-00", .ist_Alt_Lage = True}, id)
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Vollversion
            Globale_Objekte.Parameter.GPS_Messung_beenden = False
            socat = Pty_Paar("gnss_pv")
            Using r As GnssReceiver.Receiver = GnssReceiver.Receiver.OnPty(Pty("gnss_pv_b"), New GnssReceiver.Dialect())
                If Globale_Objekte.myfrmParameter Is Nothing Then Globale_Objekte.myfrmParameter = New frmParameter(True)
                Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren("externe NMEA-Daten", Pty("gnss_pv_a"))
                Dim f As New frmGPS_Messung
                Globale_Objekte.myfrmGPSMessung = f
                f.Show()
                Warten(500)
                Dim v As Item = Feld(Of Item)(f, "cmdGPS_Antenne_verbinden")
                v.OnClicked(v, New ItemEventArgs(v))
                Warten(1500)
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                Eingeben(f, "txtPNR_N", "30")
                Drücken(f, "cmdMessung_StartStop")
                Warten(2500)
                Drücken(f, "cmdMessung_StartStop")
                Klicken(f, "cmdHinzu")
                Warten(300)
                Dim gesehen As String = Nothing
                Dialoge.Antworten(New Action(Of Form)(Sub(d)
                                                          gesehen = d.GetType.Name
                                                          Dim g As Resco.Controls.SmartGrid.SmartGrid = Feld(Of Resco.Controls.SmartGrid.SmartGrid)(d, "Grid_Punkte")
                                                          g.Rows(0)(0) = "True"
                                                          Klicken(d, "cmdOK")
                                                      End Sub))
                Klicken(f, "cmdPunktverschub")
                Dim Text As String = Feld(Of Control)(f, "cmdPunktverschub").Text
                f.Close()
                Assert.StartsWith("Differenzen zu PNR 30", Dialoge.Texte(0))
                Assert.Equal("frmGPS_Messung_Punktverschub", gesehen)
                Assert.Equal("Verschub = 0,100", Text)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.keine_Lizenz
            Dialoge.Beenden()
            If socat IsNot Nothing AndAlso Not socat.HasExited Then socat.Kill()
        End Try
    End Sub

    ' Point shift of two points moved 0.100 m north, one 0.010 m east and one 0.010 m west: the
    ' mean direction is north, not south.
    <Fact>
    Public Sub Punktverschub_Richtung_um_Nord()
        Projekt_öffnen()
        Dim nr As Integer = 30
        For Each Ost As Double In {0.01, -0.01}
            nr += 1
            Dim id As Integer = Globale_Objekte.SQL_Datenbankzugriff.setPunkt(New Punkt With {.Punktnummer = CStr(nr)})
            Globale_Objekte.SQL_Datenbankzugriff.setLage(New Lage With {.Y = 1000 + Ost, .X = 2000.1, .Lagestatus = "-00", .ist_Alt_Lage = True}, id)
            Globale_Objekte.SQL_Datenbankzugriff.setLage(New Lage With {.Y = 1000, .X = 2000, .Lagestatus = "-00"}, id)
        Next
        Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
        Dim dX, dY, Strecke, Richtung As Double
        Funktionen.GPS.Punktverschub("31,32", dX, dY, Strecke, Richtung)
        Dim Vollkreis As Double = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(2 * Math.PI)
        Assert.InRange(Math.Cos(Richtung / Vollkreis * 2 * Math.PI), 0.99, 1.0)
    End Sub

End Class

''' <summary>Works the instrument menu once it is shown: laser pointer, then "Schließen".</summary>
Friend Class Menübedienung
    Public Ende As Action(Of UserControl)
    Private _fertig As Boolean
    Public Sub Tick(sender As Object, e As EventArgs)
        If _fertig Then Return
        Dim Menü As UserControl = Nothing
        For Each w As Form In Application.OpenForms
            If TypeOf w Is MideVo_Controls.NorbeTia_OverlayForm AndAlso w.Controls.Count > 0 Then Menü = TryCast(w.Controls(0), UserControl)
        Next
        If Menü Is Nothing Then Return
        _fertig = True
        Ende(Menü)
        Dim Laser As Item = Programmstart.Element(Of Item)(Menü, "cmdLaserpointer")
        Laser.OnClicked(Laser, New ItemEventArgs(Laser))
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(Menü, "cmdSchließen"), {EventArgs.Empty})
    End Sub

End Class
