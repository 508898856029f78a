' Keyboard handling for the two-page DetailView1 form and the four buttons below it. KeyDown
' handles function keys, Home/End, arrows and Tab; KeyPress handles Escape, Return, the +/-
' point-number increment and letter shortcuts. Both handlers return at once while
' _Auswahlhilfe_angezeigt is set. When DetailView1.Key_handled is set, each handler resets it and
' skips its own processing for that key. Before focus leaves a point-number field (txtPNR_1,
' txtPNR_2, txtPNR_3, txtPNR_N), the field is completed with PNR_Vervollständigen. On leaving the
' new-point field, Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche can also offer a point
' number found near the computed coordinates.
Imports System.Globalization
Imports MideVo_Controls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.DetailView
Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

#Region "Member-Variablen"

#End Region 'Member-Variablen

#Region "Methoden"

    ''' <summary>
    ''' The blocks run in sequence, and each branch of the first chain ends with Exit Sub except
    ''' forward Tab on a point-number field. That key falls through to the Down/Tab block below, so
    ''' the field is completed twice and then focus still moves on.
    ''' </summary>
    Private Sub frmKreis_Geraden_Schnitt_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If _Auswahlhilfe_angezeigt Then
            Exit Sub
        End If

        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
            Exit Sub
        Else
            ' Keys that Bereinige_Keycode maps to Taste_TAB, other than the real Tab key, are
            ' swallowed and replaced by a synthesized Tab or Shift+Tab. The real Tab handling
            ' below then deals with them on the following event.
            If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
                e.Handled = True
                Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}") 'Direktes Senden der TAB Taste würde zu einem Fokuserror führen!
                Exit Sub
            ElseIf DetailView1.CurrentPageIndex = 1 AndAlso (e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End) Then
                If Detailview_Eingabefeld_selektiert(DetailView1) Then
                    'Taste wird verarbeitet und nicht abgefangen
                Else
                    e.Handled = True
                    If e.KeyCode = Keys.Home Then
                        cmdLinksNeu_Click(cmdLinksNeu, New EventArgs())
                    Else
                        cmdRechtsNeu_Click(cmdRechtsNeu, New EventArgs())
                    End If
                End If
                Exit Sub
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 Then ' Tachymeter
                e.Handled = True
                Zeige_TelemetrieTachymeter_Menü(Me, False, False)
                Exit Sub
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then 'Zum vorigen Reiter
                e.Handled = True
                Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
                Exit Sub
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then 'Zu nächsten Reiter springen
                e.Handled = True
                Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
                Exit Sub
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then 'Reiterabhängige Funktion aufrufen
                e.Handled = True
                ' F10 starts the main action of the current page, but only while its button is
                ' enabled, so a disabled button also blocks the shortcut.
                Select Case DetailView1.CurrentPageIndex
                    Case 0
                        If cmdSeiteWechseln.Enabled Then
                            cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                        End If
                    Case 1
                        If cmdHinzu.Enabled Then
                            cmdHinzu_Click(cmdHinzu, New EventArgs())
                        End If
                End Select
                Exit Sub
            ElseIf e.KeyData = Keys.Tab AndAlso DetailView1.Focused Then

                ' Plain Tab completes a point-number field with True as the first argument. Only
                ' the new-point field, when the point-code combobox is set to Neubestimmung, also
                ' passes True as the fourth argument.
                If DetailView1.SelectedItem Is txtPNR_1 _
                OrElse DetailView1.SelectedItem Is txtPNR_2 _
                OrElse DetailView1.SelectedItem Is txtPNR_3 _
                OrElse DetailView1.SelectedItem Is txtPNR_N Then

                    If DetailView1.SelectedItem Is txtPNR_N AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                        PNR_Vervollständigen(True, False, True, True)
                    Else
                        PNR_Vervollständigen(True, False, True, False)
                    End If

                End If
            End If
        End If

        ' Forward movement: Down or Tab without Shift. Inside DetailView1 the key is always
        ' consumed, unless Down is pressed while a combobox list is open; that case is left to the
        ' combobox so it can move within its list.
        If e.KeyCode = Keys.Down OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Down AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    'Taste wird verarbeitet und nicht abgefangen 
                    Exit Sub
                Else
                    e.Handled = True
                    ' Point-number fields are completed before leaving, txtPNR_N also gets the
                    ' free-number check, and every other item simply moves to the next control.
                    If DetailView1.SelectedItem Is txtPNR_1 _
                    OrElse DetailView1.SelectedItem Is txtPNR_2 _
                    OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                        PNR_Vervollständigen(False, False, True, False)
                    Else
                        If DetailView1.SelectedItem Is txtPNR_N Then
                            Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                        Else
                            Nächstes_Control()
                        End If
                    End If
                End If
            Else
                ' Outside DetailView1 focus runs LinksNeu, RechtsNeu, Hinzu, Löschen and then back
                ' into the view. The target in the view is cmbNeupunktArt if it is visible,
                ' otherwise txtRaute1 if it is enabled, otherwise txtPNR_N.
                If cmdHinzu.Focused Then
                    cmdLöschen.Focus()
                    e.Handled = True
                ElseIf cmdLinksNeu.Focused Then
                    cmdRechtsNeu.Focus()
                    e.Handled = True
                ElseIf cmdLöschen.Focused Then
                    If cmbNeupunktArt.Visible Then
                        cmbNeupunktArt.SetFocus()
                    Else
                        If txtRaute1.Enabled Then
                            txtRaute1.SetFocus()
                        Else
                            txtPNR_N.SetFocus()
                        End If
                    End If
                    e.Handled = True
                ElseIf cmdRechtsNeu.Focused Then
                    cmdHinzu.Focus()
                    e.Handled = True
                End If
            End If
            ' If none of the four buttons had focus, Handled stays False and the key goes on to
            ' the later blocks.
            If e.Handled Then
                Exit Sub
            End If
        End If

        ' Backward movement reverses the forward ring: Löschen, Hinzu, RechtsNeu, LinksNeu and
        ' then cmbOA inside the view.
        If e.KeyCode = Keys.Up OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
            If DetailView1.Focused Then
                If e.KeyCode = Keys.Up AndAlso Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    'Taste wird verarbeitet und nicht abgefangen
                    Exit Sub
                Else
                    e.Handled = True
                    If DetailView1.SelectedItem Is txtPNR_1 _
                    OrElse DetailView1.SelectedItem Is txtPNR_2 _
                    OrElse DetailView1.SelectedItem Is txtPNR_3 _
                    OrElse DetailView1.SelectedItem Is txtPNR_N Then
                        ' Unlike forward movement, completion here passes False as the third
                        ' argument and is followed by an unconditional move to the previous
                        ' control.
                        PNR_Vervollständigen(False, False, False, False)
                        Vorheriges_Control()
                    Else
                        Vorheriges_Control()
                    End If
                End If
            Else
                If cmdHinzu.Focused Then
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
            End If
            If e.Handled Then
                Exit Sub
            End If
        End If

        ' Left and Right cycle only among the four buttons. Right goes LinksNeu, RechtsNeu, Hinzu,
        ' Löschen and back to LinksNeu, and Left runs the same ring in reverse. The DetailView
        ' selection is cleared on every step so that no item looks selected while a button has
        ' focus.
        If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
            If cmdHinzu.Focused _
            OrElse cmdLinksNeu.Focused _
            OrElse cmdRechtsNeu.Focused _
            OrElse cmdLöschen.Focused Then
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
        End If

        ' F4 in DetailView1 opens the point picker that belongs to the selected point-number
        ' field, or Neupunkt_aus_Grafik_wählen for txtPNR_N. Any other selected item opens the
        ' selection help instead.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 Then
            If DetailView1.Focused Then
                If DetailView1.SelectedItem Is txtPNR_1 _
                OrElse DetailView1.SelectedItem Is txtPNR_2 _
                OrElse DetailView1.SelectedItem Is txtPNR_3 _
                OrElse DetailView1.SelectedItem Is txtPNR_N Then
                    If DetailView1.SelectedItem Is txtPNR_1 Then
                        cmdPNR_1.OnClicked(cmdPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                    ElseIf DetailView1.SelectedItem Is txtPNR_2 Then
                        cmdPNR_2.OnClicked(cmdPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                    ElseIf DetailView1.SelectedItem Is txtPNR_3 Then
                        cmdPNR_3.OnClicked(cmdPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                    Else 'DetailView1.SelectedItem Is txtPNR_N Then
                        Neupunkt_aus_Grafik_wählen()
                    End If
                Else
                    Auswahlhilfe_anzeigen()
                End If
            End If
        End If

        ' End jumps to the page's main button unless an input field is selected, where it keeps
        ' its text meaning.
        If e.KeyCode = Keys.End Then
            If Detailview_Eingabefeld_selektiert(DetailView1) Then
                Exit Sub
            End If
            Select Case DetailView1.CurrentPageIndex
                Case 0
                    cmdSeiteWechseln.SetFocus()
                Case 1
                    cmdHinzu.Focus()
            End Select
            e.Handled = True
        End If

        ' F1 opens the help file of the current page. Pages other than 0 and 1 still consume the
        ' key but show nothing.
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F1 Then
            e.Handled = True
            If DetailView1.CurrentPageIndex = 0 Then
                RTF_anzeigen("KreisGeradenschnitt_Altpunkte.rtf", Me, Nothing)
            ElseIf DetailView1.CurrentPageIndex = 1 Then
                RTF_anzeigen("KreisGeradenschnitt_Neupunkte.rtf", Me, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' KeyPress uses the same guards as KeyDown. In addition, _Wechsle_zu_Neupunkt_Button_geklickt
    ''' swallows exactly one KeyPress and is reset as it does so.
    ''' </summary>
    Private Sub frmGeraden_Parallelen_Schnitt_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If _Auswahlhilfe_angezeigt Then Exit Sub
        If DetailView1.Key_handled Then
            DetailView1.Key_handled = False
        Else
            If _Wechsle_zu_Neupunkt_Button_geklickt Then
                _Wechsle_zu_Neupunkt_Button_geklickt = False
                Exit Sub
            End If
            ' Escape sets _Verarbeite_Tastendruck only while it is being processed. Outside edit
            ' mode with no on-screen keyboard, the first Escape returns to txtPNR_1 and a second
            ' Escape on txtPNR_1 closes the form with Cancel. In edit mode, or with an on-screen
            ' keyboard configured, Escape cancels immediately.
            If e.KeyChar = ChrW(Keys.Escape) Then
                e.Handled = True
                _Verarbeite_Tastendruck = True
                If Not _Bearbeiten_Modus AndAlso Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen = Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
                    If DetailView1.Focused Then
                        If DetailView1.SelectedItem Is txtPNR_1 OrElse Globale_Objekte.INI_Werte.Bildschirmtastatur_anzeigen <> Globale_Objekte.INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine AndAlso DetailView1.SelectedItem Is Nothing Then
                            DialogResult = DialogResult.Cancel
                        Else
                            txtPNR_1.SetFocus()
                        End If
                    Else
                        Me.txtPNR_1.SetFocus()
                    End If
                Else
                    Me.DialogResult = DialogResult.Cancel
                End If
                _Verarbeite_Tastendruck = False
            End If
            ' Return is ignored on a combobox whose list is closed. On cmdSeiteWechseln it
            ' triggers the page switch, and the flag is reset afterwards so the next KeyPress is
            ' not swallowed.
            If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) AndAlso DetailView1.Focused Then 'conv KeyCode in Return 13
                If Detailview_Combobox_selektiert(DetailView1) AndAlso Not DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                    'Eingabetaste wird nicht verarbeitet
                Else
                    If DetailView1.SelectedItem Is cmdSeiteWechseln Then
                        cmdSeiteWechseln.OnClicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                        _Wechsle_zu_Neupunkt_Button_geklickt = False
                    Else
                        e.Handled = True
                        ' Return on the attribute fields, on cmbOA, or on cmbNeupunktArt while
                        ' txtPNR_N holds something other than "" or "0", leaves the view and
                        ' focuses cmdHinzu. Any other item advances exactly as Down does in
                        ' KeyDown.
                        If (DetailView1.SelectedItem Is cmbNeupunktArt AndAlso txtPNR_N.Text <> "0" AndAlso txtPNR_N.Text <> "") _
                        OrElse DetailView1.SelectedItem Is txtABM _
                        OrElse DetailView1.SelectedItem Is txtDES _
                        OrElse DetailView1.SelectedItem Is txtGST _
                        OrElse DetailView1.SelectedItem Is txtKST _
                        OrElse DetailView1.SelectedItem Is txtSY _
                        OrElse DetailView1.SelectedItem Is cmbOA Then
                            DetailView1.SelectedItem = Nothing
                            cmdHinzu.Focus()
                        Else
                            If DetailView1.SelectedItem Is txtPNR_1 _
                            OrElse DetailView1.SelectedItem Is txtPNR_2 _
                            OrElse DetailView1.SelectedItem Is txtPNR_3 Then
                                PNR_Vervollständigen(False, False, True, False)
                            Else
                                If DetailView1.SelectedItem Is txtPNR_N Then
                                    Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()
                                Else
                                    Nächstes_Control()
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' On txtPNR_N, + and - replace the text with PNR_Inkrement applied to the previous new
            ' point's number, or to 0 for the first point; "-" passes True. For example, with
            ' _Position_aktuell = 3 the base is _Neupunkte(2).PNR. Any exception is swallowed, and
            ' the key is consumed either way.
            If e.KeyChar = "+" OrElse e.KeyChar = "-" Then
                If DetailView1.SelectedItem Is txtPNR_N Then
                    Try
                        If _Position_aktuell = 0 Then
                            txtPNR_N.Text = PNR_Inkrement(0, e.KeyChar = "-", 0)
                        Else
                            txtPNR_N.Text = PNR_Inkrement(_Neupunkte(_Position_aktuell - 1).PNR, e.KeyChar = "-", 0)
                        End If
                        ' The whole text is selected afterwards, so the next typed number replaces
                        ' the proposed one.
                        txtPNR_N.SelectionStart = 0
                        txtPNR_N.SelectionLength = 255
                    Catch ex As Exception
                    End Try
                    e.Handled = True
                End If
            End If

            'N: Neupunktfeld öffnen und evt. mit nächster freier PNR belegen
            'Achtung: funktioniert momentan nur im Neupunktdialog!
            If Char.ToLower(e.KeyChar) = "n" Then
                ' On any of the four point-number fields, "n" completes the field with True as the
                ' second argument; no other call here passes True in that position.
                If DetailView1.SelectedItem Is txtPNR_1 _
                OrElse DetailView1.SelectedItem Is txtPNR_2 _
                OrElse DetailView1.SelectedItem Is txtPNR_3 _
                OrElse DetailView1.SelectedItem Is txtPNR_N Then
                    e.Handled = True
                    PNR_Vervollständigen(False, True, True, False)
                End If
            End If

            'Parallelpunkt suchen 
            If Char.ToLower(e.KeyChar) = "p" AndAlso DetailView1.Focused _
            AndAlso DetailView1.SelectedItem Is txtRaute1 Then
                ' "p" on txtRaute1 asks for a point number. A non-blank, trimmed answer is stored
                ' as Parallelpunkt1_PNR of the current new point and the calculation is rerun.
                ' txtRaute1 is selected again whether or not anything was entered.
                e.Handled = True
                Dim PNR_neu As String
                PNR_neu = Funktionen.Inputbox("Parallele durch einen Punkt (PNR):", True, "", "", False, Nothing, 0, True)
                If PNR_neu.Trim <> "" Then
                    _Neupunkte(Position_aktuell).Parallelpunkt1_PNR = PNR_neu.Trim
                    Berechnen()
                End If
                DetailView1.SelectedItem = txtRaute1
            End If


            'Z: Zeiger
            If DetailView1.Pages(0).IsCurrent AndAlso Char.ToLower(e.KeyChar) = Char.ToLower("Z"c) Then
                ' On page 0, "z" acts like cmdSeiteWechseln whichever item is selected, and stops
                ' all further processing of the key.
                cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs)
                e.Handled = True
                Exit Sub
            End If

            If DetailView1.SelectedItem Is txtPNR_1 _
            OrElse DetailView1.SelectedItem Is txtPNR_2 _
            OrElse DetailView1.SelectedItem Is txtPNR_3 _
            OrElse DetailView1.SelectedItem Is txtPNR_N Then
                ' Every remaining character typed into a point-number field is passed to the
                ' shared PNR key handler, together with e.Handled.
                Funktionen.PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, DetailView1.SelectedItem, e.Handled, True, False, False, 1)
            Else
                'Komma als Dezimaltrennzeichen erzwingen, da ich in solchen Textbox-Items keinen KeyPress einfange!!!
                If e.KeyChar = "." AndAlso (CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator = ",") Then
                    e.Handled = True
                    Funktionen.SendKeys(",")
                End If
                If Not DetailView1.Focused AndAlso (Me.cmdHinzu.Focused _
                OrElse Me.cmdLinksNeu.Focused _
                OrElse Me.cmdRechtsNeu.Focused _
                OrElse Me.cmdLöschen.Focused) Then
                    ' While one of the four buttons has focus, letters jump straight to a field: C
                    ' to cmbNeupunktArt if visible, Y, M, T, K and D to the text fields, and A to
                    ' cmbOA. Text fields get their whole content selected, so typing replaces it.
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
                            DetailView1.SelectedItem = Me.cmbOA
                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when leaving txtPNR_N by Down, Tab or Return. The DetailView values are first written
    ''' back. An empty field or "0" triggers a search for point numbers around the current new
    ''' point's Y/X with radius 0.0 via a selection dialog; any other value gets the same completion
    ''' as the other point-number fields.
    ''' </summary>
    Private Sub Neupunktfeld_prüfe_Vervollständigen_und_Umkreissuche()

        Aktualisiere_Detailview_Werte(True)
        If txtPNR_N.Text.Trim = "" OrElse txtPNR_N.Text.Trim = "0" Then
            ' The list entry is refreshed before the search, so it starts from the coordinates
            ' currently shown.
            Angezeigten_Neupunkt_in_Liste_aktualisieren(False, False)

            'Abfrage nach freier PNR-Nummer wegen Geradenschnitt absetzen!
            Dim PNR As String = Funktionen.PNR_im_Umkreis_suchen_mit_Auswahldialog(_Neupunkte(Position_aktuell).Y, _Neupunkte(Position_aktuell).X, 0.0R)

            If PNR <> "" Then
                ' A leading "N" or "A" is stripped, and Tag becomes True only for "A". For
                ' example, "A 105" gives Tag True and Value "105". Without either prefix Tag is
                ' left as it was.
                If PNR.StartsWith("N") OrElse PNR.StartsWith("A") Then
                    txtPNR_N.Tag = PNR.StartsWith("A")
                    PNR = PNR.Substring(1).Trim
                End If
                txtPNR_N.Value = PNR

                ' The attribute fields are prefilled from the chosen number before focus moves to
                ' cmdHinzu. An empty result, such as a cancelled dialog, returns focus to txtPNR_N
                ' instead.
                PNR_Eigenschaftsfelder_vorbelegen(txtPNR_N.Value, txtPNR_N.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)

                Me.cmdHinzu.Focus()
            Else
                txtPNR_N.SetFocus()
            End If
        Else
            PNR_Vervollständigen(False, False, True, False)
        End If

    End Sub

#End Region 'Methoden

End Class
