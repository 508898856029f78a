' Turns key presses on the Polarpunktberechnung form into focus moves, button actions and help
' calls across the four DetailView1 pages (indices 0 to 3) and the pnlAchsabsteckung_Messwerte
' panel with DetailView2. The single KeyDown handler is an ordered chain of checks. It starts with
' early exits for shown selection help and for a key DetailView1 already consumed, then handles
' panel navigation and the Alt state. Inside a Try block it then handles the mapped function keys,
' the Tab and arrow focus rings, F4 selection, End and F1. Most branches set e.Handled and leave
' with Exit Sub, so the order of the checks decides which rule wins when several could apply. The
' state it reads and writes is the _KeyDown_ALT_gedrückt flag, the Key_handled flag of DetailView1
' and the current page index.
Option Strict Off
Option Explicit On

Imports GEO_mobile.Koordinatensystemberechner
Imports NorbeTia.Festpunktberechnung
Imports GEO_mobile.Berechnungsschritt
Imports GEO_mobile.Tastatureingabe_Parameter
Imports NorbeTia.Tachymeter.Geräteliste
Imports NorbeTia.Punktberechnung
Imports GEO_mobile.Objektart
Imports NorbeTia.Funktionen
Imports GEO_mobile.Tastatur
Imports Resco.Controls.AdvancedList
Imports SortOrder = Resco.Controls.AdvancedList.SortOrder
Imports Resco.Controls.DetailView

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Eigenschaften"
#Region "Benutzerdefinierte Eigenschaften"
#End Region

#Region "Interne Eigenschaften"
#End Region
#End Region


#Region "Methoden"
#Region "Benutzerdefinierte Methoden"
#End Region

#Region "Interne Methoden"

#End Region
#End Region


