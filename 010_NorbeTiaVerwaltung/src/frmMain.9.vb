' Handles the row buttons and the import and export buttons for the form's tabbed grids, and opens
' the change-list window. TabControl1.SelectedTab decides which grid is acted on. The selection
' handler enables delete, up and down for the grid of the visible tab. The click handlers then ask
' Aktives_DataGrid for that grid and change its rows, mostly through its BindingSource. Deleting,
' moving and importing set Dirty. Import sends the symbol-code tab to a text or XML reader and
' every other tab to an INI reader that fills the line-type grid and the SY fields.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports Nini.Ini


Partial Public Class frmMain
    Inherits Form


    ''' <summary>
    ''' Runs for all thirteen grids but only acts when the sending grid belongs to the tab now
    ''' shown. A grid on a hidden tab whose selection changes therefore disables the three buttons
    ''' instead of driving them.
    ''' </summary>
    Private Sub DataGridView_SelectionChanged(sender As Object, e As EventArgs) Handles _
        DataGridView_LST.SelectionChanged, DataGridView_HST.SelectionChanged, DataGridView_SY.SelectionChanged, DataGridView_AH_RH.SelectionChanged, DataGridView_Exzentren.SelectionChanged, DataGridView_Prismen.SelectionChanged, DataGridView_ABM.SelectionChanged, DataGridView_DES.SelectionChanged, DataGridView_GST.SelectionChanged, DataGridView_KST.SelectionChanged, DataGridView_Bemerkungen.SelectionChanged, DataGridView_Meßstapel.SelectionChanged, DataGridView_AUTOgraf.SelectionChanged
        ' Stays False unless one of the sender/tab pairs below matches; each later check skips
        ' once a match is found.
        Dim _continue As Boolean
        If sender Is DataGridView_ABM AndAlso TabControl1.SelectedTab Is TabPage_ABM_XML Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_DES AndAlso TabControl1.SelectedTab Is TabPage_DES_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_GST AndAlso TabControl1.SelectedTab Is TabPage_GST_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_HST AndAlso TabControl1.SelectedTab Is TabPage_HST_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_KST AndAlso TabControl1.SelectedTab Is TabPage_KST_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_LST AndAlso TabControl1.SelectedTab Is TabPage_LST_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_SY AndAlso TabControl1.SelectedTab Is TabPage_SY_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_AH_RH AndAlso TabControl1.SelectedTab Is TabPage_RH_XML _
            Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_Exzentren AndAlso TabControl1.SelectedTab Is _
            TabPage_Exzentren_XML Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_Prismen AndAlso TabControl1.SelectedTab Is _
            TabPage_Prismen_XML Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_Bemerkungen AndAlso TabControl1.SelectedTab Is _
            TabPage_Bemerkungen_XML Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_Meßstapel AndAlso TabControl1.SelectedTab Is _
            TabPage_Meßstapel_XML Then _continue = True
        If Not _continue AndAlso sender Is DataGridView_AUTOgraf AndAlso TabControl1.SelectedTab Is _
            TabPage_AUTOgraf Then _continue = True
        Try
            ' With no matching pair all three buttons go off, so they never act on a grid the user
            ' cannot see.
            If _continue Then
                With DirectCast(sender, DataGridView)
                    ' Whole-row selection takes priority; the current row is only used when no
                    ' full row is selected.
                    If .SelectedRows.Count > 0 Then
                        cmdLöschen.Enabled = True
                        ' Moving is only offered for exactly one selected row. Up needs a row
                        ' above it, so row 0 cannot move up.
                        cmdHoch.Enabled = .SelectedRows.Count = 1 AndAlso .SelectedRows(0).Index > 0
                        ' The last data row sits just above the new-row line. With data rows 0 to
                        ' 4 and NewRowIndex 5, only rows 0 to 3 can move down.
                        cmdRunter.Enabled = .SelectedRows.Count = 1 AndAlso .SelectedRows(0).Index < .NewRowIndex - 1
                    ElseIf Not .CurrentRow Is Nothing Then
                        ' The empty new-row line cannot be deleted, so the button stays off while
                        ' it is current.
                        cmdLöschen.Enabled = Not .CurrentRow.Index = .NewRowIndex
                        cmdHoch.Enabled = .CurrentRow.Index > 0 AndAlso Not .CurrentRow.Index = .NewRowIndex
                        cmdRunter.Enabled = .CurrentRow.Index < .NewRowIndex - 1
                    Else
                        ' No selected row and no current row, for example an empty grid, leaves
                        ' nothing to act on.
                        cmdLöschen.Enabled = False
                        cmdHoch.Enabled = False
                        cmdRunter.Enabled = False
                    End If
                End With
            Else
                cmdLöschen.Enabled = False
                cmdHoch.Enabled = False
                cmdRunter.Enabled = False
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Zugriff auf die Tabelle!")
        End Try
    End Sub


    Private Sub cmdLöschen_Click(sender As Object, e As EventArgs) Handles cmdLöschen.Click
        ' The flag is only needed by callers that handle keys; the button ignores it.
        Dim _KeyHandled As Boolean = False
        ' Passing True skips the focus test in DataGrid_Selektion_Löschen, since a click gives the
        ' button the focus, not the grid.
        DataGrid_Selektion_Löschen(_KeyHandled, True)
    End Sub

    Private Sub cmdRunter_Click(sender As Object, e As EventArgs) Handles cmdRunter.Click
        DataGrid_Selektion_Verschieben_Runter()
    End Sub

    Private Sub cmdHoch_Click(sender As Object, e As EventArgs) Handles cmdHoch.Click
        DataGrid_Selektion_Verschieben_Hoch()
    End Sub

    ''' <summary>
    ''' Maps the visible tab to its grid in the same pairs the selection handler uses. The delete
    ''' and move routines depend on this to find their target.
    ''' </summary>
    Private Function Aktives_DataGrid() As DataGridView
        If TabControl1.SelectedTab Is TabPage_LST_XML Then
            Return DataGridView_LST
        ElseIf TabControl1.SelectedTab Is TabPage_HST_XML Then
            Return DataGridView_HST
        ElseIf TabControl1.SelectedTab Is TabPage_SY_XML Then
            Return DataGridView_SY
        ElseIf TabControl1.SelectedTab Is TabPage_RH_XML Then
            Return DataGridView_AH_RH
        ElseIf TabControl1.SelectedTab Is TabPage_Exzentren_XML Then
            Return DataGridView_Exzentren
        ElseIf TabControl1.SelectedTab Is TabPage_Prismen_XML Then
            Return DataGridView_Prismen
        ElseIf TabControl1.SelectedTab Is TabPage_ABM_XML Then
            Return DataGridView_ABM
        ElseIf TabControl1.SelectedTab Is TabPage_DES_XML Then
            Return DataGridView_DES
        ElseIf TabControl1.SelectedTab Is TabPage_GST_XML Then
            Return DataGridView_GST
        ElseIf TabControl1.SelectedTab Is TabPage_KST_XML Then
            Return DataGridView_KST
        ElseIf TabControl1.SelectedTab Is TabPage_Bemerkungen_XML Then
            Return DataGridView_Bemerkungen
        ElseIf TabControl1.SelectedTab Is TabPage_Meßstapel_XML Then
            Return DataGridView_Meßstapel
        ElseIf TabControl1.SelectedTab Is TabPage_AUTOgraf Then
            Return DataGridView_AUTOgraf
        Else
            ' A tab without a grid yields Nothing, and callers then do nothing.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' KeyHandled becomes True only if at least one row was really removed, which lets a
    ''' key-handling caller learn whether the key was used. Without per_Button, rows are only
    ''' deleted while the grid or its cell editor has focus, so a key press elsewhere on the form
    ''' leaves the grid alone.
    ''' </summary>
    Private Sub DataGrid_Selektion_Löschen(Optional ByRef KeyHandled As Boolean = False, _
                                           Optional ByVal per_Button As Boolean = False)
        Try
            Dim _datagrid As DataGridView = Aktives_DataGrid
            If Not IsNothing(_datagrid) Then
                If per_Button OrElse _datagrid.Focused OrElse (Not _datagrid.EditingControl Is Nothing AndAlso _datagrid.EditingControl.Focused) Then
                    'Selektierte Rows sammeln:
                    Dim _list As New List(Of DataGridViewRow)
                    ' Rows are copied into a list first, because removing rows while iterating
                    ' SelectedRows would change the collection being walked.
                    If _datagrid.SelectedRows.Count > 0 Then
                        For Each _DGR As DataGridViewRow In _datagrid.SelectedRows
                            _list.Add(_DGR)
                        Next
                    ElseIf _datagrid.SelectedCells.Count = 1 Then
                        ' With no full row selected, a single selected cell stands for its whole
                        ' row. Several loose cells delete nothing.
                        _list.Add(_datagrid.Rows(_datagrid.SelectedCells(0).RowIndex))
                    End If

                    If _list.Count > 0 Then
                        'Ausgewählte Einträge löschen:
                        For Each _DGR As DataGridViewRow In _list
                            ' The placeholder new row is skipped, so a selection made only of it
                            ' changes nothing and leaves Dirty and KeyHandled untouched.
                            If Not _DGR.IsNewRow Then
                                _datagrid.Rows.Remove(_DGR)
                                Dirty = True
                                KeyHandled = True
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Zugriff auf die Tabelle!")
        End Try
    End Sub

    ''' <summary>
    ''' Moves one entry down by taking the item out of the grid's BindingSource and inserting it one
    ''' place later. The grid follows the list instead of being rearranged row by row.
    ''' </summary>
    Private Sub DataGrid_Selektion_Verschieben_Runter()
        Try
            Dim _datagrid As DataGridView = Aktives_DataGrid()
            If Not _datagrid Is Nothing Then
                If _datagrid.SelectedRows.Count > 0 Then
                    'Eintrag nach unten verschieben:
                    Dim _bs As BindingSource = DirectCast(_datagrid.DataSource, BindingSource)
                    ' With full rows selected, the BindingSource position names the entry to move,
                    ' not the selection itself.
                    Dim _idx As Integer = _bs.Position
                    Dim _zeile As Object = _bs(_idx)
                    ' Removing first and inserting at idx + 1 moves the item one step. From
                    ' position 2, it is removed and reinserted at 3, and the entry formerly at 3
                    ' slides up to 2.
                    _bs.RemoveAt(_idx)
                    _idx += 1
                    _bs.Insert(_idx, _zeile)
                    ' Setting Position makes the moved item current, so a second click keeps
                    ' moving the same entry.
                    _bs.Position = _idx
                    _bs.RaiseListChangedEvents = True
                    ' ResetBindings(False) refreshes the displayed values without rereading the
                    ' schema, so the grid shows the new order before its row is selected.
                    _bs.ResetBindings(False)
                    ' Reselecting the row at its new index keeps it highlighted, which also lets
                    ' the selection handler recompute the up and down buttons.
                    _datagrid.Rows(_idx).Selected = True
                    Dirty = True
                ElseIf Not _datagrid.CurrentRow Is Nothing Then
                    Dim _bs As BindingSource = DirectCast(_datagrid.DataSource, BindingSource)
                    ' Without a full-row selection, the current row's index is used as the list
                    ' index, which assumes grid rows and BindingSource items share order.
                    Dim _idx As Integer = _datagrid.CurrentRow.Index
                    Dim _zeile As Object = _bs(_idx)
                    _bs.RemoveAt(_idx)
                    _idx += 1
                    _bs.Insert(_idx, _zeile)
                    _bs.Position = _idx
                    _bs.RaiseListChangedEvents = True
                    _bs.ResetBindings(False)
                    _datagrid.Rows(_idx).Selected = True
                    Dirty = True
                End If
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Zugriff auf die Tabelle!")
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of the downward move. The item is taken out at its index and reinserted one place
    ''' earlier, so from position 3 it ends at 2.
    ''' </summary>
    Private Sub DataGrid_Selektion_Verschieben_Hoch()
        Try
            Dim _datagrid As DataGridView = Aktives_DataGrid()
            If Not _datagrid Is Nothing Then
                If _datagrid.SelectedRows.Count > 0 Then
                    'Eintrag nach oben verschieben:
                    Dim _bs As BindingSource = DirectCast(_datagrid.DataSource, BindingSource)
                    ' Position of the BindingSource identifies the entry when whole rows are
                    ' selected.
                    Dim _idx As Integer = _bs.Position
                    Dim _zeile As Object = _bs(_idx)
                    _bs.RemoveAt(_idx)
                    _idx -= 1
                    _bs.Insert(_idx, _zeile)
                    _bs.Position = _idx
                    _bs.RaiseListChangedEvents = True
                    _bs.ResetBindings(False)
                    _datagrid.Rows(_idx).Selected = True
                    Dirty = True
                Else
                    Dim _bs As BindingSource = DirectCast(_datagrid.DataSource, BindingSource)
                    ' Without a full-row selection the current row gives the index.
                    Dim _idx As Integer = _datagrid.CurrentRow.Index
                    Dim _zeile As Object = _bs(_idx)
                    _bs.RemoveAt(_idx)
                    _idx -= 1
                    _bs.Insert(_idx, _zeile)
                    _bs.Position = _idx
                    _bs.RaiseListChangedEvents = True
                    _bs.ResetBindings(False)
                    _datagrid.Rows(_idx).Selected = True
                    Dirty = True
                End If
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Zugriff auf die Tabelle!")
        End Try
    End Sub

    ''' <summary>
    ''' Holds the single change-list window between clicks. WithEvents is needed so its FormClosed
    ''' event can reach the handler below.
    ''' </summary>
    Private WithEvents _frmÄnderungsliste As frmÄnderungsliste

    Private Sub cmdÄnderungsliste_Click(sender As Object, e As EventArgs) Handles cmdÄnderungsliste.Click
        Try
            ' The window is only built when none exists, so repeated clicks show the same
            ' instance.
            If _frmÄnderungsliste Is Nothing Then
                Dim _Version As String = Funktionen.InstallierteVersion()
                Dim _Versionsteile() As String = _Version.Split(New Char() {"."c})
                If _Versionsteile.Length = 4 Then
                    _Version = _Versionsteile(0) + "." + _Versionsteile(1).PadLeft(2, "0"c) + "." + _
                             _Versionsteile(2).PadLeft(2, "0"c) + "." + _Versionsteile(3).PadLeft(2, "0"c)
                End If
                ' The padded version and a fixed program number are passed as query values in the
                ' address given to the window.
                _frmÄnderungsliste = New frmÄnderungsliste("http://www.vendor.example/changelog/?ClientVersion=" + _Version +
                                                           "&programm=3")
            End If
            ' A minimized window is restored first, as Show and BringToFront alone leave it
            ' minimized.
            If _frmÄnderungsliste.WindowState = FormWindowState.Minimized Then _
                _frmÄnderungsliste.WindowState = FormWindowState.Normal
            _frmÄnderungsliste.Show()
            _frmÄnderungsliste.BringToFront()
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Anzeigen der Änderungsliste!")
        End Try
    End Sub

    ''' <summary>
    ''' Disposing and clearing the field makes the next click build a fresh window instead of
    ''' reusing a closed one.
    ''' </summary>
    Private Sub _frmÄnderungsliste_FormClosed(sender As Object, e As FormClosedEventArgs) Handles _frmÄnderungsliste.FormClosed
        _frmÄnderungsliste.Dispose()
        _frmÄnderungsliste = Nothing
    End Sub


    '---- Import/Export:

    Private Sub Import_OpenFileDialog_initialisieren(ByRef FD As OpenFileDialog)
        ' Shared dialog settings for both import paths. Callers set only the extension and filter
        ' afterwards.
        With FD
            .AddExtension = True
            .AutoUpgradeEnabled = True
            .CheckFileExists = True
            .CheckPathExists = True
            .ReadOnlyChecked = True
            .DereferenceLinks = True
            .RestoreDirectory = True
            ' Only one file can be picked, since both import routines read a single path.
            .Multiselect = False
            .FilterIndex = 0
            .Title = "Importdatei wählen"
        End With
    End Sub

    ''' <summary>
    ''' The symbol-code tab imports from text, CSV, PAR or XML files; every other tab imports line
    ''' settings from an INI file. Each path asks for confirmation before overwriting.
    ''' </summary>
    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
        Dim _Datei As String = String.Empty
        Try
            If TabControl1.SelectedTab Is TabPage_SY_XML Then
                'Bei den Symbolcodes erfolgt der Import aus einer Datei:
                Using _OFD As New OpenFileDialog
                    Import_OpenFileDialog_initialisieren(_OFD)
                    With _OFD
                        .DefaultExt = ".txt"
                        .Filter = "Textdatei (*.txt)|*.txt|CSV - Datei (*.csv)|*.csv|Geoint 4 - PAR (*.par)|*.par|" & _
                                  "GEO8 - XML (*.xml)|*.xml"
                        ' Cancelling leaves _Datei empty, which skips the import and its question.
                        If .ShowDialog = DialogResult.OK Then _Datei = .FileName.Trim
                    End With
                End Using
                If _Datei <> String.Empty Then
                    ' Yes is the default button, so Enter confirms the overwrite.
                    If GsMessageBox.Show( _
                           "Symbolcodes aus Datei '" & _Datei & "' importieren?" & vbCrLf & vbCrLf & _
                           "Hinweis: die aktuelle Symbolcodeliste wird damit überschrieben.", Programmname, _
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = _
                       DialogResult.Yes Then
                        Importiere_Datei_SY(_Datei)
                    End If
                End If
            Else
                Using _OFD As New OpenFileDialog
                    Import_OpenFileDialog_initialisieren(_OFD)
                    With _OFD
                        .DefaultExt = ".ini"
                        .Filter = "GEO8 - AUTOgraf.ini (*.ini)|*.ini"
                        If .ShowDialog = DialogResult.OK Then _Datei = .FileName.Trim
                    End With
                End Using
                ' The INI path only continues when a file was chosen and the user agrees.
                If _Datei <> String.Empty Then
                    If GsMessageBox.Show( _
                           "AUTOgraf-Einstellungen aus '" & _Datei & "' importieren?" & vbCrLf & vbCrLf & _
                           "Hinweis: die aktuellen AUTOgraf-Einstellungen werden damit überschrieben.", Programmname, _
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = _
                       DialogResult.Yes Then
                        Importiere_Datei_AUTOgraf(_Datei)
                    End If
                End If
            End If
        Catch ex As Exception
            ' The path is included so a failure names the file that was being read.
            Fehlermeldung(ex, "Fehler beim Import (Datei: '" & _Datei & "')!")
        End Try
    End Sub

    ''' <summary>Importiert die angegebene Datei und versucht ihre Inhalte den richtigen Feldern und GEO8-
    ''' Einstellungen zuzuordnen.</summary>
    Private Sub Importiere_Datei_SY(ByVal Importdatei As String)
        Try
            ' The existing codes are cleared before reading, so a file that yields no entries
            ' leaves the list empty.
            BS_SY.Clear()
            Dim _FInf As New FileInfo(Importdatei)
            ' Lowercasing the extension lets .TXT or .Csv take the same path as their lowercase
            ' forms.
            Select Case _FInf.Extension.ToLower.Trim
                Case ".txt", ".csv", ".par"
                    'Textdatei:
                    'Hinweis: Bei den Texten wird hier davon ausgegangen, dass die nur keine Zeichenketten mit Zeilenumbrüchen 
                    'enthalten!
                    Using fst As New FileStream(Importdatei, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        ' Encoding.Default is only the fallback; a byte-order mark at the start of
                        ' the file overrides it.
                        Using sr As New StreamReader(fst, System.Text.Encoding.Default, True)
                            Do While sr.EndOfStream = False
                                Dim _line As String = sr.ReadLine()
                                ' Blank lines are skipped, so they never become empty codes.
                                If _line.Trim <> String.Empty Then
                                    Select Case _FInf.Extension.ToLower.Trim
                                        Case ".txt", ".csv"
                                            'Trennzeichen ist das Semikolon:
                                            Dim _zeile() As String = Split(_line, ";")
                                            ' A line needs at least two fields; only the first two
                                            ' are used. For example "A12;Baum;x" gives Wert A12
                                            ' and Bezeichner Baum, while a line with no semicolon
                                            ' is dropped.
                                            If _zeile.Length >= 2 Then
                                                'Datenzeile eintragen:
                                                Dim _code As New Symbolcode
                                                _code.Wert = _zeile(0).Trim
                                                _code.Bezeichner = _zeile(1).Trim
                                                ' Entries without a value are not added, here and in
                                                ' the other formats.
                                                If _code.Wert <> String.Empty Then _Symbolcodes.Add(_code)
                                            End If
                                        Case ".par"
                                            ' Only lines starting with sy, in any case, are
                                            ' records; the word is the first of exactly three
                                            ' comma fields. So "SY,12,Baum" gives Wert 12, and a
                                            ' fourth field makes the line be ignored.
                                            If _line.ToLower.StartsWith("sy") Then
                                                'Trennzeichen ist das Komma:
                                                Dim _zeile() As String = Split(_line, ",")
                                                If _zeile.Length = 3 Then
                                                    'Datenzeile eintragen:
                                                    Dim _code As New Symbolcode
                                                    _code.Wert = _zeile(1).Trim
                                                    _code.Bezeichner = _zeile(2).Trim
                                                    If _code.Wert <> String.Empty Then _Symbolcodes.Add(_code)
                                                End If
                                            End If
                                    End Select
                                End If
                            Loop
                        End Using
                    End Using
                Case ".xml"
                    'XML-Datei:
                    Dim _xdoc As New XmlDocument
                    ' With no resolver, the document does not fetch external DTDs or entities
                    ' while loading.
                    _xdoc.XmlResolver = Nothing
                    _xdoc.Load(Importdatei)
                    ' Every child of each top-level node with children is read as one code from
                    ' its Wert and Beschreibung attributes. A declaration node has no children and
                    ' is passed over.
                    For Each _xNode As XmlNode In _xdoc.ChildNodes
                        If _xNode.HasChildNodes Then
                            For Each _cNode As XmlNode In _xNode.ChildNodes
                                Dim _code As New Symbolcode
                                _code.Wert = _cNode.Attributes("Wert").Value.Trim
                                _code.Bezeichner = _cNode.Attributes("Beschreibung").Value.Trim
                                If _code.Wert <> String.Empty Then _Symbolcodes.Add(_code)
                            Next
                        End If
                    Next
                    _xdoc = Nothing
            End Select
            ' Binds the grid anew to _Symbolcodes, which the loops above filled (resetting the
            ' binding makes Mono's grid move its current cell from the new row and fail).
            DataGridView_SY.DataSource = Nothing : DataGridView_SY.DataSource = BS_SY
            ' Importing marks the data as changed even when no code was read.
            Dirty = True
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim SY-Import (Datei: '" & Importdatei & "')!")
        End Try
    End Sub

    ''' <summary>Importiert die angegebene AUTOgraf-Datei und versucht ihre Inhalte den richtigen Feldern und GEO8-
    ''' Einstellungen zuzuordnen.</summary>
    Private Sub Importiere_Datei_AUTOgraf(ByVal Importdatei As String)
        Try
            ' The file is read as a Windows-style INI, and all values come from its Optionen
            ' section.
            Dim _doc As New IniDocument(Importdatei, IniFileType.WindowsStyle)
            'Variablen:
            Dim _strWert As String
            ' Collects whether any line type failed to match, so a single notice can follow at the
            ' end instead of one per line.
            Dim _blnMissMatch As Boolean = False
            'Zuerst wird die Liste mit der Verknüpfen der Linienstart-Codes u. den Linienarten gelöscht:
            DataGridView_AUTOgraf.Rows.Clear()
            Dim _isect As IniSection = _doc.Sections("Optionen")
            'Linienarten verknüpfen:
            Dim _strAnzahl As String = _isect.GetValue("AnzahlLinienDef")
            ' A missing or non-numeric count leaves the line-type grid empty, because it was
            ' cleared above.
            If Not _strAnzahl Is Nothing AndAlso IsNumeric(_strAnzahl) Then
                Dim _AnzDef As Integer = Convert.ToInt32(_strAnzahl)
                ' Keys are read as LIN1 up to LINn for n from AnzahlLinienDef. A missing key is
                ' skipped without stopping the loop.
                For _LinNr As Integer = 1 To _AnzDef
                    Dim _wert As String = _isect.GetValue("LIN" & _LinNr)
                    If Not _wert Is Nothing Then
                        Dim _werte() As String = _wert.Split(New Char() {","c})
                        ' Each entry needs at least three comma fields, but only the start code
                        ' and line type are used. For example "L10, Strich, 0" gives start code
                        ' L10 and line type Strich.
                        If _werte.Length >= 3 Then
                            Dim _Startcode As String = _werte(0).Trim
                            Dim _LinArt As String = _werte(1).Trim
                            Dim _Gefunden As Boolean = False
                            ' The line type is compared case-insensitively against the list of
                            ' known types. On a match the list's own spelling is taken, so the
                            ' grid shows the exact entry.
                            For i As Integer = 0 To cLinienart.Items.Count - 1
                                If cLinienart.Items(i).ToString.ToLower.Trim = _LinArt.ToLower.Trim Then
                                    _LinArt = CStr(cLinienart.Items(i))
                                    _Gefunden = True
                                    Exit For
                                End If
                            Next
                            ' An unknown line type is stored as empty but the row is still added,
                            ' so its start code is kept for manual correction.
                            If Not _Gefunden Then
                                _blnMissMatch = True
                                _LinArt = String.Empty
                            End If
                            ' The third column is filled from LinienartenVorschau for the chosen
                            ' type.
                            DataGridView_AUTOgraf.Rows.Add(New Object() {_Startcode, _LinArt, LinienartenVorschau(_LinArt)})
                        End If
                    End If
                Next
            End If
            _isect = Nothing
            'Satzart SY 31 (Rechteck):
            _strWert = _doc.Sections("Optionen").GetValue("RechteckLinie")
            ' The first entry is selected beforehand, so it stays as the fallback unless
            ' Combobox_suche_Wert selects another for the file's value.
            cmbLinienart_SY_31_32.SelectedIndex = 0
            Combobox_suche_Wert(cmbLinienart_SY_31_32, _strWert)
            'Satzart SY 81 (Linienpunkt):
            _strWert = _doc.Sections("Optionen").GetValue("Linienpunkt")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                ' Only the text before the first space is converted, so "81 Punkt" yields 81. A
                ' value that is not a number makes CDec fail and ends the import in the error
                ' handler.
                If _strWert.Split(CChar(" ")).Count > 1 Then _strWert = _strWert.Split(CChar(" "))(0).Trim
                txtSY81.Value = CDec(_strWert)
            End If
            'Satzart SY 82 (Bogenanfang):
            _strWert = _doc.Sections("Optionen").GetValue("Bogenanfang")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                If _strWert.Split(CChar(" ")).Count > 1 Then _strWert = _strWert.Split(CChar(" "))(0).Trim
                txtSY82.Value = CDec(_strWert)
            End If
            'Satzart SY 83 (Bogenende):
            _strWert = _doc.Sections("Optionen").GetValue("Bogenende")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                If _strWert.Split(CChar(" ")).Count > 1 Then _strWert = _strWert.Split(CChar(" "))(0).Trim
                txtSY83.Value = CDec(_strWert)
            End If
            'Satzart SY 31 (Rechteck):
            _strWert = _doc.Sections("Optionen").GetValue("Rechteck")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                If _strWert.Split(CChar(" ")).Count > 1 Then _strWert = _strWert.Split(CChar(" "))(0).Trim
                txtSY31.Value = CDec(_strWert)
            End If
            'Satzart SY 32 (Vollkreis):
            _strWert = _doc.Sections("Optionen").GetValue("VollKreis")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                If _strWert.Split(CChar(" ")).Count > 1 Then _strWert = _strWert.Split(CChar(" "))(0).Trim
                txtSY32.Value = CDec(_strWert)
            End If
            'Satzart SY 6 (Baum):
            _strWert = _doc.Sections("Optionen").GetValue("Baum")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                ' Baum is split at commas instead of spaces; its first field is the SY 6 number.
                If _strWert.Split(CChar(",")).Count > 1 Then _strWert = _strWert.Split(CChar(","))(0).Trim
                txtSY6.Value = CDec(_strWert)
            End If
            ' The Baum key is read a second time for the line type.
            cmbLinienart_SY_6.SelectedIndex = 0
            _strWert = _doc.Sections("Optionen").GetValue("Baum")
            If Not _strWert Is Nothing AndAlso _strWert.Trim <> String.Empty Then
                ' The second comma field is the line type, so "6,Hecke" searches for Hecke.
                ' Without a comma the whole value is searched.
                If _strWert.Split(CChar(",")).Count >= 2 Then _strWert = _strWert.Split(CChar(","))(1).Trim
                Combobox_suche_Wert(cmbLinienart_SY_6, _strWert)
            End If
            ' Dirty is set once all values are transferred.
            Dirty = True
            ' The notice only appears when at least one LIN entry had an unknown line type.
            If _blnMissMatch Then
                Messagebox_BringToFront( _
                    "Zu mindestens einem Linienstartcode konnte die Linienart nicht gefunden werden." & _
                    vbCrLf & vbCrLf & _
                    "Bitte überprüfen Sie, ob die in der G8L-Datei definierten Linienarten zu der soeben importierten Autograf-INI passen.", _
                    Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim AUTOgraf-Import (Datei: '" & Importdatei & "')!")
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a target file and passes it on. The offered formats are text, CSV and XML, with
    ''' text as the default extension.
    ''' </summary>
    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
        Dim _Datei As String = String.Empty
        Try
            Using _SFD As New SaveFileDialog
                With _SFD
                    .AddExtension = True
                    .AutoUpgradeEnabled = True
                    ' The target may be a new file; OverwritePrompt below asks before an existing
                    ' one is replaced.
                    .CheckFileExists = False
                    .CheckPathExists = True
                    .CreatePrompt = False
                    .DefaultExt = ".txt"
                    .DereferenceLinks = True
                    .RestoreDirectory = True
                    .Filter = "Textdatei (*.txt)|*.txt|CSV - Datei (*.csv)|*.csv|GEO8 - XML (*.xml)|*.xml"
                    .FilterIndex = 0
                    .OverwritePrompt = True
                    .ValidateNames = True
                    .Title = "Exportdatei wählen"
                    If .ShowDialog = DialogResult.OK Then _Datei = .FileName.Trim
                End With
            End Using
            ' Exportiere_Datei runs only when the dialog returned a name, so cancelling writes
            ' nothing.
            If _Datei <> String.Empty Then Exportiere_Datei(_Datei)
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Export (Datei: '" & _Datei & "')!")
        End Try
    End Sub
End Class
