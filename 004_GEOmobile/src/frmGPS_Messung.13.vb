' Evaluates GPS measurement data for a single coordinate pair, runs a repeat measurement, and
' draws a bubble-level image on the form. GPS_Messdaten_auswerten compares the stored maxima
' _Messung_max_KQ, _Messung_max_DOP and _Messung_max_Abweichung_Mittel with their limits and
' offers to discard the measurement. It then writes the record lists into the current entry of
' _GPS_Punkte. Nachmessung_durchführen drops epochs that lie too far from the mean and collects
' replacement epochs, writing the cleaned lists and new maxima back into the _Messung_* fields
' only when replacements were gathered. Both measurement methods use
' Antennenhöhe_für_Koordinatenkorrektur, which follows whichever start/stop button is visible.
' Zeige_Libelle keeps one cached bitmap and its last angles so it redraws only on change.
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Resco.Controls.AdvancedList
Imports Resco.Controls.CommonControls
Imports Resco.Controls.OutlookControls
Imports NorbeTia.GPS
Imports System.Media
Imports Microsoft.WindowsCE.Forms
Imports Resco.Controls.DetailView
Imports NorbeTia.Basis.Funktionen

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Deklaration"

    ' Messung

    ' Nachmessungen

    'Variable für die aktualisierung der grafischen Anzeige

#End Region

