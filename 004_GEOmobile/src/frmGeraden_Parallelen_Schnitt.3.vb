' Handles the keyboard for the line-intersection form: KeyDown deals with navigation, function
' keys and Home/End, and KeyPress deals with Escape, Enter, +/- and letter shortcuts. Both
' handlers stop at once while the selection help is shown, or when DetailView1 reports it already
' handled the key; in that case they clear its Key_handled flag. Before focus leaves a
' point-number field (txtPNR_1 to txtPNR_4, txtPNR_N), the entry is completed through
' PNR_Vervollständigen. The new-point field goes through
' Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche, which searches around the current
' coordinates when the field is empty or "0".
Imports System.Globalization
Imports GEO_mobile.Funktionen

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

#Region "Control Tastendruck Events"

#Region "frmGeraden_Parallelen_Schnitt_KeyDown"
    ''' <summary>
    ''' Each branch that consumes the key sets e.Handled and usually exits, so the order of the
    ''' checks decides which meaning a key gets. Later blocks run only for keys that no earlier
    ''' block consumed.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If _Auswahlhilfe_angezeigt Then Return

        ' DetailView1 raises Key_handled when it has already processed this key itself. The flag
        ' is reset here so that the next key press is evaluated normally again.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' A key that the keyboard layout maps to TAB, but that is not the physical Tab key, is
        ' swallowed and re-sent as a real Tab, with the "+" prefix when Shift is held. The real
        ' Tab then arrives as a new event and goes through the Tab handling further down.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If

        ' On the second page, Home and End act as shortcuts for the cmdLinksNeu and cmdRechtsNeu
        ' buttons. While an input field is selected they are left alone, so they can still move
        ' the caret inside the text.
        If DetailView1.CurrentPageIndex = 1 Then
            If e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
                If DetailView_Eingabefeld_selektiert(DetailView1) Then
                    Exit Sub
                End If
                e.Handled = True
                If e.KeyCode = Keys.Home Then
                    cmdLinksNeu_Click(cmdLinksNeu, New System.EventArgs)
                Else
                    cmdRechtsNeu_Click(cmdRechtsNeu, New System.EventArgs)
                End If
                Exit Sub
            End If
        End If

        ' F6, F8, F9 and F10 are compared after Tastaturbelegung.Bereinige_Keycode has normalised
        ' the key code, so remapped hardware keys behave like the standard function keys. F8 and
        ' F9 differ only in the boolean passed to the tab switcher.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
            e.Handled = True
            Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
            Exit Sub
        End If
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
            e.Handled = True
            Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
            Exit Sub
        End If
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
            e.Handled = True
            Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
            Exit Sub
        End If
        ' F10 triggers the main button of the current page: the page switch on page 0 and cmdHinzu
        ' on page 1. It does this only while that button is enabled, but the key is consumed in
        ' every case.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            Select Case DetailView1.CurrentPageIndex
                Case 0
                    If cmdSeiteWechseln.Enabled Then
                        cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                Case 1
                    If cmdHinzu.Enabled Then
                        cmdHinzu_Click(cmdHinzu, New System.EventArgs)
                    End If
            End Select
            Exit Sub
        End If

        ' KeyData includes the modifier keys, so this matches only Tab without Shift. The
        ' point-number completion runs here first; for txtPNR_N with the Neubestimmung point code,
        ' the fourth argument is True. There is no exit, so the Tab handling below runs as well.
        If e.KeyData = Keys.Tab AndAlso DetailView1.Focused Then
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                If DetailView1.SelectedItem Is txtPNR_N AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                    PNR_Vervollständigen(True, False, True, True)
                Else
                    PNR_Vervollständigen(True, False, True, False)
                End If
            End If
        End If

        ' AndAlso binds tighter than OrElse, so this means Down, or Tab without Shift. Between the
        ' buttons, focus moves forward Hinzu, Löschen, then into the form, and LinksNeu,
        ' RechtsNeu, Hinzu.
        If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Down Then
                    ' While a combobox list is open, Down is left to the list so the user can move
                    ' through its entries.
                    If Detailview_Combobox_selektiert(DetailView1) AndAlso CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                End If
                e.Handled = True
                If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 Then
                    PNR_Vervollständigen(False, False, True, False)
                ElseIf DetailView1.SelectedItem Is txtPNR_N Then
                    Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                Else
                    Nächstes_Control()
                End If
            ElseIf cmdHinzu.Focused Then
                cmdLöschen.Focus()
                e.Handled = True
            ElseIf cmdLinksNeu.Focused Then
                cmdRechtsNeu.Focus()
                e.Handled = True
            ElseIf cmdLöschen.Focused Then
                ' From cmdLöschen focus returns into the form at the first usable field. That is
                ' cmbNeupunktArt if it is visible, otherwise txtRaute1 if it is enabled, otherwise
                ' txtPNR_N.
                If cmbNeupunktArt.Visible Then
                    cmbNeupunktArt.SetFocus()
                ElseIf txtRaute1.Enabled Then
                    txtRaute1.SetFocus()
                Else
                    txtPNR_N.SetFocus()
                End If
                e.Handled = True
            ElseIf cmdRechtsNeu.Focused Then
                cmdHinzu.Focus()
                e.Handled = True
            End If
            ' Only a consumed key ends here. A Down or Tab that matched none of these focus cases
            ' falls through to the checks below.
            If e.Handled Then Exit Sub
        End If

        ' Up, or Shift+Tab. Between the buttons this walks the forward cycle in reverse: Löschen,
        ' Hinzu, RechtsNeu, LinksNeu, and from LinksNeu back to cmbOA inside the form.
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Tab AndAlso e.Shift Then
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Up Then
                    If Detailview_Combobox_selektiert(DetailView1) AndAlso CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                End If
                e.Handled = True
                If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                    ' In a point-number field the entry is completed with the third argument False
                    ' before focus moves backwards. This keeps a half-typed number from being left
                    ' behind.
                    PNR_Vervollständigen(False, False, False, False)
                    Vorheriges_Control()
                Else
                    Vorheriges_Control()
                End If
            ElseIf cmdHinzu.Focused Then
                cmdRechtsNeu.Focus()
                e.Handled = True
            ElseIf cmdLinksNeu.Focused Then
                cmbOA.SetFocus()
                e.Handled = True
            ElseIf cmdLöschen.Focused Then
                cmdHinzu.Focus()
                e.Handled = True
            ElseIf cmdRechtsNeu.Focused Then
                cmdLinksNeu.Focus()
                e.Handled = True
            End If
            If e.Handled Then Exit Sub
        End If

        ' Left and Right cycle only among the four buttons. Left goes LinksNeu to Löschen to Hinzu
        ' to RechtsNeu to LinksNeu, and Right goes the other way. SelectedItem is cleared so that
        ' no field inside DetailView1 still looks selected.
        If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
            ' If none of the four buttons has focus, the arrow keys are not consumed and stay with
            ' the focused control.
            If Not cmdHinzu.Focused AndAlso Not cmdLinksNeu.Focused AndAlso Not cmdRechtsNeu.Focused AndAlso Not cmdLöschen.Focused Then GoTo lblWeiter
            e.Handled = True
            If e.KeyCode = Keys.Left Then
                If cmdLinksNeu.Focused Then
                    cmdLöschen.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdRechtsNeu.Focused Then
                    cmdLinksNeu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdHinzu.Focused Then
                    cmdRechtsNeu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdLöschen.Focused Then
                    cmdHinzu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                End If
            Else
                If cmdLöschen.Focused Then
                    cmdLinksNeu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdHinzu.Focused Then
                    cmdLöschen.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdRechtsNeu.Focused Then
                    cmdHinzu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                ElseIf cmdLinksNeu.Focus Then
                    cmdRechtsNeu.Focus()
                    DetailView1.SelectedItem = Nothing
                    Exit Sub
                End If
            End If
        End If
