' Handles the input side of the circular-arc calculation: the user picks three starting points, by
' typing point numbers or through the frmPunktmatrix selection dialog, then moves from page 0
' (starting points) to page 1 (new points) of DetailView1. The point fields txtPNR_1, txtPNR_2 and
' txtPNR_3 must be filled in order. Dialog results are written into them and their LostFocus
' handlers are fired, so chosen points are processed like typed ones. The keyboard handlers route
' Tab, arrows, Enter, Escape and function keys to completion, navigation and page switching.
' _Verarbeite_Tastendruck is held True while dialogs run or the selection is moved by code.
' Closing deletes the IDs collected in _Gespeicherte_Berechnungen_IDs unless Speichern_aktiv is
' set.
Imports System.ComponentModel
Imports NorbeTia.Formeln.Formeln
Imports NorbeTia.Tachymeter.TachyFunktionen
Imports NorbeTia.Platforminfo.Platforminfo

Partial Public Class frmBogenberechnung
    Inherits MideVo_Controls.Form

    ' ##### CONTROLS #####

#Region "CONTROLS"

#End Region

    ' ##### VARIABLEN #####

#Region "VARIABLEN"

    ' ##### private Variablen #####

#Region "private Variablen"

#End Region

    ' ##### PROPERTIES #####

#Region "PROPERTIES"

    ''' <summary>
    ''' Speichert, ob gerade das Speichern der Berechnung aktiv ist.
    ''' </summary>
    ''' <remarks>Beim Schließen werden bereits gespeicherte Berechnungen wieder gelöscht, wenn diese Property auf False ist.</remarks>

#End Region

#End Region

    ' ##### EVENTS #####

