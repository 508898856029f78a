' Handles several actions of the GPS measurement form: a popup with the computed coordinates and
' quality figures of the current point, a suggested reference height, the mean height offset of
' points with reference heights, the averaging of repeated measurements of one point number, tab
' switching by keyboard, point navigation and an antenna battery query. The code works on the
' shared point list _GPS_Punkte, the index Position_aktuell, the cached offset
' _letzte_Höhendifferenz and the per-number averages in _PNR_gemittelte_Koordinaten. The three
' _Bearbeiten flags decide whether dialogs are shown or results are applied silently. A user
' cancel sets Neuauswertung_wurde_abgebrochen for the caller. cmdXYZ_Click refreshes the height
' offset before it builds its text, so the local height it shows uses the current offset.
Imports MideVo_Controls
Imports Resco.Controls.DetailView
Imports NorbeTia.Basis

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Zeigt die gemessenen Koordinaten des aktuellen GPS-Punktes mit den Messinformationen an
    ''' </summary>    
    Private Sub cmdXYZ_Click(sender As Object, e As EventArgs) Handles cmdXYZ.Click
        ' Any exception ends in Fehlerdialog, after which focus still returns to cmdHinzu; the
        ' early Exit Sub below leaves before that focus call.
        Try
            'Koordinaten prüfen
            If Not _GPS_Punkte(Position_aktuell).GPS_Koordinaten_vorhanden Then
                ' A point without coordinates only gets an information box and no further
                ' computation.
                Messagebox_mit_Standardbuttons_anzeigen("Keine Koordinaten zum aktuellen Punkt vorhanden!",
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                Exit Sub
            End If

            'Definiere Variablen für die Koordinatenberechnung
            Dim GEO_Höhe_NHN As Double
            Dim Antennenhöhe_cm As Double

            Dim X As Double
            Dim Y As Double
            Dim Z As Double

            'Definiere und fülle Variablen mit dem maximalen Lage/Höhenabstand für Epochen, die benutzt wurden
            Dim max_Abweichung_Y As Double = Double.MinValue
            Dim max_Abweichung_Z As Double = Double.MinValue
            Dim max_Abweichung_X As Double = Double.MinValue
            Dim max_Abweichung_Lage As Double = Double.MinValue
            Dim max_Abweichung_Höhe As Double = Double.MinValue
            Dim max_Abweichung_3D As Double = Double.MinValue
            Dim max_Abweichung_Y_Epochen As Double = Double.MinValue
            Dim max_Abweichung_X_Epochen As Double = Double.MinValue

            ' There are two sources of coordinates: the stored epoch data when present, otherwise
            ' the point's saved measurement, for which the geoid value has to be found separately.
            If _GPS_Punkte(Position_aktuell).Messdaten.Count > 0 Then
                'Koordinatenberechnung anhand der Messdaten
                Antennenhöhe_cm = txtAntennenhöhe.Value
                ' After a slant measurement the height passed for the reduction is 0, while the
                ' entered antenna height still goes in as the last argument.
                If _Schrägmessung_durchgeführt Then Antennenhöhe_cm = 0
                ' The call takes Y before X, the reverse of the display order; the locals above
                ' are expected to receive the coordinates, the deviations and the geoid value.
                GPS.Koordinaten_aus_Messdaten(_GPS_Punkte(Position_aktuell).Messdaten, Y, X, Z, Antennenhöhe_cm, False, True,
                                   max_Abweichung_Y, max_Abweichung_X, max_Abweichung_Lage,
                                   max_Abweichung_Y_Epochen, max_Abweichung_X_Epochen, max_Abweichung_Höhe,
                                   GEO_Höhe_NHN, False, max_Abweichung_Z, max_Abweichung_3D,
                                   txtAntennenhöhe.Value)

                'Es liegen keine Messdaten vor
            Else
                'Extrahiere Koordinaten aus Messung
                ermittle_Koordinaten_aus_GPS_Messung(_GPS_Punkte(Position_aktuell), txtAntennenhöhe.Value, Y, X, Z, False)

                'Geoidundulation ermitteln
                If _GPS_Punkte(Position_aktuell).Geoidundulation = 0 Then
                    ' A stored undulation of 0 counts as not set, so the value is looked up from
                    ' the SQLite geoid table at the untransformed Y/X position.
                    GEO_Höhe_NHN = Geoid_Höhen_SQLite.Geoid_Höhe(Y, X, False)
                Else
                    GEO_Höhe_NHN = _GPS_Punkte(Position_aktuell).Geoidundulation
                End If
            End If

            ' The transformation runs after the geoid value is fixed, so the geoid lookup always
            ' uses the measured system and only the displayed coordinates are transformed.
            If Transformationssatz_für_GPS IsNot Nothing Then
                Transformationssatz_für_GPS.Transformiere_Einzelpunkt(X, Y, Z)
            End If

            'Nicht ermittelte Abweichungen auf 0 setzen
            If max_Abweichung_Y = Double.MinValue Then max_Abweichung_Y = 0
            ' Like the line above, each remaining deviation is reset independently, so a routine
            ' that filled only some of them still shows 0 for the rest.
            If max_Abweichung_X = Double.MinValue Then max_Abweichung_X = 0
            If max_Abweichung_Lage = Double.MinValue Then max_Abweichung_Lage = 0
            If max_Abweichung_3D = Double.MinValue Then max_Abweichung_3D = 0
            If max_Abweichung_Y_Epochen = Double.MinValue Then max_Abweichung_Y_Epochen = 0
            If max_Abweichung_X_Epochen = Double.MinValue Then max_Abweichung_X_Epochen = 0
            If max_Abweichung_Höhe = Double.MinValue Then max_Abweichung_Höhe = 0
            If max_Abweichung_Z = Double.MinValue Then max_Abweichung_Z = 0

            'Berechne und wende nach Bedarf Höhendifferenz an
            Höhendifferenz_anhand_Referenzhöhen()

            'Koordinaten in Popup darstellen            
            'Zuerst wird eine Überschrift definiert            
            Dim Überschrift_Punktnummer As String
            ' The heading names the point number only when the text box holds non-blank text.
            If txtPNR_N.Text IsNot Nothing AndAlso txtPNR_N.Text.Trim <> "" Then
                Überschrift_Punktnummer = "Gemessene Koordinaten zu PNR " & txtPNR_N.Text & ":"
            Else
                Überschrift_Punktnummer = "Gemessene Koordinaten:"
            End If

            'Initialisiere Standardmeldungstexte
            Dim Datum As String = _GPS_Punkte(Position_aktuell).Datum.ToString("dd.MM.yyyy HH:mm:ss")
            Dim Anzahl_Satelliten As String = _GPS_Punkte(Position_aktuell).SV
            Dim Anzahl_der_Epochen As Integer = _GPS_Punkte(Position_aktuell).Anzahl_der_Epochen
            Dim DOP_Text As String = ""
            Dim DOP_Wert As Double
            Dim KQ_Text As String
            Dim KQ_Wert As Double

            'Anpassen der Standardmeldungstexte anhand der Parameter
            Select Case Parameter.GPS_DOP_prüfen_interpretiert
                ' The DOP kind follows the project parameter; for any other setting DOP_Text stays
                ' empty and DOP_Wert stays 0.
                Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
                    DOP_Text = "HDOP: "
                    DOP_Wert = _GPS_Punkte(Position_aktuell).HDOP
                Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
                    DOP_Text = "PDOP: "
                    DOP_Wert = _GPS_Punkte(Position_aktuell).PDOP
            End Select

            ' The label says 2D only for nur_Pos and 3D for every other setting, while the value
            ' below is taken for just the two named cases.
            If Parameter.GPS_KQ_prüfen_interpretiert = Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos Then
                KQ_Text = "2D KQ: "
            Else
                KQ_Text = "3D KQ: "
            End If

            ' When KQ_Wert ends up 0, the KQ and VRS part is left out of the last popup line
            ' entirely.
            Select Case Parameter.GPS_KQ_prüfen_interpretiert
                Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
                    KQ_Wert = _GPS_Punkte(Position_aktuell).KQ2D
                Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
                    KQ_Wert = _GPS_Punkte(Position_aktuell).KQ3D
            End Select

            Dim Abweichungshinweise As String
            Dim Abweichung_Lage As Double = max_Abweichung_3D
            Dim Abweichung_Höhe As Double = max_Abweichung_Z
            ' The deviation block appears only when the 3D or height maximum is non-zero; absolute
            ' values are shown with three decimals, followed by a blank line.
            If Abweichung_Lage <> 0 OrElse Abweichung_Höhe <> 0 Then
                Abweichungshinweise = "max. Abweichungen ΔM / Epochen:" & Environment.NewLine &
                                "L: " & Math.Abs(Abweichung_Lage).ToString("0.000") &
                                " H: " & Math.Abs(max_Abweichung_Lage).ToString("0.000") &
                                " / L: " & Math.Abs(Abweichung_Höhe).ToString("0.000") &
                                " H: " & Math.Abs(max_Abweichung_Höhe).ToString("0.000") & Environment.NewLine & Environment.NewLine
            Else
                Abweichungshinweise = ""
            End If

            Dim GEO_Undulation As String = ""
            ' The NHN figure is Z minus the geoid value, e.g. Z = 105.300 and geoid 47.250 give
            ' "(NHN: 58.050)"; a geoid value of 0 suppresses it.
            If GEO_Höhe_NHN <> 0 Then GEO_Undulation = "   (NHN: " & (Z - GEO_Höhe_NHN).ToString("0.000") & ")"
            ' With a height offset in effect, a local height replaces the NHN text. An entered
            ' target height is shown as it is. Otherwise, with SQLite undulation enabled, geoid
            ' and offset are both subtracted; without it only the offset is, e.g. 105.300 − 0.120
            ' = 105.180.
            If _letzte_Höhendifferenz <> 0 Then
                If txtSH.Value IsNot Nothing AndAlso Not txtSH.Value = 0 Then
                    GEO_Undulation = "   (lokal: " & CDbl(txtSH.Value).ToString("0.000") & ")"
                ElseIf Parameter.Geoidundulation_SQLite_anbringen Then
                    GEO_Undulation = "   (lokal: " & (Z - GEO_Höhe_NHN - _letzte_Höhendifferenz).ToString("0.000") & ")"
                Else
                    GEO_Undulation = "   (lokal: " & (Z - _letzte_Höhendifferenz).ToString("0.000") & ")"
                End If
            End If

            Dim Text_Antenneninfo As String = String.Empty
            ' Antenna details appear only for a connected antenna, and each angle only when the
            ' device supports it and reports a number rather than NaN; angles are rounded to four
            ' decimals.
            If GPS_Antenne IsNot Nothing Then
                If GPS_Antenne.Antenne_verbunden Then
                    If GPS_Antenne.Unterstützt_Libelle AndAlso Not Double.IsNaN(GPS_Antenne.Libelle_Winkel_X) AndAlso Not Double.IsNaN(GPS_Antenne.Libelle_Winkel_Y) Then
                        Text_Antenneninfo = "Libelle X / Y: " & Global.NorbeTia.Basis.Funktionen.Runden(GPS_Antenne.Libelle_Winkel_X, 4) & "° / " & Global.NorbeTia.Basis.Funktionen.Runden(GPS_Antenne.Libelle_Winkel_Y, 4) & "°" & Environment.NewLine
                    End If
                    If GPS_Antenne.Unterstützt_Richtungswinkel AndAlso Not Double.IsNaN(GPS_Antenne.Richtungswinkel) Then
                        Text_Antenneninfo = Text_Antenneninfo & "Richtung: " & Global.NorbeTia.Basis.Funktionen.Runden(GPS_Antenne.Richtungswinkel, 4) & "°" & Environment.NewLine
                    End If

                End If
            End If

            ' Y and X get separate lines when the Y scale factor is 1 or the screen is in
            ' portrait; otherwise they share a line separated by " / ". A non-blank internal
            ' remark is listed as the Bogenschnitt line.
            Dim Text_Koordinaten As String =
                Überschrift_Punktnummer & Environment.NewLine & Environment.NewLine &
                "Y: " & Y.ToString("0.000") & If(Skalierungsfaktor_Y = 1 OrElse ist_Hochformat_Bildschirm(), Environment.NewLine, " / ") &
                "X: " & X.ToString("0.000") & Environment.NewLine &
                "Z: " & Z.ToString("0.000") & GEO_Undulation & Environment.NewLine & Environment.NewLine &
                Abweichungshinweise &
                Text_Antenneninfo &
                If(_Schrägmessung_durchgeführt, "Schrägmessung" & Environment.NewLine, "") &
                If(_GPS_Punkte(Position_aktuell).Bemerkung_intern.Trim = String.Empty, "", "Bogenschnitt: " & _GPS_Punkte(Position_aktuell).Bemerkung_intern & Environment.NewLine) &
                "Datum: " & Datum & Environment.NewLine &
                "Anzahl gemessene Epochen: " & Anzahl_der_Epochen & Environment.NewLine &
                "Anzahl Satelliten: " & Anzahl_Satelliten & Environment.NewLine &
                DOP_Text & DOP_Wert.ToString("0.0") & If(KQ_Wert <> 0, " / " & KQ_Text & KQ_Wert.ToString("0.000") & " / VRS: " & _GPS_Punkte(Position_aktuell).VRS, "")

            ' The coordinates box uses no icon, unlike the information box shown for a point
            ' without coordinates.
            Messagebox_mit_Standardbuttons_anzeigen(Text_Koordinaten,
                                                    MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))


        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Koordinaten zum aktuellen GPS-Punkt!")
        End Try
        cmdHinzu.Focus()
    End Sub

    ''' <summary>
    ''' Schlägt die Höhe aus dem Punktspeicher zur aktuellen PNR vor, wenn noch keine Sollhöhe eingegeben wurde
    ''' </summary>
    Private Sub txtSH_GotFocus(sender As Object, e As ItemEventArgs) Handles txtSH.GotFocus
        ' A target height of 0 means none entered yet; only then is the point store asked for a
        ' height under the current point number.
        If txtSH.Value = 0 Then 'Noch keine Sollhöhe => Höhe aus Punktspeicher vorschlagen
            Dim Höhe As Double = Höhe_zu_PNR_anhand_Punktspeicher(txtPNR_N.Text)
            If Höhe <> 0 Then
                txtSH.Value = Höhe
                ' Selecting the whole suggested text lets the first keystroke replace it.
                txtSH.SelectionStart = 0
                txtSH.SelectionLength = txtSH.Text.Length
            Else
                ' When no stored height is found, the field is cleared so it shows empty instead
                ' of 0.
                txtSH.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bestimmt den gemittelten Höhenverschub der GPS-Punkte mit Referenzhöhen
    ''' </summary>
    ''' <param name="alle_Punkte_neu_berechnen">Wird standardmäßig auf True gesetzt. Berechnet dann alle Punkte neu,
    ''' wenn sich der Höhenverschub geändert hat.</param>
    Private Function Höhendifferenz_anhand_Referenzhöhen(Optional alle_Punkte_neu_berechnen As Boolean = True) As Double
        ' Only when the wait cursor was not already active does this function set and reset it
        ' itself, so an outer caller's wait cursor survives.
        Dim cursor_default_gesetzt As Boolean = (Cursor.Current Is Cursors.WaitCursor) 'Workaround für verschachtelte such-dialoge => Cursor_default darf nur bei true im Kopf und Fuß der proc aufgerufen werden!

        Dim List_mit_Höhendifferenzen As New List(Of GPS_Punkt_mit_Höhendifferenz)
        Dim Höhendifferenz_gemittelt As Double 'Mittel aller gerechneten Höhendifferenzen
        Dim Höhendifferenz_gesamt As Double
        Dim Geländehöhe_RW_unberücksichtigt As Double
        Dim X As Double
        Dim Z As Double
        Dim neue_Höhendiff As GPS_Punkt_mit_Höhendifferenz
        For i As Integer = 0 To _GPS_Punkte.Count - 1
            ' A point counts only when it has a non-blank point number, a non-zero target height
            ' and a point code other than Ignorieren.
            If _GPS_Punkte(i).PNR.Trim <> "" AndAlso _GPS_Punkte(i).Punktcode_SelectedIndex <> Berechnungsschritt.mögliche_Punktcodes.Ignorieren AndAlso _GPS_Punkte(i).SH <> 0 Then
                'Nur Punkte mit PNR, Sollhöhe und nicht ignoriertem Punktcode
                If Parameter.Geoidundulation_SQLite_anbringen Then
                    'Geoidundulation zurücksetzen
                    _GPS_Punkte(i).Geoidundulation = 0
                End If
                ' Only Z is used from this call; the two horizontal outputs are discarded. With
                ' SQLite undulation enabled the stored undulation was cleared just before.
                ermittle_Koordinaten_aus_GPS_Messung(_GPS_Punkte(i), _GPS_Punkte(i).Antennenhöhe, X, Geländehöhe_RW_unberücksichtigt, Z, Parameter.Geoidundulation_SQLite_anbringen)
                ' A point whose computation yields Z = 0 adds nothing to the sum or the count.
                If Z <> 0 Then 'Z = 0 wird geliefert, wenn die Prozedur keine verwendbaren Koordinaten liefert. In diesem Fall wird der Punkt übersprungen
                    neue_Höhendiff = New GPS_Punkt_mit_Höhendifferenz
                    With _GPS_Punkte(i)
                        neue_Höhendiff.PNR = .PNR
                        neue_Höhendiff.Höhe_Referenz = .SH
                        neue_Höhendiff.Höhe_gemessen = Z
                        ' The difference is measured minus reference, e.g. Z = 52.340 and target
                        ' 52.200 give +0.140.
                        neue_Höhendiff.Differenz = Z - .SH
                        neue_Höhendiff.Index = i
                    End With
                    List_mit_Höhendifferenzen.Add(neue_Höhendiff)
                    Höhendifferenz_gesamt += neue_Höhendiff.Differenz
                End If
            End If
        Next
        If List_mit_Höhendifferenzen.Count > 0 Then
            ' The mean is the plain average, e.g. differences 0.140 and 0.100 give 0.120, then
            ' passed through Funktionen.fns; with no qualifying point the mean stays 0.
            Höhendifferenz_gemittelt = Höhendifferenz_gesamt / List_mit_Höhendifferenzen.Count
            Höhendifferenz_gemittelt = Global.NorbeTia.Basis.Funktionen.fns(Höhendifferenz_gemittelt)
        End If

        ' An unchanged mean returns at once without dialog or recomputation, which keeps repeated
        ' calls such as the one in cmdXYZ_Click cheap.
        If Höhendifferenz_gemittelt = _letzte_Höhendifferenz Then Return Höhendifferenz_gemittelt

        ' The new mean is cached before the dialog, so it stays cached even if the user cancels
        ' below.
        _letzte_Höhendifferenz = Höhendifferenz_gemittelt
        If Not cursor_default_gesetzt Then Cursor_Waitcursor()
        Try
            'Zeige Dialog nur wenn
            '-es Punkte mit Höhenverschub gibt
            '-das Bearbeiten mit Info erfolgt oder nicht im Bearbeitungsmodus
            If _Bearbeiten_Automatik_mit_Info OrElse Not _Bearbeiten_Modus Then
                ' With no qualifying point but a changed mean (for example back to 0), no dialog
                ' is shown and the points are recomputed directly.
                If List_mit_Höhendifferenzen.Count > 0 Then
                    Form_Dispose_x86(myfrmGPSMessung_Referenzhöhen)
                    If myfrmGPSMessung_Referenzhöhen Is Nothing Then myfrmGPSMessung_Referenzhöhen = New frmGPS_Messung_Referenzhöhen
                    myfrmGPSMessung_Referenzhöhen.Initialisiere_Werte(List_mit_Höhendifferenzen, Höhendifferenz_gemittelt, _Bearbeiten_Automatik_mit_Info)
                    ' Any result other than OK marks the evaluation as aborted, skips the
                    ' recomputation and returns Double.MinValue as the cancel marker.
                    If myfrmGPSMessung_Referenzhöhen.ShowDialog <> DialogResult.OK Then
                        Form_Dispose_x86(myfrmGPSMessung_Referenzhöhen)
                        Neuauswertung_wurde_abgebrochen = True
                        If Not cursor_default_gesetzt Then Cursor_Default()
                        Return Double.MinValue
                    End If
                    Form_Dispose_x86(myfrmGPSMessung_Referenzhöhen)
                End If
            End If

            If alle_Punkte_neu_berechnen Then
                ' The three mode flags are saved, forced to True for Punkte_neu_berechnen and then
                ' restored, so the recomputation runs as an automatic edit with info regardless of
                ' the current mode.
                Dim Bearbeiten_Modus As Boolean = _Bearbeiten_Modus
                Dim Bearbeiten_Automatikmodus As Boolean = _Bearbeiten_Automatikmodus
                Dim Bearbeiten_Automatik_mit_Info As Boolean = _Bearbeiten_Automatik_mit_Info
                _Bearbeiten_Modus = True
                _Bearbeiten_Automatikmodus = True
                _Bearbeiten_Automatik_mit_Info = True
                Punkte_neu_berechnen(False)
                _Bearbeiten_Modus = Bearbeiten_Modus
                _Bearbeiten_Automatikmodus = Bearbeiten_Automatikmodus
                _Bearbeiten_Automatik_mit_Info = Bearbeiten_Automatik_mit_Info
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Anbringen des gemittelten Höhenverschubs!")
        End Try
        If Not cursor_default_gesetzt Then Cursor_Default()
        ' The mean is returned; cmdXYZ_Click calls this function only for its side effects.
        Return Höhendifferenz_gemittelt
    End Function


    ''' <summary>
    ''' Liefert die Mittelwerte der GPS_Punkte mit Punktcode Neubestimmung und gleicher Punktnummer
    ''' </summary>
    Private Function PNR_Mittelung_aus_GPS_Punkten_berechnen(PNR As String) As PNR_gemittelte_Koordinaten
        ' The sums are kept in Decimal; only points with exactly this point number, code
        ' Neubestimmung and existing coordinates are included.
        Dim i As Integer = 0
        Dim Anzahl_Messungen As Integer
        Dim Summe_X As Decimal
        Dim Summe_Y As Decimal
        Dim Summe_Z As Decimal

        For i = 0 To _GPS_Punkte.Count - 1

            With _GPS_Punkte(i)
                'PNR als Suchkriterium
                If .PNR = PNR AndAlso
                    .Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso
                    .GPS_Koordinaten_vorhanden Then

                    Summe_X += .X_Koordinate
                    Summe_Y += .Y_Koordinate
                    Summe_Z += .Z_Koordinate
                    Anzahl_Messungen += 1
                End If
            End With
        Next
        ' An average is returned only for two or more matches, e.g. X values 100.10 and 100.14
        ' give 100.12; with one or none the result is Nothing.
        If Anzahl_Messungen > 1 Then
            Dim mitteln_Resultate As New PNR_gemittelte_Koordinaten
            mitteln_Resultate.X = Global.NorbeTia.Basis.Funktionen.fns(Summe_X / Anzahl_Messungen)
            mitteln_Resultate.Y = Global.NorbeTia.Basis.Funktionen.fns(Summe_Y / Anzahl_Messungen)
            mitteln_Resultate.Z = Global.NorbeTia.Basis.Funktionen.fns(Summe_Z / Anzahl_Messungen)

            Return mitteln_Resultate
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Clearing the cached averages means the next averaging check for every point number starts
    ''' from a new, empty entry.
    ''' </summary>
    Public Sub PNR_gemittelte_Koordinaten_zurücksetzen()
        _PNR_gemittelte_Koordinaten.Clear()
    End Sub

    ''' <summary>
    ''' Prüft ob die PNR mehrfach vorkommt (für Einzelpunktneubestimmung)
    ''' Wenn PNR mehrfach vorkommt, dann wird bereits hier ein Mittelungsdialog durchgeführt
    ''' </summary>
    ''' <returns>True bei mindestens zwei GPS-Punkten mit dieser PNR und Koordinaten</returns>
    Private Function GPS_Punkte_Mittelung_prüfen(PNR As String) As Boolean
        Try
            'Prüfung, ob Neupunktmittelung durchgeführt wird
            Dim i As Integer
            Dim Doppelpunkte_Punktnummern As New List(Of Integer)
            ' Besides Neubestimmung, points coded Ignorieren are collected as well, so a repeat
            ' measurement set aside earlier is offered in the averaging dialog again.
            For i = 0 To _GPS_Punkte.Count - 1
                If _GPS_Punkte(i).PNR = PNR Then
                    Select Case _GPS_Punkte(i).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung,
                             Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        Case Else
                            Continue For
                    End Select
                    If _GPS_Punkte(i).GPS_Koordinaten_vorhanden Then Doppelpunkte_Punktnummern.Add(i)
                End If
            Next

            ' With fewer than two candidates any cached average for the point number is dropped
            ' and False is returned.
            If Doppelpunkte_Punktnummern.Count >= 2 Then 'Mehr als ein Punkt der Neubestimmt werden soll
                Form_Dispose_x86(myfrmGPSMessung_Mittelung)
                If myfrmGPSMessung_Mittelung Is Nothing Then myfrmGPSMessung_Mittelung = New frmGPS_Messung_Mittelung
                myfrmGPSMessung_Mittelung.Initialisiere_Werte(_GPS_Punkte, Doppelpunkte_Punktnummern)

                'Bisherige Mittelung zur PNR holen
                Dim pNR_Koord As PNR_gemittelte_Koordinaten = Nothing
                If Not _PNR_gemittelte_Koordinaten.TryGetValue(PNR, pNR_Koord) Then
                    pNR_Koord = New PNR_gemittelte_Koordinaten
                End If

                ' The dialog and write-back happen only when the dialog's mean Y or X differs from
                ' the cached one; Z is not compared, and equal means return True without a dialog.
                If pNR_Koord.Y <> myfrmGPSMessung_Mittelung.Mittel_Y OrElse
                    pNR_Koord.X <> myfrmGPSMessung_Mittelung.Mittel_X Then
                    ' Outside interactive or info mode the dialog is not shown and its computed
                    ' results are applied silently.
                    If _Bearbeiten_Automatik_mit_Info OrElse Not _Bearbeiten_Modus Then
                        Dim Dialogergebnis As DialogResult = myfrmGPSMessung_Mittelung.ShowDialog
                        ' Only No in info mode leads to the abort question; answering No there
                        ' still applies the dialog's results.
                        If Dialogergebnis = DialogResult.No AndAlso _Bearbeiten_Automatik_mit_Info Then
                            'Wurde das Mittelungfenster abgebrochen? => Auswertung ebenfalls abbrechen?
                            If Messagebox_mit_Standardbuttons_anzeigen("Auswertung abbrechen?",
                                MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton)) = MsgBoxResult.Yes Then
                                Form_Dispose_x86(myfrmGPSMessung_Mittelung)
                                Neuauswertung_wurde_abgebrochen = True
                                Return True
                            End If
                        End If
                    End If
                    Dim _GPS_Punkte_nach_Mittelungsdialog As List(Of GPS_Punkt) = myfrmGPSMessung_Mittelung.GPS_Punkte_nach_Mittelungsdialog
                    ' A transaction is opened and committed here only when none is active, so this
                    ' write joins a caller's transaction when there is one.
                    Dim eigene_Transaktion As Boolean = Not Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv
                    If eigene_Transaktion Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                    For i = 0 To Doppelpunkte_Punktnummern.Count - 1
                        ' The dialog's list is indexed like _GPS_Punkte, so codes are copied back
                        ' by the same index.
                        _GPS_Punkte(Doppelpunkte_Punktnummern(i)).Punktcode_SelectedIndex = _GPS_Punkte_nach_Mittelungsdialog(Doppelpunkte_Punktnummern(i)).Punktcode_SelectedIndex
                        ' The current point and points without a saved computation step (ID not
                        ' above 0) get no database update here; the current point's code is only
                        ' changed in memory.
                        If Position_aktuell <> Doppelpunkte_Punktnummern(i) AndAlso
                                _GPS_Punkte(Doppelpunkte_Punktnummern(i)).BerechnungsschrittID > 0 Then
                            Dim bs As Berechnungsschritt = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_einzeln(_GPS_Punkte(Doppelpunkte_Punktnummern(i)).BerechnungsschrittID)
                            bs.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, _GPS_Punkte_nach_Mittelungsdialog(Doppelpunkte_Punktnummern(i)).Punktcode_SelectedIndex)
                            bs.Speichern(Nothing)
                        End If
                    Next
                    If eigene_Transaktion Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

                    ' The new means are cached under the point number, so a later call with
                    ' unchanged means skips the dialog.
                    pNR_Koord.Y = myfrmGPSMessung_Mittelung.Mittel_Y
                    pNR_Koord.X = myfrmGPSMessung_Mittelung.Mittel_X
                    pNR_Koord.Z = myfrmGPSMessung_Mittelung.Mittel_Z
                    _PNR_gemittelte_Koordinaten(PNR) = pNR_Koord
                End If
                Form_Dispose_x86(myfrmGPSMessung_Mittelung)
                Return True
            Else
                _PNR_gemittelte_Koordinaten.Remove(PNR)
                Return False
            End If
        Catch ex As Exception
            ' On error the dialog is closed and False is returned, as if no averaging applied.
            Fehlerdialog(ex, "Fehler bei der Mittelungsprüfung (PNR: " & PNR & ")!")
            If myfrmGPSMessung_Mittelung IsNot Nothing Then myfrmGPSMessung_Mittelung.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wechselt per Alt-Tastenkombination den Reiter der Detailview
    ''' </summary>
    Private Sub cmdHinzu_KeyDown(sender As Object, e As KeyEventArgs) Handles cmdLöschen.KeyDown, cmdHinzu.KeyDown, _
                                                                              cmdRechtsNeu.KeyDown, cmdLinksNeu.KeyDown

        ' Only Alt combinations are handled; every other key passes through unchanged.
        If e.Alt Then
            e.Handled = True
        Else
            Exit Sub
        End If
        ' The key value becomes a lower-case character that selects the tab.
        Dim Taste As String = ChrW(e.KeyValue).ToString.ToLower
        Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Taste)

    End Sub

    Private Sub cmdNeupunktposition_Clicked(sender As Object, e As ItemEventArgs) Handles cmdNeupunktposition.Clicked
        ' Current form values are taken over first so the navigation list reflects unsaved edits.
        Aktualisiere_Detailview_Werte(True)
        ' The navigation dialog works with 1-based positions, hence the +1 here and the −1 when
        ' the position is set.
        Dim neue_Position As Integer = Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _GPS_Punkte.Count, Punkte_in_aktueller_Berechnung,
                                                                         True)
        If neue_Position <> Position_aktuell + 1 Then
            ' On a change the shown point is written back to the list before the position moves,
            ' so edits to it are kept.
            Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)
            Position_aktuell = neue_Position - 1
            Aktuellen_GPS_Punkt_anzeigen(False)
        End If
        cmdHinzu.Focus()
        Application.DoEvents()
    End Sub

    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        'Initialisiere Liste mit benötigten Informationen, um die Punkte der aktuellen Berechnung angezeigt zu bekommen.
        Dim ListePunkteAktuelleMessung As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        For i As Integer = 0 To _GPS_Punkte.Count - 1
            Dim new_item As New ctrlPunktnavigation.PNR_Suche_Daten
            ' The current point takes its number, photo state and code from the form controls
            ' rather than the list entry, which may not hold the edits yet.
            new_item.PNR = If(i = Position_aktuell, txtPNR_N.Text, _GPS_Punkte(i).PNR)
            new_item.Index = i + 1
            new_item.Fotos_vorhanden = If(i = Position_aktuell, _Foto_Dateinamen.Count > 0, _GPS_Punkte(i).Foto_Dateinamen.Count > 0)
            ' Codes other than the five listed leave Punktcode unset.
            Select Case If(i = Position_aktuell, Punktcode_in_Combobox, _GPS_Punkte(i).Punktcode_SelectedIndex)
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung : new_item.Punktcode = "Neubestimmung"
                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : new_item.Punktcode = "Ignorieren"
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : new_item.Punktcode = "Kontrolle"
                Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle : new_item.Punktcode = "Abmarkungskontrolle"
                Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle : new_item.Punktcode = "GNSS-Kontrolle"
            End Select
            ListePunkteAktuelleMessung.Add(new_item)
        Next

        Return ListePunkteAktuelleMessung
    End Function
    Private Sub Antenne_Batteriestatus_Click(sender As Object, e As EventArgs) Handles Antenne_Batteriestatus.Click


        Try
            If GPS_Antenne IsNot Nothing Then
                ' The battery is queried only when the antenna is connected and supports it; the
                ' display is refreshed afterwards.
                If GPS_Antenne.Antenne_verbunden AndAlso GPS_Antenne.Unterstützt_Akkuabfrage Then
                    GPS_Antenne.ParentForm = Me
                    GPS_Antenne.Akkuabfrage(True)
                    Antenne_prüfe_Batterieanzeige()
                End If
                ' Focus goes to the page switch when the antenna is connected, otherwise to the
                ' connect button, each time with DetailView1 focused first.
                If GPS_Antenne.Antenne_verbunden Then
                    DetailView1.Focus()
                    cmdSeiteWechseln.SetFocus()
                Else
                    DetailView1.Focus()
                    cmdGPS_Antenne_verbinden.SetFocus()
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Prüfung des Ladezustandes der Antennen-Batterien!")
        End Try

    End Sub

End Class
