' Keeps a list of new points for a line and parallel intersection computation and edits the entry
' at Position_aktuell through the detail view controls.
' Angezeigten_Neupunkt_in_Liste_aktualisieren copies the controls and the current result in
' _Berechnung.Werte into that entry, shows differences against stored points for Neubestimmung and
' Kontrollpunkt codes, and writes the point to the point store. Every navigation, append or delete
' button first writes the shown point back, then changes Position_aktuell, then redisplays through
' Aktuellen_Neupunkt_anzeigen. Initialisiere_Berechnung rebuilds the list and the four reference
' point fields from the stored steps of a computation, and Neupunkt_zu_MideVoPunkt turns one entry
' into a Punkt.
Imports NorbeTia.Basis.API
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis.Standardfunktionen
Imports NorbeTia.Formeln.Formeln

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

#Region "Steuerelemente"

#End Region

#Region "Klassen-Fields und Properties"




#End Region


#Region "Neupunkt-Listen-Verwaltung"

    ''' <summary>
    ''' Replaces the entry at Position_aktuell with a fresh Neupunkt built from the controls. When
    ''' alle_Punkte_Prüfen is False, the difference display and saving run even if nothing changed,
    ''' and no transaction is opened here, so a caller can save several points inside its own
    ''' transaction. When Punktspeicher_updaten is False, nothing is written to the point store.
    ''' </summary>
    Private Sub Angezeigten_Neupunkt_in_Liste_aktualisieren(Optional ByVal alle_Punkte_Prüfen As Boolean = True, Optional ByVal Punktspeicher_updaten As Boolean = True)
        Dim NP_alt As Neupunkt, NP_neu As Neupunkt
        NP_neu = New Neupunkt
        NP_neu.Punktcode = Punktcode_in_Combobox
        NP_neu.PNR = CStr(txtPNR_N.Value)
        ' A missing number becomes "0", which the checks below treat like an empty number, so such
        ' a point is neither compared nor saved.
        If NP_neu.PNR Is Nothing Then NP_neu.PNR = "0"
        NP_neu.Raute1 = txtRaute1.Value
        NP_neu.Raute2 = txtRaute2.Value
        NP_neu.SY = CStr(txtSY.Value)
        NP_neu.ABM = CStr(txtABM.Value)
        NP_neu.OA = CStr(cmbOA.Value)
        NP_neu.OA_SelectedIndex = cmbOA.SelectedIndex
        NP_neu.GST = CStr(txtGST.Value)
        NP_neu.DES = CStr(txtDES.Value)
        NP_neu.KST = CStr(txtKST.Value)

        ' Coordinates stay 0 when there is no computation result yet. A point with X, Y and Z all
        ' 0 is skipped by the stored point comparison below.
        Dim X As Double = 0, Y As Double = 0, Z As Double = 0
        If Not _Berechnung Is Nothing Then
            If Not _Berechnung.Werte Is Nothing Then
                X = _Berechnung.Werte.X
                Y = _Berechnung.Werte.Y
                Z = _Berechnung.Werte.Z
            End If
        End If
        NP_neu.X = X
        NP_neu.Y = Y
        NP_neu.Z = Z


        ' The parallel point numbers and the step ID have no control, so they are carried over
        ' from the old entry before it is replaced. Otherwise the link to the saved computation
        ' step would be lost.
        NP_neu.Parallelpunkt1_PNR = _Neupunkte(Position_aktuell).Parallelpunkt1_PNR
        NP_neu.Parallelpunkt2_PNR = _Neupunkte(Position_aktuell).Parallelpunkt2_PNR
        NP_neu.Berechnungsschritt_ID = _Neupunkte(Position_aktuell).Berechnungsschritt_ID

        ' The old entry is kept only so the change checks can compare it with the new one.
        NP_alt = _Neupunkte(Position_aktuell)
        _Neupunkte(Position_aktuell) = NP_neu

        ' The change flag computed here with False controls saving. The calls passing True decide
        ' only the Mittelung and Kontrollpunkt checks.
        Dim Punkt_geändert As Boolean = wurde_aktueller_Punkt_geändert(NP_alt, NP_neu, False)

        If NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
            ' Differences against the stored point are shown only when Mittelung_prüfen returns
            ' False, in new-computation mode, for a real point number with non-zero coordinates.
            If Not Mittelung_prüfen(NP_neu.PNR, NP_neu.Berechnungsschritt_ID, NP_neu.Y, NP_neu.X, NP_neu.Z, Not Me._Bearbeiten_Modus AndAlso wurde_aktueller_Punkt_geändert(NP_alt, NP_neu, True), False, False) Then
                If Punkt_geändert OrElse Not alle_Punkte_Prüfen Then
                    If NP_neu.PNR <> "" AndAlso NP_neu.PNR <> "0" AndAlso NP_neu.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                        If Not Me._Bearbeiten_Modus Then
                            If NP_neu.X <> 0 OrElse NP_neu.Y <> 0 OrElse NP_neu.Z <> 0 Then
                                Dim Punkt As Punkt
                                Dim Lage1 As Lage = Nothing, Höhe1 As Höhe = Nothing
                                Punkt = Ermittle_Punkt_zu_PNR(NP_neu.PNR, -1)
                                If Not Punkt Is Nothing Then
                                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt, Lage1, Höhe1, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False, True, True)
                                    If Not Lage1 Is Nothing OrElse Not Höhe1 Is Nothing Then
                                        ' The differences are stored minus new. Example: new X
                                        ' 100.05 and stored X 100.00 give 0.05, which is negated
                                        ' to -0.05. Without a stored Lage both plan differences
                                        ' are 0. Without a stored Höhe, DiffH becomes minus the
                                        ' full new Z.
                                        Dim DiffX As Double = NP_neu.X
                                        If Not Lage1 Is Nothing Then DiffX = DiffX - Lage1.X
                                        Dim DiffY As Double = NP_neu.Y
                                        If Not Lage1 Is Nothing Then DiffY = DiffY - Lage1.Y
                                        If Lage1 Is Nothing Then DiffX = 0 : DiffY = 0
                                        Dim DiffH As Double = NP_neu.Z
                                        If Not Höhe1 Is Nothing Then DiffH = DiffH - Höhe1.ci
                                        DiffX = DiffX * -1
                                        DiffY = DiffY * -1
                                        DiffH = DiffH * -1

                                        ' Differenzen takes Y before X, matching the order used by
                                        ' the other calls in this file.
                                        Differenzen(NP_neu.PNR, DiffY, DiffX, DiffH, True)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A Kontrollpunkt is checked against the stored values only when it really changed and the
        ' form is not in edit mode.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt Then
            If Not Me._Bearbeiten_Modus AndAlso wurde_aktueller_Punkt_geändert(NP_alt, NP_neu, True) Then
                Kontrollpunkt_Differenzen_prüfen(NP_neu.PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, NP_neu.Y, NP_neu.X, NP_neu.Z, False)
            End If
        End If

        If Punktspeicher_updaten Then
            If Punkt_geändert OrElse Not alle_Punkte_Prüfen Then
                If NP_neu.PNR <> "" AndAlso NP_neu.PNR <> "0" Then
                    ' The transaction wraps this single save only when the caller did not force
                    ' the save with alle_Punkte_Prüfen = False.
                    If alle_Punkte_Prüfen Then
                        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                    End If
                    Punkt_im_Punktspeicher_speichern(NP_neu)
                    If alle_Punkte_Prüfen Then
                        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' gibt neues Punkt-Objekt mit den Daten der übergebenen Neupunkt-Instanz zurück
    ''' </summary>
    ''' <param name="NP"></param>
    ''' <returns></returns>
    Private Function Neupunkt_zu_MideVoPunkt(ByVal NP As Neupunkt) As Punkt
        ' A leading "-" on SY means the height is not taken into the Punkt, and the minus is
        ' dropped from the symbol code. Example: "-12" becomes "12", and "-" alone becomes empty.
        Dim NP_Höhe_aufnehmen As Boolean = True
        Dim SY As String = NP.SY
        If NP.SY IsNot Nothing AndAlso NP.SY.StartsWith("-") Then
            NP_Höhe_aufnehmen = False
            If SY.Length > 1 Then
                SY = SY.Substring(1)
            Else
                SY = String.Empty
            End If
        End If
        Dim NeuPunkt As New Punkt
        NeuPunkt.Punktnummer = NP.PNR
        NeuPunkt.Symbolcode = SY
        NeuPunkt.ALKIS_Abmarkung = NP.ABM
        NeuPunkt.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
        NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
        NeuPunkt.Lagen(0).ALKIS_Description = NP.DES
        NeuPunkt.Lagen(0).ALKIS_Koordinatenstatus = NP.KST
        NeuPunkt.Lagen(0).X = NP.X
        NeuPunkt.Lagen(0).Y = NP.Y
        NeuPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID

        If NP_Höhe_aufnehmen Then
            ' A Höhe is created only for a non-zero Z. If the new Punkt already has heights, the
            ' first one is overwritten even with Z = 0.
            If NeuPunkt.Höhen.Count = 0 AndAlso NP.Z <> 0 Then
                NeuPunkt.Höhen.Add(New Höhe)
            End If

            If NeuPunkt.Höhen.Count > 0 Then
                NeuPunkt.Höhen(0).ci = NP.Z
                NeuPunkt.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
                NeuPunkt.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
            End If
        End If
        ' The Objektart comes from the combobox index, not from the OA text.
        NeuPunkt.ALKIS_Objektart = Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

        ' The stored point with the same number, which may be Nothing, is passed so that its other
        ' Lagen and Höhen for the given LST and HST can be merged into the new Punkt.
        Dim Punkt As Punkt = Ermittle_Punkt_zu_PNR(NP.PNR, -1)
        Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(Punkt, NeuPunkt, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST)
        ' If GST is still empty or "0" after the merge, a default is derived from whichever of the
        ' four entries of _Punkt_Lagen are set.
        If NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
            Dim Lagen_List As New List(Of Lage)
            If Not Me._Punkt_Lagen(0) Is Nothing Then Lagen_List.Add(_Punkt_Lagen(0))
            If Not Me._Punkt_Lagen(1) Is Nothing Then Lagen_List.Add(_Punkt_Lagen(1))
            If Not Me._Punkt_Lagen(2) Is Nothing Then Lagen_List.Add(_Punkt_Lagen(2))
            If Not Me._Punkt_Lagen(3) Is Nothing Then Lagen_List.Add(_Punkt_Lagen(3))
            NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = Ermittle_Default_GST(Lagen_List)
        End If

        Return NeuPunkt
    End Function
#End Region

#Region "Buttons"

    ''' <summary>
    ''' Moves back only from index 1 upward. The shown point is written back before the index
    ''' changes, because the update always targets Position_aktuell.
    ''' </summary>
    Private Sub cmdLinksNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        If Position_aktuell > 0 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren()
            Position_aktuell -= 1
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    ''' <summary>
    ''' Moves forward only while a later entry exists, with the same write-back order as the back
    ''' button.
    ''' </summary>
    Private Sub cmdRechtsNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        If Position_aktuell < _Neupunkte.Count - 1 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren()
            Position_aktuell += 1
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    ''' <summary>
    ''' Appending stops at the demo limit. It also refuses to leave the current point while its
    ''' number is empty or "0", so no unnumbered entry is left behind.
    ''' </summary>
    Private Sub cmdHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        If Demomodus AndAlso _Neupunkte.Count >= Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & CStr(Demomodus_Berechnungspunkte_maximal) & " Punkten je Berechnung in der Demoversion wurde erreicht!")
            Exit Sub
        Else
            ' Detail view values are refreshed before txtPNR_N is read for the number check.
            Aktualisiere_Detailview_Werte(True)
            If txtPNR_N.Value.ToString.Trim = "0" OrElse txtPNR_N.Value.ToString.Trim = "" Then
                Beep()
                Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Neupunkt eingeben.")
                txtPNR_N.SetFocus()
                Exit Sub
            End If
            Angezeigten_Neupunkt_in_Liste_aktualisieren()

            ' In edit mode the user must confirm the append. Cancelling jumps to the last entry
            ' instead of adding one.
            If Me._Bearbeiten_Modus Then
                Dim Ergebnis As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If Ergebnis <> MsgBoxResult.Ok Then
                    Position_aktuell = _Neupunkte.Count - 1
                    Aktuellen_Neupunkt_anzeigen()
                    cmdHinzu.Focus()
                    Exit Sub
                End If
            End If

            ' The new blank entry is appended and made current, and input focus starts at
            ' txtRaute1.
            Me._Neupunkte.Add(New Neupunkt)
            Me.Position_aktuell = Me._Neupunkte.Count - 1
            Aktuellen_Neupunkt_anzeigen()
            txtRaute1.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' After removal the previous entry becomes current. Example: with three entries, deleting
    ''' index 2 shows index 1, and deleting index 0 stays at 0. An emptied list gets one blank entry
    ''' so Position_aktuell always points to a valid entry.
    ''' </summary>
    Private Sub cmdLöschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        If Berechnung_Punkt_löschen_Abfrage(_Neupunkte(Position_aktuell).PNR, _Neupunkte(Position_aktuell).Berechnungsschritt_ID) Then
            _Neupunkte.RemoveAt(Position_aktuell)
            Position_aktuell -= 1
            If Position_aktuell < 0 Then Position_aktuell = 0
            If _Neupunkte.Count = 0 Then
                _Neupunkte.Add(New Neupunkt)
                Position_aktuell = 0
                txtRaute1.SetFocus()
            End If
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    ''' <summary>
    ''' The flag is set before the selection changes, so handlers run by the selection change can
    ''' tell that the switch came from this button.
    ''' </summary>
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        _Wechsle_zu_Neupunkt_Button_geklickt = True
        DetailView1.SelectedItem = txtRaute1
    End Sub

