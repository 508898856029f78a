' Handles each key press of the polar point form and turns letters, Enter, Escape, "+", "-" and
' "." into actions: setting Messmodus and starting a measurement, jumping between DetailView1
' items, pressing the stake-out buttons, stepping point numbers and closing the form. The checks
' run in a fixed order: the two overlay panels first, each ending the handler, then the txtPNR_N
' shortcuts, the stake-out buttons, the field-jump letters, Escape, Enter, "N", the page-0
' letters, "+"/"-", the point-number fields and finally the decimal point. A key keeps flowing
' into later blocks unless an earlier one exits, so one key can act in several blocks. State
' shared with the rest of the form includes Messmodus, _Messmodus_E_Cache, _SRZ_Manuelle_Eingabe,
' _Verarbeite_Tastendruck and the current DetailView1 selection.
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Windows-Formular-Designer-generierter Code"
    ''' <summary>
    ''' Letters are compared after Char.ToLower on both sides, so "o" and "O" act alike.
    ''' Chr(Keys.Enter) and Chr(Keys.Escape) are the carriage-return and escape characters that
    ''' KeyPress delivers for those keys. Any exception is caught at the end and shown in an error
    ''' dialog together with the key, so a failing action never leaves the event.
    ''' </summary>
    Private Sub frmPolarpunktberechnung_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            ' While _Auswahlhilfe_angezeigt is True, none of the shortcuts below run.
            If _Auswahlhilfe_angezeigt Then Exit Sub

            ' A set Key_handled skips exactly this one key press; resetting it here means the next
            ' key is processed normally again.
            If DetailView1.Key_handled Then
                DetailView1.Key_handled = False
                Exit Sub
            End If

            '############################ Ansicht Achsabsteckung - Meßwerte ###############################################################################################
            If pnlAchsabsteckung_Messwerte.Visible Then
                ' While the stake-out measurement panel is visible it owns the keyboard: every
                ' branch ends at the Exit Sub after this block, so none of the DetailView1
                ' shortcuts below can fire. Escape goes to the panel's cancel handler.
                If e.KeyChar = Chr(Keys.Escape) Then
                    cmdAchsabsteckung_Meßwerte_Abbrechen_Click(cmdAchsabsteckung_Meßwerte_Abbrechen, New System.EventArgs)
                    Exit Sub
                ElseIf e.KeyChar = Chr(Keys.Enter) Then
                    ' Enter only acts when DetailView2 has focus: on txtAchsabsteckung_LEH or
                    ' txtAchsabsteckung_SE it moves to the OK button, and on any other item it is
                    ' dropped. Outside DetailView2, Enter reaches the closing Exit Sub untouched.
                    If Me.DetailView2.Focused Then
                        If DetailView2.SelectedItem Is txtAchsabsteckung_LEH OrElse _
                        DetailView2.SelectedItem Is txtAchsabsteckung_SE Then
                            Me.cmdAchsabsteckung_Meßwerte_OK.Focus()
                        End If
                        Exit Sub
                    End If
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("L") Then
                    ' "L" and "S" jump straight to the panel's two input fields.
                    txtAchsabsteckung_LEH.SetFocus()
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("S") Then
                    txtAchsabsteckung_SE.SetFocus()
                    Exit Sub
                ElseIf e.KeyChar = "." Then
                    ' With a comma decimal separator in the current culture, a typed "." is
                    ' swallowed and a "," is sent in its place. With a "." separator the key
                    ' passes through unchanged.
                    If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                        e.Handled = True
                        Funktionen.SendKeys(",") 'Punkt als Dezimaltrennzeichen durch Komma ersetzen
                    End If
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("O") Then
                    ' "O", "I" and "T" focus their button first and then call the shared click
                    ' handler, passing that button as the sender; the same handler serves all
                    ' three.
                    e.Handled = True
                    Me.cmdAchsabsteckung_O.Focus()
                    cmdAchsabsteckung_IOT_Click(cmdAchsabsteckung_O, New System.EventArgs)
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("I") Then
                    e.Handled = True
                    Me.cmdAchsabsteckung_I.Focus()
                    cmdAchsabsteckung_IOT_Click(cmdAchsabsteckung_I, New System.EventArgs)
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("T") Then
                    e.Handled = True
                    Me.cmdAchsabsteckung_T.Focus()
                    cmdAchsabsteckung_IOT_Click(cmdAchsabsteckung_T, New System.EventArgs)
                    Exit Sub
                End If
                ' Every path through the panel block ends here, including unrecognised keys, so no
                ' further shortcut can act while the panel is open.
                Exit Sub
            ElseIf pnlGeradeWinkelMessung.Visible Then
                ' The straight-line angle panel works the same way. Escape cancels it, "O", "I"
                ' and "W" focus and run the matching measurement button, and "." becomes "," in
                ' comma cultures. The Exit Sub below keeps every key away from the rest of the
                ' handler.
                If e.KeyChar = Chr(Keys.Escape) Then
                    e.Handled = True
                    cmdGW_Abbrechen_Click(cmdGW_Abbrechen, New System.EventArgs)
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("O") Then
                    e.Handled = True
                    Me.cmdGW_Messung_O.Focus()
                    cmdGW_Messung_O_Click(cmdGW_Messung_O, New System.EventArgs)
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("I") Then
                    e.Handled = True
                    Me.cmdGW_Messung_I.Focus()
                    cmdGW_Messung_I_Click(cmdGW_Messung_I, New System.EventArgs)
                    Exit Sub
                ElseIf Char.ToLower(e.KeyChar) = Char.ToLower("W") Then
                    e.Handled = True
                    Me.cmdGW_Messung_W.Focus()
                    cmdGW_Messung_W_Click(cmdGW_Messung_W, New System.EventArgs)
                    Exit Sub
                ElseIf e.KeyChar = "." Then
                    If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                        e.Handled = True
                        Funktionen.SendKeys(",") 'Punkt als Dezimaltrennzeichen durch Komma ersetzen
                    End If
                End If

                Exit Sub
            End If


            '############################ PNR - Feld ##################################################################################################################
            If DetailView1.SelectedItem Is txtPNR_N AndAlso DetailView1.Focused AndAlso Not Messung_läuft Then
                ' These shortcuts apply only while DetailView1 has focus on txtPNR_N and no
                ' measurement is running, so a key cannot start a second measurement.
                ' Messung_auslösen_ collects the decision, so the mode is set first and a single
                ' call to Messung_auslösen after the Select starts the measurement.
                Dim Messung_auslösen_ As Boolean = False

                '########## Messmodi #####################################################################################################################
                Select Case Char.ToLower(e.KeyChar)
                    Case Char.ToLower("W")
                        ' "W", "O" and "I" set Messmodus directly and always start a measurement.
                        Messmodus = Parameter.Messmodus.Winkelmessung
                        e.Handled = True
                        Messung_auslösen_ = True
                    Case Char.ToLower("O")
                        Messmodus = Parameter.Messmodus.Ohne_REFLEKTOR
                        e.Handled = True
                        Messung_auslösen_ = True
                    Case Char.ToLower("I")
                        Messmodus = Parameter.Messmodus.Mit_REFLEKTOR
                        e.Handled = True
                        Messung_auslösen_ = True
                    Case Char.ToLower("E")
                        ' "E" is honoured only while cmdMessung_E is visible. The current
                        ' Messmodus is kept in _Messmodus_E_Cache before switching to
                        ' Höhenwinkelmessung. When the button is hidden, the key is swallowed with
                        ' a beep and does not end up as a character in the point number.
                        If Me.cmdMessung_E.Visible Then
                            _Messmodus_E_Cache = Messmodus
                            Messmodus = Parameter.Messmodus.Höhenwinkelmessung
                            e.Handled = True
                            Messung_auslösen_ = True
                        Else
                            e.Handled = True
                            Beep()
                        End If
                    Case Char.ToLower("X")
                        ' "X" opens the straight-line angle panel only when cmdMessung_GW is
                        ' visible and then leaves the handler at once. Otherwise the key is
                        ' swallowed with a beep.
                        If Me.cmdMessung_GW.Visible Then
                            e.Handled = True
                            Panel_GeradeWinkelMessung_anzeigen(True)
                            Exit Sub
                        Else
                            e.Handled = True
                            Beep()
                        End If
                    Case Char.ToLower("D")
                        e.Handled = True
                        ' "D" is always swallowed. Only outside _Bearbeiten_Modus does it jump to
                        ' txtSG_Punkt_A and end the handler; in edit mode processing continues
                        ' with the blocks below.
                        If Not _Bearbeiten_Modus Then
                            txtSG_Punkt_A.SetFocus()
                            Exit Sub
                        End If
                    Case Char.ToLower("N")
                        ' "N" focuses cmdAGLinienarten only when cmbTopografieModus has index 1
                        ' selected. e.Handled stays unset, so the key continues into the blocks
                        ' below.
                        If cmbTopografieModus.SelectedIndex = 1 Then
                            cmdAGLinienarten.Focus()
                        End If
                    Case Char.ToLower("T")
                        e.Handled = True
                        ' "T" also stores the previous Messmodus in _Messmodus_E_Cache before
                        ' switching to Winkelmessung_Schwingung_messen.
                        _Messmodus_E_Cache = Messmodus
                        Messmodus = Parameter.Messmodus.Winkelmessung_Schwingung_messen
                        Messung_auslösen_ = True
                    Case Chr(Keys.Enter)
                        ' Enter in the point-number field starts a measurement with whatever
                        ' Messmodus is current.
                        e.Handled = True
                        Messung_auslösen_ = True

                    Case Else
                        ' Any other key goes to the shared point-number input routine, which is
                        ' given e.Handled and txtPNR_N as the target.
                        Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, txtPNR_N, e.Handled, True, False, False, 1)

                End Select

                ' Exiting here means a started measurement consumes the key completely. When no
                ' measurement was started, the same key still runs through the blocks below.
                If Messung_auslösen_ Then
                    Messung_auslösen()
                    Exit Sub
                End If

            End If


            '########### Absteckungsansicht - Funktionsknöpfe ############################################################################################################
            If DetailView1.CurrentPageIndex = 2 OrElse cmdAbsteckung_R.Visible Then
                ' These buttons respond on page index 2 or whenever cmdAbsteckung_R is shown.
                ' txtAbsteckung_Bemerkung and txtAbsteckung_SY are excluded so that "O", "I" and
                ' "T" can still be typed into them.
                If DetailView1.SelectedItem IsNot txtAbsteckung_Bemerkung AndAlso _
                        DetailView1.SelectedItem IsNot txtAbsteckung_SY Then
                    Select Case Char.ToLower(e.KeyChar)
                        Case Char.ToLower("O")
                            e.Handled = True
                            Me.cmdAbsteckung_R.Focus()
                            cmdAbsteckung_FGRI_Click(cmdAbsteckung_R)
                        Case Char.ToLower("I")
                            e.Handled = True
                            Me.cmdAbsteckung_I.Focus()
                            cmdAbsteckung_FGRI_Click(cmdAbsteckung_I)
                        Case Char.ToLower("T")
                            e.Handled = True
                            Dim SRZ_Manuelle_Eingabe_vor_Tacheingabe As Boolean = _SRZ_Manuelle_Eingabe
                            _SRZ_Manuelle_Eingabe = True
                            Me.cmdAbsteckung_I.Focus()
                            cmdAbsteckung_FGRI_Click(cmdAbsteckung_I)
                            _SRZ_Manuelle_Eingabe = SRZ_Manuelle_Eingabe_vor_Tacheingabe
                    End Select
                End If
            End If


            '########### PNR - Vervollständigen ############################################################################################################################
            If (Not DetailView1.Focused OrElse (DetailView1.SelectedItem Is txtPNR_N OrElse _
                    DetailView1.SelectedItem Is txtReflektorhöhe)) AndAlso _
                    (cmdHinzu.Focused OrElse cmdLinksNeu.Focused OrElse cmdRechtsNeu.Focused OrElse cmdLöschen.Focused OrElse _
                    DetailView1.SelectedItem Is txtPNR_N OrElse DetailView1.SelectedItem Is txtReflektorhöhe) Then


                ' Field jumps apply when txtPNR_N or txtReflektorhöhe is the selected item, or
                ' when DetailView1 is unfocused and one of cmdHinzu, cmdLinksNeu, cmdRechtsNeu or
                ' cmdLöschen has focus. Each letter enables its target item and selects it in
                ' DetailView1. If the field holds text, all of it is selected so that typing
                ' replaces the value. These cases leave e.Handled unchanged.
                Select Case Char.ToLower(e.KeyChar)
                    Case Char.ToLower("C") 'Punktcode
                        Me.cmbPunktcode.Enabled = True
                        DetailView1.SelectedItem = Me.cmbPunktcode


                    Case Char.ToLower("R") 'Reflektorhöhen-Eingabe
                        ' "R" reaches the reflector height field only while chkMitHöhenberechnung
                        ' is checked; otherwise the key does nothing here.
                        If chkMitHöhenberechnung.Checked Then
                            Me.txtReflektorhöhe.Enabled = True
                            DetailView1.SelectedItem = txtReflektorhöhe
                            ' For example, with "1.600" in the field, SelectionStart 0 and
                            ' SelectionLength 5 mark all five characters.
                            If txtReflektorhöhe.Text IsNot Nothing AndAlso txtReflektorhöhe.Text.Length > 0 Then
                                txtReflektorhöhe.SelectionStart = 0
                                txtReflektorhöhe.SelectionLength = txtReflektorhöhe.Text.Length
                            End If
                        End If
                    Case Char.ToLower("B") 'Bemerkung Zielpunkt
                        Me.txtBemerkungZielpunkt.Enabled = True
                        DetailView1.SelectedItem = txtBemerkungZielpunkt
                        If Me.txtBemerkungZielpunkt.Text IsNot Nothing AndAlso txtBemerkungZielpunkt.Text.Length > 0 Then
                            txtBemerkungZielpunkt.SelectionStart = 0
                            txtBemerkungZielpunkt.SelectionLength = txtBemerkungZielpunkt.Text.Length
                        End If
                    Case Char.ToLower("Y") 'Sonderzeichen
                        Me.txtSY.Enabled = True
                        DetailView1.SelectedItem = txtSY
                        If Me.txtSY.Text IsNot Nothing AndAlso txtSY.Text.Length > 0 Then
                            txtSY.SelectionStart = 0
                            txtSY.SelectionLength = txtSY.Text.Length
                        End If
                    Case Char.ToLower("M") 'User-Attribut 1
                        Me.txtABM.Enabled = True
                        DetailView1.SelectedItem = txtABM
                        If Me.txtABM.Text IsNot Nothing AndAlso txtABM.Text.Length > 0 Then
                            txtABM.SelectionStart = 0
                            txtABM.SelectionLength = txtABM.Text.Length
                        End If
                    Case Char.ToLower("T") 'User-Attribut 2
                        Me.txtGST.Enabled = True
                        DetailView1.SelectedItem = txtGST
                        If Me.txtGST.Text IsNot Nothing AndAlso txtGST.Text.Length > 0 Then
                            txtGST.SelectionStart = 0
                            txtGST.SelectionLength = txtGST.Text.Length
                        End If
                    Case Char.ToLower("K") 'User-Attribut 3
                        Me.txtKST.Enabled = True
                        DetailView1.SelectedItem = txtKST
                        If Me.txtKST.Text IsNot Nothing AndAlso txtKST.Text.Length > 0 Then
                            txtKST.SelectionStart = 0
                            txtKST.SelectionLength = txtKST.Text.Length
                        End If
                    Case Char.ToLower("D") 'User-Attribut 4
                        Me.txtDES.Enabled = True
                        DetailView1.SelectedItem = txtDES
                        If Me.txtDES.Text IsNot Nothing AndAlso txtDES.Text.Length > 0 Then
                            txtDES.SelectionStart = 0
                            txtDES.SelectionLength = txtDES.Text.Length
                        End If
                    Case Char.ToLower("A") 'User-Attribut 5
                        Me.cmbOA.Enabled = True
                        DetailView1.SelectedItem = cmbOA

                    Case Char.ToLower("S") 'Sonderzeichen
                        ' Portrait screens use the separate controls txtSE_Hochformat and
                        ' txtLEH_Hochformat. "S" picks the variant that matches
                        ' Funktionen.ist_Hochformat_Bildschirm.
                        If Not Funktionen.ist_Hochformat_Bildschirm Then
                            Me.txtSE.Enabled = True
                            DetailView1.SelectedItem = txtSE
                            If Me.txtSE.Text IsNot Nothing AndAlso txtSE.Text.Length > 0 Then
                                txtSE.SelectionStart = 0
                                txtSE.SelectionLength = txtSE.Text.Length
                            End If
                        Else
                            Me.txtSE_Hochformat.Enabled = True
                            DetailView1.SelectedItem = txtSE_Hochformat
                            If Me.txtSE_Hochformat.Text IsNot Nothing AndAlso txtSE_Hochformat.Text.Length > 0 Then
                                txtSE_Hochformat.SelectionStart = 0
                                txtSE_Hochformat.SelectionLength = txtSE_Hochformat.Text.Length
                            End If
                        End If
                    Case Char.ToLower("L") 'Liniencodes
                        ' "L" makes the same portrait/landscape choice between txtLEH and
                        ' txtLEH_Hochformat.
                        If Not Funktionen.ist_Hochformat_Bildschirm Then
                            Me.txtLEH.Enabled = True
                            DetailView1.SelectedItem = txtLEH
                            If Me.txtLEH.Text IsNot Nothing AndAlso txtLEH.Text.Length > 0 Then
                                txtLEH.SelectionStart = 0
                                txtLEH.SelectionLength = txtLEH.Text.Length
                            End If
                        Else
                            Me.txtLEH_Hochformat.Enabled = True
                            DetailView1.SelectedItem = txtLEH_Hochformat
                            If Me.txtLEH_Hochformat.Text IsNot Nothing AndAlso txtLEH_Hochformat.Text.Length > 0 Then
                                txtLEH_Hochformat.SelectionStart = 0
                                txtLEH_Hochformat.SelectionLength = txtLEH_Hochformat.Text.Length
                            End If
                        End If

                    ' "P" returns to txtPNR_N only while page index 1 is showing.
                    Case Char.ToLower("P")
                        'Projektnummer
                        If DetailView1.CurrentPageIndex = 1 Then
                            DetailView1.SelectedItem = txtPNR_N
                            txtPNR_N.SetFocus()

                        End If
                    Case Char.ToLower("E")
                        ' "E" runs cmdMessung_Click for the E button only while that button is
                        ' visible, so a hidden function cannot be reached by key.
                        If cmdMessung_E.Visible Then
                            cmdMessung_Click(cmdMessung_E)

                        End If

                    Case Char.ToLower("0")
                        ' "0" adds a new point only while a button, rather than DetailView1, has
                        ' focus, so a zero typed into a field does nothing here. The number in
                        ' txtPNR_N is captured first and written back after Neupunkt_hinzu, so the
                        ' field shows the same number as before. The selection then covers up to
                        ' 18 characters for overwriting.
                        If Not DetailView1.Focused Then
                            Dim PNR As String = txtPNR_N.Text
                            Neupunkt_hinzu(Position_aktuell, False, False, True, False)
                            txtPNR_N.Text = PNR
                            txtPNR_N.SelectionStart = 0
                            txtPNR_N.SelectionLength = 18
                        End If

                    Case Char.ToLower("N")
                        ' This repeats the cmdAGLinienarten jump for "N". When txtPNR_N was
                        ' selected, the earlier block has already done the same.
                        If cmbTopografieModus.SelectedIndex = 1 Then
                            cmdAGLinienarten.Focus()
                        End If
                End Select

            End If

            ' On page index 2 these letters select and focus a target item. Every case sets
            ' e.Handled, so the letter is not typed anywhere. While DetailView1 has focus,
            ' txtAbsteckung_SY and txtAbsteckung_Bemerkung are exempt so that text can be typed
            ' into them.
            If DetailView1.CurrentPageIndex = 2 Then
                If Not DetailView1.Focused OrElse (DetailView1.SelectedItem IsNot txtAbsteckung_SY AndAlso _
                                        DetailView1.SelectedItem IsNot txtAbsteckung_Bemerkung) Then
                    Select Case Char.ToLower(e.KeyChar)
                        Case Char.ToLower("P")
                            e.Handled = True
                            DetailView1.SelectedItem = txtPNR_Absteckung
                            DetailView1.Focus()
                            txtPNR_Absteckung.SetFocus()
                        Case Char.ToLower("R")
                            e.Handled = True
                            DetailView1.SelectedItem = txtAbsteckung_RH
                            DetailView1.Focus()
                            txtAbsteckung_RH.SetFocus()
                        Case Char.ToLower("L")
                            e.Handled = True
                            DetailView1.SelectedItem = txtAbsteckung_LEH
                            DetailView1.Focus()
                            txtAbsteckung_LEH.SetFocus()
                        Case Char.ToLower("S")
                            e.Handled = True
                            DetailView1.SelectedItem = txtAbsteckung_SE
                            DetailView1.Focus()
                            txtAbsteckung_SE.SetFocus()
                        Case Char.ToLower("C")
                            e.Handled = True
                            DetailView1.SelectedItem = cmdAbsteckung_Anfahren
                            DetailView1.Focus()
                            cmdAbsteckung_Anfahren.SetFocus()
                            ' "C" also runs cmdAbsteckung_Anfahren_Clicked with fresh event args,
                            ' so the shortcut behaves like tapping that item.
                            cmdAbsteckung_Anfahren_Clicked(cmdAbsteckung_Anfahren, New Resco.Controls.DetailView.ItemEventArgs)

                        Case Char.ToLower("Y")
                            e.Handled = True
                            DetailView1.SelectedItem = txtAbsteckung_SY
                            DetailView1.Focus()
                            txtAbsteckung_SY.SetFocus()
                        Case Char.ToLower("B")
                            e.Handled = True
                            DetailView1.SelectedItem = txtAbsteckung_Bemerkung
                            DetailView1.Focus()
                            txtAbsteckung_Bemerkung.SetFocus()
                        Case Char.ToLower(Chr(Keys.Enter))
                            ' Enter presses whichever of the I, R or T buttons has focus. With
                            ' none of them focused, the key is left alone.
                            If cmdAbsteckung_I.Focused OrElse cmdAbsteckung_R.Focused OrElse cmdAbsteckung_T.Focused Then
                                e.Handled = True
                                If cmdAbsteckung_I.Focused Then
                                    cmdAbsteckung_FGRI_Click(cmdAbsteckung_I)
                                ElseIf cmdAbsteckung_T.Focused Then
                                    ' For the T button, Enter starts it only when there is no
                                    ' Tachymetertreiber or its Trackingmodus_aktiv is False.
                                    ' During tracking it sets _Trackingmodus_abbrechen instead, so
                                    ' the same key is used to request the end of tracking.
                                    If Tachymetertreiber Is Nothing OrElse Not Tachymetertreiber.Trackingmodus_aktiv Then
                                        cmdAbsteckung_FGRI_Click(cmdAbsteckung_T)
                                    Else
                                        _Trackingmodus_abbrechen = True
                                    End If
                                Else
                                    cmdAbsteckung_FGRI_Click(cmdAbsteckung_R)
                                End If

                            End If
                    End Select

                End If

            End If


            '############################ <ESC> ###########################################################################################################################
            If e.KeyChar = Chr(Keys.Escape) Then
                '###################### Tastendruck-Verarbeitung lösen ########################################################################################################
                _Verarbeite_Tastendruck = True

                ' _Verarbeite_Tastendruck stays True while Escape is processed and is cleared on
                ' every way out of this block, including just before each Me.Close and Exit Sub.
                ' Outside edit mode, Escape stops a running measurement. Otherwise it first steps
                ' back to the page's number field, and only a further Escape closes the form. In
                ' edit mode it closes at once.
                If Not _Bearbeiten_Modus Then
                    '############ Messung abbrechen #######################################################################################################################
                    If _Messung_läuft Then
                        ' Outside stake-out mode, stopping returns to txtPNR_N in a focused
                        ' DetailView1.
                        If Not _Messung_im_Absteckungmodus Then
                            Messung_läuft = False
                            DetailView1.Focus()
                            DetailView1.SelectedItem = txtPNR_N
                        Else
                            Messung_läuft = False
                            If cmdAbsteckung_T.Focused Then 'Da beim Trackingmodus schon auf PNR-Feld gewechselt wurde, bleibt dann der Button am Bildschirm, der vorher angeklickt wurde
                            Else
                                Select Case Messmodus
                                    Case Parameter.Messmodus.Ohne_REFLEKTOR
                                        Me.cmdAbsteckung_R.Focus()
                                    Case Parameter.Messmodus.Mit_REFLEKTOR
                                        Me.cmdAbsteckung_I.Focus()
                                    Case Else
                                        Me.cmdAbsteckung_R.Focus()
                                End Select
                            End If
                        End If

                        '############ Messung NICHT laufend ################################################################################################################
                    Else
                        ' On page 0, Escape first selects txtPNR_1 from any other item. It closes
                        ' the form when txtPNR_1, chkFortgesetzteMessung or chkFreieStationierung
                        ' is already selected, or when an on-screen keyboard is configured and
                        ' nothing is selected. For example, with txtBeobachter selected, the first
                        ' Escape selects txtPNR_1 and the second closes the form.
                        If DetailView1.CurrentPageIndex = 0 Then
                            '############ Erste Seite ##########################################################################################################################
                            If DetailView1.SelectedItem IsNot txtPNR_1 AndAlso _
                             DetailView1.SelectedItem IsNot chkFortgesetzteMessung AndAlso _
                             DetailView1.SelectedItem IsNot chkFreieStationierung AndAlso _
                             (INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine OrElse _
                            DetailView1.SelectedItem IsNot Nothing) Then
                                '############ Von erster Seite wegnavigieren ###################################################################################################
                                DetailView1.SelectedItem = txtPNR_1
                            Else
                                '############ Standardfunktion auf Meßseite ####################################################################################################
                                Me.Close()
                                ' The flag is cleared here because Exit Sub skips the reset at the
                                ' end of the block.
                                _Verarbeite_Tastendruck = False
                                Exit Sub
                            End If
                        Else
                            '############ Standardfunktion auf Meßseite ########################################################################################################
                            If DetailView1.SelectedItem IsNot txtPNR_N AndAlso _
                                (INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine OrElse _
                                DetailView1.SelectedItem IsNot Nothing) Then
                                ' Any other page returns to page 1 and txtPNR_N. The index is read
                                ' back before selecting, so txtPNR_N is only selected once the
                                ' page change has taken effect. The form closes instead when
                                ' txtPNR_N is already selected, or when an on-screen keyboard is
                                ' configured and no item is selected.
                                DetailView1.CurrentPageIndex = 1
                                If DetailView1.CurrentPageIndex = 1 Then
                                    DetailView1.SelectedItem = txtPNR_N
                                End If
                            Else
                                Me.Close()
                                ' The flag is cleared before leaving, as on page 0.
                                _Verarbeite_Tastendruck = False
                                Exit Sub
                            End If
                        End If
                    End If

                Else
                    '############ Bearbeitungsmodus ########################################################################################################################
                    Me.Close()
                    ' Edit mode closes the form on the first Escape, again clearing the flag
                    ' first.
                    _Verarbeite_Tastendruck = False
                    Exit Sub
                End If

                '###################### Tastendruck-Verarbeitung freigeben ########################################################################################################
                _Verarbeite_Tastendruck = False
            End If

            '############################ Enter-Taste #####################################################################################################################
            If e.KeyChar = Chr(Keys.Enter) AndAlso DetailView1.Focused Then

                ' Enter on a closed combobox ends the handler with nothing done. Only an open
                ' dropdown lets Enter continue to the navigation below.
                If Funktionen.Detailview_Combobox_selektiert(DetailView1) AndAlso Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    Exit Sub
                End If

                ' Enter on cmdSeiteWechseln is not processed here.
                If DetailView1.SelectedItem IsNot Me.cmdSeiteWechseln Then

                    ' While _SRZ_Manuelle_Eingabe is set and txtPNR_N holds something other than
                    ' empty or "0" after trimming, Enter in txtZ clears the selection and focuses
                    ' cmdHinzu. e.Handled stays unset in this case.
                    If DetailView1.SelectedItem Is txtZ AndAlso _SRZ_Manuelle_Eingabe AndAlso _
                    txtPNR_N.Text.Trim <> "0" AndAlso txtPNR_N.Text.Trim <> "" Then
                        DetailView1.SelectedItem = Nothing
                        Me.cmdHinzu.Focus()
                        Exit Sub

                    ElseIf DetailView1.SelectedItem Is Me.cmbPunktcode AndAlso (Messung_läuft OrElse SRZ_Werte_vorhanden()) Then
                        '############ Zur Projektnummer-Zeile ##########################################################################################################
                        e.Handled = True
                        ' cmbPunktcode and txtReflektorhöhe jump to cmdHinzu only while a
                        ' measurement is running or SRZ_Werte_vorhanden returns True. Otherwise
                        ' they fall through to the last branch, and Enter moves on with
                        ' Nächstes_Control.
                        DetailView1.SelectedItem = Nothing
                        Me.cmdHinzu.Focus()
                    ElseIf DetailView1.SelectedItem Is Me.txtReflektorhöhe AndAlso (Messung_läuft OrElse SRZ_Werte_vorhanden()) Then
                        '############ Zur Projektnummer-Zeile ##########################################################################################################
                        e.Handled = True
                        DetailView1.SelectedItem = Nothing
                        Me.cmdHinzu.Focus()
                    ElseIf DetailView1.SelectedItem Is Me.txtBemerkungZielpunkt OrElse _
                   DetailView1.SelectedItem Is Me.txtABM OrElse _
                   DetailView1.SelectedItem Is Me.txtDES OrElse _
                   DetailView1.SelectedItem Is Me.txtGST OrElse _
                   DetailView1.SelectedItem Is Me.txtKST OrElse _
                   DetailView1.SelectedItem Is Me.txtSY OrElse _
                   DetailView1.SelectedItem Is Me.txtSE OrElse _
                   DetailView1.SelectedItem Is Me.txtLEH OrElse _
                   DetailView1.SelectedItem Is Me.txtSE_Hochformat OrElse _
                   DetailView1.SelectedItem Is Me.txtLEH_Hochformat OrElse _
                   DetailView1.SelectedItem Is Me.cmbOA Then
                        '############ Zur Projektnummer-Zeile ##########################################################################################################
                        e.Handled = True
                        ' The attribute, remark, special-character and line-code items always hand
                        ' focus to cmdHinzu on Enter, and the DetailView1 selection is cleared
                        ' first.
                        DetailView1.SelectedItem = Nothing
                        Me.cmdHinzu.Focus()

                        '############ Absteckungs-Meßwertanzeiger
                    ElseIf DetailView1.SelectedItem Is Me.txtAbsteckung_RH OrElse _
                   DetailView1.SelectedItem Is Me.txtAbsteckung_LEH OrElse _
                   DetailView1.SelectedItem Is Me.txtAbsteckung_SE OrElse _
                   DetailView1.SelectedItem Is Me.txtAbsteckung_Bemerkung OrElse _
                   DetailView1.SelectedItem Is Me.txtAbsteckung_SY Then
                        ' The stake-out value fields finish on cmdAbsteckung_Übernehmen instead.
                        e.Handled = True
                        DetailView1.SelectedItem = Nothing
                        Me.cmdAbsteckung_Übernehmen.Focus()

                    Else
                        e.Handled = True
                        '############ Vervollständigen #################################################################################################################
                        If DetailView1.SelectedItem Is Me.txtPNR_1 OrElse _
                        DetailView1.SelectedItem Is Me.txtPNR_N OrElse _
                        DetailView1.SelectedItem Is Me.txtSG_Punkt_A OrElse _
                                DetailView1.SelectedItem Is Me.txtSG_Punkt_E OrElse _
                                DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
                            Dim Suchmessung_ausgelöst As Boolean = False
                            If DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
                                If txtPNR_Absteckung.Value Is Nothing OrElse _
                                   txtPNR_Absteckung.Value = String.Empty OrElse _
                                   txtPNR_Absteckung.Value = "0" Then

                                    If PNR_Suchmessung_möglich(False) Then
                                        If Messmodus = Parameter.Messmodus.Mit_REFLEKTOR Then
                                            PerformClick(cmdAbsteckung_I)
                                        Else
                                            PerformClick(cmdAbsteckung_R)
                                        End If

                                        Suchmessung_ausgelöst = True

                                    End If

                                End If
                            End If

                            If Not Suchmessung_ausgelöst Then
                                PNR_Vervollständigen(False, False, True, False)
                            End If

                            '############ Zur nächsten Zeile ###############################################################################################################
                        Else
                            ' Every other item advances to the next control.
                            Nächstes_Control()
                            e.Handled = True
                        End If

                    End If
                End If

            End If

            ' "N" outside txtPNR_1, txtPNR_N, txtSG_Punkt_A and txtSG_Punkt_E runs
            ' PNR_Vervollständigen with its second argument True, where Enter passes False. In
            ' those four fields the key is left to the point-number input routine further down.
            If Char.ToLower(e.KeyChar) = Char.ToLower("N") Then
                If DetailView1.SelectedItem IsNot Me.txtPNR_1 AndAlso _
                    DetailView1.SelectedItem IsNot Me.txtPNR_N AndAlso _
                    DetailView1.SelectedItem IsNot Me.txtSG_Punkt_A AndAlso _
                    DetailView1.SelectedItem IsNot Me.txtSG_Punkt_E Then

                    e.Handled = True
                    '############ Vervollständigen #################################################################################################
                    PNR_Vervollständigen(False, True, True, False)

                End If
            End If


            '########## BEmerkung Standpunkt
            If DetailView1.Pages(0).IsCurrent AndAlso Not DetailView1.SelectedItem Is txtBemerkungStandpunkt AndAlso Not DetailView1.SelectedItem Is txtBeobachter Then
                ' On page 0, unless txtBemerkungStandpunkt or txtBeobachter is selected, "M" acts
                ' like clicking cmdSeiteWechseln and ends the handler. In those two fields the
                ' letters reach the field instead.
                If Char.ToLower(e.KeyChar) = Char.ToLower("M") Then
                    cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs())
                    e.Handled = True

                    Exit Sub
                End If
                If DetailView1.Pages(0).IsCurrent AndAlso cmdNeuAuswerten.Enabled AndAlso Not DetailView1.SelectedItem Is txtBemerkungStandpunkt AndAlso Not DetailView1.SelectedItem Is txtBeobachter Then
                    ' "B" calls cmdNeuAuswerten_Clicked, but only while cmdNeuAuswerten is
                    ' enabled.
                    If Char.ToLower(e.KeyChar) = Char.ToLower("B") Then
                        cmdNeuAuswerten_Clicked(cmdNeuAuswerten, New Resco.Controls.DetailView.ItemEventArgs())
                        e.Handled = True

                        Exit Sub
                    End If
                End If
            End If

            If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
                If DetailView1.SelectedItem Is Me.txtPNR_N Then
                    'Projektnummer auf neue schalten
                    Try
                        ' "+" and "-" step the number in txtPNR_N or txtPNR_Absteckung; for "-",
                        ' True is passed as the second argument of Funktionen.PNR_Inkrement. In
                        ' txtPNR_N the step starts from the point before the current position:
                        ' with _Position_aktuell = 3 it reads _Polarpunkte(2).PNR, and at position
                        ' 0 it starts from 0. An exception from the step is swallowed, and the key
                        ' is consumed either way.
                        If _Position_aktuell = 0 Then
                            txtPNR_N.Text = Funktionen.PNR_Inkrement(0, e.KeyChar = "-", 0D)
                        Else
                            txtPNR_N.Text = Funktionen.PNR_Inkrement(_Polarpunkte(_Position_aktuell - 1).PNR, e.KeyChar = "-", 0D)
                        End If
                        ' SelectionLength 255 marks the whole new number, so the next character
                        ' typed replaces it.
                        txtPNR_N.SelectionStart = 0
                        txtPNR_N.SelectionLength = 255

                    Catch ex As Exception

                    End Try
                    e.Handled = True
                    Exit Sub
                ElseIf DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
                    'Projektnummer auf neue schalten
                    Try
                        ' txtPNR_Absteckung steps from its own current text.
                        txtPNR_Absteckung.Text = Funktionen.PNR_Inkrement(txtPNR_Absteckung.Text, e.KeyChar = "-", 0D)
                        txtPNR_Absteckung.SelectionStart = 0
                        txtPNR_Absteckung.SelectionLength = 255

                    Catch ex As Exception

                    End Try
                    e.Handled = True
                    Exit Sub
                End If
                ' In any other item, "+" and "-" end the handler unhandled, so they reach neither
                ' the point-number routine nor the "." replacement below.
                Exit Sub

            End If

            ' Remaining keys in any point-number field go to the shared input routine with the
            ' selected item as target. This also ends the handler before the "." replacement.
            If DetailView1.SelectedItem Is Me.txtPNR_1 OrElse _
                DetailView1.SelectedItem Is Me.txtSG_Punkt_A OrElse _
                DetailView1.SelectedItem Is Me.txtSG_Punkt_E OrElse _
                DetailView1.SelectedItem Is Me.txtPNR_N OrElse _
DetailView1.SelectedItem Is Me.txtPNR_Absteckung Then
                Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
                Exit Sub
            End If

            If e.KeyChar = "." Then
                ' Outside the panels and number fields, "." becomes "," in comma cultures in the
                ' same way as above.
                If System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
                    e.Handled = True
                    Funktionen.SendKeys(",") 'Punkt als Dezimaltrennzeichen durch Komma ersetzen


                End If
            End If
        Catch ex As Exception
            ' The message includes the key character, so the failing shortcut can be identified
            ' from the dialog.
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verarbeitung des Tastendrucks! (KeyChar: " & e.KeyChar.ToString() & ")")
        End Try
    End Sub

#End Region

End Class
