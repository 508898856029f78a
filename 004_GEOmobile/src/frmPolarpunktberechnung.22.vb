' Handles the measuring part of the polar point form: it takes a measurement from the instrument,
' or distance, direction and zenith entered by hand, for a point to be staked out. When no PNR is
' given, it can first run a search measurement to find a nearby point number. The results are then
' moved as a new target point into _Polarpunkte. The last measurement is shared between these
' methods in _Messung_Strecke, _Messung_Richtung and _Messung_Zenit, and a distance of 0 counts as
' "no measurement". The file also checks the database for earlier Ziele_erfassen computations and
' collects their points for a continued measurement.
Imports GEO_mobile.Basis
Imports GEO_mobile.Globale_Konstanten
Imports MideVo_Controls
Imports NorbeTia.Inputbox
Imports NorbeTia.Base_Math
Imports NorbeTia.Globale_Konstanten
Imports NorbeTia.GEO_Exceptions
Imports NorbeTia.Integra
Imports System.Collections.Generic
Imports NorbeTia.Base_OSM
Imports NorbeTia.Parameter
Imports NorbeTia.Tachymeter.Messgeräte

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Events"

#Region "Buttons Absteckung - Messung"

    ''' <summary>
    ''' Shared handler for the measuring buttons; it has no Handles clause, so sender decides the
    ''' mode: cmdAbsteckung_R measures without prism, every other sender uses F_GR. For
    ''' cmdAbsteckung_T the search measurement is skipped and True is passed on to
    ''' Absteckwerte_ermitteln_berechnen_und_anzeigen.
    ''' </summary>
    Private Sub cmdAbsteckung_FGRI_Click(sender As Object)

        ' In edit mode nothing is measured, and focus goes to the cancel button so the user is not
        ' left in the detail view.
        If _Bearbeiten_Modus Then
            Messagebox_mit_Standardbuttons_anzeigen("Messung im Korrekturmodus nicht möglich!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Me.cmdAbsteckung_Abbrechen.Focus()
            Exit Sub
        End If

        ' An orientation of exactly 0 is treated as not determined; with free stationing this
        ' check is skipped.
        If _letzte_mittlere_Orientierung = 0 AndAlso Me.chkFreieStationierung.Checked = False Then
            Messagebox_mit_Standardbuttons_anzeigen("Absteckung nicht möglich: " & Environment.NewLine & Environment.NewLine & "Orientierung nicht bestimmt!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Me.cmdAbsteckung_Abbrechen.Focus()
            Exit Sub
        End If

        ' With free stationing, a single entry in _Polarpunkte, position 0 and no continued
        ' measurement, the user is asked once; setting _örtliche_Koordinaten_rechnen_gefragt stops
        ' the question from coming back on later clicks.
        If chkFreieStationierung.Checked AndAlso _örtliche_Koordinaten_rechnen_gefragt = False AndAlso _Polarpunkte.Count = 1 AndAlso Position_aktuell = 0 AndAlso Me.chkFortgesetzteMessung.Checked = False Then
            Dim Result As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Keine Zielpunkte vorhanden, örtliche Koordinaten berechnen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))

            If Result = MsgBoxResult.No Then
                Me.cmdAbsteckung_Abbrechen.Focus()
                Exit Sub
            Else
                _örtliche_Koordinaten_rechnen_gefragt = True
            End If
        End If


        If sender Is Me.cmdAbsteckung_R Then
            Me.Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.F_NonPrism
        Else
            Me.Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.F_GR
        End If

        Dim Absteckung_Suchmessung_erfolgreich As Boolean = False

        ' No usable PNR (Nothing, "0" or empty), so the code tries a search measurement whose
        ' position is used to look up a point number in the surroundings.
        If txtPNR_Absteckung.Value Is Nothing OrElse txtPNR_Absteckung.Value = "0" OrElse txtPNR_Absteckung.Value = "" Then
            If PNR_Suchmessung_möglich(False) Then
                ' cmdAbsteckung_T does not measure here, so with an empty PNR it reaches the check
                ' further down and gets the "enter PNR" message.
                If sender IsNot cmdAbsteckung_T Then
                    _Messung_erfolgreich = False

                    ' The instrument measurement runs in the background; the loop polls every 20
                    ' ms and calls DoEvents so the form stays responsive, and it ends when the
                    ' thread finishes or Messung_läuft is cleared, e.g. by the cancel button.
                    If _SRZ_Manuelle_Eingabe = False Then
                        Cursor_Waitcursor()
                        Call Messwerte_ermitteln_Start(True)
                        Do While Messung_läuft = True AndAlso _Messung_Thread_abgeschlossen = False
                            System.Threading.Thread.Sleep(20)
                            Application.DoEvents()
                        Loop
                        Cursor_Default()
                    Else
                        'manuelle Eingabe von SRZ
                        Dim strecke As Double = _Absteckung_manuelleEingabe_letzterWert_S
                        Dim Richtung As Double = _Absteckung_manuelleEingabe_letzterWert_R
                        Dim Zenit As Double = _Absteckung_manuelleEingabe_letzterWert_Z
                        ' The last manual values prefill the dialog. On confirmation they become
                        ' the current measurement and the next defaults, and the time of the last
                        ' measurement is set to Now.
                        If SRZ_über_manuelle_Eingabe_abfragen(strecke, Richtung, Zenit, "") Then
                            Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum = Now
                            _Messung_Strecke = strecke
                            _Messung_Richtung = Richtung
                            _Messung_Zenit = Zenit
                            _Absteckung_manuelleEingabe_letzterWert_S = strecke
                            _Absteckung_manuelleEingabe_letzterWert_R = Richtung
                            _Absteckung_manuelleEingabe_letzterWert_Z = Zenit

                            _Messung_erfolgreich = True
                        End If
                    End If

                    ' A temporary Polarpunkt built from the default station values and the entered
                    ' reflector height carries the measurement, and its computed local coordinates
                    ' are the centre of the radius search.
                    If _Messung_erfolgreich Then
                        Dim PNR_Suchmessung_Punkt As New Polarpunkt(Me._Default_LST, Me._Default_HST, Me.txtAbsteckung_RH.Value)
                        PNR_Suchmessung_Punkt.Messdaten.S = _Messung_Strecke
                        PNR_Suchmessung_Punkt.Messdaten.R = _Messung_Richtung
                        PNR_Suchmessung_Punkt.Messdaten.Z = _Messung_Zenit

                        Berechne_örtliche_Koordinaten(PNR_Suchmessung_Punkt, Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)

                        Dim neuerPNR As String = PNR_im_Umkreis_suchen_mit_Auswahldialog(PNR_Suchmessung_Punkt.Y_Koordinate, PNR_Suchmessung_Punkt.X_Koordinate, 0)
                        If neuerPNR <> String.Empty Then
                            If neuerPNR.StartsWith("N") OrElse neuerPNR.StartsWith("A") Then
                                'Zuerst von N / A in der PNR den jeweiligen Suchtyp abspeichern und danach das N bzw. A in der PNR entfernen
                                txtPNR_Absteckung.Tag = neuerPNR.StartsWith("A") ' wegen True = "NP im Punktstamm gefunden"
                                neuerPNR = neuerPNR.Substring(1).Trim 'N entfernen -> führende Leerzeichen entfernen
                            End If
                            ' After Initialisiere_Absteckungsmodus the measurement values are
                            ' assigned again from the temporary point, so the search measurement
                            ' itself is the one used for the stake-out values below.
                            txtPNR_Absteckung.Value = neuerPNR
                            Initialisiere_Absteckungsmodus(False)
                            Me._Messung_Strecke = PNR_Suchmessung_Punkt.Messdaten.S
                            _Messung_Richtung = PNR_Suchmessung_Punkt.Messdaten.R
                            _Messung_Zenit = PNR_Suchmessung_Punkt.Messdaten.Z

                            ' This flag is passed on so the following computation knows the values
                            ' come from a search measurement.
                            Absteckung_Suchmessung_erfolgreich = True
                        End If
                    End If
                End If
            End If

            ' Checked again because the search may have been skipped, cancelled or found nothing.
            If txtPNR_Absteckung.Value Is Nothing OrElse txtPNR_Absteckung.Value = "0" OrElse txtPNR_Absteckung.Value = "" Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie zunächst die PNR des Absteckpunktes ein!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                txtPNR_Absteckung.SetFocus()
                Exit Sub
            End If
        End If

        ' Without loaded stake-out coordinates, the PNR is completed and the LostFocus handler is
        ' called directly. _PNR_wird_vervollständigt is True only for the duration of that call,
        ' and the coordinates are checked again afterwards.
        If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
            txtPNR_Absteckung.SetFocus()
            PNR_Vervollständigen(False, False, True, False)
            _PNR_wird_vervollständigt = True
            txtPNR_Absteckung_LostFocus(txtPNR_Absteckung, New Resco.Controls.DetailView.ItemEventArgs())
            _PNR_wird_vervollständigt = False
            If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                Messagebox_mit_Standardbuttons_anzeigen("Keine Koordinaten zum Absteckpunkt vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                txtPNR_Absteckung.SetFocus()
                Exit Sub
            End If
        End If

        Try
            ' Without prism a reflector height other than 0 is usually not wanted, so the user may
            ' reset it; any exception in this prompt is swallowed and the measurement continues.
            If Me.Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.F_NonPrism AndAlso Not Me.txtAbsteckung_RH.Value = 0 Then
                Dim Result As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Reflektorhöhe auf 0 setzen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

                If Result = MsgBoxResult.Yes Then
                    txtAbsteckung_RH.Value = 0
                End If
            End If
        Catch ex As Exception

        End Try

        ' Remembered PNR of the last stake-out; cleared again by cancel and by transfer.
        _zuletzt_gemessene_PNR_Absteckung = txtPNR_Absteckung.Text.Trim
        Absteckwerte_ermitteln_berechnen_und_anzeigen(sender Is Me.cmdAbsteckung_T, Absteckung_Suchmessung_erfolgreich)

    End Sub

    ''' <summary>
    ''' Setting the distance to 0 is what Aktuelle_Absteckung_zu_Zielpunkten_übertragen reads as "no
    ''' measurement present".
    ''' </summary>
    Private Sub Messwerte_verwerfen()
        _Messung_Strecke = 0
        _Messung_Richtung = 0
        _Messung_Zenit = 0
    End Sub

    ''' <summary>
    ''' Clearing Messung_läuft also ends the polling loop in the measuring handler; afterwards the
    ''' values are discarded and the detail view jumps to the target PNR field.
    ''' </summary>
    Private Sub cmdAbsteckung_Abbrechen_Click(sender As Object, e As System.EventArgs) Handles cmdAbsteckung_Abbrechen.Click
        If Messung_läuft Then
            Messung_läuft = False
        End If

        Messwerte_verwerfen()
        _zuletzt_gemessene_PNR_Absteckung = ""
        Me.DetailView1.SelectedItem = Me.txtPNR_N
    End Sub

    Private Sub cmdAbsteckung_Übernehmen_Click(sender As Object, e As EventArgs) Handles cmdAbsteckung_Übernehmen.Click
        If Aktuelle_Absteckung_zu_Zielpunkten_übertragen(True) = False Then
            'keine Messwerte oder Fehler
            'bei Anzeige einer Messagebox ist der Focus nicht auf mehr auf dem DetailView des Zielpunktes
            'bei DetailView z.B. im DetailView für die Punktdaten ist noch der Fokus vorhanden
            'anfangs is auch noch der Fokus auf dem DetailView des Zielpunktes
            If Not (DetailView1.Focused OrElse DetailView1.CurrentPageIndex <> 2) Then
                cmdAbsteckung_Übernehmen.Focus()
            End If
        End If
        ' The remembered PNR is cleared whether or not the transfer succeeded.
        _zuletzt_gemessene_PNR_Absteckung = ""
    End Sub

#End Region

#Region "Combobox Punktcode LostFocus"

    ''' <summary>
    ''' The code present on entry is stored so LostFocus only reacts when the selection really
    ''' changed.
    ''' </summary>
    Private Sub cmbPunktcode_GotFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPunktcode.GotFocus
        _cmbPunktcode_Auswahl_bei_Fokus = Me.Punktcode_in_Combobox
    End Sub

    ''' <summary>
    ''' In a continued measurement any Anschluss code is replaced by Ignorieren and nothing else is
    ''' checked; otherwise a changed Anschluss code may lead to an Alt/Neu question.
    ''' </summary>
    Private Sub cmbPunktcode_LostFocus(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbPunktcode.LostFocus

        If chkFortgesetzteMessung.Checked Then
            'Anschlußziele sind bei fortgesetzter Messung nicht zulässig
            Select Case Punktcode_in_Combobox
                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ,
                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                    Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    Messagebox_mit_Standardbuttons_anzeigen("Bei einer fortgesetzten Messung können keine weiteren Anschlußziele angegeben werden!" & Environment.NewLine & Environment.NewLine & "Der Punktcode wird auf 'Ignorieren' gesetzt.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                    Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                Case Else
            End Select
            Exit Sub
        End If

        Try
            ' Runs only when the code changed and txtPNR_N.Tag is not already True, so the
            ' question is not repeated after the old point was chosen.
            If Not _cmbPunktcode_Auswahl_bei_Fokus = Punktcode_in_Combobox AndAlso Not txtPNR_N.Tag = True Then
                Select Case Punktcode_in_Combobox
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ,
                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Dim PNR As String = txtPNR_N.Text.Trim

                        If Not PNR = "" AndAlso Not PNR = "0" Then
                            'Kontrolle ob Vermessung oder Punkt
                            Dim yPunkt As Punkt = Ermittle_Punkt_zu_PNR(PNR, -1)
                            ' The question is asked only if the point has both an old and a new
                            ' position. Choosing "Altpunkt" (index 0) sets Tag to True; choosing
                            ' "Neupunkt" leaves Tag unchanged.
                            If Not yPunkt Is Nothing Then
                                Dim xAltLage As Lage = Nothing : Dim xNeuLage As Lage = Nothing, xAltHöhe As Höhe = Nothing, xNeuHöhe As Höhe = Nothing
                                Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU(yPunkt, xAltLage, xAltHöhe, xNeuLage, xNeuHöhe, "", "", True, True, False)
                                If Not (xAltLage Is Nothing OrElse xNeuLage Is Nothing) Then
                                    ' Punkt existiert
                                    Dim Result As Integer = Messagebox_mit_Auswahlliste_anzeigen("Möchten Sie den Alt- oder den Neupunkt als Anschlussziel verwenden?", 0, New String() {"Altpunkt", "Neupunkt"}, 0)
                                    If Result = 0 Then
                                        txtPNR_N.Tag = True
                                    End If
                                End If
                            End If
                        End If
                    Case Else
                End Select
            End If
        Catch ex As Exception
            ' Errors are only written to the log file; the focus change goes on without a message.
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der ALT/NEU - Abfrage (Anschlussziel)", False)
        End Try
    End Sub

#End Region

#End Region

#Region "Subs und Funktionen"

    ''' <summary>
    ''' Prefills the stake-out fields. If the last entry of _Polarpunkte is shown, the values come
    ''' from the form fields, otherwise from that last entry. With 5 points and Position_aktuell =
    ''' 2, the values of entry 4 are used.
    ''' </summary>
    Private Sub Absteckung_Felder_vorbelegen()
        txtAbsteckung_RH.Value = If(Me.Position_aktuell = _Polarpunkte.Count - 1, Me.txtReflektorhöhe.Value, _Polarpunkte(_Polarpunkte.Count - 1).Reflektorhöhe)
        txtAbsteckung_SY.Value = If(Me.Position_aktuell = _Polarpunkte.Count - 1, Me.txtSY.Value, _Polarpunkte(_Polarpunkte.Count - 1).SY)
        txtAbsteckung_Bemerkung.Value = If(Me.Position_aktuell = _Polarpunkte.Count - 1, Me.txtBemerkungZielpunkt.Value, _Polarpunkte(_Polarpunkte.Count - 1).Bemerkung)

        txtAbsteckung_LEH.Value = 0
        txtAbsteckung_SE.Value = 0
        ' The linear eccentricity is only taken over for the setting "LExz. schräg (x)"; otherwise
        ' it stays 0, and SE is always reset to 0.
        If Parameter.LinExzArt = "LExz. schräg (x)" Then
            txtAbsteckung_LEH.Value = If(Me.Position_aktuell = _Polarpunkte.Count - 1, Me.txtLEH.Value, _Polarpunkte(_Polarpunkte.Count - 1).Messdaten.Exz_Lin)
        End If

        ' Photos of the previous stake-out are dropped so they are not attached to the next point.
        _Foto_Dateinamen_Absteckung.Clear()
        Kamera_Button_anpassen()
    End Sub

    Private Sub SRZ_Visible(Visible As Boolean)

        Me.txtS.Visible = Visible
        Me.txtR.Visible = Visible
        Me.txtZ.Visible = Visible


    End Sub

    ''' <summary>
    ''' aktuelle Daten der hier durchgeführten Absteckung als neuen Punkt im Zielpunkte-Tab anfügen
    ''' </summary>
    ''' <param name="direkt_neuen_Zielpunkt_anlegen">bei False wird gleich immer die Suchmessung starten und der Benutzer kommt nicht drauf, dass er zuerst auf Fortsetzen klicken muss</param>
    ''' <returns>false - wenn keine Messwerte oder Aktionsverweigerung</returns>
    Private Function Aktuelle_Absteckung_zu_Zielpunkten_übertragen(direkt_neuen_Zielpunkt_anlegen As Boolean) As Boolean

        ' No transfer while a measurement is still running, because the values are not final yet.
        If Messung_läuft Then
            Call Beep()
            Return False
        End If

        ' A distance of 0 is the marker left by Messwerte_verwerfen, so nothing has been measured
        ' since the last transfer or cancel.
        If _Messung_Strecke = 0 Then
            Call Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Keine Messwerte vorhanden, bitte zunächst Messung durchführen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
            Return False
        End If

        ' In demo mode a computation may hold at most Demomodus_Berechnungspunkte_maximal points,
        ' and the transfer would add one more.
        If Demomodus AndAlso _Polarpunkte.Count >= Demomodus_Berechnungspunkte_maximal Then
            Call Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
            Return False
        End If

        ' Field values are brought up to date first, so the PNR check below sees the latest input.
        Aktualisiere_Detailview_Werte(True)

        If txtPNR_Absteckung.Value Is Nothing OrElse txtPNR_Absteckung.Value.ToString.Trim = "0" OrElse txtPNR_Absteckung.Value.ToString.Trim = "" Then
            Call Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
            txtPNR_Absteckung.SetFocus()
            Return False
        Else
            ' The stake-out suffix is added to the PNR. If the INI asks for it, the user may edit
            ' the result. With a suffix starting with "." the length is limited: a PNR of 7
            ' characters and a suffix of 3 gives MaxLänge 5, otherwise 0 is passed. Cancelling
            ' returns False without any change.
            Dim strNewPNR As String = PNR_Absteckungszuschlag_anbringen(Me.txtPNR_Absteckung.Value, "")
            Dim CancelInputBox As Boolean
            If INI_Wert_lesen(INIWert.Absteckung_PNR_Zuschlag_Abfragen) = "1" Then
                Dim MaxLänge As Integer = 0
                Dim Zuschlag As String = INI_Wert_lesen(INIWert.Absteckung_PNR_Zuschlag).Trim
                If Zuschlag.StartsWith(".") Then
                    MaxLänge = strNewPNR.Length - Zuschlag.Length + 1
                End If
                strNewPNR = Inputbox("PNR für Neupunkt", True, strNewPNR, "PNR:", CancelInputBox, Nothing, MaxLänge, True)
                If CancelInputBox Then Return False
            End If
            Cursor_Waitcursor()
            Application.DoEvents()

            ' If another point is shown, its edits are saved first and the view jumps to the last
            ' entry. If the last entry already holds a measurement, it is saved as it is.
            If Me.Position_aktuell <> _Polarpunkte.Count - 1 Then
                'Änderungen an einem existierenden Punkt in _Polarpunkte übernehmen
                Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)

                Position_aktuell = _Polarpunkte.Count - 1
                Aktuellen_Polarpunkt_anzeigen(False)
            ElseIf _Polarpunkte(Position_aktuell).Messdaten_SRZ_vorhanden Then
                Angezeigten_Polarpunkt_in_Liste_aktualisieren(False, True)
            End If
            ' If the last entry already has distance, direction and zenith, a new point is
            ' appended, so the stake-out values are written into an entry without measurement
            ' data.
            If _Polarpunkte(Position_aktuell).Messdaten_SRZ_vorhanden Then Neupunkt_hinzu(-1, False, False, False, False)

            Me.txtPNR_N.Value = strNewPNR
            ' The point code comes from the INI; a value that is not numeric falls back to
            ' Neubestimmung.
            Try
                Punktcode_in_Combobox = CInt(INI_Wert_lesen(INIWert.Absteckung_Punktcode))
            Catch ex As Exception
                Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
            End Try
            ' The stake-out fields are copied into the target point fields, including the portrait
            ' versions of LEH and SE, before the entry is saved to the list.
            Me.txtReflektorhöhe.Value = Me.txtAbsteckung_RH.Value
            Me.txtLEH.Value = Me.txtAbsteckung_LEH.Value

            Me.txtSE.Value = Me.txtAbsteckung_SE.Value
            Me.txtLEH_Hochformat.Value = Me.txtLEH.Value
            Me.txtSE_Hochformat.Value = Me.txtSE.Value

            txtSY.Value = txtAbsteckung_SY.Value
            txtBemerkungZielpunkt.Value = txtAbsteckung_Bemerkung.Value

            txtS.Value = _Messung_Strecke
            txtR.Value = _Messung_Richtung
            txtZ.Value = _Messung_Zenit

            Call Me.SRZ_Visible(True)

            ' The stake-out photos move to the target point; the stake-out list itself is cleared
            ' later by Absteckung_Felder_vorbelegen.
            _Foto_Dateinamen.Clear()
            _Foto_Dateinamen.AddRange(_Foto_Dateinamen_Absteckung)

            Sound_abspielen(Midevo_Sound.Messung_gespeichert)

            ' Saves the filled entry into _Polarpunkte; only with direkt_neuen_Zielpunkt_anlegen
            ' is another empty target point added afterwards.
            Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)

            If direkt_neuen_Zielpunkt_anlegen Then Neupunkt_hinzu(-1, False, False, False, True)

            ' Resets the stake-out state for the next point: the target is cleared, the headers
            ' are hidden, the measurement is discarded and the position label shows count of
            ' count.
            Absteckpunkt_zurücksetzen()
            Me.HeaderAbstPkt_Y.Visible = False
            Me.HeaderAbstPkt_X.Visible = False
            Messwerte_verwerfen()
            Absteckung_Differenzen_anzeigen(False)
            Me.HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_Polarpunkte.Count, _Polarpunkte.Count)
            Absteckung_Felder_vorbelegen()

            Cursor_Default()

            txtPNR_Absteckung.SetFocus()

            Return True
        End If


    End Function

    ''' <summary>
    ''' Enables continued measurement if the same MeßstapelIndex has a Ziele_erfassen computation.
    ''' When editing, only computations with a smaller ID than the edited one count.
    ''' _Fortgesetzte_Messung_BerechnungID keeps the last match in list order, or -1 if there is
    ''' none.
    ''' </summary>
    Private Sub Fortgesetzte_Messung_möglich_prüfen()
        chkFortgesetzteMessung.Enabled = False
        _Fortgesetzte_Messung_BerechnungID = -1
        _Fortgesetzte_Messung_vorherige_Punkte.Clear()
        _Fortgesetzte_Messung_vorherige_Punkte.TrimExcess()

        Dim Berechnungsliste As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(MeßstapelIndex))
        For i As Integer = 0 To Berechnungsliste.Count - 1
            If Berechnungsliste(i).Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then
                If _Berechnung_zum_Bearbeiten Is Nothing OrElse (_Berechnung_zum_Bearbeiten.ID <> Berechnungsliste(i).ID AndAlso Berechnungsliste(i).ID <= _Berechnung_zum_Bearbeiten.ID) Then
                    _Fortgesetzte_Messung_BerechnungID = Berechnungsliste(i).ID
                    chkFortgesetzteMessung.Enabled = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the points of the earlier computation; an ID of -1 or 0 means no earlier
    ''' computation, so the list stays empty.
    ''' </summary>
    Private Sub Fortgesetzte_Messung_hole_vorherige_Punktdaten()
        _Fortgesetzte_Messung_vorherige_Punkte.Clear()
        _Fortgesetzte_Messung_vorherige_Punkte.TrimExcess()

        If _Fortgesetzte_Messung_BerechnungID > 0 Then
            Fortgesetzte_Messung_hole_vorherige_Punktdaten_rekursiv(_Fortgesetzte_Messung_BerechnungID)
        End If

        Try
            ' Outside edit mode the reflector height is taken from the last step of the newest
            ' Ziele_erfassen computation, scanning from the end. Only that one computation is
            ' looked at, even if it has no steps.
            If Not _Bearbeiten_Modus Then
                'Reflektorhöhe des letzten Zielpunktes der letzten Zielerfassung übernehmen
                Dim Berechnungsliste As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(MeßstapelIndex))
                If Berechnungsliste.Count > 0 Then
                    For i As Integer = Berechnungsliste.Count - 1 To 0 Step -1
                        If Berechnungsliste(i).Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then
                            Dim Schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnungsliste(i).ID)
                            If Schritte.Count > 0 Then
                                Dim letzterPunkt As Polarpunkt = Lese_Berechnungsschritt_Polarpunkt(Schritte(Schritte.Count - 1))
                                txtReflektorhöhe.Value = letzterPunkt.Reflektorhöhe
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung der vorherigen Reflektorhöhe!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the steps of one computation in order; target steps are added to
    ''' _Fortgesetzte_Messung_vorherige_Punkte, and the start step is read directly.
    ''' </summary>
    Private Sub Fortgesetzte_Messung_hole_vorherige_Punktdaten_rekursiv(Fortgesetzte_Messung_BerechnungID As Integer)
        Dim Schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Fortgesetzte_Messung_BerechnungID)

        For i As Integer = 0 To Schritte.Count - 1
            If Schritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                ' If the start step is itself marked as a continued measurement, the nearest
                ' earlier active Ziele_erfassen computation (smaller ID, scanned from the end of
                ' the list) is processed first. The chain ends because each call uses a strictly
                ' smaller ID.
                If Not Schritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Fortgesetzte_Messung) Then
                    Lese_Berechnungsschritt_Ausgangswerte(Schritte(i))
                Else
                    'auch die vorherige Berechnung war eine fortgesetzte Messung
                    Dim Berechnungsliste As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(MeßstapelIndex))
                    If Berechnungsliste.Count > 0 Then
                        For j As Integer = Berechnungsliste.Count - 1 To 0 Step -1
                            If Berechnungsliste(j).ID < Fortgesetzte_Messung_BerechnungID AndAlso Berechnungsliste(j).Typ = Berechnung.Typdefinitionen.Ziele_erfassen AndAlso Berechnungsliste(j).Aktiv Then
                                Fortgesetzte_Messung_hole_vorherige_Punktdaten_rekursiv(Berechnungsliste(j).ID)
                                Exit For
                            End If
                        Next
                    End If
                End If
            ElseIf Schritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then
                ' Points are appended in step order, so with a chain of continued measurements the
                ' earlier computation's points come before those of later steps here.
                Dim vorherigerPunkt As Polarpunkt = Lese_Berechnungsschritt_Polarpunkt(Schritte(i))
                _Fortgesetzte_Messung_vorherige_Punkte.Add(vorherigerPunkt)
            End If
        Next
    End Sub

#End Region

End Class
