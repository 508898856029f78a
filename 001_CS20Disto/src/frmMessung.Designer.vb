<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMessung
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.lbOffset = New System.Windows.Forms.Label
        Me.lbNKS = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 24.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(394, 45)
        Me.Label1.Text = "Messung erfolgt..."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbOffset
        '
        Me.lbOffset.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.lbOffset.Location = New System.Drawing.Point(3, 81)
        Me.lbOffset.Name = "lbOffset"
        Me.lbOffset.Size = New System.Drawing.Size(394, 29)
        Me.lbOffset.Text = "Referenz: @offset@"
        Me.lbOffset.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lbNKS
        '
        Me.lbNKS.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular)
        Me.lbNKS.Location = New System.Drawing.Point(3, 110)
        Me.lbNKS.Name = "lbNKS"
        Me.lbNKS.Size = New System.Drawing.Size(394, 30)
        Me.lbNKS.Text = "Genauigkeit: @nk@"
        Me.lbNKS.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(50, 48)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(300, 28)
        '
        'Timer1
        '
        Me.Timer1.Interval = 150
        '
        'frmMessung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(400, 140)
        Me.ControlBox = False
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lbNKS)
        Me.Controls.Add(Me.lbOffset)
        Me.Controls.Add(Me.Label1)
        Me.Enabled = False
        Me.MinimizeBox = False
        Me.Name = "frmMessung"
        Me.Text = "CS20 Disto"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbOffset As System.Windows.Forms.Label
    Friend WithEvents lbNKS As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
