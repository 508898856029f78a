' Reads points and GNSS measurements from a DBX import file through AlrinorDBX.leseGEOIntPunkte
' and brings them into the current project. Lese_ALRINOR_DBX turns the raw points into
' Import_Daten, keeping only the digits and dots of each point number and dropping points outside
' an optional point-number range. Import_Punkte_über_Datei runs the licence, device and file
' checks, calls that reader, aligns the number of integer digits of Y with the project's, and
' passes the list to Punkte_und_Linien_speichern. Import_Messdaten_über_Datei instead saves each
' measurement as a calculation step under a GPS-capture calculation, inside one database
' transaction. The shared fields are set by the reader and read afterwards by the point import, so
' the reader has to run first.
Imports Microsoft.VisualBasic

Imports System
Imports System.Math
Imports System.IO

Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Geometrie
Imports Softlock
Imports Softlock.Lizenz


Partial Public NotInheritable Class Datenaustausch

    Partial Public Class ALRINOR_DBX

        ''' <summary>
        ''' Gibt die Anzahl der Vorkommastellen der Koordinate mit der größten Anzahl zurück.
        ''' </summary>
        ''' <param name="Exportdaten"></param>
        ''' <param name="Längste_Y_Koordinate"></param>
        ''' <returns></returns>
        Public Shared Function Ermittle_größte_Anzahl_Y_Vorkommastellen_in_Exportdaten(ByVal Exportdaten As List(Of AlrinorDBX.Punkte), Optional ByRef Längste_Y_Koordinate As Double = 0) As Integer
            ' Starts at 0, so an empty list returns 0 and leaves Längste_Y_Koordinate at the
            ' caller's value.
            Dim Anzahl_Stellen_X_max As Integer
            For i As Integer = 0 To Exportdaten.Count - 1
                ' Digits are counted as the length of the string of the rounded value, so a minus
                ' sign counts too: -93734.4 becomes -93734, which is 6 characters.
                Dim Anzahl_Stellen_X As Integer = Runden(Exportdaten(i).ETRSKoordinate.Y, 0).ToString.Length
                ' Strict comparison, so when several points tie, the first one keeps
                ' Längste_Y_Koordinate.
                If Anzahl_Stellen_X > Anzahl_Stellen_X_max Then
                    Anzahl_Stellen_X_max = Anzahl_Stellen_X
                    Längste_Y_Koordinate = Exportdaten(i).ETRSKoordinate.Y
                End If
            Next
            Return Anzahl_Stellen_X_max
        End Function

