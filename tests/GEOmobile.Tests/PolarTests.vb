Imports System.Windows.Forms
Imports GEO_mobile
Imports NorbeTia.StandIn
Imports Resco.Controls.DetailView
Imports Xunit

''' <summary>Axis stake-out, eccentric points and the telemetry menu against the stand-in total station.</summary>
Public Class PolarTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        If Globale_Objekte.Tachymetertreiber IsNot Nothing Then Globale_Objekte.Tachymetertreiber.SchnittstellenManager_schließen()
        Globale_Objekte.Tachymetertreiber = Nothing
        Globale_Objekte.myfrmPolarPunktBerechnung = Nothing
        Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
        Globale_Objekte.Parameter.Reset()
    End Sub

    Private Shared Sub Aufrufen(c As Control, methode As String, a As Object)
        GetType(Control).GetMethod(methode, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {a})
    End Sub

    ''' <summary>A short press of a button (MouseDown, MouseUp 100 ms later).</summary>
    Private Shared Sub Drücken(f As Object, name As String)
        Dim b As Control = Feld(Of Control)(f, name)
        Dim a As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
        Dim los As New Timer With {.Interval = 100}
        AddHandler los.Tick, Sub()
                                 los.Stop()
                                 Aufrufen(b, "OnMouseUp", a)
                             End Sub
        los.Start()
        Aufrufen(b, "OnMouseDown", a)
        Warten(150)
        los.Dispose()
    End Sub

    Private Shared Sub Klicken(f As Object, name As String)
        Aufrufen(Feld(Of Control)(f, name), "OnClick", EventArgs.Empty)
        Application.DoEvents()
    End Sub

    ''' <summary>A tap where the button lies on the screen: the X server gives it to the window on top there.</summary>
    Private Shared Sub Tippen(f As Form, name As String)
        Dim b As Control = Feld(Of Control)(f, name)
        Dim p As Drawing.Point = b.PointToScreen(New Drawing.Point(b.Width \ 2, b.Height \ 2))
        Process.Start(New ProcessStartInfo("xdotool", "mousemove " & p.X & " " & p.Y & " click 1") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Private Shared Sub Messen(f As Object)
        Drücken(f, "cmdMessung_W")
        Warten(5000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
        Warten(300)
    End Sub

    ' The screen opened from the calculation menu. Station 1 (Y 1000, X 2000), orientation
    ' on 2 (due north): the stand-in reads Hz 50, so the orientation is 350 gon. Eccentric point 11 at Hz 150 (bearing 100), S 50, V 100 with
    ' 0.5 m along the line and 1 m to the right: Y 1000 + 50.5, X 2000 - 1.
    ' Axis 3 (1100, 1970) -> 4 (1100, 2070), target 2.00 right at 30.25 along; the stand-in puts
    ' the prism at Hz 150, S 101.9 = Y 1101.9, X 2000: along 30.000, right 1.900, so the prism
    ' must go 0.250 forward and 0.100 to the right. OK with no end point set is refused.
    <Fact>
    Public Sub Achsabsteckung_und_Exzentrum()
        Dialoge.Starten()
        Try
            Programmstart.frmMain_öffnen()
            Projekt_öffnen({"1", 1000, 2000}, {"2", 1000, 2100}, {"3", 1100, 1970}, {"4", 1100, 2070})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_1200.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("polar_achse")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 50, .V = 100, .Strecke = 100}
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Über_Menü(2, Sub(f)
                                 Eingeben(f, "txtPNR_1", "1")
                                 Dim dv As DetailView = Feld(Of DetailView)(f, "DetailView1")
                                 dv.CurrentPageIndex = 1
                                 Warten(200)
                                 Bedienbar(f, "DetailView1", "cmdMessung_W", "cmdHinzu")
                                 Eingeben(f, "txtPNR_N", "2")
                                 Eingeben(f, "cmbPunktcode", 2)
                                 Messen(f)
                                 Dialoge.Antworten(New Action(Of Form)(Sub(d) Klicken(d, "cmdOK")))
                                 Klicken(f, "cmdHinzu")
                                 Eingeben(f, "txtPNR_N", "11")
                                 Eingeben(f, "cmbPunktcode", 0)
                                 Gerät.Hz = 150 : Gerät.Strecke = 50
                                 Messen(f)
                                 Eingeben(f, "txtLEH", 0.5)
                                 Eingeben(f, "txtSE", 1.0)
                                 Tippen(f, "cmdHinzu")
                                 Warten(300)
                                 Dim p11 As Lage = Funktionen.Ermittle_Punkt_zu_PNR("11").Lagen(0)
                                 dv.CurrentPageIndex = 3
                                 Warten(200)
                                 Eingeben(f, "txtSG_Punkt_A", "3")
                                 Klicken(f, "cmdSG_OK")
                                 Warten(400)
                                 Dim Meldungen As New List(Of String)(Dialoge.Texte)
                                 Eingeben(f, "txtSG_Punkt_E", "4")
                                 Eingeben(f, "txtSG_Sollwert_Y", 2.0)
                                 Eingeben(f, "txtSG_Sollwert_X", 30.25)
                                 Klicken(f, "cmdSG_OK")
                                 Eingeben(f, "txtPNR_N", "12")
                                 Gerät.Strecke = 101.9
                                 Messen(f)
                                 Dim Anzeige = From n In {"Header_pnl_SG_X", "Header_pnl_SG_Y", "Header_pnl_SG_dX", "Header_pnl_SG_dY"} Select Feld(Of Item)(f, n).Text
                                 Assert.Equal(1050.5, p11.Y, 3)
                                 Assert.Equal(1999.0, p11.X, 3)
                                 Assert.StartsWith("Bitte legen Sie den Endpunkt der Referenzgeraden fest.", Meldungen.Last)
                                 Assert.Equal({"30,000", "1,900", "0,250", "0,100"}, Anzeige.ToArray)
                             End Sub)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' With a T/DI that reports its prompt as a status message (its driver's setting
    ' "Statusmeldungen ausgeben"): W shows "Bitte ALL-Taste drücken" in the polar screen's status line
    ' (005 EventStatusMeldung, joined as Main joins it); the stand-in's ALL key then sends the block.
    <Fact>
    Public Sub TDI_Statusmeldung_ALL_Taste()
        Dialoge.Starten()
        Dim Einstellung = Global.NorbeTia.Tachymeter.Parameter.eSpezielle_Einstellung.Statusmeldungen_ausgeben
        Try
            Programmstart.frmMain_öffnen()
            Projekt_öffnen({"1", 512.25, 734.5})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TDI.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("tdi_status")
            Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Einstellung) = "1"
            Using Gerät As New Tachymeter(Protokoll.GSI) With {.Gsi16 = False, .Hz = 45.5, .V = 102.125, .Strecke = 12.345}
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Über_Menü(2, Sub(f)
                                 Eingeben(f, "txtPNR_1", "1")
                                 Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                                 Eingeben(f, "txtPNR_N", "5")
                                 Drücken(f, "cmdMessung_W")
                                 ' the instrument waits for its key: the status line on the polar screen still holds the prompt, whole
                                 Warten(3000)
                                 Dim Zeile As Label = f.Controls.OfType(Of Label).Single(Function(l) l.Text = "Bitte ALL-Taste drücken")
                                 Assert.InRange(TextRenderer.MeasureText(Zeile.Text, Zeile.Font).Width, 1, Zeile.ClientSize.Width)
                                 Assert.InRange(TextRenderer.MeasureText(Zeile.Text, Zeile.Font).Height, 1, Zeile.ClientSize.Height)
                                 Gerät.Taste_drücken()
                                 Warten(5000, Function() Not Feld(Of Boolean)(f, "Messung_läuft"))
                                 Assert.Equal(12.345, CDbl(Feld(Of Item)(f, "txtS").Value), 3)
                                 ' what the screen shows: the measured values with their places, the station's Y and X
                                 Assert.Equal({"12,345", "45,5", "102,125"}, (From n In {"txtS", "txtR", "txtZ"} Select Feld(Of Item)(f, n).Text).ToArray)
                                 Assert.Equal({"512,250", "734,500"}, (From n In {"Header1Pkt_Y", "Header1Pkt_X"} Select Feld(Of Item)(f, n).Label).ToArray)
                             End Sub)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Global.NorbeTia.Tachymeter.Parameter.Spezielle_Einstellung(Einstellung) = "0"
            Dialoge.Beenden()
        End Try
    End Sub

    ' Axis start point 5 is stored without a position: the screen says so and clears the field;
    ' end point 4 then leaves the axis uncomputed instead of reading the missing position.
    <Fact>
    Public Sub Achsabsteckung_Punkt_ohne_Lage()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000}, {"4", 1100, 2070})
            Globale_Objekte.SQL_Datenbankzugriff.setPunkt(New Punkt With {.Punktnummer = "5"})
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Dim f As New frmPolarpunktberechnung
            Globale_Objekte.myfrmPolarPunktBerechnung = f
            f.Show()
            Warten(300)
            Eingeben(f, "txtPNR_1", "1")
            Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 3
            Warten(200)
            Eingeben(f, "txtSG_Punkt_A", "5")
            Eingeben(f, "txtSG_Punkt_E", "4")
            Dim A As String = Feld(Of Item)(f, "txtSG_Punkt_A").Text, Länge As String = Feld(Of Item)(f, "HeaderSG_Länge").Text
            f.Close()
            Assert.StartsWith("Keine Lage im aktuellen LST zu Punkt 5 vorhanden!", Dialoge.Texte(0))
            Assert.Equal({"0", ""}, {A, Länge})
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' Sights on 8 as position target (stored without a position, kept with "Ignorieren") and on 2
    ' as height target (HP=50): no sight gives a position orientation, so no 0/0 mean. The axis
    ' stake-out measurement (its orientation dialog accepted) shows numbers, not NaN.
    <Fact>
    Public Sub Orientierung_ohne_Lageziel()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000}, {"2", 1000, 2100}, {"3", 1100, 1970}, {"4", 1100, 2070})
            Globale_Objekte.SQL_Datenbankzugriff.setPunkt(New Punkt With {.Punktnummer = "8"})
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_1200.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("polar_ohne_lageziel")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM) With {.Hz = 50, .V = 100, .Strecke = 100}
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Eingeben(f, "txtPNR_1", "1")
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 1
                Warten(200)
                Eingeben(f, "txtPNR_N", "8")
                Eingeben(f, "cmbPunktcode", 2)
                Messen(f)
                Dialoge.Antworten("Ignorieren")
                Klicken(f, "cmdHinzu")
                Eingeben(f, "txtPNR_N", "2")
                Eingeben(f, "cmbPunktcode", 3)
                Eingeben(f, "txtBemerkungZielpunkt", "HP=50")
                Messen(f)
                Klicken(f, "cmdHinzu")
                Feld(Of DetailView)(f, "DetailView1").CurrentPageIndex = 3
                Warten(200)
                Eingeben(f, "txtSG_Punkt_A", "3")
                Eingeben(f, "txtSG_Punkt_E", "4")
                Eingeben(f, "txtSG_Sollwert_Y", 2.0)
                Eingeben(f, "txtSG_Sollwert_X", 30.25)
                Klicken(f, "cmdSG_OK")
                Eingeben(f, "txtPNR_N", "12")
                Dialoge.Antworten(New Action(Of Form)(Sub(d) Klicken(d, "cmdOK")))
                Messen(f)
                Dim Anzeige As String = String.Join(" ", From n In {"Header_pnl_SG_X", "Header_pnl_SG_Y", "Header_pnl_SG_dX", "Header_pnl_SG_dY"} Select Feld(Of Item)(f, n).Text)
                f.Close()
                Assert.Matches("^-?\d+,\d{3}( -?\d+,\d{3}){3}$", Anzeige)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ''' <summary>Opens the instrument menu as F6 does (Zeige_TelemetrieTachymeter_Menü waits in a loop of
    ''' its own); once the menu shows, a timer works it: the given item is clicked, then "Schließen".</summary>
    Private Shared Function Menü_bedienen(f As Form, Knopf As String, Optional vorher As Action = Nothing) As UserControl
        Dim Menü As UserControl = Nothing
        Dim Uhr As New Timer With {.Interval = 300}
        AddHandler Uhr.Tick, Sub()
                                 If Menü IsNot Nothing Then Return
                                 For Each w As Form In Application.OpenForms
                                     If TypeOf w Is MideVo_Controls.NorbeTia_OverlayForm AndAlso w.Controls.Count > 0 Then Menü = TryCast(w.Controls(0), UserControl)
                                 Next
                                 If Menü Is Nothing Then Return
                                 If vorher IsNot Nothing Then vorher()
                                 Dim k As Item = Feld(Of Item)(Menü, Knopf)
                                 k.OnClicked(k, New ItemEventArgs(k))
                                 Klicken(Menü, "cmdSchließen")
                             End Sub
        Uhr.Start()
        Funktionen.Zeige_TelemetrieTachymeter_Menü(f, False, Nothing)
        Uhr.Dispose()
        Return Menü
    End Function

    ' An Alrinor with telemetry (TPS/TS+ext. Funk) set in the settings; F6 shows its
    ' telemetry menu, whose lock button locks on the prism: GeoCOM AUT_LockIn (9013) reaches the
    ' stand-in and the menu shows the lock.
    <Fact>
    Public Sub Telemetriemenü_Alrinor_einloggen()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_TS_extFunk.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("alrinor_menue")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM)
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Dim Menü As UserControl = Menü_bedienen(f, "cmdLockStatus")
                Dim Eingeloggt As Boolean = Feld(Of Boolean)(Menü, "_Lockstatus_ein")
                f.Close()
                Assert.IsType(Of ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS)(Menü)
                Assert.True(Eingeloggt)
                Assert.Contains("%R1Q,9013:", Gerät.Anfragen)
                Assert.Empty(Dialoge.Texte)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    ' Lock: the lock button searches the prism and, as it forces automatic log-in for the
    ' search, logs in: the stand-in gets *SJ3 with log-in 0, then with log-in 1 (it answers ACK,
    ' then OK 300 ms later, as an instrument does once it has found the prism).
    <Fact>
    Public Sub Telemetriemenü_Prisma_einloggen()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Sokkia_IX_Robotik.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("sokkia_lock")
            Using Gerät As New Tachymeter(Protokoll.Sokkia)
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Seite.SetValue(Nothing, 1)
                Dim Menü As UserControl = Menü_bedienen(f, "cmdLockStatus")
                Dim Eingeloggt As Boolean = Feld(Of Boolean)(Menü, "_Lockstatus_ein")
                f.Close()
                Assert.True(Eingeloggt)
                Assert.Equal({"*SJ3 0,0,9999,,,,", "*SJ3 0,1,9999,,,,"}, Gerät.Anfragen.Where(Function(a) a.StartsWith("*SJ3")))
                Assert.Empty(Dialoge.Texte)
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Seite.SetValue(Nothing, 0)
            Dialoge.Beenden()
        End Try
    End Sub

    ' Error path: the Sokkia set in the settings is not on its line. The menu still
    ' opens; its lock button (prism search) reports the failed search with the driver's code -1
    ' (line not open) and the lock stays off.
    <Fact>
    Public Sub Telemetriemenü_ohne_Instrument()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Sokkia_IX_Robotik.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("kein_sokkia")
            Dim f As New frmPolarpunktberechnung
            Globale_Objekte.myfrmPolarPunktBerechnung = f
            f.Show()
            Warten(300)
            Seite.SetValue(Nothing, 1)
            Dim Menü As UserControl = Menü_bedienen(f, "cmdLockStatus")
            Dim Eingeloggt As Boolean = Feld(Of Boolean)(Menü, "_Lockstatus_ein")
            f.Close()
            Assert.IsType(Of ctrlTelemetrieTachymeterMenü_SOKKIA)(Menü)
            Assert.False(Eingeloggt)
            Assert.StartsWith("Fehler beim Öffnen der Schnittstelle (seriell)!", Dialoge.Texte(0))
            Assert.Contains("Prisma nicht gefunden / Fehler: -1", Dialoge.Texte)
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            Seite.SetValue(Nothing, 0)
            Dialoge.Beenden()
        End Try
    End Sub

    ' Error path: the Alrinor stops answering while its menu is open (the stand-in goes
    ' off the line); the lock reports the failed log-in with the driver's code and stays off.
    <Fact>
    Public Sub Telemetriemenü_Instrument_antwortet_nicht_mehr()
        Dialoge.Starten()
        Try
            Projekt_öffnen({"1", 1000, 2000})
            Globale_Objekte.Parameter.Tachymetertyp = Global.NorbeTia.Tachymeter.Alrinor_TPS_TS_extFunk.Tachymetername
            Globale_Objekte.Parameter.Tachymeterschnittstelle = Pty("alrinor_stumm")
            Using Gerät As New Tachymeter(Protokoll.GeoCOM)
                Gerät.StartSeriell(Globale_Objekte.Parameter.Tachymeterschnittstelle)
                Dim f As New frmPolarpunktberechnung
                Globale_Objekte.myfrmPolarPunktBerechnung = f
                f.Show()
                Warten(300)
                Dim Menü As UserControl = Menü_bedienen(f, "cmdLockStatus", AddressOf Gerät.Dispose)
                Dim Eingeloggt As Boolean = Feld(Of Boolean)(Menü, "_Lockstatus_ein")
                f.Close()
                Assert.False(Eingeloggt)
                Assert.DoesNotContain("%R1Q,9013:", Gerät.Anfragen)
                Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Prisma nicht gefunden / Fehler: "))
                Assert.Empty(Dialoge.Ausnahmen)
            End Using
        Finally
            Dialoge.Beenden()
        End Try
    End Sub

    Private Shared ReadOnly Seite As Reflection.FieldInfo = GetType(Funktionen).GetField("_TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)

End Class
