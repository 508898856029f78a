<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDreiecksberechnung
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
        Me.txtSeite_a = New GEO_mobile.ItemNumeric_MideVo
        Me.txtSeite_b = New GEO_mobile.ItemNumeric_MideVo
        Me.txtSeite_c = New GEO_mobile.ItemNumeric_MideVo
        Me.txtWinkel_Gamma = New GEO_mobile.ItemNumeric_MideVo
        Me.lbWinkel = New Resco.Controls.DetailView.Item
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
        Me.DetailView1.Items.Add(Me.txtSeite_a)
        Me.DetailView1.Items.Add(Me.txtSeite_b)
        Me.DetailView1.Items.Add(Me.txtSeite_c)
        Me.DetailView1.Items.Add(Me.txtWinkel_Gamma)
        Me.DetailView1.Items.Add(Me.lbWinkel)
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
        Me.HeaderTitel.Label = "Dreiecksberechnung"
        Me.HeaderTitel.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeaderTitel.LabelBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.HeaderTitel.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitel.LabelWidth = 320
        Me.HeaderTitel.Style = Resco.Controls.DetailView.RescoItemStyle.Outlook
        Me.HeaderTitel.Name = "HeaderTitel"
        '
        'txtSeite_a
        '
        Me.txtSeite_a.DecimalPlaces = 4
        Me.txtSeite_a.Disto_unterstützt = True
        Me.txtSeite_a.Label = "Seite a:"
        Me.txtSeite_a.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSeite_a.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.txtSeite_a.NoneText = ""
        Me.txtSeite_a.ShowArrows = False
        Me.txtSeite_a.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtSeite_a.UpDownWidth = 0
        Me.txtSeite_a.Name = "txtSeite_a"
        '
        'txtSeite_b
        '
        Me.txtSeite_b.DecimalPlaces = 4
        Me.txtSeite_b.Disto_unterstützt = True
        Me.txtSeite_b.Label = "Seite b:"
        Me.txtSeite_b.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSeite_b.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.txtSeite_b.NoneText = ""
        Me.txtSeite_b.ShowArrows = False
        Me.txtSeite_b.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtSeite_b.UpDownWidth = 0
        Me.txtSeite_b.Name = "txtSeite_b"
        '
        'txtSeite_c
        '
        Me.txtSeite_c.DecimalPlaces = 4
        Me.txtSeite_c.Disto_unterstützt = True
        Me.txtSeite_c.Label = "Seite c:"
        Me.txtSeite_c.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtSeite_c.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.txtSeite_c.NoneText = ""
        Me.txtSeite_c.ShowArrows = False
        Me.txtSeite_c.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtSeite_c.UpDownWidth = 0
        Me.txtSeite_c.Name = "txtSeite_c"
        '
        'txtWinkel_Gamma
        '
        Me.txtWinkel_Gamma.DecimalPlaces = 4
        Me.txtWinkel_Gamma.Disto_unterstützt = True
        Me.txtWinkel_Gamma.Label = "γ [gon]:"
        Me.txtWinkel_Gamma.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.txtWinkel_Gamma.Maximum = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.txtWinkel_Gamma.NoneText = ""
        Me.txtWinkel_Gamma.ShowArrows = False
        Me.txtWinkel_Gamma.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.txtWinkel_Gamma.UpDownWidth = 0
        Me.txtWinkel_Gamma.Name = "txtWinkel_Gamma"
        '
        'lbWinkel
        '
        Me.lbWinkel.Enabled = False
        Me.lbWinkel.Height = 20
        Me.lbWinkel.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.lbWinkel.Label = "α / β / γ:"
        Me.lbWinkel.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.lbWinkel.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbWinkel.Name = "lbWinkel"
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
        Me.cmdOK.Text = "Berechnen"
        Me.cmdOK.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.cmdOK.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.Name = "cmdOK"
        '
        'frmDreiecksberechnung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.ControlBox = False
        Me.Controls.Add(Me.DetailView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDreiecksberechnung"
        Me.Text = "Dreiecksberechnung"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents txtSeite_a As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtSeite_b As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtSeite_c As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents txtWinkel_Gamma As GEO_mobile.ItemNumeric_MideVo
    Friend WithEvents lbWinkel As Resco.Controls.DetailView.Item
    Friend WithEvents lbFläche As Resco.Controls.DetailView.Item
    Friend WithEvents cmdOK As GEO_mobile.ItemLink_MideVo
End Class
