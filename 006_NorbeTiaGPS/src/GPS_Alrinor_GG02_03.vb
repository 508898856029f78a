' Connects a GNSS receiver through an external survey engine object and reads its NMEA output from
' a fixed serial port. Treiber_Initialisieren creates and starts the engine. Antenne_verbinden
' then connects to or searches for the device, starts logging and opens the port, and
' Hole_NMEA_Daten polls that port and cuts the text into lines. The engine reference and the
' partial-line buffer _NMEA_Rest are shared across these calls, and disconnecting closes the port
' before the device. Capability values are constants rather than detected from the data.
Option Explicit On
Option Infer Off
Imports NorbeTia.Basis
Imports NorbeTia.Schnittstellen
Imports System.IO.Ports

''' <summary>
''' Driver for the Alrinor antenna through the Zeno GNSS survey engine. Once the device is connected,
''' NMEA sentences are read from COM9 at 9600 baud.
''' </summary>
Public Class GPS_Alrinor_GG02_03
    Inherits GPS_Antenne_Basis

    ''' <summary>
    ''' Nothing until Treiber_Initialisieren succeeds and reset to Nothing when it fails;
    ''' Treiber_Deinitialisieren shuts the engine down but keeps the reference.
    ''' </summary>
    Private _SurveyEngine As ALRINOR.Zeno.GNSS.GNSSSurveyEngine
    ''' <summary>
    ''' Backs Treiber_initialisiert and is cleared by Treiber_Deinitialisieren even when Shutdown
    ''' throws.
    ''' </summary>
    Private _SurveyEngine_verbunden As Boolean

    Public Overrides ReadOnly Property Antennentyp As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.ALRINOR_GG02_03
        End Get
    End Property

    ''' <summary>
    ''' These capability values are fixed for this receiver, unlike the internal module class, which
    ''' sets them from the sentences it receives.
    ''' </summary>
    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren As Boolean
        Get
            Return False
        End Get
    End Property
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

    Public Overrides ReadOnly Property KANN_GGQ As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_RMC As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_LLQ As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property KANN_INET_und_RTK_Einstellungen_selbst_verwalten As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property Unterstützt_Verbindungstest As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property TRIMBLE_TPSDK_Treiber As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Sub Verbindungstest()
        'funktioniert nicht
    End Sub

    ''' <summary>
    ''' The port is closed before the device is disconnected. An exception in either step is
    ''' swallowed, and one thrown while closing the port skips the disconnect. The optional flag is
    ''' not read.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional nur_Geräteverbindung_trennen As Boolean = False)
        Try
            Schnittstelle_Schließen()

            If _SurveyEngine IsNot Nothing Then
                _SurveyEngine.Device.Disconnect()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Function Antenne_verbinden(Optional nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean
        ' The initialization check and call go through the shared global antenna object, not
        ' through Me.
        If Not Globale_Objekte.GPS_Antenne.Treiber_initialisiert Then Globale_Objekte.GPS_Antenne.Treiber_Initialisieren()

        Antenne_verbinden = False
        ' Without an engine the result stays False.
        If _SurveyEngine IsNot Nothing Then
            Dim AntennenSuche As Boolean
            ' At most two attempts are made: Connect first, then SearchAntenna if the device is
            ' still unconnected. Exceptions from either are ignored and only IsConnected decides.
            ' For example, Connect fails, so AntennenSuche becomes True, SearchAntenna runs, the
            ' device is still not connected, and the loop exits with False.
            Do
                If AntennenSuche Then
                    Try
                        _SurveyEngine.SearchAntenna()
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        _SurveyEngine.Device.Connect()
                    Catch ex As Exception
                    End Try
                End If

                If _SurveyEngine.Device.IsConnected() Then
                    Antenne_verbinden = True
                    Exit Do
                Else
                    If AntennenSuche Then
                        Exit Do
                    Else
                        AntennenSuche = True
                    End If
                End If
            Loop

            If Antenne_verbinden Then

                ' NMEA logging is started before COM9 is opened. The return value is False if
                ' COM9 cannot be opened.
                CType(_SurveyEngine.Device, ALRINOR.Zeno.GNSS.NMEA.INMEAMessagingSystem).StartLogging()

                Antenne_verbinden = Schnittstelle_Öffnen()
            End If
        End If
    End Function

    ''' <summary>
    ''' Needs both a connected device and a non-empty device name, and both operands of And are
    ''' evaluated. With no engine, or when the check throws, the getter ends without Return and
    ''' yields False, the Boolean default.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden As Boolean
        Get
            Try
                If _SurveyEngine IsNot Nothing Then
                    Return _SurveyEngine.Device.IsConnected() And _SurveyEngine.Device.Name <> ""
                End If

            Catch ex As Exception
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Corrections are handled by the engine itself, cast to its real-time corrections interface,
    ''' and any error is swallowed.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()
        Try

            If _SurveyEngine IsNot Nothing Then
                CType(_SurveyEngine, ALRINOR.Zeno.GNSS.Realtime.IGNSSRealtimeCorrections).Disconnect()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Corrections are connected only while Antenne_verbunden is True. Errors are swallowed, so
    ''' Echtzeitkorrekturen_verbunden is the only way to see whether the connection worked.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_verbinden()
        Try
            If Not Globale_Objekte.GPS_Antenne.Treiber_initialisiert Then
                Globale_Objekte.GPS_Antenne.Treiber_Initialisieren()
            End If

            If Antenne_verbunden Then
                CType(_SurveyEngine, ALRINOR.Zeno.GNSS.Realtime.IGNSSRealtimeCorrections).Connect()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden As Boolean
        Get
            ' AndAlso keeps the cast and IsConnected from running when no engine exists.
            Return _SurveyEngine IsNot Nothing AndAlso CType(_SurveyEngine, ALRINOR.Zeno.GNSS.Realtime.IGNSSRealtimeCorrections).IsConnected()
        End Get
    End Property

    Public Overrides Sub Treiber_Deinitialisieren()
        Try
            If _SurveyEngine IsNot Nothing Then
                _SurveyEngine.Shutdown()
            End If
        Catch ex As Exception

        End Try

        ' The flag is cleared even if Shutdown threw; _SurveyEngine keeps its reference.
        _SurveyEngine_verbunden = False
    End Sub
    Public Overrides Sub Treiber_Initialisieren()
        Try
            ' _SurveyEngine is cleared again if Startup throws. Only _SurveyEngine_verbunden
            ' records success.
            _SurveyEngine = New ALRINOR.Zeno.GNSS.GNSSSurveyEngineClass()
            _SurveyEngine.Startup()
            _SurveyEngine_verbunden = True
        Catch ex As Exception
            ' A failed Startup still gets a Shutdown attempt, and errors from that attempt are
            ' ignored.
            Try
                If _SurveyEngine IsNot Nothing Then _SurveyEngine.Shutdown()
            Catch ex2 As Exception
            End Try
            _SurveyEngine = Nothing
        End Try


    End Sub

    Public Overrides ReadOnly Property Treiber_initialisiert As Boolean
        Get
            Return _SurveyEngine_verbunden
        End Get
    End Property
    Public Overrides Sub Verbindungseinstellungen_anzeigen(ParentWindowHandle As System.IntPtr)
        If Not Globale_Objekte.GPS_Antenne.Treiber_initialisiert Then
            Globale_Objekte.GPS_Antenne.Treiber_Initialisieren()
        End If
        ' Opens the engine's own settings dialog, owned by the given window handle.
        CType(_SurveyEngine, ALRINOR.Zeno.ISurveyEngineUI).ShowSettingsDialog(ParentWindowHandle)
    End Sub
    Private _serielle_Schnittstelle As New Schnittstelle_Seriell
    ''' <summary>
    ''' Holds the unterminated tail from the previous Hole_NMEA_Daten call and is emptied whenever
    ''' the port is opened.
    ''' </summary>
    Private _NMEA_Rest As String = ""

    Public Overrides Function Hole_NMEA_Daten() As System.Collections.Generic.List(Of String)

        Dim myList As New List(Of String)

        Dim dataBuffer As String = ""
        _serielle_Schnittstelle.Empfange_Daten(dataBuffer, -1, 200)

        ' When nothing arrives, the stored rest is left untouched for a later call.
        If Not dataBuffer Is Nothing AndAlso dataBuffer <> "" Then
            ' Lines are split on CR, LF or CRLF and empty pieces are skipped. The piece after the
            ' last line break is incomplete and is carried over to the next call.
            dataBuffer = _NMEA_Rest & dataBuffer
            ' Example: rest "$GPG" plus new text "GA,...*71", CRLF, "$GPR" gives the pieces
            ' "$GPGGA,...*71" and "$GPR". The first is returned and "$GPR" becomes the new rest.
            ' Input that ends in a line break leaves an empty rest.
            Dim nmealines() As String = Split(dataBuffer.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr), vbCr)
            _NMEA_Rest = nmealines(nmealines.Length - 1)
            For index As Integer = 0 To nmealines.Length - 2
                If nmealines(index) <> "" Then myList.Add(nmealines(index))
            Next
        End If

        Return myList
    End Function

    Private Function Schnittstelle_Öffnen() As Boolean
        ' A missing port object is recreated. The old rest is dropped so it cannot be joined to
        ' data from a new session.
        If _serielle_Schnittstelle Is Nothing Then _serielle_Schnittstelle = New Schnittstelle_Seriell
        _NMEA_Rest = ""

        Return _serielle_Schnittstelle.Öffnen("COM9", 9600, Parity.None, 8, StopBits.One, Handshake.None, False)
    End Function

    Private Sub Schnittstelle_Schließen()
        If _serielle_Schnittstelle IsNot Nothing Then
            _serielle_Schnittstelle.Schließen()
        End If
    End Sub

    ''' <summary>
    ''' Signalstärke is fixed at -1 and Höhenoffset at 0, independent of the device.
    ''' </summary>
    Public Overrides ReadOnly Property Signalstärke As Single
        Get
            Return -1
        End Get
    End Property

    Public Overrides ReadOnly Property Mountpointliste_unterstützt As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset As Double
        Get
            Return 0
        End Get
    End Property
End Class
