' Drives a GNSS receiver over a serial port or Bluetooth by sending "#sic" text commands and
' parsing "@SIC" replies, NMEA sentences and $PSIC lines. Connecting opens the link and then runs
' VerbindungAufbauen, which stops the NMEA stream and configures rover mode, correction format and
' constellations. It then sets up either the receiver's own cellular NTRIP client or corrections
' relayed from ControllerNTRIP over Bluetooth, restarts NMEA and launches a background reader. The
' reader (AutoReceive2) buffers GGA/GSA/GST/GSV lines in NmeaLines for Hole_NMEA_Daten and stores
' tilt and heading from $PSIC lines. Every command/reply exchange must run with the reader stopped
' via AutoReceive(False), because both consume the same incoming bytes through Lese.
Imports NorbeTia.Basis.Funktionen

Public Class GPS_South_Galaxy_G1_Plus
    Inherits GPS_Antenne_Basis

#Region "Klassenvariablen etc."
    ''' <summary>
    ''' Serial link, used only when Verbindungsart is the serial interface; Bluetooth traffic goes
    ''' through the base class helpers instead.
    ''' </summary>
    Private WithEvents Serial As New Schnittstellen.Schnittstelle_Seriell
    Const MilliSecondsWait As Integer = 50

    ''' <summary>
    ''' Set by Verbindungstest for its whole run, so that VerbindungAufbauen also queries the
    ''' firmware version into the log.
    ''' </summary>
    Private _Verbindungstest_läuft As Boolean = False
    ''' <summary>
    ''' Holds the final Connect value of the last VerbindungAufbauen run. It is therefore False
    ''' after a disconnect, a silent receiver, an exception or a 30 s wait without corrections.
    ''' </summary>
    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    ''' <summary>
    ''' Time of the last successfully parsed battery reply; stays DateTime.MinValue until one
    ''' succeeds.
    ''' </summary>
    Private _BatteryStatus_Prüfuhrzeit As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Fraction 0..1 (a reply of 80 gives 0.8); -1 until a reply has been parsed.
    ''' </summary>
    Private _BatteryStatus As Single = -1.0
    ''' <summary>
    ''' When True, Akkuabfrage pauses the reader and NMEA output itself around its query.
    ''' VerbindungAufbauen clears it for its own call because it has already done both.
    ''' </summary>
    Private _CheckbatteryStatus_STOP_START_NMEA As Boolean = False
    ''' <summary>
    ''' Default reply wait in ms for configuration commands; it is doubled for the datalink switch
    ''' and for starting the NTRIP client.
    ''' </summary>
    Dim Timeout As Integer = 30000
    ''' <summary>
    ''' Set by Sende_aktuelle_Korrekturdaten on the first correction event; VerbindungAufbauen polls
    ''' it for up to 30 s.
    ''' </summary>
    Private _Korrekturdaten_empfangen As Boolean = False
    ''' <summary>
    ''' Loop condition of the reader thread. AutoReceive writes it and the thread checks it between
    ''' passes, so clearing it lets the thread finish its current pass and exit.
    ''' </summary>
    Private lesen As Boolean = True
    ''' <summary>
    ''' The most recently started reader thread, joined by AutoReceive(False).
    ''' </summary>
    Private Lesethread As Threading.Thread
    ''' <summary>
    ''' Filled by the reader thread and drained by Hole_NMEA_Daten; both touch it only inside
    ''' SyncLock on the list itself.
    ''' </summary>
    Dim NmeaLines As New List(Of String)
    Private _Timeout_schreiben As Integer = 2500
    ''' <summary>
    ''' -1 means not known and 0 follows a CSQ of 99 or above; otherwise it is the CSQ value scaled
    ''' as a fraction of 31.
    ''' </summary>
    Private _Signalstärke As Single = -1.0
    ''' <summary>
    ''' "2G", "3G", "4G", or Nothing when the connect type was not read or not recognised.
    ''' </summary>
    Private _Verbindungsart_2G_3G_4G As String = Nothing
    ''' <summary>
    ''' NaN marks that no $PSIC value has arrived since the last disconnect.
    ''' </summary>
    Private _Libelle_Winkel_X As Double = Double.NaN
    Private _Libelle_Winkel_Y As Double = Double.NaN
    Private _Richtungswinkel As Double = Double.NaN
#End Region

#Region "Eigenschaften"
    Public Overrides ReadOnly Property Antennentyp As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.SOUTH_GALAXY_G1_Plus
        End Get
    End Property
    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren As Boolean
        Get
            Return True
        End Get
    End Property ' True, da für die erhaltene NMEA-Ausgabe bei der G1 nicht die Geoidundulation korrigiert wurde.
    Public Overrides ReadOnly Property KANN_GSV As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_GSA As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_GGA As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_GST As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_Verbindungstest As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#Region "Verbindungstest"
    ''' <summary>
    ''' Runs a full connect/disconnect cycle and reports the outcome through the connection log.
    ''' Antenne_verbinden performs the complete NTRIP setup and Antenne_trennen tears it down again.
    ''' For an Internet profile the caster is then checked separately by fetching the mount point
    ''' list, which opens its own device-only connection.
    ''' </summary>
    Public Overrides Sub Verbindungstest()

        _Verbindungstest_läuft = True

        ' Starts from a closed link so the test always includes opening it.
        If Antenne_verbunden Then
            Antenne_trennen()
        End If

        ' Clears the log so that only this test's entries are shown at the end.
        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()

        ' Verbindung zur Antenne testen
        Antenne_verbinden()
        If Antenne_verbunden Then
            Antenne_trennen()

            ' Verbindung zum NTRIP-Server testen
            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then

                ' Waits 2.5 s after closing before Mountpointliste_ermitteln reopens the link.
                Threading.Thread.Sleep(2500)
                ' An empty list counts as an Internet failure; the antenna is still reported OK
                ' because the earlier connect succeeded.
                If Mountpointliste_ermitteln.Count > 0 Then
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If

                ' Verbindung trennen:
                If Antenne_verbunden Then Antenne_trennen()

            End If

        End If

        Log_Verbindung.Log_anzeigen()

        _Verbindungstest_läuft = False

    End Sub
#End Region

