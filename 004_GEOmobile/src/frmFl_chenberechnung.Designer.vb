<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFlächenberechnung
    Inherits MideVo_Controls.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DetailView1 = New GEO_mobile.DetailView_MideVo
        Me.HeaderTitel = New Resco.Controls.DetailView.Item
        Me.txtPNR = New GEO_mobile.ItemTextBox_MideVo
        Me.cmdGrafik = New GEO_mobile.ItemLink_MideVo
        Me.lbEckpunkte = New Resco.Controls.DetailView.Item
        Me.cmdEntfernen = New GEO_mobile.ItemLink_MideVo
        Me.lbFläche = New Resco.Controls.DetailView.Item
        Me.cmdOK = New GEO_mobile.ItemLink_MideVo
        Me.SuspendLayout()
        '
        'DetailView1
        '
        Me.DetailView1.BackColor = System.Drawing.SystemColors.Window
        Me.DetailView1.DisabledForeColor = System.Drawing.Color.Black
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.Items.Add(Me.HeaderTitel)
        Me.DetailView1.Items.Add(Me.txtPNR)
        Me.DetailView1.Items.Add(Me.cmdGrafik)
        Me.DetailView1.Items.Add(Me.lbEckpunkte)
        Me.DetailView1.Items.Add(Me.cmdEntfernen)
        Me.DetailView1.Items.Add(Me.lbFläche)
        Me.DetailView1.Items.Add(Me.cmdOK)
        Me.DetailView1.LabelWidth = 70
        Me.DetailView1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView1.Name = "DetailView1"
        Me.DetailView1.Size = New System.Drawing.Size(320, 240)
        Me.DetailView1.TabIndex = 0
        '
        'HeaderTitel
        '
        Me.HeaderTitel.Enabled = False
        Me.HeaderTitel.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderTitel.Label = "Flächenberechnung"
        Me.HeaderTitel.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeaderTitel.LabelBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.HeaderTitel.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitel.LabelWidth = 320
        Me.HeaderTitel.Style = Resco.Controls.DetailView.RescoItemStyle.Outlook
        Me.HeaderTitel.Name = "HeaderTitel"
        '
        'txtPNR
        '
        Me.txtPNR.Beschreibung_OnScreen_Tastatur = "PNR Eckpunkt:"
        Me.txtPNR.Disto_unterstützt = False
        Me.txtPNR.Height = 19
        Me.txtPNR.Label = "Eckpunkt:"
        Me.txtPNR.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtPNR.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtPNR.ist_PNR_Feld = True
        Me.txtPNR.Name = "txtPNR"
        '
        'cmdGrafik
        '
        Me.cmdGrafik.ButtonLike = True
        Me.cmdGrafik.Height = 20
        Me.cmdGrafik.Label = "-"
        Me.cmdGrafik.LabelWidth = 0
        Me.cmdGrafik.Rechtsklick_möglich = False
        Me.cmdGrafik.Text = "Eckpunkte aus Grafik wählen"
        Me.cmdGrafik.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.cmdGrafik.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdGrafik.Name = "cmdGrafik"
        '
        'lbEckpunkte
        '
        Me.lbEckpunkte.Enabled = False
        Me.lbEckpunkte.Height = 20
        Me.lbEckpunkte.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.lbEckpunkte.Label = "Eckpunkte:"
        Me.lbEckpunkte.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbEckpunkte.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbEckpunkte.Name = "lbEckpunkte"
        '
        'cmdEntfernen
        '
        Me.cmdEntfernen.ButtonLike = True
        Me.cmdEntfernen.Height = 20
        Me.cmdEntfernen.Label = "-"
        Me.cmdEntfernen.LabelWidth = 0
        Me.cmdEntfernen.Rechtsklick_möglich = False
        Me.cmdEntfernen.Text = "letzten Eckpunkt entfernen"
        Me.cmdEntfernen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.cmdEntfernen.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdEntfernen.Name = "cmdEntfernen"
        '
        'lbFläche
        '
        Me.lbFläche.Enabled = False
        Me.lbFläche.Height = 20
        Me.lbFläche.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.lbFläche.Label = "Fläche:"
        Me.lbFläche.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbFläche.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbFläche.Name = "lbFläche"
        '
        'cmdOK
        '
        Me.cmdOK.ButtonLike = True
        Me.cmdOK.Height = 20
        Me.cmdOK.Label = "-"
        Me.cmdOK.LabelWidth = 0
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Text = "OK"
        Me.cmdOK.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.cmdOK.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.Name = "cmdOK"
        '
        'frmFlächenberechnung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.ControlBox = False
        Me.Controls.Add(Me.DetailView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFlächenberechnung"
        Me.Text = "Flächenberechnung"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents txtPNR As GEO_mobile.ItemTextBox_MideVo
    Friend WithEvents cmdGrafik As GEO_mobile.ItemLink_MideVo
    Friend WithEvents lbEckpunkte As Resco.Controls.DetailView.Item
    Friend WithEvents cmdEntfernen As GEO_mobile.ItemLink_MideVo
    Friend WithEvents lbFläche As Resco.Controls.DetailView.Item
    Friend WithEvents cmdOK As GEO_mobile.ItemLink_MideVo
End Class
