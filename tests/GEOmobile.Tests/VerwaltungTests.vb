Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports Xunit

' Administration page (frmMain.4.vb CtrlMenü1_Menüpunkt_gewählt, "NorbeTia - Verwaltung"), behind the
' licence check as Programmstart opens frmMain.
Public Class VerwaltungTests

    Private Shared Function Daten(name As String) As String
        Return IO.Path.Combine(Globale_Objekte.DatenPfad, name)
    End Function

    ' Clicks a button of a form (its Click handler, as the button raises it).
    Private Shared Sub Knopf(f As Object, name As String)
        Dim m = f.GetType().GetMethod(name & "_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If m Is Nothing Then Throw New InvalidOperationException(name & "? " & f.GetType().Name & ": " & DirectCast(f, Control).Controls("Text")?.Text)
        m.Invoke(f, {Nothing, EventArgs.Empty})
    End Sub

    ' The answer to the program's input box: the text typed in, then OK.
    Private Shared Function Eingabe(text As String) As Action(Of Form)
        Return Sub(fenster)
                   Dim box As Control = Dialoge.Dialoginhalt(fenster)
                   Programmstart.Element(Of Control)(box, "TextBox1").Text = text
                   Knopf(box, "cmdOK")
               End Sub
    End Function

    ' The answer to a ShowDialog form: its button clicked once the form has been shown (a dialog
    ' whose Load pumps messages is seen by the answering timer while it still loads).
    Private Shared Function Mit(name As String) As Action(Of Form)
        Return Gezeigt(Sub(fenster) Knopf(fenster, name))
    End Function

    Private Shared Function Gezeigt(aktion As Action(Of Form)) As Action(Of Form)
        Return Sub(fenster)
                   Dim da As Boolean = False, ticks As Integer = 0
                   AddHandler fenster.Shown, Sub() da = True
                   Dim uhr As New Timer With {.Interval = 100}
                   AddHandler uhr.Tick, Sub()
                                            ticks += 1
                                            If Not da AndAlso ticks < 5 Then Return
                                            uhr.Dispose()
                                            aktion(fenster)
                                        End Sub
                   uhr.Start()
               End Sub
    End Function

    ' A form the program keeps and shows again (Dialoge answers each window once): answered when it
    ' is shown next.
    Private Shared Sub Wieder_gezeigt(fenster As Form, aktion As Action(Of Form))
        Dim uhr As New Timer With {.Interval = 200}
        AddHandler uhr.Tick, Sub()
                                 If Not fenster.Visible Then Return
                                 uhr.Dispose()
                                 aktion(fenster)
                             End Sub
        uhr.Start()
    End Sub

    ' frmMain opened as Main does, as in a new process (a test before may have loaded the forms and
    ' left a project name or the exit flags).
    Private Shared Function Öffnen(Optional arbeitsdateien_lassen As Boolean = False) As frmMain
        If Not arbeitsdateien_lassen Then
            For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "*_tmp.db*") : IO.File.Delete(d) : Next
        End If
        Globale_Objekte.Forms_laden_abgeschlossen = False
        Globale_Objekte.Projektname = ""
        Globale_Objekte.Beenden_ohne_Nachfrage = False
        Globale_Objekte.Beenden_Änderungen_Verwerfen = False
        Return Programmstart.frmMain_öffnen()
    End Function

    ' The menu entry of the administration page chosen as a user does (double click).
    Private Shared Sub Menü(f As frmMain, index As Integer)
        Dim m As ctrlMenü = Programmstart.Element(Of ctrlMenü)(f, "CtrlMenü1")
        Do Until Programmstart.Element(Of Control)(m, "cmdTitel").Text.Contains("Verwaltung")
            m.Menü_wechseln(True)
        Loop
        Dim liste = Programmstart.Element(Of Resco.Controls.AdvancedList.AdvancedList)(m, "AdvancedList1")
        liste.SelectedRow = liste.DataRows(index)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(liste, {EventArgs.Empty})
    End Sub

    ' The project's row chosen in the project list.
    Private Shared Sub Wählen(f As frmMain, projekt As String)
        Dim grid = Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "GridProjekte")
        For i As Integer = 0 To grid.Rows.Count - 1
            If grid.Rows(i)(1).ToString() = projekt Then grid.ActivateCell(i, 0) : Return
        Next
        Throw New InvalidOperationException(projekt)
    End Sub

    ' A project database made by the program (new, opened, exit writes it back).
    Private Shared Sub Projekt_anlegen(name As String)
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, name & "*") : IO.File.Delete(d) : Next
        Dim f As frmMain = Öffnen()
        Dialoge.Antworten(Eingabe(name), Mit("cmdOK"))
        Knopf(f, "cmdProjekt_neu")
        Beenden(f)
    End Sub

    ' Menu "Beenden": confirmed, the working copy is written back.
    Private Shared Sub Beenden(f As frmMain)
        Dialoge.Antworten("OK")
        Menü(f, 9)
        Programmstart.frmMain_schließen()
    End Sub

    Private Shared Function Tabellen(datei As String) As List(Of String)
        Dim l As New List(Of String)
        Using c As New SQLiteConnection("Data Source=" & datei & ";Version=3;")
            c.Open()
            Using cmd As New SQLiteCommand("SELECT name FROM sqlite_master WHERE type='table'", c)
                Using r = cmd.ExecuteReader()
                    While r.Read() : l.Add(r.GetString(0)) : End While
                End Using
            End Using
        End Using
        Return l
    End Function

    ' A new project gets its schema and is opened as the working copy <name>_tmp.db; exit
    ' writes it back and removes the working copy.
    <Fact>
    Public Sub Projekt_neu_öffnen_und_beenden()
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Neu1*") : IO.File.Delete(d) : Next
        Dialoge.Starten()
        Try
            Dim f As frmMain = Öffnen()
            Dialoge.Antworten(Eingabe("Neu1"), Mit("cmdOK"))
            Knopf(f, "cmdProjekt_neu")
            Assert.Equal("Neu1", Globale_Objekte.Projektname)
            Assert.True(IO.File.Exists(Daten("Neu1_tmp.db")))
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains("NorbeTia beenden?", Dialoge.Texte)
        Assert.False(IO.File.Exists(Daten("Neu1_tmp.db")))
        Assert.Contains("PUNKTE", Tabellen(Daten("Neu1.db")))
    End Sub

    ' A name with characters a file name cannot hold is refused, the input is asked again.
    <Fact>
    Public Sub Projekt_neu_ungültiger_Name()
        Dialoge.Starten()
        Try
            Dim f As frmMain = Öffnen()
            Dialoge.Antworten(Eingabe("a/b"), Nothing, Nothing)
            Knopf(f, "cmdProjekt_neu")
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains("Der Projektname enthält ungültige Zeichen - bitte korrigieren!", Dialoge.Texte)
        Assert.False(IO.File.Exists(Daten("a/b.db")))
    End Sub

    ' A button of the form clicked (the button raises its Click).
    Private Shared Sub Klicken(f As Control, name As String)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(f, name), {EventArgs.Empty})
    End Sub

    ' A name typed with its extension in capitals ("Neu6.DB") gives the project "Neu6".
    <Fact>
    Public Sub Projekt_neu_Endung_groß()
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Neu6*") : IO.File.Delete(d) : Next
        Dialoge.Starten()
        Try
            Dim f As frmMain = Öffnen()
            Dialoge.Antworten(Eingabe("Neu6.DB"), Mit("cmdOK"))
            Klicken(f, "cmdProjekt_neu")
            Assert.Equal("Neu6", Globale_Objekte.Projektname)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.True(IO.File.Exists(Daten("Neu6.db")))
    End Sub

    ' The open project renamed to a name with characters a file name cannot hold is refused; the
    ' project stays as it is.
    <Fact>
    Public Sub Offenes_Projekt_umbenennen_ungültiger_Name()
        Dialoge.Starten()
        Try
            Projekt_anlegen("Offen7")
            Dim f As frmMain = Projekt_öffnen("Offen7")
            Wählen(f, "Offen7")
            Dialoge.Antworten(Eingabe("a/b"))
            Klicken(f, "cmdProjekt_umbenennen")
            Assert.Equal("Offen7", Globale_Objekte.Projektname)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Der neue Projektname enthält unzulässige Zeichen!"))
        Assert.True(IO.File.Exists(Daten("Offen7.db")))
    End Sub

    ' Rename and info of a closed project, then delete it.
    <Fact>
    Public Sub Projekt_umbenennen_Info_löschen()
        Dialoge.Starten()
        Try
            Projekt_anlegen("Alt2")
            For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Neu2*") : IO.File.Delete(d) : Next
            Dim f As frmMain = Öffnen()
            Wählen(f, "Alt2")
            Dialoge.Antworten(Eingabe("Neu2"))
            Knopf(f, "cmdProjekt_umbenennen")
            Assert.True(IO.File.Exists(Daten("Neu2.db")))
            Assert.False(IO.File.Exists(Daten("Alt2.db")))
            Wählen(f, "Neu2")
            Knopf(f, "cmdProjekt_Info")
            Dialoge.Antworten("Löschen", "Löschen")
            Knopf(f, "cmdProjekt_löschen")
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("NEU2") AndAlso t.Contains("Punkte: 0") AndAlso t.Contains("Meßstapel: 1"))
        Assert.False(IO.File.Exists(Daten("Neu2.db")))
    End Sub

    ' A working copy left over from a crash is found at start and written back (Save).
    <Fact>
    Public Sub Arbeitsdatei_wiederherstellen()
        Dialoge.Starten()
        Try
            Projekt_anlegen("Rest3")
            IO.File.Copy(Daten("Rest3.db"), Daten("Rest3_tmp.db"))
            Using c As New SQLiteConnection("Data Source=" & Daten("Rest3_tmp.db") & ";Version=3;")
                c.Open()
                Using cmd As New SQLiteCommand("CREATE TABLE MARKE (X INTEGER)", c) : cmd.ExecuteNonQuery() : End Using
            End Using
            Dim f As frmMain = Öffnen(True)
            Assert.True(Programmstart.Element(Of Control)(f, "lbArbeitsdatei").Visible)
            Knopf(f, "cmdSpeichern")
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.False(IO.File.Exists(Daten("Rest3_tmp.db")))
        Assert.Contains("MARKE", Tabellen(Daten("Rest3.db")))
    End Sub

    ' The first value of a query on a closed project database.
    Private Shared Function Wert(datei As String, sql As String) As Object
        Using c As New SQLiteConnection("Data Source=" & datei & ";Version=3;")
            c.Open()
            Using cmd As New SQLiteCommand(sql, c)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' A project opened from the list (its parameters confirmed).
    Private Shared Function Projekt_öffnen(name As String) As frmMain
        Dim f As frmMain = Öffnen()
        Wählen(f, name)
        Dialoge.Antworten(Mit("cmdOK"))
        Knopf(f, "cmdProjekt_öffnen")
        Return f
    End Function

    ' Batches: a further one is refused while the last one is still empty; the batch gets a name.
    <Fact>
    Public Sub Stapel_hinzu_benennen()
        Dialoge.Starten()
        Try
            Projekt_anlegen("Stapel4")
            Dim f As frmMain = Projekt_öffnen("Stapel4")
            Dialoge.Antworten(Gezeigt(Sub(st As Form)
                                          Knopf(st, "cmdStapelHinzu")
                                          Dialoge.Antworten(Eingabe("Nordseite"))
                                          Knopf(st, "cmdStapelUmbenennen")
                                          Knopf(st, "cmdAuftragsnr_OK")
                                      End Sub))
            Menü(f, 1)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Im aktuellen Meßstapel sind noch keine Berechnungen vorhanden!"))
        Assert.Equal("Nordseite", Wert(Daten("Stapel4.db"), "SELECT BEMERKUNG FROM BERECHNUNGEN WHERE DATEI = '1' AND TYP = " & CInt(Berechnung.Typdefinitionen.Dateibeginn)))
    End Sub

    ' The point filter with a start number and a symbol code gives only the points that have both.
    <Fact>
    Public Sub Punktfilter_Nummer_und_Symbolcode()
        Dim gefunden As List(Of Punkt) = Nothing
        Dialoge.Starten()
        Try
            Projekt_anlegen("Filter12")
            Dim f As frmMain = Projekt_öffnen("Filter12")
            For Each p In {"1 5", "21 9"}.Select(Function(z) z.Split(" "c))
                Dim pk As New Punkt With {.Punktnummer = p(0), .Symbolcode = p(1)}
                pk.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST : pk.Lagen(0).Y = 1000 : pk.Lagen(0).X = 2000
                Assert.True(pk.Speichern())
            Next
            gefunden = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(New Punktfilter With {.PNR_von = "1", .SY = "9"})
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal("21", Assert.Single(gefunden).Punktnummer)
    End Sub

    ' Exit and discard asks twice, then drops the working copy and keeps the project as it was.
    <Fact>
    Public Sub Beenden_und_verwerfen()
        Dim vorher As Date
        Dialoge.Starten()
        Try
            Projekt_anlegen("Verw5")
            vorher = IO.File.GetLastWriteTime(Daten("Verw5.db"))
            Dim f As frmMain = Projekt_öffnen("Verw5")
            Globale_Objekte.SQL_Datenbankzugriff.setParameter("Marke", "1")
            Dialoge.Antworten("OK", "OK")
            Menü(f, 10)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Contains("Wirklich beenden und verwerfen?", Dialoge.Texte)
        Assert.False(IO.File.Exists(Daten("Verw5_tmp.db")))
        Assert.Null(Wert(Daten("Verw5.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'marke'"))
    End Sub

    ' A GEO8 point file in Import\ taken into the project (menu "Projekt importieren", type
    ' "Projekt aus GEO8 (Datei)"); a file that is not GEO8 brings nothing.
    <Theory>
    <InlineData("Geo8a", "v4~1001|:|4500000.123|:|5600000.456|:|100.5|:||:||:||:|1|:||:||:||:|1~1002|:|4500010.000|:|5600000.456|:|101.000|:||:||:||:|1|:||:||:||:|1~L|:|1001|:|1002|:|1|:|0", 2L)>
    <InlineData("Geo8b", "Dies ist keine GEO8-Datei", 0L)>
    Public Sub Import_GEO8_Datei(name As String, inhalt As String, punkte As Long)
        IO.File.WriteAllText(IO.Path.Combine(Globale_Objekte.ImportPfad, name & ".pkt"), inhalt.Replace("~", vbCrLf))
        Dialoge.Starten()
        Try
            Projekt_anlegen(name)
            Dim f As frmMain = Projekt_öffnen(name)
            Dialoge.Antworten(Gezeigt(Sub(d As Form)
                                          Dim typ = Programmstart.Element(Of Resco.Controls.DetailView.ItemComboBox)(d, "cmbDatenaustauschTyp")
                                          typ.SelectedIndex = 1
                                          Dim grid = Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(d, "GridDateien")
                                          For r As Integer = 0 To grid.Rows.Count - 1
                                              If grid.Rows(r)(0).ToString().StartsWith(name) Then grid.ActivateCell(r, 0)
                                          Next
                                          ' after the import: its report, the note on the new LST, and the
                                          ' project settings it opens for that LST
                                          If punkte > 0 Then Dialoge.Antworten(Nothing, Nothing) : Wieder_gezeigt(Globale_Objekte.myfrmParameter, Sub(p) Knopf(p, "cmdAbbrechen"))
                                          Knopf(d, "cmdOK")
                                          If d.Visible Then d.Close()
                                      End Sub))
            Menü(f, 4)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal(punkte, Wert(Daten(name & ".db"), "SELECT COUNT(*) FROM PUNKTE"))
        If punkte > 0 Then Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Importvorgang beendet!"))
        If punkte = 0 Then Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("In der Datei wurden keine von NorbeTia verwertbaren Daten gefunden!"))
    End Sub

    ' A tap on a button where the user sees it: the control under its centre takes the click (a list
    ' lying over the button would take it instead).
    Private Shared Function Tippen(name As String) As Action(Of Form)
        Return Sub(f)
                   Dim knopf As Control = Programmstart.Element(Of Control)(f, name)
                   Dim getroffen As Control = f.GetChildAtPoint(New Drawing.Point(knopf.Left + knopf.Width \ 2, knopf.Top + knopf.Height \ 2))
                   Assert.Same(knopf, getroffen)
                   GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(getroffen, {EventArgs.Empty})
               End Sub
    End Function

    ' Project settings (menu "Projekt- & Systemeinstellungen"), driven step by step with OK and
    ' Abbrechen tapped on the screen: Abbrechen leaves the values as they were; an interface the chosen
    ' instrument does not support is refused; the point number step, the LST's mean easting and the
    ' GNSS antenna's serial number are stored in the PARAMETER table.
    <Fact>
    Public Sub Einstellungen_speichern()
        Dim vorher As String = Nothing, nach_Abbrechen As String = Nothing, im_Projekt As String = Nothing, alt As Integer
        Dim Felder As Func(Of Form, String) = Function(p) Programmstart.Element(Of Resco.Controls.DetailView.Item)(p, "txtmittlRechtswert").Text & "|" & Programmstart.Element(Of Resco.Controls.DetailView.Item)(p, "txtGNSS_Seriennummer").Text
        Dim Schnittstelle As Func(Of Form, Resco.Controls.DetailView.ItemComboBox) = Function(p) Programmstart.Element(Of Resco.Controls.DetailView.ItemComboBox)(p, "cmbTachymeterSchnittstelle")
        Dialoge.Starten()
        Try
            Projekt_anlegen("Par7")
            Dim f As frmMain = Projekt_öffnen("Par7")
            ' the steps alone answer the settings, from the moment they show
            Dialoge.Gesteuert.Add(Globale_Objekte.myfrmParameter)
            Wieder_gezeigt(Globale_Objekte.myfrmParameter, BerechnungTests.Schritte(Sub(p) vorher = Felder(p), BerechnungTests.Ein("txtmittlRechtswert", "32"),
                                                                                    BerechnungTests.Ein("txtGNSS_Seriennummer", "SN4711"), Tippen("cmdAbbrechen")))
            Menü(f, 3)
            im_Projekt = Globale_Objekte.Parameter.mittlerer_Rechtswert & "|" & Globale_Objekte.Parameter.GPS_Seriennummer_Antenne
            Dialoge.Gesteuert.Add(Globale_Objekte.myfrmParameter)
            Wieder_gezeigt(Globale_Objekte.myfrmParameter, BerechnungTests.Schritte(
                           Sub(p)
                               nach_Abbrechen = Felder(p)
                               alt = Schnittstelle(p).SelectedIndex
                               Schnittstelle(p).SelectedIndex = Array.FindIndex(Schnittstelle(p).Items, Function(i) i.ToString().Contains("USB"))
                           End Sub, Tippen("cmdOK"), Sub(p) Schnittstelle(p).SelectedIndex = alt,
                           BerechnungTests.Ein("txtPNInkrement", "7"), BerechnungTests.Ein("txtmittlRechtswert", "32"), BerechnungTests.Ein("txtGNSS_Seriennummer", "SN4711"), Tippen("cmdOK")))
            Menü(f, 3)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal("0|", vorher)
        Assert.Equal(vorher, nach_Abbrechen)
        Assert.Equal("0|", im_Projekt)
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Die USB-Schnittstelle wird vom gewählten Tachymetertreiber nicht unterstützt."))
        Assert.Equal("7", Wert(Daten("Par7.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'pninkrement'"))
        Assert.Equal("32", Wert(Daten("Par7.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'mittlrechtswert'"))
        Assert.Equal("SN4711", Wert(Daten("Par7.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'gps_seriennummer_antenne'"))
    End Sub

    ' A save of the settings that fails part way (the mean terrain height emptied): the error is
    ' shown and nothing of it is kept, not even the GNSS serial number written before the failure.
    <Fact>
    Public Sub Einstellungen_speichern_fehlgeschlagen()
        Dialoge.Starten()
        Try
            Projekt_anlegen("Par45")
            Dim f As frmMain = Projekt_öffnen("Par45")
            Dialoge.Gesteuert.Add(Globale_Objekte.myfrmParameter)
            Wieder_gezeigt(Globale_Objekte.myfrmParameter, BerechnungTests.Schritte(BerechnungTests.Ein("txtGNSS_Seriennummer", "SN4711"),
                                                                                    BerechnungTests.Ein("txtmittlGelHöhe", ""), Tippen("cmdOK")))
            Menü(f, 3)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Fehler beim Speichern der Parameter!"))
        Assert.NotEqual("SN4711", Wert(Daten("Par45.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'gps_seriennummer_antenne'"))
    End Sub

    ' A control the program shows in its own overlay window (no modal form): acted on once it is there.
    Private Shared Sub Sobald(Of T As Control)(aktion As Action(Of T))
        Dim uhr As New Timer With {.Interval = 150}
        AddHandler uhr.Tick, Sub()
                                 For Each fenster As Form In Application.OpenForms
                                     Dim c As T = fenster.Controls.OfType(Of T).FirstOrDefault()
                                     If c Is Nothing OrElse Not c.Visible Then Continue For
                                     uhr.Dispose()
                                     aktion(c)
                                     Return
                                 Next
                             End Sub
        uhr.Start()
    End Sub

    ' Program info shows the program's version, whole within its window (the overlay takes the main
    ' window's size); its licence overview lists the modules of the licence (here the one a passed check
    ' leaves, with no module licensed).
    <Fact>
    Public Sub Programminfo_und_Lizenzübersicht()
        Dim version As String = Nothing, geoint As String = Nothing, gps As String = Nothing, im_Fenster As Boolean
        Dialoge.Starten()
        Try
            Projekt_anlegen("Info8")
            Dim f As frmMain = Projekt_öffnen("Info8")
            Sobald(Of ctrlProgrammInfo)(Sub(info)
                                            version = Programmstart.Element(Of Resco.Controls.DetailView.Item)(info, "itmVersion").Text
                                            im_Fenster = f.ClientRectangle.Contains(info.Bounds)
                                            Sobald(Of ctrlLizenzübersicht)(Sub(lz)
                                                                               geoint = Programmstart.Element(Of Resco.Controls.DetailView.Item)(lz, "ItemGEOINT").Text
                                                                               gps = Programmstart.Element(Of Resco.Controls.DetailView.Item)(lz, "ItemGPS_ERFASSUNG").Text
                                                                               Knopf(lz, "cmdOK")
                                                                           End Sub)
                                            Knopf(info, "cmdLizenzInfo")
                                            Knopf(info, "cmdOK")
                                        End Sub)
            Menü(f, 6)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal("13.5.27.1", version)
        Assert.True(im_Fenster)
        Assert.Equal("keine Lizenz", geoint)
        Assert.Equal("keine Lizenz", gps)
    End Sub

    ' Map view (menu "Grafik"): the project's three points and the line 1-2 are drawn in the
    ' window; a number it does not hold (2.5 sorts between 2 and 3) selects nothing; the key "l"
    ' switches the lines off; the display setting is kept in the project.
    <Fact>
    Public Sub Grafik_Einstellung_gespeichert()
        Dim gezeichnet As New List(Of Boolean)
        Dim gewählt As Boolean = True
        Dialoge.Starten()
        Try
            Projekt_anlegen("Karte9")
            Dim f As frmMain = Projekt_öffnen("Karte9")
            For Each p In {"1 1000 2000", "2 1060 2000", "3 1030 2080"}.Select(Function(z) z.Split(" "c))
                Dim pk As New Punkt With {.Punktnummer = p(0)}
                pk.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST : pk.Lagen(0).Y = CDbl(p(1)) : pk.Lagen(0).X = CDbl(p(2))
                Assert.True(pk.Speichern())
            Next
            Globale_Objekte.SQL_Datenbankzugriff.setLinie(New Linie_aus_Datenbank With {.PNR1 = "1", .PNR2 = "2"})
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Globale_Objekte.Linien_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getLinien(Nothing, False)
            Dialoge.Antworten(Gezeigt(Sub(k)
                                          Aktivieren(k)
                                          Dim bild = Programmstart.Element(Of ctrlPunktmatrix_mit_Scrolling)(k, "picGrafik"), m = Karte(k)
                                          m.Refresh()
                                          ' The picture the matrix shows: drawn at each point and halfway along the line, white inside the triangle.
                                          Dim b = Programmstart.Element(Of Drawing.Bitmap)(m, "bmp"), s = bild.Panel1.AutoScrollPosition
                                          Dim farbig = Function(x As Double, y As Double) {-1, 0}.Any(Function(d) New Drawing.Rectangle(0, 0, b.Width, b.Height).Contains(CInt(x) - s.X + d, CInt(y) - s.Y + d) AndAlso
                                                                                                                      b.GetPixel(CInt(x) - s.X + d, CInt(y) - s.Y + d).ToArgb <> Drawing.Color.White.ToArgb)
                                          If b IsNot Nothing Then
                                              gezeichnet.AddRange(m.Punkte.Select(Function(p) farbig(p.X, p.Y)))
                                              gezeichnet.Add(farbig((m.Punkte(0).X + m.Punkte(1).X) / 2, (m.Punkte(0).Y + m.Punkte(1).Y) / 2))
                                              gezeichnet.Add(farbig(m.Punkte(2).X, (m.Punkte(0).Y + m.Punkte(2).Y) / 2))
                                          End If
                                          Try ' caught so that the window still closes; gewählt then stays True
                                              gewählt = m.Punkt_wählen_mit_Umkreissuche("2.5")
                                          Catch ex As ArgumentOutOfRangeException
                                          End Try
                                          k.GetType().GetMethod("frmPunktmatrix_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(k, {k, New KeyPressEventArgs("l"c)})
                                          k.Close()
                                      End Sub))
            Menü(f, 7)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal({True, True, True, True, False}, gezeichnet)
        Assert.False(gewählt)
        Assert.Equal("0", Wert(Daten("Karte9.db"), "SELECT WERT FROM PARAMETER WHERE BEZ = 'linien_anzeigen'"))
    End Sub

    ' Map view of a circle and a tree measured with their AUTOgraf symbol codes (32 "r=", 6 "kr="):
    ' each is drawn in the line type set for AUTOgraf areas or trees in geoint.ini.
    <Fact>
    Public Sub Grafik_AUTOgraf_Kreis_und_Baum_in_Linienart()
        Dim arten As New List(Of String)
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen, "Gebäude")
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Bäume, "Baumkrone")
        Dialoge.Starten()
        Try
            Projekt_anlegen("Karte32")
            Dim f As frmMain = Projekt_öffnen("Karte32")
            Dim b As New Berechnung("1", Berechnung.Typdefinitionen.Ziele_erfassen)
            Assert.True(b.Speichern())
            For Each p In {"1 1000 32 nl Haus r=2", "2 1060 6 nl Linde kr=4"}.Select(Function(z) z.Split({" "c}, 4))
                Dim pk As New Punkt With {.Punktnummer = p(0), .Symbolcode = p(2)}
                pk.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST : pk.Lagen(0).Y = CDbl(p(1)) : pk.Lagen(0).X = 2000
                Assert.True(pk.Speichern())
                Dim z As New Berechnungsschritt(b.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen)
                z.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, p(0))
                z.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, p(2))
                z.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung, p(3))
                z.Speichern()
            Next
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Dialoge.Antworten(Gezeigt(Sub(k)
                                          Aktivieren(k)
                                          arten.AddRange(Karte(k).Linien.Select(Function(l) l.Punkt_1_Nummer & " " & l.Art))
                                          k.Close()
                                      End Sub))
            Menü(f, 7)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
            GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen, "")
            GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Bäume, "")
        End Try
        Assert.Equal({"1 gebäude", "2 baumkrone"}, arten.OrderBy(Function(a) a))
    End Sub

    ' Automatic GEO8 exchange: the timer finds Import\<name>.s beside <name>.pkt and imports the
    ' point file into a new project <name>.db; the request file is removed.
    <Fact>
    Public Sub GEO8_Austausch_automatisch()
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Auto7*") : IO.File.Delete(d) : Next
        Dialoge.Starten()
        Try
            Dim f As frmMain = Öffnen()
            IO.File.WriteAllLines(IO.Path.Combine(Globale_Objekte.ImportPfad, "Auto7.pkt"), {"v4", "1001|:|4500000.123|:|5600000.456|:|100.5|:||:||:||:|1|:||:||:||:|1"})
            IO.File.WriteAllText(IO.Path.Combine(Globale_Objekte.ImportPfad, "Auto7.s"), "")
            Dim bis As Date = Date.Now.AddSeconds(30)
            Do While IO.File.Exists(IO.Path.Combine(Globale_Objekte.ImportPfad, "Auto7.s")) AndAlso Date.Now < bis
                Application.DoEvents() : Threading.Thread.Sleep(50)
            Loop
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.False(IO.File.Exists(IO.Path.Combine(Globale_Objekte.ImportPfad, "Auto7.s")))
        Assert.Equal(1L, Wert(Daten("Auto7.db"), "SELECT COUNT(*) FROM PUNKTE"))
    End Sub

    ' Automatic backup: with backup switched on in geoint.ini, the project's working copy is
    ' copied into "<backup folder>\NorbeTia Sicherung" while it is worked on.
    <Fact>
    Public Sub Automatische_Sicherung()
        Dim ordner As String = IO.Path.Combine(IO.Path.GetTempPath(), "Sicherung30")
        If IO.Directory.Exists(ordner) Then IO.Directory.Delete(ordner, True)
        IO.Directory.CreateDirectory(ordner)
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Sicherung_Aktiv, "1")
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Sicherung_Verzeichnis, ordner)
        GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Sicherung_Intervall, "0")
        Funktionen._Sicherung_Aktiv = Nothing
        Dialoge.Starten()
        Try
            Projekt_anlegen("Sich30")
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
            GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.Sicherung_Aktiv, "0")
            Funktionen._Sicherung_Aktiv = Nothing
        End Try
        Assert.Contains("PUNKTE", Tabellen(IO.Path.Combine(ordner, "NorbeTia Sicherung", "Sich30.db")))
    End Sub

End Class
