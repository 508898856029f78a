' Completes and checks point numbers typed into the start, end, new-point and stake-out items of
' DetailView1, moves focus between the view's items and the form's buttons, and opens a selection
' helper for the attribute fields of a new point. It also sets up the form on load and decides
' whether a changed start or end number begins a new calculation. Flags such as
' _Verarbeite_Tastendruck, _PNR_wird_vervollständigt and _Neupunkt_Anzeige_wird_aufgebaut are set
' around programmatic changes to the view and reset afterwards. Values are read only after
' Aktualisiere_Detailview_Werte has refreshed the view.
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        ' This flag is cleared on the normal path and again after the Try block. It is therefore
        ' false on exit after a GoTo jump or a caught error as well.
        _PNR_wird_vervollständigt = True
        Try
            If DetailView1.Focused = True Then
                _Neupunkt_Anzeige_wird_aufgebaut = True
                Dim aktuellesItem As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
                ' Deselecting first and then refreshing commits the item's editor.
                ' Aktualisiere_Detailview_Werte restores the selection it finds, which is now
                ' Nothing, so no item stays selected until the end of this method reselects one.
                DetailView1.SelectedItem = Nothing
                If aktuellesItem Is txtPNR_Absteckung Then ItmAbsteckung_nicht_vorhanden.Visible = False
                Aktualisiere_Detailview_Werte()
                _Neupunkt_Anzeige_wird_aufgebaut = False
                If aktuellesItem Is txtPNR_A OrElse aktuellesItem Is txtPNR_E OrElse aktuellesItem Is txtPNR_N OrElse aktuellesItem Is txtPNR_Absteckung Then
                    ' For the new-point item, the number of the previous new point (index
                    ' Position_aktuell - 1) goes to the increment helper, or 0 for the first
                    ' position. If the helper returns True, the similarity lookup below is
                    ' skipped.
                    If aktuellesItem Is txtPNR_N Then
                        If Position_aktuell > 0 Then
                            If Funktionen.PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _Neupunkte(Position_aktuell - 1).PNR) Then GoTo Eigenschaftsfelder_vorbelegen
                        Else
                            If Funktionen.PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) Then GoTo Eigenschaftsfelder_vorbelegen
                        End If
                    End If

                    If aktuellesItem Is txtPNR_N Then
                        ' The point code in the combobox decides whether the lookup runs. Codes in
                        ' the first Case fall through to the lookup. Ignorieren always skips it.
                        ' Neubestimmung skips it unless matching numbers should be listed without
                        ' a matching LST.
                        Select Case Punktcode_in_Combobox
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z, Berechnungsschritt.mögliche_Punktcodes.Kanalprisma, Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                GoTo Eigenschaftsfelder_vorbelegen
                            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                                If übereinstimmende_PNR_auch_ohne_passenden_LST_listen = False Then
                                    GoTo Eigenschaftsfelder_vorbelegen
                                End If
                        End Select
                    End If

                    _Verarbeite_Tastendruck = True
                    ' An empty text or "0" counts as no number, so no lookup is made.
                    If Not aktuellesItem.Text = "" AndAlso Not aktuellesItem.Text = "0" Then
                        If Not Neueingabe_erzwingen Then
                            If aktuellesItem Is txtPNR_N Then
                                With aktuellesItem
                                    ' The new-point lookup passes False as the fifth argument and
                                    ' forwards the listing flag. The other items pass True and
                                    ' False.
                                    .Value = Funktionen.Ermittle_Ähnliche_PNR(aktuellesItem.Value, Nothing, True, Liste_erzwingen, False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, aktuellesItem.Tag)
                                End With
                            Else
                                With aktuellesItem
                                    .Value = Funktionen.Ermittle_Ähnliche_PNR(aktuellesItem.Value, Nothing, True, Liste_erzwingen, True, "", False, aktuellesItem.Tag)
                                End With
                            End If
                        End If
                        ' If the lookup leaves the text empty, "0" is written back, the same "no
                        ' number" marker tested further down.
                        If aktuellesItem.Text = "" Then
                            aktuellesItem.Value = "0"
                        End If
                    End If
                    _Verarbeite_Tastendruck = False
                    _PNR_wird_vervollständigt = False

                    ' The value was set in code, so Changed and LostFocus are raised by hand. This
                    ' happens after both flags are cleared, so the handlers run with
                    ' _Verarbeite_Tastendruck false.
                    Dim e As New Resco.Controls.DetailView.ItemEventArgs
                    aktuellesItem.OnChanged(aktuellesItem, e)
                    aktuellesItem.OnLostFocus(aktuellesItem, e)

