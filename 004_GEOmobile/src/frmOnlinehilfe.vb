' Builds a two-level tree from the help RTF files in HilfetextePfad and opens the chosen file with
' RTF_anzeigen. The constructor adapts the layout to portrait screens and appends a
' device-specific key hint to Item2. Load then scales the form, sets up the hardware keys and
' fills the tree. Group nodes carry no Tag, while file nodes hold their file name in Tag, and the
' Enter, show-button and AfterSelect handlers tell the two kinds apart by that. KeyPreview, set in
' Load, lets the form-level key handlers see keys before the focused control does.
Imports System.IO
Imports NorbeTia.Platforminfo

Public Class frmOnlinehilfe

    Public Sub New()
        InitializeComponent()

        Dim _letzte_Spur As String

        ' In portrait mode the tree grows 80 taller and the buttons move down by the same 80, so
        ' they stay below it; the show button is widened for its longer caption.
        If ist_Hochformat_Bildschirm() Then
            Me.TreeView1.Width = 240
            Me.TreeView1.Height += 80
            Me.cmdSchließen.Left -= 80
            Me.cmdSchließen.Top += 80
            Me.cmdAnzeigen.Top += 80
            Me.cmdAnzeigen.Width = 114
            Me.cmdAnzeigen.Text = "Hilfe anzeigen"
        End If

        _letzte_Spur = String.Empty

        Select Case Platforminfo.Gerätetyp
            Case Platforminfo.mögliche_Gerätetypen.komfortables_PDA
                _letzte_Spur = "<F1> bzw. <HOME>"

            Case Platforminfo.mögliche_Gerätetypen.kompaktes_Handheld, Platforminfo.mögliche_Gerätetypen.Thales_MobileMapper
                _letzte_Spur = "<F1>"

            Case Platforminfo.mögliche_Gerätetypen.SelvatroGMS2
                _letzte_Spur = "<SHIFT + STERN>"

            Case Platforminfo.mögliche_Gerätetypen.Trimble_Yuma
                _letzte_Spur = "<SHIFT + TRIMBLE>"

            Case Platforminfo.mögliche_Gerätetypen.Nautiz_X5
                _letzte_Spur = "<F2>"

            Case Platforminfo.mögliche_Gerätetypen.Netbook
                _letzte_Spur = "<LUPE> bzw. <INFO>"

            ' Unknown device types fall back on the screen orientation.
            Case Else
                If ist_Hochformat_Bildschirm() Then
                    _letzte_Spur = "<F1>"
                Else
                    _letzte_Spur = "<F1> bzw. <HOME>"
                End If
        End Select

        ' Appends to the text from the designer, so that text stays as the prefix.
        Me.Item2.Text += _letzte_Spur
    End Sub

    Private Sub frmOnlinehilfe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True

        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        Me.Item1.Label = "NorbeTia Hilfe"
        Call Dateien_auflisten()

        Call Cursor_Default()
    End Sub

    Private Sub Dateien_auflisten()
        Dim _Liste As List(Of TreeNode), _Dateiliste() As String
        Dim node_Datei, node_Gruppe As TreeNode
        Dim _CurrentFile, _Dateiname, _Gruppe As String

        _Liste = New List(Of TreeNode)

        _Dateiliste = Directory.GetFiles(HilfetextePfad, "*.rtf")

        ' Reverses the order GetFiles returned, which decides the order in which groups and
        ' entries are added.
        Array.Reverse(_Dateiliste)

        For Each _file As String In _Dateiliste
            _CurrentFile = _file
            _Dateiname = IO.Path.GetFileName(_CurrentFile)

            _CurrentFile = Path.GetFileNameWithoutExtension(_CurrentFile)
            _Gruppe = String.Empty
            ' The part before the last underscore becomes the group and the rest the entry. For
            ' example, "Vermessung_GPS_Start.rtf" gives group "Vermessung GPS" and entry "Start".
            ' A name without an underscore becomes its own group holding a single entry of the
            ' same name.
            If _CurrentFile.Contains("_") Then
                _Gruppe = _CurrentFile.Substring(0, _CurrentFile.LastIndexOf("_")).Replace("_", " ")
                ' Replace swaps characters one for one, so the group's length still equals the
                ' length of the raw prefix and the cut lands just after the last underscore.
                _CurrentFile = _CurrentFile.Substring(_Gruppe.Length + 1)
            Else
                _Gruppe = _CurrentFile
            End If

            node_Gruppe = Nothing
            ' A linear search by text merges files that share a group name; groups keep the order
            ' in which they were first seen.
            For Each _item2 As TreeNode In _Liste
                If _item2.Text = _Gruppe Then
                    node_Gruppe = _item2
                    Exit For
                End If
            Next

            If node_Gruppe Is Nothing Then
                node_Gruppe = New TreeNode(_Gruppe)
                _Liste.Add(node_Gruppe)
            End If

            node_Datei = New TreeNode(_CurrentFile)
            ' The file name with its extension; a non-empty Tag marks the node as a file entry.
            node_Datei.Tag = _Dateiname
            node_Gruppe.Nodes.Add(node_Datei)
        Next

        Me.TreeView1.BeginUpdate()
        For Each _item As TreeNode In _Liste
            Me.TreeView1.Nodes.Add(_item)
        Next
        Me.TreeView1.EndUpdate()

        Me.TreeView1.Focus()
        If Me.TreeView1.Nodes.Count > 0 Then
            ' Selecting the first group raises AfterSelect, which disables the show button until a
            ' file entry is chosen.
            Me.TreeView1.SelectedNode = Me.TreeView1.Nodes.Item(0)
        End If
    End Sub

    Private Sub frmOnlinehilfe_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Device keys that Bereinige_Keycode maps to TAB are resent as a real Tab, with Shift kept
        ' for moving backwards; a genuine Tab passes through untouched.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Call Zeige_TelemetrieTachymeter_Menü(Me, False, False)
            Exit Sub
        End If

        If Tastaturbelegung.Bereinige_Keycode(CInt(e.KeyCode)) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 closes the form only if the close button is currently usable.
            If Me.cmdSchließen.Visible AndAlso Me.cmdSchließen.Enabled Then
                cmdSchließen_Click(Me.cmdSchließen, New System.EventArgs)
            End If
            Exit Sub
        End If

        If e.KeyCode = Keys.End Then
            e.Handled = True
            Me.cmdSchließen.Focus()
            Exit Sub
        End If
    End Sub

    Private Sub frmOnlinehilfe_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        If e.KeyChar = ChrW(Keys.Escape) Then
            cmdSchließen_Click(Me.cmdSchließen, New System.EventArgs)
        End If

        If e.KeyChar = ChrW(Keys.Enter) Then
            If Me.TreeView1.Focused AndAlso Me.TreeView1.SelectedNode IsNot Nothing Then
                ' Enter on a group toggles its expansion; on a file entry it opens the help text.
                If Me.TreeView1.SelectedNode.Tag Is Nothing Then
                    If Me.TreeView1.SelectedNode.IsExpanded Then
                        Me.TreeView1.SelectedNode.Collapse()
                    Else
                        Me.TreeView1.SelectedNode.Expand()
                    End If
                Else
                    cmdAnzeigen_Click(Me.cmdAnzeigen, New System.EventArgs)
                End If
            End If
        End If

    End Sub

    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        Me.Close()
    End Sub

    Private Sub cmdAnzeigen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnzeigen.Click

        If Me.TreeView1.SelectedNode IsNot Nothing AndAlso Me.TreeView1.SelectedNode.Tag IsNot Nothing Then
            RTF_anzeigen(CStr(Me.TreeView1.SelectedNode.Tag), Me, Nothing)
        Else
            ' Signals that no file entry is selected.
            Beep()
        End If
    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' Only child nodes, which are the file entries, enable the show button.
        Me.cmdAnzeigen.Enabled = (Me.TreeView1.SelectedNode IsNot Nothing AndAlso Me.TreeView1.SelectedNode.Parent IsNot Nothing)
    End Sub
End Class
