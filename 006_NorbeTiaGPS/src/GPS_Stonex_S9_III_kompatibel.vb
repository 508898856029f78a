' Drives a GNSS receiver over a serial port or Bluetooth using a text command protocol: each
' command is written as a line, and its answer is read until a "*" checksum marker appears or a
' timeout passes. A background reader thread, started and stopped by AutoReceive, keeps pulling
' raw text through Lese. GetNmeaString cuts that text into complete lines, queues "$" sentences in
' NmeaLines for Hole_NMEA_Daten, and parses "@GEPOSE" lines into the level and tilt fields.
' Connecting opens the link, then VerbindungAufbauen stops the reader and the receiver's NMEA
' output, sets rover and correction options, and sets up NTRIP either inside the receiver or
' through the controller, which forwards corrections via Sende_aktuelle_Korrekturdaten. It then
' restarts the output and the reader. A debug mode replays lines from a file instead of touching
' any device.
Imports System.Threading
Imports System.IO.Ports
Imports System.Text
Imports NorbeTia.Basis

''' <summary>
''' Being MustInherit, this class is used only through derived classes; it implements the
''' connection, command and parsing logic that they share.
''' </summary>
Public MustInherit Class GPS_Stonex_S9_III_kompatibel
    Inherits GPS_Antenne_Basis

    ''' <summary>
    ''' Used only when Verbindungsart is serielle_Schnittstelle; Antenne_verbinden opens it at
    ''' 115200 baud, 8 data bits, no parity, one stop bit and no handshake.
    ''' </summary>
    Private WithEvents Serial As New Schnittstellen.Schnittstelle_Seriell

    Private Const MilliSecondsWait As Integer = 50

    ''' <summary>
    ''' True only while Verbindungstest is running.
    ''' </summary>
    Private _Verbindungstest_läuft As Boolean = False

    Private _Echtzeitkorrekturen_verbunden As Boolean = False

    ''' <summary>
    ''' Keeps its default Date value until Akkuabfrage first parses a level successfully.
    ''' </summary>
    Private _BatteryStatus_Prüfuhrzeit As Date = Nothing
    ''' <summary>
    ''' -1 means no level has been read yet; otherwise the level is a fraction, so "100%" is stored
    ''' as 1.0.
    ''' </summary>
    Private _BatteryStatus As Single = -1
    ''' <summary>
    ''' When True, Akkuabfrage pauses the reader and the NMEA output around its own query.
    ''' VerbindungAufbauen sets it False for its own query because it has already stopped both, then
    ''' sets it True again.
    ''' </summary>
    Private _CheckbatteryStatus_STOP_START_NMEA As Boolean = False
    ''' <summary>
    ''' Answer timeout in milliseconds for most commands (30 s); NETWORK.RECONNECT waits twice as
    ''' long.
    ''' </summary>
    Private Timeout As Integer = 30000
    ''' <summary>
    ''' Set by Sende_aktuelle_Korrekturdaten on the first correction update; in controller mode,
    ''' VerbindungAufbauen polls it to see whether corrections actually arrive.
    ''' </summary>
    Private _Korrekturdaten_empfangen As Boolean = False

    ''' <summary>
    ''' Loop condition of AutoReceive2. AutoReceive clears it to stop the reader, and the reader
    ''' clears it itself after an error.
    ''' </summary>
    Private lesen As Boolean = True
    ''' <summary>
    ''' The most recently started reader thread, kept so that AutoReceive(False) can wait for it to
    ''' end.
    ''' </summary>
    Private Lesethread As Thread
    ''' <summary>
    ''' Shared between the reader thread, which adds lines, and Hole_NMEA_Daten, which drains them;
    ''' every access is inside SyncLock on this list.
    ''' </summary>
    Private NmeaLines As New List(Of String)
    ''' <summary>
    ''' Write timeout in milliseconds, used for both the serial and the Bluetooth transport.
    ''' </summary>
    Private _Timeout_schreiben As Integer = 2500

    ''' <summary>
    ''' Fraction 0..1, or -1 when unknown; it is filled only on the path where NTRIP runs inside the
    ''' receiver.
    ''' </summary>
    Private _Signalstärke As Single = -1
    Private _Netzbetreiber As String = Nothing

    Private _Libelle_Winkel_X As Double = Double.NaN
    Private _Libelle_Winkel_Y As Double = Double.NaN
    Private _Richtungswinkel As Double = Double.NaN
    Private _Schrägstellung_Winkel As Double = Double.NaN
    Private _TiltAngle As Double = Double.NaN
    Private _TiltOrientation As Double = Double.NaN

    ''' <summary>
    ''' When True, every device access is skipped, and Lese replays lines from a file instead.
    ''' </summary>
    Private _DEBUG_aus_Datei_lesen As Boolean = False
    Private _DEBUG_aus_Datei_lesen_NMEA_Daten As List(Of String) = Nothing
    Private _DEBUG_aus_Datei_lesen_Verbunden As Boolean = False
    ''' <summary>
    ''' Index of the next replay line; it wraps to 0 past the end of the list.
    ''' </summary>
    Private _DEBUG_aus_Datei_lesen_hole_Zeile_Index As Integer = 0

