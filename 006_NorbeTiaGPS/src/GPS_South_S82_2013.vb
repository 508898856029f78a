' Drives a GNSS receiver over a serial port or Bluetooth with text commands starting with "#sic"
' and collects its NMEA output into a shared list. Connecting opens the link, waits briefly, then
' VerbindungAufbauen stops the NMEA stream, reads the battery level, and either configures the
' receiver for NTRIP corrections over the network and restarts the GSV/GGA/GST/GSA stream, or
' closes the network link. A background thread started by AutoReceive keeps reading, runs the text
' through GetNmeaString until it stops changing, and appends complete sentences to NmeaLines,
' which Hole_NMEA_Daten empties under the same lock. Command replies and the reader thread come
' from the same port, so each command sequence first stops the reader with AutoReceive(False) and
' restarts it afterwards. The flag _CheckbatteryStatus_STOP_START_NMEA tells Akkuabfrage whether
' it must stop and restart the stream itself.
Option Strict Off
Option Explicit On

Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis
Imports System.Threading

''' <summary>
''' S82 2013 80133731
''' </summary>
''' <remarks></remarks>
Public Class GPS_South_S82_2013
    Inherits GPS_Antenne_Basis


    ''' <summary>
    ''' Used only when Verbindungsart is the serial interface; Bluetooth traffic goes through the
    ''' Bluetooth members instead.
    ''' </summary>
    Dim WithEvents Serial As New Schnittstelle_Seriell

    Const MilliSecondsWait As Integer = 50

    ''' <summary>
    ''' True only while Verbindungstest runs.
    ''' </summary>
    Dim _Verbindungstest_läuft As Boolean = False

    ''' <summary>
    ''' Welcher GPS-Antennentyp von welchem Hersteller
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.nicht_definiert
        End Get
    End Property

    ''' <summary>
    ''' Kann GSV-Protokoll auswerten?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            ' These four flags match the four sentence kinds that Start_NMEA requests and
            ' GetNmeaString keeps.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Kann GSA-Protokoll auswerten?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Kann GGA-Protokoll auswerten?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Kann GST-Protokoll auswerten?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' wird Verbindungstest unterstützt?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Verbindungstest ausführen
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub Verbindungstest()
        ' The test always starts from a freshly opened port, so an existing connection is closed
        ' first and the log is cleared before the test log is initialised.
        _Verbindungstest_läuft = True
        If Antenne_verbunden Then Antenne_trennen()

        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()
        ' This is a full connect, not a device-only one, so the test log also records the NTRIP
        ' setup steps.
        Antenne_verbinden()
        ' Closing without arguments also runs Echtzeitkorrekturen_trennen, so the test leaves
        ' neither the port nor the receiver's network link open.
        If Antenne_verbunden Then Antenne_trennen()
        Log_Verbindung.Log_anzeigen()
        _Verbindungstest_läuft = False
    End Sub

    ''' <summary>
    ''' Antennenverbindung beenden
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        Log_Verbindung.Verbindung_trennen_Start()

        ' With True, only the reader thread is stopped and the receiver's network link is left as
        ' it is. VerbindungAufbauen uses this on its failure path so it does not call itself again
        ' through Echtzeitkorrekturen_trennen. Otherwise network.close is sent first; that path
        ' stops the reader too and does not restart it.
        If nur_Geräteverbindung_trennen Then
            AutoReceive(False) 'Hear auf, NMEA-Sätze auszuwerten (sonst kommt es immer zur Überschreitung des Timeouts beim Stoppen des NMEA Datenstromes)
        Else
            Echtzeitkorrekturen_trennen()
        End If
        ' Only the transport matching Verbindungsart is closed; any other value closes nothing.
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                Serial.Schließen()
            Case mögliche_Verbindungsarten.Bluetooth
                Bluetooth_Verbindung_Schließen()
        End Select

        Log_Verbindung.Verbindung_trennen_Ende()
    End Sub

    ''' <summary>
    ''' Antennenverbindung initialisieren
    ''' </summary>
    ''' <remarks>False, falls es einen Fehler gab</remarks>
    Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Log_Verbindung.Verbindung_Start()
        Cursor_Waitcursor()

        Dim Verbunden As Boolean = False

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' 115200 baud, 8 data bits, no parity, one stop bit, no handshake.
                Verbunden = Serial.Öffnen(Me.COMPort, 115200, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One, System.IO.Ports.Handshake.None, True)
            Case mögliche_Verbindungsarten.Bluetooth
                Verbunden = Bluetooth_Verbindung_Öffnen("default")
        End Select
        If Verbunden Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", False)
        End If
        Log_Verbindung.Verbindung_Ende()

        If Verbunden Then
            ' Short pause after opening, before the first command is sent.
            System.Threading.Thread.Sleep(250)
            ' Mountpointliste_ermitteln passes True, so neither NTRIP setup nor the NMEA stream
            ' start happens and the port stays quiet for direct commands.
            If nur_Geräteverbindung_initialisieren = False Then
                Me.VerbindungAufbauen(True, False)
            End If
        End If

        Cursor_Default()
        ' Returns the live port state rather than Verbunden. If VerbindungAufbauen gets no reply
        ' to unlog, it closes the device connection, and this then returns False even though
        ' opening succeeded.
        Return Antenne_verbunden
    End Function

    ''' <summary>
    ''' ist die Antenne verbunden?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    Return Serial.Offen
                Case mögliche_Verbindungsarten.Bluetooth
                    Return Bluetooth_ist_verbunden()
                Case Else
                    ' Any other connection type counts as not connected.
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Echtzeitkorrekturen trennen
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub Echtzeitkorrekturen_trennen()
        ' Both directions go through VerbindungAufbauen, so each one shows the wait dialog and
        ' stops the reader thread. Only connecting starts the reader again.
        VerbindungAufbauen(False, True)
    End Sub

    ''' <summary>
    ''' Echtzeitkorrekturen verbinden
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Sub Echtzeitkorrekturen_verbinden()
        VerbindungAufbauen(True, False)
    End Sub

    ''' <summary>
    ''' Written only at the end of VerbindungAufbauen with the final Connect value, so it is False
    ''' after any failure, cancellation or disconnect.
    ''' </summary>
    Dim _Echtzeitkorrekturen_verbunden As Boolean = False

    ''' <summary>
    ''' Sind die Echtzeitkorrekturen verbunden?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property

    ''' <summary>
    ''' Holt neue NMEA-Daten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)
        Dim lstErgebnis As New List(Of String)

        ' The lock is the same one GetNmeaString takes when adding, so no sentence can arrive
        ' between the copy and the clear. Each sentence is returned once, and the result is empty
        ' if none arrived.
        SyncLock NmeaLines
            lstErgebnis.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

        Return lstErgebnis
    End Function


    ''' <summary>
    ''' Uhrzeit der Akkustandsabfrage
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As System.DateTime
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property

    ''' <summary>
    ''' Stays at the default Date until a battery reply has been parsed successfully.
    ''' </summary>
    Dim _BatteryStatus_Prüfuhrzeit As Date = Nothing

    ''' <summary>
    ''' Akkuspannung
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>frühestens 20 sec nachdem der Gps_Akku gecheckt wurde.</remarks>
    Overrides ReadOnly Property AkkuStatus() As Single
        Get
            Return _BatteryStatus
        End Get
    End Property

    ''' <summary>
    ''' -1 means no reading yet. After a successful query it holds the reported level divided by
    ''' 100, so a reported 85 becomes 0.85.
    ''' </summary>
    Dim _BatteryStatus As Single = -1

    ''' <summary>
    ''' Akkuspannung vom Hauptakku (extern)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            ' Only one level is queried, so the main battery reports the same value as AkkuStatus.
            Return AkkuStatus()
        End Get
    End Property

    ''' <summary>
    ''' Akkuabfrage
    ''' </summary>
    ''' <param name="mit_Progressbar"></param>
    ''' <remarks></remarks>
    Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
        ' The reader is stopped here only when this method is responsible for the stream and the
        ' reader was running; the result is remembered so the same reader state is restored at the
        ' end. Inside VerbindungAufbauen the flag is False, because the stream and the reader are
        ' already stopped there.
        Dim bolLeser_lief As Boolean = _CheckbatteryStatus_STOP_START_NMEA AndAlso lesen
        If bolLeser_lief Then AutoReceive(False)
        If _CheckbatteryStatus_STOP_START_NMEA Then Stop_NMEA()
        ' Waits up to 30 s, but Lese_mit_Timeout returns as soon as a "*" arrives.
        Dim answer As String = Schreibe_mit_Rückgabe("#sic,,get,device.power_level", Timeout)

        ' Example: "@SIC,ACK,get,device.power_level,85*2B" splits into 6 fields; field 5 "85*2B"
        ' is cut before "*" to "85", giving 0.85 and a new check time. Any other reply shape
        ' leaves both values unchanged.
        If answer.StartsWith("@SIC") Then
            'Beispiel: @SIC,ACK,get,device.power_level,<Akku>*2B
            Dim strA() As String = answer.Split(","c)
            If strA.Length = 6 Then
                If strA(5).Contains("*") Then
                    Dim strPowerLevel As String = strA(5).Substring(0, strA(5).IndexOf("*"))
                    If IsNumeric(strPowerLevel) Then
                        _BatteryStatus = Convert.ToSingle(strPowerLevel) / 100
                        _BatteryStatus_Prüfuhrzeit = Now()
                    End If
                End If
            End If
        End If
        ' The stream is restarted before the reader, in the reverse order of stopping.
        If _CheckbatteryStatus_STOP_START_NMEA Then Start_NMEA()
        If bolLeser_lief Then AutoReceive(True)
    End Sub

    ''' <summary>
    ''' Starts False and is set to True after VerbindungAufbauen's own battery query, so later calls
    ''' from outside stop and restart the stream around their command.
    ''' </summary>
    Dim _CheckbatteryStatus_STOP_START_NMEA As Boolean = False

    ''' <summary>
    ''' Wird Akkuabfrage Unterstützt
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Default reply wait for commands in milliseconds; the data-link and network-init steps wait
    ''' twice as long.
    ''' </summary>
    Dim Timeout As Integer = 30000

    ''' <summary>
    ''' Echtzeitkorrekturverbindung aufbauen bzw. trennen
    ''' </summary>
    ''' <param name="Connect"></param>
    ''' <param name="Disconnect"></param>
    ''' <remarks></remarks>
    Private Sub VerbindungAufbauen(ByVal Connect As Boolean, ByVal Disconnect As Boolean)
        Cursor_Waitcursor()

        Try
            ' Step count for the wait dialog: connecting gives 2+5=7, matching the calls to
            ' WarteDialogPerformStep, namely the first step, five command steps and the final
            ' step. Disconnecting gives 2+1=3.
            Dim Anzahl_Schritte As Integer = 2 'für Stop_NMEA und Empfangsstart 

            If Connect Then
                Anzahl_Schritte += 5 '+5 für Connect
                WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "verbinde NTRIP", "Bitte warten...", False, False)
            ElseIf Disconnect Then
                Anzahl_Schritte += 1
                WarteDialogAnzeigen(ParentForm, Anzahl_Schritte, "trenne NTRIP", "Bitte warten...", False, False)
            End If

            Funktionen.WarteDialogPerformStep(1)

            ' Stopped before any command, because the reader thread would otherwise consume the
            ' command replies.
            AutoReceive(False) 'Hear auf, NMEA-Sätze auszuwerten (sonst kommt es immer zur Überschreitung des Timeouts beim Stoppen des NMEA Datenstromes)

            ' If the receiver sends nothing back, the user is told, only the device connection is
            ' closed, and Connect is set to False so the status ends as not connected. The jump
            ' skips every further command and the stream restart.
            If Stop_NMEA() = False Then
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Keine Rückmeldung von der Antenne erhalten - bitte Verbindung prüfen!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Antenne_trennen(True)
                Connect = False
                GoTo Abbrechen
            End If

            ' The battery is read while the stream is already stopped; the flag is False for this
            ' one call so Akkuabfrage leaves the stream alone.
            _CheckbatteryStatus_STOP_START_NMEA = False
            Akkuabfrage()
            _CheckbatteryStatus_STOP_START_NMEA = True


            If Connect Then
                ' Settings are reloaded so the current NTRIP and APN values are sent.
                Einstellungen.Laden()
                Dim answer As String = Schreibe_mit_Rückgabe("#sic,,set,device.sys_mode,rover", Timeout)
                Funktionen.WarteDialogPerformStep(1)
                Stop_NMEA()
                Funktionen.WarteDialogPerformStep(1)
                ' Switching the data link to network gets twice the normal wait, 60 s.
                answer = Schreibe_mit_Rückgabe("#sic,,set,device.cur_datalink,network", Timeout * 2)
                Funktionen.WarteDialogPerformStep(1)
                ' One pipe-separated parameter list carries the fixed leading fields, then the
                ' NTRIP host, port, mount point, "user:password" and the APN name and credentials.
                ' The settings are inserted verbatim between the separators.
                answer = Schreibe_mit_Rückgabe("#sic,,set,network.allpara,S82|S82|13812345678|13812345678|MODEGPRS|MODENTRIP|" & Einstellungen.NtripIpAdresse & "|" & Einstellungen.NtripPort & "|" & Einstellungen.NtripMountPoint & "|" & Einstellungen.NtripBenutzername & ":" & Einstellungen.NtripPasswort & "|" & Einstellungen.APN & "|" & Einstellungen.APN_Benutzername & "|" & Einstellungen.APN_Kennwort, Timeout)
                Funktionen.WarteDialogPerformStep(1)

                Log_Verbindung.Verbindung_Internet_Start()
                Log_Verbindung.Verbindung_RTK_Start()
                ' network.init starts the network and NTRIP connection and also gets 60 s; the log
                ' brackets it as both the internet step and the RTK step.
                answer = Schreibe_mit_Rückgabe("#sic,,set,network.init", Timeout * 2)
                Funktionen.WarteDialogPerformStep(1)
                Log_Verbindung.Verbindung_RTK_Ende()
                Log_Verbindung.Verbindung_Internet_Ende()

                ' The stream and the reader are restarted only on the connect path.
                Start_NMEA()
                AutoReceive(True)
            ElseIf Disconnect Then
                Log_Verbindung.Verbindung_RTK_trennen_Start()
                Log_Verbindung.Verbindung_Internet_trennen_Start()
                Dim answer As String = Schreibe_mit_Rückgabe("#sic,,set,network.close", Timeout)
                Funktionen.WarteDialogPerformStep(1)
                Log_Verbindung.Verbindung_RTK_trennen_Ende()
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
            End If
            Funktionen.WarteDialogPerformStep(1)

' The failure jump lands here, inside the Try, so execution continues with the dialog cleanup
' below.
Abbrechen:
        Catch ex As Exception
            ' Any exception during setup leaves the corrections marked as not connected.
            Connect = False
            Funktionen.Fehlerdialog(ex, "Fehler bei Antennenverbindung!")
        End Try
        ' The dialog is closed and the cursor restored on every path, including errors and the
        ' failure jump.
        Funktionen.WarteDialogSchließen()
        Cursor_Default()

        'NTRIP-Status hier setzen, da ein Abbrechen des Dialogs ein trennen der NTRIP-Verbindung zur Folge hätte.
        _Echtzeitkorrekturen_verbunden = Connect
    End Sub

    ''' <summary>
    ''' NMEA-Datenstrom stoppen
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Stop_NMEA() As Boolean
        ' Sends unlog, then keeps reading in 250 ms slices until the echo "unlog,all" appears in
        ' any letter case or 5 s pass. The result is True if any non-blank text arrived at all,
        ' even without that echo, so False means the receiver gave no answer.
        Dim answer As String = Schreibe_mit_Rückgabe("#sic,,unlog,all", 3000)

        Dim luhrzeit_Start As New Stopwatch
        luhrzeit_Start.Start()
        While answer.ToLower.Contains("unlog,all") = False
            answer &= Lese_mit_Timeout(250)
            If luhrzeit_Start.ElapsedMilliseconds > 5000 Then Exit While
        End While
        luhrzeit_Start.Stop()

        Return answer.Trim <> String.Empty
    End Function

    ''' <summary>
    ''' NMEA-Datenstrom starten
    '''Antwort des GPS laut Antennenprotokoll: $ACK,log,gsv,ontime,1hz * 77 {cr} {lf}OK!{cr}{lf}>
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_NMEA()
        ' Requests the four sentence kinds at 1 Hz. Replies are read, each with a 5 s limit that
        ' ends early on "*", but they are not checked.
        Dim answer As String = Schreibe_mit_Rückgabe("#sic,,log,gsv,ontime,1hz", 5000)
        answer = Schreibe_mit_Rückgabe("#sic,,log,gga,ontime,1hz", 5000)
        answer = Schreibe_mit_Rückgabe("#sic,,log,gst,ontime,1hz", 5000)
        answer = Schreibe_mit_Rückgabe("#sic,,log,gsa,ontime,1hz", 5000)
    End Sub

    ''' <summary>
    ''' Diff-Type des eingestellten Korrektursignals
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Diff_Type_String_aus_Einstellungen() As String
        ' CMR and CMRplus both map to "CMR"; any setting not listed falls back to "RTCM30".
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

    ''' <summary>
    ''' Shared stop flag between AutoReceive and the reader thread. _Leserthread holds the most
    ''' recently started reader, which is used for Join and lets Lese decide whether to rethrow.
    ''' </summary>
    Private lesen As Boolean = True
    Private _Leserthread As Thread = Nothing

    Private Sub AutoReceive(ByVal NMEA As Boolean)
        Try
            ' Setting False ends the reader loop after its current pass, which includes up to a
            ' 200 ms sleep; the Join below waits for that. Exceptions here are swallowed.
            lesen = NMEA
            If lesen Then
                ' A background thread does not keep the process alive on exit.
                Dim MyThread As Thread = New Thread(AddressOf AutoReceive2)
                MyThread.IsBackground = True
                _Leserthread = MyThread
                MyThread.Start()
            Else
                ' Waits until the reader has ended, so a restart (as in the battery query) cannot
                ' leave the old reader running beside the new one.
                If _Leserthread IsNot Nothing Then _Leserthread.Join()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AutoReceive2()

        ' Text is kept across passes, so a sentence split between two reads is completed on a
        ' later pass.
        Dim strAnswer As String = ""
        While (lesen = True)
            Try
                strAnswer &= Lese()
                Dim strAnswer_vorher As String = ""
                ' GetNmeaString is repeated until its output no longer changes. Example:
                ' "xx$GPGGA,...*55" + NewLine + "$GPG" adds the GGA line and returns "$GPG"; the
                ' next call returns "$GPG" unchanged, and the loop ends.
                While strAnswer_vorher <> strAnswer
                    strAnswer_vorher = strAnswer
                    strAnswer = GetNmeaString(strAnswer)
                End While

                System.Threading.Thread.Sleep(200)
            Catch ex As Exception
                ' On any other error the reader stops for good and the error goes to the log file;
                ' nothing restarts it until the next AutoReceive(True).
                If TypeOf ex IsNot Threading.ThreadAbortException Then
                    lesen = False
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Lesen vom Port
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Lese() As String
        Dim strResult As String = ""
        Try
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                ' Serial reads take only what is already buffered, so an empty port returns ""
                ' without waiting.
                Dim BufferLength As Integer = Serial.SerialPort.BytesToRead
                If BufferLength > 0 Then
                    ' VB array bounds are upper indices, so the buffer is one byte larger; only
                    ' the count returned by Read is decoded.
                    Dim Rec_Buffer(BufferLength) As Byte
                    Serial.SerialPort.ReadTimeout = 5000
                    BufferLength = Serial.SerialPort.Read(Rec_Buffer, 0, BufferLength)
                    ' Bytes outside ASCII are decoded as "?".
                    strResult &= System.Text.Encoding.ASCII.GetString(Rec_Buffer, 0, BufferLength)
                End If
            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                Dim uhr As Stopwatch = New Stopwatch
                uhr.Start()
                'Lese Buffer
                While Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso uhr.ElapsedMilliseconds < 100
                    Dim BufferLength As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If BufferLength > 0 Then
                        Dim Rec_Buffer(BufferLength) As Byte
                        BufferLength = Schnittstelle_Bluetooth.getBasisStream.Read(Rec_Buffer, 0, BufferLength)
                        strResult &= System.Text.Encoding.ASCII.GetString(Rec_Buffer, 0, BufferLength)
                    End If
                End While
            End If

        Catch ex As Exception
            ' On the reader thread errors are passed on; elsewhere they are swallowed and the
            ' text read so far, possibly empty, is returned.
            If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
            If Thread.CurrentThread Is _Leserthread Then Throw
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Namisatz aufbereiten 
    ''' -> alle Nmeasätze in die Liste übertragen,
    ''' -> den Rest als neuen String zurückgeben
    ''' </summary>
    ''' <param name="strNMEA"></param>
    ''' <remarks></remarks>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        ' Anything before the first "$" is dropped. Text without any "$" is discarded completely
        ' and "" is returned, so noise never accumulates.
        Dim intstart As Integer = strNMEA.IndexOf("$")
        If intstart < 0 Then Return String.Empty 'Kein $ gefunden
        strNMEA = strNMEA.Substring(intstart)

        ' With no line end yet there is only one element, and the text is returned unchanged to
        ' wait for more data.
        Dim strNMeaSaetze() As String = Split(strNMEA, Environment.NewLine)

        'Element zerlegen
        If strNMeaSaetze.Length > 1 Then
            Dim intIndex_VollstaendigerSatzEnde As Integer = -1
            'Alle Sätze holen
            For intIndex_Saetze As Integer = 0 To strNMeaSaetze.Length - 1
                ' A line counts as complete when it is longer than 10 characters, starts with "$G"
                ' and has "*" third from the end, meaning two checksum characters follow. For
                ' example "...*3F" passes. The checksum value itself is not verified.
                If strNMeaSaetze(intIndex_Saetze).Length > 10 AndAlso strNMeaSaetze(intIndex_Saetze).StartsWith("$G") AndAlso strNMeaSaetze(intIndex_Saetze).Substring(strNMeaSaetze(intIndex_Saetze).Length - 3, 1) = "*" Then

                    'Gpgga-Satz
                    ' $GPGGA,113458.60,4939.2262718,N,01209.8003649,E,4,14,0.9,476.356,M,44.716,M,0.6,0000*55 oder
                    '$GPGGA,113514.60,4939.2260955,N,01209.8001988,E,4,14,0.9,476.408,M,44.716,M,0.9,0000*50

                    'gpgst-Satz
                    '$GPGST,113504.60,0.127,0.080,0.088,103.4,0.070,0.070,0.156*71 oder
                    ' $GPGST,113500.60,0.125,0.079,0.086,103.4,0.069,0.068,0.155*7D

                    'gpgsv-Satz
                    '$GPGSV,2,1,07,32,88,0,0,22,01,0,28,17,0,22,13,65,046,20*41
                    '$GPGSV,2,2,07,20,0,122,25,29,0,130,25,30,0,272,29*50

                    'GPGSA-Satz
                    '$GPGSA,A,3,209,26,228,31,24,48,32,14,22,,,,1.7,1.0,1.4*3F


                    If strNMeaSaetze(intIndex_Saetze).Contains("GSA") OrElse strNMeaSaetze(intIndex_Saetze).Contains("GGA") OrElse strNMeaSaetze(intIndex_Saetze).Contains("GST") OrElse strNMeaSaetze(intIndex_Saetze).Contains("GSV") Then
                        If strNMeaSaetze(intIndex_Saetze).Contains("GBD") = False Then 'Zusätzlich den Basisstation ID-Number hier ausschließen
                            SyncLock NmeaLines
                                NmeaLines.Add(strNMeaSaetze(intIndex_Saetze))
                            End SyncLock
                            ' Index of the last sentence that was kept; everything up to it is
                            ' removed, including earlier lines that were not kept.
                            intIndex_VollstaendigerSatzEnde = intIndex_Saetze
                        End If
                    End If
                End If
            Next

            ' If nothing was kept, the text from the first "$" is returned unchanged.
            If intIndex_VollstaendigerSatzEnde <> -1 Then
                strNMEA = String.Empty
                Try
                    'Alles bis zum letzten vollständigen Satz ausschließen.
                    If intIndex_VollstaendigerSatzEnde <> strNMeaSaetze.Length - 1 Then
                        ' The lines after the last kept sentence are rejoined with NewLine, so a
                        ' partial trailing sentence survives for the next read; if the kept
                        ' sentence was the last element, "" is returned.
                        For intIndex_Rest As Integer = intIndex_VollstaendigerSatzEnde + 1 To strNMeaSaetze.Length - 1
                            If intIndex_Rest > intIndex_VollstaendigerSatzEnde + 1 Then strNMEA &= Environment.NewLine
                            strNMEA &= strNMeaSaetze(intIndex_Rest)
                        Next
                    End If
                Catch ex As Exception
                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                End Try
            End If
        End If

        Return strNMEA
    End Function

    ''' <summary>
    ''' Schicken an den Port
    ''' </summary>
    ''' <param name="Text"></param>
    ''' <remarks></remarks>
    Private Sub Schreibe(ByVal text As String, ByVal Time As Integer)
        ' Empty text sends nothing and does not sleep.
        If text.Length > 0 Then
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Serial.SerialPort.WriteTimeout = _Timeout_schreiben
                ' Callers already append Environment.NewLine, and WriteLine appends the port's own
                ' line end on top of the one added here.
                Serial.SerialPort.WriteLine(text & Environment.NewLine) 'WICHTIG - Leerzeichen müssen mit (chr 13 + Chr 10) abgeschlossen werden (weil als NMEA)
            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                ' Pending Bluetooth input is flushed and read away and discarded, so the next read
                ' sees only the reply to this command.
                Bluetooth_Flushbuffer()
                Lese() 'lese den Buffer leer
                Bluetooth_sende_Daten(text & Environment.NewLine, _Timeout_schreiben)
            End If
            ' Schreibe_mit_Rückgabe passes 0, so no pause is made there.
            If Time > 0 Then Thread.Sleep(Time)
        End If
    End Sub

    ''' <summary>
    ''' Write timeout in milliseconds for both transports.
    ''' </summary>
    Dim _Timeout_schreiben As Integer = 2500

    ''' <summary>
    ''' Schreiben und Rückgabe verarbeiten
    ''' </summary>
    ''' <param name="text"></param>
    ''' <param name="TimeOut"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Schreibe_mit_Rückgabe(ByVal text As String, ByVal TimeOut As Integer) As String
        Log_Verbindung.Sende_Befehl(text)
        text &= Environment.NewLine 'WICHTIG - Flagen müssen mit Environment.NewLine abgeschlossen sein
        Schreibe(text, 0)
        Dim answer As String = Lese_mit_Timeout(TimeOut)
        ' An empty reply is still logged when a wait time was given.
        If answer <> "" OrElse TimeOut <> 0 Then Log_Verbindung.Empfange_Rückgabe(answer)
        Return answer
    End Function

    Private Function Lese_mit_Timeout(ByVal TimeOut As Integer) As String
        Dim myUhr As Stopwatch = New Stopwatch
        Dim ReadBuffer As String = ""
        myUhr.Start()
        ' Polls Lese without sleeping until a "*" appears, which marks the end of the first
        ' checksummed reply, or until the time is up. Whatever was read is returned, possibly ""
        ' or a partial reply.
        While myUhr.ElapsedMilliseconds <= TimeOut
            ReadBuffer &= Lese()
            If ReadBuffer.Contains("*") Then Exit While
        End While
        Return ReadBuffer
    End Function

    ''' <summary>
    ''' Mountpointliste ermitteln
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Function Mountpointliste_ermitteln() As List(Of String)
        ' An existing connection is closed and then reopened device-only, so no NTRIP setup or
        ' stream start interferes. The five dialog steps match the five PerformStep calls below.
        If Antenne_verbunden Then Antenne_trennen()
        WarteDialogAnzeigen(ParentForm, 5, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)
        ' If the connection fails, an empty list is returned.
        If Antenne_verbinden(True) = False Then
            WarteDialogSchließen()
            Return New List(Of String)
        End If
        Funktionen.WarteDialogPerformStep(1)
        ' The stream is stopped so the table text is not mixed with NMEA sentences.
        Stop_NMEA()
        Funktionen.WarteDialogPerformStep(1)
        Dim answer As String = Schreibe_mit_Rückgabe("#sic,,get,network.sourcetable", Timeout)

        Dim sourcetable As String = String.Empty
        'sobald das SOURCETABLE gewünscht wird, liest das Gerät diese über eine Minute aus.

        'EDIT 20.03.2012
        Dim uhr As Stopwatch = New Stopwatch
        '#$sic,ACK,get,network.sourcetable,NTRIP <Host>:2101$g <80133731>, please wait!<0db><0dc>OK!<0dc><0ac>SOURCETABLE 200 OK<0D><0A>Content-Type: text/plain<0D><0A>@VRS_00_NA;VRS_3_1 ...(VERY LONG TABLE)


        If answer.Contains("SOURCETABLE") Then
            ' The table can take over a minute to arrive; reads every 500 ms for up to 60 s or
            ' until ENDSOURCETABLE. Without a SOURCETABLE reply an empty string is parsed.
            ' Was mit der Kopfzeile kam, gehört schon zur Tabelle
            sourcetable = answer
            uhr.Start()
            While uhr.ElapsedMilliseconds <= 60000
                sourcetable &= Lese()
                If sourcetable.Contains("ENDSOURCETABLE") Then Exit While
                System.Threading.Thread.Sleep(500)
            End While
            uhr.Stop()
        End If

        Funktionen.WarteDialogPerformStep(1)

        ' A full disconnect also runs Echtzeitkorrekturen_trennen, which sends network.close
        ' before the port is closed. The collected text, empty when no SOURCETABLE reply came, is
        ' then parsed into mount point names.
        Antenne_trennen()
        Funktionen.WarteDialogPerformStep(1)

        'Liste herausfiltern:
        Dim mountpointliste As List(Of String) = NTRIP_Sourcetable_ermittle_Mountpoints(sourcetable)
        Funktionen.WarteDialogPerformStep(1)


        WarteDialogSchließen()

        Return mountpointliste
    End Function

    ''' <summary>
    ''' Filled by the reader thread and emptied by Hole_NMEA_Daten; every access locks on the list
    ''' itself.
    ''' </summary>
    Private NmeaLines As New List(Of String)

    ''' <summary>
    ''' No height offset is added for this receiver.
    ''' </summary>
    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property
End Class
