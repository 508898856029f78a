''' <summary>
''' A user control that asks whether a parallel line should be drawn and at what offset, and reports
''' OK or Cancel through its public DialogResult field instead of closing a form. Keyboard handlers
''' move focus around a fixed ring: the checkbox item in the detail view, the offset textbox, OK,
''' Cancel, then back to the start. Enter, Down and Tab move forward; Up and Shift+Tab move
''' backward. The offset is read with invariant parsing after commas become points. It is rewritten
''' with three decimals when the textbox loses focus.
''' </summary>
Public Class ctrlLinienerfassung_NurParalleleÄndern
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Stays None until OK or Cancel (by button, Esc or F10) sets it. Nothing in this control
    ''' resets it, so a reused instance keeps its last result.
    ''' </summary>
    Public DialogResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

#Region " Windows-Formular-Designer generierter Code "

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows-Formular-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Skalieren(Me, 0, 0)
    End Sub

#End Region

    ''' <summary>
    ''' If parallel drawing is already checked, focus goes straight to the offset field. Otherwise
    ''' the detail view gets focus and the checkbox item is selected inside it.
    ''' </summary>
    Public Sub Start()
        If chkParallel.Checked Then
            txtParallelmaß.Focus()
        Else
            DetailView_MideVo1.Focus()
            chkParallel.SetFocus()
        End If
    End Sub

    Public Property Parallele_zeichnen As Boolean
        Get
            Return chkParallel.Checked
        End Get
        Set(value As Boolean)
            chkParallel.Checked = value
        End Set
    End Property

    Public Property Parallelmaß As Double
        Get
            ' Empty or unparseable text yields 0, so this getter never throws.
            Return TextBox_getDouble(txtParallelmaß)
        End Get
        Set(value As Double)
            ' Formatting follows the current culture, so 1.5 becomes "1,500" under a comma
            ' culture. The getter still reads that back as 1.5 because it replaces the comma.
            txtParallelmaß.Text = TextBox_Formatierung(txtParallelmaß, value)
        End Set
    End Property


    Private Sub chkParallel_Changed(sender As System.Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles chkParallel.Changed
        ' Keeps the offset field disabled whenever parallel drawing is unchecked.
        txtParallelmaß.Enabled = chkParallel.Checked
    End Sub

#Region "Tastatur"

    Public Sub ctrl_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress, DetailView_MideVo1.KeyPress, cmdAbbrechen.KeyPress, cmdOK.KeyPress, txtParallelmaß.KeyPress

        If e.KeyChar = Chr(27) Then ' Esc
            e.Handled = True
            cmdAbbrechen_Click(Nothing, Nothing)
        End If

        If e.KeyChar = Chr(13) Then ' enter
            ' Enter on OK or Cancel is not consumed; anywhere else it advances focus the same way
            ' Down does.
            If cmdOK.Focused = False AndAlso cmdAbbrechen.Focused = False Then
                e.Handled = True
                Nächstes_Control()
            End If
        End If

        ' Outside the offset field, a typed point is swallowed and sent again as a comma when the
        ' culture uses comma decimals.
        If CStr(e.KeyChar) = "." AndAlso txtParallelmaß.Focused = False AndAlso System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            ' bei ,-Dezimaltrennzeichen den Punkt auf der Tastatur als Komma senden
            e.Handled = True
            Funktionen.SendKeys(",")
        End If

        ' The offset field accepts only digits, Backspace, a single point and a leading minus.
        If txtParallelmaß.Focused OrElse sender Is txtParallelmaß Then
            If e.Handled = False Then
                Select Case Char.ToLower(e.KeyChar)
                    Case "0"c To "9"c, Convert.ToChar(Keys.Back)
                    Case "."c
                        If txtParallelmaß.Text.Contains(".") Then e.Handled = True
                    Case "-"c
                        ' A minus replacing the whole selected text is always allowed. Otherwise
                        ' it is only allowed at position 0 when no minus exists yet. With "2.5"
                        ' and the caret at 0 it passes; with the caret at 3 it is rejected.
                        If txtParallelmaß.Text <> txtParallelmaß.SelectedText Then
                            ' nicht der gesamte Text markiert => Wert noch behalten
                            If txtParallelmaß.SelectionStart <> 0 OrElse txtParallelmaß.Text.Contains("-") Then
                                ' Zeichen würde nur an erster Stelle gespeichert
                                e.Handled = True
                            End If
                        End If
                    ' The comma is re-sent as a point, which comes back through this handler and
                    ' is then checked against any existing point.
                    Case ","c ' PunktErsetzer
                        e.Handled = True
                        Funktionen.SendKeys(".")
                    Case Else ' außer Ziffern nichts zulassen (auch Buchstaben nicht, weil Disto-Hotkey sonst nicht funktioniert)
                        e.Handled = True
                End Select
            End If
        End If

    End Sub

    Private Sub Nächstes_Control()
        If DetailView_MideVo1.Focused AndAlso DetailView_MideVo1.SelectedItem Is chkParallel Then
            txtParallelmaß.Focus()
        ElseIf txtParallelmaß.Focused Then
            cmdOK.Focus()
        ElseIf cmdOK.Focused Then
            cmdAbbrechen.Focus()
        ElseIf cmdAbbrechen.Focused Then
            DetailView_MideVo1.Focus()
            chkParallel.SetFocus()
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub ctrl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown, DetailView_MideVo1.KeyDown, cmdAbbrechen.KeyDown, cmdOK.KeyDown, txtParallelmaß.KeyDown
        ' A key that Bereinige_Keycode maps to Tab, other than the real Tab key, is turned into a
        ' Tab keystroke. Shift is kept as "+".
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then ' aus Internetrecherche funktioniert nicht so richtig
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs)

        ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
            e.Handled = True
            Nächstes_Control()
        ElseIf e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Tab AndAlso e.Shift Then
            e.Handled = True
            ' The backward ring runs: textbox to checkbox, checkbox to Cancel, OK to textbox,
            ' Cancel to OK.
            If txtParallelmaß.Focused Then
                DetailView_MideVo1.Focus()
                chkParallel.SetFocus()
            ElseIf DetailView_MideVo1.Focused AndAlso DetailView_MideVo1.SelectedItem Is chkParallel Then
                cmdAbbrechen.Focus()
            ElseIf cmdOK.Focused Then
                txtParallelmaß.Focus()
            ElseIf cmdAbbrechen.Focused Then
                cmdOK.Focus()
            End If
        End If
    End Sub


    Private Sub txtParallelmaß_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParallelmaß.GotFocus
        ' Selecting everything lets the next digit or minus replace the whole value.
        DirectCast(sender, MideVo_Controls.Textbox_MideVo).SelectAll()
    End Sub

    Private Sub txtRichtung_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtParallelmaß.LostFocus
        Dim txtbox As MideVo_Controls.Textbox_MideVo = CType(sender, MideVo_Controls.Textbox_MideVo)
        If txtbox.Text.Trim <> "" Then
            ' Normalises the text to three decimals with a point: "2,5" parses to 2.5 and becomes
            ' "2.500". Blank text is left untouched.
            txtbox.Text = TextBox_Formatierung(txtbox, TextBox_getDouble(txtbox)).Replace(",", ".")
        End If
    End Sub

    Private Shared Function TextBox_getDouble(txtbox As MideVo_Controls.Textbox_MideVo) As Double
        Try
            ' Replacing commas lets both separators parse, so "1,5" gives 1.5. Text like "1.2.3"
            ' fails and returns 0.
            Return Double.Parse(txtbox.Text.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function TextBox_Formatierung(txtbox As MideVo_Controls.Textbox_MideVo, Wert As Double) As String
        Return Wert.ToString("0.000")
    End Function

#End Region


End Class