#Region "EVENTS"

    ''' <summary>
    ''' Cancel and OK are shown only away from page 0. Entering page 1 is validated, and any failure
    ''' sends the user back to page 0 with the offending field selected. All three _Punkt entries
    ''' must exist, their point numbers must be distinct, and an existing _Berechnung must not
    ''' report the radius tolerance as exceeded.
    ''' </summary>
    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        cmdAbbrechen.Visible = (Not DetailView1.Pages(0).IsCurrent)
        cmdOK.Visible = (Not DetailView1.Pages(0).IsCurrent)

        If DetailView1.Pages(1).IsCurrent Then
            ' The Nothing checks come first so the Punktnummer comparisons in the next branch
            ' never touch a missing point.
            If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing OrElse _Punkt(2) Is Nothing Then
                DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie erst die Ausgangspunkte fest.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                ' Selects the first missing field; with only point 1 set, for example, txtPNR_2 is
                ' selected.
                If _Punkt(0) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_1
                ElseIf _Punkt(1) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_2
                Else
                    DetailView1.SelectedItem = txtPNR_3
                End If
            ElseIf _Punkt(0).Punktnummer = _Punkt(1).Punktnummer OrElse _Punkt(0).Punktnummer = _Punkt(2).Punktnummer OrElse _Punkt(1).Punktnummer = _Punkt(2).Punktnummer Then
                DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Punktnummer mehrfach angegeben - bitte überprüfen!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                DetailView1.SelectedItem = txtPNR_1
            ElseIf Not (_Berechnung Is Nothing) AndAlso _Berechnung.Status = ZwischenPunktberechnung.StatusCodes.RadiusTolleranzÜberschritten Then
                DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Radientoleranz überschritten - bitte die Ausgangspunkte überprüfen!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                DetailView1.SelectedItem = txtPNR_1
            Else
                ' Leaving page 0 successfully clears the remembered control and starts input at
                ' the new-point type combobox.
                _Zuletzt_Selektiertes_Control = Nothing
                DetailView1.SelectedItem = cmbNeupunktArt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the point matrix for up to three points (second ReInit argument 3), labelled BA, M and
    ''' BE. Chosen points fill the fields in order, and the calculation starts once all three are
    ''' set.
    ''' </summary>
    Private Sub cmdPNR_1_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_1.Clicked
        Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt)

        _Verarbeite_Tastendruck = True

        ' A new dialog instance is created only when the field is Nothing after Form_Dispose_x86;
        ' otherwise the existing instance is reinitialised.
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        ' frmPunktmatrix ist bereits erzeugt -> ReInit_Funktion aufrufen
        myfrmPunktmatrix.ReInit(Punkte, 3, True, False, True, New String() {"BA", "M", "BE"}, 0, Berechnung.Typdefinitionen.Dateibeginn)

        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        gewählte_Punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        ' With no point chosen, the selection returns to the first field.
        If gewählte_Punkte.Count = 0 Then
            DetailView1.SelectedItem = txtPNR_1
        Else
            ' The three thresholds cascade. Two chosen points, for example, fill fields 1 and 2
            ' and leave the selection on txtPNR_3 without calculating.
            If gewählte_Punkte.Count >= 1 Then
                txtPNR_1.Value = gewählte_Punkte(0).Punkt.Punktnummer
                ' Tag carries the ist_Altpunkt flag, which PNR_Vervollständigen later hands to
                ' Ermittle_Ähnliche_PNR.
                txtPNR_1.Tag = gewählte_Punkte(0).ist_Altpunkt
                ' Firing LostFocus directly makes the field run the same processing as after
                ' manual input.
                txtPNR_1.OnLostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_2
            End If
            If gewählte_Punkte.Count >= 2 Then
                txtPNR_2.Value = gewählte_Punkte(1).Punkt.Punktnummer
                txtPNR_2.Tag = gewählte_Punkte(1).ist_Altpunkt
                txtPNR_2.OnLostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_3
            End If
            If gewählte_Punkte.Count >= 3 Then
                txtPNR_3.Value = gewählte_Punkte(2).Punkt.Punktnummer
                txtPNR_3.Tag = gewählte_Punkte(2).ist_Altpunkt
                txtPNR_3.OnLostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                DetailView1.Focus()
                DetailView1.SelectedItem = cmdSeiteWechseln
                ' The calculation runs only when the dialog delivered all three points.
                Berechnen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for the second and third point buttons. The sender decides the target field
    ''' and its list index (1 or 2). Fields before the target must already be filled.
    ''' </summary>
    Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_2.Clicked, cmdPNR_3.Clicked
        Dim gewähltes_control As Resco.Controls.DetailView.Item

        Dim txt1_vorhanden As Boolean
        Dim txt2_vorhanden As Boolean
        Dim txt3_vorhanden As Boolean
        Dim txt1_wert As String
        Dim txt2_wert As String
        Dim txt3_wert As String
        Dim fehler_punktreihenfolge As Boolean
        Dim index_in_liste As Integer
        Dim gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt)

        _Verarbeite_Tastendruck = True

        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        txt1_wert = txtPNR_1.Value
        txt2_wert = txtPNR_2.Value
        txt3_wert = txtPNR_3.Value

        ' A field counts as filled only if its value is not Nothing, not empty and not "0";
        ' PNR_Vervollständigen writes "0" for a cleared field.
        If txt1_wert Is Nothing OrElse txt1_wert = "0" OrElse txt1_wert = String.Empty Then
            txt1_vorhanden = False
        Else
            txt1_vorhanden = True
        End If
        If txt2_wert Is Nothing OrElse txt2_wert = "0" OrElse txt2_wert = String.Empty Then
            txt2_vorhanden = False
        Else
            txt2_vorhanden = True
        End If
        If txt3_wert Is Nothing OrElse txt3_wert = "0" OrElse txt3_wert = String.Empty Then
            txt3_vorhanden = False
        Else
            txt3_vorhanden = True
        End If

        fehler_punktreihenfolge = False
        index_in_liste = 0

        ' Example: clicking the button for point 3 with field 1 = "12" and field 2 empty sets the
        ' order error.
        If sender Is cmdPNR_2 Then
            index_in_liste = 1
            If Not txt1_vorhanden Then fehler_punktreihenfolge = True
        ElseIf sender Is cmdPNR_3 Then
            index_in_liste = 2
            If Not (txt1_vorhanden AndAlso txt2_vorhanden) Then
                fehler_punktreihenfolge = True
            End If
        End If

        If fehler_punktreihenfolge Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie die Punkte entsprechend der Reihenfolge fest.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            ' The flag set at the start is reset before the early exit so it does not stay True.
            _Verarbeite_Tastendruck = False
            Exit Sub
        End If

        ' frmPunktmatrix ist bereits erzeugt -> ReInit_Funktion aufrufen
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, _
                                Nothing, New String() {"BA", "M", "BE"}, index_in_liste, Berechnung.Typdefinitionen.Dateibeginn)

        ' Existing numbers are added in field order, matching the index_in_liste position read
        ' back after the dialog closes.
        If txt1_vorhanden Then
            myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(txt1_wert)
        End If
        If txt2_vorhanden Then
            myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(txt2_wert)
        End If
        If txt3_vorhanden Then
            myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(txt3_wert)
        End If

        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        gewählte_Punkte = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        ' gewähltes Control herausfinden
        If sender Is cmdPNR_2 Then
            gewähltes_control = txtPNR_2
        Else
            gewähltes_control = txtPNR_3
        End If

        ' The result is used only if the list reaches the target index; point 3 (index 2) needs at
        ' least three entries. Otherwise focus returns to the clicked field unchanged.
        If gewählte_Punkte.Count > index_in_liste Then
            gewähltes_control.Value = gewählte_Punkte(index_in_liste).Punkt.Punktnummer
            gewähltes_control.Tag = gewählte_Punkte(index_in_liste).ist_Altpunkt
            gewähltes_control.OnLostFocus(gewähltes_control, New Resco.Controls.DetailView.ItemEventArgs)
            DetailView1.Focus()
            ' Field 2 advances to field 3, and field 3 advances to the page-switch button.
            If gewähltes_control Is txtPNR_2 Then
                DetailView1.SelectedItem = txtPNR_3
            Else
                DetailView1.SelectedItem = cmdSeiteWechseln
            End If
        Else
            DetailView1.Focus()
            DetailView1.SelectedItem = gewähltes_control
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close and discards unsaved work. Calculations stored during the session are
    ''' deleted from the database unless Speichern_aktiv is True. Edit mode is then reset for the
    ''' next opening.
    ''' </summary>
    Private Sub frmBogenberechnung_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        'Bereits gespeicherte Berechnungen wieder löschen, wenn Speichern_aktiv auf False ist
        Dim zaehler As Integer

        If Not Speichern_aktiv Then
            If _Gespeicherte_Berechnungen_IDs.Count > 0 Then
                For zaehler = 0 To _Gespeicherte_Berechnungen_IDs.Count - 1
                    Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnung(_Gespeicherte_Berechnungen_IDs(zaehler))
                Next
            End If
        End If

        ' The ID list is cleared in both cases, so already deleted or kept calculations are not
        ' touched by a later close.
        _Gespeicherte_Berechnungen_IDs.Clear()

        _Bearbeiten_Modus = False
        _Berechnung_zum_Bearbeiten = Nothing
        DetailView1.BackgroundImage = Nothing
    End Sub

    ''' <summary>
    ''' Key dispatch order: nothing happens while the Auswahlhilfe is shown, and a pending
    ''' Key_handled mark swallows exactly one event. Then come TAB remapping, function keys,
    ''' navigation, F4 selection, End and F1 help.
    ''' </summary>
    Private Sub frmBogenberechnung_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If _Auswahlhilfe_angezeigt Then Exit Sub

        ' The mark is reset here, so only the one event following it is skipped.
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If
        ' A device key mapped to TAB by Bereinige_Keycode is re-sent as a real Tab, with Shift
        ' kept, so all tabbing takes the Keys.Tab paths below.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            e.Handled = True
            Funktionen.SendKeys((If(e.Shift, "+", "") & "{TAB}"))
            Exit Sub
        End If

        Select Case Tastaturbelegung.Bereinige_Keycode(e.KeyCode)
            Case Tastaturbelegung.Taste_F6
                e.Handled = True
                Zeige_TelemetrieTachymeter_Menü(Me, False, False)
                Exit Sub

            Case Tastaturbelegung.Taste_F8
                e.Handled = True
                Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
                Exit Sub

            Case Tastaturbelegung.Taste_F9
                e.Handled = True
                Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
                Exit Sub

            Case Tastaturbelegung.Taste_F10
                e.Handled = True
                ' F10 acts as the page's forward action: the page-switch button on page 0 and OK
                ' on page 1, each only when enabled.
                Select Case DetailView1.CurrentPageIndex
                    Case 0
                        If cmdSeiteWechseln.Enabled Then
                            cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                        End If
                    Case 1
                        If cmdOK.Enabled Then
                            cmdOK_Click(cmdOK, New System.EventArgs)
                        End If
                End Select
                Exit Sub
        End Select

        ' A Tab without modifiers on a point field runs completion with the similar-number list
        ' forced.
        If e.KeyData = Keys.Tab AndAlso DetailView1.Focused Then
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                PNR_Vervollständigen(True, False, True)
            End If
        End If

        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            If DetailView1.Focused Then
                ' While a combobox is dropped down, Down is left to the combobox to move its
                ' selection.
                If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    'hier eine akt. Combobox ausklingen lassen
                    Exit Sub
                Else
                    e.Handled = True

                    ' On point fields, moving forward goes through completion, which itself
                    ' advances only when a valid number remains.
                    If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                        PNR_Vervollständigen(False, False, True)
                    Else
                        Nächstes_Control()
                    End If
                    Exit Sub
                End If
            ElseIf cmdOK.Focused Then
                e.Handled = True
                cmdAbbrechen.Focus()
                Exit Sub
            ElseIf cmdAbbrechen.Focused Then
                e.Handled = True
                cmbNeupunktArt.SetFocus()
                Exit Sub
            End If
        ElseIf e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    'hier eine akt. Combobox ausklingen lassen
                    Exit Sub
                Else
                    e.Handled = True

                    If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                        ' Moving back from a point field completes the number without advancing,
                        ' then steps to the previous control.
                        PNR_Vervollständigen(False, False, False)
                        Vorheriges_Control()
                    Else
                        Vorheriges_Control()
                    End If
                    Exit Sub
                End If
            ElseIf cmdOK.Focused Then
                e.Handled = True
                txtKST.SetFocus()
                Exit Sub
            ElseIf cmdAbbrechen.Focused Then
                e.Handled = True
                cmdOK.Focus()
                Exit Sub
            End If
        ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso DetailView1.Focused Then

            ' F4 opens the point selection for the selected point field, or the graphic selection
            ' for txtPNR_N. On any other item it shows the Auswahlhilfe.
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                If DetailView1.SelectedItem Is txtPNR_1 Then
                    cmdPNR_1.OnClicked(cmdPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.SelectedItem Is txtPNR_2 Then
                    cmdPNR_2.OnClicked(cmdPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                ElseIf DetailView1.SelectedItem Is txtPNR_3 Then
                    cmdPNR_3.OnClicked(cmdPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                Else
                    Neupunkt_aus_Grafik_wählen()
                End If
            Else
                Auswahlhilfe_anzeigen()
            End If
        End If

        ' End jumps to the page's final button but is left alone while an input field is selected.
        If e.KeyCode = Keys.End Then
            If DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub

            Select Case DetailView1.CurrentPageIndex
                Case 0
                    cmdSeiteWechseln.SetFocus()
                Case 1
                    cmdOK.Focus()
            End Select
            e.Handled = True
        End If

        ' F1 opens the help text matching the current page.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            e.Handled = True

            If DetailView1.CurrentPageIndex = 0 Then
                RTF_anzeigen("Kreisbogenberechnung_Altpunkte.rtf", Me, Nothing)
            ElseIf DetailView1.CurrentPageIndex = 1 Then
                RTF_anzeigen("Kreisbogenberechnung_Neupunkte.rtf", Me, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles typed characters after KeyDown: Escape, Enter, "n", "z", characters for point fields
    ''' and decimal-point conversion. The same early exits apply as in KeyDown.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If _Auswahlhilfe_angezeigt Then Exit Sub

        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        ' When this flag is set, one key press is swallowed and the flag cleared.
        If _Wechsle_zu_Neupunkt_Button_geklickt Then
            _Wechsle_zu_Neupunkt_Button_geklickt = False
            Exit Sub
        End If

        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _Verarbeite_Tastendruck = True

            ' Without edit mode and without an on-screen keyboard, Escape on the first field
            ' cancels the dialog, while on any other item it returns to txtPNR_1 first. In edit
            ' mode, or with an on-screen keyboard, Escape cancels at once.
            If Not _Bearbeiten_Modus AndAlso INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                'esc sollte den Dialog nicht schließen
                If DetailView1.Focused Then
                    If DetailView1.SelectedItem Is txtPNR_1 OrElse INI_Werte.Bildschirmtastatur_anzeigen <> INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso DetailView1.SelectedItem Is Nothing Then
                        cmdAbbrechen_Click(cmdAbbrechen, New System.EventArgs)
                    Else
                        txtPNR_1.SetFocus()
                    End If
                Else
                    txtPNR_1.SetFocus()
                End If
            Else
                cmdAbbrechen_Click(cmdAbbrechen, New System.EventArgs)
            End If
            _Verarbeite_Tastendruck = False
        End If

        ' Enter follows the same completion-or-next logic as Down, except on the page-switch
        ' button, which it clicks.
        If e.KeyChar = Chr(13) AndAlso DetailView1.Focused Then
            ' With a combobox selected and closed, Enter is not handled here.
            If Detailview_Combobox_selektiert(DetailView1) AndAlso Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                'hier eine akt. Combobox ausklingen lassen
                Exit Sub
            Else
                If DetailView1.SelectedItem IsNot cmdSeiteWechseln Then
                    e.Handled = True
                    If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                        PNR_Vervollständigen(False, False, True)
                    Else
                        Nächstes_Control()
                    End If
                Else
                    cmdSeiteWechseln.OnClicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                    _Wechsle_zu_Neupunkt_Button_geklickt = False
                End If
            End If
        End If

        ' "n" or "N" on a point field skips the similar-number lookup, so the typed number is kept
        ' as a new entry.
        If LCase(e.KeyChar) = "n" Then
            If DetailView1.SelectedItem Is txtPNR_1 OrElse DetailView1.SelectedItem Is txtPNR_2 OrElse DetailView1.SelectedItem Is txtPNR_3 OrElse DetailView1.SelectedItem Is txtPNR_N Then
                e.Handled = True
                PNR_Vervollständigen(False, True, True)
            End If
        End If

        ' On page 0, "z" or "Z" switches pages from any item.
        If DetailView1.Pages(0).IsCurrent AndAlso LCase(e.KeyChar) = LCase("Z") Then
            cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
            e.Handled = True

        ElseIf DetailView1.SelectedItem Is txtPNR_1 OrElse _
               DetailView1.SelectedItem Is txtPNR_2 OrElse _
               DetailView1.SelectedItem Is txtPNR_3 Then
            ' Other characters on point fields go to the shared PNR input routine, which receives
            ' e.Handled along with the key.
            PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)

        ElseIf (e.KeyChar = "."c) AndAlso _
               (Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = ",") Then
            ' Off point fields, "." is replaced by "," under a comma-decimal culture, so typing
            ' 12.5 yields 12,5.
            e.Handled = True
            Funktionen.SendKeys(",")
        End If
    End Sub

