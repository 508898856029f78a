<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlGPS_Einzelmessung
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        If disposing Then
            If Not _Daten_aus_Datei_StreamReader Is Nothing Then
                _Daten_aus_Datei_StreamReader.Dispose()
            End If
            If Not _Daten_aus_Datei_FileStream Is Nothing Then
                _Daten_aus_Datei_FileStream.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlGPS_Einzelmessung))
        Me.DetailView1 = New GEO_mobile.DetailView_MideVo
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.txtKQ_2D_3D = New Resco.Controls.DetailView.Item
        Me.txtDOP = New Resco.Controls.DetailView.Item
        Me.ItemPic_Fix = New GEO_mobile.ItemPicture_MideVo
        Me.ItemPic_Satelliten_Summe = New GEO_mobile.ItemPicture_MideVo
        Me.ItemPic_Satelliten_G_R = New GEO_mobile.ItemPicture_MideVo
        Me.ItemPic_Antennenstatus = New GEO_mobile.ItemPicture_MideVo
        Me.ItemPic_DatenStatus = New GEO_mobile.ItemPicture_MideVo
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.itmY = New Resco.Controls.DetailView.Item
        Me.Item5 = New Resco.Controls.DetailView.Item
        Me.itmX = New Resco.Controls.DetailView.Item
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.itmZ = New Resco.Controls.DetailView.Item
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdÜbernehmen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdMessung_StartStop = New MideVo_Controls.ImageButton_MideVo
        Me.ImageList_FixStatus = New System.Windows.Forms.ImageList
        Me.ImageList_Sat_S = New System.Windows.Forms.ImageList
        Me.ImageList_Sat_G = New System.Windows.Forms.ImageList
        Me.ImageList_Verbindung = New System.Windows.Forms.ImageList
        Me.ImageList_Pfeile = New System.Windows.Forms.ImageList
        Me.ImageList_XYZ = New System.Windows.Forms.ImageList
        Me.tmr_GPS_Daten = New System.Windows.Forms.Timer
        Me.ImageList_FixStatus64 = New System.Windows.Forms.ImageList
        Me.ImageList_Sat_S64 = New System.Windows.Forms.ImageList
        Me.ImageList_Sat_G64 = New System.Windows.Forms.ImageList
        Me.ImageList_Verbindung32 = New System.Windows.Forms.ImageList
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdÜbernehmen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdMessung_StartStop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailView1
        '
        Me.DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True
        Me.DetailView1.DisabledForeColor = System.Drawing.Color.Black
        Me.DetailView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView1.EnableDesignTimeCustomItems = True
        Me.DetailView1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Silver, Resco.Controls.DetailView.FillDirection.LeftToRight)
        Me.DetailView1.GradientColor_erzwingen = False
        Me.DetailView1.Items.Add(Me.Item1)
        Me.DetailView1.Items.Add(Me.Item3)
        Me.DetailView1.Items.Add(Me.txtKQ_2D_3D)
        Me.DetailView1.Items.Add(Me.txtDOP)
        Me.DetailView1.Items.Add(Me.ItemPic_Fix)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_Summe)
        Me.DetailView1.Items.Add(Me.ItemPic_Satelliten_G_R)
        Me.DetailView1.Items.Add(Me.ItemPic_Antennenstatus)
        Me.DetailView1.Items.Add(Me.ItemPic_DatenStatus)
        Me.DetailView1.Items.Add(Me.Item2)
        Me.DetailView1.Items.Add(Me.itmY)
        Me.DetailView1.Items.Add(Me.Item5)
        Me.DetailView1.Items.Add(Me.itmX)
        Me.DetailView1.Items.Add(Me.Item4)
        Me.DetailView1.Items.Add(Me.itmZ)
        Me.DetailView1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView1.Name = "DetailView1"
        Me.DetailView1.ScrollbarWidth = 0
        Me.DetailView1.Size = New System.Drawing.Size(240, 130)
        Me.DetailView1.TabIndex = 0
        Me.DetailView1.UseGradient = True
        '
        'Item1
        '
        Me.Item1.Enabled = False
        Me.Item1.Height = 0
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item1.Label = "GPS Messung"
        Me.Item1.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.Item1.LabelBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Item1.LabelFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Item1.Name = "Item1"
        Me.Item1.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        '
        'Item3
        '
        Me.Item3.Enabled = False
        Me.Item3.Height = 10
        Me.Item3.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item3.Name = "Item3"
        '
        'txtKQ_2D_3D
        '
        Me.txtKQ_2D_3D.Enabled = False
        Me.txtKQ_2D_3D.Height = 14
        Me.txtKQ_2D_3D.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.txtKQ_2D_3D.Label = "2D KQ:"
        Me.txtKQ_2D_3D.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.txtKQ_2D_3D.LabelWidth = 180
        Me.txtKQ_2D_3D.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Centered
        Me.txtKQ_2D_3D.Name = "txtKQ_2D_3D"
        Me.txtKQ_2D_3D.Text = "0,00"
        '
        'txtDOP
        '
        Me.txtDOP.Enabled = False
        Me.txtDOP.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.txtDOP.Label = "PDOP:"
        Me.txtDOP.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.txtDOP.LabelWidth = 180
        Me.txtDOP.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Centered
        Me.txtDOP.Name = "txtDOP"
        Me.txtDOP.Text = "0,00"
        '
        'ItemPic_Fix
        '
        Me.ItemPic_Fix.AutoTransparent = True
        Me.ItemPic_Fix.Enabled = False
        Me.ItemPic_Fix.freie_Positionierung = True
        Me.ItemPic_Fix.Height = 0
        Me.ItemPic_Fix.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.ItemPic_Fix.ItemWidth = 0
        Me.ItemPic_Fix.LabelWidth = 0
        Me.ItemPic_Fix.Name = "ItemPic_Fix"
        Me.ItemPic_Fix.NewLine = False
        Me.ItemPic_Fix.Stretch_Image = True
        Me.ItemPic_Fix.XY_Position_auf_Detailview = New System.Drawing.Rectangle(175, 62, 32, 32)
        '
        'ItemPic_Satelliten_Summe
        '
        Me.ItemPic_Satelliten_Summe.AutoTransparent = True
        Me.ItemPic_Satelliten_Summe.Enabled = False
        Me.ItemPic_Satelliten_Summe.freie_Positionierung = True
        Me.ItemPic_Satelliten_Summe.Height = 0
        Me.ItemPic_Satelliten_Summe.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.ItemPic_Satelliten_Summe.ItemWidth = 0
        Me.ItemPic_Satelliten_Summe.Name = "ItemPic_Satelliten_Summe"
        Me.ItemPic_Satelliten_Summe.NewLine = False
        Me.ItemPic_Satelliten_Summe.Stretch_Image = True
        Me.ItemPic_Satelliten_Summe.XY_Position_auf_Detailview = New System.Drawing.Rectangle(130, 0, 32, 16)
        '
        'ItemPic_Satelliten_G_R
        '
        Me.ItemPic_Satelliten_G_R.AutoTransparent = True
        Me.ItemPic_Satelliten_G_R.Enabled = False
        Me.ItemPic_Satelliten_G_R.freie_Positionierung = True
        Me.ItemPic_Satelliten_G_R.Height = 0
        Me.ItemPic_Satelliten_G_R.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.ItemPic_Satelliten_G_R.ItemWidth = 0
        Me.ItemPic_Satelliten_G_R.Name = "ItemPic_Satelliten_G_R"
        Me.ItemPic_Satelliten_G_R.NewLine = False
        Me.ItemPic_Satelliten_G_R.Stretch_Image = True
        Me.ItemPic_Satelliten_G_R.XY_Position_auf_Detailview = New System.Drawing.Rectangle(165, 0, 32, 16)
        '
        'ItemPic_Antennenstatus
        '
        Me.ItemPic_Antennenstatus.AutoTransparent = True
        Me.ItemPic_Antennenstatus.Enabled = False
        Me.ItemPic_Antennenstatus.freie_Positionierung = True
        Me.ItemPic_Antennenstatus.Height = 0
        Me.ItemPic_Antennenstatus.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.ItemPic_Antennenstatus.ItemWidth = 0
        Me.ItemPic_Antennenstatus.Name = "ItemPic_Antennenstatus"
        Me.ItemPic_Antennenstatus.NewLine = False
        Me.ItemPic_Antennenstatus.Stretch_Image = True
        Me.ItemPic_Antennenstatus.XY_Position_auf_Detailview = New System.Drawing.Rectangle(200, 0, 16, 16)
        '
        'ItemPic_DatenStatus
        '
        Me.ItemPic_DatenStatus.AutoTransparent = True
        Me.ItemPic_DatenStatus.Enabled = False
        Me.ItemPic_DatenStatus.freie_Positionierung = True
        Me.ItemPic_DatenStatus.Height = 0
        Me.ItemPic_DatenStatus.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.ItemPic_DatenStatus.ItemWidth = 0
        Me.ItemPic_DatenStatus.Name = "ItemPic_DatenStatus"
        Me.ItemPic_DatenStatus.NewLine = False
        Me.ItemPic_DatenStatus.Stretch_Image = True
        Me.ItemPic_DatenStatus.XY_Position_auf_Detailview = New System.Drawing.Rectangle(220, 0, 16, 16)
        '
        'Item2
        '
        Me.Item2.Enabled = False
        Me.Item2.Height = 0
        Me.Item2.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item2.Name = "Item2"
        '
        'itmY
        '
        Me.itmY.Enabled = False
        Me.itmY.Height = 14
        Me.itmY.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.itmY.Label = "Y:"
        Me.itmY.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.itmY.LabelWidth = 20
        Me.itmY.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Centered
        Me.itmY.Name = "itmY"
        Me.itmY.Text = "12345678,123"
        '
        'Item5
        '
        Me.Item5.Enabled = False
        Me.Item5.Height = 2
        Me.Item5.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item5.Name = "Item5"
        '
        'itmX
        '
        Me.itmX.Enabled = False
        Me.itmX.Height = 14
        Me.itmX.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.itmX.Label = "X:"
        Me.itmX.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.itmX.LabelWidth = 20
        Me.itmX.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Centered
        Me.itmX.Name = "itmX"
        Me.itmX.Text = "12345678,123"
        '
        'Item4
        '
        Me.Item4.Enabled = False
        Me.Item4.Height = 2
        Me.Item4.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item4.Name = "Item4"
        '
        'itmZ
        '
        Me.itmZ.Enabled = False
        Me.itmZ.Height = 14
        Me.itmZ.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.itmZ.Label = "Z:"
        Me.itmZ.LabelFont = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me.itmZ.LabelWidth = 20
        Me.itmZ.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Centered
        Me.itmZ.Name = "itmZ"
        Me.itmZ.Text = "123,456"
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.Silver
        Me.cmdAbbrechen.BorderColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.None
        Me.cmdAbbrechen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopToButtom)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(152, 105)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New System.Drawing.Size(85, 24)
        Me.cmdAbbrechen.TabIndex = 77
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdÜbernehmen
        '
        Me.cmdÜbernehmen.BackColor = System.Drawing.Color.Silver
        Me.cmdÜbernehmen.BorderColor = System.Drawing.Color.Black
        Me.cmdÜbernehmen.BorderStyle = Resco.Controls.RescoBorderStyle.None
        Me.cmdÜbernehmen.Enabled = False
        Me.cmdÜbernehmen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdÜbernehmen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdÜbernehmen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdÜbernehmen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopToButtom)
        Me.cmdÜbernehmen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdÜbernehmen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdÜbernehmen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdÜbernehmen.ImageDefault = CType(resources.GetObject("cmdÜbernehmen.ImageDefault"), System.Drawing.Image)
        Me.cmdÜbernehmen.ImageVgaDefault = CType(resources.GetObject("cmdÜbernehmen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdÜbernehmen.Location = New System.Drawing.Point(48, 105)
        Me.cmdÜbernehmen.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdÜbernehmen.Name = "cmdÜbernehmen"
        Me.cmdÜbernehmen.Rechtsklick_möglich = False
        Me.cmdÜbernehmen.Size = New System.Drawing.Size(98, 24)
        Me.cmdÜbernehmen.TabIndex = 76
        Me.cmdÜbernehmen.Text = "Übernehmen"
        Me.cmdÜbernehmen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter
        Me.cmdÜbernehmen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdMessung_StartStop
        '
        Me.cmdMessung_StartStop.BackColor = System.Drawing.Color.Silver
        Me.cmdMessung_StartStop.BorderColor = System.Drawing.Color.Black
        Me.cmdMessung_StartStop.BorderStyle = Resco.Controls.RescoBorderStyle.None
        Me.cmdMessung_StartStop.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdMessung_StartStop.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.cmdMessung_StartStop.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdMessung_StartStop.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.TopToButtom)
        Me.cmdMessung_StartStop.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.LeftToRight)
        Me.cmdMessung_StartStop.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdMessung_StartStop.Location = New System.Drawing.Point(3, 25)
        Me.cmdMessung_StartStop.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdMessung_StartStop.Name = "cmdMessung_StartStop"
        Me.cmdMessung_StartStop.Rechtsklick_möglich = False
        Me.cmdMessung_StartStop.Size = New System.Drawing.Size(142, 28)
        Me.cmdMessung_StartStop.StretchImage = True
        Me.cmdMessung_StartStop.TabIndex = 78
        Me.cmdMessung_StartStop.Text = "Messung starten"
        Me.cmdMessung_StartStop.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'ImageList_FixStatus
        '
        Me.ImageList_FixStatus.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList_FixStatus.Images.Clear()
        Me.ImageList_FixStatus.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Bitmap))
        '
        'ImageList_Sat_S
        '
        Me.ImageList_Sat_S.ImageSize = New System.Drawing.Size(32, 16)
        Me.ImageList_Sat_S.Images.Clear()
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource10"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource11"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource12"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource13"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource14"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource15"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource16"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource17"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource18"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource19"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource20"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource21"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource22"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource23"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S.Images.Add(CType(resources.GetObject("resource24"), System.Drawing.Bitmap))
        '
        'ImageList_Sat_G
        '
        Me.ImageList_Sat_G.ImageSize = New System.Drawing.Size(32, 16)
        Me.ImageList_Sat_G.Images.Clear()
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource25"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource26"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource27"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource28"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource29"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource30"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource31"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource32"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource33"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource34"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource35"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource36"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource37"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource38"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource39"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G.Images.Add(CType(resources.GetObject("resource40"), System.Drawing.Bitmap))
        '
        'ImageList_Verbindung
        '
        Me.ImageList_Verbindung.Images.Clear()
        Me.ImageList_Verbindung.Images.Add(CType(resources.GetObject("resource41"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung.Images.Add(CType(resources.GetObject("resource42"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung.Images.Add(CType(resources.GetObject("resource43"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung.Images.Add(CType(resources.GetObject("resource44"), System.Drawing.Bitmap))
        '
        'ImageList_Pfeile
        '
        Me.ImageList_Pfeile.Images.Clear()
        Me.ImageList_Pfeile.Images.Add(CType(resources.GetObject("resource45"), System.Drawing.Bitmap))
        Me.ImageList_Pfeile.Images.Add(CType(resources.GetObject("resource46"), System.Drawing.Bitmap))
        Me.ImageList_Pfeile.Images.Add(CType(resources.GetObject("resource47"), System.Drawing.Bitmap))
        Me.ImageList_Pfeile.Images.Add(CType(resources.GetObject("resource48"), System.Drawing.Bitmap))
        '
        'ImageList_XYZ
        '
        Me.ImageList_XYZ.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList_XYZ.Images.Clear()
        Me.ImageList_XYZ.Images.Add(CType(resources.GetObject("resource49"), System.Drawing.Bitmap))
        Me.ImageList_XYZ.Images.Add(CType(resources.GetObject("resource50"), System.Drawing.Bitmap))
        '
        'tmr_GPS_Daten
        '
        Me.tmr_GPS_Daten.Interval = 250
        '
        'ImageList_FixStatus64
        '
        Me.ImageList_FixStatus64.ImageSize = New System.Drawing.Size(64, 64)
        Me.ImageList_FixStatus64.Images.Clear()
        Me.ImageList_FixStatus64.Images.Add(CType(resources.GetObject("resource51"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus64.Images.Add(CType(resources.GetObject("resource52"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus64.Images.Add(CType(resources.GetObject("resource53"), System.Drawing.Bitmap))
        Me.ImageList_FixStatus64.Images.Add(CType(resources.GetObject("resource54"), System.Drawing.Bitmap))
        '
        'ImageList_Sat_S64
        '
        Me.ImageList_Sat_S64.ImageSize = New System.Drawing.Size(64, 32)
        Me.ImageList_Sat_S64.Images.Clear()
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource55"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource56"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource57"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource58"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource59"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource60"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource61"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource62"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource63"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource64"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource65"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource66"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource67"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource68"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource69"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource70"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource71"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource72"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource73"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource74"), System.Drawing.Bitmap))
        Me.ImageList_Sat_S64.Images.Add(CType(resources.GetObject("resource75"), System.Drawing.Bitmap))
        '
        'ImageList_Sat_G64
        '
        Me.ImageList_Sat_G64.ImageSize = New System.Drawing.Size(64, 32)
        Me.ImageList_Sat_G64.Images.Clear()
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource76"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource77"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource78"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource79"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource80"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource81"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource82"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource83"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource84"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource85"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource86"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource87"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource88"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource89"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource90"), System.Drawing.Bitmap))
        Me.ImageList_Sat_G64.Images.Add(CType(resources.GetObject("resource91"), System.Drawing.Bitmap))
        '
        'ImageList_Verbindung32
        '
        Me.ImageList_Verbindung32.ImageSize = New System.Drawing.Size(32, 32)
        Me.ImageList_Verbindung32.Images.Clear()
        Me.ImageList_Verbindung32.Images.Add(CType(resources.GetObject("resource92"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung32.Images.Add(CType(resources.GetObject("resource93"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung32.Images.Add(CType(resources.GetObject("resource94"), System.Drawing.Bitmap))
        Me.ImageList_Verbindung32.Images.Add(CType(resources.GetObject("resource95"), System.Drawing.Bitmap))
        '
        'ctrlGPS_Einzelmessung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.cmdMessung_StartStop)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdÜbernehmen)
        Me.Controls.Add(Me.DetailView1)
        Me.Name = "ctrlGPS_Einzelmessung"
        Me.Size = New System.Drawing.Size(240, 130)
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdÜbernehmen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdMessung_StartStop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DetailView1 As GEO_mobile.DetailView_MideVo
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdÜbernehmen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdMessung_StartStop As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents ImageList_FixStatus As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Sat_S As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Sat_G As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Verbindung As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Pfeile As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_XYZ As System.Windows.Forms.ImageList
    Friend WithEvents tmr_GPS_Daten As System.Windows.Forms.Timer
    Friend WithEvents txtKQ_2D_3D As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents txtDOP As Resco.Controls.DetailView.Item
    Friend WithEvents ItemPic_Fix As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents ItemPic_Satelliten_Summe As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents ItemPic_Satelliten_G_R As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents ItemPic_Antennenstatus As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents ItemPic_DatenStatus As GEO_mobile.ItemPicture_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents itmY As Resco.Controls.DetailView.Item
    Friend WithEvents itmX As Resco.Controls.DetailView.Item
    Friend WithEvents itmZ As Resco.Controls.DetailView.Item
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents Item5 As Resco.Controls.DetailView.Item
    Friend WithEvents ImageList_FixStatus64 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Sat_S64 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Sat_G64 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList_Verbindung32 As System.Windows.Forms.ImageList
End Class
