''' <summary>
''' Splash form showing the running assembly's version and startup progress; callers report each
''' step through PerformStep, which sets the status text and bar, repaints and may pump messages.
''' </summary>
Public Class frmSplashscreen

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        lbVersion.Text = "Version " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

        ' Portrait screens get a taller layout; the progress bar shifts down 20 to follow Item1's
        ' added height.
        If ist_Hochformat_Bildschirm() Then
            Me.ItemPicture_MideVo1.XY_Position_auf_Detailview = New Rectangle(0, 40, 240, 72)
            Me.Item1.Height += 20
            With Me.ProgressBar1
                .Size = New Drawing.Size(220, 36)
                .Location = New Point(10, .Location.Y + 20)
            End With
            Item2.Height += 60
            lbVersion.TextAlign = HorizontalAlignment.Center
        End If
    End Sub

    Public Sub PerformStep(ByVal Text As String, ByVal value As Integer, Optional ByVal DoEvents As Boolean = True)
        lbInfo.Text = Text
        ' Values above Maximum are skipped, so the bar keeps its previous position.
        If value <= Me.ProgressBar1.Maximum Then _
        Me.ProgressBar1.Value = value
        Me.Update()
        If DoEvents Then Application.DoEvents()
    End Sub

    Private Sub frmSplashscreen_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Skalieren(Me, 0, 0)
    End Sub
End Class
