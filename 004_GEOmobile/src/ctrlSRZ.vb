' Shows a small entry form for three measured values (txtStrecke, txtRichtung, txtZenit) and
' exposes them as S, R and Z, parsed from the box text. It also publishes OK or Cancel through the
' public DialogResult field. The constructor writes the starting values into the boxes with a
' decimal point, which is the form TextBox_getDouble parses back. The key handlers limit typing to
' digits and one point. They also move focus through a fixed ring of the three boxes and the two
' buttons. Escape, Enter, arrows, Tab and F10 all act as shortcuts.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Public Class ctrlSRZ
''' <summary>
''' The buttons, Escape and F10 only set this field and close nothing themselves. It stays None
''' until one of them fires.
''' </summary>
Public DialogResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.None

Public ReadOnly Property S() As Double
    Get
        Return TextBox_getDouble(txtStrecke)
    End Get
End Property
Public ReadOnly Property R() As Double
    Get
        Return TextBox_getDouble(txtRichtung)
    End Get
End Property
Public ReadOnly Property Z() As Double
    Get
        Return TextBox_getDouble(txtZenit)
    End Get
End Property

Public Sub New(ByVal S As Double, ByVal R As Double, ByVal Z As Double, Optional ByVal Überschrift As String = "")
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Funktionen.Skalieren(Me, 0, 0)

    ' Under a culture with a decimal comma the formatted text would hold a comma. The replace
    ' turns it into a point so the invariant parse reads it back, e.g. 12.5 gives "12,500" and
    ' then "12.500".
    txtStrecke.Text = TextBox_Formatierung(txtStrecke, S).Replace(",", ".")
    txtRichtung.Text = TextBox_Formatierung(txtRichtung, R).Replace(",", ".")
    txtZenit.Text = TextBox_Formatierung(txtZenit, Z).Replace(",", ".")
    ' An empty title falls back to a fixed default heading.
    If Überschrift = "" Then
        lbTitel.Text = "Meßwerte eingeben"
    Else
        lbTitel.Text = Überschrift
    End If
End Sub

Public Sub Start()
    txtStrecke.Focus()
End Sub

Public Sub ctrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, DetailView1.KeyPress, cmdOK.KeyPress, cmdAbbrechen.KeyPress, txtStrecke.KeyPress, txtRichtung.KeyPress, txtZenit.KeyPress
    If e.KeyChar = ChrW(Keys.Escape) Then 'ESC
        e.Handled = True 'Escape-Ton verhindern
        ' Escape goes straight to the cancel handler, which only sets DialogResult to Cancel.
        cmdAbbrechen_Click(Nothing, Nothing)
    End If
    If e.KeyChar = ChrW(Keys.Enter) Then 'Enter
        ' On a focused button Enter is left unhandled so the button keeps its own behaviour. In a
        ' text box Enter advances focus like Down.
        If cmdOK.Focused = False AndAlso cmdAbbrechen.Focused = False Then 'Return in Button zulassen, sonst toggelt er nicht...
            e.Handled = True
            Nächstes_Control()
        End If
    End If
End Sub

''' <summary>
''' Ring order is txtStrecke, txtRichtung, txtZenit, cmdOK, cmdAbbrechen, then back to txtStrecke.
''' If none of these has focus, nothing moves.
''' </summary>
Private Sub Nächstes_Control()
    If txtStrecke.Focused = True Then 'Strecke
        txtRichtung.Focus()
    ElseIf txtRichtung.Focused = True Then 'Richtung
        txtZenit.Focus()
    ElseIf txtZenit.Focused = True Then
        cmdOK.Focus()
    ElseIf cmdOK.Focused = True Then
        cmdAbbrechen.Focus()
    ElseIf cmdAbbrechen.Focused = True Then
        txtStrecke.Focus()
    End If
End Sub

Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
    DialogResult = Windows.Forms.DialogResult.OK
End Sub

Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
    DialogResult = Windows.Forms.DialogResult.Cancel
End Sub

