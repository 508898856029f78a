Namespace Notify

    ''' <summary>
    ''' A notice in the lower right corner of the screen that closes by itself after the given
    ''' number of seconds (or on a click). Link, when given, is shown below the text and opened on a
    ''' click.
    ''' </summary>
    Public Class Notify

        Public Shared Sub ZeigeHinweis(ByVal Titel As String, ByVal Text As String, ByVal Link As String, ByVal Fehler As Boolean, ByVal Sekunden As Integer, ByVal Bild As Image, ByVal Besitzer As Form)
            Dim f As New Form
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            f.ShowInTaskbar = False
            f.TopMost = True
            f.StartPosition = FormStartPosition.Manual
            f.Size = New Size(360, 120)
            f.Text = Titel
            f.BackColor = If(Fehler, Color.MistyRose, Color.WhiteSmoke)
            Dim lb As New Label With {.Text = Text & If(String.IsNullOrEmpty(Link), String.Empty, vbNewLine & Link), .Dock = DockStyle.Fill, .Padding = New Padding(8)}
            f.Controls.Add(lb)
            If Bild IsNot Nothing Then f.Controls.Add(New PictureBox With {.Image = Bild, .Dock = DockStyle.Left, .Width = 48, .SizeMode = PictureBoxSizeMode.CenterImage})
            Dim Bereich As Rectangle = Screen.PrimaryScreen.WorkingArea
            f.Location = New Point(Bereich.Right - f.Width - 8, Bereich.Bottom - f.Height - 8)
            Dim t As New Timer With {.Interval = Math.Max(1, Sekunden) * 1000}
            AddHandler t.Tick, Sub()
                                   t.Dispose()
                                   f.Close()
                               End Sub
            AddHandler lb.Click, Sub()
                                     If Not String.IsNullOrEmpty(Link) Then Process.Start(Link)
                                     f.Close()
                                 End Sub
            AddHandler f.FormClosed, Sub() f.Dispose()
            f.Show(Besitzer)
            t.Start()
        End Sub

    End Class

End Namespace