#Region "Schnittstellen zum PELVOMEX-Darstellungsformat '"
        ''' <summary>
        ''' Range bounds as decimals, filled by Initialisiere_von_bis_PNR at the start of every read
        ''' and compared with each point number in the loop below.
        ''' </summary>
        Private Shared _von_PNR_Dec As Decimal
        Private Shared _bis_PNR_Dec As Decimal
        ''' <summary>
        ''' Reset at the start of every read and checked by Import_Punkte_über_Datei after saving,
        ''' to show the hint that only the numeric part was kept.
        ''' </summary>
        Private Shared _alphanumerische_Punktnummern_vorhanden As Boolean
        ''' <summary>
        ''' Returns one Import_Daten for each point that has a usable number inside the range; if
        ''' the file does not exist, the result is an empty list.
        ''' </summary>
        Public Shared Function Lese_ALRINOR_DBX(ByVal Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing _
            , Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "") As List(Of Datenaustausch.Import_Daten)

            Dim Importdaten As New List(Of Datenaustausch.Import_Daten)
            _alphanumerische_Punktnummern_vorhanden = False

            Datenaustausch.Initialisiere_von_bis_PNR(von_PNR, bis_PNR, _von_PNR_Dec, _bis_PNR_Dec)

            If ctrlProgress IsNot Nothing Then
                ctrlProgress.itmInfotext.Label = "lese Datei"
                Application.DoEvents()
            End If
            Dim Punkteschritt As Integer
            Dim AnzahlGePunkte As Integer
            Dim AlrinorPunkte As New List(Of AlrinorDBX.Punkte)
            If File.Exists(Dateiname) Then
                ' The second argument is False here, whereas the measurement import passes True.
                AlrinorPunkte = AlrinorDBX.leseGEOIntPunkte(Dateiname, False)
            End If
            ' The maximum is twice (count - 1), for example 20 for 11 points; each rejected point
            ' lowers it by 2 in the loop below.
            If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum = Math.Max(0, (AlrinorPunkte.Count - 1) * 2)
            ' Dividing with / gives a Double that is rounded when stored as Integer: 25 points
            ' give 2.5, which becomes 2. With fewer than 5 points the step is 0, so the progress
            ' bar advances on every accepted point.
            Punkteschritt = AlrinorPunkte.Count / 10

            For i As Integer = 0 To AlrinorPunkte.Count - 1
                Dim einpunkt_auslesen As Boolean = True
                Dim Punkt As New Datenaustausch.Import_Daten
                Punkt.PNR = AlrinorPunkte(i).Punktnummer

                '''bei alphanum. Punktnummern alphanumerischen Teil entfernen
                If Not IsNumeric(Punkt.PNR) Then
                    ' Keeps only digits and dots, so "A12.3b" becomes "12.3" and a number made
                    ' only of letters becomes empty and is skipped later.
                    Dim PNR_Ziffern As String = ""
                    For ii As Integer = 0 To Punkt.PNR.Length - 1
                        If IsNumeric(Punkt.PNR.Substring(ii, 1)) OrElse Punkt.PNR.Substring(ii, 1) = "." Then
                            PNR_Ziffern += Punkt.PNR.Substring(ii, 1)
                        End If
                    Next
                    Punkt.PNR = PNR_Ziffern
                    _alphanumerische_Punktnummern_vorhanden = True
                End If

                Dim Punktnummer_Dec As Decimal
                If IsNumeric(Punkt.PNR) Then
                    ' Dots are replaced by commas before Convert.ToDecimal, so the conversion
                    ' expects a comma as the decimal separator of the current culture. Numbers of
                    ' zero or below blank the point number and so reject the point.
                    Punktnummer_Dec = Convert.ToDecimal(Punkt.PNR.Replace(".", ","))
                    If Punktnummer_Dec <= 0 Then Punkt.PNR = ""
                End If

                ' A blank number skips the range check; einpunkt_auslesen stays True, but the test
                ' before adding rejects the point because its number is empty.
                If Punkt.PNR.Trim = "" Then GoTo einen_Punkt_einlesen
                ' The optional parameters default to "" and not Nothing, so filtering is skipped
                ' only when both bounds are passed explicitly as Nothing. In every other case the
                ' point is compared with the bounds that Initialisiere_von_bis_PNR set.
                If Not (von_PNR Is Nothing AndAlso bis_PNR Is Nothing) Then
                    If IsNumeric(Punkt.PNR) Then
                        ' Both bounds are inclusive: with 100 to 200, the points 100 and 200 are
                        ' kept and 200.5 is dropped.
                        If Punktnummer_Dec < _von_PNR_Dec OrElse Punktnummer_Dec > _bis_PNR_Dec Then
                            einpunkt_auslesen = False
                        End If
                    Else
                        einpunkt_auslesen = False
                    End If
                End If

einen_Punkt_einlesen:
                If einpunkt_auslesen Then
                    Punkt.X = AlrinorPunkte(i).ETRSKoordinate.X
                    Punkt.Y = AlrinorPunkte(i).ETRSKoordinate.Y
                    Punkt.Z = AlrinorPunkte(i).ETRSKoordinate.H
                    Punkt.LST = AlrinorPunkte(i).Lagestatus
                    Punkt.HST = AlrinorPunkte(i).Höhenstatus
                Else
                    ' Rejected points get Double.MaxValue as X and Y; the test below relies on
                    ' this marker to leave them out.
                    Punkt.X = Double.MaxValue   '-- Kennzeichnung 
                    Punkt.Y = Double.MaxValue   '-- Kennzeichnung 
                End If

                If Punkt.PNR.Trim <> "" AndAlso einpunkt_auslesen <> False AndAlso Punkt.X <> Double.MaxValue AndAlso Punkt.Y <> Double.MaxValue Then

                    If Punkt.X = Double.MaxValue Then Punkt.X = 0
                    If Punkt.Y = Double.MaxValue Then Punkt.Y = 0

                    Importdaten.Add(Punkt)
                    If ctrlProgress IsNot Nothing Then
                        AnzahlGePunkte += 1
                        ' Progress is reported in batches of Punkteschritt accepted points, and
                        ' the counter restarts after each batch.
                        If AnzahlGePunkte >= Punkteschritt Then
                            ctrlProgress.PerformStep(AnzahlGePunkte)
                            AnzahlGePunkte = 0
                        End If
                    End If
                Else
                    If ctrlProgress IsNot Nothing Then
                        ' Each rejected point removes its two units from the maximum, which never
                        ' drops below 0.
                        ctrlProgress.ProgressBar1.Maximum = Math.Max(0, ctrlProgress.ProgressBar1.Maximum - 2)
                    End If
                End If
            Next
            Return Importdaten

        End Function

        ''' <summary>
        ''' Liest die Punktdaten aus der Importdatei aus und speichert sie in der Datenbank.
        ''' </summary>
        ''' <param name="Dateiname"></param>
        ''' <param name="ctrlProgress"></param>
        ''' <param name="von_PNR">gibt an, dass Punktdaten ab der PNR eingelesen werden sollen</param>
        ''' <param name="bis_PNR">gibt an, bis zu welcher PNR Punktdaten eingelesen werden sollen</param>
        ''' <returns>True falls die Punkte erfolgreich ins Projekt übernommen werden konnten, ansonsten false.</returns>
        ''' <remarks></remarks>
        Public Shared Function Import_Punkte_über_Datei(ByVal Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing, Optional ByVal von_PNR As String = "", Optional ByVal bis_PNR As String = "", Optional ByVal Undulation_anbringen As Boolean = False) As Boolean

            ' Licence and device checks come before any file access; each shows a message and
            ' returns False.
            If Globale_Objekte.Lizenz.Modul_GPS_Punktaustausch = Modulstatus.Nicht_vorhanden_oder_abgelaufen Then
                Messagebox_mit_Standardbuttons_anzeigen("Für das Modul 'GPS-Datenaustausch' liegt keine Lizenz vor!" & Environment.NewLine & Environment.NewLine & "Bitte wenden Sie sich an Nordlicht Vermessungstechnik, um eine (Demo-) Lizenz zu erhalten.")
                Return False
            End If
            If Geräteinformationen.unterstützt_DBX_Zugriff = False Then
                Messagebox_mit_Standardbuttons_anzeigen("Diese Funktion wird von ihrem Gerät leider nicht unterstützt!")
                Return False
            End If

            Try
                If Dateiname Is Nothing OrElse Dateiname = "" Then
                    Messagebox_mit_Standardbuttons_anzeigen("Bitte eine Importdatei angeben!")
                    Return False
                End If
                If Not IO.File.Exists(Dateiname) Then
                    Messagebox_mit_Standardbuttons_anzeigen("Importdatei '" & Dateiname & "' wurde nicht gefunden!")
                    Return False
                End If

                ' The reader also resets the alphanumeric flag and the range fields that are used
                ' further down in this method.
                Dim gelesene_Punkte As List(Of Datenaustausch.Import_Daten) = Datenaustausch.ALRINOR_DBX.Lese_ALRINOR_DBX _
                    (Dateiname, ctrlProgress, von_PNR, bis_PNR)
                ' An empty result can come from an empty file, from the range filter, or from
                ' point numbers that cannot be used.
                If gelesene_Punkte.Count = 0 Then
                    Messagebox_mit_Standardbuttons_anzeigen("Keine Punkte für den Import gefunden!" _
                      & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie ggf. den gewählten " _
                      & "Punktnummernbereich.", , , MessageBoxIcon.Information)
                    Return False
                End If

                '''folgenden Fehler verhindern: Projektkoordinaten: "Y:566297.200 X:-93734.000 Z:166.020" 
                '''                             DBX-Punkte:      "Y:870607.851 X:-92729.935 Z:157.560"
                '''                                                  Bei der alphanum. Punkt "10511.101" wurde noch eine 1 vor die Y-Koordinate gesetzt - obwohl bereits 6 ziffernig
                Dim Anzahl_Y_Stellen_Projekt As Integer
                ' Compares the widest integer part of Y in the project with the widest in the
                ' import, so that Y values with one digit too many or too few are brought to the
                ' project's length.
                Dim Längste_Y_Koordinate_Projekt As Double
                Dim Anzahl_Y_Stellen_Import As Integer
                Dim Längste_Y_Koordinate_Import As Double
                Try
                    Anzahl_Y_Stellen_Projekt = Ermittle_größte_Anzahl_Y_Vorkommastellen_im_Projekt("", Längste_Y_Koordinate_Projekt)
                    Anzahl_Y_Stellen_Import = Datenaustausch.Ermittle_größte_Anzahl_Y_Vorkommastellen_in_Importdaten(gelesene_Punkte, Längste_Y_Koordinate_Import)
                    ' Only acts when both sides have at least 6 digits and the counts differ, for
                    ' example 6 in the project and 7 in the import.
                    If Anzahl_Y_Stellen_Projekt >= 6 AndAlso Anzahl_Y_Stellen_Import >= 6 AndAlso Anzahl_Y_Stellen_Projekt <> Anzahl_Y_Stellen_Import Then
                        If Anzahl_Y_Stellen_Projekt < Anzahl_Y_Stellen_Import Then
                            '''führende Ziffern abschneiden
                            Dim st As String
                            Dim anz_Ziffern_aktueller_Wert_Liste As Integer
                            For i As Integer = 0 To gelesene_Punkte.Count - 1
                                anz_Ziffern_aktueller_Wert_Liste = Runden(gelesene_Punkte.Item(i).Y, 0).ToString.Length
                                ' Leading characters are cut off: Y 1566297.2 has 7 digits and the
                                ' project has 6, so Substring(1) gives "566297,2", which is read
                                ' back as 566297.2.
                                If anz_Ziffern_aktueller_Wert_Liste >= 6 AndAlso anz_Ziffern_aktueller_Wert_Liste > Anzahl_Y_Stellen_Projekt Then
                                    ' The string is built with a comma, and CType reads it with
                                    ' the current culture, so this round trip assumes a comma as
                                    ' the decimal separator.
                                    st = gelesene_Punkte.Item(i).Y.ToString.Replace(".", ",")
                                    st = st.Substring(anz_Ziffern_aktueller_Wert_Liste - Anzahl_Y_Stellen_Projekt)
                                    gelesene_Punkte.Item(i).Y = CType(st, Double)
                                End If
                            Next
                        ElseIf Anzahl_Y_Stellen_Projekt > Anzahl_Y_Stellen_Import Then
                            '''führende Ziffern hinzufügen
                            Dim st As String
                            Dim anz_Ziffern_aktueller_Wert_Liste As Integer
                            For i As Integer = 0 To gelesene_Punkte.Count - 1
                                anz_Ziffern_aktueller_Wert_Liste = Runden(gelesene_Punkte.Item(i).Y, 0).ToString.Length
                                If anz_Ziffern_aktueller_Wert_Liste >= 6 AndAlso anz_Ziffern_aktueller_Wert_Liste < Anzahl_Y_Stellen_Projekt Then
                                    st = gelesene_Punkte.Item(i).Y.ToString.Replace(".", ",")
                                    ' The missing leading digits are taken from the start of the
                                    ' longest project Y: with 3566297.2 in the project and
                                    ' 566297.2 imported, "3" is put in front, giving 3566297.2.
                                    st = Längste_Y_Koordinate_Projekt.ToString.Substring(0, Anzahl_Y_Stellen_Projekt - anz_Ziffern_aktueller_Wert_Liste) & st
                                    gelesene_Punkte.Item(i).Y = CType(st, Double)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' An error here is only reported; the import goes on with the values changed
                    ' so far.
                    Fehlerdialog(ex, "Fehler beim Anpassen der Y-Koordinatenlänge (PELVOMEX: " & Anzahl_Y_Stellen_Projekt & " / DBX: " & Anzahl_Y_Stellen_Import & ")!")
                End Try

                ' The alphanumeric hint is shown only when saving succeeds, and it relies on the
                ' flag set by the reader in this same call.
                If Datenaustausch.Punkte_und_Linien_speichern(gelesene_Punkte, ctrlProgress, Undulation_anbringen) Then
                    If _alphanumerische_Punktnummern_vorhanden Then
                        Messagebox_mit_Standardbuttons_anzeigen("Hinweis: Bei den in der Importdatei vorkommenden alphanumerischen Punktnummern wurde nur der numerische Teil übernommen.")
                    End If
                    Return True
                End If
                Return False

            Catch ex As Exception
                Fehlerdialog(ex, "Datenaustausch (ALRINOR DBX IM)")
            End Try


Fehler: '''Projektfehler
            ' Reached only after an exception inside the Try has been reported, because every
            ' other path returns earlier.
            Return False


        End Function