Eigenschaftsfelder_vorbelegen:
                    ' The prefill runs only when the new-point number differs from the last one
                    ' prefilled. Completing the same number again therefore does not call the
                    ' prefill a second time. The Nothing check covers the first run.
                    If aktuellesItem Is txtPNR_N AndAlso (_PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse Not _PNR_N_zuletzt_in_Vervollständigung = aktuellesItem.Value) Then
                        _PNR_N_zuletzt_in_Vervollständigung = aktuellesItem.Value
                        Funktionen.PNR_Eigenschaftsfelder_vorbelegen(aktuellesItem.Value, CBool(aktuellesItem.Tag), txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    End If

                    ' Order of the jumps: start number goes to end number, end number goes to
                    ' txtMass_A, new point goes to cmdHinzu, stake-out goes to
                    ' cmdAbsteckung_Übernehmen. An empty or "0" number keeps its item selected.
                    If automatisch_Weiterspringen Then
                        _Verarbeite_Tastendruck = True
                        If Not aktuellesItem.Text = "" AndAlso Not aktuellesItem.Text = "0" Then
                            If aktuellesItem Is txtPNR_A Then
                                DetailView1.SelectedItem = txtPNR_E
                            ElseIf aktuellesItem Is txtPNR_E Then
                                DetailView1.SelectedItem = txtMass_A
                            ElseIf aktuellesItem Is txtPNR_N Then
                                cmdHinzu.Focus()
                            ElseIf aktuellesItem Is txtPNR_Absteckung Then
                                cmdAbsteckung_Übernehmen.Focus()
                            End If
                        Else
                            DetailView1.SelectedItem = aktuellesItem
                        End If
                        _Verarbeite_Tastendruck = False
                    Else
                        DetailView1.SelectedItem = aktuellesItem
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are shown in a dialog and not rethrown. The flag is still reset below.
            Funktionen.Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
        _PNR_wird_vervollständigt = False
    End Sub
    ''' <summary>
    ''' UpdateControl can change the selected item, so the selection is saved before it and restored
    ''' after it. With the default True, _Verarbeite_Tastendruck is set only for the length of the
    ''' refresh.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        If Events_ignorieren Then _Verarbeite_Tastendruck = True
        Dim zuletzt As Object = DetailView1.SelectedItem
        DetailView1.UpdateControl()
        DetailView1.SelectedItem = zuletzt


        If Events_ignorieren Then _Verarbeite_Tastendruck = False
    End Sub
    Private Sub Nächstes_Control()
        Aktualisiere_Detailview_Werte()
        ' The stake-out item always leads to its accept button.
        If DetailView1.SelectedItem Is txtPNR_Absteckung Then
            cmdAbsteckung_Übernehmen.Focus()
            Exit Sub
        End If
        ' An empty or "0" start, end or new-point number blocks moving on. The start number is
        ' also checked when it was the last selected control.
        If (DetailView1.SelectedItem Is txtPNR_A OrElse _Zuletzt_Selektiertes_Control Is txtPNR_A) Then
            If txtPNR_A.Text.Trim = "0" OrElse txtPNR_A.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_E Then
            If txtPNR_E.Text.Trim = "0" OrElse txtPNR_E.Text.Trim = "" Then Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then Exit Sub
        End If
        ' cmbOA is the last item before cmdHinzu unless the code is Absteckung. With Absteckung,
        ' the new-point number leads straight to cmdHinzu.
        If (DetailView1.SelectedItem Is cmbOA AndAlso Punktcode_in_Combobox <> Berechnungsschritt.mögliche_Punktcodes.Absteckung) OrElse (DetailView1.SelectedItem Is txtPNR_N AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Absteckung) Then
            cmdHinzu.Focus()
            Exit Sub
        End If
        Dim Configuration_changed As Boolean = Funktionen.Detailview_Focus_NächstesControl(DetailView1, False, True, False)
        ' If the item just left was the start or end number and it is still empty or "0", the
        ' selection returns to that item.
        If _Zuletzt_Selektiertes_Control Is txtPNR_A Then
            If txtPNR_A.Text.Trim = "0" OrElse txtPNR_A.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_A
                Exit Sub
            End If
        ElseIf _Zuletzt_Selektiertes_Control Is txtPNR_E Then
            If txtPNR_E.Text.Trim = "0" OrElse txtPNR_E.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_E
                Exit Sub
            End If
        End If
        ' Cleared after each completed move, so only the next move can check it again.
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub
    Private Sub Vorheriges_Control()
        ' From the first item cmbNeupunktArt, backward movement goes to cmdLöschen. The stake-out
        ' item goes to its cancel button.
        If DetailView1.SelectedItem Is cmbNeupunktArt Then
            cmdLöschen.Focus()
            Exit Sub
        End If
        If DetailView1.SelectedItem Is txtPNR_Absteckung Then
            cmdAbsteckung_Abbrechen.Focus()
            Exit Sub
        End If
        ' Same helper as in Nächstes_Control, with True as the second argument for backward
        ' movement.
        Dim Configuration_changed As Boolean = Funktionen.Detailview_Focus_NächstesControl(DetailView1, True, True, False)
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub
    ''' <summary>
    ''' Created on first use and reused afterwards.
    ''' </summary>
    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe
    Private Sub Auswahlhilfe_anzeigen()
        _Auswahlhilfe_angezeigt = False
        If Auswahlhilfe Is Nothing Then Auswahlhilfe = New ctrlAuswahlhilfe
        ' The item is stored so that Auswahlhilfe_geschlossen knows which field to fill. Only the
        ' six items listed open the helper; for any other item the flag is set back to false and
        ' nothing is shown.
        _Auswahlhilfe_Item = DetailView1.SelectedItem
        _Auswahlhilfe_angezeigt = True
        If _Auswahlhilfe_Item Is txtABM Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, txtABM.Value, "Abmarkungsart")
        ElseIf _Auswahlhilfe_Item Is cmbOA Then
            ' The combobox index is converted before it is passed. The close handler converts the
            ' chosen value back with Objektart_ComboboxIndex_zu_OA.
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, txtSY.Value, "Symbolcode")
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, txtGST.Value, "Genauigkeit")
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, txtKST.Value, "Koord.-Status")
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, txtDES.Value, "Herkunft")
        Else
            _Auswahlhilfe_angezeigt = False
        End If
        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If
    End Sub
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        ' Only an OK result writes a value. cmbOA gets an index made from the chosen Bezeichnung,
        ' and every other field gets the chosen Kennung.
        If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then
            If _Auswahlhilfe_Item Is txtABM Then
                txtABM.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbOA Then
                cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
            ElseIf _Auswahlhilfe_Item Is txtSY Then
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtGST Then
                txtGST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtKST Then
                txtKST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtDES Then
                txtDES.Value = Auswahlhilfe.Gewählte_Kennung
            End If
        End If
        ' Selection and focus go back to the original item whatever the dialog result.
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        If DetailView1.SelectedItem IsNot Nothing Then DetailView1.SelectedItem.SetFocus()
        DetailView1.Focus()
        _Auswahlhilfe_angezeigt = False
    End Sub
    Private Sub frmOrthogonale_Kleinpunkte_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With KeyPreview, the form receives key events before its controls do.
        Me.KeyPreview = True
        Funktionen.Skalieren(Me, 0, 0)
        Funktionen.Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        Funktionen.Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung, 1)
        Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert
        ' The save icons are hidden in edit mode.
        ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern11.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern12.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern21.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern22.Visible = Not _Bearbeiten_Modus
        ' Outside edit mode, the short title is padded with spaces, one per unit of
        ' Skalierungsfaktor_X rounded away from zero, plus fixed spaces. A portrait screen always
        ' gets the full unpadded title.
        HeaderTitel.Label = If(_Bearbeiten_Modus = False, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl(" ", Global.NorbeTia.Basis.Funktionen.RoundAwayFromZero(Skalierungsfaktor_X, 0)) + "       orthogon. Kleinpunkte", "orthogonale Kleinpunkte")
        If Funktionen.ist_Hochformat_Bildschirm() Then HeaderTitel.Label = "orthogonale Kleinpunkte"
        HeaderNeupunkte.Label = HeaderTitel.Label
        HeaderAbsteckung.Label = HeaderTitel.Label
        ' For a new calculation the form is emptied, and the first page and the start-number item
        ' get focus.
        If _Bearbeiten_Modus = False Then
            Leeren(True, 0)
            Me.DetailView1.CurrentPageIndex = 0
            Me.DetailView1.Focus()
            DetailView1.SelectedItem = txtPNR_A
            txtPNR_A.SetFocus()
        End If
        Funktionen.TABLET_numerische_Tastatur_anzeigen()
        ' Reset last, so changes made while loading do not mark page 1 as changed.
        _Seite1_dirty = False
    End Sub
    ''' <summary>
    ''' Returns True only when a new calculation was started. Edit mode, or a _Neupunkte list with
    ''' at most one entry, returns False at once.
    ''' </summary>
    Private Function Neue_Berechnung_beginnen_Abfrage() As Boolean
        If _Bearbeiten_Modus Then Return False
        If _Neupunkte.Count > 1 Then
            Dim Linienzuweisung As Integer
            Dim Linie_A_ändern As Boolean = True
            Dim Linie_E_ändern As Boolean = True
            If _Punkt_A IsNot Nothing AndAlso _Punkt_A.Punktnummer = txtPNR_A.Text Then Linie_A_ändern = False
            If _Punkt_E IsNot Nothing AndAlso _Punkt_E.Punktnummer = txtPNR_E.Text Then Linie_E_ändern = False
            ' If both typed numbers still equal the loaded start and end points, nothing has
            ' changed and no question is asked.
            If Linie_A_ändern = False AndAlso Linie_E_ändern = False Then Return False
            Linienzuweisung = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Möchten Sie eine neue Linie definieren?", 1, New String() {"Ja, neue Berechnung anhängen", "Nein, aktuelle Linie ändern"}, 1)
            ' Index 0 is "Ja, neue Berechnung anhängen". Any other choice keeps the current line
            ' and returns False.
            If Linienzuweisung = 0 Then
                Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
                _Berechnung_zum_Bearbeiten = Nothing
                _Berechnung_Ausgangswerte = Nothing
                ' The start and end numbers and their Tag flags are saved because Leeren clears
                ' them. They are written back afterwards.
                Dim PNR_A As String = txtPNR_A.Text
                Dim PNR_A_ist_Altpunkt As Boolean = CBool(txtPNR_A.Tag)
                Dim PNR_E As String = txtPNR_E.Text
                Dim PNR_E_ist_Altpunkt As Boolean = CBool(txtPNR_E.Tag)
                Leeren(True, 0)
                txtPNR_A.Text = PNR_A
                txtPNR_A.Tag = PNR_A_ist_Altpunkt
                txtPNR_E.Text = PNR_E
                txtPNR_E.Tag = PNR_E_ist_Altpunkt
                Aktualisiere_Detailview_Werte()
                ' The flag is reset before txtPNR_LostFocus is called directly for both points.
                _txtPNR_LostFocus_läuft = False
                txtPNR_LostFocus(txtPNR_A, New Resco.Controls.DetailView.ItemEventArgs)
                txtPNR_LostFocus(txtPNR_E, New Resco.Controls.DetailView.ItemEventArgs)
                Return True
            End If
            Return False
        End If
        Return False
    End Function

End Class
