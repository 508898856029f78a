' Reads NMEA output from a GNSS receiver over a serial port or Bluetooth on a background thread
' and buffers selected sentences for the caller. Antenne_verbinden first tears down any previous
' link, then opens the connection and starts AutoReceive. AutoReceive's thread loops Lese to
' append incoming text and GetNmeaString to cut complete sentences off the front. Complete $G
' sentences of type GSV, GGQ, GGA, GSA or GST go into _NmeaLines under a lock and set the matching
' KANN_ flag, and Hole_NMEA_Daten drains them. Antenne_trennen stops and joins the reader before
' closing the link.
Imports System
Imports System.ComponentModel
Imports System.Threading
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Basis


''' <summary>
''' Achträgliche binden eines GPS_Sensors an ein externes Tool 
''' </summary>
''' <remarks></remarks>
Public Class GPS_externes_Tool
    Inherits GPS_Antenne_Basis

#Region "Instanzvariablen"

    ' Zeit zwischen Abfragen
    Private Const MilliSecondsWait As Integer = 50

    ' Schnittstellen
    Private _Schnittstelle_seriell As Schnittstelle_Seriell

    ' Verbindungsstatus
    Private _Antenne_verbunden As Boolean = False

    ' Empfangene NMEA-Zeilen
    Private _NmeaLines As New List(Of String)

    'lesen
    Private _lesen As Boolean = True

    ' Lesethread
    Private _LeseThread As Thread

    ' Empfangene NMEA-Formate
    Private _KANN_GSV As Boolean
    Private _KANN_GSA As Boolean
    Private _KANN_GGA As Boolean
    Private _KANN_GGQ As Boolean
    Private _KANN_RMC As Boolean
    Private _KANN_LLQ As Boolean
    Private _KANN_GST As Boolean

#End Region ' Instanzvariablen

#Region "Properties"

    Protected Overridable ReadOnly Property mit_Korrekturdaten As Boolean
        Get
            Return False
        End Get
    End Property

    '----------------------------------------------
    Public Overrides ReadOnly Property Buttonbezeichnung_Antenne_verbinden() As String
        Get
            'wenn serielle Schnittstelle verwendet wird
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Return COMPort & " öffnen"
            End If

            Return MyBase.Buttonbezeichnung_Antenne_verbinden
        End Get
    End Property
    Public Overrides ReadOnly Property Buttonbezeichnung_Antenne_trennen() As String
        Get
            'wenn serielle Schnittstelle verwendet wird
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                Return COMPort & " schließen"
            End If

            Return MyBase.Buttonbezeichnung_Antenne_trennen
        End Get
    End Property

    Public Overrides ReadOnly Property Schnittstelle_konfigurierbar As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property NTRIP_Verbindung_konfigurierbar As Boolean
        Get
            Return False
        End Get
    End Property