lblWeiter:

        ' F4 in a point-number field fires that field's picker button, or for txtPNR_N lets the
        ' user pick the point from the graphic. In any other field it opens the general selection
        ' help.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso DetailView1.Focused Then
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                If DetailView1.SelectedItem Is txtPNR_1 Then
                    cmdPNR_1.OnClicked(cmdPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.SelectedItem Is txtPNR_2 Then
                    cmdPNR_2.OnClicked(cmdPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.SelectedItem Is txtPNR_3 Then
                    cmdPNR_3.OnClicked(cmdPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.SelectedItem Is txtPNR_4 Then
                    cmdPNR_4.OnClicked(cmdPNR_4, New Resco.Controls.DetailView.ItemEventArgs)
                Else
                    Neupunkt_aus_Grafik_wählen()
                End If
            Else
                Auswahlhilfe_anzeigen()
            End If
        End If

        ' On page 0, End jumps to cmdSeiteWechseln unless an input field is selected, in which
        ' case it moves the caret instead.
        If e.KeyCode = Keys.End Then
            If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub

            Select Case DetailView1.CurrentPageIndex
                Case 0
                    cmdSeiteWechseln.SetFocus()
                Case 1
                    cmdHinzu.Focus()
            End Select
            e.Handled = True
        End If

        ' F1 opens the help text that matches the current page: old points on page 0, new points
        ' on page 1.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                ' AltPunkt
                RTF_anzeigen("Geradenschnitt_Altpunkte.rtf", Me, Nothing)
            ElseIf DetailView1.CurrentPageIndex = 1 Then
                ' Neupunkt
                RTF_anzeigen("Geradenschnitt_Neupunkte.rtf", Me, Nothing)
            End If
            Exit Sub
        End If

    End Sub
#End Region

#Region "frmGeraden_Parallelen_Schnitt_KeyPress"
    ''' <summary>
    ''' Handles character-level input for the form. It starts with the same two early-out guards as
    ''' KeyDown, and additionally discards the key press that follows a click on the
    ''' switch-to-new-point button.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        Dim Eingabe_Parallelpunkt As String
        Dim NrItem As ItemNumeric_MideVo

        If _Auswahlhilfe_angezeigt Then Return

        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        If _Wechsle_zu_Neupunkt_Button_geklickt Then
            ' Der Tastendruck durch enter bei Bestätigung ließe sich rückgängig machen, also verwerfen
            _Wechsle_zu_Neupunkt_Button_geklickt = False
            Exit Sub
        End If

        ' Escape is processed with _Verarbeite_Tastendruck set to True, and the flag is reset
        ' afterwards. Without edit mode and without an on-screen keyboard, Escape first returns to
        ' txtPNR_1, and a second Escape from there cancels the dialog. In the other modes, Escape
        ' cancels at once.
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _Verarbeite_Tastendruck = True
            If Not _Bearbeiten_Modus AndAlso INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                If DetailView1.Focused Then
                    If DetailView1.SelectedItem Is txtPNR_1 OrElse (INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso DetailView1.SelectedItem Is Nothing) Then
                        DialogResult = Windows.Forms.DialogResult.Cancel
                    Else
                        txtPNR_1.SetFocus()
                    End If
                Else
                    txtPNR_1.SetFocus()
                End If
            Else
                DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            _Verarbeite_Tastendruck = False
        End If

        If e.KeyChar = ChrW(Keys.Return) AndAlso DetailView1.Focused Then
            ' On a combobox whose list is closed, Enter is left to the control.
            If Detailview_Combobox_selektiert(DetailView1) AndAlso Not CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub

            If Not DetailView1.SelectedItem Is cmdSeiteWechseln Then
                e.Handled = True
                ' Enter on one of the property fields, cmbOA, or cmbNeupunktArt (once a new-point
                ' number other than "" or "0" is present) skips the remaining fields and goes
                ' straight to cmdHinzu.
                If (DetailView1.SelectedItem Is cmbNeupunktArt AndAlso txtPNR_N.Text <> "0" AndAlso txtPNR_N.Text <> "") _
                OrElse DetailView1.SelectedItem Is txtABM OrElse DetailView1.SelectedItem Is txtDES OrElse DetailView1.SelectedItem Is txtGST OrElse DetailView1.SelectedItem Is txtKST OrElse DetailView1.SelectedItem Is txtSY _
                OrElse DetailView1.SelectedItem Is cmbOA Then
                    DetailView1.SelectedItem = Nothing
                    cmdHinzu.Focus()
                ElseIf DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 Then
                    PNR_Vervollständigen(False, False, True, False)
                ElseIf DetailView1.SelectedItem Is txtPNR_N Then
                    Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                Else
                    Nächstes_Control()
                End If
            Else
                ' The page-switch item is clicked directly. The flag is cleared right afterwards
                ' so that a value set during the click does not cause the next key press to be
                ' discarded.
                cmdSeiteWechseln.OnClicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                _Wechsle_zu_Neupunkt_Button_geklickt = False
            End If
        End If

        ' Typing + or - in the new-point field replaces its text with a number derived by
        ' PNR_Inkrement from the previous new point. For example, at position 3 it uses
        ' _Neupunkte(2).PNR, and at position 0 it starts from 0; "-" passes True. Failures are
        ' swallowed, and the sign itself is never typed.
        If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
            If DetailView1.SelectedItem Is txtPNR_N Then
                Try
                    If _Position_aktuell = 0 Then
                        txtPNR_N.Text = PNR_Inkrement(0, e.KeyChar = "-", 0D)
                    Else
                        txtPNR_N.Text = PNR_Inkrement(_Neupunkte(_Position_aktuell - 1).PNR, e.KeyChar = "-", 0D)
                    End If
                    txtPNR_N.SelectionStart = 0
                    ' A length of 255 selects the whole number, so the next digit typed overwrites
                    ' it.
                    txtPNR_N.SelectionLength = 255
                Catch ex As Exception
                End Try
                e.Handled = True
            End If
        End If

        ' "n", in either case, in any point-number field runs the completion with the second
        ' argument True, and the letter itself is not inserted.
        If Char.ToLower(e.KeyChar) = "n" Then
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                e.Handled = True
                PNR_Vervollständigen(False, True, True, False)
            End If
        End If

        ' "p" in one of the two Raute fields asks for the number of a point that the parallel
        ' should pass through. The field is remembered before the dialog so that the selection can
        ' be restored afterwards.
        If Char.ToLower(e.KeyChar) = "p" AndAlso DetailView1.Focused AndAlso _
        (DetailView1.SelectedItem Is txtRaute1 OrElse DetailView1.SelectedItem Is txtRaute2) Then
            e.Handled = True
            NrItem = DetailView1.SelectedItem
            Eingabe_Parallelpunkt = Inputbox("Parallele durch einen Punkt (PNR):", True, "", "", False, Nothing, 0, True)
            ' A blank or whitespace-only answer leaves the stored parallel point unchanged and
            ' skips the recalculation.
            If Eingabe_Parallelpunkt.Trim <> "" Then
                If NrItem Is txtRaute1 Then
                    _Neupunkte(Position_aktuell).Parallelpunkt1_PNR = Eingabe_Parallelpunkt.Trim
                Else
                    _Neupunkte(Position_aktuell).Parallelpunkt2_PNR = Eingabe_Parallelpunkt.Trim
                End If
                Berechnen()
            End If
            DetailView1.SelectedItem = NrItem
        End If

        ' This check comes before the point-number field handling, so on page 0 "z" switches the
        ' page even while a point-number field is selected.
        If DetailView1.Pages(0).IsCurrent AndAlso Char.ToLower(e.KeyChar) = Char.ToLower("Z"c) Then
            cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
            e.Handled = True
            Exit Sub
        End If

        ' Every other key typed in a point-number field goes to the shared point-number input
        ' routine, together with e.Handled. The exit keeps the decimal and shortcut handling below
        ' from applying to these fields.
        If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_4 OrElse DetailView1.SelectedItem Is txtPNR_N Then
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
            Exit Sub
        End If

        ' When the current culture uses a comma as decimal separator, a typed "." is swallowed and
        ' a "," is sent instead. For example, typing 1.5 enters 1,5.
        If e.KeyChar = "." AndAlso NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            e.Handled = True
            SendKeys(",")
        End If

        ' Letter shortcuts apply only while one of the four buttons has focus, so inside the form
        ' the letters are typed as text. Each shortcut selects its field and marks any existing
        ' text, so that new input replaces it.
        If Not DetailView1.Focused AndAlso (cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused) Then
            Select Case Char.ToLower(e.KeyChar)
                Case Char.ToLower("C"c)
                    If cmbNeupunktArt.Visible Then
                        DetailView1.SelectedItem = cmbNeupunktArt
                    End If
                Case Char.ToLower("Y"c)
                    DetailView1.SelectedItem = txtSY
                    If txtSY.Text IsNot Nothing AndAlso txtSY.Text.Length > 0 Then
                        txtSY.SelectionStart = 0
                        txtSY.SelectionLength = txtSY.Text.Length
                    End If
                Case Char.ToLower("M"c)
                    DetailView1.SelectedItem = txtABM
                    If txtABM.Text IsNot Nothing AndAlso txtABM.Text.Length > 0 Then
                        txtABM.SelectionStart = 0
                        txtABM.SelectionLength = txtABM.Text.Length
                    End If
                Case Char.ToLower("T"c)
                    DetailView1.SelectedItem = txtGST
                    If txtGST.Text IsNot Nothing AndAlso txtGST.Text.Length > 0 Then
                        txtGST.SelectionStart = 0
                        txtGST.SelectionLength = txtGST.Text.Length
                    End If
                Case Char.ToLower("K"c)
                    DetailView1.SelectedItem = txtKST
                    If txtKST.Text IsNot Nothing AndAlso txtKST.Text.Length > 0 Then
                        txtKST.SelectionStart = 0
                        txtKST.SelectionLength = txtKST.Text.Length
                    End If
                Case Char.ToLower("D"c)
                    DetailView1.SelectedItem = txtDES
                    If txtDES.Text IsNot Nothing AndAlso txtDES.Text.Length > 0 Then
                        txtDES.SelectionStart = 0
                        txtDES.SelectionLength = txtDES.Text.Length
                    End If
                Case Char.ToLower("A"c)
                    DetailView1.SelectedItem = cmbOA
            End Select
        End If
    End Sub
#End Region

#End Region ' Control Tastendruck Events

#Region "Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche"
    ''' <summary>
    ''' Completes the new-point field on Enter or Down. An empty or "0" field is filled by searching
    ''' for a point around the current new point's Y and X, with a selection dialog. Any other value
    ''' goes through the normal point-number completion.
    ''' </summary>
    Private Sub Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
        Dim PNR As String

        ' The detail view values are refreshed before the field text and the current new point are
        ' read.
        Aktualisiere_Detailview_Werte(True)

        If txtPNR_N.Text.Trim = "" OrElse txtPNR_N.Text.Trim = "0" Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren(False, False)

            PNR = PNR_im_Umkreis_suchen_mit_Auswahldialog(_Neupunkte(Position_aktuell).Y, _Neupunkte(Position_aktuell).X, 0)

            If PNR <> "" Then
                ' The search result may carry a leading "N" or "A". The Tag is set to True for "A"
                ' and False for "N", and the letter is removed: "A 17" becomes the value "17" with
                ' Tag True. Any other result is used as it is, and the Tag keeps its previous
                ' value.
                If PNR.StartsWith("N") OrElse PNR.StartsWith("A") Then
                    txtPNR_N.Tag = PNR.StartsWith("A")
                    PNR = PNR.Substring(1).Trim
                End If
                txtPNR_N.Value = PNR
                ' The property fields are pre-filled for the chosen point and focus goes to
                ' cmdHinzu, ready to add it. An empty search result sends focus back to the
                ' new-point field instead.
                PNR_Eigenschaftsfelder_vorbelegen(CStr(txtPNR_N.Value), CBool(txtPNR_N.Tag), txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                cmdHinzu.Focus()
            Else
                txtPNR_N.SetFocus()
            End If
        Else
            PNR_Vervollständigen(False, False, True, False)
        End If
    End Sub
#End Region

End Class