#Region "Eigenschaften"

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.nicht_definiert
        End Get
    End Property

    ''' <summary>
    ''' The four KANN_ properties match the GGA, GST, GSV and GSA logs that Start_NMEA requests at 1
    ''' Hz.
    ''' </summary>
    Public Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "öffentliche Methoden"

    ''' <summary>
    ''' Connects and disconnects once to prove that the device link works. For Internet profiles it
    ''' then requests the mountpoint list, and a non-empty list counts as a working internet
    ''' connection. Results are collected in Log_Verbindung, which is cleared first, and shown at
    ''' the end.
    ''' </summary>
    Public Overrides Sub Verbindungstest()
        ' Testet die komplette Verbindung zur GPS-Antenne
        If DEBUG_aus_Datei_lesen Then Exit Sub
        _Verbindungstest_läuft = True
        ' Starting from a closed link makes the test measure a fresh connect.
        If Antenne_verbunden = True Then Antenne_trennen()
        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()

        'Antenne verbinden
        Antenne_verbinden()
        If Antenne_verbunden = True Then
            'Verbindung wurde hergestellt

            'Antenne wieder trennen
            Antenne_trennen()

            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
                ' Waits 2.5 s after the disconnect above before Mountpointliste_ermitteln opens
                ' the link again.
                System.Threading.Thread.Sleep(2500)
                ' Mountpointliste_ermitteln queries the device only when NTRIP runs inside the
                ' receiver; in controller mode it returns an empty list, so this branch logs the
                ' internet part as failed.
                If Mountpointliste_ermitteln().Count > 0 Then
                    'alles Ok
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If
                ' Mountpointliste_ermitteln already disconnects when it queries the device; this
                ' only closes a link that is still open.
                If Antenne_verbunden Then Antenne_trennen()
            End If

        End If
        Log_Verbindung.Log_anzeigen()
        _Verbindungstest_läuft = False
    End Sub

    ''' <summary>
    ''' With nur_Geräteverbindung_trennen set, only the reader is stopped before the link is closed.
    ''' Otherwise Echtzeitkorrekturen_trennen runs the full disconnect sequence through
    ''' VerbindungAufbauen, which also stops the reader and does not restart it.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        ' Trennt die Verbindung zur GPS-Antenne
        If DEBUG_aus_Datei_lesen Then
            ' In debug mode, disconnecting only stops the replay reader and marks the link as
            ' closed.
            AutoReceive(False)
            _DEBUG_aus_Datei_lesen_Verbunden = False
            Exit Sub
        End If
        Log_Verbindung.Verbindung_trennen_Start()
        If nur_Geräteverbindung_trennen Then
            AutoReceive(False)
        Else
            ' The disconnect commands travel over the still open link, so this must run before the
            ' transport is closed below.
            Echtzeitkorrekturen_trennen()
        End If

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Serial.Schließen()
            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()
        End Select
        ' Level and direction are reset so that callers see no stale values after a disconnect;
        ' the tilt fields keep their last values.
        _Libelle_Winkel_X = Double.NaN
        _Libelle_Winkel_Y = Double.NaN
        _Richtungswinkel = Double.NaN
        Log_Verbindung.Verbindung_trennen_Ende()
    End Sub

    ''' <summary>
    ''' The result is read from Antenne_verbunden after configuration, not from Verbunden. If
    ''' Stop_NMEA gets no reply inside VerbindungAufbauen, that method closes the link, and this
    ''' call returns False.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        ' Baut die Verbindung zur GPS-Antenne auf
        If DEBUG_aus_Datei_lesen Then
            ' Debug mode marks the link as connected and starts the reader, which then replays
            ' file lines.
            _DEBUG_aus_Datei_lesen_Verbunden = True
            AutoReceive(True)
            Return True
        End If
        Log_Verbindung.Verbindung_Start()
        Cursor_Waitcursor()


        Dim Verbunden As Boolean = False

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Verbunden = Serial.Öffnen(COMPort, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None, True)
            Case mögliche_Verbindungsarten.Bluetooth
                Verbunden = Bluetooth_Verbindung_Öffnen("default")
        End Select

        ' Only the opening of the transport is logged here; the configuration steps log their own
        ' commands.
        If Verbunden Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If

        Log_Verbindung.Verbindung_Ende()

        'Parameter Einstellen
        If Verbunden = True AndAlso nur_Geräteverbindung_initialisieren = False Then
            ' Configuration runs only when the caller wants more than the bare link;
            ' Mountpointliste_ermitteln passes True to skip it. The short pause comes before the
            ' first command is sent.
            Thread.Sleep(250)
            ' This call also starts the reader thread. Without it, as with
            ' nur_Geräteverbindung_initialisieren = True, no NMEA lines are collected.
            VerbindungAufbauen(True, False)
        End If

        Cursor_Default()
        Return Antenne_verbunden
    End Function

    ''' <summary>
    ''' Reports the live state of the selected transport, or the debug flag in debug mode; an
    ''' unknown connection type counts as not connected.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            If DEBUG_aus_Datei_lesen Then Return _DEBUG_aus_Datei_lesen_Verbunden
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

    Public Overrides Sub Echtzeitkorrekturen_trennen()
        ' Verbindung zum RTK-Netzwerk trennen
        If DEBUG_aus_Datei_lesen Then Exit Sub
        VerbindungAufbauen(False, True)
    End Sub

    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        ' Zu einem RTK-Netzwerk verbinden

        If DEBUG_aus_Datei_lesen Then Exit Sub
        ' Runs the whole connect sequence again, including reloading the settings, stopping and
        ' restarting NMEA output, and restarting the reader.
        VerbindungAufbauen(True, False)
    End Sub

    ''' <summary>
    ''' Holds the outcome of the last VerbindungAufbauen call; in debug mode it mirrors the debug
    ''' connected flag.
    ''' </summary>
    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            If DEBUG_aus_Datei_lesen Then Return _DEBUG_aus_Datei_lesen_Verbunden
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property

    Public Overrides Function Hole_NMEA_Daten() As List(Of String)
        ' Holt die aktuellen NMEA-Daten vom GPS-Sensor
        Dim MyNMEALines As New List(Of String)
        ' Copying and clearing happen under one lock, so the reader thread cannot add a line
        ' between the two steps. Each line is therefore returned exactly once, oldest first.
        ' TrimExcess releases the capacity that the list grew while it filled.
        SyncLock NmeaLines
            MyNMEALines.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Return MyNMEALines
    End Function

    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            Return _BatteryStatus
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            Return AkkuStatus
        End Get
    End Property

    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
        ' Fordert den aktuellen Akkuladestand vom GPS-Sensor an
        If DEBUG_aus_Datei_lesen Then Exit Sub
        ' The reader is paused only when the flag asks for it and the reader is running, so it is
        ' restarted at the end only if it was running before.
        Dim Leser_aktiv As Boolean = _CheckbatteryStatus_STOP_START_NMEA AndAlso lesen
        If Leser_aktiv Then AutoReceive(False)
        ' NMEA output is stopped so that the answer is not buried in the sentence stream.
        If _CheckbatteryStatus_STOP_START_NMEA Then Stop_NMEA()

        Dim Antwort As String = Schreibe_mit_Rückgabe("GET,DEVICE.POWER_LEVEL", Timeout)
        If Antwort.StartsWith("@GNSS") Then
            Dim AntwortArray() As String = Antwort.Split(","c)
            ' Exactly five fields, with "OK" in the fourth, are required; any other answer is
            ' ignored.
            If AntwortArray.Length = 5 AndAlso AntwortArray(3) = "OK" Then
                'z.B. "100%*7E" oder "GNSS1:100%|GNSS2:-1|GNSS3:-1*69"

                Dim PowerLevelGNSS1_2345 As String
                ' The level text is cut at the first "%", or else at the "*" checksum. For
                ' example, "100%*7E" becomes "100", which is stored as 1.0.
                If AntwortArray(4).Contains("%") Then
                    PowerLevelGNSS1_2345 = AntwortArray(4).Substring(0, AntwortArray(4).IndexOf("%"))
                ElseIf AntwortArray(4).Contains("*") Then
                    PowerLevelGNSS1_2345 = AntwortArray(4).Substring(0, AntwortArray(4).IndexOf("*"))
                Else
                    PowerLevelGNSS1_2345 = AntwortArray(4)
                End If

                Try
                    If IsNumeric(PowerLevelGNSS1_2345) Then
                        _BatteryStatus = Convert.ToSingle(PowerLevelGNSS1_2345) / 100
                        _BatteryStatus_Prüfuhrzeit = Now
                    ElseIf PowerLevelGNSS1_2345.Contains("|") Then
                        Dim AntwortArray2() As String = PowerLevelGNSS1_2345.Split("|"c)
                        If AntwortArray2.Length = 2 Then
                            Dim BatteryStatus1 As Single = 0
                            Dim BatteryStatus2 As Single = 0
                            Try
                                If IsNumeric(AntwortArray2(0)) Then BatteryStatus1 = Convert.ToSingle(AntwortArray2(0)) / 100
                            Catch ex As Exception

                            End Try
                            Try
                                If IsNumeric(AntwortArray2(1)) Then BatteryStatus2 = Convert.ToSingle(AntwortArray2(1)) / 100
                            Catch ex As Exception

                            End Try

                            _BatteryStatus = (BatteryStatus1 + BatteryStatus2) / 2
                            _BatteryStatus_Prüfuhrzeit = Now
                        End If
                    End If
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

            End If
        End If
        ' Restores the state in reverse order: the receiver's output first, then the reader that
        ' consumes it.
        If _CheckbatteryStatus_STOP_START_NMEA Then Start_NMEA()
        If Leser_aktiv Then AutoReceive(True)
    End Sub

    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "private Methoden"

    ''' <summary>
    ''' Performs either the connect sequence (Connect) or the disconnect sequence (Disconnect)
    ''' against the receiver, with a wait dialog showing progress. The final value of Connect
    ''' becomes the correction state, so every failure path sets it to False.
    ''' </summary>
    Private Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean)
        ' Antenne zum Echtzeitnetzwerk verbinden/trennen
        If DEBUG_aus_Datei_lesen Then Exit Sub
        Cursor_Waitcursor()

        ' Cleared on both paths so that values from an earlier session do not survive; only the
        ' receiver-NTRIP connect path fills them again.
        _Signalstärke = -1
        _Netzbetreiber = Nothing

        Try

            'Funktionsaufrufe für Progressbar zählen
            Dim MaxProgress As Integer = 3
            ' MaxProgress is the maximum of the wait dialog's progress bar, sized to the steps
            ' that each branch performs.
            If Connect Then
                'Beim Connect wird die aktuellste Konfiguration aus der INI-Datei geladen,
                'um immer mit dem aktuellsten Profil und den aktuellsten Einstellungen zu verbinden
                Einstellungen.Laden()
                If ControllerNTRIPVerwenden Then
                    MaxProgress += 8
                Else
                    MaxProgress += 15
                End If
                WarteDialogAnzeigen(ParentForm, MaxProgress, "verbinde NTRIP", "Bitte warten...", False, False)
            ElseIf Disconnect Then
                MaxProgress += 1
                WarteDialogAnzeigen(ParentForm, MaxProgress, "trenne NTRIP", "Bitte warten...", False, False)
            End If

            WarteDialogPerformStep(1)
            ' Stops the reader and waits for it to end, so that from here on only this method
            ' reads answers from the link.
            AutoReceive(False)
            ' False means that not even partial text came back. The link is then closed, Connect
            ' ends as False, and Exit Try jumps straight to closing the dialog.
            If Stop_NMEA() = False Then
                Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Antenne_trennen(True)
                Connect = False
                Exit Try
            End If
            ' The battery is queried while output is already stopped, so the flag is cleared to
            ' avoid a second stop/start. Afterwards it is set again, so that standalone
            ' Akkuabfrage calls pause the reader themselves.
            _CheckbatteryStatus_STOP_START_NMEA = False
            Akkuabfrage()
            _CheckbatteryStatus_STOP_START_NMEA = True

            '_____ INTERNET-VERBINDUNG
            If Connect Then
                ' The answers to the SET commands are logged but not checked. Each command still
                ' waits up to Timeout for a "*" in its reply.
                Dim Antwort As String = Schreibe_mit_Rückgabe("SET,DEVICE.SYS_MODE,ROVER", Timeout)
                WarteDialogPerformStep(1)
                ' The correction format comes from the settings; for example, RTCM_V3 is sent as
                ' "RTCM3".
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.BASE.DIFF_TYPE," & Diff_Type_String_aus_Einstellungen(), Timeout)
                WarteDialogPerformStep(1)
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.ELE_MASK," & Einstellungen.ElevationsMaske, Timeout)
                WarteDialogPerformStep(1)
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.GPS,ENABLE", Timeout) 'GPS
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.GLONASS,ENABLE", Timeout) 'GLONASS
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.GALILEO,ENABLE", Timeout) 'GALILEO
                Antwort = Schreibe_mit_Rückgabe("SET,GPS.BEIDOU,ENABLE", Timeout) 'BDS
                WarteDialogPerformStep(1)
                Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.MODE,NTRIP", Timeout)
                WarteDialogPerformStep(1)
                If ControllerNTRIPVerwenden Then
                    '___ NTRIP läuft durch CONTROLLER !
                    WarteDialogPerformStepMitInfoText("initialisiere Internetverbindung...")
                    _Korrekturdaten_empfangen = False
                    ' In controller mode the receiver takes its corrections over Bluetooth, where
                    ' Sende_aktuelle_Korrekturdaten delivers them.
                    Antwort = Schreibe_mit_Rückgabe("SET,DEVICE.CUR_DATALINK,BLUE", Timeout)
                    WarteDialogPerformStep(1)
                    ' Removing the handler first keeps repeated connects from attaching it twice;
                    ' in VB, removing a handler that is not attached has no effect.
                    RemoveHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                    ControllerNTRIP.StartNTRIP()
                    AddHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                    WarteDialogPerformStep(1)
                    ' Provisional value: the end of the method overwrites it with Connect, which
                    ' the correction wait below may set to False.
                    _Echtzeitkorrekturen_verbunden = True
                Else
                    '___ NTRIP läuft direkt durch Antenne !
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.APN," & Einstellungen.APN.ToLower, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.APNUSER," & Einstellungen.APN_Benutzername, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.APNPASS," & Einstellungen.APN_Kennwort, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,DEVICE.CUR_DATALINK,NETWORK", Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.ADDR," & Einstellungen.NtripIpAdresse, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.PORT," & Einstellungen.NtripPort, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.MOUNTPOINT," & Einstellungen.NtripMountPoint, Timeout)
                    WarteDialogPerformStep(1)
                    ' User and password are joined with "|". Schreibe_mit_Rückgabe hides this
                    ' command's value in the log but sends it unchanged.
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.MOUNTPOINTUSERPASS," & Einstellungen.NtripBenutzername & "|" & Einstellungen.NtripPasswort, Timeout)
                    WarteDialogPerformStep(1)
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.UPLOADGGA,1S", Timeout)
                    WarteDialogPerformStep(1)

                    Log_Verbindung.Verbindung_Internet_Start()
                    Log_Verbindung.Verbindung_RTK_Start()

                    ' Polls the network status about once per second for up to 60 s. The loop ends
                    ' early only when an answer contains "STATUS,OK" and does not contain "430".
                    ' When time runs out, the sequence continues anyway.
                    Dim Watch As New Stopwatch
                    Watch.Start()
                    While Watch.Elapsed.TotalSeconds <= 60
                        Antwort = Schreibe_mit_Rückgabe("GET,NETWORK.STATUS", Timeout) 'Rückgabe : "@GNSS,OK,NETWORK.STATUS,STATUS:ONLINE|430*43"
                        If Antwort.Contains("STATUS,OK") Then
                            If Not Antwort.Contains("430") Then Exit While
                        End If
                        System.Threading.Thread.Sleep(1000)
                    End While
                    Watch.Stop()

                    'The following command is used to connect to the server after AP has started: 
                    'Once NTRIP mode is set, shut down AP and run it again instead of resetting the receiver.
                    Antwort = Schreibe_mit_Rückgabe("SET,NETWORK.RECONNECT", Timeout * 2)
                    WarteDialogPerformStep(1)

                    'erstmal NMEA-Datenstrom stoppen
                    Stop_NMEA()

                    'Ermittle Signalstärke und den Mobilfunkprovider
                    'Internetstatus abfragen
                    Antwort = Schreibe_mit_Rückgabe("GET,NETWORK.STATUS", Timeout)
                    ' The level is read from the fifth field up to "%". For example, "100%*7E" is
                    ' logged as "100%" and stored as 1.0. A field without "%" makes Substring
                    ' throw, and the catch keeps -1.
                    Antwort = Schreibe_mit_Rückgabe("GET,NETWORK.SIGNAL_LEVEL", Timeout)
                    Try
                        'Antwort='$PASHR,NTQ,s,Signal Quality,100%*7E`r`n
                        If Antwort.Contains("*") Then
                            Dim Antwortarray() As String = Antwort.Split(","c)
                            If Antwortarray.Length = 5 Then
                                Dim Signalstärke As String = Antwortarray(4).Substring(0, Antwortarray(4).IndexOf("%"))
                                If IsNumeric(Signalstärke) Then
                                    Log_Verbindung.Log("Signalstärke: " & CInt(Signalstärke) & "%", False)
                                    _Signalstärke = CInt(Signalstärke) / 100
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        _Signalstärke = -1
                    End Try

                    ' The provider is the text of the fifth field before "*"; exactly five fields
                    ' and a "LOCAL_SP,OK" marker are required, or the value stays Nothing.
                    Antwort = Schreibe_mit_Rückgabe("GET,NETWORK.LOCAL_SP", Timeout)
                    'Antwort='@GNSS,OK,NETWORK.LOCAL_SP,LOCAL_SP A1.internet*65
                    Try
                        If Not String.IsNullOrEmpty(Antwort) Then
                            If Antwort.Contains("LOCAL_SP,OK") AndAlso Antwort.Contains("*") Then
                                Dim Antwortarray() As String = Antwort.Split(","c)
                                If Antwortarray.Length = 5 Then
                                    _Netzbetreiber = Antwortarray(4).Substring(0, Antwortarray(4).IndexOf("*"))
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        _Netzbetreiber = Nothing
                    End Try

                End If

                Log_Verbindung.Verbindung_RTK_Ende()
                Log_Verbindung.Verbindung_Internet_Ende()

                'Datenstrom wieder starten
                Start_NMEA()
                ' The reader is restarted only after NMEA output has been requested again.
                AutoReceive(True)

                ' Waits up to 30 s for the first correction update. DoEvents keeps the UI
                ' responsive, and a timeout turns the whole connect into a failure.
                If ControllerNTRIPVerwenden Then
                    'Es kann passieren, dass die Netzwerkverbindung steht, 
                    'die Bluetoothverbindung zum Controller aber fehlschlägt!
                    WarteDialogPerformStepMitInfoText("warte auf Korrekturdaten...")
                    Dim WatchKorrekturdatenTimeout As New Stopwatch
                    WatchKorrekturdatenTimeout.Start()
                    ' The flag is set by the correction event handler, which the StartNTRIP call
                    ' above hooks up.
                    While _Korrekturdaten_empfangen = False
                        Thread.Sleep(100)
                        Application.DoEvents()
                        If WatchKorrekturdatenTimeout.ElapsedMilliseconds > 30000 Then
                            Log_Verbindung.Log("Timeout NTRIP-Verbindungsaufbau!", True)
                            _Echtzeitkorrekturen_verbunden = False
                            Connect = False
                            Exit While
                        End If
                    End While

                End If

                WarteDialogPerformStep(1)

            ElseIf Disconnect = True Then

                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()

                ' The handler is removed before StopNTRIP, so no further corrections are forwarded
                ' once the network connection is being closed.
                If ControllerNTRIPVerwenden Then
                    'NTRIP-Verbindung abbauen
                    RemoveHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                    ControllerNTRIP.StopNTRIP()
                Else
                    Schreibe_mit_Rückgabe("SET,NETWORK.DISCONNECT", Timeout) 'Network Disconnect 
                End If

                ' The receiver's correction data link is cleared in both modes.
                Schreibe_mit_Rückgabe("SET,DEVICE.CUR_DATALINK,NO_DATALINK", Timeout)
                WarteDialogPerformStep(1)

                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()

            End If

            WarteDialogPerformStep(1)
        Catch ex As Exception
            ' Any exception in either sequence shows the error dialog and marks the corrections as
            ' not connected.
            Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
            Connect = False
        End Try

        ' Reached on every path, including Exit Try and exceptions, so the dialog and cursor are
        ' always restored.
        WarteDialogSchließen()
        Cursor_Default()
        ' Connect is False for a disconnect, after a failed Stop_NMEA, a correction timeout or
        ' an error.
        _Echtzeitkorrekturen_verbunden = Connect
    End Sub

    ''' <summary>
    ''' Sends UNLOGALL, then keeps reading in 250 ms slices until the answer contains "unlogall" (in
    ''' any case) or 5 s have passed in the loop. It returns True for any non-blank reply, even one
    ''' without the echo, so it mainly proves that the receiver answers at all.
    ''' </summary>
    Private Function Stop_NMEA() As Boolean
        If DEBUG_aus_Datei_lesen Then Return True
        Dim Ergebnis As String = Schreibe_mit_Rückgabe("UNLOGALL", 3000)
        Dim Watch As New Stopwatch
        Watch.Start()
        Do
            If Ergebnis.ToLower.Contains("unlogall") Then Exit Do
            Ergebnis &= Lese_mit_Timeout(250)
            If Watch.ElapsedMilliseconds > 5000 Then Exit Do
        Loop
        Watch.Stop()
        Return Ergebnis.Trim <> String.Empty
    End Function

    ''' <summary>
    ''' Every command uses timeout 0, so replies are not waited for and are not logged when empty;
    ''' any leftover reply text is later consumed by the reader. The tilt sentence is requested only
    ''' when Unterstützt_Libelle is True.
    ''' </summary>
    Private Sub Start_NMEA()
        If DEBUG_aus_Datei_lesen Then Exit Sub

        'NMEA Daten aktivieren
        Schreibe_mit_Rückgabe("SET,GPS.NMEAVERSION,V41", 0) 'NMEA Version 4.10 einstellen
        Schreibe_mit_Rückgabe("LOG,GGA,ONTIME,1HZ", 0) 'Position/Zeit mit 1Hz anfordern
        Schreibe_mit_Rückgabe("LOG,GST,ONTIME,1HZ", 0) 'Position-String mit 1Hz anfordern
        Schreibe_mit_Rückgabe("LOG,GSV,ONTIME,1HZ", 0) 'Satellite-Info mit 1Hz anfordern
        Schreibe_mit_Rückgabe("LOG,GSA,ONTIME,1HZ", 0) 'Dilution of position with 1Hz request

        If Unterstützt_Libelle Then Schreibe_mit_Rückgabe("LOG,GEPOSE,ONTIME,1HZ", 0) 'Posen-Winkel - TILT=Libelle
    End Sub

#End Region

#Region "RTK - Proxy-Funktionen"

    ''' <summary>
    ''' Handler for the controller's CorrectionsUpdate event; it forwards the controller's latest
    ''' correction block to the receiver over Bluetooth. The confirmation flag is set first, so the
    ''' connect wait ends even if sending fails afterwards.
    ''' </summary>
    Private Sub Sende_aktuelle_Korrekturdaten()
        ' Sendet die aktuellen Korrekturdaten an die GPS-Antenne
        ' (greift auf die aktuellen Korrekturdaten zu, welche der Controller per NTRIP geholt hat)

        Try
            If DEBUG_aus_Datei_lesen Then Exit Sub

            _Korrekturdaten_empfangen = True 'Bestätigung an Verbindungshandling

            'Kopie der aktuellsten Korrekturdaten erstellen
            Dim MostRecentCorrectionsLocalCopy() As Byte = CType(ControllerNTRIP.MostRecentCorrections.Clone, Byte())

            ' Correction-Message versenden
            ' Sende Correction-Message via Bluetooth
            Dim Lengthbytes As Byte() = BitConverter.GetBytes(CType(MostRecentCorrectionsLocalCopy.Length, Int16))

            ' The frame consists of six fixed header bytes, the payload length as Int16, the
            ' payload and the CRC32 as four bytes, so a 100-byte payload gives 6 + 2 + 100 + 4 =
            ' 112 bytes. A payload longer than 32767 bytes makes the Int16 conversion above throw;
            ' the catch below then ends the call without sending.
            Dim CRC As UInt32 = CRC32.CalculateBlockCRC32(MostRecentCorrectionsLocalCopy)

            Dim DataToSend As New List(Of Byte)
            DataToSend.Add(204) 'SyncByte 1
            DataToSend.Add(51) 'SyncByte2
            DataToSend.Add(0) 'SyncByte3
            DataToSend.Add(0) 'SyncByte4
            DataToSend.Add(1) 'Byte1
            DataToSend.Add(0) 'Byte2
            DataToSend.AddRange(Lengthbytes) 'Len(data) als Int16
            DataToSend.AddRange(MostRecentCorrectionsLocalCopy) 'Data
            DataToSend.AddRange(BitConverter.GetBytes(CRC))

            Bluetooth_sende_Daten(DataToSend.ToArray(), 400, False)

        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

#End Region

#Region " Hilfsfunktionen "

    ''' <summary>
    ''' CMR and CMRplus are both sent as "CMR". Any value not listed falls back to "RTCM3".
    ''' </summary>
    Private Function Diff_Type_String_aus_Einstellungen() As String
        Select Case Einstellungen.KorrekturSignal
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.CMR, GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus
                Return "CMR"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3
                Return "RTCM2"
            Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3
                Return "RTCM3"
            Case Else
                Return "RTCM3"
        End Select
    End Function

#Region "Hilfsfunktionen Lesen / Schreiben"

    ''' <summary>
    ''' True starts a new background reader thread. False clears the loop flag and then waits for
    ''' the last started thread, which notices the flag after its current pause (400 ms, or 1 s in
    ''' debug mode). Exceptions here are ignored.
    ''' </summary>
    Private Sub AutoReceive(ByVal NMEA As Boolean)
        Try
            lesen = NMEA
            If lesen Then
                Dim T As New System.Threading.Thread(AddressOf AutoReceive2)
                T.IsBackground = True
                T.Start()
                Lesethread = T
            Else
                ' Waits until the reader has ended, so a restart (as in Akkuabfrage) cannot leave
                ' the old reader running beside the new one.
                If Lesethread IsNot Nothing Then Lesethread.Join()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reader loop. Text is accumulated across passes, so an incomplete line at the end of one read
    ''' is completed by the next. A failure other than a thread abort stops the loop and writes the
    ''' error log.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim strNMEA As String = ""

        Do While lesen

            Try
                strNMEA &= Lese()

                Dim temp As String = ""
                ' Calls GetNmeaString repeatedly until its result stops changing, i.e. until no
                ' further complete line can be taken from the buffer.
                Do While Not temp = strNMEA
                    temp = strNMEA
                    strNMEA = GetNmeaString(strNMEA)
                Loop

                If _DEBUG_aus_Datei_lesen Then
                    Thread.Sleep(1000)
                Else
                    Thread.Sleep(400)
                End If

            Catch ex As Exception
                If Not TypeOf ex Is ThreadAbortException Then
                    lesen = False
                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        Loop
    End Sub

    Private Function Lese() As String
        ' The replay gathers lines until the next "$GPGGA" after at least one line. It steps the
        ' index back so that this GGA line starts the next block, so each call returns one epoch
        ' starting with GGA.
        If DEBUG_aus_Datei_lesen Then
            Dim MyStr As String = String.Empty
            Do
                Dim MyLine As String = DEBUG_aus_Datei_lesen_hole_Zeile()
                If MyLine.StartsWith("$GPGGA") AndAlso MyStr.Any Then
                    _DEBUG_aus_Datei_lesen_hole_Zeile_Index -= 1
                    Return MyStr
                End If
                MyStr &= MyLine & Environment.NewLine
            Loop
        End If

        Dim strData As String = ""
        Dim bytData As Integer

        Try
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then

                ' Reads only the bytes already buffered, so the call never waits for new data.
                bytData = Serial.SerialPort.BytesToRead

                If bytData > 0 Then
                    'Er muss 1 groesser sein, sonst, Absturz
                    Dim Buffer((bytData + 1) - 1) As Byte

                    'Timeout settings so a ReadLine can end
                    Serial.SerialPort.ReadTimeout = 5000
                    'read the available bytes
                    bytData = Serial.SerialPort.Read(Buffer, 0, bytData)

                    'convert our array to a string
                    strData &= System.Text.Encoding.ASCII.GetString(Buffer, 0, bytData)
                End If

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                ' On Bluetooth the stream is drained while it reports data, but for at most 100 ms
                ' per call.
                Dim Watch As New Stopwatch
                Watch.Start()
                While Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso Watch.ElapsedMilliseconds < 100
                    bytData = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If bytData > 0 Then
                        Dim Buffer((bytData + 1) - 1) As Byte
                        bytData = Schnittstelle_Bluetooth.getBasisStream.Read(Buffer, 0, bytData)
                        'convert our array to a string
                        strData &= System.Text.Encoding.ASCII.GetString(Buffer, 0, bytData)
                    End If
                End While

            End If
        Catch ex As Exception

        End Try

        ' When the license check is true, all non-blank raw text is appended to a log file in the
        ' program folder.
        If istIXRITRALizenz() AndAlso strData.Trim <> String.Empty Then
            Using MySW As New IO.StreamWriter(IO.Path.Combine(ProgrammPfad, "GPSStonexS9_Log.txt"), True, Encoding.Default)
                MySW.Write(strData)
            End Using
        End If

        Return strData
    End Function

    ''' <summary>
    ''' Drops everything before the first "$" or "@", splits the rest at line breaks, and handles
    ''' each complete line. A line counts as complete when it is longer than 10 characters and has
    ''' "*" third from its end (two checksum characters). The function returns the text after the
    ''' last complete line. For example, "xx$GPGGA,...*5F" + NewLine + "$GPGS" queues the GGA line
    ''' and returns "$GPGS". Incomplete lines before the last complete one are lost.
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        Dim intNMEAStringBegin As Integer = strNMEA.IndexOf("$")
        Dim intNMEAStringBegin_Proprietär As Integer = strNMEA.IndexOf("@")
        Dim intNMEAStringBegin_irgendeiner As Integer
        ' Text with no start marker is discarded entirely.
        If intNMEAStringBegin < 0 AndAlso intNMEAStringBegin_Proprietär < 0 Then Return String.Empty
        If intNMEAStringBegin_Proprietär < 0 Then
            'nur Standard
            intNMEAStringBegin_irgendeiner = intNMEAStringBegin
        ElseIf intNMEAStringBegin < 0 Then
            'nur Proprietär
            intNMEAStringBegin_irgendeiner = intNMEAStringBegin_Proprietär
        Else
            'beides drinnen
            intNMEAStringBegin_irgendeiner = If(intNMEAStringBegin < intNMEAStringBegin_Proprietär, intNMEAStringBegin, intNMEAStringBegin_Proprietär)
        End If
        If intNMEAStringBegin_irgendeiner < 0 Then Return String.Empty
        strNMEA = strNMEA.Substring(intNMEAStringBegin_irgendeiner)

        Dim NMEAZeilen() As String = Split(strNMEA, Environment.NewLine)
        ' Text without a line break is returned unchanged, which also ends the repeat loop in
        ' AutoReceive2.
        If NMEAZeilen.Length > 1 Then
            Dim LastCompleteLine As Integer = -1
            For i As Integer = 0 To NMEAZeilen.Length - 1
                If NMEAZeilen(i).Length > 10 AndAlso NMEAZeilen(i).Substring(NMEAZeilen(i).Length - 3, 1) = "*" Then
                    If NMEAZeilen(i).StartsWith("$") Then
                        '$GPGGA,034133.01,4812.5581639,N,01602.5105282,E,1,07,1.04,227.1558,M,,,,*5F
                        '$GPGSA,A,3,02,05,06,13,15,18,25,,,,,,1.34,1.04,0.85,1*03
                        Dim temp As String = NMEAZeilen(i)

                        ' GGA lines are extended with tilt values only when tilt measurement is in
                        ' use and both values are currently valid.
                        If Verwendet_Schrägmessung AndAlso temp.StartsWith("$GPGGA") AndAlso Antenne_korrigiert_aktuell_Schrägstellung Then
                            temp = GGA_Extension(temp, _TiltAngle, _TiltOrientation)
                        End If

                        SyncLock NmeaLines
                            NmeaLines.Add(temp)
                        End SyncLock
                    ElseIf NMEAZeilen(i).StartsWith("@GEPOSE") Then
                        Dim Korrekt As Boolean = False
                        Try
                            Dim TiltArray() As String = NMEAZeilen(i).Split(","c)
                            If TiltArray.Length > 7 Then
                                '1 Grad=5 Libellenblasen
                                _Libelle_Winkel_Y = Convert.ToDouble(TiltArray(2), System.Globalization.CultureInfo.InvariantCulture) * 5.0
                                _Libelle_Winkel_X = -Convert.ToDouble(TiltArray(3), System.Globalization.CultureInfo.InvariantCulture) * 5.0
                                If Verwendet_Schrägmessung Then
                                    Dim Messverfügbar As String = TiltArray(6)
                                    Dim KorrekturInBetrieb As String = TiltArray(7)
                                    If Messverfügbar = "1" AndAlso KorrekturInBetrieb = "1" AndAlso Not String.IsNullOrEmpty(TiltArray(4)) Then
                                        _TiltAngle = Convert.ToDouble(TiltArray(4), System.Globalization.CultureInfo.InvariantCulture)
                                        _TiltOrientation = Convert.ToDouble(TiltArray(5), System.Globalization.CultureInfo.InvariantCulture)
                                    Else
                                        _TiltAngle = Double.NaN
                                        _TiltOrientation = Double.NaN
                                    End If
                                End If
                                Korrekt = True
                            End If
                        Catch ex As Exception

                        Finally
                            ' Fewer than 8 fields or any parse error sets all four angle values to
                            ' NaN, so a bad line never leaves values half updated.
                            If Korrekt = False Then
                                _Libelle_Winkel_X = Double.NaN
                                _Libelle_Winkel_Y = Double.NaN
                                _TiltAngle = Double.NaN
                                _TiltOrientation = Double.NaN
                            End If
                        End Try

                    End If
                    ' Other complete lines, such as "@GNSS" command answers, count as consumed
                    ' too; they are dropped while the reader runs.
                    LastCompleteLine = i
                End If
            Next
            ' Only fragments after the last complete line are kept; they are joined without line
            ' breaks.
            If LastCompleteLine <> -1 Then
                strNMEA = ""
                Try
                    If LastCompleteLine <> NMEAZeilen.Length - 1 Then
                        For i As Integer = LastCompleteLine + 1 To NMEAZeilen.Length - 1
                            strNMEA &= NMEAZeilen(i)
                        Next
                    End If
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try

            End If
        End If
        Return strNMEA
    End Function

    Private Sub Schreibe(ByVal text As String, ByVal Time As Integer)

        If DEBUG_aus_Datei_lesen Then Exit Sub

        ' Empty commands are not sent, and in debug mode nothing is written.
        If Not text.Length > 0 Then Exit Sub
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            Serial.SerialPort.WriteTimeout = _Timeout_schreiben
            Serial.SerialPort.WriteLine(text & Environment.NewLine)
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            'NMEA-Daten vorher weglesen
            Bluetooth_Flushbuffer()
            Lese() ' Flush Data Buffers to ensure to only read current Ack IDs

            'Schreibe
            Bluetooth_sende_Daten(text & Environment.NewLine, _Timeout_schreiben)
        End If
        ' Schreibe_mit_Rückgabe passes 0, so commands are never delayed here.
        If Time > 0 Then Thread.Sleep(Time)
    End Sub

    Private Function Schreibe_mit_Rückgabe(ByVal text As String, ByVal TimeOut As Integer) As String
        'Kennwörter nicht im Verbindungslog ausgeben
        Dim Logtext As String = text
        ' Only the log text is masked; the real command, including the password, is still sent.
        If text.StartsWith("SET,NETWORK.APNPASS,") Then Logtext = "SET,NETWORK.APNPASS,***"
        If text.StartsWith("SET,NETWORK.MOUNTPOINTUSERPASS,") Then Logtext = "SET,NETWORK.MOUNTPOINTUSERPASS,***"
        Log_Verbindung.Sende_Befehl(Logtext)
        Schreibe(text, 0)
        Dim Rückgabe As String = Lese_mit_Timeout(TimeOut)

        ' With timeout 0 and no reply nothing is logged, which keeps the fire-and-forget commands
        ' of Start_NMEA out of the log.
        If Rückgabe <> "" OrElse TimeOut <> 0 Then Log_Verbindung.Empfange_Rückgabe(Rückgabe)

        Return Rückgabe
    End Function

    Private Function Lese_mit_Timeout(ByVal TimeOut As Integer) As String
        Dim Empfangen As String = ""
        'Liest, bis eine vollständige Antwort (mit Prüfsumme "*") empfangen wurde oder der Timeout abgelaufen ist
        Dim Watch As New Stopwatch
        Watch.Start()
        ' Calls Lese in a tight loop without sleeping. It stops at the first chunk that brings a
        ' "*", so text received after the checksum in the same chunk is included in the result.
        Do While Watch.ElapsedMilliseconds <= TimeOut
            Empfangen &= Lese()
            If Empfangen.Contains("*") Then Exit Do
        Loop
        Return Empfangen
    End Function

#End Region

#End Region

#Region " Mountpointliste ermitteln "

    ''' <summary>
    ''' In controller mode this returns an empty list without contacting anything. Otherwise it
    ''' opens the bare link (no configuration, no reader), stops NMEA output, requests the
    ''' mountpoint list, runs a full disconnect and parses the answer with the base class's
    ''' sourcetable parser.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
        'Anfrage der Rover Station nach einer Mountpoint-Liste
        Dim Mountpoints As New List(Of String)
        If DEBUG_aus_Datei_lesen Then Return Mountpoints
        Log_Verbindung.Mountpointliste_Start()

        If Antenne_verbunden Then Antenne_trennen()
        If ControllerNTRIPVerwenden Then
        Else
            'NTRIP läuft direkt durch Antenne !
            WarteDialogAnzeigen(ParentForm, 5, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)
            Antenne_verbinden(True)
            WarteDialogPerformStep(1)
            Stop_NMEA()
            WarteDialogPerformStep(1)
            Dim Antwort As String = Schreibe_mit_Rückgabe("GET,NETWORK.MOUNTPOINTLIST", Timeout)
            WarteDialogPerformStep(1)
            Antenne_trennen()
            WarteDialogPerformStep(1)

            Mountpoints = GPS_Antenne_Basis.NTRIP_Sourcetable_ermittle_Mountpoints(Antwort)

            WarteDialogPerformStep(1)
            WarteDialogSchließen()
        End If
        Log_Verbindung.Mountpointliste_Ende()
        Return Mountpoints
    End Function

