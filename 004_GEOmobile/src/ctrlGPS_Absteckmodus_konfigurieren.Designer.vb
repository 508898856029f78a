<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlGPS_Absteckmodus_konfigurieren
    Inherits System.Windows.Forms.UserControl

    'UserControl1 überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlGPS_Absteckmodus_konfigurieren))
        Me.DetailView1 = New GEO_mobile.DetailView_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.cmbAbsteckmodus = New GEO_mobile.ItemCombobox_MideVo
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.itmBeschreibung = New Resco.Controls.DetailView.Item
        Me.itmRichtung_berechnet = New Resco.Controls.DetailView.Item
        Me.Item5 = New Resco.Controls.DetailView.Item
        Me.lbTitel = New System.Windows.Forms.Label
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmd_Messen_P1 = New MideVo_Controls.ImageButton_MideVo
        Me.cmd_Messen_P2 = New MideVo_Controls.ImageButton_MideVo
        Me.picAbsteckmodus = New System.Windows.Forms.PictureBox
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_Messen_P1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_Messen_P2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailView1
        '
        Me.DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True
        Me.DetailView1.DisabledForeColor = System.Drawing.Color.Gray
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.EnableDesignTimeCustomItems = True
        Me.DetailView1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.DetailView1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Gainsboro, Resco.Controls.DetailView.FillDirection.Horizontal)
        Me.DetailView1.GradientColor_erzwingen = False
        Me.DetailView1.Items.Add(Me.Item1)
        Me.DetailView1.Items.Add(Me.cmbAbsteckmodus)
        Me.DetailView1.Items.Add(Me.Item4)
        Me.DetailView1.Items.Add(Me.itmBeschreibung)
        Me.DetailView1.Items.Add(Me.itmRichtung_berechnet)
        Me.DetailView1.Items.Add(Me.Item5)
        Me.DetailView1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView1.Name = "DetailView1"
        Me.DetailView1.ScrollbarWidth = 0
        Me.DetailView1.Size = New System.Drawing.Size(240, 220)
        Me.DetailView1.TabIndex = 0
        Me.DetailView1.TabStop = False
        Me.DetailView1.UseGradient = True
        '
        'Item1
        '
        Me.Item1.Enabled = False
        Me.Item1.Height = 32
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.Item1.Name = "Item1"
        '
        'cmbAbsteckmodus
        '
        Me.cmbAbsteckmodus.DropDownStyle = Resco.Controls.DetailView.RescoComboBoxStyle.DropDown
        Me.cmbAbsteckmodus.Height = 21
        Me.cmbAbsteckmodus.ItemBorder = Resco.Controls.DetailView.ItemBorder.IndentedLine
        Me.cmbAbsteckmodus.ItemWidth = 180
        Me.cmbAbsteckmodus.Label = "Absteckrichtung:"
        Me.cmbAbsteckmodus.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.cmbAbsteckmodus.LabelDrawShortcuts = True
        Me.cmbAbsteckmodus.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cmbAbsteckmodus.LabelShortcutBackColor = System.Drawing.Color.Transparent
        Me.cmbAbsteckmodus.LabelShortcutForeColor = System.Drawing.Color.Red
        Me.cmbAbsteckmodus.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Stretched
        Me.cmbAbsteckmodus.Name = "cmbAbsteckmodus"
        Me.cmbAbsteckmodus.SelectedIndex = 0
        Me.cmbAbsteckmodus.StringData = New String() {"Norden", "Sonne", "Sonne + 180°", "beliebige Achse"}
        Me.cmbAbsteckmodus.Style = Resco.Controls.DetailView.RescoItemStyle.Bevel
        Me.cmbAbsteckmodus.Text = "Norden"
        Me.cmbAbsteckmodus.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'Item4
        '
        Me.Item4.Enabled = False
        Me.Item4.Height = 1
        Me.Item4.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.Item4.LabelHeight = 22
        Me.Item4.Name = "Item4"
        Me.Item4.Style = Resco.Controls.DetailView.RescoItemStyle.Bevel
        Me.Item4.TextBackColor = System.Drawing.Color.Black
        '
        'itmBeschreibung
        '
        Me.itmBeschreibung.Enabled = False
        Me.itmBeschreibung.Height = 66
        Me.itmBeschreibung.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.itmBeschreibung.ItemWidth = 130
        Me.itmBeschreibung.LabelHeight = 4
        Me.itmBeschreibung.Name = "itmBeschreibung"
        Me.itmBeschreibung.Style = Resco.Controls.DetailView.RescoItemStyle.Bevel
        Me.itmBeschreibung.Text = "Bitte definieren Sie ihre Bezugsgerade durch Aufnahme von Start- und Endpunkt:"
        '
        'itmRichtung_berechnet
        '
        Me.itmRichtung_berechnet.Enabled = False
        Me.itmRichtung_berechnet.Height = 13
        Me.itmRichtung_berechnet.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.itmRichtung_berechnet.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.itmRichtung_berechnet.LabelForeColor = System.Drawing.Color.Gray
        Me.itmRichtung_berechnet.LabelHeight = 0
        Me.itmRichtung_berechnet.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Stretched
        Me.itmRichtung_berechnet.Name = "itmRichtung_berechnet"
        Me.itmRichtung_berechnet.Style = Resco.Controls.DetailView.RescoItemStyle.Bevel
        Me.itmRichtung_berechnet.Text = "Richtung berechnet: 123.4 gon"
        Me.itmRichtung_berechnet.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.itmRichtung_berechnet.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        '
        'Item5
        '
        Me.Item5.Enabled = False
        Me.Item5.Height = 1
        Me.Item5.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.Item5.LabelHeight = 4
        Me.Item5.Name = "Item5"
        Me.Item5.Style = Resco.Controls.DetailView.RescoItemStyle.Bevel
        Me.Item5.TextBackColor = System.Drawing.Color.Black
        '
        'lbTitel
        '
        Me.lbTitel.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lbTitel.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lbTitel.ForeColor = System.Drawing.Color.Black
        Me.lbTitel.Location = New System.Drawing.Point(0, 0)
        Me.lbTitel.Name = "lbTitel"
        Me.lbTitel.Size = New System.Drawing.Size(240, 17)
        Me.lbTitel.Text = "GPS Absteckrichtung einstellen"
        Me.lbTitel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Silver
        Me.cmdOK.BorderColor = System.Drawing.Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Bevel
        Me.cmdOK.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdOK.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.ForeColor = System.Drawing.Color.Black
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdOK.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmdOK.ImageDefault = CType(resources.GetObject("cmdOK.ImageDefault"), System.Drawing.Image)
        Me.cmdOK.ImageVgaDefault = CType(resources.GetObject("cmdOK.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(46, 188)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PressedForeColor = System.Drawing.Color.Black
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Size = New System.Drawing.Size(89, 29)
        Me.cmdOK.TabIndex = 62
        Me.cmdOK.Text = "OK"
        Me.cmdOK.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.Silver
        Me.cmdAbbrechen.BorderColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.Bevel
        Me.cmdAbbrechen.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmdAbbrechen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAbbrechen.ForeColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(141, 188)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.PressedForeColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New System.Drawing.Size(89, 29)
        Me.cmdAbbrechen.TabIndex = 63
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.BottomLeft
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmd_Messen_P1
        '
        Me.cmd_Messen_P1.BackColor = System.Drawing.Color.Silver
        Me.cmd_Messen_P1.BorderColor = System.Drawing.Color.Black
        Me.cmd_Messen_P1.BorderStyle = Resco.Controls.RescoBorderStyle.Bevel
        Me.cmd_Messen_P1.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmd_Messen_P1.Enabled = False
        Me.cmd_Messen_P1.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmd_Messen_P1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd_Messen_P1.ForeColor = System.Drawing.Color.Black
        Me.cmd_Messen_P1.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmd_Messen_P1.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmd_Messen_P1.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmd_Messen_P1.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmd_Messen_P1.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmd_Messen_P1.Location = New System.Drawing.Point(141, 95)
        Me.cmd_Messen_P1.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmd_Messen_P1.Name = "cmd_Messen_P1"
        Me.cmd_Messen_P1.PressedForeColor = System.Drawing.Color.Black
        Me.cmd_Messen_P1.Rechtsklick_möglich = False
        Me.cmd_Messen_P1.Size = New System.Drawing.Size(89, 29)
        Me.cmd_Messen_P1.StretchImage = True
        Me.cmd_Messen_P1.TabIndex = 67
        Me.cmd_Messen_P1.Text = "Start messen"
        Me.cmd_Messen_P1.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmd_Messen_P2
        '
        Me.cmd_Messen_P2.BackColor = System.Drawing.Color.Silver
        Me.cmd_Messen_P2.BorderColor = System.Drawing.Color.Black
        Me.cmd_Messen_P2.BorderStyle = Resco.Controls.RescoBorderStyle.Bevel
        Me.cmd_Messen_P2.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.cmd_Messen_P2.Enabled = False
        Me.cmd_Messen_P2.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmd_Messen_P2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmd_Messen_P2.ForeColor = System.Drawing.Color.Black
        Me.cmd_Messen_P2.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmd_Messen_P2.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmd_Messen_P2.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmd_Messen_P2.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmd_Messen_P2.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmd_Messen_P2.Location = New System.Drawing.Point(141, 128)
        Me.cmd_Messen_P2.Name = "cmd_Messen_P2"
        Me.cmd_Messen_P2.PressedForeColor = System.Drawing.Color.Black
        Me.cmd_Messen_P2.Rechtsklick_möglich = False
        Me.cmd_Messen_P2.Size = New System.Drawing.Size(89, 29)
        Me.cmd_Messen_P2.TabIndex = 68
        Me.cmd_Messen_P2.Text = "Ende messen"
        Me.cmd_Messen_P2.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'picAbsteckmodus
        '
        Me.picAbsteckmodus.BackColor = System.Drawing.Color.White
        Me.picAbsteckmodus.Image = CType(resources.GetObject("picAbsteckmodus.Image"), System.Drawing.Image)
        Me.picAbsteckmodus.Location = New System.Drawing.Point(198, 20)
        Me.picAbsteckmodus.Name = "picAbsteckmodus"
        Me.picAbsteckmodus.Size = New System.Drawing.Size(32, 64)
        Me.picAbsteckmodus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'ctrlGPS_Absteckmodus_konfigurieren
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.picAbsteckmodus)
        Me.Controls.Add(Me.cmd_Messen_P2)
        Me.Controls.Add(Me.cmd_Messen_P1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.lbTitel)
        Me.Controls.Add(Me.DetailView1)
        Me.Name = "ctrlGPS_Absteckmodus_konfigurieren"
        Me.Size = New System.Drawing.Size(240, 220)
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_Messen_P1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_Messen_P2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents lbTitel As System.Windows.Forms.Label
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmbAbsteckmodus As GEO_mobile.ItemCombobox_MideVo
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents itmBeschreibung As Resco.Controls.DetailView.Item
    Friend WithEvents itmRichtung_berechnet As Resco.Controls.DetailView.Item
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents cmd_Messen_P1 As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmd_Messen_P2 As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents picAbsteckmodus As System.Windows.Forms.PictureBox

End Class
