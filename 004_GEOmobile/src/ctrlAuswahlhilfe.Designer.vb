<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlAuswahlhilfe
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctrlAuswahlhilfe))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo
        Me.SmartGrid1 = New Resco.Controls.SmartGrid.SmartGrid
        Me.Column0 = New Resco.Controls.SmartGrid.Column
        Me.Column1 = New Resco.Controls.SmartGrid.Column
        Me.Column2 = New Resco.Controls.SmartGrid.Column
        Me.Column3 = New Resco.Controls.SmartGrid.Column
        Me.Column4 = New Resco.Controls.SmartGrid.Column
        Me.VScrollBar1 = New Resco.Controls.ScrollBar.VScrollBar
        Me.ScrollBarButton1 = New Resco.Controls.ScrollBar.ScrollBarButton
        Me.ScrollBarThumb1 = New Resco.Controls.ScrollBar.ScrollBarThumb
        Me.Style1 = New Resco.Controls.SmartGrid.Style
        Me.Style2 = New Resco.Controls.SmartGrid.Style
        Me.chkSY_Kataster = New Resco.Controls.OutlookControls.ImageButton
        Me.chkSY_Topografie = New Resco.Controls.OutlookControls.ImageButton
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SmartGrid1.SuspendLayout()
        CType(Me.chkSY_Kataster, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSY_Topografie, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(245, 17)
        Me.Label1.Text = "Infotext"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.White
        Me.cmdOK.BorderColor = System.Drawing.Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdOK.ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.UpDown
        Me.cmdOK.FocusedBackColor = System.Drawing.Color.White
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Haken
        Me.cmdOK.ImageDefault = CType(resources.GetObject("cmdOK.ImageDefault"), System.Drawing.Image)
        Me.cmdOK.ImageVgaDefault = CType(resources.GetObject("cmdOK.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(193, 0)
        Me.cmdOK.MaxStretchImageSize = New System.Drawing.Size(18, 18)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Size = New System.Drawing.Size(25, 18)
        Me.cmdOK.TabIndex = 66
        Me.cmdOK.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = System.Drawing.Color.White
        Me.cmdAbbrechen.BorderColor = System.Drawing.Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
        Me.cmdAbbrechen.ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.UpDown
        Me.cmdAbbrechen.FocusedBackColor = System.Drawing.Color.White
        Me.cmdAbbrechen.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.WhiteSmoke, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(System.Drawing.Color.Gainsboro, System.Drawing.Color.Transparent, System.Drawing.Color.Transparent, System.Drawing.Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.Vertical)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Schließen
        Me.cmdAbbrechen.ImageDefault = CType(resources.GetObject("cmdAbbrechen.ImageDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.ImageVgaDefault = CType(resources.GetObject("cmdAbbrechen.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdAbbrechen.Location = New System.Drawing.Point(219, 0)
        Me.cmdAbbrechen.MaxStretchImageSize = New System.Drawing.Size(18, 18)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New System.Drawing.Size(25, 18)
        Me.cmdAbbrechen.TabIndex = 67
        Me.cmdAbbrechen.VistaButtonInflate = New System.Drawing.Size(-1, -1)
        '
        'SmartGrid1
        '
        Me.SmartGrid1.ColumnHeadersVisible = False
        Me.SmartGrid1.Columns.Add(Me.Column0)
        Me.SmartGrid1.Columns.Add(Me.Column1)
        Me.SmartGrid1.Columns.Add(Me.Column2)
        Me.SmartGrid1.Columns.Add(Me.Column3)
        Me.SmartGrid1.Columns.Add(Me.Column4)
        Me.SmartGrid1.Controls.Add(Me.VScrollBar1)
        Me.SmartGrid1.FullRowSelect = True
        Me.SmartGrid1.GridLineColor = System.Drawing.Color.Silver
        Me.SmartGrid1.GridLines = False
        Me.SmartGrid1.HeaderBackColor = System.Drawing.Color.WhiteSmoke
        Me.SmartGrid1.HeaderFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.SmartGrid1.HeaderVistaStyle = True
        Me.SmartGrid1.KeyNavigation = True
        Me.SmartGrid1.Location = New System.Drawing.Point(0, 18)
        Me.SmartGrid1.Name = "SmartGrid1"
        Me.SmartGrid1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.SmartGrid1.ScrollHeight = 15
        Me.SmartGrid1.ScrollWidth = 15
        Me.SmartGrid1.Size = New System.Drawing.Size(245, 70)
        Me.SmartGrid1.Styles.Add(Me.Style1)
        Me.SmartGrid1.Styles.Add(Me.Style2)
        Me.SmartGrid1.TabIndex = 69
        Me.SmartGrid1.Text = "SmartGrid1"
        Me.SmartGrid1.TouchScrolling = True
        Me.SmartGrid1.VScrollBar = Me.VScrollBar1
        '
        'Column0
        '
        Me.Column0.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        Me.Column0.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
        Me.Column0.CellEdit = Resco.Controls.SmartGrid.CellEditType.CheckBoxes
        Me.Column0.EditMode = Resco.Controls.SmartGrid.EditMode.ClickMode
        Me.Column0.GridLine = False
        Me.Column0.MinimumWidth = 0
        Me.Column0.Name = "Column0"
        Me.Column0.Width = 0
        '
        'Column1
        '
        Me.Column1.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        Me.Column1.AlternatingStyle = "Style1"
        Me.Column1.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.AllCells
        Me.Column1.HeaderText = "Spalte 1"
        Me.Column1.Name = "Column1"
        Me.Column1.SelectionStyle = "Style1"
        Me.Column1.Style = "Style1"
        Me.Column1.Width = 229
        '
        'Column2
        '
        Me.Column2.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        Me.Column2.AlternatingStyle = "Style2"
        Me.Column2.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
        Me.Column2.HeaderText = "Spalte 2"
        Me.Column2.MinimumWidth = 0
        Me.Column2.Name = "Column2"
        Me.Column2.SelectionStyle = "Style2"
        Me.Column2.Style = "Style2"
        Me.Column2.Width = 0
        '
        'Column3
        '
        Me.Column3.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        Me.Column3.AlternatingStyle = "Style2"
        Me.Column3.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
        Me.Column3.HeaderText = "Spalte 3"
        Me.Column3.MinimumWidth = 0
        Me.Column3.Name = "Column3"
        Me.Column3.SelectionStyle = "Style2"
        Me.Column3.Style = "Style2"
        Me.Column3.Width = 0
        '
        'Column4
        '
        Me.Column4.Alignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        Me.Column4.AlternatingStyle = "Style2"
        Me.Column4.AutoSizeColumnMode = Resco.Controls.SmartGrid.AutoSizeColumnMode.Fill
        Me.Column4.HeaderText = "Spalte 4"
        Me.Column4.MinimumWidth = 0
        Me.Column4.Name = "Column4"
        Me.Column4.SelectionStyle = "Style2"
        Me.Column4.Style = "Style2"
        Me.Column4.Width = 0
        '
        'VScrollBar1
        '
        Me.VScrollBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.VScrollBar1.DownButton = Me.ScrollBarButton1
        Me.VScrollBar1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.VScrollBar1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.VScrollBar1.LargeChange = 0
        Me.VScrollBar1.Location = New System.Drawing.Point(230, 0)
        Me.VScrollBar1.Maximum = 0
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(15, 70)
        Me.VScrollBar1.SmallChange = 0
        Me.VScrollBar1.TabIndex = 71
        Me.VScrollBar1.TabStop = False
        Me.VScrollBar1.Thumb = Me.ScrollBarThumb1
        Me.VScrollBar1.UpButton = Me.ScrollBarButton1
        '
        'ScrollBarButton1
        '
        Me.ScrollBarButton1.Color = System.Drawing.Color.Silver
        '
        'ScrollBarThumb1
        '
        Me.ScrollBarThumb1.Color = System.Drawing.Color.Silver
        '
        'Style1
        '
        Me.Style1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Style1.Name = "Style1"
        Me.Style1.TextAlignment = Resco.Controls.SmartGrid.Alignment.MiddleCenter
        '
        'Style2
        '
        Me.Style2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular)
        Me.Style2.Name = "Style2"
        Me.Style2.TextAlignment = Resco.Controls.SmartGrid.Alignment.MiddleLeft
        '
        'chkSY_Kataster
        '
        Me.chkSY_Kataster.BorderSize = 2
        Me.chkSY_Kataster.BorderStyle = Resco.Controls.RescoBorderStyle.SingleFixed3D
        Me.chkSY_Kataster.ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.PushPull
        Me.chkSY_Kataster.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular)
        Me.chkSY_Kataster.Location = New System.Drawing.Point(121, 0)
        Me.chkSY_Kataster.Name = "chkSY_Kataster"
        Me.chkSY_Kataster.PressedBackColor = System.Drawing.Color.DarkOrange
        Me.chkSY_Kataster.PressedBorderColor = System.Drawing.Color.Red
        Me.chkSY_Kataster.PressedForeColor = System.Drawing.Color.Black
        Me.chkSY_Kataster.Size = New System.Drawing.Size(25, 18)
        Me.chkSY_Kataster.TabIndex = 74
        Me.chkSY_Kataster.Text = "Kat"
        '
        'chkSY_Topografie
        '
        Me.chkSY_Topografie.BorderSize = 2
        Me.chkSY_Topografie.BorderStyle = Resco.Controls.RescoBorderStyle.SingleFixed3D
        Me.chkSY_Topografie.ButtonStyle = Resco.Controls.OutlookControls.ImageButton.ButtonType.PushPull
        Me.chkSY_Topografie.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular)
        Me.chkSY_Topografie.Location = New System.Drawing.Point(151, 0)
        Me.chkSY_Topografie.Name = "chkSY_Topografie"
        Me.chkSY_Topografie.PressedBackColor = System.Drawing.Color.DarkOrange
        Me.chkSY_Topografie.PressedBorderColor = System.Drawing.Color.Red
        Me.chkSY_Topografie.PressedForeColor = System.Drawing.Color.Black
        Me.chkSY_Topografie.Size = New System.Drawing.Size(25, 18)
        Me.chkSY_Topografie.TabIndex = 75
        Me.chkSY_Topografie.Text = "Top"
        '
        'ctrlAuswahlhilfe
        '
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.chkSY_Topografie)
        Me.Controls.Add(Me.chkSY_Kataster)
        Me.Controls.Add(Me.SmartGrid1)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctrlAuswahlhilfe"
        Me.Size = New System.Drawing.Size(245, 88)
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SmartGrid1.ResumeLayout(False)
        CType(Me.chkSY_Kataster, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSY_Topografie, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdOK As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents cmdAbbrechen As MideVo_Controls.ImageButton_MideVo
    Friend WithEvents SmartGrid1 As Resco.Controls.SmartGrid.SmartGrid
    Friend WithEvents Column1 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Column2 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Column3 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Column4 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Column0 As Resco.Controls.SmartGrid.Column
    Friend WithEvents Style1 As Resco.Controls.SmartGrid.Style
    Friend WithEvents Style2 As Resco.Controls.SmartGrid.Style
    Friend WithEvents VScrollBar1 As Resco.Controls.ScrollBar.VScrollBar
    Friend WithEvents ScrollBarButton1 As Resco.Controls.ScrollBar.ScrollBarButton
    Friend WithEvents ScrollBarThumb1 As Resco.Controls.ScrollBar.ScrollBarThumb
    Friend WithEvents chkSY_Kataster As Resco.Controls.OutlookControls.ImageButton
    Friend WithEvents chkSY_Topografie As Resco.Controls.OutlookControls.ImageButton

End Class
