' Runs part of the polar point entry form: backwards keyboard navigation through DetailView1,
' release of the ALT key, loading of the tachymeter driver, form start-up, the offer to continue
' the last stored station, and the selection helper (Auswahlhilfe). Load sets up the layout from
' the driver capabilities found by Tachymetertreiber_laden. It then either prepares a new station
' or keeps edit mode, and finally asks whether the last station should be continued. Continuing
' rebuilds _Polarpunkte from the database and recalculates under temporary mode flags. The
' selection helper is created lazily and remembers the field it was opened for in
' _Auswahlhilfe_Item. Its close handler writes the chosen value back to that field and restores
' focus to it.
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.CommonControls

Imports NorbeTia.Basis
Imports NorbeTia.GEO_INT_Konstanten
Imports NorbeTia.Koordinatensystem
Imports NorbeTia.Tachymeter.Konstanten
Imports NorbeTia.Tachymeter
Imports NorbeTia.Tachymeter.Tachymetertreiber
Imports System.Drawing.Imaging
Imports Resco.Controls.DetailView


Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region " Control-spezifische Methoden "

    ''' <summary>
    ''' Moves focus one step backwards. Some controls whose predecessor the generic DetailView step
    ''' would not reach get fixed targets. From txtAbsteckung_RH the first enabled button wins,
    ''' checked in the order T (only if visible), I, R. If none of them is enabled, no Exit Sub is
    ''' reached and the generic step further down handles it. The other special cases always exit.
    ''' </summary>
    Private Sub Vorheriges_Control()
        ' Receives whether the generic DetailView step actually placed the focus somewhere.
        Dim Fokus_gesetzt As Boolean

        Try
            If DetailView1.SelectedItem Is txtAbsteckung_RH Then
                If cmdAbsteckung_T.Visible AndAlso cmdAbsteckung_T.Enabled Then
                    cmdAbsteckung_T.Focus()
                    Exit Sub
                ElseIf cmdAbsteckung_I.Enabled Then
                    cmdAbsteckung_I.Focus()
                    Exit Sub
                ElseIf cmdAbsteckung_R.Enabled Then
                    cmdAbsteckung_R.Focus()
                    Exit Sub
                End If
            ElseIf DetailView1.SelectedItem Is cmbAchse Then
                ' Going back from the axis combobox prefers the cancel button and falls back to OK
                ' when cancel is disabled.
                If cmdSG_Abbrechen.Enabled Then
                    cmdSG_Abbrechen.Focus()
                Else
                    cmdSG_OK.Focus()
                End If
                Exit Sub
            ElseIf DetailView1.SelectedItem Is txtSG_Punkt_A Then
                cmdAchse_Maße.Focus()
                Exit Sub
            ElseIf DetailView1.SelectedItem Is txtBemerkungZielpunkt Then
                txtPNR_N.SetFocus()
                Exit Sub
            End If

            If cmbTopografieModus.SelectedIndex = 1 AndAlso ist_Hochformat_Bildschirm() AndAlso DetailView1.SelectedItem Is txtSE_Hochformat Then
                ' Für Anwender mit mehrfachen Exzentren ist die Zuweisung der Kürzel nicht möglich. Daher muss dort immer das AG-Dialog genutzt werden.
                ' --> Default-Button ist auf "AG-Dialog" gesetzt. Da jedoch von hier aus es möglich sein muss, mit der "Zurück"-Taste in das Feld SE zurückzugehen,
                '     ist dieser Part hier nötig.
                cmdAGDialog.Focus()
                Exit Sub
            End If

            ' The flag is true only while the generic backwards step runs. The remembered control
            ' is cleared afterwards so later focus handling starts fresh.
            _Verarbeite_Tastendruck = True
            Fokus_gesetzt = Detailview_Focus_NächstesControl(DetailView1, True, True, False)
            _Verarbeite_Tastendruck = False
            _Zuletzt_Selektiertes_Control = Nothing
            ' When the generic step placed no focus and txtPNR_Absteckung is selected, focus falls
            ' back to the cancel button of the staking-out section.
            If Fokus_gesetzt = False AndAlso DetailView1.SelectedItem Is txtPNR_Absteckung Then cmdAbsteckung_Abbrechen.Focus()

        Catch ex As Exception
            ' Errors are shown in a dialog instead of being passed on, so a failed navigation does
            ' not break key handling.
            Fehlerdialog(ex, "Fehler bei der Bestimmung des nächsten Eingabefeldes!")
        End Try
    End Sub

    ''' <summary>
    ''' Because Load sets KeyPreview, the form sees every key release. After an ALT press, the first
    ''' release of any key hides the ALT functions on the measuring buttons. The flag is always
    ''' cleared.
    ''' </summary>
    Private Sub frmPolarpunktberechnung_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If _KeyDown_ALT_gedrückt = True Then
            Messbuttons_ALT_Funktion_anzeigen(False)
        End If
        _KeyDown_ALT_gedrückt = False
    End Sub

    Private Sub Tachymetertreiber_laden()
        Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()

        If Not Tachymetertreiber Is Nothing Then
            _SRZ_Manuelle_Eingabe = False
            _Tachymeter_unterstützt_Anfahren = Tachymetertreiber.unterstützt_Anfahren
            _Tachymeter_ist_Telemetrietachymeter = Tachymetertreiber.unterstützt_Telemetrie
        Else
            _SRZ_Manuelle_Eingabe = True
            _Tachymeter_unterstützt_Anfahren = False
            _Tachymeter_ist_Telemetrietachymeter = False
        End If

        Aktualisiere_I_Button()
    End Sub

#End Region

#Region " Berechnung "

    Private Sub frmPolarpunktberechnung_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim Orientierung_verloren As Boolean

        Try
            ' KeyPreview lets the form-level KeyUp handler see keys before the focused control
            ' does.
            Me.KeyPreview = True
            Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

            Combobox_optionale_Punktcodes_ergänzen(cmbPunktcode, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen, 1)

            TABLET_numerische_Tastatur_anzeigen()

            _lokaler_LST_laut_INI = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Lokaler_LST)

            LinExzArt_Anzeige_aktualisieren()

            ' The driver has to be loaded before the layout and right-click checks below, since
            ' both query Tachymetertreiber.
            Tachymetertreiber_laden()

            ' In landscape only, cmdAbsteckung_I sits right of cmdAbsteckung_R when the driver
            ' supports tracking, with a gap of 3 scaled units. Example: R.Left 100, Width 60,
            ' factor 2 gives 166. Otherwise it takes cmdMessung_R's position. Portrait layout is
            ' left unchanged.
            If ist_Hochformat_Bildschirm() = False Then
                If Not Tachymetertreiber Is Nothing Then
                    If Tachymetertreiber.unterstützt_Trackingmodus() Then
                        cmdAbsteckung_I.Left = cmdAbsteckung_R.Left + cmdAbsteckung_R.Width + 3 * Skalierungsfaktor_X
                    Else
                        cmdAbsteckung_I.Left = cmdMessung_R.Left
                    End If
                Else
                    cmdAbsteckung_I.Left = cmdMessung_R.Left
                End If
            End If

            ' One result sets the right-click option for all seven measuring buttons alike.
            Orientierung_verloren = Tachymetertreiber_unterstützt_Spezialmenü()
            cmdAbsteckung_I.Rechtsklick_möglich = Orientierung_verloren
            cmdAbsteckung_R.Rechtsklick_möglich = Orientierung_verloren
            cmdMessung_E.Rechtsklick_möglich = Orientierung_verloren
            cmdMessung_I.Rechtsklick_möglich = Orientierung_verloren
            cmdMessung_R.Rechtsklick_möglich = Orientierung_verloren
            cmdMessung_W.Rechtsklick_möglich = Orientierung_verloren
            cmdMessung_GW.Rechtsklick_möglich = Orientierung_verloren

            ' A new entry starts without a carried-over mean orientation. In edit mode the
            ' existing value is kept.
            If _Bearbeiten_Modus = False Then
                _letzte_mittlere_Orientierung = 0
            End If

            ' Standpunkt anlegen oder laden
            ' -----------------------------
            If _Bearbeiten_Modus = False Then
                ' New entry: defaults are taken from the global parameters and the form is
                ' cleared. Paging to page 3 is enabled and input starts on page 0 at the free
                ' stationing checkbox.
                _Default_LST = Globale_Objekte.Parameter.LST
                _Default_HST = Globale_Objekte.Parameter.HST
                Leeren(True, 0)
                DetailView1.Pages.Item(3).PagingItem.Enabled = True
                DetailView1.CurrentPageIndex = 0
                DetailView1.Focus()
                DetailView1.SelectedItem = chkFreieStationierung
                chkFreieStationierung.SetFocus()
                ' Ggf. Liste der möglichen Achsen ermitteln:
                If _Achsabsteckung_Achsen Is Nothing Then
                    cmbAchse.Clear()
                    Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
                End If
                Combobox_FindeWert(cmbAchse, RegRead_MIDEVO("Polar", "letzte_Achse", ""))

                'Bei letzter Orientierung die Koordinaten übernehmen
                If txtSG_Punkt_A.Text <> String.Empty AndAlso
                    txtSG_Punkt_A.Text <> "0" AndAlso
                    txtSG_Punkt_E.Text <> String.Empty AndAlso
                    txtSG_Punkt_E.Text <> "0" Then

                    ' Both points are set, so edit mode and message suppression are switched on
                    ' briefly. The LostFocus handlers then load the coordinates without prompts,
                    ' and both flags are reset right after.
                    _Bearbeiten_Modus = True
                    _Neuauswertung_keine_Meldung_ausgeben = True

                    txtPNR_LostFocus(txtSG_Punkt_A, New Resco.Controls.DetailView.ItemEventArgs)
                    txtPNR_LostFocus(txtSG_Punkt_E, New Resco.Controls.DetailView.ItemEventArgs)

                    _Bearbeiten_Modus = False
                    _Neuauswertung_keine_Meldung_ausgeben = False
                End If

                ' Prüfen, ob eine fortgesetzte Messung möglich ist
                letzte_Messung_fortsetzen_Prüfung()

                ' The selection moves on only if continuation is possible and the selection is
                ' still on the free stationing checkbox, for example because the continue dialog
                ' was not answered with Yes.
                If chkFortgesetzteMessung.Enabled = True AndAlso DetailView1.SelectedItem Is chkFreieStationierung Then
                    DetailView1.SelectedItem = chkFortgesetzteMessung
                    chkFortgesetzteMessung.SetFocus()
                End If
            Else
                ' In edit mode paging to page 3 is blocked.
                DetailView1.Pages.Item(3).PagingItem.Enabled = False
            End If

            ' Recalculation makes sense only with more than one point or a continued measurement.
            cmdNeuAuswerten.Enabled = If(_Polarpunkte.Count > 1 OrElse chkFortgesetzteMessung.Checked = True, 1, 0)

            ' The dirty flags are cleared last, so values set during initialisation do not count
            ' as user changes.
            _Seite1_dirty = False
            _Seite1_dirty_und_neu_berechnen = False

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Initialisierung des Dialogs! Bitte alle Änderungen speichern und NorbeTia neu starten.")
        End Try
    End Sub

    ''' <summary>
    ''' Looks only at the last calculation of the current measurement stack, and only if it is of
    ''' type Ziele_erfassen. The first step of type Ziele_erfassen_Ausgangswerte gives the station
    ''' number PNR1. With no such step, or an empty PNR1, nothing is offered.
    ''' </summary>
    Private Sub letzte_Messung_fortsetzen_Prüfung()
        Dim letzte_Berechnung As List(Of Berechnung)
        Dim letzter_Standpunkt_PNR1 As String
        Dim letzte_Anzeige As Integer
        Dim i As Integer, j As Integer
        Dim letzte_Berechnungsschritte As List(Of Berechnungsschritt)
        Dim BS_StA_letzter_Stapel As Berechnungsschritt
        Dim P As Polarpunkt

        Try

            ' The stack index is passed as a string key to the database query.
            letzte_Berechnung = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(MeßstapelIndex))
            letzter_Standpunkt_PNR1 = ""
            BS_StA_letzter_Stapel = Nothing
            ' Ggf. geht Berechnung für freie Stationierung über mehrere Berechnungsschritte - daher hier nochmals explizit darauf prüfen
            If letzte_Berechnung.Count > 0 AndAlso
                letzte_Berechnung(letzte_Berechnung.Count - 1).Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then

                letzte_Berechnungsschritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(letzte_Berechnung(letzte_Berechnung.Count - 1).ID)
                ' Only the first starting-values step counts; the loop stops as soon as it is
                ' found.
                For i = 0 To letzte_Berechnungsschritte.Count - 1
                    If letzte_Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                        letzter_Standpunkt_PNR1 = letzte_Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        BS_StA_letzter_Stapel = letzte_Berechnungsschritte(i)
                        Exit For
                    End If
                Next

                If letzter_Standpunkt_PNR1 <> String.Empty Then
                    letzte_Anzeige = Messagebox_mit_Auswahlliste_anzeigen("Standpunkt " & letzter_Standpunkt_PNR1 & " fortsetzen?",
                                0, New String() {"Ja",
                                        If(ist_Hochformat_Bildschirm(), "Nein, neuer Standpunkt", "Nein, neuen Standpunkt eingeben")}, 1)
                    ' Answer 0 is "Ja". Any other answer returns the selection to the free
                    ' stationing checkbox.
                    If letzte_Anzeige = 0 Then
                        ' Points already in memory are discarded, and the counter and orientation
                        ' are reset, before the stored points are loaded.
                        _Polarpunkte.Clear()
                        _Polarpunkte.TrimExcess()
                        Anzahl_Punkte_berechnet = 0
                        _letzte_mittlere_Orientierung = 0

                        ' Edit mode is on while the station values are read. The remembered
                        ' calculation and its starting-values step then serve as the edit target,
                        ' and the dirty flags are cleared before edit mode ends.
                        _Bearbeiten_Modus = True
                        Lese_Berechnungsschritt_Ausgangswerte(BS_StA_letzter_Stapel)
                        _Berechnung_zum_Bearbeiten = letzte_Berechnung(letzte_Berechnung.Count - 1)
                        _Berechnung_Ausgangswerte = BS_StA_letzter_Stapel
                        Fortgesetzte_Messung_möglich_prüfen()
                        chkFortgesetzteMessung.Checked = BS_StA_letzter_Stapel.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Fortgesetzte_Messung)
                        _Seite1_dirty = False
                        _Seite1_dirty_und_neu_berechnen = False
                        _Bearbeiten_Modus = False

                        ' Punkte einlesen
                        For j = 0 To letzte_Berechnungsschritte.Count - 1
                            ' Every Ziele_erfassen step becomes one Polarpunkt, in stored order.
                            ' Points with one of the three Anschluss codes are also collected in
                            ' the control point list used for free stationing.
                            If letzte_Berechnungsschritte(j).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then
                                P = Lese_Berechnungsschritt_Polarpunkt(letzte_Berechnungsschritte(j))
                                _Polarpunkte.Add(P)
                                ' bei freier Stationierung Liste anlegen / füllen mit den letzten Messungen der Festpunkte
                                Select Case P.Punktcode_SelectedIndex
                                    Case Is = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ,
                                                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                                                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                        _letzte_Paßpunkte_freie_Stationierung.Add(P)
                                End Select
                            End If
                        Next

                        ' Recalculation runs with the automatic flags set. Free stationing uses
                        ' Berechnen(False); otherwise only the mean orientation is computed, in
                        ' edit mode. All flags are reset afterwards.
                        _Bearbeiten_Automatikmodus = True
                        _mittlere_Orientierung_verworfen = False
                        _Bearbeiten_Automatik_mit_Info = False
                        _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = True
                        If chkFreieStationierung.Checked = True Then
                            Berechnen(False)
                        Else
                            _Bearbeiten_Modus = True
                            Berechne_mittlere_Orientierung()
                            _Bearbeiten_Modus = False
                        End If
                        _Bearbeiten_Automatikmodus = False
                        _mittlere_Orientierung_verworfen = False
                        _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = False

                        ' The current position is set to the last loaded point before
                        ' Neupunkt_hinzu is called with -1.
                        Position_aktuell = _Polarpunkte.Count - 1
                        Neupunkt_hinzu(-1, True, False, True, False)

                    Else
                        DetailView1.Focus()
                        DetailView1.SelectedItem = chkFreieStationierung
                        chkFreieStationierung.SetFocus()
                    End If
                End If
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Prüfen der Option 'fortgesetzte Messung':")

        End Try
    End Sub

