' Turns a finished GPS measurement, given as lists of records per sentence type, into the
' properties of a GPS point, then converts that point into a program point and into a stored
' calculation step. GPS_Messdaten_zu_Punkteigenschaften fills the GPS_Punkt first;
' GPS_Neupunkt_zu_GeoIntPunkt and GPS_Punkt_als_Berechnungsschritt then read those values. Raw
' records are packed into one text with the "|||" separator and split back into records by the
' paired reader. The stakeout-mode dialog runs as a polled overlay form whose shared fields
' _ctrl_AM, _Absteckmodus_OverlayForm and _Absteckmodus_OverlayForm_abgebrochen are also used by
' the two key handlers at the end.
Imports System.Text
Imports GEO_mobile.MideVo_Controls
Imports System.Threading

Partial Public NotInheritable Class Funktionen
    Partial Public NotInheritable Class GPS


        ''' <summary>
        ''' Ermittelt für einen GPS-Neupunkt die Punkteigenschaften
        ''' sobald die Messung abgeschlossen wurde.
        ''' </summary>
        Public Shared Sub GPS_Messdaten_zu_Punkteigenschaften(ByRef Punkt As GPS_Punkt, ByVal Messdaten_GGQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GGA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GSA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_LLQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GST As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messung_SV As String, ByVal Antennenhöhe As Double, ByVal letzte_Höhendifferenz As Double)
            ' These four locals are read back after the call to Koordinaten_aus_Messdaten and feed
            ' both the raw GPS fields and the corrected working coordinates of the point.
            Dim Höhe_Geoid As Double
            Dim Rechtswert_WGS84 As Double
            Dim Hochwert_WGS84 As Double
            Dim Höhe_aus_Messung As Double

            Try


                ' A position is only computed when at least one GGA epoch exists; otherwise the
                ' Else branch zeroes the coordinates but still derives DOP and precision values
                ' from the other lists.
                If Messdaten_GGA.Count > 0 Then

                    ' Writes the point number as a dated header line; the matching block of
                    ' statistics is appended further down once all values are known.
                    If GPS_Koordinaten_Log Then
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "PNR " & Punkt.PNR, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
                    End If

                    ' Rechtswert goes into X and Hochwert into Y below, so the argument order here
                    ' (Hochwert before Rechtswert) must be kept when editing the call.
                    Funktionen.GPS.Koordinaten_aus_Messdaten(Messdaten_GGA, Hochwert_WGS84, Rechtswert_WGS84, Höhe_aus_Messung,
                                        0, False, False, , , , , , , Höhe_Geoid, True, , , Antennenhöhe)

                    ' The *_GPS fields keep the untouched measured values, while X/Y/Z_Koordinate
                    ' below are the working coordinates that get corrected and possibly
                    ' transformed.
                    Punkt.X_Koordinate_GPS = Rechtswert_WGS84
                    Punkt.Y_Koordinate_GPS = Hochwert_WGS84
                    Punkt.Z_Koordinate_GPS = Höhe_aus_Messung
                    Punkt.Geoidundulation = Höhe_Geoid
                    ' Punktkoordinate gleichsetzen
                    Punkt.X_Koordinate = Rechtswert_WGS84
                    Punkt.Y_Koordinate = Hochwert_WGS84
                    ' Example: measured height 105.30, last height difference 0.00, antenna height
                    ' 1.80 and geoid undulation 48.20 give 105.30 - 0.00 - 1.80 - 48.20 = 55.30; a
                    ' height offset of 0.05 below then makes it 55.25.
                    Punkt.Z_Koordinate = Höhe_aus_Messung - letzte_Höhendifferenz - Antennenhöhe - Höhe_Geoid
                    ' Höhenoffset anrechnen
                    Punkt.Z_Koordinate -= Parameter.GPS_Höhenoffset
                    ' The transformation runs after the height offset and only on the working
                    ' coordinates, so the *_GPS fields stay in the measured system; without a
                    ' transformation set the values remain as computed.
                    If Transformationssatz_für_GPS IsNot Nothing Then Transformationssatz_für_GPS.Transformiere_Einzelpunkt(Punkt.X_Koordinate, Punkt.Y_Koordinate, Punkt.Z_Koordinate)

                    ' Messdaten sichern
                    Punkt.Messdaten.Clear()
                    ' Clearing and trimming releases the old capacity before the record lists of
                    ' this measurement are copied in.
                    Punkt.Messdaten.TrimExcess()
                    ' Records are stored in the fixed order GGA, GGQ, LLQ, GSA, GST;
                    ' Messdaten_als_String_für_Berechnungsschritt writes them out in this same
                    ' order.
                    If Messdaten_GGA.Count > 0 Then Punkt.Messdaten.AddRange(Messdaten_GGA)
                    If Messdaten_GGQ.Count > 0 Then Punkt.Messdaten.AddRange(Messdaten_GGQ)
                    If Messdaten_LLQ.Count > 0 Then Punkt.Messdaten.AddRange(Messdaten_LLQ)
                    If Messdaten_GSA.Count > 0 Then Punkt.Messdaten.AddRange(Messdaten_GSA)
                    If Messdaten_GST.Count > 0 Then Punkt.Messdaten.AddRange(Messdaten_GST)
                    ' Antennenhöhe sichern
                    Punkt.Antennenhöhe = Antennenhöhe
                    ' Anzahl der Epochen
                    Punkt.Anzahl_der_Epochen = Messdaten_GGA.Count
                    ' DatumZeit ermitteln
                    Punkt.Datum = Global.NorbeTia.GPS.Funktionen.GGA_Uhrzeit(Messdaten_GGA(Messdaten_GGA.Count - 1).Daten_GGA.UTC_Zeit)
                    ' PDOP auslesen
                    Punkt.PDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.PDOP)
                    ' HDOP auslesen
                    Punkt.HDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.HDOP)
                    ' VDOP auslesen
                    Punkt.VDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.VDOP)
                    ' Genauigkeit_Höhe auslesen
                    Punkt.Genauigkeit_Höhe = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Höhe(Messdaten_GST)
                    ' Sat
                    Punkt.SV = Messung_SV
                    ' KQ2D
                    If Messdaten_GGQ.Count > 0 Then
                        ' Position precision comes from GGQ records when present, else from GST,
                        ' else from LLQ; example: no GGQ and five GST records means GST is used,
                        ' and LLQ is used even when it is empty.
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GGQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        ' KQ3D
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GGQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    ElseIf Messdaten_GST.Count > 0 Then
                        ' Same two precision values as above, taken from the GST records because
                        ' no GGQ records exist.
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GST, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GST, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    Else
                        ' Fallback when neither GGQ nor GST records exist; the LLQ list is passed
                        ' whatever its count.
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_LLQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_LLQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    End If
                    ' Dem Punkt das verwendete Referenzsystem zuweisen
                    Punkt.VRS = Global.NorbeTia.GPS.Funktionen.VRS(Messdaten_GGA)

                    ' Appends the computed statistics below the point-number header written
                    ' earlier, without timestamps.
                    If GPS_Koordinaten_Log Then
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "PDOP: " & Punkt.PDOP, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "HDOP: " & Punkt.HDOP, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "VDOP: " & Punkt.VDOP, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "KQ2D: " & Punkt.KQ2D, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "KQ3D: " & Punkt.KQ3D, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Sat : " & Punkt.SV, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "Ref : " & Punkt.VRS, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        ' The 50 asterisks between two blank lines separate the entries of
                        ' successive points in the log.
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl("*", 50), Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
                    End If

                Else
                    ' Neupunktkoordinate gleichsetzen
                    Punkt.X_Koordinate_GPS = 0
                    ' Without GGA epochs all coordinates, the geoid undulation, the epoch count
                    ' and the satellite count are set to zero and the stored records are emptied,
                    ' so no earlier measurement remains on the point.
                    Punkt.Y_Koordinate_GPS = 0
                    Punkt.Z_Koordinate_GPS = 0
                    Punkt.Geoidundulation = 0
                    Punkt.X_Koordinate = 0
                    Punkt.Y_Koordinate = 0
                    Punkt.Z_Koordinate = 0
                    ' Messdaten sichern
                    Punkt.Messdaten.Clear()
                    ' Unlike the main branch, no records are added back here, so a point saved
                    ' afterwards carries an empty record text.
                    Punkt.Messdaten.TrimExcess()
                    ' Antennenhöhe sichern
                    Punkt.Antennenhöhe = Antennenhöhe
                    ' Anzahl der Epochen
                    Punkt.Anzahl_der_Epochen = 0
                    ' DatumZeit ermitteln
                    Punkt.Datum = Now()
                    ' PDOP auslesen
                    Punkt.PDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.PDOP)
                    ' HDOP auslesen
                    Punkt.HDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.HDOP)
                    ' VDOP auslesen
                    Punkt.VDOP = Global.NorbeTia.GPS.Funktionen.DOP(Messdaten_GSA, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.VDOP)
                    ' Genauigkeit_Höhe auslesen
                    Punkt.Genauigkeit_Höhe = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Höhe(Messdaten_GST)
                    ' Sat
                    Punkt.SV = 0
                    ' KQ2D
                    If Messdaten_GGQ.Count > 0 Then
                        ' Same precision source priority as in the main branch: GGQ, then GST,
                        ' then LLQ.
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GGQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        ' KQ3D
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GGQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    ElseIf Messdaten_GST.Count > 0 Then
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GST, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_GST, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    Else
                        Punkt.KQ2D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_LLQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)
                        Punkt.KQ3D = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(Messdaten_LLQ, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)
                    End If
                    ' Dem Punkt das verwendete Referenzsystem zuweisen
                    Punkt.VRS = Global.NorbeTia.GPS.Funktionen.VRS(Messdaten_GGA)
                End If

            Catch ex As Exception
                ' Any exception only shows a dialog; the point keeps whatever values were assigned
                ' before the failure.
                Funktionen.Fehlerdialog(ex, "Fehler beim Auswerten der gemessenen GPS-Daten!")
            End Try

        End Sub

        ''' <summary>
        ''' The result starts as Parameter.LST and is replaced by the GPS status read from the INI
        ''' file only if that status appears in Parameter.Lagestati; example: Parameter.LST "A" and
        ''' INI value "B" give "B" when "B" is listed, else "A".
        ''' </summary>
        Public Shared Function GPS_StandardLST() As String
            ' Das momentan gültige Lagestatus kann sich bedingt durch die Echtzeitdifferenzialkorrektur verändern
            ' Durch Übergang auf den nächst besseren Status (GPS_LST_normal) oder (GPS_LST_ohne_Fehler) oder (GPS_LST_fixedLösung)
            Dim LST As String
            Dim i As Integer
            LST = Parameter.LST
            ' The INI value is read once and cached in the shared _GPS_LST field; later calls
            ' reuse it until the field is set back to Nothing.
            If _GPS_LST Is Nothing Then _GPS_LST = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_LST)
            If LST <> _GPS_LST Then
                For i = 0 To Parameter.Lagestati.Count - 1
                    If Parameter.Lagestati(i).LST = _GPS_LST Then
                        LST = _GPS_LST
                        Exit For
                    End If
                Next
            End If
            Return LST
        End Function

        ''' <summary>
        ''' Erweitert den Neu- oder Standpunkt des GPS-Erfassungsvorganges 
        ''' um die bei der Erfassung durchgeführten Berechnungsschritte.
        ''' </summary>
        Public Shared Function GPS_Neupunkt_zu_GeoIntPunkt(ByVal NP As GPS_Punkt, Optional ByVal Y As Double = -1, Optional ByVal X As Double = -1, Optional ByVal Z As Double = -1) As Punkt
            Dim Lagestatus As String, Übernahme_Z As Boolean, Symbolcode As String, NeuPunkt As Punkt

            ' The position status is decided once here and reused both for the new position and
            ' for the merge with an existing point at the end.
            Lagestatus = GPS_StandardLST()
            ' Punktcodes, die aus der Punkttabelle stammen, können bei Bedarf auch zu Aufmaßpunktcodes ohne ZWert gewandelt werden
            Übernahme_Z = True
            Symbolcode = NP.SY

            ' A symbol code starting with "-" means the point takes no height; example: "-123"
            ' becomes "123" with Übernahme_Z False, and "-" alone becomes an empty code.
            If NP.SY IsNot Nothing Then
                If NP.SY.StartsWith("-") Then
                    Übernahme_Z = False
                    If Symbolcode.Length > 1 Then
                        Symbolcode = Symbolcode.Substring(1)
                    Else
                        Symbolcode = String.Empty
                    End If
                End If
            End If


            NeuPunkt = New Punkt
            NeuPunkt.Punktnummer = NP.PNR

            NeuPunkt.Symbolcode = Symbolcode

            NeuPunkt.ALKIS_Abmarkung = NP.ABM
            NeuPunkt.Lagen(0).Lagestatus = Lagestatus

            NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
            NeuPunkt.Lagen(0).ALKIS_Description = NP.DES
            NeuPunkt.Lagen(0).ALKIS_Koordinatenstatus = NP.KST
            ' -1 is the marker for "not passed", so the point's own coordinate is used; note that
            ' X and Y come in reverse order in the parameter list.
            NeuPunkt.Lagen(0).X = If(X = -1, NP.X_Koordinate, X)
            NeuPunkt.Lagen(0).Y = If(Y = -1, NP.Y_Koordinate, Y)
            NeuPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.BerechnungsschrittID

            If Übernahme_Z Then
                ' Together with the next line this ensures at least one height entry exists, so
                ' the height is written whether it is positive, zero or negative.
                If NeuPunkt.Höhen.Count = 0 AndAlso If(Z = -1, NP.Z_Koordinate, Z) > 0 Then
                    NeuPunkt.Höhen.Add(New Höhe)
                End If
                If NeuPunkt.Höhen.Count = 0 Then NeuPunkt.Höhen.Add(New Höhe)
                If NeuPunkt.Höhen.Count > 0 Then
                    ' The same -1 marker rule as for X and Y: Z = -1 takes the point's working
                    ' height.
                    NeuPunkt.Höhen(0).ci = If(Z = -1, NP.Z_Koordinate, Z)
                    NeuPunkt.Höhen(0).Höhenstatus = Parameter.HST
                    NeuPunkt.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.BerechnungsschrittID
                End If
            End If

            ' The combobox index stored on the GPS point is turned into the object type of the
            ' program point.
            NeuPunkt.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

            ' The point with the same number is looked up and passed in together with the new
            ' point, the position status and Parameter.HST; the new point is returned after this
            ' call.
            Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(Funktionen.Ermittle_Punkt_zu_PNR(NP.PNR, -1), NeuPunkt, Lagestatus, Parameter.HST)
            Return NeuPunkt

        End Function

        ''' <summary>
        ''' Stellt fest, ob im aktuellen Messstapel bereits noch 
        ''' keine GPS-Berechnung erstellt wurde. Existiert schon eine,
        ''' wird diese geliefert, ansonsten wird NULL zurückgegeben.
        ''' </summary>
        ''' <returns>NULL oder GPS-Berechnung</returns>
        Public Shared Function GPS_Messung_im_aktuellen_Meßstapel_ermitteln() As Berechnung

            Dim Berechnungsliste As List(Of Berechnung)

            ' Only the calculations of the current measurement stack are searched, and the first
            ' one of type GPS_erfassen in list order is returned.
            Berechnungsliste = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(MeßstapelIndex)
            For i As Integer = 0 To Berechnungsliste.Count - 1
                If Berechnungsliste(i).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then Return Berechnungsliste(i)
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Liefert einen Berechnungsschritt, bei Übergabe eines fertigen GPS-Punktes
        ''' </summary>
        ''' <param name="GPS_Berechnung">GPSBerechnung für den Berechnungsschritt</param>
        Public Shared Function GPS_Punkt_als_Berechnungsschritt(ByVal NP As GPS_Punkt, ByVal GPS_Berechnung As Berechnung) As Berechnungsschritt

            Dim Berechnungsschritt As Berechnungsschritt

            ' The step is tied to the given calculation's ID, then takes the point's own step ID
            ' so that it matches the ID stored in the point's positions and heights.
            Berechnungsschritt = New Berechnungsschritt(GPS_Berechnung.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)
            Berechnungsschritt.ID = NP.BerechnungsschrittID


            ' NP.Datum is stored twice, under Datum and again under GPS_Datum further down.
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, NP.Datum)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, NP.PNR)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, NP.Punktcode_SelectedIndex)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, NP.ABM)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, NP.DES)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, NP.GST)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, NP.KST)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Sollhöhe, NP.SH)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung, NP.Bemerkung)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung_intern, NP.Bemerkung_intern)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, NP.OA)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, NP.SY)
            ' X/Y/Z_Koordinate hold the corrected working values, while the GPS_X/Y/Z entries
            ' below hold the raw measured ones.
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, NP.X_Koordinate)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, NP.Y_Koordinate)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, NP.Z_Koordinate)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Antennenhöhe, NP.Antennenhöhe)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Anzahl_der_Epochen, NP.Anzahl_der_Epochen)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Datum, NP.Datum)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Genauigkeit_Höhe, NP.Genauigkeit_Höhe)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_SV, NP.SV)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_VRS, NP.VRS)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_X_Koordinate, NP.X_Koordinate_GPS)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Y_Koordinate, NP.Y_Koordinate_GPS)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Z_Koordinate, NP.Z_Koordinate_GPS)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Geoidundulation, NP.Geoidundulation)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_HDOP, NP.HDOP)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_VDOP, NP.VDOP)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_PDOP, NP.PDOP)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_2D, NP.KQ2D)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_3D, NP.KQ3D)
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Schrägmessung, NP.Schrägmessung_durchgeführt)
            ' Line captures are stored as one XML text; photo file names are added by a separate
            ' helper after all values are set.
            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen, Linienerfassung.ToXMLString(NP.Linienerfassungen))
            'Dateinamen der Fotos festhalten
            Funktionen.Foto_Dateinamen_in_Berechnungsschritt_vermerken(Berechnungsschritt, NP.Foto_Dateinamen)

            Return Berechnungsschritt

        End Function
        ''' <summary>
        ''' Packs the point's records into one text, each record text followed by "|||"; example:
        ''' records "A" and "B" give "A|||B|||", and Nothing entries are skipped.
        ''' </summary>
        Public Shared Function Messdaten_als_String_für_Berechnungsschritt(ByVal NP As GPS_Punkt) As String

            Dim Berechnungsschritt_GPS_Daten As System.Text.StringBuilder

            Berechnungsschritt_GPS_Daten = New System.Text.StringBuilder

            Try

                ' The records are written in the order they were stored in the point's Messdaten.
                For i As Integer = 0 To NP.Messdaten.Count - 1
                    If NP.Messdaten(i) IsNot Nothing Then
                        Berechnungsschritt_GPS_Daten.Append(NP.Messdaten(i).Datensatz & "|||")
                    End If
                Next

            Catch ex As Exception
                ' On an exception the text built so far is still returned.
                Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der NMEA-Messdaten!")
            End Try

            Return Berechnungsschritt_GPS_Daten.ToString

        End Function
        ''' <summary>
        ''' Reverses Messdaten_als_String_für_Berechnungsschritt by splitting the stored text on
        ''' "|||" and building one record per part.
        ''' </summary>
        Public Shared Function Messdaten_als_Berechnungsschritt_Eigenschaften(ByVal MD As String) As List(Of Global.NorbeTia.GPS.GPS_Datensatz)

            Dim Berechnungsschritt_GPS_Daten As List(Of Global.NorbeTia.GPS.GPS_Datensatz)
            Dim Datensatztexte() As String

            Berechnungsschritt_GPS_Daten = New List(Of Global.NorbeTia.GPS.GPS_Datensatz)

            Try
                ' Because the writer ends each record with "|||", a text like "A|||B|||" splits
                ' into "A", "B" and an empty last part, and every part, including the empty one,
                ' is passed to the record constructor.
                Datensatztexte = Split(MD, "|||")
                For i As Integer = 0 To Datensatztexte.Length - 1
                    Berechnungsschritt_GPS_Daten.Add(New Global.NorbeTia.GPS.GPS_Datensatz(Datensatztexte(i), False))
                Next
            Catch ex As Exception
                ' On an exception the records parsed so far are returned.
                Funktionen.Fehlerdialog(ex, "Fehler beim Lesen der NMEA-Messdaten!")
            End Try

            Return Berechnungsschritt_GPS_Daten

        End Function

        ''' <summary>
        ''' Zeigt den Absteckmodus
        ''' </summary>
        Public Shared Sub Absteckmodus_konfigurieren(ByRef Modus As GEO_mobile.frmGPS_Messung.Absteckwerte_mögliche_Bestimmungsarten, ByRef Bezugsrichtung As Double, ByVal GPS_Form As frmGPS_Messung)

            ' The wait cursor and DoEvents let the screen update before the control is built.
            Funktionen.Cursor_Waitcursor()
            Application.DoEvents()

            ' The control is stored in a shared field because the key handlers below forward input
            ' to it.
            _ctrl_AM = New ctrlGPS_Absteckmodus_konfigurieren(Modus, Bezugsrichtung, GPS_Form)
            _Absteckmodus_OverlayForm = New NorbeTia_OverlayForm()
            ' KeyPreview lets the overlay form see key presses before the control, so the handlers
            ' below can catch Escape first.
            _Absteckmodus_OverlayForm.KeyPreview = True
            ' The abort flag is shared, so it is reset here or a cancel from an earlier run would
            ' end the loop at once.
            _Absteckmodus_OverlayForm_abgebrochen = False

            ' The control is centred on screen, and the borderless form shows only the control.
            _ctrl_AM.Location = Funktionen.zentrierte_Location_für_Control(_ctrl_AM, Nothing)
            _Absteckmodus_OverlayForm.FormBorderStyle = FormBorderStyle.None

            _Absteckmodus_OverlayForm.Controls.Add(_ctrl_AM)
            _Absteckmodus_OverlayForm.Show()

            Funktionen.Cursor_Default()
            Application.DoEvents()
            Try
                Dim Startvorgang_nicht_ausgelöst As Boolean = True
                ' Instead of a modal call, the loop polls until Escape set the abort flag or the
                ' control set a DialogResult.
                Do
                    ' Start is called once, in the first pass after the form is shown, and never
                    ' again.
                    If Startvorgang_nicht_ausgelöst Then
                        _ctrl_AM.Start()
                        Startvorgang_nicht_ausgelöst = False
                    End If
                    ' Sleeping for the update interval and then running DoEvents keeps the UI
                    ' responsive while the loop waits.
                    Thread.Sleep(UserControls_Update_Intervall_ms)
                    Application.DoEvents()
                Loop Until _Absteckmodus_OverlayForm_abgebrochen OrElse _
                            _ctrl_AM.DialogResult <> System.Windows.Forms.DialogResult.None
                ' Modus and Bezugsrichtung are changed only on OK; on cancel or Escape the
                ' caller's values stay as passed in.
                Select Case _ctrl_AM.DialogResult
                    Case System.Windows.Forms.DialogResult.OK
                        Modus = _ctrl_AM.Gewählter_Modus
                        Bezugsrichtung = _ctrl_AM.Gewählte_Richtung
                End Select
            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler im Absteckmodus-Dialog aufgetreten!")
            End Try
            ' Closing and disposing sit outside the Try, so the overlay form is removed even after
            ' an error in the loop.
            _Absteckmodus_OverlayForm.Close()
            _Absteckmodus_OverlayForm.Dispose()
            Application.DoEvents()

        End Sub
        ''' <summary>
        ''' Each key press on the overlay form is passed on to the stakeout control.
        ''' </summary>
        Private Shared Sub _Absteckmodus_OverlayForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Absteckmodus_OverlayForm.KeyDown
            _ctrl_AM.KeyDown(sender, e)
        End Sub

        Private Shared Sub _Absteckmodus_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Absteckmodus_OverlayForm.KeyPress
            ' Escape is consumed and only sets the abort flag, which ends the polling loop on its
            ' next pass; all other characters go to the control.
            If e.KeyChar = Chr(Keys.Escape) Then
                e.Handled = True
                _Absteckmodus_OverlayForm_abgebrochen = True
            Else
                _ctrl_AM.KeyPress(sender, e)
            End If
        End Sub


    End Class
End Class
