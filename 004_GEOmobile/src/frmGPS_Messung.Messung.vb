Imports NorbeTia.GPS

''' <summary>
''' Beschreibung:    dient zur Anzeige der aktuellen GPS-Position, zum Messen von Punkten, zur Absteckung, Journale, Prüfungen
''' </summary>
Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "LOKALE Variablen"

    'True: von allen Daten genau in eine Datei ein-loggen; wird hingegen in _Daten_aus_Datei_Testmodus

    'KQ und DOP beim Messen prüfen

    'wenn Messdaten mit "Laser -> Schräg" hinzugefügt wurden -> Variable auf True setzen

    'über diese Variablen wird der letzte aktuelle Messwert abgerufen

    'dient zur Ermittlung der aktuell sichtbaren Satelliten

    'aktueller VRS, welcher von der Altus-Antenne verwendet wird -> da häufig Probleme bei der Übertragung der Daten auftreten, wird hier vom OnBoard-VRS eingestellt

    'dient zur Info, ob aktuell Datensätze vom GPS kommen, oder dieser erst gestartet werden muss

    'enthält z.B. die zuletzt gemessene Punktennummer, um einen aktuellen Wert als "Originalmessung" oder "Nachmessung" aufzuzeichnen

    'wird von der Nachmessung geprüft, damit nicht beim Nachmessen gleich wieder eine Nachmessung ausgelöst wird...

#End Region

#Region "Lokale Steuerelemente im Formular"
#End Region

#Region "GPS-Daten holen"
    'Name:          VRS_prüfen
    'Beschreibung:  falls bei Altus oder Eigenante VRS angegeben ist, wird geprüft, welcher VRS aktuell verwendet wird
    '                -> da es häufig zu Problemen bei GST kommt --> GPS-Daten kommen zwar, aber Ned-Zeit wird falsch übertragen
    Private Sub VRS_prüfen(ByRef DS As GPS_Datensatz)
        Try
            ' Without a live correction link, the record stays untouched.
            If Globale_Objekte.GPS_Antenne Is Nothing OrElse
                Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_verbunden = False Then
                Exit Sub
            End If

            ' The number is drawn once and then kept, so every epoch carries the same station id.
            ' Random.Next excludes the upper bound, giving 1 to 4094.
            If _VRS_für_Prüfung <= 0 Then
                Dim rn As New Random(Now.Millisecond)
                _VRS_für_Prüfung = rn.Next(1, 4095)
            End If

            If Not DS Is Nothing AndAlso
               DS.Art = GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten AndAlso
               DS.Daten_GGA.Differentielle_Basisstation = String.Empty AndAlso
               Not Globale_Objekte.GPS_Antenne Is Nothing Then

                If TypeOf (Globale_Objekte.GPS_Antenne) Is GPS_Altus_APS3_V2 OrElse
                   TypeOf (Globale_Objekte.GPS_Antenne) Is GPS_Altus_APS_NR2 Then
                    ' Only GGA records with an empty base station from these two antenna types get
                    ' the id, e.g. 42 becomes "0042". The record is changed in place.
                    DS.Daten_GGA.Differentielle_Basisstation = _VRS_für_Prüfung.ToString.PadLeft(4, "0"c)
                End If
            End If

        Catch ex As Exception
            ' Errors only break into an attached debugger. Otherwise the record stays as it was.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

    'Name:          GPS_NMEA_Daten_holen
    'Beschreibung:  Überträgt die auf der GPS-Schnittstelle eingelangten NMEA-Daten in euere Globale Variable, 
    '                allenfalls wird abhängig vom Messverhalten der gewählten Antenne anschließend die Daten ausgewertet
    Private Sub GPS_NMEA_Daten_holen()
        Try
            If GPS_Dummymodus() = True Then Exit Sub

            'Test-Daten aus Datei holen
            If _Daten_aus_Datei_Testmodus = True Then
                If _Daten_aus_Datei_StreamReader Is Nothing = False Then
                    If _Daten_aus_Datei_StreamReader.EndOfStream = True Then
                        ' At the end of the test file, reading starts again from the beginning, so
                        ' the test data repeats endlessly.
                        _Daten_aus_Datei_StreamReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                    End If

                    'es sind normalerweise für jeden Punkt 8 Zeilen im TestFile vorgesehen
                    Dim Datensätze As New List(Of String)
                    ' Up to 8 lines per call, fewer near the end of the file. The next call then
                    ' rewinds.
                    For i = 1 To 8
                        If _Daten_aus_Datei_StreamReader.EndOfStream = False Then
                            Datensätze.Add(_Daten_aus_Datei_StreamReader.ReadLine)
                        End If
                    Next

                    'falsche Zeichen im File -> alles bis zum $ ignorieren
                    For i = 0 To Datensätze.Count - 1
                        ' Only strips when $ is not the first character. Lines starting with $ or
                        ' without any $ stay unchanged, e.g. "xx$GPGGA,..." becomes "$GPGGA,...".
                        If Datensätze(i).IndexOf("$") >= 1 Then
                            Datensätze(i) = Datensätze(i).Substring(Datensätze(i).IndexOf("$")).Trim
                        End If
                    Next

                    Me.Daten_auswerten(Datensätze)
                End If

                Me.GPS_Status_anzeigen()

                ' In test mode the antenna is never read.
                Exit Sub
            End If

            'Daten von der Antenne holen
            If Globale_Objekte.GPS_Antenne Is Nothing = False Then
                ' Daten_auswerten empties this list after processing.
                Me.Daten_auswerten(Globale_Objekte.GPS_Antenne.Hole_NMEA_Daten)
            End If

            Me.GPS_Status_anzeigen()

        Catch ex As Exception
            'fehler bei der GPS-Abfrage -> kann nur beim ersten Start oder nach Activate passieren
        End Try
    End Sub

#Region "Richtungsanzeige"
    'Name:          Kompass_aktualisieren
    'Beschreibung:  dreht eine Kreisgrafik in irgendeine der 24 Richtungen
    Private Sub Kompass_aktualisieren(ByVal Richtung As Integer)
        ' The arrow button uses 32 pixels scaled by the screen factors.
        cmdAbsteckmodus.MaxStretchImageSize = New Size(CInt((32.0 * Globale_Objekte.Skalierungsfaktor_X)), CInt((32.0 * Globale_Objekte.Skalierungsfaktor_Y)))

        Dim Bild As Image = Kompass_Image_zu_Richtung(Richtung)
        ' Index 24 is the image for no direction, so the image list must hold at least 25 images.
        If Bild Is Nothing Then Bild = ImageList_Pfeil_Nord.Images(24)

        cmdAbsteckmodus.ImageDefault = Bild
        cmdAbsteckmodus.ImageVgaDefault = Bild
    End Sub

    'Name:      Kompass_Image_zu_Richtung
    'Beschreibung:   Je nach übergebener Richtung wird das entsprechende Image des Kompass zurückgegeben, die Kreisgrafik ist in 24 Segmente unterteilt
    Public Function Kompass_Image_zu_Richtung(ByVal Richtung As Integer) As Image
        ' Only -1 means no direction. Values 0 to 360 are mirrored to 360 to 0 below. Each image
        ' covers 15 degrees (24 segments) centred on a multiple of 15, so 30 becomes 330 and gives
        ' index 22. A value that matches no Case keeps index 0.
        If Richtung = -1 OrElse Richtung > 360 Then Return Nothing

        'in der Grafik liegt Nord oben, während bei den Punkten Richtung#0 im Osten dargestellt wird => daher umrechnen
        Richtung = 360 - Richtung

        Dim IndexZahl As Integer
        Select Case Richtung
            Case 353 To 360, 0 To 7
                IndexZahl = 0
            Case 8 To 22
                IndexZahl = 1
            Case 23 To 37
                IndexZahl = 2
            Case 38 To 52
                IndexZahl = 3
            Case 53 To 67
                IndexZahl = 4
            Case 68 To 82
                IndexZahl = 5
            Case 83 To 97
                IndexZahl = 6
            Case 98 To 112
                IndexZahl = 7
            Case 113 To 127
                IndexZahl = 8
            Case 128 To 142
                IndexZahl = 9
            Case 143 To 157
                IndexZahl = 10
            Case 158 To 172
                IndexZahl = 11
            Case 173 To 187
                IndexZahl = 12
            Case 188 To 202
                IndexZahl = 13
            Case 203 To 217
                IndexZahl = 14
            Case 218 To 232
                IndexZahl = 15
            Case 233 To 247
                IndexZahl = 16
            Case 248 To 262
                IndexZahl = 17
            Case 263 To 277
                IndexZahl = 18
            Case 278 To 292
                IndexZahl = 19
            Case 293 To 307
                IndexZahl = 20
            Case 308 To 322
                IndexZahl = 21
            Case 323 To 337
                IndexZahl = 22
            Case 338 To 352
                IndexZahl = 23
        End Select

        Return ImageList_Pfeil_Nord.Images(IndexZahl)
    End Function
#End Region

#End Region

#Region "Ablauf der Funktion"
    'Name:          Log_einschalten
    'Beschreibung:  öffnet eine Datei zum Speichern der empfangenen Datensätze, sofern dies nicht bereits erfolgt ist
    Public Sub Log_einschalten()
        'einige Prüfungen
        If _Bearbeiten_Modus = True OrElse
           _Daten_aus_Datei_Testmodus = True OrElse
           _Daten_Log_Modus = True Then Exit Sub

        ' Only in live mode and only once per form. FileMode.Create truncates an earlier log, and
        ' FileShare.ReadWrite lets the file be read while logging.
        _Daten_Log_Modus = True
        Dim DateiName As String = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "gps_log.txt")
        _Daten_Log_Modus_FileStream = New IO.FileStream(DateiName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        _Daten_Log_Modus_StreamWriter = New IO.StreamWriter(_Daten_Log_Modus_FileStream, System.Text.Encoding.Default)
    End Sub
#End Region

#Region " LOKALE FUNKTIONEN"
    'Name:          Daten_auswerten
    'Beschreibung:  hier werden die GPS-Datensätze übernommen und in ein GPS_eigene Objekt umgewandelt
    Private Sub Daten_auswerten(ByVal Datensätze As List(Of String))
        Dim neue_Daten_übernommen As Boolean

        For i = 0 To Datensätze.Count - 1
            If Datensätze(i).Trim <> "" Then


                'wenn aktiv, Empfang in Datei loggen
                Try
                    If _Daten_Log_Modus = True Then
                        ' Every non-blank line is logged raw before parsing, including lines that
                        ' are later rejected. Write errors are ignored so logging never stops
                        ' processing.
                        _Daten_Log_Modus_StreamWriter.WriteLine(Now.ToString("dd.MM.yy HH:mm:ss") & ": " & Datensätze(i).Trim)
                    End If

                Catch ex As Exception
                End Try


                'von NMEA3 in GPS_Daten konvertiern
                Dim DS As New GPS_Datensatz(Datensätze(i), True)
                ' Only records that parse and have a known type are queued and count as new data
                ' for the six-second rule.
                If DS.Datensatz_ok = True Then
                    If DS.Art <> GPS_Datensatz.mögliche_Arten.nicht_definiert Then
                        neue_Daten_übernommen = True
                        Me._GPS_Daten.Add(DS)

                        'bei NTRIP muss die aktuellste GGA-Zeile gespeichert werden
                        If Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso
                           Globale_Objekte.GPS_Antenne.ControllerNTRIPVerwenden = True AndAlso
                           DS.Art = GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten Then
                            ' The raw sentence of the newest GGA is handed over for NTRIP.
                            Globale_Objekte.GPS_Antenne.MostRecentGGA = DS.Datensatz
                        End If
                    End If
                End If
            End If
        Next i
        ' The passed list is emptied, so callers must not rely on its contents after this call.
        Datensätze.Clear()
        Datensätze.TrimExcess()

        'dient zur Info, ob aktuell Datensätze vom GPS kommen, oder dieser erst gestartet werden muss
        If neue_Daten_übernommen = True Then
            _GPS_Daten_Übertragung_zuletzt = Now
            _GPS_Daten_Übertragung_aktiv = True
        ElseIf DateDiff(DateInterval.Second, _GPS_Daten_Übertragung_zuletzt.AddSeconds(6), Now) >= 0 Then
            _GPS_Daten_Übertragung_aktiv = False
        End If

        'falls Daten vorhanden sind und wir eine Messung laufen haben
        If _Nachmessung_läuft = False AndAlso Me.Messung_läuft = True Then
            If neue_Daten_übernommen = True Then
                Dim wasOk As Boolean = Funktionen.GPS.Vermerke_Messdaten(Me._GPS_Daten, Me._Messung_GGQ, Me._Messung_LLQ, Me._Messung_GGA, Me._Messung_GSA, Me._Messung_GST,
                                                              Me._Messung_letzter_GGQ_Satz, Me._Messung_letzter_LLQ_Satz, Me._Messung_letzter_GGA_Satz, Me._Messung_letzter_GSA_Satz, Me._Messung_letzter_GST_Satz,
                                                              Me._Messung_letzte_BasisStation, Me._Messung_SV, Me._GPS_KQ_prüfen_DB, Me._GPS_DOP_prüfen_DB, Me._Messung_max_KQ, Me._Messung_max_DOP, Not Me._Daten_aus_Datei_Testmodus,
                                                              Me._Messung_max_Abweichung_Epochen, Me._Messung_max_Abweichung_Mittel, Antennenhöhe_für_Koordinatenkorrektur())

                If wasOk = False Then
                    'zu viel Abweichung zwischen den Epochen -> alle verworfen, Messung daher gleich beendet
                    Me.Messung_Verwerfen(False)
                Else
                    ' The epoch count is the number of collected GGA records.
                    Dim MesswerteAnzahl As Integer = Me._Messung_GGA.Count
                    ' The three modes each have their own start/stop button and counter. The last
                    ' branch is axis stake-out and uses the SG controls.
                    If Me._Messung_im_Absteckungmodus = False AndAlso Me._Messung_im_Achsabsteckungmodus = False Then
                        Me.cmdMessung_StartStop.Text = "Stop (" & MesswerteAnzahl & ")"

                        'Messung automatisch beenden
                        If Globale_Objekte.Parameter.GPS_Messung_beenden = True Then
                            ' Auto-stop happens when the count reaches the configured epochs, e.g.
                            ' 5 stops on the fifth GGA. The click handler is called with
                            ' Messung_läuft still True, so it acts as stop.
                            If MesswerteAnzahl >= CDbl(Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen) Then
                                cmdMessung_StartStop_Click(Nothing, New EventArgs)
                                ' Focus moves to adding the point only if the stop left focus on
                                ' the button and readings exist.
                                If Me.cmdMessung_StartStop.Focused = True AndAlso Me._Messung_GGA.Count > 0 Then Me.cmdHinzu.Focus()
                            End If
                        End If
                    ElseIf Me._Messung_im_Absteckungmodus = True Then
                        Me.cmdMessung_StartStop_Absteckung.Text = "Stop (" & MesswerteAnzahl & ")"

                        'Messung automatisch beenden
                        If Globale_Objekte.Parameter.GPS_Messung_beenden = True Then
                            If MesswerteAnzahl >= CDbl(Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen) Then
                                cmdMessung_StartStop_Absteckung_Click(Nothing, New EventArgs)
                                If Me._Messung_GGA.Count > 0 Then Me.cmdAbsteckung_Übernehmen.Focus()
                            End If
                        End If
                    Else
                        Me.cmdMessung_StartStop_SG.Text = "Stop (" & MesswerteAnzahl & ")"

                        'Messung automatisch beenden
                        If Globale_Objekte.Parameter.GPS_Messung_beenden = True AndAlso
                           MesswerteAnzahl >= CDbl(Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen) Then
                            cmdMessung_StartStop_SG_Click(Nothing, New EventArgs)

                            If Me._Messung_GGA.Count > 0 Then
                                ' An empty or "0" point number gets focus first so it is entered
                                ' before taking over.
                                If Me.txtSG_Punkt_N.Value Is Nothing OrElse
                                   Me.txtSG_Punkt_N.Value.ToString.Trim = "" OrElse
                                   Me.txtSG_Punkt_N.Value.ToString.Trim = "0" Then
                                    Me.DetailView1.SelectedItem = Me.txtSG_Punkt_N
                                    Me.DetailView1.Focus()
                                    Me.txtSG_Punkt_N.SetFocus()
                                Else
                                    Me.cmdSG_Übernehmen.Focus()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The stake-out values are recalculated on every call, whether or not a measurement runs.
        If Me.DetailView1.CurrentPageIndex = 2 Then
            Me.Absteckwerte_aktualisieren()
        ElseIf Me.DetailView1.CurrentPageIndex = 3 Then
            Me.Berechne_Achsabsteckung_Reiter()
        End If
    End Sub

    'Name:          cmdMessung_StartStop_Click
    'Beschreibung:  stoppt eine laufende Messung, oder setzt den internen Counter für die Messdaten zurück auf 0, damit eine neue Punktbestimmung den bisherigen Datenbestand ersetzt
    Private Sub cmdMessung_StartStop_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' During a re-measurement the button only stops. Nothing is reset or evaluated.
        If Me._Nachmessung_läuft = True Then
            Me.Messung_läuft = False
            Exit Sub
        End If

        'ergibt true, wenn die Messung gestartet wird, false bei Beenden
        Dim M_starten As Boolean = Not Me.Messung_läuft

        'wenn zum aktuellen Punkt bereits Messwerte vorhanden sind --> nachfragen, ob man überschreiben möchte
        If M_starten = True Then
            ' Entries before the last list entry only ask about overwriting. The last entry also
            ' checks for readings of a different, earlier point number.
            If Me.Position_aktuell < Me._GPS_Punkte.Count - 1 Then
                If Me._GPS_Punkte(Me.Position_aktuell).GPS_Koordinaten_vorhanden = True Then
                    Dim antw As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Es sind bereits Messwerte zum aktuellen Punkt vorhanden." _
                                                                                       & Environment.NewLine & Environment.NewLine _
                                                                                       & "Messung trotzdem auslösen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                    If antw <> MsgBoxResult.Yes Then
                        Me.cmdMessung_StartStop.Focus()
                        Exit Sub
                    End If
                End If
            Else
                If Me._zuletzt_gemessene_PNR <> "" Then
                    If Me._zuletzt_gemessene_PNR.Trim <> Me.txtPNR_N.Text.Trim Then
                        Dim antw As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Meßwerte zu PNR " & Me._zuletzt_gemessene_PNR & " vorhanden!",
                                                                                               2, New String() {"Meßwerte speichern", "Meßwerte verwerfen", "Abbrechen"}, -1)
                        ' The readings are saved under the earlier number, then the typed number
                        ' is restored so the new measurement uses it.
                        If antw = 0 Then
                            'soll die aktuell angezeigte PNR geändert werden, muss dies zwischengespeichert und wieder in die TextBox geschrieben werden
                            Dim zw As String = Me.txtPNR_N.Text.Trim

                            'auf die zuletzt gemessene PNR umschalten und den Punkt dort hinzufügen
                            Me.txtPNR_N.Value = Me._zuletzt_gemessene_PNR
                            Me.Angezeigten_GPS_Punkt_in_Liste_aktualisieren(True, True, False, True)
                            Me.Neupunkt_hinzu(-1, False, False, False)

                            'alte PNR wieder anzeigen
                            Me.txtPNR_N.Value = zw
                        ElseIf antw = 1 Then
                            'Messung verwerfen
                        ElseIf antw = 2 Then
                            ' Cancel shows the earlier number again and starts nothing.
                            Me.txtPNR_N.Value = Me._zuletzt_gemessene_PNR
                            Me.txtPNR_N.SetFocus()
                            Exit Sub
                        End If
                    End If
                ElseIf Me._GPS_Punkte(Me.Position_aktuell).GPS_Koordinaten_vorhanden = True Then
                    Dim antw As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Es sind bereits Messwerte zum aktuellen Punkt vorhanden." _
                                                                              & Environment.NewLine & Environment.NewLine _
                                                                              & "Messung trotzdem auslösen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                    If antw <> MsgBoxResult.Yes Then
                        Me.cmdMessung_StartStop.Focus()
                        Exit Sub
                    End If
                End If
            End If
        End If

        'wird die Messung gestartet, wird der temp. Messdaten-Pool geleert
        '       Wird die Messung allerdings beendet, werden diese Daten im GPS_Punkt-Objekt gegeben
        If M_starten = True Then
            ' Starting clears all collected records, maxima and the point's stored coordinates, so
            ' the new determination replaces the old data instead of adding to it.
            Me._Messung_letzter_GGA_Satz = Nothing
            Me._Messung_GGA.Clear()
            Me._Messung_LLQ.Clear()
            Me._Messung_GGQ.Clear()
            Me._Messung_GSA.Clear()
            Me._Messung_GST.Clear()
            Me._Messung_SV = 0

            Me._GPS_Punkte(Me.Position_aktuell).Messdaten.Clear()
            Me._GPS_Punkte(Me.Position_aktuell).Messdaten.TrimExcess()
            Me._GPS_Punkte(Me.Position_aktuell).X_Koordinate_GPS = 0
            Me._GPS_Punkte(Me.Position_aktuell).Y_Koordinate_GPS = 0
            Me._GPS_Punkte(Me.Position_aktuell).Z_Koordinate_GPS = 0
            Me._GPS_Punkte(Me.Position_aktuell).Geoidundulation = 0
            Me._GPS_Punkte(Me.Position_aktuell).Bemerkung_intern = String.Empty

            Me._Messung_max_KQ = 0
            Me._Messung_max_DOP = 0
            Me._Messung_max_Abweichung_Epochen = 0
            Me._Messung_max_Abweichung_Mittel = 0
            Me._Messung_letzte_BasisStation = ""

            ' Remembered so a later start on another number asks to save these readings.
            Me._zuletzt_gemessene_PNR = Me.txtPNR_N.Text.Trim
            Me._Schrägmessung_durchgeführt = False
        Else
            Me.Messung_läuft = False
        End If

        Me.XYZ_Koordinatenbutton_aktualisieren()

        ' A start is refused without a licence, and Messung_läuft is reset.
        If M_starten = True AndAlso Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Nicht_Lizenziert Then
            Me.Messung_läuft = False
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Für das Modul 'GPS-Erfassung' liegt keine Lizenz vor!" + Environment.NewLine + Environment.NewLine +
                                                    "Bitte wenden Sie sich an IXRITRA, um eine (Demo-) Lizenz zu erhalten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        ' A start is refused when no record was accepted for about six seconds.
        If M_starten = True AndAlso _GPS_Daten_Übertragung_aktiv = False Then
            Me.Messung_läuft = False
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine aktuellen GPS-Daten vorhanden!" + Environment.NewLine + Environment.NewLine +
                                                    "Bitte prüfen Sie, ob eine Verbindung zum Empfänger besteht.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        'sollen die letzten empfangenen Daten gleich das erste Element bei der Messung sein
        '-> es werden die letzten Werte aus der Liste geholt
        '   geprüft, ob die GST-Werte auch noch ok sind um keine altenWerte hinzuzufügen
        Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(Me._GPS_Daten, 3, True)

        If M_starten = True Then
            'Verzögerung
            Funktionen.GPS.Messungsverzögerung(Me.cmdMessung_StartStop)

            'Sound abspielen
            Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_läuft)

            'sicherstellen, dass nicht sofort eine Messung ausgelöst wird
            Me.cmdMessung_StartStop.Text = "Stop (0)"
            Me.cmdMessung_StartStop.Focus()

            'sichtbare und verwendete Satelliten werden später zugewiesen (direkt nach Erkennung eines neuen Satzes)
        Else
            'Prüfen, ob Altus-Antenne verwendet wird und nachgemssen werden sollen und nachgemessen werden muss
            Me.Nachmessung_prüfen()

            'Sound abspielen
            Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_beendet)

            'falls alles automatisch gespeichert --> wieder auf "Messung starten" schalten
            '-> bei Speichern manuell geschieht dies nach vollständigem Speichers
            Me.cmdMessung_StartStop.Text = "Messung starten"

            'Ergebnis berechnen
            Me.GPS_Messdaten_auswerten(Me._Messung_GGQ, Me._Messung_GGA, Me._Messung_GSA, Me._Messung_LLQ, Me._Messung_GST, False, Double.MinValue)
        End If
        Me.cmdMessung_StartStop.Update()
        Me.cmdMessung_StartStop.Refresh()
        Me.cmdMessung_StartStop.Invalidate()
        ' Forces the new label to paint now. Messung_läuft is only set afterwards, so any handler
        ' run inside DoEvents still sees the previous state.
        Application.DoEvents()

        Me.Messung_läuft = M_starten
    End Sub

    'Name:          Nachmessung_prüfen
    'Beschreibung:  wird eine Nachmessung erforderlich, wird diese bei den entsprechenden Antennentypen übernommen,
    '               werden alle Daten aus der Nachmessung gelöscht und die verworfenen Daten wieder dazugereiht
    Private Sub Nachmessung_prüfen()
        Try
            ' Without epochs there is nothing to compare.
            If _Messung_GGA.Count = 0 Then Exit Sub

            Dim muss_Nachmessung_gestartet_werden As Boolean = False

            'Korrekturen werden bei der Antenne einzeln geprüft
            If Not Globale_Objekte.GPS_Antenne Is Nothing AndAlso Globale_Objekte.GPS_Antenne.Unterstützt_StatischenModus = True Then
                Exit Sub
            End If

            ' Read from the INI on every check. Zero or less turns re-measurement off, and a
            ' non-numeric value ends up in the catch and is logged.
            _Nachmessung_max_Anzahl_Durchläufe = CInt(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Nachmessen_max_Durchläufe))
            If _Nachmessung_max_Anzahl_Durchläufe <= 0 Then Exit Sub


            ' Half the allowed epoch deviation, e.g. 0.04 gives 0.02.
            Dim Offset_max_zulässig As Double = CDbl(Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max) / 2

            'zur Auswertung verwende ich nicht den Mindest-KQ u.ä., da hier die Epochen auswerten
            '--> immer max. verfügbaren Punkt verwenden, nicht den halben;
            '--> daher auch nicht _Messung_max_Abweichung_Mittel verwenden
            Me._Messung_max_Abweichung_Mittel = Double.MinValue
            Dim X_Mitte As Double
            Dim Y_Mitte As Double
            Dim Z_Mitte As Double
            Funktionen.GPS.Koordinaten_aus_Messdaten(Me._Messung_GGA, X_Mitte, Y_Mitte, Z_Mitte, 0, False, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, 0, False, Double.MinValue, Me._Messung_max_Abweichung_Mittel, Antennenhöhe_für_Koordinatenkorrektur())

            ' Newest to oldest, each single epoch is compared with the mean of all epochs. The
            ' first one over the limit starts one re-measurement, and the rest are not checked.
            For i = Me._Messung_GGA.Count - 1 To 0 Step -1
                Dim Messungen As New List(Of GPS_Datensatz)
                Messungen.Add(Me._Messung_GGA(i))

                Dim A As Double
                Dim X_akt As Double
                Dim Y_akt As Double
                Dim Z_akt As Double
                Funktionen.GPS.Koordinaten_aus_Messdaten(Messungen, X_akt, Y_akt, Z_akt, 0, False, False, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, 0, False, Double.MinValue, Double.MinValue, Antennenhöhe_für_Koordinatenkorrektur())
                Funktionen.Richtungswinkel(A, 0, X_Mitte, Y_Mitte, X_akt, Y_akt, True, 1)

                If A > Offset_max_zulässig Then
                    'ich müsste nach meinem theoretischen Wissen jene nachmessen, welche Offset haben
                    'in der Praxis wird leider meist jener nachgemessen, welcher nicht zur allgemeinen Mitte passt
                    muss_Nachmessung_gestartet_werden = True
                    Exit For
                End If
            Next i

            If muss_Nachmessung_gestartet_werden = True Then
                Nachmessung_durchführen()
            End If

        Catch ex As Exception
            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Überprüfung, ob eine Nachmessung durchgeführt werden muss.", False)
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

#End Region

End Class
