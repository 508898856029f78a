' Rebuilds the polar-point calculation form from a stored Berechnung so it can be re-evaluated.
' Initialisiere_Berechnung reads the calculation's steps from the database.
' Lese_Berechnungsschritt_Ausgangswerte fills the station controls from the initial-values step,
' and Lese_Berechnungsschritt_Polarpunkt turns each target step into a Polarpunkt in _Polarpunkte.
' In manual mode the method then recomputes silently and stays in edit mode. In automatic mode it
' first checks the station and tie points through choice dialogs, recomputes, and leaves edit mode
' at the label weiter. The flags _Bearbeiten_Modus, _Bearbeiten_Automatikmodus and
' _Nicht_Speichern are shared with the Nicht_Speichern property, which combines them to report
' when results must not be saved.
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.DetailView
Imports Resco.Controls.OutlookControls
Imports MideVo_Controls

Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Platforminformation

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    'wird verwendet um die Transformationseinstellungen wieder an frmTransformationsparameter zu übergeben

    'Wird dateingabemäßig nur mehr eingegeben, wenn _Seite1_dirty = True ist (egal, ob die Daten wirklich rückübernommen werden, also gespeichert werden)

    'Wird dateingabemäßig nur mehr eingegeben, wenn _Seite1_dirty = True ist 
    'und wenn die Daten wirklich rückübernommen werden (also gespeichert werden)

    'Wenn bei Neuberechnung aus der Liste Achsen anlegen(nach dem Berechnen der Achse) dieses Formular aufgerufen wird, dann keine Infomeldung ausgeben.

    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Automatik As Boolean, ByVal Default_LST As String, _
                                        ByVal Default_HST As String, ByVal Default_optionale_LSTs As List(Of String), ByRef Infos_Ausgeben As Boolean)
        ' Every exception is shown through Fehlerdialog and not rethrown, so the caller gets no
        ' error signal. In that case the ByRef Infos_Ausgeben is left untouched, because it is
        ' only written near the end of the automatic path.
        Try
            Me.Neuauswertung_wurde_abgebrochen = False

            ' Edit-mode flags for the whole run. _Bearbeiten_Automatik_mit_Info is True only when
            ' Automatik and the caller's Infos_Ausgeben are both True; for example,
            ' Automatik=False with Infos_Ausgeben=True gives False.
            _Bearbeiten_Modus = True
            _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
            _mittlere_Orientierung_verworfen = False
            _Bearbeiten_Automatikmodus = Automatik
            _Bearbeiten_Automatik_mit_Info = If(Automatik, Infos_Ausgeben, False)
            ' Bei Neuauswertung Editierbare Eingabefelder mit gelbem Hintergruund
            Me.DetailView1.BackgroundImage = Globale_Objekte.Image_Korrekturmodus

            ' The wait-cursor state is captured before Leeren resets the fields, so the cursor can
            ' be switched back on afterwards if it was showing before.
            Dim Bildschirmsanduhr_eingeschaltet As Boolean = Cursor.Current Is Cursors.WaitCursor

            ' The point-code combobox is extended with the optional codes for the Ziele_erfassen
            ' step type before the fields are reset and the stored codes are displayed.
            Combobox_optionale_Punktcodes_ergänzen(Me.cmbPunktcode, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen, 1)

            Leeren(True, 0)
            If Bildschirmsanduhr_eingeschaltet Then Funktionen.Cursor_Waitcursor()

            ' Points from any previous calculation are discarded and their capacity released. The
            ' computed-point counter and the last mean orientation start again from zero, so
            ' nothing carries over into this re-evaluation.
            _Polarpunkte.Clear()
            _Polarpunkte.TrimExcess()
            Me.Anzahl_Punkte_berechnet = 0
            _letzte_mittlere_Orientierung = 0

            ' The abort flag is also reset on the transformation form, so an abort from an earlier
            ' run is not reported again.
            If Not myfrmTransformation Is Nothing Then
                myfrmTransformation.Neuauswertung_wurde_abgebrochen = False
            End If

            ' The axis combobox is cleared and repopulated only while _Achsabsteckung_Achsen is
            ' Nothing; once it is set, later calls skip this step.
            If _Achsabsteckung_Achsen Is Nothing Then
                Me.cmbAchse.Clear()
                Funktionen.Achsabsteckung_Achsen_auflisten(Me.cmbAchse, _Achsabsteckung_Achsen)
            End If

            ' The default statuses must be stored before the steps are read, because both
            ' Lese_Berechnungsschritt_Polarpunkt and the empty-list fallback below build their
            ' Polarpunkt from them.
            _Default_LST = Default_LST
            _Default_HST = Default_HST

            ' The steps are processed in the order the database returns them. The initial-values
            ' step fills the station controls, and each target step becomes one Polarpunkt
            ' appended to _Polarpunkte in that same order.
            Dim Schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
            For x = 0 To Schritte.Count - 1
                If Schritte(x).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                    ' The flag is raised only around reading the initial values, so that the
                    ' station-number handler called inside does no station check while fields are
                    ' filled programmatically.
                    _Neuauswertung_keine_Meldung_ausgeben = True 'keine Standpunktprüfung durchführen
                    Me.Lese_Berechnungsschritt_Ausgangswerte(Schritte(x))
                    _Neuauswertung_keine_Meldung_ausgeben = False
                    Me.chkFortgesetzteMessung.Checked = Schritte(x).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Fortgesetzte_Messung)

                    ' If several initial-values steps exist, the last one read wins. The dirty
                    ' flags are cleared because filling the controls here is not a user change.
                    _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
                    _Berechnung_Ausgangswerte = Schritte(x)
                    Me._Seite1_dirty = False
                    _Seite1_dirty_und_neu_berechnen = False

                ElseIf Schritte(x).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then

                    ' A target step that fails to parse still yields a Polarpunkt with default
                    ' values, so the list always gets one entry per target step.
                    Dim Polarpunkt_Ziel As Polarpunkt = Lese_Berechnungsschritt_Polarpunkt(Schritte(x))
                    _Polarpunkte.Add(Polarpunkt_Ziel)
                    Select Case Polarpunkt_Ziel.Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                             Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            'Anschlusspunkte müssen bei freier Stationierung auch in den Paßpunktlisten zur Restklaffenverteilung benötigt werden, auch wenn diese nicht berechnet werden (Altpunkte).
                            _letzte_Paßpunkte_freie_Stationierung.Add(Polarpunkt_Ziel)
                    End Select
                End If
            Next

            ' The current position is set to the last point; for example, three targets give
            ' position 2. With no targets, one blank point with the default statuses is added, so
            ' the form always has a current point to show.
            If _Polarpunkte.Count > 0 Then
                Position_aktuell = _Polarpunkte.Count - 1
            Else
                _Polarpunkte.Add(New Polarpunkt(_Default_LST, _Default_HST, 0))
                Position_aktuell = 0
            End If

            Aktuellen_Polarpunkt_anzeigen(False)

            ' While _Nicht_Speichern is True, the Nicht_Speichern property reports True for the
            ' whole recompute block, whatever the other flags say.
            _Nicht_Speichern = True
            ' In manual mode the automatic flags are set temporarily, so the recompute runs
            ' without info messages. Free stationing recomputes through Berechnen with the
            ' transformation display suppressed; otherwise only the mean orientation is
            ' recomputed. Afterwards the flags are restored to the values set at the start.
            If Automatik = False Then
                _Bearbeiten_Automatikmodus = True
                _mittlere_Orientierung_verworfen = False
                _Bearbeiten_Automatik_mit_Info = False

                If chkFreieStationierung.Checked Then
                    'Trafoanzeige gesondert anzeigen
                    _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = True
                    Berechnen(False)
                    _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = False
                Else
                    Berechne_mittlere_Orientierung()
                End If
                _Bearbeiten_Automatikmodus = Automatik
                _mittlere_Orientierung_verworfen = False
                _Bearbeiten_Automatik_mit_Info = If(Automatik, Infos_Ausgeben, False)
            End If
            _Nicht_Speichern = False

            ' Only the automatic path validates, recomputes all points and leaves edit mode at
            ' weiter. In manual mode the form stays in edit mode with _Berechnung_zum_Bearbeiten
            ' still set.
            If Automatik Then 'die folgenden Ausgaben wurde bereits bei der Neuauswertung der Wertedefinition ausgegeben
                'Prüfung Standpunkt(Automatik)
                If chkFreieStationierung.Checked = False Then
                    ' The station number comes from the first initial-values step, not from the
                    ' text field. If there is no such step, the number stays empty and the lookup
                    ' below fails.
                    Dim Standpunkt_die_Nr As String = String.Empty
                    For x = 0 To Schritte.Count - 1
                        If Schritte(x).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                            Standpunkt_die_Nr = Schritte(x).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            Exit For
                        End If
                    Next

                    Dim Standpunkt As Punkt = Ermittle_Punkt_zu_PNR(Standpunkt_die_Nr, -1)
                    If Not Standpunkt Is Nothing Then
                        'Kontrolle- und Istpunkt ermitteln
                        Dim Kontroll_Lagekoordinaten As Lage = Nothing
                        Dim Kontroll_Höhekoordinaten As Lage = Nothing
                        ' txtPNR_1.Tag holds the ALT flag set while the initial values were read.
                        ' When Tag is True, ALT coordinates go into Kontroll_Lagekoordinaten and
                        ' NEU coordinates into Kontroll_Höhekoordinaten; when it is False, they
                        ' are swapped. So Kontroll_Lagekoordinaten always holds the requested kind
                        ' and Kontroll_Höhekoordinaten the other kind, despite its name.
                        If txtPNR_1.Tag Then
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Standpunkt, Kontroll_Lagekoordinaten, Nothing, "", "", True, True, False)
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Standpunkt, Kontroll_Höhekoordinaten, Nothing, "", "", True, True, False)
                        Else
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Standpunkt, Kontroll_Höhekoordinaten, Nothing, "", "", True, True, False)
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Standpunkt, Kontroll_Lagekoordinaten, Nothing, "", "", True, True, False)
                        End If
                        ' The requested kind is missing but the other kind exists. Choice 0 writes
                        ' the inverted ALT flag into the initial-values step, saves it and flips
                        ' Tag, and the run then continues with the remaining checks and the
                        ' recompute. Choice 1 skips the recompute, and any other result aborts.
                        If Kontroll_Lagekoordinaten Is Nothing Then
                            If Not Kontroll_Höhekoordinaten Is Nothing Then
                                Dim Meldung As String = "Standpunkt " & Standpunkt_die_Nr & " ist nicht als " & If(CBool(txtPNR_1.Tag), "ALT-Punkt", "NEU-Punkt") & " vorhanden!"
                                Dim Optionen_PrüfungStandpunktIstAlt() As String = {If(CBool(txtPNR_1.Tag), "zukünftig NEU-Punkt verwenden", "zukünftig ALT-Punkt verwenden"), "Berechnung überspringen", "Neuauswertung abbrechen"}
                                Dim Resultat_PrüfungStandpunktIstAlt As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 1, Optionen_PrüfungStandpunktIstAlt, 2)
                                If Resultat_PrüfungStandpunktIstAlt = 0 Then
                                    For x = 0 To Schritte.Count - 1
                                        If Schritte(x).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                                            Schritte(x).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CStr(Not txtPNR_1.Tag))
                                            Schritte(x).Speichern(Nothing)
                                            txtPNR_1.Tag = Not txtPNR_1.Tag
                                            Exit For
                                        End If
                                    Next
                                ElseIf Resultat_PrüfungStandpunktIstAlt = 1 Then
                                    GoTo weiter
                                Else
                                    Me.Neuauswertung_wurde_abgebrochen = True
                                    GoTo weiter
                                End If
                            Else
                                'Standpunkt weder als ALT- noch als NEU-Punkt vorhanden
                                Dim Meldung As String = "Standpunkt " & Standpunkt_die_Nr & " ist nicht als " & If(CBool(txtPNR_1.Tag), "ALT-Punkt", "NEU-Punkt") & " vorhanden!"
                                Dim Optionen_PrüfungStandpunktIstAlt() As String = {"Berechnung überspringen", "Neuauswertung abbrechen"}
                                Dim Resultat_PrüfungStandpunktIstAlt As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 0, Optionen_PrüfungStandpunktIstAlt, 1)
                                If Resultat_PrüfungStandpunktIstAlt <> 1 Then
                                Else
                                    Me.Neuauswertung_wurde_abgebrochen = True
                                End If
                                GoTo weiter
                            End If
                        Else 'ist alles ok
                        End If
                    Else 'standpunkt_die_nr ist nicht vorhanden
                        ' No point exists for the station number. As above, both choices skip the
                        ' recompute, and only choice 1 sets the abort flag.
                        Dim Meldung As String = "Standpunkt " & Standpunkt_die_Nr & " ist nicht vorhanden!"
                        Dim Optionen_PrüfungStandpunktIstAlt() As String = {"Berechnung überspringen", "Neuauswertung abbrechen"}
                        Dim Resultat_PrüfungStandpunktIstAlt As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 0, Optionen_PrüfungStandpunktIstAlt, 1)
                        If Resultat_PrüfungStandpunktIstAlt <> 1 Then
                        Else
                            Me.Neuauswertung_wurde_abgebrochen = True
                        End If
                        GoTo weiter
                    End If
                End If
                If chkFreieStationierung.Checked Then
                    ' With free stationing, an empty station number or "0" counts as missing and
                    ' is handled by the same skip-or-abort dialog.
                    If txtPNR_1.Value = String.Empty OrElse txtPNR_1.Value = "0" Then
                        Dim Meldung As String = "Keine Standpunktnummer angegeben!"
                        Dim Optionen_PrüfungStandpunktIstAlt() As String = {"Berechnung überspringen", "Neuauswertung abbrechen"}
                        Dim Resultat_PrüfungStandpunktIstAlt As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 0, Optionen_PrüfungStandpunktIstAlt, 1)
                        If Resultat_PrüfungStandpunktIstAlt <> 1 Then
                        Else
                            Me.Neuauswertung_wurde_abgebrochen = True
                        End If
                        GoTo weiter
                    End If
                End If

                'Prüfung: Paßpunkte
                If als_örtlichen_Standpunkt_berechnen_Prüfung() = False Then
                    For x = 0 To _Polarpunkte.Count - 1
                        Select Case _Polarpunkte(x).Punktcode_SelectedIndex
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                                Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                If _Polarpunkte(x).PNR <> "" AndAlso _Polarpunkte(x).PNR <> "0" AndAlso _Polarpunkte(x).Messdaten_SRZ_vorhanden Then
                                    ' A height-only tie point is not looked up when
                                    ' HP_aus_Bemerkung returns a value other than Double.MinValue
                                    ' from its remark.
                                    If _Polarpunkte(x).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z AndAlso _
                                            Not Funktionen.HP_aus_Bemerkung(_Polarpunkte(x).Bemerkung) = Double.MinValue Then
                                    Else
                                        ' A missing tie point offers to continue (0) or abort (1).
                                        ' Continuing leaves that point in the list for the
                                        ' recompute.
                                        Dim Paßpunkte_Kontrollpunkt As Punkt = Ermittle_Punkt_zu_PNR(_Polarpunkte(x).PNR, -1)
                                        If Paßpunkte_Kontrollpunkt Is Nothing Then
                                            Dim Meldung As String = "Anschlusspunkt " & _Polarpunkte(x).PNR & " ist nicht vorhanden!"
                                            Dim Optionen_Anschlusspunkt_fehlt() As String = {"Fortsetzen", "Neuauswertung abbrechen"}
                                            Dim Resultat_Anschlusspunkt_fehlt As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 0, Optionen_Anschlusspunkt_fehlt, 1)
                                            If Resultat_Anschlusspunkt_fehlt <> 1 Then
                                            Else
                                                Me.Neuauswertung_wurde_abgebrochen = True
                                                GoTo weiter
                                            End If
                                        Else
                                            ' The coordinate kind named by the point's ALT flag is
                                            ' tried first, then the other kind. This tells apart a
                                            ' point that has no position at all from one that only
                                            ' has the wrong kind.
                                            Dim Kontrollpunkt_Koordinaten As Lage = Nothing
                                            If _Polarpunkte(x).Ziel_ALT_Koordinaten = False Then
                                                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Paßpunkte_Kontrollpunkt, Kontrollpunkt_Koordinaten, Nothing, "", "", True, True, False)
                                            Else
                                                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Paßpunkte_Kontrollpunkt, Kontrollpunkt_Koordinaten, Nothing, "", "", True, True, False)
                                            End If
                                            If Kontrollpunkt_Koordinaten Is Nothing Then
                                                If _Polarpunkte(x).Ziel_ALT_Koordinaten = True Then
                                                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Paßpunkte_Kontrollpunkt, Kontrollpunkt_Koordinaten, Nothing, "", "", True, True, False)
                                                Else
                                                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Paßpunkte_Kontrollpunkt, Kontrollpunkt_Koordinaten, Nothing, "", "", True, True, False)
                                                End If
                                                If Kontrollpunkt_Koordinaten Is Nothing Then
                                                    'Anschlusspunkt hat weder eine ALT- noch eine NEU-Lage
                                                    Dim Meldung As String = "Anschlusspunkt " & _Polarpunkte(x).PNR & " hat keine passende " & If(_Polarpunkte(x).Ziel_ALT_Koordinaten = True, "ALT-", "NEU-") & "Lage!"
                                                    Dim Optionen_Anschlusspunkt_keineLage() As String = {"Fortsetzen", "Neuauswertung abbrechen"}
                                                    Dim Resultat_Anschlusspunkt_keineLage As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 0, Optionen_Anschlusspunkt_keineLage, 1)
                                                    If Resultat_Anschlusspunkt_keineLage = 1 Then
                                                        Me.Neuauswertung_wurde_abgebrochen = True
                                                        GoTo weiter
                                                    End If
                                                Else
                                                    'Anschlusspunkt wird als Neu- oder Altpunkt benötigt, der zugehörige ALT- bzw-Neupunkt ist jedoch vorhanden
                                                    Dim Meldung As String = "Anschlusspunkt " & _Polarpunkte(x).PNR & " hat keine passende " & If(_Polarpunkte(x).Ziel_ALT_Koordinaten = True, "ALT-", "NEU-") & "Lage!"
                                                    ' Choice 0 reloads this target's own step by
                                                    ' BerechnungsschrittID, saves the inverted ALT flag
                                                    ' and flips the in-memory flag, so the recompute
                                                    ' below already uses the other kind. Choice 1
                                                    ' continues unchanged, and choice 2 aborts.
                                                    Dim Optionen_Anschlusspunkt_falscheLageVorhanden() As String = {If(_Polarpunkte(x).Ziel_ALT_Koordinaten = True, "zukünftig Neupunkt verwenden", "zukünftig Altpunkt verwenden"), "Fortsetzen", "Neuauswertung abbrechen"}
                                                    Dim Resultat_Anschlusspunkt_falscheLageVorhanden As Integer = Messagebox_mit_Auswahlliste_anzeigen(Meldung, 1, Optionen_Anschlusspunkt_falscheLageVorhanden, 2)
                                                    If Resultat_Anschlusspunkt_falscheLageVorhanden = 2 Then
                                                        Me.Neuauswertung_wurde_abgebrochen = True
                                                        GoTo weiter
                                                    ElseIf Resultat_Anschlusspunkt_falscheLageVorhanden = 0 Then
                                                        Dim Schritt As Berechnungsschritt = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_einzeln(_Polarpunkte(x).BerechnungsschrittID)
                                                        Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CStr(Not _Polarpunkte(x).Ziel_ALT_Koordinaten))
                                                        Schritt.Speichern(Nothing)
                                                        _Polarpunkte(x).Ziel_ALT_Koordinaten = Not _Polarpunkte(x).Ziel_ALT_Koordinaten
                                                    End If
                                                End If
                                            Else
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    Next
                End If
                ' The target page is shown and focus is put on the add button before all points
                ' are recomputed. With free stationing the computed-point counter is raised by one
                ' first.
                Me.DetailView1.CurrentPageIndex = 1
                Me.cmdHinzu.Focus()
                If Me.chkFreieStationierung.Checked Then Anzahl_Punkte_berechnet += 1
                Punkte_neu_berechnen(False)
