''' <summary>
''' Shows the change list of the installed version. The page at the given address is fetched with the
''' program's web client when the window loads; if that fails, the window says so.
''' </summary>
Public Class frmÄnderungsliste
    Inherits System.Windows.Forms.Form

    Private ReadOnly _Url As String
    Private ReadOnly txtÄnderungen As New TextBox

    Public Sub New(ByVal Url As String)
        _Url = Url
        Me.Text = "Änderungsliste"
        Me.Size = New Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterParent
        txtÄnderungen.Multiline = True
        txtÄnderungen.ReadOnly = True
        txtÄnderungen.ScrollBars = ScrollBars.Both
        txtÄnderungen.Dock = DockStyle.Fill
        Me.Controls.Add(txtÄnderungen)
    End Sub

    Private Sub frmÄnderungsliste_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Using client As Net.WebClient = Funktionen.BuildWebClient()
                client.Encoding = System.Text.Encoding.UTF8
                txtÄnderungen.Text = client.DownloadString(_Url)
            End Using
        Catch ex As Exception
            txtÄnderungen.Text = "Die Änderungsliste konnte nicht geladen werden (" & _Url & "):" & vbCrLf & ex.Message
        End Try
    End Sub

End Class
