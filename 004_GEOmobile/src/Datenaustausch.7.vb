' Moves points and measurements between the program and a serial device as fixed-column text
' records. The import reads a count line, then that many records, cuts each record into point
' number, coordinates and codes by column, and hands the collected list to
' Datenaustausch.Punkte_und_Linien_speichern. Both exports first build all records into a string
' list and, under a debugger, dump it to a file through Temp_Ausgabedatei. They then insert the
' record count as the first line and send line by line over Globale_Objekte.Schnittstelle_Seriell,
' which each method opens with the stored port and baud settings and closes afterwards. Column
' positions in the point import and point export match, so an exported point reads back into the
' same fields.
Imports System.IO
Imports System.IO.Ports

Imports NorbeTia.SQLite
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter
Imports NorbeTia.Funktionen
Imports NorbeTia.GPS
Imports NorbeTia.Feldgeometrie
Imports NorbeTia.Grenzdarstellung
Imports NorbeTia.Kreisabgleich
Imports NorbeTia.Mehrfachmessung
Imports NorbeTia.Klassen
Imports NorbeTia.ArrayListExtensions

Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports NorbeTia.Schnittstellen

Imports NorbeTia.Bluetooth.Schnittstelle

Partial Public NotInheritable Class Datenaustausch

    Partial Public Class MINKA

        ''' <summary>
        ''' Returns the result of the save step, or False after an exception. A timeout or a user
        ''' cancel empties the list, so the save then receives no points. Every progress update is
        ''' skipped when ctrlProgress is Nothing.
        ''' </summary>
        Public Shared Function Import_Punkte_über_Schnittstelle_seriell(Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As Boolean
            'Import der Punkte von Tachymeter MINKA

            Dim Fehlertext As String = ""
            ' Holds only accepted records and is passed to the save step even when empty.
            Dim Punkte_Import As New List(Of Import_Daten)

            Try

                Dim Com As String
                Dim Baud As String
                Dim Zeichenanzahl As Integer

                ' Passed as the character-count argument to both Empfange_Daten calls below.
                Zeichenanzahl = 13
                ' Port and baud come from stored parameters, defaulting to COM1 and 9600. A baud
                ' text that is not an integer makes CInt throw into the catch.
                Com = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                Baud = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")

                Call Globale_Objekte.Schnittstelle_Seriell.Öffnen(Com, CInt(Baud), Parity.None, 8, StopBits.One, Handshake.RequestToSend, True)

                ' The first reception is the count line; from here on Fehlertext holds the
                ' announced number of records, not an error. The return value is ignored, and
                ' IsNumeric below decides whether a count arrived.
                Call Globale_Objekte.Schnittstelle_Seriell.Empfange_Daten(Fehlertext, Zeichenanzahl, 10000, True)

                If IsNumeric(Fehlertext) Then

                    If Not ctrlProgress Is Nothing Then

                        With ctrlProgress

                            ' The bar's maximum starts at the announced count and drops by one for
                            ' each rejected record, so a complete run ends exactly at the maximum.
                            .Starten(ctrlProgress.Parent, Convert.ToInt32(Fehlertext), ctrlProgress.itmTitel.Label, "lese " & Fehlertext.Trim & If(Fehlertext.Trim = "1", " Punkt", " Punkte"), False, True)

                        End With

                    End If

                    ' Runs once per announced record: "5" gives i = 0 to 4, and "0" gives no
                    ' iteration.
                    For i As Integer = 0 To Convert.ToInt32(CDbl(Fehlertext) - 1)
                        Dim Punkt_oder_Gerade As New Import_Daten

                        Dim Puffer As String = ""

                        ' A failed reception ends the loop but keeps the records read so far, and
                        ' they are still saved.
                        If Not Globale_Objekte.Schnittstelle_Seriell.Empfange_Daten(Puffer, Zeichenanzahl, 5000, True) Then
                            Exit For
                        End If

                        ' The point number is rebuilt from two fields: five characters at column
                        ' 57 hold the high part and nine at column 2 the low part. Val skips
                        ' blanks, so "   12" and "345678901" give 12345678901, mirroring how the
                        ' export splits a 14-character number.
                        Punkt_oder_Gerade.PNR = CStr(Val(Mid(Puffer, 57, 5) & Mid(Puffer, 2, 9)))
                        ' Column 65 holds one decimal digit: with "3", 1234 becomes 1234.3. In a
                        ' short record Mid returns an empty string, Val gives 0 and the number
                        ' stays whole.
                        Punkt_oder_Gerade.PNR = CStr(Val(Punkt_oder_Gerade.PNR) + Val(Mid(Puffer, 65, 1)) / 10)

                        ' Coordinates are 11-character fields at columns 14 (Y), 28 (X) and 42
                        ' (Z). Val reads a dot as the decimal separator, which matches the dot
                        ' that Format_MINKA writes.
                        Punkt_oder_Gerade.Y = Val(Mid(Puffer, 14, 11))
                        Punkt_oder_Gerade.X = Val(Mid(Puffer, 28, 11))
                        Punkt_oder_Gerade.Z = Val(Mid(Puffer, 42, 11))

                        ' Symbol code is 4 characters at column 67 and LST 3 at column 83. GST at
                        ' column 96 exists only in records longer than 95 characters; otherwise it
                        ' becomes a blank.
                        Punkt_oder_Gerade.SY = Mid(Puffer, 67, 4).Trim
                        Punkt_oder_Gerade.LST = Mid(Puffer, 83, 3)
                        If Puffer.Length > 95 Then Punkt_oder_Gerade.GST = Mid(Puffer, 96, 1) Else Punkt_oder_Gerade.GST = " "

                        ' The timeout flag is checked after parsing, so a timed-out record is
                        ' parsed but never added.
                        If Not Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten Then
                            'Mindestangaben PNR = müssen angegeben sein

                            'Punkt übergeben und ggf. als Fehlerpunkt hinzufügen
                            If Punkt_oder_Gerade.PNR <> "0" AndAlso Punkt_oder_Gerade.PNR <> "" AndAlso IsNumeric(Punkt_oder_Gerade.PNR) Then
                                ' Only records whose number is numeric and not "0" are kept.
                                ' All-blank number fields give "0" from Val and are dropped.
                                Punkte_Import.Add(Punkt_oder_Gerade)
                                If Not ctrlProgress Is Nothing Then ctrlProgress.PerformStep(1)
                            Else
                                ' Lowers the maximum instead of stepping, so the bar still reaches
                                ' its end.
                                If Not ctrlProgress Is Nothing Then ctrlProgress.ProgressBar1.Maximum -= 1
                            End If
                        Else
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                            ' On timeout everything read so far is discarded, unlike the early
                            ' exit on a failed reception above.
                            Punkte_Import.Clear()
                            Punkte_Import.TrimExcess()
                            Exit For
                        End If

                        'Programm nicht perfekt, für User bei Problemen damit abbrechbar :-)
                        Application.DoEvents()
                        ' DoEvents just above lets a click on cancel be processed while this loop
                        ' holds the UI thread. A cancel discards all records read.
                        If Not ctrlProgress Is Nothing Then
                            If ctrlProgress.ist_abgebrochen Then
                                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Übertragung durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                Punkte_Import.Clear()
                                Punkte_Import.TrimExcess()
                                Exit For
                            End If
                        End If

                    Next
                ElseIf Not Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten Then
                    ' A non-numeric count line without a timeout means the sender answered with
                    ' something other than a count.
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Keine Punktanzahl vom Sender erhalten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                Else
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                End If

                ' Closed before saving on every path that gets here without an exception.
                Call Globale_Objekte.Schnittstelle_Seriell.Schließen()

                '-> Punkte speichern
                Return Datenaustausch.Punkte_und_Linien_speichern(Punkte_Import, ctrlProgress, False)

            Catch ex As Exception
                ' An exception skips both the port close and the save, and the function falls
                ' through to return False.
                Funktionen.Fehlerdialog(ex, "Datenaustausch (MINKA seriell IM)")
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Returns True only when every line was sent without a timeout, and False on empty data, a
        ''' timeout or an exception.
        ''' </summary>
        Public Shared Function Export_Punkte_über_Schnittstelle_seriell(Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As Boolean
            Dim Speicherpuffer As New List(Of String)

            Try

                'Daten zusammenstellen
                Dim Trennzeichen As Char = Chr(13)
                ' Steps of about 5 % of the points: 100 points give 5. Up to 10 points give 0, and
                ' then every item steps the bar because ProgressCounter >= 0 holds at once.
                Dim Schrittweite As Integer = CInt(Globale_Objekte.Punkte.Count / 20)
                Dim ProgressCounter As Integer

                Dim LST As String = Globale_Objekte.Parameter.LST
                Dim HST As String = Globale_Objekte.Parameter.HST

                If Not ctrlProgress Is Nothing Then

                    ' Each point counts twice, once while its record is built and once while it is
                    ' sent.
                    ctrlProgress.ProgressBar1.Maximum = Globale_Objekte.Punkte.Count * 2
                    ctrlProgress.itmInfotext.Label = "cache " & Globale_Objekte.Punkte.Count & " Punkte"

                End If

                For i As Integer = 0 To Globale_Objekte.Punkte.Count - 1

                    Dim aktHöhe As Double = 0
                    Dim X As Double = 0
                    Dim Y As Double = 0
                    Dim ALKIS_GST As String = ""

                    Dim aktLage As Lage = Nothing
                    Dim aktHöhe_B As Höhe = Nothing

                    ' Fetches the point's current position and height for the stored LST and HST;
                    ' either result may come back as Nothing.
                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Globale_Objekte.Punkte(i), aktLage, aktHöhe_B, LST, HST, False, True, True)

                    If Not aktLage Is Nothing Then
                        X = aktLage.X
                        Y = aktLage.Y
                        ALKIS_GST = aktLage.ALKIS_Genauigkeitsstufe
                    End If

                    If Not aktHöhe_B Is Nothing Then
                        aktHöhe = aktHöhe_B.ci
                    End If

                    ' Points with neither position nor height are skipped and their two progress
                    ' units removed. A point with only one of them is exported with zeros for the
                    ' other.
                    If aktLage Is Nothing AndAlso aktHöhe_B Is Nothing Then 'Keine Koordinaten gefunden => Export des Punkte abbrechen
                        If Not ctrlProgress Is Nothing Then ctrlProgress.ProgressBar1.Maximum -= 2
                        Continue For
                    End If

                    'PNR = rechtsbündig, Füllzeichen davor = blank
                    'X & Y & H = rechtsbündig mit 3 NK und Komma als Punkt, Füllzeichen davor = blank
                    'Symbolcode = max. 4 Stellen

                    Dim Datensatzzeile As String = New String(" "c, 96)

                    ' Right-aligned to 14 characters, then split into a 5-character high part and
                    ' a 9-character low part.
                    Dim PNR As String = Globale_Objekte.Punkte(i).Punktnummer.PadLeft(14, " ")

                    ' Punktnummer is a string compared with its integer part by implicit
                    ' conversion; a non-numeric number throws into the catch and ends the export.
                    If Globale_Objekte.Punkte(i).Punktnummer <> Int(Globale_Objekte.Punkte(i).Punktnummer) Then
                        ' Only the first decimal digit survives: 123.45 gives (123.45 − 123) × 10
                        ' = 4.5, Int gives 4, and that digit goes to column 65. The whole part 123
                        ' then replaces the padded number.
                        Mid(Datensatzzeile, 65, 1) = LTrim(Str(Int((CDec(Globale_Objekte.Punkte(i).Punktnummer) - Int(CDec(Globale_Objekte.Punkte(i).Punktnummer))) * 10)))
                        PNR = CStr(Int(CDec(Globale_Objekte.Punkte(i).Punktnummer))).PadLeft(14, " ")
                    End If

                    ' For 12345678901 the padded text is "   12345678901": the first five
                    ' characters "   12" go to column 57 and the last nine "345678901" to column
                    ' 2. An all-blank high part is written as "    0".
                    Dim NR As String = Left(PNR, 5)
                    If Val(NR) = 0 Then NR = "    0"
                    Mid(Datensatzzeile, 2, 9) = Right(PNR, 9).PadLeft(9, " ")
                    ' Y comes before X. Each field is 11 wide with three decimals; if a value
                    ' formats longer than that, Mid keeps only its first 11 characters.
                    Mid(Datensatzzeile, 14, 11) = Format_MINKA(Y, "######0.000", 11)
                    Mid(Datensatzzeile, 28, 11) = Format_MINKA(X, "######0.000", 11)
                    Mid(Datensatzzeile, 42, 11) = Format_MINKA(aktHöhe, "######0.000", 11)

                    Mid(Datensatzzeile, 57, 5) = NR.PadLeft(5, " ")
                    ' The symbol code is cut to 4 characters and right-aligned; Nothing gives four
                    ' blanks.
                    Mid(Datensatzzeile, 67, 4) = If(Globale_Objekte.Punkte(i).Symbolcode Is Nothing, "    ", Left(Globale_Objekte.Punkte(i).Symbolcode, 4).PadLeft(4, " "))
                    ' The same LST parameter is written into every record.
                    Mid(Datensatzzeile, 83, 3) = Left(LST, 3).PadLeft(3, " ")
                    ' Only the first character of the accuracy level is written; the import reads
                    ' it only from records longer than 95 characters.
                    If ALKIS_GST.Length > 0 Then Mid(Datensatzzeile, 96, 1) = Left(ALKIS_GST, 1)

                    ' Each record ends in CR, and the count line inserted later uses the same
                    ' separator.
                    Speicherpuffer.Add(Datensatzzeile & Trennzeichen)

                    If Not ctrlProgress Is Nothing Then
                        ProgressCounter += 1
                        If ProgressCounter >= Schrittweite Then
                            ctrlProgress.PerformStep(ProgressCounter)
                            ProgressCounter = 0
                        End If
                    End If

                Next i

                ' The dump happens before the count line is inserted, so the file holds only the
                ' records.
                Call Temp_Ausgabedatei(Speicherpuffer, "MINKA.KOO")

                If Not ctrlProgress Is Nothing Then ctrlProgress.PerformStep(0)

                '-> Senden der Daten über die Schnittstelle
                If Speicherpuffer.Count > 0 Then

                    If Not ctrlProgress Is Nothing Then

                        ctrlProgress.itmInfotext.Label = "sende " & Speicherpuffer.Count & If(Speicherpuffer.Count = 1, " Punkt", " Punkte")
                        ctrlProgress.Refresh()

                    End If

                    ' With 42 records the first line sent is "42" plus CR, followed by the 42
                    ' records; the count excludes itself. The import's first reception reads this
                    ' line.
                    Speicherpuffer.Insert(0, Speicherpuffer.Count & Trennzeichen)

                    Dim Com As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                    Dim Baud As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")
                    ' The port is opened only when there is something to send.
                    Globale_Objekte.Schnittstelle_Seriell.Öffnen(Com, CInt(Baud), Parity.None, 8, StopBits.One, Handshake.RequestToSend, True)

                    Dim erfolgreich As Boolean = True

                    For i As Integer = 0 To Speicherpuffer.Count - 1
                        ' Each line gets 10 s. The return value is not used; the
                        ' Timeout_aufgetreten flag decides.
                        Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(Speicherpuffer.Item(i), 10000)

                        If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten Then
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                            erfolgreich = False
                            Exit For
                        End If

                        If Not ctrlProgress Is Nothing Then
                            ' ProgressCounter still holds the remainder from the build loop, so
                            ' the first step while sending can include it.
                            ProgressCounter += 1
                            If ProgressCounter >= Schrittweite Then
                                ctrlProgress.PerformStep(ProgressCounter)
                                ProgressCounter = 0
                            End If
                        End If
                    Next
                    ' Closed after the loop whether or not a timeout occurred.
                    Call Globale_Objekte.Schnittstelle_Seriell.Schließen()
                    Return erfolgreich

                Else
                    ' Reached when the point list is empty or every point lacked coordinates.
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Punkte für den Export vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Return False
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (MINKA seriell EX)")
            End Try

            Return False


        End Function

        ''' <summary>
        ''' Runs only while a debugger is attached. FileMode.Create overwrites an existing file in
        ''' the program folder, and WriteLine adds a line break after the CR already in each line.
        ''' Any IO error is swallowed, so the export continues.
        ''' </summary>
        Private Shared Sub Temp_Ausgabedatei(ByVal Daten As List(Of String), ByVal Dateiname As String)
            If Not Debugger.IsAttached Then Exit Sub
            Try
                Using FS As New FileStream(IO.Path.Combine(Globale_Objekte.ProgrammPfad, Dateiname), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Using Textausgabe As New StreamWriter(FS, System.Text.Encoding.Default)
                        For Each Zeile As String In Daten
                            Textausgabe.WriteLine(Zeile)
                        Next Zeile
                    End Using
                End Using

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Gathers the station and target steps of the "Ziele_erfassen" calculations in the current
        ''' Meßstapel and sends one 90-character record per step, preceded by a count line. The
        ''' return value follows the point export.
        ''' </summary>
        Public Shared Function Export_Meßwerte_über_Schnittstelle_seriell(Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As Boolean
            Dim Speicherpuffer As New List(Of String)

            Try
                'Daten zusammenstellen
                Dim Trennzeichen As Char = Chr(13)

                Dim PR_Symbole_Abfrage As New List(Of Berechnungsschritt)

                If ctrlProgress IsNot Nothing Then ctrlProgress.itmInfotext.Label = "ermittle Daten"

                ' Steps are collected in calculation order, then step order; this is also the send
                ' order and drives the running number.
                Dim Berechnungen As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(CStr(Globale_Objekte.MeßstapelIndex))

                If Berechnungen.Count > 0 Then
                    For iBerechnung As Integer = 0 To Berechnungen.Count - 1
                        If Berechnungen(iBerechnung).Typ = Berechnung.Typdefinitionen.Ziele_erfassen Then
                            Dim schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnungen(iBerechnung).ID)
                            If schritte.Count > 0 Then
                                For iSchritt As Integer = 0 To schritte.Count - 1
                                    Select Case schritte(iSchritt).Typ
                                        Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte,
                                            Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen
                                            PR_Symbole_Abfrage.Add(schritte(iSchritt))

                                    End Select
                                Next
                            End If
                        End If
                    Next iBerechnung
                End If

                If ctrlProgress IsNot Nothing Then
                    ' Two progress units per step, one for building and one for sending.
                    ctrlProgress.ProgressBar1.Maximum = PR_Symbole_Abfrage.Count * 2
                    ctrlProgress.itmInfotext.Label = "cache " & PR_Symbole_Abfrage.Count & " Meßdaten"
                End If

                Dim Schrittweite As Integer = CInt(PR_Symbole_Abfrage.Count / 20)
                Dim ProgressCounter As Integer = 0

                Dim LFP As Double = 0
                Dim PNR As String = "       "
                Dim PNRa As String = "       "
                Dim mlNR As Integer = 0

                If PR_Symbole_Abfrage.Count > 0 Then

                    For iZiel As Integer = 0 To PR_Symbole_Abfrage.Count - 1

                        Dim Code As String = ""
                        Dim BEM As String = ""
                        Dim Code_Index As String = ""
                        Dim StREI As Double = 0
                        Dim RI As Double = 0
                        Dim ZI As Double = 0
                        Dim PT As String = ""
                        Dim Hsp As String = ""

                        Dim MarkLinie As Double
                        Dim MarkSeitlich As Double

                        ' A station step gives a record with point code 10, the instrument height
                        ' in the height field, and zero distance, direction and zenith.
                        If PR_Symbole_Abfrage(iZiel).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte Then


                            Code = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            Code_Index = ""

                            BEM = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)

                            ' LFP takes the reflector height of the first target step anywhere in
                            ' the list, not the one following this station.
                            For i As Integer = 0 To PR_Symbole_Abfrage.Count - 1
                                If PR_Symbole_Abfrage(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen Then
                                    LFP = PR_Symbole_Abfrage(i).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Reflektorhöhe)
                                    Exit For
                                End If
                            Next i

                            ' A remark containing "-I=" triggers a 107-character header line. It
                            ' is sent straight to the port rather than through the buffer, so it
                            ' appears neither in the count line nor in the debug file, and it goes
                            ' out during the build loop ahead of the count line.
                            Dim Pos As Integer = InStr(BEM, "-I=")
                            If Pos > 0 Then

                                Dim Kopfzeile As String = Space(107)

                                ' Header layout: "01" at column 1, the first seven characters of
                                ' the project name at column 4, the calculation date as ddMMyy at
                                ' column 12, and up to 15 characters of observer at column 93.
                                Mid(Kopfzeile, 1, 2) = "01"
                                Mid(Kopfzeile, 4, 7) = Left(Globale_Objekte.Projektname, 7)

                                Dim B As Berechnung = Globale_Objekte.SQL_Datenbankzugriff.getBerechnung(PR_Symbole_Abfrage(iZiel).gehört_zu_Berechnung_ID)

                                Mid(Kopfzeile, 12, 6) = B.Datum.ToString("ddMMyy")
                                Mid(Kopfzeile, 93, 15) = Left(PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Beobachter), 15)

                                'Übertragen: 107 Zeichen + CR
                                Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(Kopfzeile & Trennzeichen, 10000)
                            End If

                            ' Code_Index is empty for stations, so the symbol field below becomes
                            ' "   0".
                            PT = "10"
                            Hsp = Format_MINKA(PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Instrumentenhöhe), "#0.000", 6)
                            StREI = 0
                            RI = 0
                            ZI = 0

                        Else

                            Code = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            StREI = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Strecke)
                            RI = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Richtung)
                            ZI = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Zenit)

                            ' Abfrage Codes/Symbole
                            Code_Index = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                            BEM = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)

                            ' A leading NUL character in the symbol code counts as no code; four
                            ' blanks make the symbol field "   0" below.
                            If Code_Index.Length > 0 AndAlso Asc(Code_Index) = 0 Then Code_Index = Space(4)

                            Dim Punktcode_Index As String = PR_Symbole_Abfrage(iZiel).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)

                            ' Index 3, 4 or 5 gives point code 13 and any other number gives 20.
                            ' An empty or non-numeric value makes Convert.ToInt32 throw, ending
                            ' the export in the error dialog.
                            Select Case Convert.ToInt32(Punktcode_Index)
                                Case 3, 4, 5
                                    PT = "13"
                                Case Else '0,1,2
                                    PT = "20"
                            End Select

                            MarkLinie = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Linie)
                            MarkSeitlich = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)
                            Dim aktReflektorhöhe As Double = PR_Symbole_Abfrage(iZiel).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Reflektorhöhe)

                            ' A zero offset leaves the 7-character field blank; otherwise three
                            ' decimals are written, so 0.25 gives "  0.250".
                            If MarkLinie <> 0 Then
                                PNR = Format_MINKA(MarkLinie, "##0.000", 7)
                            Else
                                PNR = "       "
                            End If

                            If MarkSeitlich <> 0 Then
                                PNRa = Format_MINKA(MarkSeitlich, "##0.000", 7)
                            Else
                                PNRa = "       "
                            End If

                            ' For targets the height field carries the reflector height, not the
                            ' instrument height.
                            Hsp = Format_MINKA(aktReflektorhöhe, "#0.000", 6)

                        End If

                        Dim Datensatzzeile As String = Space(90)

                        ' A symbol code of the form prefix-code overrides the point code: "7-1234"
                        ' gives PT " 7" and code "1234", and "123-45" gives PT "12" and "45". A
                        ' dash in first position, or no dash, leaves both unchanged.
                        Dim TrPos As Integer = InStr(Code_Index, "-")

                        If TrPos > 1 Then
                            PT = Left(Code_Index, TrPos - 1)
                            Dim lPT As Integer = PT.Length
                            If lPT < 2 Then
                                PT = Space(2 - lPT) & PT
                            ElseIf lPT > 2 Then
                                PT = Left(PT, 2)
                            End If
                            Code_Index = Right(Code_Index, Code_Index.Length - TrPos)
                        End If

                        'PT, PNR...'
                        Mid(Datensatzzeile, 1, 2) = PT.PadLeft(2, " ")          'Punktcode

                        ' The point number is right-aligned in 14 characters starting at column 4.
                        Mid(Datensatzzeile, 4, 14) = Code.Trim.PadLeft(14, " ") 'Punktnummer

                        Mid(Datensatzzeile, 23, 6) = Hsp.PadLeft(6, " ") 'Lattenhöhe
                        Mid(Datensatzzeile, 30, 7) = PNR.PadLeft(7, " ") 'Prismaversatz
                        Mid(Datensatzzeile, 38, 7) = PNRa.PadLeft(7, " ") 'Prismaversatz
                        ' Distance is 9 wide with three decimals; direction and zenith are 8 wide
                        ' with four decimals, all with a dot.
                        Mid(Datensatzzeile, 46, 9) = Format_MINKA(StREI, "####0.000", 9) 'Distanz
                        Mid(Datensatzzeile, 56, 8) = Format_MINKA(RI, "##0.0000", 8) 'Richtung
                        Mid(Datensatzzeile, 65, 8) = Format_MINKA(ZI, "##0.0000", 8) 'Zenit

                        ' A blank code writes "   0". Otherwise a blank is prefixed and Mid keeps
                        ' four characters, so "12" becomes "  12" while "1234" yields " 123".
                        If Code_Index.Trim = "" Then
                            Mid(Datensatzzeile, 74, 4) = "   0"
                        Else
                            Mid(Datensatzzeile, 74, 4) = (" " & Right(Code_Index, 4)).PadLeft(4, " ") 'Symbolcode
                        End If


                        ' The remark is cut to six characters and right-aligned.
                        Mid(Datensatzzeile, 79, 6) = Left(BEM, 6).PadLeft(6, " ") 'Bemerkung

                        '-> laufende Nummer des Satzes in Meßstapel
                        mlNR += 1
                        ' Running number 1, 2, … in four characters at column 85, counted over all
                        ' records of this export, stations included.
                        Mid(Datensatzzeile, 85, 4) = mlNR.ToString("####").PadLeft(4, " ")

                        Speicherpuffer.Add(Datensatzzeile & Trennzeichen)

                        If Not ctrlProgress Is Nothing Then
                            ProgressCounter += 1
                            If ProgressCounter >= Schrittweite Then
                                ctrlProgress.PerformStep(ProgressCounter)
                                ProgressCounter = 0
                            End If
                        End If

                    Next iZiel
                End If


                Call Temp_Ausgabedatei(Speicherpuffer, "MINKA.MES")

                If Not ctrlProgress Is Nothing Then ctrlProgress.PerformStep(0)

                '-> Senden der Daten über die Schnittstelle
                If Speicherpuffer.Count > 0 Then

                    If Not ctrlProgress Is Nothing Then
                        ctrlProgress.itmInfotext.Label = "sende " & Speicherpuffer.Count & " Meßdaten"
                        ctrlProgress.Refresh()
                    End If

                    ' The count excludes itself and any header lines already sent.
                    Speicherpuffer.Insert(0, Speicherpuffer.Count & Trennzeichen)

                    Dim erfolgreich As Boolean = True

                    Dim Com As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Port", "COM1")
                    Dim Baud As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("Datenaustausch_COM_Baud", "9600")
                    ' Same port settings as the point exchange.
                    Globale_Objekte.Schnittstelle_Seriell.Öffnen(Com, CInt(Baud), Parity.None, 8, StopBits.One, Handshake.RequestToSend, True)

                    For i As Integer = 0 To Speicherpuffer.Count - 1
                        Globale_Objekte.Schnittstelle_Seriell.Sende_Daten(Speicherpuffer.Item(i), 10000)

                        If Globale_Objekte.Schnittstelle_Seriell.Timeout_aufgetreten Then
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Fehler bei der Übermittlung:" & Environment.NewLine & Environment.NewLine & "Timeout aufgetreten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
                            erfolgreich = False
                            Exit For
                        End If

                        If Not ctrlProgress Is Nothing Then
                            ProgressCounter += 1
                            If ProgressCounter >= Schrittweite Then
                                ctrlProgress.PerformStep(ProgressCounter)
                                ProgressCounter = 0
                            End If
                        End If
                    Next
                    ' Closed after the loop whether or not a timeout occurred.
                    Call Globale_Objekte.Schnittstelle_Seriell.Schließen()

                    Return erfolgreich
                Else
                    ' Reached when the Meßstapel has no station or target steps.
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Meßwerte für den Export vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    Return False
                End If
            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Datenaustausch (MINKA seriell EX / PM)")
            End Try
            Return False

        End Function

        ''' <summary>
        ''' Formats in the current culture, then turns commas into dots; the format strings have no
        ''' grouping, so the only comma is a decimal separator. Under a comma culture 3.5 with
        ''' "#0.000" and width 6 gives " 3.500". PadLeft only widens, so a longer result is cut by
        ''' the Mid assignment that writes it.
        ''' </summary>
        Private Shared Function Format_MINKA(ByVal Wert As Double, ByVal Formatierung As String, ByVal Feldlänge As Integer) As String
            Return Wert.ToString(Formatierung).PadLeft(Feldlänge, " ").Replace(",", ".")
        End Function

    End Class

    Partial Public Class ALRINOR_DBX
    End Class

End Class
