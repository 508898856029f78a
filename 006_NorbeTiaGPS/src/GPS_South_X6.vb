' Drives a GNSS receiver on a Windows CE device. A background thread reads NMEA text from a fixed
' serial port, splits it into complete checksummed sentences and queues them for Hole_NMEA_Daten.
' NTRIP correction data arriving over a GPRS link is written to a second serial port. Connecting
' opens the receiver port, waits for a GGA fix and only then logs in to the caster, since on one
' device type each GGA sentence is also sent to the caster. The sentence queue is shared with
' callers under a lock, and the reader thread is stopped whenever another method reads the port
' directly. A tilt sensor is opened as a device handle and polled through DeviceIoControl, at most
' once per 100 ms.
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis
Imports System.Threading
Imports System.IO.Ports
Imports System.Text
Imports System.Windows.Forms
Imports WebClassLib
Imports System.Runtime.InteropServices
Imports OpenNETCF.Win32

Public Class GPS_South_X6
    Inherits GPS_Antenne_Basis

    Const MilliSecondsWait As Integer = 50

    ''' <summary>
    ''' Receiver port (COM5), read both by the background thread and, while that thread is stopped,
    ''' by Echtzeitkorrekturen_verbinden.
    ''' </summary>
    Private _Schnittstelle_seriell As Schnittstelle_Seriell
    ''' <summary>
    ''' Second port (COM4) that receives the raw NTRIP correction bytes. It is created on first use
    ''' and reopened on each correction connect.
    ''' </summary>
    Private _Schnittstelle_seriell_GPRS As Schnittstelle_Seriell

    Private _Antenne_verbunden As Boolean = False

    ''' <summary>
    ''' Complete sentences waiting for Hole_NMEA_Daten. Every access, from the reader thread or from
    ''' callers, locks on this list itself.
    ''' </summary>
    Private _NmeaLines As New List(Of String)
    ''' <summary>
    ''' Keeps the reader loop in AutoReceive2 alive. It starts True, so Antenne_verbinden starts no
    ''' thread of its own unless something has set it False.
    ''' </summary>
    Private _lesen As Boolean = True

    ''' <summary>
    ''' Set to True the first time a matching sentence is seen and never reset, so a receiver that
    ''' sent GSV or GST once keeps reporting support.
    ''' </summary>
    Private _KANN_GSV As Boolean = False
    Private _KANN_GST As Boolean = False

    Private _Echtzeitkorrekturen_verbunden As Boolean = False
    Private WithEvents GprsConnect As GPRSConnect
    Private WithEvents gpsNtrip As GpsNtripLib
    ''' <summary>
    ''' Tilt angles in degrees. They stay NaN until Libelle_aktualisieren has taken its first
    ''' reading.
    ''' </summary>
    Private _Libelle_Winkel_X As Double = Double.NaN
    Private _Libelle_Winkel_Y As Double = Double.NaN

    <DllImport("SDK_API.dll", EntryPoint:="GPSPowerOff")> _
    Public Shared Function GPSPowerOff() As Boolean
    End Function

    <DllImport("SDK_API.dll", EntryPoint:="GPSPowerOn")> _
    Public Shared Function GPSPowerOn() As Boolean
    End Function

    <DllImport("SDK_API.dll", EntryPoint:="GPSPowerState")> _
    Public Shared Function GPSPowerState() As Boolean
    End Function

    Private Const FILE_ANY_ACCESS As UInt32 = &H0
    Private Const METHOD_BUFFERED As UInt32 = &H0
    Private Const FILE_DEVICE_HAL As UInt32 = &H101

    Private Declare Function CreateFile Lib "coredll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFLagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer

    Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Boolean

    Private Declare Function DeviceIoControl Lib "coredll.dll" (ByVal hDevice As Integer, ByVal dwIoControlCode As Integer, ByVal lpInBuffer() As Byte, ByVal nInBufferSize As Integer, ByVal lpOutBuffer() As Integer, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As Integer) As Integer

    ''' <summary>
    ''' Shared by all instances, so opening or closing the sensor through one instance affects every
    ''' other instance.
    ''' </summary>
    Private Shared _LibelleHandle As IntPtr
    Private Shared _LibelleOffen As Boolean
    ''' <summary>
    ''' Ticks of the last sensor read. Zero means no read has happened yet.
    ''' </summary>
    Private _LibelleZeitStempel As Long = 0

    ''' <summary>
    ''' Fixed port and speed: the receiver is always opened at COM5, 57600 baud, 8N1.
    ''' </summary>
    Private ReadOnly Property COM_Port() As String
        Get
            Return "COM5"
        End Get
    End Property

    Private ReadOnly Property Baudrate() As Integer
        Get
            Return 57600
        End Get
    End Property

    ''' <summary>
    ''' Stops the reader before the ports are closed, so Lese never touches a disposed port. After
    ''' closing, the receiver is powered on again if it reports being off.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        AutoReceive(False)
        If Not _Schnittstelle_seriell Is Nothing Then
            Call Echtzeitkorrekturen_trennen()

            If Not _Schnittstelle_seriell_GPRS Is Nothing Then
                Call _Schnittstelle_seriell_GPRS.Schließen()
                Call _Schnittstelle_seriell_GPRS.SerialPort.Dispose()
            End If

            Call _Schnittstelle_seriell.Schließen()
            Call _Schnittstelle_seriell.SerialPort.Dispose()
            If Not GPSPowerState() Then
                Call GPSPowerOn()
            End If
        End If

        Libelle_deinitialisieren()
        _Antenne_verbunden = False
    End Sub

    ''' <summary>
    ''' Any previous connection is torn down first, so calling this twice does not leave a second
    ''' reader thread or an open port behind.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Antenne_trennen()

        _Schnittstelle_seriell = New Schnittstelle_Seriell
        If _Schnittstelle_seriell.Öffnen(COM_Port, Baudrate, Parity.None, 8, StopBits.One, Handshake.None, True) Then
            _Antenne_verbunden = True
        End If

        If _Antenne_verbunden Then
            ' Echtzeitkorrekturen_verbinden always ends by restarting the reader, so _lesen is
            ' normally True afterwards and the next line does nothing.
            Call Echtzeitkorrekturen_verbinden()
            If Not _lesen Then AutoReceive(True)
            Libelle_initialisieren()
            Return True
        Else
            Return False
        End If
    End Function