#End Region

#Region "Schnittstellen zum PELVOMEX-Darstellungsformat "

        ''' <summary>
        ''' alphanumerische_PNR_nummerieren_ab is passed ByVal, so the numbering it advances is lost
        ''' when the call ends.
        ''' </summary>
        Public Shared Function Import_Messdaten_über_Datei(ByVal Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing _
          , Optional ByVal alphanumerische_PNR_nummerieren_ab As Integer = 1 _
          , Optional ByVal vorhandene_GPS_Messungen_löschen As Boolean = False) As Boolean

            If Geräteinformationen.unterstützt_DBX_Zugriff = False Then
                Messagebox_mit_Standardbuttons_anzeigen("Diese Funktion wird von ihrem Gerät leider nicht unterstützt!")
                Return False
            End If
            If Globale_Objekte.Lizenz.Modul_GPS_Punktaustausch = Modulstatus.Nicht_vorhanden_oder_abgelaufen Then
                Messagebox_mit_Standardbuttons_anzeigen("Für das Modul 'GPS-Datenaustausch' liegt keine Lizenz vor!" & Environment.NewLine & Environment.NewLine & "Bitte wenden Sie sich an Nordlicht Vermessungstechnik, um eine (Demo-) Lizenz zu erhalten.")
                Return False
            End If

            Try
                If Dateiname Is Nothing OrElse Dateiname = "" Then
                    Messagebox_mit_Standardbuttons_anzeigen("Bitte eine Importdatei angeben!")
                    Return False
                End If
                If Not IO.File.Exists(Dateiname) Then
                    Messagebox_mit_Standardbuttons_anzeigen("Importdatei '" & Dateiname & "' wurde nicht gefunden!")
                    Return False
                End If

                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.itmInfotext.Label = "lese Datei"
                    Application.DoEvents()
                End If
                ' The second argument is True here, whereas the point reader passes False.
                Dim GPS_Messungen As List(Of AlrinorDBX.Punkte) = AlrinorDBX.leseGEOIntPunkte(Dateiname, True)
                If GPS_Messungen.Count = 0 Then
                    Messagebox_mit_Standardbuttons_anzeigen("Keine Punkte mit Messdaten in der DBX gefunden!", , , MessageBoxIcon.Information)
                    Return False
                End If
                Dim iGehe_Berechnungsschritte As Integer
                Dim res As MsgBoxResult

                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.itmInfotext.Label = "initialisiere GPS-Berechnung"
                    Application.DoEvents()
                End If
                ' From here on, each exit either commits (on cancel or on success) or, after an
                ' exception, rolls back below.
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

                Dim gps_Berechnung As Berechnung = Nothing
                Dim berechnungen As List(Of Berechnung)
                Dim berechnungsschritte As New List(Of Berechnungsschritt)
                ' Only the first calculation of type GPS_erfassen in the current stack is used,
                ' and its steps are loaded for the duplicate check further down.
                berechnungen = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(MeßstapelIndex)
                For iGehe_Berechnungen As Integer = 0 To berechnungen.Count - 1
                    If berechnungen(iGehe_Berechnungen).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
                        gps_Berechnung = berechnungen(iGehe_Berechnungen)
                        berechnungsschritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(gps_Berechnung.ID)
                        Exit For
                    End If
                Next

                '''ggf. vorhandene GPS-Berechnung löschen
                If vorhandene_GPS_Messungen_löschen AndAlso gps_Berechnung IsNot Nothing AndAlso gps_Berechnung.ID > 0 Then
                    ' Confirmation is asked only when there is more than one step; with a single
                    ' step the deletion goes ahead without asking.
                    If berechnungsschritte.Count > 1 Then
                        res = Messagebox_mit_Standardbuttons_anzeigen("Vorhandene GPS-Berechnung wirklich löschen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                        If res = MsgBoxResult.Cancel Then
                            ' Cancelling commits the transaction, which at this point holds no
                            ' changes made by this method.
                            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                            Return False
                        End If
                    End If

                    '''Berechnungsschritte löschen (bis auf die Ausgangswerte)
                    For iGehe_Berechnungsschritte = 0 To berechnungsschritte.Count - 1
                        ' Only GPS_erfassen steps are deleted, so the start-values step of the
                        ' calculation stays.
                        If berechnungsschritte(iGehe_Berechnungsschritte).Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
                            berechnungsschritte(iGehe_Berechnungsschritte).Löschen(Nothing)
                        End If
                    Next
                    ' With the list emptied, the duplicate check below finds nothing, and every
                    ' measurement in the file is imported.
                    berechnungsschritte.Clear()
                    berechnungsschritte.TrimExcess()
                End If

                '''ggf. neue Berechnung nebst Ausgangswerte anlegen
                If gps_Berechnung Is Nothing Then
                    gps_Berechnung = New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.GPS_erfassen)
                    gps_Berechnung.Speichern()

                    '''Ausgangswerte speichern
                    Dim Berechnungsschritt_Ausgangswerte As New Berechnungsschritt(gps_Berechnung.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte)
                    Berechnungsschritt_Ausgangswerte.Speichern(Nothing)
                End If

                If ctrlProgress IsNot Nothing Then
                    ' The maximum equals the number of measurements, because each one advances the
                    ' bar by exactly 1, whether imported or skipped.
                    ctrlProgress.ProgressBar1.Maximum = GPS_Messungen.Count
                    ctrlProgress.itmInfotext.Label = "importiere " & GPS_Messungen.Count & " Messungen"
                    Application.DoEvents()
                End If
                Dim Anzahl_importierte_Messungen As Integer = 0
                Dim Anzahl_bereits_vorhandene_Messungen As Integer = 0

                ' Maps each alphanumeric number to the number given to it in this call, so
                ' repeated occurrences get the same numeric number.
                Dim dictionary_alphanum_PNR_zu_numerischer_PNR As New Dictionary(Of String, String)
                For iGehe_GPS_Messungen As Integer = 0 To GPS_Messungen.Count - 1
                    Dim GPS_Messung As AlrinorDBX.Punkte = GPS_Messungen(iGehe_GPS_Messungen)

                    Dim _blnSchon_eingelesen As Boolean = False
                    '''im PELVOMEX: aktuellen Punkt in neue Punkt-/Berechnungstabellen anfügen
                    For iGehe_Berechnungsschritte = 0 To berechnungsschritte.Count - 1
                        If berechnungsschritte(iGehe_Berechnungsschritte).Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
                            ' Duplicates are found only by comparing the stored GPS date with the
                            ' measurement date. Steps saved in this run are not added to the list,
                            ' so two measurements in the file with the same date are both
                            ' imported.
                            Dim Datum_BS As DateTime = CType(berechnungsschritte(iGehe_Berechnungsschritte).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Datum), DateTime)
                            If Datum_BS = GPS_Messung.Datum Then
                                _blnSchon_eingelesen = True
                                Anzahl_bereits_vorhandene_Messungen += 1
                                Exit For
                            End If
                        End If
                    Next
                    If _blnSchon_eingelesen Then
                        If ctrlProgress IsNot Nothing Then ctrlProgress.PerformStep(1)
                        GoTo nächste_Messung
                    End If

                    '''bei alphanumerischen Punktnummern: Punktnummern durch numerische PNR ersetzen
                    '''damit mehrere Punkte mit derselben alphanum. Punktnummer aber aus unterschiedlichen Kategorien
                    '''in einem Messstapel gespeichert werden können
                    If Not IsNumeric(GPS_Messung.Punktnummer) Then
                        Dim st As String = String.Empty
                        If Not dictionary_alphanum_PNR_zu_numerischer_PNR.TryGetValue(GPS_Messung.Punktnummer, st) Then
                            ' The running Integer becomes the new number: starting at 1, "P1" gets
                            ' "1", "P2" gets "2", and a later "P1" gets "1" again from the
                            ' dictionary.
                            st = alphanumerische_PNR_nummerieren_ab
                            dictionary_alphanum_PNR_zu_numerischer_PNR.Add(GPS_Messung.Punktnummer, st)
                            alphanumerische_PNR_nummerieren_ab += 1
                        End If
                        GPS_Messung.Punktnummer = st
                    End If

                    '''neue Berechnungsschritte als Kinder der aktuell ermittelten Berechnung speichern
                    Dim punktDaten As New GPS_Punkt(0)
                    With GPS_Messung
                        punktDaten.PNR = .Punktnummer
                        punktDaten.Antennenhöhe = .Antennenhöhe
                        ' An epoch count of 0 is stored as 1.
                        punktDaten.Anzahl_der_Epochen = If(.Epochen = 0, 1, .Epochen)
                        punktDaten.Datum = .Datum
                        punktDaten.X_Koordinate_GPS = .ETRSKoordinate.X
                        punktDaten.Y_Koordinate_GPS = .ETRSKoordinate.Y
                        punktDaten.Z_Koordinate_GPS = .ETRSKoordinate.H
                        ' The project coordinates start out equal to the GPS coordinates.
                        punktDaten.X_Koordinate = punktDaten.X_Koordinate_GPS
                        punktDaten.Y_Koordinate = punktDaten.Y_Koordinate_GPS
                        punktDaten.Z_Koordinate = punktDaten.Z_Koordinate_GPS
                        punktDaten.HDOP = .HDOP
                        punktDaten.KQ2D = .KQ_2D
                        punktDaten.KQ3D = .KQ_3D
                        punktDaten.PDOP = .PDOP
                        punktDaten.SV = .Satelliten_Gesamt
                        punktDaten.VRS = .virtuelle_ReferenzstationID
                    End With
                    ' The point data is turned into a step that belongs to gps_Berechnung and is
                    ' saved inside the open transaction.
                    Dim berechnungsschritt_zu_Punktdaten As Berechnungsschritt = Funktionen.GPS.GPS_Punkt_als_Berechnungsschritt(punktDaten, gps_Berechnung)
                    berechnungsschritt_zu_Punktdaten.Speichern(Nothing)
                    Anzahl_importierte_Messungen += 1

                    If ctrlProgress IsNot Nothing Then ctrlProgress.PerformStep(1)
nächste_Messung:
                Next
                ' A single commit covers all saved steps, including any deletions made above.
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

                Messagebox_mit_Standardbuttons_anzeigen(Anzahl_importierte_Messungen & " Messungen wurden importiert." & If(Anzahl_bereits_vorhandene_Messungen <= 0, "", Environment.NewLine & Environment.NewLine & "(" & Anzahl_bereits_vorhandene_Messungen & " waren bereits vorhanden)"))
                Return True

            Catch ex As Exception
                Fehlerdialog(ex, "Datenaustausch (ALRINOR DBX M-IM)")
            End Try
            ' Reached only after an exception; any changes made so far are rolled back if the
            ' transaction is still active.
            If Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Rollback()
            Return False
        End Function

#End Region

    End Class
End Class 'End Datenaustausch