#End Region

    ' ##### SUBS #####

#Region "SUBS (nicht Controls-bezogen)"

    ''' <summary>
    ''' Completes the selected point field. Unless a new entry is forced, Ermittle_Ähnliche_PNR
    ''' replaces the typed value with a matching existing number and may show a list of candidates.
    ''' An empty result becomes "0". Changed and LostFocus are then fired, and the selection
    ''' advances only if a real number remains. The method does nothing unless DetailView1 is
    ''' focused and a point field is selected.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True)
        'sucht bei eingegebener PNR ähnliche, aber vorhandene PNR
        '--> Sprung in die Liste, falls mehrere ähnliche PNR vorhanden sind bzw. ein eindeutig identischer, aber durch Zufall ein Neupunkt ist

        Dim bak_selected_Item As Resco.Controls.DetailView.Item
        Dim EventArgs As Resco.Controls.DetailView.ItemEventArgs

        ' Marks completion as running. It is cleared again after the Try block, so an exception
        ' cannot leave it set.
        _PNR_wird_vervollständigt = True

        Try
            If DetailView1.Focused Then
                ' Commits pending edits first, so Text and Value hold what the user typed.
                Aktualisiere_Detailview_Werte()
                bak_selected_Item = DetailView1.SelectedItem
                If bak_selected_Item Is txtPNR_1 OrElse bak_selected_Item Is txtPNR_2 OrElse bak_selected_Item Is txtPNR_3 Then
                    _Verarbeite_Tastendruck = True
                    If bak_selected_Item.Text <> "" AndAlso bak_selected_Item.Text <> "0" Then
                        If Neueingabe_erzwingen = False Then
                            ' The field's Tag (Altpunkt flag) is passed along to steer the lookup.
                            bak_selected_Item.Value = Ermittle_Ähnliche_PNR(bak_selected_Item.Value, Nothing, True, Liste_erzwingen, True, "", False, bak_selected_Item.Tag)
                        End If
                        ' An empty lookup result is stored as "0", the value the rest of the form
                        ' treats as "not set".
                        If bak_selected_Item.Text = "" Then
                            bak_selected_Item.Value = "0"
                        End If
                    End If
                    ' Both flags are cleared before the events fire, so the Changed and LostFocus
                    ' handlers process the new value normally.
                    _Verarbeite_Tastendruck = False
                    _PNR_wird_vervollständigt = False
                    EventArgs = New Resco.Controls.DetailView.ItemEventArgs
                    bak_selected_Item.OnChanged(bak_selected_Item, EventArgs)
                    bak_selected_Item.OnLostFocus(bak_selected_Item, EventArgs)

                    ' Example: field 2 holding "205" moves to field 3, while field 2 holding "0"
                    ' keeps the selection on field 2.
                    If automatisch_Weiterspringen Then
                        If bak_selected_Item.Text <> "" AndAlso bak_selected_Item.Text <> "0" Then
                            _Verarbeite_Tastendruck = True
                            If bak_selected_Item Is txtPNR_1 Then
                                DetailView1.SelectedItem = txtPNR_2
                            ElseIf bak_selected_Item Is txtPNR_2 Then
                                DetailView1.SelectedItem = txtPNR_3
                            ElseIf bak_selected_Item Is txtPNR_3 Then
                                DetailView1.SelectedItem = cmdSeiteWechseln
                            End If
                            _Verarbeite_Tastendruck = False
                        Else
                            DetailView1.SelectedItem = bak_selected_Item
                        End If
                    Else
                        DetailView1.SelectedItem = bak_selected_Item
                    End If

                End If
            End If
        Catch ex As Exception
            ' Errors are shown in a dialog, and the method then continues to reset the flag.
            Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try

        _PNR_wird_vervollständigt = False
    End Sub

    ''' <summary>
    ''' Writes pending control input back into DetailView1 via UpdateControl and restores the
    ''' selection, which UpdateControl may move. By default _Verarbeite_Tastendruck is held True
    ''' throughout.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        Dim bak_selected_Item

        If Events_ignorieren Then
            _Verarbeite_Tastendruck = True
        End If

        bak_selected_Item = DetailView1.SelectedItem

        DetailView1.UpdateControl()
        DetailView1.SelectedItem = bak_selected_Item

        If Events_ignorieren Then
            _Verarbeite_Tastendruck = False
        End If
    End Sub

#End Region

End Class
