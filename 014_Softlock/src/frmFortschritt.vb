''' <summary>
''' Shows a progress bar that callers reset with Init_Maximum and advance with PerformStep.
''' PerformStep stops at the maximum, pumps pending window messages so the form repaints, and pauses
''' briefly.
''' </summary>
Public Class frmFortschritt

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Sub Init_Maximum(ByVal Maximum As Integer)
        Me.ProgressBar1.Maximum = Maximum
        Me.ProgressBar1.Value = 0
    End Sub

    Public Sub PerformStep()
        If Me.ProgressBar1.Maximum > Me.ProgressBar1.Value + 1 Then
            Me.ProgressBar1.Value += 1
        Else
            Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
        End If
        Application.DoEvents()
        System.Threading.Thread.Sleep(10)
    End Sub

End Class
