Imports System.Windows.Forms
Imports GEO_mobile
Imports Resco.Controls.DetailView
Imports Xunit

''' <summary>In frmGPS_Messung against the stand-in receiver ("externe NMEA-Daten" on a serial
''' line): reference heights, arc intersection, stake-out, geoid table, transformation sets. The
''' stand-in sends 48.1173 N, 11.5166667 E: by hand (GRS80, UTM 32) Y 32687299.578, X 5332401.245;
''' GGA height + undulation 545.4 + 46.9 = 592.3 m.</summary>
Public Class GNSSTests
    Implements IDisposable

    Private _socat As Process, _gerät As GnssReceiver.Receiver, _f As frmGPS_Messung

    Public Sub Dispose() Implements IDisposable.Dispose
        If Globale_Objekte.GPS_Antenne IsNot Nothing AndAlso Globale_Objekte.GPS_Antenne.Antenne_verbunden Then Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
        Globale_Objekte.GPS_Antenne = Nothing
        Globale_Objekte.myfrmGPSMessung = Nothing
        If _gerät IsNot Nothing Then _gerät.Dispose()
        If _socat IsNot Nothing AndAlso Not _socat.HasExited Then _socat.Kill()
        Dialoge.Beenden()
        Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.keine_Lizenz
        Globale_Objekte.Lizenz.Modul_Geoid = Softlock.Lizenz.Modulstatus.keine_Lizenz
        Globale_Objekte.Transformationssatz_für_GPS = Nothing
        Geoid_Höhen_SQLite.Geoid_DB_schließen()
        Globale_Objekte.Parameter.Höhenstati.Clear()
        If Globale_Objekte.myfrmMain Is Nothing AndAlso Globale_Objekte.myfrmParameter IsNot Nothing Then
            Globale_Objekte.myfrmParameter.Dispose()
            Globale_Objekte.myfrmParameter = Nothing
        End If
        Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
        Globale_Objekte.Parameter.Reset()
    End Sub

    ''' <summary>frmMain, and a new project as it opens one (Messaufbau), with the GPS module licensed.</summary>
    Private Shared Sub Projekt_öffnen(ParamArray punkte()() As Object)
        Programmstart.frmMain_öffnen()
        Messaufbau.Projekt_öffnen(punkte)
        Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Vollversion
        Globale_Objekte.Parameter.GPS_Messung_beenden = False
    End Sub

    Private Shared _nr As Integer
    ''' <summary>The receiver on a socat pty pair, chosen in the settings as a user does; the GNSS
    ''' screen opened from the calculation menu and connected to it, then the test's steps.</summary>
    Private Sub GNSS_öffnen(schritte As Action)
        _nr += 1
        Dim a As String = Pty("gnss15_a" & _nr), b As String = Pty("gnss15_b" & _nr)
        _socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", a, b)) With {.UseShellExecute = False})
        Warten(5000, Function() IO.File.Exists(a) AndAlso IO.File.Exists(b))
        _gerät = GnssReceiver.Receiver.OnPty(b, New GnssReceiver.Dialect())
        If Globale_Objekte.myfrmParameter Is Nothing Then Globale_Objekte.myfrmParameter = New frmParameter(True)
        Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren("externe NMEA-Daten", a)
        Über_Menü(3, Sub(f)
                         _f = DirectCast(f, frmGPS_Messung)
                         Item_klicken(_f, "cmdGPS_Antenne_verbinden")
                         Warten(1500)
                         schritte()
                     End Sub)
    End Sub

    ''' <summary>Types the text into the item's editor and leaves it, as a user does (raises Changed).</summary>
    Private Shared Sub Tippen(f As Object, name As String, text As String)
        Dim item As Item = Feld(Of Item)(f, name)
        Dim dv As DetailView = item.Parent
        dv.SelectedItem = item
        Feld(Of TextBox)(dv, "TextEditor").Text = text
        dv.SelectedItem = Nothing
        Application.DoEvents()
    End Sub

    Private Shared Sub Item_klicken(f As Object, name As String)
        Dim i As Item = Feld(Of Item)(f, name)
        i.OnClicked(i, New ItemEventArgs(i))
    End Sub

    Private Shared Sub Klicken(f As Object, name As String)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Feld(Of Control)(f, name), {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ''' <summary>A short press (MouseDown, MouseUp 100 ms later) of the start/stop button.</summary>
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

    ''' <summary>Measures a point of that number for about 2.5 s (a reference height if given).</summary>
    Private Sub Messen(pnr As String, Optional Sollhöhe As Double = 0)
        Feld(Of DetailView)(_f, "DetailView1").CurrentPageIndex = 1
        Bedienbar(_f, "DetailView1", "cmdMessung_StartStop")
        Eingeben(_f, "txtPNR_N", pnr)
        Eingeben(_f, "txtSH", Sollhöhe)
        Drücken(_f, "cmdMessung_StartStop")
        Warten(2500)
        Drücken(_f, "cmdMessung_StartStop")
    End Sub

    Private Sub Hinzu()
        Klicken(_f, "cmdHinzu")
        Warten(300)
    End Sub

    Private Shared Function Punkt(pnr As String) As Punkt
        Return Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing).Find(Function(q) q.Punktnummer = pnr)
    End Function

    ' Reference height: point 30 is measured with its known height 590.3 m; the screen shows the
    ' height shift dialog (592.3 - 590.3 = 2.000 m), and point 31 measured next is stored with
    ' 592.3 - 2.000 = 590.3 m.
    <Fact>
    Public Sub GNSS_Referenzhöhe()
        Dialoge.Starten()
        Projekt_öffnen()
        GNSS_öffnen(Sub()
            Dim gesehen As String = Nothing
            Dialoge.Antworten(New Action(Of Form)(Sub(d)
                                                      gesehen = d.GetType.Name & ": " & Feld(Of Item)(d, "itmGemittelte_Höhendifferenz").Text
                                                      Klicken(d, "cmdOK")
                                                  End Sub))
            Messen("30", 590.3)
            Dim Sollhöhe As String = Feld(Of Item)(_f, "txtSH").Text
            Hinzu()
            Messen("31")
            Hinzu()
            Assert.Equal("frmGPS_Messung_Referenzhöhen: 2,000 m", gesehen)
            Assert.Equal("590,3", Sollhöhe)
            Assert.Equal(590.3, Punkt("30").Höhen(0).ci, 3)
            Assert.Equal(590.3, Punkt("31").Höhen(0).ci, 3)
        End Sub)
        Assert.Empty(Dialoge.Ausnahmen)
    End Sub

    ' Arc intersection: P1 measured at the stand-in's position, P2 at 48.1174 N (by hand Y 32687299.214,
    ' X 5332412.359, 11.120 m away). Arcs of 4 and 5 m do not meet; arcs of 8 m round P1 and 10 m
    ' round P2 meet right of P1->P2 at Y 32687306.407, X 5332405.412, cutting at 84 gon; point 30 is
    ' stored there.
    <Fact>
    Public Sub GNSS_Bogenschnitt()
        Dialoge.Starten()
        Projekt_öffnen()
        GNSS_öffnen(Sub()
            Messen("30")
            _gerät.Latitude = 48.1174
            Warten(600)
            ' The dialog is driven step by step from a timer while the screen waits for it.
            Dim Winkel As New List(Of String), schritt As Integer, c As Control = Nothing
            Dialoge.Antworten(New Action(Of Form)(Sub(d)
                                                      Dialoge.Gesteuert.Add(d)
                                                      c = d.Controls(0)
                                                  End Sub))
            Dim uhr As New Timer With {.Interval = 500}
            AddHandler uhr.Tick, Sub()
                                     If c Is Nothing Then Return
                                     schritt += 1
                                     If schritt = 1 OrElse schritt = 7 Then Item_klicken(c, "cmdMessen_P2")
                                     If schritt = 9 OrElse schritt = 10 Then
                                         Tippen(c, "txtStreckeS1", If(schritt = 9, "4", "8"))
                                         Tippen(c, "txtStreckeS2", If(schritt = 9, "5", "10"))
                                         Winkel.Add(Feld(Of Item)(c, "itmSchnittwinkel").Text)
                                     End If
                                     If schritt = 11 Then Klicken(c, "cmdOK")
                                     ' Not accepted (a message instead): cancelled, so the test fails rather than waits.
                                     If schritt = 30 Then Dialoge.Ergebnis_setzen(c, DialogResult.Cancel)
                                 End Sub
            uhr.Start()
            Klicken(_f, "cmdBogenschnitt")
            uhr.Dispose()
            Hinzu()
            Dim p As Lage = Punkt("30").Lagen(0)
            Assert.Equal({"kein Schnitt möglich!", "84 Gon"}, Winkel)
            Assert.Equal(32687306.407, p.Y, 0.003)
            Assert.Equal(5332405.412, p.X, 0.003)
        End Sub)
        Assert.Empty(Dialoge.Ausnahmen)
    End Sub

    ' Stake-out (north mode): an unknown target is reported; target 40 lies 3 m east and 4 m
    ' south of the stand-in's position, so the screen shows 3.000 across and 4.000 along.
    <Fact>
    Public Sub GNSS_Absteckung()
        Dialoge.Starten()
        Projekt_öffnen({"40", 32687302.578, 5332397.245})
        GNSS_öffnen(Sub()
            Feld(Of DetailView)(_f, "DetailView1").CurrentPageIndex = 2
            Eingeben(_f, "txtPNR_Absteckung", "99")
            Dim fehlt As String = Feld(Of Item)(_f, "HeaderAbstPkt_Y").Label
            Eingeben(_f, "txtPNR_Absteckung", "40")
            Warten(1000)
            Assert.Equal("nicht vorhanden!", fehlt)
            Assert.Equal(3.0, CDbl(Feld(Of Item)(_f, "HeaderAbsteckungDQ").Text), 0.002)
            Assert.Equal(4.0, CDbl(Feld(Of Item)(_f, "HeaderAbsteckungDL").Text), 0.002)
        End Sub)
        Assert.Empty(Dialoge.Ausnahmen)
    End Sub

    ' Geoid heights from Parameter\Geoid_Beispiel.db (grid 1' x 1.5', N = 47 + 0.06 m a row and
    ' 0.04 m a column from 48.1 N / 11.5 E): at the stand-in (rows 1.038, columns 0.667) by hand
    ' N = 47 + 0.06228 + 0.02667 = 47.089 m, so the height status naming the table stores
    ' 592.3 - 47.089 = 545.211 m. Without the geoid module of the licence the table stays shut.
    <Fact>
    Public Sub GNSS_Geoidhöhe()
        Dialoge.Starten()
        Projekt_öffnen()
        Globale_Objekte.Parameter.Höhenstati = New List(Of Höhenstatus) From {New Höhenstatus With {.HST = "100", .Undulationstabelle = "Geoid_Beispiel"}}
        Globale_Objekte.Parameter.Höhenstati_Speichern()
        Globale_Objekte.Parameter.HST = "100"
        Dim ohne_Lizenz As Boolean = Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing)
        Globale_Objekte.Lizenz.Modul_Geoid = Softlock.Lizenz.Modulstatus.Vollversion
        GNSS_öffnen(Sub()
            Messen("30")
            Hinzu()
            Assert.False(ohne_Lizenz)
            Assert.Equal(545.211, Punkt("30").Höhen(0).ci, 3)
        End Sub)
        Assert.Empty(Dialoge.Ausnahmen)
    End Sub

    ' Transformation set chosen for the project (as frmParameter does): Y' = tp1 + tpo X + tpa Y,
    ' X' = tp2 + tpa X - tpo Y, Z' = Z + shift. With tpo 0.6, tpa 0.8, tp1 -29349000, tp2 15346500,
    ' shift 0.5, by hand Y' = 280.409, X' = 41.250, Z' = 592.8. A set whose file is missing is not used.
    <Fact>
    Public Sub GNSS_Transformationssatz()
        Dialoge.Starten()
        Projekt_öffnen()
        Call New Transformationssatz With {.tp1 = -29349000, .tp2 = 15346500, .tpo = 0.6, .tpa = 0.8, .Hoehenverschub = 0.5}.Speichern("GNSS15")
        Try
            Funktionen.Transformationssatz_für_Projekt_initialisieren("fehlt")
            Dim fehlt As Transformationssatz = Globale_Objekte.Transformationssatz_für_GPS
            Globale_Objekte.Parameter.GPS_Transformationssatz = "GNSS15"
            Funktionen.Transformationssatz_für_Projekt_initialisieren(Globale_Objekte.Parameter.GPS_Transformationssatz)
            GNSS_öffnen(Sub()
                Messen("30")
                Hinzu()
                Dim p As Punkt = Punkt("30")
                Assert.Null(fehlt)
                Assert.Equal(280.409, p.Lagen(0).Y, 0.003)
                Assert.Equal(41.250, p.Lagen(0).X, 0.003)
                Assert.Equal(592.8, p.Höhen(0).ci, 3)
            End Sub)
            Assert.Empty(Dialoge.Ausnahmen)
        Finally
            IO.File.Delete(IO.Path.Combine(Globale_Objekte.TransformationsSätzePfad, "GNSS15.trs"))
        End Try
    End Sub

End Class
