Partial Class frmTastatur
    Inherits MideVo_Controls.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim KeyboardLayout10 As Resco.Controls.Keyboard.Layout = New Resco.Controls.Keyboard.Layout()
        Dim KeyboardLayout20 As Resco.Controls.Keyboard.Layout = New Resco.Controls.Keyboard.Layout()
        Dim KeyboardLayout30 As Resco.Controls.Keyboard.Layout = New Resco.Controls.Keyboard.Layout()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTastatur))
        Me.KeyDescriptor47_SHIFT = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor20 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor21 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor19 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor22 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor23 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor24 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor25 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor26 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor27 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor28 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor29 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor30 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor31 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor32 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor33 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor34 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor35 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor36 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor37 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor38 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor39 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor40 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor41 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor42 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor43 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor44 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor45 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor46 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor78 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor79 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor80 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor81 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor1 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor2 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor3 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor4 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor5 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor6 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor7 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor8 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor9 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor10 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor11_NumericPunkt = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor12_NumericPlus = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor13_NumericMinus = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor14_NumericGleich = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor17_NumericKlammerAuf = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor15_NumericKlammerZu = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor16 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor18_NumericLeertaste = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor47 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor48 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor49 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor50 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor51 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor52 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor53 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor54 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor55 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor56 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor57 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor61 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor62 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor58 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor59 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor60 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor63 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor64 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor65 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor66 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor67 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor68 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor69 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor70 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor71 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor72 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor73 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor74 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor75 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor76 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.KeyDescriptor77 = New Resco.Controls.Keyboard.KeyDescriptor()
        Me.DetailView_MideVo1 = New GEO_mobile.DetailView_MideVo()
        Me.Item1 = New Resco.Controls.DetailView.Item()
        Me.txtEingabe = New Resco.Controls.DetailView.ItemTextBox()
        Me.txtEingabe_Numerisch = New Resco.Controls.DetailView.ItemNumeric()
        Me.CustomKeyboard_1 = New Resco.Controls.Keyboard.CustomKeyboard()
        Me.cmdOK = New MideVo_Controls.ImageButton_MideVo()
        Me.cmdAbbrechen = New MideVo_Controls.ImageButton_MideVo()
        Me.TabControl1 = New Resco.Controls.CommonControls.TabControl()
        Me.TabPage1 = New Resco.Controls.CommonControls.TabPage()
        Me.TabPage2 = New Resco.Controls.CommonControls.TabPage()
        Me.TabPage3 = New Resco.Controls.CommonControls.TabPage()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.cmdLeeren = New MideVo_Controls.ImageButton_MideVo()
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        CType(Me.cmdLeeren, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'KeyDescriptor47_SHIFT
        '
        Me.KeyDescriptor47_SHIFT.BackColor = Color.GreenYellow
        Me.KeyDescriptor47_SHIFT.Bounds = New Rectangle(250, 0, 70, 40)
        Me.KeyDescriptor47_SHIFT.Font = New Font("Arial", 9.0!, FontStyle.Bold)
        Me.KeyDescriptor47_SHIFT.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor47_SHIFT.Keys = System.Windows.Forms.Keys.Shift
        Me.KeyDescriptor47_SHIFT.KeyText = "Shift"
        Me.KeyDescriptor47_SHIFT.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor47_SHIFT.Name = "KeyDescriptor29"
        Me.KeyDescriptor47_SHIFT.Text = "Umschalt"
        Me.KeyDescriptor47_SHIFT.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor20
        '
        Me.KeyDescriptor20.BackColor = Color.Salmon
        Me.KeyDescriptor20.Bounds = New Rectangle(250, 40, 70, 40)
        Me.KeyDescriptor20.Font = New Font("Arial", 9.0!, FontStyle.Bold)
        Me.KeyDescriptor20.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.IndianRed, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor20.Keys = System.Windows.Forms.Keys.Back
        Me.KeyDescriptor20.KeyText = "Back"
        Me.KeyDescriptor20.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor20.Name = "KeyDescriptor2"
        Me.KeyDescriptor20.Text = "Backspace"
        Me.KeyDescriptor20.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor21
        '
        Me.KeyDescriptor21.BackColor = Color.LightSkyBlue
        Me.KeyDescriptor21.Bounds = New Rectangle(250, 80, 70, 40)
        Me.KeyDescriptor21.Font = New Font("Arial", 9.0!, FontStyle.Bold)
        Me.KeyDescriptor21.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.SteelBlue, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor21.Keys = System.Windows.Forms.Keys.Space
        Me.KeyDescriptor21.KeyText = "Space"
        Me.KeyDescriptor21.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor21.Name = "KeyDescriptor3"
        Me.KeyDescriptor21.Text = "Leertaste"
        Me.KeyDescriptor21.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor19
        '
        Me.KeyDescriptor19.BackColor = Color.Black
        Me.KeyDescriptor19.Bounds = New Rectangle(0, 0, 25, 40)
        Me.KeyDescriptor19.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor19.ForeColor = Color.White
        Me.KeyDescriptor19.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor19.Keys = System.Windows.Forms.Keys.A
        Me.KeyDescriptor19.KeyText = "A"
        Me.KeyDescriptor19.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor19.Name = "KeyDescriptor1"
        Me.KeyDescriptor19.SelectedBackColor = Color.Orange
        Me.KeyDescriptor19.SelectedForeColor = Color.Red
        Me.KeyDescriptor19.Text = "A"
        Me.KeyDescriptor19.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor22
        '
        Me.KeyDescriptor22.BackColor = Color.Black
        Me.KeyDescriptor22.Bounds = New Rectangle(25, 0, 25, 40)
        Me.KeyDescriptor22.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor22.ForeColor = Color.White
        Me.KeyDescriptor22.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor22.Keys = System.Windows.Forms.Keys.B
        Me.KeyDescriptor22.KeyText = "B"
        Me.KeyDescriptor22.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor22.Name = "KeyDescriptor4"
        Me.KeyDescriptor22.SelectedBackColor = Color.Orange
        Me.KeyDescriptor22.SelectedForeColor = Color.Red
        Me.KeyDescriptor22.Text = "B"
        Me.KeyDescriptor22.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor23
        '
        Me.KeyDescriptor23.BackColor = Color.Black
        Me.KeyDescriptor23.Bounds = New Rectangle(50, 0, 25, 40)
        Me.KeyDescriptor23.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor23.ForeColor = Color.White
        Me.KeyDescriptor23.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor23.Keys = System.Windows.Forms.Keys.C
        Me.KeyDescriptor23.KeyText = "C"
        Me.KeyDescriptor23.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor23.Name = "KeyDescriptor5"
        Me.KeyDescriptor23.SelectedBackColor = Color.Orange
        Me.KeyDescriptor23.SelectedForeColor = Color.Red
        Me.KeyDescriptor23.Text = "C"
        Me.KeyDescriptor23.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor24
        '
        Me.KeyDescriptor24.BackColor = Color.Black
        Me.KeyDescriptor24.Bounds = New Rectangle(75, 0, 25, 40)
        Me.KeyDescriptor24.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor24.ForeColor = Color.White
        Me.KeyDescriptor24.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor24.Keys = System.Windows.Forms.Keys.D
        Me.KeyDescriptor24.KeyText = "D"
        Me.KeyDescriptor24.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor24.Name = "KeyDescriptor6"
        Me.KeyDescriptor24.SelectedBackColor = Color.Orange
        Me.KeyDescriptor24.SelectedForeColor = Color.Red
        Me.KeyDescriptor24.Text = "D"
        Me.KeyDescriptor24.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor25
        '
        Me.KeyDescriptor25.BackColor = Color.Black
        Me.KeyDescriptor25.Bounds = New Rectangle(100, 0, 25, 40)
        Me.KeyDescriptor25.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor25.ForeColor = Color.White
        Me.KeyDescriptor25.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor25.Keys = System.Windows.Forms.Keys.E
        Me.KeyDescriptor25.KeyText = "E"
        Me.KeyDescriptor25.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor25.Name = "KeyDescriptor7"
        Me.KeyDescriptor25.SelectedBackColor = Color.Orange
        Me.KeyDescriptor25.SelectedForeColor = Color.Red
        Me.KeyDescriptor25.Text = "E"
        Me.KeyDescriptor25.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor26
        '
        Me.KeyDescriptor26.BackColor = Color.Black
        Me.KeyDescriptor26.Bounds = New Rectangle(125, 0, 25, 40)
        Me.KeyDescriptor26.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor26.ForeColor = Color.White
        Me.KeyDescriptor26.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor26.Keys = System.Windows.Forms.Keys.F
        Me.KeyDescriptor26.KeyText = "F"
        Me.KeyDescriptor26.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor26.Name = "KeyDescriptor8"
        Me.KeyDescriptor26.SelectedBackColor = Color.Orange
        Me.KeyDescriptor26.SelectedForeColor = Color.Red
        Me.KeyDescriptor26.Text = "F"
        Me.KeyDescriptor26.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor27
        '
        Me.KeyDescriptor27.BackColor = Color.Black
        Me.KeyDescriptor27.Bounds = New Rectangle(150, 0, 25, 40)
        Me.KeyDescriptor27.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor27.ForeColor = Color.White
        Me.KeyDescriptor27.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor27.Keys = System.Windows.Forms.Keys.G
        Me.KeyDescriptor27.KeyText = "G"
        Me.KeyDescriptor27.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor27.Name = "KeyDescriptor9"
        Me.KeyDescriptor27.SelectedBackColor = Color.Orange
        Me.KeyDescriptor27.SelectedForeColor = Color.Red
        Me.KeyDescriptor27.Text = "G"
        Me.KeyDescriptor27.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor28
        '
        Me.KeyDescriptor28.BackColor = Color.Black
        Me.KeyDescriptor28.Bounds = New Rectangle(175, 0, 25, 40)
        Me.KeyDescriptor28.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor28.ForeColor = Color.White
        Me.KeyDescriptor28.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor28.Keys = System.Windows.Forms.Keys.H
        Me.KeyDescriptor28.KeyText = "H"
        Me.KeyDescriptor28.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor28.Name = "KeyDescriptor10"
        Me.KeyDescriptor28.SelectedBackColor = Color.Orange
        Me.KeyDescriptor28.SelectedForeColor = Color.Red
        Me.KeyDescriptor28.Text = "H"
        Me.KeyDescriptor28.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor29
        '
        Me.KeyDescriptor29.BackColor = Color.Black
        Me.KeyDescriptor29.Bounds = New Rectangle(200, 0, 25, 40)
        Me.KeyDescriptor29.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor29.ForeColor = Color.White
        Me.KeyDescriptor29.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor29.Keys = System.Windows.Forms.Keys.I
        Me.KeyDescriptor29.KeyText = "I"
        Me.KeyDescriptor29.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor29.Name = "KeyDescriptor11"
        Me.KeyDescriptor29.SelectedBackColor = Color.Orange
        Me.KeyDescriptor29.SelectedForeColor = Color.Red
        Me.KeyDescriptor29.Text = "I"
        Me.KeyDescriptor29.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor30
        '
        Me.KeyDescriptor30.BackColor = Color.Black
        Me.KeyDescriptor30.Bounds = New Rectangle(0, 40, 25, 40)
        Me.KeyDescriptor30.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor30.ForeColor = Color.White
        Me.KeyDescriptor30.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor30.Keys = System.Windows.Forms.Keys.J
        Me.KeyDescriptor30.KeyText = "J"
        Me.KeyDescriptor30.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor30.Name = "KeyDescriptor12"
        Me.KeyDescriptor30.SelectedBackColor = Color.Orange
        Me.KeyDescriptor30.SelectedForeColor = Color.Red
        Me.KeyDescriptor30.Text = "J"
        Me.KeyDescriptor30.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor31
        '
        Me.KeyDescriptor31.BackColor = Color.Black
        Me.KeyDescriptor31.Bounds = New Rectangle(25, 40, 25, 40)
        Me.KeyDescriptor31.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor31.ForeColor = Color.White
        Me.KeyDescriptor31.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor31.Keys = System.Windows.Forms.Keys.K
        Me.KeyDescriptor31.KeyText = "K"
        Me.KeyDescriptor31.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor31.Name = "KeyDescriptor13"
        Me.KeyDescriptor31.SelectedBackColor = Color.Orange
        Me.KeyDescriptor31.SelectedForeColor = Color.Red
        Me.KeyDescriptor31.Text = "K"
        Me.KeyDescriptor31.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor32
        '
        Me.KeyDescriptor32.BackColor = Color.Black
        Me.KeyDescriptor32.Bounds = New Rectangle(50, 40, 25, 40)
        Me.KeyDescriptor32.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor32.ForeColor = Color.White
        Me.KeyDescriptor32.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor32.Keys = System.Windows.Forms.Keys.L
        Me.KeyDescriptor32.KeyText = "L"
        Me.KeyDescriptor32.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor32.Name = "KeyDescriptor14"
        Me.KeyDescriptor32.SelectedBackColor = Color.Orange
        Me.KeyDescriptor32.SelectedForeColor = Color.Red
        Me.KeyDescriptor32.Text = "L"
        Me.KeyDescriptor32.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor33
        '
        Me.KeyDescriptor33.BackColor = Color.Black
        Me.KeyDescriptor33.Bounds = New Rectangle(75, 40, 25, 40)
        Me.KeyDescriptor33.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor33.ForeColor = Color.White
        Me.KeyDescriptor33.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor33.Keys = System.Windows.Forms.Keys.M
        Me.KeyDescriptor33.KeyText = "M"
        Me.KeyDescriptor33.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor33.Name = "KeyDescriptor15"
        Me.KeyDescriptor33.SelectedBackColor = Color.Orange
        Me.KeyDescriptor33.SelectedForeColor = Color.Red
        Me.KeyDescriptor33.Text = "M"
        Me.KeyDescriptor33.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor34
        '
        Me.KeyDescriptor34.BackColor = Color.Black
        Me.KeyDescriptor34.Bounds = New Rectangle(100, 40, 25, 40)
        Me.KeyDescriptor34.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor34.ForeColor = Color.White
        Me.KeyDescriptor34.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor34.Keys = System.Windows.Forms.Keys.N
        Me.KeyDescriptor34.KeyText = "N"
        Me.KeyDescriptor34.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor34.Name = "KeyDescriptor16"
        Me.KeyDescriptor34.SelectedBackColor = Color.Orange
        Me.KeyDescriptor34.SelectedForeColor = Color.Red
        Me.KeyDescriptor34.Text = "N"
        Me.KeyDescriptor34.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor35
        '
        Me.KeyDescriptor35.BackColor = Color.Black
        Me.KeyDescriptor35.Bounds = New Rectangle(125, 40, 25, 40)
        Me.KeyDescriptor35.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor35.ForeColor = Color.White
        Me.KeyDescriptor35.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor35.Keys = System.Windows.Forms.Keys.O
        Me.KeyDescriptor35.KeyText = "O"
        Me.KeyDescriptor35.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor35.Name = "KeyDescriptor17"
        Me.KeyDescriptor35.SelectedBackColor = Color.Orange
        Me.KeyDescriptor35.SelectedForeColor = Color.Red
        Me.KeyDescriptor35.Text = "O"
        Me.KeyDescriptor35.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor36
        '
        Me.KeyDescriptor36.BackColor = Color.Black
        Me.KeyDescriptor36.Bounds = New Rectangle(150, 40, 25, 40)
        Me.KeyDescriptor36.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor36.ForeColor = Color.White
        Me.KeyDescriptor36.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor36.Keys = System.Windows.Forms.Keys.P
        Me.KeyDescriptor36.KeyText = "P"
        Me.KeyDescriptor36.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor36.Name = "KeyDescriptor18"
        Me.KeyDescriptor36.SelectedBackColor = Color.Orange
        Me.KeyDescriptor36.SelectedForeColor = Color.Red
        Me.KeyDescriptor36.Text = "P"
        Me.KeyDescriptor36.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor37
        '
        Me.KeyDescriptor37.BackColor = Color.Black
        Me.KeyDescriptor37.Bounds = New Rectangle(175, 40, 25, 40)
        Me.KeyDescriptor37.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor37.ForeColor = Color.White
        Me.KeyDescriptor37.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor37.Keys = System.Windows.Forms.Keys.Q
        Me.KeyDescriptor37.KeyText = "Q"
        Me.KeyDescriptor37.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor37.Name = "KeyDescriptor19"
        Me.KeyDescriptor37.SelectedBackColor = Color.Orange
        Me.KeyDescriptor37.SelectedForeColor = Color.Red
        Me.KeyDescriptor37.Text = "Q"
        Me.KeyDescriptor37.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor38
        '
        Me.KeyDescriptor38.BackColor = Color.Black
        Me.KeyDescriptor38.Bounds = New Rectangle(200, 40, 25, 40)
        Me.KeyDescriptor38.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor38.ForeColor = Color.White
        Me.KeyDescriptor38.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor38.Keys = System.Windows.Forms.Keys.R
        Me.KeyDescriptor38.KeyText = "R"
        Me.KeyDescriptor38.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor38.Name = "KeyDescriptor20"
        Me.KeyDescriptor38.SelectedBackColor = Color.Orange
        Me.KeyDescriptor38.SelectedForeColor = Color.Red
        Me.KeyDescriptor38.Text = "R"
        Me.KeyDescriptor38.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor39
        '
        Me.KeyDescriptor39.BackColor = Color.Black
        Me.KeyDescriptor39.Bounds = New Rectangle(0, 80, 25, 40)
        Me.KeyDescriptor39.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor39.ForeColor = Color.White
        Me.KeyDescriptor39.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor39.Keys = System.Windows.Forms.Keys.S
        Me.KeyDescriptor39.KeyText = "S"
        Me.KeyDescriptor39.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor39.Name = "KeyDescriptor21"
        Me.KeyDescriptor39.SelectedBackColor = Color.Orange
        Me.KeyDescriptor39.SelectedForeColor = Color.Red
        Me.KeyDescriptor39.Text = "S"
        Me.KeyDescriptor39.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor40
        '
        Me.KeyDescriptor40.BackColor = Color.Black
        Me.KeyDescriptor40.Bounds = New Rectangle(25, 80, 25, 40)
        Me.KeyDescriptor40.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor40.ForeColor = Color.White
        Me.KeyDescriptor40.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor40.Keys = System.Windows.Forms.Keys.T
        Me.KeyDescriptor40.KeyText = "T"
        Me.KeyDescriptor40.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor40.Name = "KeyDescriptor22"
        Me.KeyDescriptor40.SelectedBackColor = Color.Orange
        Me.KeyDescriptor40.SelectedForeColor = Color.Red
        Me.KeyDescriptor40.Text = "T"
        Me.KeyDescriptor40.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor41
        '
        Me.KeyDescriptor41.BackColor = Color.Black
        Me.KeyDescriptor41.Bounds = New Rectangle(50, 80, 25, 40)
        Me.KeyDescriptor41.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor41.ForeColor = Color.White
        Me.KeyDescriptor41.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor41.Keys = System.Windows.Forms.Keys.U
        Me.KeyDescriptor41.KeyText = "U"
        Me.KeyDescriptor41.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor41.Name = "KeyDescriptor23"
        Me.KeyDescriptor41.SelectedBackColor = Color.Orange
        Me.KeyDescriptor41.SelectedForeColor = Color.Red
        Me.KeyDescriptor41.Text = "U"
        Me.KeyDescriptor41.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor42
        '
        Me.KeyDescriptor42.BackColor = Color.Black
        Me.KeyDescriptor42.Bounds = New Rectangle(75, 80, 25, 40)
        Me.KeyDescriptor42.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor42.ForeColor = Color.White
        Me.KeyDescriptor42.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor42.Keys = System.Windows.Forms.Keys.V
        Me.KeyDescriptor42.KeyText = "V"
        Me.KeyDescriptor42.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor42.Name = "KeyDescriptor24"
        Me.KeyDescriptor42.SelectedBackColor = Color.Orange
        Me.KeyDescriptor42.SelectedForeColor = Color.Red
        Me.KeyDescriptor42.Text = "V"
        Me.KeyDescriptor42.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor43
        '
        Me.KeyDescriptor43.BackColor = Color.Black
        Me.KeyDescriptor43.Bounds = New Rectangle(100, 80, 25, 40)
        Me.KeyDescriptor43.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor43.ForeColor = Color.White
        Me.KeyDescriptor43.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor43.Keys = System.Windows.Forms.Keys.W
        Me.KeyDescriptor43.KeyText = "W"
        Me.KeyDescriptor43.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor43.Name = "KeyDescriptor25"
        Me.KeyDescriptor43.SelectedBackColor = Color.Orange
        Me.KeyDescriptor43.SelectedForeColor = Color.Red
        Me.KeyDescriptor43.Text = "W"
        Me.KeyDescriptor43.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor44
        '
        Me.KeyDescriptor44.BackColor = Color.Black
        Me.KeyDescriptor44.Bounds = New Rectangle(125, 80, 25, 40)
        Me.KeyDescriptor44.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor44.ForeColor = Color.White
        Me.KeyDescriptor44.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor44.Keys = System.Windows.Forms.Keys.X
        Me.KeyDescriptor44.KeyText = "X"
        Me.KeyDescriptor44.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor44.Name = "KeyDescriptor26"
        Me.KeyDescriptor44.SelectedBackColor = Color.Orange
        Me.KeyDescriptor44.SelectedForeColor = Color.Red
        Me.KeyDescriptor44.Text = "X"
        Me.KeyDescriptor44.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor45
        '
        Me.KeyDescriptor45.BackColor = Color.Black
        Me.KeyDescriptor45.Bounds = New Rectangle(150, 80, 25, 40)
        Me.KeyDescriptor45.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor45.ForeColor = Color.White
        Me.KeyDescriptor45.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor45.Keys = System.Windows.Forms.Keys.Y
        Me.KeyDescriptor45.KeyText = "Y"
        Me.KeyDescriptor45.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor45.Name = "KeyDescriptor27"
        Me.KeyDescriptor45.SelectedBackColor = Color.Orange
        Me.KeyDescriptor45.SelectedForeColor = Color.Red
        Me.KeyDescriptor45.Text = "Y"
        Me.KeyDescriptor45.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor46
        '
        Me.KeyDescriptor46.BackColor = Color.Black
        Me.KeyDescriptor46.Bounds = New Rectangle(175, 80, 25, 40)
        Me.KeyDescriptor46.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor46.ForeColor = Color.White
        Me.KeyDescriptor46.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor46.Keys = System.Windows.Forms.Keys.Z
        Me.KeyDescriptor46.KeyText = "Z"
        Me.KeyDescriptor46.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor46.Name = "KeyDescriptor28"
        Me.KeyDescriptor46.SelectedBackColor = Color.Orange
        Me.KeyDescriptor46.SelectedForeColor = Color.Red
        Me.KeyDescriptor46.Text = "Z"
        Me.KeyDescriptor46.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor78
        '
        Me.KeyDescriptor78.BackColor = Color.Black
        Me.KeyDescriptor78.Bounds = New Rectangle(200, 80, 25, 40)
        Me.KeyDescriptor78.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor78.ForeColor = Color.White
        Me.KeyDescriptor78.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor78.KeyText = "ß"
        Me.KeyDescriptor78.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor78.Name = "KeyDescriptor1"
        Me.KeyDescriptor78.SelectedBackColor = Color.Orange
        Me.KeyDescriptor78.SelectedForeColor = Color.Red
        Me.KeyDescriptor78.Text = "ß"
        Me.KeyDescriptor78.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor79
        '
        Me.KeyDescriptor79.BackColor = Color.Black
        Me.KeyDescriptor79.Bounds = New Rectangle(225, 0, 25, 40)
        Me.KeyDescriptor79.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor79.ForeColor = Color.White
        Me.KeyDescriptor79.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor79.KeyText = "Ä"
        Me.KeyDescriptor79.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor79.Name = "KeyDescriptor2"
        Me.KeyDescriptor79.SelectedBackColor = Color.Orange
        Me.KeyDescriptor79.SelectedForeColor = Color.Red
        Me.KeyDescriptor79.Text = "Ä"
        Me.KeyDescriptor79.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor80
        '
        Me.KeyDescriptor80.BackColor = Color.Black
        Me.KeyDescriptor80.Bounds = New Rectangle(225, 40, 25, 40)
        Me.KeyDescriptor80.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor80.ForeColor = Color.White
        Me.KeyDescriptor80.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor80.KeyText = "Ö"
        Me.KeyDescriptor80.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor80.Name = "KeyDescriptor3"
        Me.KeyDescriptor80.SelectedBackColor = Color.Orange
        Me.KeyDescriptor80.SelectedForeColor = Color.Red
        Me.KeyDescriptor80.Text = "Ö"
        Me.KeyDescriptor80.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor81
        '
        Me.KeyDescriptor81.BackColor = Color.Black
        Me.KeyDescriptor81.Bounds = New Rectangle(225, 80, 25, 40)
        Me.KeyDescriptor81.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor81.ForeColor = Color.White
        Me.KeyDescriptor81.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor81.KeyText = "Ü"
        Me.KeyDescriptor81.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor81.Name = "KeyDescriptor4"
        Me.KeyDescriptor81.SelectedBackColor = Color.Orange
        Me.KeyDescriptor81.SelectedForeColor = Color.Red
        Me.KeyDescriptor81.Text = "Ü"
        Me.KeyDescriptor81.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor1
        '
        Me.KeyDescriptor1.BackColor = Color.Black
        Me.KeyDescriptor1.Bounds = New Rectangle(0, 60, 60, 30)
        Me.KeyDescriptor1.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor1.ForeColor = Color.White
        Me.KeyDescriptor1.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor1.Keys = System.Windows.Forms.Keys.D1
        Me.KeyDescriptor1.KeyText = "1"
        Me.KeyDescriptor1.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor1.SelectedBackColor = Color.Orange
        Me.KeyDescriptor1.SelectedForeColor = Color.Red
        Me.KeyDescriptor1.Text = "1"
        Me.KeyDescriptor1.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor2
        '
        Me.KeyDescriptor2.BackColor = Color.Black
        Me.KeyDescriptor2.Bounds = New Rectangle(60, 60, 60, 30)
        Me.KeyDescriptor2.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor2.ForeColor = Color.White
        Me.KeyDescriptor2.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor2.Keys = System.Windows.Forms.Keys.D2
        Me.KeyDescriptor2.KeyText = "2"
        Me.KeyDescriptor2.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor2.SelectedBackColor = Color.Orange
        Me.KeyDescriptor2.SelectedForeColor = Color.Red
        Me.KeyDescriptor2.Text = "2"
        Me.KeyDescriptor2.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor3
        '
        Me.KeyDescriptor3.BackColor = Color.Black
        Me.KeyDescriptor3.Bounds = New Rectangle(120, 60, 60, 30)
        Me.KeyDescriptor3.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor3.ForeColor = Color.White
        Me.KeyDescriptor3.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor3.Keys = System.Windows.Forms.Keys.D3
        Me.KeyDescriptor3.KeyText = "3"
        Me.KeyDescriptor3.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor3.SelectedBackColor = Color.Orange
        Me.KeyDescriptor3.SelectedForeColor = Color.Red
        Me.KeyDescriptor3.Text = "3"
        Me.KeyDescriptor3.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor4
        '
        Me.KeyDescriptor4.BackColor = Color.Black
        Me.KeyDescriptor4.Bounds = New Rectangle(0, 30, 60, 30)
        Me.KeyDescriptor4.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor4.ForeColor = Color.White
        Me.KeyDescriptor4.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor4.Keys = System.Windows.Forms.Keys.D4
        Me.KeyDescriptor4.KeyText = "4"
        Me.KeyDescriptor4.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor4.SelectedBackColor = Color.Orange
        Me.KeyDescriptor4.SelectedForeColor = Color.Red
        Me.KeyDescriptor4.Text = "4"
        Me.KeyDescriptor4.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor5
        '
        Me.KeyDescriptor5.BackColor = Color.Black
        Me.KeyDescriptor5.Bounds = New Rectangle(60, 30, 60, 30)
        Me.KeyDescriptor5.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor5.ForeColor = Color.White
        Me.KeyDescriptor5.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor5.Keys = System.Windows.Forms.Keys.D5
        Me.KeyDescriptor5.KeyText = "5"
        Me.KeyDescriptor5.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor5.Name = "KeyDescriptor5"
        Me.KeyDescriptor5.SelectedBackColor = Color.Orange
        Me.KeyDescriptor5.SelectedForeColor = Color.Red
        Me.KeyDescriptor5.Text = "5"
        Me.KeyDescriptor5.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor6
        '
        Me.KeyDescriptor6.BackColor = Color.Black
        Me.KeyDescriptor6.Bounds = New Rectangle(120, 30, 60, 30)
        Me.KeyDescriptor6.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor6.ForeColor = Color.White
        Me.KeyDescriptor6.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor6.Keys = System.Windows.Forms.Keys.D6
        Me.KeyDescriptor6.KeyText = "6"
        Me.KeyDescriptor6.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor6.SelectedBackColor = Color.Orange
        Me.KeyDescriptor6.SelectedForeColor = Color.Red
        Me.KeyDescriptor6.Text = "6"
        Me.KeyDescriptor6.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor7
        '
        Me.KeyDescriptor7.BackColor = Color.Black
        Me.KeyDescriptor7.Bounds = New Rectangle(0, 0, 60, 30)
        Me.KeyDescriptor7.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor7.ForeColor = Color.White
        Me.KeyDescriptor7.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor7.Keys = System.Windows.Forms.Keys.D7
        Me.KeyDescriptor7.KeyText = "7"
        Me.KeyDescriptor7.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor7.SelectedBackColor = Color.Orange
        Me.KeyDescriptor7.SelectedForeColor = Color.Red
        Me.KeyDescriptor7.Text = "7"
        Me.KeyDescriptor7.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor8
        '
        Me.KeyDescriptor8.BackColor = Color.Black
        Me.KeyDescriptor8.Bounds = New Rectangle(60, 0, 60, 30)
        Me.KeyDescriptor8.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor8.ForeColor = Color.White
        Me.KeyDescriptor8.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor8.Keys = System.Windows.Forms.Keys.D8
        Me.KeyDescriptor8.KeyText = "8"
        Me.KeyDescriptor8.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor8.SelectedBackColor = Color.Orange
        Me.KeyDescriptor8.SelectedForeColor = Color.Red
        Me.KeyDescriptor8.Text = "8"
        Me.KeyDescriptor8.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor9
        '
        Me.KeyDescriptor9.BackColor = Color.Black
        Me.KeyDescriptor9.Bounds = New Rectangle(120, 0, 60, 30)
        Me.KeyDescriptor9.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor9.ForeColor = Color.White
        Me.KeyDescriptor9.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor9.Keys = System.Windows.Forms.Keys.D9
        Me.KeyDescriptor9.KeyText = "9"
        Me.KeyDescriptor9.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor9.SelectedBackColor = Color.Orange
        Me.KeyDescriptor9.SelectedForeColor = Color.Red
        Me.KeyDescriptor9.Text = "9"
        Me.KeyDescriptor9.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor10
        '
        Me.KeyDescriptor10.BackColor = Color.Black
        Me.KeyDescriptor10.Bounds = New Rectangle(0, 90, 120, 30)
        Me.KeyDescriptor10.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor10.ForeColor = Color.White
        Me.KeyDescriptor10.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor10.Keys = System.Windows.Forms.Keys.D0
        Me.KeyDescriptor10.KeyText = "0"
        Me.KeyDescriptor10.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor10.Name = "KeyDescriptor10"
        Me.KeyDescriptor10.SelectedBackColor = Color.Orange
        Me.KeyDescriptor10.SelectedForeColor = Color.Red
        Me.KeyDescriptor10.Text = "0"
        Me.KeyDescriptor10.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor11_NumericPunkt
        '
        Me.KeyDescriptor11_NumericPunkt.BackColor = Color.Black
        Me.KeyDescriptor11_NumericPunkt.Bounds = New Rectangle(120, 90, 60, 30)
        Me.KeyDescriptor11_NumericPunkt.Font = New Font("Tahoma", 18.0!, FontStyle.Bold)
        Me.KeyDescriptor11_NumericPunkt.ForeColor = Color.White
        Me.KeyDescriptor11_NumericPunkt.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor11_NumericPunkt.KeyText = ","
        Me.KeyDescriptor11_NumericPunkt.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor11_NumericPunkt.SelectedBackColor = Color.Orange
        Me.KeyDescriptor11_NumericPunkt.SelectedForeColor = Color.Red
        Me.KeyDescriptor11_NumericPunkt.Text = ","
        Me.KeyDescriptor11_NumericPunkt.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor12_NumericPlus
        '
        Me.KeyDescriptor12_NumericPlus.BackColor = Color.LawnGreen
        Me.KeyDescriptor12_NumericPlus.Bounds = New Rectangle(180, 0, 45, 40)
        Me.KeyDescriptor12_NumericPlus.Font = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.KeyDescriptor12_NumericPlus.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor12_NumericPlus.KeyText = "+"
        Me.KeyDescriptor12_NumericPlus.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor12_NumericPlus.Text = "+"
        Me.KeyDescriptor12_NumericPlus.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor13_NumericMinus
        '
        Me.KeyDescriptor13_NumericMinus.BackColor = Color.LawnGreen
        Me.KeyDescriptor13_NumericMinus.Bounds = New Rectangle(180, 40, 45, 40)
        Me.KeyDescriptor13_NumericMinus.Font = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.KeyDescriptor13_NumericMinus.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor13_NumericMinus.KeyText = "-"
        Me.KeyDescriptor13_NumericMinus.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor13_NumericMinus.Text = "-"
        Me.KeyDescriptor13_NumericMinus.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor14_NumericGleich
        '
        Me.KeyDescriptor14_NumericGleich.BackColor = Color.LawnGreen
        Me.KeyDescriptor14_NumericGleich.Bounds = New Rectangle(180, 80, 45, 40)
        Me.KeyDescriptor14_NumericGleich.Font = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.KeyDescriptor14_NumericGleich.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor14_NumericGleich.KeyText = "="
        Me.KeyDescriptor14_NumericGleich.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor14_NumericGleich.Text = "="
        Me.KeyDescriptor14_NumericGleich.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor17_NumericKlammerAuf
        '
        Me.KeyDescriptor17_NumericKlammerAuf.BackColor = Color.LawnGreen
        Me.KeyDescriptor17_NumericKlammerAuf.Bounds = New Rectangle(225, 0, 48, 40)
        Me.KeyDescriptor17_NumericKlammerAuf.Font = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.KeyDescriptor17_NumericKlammerAuf.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor17_NumericKlammerAuf.KeyText = "("
        Me.KeyDescriptor17_NumericKlammerAuf.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor17_NumericKlammerAuf.Text = "("
        Me.KeyDescriptor17_NumericKlammerAuf.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor15_NumericKlammerZu
        '
        Me.KeyDescriptor15_NumericKlammerZu.BackColor = Color.LawnGreen
        Me.KeyDescriptor15_NumericKlammerZu.Bounds = New Rectangle(273, 0, 47, 40)
        Me.KeyDescriptor15_NumericKlammerZu.Font = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.KeyDescriptor15_NumericKlammerZu.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.LawnGreen, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor15_NumericKlammerZu.KeyText = ")"
        Me.KeyDescriptor15_NumericKlammerZu.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor15_NumericKlammerZu.Name = "KeyDescriptor18"
        Me.KeyDescriptor15_NumericKlammerZu.Text = ")"
        Me.KeyDescriptor15_NumericKlammerZu.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor16
        '
        Me.KeyDescriptor16.BackColor = Color.Salmon
        Me.KeyDescriptor16.Bounds = New Rectangle(225, 40, 95, 40)
        Me.KeyDescriptor16.Font = New Font("Arial", 11.0!, FontStyle.Bold)
        Me.KeyDescriptor16.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.IndianRed, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor16.Keys = System.Windows.Forms.Keys.Back
        Me.KeyDescriptor16.KeyText = "Back"
        Me.KeyDescriptor16.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor16.Text = "Backspace"
        Me.KeyDescriptor16.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor18_NumericLeertaste
        '
        Me.KeyDescriptor18_NumericLeertaste.BackColor = Color.LightSkyBlue
        Me.KeyDescriptor18_NumericLeertaste.Bounds = New Rectangle(225, 80, 95, 40)
        Me.KeyDescriptor18_NumericLeertaste.Font = New Font("Arial", 11.0!, FontStyle.Bold)
        Me.KeyDescriptor18_NumericLeertaste.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.SteelBlue, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor18_NumericLeertaste.Keys = System.Windows.Forms.Keys.Space
        Me.KeyDescriptor18_NumericLeertaste.KeyText = "Space"
        Me.KeyDescriptor18_NumericLeertaste.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor18_NumericLeertaste.Text = "Leertaste"
        Me.KeyDescriptor18_NumericLeertaste.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor47
        '
        Me.KeyDescriptor47.BackColor = Color.Salmon
        Me.KeyDescriptor47.Bounds = New Rectangle(225, 40, 95, 40)
        Me.KeyDescriptor47.Font = New Font("Arial", 11.0!, FontStyle.Bold)
        Me.KeyDescriptor47.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.IndianRed, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor47.Keys = System.Windows.Forms.Keys.Back
        Me.KeyDescriptor47.KeyText = "Back"
        Me.KeyDescriptor47.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor47.Name = "KeyDescriptor1"
        Me.KeyDescriptor47.Text = "Backspace"
        Me.KeyDescriptor47.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor48
        '
        Me.KeyDescriptor48.BackColor = Color.LightSkyBlue
        Me.KeyDescriptor48.Bounds = New Rectangle(225, 80, 95, 40)
        Me.KeyDescriptor48.Font = New Font("Arial", 11.0!, FontStyle.Bold)
        Me.KeyDescriptor48.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.SteelBlue, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor48.Keys = System.Windows.Forms.Keys.Space
        Me.KeyDescriptor48.KeyText = "Space"
        Me.KeyDescriptor48.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.VirtualKey
        Me.KeyDescriptor48.Name = "KeyDescriptor2"
        Me.KeyDescriptor48.Text = "Leertaste"
        Me.KeyDescriptor48.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor49
        '
        Me.KeyDescriptor49.BackColor = Color.Black
        Me.KeyDescriptor49.Bounds = New Rectangle(0, 0, 25, 40)
        Me.KeyDescriptor49.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor49.ForeColor = Color.White
        Me.KeyDescriptor49.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor49.KeyText = "!"
        Me.KeyDescriptor49.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor49.Name = "KeyDescriptor3"
        Me.KeyDescriptor49.SelectedBackColor = Color.Orange
        Me.KeyDescriptor49.SelectedForeColor = Color.Red
        Me.KeyDescriptor49.Text = "!"
        Me.KeyDescriptor49.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor50
        '
        Me.KeyDescriptor50.BackColor = Color.Black
        Me.KeyDescriptor50.Bounds = New Rectangle(25, 0, 25, 40)
        Me.KeyDescriptor50.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor50.ForeColor = Color.White
        Me.KeyDescriptor50.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor50.KeyText = """"
        Me.KeyDescriptor50.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor50.Name = "KeyDescriptor4"
        Me.KeyDescriptor50.SelectedBackColor = Color.Orange
        Me.KeyDescriptor50.SelectedForeColor = Color.Red
        Me.KeyDescriptor50.Text = """"
        Me.KeyDescriptor50.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor51
        '
        Me.KeyDescriptor51.BackColor = Color.Black
        Me.KeyDescriptor51.Bounds = New Rectangle(50, 0, 25, 40)
        Me.KeyDescriptor51.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor51.ForeColor = Color.White
        Me.KeyDescriptor51.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor51.KeyText = "§"
        Me.KeyDescriptor51.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor51.Name = "KeyDescriptor5"
        Me.KeyDescriptor51.SelectedBackColor = Color.Orange
        Me.KeyDescriptor51.SelectedForeColor = Color.Red
        Me.KeyDescriptor51.Text = "§"
        Me.KeyDescriptor51.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor52
        '
        Me.KeyDescriptor52.BackColor = Color.Black
        Me.KeyDescriptor52.Bounds = New Rectangle(75, 0, 25, 40)
        Me.KeyDescriptor52.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor52.ForeColor = Color.White
        Me.KeyDescriptor52.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor52.KeyText = "$"
        Me.KeyDescriptor52.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor52.Name = "KeyDescriptor6"
        Me.KeyDescriptor52.SelectedBackColor = Color.Orange
        Me.KeyDescriptor52.SelectedForeColor = Color.Red
        Me.KeyDescriptor52.Text = "$"
        Me.KeyDescriptor52.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor53
        '
        Me.KeyDescriptor53.BackColor = Color.Black
        Me.KeyDescriptor53.Bounds = New Rectangle(100, 0, 25, 40)
        Me.KeyDescriptor53.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor53.ForeColor = Color.White
        Me.KeyDescriptor53.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor53.KeyText = "%"
        Me.KeyDescriptor53.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor53.Name = "KeyDescriptor7"
        Me.KeyDescriptor53.SelectedBackColor = Color.Orange
        Me.KeyDescriptor53.SelectedForeColor = Color.Red
        Me.KeyDescriptor53.Text = "%"
        Me.KeyDescriptor53.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor54
        '
        Me.KeyDescriptor54.BackColor = Color.Black
        Me.KeyDescriptor54.Bounds = New Rectangle(125, 0, 25, 40)
        Me.KeyDescriptor54.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor54.ForeColor = Color.White
        Me.KeyDescriptor54.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor54.KeyText = "&"
        Me.KeyDescriptor54.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor54.Name = "KeyDescriptor8"
        Me.KeyDescriptor54.SelectedBackColor = Color.Orange
        Me.KeyDescriptor54.SelectedForeColor = Color.Red
        Me.KeyDescriptor54.Text = "&"
        Me.KeyDescriptor54.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor55
        '
        Me.KeyDescriptor55.BackColor = Color.Black
        Me.KeyDescriptor55.Bounds = New Rectangle(150, 0, 25, 40)
        Me.KeyDescriptor55.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor55.ForeColor = Color.White
        Me.KeyDescriptor55.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor55.KeyText = "/"
        Me.KeyDescriptor55.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor55.Name = "KeyDescriptor9"
        Me.KeyDescriptor55.SelectedBackColor = Color.Orange
        Me.KeyDescriptor55.SelectedForeColor = Color.Red
        Me.KeyDescriptor55.Text = "/"
        Me.KeyDescriptor55.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor56
        '
        Me.KeyDescriptor56.BackColor = Color.Black
        Me.KeyDescriptor56.Bounds = New Rectangle(175, 0, 25, 40)
        Me.KeyDescriptor56.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor56.ForeColor = Color.White
        Me.KeyDescriptor56.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor56.KeyText = ";"
        Me.KeyDescriptor56.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor56.Name = "KeyDescriptor10"
        Me.KeyDescriptor56.SelectedBackColor = Color.Orange
        Me.KeyDescriptor56.SelectedForeColor = Color.Red
        Me.KeyDescriptor56.Text = ";"
        Me.KeyDescriptor56.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor57
        '
        Me.KeyDescriptor57.BackColor = Color.Black
        Me.KeyDescriptor57.Bounds = New Rectangle(200, 0, 25, 40)
        Me.KeyDescriptor57.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor57.ForeColor = Color.White
        Me.KeyDescriptor57.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor57.KeyText = ":"
        Me.KeyDescriptor57.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor57.Name = "KeyDescriptor11"
        Me.KeyDescriptor57.SelectedBackColor = Color.Orange
        Me.KeyDescriptor57.SelectedForeColor = Color.Red
        Me.KeyDescriptor57.Text = ":"
        Me.KeyDescriptor57.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor61
        '
        Me.KeyDescriptor61.BackColor = Color.Black
        Me.KeyDescriptor61.Bounds = New Rectangle(225, 0, 48, 40)
        Me.KeyDescriptor61.Font = New Font("Tahoma", 16.0!, FontStyle.Bold)
        Me.KeyDescriptor61.ForeColor = Color.White
        Me.KeyDescriptor61.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor61.KeyText = ","
        Me.KeyDescriptor61.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor61.Name = "KeyDescriptor15"
        Me.KeyDescriptor61.SelectedBackColor = Color.Orange
        Me.KeyDescriptor61.SelectedForeColor = Color.Red
        Me.KeyDescriptor61.Text = ","
        Me.KeyDescriptor61.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor62
        '
        Me.KeyDescriptor62.BackColor = Color.Black
        Me.KeyDescriptor62.Bounds = New Rectangle(273, 0, 47, 40)
        Me.KeyDescriptor62.Font = New Font("Tahoma", 16.0!, FontStyle.Bold)
        Me.KeyDescriptor62.ForeColor = Color.White
        Me.KeyDescriptor62.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor62.KeyText = "."
        Me.KeyDescriptor62.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor62.Name = "KeyDescriptor16"
        Me.KeyDescriptor62.SelectedBackColor = Color.Orange
        Me.KeyDescriptor62.SelectedForeColor = Color.Red
        Me.KeyDescriptor62.Text = "."
        Me.KeyDescriptor62.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor58
        '
        Me.KeyDescriptor58.BackColor = Color.Black
        Me.KeyDescriptor58.Bounds = New Rectangle(0, 40, 25, 40)
        Me.KeyDescriptor58.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor58.ForeColor = Color.White
        Me.KeyDescriptor58.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor58.KeyText = "?"
        Me.KeyDescriptor58.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor58.Name = "KeyDescriptor12"
        Me.KeyDescriptor58.SelectedBackColor = Color.Orange
        Me.KeyDescriptor58.SelectedForeColor = Color.Red
        Me.KeyDescriptor58.Text = "?"
        Me.KeyDescriptor58.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor59
        '
        Me.KeyDescriptor59.BackColor = Color.Black
        Me.KeyDescriptor59.Bounds = New Rectangle(25, 40, 25, 40)
        Me.KeyDescriptor59.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor59.ForeColor = Color.White
        Me.KeyDescriptor59.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor59.KeyText = "°"
        Me.KeyDescriptor59.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor59.Name = "KeyDescriptor13"
        Me.KeyDescriptor59.SelectedBackColor = Color.Orange
        Me.KeyDescriptor59.SelectedForeColor = Color.Red
        Me.KeyDescriptor59.Text = "°"
        Me.KeyDescriptor59.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor60
        '
        Me.KeyDescriptor60.BackColor = Color.Black
        Me.KeyDescriptor60.Bounds = New Rectangle(50, 40, 25, 40)
        Me.KeyDescriptor60.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor60.ForeColor = Color.White
        Me.KeyDescriptor60.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor60.KeyText = "#"
        Me.KeyDescriptor60.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor60.Name = "KeyDescriptor14"
        Me.KeyDescriptor60.SelectedBackColor = Color.Orange
        Me.KeyDescriptor60.SelectedForeColor = Color.Red
        Me.KeyDescriptor60.Text = "#"
        Me.KeyDescriptor60.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor63
        '
        Me.KeyDescriptor63.BackColor = Color.Black
        Me.KeyDescriptor63.Bounds = New Rectangle(75, 40, 25, 40)
        Me.KeyDescriptor63.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor63.ForeColor = Color.White
        Me.KeyDescriptor63.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor63.KeyText = "("
        Me.KeyDescriptor63.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor63.Name = "KeyDescriptor17"
        Me.KeyDescriptor63.SelectedBackColor = Color.Orange
        Me.KeyDescriptor63.SelectedForeColor = Color.Red
        Me.KeyDescriptor63.Text = "("
        Me.KeyDescriptor63.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor64
        '
        Me.KeyDescriptor64.BackColor = Color.Black
        Me.KeyDescriptor64.Bounds = New Rectangle(100, 40, 25, 40)
        Me.KeyDescriptor64.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor64.ForeColor = Color.White
        Me.KeyDescriptor64.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor64.KeyText = ")"
        Me.KeyDescriptor64.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor64.Name = "KeyDescriptor18"
        Me.KeyDescriptor64.SelectedBackColor = Color.Orange
        Me.KeyDescriptor64.SelectedForeColor = Color.Red
        Me.KeyDescriptor64.Text = ")"
        Me.KeyDescriptor64.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor65
        '
        Me.KeyDescriptor65.BackColor = Color.Black
        Me.KeyDescriptor65.Bounds = New Rectangle(125, 40, 25, 40)
        Me.KeyDescriptor65.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor65.ForeColor = Color.White
        Me.KeyDescriptor65.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor65.KeyText = "["
        Me.KeyDescriptor65.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor65.Name = "KeyDescriptor19"
        Me.KeyDescriptor65.SelectedBackColor = Color.Orange
        Me.KeyDescriptor65.SelectedForeColor = Color.Red
        Me.KeyDescriptor65.Text = "["
        Me.KeyDescriptor65.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor66
        '
        Me.KeyDescriptor66.BackColor = Color.Black
        Me.KeyDescriptor66.Bounds = New Rectangle(150, 40, 25, 40)
        Me.KeyDescriptor66.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor66.ForeColor = Color.White
        Me.KeyDescriptor66.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor66.KeyText = "]"
        Me.KeyDescriptor66.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor66.Name = "KeyDescriptor20"
        Me.KeyDescriptor66.SelectedBackColor = Color.Orange
        Me.KeyDescriptor66.SelectedForeColor = Color.Red
        Me.KeyDescriptor66.Text = "]"
        Me.KeyDescriptor66.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor67
        '
        Me.KeyDescriptor67.BackColor = Color.Black
        Me.KeyDescriptor67.Bounds = New Rectangle(175, 40, 25, 40)
        Me.KeyDescriptor67.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor67.ForeColor = Color.White
        Me.KeyDescriptor67.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor67.KeyText = "{"
        Me.KeyDescriptor67.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor67.Name = "KeyDescriptor21"
        Me.KeyDescriptor67.SelectedBackColor = Color.Orange
        Me.KeyDescriptor67.SelectedForeColor = Color.Red
        Me.KeyDescriptor67.Text = "{"
        Me.KeyDescriptor67.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor68
        '
        Me.KeyDescriptor68.BackColor = Color.Black
        Me.KeyDescriptor68.Bounds = New Rectangle(200, 40, 25, 40)
        Me.KeyDescriptor68.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor68.ForeColor = Color.White
        Me.KeyDescriptor68.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor68.KeyText = "}"
        Me.KeyDescriptor68.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor68.Name = "KeyDescriptor22"
        Me.KeyDescriptor68.SelectedBackColor = Color.Orange
        Me.KeyDescriptor68.SelectedForeColor = Color.Red
        Me.KeyDescriptor68.Text = "}"
        Me.KeyDescriptor68.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor69
        '
        Me.KeyDescriptor69.BackColor = Color.Black
        Me.KeyDescriptor69.Bounds = New Rectangle(0, 80, 25, 40)
        Me.KeyDescriptor69.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor69.ForeColor = Color.White
        Me.KeyDescriptor69.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor69.KeyText = "-"
        Me.KeyDescriptor69.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor69.Name = "KeyDescriptor23"
        Me.KeyDescriptor69.SelectedBackColor = Color.Orange
        Me.KeyDescriptor69.SelectedForeColor = Color.Red
        Me.KeyDescriptor69.Text = "-"
        Me.KeyDescriptor69.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor70
        '
        Me.KeyDescriptor70.BackColor = Color.Black
        Me.KeyDescriptor70.Bounds = New Rectangle(25, 80, 25, 40)
        Me.KeyDescriptor70.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor70.ForeColor = Color.White
        Me.KeyDescriptor70.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor70.KeyText = "_"
        Me.KeyDescriptor70.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor70.Name = "KeyDescriptor24"
        Me.KeyDescriptor70.SelectedBackColor = Color.Orange
        Me.KeyDescriptor70.SelectedForeColor = Color.Red
        Me.KeyDescriptor70.Text = "_"
        Me.KeyDescriptor70.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor71
        '
        Me.KeyDescriptor71.BackColor = Color.Black
        Me.KeyDescriptor71.Bounds = New Rectangle(50, 80, 25, 40)
        Me.KeyDescriptor71.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor71.ForeColor = Color.White
        Me.KeyDescriptor71.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor71.KeyText = "<"
        Me.KeyDescriptor71.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor71.Name = "KeyDescriptor25"
        Me.KeyDescriptor71.SelectedBackColor = Color.Orange
        Me.KeyDescriptor71.SelectedForeColor = Color.Red
        Me.KeyDescriptor71.Text = "<"
        Me.KeyDescriptor71.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor72
        '
        Me.KeyDescriptor72.BackColor = Color.Black
        Me.KeyDescriptor72.Bounds = New Rectangle(75, 80, 25, 40)
        Me.KeyDescriptor72.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor72.ForeColor = Color.White
        Me.KeyDescriptor72.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor72.KeyText = ">"
        Me.KeyDescriptor72.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor72.Name = "KeyDescriptor26"
        Me.KeyDescriptor72.SelectedBackColor = Color.Orange
        Me.KeyDescriptor72.SelectedForeColor = Color.Red
        Me.KeyDescriptor72.Text = ">"
        Me.KeyDescriptor72.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor73
        '
        Me.KeyDescriptor73.BackColor = Color.Black
        Me.KeyDescriptor73.Bounds = New Rectangle(100, 80, 25, 40)
        Me.KeyDescriptor73.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor73.ForeColor = Color.White
        Me.KeyDescriptor73.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor73.KeyText = "*"
        Me.KeyDescriptor73.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor73.Name = "KeyDescriptor27"
        Me.KeyDescriptor73.SelectedBackColor = Color.Orange
        Me.KeyDescriptor73.SelectedForeColor = Color.Red
        Me.KeyDescriptor73.Text = "*"
        Me.KeyDescriptor73.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor74
        '
        Me.KeyDescriptor74.BackColor = Color.Black
        Me.KeyDescriptor74.Bounds = New Rectangle(125, 80, 25, 40)
        Me.KeyDescriptor74.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor74.ForeColor = Color.White
        Me.KeyDescriptor74.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor74.KeyText = "\"
        Me.KeyDescriptor74.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor74.Name = "KeyDescriptor28"
        Me.KeyDescriptor74.SelectedBackColor = Color.Orange
        Me.KeyDescriptor74.SelectedForeColor = Color.Red
        Me.KeyDescriptor74.Text = "\"
        Me.KeyDescriptor74.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor75
        '
        Me.KeyDescriptor75.BackColor = Color.Black
        Me.KeyDescriptor75.Bounds = New Rectangle(150, 80, 25, 40)
        Me.KeyDescriptor75.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor75.ForeColor = Color.White
        Me.KeyDescriptor75.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor75.KeyText = "´"
        Me.KeyDescriptor75.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor75.Name = "KeyDescriptor29"
        Me.KeyDescriptor75.SelectedBackColor = Color.Orange
        Me.KeyDescriptor75.SelectedForeColor = Color.Red
        Me.KeyDescriptor75.Text = "´"
        Me.KeyDescriptor75.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor76
        '
        Me.KeyDescriptor76.BackColor = Color.Black
        Me.KeyDescriptor76.Bounds = New Rectangle(175, 80, 25, 40)
        Me.KeyDescriptor76.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor76.ForeColor = Color.White
        Me.KeyDescriptor76.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor76.KeyText = "@"
        Me.KeyDescriptor76.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor76.Name = "KeyDescriptor30"
        Me.KeyDescriptor76.SelectedBackColor = Color.Orange
        Me.KeyDescriptor76.SelectedForeColor = Color.Red
        Me.KeyDescriptor76.Text = "@"
        Me.KeyDescriptor76.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'KeyDescriptor77
        '
        Me.KeyDescriptor77.BackColor = Color.Black
        Me.KeyDescriptor77.Bounds = New Rectangle(200, 80, 25, 40)
        Me.KeyDescriptor77.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.KeyDescriptor77.ForeColor = Color.White
        Me.KeyDescriptor77.GradientBackColor = New Resco.Controls.Keyboard.GradientColor(Color.WhiteSmoke, Color.DarkOrange, Resco.Controls.Keyboard.FillDirection.ForwardDiagonal)
        Me.KeyDescriptor77.KeyText = "€"
        Me.KeyDescriptor77.KeyValueSource = Resco.Controls.Keyboard.KeyDescriptor.KeyDataSource.UnicodeChar
        Me.KeyDescriptor77.Name = "KeyDescriptor31"
        Me.KeyDescriptor77.SelectedBackColor = Color.Orange
        Me.KeyDescriptor77.SelectedForeColor = Color.Red
        Me.KeyDescriptor77.Text = "€"
        Me.KeyDescriptor77.TextAlignment = Resco.Controls.Keyboard.Alignment.MiddleCenter
        '
        'DetailView_MideVo1
        '
        Me.DetailView_MideVo1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True
        Me.DetailView_MideVo1.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        Me.DetailView_MideVo1.Dock = Windows.Forms.DockStyle.Fill
        Me.DetailView_MideVo1.EnableDesignTimeCustomItems = True
        Me.DetailView_MideVo1.GradientBackColor = New Resco.Controls.DetailView.GradientColor(Color.White, Color.Gainsboro, Resco.Controls.DetailView.FillDirection.Vertical)
        Me.DetailView_MideVo1.GradientColor_erzwingen = False
        Me.DetailView_MideVo1.Items.Add(Me.Item1)
        Me.DetailView_MideVo1.Items.Add(Me.txtEingabe)
        Me.DetailView_MideVo1.Items.Add(Me.txtEingabe_Numerisch)
        Me.DetailView_MideVo1.Location = New Point(0, 0)
        Me.DetailView_MideVo1.Name = "DetailView_MideVo1"
        Me.DetailView_MideVo1.ScrollbarWidth = 0
        Me.DetailView_MideVo1.Size = New Size(320, 240)
        Me.DetailView_MideVo1.TabIndex = 1
        Me.DetailView_MideVo1.TabStop = False
        Me.DetailView_MideVo1.UseGradient = True
        '
        'Item1
        '
        Me.Item1.Enabled = False
        Me.Item1.Height = 4
        Me.Item1.ItemBorder = Resco.Controls.DetailView.ItemBorder.Default
        Me.Item1.Name = "Item1"
        '
        'txtEingabe
        '
        Me.txtEingabe.Height = 22
        Me.txtEingabe.ItemBorder = Resco.Controls.DetailView.ItemBorder.Dotted
        Me.txtEingabe.ItemWidth = 270
        Me.txtEingabe.Label = "Beschriftung:"
        Me.txtEingabe.LabelAlignment = Windows.Forms.HorizontalAlignment.Left
        Me.txtEingabe.LabelFont = New Font("Tahoma", 11.0!, FontStyle.Bold)
        Me.txtEingabe.LabelHeight = 20
        Me.txtEingabe.Name = "txtEingabe"
        Me.txtEingabe.Style = Resco.Controls.DetailView.RescoItemStyle.Raised
        Me.txtEingabe.TextBackColor = Color.White
        Me.txtEingabe.TextFont = New Font("Tahoma", 11.0!, FontStyle.Regular)
        '
        'txtEingabe_Numerisch
        '
        Me.txtEingabe_Numerisch.AutoUpdateValue = True
        Me.txtEingabe_Numerisch.DecimalPlaces = 5
        Me.txtEingabe_Numerisch.Height = 22
        Me.txtEingabe_Numerisch.Increment = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtEingabe_Numerisch.ItemBorder = Resco.Controls.DetailView.ItemBorder.Dotted
        Me.txtEingabe_Numerisch.ItemWidth = 270
        Me.txtEingabe_Numerisch.Label = "Beschriftung:"
        Me.txtEingabe_Numerisch.LabelAlignment = Windows.Forms.HorizontalAlignment.Left
        Me.txtEingabe_Numerisch.LabelFont = New Font("Tahoma", 11.0!, FontStyle.Bold)
        Me.txtEingabe_Numerisch.LabelHeight = 20
        Me.txtEingabe_Numerisch.Maximum = New Decimal(New Integer() {-1486618625, 232830643, 0, 0})
        Me.txtEingabe_Numerisch.Minimum = New Decimal(New Integer() {-1981284353, -1966660860, 0, -2147483648})
        Me.txtEingabe_Numerisch.Name = "txtEingabe_Numerisch"
        Me.txtEingabe_Numerisch.NoneText = ""
        Me.txtEingabe_Numerisch.Style = Resco.Controls.DetailView.RescoItemStyle.Raised
        Me.txtEingabe_Numerisch.TextBackColor = Color.White
        Me.txtEingabe_Numerisch.TextFont = New Font("Tahoma", 11.0!, FontStyle.Regular)
        Me.txtEingabe_Numerisch.UpDownAlign = Resco.Controls.NumericUpDown.UpDownAlignment.Left
        Me.txtEingabe_Numerisch.UpDownWidth = 0
        Me.txtEingabe_Numerisch.Visible = False
        '
        'CustomKeyboard_1
        '
        Me.CustomKeyboard_1.AutoCorrectForVgaDevice = False
        Me.CustomKeyboard_1.BackColor = Color.Black
        KeyboardLayout10.Height = 120
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor47_SHIFT)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor20)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor21)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor19)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor22)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor23)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor24)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor25)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor26)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor27)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor28)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor29)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor30)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor31)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor32)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor33)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor34)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor35)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor36)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor37)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor38)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor39)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor40)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor41)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor42)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor43)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor44)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor45)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor46)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor78)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor79)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor80)
        KeyboardLayout10.KeyDescriptors.Add(Me.KeyDescriptor81)
        KeyboardLayout10.Name = "Layout_ABC"
        KeyboardLayout10.UseSkin = Resco.Controls.Keyboard.SkinType.Complete
        KeyboardLayout10.Width = 320
        KeyboardLayout20.Height = 120
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor1)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor2)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor3)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor4)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor5)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor6)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor7)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor8)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor9)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor10)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor11_NumericPunkt)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor12_NumericPlus)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor13_NumericMinus)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor14_NumericGleich)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor17_NumericKlammerAuf)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor15_NumericKlammerZu)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor16)
        KeyboardLayout20.KeyDescriptors.Add(Me.KeyDescriptor18_NumericLeertaste)
        KeyboardLayout20.Name = "Layout_Numeric"
        KeyboardLayout20.UseSkin = Resco.Controls.Keyboard.SkinType.Complete
        KeyboardLayout20.Width = 320
        KeyboardLayout30.Height = 120
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor47)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor48)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor49)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor50)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor51)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor52)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor53)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor54)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor55)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor56)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor57)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor61)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor62)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor58)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor59)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor60)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor63)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor64)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor65)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor66)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor67)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor68)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor69)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor70)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor71)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor72)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor73)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor74)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor75)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor76)
        KeyboardLayout30.KeyDescriptors.Add(Me.KeyDescriptor77)
        KeyboardLayout30.Name = "Layout_Speziell"
        KeyboardLayout30.UseSkin = Resco.Controls.Keyboard.SkinType.Complete
        KeyboardLayout30.Width = 320
        Me.CustomKeyboard_1.KeyboardLayouts.Add(KeyboardLayout10)
        Me.CustomKeyboard_1.KeyboardLayouts.Add(KeyboardLayout20)
        Me.CustomKeyboard_1.KeyboardLayouts.Add(KeyboardLayout30)
        Me.CustomKeyboard_1.Location = New Point(0, 82)
        Me.CustomKeyboard_1.Name = "CustomKeyboard_1"
        Me.CustomKeyboard_1.Size = New Size(320, 120)
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = Color.Silver
        Me.cmdOK.BorderColor = Color.Black
        Me.cmdOK.BorderStyle = Resco.Controls.RescoBorderStyle.Raised
        Me.cmdOK.FocusedBackColor = Color.Orange
        Me.cmdOK.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.cmdOK.ForeColor = Color.Black
        Me.cmdOK.GradientColors = New Resco.Controls.OutlookControls.GradientColor(Color.WhiteSmoke, Color.Transparent, Color.Transparent, Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdOK.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(Color.Transparent, Color.Transparent, Color.Transparent, Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdOK.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(Color.Gainsboro, Color.Transparent, Color.Transparent, Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdOK.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdOK.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopCenter
        Me.cmdOK.Location = New Point(3, 208)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.PressedForeColor = Color.Black
        Me.cmdOK.Rechtsklick_möglich = False
        Me.cmdOK.Size = New Size(154, 29)
        Me.cmdOK.TabIndex = 70
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "OK"
        Me.cmdOK.VistaButtonInflate = New Size(-1, -1)
        '
        'cmdAbbrechen
        '
        Me.cmdAbbrechen.BackColor = Color.Silver
        Me.cmdAbbrechen.BorderColor = Color.Black
        Me.cmdAbbrechen.BorderStyle = Resco.Controls.RescoBorderStyle.Raised
        Me.cmdAbbrechen.FocusedBackColor = Color.Orange
        Me.cmdAbbrechen.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.cmdAbbrechen.ForeColor = Color.Black
        Me.cmdAbbrechen.GradientColors = New Resco.Controls.OutlookControls.GradientColor(Color.WhiteSmoke, Color.Transparent, Color.Transparent, Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdAbbrechen.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(Color.Transparent, Color.Transparent, Color.Transparent, Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdAbbrechen.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(Color.Gainsboro, Color.Transparent, Color.Transparent, Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdAbbrechen.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.nicht_festgelegt
        Me.cmdAbbrechen.ImageAlignment = Resco.Controls.OutlookControls.Alignment.TopCenter
        Me.cmdAbbrechen.Location = New Point(163, 208)
        Me.cmdAbbrechen.MaxStretchImageSize = New Size(24, 24)
        Me.cmdAbbrechen.Name = "cmdAbbrechen"
        Me.cmdAbbrechen.PressedForeColor = Color.Black
        Me.cmdAbbrechen.Rechtsklick_möglich = False
        Me.cmdAbbrechen.Size = New Size(154, 29)
        Me.cmdAbbrechen.StretchImage = True
        Me.cmdAbbrechen.TabIndex = 71
        Me.cmdAbbrechen.TabStop = False
        Me.cmdAbbrechen.Text = "Abbrechen"
        Me.cmdAbbrechen.VistaButtonInflate = New Size(-1, -1)
        '
        'TabControl1
        '
        Me.TabControl1.BackColor = Color.LightGray
        Me.TabControl1.Font = New Font("Arial", 12.0!, FontStyle.Bold)
        Me.TabControl1.Location = New Point(0, 54)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New Size(320, 28)
        Me.TabControl1.TabIndex = 1
        Me.TabControl1.TabPages.Add(Me.TabPage1)
        Me.TabControl1.TabPages.Add(Me.TabPage2)
        Me.TabControl1.TabPages.Add(Me.TabPage3)
        Me.TabControl1.Text = "tabControl1"
        Me.TabControl1.ToolbarSize = New Size(320, 28)
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = Color.LightGray
        Me.TabPage1.Location = New Point(0, 0)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New Size(320, 0)
        Me.TabPage1.TabItem.AutoTransparent = True
        Me.TabPage1.TabItem.BackColor = Color.LightGray
        Me.TabPage1.TabItem.CustomSize = New Size(108, 28)
        Me.TabPage1.TabItem.FocusedColor = Color.DarkOrange
        Me.TabPage1.TabItem.FocusedFont = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.TabPage1.TabItem.Font = New Font("Arial", 12.0!, FontStyle.Regular)
        Me.TabPage1.TabItem.ItemSizeType = Resco.Controls.CommonControls.ToolbarItemSizeType.Custom
        Me.TabPage1.TabItem.Name = ""
        Me.TabPage1.TabItem.Text = "ABC"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = Color.LightGray
        Me.TabPage2.Location = New Point(0, 0)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New Size(320, 0)
        Me.TabPage2.TabItem.AutoTransparent = True
        Me.TabPage2.TabItem.BackColor = Color.LightGray
        Me.TabPage2.TabItem.CustomSize = New Size(106, 28)
        Me.TabPage2.TabItem.FocusedColor = Color.DarkOrange
        Me.TabPage2.TabItem.FocusedFont = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.TabPage2.TabItem.Font = New Font("Arial", 12.0!, FontStyle.Regular)
        Me.TabPage2.TabItem.ItemSizeType = Resco.Controls.CommonControls.ToolbarItemSizeType.Custom
        Me.TabPage2.TabItem.Name = ""
        Me.TabPage2.TabItem.Text = "123"
        '
        'TabPage3
        '
        Me.TabPage3.Location = New Point(0, 0)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New Size(320, 0)
        Me.TabPage3.TabItem.AutoTransparent = True
        Me.TabPage3.TabItem.BackColor = Color.LightGray
        Me.TabPage3.TabItem.CustomSize = New Size(106, 28)
        Me.TabPage3.TabItem.FocusedColor = Color.DarkOrange
        Me.TabPage3.TabItem.FocusedFont = New Font("Arial", 14.0!, FontStyle.Bold)
        Me.TabPage3.TabItem.Font = New Font("Arial", 12.0!, FontStyle.Regular)
        Me.TabPage3.TabItem.ItemSizeType = Resco.Controls.CommonControls.ToolbarItemSizeType.Custom
        Me.TabPage3.TabItem.Name = ""
        Me.TabPage3.TabItem.Text = "speziell"
        '
        'Timer1
        '
        Me.Timer1.Interval = 200
        '
        'cmdLeeren
        '
        Me.cmdLeeren.BackColor = Color.LightGray
        Me.cmdLeeren.BorderColor = Color.Black
        Me.cmdLeeren.BorderStyle = Resco.Controls.RescoBorderStyle.Raised
        Me.cmdLeeren.FocusedBackColor = Color.Orange
        Me.cmdLeeren.Font = New Font("Tahoma", 12.0!, FontStyle.Bold)
        Me.cmdLeeren.ForeColor = Color.Black
        Me.cmdLeeren.GradientColors = New Resco.Controls.OutlookControls.GradientColor(Color.WhiteSmoke, Color.Transparent, Color.Transparent, Color.DimGray, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdLeeren.GradientColorsFocused = New Resco.Controls.OutlookControls.GradientColor(Color.Transparent, Color.Transparent, Color.Transparent, Color.Transparent, 50, 50, Resco.Controls.OutlookControls.FillDirection.Horizontal)
        Me.cmdLeeren.GradientColorsPressed = New Resco.Controls.OutlookControls.GradientColor(Color.Gainsboro, Color.Transparent, Color.Transparent, Color.Black, 50, 50, Resco.Controls.OutlookControls.FillDirection.BackwardDiagonal)
        Me.cmdLeeren.Image_aus_Enum = MideVo_Controls.ImageButton_MideVo.Image_Enum.Löschen
        Me.cmdLeeren.ImageDefault = CType(resources.GetObject("cmdLeeren.ImageDefault"), System.Drawing.Image)
        Me.cmdLeeren.ImageVgaDefault = CType(resources.GetObject("cmdLeeren.ImageVgaDefault"), System.Drawing.Image)
        Me.cmdLeeren.Location = New Point(269, 24)
        Me.cmdLeeren.MaxStretchImageSize = New Size(28, 28)
        Me.cmdLeeren.Name = "cmdLeeren"
        Me.cmdLeeren.PressedForeColor = Color.Black
        Me.cmdLeeren.Rechtsklick_möglich = False
        Me.cmdLeeren.Size = New Size(48, 24)
        Me.cmdLeeren.TabIndex = 72
        Me.cmdLeeren.TabStop = False
        Me.cmdLeeren.VistaButtonInflate = New Size(-1, -1)
        '
        'frmTastatur
        '
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New Size(320, 240)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdLeeren)
        Me.Controls.Add(Me.CustomKeyboard_1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdAbbrechen)
        Me.Controls.Add(Me.DetailView_MideVo1)
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTastatur"
        Me.Text = "frmTastatur"
        CType(Me.cmdOK, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdAbbrechen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        CType(Me.cmdLeeren, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub


End Class
