' Lets the user set point-filter criteria and applies them to the point list, reopening with the
' criteria that were last applied successfully. On load the fields are reset, the status combos
' are filled, and the stored Letzter_Ausgeführter_Filter is written back into the controls.
' KeyDown and KeyPress route hardware keys through a focus ring: the DetailView rows, then the
' Reset, OK and Abbrechen buttons, then back to txtPNR. F4 opens a shared Auswahlhilfe, and its
' close event writes the choice back into the field that opened it. While it is open,
' _Auswahlhilfe_angezeigt stops both key handlers. cmdOK_Click builds a Punktfilter, fills
' Filter_Punkte from the database or from Punkte, and closes the dialog with OK only when at least
' one point matched.
Imports System.Windows.Forms
Imports System.Globalization

Public Class frmFilter

    Private Sub frmFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Lets the form-level KeyDown/KeyPress handlers below see each key before the focused
        ' control does; all the custom navigation depends on this.
        Me.KeyPreview = True

        Skalieren(Me, 0, 0)

        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        ' Defaults come first so that any field the stored filter does not set keeps its reset
        ' value.
        Reset()
        Fülle_Comboboxen()

        ' Before any filter has succeeded this is Nothing, and the dialog opens with the defaults.
        If Letzter_Ausgeführter_Filter IsNot Nothing Then
            txtPNR.Text = Letzter_Ausgeführter_Filter.PNR_von
            txtPNR_bis.Text = Letzter_Ausgeführter_Filter.PNR_bis
            txtSY.Text = Letzter_Ausgeführter_Filter.SY
            txtOA.Text = Letzter_Ausgeführter_Filter.OA
            txtABM.Text = Letzter_Ausgeführter_Filter.ABM
            txtGST.Text = Letzter_Ausgeführter_Filter.GST
            txtKST.Text = Letzter_Ausgeführter_Filter.KST
            txtDES.Text = Letzter_Ausgeführter_Filter.DES
            ' cmdOK_Click stores the selected combo text, not an index, so the stored text is
            ' passed here to pick the matching entry again.
            Combobox_FindeWert(cmbLST, Letzter_Ausgeführter_Filter.LST)
            Combobox_FindeWert(cmbHST, Letzter_Ausgeführter_Filter.HST)
            ' PunktArt holds the raw SelectedIndex of cmbAltNeu, so it is assigned back directly.
            cmbAltNeu.SelectedIndex = Letzter_Ausgeführter_Filter.PunktArt
            chkLST_nur_aktuelle.Checked = Letzter_Ausgeführter_Filter.nur_aktuelle_LSTs
            chkGenau.Checked = Letzter_Ausgeführter_Filter.genaue_Entsprechung
        End If

        txtPNR.SetFocus()

    End Sub

    ''' <summary>
    ''' Index 0 of each combo is always an empty entry, meaning no criterion; Reset and the stored
    ''' text rely on that. With three Lagestati, cmbLST holds four entries: "", then the three LST
    ''' values.
    ''' </summary>
    Private Sub Fülle_Comboboxen()

        Dim i As Integer

        cmbLST.Clear()
        cmbLST.Add(String.Empty)
        For i = 0 To Parameter.Lagestati.Count - 1
            cmbLST.Add(Parameter.Lagestati(i).LST)
        Next
        cmbLST.SelectedIndex = 0

        cmbHST.Clear()
        cmbHST.Add(String.Empty)
        For i = 0 To Parameter.Höhenstati.Count - 1
            cmbHST.Add(Parameter.Höhenstati(i).HST)
        Next
        cmbHST.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Steps run in this order: skip while the selection helper is open, consume a key the
    ''' DetailView already handled, turn a mapped TAB key into a real TAB, treat F10 as OK, and
    ''' otherwise navigate or run a function key.
    ''' </summary>
    Private Sub frmFilter_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        If _Auswahlhilfe_angezeigt Then Exit Sub

        ' The flag is cleared here so that only this one key is skipped; the next key is processed
        ' normally.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' A real Tab is left out of the translation, so the TAB produced by SendKeys reaches the
        ' navigation code below and is not re-sent in a loop.
        If Not e.KeyCode = Keys.Tab Then
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
                e.Handled = True
                Dim Tab_text As String
                If e.Shift Then Tab_text = "+" Else Tab_text = ""
                ' In SendKeys notation a leading "+" means Shift, so a shifted mapped TAB becomes
                ' Shift+Tab and moves backward.
                Funktionen.SendKeys(Tab_text & "{TAB}")
                Exit Sub
            End If
        End If

        'wenn echtes F10 (nicht TAB), so Eingabe speichern
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
            e.Handled = True
            ' Calls the click handler directly only when the button could be clicked, so F10 acts
            ' exactly like pressing OK.
            If cmdOK.Visible AndAlso cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs())

            'ansonsten Navigation
        Else

            ' AndAlso binds tighter than OrElse, so this reads as Down, or Tab without Shift.
            If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
                If DetailView1.Focused Then                                     'wenn der Fokus gerade auf der DetailView liegt => Detail-View-Focus verschieben und event unterdrücken
                    ' If the list is already dropped down, the key is left to the list. Otherwise
                    ' execution continues and the arrow moves to the next row.
                    If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) Then     'PfeilDOWN bei ausgewählten Comboboxen immer als Öffnen der Combobox interpretieren nicht als Zeilen-Focuswechsel!
                        If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                    End If
                    e.Handled = True
                    ' chkGenau is the last row, so moving forward from it leaves the DetailView
                    ' for the Reset button. Tab in either PNR field goes to that field's search
                    ' button, while Down goes to the next row.
                    If DetailView1.SelectedItem Is chkGenau Then           'letzte item focused! dann an focus abgeben!
                        cmdReset.Focus()
                    ElseIf DetailView1.SelectedItem Is txtPNR AndAlso e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
                        cmdPNR_von_Vervollständigen.SetFocus()
                    ElseIf DetailView1.SelectedItem Is txtPNR_bis AndAlso e.KeyCode = Keys.Tab AndAlso Not e.Shift Then
                        cmdPNR_bis_Vervollständigen.SetFocus()
                    Else
                        Detailview_Focus_NächstesControl(DetailView1, False, True, False)
                    End If
                    Exit Sub
                Else
                    'es liegt schon kein Focus mehr auf der DetailView => der Focus wird von den unteren Buttons hier bearbeitet
                    'dabei die Navigation links/rechts umkehren, da sie in Wirklichkeit oben/unten ist!
                    If cmdReset.Focused Then
                        cmdOK.Focus()
                        e.Handled = True
                    ElseIf cmdOK.Focused Then
                        cmdAbbrechen.Focus()
                        e.Handled = True
                    ElseIf cmdAbbrechen.Focused Then
                        txtPNR.SetFocus()
                        e.Handled = True
                    End If
                    ' When none of the buttons has focus, the key goes on to the checks below.
                    If e.Handled Then Exit Sub
                End If
            End If

            ' The mirror of the forward ring: Up from txtPNR wraps to Abbrechen, and Up from Reset
            ' returns to chkGenau.
            If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Tab AndAlso e.Shift Then
                If DetailView1.Focused Then                                         'wenn der Fokus gerade auf der DetailView liegt => Detail-View-Focus verschieben und event unterdrücken
                    If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) Then     'PfeilUP bei ausgewählten Comboboxen immer als Öffnen der Combobox interpretieren nicht als Zeilen-Focuswechsel!
                        If CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                    End If
                    e.Handled = True
                    If DetailView1.SelectedItem Is txtPNR Then
                        cmdAbbrechen.Focus()
                    Else
                        Detailview_Focus_NächstesControl(DetailView1, True, True, False)
                    End If
                    Exit Sub
                Else
                    'es liegt schon kein Focus mehr auf der DetailView => der Focus wird von den unteren Buttons hier bearbeitet
                    'dabei die Navigation links/rechts umkehren, da sie in Wirklichkeit oben/unten ist!
                    If cmdReset.Focused Then
                        chkGenau.SetFocus()
                        e.Handled = True
                    ElseIf cmdOK.Focused Then
                        cmdReset.Focus()
                        e.Handled = True
                    ElseIf cmdAbbrechen.Focused Then
                        cmdOK.Focus()
                        e.Handled = True
                    End If
                    If e.Handled Then Exit Sub
                End If
            End If

            ' In an input field, End is left to the field itself. Otherwise End jumps to OK only
            ' on the first DetailView page; on other pages it is swallowed without moving focus.
            If e.KeyCode = Keys.End Then            'also grundsätzlich rechts nach unten gehen!
                If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                Dim i As Integer = DetailView1.CurrentPageIndex
                If i = 0 Then
                    cmdOK.Focus()
                End If
                e.Handled = True
            End If

            ' F1 shows the help text, F4 opens the selection helper (only while the DetailView has
            ' focus), and F6 opens the telemetry/tachymeter menu.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
                e.Handled = True
                RTF_anzeigen("Filter.rtf", Me, Nothing)
            End If

            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then
                e.Handled = True
                If DetailView1.Focused Then Auswahlhilfe_anzeigen()
            End If

            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then
                e.Handled = True
                Zeige_TelemetrieTachymeter_Menü(Me, False, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses the same guards as KeyDown. Then ESC closes the form, Enter advances within the
    ''' DetailView, PNR fields get special character handling, and "." may become ",".
    ''' </summary>
    Private Sub frmFilter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        If _Auswahlhilfe_angezeigt Then Exit Sub

        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' No DialogResult is set here, so closing with ESC leaves Filter_Punkte and the stored
        ' filter unchanged.
        If e.KeyChar = ChrW(27) Then                'ESC-Taste
            e.Handled = True
            Me.Close()
        End If

        If e.KeyChar = ChrW(13) Then                'Return/Enterkey
            If DetailView1.Focused Then
                ' On a closed combo, Enter is left to the combo and the rest of this handler is
                ' skipped. On an open combo, Enter goes on to advance to the next row.
                If Detailview_Combobox_selektiert(DetailView1) AndAlso Not CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then Exit Sub
                ' On the two search buttons Enter is not consumed, so their own Clicked handling
                ' runs. When there is no next row, Detailview_Focus_NächstesControl returns False
                ' and focus moves to OK.
                If Not (DetailView1.SelectedItem Is Me.cmdPNR_von_Vervollständigen OrElse DetailView1.SelectedItem Is Me.cmdPNR_bis_Vervollständigen) Then
                    If Not Detailview_Focus_NächstesControl(DetailView1, False, False, False) Then cmdOK.Focus()
                    e.Handled = True
                End If
            End If
        End If

        ' In either PNR field every character except "%" is passed to the PNR keystroke processor,
        ' and the Exit Sub skips the decimal conversion below. "%" is typed as is and is removed
        ' again by the search buttons.
        If DetailView1.SelectedItem Is txtPNR OrElse DetailView1.SelectedItem Is txtPNR_bis Then
            If Not CStr(Char.ToLower(e.KeyChar)) = "%" Then
                PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
                Exit Sub
            End If
        End If

        ' When the current culture uses a comma as decimal separator, a typed "." is suppressed
        ' and a "," is sent instead, so "1.5" is entered as "1,5".
        If CStr(e.KeyChar) = "." AndAlso NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            e.Handled = True
            Funktionen.SendKeys(",")
        End If

    End Sub

    ''' <summary>
    ''' A single helper instance is reused for every field. _Auswahlhilfe_Item remembers which row
    ''' opened it, so the result is written back there even if the DetailView selection changes
    ''' meanwhile.
    ''' </summary>
    Private WithEvents Auswahlhilfe As New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _Auswahlhilfe_Item As Object = Nothing
    ''' <summary>
    ''' The selected row picks the helper type, and the helper gets the target control, the current
    ''' value and a title. Rows without a helper reset the flag, so nothing is shown and the keys
    ''' stay active.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()

        _Auswahlhilfe_Item = DetailView1.SelectedItem
        _Auswahlhilfe_angezeigt = True

        If _Auswahlhilfe_Item Is txtABM Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, CStr(txtABM.Value), "Abmarkungsart")
        ElseIf _Auswahlhilfe_Item Is txtOA Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, txtOA, Me, -1, CStr(txtOA.Value), "Objektart")
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, CStr(txtGST.Value), "Genauigkeitsstufe")
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, CStr(txtKST.Value), "Koordinatenstatus")
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, CStr(txtDES.Value), "Herkunft")
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, CStr(txtSY.Value), "Symbolcode")
        Else
            _Auswahlhilfe_angezeigt = False
        End If

        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If

    End Sub
    ''' <summary>
    ''' Runs on every close. The choice is written back only with DialogResult OK, but focus and the
    ''' flag are restored in all cases, including Cancel.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen

        If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then

            If _Auswahlhilfe_Item Is txtABM Then
                txtABM.Value = Auswahlhilfe.Gewählte_Kennung

            ElseIf _Auswahlhilfe_Item Is txtOA Then
                ' txtOA is handled differently: the helper's Gewählte_Bezeichnung is turned into
                ' an index, which is then used to fetch the value from the list returned by
                ' Combobox_Liste_OA_Objektarten.
                Dim i As Integer = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
                ' An index of 0 or below clears the field instead of indexing the list.
                If i > 0 Then
                    Try
                        txtOA.Value = Global.NorbeTia.Basis.Funktionen.Combobox_Liste_OA_Objektarten()(i)
                    Catch ex As Exception   'bei Symbolliste verarbeiten (nicht OA)
                        txtOA.Value = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(i)
                    End Try
                Else
                    txtOA.Value = String.Empty
                End If

            ElseIf _Auswahlhilfe_Item Is txtGST Then
                txtGST.Value = Auswahlhilfe.Gewählte_Kennung

            ElseIf _Auswahlhilfe_Item Is txtKST Then
                txtKST.Value = Auswahlhilfe.Gewählte_Kennung

            ElseIf _Auswahlhilfe_Item Is txtDES Then
                txtDES.Value = Auswahlhilfe.Gewählte_Kennung

            ElseIf _Auswahlhilfe_Item Is txtSY Then
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung

            End If

        End If

        ' Selects the originating row and gives focus to both its item and the DetailView, so the
        ' key handlers continue from that field.
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        If DetailView1.SelectedItem IsNot Nothing Then DetailView1.SelectedItem.SetFocus()
        DetailView1.Focus()

        _Auswahlhilfe_angezeigt = False

    End Sub

    ''' <summary>
    ''' Any exception is shown in Fehlerdialog and leaves the dialog open, with Filter_Punkte
    ''' possibly already replaced.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try

            Dim Filter As New Punktfilter

            Filter.PNR_von = txtPNR.Text
            Filter.PNR_bis = txtPNR_bis.Text
            ' CStr of the selected entry; index 0 gives the empty string, which means no LST/HST
            ' criterion.
            Filter.LST = CStr(cmbLST.SelectedItem)
            Filter.HST = CStr(cmbHST.SelectedItem)
            Filter.SY = txtSY.Text
            Filter.OA = txtOA.Text
            Filter.ABM = txtABM.Text
            Filter.GST = txtGST.Text
            Filter.KST = txtKST.Text
            Filter.DES = txtDES.Text
            Filter.PunktArt = cmbAltNeu.SelectedIndex
            Filter.nur_aktuelle_LSTs = chkLST_nur_aktuelle.Checked
            Filter.genaue_Entsprechung = chkGenau.Checked


            ' Only non-empty, non-numeric OA text is converted. Numeric text, or text whose lookup
            ' returns 0 or less, is kept as typed.
            If Filter.OA IsNot Nothing AndAlso Not Filter.OA = String.Empty AndAlso Not IsNumeric(Filter.OA) Then
                Dim OA_Int As Integer = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Filter.OA)
                If OA_Int > 0 Then
                    Filter.OA = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(OA_Int)
                End If
            End If

            ' A filter with criteria is sent to getPunkte, whose result replaces Filter_Punkte. An
            ' empty filter takes every loaded point instead.
            If Not Filter.istFilterLeer Then
                If Not Filter Is Letzter_Ausgeführter_Filter Then
                    Cursor_Waitcursor()
                    Filter_Punkte = New List(Of Punkt)
                    Filter_Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Filter, Nothing)
                    Cursor_Default()
                End If
            Else
                ' A new list is filled with the elements of Punkte, so adding or removing in
                ' Filter_Punkte does not change Punkte itself.
                Filter_Punkte = New List(Of Punkt)
                Filter_Punkte.AddRange(Punkte)
            End If

            ' On zero matches the dialog stays open, focus returns to OK and
            ' Letzter_Ausgeführter_Filter keeps its previous value.
            If Filter_Punkte.Count = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Keine den Filterkriterien entsprechenden Punkte gefunden.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
                cmdOK.Focus()
            Else
                Letzter_Ausgeführter_Filter = Filter
                ' The filter is remembered only after it found points, and setting DialogResult
                ' closes a modally shown form.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Ausführen des Filters!")
        End Try

    End Sub

    Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Applies the defaults and runs OK at once, so a successful reset also closes the dialog with
    ''' the new result.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Reset()
        cmdOK_Click(cmdOK, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Defaults: empty text fields, combos on index 0, cmbAltNeu on index 0, only current LSTs
    ''' checked and exact match unchecked.
    ''' </summary>
    Private Sub Reset()

        txtPNR.Text = ""
        txtPNR_bis.Text = ""

        cmbLST.SelectedIndex = 0
        cmbHST.SelectedIndex = 0

        txtSY.Text = ""
        txtOA.Text = ""
        txtABM.Text = ""
        txtGST.Text = ""
        txtKST.Text = ""
        txtDES.Text = ""

        cmbAltNeu.SelectedIndex = 0
        chkLST_nur_aktuelle.Checked = True
        chkGenau.Checked = False
        txtPNR.SetFocus()

    End Sub

    ''' <summary>
    ''' Shared handler for both search buttons; sender decides whether txtPNR or txtPNR_bis is read
    ''' and written. Whitespace and "%" are stripped, and empty text only beeps. The text must match
    ''' the end of at least one loaded point number before Ermittle_Ähnliche_PNR is asked for the
    ''' full number. For example, "12" matches "100012".
    ''' </summary>
    Private Sub cmdPNR_Vervollständigen_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_bis_Vervollständigen.Clicked, cmdPNR_von_Vervollständigen.Clicked

        Dim Erfolgreich_vervollständigt As Boolean = True

        Try
            Dim PNR As String
            If sender Is cmdPNR_von_Vervollständigen Then
                PNR = txtPNR.Text
            Else
                PNR = txtPNR_bis.Text
            End If

            If PNR Is Nothing OrElse PNR.Trim.Replace("%", "") = "" Then
                Erfolgreich_vervollständigt = False
                Beep()
            End If

            If Erfolgreich_vervollständigt Then

                PNR = PNR.Trim.Replace("%", "")
                ' Set to False before the scan, so it turns True only if some point number ends
                ' with the text.
                Erfolgreich_vervollständigt = False 'falls keine gleichen Endungen

                Dim i As Integer

                For i = 0 To Punkte.Count - 1
                    If Punkte(i).Punktnummer.EndsWith(PNR) Then
                        Erfolgreich_vervollständigt = True
                        Exit For
                    End If
                Next

                If Not Erfolgreich_vervollständigt Then
                    Messagebox_mit_Standardbuttons_anzeigen("Keine auf '" & PNR & "' endende Punktnummer vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                End If

                If Erfolgreich_vervollständigt Then

                    Dim PNR_komplett As String = Ermittle_Ähnliche_PNR(PNR, Nothing, True, False, True, "", False, False)

                    ' A returned "0" is treated as no match, and the field text stays unchanged.
                    If PNR_komplett = "0" Then Erfolgreich_vervollständigt = False

                    If Erfolgreich_vervollständigt Then
                        If sender Is cmdPNR_von_Vervollständigen Then
                            txtPNR.Text = PNR_komplett
                        Else
                            txtPNR_bis.Text = PNR_komplett
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der PNR-Suche!")
        End Try

        'is zur Zeit die einzige Möglichkeit anstatt "__SelectAll", was in der Detailview nicht funktioniert!
        DetailView1.SelectedItem = Nothing

        ' On success focus moves on a row: after the from-search to txtPNR_bis, after the
        ' to-search to cmbLST. On failure it returns to the button that was pressed.
        If sender Is cmdPNR_von_Vervollständigen Then
            If Erfolgreich_vervollständigt Then
                DetailView1.SelectedItem = txtPNR_bis
                DetailView1.Focus()
                Me.txtPNR_bis.SetFocus()
            Else
                DetailView1.SelectedItem = Me.cmdPNR_von_Vervollständigen
                DetailView1.Focus()
                Me.cmdPNR_von_Vervollständigen.SetFocus()
            End If
        Else
            If Erfolgreich_vervollständigt Then
                DetailView1.SelectedItem = cmbLST
                DetailView1.Focus()
                Me.cmbLST.SetFocus()
            Else
                DetailView1.SelectedItem = Me.cmdPNR_bis_Vervollständigen
                DetailView1.Focus()
                Me.cmdPNR_bis_Vervollständigen.SetFocus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The portrait layout is applied after InitializeComponent, so these values replace the
    ''' designer's settings.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()

        If ist_Hochformat_Bildschirm() Then

            txtPNR.LabelWidth = 60
            txtPNR.ItemWidth = 175
            Me.cmdPNR_von_Vervollständigen.Text = "suchen"

            txtPNR_bis.LabelWidth = 60
            txtPNR_bis.ItemWidth = 175
            Me.cmdPNR_bis_Vervollständigen.Text = "suchen"

            cmbLST.LabelWidth = 60
            cmbLST.ItemWidth = 120

            cmbHST.LabelWidth = 40
            ' Relative to the designer width rather than a fixed value, unlike the widths around
            ' it.
            cmbHST.ItemWidth -= 20

            ' The three buttons sit in one row at y=288: Reset spans x 2–72, OK 84–160 and
            ' Abbrechen 162–238.
            cmdReset.Size = New System.Drawing.Size(70, 29)
            cmdReset.Location = New System.Drawing.Point(2, 288)
            cmdOK.Size = New System.Drawing.Size(76, 29)
            cmdOK.Location = New System.Drawing.Point(84, 288)
            cmdAbbrechen.Size = New System.Drawing.Size(76, 29)
            cmdAbbrechen.Location = New System.Drawing.Point(162, 288)
            cmdAbbrechen.Text = " Abbr."
            cmdAbbrechen.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleRight

            Item1.Height += 12
            Item2.Height += 12
            Item3.Height += 12
            Item6.Height += 4
            Item5.Height += 4

            txtSY.LabelWidth = 60
            txtSY.ItemWidth = 120

            txtOA.LabelWidth = 40
            txtOA.ItemWidth = 100

            ' txtABM starts a new row. Item7 is hidden with zero width and no line break, so
            ' txtGST shares that row, and txtKST starts the next row with txtDES.
            txtABM.NewLine = True
            txtABM.LabelWidth = 60
            txtABM.ItemWidth = 120

            Item7.NewLine = False
            Item7.ItemWidth = 0
            Item7.Visible = False

            txtGST.NewLine = False
            txtGST.LabelWidth = 40
            txtGST.ItemWidth = 100

            txtKST.NewLine = True
            txtKST.LabelWidth = 60
            txtKST.ItemWidth = 120

            txtDES.LabelWidth = 40
            txtDES.ItemWidth = 100

            cmbAltNeu.LabelWidth = 60

            chkGenau.LabelWidth = 60

            chkLST_nur_aktuelle.LabelWidth = 60
            chkLST_nur_aktuelle.Text = "nur akt. eingestellte LSTs"

        End If

    End Sub

End Class
