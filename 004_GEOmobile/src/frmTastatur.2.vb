' An on-screen keyboard dialog for entering one value, either in the text field txtEingabe or in
' the numeric field txtEingabe_Numerisch. Init must run first: it picks the field, the tabs and
' the key labels from the numeric-only and PNR flags. Every later branch repeats the same field
' choice. The caller then reads get_Eingabe and the PNR_ properties once cmdOK or cmdAbbrechen has
' set DialogResult. While the form is loaded, Timer1 and the KeyDown handler keep pulling focus
' back to the active field. In PNR mode the "=" (TAB), "+" and "-" keys end the dialog with OK.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports NorbeTia.Platforminfo

Partial Public Class frmTastatur
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' True until the first Load, so the layout toggle in frmTastatur_Load runs only once per
    ''' instance.
    ''' </summary>
    Private _erster_Aufruf As Boolean = True
    ''' <summary>
    ''' Starts True and is passed to Ermittle_Ähnliche_PNR as its last argument. Callers see it
    ''' through the read-only property.
    ''' </summary>
    Private _PNR_Eingabe_Altpunkt_ausgewählt As Boolean = True
#Region "Properties PNR_"
    ''' <summary>
    ''' Init resets both flags. Only the PNR "+" or "-" key sets one, just before OK, so the caller
    ''' can tell which key ended the dialog.
    ''' </summary>
    Private _PNR_PLUS_gedrückt As Boolean = False
    Private _PNR_MINUS_gedrückt As Boolean = False
