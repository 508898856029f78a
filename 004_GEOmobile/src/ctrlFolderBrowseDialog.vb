''' <summary>
''' Shows the device's folders as a tree and lets the user pick one. Liste_Verzeichnisse must be
''' called after construction: it fills the tree through the recursive Liste_Verzeichnisse2 and
''' lese_Verzeichnisse, then walks the tree along the start path to preselect a node. Each node's
''' Tag holds its full path ending in "\". Both buttons set the ist_Abgebrochen flag, and OK first
''' copies the selected node's Tag into Gewähltes_Verzeichnis. Enter and F10 act as OK, and a key
''' that Tastaturbelegung maps to Tab is resent as a real Tab.
''' </summary>
Public Class ctrlFolderBrowseDialog

    ''' <summary>
    ''' Folder to preselect. It is rewritten to the device's form while Liste_Verzeichnisse runs,
    ''' and an empty value skips the preselection.
    ''' </summary>
    Private _StartPfad As String = ""
    Private _Gewähltes_Verzeichnis As String = ""
    Private _ist_abgebrochen As Boolean

    Public ReadOnly Property Gewähltes_Verzeichnis() As String
        Get
            Return _Gewähltes_Verzeichnis
        End Get
    End Property

    Public Property ist_Abgebrochen() As Boolean
        Get
            Return _ist_abgebrochen
        End Get
        Set(ByVal value As Boolean)
            _ist_abgebrochen = value
        End Set
    End Property

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        _ist_abgebrochen = True
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' The Tag is the full path with a trailing "\", e.g. "\Daten\Fotos\", or just "\" for the
        ' root node.
        _Gewähltes_Verzeichnis = CType(Tree_Verzeichnisse.SelectedNode.Tag, String)
        _ist_abgebrochen = True
    End Sub


    ''' <summary>
    ''' Returns full paths without a trailing separator, so Parentpfad must already end in "\".
    ''' </summary>
    Private Function lese_Verzeichnisse(ByVal Parentpfad As String) As String()
        ' Links to folders are left out: on Linux they lead back up the tree (/proc/self/root) and
        ' the walk would not end. Each name is joined to the parent as given ("\" and "etc" give
        ' "\etc", as the device gives "\Daten\Fotos" under "\Daten\"; Mono would give "\/etc").
        Return Array.FindAll(Array.ConvertAll(System.IO.Directory.GetDirectories(Parentpfad), Function(v) Parentpfad & System.IO.Path.GetFileName(v)), Function(v) (System.IO.File.GetAttributes(v) And System.IO.FileAttributes.ReparsePoint) = 0)
    End Function

    Public Sub Liste_Verzeichnisse()
        Cursor_Waitcursor()
        Me.Enabled = False
        Me.Tree_Verzeichnisse.BeginUpdate()
        Try
            Liste_Verzeichnisse2()

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Ermitteln der Verzeichnisse!")
        End Try
        Me.Tree_Verzeichnisse.EndUpdate()


        ' Errors while preselecting are swallowed, so the tree stays usable with whatever node was
        ' reached.
        Try
            If _StartPfad <> "" AndAlso Tree_Verzeichnisse.Nodes.Count > 0 Then

                ' A Linux path ("/work/Export/") is split like the device's.
                _StartPfad = _StartPfad.Replace("/", "\")
                If _StartPfad.StartsWith("\") Then
                    _StartPfad = _StartPfad.Substring(1)
                End If

                Dim Pfadteile() As String = _StartPfad.Split(New Char() {"\"c})
                ' Only the children of the single root node are searched, and names are compared
                ' case-insensitively.
                For i As Integer = 0 To Tree_Verzeichnisse.Nodes(0).Nodes.Count - 1
                    If Tree_Verzeichnisse.Nodes(0).Nodes(i).Text.ToLower = Pfadteile(0).ToLower Then
                        Dim Knoten As TreeNode = Tree_Verzeichnisse.Nodes(0).Nodes(i)
                        Dim abwärts As Integer = 1
' Each pass expands and selects the current node, then jumps back here with the child that matches
' the next part. The walk ends when the parts run out or no child matches, leaving the deepest
' match selected.
weiter:
                        Knoten.Expand()
                        Tree_Verzeichnisse.SelectedNode = Knoten
                        If abwärts >= Pfadteile.Length Then Exit For

                        For unter As Integer = 0 To Knoten.Nodes.Count - 1
                            If Knoten.Nodes(unter).Text.ToLower = Pfadteile(abwärts).ToLower Then
                                Knoten = Knoten.Nodes(unter)
                                abwärts += 1
                                GoTo weiter
                            End If
                        Next

                        Exit For
                    End If
                Next

            End If
        Catch ex As Exception

        End Try

        Me.Enabled = True
        Cursor_Default()
        Me.Tree_Verzeichnisse.Focus()

    End Sub

    ''' <summary>
    ''' Loads the whole subtree depth-first before any node is shown. If the root has no subfolders,
    ''' it exits before creating the root, and the tree stays empty.
    ''' </summary>
    Private Sub Liste_Verzeichnisse2(Optional ByVal Parentverzeichnis As String = "\", Optional ByVal Parentnode As System.Windows.Forms.TreeNode = Nothing)
        Try


            Dim Verzeichnisse() As String = lese_Verzeichnisse(Parentverzeichnis)
            If Verzeichnisse Is Nothing OrElse Verzeichnisse.Length = 0 Then Exit Sub
            Array.Sort(Verzeichnisse)
            Dim NewTreenodes(Verzeichnisse.Length - 1) As System.Windows.Forms.TreeNode
            For i As Integer = 0 To Verzeichnisse.Length - 1
                ' The node text is the path minus the parent prefix: "\Daten\" and "\Daten\Fotos"
                ' give "Fotos".
                Dim TreeVerzeichnis As New System.Windows.Forms.TreeNode(Verzeichnisse(i).Substring(Parentverzeichnis.Length))
                TreeVerzeichnis.Tag = Verzeichnisse(i) & "\"

                ' Each folder is read in its own call. An error there is caught in that call, so
                ' only that folder's children are lost and its siblings still load.
                Liste_Verzeichnisse2(Verzeichnisse(i) & "\", TreeVerzeichnis)
                Try
                    Dim Verzeichnisinfo As New System.IO.DirectoryInfo(Verzeichnisse(i))
                    ' If the attributes cannot be read, the node keeps its default image.
                    Dim ist_temporär As Boolean = (Verzeichnisinfo.Attributes And System.IO.FileAttributes.Temporary) = System.IO.FileAttributes.Temporary

                    If ist_temporär Then
                        TreeVerzeichnis.ImageIndex = 4


                    End If

                Catch ex As Exception
                End Try

                NewTreenodes(i) = TreeVerzeichnis

            Next

            If Parentnode Is Nothing Then 'Root
                Dim Treewurzel As New System.Windows.Forms.TreeNode
                Treewurzel.Text = "\"
                Treewurzel.Tag = "\"
                Dim Gerätebezeichung As String = Softlock.Geräteinformationen.GetDevice_Name
                ' The root shows the device name in upper case, or "\" when the name is empty. Its
                ' Tag is always "\".
                If Gerätebezeichung <> "" Then Treewurzel.Text = Gerätebezeichung.ToUpper
                Treewurzel.Nodes.AddRange(NewTreenodes)
                Treewurzel.ImageIndex = 3
                Me.Tree_Verzeichnisse.Nodes.Add(Treewurzel)
                Tree_Verzeichnisse.Nodes(0).Expand()
            Else
                Parentnode.Nodes.AddRange(NewTreenodes)
            End If
        Catch ex As Exception
            Debugger.Break()
        End Try
    End Sub


    ''' <summary>
    ''' Only stores the start path. The tree is filled when Liste_Verzeichnisse is called.
    ''' </summary>
    Public Sub New(Optional ByVal StartPfad As String = "")

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Skalieren(Me, 0, 0)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _StartPfad = StartPfad
    End Sub

    Private Sub Tree_Verzeichnisse_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Tree_Verzeichnisse.AfterSelect
        If Tree_Verzeichnisse.SelectedNode Is Nothing Then cmdOK.Enabled = False
        If Tree_Verzeichnisse.SelectedNode IsNot Nothing Then cmdOK.Enabled = True
    End Sub
    Private Sub Tree_Verzeichnisse_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Tree_Verzeichnisse.KeyPress
        ' Enter has the same effect as OK, but only while OK is enabled.
        If e.KeyChar = Chr(13) AndAlso cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)
    End Sub

    Private Sub ctrlFolderBrowseDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, cmdAbbrechen.KeyDown, cmdOK.KeyDown, Tree_Verzeichnisse.KeyDown
        ' A real Tab key is left to the system, though it is still checked for F10.
        If e.KeyCode = Windows.Forms.Keys.Tab Then GoTo weiter_nach_Taste
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then GoTo weiter

        GoTo weiter_nach_Taste
weiter:
        e.Handled = True
        ' The key is swallowed and a Tab is sent instead. Shift adds "+", so focus moves backward.
        Funktionen.SendKeys(CStr(If(e.Shift, "+", "")) & "{TAB}")
        Exit Sub
weiter_nach_Taste:

        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)
        End If

    End Sub

End Class