#Region "Einzelnes Koordinatenpaar"

    ''' <summary>
    ''' The limit check runs only with an antenna object and at least one GGA record. Each exceeded
    ''' limit adds one paragraph to the message. The method continues after either dialog answer:
    ''' only nur_Grenzwerte_prüfen stops it before the record lists are written into the current
    ''' point.
    ''' </summary>
    Private Sub GPS_Messdaten_auswerten(ByVal Messdaten_GGQ As List(Of GPS_Datensatz), ByVal Messdaten_GGA As List(Of GPS_Datensatz), ByVal Messdaten_GSA As List(Of GPS_Datensatz), ByVal Messdaten_LLQ As List(Of GPS_Datensatz), ByVal Messdaten_GST As List(Of GPS_Datensatz), Optional ByVal nur_Grenzwerte_prüfen As Boolean = False, Optional ByVal Antennenhöhe As Double = Double.MinValue)

        ' Prüfen, ob Grenzwerte überschritten werden.
        If Not (GPS_Antenne Is Nothing) AndAlso Messdaten_GGA.Count > 0 Then
            ' An empty string after the three checks means no limit was exceeded, and no dialog is
            ' shown.
            Dim sMeldung As String = ""
            If _Messung_max_KQ > _GPS_KQ_Grenzwert Then
                sMeldung = "Grenzwert für KQ wurde überschritten (KQ: " & _Messung_max_KQ.ToString("0.000") & " m > Grenzwert: " & _GPS_KQ_Grenzwert.ToString("0.000") & " m)!" 'mlg "Limit value of RMS has been exceeded (RMS: " & _Messung_max_KQ.ToString("0.000") & " m > Limit value: " & _GPS_KQ_Grenzwert.ToString("0.000") & " m)!"
            End If
            If _Messung_max_DOP > _GPS_DOP_Grenzwert Then
                If sMeldung <> "" Then
                    sMeldung += Environment.NewLine + Environment.NewLine
                End If
                sMeldung += "Grenzwert für DOP wurde überschritten (DOP: " & _Messung_max_DOP.ToString("0.0") & " > Grenzwert: " & _GPS_DOP_Grenzwert.ToString("0.0") & ")!" 'mlg "Limit value of DOP has been exceeded (DOP: " & _Messung_max_DOP.ToString("0.0") & " > Limit value: " & _GPS_DOP_Grenzwert.ToString("0.0") & ")!"
            End If
            ' The mean deviation is tested against half the epoch limit. With a limit of 0.040 m,
            ' a deviation of 0.025 m exceeds 0.020 m and is reported.
            If _Messung_max_Abweichung_Mittel > _GPS_Epochen_Grenzwert / 2 Then
                If sMeldung <> "" Then
                    sMeldung += Environment.NewLine + Environment.NewLine
                End If
                sMeldung += "Grenzwert für die max. Abweichung einer Einzelmessung vom Mittel wurde überschritten (" & _Messung_max_Abweichung_Mittel.ToString("0.000") & " m > Grenzwert: " & _GPS_Epochen_Grenzwert.ToString("0.000") & " m / 2)!" 'mlg "Limit value of Maximum deviation of a single measurement from the mean has been exceeded (" & _Messung_max_Abweichung_Mittel.ToString("0.000") & " m > Limit value: " & _GPS_Epochen_Grenzwert.ToString("0.000") & " m / 2)!"
            End If
            If sMeldung <> "" Then
                ' The selected detail item, or else the active control, is captured before the
                ' modal dialog so focus can be given back after it closes.
                Dim aktLstItem As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
                    Dim hActControl As Windows.Forms.Control = Nothing
                    If aktLstItem Is Nothing Then
                        hActControl = Funktionen.ActiveControl(Me)
                    End If

                    sMeldung += Environment.NewLine + Environment.NewLine + "Messung verwerfen?" 'mlg "Dismiss measurement?"
                    Dim sReturnValue As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen(sMeldung, Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxDefaultButton.Button1, Windows.Forms.MessageBoxIcon.Question, Windows.Forms.MessageBoxDefaultButton.Button2)
                    ' Yes calls Messung_Verwerfen(True). No keeps the data and zeroes the maxima,
                    ' so a later call with unchanged values stays silent.
                    If sReturnValue = MsgBoxResult.Yes Then
                        Messung_Verwerfen(True)
                    Else
                        ' Grenzwerte zurücksetzen, damit der Dialog nur einmal angezeigt wird.
                        _Messung_max_KQ = 0
                        _Messung_max_DOP = 0
                        _Messung_max_Abweichung_Epochen = 0
                        _Messung_max_Abweichung_Mittel = 0
                    End If
                    ' If there was neither a selected item nor an active control, the Focus call
                    ' fails and the exception is swallowed, as is any other focus error.
                    Try

                        If Not (aktLstItem Is Nothing) Then
                            aktLstItem.SetFocus()
                        Else
                            hActControl.Focus()
                        End If
                    Catch ex As Exception
                        ' nichts machen 
                    End Try

            End If
        End If

        ' In check-only mode the point data is left untouched.
        If nur_Grenzwerte_prüfen Then
            Exit Sub
        End If

        If Funktionen.GPS.GPS_Koordinaten_Log Then
            ' The point number is copied into the point only while coordinate logging is enabled.
            _GPS_Punkte(Position_aktuell).PNR = txtPNR_N.Text
        End If

        ' Double.MinValue is the marker for "no height passed", in which case the measurement text
        ' box height is used. The same choice is repeated in the tilt correction below.
        Funktionen.GPS.GPS_Messdaten_zu_Punkteigenschaften(_GPS_Punkte(Position_aktuell), Messdaten_GGQ, Messdaten_GGA, Messdaten_GSA, Messdaten_LLQ, Messdaten_GST, _Messung_SV, If(Antennenhöhe = Double.MinValue, txtAntennenhöhe.Value, Antennenhöhe), _letzte_Höhendifferenz)

        If _Schrägmessung_durchgeführt Then
            ' die Antennenhöhe muss wieder zur Höhe addiert werden, falls eine Schrägstellung vorlag --> durch die Antennenhöhenkorrektur wurde die Höhe bereits um die Antennenhöhe reduziert
            _GPS_Punkte(Position_aktuell).Z_Koordinate += If(Antennenhöhe = Double.MinValue, txtAntennenhöhe.Value, Antennenhöhe)
            ' The GPS-side height gets the same correction as the working height.
            _GPS_Punkte(Position_aktuell).Z_Koordinate_GPS += If(Antennenhöhe = Double.MinValue, txtAntennenhöhe.Value, Antennenhöhe)
        End If

        'PNR automatisch erhöhen 
        If Messdaten_GGA.Count > 0 Then
            ' The point number search runs only when GGA data existed; with no GGA records the
            ' point keeps its current number.
            PNR_Suchmessung()
        End If

        XYZ_Koordinatenbutton_aktualisieren()

        ' The dummy-mode index advances on every evaluation that reaches this point, including
        ' ones with no GGA records.
        GPS_Dummymodus_Index += 1

    End Sub

    ''' <summary>
    ''' Picks the antenna height of the active mode by checking the measurement, stakeout and axis
    ''' stakeout buttons in that order; the first visible one wins. The result is 0 when none is
    ''' visible or reading the value throws. Callers invoke it anew for each coordinate computation.
    ''' </summary>
    Private Function Antennenhöhe_für_Koordinatenkorrektur() As Double
        Try
            If cmdMessung_StartStop.Visible Then
                Return txtAntennenhöhe.Value
            ElseIf cmdMessung_StartStop_Absteckung.Visible Then
                Return txtAbsteckung_Antennenhöhe.Value
            ElseIf cmdMessung_StartStop_SG.Visible Then
                Return txtAchsabsteckung_Antennenhöhe.Value
            End If
        Catch ex As Exception

        End Try

        Return 0
    End Function

    'Nachmessung------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Nachmessung_durchführen()
        ' Works on copies of the five record lists. Each pass computes the mean of the GGA epochs,
        ' removes epochs whose horizontal distance from the mean exceeds half of
        ' Parameter.GPS_Abweichung_Epochen_max, and then gathers fresh epochs until the original
        ' count is reached again. A pass that removes nothing ends the loop. The _Messung_* fields
        ' change only if replacement epochs were gathered and the count matches.
        Try
            ' Without GGA epochs there is no mean to test against.
            If _Messung_GGA.Count <= 0 Then Exit Sub

            _Nachmessung_läuft = True
            ' Messung_läuft doubles as the cancel signal: the wait loop below exits as soon as it
            ' becomes False.
            Messung_läuft = True

            Dim bKoordinatenberechnung_durchgeführt As Boolean = False

            Dim SV As Integer = 0
            Dim max_KQ As Double = 0
            Dim max_DOP As Double = 0
            Dim max_Abw_Einzelepochen As Double = 0
            Dim max_Abw_Mittel As Double = 0

            ' The copies let outliers be removed without touching _Messung_* until the final
            ' write-back.
            Dim Korrigierte_NAH_Messung_GGQ As New List(Of GPS_Datensatz)
            Korrigierte_NAH_Messung_GGQ.AddRange(_Messung_GGQ)
            Dim Korrigierte_NAH_Messung_LLQ As New List(Of GPS_Datensatz)
            Korrigierte_NAH_Messung_LLQ.AddRange(_Messung_LLQ)
            Dim Korrigierte_NAH_Messung_GSA As New List(Of GPS_Datensatz)
            Korrigierte_NAH_Messung_GSA.AddRange(_Messung_GSA)
            Dim Korrigierte_NAH_Messung_GST As New List(Of GPS_Datensatz)
            Korrigierte_NAH_Messung_GST.AddRange(_Messung_GST)
            Dim Korrigierte_NAH_Messung_GGA As New List(Of GPS_Datensatz)
            Korrigierte_NAH_Messung_GGA.AddRange(_Messung_GGA)
            ' Set once replacement epochs have been gathered. Without it, a clean first pass
            ' leaves the original data unchanged.
            Dim NA_Messung_Anzahl_GGA_Sätze_ist_heterogen As Boolean = False
            Dim i_Durchlauf As Integer = 0
            ' Example: a limit of 0.05 m gives 0.025 m as the allowed distance of a single epoch
            ' from the mean.
            Dim Abweichung_Epochen_max_halbiert As Double = Parameter.GPS_Abweichung_Epochen_max / 2
            Dim Anzahl_GGA_Sätze_ist_start As Integer = 0
            ' The target count is the original number of GGA epochs; replacement epochs are
            ' gathered until it is reached again.
            Dim NA_Messung_Anzahl_GGA_Sätze_ist As Integer = Korrigierte_NAH_Messung_GGA.Count
            Dim NA_Messung_X_Korr As Double
            Dim NA_Messung_Y_Korr As Double
            Dim NA_Messung_Z_Korr As Double

            Dim NA_Messung_X_Korr_Satz As Double
            Dim NA_Messung_Y_Korr_Satz As Double
            Dim NA_Messung_Z_Korr_Satz As Double
            Dim Nachmessung_i_Punktabstand As Double
            Dim PunktSätze_zur_Koordinatenberechnung As List(Of GPS_Datensatz)

            ' The counter is incremented before the body runs, so with a maximum of 3 the passes
            ' are numbered 1 to 4. On pass 4 any outlier ends the method through the ElseIf branch
            ' without a write-back.
            Do While i_Durchlauf <= _Nachmessung_max_Anzahl_Durchläufe
                i_Durchlauf += 1
                ' Durchlauf
                Anzahl_GGA_Sätze_ist_start = 0
                If bKoordinatenberechnung_durchgeführt = False Then
                    ' The log header is written only before the first coordinate computation.
                    If Funktionen.GPS.GPS_Koordinaten_Log Then
                        Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "PNR " & txtPNR_N.Text & " *** VOR NACHMESSUNG ***", eLogdatei_Datumsausgabe.immer)
                    End If

                End If
                ' The argument Not bKoordinatenberechnung_durchgeführt is True only for this first
                ' computation of the mean.
                Funktionen.GPS.Koordinaten_aus_Messdaten(Korrigierte_NAH_Messung_GGA, NA_Messung_Y_Korr, NA_Messung_X_Korr, NA_Messung_Z_Korr, 0, False, False, , , , , , , , Not bKoordinatenberechnung_durchgeführt, , , Antennenhöhe_für_Koordinatenkorrektur)
                bKoordinatenberechnung_durchgeführt = True

                ' Die Abstände der Einzelmessungen zum Mittel prüfen
                For j As Integer = Korrigierte_NAH_Messung_GGA.Count - 1 To 0 Step -1
                    ' Ermitteln der Entfernung
                    PunktSätze_zur_Koordinatenberechnung = New List(Of GPS_Datensatz)
                    ' Each epoch is computed alone to get its own position. Walking j downward
                    ' means a removal at j cannot shift the indexes still to be visited.
                    PunktSätze_zur_Koordinatenberechnung.Add(Korrigierte_NAH_Messung_GGA(j))
                    Funktionen.GPS.Koordinaten_aus_Messdaten(PunktSätze_zur_Koordinatenberechnung, NA_Messung_Y_Korr_Satz, NA_Messung_X_Korr_Satz, NA_Messung_Z_Korr_Satz, , , , , , , , , , , , , , Antennenhöhe_für_Koordinatenkorrektur)

                    ' Richtungswinkel fills Nachmessung_i_Punktabstand with the distance between
                    ' the mean and the single epoch.
                    Funktionen.Richtungswinkel(Nachmessung_i_Punktabstand, Nothing, NA_Messung_Y_Korr, NA_Messung_X_Korr, NA_Messung_Y_Korr_Satz, NA_Messung_X_Korr_Satz, True)
                    If Nachmessung_i_Punktabstand > Abweichung_Epochen_max_halbiert Then
                        Anzahl_GGA_Sätze_ist_start += 1

                        'Einzelpunkt aus der Liste entfernen
                        If Korrigierte_NAH_Messung_GGQ.Count = Korrigierte_NAH_Messung_GGA.Count Then Korrigierte_NAH_Messung_GGQ.Remove(Korrigierte_NAH_Messung_GGQ(j))
                        If Korrigierte_NAH_Messung_LLQ.Count = Korrigierte_NAH_Messung_GGA.Count Then Korrigierte_NAH_Messung_LLQ.Remove(Korrigierte_NAH_Messung_LLQ(j))
                        If Korrigierte_NAH_Messung_GST.Count = Korrigierte_NAH_Messung_GGA.Count Then Korrigierte_NAH_Messung_GST.Remove(Korrigierte_NAH_Messung_GST(j))

                        Korrigierte_NAH_Messung_GGA.Remove(Korrigierte_NAH_Messung_GGA(j))

                    End If
                Next

                'Neuberechnung wenn ps erhöht
                If Anzahl_GGA_Sätze_ist_start = 0 Then
                    ' If no replacements were gathered, or the count does not match the target,
                    ' the loop ends and the original _Messung_* data stays as it was.
                    If NA_Messung_Anzahl_GGA_Sätze_ist_heterogen = False OrElse Korrigierte_NAH_Messung_GGA.Count <> NA_Messung_Anzahl_GGA_Sätze_ist Then
                        Exit Do
                    Else
                        'neu Berechnen
                        '-----------------------------------------------------------
                        max_Abw_Einzelepochen = 0
                        max_Abw_Mittel = 0
                        ' The cleaned set is recomputed to obtain the new maximum deviations. KQ
                        ' is then taken from the GST, GGQ and LLQ records together, and DOP from
                        ' the GSA records.
                        Funktionen.GPS.Koordinaten_aus_Messdaten(Korrigierte_NAH_Messung_GGA, NA_Messung_Y_Korr, NA_Messung_X_Korr, NA_Messung_Z_Korr, 0, False, False, , , , , , , , False, max_Abw_Einzelepochen, max_Abw_Mittel, Antennenhöhe_für_Koordinatenkorrektur)
                        PunktSätze_zur_Koordinatenberechnung = New List(Of GPS_Datensatz)
                        PunktSätze_zur_Koordinatenberechnung.AddRange(Korrigierte_NAH_Messung_GST)
                        PunktSätze_zur_Koordinatenberechnung.AddRange(Korrigierte_NAH_Messung_GGQ)
                        PunktSätze_zur_Koordinatenberechnung.AddRange(Korrigierte_NAH_Messung_LLQ)
                        max_KQ = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(PunktSätze_zur_Koordinatenberechnung, _GPS_KQ_prüfen_DB)
                        PunktSätze_zur_Koordinatenberechnung.Clear()
                        PunktSätze_zur_Koordinatenberechnung.TrimExcess()
                        max_DOP = Global.NorbeTia.GPS.Funktionen.DOP(Korrigierte_NAH_Messung_GSA, _GPS_DOP_prüfen_DB)

                        'Statistik
                        '0
                        _Messung_GGA.Clear()
                        ' Each field list is cleared and refilled rather than replaced, so the
                        ' field keeps the same list object.
                        _Messung_GGA.TrimExcess()
                        _Messung_GGA.AddRange(Korrigierte_NAH_Messung_GGA)
                        '1
                        _Messung_GGQ.Clear()
                        _Messung_GGQ.TrimExcess()
                        _Messung_GGQ.AddRange(Korrigierte_NAH_Messung_GGQ)
                        '2
                        _Messung_LLQ.Clear()
                        _Messung_LLQ.TrimExcess()
                        _Messung_LLQ.AddRange(Korrigierte_NAH_Messung_LLQ)
                        '3
                        _Messung_GSA.Clear()
                        _Messung_GSA.TrimExcess()
                        _Messung_GSA.AddRange(Korrigierte_NAH_Messung_GSA)
                        '4
                        _Messung_GST.Clear()
                        _Messung_GST.TrimExcess()
                        _Messung_GST.AddRange(Korrigierte_NAH_Messung_GST)
                        '5
                        _Messung_SV = SV
                        '6
                        _Messung_max_KQ = max_KQ
                        '7
                        _Messung_max_DOP = max_DOP
                        '8
                        _Messung_max_Abweichung_Epochen = max_Abw_Einzelepochen
                        '9
                        _Messung_max_Abweichung_Mittel = max_Abw_Mittel

                        Exit Do
                    End If
                    '-----------------------------------------------------------
                ElseIf i_Durchlauf > _Nachmessung_max_Anzahl_Durchläufe Then

                    ' Too many passes: the working copies are discarded and the fields keep their
                    ' previous values.
                    Exit Sub
                Else

                    ' Each round waits about 250 ms in 20 ms steps while pumping messages, so the
                    ' button animation shows and a stop can clear Messung_läuft.
                    While Korrigierte_NAH_Messung_GGA.Count < NA_Messung_Anzahl_GGA_Sätze_ist

                        Nachmessung_Buttontext_aktualisieren()

                        Dim w_w As New Stopwatch
                        w_w.Start()
                        While w_w.ElapsedMilliseconds <= 250
                            Thread.Sleep(20)
                            Application.DoEvents()
                            ' Leaving here still runs the Finally block, which clears both flags.
                            If Messung_läuft = False Then Exit Sub
                        End While
                        w_w.Stop()
                        GPS_NMEA_Daten_holen()

                        ' The per-record statistics are zeroed so that Vermerke_Messdaten fills
                        ' them for the new epoch only.
                        SV = 0
                        max_KQ = 0
                        max_DOP = 0
                        max_Abw_Einzelepochen = 0

                        ' Eine erneute Messung muss durchgeführt werden.
                        If Funktionen.GPS.Vermerke_Messdaten(_GPS_Daten,
                            Korrigierte_NAH_Messung_GGQ,
                            Korrigierte_NAH_Messung_LLQ,
                            Korrigierte_NAH_Messung_GGA,
                            Korrigierte_NAH_Messung_GSA,
                            Korrigierte_NAH_Messung_GST,
                            _Messung_letzter_GGQ_Satz,
                            _Messung_letzter_LLQ_Satz,
                            _Messung_letzter_GGA_Satz,
                            _Messung_letzter_GSA_Satz,
                            _Messung_letzter_GST_Satz,
                            _Messung_letzte_BasisStation,
                            SV,
                            _GPS_KQ_prüfen_DB,
                            _GPS_DOP_prüfen_DB,
                            max_KQ,
                            max_DOP,
                            Not _Daten_aus_Datei_Testmodus,
                            max_Abw_Einzelepochen,
                            , Antennenhöhe_für_Koordinatenkorrektur) = False Then

                            ' A rejected epoch discards the whole measurement with False as the
                            ' argument and ends the repeat measurement.
                            Messung_Verwerfen(False)

                            Exit Sub

                        Else
                            ' Die Nachmessung endet nicht!
                            NA_Messung_Anzahl_GGA_Sätze_ist_heterogen = True

                        End If

                    End While

                End If

            Loop

        Catch ex As Exception
            ' Any error is shown in a dialog, and the Finally block still resets both flags.
            Funktionen.Fehlerdialog(ex, "Fehler bei der Nachmessung!") 'mlg "Error during control measurement!"
        Finally
            Messung_läuft = False
            _Nachmessung_läuft = False
        End Try
    End Sub

    ''' <summary>
    ''' Appends " ." on each call, giving lengths 2, 4, 6, 8 and 10. The sixth call reaches 12
    ''' characters and resets the text to empty, so the dots cycle. Only the first visible
    ''' start/stop button shows the text.
    ''' </summary>
    Private Sub Nachmessung_Buttontext_aktualisieren()
        _Nachmessung_Buttontext += " ."

        If _Nachmessung_Buttontext.Length > 10 Then
            _Nachmessung_Buttontext = String.Empty
        End If

        If cmdMessung_StartStop.Visible Then
            cmdMessung_StartStop.Text = _Nachmessung_Buttontext

        ElseIf cmdMessung_StartStop_Absteckung.Visible Then
            cmdMessung_StartStop_Absteckung.Text = _Nachmessung_Buttontext

        ElseIf cmdMessung_StartStop_SG.Visible Then
            cmdMessung_StartStop_SG.Text = _Nachmessung_Buttontext
        End If

    End Sub

    'Update 27.02.2011
    Private Function Zeige_Libelle() As Boolean

        ' While the flag is True, random angles are drawn and the bubble is shown even without a
        ' connected antenna supporting the level. The function returns True when the level is
        ' shown; otherwise it removes any cached image and returns False.
        Dim Nur_für_Testzwecke As Boolean = False 'bitte auf FALSE, beim veröffentlichen                       

        If Not GPS_Antenne Is Nothing Then
            ' The empty Then branch lets a connected antenna that supports the level fall through
            ' to drawing. Any other antenna jumps to hiding unless the test flag is set.
            If GPS_Antenne.Antenne_verbunden AndAlso GPS_Antenne.Unterstützt_Libelle Then
            ElseIf Nur_für_Testzwecke = False Then
                GoTo Libelle_unsichtbar
            End If
            Dim Libelle_Winkel_X As Double = GPS_Antenne.Libelle_Winkel_X
            Dim Libelle_Winkel_Y As Double = GPS_Antenne.Libelle_Winkel_Y

            If Nur_für_Testzwecke Then
                ' In test mode both angles are random values between 0 and 1 degree.
                Dim r As New Random(Now.Millisecond)
                Libelle_Winkel_X = r.NextDouble
                Libelle_Winkel_Y = r.NextDouble
            End If

            ' Redrawing happens only when an angle changed. A NaN angle never compares equal, so
            ' NaN angles redraw on every call.
            If _letzter_LibellenWinkel_X <> Libelle_Winkel_X OrElse _letzter_LibellenWinkel_Y <> Libelle_Winkel_Y Then
                If _ImgLibelle Is Nothing Then
                    ' A portrait screen gets a 36-pixel image and a landscape screen a 64-pixel
                    ' image, each scaled by the form's factors. The image is created once and then
                    ' reused.
                    If Funktionen.ist_Hochformat_Bildschirm() Then
                        _ImgLibelle = New Bitmap(CInt(36 * Skalierungsfaktor_X), CInt(36 * Skalierungsfaktor_Y)) 'Größen angepasst, damit die Buttongröße übereinstimmt um den Hintergrund für die Libelle zu übernehmen (25.04.14)
                    Else
                        _ImgLibelle = New Bitmap(CInt(64 * Skalierungsfaktor_X), CInt(64 * Skalierungsfaktor_Y))
                    End If
                End If


                If GPS_Antenne.Antenne_verbunden OrElse Nur_für_Testzwecke Then
                    ' Without tilt measurement, missing angles produce an empty level instead of a
                    ' bubble.
                    If Double.IsNaN(Libelle_Winkel_X) OrElse Double.IsNaN(Libelle_Winkel_Y) Then
                        If GPS_Antenne.Verwendet_Schrägmessung = False Then
                            GoTo Libelle_leer
                        End If
                    End If

                    Dim Bubble_Color As Color = Color.Red

                    ' Fix status 1 gives a yellow bubble, 2 a green one, and any other value red.
                    Select Case _letzter_Fix_Status
                        Case Is = 1
                            Bubble_Color = Color.Yellow
                        Case Is = 2
                            Bubble_Color = Color.Green
                    End Select

                    ' Degrees to radians; for example, 1° becomes about 0.01745.
                    Dim X_bogen As Double = Libelle_Winkel_X * System.Math.PI / 180
                    Dim Y_bogen As Double = Libelle_Winkel_Y * System.Math.PI / 180

                    Dim custom_color As Color = Color.Empty
                    ' With tilt measurement the bubble position is suppressed by setting NaN.
                    ' LawnGreen is passed as the custom colour while the antenna is currently
                    ' correcting the tilt.
                    If GPS_Antenne.Verwendet_Schrägmessung Then
                        If GPS_Antenne.Antenne_korrigiert_aktuell_Schrägstellung Then
                            custom_color = Color.LawnGreen
                        Else
                            custom_color = Color.Empty
                        End If
                        X_bogen = Double.NaN
                        Y_bogen = Double.NaN
                    End If

                    Funktionen.Libelle_zeichnen(_ImgLibelle, Bubble_Color, custom_color, X_bogen, Y_bogen, Nothing, False, 2, CInt(6 * Skalierungsfaktor_X)) 'Update 27.02.2011

                Else
