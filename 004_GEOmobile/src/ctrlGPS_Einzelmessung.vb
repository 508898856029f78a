''' <summary>
''' Runs a single GPS point measurement inside a form control. A timer polls NMEA lines, either from
''' GPS_Antenne or, in a test mode toggled with F2, from a gps.txt file. It parses them into the
''' shared _GPS_Daten buffer and refreshes the satellite, DOP, coordinate-quality and connection
''' indicators. Start/Stop toggles recording; while recording, each tick with valid data passes the
''' buffer to Funktionen.GPS.Vermerke_Messdaten together with the per-sentence lists and running
''' maxima. Stopping checks those maxima against the project limits, offers to discard the
''' measurement and otherwise computes _GPS_Punktdaten, whose outcome is exposed through
''' DialogResult. KeyDown and KeyPress have no Handles clause and must be forwarded by the caller,
''' and Schließen_und_Aufräumen releases the buffer, so it has to be the last call.
''' </summary>
Public Class ctrlGPS_Einzelmessung

  ''' <summary>
  ''' Check modes and limits are copied from Parameter once in the constructor, so later parameter
  ''' changes do not affect an open control.
  ''' </summary>
  Dim _GPS_KQ_prüfen_DB As Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert
  Dim _GPS_DOP_prüfen_DB As Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert
  Dim _GPS_KQ_Grenzwert, _GPS_DOP_Grenzwert, _GPS_Epochen_Grenzwert As Double
  ''' <summary>
  ''' Selects the file source in tmr_GPS_Daten_Tick; it is only set to True after the file was found
  ''' and both stream fields were opened in KeyDown.
  ''' </summary>
  Dim _Daten_aus_Datei_Testmodus As Boolean
  Dim _Daten_aus_Datei_FileStream As System.IO.FileStream
  Dim _Daten_aus_Datei_StreamReader As System.IO.StreamReader
  ''' <summary>
  ''' Stays None until cmdÜbernehmen_Click (OK) or cmdAbbrechen_Click (Cancel) sets it; the control
  ''' itself closes nothing.
  ''' </summary>
  Dim _DialogResult As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.None

  ''' <summary>
  ''' Recording flag checked by Daten_auswerten on every tick; a measurement is only recorded while
  ''' it is True.
  ''' </summary>
  Dim _Messung_läuft As Boolean = False
  ''' <summary>
  ''' One list per NMEA sentence type collected during a running measurement; all five are cleared
  ''' at each start and whenever a measurement is discarded.
  ''' </summary>
  Dim _Messung_GGQ As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
  Dim _Messung_LLQ As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
  Dim _Messung_GGA As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
  Dim _Messung_GSA As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
  Dim _Messung_GST As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
  ''' <summary>
  ''' Last records of each type, passed along with the lists to Vermerke_Messdaten on every
  ''' recording tick.
  ''' </summary>
  Dim _Messung_letzter_GGQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
  Dim _Messung_letzter_LLQ_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
  Dim _Messung_letzter_GGA_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
  Dim _Messung_letzter_GSA_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
  Dim _Messung_letzter_GST_Satz As Global.NorbeTia.GPS.GPS_Datensatz = Nothing
  Dim _Messung_letzte_BasisStation As String = ""
  Dim _Messung_SV As Integer
  ''' <summary>
  ''' Running maxima handed to Vermerke_Messdaten and compared with the _GPS_*_Grenzwert limits in
  ''' GPS_Messdaten_auswerten; zeroed at each start.
  ''' </summary>
  Dim _Messung_max_KQ, _Messung_max_DOP, _Messung_max_Abweichung_Epochen As Double

  Dim _GPS_Punktdaten As New GPS_Punkt(0)
  Dim _Antennenhöhe As Double
  ''' <summary>
  ''' Started on the first timer tick; every 180000 ms (3 minutes) the tick refills the buffer from
  ''' the cache and calls GC_Release.
  ''' </summary>
  Dim _Speicher_aufräumen As New Stopwatch

  ''' <summary>
  ''' Set by Daten_auswerten when a valid sentence arrives and cleared 6 seconds after the last one;
  ''' starting a measurement is refused while it is False.
  ''' </summary>
  Dim _GPS_Daten_Übertragung_aktiv As Boolean = False
  Dim _GPS_Daten_Übertragung_zuletzt As DateTime
  ''' <summary>
  ''' Shared buffer of parsed sentences: Daten_auswerten appends to it, the status display and
  ''' Vermerke_Messdaten read from it, and an F2 mode change or Schließen_und_Aufräumen empties it.
  ''' </summary>
  Dim _GPS_Daten As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)

  ''' <summary>
  ''' The -1 starting values never equal a real count or fix code, so the first status pass always
  ''' draws every indicator.
  ''' </summary>
  Dim _letzte_Anzahl_Satelliten_Gesamt As Integer = -1
  Dim _letzte_Anzahl_Satelliten_GPS As Integer = -1
  Dim _letzter_Fix_Status As Integer = -1
  Dim _letzter_Antennen_Status As Boolean
  Dim _letzter_Daten_Status As Boolean
  ''' <summary>
  ''' False until GPS_Status_anzeigen has run once; forces the first full draw regardless of the
  ''' remembered values.
  ''' </summary>
  Dim _GPS_Status_Ausgangswerte_angezeigt As Boolean

  Sub New()
    InitializeComponent()
    ' The first status pass runs before any data has arrived, so it shows zero satellites and fix
    ' code 3 without consulting the thresholds, which are loaded only below.
    GPS_Status_anzeigen()
    tmr_GPS_Daten.Enabled = True

    Skalieren(Me, 0, 0)

    Leeren()

    _GPS_KQ_prüfen_DB = Parameter.GPS_KQ_prüfen_interpretiert
    _GPS_DOP_prüfen_DB = Parameter.GPS_DOP_prüfen_interpretiert
    _GPS_KQ_Grenzwert = Parameter.GPS_KQ_max
    _GPS_DOP_Grenzwert = Parameter.GPS_DOP_max
    _GPS_Epochen_Grenzwert = Parameter.GPS_Abweichung_Epochen_max
    ' The label tells the user whether the shown quality is horizontal only (2D) or includes
    ' height (3D), matching the KQ value selected in GPS_Status_anzeigen.
    Select Case _GPS_KQ_prüfen_DB
      Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
          txtKQ_2D_3D.Label = "2D KQ:"
      Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
          txtKQ_2D_3D.Label = "3D KQ:"
    End Select
    ' The same setting picks HDOP or PDOP as the value maximised in GPS_Status_anzeigen.
    Select Case _GPS_DOP_prüfen_DB
      Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
        txtDOP.Label = "HDOP:"
      Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
        txtDOP.Label = "PDOP:"
    End Select
  End Sub
  ''' <summary>
  ''' Only this property reports the outcome; it is None while the user has neither taken over nor
  ''' cancelled.
  ''' </summary>
  ReadOnly Property DialogResult() As System.Windows.Forms.DialogResult
    Get
        Return _DialogResult
    End Get
  End Property
  Private Property Messung_läuft() As Boolean
    Get
      Return _Messung_läuft
    End Get
    Set(ByVal value As Boolean)
        _Messung_läuft = value
    End Set
  End Property
  Private Sub Leeren()
    itmY.Text = "-"
    itmX.Text = "-"
    itmZ.Text = "-"
    txtKQ_2D_3D.Text = "-"
    txtDOP.Text = "-"
  End Sub
  ''' <summary>
  ''' Called while a measurement is running (a rejected epoch or Escape). It empties the lists
  ''' first, so the Start/Stop call takes the stop branch with no GGA data: the limit check is
  ''' skipped and cmdÜbernehmen stays disabled.
  ''' </summary>
  Private Sub Messung_Verwerfen()
    _Messung_GGQ.Clear()
    _Messung_LLQ.Clear()
    _Messung_GGA.Clear()
    _Messung_GSA.Clear()
    _Messung_GST.Clear()
    _Messung_SV = 0
    cmdMessung_StartStop_Click(Nothing, New EventArgs)
    cmdMessung_StartStop.Focus()
  End Sub
  Private Sub cmdÜbernehmen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdÜbernehmen.Click
    ' Taking over is ignored until a measurement has produced point data, so DialogResult never
    ' becomes OK for an empty point.
    If _GPS_Punktdaten.Messdaten.Count <= 0 Then
      Exit Sub
    End If
    _DialogResult = Windows.Forms.DialogResult.OK
  End Sub
  Private Sub cmdAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
    _DialogResult = Windows.Forms.DialogResult.Cancel
  End Sub
  ''' <summary>
  ''' Toggles the measurement: the Start/Stop decision is taken from Messung_läuft before anything
  ''' changes.
  ''' </summary>
  Private Sub cmdMessung_StartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMessung_StartStop.Click
    cmdÜbernehmen.Enabled = False
    itmY.Text = "-"
    itmX.Text = "-"
    itmZ.Text = "-"

    Dim Messung_Starten As Boolean = Not Messung_läuft
    ' Starting resets all collected data, maxima and the base-station marker, so no epoch from an
    ' earlier run can flow into the new point.
    If Messung_Starten Then
      _Messung_letzter_GGA_Satz = Nothing
      _Messung_GGA.Clear()
      _Messung_LLQ.Clear()
      _Messung_GGQ.Clear()
      _Messung_GSA.Clear()
      _Messung_GST.Clear()
      _Messung_SV = 0
      _GPS_Punktdaten.Messdaten.Clear()
      _Messung_max_KQ = 0
      _Messung_max_DOP = 0
      _Messung_max_Abweichung_Epochen = 0
      _Messung_letzte_BasisStation = ""
    Else
      'Damit ggf. die Aufzeichnung der Messdaten beendet wird:
      Messung_läuft = False
    End If


    '************************************************************
    'Wurde der Status geändert?
    If Messung_Starten And Not _GPS_Daten_Übertragung_aktiv Then
      Messung_läuft = False
      Messagebox_mit_Standardbuttons_anzeigen("Keine aktuellen GPS-Daten vorhanden!" & System.Environment.NewLine & System.Environment.NewLine & _
                                              "Bitte prüfen Sie, ob eine Verbindung zum Empfänger besteht.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
      Exit Sub
    End If

    ' Called on both paths with the shared buffer before the measurement state changes.
    Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(_GPS_Daten, 3, True)

    If Messung_Starten Then
      ' The delay and the button caption run before Messung_läuft is set True at the end, so ticks
      ' processed during this wait record nothing.
      Funktionen.GPS.Messungsverzögerung(cmdMessung_StartStop)
      Sound_abspielen(Midevo_Sound.Messung_läuft)
      cmdMessung_StartStop.Text = "Stop (0)"
    Else
      Sound_abspielen(Midevo_Sound.Messung_beendet)
      cmdMessung_StartStop.Text = "Messung starten"
      ' Stopping evaluates the collected lists; on auto-stop or discard this is the same path.
      GPS_Messdaten_auswerten(_Messung_GGQ, _Messung_GGA, _Messung_GSA, _Messung_LLQ, _Messung_GST)
    End If
    ' Forces the new caption to paint immediately, and DoEvents lets pending messages run before
    ' the recording flag flips.
    cmdMessung_StartStop.Update()
    cmdMessung_StartStop.Refresh()
    cmdMessung_StartStop.Invalidate()
    Application.DoEvents()

    ' Recording begins (or stays ended) only here, after the delay, sound and caption updates
    ' above.
    Messung_läuft = Messung_Starten
  End Sub
  ReadOnly Property GPS_Punktdaten() As GPS_Punkt
    Get
        Return _GPS_Punktdaten
    End Get
  End Property
  Property Antennenhöhe() As Double
    Get
        Return _Antennenhöhe
    End Get
    Set(ByVal value As Double)
        _Antennenhöhe = value
    End Set
  End Property
  ''' <summary>
  ''' Checks the maxima against the limits, lets the user discard, and otherwise derives the point
  ''' via GPS_Messdaten_zu_Punkteigenschaften, then shows Y/X/Z. The limit check is skipped entirely
  ''' when no GGA epoch was collected.
  ''' </summary>
  Private Sub GPS_Messdaten_auswerten(ByVal Messdaten_GGQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GGA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GSA As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_LLQ As List(Of Global.NorbeTia.GPS.GPS_Datensatz), ByVal Messdaten_GST As List(Of Global.NorbeTia.GPS.GPS_Datensatz))
    _GPS_Punktdaten.Messdaten.Clear()

    'Messdaten verarbeiten
    If Messdaten_GGA.Count > 0 Then
      Dim Fehlertext As String = ""
      ' Each exceeded limit adds one paragraph; for example a KQ maximum of 0.123 against a limit
      ' of 0.050 adds "(KQ: 0.123 m > Grenzwert: 0.050 m)", and a second paragraph is separated by
      ' a blank line.
      If _Messung_max_KQ > _GPS_KQ_Grenzwert Then
        Fehlertext = "Grenzwert für KQ wurde überschritten " & "(KQ: " & _Messung_max_KQ.ToString("0.000") & " m > " & "Grenzwert: " & _GPS_KQ_Grenzwert.ToString("0.000") & " m)!"
      End If
      If _Messung_max_DOP > _GPS_DOP_Grenzwert Then
        If Fehlertext <> "" Then
            Fehlertext = Fehlertext & System.Environment.NewLine & System.Environment.NewLine
        End If
          Fehlertext = Fehlertext & "Grenzwert für DOP wurde überschritten " & "(DOP: " & _Messung_max_DOP.ToString("0.0") & " > " & "Grenzwert: " & _GPS_DOP_Grenzwert.ToString("0.0") & ")!"
      End If
      If _Messung_max_Abweichung_Epochen > _GPS_Epochen_Grenzwert Then
        If Fehlertext <> "" Then
            Fehlertext = Fehlertext & System.Environment.NewLine & System.Environment.NewLine
        End If
          Fehlertext = Fehlertext & "Grenzwert für die max. Abweichung zwischen den Epochen wurde überschritten" & " " & "(" & _Messung_max_Abweichung_Epochen.ToString("0.000") & " m > " & "Grenzwert: " & _GPS_Epochen_Grenzwert.ToString("0.000") & " m)!"
      End If
      If Fehlertext <> "" Then
        Fehlertext = Fehlertext & System.Environment.NewLine & System.Environment.NewLine & "Messung verwerfen?"
        ' Button2 is passed as default, so a plain confirm keeps the measurement rather than
        ' discarding it.
        Dim ergeb As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen(Fehlertext, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, _
                                                                                        MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        ' Discarding empties the lists and zeroes the coordinates, then jumps straight to the
        ' display, which shows "-" because Y is 0.
        If ergeb = MsgBoxResult.Yes Then
          _Messung_GGQ.Clear()
          _Messung_LLQ.Clear()
          _Messung_GGA.Clear()
          _Messung_GSA.Clear()
          _Messung_GST.Clear()
          _Messung_SV = 0
          _GPS_Punktdaten.Y_Koordinate = 0
          _GPS_Punktdaten.X_Koordinate = 0
          _GPS_Punktdaten.Z_Koordinate = 0
          cmdMessung_StartStop.Focus()
          GoTo Punktkoordinaten_anzeigen
        Else
          ' Keeping the measurement zeroes the maxima so the same exceedance is not reported again
          ' by a later evaluation of these lists.
          _Messung_max_KQ = 0
          _Messung_max_DOP = 0
          _Messung_max_Abweichung_Epochen = 0
        End If
      End If
    End If

    'Berechnung der Punktwerte:
    Funktionen.GPS.GPS_Messdaten_zu_Punkteigenschaften(_GPS_Punktdaten, Messdaten_GGQ, Messdaten_GGA, Messdaten_GSA, Messdaten_LLQ, _
                                                           Messdaten_GST, _Messung_SV, _Antennenhöhe, 0)
    If Messdaten_GGA.Count > 0 Then
      cmdÜbernehmen.Enabled = True
      cmdÜbernehmen.Focus()
    End If

Punktkoordinaten_anzeigen:
    'Punktkoordinaten anzeigen:
    If _GPS_Punktdaten.Y_Koordinate = 0 = False Then
      itmY.Text = _GPS_Punktdaten.Y_Koordinate.ToString("0.000")
      itmX.Text = _GPS_Punktdaten.X_Koordinate.ToString("0.000")
      itmZ.Text = _GPS_Punktdaten.Z_Koordinate.ToString("0.000")
    Else
      itmY.Text = "-"
      itmX.Text = "-"
      itmZ.Text = "-"
    End If
  End Sub
  Private Sub tmr_GPS_Daten_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_GPS_Daten.Tick
    ' The timer is stopped for the whole tick and re-enabled at Ende, so a slow tick, a message
    ' box or an exception never leads to overlapping ticks.
    tmr_GPS_Daten.Enabled = False

    '#######################################################################
    '.. Timer stoppen
    '#######################################################################
    If _Speicher_aufräumen.IsRunning = False Then _Speicher_aufräumen.Start()
    '#######################################################################
    '.. Unbenötigten Speicher freigeben, als auch die Cache-Dateien säubern
    '#######################################################################
    If _Speicher_aufräumen.ElapsedMilliseconds >= 180000 Then
      _Speicher_aufräumen.Reset()
      '.. GPS-Eporchen aus dem Cache holen
      Global.NorbeTia.GPS.Funktionen.Hole_letzte_GPS_Daten_aus_Cache(_GPS_Daten, 3, True)
      '.. Speicher bereinigen
      GC_Release(50, 50)
    End If

    Try
      '###############################################################
      '.. Test-Modus: Daten aus Datei lesen
      '###############################################################
      If _Daten_aus_Datei_Testmodus Then
        ' The reader is only present after F2 opened the file, so a tick with the test flag set
        ' but no stream only refreshes the status.
        If Not _Daten_aus_Datei_StreamReader Is Nothing And Not _Daten_aus_Datei_FileStream Is Nothing Then
          ' Rewinding at end of file replays the recording in a loop.
          If _Daten_aus_Datei_StreamReader.EndOfStream Then _Daten_aus_Datei_StreamReader.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)  'Am Dateiende erneut starten

          Dim GPS_Daten_Liste As New List(Of String)
          ' Up to four lines are read per tick to simulate a steady sentence rate; fewer are read
          ' when the file ends mid-batch.
          For i As Integer = 1 To 4
            If Not _Daten_aus_Datei_StreamReader.EndOfStream Then
              GPS_Daten_Liste.Add(_Daten_aus_Datei_StreamReader.ReadLine)
            End If
          Next
          For i As Integer = 0 To GPS_Daten_Liste.Count - 1
            ' Only when "$" is found after position 0 is the leading text cut off; a line starting
            ' with "$" or without any "$" (IndexOf -1) is kept as read.
            If GPS_Daten_Liste.Item(i).IndexOf("$") >= 1 Then
              'und eventuelle Sonderzeichen abschneiden
              GPS_Daten_Liste.Item(i) = GPS_Daten_Liste.Item(i).Substring(GPS_Daten_Liste.Item(i).IndexOf("$")).Trim
            End If
          Next
          Me.Daten_auswerten(GPS_Daten_Liste)
        End If
        Me.GPS_Status_anzeigen()
        ' Skips the antenna path so file and receiver data never mix in one tick.
        GoTo Ende
      End If

      '###############################################################
      '.. normaler Modus: Daten von der GPS-Antenne holen:
      '###############################################################
      If Not GPS_Antenne Is Nothing Then
        ' GPS_Antenne is a shared object; when it is Nothing, nothing is parsed, and after 6
        ' seconds the transmission flag drops.
        Daten_auswerten(GPS_Antenne.Hole_NMEA_Daten)
      End If
      Me.GPS_Status_anzeigen()

    Catch ex As Exception
      ' Exceptions are swallowed so the timer keeps running; control still reaches Ende and
      ' re-enables it.
      If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
    End Try


Ende:
    tmr_GPS_Daten.Enabled = True
  End Sub
  ''' <summary>
  ''' Parses raw sentence lines into the shared buffer, updates the transmission flag and, while
  ''' recording, feeds the measurement and checks for auto-stop. The passed list is emptied
  ''' afterwards.
  ''' </summary>
  Private Sub Daten_auswerten(ByVal Datensätze As List(Of String))
    Dim GPS_Daten_empfangen As Boolean
    For i As Integer = 0 To Datensätze.Count - 1
      If Datensätze.Item(i).Trim <> "" Then
        ' Blank lines are skipped; a sentence whose Datensatz_ok is False is dropped and does not
        ' count as received.
        Dim M_GSD As New Global.NorbeTia.GPS.GPS_Datensatz(Datensätze.Item(i), True)
        If M_GSD.Datensatz_ok Then
          GPS_Daten_empfangen = True
          _GPS_Daten.Add(M_GSD)
        End If
      End If
    Next
    ' The caller's list is emptied and shrunk, so the lines cannot be processed twice.
    Datensätze.Clear()
    Datensätze.TrimExcess()

    '#######################################################################
    'Wurde eine Übertragung erkannt?
    '#######################################################################
    If GPS_Daten_empfangen = True Then
      _GPS_Daten_Übertragung_zuletzt = Now
      _GPS_Daten_Übertragung_aktiv = True
    ElseIf DateDiff(DateInterval.Second, _GPS_Daten_Übertragung_zuletzt.AddSeconds(6), Now) >= 0 Then
      _GPS_Daten_Übertragung_aktiv = False
    End If

    '#######################################################################
    'Wurde bereits die Aufzeichnung einer Messung gestartet?
    '#######################################################################
    If Messung_läuft Then
      ' Recording happens only on ticks that delivered at least one valid sentence; empty ticks
      ' leave the lists untouched.
      If GPS_Daten_empfangen Then
        Dim Anzahl_Epochen As Integer
        ' A False result discards the whole measurement via Messung_Verwerfen; the last-record
        ' fields, maxima and SV are passed along on every call.
        If Funktionen.GPS.Vermerke_Messdaten(_GPS_Daten, _Messung_GGQ, _Messung_LLQ, _Messung_GGA, _Messung_GSA, _Messung_GST, _
                _Messung_letzter_GGQ_Satz, _Messung_letzter_LLQ_Satz, _Messung_letzter_GGA_Satz, _Messung_letzter_GSA_Satz, _Messung_letzter_GST_Satz, _
                _Messung_letzte_BasisStation, _Messung_SV, _GPS_KQ_prüfen_DB, _GPS_DOP_prüfen_DB, _
                _Messung_max_KQ, _Messung_max_DOP, Not _Daten_aus_Datei_Testmodus, _Messung_max_Abweichung_Epochen, Double.MinValue, 0) = False Then
          Messung_Verwerfen()
        Else
          '#################################################################
          'Wird die Messung automatisch beendet?
          '#################################################################
          Anzahl_Epochen = _Messung_GGA.Count
          cmdMessung_StartStop.Text = "Stop (" & Anzahl_Epochen & ")"
          ' With auto-stop enabled and, say, GPS_Messung_beenden_Epochen = 10, the 10th GGA record
          ' triggers the stop path and the evaluation immediately.
          If Parameter.GPS_Messung_beenden = True AndAlso Anzahl_Epochen >= Parameter.GPS_Messung_beenden_Epochen Then
            cmdMessung_StartStop_Click(Nothing, New EventArgs)
          End If
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Derives satellite counts, DOP, a fix code and connection flags from the newest cached epoch
  ''' and redraws only what changed since the last pass. The results are remembered in the _letzte_*
  ''' fields at the end.
  ''' </summary>
  Private Sub GPS_Status_anzeigen()
    Dim Anzahl_Satelliten_Gesamt, Anzahl_Satelliten_GPS As Integer
    Dim GPS_Epoche As Global.NorbeTia.GPS.GPS_Epoche = Nothing

    '*************************************************************************************************
    'Anzahl Satelliten...
    '    Aktuellste Epoche holen, wenn eine Übertragung als aktiv erkannt wurde:
    '*************************************************************************************************
    If _GPS_Daten_Übertragung_aktiv Then
      ' Without an active transmission no epoch is taken, so the display falls back to zero
      ' satellites and fix code 3.
      GPS_Epoche = Global.NorbeTia.GPS.Funktionen.Hole_aktuellste_Epoche_aus_Cache(_GPS_Daten)
    End If
    If Not GPS_Epoche Is Nothing AndAlso GPS_Epoche.GSA.Count > 0 Then
      ' The first GSA record's timestamp decides freshness: older than 15 seconds discards the
      ' whole epoch, not just its GSA part.
      If DateDiff(DateInterval.Second, GPS_Epoche.GSA.Item(0).Datum_und_Uhrzeit.AddSeconds(15), Now) > 0 Then
        'GSA-Satz ist veraltet (vor 15 Sekunden geändert) und wird nicht berücksichtigt:
        GPS_Epoche = Nothing
      End If
    End If
    '################################################################################################
    'Wieviele Satelliten werden verwendet? (2D- und 3D-lösung)
    '################################################################################################
    If Not GPS_Epoche Is Nothing Then
      If GPS_Epoche.GSA.Count > 0 Then
        ' Satellites are counted once by number across all GSA records of the epoch. For example,
        ' GSA 1 with 5 (GPS) and 12 (GPS) plus GSA 2 with 12 (GPS) and 70 (GPS_oder_GLONAS) gives
        ' a total of 3 and a GPS count of 2.
        Dim verwendeteSatelliten As New List(Of Integer)
        For gsa As Integer = 0 To GPS_Epoche.GSA.Count - 1
          For Satellit As Integer = 0 To GPS_Epoche.GSA.Item(gsa).Daten_GSA.verwendete_Satelliten.Count - 1
            With GPS_Epoche.GSA.Item(gsa).Daten_GSA.verwendete_Satelliten.Item(Satellit)
              If verwendeteSatelliten.Contains(.Satelliten_Nummer) Then
              Else
                Select Case GPS_Epoche.GSA.Item(gsa).Daten_GSA.verwendete_Satelliten.Item(Satellit).Satelliten_Art
                  Case Global.NorbeTia.GPS.GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS_oder_GLONAS
                    Anzahl_Satelliten_Gesamt += 1
                  Case Global.NorbeTia.GPS.GPS_Datensatz.GSA.verwendeter_Satellit.mögliche_Satelliten_Arten.GPS
                    Anzahl_Satelliten_Gesamt += 1
                    Anzahl_Satelliten_GPS += 1
                End Select
                ' Kinds other than the two matched above are added to the list but counted in
                ' neither total.
                verwendeteSatelliten.Add(.Satelliten_Nummer)
              End If
            End With
          Next
        Next
      Else
        '.. GSA-Daten sind gerade nicht verfügbar, d.h. die letzten Werte werden angezeigt:
        Anzahl_Satelliten_Gesamt = _letzte_Anzahl_Satelliten_Gesamt
        Anzahl_Satelliten_GPS = _letzte_Anzahl_Satelliten_GPS
      End If
    Else
      '.. Verbindung zum GPS-Empfänger ist gestört:
      Anzahl_Satelliten_Gesamt = 0
      Anzahl_Satelliten_GPS = 0
    End If

    'Anzahl Satelliten anzeigen:
    If _letzte_Anzahl_Satelliten_Gesamt <> Anzahl_Satelliten_Gesamt OrElse _GPS_Status_Ausgangswerte_angezeigt = False Then
      Zeige_Satelliten_Summe(Anzahl_Satelliten_Gesamt)
    End If
    If _letzte_Anzahl_Satelliten_GPS <> Anzahl_Satelliten_GPS OrElse _GPS_Status_Ausgangswerte_angezeigt = False Then
      Zeige_Satelliten_GPS(Anzahl_Satelliten_GPS)
    End If

    '#################################################################################################
    'Wert für DOP bestimmen und anzeigen (Höchsten wert verwenden, wenn mehere GSA-Sätze vorhanden sind)
    '#################################################################################################
    Dim DOP As Double = -1
    If Not GPS_Epoche Is Nothing AndAlso GPS_Epoche.GSA.Count > 0 Then
      For gsa As Integer = 0 To GPS_Epoche.GSA.Count - 1
        Dim akt_DOP As Double
        Select Case _GPS_DOP_prüfen_DB
          Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.HDOP
            akt_DOP = GPS_Epoche.GSA.Item(gsa).Daten_GSA.HDOP
            If DOP < akt_DOP Then DOP = akt_DOP
          Case Projekt_Parameter.enum_GPS_DOP_prüfen_interpretiert.PDOP
            akt_DOP = GPS_Epoche.GSA.Item(gsa).Daten_GSA.PDOP
            If DOP < akt_DOP Then DOP = akt_DOP
        End Select
      Next
    End If
    If DOP <= 0 Then
      txtDOP.Value = "-"
    Else
      txtDOP.Value = DOP.ToString("0.0")
    End If

    '#################################################################################################
    'Wert für die Koordinatenqualität bestimmen und anzeigen:
    '#################################################################################################
    Dim Fix As Integer
    If Not GPS_Epoche Is Nothing AndAlso Anzahl_Satelliten_Gesamt > 0 Then
      '#------------------------------------------------------------------------------------------
      'Bei mehreren GGQ, GST, LLQ-Untersätze (min. 1):
      'wird immer der letzte Untersatz angezeigt!
      '#------------------------------------------------------------------------------------------
      Dim KQ As Double = Double.MaxValue
      If Not GPS_Epoche.GST Is Nothing Then
        Select Case _GPS_KQ_prüfen_DB
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
            KQ = GPS_Epoche.GST.Daten_GST.zweiDimensionaleGenauigkeit
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
            KQ = GPS_Epoche.GST.Daten_GST.dreiDimensionaleGenauigkeit
        End Select
      ElseIf Not GPS_Epoche.GGQ Is Nothing Then
        Select Case _GPS_KQ_prüfen_DB
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
            KQ = GPS_Epoche.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter_2D
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
            KQ = GPS_Epoche.GGQ.Daten_GGQ.Koordinatenqualität_in_Meter
        End Select
      ElseIf Not GPS_Epoche.LLQ Is Nothing Then
        Select Case _GPS_KQ_prüfen_DB
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.nur_Pos
            KQ = GPS_Epoche.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter
          Case Projekt_Parameter.enum_GPS_KQ_prüfen_interpretiert.Pos_und_Höhe
            KQ = GPS_Epoche.LLQ.Daten_LLQ.Koordinatenqualität_in_Meter
        End Select
      End If
      ' Fix code 2 means within the project limit, 1 means below 5 m, 0 means worse or unknown.
      ' With a limit of 0.05 m, a KQ of 0.8 gives 1 and a missing KQ (MaxValue) gives 0.
      If KQ <= _GPS_KQ_Grenzwert Then
        Fix = 2
      ElseIf KQ < 5 Then
        Fix = 1
      Else
        Fix = 0
      End If
      If KQ = Double.MaxValue Then
        txtKQ_2D_3D.Value = "-"
      Else
        txtKQ_2D_3D.Value = KQ.ToString("0.000")
      End If
    Else
      ' Code 3 means no usable epoch or no satellites counted; Zeige_Fix_Status maps it to image
      ' index 3.
      Fix = 3
      txtKQ_2D_3D.Value = "-"
    End If

    'Status anzeigen:
    If _letzter_Fix_Status <> Fix OrElse _GPS_Status_Ausgangswerte_angezeigt = False Then
      Zeige_Fix_Status(Fix)
    End If

    '#################################################################################################
    'Aufzeichnung ist aktiv?
    '#################################################################################################
    If Not GPS_Antenne Is Nothing Then
      'Die GPS-Antenne !
      If GPS_Antenne.Antenne_verbunden OrElse _Daten_aus_Datei_Testmodus Then
        If Not GPS_Epoche Is Nothing AndAlso Not GPS_Epoche.GGA Is Nothing Then
          Zeige_Verbindung_Antenne(True)
        Else
          Zeige_Verbindung_Antenne(False)
        End If
      Else
        Zeige_Verbindung_Antenne(False)
      End If

      'Die Datenübertragung:
      If GPS_Antenne.Echtzeitkorrekturen_verbunden OrElse _Daten_aus_Datei_Testmodus Then
        ' The correction link shows as connected only while the fix code is 2, even if the
        ' receiver reports the link.
        Zeige_Verbindung_Daten(Fix = 2)
      Else
        Zeige_Verbindung_Daten(False)
      End If
    Else
      'Keine GPS-Antenne verfügbar:
      Zeige_Verbindung_Antenne(False)
      Zeige_Verbindung_Daten(False)
    End If

    '#################################################################################################
    '.. neu zeichnen
    '#################################################################################################
    If DetailView1.CurrentPageIndex <> 2 Then
      If (_GPS_Status_Ausgangswerte_angezeigt AndAlso _
              _letzte_Anzahl_Satelliten_Gesamt = Anzahl_Satelliten_Gesamt AndAlso _
              _letzte_Anzahl_Satelliten_GPS = Anzahl_Satelliten_GPS AndAlso _
              _letzter_Fix_Status = Fix) = False OrElse _
             (Not GPS_Antenne Is Nothing AndAlso _letzter_Antennen_Status <> GPS_Antenne.Antenne_verbunden) OrElse _
             (Not GPS_Antenne Is Nothing AndAlso _letzter_Daten_Status <> GPS_Antenne.Echtzeitkorrekturen_verbunden) Then
        DetailView1.Invalidate()
      End If
    End If

    'Statuswerte übernehmen:
    _letzte_Anzahl_Satelliten_Gesamt = Anzahl_Satelliten_Gesamt
    _letzte_Anzahl_Satelliten_GPS = Anzahl_Satelliten_GPS
    _letzter_Fix_Status = Fix
    If Not GPS_Antenne Is Nothing Then
      _letzter_Antennen_Status = GPS_Antenne.Antenne_verbunden
      _letzter_Daten_Status = GPS_Antenne.Echtzeitkorrekturen_verbunden
    Else
      _letzter_Antennen_Status = False
      _letzter_Daten_Status = False
    End If
    _GPS_Status_Ausgangswerte_angezeigt = True
  End Sub
  ''' <summary>
  ''' Fix codes 0 to 2 select the image with the same index, and any other code selects index 3; the
  ''' 64 list is used whenever Skalierungsfaktor_X is not 1.
  ''' </summary>
  Private Sub Zeige_Fix_Status(ByVal Fix As Integer)
    If Skalierungsfaktor_X = 1 Then
      Select Case Fix
        Case 0
          ItemPic_Fix.Image = ImageList_FixStatus.Images(0)
        Case 1
          ItemPic_Fix.Image = ImageList_FixStatus.Images(1)
        Case 2
          ItemPic_Fix.Image = ImageList_FixStatus.Images(2)
        Case Else
          ItemPic_Fix.Image = ImageList_FixStatus.Images(3)
      End Select
    Else
      Select Case Fix
        Case 0
          ItemPic_Fix.Image = ImageList_FixStatus64.Images(0)
        Case 1
          ItemPic_Fix.Image = ImageList_FixStatus64.Images(1)
        Case 2
          ItemPic_Fix.Image = ImageList_FixStatus64.Images(2)
        Case Else
          ItemPic_Fix.Image = ImageList_FixStatus64.Images(3)
      End Select
    End If
  End Sub
  Private Sub Zeige_Satelliten_Summe(ByVal Anzahl As Integer)
    If Skalierungsfaktor_X = 1 Then
      ' The count is clamped to the images available: negative values (the -1 start value) show
      ' image 0, and larger counts show the last image; for example 20 satellites with 13 images
      ' show index 12. The range check uses the ImageList_Sat_S count in both branches.
      If Anzahl >= 0 AndAlso Anzahl < ImageList_Sat_S.Images.Count Then
        ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(Anzahl)
      Else
        If Anzahl < 0 Then
          ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(0)
        Else
          ItemPic_Satelliten_Summe.Image = ImageList_Sat_S.Images(ImageList_Sat_S.Images.Count - 1)
        End If
      End If
    Else
      If Anzahl >= 0 AndAlso Anzahl < ImageList_Sat_S.Images.Count Then
        ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(Anzahl)
      Else
        If Anzahl < 0 Then
          ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(0)
        Else
          ItemPic_Satelliten_Summe.Image = ImageList_Sat_S64.Images(ImageList_Sat_S.Images.Count - 1)
        End If
      End If
    End If
  End Sub
  Private Sub Zeige_Satelliten_GPS(ByVal Anzahl As Integer)
    If Skalierungsfaktor_X = 1 Then
      ' Same clamping as Zeige_Satelliten_Summe; the range check uses the ImageList_Sat_G count in
      ' both branches.
      If Anzahl >= 0 AndAlso Anzahl < ImageList_Sat_G.Images.Count Then
        ItemPic_Satelliten_G_R.Image = ImageList_Sat_G.Images(Anzahl)
      Else
        If Anzahl < 0 Then
          ItemPic_Satelliten_G_R.Image = ImageList_Sat_G.Images(0)
        Else
          ItemPic_Satelliten_G_R.Image = ImageList_Sat_G.Images(ImageList_Sat_G.Images.Count - 1)
        End If
      End If
    Else
      If Anzahl >= 0 AndAlso Anzahl < ImageList_Sat_G.Images.Count Then
        ItemPic_Satelliten_G_R.Image = ImageList_Sat_G64.Images(Anzahl)
      Else
        If Anzahl < 0 Then
          ItemPic_Satelliten_G_R.Image = ImageList_Sat_G64.Images(0)
        Else
          ItemPic_Satelliten_G_R.Image = ImageList_Sat_G64.Images(ImageList_Sat_G.Images.Count - 1)
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Indices 0 and 1 of the connection lists are the antenna images; Zeige_Verbindung_Daten uses
  ''' indices 2 and 3 of the same lists.
  ''' </summary>
  Private Sub Zeige_Verbindung_Antenne(ByVal Verbunden As Boolean)
    If Skalierungsfaktor_X = 1 Then
      If Verbunden = True Then
        ItemPic_Antennenstatus.Image = ImageList_Verbindung.Images(0)
      Else
        ItemPic_Antennenstatus.Image = ImageList_Verbindung.Images(1)
      End If
    Else
      If Verbunden = True Then
        ItemPic_Antennenstatus.Image = ImageList_Verbindung32.Images(0)
      Else
        ItemPic_Antennenstatus.Image = ImageList_Verbindung32.Images(1)
      End If
    End If
  End Sub
  Private Sub Zeige_Verbindung_Daten(ByVal Verbunden As Boolean)
    If Skalierungsfaktor_X = 1 Then
      If Verbunden = True Then
        ItemPic_DatenStatus.Image = ImageList_Verbindung.Images(2)
      Else
        ItemPic_DatenStatus.Image = ImageList_Verbindung.Images(3)
      End If
    Else
      If Verbunden = True Then
        ItemPic_DatenStatus.Image = ImageList_Verbindung32.Images(2)
      Else
        ItemPic_DatenStatus.Image = ImageList_Verbindung32.Images(3)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Takes e ByRef and has no Handles clause, so the host must forward key events here. Keys are
  ''' compared after Tastaturbelegung.Bereinige_Keycode, so a device key mapped to TAB, F10 or F2
  ''' acts like that key.
  ''' </summary>
  Sub KeyDown(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
    ' A key that is mapped to TAB but is not the real Tab key is swallowed and replaced by a
    ' synthetic Tab, with the "+" prefix when Shift is held.
    If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
      e.Handled = True
      Funktionen.SendKeys(If(e.Shift = True, "+", "") & "{TAB}")
      Exit Sub
    ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then
      e.Handled = True
      ' F10 is always consumed, but triggers the take-over only while cmdÜbernehmen is enabled.
      If cmdÜbernehmen.Enabled = True Then
        cmdÜbernehmen_Click(cmdÜbernehmen, New EventArgs)
        Exit Sub
      End If
    Else
      ' Down and Tab move forward, while Up and Shift+Tab move backward, through the three buttons
      ' using the helpers below.
      If (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.Tab AndAlso Not e.Shift) Then
        nächstes_Control()
        e.Handled = True
      End If
      If (e.KeyCode = Keys.Up) OrElse (e.KeyCode = Keys.Tab AndAlso e.Shift) Then
        vorheriges_Control()
        e.Handled = True
      End If

      If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Globale_Objekte.Tastaturbelegung.Taste_F2 Then
        'F2: Test-Modus ein-/ausschalten: Daten aus Datei lesen
          Dim bisher_Test_aktiv As Boolean = _Daten_aus_Datei_Testmodus
          ' Choice 0 ("einschalten") turns the file mode on; any other result, including a
          ' cancelled list, turns it off.
          Dim rückgabe As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("GPS - Daten aus Datei lesen: " & _
                                    If(_Daten_aus_Datei_Testmodus, "aktiv", "inaktiv"), _
                                  If(_Daten_aus_Datei_Testmodus, 1, 0), _
                                     New String() {"einschalten", "ausschalten"}, -1)
          If rückgabe = 0 Then
              _Daten_aus_Datei_Testmodus = True
          Else
              _Daten_aus_Datei_Testmodus = False
          End If
          ' Only a real mode change touches the streams. The buffer is emptied first so sentences
          ' from the old source cannot mix with the new one.
          If bisher_Test_aktiv <> _Daten_aus_Datei_Testmodus Then
              _GPS_Daten.Clear()
              If _Daten_aus_Datei_Testmodus Then
                  Dim Test_Datei_Name As String = System.IO.Path.Combine(ProgrammPfad, "gps.txt")
                  If System.IO.File.Exists(Test_Datei_Name) Then
                      ' FileShare.ReadWrite allows the file to stay open in another program while
                      ' it is replayed; if it is missing, the mode is switched back off after the
                      ' message.
                      _Daten_aus_Datei_FileStream = New System.IO.FileStream(Test_Datei_Name, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                      _Daten_aus_Datei_StreamReader = New System.IO.StreamReader(_Daten_aus_Datei_FileStream, System.Text.Encoding.Default)
                  Else
                      Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Datei '" & Test_Datei_Name & "' ist nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                      _Daten_aus_Datei_Testmodus = False
                  End If
              Else
                  ' Closing the reader and then the stream and clearing both fields makes the
                  ' tick's Nothing check skip file reading.
                  If Not _Daten_aus_Datei_StreamReader Is Nothing Then
                      _Daten_aus_Datei_StreamReader.Close()
                  End If
                  If Not _Daten_aus_Datei_FileStream Is Nothing Then
                      _Daten_aus_Datei_FileStream.Close()
                  End If
                  _Daten_aus_Datei_StreamReader = Nothing
                  _Daten_aus_Datei_FileStream = Nothing
                  '.. FileStream und StreamReader freigeben
              End If
          End If
          cmdMessung_StartStop.Focus()
          Exit Sub
      End If
    End If
  End Sub
  ''' <summary>
  ''' Escape cancels the dialog only when nothing is recording; during a measurement it discards the
  ''' measurement instead and leaves DialogResult unchanged.
  ''' </summary>
  Sub KeyPress(ByVal sender As Object, ByRef e As System.Windows.Forms.KeyPressEventArgs)
    If e.KeyChar = Chr(Keys.Escape) Then
      e.Handled = True
      If Messung_läuft = False Then
        cmdAbbrechen_Click(Nothing, New EventArgs)
      Else
        Messung_Verwerfen()
      End If
      Exit Sub
    End If
  End Sub
  ''' <summary>
  ''' Forward focus cycle Start/Stop → Übernehmen (only if enabled, else Abbrechen) → Abbrechen →
  ''' Start/Stop; nothing moves if none of the three has focus.
  ''' </summary>
  Private Sub nächstes_Control()
    If cmdMessung_StartStop.Focused Then
      If cmdÜbernehmen.Enabled Then
        cmdÜbernehmen.Focus()
      ElseIf cmdAbbrechen.Enabled Then
        cmdAbbrechen.Focus()
      End If
    ElseIf cmdÜbernehmen.Focused Then
      cmdAbbrechen.Focus()
    ElseIf cmdAbbrechen.Focused Then
      cmdMessung_StartStop.Focus()
    End If
  End Sub
  ''' <summary>
  ''' Reverse cycle of nächstes_Control, again skipping a disabled Übernehmen.
  ''' </summary>
  Private Sub vorheriges_Control()
    If cmdMessung_StartStop.Focused Then
      cmdAbbrechen.Focus()
    ElseIf cmdÜbernehmen.Focused Then
      cmdMessung_StartStop.Focus()
    ElseIf cmdAbbrechen.Focused Then
      If cmdÜbernehmen.Enabled Then
        cmdÜbernehmen.Focus()
      Else
        cmdMessung_StartStop.Focus()
      End If
    End If
  End Sub
  Sub Schließen_und_Aufräumen()
    ' The timer is stopped first so no tick can use the streams or the buffer after they are
    ' released below.
    tmr_GPS_Daten.Enabled = False

    '###############################################################
    '.. Test-Modus: Daten aus Datei lesen
    '###############################################################
        _Daten_aus_Datei_Testmodus = False
        If Not _Daten_aus_Datei_StreamReader Is Nothing Then
            _Daten_aus_Datei_StreamReader.Close()
            _Daten_aus_Datei_StreamReader = Nothing
        End If
        If Not _Daten_aus_Datei_FileStream Is Nothing Then
            _Daten_aus_Datei_FileStream.Close()
            _Daten_aus_Datei_FileStream = Nothing
        End If

    _GPS_Daten.Clear()
    _GPS_Daten.TrimExcess()
    ' With the buffer set to Nothing, any later Daten_auswerten or status pass would fail, so the
    ' control must not be used after this call.
    _GPS_Daten = Nothing

    '################################################################
    'Speicherbereiche freigeben
    '################################################################
    Funktionen.GC_Release(50, 50)
  End Sub
End Class