#Region "Callbackprozeduren"
#Region "Callbackprozeduren für Steuerelement-Events"
    Private Sub frmPolarpunktberechnung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' While _Auswahlhilfe_angezeigt is set, the handler does nothing at all, not even the Alt
        ' tracking further down.
        If _Auswahlhilfe_angezeigt Then Exit Sub


        ' DetailView1 can flag a key it has already processed; the flag is reset here, so it
        ' swallows exactly one key and the next key is handled normally.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' Up and Down walk a ring through the measurement panel: LEH, SE, O, I, T, OK, Abbrechen
        ' and back to LEH, skipping hidden buttons. No Exit Sub follows, so the Alt, Tab
        ' remapping, F6 and F10 checks below still see the key; the panel check before F8 stops
        ' everything after that.
        If pnlAchsabsteckung_Messwerte.Visible Then

            If e.KeyCode = Keys.Down Then
                If DetailView2.Focused Then
                    ' Down from LEH goes to SE; from any other DetailView2 item it leaves the
                    ' view, to O when visible, else straight to OK.
                    If DetailView2.SelectedItem Is txtAchsabsteckung_LEH Then
                        txtAchsabsteckung_SE.SetFocus()
                    ElseIf cmdAchsabsteckung_O.Visible Then
                        cmdAchsabsteckung_O.Focus()

                    Else
                        cmdAchsabsteckung_Meßwerte_OK.Focus()
                    End If
                ElseIf cmdAchsabsteckung_O.Focused Then
                    cmdAchsabsteckung_I.Focus()
                ElseIf cmdAchsabsteckung_I.Focused Then
                    If cmdAchsabsteckung_T.Visible Then
                        cmdAchsabsteckung_T.Focus()
                    Else
                        cmdAchsabsteckung_Meßwerte_OK.Focus()
                    End If

                ElseIf cmdAchsabsteckung_T.Focused Then
                    cmdAchsabsteckung_Meßwerte_OK.Focus()
                ElseIf cmdAchsabsteckung_Meßwerte_OK.Focused Then
                    cmdAchsabsteckung_Meßwerte_Abbrechen.Focus()
                ElseIf cmdAchsabsteckung_Meßwerte_Abbrechen.Focused Then
                    txtAchsabsteckung_LEH.SetFocus()
                End If
                e.Handled = True


            ElseIf e.KeyCode = Keys.Up Then
                ' Up from LEH wraps around to Abbrechen; from any other DetailView2 item it
                ' returns to LEH.
                If DetailView2.Focused Then
                    If DetailView2.SelectedItem Is txtAchsabsteckung_LEH Then
                        cmdAchsabsteckung_Meßwerte_Abbrechen.Focus()
                    Else
                        txtAchsabsteckung_LEH.SetFocus()
                    End If
                ElseIf cmdAchsabsteckung_O.Focused Then
                    txtAchsabsteckung_SE.SetFocus()
                ElseIf cmdAchsabsteckung_I.Focused Then
                    cmdAchsabsteckung_O.Focus()
                ElseIf cmdAchsabsteckung_T.Focused Then
                    cmdAchsabsteckung_I.Focus()
                ElseIf cmdAchsabsteckung_Meßwerte_OK.Focused Then
                    ' Up from OK picks the nearest visible button above it, T before I, and falls
                    ' back to the SE field.
                    If cmdAchsabsteckung_T.Visible Then
                        cmdAchsabsteckung_T.Focus()
                    ElseIf cmdAchsabsteckung_I.Visible Then
                        cmdAchsabsteckung_I.Focus()

                    Else
                        txtAchsabsteckung_SE.SetFocus()
                    End If
                ElseIf cmdAchsabsteckung_Meßwerte_Abbrechen.Focused Then
                    cmdAchsabsteckung_Meßwerte_OK.Focus()
                End If
                e.Handled = True

            End If
        End If

        ' The Alt state is recorded on every key, so the next key pressed without Alt clears the
        ' flag; this handler only ever passes True to Messbuttons_ALT_Funktion_anzeigen.
        If e.Alt = True Then
            _KeyDown_ALT_gedrückt = True
            Messbuttons_ALT_Funktion_anzeigen(True)
        Else
            _KeyDown_ALT_gedrückt = False
        End If

        ' Alt+Enter on cmdAbsteckung_I or cmdAbsteckung_R calls cmdMessung_MouseUp with Nothing
        ' for both sender and arguments, so that routine must cope with missing event data.
        If e.Alt = True And e.KeyCode = Keys.Enter Then
            If cmdAbsteckung_I.Focused OrElse cmdAbsteckung_R.Focused Then cmdMessung_MouseUp(Nothing, Nothing)
        End If

        Try

            ' A device key that maps to the logical Tab is replayed as a real Tab through
            ' SendKeys, with Shift kept as the '+' prefix. The replayed key arrives here again as
            ' Keys.Tab, which the first test excludes, so it is not remapped a second time.
            If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
                e.Handled = True
                Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}")
                Exit Sub
            End If

            ' On page 1, Home and End act as the LinksNeu and RechtsNeu buttons unless an input
            ' item is selected, in which case the key is left to the field unhandled. Because this
            ' check comes first, End on page 1 never reaches the generic End jump further down.
            If DetailView1.CurrentPageIndex = 1 AndAlso (e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End) Then ' linksNeu/rechtsNeu anklicken mit Home/Ende
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                e.Handled = True
                If e.KeyCode = Keys.Home Then
                    cmdLinksNeu_Click(cmdLinksNeu, New EventArgs)
                Else
                    cmdRechtsNeu_Click(cmdRechtsNeu, New EventArgs)
                End If
                Exit Sub
            End If

            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
                If Not Messung_läuft Then
                    e.Handled = True
                    Dim MesspunktAlt As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
                    Zeige_TelemetrieTachymeter_Menü(Me, False, False)
                    Aktualisiere_I_Button()
                    If MesspunktAlt IsNot Nothing Then
                        DetailView1.SelectedItem = MesspunktAlt
                        DetailView1.Focus()
                        MesspunktAlt.SetFocus()
                    End If
                    Exit Sub
                Else
                    Beep()
                End If
            End If

            ' F10 is the confirm key: in the panel it triggers OK, otherwise the main button of
            ' the current page (0 SeiteWechseln, 1 Hinzu, 2 Absteckung_Übernehmen, 3 SG_OK), each
            ' only when enabled. The key is always marked handled, so a disabled button or another
            ' page index simply swallows it.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
                e.Handled = True
                If pnlAchsabsteckung_Messwerte.Visible Then
                    If cmdAchsabsteckung_Meßwerte_OK.Enabled Then
                        cmdAchsabsteckung_Meßwerte_OK_Click(cmdAchsabsteckung_Meßwerte_OK, New EventArgs)
                    End If
                    Exit Sub
                End If

                Select Case DetailView1.CurrentPageIndex
                    Case 0
                        If Not cmdSeiteWechseln.Enabled Then Exit Sub
                        cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                    Case 1
                        If Not cmdHinzu.Enabled Then Exit Sub
                        cmdHinzu_Click(cmdHinzu, New EventArgs)
                    Case 2
                        If Not cmdAbsteckung_Übernehmen.Enabled Then Exit Sub
                        cmdAbsteckung_Übernehmen_Click(cmdAbsteckung_Übernehmen, New EventArgs)
                    Case 3
                        If Not cmdSG_OK.Enabled Then Exit Sub
                        cmdSG_OK_Click(cmdSG_OK, New EventArgs)
                    Case Else
                        Exit Sub
                End Select
                Exit Sub
            End If

            ' While the measurement panel is open, none of the shortcuts or DetailView1 navigation
            ' below apply.
            If pnlAchsabsteckung_Messwerte.Visible Then Exit Sub

            ' F8 and F9 both change the DetailView1 tab through the same helper; F8 passes False
            ' and F9 passes True as its second argument.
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


            ' F12 opens the on-screen keyboard only for txtBemerkungStandpunkt, txtBeobachter and
            ' txtBemerkungZielpunkt. The keyboard is seeded with the current text and the item's
            ' Beschreibung_OnScreen_Tastatur, and its result is written back. The cast needs these
            ' items to be ItemTextBox_MideVo. For any other item the key is marked handled, but
            ' processing continues.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F12 Then
                e.Handled = True

                Dim evItem As Resco.Controls.DetailView.Item = DetailView1.SelectedItem

                If evItem Is txtBemerkungStandpunkt OrElse _
                evItem Is txtBeobachter OrElse _
                evItem Is txtBemerkungZielpunkt Then
                    evItem.Text = Funktionen.Bildschirmtastatur_anzeigen(CType(evItem, ItemTextBox_MideVo).Beschreibung_OnScreen_Tastatur, evItem.Text, False, 0, "{0}", False, False, False, False)
                    Exit Sub
                End If
            End If

            ' KeyData equal to Keys.Tab means Tab without any modifier, so Shift+Tab skips this
            ' block and reaches the backward handling. On the five point number fields, plain Tab
            ' runs PNR_Vervollständigen and ends here instead of moving on. Its fourth argument is
            ' True only for txtPNR_N while Punktcode_in_Combobox is Neubestimmung.
            If e.KeyData = Keys.Tab AndAlso DetailView1.Focused Then
                If Not (DetailView1.SelectedItem Is txtPNR_1 OrElse
                        DetailView1.SelectedItem Is txtPNR_N OrElse
                        DetailView1.SelectedItem Is txtSG_Punkt_A OrElse
                        DetailView1.SelectedItem Is txtSG_Punkt_E OrElse
                        DetailView1.SelectedItem Is txtPNR_Absteckung) Then GoTo Tab_Taste

                If DetailView1.SelectedItem Is txtPNR_N AndAlso
                   Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                    PNR_Vervollständigen(True, False, True, True)
                Else
                    PNR_Vervollständigen(True, False, True, False)
                End If
                e.Handled = True
                Exit Sub
            End If

