''' <summary>
''' Notice dialog: Close only dismisses it, while Download opens a web page whose address depends on
''' whether the operating system is 64-bit, then ends the whole application at once.
''' </summary>
Public Class frmRAPIMeldung
    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        Me.Close()
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        System.Diagnostics.Process.Start("https://www.microsoft.com/de-DE/download/details.aspx?id=" & If(Environment.Is64BitOperatingSystem, "3182", "14"))
        System.Diagnostics.Process.GetCurrentProcess().Kill()
    End Sub
End Class