#End Region

    ''' <summary>
    ''' Ignored while the display is being built, so loading a point neither recomputes nor clears
    ''' its links. A manual edit recomputes and clears the matching parallel point number, since the
    ''' value no longer comes from that point.
    ''' </summary>
    Private Sub txtRaute1_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtRaute1.Changed, txtRaute2.Changed
        If Not _Neupunkt_Anzeige_wird_aufgebaut Then
            Berechnen()
            If sender Is txtRaute1 Then
                _Neupunkte(Position_aktuell).Parallelpunkt1_PNR = ""
            Else
                _Neupunkte(Position_aktuell).Parallelpunkt2_PNR = ""
            End If
        End If
    End Sub

    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus
        ' Skipped while a key press is being processed.
        If _Verarbeite_Tastendruck Then Exit Sub

        _Zuletzt_Selektiertes_Control = txtPNR_N
        Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)

        Neupunktnummer_vorhanden_prüfen()

    End Sub

    ''' <summary>
    ''' Hier erden neue Punkte angelegt oder existierende Punkte bearbeitet
    ''' </summary>
    ''' <param name="Berechnung_zum_Bearbeiten">Berechnungsobjekt, das geändert werden soll. Berechnung.ID=0 für neue Berechnungen</param>
    ''' <param name="springe_zu_PNR">Wenn die Berechnung geladen wird, soll die Anzeige auf dieser Punktnummer stehenbleiben (bspw. wenn in der Statusliste ein Berechnungspunkt angeklickt wird). Beim Laden von Berechnungen und beim Anlegen neuer Punkte muss hier "" stehen</param>
    ''' <remarks>Vor dem Aufruf dieses Forms muss abgefragt werden, ob noch eine Berechnung offen ist. Wenn ja, müsste man erst Speichern oder Abbrechen oder weiter bearbeiten, je nach Entscheidung - und erst dann diesen Vorgang aufrufen.</remarks>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, Optional ByVal springe_zu_PNR As String = "")
        Cursor_Waitcursor()
        ' Edit mode is set first. Later code, for example the difference display in
        ' Angezeigten_Neupunkt_in_Liste_aktualisieren, checks it.
        Me._Bearbeiten_Modus = True
        Me._Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        Me.DetailView1.BackgroundImage = Image_Korrekturmodus
        Combobox_optionale_Punktcodes_ergänzen(Me.cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt, 1)
        ' The form and the list are emptied before any step is loaded, so entries never mix
        ' between computations.
        Me.Leeren(True, 0)
        Me._Neupunkte.Clear()

        Dim BSL As List(Of Berechnungsschritt)
        BSL = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Me._Berechnung_zum_Bearbeiten.ID)
        For i As Int32 = 0 To BSL.Count - 1
            If BSL(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte Then
                ' For each reference field, Value and the Altpunkt flag in Tag are set and the
                ' LostFocus handler is run to resolve the point. Value is then written again, so
                ' the field ends with the stored number whatever the handler left in it.
                txtPNR_1.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                txtPNR_1.Tag = BSL(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                txtPNR_1.OnLostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                txtPNR_1.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)

                txtPNR_2.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                txtPNR_2.Tag = BSL(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                txtPNR_2.OnLostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                txtPNR_2.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)

                txtPNR_3.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)
                txtPNR_3.Tag = BSL(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt)
                txtPNR_3.OnLostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                txtPNR_3.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)

                txtPNR_4.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4)
                txtPNR_4.Tag = BSL(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR4_istAltpunkt)
                txtPNR_4.OnLostFocus(txtPNR_4, New Resco.Controls.DetailView.ItemEventArgs)
                txtPNR_4.Value = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4)

                ' Equal numbers in the third and fourth fields switch the form to
                ' Lotfußpunkt_Modus.
                If txtPNR_3.Text = txtPNR_4.Text Then 'Lotfußpunkt
                    Lotfußpunkt_Modus = True
                End If

                ' The step is kept for later saving, and the first page counts as unchanged
                ' because it now matches the stored values.
                Me._Berechnung_Ausgangswerte = BSL(i)
                Me._Seite1_dirty = False

            ElseIf BSL(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt Then
                Dim NP As Neupunkt
                NP = New Neupunkt
                ' Each computation step becomes one entry. Its point number is read from the PNR1
                ' property, and the step ID links the entry back to the step.
                NP.Punktcode = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)
                NP.PNR = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                NP.ABM = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                NP.DES = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                NP.GST = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                NP.KST = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                NP.OA = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                NP.OA_SelectedIndex = Objektart_ComboboxIndex_zu_OA(NP.OA)
                NP.SY = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                NP.Raute1 = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1)
                NP.Raute2 = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute2)

                NP.Parallelpunkt1_PNR = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR)
                NP.Parallelpunkt2_PNR = BSL(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt2_PNR)
                NP.Berechnungsschritt_ID = BSL(i).ID

                Me._Neupunkte.Add(NP)
            End If
        Next

        ' By default the last entry is shown. A matching springe_zu_PNR selects the first entry
        ' with that number. Without any steps, one blank entry is added.
        If Me._Neupunkte.Count > 0 Then
            Me.Position_aktuell = Me._Neupunkte.Count - 1
            If springe_zu_PNR <> "" Then
                For i As Int32 = 0 To Me._Neupunkte.Count - 1
                    If Me._Neupunkte(i).PNR = springe_zu_PNR Then
                        Me.Position_aktuell = i
                        Exit For
                    End If
                Next
            End If
        Else
            Me._Neupunkte.Add(New Neupunkt)
            Me.Position_aktuell = 0
        End If

        ' The flag is held while the point is displayed and focus moves, then cleared.
        _txtPNR_LostFocus_läuft = True
        Aktuellen_Neupunkt_anzeigen()

        ' Focus goes to the first reference field whose point is not resolved. When all four are
        ' resolved, the second page opens with the add button focused.
        If _Punkt(0) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_1
        ElseIf _Punkt(1) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_2
        ElseIf _Punkt(2) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_3
        ElseIf _Punkt(3) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_4
        Else
            DetailView1.CurrentPageIndex = 1
            cmdHinzu.Focus()
        End If
        _txtPNR_LostFocus_läuft = False

        Call Cursor_Default()
    End Sub

#Region "Shortcut-Keys"
    ''' <summary>
    ''' Alt with a key on any of these buttons switches the detail view tab chosen by the lowercase
    ''' character.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdLöschen.KeyDown, cmdHinzu.KeyDown, cmdRechtsNeu.KeyDown, cmdLinksNeu.KeyDown
        If e.Alt Then
            e.Handled = True
            Dim ch As String = ChrW(e.KeyValue).ToString.ToLower()
            Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, ch)
        End If
    End Sub
#End Region
End Class
