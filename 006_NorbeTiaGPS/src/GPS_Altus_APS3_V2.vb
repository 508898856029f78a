' Controls a GPS receiver with a built-in cellular modem over a serial port or a Bluetooth link.
' It configures the receiver with text commands, reads its two battery levels, opens either a
' mobile data call to an NTRIP caster or a phone dial-up for correction data, and collects the
' NMEA sentences the receiver sends. Every command exchange goes through SendWaitFor, which writes
' with WriteToDevice and polls ReadFromDevice until an expected reply or a timeout.
' DaisyChainToModem reroutes the receiver ports and brings the modem into AT command mode;
' DaisyChainBackFromModem restores NMEA output and correction input and restarts the background
' reader. The reader thread and the command path read the same link, so the reader is stopped with
' AutoReceive(False) or Stop_NMEA before command exchanges. The reader cuts complete sentences
' with GetNmeaString into the locked NmeaLines list, and Hole_NMEA_Daten drains that list.
#Region " Imports "

Imports System.Windows.Forms
Imports InTheHand.Net
Imports System.IO.Ports
Imports NorbeTia.Basis

#End Region

Public Class GPS_Altus_APS3_V2
    Inherits GPS_Antenne_Basis
    Implements IDisposable

#Region " Member "

    ''' <summary>
    ''' Link used when Verbindungsart is the serial option. Antenne_verbinden replaces it with a new
    ''' 115200-baud port on every connect, and Treiber_initialisiert reports only whether this
    ''' reference is set.
    ''' </summary>
    Private serial As SerialPort
    ''' <summary>
    ''' Run flag for the background reader thread. It starts as True although no thread is running
    ''' yet, so AutoReceive(True) only starts a thread after an earlier AutoReceive(False) has
    ''' cleared it; Stop_NMEA and DaisyChainToModem do that before each restart.
    ''' </summary>
    Private lesen As Boolean = True ' Datenempfang
    ''' <summary>
    ''' Complete NMEA sentences cut out by GetNmeaString on the reader thread and handed out by
    ''' Hole_NMEA_Daten; both sides lock on this list object.
    ''' </summary>
    Private NmeaLines As List(Of String) = New List(Of String)
    Private _BatteryStatus1 As Single
    Private _BatteryStatus2 As Single
    ''' <summary>
    ''' Set when field 5 of the matching battery reply contains a 1.
    ''' </summary>
    Private _BatteryAktiv1 As Boolean
    Private _BatteryAktiv2 As Boolean
    ''' <summary>
    ''' Selects the AT command dialect in Disconnect_Internet, DisconnectNtrip and
    ''' Mountpointliste_ermitteln. Connect_Network resets it to this default on every run and
    ''' switches to the other value only when the AT+CGMR? reply contains H24.
    ''' </summary>
    Private _Modem As mögliche_Modems = mögliche_Modems.G24_Motorola
    ''' <summary>
    ''' True while corrections come over a dial-up call instead of a data socket; DisconnectNtrip
    ''' then hangs up with ATH instead of closing a socket.
    ''' </summary>
    Private _ist_Telefonverbindung As Boolean = False
    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    ''' <summary>
    ''' Time of the last battery query in which the first battery answered; Date.MinValue until
    ''' then.
    ''' </summary>
    Private _BatteryStatus_Prüfuhrzeit As Date = Date.MinValue
    ''' <summary>
    ''' -1 means no reading yet; otherwise the AT+CSQ value times 3.2258 / 100, so a reading of 31
    ''' gives 1.0.
    ''' </summary>
    Private _Signalstärke As Single = -1
    ''' <summary>
    ''' Operator name taken from the AT+COPS? reply; stays Nothing when that reply cannot be parsed.
    ''' </summary>
    Private _Netzbetreiber As String = Nothing

#End Region

#Region " Enumerationen "

    Private Enum eNetworkStatus
        NotRegistred = 0
        HomeNetwork = 1
        NotRegistredButSearching = 2
        RegistredDeniend = 3
        Unknown = 4
        RegistredRoaming = 5
    End Enum

    Private Enum mögliche_Modems
        G24_Motorola
        H24_Telit
    End Enum

#End Region

#Region " Antenneneigenschaften "

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.ALTUS_APS3_V2
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Grundkonfiguration_durch_NorbeTia() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Grundkonfiguration_durch_NorbeTia_Abfragetext() As String
        Get
            Return "Möchten Sie ihre ALTUS - Antenne nun automatisch zur Verwendung mit NorbeTia konfigurieren lassen?" & Environment.NewLine & Environment.NewLine & "(nur notwendig bei der ersten Verwendung oder bei Problemen mit der Antenne)"
        End Get
    End Property

    ''' <summary>
    ''' Writes the full receiver setup as one fixed command sequence, ending with eccf. Most
    ''' commands wait up to 60 s for a $R: reply, but no result is checked, so a failing command
    ''' does not stop the sequence. The dialog is opened for 31 steps and each PerformStep advances
    ''' it by one; the three commands from setRTCMv3Usage to snp share a single step.
    ''' </summary>
    Public Overrides Sub Antenne_konfigurieren()
        Log_Verbindung.Konfigurieren_Start()
        Cursor_Waitcursor()
        WarteDialogAnzeigen(ParentForm, 31, "konfiguriere Antenne", "Bitte warten...", False, False)
        ' Commands sent with Wait False return as soon as they are written. The S-string here and
        ' the #PSPO line further down therefore get no reply check at all.
        SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False)
        WarteDialogPerformStep(1)
        SendWaitFor("setAntennaOffset, MAIN, 0.0000, 0.0000, 0.0000,""APS_APS-3       NONE"", ""APS-3"", 0", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetGPIOFunctionality, GP1, Output, none, LevelLow", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetGPIOFunctionality, GP2, Output, none, LevelHigh", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetGPIOFunctionality, GP3, Output, none, LevelHigh", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetDataInOut, COM1,DC1,DC2", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetDataInOut, COM3,DC2,DC1", True)
        WarteDialogPerformStep(1)
        SendWaitFor("#PSPO,1", False)
        WarteDialogPerformStep(1)
        SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False)
        WarteDialogPerformStep(1)
        SendWaitFor("SetDataInOut, COM3,CMD,SBF+NMEA", True)
        WarteDialogPerformStep(1)
        SendWaitFor("gdio", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetDataInOut, COM1,CMD,SBF+NMEA", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setCOMSettings, COM2, , , , , RTS|CTS", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setNMEAOutput, Stream1+Stream2, none, none, off", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setSBFOutput, Stream1+Stream2+Stream3+Stream4+Stream5,none, none, off", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setCOMSettings,+COM2, baud115200", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setCOMSettings,+COM1, baud2400", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetDataInOut, COM1, CMD, SBF", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setCOMSettings, COM3, , , , , RTS|CTS", True)
        WarteDialogPerformStep(1)
        SendWaitFor("sgu, manual, 0", True)
        WarteDialogPerformStep(1)
        SendWaitFor("exeRegisteredApplications, COM3, ""IXRITRA""", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setSmoothingInterval,all,100,1", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setRAIMLevels,on,-4,-4,-3", True)
        WarteDialogPerformStep(1)
        SendWaitFor("SetPVTMode,Rover,StandAlone+DGPS+RTK", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setFixReliability, RTK, 0.2, 4.40", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setDiffCorrUsage,,20.0,auto,0", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setRTCMv3Usage,all", True)
        SendWaitFor("setRTCMv3CRSTransfo,auto", True)
        SendWaitFor("snp,2", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setSatelliteTracking, all", True)
        WarteDialogPerformStep(1)
        SendWaitFor("setSatelliteUsage, all", True)
        WarteDialogPerformStep(1)
        SendWaitFor("eccf, Current, Boot", True)
        WarteDialogPerformStep(1)
        WarteDialogSchließen()
        Cursor_Default()
        Log_Verbindung.Konfigurieren_Ende()
    End Sub

#End Region

#Region " DatenAbfrage "

    ''' <summary>
    ''' Starts or stops the background reader by changing lesen. Nothing happens when the flag
    ''' already has the requested value, so repeated stop calls have no effect, and each start
    ''' spawns one thread only after a stop. A stop only clears the flag and pauses 50 ms. The
    ''' running thread sees the flag at its next loop check, which can be up to one 400 ms cycle
    ''' later. Exceptions raised while starting the thread are dropped.
    ''' </summary>
    Private Sub AutoReceive(ByVal status As Boolean)
        Try
            If lesen <> status Then
                lesen = status
                If status Then
                    ' A background thread does not keep the process alive when the application
                    ' exits.
                    Dim t As New Threading.Thread(New Threading.ThreadStart(AddressOf Me.AutoReceive2))
                    t.IsBackground = True
                    t.Start()
                Else
                    System.Threading.Thread.Sleep(50)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reader loop. Each pass appends the bytes already waiting on the active link to strAntwort,
    ''' lets GetNmeaString cut complete sentences off its front, and sleeps 400 ms. An unfinished
    ''' tail stays in strAntwort for the next pass. An exception other than ThreadAbortException
    ''' ends the loop by clearing lesen and is written to the error log.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim strAntwort As String = ""
        While lesen
            Try
                Dim strTMP As String

                If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                    Dim bytesWaiting As Int32 = serial.BytesToRead

                    If bytesWaiting > 0 Then
                        ' VB array bounds are inclusive, so this buffer has one spare byte; only
                        ' the count that Read actually returns is decoded.
                        Dim array(bytesWaiting) As Byte
                        bytesWaiting = serial.Read(array, 0, bytesWaiting)
                        ' ASCII decoding turns every byte above 127 into '?'.
                        strAntwort = strAntwort + System.Text.Encoding.ASCII.GetString(array, 0, bytesWaiting)
                    End If
                ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                    ' For Bluetooth the pending count comes from the socket's Available value, and
                    ' the data is read from the base stream.
                    Dim bytesWaiting As Int32 = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
                    If bytesWaiting > 0 Then
                        Dim array(bytesWaiting) As Byte

                        bytesWaiting = Schnittstelle_Bluetooth.getBasisStream().Read(array, 0, bytesWaiting)
                        strAntwort = strAntwort + System.Text.Encoding.ASCII.GetString(array, 0, bytesWaiting)
                    End If
                End If
                strTMP = ""
                ' GetNmeaString removes at most one sentence per call, so it is called again until
                ' the buffer stops changing. Example: "$GPGGA,..*5A$GPRMC,..*1F$GP" first yields
                ' the GGA sentence, then the RMC sentence, and then "$GP" comes back unchanged,
                ' which ends the loop.
                Do Until strTMP = strAntwort
                    strTMP = strAntwort
                    strAntwort = GetNmeaString(strAntwort)
                Loop
                System.Threading.Thread.Sleep(400)
            Catch ex As Exception
                If Not TypeOf ex Is Threading.ThreadAbortException Then
                    lesen = False
                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While
    End Sub

#End Region

#Region " NMEA Handling "

    ''' <summary>
    ''' Liest NMEA-Telegramme und gibt den Rest-String zurück
    ''' </summary>
    ''' <param name="strNMEA"></param>
    ''' <returns>Rest-String</returns>
    ''' <remarks></remarks>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        ' CR and LF are removed from the whole buffer, so sentences are separated only by the next
        ' '$'; the rest that is returned is the stripped text as well.
        strNMEA = strNMEA.Replace(Chr(10), "").Replace(Chr(13), "")
        Dim intStart As Int32 = strNMEA.IndexOf("$")
        ' Needs a '$' that is not the second-to-last character. Example: in "ab$x" (length 4) the
        ' '$' sits at index 2 = 4 - 2, so the buffer is returned unchanged.
        If intStart >= 0 AndAlso intStart <> strNMEA.Length - (1 + 1) Then
            Dim intStart2 As Int32 = strNMEA.IndexOf("$", intStart + 1)
            ' A sentence counts as complete only once the following '$' has arrived, so the newest
            ' sentence always waits in the buffer for its successor.
            If intStart2 > -1 Then

                Dim strTMP As String = strNMEA.Substring(intStart, intStart2 - intStart)
                strTMP = strTMP.Trim
                ' Keeps the candidate only if it is longer than three characters, starts with '$'
                ' and has '*' as its third-last character, so that two characters follow it; those
                ' characters are not verified. Example: "$GPGGA,1,2*4F" is kept, "$GPGGA,1,2" is
                ' dropped.
                If strTMP.Length > 3 AndAlso strTMP.StartsWith("$") AndAlso strTMP(strTMP.Length - (1 + 2)) = "*" Then
                    SyncLock NmeaLines
                        NmeaLines.Add(strTMP)
                    End SyncLock
                End If
                ' Continues from the second '$', so any text before the first '$' and any rejected
                ' candidate are discarded here.
                Return strNMEA.Substring(intStart2)
            Else
                ' Without a second '$' the whole buffer, including any text before the first '$',
                ' waits for more data.
                Return strNMEA
            End If
        Else
            Return strNMEA
        End If
    End Function

#End Region

#Region " Verbindung "

    ''' <summary>
    ''' Unless only the device link is to be closed, it first tears down the correction stream and
    ''' the mobile data call through the modem. It then closes the serial port or the Bluetooth
    ''' connection, depending on Verbindungsart.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        Log_Verbindung.Verbindung_trennen_Start()
        Cursor_Waitcursor()
        If Not nur_Geräteverbindung_trennen Then
            WarteDialogAnzeigen(ParentForm, 1, "trenne Netzwerk", "Bitte warten...", Me.Treiber_initialisiert, False)
            Echtzeitkorrekturen_trennen_intern(True)
        End If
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
        WarteDialogSchließen()
        Cursor_Default()
        Log_Verbindung.Verbindung_trennen_Ende()
    End Sub

    ''' <summary>
    ''' Reloads the settings and opens the link. When the link opened and a full connect was
    ''' requested, it then runs the battery query, which on success turns NMEA output and the reader
    ''' back on, and then the correction connection. The return value is read again from
    ''' Antenne_verbunden, so it reports only the link state, not whether the battery or correction
    ''' steps worked.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Log_Verbindung.Verbindung_Start()
        Cursor_Waitcursor()
        Einstellungen.Laden()
        Dim _Output As Boolean = False
        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                ' An open port is closed and given one second before a new SerialPort object
                ' replaces it.
                If serial IsNot Nothing AndAlso serial.IsOpen Then
                    serial.Close()
                    System.Threading.Thread.Sleep(1000)
                End If
                ' Fixed 115200 baud, 8 data bits, no parity and one stop bit on the configured COM
                ' port; an exception from Open is not caught in this method.
                serial = New SerialPort(COMPort, 115200, Parity.None, 8, StopBits.One)
                serial.Open()
                _Output = serial.IsOpen
            Case mögliche_Verbindungsarten.Bluetooth
                _Output = Bluetooth_Verbindung_Öffnen("default")
        End Select

        If _Output Then
            Log_Verbindung.Log("Antennenverbindung OK", False)
        Else
            Log_Verbindung.Log("Antenne konnte nicht verbunden werden!", True)
        End If
        Log_Verbindung.Verbindung_Ende()
        If _Output Then
            System.Threading.Thread.Sleep(200)
            Cursor_Default()
            If Not nur_Geräteverbindung_initialisieren Then
                Akkuabfrage(True)
                Echtzeitkorrekturen_verbinden()
            End If
        Else
            Cursor_Default()
        End If
        Return Me.Antenne_verbunden
    End Function

    ''' <summary>
    ''' For serial the port must exist and be open. SendWaitFor checks this on every poll and stops
    ''' waiting as soon as it turns False.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            Select Case Verbindungsart
                Case mögliche_Verbindungsarten.serielle_Schnittstelle
                    If serial IsNot Nothing AndAlso serial.IsOpen Then
                        Return True
                    Else
                        Return False
                    End If
                Case mögliche_Verbindungsarten.Bluetooth
                    Return Bluetooth_ist_verbunden()
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region " Batterien "

    ''' <summary>
    ''' Values above 1 are clamped, and the clamped value is also stored back into the field.
    ''' </summary>
    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            If _BatteryStatus1 > 1 Then
                _BatteryStatus1 = 1
            End If
            Return _BatteryStatus1
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus2() As Single
        Get
            If _BatteryStatus2 > 1 Then
                _BatteryStatus2 = 1
            End If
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

    ''' <summary>
    ''' Stops NMEA output, reroutes the receiver ports, then queries each battery with #BBFG and
    ''' #BAFG. Each step runs only if the previous one got its reply, so an early failure leaves the
    ''' stored battery values unchanged. A run in which both batteries answer ends with
    ''' DaisyChainBackFromModem(False), which turns NMEA output and the reader back on without the
    ''' GGA setup used on the correction path.
    ''' </summary>
    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)
        Cursor_Waitcursor()
        If mit_Progressbar Then
            ' The 7 steps match the seven WarteDialogPerformStepMitInfoText calls on the full
            ' success path.
            WarteDialogAnzeigen(ParentForm, 7, "prüfe Batterien", "Bitte warten...", False, False)
        End If
        Dim _Output As Boolean = False
        Stop_NMEA()
        If SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False) Then
            WarteDialogPerformStepMitInfoText("Bitte warten...")
            If SendWaitFor("SetGPIOFunctionality, GP2, Output, none, LevelHigh", True) Then
                WarteDialogPerformStepMitInfoText("Bitte warten...")
                If SendWaitFor("SetGPIOFunctionality, GP3, Output, none, LevelHigh", True) Then
                    WarteDialogPerformStepMitInfoText("Bitte warten...")
                    If SendWaitFor("SetDataInOut, COM1,DC1,DC2", True) Then
                        WarteDialogPerformStepMitInfoText("Bitte warten...")
                        If SendWaitFor("SetDataInOut, COM3,DC2,DC1", True) Then
                            WarteDialogPerformStepMitInfoText("Bitte warten...")
                            Dim _BatteryInfo As String = ""
                            Dim BatteryParts() As String
                            WarteDialogPerformStepMitInfoText("lese rechte Batterie")

                            ' Waits up to 60 s for text containing @BB; everything received so far
                            ' comes back in _BatteryInfo.
                            If SendWaitFor("#BBFG" & vbLf, True, "@BB", , , _BatteryInfo) Then
                                Dim intSendeFehler As Int32 = 0
                                Do
                                    ' Drops everything before the @BB tag, then splits on commas.
                                    ' Example: "@BB,4000,3000,x,y,1" gives 3000 / 4000 = 0.75 for
                                    ' status 1, and AkkuAktiv1 becomes True because field 5
                                    ' contains a 1.
                                    _BatteryInfo = _BatteryInfo.Remove(0, _BatteryInfo.IndexOf("@BB"))
                                    BatteryParts = _BatteryInfo.Split(",")
                                    If BatteryParts.Length > 3 Then
                                        If IsNumeric(BatteryParts(1)) AndAlso IsNumeric(BatteryParts(2)) Then
                                            _BatteryStatus1 = BatteryParts(2) / BatteryParts(1)
                                            ' A zero in field 1 gives Infinity, or NaN for 0/0,
                                            ' and either is stored as 0.
                                            If Double.IsNaN(_BatteryStatus1) OrElse Double.IsInfinity(_BatteryStatus1) Then
                                                _BatteryStatus1 = 0
                                            End If
                                        End If
                                    Else
                                        ' A reply with fewer than four fields triggers resends.
                                        ' intSendeFehler is not reset between rounds, so this
                                        ' battery gets at most five resends in total. A resend
                                        ' that succeeds is parsed again through Continue Do.
                                        Dim blnAntwort As Boolean = False
                                        Do Until blnAntwort OrElse intSendeFehler > 4
                                            intSendeFehler += 1
                                            blnAntwort = SendWaitFor("#BBFG" & vbLf, True, "@BB", , , _BatteryInfo)
                                        Loop
                                        If blnAntwort Then
                                            Continue Do
                                        End If
                                    End If
                                    ' Reached after parsing a reply with four or more fields, or
                                    ' after all resends failed; in the latter case status 1 keeps
                                    ' its earlier value.
                                    Exit Do
                                Loop
                                ' Field 5 carries the active flag; shorter replies count as
                                ' inactive.
                                If BatteryParts.Length > 5 Then
                                    _BatteryAktiv1 = BatteryParts(5).IndexOf("1") >= 0
                                Else
                                    _BatteryAktiv1 = False
                                End If
                                WarteDialogPerformStepMitInfoText("lese linke Batterie")

                                ' Same parse and retry scheme for the second battery with the @BA
                                ' tag, with the retry counter reset to zero first.
                                If SendWaitFor("#BAFG" & vbLf, True, "@BA", , , _BatteryInfo) Then
                                    intSendeFehler = 0
                                    Do
                                        _BatteryInfo = _BatteryInfo.Remove(0, _BatteryInfo.IndexOf("@BA"))
                                        BatteryParts = _BatteryInfo.Split(",")
                                        If BatteryParts.Length > 3 Then
                                            If IsNumeric(BatteryParts(1)) AndAlso IsNumeric(BatteryParts(2)) Then
                                                _BatteryStatus2 = BatteryParts(2) / BatteryParts(1)
                                                If Double.IsNaN(_BatteryStatus2) OrElse Double.IsInfinity(_BatteryStatus2) Then
                                                    _BatteryStatus2 = 0
                                                End If
                                            End If
                                        Else
                                            Dim blnAntwort As Boolean = False
                                            Do Until blnAntwort OrElse intSendeFehler > 4
                                                intSendeFehler += 1
                                                blnAntwort = SendWaitFor("#BAFG" & vbLf, True, "@BA", , , _BatteryInfo)
                                            Loop
                                            If blnAntwort Then
                                                Continue Do
                                            End If
                                        End If
                                        Exit Do
                                    Loop

                                    If BatteryParts.Length > 5 Then
                                        _BatteryAktiv2 = BatteryParts(5).IndexOf("1") >= 0
                                    Else
                                        _BatteryAktiv2 = False
                                    End If
                                    ' The port routing is restored only when both batteries
                                    ' answered.
                                    DaisyChainBackFromModem(False)
                                    _Output = True
                                End If
                                ' The check time is stamped as soon as the first battery answered,
                                ' even if the second query then failed.
                                _BatteryStatus_Prüfuhrzeit = Now
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If mit_Progressbar Then
            WarteDialogSchließen()
        End If
        Cursor_Default()
    End Sub

