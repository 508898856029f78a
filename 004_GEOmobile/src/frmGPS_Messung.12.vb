' Handles stepping through, adding and deleting measured points on the form, tab changes, periodic
' GPS polling and a simulated receiver feed. The points are held in _GPS_Punkte, and
' Position_aktuell is the index of the displayed point. The add, left and right buttons write the
' displayed values back into the list before they change that index and redisplay. Leaving a tab
' goes through PageChanging, which can cancel the change or ask what to do with pending stakeout
' readings; PageChanged then sets button visibility and prepares the entered tab. A timer tick
' pulls NMEA data, updates the compass and sets GPS_Position_aktuell, while GPS_Dummymodus builds
' NMEA sentences from a text file and hands them to Daten_auswerten.
Imports MideVo_Controls

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Prüfe Linienerfassung Kombination.
    ''' </summary>
    Private Function Linienerfassung_prüfen() As Boolean
        ' Only topography mode index 1 (line capture) is checked; in any other mode the function
        ' returns True at once. The button captions are compared with the enum's string
        ' conversion, so the check depends on those captions matching the conversion exactly.
        If Me.cmbTopografieModus.SelectedIndex = 1 Then
            'Topografie-Modus: Linienerfassung
            If Me.cmdAGLinienfunktion.Text = Linienerfassung.Linienfunktion_to_String(Linienerfassung.eLinienfunktion.Linienende) AndAlso
               Me.cmdAGBogenfunktion.Text = Linienerfassung.Bogenfunktion_to_String(Linienerfassung.eBogenfunktion.Bogenanfang) Then
                Beep()
                Messagebox_mit_Standardbuttons_anzeigen("Bitte Linienfunktion prüfen:" & _
                                                        Environment.NewLine & Environment.NewLine & _
                                                        "Eine Kombination aus Linienende '" & Me.cmdAGLinienfunktion.Text & "' und Bogenanfang '" & _
                                                        Me.cmdAGBogenfunktion.Text & "' ist nicht möglich.", _
                                                        MessageBoxButtons.OK)

                ' Focus goes back to the line-function button so the user can change the forbidden
                ' combination. The add, left and right handlers stop on False.
                Me.cmdAGLinienfunktion.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Each check below either returns early or falls through. A new point is only appended at the
    ''' very end, after every check has passed and the displayed point has been stored.
    ''' </summary>
    Private Sub cmdHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        ' The limit is compared with the number of points already in the list. With a limit of 10
        ' and 10 points, a further add is refused.
        If Demomodus AndAlso _GPS_Punkte.Count >= Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & _
                                                    " Punkten je Berechnung in der Demoversion wurde erreicht!")
            Exit Sub
        End If

        ' The detail view values are refreshed first, so the point number check below reads the
        ' value the user has just entered.
        Aktualisiere_Detailview_Werte(True)

        'Hinweis ausgeben, wenn keine Punktnummer (PNR oder 0) eingegeben wurde
        If Me.txtPNR_N.Value Is Nothing OrElse _
            Me.txtPNR_N.Value.ToString.Trim = "0" OrElse _
            Me.txtPNR_N.Value.ToString.Trim = String.Empty Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.")
            Me.txtPNR_N.SetFocus()
            Exit Sub
        End If

        If Not Linienerfassung_prüfen() Then Exit Sub

        'Vorprüfung: Topografie-Modus: Wenn GPS-Messung vorhanden, dann sind X,Y > 0
        If Position_aktuell = _GPS_Punkte.Count - 1 AndAlso
            (_GPS_Punkte.Item(Position_aktuell).X_Koordinate_GPS = 0 OrElse
            _GPS_Punkte.Item(Position_aktuell).Y_Koordinate_GPS = 0) Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Der aktuelle Punkt hat noch keine Messwerte!")
            Me.txtPNR_N.SetFocus()
            Exit Sub
        End If

        ' A negative height does not block the add. The user can confirm it, and Cancel returns
        ' focus to the point number.
        If Position_aktuell = _GPS_Punkte.Count - 1 AndAlso
            _GPS_Punkte.Item(Position_aktuell).Z_Koordinate_GPS < 0 Then
            Beep()
            Dim Ergebnis = Messagebox_mit_Standardbuttons_anzeigen("Höhe < 0m!" & Environment.NewLine & Environment.NewLine & _
                                                    "Möchten Sie trotzdem fortfahren?", MessageBoxButtons.OKCancel, _
                                                    MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, _
                                                    MessageBoxDefaultButton.Button2)
            If Ergebnis = MsgBoxResult.Cancel Then
                Me.txtPNR_N.SetFocus()
                Exit Sub
            End If
        End If

        ' The save sound plays only for a fresh measurement at the end of the list, not when
        ' editing or revisiting an earlier point.
        If Not _Bearbeiten_Modus AndAlso Position_aktuell = _GPS_Punkte.Count - 1 Then
            Sound_abspielen(Midevo_Sound.Messung_gespeichert)
        End If

        ' The displayed point is written back into the list before any index change, so edits made
        ' on screen are not lost.
        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)

        ' In edit mode the user must explicitly agree to append. Any answer other than OK jumps to
        ' the last point and shows it instead.
        If _Bearbeiten_Modus Then
            Dim result = Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, _
                                                                 MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, _
                                                                 MessageBoxDefaultButton.Button2)

            'Nein, bitte NICHT.
            If result <> MsgBoxResult.Ok Then
                Position_aktuell = _GPS_Punkte.Count - 1
                Aktuellen_GPS_Punkt_anzeigen(False)
                Me.cmdHinzu.Focus()
                Exit Sub
            End If
        End If

        ' Even after all checks, a last point without X or Y is not followed by a new one. The
        ' view jumps to that point instead, so at most one unmeasured point sits at the end.
        If _GPS_Punkte.Item(_GPS_Punkte.Count - 1).X_Koordinate_GPS = 0 OrElse _
           _GPS_Punkte.Item(_GPS_Punkte.Count - 1).Y_Koordinate_GPS = 0 Then
            Position_aktuell = _GPS_Punkte.Count - 1
            Aktuellen_GPS_Punkt_anzeigen(False)
            Me.txtPNR_N.SetFocus()
            Exit Sub
        End If

        Neupunkt_hinzu(-1, False, False, True)
    End Sub

    ''' <summary>
    ''' Moves one point back. Like the other navigation steps, it is refused during a running
    ''' measurement or a forbidden line combination.
    ''' </summary>
    Private Sub cmdLinksNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        If Not Linienerfassung_prüfen() Then Exit Sub

        ' At index 0 nothing happens, and the displayed point is not stored either.
        If Position_aktuell > 0 Then
            Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)

            Position_aktuell -= 1

            Aktuellen_GPS_Punkt_anzeigen(False)
        End If

    End Sub

    Private Sub cmdRechtsNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        If Not Linienerfassung_prüfen() Then Exit Sub

        ' Moves forward only while a later point exists. On the last point the click does nothing.
        If Position_aktuell < _GPS_Punkte.Count - 1 Then
            Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)
            Position_aktuell += 1
            Aktuellen_GPS_Punkt_anzeigen(False)
        End If
    End Sub

    ''' <summary>
    ''' The point is only removed when the query function returns True. Its PNR and calculation step
    ''' ID are passed so the query can decide.
    ''' </summary>
    Private Sub cmdLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        Dim letzter_Punkt_der_Berechnung = Funktionen.Berechnung_Punkt_löschen_Abfrage(_GPS_Punkte.Item(Position_aktuell).PNR, _
                                                                                        _GPS_Punkte.Item(Position_aktuell).BerechnungsschrittID)

        If letzter_Punkt_der_Berechnung Then
            _GPS_Punkte.RemoveAt(Position_aktuell)
            ' The index steps back to the previous point. Example: deleting index 0 of three
            ' points gives -1, which is clamped to 0, so the old second point is shown.
            Position_aktuell -= 1
            If Position_aktuell < 0 Then Position_aktuell = 0

            ' An empty list is refilled with a new GPS_Punkt(0), so index 0 stays valid for the
            ' display and for the later Count - 1 accesses.
            If _GPS_Punkte.Count = 0 Then
                _GPS_Punkte.Add(New GPS_Punkt(0))
                Position_aktuell = 0
                Me.txtPNR_N.SetFocus()
            End If

            Aktuellen_GPS_Punkt_anzeigen(False)
        End If
    End Sub

    ''' <summary>
    ''' Runs before a tab switch. Setting e.Cancel keeps the current tab; the order is: edit-mode
    ''' lock, transformation check, pending stakeout prompt, antenna height setup.
    ''' </summary>
    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = True

        'Skizzenreiter verlassen: Messung abbrechen?
        If _Bearbeiten_Modus AndAlso e.OldPageIndex = 1 Then
            e.Cancel = True
            Exit Sub
        End If

        ' Leaving tab 0 applies a changed transformation set. This can close the form when the
        ' user chooses to re-evaluate.
        If e.OldPageIndex = 0 Then
            Transformationssatz_prüfen_und_ggf_laden()
        End If

        '---> Prüfung Achsabsteckung
        If e.OldPageIndex = 3 Then        'Achsabsteckung Reiter verlassen
            ' The flag blocks a nested run of this check while the selection dialog is open. It is
            ' cleared again after the Select Case, whatever the choice was.
            If _Achsabsteckung_Reiter_Verlassen_Prüfung_läuft Then Exit Sub
            _Achsabsteckung_Reiter_Verlassen_Prüfung_läuft = True

            ' The prompt only appears when a PNR was measured on this tab and GGA data is cached.
            ' PageChanged clears the PNR whenever tabs change, which switches the prompt off.
            If _zuletzt_gemessene_PNR_Achsabsteckung <> "" AndAlso _Messung_GGA.Count > 0 Then
                Dim Ergebnis As Integer

                Dim Meldung = "Meßwerte zu PNR " & _zuletzt_gemessene_PNR_Achsabsteckung & " vorhanden!"
                Dim Anzahl = 2
                Dim Auswahl(2) As String
                Auswahl(0) = "Meßwerte speichern"
                Auswahl(1) = "Meßwerte verwerfen"
                Auswahl(2) = "Abbrechen"

                Ergebnis = Messagebox_mit_Auswahlliste_anzeigen(Meldung, Anzahl, Auswahl, -1)
                Select Case Ergebnis
                    Case 0
                        'Achse übernehmen
                        Me.txtSG_Punkt_N.Value = _zuletzt_gemessene_PNR_Achsabsteckung
                        ' Saving writes the measured PNR into the target field and then transfers
                        ' the current axis stakeout to the target points.
                        Aktuelle_Achsabsteckung_zu_Zielpunkten_übertragen(True)
                    Case 1
                        ' Discarding only resets the slant-measurement flag. The cached NMEA data
                        ' is left as it is here.
                        _Schrägmessung_Achsabsteckung_durchgeführt = False
                    Case 2
                        e.Cancel = True 'bleib bitte noch mal auf diesem Reiter sitzen
                        Me.cmdSG_Übernehmen.Focus()
                    Case Else
                        'Nichts machen - Einfach verlassen
                End Select
            End If
            _Achsabsteckung_Reiter_Verlassen_Prüfung_läuft = False
        ElseIf e.OldPageIndex = 2 Then          'Absteckung Reiter verlassen
            ' This mirrors the axis stakeout block above for the stakeout tab (index 2), with its
            ' own re-entry flag and PNR.
            If _Absteckung_Reiter_Verlassen_Prüfung_läuft Then Exit Sub
            _Absteckung_Reiter_Verlassen_Prüfung_läuft = True

            If _zuletzt_gemessene_PNR_Absteckung <> "" AndAlso _Messung_GGA.Count > 0 Then
                Dim Ergebnis As Integer

                Dim Meldung = "Meßwerte zu PNR " & _zuletzt_gemessene_PNR_Absteckung & " vorhanden!"
                Dim Anzahl = 2
                Dim Auswahl(2) As String
                Auswahl(0) = "Meßwerte speichern"
                Auswahl(1) = "Meßwerte verwerfen"
                Auswahl(2) = "Abbrechen"

                Ergebnis = Messagebox_mit_Auswahlliste_anzeigen(Meldung, Anzahl, Auswahl, -1)
                Select Case Ergebnis
                    Case 0
                        'Absteckposition übernehmen
                        Me.txtPNR_Absteckung.Value = _zuletzt_gemessene_PNR_Absteckung
                        Aktuelle_Absteckung_zu_Zielpunkten_übertragen(True)
                    Case 1
                        _Schrägmessung_Absteckung_durchgeführt = False
                    Case 2
                        e.Cancel = True
                        Me.cmdAbsteckung_Übernehmen.Focus()
                    Case Else
                        'Nichts machen - Einfach verlassen
                End Select
            End If
            _Absteckung_Reiter_Verlassen_Prüfung_läuft = False
        End If

        ' The antenna height is only set up when the switch goes ahead. Tab 2 and tab 3 use their
        ' own height fields, and every other tab uses 0.
        If e.Cancel = False Then
            Select Case e.NewPageIndex
                Case 2
                    Schrägmessung_Antennenhöhe_initialisieren(CDbl(Me.txtAbsteckung_Antennenhöhe.Value))
                Case 3
                    Schrägmessung_Antennenhöhe_initialisieren(CDbl(Me.txtAchsabsteckung_Antennenhöhe.Value))
                Case Else
                    Schrägmessung_Antennenhöhe_initialisieren(0)
            End Select
        End If

        'Wird Skizzenreiter aufgerufen? --> Eingabefeld für Punktcode wird dann wieder angeboten
        If e.NewPageIndex = 1 Then
            ' The point code box can be used when the current point has GPS coordinates or the
            ' parameter allows a control point code. Otherwise a dummy control is shown in its
            ' place.
            Me.cmbPunktcode.Enabled = (Me._GPS_Punkte.Item(Me.Position_aktuell).GPS_Koordinaten_vorhanden OrElse Parameter.Punktcode_Kontrollpunkt_anbieten)
            Me.cmbPunktcode.Visible = Me.cmbPunktcode.Enabled
            Me.cmbPunktcode_Dummy.Visible = Not (Me.cmbPunktcode.Visible)
        End If
    End Sub

    ''' <summary>
    ''' Sichert den gewählten Transformationssatz für dieses Projekt - wenn es geänderte Messwerte gibt, 
    ''' fordert die Funktion zur Neuauswertung auf.
    ''' </summary>
    Private Sub Transformationssatz_prüfen_und_ggf_laden()
        ' The flag is only set by the two branches that change the set. The re-evaluation prompt
        ' below depends on it.
        Dim PROJEKT_geändert As Boolean = False
        If Me.cmbTransformationssatz.SelectedIndex >= 0 Then
            ' In edit mode the selection is ignored completely, so no setting changes.
            If _Bearbeiten_Modus Then Exit Sub

            ' Changes are only applied while a transformation set is loaded. Otherwise the
            ' selection has no effect here.
            If Transformationssatz_für_GPS IsNot Nothing Then

                ' Entry 0 of the list switches the transformation off and clears the stored
                ' parameter.
                If Me.cmbTransformationssatz.SelectedIndex = 0 Then
                    'Transformationssatz deaktivieren / löschen
                    Parameter.GPS_Transformationssatz = String.Empty
                    Transformationssatz_für_GPS = Nothing
                    PROJEKT_geändert = True

                    Transformationssatz_Auswahl_anzeigen(False)
                Else
                    ' The comparison ignores case and surrounding spaces, so reselecting the same
                    ' set with different spelling triggers no reload.
                    If Me.cmbTransformationssatz.Text.ToLower.Trim <> Parameter.GPS_Transformationssatz.ToLower.Trim Then
                        Parameter.GPS_Transformationssatz = Me.cmbTransformationssatz.Text

                        ' als Hintergrundobjekt für berechnen einladen
                        Transformationssatz_für_Projekt_initialisieren(Me.cmbTransformationssatz.Text)
                        PROJEKT_geändert = True
                    End If
                End If
            End If

            ' With one point or fewer nothing needs recalculating, so no prompt appears.
            If PROJEKT_geändert AndAlso _GPS_Punkte.Count > 1 Then
                Dim result = Messagebox_mit_Standardbuttons_anzeigen("Sie haben einen anderen Transformationssatz ausgewählt." & _
                                                                     Environment.NewLine & Environment.NewLine & _
                                                                     "Bitte werten Sie den Meßstapel neu aus, damit die Koordinaten für die vorhandenen" & _
                                                                     Environment.NewLine & "GPS-Punkte neu berechnet werden." & Environment.NewLine & Environment.NewLine & _
                                                        "Jetzt zur Neuauswertung springen?", _
                                                        MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, _
                                                        MessageBoxDefaultButton.Button2)

                If result = MsgBoxResult.Yes Then
                    ' Setting the jump flag before Close tells the caller of the form to go to
                    ' re-evaluation.
                    Springe_zu_Neuauswertung = True
                    Me.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after the switch. Button sets are shown per tab: 1 is the sketch, 2 stakeout, 3 axis
    ''' stakeout, 4 sky plot and 5 antenna test.
    ''' </summary>
    Private Sub DetailView1_PageChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        Dim withMessungsAuswahl = Me.DetailView1.Pages(1).IsCurrent 'Skizze
        Me.cmdHinzu.Visible = withMessungsAuswahl
        Me.cmdLinksNeu.Visible = withMessungsAuswahl
        Me.cmdLöschen.Visible = withMessungsAuswahl
        Me.cmdRechtsNeu.Visible = withMessungsAuswahl

        Me.cmdMessung_StartStop.Visible = withMessungsAuswahl
        ' The line, line-function, arc-function and dialog buttons only appear on the sketch tab
        ' in line capture mode (index 1).
        Me.cmdAGLinienarten.Visible = withMessungsAuswahl AndAlso Me.cmbTopografieModus.SelectedIndex = 1
        Me.cmdAGLinienfunktion.Visible = withMessungsAuswahl AndAlso Me.cmbTopografieModus.SelectedIndex = 1
        Me.cmdAGBogenfunktion.Visible = withMessungsAuswahl AndAlso Me.cmbTopografieModus.SelectedIndex = 1
        Me.cmdAGDialog.Visible = withMessungsAuswahl AndAlso Me.cmbTopografieModus.SelectedIndex = 1
        Me.lbTrenner1.Visible = withMessungsAuswahl
        Me.lbTrenner2.Visible = withMessungsAuswahl

        ' In portrait format the separators stay hidden, whatever tab is shown.
        If ist_Hochformat_Bildschirm() Then
            Me.lbTrenner1.Visible = False
            Me.lbTrenner2.Visible = False
        End If

        Me.XYZ_Koordinatenbutton_aktualisieren()

        '----- Antennenstandpunkt -------------------------------------
        Dim withSchrägmessung As Boolean = Me.DetailView1.Pages(3).IsCurrent
        Me.cmdMessung_StartStop_SG.Visible = withSchrägmessung
        Me.cmdSG_Übernehmen.Visible = withSchrägmessung
        Me.cmdSG_Abbrechen.Visible = withSchrägmessung
        Me.cmdAchse_Hinzu.Visible = withSchrägmessung
        Me.cmdAchse_Löschen.Visible = withSchrägmessung
        Me.cmdAchse_Maße.Visible = withSchrägmessung

        ' Clearing the PNR here stops the leave prompt in PageChanging until a new measurement
        ' sets it again.
        _zuletzt_gemessene_PNR_Achsabsteckung = "" 'Hinweise ausschalten, wenn Seite nicht sichtbar

        If withSchrägmessung Then
            ' If the last point already has coordinates, the next point gets the following number.
            ' Example: 3 points with the last one measured gives 4; with the last one unmeasured
            ' it gives 3.
            If _GPS_Punkte.Item(_GPS_Punkte.Count - 1).GPS_Koordinaten_vorhanden Then
                Me.HeaderAchsabsteckungPosition.Label = Neupunktposition_Buttontext(_GPS_Punkte.Count + 1, _GPS_Punkte.Count + 1)
            Else
                Me.HeaderAchsabsteckungPosition.Label = Neupunktposition_Buttontext(_GPS_Punkte.Count, _GPS_Punkte.Count)
            End If

            ' True resets only the cached NMEA data; no start/stop handler is called.
            Messung_Verwerfen(True)
            Achsabsteckung_Felder_vorbelegen()

            Me.txtSG_Punkt_A.SetFocus()
        End If

        '----- Absteckung -------------------------------------
        Dim withAbsteckung As Boolean = Me.DetailView1.Pages(2).IsCurrent

        Me.cmdMessung_StartStop_Absteckung.Visible = withAbsteckung
        Me.cmdAbsteckung_Abbrechen.Visible = withAbsteckung
        Me.cmdAbsteckung_Übernehmen.Visible = withAbsteckung
        Me.cmdAbsteckmodus.Visible = withAbsteckung
        Me.cmdPunktverschub.Visible = withAbsteckung

        _zuletzt_gemessene_PNR_Absteckung = "" 'Hinweis ausschalten, wenn Seite nicht sichtbar

        If withAbsteckung Then
            '--- Setzt Button "Punktverschub" zurück ---------
            Call initialisiere_Punktverschub()
            '-------------------------------------------------

            If _GPS_Punkte.Item(_GPS_Punkte.Count - 1).GPS_Koordinaten_vorhanden Then
                Me.HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_GPS_Punkte.Count + 1, _GPS_Punkte.Count + 1)
            Else
                Me.HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_GPS_Punkte.Count, _GPS_Punkte.Count)
            End If

            Absteckung_Differenzen_anzeigen(False)
            Messung_Verwerfen(True)
            ' The LostFocus handler is called directly with new event args, as if the field had
            ' lost focus. This happens before _Absteckpunkt_Lage is read below.
            txtPNR_Absteckung_LostFocus(Me.txtPNR_Absteckung, New Resco.Controls.DetailView.ItemEventArgs)
            Absteckung_Felder_vorbelegen()

            ' With a known stakeout position the user can start measuring at once. Otherwise the
            ' point number has to be entered first.
            If _Absteckpunkt_Lage IsNot Nothing Then
                Me.cmdMessung_StartStop_Absteckung.Focus()
            Else
                Me.txtPNR_Absteckung.SetFocus()
            End If
        End If

        Antenne_prüfe_Batterieanzeige()
        If DetailView1.Pages(0).IsCurrent Then
            Aktualisiere_GPS_Verbindungsstatus()
        End If

        ' The sky plot and antenna test list are plain controls outside the detail view, so their
        ' visibility is tied to tabs 4 and 5 by hand.
        Me.CtrlGpsSkyPlot1.Visible = DetailView1.Pages(4).IsCurrent
        Me.ListBox_Antennentest.Visible = DetailView1.Pages(5).IsCurrent
        If Me.ListBox_Antennentest.Visible = True Then Me.ListBox_Antennentest.BringToFront()
    End Sub

    ''' <summary>
    ''' Does nothing when no antenna is connected or the antenna does not use slant measurement.
    ''' </summary>
    Private Shared Sub Schrägmessung_Antennenhöhe_initialisieren(ByVal Antennenhöhe As Double)
        If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Verwendet_Schrägmessung Then
            GPS_Antenne.Schrägmessung_initialisiere_Antennenhöhe(Antennenhöhe)
        End If
    End Sub

    ''' <summary>
    ''' False clears the three difference texts and hides the result items in both layouts. True
    ''' only shows the three direction pictures and leaves the texts as they are.
    ''' </summary>
    Private Sub Absteckung_Differenzen_anzeigen(ByVal anzeigen As Boolean)
        If anzeigen = False Then
            Me.HeaderAbsteckungDL.Text = ""
            Me.HeaderAbsteckungDQ.Text = ""
            Me.HeaderAbsteckungDZ.Text = ""
            Me.ItemAbsteckung_Ergebnis_dS.Visible = False
            Me.ItemAbsteckung_Ergebnis_dZ.Visible = False
            ItemAbsteckung_Ergebnis_dS_Hochformat.Visible = False
            ItemAbsteckung_Ergebnis_dZ_Hochformat.Visible = False
        End If

        Me.HeaderAbsteckungDLPic.Visible = anzeigen
        Me.HeaderAbsteckungDQPic.Visible = anzeigen
        Me.HeaderAbsteckungDZPic.Visible = anzeigen
    End Sub

    ''' <summary>
    ''' Clears all cached NMEA sentence lists and the satellite count. The slant-measurement flag is
    ''' reset only for the stakeout tab or the axis stakeout tab.
    ''' </summary>
    Private Sub Messung_Verwerfen(Optional ByVal nur_Cache_zurücksetzen As Boolean = False)
        _Messung_GGQ.Clear()
        _Messung_LLQ.Clear()
        _Messung_GGA.Clear()
        _Messung_GSA.Clear()
        _Messung_GST.Clear()
        _Messung_SV = 0

        If DetailView1.CurrentPageIndex = 2 Then                'Absteckmessung im Gange?
            _Schrägmessung_Absteckung_durchgeführt = False
        ElseIf DetailView1.CurrentPageIndex = 3 Then            'Achsabsteckung im Gange
            _Schrägmessung_Achsabsteckung_durchgeführt = False
        End If

        If nur_Cache_zurücksetzen = False Then
            ' Unless only the cache is reset, the current tab's start/stop handler is called. Tab
            ' 1 uses the topography handler, tab 2 the stakeout handler and every other tab the
            ' slant-measurement handler.
            If DetailView1.CurrentPageIndex = 1 Then                'Topografiemessung im Gange?
                Call cmdMessung_StartStop_Click(Nothing, New System.EventArgs)
                cmdMessung_StartStop.Focus()
            ElseIf DetailView1.CurrentPageIndex = 2 Then            'Absteckmessung im Gange?
                Call cmdMessung_StartStop_Absteckung_Click(Nothing, New System.EventArgs)
                cmdMessung_StartStop_Absteckung.Focus()
            Else
                Call cmdMessung_StartStop_SG_Click(Nothing, New System.EventArgs)
                cmdMessung_StartStop_SG.Focus()
            End If
        End If
    End Sub

    Private Sub tmr_GPS_Daten_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_GPS_Daten.Tick
        ' The timer is stopped while the tick runs so a slow pass cannot overlap the next tick. It
        ' is restarted on the last line.
        Me.tmr_GPS_Daten.Enabled = False

        'Alle 60sec cache aufräumen und Stopuhr aktualisieren - zur Vermeidung von Ressourcenausfall durch Speicherfehler
        If Not _Speicher_aufräumen.IsRunning Then _Speicher_aufräumen.Start()
        ' The stopwatch starts lazily. Reset also stops it, so the next tick starts it again and a
        ' new interval begins.
        If _Speicher_aufräumen.ElapsedMilliseconds >= _Speicher_aufräumen_Intervall Then
            _Speicher_aufräumen.Reset()
            Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(_GPS_Daten, 3, True)
            GC_Release(50, 50)
        End If

        GPS_NMEA_Daten_holen()

        ' The compass only updates on devices that support it, and only when stakeout values are
        ' determined by north.
        If Softlock.Geräteinformationen.unterstützt_Kompass AndAlso _
                Absteckwerte_Bestimmungsart = Absteckwerte_mögliche_Bestimmungsarten.Nord Then
            Kompass_aktualisieren(Kompassrichtung())
        End If

        ' Position aktualisieren
        Dim position = ermittle_Koordinaten_zu_aktueller_Position(Antennenhöhe_für_Koordinatenkorrektur())

        ' A position with X or Y equal to 0 counts as no fix, and GPS_Position_aktuell becomes
        ' Nothing.
        If Not position.X = 0 AndAlso Not position.Y = 0 Then
            GPS_Position_aktuell = position
        Else
            GPS_Position_aktuell = Nothing
        End If

        Me.tmr_GPS_Daten.Enabled = True
    End Sub

    ''' <summary>
    ''' Reads the INI switch once; Nothing means it has not been read yet. Only the value "1" turns
    ''' on the simulated feed.
    ''' </summary>
    Private Function GPS_Dummymodus() As Boolean
        If _GPS_Dummymodus Is Nothing Then
            _GPS_Dummymodus = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_DummyModus)
        End If

        If _GPS_Dummymodus = "1" Then
            If _GPS_Dummymodus_Daten Is Nothing Then
                'Textdatei einlesen
                _GPS_Dummymodus_Daten = Textdatei_einlesen(System.IO.Path.Combine(ProgrammPfad, "GPSDummy.txt"))
            End If
            ' An empty file yields False. An index past the end wraps back to the first line.
            If _GPS_Dummymodus_Daten.Count > 0 Then
                If GPS_Dummymodus_Index > _GPS_Dummymodus_Daten.Count - 1 Then GPS_Dummymodus_Index = 0
                Dim Dummy = _GPS_Dummymodus_Daten.Item(GPS_Dummymodus_Index)
                Dim Liste = New List(Of String)
                Dim zufallszahl As Random
                Dim Lagehöhengenauigkeit As String
                Dim rechts As Double, hoch As Double
                Dim Höhe As String, B As Double, L As Double

                'Koordinaten aus der Zeile extrahieren
                Dim Koordinaten_liste = Dummy.Split(CChar(";"))
                ' Each line must hold exactly three semicolon-separated values: east, north and
                ' height. A bad line advances the index and returns False for this call.
                If Koordinaten_liste.Length <> 3 Then
                    'Nur für den Fall des Falles - Nullpunkt reset
                    GPS_Dummymodus_Index += 1
                    Return False
                Else
                    'die Antenne passt zur Dummydatei
                    If GPS_Antenne Is Nothing OrElse GPS_Antenne.Antennentyp <> Global.NorbeTia.GPS.GPS_Antenne_Basis.mögliche_Antennentypen.SOUTH_S82V Then
                        GPS_Antenne = New Global.NorbeTia.GPS.GPS_South_S82V     'Dummy
                    End If

                    ' The hour comes from the current time shifted back 2 hours in daylight saving
                    ' time and 1 otherwise; minutes and seconds come from Now. Example: 14:05:09
                    ' in summer gives "120509.00".
                    Dim Zeitstempel = Now.AddHours(-If(Now.IsDaylightSavingTime, 2, 1)).Hour    'Zeitzone nach unten verschieben, damit kein "Gestern" entsteht
                    Dim Stunde = Zeitstempel.ToString.PadLeft(2, CChar("0"))
                    Dim Minuten = Now.Minute.ToString.PadLeft(2, CChar("0"))
                    Dim Sekunden = Now.Second.ToString.PadLeft(2, CChar("0"))
                    Dim Zeit = Stunde & Minuten & Sekunden & ".00"
                    'Ostwert
                    rechts = CDbl(Koordinaten_liste(0).Replace(".", ","))
                    'Nordwert
                    hoch = CDbl(Koordinaten_liste(1).Replace(".", ","))
                    'Höhe
                    Höhe = (CDbl(Koordinaten_liste(2).Replace(".", ",")) + GPS_Antenne.Höhenoffset).ToString.Replace(",", ".")
                    'Gen. A-priori Sigma 0
                    zufallszahl = New Random(Now.Millisecond)
                    ' Random.Next(5, 9) returns 5 to 8, so the value is one of "0.005" to "0.008".
                    Lagehöhengenauigkeit = "0.00" & zufallszahl.Next(5, 9)
                    'WGS84 ermitteln
                    Koordinatentransformation_UTM_Geografisch(rechts, hoch, B, L)
                    Dim Breite = Global.NorbeTia.GPS.Funktionen.Breite_FromDouble(B).Replace(",", ".")
                    Dim Länge = Global.NorbeTia.GPS.Funktionen.Länge_FromDouble(L).Replace(",", ".")

                    Dim GGA = "$GPGGA," & Zeit & "," & Breite & ",N," & Länge & ",E,4,13,0.8," & Höhe & ",M,0.000,M,2.0,0112*"
                    Dim GST = "$GNGST," & Zeit & ",0.001,0.009,0.006,20.4," & Lagehöhengenauigkeit & ",0.009,0.016*"
                    Liste.Add("$GNGSA,A,3,1,6,19,11,22,32,3,,,,,,1.6,0.8,1.4*1B") 'GPS
                    Liste.Add("$GNGSA,A,3,68,76,69,84,85,83,,,,,,,1.6,0.8,1.4*2C") 'GLONASS
                    ' The GGA and GST texts end in "*", and GetNMEAChecksum supplies the checksum
                    ' that completes each sentence.
                    Liste.Add(GGA & Global.NorbeTia.GPS.Funktionen.GetNMEAChecksum(GGA))
                    Liste.Add(GST & Global.NorbeTia.GPS.Funktionen.GetNMEAChecksum(GST))
                    Liste.Add("$GPGSV,4,1,14,1,32,268,46,3,50,159,51,6,37,146,48,16,3,186,*7E")
                    Liste.Add("$GPGSV,4,2,14,19,81,192,52,22,53,072,50,32,20,205,42,11,48,276,50*78")
                    Liste.Add("$GLGSV,4,3,14,83,43,117,51,68,54,051,51,76,14,350,40,69,58,172,52*60")
                    Liste.Add("$GLGSV,4,4,14,84,75,336,46,85,24,310,47*60")

                    ' The built list goes to Daten_auswerten, and the status display is refreshed
                    ' afterwards.
                    Daten_auswerten(Liste)
                    GPS_Status_anzeigen()

                    Return True
                End If                ' Daten vorhanden
            End If                ' Datensätze vorhanden
        End If                ' gesamt

        Return False
    End Function
End Class
