' Exchanges survey points and polar measurements with an external partner, either by reading that
' partner's export file or over the serial port configured by the database parameters
' "Datenaustausch_COM_Port" and "Datenaustausch_COM_Baud" (defaults COM1 and 9600). Import paths
' build lists of Import_Daten and hand them to Punkte_und_Linien_speichern. Export paths first
' build every line in memory and only then open the port and send them. Each serial routine opens
' the shared Globale_Objekte.Schnittstelle_Seriell object and closes it again, and after each
' receive or send it checks Timeout_aufgetreten. An optional ctrlBitteWarten shows progress and,
' on import, lets the user cancel.
Partial Public NotInheritable Class Datenaustausch

    Partial Public Class Geo8

        ''' <summary>
        ''' Returns True only when the file was read, the user accepted any unreadable lines, and
        ''' saving succeeded; every other path shows a message and returns False.
        ''' </summary>
        Public Shared Function Import_Punkte_über_Datei(ByVal Dateiname As String, _
                                                               ByVal Datei_nach_Import_löschen As Boolean, _
                                                               Optional ByRef ctrlProgress As GEO_mobile.ctrlBitteWarten = Nothing) As Boolean
            Try

                ' Rejects a missing name before touching the file system, so File.Exists is never
                ' called with Nothing.
                If Dateiname Is Nothing OrElse Dateiname = "" Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte eine Importdatei angeben!")
                    Return False
                End If

                If Not IO.File.Exists(Dateiname) Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Importdatei '" & Dateiname & "' wurde nicht gefunden!")
                    Return False
                End If


                Dim anzZeilen_nicht_erkannt As Integer = 0
                ' The reader fills the list and reports, through the ByRef counter, how many lines
                ' did not match the expected format.
                Dim liste_Importdaten As Collections.Generic.List(Of Datenaustausch.Import_Daten) = Datenaustausch.Geo8.Lese_Geo8_Exportdatei(Dateiname, anzZeilen_nicht_erkannt, ctrlProgress)

                ' The question is asked only when some lines failed and at least one record was
                ' recognised; a file with no usable records skips it and falls through to the "no
                ' data" message below.
                If liste_Importdaten IsNot Nothing AndAlso _
                    anzZeilen_nicht_erkannt > 0 AndAlso _
                    liste_Importdaten.Count > 0 Then
                    Dim Hinweis As String = (If(anzZeilen_nicht_erkannt = 1, "Eine Zeile", anzZeilen_nicht_erkannt & " Zeilen") & " der Importdatei wurden nicht verarbeitet, " & Environment.NewLine & _
                                            "da diese nicht dem erwarteten Format " & (If(anzZeilen_nicht_erkannt = 1, "entspricht.", "entsprechen.")) & Environment.NewLine & _
                                            Environment.NewLine & _
                                            "Import der Datei (gefundene Datensätze: " & liste_Importdaten.Count & ") trotzdem fortsetzen?")

                    ' Button2 makes "No" the default, so pressing Enter cancels a partial import
                    ' rather than continuing it.
                    Dim Antwort As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Hinweis, _
                                                                          MessageBoxButtons.YesNo, _
                                                                          MessageBoxDefaultButton.Button2, _
                                                                          MessageBoxIcon.Question)
                    If Antwort <> MsgBoxResult.Yes Then
                        Return False
                    End If

                End If

                ' Covers both a reader that returned Nothing and one that found no records at all.
                If liste_Importdaten Is Nothing OrElse liste_Importdaten.Count = 0 Then
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("In der Datei wurden keine von NorbeTia verwertbaren Daten gefunden!" & Environment.NewLine & _
                                                                  Environment.NewLine & _
                                                                  "Bitte prüfen Sie, ob es sich tatsächlich um eine GEO8/NorbeTia- Exportdatei handelt und ob beide Programme" & Environment.NewLine & _
                                                                  "in ihrer aktuellsten Version vorliegen.", , , MessageBoxIcon.Information)
                    Return False
                End If

                'hier Speichern
                If Datenaustausch.Punkte_und_Linien_speichern(liste_Importdaten, ctrlProgress, False) = True Then
                    ' The file is deleted only after saving succeeded, so a failed import leaves
                    ' the source file in place for another attempt.
                    If Datei_nach_Import_löschen = True Then
                        Try
                            IO.File.Delete(Dateiname)
                        Catch ex As Exception
                            ' A failed deletion is reported, but the import still counts as
                            ' successful and True is returned.
                            Funktionen.Fehlerdialog(ex, "Die Importdatei '" & Dateiname & "' konnte nicht automatisiert gelöscht werden!")
                        End Try
                    End If

                    Return True
                End If

                Return False

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 Datei IM)")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads a point count and then that many 7-field records from the serial port, keeps the
        ''' valid ones and saves them; a timeout or a user cancel empties the list before saving.
        ''' </summary>
        Public Shared Function Import_Punkte_über_Schnittstelle_Seriell(Optional ByRef ctrlProgress As GEO_mobile.ctrlBitteWarten = Nothing) As Boolean
            Dim s As String = ""
            Dim alle_Datensätze As New Collections.Generic.List(Of Datenaustausch.Import_Daten)
            Try
                ' Passed to every Empfange_Daten call together with the timeout in milliseconds.
                Dim anzFelder_je_Zeile As Integer = 13

                'öffnen 
                Dim com_port As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                Dim com_baud As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")
                ' Opens with 8 data bits, no parity, one stop bit and RTS/CTS handshake; the
                ' export routines use the same settings, so both directions must match the device.
                Globale_Objekte.Schnittstelle_Seriell.Öffnen(com_port, com_baud, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.RequestToSend, True)

                'Punktanzahl ermitteln:
                Globale_Objekte.Schnittstelle_Seriell.Empfange_Daten(s, anzFelder_je_Zeile, 10000, True)

                If IsNumeric(s) = True Then

                    If Not ctrlProgress Is Nothing Then
                        ' The progress maximum starts at the announced point count; rejected
                        ' records lower it later, so the bar can still reach its end.
                        ctrlProgress.Starten(ctrlProgress.Parent, Convert.ToInt32(s), ctrlProgress.itmTitel.Label, "lese " & s.Trim() & If(s.Trim() = "1", " Punkt", " Punkte"), False, True)
                    End If

                    For i As Integer = 0 To Convert.ToInt32(s - 1)
                        Dim ImDa As New Datenaustausch.Import_Daten
                        ' Fields arrive in the order point number, Y, X, Z, symbol code, LST,
                        ' accuracy level, the same order Export_Punkte_über_Schnittstelle_Seriell
                        ' sends them in.
                        For SpaltenNr As Integer = 0 To 6
                            Dim Wert As String = ""
                            Dim eingelesen As Boolean = Globale_Objekte.Schnittstelle_Seriell.Empfange_Daten(Wert, anzFelder_je_Zeile, 5000, True)
                            ' A failed read leaves the remaining fields of this record at their
                            ' defaults; the timeout check after the loop decides whether the
                            ' record is used.
                            If eingelesen = False Then Exit For

                            Select Case SpaltenNr
                                ' The point number is stored with a decimal point, while
                                ' coordinates below have their dot replaced by a comma before
                                ' CType, which parses them with the current culture.
                                Case 0 : ImDa.PNR = Wert.Trim.Replace(",", ".")
                                ' Empty coordinate fields are skipped, so the property keeps its
                                ' default value instead of causing a conversion error.
                                Case 1 : If Wert.Trim <> "" Then ImDa.Y = CType(Wert.Trim.Replace(".", ","), Double)
                                Case 2 : If Wert.Trim <> "" Then ImDa.X = CType(Wert.Trim.Replace(".", ","), Double)
                                Case 3 : If Wert.Trim <> "" Then ImDa.Z = CType(Wert.Trim.Replace(".", ","), Double)
                                Case 4 : ImDa.SY = Wert.Trim
                                Case 5 : ImDa.LST = Wert.Trim
                                Case 6 : ImDa.GST = Wert.Trim
                            End Select
                        Next

                        If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten = False Then
                            ' Only records with a numeric point number other than "0" are kept;
                            ' for example a blank separator record is dropped, and the progress
                            ' maximum is reduced by one instead.
                            If ImDa.PNR <> "0" AndAlso ImDa.PNR <> "" AndAlso IsNumeric(ImDa.PNR) Then
                                alle_Datensätze.Add(ImDa)
                                If Not ctrlProgress Is Nothing Then
                                    ctrlProgress.PerformStep(1)
                                End If
                            Else
                                If Not ctrlProgress Is Nothing Then
                                    ctrlProgress.ProgressBar1.Maximum -= 1
                                End If
                            End If
                        Else
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", , , MessageBoxIcon.Information)
                            ' A timeout discards every record received so far, so a partial
                            ' transfer is never saved; the empty list is still passed to the save
                            ' call below.
                            alle_Datensätze.Clear()
                            alle_Datensätze.TrimExcess()
                            Exit For
                        End If

                        ' DoEvents lets the progress control handle a click on its cancel button
                        ' between records; without it ist_abgebrochen could not change during the
                        ' loop.
                        Application.DoEvents()
                        If Not ctrlProgress Is Nothing Then
                            If ctrlProgress.ist_abgebrochen = True Then
                                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Übertragung durch Benutzer abgebrochen.")
                                alle_Datensätze.Clear()
                                alle_Datensätze.TrimExcess()
                                Exit For
                            End If
                        End If
                    Next


                Else
                    'Keine Punktanzahl empfangen
                    If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten = False Then
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Keine Punktanzahl durch GEO8 erhalten.")
                    Else
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", , , MessageBoxIcon.Information)
                    End If
                End If


                ' The port is closed before saving, on every non-exception path, including after a
                ' timeout or cancel.
                Globale_Objekte.Schnittstelle_Seriell.Schließen()

                'hier Speichern
                Return Datenaustausch.Punkte_und_Linien_speichern(alle_Datensätze, ctrlProgress, False)

            Catch ex As Exception
                ' The port is also closed here, so an exception while receiving or converting does
                ' not leave it open for the next transfer.
                Globale_Objekte.Schnittstelle_Seriell.Schließen()
                Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 seriell IM)" & Environment.NewLine & Environment.NewLine & _
                                        "Bitte stellen Sie sicher, dass in GEO8 das MIDEVO 4 - Ausgabeformat eingestellt ist!")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Formats every point in Globale_Objekte.Punkte as CR-terminated fields in memory, then
        ''' sends the lines one by one over the serial port; returns False on a timeout or when
        ''' there are no points.
        ''' </summary>
        Public Shared Function Export_Punkte_über_Schnittstelle_Seriell(Optional ByRef ctrlProgress As GEO_mobile.ctrlBitteWarten = Nothing) As Boolean
            Dim alleZeilen As New Collections.Generic.List(Of String)
            Try

                ' Each field ends with a carriage return, Chr(13), which the receiver uses as
                ' field separator.
                Dim EZ As Char = Chr(13)
                Dim bearbeitung_LST As String = Globale_Objekte.Parameter.LST
                Dim bearbeitung_HST As String = Globale_Objekte.Parameter.HST

                ' The header line carries the point count, mirroring what
                ' Import_Punkte_über_Schnittstelle_Seriell expects to read first.
                alleZeilen.Add(Globale_Objekte.Punkte.Count & EZ)

                If Not ctrlProgress Is Nothing Then
                    ' Doubled because the bar is advanced once while lines are built and again
                    ' while they are sent.
                    ctrlProgress.ProgressBar1.Maximum = Globale_Objekte.Punkte.Count * 2
                    ctrlProgress.itmInfotext.Label = "cache " & Globale_Objekte.Punkte.Count & " Punkte"
                End If

                ' CType rounds the quotient to the nearest integer, with halves going to the even
                ' neighbour: 30 points give 1.5 → 2, 50 points give 2.5 → 2, and fewer than 11
                ' points give 0, so the bar then advances on every point.
                Dim step_Schritt As Integer = CType(Globale_Objekte.Punkte.Count / 20, Integer)
                Dim step_Zähler As Integer

                For pnr As Integer = 0 To Globale_Objekte.Punkte.Count - 1
                    'für jeden Punkt:

                    Dim Pos_x, Pos_y, Pos_z As Double
                    Pos_x = 0
                    Pos_y = 0
                    Pos_z = 0
                    Dim LageQuali As String = ""

                    Dim SymbolCode As String = ""

                    Dim tmpLage As Lage = Nothing
                    Dim tmpHöhe As Höhe = Nothing
                    ' Gets the current standard position and height for the edit LST and HST; a
                    ' point without either keeps 0 coordinates and an empty accuracy level.
                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Globale_Objekte.Punkte(pnr), tmpLage, tmpHöhe, bearbeitung_LST, bearbeitung_HST, False, True, True)
                    If tmpLage IsNot Nothing Then
                        Pos_x = tmpLage.X
                        Pos_y = tmpLage.Y
                        LageQuali = tmpLage.ALKIS_Genauigkeitsstufe
                    End If

                    If tmpHöhe IsNot Nothing Then
                        Pos_z = tmpHöhe.ci
                    End If

                    If Globale_Objekte.Punkte(pnr).Symbolcode IsNot Nothing Then
                        SymbolCode = Globale_Objekte.Punkte(pnr).Symbolcode
                    End If

                    ' Y is sent before X; ToString uses the current culture, so commas are turned
                    ' into dots to always send a decimal point.
                    alleZeilen.Add(Globale_Objekte.Punkte(pnr).Punktnummer & _
                                   EZ & _
                                   Pos_y.ToString.Replace(",", ".") & EZ & _
                                   Pos_x.ToString.Replace(",", ".") & EZ & _
                                   Pos_z.ToString.Replace(",", ".") & EZ & _
                                   SymbolCode & EZ & _
                                   bearbeitung_LST & EZ & _
                                   LageQuali & EZ)

                    If Not ctrlProgress Is Nothing Then
                        step_Zähler += 1
                        If step_Zähler >= step_Schritt Then
                            ctrlProgress.PerformStep(step_Zähler)
                            step_Zähler = 0
                        End If
                    End If
                Next


                ' The header line is always present, so more than one line means at least one
                ' point was formatted.
                If alleZeilen.Count > 1 Then
                    'alle Punkte verarbeitet und Text erstellt

                    'In Schnittstelle senden:
                    If Not ctrlProgress Is Nothing Then
                        ' Refresh repaints the label at once, because the sending loop below does
                        ' not call DoEvents.
                        ctrlProgress.itmInfotext.Label = "sende " & Globale_Objekte.Punkte.Count & If(Globale_Objekte.Punkte.Count = 1, " Punkt", " Punkte")
                        ctrlProgress.Refresh()
                    End If

                    Dim com_port As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                    Dim com_baud As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")

                    Globale_Objekte.Schnittstelle_Seriell.Öffnen(com_port, com_baud, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.RequestToSend, True)
                    Dim ohne_Fehler As Boolean = True
                    ' Each line, including the header, is sent with a 10-second timeout;
                    ' step_Zähler carries on from the building phase, so any remainder from there
                    ' counts toward the next progress step.
                    For zeile As Integer = 0 To alleZeilen.Count - 1
                        Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(alleZeilen(zeile), 10000)
                        If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten = False Then
                            If Not ctrlProgress Is Nothing Then
                                step_Zähler += 1
                                If step_Zähler >= step_Schritt Then
                                    ctrlProgress.PerformStep(step_Zähler)
                                    step_Zähler = 0
                                End If
                            End If
                        Else
                            ' The first timeout stops sending; the lines sent so far are not
                            ' recalled, and False is returned after the port is closed.
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", , , MessageBoxIcon.Information)
                            ohne_Fehler = False
                            Exit For
                        End If
                    Next
                    Globale_Objekte.Schnittstelle_Seriell.Schließen()

                    Return ohne_Fehler
                Else
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Punkte für den Export vorhanden!")
                    Return False
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 seriell EX)")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Collects the target-capture steps of the current measurement stack, formats each as a
        ''' fixed-column record starting with Chr(2), and sends the records over the serial port
        ''' after a count header.
        ''' </summary>
        Public Shared Function Export_polare_Meßwerte_über_Schnittstelle_Seriell(Optional ByRef ctrlProgress As GEO_mobile.ctrlBitteWarten = Nothing) As Boolean
            Dim alleZeilen As New Collections.Generic.List(Of String)
            Try
                Dim EZ As Char = Chr(13)

                Dim alleBerechnungen As Collections.Generic.List(Of Berechnung) = Nothing
                Dim alleBerechnungsschritte As Collections.Generic.List(Of Berechnungsschritt) = Nothing
                Dim _Berechnungsschritte As Collections.Generic.List(Of Berechnungsschritt)

                alleBerechnungsschritte = New Collections.Generic.List(Of Berechnungsschritt)

                If Not ctrlProgress Is Nothing Then ctrlProgress.itmInfotext.Label = "ermittle Daten"
                ' Only calculations of the stack selected by Globale_Objekte.MeßstapelIndex are
                ' read.
                alleBerechnungen = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(Globale_Objekte.MeßstapelIndex)

                If alleBerechnungen.Count > 0 Then
                    For ber As Integer = 0 To alleBerechnungen.Count - 1
                        ' Only calculations of type Ziele_erfassen are searched, and from them
                        ' only steps that hold start values or measured targets are kept, in
                        ' database order.
                        If alleBerechnungen(ber).Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then
                            'mögliche Punktberechnung
                            _Berechnungsschritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(alleBerechnungen(ber).ID)

                            If _Berechnungsschritte.Count > 0 Then
                                For bers As Integer = 0 To _Berechnungsschritte.Count - 1

                                    Select Case _Berechnungsschritte(bers).Typ
                                        Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte, _
                                             Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen
                                            alleBerechnungsschritte.Add(_Berechnungsschritte(bers))
                                    End Select
                                Next
                            End If

                        End If
                    Next
                End If


                ' The header holds the number of collected steps, which can be 0; in that case the
                ' "no data" branch below is taken.
                alleZeilen.Add(alleBerechnungsschritte.Count & EZ)

                If Not ctrlProgress Is Nothing Then
                    ctrlProgress.ProgressBar1.Maximum = alleBerechnungsschritte.Count * 2
                    ctrlProgress.itmInfotext.Label = "cache " & alleBerechnungsschritte.Count & " Meßdaten"
                End If

                ' Same progress rounding as in the point export, for example 9 steps give 0 and
                ' advance the bar on every step.
                Dim step_Schritt As Integer = CType(alleBerechnungsschritte.Count / 20, Integer)
                Dim step_Zähler As Integer


                If alleBerechnungsschritte.Count > 0 Then
                    For bs As Integer = 0 To alleBerechnungsschritte.Count - 1
                        Dim neueZeile As String

                        Dim ptnr1 As String

                        Dim SR, HZ, Zenit As Double
                        Dim SY As String
                        Dim Bemerkung As String
                        Dim Quali As Integer
                        Dim Index As String

                        Dim Tmp_Datum As String = ""

                        If alleBerechnungsschritte(bs).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                            'Ausgangswerte
                            ptnr1 = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)

                            Dim tmp_InstrumentenHöhe As String = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Instrumentenhöhe)
                            ' For a start-values record the distance and direction columns both
                            ' carry the instrument height, or 0 if it is not numeric, and the
                            ' zenith is 0.
                            SR = If(IsNumeric(tmp_InstrumentenHöhe), CType(tmp_InstrumentenHöhe, Double), 0)
                            HZ = SR
                            Zenit = 0
                            SY = ""

                            Quali = 1
                            ' The remark gets 7 trailing spaces; it is right-aligned to 25 columns
                            ' below, so a short remark ends up shifted left by that padding.
                            Bemerkung = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung) & Space(9 - 2)
                            ' A 44-character block is laid out as the date and time
                            ' "dd-MM-yyyyHH:mm" in columns 1–15, a blank in column 16, and the
                            ' observer in columns 17–32; Mid$ writes no more than the observer
                            ' text's own length and never past 16 characters.
                            Tmp_Datum = Space(44)
                            'datum einfügen
                            Dim Berechnung As Berechnung = Globale_Objekte.SQL_Datenbankzugriff.getBerechnung(alleBerechnungsschritte(bs).gehört_zu_Berechnung_ID)
                            Mid$(Tmp_Datum, 1, 15) = Berechnung.Datum.ToString("dd-MM-yyyyHH:mm")
                            Mid$(Tmp_Datum, 17, 16) = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Beobachter)

                        Else

                            ptnr1 = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            SR = CType(alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Strecke), Double)
                            HZ = CType(alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Richtung), Double)
                            Zenit = CType(alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Zenit), Double)
                            SY = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                            Bemerkung = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)
                            Index = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)

                            ' Maps the point code index to the quality digit sent out: 3 → 3, 4 →
                            ' 2, 5 → 4, any other value → 6.
                            Select Case Convert.ToInt32(Index)
                                Case 3
                                    Quali = 3
                                Case 4
                                    Quali = 2
                                Case 5
                                    Quali = 4
                                Case Else
                                    Quali = 6
                            End Select

                        End If

                        ' Record layout: Chr(2), point number (1 decimal, width 17), distance (3
                        ' decimals, width 9), direction and zenith (4 decimals, width 9 each),
                        ' symbol code right-aligned in 8, and quality (width 2).
                        neueZeile = Chr(2) & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(CType(ptnr1, Double), 1, 17)

                        neueZeile = neueZeile & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(SR, 3, 9) & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(HZ, 4, 9) & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(Zenit, 4, 9)
                        neueZeile = neueZeile & Space(8 - SY.Length) & SY
                        neueZeile = neueZeile & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(Quali, 0, 2)


                        ' The remark fills exactly 25 columns, either cut to its first 25
                        ' characters or padded on the left, followed by a space; with every field
                        ' at its given width, the line then holds 81 characters.
                        If Bemerkung.Length >= 25 Then
                            neueZeile = neueZeile & (Left(Bemerkung, 25)) & " "
                        Else
                            neueZeile = neueZeile & (Space(25 - Bemerkung.Length)) & Bemerkung & " "
                        End If


                        If alleBerechnungsschritte(bs).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then
                            Dim Start_Datum As Integer = neueZeile.Length
                            ' Pads to 88 characters so Mid$ can write columns 82–88; at 81
                            ' characters this adds 7 spaces, which the instrument height (3
                            ' decimals, width 7) then fills before the date block is appended.
                            If Start_Datum < 88 Then
                                neueZeile = neueZeile & Space(88 - Start_Datum)
                            End If

                            Mid$(neueZeile, 82, 7) = Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(SR, 3, 7)
                            neueZeile = neueZeile & " " & Tmp_Datum
                        Else

                            Dim Line_As_String As String = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie)
                            Dim Pkt_As_String As String = alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)

                            ' An empty line value becomes "0", and an empty lateral value is
                            ' replaced only in that case; any other non-numeric text becomes 0
                            ' through the IsNumeric checks below.
                            If Line_As_String = String.Empty Then
                                Line_As_String = "0"
                                If Pkt_As_String = String.Empty Then
                                    Pkt_As_String = "0"
                                End If
                            End If

                            Dim Line_As_Number As Double = If(IsNumeric(Line_As_String), CType(Line_As_String, Double), 0)
                            Dim Pkt_As_Number As Double = If(IsNumeric(Pkt_As_String), CType(Pkt_As_String, Double), 0)

                            ' Target records continue with the reflector height (3 decimals, width
                            ' 7).
                            neueZeile = neueZeile & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(CType(alleBerechnungsschritte(bs).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Reflektorhöhe), Double), 3, 7)

                            ' A single flag follows: "0" when the lateral value is positive, "1"
                            ' when it is zero or negative, for example "1" for the default of 0.
                            neueZeile = neueZeile & " " & CType(If(Pkt_As_Number > 0, 0, 1), String)


                            ' Ends with the line value and the lateral value, each with 3 decimals
                            ' and width 7.
                            neueZeile = neueZeile & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(Line_As_Number, 3, 7) & Global.NorbeTia.Basis.Funktionen.FormatNumber_Fixed_Rechtsbündig(Pkt_As_Number, 3, 7)
                        End If

                        alleZeilen.Add(neueZeile & EZ)

                        If Not ctrlProgress Is Nothing Then
                            step_Zähler += 1
                            If step_Zähler >= step_Schritt Then
                                ctrlProgress.PerformStep(step_Zähler)
                                step_Zähler = 0
                            End If
                        End If

                    Next
                End If

                ' More than one line means at least one step was formatted after the count header.
                If alleZeilen.Count > 1 Then
                    'alle Punkte verarbeitet und Text erstellt

                    'In Schnittstelle senden:
                    If Not ctrlProgress Is Nothing Then
                        ctrlProgress.itmInfotext.Label = "sende " & alleBerechnungsschritte.Count & " Meßdaten"
                        ctrlProgress.Refresh()
                    End If

                    Dim _ok As Boolean = True

                    Dim com_port As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                    Dim com_baud As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")

                    Globale_Objekte.Schnittstelle_Seriell.Öffnen(com_port, com_baud, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.RequestToSend, True)
                    ' Sends the header and all records with a 10-second timeout each, stopping at
                    ' the first timeout; the port is closed before the result is returned.
                    For zeile As Integer = 0 To alleZeilen.Count - 1
                        Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(alleZeilen(zeile), 10000)
                        If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten = False Then
                            If Not ctrlProgress Is Nothing Then
                                step_Zähler += 1
                                If step_Zähler >= step_Schritt Then
                                    ctrlProgress.PerformStep(step_Zähler)
                                    step_Zähler = 0
                                End If
                            End If
                        Else
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", , , MessageBoxIcon.Information)
                            _ok = False
                            Exit For
                        End If
                    Next
                    Globale_Objekte.Schnittstelle_Seriell.Schließen()

                    Return _ok
                Else
                    ' Reached when the current stack has no matching steps, so nothing is sent and
                    ' the port is never opened.
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Meßwerte für den Export vorhanden!")
                    Return False
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 seriell EX / PM)")
                Return False
            End Try

        End Function
    End Class


End Class