#End Region

#Region " Auswahlhilfe "

    ''' <summary>
    ''' Opens the selection helper for the selected field. The helper is created once and reused,
    ''' and the field is remembered for the close handler. Each supported field chooses a list type.
    ''' Symbol code fields also get index 2 in topography mode 1 and 1 otherwise. Unsupported fields
    ''' reset the shown flag, so nothing is displayed.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()
        Try
            _Auswahlhilfe_angezeigt = False

            If Auswahlhilfe Is Nothing Then
                Auswahlhilfe = New ctrlAuswahlhilfe
            End If

            _Auswahlhilfe_Item = DetailView1.SelectedItem

            _Auswahlhilfe_angezeigt = True

            Dim Index As Integer = If(cmbTopografieModus.SelectedIndex = 1, 2, 1)

            If _Auswahlhilfe_Item Is txtABM Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, CStr(txtABM.Value), "Abmarkungsart")

            ElseIf _Auswahlhilfe_Item Is cmbOA Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")

            ElseIf _Auswahlhilfe_Item Is txtSY Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, Index, CStr(txtSY.Value), "Symbolcode")

            ElseIf _Auswahlhilfe_Item Is txtAbsteckung_SY Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtAbsteckung_SY, Me, Index, CStr(txtAbsteckung_SY.Value), "Symbolcode")

            ElseIf _Auswahlhilfe_Item Is txtGST Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, CStr(txtGST.Value), "Genauigkeit")

            ElseIf _Auswahlhilfe_Item Is txtKST Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, CStr(txtKST.Value), "Koord.-Status")

            ElseIf _Auswahlhilfe_Item Is txtDES Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, CStr(txtDES.Value), "Herkunft")

            ElseIf _Auswahlhilfe_Item Is txtReflektorhöhe Then
                ' Reflector heights and both kinds of exzentrum pass a string as fourth argument.
                ' The linear exzentrum fields pass "0" and the lateral ones "1" to the same
                ' Exzentren list type.
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Reflektorhöhen_bzw_Antennenhöhen, txtReflektorhöhe, Me, "0", CStr(txtReflektorhöhe.Value), "Reflektorhöhe")

            ElseIf _Auswahlhilfe_Item Is txtAbsteckung_RH Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Reflektorhöhen_bzw_Antennenhöhen, txtAbsteckung_RH, Me, "0", CStr(txtAbsteckung_RH.Value), "Reflektorhöhe")

            ElseIf _Auswahlhilfe_Item Is txtBemerkungZielpunkt OrElse
                    _Auswahlhilfe_Item Is txtAbsteckung_Bemerkung Then
                ' Both remark fields use a custom value list built from
                ' Bemerkungen_für_Auswahlhilfe_ermitteln instead of a predefined list type.
                Auswahlhilfe.init_eigene_Werteliste(Me, Bemerkungen_für_Auswahlhilfe_ermitteln(), CStr(_Auswahlhilfe_Item.Value), "Bemerkung", False, Nothing, Nothing, Nothing, "", "", "", "")

            ElseIf _Auswahlhilfe_Item Is txtLEH OrElse _Auswahlhilfe_Item Is txtLEH_Hochformat OrElse
                     _Auswahlhilfe_Item Is txtAbsteckung_LEH OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_LEH Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Exzentren, _Auswahlhilfe_Item, Me, "0", CStr(_Auswahlhilfe_Item.Value), "lineares Exzentrum")

            ElseIf _Auswahlhilfe_Item Is txtSE OrElse _Auswahlhilfe_Item Is txtSE_Hochformat OrElse
                    _Auswahlhilfe_Item Is txtAbsteckung_SE OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_SE Then
                Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Exzentren, _Auswahlhilfe_Item, Me, "1", CStr(_Auswahlhilfe_Item.Value), "seitliches Exzentrum")

            Else
                _Auswahlhilfe_angezeigt = False
            End If

            If _Auswahlhilfe_angezeigt Then
                Auswahlhilfe.Show()
                Auswahlhilfe.BringToFront()
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Auswahlhilfe!")
        End Try
    End Sub

    ''' <summary>
    ''' Values are written back only when the helper closed with OK. The branch is chosen by the
    ''' field remembered when it opened.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        Dim SY_Punkt As String
        Dim Code As String
        Dim Index As Integer
        Dim ID As String

        Try
            If Auswahlhilfe.DialogResult = DialogResult.OK Then
                If _Auswahlhilfe_Item Is txtABM Then
                    txtABM.Value = Auswahlhilfe.Gewählte_Kennung
                ElseIf _Auswahlhilfe_Item Is cmbOA Then
                    cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
                ElseIf _Auswahlhilfe_Item Is txtSY Then
                    txtSY.Value = Auswahlhilfe.Gewählte_Kennung
                    ' The display label of the chosen symbol is passed on, so the symbol code and
                    ' the remark of the current point can be matched.
                    SY_Punkt = Auswahlhilfe.Gewählte_Bezeichnung_aus_Anzeige(True)
                    Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, True, False, _Polarpunkte, Nothing, Position_aktuell, SY_Punkt)
                ElseIf _Auswahlhilfe_Item Is txtAbsteckung_SY Then
                    txtAbsteckung_SY.Value = Auswahlhilfe.Gewählte_Kennung
                    SY_Punkt = Auswahlhilfe.Gewählte_Bezeichnung_aus_Anzeige(True)
                    Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, True, False, _Polarpunkte, Nothing, Position_aktuell, SY_Punkt)
                ElseIf _Auswahlhilfe_Item Is txtGST Then
                    txtGST.Value = Auswahlhilfe.Gewählte_Kennung
                ElseIf _Auswahlhilfe_Item Is txtKST Then
                    txtKST.Value = Auswahlhilfe.Gewählte_Kennung
                ElseIf _Auswahlhilfe_Item Is txtDES Then
                    txtDES.Value = Auswahlhilfe.Gewählte_Kennung
                ElseIf _Auswahlhilfe_Item Is txtBemerkungZielpunkt OrElse
                         _Auswahlhilfe_Item Is txtAbsteckung_Bemerkung Then
                    ' A chosen remark is first checked against the AUTOGRAF template with the
                    ' matching symbol code. It then gets its field variables queried, and is
                    ' stored. The symbol-remark relation is refreshed in the opposite direction
                    ' from the symbol branches (False, True).
                    Code = Auswahlhilfe.Gewählte_Kennung
                    Bemerkung_AUTOGRAF_Vorlage_prüfen_und_ggf_ausführen(Code, If(_Auswahlhilfe_Item Is txtAbsteckung_Bemerkung, txtAbsteckung_SY.Value, txtSY.Value))
                    Eigenschaftsfeld_Variablen_abfragen(Code)
                    _Auswahlhilfe_Item.Value = Code
                    If _Auswahlhilfe_Item Is txtBemerkungZielpunkt Then
                        Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, False, True, _Polarpunkte, Nothing, Position_aktuell, Nothing)
                    Else
                        Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, False, True, _Polarpunkte, Nothing, Position_aktuell, Nothing)
                    End If
                ElseIf _Auswahlhilfe_Item Is txtReflektorhöhe OrElse
                        _Auswahlhilfe_Item Is txtAbsteckung_RH Then
                    ' The identifier is read from the global helper lists by the selected index.
                    ' Empty means 0, numeric text is converted, and other text only shows a
                    ' message and leaves the field unchanged.
                    Index = Auswahlhilfe.Gewählter_Index
                    ID = Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(9)(Index).Kennung.Trim
                    If IsNumeric(ID) OrElse ID = String.Empty Then
                        If ID = String.Empty Then
                            _Auswahlhilfe_Item.Value = 0
                        Else
                            _Auswahlhilfe_Item.Value = Convert.ToDouble(ID.Replace(".", ","))
                        End If
                    Else
                        Messagebox_mit_Standardbuttons_anzeigen("Im Feld 'Reflektorhöhe' sind nur numerische Werte zulässig!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    End If
                ElseIf _Auswahlhilfe_Item Is txtLEH OrElse _Auswahlhilfe_Item Is txtLEH_Hochformat OrElse
                        _Auswahlhilfe_Item Is txtAbsteckung_LEH OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_LEH OrElse
                        _Auswahlhilfe_Item Is txtSE OrElse _Auswahlhilfe_Item Is txtSE_Hochformat OrElse
                        _Auswahlhilfe_Item Is txtAbsteckung_SE OrElse _Auswahlhilfe_Item Is txtAchsabsteckung_SE Then
                    ' Unlike reflector heights, an empty or non-numeric exzentrum becomes 0
                    ' without any message.
                    ID = Auswahlhilfe.Gewählte_Kennung.Trim
                    If IsNumeric(ID) AndAlso ID <> String.Empty Then
                        _Auswahlhilfe_Item.Value = Convert.ToDouble(ID.Replace(".", ","))
                    Else
                        _Auswahlhilfe_Item.Value = 0
                    End If
                End If
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Verarbeitung des ausgewählten Wertes!")
        End Try

        ' Nachbereitung
        ' -------------
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        ' This part lies outside the Try, so it runs after Cancel and after errors too. It
        ' reselects and focuses the remembered field and clears the shown flag.
        If Not DetailView1.SelectedItem Is Nothing Then
            DetailView1.SelectedItem.SetFocus()
        End If
        DetailView1.Focus()
        _Auswahlhilfe_angezeigt = False
    End Sub

#End Region

End Class
