''' <summary>
''' Shows a window while a measurement runs. The constructor fills placeholders in two labels from
''' the Einstellungen settings and starts a timer that animates a progress bar until the form
''' closes.
''' </summary>
Public Class frmMessung

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Dim sRef As String
        If Einstellungen.Referenz = Einstellungen.eReferenz.Vorne Then
            sRef = "vorne"
        ElseIf Einstellungen.Referenz = Einstellungen.eReferenz.Mitte Then
            sRef = "Mitte"
        Else
            sRef = "hinten"
        End If
        lbOffset.Text = lbOffset.Text.Replace("@offset@", sRef)

        ' With Nachkommastellen = 1 this gives "1 Nachkommastelle", and with 3 it gives "3
        ' Nachkommastellen".
        lbNKS.Text = lbNKS.Text.Replace("@nk@", Einstellungen.Nachkommastellen & If(Einstellungen.Nachkommastellen = 1, " Nachkommastelle", " Nachkommastellen"))

        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        Try
            ' The timer pauses during the update. If setting Value throws, the exception is
            ' swallowed and the timer stays off.
            Timer1.Enabled = False
            Dim i As Integer = Me.ProgressBar1.Value + 10
            ' The bar moves in steps of 10 and wraps: at 100 the next step (110) resets it to 0.
            If i > 100 Then i = 0
            Me.ProgressBar1.Value = i
            Timer1.Enabled = True
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub frmMessung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Stopping the timer before the form closes means no further Tick runs against the closing
        ' form.
        Timer1.Enabled = False
        Application.DoEvents()
    End Sub

End Class