' Reached after a normal recompute and after every skip or abort. An abort is signalled only
' through Neuauswertung_wurde_abgebrochen; a skip leaves it False.
weiter:
                _Berechnung_zum_Bearbeiten = Nothing
                _Berechnung_Ausgangswerte = Nothing
                _Bearbeiten_Modus = False
                _Bearbeiten_Automatikmodus = False
                _mittlere_Orientierung_verworfen = False

                ' Bei Neuauswertung Editierbare Eingabefelder-Farbe wiederherstellen
                Me.DetailView1.BackgroundImage = Nothing

                ' The current info flag is handed back to the caller through the ByRef parameter,
                ' then cleared, so it does not leak into the next run.
                Infos_Ausgeben = _Bearbeiten_Automatik_mit_Info
                _Bearbeiten_Automatik_mit_Info = False
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Initialisieren der Berechnung!")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True while _Nicht_Speichern is set. Otherwise it is True only in edit mode outside
    ''' automatic mode: editing with automatic mode off gives True, editing with automatic mode on
    ''' gives False, and not editing gives False. And evaluates both operands, which is harmless for
    ''' these Boolean fields.
    ''' </summary>
    Private ReadOnly Property Nicht_Speichern As Boolean
        Get
            If _Nicht_Speichern = True Then Return True
            Return _Bearbeiten_Modus And Not _Bearbeiten_Automatikmodus
        End Get
    End Property

    ''' <summary>
    ''' Copies the initial-values step into the station controls and the transformation fields. The
    ''' topography mode index is 1 when the flag is set and 0 otherwise.
    ''' </summary>
    Private Sub Lese_Berechnungsschritt_Ausgangswerte(ByRef Schritt As Berechnungsschritt)
        Try
            Me.cmbTopografieModus.SelectedIndex = If(Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Topographie), 1, 0)
            Me.chkFreieStationierung.Checked = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.freie_Stationierung_Flag)
            'dirty wird (entgegen der frm.Ausgangswerte) nicht gesetzt

            Me.txtPNR_1.Value = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
            ' The ALT/NEU check runs on the step before PNR1_istAltpunkt is read, so Tag gets
            ' whatever value the step holds after the check.
            Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR1, Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
            Me.txtPNR_1.Tag = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
            ' The focus-lost handler is called directly so the station-number field is processed
            ' as if the user had left it. During Initialisiere_Berechnung the no-message flag is
            ' raised around this call.
            Me.txtPNR_1_LostFocus(Me.txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)

            Me.txtBeobachter.Value = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Beobachter)
            Me.txtBemerkungStandpunkt.Value = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)

            Me.chkMitHöhenberechnung.Checked = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.mit_Höhenberechnung_Flag)
            Me.txtInstrumentenhöhe.Value = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Instrumentenhöhe)
            Me.txtStandpunkthöhe.Value = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Standpunkthöhe)

            'Restklaffenverteilung
            _Trafo_Maßstab = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Maßstab)
            _Trafo_Restklaffen_verteilen = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Restklaffen_verteilen)
            _Trafo_PNR_Liste_Ursprung = String_zu_Generic_List(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste), ",")
            _Trafo_PNR_Liste_Ziel = String_zu_Generic_List(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste), ",")
            _Trafo_PNR_Liste_Aktiv = String_zu_Generic_List(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste), ",")
        Catch ex As Exception
            ' On error the remaining fields keep their previous values and the method returns
            ' normally, so Initialisiere_Berechnung goes on with the next step.
            Funktionen.Fehlerdialog(ex, "Fehler beim Lesen der Ausgangswerte der Berechnung!")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Polarpunkt from a target step and returns it even after an error.
    ''' </summary>
    Private Function Lese_Berechnungsschritt_Polarpunkt(ByRef Schritt As Berechnungsschritt) As Polarpunkt
        ' The point is created with the default statuses before the Try, so a step that fails
        ' midway still returns a partly filled point instead of Nothing.
        Dim Polarpunkt_Ziel As Polarpunkt = New Polarpunkt(_Default_LST, _Default_HST, 0)

        Try
            Polarpunkt_Ziel.PNR = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
            ' CInt throws on a non-numeric stored index. The catch then leaves every later field
            ' at its constructor value.
            Polarpunkt_Ziel.Punktcode_SelectedIndex = CInt(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
            Polarpunkt_Ziel.ABM = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
            Polarpunkt_Ziel.DES = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
            Polarpunkt_Ziel.GST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
            Polarpunkt_Ziel.KST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
            Polarpunkt_Ziel.LST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus)
            Polarpunkt_Ziel.HST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.HST_Höhenstatus)
            Polarpunkt_Ziel.Bemerkung = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)
            Polarpunkt_Ziel.Reflektorhöhe = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Reflektorhöhe)
            Polarpunkt_Ziel.Messdaten.S = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Strecke)
            Polarpunkt_Ziel.Messdaten.R = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Richtung)
            Polarpunkt_Ziel.Messdaten.Z = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Zenit)
            Polarpunkt_Ziel.Messdaten.S2 = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Strecke2)
            Polarpunkt_Ziel.Messdaten.R2 = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Richtung2)
            Polarpunkt_Ziel.Messdaten.Z2 = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Zenit2)
            Polarpunkt_Ziel.OA = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
            ' The combobox index is derived from the stored OA value rather than read from the
            ' step.
            Polarpunkt_Ziel.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Polarpunkt_Ziel.OA)
            Polarpunkt_Ziel.SY = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
            Polarpunkt_Ziel.Messung_Prismenkonstante = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Prismenkonstante)
            Polarpunkt_Ziel.Messung_PPM = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.PPM)
            Polarpunkt_Ziel.Messung_Datum = Schritt.hole_Wert_Date(Berechnungsschritt.mögliche_Eigenschaften.Datum)
            Polarpunkt_Ziel.Messung_Prismenname = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Prismenbezeichnung)

            ' Stored coordinates are read only for the tie-point codes; all other targets keep
            ' their constructor coordinates.
            Select Case Polarpunkt_Ziel.Punktcode_SelectedIndex
                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    Polarpunkt_Ziel.X_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate)
                    Polarpunkt_Ziel.Y_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate)
                    Polarpunkt_Ziel.Z_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate)
            End Select

            'Wenn beim Anschlusspunkt Nrd nicht durchzumessen ist, in Altd, dann wird für das Ziel wie bei der Standpunktsbehandlung das Altdlagekennzeichnungsflag herangezogen wird.
            Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(Schritt, Berechnungsschritt.mögliche_Eigenschaften.PNR1, Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
            ' The ALT flag is read after the ALT/NEU check has run on this step, the same order
            ' used for the station.
            Polarpunkt_Ziel.Ziel_ALT_Koordinaten = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)

            Dim Linie As String = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie)
            Dim Seitlich As String = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)
            ' The eccentricities are converted only when their stored text is non-empty; otherwise
            ' the measurement data keeps its default. Text that cannot be converted to Double
            ' throws and ends up in the catch.
            If Linie <> "" Then Polarpunkt_Ziel.Messdaten.Exz_Lin = CType(Linie, Double)
            If Seitlich <> "" Then Polarpunkt_Ziel.Messdaten.Exz_Seit = CType(Seitlich, Double)
            Polarpunkt_Ziel.Linienerfassungen = Linienerfassung.FromXMLString(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen))

            Polarpunkt_Ziel.Foto_Dateinamen = Foto_Dateinamen_aus_Berechnungsschritt_ermitteln(Schritt)
            ' The step ID is kept so the tie-point check can reload and save exactly this step
            ' when the ALT flag is switched.
            Polarpunkt_Ziel.BerechnungsschrittID = Schritt.ID
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Lesen der Werte eines Polarpunktes der Berechnung!")
        End Try

        Return Polarpunkt_Ziel
    End Function

End Class
