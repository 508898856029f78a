' Drives the axis stake-out page of the GPS measurement form. Changing the start or end point
' reloads that point, relists the axes and recomputes the stake-out values by projecting the
' current GPS position onto the line from A to E. The start/stop button toggles a measurement that
' fills the shared _Messung_* record buffers; on stop those buffers are evaluated.
' Aktuelle_Achsabsteckung_zu_Zielpunkten_übertragen stores the finished measurement as a target
' point in _GPS_Punkte, and both the accept button and the prompt about pending readings use it.
' Messung_läuft and _zuletzt_gemessene_PNR_Achsabsteckung tie these handlers together, so their
' order of reads and writes matters.
Imports System.Math
Imports Microsoft.WindowsCE.Forms
Imports Resco.Controls.DetailView
Imports NorbeTia.GPS
Imports NorbeTia.Ixritra_GPS_Exchange_Format
Imports NorbeTia.Formeln.Formeln
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.CommonControls

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Steuerelemente"
#End Region

#Region "Variablen"

#End Region

#Region "Achsabsteckung"

#Region "Formular"
    ''' <summary>
    ''' One handler serves both line points: index 0 of the three _Achsabsteckung_* arrays belongs
    ''' to the start point and index 1 to the end point.
    ''' </summary>
    Private Overloads Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSG_Punkt_A.LostFocus, txtSG_Punkt_E.LostFocus
        If sender Is txtSG_Punkt_A Then
            txtPNR_LostFocus(txtSG_Punkt_A, Nothing, Nothing, txtSG_Punkt_E, _Achsabsteckung_Punkt(0), _Achsabsteckung_Punkt_Lagen(0), _Achsabsteckung_Punkt_Höhen(0))
        ElseIf sender Is txtSG_Punkt_E Then
            txtPNR_LostFocus(txtSG_Punkt_E, Nothing, Nothing, txtSG_Punkt_E, _Achsabsteckung_Punkt(1), _Achsabsteckung_Punkt_Lagen(1), _Achsabsteckung_Punkt_Höhen(1))
        End If

        'neu berechnen, zuerst aber die bestimmtiung der Achsen zur Sicherheit wieder ermitteln
        If Not _Achsabsteckung_Achse_wird_gewechselt Then
            Achsabsteckung_Achse_aus_Anzeige_übernehmen()
            Funktionen.Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
            Berechne_Achsabsteckung_Reiter()
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the stake-out header values, first clearing every output so that nothing stale
    ''' remains when the points are incomplete or there is no usable position.
    ''' </summary>
    Private Sub Berechne_Achsabsteckung_Reiter()
        HeaderSG_Länge2.Label = "-"
        HeaderSG_Länge_Hochformat.Text = "-"
        HeaderAchsabsteckungDL.Text = ""
        HeaderAchsabsteckungDQ.Text = ""
        HeaderAchsabsteckungDZ.Text = ""
        HeaderAchsabsteckungDLPic.Visible = False
        HeaderAchsabsteckungDQPic.Visible = False
        HeaderAchsabsteckungDZPic.Visible = False

        ' Both line points need a point and a position (Lage); heights are optional.
        If _Achsabsteckung_Punkt(0) IsNot Nothing AndAlso _
                _Achsabsteckung_Punkt_Lagen(0) IsNot Nothing AndAlso _
                _Achsabsteckung_Punkt(1) IsNot Nothing AndAlso _
                _Achsabsteckung_Punkt_Lagen(1) IsNot Nothing Then

            Dim PA As Global.NorbeTia.Formeln.Ortho
            ' The Ortho constructor takes Y before X. A missing height becomes Z = 0, which later
            ' counts as "no height" for DZ.
            If _Achsabsteckung_Punkt_Höhen(0) Is Nothing Then
                PA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, 0)
            Else
                PA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, _Achsabsteckung_Punkt_Höhen(0).ci)
            End If

            Dim Kp As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
            Dim PE As Global.NorbeTia.Formeln.Ortho
            If _Achsabsteckung_Punkt_Höhen(1) Is Nothing Then
                PE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, 0)
            Else
                PE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, _Achsabsteckung_Punkt_Höhen(1).ci)
            End If
            ' Y and X are zeroed and the axis measures at A and E are set before Init and Rechnen,
            ' which must run before Abstecken uses the current position as Altpunkt.
            Kp = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung()
            Kp.Höhen = True
            Kp.PA = PA
            Kp.PE = PE
            Kp.Y = 0
            Kp.X = 0
            Kp.PAX = _Achsabsteckung_Achse_Maß_A
            Kp.PEX = _Achsabsteckung_Achse_Maß_E
            Kp.Init()
            Kp.Rechnen()

            Dim Position As PNR_gemittelte_Koordinaten = ermittle_Koordinaten_zu_aktueller_Position(txtAchsabsteckung_Antennenhöhe.Value)
            Kp.Altpunkt = New Global.NorbeTia.Formeln.Ortho(Position.Y, Position.X, Position.Z)
            Kp.Abstecken()
            ' The length is shown before the position check below, so it still appears when there
            ' is no valid fix.
            HeaderSG_Länge2.Label = Kp.StreckeGer.Strecke.ToString("0.000")
            HeaderSG_Länge_Hochformat.Text = HeaderSG_Länge2.Label

            ' A position with X or Y equal to 0 is treated as no fix: the offsets stay blank and
            ' their pictures stay hidden.
            If Position.X = 0 OrElse Position.Y = 0 Then Exit Sub
            ' After Abstecken, Kp.Y is shown as the cross offset DQ and Kp.X as the along offset
            ' DL.
            Dim DQ As Double = Kp.Y
            Dim DL As Double = Kp.X
            ' Example: a start height of 412.50 and a position height of 411.80 give DZ = 0.70. A
            ' start point without height gives DZ = 0.
            Dim DZ As Double = If(PA.Z = 0, 0, PA.Z - Position.Z)
            ' With slant measurement on an antenna that supports static mode, the antenna height
            ' is also subtracted. For example, 0.70 − 1.80 gives −1.10.
            If Globale_Objekte.GPS_Antenne IsNot Nothing AndAlso Globale_Objekte.GPS_Antenne.Verwendet_Schrägmessung _
            AndAlso Globale_Objekte.GPS_Antenne.Unterstützt_StatischenModus Then
                DZ -= txtAchsabsteckung_Antennenhöhe.Value
            End If
            ' In Z mode the absolute height of the position is shown instead of a difference.
            If AchsabsteckungZModus = eAchsabsteckungZ.Z Then DZ = Position.Z
            Absteckung_zeige_Messwert(HeaderAchsabsteckungDQ, DQ, False)
            Absteckung_zeige_Messwert(HeaderAchsabsteckungDL, DL, False)
            ' The last argument marks DZ as having no reference height when the start point has Z
            ' = 0.
            Absteckung_zeige_Messwert(HeaderAchsabsteckungDZ, DZ, PA.Z = 0)

            HeaderAchsabsteckungDLPic.Visible = True
            HeaderAchsabsteckungDQPic.Visible = True
            HeaderAchsabsteckungDZPic.Visible = True

            DetailView1.Invalidate()

        End If
    End Sub

    ''' <summary>
    ''' Ermittelt aus der aktuell vorliegenden GPS-Messung die Koordinaten für eine Position mit ausgewählter Antennenhöhe
    ''' </summary>
    ''' <param name="Antennenhöhe">Antennenhöhe</param>
    ''' <remarks></remarks>
    Public Function ermittle_Koordinaten_zu_aktueller_Position(ByVal Antennenhöhe As Double) _
                    As PNR_gemittelte_Koordinaten
        ' The antenna height is passed through together with the last height difference and the
        ' form's current GPS data.
        Return Funktionen.GPS.ermittle_Koordinaten_zu_aktueller_Position(Antennenhöhe, _letzte_Höhendifferenz, _
                                                                         _GPS_Daten)
    End Function

    ''' <summary>
    ''' Eigene Funktion für das Nachfragen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdMessung_StartStop_SG_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' While a re-measurement runs, a click only stops it and does nothing else.
        If _Nachmessung_läuft Then
            Messung_läuft = False
            Exit Sub
        End If

        ' A new measurement needs both line points, and an empty value, blank text or "0" counts
        ' as missing. The GoTo jumps skip the prompt when both are present.
        If Not Messung_läuft Then
            If txtSG_Punkt_A.Value Is Nothing OrElse txtSG_Punkt_A.Text.Trim = "" OrElse _
               txtSG_Punkt_A.Text.Trim = "0" Then GoTo frage
            If txtSG_Punkt_E.Value Is Nothing OrElse txtSG_Punkt_E.Text.Trim = "" OrElse _
               txtSG_Punkt_E.Text.Trim = "0" Then GoTo frage
            GoTo start
frage:
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen( _
                        "Bitte zunächst Anfangs- und Endpunkt der Linie angeben!", _
                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, -1)
            ' Focus goes to the first missing point field.
            If txtSG_Punkt_A.Value Is Nothing OrElse txtSG_Punkt_A.Text.Trim = "" OrElse txtSG_Punkt_A.Text.Trim = "0" Then
                txtSG_Punkt_A.SetFocus()
            Else : txtSG_Punkt_E.SetFocus()
            End If
            Exit Sub

        End If
start:

        'sofort in lokale variable gehen :-)
        Dim Messung_beginnen As Boolean = Not Messung_läuft

        'bei neuer Messung und "alten" Meßwerten Nachfragen
        If Messung_beginnen AndAlso _zuletzt_gemessene_PNR_Achsabsteckung <> "" AndAlso _
                _zuletzt_gemessene_PNR_Achsabsteckung.Trim <> txtSG_Punkt_N.Text.Trim Then

            Dim Titel As String = "Meßwerte zu PNR " & _zuletzt_gemessene_PNR_Achsabsteckung & " vorhanden!"
            Dim AntwortIndex As Integer
            Const AntwortIndex_Speichern As Integer = 0
            Const AntwortIndex_Verwerfen As Integer = 1
            Const AntwortIndex_Abbrechen As Integer = 2

            ' The cancel entry is passed as the default answer index.
            AntwortIndex = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(Titel, AntwortIndex_Abbrechen, _
                                    {"Meßwerte speichern", "Meßwerte verwerfen", "Abbrechen"}, -1)

            Select Case AntwortIndex
                Case AntwortIndex_Speichern

                    ' The field is switched to the old point number so the transfer stores the
                    ' readings under it, and it is restored whether or not the transfer succeeds.
                    ' A failed transfer aborts the start.
                    Dim PNR_aktuell As String = txtSG_Punkt_N.Text.Trim

                    'ob automatisch oder per Maus eingegeben hier eingesetzte PNR übernehmen
                    txtSG_Punkt_N.Value = _zuletzt_gemessene_PNR_Achsabsteckung

                    If Not Aktuelle_Achsabsteckung_zu_Zielpunkten_übertragen(True) Then
                        txtSG_Punkt_N.Value = PNR_aktuell
                        Exit Sub
                    End If

                    txtSG_Punkt_N.Value = PNR_aktuell

                Case AntwortIndex_Verwerfen
                    'nichts spezielles

                Case AntwortIndex_Abbrechen
                    'auswahl zurücksetzen :-)
                    txtSG_Punkt_N.Value = _zuletzt_gemessene_PNR_Achsabsteckung
                    ' Cancel puts the old number back into the field and leaves the pending
                    ' readings untouched.
                    txtSG_Punkt_N.SetFocus()
                    Exit Sub
            End Select

        End If

        ' Starting clears every record buffer and maximum so a new evaluation never mixes in
        ' earlier epochs. It also records the point number that later prompts compare against.
        If Messung_beginnen Then

            _Messung_letzter_GGA_Satz = Nothing
            _Messung_GGA.Clear()
            _Messung_LLQ.Clear()
            _Messung_GGQ.Clear()
            _Messung_GSA.Clear()
            _Messung_GST.Clear()
            _Messung_SV = 0
            _Messung_max_KQ = 0
            _Messung_max_DOP = 0
            _Messung_max_Abweichung_Epochen = 0
            _Messung_max_Abweichung_Mittel = 0
            _Messung_letzte_BasisStation = ""
            _zuletzt_gemessene_PNR_Achsabsteckung = txtSG_Punkt_N.Text.Trim
            _Schrägmessung_Achsabsteckung_durchgeführt = False

        Else
            Messung_läuft = False
        End If

        XYZ_Koordinatenbutton_aktualisieren()

        ' The licence and data checks run after the buffers were cleared, so a refused start still
        ' discards the old readings.
        If Messung_beginnen AndAlso Globale_Objekte.Lizenz.Modul_GPS_Erfassung = 0 Then
            Messung_läuft = False
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen( _
                        "Für das Modul 'GPS-Erfassung' liegt keine Lizenz vor!" & _
                Environment.NewLine & Environment.NewLine & _
                            "Bitte wenden Sie sich an IXRITRA, um eine (Demo-) Lizenz zu erhalten.", _
                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, -1)
            Exit Sub
        End If


        If Messung_beginnen AndAlso Not _GPS_Daten_Übertragung_aktiv Then
            Messung_läuft = False
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine aktuellen GPS-Daten vorhanden!" & _
                Environment.NewLine & Environment.NewLine & _
                "Bitte prüfen Sie, ob eine Verbindung zum Empfänger besteht.", _
                MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, -1)
            Exit Sub
        End If

        '---------------------------
        'Meßwerte holen!
        '---------------------------
        Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(_GPS_Daten, 3, True)

        If Messung_beginnen Then

            Funktionen.GPS.Messungsverzögerung(cmdMessung_StartStop_SG)

            Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_läuft)
            ' The button text changes to a stop label with a counter starting at 0.
            cmdMessung_StartStop_SG.Text = "Stop (0)"
            cmdMessung_StartStop_SG.Focus()

        Else

            ' On stop the buffers are evaluated for display with True and Double.MinValue. The
            ' transfer later evaluates them again with False and the real antenna height.
            Nachmessung_prüfen()

            Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_beendet)
            cmdMessung_StartStop_SG.Text = "Messung starten"

            GPS_Messdaten_auswerten(_Messung_GGQ, _Messung_GGA, _Messung_GSA, _Messung_LLQ, _Messung_GST, True, Double.MinValue)

        End If

        ' The button is repainted and DoEvents runs so the new label shows before the handler
        ' returns.
        cmdMessung_StartStop_SG.Update()
        cmdMessung_StartStop_SG.Refresh()
        cmdMessung_StartStop_SG.Invalidate()

        Application.DoEvents()

        Messung_läuft = Messung_beginnen ' ja, nun wieder die Membervariable setzen

    End Sub


    ''' <summary>
    ''' Stops a running measurement through the start/stop handler's stop path, discards the
    ''' readings, returns the selection to txtPNR_N and clears the pending number so no prompt
    ''' appears on the next start.
    ''' </summary>
    Private Sub cmdSG_Abbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                cmdSG_Abbrechen.Click


        If Messung_läuft Then
            cmdMessung_StartStop_SG_Click(Nothing, Nothing)
        End If
        Messung_Verwerfen(True)

        DetailView1.SelectedItem = txtPNR_N
        _zuletzt_gemessene_PNR_Achsabsteckung = ""

    End Sub

    Private Sub cmdSG_Übernehmen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                cmdSG_Übernehmen.Click

        ' Focus moves back to the accept button only when the transfer failed, the detail view is
        ' not focused and page 3 is shown. The pending number is cleared even when the transfer
        ' fails.
        If _
            Not Aktuelle_Achsabsteckung_zu_Zielpunkten_übertragen(True) AndAlso _
            Not DetailView1.Focused AndAlso DetailView1.CurrentPageIndex = 3 Then cmdSG_Übernehmen.Focus()

        _zuletzt_gemessene_PNR_Achsabsteckung = ""

    End Sub

    ''' <summary>
    ''' Returns False without changing any point if a measurement is running, no GGA records exist,
    ''' the demo point limit is reached or the point number is blank or "0".
    ''' </summary>
    Private Function Aktuelle_Achsabsteckung_zu_Zielpunkten_übertragen(ByVal direkt_neuen_Zielpunkt_anlegen As Boolean) As Boolean
        If Messung_läuft Then
            Beep()
            Return False
        End If
        If _Messung_GGA.Count = 0 Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Messwerte vorhanden, bitte zunächst Messung durchführen!", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, -1)
            Return False
        End If
        If Globale_Objekte.Demomodus AndAlso _GPS_Punkte.Count >= Globale_Objekte.Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Globale_Objekte.Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!", _
                                MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, -1)
            Return False
        End If

        'Details aktualisieren
        Aktualisiere_Detailview_Werte(True)

        If txtSG_Punkt_N.Value Is Nothing OrElse txtSG_Punkt_N.Value.ToString.Trim = "0" _
                    OrElse txtSG_Punkt_N.Value.ToString.Trim = "" Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Punkt eingeben.", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, -1)
            txtSG_Punkt_N.SetFocus()
            Return False
        End If


        Funktionen.Cursor_Waitcursor()
        Application.DoEvents()

        'den neuen Punkt "anhängen" an aktuellen Punkt, der durch Eingabe zur Liste hinzugefügt wurde (siehe Select_Case txtPNR_TextChanged)
        _GPS_Punkte(Position_aktuell).Bemerkung_intern = String.Empty
        ' If the displayed point is not the last list entry, it is saved and the display moves to
        ' the last entry. If it is the last entry and already has coordinates, it is only saved.
        If Position_aktuell <> _GPS_Punkte.Count - 1 Then
            'alten Punkt abspeichern
            Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)
            'einen neuen Punkt anlegen
            Position_aktuell = _GPS_Punkte.Count - 1
            Aktuellen_GPS_Punkt_anzeigen(False)
        ElseIf _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden Then
            'alten Punkt abspeichern
            Angezeigten_GPS_Punkt_in_Liste_aktualisieren(False, False, True, True)
        End If

        'sicherheitshalber Daten vom Initialpunkt übernehmen - UND TESTEN OB EINER EBSTEHEN SOLLTE 
        If _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden Then Neupunkt_hinzu(-1, False, False, True)

        'nun mit Soll GPS_Koordinaten füllen
        Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung

        ' The stake-out page's number, antenna height, SY and remark are copied into the main
        ' point fields before the evaluation fills in coordinates.
        txtPNR_N.Value = txtSG_Punkt_N.Value
        txtAntennenhöhe.Value = txtAchsabsteckung_Antennenhöhe.Value
        txtSY.Value = txtAchsabsteckung_SY.Value
        txtBemerkungZielpunkt.Value = txtAchsabsteckung_Bemerkung.Value

        'Fotos
        _Foto_Dateinamen.Clear()
        ' The photo list and the slant flag of the stake-out page replace those of the main point.
        _Foto_Dateinamen.AddRange(_Foto_Dateinamen_Achsabsteckung)
        _Schrägmessung_durchgeführt = _Schrägmessung_Achsabsteckung_durchgeführt

        'Messwerte einsetzen!
        GPS_Messdaten_auswerten(_Messung_GGQ, _Messung_GGA, _Messung_GSA, _Messung_LLQ, _Messung_GST, False, txtAchsabsteckung_Antennenhöhe.Value)

        Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_gespeichert)

        Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)

        ' With direkt_neuen_Zielpunkt_anlegen, a new empty point is appended and its number is
        ' carried into the stake-out field; otherwise the field is reset to "0".
        If direkt_neuen_Zielpunkt_anlegen Then
            Neupunkt_hinzu(-1, False, False, False)
            txtSG_Punkt_N.Value = txtPNR_N.Value

        Else
            txtSG_Punkt_N.Value = "0"
        End If

        ' The buffers are discarded only after evaluation and saving, so the transferred readings
        ' cannot be stored twice.
        Messung_Verwerfen(True)
        HeaderAchsabsteckungPosition.Label = Funktionen.Neupunktposition_Buttontext(_GPS_Punkte.Count, _GPS_Punkte.Count)

        'Reset auf 0
        Achsabsteckung_Felder_vorbelegen()
        XYZ_Koordinatenbutton_aktualisieren()

        Funktionen.Cursor_Default()

        'als Default den Startmessungbutton setzen!
        cmdMessung_StartStop_SG.Focus()
        Return True
    End Function

    ''' <summary>
    ''' Checks the entered number against existing points and passes cmdSG_Punkt_N along with it.
    ''' </summary>
    Private Sub txtSG_Punkt_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles _
                txtSG_Punkt_N.LostFocus


        Neupunktnummer_vorhanden_prüfen( _
                    txtSG_Punkt_N.Text, _
                    cmdSG_Punkt_N _
                )
    End Sub


    ''' <summary>
    ''' Clicking the Y or X header shows the details of the stake-out point, refreshes its
    ''' coordinate display if they were changed, and then returns focus to txtPNR_Absteckung.
    ''' </summary>
    Private Sub HeaderAbstPkt_Y_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles _
            HeaderAbstPkt_Y.Clicked, _
            HeaderAbstPkt_Y.LabelClicked, _
            HeaderAbstPkt_X.Clicked, _
            HeaderAbstPkt_X.LabelClicked

        Dim it As Resco.Controls.DetailView.Item = Nothing

        Dim Punkt As Punkt = Nothing
        Dim Lage As Lage = Nothing
        Dim Höhe As Höhe = Nothing

        If sender Is HeaderAbstPkt_X OrElse sender Is HeaderAbstPkt_Y Then
            it = txtPNR_Absteckung
            Punkt = _Absteckpunkt
            Lage = _Absteckpunkt_Lage
            Höhe = _Absteckpunkt_Höhe
        End If

        Dim Ändern_Position As Boolean
        ' Details are shown only when both the point and its position exist; a missing height is
        ' allowed.
        If Punkt IsNot Nothing AndAlso Lage IsNot Nothing Then
            Funktionen.Punktdetails_anzeigen(Punkt, Lage, Höhe, Ändern_Position)
            If Ändern_Position Then Absteckpunkt_Koordinatenanzeige_aktualisieren()
        End If

        If it IsNot Nothing Then
            DetailView1.SelectedItem = it
            DetailView1.Focus()
            it.SetFocus()
        End If
    End Sub


    ''' <summary>
    ''' A right-click opens the stake-out mode configuration with the current determination mode and
    ''' reference direction, then sets focus back to the stake-out start button.
    ''' </summary>
    Private Sub cmdAbsteckmodus_Rechtsklick(ByVal sender As MideVo_Controls.ImageButton_MideVo) _
                Handles cmdAbsteckmodus.Rechtsklick
        Funktionen.GPS.Absteckmodus_konfigurieren(Absteckwerte_Bestimmungsart, _Absteckwerte_Bezugsrichtung, Me)
        cmdMessung_StartStop_Absteckung.Focus()

    End Sub


#End Region

#End Region

End Class
