' Handles axis stake-out in the polar point form and shows stored polar points. For each stake-out
' reading, a temporary point is built from the slope distance, direction, zenith and two
' eccentricities, and its local coordinates are computed. It is then projected onto the reference
' line between two axis points, and the offsets and arrow images are written into the header
' panel. A separate routine shows or hides the measurement panel and locks the rest of the form
' while it is visible. Achsabsteckung_letzte_Aufnahme is set after each successful reading and
' cleared when a stored point is shown, so the line improvement needs an earlier reading on the
' same point.
Option Explicit On
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Variablen-Deklaration"
    '---------------- Achsabsteckung ----------------------------------------------------------
    '------------------------------------------------------------------------------------------

    '------------------------------------
    '------------------------------------

    '------------------------------------ 26.09.2012 weiterführende Achsabsteckung nach Orthogonal/Polaraufnahme
    '------------------------------------ 02.10.2013

    '------------------------------------- 28.01.2015
#End Region

#Region "Eigenschaften/Funktionen"

#Region "Achsabsteckung"
    ''' <summary>
    ''' Turns the latest readings into a point NP, computes its coordinates, compares them with the
    ''' axis from _Achsabsteckung_Punkt_Lagen(0) to (1) and fills the header panel with offsets,
    ''' heights and arrow images.
    ''' </summary>
    Private Sub Achsabsteckungmodus_Messergebnisse_verarbeiten()

        'Neupunkt als Arbeitsgrundlage konstruieren -> erst die Orientierung zu berechnen!
        Try
            'Letzte SRZ-Werte in den Messwert übertragen!
            If _Achsabsteckung_SRZ_manueller_Aufruf Then '14.01.2013
                ' With manual SRZ entry, the values typed into the S, R and Z fields replace the
                ' stored readings, so an edited value is what gets computed.
                _Messung_Strecke = txtS.Value
                _Messung_Richtung = txtR.Value
                _Messung_Zenit = txtZ.Value
            End If
            Dim NP As Polarpunkt

            'nur temporär
            NP = New Polarpunkt(_Default_LST, _Default_HST, 0) : NP.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
            ' NP exists only for this calculation; at the end it is kept as the previous reading
            ' for the line improvement below.
            NP.Messdaten.S = _Messung_Strecke : NP.Messdaten.R = _Messung_Richtung : NP.Messdaten.Z = _Messung_Zenit
            NP.Messdaten.Exz_Lin = txtAchsabsteckung_LEH.Value : NP.Messdaten.Exz_Seit = txtAchsabsteckung_SE.Value
            '-> Neupunkt aus Messwerten berechnen + automatische Orientierung
            If chkFreieStationierung.Checked Then '20.03.2012 Die Angabe 'freie Stationierung' gibt an, ob eine Orientierung berechnet werden soll
                'neuer Standpunkt immer berechnen und mit Standpunkthöhe!
                If Not IsNothing(_Standpunkt_Höhe) Then
                    ' Free station passes Double.MinValue for station X and Y, and also for the
                    ' height when no station height is known, instead of a known station and
                    ' orientation.
                    Berechne_örtliche_Koordinaten(NP, Double.MinValue, Double.MinValue, _Standpunkt_Höhe.ci, True, 0, False)
                Else
                    Berechne_örtliche_Koordinaten(NP, Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                End If

                ' The transformation is computed at most until _Trafo_durchgeführt is set, and
                ' only when continued-measurement target points exist; the transformation form is
                ' created on demand before Berechnen(True) runs.
                If Not _Trafo_durchgeführt AndAlso chkFreieStationierung.Checked AndAlso Fortgesetzte_Messung_Zielpunkte_vorhanden() Then
                    Cursor_Waitcursor()
                    If IsNothing(myfrmTransformation) Then myfrmTransformation = New frmTransformation
                    Berechnen(True)
                    Cursor_Default()
                End If
                If _Trafo_durchgeführt Then
                    ' Once a transformation exists, NP is recomputed without a station height and
                    ' its coordinates are handed to Transformiere_Einzelpunkt.
                    Berechne_örtliche_Koordinaten(NP, Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                    myfrmTransformation.Transformiere_Einzelpunkt(NP.X_Koordinate, NP.Y_Koordinate, NP.Z_Koordinate)
                End If
            Else
                'letzte berechnete orientierung des tachymeters der Punktberechnung übergeben
                Berechne_mittlere_Orientierung()
                ' Berechne_mittlere_Orientierung runs first so that _letzte_mittlere_Orientierung
                ' holds the current mean before it is passed in with the known station position.
                Berechne_örtliche_Koordinaten(NP, _Standpunkt_Lage.X, _Standpunkt_Lage.Y, Double.MinValue, True, _letzte_mittlere_Orientierung, False)
            End If
            '------------------------ 26.09.2012 Achsabsteckung ------------------------------------
            Dim _Ypap As Double = txtSG_Sollwert_Y.Value()
            Dim _Xpap As Double = txtSG_Sollwert_X.Value()
            Dim _Zpap As Double = txtSG_Sollwert_Z.Value()
            Dim _Y_Neupunkt_auf_Sollstrecke As Double = 0
            Dim _X_Neupunkt_auf_Sollstrecke As Double = 0
            Dim _dY As Double = 0
            Dim _dX As Double = 0
            Dim _dZ As Double = 0
            Dim _Achse_1_Freie_Achsabsteckung As Boolean
            ' A target of X = 0 and Y = 0 selects the "freie Achsen" display; any other value,
            ' e.g. Y = 2.5 and X = 0, selects the "Referenzgerade" display with dX/dY offsets.
            If _Xpap = 0 AndAlso _Ypap = 0 Then
                _Achse_1_Freie_Achsabsteckung = False
            Else
                _Achse_1_Freie_Achsabsteckung = True
            End If

            Dim PAa As Ortho
            Dim PEa As Ortho
            ' An axis end point without a stored height gets Z = 0; Ortho takes Y before X.
            If _Achsabsteckung_Punkt_Höhen(0) Is Nothing Then
                PAa = New Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, 0)
            Else
                PAa = New Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, _Achsabsteckung_Punkt_Höhen(0).ci)
            End If
            If _Achsabsteckung_Punkt_Höhen(1) Is Nothing Then
                PEa = New Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, 0)
            Else
                PEa = New Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, _Achsabsteckung_Punkt_Höhen(1).ci)
            End If

            ' The order is fixed: line ends, target and the PAX/PEX measures are set, then Init
            ' and Rechnen, then NP becomes Altpunkt and Abstecken runs. The .Y and .X read
            ' afterwards are shown as NP's position on the axis.
            Dim Kleinpunkt As New Formeln.Kleinpunktberechnung
            With Kleinpunkt
                .PA = PAa
                .PE = PEa
                .Y = _Ypap
                .X = _Xpap
                .PAX = _Achsabsteckung_Achse_Maß_A
                .PEX = _Achsabsteckung_Achse_Maß_E
                .Init()
                .Rechnen()
                .Altpunkt = New Ortho(NP.Y_Koordinate, NP.X_Koordinate, NP.Z_Koordinate)
                .Abstecken()
                _Y_Neupunkt_auf_Sollstrecke = .Y
                _X_Neupunkt_auf_Sollstrecke = .X
            End With

            If _Achse_1_Freie_Achsabsteckung Then
                Header_pnl_SG.Label = "Referenzgerade"
                Header_pnl_SG_Y.Label = "Y:"
                ' Offsets are target minus current, e.g. target Y 2.000 and current 1.850 give dY
                ' = 0.150.
                _dY = _Ypap - _Y_Neupunkt_auf_Sollstrecke
                _dX = _Xpap - _X_Neupunkt_auf_Sollstrecke
            Else
                Header_pnl_SG.Label = "freie Achsen"
                ' In this mode dX and dY stay 0 and the Y field shows NP's own value on the axis.
                Header_pnl_SG_Y.Label = "ΔY:"
            End If

            Header_pnl_SG_PNR.Label = "PNR: " & _Achsabsteckung_Punkt(0).Punktnummer & " - " & _Achsabsteckung_Punkt(1).Punktnummer
            Header_pnl_SG_PNR.Text = "L: " & HeaderSG_Länge.Value 'Länge direkt vom Detail_view für bessere Rundung übernehmen
            Header_pnl_SG_X.Text = _X_Neupunkt_auf_Sollstrecke.ToString("0.000")
            Header_pnl_SG_Y.Text = _Y_Neupunkt_auf_Sollstrecke.ToString("0.000")
            '--------------------------------- Achtung bei Telemetrie - Tachymeter umgekehrt nach links anzeigen! ---------------------------------------------
            If _Tachymeter_ist_Telemetrietachymeter AndAlso GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Telemetrie_vom_Standpunkt) <> "1" Then 'Oder vom Ziel!
                ' For a telemetry instrument, unless the INI value is "1", the signs are flipped;
                ' the texts show absolute values, so only the chosen arrows change.
                _dX = _dX * -1
                _dY = _dY * -1
            End If
            If _Achse_1_Freie_Achsabsteckung Then
                ' Only magnitudes are shown; direction comes from ImageList_Pfeile, and an offset
                ' of exactly zero shows no arrow. With dY = 0.150 the text is "0.150" with image
                ' 2.
                Header_pnl_SG_dX.Text = Math.Abs(_dX).ToString("0.000")
                Header_pnl_SG_dY.Text = Math.Abs(_dY).ToString("0.000")
                If _dY > 0 Then 'Massan positiv - Neupunkt nach links
                    Header_pnl_SG_dY_Pic.Image = ImageList_Pfeile.Images.Item(2)
                ElseIf _dY < 0 Then 'Massan negativ - Neupunkt nach rechts
                    Header_pnl_SG_dY_Pic.Image = ImageList_Pfeile.Images.Item(1)
                Else
                    Header_pnl_SG_dY_Pic.Image = Nothing
                End If
                If _dX > 0 Then 'Massen positiv - Neupunkt ist zurückzusetzen
                    Header_pnl_SG_dX_Pic.Image = ImageList_Pfeile.Images.Item(3)
                ElseIf _dX < 0 Then 'Massen negativ - Neupunkt ist vorauszusetzen
                    Header_pnl_SG_dX_Pic.Image = ImageList_Pfeile.Images.Item(0)
                Else
                    Header_pnl_SG_dX_Pic.Image = Nothing
                End If
            Else
                ' The arrow indices are the reverse of the dY case because this is NP's own value,
                ' not target minus current. For Y = -0.200 the text is overwritten with "0.200"; a
                ' positive value keeps the text set above.
                If _Y_Neupunkt_auf_Sollstrecke > 0 Then 'Massan positiv - Neupunkt nach links
                    Header_pnl_SG_Y_Pic.Image = ImageList_Pfeile.Images.Item(1)
                ElseIf _Y_Neupunkt_auf_Sollstrecke < 0 Then 'Massan negativ - Neupunkt nach rechts
                    Header_pnl_SG_Y.Text = Math.Abs(_Y_Neupunkt_auf_Sollstrecke).ToString("0.000")
                    Header_pnl_SG_Y_Pic.Image = ImageList_Pfeile.Images.Item(2)
                Else
                    Header_pnl_SG_Y_Pic.Image = Nothing
                End If
            End If
            ' Exactly one display set is visible: the Y arrow in free-axes mode, or the dX/dY
            ' fields and arrows with a reference target.
            Header_pnl_SG_Y_Pic.Visible = Not _Achse_1_Freie_Achsabsteckung
            Header_pnl_SG_dX.Visible = _Achse_1_Freie_Achsabsteckung
            Header_pnl_SG_dX_Pic.Visible = _Achse_1_Freie_Achsabsteckung
            Header_pnl_SG_dY.Visible = _Achse_1_Freie_Achsabsteckung
            Header_pnl_SG_dY_Pic.Visible = _Achse_1_Freie_Achsabsteckung

            ' A target height of 0 means no height check, so dashes are shown. Otherwise, e.g.
            ' NP.Z 101.850, reflector height 1.500 and target 100.300 give dZ = 0.050 with image
            ' 0.
            If _Zpap = 0 Then
                Header_pnl_SG_Z.Text = "-"
                Header_pnl_SG_dZ.Text = "-"
                Header_pnl_SG_dZ.Visible = True
                Header_pnl_SG_dZ_Pic.Image = Nothing
            Else
                Header_pnl_SG_Z.Text = _Zpap.ToString("0.000")
                _dZ = NP.Z_Koordinate - txtReflektorhöhe.Value - _Zpap
                Header_pnl_SG_dZ.Text = _dZ.ToString("0.000")
                Header_pnl_SG_dZ.Visible = True
                If _dZ > 0 Then 'Massen positiv - Neupunkt ist zurückzusetzen
                    Header_pnl_SG_dZ_Pic.Image = ImageList_Pfeile.Images.Item(0)
                ElseIf _dZ < 0 Then 'Massen negativ - Neupunkt ist vorauszusetzen
                    Header_pnl_SG_dZ_Pic.Image = ImageList_Pfeile.Images.Item(3)
                Else
                    Header_pnl_SG_dZ_Pic.Image = Nothing
                End If
            End If
            ' The line improvement is computed only in free-axes mode, without active tracking,
            ' and only when an earlier reading exists. It intersects the axis with the line
            ' through NP and that reading.
            If Not _Achse_1_Freie_Achsabsteckung AndAlso (IsNothing(Tachymetertreiber) OrElse Not Tachymetertreiber.Trackingmodus_aktiv) Then
                If Not IsNothing(Achsabsteckung_letzte_Aufnahme) Then
                    'Verbesserung der Linienführung berechnen
                    Dim _Geradenschnitt As New Formeln.Geradenschnitt
                    With _Geradenschnitt
                        .PA1 = PAa : .PE1 = PEa

                        .PA2 = New Ortho(NP.Y_Koordinate, NP.X_Koordinate, NP.Z_Koordinate)
                        .PE2 = New Ortho(Achsabsteckung_letzte_Aufnahme.Y_Koordinate, Achsabsteckung_letzte_Aufnahme.X_Koordinate, Achsabsteckung_letzte_Aufnahme.Z_Koordinate)

                        .Init()
                        .Rechnen()
                        'Schnittpunkt mit der Referenzgerade
                        Dim PF As Ortho
                        ' PF is the intersection point of the two lines.
                        PF = New Ortho(.Werte.Y, .Werte.X, .Werte.Z)

                        'Richtungswinkel -> PA2 --> PE2
                        Dim _ZWR_Randpunkt As Double
                        Dim _SR_Randpunkt As Double
                        ' Richtungswinkel fills a distance and a bearing. Here that is NP to the
                        ' previous reading and NP to PF; the distance to PF is projected onto the
                        ' direction of travel.
                        Funktionen.Richtungswinkel(_ZWR_Randpunkt, _SR_Randpunkt, .PA2, .PE2, False)

                        'Richtungswinkel -> PA2 --> PF
                        Dim _ZWR As Double
                        Dim _SR As Double
                        Funktionen.Richtungswinkel(_ZWR, _SR, .PA2, PF, False)
                        'Abweichung_V
                        Dim deltaWinkel As Double
                        Dim deltawr As Double
                        deltaWinkel = _SR - _SR_Randpunkt
                        ' Math.Cos reads the bearing difference as radians. When PF lies straight
                        ' along the travel direction (difference 0), a distance of 0.5 contributes
                        ' 0.5 before fns is applied.
                        deltawr = Global.NorbeTia.Basis.Funktionen.fns(Math.Cos(deltaWinkel) * _ZWR)
                        ' 11.02.2014 veränderte Anzeigen
                        If deltawr > 0 Then  'Massan positiv - Neupunkt zurück setzen
                            Header_pnl_SG_VerbesserungPic.Image = ImageList_Pfeile.Images.Item(3)
                        ElseIf deltawr < 0 Then 'Massan negativ - Neupunkt nach vorne setzen
                            Header_pnl_SG_VerbesserungPic.Image = ImageList_Pfeile.Images.Item(0)
                        Else
                            Header_pnl_SG_VerbesserungPic.Image = Nothing
                        End If

                        ' The improvement is shown as a magnitude; its sign chooses image 3 or
                        ' image 0.
                        Header_pnl_SG_Verbesserung2.Text = Math.Abs(deltawr).ToString("0.000")

                        Header_pnl_SG_Verbesserung.Visible = True
                        Header_pnl_SG_Verbesserung2.Visible = True
                        Header_pnl_SG_VerbesserungPic.Visible = True
                    End With
                End If
            End If

            ' Stored only after every step above has succeeded, because an exception jumps to the
            ' handler and keeps the earlier reading.
            Achsabsteckung_letzte_Aufnahme = NP
        Catch ex As Exception
            ' Errors are shown in a dialog and not rethrown, so the measurement workflow
            ' continues.
            Fehlerdialog(ex, "Fehler bei der Verarbeitung der Achsabsteckungs-Messwerte!")
        End Try
    End Sub
    ''' <summary>
    ''' Shows or hides the stake-out panel. It first resets the colours, the running indicator and
    ''' the button states, so each opening starts from the same appearance.
    ''' </summary>
    Private Sub Panel_Achsabsteckung_Messwerte_anzeigen(ByVal Anzeigen As Boolean)
        Header_pnl_SG_dX.TextBackColor = Color.Transparent : Header_pnl_SG_dX.TextForeColor = Color.Black
        Header_pnl_SG_dY.TextBackColor = Color.Transparent : Header_pnl_SG_dY.TextForeColor = Color.Black
        Header_pnl_SG_X.TextBackColor = Color.Transparent : Header_pnl_SG_X.TextForeColor = Color.Black
        Header_pnl_SG_Y.TextBackColor = Color.Transparent : Header_pnl_SG_Y.TextForeColor = Color.Black
        Header_pnl_SG_MessungLäuft.Visible = False

        'Buttons auf Standardzustand -> 05.10.2010
        cmdAchsabsteckung_I.Visible = Not _SRZ_Manuelle_Eingabe : cmdAchsabsteckung_I.Enabled = True
        cmdAchsabsteckung_O.Visible = Not _SRZ_Manuelle_Eingabe : cmdAchsabsteckung_O.Enabled = True
        ' Tracking is offered only for instrument input with a driver that supports it; AndAlso
        ' stops before the driver is used when it is Nothing.
        cmdAchsabsteckung_T.Visible = Not _SRZ_Manuelle_Eingabe AndAlso Not IsNothing(Tachymetertreiber) AndAlso Tachymetertreiber.unterstützt_Trackingmodus
        cmdAchsabsteckung_T.Enabled = Not _SRZ_Manuelle_Eingabe AndAlso Not IsNothing(Tachymetertreiber) AndAlso Tachymetertreiber.unterstützt_Trackingmodus

        cmdAchsabsteckung_Meßwerte_OK.Enabled = True : cmdAchsabsteckung_Meßwerte_Abbrechen.Enabled = True

        ' Size and position are set only on the first showing. In landscape the panel is 300 × 185
        ' scaled and centred, shifted down by 24 × Skalierungsfaktor_Y. Portrait replaces this
        ' with 190 × 280, centred.
        If Anzeigen AndAlso Not _Panel_Achsabsteckung_Größe_initialisiert Then 'Größe bzw. Position ändern -> nur bei der ersten Anzeige der Form
            pnlAchsabsteckung_Messwerte.Size = New Size(300 * Skalierungsfaktor_X, 185 * Skalierungsfaktor_Y)
            pnlAchsabsteckung_Messwerte.Location = New Point(CInt(Me.Width / 2 - pnlAchsabsteckung_Messwerte.Width / 2), CInt(Me.Height / 2 - pnlAchsabsteckung_Messwerte.Height / 2 + 24 * Skalierungsfaktor_Y)) 'mit Tray drunter!
            If ist_Hochformat_Bildschirm() Then
                pnlAchsabsteckung_Messwerte.Size = New Size(190 * Skalierungsfaktor_X, 280 * Skalierungsfaktor_Y)
                pnlAchsabsteckung_Messwerte.Location = New Point(CInt(Me.Width / 2 - pnlAchsabsteckung_Messwerte.Width / 2), CInt(Me.Height / 2 - pnlAchsabsteckung_Messwerte.Height / 2)) 'Hochformat: Zentrale Position im Detail_view!
            End If
            _Panel_Achsabsteckung_Größe_initialisiert = True
        End If

        pnlAchsabsteckung_Messwerte.Visible = Anzeigen
        If Anzeigen Then pnlAchsabsteckung_Messwerte.BringToFront()
        ' While the panel is visible, the main buttons and the whole DetailView are disabled, so
        ' only the panel accepts input.
        Hauptform_Buttons_enablen(Not Anzeigen)
        DetailView1.Enabled = Not Anzeigen 'Gesamten Detail_view auf Disabled

        If Not Anzeigen Then
            ' Hiding clears both eccentricities; the processing routine reads them into NP for
            ' every reading.
            txtAchsabsteckung_LEH.Value = 0 : txtAchsabsteckung_SE.Value = 0
        End If

        If Anzeigen Then
            If Not _SRZ_Manuelle_Eingabe Then
                If _Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.senkrechte_Tachymeter Then
                    cmdAchsabsteckung_O.Focus()
                Else
                    cmdAchsabsteckung_I.Focus()
                End If
            Else
                cmdAchsabsteckung_Meßwerte_OK.Focus()
            End If
        End If
    End Sub
#End Region

#End Region

#Region "Ereignisse"

#Region "DetailView"
    ''' <summary>
    ''' The reflector height label and enabled state follow the height-calculation checkbox on every
    ''' page change.
    ''' </summary>
    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        txtReflektorhöhe.Label = If(chkMitHöhenberechnung.Checked, "&RH:", "RH:")
        txtReflektorhöhe.Enabled = chkMitHöhenberechnung.Checked
        DetailView1.Invalidate()

        ' In edit mode only pages 0 and 1 can be reached.
        If _Bearbeiten_Modus AndAlso e.NewPageIndex > 1 Then e.Cancel = True : Exit Sub '03.11.2010
        If e.OldPageIndex = 2 Then
            If _Absteckung_Reiter_Verlassen_Prüfung_läuft Then Exit Sub
            ' The flag blocks a nested check while the prompt or the transfer is running; it is
            ' reset after the prompt.
            _Absteckung_Reiter_Verlassen_Prüfung_läuft = True
            ' The prompt appears only when a point number was measured and a distance other than 0
            ' exists. Saving copies that number into the field before the transfer, discarding
            ' resets the reading info, and cancelling stays on the page with focus on the accept
            ' button.
            If _zuletzt_gemessene_PNR_Absteckung <> "" AndAlso _Messung_Strecke <> 0 Then
                '19.09.2014 Meßdaten zu PNR  'zu nächstem Punkt mitnehmen?
                Dim result_meldung As Meldungen.Ergebnis
                result_meldung = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Meßwerte zu PNR " & _zuletzt_gemessene_PNR_Absteckung & " vorhanden!", _
                                                                                  Meldungen.Aktionsbutton.Speichern, New String() {"Meßwerte speichern", "Meßwerte verwerfen", "Abbrechen"}, -1)
                Select Case result_meldung
                    Case Meldungen.Ergebnis.Aktion1
                        txtPNR_Absteckung.Value = _zuletzt_gemessene_PNR_Absteckung
                        Aktuelle_Absteckung_zu_Zielpunkten_übertragen(True)
                    Case Meldungen.Ergebnis.Aktion2
                        letzte_Messung_globale_Infos_zurücksetzen()
                    Case Meldungen.Ergebnis.Aktion3
                        e.Cancel = True
                        cmdAbsteckung_Übernehmen.Focus()
                End Select
            End If
            _Absteckung_Reiter_Verlassen_Prüfung_läuft = False
        End If
    End Sub
    '04.11.2010: Ausrichten von Feldern bei Einbeziehung von Sensortasten abgefangen
    Private Sub txtSE_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSE.LostFocus, txtSE_Hochformat.LostFocus
        ' txtSE is also handled by txtABM_LostFocus below; both leave a zero as an empty field.
        DetailView1.Update() 'wichtig, sonst bei Sensortaste auf anderem Feld -> Wert des aktuellen Feldes wird verschoben!
        If sender Is txtSE Then
            ' A zero is shown as an empty field rather than "0".
            If txtSE.Value = 0 Then txtSE.Value = vbNullString
        Else
            If txtSE_Hochformat.Value = 0 Then txtSE_Hochformat.Value = vbNullString
        End If
    End Sub

    Private Sub txtLEH_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtLEH.LostFocus, txtLEH_Hochformat.LostFocus
        DetailView1.Update() 'wichtig, sonst bei Sensortaste auf anderem Feld -> Wert des aktuellen Feldes wird verschoben!
        If sender Is txtLEH Then
            If txtLEH.Value = 0 Then txtLEH.Value = vbNullString
        Else
            If txtLEH_Hochformat.Value = 0 Then txtLEH_Hochformat.Value = vbNullString
        End If
    End Sub

    Private Sub txtABM_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtABM.LostFocus, txtGST.LostFocus, txtDES.LostFocus, txtKST.LostFocus, txtSE.LostFocus, txtLEH.LostFocus, txtSE_Hochformat.LostFocus, txtLEH_Hochformat.LostFocus
        ' Every control in the Handles list must be an ItemNumeric_MideVo, otherwise the cast
        ' throws.
        Dim NUD As ItemNumeric_MideVo = CType(sender, ItemNumeric_MideVo)
        If NUD.Value = 0 Then NUD.Value = vbNullString
    End Sub
#End Region

#Region "Polarpunkte"
    ''' <summary>
    ''' Copies the stored point at Position_aktuell into the input fields. nur_für_Neuauswertung
    ''' skips the point number check, the measuring buttons and the camera button.
    ''' </summary>
    Private Sub Aktuellen_Polarpunkt_anzeigen(Optional nur_für_Neuauswertung As Boolean = False)
        Try
            ' These resets run before the bounds check, so per-measurement state and the previous
            ' stake-out reading are cleared even when no point exists at the position.
            _Messung_aktueller_NP_durchgeführt = False
            _PNR_Suchmessung_durchgeführt = False
            Achsabsteckung_letzte_Aufnahme = Nothing
            _Foto_Dateinamen.Clear()
            ' Position_aktuell must be within the list, e.g. Count = 3 allows 0 to 2, and the
            ' entry must not be Nothing.
            If _Polarpunkte.Count - 1 >= Position_aktuell AndAlso Not _Polarpunkte(Position_aktuell) Is Nothing Then
                ' This flag is set while the fields are filled and is reset at the end of this
                ' block.
                _Neupunkt_Anzeige_wird_aufgebaut = True
                txtSY.Value = _Polarpunkte(Position_aktuell).SY
                ' An empty attribute string becomes Nothing, so the field shows no value.
                txtABM.Value = If(_Polarpunkte(Position_aktuell).ABM = "", Nothing, _Polarpunkte(Position_aktuell).ABM)
                txtGST.Value = If(_Polarpunkte(Position_aktuell).GST = "", Nothing, _Polarpunkte(Position_aktuell).GST)
                txtDES.Value = If(_Polarpunkte(Position_aktuell).DES = "", Nothing, _Polarpunkte(Position_aktuell).DES)
                txtKST.Value = If(_Polarpunkte(Position_aktuell).KST = "", Nothing, _Polarpunkte(Position_aktuell).KST)
                cmbOA.SelectedIndex = _Polarpunkte(Position_aktuell).OA_SelectedIndex
                ' A missing point number is shown as an empty string.
                If _Polarpunkte(Position_aktuell).PNR Is Nothing Then
                    txtPNR_N.Value = ""
                Else
                    txtPNR_N.Value = If(_Polarpunkte(Position_aktuell).PNR = "", "", _Polarpunkte(Position_aktuell).PNR)
                End If

                txtReflektorhöhe.Value = _Polarpunkte(Position_aktuell).Reflektorhöhe
                Punktcode_in_Combobox = _Polarpunkte(Position_aktuell).Punktcode_SelectedIndex
                txtBemerkungZielpunkt.Value = _Polarpunkte(Position_aktuell).Bemerkung

                txtS.Value = _Polarpunkte(Position_aktuell).Messdaten.S
                txtR.Value = _Polarpunkte(Position_aktuell).Messdaten.R
                txtZ.Value = _Polarpunkte(Position_aktuell).Messdaten.Z

                txtLEH.Value = If(_Polarpunkte(Position_aktuell).Messdaten.Exz_Lin = 0, 0, _Polarpunkte(Position_aktuell).Messdaten.Exz_Lin)
                txtSE.Value = If(_Polarpunkte(Position_aktuell).Messdaten.Exz_Seit = 0, 0, _Polarpunkte(Position_aktuell).Messdaten.Exz_Seit)

                ' The portrait fields mirror the landscape eccentricity fields.
                txtLEH_Hochformat.Value = txtLEH.Value
                txtSE_Hochformat.Value = txtSE.Value

                _Linienerfassungen = _Polarpunkte(Position_aktuell).Linienerfassungen
                Linienerfassungen_darstellen()

                ' The photo list was cleared above, so only this point's file names remain.
                _Foto_Dateinamen.AddRange(_Polarpunkte(Position_aktuell).Foto_Dateinamen)

                SRZ_Visible(SRZ_Werte_vorhanden)

                If Not nur_für_Neuauswertung Then
                    Neupunktnummer_vorhanden_prüfen()
                    ' The measuring buttons are shown only when page 1 is the current page.
                    If DetailView1.Pages(1).IsCurrent Then Messbuttons_anzeigen(True)
                End If

                ' The point's old target coordinates travel in the Tag of the point number field.
                txtPNR_N.Tag = _Polarpunkte(Position_aktuell).Ziel_ALT_Koordinaten 'Altkoordinaten ins Tag der Entwurfsnummer übertragen

                letzte_Messung_globale_Infos_zurücksetzen()
                ' Records the point number just shown as the last value seen by the completion
                ' logic.
                _PNR_N_zuletzt_in_Vervollständigung = txtPNR_N.Value
                _Neupunkt_Anzeige_wird_aufgebaut = False
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige des aktuellen Polarpunktes!")
        End Try
        ' This runs outside the Try, so the camera button is adjusted even after a display error.
        If Not nur_für_Neuauswertung Then Kamera_Button_anpassen()
    End Sub
#End Region

#End Region

End Class