#End Region
    ''' <summary>
    ''' Starts True, so the first Shift press switches the single-character keys to lower case.
    ''' </summary>
    Private _Umschalttaste_aktiv As Boolean = True
#Region "Fokussierung und Markierung des Eingabefeldes"
    ''' <summary>
    ''' Selects the whole content of the visible field, so typing replaces a preset value. Any
    ''' exception is swallowed; execution stops only when a debugger is attached.
    ''' </summary>
    Private Sub SelectAll_Eingabefeld()
        Try
            ' The text field is used unless the dialog is numeric-only and not a PNR field. Init,
            ' Fokus_Eingabefeld and get_Eingabe use the same test.
            If _nur_numerisch = False OrElse _ist_PNR_Feld = True Then
                txtEingabe.SelectionStart = 0
                txtEingabe.SelectionLength = Me.txtEingabe.Text.Length
            Else
                Me.txtEingabe_Numerisch.SelectionStart = 0
                ' The numeric field gets a fixed selection length of 9999 rather than its text
                ' length.
                Me.txtEingabe_Numerisch.SelectionLength = 9999
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then
                Debugger.Break()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every activation, so returning to the form reselects the input.
    ''' </summary>
    Private Sub frmTastatur_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        SelectAll_Eingabefeld()
    End Sub
    ''' <summary>
    ''' Stops the timer so it no longer moves focus once the form is closing.
    ''' </summary>
    Private Sub frmTastatur_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Timer1.Enabled = False
    End Sub
    Private Sub Fokus_Eingabefeld()
        If _nur_numerisch = False OrElse _ist_PNR_Feld = True Then
            txtEingabe.SetFocus()
        Else
            txtEingabe_Numerisch.SetFocus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Scaling and hardware-key setup run before the field gets focus. The timer then starts
    ''' repeating that focus call.
    ''' </summary>
    Private Sub frmTastatur_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GEO_mobile.Funktionen.Skalieren(Me, 0, 0)
        GEO_mobile.Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Fokus_Eingabefeld()
        Timer1.Enabled = True
        ' Switches the layout away and back. If Layout_alt is 1, the index goes to 0 and then back
        ' to 1. If it is 0, it goes to 1 and back to 0. Either way the control sees a real index
        ' change before ending on the original layout.
        If _erster_Aufruf = True Then
            Dim Layout_alt As Integer = CustomKeyboard_1.ActiveLayoutIndex
            CustomKeyboard_1.ActiveLayoutIndex = If(Layout_alt <> 0, 0, 1)
            CustomKeyboard_1.ActiveLayoutIndex = Layout_alt
            _erster_Aufruf = False
        End If
    End Sub
    ''' <summary>
    ''' Besides the button click, the KeyDown and KeyboardKeyUp handlers call this directly.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Returns Object: the Text string in text or PNR mode, the numeric Value otherwise. Callers
    ''' must know which mode Init set.
    ''' </summary>
    Function get_Eingabe() As Object
        If _nur_numerisch = False OrElse _ist_PNR_Feld = True Then
            Return Me.txtEingabe.Text
        Else
            Return Me.txtEingabe_Numerisch.Value
        End If
    End Function

    Public ReadOnly Property PNR_Eingabe_Altpunkt_ausgewählt As Boolean
        Get
            Return _PNR_Eingabe_Altpunkt_ausgewählt
        End Get
    End Property

    Public ReadOnly Property PNR_PLUS_gedrückt As Boolean
        Get
            Return _PNR_PLUS_gedrückt
        End Get
    End Property
    Public ReadOnly Property PNR_MINUS_gedrückt As Boolean
        Get
            Return _PNR_MINUS_gedrückt
        End Get
    End Property
    ''' <summary>
    ''' Must run before the form is shown. For example, Init("Höhe", 12.5, True, 2) uses the numeric
    ''' field with 2 decimal places, hides tabs 1 and 3 and selects tab index 1. Init("PNR", "100",
    ''' True, 0, "{0}", True) uses the text field despite nur_numerisch, because ist_PNR_Feld wins.
    ''' </summary>
    Sub Init(Optional ByVal Titel As String = "", Optional ByVal Vorbelegung As Object = Nothing, Optional ByVal nur_numerisch As Boolean = False, Optional ByVal Decimalplaces As Integer = 0, Optional ByVal DisplayFormat As String = "{0}", Optional ByVal ist_PNR_Feld As Boolean = False)
        _nur_numerisch = nur_numerisch
        _ist_PNR_Feld = ist_PNR_Feld
        _PNR_PLUS_gedrückt = False
        _PNR_MINUS_gedrückt = False

        If nur_numerisch = False OrElse ist_PNR_Feld Then
            txtEingabe.Label = Titel
            txtEingabe.Text = Vorbelegung
            txtEingabe.Visible = True
            txtEingabe_Numerisch.Visible = False
        Else
            txtEingabe_Numerisch.DecimalPlaces = Decimalplaces
            txtEingabe_Numerisch.DisplayFormat = DisplayFormat
            txtEingabe_Numerisch.Label = Titel
            txtEingabe_Numerisch.Value = Vorbelegung
            txtEingabe.Visible = False
            txtEingabe_Numerisch.Visible = True
        End If
        ' Only plain text mode shows tabs 1 and 3 and starts on index 0. Every numeric or PNR mode
        ' hides them and starts on index 1. When the index changes,
        ' TabControl1_SelectedIndexChanged copies it into CustomKeyboard_1.ActiveLayoutIndex.
        If nur_numerisch = False AndAlso ist_PNR_Feld = False Then
            TabPage1.TabItem.Visible = True
            TabPage3.TabItem.Visible = True
            TabControl1.SelectedIndex = 0
        Else
            TabPage1.TabItem.Visible = False
            TabPage3.TabItem.Visible = False
            TabControl1.SelectedIndex = 1
        End If
        ' In PNR mode the decimal key types "." instead of ",". The "=" key only gets the label
        ' TAB; what it does in PNR mode comes from CustomKeyboard_1_KeyboardKeyUp.
        KeyDescriptor11_NumericPunkt.Text = If(ist_PNR_Feld, ".", ",")
        KeyDescriptor11_NumericPunkt.KeyText = If(ist_PNR_Feld, ".", ",")
        KeyDescriptor14_NumericGleich.Text = If(ist_PNR_Feld, "TAB", "=")

        ' Space and both brackets are disabled for PNR input.
        KeyDescriptor18_NumericLeertaste.Enabled = Not ist_PNR_Feld
        KeyDescriptor17_NumericKlammerAuf.Enabled = Not ist_PNR_Feld
        KeyDescriptor15_NumericKlammerZu.Enabled = Not ist_PNR_Feld
    End Sub
    ''' <summary>
    ''' Escape and Enter call the cancel and OK handlers directly, so both paths set the same
    ''' DialogResult.
    ''' </summary>
    Private Sub frmTastatur_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            cmdAbbrechen_Click(cmdAbbrechen, New EventArgs)
        ElseIf e.KeyCode = Keys.Enter Then
            cmdOK_Click(cmdOK, New EventArgs)
        End If
    End Sub
    ''' <summary>
    ''' Each on-screen key press first returns focus to the active input field.
    ''' </summary>
    Private Sub CustomKeyboard1_KeyboardKeyDown(ByVal sender As Object, ByVal e As Resco.Controls.Keyboard.KeyPressedEventArgs) Handles CustomKeyboard_1.KeyboardKeyDown
        Fokus_Eingabefeld()
    End Sub

    ''' <summary>
    ''' The timer is stopped while the focus call runs and restarted afterwards, so each interval
    ''' counts from the end of the previous call.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Fokus_Eingabefeld()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Tab index and layout index map one to one: tab 0 shows layout 0, tab 1 shows layout 1, and
    ''' so on.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        CustomKeyboard_1.ActiveLayoutIndex = Me.TabControl1.SelectedIndex
    End Sub
    ''' <summary>
    ''' Plays the key click only when the INI value reads "1". The branches below then handle Shift
    ''' and the three PNR keys.
    ''' </summary>
    Private Sub CustomKeyboard_1_KeyboardKeyUp(ByVal sender As Object, ByVal e As Resco.Controls.Keyboard.KeyPressedEventArgs) Handles CustomKeyboard_1.KeyboardKeyUp
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Tastenton_ausgeben) = "1" Then
            GEO_mobile.Funktionen.Sound_abspielen(GEO_mobile.Funktionen.Midevo_Sound.Tastenton)
        End If
        ' Shift flips _Umschalttaste_aktiv and rewrites every single-character key of the active
        ' layout only. With the flag now True, "a" becomes "A". KeyText is set too, so the typed
        ' character matches the label. Multi-character labels such as "TAB" are left alone. The
        ' keyboard stays hidden, its layout suspended and the timer stopped while the keys change.
        ' Exit Sub then keeps Shift out of the PNR checks.
        If e.Key Is KeyDescriptor47_SHIFT Then
            _Umschalttaste_aktiv = Not _Umschalttaste_aktiv
            e.Handled = True
            Dim key As Resco.Controls.Keyboard.KeyDescriptor
            Me.Timer1.Enabled = False
            Me.CustomKeyboard_1.Visible = False
            Me.SuspendLayout()
            CustomKeyboard_1.SuspendLayout()
            For Each key In CustomKeyboard_1.KeyboardLayouts(CustomKeyboard_1.ActiveLayoutIndex).KeyDescriptors
                If key.Text.Length = 1 Then
                    If _Umschalttaste_aktiv Then
                        key.Text = key.Text.ToUpper
                    Else
                        key.Text = key.Text.ToLower
                    End If
                    key.KeyText = key.Text
                End If
            Next
            CustomKeyboard_1.ResumeLayout()
            Me.ResumeLayout()
            CustomKeyboard_1.Refresh()
            CustomKeyboard_1.Visible = True
            Me.Timer1.Enabled = True
            Exit Sub
        End If
        ' In PNR mode TAB replaces the input with the result of Ermittle_Ähnliche_PNR. get_Eingabe
        ' returns txtEingabe.Text here, because PNR mode always uses the text field.
        If e.Key Is KeyDescriptor14_NumericGleich AndAlso _ist_PNR_Feld Then
            e.Handled = True
            Me.Timer1.Enabled = False
            Dim EingabeAlt As String = get_Eingabe()
            txtEingabe.Text = GEO_mobile.Funktionen.Ermittle_Ähnliche_PNR(EingabeAlt, Nothing, True, False, False, "", False, _PNR_Eingabe_Altpunkt_ausgewählt)
            Me.CustomKeyboard_1.Update()
            Me.CustomKeyboard_1.Refresh()
            ' Lets pending messages, such as the repaint, run before focus and selection are
            ' restored.
            Application.DoEvents()
            Me.Timer1.Enabled = True
            Me.Fokus_Eingabefeld()
            Me.SelectAll_Eingabefeld()
            ' If the lookup leaves "12" as "12", the dialog stays open with the text selected. If
            ' "12" becomes "120", the dialog closes with OK.
            If txtEingabe.Text = EingabeAlt Then Exit Sub
            cmdOK_Click(cmdOK, New EventArgs)

        ElseIf e.Key Is KeyDescriptor12_NumericPlus AndAlso _ist_PNR_Feld Then
            e.Handled = True
            _PNR_PLUS_gedrückt = True
            cmdOK_Click(cmdOK, New EventArgs)

        ElseIf e.Key Is KeyDescriptor13_NumericMinus AndAlso _ist_PNR_Feld Then
            e.Handled = True
            _PNR_MINUS_gedrückt = True
            cmdOK_Click(cmdOK, New EventArgs)

        End If
    End Sub
    ''' <summary>
    ''' Clears both fields whatever the mode. The numeric field gets Value 0 and then an empty Text.
    ''' </summary>
    Private Sub cmdLeeren_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLeeren.Click
        txtEingabe.Text = ""
        txtEingabe_Numerisch.Value = 0
        txtEingabe_Numerisch.Text = ""
    End Sub

#Region "Tastaturdesign"
    ''' <summary>
    ''' After InitializeComponent, two device types from Platforminfo.Gerätetyp switch the skin on
    ''' for every layout. Portrait screens then get a narrower, rearranged form.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        For i As Integer = 0 To CustomKeyboard_1.KeyboardLayouts.Count - 1
            Select Case Platforminfo.Gerätetyp
                Case Platforminfo.mögliche_Gerätetypen.Gigaset_SL740, Platforminfo.mögliche_Gerätetypen.Gigaset_SL810
                    CustomKeyboard_1.KeyboardLayouts(i).UseSkin = Resco.Controls.Keyboard.SkinType.True

                Case Else

            End Select

        Next
        ' Narrows the form for portrait screens: fields and cmdLeeren move 80 px left, the buttons
        ' sit side by side at y 276, and the tab control and keyboard become 240 px wide.
        If ist_Hochformat_Bildschirm() = True Then
            Me.txtEingabe.ItemWidth -= 80
            Me.txtEingabe_Numerisch.ItemWidth -= 80
            Me.cmdLeeren.Left -= 80
            Me.cmdOK.Size = New System.Drawing.Size(110, 40)
            Me.cmdOK.Location = New System.Drawing.Point(5, 276)
            Me.cmdAbbrechen.Size = New System.Drawing.Size(110, 40)
            Me.cmdAbbrechen.Location = New System.Drawing.Point(125, 276)

            Me.TabControl1.Width = 240
            For i As Integer = 0 To Me.TabControl1.TabPages.Count - 1
                ' Each tab item becomes 80 px wide and keeps its height.
                Me.TabControl1.TabPages(i).TabItem.CustomSize = New System.Drawing.Size(80, Me.TabControl1.TabPages(i).TabItem.CustomSize.Height)

            Next
            Me.TabControl1.Top += 5
            Me.CustomKeyboard_1.Top += 5
            Me.CustomKeyboard_1.Size = New System.Drawing.Size(240, 180)
            For Layout As Integer = 0 To Me.CustomKeyboard_1.KeyboardLayouts.Count - 1
                Me.CustomKeyboard_1.KeyboardLayouts(Layout).Width = 240
                Me.CustomKeyboard_1.KeyboardLayouts(Layout).Height = 180

            Next
            'alphaNumerisch Layout 0------------------------
            '1. Reihe ebenfalls gültig für Layout 1  und 2: Nummerntaste, Clear, Backspace
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(0).Bounds = New Rectangle(0, 135, 80, 45) 'Nummerntaste
            ' Bottom row of layout 0 at y 135: keys 0, 2 and 1, each 80 wide, span 0 to 240.
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(2).Bounds = New Rectangle(80, 135, 80, 45) 'Clear
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(1).Bounds = New Rectangle(160, 135, 80, 45) 'BackSpace

            'Zahlenreihe oben
            Dim Reihe As Integer = 0
            ' Each key from index 3 on becomes 24x40 and moves left by Reihe, its position within
            ' its row. If the designer spaced keys 25 px apart, the lefts 0, 25, 50 become 0, 24,
            ' 48, so the keys sit edge to edge. Reihe returns to 0 when the next key has a
            ' different Top. The i < Count - 1 guard stops the look-ahead at the last key.
            For i As Integer = 3 To Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Count - 1
                Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds = New Rectangle(Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds.Left - Reihe, Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds.Top, 24, 40)
                If i < Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Count - 1 Then
                    If Reihe > 0 AndAlso Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(i + 1).Bounds.Top <> Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(i).Bounds.Top Then
                        Reihe = 0
                        Continue For
                    Else
                        Reihe += 1

                    End If
                End If
            Next i

            'Zwischenräume Layout 0
            Dim add As Integer
            For i As Integer = 3 To Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Count - 1
                ' Rows at Top 40 move down 5 and rows at Top 80 move down 10, and every key
                ' becomes 45 high. The rows then span 0–45, 45–90 and 90–135, ending where the
                ' bottom row starts.
                Select Case Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds.Top
                    Case 40
                        add = 5
                    Case 80
                        add = 10
                    Case Else
                        add = 0
                End Select

                Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds = New Rectangle(Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds.Left, Me.CustomKeyboard_1.KeyboardLayouts.Item(0).KeyDescriptors.Item(i).Bounds.Top + add, 24, 45)
            Next i
            '-------------------------------------------
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(30).Bounds = New Rectangle(216, 0, 24, 45)
            ' Keys 30 to 32 form a right-hand column at x 216, 24 wide, at y 0, 45 and 90,
            ' reaching the 240 px edge.
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(31).Bounds = New Rectangle(216, 45, 24, 45)
            Me.CustomKeyboard_1.KeyboardLayouts(0).KeyDescriptors.Item(32).Bounds = New Rectangle(216, 90, 24, 45)
            '----------------------------------------------
            'Nummerntastatur Layout 1 Low Res-------------
            '1.Reihe Punkt, Gleich, Blank, +,-, Klammern eine Tasten links verschoben
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(14).Bounds = New Rectangle(0, 120, 40, 40) 'KlammerAuf
            ' Bottom row of layout 1 at y 120: keys 14, 15, 17 and 16 are 40, 40, 80 and 80 wide,
            ' together 240.
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(15).Bounds = New Rectangle(40, 120, 40, 40) 'KlammerZu
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(17).Bounds = New Rectangle(80, 120, 80, 40) 'GanzeTaste für Blank
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(16).Bounds = New Rectangle(160, 120, 80, 40) 'Gleich
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(17).Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(16).Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(10).Bounds = New Rectangle(120, 90, 60, 30) 'Punkt

            ' Plus, minus and slash form a column at x 180, 60 wide, at y 0, 44 and 88.
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(11).Bounds = New Rectangle(180, 0, 60, 44) 'Plus
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(12).Bounds = New Rectangle(180, 44, 60, 44) 'Minus
            Me.CustomKeyboard_1.KeyboardLayouts(1).KeyDescriptors.Item(13).Bounds = New Rectangle(180, 88, 60, 44) 'Schrägstrich
            'Zwischenräume Layout 1
            For i As Integer = 0 To Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Count - 1
                ' Tops 30, 60, 90 and 120 move down by 4, 8, 12 and 16, and every key grows 4 px
                ' taller. A 30-high row thus becomes 34 high, giving rows at 0, 34, 68, 102 and
                ' 136. The bottom row grows to 44 high and ends at 180, the keyboard height. Tops
                ' 44 and 88 of the right column are not listed, so those keys only grow taller.
                Select Case Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds.Top
                    Case 30
                        add = 4
                    Case 60
                        add = 8
                    Case 90
                        add = 12
                    Case 120
                        add = 16
                    Case Else
                        add = 0
                End Select
                Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds = New Rectangle(Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds.Left, Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds.Top + add, Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds.Width, Me.CustomKeyboard_1.KeyboardLayouts.Item(1).KeyDescriptors.Item(i).Bounds.Height + 4)
            Next

            '-------------------------------------------
            'Navigatorlayout  Layout 2 Low Res-------------
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(1).Bounds = New Rectangle(80, 135, 80, 45) 'links
            ' Layout 2 puts its two arrow keys, each 80 wide, at x 80 and 160 on the bottom row at
            ' y 135.
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(0).Bounds = New Rectangle(160, 135, 80, 45) 'rechts
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(1).Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(0).Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold)
            'Zwischenräume Layout 2
            Reihe = 0
            ' From index 2 on, keys left of x 150 become 27 wide and keys from x 150 on become 26
            ' wide. Each key also moves right by Reihe, the sum of the widening of the earlier
            ' keys in its row. If keys are 25 px apart, lefts 0, 25, 50 become 0, 27, 54. The test
            ' uses each key's Left before its shift.
            For i As Integer = 2 To Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Count - 1
                'Buchstabe vs Sonderzeichen
                Dim Breite_Sonderzeichen As Integer = 2
                If Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Left >= 150 Then
                    Breite_Sonderzeichen = 1
                End If
                Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds = New Rectangle(Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Left + Reihe, Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Top, 25 + Breite_Sonderzeichen, Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Height)
                If i < Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Count - 1 Then
                    If Reihe > 0 AndAlso Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(i + 1).Bounds.Top <> Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(i).Bounds.Top Then
                        Reihe = 0
                        Continue For
                    Else
                        Reihe += Breite_Sonderzeichen

                    End If
                End If

            Next i

            For i As Integer = 0 To Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Count - 1
                ' Same row stacking as layout 0: Top 40 gains 5, Top 80 gains 10, and every key
                ' becomes 45 high.
                Select Case Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Top
                    Case 40
                        add = 5
                    Case 80
                        add = 10
                    Case Else
                        add = 0
                End Select
                Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds = New Rectangle(Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Left, Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Top + add, Me.CustomKeyboard_1.KeyboardLayouts.Item(2).KeyDescriptors.Item(i).Bounds.Width, 45)
            Next i
            ' Keys 11 and 12 fill the first 80 px of the bottom row. They are placed after both
            ' loops, so neither loop changes their final bounds.
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(11).Bounds = New Rectangle(0, 135, 40, 45)
            Me.CustomKeyboard_1.KeyboardLayouts(2).KeyDescriptors.Item(12).Bounds = New Rectangle(40, 135, 40, 45)
            '--------------------------------------------
        End If

    End Sub
#End Region

End Class
