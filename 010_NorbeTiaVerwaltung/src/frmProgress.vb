''' <summary>
''' Progress dialog driven by the caller: set it up with Init_Marquee for open-ended work or Init
''' with a maximum, then call PerformStep once per finished item. The constructor enlarges the form
''' on non-96-DPI displays and recenters it.
''' </summary>
Public Class frmProgress
    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Dim Skalierungsfaktor As Double
        Using g As Drawing.Graphics = Drawing.Graphics.FromHwnd(Me.Handle)
            ' At 144 DPI this gives 0.667, so the form is scaled by 1.5.
            Skalierungsfaktor = 96.0F / g.DpiX
        End Using
        If Skalierungsfaktor <> 1.0 Then
            Form_Skalieren(Me, 1.0 / Skalierungsfaktor)
            Me.Location = New System.Drawing.Point((My.Computer.Screen.WorkingArea.Width / 2) - (Me.Width / 2), (My.Computer.Screen.WorkingArea.Height / 2) - (Me.Height / 2))
        End If
    End Sub

    Public Sub Init_Marquee(ByVal Infotext As String)
        lbInfo.Text = Infotext
        ProgressBar1.Style = ProgressBarStyle.Marquee
    End Sub

    Public Sub Init(ByVal Infotext As String, ByVal Maximum As Integer)
        Init(Infotext)
        ProgressBar1.Style = ProgressBarStyle.Blocks
        ProgressBar1.Maximum = Maximum
        ProgressBar1.Value = 0
    End Sub

    Public Sub Init(ByVal Infotext As String)
        lbInfo.Text = Infotext
    End Sub

    Public Sub PerformStep()
        ' Clamps at Maximum, so extra steps never push Value out of range.
        If ProgressBar1.Value + 1 <= ProgressBar1.Maximum Then
            ProgressBar1.Value += 1
        Else
            ProgressBar1.Value = ProgressBar1.Maximum
        End If
        ' Lets the form repaint while the caller's loop holds the UI thread.
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