#End Region

    '----------------------------------------------
    'Baudrate
    Private Shared ReadOnly Property Baudrate() As Integer
        Get
            ' Fixed rate for every serial open; together with no parity, 8 data bits, one stop bit
            ' and no handshake it gives a 115200 8N1 link.
            Return 115200
        End Get
    End Property

    ''' <summary>
    ''' Stops and joins the reader thread before closing, so Lese is not reading a port that is
    ''' being disposed; the connected flag is cleared last, whatever the connection type.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)
        'automatisches Lesen beenden
        AutoReceive(False)

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                If Not _Schnittstelle_seriell Is Nothing Then
                    _Schnittstelle_seriell.Schließen()

                    _Schnittstelle_seriell.SerialPort.Dispose()
                End If

            Case mögliche_Verbindungsarten.Bluetooth
                'Bluetooth-Verbindung schließen
                Bluetooth_Verbindung_Schließen()

        End Select

        _Antenne_verbunden = False
    End Sub

    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        Antenne_trennen()

        _Schnittstelle_seriell = New Schnittstelle_Seriell

        Select Case Verbindungsart
            Case mögliche_Verbindungsarten.serielle_Schnittstelle
                'Schnittstelle öffnen
                _Antenne_verbunden = _
                    _Schnittstelle_seriell.Öffnen( _
                    COMPort, _
                    Baudrate, _
                    IO.Ports.Parity.None, _
                    8, _
                    IO.Ports.StopBits.One, _
                    IO.Ports.Handshake.None, _
                    True)

            Case mögliche_Verbindungsarten.Bluetooth
                'Bluetooth-Verbindung öffnen
                _Antenne_verbunden = Bluetooth_Verbindung_Öffnen("")

        End Select

        ' The reader thread starts only after a successful open; on failure the method returns
        ' False.
        If _Antenne_verbunden Then
            AutoReceive(True)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True starts a new background reader thread, which does not keep the process alive. False
    ''' clears _lesen, waits for the thread to leave its loop (skipped when called on that thread
    ''' itself, which would wait on itself), then empties the buffer. Exceptions here are swallowed.
    ''' </summary>
    Private Sub AutoReceive(ByVal Status As Boolean)

        Try
            _lesen = Status

            If Status = True Then
                'Laufendes Datum einlesen
                Dim TH As New System.Threading.Thread(AddressOf AutoReceive2)
                TH.IsBackground = True
                _LeseThread = TH
                TH.Start()

            Else
                'warten bis der Prozess ausgelaufen ist
                If _LeseThread IsNot Nothing AndAlso _LeseThread IsNot Thread.CurrentThread Then _LeseThread.Join()

                ' Cleared after the join so that no sentence from the old connection is left for
                ' Hole_NMEA_Daten.
                SyncLock _NmeaLines
                    _NmeaLines.Clear()
                    _NmeaLines.TrimExcess()

                End SyncLock
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reader loop: strDATA carries an unfinished sentence over to the next pass, each pass appends
    ''' newly read text to it, and complete sentences are then trimmed from its front.
    ''' </summary>
    Private Sub AutoReceive2()
        Dim strDATA As String = ""

        While _lesen

            Try
                'Neu gesendete Daten an evt. noch aktive Daten anfügen
                strDATA += Lese()

                ' Rechecked because another thread may have cleared _lesen while Lese was running.
                If _lesen Then

                    '... parsen
                    Dim strDATA2 As String
                    ' Repeats until the output stops changing. Example: "xx$GPGGA,…*47", newline,
                    ' "$GPG" first becomes "$GPG" and the GGA line is stored; the next pass
                    ' returns "$GPG" unchanged, which ends the loop.
                    Do
                        strDATA2 = strDATA
                        strDATA = GetNmeaString(strDATA)
                    Loop While strDATA2 <> strDATA
                End If


                If _lesen Then
                    'nach einem Lesevorgang 200ms warten
                    Thread.Sleep(200)
                Else
                    ' falls gestoppt: kurz warten
                    Thread.Sleep(100)
                End If

            Catch ex As Exception
                ' Any other error ends reading for good and is logged; within this class only
                ' Antenne_verbinden starts reading again.
                If Not TypeOf ex Is ThreadAbortException Then
                    ' bei jedem Fehler anhalten
                    _lesen = False

                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung der Antennendaten!", False)
                End If
            End Try
        End While

    End Sub
    ''' <summary>
    ''' Returns an empty string when no bytes are waiting; a failed read marks the antenna as
    ''' not connected and is passed on to the caller.
    ''' </summary>
    Private Function Lese() As String
        Dim result As String = String.Empty
        Try
            If Verbindungsart = mögliche_Verbindungsarten.serielle_Schnittstelle Then
                ' Reads only what is already buffered, so this call does not wait for new data.
                Dim AnzahlBytes As Integer = _Schnittstelle_seriell.SerialPort.BytesToRead

                If AnzahlBytes <= 0 Then Exit Try

                ' VB array bounds are inclusive, so the buffer has AnzahlBytes + 1 slots; only the
                ' Gelesen bytes actually read are decoded.
                Dim bytBuff(AnzahlBytes) As Byte
                _Schnittstelle_seriell.SerialPort.ReadTimeout = 200
                Dim Gelesen As Integer = _Schnittstelle_seriell.SerialPort.Read(bytBuff, 0, AnzahlBytes)
                result += System.Text.Encoding.ASCII.GetString(bytBuff, 0, Gelesen)

            ElseIf Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                Dim sw As New Stopwatch
                sw.Start()

                ' Drains the Bluetooth stream while data keeps arriving, capped at about 100 ms
                ' per call so a continuous stream cannot hold up the reader loop.
                While Schnittstelle_Bluetooth.getBasisStream.DataAvailable AndAlso sw.ElapsedMilliseconds < 100
                    Dim AnzahlBytes As Integer = Schnittstelle_Bluetooth.BluetoothClient.Client.Available

                    If AnzahlBytes > 0 Then
                        Dim bytBuff(AnzahlBytes) As Byte
                        AnzahlBytes = Schnittstelle_Bluetooth.getBasisStream.Read(bytBuff, 0, AnzahlBytes)
                        result += System.Text.Encoding.ASCII.GetString(bytBuff, 0, AnzahlBytes)
                    End If
                End While
            End If

        Catch ex As Exception
            ' Rethrown after the antenna is marked disconnected, so AutoReceive2 logs the error
            ' and stops reading.
            If Debugger.IsAttached Then Debugger.Break()
            _Antenne_verbunden = False
            Throw
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Stores the complete sentences in strNMEA and returns the text left after the last complete
    ''' one, for the next read to extend. Text without "$" yields empty, and text without a complete
    ''' sentence comes back from its first "$" on.
    ''' </summary>
    Private Function GetNmeaString(ByVal strNMEA As String) As String
        Dim Zähler As Integer = -1

        Dim NMEA_Codes() As String

        Dim i As Integer

        'alle NMEA-Zeilen einzeln einlesen

        '-------------------------------------------------------------------------------
        ' Prüfen ob überhaupp NMEA-Daten empfangen wurden -- Einige GPS-Sensoren 
        ' (z.B. Ublox) senden am Anfang der Datenübertragung zuerst kaputte Daten, 
        ' die sich nicht als NMEA-Daten darstellen
        '-------------------------------------------------------------------------------
        Zähler = strNMEA.IndexOf("$")
        ' Nothing before a "$" can belong to a sentence, so a buffer without one is dropped
        ' entirely.
        If Zähler < 0 Then
            'es wurden keine Nmea-Daten empfangen
            Return String.Empty
        End If

        'werden tote Daten ausgeblendet
        strNMEA = strNMEA.Substring(Zähler)

        NMEA_Codes = Split(strNMEA, System.Environment.NewLine)
        ' With no line break yet, the only sentence may still be arriving, so it is kept whole for
        ' the next pass.
        If NMEA_Codes.Length <= 1 Then Return strNMEA

        Zähler = -1
        For i = 0 To NMEA_Codes.Length - 1
            ' A line counts as complete if it is longer than ten characters, starts with "$" and
            ' has "*" third from the end, before the two checksum digits, e.g. "…*47". Every such
            ' line advances Zähler, so non-$G sentences are discarded as well.
            If NMEA_Codes(i).Length > 10 AndAlso NMEA_Codes(i).StartsWith("$") AndAlso NMEA_Codes(i).Substring(NMEA_Codes(i).Length - 3, 1) = "*" Then
                ' Only talker IDs starting with G pass, e.g. $GP, $GN, $GL or $GA, and only if the
                ' line contains one of the five type codes.
                If NMEA_Codes(i).StartsWith("$G") Then
                    'GIDs-Sensoren verwenden NMEA-Daten im Lowlevelformat und senden bei Bedarf Glonass- und Galileo-Daten mit den entsprechenden NMEA-Datenelementartion ID's $GL und $GA
                    If NMEA_Codes(i).Contains("GSV") OrElse NMEA_Codes(i).Contains("GGQ") OrElse NMEA_Codes(i).Contains("GGA") OrElse NMEA_Codes(i).Contains("GSA") OrElse NMEA_Codes(i).Contains("GST") Then
                        SyncLock _NmeaLines
                            _NmeaLines.Add(NMEA_Codes(i).Replace(System.Environment.NewLine, String.Empty))
                        End SyncLock
                    End If
                End If

                Zähler = i
            End If
        Next


        ' Rescans everything still buffered, so a flag is set by the first call that sees its
        ' type; the flags are never reset, not even on disconnect.
        SyncLock _NmeaLines
            For Each strZeile As String In _NmeaLines
                If strZeile.Length > 6 Then
                    ' Characters 3 to 5 hold the sentence type after "$" and the two-letter talker
                    ' ID, e.g. "$GNGGA" gives "GGA".
                    If strZeile.Substring(3, 3).StartsWith("GGQ") Then
                        _KANN_GGQ = True

                    ElseIf strZeile.Substring(3, 3).StartsWith("GGA") Then
                        _KANN_GGA = True

                    ElseIf strZeile.Substring(3, 3).StartsWith("GSV") Then
                        _KANN_GSV = True

                    ElseIf strZeile.Substring(3, 3).StartsWith("GSA") Then
                        _KANN_GSA = True

                    ElseIf strZeile.Substring(3, 3).StartsWith("GST") Then
                        _KANN_GST = True

                    End If
                End If
            Next
        End SyncLock


        ' Wenn ein Datensatz gefunden wurde und es nicht der Letzte Datensatz ist, 
        ' alle vorher bis einschließlich diesen Datensatz löschen.

        If Zähler <> -1 Then
            ' leeren String vorbereiten
            strNMEA = String.Empty

            ' Keeps only the parts after the last complete sentence, joined without line breaks;
            ' if that sentence was the final part, the result stays empty.
            Try
                ' Wenn letzter Datensatz ist, String leer lassen
                If Zähler <> NMEA_Codes.Length - 1 Then

                    ' Alles vorher löschen bis einschließlich gefundenen Datensatz
                    For i = Zähler + 1 To NMEA_Codes.Length - 1
                        strNMEA = strNMEA & NMEA_Codes(i)
                    Next
                End If

            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try
        End If

        Return strNMEA

    End Function

    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            Return _Antenne_verbunden
        End Get
    End Property


    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.EXTERNES_TOOL
        End Get
    End Property

    ''' <summary>
    ''' Corrections are reported as unsupported and never connected, and the connect and disconnect
    ''' calls do nothing in this class.
    ''' </summary>
    Public Overrides Function Echtzeitkorrekturen_unterstützt() As Boolean
        Return False
    End Function

    Public Overrides Sub Echtzeitkorrekturen_trennen()
    End Sub

    Public Overrides Sub Echtzeitkorrekturen_verbinden()
    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Zero here; subclasses such as GPS_Emlid_Reach_RS2 override it with their own height offset.
    ''' </summary>
    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Copies and empties the buffer in one locked step, so each sentence is returned once and none
    ''' added meanwhile is lost.
    ''' </summary>
    Public Overrides Function Hole_NMEA_Daten() As List(Of String)
        Dim lst As New List(Of String)

        SyncLock _NmeaLines
            lst.AddRange(_NmeaLines)
            _NmeaLines.Clear()
            _NmeaLines.TrimExcess()
        End SyncLock

        Return lst
    End Function

    ''' <summary>
    ''' True once a GSV sentence has been stored since this instance was created.
    ''' </summary>
    Public Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            'wurde GSV als Text empfangent
            Return _KANN_GSV
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            'wurde GSA als Text empfangent
            Return _KANN_GSA
        End Get
    End Property
    '-----------------------------------------------------
    Public Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            'wurde GGA als Text empfangent
            Return _KANN_GGA
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_GGQ() As Boolean
        Get
            'wurde GGQ als Text empfangent
            Return _KANN_GGQ
        End Get
    End Property

    ''' <summary>
    ''' Stays False here, because GetNmeaString stores and flags only GGQ, GGA, GSV, GSA and GST
    ''' sentences; the same holds for KANN_LLQ.
    ''' </summary>
    Public Overrides ReadOnly Property KANN_RMC() As Boolean
        Get
            'wurde RMC als Text empfangent
            Return _KANN_RMC
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_LLQ() As Boolean
        Get
            'wurde LLQ als Text empfangent
            Return _KANN_LLQ
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            'wurde GST als Text empfangent
            Return _KANN_GST
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren As Boolean
        Get
            Return True
        End Get
    End Property


End Class
