''' <summary>
''' Drives a GNSS receiver over a serial port or a Bluetooth link. It opens the link, configures the
''' receiver with text commands, can bring up a cellular NTRIP or data-call correction link (or
''' relay corrections from the controller's own NTRIP client), and collects the receiver's NMEA
''' sentences. Commands go out through SendWaitFor, which writes via WriteToDevice and polls
''' ReadFromDevice for an acknowledgement. Binary status replies for batteries, cellular and NTRIP
''' state are read with ReadFromDevice_Bytes and decoded by byte offset. NMEA output and commands
''' share one link, so Stop_NMEA must silence the output and stop the background reader before any
''' command sequence, and Start_NMEA turns both back on afterwards. The reader thread started by
''' AutoReceive splits incoming text into sentences in NmeaLines, which Hole_NMEA_Daten drains under
''' the same lock.
''' </summary>
Public Class GPS_Altus_APS_NR2
    Inherits GPS_Antenne_Basis
    Implements IDisposable

    ''' <summary>
    ''' Used only for cable connections; Antenne_verbinden replaces it with a new 115200-baud port
    ''' on every connect, and Treiber_initialisiert only checks whether any port object exists.
    ''' </summary>
    Private serial As IO.Ports.SerialPort
    ''' <summary>
    ''' Run flag of the background reader. It starts as True, so AutoReceive(True) starts a thread
    ''' only after AutoReceive(False) has cleared it, as Stop_NMEA does before Start_NMEA in the
    ''' connect sequence.
    ''' </summary>
    Private lesen As Boolean = True
    ''' <summary>
    ''' Complete NMEA sentences found by the reader thread; filled in GetNmeaString and emptied in
    ''' Hole_NMEA_Daten, both inside SyncLock on this list.
    ''' </summary>
    Private NmeaLines As New List(Of String)
    ''' <summary>
    ''' Charge as a fraction (raw byte / 100), so a byte of 75 is stored as 0.75; the AkkuStatus
    ''' properties clamp it to at most 1 when read.
    ''' </summary>
    Private _BatteryStatus1 As Single
    Private _BatteryStatus2 As Single
    Private _BatteryAktiv1 As Boolean
    Private _BatteryAktiv2 As Boolean
    ''' <summary>
    ''' Set by the CorrectionsUpdate handler when the controller's NTRIP client delivers data;
    ''' Echtzeitkorrekturen_verbinden resets it and then polls it for up to 30 seconds.
    ''' </summary>
    Private _Korrekturdaten_empfangen As Boolean = False
    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    ''' <summary>
    ''' Remaining-time value built from two reply bytes as high * 255 + low; forced to zero whenever
    ''' the matching charge is zero.
    ''' </summary>
    Private _Battery1_Restdauer As Integer = 0
    Private _Battery2_Restdauer As Integer = 0
    ''' <summary>
    ''' Time of the last battery reply that was long enough to decode; stays Date.MinValue until
    ''' then.
    ''' </summary>
    Private _BatteryStatus_Prüfuhrzeit As Date = Date.MinValue
    ''' <summary>
    ''' Send timeout handed to Bluetooth_sende_Daten for command writes.
    ''' </summary>
    Private _Timeout_schreiben As Integer = 2500
    ''' <summary>
    ''' True only while Verbindungstest runs; it makes Echtzeitkorrekturen_verbinden wait for the
    ''' real cellular and NTRIP status, and keeps SendWaitFor from clearing and showing the log on
    ''' each retry.
    ''' </summary>
    Private _Verbindungstest_läuft As Boolean = False
    ''' <summary>
    ''' -1 means unknown; it is reset before connecting and disconnecting, and only a valid cellular
    ''' status reply sets a value of 0 or more.
    ''' </summary>
    Private _Signalstärke As Single = -1
    Private _Netzbetreiber As String = Nothing
    Private _Verbindungsart_2G_3G_4G As String = Nothing

    Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.ALTUS_APS_NR2
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_ControllerNTRIP As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Nothing happens if the flag already has the requested value, so repeated calls never start a
    ''' second thread. The thread is a background thread and does not keep the process alive. When
    ''' switching off, the flag is cleared and the caller waits 50 ms; the running thread leaves its
    ''' loop the next time it checks the flag.
    ''' </summary>
    Private Sub AutoReceive(ByVal status As Boolean)
        Try
            If lesen <> status Then
                lesen = status
                If status Then
                    Dim receivethread As New Threading.Thread(AddressOf AutoReceive2)
                    receivethread.IsBackground = True
                    receivethread.Start()
                Else
                    System.Threading.Thread.Sleep(50)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Every 400 ms the reader appends whatever bytes are waiting on the active link, decoded as
    ''' ASCII, to tempstring, then peels complete sentences off the front with GetNmeaString. An
    ''' unfinished sentence stays in tempstring for the next pass.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim tempstring As String = ""
        Dim AlterReceiveString As String
        Dim NewString As String
        While lesen
            Try
                ' Reads from whichever link Verbindungsart selects; for any other connection type
                ' nothing is read and the loop only sleeps.
                If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                    Dim Count As Integer = serial.BytesToRead
                    If Count > 0 Then ' Daten empfangen
                        ' VB array bounds are inclusive, so the array has Count + 1 elements; only
                        ' the Count bytes actually read are decoded.
                        Dim ByteBuffer(Count) As Byte
                        Count = serial.Read(ByteBuffer, 0, Count)
                        tempstring = tempstring & Text.Encoding.ASCII.GetString(ByteBuffer, 0, Count)
                    End If
                ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                    Dim Count As Integer = Me.Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If Count > 0 Then
                        Dim ByteBuffer(Count) As Byte
                        Count = Me.Schnittstelle_Bluetooth.getBasisStream.Read(ByteBuffer, 0, Count)
                        tempstring = tempstring & Text.Encoding.ASCII.GetString(ByteBuffer, 0, Count)
                    End If
                End If
                ' GetNmeaString removes at most one sentence per call, so it is called until the
                ' buffer stops changing. Example: "$A*11$B*22$C" yields $A*11, then $B*22, then
                ' stays at "$C" and the loop ends.
                AlterReceiveString = ""
                Do Until AlterReceiveString = tempstring
                    NewString = GetNmeaString(tempstring)
                    AlterReceiveString = tempstring
                    tempstring = NewString
                Loop
                Threading.Thread.Sleep(400)

            Catch ex As Exception
                ' Any failure other than a thread abort clears lesen and is written to the error
                ' log; the While condition then ends the reader.
                If Not TypeOf ex Is Threading.ThreadAbortException Then
                    lesen = False
                    NorbeTia.Basis.Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Extracts one sentence. After CR and LF are removed, the text from the first '$' up to the
    ''' next '$' is taken. It is kept only if it is longer than three characters and has '*' three
    ''' places from the end, the spot before a two-digit checksum. The return value is the rest of
    ''' the buffer from the second '$' on, which also drops anything before the first '$'. Without a
    ''' second '$', the stripped input is returned, because the last sentence may still be arriving.
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        strNMEA = strNMEA.Replace(Chr(10), "").Replace(Chr(13), "")
        Dim sNmeaStartnNmeaEnd As String
        Dim startpos As Integer, endpos As Integer
        startpos = strNMEA.IndexOf("$")
        ' No '$' at all, or a '$' with only one character after it, leaves the buffer as it is.
        If startpos < 0 Or startpos = strNMEA.Length - 2 Then Return strNMEA
        endpos = strNMEA.IndexOf("$", startpos + 1)
        If endpos > -1 Then
            sNmeaStartnNmeaEnd = strNMEA.Substring(startpos, endpos - startpos).Trim
            If sNmeaStartnNmeaEnd.Length > 3 AndAlso sNmeaStartnNmeaEnd.StartsWith("$") AndAlso sNmeaStartnNmeaEnd(sNmeaStartnNmeaEnd.Length - 3) = "*" Then
                ' The lock is shared with Hole_NMEA_Daten, which runs on the caller's thread while
                ' this runs on the reader thread.
                SyncLock NmeaLines
                    NmeaLines.Add(sNmeaStartnNmeaEnd)
                End SyncLock
            End If
            Return strNMEA.Substring(endpos)
        End If
        Return strNMEA
    End Function

    ''' <summary>
    ''' Unless only the device link is to be closed, the correction link is shut down first, because
    ''' that needs the open link to send its commands; only then is the serial port or Bluetooth
    ''' link closed.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        Log_Verbindung.Verbindung_trennen_Start()
        NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
        If nur_Geräteverbindung_trennen = False Then
            Echtzeitkorrekturen_trennen_intern()
        End If


        ' Geräte trennen
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                If serial IsNot Nothing Then
                    If serial.IsOpen Then
                        serial.Close()
                    End If
                End If
            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()
        End Select

        NorbeTia.Basis.Funktionen.WarteDialogSchließen()
        NorbeTia.Basis.Funktionen.Cursor_Default()
        Log_Verbindung.Verbindung_trennen_Ende()
    End Sub

    ''' <summary>
    ''' Receiver-side port name used inside commands: COM1 when connected by cable, BT01 for any
    ''' other connection type.
    ''' </summary>
    Private ReadOnly Property NMEA_Ausgabeport As String
        Get
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    Return "COM1"
                Case Else
                    Return "BT01"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Reloads the settings and opens the link. Unless only the device link is wanted, it then runs
    ''' the full correction setup and drops the link again if that fails. The return value is read
    ''' live from Antenne_verbunden, so it is False after such a rollback even though the port had
    ''' opened.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

        Log_Verbindung.Verbindung_Start()
        NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
        Einstellungen.Laden()
        Dim Verbindungsaufbau_Erfolgreich As Boolean = False

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' An already open port is closed and given one second before a new SerialPort is
                ' created.
                If serial IsNot Nothing Then
                    If serial.IsOpen Then
                        serial.Close()
                        System.Threading.Thread.Sleep(1000)
                    End If
                End If
                ' Fixed line settings: 115200 baud, no parity, 8 data bits, one stop bit. Open
                ' throws if the port is missing or busy, and the exception is not caught in this
                ' method.
                serial = New IO.Ports.SerialPort(COMPort, 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One)
                serial.Open()
                Verbindungsaufbau_Erfolgreich = serial.IsOpen
            Case mögliche_Verbindungsarten.Bluetooth
                Verbindungsaufbau_Erfolgreich = Bluetooth_Verbindung_Öffnen("default")
        End Select

        If Verbindungsaufbau_Erfolgreich Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If
        Log_Verbindung.Verbindung_Ende()

        If Verbindungsaufbau_Erfolgreich Then
            ' After a successful open, the method pauses 250 ms before the correction setup sends
            ' its first command.
            System.Threading.Thread.Sleep(250)
            Basis.Funktionen.Cursor_Default()
            If nur_Geräteverbindung_initialisieren = False Then
                Echtzeitkorrekturen_verbinden()
                ' Echtzeitkorrekturen_verbunden also requires Antenne_verbunden, so this catches
                ' both a failed setup and a lost link.
                If Echtzeitkorrekturen_verbunden = False Then
                    Antenne_trennen()
                End If
            End If

        Else
            Basis.Funktionen.Cursor_Default()
        End If

        Return Antenne_verbunden
    End Function
    ''' <summary>
    ''' Live state of the chosen link; any other connection type counts as disconnected.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    Return (serial IsNot Nothing AndAlso serial.IsOpen)
                Case mögliche_Verbindungsarten.Bluetooth
                    Return Bluetooth_ist_verbunden()
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            ' The stored value is clamped to 1 on read; for example, a raw byte of 120 gives 1.2
            ' and is returned as 1.
            If _BatteryStatus1 > 1 Then _BatteryStatus1 = 1
            Return _BatteryStatus1
        End Get
    End Property
    Public Overrides ReadOnly Property AkkuStatus2() As Single
        Get
            If _BatteryStatus2 > 1 Then _BatteryStatus2 = 1
            Return _BatteryStatus2
        End Get
    End Property

    Public Overrides ReadOnly Property Akkuabfrage_2_Akkus_vorhanden() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuAktiv1() As Boolean
        Get
            Return _BatteryAktiv1
        End Get
    End Property
    Public Overrides ReadOnly Property AkkuAktiv2() As Boolean
        Get
            Return _BatteryAktiv2
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuBeschriftung1() As String
        Get
            Return "1"
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuBeschriftung2() As String
        Get
            Return "2"
        End Get
    End Property

    ''' <summary>
    ''' Requests the binary battery status and decodes it by offset. With mit_Progressbar, the
    ''' method stops NMEA output itself and restarts it afterwards. Without it, the caller must
    ''' already have stopped the output, as both internal callers do through Stop_NMEA; otherwise
    ''' NMEA text would mix into the binary reply.
    ''' </summary>
    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
        Dim ByteBuffer As Byte()
        If mit_Progressbar Then
            NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
            NorbeTia.Basis.Funktionen.WarteDialogAnzeigen(ParentForm, 7, "prüfe Batterien", "Bitte warten...", False, False)
            Stop_NMEA()
        End If
        ' Sent without waiting for an acknowledgement; the reply is read below as raw bytes for up
        ' to 10 seconds, or until at least 27 bytes have arrived.
        SendWaitFor("esoc, " & NMEA_Ausgabeport & ", BatteryStatus", False)
        ByteBuffer = ReadFromDevice_Bytes(10, 27)
        ' ReadFromDevice_Bytes returns one byte more than it received, so Length > 31 means at
        ' least 31 received bytes. A shorter reply leaves all battery fields and the check time
        ' unchanged.
        If ByteBuffer.Length > 31 Then
            '$PASHS,ACK,U*XX<CR><LF>
            '03 55 1C 00 63 68 61 72 67 69 6E 67 00 00 00 00 00 00 05 05 16 -> 75%
            '03 55 1C 00 64 6F 6E 65 00 00 00 00 00 00 00 00 00 00 05 05 10 -> 1 h 04 min

            '180 ALTUS APS_NR2, 1.3.0, serial #20039
            '$PASHS, PAR, BatteryStat,C, 0032,C, C,0064,2.1,1C,0A,-, -, 3C,0E, \0, 29*XX
            '02 53 48 33 1C 00 52 45 43 45 49 56 49 4E 47 00 00 00 00 00 00 03 03 03 03 -> 29%    05 05 07 00 FF 00 00 FF 00 1C 05
            '02 53 48 33 1C 00 52 45 43 45 49 56 49 4E 47 00 00 00 00 00 00 33 33 05 05 -> 33%    09 00 09 00 FF 00 00 FF 00 1C 05
            '02 53 48 33 1C 00 52 45 43 45 49 56 49 4E 47 00 00 00 00 00 00 03 03 05 07 -> 29%    0A 00 FF 00 FF 00 75 00 00 1C 05
            '02 53 48 33 1C 00 52 45 43 45 49 56 49 4E 47 00 00 00 00 00 00 04 04 05 08 -> 40%    0B 00 02 00 FF 00 27 01 09 64 0B

            _BatteryStatus_Prüfuhrzeit = Now
            ' Byte 15 selects the layout. With value 8, battery 1 is at offsets 20 to 23 and
            ' battery 2 at 28 to 31; a charge byte of 255 is read as 0, and the active flag is bit
            ' 2 tested with IsBitSet. With any other value, battery 2 is at 24 to 27, and a
            ' battery counts as active when its flag byte equals 5.
            If ByteBuffer(15) = 8 Then ' 2 Battery response
                If ByteBuffer(20) = 255 Then
                    _BatteryStatus1 = 0
                Else
                    _BatteryStatus1 = (ByteBuffer(20) / 100)
                End If
                _BatteryAktiv1 = NorbeTia.Basis.Funktionen.IsBitSet(ByteBuffer(21), 2)
                If _BatteryStatus1 > 0 Then
                    ' Remaining time = byte 23 * 255 + byte 22; for example, bytes 22 = 16 and 23
                    ' = 1 give 271. A zero charge forces it to 0.
                    _Battery1_Restdauer = ByteBuffer(23) * 255 + ByteBuffer(22)
                Else
                    _Battery1_Restdauer = 0
                End If

                If ByteBuffer(28) = 255 Then
                    _BatteryStatus2 = 0
                Else
                    _BatteryStatus2 = (ByteBuffer(28) / 100)
                End If
                _BatteryAktiv2 = NorbeTia.Basis.Funktionen.IsBitSet(ByteBuffer(29), 2)
                If _BatteryStatus2 > 0 Then
                    _Battery2_Restdauer = ByteBuffer(31) * 255 + ByteBuffer(30)
                Else
                    _Battery2_Restdauer = 0
                End If
            Else
                _BatteryStatus1 = (ByteBuffer(20) / 100)
                _BatteryAktiv1 = ByteBuffer(21) = 5
                If _BatteryStatus1 > 0 Then
                    _Battery1_Restdauer = ByteBuffer(23) * 255 + ByteBuffer(22)
                Else
                    _Battery1_Restdauer = 0
                End If

                _BatteryStatus2 = (ByteBuffer(24) / 100)
                _BatteryAktiv2 = ByteBuffer(25) = 5
                If _BatteryStatus2 > 0 Then
                    _Battery2_Restdauer = ByteBuffer(27) * 255 + ByteBuffer(26)
                Else
                    _Battery2_Restdauer = 0
                End If
            End If
        End If
        ' NMEA output is restarted only in the case where this method stopped it.
        If mit_Progressbar Then
            Start_NMEA()
            NorbeTia.Basis.Funktionen.WarteDialogSchließen()
            Basis.Funktionen.Cursor_Default()
        End If
    End Sub

    ''' <summary>
    ''' Public teardown of the correction link that keeps the device connected: after the internal
    ''' teardown, NMEA output is switched back on so positions keep arriving.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
        Echtzeitkorrekturen_trennen_intern()
        Start_NMEA()
        NorbeTia.Basis.Funktionen.Cursor_Default()
    End Sub

    ''' <summary>
    ''' Shuts down corrections in four dialog steps. It detaches from the controller's NTRIP client
    ''' if one is used, stops NMEA output, resets the cellular readings and refreshes the battery
    ''' status while the link is quiet. It then switches off the receiver's NTRIP client and data
    ''' call and resets the cellular parameters. Command results are not checked, and the flag is
    ''' cleared in any case.
    ''' </summary>
    Private Sub Echtzeitkorrekturen_trennen_intern()
        Basis.Funktionen.WarteDialogAnzeigen(ParentForm, 4, "trenne Netzwerk", "Bitte warten...", Treiber_initialisiert, False)

        Log_Verbindung.Verbindung_RTK_trennen_Start()

        ' ControllerNTRIP beenden
        If ControllerNTRIPVerwenden Then
            ' Detaching before StopNTRIP means no further corrections are forwarded to the
            ' receiver.
            RemoveHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
            ControllerNTRIP.StopNTRIP()
            ' Ten 'S' characters with a CR appended, sent without waiting for a reply.
            SendWaitFor(New String("S"c, 10), False)
        End If

        Stop_NMEA()
        Basis.Funktionen.WarteDialogPerformStep(1)

        ' Signalstärke auf Initialwert zurücksetzen
        _Signalstärke = -1
        _Netzbetreiber = Nothing
        _Verbindungsart_2G_3G_4G = Nothing

        Dim strRückgabe As String = String.Empty
        Akkuabfrage()
        Basis.Funktionen.WarteDialogPerformStep(1)

        SendWaitFor("setNTRIPSettings, all, off", True, , 5, , strRückgabe)
        SendWaitFor("setCellularDataCall, off", True, , 5, , strRückgabe)

        ' One-second pause between switching off the data call and resetting the cellular
        ' parameters; the reset then gets a longer 10-second wait per attempt.
        System.Threading.Thread.Sleep(1000)

        Basis.Funktionen.WarteDialogPerformStep(1)

        SendWaitFor("setCellularParameters, on, off", True, , 10, , strRückgabe)



        _Echtzeitkorrekturen_verbunden = False

        Basis.Funktionen.WarteDialogPerformStep(1)

        Log_Verbindung.Verbindung_RTK_trennen_Ende()
        Basis.Funktionen.WarteDialogSchließen()
    End Sub

    ''' <summary>
    ''' Configures the receiver as a rover and builds the correction link, advancing a 15-step wait
    ''' dialog. When a required command fails in SendWaitFor, Exit Try leaves the Try and skips all
    ''' later steps, and _Echtzeitkorrekturen_verbunden keeps whatever value it had before this
    ''' call. Exceptions show an error dialog and clear the flag.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        Log_Verbindung.Verbindung_RTK_Start()
        NorbeTia.Basis.Funktionen.Cursor_Waitcursor()

        ' Signalstärke auf Initialwert zurücksetzen
        _Signalstärke = -1
        _Netzbetreiber = Nothing
        _Verbindungsart_2G_3G_4G = Nothing

        NorbeTia.Basis.Funktionen.WarteDialogAnzeigen(ParentForm, 15, "starte Antenne", "Bitte warten...", False, False)
        Dim rückgabe As String = String.Empty

        Try



            ' NMEA output must be off before the command sequence so acknowledgements are not
            ' buried among sentences; the battery status is read at this quiet point too.
            If Stop_NMEA() = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            Akkuabfrage()
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setWiFiMode, off", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setCellularParameters, on, off", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setPVTMode, rover, StandAlone+DGPS+RTK", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setAntennaOffset, Main,0,0,0", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            ' The elevation mask from the settings is inserted as string concatenation formats it.
            If SendWaitFor("setElevationMask, PVT, " & Einstellungen_ReadOnly.ElevationsMaske, True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setGeoidUndulation, manual, 0", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            ' Tries constellation sets from largest to smallest, and AndAlso stops at the first
            ' set the receiver accepts. The first three are sent without repeating on a '$R?'
            ' error, so a rejected set falls through quickly; the setup is aborted only if all
            ' four fail.
            If (SendWaitFor("setSatelliteTracking, GPS+GLONASS+GALILEO+BEIDOU", True, , 5, , rückgabe, False) = False) AndAlso
                    (SendWaitFor("setSatelliteTracking, GPS+GLONASS+GALILEO", True, , 5, , rückgabe, False) = False) AndAlso
                    (SendWaitFor("setSatelliteTracking, GPS+GLONASS+BEIDOU", True, , 5, , rückgabe, False) = False) AndAlso
                    (SendWaitFor("setSatelliteTracking, GPS+GLONASS", True, , 5, , rückgabe) = False) Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            ' The result is ignored, so a rejected signal list does not stop the setup.
            SendWaitFor("setSignalTracking, GPSL1CA+GPSL2PY+GPSL2C+GLOL1CA+GLOL2CA+GALL1BC+GALE5a+GALE5b+GEOL1+BDSB1+BDSB2+QZSL1CA+QZSL2C+IRNL5", True, , 5, , rückgabe, False)
            Basis.Funktionen.WarteDialogPerformStep(1)

            If SendWaitFor("setNMEAVersion, v4x", True, , 5, , rückgabe) = False Then Exit Try
            Basis.Funktionen.WarteDialogPerformStep(1)

            ' Controller NTRIP path: the controller fetches corrections itself, and the receiver's
            ' own cellular link is switched off; corrections reach the receiver through
            ' Sende_aktuelle_Korrekturdaten.
            If ControllerNTRIPVerwenden Then

                ' ControllerNTRIP anmelden

                Basis.Funktionen.WarteDialogPerformStepMitInfoText("initialisiere Internetverbindung...")

                _Korrekturdaten_empfangen = False


                SendWaitFor("setCellularParameters, off, off", True, , 5, , rückgabe)

                ' Removing the handler before adding it keeps exactly one subscription, even if
                ' this method runs several times.
                RemoveHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten
                ControllerNTRIP.StartNTRIP()
                AddHandler clsControllerNTRIP.CorrectionsUpdate, AddressOf Sende_aktuelle_Korrekturdaten


                ' Marked as connected right away; whether corrections really arrive is checked in
                ' the wait loop after Start_NMEA.
                _Echtzeitkorrekturen_verbunden = True

            Else


                ' A PIN is sent only when one is configured; a blank PIN skips the command.
                If Einstellungen_ReadOnly.PIN.Trim <> "" Then
                    If SendWaitFor("setCellularPIN, " & Einstellungen_ReadOnly.PIN, True, , 5, , rückgabe) = False Then Exit Try
                End If

                Select Case Einstellungen.Verbindungsart
                    Case RTK_Profil.mögliche_Profilarten.Internet
                        ' Internetverbindung aufbauen
                        Basis.Funktionen.WarteDialogPerformStepMitInfoText("initialisiere Internetverbindung...")

                        If SendWaitFor("setNTRIPSettings, all, off", True, , 5, , rückgabe) = False Then Exit Try
                        ' All NTRIP slots are cleared first, then NTR1 is set as a client with
                        ' caster address, port, user, password and mount point from the settings;
                        ' Befehl_für_Log masks the password in the log.
                        If SendWaitFor("setNTRIPSettings, NTR1, Client, " & Einstellungen_ReadOnly.NtripIpAdresse & ", " & Einstellungen_ReadOnly.NtripPort & ", " & Einstellungen_ReadOnly.NtripBenutzername & ", " & Einstellungen_ReadOnly.NtripPasswort & ", " & Einstellungen_ReadOnly.NtripMountPoint & ", v2, auto", True, , 5, , rückgabe) = False Then Exit Try

                        ' Without an APN user, two empty quoted strings are sent for user and
                        ' password. The cellular command gets 30 seconds per attempt.
                        If Einstellungen_ReadOnly.APN_Benutzername = String.Empty Then
                            If SendWaitFor("setCellularParameters, on, on," & Einstellungen_ReadOnly.APN & ", """", """"", True, , 30, , rückgabe) = False Then Exit Try
                        Else
                            If SendWaitFor("setCellularParameters, on, on," & Einstellungen_ReadOnly.APN & ", " & Einstellungen_ReadOnly.APN_Benutzername & ", " & Einstellungen_ReadOnly.APN_Kennwort, True, , 30, , rückgabe) = False Then Exit Try
                        End If

                    Case RTK_Profil.mögliche_Profilarten.Telefon
                        ' GSM Verbindung aufbauen
                        Basis.Funktionen.WarteDialogPerformStepMitInfoText("initialisiere GSM-Verbindung...")

                        If SendWaitFor("setDataInOut, DCL1, auto", True, , 5, , rückgabe) = False Then Exit Try
                        ' The data call goes out on DCL1, with Einstellungen.NtripBenutzername as
                        ' the last argument of the command.
                        If SendWaitFor("setCellularDataCall, on, Calling, " & Einstellungen.NtripBenutzername, True, , 5, , rückgabe) = False Then Exit Try

                End Select


                Dim ByteBuffer As Byte()
                Dim MaxWarten As New Stopwatch
                MaxWarten.Start()

                ' Polls the cellular status for up to 30 seconds, until a signal strength of 0 or
                ' more has been computed. Each pass first drains pending input with a single
                ' non-waiting read, then requests the status and waits up to 10 seconds for a
                ' reply of at least 37 bytes.
                While MaxWarten.ElapsedMilliseconds <= 30000
                    ReadFromDevice_Bytes()
                    '$PASHS,ACK,U*XX<CR><LF>
                    '02 53 48 31 25 00 43 6F 6D 6D 61 6E 64 00 00 00 6B 02 44 59 2F 10 4C
                    '$PASHS,PAR,CellularStat,C,  00, C,00*XX
                    '40 02 53 48 33 25 00 46 4F 43 55 53 00 00 00 00 00 00 11 01 07 00 1E 4D 54 53 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 A1 06 54 04 00 00 00
                    '40 02 53 48 33 25 00 46 4F 43 55 53 00 00 00 00 00 00 11 01 00 00 27 53 46 52 2E 6E 65 74 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 FF 06 C2 03 00 00 00
                    '$ R:, esoc, COM1, CellularStat, O 
                    SendWaitFor("esoc, " & NMEA_Ausgabeport & ", CellularStatus", False)
                    ByteBuffer = ReadFromDevice_Bytes(10, 37)
                    If ByteBuffer.Length > 37 Then
                        Dim ConnectionStatus As Byte = ByteBuffer(36)
                        Dim Errorcode As Byte = ByteBuffer(37)
                        ' A connection type of 0 sends the loop straight back to the next request,
                        ' without the 500 ms pause or the exit check.
                        If ByteBuffer(14) = 0 Then Continue While

                        ' Verbindungsart auslesen
                        'Offset 14: ConnectionType
                        '0: Unknown,
                        '1: 2G(GPRS),
                        '2: EDGE,
                        '3: 3G (WCDMA),
                        '4: HSDPA,
                        '5: HSUPA,
                        '6: HSPA,
                        '7: 4G (LTE)
                        Rückgabe = Nothing
                        Try
                            ' Types 1 and 2 map to 2G, 3 to 6 map to 3G, and 7 maps to 4G. Any
                            ' other value leaves the text Nothing, is logged as not connected, and
                            ' leaves the stored type unchanged.
                            Select Case ByteBuffer(14)
                                Case 1, 2 ' 2G/GPRS, EDGE
                                    Rückgabe = "2G"
                                Case 3, 4, 5, 6 ' 3G (WCDMA), HSDPA, HSUPA, HSPA
                                    Rückgabe = "3G"
                                Case 7 '4G (LTE)
                                    Rückgabe = "4G"
                            End Select
                            If IsNothing(Rückgabe) = False Then _Verbindungsart_2G_3G_4G = Rückgabe : Log_Verbindung.Log("ConnectionType: " & Rückgabe, False)
                            If IsNothing(Rückgabe) = True Then Log_Verbindung.Log("ConnectionType: not connected!", True)
                        Catch ex As Exception

                        End Try

                        ' The byte is unsigned, so Math.Abs changes nothing and RSSI is 256 minus
                        ' the byte: 200 gives 56, logged as -56 dBM. A byte of 127 counts as not
                        ' measurable. Only bytes 130 to 255 give an RSSI between 1 and 126 and
                        ' pass the range check, while 0 gives 256 and is rejected.
                        Try
                            ' Signalstärke  auslesen
                            'Offset 15: Signal Strength
                            'Signed, 7 bits, Two's Complement, Strongest signal (0dbm)=32 (A9), ..., Weakest signal (-145dbm)= 0. See Note. If not measurable or not known, 7F(**)
                            Dim RSSI As Integer = 256 - Math.Abs(CShort(ByteBuffer(15)))
                            ' zurückgegebener Wert von u-blox the ALTUS APS_NR2: 9F = 159 --> 159 - 256 = -97 dbm 
                            ' viel zu gering!
                            If Math.Abs(CShort(ByteBuffer(15))) = 127 Then
                                _Signalstärke = -1
                                Exit Try
                            End If
                            ' The value comes from Funktionen.SignalstärkeAusRSSI with
                            ' per-technology bounds (51 and 113 for 2G/3G, 25 and 117 for 4G). An
                            ' unknown or missing technology leaves -1, so the outer loop keeps
                            ' polling.
                            If RSSI > 0 AndAlso RSSI < 127 Then
                                _Signalstärke = -1
                                Log_Verbindung.Log("Signalstärke: " & (0 - RSSI) & "dBM", False)
                                Select Case _Verbindungsart_2G_3G_4G
                                    Case "2G", "3G"
                                        _Signalstärke = Funktionen.SignalstärkeAusRSSI(RSSI, 51, 113)
                                    Case "4G"
                                        _Signalstärke = Funktionen.SignalstärkeAusRSSI(RSSI, 25, 117)
                                End Select
                            Else
                                _Signalstärke = -1
                            End If

                        Catch ex As Exception

                        End Try

                        Try
                            ' Netzbetreiber ermitteln
                            'Offset 16: Operator name
                            'Offset 36: Errorcode
                            Rückgabe = Nothing
                            ' Copies up to 20 name bytes from offsets 16 to 35, stopping at the
                            ' first zero byte; the remaining bytes of the 20-byte buffer stay
                            ' zero.
                            Dim tmp(19) As Byte
                            Dim Tmplänge As Integer = 0
                            For i As Integer = 16 To 35
                                If ByteBuffer(i) = 0 Then Exit For
                                tmp(Tmplänge) = ByteBuffer(i)
                                Tmplänge += 1
                            Next
                            _Netzbetreiber = NorbeTia.Basis.Funktionen.ByteArrayToString(tmp)
                            Log_Verbindung.Log("Netz: " & _Netzbetreiber, False)
                        Catch ex As Exception

                        End Try

                    End If
                    ' Leaves as soon as a usable signal strength exists; otherwise it waits 500 ms
                    ' and polls again until the 30 seconds are up, and running out of time does
                    ' not by itself fail the setup.
                    If _Signalstärke >= 0 Then Exit While
                    System.Threading.Thread.Sleep(500)
                End While


                ' During a connection test the method also waits for the data link itself. The
                ' status is polled every 5 seconds until offset 36 reports 4 with no error at
                ' offset 37, or offset 38 reports 4, or 150 seconds have passed. Error codes 1 to
                ' 4 are turned into text for the log.
                If _Verbindungstest_läuft Then
                    Dim CellularStatus As Integer = 0
                    Dim ErrorCode As Integer = 0
                    Dim DataCall As Integer = 0
                    MaxWarten = New Stopwatch
                    MaxWarten.Start()
                    While CellularStatus <> 4 OrElse ErrorCode > 0
                        System.Threading.Thread.Sleep(5000)
                        Windows.Forms.Application.DoEvents()

                        SendWaitFor("esoc, " & NMEA_Ausgabeport & ", CellularStatus", False)
                        ByteBuffer = ReadFromDevice_Bytes(10, 37)
                        If ByteBuffer.Length > 37 Then
                            CellularStatus = ByteBuffer(36)
                            ErrorCode = ByteBuffer(37)
                            Rückgabe = String.Empty
                            Select Case ErrorCode
                                Case 1 : Rückgabe = "SIM card not detected"
                                Case 2 : Rückgabe = "PIN code invalid"
                                Case 3 : Rückgabe = "Connection error"
                                Case 4 : Rückgabe = "SIM card blocked, PUK code needed"
                            End Select
                            Try
                                If ByteBuffer.Length >= 38 Then DataCall = ByteBuffer(38)
                            Catch ex As Exception
                                DataCall = 0
                            End Try
                            Log_Verbindung.Log("CellularStatus: " & CellularStatus & ", DataCall: " & DataCall & ", Errorcode: " & ErrorCode & If(Rückgabe = String.Empty, "", " (" & Rückgabe & ")"), ErrorCode > 0)
                        End If

                        If MaxWarten.ElapsedMilliseconds > 150000 Then
                            Log_Verbindung.Log("Timeout Internet-Verbindungsaufbau!", True)
                            Exit While
                        End If
                        If DataCall = 4 Then
                            CellularStatus = 4
                            Exit While
                        End If

                    End While

                    ' Only a cellular status of 4 leads on; after a timeout the flag keeps its
                    ' prior value.
                    If CellularStatus = 4 Then

                        If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
                            Basis.Funktionen.WarteDialogPerformStepMitInfoText("verbinde zum RTK-Dienst...")
                            Dim NTRIPClientStatus As Integer = 0
                            ErrorCode = 0
                            MaxWarten.Reset() : MaxWarten.Start()
                            ' For the Internet profile, the receiver's NTRIP client is polled
                            ' every 5 seconds (status at offset 17, error at 18) until the status
                            ' is 2 or 60 seconds pass; the final status decides the flag. The
                            ' reply must hold at least 18 received bytes.
                            Do Until NTRIPClientStatus = 2 'Connection Ok sollte nach dem Starten des Clients sehr viel schneller erfolgen
                                System.Threading.Thread.Sleep(5000)
                                Windows.Forms.Application.DoEvents()

                                SendWaitFor("esoc, " & NMEA_Ausgabeport & ", NTRIPClientStatus", False)
                                ByteBuffer = ReadFromDevice_Bytes(10, 19)
                                If ByteBuffer.Length > 18 Then
                                    NTRIPClientStatus = ByteBuffer(17)
                                    ErrorCode = ByteBuffer(18)
                                    Rückgabe = String.Empty
                                    Select Case ErrorCode
                                        Case 1 : Rückgabe = "Initialization error"
                                        Case 2 : Rückgabe = "Authentication error"
                                        Case 3 : Rückgabe = "Connection error"
                                        Case 4 : Rückgabe = "Mountpoint does not exist"
                                        Case 5 : Rückgabe = "Waiting for GGA"
                                        Case 6 : Rückgabe = "GGA sending disabled when required by mountpoint"
                                        Case 7 : Rückgabe = "Resolving host failed"
                                    End Select
                                    Log_Verbindung.Log("NTRIPClientStatus: " & NTRIPClientStatus & ", Errorcode: " & ErrorCode & If(Rückgabe = String.Empty, "", " (" & Rückgabe & ")"), ErrorCode > 0)
                                End If

                                If MaxWarten.ElapsedMilliseconds > 60000 Then
                                    Log_Verbindung.Log("Timeout NTRIP-Verbindungsaufbau!", True)
                                    Exit Do
                                End If
                            Loop
                            _Echtzeitkorrekturen_verbunden = NTRIPClientStatus = 2
                        Else
                            ' Telefon Verbindung konnte im Vorfeld nicht getestet werden
                            _Echtzeitkorrekturen_verbunden = True
                        End If
                    End If

                Else
                    ' Normale Verwendung der Rover App
                    ' Falls noch kein Verbindungstest und keine Mountpointliste ermittelt wurde (nicht im intelligenten Messmodus)
                    _Echtzeitkorrekturen_verbunden = True
                End If


            End If

            ' With corrections up, NMEA output is restarted. On the controller NTRIP path, the
            ' method then polls every 100 ms, with DoEvents, for the first CorrectionsUpdate, and
            ' clears the flag after 30 seconds without one.
            If _Echtzeitkorrekturen_verbunden Then
                Basis.Funktionen.WarteDialogPerformStepMitInfoText("starte NMEA Ausgabe...")
                Start_NMEA()

                If ControllerNTRIPVerwenden Then

                    Basis.Funktionen.WarteDialogPerformStepMitInfoText("warte auf Korrekturdaten...")

                    Dim Corr As New Stopwatch
                    Corr.Start()
                    Do Until _Korrekturdaten_empfangen
                        ' Warten auf Korrekturdaten
                        System.Threading.Thread.Sleep(100)
                        Windows.Forms.Application.DoEvents()
                        If Corr.ElapsedMilliseconds > 30000 Then
                            Log_Verbindung.Log("Timeout NTRIP-Verbindungsaufbau!", True)
                            _Echtzeitkorrekturen_verbunden = False
                            Exit Do
                        End If
                    Loop
                End If
                Basis.Funktionen.WarteDialogPerformStep(1)
            End If
        Catch ex As Exception
            NorbeTia.Basis.Funktionen.Fehlerdialog(ex, "Fehler beim Verbindungsaufbau!")
            _Echtzeitkorrekturen_verbunden = False
        End Try
        ' Runs after success, Exit Try and exceptions alike.
        NorbeTia.Basis.Funktionen.WarteDialogSchließen()
        NorbeTia.Basis.Funktionen.Cursor_Default()
        Log_Verbindung.Verbindung_RTK_Ende()

    End Sub

    ''' <summary>
    ''' Handler for CorrectionsUpdate: marks that corrections arrived and forwards the newest block
    ''' through the Bluetooth send routine with a timeout of 400. Errors are swallowed, and only
    ''' break into an attached debugger.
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
    ''' True only while the link is up and the last setup succeeded; a dropped link reports False
    ''' without the flag being cleared.
    ''' </summary>
    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            If Not Antenne_verbunden OrElse Not _Echtzeitkorrekturen_verbunden Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Hands the collected sentences to the caller and empties the list under the reader's lock, so
    ''' each sentence is returned once; TrimExcess releases the capacity gathered between calls.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)
        Dim rückgabe As New List(Of String)
        SyncLock NmeaLines
            rückgabe.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Return rückgabe
    End Function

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

    ''' <summary>
    ''' Disposes the port but keeps the reference, so Treiber_initialisiert still returns True
    ''' afterwards and Treiber_Initialisieren will not create a new object; Antenne_verbinden
    ''' creates a fresh port on the next cable connect.
    ''' </summary>
    Public Overrides Sub Treiber_Deinitialisieren()
        Try
            If serial IsNot Nothing Then serial.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Creates an unopened port object only if none exists; Antenne_verbinden replaces it when
    ''' connecting by cable.
    ''' </summary>
    Public Overrides Sub Treiber_Initialisieren()
        If Me.serial Is Nothing Then
            serial = New IO.Ports.SerialPort
        End If
    End Sub

    Public Overrides ReadOnly Property Treiber_initialisiert() As Boolean
        Get
            Return serial IsNot Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Akkuabfrage_Restdauer() As Single
        Get
            If Unterstützt_Akkuabfrage Then
                ' Sum of both remaining-time values divided by 60; for example, 271 + 29 gives 5.
                Return (_Battery1_Restdauer + _Battery2_Restdauer) / 60
            End If
            Return -1
        End Get
    End Property
    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            If Unterstützt_Akkuabfrage Then
                ' Mean of the two clamped charges: 0.75 and 0.5 give 0.625, and a sum of 0 returns
                ' 0.
                Dim Rückgabe As Double = AkkuStatus1 + AkkuStatus2
                If Rückgabe > 0 Then
                    Return Rückgabe / 2
                Else
                    Return 0
                End If
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Quiets the link for commands. First the background reader is stopped so it cannot swallow
    ''' replies. Then the port is set to accept and send SBF and NMEA, and all NMEA output on it is
    ''' switched off. For the phone profile, NMEA output on DCL1 is switched off too, with its
    ''' result ignored. Returns False only when one of the two port commands gets no
    ''' acknowledgement.
    ''' </summary>
    Private Function Stop_NMEA() As Boolean
        AutoReceive(False)
        Dim Rückgabe As String = String.Empty
        If SendWaitFor("setDataInOut, " & NMEA_Ausgabeport & ", auto, SBF+NMEA", True, , 5, , Rückgabe) = False Then Return False
        If SendWaitFor("setNMEAOutput,all," & NMEA_Ausgabeport & ",none,off", True, , 5, , Rückgabe) = False Then Return False
        If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
            SendWaitFor("setNMEAOutput,all,DCL1,none,off", True, , 5, , Rückgabe)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reverses Stop_NMEA: GGA, GSA, GST and GSV on Stream1 at interval sec1, port mode NMEA, then
    ''' the reader thread. The phone profile also gets GGA on Stream2 over DCL1 at sec10. Results
    ''' are not checked, so it always returns True.
    ''' </summary>
    Private Function Start_NMEA() As Boolean
        Dim Rückgabe As String = String.Empty
        SendWaitFor("setNMEAOutput, Stream1, " & NMEA_Ausgabeport & ", GGA+GSA+GST+GSV, sec1", True, , 5, , Rückgabe)
        SendWaitFor("setDataInOut, " & NMEA_Ausgabeport & ", auto, NMEA", True, , 5, , Rückgabe)
        AutoReceive(True)
        If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
            SendWaitFor("setDataInOut, DCL1, auto", True, , 5, , Rückgabe)
            SendWaitFor("setNMEAOutput, Stream2, DCL1, GGA, sec10", True, , 5, , Rückgabe)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds a copy of a command for the log, with the NTRIP and APN passwords replaced by ****.
    ''' Empty passwords are skipped because String.Replace rejects an empty search string. Any
    ''' occurrence of the password text is masked, even inside other fields, and on an error the
    ''' partly masked text is returned.
    ''' </summary>
    Private Function Befehl_für_Log(ByVal cmd As String) As String
        Dim Ergebnis As String = cmd
        Try
            For Each Kennwort As String In New String() {Einstellungen_ReadOnly.NtripPasswort, Einstellungen_ReadOnly.APN_Kennwort}
                If Not String.IsNullOrEmpty(Kennwort) Then Ergebnis = Ergebnis.Replace(Kennwort, "****")
            Next
        Catch ex As Exception

        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Logs the masked command, discards serial output not yet sent (or flushes the Bluetooth
    ''' buffer), then writes the command unchanged, including the line ending added by SendWaitFor.
    ''' </summary>
    Private Sub WriteToDevice(ByVal cmd As String)
        Log_Verbindung.Sende_Befehl(Befehl_für_Log(cmd))
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            serial.DiscardOutBuffer()
            serial.Write(cmd)
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            Bluetooth_Flushbuffer()
            Bluetooth_sende_Daten(cmd, _Timeout_schreiben)
        End If
    End Sub

    ''' <summary>
    ''' Non-blocking read of whatever is waiting, decoded as ASCII; returns an empty string when
    ''' nothing is there, or when the connection type is neither serial nor Bluetooth.
    ''' </summary>
    Private Function ReadFromDevice() As String
        Dim rückgabe As String = ""
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            Dim count As Integer = serial.BytesToRead
            If count > 0 Then ' Daten empfangen
                Dim receive(count) As Byte
                count = serial.Read(receive, 0, count)
                rückgabe &= (System.Text.Encoding.ASCII.GetString(receive, 0, count))
            End If
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            Dim count As Integer = Me.Schnittstelle_Bluetooth.BluetoothClient.Client.Available
            If count > 0 Then ' Daten empfangen
                Dim receive(count) As Byte
                count = Me.Schnittstelle_Bluetooth.getBasisStream.Read(receive, 0, count)
                rückgabe &= (System.Text.Encoding.ASCII.GetString(receive, 0, count))
            End If
        End If

        Return rückgabe
    End Function

    ''' <summary>
    ''' Collects raw bytes; Timeout is in seconds, and a negative Timeout means a single pass.
    ''' Otherwise it polls every 50 ms until the array is longer than Byteanzahl_Minimum or the
    ''' timeout passes; for example, (10, 27) stops once at least 27 bytes have arrived or after 10
    ''' s. The array always ends with one unused zero byte, so its length is received bytes plus
    ''' one.
    ''' </summary>
    Private Function ReadFromDevice_Bytes(Optional ByVal Timeout As Integer = -1, Optional ByVal Byteanzahl_Minimum As Integer = -1) As Byte()
        Dim rückgabe(0) As Byte
        Dim swTimeout As New Stopwatch
        swTimeout.Start()
        Do
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Dim count As Integer = serial.BytesToRead
                If count > 0 Then ' Daten empfangen
                    ' Each pass appends to the bytes of the earlier passes, so a reply that
                    ' arrives in pieces is returned whole; if nothing arrived the result is a
                    ' single zero byte.
                    ReDim Preserve rückgabe(rückgabe.Length - 1 + count)
                    ' Offset Length - 1 - count writes the new bytes over the previous trailing
                    ' zero: with 5 bytes the array grows from 1 to 6 and they land at 0 to 4; 3
                    ' more grow it to 9 and they land at 5 to 7.
                    serial.Read(rückgabe, rückgabe.Length - 1 - count, count)
                End If
            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                Dim count As Integer = Me.Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                If count > 0 Then ' Daten empfangen
                    ReDim Preserve rückgabe(rückgabe.Length - 1 + count)
                    Me.Schnittstelle_Bluetooth.getBasisStream.Read(rückgabe, rückgabe.Length - 1 - count, count)
                End If
            End If

            If Timeout < 0 OrElse rückgabe.Length > Byteanzahl_Minimum OrElse swTimeout.ElapsedMilliseconds > Timeout * 1000 Then Exit Do
            System.Threading.Thread.Sleep(50)
        Loop
        Return rückgabe
    End Function

    ''' <summary>
    ''' Sendet einen Befehl an die Antenne und wartet ggf. auf eine definierte Rückmeldung. Bleibt diese aus, wird der Befehl bis zu dreimal wiederholt.
    ''' </summary>
    ''' <param name="cmd">Zu sendender Befehl. Ohne Zeilenabschluss wird ein CR angehängt.</param>
    ''' <param name="Wait">True, wenn auf die erwartete Rückmeldung gewartet werden soll. False zum sofortigen Beenden.</param>
    ''' <param name="WaitFor">Text, auf den gewartet wird. Standard: "$R:", bei set-Befehlen ergänzt um den Befehlsnamen.</param>
    ''' <param name="WaitForTimeout">Wartezeit in Sekunden je Versuch.</param>
    ''' <param name="ohneZeilenAbschluss">Wenn true, wird das automatische Setzen eines Zeilenabschlusses verhindert.</param>
    ''' <param name="Rückgabe">Empfangene Rückmeldung (nur bei Erfolg gesetzt)</param>
    ''' <param name="BefehlImFehlerfallWiederholen">Wenn true, wird der Befehl nach einer Fehlermeldung "$R?" wiederholt.</param>
    ''' <returns>True, wenn die erwartete Rückmeldung erkannt wurde oder nicht gewartet wird, ansonsten False</returns>
    Private Function SendWaitFor(ByVal cmd As String, ByVal Wait As Boolean, Optional ByVal WaitFor As String = Nothing, Optional ByVal WaitForTimeout As Integer = 60, Optional ByVal ohneZeilenAbschluss As Boolean = False, Optional ByRef Rückgabe As String = "", _
                                 Optional ByVal BefehlImFehlerfallWiederholen As Boolean = True) As Boolean

        ' A CR is appended unless the command already ends in LF or CR LF, or ohneZeilenAbschluss
        ' is set.
        If Not ohneZeilenAbschluss AndAlso Not cmd.EndsWith(vbLf) AndAlso Not cmd.EndsWith(Environment.NewLine) Then cmd &= vbCr

        WriteToDevice(cmd)

        If Wait = True Then
            ' The default acknowledgement is "$R:", and set commands with arguments also expect
            ' the command name; for example, "setWiFiMode, off" expects "$R: setWiFiMode". The
            ' match ignores case.
            If String.IsNullOrEmpty(WaitFor) Then
                WaitFor = "$R:"
                If cmd.ToLower.StartsWith("set") AndAlso cmd.Contains(",") Then
                    WaitFor &= " " & cmd.Substring(0, cmd.IndexOf(",")).Trim
                End If
            End If


            Dim AktWartezeit As DateTime
            Dim Warteintervall As Integer = 0
            Dim aktString As String
            ' Each pass of the outer loop is one attempt that reads for WaitForTimeout seconds.
            ' With Warteintervall counting resends, the command is sent at most four times before
            ' giving up; 5 seconds per attempt gives about 20 seconds in the worst case. A lost
            ' link ends both loops.
            Do
                aktString = String.Empty
                AktWartezeit = Now
                Do Until Now.Subtract(AktWartezeit).TotalSeconds >= WaitForTimeout
                    If Not Antenne_verbunden Then Exit Do

                    aktString &= ReadFromDevice()

                    ' Like with '*' on both sides lets the expected text appear anywhere in the
                    ' replies gathered so far in this attempt.
                    If aktString.ToLower Like "*" & WaitFor.ToLower & "*" Then
                        Rückgabe = aktString
                        System.Threading.Thread.Sleep(100)
                        Log_Verbindung.Empfange_Rückgabe(aktString)
                        Return True
                    ElseIf aktString.Contains("$R?") Then
                        Log_Verbindung.Empfange_Rückgabe(aktString)
                        If BefehlImFehlerfallWiederholen Then
                            Exit Do
                        Else
                            Return False
                        End If

                    End If

                    System.Threading.Thread.Sleep(50)
                    Windows.Forms.Application.DoEvents()
                Loop

                If Warteintervall >= 3 OrElse Not Antenne_verbunden Then Exit Do
                Warteintervall += 1
                ' Outside a connection test, every retry replaces the log with the failed command
                ' and a retry note and shows it; during a test the note is only appended, so the
                ' full test log survives.
                If Not _Verbindungstest_läuft Then
                    Log_Verbindung.Logeinträge.Clear()
                    Log_Verbindung.Sende_Befehl(Befehl_für_Log(cmd))
                    Log_Verbindung.Log("Keine passende Rückmeldung erhalten, wiederhole letzten Befehl... ", True)
                    Log_Verbindung.Log_anzeigen()
                    Log_Verbindung.Logeinträge.Clear()
                Else
                    Log_Verbindung.Log("Keine passende Rückmeldung erhalten, wiederhole letzten Befehl... ", True)
                End If
                WriteToDevice(cmd)
                System.Threading.Thread.Sleep(250)
            Loop

            ' All attempts are used up or the link is lost: the last partial reply is logged and
            ' False returned, and Rückgabe keeps its previous value.
            Log_Verbindung.Log("Keine passende Rückmeldung erhalten, Verbindungsaufbau wird abgebrochen!", True)
            Log_Verbindung.Empfange_Rückgabe(aktString)
            Return False

        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fetches the caster's source table through the receiver. Any open link is closed, the antenna
    ''' is connected with full correction setup, NMEA is stopped and the cellular link is set with
    ''' the APN. lstNTRIPSourceTable is then sent, expecting ENDSOURCETABLE within the default 60
    ''' seconds per attempt. With controller NTRIP nothing is fetched and an empty list is returned.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
        Log_Verbindung.Mountpointliste_Start()
        Einstellungen.Laden()
        Dim SourceTable As New List(Of String)
        If Antenne_verbunden Then Antenne_trennen()

        If ControllerNTRIPVerwenden Then

        Else

            Basis.Funktionen.WarteDialogAnzeigen(ParentForm, 5, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)
            Antenne_verbinden()
            Basis.Funktionen.WarteDialogPerformStep(1)
            AutoReceive(False)
            Stop_NMEA()
            Basis.Funktionen.WarteDialogPerformStep(1)
            Dim RetStr As String = String.Empty
            SendWaitFor("setCellularParameters, on, on," & Einstellungen_ReadOnly.APN & ", " & Einstellungen_ReadOnly.APN_Benutzername & ", " & Einstellungen_ReadOnly.APN_Kennwort, True, , 30, , RetStr)
            Basis.Funktionen.WarteDialogPerformStep(1)
            '!!! funzt erst nach einigen Minuten -falls vorher noch kein Mountpointverzeichnis ansprechend.
            RetStr = String.Empty
            SendWaitFor("lstNTRIPSourceTable, " & Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripIpAdresse & ", " & Einstellungen_ReadOnly.Mountpointliste_ermitteln_NtripPort, True, "ENDSOURCETABLE", , , RetStr)
            ' RetStr is filled only when the reply matched, so an unanswered request leaves the
            ' list empty.
            If RetStr <> String.Empty Then
                SourceTable = NTRIP_Sourcetable_ermittle_Mountpoints(RetStr)
            End If

            Basis.Funktionen.WarteDialogPerformStep(1)
            Antenne_trennen()
            Basis.Funktionen.WarteDialogPerformStep(1)
            NorbeTia.Basis.Funktionen.WarteDialogSchließen()
        End If
        Log_Verbindung.Mountpointliste_Ende()
        Return SourceTable
    End Function

    Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' With the flag set, connecting waits for the real cellular and NTRIP status, and the log is
    ''' kept across retries. After a successful connect the link is closed. For the Internet profile
    ''' the method waits 5 seconds and treats a non-empty mount point list as proof of internet
    ''' access. The collected log is shown at the end and the flag is cleared.
    ''' </summary>
    Public Overrides Sub Verbindungstest()
        _Verbindungstest_läuft = True
        If Antenne_verbunden Then
            Antenne_trennen()
        End If
        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()
        Antenne_verbinden()
        If Antenne_verbunden Then
            Antenne_trennen()
            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then
                System.Threading.Thread.Sleep(5000)
                If Mountpointliste_ermitteln.Count > 0 Then
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If
                If Antenne_verbunden Then Antenne_trennen()
            End If
        End If
        Log_Verbindung.Log_anzeigen()
        _Verbindungstest_läuft = False
    End Sub

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' -1 until a cellular status reply has produced a value.
    ''' </summary>
    Public Overrides ReadOnly Property Signalstärke() As Single
        Get
            Return _Signalstärke
        End Get
    End Property

    Public Overrides ReadOnly Property Netzbetreiber() As String
        Get
            Return _Netzbetreiber
        End Get
    End Property

    Public Overrides ReadOnly Property Verbindungsart_2G_3G_4G() As String
        Get
            Return _Verbindungsart_2G_3G_4G
        End Get
    End Property

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first Dispose call, so the port is disposed only once.
    ''' </summary>
    Private disposedValue As Boolean ' Fehler bei doppeltem Aufruf ermitteln.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the serial port is released, and only when called with disposing True; errors while
        ' disposing it are ignored.
        If Not Me.disposedValue Then
            If disposing Then
                ' Andere untergeordnete Objekttypen (managed) dispose()-gesteuert.
                If serial IsNot Nothing Then
                    Try
                        serial.Dispose()
                    Catch ex As Exception
                    End Try

                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
