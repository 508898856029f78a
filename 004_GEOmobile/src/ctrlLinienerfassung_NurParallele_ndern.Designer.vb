<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlLinienerfassung_NurParalleleÄndern
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlLinienerfassung_NurParalleleÄndern))
        Me.DetailView_MideVo1 = New GEO_mobile.DetailView_MideVo
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.chkParallel = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.HeaderMeter = New Resco.Controls.DetailView.Item
        Me.lbTitel = New System.Windows.Forms.Label
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.txtParallelmaß = New MideVo_Controls.Textbox_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailView_MideVo1
        '
        Me.DetailView_MideVo1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True
        Me.DetailView_MideVo1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView_MideVo1.EnableDesignTimeCustomItems = True
        Me.DetailView_MideVo1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.White, System.Drawing.Color.Silver, Resco.Controls.DetailView.FillDirection.LeftToRight)
        Me.DetailView_MideVo1.GradientColor_erzwingen = False
        Me.DetailView_MideVo1.Items.Add(Me.Item3)
        Me.DetailView_MideVo1.Items.Add(Me.chkParallel)
        Me.DetailView_MideVo1.Items.Add(Me.Item4)
        Me.DetailView_MideVo1.Items.Add(Me.Item1)
        Me.DetailView_MideVo1.Items.Add(Me.HeaderMeter)
        Me.DetailView_MideVo1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView_MideVo1.Name = "DetailView_MideVo1"
        Me.DetailView_MideVo1.ScrollbarWidth = 0
        Me.DetailView_MideVo1.Size = New System.Drawing.Size(200, 120)
        Me.DetailView_MideVo1.TabIndex = 102
        Me.DetailView_MideVo1.TabStop = False
        Me.DetailView_MideVo1.UseGradient = True
        '
        'Item3
        '
        Me.Item3.Enabled = False
        Me.Item3.Height = 28
        Me.Item3.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item3.Name = "Item3"
        '
        'chkParallel
        '
        Me.chkParallel.FitToHeight = True
        Me.chkParallel.ItemBorder = Resco.Controls.DetailView.ItemBorder.Single
        Me.chkParallel.Label = " "
        Me.chkParallel.LabelWidth = 0
        Me.chkParallel.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Middle
        Me.chkParallel.Name = "chkParallel"
        Me.chkParallel.Text = "Parallele zeichnen"
        Me.chkParallel.ThreeState = False
        '
        'Item4
        '
        Me.Item4.Enabled = False
        Me.Item4.Height = 12
        Me.Item4.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item4.Name = "Item4"
        '
        'HeaderMeter
        '
        Me.HeaderMeter.Enabled = False
        Me.HeaderMeter.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderMeter.LabelHeight = 0
        Me.HeaderMeter.Name = "HeaderMeter"
        Me.HeaderMeter.NewLine = False
        Me.HeaderMeter.Style = Resco.Controls.DetailView.RescoItemStyle.Smart
        Me.HeaderMeter.Text = "m"
        '
        'lbTitel
        '
        Me.lbTitel.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lbTitel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lbTitel.ForeColor = System.Drawing.Color.Black
        Me.lbTitel.Location = New System.Drawing.Point(0, 0)
        Me.lbTitel.Name = "lbTitel"
        Me.lbTitel.Size = New System.Drawing.Size(230, 17)
        Me.lbTitel.Text = "Parallele ändern"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Silver
        Me.cmdOK.BorderColor = System.Drawing.Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdOK.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.ForeColor = System.Drawing.Color.Black
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopDown)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopDown)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdOK.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopLeft
        Me.cmdOK.ImageDefault = CType(resources.GetObject("cmdOK.ImageDefault"), System.Drawing.Image)
        Me.cmdOK.ImageVgaDefault = CType(resources.GetObject("cmdOK.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(7, 88)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PressedForeColor = System.Drawing.Color.Black
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Size = New System.Drawing.Size(89, 29)
        Me.cmdOK.TabIndex = 105
        Me.cmdOK.TabStop = False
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
        Me.cmdAbbrechen.ForeColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopDown)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopDown)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopLeft
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(108, 88)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.PressedForeColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New System.Drawing.Size(89, 29)
        Me.cmdAbbrechen.TabIndex = 106
        Me.cmdAbbrechen.TabStop = False
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.TopCenter
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'txtParallelmaß
        '
        Me.txtParallelmaß.BackColor = System.Drawing.Color.White
        Me.txtParallelmaß.Beschreibung_OnScreen_Tastatur = "Strecke:"
        Me.txtParallelmaß.DecimalPlaces = 3
        Me.txtParallelmaß.Disto_unterstützt = True
        Me.txtParallelmaß.Enabled = False
        Me.txtParallelmaß.ist_numerisch = True
        Me.txtParallelmaß.Location = New System.Drawing.Point(97, 54)
        Me.txtParallelmaß.Name = "txtParallelmaß"
        Me.txtParallelmaß.Size = New System.Drawing.Size(85, 23)
        Me.txtParallelmaß.TabIndex = 108
        Me.txtParallelmaß.TabStop = False
        '
        'Item1
        '
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item1.LabelWidth = 20
        Me.Item1.Name = "Item1"
        Me.Item1.Text = "Abstand:"
        '
        'ctrlLinienerfassung_NurParalleleÄndern
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.txtParallelmaß)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.lbTitel)
        Me.Controls.Add(Me.DetailView_MideVo1)
        Me.Name = "ctrlLinienerfassung_NurParalleleÄndern"
        Me.Size = New System.Drawing.Size(200, 120)
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DetailView_MideVo1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents chkParallel As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderMeter As Resco.Controls.DetailView.Item
    Friend WithEvents lbTitel As System.Windows.Forms.Label
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents txtParallelmaß As MideVo_Controls.Textbox_MideVo
End Class