Public Sub ctrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, cmdOK.KeyDown, cmdAbbrechen.KeyDown, txtStrecke.KeyDown, txtRichtung.KeyDown, txtZenit.KeyDown, DetailView1.KeyDown
    If e.KeyCode <> Keys.Tab Then
        ' A key that Tastaturbelegung maps to its TAB key, but which is not the real Tab, is
        ' re-sent as Tab with Shift kept. The real Tab then takes the ring branches below.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If
    End If
    If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
        e.Handled = True
        ' F10 confirms only while cmdOK is enabled. Otherwise the key is swallowed with no effect.
        If cmdOK.Enabled = True Then
            cmdOK_Click(cmdOK, New System.EventArgs)
            Exit Sub
        End If
    ElseIf e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then 'Pfeil unten oder Tab
        e.Handled = True
        Nächstes_Control()
    ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then 'Pfeil oben oder Shift+Tab
        e.Handled = True
        If txtStrecke.Focused = True Then 'Strecke
            cmdAbbrechen.Focus()
        ElseIf txtRichtung.Focused = True Then 'Richtung
            txtStrecke.Focus()
        ElseIf txtZenit.Focused = True Then
            txtRichtung.Focus()
        ElseIf cmdOK.Focused = True Then
            txtZenit.Focus()
        ElseIf cmdAbbrechen.Focused = True Then
            cmdOK.Focus()
        End If
    End If
End Sub

Private Sub txtSRZ_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStrecke.GotFocus, txtRichtung.GotFocus, txtZenit.GotFocus
    ' Selecting the whole text on entry lets the first keystroke replace the old value.
    CType(sender, MideVo_Controls.Textbox_MideVo).SelectAll()
End Sub

Private Sub txtSRZ_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtStrecke.KeyPress, txtRichtung.KeyPress, txtZenit.KeyPress
    ' Digits and Backspace pass and a second point is blocked. A comma is swallowed and a point is
    ' sent instead, which then meets the same one-point check. Every other character, including a
    ' minus sign, is rejected.
    Select Case Char.ToLower(e.KeyChar)
        Case "0"c To "9"c
            'OK
        Case "."c 'Punkt (DE)
            With CType(sender, MideVo_Controls.Textbox_MideVo)
                If .Text.Contains(".") Then
                    e.Handled = True
                End If
            End With
        Case ","c 'Komma
            e.Handled = True 'Komma-Ton verhindern.
            Funktionen.SendKeys(".")
        Case ChrW(Keys.Back) 'BackSpace
        Case Else
            e.Handled = True
    End Select
End Sub

Private Sub txtRichtung_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStrecke.LostFocus, txtRichtung.LostFocus, txtZenit.LostFocus
    Dim txtbox As MideVo_Controls.Textbox_MideVo = CType(sender, MideVo_Controls.Textbox_MideVo)
    ' Leaving a non-empty box rewrites it in the fixed format, e.g. "3.5" in txtStrecke becomes
    ' "3.500". An empty box stays empty although its property reads 0.
    If txtbox.Text.Trim <> "" Then
        txtbox.Text = TextBox_Formatierung(txtbox, TextBox_getDouble(txtbox)).Replace(",", ".")
    End If
End Sub

''' <summary>
''' Text is kept with a decimal point, which is parsed independently of the current culture. Empty or
''' unparsable text gives 0, so S, R and Z never throw.
''' </summary>
Private Shared Function TextBox_getDouble(ByVal txtbox As MideVo_Controls.Textbox_MideVo) As Double
    Try
        TextBox_getDouble = Double.Parse(txtbox.Text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture)
    Catch ex As Exception
        TextBox_getDouble = 0
    End Try
End Function

''' <summary>
''' txtStrecke gets three decimals and the other two boxes get four. Both go through the current
''' culture, which is why callers replace the comma.
''' </summary>
Private Function TextBox_Formatierung(ByVal txtbox As MideVo_Controls.Textbox_MideVo, ByVal Wert As Double) As String
    If txtbox Is txtStrecke Then
        Return Wert.ToString("0.000")
    Else
        Return Wert.ToString("0.0000")
    End If
End Function

End Class
