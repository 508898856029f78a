' A user control for picking a directory from a tree and a file in it, filtered by a pattern
' chosen in a combobox, and for returning the joined path. The constructor splits the filter
' string into alternating names and patterns. Liste_Verzeichnisse fills the directory tree, either
' as a fixed chain of nodes above one DBX folder or as the whole device tree read recursively, and
' then walks down to the start path. Selecting a directory lists its files, selecting a file fills
' the name box, and OK stores the directory tag joined with that name. OK and Cancel both set
' ist_Abgebrochen.
Imports System.Collections.Generic
Imports Resco.Controls.OutlookControls

Public Class ctrlFileDialog

#Region " Properties "
    Private _StartPfad As String = ""
    Private _DateiFilter As String = ""
    ''' <summary>
    ''' Holds the filter string split at "|", so even indexes are display names and odd indexes are
    ''' the matching patterns.
    ''' </summary>
    Private _DateiFilter_gesplittet() As String
    ''' <summary>
    ''' True only while the tree shows the fixed DBX branch, and the Enter key on the root switches
    ''' to the full tree only in that state.
    ''' </summary>
    Private _Verzeichnisliste_eingeschränkt As Boolean = False
    ''' <summary>
    ''' Shared, so it is built once per process, with the tick count at type initialization as its
    ''' suffix.
    ''' </summary>
    Private Shared _TEMP_Node_Verzeichnisse_vorhanden As String = "TEMP_GM_" & CStr(Now.Ticks)
    Private _Gewählter_Dateiname As String = ""
    Private _ist_abgebrochen As Boolean
#End Region

#Region " Modus Speichern / Modus Öffnen "
    ''' <summary>
    ''' Save mode lets the user type a new name.
    ''' </summary>
    Public Sub Init_Speichern()
        txtDateiname.ReadOnly = False
    End Sub

    ''' <summary>
    ''' Open mode allows a name only from the file list.
    ''' </summary>
    Public Sub Init_Öffnen()
        txtDateiname.ReadOnly = True
    End Sub
#End Region

