' Handles keyboard input for a three-page transformation form and completes point numbers as they
' are typed. The KeyDown handler checks keys in a fixed priority: overlay and one-shot suppression
' flags, the TAB repair, Home/End on page 2, the function keys, arrow movement inside the two
' grids, forward/backward focus moves, the button-row arrows, F4, End/Escape and F1.
' PNR_Vervollständigen completes a number either in the active control-point grid cell (page 0) or
' in the old/new number fields (page 2), stores whether an existing point matched, and can move
' focus on. Nächstes_Control and Vorheriges_Control define a hand-made focus order across the
' detail view, both grids and the standalone buttons.
Imports GEO_mobile.Globale_Objekte

Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Branches that consume a key set e.Handled and leave with Exit Sub so later branches cannot
    ''' act on the same key; the button-row arrows, F4, End, Escape and F1 branches do not exit and
    ''' simply run to the end.
    ''' </summary>
    Private Sub frmTransformation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' While the distance control or the selection helper is shown, the form ignores every key
        ' so the overlay keeps its own input.
        If _ctrlStrecken_angezeigt = True Then Exit Sub
        If _Auswahlhilfe_angezeigt = True Then Exit Sub
        ' Key_handled is a one-shot flag: if the detail view already processed this key, the flag
        ' is reset and the form does nothing, so the key is not acted on twice.
        If DetailView1.Key_handled = True Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' A key whose cleaned code maps to TAB but is not the real Tab key is swallowed and sent
        ' again as a genuine Tab, with "+" prefixed when Shift was held; the re-sent key comes
        ' back as Keys.Tab and is handled by the Tab branches further down.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            'der Pocket PC sendet bei einem Fingerdruck auf die TAB-Taste immer "SHIFT"+TAB!
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "")) & "{TAB}")
            Exit Sub
        End If

        ' Only on page 2 do Home and End act as shortcuts for the left and right buttons; on other
        ' pages they fall through to the End handling below.
        If DetailView1.CurrentPageIndex = 2 Then
            If ((e.KeyCode = Keys.Home) OrElse (e.KeyCode = Keys.End)) Then
                'wenn ein Eingabefeld selektiert ist, dann soll die HOME bzw Pos1 Taste innerhalb des Eingabefelds arbeiten
                If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) = True Then Exit Sub

                e.Handled = True
                If e.KeyCode = Keys.Home Then cmdLinksNeu_Click(cmdLinksNeu, New System.EventArgs) Else cmdRechtsNeu_Click(cmdRechtsNeu, New System.EventArgs)
                Exit Sub
            End If
        End If

        ' F6 opens the telemetry/tachymeter menu for this form.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then 'F6
            e.Handled = True
            Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False)
            Exit Sub
        End If

        ' F8 and F9 call the same tab-switching helper, with False and True respectively.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
            e.Handled = True
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
            Exit Sub
        End If
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
            e.Handled = True
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
            Exit Sub
        End If
        ' F10 runs the main action of the current page, but only when that page's button is
        ' enabled, so a step that is disabled cannot be started from the keyboard either.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            Select Case DetailView1.CurrentPageIndex
                Case 0 '--> WEITER
                    If cmdSeiteWechseln.Enabled Then cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                Case 1 '--> TRANSFORMIEREN
                    If cmdTransformation.Enabled Then cmdTransformation_Clicked(cmdTransformation, New Resco.Controls.DetailView.ItemEventArgs)
                Case 2 '--> HINZUFÜGEN
                    If cmdHinzu.Enabled Then cmdHinzu_Click(cmdHinzu, New System.EventArgs)
            End Select
            Exit Sub
        End If

        ' Arrow keys in the control-point grid move the active cell and do nothing at the grid
        ' edges; before leaving a cell in edit mode the edit is ended and the number completed, so
        ' the value is committed before another cell becomes active.
        If (Grid_Paßpunkte.Focused = True) OrElse (Grid_Paßpunkte.EditingTextBox.Focused) Then
            If e.KeyCode = Keys.Down Then
                If Grid_Paßpunkte.ActiveRowIndex >= Grid_Paßpunkte.Rows.Count - 1 Then Exit Sub
                If Grid_Paßpunkte.SelectedCell.IsInEditMode = True Then SmartGrid_EndEdit(Grid_Paßpunkte)
                PNR_Vervollständigen(False, False, True, False)
                Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex + 1, Grid_Paßpunkte.ActiveColumnIndex)
                Exit Sub
            ElseIf e.KeyCode = Keys.Up Then
                If Grid_Paßpunkte.ActiveRowIndex <= 0 Then Exit Sub
                If Grid_Paßpunkte.SelectedCell.IsInEditMode = True Then SmartGrid_EndEdit(Grid_Paßpunkte)
                PNR_Vervollständigen(False, False, True, False)
                Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex - 1, Grid_Paßpunkte.ActiveColumnIndex)
                Exit Sub
            ElseIf e.KeyCode = Keys.Left Then
                If Grid_Paßpunkte.ActiveColumnIndex <= 0 Then Exit Sub
                If Grid_Paßpunkte.SelectedCell.IsInEditMode = True Then
                    ' Left leaves an edited cell only when the caret is at position 0; otherwise
                    ' the key is left to move the caret inside the text.
                    If Grid_Paßpunkte.EditingTextBox.SelectionStart = 0 Then
                        SmartGrid_EndEdit(Grid_Paßpunkte)
                        PNR_Vervollständigen(False, False, True, False)
                        Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, Grid_Paßpunkte.ActiveColumnIndex - 1)
                    End If
                Else
                    Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, Grid_Paßpunkte.ActiveColumnIndex - 1)
                End If
                Exit Sub
            ElseIf e.KeyCode = Keys.Right Then
                If Grid_Paßpunkte.ActiveColumnIndex >= Grid_Paßpunkte.Columns.Count - 1 Then Exit Sub
                If Grid_Paßpunkte.SelectedCell.IsInEditMode = True Then
                    ' Right leaves an edited cell only when the caret stands after the last
                    ' character, mirroring the Left rule.
                    If Grid_Paßpunkte.EditingTextBox.SelectionStart = Grid_Paßpunkte.EditingTextBox.TextLength Then
                        SmartGrid_EndEdit(Grid_Paßpunkte)
                        PNR_Vervollständigen(False, False, True, False)
                        Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, Grid_Paßpunkte.ActiveColumnIndex + 1)
                    End If
                Else
                    Grid_Paßpunkte.ActivateCell(Grid_Paßpunkte.ActiveRowIndex, Grid_Paßpunkte.ActiveColumnIndex + 1)
                End If
                Exit Sub
            End If
        ElseIf Grid_Ergebnisse.Focused = True Then
            ' The result grid supports only row movement; Left and Right fall through to the
            ' generic handling below.
            If e.KeyCode = Keys.Down Then
                If Grid_Ergebnisse.ActiveRowIndex >= Grid_Ergebnisse.Rows.Count - 1 Then Exit Sub
                Grid_Ergebnisse.ActiveRowIndex += 1
                Exit Sub
            ElseIf e.KeyCode = Keys.Up Then
                If Grid_Ergebnisse.ActiveRowIndex <= 0 Then Exit Sub
                Grid_Ergebnisse.ActiveRowIndex -= 1
                Exit Sub
            End If
        End If

        ' This applies only to a plain Tab with no modifiers, in single-point mode (index 0).
        ' There the list of matches is forced. For a new point with code Neubestimmung, numbers
        ' are also listed when their LST does not match. The plain-Tab branch below is then
        ' skipped.
        If e.KeyData = Keys.Tab Then
            If DetailView1.Focused Then
                If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
                    If cmbEinzel_oder_Gruppe.SelectedIndex = 0 Then
                        If DetailView1.SelectedItem Is txtPNR_neu AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                            PNR_Vervollständigen(True, False, True, True)
                        Else
                            PNR_Vervollständigen(True, False, True)
                        End If
                        e.Handled = True
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Down and unshifted Tab move forward; on a number field the completion is run with
        ' auto-advance, which moves the selection itself, so Nächstes_Control is called only for
        ' other items.
        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = False) Then
            ' When an open combobox list is showing, Down is left to the list instead of moving
            ' focus.
            If (DetailView1.Focused) AndAlso e.KeyCode = Keys.Down AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) Then
                If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
            End If

            e.Handled = True
            If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
                PNR_Vervollständigen(False, False, True)
            Else
                Nächstes_Control()
            End If
            Exit Sub
        ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift = True) Then
            If (DetailView1.Focused) AndAlso e.KeyCode = Keys.Up AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) Then
                If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
            End If

            e.Handled = True
            If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
                ' Completion runs with auto-advance off, which reselects the same field, and only
                ' then is focus moved back, so the number is completed before leaving.
                PNR_Vervollständigen(False, False, False)
                Vorheriges_Control()
            Else
                Vorheriges_Control()
            End If
            Exit Sub
        End If

        ' Left cycles Streckendifferenz to TrafoSpeichern to Transformation and back to
        ' Streckendifferenz, skipping Streckendifferenz while it is hidden; Right below walks the
        ' same ring the other way.
        If e.KeyCode = Keys.Left Then
            If DetailView1.SelectedItem Is cmdStreckendifferenz Then
                DetailView1.SelectedItem = cmdTrafoSpeichern
                e.Handled = True
            ElseIf DetailView1.SelectedItem Is cmdTransformation Then
                If cmdStreckendifferenz.Visible Then
                    DetailView1.SelectedItem = cmdStreckendifferenz
                    e.Handled = True
                Else
                    DetailView1.SelectedItem = cmdTrafoSpeichern
                    e.Handled = True
                End If
            ElseIf DetailView1.SelectedItem Is cmdTrafoSpeichern Then
                DetailView1.SelectedItem = cmdTransformation
                e.Handled = True
            End If
        End If

        If e.KeyCode = Keys.Right Then
            If DetailView1.SelectedItem Is cmdTrafoSpeichern Then
                If cmdStreckendifferenz.Visible Then
                    DetailView1.SelectedItem = cmdStreckendifferenz
                    e.Handled = True
                Else
                    DetailView1.SelectedItem = cmdTransformation
                    e.Handled = True
                End If
            ElseIf DetailView1.SelectedItem Is cmdTransformation Then
                DetailView1.SelectedItem = cmdTrafoSpeichern
                e.Handled = True
            ElseIf DetailView1.SelectedItem Is cmdStreckendifferenz Then
                DetailView1.SelectedItem = cmdTransformation
                e.Handled = True
            End If
        End If

        ' F4 only acts while the detail view has focus: on a number field it raises the click of
        ' the matching helper button, otherwise the general selection helper opens; e.Handled is
        ' not set here.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then 'F4
            If DetailView1.Focused Then 'Punktnummer-Auswahlhilfe anzeigen
                If DetailView1.SelectedItem Is txtPNR_alt OrElse DetailView1.SelectedItem Is txtPNR_neu Then
                    If DetailView1.SelectedItem Is txtPNR_alt Then
                        cmdPNR_alt.OnClicked(cmdPNR_alt, New Resco.Controls.DetailView.ItemEventArgs)
                    Else
                        cmdPNR_neu.OnClicked(cmdPNR_neu, New Resco.Controls.DetailView.ItemEventArgs)
                    End If
                Else
                    Auswahlhilfe_anzeigen()
                End If
            End If
        End If

        ' End jumps to the current page's main button unless an input field is selected, where End
        ' stays inside the text.
        If e.KeyCode = Keys.End Then
            If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) = True Then Exit Sub

            Select Case DetailView1.CurrentPageIndex
                Case 0 '--> WEITER
                    cmdSeiteWechseln.SetFocus()
                Case 1 '--> BERECHNEN
                    cmdTransformation.SetFocus()
                Case 2 '--> HINZUFÜGEN
                    cmdHinzu.Focus()
            End Select
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            ' In manual edit mode Escape closes at once; otherwise the result depends on the page
            ' and on whether this is an automatic polar-point run.
            If (_Bearbeiten_Modus = True) AndAlso (_ist_Bearbeitenmodus_Automatik = False) Then
                Me.Close()
            Else
                Dim txt As String = "Auswertung abbrechen?"
                ' On page 0 the form closes in every case except when an automatic polar run is
                ' cancelled by answering No, which returns focus to the next-page button instead.
                If DetailView1.CurrentPageIndex = 0 Then
                    If (_Polarpunkt_Transformation = True) AndAlso (_ist_Bearbeitenmodus_Automatik = True) Then
                        If Funktionen.Messagebox_mit_Standardbuttons_anzeigen(txt, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) <> MsgBoxResult.Yes Then
                            cmdSeiteWechseln.SetFocus()
                            Exit Sub
                        Else
                            ' The cancellation flag is set before Berechnen is called, and the
                            ' form is closed right after.
                            Neuauswertung_wurde_abgebrochen = True
                            Berechnen()
                        End If
                    End If
                    Me.Close()
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    ' On page 1 a non-polar transformation goes back to correcting the control
                    ' points instead of closing; the polar case repeats the page 0 confirmation.
                    If (_Polarpunkt_Transformation = False) Then
                        Paßpunkte_korrigieren()
                    Else
                        If (_ist_Bearbeitenmodus_Automatik = True) Then
                            If Funktionen.Messagebox_mit_Standardbuttons_anzeigen(txt, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) <> MsgBoxResult.Yes Then
                                cmdTransformation.SetFocus()
                                Exit Sub
                            Else
                                Neuauswertung_wurde_abgebrochen = True
                                Berechnen()
                            End If
                        End If
                        Me.Close()
                    End If
                ElseIf DetailView1.CurrentPageIndex = 2 Then
                    ' On page 2 Escape always returns to correcting the control points.
                    Paßpunkte_korrigieren()
                End If
            End If
        End If

        ' F1 shows the help file that belongs to the current page; the three pages have separate
        ' files.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then 'F1
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                Funktionen.RTF_anzeigen("Transformation_Paßpunkte.rtf", Me, Nothing)
            ElseIf DetailView1.CurrentPageIndex = 1 Then
                Funktionen.RTF_anzeigen("Transformation_Ergebnisse.rtf", Me, Nothing)
            ElseIf DetailView1.CurrentPageIndex = 2 Then
                Funktionen.RTF_anzeigen("Transformation_Transformation.rtf", Me, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Liste_erzwingen forces the match list, Neueingabe_erzwingen skips the lookup,
    ''' automatisch_Weiterspringen only matters on page 2, and the last flag is used only for the
    ''' new-point field on page 2.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)

        If DetailView1.Pages(0).IsCurrent Then
            ' Only grid columns 1 and 2 hold point numbers; column 1 is looked up with the
            ' selected old LST, column 2 with Parameter.LST.
            If (Grid_Paßpunkte.ActiveColumnIndex = 1) OrElse (Grid_Paßpunkte.ActiveColumnIndex = 2) Then
                ' _Validierung_läuft stays raised for the whole block of cell writes below and is
                ' cleared again afterwards.
                _Validierung_läuft = True

                Dim txt As String = CType(Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex)(Grid_Paßpunkte.ActiveColumnIndex), String)
                ' An empty cell or "0" counts as no number, so no lookup runs for it.
                If txt <> "" AndAlso txt <> "0" Then
                    If Neueingabe_erzwingen = False Then
                        Dim alt As Boolean = False
                        ' alt starts as False and is passed to the lookup; its value afterwards is
                        ' stored in the per-row flag array of the active column.
                        Dim neu_txt As String = Funktionen.Ermittle_Ähnliche_PNR(txt, Nothing, True, Liste_erzwingen, True, If(Grid_Paßpunkte.ActiveColumnIndex = 1, cmbLST_alt.SelectedItem, Parameter.LST), False, alt)
                        Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex)(Grid_Paßpunkte.ActiveColumnIndex) = neu_txt
                        ' The value is written both to the row and to the editing textbox so the
                        ' open editor does not keep showing the typed text.
                        Grid_Paßpunkte.EditingTextBox.Text = neu_txt

                        If Grid_Paßpunkte.ActiveColumnIndex = 1 Then
                            _ist_Altpunkt_Ursprung(Grid_Paßpunkte.ActiveRowIndex) = alt
                        ElseIf Grid_Paßpunkte.ActiveColumnIndex = 2 Then
                            _ist_Altpunkt_Ziel(Grid_Paßpunkte.ActiveRowIndex) = alt
                        End If
                    End If

                    ' When the lookup returns an empty string the cell becomes "0" and its flag
                    ' False; for example, typing "12" with no match leaves "0" and the row marked
                    ' as not an existing point.
                    If Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex)(Grid_Paßpunkte.ActiveColumnIndex) = "" Then
                        Grid_Paßpunkte.Rows(Grid_Paßpunkte.ActiveRowIndex)(Grid_Paßpunkte.ActiveColumnIndex) = "0"

                        If Grid_Paßpunkte.ActiveColumnIndex = 1 Then
                            _ist_Altpunkt_Ursprung(Grid_Paßpunkte.ActiveRowIndex) = False
                        ElseIf Grid_Paßpunkte.ActiveColumnIndex = 2 Then
                            _ist_Altpunkt_Ziel(Grid_Paßpunkte.ActiveRowIndex) = False
                        End If
                    End If
                End If
                _Validierung_läuft = False

                ' With Neueingabe_erzwingen set no lookup was done, so focus simply moves on to
                ' the next control.
                If Neueingabe_erzwingen Then Nächstes_Control()
            End If
        ElseIf DetailView1.Pages(2).IsCurrent AndAlso DetailView1.Focused Then
            ' The detail view values are refreshed first, so the completion below reads the
            ' current text of the fields.
            Aktualisiere_Detailview_Werte(True)

            Dim i_control As Resco.Controls.DetailView.Item = DetailView1.SelectedItem 'mit DetailView_MideVo geht das LostFocus_Berechnung-Raisen nicht.

            If i_control Is txtPNR_alt OrElse i_control Is txtPNR_neu Then
                If i_control Is txtPNR_neu Then
                    ' Only Ignorieren has a branch here; every other point code continues into the
                    ' completion below.
                    Select Case Punktcode_in_Combobox
                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        Case Berechnungsschritt.mögliche_Punktcodes.Absteckung
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            GoTo Vorbelegung_endet_hier 'sobald Ignorieren gesetzt ist, dürfen die vorbelegten Werte nicht überschrieben werden
                    End Select
                End If

                ' _Verarbeite_Tastendruck is raised around the programmatic value changes and
                ' focus moves and lowered right after each of them.
                _Verarbeite_Tastendruck = True

                'Vervollständigung der PNR
                If i_control.Text <> "" AndAlso i_control.Text <> "0" Then
                    If Neueingabe_erzwingen = False Then
                        If i_control Is txtPNR_neu Then
                            ' The new-point field is looked up with different flags and an empty
                            ' LST, and may list matches whose LST does not fit; the old-point
                            ' field uses the text of cmbLST_alt and the field's Tag.
                            i_control.Value = Funktionen.Ermittle_Ähnliche_PNR(i_control.Value, Nothing, True, Liste_erzwingen, False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, False)
                        Else
                            i_control.Value = Funktionen.Ermittle_Ähnliche_PNR(i_control.Value, Nothing, False, Liste_erzwingen, True, cmbLST_alt.Text, False, i_control.Tag)
                        End If
                    End If
                    ' An empty completion result is stored as "0", the same value that means no
                    ' number.
                    If i_control.Text = "" Then i_control.Value = "0"
                End If

                _Verarbeite_Tastendruck = False
                'neu berechnen
                Dim e As New Resco.Controls.DetailView.ItemEventArgs
                ' OnChanged and then OnLostFocus are raised by hand so the recalculation runs
                ' although focus has not really left the field.
                i_control.OnChanged(i_control, e)
                i_control.OnLostFocus(i_control, e)

' The jump target for Ignorieren: the existing-point marking below still runs, but completion and
' recalculation are skipped.
Vorbelegung_endet_hier:
                If i_control Is txtPNR_alt Then
                    PNR_vorhanden_Markierung(cmdPNR_alt, txtPNR_alt.Value)
                ElseIf i_control Is txtPNR_neu Then
                    PNR_vorhanden_Markierung(cmdPNR_neu, txtPNR_neu.Value)

                    'Eigenschaftsfelder in Abhängigkeit von der eingegebenen Punktnummer vorbelegen:
                    If _PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse Not (_PNR_N_zuletzt_in_Vervollständigung = i_control.Value) Then
                        _PNR_N_zuletzt_in_Vervollständigung = i_control.Value
                        Funktionen.PNR_Eigenschaftsfelder_vorbelegen(i_control.Value, i_control.Tag, txtNeupunkt_SY, txtNeupunkt_ABM, cmbNeupunkt_OA, txtNeupunkt_GST, txtNeupunkt_KST, txtNeupunkt_DES)
                    End If
                End If

                ' With auto-advance and a real number, the old field moves to the new field and
                ' the new field moves to the add button; otherwise the same field is reselected so
                ' the cursor stays there.
                If automatisch_Weiterspringen Then
                    If i_control.Text <> "" AndAlso i_control.Text <> "0" Then
                        _Verarbeite_Tastendruck = True

                        If i_control Is txtPNR_alt Then
                            DetailView1.SelectedItem = txtPNR_neu
                        Else
                            cmdHinzu.Focus()
                        End If
                        _Verarbeite_Tastendruck = False
                    Else
                        DetailView1.SelectedItem = i_control
                    End If
                Else
                    DetailView1.SelectedItem = i_control
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forward order: cmbLST_alt, point grid, cmdSeiteWechseln; cmbRestklaffenVerteilen, result
    ''' grid when visible, cmdTrafoSpeichern; cmbNeupunkt_OA, left, right, add, delete,
    ''' cmbEinzel_oder_Gruppe; any other item takes the detail view's own next item.
    ''' </summary>
    Private Sub Nächstes_Control()
        If DetailView1.Focused Then
            If DetailView1.SelectedItem Is cmbLST_alt Then
                Grid_Paßpunkte.Focus()
                Exit Sub
            ElseIf DetailView1.SelectedItem Is cmbRestklaffenVerteilen Then
                ' While the result grid is hidden, the detail view's generic next-item step is
                ' used instead.
                If Grid_Ergebnisse.Visible = True Then Grid_Ergebnisse.Focus() : Exit Sub
            ElseIf DetailView1.SelectedItem Is cmbNeupunkt_OA Then
                cmdLinksNeu.Focus()
                Exit Sub
            End If
        End If
        If Grid_Paßpunkte.Focused OrElse Grid_Paßpunkte.EditingTextBox.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmdSeiteWechseln
        ElseIf Grid_Ergebnisse.Focused OrElse Grid_Ergebnisse.EditingTextBox.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmdTrafoSpeichern
        ElseIf cmdLinksNeu.Focused Then
            cmdRechtsNeu.Focus()
        ElseIf cmdRechtsNeu.Focused Then
            cmdHinzu.Focus()
        ElseIf cmdHinzu.Focused Then
            cmdLöschen.Focus()
        ElseIf cmdLöschen.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmbEinzel_oder_Gruppe
        Else
            If DetailView1.Focused Then Funktionen.Detailview_Focus_NächstesControl(DetailView1, False, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Reverse of Nächstes_Control, so each jump there has a matching jump back here.
    ''' </summary>
    Private Sub Vorheriges_Control()
        If DetailView1.Focused Then
            ' cmbLST_alt is the start of the page 0 order, so moving back from it does nothing.
            If DetailView1.SelectedItem Is cmbLST_alt Then Exit Sub
            If DetailView1.SelectedItem Is cmdSeiteWechseln Then
                Grid_Paßpunkte.Focus()
                Exit Sub
            ElseIf DetailView1.SelectedItem Is cmdTrafoSpeichern Then
                ' While the result grid is hidden, the detail view's generic previous-item step is
                ' used instead.
                If Grid_Ergebnisse.Visible = True Then Grid_Ergebnisse.Focus() : Exit Sub
            ElseIf DetailView1.SelectedItem Is cmbEinzel_oder_Gruppe Then
                cmdLöschen.Focus() : Exit Sub
            End If
        End If
        If Grid_Paßpunkte.Focused OrElse Grid_Paßpunkte.EditingTextBox.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmbLST_alt
        ElseIf Grid_Ergebnisse.Focused OrElse Grid_Ergebnisse.EditingTextBox.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmbRestklaffenVerteilen
        ElseIf cmdLinksNeu.Focused Then
            DetailView1.Focus()
            DetailView1.SelectedItem = cmbNeupunkt_OA
        ElseIf cmdRechtsNeu.Focused Then
            cmdLinksNeu.Focus()
        ElseIf cmdHinzu.Focused Then
            cmdRechtsNeu.Focus()
        ElseIf cmdLöschen.Focused Then
            cmdHinzu.Focus()
        Else
            ' The same helper as in Nächstes_Control is called with True to step to the previous
            ' item.
            If DetailView1.Focused Then Funktionen.Detailview_Focus_NächstesControl(DetailView1, True, True, False)
        End If
    End Sub

End Class
