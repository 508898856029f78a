<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.rbNK3 = New System.Windows.Forms.RadioButton
        Me.rbNK2 = New System.Windows.Forms.RadioButton
        Me.rbNK1 = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rbVorne = New System.Windows.Forms.RadioButton
        Me.rbMitte = New System.Windows.Forms.RadioButton
        Me.rbHinten = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdAbbrechen = New System.Windows.Forms.Button
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel2.Controls.Add(Me.rbNK3)
        Me.Panel2.Controls.Add(Me.rbNK2)
        Me.Panel2.Controls.Add(Me.rbNK1)
        Me.Panel2.Location = New System.Drawing.Point(206, 40)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(191, 139)
        '
        'rbNK3
        '
        Me.rbNK3.Checked = True
        Me.rbNK3.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbNK3.Location = New System.Drawing.Point(3, 91)
        Me.rbNK3.Name = "rbNK3"
        Me.rbNK3.Size = New System.Drawing.Size(185, 38)
        Me.rbNK3.TabIndex = 18
        Me.rbNK3.Text = "3 Nachkommastellen"
        '
        'rbNK2
        '
        Me.rbNK2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbNK2.Location = New System.Drawing.Point(3, 47)
        Me.rbNK2.Name = "rbNK2"
        Me.rbNK2.Size = New System.Drawing.Size(185, 38)
        Me.rbNK2.TabIndex = 17
        Me.rbNK2.TabStop = False
        Me.rbNK2.Text = "2 Nachkommastellen"
        '
        'rbNK1
        '
        Me.rbNK1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbNK1.Location = New System.Drawing.Point(3, 3)
        Me.rbNK1.Name = "rbNK1"
        Me.rbNK1.Size = New System.Drawing.Size(185, 38)
        Me.rbNK1.TabIndex = 16
        Me.rbNK1.TabStop = False
        Me.rbNK1.Text = "1 Nachkommastelle"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel1.Controls.Add(Me.rbVorne)
        Me.Panel1.Controls.Add(Me.rbMitte)
        Me.Panel1.Controls.Add(Me.rbHinten)
        Me.Panel1.Location = New System.Drawing.Point(3, 40)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(197, 139)
        '
        'rbVorne
        '
        Me.rbVorne.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbVorne.Location = New System.Drawing.Point(3, 3)
        Me.rbVorne.Name = "rbVorne"
        Me.rbVorne.Size = New System.Drawing.Size(191, 38)
        Me.rbVorne.TabIndex = 13
        Me.rbVorne.TabStop = False
        Me.rbVorne.Text = "vorne (@offset@)"
        '
        'rbMitte
        '
        Me.rbMitte.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbMitte.Location = New System.Drawing.Point(3, 47)
        Me.rbMitte.Name = "rbMitte"
        Me.rbMitte.Size = New System.Drawing.Size(191, 38)
        Me.rbMitte.TabIndex = 14
        Me.rbMitte.TabStop = False
        Me.rbMitte.Text = "Mitte (@offset@)"
        '
        'rbHinten
        '
        Me.rbHinten.Checked = True
        Me.rbHinten.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.rbHinten.Location = New System.Drawing.Point(3, 91)
        Me.rbHinten.Name = "rbHinten"
        Me.rbHinten.Size = New System.Drawing.Size(191, 38)
        Me.rbHinten.TabIndex = 15
        Me.rbHinten.Text = "hinten (@offset@)"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(3, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(136, 33)
        Me.Label2.Text = "Offset:"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(206, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 33)
        Me.Label1.Text = "Genauigkeit:"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.LightGray
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.cmdOK.Location = New System.Drawing.Point(119, 185)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(136, 42)
        Me.cmdOK.TabIndex = 18
        Me.cmdOK.Text = "OK"
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.LightGray
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(261, 185)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Size = New System.Drawing.Size(136, 42)
        Me.cmdAbbrechen.TabIndex = 17
        Me.cmdAbbrechen.Text = "Abbrechen"
        '
        'frmMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.Gainsboro
        Me.ClientSize = New System.Drawing.Size(400, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "CS20 Disto - Einstellungen"
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents rbNK3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbNK2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbNK1 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbVorne As System.Windows.Forms.RadioButton
    Friend WithEvents rbMitte As System.Windows.Forms.RadioButton
    Friend WithEvents rbHinten As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAbbrechen As System.Windows.Forms.Button
End Class