#Region "Auto Receive"
    ''' <summary>
    ''' True starts a new background reader thread. False ends the loop at its next check, waits
    ''' briefly and discards any sentences that were queued but not yet fetched.
    ''' </summary>
    Private Sub AutoReceive(ByVal Status As Boolean)
        Try
            _lesen = Status
            If Status Then
                Dim tt As New Threading.Thread(AddressOf AutoReceive2)
                tt.IsBackground = True
                tt.Start()
            Else
                System.Threading.Thread.Sleep(100)
                SyncLock _NmeaLines
                    _NmeaLines.Clear()
                    _NmeaLines.TrimExcess()
                End SyncLock
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends each chunk read from the port to a carry-over buffer and feeds the buffer to
    ''' GetNmeaString until the result stops changing, so one pass can hold several sentences. Any
    ''' error other than a thread abort ends the loop and is logged. Reading then stays off until
    ''' AutoReceive(True) is called again.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim bufferNMEA As String = ""
        While _lesen
            Try
                bufferNMEA &= Lese()
                If _lesen Then
                    Dim vorher As String = ""
                    While vorher <> bufferNMEA
                        vorher = bufferNMEA
                        bufferNMEA = GetNmeaString(bufferNMEA)

                    End While
                End If

                If _lesen Then
                    System.Threading.Thread.Sleep(200)
                Else
                    System.Threading.Thread.Sleep(100)
                End If
            Catch eEx As Exception
                If TypeOf eEx Is System.Threading.ThreadAbortException Then

                Else
                    _lesen = False
                    Funktionen.Fehler_Log_Datei_schreiben(eEx, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While

    End Sub

    ''' <summary>
    ''' Returns whatever is already buffered on the port as ASCII text, or an empty string when
    ''' nothing is waiting or the read fails. It never waits for data that has not arrived.
    ''' </summary>
    Private Function Lese() As String

        Dim returnNMEA As String = String.Empty
        Try

            Dim bytesAvailable As Integer = _Schnittstelle_seriell.SerialPort.BytesToRead
            If bytesAvailable > 0 Then
                Dim readBytes(bytesAvailable) As Byte
                _Schnittstelle_seriell.SerialPort.ReadTimeout = 200
                bytesAvailable = _Schnittstelle_seriell.SerialPort.Read(readBytes, 0, bytesAvailable)
                returnNMEA &= Encoding.ASCII.GetString(readBytes, 0, bytesAvailable)
            End If
        Catch ex As Exception

        End Try

        Return returnNMEA
    End Function

    ''' <summary>
    ''' Queues the complete sentences found in the buffer and returns the unfinished tail. A piece
    ''' is complete when it is longer than 10 characters, starts with "$" and has "*" three
    ''' characters from its end (the "*hh" checksum). Only GPG, GNG and GLG sentences are queued,
    ''' but any complete piece moves the cut point. Example: "xx$GPGGA,...*4F" + newline + "$GPGS"
    ''' queues the GGA line and returns "$GPGS". With no newline, or no complete piece, the text
    ''' from the first "$" comes back unchanged, which ends the caller's loop.
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        Dim iIndex As Integer = strNMEA.IndexOf("$")


        ' Text without any "$" cannot hold a sentence start, so it is dropped entirely.
        If iIndex < 0 Then Return String.Empty

        strNMEA = strNMEA.Substring(iIndex)

        Dim arr() As String = Split(strNMEA, Environment.NewLine)
        If arr.Length > 1 Then
            Dim iLastFullLine As Integer = -1
            For i As Integer = 0 To arr.Length - 1
                If arr(i).Length > 10 Then
                    If arr(i).StartsWith("$") Then
                        If arr(i).Substring(arr(i).Length - 3, 1) = "*" Then
                            ' Complete sentences from other talkers, such as $GPR..., are skipped
                            ' here but still count as the last complete line below.
                            If arr(i).StartsWith("$GPG") OrElse arr(i).StartsWith("$GNG") OrElse arr(i).StartsWith("$GLG") Then
                                'Gst ist für Stonex wichtig für die Frage nach Antennenhöhenabzug!! - Antennen mit Schrägmessung!!
                                If arr(i).Contains("GST") Then
                                    _KANN_GST = True
                                ElseIf arr(i).Contains("GLGSV") Then
                                    _KANN_GSV = True
                                ElseIf arr(i).Contains("GPGSV") Then
                                    _KANN_GSV = True
                                End If
                                SyncLock _NmeaLines
                                    Dim tmpStrNMEA As String = arr(i).Replace(Environment.NewLine, String.Empty)
                                    _NmeaLines.Add(tmpStrNMEA)
                                    If tmpStrNMEA.Contains("GGA,") Then
                                        ' SendGGA runs while the queue lock is held, so a slow
                                        ' caster send also delays Hole_NMEA_Daten.
                                        Call SendGGA(tmpStrNMEA)
                                    End If
                                End SyncLock
                            End If
                            iLastFullLine = i
                        End If
                    End If
                End If
            Next
            ' Only the pieces after the last complete sentence are kept, joined without line
            ' breaks. Incomplete fragments before that point are discarded.
            If iLastFullLine <> -1 Then
                strNMEA = String.Empty
                Try
                    If iLastFullLine <> arr.Length - 1 Then
                        For i As Integer = iLastFullLine + 1 To arr.Length - 1
                            strNMEA &= arr(i)
                        Next
                    End If
                Catch ex As Exception
                    If Debugger.IsAttached Then
                        Debugger.Break()
                    End If
                End Try
            End If
        End If

        Return strNMEA

    End Function

