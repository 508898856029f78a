Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Windows.Forms
Imports NorbeTia_Verwaltung
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The jobs of frmMain on a stand-in device (a folder, see stubs/OpenNETCF.Desktop.Communication)
''' holding one installation "\Program Files\GEO mobile" with its Parameter files. Message boxes
''' answer with their default button; their texts are read back from GsMessageBox.Meldungen.
''' </summary>
Public Class VerwaltungTests
    Implements IDisposable

    Private Const Alle As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
    Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "nt010_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Parameter As String = Path.Combine(_Ordner, "geraet", "Program Files", "GEO mobile", "Parameter")
    Private _Form As frmMain
    ''' <summary>The installation source and the version file beside the program, where the program looks for them.</summary>
    Private ReadOnly _Mobil As String = Path.Combine(Application.StartupPath, "mobil")
    Private ReadOnly _Version As String = Path.Combine(Application.StartupPath, "Ver_2.0")
    Private ReadOnly _CF As String = Path.Combine(Application.StartupPath, "CompactFramework")

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Directory.CreateDirectory(_Parameter)
        File.WriteAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe"), "")
        File.WriteAllText(Path.Combine(_Parameter, "SY.xml"), "<?xml version=""1.0""?><ArrayOfSymbolcode><Symbolcode><Wert>1</Wert><Bezeichner>Baum</Bezeichner><Kataster>true</Kataster><Topografie>true</Topografie></Symbolcode></ArrayOfSymbolcode>")
        File.WriteAllText(Path.Combine(_Parameter, "Exzentren.xml"), "<ArrayOfExzentrum><Exzentrum><zustaendigestelle>linear</zustaendigestelle><Wert>0.10</Wert><Bezeichner>Stein</Bezeichner></Exzentrum></ArrayOfExzentrum>")
        File.WriteAllText(Path.Combine(_Parameter, "geoint.ini"), "[GEOINT]" & vbCrLf & "Erdradius = 6380" & vbCrLf)
        File.WriteAllText(Path.Combine(_Parameter, "Linienarten.G8L"), "<Linienarten><Linienart Name=""Zaun"" Width=""2"" DashStyle=""0"" Color=""-16776961"" NorbeTia=""true"" /></Linienarten>")
        Environment.SetEnvironmentVariable("RAPI_Geraeteordner", Path.Combine(_Ordner, "geraet"))
        GsMessageBox.Antworten = New Queue(Of DialogResult)
        GsMessageBox.Meldungen.Clear()
        _Form = New frmMain
        _Form.Show()
        Aufruf("Timer1_Tick", Nothing, EventArgs.Empty)
        Ctl(Of Timer)("Timer1").Enabled = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Form.Dispose()
        ' Its fonts are finalized here, not at process exit: there libgdiplus freed one twice (abort in GdipDeleteFont) and the test host hung.
        GC.Collect() : GC.WaitForPendingFinalizers()
        Directory.Delete(_Ordner, True)
        If Directory.Exists(_Mobil) Then Directory.Delete(_Mobil, True)
        File.Delete(_Version)
        If Directory.Exists(_CF) Then Directory.Delete(_CF, True)
    End Sub

    Private Function Aufruf(Name As String, ParamArray Args() As Object) As Object
        Return GetType(frmMain).GetMethod(Name, Alle).Invoke(_Form, Args)
    End Function

    Private Function Ctl(Of T)(Name As String) As T
        Dim p As PropertyInfo = GetType(frmMain).GetProperty(Name, Alle)
        Return CType(If(p IsNot Nothing, p.GetValue(_Form), GetType(frmMain).GetField(Name, Alle).GetValue(_Form)), T)
    End Function

    Private Function Datei(Name As String, Inhalt As String) As String
        Dim Pfad As String = Path.Combine(_Ordner, Name)
        File.WriteAllText(Pfad, Inhalt)
        Return Pfad
    End Function

    Private Function LetzteMeldung() As String
        Return GsMessageBox.Meldungen(GsMessageBox.Meldungen.Count - 1)
    End Function

    ''' <summary>Answers the next file dialog of the program with the given file, as a user would.</summary>
    Private Sub Dateidialog_antwortet(Datei As String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.GetType.Name = "DialogForm" Then
                                       t.Stop()
                                       Dim dlg As Object = f.GetType.GetField("owner", Alle).GetValue(f)
                                       CType(GetType(FileDialog).GetField("fileNameComboBox", Alle).GetValue(dlg), ComboBox).Text = Datei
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
        File.WriteAllText(Path.Combine(_Mobil, "Parameter", "geoint.ini"), "[GEOINT]")
        File.WriteAllText(Path.Combine(_Mobil, "Parameter", "LST.xml"), "<ArrayOfStandardWert />")
    End Sub

    <Fact>
    Public Sub Start_findet_Installation_und_liest_ihre_Einstellungen()
        Assert.Equal("\program files\geo mobile\", CStr(Ctl(Of Janus.Windows.EditControls.UIComboBox)("cmbGEOINTInstallation_Einrichtung").SelectedValue))
        Assert.Equal(6380D, Ctl(Of NumericUpDown)("txtErdradius").Value)
        Assert.Equal(1, Ctl(Of DataGridView)("DataGridView_SY").Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
    End Sub

    <Fact>
    Public Sub Job39_Tabellen_bearbeiten_und_auf_dem_Geraet_speichern()
        Ctl(Of DataGridView)("DataGridView_SY").Rows(0).Cells("Bezeichner").Value = "Laubbaum"
        Ctl(Of DataGridView)("DataGridView_Exzentren").Rows(0).Cells("Wert").Value = "0.25"
        Aufruf("cmdOK_Click", Nothing, EventArgs.Empty)
        Assert.Contains("<Bezeichner>Laubbaum</Bezeichner>", File.ReadAllText(Path.Combine(_Parameter, "SY.xml")))
        Assert.Contains("<Wert>0.25</Wert>", File.ReadAllText(Path.Combine(_Parameter, "Exzentren.xml")))
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
    End Sub

    <Fact>
    Public Sub Job39_Exzentren_Wert_nimmt_keine_Buchstaben()
        Dim Grid As DataGridView = Ctl(Of DataGridView)("DataGridView_Exzentren")
        Ctl(Of Janus.Windows.UI.Tab.UITab)("TabControl2").SelectedTab = Ctl(Of Janus.Windows.UI.Tab.UITabPage)("Tab_Einrichtung")
        Ctl(Of Janus.Windows.UI.Tab.UITab)("TabControl1").SelectedTab = Ctl(Of Janus.Windows.UI.Tab.UITabPage)("TabPage_Exzentren_XML")
        Grid.CurrentCell = Grid.Rows(0).Cells(1)
        Grid.BeginEdit(True)
        Dim Taste = Function(c As Char)
                        Dim e As New KeyPressEventArgs(c)
                        GetType(Control).GetMethod("OnKeyPress", Alle).Invoke(Grid.EditingControl, {e})
                        Return e.Handled
                    End Function
        Assert.True(Taste("x"c))
        Assert.False(Taste("5"c))
    End Sub

    <Fact>
    Public Sub Job40_Symbolcodes_importieren_und_falsches_Format_melden()
        Aufruf("Importiere_Datei_SY", Datei("codes.csv", "10;Laterne" & vbCrLf & "11;Hydrant" & vbCrLf))
        Assert.Equal({"10", "11"}, Ctl(Of List(Of frmMain.Symbolcode))("_Symbolcodes").Select(Function(s) s.Wert).Where(Function(w) w <> "").ToArray())
        Aufruf("Importiere_Datei_SY", Datei("codes.xml", "<StandardWerte><StandardWert Wert=""1"" /></StandardWerte>"))
        Assert.StartsWith("Fehler beim SY-Import", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job40_AUTOgraf_Einstellungen_importieren_und_Zahlfehler_melden()
        Aufruf("Importiere_Datei_AUTOgraf", Datei("a.ini", "[Optionen]" & vbCrLf & "AnzahlLinienDef=1" & vbCrLf & "LIN1=100, zaun, 0" & vbCrLf & "Linienpunkt=5 1" & vbCrLf))
        Dim Zeile As DataGridViewRow = Ctl(Of DataGridView)("DataGridView_AUTOgraf").Rows(0)
        Assert.Equal({"100", "Zaun"}, {Zeile.Cells(0).Value, Zeile.Cells(1).Value})
        Assert.Equal(5D, Ctl(Of NumericUpDown)("txtSY81").Value)
        Aufruf("Importiere_Datei_AUTOgraf", Datei("b.ini", "[Optionen]" & vbCrLf & "Bogenanfang=abc" & vbCrLf))
        Assert.StartsWith("Fehler beim AUTOgraf-Import", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job41_Symbolcodes_exportieren_und_ungueltigen_Namen_melden()
        Dim Ziel As String = Path.Combine(_Ordner, "export.csv")
        Aufruf("Exportiere_Datei", Ziel)
        Assert.Equal("1;Baum", File.ReadAllText(Ziel, Text.Encoding.Default).Trim())
        Aufruf("Exportiere_Datei", "x")
        Assert.StartsWith("Fehler beim Export", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job42_Linienarten_importieren_und_falsches_Format_melden()
        Dateidialog_antwortet(Datei("neu.G8L", "<Linienarten><Linienart Name=""Hecke"" NorbeTia=""true"" /></Linienarten>"))
        Aufruf("cmdLinienarten_G8L_importieren_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"", "Hecke"}, Ctl(Of DataGridViewComboBoxColumn)("cLinienart").Items.Cast(Of String).ToArray())
        Dateidialog_antwortet(Datei("alt.G8L", "<Symbole />"))
        Aufruf("cmdLinienarten_G8L_importieren_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Das Format der G8L", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job48_Einstellungen_als_ZIP_exportieren_und_importieren()
        Dim Zip As String = Path.Combine(_Ordner, "NorbeTia_Parameter.zip")
        Dateidialog_antwortet(Zip)
        Aufruf("cmdDatenaustauschExport_Click", Nothing, EventArgs.Empty)
        Using z As ZipArchive = ZipFile.OpenRead(Zip)
            Assert.Contains("NorbeTia.tmp", z.Entries.Select(Function(e) e.FullName))
            Assert.Contains("geoint.ini", z.Entries.Select(Function(e) e.FullName))
        End Using
        File.Delete(Path.Combine(_Parameter, "SY.xml"))
        Dateidialog_antwortet(Zip)
        Aufruf("cmdDatenaustauschImport_Click", Nothing, EventArgs.Empty)
        Assert.Contains("Baum", File.ReadAllText(Path.Combine(_Parameter, "SY.xml")))
    End Sub

    <Fact>
    Public Sub Job48_Import_lehnt_fremde_ZIP_ab()
        Dim Zip As String = Path.Combine(_Ordner, "fremd.zip")
        Using z As ZipArchive = ZipFile.Open(Zip, ZipArchiveMode.Create)
            z.CreateEntry("geoint.ini")
        End Using
        Dateidialog_antwortet(Zip)
        Aufruf("cmdDatenaustauschImport_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Bei der gewählten ZIP-Datei handelt es sich offenbar nicht", LetzteMeldung())
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
    End Sub

    <Fact>
    Public Sub Job34_ohne_Geraet_keine_Installation()
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Aufruf("Timer1_Tick", Nothing, EventArgs.Empty)
        Assert.Equal("Kein Gerät verbunden", Ctl(Of Label)("lbVerbindungsstatus").Text)
        Assert.Equal(0, Ctl(Of ListView)("lvInstallationen").Items.Count)
    End Sub

    <Fact>
    Public Sub Job35_ohne_Installationsdateien_wird_nichts_installiert()
        Aufruf("Update_bzw_Neuinstallation_durchführen", True)
        Assert.StartsWith("Die Installationsdateien für das mobile Gerät (Ordner 'mobil') wurden nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job43_Lizenzdatei_uebertragen_und_fehlende_Datei_melden()
        File.WriteAllText(Path.Combine(_Parameter, "..", "alt.gslic"), "")
        Ctl(Of TextBox)("txtLizenzdatei").Text = Datei("buero.gslic", "Lizenz=")
        Aufruf("cmdLizenzAktualisieren_Click", Nothing, EventArgs.Empty)
        Assert.Equal({"buero.gslic"}, Directory.GetFiles(Path.Combine(_Parameter, ".."), "*.gslic").Select(Function(f) Path.GetFileName(f)).ToArray())
        Ctl(Of TextBox)("txtLizenzdatei").Text = Path.Combine(_Ordner, "fehlt.gslic")
        Aufruf("cmdLizenzAktualisieren_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Die Lizenzdatei wurde nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job45_Geoidtabelle_uebertragen_und_fehlende_Datei_melden()
        Ctl(Of TextBox)("txtGeoidundulationsdatei").Text = Datei("Geoid_NW.db", "x")
        Aufruf("cmdGeoidtabelle_Übertragen_Click", Nothing, EventArgs.Empty)
        Assert.True(File.Exists(Path.Combine(_Parameter, "Geoid_NW.db")))
        Assert.Contains("Geoid_NW", Ctl(Of DataGridViewComboBoxColumn)("HST_colUndulationstabelleCombo").Items.Cast(Of String))
        Ctl(Of TextBox)("txtGeoidundulationsdatei").Text = Path.Combine(_Ordner, "fehlt.db")
        Aufruf("cmdGeoidtabelle_Übertragen_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Die Geoidundulationstabelle wurde nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job47_Projekte_auf_dem_Geraet_sichern()
        Directory.CreateDirectory(Path.Combine(_Parameter, "..", "Daten"))
        File.WriteAllText(Path.Combine(_Parameter, "..", "Daten", "p1.db"), "x")
        Ctl(Of CheckBox)("chkProjekteSichern").Checked = True
        Aufruf("cmdOK_Click", Nothing, EventArgs.Empty)
        Assert.True(File.Exists(Path.Combine(_Ordner, "geraet", "SD Card", "NorbeTia Sicherung", "p1.db")))
        Assert.Contains("Ein Projekt wurde erfolgreich gesichert.", GsMessageBox.Meldungen)
    End Sub

    <Fact>
    Public Sub Job44_Softlock_auf_dem_Geraet_erzeugen_und_fehlendes_Programm_melden()
        Aufruf("cmdSoftlock_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Die benötigte Datei 'Softlock.exe' wurde nicht", LetzteMeldung())
        File.WriteAllText(Path.Combine(_Parameter, "..", "softlock.exe"), "")
        File.WriteAllText(Path.Combine(_Parameter, "..", "softlock.exe.sh"), "echo 4711 > softlock_4711.gid")
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Directory.CreateDirectory(Path.Combine(_Ordner, "Desktop")).FullName)
        Aufruf("cmdSoftlock_Click", Nothing, EventArgs.Empty)
        Assert.Equal("4711", File.ReadAllText(Path.Combine(_Ordner, "Desktop", "softlock_4711.gid")).Trim())
    End Sub

    <Fact>
    Public Sub Job46_Compact_Framework_auf_dem_Geraet_installieren()
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(_CF).FullName, "NETCFv35.wce.armv4.CAB"), "cab")
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows")).FullName, "wceload.exe"), "")
        Aufruf("cmdCompactFrameworkInstallieren_Click", Nothing, EventArgs.Empty)
        Assert.Equal("cab", File.ReadAllText(Path.Combine(_Ordner, "geraet", "NETCFv35.wce.armv4.CAB")))
        Assert.Contains("\Windows\wceload.exe NETCFv35.wce.armv4.CAB", File.ReadAllText(Path.Combine(_Ordner, "geraet", "Windows", "prozesse.log")))
        Assert.StartsWith("Das .NET - Compact Framework 3.5 wird nun installiert.", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job46_Compact_Framework_ohne_Installationsdateien_melden()
        Aufruf("cmdCompactFrameworkInstallieren_Click", Nothing, EventArgs.Empty)
        Assert.Contains("mit den benötigten Installationsdateien wurde nicht gefunden!", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job35_Installation_im_Standardpfad_behaelt_vorhandene_Parameter()
        Installationsdateien_anlegen()
        Directory.CreateDirectory(Path.Combine(_Ordner, "geraet", "Windows", "Desktop"))
        Ctl(Of Janus.Windows.EditControls.UICheckBox)("chkInstallStandardpfad").Checked = True
        Aufruf("Update_bzw_Neuinstallation_durchführen", True)
        Assert.Equal("neu", File.ReadAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe")))
        Assert.True(File.Exists(Path.Combine(_Parameter, "LST.xml")))
        Assert.Contains("Erdradius = 6380", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
        Assert.Contains("Start.exe", File.ReadAllText(Path.Combine(_Ordner, "geraet", "Windows", "Desktop", "NorbeTia.lnk")))
        Assert.Equal("NorbeTia wurde erfolgreich auf dem Gerät installiert.", LetzteMeldung())
    End Sub

    <Fact>
    Public Sub Job36_Update_ohne_Lizenzserver_laesst_die_Lizenz_auf_dem_Geraet()
        Installationsdateien_anlegen()
        File.WriteAllText(_Version, "")
        File.WriteAllText(Path.Combine(_Parameter, "..", "Ver_1.0"), "")
        Dim Lizenz As String = Datei("geraet/Program Files/GEO mobile/geoint.gslic", "Lizenz=" & vbCrLf & "Signatur=")
        _Form.UpdateButton_Click(0)
        Assert.Equal("neu", File.ReadAllText(Path.Combine(_Parameter, "..", "GEO mobile.exe")))
        Assert.Equal({"Ver_2.0"}, Directory.GetFiles(Path.Combine(_Parameter, ".."), "Ver_*").Select(Function(f) Path.GetFileName(f)).ToArray())
        Assert.Equal("NorbeTia wurde erfolgreich auf Version 2.0 aktualisiert.", LetzteMeldung())
        ' The refresh with an office name: the server (127.0.0.1:9) refuses, the update stays allowed.
        Dim Args As Object() = {"\program files\geo mobile\", "Büro", False, True}
        Aufruf("Aktualisiere_Lizenz_Onlineabfrage", Args)
        Assert.True(CBool(Args(2)))
        Assert.Equal("Lizenz=" & vbCrLf & "Signatur=", File.ReadAllText(Lizenz))
    End Sub

    <Fact>
    Public Sub Job37_Einstellungen_vom_Geraet_laden_und_fehlendes_Geraet_melden()
        File.WriteAllText(Path.Combine(_Parameter, "geoint.ini"), "[GEOINT]" & vbCrLf & "Erdradius = 6390" & vbCrLf)
        File.WriteAllText(Path.Combine(_Parameter, "SY.xml"), File.ReadAllText(Path.Combine(_Parameter, "SY.xml")).Replace("Baum", "Eiche"))
        Aufruf("cmdHoleDateien_Click", Nothing, EventArgs.Empty)
        Assert.Equal(6390D, Ctl(Of NumericUpDown)("txtErdradius").Value)
        Assert.Equal("Eiche", Ctl(Of DataGridView)("DataGridView_SY").Rows(0).Cells("Bezeichner").Value)
        ' Without a device nothing can be read: the program says so and shows the standard values.
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Aufruf("cmdHoleDateien_Click", Nothing, EventArgs.Empty)
        Assert.Contains(GsMessageBox.Meldungen, Function(m) m.StartsWith("In der gewählten NorbeTia-Installation wurden keine Einstellungsdateien gefunden."))
    End Sub

    <Fact>
    Public Sub Job38_Einstellungen_auf_dem_Geraet_speichern_und_fehlendes_Geraet_melden()
        Ctl(Of NumericUpDown)("txtErdradius").Value = 6390
        File.Delete(Path.Combine(_Parameter, "Linienarten.G8L"))
        Aufruf("cmdOK_Click", Nothing, EventArgs.Empty)
        Assert.Contains("Erdradius = 6390", File.ReadAllText(Path.Combine(_Parameter, "geoint.ini")))
        Assert.Contains("Zaun", File.ReadAllText(Path.Combine(_Parameter, "Linienarten.G8L")))
        ' Without a device the copies do nothing (no connection kind): nothing is written, nothing reported.
        Directory.Delete(Path.Combine(_Ordner, "geraet"), True)
        Aufruf("cmdOK_Click", Nothing, EventArgs.Empty)
        Assert.False(Directory.Exists(Path.Combine(_Ordner, "geraet")))
        Assert.Empty(GsMessageBox.Meldungen)
    End Sub

    <Fact>
    Public Sub Job49_fehlender_Updater_und_fehlendes_Bildschirmprogramm_melden()
        Aufruf("cmdUpdate_Download_Click", Nothing, EventArgs.Empty)
        Assert.StartsWith("Update kann nicht durchgeführt werden: 'NorbeTia Update.exe' nicht gefunden!", LetzteMeldung())
        Aufruf("cmdGerätebildschirm_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Externes Programm 'MyMobiler' konnte nicht gefunden werden!", LetzteMeldung())
    End Sub

End Class
