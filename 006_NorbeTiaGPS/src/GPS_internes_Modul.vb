' Reads NMEA sentences from a receiver on a local serial port, choosing the port name and baud
' rate from the detected device type. Antenne_verbinden tears down any earlier session, opens the
' port and starts a background thread. That thread polls the port, cuts the text into complete
' sentences, keeps the supported ones in the shared _NmeaLines list and sets the KANN_ flags for
' the sentence types seen. Hole_NMEA_Daten drains that list under the same lock the reader uses.
' Antenne_trennen stops the reader by clearing _lesen and joining the thread before the port is
' closed. Real-time corrections are not offered.
Option Explicit On
Option Infer Off
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports System.IO.Ports
Imports System.Threading

Public Class GPS_internes_Modul
    Inherits GPS_Antenne_Basis

    Private Const MilliSecondsWait As Integer = 50

    Protected Overridable ReadOnly Property mit_Korrekturdaten As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property Schnittstelle_konfigurierbar As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property NTRIP_Verbindung_konfigurierbar As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The port name depends on the device type. The first group and any unlisted type use COM2,
    ''' the second group uses COM4, and the Windows_X86 type reads it from the settings through
    ''' X86_COM_Port.
    ''' </summary>
    Private ReadOnly Property COM_Port As String
        Get
            Select Case Platforminfo.Platforminfo.Gerätetyp
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_I,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_II_HSPA,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Explorer_II
                    Return "COM2"
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_II_Alrinor,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Explorer_Alrinor
                    Return "COM4"
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Windows_X86
                    Return X86_COM_Port
                Case Else
                    Return "COM2"
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Normalizes the configured value. A bare number such as "6" becomes "COM6", and a value
    ''' starting with COM in any case, such as "com6 ", becomes "COM6". Anything else, for example "
    ''' COM6" with a leading blank, falls back to COM5.
    ''' </summary>
    Private Shared ReadOnly Property X86_COM_Port As String
        Get
            Dim iniString As String = ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.internes_GPS_COM_Port)

            If IsNumeric(iniString) Then
                Return "COM" & CInt(iniString)
            Else
                If iniString.ToUpper.StartsWith("COM") Then
                    Return iniString.ToUpper.Trim()
                Else
                    Return "COM5"
                End If


            End If
        End Get
    End Property


    Public Overrides ReadOnly Property hat_eigenen_Verbindungseinstellungen_Dialog As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' This dialog only informs the user. On Windows_X86 it shows the port as resolved by
    ''' X86_COM_Port; on every other type it shows a note that nothing can be set.
    ''' </summary>
    Public Overrides Sub Verbindungseinstellungen_anzeigen(ParentWindowHandle As IntPtr)
        Select Case Platforminfo.Platforminfo.Gerätetyp
            Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Windows_X86
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen(
                    "Aktuell eingestellter COM-Port: " & Environment.NewLine & Environment.NewLine &
                    X86_COM_Port & Environment.NewLine & Environment.NewLine &
                    "Bei Bedarf können Sie einen anderen COM-Port in der GEOINT.INI eintragen, z.B." & Environment.NewLine & Environment.NewLine &
                    "internes_GPS_COM_Port = COM6")
            Case Else
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Für das interne GPS-Modul sind bei diesem Gerät keine Einstellungen verfügbar.")
        End Select

    End Sub

    ''' <summary>
    ''' Explorer II runs at 4800 and the Alrinor-based devices at 115200. Every other type, listed or
    ''' not, uses 9600.
    ''' </summary>
    Private Shared ReadOnly Property Baudrate As Integer
        Get
            Select Case Platforminfo.Platforminfo.Gerätetyp
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_I,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_II_HSPA
                    Return 9600
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Explorer_II
                    Return 4800
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_II_Alrinor,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Explorer_Alrinor
                    Return 115200
                Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Controller_I,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Controller_II,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_250,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_480_Black,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_480_Sand,
                     Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Windows_X86
                    Return 9600
                Case Else
                    Return 9600
            End Select

        End Get
    End Property

    ''' <summary>
    ''' The reader thread is stopped before the port is touched. The port is closed and disposed
    ''' only for the three listed device types, while the connected flag is cleared for every type.
    ''' The optional flag is not read.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional nur_Geräteverbindung_trennen As Boolean = False)
        AutoReceive(False)

        Select Case Platforminfo.Platforminfo.Gerätetyp
            Case Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_I,
                 Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Ranger_II_HSPA,
                 Platforminfo.Platforminfo.mögliche_Gerätetypen.NorbeTia_Windows_X86
                If Not _Schnittstelle_seriell Is Nothing Then
                    _Schnittstelle_seriell.Schließen()
                    _Schnittstelle_seriell.SerialPort.Dispose()
                End If
        End Select
        _Antenne_verbunden = False

    End Sub
    Private _Schnittstelle_seriell As Schnittstelle_Seriell
    Private _Antenne_verbunden As Boolean = False

    ''' <summary>
    ''' Starts from a fresh state through Antenne_trennen, then opens a new port object with the
    ''' device-dependent name and rate. The reader thread starts only if the port opened, so a False
    ''' result leaves no reader running.
    ''' </summary>
    Public Overrides Function Antenne_verbinden(Optional nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Antenne_trennen()
        _Schnittstelle_seriell = New Schnittstelle_Seriell
        If _Schnittstelle_seriell.Öffnen(COM_Port, Baudrate, Parity.None, 8, StopBits.One, Handshake.None, True) Then
            _Antenne_verbunden = True
        End If

        If _Antenne_verbunden Then
            AutoReceive(True)
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Filled by the reader thread and drained by Hole_NMEA_Daten; every access locks the list
    ''' itself.
    ''' </summary>
    Private _NmeaLines As New List(Of String)
    ''' <summary>
    ''' Stop signal checked by the reader loop on each pass and by its steps in between.
    ''' </summary>
    Private _lesen As Boolean = True
    ''' <summary>
    ''' Keeps the most recently started reader so that AutoReceive(False) can join it.
    ''' </summary>
    Private _Lesethread As Thread

    ''' <summary>
    ''' True starts a background reader. False clears _lesen, waits until the reader has ended,
    ''' then drops all lines not yet collected.
    ''' </summary>
    Private Sub AutoReceive(Status As Boolean)
        Try
            ' _lesen is set before the thread starts, so the new loop sees True on its first
            ' check.
            _lesen = Status

            If Status Then
                Dim t As New Thread(AddressOf AutoReceive2)
                t.IsBackground = True
                t.Start()
                _Lesethread = t
            Else
                ' Join has no timeout, so it waits out the reader's current sleep of up to 200 ms
                ' and any read in progress.
                If _Lesethread IsNot Nothing Then _Lesethread.Join()
                ' Lines the reader queued but no caller fetched are discarded, so a later connect
                ' does not deliver them.
                SyncLock _NmeaLines
                    _NmeaLines.Clear()
                    _NmeaLines.TrimExcess()
                End SyncLock
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends fresh text to the carried-over Antwort, extracts complete sentences and keeps the
    ''' unfinished tail in Antwort for the next pass.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim Antwort As String = ""
        While _lesen

            Try
                Antwort = Antwort & Lese()

                If _lesen Then
                    Dim tempLines As String = ""
                    ' GetNmeaString is applied again until its output stops changing. With
                    ' "$GPGGA,...*71", CRLF, "$GPGS", the first call queues the GGA sentence and
                    ' returns "$GPGS". The second call finds a single piece and returns it
                    ' unchanged, which ends the loop.
                    Do While tempLines <> Antwort
                        tempLines = Antwort
                        Antwort = GetNmeaString(Antwort)
                    Loop
                End If


                ' The shorter sleep after a stop request lets the loop end, and the joining thread
                ' resume, sooner.
                If _lesen Then
                    Thread.Sleep(200)
                Else
                    Thread.Sleep(100)
                End If

            Catch ex As Exception
                ' Any error other than a thread abort ends the loop by clearing _lesen and is
                ' logged. The port stays open until Antenne_trennen runs.
                If Not TypeOf ex Is Threading.ThreadAbortException Then
                    _lesen = False
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!")
                End If
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Returns only bytes already waiting, or an empty string when there are none; a failed read
    ''' marks the antenna as not connected and is passed on to the caller. Bytes outside ASCII
    ''' decode as "?".
    ''' </summary>
    Private Function Lese() As String
        Lese = String.Empty

        Try
            Dim Anzahl As Integer = _Schnittstelle_seriell.SerialPort.BytesToRead

            If Anzahl > 0 Then
                Dim ByteStream(0 To Anzahl) As Byte
                ' Only BytesToRead bytes are requested, and Read may deliver fewer, so the count
                ' it returns is what gets decoded.
                _Schnittstelle_seriell.SerialPort.ReadTimeout = 200

                ' $GPGGA,202943.000,5234.5518,N,01344.3850,E,1,07,1.8,29.0,M,42.8,M,,0000*71
                Anzahl = _Schnittstelle_seriell.SerialPort.Read(ByteStream, 0, Anzahl)
                Lese &= System.Text.Encoding.ASCII.GetString(ByteStream, 0, Anzahl)
            End If
        Catch ex As Exception
            ' With a debugger attached, execution stops here first. Then the antenna is marked as
            ' not connected and the exception goes up to AutoReceive2, which ends the reader.
            If Debugger.IsAttached Then
                Debugger.Break()
            End If
            _Antenne_verbunden = False
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Queues every complete supported sentence from the buffered text and returns the remainder
    ''' for the next pass.
    ''' </summary>
    Private Function GetNmeaString(strNMEA As String) As String
        '$GNGSV,4,3,14,31,78,069,9,05,66,118,41,13,65,039,,01,44,312,22*7A
        '$GNGGA,070758.000,3150.7693487,N,1170.4938279,E,4,24,0.97,16.5627,M,-23.0303,M,1.0,0666*57
        '$GNRMC,070757.000,A,3150.7707614,N,1170.4936561,E,0.18,64.11,240115,,,R*7D
        '$GNGLL,3150.7707614,N,1170.4936561,E,070757.000,A,R*76
        '$GNGSA,A,3,05,13,27,31,,,,,,,,,1.41,0.97,1.02*20
        '$GNGGA,070758.000,3150.7691171,N,1170.4939587,E,4,24,0.97,16.5284,M,-23.0303,M,1.0,0666*50
        Dim NmeaBeginn As Integer = strNMEA.IndexOf("$")
        ' Without any "$" no sentence can start, so the whole text is dropped; otherwise
        ' everything before the first "$" is discarded.
        If NmeaBeginn < 0 Then Return String.Empty
        strNMEA = strNMEA.Substring(NmeaBeginn)
        ' Pieces are split on Environment.NewLine, which is CRLF on Windows; a lone CR or LF stays
        ' inside a piece.
        Dim NmeaLines() As String = Split(strNMEA, Environment.NewLine)
        ' With only one piece there is no line break yet, so the text is returned unchanged to
        ' wait for more data.
        If NmeaLines.Length > 1 Then

            Dim EndSuchindex As Integer = -1
            For suchindex As Integer = 0 To NmeaLines.Length - 1
                ' A piece counts as complete when it is longer than 10 characters, begins with "$"
                ' and has "*" three characters from the end, as in "...*71".
                If NmeaLines(suchindex).Length > 10 AndAlso
                    NmeaLines(suchindex).StartsWith("$") AndAlso
                    NmeaLines(suchindex).Substring(NmeaLines(suchindex).Length - 3, 1) = "*" Then

                    'test auf g
                    If NmeaLines(suchindex).StartsWith("$G") Then
                        ' Complete sentences are queued only if they start with "$G" and contain
                        ' GSV, GGQ, GGA, GSA or GST; an RMC or GLL sentence, for example, is
                        ' skipped. Contains searches the whole sentence, not just the type field.
                        If Not NmeaLines(suchindex).Contains("GSV") AndAlso
                           Not NmeaLines(suchindex).Contains("GGQ") AndAlso
                           Not NmeaLines(suchindex).Contains("GGA") AndAlso
                           Not NmeaLines(suchindex).Contains("GSA") AndAlso
                           Not NmeaLines(suchindex).Contains("GST") Then
                            GoTo Continue_With_loop
                        End If

                        SyncLock _NmeaLines
                            _NmeaLines.Add(NmeaLines(suchindex).Replace(Environment.NewLine, String.Empty))
                        End SyncLock

                    End If
Continue_With_loop:
                    ' Tracks the last complete sentence, whether it was queued or skipped, so
                    ' skipped sentences are consumed too.
                    EndSuchindex = suchindex
                End If
            Next

            ' The whole queue is rescanned on every call. Characters 4 to 6, such as "GGA" in
            ' "$GNGGA", set the matching flag, and no flag is cleared anywhere in this class.
            SyncLock _NmeaLines
            For Each Zeile As String In _NmeaLines
                If Zeile.Length > 6 Then
                    If Zeile.Substring(3, 3).StartsWith("GGQ") Then
                        _KANN_GGQ = True
                    ElseIf Zeile.Substring(3, 3).StartsWith("GGA") Then
                        _KANN_GGA = True
                    ElseIf Zeile.Substring(3, 3).StartsWith("GSV") Then
                        _KANN_GSV = True
                    ElseIf Zeile.Substring(3, 3).StartsWith("GSA") Then
                        _KANN_GSA = True
                    ElseIf Zeile.Substring(3, 3).StartsWith("GST") Then
                        _KANN_GST = True
                    End If
                End If
            Next
            End SyncLock

            ' When a complete sentence was found, only the pieces after the last one are kept,
            ' joined without separators. If that sentence was the final piece, the result is
            ' empty. If none was found, the text from the first "$" is returned whole.
            If EndSuchindex <> -1 Then
                strNMEA = String.Empty
                Try
                    If EndSuchindex <> NmeaLines.Length - 1 Then
                        For Index As Integer = EndSuchindex + 1 To NmeaLines.Length - 1
                            strNMEA &= NmeaLines(Index)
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


    Public Overrides ReadOnly Property Antenne_verbunden As Boolean
        Get
            Return _Antenne_verbunden
        End Get
    End Property

    Public Overrides ReadOnly Property Antennentyp As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.INTERNES_GPS_MODUL
        End Get
    End Property

    Public Overrides Function Echtzeitkorrekturen_unterstützt() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' These correction members do nothing, in line with Echtzeitkorrekturen_unterstützt returning
    ''' False.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()

    End Sub

    Public Overrides Sub Echtzeitkorrekturen_verbinden()

    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Copies all queued sentences and empties the queue in one locked step. Each sentence is
    ''' therefore returned once, and none the reader adds in the meantime is lost.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As List(Of String)
        Hole_NMEA_Daten = New List(Of String)

        SyncLock _NmeaLines
            Hole_NMEA_Daten.AddRange(_NmeaLines)

            _NmeaLines.Clear()
            _NmeaLines.TrimExcess()
        End SyncLock

    End Function
    ''' <summary>
    ''' All flags start False. GetNmeaString sets those for GGQ, GGA, GSV, GSA and GST once a
    ''' sentence of that type is queued.
    ''' </summary>
    Private _KANN_GSV As Boolean
    Private _KANN_GSA As Boolean
    Private _KANN_GGA As Boolean
    Private _KANN_GGQ As Boolean
    Private _KANN_RMC As Boolean
    Private _KANN_LLQ As Boolean
    Private _KANN_GST As Boolean

    Public Overrides ReadOnly Property KANN_GSV As Boolean
        Get
            Return _KANN_GSV
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSA As Boolean
        Get
            Return _KANN_GSA
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GGA As Boolean
        Get
            Return _KANN_GGA
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GGQ As Boolean
        Get
            Return _KANN_GGQ
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_RMC As Boolean
        Get
            Return _KANN_RMC
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_LLQ As Boolean
        Get
            Return _KANN_LLQ
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST As Boolean
        Get
            Return _KANN_GST
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten As Boolean
        Get
            Return True
        End Get
    End Property
    Private Sub Sende_aktuelle_Korrekturdaten()

    End Sub

End Class
