''' <summary>
''' Lets the user pick a folder on the device: the folder tree is read from the device level by level
''' as it is opened. Pfad is the chosen device path ("\Program Files\GEO mobile").
''' </summary>
Public Class frmPELVOMEX_VerzeichnisBrowser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One device wrapper serves the whole dialog; each folder read connects and disconnects it
    ''' again.
    ''' </summary>
    Private ReadOnly Device As New RAPI_Wrapper
    Private ReadOnly tvVerzeichnisse As New TreeView
    Private ReadOnly cmdOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right, .Width = 100}
    Private ReadOnly cmdAbbrechen As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right, .Width = 100}

    Public Sub New()
        Me.Size = New Size(420, 480)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.FormBorderStyle = FormBorderStyle.SizableToolWindow
        tvVerzeichnisse.Dock = DockStyle.Fill
        Dim pnlKnöpfe As New Panel With {.Dock = DockStyle.Bottom, .Height = 32}
        pnlKnöpfe.Controls.Add(cmdOK)
        pnlKnöpfe.Controls.Add(cmdAbbrechen)
        Me.Controls.Add(tvVerzeichnisse)
        Me.Controls.Add(pnlKnöpfe)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdAbbrechen
        ' Each folder's subfolders are read just before it opens, so the tree grows one level at a
        ' time as the user expands it.
        AddHandler tvVerzeichnisse.BeforeExpand, Sub(s, e) Unterverzeichnisse_lesen(e.Node)
    End Sub

    Public Sub Init_Titel(ByVal Titel As String)
        Me.Text = Titel
    End Sub

    ''' <summary>The chosen device folder; empty when none is chosen.</summary>
    Public ReadOnly Property Pfad As String
        Get
            If tvVerzeichnisse.SelectedNode Is Nothing Then Return String.Empty
            ' Each node's Tag holds its full device path, built from the parent's path and the
            ' folder name.
            Return CStr(tvVerzeichnisse.SelectedNode.Tag)
        End Get
    End Property

    Private Sub frmPELVOMEX_VerzeichnisBrowser_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The root's Tag "\" makes child paths come out as "\Program Files", and so on.
        Dim Wurzel As New TreeNode("Gerät") With {.Tag = "\"}
        tvVerzeichnisse.Nodes.Add(Wurzel)
        Unterverzeichnisse_lesen(Wurzel)
        Wurzel.Expand()
        tvVerzeichnisse.SelectedNode = Wurzel
    End Sub

    Private Sub Unterverzeichnisse_lesen(ByVal Knoten As TreeNode)
        ' Each new folder node gets one "..." child without a Tag, so it shows an expand sign;
        ' that placeholder is dropped here on the first read. A node that already has real
        ' children is not read again. A node that ended up with no children is read again on its
        ' next expansion.
        If Knoten.Nodes.Count = 1 AndAlso Knoten.Nodes(0).Tag Is Nothing Then Knoten.Nodes.Clear()
        If Knoten.Nodes.Count > 0 Then Exit Sub
        Try
            Device.Connect()
            ' For Tag "\Windows" the pattern is "\Windows\*", which lists that folder's direct
            ' entries.
            For Each Eintrag As RAPI_Wrapper.FileInformation In Device.EnumFiles(IO.Path.Combine(CStr(Knoten.Tag), "*"))
                ' Only entries with the directory attribute become nodes; files are skipped.
                If CType(Eintrag.FileAttributes, OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes).HasFlag(OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes.Directory) Then
                    Dim Kind As New TreeNode(Eintrag.FileName) With {.Tag = IO.Path.Combine(CStr(Knoten.Tag), Eintrag.FileName)}
                    Kind.Nodes.Add(New TreeNode("..."))
                    Knoten.Nodes.Add(Kind)
                End If
            Next
            Device.Disconnect()
        Catch ex As Exception
            GsMessageBox.Show("Fehler beim Lesen der Verzeichnisse des Geräts!" & vbNewLine & vbNewLine & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
