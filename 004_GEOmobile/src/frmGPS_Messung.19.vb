' Manages four areas of the GPS measuring form: axis definitions for staking, a repeating antenna
' test, the point-shift display and the topography layout. Axis definitions live in
' _Achsabsteckung_Achsen, and cmbAchse.SelectedIndex is the index into that list. Edits in the
' display are written back into the list before it changes, and a new selection loads that axis
' into the display. The antenna test runs as a long loop inside a button handler and keeps the UI
' alive with DoEvents. A second click on the same button sets _Antennentest_abbrechen, and the
' loop and its wait helper poll that flag to stop.
Imports NorbeTia.GPS
Imports NorbeTia.Basis.funktionen
Imports NorbeTia.Formeln.Formelberechnungen
Imports NorbeTia.Messungen
Imports NorbeTia.Formeln
Imports Resco.Location

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

#Region "Achsen anlegen, bearbeiten, anzeigen"

    ''' <summary>
    ''' Builds an Achse from the display fields and writes it into the list at the selected combobox
    ''' index. When the list is empty, the Achse is appended instead. Callers run this before
    ''' relisting or appending, so edits to the current axis are kept.
    ''' </summary>
    Private Sub Achsabsteckung_Achse_aus_Anzeige_übernehmen()
        'Aktuelle Anzeige in letzten Stapel übernehmen

        Dim MessAchse As New Achse

        MessAchse.PNR_A = Me.txtSG_Punkt_A.Text.Trim
        MessAchse.PNR_E = Me.txtSG_Punkt_E.Text.Trim
        ' The Tag of each point field holds the flag for whether the point is an existing point;
        ' it is set when an axis is loaded in cmbAchse_Changed.
        MessAchse.PNR_A_ist_Altpunkt = CType(Me.txtSG_Punkt_A.Tag, Boolean)
        MessAchse.PNR_E_ist_Altpunkt = CType(Me.txtSG_Punkt_E.Tag, Boolean)

        ' The display has no target coordinates, so they are copied from the entry being replaced.
        ' With no such entry they keep the defaults of a new Achse.
        If _Achsabsteckung_Achsen.Count > 0 AndAlso Me.cmbAchse.SelectedIndex >= 0 Then
            MessAchse.Soll_X = _Achsabsteckung_Achsen(Me.cmbAchse.SelectedIndex).Soll_X
            MessAchse.Soll_Y = _Achsabsteckung_Achsen(Me.cmbAchse.SelectedIndex).Soll_Y
            MessAchse.Soll_Z = _Achsabsteckung_Achsen(Me.cmbAchse.SelectedIndex).Soll_Z
        End If

        ' The dimensions come from form fields, not from controls. They are set when an axis is
        ' loaded and when the dimensions dialog is confirmed.
        MessAchse.Maß_A = _Achsabsteckung_Achse_Maß_A
        MessAchse.Maß_E = _Achsabsteckung_Achse_Maß_E

        ' The first definition is appended. Any later call replaces the selected entry, so the
        ' list length does not change here.
        If _Achsabsteckung_Achsen.Count = 0 Then
            _Achsabsteckung_Achsen.Add(MessAchse)
        Else
            _Achsabsteckung_Achsen(Me.cmbAchse.SelectedIndex) = MessAchse
        End If
    End Sub

    ''' <summary>
    ''' The combobox Tag works as a gate, and the axis is loaded only while it is True. Both
    ''' dimensions are reset first, so an index outside the list leaves them at 0.
    ''' </summary>
    Private Sub cmbAchse_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbAchse.Changed
        If CType(Me.cmbAchse.Tag, Boolean) = True Then

            _Achsabsteckung_Achse_Maß_A = 0
            _Achsabsteckung_Achse_Maß_E = 0

            ' The index is checked against both ends of the list before it is used.
            If _Achsabsteckung_Achsen IsNot Nothing AndAlso Me.cmbAchse.SelectedIndex >= 0 AndAlso Me.cmbAchse.SelectedIndex <= _Achsabsteckung_Achsen.Count - 1 Then
                Dim MessAchse As Achse
                Dim _Bearbeiten_Modus_alt As Boolean

                MessAchse = _Achsabsteckung_Achsen(Me.cmbAchse.SelectedIndex)

                Me.txtSG_Punkt_A.Text = MessAchse.PNR_A
                ' The existing-point flag goes back into the Tag, so a later
                ' Achsabsteckung_Achse_aus_Anzeige_übernehmen reads the same value back.
                Me.txtSG_Punkt_A.Tag = MessAchse.PNR_A_ist_Altpunkt
                Me.txtSG_Punkt_E.Text = MessAchse.PNR_E
                Me.txtSG_Punkt_E.Tag = MessAchse.PNR_E_ist_Altpunkt
                _Achsabsteckung_Achse_Maß_A = MessAchse.Maß_A
                _Achsabsteckung_Achse_Maß_E = MessAchse.Maß_E

                MessAchse = Nothing

                ' Outside automatic mode, the lost-focus handler runs for both point fields so
                ' their points are resolved again. During these calls edit mode is forced on and
                ' _Achsabsteckung_Achse_wird_gewechselt is True; both are restored afterwards, and
                ' the order around the two calls matters.
                If _Bearbeiten_Automatikmodus = False Then
                    _Bearbeiten_Modus_alt = _Bearbeiten_Modus
                    _Bearbeiten_Modus = True
                    _Achsabsteckung_Achse_wird_gewechselt = True
                    txtPNR_LostFocus(Me.txtSG_Punkt_A, New Resco.Controls.DetailView.ItemEventArgs)
                    txtPNR_LostFocus(Me.txtSG_Punkt_E, New Resco.Controls.DetailView.ItemEventArgs)
                    _Achsabsteckung_Achse_wird_gewechselt = False
                    _Bearbeiten_Modus = _Bearbeiten_Modus_alt
                End If

                ' Recomputes the staking tab from the axis that was just loaded.
                Berechne_Achsabsteckung_Reiter()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Allows at most 99 axes. The current display is saved into its entry before a blank Achse is
    ''' appended. Selecting the last item then loads that blank axis through cmbAchse_Changed, as
    ''' long as the combobox Tag is True.
    ''' </summary>
    Private Sub cmdAchse_Hinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Hinzu.Click
        If _Achsabsteckung_Achsen.Count = 99 Then
            Messagebox_mit_Standardbuttons_anzeigen("Es können maximal 99 Achsen je Meßstapel definiert werden!")
            Exit Sub
        End If

        'Aktuelle Anzeige in letzten Stapel übernehmen
        Achsabsteckung_Achse_aus_Anzeige_übernehmen()

        _Achsabsteckung_Achsen.Add(New Achse)

        'Rechtes Kombofeld mit Achsennummern füllen
        Achsabsteckung_Achsen_auflisten(Me.cmbAchse, _Achsabsteckung_Achsen)

        'Neue Achsen auswählen
        Me.cmbAchse.SelectedIndex = Me.cmbAchse.Items.Length - 1

        ' Returns the cursor to the start-point field so the new axis can be typed in at once.
        Me.DetailView1.SelectedItem = Me.txtSG_Punkt_A 'zurücksetzen
        Me.txtSG_Punkt_A.SetFocus()
    End Sub

    ''' <summary>
    ''' Asks for confirmation before changing the list. When the last remaining axis is deleted, the
    ''' form and the list are cleared and one empty Achse is added back, so the list and the
    ''' combobox never become empty.
    ''' </summary>
    Private Sub cmdAchse_Löschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Löschen.Click
        'Aktuelle Achse löschen
        Dim Antwort As MsgBoxResult

        Antwort = Messagebox_mit_Standardbuttons_anzeigen("Gewählte Achsendefinition wirklich löschen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        If Antwort = MsgBoxResult.Yes Then
            If Me.cmbAchse.Items.Length = 1 Then
                'Nur eine Achse vorhanden -> Formular leeren
                Me.Leeren(True)
                _Achsabsteckung_Achsen.Clear()

                'Rechtes Kombofeld mit Achsennummern füllen
                _Achsabsteckung_Achsen.Add(New Achse)
                Achsabsteckung_Achsen_auflisten(Me.cmbAchse, _Achsabsteckung_Achsen)
            Else
                'Gewählte Achse entfernen und rechtes Kombofeld erneut mit Achsennummern füllen
                _Achsabsteckung_Achsen.RemoveAt(Me.cmbAchse.SelectedIndex)
                Achsabsteckung_Achsen_auflisten(Me.cmbAchse, _Achsabsteckung_Achsen)

                ' Resetting to -1 first forces a real change of selection. For example, deleting
                ' index 1 of three axes leaves the last item at index 1 again, and the axis at
                ' that index must still be loaded.
                Me.cmbAchse.SelectedIndex = -1
                Me.cmbAchse.SelectedIndex = Me.cmbAchse.Items.Length - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Computes the distance from start to end point as a suggestion for the dimensions dialog.
    ''' Double.MinValue means no distance is known.
    ''' </summary>
    Private Sub cmdAchse_Maße_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Maße.Click
        Dim Dist As Double = Double.MinValue

        Try
            ' All four entries must exist: both points and both positions. The heights are
            ' optional.
            If _Achsabsteckung_Punkt(0) IsNot Nothing AndAlso _Achsabsteckung_Punkt_Lagen(0) IsNot Nothing AndAlso _Achsabsteckung_Punkt(1) IsNot Nothing AndAlso _Achsabsteckung_Punkt_Lagen(1) IsNot Nothing Then


                Dim PA As Global.NorbeTia.Formeln.Ortho
                Dim PE As Global.NorbeTia.Formeln.Ortho
                Dim Kleinpunkte As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung

                If _Achsabsteckung_Punkt_Höhen(0) Is Nothing Then
                    ' Ortho takes Y first, then X, then height. A missing height becomes 0, so the
                    ' distance is computed with height 0 for that point.
                    PA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, 0)
                Else
                    PA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, _Achsabsteckung_Punkt_Höhen(0).ci)
                End If

                If _Achsabsteckung_Punkt_Höhen(1) Is Nothing Then
                    PE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, 0)
                Else
                    PE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, _Achsabsteckung_Punkt_Höhen(1).ci)
                End If

                ' The order matters here: set heights, set PA and PE, then Init, then Rechnen.
                ' StreckeGer is read only after Rechnen.
                Kleinpunkte = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                Kleinpunkte.Höhen = True
                Kleinpunkte.PA = PA
                Kleinpunkte.PE = PE
                Kleinpunkte.Init()
                Kleinpunkte.Rechnen()

                Dist = Kleinpunkte.StreckeGer.Strecke
            End If
        Catch ex As Exception
            ' If the calculation fails, the distance becomes unknown but the dialog still opens.
            Dist = Double.MinValue
        End Try

        ' Only when the dialog is confirmed are the dimension fields saved with the current axis,
        ' the combobox relisted and the staking tab recomputed.
        If Achsabsteckung_Maße_abfragen(_Achsabsteckung_Achse_Maß_A, _Achsabsteckung_Achse_Maß_E, Dist) Then
            'Achsendaten einlesen und Combobox aktualisieren
            Achsabsteckung_Achse_aus_Anzeige_übernehmen()
            Achsabsteckung_Achsen_auflisten(Me.cmbAchse, _Achsabsteckung_Achsen)

            Berechne_Achsabsteckung_Reiter()
        End If

        Me.cmdAchse_Maße.Focus()
    End Sub

#End Region

#Region "Antennentest"

    ''' <summary>
    ''' Text an Logliste anhängen und Darstellung aktualisieren
    ''' </summary>
    Private Sub Antennentest_Text_anhängen(ByVal txt As String)
        ' Each entry gets a timestamp and selecting the last item scrolls the list to it. DoEvents
        ' repaints the list while the test loop is still running.
        ListBox_Antennentest.Items.Add(Now.ToString("dd.MM.yyyy HH:mm:ss") & ": " & txt)
        Me.ListBox_Antennentest.Focus()
        Me.ListBox_Antennentest.SelectedIndex = Me.ListBox_Antennentest.Items.Count - 1
        System.Windows.Forms.Application.DoEvents()

        ' The file entry has no date and no timestamp prefix; only the list entry shows the time.
        Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(System.IO.Path.Combine(Globale_Objekte.ProgrammPfad, "GPS_Koordinatenlog_Bildschirmausgabe.txt"), txt & Environment.NewLine, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.ohne)
    End Sub

    ''' <summary>
    ''' The same button starts and stops the test. While a test runs, this click only sets the
    ''' cancel flag and disables the button. The loop that is already running sees the flag while it
    ''' pumps messages, and its cleanup enables the button again.
    ''' </summary>
    Private Sub cmdAntennentest_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAntennentest.Clicked
        If Globale_Objekte.Antennentest_läuft = True Then
            If Messagebox_mit_Standardbuttons_anzeigen("Antennentest wirklich beenden?", MessageBoxButtons.OKCancel, _
                            MessageBoxDefaultButton.Button2, MessageBoxIcon.None) = MsgBoxResult.Ok Then
                Antennentest_Text_anhängen("Abbruch durch Benutzer")
                Me.cmdAntennentest.Enabled = False
                _Antennentest_abbrechen = True
                System.Windows.Forms.Application.DoEvents()
            End If
        Else
            ' Writes a block to the GPS coordinate log: separator lines of 100 "=" characters, the
            ' project name and the start time.
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl("=", 100), Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "Projekt: " & Globale_Objekte.Projektname, Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, Now.ToString("dd.MM.yyyy HH:mm:ss"), Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl("=", 100), Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)
            Global.NorbeTia.Basis.Funktionen.Logdatei_Ausgabe(Funktionen.GPS.GPS_Koordinaten_Log_Dateiname, "", Global.NorbeTia.Basis.Funktionen.eLogdatei_Datumsausgabe.Datum_und_Uhrzeit)

            ' Zähler_Durchläufe counts completed cycles and Zähler_Durchgänge counts single
            ' measurements. PNR_Nummer is the base point number of the current cycle.
            Dim Zähler_Durchläufe As Integer = 0
            Dim Zähler_Durchgänge As Integer
            Dim PNR_Nummer As Decimal = 100
            Dim Epochen_gesamt As Integer

            Zähler_Durchgänge = 1
            Epochen_gesamt = CInt(Me.txtEpochen_Antennentest.Value)
            Globale_Objekte.GPS_Antenne.ParentForm = Me
            ' A measurement ends after the number of epochs chosen for the test. The three limits
            ' are set to 10 for the whole test.
            Globale_Objekte.Parameter.GPS_Messung_beenden_Epochen = CStr(Epochen_gesamt)
            Globale_Objekte.Parameter.GPS_Abweichung_Epochen_max = "9"        '90%
            _GPS_Epochen_Grenzwert = 10
            _GPS_KQ_Grenzwert = 10
            _GPS_DOP_Grenzwert = 10

            Me.itmDurchläufe_Antennentest.Text = "0"
            _Antennentest_abbrechen = False
            Globale_Objekte.Antennentest_läuft = True
            Me.cmdAntennentest.Text = "Antennentest stoppen"
            Me.txtEpochen_Antennentest.Enabled = False

            'Bedienelemente aller Reiter außer dem für Gerätestatus ausblenden -> zu späte Aktualisierung, z.B. der KQ-Anzeige
            For i As Integer = 0 To 4
                DetailView1.Pages(i).PagingItem.Visible = False
            Next i
            System.Windows.Forms.Application.DoEvents()

            Try
' This label is the restart target after a fix timeout. The jump starts a new cycle with the same
' base number and does not count a cycle.
Antennentest:
                ' One cycle: disconnect, reconnect with retries, wait for a fix, measure two
                ' points, disconnect, pause, then raise the base number.
                Do
                    If Globale_Objekte.GPS_Antenne.Antenne_verbunden = True Then
                        Antennentest_Text_anhängen("Verbindung wird getrennt...")
                        Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                        ' Warteschleife returns False only on cancel, so this exit leads to the
                        ' cleanup.
                        If Antennentest_Warteschleife(10000) = False Then
                            Exit Do
                        End If
                    End If

                    Antennentest_Text_anhängen("Verbindung wird neu aufgebaut...")

                    'Verbindungsaufbau
                    Dim Verbindung As Boolean = False
                    ' Each failed attempt disconnects and waits 5 s. Exit Do leaves only this
                    ' inner loop, and the check after it then leaves the cycle loop.
                    Do Until Verbindung = True
                        If _Antennentest_abbrechen = True Then
                            Exit Do
                        End If

                        If Not Globale_Objekte.GPS_Antenne.Antenne_verbinden(False) Then
                            Antennentest_Text_anhängen("Verbindungsaufbau nicht erfolgreich!")
                            Antennentest_Text_anhängen("Neuer Versuch in wenigen Sekunden...")

                            Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                            If Antennentest_Warteschleife(5000) = False Then
                                Exit Do
                            End If
                        Else
                            Antennentest_Text_anhängen("Verbindung OK!")
                            Verbindung = True
                        End If
                    Loop

                    If _Antennentest_abbrechen = True Then
                        Exit Do
                    End If

                    Aktualisiere_GPS_Verbindungsstatus()

                    'Warten auf Lösung
                    Dim Epoche As Global.NorbeTia.GPS.GPS_Epoche
                    Dim sWatch As Stopwatch
                    Dim Quality As Double

                    Me.Enabled = False  'Aktualisierung der Kombobox mit serieller Schnittstelle erzwingen
                    Me.Enabled = True
                    Me.Activate()

                    ' Clears the cached GPS data, so fix quality is judged only from data received
                    ' after this reconnection.
                    _GPS_Daten.Clear()
                    _GPS_Daten.TrimExcess()

                    Antennentest_Text_anhängen("Auf Fix warten...")

                    sWatch = New Stopwatch
                    sWatch.Reset()
                    sWatch.Start()

                    Quality = Double.MaxValue
                    ' The INI value has its point replaced by a comma before conversion with the
                    ' current culture, so "0.5" is read as "0,5".
                    Dim MIN_KQ As Double = Convert.ToDouble(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Antennentest_MinKQ).Replace(".", ","))

                    ' Checks quality about once per second. A value of 0 or less counts as no
                    ' value and keeps the loop waiting.
                    Do Until Quality < MIN_KQ
                        Epoche = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epoche_aus_Cache(_GPS_Daten)

                        Quality = Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(_GPS_Daten)
                        If Quality <= 0 Then Quality = Double.MaxValue

                        Antennentest_Warteschleife(1000)

                        If _Antennentest_abbrechen = True Then
                            GoTo Antennentest_Ende
                        ElseIf sWatch.ElapsedMilliseconds > 120000 Then      'nach 120 Sekunden Neustart des nächsten Durchgangs
                            Antennentest_Text_anhängen("Fix-Timeout (Koordinatenqualität > " & MIN_KQ & " m)!")
                            System.Threading.Thread.Sleep(2000)
                            GoTo Antennentest
                        End If
                    Loop
                    sWatch.Stop()

                    ' If the current point still holds epochs, it is saved first through the add
                    ' handler, so the test measurement starts on a fresh point.
                    If _GPS_Punkte(Position_aktuell).Anzahl_der_Epochen > 0 Then
                        Me.cmdHinzu_Click(Me.cmdHinzu, New System.EventArgs)         'vorherigen Punkt speichern
                        Me.cmdAntennentest.SetFocus()
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    'Zweimal messen
                    For i As Integer = 1 To 2
                        Antennentest_Text_anhängen("Nächste Messung in etwa 30 Sekunden...")

                        If Antennentest_Warteschleife(30000) Then
                            ' The number is the base plus i/10, with any comma turned into a
                            ' point. For example, base 100 gives "100.1" and then "100.2".
                            Me.txtPNR_N.Text = (PNR_Nummer + i / 10).ToString.Replace(",", ".") ' ".1", ".2"
                            Antennentest_Text_anhängen("messe PNR " & txtPNR_N.Text)
                            ' The measurement is started by calling the start/stop button handler
                            ' directly.
                            Me.cmdMessung_StartStop_Click(Me.cmdMessung_StartStop, New System.EventArgs)

                            Dim lstCount As Integer = -1

                            'Überprüfung der Anzahl der Epochen
                            Do Until _GPS_Punkte(Position_aktuell).Anzahl_der_Epochen = Epochen_gesamt
                                If _Messung_GGA.Count <> lstCount Then
                                    Antennentest_Text_anhängen("Messung läuft (" & _Messung_GGA.Count & ")")
                                    lstCount = _Messung_GGA.Count
                                End If
                                System.Threading.Thread.Sleep(500)
                                System.Windows.Forms.Application.DoEvents()

                                If _Antennentest_abbrechen = True Then
                                    GoTo Antennentest_Ende
                                End If
                            Loop

                            'auf Ende der Messung warten
                            Do Until Messung_läuft = False
                                System.Threading.Thread.Sleep(1000)
                                System.Windows.Forms.Application.DoEvents()

                                If _Antennentest_abbrechen = True Then
                                    GoTo Antennentest_Ende
                                End If
                            Loop

                            Antennentest_Text_anhängen("Messung abgeschlossen! (" & Zähler_Durchgänge & ". Bestimmung)")
                            Zähler_Durchgänge += 1

                            ' Logs quality and satellite count, then computes coordinates again
                            ' from the raw data to get the largest deviations. These are logged as
                            ' absolute values with three decimals.
                            With _GPS_Punkte(Position_aktuell)
                                Antennentest_Text_anhängen("KQ2D: " & .KQ2D.Replace(",", ".") & ", Satelliten: " & .SV)

                                If _GPS_Punkte(Position_aktuell).Messdaten.Count > 0 Then
                                    Dim Koord_Y As Double
                                    Dim Koord_X As Double
                                    Dim Koord_H As Double
                                    Dim KQ2D As Double = Double.MinValue
                                    Dim KQ1 As Double = Double.MinValue
                                    Dim KQ2 As Double = Double.MinValue
                                    Dim KQ As Double = Double.MinValue
                                    Dim KQ3D As Double = Double.MinValue
                                    Dim KQHOR As Double = Double.MinValue
                                    Dim Horizontalrichtung As Double
                                    Dim max_Abweichung_Epochen As Double = Double.MinValue
                                    Dim max_Abweichung_Mittel As Double = Double.MinValue

                                    Funktionen.GPS.Koordinaten_aus_Messdaten(.Messdaten, Koord_Y, Koord_X, Koord_H, CDbl(Me.txtAntennenhöhe.Value), False, True, _
                                                              KQ2D, KQ1, KQ2, KQ, KQ3D, KQHOR, _
                                                              Horizontalrichtung, False, max_Abweichung_Epochen, max_Abweichung_Mittel, _
                                                              CDbl(Me.txtAntennenhöhe.Value))

                                    Antennentest_Text_anhängen("max. Abweichung Mittel: " & Math.Abs(max_Abweichung_Mittel).ToString("0.000"))
                                    Antennentest_Text_anhängen("max. Abweichung Epochen: " & Math.Abs(max_Abweichung_Epochen).ToString("0.000"))
                                End If
                            End With

                            ' Saves the measured point and switches to page 5, the page whose
                            ' paging item stays visible during the test.
                            Me.cmdHinzu_Click(Me.cmdHinzu, New System.EventArgs)         'vorherigen Punkt speichern
                            Me.DetailView1.CurrentPageIndex = 5
                            System.Windows.Forms.Application.DoEvents()

                            If _Antennentest_abbrechen = True Then
                                GoTo Antennentest_Ende
                            End If

                            ' After the first measurement there is an extra 30 s wait. With the 30
                            ' s wait at the start of the next pass, that makes the announced 60 s.
                            If i = 1 Then
                                Antennentest_Text_anhängen("Nächste Messung in etwa 60 Sekunden...")
                                If Antennentest_Warteschleife(30000) = False Then
                                    GoTo Antennentest_Ende
                                End If
                            End If
                        Else
                            Exit Do
                        End If
                    Next i

                    ' The cycle counter goes up only after both measurements are done.
                    Zähler_Durchläufe += 1
                    Me.itmDurchläufe_Antennentest.Text = CStr(Zähler_Durchläufe)

                    If Globale_Objekte.GPS_Antenne.Antenne_verbunden = True Then                 'bei Bedarf Vrbdg. trennen
                        Antennentest_Text_anhängen("Verbindung wird getrennt...")
                        Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
                    End If

                    ' Pause length is read from the INI. At 0 or less, the code only sleeps 5 s
                    ' and skips the countdown. Otherwise the countdown announces for example 3, 2,
                    ' 1, and each step waits _Speicher_aufräumen_Intervall milliseconds.
                    Dim Wartezeit As Integer = CInt(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Antennentest_Pause))
                    If Wartezeit <= 0 Then
                        System.Threading.Thread.Sleep(5000)
                    End If

                    For i As Integer = Wartezeit To 1 Step -1
                        Antennentest_Text_anhängen("Neue Verbindung in etwa " & i & " Minuten...")
                        If Antennentest_Warteschleife(_Speicher_aufräumen_Intervall) = False Then
                            Exit Do
                        End If
                    Next i

                    ' Each cycle moves the base number up by 100: 100 becomes 200, so the next
                    ' points are 200.1 and 200.2.
                    PNR_Nummer = PNR_Nummer + 100
                Loop

            Catch exp As Exception
                ' After the error dialog, execution continues into the cleanup below.
                Fehlerdialog(exp, "Fehler beim Antennentest!")
            End Try

' The cleanup is reached on cancel, on any exit of the loop and after an exception. It disconnects
' the antenna, restores the hidden pages, clears the running flag and resets the controls.
Antennentest_Ende:
            If Globale_Objekte.GPS_Antenne.Antenne_verbunden = True Then                 'bei Bedarf Vrbdg. trennen
                Antennentest_Text_anhängen("Verbindung wird getrennt...")
                Globale_Objekte.GPS_Antenne.Antenne_trennen(False)
            End If

            For i As Integer = 0 To 4
                DetailView1.Pages(i).PagingItem.Visible = True
            Next i
            Globale_Objekte.Antennentest_läuft = False
            Me.txtEpochen_Antennentest.Enabled = True
            Me.cmdAntennentest.Enabled = True
            Me.cmdAntennentest.Text = "Antennentest starten"
            Aktualisiere_GPS_Verbindungsstatus()
        End If
    End Sub

    ''' <summary>
    ''' Waits in 200 ms steps and pumps messages between steps so the stop button keeps working.
    ''' Returns False as soon as the cancel flag is set and True after the full time; 1000 ms takes
    ''' about five steps.
    ''' </summary>
    Private Function Antennentest_Warteschleife(ByVal Dauer_in_Millisekunden As Integer) As Boolean
        Dim sWatch As New Stopwatch
        sWatch.Start()

        Do Until sWatch.ElapsedMilliseconds >= Dauer_in_Millisekunden
            System.Threading.Thread.Sleep(200)
            System.Windows.Forms.Application.DoEvents()

            If _Antennentest_abbrechen = True Then
                Return False
            End If
        Loop

        Return True
    End Function

