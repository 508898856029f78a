' Implements an input prompt with a title, one entry field and OK/Cancel buttons, and records the
' outcome in the public DialogResult field instead of closing a form. TextBox1 always holds the
' value that Text_eingegeben returns, while the visible editor may be TextBox1, TextBox2 or the
' combo box cmbAuswahl, and TextBox2 and cmbAuswahl copy their text into TextBox1 on every change.
' The constructor picks the layout and Start then sets the focus. Keyboard handlers send Up and
' Down through field, OK and Cancel, and map Enter, Escape, F10 and a remapped Tab key.
Imports NorbeTia.Basis

Public Class ctrlInputbox

    Public ReadOnly Property Text_eingegeben() As String
        Get
            Return TextBox1.Text
        End Get
    End Property

    Dim _Pflichteingabe As Boolean
    Dim _SelectionStart As Integer
    Dim _numerischeEingabe As Boolean
    ''' <summary>
    ''' Stays None until OK passes validation (OK) or the user cancels (Cancel); nothing else resets
    ''' it.
    ''' </summary>
    Public DialogResult As DialogResult = Windows.Forms.DialogResult.None

    ''' <param name="Titel">Anzeige im LabelText. Beispiel: "Bitte eingeben"</param>
    ''' <param name="Pflichteingabe">wenn sich Pflichteingabe auf True wird, dann wird die OK Taste solange disabled, bis etwas eingegeben wird. </param>
    ''' <param name="Text_Vorbelegung">optional; die Vorbelegung, welche sich im Textfeld befindet</param>
    ''' <param name="Feld_Beschriftung">optional; kann man nutzen, um das Textfeld auszulagern in das Detail View</param>
    Sub New(ByVal Titel As String, ByVal Pflichteingabe As Boolean, Optional ByVal Text_Vorbelegung As String = "", Optional ByVal Feld_Beschriftung As String = "", Optional ByVal Combobox_Werte As List(Of String) = Nothing, Optional ByVal SelectionStart As Integer = 0, Optional ByVal numerischeEingabe As Boolean = False)

        ' Dieser Aufruf ist for den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If Funktionen.ist_Hochformat_Bildschirm() Then
            ' In portrait the control is 240 by 80 and the label, buttons and both text boxes move
            ' or shrink by 40 pixels, before the general scaling below.
            Me.Size = New Size(240, 80)
            lbTitel.Width = lbTitel.Width - 40
            cmdOK.Left = cmdOK.Left - 40
            cmdAbbrechen.Left = cmdAbbrechen.Left - 40
            TextBox1.Width = TextBox1.Width - 40
            TextBox2.Width = TextBox2.Width - 40
        End If
        Funktionen.Skalieren(Me, 0, 0)

        _Pflichteingabe = Pflichteingabe
        _SelectionStart = SelectionStart
        _numerischeEingabe = numerischeEingabe

        lbTitel.Text = Titel

        TextBox1.Text = Text_Vorbelegung
        ' TextBox2's TextChanged copies the same value back into TextBox1, so both start equal.
        TextBox2.Text = Text_Vorbelegung

        ' Sets the initial OK state from the preset text; TextBox1_TextChanged only updates it
        ' later when input is mandatory.
        If _Pflichteingabe AndAlso TextBox1.Text.Trim = "" Then
            cmdOK.Enabled = False
        Else
            cmdOK.Enabled = True
        End If

        ' With a field caption, TextBox2 and itmBeschreibung replace TextBox1 as the visible
        ' editor; without one, the title doubles as the on-screen keyboard caption.
        If Feld_Beschriftung.Trim = "" Then
            itmBeschreibung.Text = ""
            TextBox1.Beschreibung_OnScreen_Tastatur = Titel
        Else
            itmBeschreibung.Text = Feld_Beschriftung
            TextBox2.Visible = True
            TextBox1.Visible = False
            TextBox2.Beschreibung_OnScreen_Tastatur = Feld_Beschriftung
        End If

        If Not Combobox_Werte Is Nothing Then
            If Feld_Beschriftung.Trim = "" Then
                ' The combo box takes the place of whichever text box would otherwise be visible,
                ' and both text boxes are hidden.
                cmbAuswahl.Location = TextBox1.Location
                cmbAuswahl.Size = TextBox1.Size
            Else
                cmbAuswahl.Location = TextBox2.Location
                cmbAuswahl.Size = TextBox2.Size
            End If

            TextBox1.Visible = False
            TextBox2.Visible = False

            For Each Wert As String In Combobox_Werte
                cmbAuswahl.Items.Add(Wert)
            Next

            ' Through cmbAuswahl_TextChanged this preset also reaches TextBox1, which the checks
            ' and the result read.
            cmbAuswahl.Text = Text_Vorbelegung
            cmbAuswahl.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Must be called after the constructor, since the visible editor is only known once the layout
    ''' is chosen.
    ''' </summary>
    Public Sub Start()
        Funktionen.Aktiviere_MDI_Hauptfenster_x86()
        If TextBox2.Visible = True Then
            TextBox2.Focus()
            TextBox2.SelectAll()
            ' A position is applied only between 1 and length minus 1; with text "12345", a value
            ' of 3 is applied, while 0 or 5 keeps the whole text selected.
            If _SelectionStart > 0 AndAlso _SelectionStart < TextBox2.Text.Length Then
                TextBox2.SelectionStart = _SelectionStart
            End If
        ElseIf cmbAuswahl.Visible = True Then
            cmbAuswahl.Focus()
            cmbAuswahl.SelectAll()
            If _SelectionStart > 0 AndAlso _SelectionStart < cmbAuswahl.Text.Length Then
                cmbAuswahl.SelectionStart = _SelectionStart
            End If
        Else
            TextBox1.Focus()
            TextBox1.SelectAll()
            If _SelectionStart > 0 AndAlso _SelectionStart < TextBox1.Text.Length Then
                TextBox1.SelectionStart = _SelectionStart
            End If
        End If
    End Sub

    ''' <summary>
    ''' Down goes to OK, or to Cancel when OK is disabled; Up wraps to Cancel. ctrlInputbox_KeyDown
    ''' also runs for these keys.
    ''' </summary>
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TextBox1.KeyDown, TextBox2.KeyDown
        If e.KeyCode = Keys.Down Then
            If cmdOK.Enabled Then
                cmdOK.Focus()
            Else
                cmdAbbrechen.Focus()
            End If
        ElseIf e.KeyCode = Keys.Up Then
            cmdAbbrechen.Focus()
        End If
    End Sub

    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmdOK.KeyDown
        If e.KeyCode = Keys.Down Then
            cmdAbbrechen.Focus()
        ElseIf e.KeyCode = Keys.Up Then
            If TextBox1.Visible = True Then
                TextBox1.Focus()
            ElseIf cmbAuswahl.Visible = True Then
                cmbAuswahl.Focus()
            Else
                TextBox2.Focus()
            End If
        End If
    End Sub

    Private Sub cmdAbbrechen_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmdAbbrechen.KeyDown
        If e.KeyCode = Keys.Down Then
            If TextBox1.Visible = True Then
                TextBox1.Focus()
            ElseIf cmbAuswahl.Visible = True Then
                cmbAuswahl.Focus()
            Else
                TextBox2.Focus()
            End If
        ElseIf e.KeyCode = Keys.Up Then
            If cmdOK.Enabled Then
                cmdOK.Focus()
            Else
                If TextBox1.Visible = True Then
                    TextBox1.Focus()
                ElseIf cmbAuswahl.Visible = True Then
                    cmbAuswahl.Focus()
                Else
                    TextBox2.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Escape cancels from any part of the control; Enter cancels only while Cancel has focus and
    ''' otherwise runs the OK checks.
    ''' </summary>
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextBox1.KeyPress, cmdOK.KeyPress, cmdAbbrechen.KeyPress, TextBox2.KeyPress, cmbAuswahl.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            cmdAbbrechen_Click(Nothing, Nothing)
        End If
        If e.KeyChar = ChrW(Keys.Enter) Then
            e.Handled = True
            If cmdAbbrechen.Focused Then
                cmdAbbrechen_Click(Nothing, Nothing)
            Else
                cmdOK_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' TextBox1 is checked even when TextBox2 or the combo box is shown, which works because
        ' both copy their text into it.
        If _Pflichteingabe AndAlso TextBox1.Text.Trim = "" Then
            Microsoft.VisualBasic.Beep()
            If TextBox1.Visible = True Then
                TextBox1.Focus()
            ElseIf cmbAuswahl.Visible = True Then
                cmbAuswahl.Focus()
            Else
                TextBox2.Focus()
            End If
            Exit Sub
        ElseIf _numerischeEingabe AndAlso Not Global.NorbeTia.Basis.Funktionen.PNR_als_Decimal_möglich(Me.Text_eingegeben) Then
            Microsoft.VisualBasic.Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte einen numerischen Wert eintragen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            If TextBox1.Visible = True Then
                TextBox1.Focus()
            ElseIf cmbAuswahl.Visible = True Then
                cmbAuswahl.Focus()
            Else
                TextBox2.Focus()
            End If
            Exit Sub
        Else
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ctrlInputbox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown, TextBox1.KeyDown, cmdOK.KeyDown, cmdAbbrechen.KeyDown, TextBox2.KeyDown, cmbAuswahl.KeyDown
        ' A key that the keyboard layout maps to Tab, but is not the real Tab key, is replaced by
        ' a sent Tab, with "+" added for Shift-Tab.
        If e.KeyCode <> Keys.Tab AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' F10 acts like OK, including its checks, but only while OK is enabled.
            If cmdOK.Enabled Then
                cmdOK_Click(cmdOK, New EventArgs)
            End If
        End If

    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox1.Text = TextBox2.Text
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Only mandatory input changes OK's state here, so a non-mandatory prompt keeps OK
        ' enabled.
        If _Pflichteingabe Then
            If TextBox1.Text.Trim = "" Then
                cmdOK.Enabled = False
            Else
                cmdOK.Enabled = True
            End If
        End If
    End Sub

    Private Sub cmbAuswahl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAuswahl.TextChanged
        TextBox1.Text = cmbAuswahl.Text
    End Sub
End Class
