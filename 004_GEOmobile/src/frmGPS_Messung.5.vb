' Handles key presses on the GPS measurement form and turns the device's function, arrow and Tab
' keys into actions. F2 and F3 switch two test modes: replaying recorded NMEA data from gps.txt in
' place of the live antenna, and writing a log to gps_log.txt. Other function keys open the menu,
' switch pages, press a page's main button, search for points or show help. Arrow and Tab keys
' move focus along fixed paths through the buttons and fields, page by page. A first If/ElseIf
' chain handles the remapped Tab, Home/End on page 1 and F12. A second chain then handles
' everything else, unless an earlier branch has already left the method.
Imports System.IO

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Most key codes are compared only after Tastaturbelegung.Bereinige_Keycode has normalised
    ''' them, so a function key means whatever the configured mapping says. The raw Keys values are
    ''' used only for arrows, Home, End and the real Tab.
    ''' </summary>
    Private Sub frmGPS_Messung_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' While the selection helper is shown, this handler does nothing. The helper gets every
        ' key unchanged.
        If _Auswahlhilfe_angezeigt Then
            Exit Sub
        End If

        ' Key_handled works as a one-shot flag. When the DetailView has already processed this
        ' key, the flag is cleared so the next key is handled normally again, and this key is
        ' dropped.
        If DetailView1.Key_handled = True Then
            DetailView1.Key_handled = False
            Exit Sub
        End If

        'TAB entspricht dem TAB auf dem E71. Ändert sich das dort, muss das hier noch angepasst werden
        If Not e.KeyCode = &H9 AndAlso Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_TAB Then
            'Damit der DetailView nicht auf die selbsdefinierte Taste TAB reagiert das Ereignis hier als 'Handled' behandeln
            e.Handled = True
            ' The branch fires only for a key that the mapping treats as Tab but whose raw code is
            ' not 9 (Keys.Tab). It is replayed as a real Tab, with a "+" prefix for Shift so that
            ' a Shift+Tab is produced. The replayed key has code 9, so this branch does not catch
            ' it a second time.
            Funktionen.SendKeys(If(e.Shift, "+", "") & "{TAB}") 'Sendet die echte TAB-Taste
            Exit Sub
            'END und POS1 für wechsel auf nächste/vorherige Seite im Detailview
        ElseIf DetailView1.CurrentPageIndex = 1 AndAlso (e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End) Then
            ' On page 1, Home and End act as the left and right buttons only when no input field
            ' is selected. Inside a text field they keep their normal cursor meaning. Either way
            ' the method ends here, so End on page 1 never reaches the End branch further down.
            If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) = False Then
                e.Handled = True
                If e.KeyCode = Keys.Home Then
                    ' The click handlers are called directly with new EventArgs, exactly as a
                    ' button press would call them.
                    cmdLinksNeu_Click(cmdLinksNeu, New EventArgs())
                Else
                    cmdRechtsNeu_Click(cmdRechtsNeu, New EventArgs())
                End If
            End If
            Exit Sub
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F12 Then 'Keyboard auf der PDA-Maske einblenden
            'Neue Eingabemaske anzeigen
            e.Handled = True
            ' The selected item is checked by reference. Only the target-point remark field gets
            ' the on-screen keyboard.
            Dim SelectedItem As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
            If SelectedItem Is txtBemerkungZielpunkt Then
                ' Whatever the keyboard dialog returns replaces the remark text. For any other
                ' selected item, F12 is only marked handled and continues into the second chain.
                txtBemerkungZielpunkt.Text = Funktionen.Bildschirmtastatur_anzeigen(txtBemerkungZielpunkt.Beschreibung_OnScreen_Tastatur, CType(txtBemerkungZielpunkt, Resco.Controls.DetailView.Item).Text,
                                                                                    False, 0, "{0}", False, False, False, False)
                Exit Sub
            End If
        End If

        ' F2 switches replay mode. While it is on, GPS data is read from gps.txt instead of the
        ' antenna, so the reaction to movement can be tested with a recording.
        If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F2 Then
            ' Switching the source while a point is being edited would change the data under the
            ' edit, so the key is ignored in edit mode.
            If _Bearbeiten_Modus = True Then Exit Sub 'Die Funktion kann nicht aufgrurfen werden, wenn ein Punkt bearbeitet wird
            'GPS - Daten aus Datei auswerten
            'Die Daten werden mit Zeitpunkt seit letztem Start, Differenz zuletzt erfasster Koordinaten und neuer Koordinaten,
            'Satellitenanzahl, etc. ausgegeben
            'Damit kann überprüft werden, wie die GPS-Antenne auf Bewegung reagiert
            'Um die Funktion nutzen zu können, muss in der Datei 'gps.txt' im Programmverzeichnis eine Aufzeichnung vorhanden sein.
            Dim vorher As Boolean = _Daten_aus_Datei_Testmodus

            ' The highlighted choice is the opposite of the current state: index 1 "ausschalten"
            ' when active, index 0 "einschalten" when inactive. A single confirm therefore toggles
            ' the mode.
            Dim i_Ueb As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("GPS - Daten aus Datei lesen: " & If(_Daten_aus_Datei_Testmodus, "aktiv", "inaktiv"),
                                                                                   If(_Daten_aus_Datei_Testmodus, 1, 0), New String() {"einschalten", "ausschalten"}, -1)

            ' Only index 0 switches replay on. Any other return value switches it off. The local
            ' and the global flag are always set together.
            If i_Ueb = 0 Then
                _Daten_aus_Datei_Testmodus = True
                Globale_Objekte.GPS_Daten_werden_aus_Datei_eingelesen = True
            Else
                _Daten_aus_Datei_Testmodus = False
                Globale_Objekte.GPS_Daten_werden_aus_Datei_eingelesen = False
            End If

            ' Data sources are swapped only when the state really changed. Confirming the current
            ' state leaves the buffers, streams and antenna untouched.
            If vorher <> _Daten_aus_Datei_Testmodus Then
                'Vorhandene Daten löschen
                _GPS_Daten.Clear()
                ' After Clear, TrimExcess also releases the list's capacity, so an old recording's
                ' buffer does not stay allocated.
                _GPS_Daten.TrimExcess()

                If _Daten_aus_Datei_Testmodus = True Then
                    'Schnittstelle muss null sein, sonst kann die 'gps.txt'-Datei nicht geöffnet werden
                    Dim Dateipfad As String = Path.Combine(Globale_Objekte.ProgrammPfad, "gps.txt")
                    ' If the file is missing, the else branch shows a message, resets both flags
                    ' and reconnects the configured antenna.
                    If File.Exists(Dateipfad) = True Then
                        ' The file is opened with the system default encoding, and a byte order
                        ' mark, if present, overrides it. The reader stays open in the field after
                        ' this handler returns and is closed only when replay is switched off.
                        _Daten_aus_Datei_StreamReader = New StreamReader(Dateipfad, System.Text.Encoding.Default, True)

                        'Antenne ist damit nicht mehr aktiviert.
                        'Dies ist aber zur Dateiauswertung auch nicht notwendig.
                        If Globale_Objekte.GPS_Antenne IsNot Nothing Then If Globale_Objekte.GPS_Antenne.Antenne_verbunden = True Then Globale_Objekte.GPS_Antenne.Antenne_trennen(False)

                        'Alle telegrammarten in der Datei sammeln
                        Dim dateiTelegrammArten As New List(Of String)

                        ' This first pass reads the whole file only to collect the distinct NMEA
                        ' sentence types it contains. The stream is rewound afterwards so replay
                        ' starts from the first line.
                        While _Daten_aus_Datei_StreamReader.EndOfStream = False
                            Dim Ausgabedaten As String = _Daten_aus_Datei_StreamReader.ReadLine()
                            ' A leading prefix before the "$" is removed. Example: "12:00:01
                            ' $GPGGA,..." has "$" at index 9, which becomes "$GPGGA,...". A line
                            ' starting with "$" (index 0) is used as is. A line without "$" (index
                            ' -1) is also kept whole.
                            If Ausgabedaten.IndexOf("$") >= 1 Then Ausgabedaten = Ausgabedaten.Substring(Ausgabedaten.IndexOf("$")).Trim()
                            ' Lines of six characters or fewer are skipped. This guarantees that
                            ' Substring(3, 3) stays inside the string.
                            If Ausgabedaten.Length > 6 Then
                                ' Characters 3 to 5 after the two-letter talker ID give the
                                ' sentence type. Example: "$GPGGA,..." yields "GGA". Lines without
                                ' "$" also contribute three characters here; the later Select Case
                                ' ignores them.
                                Dim Telegrammart As String = Ausgabedaten.Substring(3, 3)
                                ' Each type is added only once, so the support check below runs
                                ' once per type and not once per line.
                                If dateiTelegrammArten.Contains(Telegrammart) = False Then
                                    dateiTelegrammArten.Add(Telegrammart)
                                End If
                            End If
                        End While

                        'Die Datei resetten, sodass sie wieder ab dem Anfang gelesen wird
                        _Daten_aus_Datei_StreamReader.BaseStream.Seek(0, SeekOrigin.Begin)

                        'Sehen welche Antenne alle Telegramme hergeben kann
                        For GPS_Antenne_Typ As Integer = 0 To 5
                            'Aktuell im Programm bekannte Antennen durchprobieren
                            Select Case GPS_Antenne_Typ
                                ' Six antenna classes are tried in this fixed order. Each one is
                                ' assigned straight to the global GPS_Antenne. If none fits, the
                                ' last class tried stays assigned, and this code enables no start
                                ' buttons.
                                Case 0
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_Alrinor_GG02_03
                                Case 1
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_Stonex_S9
                                Case 2
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_Altus_APS3_V2
                                Case 3
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_Stonex_S9_III
                                Case 4
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_GeoMax_Zenith25
                                Case 5
                                    Globale_Objekte.GPS_Antenne = New Global.NorbeTia.GPS.GPS_Alrinor_GS14
                            End Select

                            'Prüfen ob alle Telegrammarten von dieser Antenne unterstützt sind
                            Dim passt As Boolean = True
                            ' passt starts as True. Any collected type the candidate cannot decode
                            ' sets it to False and ends the inner loop. Example: a file with GGA
                            ' and GST rejects every candidate whose KANN_GST is False.
                            For i As Integer = 0 To dateiTelegrammArten.Count - 1
                                ' Only these seven sentence types are checked. Types that are not
                                ' listed land in Case Else and never block a candidate.
                                Select Case dateiTelegrammArten(i)
                                    Case "GSV"
                                        If Globale_Objekte.GPS_Antenne.KANN_GSV = False Then passt = False
                                    Case "GSA"
                                        If Globale_Objekte.GPS_Antenne.KANN_GSA = False Then passt = False
                                    Case "GGA"
                                        If Globale_Objekte.GPS_Antenne.KANN_GGA = False Then passt = False
                                    Case "GGQ"
                                        If Globale_Objekte.GPS_Antenne.KANN_GGQ = False Then passt = False
                                    Case "RMC"
                                        If Globale_Objekte.GPS_Antenne.KANN_RMC = False Then passt = False
                                    Case "LLQ"
                                        If Globale_Objekte.GPS_Antenne.KANN_LLQ = False Then passt = False
                                    Case "GST"
                                        If Globale_Objekte.GPS_Antenne.KANN_GST = False Then passt = False
                                    Case Else
                                        'Keine Aktion - Wird für alle Ausgabedaten in der 'gps.txt', welche nicht von der GPS-Klasse dekodiert werden können, übersprungen
                                End Select

                                'Abbrechen, da nicht alle Werte angeboten werden können, welche in der Datei gespeichert sind
                                If passt = False Then Exit For
                            Next

                            ' The first candidate that supports every type wins. The three
                            ' measurement start buttons are enabled only at this point, so replay
                            ' can begin on any page.
                            If passt = True Then
                                'Die Antenne kann alle Telegramme in der Datei 'gps.txt' verarbeiten,
                                'also Daten aus Datei verarbeitung erlauben
                                cmdMessung_StartStop.Enabled = True
                                cmdMessung_StartStop_Absteckung.Enabled = True
                                cmdMessung_StartStop_SG.Enabled = True

                                'Schleife abbrechen
                                Exit For
                            End If
                        Next
                    Else
                        ' The message names the full path that was tried, made from ProgrammPfad
                        ' and gps.txt.
                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Datei '" & Dateipfad & "' ist nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                        ' Replay is switched back off, so the form stays consistent with the
                        ' missing file. The F2 dialog will then show "inaktiv" again.
                        _Daten_aus_Datei_Testmodus = False
                        Globale_Objekte.GPS_Daten_werden_aus_Datei_eingelesen = False
                        'Test der Vorhandensein der gps.txt in der Klasse, da hier die Antennen aktiviert werden
                        If Globale_Objekte.GPS_Antenne IsNot Nothing Then If Globale_Objekte.GPS_Antenne.Antenne_verbunden = True Then Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                        ' The old antenna reference is dropped before the configured antenna type
                        ' and interface are activated again through the parameter form.
                        Globale_Objekte.GPS_Antenne = Nothing
                        Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren(Globale_Objekte.Parameter.GPS_Antennentyp, Globale_Objekte.Parameter.GPS_Schnittstelle)
                    End If
                Else
                    'Test der Vorhandensein der gps.txt in der Klasse, da hier die Antennen aktiviert werden
                    Globale_Objekte.GPS_Antenne = Nothing
                    ' When replay is switched off, the antenna from the saved parameters takes
                    ' over again. The replay reader is closed and set to Nothing so the next F2
                    ' opens a fresh one.
                    Globale_Objekte.GPS_Antenne = Globale_Objekte.myfrmParameter.GPS_Antenne_aktivieren(Globale_Objekte.Parameter.GPS_Antennentyp, Globale_Objekte.Parameter.GPS_Schnittstelle)
                    If _Daten_aus_Datei_StreamReader IsNot Nothing Then _Daten_aus_Datei_StreamReader.Close()
                    _Daten_aus_Datei_StreamReader = Nothing
                End If
            End If

            'Focus neu setzen, damit nicht die Buttonenter-Taste gedrückt wird, was ungewollte Ereignisse verursachen kann
            If DetailView1.CurrentPageIndex = 0 Or DetailView1.CurrentPageIndex = 1 Then
                ' Focus is moved away from any button after the dialog, so a pending Enter does
                ' not fire a button. Pages 0 and 1 go to the new point number field, page 2 goes
                ' to the stake-out start button, and other pages keep their focus.
                DetailView1.SelectedItem = txtPNR_N
                DetailView1.Focus()
                txtPNR_N.SetFocus()
            ElseIf DetailView1.CurrentPageIndex = 2 Then
                cmdMessung_StartStop_Absteckung.Focus()
            End If
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F3 Then
            ' Logging cannot be switched while a point is edited or while data is replayed from
            ' file, so both modes are never active at once.
            If _Bearbeiten_Modus = True Then Exit Sub
            If _Daten_aus_Datei_Testmodus Then Exit Sub
            Dim vorher As Boolean = _Daten_Log_Modus

            ' Same toggle dialog as for F2: the opposite state is preselected, and only index 0
            ' switches the mode on.
            Dim i_Ueb As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("GPS - Logmodus: " & If(_Daten_Log_Modus, "aktiv", "inaktiv"),
                                                                                   If(_Daten_Log_Modus, 1, 0), New String() {"einschalten", "ausschalten"}, -1)

            If i_Ueb = 0 Then
                _Daten_Log_Modus = True

            Else
                _Daten_Log_Modus = False

            End If

            ' Files are opened or closed only when the state really changes. Confirming the
            ' current state keeps the open log as it is.
            If vorher <> _Daten_Log_Modus Then
                If _Daten_Log_Modus Then
                    Dim Dateipfad As String = Path.Combine(Globale_Objekte.ProgrammPfad, "gps_log.txt")
                    ' FileMode.Create truncates an existing gps_log.txt, so every switch-on starts
                    ' a new log. FileShare.ReadWrite lets other readers open the file while it is
                    ' being written.
                    _Daten_Log_Modus_FileStream = New FileStream(Dateipfad, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                    _Daten_Log_Modus_StreamWriter = New StreamWriter(_Daten_Log_Modus_FileStream, System.Text.Encoding.Default)
                Else
                    ' The writer is closed before the stream so its buffered text is flushed into
                    ' the file. Both fields are then set to Nothing so a later switch-on creates
                    ' new objects.
                    If _Daten_Log_Modus_StreamWriter IsNot Nothing Then _Daten_Log_Modus_StreamWriter.Close()
                    If _Daten_Log_Modus_FileStream IsNot Nothing Then _Daten_Log_Modus_FileStream.Close()
                    _Daten_Log_Modus_StreamWriter = Nothing
                    _Daten_Log_Modus_FileStream = Nothing
                End If
            End If

            'Focus neu setzen, damit nicht die Buttonenter-Taste gedrückt wird, was ungewollte Ereignisse verursachen kann
            If DetailView1.CurrentPageIndex = 0 Or DetailView1.CurrentPageIndex = 1 Then
                ' Focus is reset the same way as after F2, so Enter does not trigger a button by
                ' accident.
                DetailView1.SelectedItem = txtPNR_N
                DetailView1.Focus()
                txtPNR_N.SetFocus()
            ElseIf DetailView1.CurrentPageIndex = 2 Then
                cmdMessung_StartStop_Absteckung.Focus()
            End If
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F6 Then 'Menü ein- und ausblenden

            ' The menu is offered only while no measurement is running. During a measurement the
            ' key only beeps.
            If Messung_läuft = False Then
                e.Handled = True
                ' The selected DetailView item is remembered before the menu opens. It is restored
                ' and refocused afterwards, so the user returns to the same field.
                Dim SelectedItem As Resco.Controls.DetailView.Item = DetailView1.SelectedItem
                Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, False, False)
                If SelectedItem IsNot Nothing Then
                    DetailView1.SelectedItem = SelectedItem
                    DetailView1.Focus()
                    SelectedItem.SetFocus()
                End If
            Else
                Beep()
            End If

        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F8 Then 'Vorherige Seite in Detailview anzeigen
            e.Handled = True
            ' F8 and F9 step one DetailView page back or forward; the boolean argument gives the
            ' direction.
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, False)
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F9 Then 'Nächste Seite in Detailview anzeigen
            e.Handled = True
            Funktionen.Detailview_Reiter_per_F_Taste_wechseln(DetailView1, True)
        ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F10 Then 'Button auf der PDA-Maske betätigen
            e.Handled = True
            ' F10 presses the main button of the current page, but only if that button is enabled.
            ' Page 4 has no button, so the key is only marked handled there.
            With DetailView1
                Select Case .CurrentPageIndex
                    Case 0 'Vebrindung
                        If cmdSeiteWechseln.Enabled Then cmdSeiteWechseln_Clicked(cmdSeiteWechseln, New Resco.Controls.DetailView.ItemEventArgs())
                    Case 1 'Zielpunkte    
                        If cmdHinzu.Enabled Then cmdHinzu_Click(cmdHinzu, New EventArgs())
                    Case 2 'Absteckung
                        If cmdAbsteckung_Übernehmen.Enabled Then cmdAbsteckung_Übernehmen_Click(cmdAbsteckung_Übernehmen, New EventArgs())
                    Case 3 'Achsabsteckung
                        If cmdSG_Übernehmen.Enabled Then cmdSG_Übernehmen_Click(cmdSG_Übernehmen, New EventArgs())
                    Case 4 'SkyPlot
                        'Es gibt hier keine Buttons
                End Select
            End With
        ElseIf e.KeyData = Keys.Tab AndAlso DetailView1.Focused AndAlso _
            (DetailView1.SelectedItem Is txtPNR_N OrElse _
            DetailView1.SelectedItem Is txtPNR_Absteckung OrElse _
            DetailView1.SelectedItem Is txtSG_Punkt_A OrElse _
            DetailView1.SelectedItem Is txtSG_Punkt_E) Then 'Punktname kann hier erweitert werden
            ' Tab in one of the four point number fields completes the point name instead of
            ' moving focus. The fourth argument is True only for the new point field when the
            ' point code combo is set to Neubestimmung.
            If DetailView1.SelectedItem Is txtPNR_N AndAlso Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                e.Handled = True
                PNR_Vervollständigen(True, False, True, True)
            Else
                e.Handled = True
                PNR_Vervollständigen(True, False, True, False)
            End If
        Else
            'KEY_DOWN: Zum nächsten Steuerelement wechseln (dem Focus folgen)
            If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
                ' Down and Tab navigation runs only when no measurement is running, or when one is
                ' running outside both stake-out modes. During a stake-out measurement the keys
                ' keep their default behaviour.
                If Messung_läuft = False OrElse (_Messung_im_Absteckungmodus = False AndAlso _Messung_im_Achsabsteckungmodus = False) Then
                    If DetailView1.Focused = True Then 'Wenn mit TAB im Detailfeld zum nächsten Feld navigiert wird
                        'Wenn die Combobox offen ist, DOWN als Item-Wechsel verwenden
                        If e.KeyCode = Keys.Down AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                            Exit Sub
                        Else
                            e.Handled = True
                            ' Inside the DetailView, Nächstes_Control handles the step from field
                            ' to field, and every Down or Tab there ends the method.
                            Nächstes_Control()
                        End If
                        Exit Sub
                    Else
                        ' Forward cycle of the point button row: LinksNeu goes to RechtsNeu, then
                        ' Hinzu, then Löschen. From Löschen focus moves to the point code combo if
                        ' enabled, otherwise to the point number field.
                        If cmdHinzu.Focused OrElse _
                           cmdLinksNeu.Focused OrElse _
                           cmdRechtsNeu.Focused OrElse _
                           cmdLöschen.Focused Then
                            If cmdHinzu.Focused Then
                                cmdLöschen.Focus()
                                e.Handled = True
                            ElseIf cmdLinksNeu.Focused Then
                                cmdRechtsNeu.Focus()
                                e.Handled = True
                            ElseIf cmdLöschen.Focused Then
                                If cmbPunktcode.Enabled Then
                                    cmbPunktcode.SetFocus()
                                Else
                                    txtPNR_N.SetFocus()
                                End If
                                e.Handled = True
                            ElseIf cmdRechtsNeu.Focused Then
                                cmdHinzu.Focus()
                                e.Handled = True
                            End If
                            ' Every branch above marks the key handled, so the key never reaches
                            ' the form's default Tab order.
                            If e.Handled Then Exit Sub 'Kein TAB auf alle Controls
                        Else
                            ' The drawing buttons are walked Linienfunktion, Bogenfunktion,
                            ' Linienarten, Dialog, then LinksNeu. Disabled buttons are skipped by
                            ' trying the next one in the chain.
                            If cmdAGLinienarten.Focused Then
                                If cmdAGDialog.Enabled Then
                                    cmdAGDialog.Focus()
                                Else
                                    cmdLinksNeu.Focus()
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdAGLinienfunktion.Focused Then
                                If cmdAGBogenfunktion.Enabled Then
                                    cmdAGBogenfunktion.Focus()
                                Else
                                    If cmdAGLinienarten.Enabled Then
                                        cmdAGLinienarten.Focus()
                                    Else
                                        If cmdAGDialog.Enabled Then
                                            cmdAGDialog.Focus()
                                        Else
                                            cmdLinksNeu.Focus()
                                        End If
                                    End If
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdAGBogenfunktion.Focused Then
                                If cmdAGLinienarten.Enabled Then
                                    cmdAGLinienarten.Focus()
                                Else
                                    If cmdAGDialog.Enabled Then
                                        cmdAGDialog.Focus()
                                    Else
                                        cmdLinksNeu.Focus()
                                    End If
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdAGDialog.Focused Then
                                cmdLinksNeu.Focus()
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdMessung_StartStop.Focused Then
                                'Nur Focus neu setzen, damit erstes Feld angesprochen wird
                                DetailView1.Focus()
                                txtAntennenhöhe.SetFocus()
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdXYZ.Focused Then
                                ' The coordinate button leads to the remark field. The DetailView
                                ' selection is set first so the field really gets the caret.
                                DetailView1.SelectedItem = txtBemerkungZielpunkt
                                txtBemerkungZielpunkt.SetFocus()
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdMessung_StartStop_SG.Focused OrElse _
                                cmdSG_Übernehmen.Focused OrElse _
                                cmdSG_Abbrechen.Focused Then
                                ' Axis stake-out page: the start button leads to antenna height,
                                ' Übernehmen to Abbrechen, and Abbrechen to the axis combo. This
                                ' branch has no Exit Sub, but the later Up, Left/Right, F4, End
                                ' and F1 checks do not match Down or Tab.
                                If cmdMessung_StartStop_SG.Focused Then
                                    e.Handled = True
                                    DetailView1.SelectedItem = txtAchsabsteckung_Antennenhöhe
                                    DetailView1.Focus()
                                    txtAchsabsteckung_Antennenhöhe.SetFocus()
                                ElseIf cmdSG_Übernehmen.Focused Then
                                    cmdSG_Abbrechen.Focus()
                                    e.Handled = True
                                ElseIf cmdSG_Abbrechen.Focused Then
                                    e.Handled = True
                                    cmbAchse.SetFocus()
                                End If
                            ElseIf cmdAchse_Hinzu.Focused OrElse _
                                cmdAchse_Löschen.Focused OrElse _
                                cmdAchse_Maße.Focused Then
                                ' Axis buttons are walked Hinzu, Löschen, Maße, then into the
                                ' DetailView to the axis start point field.
                                If cmdAchse_Hinzu.Focused Then
                                    cmdAchse_Löschen.Focus()
                                    e.Handled = True
                                ElseIf cmdAchse_Löschen.Focused Then
                                    cmdAchse_Maße.Focus()
                                    e.Handled = True
                                ElseIf cmdAchse_Maße.Focused Then
                                    e.Handled = True
                                    DetailView1.SelectedItem = txtSG_Punkt_A
                                    DetailView1.Focus()
                                    txtSG_Punkt_A.SetFocus()
                                End If
                            ElseIf cmdMessung_StartStop_Absteckung.Focused OrElse _
                                cmdAbsteckung_Übernehmen.Focused OrElse _
                                cmdAbsteckung_Abbrechen.Focused Then
                                ' Stake-out page: the start button leads to antenna height, and
                                ' Übernehmen to Abbrechen. From Abbrechen focus goes to the point
                                ' number field if it is enabled, otherwise back to the start
                                ' button.
                                If cmdMessung_StartStop_Absteckung.Focused Then
                                    DetailView1.SelectedItem = txtAbsteckung_Antennenhöhe
                                    DetailView1.Focus()
                                    txtAbsteckung_Antennenhöhe.SetFocus()
                                ElseIf cmdAbsteckung_Übernehmen.Focused Then
                                    cmdAbsteckung_Abbrechen.Focus()
                                ElseIf cmdAbsteckung_Abbrechen.Focused Then
                                    If txtPNR_Absteckung.Enabled Then
                                        DetailView1.SelectedItem = txtPNR_Absteckung
                                        DetailView1.Focus()
                                        txtPNR_Absteckung.SetFocus()
                                    Else
                                        cmdMessung_StartStop_Absteckung.Focus()
                                    End If
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdPunktverschub.Focused Then
                                ' Punktverschub leads to the stake-out start button while it is
                                ' enabled, otherwise to the stake-out point number field.
                                If cmdMessung_StartStop_Absteckung.Enabled Then
                                    cmdMessung_StartStop_Absteckung.Focus()
                                Else
                                    DetailView1.SelectedItem = txtPNR_Absteckung
                                    DetailView1.Focus()
                                    txtPNR_Absteckung.SetFocus()
                                End If
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            'KEY_UP: Zum vorherigen Steuerelement wechseln (dem Focus folgen)
            If (e.KeyCode = Keys.Up) OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
                ' Up and Shift+Tab use the same measurement guard as the forward direction.
                If Messung_läuft = False OrElse (_Messung_im_Absteckungmodus = False AndAlso _Messung_im_Achsabsteckungmodus = False) Then
                    If DetailView1.Focused = True Then 'Wenn mit SHIFT+TAB im Detailfeld zum Feld davor navigiert wird
                        'Wenn die Combobox offen ist, UP als Item-Wechsel verwenden
                        If e.KeyCode = Keys.Up AndAlso Funktionen.Detailview_Combobox_selektiert(DetailView1) AndAlso DirectCast(DetailView1.SelectedItem, ItemCombobox_MideVo).DroppedDown Then
                            Exit Sub
                        ElseIf DetailView1.SelectedItem Is cmbPunktcode OrElse (DetailView1.SelectedItem Is txtPNR_N AndAlso Not cmbPunktcode.Enabled) Then
                            cmdLöschen.Focus()
                            e.Handled = True
                        Else
                            e.Handled = True
                            Vorheriges_Control()
                        End If
                        Exit Sub
                    Else
                        If cmdHinzu.Focused OrElse _
                           cmdLinksNeu.Focused OrElse _
                           cmdLöschen.Focused OrElse _
                           cmdRechtsNeu.Focused Then
                            ' Backward cycle of the button row. Hinzu, Löschen and RechtsNeu move
                            ' only when their target button is visible. If it is not, e.Handled
                            ' stays False, the Exit Sub below is skipped and the key keeps its
                            ' default handling.
                            If cmdHinzu.Focused Then
                                If cmdRechtsNeu.Visible Then
                                    cmdRechtsNeu.Focus()
                                    e.Handled = True
                                End If
                            ElseIf cmdLinksNeu.Focused Then
                                ' When the topography mode combo has index 1 selected, LinksNeu
                                ' steps back to the first enabled drawing button, in the order
                                ' Dialog, Linienarten, Bogenfunktion, Linienfunktion. Otherwise it
                                ' steps back to the cmbOA field, and with no target it beeps.
                                If cmbTopografieModus.SelectedIndex = 1 Then
                                    If cmdAGDialog.Enabled Then
                                        cmdAGDialog.Focus()
                                    ElseIf cmdAGLinienarten.Enabled Then
                                        cmdAGLinienarten.Focus()
                                    ElseIf cmdAGBogenfunktion.Enabled Then
                                        cmdAGBogenfunktion.Focus()
                                    ElseIf cmdAGLinienfunktion.Enabled Then
                                        cmdAGLinienfunktion.Focus()
                                    Else
                                        Beep()
                                    End If
                                Else
                                    If cmbOA.Enabled Then
                                        DetailView1.Focus()
                                        DetailView1.SelectedItem = cmbOA
                                    Else
                                        Beep()
                                    End If
                                End If
                                e.Handled = True
                            ElseIf cmdLöschen.Focused Then
                                If cmdHinzu.Visible Then
                                    cmdHinzu.Focus()
                                    e.Handled = True
                                End If
                            ElseIf cmdRechtsNeu.Focused Then
                                If cmdLinksNeu.Visible Then
                                    cmdLinksNeu.Focus()
                                    e.Handled = True
                                End If
                            End If
                            If e.Handled Then Exit Sub 'Kein TAB auf alle Controls
                        Else
                            ' Drawing buttons backward: Linienarten, Bogenfunktion,
                            ' Linienfunktion, then the txtSH field in the DetailView. Disabled
                            ' buttons fall through to the next one in the chain.
                            If cmdAGLinienarten.Focused Then
                                If cmdAGBogenfunktion.Enabled Then
                                    cmdAGBogenfunktion.Focus()
                                Else
                                    If cmdAGLinienfunktion.Enabled Then
                                        cmdAGLinienfunktion.Focus()
                                    Else
                                        DetailView1.Focus()
                                        DetailView1.SelectedItem = txtSH
                                    End If
                                End If
                                e.Handled = True
                            ElseIf cmdAGBogenfunktion.Focused Then
                                cmdAGLinienfunktion.Focus()
                                e.Handled = True
                            ElseIf cmdAGLinienfunktion.Focused Then
                                DetailView1.Focus()
                                DetailView1.SelectedItem = txtSH
                                e.Handled = True
                            ElseIf cmdAGDialog.Focused Then
                                If cmdAGLinienarten.Enabled Then
                                    cmdAGLinienarten.Focus()
                                Else
                                    If cmdAGBogenfunktion.Enabled Then
                                        cmdAGBogenfunktion.Focus()
                                    Else
                                        If cmdAGLinienfunktion.Enabled Then
                                            cmdAGLinienfunktion.Focus()
                                        Else
                                            DetailView1.Focus()
                                            DetailView1.SelectedItem = txtSH
                                        End If
                                    End If
                                End If
                                e.Handled = True
                            ElseIf cmdMessung_StartStop.Focused Then
                                ' From the start button, focus steps back to the point number
                                ' field, the point code combo or the Löschen button, whichever is
                                ' available first.
                                DetailView1.Focus()
                                If txtPNR_N.Enabled Then
                                    'Nur Focus neu setzen, damit erstes Feld angesprochen wird
                                    DetailView1.SelectedItem = txtPNR_N
                                    txtPNR_N.SetFocus()
                                ElseIf cmbPunktcode.Enabled Then
                                    'Nur Focus neu setzen, damit erstes Feld angesprochen wird
                                    DetailView1.SelectedItem = cmbPunktcode
                                    cmbPunktcode.SetFocus()
                                Else
                                    cmdLöschen.Focus()
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdXYZ.Focused Then
                                ' The coordinate button steps back to the start button only if it
                                ' is visible and enabled, otherwise to the point number field. If
                                ' neither applies, the key is still swallowed and focus stays
                                ' where it is.
                                If cmdMessung_StartStop.Visible AndAlso cmdMessung_StartStop.Enabled Then
                                    cmdMessung_StartStop.Focus()
                                ElseIf txtPNR_N.Enabled Then
                                    txtPNR_N.SetFocus()
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdMessung_StartStop_SG.Focused OrElse _
                                cmdSG_Übernehmen.Focused OrElse _
                                cmdSG_Abbrechen.Focused Then
                                ' Axis stake-out backward: the start button goes to the end point
                                ' field, Übernehmen to the remark field, and Abbrechen to
                                ' Übernehmen.
                                If cmdMessung_StartStop_SG.Focused Then
                                    e.Handled = True
                                    DetailView1.SelectedItem = txtSG_Punkt_E
                                    DetailView1.Focus()
                                    txtSG_Punkt_E.SetFocus()
                                ElseIf cmdSG_Übernehmen.Focused Then
                                    e.Handled = True
                                    DetailView1.SelectedItem = txtAchsabsteckung_Bemerkung
                                    DetailView1.Focus()
                                    txtAchsabsteckung_Bemerkung.SetFocus()
                                ElseIf cmdSG_Abbrechen.Focused Then
                                    cmdSG_Übernehmen.Focus()
                                    e.Handled = True
                                End If
                            ElseIf cmdAchse_Hinzu.Focused OrElse _
                            cmdAchse_Löschen.Focused OrElse _
                            cmdAchse_Maße.Focused Then
                                ' Axis buttons backward: Hinzu goes to the axis combo, Löschen to
                                ' Hinzu, and Maße to Löschen.
                                If cmdAchse_Hinzu.Focused Then
                                    e.Handled = True
                                    cmbAchse.SetFocus()
                                ElseIf cmdAchse_Löschen.Focused Then
                                    cmdAchse_Hinzu.Focus()
                                    e.Handled = True
                                ElseIf cmdAchse_Maße.Focused Then
                                    cmdAchse_Löschen.Focus()
                                    e.Handled = True
                                End If
                            ElseIf cmdMessung_StartStop_Absteckung.Focused OrElse _
                                cmdAbsteckung_Übernehmen.Focused OrElse _
                                cmdAbsteckung_Abbrechen.Focused Then
                                ' Stake-out backward: the start button goes to the point number
                                ' field if enabled, otherwise to Abbrechen. Übernehmen goes to the
                                ' remark field, and Abbrechen goes to Übernehmen, or to the remark
                                ' field while Übernehmen is disabled.
                                If cmdMessung_StartStop_Absteckung.Focused Then
                                    If txtPNR_Absteckung.Enabled Then
                                        DetailView1.SelectedItem = txtPNR_Absteckung
                                        DetailView1.Focus()
                                        txtPNR_Absteckung.SetFocus()
                                    Else
                                        cmdAbsteckung_Abbrechen.Focus()
                                    End If
                                ElseIf cmdAbsteckung_Übernehmen.Focused Then
                                    DetailView1.SelectedItem = txtAbsteckung_Bemerkung
                                    DetailView1.Focus()
                                    txtAbsteckung_Bemerkung.SetFocus()
                                ElseIf cmdAbsteckung_Abbrechen.Focused Then
                                    If cmdAbsteckung_Übernehmen.Enabled Then
                                        cmdAbsteckung_Übernehmen.Focus()
                                    Else
                                        DetailView1.SelectedItem = txtAbsteckung_Bemerkung
                                        DetailView1.Focus()
                                        txtAbsteckung_Bemerkung.SetFocus()
                                    End If
                                End If
                                e.Handled = True
                                Exit Sub
                            ElseIf cmdPunktverschub.Focused Then
                                ' Punktverschub always steps back to the stake-out point number
                                ' field.
                                DetailView1.SelectedItem = txtPNR_Absteckung
                                DetailView1.Focus()
                                txtPNR_Absteckung.SetFocus()
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            'SHIFT + RECHTS / SHIFT + LINKS
            If e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left Then
                'Nur wechseln wenn eine der beiden Zeilen den Focus hat
                If cmdHinzu.Focused OrElse _
                   cmdLinksNeu.Focused OrElse _
                   cmdRechtsNeu.Focused OrElse _
                   cmdLöschen.Focused Then
                    ' Left and Right move around the four row buttons and are always swallowed
                    ' there. The DetailView selection is cleared on each step, so no field stays
                    ' highlighted while a button has focus. Left goes LinksNeu to Löschen to Hinzu
                    ' to RechtsNeu to LinksNeu.
                    e.Handled = True
                    If e.KeyCode = Keys.Left Then
                        If cmdLinksNeu.Focused Then
                            cmdLöschen.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdRechtsNeu.Focused Then
                            cmdLinksNeu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdHinzu.Focused Then
                            cmdRechtsNeu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdLöschen.Focused Then
                            cmdHinzu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        End If
                    Else
                        ' Right runs the same ring the other way: Löschen to LinksNeu, LinksNeu to
                        ' RechtsNeu, RechtsNeu to Hinzu, and Hinzu to Löschen.
                        If cmdLöschen.Focused Then
                            cmdLinksNeu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdHinzu.Focused Then
                            cmdLöschen.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdRechtsNeu.Focused Then
                            cmdHinzu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        ElseIf cmdLinksNeu.Focus Then
                            cmdRechtsNeu.Focus()
                            DetailView1.SelectedItem = Nothing
                            Exit Sub
                        End If
                    End If
                End If
            End If
            'Punktrecherche
            If Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F4 AndAlso DetailView1.Focused Then
                ' F4 on a point number field runs the search of that field's own button, as if the
                ' button had been clicked. The handler is passed Nothing as event arguments.
                If DetailView1.SelectedItem Is txtPNR_N Then
                    cmdPNR_Clicked(cmdPNR_N, Nothing)
                ElseIf DetailView1.SelectedItem Is txtPNR_Absteckung Then
                    cmdPNR_Clicked(cmdPNR_Absteckung, Nothing)
                ElseIf DetailView1.SelectedItem Is txtSG_Punkt_A Then
                    cmdPNR_Clicked(cmdSG_Punkt_A, Nothing)
                ElseIf DetailView1.SelectedItem Is txtSG_Punkt_E Then
                    cmdPNR_Clicked(cmdSG_Punkt_E, Nothing)
                ElseIf DetailView1.SelectedItem Is txtSG_Punkt_N Then
                    cmdPNR_Clicked(cmdSG_Punkt_N, Nothing)
                ElseIf DetailView1.SelectedItem Is txtSH Then
                    ' On the txtSH field, the height is looked up in the point store for the name
                    ' in the new point number field, not for txtSH itself.
                    Dim Höhe As Double = Funktionen.Höhe_zu_PNR_anhand_Punktspeicher(txtPNR_N.Text)
                    ' A result of 0 counts as "no height found" and empties the field. Any other
                    ' value is written in and fully selected, so the next keystroke overwrites it.
                    If Höhe <> 0 Then
                        'Text in Satanzeige übertragen
                        txtSH.Value = Höhe
                        txtSH.SelectionStart = 0
                        txtSH.SelectionLength = txtSH.Text.Length
                    Else
                        txtSH.Text = ""
                    End If
                    Exit Sub
                Else
                    ' F4 on any other DetailView item opens the general selection helper. While
                    ' the helper is shown, the flag checked at the top of this handler is expected
                    ' to block further keys.
                    Auswahlhilfe_anzeigen()
                End If
                'ENDE wechselt zur letzten Seite im Detailview
            ElseIf e.KeyCode = Keys.End Then
                ' End on pages 0, 2 and 3 jumps to the last control of the page, unless an input
                ' field is selected. Page 1 is already handled above, and on page 4 the key is
                ' only swallowed.
                If Funktionen.DetailView_Eingabefeld_selektiert(DetailView1) Then Exit Sub
                Select Case DetailView1.CurrentPageIndex
                    Case 0 'Vebrindung
                        DetailView1.SelectedItem = cmdSeiteWechseln
                        DetailView1.Focus()
                        cmdSeiteWechseln.SetFocus()
                    Case 1 'Zielpunkte    
                        cmdHinzu.Focus()
                    Case 2 'Absteckung
                        cmdAbsteckung_Abbrechen.Focus()
                    Case 3 'Achsabsteckung
                        ' On the axis stake-out page, End goes to Übernehmen while it is enabled,
                        ' otherwise to Abbrechen.
                        If cmdSG_Übernehmen.Enabled Then
                            cmdSG_Übernehmen.Focus()
                        Else
                            cmdSG_Abbrechen.Focus()
                        End If
                End Select
                e.Handled = True
            ElseIf Globale_Objekte.Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F1 Then 'Hilfetext anzeigen
                ' F1 opens the help file for the current page. An index outside 0 to 4 shows
                ' nothing, but the key is still swallowed.
                e.Handled = True
                'Seite "Parameter"
                If DetailView1.CurrentPageIndex = 0 Then
                    Funktionen.RTF_anzeigen("GPS_Verbindung.rtf", Me, Nothing)
                    'Seite "Antenne"
                ElseIf DetailView1.CurrentPageIndex = 1 Then
                    Funktionen.RTF_anzeigen("GPS_Zielpunkte.rtf", Me, Nothing)
                    'Seite "Messung"
                ElseIf DetailView1.CurrentPageIndex = 2 Then
                    Funktionen.RTF_anzeigen("GPS_Absteckung.rtf", Me, Nothing)
                    'Seite "Messung"
                ElseIf DetailView1.CurrentPageIndex = 3 Then
                    Funktionen.RTF_anzeigen("GPS_Achsabsteckung.rtf", Me, Nothing)
                    'Seite "Messung"
                ElseIf DetailView1.CurrentPageIndex = 4 Then
                    Funktionen.RTF_anzeigen("GPS_SkyPlot.rtf", Me, Nothing)
                End If
            End If
        End If
    End Sub

End Class