#End Region

#Region "Punktverschub = Flächenbilanzausgleich"

    ''' <summary>
    ''' The dialog opens only when its form reports that points are there. Only OK recomputes the
    ''' shift and refreshes the button.
    ''' </summary>
    Private Sub cmdPunktverschub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPunktverschub.Click
        Try
            Using MessPV As New frmGPS_Messung_Punktverschub
                'Punkte vorhanden?
                If MessPV.Punkte_vorhanden Then
                    If MessPV.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        'Punktverschub initialisieren
                        initialisiere_Punktverschub()
                    End If
                Else
                    Messagebox_mit_Standardbuttons_anzeigen("Punktverschub nicht möglich:" & System.Environment.NewLine & System.Environment.NewLine & "Mindestens ein Altpunkt muss als gleichnamiger Neupunkt per GPS aufgenommen worden sein.")
                End If
            End Using
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler im GPS - Punktverschubdialog!")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the four shift fields from the point-number list. Any nonzero distance or direction
    ''' switches the button to red, showing the distance and a direction icon; otherwise the default
    ''' look comes back.
    ''' </summary>
    Private Sub initialisiere_Punktverschub()
        Funktionen.GPS.Punktverschub(Funktionen.GPS.Punktverschub_Punktnummernliste, _Punktverschub_dX, _Punktverschub_dY, _Punktverschub_Strecke, _Punktverschub_Richtung)

        If _Punktverschub_Strecke <> 0 OrElse _Punktverschub_Richtung <> 0 Then
            'Beschriftung, Icon, Umbruch der Buttoninfo
            Me.cmdPunktverschub.ForeColor = System.Drawing.Color.Red
            ' Three decimals in the current culture, so a distance of 0.0234 is shown rounded to
            ' 0.023.
            Me.cmdPunktverschub.Text = "Verschub = " & _Punktverschub_Strecke.ToString("0.000")
            Me.cmdPunktverschub.ImageDefault = Funktionen.GPS.Punktverschub_Image_zu_Richtung(_Punktverschub_Richtung, 64)
            ' Uses the same icon for VGA displays.
            Me.cmdPunktverschub.ImageVgaDefault = Me.cmdPunktverschub.ImageDefault
            ' Text is left-aligned only on portrait screens. Otherwise the alignment stays as it
            ' was, while the else branch always centres it.
            If ist_Hochformat_Bildschirm() Then Me.cmdPunktverschub.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleLeft

            'Sonderbehandlung für Abstickung der Dreieckslinie: leider kann nur die Vordergundfarbe geändert werden, Envelopefarbe nicht, daher muss Vordergrundfarbe während der Abstickung auf Rot gestellt werden.
            Me.HeaderAbsteckungDL.LabelForeColor = System.Drawing.Color.Red
            Me.HeaderAbsteckungDQ.LabelForeColor = System.Drawing.Color.Red
        Else
            'Beschriftung, Icon, Umbruch der Buttoninfo
            Me.cmdPunktverschub.ForeColor = System.Drawing.Color.Black
            Me.cmdPunktverschub.Text = "Punktverschub"
            Me.cmdPunktverschub.ImageDefault = Nothing
            Me.cmdPunktverschub.ImageVgaDefault = Nothing
            Me.cmdPunktverschub.TextAlignment = Resco.Controls.OutlookControls.Alignment.MiddleCenter

            'Sonderbehandlung für Abstickung der Dreieckslinie: leider kann nur die Vordergundfarbe geändert werden, Envelopefarbe nicht, daher muss Vordergrundfarbe während der Abstickung auf Rot gestellt werden.
            Me.HeaderAbsteckungDL.LabelForeColor = System.Drawing.Color.Black
            Me.HeaderAbsteckungDQ.LabelForeColor = System.Drawing.Color.Black
        End If

        ' Forces the button to redraw with its new text, icon and colour.
        Me.cmdPunktverschub.Update()
    End Sub

#End Region

#Region "Polygontopografie"
    ''' <summary>
    ''' Index 1 of the mode box selects polygon topography, and any other index selects standard
    ''' topography. Polygon mode hides the attribute fields and clears their line breaks so the
    ''' remaining fields move together. Only polygon mode shows the line-type items.
    ''' </summary>
    Private Sub cmbTopografieModus_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbTopografieModus.Changed
        If Me.cmbTopografieModus.SelectedIndex = 1 Then 'Polygontopografie
            Me.txtABM.Visible = False
            Me.txtGST.Visible = False
            Me.txtGST.NewLine = False

            Me.txtDES.Visible = False
            Me.cmbOA.Visible = False
            Me.txtKST.NewLine = False

            Me.Item46.Visible = False
            Me.Item46.NewLine = False
            Me.Item47.Visible = False
            Me.Item47.NewLine = False
            Me.txtSH.NewLine = False

            Me.txtSH.ItemWidth = 100
            Me.txtSY.ItemWidth = 90
            ' In polygon mode the widths are scaled only outside edit mode. In edit mode the raw
            ' 100 and 90 are used; with a factor of 2 they would become 200 and 180.
            If _Bearbeiten_Modus = False Then
                Me.txtSH.ItemWidth = CInt(Me.txtSH.ItemWidth * Globale_Objekte.Skalierungsfaktor_X)
                Me.txtSY.ItemWidth = CInt(Me.txtSY.ItemWidth * Globale_Objekte.Skalierungsfaktor_X)
            End If

            ' On portrait screens the hidden fields get width 0. Standard mode gives them the
            ' scaled width back.
            If ist_Hochformat_Bildschirm() = True Then
                Me.txtABM.ItemWidth = 0
                Me.txtDES.ItemWidth = 0
                Me.txtGST.ItemWidth = 0
                Me.cmbOA.ItemWidth = 0
            End If

            Me.ItemAGLinienartOben.Visible = True
            Me.ItemAGLinienartUnten.Visible = True
            Me.itmAGLinienart.Visible = True
        Else    'Standardtopografie
            Me.txtABM.Visible = True
            Me.txtGST.Visible = True
            Me.txtGST.NewLine = True

            Me.txtDES.Visible = True
            Me.cmbOA.Visible = True
            Me.txtKST.NewLine = True

            Me.Item46.Visible = True
            Me.Item46.NewLine = True
            Me.Item47.Visible = True
            Me.Item47.NewLine = True
            Me.txtSH.NewLine = True

            ' Standard widths are always scaled; a factor of 1.5 turns 120 into 180.
            Me.txtSH.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)
            Me.txtSY.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)

            If ist_Hochformat_Bildschirm() = True Then
                Me.txtABM.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)
                Me.txtDES.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)
                Me.txtGST.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)
                Me.cmbOA.ItemWidth = CInt(120 * Globale_Objekte.Skalierungsfaktor_X)
            End If

            Me.ItemAGLinienartOben.Visible = False
            Me.ItemAGLinienartUnten.Visible = False
            Me.itmAGLinienart.Visible = False
        End If
    End Sub
#End Region

End Class
