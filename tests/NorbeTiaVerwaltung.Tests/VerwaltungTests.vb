Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports NorbeTia_Verwaltung
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of frmMain on a stand-in device (a folder, see stubs/OpenNETCF.Desktop.Communication)
''' holding one installation "\Program Files\GEO mobile" with its Parameter files. Each job is done
''' as the user does it: its tab shown, its button clicked (a hidden or disabled button takes no
''' click), a cell's value set. Message boxes answer with their default button; their texts are
''' read back from GsMessageBox.Meldungen.
''' </summary>
Public Class VerwaltungTests
    Implements IDisposable

    ''' <summary>
    ''' Private and public instance members: Ctl reaches the form's controls with these, and the
    ''' Windows Forms internals used for dialogs, key presses and data errors are reached the same
    ''' way.
    ''' </summary>
    Private Const Alle As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    ''' <summary>
    ''' A new folder per test instance, named with a GUID without hyphens, so tests never share
    ''' device files; Dispose deletes it.
    ''' </summary>
    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "nt010_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The Parameter folder of the installation inside the device folder "geraet", which
    ''' RAPI_Geraeteordner points to below.
    ''' </summary>
    Private ReadOnly _Parameter As String = Path.Combine(_Ordner, "geraet", "Program Files", "GEO mobile", "Parameter")
    Private _Form As frmMain
    ''' <summary>The answer waiting for the next file dialog; it ends with the test.</summary>
    Private _Dialogantwort As Timer
    ''' <summary>The installation source and the version file beside the program, where the program looks for them.</summary>
    Private ReadOnly _Mobil As String = Path.Combine(Application.StartupPath, "mobil")
    ''' <summary>
    ''' The update test writes this file as the version the program offers; Dispose deletes it
    ''' because the program folder is shared by all tests.
    ''' </summary>
    Private ReadOnly _Version As String = Path.Combine(Application.StartupPath, "Ver_2.0")
    ''' <summary>
    ''' Only the Compact Framework tests create this folder; Dispose removes it when present.
    ''' </summary>
    Private ReadOnly _CF As String = Path.Combine(Application.StartupPath, "CompactFramework")

    ''' <summary>
    ''' The device folder and its files must exist before the form is created and shown, since its
    ''' first poll reads them: the start test finds Erdradius 6380 and one symbol code from the
    ''' files written here.
    ''' </summary>
    Public Sub New()
        ' The form is created and driven on this thread, so it runs under de-DE.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Directory.CreateDirectory(_Parameter)
        ' The program file goes one level above Parameter, into "GEO mobile", which the start test
        ' then sees as the found installation.
        File.WriteAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe"), "")
        File.WriteAllText(Path.Combine(_Parameter, "SY.xml"), "<?xml version=""1.0""?><ArrayOfSymbolcode><Symbolcode><Wert>1</Wert><Bezeichner>Baum</Bezeichner><Kataster>true</Kataster><Topografie>true</Topografie></Symbolcode></ArrayOfSymbolcode>")
        File.WriteAllText(Path.Combine(_Parameter, "Exzentren.xml"), "<ArrayOfExzentrum><Exzentrum><zustaendigestelle>linear</zustaendigestelle><Wert>0.10</Wert><Bezeichner>Stein</Bezeichner></Exzentrum></ArrayOfExzentrum>")
        File.WriteAllText(Path.Combine(_Parameter, "geoint.ini"), "[GEOINT]" & vbCrLf & "Erdradius = 6380" & vbCrLf)
        File.WriteAllText(Path.Combine(_Parameter, "Linienarten.G8L"), "<Linienarten><Linienart Name=""Zaun"" Width=""2"" DashStyle=""0"" Color=""-16776961"" NorbeTia=""true"" /></Linienarten>")
        ' Device access goes to the folder "geraet"; tests that need no device delete that folder.
        Environment.SetEnvironmentVariable("RAPI_Geraeteordner", Path.Combine(_Ordner, "geraet"))
        ' An empty answer queue and a cleared message list for each test, so LetzteMeldung and the
        ' searches of Meldungen see only this test's messages.
        GsMessageBox.Antworten = New Queue(Of DialogResult)
        GsMessageBox.Meldungen.Clear()
        ' The main form as the application framework makes it (My.Forms.frmMain), shown; its device poll runs once.
        Dim Formulare As Object = GetType(frmMain).Assembly.GetType("NorbeTia_Verwaltung.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        ' Reading the frmMain property gives the form instance held by My.Forms.
        _Form = CType(Formulare.GetType.GetProperty("frmMain").GetValue(Formulare), frmMain)
        ' A 50 ms poll lets the device be found quickly; once the label reads "Verbunden..." the
        ' timer stops, so later polls run only where a test enables it again.
        Ctl(Of Timer)("Timer1").Interval = 50
        _Form.Show()
        Warte_auf(Function() Ctl(Of Label)("lbVerbindungsstatus").Text.StartsWith("Verbunden"))
        Ctl(Of Timer)("Timer1").Enabled = False
    End Sub

    ''' <summary>Pumps the message loop until Bedingung holds (at most 10 s).</summary>
    Private Sub Warte_auf(Bedingung As Func(Of Boolean))
        ' On timeout Warte_auf just returns, and the caller's next assertion then fails with the
        ' real state.
        Dim Ende As Date = Now.AddSeconds(10)
        Do Until Bedingung() OrElse Now > Ende
            ' The form belongs to this thread, so timer ticks and other queued messages run only
            ' while DoEvents pumps the loop.
            Application.DoEvents() : Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Shows the tab page Seite, with every tab page it lies on, as the user selects them.</summary>
    Private Sub Reiter(Seite As String)
        ' Walking Parent from the control up to the form pushes the innermost tab page first;
        ' enumerating the stack then yields the outermost first, so each TabControl is already
        ' shown when its page is chosen.
        Dim Seiten As New Stack(Of TabPage)
        ' Seite is itself a TabPage, so it is the first one pushed.
        Dim c As Control = Ctl(Of Control)(Seite)
        Do Until c Is Nothing
            If TypeOf c Is TabPage Then Seiten.Push(CType(c, TabPage))
            c = c.Parent
        Loop
        For Each p As TabPage In Seiten
            ' A tab page's parent is its TabControl; DoEvents lets the selection handlers run
            ' before the next level is chosen.
            CType(p.Parent, TabControl).SelectedTab = p
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>Clicks the button as the user does: only a visible, enabled button takes the click.</summary>
    Private Sub Klick(Knopf As String)
        Ctl(Of Button)(Knopf).PerformClick()
        ' Runs what the click queued before the test reads the form.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The answer timer goes first so it cannot tick into a disposed form.
        _Dialogantwort?.Dispose()
        _Form.Dispose()
        ' Its fonts are finalized here, not at process exit: there libgdiplus freed one twice (abort in GdipDeleteFont) and the test host hung.
        GC.Collect() : GC.WaitForPendingFinalizers()
        ' Recursive delete of the device folder and of every file Datei wrote.
        Directory.Delete(_Ordner, True)
        ' These sit beside the program and would otherwise reach the next test; File.Delete does
        ' nothing for a missing file.
        If Directory.Exists(_Mobil) Then Directory.Delete(_Mobil, True)
        File.Delete(_Version)
        If Directory.Exists(_CF) Then Directory.Delete(_CF, True)
    End Sub

    ''' <summary>
    ''' WithEvents controls are properties and plain ones fields, so the property is tried first; a
    ''' name that is neither makes GetField return Nothing, and the call throws.
    ''' </summary>
    Private Function Ctl(Of T)(Name As String) As T
        Dim p As PropertyInfo = GetType(frmMain).GetProperty(Name, Alle)
        Return CType(If(p IsNot Nothing, p.GetValue(_Form), GetType(frmMain).GetField(Name, Alle).GetValue(_Form)), T)
    End Function

    ''' <summary>
    ''' Writes the text into the test folder and returns the full path; a name with subfolders needs
    ''' them to exist, as the licence in the update test does.
    ''' </summary>
    Private Function Datei(Name As String, Inhalt As String) As String
        Dim Pfad As String = Path.Combine(_Ordner, Name)
        File.WriteAllText(Pfad, Inhalt)
        Return Pfad
    End Function

    Private Function LetzteMeldung() As String
        ' The newest message; with none collected the index is -1 and the list throws.
        Return GsMessageBox.Meldungen(GsMessageBox.Meldungen.Count - 1)
    End Function

    ''' <summary>Answers the next file dialog of the program with the given file, as a user would.</summary>
    Private Sub Dateidialog_antwortet(Datei As String)
        ' Only one answer waits at a time: a newer one replaces the older.
        _Dialogantwort?.Dispose()
        ' The dialog blocks the test thread inside Klick; this timer ticks in the dialog's own
        ' message loop and looks for it every 200 ms until it is open.
        Dim t As New Timer With {.Interval = 200}
        _Dialogantwort = t
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.GetType.Name = "DialogForm" Then
                                       ' Stopped first, so no second tick answers while the
                                       ' open/save handler runs.
                                       t.Stop()
                                       ' The dialog form's private field "owner" holds the
                                       ' FileDialog it shows.
                                       Dim dlg As Object = f.GetType.GetField("owner", Alle).GetValue(f)
                                       CType(GetType(FileDialog).GetField("fileNameComboBox", Alle).GetValue(dlg), ComboBox).Text = Datei
                                       ' Typing the name into the file name box and invoking the
                                       ' open/save handler does what a user's entry and click do.
                                       GetType(FileDialog).GetMethod("OnClickOpenSaveButton", Alle).Invoke(dlg, {Nothing, EventArgs.Empty})
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>A small 'mobil' folder: the program, and a Parameter folder with one file the device lacks and one it has.</summary>
    Private Sub Installationsdateien_anlegen()
        Directory.CreateDirectory(Path.Combine(_Mobil, "Parameter"))
        File.WriteAllText(Path.Combine(_Mobil, "GEO mobile.exe"), "neu")
        ' This geoint.ini holds no Erdradius, so an installation that still shows "Erdradius =
        ' 6380" kept the device's copy.
        File.WriteAllText(Path.Combine(_Mobil, "Parameter", "geoint.ini"), "[GEOINT]")
        File.WriteAllText(Path.Combine(_Mobil, "Parameter", "LST.xml"), "<ArrayOfStandardWert />")
    End Sub

    <Fact>
    Public Sub Start_findet_Installation_und_liest_ihre_Einstellungen()
        ' The installation is named by its lower-case device path with a trailing backslash.
        Assert.Equal("\program files\geo mobile\", CStr(Ctl(Of Janus.Windows.EditControls.UIComboBox)("cmbGEOINTInstallation_Einrichtung").SelectedValue))
        Assert.Equal(6380D, Ctl(Of NumericUpDown)("txtErdradius").Value)
        ' The grid's new-row placeholder is not counted; SY.xml holds one Symbolcode.
        Assert.Equal(1, Ctl(Of DataGridView)("DataGridView_SY").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
    End Sub

    <Fact>
    Public Sub Tabellen_bearbeiten_und_auf_dem_Geraet_speichern()
        Reiter("TabPage_SY_XML")
        ' Edits on two pages reach the device with one click on OK; geoint.ini is written too and
        ' keeps Erdradius 6380.
        Ctl(Of DataGridView)("DataGridView_SY").Rows(0).Cells("Bezeichner").Value = "Laubbaum"
        Reiter("TabPage_Exzentren_XML")
        Ctl(Of DataGridView)("DataGridView_Exzentren").Rows(0).Cells("Wert").Value = "0.25"
        Klick("cmdOK")
        Assert.Contains("<Bezeichner>Laubbaum</Bezeichner>", File.ReadAllText(Path.Combine(_Parameter, "SY.xml")))
        Assert.Contains("<Wert>0.25</Wert>", File.ReadAllText(Path.Combine(_Parameter, "Exzentren.xml")))
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
    End Sub

    <Fact>
    Public Sub Exzentren_Wert_nimmt_keine_Buchstaben()
        Dim Grid As DataGridView = Ctl(Of DataGridView)("DataGridView_Exzentren")
        Reiter("TabPage_Exzentren_XML")
        Grid.CurrentCell = Grid.Rows(0).Cells(1)
        Grid.BeginEdit(True)
        ' Sends one character to the cell's editing control and returns Handled: True means the
        ' control swallowed the key.
        Dim Taste = Function(c As Char)
                        Dim e As New KeyPressEventArgs(c)
                        GetType(Control).GetMethod("OnKeyPress", Alle).Invoke(Grid.EditingControl, {e})
                        Return e.Handled
                    End Function
        Assert.True(Taste("x"c))
        Assert.False(Taste("5"c))
    End Sub

    <Fact>
    Public Sub Exzentren_ungueltigen_Wert_melden()
        Reiter("TabPage_Exzentren_XML")
        Dim Grid As DataGridView = Ctl(Of DataGridView)("DataGridView_Exzentren")
        ' Windows Forms' grid raises DataError when it shows an Art its list lacks (a file of another
        ' version); Mono's grid raises it only from a failed commit, which these text columns never have.
        Dim Fehler As New DataGridViewDataErrorEventArgs(New ArgumentException("DataGridViewComboBoxCell value is not valid."), 0, 0, DataGridViewDataErrorContexts.Display)
        ' The first argument False asks for no error dialog when no handler exists; row index 0
        ' and column 0 appear as "Zeile 1" and "Art" in the message.
        GetType(DataGridView).GetMethod("OnDataError", Alle).Invoke(Grid, {False, Fehler})
        Assert.StartsWith("Ungültiger Wert in Zeile 1, Spalte 'Art' der Exzentren!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Symbolcodes_importieren_und_falsches_Format_melden()
        Reiter("TabPage_SY_XML")
        ' Three lines of "Wert;Bezeichner" give three rows; the check below shows that they
        ' replace the one "Baum" row instead of adding to it.
        Dateidialog_antwortet(Datei("codes.csv", "4711;Laterne" & vbCrLf & "4712;Hydrant" & vbCrLf & "4713;Schieber" & vbCrLf))
        Klick("cmdImport")
        Dim Grid As DataGridView = Ctl(Of DataGridView)("DataGridView_SY")
        Assert.Equal({"4711", "4712", "4713"}, Grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells("Wert").Value)).ToArray())
        Klick("cmdOK")
        Assert.Contains("<Wert>4713</Wert>", File.ReadAllText(Path.Combine(_Parameter, "SY.xml")))
        Assert.DoesNotContain(GsMessageBox.Meldungen, Function(m) m.StartsWith("Fehler"))
        ' An XML file given to the same import button is not read as symbol codes and ends in an
        ' error message.
        Dateidialog_antwortet(Datei("codes.xml", "<StandardWerte><StandardWert Wert=""1"" /></StandardWerte>"))
        Klick("cmdImport")
        Assert.StartsWith("Fehler beim SY-Import", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub AUTOgraf_Einstellungen_importieren_und_Zahlfehler_melden()
        Reiter("TabPage_AUTOgraf")
        ' "LIN1=100, zaun, 0" fills the first AUTOgraf row with 100 and "Zaun" (capitalized), and
        ' "Linienpunkt=5 1" sets txtSY81 to its first number, 5.
        Dateidialog_antwortet(Datei("a.ini", "[Optionen]" & vbCrLf & "AnzahlLinienDef=1" & vbCrLf & "LIN1=100, zaun, 0" & vbCrLf & "Linienpunkt=5 1" & vbCrLf))
        Klick("cmdImport")
        Dim Zeile As DataGridViewRow = Ctl(Of DataGridView)("DataGridView_AUTOgraf").Rows(0)
        Assert.Equal({"100", "Zaun"}, {Zeile.Cells(0).Value, Zeile.Cells(1).Value})
        Assert.Equal(5D, Ctl(Of NumericUpDown)("txtSY81").Value)
        ' A value that is not a number ("abc") ends the import with an error message.
        Dateidialog_antwortet(Datei("b.ini", "[Optionen]" & vbCrLf & "Bogenanfang=abc" & vbCrLf))
        Klick("cmdImport")
        Assert.StartsWith("Fehler beim AUTOgraf-Import", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Symbolcodes_exportieren_und_unbeschreibbaren_Ordner_melden()
        Reiter("TabPage_SY_XML")
        Dim Ziel As String = Path.Combine(_Ordner, "export.csv")
        Dateidialog_antwortet(Ziel)
        Klick("cmdExport")
        ' Read with the system's default encoding; the single symbol code 1 "Baum" gives one line
        ' "1;Baum".
        Assert.Equal("1;Baum", File.ReadAllText(Ziel, Text.Encoding.Default).Trim())
        ' The extension chooses the format even in upper case: ".XML" gives a StandardWert
        ' element.
        Dateidialog_antwortet(Path.Combine(_Ordner, "EXPORT.XML"))
        Klick("cmdExport")
        Assert.Contains("<StandardWert Wert=""1"" Beschreibung=""Baum"" />", File.ReadAllText(Path.Combine(_Ordner, "EXPORT.XML")))
        ' /proc takes no new files, so the export fails and reports it.
        Dateidialog_antwortet("/proc/export.csv")
        Klick("cmdExport")
        Assert.StartsWith("Fehler beim Export", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Linienarten_importieren_und_falsches_Format_melden()
        Reiter("TabPage_GEOINT_INI_Grafik")
        Dateidialog_antwortet(Datei("neu.G8L", "<Linienarten><Linienart Name=""Hecke"" NorbeTia=""true"" /></Linienarten>"))
        Klick("cmdLinienarten_G8L_importieren")
        ' The imported file replaces the list: an empty entry, then "Hecke", and "Zaun" from the
        ' device's file is gone.
        Assert.Equal({"", "Hecke"}, Ctl(Of DataGridViewComboBoxColumn)("cLinienart").Items.Cast(Of String).ToArray())
        ' A file whose root is not Linienarten is refused with a message about its format.
        Dateidialog_antwortet(Datei("alt.G8L", "<Symbole />"))
        Klick("cmdLinienarten_G8L_importieren")
        Assert.StartsWith("Das Format der G8L", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Einstellungen_als_ZIP_exportieren_und_importieren()
        Reiter("Tab_Datenaustausch")
        Dim Zip As String = Path.Combine(_Ordner, "NorbeTia_Parameter.zip")
        Dateidialog_antwortet(Zip)
        Klick("cmdDatenaustauschExport")
        Using z As ZipArchive = ZipFile.OpenRead(Zip)
            ' The archive holds the entry NorbeTia.tmp beside the settings files.
            Assert.Contains("NorbeTia.tmp", z.Entries.Select(Function(e) e.FullName))
            Assert.Contains("geoint.ini", z.Entries.Select(Function(e) e.FullName))
        End Using
        ' With SY.xml gone from the device, only the import can bring "Baum" back.
        File.Delete(Path.Combine(_Parameter, "SY.xml"))
        ' After the export the program shows the settings page: the user returns to the exchange page.
        Reiter("Tab_Datenaustausch")
        Dateidialog_antwortet(Zip)
        Klick("cmdDatenaustauschImport")
        Assert.Contains("Baum", File.ReadAllText(Path.Combine(_Parameter, "SY.xml")))
    End Sub

    <Fact>
    Public Sub Import_lehnt_fremde_ZIP_ab()
        Reiter("Tab_Datenaustausch")
        Dim Zip As String = Path.Combine(_Ordner, "fremd.zip")
        Using z As ZipArchive = ZipFile.Open(Zip, ZipArchiveMode.Create)
            ' An archive with geoint.ini but without the NorbeTia.tmp entry that an export writes.
            z.CreateEntry("geoint.ini")
        End Using
        Dateidialog_antwortet(Zip)
        Klick("cmdDatenaustauschImport")
        Assert.StartsWith("Bei der gewählten ZIP-Datei handelt es sich offenbar nicht", LetzteMeldung())
        ' The refused import leaves the device's geoint.ini as it was.
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
    End Sub

    <Fact>
    Public Sub ohne_Geraet_keine_Installation()
        ' With the device folder gone and polling on again, the next poll finds no device and the
        ' installation list is emptied.
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Ctl(Of Timer)("Timer1").Enabled = True
        Warte_auf(Function() Ctl(Of Label)("lbVerbindungsstatus").Text = "Kein Gerät verbunden")
        Assert.Equal("Kein Gerät verbunden", Ctl(Of Label)("lbVerbindungsstatus").Text)
        Assert.Equal(0, Ctl(Of ListView)("lvInstallationen").Items.Count)
    End Sub

    ' A device on the network (App.config: 127.0.0.1, its share "\\127.0.0.1\SD card") that comes
    ' after a poll found none is found by a later poll.
    <Fact>
    Public Sub Geraet_im_Netz_nach_Abfrage_ohne_Geraet()
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Ctl(Of Timer)("Timer1").Enabled = True
        Warte_auf(Function() Ctl(Of Label)("lbVerbindungsstatus").Text = "Kein Gerät verbunden")
        ' Under MONO_IOMAP the share is the folder /127.0.0.1/SD card.
        Dim Freigabe As DirectoryInfo = Directory.CreateDirectory("\\127.0.0.1\SD card")
        Try
            Warte_auf(Function() Ctl(Of Label)("lbVerbindungsstatus").Text.StartsWith("Verbunden"))
            ' The device found this way is reached over IP, not through the device folder.
            Assert.Equal(RAPI_Wrapper.eVerbindungsart.IP, Ctl(Of RAPI_Wrapper)("Device").Verbindungsart)
        Finally
            Freigabe.Delete()
            ' The parent is deleted only where the share became an ordinary folder named after the
            ' address.
            If Freigabe.Parent.Name = "127.0.0.1" Then Freigabe.Parent.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ohne_Installationsdateien_wird_nichts_installiert()
        Reiter("Tab_Installation")
        ' No 'mobil' folder exists beside the program in this test.
        Klick("cmdInstallieren")
        Assert.StartsWith("Die Installationsdateien für das mobile Gerät (Ordner 'mobil') wurden nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Lizenzdatei_uebertragen_und_fehlende_Datei_melden()
        Reiter("Tab_Lizenz")
        ' An older licence on the device; afterwards only the transferred one is left, so the
        ' transfer removes the other .gslic files.
        File.WriteAllText(Path.Combine(_Parameter, "..", "alt.gslic"), "")
        Ctl(Of TextBox)("txtLizenzdatei").Text = Datei("buero.gslic", "Lizenz=")
        Klick("cmdLizenzAktualisieren")
        Assert.Equal({"buero.gslic"}, Directory.GetFiles(Path.Combine(_Parameter, ".."), "*.gslic").Select(Function(f) Path.GetFileName(f)).ToArray())
        ' A path that does not exist gives the "not found" message instead.
        Ctl(Of TextBox)("txtLizenzdatei").Text = Path.Combine(_Ordner, "fehlt.gslic")
        Klick("cmdLizenzAktualisieren")
        Assert.StartsWith("Die Lizenzdatei wurde nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Geoidtabelle_uebertragen_und_fehlende_Datei_melden()
        Reiter("TabPage_GEOID")
        ' The table is copied into the Parameter folder, and its name without extension becomes a
        ' choice in the undulation column.
        Ctl(Of TextBox)("txtGeoidundulationsdatei").Text = Datei("Geoid_NW.db", "x")
        Klick("cmdGeoidtabelle_Übertragen")
        Assert.True(File.Exists(Path.Combine(_Parameter, "Geoid_NW.db")))
        Assert.Contains("Geoid_NW", Ctl(Of DataGridViewComboBoxColumn)("HST_colUndulationstabelleCombo").Items.Cast(Of String))
        Ctl(Of TextBox)("txtGeoidundulationsdatei").Text = Path.Combine(_Ordner, "fehlt.db")
        Klick("cmdGeoidtabelle_Übertragen")
        Assert.StartsWith("Die Geoidundulationstabelle wurde nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Projekte_auf_dem_Geraet_sichern()
        ' Projects lie in "Daten" of the installation; with the backup box checked, OK copies them
        ' to "SD Card\NorbeTia Sicherung" on the device and reports their count in words.
        Directory.CreateDirectory(Path.Combine(_Parameter, "..", "Daten"))
        File.WriteAllText(Path.Combine(_Parameter, "..", "Daten", "p1.db"), "x")
        Reiter("TabPage_GEOINT_INI_allgemein")
        Ctl(Of CheckBox)("chkProjekteSichern").Checked = True
        Klick("cmdOK")
        Assert.True(File.Exists(Path.Combine(_Ordner, "geraet", "SD Card", "NorbeTia Sicherung", "p1.db")))
        Assert.Contains("Ein Projekt wurde erfolgreich gesichert.", GsMessageBox.Meldungen)
    End Sub

    <Fact>
    Public Sub Softlock_auf_dem_Geraet_erzeugen_und_fehlendes_Programm_melden()
        Reiter("Tab_Lizenz")
        ' Without softlock.exe in the installation the program refuses and names the file.
        Klick("cmdSoftlock")
        Assert.StartsWith("Die benötigte Datei 'Softlock.exe' wurde nicht", LetzteMeldung())
        File.WriteAllText(Path.Combine(_Parameter, "..", "softlock.exe"), "")
        ' The script writes 4711 into softlock_4711.gid; the test expects that file in the desktop
        ' folder set below.
        File.WriteAllText(Path.Combine(_Parameter, "..", "softlock.exe.sh"), "echo 4711 > softlock_4711.gid")
        ' The desktop folder is redirected into the test folder, so the result is looked for
        ' there.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Directory.CreateDirectory(Path.Combine(_Ordner, "Desktop")).FullName)
        Klick("cmdSoftlock")
        Assert.Equal("4711", File.ReadAllText(Path.Combine(_Ordner, "Desktop", "softlock_4711.gid")).Trim())
    End Sub

    <Fact>
    Public Sub Compact_Framework_auf_dem_Geraet_installieren()
        ' The CAB goes beside the program in 'CompactFramework', and the installer program goes
        ' into the device's Windows folder.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(_CF).FullName, "NETCFv35.wce.armv4.CAB"), "cab")
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows")).FullName, "wceload.exe"), "")
        Reiter("Tab_Installation")
        Klick("cmdCompactFrameworkInstallieren")
        Assert.Equal("cab", File.ReadAllText(Path.Combine(_Ordner, "geraet", "NETCFv35.wce.armv4.CAB")))
        ' prozesse.log on the device records the command line started there: the installer with
        ' the CAB's name.
        Assert.Contains("\Windows\wceload.exe NETCFv35.wce.armv4.CAB", File.ReadAllText(Path.Combine(_Ordner, "geraet", "Windows", "prozesse.log")))
        Assert.StartsWith("Das .NET - Compact Framework 3.5 wird nun installiert.", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Compact_Framework_ohne_Installationsdateien_und_Kopierfehler_melden()
        Reiter("Tab_Installation")
        Klick("cmdCompactFrameworkInstallieren")
        Assert.Contains("mit den benötigten Installationsdateien wurde nicht gefunden!", LetzteMeldung())
        ' Folders in the CAB's place on the device (Mono copies into a folder, so two): the copy fails, no installer is started.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(_CF).FullName, "NETCFv35.wce.armv4.CAB"), "cab")
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows")).FullName, "wceload.exe"), "")
        Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "NETCFv35.wce.armv4.CAB", "NETCFv35.wce.armv4.CAB"))
        Klick("cmdCompactFrameworkInstallieren")
        Assert.StartsWith("Fehler bei der Installation des .NET - Compact Frameworks!", LetzteMeldung())
        ' No log means no installer was started after the failed copy.
        Assert.False(File.Exists(Path.Combine(_Ordner, "geraet", "Windows", "prozesse.log")))
    End Sub

    <Fact>
    Public Sub Heute_Bildschirm_installieren_und_fehlende_Setupdatei_melden()
        ' wceload.exe is placed before the click, so only the missing setup file can stop the
        ' installation.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows")).FullName, "wceload.exe"), "")
        Reiter("Tab_Installation")
        Ctl(Of RadioButton)("rbWinMobile").Checked = True
        Klick("cmdWindowsMobile_TodayScreen_Verknüpfung")
        ' The message names the file the program looks for beside itself.
        Dim Setupdatei As String = LetzteMeldung().Split("'"c)(1)
        Assert.EndsWith("NorbeTia_TodayScreen.cab", Setupdatei)
        File.WriteAllText(Setupdatei, "cab")
        Try
            Klick("cmdWindowsMobile_TodayScreen_Verknüpfung")
        Finally
            ' The setup file lies in the shared program folder, so it is removed even when the
            ' click throws.
            File.Delete(Setupdatei)
        End Try
        Assert.Equal("cab", File.ReadAllText(Path.Combine(_Ordner, "geraet", "NorbeTia_TodayScreen.cab")))
        Assert.Contains("\Windows\wceload.exe NorbeTia_TodayScreen.cab", File.ReadAllText(Path.Combine(_Ordner, "geraet", "Windows", "prozesse.log")))
        Assert.StartsWith("Die Windows Mobile Desktop-Verknüpfung wird nun installiert.", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Installation_im_Standardpfad_behaelt_vorhandene_Parameter()
        Installationsdateien_anlegen()
        ' The device's Windows\Desktop folder exists, so the installation places its NorbeTia.lnk
        ' there.
        Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows", "Desktop"))
        Reiter("Tab_Installation")
        Ctl(Of Janus.Windows.EditControls.UICheckBox)("chkInstallStandardpfad").Checked = True
        Klick("cmdInstallieren")
        ' The program file is replaced ("neu"), LST.xml is added, and geoint.ini keeps Erdradius
        ' 6380 instead of the bare '[GEOINT]' from 'mobil'.
        Assert.Equal("neu", File.ReadAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe")))
        Assert.True(File.Exists(Path.Combine(_Parameter, "LST.xml")))
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
        Assert.Contains("Start.exe", File.ReadAllText(Path.Combine(_Ordner, "geraet", "Windows", "Desktop", "NorbeTia.lnk")))
        Assert.Equal("NorbeTia wurde erfolgreich auf dem Gerät installiert.", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Update_ueber_den_Knopf_der_Installation()
        Installationsdateien_anlegen()
        ' Ver_2.0 beside the program is the version offered; Ver_1.0 marks the version installed
        ' on the device.
        File.WriteAllText(_Version, "")
        File.WriteAllText(Path.Combine(_Parameter, "..", "Ver_1.0"), "")
        Dim Lizenz As String = Datei("geraet/Program Files/GEO mobile/geoint.gslic", "Lizenz=" & vbCrLf & "Signatur=")
        ' Each row of the installation list draws its update button when the list is shown.
        Reiter("Tab_Installation")
        Dim Liste As ListView = Ctl(Of ListView)("lvInstallationen")
        ' The update buttons are child controls of the list and appear only after it is shown.
        Warte_auf(Function() Liste.Controls.OfType(Of Button).Any())
        Liste.Controls.OfType(Of Button).First().PerformClick()
        Assert.Equal("neu", File.ReadAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe")))
        ' The old version file is replaced: only Ver_2.0 remains.
        Assert.Equal({"Ver_2.0"}, Directory.GetFiles(Path.Combine(_Parameter, ".."), "Ver_*").Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.Equal("NorbeTia wurde erfolgreich auf Version 2.0 aktualisiert.", LetzteMeldung())
        ' A licence the program cannot read names no office: it stays on the device as it was.
        Assert.Equal("Lizenz=" & vbCrLf & "Signatur=", File.ReadAllText(Lizenz))
    End Sub

    <Fact>
    Public Sub Einstellungen_vom_Geraet_laden_und_fehlendes_Geraet_melden()
        ' The device's files are changed: Erdradius becomes 6390 and "Baum" becomes "Eiche".
        File.WriteAllText(Path.Combine(_Parameter, "geoint.ini"), "[GEOINT]" & vbCrLf & "Erdradius = 6390" & vbCrLf)
        File.WriteAllText(Path.Combine(_Parameter, "SY.xml"), File.ReadAllText(Path.Combine(_Parameter, "SY.xml")).Replace("Baum", "Eiche"))
        Reiter("TabPage_GEOINT_INI_allgemein")
        Klick("cmdHoleDateien")
        Assert.Equal(6390D, Ctl(Of NumericUpDown)("txtErdradius").Value)
        Assert.Equal("Eiche", Ctl(Of DataGridView)("DataGridView_SY").Rows(0).Cells("Bezeichner").Value)
        ' Without a device nothing can be read: the program says so and shows the standard values.
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Klick("cmdHoleDateien")
        Assert.Contains(GsMessageBox.Meldungen, Function(m) m.StartsWith("In der gewählten NorbeTia-Installation wurden keine Einstellungsdateien gefunden."))
    End Sub

    <Fact>
    Public Sub Einstellungen_auf_dem_Geraet_speichern_und_fehlendes_Geraet_melden()
        Reiter("TabPage_GEOINT_INI_allgemein")
        ' Linienarten.G8L is removed from the device before saving; OK writes it again with
        ' "Zaun", the line type the form holds.
        Ctl(Of NumericUpDown)("txtErdradius").Value = 6390
        File.Delete(Path.Combine(_Parameter, "Linienarten.G8L"))
        Klick("cmdOK")
        Assert.Contains("Erdradius = 6390", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
        Assert.Contains("Zaun", File.ReadAllText(Path.Combine(_Parameter, "Linienarten.G8L")))
        ' Without a device the copies do nothing (no connection kind): nothing is written, nothing reported.
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Klick("cmdOK")
        ' The save did not recreate the device folder.
        Assert.False(Directory.Exists(Path.Combine(_Ordner, "geraet")))
        Assert.Empty(GsMessageBox.Meldungen)
    End Sub

    <Fact>
    Public Sub Speichern_mit_Kopierfehler_laesst_Aenderungen_ungespeichert()
        Reiter("TabPage_SY_XML")
        Ctl(Of DataGridView)("DataGridView_SY").Rows(0).Cells("Bezeichner").Value = "Laubbaum"
        ' Without the Parameter folder, copying SY.xml back fails.
        Directory.Delete(_Parameter, True)
        Klick("cmdOK")
        Assert.Contains(GsMessageBox.Meldungen, Function(m) m.StartsWith("Fehler beim Zurückkopieren der 'SY.xml'"))
        ' The edits did not reach the device: a reload still asks before it discards them.
        Klick("cmdHoleDateien")
        Assert.Contains(GsMessageBox.Meldungen, Function(m) m.StartsWith("Sie haben die Dateien bereits bearbeitet"))
    End Sub

    <Fact>
    Public Sub installierte_Version_nach_Versionsnummer()
        ' By number 2.10 is higher than 2.9, although as text "2.10" sorts before "2.9".
        Dim Dateien As String() = {Path.Combine(Application.StartupPath, "Ver_2.9"), Path.Combine(Application.StartupPath, "Ver_2.10")}
        Try
            For Each d As String In Dateien : File.WriteAllText(d, "") : Next
            Assert.Equal("2.10", Funktionen.InstallierteVersion())
        Finally
            ' Both files are removed even when the assertion fails, since the program folder is
            ' shared.
            For Each d As String In Dateien : File.Delete(d) : Next
        End Try
    End Sub

    <Fact>
    Public Sub fehlender_Updater_und_fehlendes_Bildschirmprogramm_melden()
        ' Neither the updater nor MyMobiler exists beside the program here, so each button reports
        ' its missing program.
        Klick("cmdUpdate_Download")
        Assert.StartsWith("Update kann nicht durchgeführt werden: 'NorbeTia Update.exe' nicht gefunden!", LetzteMeldung())
        Klick("cmdGerätebildschirm")
        Assert.Equal("Externes Programm 'MyMobiler' konnte nicht gefunden werden!", LetzteMeldung())
    End Sub

End Class