#End Region
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            Return _Antenne_verbunden
        End Get
    End Property
    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get

        End Get
    End Property

    ''' <summary>
    ''' Logs out of the caster and closes the correction port but keeps its object, so the next
    ''' connect can reopen it.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        Call NTRIP_Logout()
        If Not _Schnittstelle_seriell_GPRS Is Nothing Then
            Call _Schnittstelle_seriell_GPRS.Schließen()
        End If
        _Echtzeitkorrekturen_verbunden = False
    End Sub

    ''' <summary>
    ''' Has three phases: wait up to 120 s for a GGA fix, open COM4 and log in, then wait up to 30 s
    ''' for the caster to report CONNECTED. The wait dialog can cancel the first and third phases.
    ''' Each failure shows a message and leaves _Echtzeitkorrekturen_verbunden False.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        _Echtzeitkorrekturen_verbunden = False
        Call Funktionen.WarteDialogAnzeigen(ParentForm, 2, "ermittle GPS-Position...", "Bitte warten...", False, True)
        Dim st As New Stopwatch
        st.Start()
        Dim bHatPosition As Boolean = False
        Dim bufferNMEA As String = String.Empty
        ' The background reader is stopped so this loop is the only consumer of the receiver port
        ' while it looks for a fix.
        Call AutoReceive(False)
        While st.ElapsedMilliseconds < 120 * 1000
            Try

                bufferNMEA &= Me.Lese
                Dim arrNMEA() As String = bufferNMEA.Split(Environment.NewLine)

                If arrNMEA.Length > 0 Then
                    ' Lines are scanned from newest to oldest. Only the latest GGA line is
                    ' evaluated, and if it has no position the buffer is emptied so old text is
                    ' not checked again.
                    For i As Integer = arrNMEA.Length - 1 To 0 Step -1
                        Dim strNMEA As String = arrNMEA(i)
                        If strNMEA.Contains("GGA,") AndAlso strNMEA.Contains("*") Then
                            Dim gpsDatensatz As New GPS_Datensatz(strNMEA, True)
                            If gpsDatensatz.Datensatz_ok Then
                                Dim strBreite As String = gpsDatensatz.Daten_GGA.Breite.Trim
                                If strBreite <> "" Then
                                    ' A latitude that is empty or "0" counts as no fix, and
                                    ' waiting continues.
                                    If strBreite <> "0" Then
                                        bHatPosition = True
                                        Exit While
                                    End If
                                End If
                            End If
                            bufferNMEA = String.Empty
                            Exit For
                        End If
                    Next i
                End If
            Catch ex As Exception
                Dim t As String = ""
            End Try

            Threading.Thread.Sleep(250)
            Application.DoEvents()
            If Funktionen.WarteDialogAbgebrochen Then Exit While
        End While
        st.Stop()
        ' The reader is restarted here even when no fix was found, so data keeps flowing after an
        ' early exit.
        Call AutoReceive(True)

        If Not bHatPosition Then
            Call Funktionen.WarteDialogSchließen()
            Application.DoEvents()
            If Funktionen.WarteDialogAbgebrochen Then
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Aufbau der Korrekturdatenverbindung wurde abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Exit Sub
            Else
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Es konnte keine GPS-Position innerhalb des Zeitlimits ermittelt werden!" & Environment.NewLine & Environment.NewLine & _
                                            "Bitte stellen Sie sicher, dass das GPS-Modul eingeschaltet ist und möglichst uneingeschränkte Sicht besteht.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
                Exit Sub
            End If
        End If

        Call Funktionen.WarteDialogPerformStep(1)

        If Not _Schnittstelle_seriell_GPRS Is Nothing Then
            Call _Schnittstelle_seriell_GPRS.Schließen()
        Else
            _Schnittstelle_seriell_GPRS = New Schnittstelle_Seriell
        End If

        ' The open result is not checked. If COM4 fails to open, correction bytes cannot be
        ' written and the handler below throws when data arrives.
        _Schnittstelle_seriell_GPRS.Öffnen("COM4", Baudrate, Parity.None, 8, StopBits.One, Handshake.None, True)
        Call Me.NTRIP_Login()

        'Neues Device muss sich am NTRIP-Caster anmelden.
        st.Reset()
        st.Start()
        ' CONNECTED is set asynchronously by gpsNtrip_GpsNtripStateChanged. This loop only polls
        ' the flag every 250 ms and keeps the UI pumping meanwhile.
        While st.ElapsedMilliseconds < 30 * 1000
            If Me.Echtzeitkorrekturen_verbunden Then
                Exit While
            End If

            Thread.Sleep(250)
            Application.DoEvents()
            If Funktionen.WarteDialogAbgebrochen Then
                Exit While
            End If
        End While
        st.Stop()

        If Not Me.Echtzeitkorrekturen_verbunden Then
            If Funktionen.WarteDialogAbgebrochen Then
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Aufbau der Korrekturdatenverbindung wurde abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
            Else
                Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die Korrekturdatenverbindung konnte noch nicht aufgebaut werden!" & Environment.NewLine & Environment.NewLine & _
                                              "Bitte warten Sie ggf. noch einen Moment oder überprüfen die eingestellten NTRIP-Zugangsdaten.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
            End If
        End If

        Call Funktionen.WarteDialogPerformStep(1)
        Call Funktionen.WarteDialogSchließen()
    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return _Echtzeitkorrekturen_verbunden
        End Get
    End Property

#Region "NTRIP"

    ''' <summary>
    ''' Creates the GPRS connection and the NTRIP client once and reuses them. GPRS is dialled only
    ''' when it is not already connected.
    ''' </summary>
    Private Sub InitGpsNtrip()

        If Me.GprsConnect Is Nothing Then
            Me.GprsConnect = New GPRSConnect
        End If

        If Not Me.GprsConnect.IsConnect Then
            Me.GprsConnect.Connect()
        End If

        If Me.gpsNtrip Is Nothing Then
            gpsNtrip = New GpsNtripLib
        End If

    End Sub


    ''' <summary>
    ''' Copies each correction block from the caster unchanged to COM4. It assumes that port was
    ''' opened by Echtzeitkorrekturen_verbinden.
    ''' </summary>
    Private Sub gpsNtrip_GpsNtripDataReceived(ByVal buffer() As Byte) Handles gpsNtrip.GpsNtripDataReceived
        Me._Schnittstelle_seriell_GPRS.SerialPort.Write(buffer, 0, buffer.Length)

    End Sub

    Private Sub gpsNtrip_GpsNtripStateChanged(ByVal ntripState As GPS_NTRIP_STATE) Handles gpsNtrip.GpsNtripStateChanged

        Select Case ntripState
            Case GPS_NTRIP_STATE.CONNECTED
                _Echtzeitkorrekturen_verbunden = True
            ' States not listed here leave the flag unchanged.
            Case GPS_NTRIP_STATE.MOUNTPOINT_ERR, GPS_NTRIP_STATE.LOGOUT, GPS_NTRIP_STATE.SOURCE_TABLE, GPS_NTRIP_STATE.DISCONNECT
                _Echtzeitkorrekturen_verbunden = False
        End Select
    End Sub


    ''' <summary>
    ''' Reloads the stored settings before every login, so changed credentials apply without
    ''' restarting. Integer.Parse throws if the stored port is not a number.
    ''' </summary>
    Private Sub NTRIP_Login()

        Call Me.InitGpsNtrip()
        Call Einstellungen.Laden()

        gpsNtrip.gpsNtripInfo.IPstring = Einstellungen.NtripIpAdresse
        gpsNtrip.gpsNtripInfo.Portname = Integer.Parse(Einstellungen.NtripPort)
        gpsNtrip.gpsNtripInfo.Username = Einstellungen.NtripBenutzername
        gpsNtrip.gpsNtripInfo.Password = Einstellungen.NtripPasswort
        gpsNtrip.gpsNtripInfo.SelectedPoint = Einstellungen.NtripMountPoint

        gpsNtrip.SendGetLogin()

    End Sub

    Private Sub NTRIP_Logout()

        If Me.gpsNtrip Is Nothing Then
            Exit Sub
        End If
        gpsNtrip.DisConnect()
    End Sub

#Region "Send GGA Message"

    ''' <summary>
    ''' Sends the receiver's position to the caster only on device type GNSSA20. On every other
    ''' device the GGA is just queued locally.
    ''' </summary>
    Private Sub SendGGA(ByVal GGA As String)
        Select Case Platforminfo.Platforminfo.Gerätetyp
            Case Platforminfo.Platforminfo.mögliche_Gerätetypen.GNSSA20
                If Not gpsNtrip Is Nothing Then
                    gpsNtrip.SendMsg(GGA & Environment.NewLine)
                End If
            Case Else
        End Select
    End Sub

#End Region

#End Region


    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.051R
        End Get
    End Property

    ''' <summary>
    ''' Hands over a snapshot and clears the queue under one lock, so each sentence is returned
    ''' exactly once and none added meanwhile is lost.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)
        Dim tmpNMEADaten As New List(Of String)
        SyncLock _NmeaLines
            tmpNMEADaten.AddRange(_NmeaLines)
            _NmeaLines.Clear()
            _NmeaLines.TrimExcess()
        End SyncLock
        Return tmpNMEADaten
    End Function

    Public Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            Return _KANN_GSV
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            Return _KANN_GST
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Libelle() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Libelle_Winkel_X() As Double
        Get
            Call Libelle_aktualisieren()
            Return _Libelle_Winkel_X
        End Get
    End Property

    Public Overrides ReadOnly Property Libelle_Winkel_Y() As Double
        Get
            Call Libelle_aktualisieren()
            Return _Libelle_Winkel_Y
        End Get
    End Property

    ''' <summary>
    ''' Packs an I/O control code as device type, access, function and method bits. Example:
    ''' FILE_DEVICE_HAL (0x101) with function 3002 gives 0x01010000 Or (3002 &lt;&lt; 2 = 0x2EE8) =
    ''' 0x01012EE8.
    ''' </summary>
    Private Shared Function CTL_CODE(ByVal DeviceType As UInt32, ByVal [Function] As UInt32, ByVal Method As UInt32, ByVal Access As UInt32) As UInt32
        Return DeviceType << 16 Or Access << 14 Or [Function] << 2 Or Method
    End Function

    ''' <summary>
    ''' Opens the sensor device with OPEN_EXISTING (3) and sends two bufferless control codes before
    ''' any reading. Their results are not checked, and _LibelleOffen is set even if the open
    ''' failed.
    ''' </summary>
    Private Sub Libelle_initialisieren()
        Dim dev As String = "SEN1:"
        _LibelleHandle = CType(CreateFile(dev, 0, 0, 0, 3, 0, 0), IntPtr)

        Dim tmpInt2 As Integer = Nothing
        Call DeviceIoControl(CInt(_LibelleHandle), CInt(CTL_CODE(FILE_DEVICE_HAL, 3006, METHOD_BUFFERED, FILE_ANY_ACCESS)), Nothing, 0, Nothing, 0, tmpInt2, 0)

        Dim tmpInt22 As Integer = Nothing
        Call DeviceIoControl(CInt(_LibelleHandle), CInt(CTL_CODE(FILE_DEVICE_HAL, 3016, METHOD_BUFFERED, FILE_ANY_ACCESS)), Nothing, 0, Nothing, 0, tmpInt22, 0)

        _LibelleOffen = True
    End Sub

    ''' <summary>
    ''' Closes the shared handle only when it was opened, so repeated disconnects do not close it
    ''' twice.
    ''' </summary>
    Private Sub Libelle_deinitialisieren()
        If _LibelleOffen Then
            Call CloseHandle(_LibelleHandle)
        End If
        _LibelleOffen = False
    End Sub

    ''' <summary>
    ''' Throttles reads to one per 100 ms. The very first call only records the time, so the angles
    ''' stay NaN until a later call at least 100 ms after it.
    ''' </summary>
    Private Sub Libelle_aktualisieren()

        If _LibelleZeitStempel = 0 Then
            _LibelleZeitStempel = Now.Ticks
            Exit Sub
        End If

        Dim span As New TimeSpan(Now.Ticks - _LibelleZeitStempel)
        If Not span.TotalMilliseconds >= 100 Then Exit Sub
        _LibelleZeitStempel = Now.Ticks

        Dim buffer(2) As Double
        buffer(0) = 1
        buffer(1) = 1
        buffer(2) = 1

        ' Ten integers are reserved for the reply, but only the first three are used by
        ' Libellenwerte_Auswerten.
        Dim data(9) As Integer

        Dim tmpInt23 As Integer = Nothing
        Call DeviceIoControl(CInt(_LibelleHandle), CInt(CTL_CODE(FILE_DEVICE_HAL, 3002, METHOD_BUFFERED, FILE_ANY_ACCESS)), Nothing, 0, data, 0, tmpInt23, 0)

        Call Libellenwerte_Auswerten(data, buffer, 0)
        ' Scales both angles by 0.8, and Y is also negated and shifted by 30. Example: buffer =
        ' (30, 0) gives X = 24 and Y = (0 + 30) * 0.8 = 24.
        _Libelle_Winkel_X = buffer(0) * 0.8R
        _Libelle_Winkel_Y = (buffer(1) * -1 + 30) * 0.8R
    End Sub

    ''' <summary>
    ''' Treats data(0..2) as a 3-axis vector and takes each horizontal component's arcsine against
    ''' its length, with X and Y swapped. Example: (0, 500, 866) has length ≈ 1000, so buffer(0) =
    ''' asin(0.5) = 30° and buffer(1) = 0°. buffer(2) holds the sign of data(2). An all-zero vector
    ''' makes both angles NaN, and the returned value is always 0.
    ''' </summary>
    Private Shared Function Libellenwerte_Auswerten(ByVal data() As Integer, ByRef buffer() As Double, ByVal flag As Byte) As Integer
        Dim result As Double
        Dim Vektorlaenge As Double = Math.Sqrt(data(0) * data(0) + data(1) * data(1) + data(2) * data(2))
        Dim Winkel_Y As Double = Math.Asin(data(1) / Vektorlaenge)
        Dim Winkel_X As Double = Math.Asin(data(0) / Vektorlaenge)
        Dim Tausch As Double = Winkel_Y
        Winkel_Y = Winkel_X
        Winkel_X = Tausch
        buffer(0) = Winkel_X * 180 / Math.PI
        buffer(1) = Winkel_Y * 180 / Math.PI
        If data(2) <= 0 Then
            buffer(2) = -1
        Else
            buffer(2) = 1
        End If
        Return CInt(result)
    End Function

End Class