Tab_Taste:
            ' AndAlso binds tighter than OrElse, so this reads as Down, or Tab without Shift;
            ' Shift+Tab goes to the Up block instead.
            If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
                If DetailView1.Focused Then
                    ' While a combobox item's list is dropped down, Down is left to the list so an
                    ' entry can be picked.
                    If e.KeyCode = Keys.Down AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) _
                        AndAlso CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                    e.Handled = True


                    If Not (DetailView1.SelectedItem Is txtPNR_1 OrElse
                            DetailView1.SelectedItem Is txtPNR_N OrElse
                            DetailView1.SelectedItem Is txtSG_Punkt_A OrElse
                            DetailView1.SelectedItem Is txtSG_Punkt_E OrElse
                            DetailView1.SelectedItem Is txtPNR_Absteckung) Then GoTo NächstesControl


                    ' If txtPNR_N is empty or "0" and a search measurement is possible, a
                    ' measurement is triggered instead of completing the number; for example, text
                    ' " 0 " trims to "0" and calls Messung_auslösen.
                    If DetailView1.SelectedItem Is txtPNR_N AndAlso PNR_Suchmessung_möglich(False) = True Then
                        If txtPNR_N.Text.Trim = "" OrElse txtPNR_N.Text.Trim = "0" Then
                            Messung_auslösen()
                            Exit Sub
                        End If
                    End If

                    ' Point number fields reached here by Down, or by Tab with Ctrl or Alt, are
                    ' completed with the third argument True, unlike the backward path, which
                    ' passes False.
                    PNR_Vervollständigen(False, False, True, False)
                    Exit Sub