Libelle_leer:
                    'Update 27.02.2011
                    Funktionen.Libelle_zeichnen(_ImgLibelle, Double.NaN, Double.NaN, Nothing, False, 2, CInt(2.5 * Skalierungsfaktor_X))
                End If

                ' One bitmap object is shared by all four picture items.
                ItemPic_Fix.Image = _ImgLibelle
                ItemPic_Fix_Absteckung.Image = ItemPic_Fix.Image
                ItemPic_Fix_Achsabsteckung.Image = ItemPic_Fix.Image
                ItemPic_Fix_Antennentest.Image = ItemPic_Fix.Image
            End If
            ' The angles are stored even when nothing was redrawn, and they are the reference for
            ' the next change test.
            _letzter_LibellenWinkel_X = Libelle_Winkel_X
            _letzter_LibellenWinkel_Y = Libelle_Winkel_Y

            Return True
        End If
Libelle_unsichtbar:
        ' eine eventuell vorhandene Libelle entfernen
        If _ImgLibelle IsNot Nothing Then

            ' The fix status is reset to 0 before the bitmap is released.
            Zeige_Fix_Status(0)

            _ImgLibelle.Dispose()
            _ImgLibelle = Nothing

            ' Einen ungültigen Winkel setzen, um das sofortige Neuzeichnen auszulösen sobald die Libelle wieder angezeigt wird.
            _letzter_LibellenWinkel_X = Double.MaxValue
            _letzter_LibellenWinkel_Y = Double.MaxValue

        End If

        ' False tells the caller that no level is shown.
        Return False

    End Function

#End Region

End Class
