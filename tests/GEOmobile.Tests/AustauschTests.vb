Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit

' Data exchange: the automatic GEO8 request/response files and frmDatenaustausch as the
' menu of the administration page opens it, behind the licence check as Programmstart opens frmMain.
Public Class AustauschTests

    Private Shared Function Pfad(ordner As String, name As String) As String
        Return IO.Path.Combine(ordner, name)
    End Function

    Private Shared Sub Knopf(f As Object, name As String)
        f.GetType().GetMethod(name & "_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
    End Sub

    ' A ShowDialog form acted on once it has been shown.
    Private Shared Function Gezeigt(aktion As Action(Of Form)) As Action(Of Form)
        Return Sub(fenster)
                   Dim uhr As New Timer With {.Interval = 300}
                   AddHandler uhr.Tick, Sub()
                                            uhr.Dispose()
                                            aktion(fenster)
                                        End Sub
                   uhr.Start()
               End Sub
    End Function

    Private Shared Function Öffnen() As frmMain
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "*_tmp.db*") : IO.File.Delete(d) : Next
        Return Programmstart.frmMain_öffnen()
    End Function

    Private Shared Sub Warten(bis_nicht As String)
        Dim ende As Date = Date.Now.AddSeconds(60)
        Do While IO.File.Exists(bis_nicht) AndAlso Date.Now < ende
            Application.DoEvents() : Threading.Thread.Sleep(50)
        Loop
    End Sub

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

    ' A project with two points made by the automatic GEO8 import, opened from the list, with one
    ' calculation in batch 1. Returns frmMain with the project open.
    Private Shared Function Projekt(name As String) As frmMain
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, name & "*") : IO.File.Delete(d) : Next
        Dim f As frmMain = Öffnen()
        IO.File.WriteAllLines(Pfad(Globale_Objekte.ImportPfad, name & ".pkt"), {"v4", "1001|:|4500000.123|:|5600000.456|:|100.5|:||:||:||:|1|:||:||:||:|1", "1002|:|4500010.000|:|5600020.000|:|101.000|:||:||:||:|1|:||:||:||:|1"})
        IO.File.WriteAllText(Pfad(Globale_Objekte.ImportPfad, name & ".s"), "")
        Warten(Pfad(Globale_Objekte.ImportPfad, name & ".s"))
        Programmstart.frmMain_schließen()
        f = Öffnen()
        Dim grid = Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "GridProjekte")
        For i As Integer = 0 To grid.Rows.Count - 1
            If grid.Rows(i)(1).ToString() = name Then grid.ActivateCell(i, 0)
        Next
        Dialoge.Antworten(Gezeigt(Sub(p) Knopf(p, "cmdOK")))
        Knopf(f, "cmdProjekt_öffnen")
        Assert.Equal(name, Globale_Objekte.Projektname)
        Assert.Equal(2, Globale_Objekte.Punkte.Count)
        Assert.True(New Berechnung("1", Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung).Speichern())
        Return f
    End Function

    Private Shared Sub Beenden(f As frmMain)
        Dialoge.Antworten("OK")
        Menü(f, 9)
        Programmstart.frmMain_schließen()
    End Sub

    ' GEO8 asks for the projects of the last day (request.gi), gets them with their batches
    ' (response.gi), chooses one project and asks for its data (request_2.gi): the answer lists the
    ' _PRJ.xml and _M01.xml files written to Export\. Each request is removed.
    <Fact>
    Public Sub GEO8_Anfrage_Antwort()
        Dim request As String = Pfad(Globale_Objekte.ProgrammPfad, "request.gi"), request2 As String = Pfad(Globale_Objekte.ProgrammPfad, "request_2.gi")
        Dim response As String = Pfad(Globale_Objekte.ProgrammPfad, "response.gi")
        Dim liste As XDocument, dateien As XDocument
        Dialoge.Starten()
        Try
            Beenden(Projekt("Aus13"))
            Öffnen()
            IO.File.Delete(response)
            Global.NorbeTia.Basis.Funktionen.SerialisiereObjekt_XML(New Funktionen.XML_Austausch_Geo8_Schritt1 With {.Anzahl_Tage = 1}, request)
            Warten(request)
            Assert.False(IO.File.Exists(request))
            liste = XDocument.Load(response)
            ' GEO8 keeps only this project chosen and sends the list back
            Dim id As String = liste.Root.Elements("PROJEKTE").First(Function(p) p.Element("BEZEICHNUNG").Value = "Aus13").Element("ID").Value
            For Each e In liste.Root.Elements("PROJEKTE").Where(Function(p) p.Element("ID").Value <> id).Concat(liste.Root.Elements("MESSSTAPEL").Where(Function(m) m.Element("ID_PROJEKT").Value <> id))
                e.Element("GEWAEHLT").Value = "false"
            Next
            liste.Save(request2)
            Warten(request2)
            Assert.False(IO.File.Exists(request2))
            dateien = XDocument.Load(response)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Dim stapel = liste.Root.Elements("MESSSTAPEL").Where(Function(m) m.Element("ID_PROJEKT").Value = liste.Root.Elements("PROJEKTE").First(Function(p) p.Element("BEZEICHNUNG").Value = "Aus13").Element("ID").Value)
        Assert.Equal({"M01|true"}, stapel.Select(Function(m) m.Element("BEZEICHNUNG").Value & "|" & m.Element("GEWAEHLT").Value))
        Dim namen = dateien.Root.Elements().Select(Function(d) IO.Path.GetFileName(d.Value)).ToArray()
        Assert.Equal({"Aus13_PRJ.xml", "Aus13_M01.xml"}, namen)
        Dim prj As String = IO.File.ReadAllText(Pfad(Globale_Objekte.ExportPfad, "Aus13_PRJ.xml"))
        Assert.Contains("1001", prj)
        Assert.Contains("1002", prj)
    End Sub

    ' GEO8 file read by the automatic import: a label line of five fields (text, Y, X, angle; no
    ' type, no target) is taken, and the point after it is imported too.
    <Fact>
    Public Sub GEO8_Datei_Beschriftung_ohne_Art()
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Txt39*") : IO.File.Delete(d) : Next
        Dialoge.Starten()
        Try
            Öffnen()
            IO.File.WriteAllLines(Pfad(Globale_Objekte.ImportPfad, "Txt39.pkt"), {"v4", "T|:|Mauer|:|4500005.000|:|5600005.000|:|0", "1001|:|4500000.123|:|5600000.456|:|100.5|:||:||:||:|1|:||:||:||:|1"})
            IO.File.WriteAllText(Pfad(Globale_Objekte.ImportPfad, "Txt39.s"), "")
            Warten(Pfad(Globale_Objekte.ImportPfad, "Txt39.s"))
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal({"1001"}, Punkte("Txt39"))
    End Sub

    ' A request that cannot be read is removed and gets no response.
    <Fact>
    Public Sub GEO8_Anfrage_unlesbar()
        Dim request As String = Pfad(Globale_Objekte.ProgrammPfad, "request.gi"), response As String = Pfad(Globale_Objekte.ProgrammPfad, "response.gi")
        Dialoge.Starten()
        Try
            Öffnen()
            IO.File.Delete(response)
            IO.File.WriteAllText(request, "keine Anfrage")
            Warten(request)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.False(IO.File.Exists(request))
        Assert.False(IO.File.Exists(response))
    End Sub

    ' The exchange form as the menu opens it (entry 4 import, 5 export), with the file the form
    ' remembers from an earlier run and the format chosen; the button pressed once it is shown.
    Private Shared Sub Austausch(f As frmMain, export As Boolean, typ As Integer, datei As String)
        Funktionen.RegWrite_MIDEVO("Datenaustausch", "Datei_" & If(export, "Export", "Import"), datei)
        Dialoge.Antworten(Gezeigt(Sub(d)
                                      Dialoge.Gesteuert.Add(d)
                                      Programmstart.Element(Of Resco.Controls.DetailView.ItemComboBox)(d, "cmbDatenaustauschTyp").SelectedIndex = typ
                                      Knopf(d, "cmdOK")
                                      If d.Visible Then d.Close()
                                  End Sub))
        Menü(f, If(export, 5, 4))
    End Sub

    ' The import screen as the menu opens it at this screen's scale: each choice is drawn no larger
    ' than its caption (an item's text was scaled twice and covered the rows below).
    <Fact>
    Public Sub Import_Auswahl_in_Größe_der_Beschriftung()
        Dim größen As New List(Of String)
        Dialoge.Starten(Gezeigt(Sub(d)
                                    For Each n In {"cmbDatenaustauschTyp", "cmbCOMParameter", "cmbMittelungsoption"}
                                        Dim i = Programmstart.Element(Of Resco.Controls.DetailView.Item)(d, n)
                                        If i.TextFont.Size > i.LabelFont.Size Then größen.Add(n & ": " & i.TextFont.Size & " > " & i.LabelFont.Size)
                                    Next
                                    d.Close()
                                End Sub))
        Try
            Menü(Öffnen(), 4)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal(1, Dialoge.Fenster.Count)
        Assert.Empty(größen)
    End Sub

    ' The project's points written to the remembered CSV (Trimble) or JXL file; with no file
    ' remembered the export asks for one.
    <Theory>
    <InlineData(3, "Exp13.csv", "1001,4500000.123,5600000.456,100.500,|1002,4500010.000,5600020.000,101.000,")>
    <InlineData(4, "Exp13.jxl", "<Name>1001</Name>|<North>5600000.456</North>|<East>4500010.000</East>")>
    <InlineData(3, "", "Bitte einen Namen für die Exportdatei angeben!")>
    Public Sub Export_Datei(typ As Integer, name As String, erwartet As String)
        Dim datei As String = If(name = "", "", Pfad(Globale_Objekte.ExportPfad, name))
        If datei <> "" Then IO.File.Delete(datei)
        Dialoge.Starten()
        Try
            Dim f As frmMain = Projekt("Exp13")
            Austausch(f, True, typ, datei)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        If datei = "" Then Assert.Contains(erwartet, Dialoge.Texte) : Return
        Dim inhalt As String = IO.File.ReadAllText(datei)
        For Each zeile In erwartet.Split("|"c) : Assert.Contains(zeile, inhalt) : Next
    End Sub

    ' GEO8 export into a folder picked in the folder dialog, which lists the folders from
    ' "\" and starts in the export folder: the user picks its subfolder, and the project file is
    ' written there.
    <Fact>
    Public Sub Export_GEO8_in_gewählten_Ordner()
        Dim ordner As String = Pfad(Globale_Objekte.ExportPfad, "Wahl29")
        If IO.Directory.Exists(ordner) Then IO.Directory.Delete(ordner, True)
        IO.Directory.CreateDirectory(ordner)
        Dim start As String = Nothing, leer As Integer = 0
        ' The dialog once it has listed the folders (an empty tree is given 10 s, then cancelled).
        Dim uhr As New Timer With {.Interval = 200}
        AddHandler uhr.Tick, Sub()
                                 For Each fenster As Form In Application.OpenForms
                                     Dim d = fenster.Controls.OfType(Of ctrlFolderBrowseDialog).FirstOrDefault()
                                     If d Is Nothing OrElse Not d.Enabled Then Continue For
                                     Dim baum = Programmstart.Element(Of TreeView)(d, "Tree_Verzeichnisse")
                                     If baum.Nodes.Count = 0 AndAlso Threading.Interlocked.Increment(leer) < 50 Then Continue For
                                     uhr.Dispose()
                                     start = CStr(baum.SelectedNode?.Tag)
                                     Dim wahl = baum.SelectedNode?.Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = "Wahl29")
                                     If wahl IsNot Nothing Then baum.SelectedNode = wahl
                                     GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(d, If(wahl Is Nothing, "cmdAbbrechen", "cmdOK")), {EventArgs.Empty})
                                     Return
                                 Next
                             End Sub
        Dialoge.Starten()
        Try
            Dim f As frmMain = Projekt("Ord29")
            ' no folder remembered from an earlier run: the dialog starts in the export folder
            Funktionen.RegWrite_MIDEVO("Datenaustausch", "Verzeichnis_Export", "")
            uhr.Start()
            Austausch(f, True, 2, "")
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal(Globale_Objekte.ExportPfad.Replace("/", "\"), start)
        Assert.True(IO.File.Exists(Pfad(ordner, "Ord29_PELVOMEX.xml")))
    End Sub

    ' The full GEO8 export into a folder where its point file cannot be written (a folder of that
    ' name is in the way) reports failure (""), although an older export file of its name is there.
    <Fact>
    Public Sub Export_GEO8_vollständig_fehlgeschlagen()
        Dim ordner As String = Pfad(Globale_Objekte.ExportPfad, "Fehl45")
        If IO.Directory.Exists(ordner) Then IO.Directory.Delete(ordner, True)
        IO.Directory.CreateDirectory(Pfad(ordner, "Exf45_PRJ.xml"))
        IO.File.WriteAllText(Pfad(ordner, "Exf45_PELVOMEX.xml"), "älterer Export")
        Dim datei As String = Nothing
        Dialoge.Starten()
        Try
            Dim f As frmMain = Projekt("Exf45")
            datei = Datenaustausch.Geo8.Export_aktuelles_Projekt_vollständig_über_XML(Globale_Objekte.Projektname, ordner)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Equal("", datei)
    End Sub

    ' Point numbers of a closed project, with Y:X for the imported ones (2xxx).
    Private Shared Function Punkte(projekt As String) As List(Of String)
        Dim l As New List(Of String)
        Using c As New System.Data.SQLite.SQLiteConnection("Data Source=" & Pfad(Globale_Objekte.DatenPfad, projekt & ".db") & ";Version=3;")
            c.Open()
            Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT P.PNR, L.Y, L.X FROM PUNKTE P LEFT JOIN LAGEN L ON L.PUNKT_ID = P.ID ORDER BY P.PNR", c), r = cmd.ExecuteReader()
                While r.Read() : l.Add(r.GetString(0) & If(r.GetString(0).StartsWith("2"), ":" & r.GetDouble(1) & ":" & r.GetDouble(2), "")) : End While
            End Using
        End Using
        Return l
    End Function

    ' Points read from the remembered CSV file into the project (PUNKTE, LAGEN); a remembered
    ' file that no longer exists is refused.
    <Theory>
    <InlineData("Imp13.csv", "2001,4500100.000,5600100.500,99.5,BP~x,y~2002,4500110,5600110", "1001|1002|2001:4500100:5600100,5|2002:4500110:5600110", "")>
    <InlineData("Fehlt13.csv", Nothing, "1001|1002", "Bitte eine vorhandene Importdatei angeben!")>
    Public Sub Import_CSV(name As String, inhalt As String, erwartet As String, meldung As String)
        Dim datei As String = Pfad(Globale_Objekte.ImportPfad, name)
        IO.File.Delete(datei)
        If inhalt IsNot Nothing Then IO.File.WriteAllText(datei, inhalt.Replace("~", vbCrLf))
        Dialoge.Starten()
        Try
            Dim f As frmMain = Projekt("Imp13")
            Austausch(f, False, 2, datei)
            Beenden(f)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        If meldung <> "" Then Assert.Contains(meldung, Dialoge.Texte)
        Assert.Equal(erwartet.Split("|"c), Punkte("Imp13"))
    End Sub

    ' DBX import of measured points: a row of the native export in a local datum (grid) is read with
    ' its measurement data but without a coordinate, which leseGEOIntPunkte then drops.
    <Fact>
    Public Sub DBX_Zeile_lokales_Datum()
        Dim p = AlrinorDBX.Punkte.Von_CSV_Zeile("1,7,1,3,5600000.0,32400000.0,100.0,1.2,0.8,1.5,12,8,0.010,0.020,123456789,2100,4000", True)
        Assert.Null(p.ETRSKoordinate)
        Assert.Equal("7", p.Punktnummer)
        Assert.Equal(1.5, p.Antennenhöhe)
    End Sub

    ' GEO8 at the other end of the serial line: a socat pty pair whose program end is "COMn" in the
    ' working folder (the form lists COM1..COM32 with COM_alle_Ports_auflisten; Mono opens a port
    ' name as a path). Reads the CR-ended fields the program sends, or sends fields once the
    ' program has opened the port (its Öffnen empties the input first).
    Private NotInheritable Class GEO8_seriell
        Implements IDisposable
        ' a port of its own each time (COM7, COM8, ...): a socat ending late cannot take its link
        Private Shared _nummer As Integer = 6
        Private ReadOnly _port As String = "COM" & (7 + (Threading.Interlocked.Increment(_nummer) - 7) Mod 26)
        Private ReadOnly _a As String = IO.Path.Combine(Environment.CurrentDirectory, _port)
        Private ReadOnly _b As String = IO.Path.Combine(IO.Path.GetTempPath(), "geo8_" & Guid.NewGuid().ToString("N"))
        Private ReadOnly _socat As Process
        Public ReadOnly Felder As New List(Of String)
        Private _t As Threading.Thread

        Public Sub New()
            IO.File.Delete(_a) : IO.File.Delete(_b)
            _socat = Process.Start(New ProcessStartInfo("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", _a, _b)) With {.UseShellExecute = False})
            Do Until IO.File.Exists(_a) AndAlso IO.File.Exists(_b) : Threading.Thread.Sleep(20) : Loop
            GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.COM_alle_Ports_auflisten, "1")
            Funktionen.RegWrite_MIDEVO("Datenaustausch", "COM_Port", _port)
        End Sub

        Private Sub Starten(arbeit As Action)
            _t = New Threading.Thread(Sub()
                                          Try : arbeit() : Catch ex As IO.IOException : End Try
                                      End Sub) With {.IsBackground = True}
            _t.Start()
        End Sub

        ' The count, then the fields of each record (7 a point, 1 a polar measurement).
        Public Sub Empfangen(je_Satz As Integer)
            Starten(Sub()
                        Using ein As New IO.FileStream(_b, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
                            Dim feld As String = "", b As Integer
                            Do Until Felder.Count > 0 AndAlso Felder.Count = 1 + je_Satz * CInt(Felder(0))
                                b = ein.ReadByte()
                                If b < 0 Then Exit Do
                                If b = 13 Then Felder.Add(feld) : feld = "" Else feld &= ChrW(b)
                            Loop
                        End Using
                    End Sub)
        End Sub

        Public Sub Senden(daten As String)
            Starten(Sub()
                        Do Until Globale_Objekte.Schnittstelle_Seriell.Offen : Threading.Thread.Sleep(20) : Loop
                        Using aus As New IO.FileStream(_b, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
                            Dim bytes = Text.Encoding.ASCII.GetBytes(daten.Replace("~", vbCr))
                            aus.Write(bytes, 0, bytes.Length)
                            aus.Flush()
                            ' kept open until the program has read and closed its end
                            Do While Globale_Objekte.Schnittstelle_Seriell.Offen : Threading.Thread.Sleep(20) : Loop
                        End Using
                    End Sub)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _t IsNot Nothing Then _t.Join(5000)
            GEOINT_INI.INI_Wert_schreiben(GEOINT_INI.INIWert.COM_alle_Ports_auflisten, "0")
            If Not _socat.HasExited Then _socat.Kill()
            _socat.WaitForExit(2000)
            IO.File.Delete(_a) : IO.File.Delete(_b)
        End Sub
    End Class

    ' A polar measurement in batch 1 as the total station screen stores it: the station (1001,
    ' instrument height 1.5) and one target (3001).
    Private Shared Sub Polare_Messung()
        Dim b As New Berechnung("1", Berechnung.Typdefinitionen.Ziele_erfassen)
        b.Speichern()
        Dim st As New Berechnungsschritt(b.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte)
        For Each w In {"PNR1=1001", "Instrumentenhöhe=1,5", "Bemerkung=", "Beobachter=Test"} : st.setze_Wert([Enum].Parse(GetType(Berechnungsschritt.mögliche_Eigenschaften), w.Split("="c)(0)), w.Split("="c)(1)) : Next
        st.Speichern()
        Dim z As New Berechnungsschritt(b.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen)
        For Each w In {"PNR1=3001", "Strecke=25,5", "Richtung=100", "Zenit=100", "SY_Symbolcode=", "Bemerkung=", "Punktcode_Index=1", "Reflektorhöhe=1,3", "Linie=", "Seitlich="} : z.setze_Wert([Enum].Parse(GetType(Berechnungsschritt.mögliche_Eigenschaften), w.Split("="c)(0)), w.Split("="c)(1)) : Next
        z.Speichern()
    End Sub

    ' To GEO8 over the serial line, each field ended by CR: "Punkte an GEO8 (seriell)" sends the
    ' count, then number, Y, X, Z, code, LST and accuracy of each point; "polare Meßwerte" sends the
    ' count, then one fixed-width record a measurement of the batch. With no measurement in the
    ' batch nothing is sent.
    <Theory>
    <InlineData(0, 7, True, "|2|1001|4500000.123|5600000.456|100.5||{0}||1002|4500010|5600020|101||{0}||")>
    <InlineData(1, 1, True, "|{1}           3001.0   25.500 100.0000 100.0000         6                            1.300 1  0.000  0.000|")>
    <InlineData(1, 1, False, "Keine Meßwerte für den Export vorhanden!")>
    Public Sub Export_GEO8_seriell(typ As Integer, je_Satz As Integer, polar As Boolean, erwartet As String)
        Using geo8 As New GEO8_seriell()
            geo8.Empfangen(je_Satz)
            Dialoge.Starten()
            Try
                Dim f As frmMain = Projekt("Ser13")
                If polar Then Polare_Messung()
                erwartet = String.Format(erwartet, Globale_Objekte.Parameter.LST, ChrW(2))
                Austausch(f, True, typ, "")
                Beenden(f)
            Finally
                Dialoge.Beenden()
                Programmstart.frmMain_schließen()
            End Try
            If Not polar Then Assert.Contains(erwartet, Dialoge.Texte) : Return
            geo8.Dispose()
            Assert.Contains(erwartet, "|" & String.Join("|", geo8.Felder) & "|")
        End Using
    End Sub

    ' Points from GEO8 over the serial line (import "Punkte aus GEO8 (seriell)"); a count that
    ' is no number is refused.
    <Theory>
    <InlineData("1~2001~4500100.5~5600100~99.5~BP~{0}~~", "1001|1002|2001:4500100,5:5600100", "")>
    <InlineData("keine~", "1001|1002", "Keine Punktanzahl durch GEO8 erhalten.")>
    <InlineData("1~2001~x~5600100~99.5~BP~{0}~~", "1001|1002", "")>
    Public Sub Import_GEO8_seriell(daten As String, erwartet As String, meldung As String)
        Using geo8 As New GEO8_seriell()
            Dialoge.Starten()
            Try
                Dim f As frmMain = Projekt("Imp13")
                geo8.Senden(String.Format(daten, Globale_Objekte.Parameter.LST))
                Austausch(f, False, 0, "")
                Beenden(f)
            Finally
                Dialoge.Beenden()
                Programmstart.frmMain_schließen()
            End Try
        End Using
        If meldung <> "" Then Assert.True(Dialoge.Texte.Any(Function(t) t.Contains(meldung)), String.Join("#", Dialoge.Texte))
        Assert.Equal(erwartet.Split("|"c), Punkte("Imp13"))
        ' a field that is no number ends the import, and the port is free again
        Assert.False(Globale_Objekte.Schnittstelle_Seriell.Offen)
    End Sub

    ' With "ask" as averaging option, a point number twice in the import with the same LST is
    ' averaged (dialog confirmed); a third record of that number with another LST keeps its own
    ' position.
    <Fact>
    Public Sub Import_GEO8_seriell_Mittelung_je_LST()
        Using geo8 As New GEO8_seriell()
            Dialoge.Starten()
            Funktionen.RegWrite_MIDEVO("Datenaustausch", "Mittelung_Import", "2")
            Try
                Dim f As frmMain = Projekt("Imp13")
                geo8.Senden(String.Format("3~2001~4500100~5600100~99.5~BP~{0}~~2001~4500102~5600102~99.5~BP~{0}~~2001~4500200~5600200~99.5~BP~150~~", Globale_Objekte.Parameter.LST))
                Dialoge.Antworten(Gezeigt(Sub(d)
                                              Dialoge.Gesteuert.Add(d)
                                              Programmstart.Element(Of Resco.Controls.DetailView.ItemComboBox)(d, "cmbDatenaustauschTyp").SelectedIndex = 0
                                              Dialoge.Antworten("mitteln")
                                              Knopf(d, "cmdOK")
                                              If d.Visible Then d.Close()
                                          End Sub))
                Menü(f, 4)
                Beenden(f)
            Finally
                Funktionen.RegWrite_MIDEVO("Datenaustausch", "Mittelung_Import", "0")
                Dialoge.Beenden()
                Programmstart.frmMain_schließen()
            End Try
        End Using
        Assert.Contains("frmMittelung", Dialoge.Fenster)
        Assert.Contains("2001:4500101:5600101", Punkte("Imp13"))
        Assert.Contains("2001:4500200:5600200", Punkte("Imp13"))
    End Sub

End Class