#Region " Command-Routinen "
    ''' <summary>
    ''' Returns the stored path, adding an extension when it has none. Example: the item "DBX
    ''' Dateien (*.dbx)" has a space at index 3, so "Job1" becomes "Job1.dbx". An item whose fourth
    ''' character is not a space adds nothing.
    ''' </summary>
    Public ReadOnly Property Gewählter_Dateiname As String
        Get
            Dim S As String = _Gewählter_Dateiname
            If S <> String.Empty Then
                'Falls der Dateiname keine Extension enthält, so wird die Extension
                'aus den ersten drei Zeichen des gewählten Dateifilters angehängt
                '-> somit wird minimale Fehleranfälligkeit erreicht
                If System.IO.Path.GetExtension(S) = String.Empty AndAlso Not Me.cmbFilter.SelectedItem Is Nothing AndAlso Me.cmbFilter.SelectedItem.ToString.Length > 4 AndAlso Me.cmbFilter.SelectedItem.ToString.Substring(3, 1) = " " Then
                    S += "." & Me.cmbFilter.SelectedItem.ToString.Substring(0, 3).Trim.ToLower
                End If
            End If
            Return S
        End Get
    End Property

    Public Property ist_Abgebrochen As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
        End Set
    End Property

    ''' <summary>
    ''' Cancel sets the flag but leaves any earlier stored file name in place.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        _ist_abgebrochen = True
    End Sub

    ''' <summary>
    ''' Without a selected directory there is no tag to join, so OK does nothing. Path.Combine
    ''' returns the typed text unchanged if that text is itself a rooted path.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Me.Tree_Verzeichnisse.SelectedNode Is Nothing Then Exit Sub
        _Gewählter_Dateiname = System.IO.Path.Combine(CStr(Me.Tree_Verzeichnisse.SelectedNode.Tag), txtDateiname.Text)
        _ist_abgebrochen = True
    End Sub

    ''' <summary>
    ''' A failure in GetDirectories or in any GetAttributes call empties the whole list, which also
    ''' ends the recursion in Liste_Verzeichnisse2.
    ''' </summary>
    Private Shared Function lese_Verzeichnisse(ByVal Parentpfad As String) As String()
        ' Links to folders are left out (on Linux /proc/self/root leads back to "\" without end),
        ' and a folder that cannot be read (/proc/1/fdinfo) shows no subfolders. Names are joined to
        ' the parent as the device gives them ("\Temp\" and "Sub" give "\Temp\Sub").
        Try
            Return Array.FindAll(Array.ConvertAll(System.IO.Directory.GetDirectories(Parentpfad), Function(v) Parentpfad & System.IO.Path.GetFileName(v)), Function(v) (System.IO.File.GetAttributes(v) And System.IO.FileAttributes.ReparsePoint) = 0)
        Catch ex As Exception
            Return New String() {}
        End Try
    End Function

    ''' <summary>
    ''' The directory must end with a separator, because names are joined to it directly. Exceptions
    ''' are not caught here and reach the handler in Liste_Dateien.
    ''' </summary>
    Private Shared Function lese_Dateien(ByVal Verzeichnis As String, Optional ByVal Filter As String = "*.*") As String()
        Return Array.ConvertAll(System.IO.Directory.GetFiles(Verzeichnis, Filter), Function(d) Verzeichnis & System.IO.Path.GetFileName(d))
    End Function

    ''' <summary>
    ''' The control is disabled and shows a wait cursor while the tree is rebuilt. Both are reset at
    ''' the end even if listing or navigation failed, since each stage catches its own errors.
    ''' </summary>
    Public Sub Liste_Verzeichnisse()
        Funktionen.Cursor_Waitcursor()
        Me.Enabled = False
        With Me.Tree_Verzeichnisse
            .BeginUpdate()
            .Nodes.Clear()
            ' Lets the cleared tree repaint before the possibly long directory scan.
            Application.DoEvents()
            Try
                ' The instrument view is used only when the start path exists, starts with "alrinor
                ' geosystems" ignoring case, and contains "dbx". Only the DBX subtree is read. The
                ' levels above it are fixed nodes.
                If System.IO.Directory.Exists(_StartPfad) AndAlso _StartPfad.ToLower.StartsWith("alrinor geosystems") AndAlso _StartPfad.ToLower.Contains("dbx") Then
                    'Eingeschränkte Verzeichnisse
                    _Verzeichnisliste_eingeschränkt = True
                    'Stammverzeichnis ALRINOR GEOSYSTEMS
                    Dim tn As New TreeNode("\")
                    ' Tags hold full paths ending in "\", which Liste_Dateien and cmdOK_Click join
                    ' names to.
                    tn.Tag = "\"
                    Dim Gerätename As String = Softlock.Geräteinformationen.GetDevice_Name()
                    If Gerätename <> "" Then tn.Text = Gerätename.ToUpper
                    tn.ImageIndex = 3

                    Dim Knoten_1 As New TreeNode("Alrinor Geosystems")
                    Knoten_1.Tag = "\Alrinor Geosystems\"

                    Dim Knoten_2 As New TreeNode("SmartWorx Viva")
                    Knoten_2.Tag = "\Alrinor Geosystems\SmartWorx Viva\"

                    Dim Knoten_3 As New TreeNode("DBX")
                    Knoten_3.Tag = "\Alrinor Geosystems\SmartWorx Viva\DBX\"

                    ' Only the DBX folder is scanned, and its subfolders are attached below the
                    ' fixed node before the chain is linked together.
                    Liste_Verzeichnisse2(CStr(Knoten_3.Tag), Knoten_3)

                    Knoten_2.Nodes.Add(Knoten_3)
                    Knoten_1.Nodes.Add(Knoten_2)
                    tn.Nodes.Add(Knoten_1)

                    Tree_Verzeichnisse.Nodes.Add(tn)
                    Tree_Verzeichnisse.Nodes(0).Expand()
                    ' Skips the full-device listing below.
                    Exit Try
                End If

                _Verzeichnisliste_eingeschränkt = False
                Liste_Verzeichnisse2()

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler beim Ermitteln der Verzeichnisse!")
            End Try
        End With
        ' Called outside the Try so the tree leaves update mode even after an error dialog.
        Tree_Verzeichnisse.EndUpdate()

        ' Errors while navigating to the start path are ignored, leaving the tree unselected or
        ' partly expanded.
        Try
            If _StartPfad <> "" AndAlso Me.Tree_Verzeichnisse.Nodes.Count > 0 Then
                ' A Linux path ("/work/Export/") is split like the device's.
                _StartPfad = _StartPfad.Replace("/", "\")
                ' Stripping the root lets the first segment match a first-level node. Example:
                ' "\Alrinor Geosystems\SmartWorx Viva\DBX" splits into three segments, matched level
                ' by level ignoring case.
                If _StartPfad.StartsWith("\") Then _StartPfad = _StartPfad.Substring(1)
                'aufspalten des Docstartpfads in einzelne Elemente:
                Dim Pfad_Gespalten As String() = _StartPfad.Split("\"c)
                For i As Integer = 0 To Tree_Verzeichnisse.Nodes(0).Nodes.Count - 1 'die Wurzel nicht durchsuchen, weil bereits "auto-expandiert" (siehe oben "Tree_Verzeichnisse.Nodes(0).Expand()")
                    If (Tree_Verzeichnisse.Nodes(0).Nodes(i).Text.ToLower = Pfad_Gespalten(0).ToLower) Then
                        'es handelt sich gemäss Name um den ein Verzeichnis Teil des Pfads
                        Dim tn As TreeNode = Tree_Verzeichnisse.Nodes(0).Nodes(i)
                        'Navigieren in Sub-Verzeichnisse der Ebenen 2..n des Startpfads:
                        Dim Ebene As Integer = 1
                        While True
                            tn.Expand()
                            ' Setting SelectedNode raises AfterSelect, so the file list is
                            ' refreshed at each level passed.
                            Tree_Verzeichnisse.SelectedNode = tn
                            If Ebene >= Pfad_Gespalten.Length Then Exit While 'Abruch falls letzte Ebene erreicht
                            Dim gefunden As Boolean = False
                            For y As Integer = 0 To tn.Nodes.Count - 1
                                'Vgl(Node.Text_i mit Gespaltener Pfad an Stelle i):
                                If (tn.Nodes(y).Text.ToLower = Pfad_Gespalten(Ebene).ToLower) Then
                                    'es handelt sich gemäss Name um den ein Verzeichnis Teil des Pfads
                                    tn = tn.Nodes(y)
                                    Ebene += 1
                                    gefunden = True
                                    Exit For
                                End If
                            Next
                            ' Stops at the first segment with no matching child, leaving the
                            ' deepest match selected. A trailing "\" gives an empty last segment
                            ' that ends the walk this way.
                            If Not gefunden Then Exit While
                        End While
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Me.Enabled = True
        Funktionen.Cursor_Default()
        Tree_Verzeichnisse.Focus()
    End Sub

    ''' <summary>
    ''' Builds the whole subtree eagerly by recursion, one node per folder in sorted order. Called
    ''' without a node, it wraps the first level in a root node named after the device, or "\" if no
    ''' name is returned.
    ''' </summary>
    Private Sub Liste_Verzeichnisse2(Optional ByVal Parentverzeichnis As String = "\", Optional ByVal Parentnode As TreeNode = Nothing)
        If Not System.IO.Directory.Exists(Parentverzeichnis) Then Exit Sub

        Dim Unterverzeichnisse As String() = lese_Verzeichnisse(Parentverzeichnis)

        If Unterverzeichnisse.Length = 0 Then Exit Sub

        Array.Sort(Unterverzeichnisse)

        Dim a(Unterverzeichnisse.Length - 1) As TreeNode
        For x As Integer = 0 To Unterverzeichnisse.Length - 1
            ' Cutting the parent's length leaves the bare folder name, because lese_Verzeichnisse
            ' joined the parent and name without adding a separator.
            Dim tn As New TreeNode(Unterverzeichnisse(x).Substring(Parentverzeichnis.Length))
            tn.Tag = Unterverzeichnisse(x) & "\"
            Liste_Verzeichnisse2(Unterverzeichnisse(x) & "\", tn)
            a(x) = tn
            ' Keeps the UI responsive during deep scans.
            Application.DoEvents()
        Next
        If Parentnode Is Nothing Then
            Dim tn As New TreeNode("\")
            tn.Tag = "\"
            Dim Gerätename As String = Softlock.Geräteinformationen.GetDevice_Name()
            If Gerätename <> "" Then tn.Text = Gerätename.ToUpper
            tn.Nodes.AddRange(a)
            tn.ImageIndex = 3
            Tree_Verzeichnisse.Nodes.Add(tn)
            Tree_Verzeichnisse.Nodes(0).Expand()
        Else
            Parentnode.Nodes.AddRange(a)
        End If
    End Sub

    ''' <summary>
    ''' Clears and refills the file list. Node texts are names without the directory, so cmdOK_Click
    ''' can join them to the directory tag again.
    ''' </summary>
    Private Sub Liste_Dateien(ByVal Verzeichnis As String, Optional ByVal Filter As String = "*.*")
        Funktionen.Cursor_Waitcursor()
        Try
            Me.Tree_Dateien.BeginUpdate()
            Me.Tree_Dateien.Nodes.Clear()
            Dim Unterdateien As String() = lese_Dateien(Verzeichnis, Filter)
            If Unterdateien.Length > 0 Then
                Array.Sort(Unterdateien)
                Dim a(Unterdateien.Length - 1) As TreeNode
                For x As Integer = 0 To Unterdateien.Length - 1
                    a(x) = New TreeNode(Unterdateien(x).Substring(Verzeichnis.Length))
                Next
                Me.Tree_Dateien.Nodes.AddRange(a)
            End If
            Me.Tree_Dateien.EndUpdate()
        Catch ex As Exception
            ' EndUpdate is repeated here because an exception skips the call in the Try block.
            Me.Tree_Dateien.EndUpdate()
            Funktionen.Fehlerdialog(ex, "Fehler bei der Ermittlung der Dateien im Verzeichnis '" & Verzeichnis & "'!")
        End Try
        Funktionen.Cursor_Default()
    End Sub
#End Region

#Region " Konstruktor "
    Public Sub New(Optional ByVal StartPfad As String = "", _
                   Optional ByVal DateiFilter As String = "", _
                   Optional ByVal Verzeichnis_wählbar As Boolean = True)

        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' On portrait screens, narrow controls are shrunk by 80 pixels and the trees by 40 before
        ' the general scaling is applied.
        If Funktionen.ist_Hochformat_Bildschirm Then
            Me.Size = New Drawing.Size(240, 220)   'Größe kleiner machen wegen Tastatur
            Me.cmbFilter.Width -= 80
            Me.txtDateiname.Width -= 80
            Me.cmdOK.Location = New Drawing.Point(Me.cmdOK.Location.X - 80, Me.cmdOK.Location.Y)
            Me.cmdAbbrechen.Location = New Drawing.Point(Me.cmdAbbrechen.Location.X - 80, Me.cmdAbbrechen.Location.Y)
            Me.Tree_Verzeichnisse.Size = New Drawing.Size(Me.Tree_Verzeichnisse.Width - 40, Me.Tree_Verzeichnisse.Height)
            Me.Tree_Dateien.Size = New Drawing.Size(Me.Tree_Dateien.Width - 40, Me.Tree_Dateien.Height)
            Me.Tree_Dateien.Location = New Drawing.Point(Me.Tree_Dateien.Location.X - 40, Me.Tree_Dateien.Location.Y)
        End If

        Funktionen.Skalieren(Me, 0, 0)

        _StartPfad = StartPfad
        _DateiFilter = DateiFilter
        ' An empty filter falls back to one entry matching all files.
        If _DateiFilter = "" Then
            _DateiFilter = "alle Dateien (*.*)|*.*"
        End If
        _DateiFilter_gesplittet = _DateiFilter.Split("|"c)
        Me.Tree_Verzeichnisse.Enabled = Verzeichnis_wählbar

        'Dateifilter dynamisch in Combobox füllen und
        'ersten Eintrag selektieren + Dropdown sperren
        With cmbFilter
            ' Only the names (even indexes) go into the combobox, so its SelectedIndex n
            ' corresponds to pattern index 2n+1. Selecting index 0 assumes at least one entry,
            ' which the default filter guarantees.
            .Items.Clear()
            Dim isFilterName As Boolean = True 'Erster gesplitteter Eintrag = Filtername, 2. Eintrag = Extensions, 3.Eintrag = Filtername2 usw. 
            For x As Integer = 0 To _DateiFilter_gesplittet.Length - 1
                If isFilterName Then .Items.Add(_DateiFilter_gesplittet(x))
                isFilterName = Not isFilterName
            Next
            .SelectedIndex = 0
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
    End Sub
#End Region

#Region " Eigenschaften Trees, Listen/Combo-Boxen "
    ''' <summary>
    ''' Lists the files of the selected directory with the pattern that matches the current combobox
    ''' entry.
    ''' </summary>
    Private Sub Tree_Verzeichnisse_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_Verzeichnisse.AfterSelect
        Liste_Dateien(CStr(e.Node.Tag), Dateifilter_anhand_Combobox())
    End Sub

    ''' <summary>
    ''' Collects the odd entries, so the combobox index selects the pattern directly. Example: "Text
    ''' (*.txt)|*.txt|Alle (*.*)|*.*" with index 1 gives "*.*". A missing pattern, for instance from
    ''' an odd entry count, also yields "*.*".
    ''' </summary>
    Private Function Dateifilter_anhand_Combobox() As String
        Try
            Dim a As New List(Of String)
            Dim isFilterName As Boolean = False 'Erster gesplitteter Eintrag = Filtername, 2. Eintrag = Extensions, 3.Eintrag = Filtername2 usw. 
            For x As Integer = 0 To _DateiFilter_gesplittet.Length - 1
                If isFilterName Then a.Add(_DateiFilter_gesplittet(x))
                isFilterName = Not isFilterName
            Next
            Return a.Item(cmbFilter.SelectedIndex)
        Catch ex As Exception
            Return "*.*"
        End Try
    End Function

    Private Sub Tree_Dateien_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_Dateien.AfterSelect
        Me.txtDateiname.Text = Me.Tree_Dateien.SelectedNode.Text
    End Sub

    ''' <summary>
    ''' Re-lists the files only if a directory is already selected.
    ''' </summary>
    Private Sub cmbFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFilter.SelectedIndexChanged
        If Not Tree_Verzeichnisse.SelectedNode Is Nothing Then Liste_Dateien(CStr(Tree_Verzeichnisse.SelectedNode.Tag), Dateifilter_anhand_Combobox())
    End Sub

    ''' <summary>
    ''' Enter and F10 check this enabled state, so they cannot confirm an empty or blank name.
    ''' </summary>
    Private Sub txtDateiname_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateiname.TextChanged
        Me.cmdOK.Enabled = Me.txtDateiname.Text.Trim <> ""
    End Sub

    Private Sub Tree_Dateien_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_Dateien.KeyPress, txtDateiname.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) AndAlso Me.cmdOK.Enabled Then
            cmdOK_Click(Me.cmdOK, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Enter on the root of the restricted tree rebuilds the full device tree.
    ''' </summary>
    Private Sub Tree_Verzeichnisse_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_Verzeichnisse.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) AndAlso _Verzeichnisliste_eingeschränkt AndAlso Not Me.Tree_Verzeichnisse.SelectedNode Is Nothing AndAlso Me.Tree_Verzeichnisse.SelectedNode.Parent Is Nothing Then
            AlleVerzeichnisseListen()
        End If
    End Sub

    ''' <summary>
    ''' The cast requires the control's parent to be a Form. Setting the start path to "\" fails the
    ''' restricted-view check in Liste_Verzeichnisse, so the full tree is listed.
    ''' </summary>
    Private Sub AlleVerzeichnisseListen()
        Using w As New ctrlBitteWarten
            Dim f As Form = CType(Me.Parent, Form)
            w.Starten(f, 0, "Bitte warten...", "lese Verzeichnisse", True, False)
            Me.Parent = f
            _StartPfad = "\"
            Liste_Verzeichnisse()
            w.Stoppen()
        End Using
    End Sub

    ''' <summary>
    ''' Key codes are mapped through the keyboard layout first. A mapped key equal to TAB, other
    ''' than the real Tab key, is resent as Tab, with Shift turning it into back-tab. A key mapped
    ''' to F10 acts like OK.
    ''' </summary>
    Private Sub ctrlFileDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdOK.KeyDown, cmdAbbrechen.KeyDown, DetailView_MideVo1.KeyDown, Me.KeyDown, Tree_Dateien.KeyDown, Tree_Verzeichnisse.KeyDown, txtDateiname.KeyDown, cmbFilter.KeyDown
        If e.KeyCode <> Windows.Forms.Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If Me.cmdOK.Enabled Then cmdOK_Click(Me.cmdOK, New System.EventArgs)
        End If
    End Sub
#End Region

End Class
