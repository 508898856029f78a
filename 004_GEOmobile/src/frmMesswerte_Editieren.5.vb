' Re-evaluates the measurement stack selected in the combo box. It first collects the numbers of
' the points the stack's calculations will produce. It then deletes those points' current-status
' positions and heights from the global point store inside one database transaction. Next it
' replays every active calculation through Berechnung_Bearbeiten. Progress arrives through the
' global NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert event, and the reported total is the
' difference in non-old position counts before and after the run. Orth_KP_Berechnung replays an
' orthogonal small-point calculation. It shares the abort and skip flags, the counters, chkAusgabe
' and _KP_Berechnung with the re-evaluation loop.
Partial Public Class frmMesswerte_Editieren

    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' ermittelt welche neuen Punkte in einer Berechnung berechnet werden sollen (aber noch nicht entspr. Meßstapel)
    ''' </summary>
    ''' <param name="B">Berechnung</param>
    ''' <returns>Liste der Punktnummern</returns>
    ''' <remarks></remarks>
    Private Function Neu_zu_berechnende_Punkte_in_Berechnung(ByVal B As Berechnung) As Generic.List(Of String)
        ' Numbers are added in first-seen order, and every Add is guarded by Contains, so the list
        ' never holds a number twice. Calculation types not named in the Select below return an
        ' empty list.
        Dim Liste_der_Neu_zu_berechnenden_Punkte As New Generic.List(Of String)
        ' The steps are read fresh from the database for this calculation's ID, in stored order.
        Dim Liste_Berechnungsschritte As Generic.List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(B.ID)

        Select Case B.Typ

            ' For these calculation types each step is judged on its own. The five ordinary step
            ' types count when their point code index reads "0". Target-capture steps count when
            ' their code is Neubestimmung or Kanalprisma.
            Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung, Berechnung.Typdefinitionen.Bogenschnitt, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt, Berechnung.Typdefinitionen.Kreis_Geradenschnitt, Berechnung.Typdefinitionen.GPS_erfassen, Berechnung.Typdefinitionen.Ziele_erfassen

                For j = 0 To Liste_Berechnungsschritte.Count - 1
                    Dim PunktBerechnen As Boolean = False
                    Select Case Liste_Berechnungsschritte(j).Typ
                        Case Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung, Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt, Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen
                            If Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then
                                PunktBerechnen = True
                            End If
                        Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte
                            ' Ziele_erfassen_Ausgangswerte shares the Case with Ziele_erfassen,
                            ' but this check excludes it, so starting-value steps never add a
                            ' point.
                            If Liste_Berechnungsschritte(j).Typ <> Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                                ' Unlike the string compare above, this branch converts the stored
                                ' value to the point code enum before testing it.
                                Select Case CType(Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index), Berechnungsschritt.mögliche_Punktcodes)
                                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung, Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                                        PunktBerechnen = True
                                End Select
                            End If
                    End Select
                    If PunktBerechnen Then
                        ' The new point's number comes from the step's first point number, PNR1.
                        Dim Punktnummer As String = Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        If Not Liste_der_Neu_zu_berechnenden_Punkte.Contains(Punktnummer) Then Liste_der_Neu_zu_berechnenden_Punkte.Add(Punktnummer)
                    End If
                Next

            Case Berechnung.Typdefinitionen.Kreisbogenberechnung 'Kreisbogen berechnen und abstecken
                For j = 0 To Liste_Berechnungsschritte.Count - 1
                    If Liste_Berechnungsschritte(j).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung Then
                        If Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then
                            ' The arc generates a run of consecutive numbers rather than storing
                            ' one per step. The count comes from a separate database-driven helper
                            ' keyed by the calculation ID.
                            Dim AnzahlAuszugebenderPunkte As Integer = Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung(B.ID)
                            ' The start number is always taken from the first step (index 0), not
                            ' from step j. The dot is swapped for a comma before ToDecimal, which
                            ' parses with the current culture, so this relies on a comma decimal
                            ' separator.
                            Dim Startpunkt As Decimal = System.Convert.ToDecimal(Liste_Berechnungsschritte(0).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1).Replace(".", ","))
                            For m = 0 To AnzahlAuszugebenderPunkte - 1
                                ' Decimal keeps its scale, so a start of "100.5" and a count of 3
                                ' yields "100.5", "101.5" and "102.5". A start of "100" yields
                                ' "100", "101" and "102". Another qualifying arc step repeats the
                                ' same range, which the Contains check absorbs.
                                Dim NeuePunktnummer As String = (Startpunkt + m).ToString.Replace(",", ".")
                                If Not Liste_der_Neu_zu_berechnenden_Punkte.Contains(NeuePunktnummer) Then Liste_der_Neu_zu_berechnenden_Punkte.Add(NeuePunktnummer)
                            Next
                        End If
                    End If
                Next

            Case Berechnung.Typdefinitionen.Transformation 'Transformation 
                For j = 0 To Liste_Berechnungsschritte.Count - 1
                    If Liste_Berechnungsschritte(j).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation Then
                        If Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index) = "0" Then
                            Dim pnr2 As String = Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                            ' The property value is converted implicitly to Integer. 0 selects a
                            ' single point (PNR2 only), and any other value selects a number
                            ' range.
                            Dim EinzelpunktoderPunktgruppe As Integer = Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe)

                            If EinzelpunktoderPunktgruppe = 0 Then 'Einzelpunkt
                                If Not Liste_der_Neu_zu_berechnenden_Punkte.Contains(pnr2) Then Liste_der_Neu_zu_berechnenden_Punkte.Add(pnr2)
                            Else 'Punktgruppe
                                ' For a point group, the full range from PNR1 to PNR2 is expanded
                                ' by Nummernliste_anhand_Bereich and merged without duplicates.
                                Dim pnr1 As String = Liste_Berechnungsschritte(j).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                                'Ermittlung der Punktnummern (inkl. Bereich von pnr1 bis pnr2)
                                Dim Liste_der_Punktnummern As Generic.List(Of String) = Nummernliste_anhand_Bereich(pnr1, pnr2, True, Nothing, False)
                                For x = 0 To Liste_der_Punktnummern.Count - 1
                                    If Not Liste_der_Neu_zu_berechnenden_Punkte.Contains(Liste_der_Punktnummern(x)) Then Liste_der_Neu_zu_berechnenden_Punkte.Add(Liste_der_Punktnummern(x))
                                Next
                            End If
                        End If
                    End If
                Next
        End Select
        Return Liste_der_Neu_zu_berechnenden_Punkte
    End Function

    Private Sub cmdNeuAuswerten_DV_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeuAuswerten_DV.Clicked
        ' Re-entry guard: a second click while a run is active does nothing.
        If _Neuauswertung_läuft Then Exit Sub
        Dim stpw As New Diagnostics.Stopwatch()
        stpw.Start()
        Try

            ' All run-wide state is reset here, because the progress handler, the calculation
            ' methods and the final report all read these fields.
            _Neuauswertung_läuft = True
            _Neuauswertung_Abbruch = False
            _Anzahl_Punkte_berechnet = 0
            Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet = 0
            _Update_Zähler = 0
            _Fehler_Log.Clear()
            _Fehler_Log.TrimExcess()

            'lade alle Berechnungen 
            Dim Liste_Berechnungen(cmbMessstapel.Items.Count - 1) As Generic.List(Of Berechnung)
            ' The array has one slot per combo item, but only the slot whose item equals the combo
            ' text gets filled. The other slots stay Nothing, and the replay loop below uses the
            ' same test to pick the same slot.
            For i = 0 To cmbMessstapel.Items.Count - 1
                If Not cmbMessstapel.Text = cmbMessstapel.Items(i) Then Continue For
                Dim Meßstapelindex As String = Meßstapelindex_aus_Dateiname_ermitteln(cmbMessstapel.Items(i))
                Dim Liste_Berechn As Generic.List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(Meßstapelindex)
                Liste_Berechnungen(i) = Liste_Berechn
            Next
            ' The form stays disabled for the whole run, so the user cannot change the selection
            ' or the options mid-evaluation.
            Me.Enabled = False
            Cursor_Waitcursor()
            ' The averaging option is written to the global parameters before any calculation
            ' runs, so the calculations read the current checkbox state.
            Globale_Objekte.Parameter.Vorwahl_Auswertung_MittelungPunktcodes = If(chkMittelung_Punktcodes.Checked, "1", "0")

            'zu rechnende Punkte eingrenzen
            Dim Neu_zu_berechnende_Punkte As New Generic.List(Of String)
            ' The same list is passed in here and then decides, below, which points get cleared
            ' before recalculation.
            Dim Anzahl_Punkte As Integer = Anzahl_zu_berechnende_Neupunkte_bei_Neuauswertung(Liste_Berechnungen, Neu_zu_berechnende_Punkte)
            ' Above 500 points the user must confirm. Cancel is the default button.
            If Anzahl_Punkte > 500 Then
                Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Bei der Neuauswertung werden mehr als 500 Punkte berechnet," & Environment.NewLine & "dies kann u.U. einen Moment dauern." & Environment.NewLine & Environment.NewLine & "Neuauswertung jetzt durchführen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                If Antwort <> vbOK Then
                    ' On cancel the guard flag is reset here, because Exit Sub leaves before the
                    ' cleanup at the end of the method. Toggling Enabled from False to True
                    ' re-enables the form.
                    _Neuauswertung_läuft = False
                    Me.Enabled = False
                    Me.Enabled = True
                    Cursor_Default()
                    Exit Sub
                End If
            End If
            ' With 50 points or fewer the progress bar advances on every event. Above that,
            ' Neuauswertung_aktualisiere_Fortschritt batches the updates in steps of 5.
            _Update_immer_aktualisieren = Anzahl_Punkte <= 50

            'Progressbar initialisieren
            _ctrlBitteWarten.Starten(Me, Anzahl_Punkte, "Bitte warten...", "bereinige Punktspeicher", False, False)

            'bereinige Punktspeicher, entferne zu ändernde Lagen/Höhen
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
            ' Finally commits the transaction even if the clearing throws, so the transaction is
            ' never left open.
            Try
            If Globale_Objekte.Punkte.Count > 0 Then
                ' The loop runs backwards so that RemoveAt on the current index does not shift the
                ' points not yet visited.
                For i = Globale_Objekte.Punkte.Count - 1 To 0 Step -1
                    If Neu_zu_berechnende_Punkte.Contains(Globale_Objekte.Punkte(i).Punktnummer) Then
                        If Globale_Objekte.Punkte(i).Lagen.Count > 0 Then
                            For j = Globale_Objekte.Punkte(i).Lagen.Count - 1 To 0 Step -1
                                With Globale_Objekte.Punkte(i).Lagen(j)
                                    ' Only positions carrying the configured current status LST,
                                    ' and not marked as old, are deleted. Positions with any other
                                    ' status survive the re-evaluation.
                                    If Not .ist_Alt_Lage AndAlso .Lagestatus = Globale_Objekte.Parameter.LST Then '.ist_Alt_Lage sollte nicht vorkommen, nur wenn unverhofft Punkte doppelt vorliegen
                                        .Löschen()
                                        Globale_Objekte.Punkte(i).Lagen.RemoveAt(j)
                                    End If
                                End With
                            Next
                        End If
                        ' Example: a point with one LST position and one position of another
                        ' status keeps the second. Then only its HST heights are removed. A point
                        ' left with no positions is deleted entirely, heights included.
                        If Globale_Objekte.Punkte(i).Lagen.Count = 0 Then 'wenn es gar keine Lagen gibt, wurde der Punkt nicht in einem Messstapel definiert, sondern nur im Vorfeld angelegt
                            Globale_Objekte.Punkte(i).Löschen()
                            Globale_Objekte.Punkte.RemoveAt(i)
                        Else
                            ' Heights are cleared only for points that still have positions. The
                            ' same status rule applies with HST.
                            If Globale_Objekte.Punkte(i).Höhen.Count > 0 Then
                                For j = Globale_Objekte.Punkte(i).Höhen.Count - 1 To 0 Step -1
                                    With Globale_Objekte.Punkte(i).Höhen(j)
                                        If Not .ist_Alt_Höhe AndAlso .Höhenstatus = Globale_Objekte.Parameter.HST Then '.ist_Alt_Höhe sollte nicht vorkommen, nur wenn unverhofft Punkte doppelt vorliegen
                                            .Löschen()
                                            Globale_Objekte.Punkte(i).Höhen.RemoveAt(j)
                                        End If
                                    End With
                                Next
                            End If
                        End If
                    End If
                Next
            End If
            Finally
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
            End Try

            'Besonderheit GPS:
            If Globale_Objekte.myfrmGPSMessung IsNot Nothing Then
                ' The GPS form's averaged coordinates per point number are reset, so GPS
                ' calculations start from scratch.
                Globale_Objekte.myfrmGPSMessung.PNR_gemittelte_Koordinaten_zurücksetzen()
            End If

            GC_Release(200, 50)

            'Anzahl berechnete Punkte (vor Neuauswertung) ermitteln
            Dim Anzahl_alte_Punkte As Integer = 0
            ' This counts non-old positions, not points, after the clearing. A point with two
            ' current positions adds 2. The same measure is taken again after the run at 218.
            For i = 0 To Globale_Objekte.Punkte.Count - 1
                With Globale_Objekte.Punkte(i)
                    For j = 0 To .Lagen.Count - 1
                        If .Lagen(j).ist_Alt_Lage Then Continue For
                        Anzahl_alte_Punkte += 1
                    Next
                End With
            Next

            'Starte Neuauswertung 
            If Globale_Objekte.myfrmTransformation IsNot Nothing Then Globale_Objekte.myfrmTransformation.Neuauswertung_wurde_abgebrochen = False
            If Globale_Objekte.myfrmGPSMessung IsNot Nothing Then Globale_Objekte.myfrmGPSMessung.Neuauswertung_wurde_abgebrochen = False
            If Globale_Objekte.myfrmPolarPunktBerechnung IsNot Nothing Then Globale_Objekte.myfrmPolarPunktBerechnung.Neuauswertung_wurde_abgebrochen = False
            ' The handler is attached only for the duration of the replay and is removed again at
            ' 213.
            AddHandler Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert, AddressOf Neuauswertung_aktualisiere_Fortschritt

            For i = 0 To cmbMessstapel.Items.Count - 1
                If Not cmbMessstapel.Text = cmbMessstapel.Items(i) Then Continue For
                ' The index counts every calculation except Dateibeginn entries, inactive ones
                ' included, so it stays aligned with the stack's numbering.
                _Aktuelle_Berechnung_Index = 0
                _Aktueller_Meßstapelname = cmbMessstapel.Items(i)
                Dim L As Generic.List(Of Berechnung) = Liste_Berechnungen(i)
                For Each B As Berechnung In L
                    If B.Typ <> Berechnung.Typdefinitionen.Dateibeginn Then
                        _Aktuelle_Berechnung_Index += 1
                        If B.Aktiv Then
                            ' The file number is shown with two digits: a Datei value of 7 appears
                            ' as ".M07". DoEvents lets the label repaint before the long
                            ' calculation blocks the UI thread.
                            _ctrlBitteWarten.itmInfotext.Label = Berechnungstyp_zu_String(B.Typ) & " (.M" & System.Convert.ToInt32(B.Datei).ToString("00") & ")"
                            System.Windows.Forms.Application.DoEvents()
                            Try
                                ' The skip flag is per calculation. Calculation code such as
                                ' Orth_KP_Berechnung sets it when starting points are missing.
                                _Berechnung_überspringen = False
                                Berechnung_Bearbeiten(B, True, False)
                                ' Aborts raised inside the transformation, GPS or polar forms are
                                ' taken over into this run's abort flag.
                                If Globale_Objekte.myfrmTransformation IsNot Nothing AndAlso Globale_Objekte.myfrmTransformation.Neuauswertung_wurde_abgebrochen Then _Neuauswertung_Abbruch = True
                                If Globale_Objekte.myfrmGPSMessung IsNot Nothing AndAlso Globale_Objekte.myfrmGPSMessung.Neuauswertung_wurde_abgebrochen Then _Neuauswertung_Abbruch = True
                                If Globale_Objekte.myfrmPolarPunktBerechnung IsNot Nothing AndAlso Globale_Objekte.myfrmPolarPunktBerechnung.Neuauswertung_wurde_abgebrochen Then _Neuauswertung_Abbruch = True
                            Catch exc As Exception
                                ' An exception in one calculation is shown to the user and stops
                                ' the whole re-evaluation rather than continuing with the next
                                ' one.
                                Fehlerdialog(exc, "Fehler bei der Auswertung des Meßstapels .M" & System.Convert.ToInt32(B.Datei).ToString("00") & ":")
                                _Neuauswertung_Abbruch = True
                            End Try
                        End If
                    End If
                    ' Exit For leaves only the calculation loop. The outer loop then finds no
                    ' further item matching the combo text.
                    If _Neuauswertung_Abbruch Then Exit For
                Next
            Next

            ' On success the bar is pushed to its end, covering any batched steps not yet
            ' reported. After an abort the bar stays where it stopped.
            If Not _Neuauswertung_Abbruch Then _ctrlBitteWarten.PerformStep(_ctrlBitteWarten.ProgressBar1.Maximum) 'beendet den Fortschrittsbalken (muss vorher nicht auf Maximum stehen)
            RemoveHandler Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet_geändert, AddressOf Neuauswertung_aktualisiere_Fortschritt

            'Log-Protokoll erstellen
            If _Fehler_Log.Count <= 0 Then Tabelle_aufbauen(-1)

            Dim Anzahl_all_Punkte As Integer = 0
            For i = 0 To Globale_Objekte.Punkte.Count - 1
                With Globale_Objekte.Punkte(i)
                    For j = 0 To .Lagen.Count - 1
                        If .Lagen(j).ist_Alt_Lage Then Continue For
                        Anzahl_all_Punkte += 1
                    Next
                End With
            Next
            ' Example: 120 current positions before and 150 after gives 30. The counter
            ' incremented inside the calculations is overwritten by this value.
            _Anzahl_Punkte_berechnet = Anzahl_all_Punkte - Anzahl_alte_Punkte 'Differenz (Punkte_nach_Neuausw. - Punkte_vor_Neuausw. = Neu_berechnete_Punkte)
            ' The difference is clamped at zero, so the message never reports a negative count.
            If _Anzahl_Punkte_berechnet < 0 Then _Anzahl_Punkte_berechnet = 0

            _ctrlBitteWarten.Stoppen()
            Me.Enabled = False : Me.Enabled = True
            Cursor_Default()
            stpw.Stop()
            If Not _Neuauswertung_Abbruch Then
                ' The notice closes itself after 3000 ms and uses the singular for exactly one
                ' point.
                Hinweis_mit_Timeout_anzeigen(CStr(_Anzahl_Punkte_berechnet) & If(_Anzahl_Punkte_berechnet = 1, " Punkt ", " Punkte ") & "berechnet", 3000, ctrlHinweis_mit_Timeout.Icon.OK, True, False)
            Else
                Hinweis_mit_Timeout_anzeigen("Neuauswertung abgebrochen! " & Environment.NewLine & CStr(_Anzahl_Punkte_berechnet) & If(_Anzahl_Punkte_berechnet = 1, " Punkt ", " Punkte ") & "berechnet", 3000, ctrlHinweis_mit_Timeout.Icon.Fehler, True, False)
            End If

            GC_Release(100, 25) 'Fehlerhäufung bei Neuauswertung von großen Meßstapeln

            If _Fehler_Log.Count > 0 Then Log_anzeigen()

        Catch ex As Exception
            ' The UI is restored here as well, because an exception skips the normal teardown
            ' above.
            _ctrlBitteWarten.Stoppen()
            Me.Enabled = False : Me.Enabled = True
            Cursor_Default()
            Fehlerdialog(ex, "Fehler bei der Neuauswertung!")
        End Try
        ' Reached after success, abort or exception (but not after a cancelled confirmation), so
        ' the guard flag is always released and focus returns to the button.
        _Neuauswertung_läuft = False
        DetailView1.SelectedItem = cmdNeuAuswerten_DV
        DetailView1.Focus()
        cmdNeuAuswerten_DV.SetFocus()

    End Sub

    Private Sub Neuauswertung_aktualisiere_Fortschritt()
        ' Example for the batched mode: after 12 events the bar has moved 10 steps, 5 at a time.
        ' The remaining 2 are covered by the final PerformStep at 212.
        If _Update_immer_aktualisieren Then
            Me._ctrlBitteWarten.PerformStep(1)
        Else
            _Update_Zähler += 1
            If _Update_Zähler >= 5 Then
                Me._ctrlBitteWarten.PerformStep(_Update_Zähler)
                _Update_Zähler = 0
            End If
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Closing the form is the only action of the OK button.
        Me.Close()
    End Sub

    Private Sub Orth_KP_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung)
        ' The steps are processed in stored order. Each point step uses the starting values of the
        ' most recent starting-value step before it.
        Dim Liste_Berechnungsschritte As Generic.List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        'Initialisierungen
        Dim Anzahl_Ausgangspunkte As Integer = 1
        ' With Anzahl_Ausgangspunkte = 1 these arrays have upper bound 1, giving two slots: index
        ' 0 for the start point and index 1 for the end point.
        Dim Ausgangspunkte(Anzahl_Ausgangspunkte) As String 'Punktnummer
        Dim AP(Anzahl_Ausgangspunkte) As Punkt
        Dim AL(Anzahl_Ausgangspunkte) As Lage
        Dim AH(Anzahl_Ausgangspunkte) As Höhe
        Dim Mass_A_seitl As Double = 0
        Dim Mass_A As Double = 0
        Dim Mass_E_seitl As Double = 0
        Dim Lin, Seit As Double
        Dim Mass_E As Double = 0
        ' This is passed to Ausgangspunkte_ermitteln together with the starting points. Later it
        ' serves as the accuracy level for new points that have none of their own.
        Dim Max_ALKIS_Genauigkeitsstufe As String = ""

        'DB: BEGIN
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        ' Everything written for this calculation happens in one transaction, committed in Finally
        ' even if a step throws.
        Try

        'Durchläuft die Berechnungsschritte
        If Liste_Berechnungsschritte.Count > 0 Then
            For BS = 0 To Liste_Berechnungsschritte.Count - 1
                If Liste_Berechnungsschritte(BS).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte Then
                    Ausgangspunkte_ermitteln(Anzahl_Ausgangspunkte, Liste_Berechnungsschritte(BS), Ausgangspunkte, AP, AL, AH, Max_ALKIS_Genauigkeitsstufe, True)
                    ' Abort or skip ends the whole step loop, so no later point of this
                    ' calculation is computed once a starting point is missing.
                    If _Neuauswertung_Abbruch Then Exit For
                    If _Berechnung_überspringen Then Exit For 'die Berechnung kann nur weitergehen, wenn alle Ausgangspunkte vorliegen

                    'Werte Kleinpunktberechnung ermitteln
                    Mass_A = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass)
                    Mass_A_seitl = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass_seitlich)
                    Mass_E = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass)
                    Mass_E_seitl = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass_seitlich)

                    ' With output enabled, the base line is computed once with zero line and
                    ' offset. This shows the measured end distance, the allowed tolerance derived
                    ' from the computed distance, and the actual deviation.
                    If chkAusgabe.Checked Then
                        Try
                            Rechnen_Kleinpunktberechnung(AP(0), AP(1), AL(0), AH(0), AL(1), AH(1), Mass_A_seitl, Mass_A, Mass_E_seitl, Mass_E, 0, 0)
                            Dim gerEM As String = _KP_Berechnung.EndmaßGer.Strecke.ToString("0.000")
                            Dim Fehlerspanne As String = Fehlergrenzen.ermittle_Fehlergrenze(_KP_Berechnung.StreckeGer.Strecke, Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert).ToString("0.###")
                            ' The deviation is the measured end distance minus PEX. If the
                            ' subtraction leaves the distance unchanged, as when PEX is 0, it is
                            ' shown as 0.000 instead of repeating the distance.
                            Dim ISTEM As Double = _KP_Berechnung.EndmaßGer.Strecke - _KP_Berechnung.PEX : If ISTEM = _KP_Berechnung.EndmaßGer.Strecke Then ISTEM = 0
                            Dim Differenz As String = ISTEM.ToString("0.000")
                            Dim E As String = "orthogonale Kleinpunktberechnung" & Environment.NewLine & AP(0).Punktnummer & " - " & AP(1).Punktnummer & Environment.NewLine & Environment.NewLine _
                                                              & "AMass: " & Mass_A.ToString("0.###") & " / seitl.: " & Mass_A_seitl.ToString("0.###") & Environment.NewLine _
                                                              & "EMass: " & Mass_E.ToString("0.###") & " / seitl.: " & Mass_E_seitl.ToString("0.###") & Environment.NewLine & Environment.NewLine _
                                                              & "gerEM: " & gerEM & Environment.NewLine & Environment.NewLine _
                                                              & "ΔsErl: " & Fehlerspanne & " / ΔsIst: " & Differenz
                            ' Answer 0 is plain OK. Any other answer unchecks chkAusgabe, which
                            ' silences the prompts for all remaining steps and calculations of the
                            ' run.
                            Dim Antwort As Integer = Messagebox_mit_Auswahlliste_anzeigen(E, 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                            If Antwort <> 0 Then chkAusgabe.Checked = False
                        Catch ex As Exception
                            ' Errors while building the display go only to the log file and do not
                            ' interrupt the calculation.
                            Fehler_Log_Datei_schreiben(ex, "Neuauswertung: Fehler bei der Anzeige der Zwischenergebnisse", False)
                        End Try
                    End If

                ElseIf Liste_Berechnungsschritte(BS).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung Then
                    ' The counters rise before the Ignorieren check, so ignored points still
                    ' advance the progress bar.
                    _Anzahl_Punkte_berechnet += 1
                    Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1

                    Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes = CType(Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index), Berechnungsschritt.mögliche_Punktcodes)
                    If Punktcode = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then Continue For
                    Lin = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie)
                    Seit = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)

                    ' The point is computed from the current base line, using its own line and
                    ' offset measures.
                    Rechnen_Kleinpunktberechnung(AP(0), AP(1), AL(0), AH(0), AL(1), AH(1), Mass_A_seitl, Mass_A, Mass_E_seitl, Mass_E, Lin, Seit)

                    Dim p As New Punkt
                    With p
                        .Punktnummer = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        .ALKIS_Abmarkung = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                        .ALKIS_Objektart = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                        .Symbolcode = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                        ' The new point's first position receives the ALKIS attributes, the
                        ' default status and the computed coordinates. It is also linked to the
                        ' step's ID.
                        .Lagen(0).ALKIS_Description = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                        .Lagen(0).ALKIS_Genauigkeitsstufe = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                        .Lagen(0).ALKIS_Koordinatenstatus = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                        .Lagen(0).Lagestatus = _Default_LST
                        .Lagen(0).X = _KP_Berechnung.m_Werte.X : .Lagen(0).Y = _KP_Berechnung.m_Werte.Y
                        .Lagen(0).entstanden_bei_BerechnungsschrittID = Liste_Berechnungsschritte(BS).ID
                        ' A height is created only when the computed Z is greater than 0, so a Z
                        ' of 0 or below leaves the point without a height.
                        If .Höhen.Count = 0 AndAlso _KP_Berechnung.m_Werte.Z > 0 Then .Höhen.Add(New Höhe)
                        If .Höhen.Count > 0 Then
                            .Höhen(0).ci = _KP_Berechnung.m_Werte.Z
                            .Höhen(0).Höhenstatus = _Default_HST
                            .Höhen(0).ist_Alt_Höhe = False
                        End If
                    End With
                    ' Averaging and the difference check may replace the point or return Nothing.
                    ' The Nothing case is guarded below.
                    p = Mittelung_und_Differenzen_prüfen(p, Liste_Berechnungsschritte(BS))

                    ' Only the Neubestimmung code stores the point globally. Other codes are
                    ' computed and checked but never saved.
                    If Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso p IsNot Nothing Then
                        'Prüfe ob Genauigkeitsstufe des Ausgangspunktes höher liegt und verwende dann diese
                        If p.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse p.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
                            ' An empty or "0" accuracy level is replaced by the value gathered
                            ' from the starting points.
                            p.Lagen(0).ALKIS_Genauigkeitsstufe = Max_ALKIS_Genauigkeitsstufe
                        End If
                        Punkt_Global_aktualisieren(p, False, False, -1)
                    End If

                ElseIf Liste_Berechnungsschritte(BS).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Absteckung Then
                    _Anzahl_Punkte_berechnet += 1
                    Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
                    ' Staking-out steps only compute and display results. With output switched off
                    ' they are counted for progress and otherwise skipped.
                    If chkAusgabe.Checked = False Then Continue For
                    Dim PNR As String = Liste_Berechnungsschritte(BS).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    Dim PNR_IstAltpunkt As Boolean = Liste_Berechnungsschritte(BS).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    Dim Rechnungerfolgreich As Boolean = Rechnen_orthogonale_Absteckung(AP(0), AP(1), AL(0), AH(0), AL(1), AH(1), Mass_A_seitl, Mass_A, Mass_E_seitl, Mass_E, PNR, PNR_IstAltpunkt, Liste_Berechnungsschritte(BS))
                    If Rechnungerfolgreich Then
                        ' The message shows the line and offset values taken from _KP_Berechnung
                        ' after a successful computation.
                        Dim E As String = "Absteckpunkt " & PNR & Environment.NewLine & Environment.NewLine _
                                                         & "Linie: " & _KP_Berechnung.X.ToString("0.###") & Environment.NewLine & "seit.: " & _KP_Berechnung.Y.ToString("0.###")
                        Dim Antwort As Integer = Messagebox_mit_Auswahlliste_anzeigen(E, 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                        ' As above, any answer other than 0 turns off all further output prompts.
                        If Antwort <> 0 Then chkAusgabe.Checked = False
                    End If
                End If
            Next
        End If

        Finally
        'DB: End
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try

    End Sub

End Class
