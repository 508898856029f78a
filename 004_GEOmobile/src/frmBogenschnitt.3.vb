' Handles keyboard entry and focus movement on a form with two required point-number fields
' (txtPNR_1, txtPNR_2), a new-point field (txtPNR_N) and several attribute fields laid out in
' DetailView1. The KeyPress handler is the hub: Enter routes to point-number completion, the
' radius search for new points or the next field, and letters act as shortcuts to fields. Several
' form-level flags are shared between these methods: _Verarbeite_Tastendruck is raised around
' programmatic focus and value changes, _PNR_wird_vervollständigt marks a running completion,
' _Auswahlhilfe_angezeigt blocks key input while the selection helper is shown, and
' _Zuletzt_Selektiertes_Control remembers a field to return to. Before reading field values, the
' methods first call Aktualisiere_Detailview_Werte so that pending edits are committed to the
' items.
Imports System.Globalization
Imports MideVo_Controls
Imports Resco.Controls.DetailView
Imports NorbeTia.GPS
Imports NorbeTia.Basis.Funktionen
Imports System.Drawing.Imaging
Imports NorbeTia.Basis
Imports NorbeTia.Tachymeter
Imports NorbeTia.Formeln

Partial Public Class frmBogenschnitt
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' The early exits are checked in order: an open selection helper swallows every key, and the
    ''' two one-shot flags each swallow exactly one key press and are cleared as they do so.
    ''' </summary>
    Private Sub frmBogenschnitt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Wenn die Auswahlhilfe eingeblendet wird, dann werden keine Zeichen zum Detailview oder in den Texfeldern weitergegeben
        If _Auswahlhilfe_angezeigt = True Then Exit Sub

        ' Wenn das ALT-Flag gerade zurückgestellt wird, dann soll nichts geschehen
        If DetailView1.Key_handled = True Then
            ' Clearing the flag here means only the single press that follows is dropped, and
            ' later keys are handled normally.
            DetailView1.Key_handled = False
            Exit Sub
        End If


        ' This is the same one-shot pattern as above, used for the key press that comes with a
        ' click on the page-switch button.
        If _Wechsle_zu_Neupunkt_Button_geklickt = True Then
            _Wechsle_zu_Neupunkt_Button_geklickt = False
            Exit Sub
        End If

        '################################################################################
        If e.KeyChar = ChrW(Keys.Escape) Then
            ' The key is marked handled so that Escape is never passed on to the focused item.
            e.Handled = True

            ' The flag is raised for the whole focus change, in the same way that
            ' Aktualisiere_Detailview_Werte raises it when asked to ignore events.
            _Verarbeite_Tastendruck = True

            ' Fenster abbrechen, nur wenn die Eingabe nicht im Bearbeitungsmodus ist
            If _Bearbeiten_Modus = False AndAlso INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then

                ' Without an on-screen keyboard and outside edit mode, Escape works in two steps:
                ' the first press jumps back to txtPNR_1, and a press while txtPNR_1 is already
                ' selected cancels the form.
                If DetailView1.Focused = True Then

                    If DetailView1.SelectedItem Is txtPNR_1 OrElse (INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso DetailView1.SelectedItem Is Nothing) Then
                        ' The second operand requires the keyboard setting to differ from "keine",
                        ' which this branch has already ruled out, so in practice only a selected
                        ' txtPNR_1 leads to the cancel.
                        DialogResult = System.Windows.Forms.DialogResult.Cancel
                    Else
                        txtPNR_1.SetFocus()
                    End If

                Else
                    txtPNR_1.SetFocus()
                End If
            Else
                ' In edit mode, or when an on-screen keyboard is configured, Escape closes the
                ' form at once.
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If

            _Verarbeite_Tastendruck = False


        End If


        '################################################################################
        If e.KeyChar = ChrW(Keys.Enter) AndAlso DetailView1.Focused = True Then
            ' When a combobox item is selected and its list is closed, the method returns without
            ' setting Handled, so Enter is left to the default handling.
            If Detailview_Combobox_selektiert(DetailView1) AndAlso CType(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown = False Then Exit Sub

            ' Nicht, wenn der Wechselknopf angeklickt ist
            If Not DetailView1.SelectedItem Is cmdSeiteWechseln Then
                ' The page-switch item is excluded here, because Enter on it is turned into a
                ' click in the Else branch below.
                e.Handled = True

                ' Artcombobox überspringen, wenn Neupunkt_Artcombobox aktiv
                ' Controls überspringen, die die belegung von linke Hand übernehmen können
                If (DetailView1.SelectedItem Is cmbNeupunktArt AndAlso txtPNR_N.Text <> "0" AndAlso txtPNR_N.Text <> "") OrElse _
                    DetailView1.SelectedItem Is txtABM OrElse _
                    DetailView1.SelectedItem Is txtDES OrElse _
                    DetailView1.SelectedItem Is txtGST OrElse _
                    DetailView1.SelectedItem Is txtKST OrElse _
                    DetailView1.SelectedItem Is txtSY OrElse _
                    DetailView1.SelectedItem Is cmbOA Then
                    ' Enter in an attribute field, or in the type combobox once a real new-point
                    ' number (not empty, not "0") is present, ends the entry: the DetailView
                    ' selection is cleared and focus moves to cmdHinzu.
                    DetailView1.SelectedItem = Nothing
                    cmdHinzu.Focus()
                    '----------------------------------------------------
                    ' Punktnummern vervollständigen
                ElseIf DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 Then
                    ' Enter in either required point field starts completion, which also advances
                    ' to the next field when it succeeds.
                    PNR_Vervollständigen()
                ElseIf DetailView1.SelectedItem Is txtPNR_N Then
                    ' The new-point field has its own path, because an empty or "0" entry triggers
                    ' a radius search instead of completion.
                    Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                Else
                    Nächstes_Control()
                End If
            Else
                ' Enter on the page-switch item raises its click event directly.
                cmdSeiteWechseln.OnClicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)

                ' The one-shot flag is reset after the click, so the next key press is not
                ' swallowed by the check at the top of this handler, whatever value the click left
                ' behind.
                _Wechsle_zu_Neupunkt_Button_geklickt = False
            End If
        End If

        '################################################################################

        If e.KeyChar = "+" OrElse e.KeyChar = "-" Then

            ' "+" and "-" in the new-point field derive a number from the previous new point. At
            ' position 0 the base is 0; at position 3, for example, the base is the PNR of
            ' _Neupunkte.Item(2). "-" passes True as the second argument.
            If DetailView1.SelectedItem Is txtPNR_N Then
                Try
                    If _Position_aktuell = 0 Then
                        txtPNR_N.Text = PNR_Inkrement(0, (e.KeyChar = "-"), 0D)
                    Else
                        txtPNR_N.Text = PNR_Inkrement(_Neupunkte.Item(_Position_aktuell - 1).PNR, (e.KeyChar = "-"), 0D)
                    End If
                    ' The whole text is selected so that the next digit typed replaces the
                    ' generated number; any exception from the increment is ignored and the field
                    ' is left as it was.
                    txtPNR_N.SelectionStart = 0
                    txtPNR_N.SelectionLength = 255
                Catch ex As Exception
                End Try

                ' The key is marked handled so the sign character itself is never typed into the
                ' field.
                e.Handled = True

            End If

        End If

        '################################################################################
        ' Punktnummern durchsuchen
        If Char.ToLower(e.KeyChar) = "n" Then
            ' Neue Punktnummer in ein Punktnummernfeld rufen
            If DetailView1.SelectedItem Is txtPNR_1 OrElse _
                    DetailView1.SelectedItem Is txtPNR_2 OrElse _
                    DetailView1.SelectedItem Is txtPNR_N Then

                ' In any point-number field, "n" forces a fresh entry, which skips the similarity
                ' lookup inside PNR_Vervollständigen.
                e.Handled = True

                PNR_Vervollständigen(Neueingabe_erzwingen:=True)
            End If
        End If

        '################################################################################
        If Me.DetailView1.Pages(0).IsCurrent AndAlso Char.ToLower(e.KeyChar) = Char.ToLower("Z") Then
            '------------------------------------------------
            Me.cmdSeiteWechseln_Clicked(Me.cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
            ' On the first page, "z" switches pages; the Return stops any of the field and
            ' shortcut handling below from seeing the key.
            e.Handled = True
            Return
            '------------------------------------------------
        End If

        '################################################################################

        If DetailView1.SelectedItem Is txtPNR_1 OrElse
                DetailView1.SelectedItem Is txtPNR_2 OrElse
                DetailView1.SelectedItem Is txtPNR_N Then

            ' All remaining keys in point-number fields go to the shared input routine, and the
            ' method exits so the letter shortcuts below cannot fire while typing a number.
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
            Exit Sub

        Else
            ' Decimal-Trennzeichen verarbeiten
            If ((e.KeyChar) = ".") AndAlso (System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = ",") Then
                ' Where the current culture uses a comma as its decimal separator, a typed period
                ' is swallowed and a comma is sent in its place, so both keys produce a valid
                ' decimal.
                e.Handled = True
                Funktionen.SendKeys(",")
            End If

        End If

        '################################################################################
        ' Wenn kein Textfeld im Details item fokussiert ist, dann springe zu einem neuen Feld (Feldnamen)
        If DetailView1.Focused = False AndAlso ( _
            cmdHinzu.Focused = True OrElse _
            cmdLinksNeu.Focused = True OrElse _
            cmdRechtsNeu.Focused = True OrElse _
            cmdLöschen.Focused = True) Then

            ' Letter shortcuts work only while one of the four buttons has focus and the
            ' DetailView does not, so the same letters can still be typed into text fields.
            Select Case Char.ToLower(e.KeyChar)
                Case Char.ToLower("C")
                    ' "c" selects the type combobox only when it is visible; otherwise the key
                    ' does nothing.
                    If cmbNeupunktArt.Visible = True Then DetailView1.SelectedItem = cmbNeupunktArt

                Case Char.ToLower("Y")
                    DetailView1.SelectedItem = txtSY
                    ' Fields that already hold text are fully selected, so the next keystroke
                    ' overwrites the old value rather than appending to it.
                    If txtSY.Text IsNot Nothing AndAlso txtSY.Text.Length > 0 Then
                        txtSY.SelectionStart = 0
                        txtSY.SelectionLength = txtSY.Text.Length
                    End If

                Case Char.ToLower("M")
                    DetailView1.SelectedItem = txtABM
                    If txtABM.Text IsNot Nothing AndAlso txtABM.Text.Length > 0 Then
                        txtABM.SelectionStart = 0
                        txtABM.SelectionLength = txtABM.Text.Length
                    End If

                Case Char.ToLower("T")
                    DetailView1.SelectedItem = txtGST
                    If txtGST.Text IsNot Nothing AndAlso txtGST.Text.Length > 0 Then
                        txtGST.SelectionStart = 0
                        txtGST.SelectionLength = txtGST.Text.Length
                    End If

                Case Char.ToLower("K")
                    DetailView1.SelectedItem = txtKST
                    If txtKST.Text IsNot Nothing AndAlso txtKST.Text.Length > 0 Then
                        txtKST.SelectionStart = 0
                        txtKST.SelectionLength = txtKST.Text.Length
                    End If


                Case Char.ToLower("D")
                    DetailView1.SelectedItem = txtDES
                    If txtDES.Text IsNot Nothing AndAlso txtDES.Text.Length > 0 Then
                        txtDES.SelectionStart = 0
                        txtDES.SelectionLength = txtDES.Text.Length
                    End If


                Case Char.ToLower("A")
                    DetailView1.SelectedItem = cmbOA

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Handles Enter in the new-point field. An empty or "0" entry starts a radius search around
    ''' the current new point's coordinates; any other entry is passed to PNR_Vervollständigen with
    ''' auto-advance turned on.
    ''' </summary>
    Private Sub Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()

        ' Anpassen des alten Wertes, der in den Berechnungsliten verwendet wird, muss hier die Liste repariert werden
        Aktualisiere_Detailview_Werte(True)

        Dim Eingabe As String = txtPNR_N.Text.Trim

        If Eingabe = "" OrElse Eingabe = "0" Then

            ' The displayed new point is written back to the list first, so the search below reads
            ' current Y/X values from _Neupunkte.
            Angezeigten_Neupunkt_in_Liste_aktualisieren(False, False)

            Dim lngPNR As String = PNR_im_Umkreis_suchen_mit_Auswahldialog(_Neupunkte.Item(Position_aktuell).Y, _Neupunkte.Item(Position_aktuell).X, 0.0)

            If lngPNR <> "" Then

                ' Neu eingefügte PNR
                If lngPNR.StartsWith("N") OrElse lngPNR.StartsWith("A") Then

                    ' A result prefixed with "N" or "A" has the prefix stripped, and Tag records
                    ' whether the prefix was "A". For example, "A 1234" becomes the value "1234"
                    ' with Tag True.
                    txtPNR_N.Tag = lngPNR.StartsWith("A")

                    lngPNR = lngPNR.Substring(1).Trim
                End If

                txtPNR_N.Value = lngPNR

                ' Tag is read back as a Boolean. This relies on it having been set to one, here or
                ' by an earlier selection.
                PNR_Eigenschaftsfelder_vorbelegen(txtPNR_N.Value, CType(txtPNR_N.Tag, Boolean), txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                cmdHinzu.Focus()

            Else
                ' If the dialog returns nothing, focus goes back to the new-point field so the
                ' user can type a number.
                Me.txtPNR_N.SetFocus()
            End If
        Else

            PNR_Vervollständigen(False, False, True)

        End If

    End Sub

    ''' <summary>
    ''' Sucht innerhalb des Detailviews zwischen allen Punktnummerneingabefeldern
    ''' </summary>
    ''' <remarks>Wird vom KeyPress und dem Tastendruckereignis aufgerufen!</remarks>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        ' Hat das Vervollständigungsfenster geöffnet
        _PNR_wird_vervollständigt = True

        ' The whole body runs only while the DetailView has focus. Any exception is reported
        ' through Fehlerdialog, and _PNR_wird_vervollständigt is still reset after the Try block.
        Try
            If DetailView1.Focused = True Then
                '------------------------------------------------------
                '1. Schritt: Welches Control ist im Fokus?
                '0. Vorbereitungsschritt: Anpassen des alten Wertes, der in den Berechnungsliten verwendet wird, muss hier die Liste repariert werden
                Aktualisiere_Detailview_Werte(True)

                Dim Focused_control = DetailView1.SelectedItem

                '------------------------------------------------------
                'Punktnummerfelder suchen, nötigenfalls vervollständigen
                If Focused_control Is txtPNR_1 OrElse _
                    Focused_control Is txtPNR_2 OrElse _
                    Focused_control Is txtPNR_N Then

                    '*************************************************
                    ' Zuerst einmal prüfen, ob eine PNR hinzugefügt oder abgezogen werden soll
                    If Focused_control Is txtPNR_N Then

                        If Position_aktuell > 0 Then

                            ' The previous new point's PNR is the base for the increment and
                            ' object-type automation; if that call reports it handled the entry,
                            ' the lookup is skipped and only the attribute prefill runs.
                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _Neupunkte.Item(Position_aktuell - 1).PNR) Then GoTo Langtext_anpassen
                        Else

                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) Then GoTo Langtext_anpassen

                        End If
                    End If
                    '*************************************************

                    '------------------------------
                    If Focused_control Is txtPNR_N Then
                        ' Empty Case bodies fall through to the lookup. Ignorieren always skips
                        ' it, and Neubestimmung skips it unless the caller asked for matches to be
                        ' listed without a matching LST entry.
                        Select Case Punktcode_in_Combobox
                            Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                            Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                GoTo Langtext_anpassen
                            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                                If übereinstimmende_PNR_auch_ohne_passenden_LST_listen = False Then GoTo Langtext_anpassen

                        End Select
                    End If
                    '-----------------------------

                    _Verarbeite_Tastendruck = True

                    ' The lookup runs only for a real number; an empty or "0" field is left
                    ' unchanged and is not advanced from below.
                    If Focused_control.Text <> "" AndAlso Focused_control.Text <> "0" Then

                        If Neueingabe_erzwingen = False Then
                            '-----------------------------------------------------------------------------------------------------------------
                            ' Suchen zwischen allen Punktnummern nach Punktnummern zu der ähnlichen eingegeben Nummer,
                            If Focused_control Is txtPNR_N Then

                                ' For the new-point field, the fifth argument is False and the
                                ' caller's listing flag is passed on; the required fields below
                                ' pass True, False and their Tag instead.
                                Focused_control.Value = Ermittle_Ähnliche_PNR(
                                Focused_control.Value, Nothing,
                                True,
                                Liste_erzwingen,
                                False,
                                "",
                                übereinstimmende_PNR_auch_ohne_passenden_LST_listen,
                                False)

                            Else

                                Focused_control.Value = Ermittle_Ähnliche_PNR(Focused_control.Value, Nothing,
                                True,
                                Liste_erzwingen,
                                True,
                                "",
                                False,
                                Focused_control.Tag)

                            End If
                        End If

                        ' An empty result from the lookup is normalised to "0", which the checks
                        ' here and in Nächstes_Control treat as "no point number".
                        If Focused_control.Text = "" Then Focused_control.Value = "0"

                    End If

                    _Verarbeite_Tastendruck = False

                    ' Fenster zum Verarbeiten des Tastendruckes wieder schließen
                    _PNR_wird_vervollständigt = False

                    Dim e = New Resco.Controls.DetailView.ItemEventArgs

                    ' The item's Changed and LostFocus handlers are raised by hand, so they see
                    ' the completed value just as if the user had typed it and left the field.
                    Focused_control.OnChanged(Focused_control, e)
                    Focused_control.OnLostFocus(Focused_control, e)

' The label is reached both normally and through the GoTo jumps above, so the prefill and
' auto-advance also run when the lookup was skipped.
Langtext_anpassen:
                    ' Bei Änderung der Punktnummer den Langtext der Gesamtpunktliste anpassen
                    ' Überprüfe, ob der Text seit dem Aufrufen der LST-Liste geändert wurde
                    If Focused_control Is txtPNR_N AndAlso (
                        _PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse _PNR_N_zuletzt_in_Vervollständigung = Focused_control.Value = False) Then

                        ' PNR merken
                        _PNR_N_zuletzt_in_Vervollständigung = Focused_control.Value

                        ' The value is remembered so that confirming the same number again does
                        ' not overwrite attribute fields the user has already edited; the prefill
                        ' runs only when the number differs from the last one remembered, or when
                        ' none has been remembered.
                        PNR_Eigenschaftsfelder_vorbelegen(Focused_control.Value, Focused_control.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    End If

                    '------------------------------------------------
                    If automatisch_Weiterspringen = True AndAlso Focused_control.Text <> "" AndAlso Focused_control.Text <> "0" Then

                        '-----------------------------
                        ' Zurückkehren aus PNR1 und PNR2 direkt wieder zu PNR-feldern (ebenso wie bei N-feld)

                        _Verarbeite_Tastendruck = True

                        ' Auto-advance runs in a fixed order: txtPNR_1 goes to txtPNR_2, txtPNR_2
                        ' goes to the page-switch button, and txtPNR_N goes to cmdHinzu. An empty
                        ' or "0" field keeps the selection on itself instead.
                        If Focused_control Is txtPNR_1 Then
                            DetailView1.SelectedItem = txtPNR_2
                        ElseIf Focused_control Is txtPNR_2 Then
                            DetailView1.SelectedItem = cmdSeiteWechseln
                        ElseIf Focused_control Is txtPNR_N Then
                            cmdHinzu.Focus()
                        End If

                        _Verarbeite_Tastendruck = False
                        '-----------------------------

                    Else
                        ' Beim Vervollständigen der Punktnummer in obligatorischen Feldern

                        DetailView1.SelectedItem = Focused_control

                    End If

                End If

            End If

        Catch ex As Exception
            ' The error is reported with the standard error dialog rather than rethrown, so a
            ' failed completion never escapes the key handler.
            Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try

        ' Fenster zum Verarbeiten des Tastendruckes wieder schließen
        _PNR_wird_vervollständigt = False

    End Sub

    ''' <summary>
    ''' Commits pending editor text to the DetailView items, then reselects whatever item was
    ''' selected before, because the update may leave a different item selected.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        If Events_ignorieren = True Then _Verarbeite_Tastendruck = True

        Dim oldSelectedItem As Object = DetailView1.SelectedItem

        DetailView1.UpdateControl()

        DetailView1.SelectedItem = oldSelectedItem

        If Events_ignorieren = True Then _Verarbeite_Tastendruck = False
    End Sub


    ''' <summary>
    ''' Moves forward while enforcing the required point fields: a field that is empty or "0" blocks
    ''' the move. txtPNR_1 is also checked when it was the last selected control. After the move,
    ''' the method steps back to any remembered point field that is still empty.
    ''' </summary>
    Private Sub Nächstes_Control()

        Aktualisiere_Detailview_Werte(True)

        ' Bei obligatorischen Feldern fortsetzen

        If DetailView1.SelectedItem Is txtPNR_1 OrElse _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" Then
                Exit Sub
            ElseIf txtPNR_1.Text.Trim = "" Then
                ' Nicht mehr weiter-verschieben, wenn eine Punktnummer fehlt
                Exit Sub
            End If
        End If
        If DetailView1.SelectedItem Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" Then
                Exit Sub
            ElseIf txtPNR_2.Text.Trim = "" Then
                ' Nicht mehr weiter-verschieben, wenn eine Punktnummer fehlt
                Exit Sub
            End If
        End If
        If DetailView1.SelectedItem Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" Then
                Exit Sub
            ElseIf txtPNR_N.Text.Trim = "" Then
                ' Nicht mehr weiter-verschieben, wenn eine Punktnummer fehlt
                Exit Sub
            End If
        End If


        ' The object-type combobox is the last field, so moving on from it goes to cmdHinzu rather
        ' than wrapping around inside the DetailView.
        If DetailView1.SelectedItem Is cmbOA Then
            cmdHinzu.Focus()
            Exit Sub
        End If



        ' Vorheriges_Control calls the same helper with True as its second argument to move
        ' backwards instead.
        Dim retval As Boolean = Detailview_Focus_NächstesControl(DetailView1, False, True, False)

        ' _Zuletzt_Selektiertes_Control is set elsewhere; if it names a point field that is still
        ' empty or "0", the selection returns there and the memory is kept.
        If _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" OrElse txtPNR_1.Text.Trim = "" Then

                ' Zurück-gehen, weil ein Wert in der Punktnummer fehlt
                DetailView1.SelectedItem = txtPNR_1

                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" OrElse txtPNR_2.Text.Trim = "" Then

                ' Zurück-gehen, weil ein Wert in der Punktnummer fehlt
                DetailView1.SelectedItem = txtPNR_2

                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then

                ' Zurück-gehen, weil ein Wert in der Punktnummer fehlt
                DetailView1.SelectedItem = txtPNR_N

                Exit Sub
            End If
        End If

        ' The memory is cleared only after a successful move, so a stale field cannot pull the
        ' selection back on a later call.
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub

    Private Sub Vorheriges_Control()

        ' Moving back has no required-field check, and it always clears the remembered control.
        Dim retval As Boolean = Detailview_Focus_NächstesControl(DetailView1, True, True, False)

        _Zuletzt_Selektiertes_Control = Nothing

    End Sub

    ''' <summary>
    ''' Lets the user pick a new point graphically in a modal point-matrix dialog built from Punkte.
    ''' The dialog form is disposed and rebuilt on each call, and only a single chosen point is
    ''' copied into the new-point field.
    ''' </summary>
    Private Sub Neupunkt_aus_Grafik_wählen()
        ' Vorhandene Form löschen
        Form_Dispose_x86(myfrmPunktmatrix)

        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        ' The flag stays raised for the whole modal dialog, so focus events on this form while the
        ' dialog is open run with it set.
        _Verarbeite_Tastendruck = True
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        Berechnungszoom_initialisieren()

        myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False

        Dim Punktwahl_Gewählte_Punkte As System.Collections.Generic.List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        ' With no point or several points chosen, the field keeps its old value. With exactly one,
        ' Tag records whether it is an existing point, using the same Boolean that
        ' PNR_Eigenschaftsfelder_vorbelegen reads.
        If Punktwahl_Gewählte_Punkte.Count = 1 Then
            txtPNR_N.Value = Punktwahl_Gewählte_Punkte(0).Punkt.Punktnummer
            txtPNR_N.Tag = Punktwahl_Gewählte_Punkte(0).ist_Altpunkt
        End If

        ' The new-point field is selected in every case, so Enter then continues through the usual
        ' completion path.
        DetailView1.SelectedItem = txtPNR_N
    End Sub

#Region "Auswahlhilfen"



    ''' <summary>
    ''' Opens the selection helper for the currently selected attribute field, passing that field,
    ''' its current value and a caption. While the helper is shown, KeyPress discards every key.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()

        ' The flag is dropped while the selected item is captured, then raised before Init, so key
        ' presses during set-up are already blocked.
        _Auswahlhilfe_angezeigt = False

        _Auswahlhilfe_Item = DetailView1.SelectedItem

        _Auswahlhilfe_angezeigt = True

        If _Auswahlhilfe_Item Is txtABM Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, txtABM.Value, "Abmarkungsart")
            '-----------------------------------------------------------------------------------------------
        ElseIf _Auswahlhilfe_Item Is cmbOA Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
            '-----------------------------------------------------------------------------------------------
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, txtSY.Value, "Symbolcode")
            '-----------------------------------------------------------------------------------------------
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, txtGST.Value, "Genauigkeit")
            '-----------------------------------------------------------------------------------------------
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, txtKST.Value, "Koord.-Status")
            '-----------------------------------------------------------------------------------------------
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            '-----------------------------------------------------------------------------------------------
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, txtDES.Value, "Herkunft")
            '-----------------------------------------------------------------------------------------------
        Else
            ' For any other selected item the flag is reset, so no helper is shown and key input
            ' is not blocked.
            _Auswahlhilfe_angezeigt = False
        End If

        ' Show and BringToFront are called only after a successful Init, so the helper appears
        ' above the form.
        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If

    End Sub
#End Region


End Class
