<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLinienerfassung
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLinienerfassung))
        Me.DetailView_MideVo1 = New DetailView_MideVo
        Me.HeaderTitel = New Resco.Controls.DetailView.Item
        Me.Item1 = New Resco.Controls.DetailView.Item
        Me.Item7 = New Resco.Controls.DetailView.Item
        Me.txtPNRAnschluss = New GEO_mobile.ItemTextBox_MideVo
        Me.Item2 = New Resco.Controls.DetailView.Item
        Me.txtPNRAbschluss = New GEO_mobile.ItemTextBox_MideVo
        Me.Item3 = New Resco.Controls.DetailView.Item
        Me.chkParallel = New Resco.Controls.DetailView.ItemCheckBox
        Me.Item4 = New Resco.Controls.DetailView.Item
        Me.txtParallel = New GEO_mobile.ItemNumeric_MideVo
        Me.HeaderMeter = New Resco.Controls.DetailView.Item
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdLinieHinzu = New MideVo_Controls.ImageButton_MideVo
        Me.Grid_Linienarten = New Resco.Controls.SmartGrid.SmartGrid
        Me.Aktiv = New Resco.Controls.SmartGrid.Column
        Me.Linienart = New Resco.Controls.SmartGrid.Column
        Me.StyleTitel = New Resco.Controls.SmartGrid.Style
        Me.StyleText = New Resco.Controls.SmartGrid.Style
        Me.StyleText_Zentriert = New Resco.Controls.SmartGrid.Style
        Me.cmdLinieLöschen = New MideVo_Controls.ImageButton_MideVo
        Me.cmdPNRAnschluss = New MideVo_Controls.ImageButton_MideVo
        Me.cmdPNRAbschluss = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGBogenfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAGLinienfunktion = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAlsStandard = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAktiveParalleleÄndern = New MideVo_Controls.ImageButton_MideVo
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdLinieHinzu, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdLinieLöschen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPNRAnschluss, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPNRAbschluss, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAGBogenfunktion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAGLinienfunktion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAlsStandard, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAktiveParalleleÄndern, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailView_MideVo1
        '
        Me.DetailView_MideVo1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = true
        Me.DetailView_MideVo1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailView_MideVo1.EnableDesignTimeCustomItems = true
        Me.DetailView_MideVo1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(System.Drawing.Color.White, System.Drawing.Color.Silver, Resco.Controls.DetailView.FillDirection.Horizontal)
        Me.DetailView_MideVo1.GradientColor_erzwingen = false
        Me.DetailView_MideVo1.Items.Add(Me.HeaderTitel)
        Me.DetailView_MideVo1.Items.Add(Me.Item1)
        Me.DetailView_MideVo1.Items.Add(Me.Item7)
        Me.DetailView_MideVo1.Items.Add(Me.txtPNRAnschluss)
        Me.DetailView_MideVo1.Items.Add(Me.Item2)
        Me.DetailView_MideVo1.Items.Add(Me.txtPNRAbschluss)
        Me.DetailView_MideVo1.Items.Add(Me.Item3)
        Me.DetailView_MideVo1.Items.Add(Me.chkParallel)
        Me.DetailView_MideVo1.Items.Add(Me.Item4)
        Me.DetailView_MideVo1.Items.Add(Me.txtParallel)
        Me.DetailView_MideVo1.Items.Add(Me.HeaderMeter)
        Me.DetailView_MideVo1.Location = New System.Drawing.Point(0, 0)
        Me.DetailView_MideVo1.Name = "DetailView_MideVo1"
        Me.DetailView_MideVo1.ScrollbarWidth = 0
        Me.DetailView_MideVo1.Size = New System.Drawing.Size(320, 240)
        Me.DetailView_MideVo1.TabIndex = 100
        Me.DetailView_MideVo1.TabStop = false
        Me.DetailView_MideVo1.UseGradient = true
        '
        'HeaderTitel
        '
        Me.HeaderTitel.Enabled = false
        Me.HeaderTitel.Height = 0
        Me.HeaderTitel.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderTitel.Label = "Linienverwaltung"
        Me.HeaderTitel.LabelAlignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.HeaderTitel.LabelBackColor = System.Drawing.Color.FromArgb(CType(CType(234,Byte),Integer), CType(CType(186,Byte),Integer), CType(CType(139,Byte),Integer))
        Me.HeaderTitel.LabelFont = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Bold)
        Me.HeaderTitel.Name = "HeaderTitel"
        Me.HeaderTitel.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        '
        'Item1
        '
        Me.Item1.Enabled = false
        Me.Item1.Height = 38
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item1.Name = "Item1"
        '
        'Item7
        '
        Me.Item7.Enabled = false
        Me.Item7.Height = 40
        Me.Item7.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item7.LabelWidth = 152
        Me.Item7.Name = "Item7"
        Me.Item7.Text = "Funktion:"
        '
        'txtPNRAnschluss
        '
        Me.txtPNRAnschluss.Beschreibung_OnScreen_Tastatur = "PNR Anschlusspunkt:"
        Me.txtPNRAnschluss.Disto_unterstützt = false
        Me.txtPNRAnschluss.ist_PNR_Feld = true
        Me.txtPNRAnschluss.Label = " "
        Me.txtPNRAnschluss.LabelDrawShortcuts = true
        Me.txtPNRAnschluss.LabelShortcutBackColor = System.Drawing.Color.Transparent
        Me.txtPNRAnschluss.LabelShortcutForeColor = System.Drawing.Color.Red
        Me.txtPNRAnschluss.LabelWidth = 210
        Me.txtPNRAnschluss.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Center
        Me.txtPNRAnschluss.MaxLength = 16
        Me.txtPNRAnschluss.Name = "txtPNRAnschluss"
        Me.txtPNRAnschluss.PNR_AltNeu_Einfärbung = false
        '
        'Item2
        '
        Me.Item2.Enabled = false
        Me.Item2.Height = 12
        Me.Item2.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item2.Name = "Item2"
        '
        'txtPNRAbschluss
        '
        Me.txtPNRAbschluss.Beschreibung_OnScreen_Tastatur = "PNR Abschlusspunkt:"
        Me.txtPNRAbschluss.Disto_unterstützt = false
        Me.txtPNRAbschluss.ist_PNR_Feld = true
        Me.txtPNRAbschluss.Label = " "
        Me.txtPNRAbschluss.LabelDrawShortcuts = true
        Me.txtPNRAbschluss.LabelShortcutBackColor = System.Drawing.Color.Transparent
        Me.txtPNRAbschluss.LabelShortcutForeColor = System.Drawing.Color.Red
        Me.txtPNRAbschluss.LabelWidth = 210
        Me.txtPNRAbschluss.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Center
        Me.txtPNRAbschluss.MaxLength = 16
        Me.txtPNRAbschluss.Name = "txtPNRAbschluss"
        Me.txtPNRAbschluss.PNR_AltNeu_Einfärbung = false
        '
        'Item3
        '
        Me.Item3.Enabled = false
        Me.Item3.Height = 22
        Me.Item3.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item3.Name = "Item3"
        '
        'chkParallel
        '
        Me.chkParallel.FitToHeight = true
        Me.chkParallel.ItemBorder = Resco.Controls.DetailView.ItemBorder.Bottom
        Me.chkParallel.Label = " "
        Me.chkParallel.LabelWidth = 140
        Me.chkParallel.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Center
        Me.chkParallel.Name = "chkParallel"
        Me.chkParallel.Text = "Parallele zeichnen"
        Me.chkParallel.ThreeState = false
        '
        'Item4
        '
        Me.Item4.Enabled = false
        Me.Item4.Height = 4
        Me.Item4.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.Item4.Name = "Item4"
        '
        'txtParallel
        '
        Me.txtParallel.Beschreibung_OnScreen_Tastatur = ""
        Me.txtParallel.DecimalPlaces = 2
        Me.txtParallel.Disto_unterstützt = true
        Me.txtParallel.Enabled = false
        Me.txtParallel.Increment = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtParallel.ItemWidth = 285
        Me.txtParallel.Label = "Abstand:"
        Me.txtParallel.LabelDrawShortcuts = true
        Me.txtParallel.LabelShortcutBackColor = System.Drawing.Color.Transparent
        Me.txtParallel.LabelShortcutForeColor = System.Drawing.Color.Red
        Me.txtParallel.LabelWidth = 210
        Me.txtParallel.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Center
        Me.txtParallel.Maximum = New Decimal(New Integer() {9999, 0, 0, 131072})
        Me.txtParallel.Minimum = New Decimal(New Integer() {9999, 0, 0, -2147352576})
        Me.txtParallel.Name = "txtParallel"
        Me.txtParallel.NoneText = ""
        Me.txtParallel.NumericValue = New Decimal(New Integer() {2, 0, 0, 0})
        Me.txtParallel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtParallel.UpDownAlign = Resco.Controls.NumericUpDown.UpDownAlignment.Right
        Me.txtParallel.UpDownWidth = 0
        '
        'HeaderMeter
        '
        Me.HeaderMeter.Enabled = false
        Me.HeaderMeter.ItemBorder = Resco.Controls.DetailView.ItemBorder.None
        Me.HeaderMeter.LabelHeight = 0
        Me.HeaderMeter.Name = "HeaderMeter"
        Me.HeaderMeter.NewLine = false
        Me.HeaderMeter.Style = Resco.Controls.DetailView.RescoItemStyle.Header
        Me.HeaderMeter.Text = "m"
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.Silver
        Me.cmdAbbrechen.BorderColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdAbbrechen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"),System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"),System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(223, 208)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Rechtsklick_möglich = false
        Me.cmdAbbrechen.Size = New System.Drawing.Size(94, 29)
        Me.cmdAbbrechen.TabIndex = 3
        Me.cmdAbbrechen.TabStop = false
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleRight
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Silver
        Me.cmdOK.BorderColor = System.Drawing.Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdOK.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdOK.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdOK.ImageDefault = CType(resources.GetObject("cmdOK.ImageDefault"),System.Drawing.Image)
        Me.cmdOK.ImageVgaDefault = CType(resources.GetObject("cmdOK.ImageVgaDefault"),System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(123, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Rechtsklick_möglich = false
        Me.cmdOK.Size = New System.Drawing.Size(94, 29)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.TabStop = false
        Me.cmdOK.Text = "OK"
        Me.cmdOK.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdLinieHinzu
        '
        Me.cmdLinieHinzu.BackColor = System.Drawing.Color.Silver
        Me.cmdLinieHinzu.BorderColor = System.Drawing.Color.Black
        Me.cmdLinieHinzu.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdLinieHinzu.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdLinieHinzu.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdLinieHinzu.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdLinieHinzu.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdLinieHinzu.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdLinieHinzu.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Hinzufügen
        Me.cmdLinieHinzu.ImageDefault = CType(resources.GetObject("cmdLinieHinzu.ImageDefault"),System.Drawing.Image)
        Me.cmdLinieHinzu.ImageVgaDefault = CType(resources.GetObject("cmdLinieHinzu.ImageVgaDefault"),System.Drawing.Image)
        Me.cmdLinieHinzu.Location = New System.Drawing.Point(3, 20)
        Me.cmdLinieHinzu.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdLinieHinzu.Name = "cmdLinieHinzu"
        Me.cmdLinieHinzu.Rechtsklick_möglich = false
        Me.cmdLinieHinzu.Size = New System.Drawing.Size(65, 24)
        Me.cmdLinieHinzu.StretchImage = true
        Me.cmdLinieHinzu.TabIndex = 1
        Me.cmdLinieHinzu.TabStop = false
        Me.cmdLinieHinzu.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'Grid_Linienarten
        '
        Me.Grid_Linienarten.BackgroundColor = System.Drawing.Color.White
        Me.Grid_Linienarten.ColumnHeadersVisible = false
        Me.Grid_Linienarten.Columns.Add(Me.Aktiv)
        Me.Grid_Linienarten.Columns.Add(Me.Linienart)
        Me.Grid_Linienarten.FullRowSelect = true
        Me.Grid_Linienarten.HeaderVistaStyle = true
        Me.Grid_Linienarten.Location = New System.Drawing.Point(3, 50)
        Me.Grid_Linienarten.Name = "Grid_Linienarten"
        Me.Grid_Linienarten.RowHeight = 20
        Me.Grid_Linienarten.Rows.Add(New Resco.Controls.SmartGrid.Row(20, CType(New String() {"1", "99-Fahrbahnrand"}, System.Collections.IList)))
        Me.Grid_Linienarten.SelectionVistaStyle = true
        Me.Grid_Linienarten.Size = New System.Drawing.Size(140, 152)
        Me.Grid_Linienarten.Styles.Add(Me.StyleTitel)
        Me.Grid_Linienarten.Styles.Add(Me.StyleText)
        Me.Grid_Linienarten.Styles.Add(Me.StyleText_Zentriert)
        Me.Grid_Linienarten.TabIndex = 0
        Me.Grid_Linienarten.TabStop = false
        Me.Grid_Linienarten.TouchScrolling = true
        '
        'Aktiv
        '
        Me.Aktiv.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleLeft
        Me.Aktiv.AlternatingStyle = "StyleHinweis"
        Me.Aktiv.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.DisplayedCells
        Me.Aktiv.CellEdit = Resco.Controls.SmartGrid.CellEditType.CheckBox
        Me.Aktiv.EditMode = Resco.Controls.SmartGrid.EditMode.OnEnter
        Me.Aktiv.HeaderStyle = "StyleTitel"
        Me.Aktiv.MinimumWidth = 25
        Me.Aktiv.Name = "Aktiv"
        Me.Aktiv.SelectionStyle = "StyleHinweis"
        Me.Aktiv.Style = "StyleHinweis"
        Me.Aktiv.Width = 25
        '
        'Linienart
        '
        Me.Linienart.AlternatingStyle = "StyleText"
        Me.Linienart.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
        Me.Linienart.HeaderStyle = "StyleTitel"
        Me.Linienart.HeaderText = "Linienart"
        Me.Linienart.MinimumWidth = 45
        Me.Linienart.Name = "Linienart"
        Me.Linienart.SelectionStyle = "StyleText"
        Me.Linienart.Style = "StyleText"
        Me.Linienart.Width = 113
        '
        'StyleTitel
        '
        Me.StyleTitel.AutoTransparent = true
        Me.StyleTitel.DisabledColor = System.Drawing.Color.Silver
        Me.StyleTitel.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Bold)
        Me.StyleTitel.Name = "StyleTitel"
        Me.StyleTitel.TextAlignment = Resco.Controls.SmartGrid.Alignment.MiddleLeft
        '
        'StyleText
        '
        Me.StyleText.AutoTransparent = true
        Me.StyleText.DisabledColor = System.Drawing.Color.Silver
        Me.StyleText.Name = "StyleText"
        Me.StyleText.TextAlignment = Resco.Controls.SmartGrid.Alignment.BottomLeft
        '
        'StyleText_Zentriert
        '
        Me.StyleText_Zentriert.AutoTransparent = true
        Me.StyleText_Zentriert.DisabledColor = System.Drawing.Color.Silver
        Me.StyleText_Zentriert.ImagePosition = Resco.Controls.SmartGrid.ImagePosition.CenterLeft
        Me.StyleText_Zentriert.Name = "StyleText_Zentriert"
        Me.StyleText_Zentriert.TextAlignment = Resco.Controls.SmartGrid.Alignment.MiddleLeft
        '
        'cmdLinieLöschen
        '
        Me.cmdLinieLöschen.BackColor = System.Drawing.Color.Silver
        Me.cmdLinieLöschen.BorderColor = System.Drawing.Color.Black
        Me.cmdLinieLöschen.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdLinieLöschen.Enabled = false
        Me.cmdLinieLöschen.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdLinieLöschen.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdLinieLöschen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdLinieLöschen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdLinieLöschen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdLinieLöschen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Löschen
        Me.cmdLinieLöschen.ImageDefault = CType(resources.GetObject("cmdLinieLöschen.ImageDefault"),System.Drawing.Image)
        Me.cmdLinieLöschen.ImageVgaDefault = CType(resources.GetObject("cmdLinieLöschen.ImageVgaDefault"),System.Drawing.Image)
        Me.cmdLinieLöschen.Location = New System.Drawing.Point(78, 20)
        Me.cmdLinieLöschen.MaxStretchImageSize = New System.Drawing.Size(20, 20)
        Me.cmdLinieLöschen.Name = "cmdLinieLöschen"
        Me.cmdLinieLöschen.Rechtsklick_möglich = false
        Me.cmdLinieLöschen.Size = New System.Drawing.Size(65, 24)
        Me.cmdLinieLöschen.StretchImage = true
        Me.cmdLinieLöschen.TabIndex = 101
        Me.cmdLinieLöschen.TabStop = false
        Me.cmdLinieLöschen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdPNRAnschluss
        '
        Me.cmdPNRAnschluss.BackColor = System.Drawing.Color.Silver
        Me.cmdPNRAnschluss.BorderColor = System.Drawing.Color.Black
        Me.cmdPNRAnschluss.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdPNRAnschluss.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdPNRAnschluss.Enabled = false
        Me.cmdPNRAnschluss.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdPNRAnschluss.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular)
        Me.cmdPNRAnschluss.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.cmdPNRAnschluss.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdPNRAnschluss.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdPNRAnschluss.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdPNRAnschluss.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdPNRAnschluss.Location = New System.Drawing.Point(149, 88)
        Me.cmdPNRAnschluss.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdPNRAnschluss.Name = "cmdPNRAnschluss"
        Me.cmdPNRAnschluss.PressedBackColor = System.Drawing.Color.DarkOrange
        Me.cmdPNRAnschluss.PressedBorderColor = System.Drawing.Color.Peru
        Me.cmdPNRAnschluss.PressedForeColor = System.Drawing.Color.White
        Me.cmdPNRAnschluss.Rechtsklick_möglich = false
        Me.cmdPNRAnschluss.Size = New System.Drawing.Size(64, 24)
        Me.cmdPNRAnschluss.StretchImage = true
        Me.cmdPNRAnschluss.TabIndex = 122
        Me.cmdPNRAnschluss.TabStop = false
        Me.cmdPNRAnschluss.Text = "Anschluss"
        Me.cmdPNRAnschluss.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdPNRAbschluss
        '
        Me.cmdPNRAbschluss.BackColor = System.Drawing.Color.Silver
        Me.cmdPNRAbschluss.BorderColor = System.Drawing.Color.Black
        Me.cmdPNRAbschluss.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdPNRAbschluss.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdPNRAbschluss.Enabled = false
        Me.cmdPNRAbschluss.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdPNRAbschluss.Font = New System.Drawing.Font("Tahoma", 8!, System.Drawing.FontStyle.Regular)
        Me.cmdPNRAbschluss.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.cmdPNRAbschluss.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdPNRAbschluss.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdPNRAbschluss.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdPNRAbschluss.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdPNRAbschluss.Location = New System.Drawing.Point(149, 118)
        Me.cmdPNRAbschluss.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdPNRAbschluss.Name = "cmdPNRAbschluss"
        Me.cmdPNRAbschluss.PressedBackColor = System.Drawing.Color.DarkOrange
        Me.cmdPNRAbschluss.PressedBorderColor = System.Drawing.Color.Peru
        Me.cmdPNRAbschluss.PressedForeColor = System.Drawing.Color.White
        Me.cmdPNRAbschluss.Rechtsklick_möglich = false
        Me.cmdPNRAbschluss.Size = New System.Drawing.Size(64, 24)
        Me.cmdPNRAbschluss.StretchImage = true
        Me.cmdPNRAbschluss.TabIndex = 123
        Me.cmdPNRAbschluss.TabStop = false
        Me.cmdPNRAbschluss.Text = "Abschluss"
        Me.cmdPNRAbschluss.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAGBogenfunktion
        '
        Me.cmdAGBogenfunktion.BackColor = System.Drawing.Color.Silver
        Me.cmdAGBogenfunktion.BorderColor = System.Drawing.Color.Black
        Me.cmdAGBogenfunktion.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdAGBogenfunktion.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdAGBogenfunktion.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAGBogenfunktion.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Bold)
        Me.cmdAGBogenfunktion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.cmdAGBogenfunktion.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAGBogenfunktion.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAGBogenfunktion.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAGBogenfunktion.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdAGBogenfunktion.Location = New System.Drawing.Point(272, 50)
        Me.cmdAGBogenfunktion.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAGBogenfunktion.Name = "cmdAGBogenfunktion"
        Me.cmdAGBogenfunktion.PressedForeColor = System.Drawing.Color.Black
        Me.cmdAGBogenfunktion.Rechtsklick_möglich = false
        Me.cmdAGBogenfunktion.Size = New System.Drawing.Size(45, 24)
        Me.cmdAGBogenfunktion.StretchImage = true
        Me.cmdAGBogenfunktion.TabIndex = 125
        Me.cmdAGBogenfunktion.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAGLinienfunktion
        '
        Me.cmdAGLinienfunktion.BackColor = System.Drawing.Color.Silver
        Me.cmdAGLinienfunktion.BorderColor = System.Drawing.Color.Black
        Me.cmdAGLinienfunktion.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdAGLinienfunktion.DisabledForeColor = System.Drawing.Color.FromArgb(CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer), CType(CType(128,Byte),Integer))
        Me.cmdAGLinienfunktion.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAGLinienfunktion.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Bold)
        Me.cmdAGLinienfunktion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.cmdAGLinienfunktion.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAGLinienfunktion.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAGLinienfunktion.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAGLinienfunktion.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdAGLinienfunktion.Location = New System.Drawing.Point(223, 50)
        Me.cmdAGLinienfunktion.MaxStretchImageSize = New System.Drawing.Size(24, 24)
        Me.cmdAGLinienfunktion.Name = "cmdAGLinienfunktion"
        Me.cmdAGLinienfunktion.PressedForeColor = System.Drawing.Color.Black
        Me.cmdAGLinienfunktion.Rechtsklick_möglich = false
        Me.cmdAGLinienfunktion.Size = New System.Drawing.Size(45, 24)
        Me.cmdAGLinienfunktion.StretchImage = true
        Me.cmdAGLinienfunktion.TabIndex = 124
        Me.cmdAGLinienfunktion.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAlsStandard
        '
        Me.cmdAlsStandard.BackColor = System.Drawing.Color.Silver
        Me.cmdAlsStandard.BorderColor = System.Drawing.Color.Black
        Me.cmdAlsStandard.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdAlsStandard.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAlsStandard.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdAlsStandard.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAlsStandard.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAlsStandard.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAlsStandard.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdAlsStandard.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdAlsStandard.Location = New System.Drawing.Point(3, 208)
        Me.cmdAlsStandard.Name = "cmdAlsStandard"
        Me.cmdAlsStandard.Rechtsklick_möglich = false
        Me.cmdAlsStandard.Size = New System.Drawing.Size(94, 29)
        Me.cmdAlsStandard.TabIndex = 126
        Me.cmdAlsStandard.TabStop = false
        Me.cmdAlsStandard.Text = "als Standard"
        Me.cmdAlsStandard.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAktiveParalleleÄndern
        '
        Me.cmdAktiveParalleleÄndern.BackColor = System.Drawing.Color.Silver
        Me.cmdAktiveParalleleÄndern.BorderColor = System.Drawing.Color.Black
        Me.cmdAktiveParalleleÄndern.BorderStyle = Resco.Controls.RescoBorderStyle.Classic3D
        Me.cmdAktiveParalleleÄndern.FocusedBackColor = System.Drawing.Color.Orange
        Me.cmdAktiveParalleleÄndern.Font = New System.Drawing.Font("Tahoma", 9!, System.Drawing.FontStyle.Regular)
        Me.cmdAktiveParalleleÄndern.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAktiveParalleleÄndern.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAktiveParalleleÄndern.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAktiveParalleleÄndern.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdAktiveParalleleÄndern.ImageAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft
        Me.cmdAktiveParalleleÄndern.Location = New System.Drawing.Point(149, 157)
        Me.cmdAktiveParalleleÄndern.Name = "cmdAktiveParalleleÄndern"
        Me.cmdAktiveParalleleÄndern.Rechtsklick_möglich = false
        Me.cmdAktiveParalleleÄndern.Size = New System.Drawing.Size(168, 45)
        Me.cmdAktiveParalleleÄndern.TabIndex = 127
        Me.cmdAktiveParalleleÄndern.TabStop = false
        Me.cmdAktiveParalleleÄndern.Text = "aktive Parallele: 0,000 m"
        Me.cmdAktiveParalleleÄndern.Visible = false
        Me.cmdAktiveParalleleÄndern.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'frmLinienerfassung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.AutoScroll = true
        Me.ClientSize = New System.Drawing.Size(320, 240)
        Me.ControlBox = false
        Me.Controls.Add(Me.cmdAktiveParalleleÄndern)
        Me.Controls.Add(Me.cmdAlsStandard)
        Me.Controls.Add(Me.cmdAGBogenfunktion)
        Me.Controls.Add(Me.cmdAGLinienfunktion)
        Me.Controls.Add(Me.cmdPNRAbschluss)
        Me.Controls.Add(Me.cmdPNRAnschluss)
        Me.Controls.Add(Me.cmdLinieLöschen)
        Me.Controls.Add(Me.Grid_Linienarten)
        Me.Controls.Add(Me.cmdLinieHinzu)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.DetailView_MideVo1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = true
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmLinienerfassung"
        Me.Text = "frmGPS_Messung_Punktverschub"
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdLinieHinzu, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdLinieLöschen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPNRAnschluss, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPNRAbschluss, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAGBogenfunktion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAGLinienfunktion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAlsStandard, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAktiveParalleleÄndern, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents DetailView_MideVo1 As DetailView_MideVo
    Friend WithEvents HeaderTitel As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdLinieHinzu As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents Grid_Linienarten As Resco.Controls.SmartGrid.SmartGrid
    Friend WithEvents Aktiv As Resco.Controls.SmartGrid.Column
    Friend WithEvents Linienart As Resco.Controls.SmartGrid.Column
    Friend WithEvents StyleTitel As Resco.Controls.SmartGrid.Style
    Friend WithEvents StyleText As Resco.Controls.SmartGrid.Style
    Friend WithEvents Item1 As Resco.Controls.DetailView.Item
    Friend WithEvents StyleText_Zentriert As Resco.Controls.SmartGrid.Style
    Friend WithEvents cmdLinieLöschen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdPNRAnschluss As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdPNRAbschluss As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents txtPNRAnschluss As ItemTextBox_MideVo
    Friend WithEvents txtPNRAbschluss As ItemTextBox_MideVo
    Friend WithEvents Item2 As Resco.Controls.DetailView.Item
    Friend WithEvents Item3 As Resco.Controls.DetailView.Item
    Friend WithEvents chkParallel As Resco.Controls.DetailView.ItemCheckBox
    Friend WithEvents txtParallel As ItemNumeric_MideVo
    Friend WithEvents Item7 As Resco.Controls.DetailView.Item
    Friend WithEvents Item4 As Resco.Controls.DetailView.Item
    Friend WithEvents HeaderMeter As Resco.Controls.DetailView.Item
    Friend WithEvents cmdAGBogenfunktion As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAGLinienfunktion As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAlsStandard As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAktiveParalleleÄndern As MideVo_Controls.ImageButton_MideVo
End Class
