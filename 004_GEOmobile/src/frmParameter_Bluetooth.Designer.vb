<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParameter_Bluetooth
    Inherits MideVo_Controls.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParameter_Bluetooth))
        Me.DetailView1 = New GEO_mobile.DetailView_MideVo
        Me.HeaderTitel = New Resco.Controls.DetailView.Item
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.HeaderGefunden = New Resco.Controls.DetailView.Item
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.chkKennungAlsSeriennummer = New Resco.Controls.DetailView.ItemCheckBox
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.lbGefunden = New System.Windows.Forms.ListBox
        Me.cmdSuchen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdTest = New MideVo_Controls.ImageButton_MideVo
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdSuchen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdTest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailView1
        '
        Me.DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.EnableDesignTimeCustomItems = True
        Me.DetailView1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Silver, Resco.Controls.DetailView.FillDirection.ToLeft)
        Me.DetailView1.GradientColor_erzwingen = False
        Me.DetailView1.Items.Add(Me.HeaderTitel)
        Me.DetailView1.Items.Add(Me.Item1)
        Me.DetailView1.Items.Add(Me.HeaderGefunden)
        Me.DetailView1.Items.Add(Me.Item2)
        Me.DetailView1.Items.Add(Me.chkKennungAlsSeriennummer)
        Me.DetailView1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView1.Name = "DetailView1"
        Me.DetailView1.ScrollbarWidth = 0
        Me.DetailView1.Size = New System.Drawing.Size(320, 240)
        Me.DetailView1.TabIndex = 0
        Me.DetailView1.TabStop = False
        Me.DetailView1.UseGradient = True
        '
        'HeaderTitel
        '
        Me.HeaderTitel.Enabled = False
        Me.HeaderTitel.Height = 0
        Me.HeaderTitel.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderTitel.Label = "Bluetooth - Verbindung"
        Me.HeaderTitel.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeaderTitel.LabelBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.HeaderTitel.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitel.Name = "HeaderTitel"
        Me.HeaderTitel.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        '
        'Item1
        '
        Me.Item1.Enabled = False
        Me.Item1.Height = 8
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item1.Name = "Item1"
        '
        'HeaderGefunden
        '
        Me.HeaderGefunden.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderGefunden.Label = "Gerätewahl:"
        Me.HeaderGefunden.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.HeaderGefunden.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderGefunden.LabelWidth = 120
        Me.HeaderGefunden.Name = "HeaderGefunden"
        Me.HeaderGefunden.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'Item2
        '
        Me.Item2.Enabled = False
        Me.Item2.Height = 140
        Me.Item2.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item2.Name = "Item2"
        '
        'chkKennungAlsSeriennummer
        '
        Me.chkKennungAlsSeriennummer.FitToHeight = True
        Me.chkKennungAlsSeriennummer.Height = 20
        Me.chkKennungAlsSeriennummer.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.chkKennungAlsSeriennummer.LabelHeight = 0
        Me.chkKennungAlsSeriennummer.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Bottom
        Me.chkKennungAlsSeriennummer.Name = "chkKennungAlsSeriennummer"
        Me.chkKennungAlsSeriennummer.QuickChange = True
        Me.chkKennungAlsSeriennummer.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        Me.chkKennungAlsSeriennummer.Text = "Bluetooth-Kennung als Seriennummer eintragen"
        Me.chkKennungAlsSeriennummer.TextFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.chkKennungAlsSeriennummer.ThreeState = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Silver
        Me.cmdOK.BorderColor = System.Drawing.Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdOK.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToRight)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdOK.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopRight
        Me.cmdOK.ImageDefault = CType(resources.GetObject("cmdOK.ImageDefault"), System.Drawing.Image)
        Me.cmdOK.ImageVgaDefault = CType(resources.GetObject("cmdOK.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(133, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Size = New System.Drawing.Size(89, 29)
        Me.cmdOK.TabIndex = 66
        Me.cmdOK.Text = "OK"
        Me.cmdOK.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.Silver
        Me.cmdAbbrechen.BorderColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdAbbrechen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToRight)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopRight
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(228, 208)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New System.Drawing.Size(89, 29)
        Me.cmdAbbrechen.TabIndex = 67
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'lbGefunden
        '
        Me.lbGefunden.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.lbGefunden.Location = New System.Drawing.Point(87, 25)
        Me.lbGefunden.Name = "lbGefunden"
        Me.lbGefunden.Size = New System.Drawing.Size(230, 114)
        Me.lbGefunden.TabIndex = 1
        '
        'cmdSuchen
        '
        Me.cmdSuchen.BackColor = System.Drawing.Color.Silver
        Me.cmdSuchen.BorderColor = System.Drawing.Color.Black
        Me.cmdSuchen.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdSuchen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdSuchen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdSuchen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdSuchen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToRight)
        Me.cmdSuchen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdSuchen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdSuchen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopRight
        Me.cmdSuchen.ImageDefault = CType(resources.GetObject("cmdSuchen.ImageDefault"), System.Drawing.Image)
        Me.cmdSuchen.ImageVgaDefault = CType(resources.GetObject("cmdSuchen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdSuchen.Location = New System.Drawing.Point(228, 145)
        Me.cmdSuchen.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdSuchen.Name = "cmdSuchen"
        Me.cmdSuchen.Rechtsklick_möglich = False
        Me.cmdSuchen.Size = New System.Drawing.Size(89, 29)
        Me.cmdSuchen.TabIndex = 11
        Me.cmdSuchen.Text = "[S]uchlauf"
        Me.cmdSuchen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdSuchen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdTest
        '
        Me.cmdTest.BackColor = System.Drawing.Color.Silver
        Me.cmdTest.BorderColor = System.Drawing.Color.Black
        Me.cmdTest.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdTest.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdTest.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdTest.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdTest.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToRight)
        Me.cmdTest.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.ToLeft)
        Me.cmdTest.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdTest.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopRight
        Me.cmdTest.ImageDefault = CType(resources.GetObject("cmdTest.ImageDefault"), System.Drawing.Image)
        Me.cmdTest.ImageVgaDefault = CType(resources.GetObject("cmdTest.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdTest.Location = New System.Drawing.Point(87, 145)
        Me.cmdTest.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Rechtsklick_möglich = False
        Me.cmdTest.Size = New System.Drawing.Size(135, 29)
        Me.cmdTest.TabIndex = 10
        Me.cmdTest.Text = "[V]erbindung testen"
        Me.cmdTest.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdTest.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'frmParameter_Bluetooth
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdTest)
        Me.Controls.Add(Me.cmdSuchen)
        Me.Controls.Add(Me.lbGefunden)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.DetailView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParameter_Bluetooth"
        Me.Text = "frmParameter_Bluetooth"
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdSuchen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdTest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderGefunden As Resco.Controls.DetailView.Item
    Friend WithEvents lbGefunden As System.Windows.Forms.ListBox
    Friend WithEvents cmdSuchen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdTest As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents chkKennungAlsSeriennummer As Resco.Controls.DetailView.ItemCheckBox
End Class