#Region "Verbindung zur Antenne trennen / aufbauen etc."

    ''' <summary>
    ''' With nur_Geräteverbindung_trennen, only the reader thread is stopped before the link closes.
    ''' Otherwise Echtzeitkorrekturen_trennen first sends the NTRIP stop commands while the link is
    ''' still open. VerbindungAufbauen uses the True form when the receiver stays silent; the False
    ''' form would call VerbindungAufbauen again from inside itself.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)

        Log_Verbindung.Verbindung_trennen_Start()

        If nur_Geräteverbindung_trennen Then
            AutoReceive(False)
        Else
            Echtzeitkorrekturen_trennen()
        End If


        Select Case Verbindungsart

            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Serial.Schließen()

            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()


        End Select

        ' Tilt and heading are reset to NaN so the properties report no value instead of the last
        ' reading after a disconnect.
        _Libelle_Winkel_X = Double.NaN
        _Libelle_Winkel_Y = Double.NaN
        _Richtungswinkel = Double.NaN

        Log_Verbindung.Verbindung_trennen_Ende()

    End Sub

    ''' <summary>
    ''' Opens the link and, unless nur_Geräteverbindung_initialisieren is True, runs the full NTRIP
    ''' setup via VerbindungAufbauen(True, False). The device-only form is used by
    ''' Mountpointliste_ermitteln, which sends its own commands. The result is read back from
    ''' Antenne_verbunden, not taken from the open call.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

        Log_Verbindung.Verbindung_Start()

        Cursor_Waitcursor()

        Dim BOOL_antennenverbindung_funktioniert As Boolean = False

        Select Case Verbindungsart

            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' Serial settings: 115200 baud, no parity, 8 data bits, one stop bit, no
                ' handshake.
                BOOL_antennenverbindung_funktioniert = Serial.Öffnen(COMPort, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None, True)

            Case mögliche_Verbindungsarten.Bluetooth
                BOOL_antennenverbindung_funktioniert = Bluetooth_Verbindung_Öffnen("default")

        End Select

        If BOOL_antennenverbindung_funktioniert Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If

        Log_Verbindung.Verbindung_Ende()

        If BOOL_antennenverbindung_funktioniert Then
            ' Short pause after opening, before the first command is sent.
            System.Threading.Thread.Sleep(250)
            If Not nur_Geräteverbindung_initialisieren Then
                VerbindungAufbauen(True, False)
            End If
        End If

        Cursor_Default()

        Return Antenne_verbunden

    End Function

    ''' <summary>
    ''' Any other Verbindungsart is reported as not connected.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden As Boolean
        Get
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    Return Serial.Offen

                Case mögliche_Verbindungsarten.Bluetooth
                    Return Bluetooth_ist_verbunden()

                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region "NTRIP etc."

    ''' <summary>
    ''' Both methods share VerbindungAufbauen; the two flags select its disconnect or connect
    ''' branch.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        VerbindungAufbauen(False, True)
    End Sub

    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        VerbindungAufbauen(True, False)
    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property


    ''' <summary>
    ''' Hands the caller every line buffered since the previous call and empties the buffer. The
    ''' copy is taken under the lock so the reader thread cannot add lines halfway through.
    ''' TrimExcess releases the list's capacity after each drain.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As List(Of String)

        Dim NMEA_Zeilen As New List(Of String)
        SyncLock NmeaLines
            NMEA_Zeilen.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Return NMEA_Zeilen

    End Function

#End Region

#Region "Akkustatus"
    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As DateTime
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property
    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            Return AkkuStatus
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            Return _BatteryStatus
        End Get
    End Property
    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)

        ' The reader is stopped only if this call is responsible for pausing NMEA and the reader
        ' is running; the same condition decides whether it is restarted at the end.
        Dim Leser_aktiv As Boolean = _CheckbatteryStatus_STOP_START_NMEA AndAlso lesen
        If Leser_aktiv Then AutoReceive(False)
        If _CheckbatteryStatus_STOP_START_NMEA Then Stop_NMEA()

        Dim Rückgabe As String = Schreibe_mit_Rückgabe("#sic,,get,device.power_free", Timeout, "power_free")
        Rückgabe = Rückgabe.ToUpper

        ' Prüfen, ob Rückgabe mit "@SIC" beginnt. Wenn nicht, ist immer noch NMEA unterwegs!
        '@SIC,0,GET,DEVICE.POWER_FREE,80*09

        If Not Rückgabe.StartsWith("@SIC") Then
            ' If "@SIC" is absent, IndexOf returns -1 and Substring throws. The catch leaves the
            ' reply unchanged, so the StartsWith check below fails and nothing is stored.
            Try
                ' Versuch die passende Antwort aus der Rückgabe herauszufiltern
                Rückgabe = Rückgabe.Substring(Rückgabe.IndexOf("@SIC"))

                ' Keeps only the text up to the first carriage return, dropping data that followed
                ' the reply.
                If Rückgabe.Contains(Environment.NewLine) Then Rückgabe = Rückgabe.Split(CType(Environment.NewLine, Char))(0)
            Catch ex As Exception

            End Try
        End If

        If Rückgabe.StartsWith("@SIC") Then

            Dim Rückgabestrings() As String = Rückgabe.Split(CType(",", Char))

            ' Exactly six fields are required; a reply with more or fewer fields is ignored.
            If Rückgabestrings.Length = 6 Then
                If Rückgabestrings(5).Contains("*") Then
                    Dim Akkustring As String = Rückgabestrings(5).Substring(0, Rückgabestrings(5).IndexOf("*"))
                    If IsNumeric(Akkustring) Then
                        _BatteryStatus = Convert.ToSingle(Akkustring) / 100
                        _BatteryStatus_Prüfuhrzeit = Now
                    End If
                End If
            End If

        End If

        If _CheckbatteryStatus_STOP_START_NMEA Then Start_NMEA()
        If Leser_aktiv Then AutoReceive(True)

    End Sub

    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Signalstärke"
    Private Sub Signalstärke_abfragen()

        ' Reset first so a failed query reports unknown rather than a value from an earlier
        ' connection.
        _Signalstärke = -1.0
        _Verbindungsart_2G_3G_4G = Nothing

        Try
            Dim Stopwatch As New Stopwatch
            Stopwatch.Start()
            ' Es kann durchaus bis zu einer Minute dauern, bis die Werte abgefragt werden können,
            ' daher wird wiederholt geprüft, ob Werte abgerufen werden konnten.
            Do Until _Signalstärke > 0

                Dim Rückgabe As String = Schreibe_mit_Rückgabe("#sic,,get,network.cellular_net.csq", 2500, "csq")
                If Rückgabe.ToUpper.Contains("CSQ") Then
                    ' mehrere Zeilen müssen herausgefiltert werden ...
                    Dim Rückgabe_Zeilen() As String = Rückgabe.Split(CType(Environment.NewLine, Char))
                    '@SIC,0,*3c
                    '#sic,,get,network.cellular_net.csq
                    '@SIC,0,GET,NETWORK.CELLULAR_NET.CSQ,21,21,21,99,99,0,0*13
                    For i As Integer = 0 To Rückgabe_Zeilen.Length - 1
                        ' The reply can also contain the echoed command and a short
                        ' acknowledgement line; only lines holding both "@SIC" and "CSQ" are
                        ' evaluated.
                        If Rückgabe_Zeilen(i).Contains("@SIC") AndAlso Rückgabe_Zeilen(i).Contains("CSQ") Then
                            Log_Verbindung.Log(Rückgabe_Zeilen(i), False)
                            Dim Rückgabestrings() As String = Rückgabe_Zeilen(i).Split(CType(",", Char))
                            If Rückgabestrings.Length >= 6 Then

                                Dim Wert_Signalstärke As String = Rückgabestrings(5)
                                If Wert_Signalstärke.Contains("*") Then Wert_Signalstärke = Wert_Signalstärke.Substring(0, Wert_Signalstärke.IndexOf("*")).Trim

                                If IsNumeric(Wert_Signalstärke) Then
                                    Dim Signalstärke As Integer = CInt(Wert_Signalstärke)

                                    ' Values 0..31 are scaled to percent, 99 and above store 0,
                                    ' and 32..98 store -1. The loop exits only on a value above 0,
                                    ' so 0 and -1 both keep it polling until the minute is up.
                                    If Signalstärke >= 0 AndAlso Signalstärke <= 31 Then
                                        Dim Prozentualer_Wert As Integer = CInt(100 / 31 * Signalstärke) ' Umrechnen in Prozent
                                        Log_Verbindung.Log("Signalstärke: " & Prozentualer_Wert & "%", Prozentualer_Wert <= 33)
                                        _Signalstärke = Prozentualer_Wert / 100
                                    ElseIf Signalstärke >= 99 Then
                                        _Signalstärke = 0
                                    Else
                                        _Signalstärke = -1
                                    End If
                                End If
                            End If
                        End If
                    Next i
                End If

                ' Wenn mehr als eine Minute lang keine Werte abgerufen werden konnten, die Abfrage beenden.
                If Stopwatch.ElapsedMilliseconds > 60000 Then Exit Do

                ' Waits before the next poll only while no usable value exists.
                If _Signalstärke <= 0 Then Threading.Thread.Sleep(2500)

            Loop

            ' The network type is requested only after a positive signal value.
            If _Signalstärke > 0 Then
                Dim Connect_type As String = Schreibe_mit_Rückgabe("#sic,,get,network.cellular_net.connect_type", 2500, "connect_type")
                If Connect_type.ToLower.Contains("connect_type") Then
                    Dim Rückgabe_Zeilen() As String = Connect_type.Split(CType(Environment.NewLine, Char))

                    For i As Integer = 0 To Rückgabe_Zeilen.Length - 1
                        If Rückgabe_Zeilen(i).Contains("@SIC") AndAlso Rückgabe_Zeilen(i).ToLower.Contains("connect_type") Then
                            Log_Verbindung.Log(Rückgabe_Zeilen(i), False)
                            Dim Rückgabestrings() As String = Rückgabe_Zeilen(i).Split(CType(",", Char))
                            If Rückgabestrings.Length >= 5 Then

                                ' The type is taken from the last comma field, with the checksum
                                ' after "*" removed.
                                Dim Wert_Konnekt_Typ As String = Rückgabestrings(Rückgabestrings.Length - 1).Trim.ToUpper
                                If Wert_Konnekt_Typ.Contains("*") Then Wert_Konnekt_Typ = Wert_Konnekt_Typ.Substring(0, Wert_Konnekt_Typ.IndexOf("*")).Trim

                                ' Checks run from 4G down to 2G, so text matching several groups
                                ' gets the first match; unrecognised text leaves Nothing.
                                If Wert_Konnekt_Typ.Contains("4G") OrElse Wert_Konnekt_Typ.Contains("LTE") Then
                                    _Verbindungsart_2G_3G_4G = "4G"
                                ElseIf Wert_Konnekt_Typ.Contains("3G") OrElse
                                        Wert_Konnekt_Typ.Contains("UMTS") OrElse
                                        Wert_Konnekt_Typ.Contains("HSDPA") OrElse
                                        Wert_Konnekt_Typ.Contains("WCDMA") OrElse
                                        Wert_Konnekt_Typ.Contains("EVDO") Then
                                    _Verbindungsart_2G_3G_4G = "3G"
                                ElseIf _
                                        Wert_Konnekt_Typ.Contains("2G") OrElse
                                        Wert_Konnekt_Typ.Contains("GPRS") OrElse
                                        Wert_Konnekt_Typ.Contains("EDGE") OrElse
                                        Wert_Konnekt_Typ.Contains("GSM") Then
                                    _Verbindungsart_2G_3G_4G = "2G"
                                End If

                            End If

                            ' Only the first matching reply line is evaluated.
                            Exit For

                        End If
                    Next i

                End If
            End If

        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Grundkonfiguration / Sensorkalibrierung"
    Public Overrides ReadOnly Property Unterstützt_Grundkonfiguration_durch_NorbeTia As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Grundkonfiguration_durch_NorbeTia_Abfragetext As String
        Get
            Return "Möchten Sie die Sensoren der G1 nun kalibrieren?"
        End Get
    End Property

    ''' <summary>
    ''' Offers two optional calibration runs, acceleration first and then the magnetometer, each
    ''' confirmed by the user. Each run stops NMEA, switches to sic_1.2 with $PSIC output set to
    ''' "onchanged", and starts the sensor routine. It then reads $PSIC lines, whose progress field
    ''' (index 13 for acceleration, 14 for the magnetometer) climbs to 100. The wait dialog has 13
    ''' steps: three are spent before the loop and the rest follow the progress in tenths.
    ''' Afterwards the protocol is set back to sic_2.0.
    ''' </summary>
    Public Overrides Sub Antenne_konfigurieren()

        ' Beschleunigungssensor kalibrieren
        If Messagebox_mit_Standardbuttons_anzeigen("Beschleunigungssensor kalibrieren?" & Environment.NewLine & Environment.NewLine & "HINWEIS: bitte die G1 vorab exakt gerade fixieren und während der Kalibrierung nicht bewegen.", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then

            WarteDialogAnzeigen(ParentForm, 13, "kalibriere Beschleunigung...", "Bitte warten...", False, True)

            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")
            Stop_NMEA()

            WarteDialogPerformStep(1)

            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_1.2", 1000, "sic")
            Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", Timeout, "sicaat")

            WarteDialogPerformStep(1)

            Schreibe_mit_Rückgabe("#sic,,set,sensor.acc", Timeout, "acc")

            WarteDialogPerformStep(1)

            Dim SW_Beschleunigung As New Stopwatch
            SW_Beschleunigung.Start()
            Dim Empfangen_Beschleunigung As String = String.Empty
            Dim Fortschritt_Beschleunigung As Integer = 0
            Dim Fortschritt_Beschleunigung_alt As Integer = 0

            ' Gives up after 60 s; the message below then reports that progress never reached 100.
            While SW_Beschleunigung.ElapsedMilliseconds < 60000

                ' Reads are accumulated so a line split across two reads is completed on a later
                ' pass.
                Empfangen_Beschleunigung &= Lese()

                Dim Zeilen() As String = Empfangen_Beschleunigung.Split(CType(Environment.NewLine, Char))
                If Zeilen.Length > 0 Then
                    ' Scans from the newest line backwards, so the first valid progress value
                    ' found is the latest. The buffer is cleared after each value so old lines are
                    ' not counted again.
                    For i As Integer = Zeilen.Length - 1 To 0 Step -1
                        Dim Zeile As String = Zeilen(i)
                        If Zeile.Trim.StartsWith("$PSIC") Then
                            Dim Werte() As String = Zeile.Split(CType(",", Char))
                            If Werte.Length > 13 AndAlso IsNumeric(Werte(13)) Then
                                Empfangen_Beschleunigung = String.Empty
                                Fortschritt_Beschleunigung_alt = Fortschritt_Beschleunigung
                                Fortschritt_Beschleunigung = CInt(Werte(13))
                                ' The dialog advances by the progress difference in tenths,
                                ' rounded by CInt: 0 → 20 advances 2 steps, and 20 → 35 advances
                                ' CInt(1.5) = 2.
                                WarteDialogPerformStep(CInt((Fortschritt_Beschleunigung - Fortschritt_Beschleunigung_alt) / 10))
                                ' Exit While leaves both the For loop and the While loop.
                                If Fortschritt_Beschleunigung = 100 Then Exit While
                            End If
                        End If
                    Next i
                End If

                Threading.Thread.Sleep(250)
                ' Keeps the wait dialog responsive so its cancel button can be detected.
                Application.DoEvents()

                ' A cancel returns at once, skipping the remaining steps of this run and the whole
                ' magnetometer run.
                If WarteDialogAbgebrochen() Then
                    Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung abgebrochen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                    WarteDialogSchließen()
                    Exit Sub
                End If

            End While
            SW_Beschleunigung.Stop()

            ' Restores sic_2.0 whether or not the calibration finished.
            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")

            If Fortschritt_Beschleunigung <> 100 Then
                Messagebox_mit_Standardbuttons_anzeigen("Die Kalibrierung konnte nicht innerhalb der üblichen Zeit abgeschlossen werden." & Environment.NewLine & Environment.NewLine & "Bitte stellen Sie sicher, dass die G1 genügend Satelliten empfängt und während des gesamten Vorgangs nicht bewegt wird.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            End If

            WarteDialogSchließen()

        End If

        ' Magnetsensor kalibrieren
        If Messagebox_mit_Standardbuttons_anzeigen("Magnetsensor kalibrieren?" & Environment.NewLine & Environment.NewLine & "HINWEIS: bitte die G1 während der gesamten Kalibrierung langsam und wiederholt um alle drei Achsen drehen und bewegen.", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = MsgBoxResult.Yes Then

            WarteDialogAnzeigen(ParentForm, 13, "kalibriere Magnetsensor...", "bitte G1 um alle Achsen drehen", False, True)

            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")
            Stop_NMEA()

            WarteDialogPerformStep(1)

            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_1.2", 1000, "sic")
            Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", Timeout, "sicaat")

            WarteDialogPerformStep(1)

            Schreibe_mit_Rückgabe("#sic,,set,sensor.mag", Timeout, "mag")

            WarteDialogPerformStep(1)

            ' Checks for a cancel already before the polling loop, so a cancel during setup ends
            ' without waiting.
            If WarteDialogAbgebrochen() Then
                WarteDialogSchließen()
                Exit Sub
            End If

            Dim SW_Magnet As New Stopwatch
            SW_Magnet.Start()
            Dim Empfangen_Magnet As String = String.Empty
            Dim Fortschritt_Magnet As Integer = 0
            Dim Fortschritt_Magnet_alt As Integer = 0

            ' The magnetometer run gets 120 s, twice the acceleration limit.
            While SW_Magnet.ElapsedMilliseconds < 120000

                Empfangen_Magnet &= Lese()

                Dim Zeilen() As String = Empfangen_Magnet.Split(CType(Environment.NewLine, Char))
                If Zeilen.Length > 0 Then
                    For i As Integer = Zeilen.Length - 1 To 0 Step -1
                        Dim Zeile As String = Zeilen(i)
                        If Zeile.Trim.StartsWith("$PSIC") Then
                            Dim Werte() As String = Zeile.Split(CType(",", Char))
                            ' Progress for the magnetometer is read from field index 14 instead of
                            ' 13.
                            If Werte.Length > 14 AndAlso IsNumeric(Werte(14)) Then
                                Empfangen_Magnet = String.Empty
                                Fortschritt_Magnet_alt = Fortschritt_Magnet
                                Fortschritt_Magnet = CInt(Werte(14))
                                WarteDialogPerformStep(CInt((Fortschritt_Magnet - Fortschritt_Magnet_alt) / 10))
                                If Fortschritt_Magnet = 100 Then Exit While
                            End If
                        End If
                    Next i
                End If

                Threading.Thread.Sleep(250)
                Application.DoEvents()

                If WarteDialogAbgebrochen() Then
                    Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung abgebrochen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                    WarteDialogSchließen()
                    Exit Sub
                End If

            End While
            SW_Magnet.Stop()

            Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")

            If Fortschritt_Magnet <> 100 Then
                Messagebox_mit_Standardbuttons_anzeigen("Die Kalibrierung konnte nicht innerhalb der üblichen Zeit abgeschlossen werden." & Environment.NewLine & Environment.NewLine & "Bitte stellen Sie sicher, dass die G1 genügend Satelliten empfängt und wiederholt um alle drei Achsen gedreht wird.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
            Else
                Messagebox_mit_Standardbuttons_anzeigen("Kalibrierung erfolgreich abgeschlossen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
            End If

            WarteDialogSchließen()

        End If

    End Sub
#End Region

#Region "NTRIP-Verbindung herstellen"

    ''' <summary>
    ''' Configures or tears down the correction link; exactly one of Connect and Disconnect is
    ''' expected to be True. The shared start stops the reader, sets sic_2.0, stops NMEA (aborting
    ''' with a message if nothing answers) and reads the battery. Connecting then sets rover mode,
    ''' datalink, correction format, elevation mask and constellations, and sets up either relayed
    ''' ControllerNTRIP corrections or the receiver's own NTRIP client. It restarts NMEA and the
    ''' reader and, for relayed corrections, waits up to 30 s for the first packet. The final
    ''' Connect value becomes Echtzeitkorrekturen_verbunden.
    ''' </summary>
    Private Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean)

        _Signalstärke = -1.0
        _Verbindungsart_2G_3G_4G = Nothing

        Cursor_Waitcursor()

        Try

            Dim Warteschritte As Integer = 2
            If Connect Then
                ' evtl. Einstellungen neu laden,
                Einstellungen.Laden()
                Warteschritte += 11
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
                    WarteDialogAnzeigen(ParentForm, Warteschritte, "wähle '" & Einstellungen.NtripBenutzername & "'", "Bitte warten...", False, False)
                Else
                    WarteDialogAnzeigen(ParentForm, Warteschritte, "verbinde NTRIP", "Bitte warten...", False, False)
                End If
            ElseIf Disconnect Then
                Warteschritte += 1
                WarteDialogAnzeigen(ParentForm, Warteschritte, "trenne NTRIP", "Bitte warten...", False, False)
            End If

            WarteDialogPerformStep(1)

            ' The reader must be stopped so the command replies below are not consumed by it
            ' through Lese.
            AutoReceive(False)

            Dim Rückgabe As String = Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")

            WarteDialogPerformStep(1)

            ' An empty reply to the NMEA-off command is treated as a dead link. The link is closed
            ' without the NTRIP teardown and Connect is cleared, so the state ends as not
            ' connected.
            If Not Stop_NMEA() Then
                Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Antenne_trennen(True)
                Connect = False
                Exit Try
            End If

            ' Akkuabfrage ohne erneutes Stoppen des NMEA-Stromes:
            _CheckbatteryStatus_STOP_START_NMEA = False
            Akkuabfrage()
            ' Restored so that later standalone calls to Akkuabfrage pause and resume NMEA
            ' themselves again.
            _CheckbatteryStatus_STOP_START_NMEA = True


            If Connect Then

                ' evtl. Einstellungen neu laden,
                ' da diese unter Umständen bei verzögerter Verbindung evtl. nicht zur Verfügung stehen
                Einstellungen.Laden()

                ' The firmware version is only requested during a connection test, where the reply
                ' appears in the log.
                If _Verbindungstest_läuft Then
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,get,device.info.app_ver", Timeout, "app_ver")
                End If

                ' Replies are stored in Rückgabe but not evaluated; a missing acknowledgement only
                ' costs its wait time and does not stop the sequence.
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_sysmode,rover", Timeout, "sysmode")

                WarteDialogPerformStep(1)

                ' Unterbrechung des kontinierlichen NMEA-Stromes
                Stop_NMEA()

                WarteDialogPerformStep(1)

                ' je nach Benutzung des Controller-NTRIP oder des Antennen-NTRIP
                If ControllerNTRIPVerwenden Then
                    ' The datalink switch gets twice the usual reply time, which is 60 s with the
                    ' default Timeout.
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,BLUETOOTH", Timeout * 2, "cur_datalink")
                Else
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,CELLULAR_NET", Timeout * 2, "cur_datalink")
                End If

                WarteDialogPerformStep(1)

                ' The format string comes from Diff_Type_String_aus_Einstellungen; for example,
                ' RTCM_V3 gives "RTCM30".
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.base.difftype," & Diff_Type_String_aus_Einstellungen(), Timeout, "difftype")

                WarteDialogPerformStep(1)

                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.cutangle," & Einstellungen.ElevationsMaske, Timeout, "cutangle")

                WarteDialogPerformStep(1)

                ' GPS, GLONASS, Galileo and BeiDou are enabled and SBAS and QZSS disabled; the
                ' track/untrack block below repeats the same selection.
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.enable.gps,all", Timeout, "gps")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.enable.glonass,all", Timeout, "glonass")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.enable.galileo,all", Timeout, "galileo")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.enable.bds,all", Timeout, "bds")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.disable.sbas,all", Timeout, "sbas")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.disable.qzss,all", Timeout, "qzss")

                WarteDialogPerformStep(1)

                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.track.gps,all", Timeout, "gps")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.track.glonass,all", Timeout, "glonass")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.track.galileo,all", Timeout, "galileo")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.track.bds,all", Timeout, "bds")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.untrack.sbas,all", Timeout, "sbas")
                Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,gnss.satellite.untrack.qzss,all", Timeout, "qzss")

                WarteDialogPerformStep(1)

                ' je nach Benutzung des Controller-NTRIP oder des Antennen-NTRIP
                If ControllerNTRIPVerwenden Then


                    ' Antennen-NTRIP nicht verwenden
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.connect_mode,manual", Timeout, "connect_mode")

                    WarteDialogPerformStep(1)

                    Log_Verbindung.Verbindung_Internet_Start()
                    Log_Verbindung.Verbindung_RTK_Start()

                    _Korrekturdaten_empfangen = False

                    ' Removing the handler before StartNTRIP and adding it afterwards keeps
                    ' exactly one subscription even when this branch runs repeatedly;
                    ' RemoveHandler on a handler that is not subscribed has no effect.
                    RemoveHandler ControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                    ControllerNTRIP.StartNTRIP()
                    AddHandler ControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten

                    WarteDialogPerformStep(1)

                Else

                    ' Antennen-NTRIP verwenden
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.workpara,NTRIP|" & Einstellungen.NtripIpAdresse & "|" & Einstellungen.NtripPort & "|" & Einstellungen.NtripBenutzername & "|" & Einstellungen.NtripPasswort & "|" & Einstellungen.NtripMountPoint, Timeout, "workpara",
                                                     "#sic,,set,transportation.ntrip.workpara,NTRIP|" & Einstellungen.NtripIpAdresse & "|" & Einstellungen.NtripPort & "|" & Einstellungen.NtripBenutzername & "|****|" & Einstellungen.NtripMountPoint)

                    ' Like the workpara command above, the APN password command passes a second
                    ' log text with "****" in place of the password, so credentials are not
                    ' written to the connection log.
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn," & Einstellungen.APN, Timeout, "apn")
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn_user," & Einstellungen.APN_Benutzername, Timeout, "apn_user")
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn_password," & Einstellungen.APN_Kennwort, Timeout, "apn_password", "#sic,,set,network.cellular_net.apn_password,****")
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.connect_mode,manual", Timeout, "connect_mode")

                    WarteDialogPerformStep(1)

                    Log_Verbindung.Verbindung_Internet_Start()
                    Log_Verbindung.Verbindung_RTK_Start()

                    ' Starting the receiver's own NTRIP client gets a doubled reply time.
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.start_connect", Timeout * 2, "connect")

                    WarteDialogPerformStep(1)

                    ' Signal quality and network type are read only for the receiver's own
                    ' cellular link; this can add about a minute.
                    Signalstärke_abfragen()

                    WarteDialogPerformStep(1)

                End If


                Log_Verbindung.Verbindung_RTK_Ende()
                Log_Verbindung.Verbindung_Internet_Ende()

                ' Output is restarted first and the reader thread relaunched after it; from here
                ' on Lese belongs to the reader.
                Start_NMEA()

                WarteDialogPerformStep(1)

                AutoReceive(True)

                If ControllerNTRIPVerwenden Then

                    WarteDialogPerformStepMitInfoText("warte auf Korrekturdaten...")
                    Dim Sw As New Stopwatch
                    Sw.Start()
                    ' Polls every 100 ms for the flag set by the correction handler, with DoEvents
                    ' keeping the UI alive. After 30 s without a packet the timeout is logged and
                    ' the state ends as not connected.
                    While Not _Korrekturdaten_empfangen
                        Threading.Thread.Sleep(100)
                        Application.DoEvents()
                        If Sw.ElapsedMilliseconds > 30000 Then
                            Log_Verbindung.Log("Timeout NTRIP-Verbindungsaufbau!", True)
                            Connect = False
                            Exit While
                        End If
                    End While
                    WarteDialogPerformStep(1)

                End If


            ElseIf Disconnect Then

                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()

                ' For relayed corrections, the handler is detached before the client stops and the
                ' datalink is set back to CELLULAR_NET.
                If ControllerNTRIPVerwenden Then

                    RemoveHandler ControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                    ControllerNTRIP.StopNTRIP()
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,CELLULAR_NET", Timeout * 2, "cur_datalink")

                    WarteDialogPerformStep(1)

                Else
                    Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.stop_connect", Timeout, "connect")

                    WarteDialogPerformStep(1)
                End If

                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()

            End If

            WarteDialogPerformStep(1)

        Catch ex As Exception
            ' Any exception is shown to the user and leaves the state as not connected; the dialog
            ' and cursor are still reset below.
            Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
            Connect = False
        End Try

        WarteDialogSchließen()
        Cursor_Default()

        _Echtzeitkorrekturen_verbunden = Connect
    End Sub

    ''' <summary>
    ''' Handler for ControllerNTRIP.CorrectionsUpdate. It marks that corrections have arrived and
    ''' forwards the latest block to the receiver over Bluetooth, passing 400 where Schreibe passes
    ''' its write timeout. Exceptions are swallowed, breaking into the debugger only when one is
    ''' attached.
    ''' </summary>
    Private Sub Sende_aktuelle_Korrekturdaten()

        Try

            _Korrekturdaten_empfangen = True


            Bluetooth_sende_Daten(ControllerNTRIP.MostRecentCorrections, 400, False)

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try

    End Sub

    ''' <summary>
    ''' Turns off NMEA and $PSIC output. Success depends only on a non-empty reply to the first
    ''' command; the second reply is not checked.
    ''' </summary>
    Private Function Stop_NMEA() As Boolean
        Dim Rückgabe As String = Schreibe_mit_Rückgabe("#sic,,set,gnss.nmea.all,off", 3000, "off")
        Dim Rückgabe1 As String = Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.all,off", 5000, "off")

        If Rückgabe.Trim <> String.Empty Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Switches output back on. $PSIC is set to "onchanged", then GGA, GST, GSA and GSV logging
    ''' with "ontime,1" is sent while sic_1.2 is active, and finally sic_2.0 is restored. These four
    ''' sentence types are the ones GetNmeaString buffers.
    ''' </summary>
    Private Sub Start_NMEA()
        Dim Rückgabe As String = Schreibe_mit_Rückgabe("#sic,,set,gnss.psic.sicaat,onchanged", 5000, "aat")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_1.2", 1000, "sic")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,log,gga,ontime,1", 5000, "gga")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,log,gst,ontime,1", 5000, "gst")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,log,gsa,ontime,1", 5000, "gsa")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,log,gsv,ontime,1", 5000, "gsv")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")
    End Sub

    ''' <summary>
    ''' CMR and CMR+ both map to "CMR", RTCM 2.3 maps to "RTCM23", and RTCM 3 and every other
    ''' setting map to "RTCM30".
    ''' </summary>
    Private Function Diff_Type_String_aus_Einstellungen() As String

        Select Case Einstellungen.KorrekturSignal
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.CMR, GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus
                Return "CMR"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3
                Return "RTCM23"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3
                Return "RTCM30"
            Case Else
                Return "RTCM30"
        End Select

    End Function

#End Region

#Region "AutoReceive"

    ''' <summary>
    ''' True starts a new background reader thread. False clears the flag and blocks until the most
    ''' recently started thread has left its loop, which can take one read plus the 200 ms sleep.
    ''' Because the False form returns only after the thread stops, later Lese calls from command
    ''' code do not compete with it.
    ''' </summary>
    Private Sub AutoReceive(ByVal NMEA As Boolean)

        'Nmea aus dem Empfangsstring filtern
        Try
            lesen = NMEA

            If lesen Then

                ' IsBackground lets the process exit without waiting for this thread.
                Dim Leser As New Threading.Thread(AddressOf AutoReceive2)
                Leser.IsBackground = True
                Leser.Start()
                Lesethread = Leser

            Else
                If Lesethread IsNot Nothing Then Lesethread.Join()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This runs on its own thread until lesen is False. Empfangen carries the unfinished last line
    ''' between reads, so a sentence split over two reads is joined before parsing.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim Empfangen As String = ""

        While lesen

            Try
                ' Each pass appends the newly read text to the unfinished tail from the previous
                ' pass.
                Empfangen = Empfangen & Lese()
                Dim Empfangen_vorher As String = ""

                ' Repeats until GetNmeaString returns its input unchanged. The returned tail
                ' contains no carriage return, so the second pass always ends the loop.
                While Empfangen_vorher <> Empfangen
                    Empfangen_vorher = Empfangen
                    Empfangen = GetNmeaString(Empfangen)
                End While
                Threading.Thread.Sleep(200)
            Catch ex As Exception
                ' Any other error stops the reader for good by clearing lesen and is written to
                ' the error log file; reading resumes only after another AutoReceive(True).
                If Not TypeOf ex Is Threading.ThreadAbortException Then
                    lesen = False
                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try

        End While

    End Sub
    ''' <summary>
    ''' Returns whatever is waiting right now without waiting for new data. The serial branch reads
    ''' the bytes already buffered, and the Bluetooth branch drains the stream for at most 100 ms.
    ''' Bytes are decoded as ASCII. Errors are swallowed and yield the text read so far, or an empty
    ''' string.
    ''' </summary>
    Private Function Lese() As String
        Dim Rückgabe As String = String.Empty

        Try

            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

                Dim Bytes As Integer = Serial.SerialPort.BytesToRead

                If Bytes > 0 Then

                    ' A VB array declared with upper bound Bytes has Bytes + 1 elements; only the
                    ' count actually read is decoded.
                    Dim buffer(Bytes) As Byte

                    Serial.SerialPort.ReadTimeout = 5000

                    Bytes = Serial.SerialPort.Read(buffer, 0, Bytes)

                    Rückgabe += Text.Encoding.ASCII.GetString(buffer, 0, Bytes)

                End If

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

                Dim SW As New Stopwatch
                SW.Start()
                While Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso
                    SW.ElapsedMilliseconds < 100
                    Dim Bytes As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available

                    If Bytes > 0 Then

                        Dim buffer(Bytes) As Byte
                        Bytes = Schnittstelle_Bluetooth.getBasisStream.Read(buffer, 0, Bytes)

                        Rückgabe += Text.Encoding.ASCII.GetString(buffer, 0, Bytes)

                    End If
                End While

            End If

        Catch ex As Exception

        End Try

        Return Rückgabe
    End Function



    ''' <summary>
    ''' Splits on the first character of Environment.NewLine (carriage return on Windows), so every
    ''' piece after the first starts with a line feed, which Trim removes before the prefix checks.
    ''' All pieces except the last are complete lines and are processed; the last is returned as the
    ''' unfinished remainder. Example: "$GPGGA,...\r\n$GPGS" gives one processed GGA line and
    ''' returns "\n$GPGS". With fewer than two pieces the input is returned unchanged.
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        'Nmea aus dem Empfangsstring filtern

        Dim Textzeilen() As String = strNMEA.Split(CType(Environment.NewLine, Char))
        If Textzeilen.Length >= 2 Then
            For i As Integer = 0 To Textzeilen.Length - 2

                If Textzeilen(i).Trim <> String.Empty Then
                    Dim Zeile As String = Textzeilen(i).Trim

                    If Zeile.StartsWith("$") Then

                        ' Sentence types are matched as substrings anywhere in the line, so any
                        ' talker prefix is accepted; the line is stored untrimmed.
                        If Zeile.Contains("GSA") OrElse
                           Zeile.Contains("GGA") OrElse
                           Zeile.Contains("GST") OrElse
                           Zeile.Contains("GSV") Then

                            SyncLock NmeaLines
                                NmeaLines.Add(Textzeilen(i))
                            End SyncLock

                        ElseIf Zeile.Contains("PSIC") Then
                            ' Fields 3 and 4 are stored negated as the Y and X tilt and field 5 as
                            ' the heading. They are parsed with the invariant culture, so the
                            ' decimal point does not depend on the system locale. A malformed
                            ' field stops the update at that field and leaves the later values as
                            ' they were.
                            Try
                                Dim Werte_Libelle_Richtungswinkel() As String = Zeile.Split(CType(",", Char))
                                If Werte_Libelle_Richtungswinkel.Length > 5 Then

                                    _Libelle_Winkel_Y = -Convert.ToDouble(Werte_Libelle_Richtungswinkel(3), System.Globalization.CultureInfo.InvariantCulture) 'Winkelausgabe der G1 ist scheinbar um 180° gedreht
                                    _Libelle_Winkel_X = -Convert.ToDouble(Werte_Libelle_Richtungswinkel(4), System.Globalization.CultureInfo.InvariantCulture)
                                    _Richtungswinkel = Convert.ToDouble(Werte_Libelle_Richtungswinkel(5), System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            Catch ex As Exception
                            End Try
                        End If

                    End If
                End If
            Next

            Return Textzeilen(Textzeilen.Length - 1)
        Else
            Return strNMEA
        End If

    End Function

    ''' <summary>
    ''' Sends one command line; Time is an optional pause in ms after sending.
    ''' </summary>
    Private Sub Schreibe(ByVal text As String, ByVal Time As Integer)

        If text.Length > 0 Then

            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                ' A serial write that cannot complete within _Timeout_schreiben (2.5 s) throws a
                ' TimeoutException instead of blocking.
                Serial.SerialPort.WriteTimeout = _Timeout_schreiben
                Serial.SerialPort.WriteLine(text & Environment.NewLine)

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then

                ' Before sending, Bluetooth input is flushed and whatever Lese returns is
                ' discarded, so a following reply read starts from fresh data.
                Bluetooth_Flushbuffer()
                Lese()
                Bluetooth_sende_Daten(text & Environment.NewLine, _Timeout_schreiben)

            End If

            If Time > 0 Then Threading.Thread.Sleep(Time)

        End If

    End Sub

    ''' <summary>
    ''' Sends a command and collects the reply. With WaitFor it reads until the collected text
    ''' contains WaitFor, compared in lower case, or until TimeOut ms pass; without it,
    ''' Lese_mit_Timeout stops at the first "*". A timeout is not an error: the text received so far
    ''' is returned, possibly empty or mixed with NMEA output. Logtext, when given, replaces the
    ''' command in the log, and every call ends with a 100 ms pause.
    ''' </summary>
    Private Function Schreibe_mit_Rückgabe(ByVal text As String, ByVal TimeOut As Integer, Optional ByVal WaitFor As String = "", Optional ByVal Logtext As String = Nothing) As String

        ' Befehle mit Kennwörtern werden mit einem eigenen Text ohne Kennwort protokolliert
        If Logtext Is Nothing Then
            Log_Verbindung.Sende_Befehl(text)
        Else
            Log_Verbindung.Sende_Befehl(Logtext)
        End If
        text = text & Environment.NewLine

        Schreibe(text, 0)

        Dim Rückgabe As String = String.Empty

        If WaitFor Is Nothing OrElse WaitFor = String.Empty Then
            Rückgabe = Lese_mit_Timeout(TimeOut)
        Else

            Dim sw As New Stopwatch
            sw.Start()
            While sw.ElapsedMilliseconds < TimeOut

                Rückgabe &= Lese()

                ' The pattern "*word*" is a substring test; characters such as ?, #, [ or * inside
                ' WaitFor would act as Like pattern characters.
                If Rückgabe.ToLower Like "*" & WaitFor.ToLower & "*" Then
                    Exit While
                End If

                Threading.Thread.Sleep(20)
                ' DoEvents keeps the UI responsive during the wait, so UI events can run in the
                ' middle of a command exchange.
                Application.DoEvents()

            End While
            sw.Stop()
        End If

        ' A reply is logged unless it is empty and no wait time was given.
        If Rückgabe <> "" OrElse TimeOut <> 0 Then
            Log_Verbindung.Empfange_Rückgabe(Rückgabe)
        End If

        Threading.Thread.Sleep(100)

        Return Rückgabe


    End Function

    ''' <summary>
    ''' Reads until the text contains "*", the checksum marker that ends a reply line, or until
    ''' TimeOut ms pass; the "*" of an interleaved NMEA sentence ends the read just the same.
    ''' </summary>
    Private Function Lese_mit_Timeout(ByVal TimeOut As Integer) As String
        Dim Rückgabe As String = ""
        Dim sw As New Stopwatch
        sw.Start()
        While sw.ElapsedMilliseconds <= TimeOut

            Rückgabe &= Lese()

            If Rückgabe.Contains("*") Then
                ' Der nächste Befehl kann nun eingegeben werden!
                Exit While
            End If

            Threading.Thread.Sleep(20)
            Application.DoEvents()

        End While

        Return Rückgabe


    End Function


#End Region

#Region "Mountpointliste ermitteln"

    ''' <summary>
    ''' Fetches the caster's source table through the receiver's own cellular NTRIP client in
    ''' interactive mode and returns the mount points parsed from it. Any existing connection is
    ''' closed first and the link is reopened device-only. Up to three requests are made; each waits
    ''' up to 10 s for the "SOURCETABLE" header and then up to 30 s for "ENDSOURCETABLE". The
    ''' receiver's client is stopped and the link closed before parsing, so the device is
    ''' disconnected when this returns.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)

        Log_Verbindung.Mountpointliste_Start()

        If Antenne_verbunden Then Antenne_trennen()

        WarteDialogAnzeigen(ParentForm, 6, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

        ' Settings are reloaded so that the caster address and APN data are current.
        Einstellungen.Laden()

        ' Device-only connect skips the full NTRIP setup, so no reader thread is started and the
        ' command replies below reach Lese here.
        Antenne_verbinden(True)

        WarteDialogPerformStep(1)

        Dim Rückgabe As String = String.Empty


        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.sic_version,sic_2.0", 1000, "sic")
        Stop_NMEA()

        WarteDialogPerformStep(1)

        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_sysmode,ROVER", 1000, "sic")

        ' Datenverbindung für Antenne vorbereiten
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,CELLULAR_NET", 1000, "sic")

        ' Evtl. für die Internetverbindung benötigte APN-Daten übergeben
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn," & Einstellungen.APN, 1000, "sic")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn_user," & Einstellungen.APN_Benutzername, 1000, "sic")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,network.cellular_net.apn_password," & Einstellungen.APN_Kennwort, 1000, "sic", "#sic,,set,network.cellular_net.apn_password,****")

        ' Überprüfung der Netzwerkverbindung:
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,get,network.cellular_net.csq", 1000, "sic")

        ' Mount-Point-Abfrage (Interactive Mode):
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.workpara,interactive_mode|" & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse & "|" & Einstellungen.Mountpointliste_ermitteln_NtripPort & "|||", 1000, "sic")

        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.start_connect", 1000, "sic")
        Rückgabe = Schreibe_mit_Rückgabe("#sic,,get,transportation.ntrip.status", 1000, "sic")

        WarteDialogPerformStep(1)

        Dim SourceTable As String = String.Empty

        ' Manchmal reagiert die antenne nicht gleich auf die Anforderung der Sourcetable -> mehrere Versuche unternehmen!
        For testcount As Integer = 1 To 3

            ' Without WaitFor the reply is read only up to the first "*"; the loop below keeps
            ' reading until the header appears.
            Rückgabe = Schreibe_mit_Rückgabe("#sic,,get,transportation.ntrip.sourcetable", Timeout)

            Dim SWD1 As New Stopwatch
            SWD1.Start()
            ' This check also matches "ENDSOURCETABLE", which contains "SOURCETABLE".
            Do Until Rückgabe.Contains("SOURCETABLE")
                Rückgabe &= Lese()
                If SWD1.ElapsedMilliseconds > 10000 Then Exit Do
                Threading.Thread.Sleep(200)
            Loop
            SWD1.Stop()

            WarteDialogPerformStep(1)

            SourceTable = String.Empty

            If Rückgabe.Contains("SOURCETABLE") Then

                ' Was mit der Kopfzeile kam, gehört schon zur Tabelle
                SourceTable = Rückgabe
                Dim SWD2 As New Stopwatch
                SWD2.Start()
                While SWD2.ElapsedMilliseconds <= 30000

                    SourceTable &= Lese()

                    If SourceTable.Contains("ENDSOURCETABLE") Then
                        ' Der nächste Befehl kann nun eingegeben werden!
                        Exit While
                    End If

                    Threading.Thread.Sleep(200)

                End While
                SWD2.Stop()
            End If

            ' A table without its end marker triggers another request; after the third try the
            ' incomplete or empty text is parsed as it is.
            If SourceTable.Contains("ENDSOURCETABLE") Then Exit For

        Next

        WarteDialogPerformStep(1)

        Rückgabe = Schreibe_mit_Rückgabe("#sic,,set,transportation.ntrip.stop_connect", 1000, "sic")

        ' The default form also sends the NTRIP stop sequence through VerbindungAufbauen before
        ' the link closes.
        Antenne_trennen()

        Dim Rückgabeliste_Mountpoints As List(Of String) = NTRIP_Sourcetable_ermittle_Mountpoints(SourceTable)

        WarteDialogPerformStep(1)

        WarteDialogSchließen()

        Log_Verbindung.Mountpointliste_Ende()

        Return Rückgabeliste_Mountpoints

    End Function

#End Region

#Region "Signalstärke"

    Public Overrides ReadOnly Property Signalstärke As Single
        Get
            Return _Signalstärke
        End Get
    End Property
#End Region

#Region "Verbindungsart 2G 3G 4G"
    Public Overrides ReadOnly Property Verbindungsart_2G_3G_4G As String
        Get
            Return _Verbindungsart_2G_3G_4G
        End Get
    End Property
#End Region

#Region "Höhenoffset"
    Public Overrides ReadOnly Property Höhenoffset As Double
        Get
            ' Gültig für folgende Pfosten/Poles, Empfänger-/Receiver-Höhen, sowie Satelliten (SV-Typ):
            '   - Standard-Pfosten mit 0,1860 (Serial-No Pole: 100-01)
            '	- Verkürzter Pfosten mit 0,0675 (Serial-No Pole: 100-02)
            '   - Stand-Pole mit 0,3115 cm (Serial-No PSR: 100-03)
            ' "Receiver Segment":
            '   - Galaxy G1-4   / RType = (South FRW1, FRW1, SOUTH*) 	=> 0,0240
            '	- Galaxy G1-1	/ RType = (South FRW3, FRW3) 			=> 0,0445 
            '	- Galaxy G1		/ RType = (South FRW2(G1), FRW2)		=> 0,0240 (evtl. 0,0665)
            ' "Space Vehicle":
            '	- GPS IIF		/ SVType = (GPS-BLOCKIIF, BLOCKIIF)		=> 0,2900 
            ' ANTEX RINEX 3 Wert:		-0,0185

            Return 0.1185

        End Get
    End Property

#End Region

#Region "ControllerNTRIP unterstützen"
    Public Overrides ReadOnly Property Unterstützt_ControllerNTRIP As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Libellen- und Richtungswinkel"
    Public Overrides ReadOnly Property Unterstützt_Libelle As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_Richtungswinkel As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Libelle_Winkel_X As Double
        Get
            Return _Libelle_Winkel_X
        End Get
    End Property
    Public Overrides ReadOnly Property Libelle_Winkel_Y As Double
        Get
            Return _Libelle_Winkel_Y
        End Get
    End Property
    ''' <summary>
    ''' Heading from $PSIC field 5, stored without a sign change; NaN before the first $PSIC line
    ''' and after a disconnect.
    ''' </summary>
    Public Overrides ReadOnly Property Richtungswinkel As Double
        Get
            Return _Richtungswinkel
        End Get
    End Property

#End Region

End Class