NächstesControl:
                    Nächstes_Control()
                    e.Handled = True
                    Exit Sub

                ElseIf cmdHinzu.Focused OrElse
                       cmdLinksNeu.Focused OrElse
                       cmdRechtsNeu.Focused OrElse
                       cmdLöschen.Focused Then
                    ' The page 1 buttons form a forward ring: LinksNeu, RechtsNeu, Hinzu, Löschen,
                    ' and then back into DetailView1 at cmbPunktcode.
                    If cmdHinzu.Focused Then
                        cmdLöschen.Focus()
                        e.Handled = True
                    ElseIf cmdLinksNeu.Focused Then
                        cmdRechtsNeu.Focus()
                        e.Handled = True
                    ElseIf cmdLöschen.Focused Then
                        cmbPunktcode.SetFocus()
                        e.Handled = True
                    ElseIf cmdRechtsNeu.Focused Then
                        cmdHinzu.Focus()
                        e.Handled = True
                    End If
                    If e.Handled Then Exit Sub

                ElseIf cmdAbsteckung_Übernehmen.Focused OrElse
                       cmdAbsteckung_Abbrechen.Focused OrElse
                       cmdAbsteckung_I.Focused OrElse
                       cmdAbsteckung_R.Focused OrElse
                       cmdAbsteckung_T.Focused Then
                    ' The stake-out buttons go forward R, I, then T when visible, then the
                    ' txtAbsteckung_RH field; Übernehmen leads to Abbrechen, which wraps around to
                    ' txtPNR_Absteckung.
                    If cmdAbsteckung_R.Focused Then
                        cmdAbsteckung_I.Focus()
                        e.Handled = True
                    ElseIf cmdAbsteckung_I.Focused Then
                        e.Handled = True
                        If cmdAbsteckung_T.Visible Then
                            cmdAbsteckung_T.Focus()
                            e.Handled = True
                        Else
                            DetailView1.SelectedItem = txtAbsteckung_RH
                            DetailView1.Focus()
                            txtAbsteckung_RH.SetFocus()
                        End If
                    ElseIf cmdAbsteckung_T.Focused Then
                        e.Handled = True
                        ' From T, the move into DetailView1 happens only when the view is enabled;
                        ' otherwise the key is consumed and focus stays on T.
                        If DetailView1.Enabled Then
                            DetailView1.SelectedItem = txtAbsteckung_RH
                            DetailView1.Focus()
                            txtAbsteckung_RH.SetFocus()
                        End If
                    ElseIf cmdAbsteckung_Übernehmen.Focused Then
                        cmdAbsteckung_Abbrechen.Focus()
                        e.Handled = True
                    ElseIf cmdAbsteckung_Abbrechen.Focused Then
                        DetailView1.SelectedItem = txtPNR_Absteckung
                        DetailView1.Focus()
                        txtPNR_Absteckung.SetFocus()
                        e.Handled = True
                    End If

                ElseIf cmdSG_OK.Focused OrElse _
                cmdSG_Abbrechen.Focused OrElse _
                cmdAchse_Hinzu.Focused OrElse _
                cmdAchse_Löschen.Focused OrElse _
                cmdAchse_Maße.Focused Then
                    ' Page 3 forward order: SG_OK, SG_Abbrechen, cmbAchse; then Achse_Hinzu,
                    ' Achse_Löschen, Achse_Maße and txtSG_Punkt_A.
                    If cmdSG_OK.Focused Then
                        cmdSG_Abbrechen.Focus()
                        e.Handled = True
                    ElseIf cmdSG_Abbrechen.Focused Then
                        cmbAchse.SetFocus()
                        e.Handled = True
                    ElseIf cmdAchse_Hinzu.Focused Then
                        cmdAchse_Löschen.Focus()
                        e.Handled = True
                    ElseIf cmdAchse_Löschen.Focused Then
                        cmdAchse_Maße.Focus()
                        e.Handled = True
                    ElseIf cmdAchse_Maße.Focused Then
                        txtSG_Punkt_A.SetFocus()
                        e.Handled = True
                    End If

                Else

                    ' Each AG button moves forward to the first enabled button after it among
                    ' Bogenfunktion, Linienarten and Dialog, ending at cmdLinksNeu, so disabled
                    ' buttons are skipped.
                    If cmdAGLinienarten.Focused Then
                        If cmdAGDialog.Enabled Then
                            cmdAGDialog.Focus()
                        Else
                            cmdLinksNeu.Focus()
                        End If
                        e.Handled = True
                        Exit Sub
                    ElseIf cmdAGLinienfunktion.Focused Then
                        If cmdAGBogenfunktion.Enabled Then
                            cmdAGBogenfunktion.Focus()
                        ElseIf cmdAGLinienarten.Enabled Then
                            cmdAGLinienarten.Focus()
                        ElseIf cmdAGDialog.Enabled Then
                            cmdAGDialog.Focus()
                        Else
                            cmdLinksNeu.Focus()
                        End If
                        e.Handled = True
                        Exit Sub
                    ElseIf cmdAGBogenfunktion.Focused Then
                        If cmdAGLinienarten.Enabled Then
                            cmdAGLinienarten.Focus()
                        ElseIf cmdAGDialog.Enabled Then
                            cmdAGDialog.Focus()
                        Else
                            cmdLinksNeu.Focus()
                        End If
                        e.Handled = True
                        Exit Sub

                    ElseIf cmdAGDialog.Focused Then
                        ' From cmdAGDialog, a portrait screen continues at txtSE_Hochformat; in
                        ' landscape, focus moves to cmdLinksNeu without marking the key handled.
                        If ist_Hochformat_Bildschirm() Then
                            DetailView1.SelectedItem = txtSE_Hochformat : DetailView1.Focus()
                            txtSE_Hochformat.SetFocus() : e.Handled = True
                        Else
                            cmdLinksNeu.Focus()
                        End If
                    End If

                End If

            End If

            ' Backward navigation covers Up and Shift+Tab; its targets mostly mirror the forward
            ' rings above.
            If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Tab AndAlso e.Shift Then
                If DetailView1.Focused Then
                    If e.KeyCode = Keys.Up AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) _
                        AndAlso CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub

                    ' cmbPunktcode is where the forward ring enters from cmdLöschen, so Up from it
                    ' returns to cmdLöschen.
                    If DetailView1.SelectedItem Is cmbPunktcode Then
                        cmdLöschen.Focus()
                        e.Handled = True
                        Exit Sub
                    End If

                    e.Handled = True

                    ' txtPNR_Absteckung is not in this list, so it gets no completion on the way
                    ' back. The other point fields are completed with every flag False and then
                    ' focus moves to the previous control.
                    If Not (DetailView1.SelectedItem Is txtPNR_1 OrElse
                            DetailView1.SelectedItem Is txtPNR_N OrElse
                            DetailView1.SelectedItem Is txtSG_Punkt_A OrElse
                            DetailView1.SelectedItem Is txtSG_Punkt_E) Then GoTo VorherigesControl

                    PNR_Vervollständigen(False, False, False, False)
                    Vorheriges_Control()
                    Exit Sub