#End Region

#Region " GPS-Signalstärke "

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' A fraction 0..1 from the last receiver-NTRIP connect, or -1.
    ''' </summary>
    Public Overrides ReadOnly Property Signalstärke() As Single
        Get
            Return _Signalstärke
        End Get
    End Property

    Public Overrides ReadOnly Property Netzbetreiber As String
        Get
            Return _Netzbetreiber
        End Get
    End Property

#End Region

#Region " Libelle "

    Public Overrides ReadOnly Property Libelle_Winkel_X() As Double
        Get
            Return _Libelle_Winkel_X
        End Get
    End Property

    Public Overrides ReadOnly Property Libelle_Winkel_Y() As Double
        Get
            Return _Libelle_Winkel_Y
        End Get
    End Property

    Public Overrides ReadOnly Property Richtungswinkel() As Double
        Get
            Return _Richtungswinkel
        End Get
    End Property

    Public Overrides ReadOnly Property Schrägstellung_Winkel() As Double
        Get
            Return _Schrägstellung_Winkel
        End Get
    End Property

    ''' <summary>
    ''' Tilt correction counts as active only while both the angle and the orientation are numbers;
    ''' GetNmeaString uses this to decide whether to extend GGA lines.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_korrigiert_aktuell_Schrägstellung As Boolean
        Get
            If Double.IsNaN(_TiltAngle) OrElse Double.IsNaN(_TiltOrientation) Then Return False
            Return True
        End Get
    End Property