#End Region

#Region " Echtzeitkorrekturen "

    ''' <summary>
    ''' Switches to the modem, closes the correction stream and, when requested, ends the data call;
    ''' each step runs only if the previous one returned True. The receiver is left in modem mode,
    ''' because no DaisyChainBackFromModem follows. Echtzeitkorrekturen_trennen passes False, so the
    ''' data call stays up, while Antenne_trennen and the H24 branch of the mountpoint query pass
    ''' True.
    ''' </summary>
    Private Sub Echtzeitkorrekturen_trennen_intern(ByVal InternetDisconnect As Boolean)
        Log_Verbindung.Verbindung_RTK_trennen_Start()
        If DaisyChainToModem(True) Then
            If DisconnectNtrip() Then
                If InternetDisconnect Then
                    Disconnect_Internet()
                End If
            End If
        End If
        Log_Verbindung.Verbindung_RTK_trennen_Ende()
    End Sub

    Public Overrides Sub Echtzeitkorrekturen_trennen()
        Cursor_Waitcursor()
        WarteDialogAnzeigen(ParentForm, 1, "trenne Netzwerk", "Bitte warten...", Me.Treiber_initialisiert, False)
        Echtzeitkorrekturen_trennen_intern(False)
        WarteDialogSchließen()
        Cursor_Default()
    End Sub

    ''' <summary>
    ''' Reads the call state with AT+MIPCALL? (30 s timeout). If the call is not idle already, it
    ''' hangs up and polls until an idle line appears. The default modem reports idle as "+MIPCALL:
    ''' 0" and hangs up with AT+MIPCALL=0. The other variant reports idle as "+MIPCALL: 0,0" or
    ''' "+MIPCALL: 1,0" and hangs up with AT+MIPCALL=1,0. A hang-up command without OK is logged as
    ''' a SIM problem and returns False.
    ''' </summary>
    Private Function Disconnect_Internet() As Boolean
        Log_Verbindung.Verbindung_Internet_trennen_Start()
        Dim strAntwort As String = ""
        If _Modem = mögliche_Modems.G24_Motorola Then
            SendWaitFor("AT+MIPCALL?", True, "OK", 30, , strAntwort)
            ' RückgabeGültig compares whole trimmed lines, so "+MIPCALL: 0" does not match a
            ' "+MIPCALL: 0,1" line.
            If Not RückgabeGültig(strAntwort, "+MIPCALL: 0") Then
                If Not SendWaitFor("AT+MIPCALL=0", True, "OK", , , strAntwort) Then
                    Log_Verbindung.Log("bitte prüfen Sie, ob die SIM-Karte korrekt eingelegt ist!", True)
                    Return False
                End If
                ' Cleared because SendWaitFor leaves its reply argument untouched when no match
                ' arrives, so the hang-up reply would otherwise be tested again.
                strAntwort = ""
                SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                Do Until RückgabeGültig(strAntwort, "+MIPCALL: 0")
                    SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                Loop
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
                Return True
            Else
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
                Return True
            End If
        Else
            SendWaitFor("AT+MIPCALL?", True, "OK", 30, , strAntwort)
            If Not RückgabeGültig(strAntwort, "+MIPCALL: 0,0") AndAlso Not RückgabeGültig(strAntwort, "+MIPCALL: 1,0") Then
                If Not SendWaitFor("AT+MIPCALL=1,0", True, "OK", , , strAntwort) Then
                    Log_Verbindung.Log("bitte prüfen Sie, ob die SIM-Karte korrekt eingelegt ist!", True)
                    Return False
                End If
                strAntwort = ""
                SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                Do Until RückgabeGültig(strAntwort, "+MIPCALL: 0,0") OrElse RückgabeGültig(strAntwort, "+MIPCALL: 1,0")
                    SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                Loop
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
                Return True
            Else
                Log_Verbindung.Verbindung_Internet_trennen_Ende()
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Stops the reader, switches to the modem, connects the network and NTRIP or dials out, then
    ''' switches back with the GGA stream enabled; each stage runs only if the one before it
    ''' succeeded. _ist_Telefonverbindung is reset first, and Connect_Network sets it again only on
    ''' the dial-up path. An exception is shown in an error dialog, and the dialog and cursor are
    ''' restored afterwards either way.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        Log_Verbindung.Verbindung_RTK_Start()
        Cursor_Waitcursor()
        _ist_Telefonverbindung = False
        WarteDialogAnzeigen(ParentForm, 3, "starte Antenne", "Bitte warten...", False, False)

        Try
            AutoReceive(False)
            WarteDialogPerformStepMitInfoText("verbinde zum Modem")
            If DaisyChainToModem(False) Then
                ' For a phone profile the dial string is taken from NtripBenutzername, which is
                ' why that field appears in the progress text.
                If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
                    WarteDialogPerformStepMitInfoText("wähle '" & Einstellungen.NtripBenutzername & "'")
                Else
                    WarteDialogPerformStepMitInfoText("verbinde NTRIP")
                End If
                If Connect_Network(False) Then
                    WarteDialogPerformStepMitInfoText("starte NMEA")
                    DaisyChainBackFromModem(True)
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Verbindungsaufbau!")
        End Try
        WarteDialogSchließen()
        Cursor_Default()
        Log_Verbindung.Verbindung_RTK_Ende()
    End Sub

    ''' <summary>
    ''' Puts the ports back into command and NMEA mode, sets the correction input format on COM2
    ''' from Einstellungen.KorrekturSignal, and enables the NMEA sentence set on COM3 at msec500.
    ''' Every command must return $R:. The first failure logs ERROR and returns False, and the
    ''' reader then stays stopped.
    ''' </summary>
    Private Function DaisyChainBackFromModem(ByVal startgga As Boolean) As Boolean
        Dim strAntwort As String = ""
        If SendWaitFor("SSSSSSSSSS", False, "$R:", , , strAntwort) AndAlso
                SendWaitFor("setDataInOut, COM3, CMD, NMEA", True, "$R:", , , strAntwort) AndAlso
                SendWaitFor("gdio", True, "$R:", , , strAntwort) AndAlso
                SendWaitFor("setDataInOut, COM2, CMD, NMEA", True, "$R:", , , strAntwort) AndAlso
                SendWaitFor("SetNMEAOutput, Stream1+Stream2, none, none, off", True, "$R:", , , strAntwort) Then
            Dim strLoadCorr As String = ""
            ' CMR and CMR+ both map to CMRv2 input. Any other value leaves strLoadCorr empty,
            ' which makes the whole switch-back fail with ERROR.
            Select Case Einstellungen.KorrekturSignal
                Case GPS_Antenne_Einstellungen.eKorrekturSignal.CMR, GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus
                    strLoadCorr = "setDataInOut, COM2, CMRv2, NMEA"
                Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3
                    strLoadCorr = "setDataInOut, COM2, RTCMv2, NMEA"
                Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3
                    strLoadCorr = "setDataInOut, COM2, RTCMv3, NMEA"
            End Select
            If strLoadCorr.Length > 0 AndAlso
                    SendWaitFor(strLoadCorr, True, "$R:", , , strAntwort) AndAlso
                    SendWaitFor("setNMEAOutput, STREAM9,COM3,GSV+GSA+GGA+RMC+LLQ+GST, msec500", True, "$R:", , , strAntwort) Then

                ' With startgga it applies the elevation mask from the settings, sends one GGA on
                ' COM2 at once and then one every 10 s (sec10). Only the reply to the last of
                ' these commands decides success.
                If startgga Then
                    SendWaitFor("sem,+PVT," & Einstellungen.ElevationsMaske, True, "$R:", , , strAntwort)
                    SendWaitFor("exeNMEAOnce,COM2,GGA", True, "$R:", , , strAntwort)
                    If SendWaitFor("SetNMEAOutput, Stream1, COM2, GGA, sec10", True, "$R:", , , strAntwort) Then
                        AutoReceive(True)
                    Else
                        Log_Verbindung.Log("ERROR", True)
                        Return False
                    End If
                Else
                    ' Battery path: NMEA reading resumes without touching the GGA output.
                    AutoReceive(True)
                End If
                Log_Verbindung.Log("OK", False)
                Return True
            Else
                Log_Verbindung.Log("ERROR", True)
                Return False
            End If
        Else
            Log_Verbindung.Log("ERROR", True)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Dial-up: hangs up with ATH, with 30 s to get OK. Data socket: queries AT+MIPCLOSE? and,
    ''' unless the closed state is already reported, closes socket 1 and polls every 100 ms until it
    ''' is. The other modem variant accepts "+MIPCLOSE: 1:0" or "+MIPCLOSE: 0", and only its poll is
    ''' limited to 60 s; on that limit it returns False and leaves _Echtzeitkorrekturen_verbunden
    ''' unchanged.
    ''' </summary>
    Private Function DisconnectNtrip() As Boolean
        Dim strAntwort As String = ""
        If _ist_Telefonverbindung Then
            If SendWaitFor("ATH", True, "OK", 30, , strAntwort) Then
                _Echtzeitkorrekturen_verbunden = False
                Return True
            End If
            Log_Verbindung.Log("ERROR", True)
            Return False
        Else
            If _Modem = mögliche_Modems.G24_Motorola Then
                SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                If Not RückgabeGültig(strAntwort, "+MIPCLOSE: 0") Then
                    If Not SendWaitFor("AT+MIPCLOSE=1", True, "OK", , , strAntwort) Then
                        Log_Verbindung.Log("ERROR", True)
                        Return False
                    End If
                    ' Cleared because SendWaitFor fills the reply only on a match; each poll below
                    ' clears it again, so a stale line cannot end the loop.
                    strAntwort = ""
                    SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                    Do Until RückgabeGültig(strAntwort, "+MIPCLOSE: 0")
                        System.Threading.Thread.Sleep(100)
                        strAntwort = ""
                        SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                    Loop
                End If
            Else
                SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                If Not RückgabeGültig(strAntwort, "+MIPCLOSE: 1:0") AndAlso Not RückgabeGültig(strAntwort, "+MIPCLOSE: 0") Then
                    If Not SendWaitFor("AT+MIPCLOSE=1", True, "OK", , , strAntwort) Then
                        Log_Verbindung.Log("ERROR", True)
                        Return False
                    End If
                    strAntwort = ""
                    SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                    Dim sw As New Stopwatch
                    sw.Start()
                    Do Until RückgabeGültig(strAntwort, "+MIPCLOSE: 1:0") OrElse RückgabeGültig(strAntwort, "+MIPCLOSE: 0")
                        System.Threading.Thread.Sleep(100)
                        strAntwort = ""
                        SendWaitFor("AT+MIPCLOSE?", True, "OK", , , strAntwort)
                        If sw.ElapsedMilliseconds > 60000 Then
                            Return False
                        End If
                    Loop
                End If
            End If
            _Echtzeitkorrekturen_verbunden = False
            Return True
        End If
    End Function

    ''' <summary>
    ''' Brings up the modem connection in fixed stages. It detects the modem variant and makes sure
    ''' the SIM is unlocked. It then either dials a number (phone profile) or measures signal
    ''' strength, opens a packet data call and finally an NTRIP socket with an HTTP GET for the
    ''' mountpoint. With für_Mountpointliste True it returns right after the data call is up. A
    ''' branch that ends without its own return falls through to the final ERROR and False.
    ''' </summary>
    Private Function Connect_Network(Optional ByVal für_Mountpointliste As Boolean = False) As Boolean
        Dim strAntwort As String = ""
        Dim strBefehlText As String
        Log_Verbindung.Verbindung_Internet_Start()
        _Signalstärke = -1
        _Netzbetreiber = Nothing

        _Modem = mögliche_Modems.G24_Motorola
        ' 5 s timeout; no reply, or a reply without H24, keeps the default variant.
        If SendWaitFor("AT+CGMR?", True, "OK", 5, , strAntwort) AndAlso strAntwort.Contains("H24") Then
            _Modem = mögliche_Modems.H24_Telit
        End If

        ' Up to three PIN state checks. A READY line ends the loop. Any other reply sends the PIN
        ' once, without checking the result, and also ends the loop. Without a reply the default
        ' modem fails at once, while the other variant waits 5 s and fails on the third miss.
        For i As Int32 = 1 To 3
            If SendWaitFor("AT+CPIN?", True, "OK", 30, , strAntwort) Then
                If RückgabeGültig(strAntwort, "+CPIN: READY") Then
                    Exit For
                Else
                    ' Chr(34) wraps the PIN in double quotes; WriteToDevice writes this command to
                    ' the log only as AT+CPIN=***.
                    SendWaitFor("AT+CPIN=" & Chr(34) & Einstellungen.PIN & Chr(34), True, "OK", 5, , strAntwort)
                    Exit For
                End If
            Else
                If i = 3 OrElse _Modem = mögliche_Modems.G24_Motorola Then
                    Log_Verbindung.Log("SIM-Karte nicht bereit - bitte prüfen Sie, ob die Karte korrekt eingelegt ist!", True)
                    Return False
                Else
                    System.Threading.Thread.Sleep(5000)
                End If
            End If
        Next
        strAntwort = ""
        If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Telefon Then
            _ist_Telefonverbindung = True
            strBefehlText = Einstellungen.NtripBenutzername
            ' Before dialing, AT+CBST=7,0,1, then +++ and then AT must each return OK within 30 s.
            If SendWaitFor("AT+CBST=7,0,1", True, "OK", 30, , strAntwort) AndAlso SendWaitFor("+++", True, "OK", 30, , strAntwort) AndAlso SendWaitFor("AT", True, "OK", 30, , strAntwort) Then
                System.Threading.Thread.Sleep(500)
                ' The number from NtripBenutzername is dialed, and success needs CONNECT within 60
                ' s; a failed dial returns False without logging ERROR here.
                If SendWaitFor("ATD" & strBefehlText, True, "CONNECT", , , strAntwort) Then
                    System.Threading.Thread.Sleep(500)
                    _Echtzeitkorrekturen_verbunden = True
                    Return True
                Else
                    Return False
                End If
            Else
                Log_Verbindung.Log("ERROR", True)
                Return False
            End If
        Else
            ' AndAlso binds tighter than OrElse, so this reads (default modem AndAlso AT+MGEER=2
            ' OK) OrElse (other modem AndAlso AT+MCONN=3 OK); only the command for the detected
            ' variant is sent.
            If _Modem = mögliche_Modems.G24_Motorola AndAlso SendWaitFor("AT+MGEER=2", True, "OK", , , strAntwort) OrElse _Modem = mögliche_Modems.H24_Telit AndAlso SendWaitFor("AT+MCONN=3", True, "OK", , , strAntwort) Then
                If SendWaitFor("AT+CMEE=2", True, "OK", , , strAntwort) Then
                    strAntwort = ""
                    Dim _Power As Double
                    Dim sw As New Stopwatch
                    sw.Start()
                    ' _Power starts at 0 and turns negative only after a valid AT+CSQ reading,
                    ' which ends the loop; readings of 99 keep it polling until 60 s have passed.
                    Do Until _Power < 0

                        If SendWaitFor("AT+CSQ", True, "OK", 30, , strAntwort) Then
                            ' Cuts the text at the last +CSQ, drops the five characters "+CSQ:"
                            ' and takes the part before the first comma. Example: "+CSQ: 20,0"
                            ' gives 20, so _Power = -(113 - 40) = -73 and _Signalstärke = 20 *
                            ' 3.2258 / 100 ≈ 0.645, logged as 65%. Values below 0.5 mark both log
                            ' lines as errors.
                            strAntwort = strAntwort.Remove(0, strAntwort.LastIndexOf("+CSQ"))
                            strAntwort = strAntwort.Remove(0, 5)
                            _Power = strAntwort.Split(",")(0).Replace(",", ".")
                            If Runden(_Power, 0) <> 99.0 Then
                                _Power = (113.0 - (_Power * 2)) * -1
                                _Signalstärke = strAntwort.Split(",")(0).Replace(",", ".") * 3.225806451612903 / 100
                                Log_Verbindung.Log("Dämpfung = " & _Power & " dBM", _Signalstärke < 0.5)
                                Log_Verbindung.Log("Signalstärke = " & Runden(_Signalstärke * 100, 0) & "%", _Signalstärke < 0.5)
                            End If
                        End If
                        If sw.ElapsedMilliseconds >= 60000 Then
                            Log_Verbindung.Log("Dämpfung konnte nicht bestimmt werden! (Timeout)", True)
                            Return False
                        End If
                    Loop
                    sw.Stop()
                    ' Closes any socket left from an earlier session before a new call is placed;
                    ' the result is not checked.
                    DisconnectNtrip()
                    If _Modem = mögliche_Modems.G24_Motorola Then
                        strAntwort = ""
                        SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                        ' Only an idle call is dialed again; a call that is already up is reused
                        ' as it is.
                        If RückgabeGültig(strAntwort, "+MIPCALL: 0") Then
                            ' The APN, user and password go in double quotes, with user and
                            ' password trimmed. The reply must contain "+MIPCALL:" followed later
                            ' by a line break, since '*' in WaitFor acts as a Like wildcard.
                            If SendWaitFor("AT+MIPCALL=1,""" & Einstellungen.APN & """,""" & Einstellungen.APN_Benutzername.Trim & """,""" & Einstellungen.APN_Kennwort.Trim & """", True, "+MIPCALL:*" & Environment.NewLine, , , strAntwort) Then
                                strAntwort = ""
                                SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                                Dim sw1 As New Stopwatch
                                sw1.Start()
                                ' Polls every 100 ms, for at most 60 s, until the state line is no
                                ' longer the idle "+MIPCALL: 0".
                                Do Until RückgabeGültig(strAntwort, "+MIPCALL: 0") = False
                                    If sw1.ElapsedMilliseconds > 60000 Then
                                        Return False
                                    End If
                                    System.Threading.Thread.Sleep(100)
                                    strAntwort = ""
                                    SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                                Loop
                            Else
                                Log_Verbindung.Log("ERROR", True)
                                Return False
                            End If

                        End If
                        ' The mountpoint lookup needs only the data call, because it opens its own
                        ' socket.
                        If für_Mountpointliste Then Return True
                        ' The operator name is the text between the first pair of double quotes
                        ' after +COPS:. Example: +COPS: 0,0,"ABC",2 gives ABC. A parsing exception
                        ' is swallowed and leaves _Netzbetreiber as Nothing.
                        SendWaitFor("AT+COPS?", True, "OK", 30, , strAntwort)
                        If strAntwort.Contains("+COPS:") Then
                            Try
                                strAntwort = strAntwort.Replace(Environment.NewLine, "")
                                strAntwort = strAntwort.Substring(strAntwort.IndexOf("+COPS:") + 5).Trim
                                Dim _Netzbetreiber_tmp As String = strAntwort.Substring(strAntwort.IndexOf(Chr(34)) + 1)
                                _Netzbetreiber_tmp = _Netzbetreiber_tmp.Substring(0, _Netzbetreiber_tmp.IndexOf(Chr(34)))
                                _Netzbetreiber = _Netzbetreiber_tmp
                            Catch ex As Exception

                            End Try
                        End If
                        strAntwort = ""
                        ' Opens socket 1 to NtripIpAdresse and NtripPort and waits for a complete
                        ' +MIPODM: line. If that fails, the method falls through to the final
                        ' ERROR return.
                        If SendWaitFor("AT+MIPODM=1,8000,""" & Einstellungen.NtripIpAdresse & """," & Einstellungen.NtripPort & ",0", True, "+MIPODM:*" & Environment.NewLine, , , strAntwort) Then
                            ' NTRIP request: an HTTP/1.0 GET for the mountpoint with Basic
                            ' authorization built from "user:password" in UTF-8 and Base64, ended
                            ' by a blank line. WriteToDevice masks the authorization header in the
                            ' log.
                            strBefehlText = "GET /" & Einstellungen.NtripMountPoint & " HTTP/1.0" & Environment.NewLine &
                                               "User-Agent: NTRIP Ixritra" & Environment.NewLine &
                                               "Authorization: Basic " & System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Einstellungen.NtripBenutzername & ":" & Einstellungen.NtripPasswort)) & Environment.NewLine &
                                               "Accept: */*" & Environment.NewLine &
                                               "Connection: close" & Environment.NewLine &
                                               Environment.NewLine
                            ' Sent with Wait False, so this returns True as soon as the request is
                            ' written, and the ICY 200 OK text is not examined in this branch.
                            If SendWaitFor(strBefehlText, False, "ICY 200 OK", , , strAntwort) Then
                                System.Threading.Thread.Sleep(500)
                                _Echtzeitkorrekturen_verbunden = True
                                Log_Verbindung.Log("OK", False)
                                Log_Verbindung.Verbindung_Internet_Ende()
                                Return True
                            Else
                                Log_Verbindung.Log("ERROR", True)
                                _Echtzeitkorrekturen_verbunden = False
                                Return False
                            End If
                        End If
                    Else
                        ' Other modem variant: any reply containing MIPCALL ends the wait.
                        strAntwort = ""
                        SendWaitFor("AT+MIPCALL?", True, "MIPCALL", , , strAntwort)
                        ' A call that is not idle counts as success only when its state line reads
                        ' "+MIPCALL: 1,1". It then returns True at once without opening a socket;
                        ' any other non-idle state is an error.
                        If Not RückgabeGültig(strAntwort, "+MIPCALL: 0,0") AndAlso Not RückgabeGültig(strAntwort, "+MIPCALL: 0") Then
                            If RückgabeGültig(strAntwort, "+MIPCALL: 1,1") Then
                                _Echtzeitkorrekturen_verbunden = True
                                Log_Verbindung.Log("OK", False)
                                Log_Verbindung.Verbindung_Internet_Ende()
                                Return True
                            Else
                                Log_Verbindung.Log("ERROR", True)
                                Return False
                            End If
                        End If
                        ' AT+CGDCONT=1 must answer with a +CGDCONT line. Context 1 is then set to
                        ' IP with the configured APN, and the call is started with
                        ' AT+MIPCALL=1,1,1.
                        If Not SendWaitFor("AT+CGDCONT=1", True, "+CGDCONT*", , , strAntwort) Then
                            Log_Verbindung.Log("ERROR", True)
                            Return False
                        End If

                        If Not SendWaitFor("AT+CGDCONT=1,""IP"",""" & Einstellungen.APN & """", True, "OK", , , strAntwort) Then
                            Log_Verbindung.Log("ERROR", True)
                            Return False
                        End If
                        If Not SendWaitFor("AT+MIPCALL=1,1,1", True, "+MIPCALL:*", , , strAntwort) Then
                            Log_Verbindung.Log("ERROR", True)
                            Return False
                        End If
                        strAntwort = ""
                        SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                        Dim sw1 As New Stopwatch
                        sw1.Start()
                        Do Until RückgabeGültig(strAntwort, "+MIPCALL: 0") = False
                            If sw1.ElapsedMilliseconds > 60000 Then
                                Return False
                            End If
                            System.Threading.Thread.Sleep(100)
                            strAntwort = ""
                            SendWaitFor("AT+MIPCALL?", True, "OK", , , strAntwort)
                        Loop

                        If für_Mountpointliste Then Return True

                        strAntwort = ""
                        ' Opens socket 1 to the caster; the reply must include a complete
                        ' +MIPOPEN: line.
                        If SendWaitFor("AT+MIPOPEN=1,1,8000,""" & Einstellungen.NtripIpAdresse & """," & Einstellungen.NtripPort & ",0,1,0", True, "+MIPOPEN:*" & Environment.NewLine, , , strAntwort) Then
                            strBefehlText = "GET /" & Einstellungen.NtripMountPoint & " HTTP/1.0" & Environment.NewLine &
                                               "User-Agent: NTRIP Ixritra" & Environment.NewLine &
                                               "Authorization: Basic " & System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(Einstellungen.NtripBenutzername & ":" & Einstellungen.NtripPasswort)) & Environment.NewLine &
                                               "Accept: */*" & Environment.NewLine &
                                               "Connection: close" & Environment.NewLine &
                                               Environment.NewLine
                            ' Here the request waits up to 60 s for ICY 200 OK, and only that
                            ' reply marks the corrections as connected.
                            If SendWaitFor(strBefehlText, True, "ICY 200 OK", , , strAntwort) Then
                                System.Threading.Thread.Sleep(500)
                                _Echtzeitkorrekturen_verbunden = True
                                Log_Verbindung.Log("OK", False)
                                Log_Verbindung.Verbindung_Internet_Ende()
                                Return True
                            Else
                                Log_Verbindung.Log("ERROR", True)
                                _Echtzeitkorrekturen_verbunden = False
                                Return False
                            End If
                        End If
                    End If
                End If
            Else
                Log_Verbindung.Log("ERROR", True)
                Return False
            End If
        End If
        Log_Verbindung.Log("ERROR", True)
        Return False
    End Function

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property

    ''' <summary>
    ''' Hands over all buffered sentences and empties the buffer under the lock the reader thread
    ''' also takes, so each sentence is returned only once. TrimExcess releases the list's spare
    ''' capacity after the clear.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As List(Of String)

        Dim _Rückgabeliste As New List(Of String)
        SyncLock NmeaLines
            _Rückgabeliste.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Return _Rückgabeliste
    End Function

    ''' <summary>
    ''' The six KANN_ properties match the sentence types GSV, GSA, GGA, RMC, LLQ and GST that
    ''' DaisyChainBackFromModem enables on COM3.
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

    Public Overrides ReadOnly Property KANN_RMC() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_LLQ() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            Return True
        End Get
    End Property


#End Region

#Region " Treiberverwaltung "

    ''' <summary>
    ''' Disposes the port and swallows any error. The reference is kept, so Treiber_initialisiert
    ''' still reports True afterwards.
    ''' </summary>
    Public Overrides Sub Treiber_Deinitialisieren()
        Try
            If serial IsNot Nothing Then serial.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates an unconfigured port that only marks the driver as initialised; Antenne_verbinden
    ''' replaces it with a configured one.
    ''' </summary>
    Public Overrides Sub Treiber_Initialisieren()
        If serial Is Nothing Then
            serial = New SerialPort()
        End If
    End Sub

    Public Overrides ReadOnly Property Treiber_initialisiert() As Boolean
        Get
            Return serial IsNot Nothing
        End Get
    End Property

#End Region

#Region " Akkustatus "

    ''' <summary>
    ''' Unterstützt_Akkuabfrage returns True, so the result is always AkkuStatus * 4; with both
    ''' batteries at 0.75 it gives 3.
    ''' </summary>
    Public Overrides ReadOnly Property Akkuabfrage_Restdauer() As Single
        Get
            If Unterstützt_Akkuabfrage Then
                Return AkkuStatus * 4
            Else
                Return -1
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
        Get
            Return _BatteryStatus_Prüfuhrzeit
        End Get
    End Property

    ''' <summary>
    ''' Mean of the two clamped battery ratios, e.g. 0.8 and 0.4 give 0.6; a sum of zero or less
    ''' returns 0.
    ''' </summary>
    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            If Unterstützt_Akkuabfrage Then
                Dim _tmp As Double = AkkuStatus1 + AkkuStatus2
                If _tmp > 0 Then
                    Return _tmp / 2
                Else
                    Return 0
                End If
            Else
                Return -1
            End If
        End Get
    End Property

#End Region

#Region " Datenkommunikation "

    ''' <summary>
    ''' Stops the reader thread, then turns off NMEA stream9, SBF streams 1 to 5 and NMEA streams 1
    ''' and 2, and each off command must get $R:. Returns False if any step fails, with the reader
    ''' still stopped.
    ''' </summary>
    Private Function Stop_NMEA() As Boolean
        AutoReceive(False)
        If SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False) Then
            ' Endlosgeschleife beenden
            If SendWaitFor("setNMEAOutput,stream9,none,none,off", True) AndAlso
            SendWaitFor("SetSBFOutput,Stream1+Stream2+Stream3+Stream4+Stream5,none,none,off", True) AndAlso
            SendWaitFor("SetNMEAOutput, Stream1+Stream2, none, none, off", True) Then
                ' A second stop; AutoReceive ignores it because the flag is already False.
                AutoReceive(False)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Logs a masked copy of the command, with the Basic authorization token or the PIN replaced by
    ''' ***. It then clears pending output and writes the command text unchanged to the active link.
    ''' </summary>
    Private Sub WriteToDevice(ByVal cmd As String)
        Dim strLog As String = cmd
        If strLog.Contains("Authorization: Basic ") Then
            strLog = System.Text.RegularExpressions.Regex.Replace(strLog, "Authorization: Basic \S+", "Authorization: Basic ***")
        ElseIf strLog.StartsWith("AT+CPIN=") Then
            strLog = "AT+CPIN=***"
        End If
        Log_Verbindung.Sende_Befehl(strLog)
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            serial.DiscardOutBuffer()
            serial.Write(cmd)
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            Bluetooth_Flushbuffer()
            Bluetooth_sende_Daten(cmd, -1)
        End If
    End Sub

    ''' <summary>
    ''' Non-blocking: returns only the bytes already waiting, or an empty string. It reads the same
    ''' link as AutoReceive2, which is why callers stop the reader before command exchanges.
    ''' </summary>
    Private Function ReadFromDevice() As String
        Dim tmp_Read As String = ""
        If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
            Dim bytesWaiting As Int32 = serial.BytesToRead
            If bytesWaiting > 0 Then
                Dim array(bytesWaiting) As Byte
                bytesWaiting = serial.Read(array, 0, bytesWaiting)
                tmp_Read = tmp_Read + System.Text.Encoding.ASCII.GetString(array, 0, bytesWaiting)
            End If
        ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
            Dim bytesWaiting As Int32 = Schnittstelle_Bluetooth.BluetoothClient.Client.Available
            If bytesWaiting > 0 Then
                Dim array(bytesWaiting) As Byte

                bytesWaiting = Schnittstelle_Bluetooth.getBasisStream().Read(array, 0, bytesWaiting)
                tmp_Read = tmp_Read + System.Text.Encoding.ASCII.GetString(array, 0, bytesWaiting)
            End If
        End If
        Return tmp_Read
    End Function

    ''' <summary>
    ''' Request and reply helper used for every command. It appends CR unless ohneZeilenAbschluss is
    ''' set or the command already ends in LF or CR LF; e.g. "AT" goes out as "AT" &amp; CR, while
    ''' "#BBFG" &amp; vbLf is sent as it is. With Wait False it writes, returns True at once and
    ''' leaves Rückgabe untouched. With Wait True it polls every 50 ms until the collected text
    ''' contains WaitFor, then returns True with that text in Rückgabe. On timeout (WaitForTimeout
    ''' in seconds) or a dropped link it returns False and leaves Rückgabe as it was.
    ''' </summary>
    Private Function SendWaitFor(ByVal cmd As String, _
                                 ByVal Wait As Boolean, _
                                 Optional ByVal WaitFor As String = "$R:", _
                                 Optional ByVal WaitForTimeout As Int32 = 60, _
                                 Optional ByVal ohneZeilenAbschluss As Boolean = False, _
                                 Optional ByRef Rückgabe As String = "") As Boolean
        If Not ohneZeilenAbschluss AndAlso Not cmd.EndsWith(vbLf) AndAlso Not cmd.EndsWith(Environment.NewLine) Then
            cmd += Chr(13)
        End If

Check:
        WriteToDevice(cmd)
        Dim _Timer As Date
        If Wait Then
            Dim strAntwort As String = ""
            _Timer = Now
            Do Until Now.Subtract(_Timer).TotalSeconds >= WaitForTimeout
                ' A dropped link ends the wait at once, and the call returns False.
                If Not Antenne_verbunden Then
                    Exit Do
                End If

                strAntwort = strAntwort + ReadFromDevice()
                ' Both sides are lowercased and WaitFor is wrapped in '*', so the match may sit
                ' anywhere in the text so far; '*', '?' and '#' inside WaitFor act as Like
                ' patterns.
                If strAntwort.ToLower Like ("*" & WaitFor.ToLower & "*") Then
                    Rückgabe = strAntwort
                    System.Threading.Thread.Sleep(10)
                    Log_Verbindung.Empfange_Rückgabe(strAntwort)
                    Return True
                ElseIf strAntwort.Contains("$R?") Then
                    ' A "$R?" reply makes the command be written again. The collected text starts
                    ' fresh for the resend, while the timeout clock keeps running.
                    WriteToDevice(cmd)
                    strAntwort = ""
                Else
                    ' DoEvents keeps the calling thread's window messages flowing during the wait.
                    System.Threading.Thread.Sleep(50)
                    Application.DoEvents()
                End If
            Loop
            ' On timeout the partial reply is only logged.
            Log_Verbindung.Empfange_Rückgabe(strAntwort)
            Return False
        Else
            Return True
        End If
    End Function

#Region " Daisy-Chain "

    ''' <summary>
    ''' Switches the receiver to pass-through to the modem and brings the modem into AT command
    ''' mode. After stopping NMEA it rewrites the antenna offset, except while a disconnect is
    ''' running, and reroutes the ports through DC1 and DC2. It then makes up to 11 tries to get OK,
    ''' using '+++' followed by AT or using '+++AT'. After that it makes up to 11 more tries to
    ''' confirm command mode and switch echo on with ATE1. It returns True only when this second
    ''' stage succeeds.
    ''' </summary>
    Private Function DaisyChainToModem(Optional ByVal Trennen_läuft As Boolean = False) As Boolean
        Log_Verbindung.Log("DaisyChainToModem...", False)
        Stop_NMEA()

        Dim strAntwort As String
        If Not Trennen_läuft Then
            If SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False, , , , strAntwort) Then
                SendWaitFor("setAntennaOffset, MAIN, 0.0000, 0.0000, 0.0000,""APS_APS-3       NONE"", ""APS-3"", 0", True)
            End If
        End If
        Dim _Output As Boolean = False
        If SendWaitFor("SSSSSSSSSS" & Environment.NewLine, False, , , , strAntwort) Then
            If SendWaitFor("SetGPIOFunctionality, GP1, Output, none, LevelLow", True, , , , strAntwort) AndAlso
                    SendWaitFor("SetGPIOFunctionality, GP2, Output, none, LevelHigh", True) AndAlso
                    SendWaitFor("SetGPIOFunctionality, GP3, Output, none, LevelHigh", True) AndAlso
                    SendWaitFor("SetDataInOut, COM1,DC1,DC2", True) AndAlso
                    SendWaitFor("SetDataInOut, COM3,DC2,DC1", True) AndAlso
                    SendWaitFor("#PSPO,1" & vbLf & "SSSSSSSSSS" & Environment.NewLine, False) AndAlso
                    SendWaitFor("setDataInOut,COM2,DC1,DC2", True) AndAlso
                    SendWaitFor("setDataInOut,COM3,DC2,DC1", True) Then

                Dim erster_Versuch As Boolean = True
                For i As Int32 = 0 To 10
                    Dim strTMP As String = ""
                    ' '+++' is written raw, with no CR and no wait, and followed by a 1 s pause;
                    ' strTMP stays empty because nothing is read back.
                    SendWaitFor("+++", False, "", 0, True, strTMP)

                    System.Threading.Thread.Sleep(1000)
                    ' On the first try during a disconnect with an active correction stream, it
                    ' reads for up to 60 s until OK or MIPSTAT appears and logs what arrived.
                    If Trennen_läuft AndAlso _Echtzeitkorrekturen_verbunden Then
                        If erster_Versuch Then
                            Dim sw1 As New Stopwatch
                            sw1.Start()
                            Do Until strTMP.Contains("OK") OrElse strTMP.Contains("MIPSTAT")
                                strTMP = strTMP & ReadFromDevice()
                                System.Threading.Thread.Sleep(100)
                                Application.DoEvents()
                                If sw1.ElapsedMilliseconds > 60000 Then
                                    Exit Do
                                End If
                            Loop
                            sw1.Stop()
                            Log_Verbindung.Log(strTMP, False)
                            erster_Versuch = False
                        End If
                    End If

                    ' A plain AT answered with OK within 1 s means command mode is reached.
                    ' Otherwise '+++AT' is tried and must be followed by a successful ATE1.
                    If SendWaitFor("AT", True, "OK", 1, , strTMP) Then
                        _Output = True
                        Exit For
                    ElseIf SendWaitFor("+++AT", True, "OK", 1, , strTMP) Then
                        If SendWaitFor("ATE1", True, "OK", , , strAntwort) Then
                            _Output = True
                            Exit For
                        Else
                            _Output = False
                        End If
                    End If
                Next

                ' Second stage: on each of up to 11 tries, either '+++AT' or '+++' followed by AT
                ' must reach OK, and ATE1 must then succeed.
                If _Output Then
                    _Output = False
                    For i As Int32 = 0 To 10
                        If SendWaitFor("+++AT", True, "OK", 1, , strAntwort) Then
                            If SendWaitFor("ATE1", True, "OK", , , strAntwort) Then
                                _Output = True
                                Exit For
                            Else
                                _Output = False
                            End If
                        Else
                            SendWaitFor("+++", False, "", 0, True, strAntwort)
                            System.Threading.Thread.Sleep(1000)
                            If SendWaitFor("AT", True, "OK", 1, , strAntwort) Then
                                If SendWaitFor("ATE1", True, "OK", , , strAntwort) Then
                                    _Output = True
                                    Exit For
                                Else
                                    _Output = False
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Log_Verbindung.Log(If(_Output, "OK!", "ERROR"), Not _Output)
        Return _Output
    End Function

#End Region

    ''' <summary>
    ''' True when any line of the reply, after Trim, equals Suche exactly. Example: for
    ''' "AT+MIPCALL?" CR LF "+MIPCALL: 0" CR LF "OK", a Suche of "+MIPCALL: 0" matches, but that
    ''' same Suche would not match a "+MIPCALL: 0,1" line. Rückgabe is not changed.
    ''' </summary>
    Private Shared Function RückgabeGültig(ByRef Rückgabe As String, ByVal Suche As String) As Boolean
        Dim arrTMP() As String = Rückgabe.Split(Environment.NewLine)
        For Each strTMP As String In arrTMP
            If strTMP.Trim = Suche Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Mountpointliste "

    ''' <summary>
    ''' Fetches the caster's mountpoint list. It reconnects the antenna from scratch, switches to
    ''' the modem and opens only the data call with Connect_Network(True). It then requests the
    ''' source table with an unauthenticated GET / until ENDSOURCETABLE arrives and parses it with
    ''' NTRIP_Sourcetable_ermittle_Mountpoints. Afterwards it tears the connection down and
    ''' disconnects the antenna. Any failure leaves the returned list empty.
    ''' </summary>
    Public Overrides Function Mountpointliste_ermitteln() As List(Of String)
        Log_Verbindung.Mountpointliste_Start()
        Einstellungen.Laden()
        Dim _Output As New List(Of String)
        If Me.Antenne_verbunden Then
            Antenne_trennen(False)
        End If
        WarteDialogAnzeigen(ParentForm, 10, Mountpointliste_ermitteln_Text_frmProgress, "Bitte warten...", False, False)

        ' Full connect: nur_Geräteverbindung_initialisieren is False, so the battery query and the
        ' correction connection also run before the lookup.
        Antenne_verbinden(False)
        WarteDialogPerformStep(1)
        AutoReceive(False)
        Stop_NMEA()
        WarteDialogPerformStep(1)

        If DaisyChainToModem(False) Then
            WarteDialogPerformStep(1)
            If Connect_Network(True) Then
                Dim strAntwort As String
                WarteDialogPerformStep(1)

                Select Case _Modem
                    Case mögliche_Modems.G24_Motorola
                        ' Uses the source-table caster address and port from the settings, which
                        ' are separate from the correction caster values.
                        If SendWaitFor("AT+MIPODM=1,8000,""" & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse & """," & Einstellungen.Mountpointliste_ermitteln_NtripPort & ",0", True, "+MIPODM:*" & Environment.NewLine) Then

                            WarteDialogPerformStep(1)
                            strAntwort = ""
                            ' ohneZeilenAbschluss is True, so no CR follows the closing blank
                            ' line; the wait lasts up to 60 s for ENDSOURCETABLE.
                            If SendWaitFor("GET / HTTP/1.0" & Environment.NewLine & _
                                           "User-Agent: NTRIP Ixritra" & Environment.NewLine & _
                                           "Accept: */*" & Environment.NewLine & _
                                           "Connection: close" & Environment.NewLine & _
                                           Environment.NewLine, True, "ENDSOURCETABLE", , True, strAntwort) Then
                                _Output = NTRIP_Sourcetable_ermittle_Mountpoints(strAntwort)
                                WarteDialogPerformStep(1)
                            End If
                        End If
                        ' For the default modem only the data call is ended here; the other
                        ' variant below goes through Echtzeitkorrekturen_trennen_intern, which
                        ' closes the socket first.
                        Disconnect_Internet()
                    Case mögliche_Modems.H24_Telit
                        If SendWaitFor("AT+MIPOPEN=1,1,8000,""" & Einstellungen.Mountpointliste_ermitteln_NtripIpAdresse & """," & Einstellungen.Mountpointliste_ermitteln_NtripPort & ",0,1,1", True, "+MIPOPEN:*" & Environment.NewLine) Then
                            WarteDialogPerformStep(1)
                            Dim strAntwort2 As String = ""
                            If SendWaitFor("GET / HTTP/1.0" & Environment.NewLine & _
                                           "User-Agent: NTRIP Ixritra" & Environment.NewLine & _
                                           "Accept: */*" & Environment.NewLine & _
                                           "Connection: close" & Environment.NewLine & _
                                           Environment.NewLine, True, "ENDSOURCETABLE", , True, strAntwort2) Then
                                _Output = NTRIP_Sourcetable_ermittle_Mountpoints(strAntwort2)
                                WarteDialogPerformStep(1)
                            End If
                        End If
                        Echtzeitkorrekturen_trennen_intern(True)

                End Select

                WarteDialogPerformStep(1)

            End If

        End If
        WarteDialogPerformStep(1)
        ' Attempted even after a failed lookup, so the receiver is switched back to NMEA mode
        ' before the antenna is disconnected.
        DaisyChainBackFromModem(False)
        WarteDialogPerformStep(1)
        Antenne_trennen(False)
        WarteDialogPerformStep(1)
        WarteDialogSchließen()
        Log_Verbindung.Mountpointliste_Ende()
        Return _Output
    End Function

#End Region

#Region " Verbindungstest "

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
    ''' Starts a fresh connection log, connects the antenna fully and disconnects again. For an
    ''' internet profile it waits 5 s and treats a non-empty mountpoint list as proof that the data
    ''' connection works. A phone profile is tested only up to the antenna connection. The collected
    ''' log is shown at the end in every case.
    ''' </summary>
    Public Overrides Sub Verbindungstest()
        If Antenne_verbunden Then
            Antenne_trennen(False)
        End If

        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()
        Antenne_verbinden(False)
        If Antenne_verbunden Then
            Antenne_trennen(False)
            If Einstellungen.Verbindungsart = RTK_Profil.mögliche_Profilarten.Internet Then

                System.Threading.Thread.Sleep(5000)

                If Mountpointliste_ermitteln().Count > 0 Then
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung OK", False)
                Else
                    Log_Verbindung.Log("Antennenverbindung OK", False)
                    Log_Verbindung.Log("Internetverbindung fehlgeschlagen!", True)
                End If
                If Antenne_verbunden Then
                    Antenne_trennen(False)
                End If
            End If
        End If
        Log_Verbindung.Log_anzeigen()
    End Sub

#End Region

#Region " Höhenoffset "

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

#End Region

#Region " Signalstärke "

    ''' <summary>
    ''' -1 until Connect_Network gets a valid AT+CSQ reading; each run of Connect_Network resets it
    ''' to -1 first.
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

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the port only on the first call made with disposing True. disposedValue is set
        ' in every case, so any later call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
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

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