VorherigesControl:
                    Vorheriges_Control()
                    Exit Sub

                ElseIf cmdHinzu.Focused OrElse
                       cmdLinksNeu.Focused OrElse
                       cmdLöschen.Focused OrElse _
                       cmdRechtsNeu.Focused Then
                    If cmdHinzu.Focused Then
                        If cmdRechtsNeu.Visible Then cmdRechtsNeu.Focus() : e.Handled = True
                    ElseIf cmdLinksNeu.Focused Then
                        ' With cmbTopografieModus at index 1, Up from cmdLinksNeu climbs into the
                        ' first enabled of Dialog, Linienarten, Bogenfunktion and Linienfunktion,
                        ' and beeps if none is enabled. In any other mode it returns to cmbOA when
                        ' enabled, else it beeps.
                        If cmbTopografieModus.SelectedIndex = 1 Then
                            If cmdAGDialog.Enabled Then cmdAGDialog.Focus() : e.Handled = True : Exit Sub
                            If cmdAGLinienarten.Enabled Then cmdAGLinienarten.Focus() : e.Handled = True : Exit Sub
                            If cmdAGBogenfunktion.Enabled Then cmdAGBogenfunktion.Focus() : e.Handled = True : Exit Sub
                            If cmdAGLinienfunktion.Enabled Then cmdAGLinienfunktion.Focus() : e.Handled = True : Exit Sub
                            Beep() : e.Handled = True : Exit Sub
                        End If
                        If cmbOA.Enabled Then
                            DetailView1.Focus()
                            DetailView1.SelectedItem = cmbOA

                        Else
                            Beep()
                        End If
                        e.Handled = True
                    ElseIf cmdLöschen.Focused Then
                        If cmdHinzu.Visible Then cmdHinzu.Focus() : e.Handled = True
                    ElseIf cmdRechtsNeu.Focused Then
                        If cmdLinksNeu.Visible Then cmdLinksNeu.Focus() : e.Handled = True
                    End If
                    If e.Handled Then Exit Sub

                ElseIf cmdAbsteckung_Übernehmen.Focused OrElse _
                       cmdAbsteckung_Abbrechen.Focused OrElse _
                       cmdAbsteckung_I.Focused OrElse
                       cmdAbsteckung_R.Focused OrElse
                       cmdAbsteckung_T.Focused Then
                    If cmdAbsteckung_R.Focused Then
                        DetailView1.SelectedItem = cmdAbsteckung_Anfahren
                        DetailView1.Focus()
                        cmdAbsteckung_Anfahren.SetFocus()
                        e.Handled = True
                    ElseIf cmdAbsteckung_I.Focused Then
                        cmdAbsteckung_R.Focus()
                        e.Handled = True
                    ElseIf cmdAbsteckung_T.Focused Then
                        cmdAbsteckung_I.Focus()
                        e.Handled = True
                    ElseIf cmdAbsteckung_Übernehmen.Focused Then
                        e.Handled = True
                        DetailView1.SelectedItem = txtAbsteckung_Bemerkung
                        DetailView1.Focus()
                        txtAbsteckung_Bemerkung.SetFocus()
                    ElseIf cmdAbsteckung_Abbrechen.Focused Then
                        e.Handled = True
                        If cmdAbsteckung_Übernehmen.Enabled Then
                            cmdAbsteckung_Übernehmen.Focus()
                        Else
                            DetailView1.SelectedItem = txtAbsteckung_Bemerkung
                            DetailView1.Focus()
                            txtAbsteckung_Bemerkung.SetFocus()
                        End If
                    End If
                    If e.Handled Then Exit Sub


                ElseIf cmdSG_OK.Focused OrElse _
                cmdSG_Abbrechen.Focused OrElse _
                cmdAchse_Hinzu.Focused OrElse _
                cmdAchse_Löschen.Focused OrElse _
                cmdAchse_Maße.Focused Then
                    ' Page 3 backward: SG_OK goes to txtSG_Sollwert_Z and SG_Abbrechen to SG_OK;
                    ' the Achse buttons step back towards cmbAchse.
                    If cmdSG_OK.Focused Then
                        txtSG_Sollwert_Z.SetFocus()
                        e.Handled = True
                    ElseIf cmdSG_Abbrechen.Focused Then
                        cmdSG_OK.Focus()
                        e.Handled = True
                    ElseIf cmdAchse_Hinzu.Focused Then
                        cmbAchse.SetFocus()
                        e.Handled = True
                    ElseIf cmdAchse_Löschen.Focused Then
                        cmdAchse_Hinzu.Focus()
                        e.Handled = True
                    ElseIf cmdAchse_Maße.Focused Then
                        cmdAchse_Löschen.Focus()
                        e.Handled = True
                    End If


                Else
                    ' Going up among the AG buttons, Linienfunktion leads back into DetailView1.
                    ' The target item depends on the layout: txtSY when txtLEH_Hochformat is
                    ' visible, otherwise txtLEH.
                    If cmdAGLinienarten.Focused Then
                        If cmdAGBogenfunktion.Enabled Then
                            cmdAGBogenfunktion.Focus()
                        ElseIf cmdAGLinienfunktion.Enabled Then
                            cmdAGLinienfunktion.Focus()
                        End If
                        e.Handled = True
                    ElseIf cmdAGBogenfunktion.Focused Then
                        cmdAGLinienfunktion.Focus()
                        e.Handled = True
                    ElseIf cmdAGLinienfunktion.Focused Then
                        DetailView1.Focus()
                        If txtLEH_Hochformat.Visible Then
                            DetailView1.SelectedItem = txtSY
                            e.Handled = True

                        Else
                            DetailView1.SelectedItem = txtLEH
                            e.Handled = True
                        End If


                    ElseIf cmdAGDialog.Focused Then
                        ' cmdAGDialog steps up to the first enabled AG button; if none is enabled,
                        ' it enters DetailView1 using the same layout rule.
                        If cmdAGLinienarten.Enabled Then
                            cmdAGLinienarten.Focus()

                        ElseIf cmdAGBogenfunktion.Enabled Then
                            cmdAGBogenfunktion.Focus()
                        ElseIf cmdAGLinienfunktion.Enabled Then
                            cmdAGLinienfunktion.Focus()
                        Else
                            DetailView1.Focus()
                            If txtLEH_Hochformat.Visible Then
                                DetailView1.SelectedItem = txtSY
                                e.Handled = True
                            Else
                                DetailView1.SelectedItem = txtLEH
                                e.Handled = True
                            End If
                        End If
                        e.Handled = True
                    End If

                End If

            End If

            ' Left and Right only move within the two button rows, and each move clears
            ' DetailView1.SelectedItem.
            If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                If cmdHinzu.Focused OrElse _
                   cmdLinksNeu.Focused OrElse _
                   cmdRechtsNeu.Focused OrElse _
                   cmdLöschen.Focused Then
                    ' The page 1 row runs left to right as LinksNeu, RechtsNeu, Hinzu, Löschen and
                    ' wraps at both ends; for example, Left on LinksNeu goes to Löschen.
                    e.Handled = True
                    If e.KeyCode = Keys.Left Then
                        If cmdLinksNeu.Focused Then
                            cmdLöschen.Focus()
                        ElseIf cmdRechtsNeu.Focused Then
                            cmdLinksNeu.Focus()
                        ElseIf cmdHinzu.Focused Then
                            cmdRechtsNeu.Focus()
                        ElseIf cmdLöschen.Focused Then
                            cmdHinzu.Focus()
                        End If
                        DetailView1.SelectedItem = Nothing
                        Exit Sub

                    Else
                        If cmdLöschen.Focused Then
                            cmdLinksNeu.Focus()
                        ElseIf cmdHinzu.Focused Then
                            cmdLöschen.Focus()
                        ElseIf cmdRechtsNeu.Focused Then
                            cmdHinzu.Focus()
                        ElseIf cmdLinksNeu.Focus() Then
                            cmdRechtsNeu.Focus()
                        End If
                        DetailView1.SelectedItem = Nothing
                        Exit Sub
                    End If

                ElseIf cmdAbsteckung_I.Focused OrElse
                       cmdAbsteckung_R.Focused OrElse
                       cmdAbsteckung_T.Focused Then
                    ' The stake-out row cycles Right as R, I, T and back to R, skipping T when it
                    ' is hidden; Left runs the other way from R and from I.
                    e.Handled = True
                    If e.KeyCode = Keys.Left Then
                        If cmdAbsteckung_R.Focused Then
                            If cmdAbsteckung_T.Visible Then
                                cmdAbsteckung_T.Focus()
                            Else
                                cmdAbsteckung_I.Focus()
                            End If
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdAbsteckung_I.Focused Then
                            cmdAbsteckung_R.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        End If
                    Else
                        If cmdAbsteckung_R.Focused Then
                            cmdAbsteckung_I.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdAbsteckung_I.Focused Then
                            If cmdAbsteckung_T.Visible Then
                                cmdAbsteckung_T.Focus()
                            Else
                                cmdAbsteckung_R.Focus()
                            End If
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdAbsteckung_T.Focused Then
                            cmdAbsteckung_R.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        End If
                    End If
                End If
            End If

            ' In DetailView1, F4 on a point number field calls cmdPNR_Clicked with that field's
            ' button as sender and Nothing as arguments, so the handler can tell the fields apart
            ' only by sender. On any other item F4 shows the general selection help.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso DetailView1.Focused Then

                If DetailView1.SelectedItem Is txtPNR_1 OrElse
                   DetailView1.SelectedItem Is txtPNR_N OrElse
                   DetailView1.SelectedItem Is txtSG_Punkt_A OrElse
                   DetailView1.SelectedItem Is txtSG_Punkt_E OrElse
                   DetailView1.SelectedItem Is txtPNR_Absteckung Then

                    If DetailView1.SelectedItem Is txtPNR_1 Then
                        cmdPNR_Clicked(cmdPNR_1, Nothing)
                    ElseIf DetailView1.SelectedItem Is txtPNR_N Then
                        cmdPNR_Clicked(cmdPNR_N, Nothing)
                    ElseIf DetailView1.SelectedItem Is txtSG_Punkt_A Then
                        cmdPNR_Clicked(cmdSG_Punkt_A, Nothing)
                    ElseIf DetailView1.SelectedItem Is txtSG_Punkt_E Then
                        cmdPNR_Clicked(cmdSG_Punkt_E, Nothing)
                    ElseIf DetailView1.SelectedItem Is txtPNR_Absteckung Then
                        cmdPNR_Clicked(cmdPNR_Absteckung, Nothing)
                    End If
                Else
                    Auswahlhilfe_anzeigen()
                End If
                Exit Sub

            End If

            ' End, unless an input item is selected, jumps to the last button of the current page:
            ' the confirm button when enabled, otherwise its Abbrechen.
            If e.KeyCode = Keys.End Then

                If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub

                If DetailView1.CurrentPageIndex = 0 Then
                    cmdSeiteWechseln.SetFocus()
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    cmdHinzu.Focus()
                ElseIf DetailView1.CurrentPageIndex = 2 Then
                    If cmdAbsteckung_Übernehmen.Enabled Then
                        cmdAbsteckung_Übernehmen.Focus()
                    Else
                        cmdAbsteckung_Abbrechen.Focus()
                    End If
                ElseIf DetailView1.CurrentPageIndex = 3 Then
                    If pnlAchsabsteckung_Messwerte.Visible Then
                        If cmdAchsabsteckung_Meßwerte_OK.Enabled Then
                            cmdAchsabsteckung_Meßwerte_OK.Focus()
                        Else
                            cmdAchsabsteckung_Meßwerte_Abbrechen.Focus()
                        End If
                    ElseIf cmdSG_OK.Enabled Then
                        cmdSG_OK.Focus()
                    Else
                        cmdSG_Abbrechen.Focus()
                    End If
                End If

                e.Handled = True
                Exit Sub

            End If

            ' F1 opens the help file that matches the current page; a page index outside 0 to 3
            ' shows nothing, but the key is still consumed.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                If DetailView1.CurrentPageIndex = 0 Then
                    Funktionen.RTF_anzeigen("Polarpunktberechnung_Standpunkt.rtf", Me, Nothing)
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    Funktionen.RTF_anzeigen("Polarpunktberechnung_Zielpunkte.rtf", Me, Nothing)
                ElseIf DetailView1.CurrentPageIndex = 2 Then
                    Funktionen.RTF_anzeigen("Polarpunktberechnung_Absteckung.rtf", Me, Nothing)
                ElseIf DetailView1.CurrentPageIndex = 3 Then
                    Funktionen.RTF_anzeigen("Polarpunktberechnung_Achsabsteckung.rtf", Me, Nothing)
                End If
                Exit Sub
            End If

        Catch ex As Exception
            ' An exception from any of the actions above is reported with the keycode instead of
            ' propagating out of the key event.
            Fehlerdialog(ex, "Fehler bei der Verarbeitung des Tastendrucks! (Keycode: " & e.KeyCode.ToString & ")")
            Exit Sub
        End Try

    End Sub

#End Region
#End Region


End Class
