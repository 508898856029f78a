' Partial class of the polar point calculation form that holds the event handlers and helpers
' around one station's list of measured targets (_Polarpunkte) and the entry currently shown
' (Position_aktuell). Toggling continued measurement can reset earlier anchor targets and pull in
' the previous station's targets, then silently redoes the orientation or transformation and locks
' the station inputs. Measured values S, R and Z come either from a file or from a overlay control
' that is polled until closed. Other members build the point, line and code lists for the point
' matrix view, re-evaluate the station, navigate between targets, and decide whether an entered
' station height is used. Field edits are only passed on when focus leaves a field that actually
' changed.
Imports System.Threading
Imports NorbeTia.Formeln
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Formeln.Konstanten
Imports System.Environment
Imports Resco.Controls.DetailView

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form
    Private Sub chkFortgesetzteMessung_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles chkFortgesetzteMessung.Changed
        'Zweimalige Ausführung des Eventhandlers verhindern
        '--------------------------------------------------
        If _chkFortgesetzteMessung_Checked_Changed_läuft Then Exit Sub
        _chkFortgesetzteMessung_Checked_Changed_läuft = True


        '#### CODE: Fortgesetzte_Messung NEU 20190420
        'Wenn keine Passpunkte in der Tabelle sind, wir automatik ausgelöst.
        'Wenn bereits eine Beobachtung zu einem Passpunkt eingetragen ist, kommt noch eine Sicherheitsabfrage.

        If chkFortgesetzteMessung.Checked Then
            ' Only the count of this list is used below; it holds the positions of targets coded
            ' as anchors (YXZ, YX or Z) that have a real point number.
            Dim Index_Paßpunkte_vorhanden As New List(Of Integer)
            For A = 0 To _Polarpunkte.Count - 1
                Select Case _Polarpunkte(A).Punktcode_SelectedIndex
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                         Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                         Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        ' In VB a Nothing string compares equal to "", so a missing point number
                        ' is skipped the same way as an empty one; "0" is also treated as no
                        ' number.
                        If _Polarpunkte(A).PNR <> "" AndAlso _
                           _Polarpunkte(A).PNR <> "0" Then
                            Index_Paßpunkte_vorhanden.Add(A)
                        End If
                End Select
            Next

            ' The confirmation is asked only when at least one anchor target already has a number;
            ' with none, continued measurement is switched on without asking.
            If Index_Paßpunkte_vorhanden.Count > 0 Then
                Dim Result As Microsoft.VisualBasic.MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen( _
                                                           "Sie haben bereits Anschlußziele eingegeben!" & _
                                                           Environment.NewLine & _
                                                           "Wenn Sie die 'fortgesetzte Messung' aktivieren, werden diese auf 'Ignorieren' gesetzt und die Ziele aus der letzten Messung berücksichtigt." & _
                                                           Environment.NewLine & _
                                                           Environment.NewLine & _
                                                           "Wirklich fortfahren?", _
                                                           MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))

                ' On Yes, every such anchor is set to Ignorieren, so that only the anchor targets
                ' of the previous measurement count from now on.
                If Result = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                    For A = 0 To _Polarpunkte.Count - 1
                        Select Case _Polarpunkte(A).Punktcode_SelectedIndex
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                                 Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                                 Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                If _Polarpunkte(A).PNR <> "" AndAlso _
                                   _Polarpunkte(A).PNR <> "0" Then
                                    _Polarpunkte(A).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                End If
                        End Select
                    Next
                    ' The shown entry may be one of the targets whose code was just changed, so
                    ' the display is rebuilt from the list.
                    Aktuellen_Polarpunkt_anzeigen(False)
                Else
                    ' Declining reverts the checkbox; the nested Changed event this raises is
                    ' stopped by the guard flag.
                    chkFortgesetzteMessung.Checked = False
                End If
            End If
        End If

        ' Checked is read again because the user may have declined above, in which case the
        ' clearing branch runs instead.
        If chkFortgesetzteMessung.Checked Then
            Fortgesetzte_Messung_hole_vorherige_Punktdaten()
        Else
            '_Fortgesetzte_Messung_vorherige_Punkte übrigens auch zwischen den Polarberechnungen löschen, nicht nur, wenn gecheckt wird!

            'Zusätzlich vorsichtshalber auch löschen zwischen den einzelnen Berechnungen? Aufgrund der 'if checked' Bedingung erst mal nicht.
            'Solange die Berechnungen nacheinander ausgewertet werden, ist die Fortgesetzte Messung nur für die aktuelle Messung wichtig.
            _Fortgesetzte_Messung_vorherige_Punkte.Clear()
            ' Clearing alone keeps the list's capacity; TrimExcess also releases it.
            _Fortgesetzte_Messung_vorherige_Punkte.TrimExcess()
        End If

        'mittlere Orientierung bzw. Trafo-Parameter neu bestimmen, da Passpunkte erst nach der Trafo am rechten Rand in die Matrix kommen und somit
        'beim Forgesetzten Messen hier auch nachträglich och zur Rechnung beitragen.
        Transformation_bzw_Orientierung_berechnen_SILENT()

        ' While continued measurement is on, the station's own inputs (number, observer, remark,
        ' height settings, free stationing) are locked, since the station carries over from the
        ' previous measurement.
        chkFreieStationierung.Enabled = Not chkFortgesetzteMessung.Checked
        cmdPNR_1.Enabled = Not chkFortgesetzteMessung.Checked
        txtPNR_1.Enabled = Not chkFortgesetzteMessung.Checked
        txtBeobachter.Enabled = Not chkFortgesetzteMessung.Checked
        txtBemerkungStandpunkt.Enabled = Not chkFortgesetzteMessung.Checked
        chkMitHöhenberechnung.Enabled = Not chkFortgesetzteMessung.Checked
        txtStandpunkthöhe.Enabled = Not chkFortgesetzteMessung.Checked
        txtInstrumentenhöhe.Enabled = Not chkFortgesetzteMessung.Checked
        ' The button is disabled only when there is at most one target and continued measurement
        ' is off. Example: 1 target, unchecked gives False; 1 target, checked gives True; 2
        ' targets gives True either way.
        cmdNeuAuswerten.Enabled = If(_Polarpunkte.Count <= 1 AndAlso Not chkFortgesetzteMessung.Checked, False, True)

        _chkFortgesetzteMessung_Checked_Changed_läuft = False
    End Sub

    ''' <summary>
    ''' Runs the transformation (free stationing) or the mean orientation with the edit flags forced
    ''' to automatic mode without info and without transformation display, then restores the saved
    ''' flags.
    ''' </summary>
    Private Sub Transformation_bzw_Orientierung_berechnen_SILENT()
        ' The three flags are saved first so the caller's mode is restored after the forced
        ' settings below.
        Dim org_Bearbeiten_Automatikmodus As Boolean = _Bearbeiten_Automatikmodus
        Dim org_Bearbeiten_Modus As Boolean = _Bearbeiten_Modus
        Dim org_Bearbeiten_Automatik_mit_Info As Boolean = _Bearbeiten_Automatik_mit_Info

        _Bearbeiten_Modus = True
        _Bearbeiten_Automatikmodus = True
        _Bearbeiten_Automatik_mit_Info = False
        _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = True

        ' _mittlere_Orientierung_verworfen is reset both before and after the calculation, so the
        ' silent run starts and ends with it False.
        _mittlere_Orientierung_verworfen = False
        ' With free stationing the full calculation runs via Berechnen(False); otherwise only the
        ' mean orientation is recomputed.
        If chkFreieStationierung.Checked Then
            Berechnen(False)
        Else
            Berechne_mittlere_Orientierung()
        End If

        _Bearbeiten_Modus = org_Bearbeiten_Modus
        _Bearbeiten_Automatikmodus = org_Bearbeiten_Automatikmodus
        ' The info flag is only restored when automatic mode was on before; otherwise it ends as
        ' False whatever its saved value was.
        _Bearbeiten_Automatik_mit_Info = If(org_Bearbeiten_Automatikmodus, org_Bearbeiten_Automatik_mit_Info, False)
        ' This flag is set False rather than restored, so it is always off after the silent run.
        _Bearbeiten_Automatikmodus_ohne_Trafoanzeige = False
        _mittlere_Orientierung_verworfen = False
    End Sub


    'S-R-Z-abfrageform als Overlay-Form im gleichen Fenster, wie die Polarpunktberechnung
    'wird nach einmaliger Nutzung wieder gelöscht

    Private Function SRZ_über_manuelle_Eingabe_abfragen(ByRef S As Double, ByRef R As Double, ByRef Z As Double, Optional ByVal Überschrift As String = "") As Boolean

        'Für Winkelsummenprüfung: Wenn manuelle Eingabe aktiv ist und Datei steht zum Lesen bereit, dann die Winkelwerte aus Datei nehmen,
        'natürlich mit Swap_SR_false, denn in Datei wird gemäß der anderen Methode mit Swap_SR_true geschrieben!

        If _SRZ_Manuelle_Eingabe AndAlso _
           Lese_SRZ_aus_Datei(S, R, Z) = True Then
            ' When manual input is active and a value set can be read from the file, those values
            ' are returned without showing the overlay.
            Return True
        End If

        ' A zero Z is replaced by 100 before the control is built; because Z is ByRef, the caller
        ' sees 100 even if the input is later cancelled.
        If Z = 0 Then Z = 100

        ' Both fields are declared WithEvents (their Handles clauses require it), so the key
        ' handlers below are attached to these new instances.
        _SRZ_Control = New ctrlSRZ(S, R, Z, Überschrift)
        _SRZ_Overlayform = New MideVo_Controls.NorbeTia_OverlayForm

        _SRZ_Control.Location = zentrierte_Location_für_Control(_SRZ_Control, Nothing)
        _SRZ_Overlayform.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        _SRZ_Overlayform.Controls.Add(_SRZ_Control)
        _SRZ_Overlayform.Show()
        ' The overlay is shown non-modally; the loop below waits for the control's DialogResult
        ' instead of a modal dialog call.
        _SRZ_Control.Start()

        Try
Schleife_zurücksetzen:

            ' Polling: sleep 20 ms and pump the message queue so the overlay stays responsive,
            ' repeating until the control reports a result other than None.
            System.Threading.Thread.Sleep(20)
            Application.DoEvents()

            If _SRZ_Control.DialogResult = DialogResult.None Then GoTo Schleife_zurücksetzen

            ' Only OK copies the control's values back into the ByRef arguments; any other result
            ' returns False and leaves S, R and Z as they were on entry, Z possibly already
            ' changed to 100.
            If _SRZ_Control.DialogResult = DialogResult.OK Then
                SRZ_über_manuelle_Eingabe_abfragen = True
                S = _SRZ_Control.S
                R = _SRZ_Control.R
                Z = _SRZ_Control.Z
            Else
                SRZ_über_manuelle_Eingabe_abfragen = False
            End If

        Catch ex As Exception
            ' After an exception the function's return value was never assigned, so it returns
            ' False.
            Fehlerdialog(ex, "Fehler bei der manuellen Abfrage der Meßwerte!")
        End Try

        ' The overlay is closed and disposed after each use, on success, cancel or error; a new
        ' one is built on the next call.
        _SRZ_Overlayform.Close()
        _SRZ_Overlayform.Dispose()
        ' Pumps messages once more so the close is processed before the caller continues.
        Application.DoEvents()
    End Function

    ''' <summary>
    ''' Keys from the overlay form and from the control itself both go to the control's own handler,
    ''' so input works whichever of the two has focus.
    ''' </summary>
    Private Sub _SRZ_Overlayform_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _SRZ_Overlayform.KeyDown, _SRZ_Control.KeyDown
        _SRZ_Control.ctrl_KeyDown(sender, e)
    End Sub

    Private Sub _SRZ_Overlayform_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _SRZ_Overlayform.KeyPress, _SRZ_Control.KeyPress
        _SRZ_Control.ctrl_KeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Builds three lists for the point matrix view: point numbers, lines (from the station to each
    ''' target, or from a target to itself) and point codes.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren(Optional ByVal nur_Anschlussziele_anzeigen As Boolean = False)
        'Initialisierungsroutine für die Visualisierung der Meßwerte bzw. Berechnung via SVG im Punktmatrixformular.

        Dim Punktnummerliste As New List(Of String)
        ' Lines go from the station to each target when the station number was added, otherwise
        ' from the target to itself.
        Dim Linienliste As New List(Of Punktmatrix.Linie)
        Dim Punktcodeliste As New List(Of PNR_und_Punktcode)
        ' Set once the station number is in the point list; it decides how the lines below begin.
        Dim StandpunktNR_als_String_ist_jetzt_in_Liste_Punktnummerliste As Boolean = False
        Dim i As Integer


        'Falls Transformation oder Orientierungsdefinition, die Passpunktnummern
        'zusätzlich als "Passpunkte" anzeigen.
        If (chkFreieStationierung.Checked = False OrElse _Trafo_durchgeführt = True) _
            OrElse nur_Anschlussziele_anzeigen = True _
        Then
            Dim P As Punkt
            Dim Index As Integer = -1


            'Zuerst Standpunktnummer als Punkt mit aufnehmen (dies ist nicht nur bei letzter Messung 
            'und noch im Bearbeitungsmodus sinnvoll, sondern auch in der Kurzanleitung...)
            If txtPNR_1.Text.Trim <> "" Then
                ' The station is added only if a point for its number is found and its first
                ' position does not have X equal to 5000.
                P = Ermittle_Punkt_zu_PNR(txtPNR_1.Text.Trim, Index)
                If P IsNot Nothing _
                    AndAlso P.Lagen(0).X <> 5000 Then

                    Punktnummerliste.Add(txtPNR_1.Text)
                    StandpunktNR_als_String_ist_jetzt_in_Liste_Punktnummerliste = True
                End If
            End If

            For i = 0 To _Polarpunkte.Count - 1
                ' Targets need a point number other than "", Nothing or "0" and stored S/R/Z
                ' measurements; no de-duplication is done, so a number can appear more than once.
                If (_Polarpunkte(i).PNR IsNot Nothing AndAlso _
                    _Polarpunkte(i).PNR <> "" AndAlso _
                    _Polarpunkte(i).PNR <> "0") _
                    AndAlso _
                    _Polarpunkte(i).Messdaten_SRZ_vorhanden Then

                    Dim in_Zoombarer_Punktliste As Boolean = False
                    ' Anchor targets (YXZ, YX, Z) are always included; all other codes are
                    ' included only when not limited to anchor targets.
                    Select Case _Polarpunkte(i).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                             Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, _
                             Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            in_Zoombarer_Punktliste = True
                        Case Else
                            If nur_Anschlussziele_anzeigen = False Then in_Zoombarer_Punktliste = True
                    End Select

                    If in_Zoombarer_Punktliste Then
                        Punktnummerliste.Add(_Polarpunkte(i).PNR)

                        If StandpunktNR_als_String_ist_jetzt_in_Liste_Punktnummerliste = True Then
                            ' The line carries the target's point code, which the point matrix
                            ' receives along with the two point numbers.
                            Linienliste.Add(New Punktmatrix.Linie(txtPNR_1.Text, _Polarpunkte(i).PNR, "", "", "", "", _Polarpunkte(i).Punktcode_SelectedIndex))
                        Else
                            Linienliste.Add(New Punktmatrix.Linie(_Polarpunkte(i).PNR, _Polarpunkte(i).PNR, "", "", "", "", _Polarpunkte(i).Punktcode_SelectedIndex))
                        End If

                        Punktcodeliste.Add(New PNR_und_Punktcode(_Polarpunkte(i).PNR, _Polarpunkte(i).Punktcode_SelectedIndex))
                    End If
                End If
            Next
        End If


        'Wenn wegen Abstecken gerade Achse abstecken ein Achsabsteckversuch gerade im
        'Gange ist, wird der Startpunkt des gerade abgesteckten Polartastet in der
        'Punktliste eingefügt:
        If _Achsabsteckung_Modus = True AndAlso _
            _Achsabsteckung_Punkt(0) IsNot Nothing AndAlso _
            _Achsabsteckung_Punkt(1) IsNot Nothing Then

            ' During axis stakeout, when both end points are set, they are added together with a
            ' line labelled "A" and "E" using the Ignorieren code.
            Punktnummerliste.Add(_Achsabsteckung_Punkt(0).Punktnummer)
            Punktnummerliste.Add(_Achsabsteckung_Punkt(1).Punktnummer)
            Linienliste.Add(New Punktmatrix.Linie(_Achsabsteckung_Punkt(0).Punktnummer, _Achsabsteckung_Punkt(1).Punktnummer, "", "", "A", "E", Berechnungsschritt.mögliche_Punktcodes.Ignorieren))

        End If


        'Instanz erzeugen (notwendig, ansonsten Fehler, wenn Punktmatrix vorher nie 
        'aufgerufen wurde )
        If myfrmPunktmatrix Is Nothing Then
            ' The point matrix form is created here when it does not exist yet, since the calls
            ' below need an instance.
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If


        'Nur im Falle einer freien Stationierung können die mittleren RestklaffungspBeträge
        'ausführlich angezeigt werden. Deshalb ggfs. Punktliste für Sonderfall im Formular Punktmatrix aufbereiten.
        myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Clear()
        ' The list of active control points is always cleared, and is only refilled after a free
        ' stationing with a completed transformation, non-null lists of equal length.
        If chkFreieStationierung.Checked = True AndAlso _
           _Trafo_durchgeführt = True AndAlso _
           _Trafo_PNR_Liste_Ziel IsNot Nothing AndAlso _
           _Trafo_PNR_Liste_Aktiv IsNot Nothing Then
            If _Trafo_PNR_Liste_Ziel.Count = _Trafo_PNR_Liste_Aktiv.Count Then
                Dim z As Integer
                For z = 0 To _Trafo_PNR_Liste_Ziel.Count - 1
                    ' Each entry of the active list is turned into a Boolean with CBool; the
                    ' target number at the same position is added only when that is True.
                    If CBool(_Trafo_PNR_Liste_Aktiv(z)) = True Then
                        myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Add(_Trafo_PNR_Liste_Ziel(z))
                    End If
                Next
            End If
        End If


        ' The point, line and code lists go to the point matrix in this order.
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(Punktnummerliste)
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linienliste, Berechnung.Typdefinitionen.Ziele_erfassen, Nothing)

        myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(Punktcodeliste)
    End Sub

    ''' <summary>
    ''' Asks whether to re-evaluate only this station or the whole measurement stack; the stack
    ''' choice closes the form with Springe_zu_Neuauswertung set, the station choice recomputes in
    ''' place.
    ''' </summary>
    Private Sub cmdNeuAuswerten_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeuAuswerten.Clicked

        If _Bearbeiten_Modus = False Then
            Dim auswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Nur diesen Standpunkt oder den gesamten Meßstapel neu auswerten?", _
                                                              0, _
                                                              New String() {"Standpunkt", _
                                                                            "Meßstapel", _
                                                                            "Abbrechen"}, _
                                                              2)
            ' The result is compared as a position in the option list: 2 (Abbrechen) leaves, 1
            ' (stack) closes the form, and 0 or any other value falls through to recompute this
            ' station.
            Select Case auswahl
                Case 2
                    Exit Sub
                Case 1
                    Springe_zu_Neuauswertung = True
                    Close()
                    Exit Sub
            End Select

        Else
            '2023-10-12

            Dim auswahl As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen( _
                "Korrekturmodus:" & Environment.NewLine & Environment.NewLine & "Nur Orientierung des Standpunktes berechnen (ohne Neupunkte) oder den gesamten Meßstapel neu auswerten?", _
                0, _
                New String() {"nur Orientierung berechnen", _
                                "komplette Neuauswertung", _
                                "Abbrechen"}, _
                2)

            ' Same mapping in edit mode, only with different wording: 2 leaves, 1 closes for a
            ' full re-evaluation, anything else recomputes only this station.
            Select Case auswahl
                Case 2
                    Exit Sub

                Case 1
                    Springe_zu_Neuauswertung = True
                    Close()
                    Exit Sub
            End Select
        End If

        ' The last mean orientation and the stored control points from the last free stationing
        ' are reset, so the recalculation does not reuse them.
        _letzte_mittlere_Orientierung = 0
        _letzte_Paßpunkte_freie_Stationierung.Clear()
        _letzte_Paßpunkte_freie_Stationierung.TrimExcess()

        'Neuauswertung Standpunkt
        _Standpunkt_Neuauswertung_läuft = True
        ' _Standpunkt_Neuauswertung_läuft is True only during this call, marking it as a station
        ' re-evaluation.
        Punkte_neu_berechnen(False)
        _Standpunkt_Neuauswertung_läuft = False

        Hinweis_mit_Timeout_anzeigen("Neuberechnung abgeschlossen.", 3000, ctrlHinweis_mit_Timeout.Icon.OK, True, False)

        ' Focus goes back to the re-evaluate button so it can be pressed again straight away.
        DetailView1.Focus()
        DetailView1.SelectedItem = cmdNeuAuswerten
        cmdNeuAuswerten.SetFocus()

    End Sub


    ''' <summary>
    ''' Clicking the X or Y header of a point (stakeout start or end, station, staked point) opens
    ''' that point's details and then moves focus to the matching point number field.
    ''' </summary>
    Private Sub HeaderAPkt_X_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_X.LabelClicked, _
                                                                                                                            Header1Pkt_Y.LabelClicked, _
                                                                                                                            HeaderAPkt_X.LabelClicked, _
                                                                                                                            HeaderAPkt_Y.LabelClicked, _
                                                                                                                            HeaderEPkt_X.LabelClicked, _
                                                                                                                            HeaderEPkt_Y.LabelClicked, _
                                                                                                                            HeaderAbstPkt_X.LabelClicked, _
                                                                                                                            HeaderAbstPkt_Y.LabelClicked, _
                                                                                                                            Header1Pkt_X.Clicked, _
                                                                                                                            Header1Pkt_Y.Clicked, _
                                                                                                                            HeaderAPkt_X.Clicked, _
                                                                                                                            HeaderAPkt_Y.Clicked, _
                                                                                                                            HeaderEPkt_X.Clicked, _
                                                                                                                            HeaderEPkt_Y.Clicked, _
                                                                                                                            HeaderAbstPkt_X.Clicked, _
                                                                                                                            HeaderAbstPkt_Y.Clicked

        Dim Item_welches_den_Focus_erhald As Resco.Controls.DetailView.Item = Nothing

        Dim P As Punkt = Nothing
        Dim Ls As Lage = Nothing
        Dim Hs As Höhe = Nothing

        ' Each header pair selects the point, its position, its height and the field that gets
        ' focus; an unknown sender leaves all of them Nothing.
        If sender Is HeaderAPkt_X OrElse sender Is HeaderAPkt_Y Then
            Item_welches_den_Focus_erhald = txtSG_Punkt_A
            P = _Achsabsteckung_Punkt(0)
            Ls = _Achsabsteckung_Punkt_Lagen(0)
            Hs = _Achsabsteckung_Punkt_Höhen(0)

        ElseIf sender Is HeaderEPkt_X OrElse sender Is HeaderEPkt_Y Then
            Item_welches_den_Focus_erhald = txtSG_Punkt_E
            P = _Achsabsteckung_Punkt(1)
            Ls = _Achsabsteckung_Punkt_Lagen(1)
            Hs = _Achsabsteckung_Punkt_Höhen(1)

        ElseIf sender Is Header1Pkt_X OrElse sender Is Header1Pkt_Y Then
            Item_welches_den_Focus_erhald = txtPNR_1
            P = _Standpunkt
            Ls = _Standpunkt_Lage
            Hs = _Standpunkt_Höhe

        ElseIf sender Is HeaderAbstPkt_X OrElse sender Is HeaderAbstPkt_Y Then
            Item_welches_den_Focus_erhald = txtPNR_Absteckung
            P = _Absteckpunkt
            Ls = _Absteckpunkt_Lage
            Hs = _Absteckpunkt_Höhe
        End If

        ' Details are shown only when both point and position exist; the height may be Nothing.
        If P IsNot Nothing AndAlso Ls IsNot Nothing Then

            Dim Aenderung As Boolean

            Funktionen.Punktdetails_anzeigen(P, Ls, Hs, Aenderung)

            ' After a change, all eight header labels are refreshed, not only the clicked pair,
            ' using the current positions of every point.
            If Aenderung = True Then
                PNR_Eingabefeld_PunktInfo(HeaderAPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Achsabsteckung_Punkt_Lagen(0))
                PNR_Eingabefeld_PunktInfo(HeaderAPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Achsabsteckung_Punkt_Lagen(0))

                PNR_Eingabefeld_PunktInfo(HeaderEPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Achsabsteckung_Punkt_Lagen(1))
                PNR_Eingabefeld_PunktInfo(HeaderEPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Achsabsteckung_Punkt_Lagen(1))

                PNR_Eingabefeld_PunktInfo(Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Standpunkt_Lage)
                PNR_Eingabefeld_PunktInfo(Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Standpunkt_Lage)

                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
            End If
        End If

        ' Focus moves to the matching field whenever the sender was recognised, even if no details
        ' could be shown.
        If Item_welches_den_Focus_erhald IsNot Nothing Then
            DetailView1.SelectedItem = Item_welches_den_Focus_erhald
            DetailView1.Focus()
            Item_welches_den_Focus_erhald.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Edit tracking for this field: GotFocus clears the flag, Changed sets it, and LostFocus
    ''' forwards the edit only when the value changed while the field had focus.
    ''' </summary>
    Private Sub txtSY_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.Changed
        _SY_Changed = True
    End Sub

    Private Sub txtSY_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.GotFocus
        _SY_Changed = False
    End Sub

    Private Sub txtSY_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSY.LostFocus
        If _SY_Changed Then
            ' The two Boolean arguments name the edited field: True, False here for the code
            ' field, False, True in the remark handler.
            Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, True, False, _Polarpunkte, Nothing, Position_aktuell, Nothing)
        End If
        ' Cleared after every focus loss so a later focus loss without editing does nothing.
        _SY_Changed = False
    End Sub


    Private Sub txtBemerkungZielpunkt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.Changed
        _BEM_Changed = True
    End Sub

    Private Sub txtBemerkungZielpunkt_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.GotFocus
        _BEM_Changed = False
    End Sub

    Private Sub txtBemerkungZielpunkt_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtBemerkungZielpunkt.LostFocus
        If _BEM_Changed Then
            ' Same pair of fields, but with the remark marked as the edited one.
            Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, False, True, _Polarpunkte, Nothing, Position_aktuell, Nothing)
        End If
        _BEM_Changed = False
    End Sub

    Private Sub txtAbsteckung_SY_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.Changed
        _Absteckung_SY_Changed = True
    End Sub

    Private Sub txtAbsteckung_SY_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.GotFocus
        _Absteckung_SY_Changed = False
    End Sub

    Private Sub txtAbsteckung_SY_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SY.LostFocus
        If _Absteckung_SY_Changed Then
            ' Same pattern for the stakeout code and remark fields, with the current polar point
            ' list and position passed along.
            Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, True, False, _Polarpunkte, Nothing, Position_aktuell, Nothing)
        End If
        _Absteckung_SY_Changed = False
    End Sub


    Private Sub txtAbsteckung_Bemerkung_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.Changed
        _Absteckung_BEM_Changed = True
    End Sub

    Private Sub txtAbsteckung_Bemerkung_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.GotFocus
        _Absteckung_BEM_Changed = False
    End Sub

    Private Sub txtAbsteckung_Bemerkung_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_Bemerkung.LostFocus
        If _Absteckung_BEM_Changed Then
            ' Remark of the stakeout marked as the edited field.
            Beziehung_SY_Bemerkung(txtAbsteckung_SY, txtAbsteckung_Bemerkung, False, True, _Polarpunkte, Nothing, Position_aktuell, Nothing)
        End If
        _Absteckung_BEM_Changed = False
    End Sub

    Private Sub cmdNeupunktePosition_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeupunktePosition.Clicked

        ' The form's values are read first so the navigation list below matches what is currently
        ' shown.
        Aktualisiere_Detailview_Werte(True)


        'suchbare Punktliste erzeugen (angepasst andas neue Format 20121130)
        Dim Ergebnis As Integer = Funktionen.Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _
                                                                              _Polarpunkte.Count, _
                                                                              Punkte_in_aktueller_Berechnung(), _
                                                                              True)


        ' The dialog works with 1-based positions: Position_aktuell 2 is passed as 3, and a
        ' returned 3 means no change. A different result first stores the shown point while
        ' Position_aktuell still points at it, then switches.
        If Ergebnis <> Position_aktuell + 1 Then

            'aktuell angezeigte Daten zum aktuellen Punkt in die Liste schreiben
            'Außerdem die Detailview initialisieren, dabei die übergebenen Koord. verwenden 
            'und Standpunktnummer aus aktuellem Punkt holen.
            Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)


            'Neuen Punkt anzeigen:
            Position_aktuell = Ergebnis - 1
            ' Example: a returned 5 sets Position_aktuell to 4 and shows that entry.
            Aktuellen_Polarpunkt_anzeigen(False)
        End If

        cmdHinzu.Focus()
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Builds the search list for the navigation dialog with one entry per target and 1-based
    ''' indices.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim Liste As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim Daten As ctrlPunktnavigation.PNR_Suche_Daten
        Dim i As Integer

        For i = 0 To _Polarpunkte.Count - 1

            Daten = New ctrlPunktnavigation.PNR_Suche_Daten

            ' For the current position the values shown on the form (number, photos, code
            ' combobox) are used instead of the stored entry, so the dialog reflects what is being
            ' edited.
            Daten.PNR = If(i = Position_aktuell, txtPNR_N.Text, _Polarpunkte(i).PNR)
            Daten.Index = i + 1

            'Foto_Dateinamen vorhanden?
            Daten.Fotos_vorhanden = If(i = Position_aktuell, _Foto_Dateinamen.Count > 0, _Polarpunkte(i).Foto_Dateinamen.Count > 0)

            ' Codes not listed here leave Daten.Punktcode unset.
            Select Case If(i = Position_aktuell, Punktcode_in_Combobox, _Polarpunkte(i).Punktcode_SelectedIndex)
                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                    Daten.Punktcode = "Zielpunkt YX"

                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                    Daten.Punktcode = "Zielpunkt YXZ"

                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    Daten.Punktcode = "Zielpunkt Z"

                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Daten.Punktcode = "Ignorieren"

                Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                    Daten.Punktcode = "Kanalpunkt"

                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Daten.Punktcode = "Neubestimmung"

                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Daten.Punktcode = "Kontrolle"

                Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                    Daten.Punktcode = "Abmarkungskontrolle"

                Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                    Daten.Punktcode = "GNSS-Kontrolle"

            End Select

            Liste.Add(Daten)
        Next

        Return Liste
    End Function

    ''' <summary>
    ''' Returns the entered station height, or 0 when height calculation is off, the height is 0, or
    ''' an anchor with height (YXZ or Z) exists.
    ''' </summary>
    Private Function Nivellierte_Standpunkthöhe_in_aktueller_Berechnung() As Double
        'Falls bereits ein Anschlußpunkt mit Höhe vorhanden ist, so wird die Standpunkthöhe auf Null gesetzt.
        Dim Ankopplung_an_Höhe_vorhanden As Boolean

        If chkMitHöhenberechnung.Checked = False OrElse _
            txtStandpunkthöhe.Value = 0 Then Return 0

        Dim i As Integer

        ' With continued measurement the previous measurement's targets are checked, otherwise the
        ' current ones; only the code matters, not whether a point number is set.
        If chkFortgesetzteMessung.Checked Then

            'dann checken, ob vorherige Messdaten auch eine Höhenkomponente haben.
            For i = 0 To _Fortgesetzte_Messung_vorherige_Punkte.Count - 1
                Select Case _Fortgesetzte_Messung_vorherige_Punkte(i).Punktcode_SelectedIndex
                    ' Anchor_YX gives no height, so it does not turn the station height off.
                    ' Example: height 123.4 with only YX anchors returns 123.4; one Z anchor
                    ' returns 0.
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        'Anschlußpunkt mit Höhe vorhanden. Also Standpunkthöhenberechnung abschalten!

                        Ankopplung_an_Höhe_vorhanden = True
                        Exit For
                End Select
            Next

        Else
            'checken, ob in aktueller Berechnung Anschlußmessungen mit Höhe vorhanden sind

            For i = 0 To _Polarpunkte.Count - 1
                Select Case _Polarpunkte(i).Punktcode_SelectedIndex
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, _
                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        'Anschlußpunkt mit Höhe vorhanden. Also Standpunkthöhenberechnung abschalten!
                        Ankopplung_an_Höhe_vorhanden = True
                        Exit For
                End Select
            Next
        End If

        If Ankopplung_an_Höhe_vorhanden = False Then
            ' No anchor with height was found, so the entered value is used.
            Return CDbl(txtStandpunkthöhe.Value)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Only sets a flag when one of the three extra stakeout values changes; the flag is not
    ''' cleared here.
    ''' </summary>
    Private Sub Absteckung_Meßwert_Zusatzdaten_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAbsteckung_SE.Changed, _
        txtAbsteckung_RH.Changed, _
        txtAbsteckung_LEH.Changed
        _Absteckung_Meßwert_Zusatzdaten_Changed = True
    End Sub

End Class