#End Region

#Region " Stonex Rover "

    Public Overrides ReadOnly Property Unterstützt_ControllerNTRIP() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region " DEBUG_aus_Datei_lesen "

    Private ReadOnly Property DEBUG_aus_Datei_lesen As Boolean
        Get
            Return _DEBUG_aus_Datei_lesen
        End Get
    End Property

    ''' <summary>
    ''' The file is loaded on first access and cached for all later calls.
    ''' </summary>
    Private ReadOnly Property DEBUG_aus_Datei_lesen_NMEA_Daten As List(Of String)
        Get
            If _DEBUG_aus_Datei_lesen_NMEA_Daten Is Nothing Then
                _DEBUG_aus_Datei_lesen_NMEA_Daten = ReadAllLines("GNSS_S10.txt")
            End If
            Return _DEBUG_aus_Datei_lesen_NMEA_Daten
        End Get
    End Property

    Private Function DEBUG_aus_Datei_lesen_hole_Zeile() As String
        ' When the index passes the end it wraps to 0, so the replay loops endlessly. Lese may
        ' step the index back by one to push a line back.
        If _DEBUG_aus_Datei_lesen_hole_Zeile_Index > DEBUG_aus_Datei_lesen_NMEA_Daten.Count - 1 Then _DEBUG_aus_Datei_lesen_hole_Zeile_Index = 0
        Dim MyZeile As String = DEBUG_aus_Datei_lesen_NMEA_Daten(_DEBUG_aus_Datei_lesen_hole_Zeile_Index)
        _DEBUG_aus_Datei_lesen_hole_Zeile_Index += 1
        Return MyZeile
    End Function

#End Region

End Class
