' Connects to a Trimble GNSS receiver through the Trimble SSI interfaces, optionally starts an
' NTRIP correction survey, and turns the receiver's latest observations into NMEA sentences for
' the base class. Antenne_verbinden runs the steps in a fixed order:
' Treiber_und_Verbindung_initialisieren creates the sensor and connection settings,
' Verbindung_öffnen uses them, then come the battery read, Echtzeitkorrekturen_verbinden and the
' start of positioning and satellite streaming. Two event handlers store the newest observations
' and satellites under separate locks. Hole_NMEA_Daten regenerates sentences at most once per
' second through NMEA_Messages_erzeugen and drains the shared NmeaLines buffer. Antenne_trennen
' undoes these steps in reverse order.
Imports Trimble.Ssi
Imports Trimble.Ssi.Connection
Imports Trimble.Ssi.Interfaces
Imports Trimble.Ssi.Interfaces.Gnss
Imports System.Threading
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Trimble.Ssi.Interfaces.Gnss.Positioning
Imports Trimble.Ssi.Interfaces.Gnss.Satellites
Imports Trimble.Ssi.Interfaces.Gnss.Rtk

''' <summary>
''' Anbindung des Trimble GPS über dessen TPSDK.
''' </summary>
Public MustInherit Class GPS_Trimble_TPSDK
    Inherits GPS_Antenne_Basis

#Region "Lokale Variablen"

    ''' <summary>
    ''' Sensor handle returned by Funktionen_Trimble_TPSDK.CreateSensor; it stays Nothing until
    ''' initialisation succeeds, and the connection, battery, RTK and property calls all go through
    ''' it.
    ''' </summary>
    Private _Sensor As ISensor
    ''' <summary>
    ''' Driver handed to CreateSensor alongside the sensor; Verbindung_schließen disposes it and
    ''' sets it to Nothing, unless its display name marks it as a mock driver.
    ''' </summary>
    Private _Driver As IDriver
    Private _myConnectionType As ConnectionType
    ''' <summary>
    ''' Filled by ConnectionSettings_initialisieren and read later by Verbindung_öffnen, which is
    ''' why the two steps must run in that order.
    ''' </summary>
    Private _myConnectionSettings As ConnectionSettings
    ''' <summary>
    ''' Path passed to CreateSensor on every initialisation; derived classes can set it before
    ''' connecting.
    ''' </summary>
    Protected GNSS_DLL_Pfad As String = String.Empty

    Private _Positioning As Interfaces.Gnss.Positioning.ISsiPositioning
    Private _Satellites As Interfaces.Gnss.Satellites.ISsiSatellites
    ''' <summary>
    ''' Last battery percentage that Akkuabfrage accepted; it reads 0 until the first read that
    ''' returns zero or more.
    ''' </summary>
    Private _CheckbatteryStatus_Status1 As Single
    Private _CheckbatteryStatus_Uhrzeit As DateTime
    ''' <summary>
    ''' Declared WithEvents so that each assignment in Echtzeitkorrekturen_verbinden automatically
    ''' wires the Handles clause of _RTK_Verbindung_ReferenceStationUpdated to the new survey
    ''' object.
    ''' </summary>
    Private WithEvents _RTK_Verbindung As ISsiRtkSurvey = Nothing
    ''' <summary>
    ''' Set to False just before the asynchronous survey start and to True by
    ''' OnEchtzeitkorrekturen_verbunden; Echtzeitkorrekturen_verbinden spins on it.
    ''' </summary>
    Private _Echtzeitkorrekturen_Verbindungsaufbau_abgeschlossen As Boolean = False
    Private _Referenzstation_SyncLock As New Object
    ''' <summary>
    ''' Four-digit reference station ID written as the last GGA field; it is guarded by
    ''' _Referenzstation_SyncLock and emptied by Echtzeitkorrekturen_trennen.
    ''' </summary>
    Private _Referenzstation As String = String.Empty
    ''' <summary>
    ''' Ticks of the last NMEA generation; its initial 0 makes the first Hole_NMEA_Daten call
    ''' generate at once.
    ''' </summary>
    Private _Timestamp_letzte_Daten As Long
    ''' <summary>
    ''' Output buffer that also serves as its own lock: NMEA_Messages_erzeugen appends to it, while
    ''' Hole_NMEA_Daten and Antenne_trennen empty it.
    ''' </summary>
    Private NmeaLines As New Generic.List(Of String)

    ''' <summary>
    ''' Lock for the six observation fields below and their timestamps, shared by the positioning
    ''' event handler and NMEA_Messages_erzeugen.
    ''' </summary>
    Private _Observation_Synclock As New Object
    ''' <summary>
    ''' Newest observation of each kind, replaced on arrival and set back to Nothing by
    ''' NMEA_Messages_erzeugen once it is more than 2500 ms old.
    ''' </summary>
    Private Koordinaten As ICoordinateObservation = Nothing
    Private CorrectionAge As ICorrectionAgeObservation = Nothing
    Private DOP As IDilutionOfPrecisionObservation = Nothing
    Private DOP_Extended As IExtendedDilutionOfPrecisionObservation = Nothing
    Private Zeit As IGpsTimeObservation = Nothing
    Private KQ As IPrecisionObservation = Nothing
    ''' <summary>
    ''' Arrival times in DateTime ticks (100 ns units), written with Now.Ticks by
    ''' Ereignis_neue_Observationinfo and compared with Now during NMEA generation.
    ''' </summary>
    Private _letzte_Observation_Koordinaten_Timestamp As Int64
    Private _letzte_Observation_CorrectionAge_Timestamp As Int64
    Private _letzte_Observation_DOP_Timestamp As Int64
    Private _letzte_Observation_DOP_Extended_Timestamp As Int64
    Private _letzte_Observation_Epoche_Timestamp As Int64
    Private _letzte_Observation_Zeit_Timestamp As Int64
    Private _letzte_Observation_KQ_Timestamp As Int64
    Private _letzte_Observation_Satelliten_Timestamp As Int64
    Private _letzte_Observation_HDSolutionType_Timestamp As Int64
    Private _letzte_Observation_RMS_Timestamp As Int64
    Private _letzte_Observation_SolutionType_Timestamp As Int64
    Private _letzte_Observation_Tilt_Timestamp As Int64

    ''' <summary>
    ''' Guards the satellite collection and its timestamp; NMEA_Messages_erzeugen takes this lock
    ''' inside _Observation_Synclock.
    ''' </summary>
    Private _letzte_Satelliten_Synclock As New Object
    ''' <summary>
    ''' Satellite collection from the last SatellitesUpdate event; it is dropped during NMEA
    ''' generation when it is 5000 ms or more old.
    ''' </summary>
    Private _letzte_Satelliten As IEnumerable(Of ISatellite) = Nothing
    Private _letzte_Satelliten_Timestamp As Int64

    ''' <summary>
    ''' Source table loaded by MountPointRequested; each entry is one string array.
    ''' </summary>
    Private _Mountpoints As IEnumerable(Of String()) = Nothing
    ''' <summary>
    ''' When True, Antenne_verbinden shows no wait dialog and only opens the device connection, and
    ''' the NTRIP settings ask for a mountpoint through MountPointRequested instead of using the
    ''' configured one.
    ''' </summary>
    Private _Mountpointliste_ermitteln_läuft As Boolean = False

    Private _letzter_Fehler As System.Exception

#End Region 'Lokale Variablen

#Region "Verbindung"
    ''' <summary>
    ''' Initialisiert den Treiber und die Verbindung über die Trimble TPSDK.
    ''' </summary>
    ''' <param name="Verbindungsart">Verbindungsart, die verwendet werden soll.</param>
    ''' <param name="Verbindungsparameter1">Verbindungsparameter, z.B. der COM-Port.</param>
    ''' <returns>True, wenn die Verbindungsparameter initialisiert wurden.</returns>
    <CLSCompliant(False)> _
    Private Function Treiber_und_Verbindung_initialisieren _
            (ByVal Verbindungsart As ConnectionType, _
             Optional ByVal Verbindungsparameter1 As String = "") As Boolean
        Try
            ' Creates the sensor and fills _Driver; without a sensor the method stops with False
            ' before any settings are built.
            _Sensor = Funktionen_Trimble_TPSDK.CreateSensor(GNSS_DLL_Pfad, letzter_Fehler, _Driver)
            If _Sensor Is Nothing Then Return False

            ' A sensor whose type name contains ".mockgnss" forces a mock connection, whatever
            ' connection type the caller chose.
            If _Sensor.ToString.ToLower.Contains(".mockgnss") Then
                '-----------------
                'Mockverbindung
                '-----------------
                Verbindungsart = ConnectionType.Mock
            End If

            ' Serial and Bluetooth both become Bluetooth, and the caller's parameter (the COM
            ' port) is replaced by the configured device address. Antenne_verbinden maps its
            ' Bluetooth setting to Serial, so that path ends here as Bluetooth; USB keeps the COM
            ' port string.
            If Verbindungsart = ConnectionType.Serial OrElse Verbindungsart = ConnectionType.Bluetooth Then
                Verbindungsart = ConnectionType.Bluetooth
                Verbindungsparameter1 = ParameterGPS.Verbindung.Bluetooth_DeviceAddress
            End If

            ' The helper writes the built settings into _myConnectionSettings, and its result
            ' becomes this method's result.
            Return Funktionen_Trimble_TPSDK.ConnectionSettings_initialisieren(Verbindungsart, Verbindungsparameter1, _Sensor, _myConnectionSettings, letzter_Fehler)
        Catch ex As Exception
            ' Goes through the letzter_Fehler setter, so the exception is also shown in an error
            ' dialog.
            letzter_Fehler = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Baut eine Verbindung zum GPS auf.
    ''' </summary>
    ''' <returns>True, wenn die Verbindung hergestellt werden konnte.</returns>
    ''' <remarks>
    ''' Diese Funktion nimmt an, dass die Verbindungsparameter bereits mit der Funktion
    ''' Treiber_und_Verbindung_initialisieren aufgesetzt wurden (zweiphasige Konstruktion).
    ''' </remarks>
    Private Function Verbindung_öffnen() As Boolean

        ' Relies on _Sensor and _myConnectionSettings from Treiber_und_Verbindung_initialisieren;
        ' without that call both are still Nothing.
        Return Funktionen_Trimble_TPSDK.Verbindung_öffnen(_Sensor, _myConnectionSettings, letzter_Fehler, 45)

    End Function

    ''' <summary>
    ''' Schließt die Verbindung zum GPS-Gerät.
    ''' </summary>
    Private Sub Verbindung_schließen()

        ' The connection is closed before the driver is disposed.
        Funktionen_Trimble_TPSDK.Verbindung_schließen(_Sensor, letzter_Fehler, 30)
        If _Driver Is Nothing = False Then
            ' A mock driver is neither disposed nor released. A real driver is disposed, followed
            ' by a 250 ms pause, and then dropped so that the next initialisation obtains a fresh
            ' one.
            If _Driver.Information.DisplayName.ToLower.Contains("mock") = False Then
                'Trimble notwendiges Dispose
                _Driver.Dispose()
                System.Threading.Thread.Sleep(250)
                _Driver = Nothing
            End If
        End If

    End Sub

#End Region

#Region "Antenne"
    ''' <summary>
    ''' Deaktiviert die NMEA-Ausgabe wieder, Schließt die Verbindung zum GPS und trennt ggf. Internetverbindungen.
    ''' </summary>
    Public Overrides Sub Antenne_trennen(Optional ByVal nur_Geräteverbindung_trennen As Boolean = False)

        ' Streaming is stopped before the handler is removed.
        ' Initialisiere_Parameter_und_starte_Positionierung adds the handlers again on every
        ' connect, so removing them here keeps a reconnect from leaving this handler attached as
        ' well.
        If Not _Positioning Is Nothing Then
            _Positioning.StopPositioning()
            RemoveHandler _Positioning.NewPositioningObservations, AddressOf Ereignis_neue_Observationinfo
        End If

        If (_Satellites Is Nothing) = False Then
            _Satellites.StopSatelliteStreaming()
            RemoveHandler _Satellites.SatellitesUpdate, AddressOf Ereignis_neue_Satelliteninfo
        End If

        ' The battery is read while the sensor is still connected, which leaves a final percentage
        ' and time in the Akku properties.
        Akkuabfrage()
        ' The RTK survey is ended before Verbindung_schließen closes the device connection it runs
        ' over.
        Echtzeitkorrekturen_trennen()
        Verbindung_schließen()

        ' Sentences still buffered are discarded so that a later connection does not deliver lines
        ' from this session.
        SyncLock NmeaLines
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock
        Thread.Sleep(1000)

    End Sub

    ''' <summary>
    ''' Nimmt die Verbindung zum GPS-Gerät und NTRIP-Caster auf.
    ''' </summary>
    ''' <returns>True, wenn die Echtzeitkorrekturen verbunden sind, ansonsten False.</returns>
    Public Overrides Function Antenne_verbinden(Optional ByVal nur_Geräteverbindung_initialisieren As Boolean = False) As Boolean

        ' The wait cursor and dialog appear only for a normal connect; mountpoint-list mode runs
        ' without UI.
        If _Mountpointliste_ermitteln_läuft = False Then
            NorbeTia.Basis.Funktionen.Cursor_Waitcursor()
            NorbeTia.Basis.Funktionen.WarteDialogAnzeigen(ParentForm, 5, "Trimble GNSS", "initialisiere Verbindungsparameter...", False, False)
        End If

        Try
            '------------------------
            'Standard für modernes Trimbel GPS
            Dim myVerbindungsart As ConnectionType = ConnectionType.Usb
            ' USB with the configured COM port is the default; the Bluetooth setting is passed on
            ' as Serial, and Treiber_und_Verbindung_initialisieren turns it into Bluetooth with
            ' the device address.
            Dim Verbindungsparameter As String = Me.COMPort

            'Eingestellte Variante aktualisieren
            If Me.Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                myVerbindungsart = ConnectionType.Serial
            End If

            If Treiber_und_Verbindung_initialisieren(myVerbindungsart, Verbindungsparameter) Then

                If _Mountpointliste_ermitteln_läuft = False Then NorbeTia.Basis.Funktionen.WarteDialogPerformStepMitInfoText("öffne Antennenverbindung...")
                If Verbindung_öffnen() Then

                    ' In mountpoint-list mode only the device connection is opened; battery, NTRIP
                    ' and positioning are skipped.
                    If _Mountpointliste_ermitteln_läuft = False Then
                        NorbeTia.Basis.Funktionen.WarteDialogPerformStepMitInfoText("prüfe Ladestatus...")
                        Akkuabfrage()

                        NorbeTia.Basis.Funktionen.WarteDialogPerformStepMitInfoText("initialisiere NTRIP-Verbindung...")
                        ' Echtzeitkorrekturen_verbinden does not return until the survey start has
                        ' completed, so positioning begins only after the correction link was
                        ' attempted.
                        Call Echtzeitkorrekturen_verbinden()

                        NorbeTia.Basis.Funktionen.WarteDialogPerformStepMitInfoText("starte NMEA Ausgabe...")
                        Call Initialisiere_Parameter_und_starte_Positionierung()

                        NorbeTia.Basis.Funktionen.WarteDialogPerformStep(1)
                    End If

                End If
            End If

        Catch ex As Exception
            ' Stored in the backing field directly, bypassing the setter, so exceptions here raise
            ' no error dialog.
            _letzter_Fehler = ex
        End Try

        ' Placed outside the Try so that the dialog and cursor are reset after success and after
        ' exceptions alike.
        If _Mountpointliste_ermitteln_läuft = False Then
            NorbeTia.Basis.Funktionen.WarteDialogSchließen()
            NorbeTia.Basis.Funktionen.Cursor_Default()
        End If
        ' The result reflects only the RTK survey state, so a connected antenna without running
        ' corrections returns False.
        Return Echtzeitkorrekturen_verbunden

    End Function

    ''' <summary>
    ''' Startet die Positionierung und das Satelliten-Streaming mit der eingestellten Satellitenmaske.
    ''' </summary>
    Private Sub Initialisiere_Parameter_und_starte_Positionierung()

        '----------------------------------------------------------------------------------------------
        'Positionierung starten
        '----------------------------------------------------------------------------------------------
        _Positioning = _Sensor.GetInterface(Of Interfaces.Gnss.Positioning.ISsiPositioning)()
        ' Positioning starts with a default PositioningSettings, and the observation handler is
        ' attached once the stream is running.
        Dim mySettings As New PositioningSettings
        _Positioning.StartPositioning(mySettings)
        AddHandler _Positioning.NewPositioningObservations, AddressOf Ereignis_neue_Observationinfo

        '----------------------------------------------------------------------------------------------
        'Satelliten abfragen
        '----------------------------------------------------------------------------------------------
        _Satellites = _Sensor.GetInterface(Of Interfaces.Gnss.Satellites.ISsiSatellites)()
        Dim SatelliteMaskParameters As New List(Of ISatelliteMaskParameter)
        ' Only mask types the receiver reports get a parameter. The elevation comes from
        ' Einstellungen.ElevationsMaske when it is numeric, so "15" gives 15 and an empty or
        ' non-numeric value gives 10. Every supported constellation among GPS, Glonass, Galileo
        ' and BeiDou is switched on, and supported types outside this Select are left out of the
        ' mask.
        For Each myMaskParameterType As SatelliteMaskParameterType In _Satellites.ListSupportedSatelliteMaskParameterTypes
            Select Case myMaskParameterType
                Case SatelliteMaskParameterType.MinElevation
                    Dim MaskParameterMinElevation As ISatelliteMaskParameterMinElevation = DirectCast(_Satellites.CreateSatelliteMaskParameter(myMaskParameterType), ISatelliteMaskParameterMinElevation)
                    MaskParameterMinElevation.MinElevation = If(IsNumeric(Einstellungen.ElevationsMaske), CInt(Einstellungen.ElevationsMaske), 10)
                    SatelliteMaskParameters.Add(MaskParameterMinElevation)
                Case SatelliteMaskParameterType.TrackGPS
                    Dim MaskParameterTrackGPS As ISatelliteMaskParameterTrackGPS = DirectCast(_Satellites.CreateSatelliteMaskParameter(myMaskParameterType), ISatelliteMaskParameterTrackGPS)
                    MaskParameterTrackGPS.TrackGPS = True
                    SatelliteMaskParameters.Add(MaskParameterTrackGPS)
                Case SatelliteMaskParameterType.TrackGlonass
                    Dim MaskParameterTrackGlonass As ISatelliteMaskParameterTrackGlonass = DirectCast(_Satellites.CreateSatelliteMaskParameter(myMaskParameterType), ISatelliteMaskParameterTrackGlonass)
                    MaskParameterTrackGlonass.TrackGlonass = True
                    SatelliteMaskParameters.Add(MaskParameterTrackGlonass)
                Case SatelliteMaskParameterType.TrackGalileo
                    Dim MaskParameterTrackGalileo As ISatelliteMaskParameterTrackGalileo = DirectCast(_Satellites.CreateSatelliteMaskParameter(myMaskParameterType), ISatelliteMaskParameterTrackGalileo)
                    MaskParameterTrackGalileo.TrackGalileo = True
                    SatelliteMaskParameters.Add(MaskParameterTrackGalileo)
                Case SatelliteMaskParameterType.TrackBeiDou
                    Dim MaskParameterTrackBeiDou As ISatelliteMaskParameterTrackBeiDou = DirectCast(_Satellites.CreateSatelliteMaskParameter(myMaskParameterType), ISatelliteMaskParameterTrackBeiDou)
                    MaskParameterTrackBeiDou.TrackBeiDou = True
                    SatelliteMaskParameters.Add(MaskParameterTrackBeiDou)
            End Select
        Next
        Dim MaskParametersList As New SatelliteMask(SatelliteMaskParameters)

        ' The mask is applied before streaming starts, so the first satellite update already uses
        ' it.
        _Satellites.SetSatelliteMask(MaskParametersList)
        _Satellites.StartSatelliteStreaming()
        AddHandler _Satellites.SatellitesUpdate, AddressOf Ereignis_neue_Satelliteninfo

    End Sub

    ''' <summary>
    ''' Eigenschaft, die das Verbindungsflag abfragt.
    ''' </summary>
    Public Overrides ReadOnly Property Antenne_verbunden() As Boolean
        Get
            ' True only while the helper reports CONNECTED for the current sensor.
            Return Funktionen_Trimble_TPSDK.Verbindungsstatus(_Sensor) = Connection.ConnectionState.CONNECTED
        End Get
    End Property

#End Region 'Antenne

#Region "Akku"
    ''' <summary>
    ''' letzter prozentualer AkkuStatus
    ''' </summary>
    ''' <returns>float (0...100)</returns>
    Public Overrides ReadOnly Property AkkuStatus() As Single
        Get
            ' AkkuStatus and AkkuStatus1 both return the same stored percentage.
            Return Me._CheckbatteryStatus_Status1
        End Get
    End Property

    Public Overrides ReadOnly Property AkkuStatus1() As Single
        Get
            Return _CheckbatteryStatus_Status1
        End Get
    End Property

    ''' <summary>
    ''' Zeitpunkt der letzten AkkuStatusAbfrage
    ''' </summary>
    Public Overrides ReadOnly Property Akkuabfrage_Prüfuhrzeit() As Date
        Get
            Return Me._CheckbatteryStatus_Uhrzeit
        End Get
    End Property

    Public Overrides Sub Akkuabfrage(Optional ByVal mit_Progressbar As Boolean = False)

        ' Only values of zero or more are stored together with the current time; a negative return
        ' leaves the previous percentage and time as they were.
        Dim Batteriestatus As Single = Funktionen_Trimble_TPSDK.Batteriestatus(_Sensor, letzter_Fehler)
        If Batteriestatus >= 0 Then
            _CheckbatteryStatus_Status1 = Batteriestatus
            _CheckbatteryStatus_Uhrzeit = Now
        End If

    End Sub

#End Region 'Akku

#Region "NTRIP / Echtzeitkorrekturen"
    ''' <summary>
    ''' Rücksetzen der Echtzeitkorrekturen.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_trennen()

        ' EndSurvey is called only in the Started, CorrectionLinkSuspended and Starting states; in
        ' any other state the reference station is cleared and the method returns at once.
        If Not _RTK_Verbindung Is Nothing Then
            Select Case _RTK_Verbindung.SurveyState
                Case Interfaces.Gnss.Rtk.SurveyState.Started, Interfaces.Gnss.Rtk.SurveyState.CorrectionLinkSuspended, Interfaces.Gnss.Rtk.SurveyState.Starting
                    'ok
                Case Else
                    _Referenzstation = String.Empty
                    Exit Sub
            End Select

            Try
                ' An exception from EndSurvey is swallowed, and the method then waits for the
                ' state change as usual.
                _RTK_Verbindung.EndSurvey()
            Catch ex As Exception

            End Try

            ' Polls every 20 ms while pumping window messages until the state reaches None, giving
            ' up after 10 s; after a timeout it carries on as if the survey had ended.
            Dim sw As New Stopwatch
            sw.Start()
            Do Until _RTK_Verbindung.SurveyState = Interfaces.Gnss.Rtk.SurveyState.None
                Application.DoEvents()
                System.Threading.Thread.Sleep(20)
                If sw.ElapsedMilliseconds > 10000 Then Exit Do
            Loop
        End If
        _Referenzstation = String.Empty

    End Sub

    ''' <summary>
    ''' Aufbau der Verbindung zum NTRIP-Caster.
    ''' </summary>
    Public Overrides Sub Echtzeitkorrekturen_verbinden()

        Try

            ' A fresh survey interface is fetched on each call; assigning it to the WithEvents
            ' field moves the reference-station handler to it.
            _RTK_Verbindung = _Sensor.GetInterface(Of ISsiRtkSurvey)()
            ' Settings are reloaded so that the NTRIP and APN values read below reflect the
            ' current stored configuration.
            Einstellungen_ReadOnly.Laden()

            Dim mySettingsNTRIP As Rtk.ICorrectionDataSourceNTRIPSettings = _RTK_Verbindung.CreateCorrectionDataSource(Rtk.CorrectionDataSourceType.Ntrip)

            ' CMR and CMR+ both map to CMR, RTCM 2.3 and RTCM 3 both map to RTCM3, and any other
            ' signal leaves the source's default format.
            Select Case Einstellungen_ReadOnly.KorrekturSignal
                Case GPS_Antenne_Einstellungen.eKorrekturSignal.CMR, GPS_Antenne_Einstellungen.eKorrekturSignal.CMRplus
                    mySettingsNTRIP.DataFormat = Rtk.CorrectionDataFormat.CMR
                Case GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V2_3, GPS_Antenne_Einstellungen.eKorrekturSignal.RTCM_V3
                    mySettingsNTRIP.DataFormat = Rtk.CorrectionDataFormat.RTCM3
            End Select

            ' Normally the configured mountpoint is used; in mountpoint-list mode the source
            ' raises MountPointRequested so that the source table can be captured.
            If _Mountpointliste_ermitteln_läuft = False Then
                mySettingsNTRIP.MountPoint = Einstellungen_ReadOnly.NtripMountPoint
            Else
                AddHandler mySettingsNTRIP.MountPointRequested, AddressOf Me.MountPointRequested
            End If

            mySettingsNTRIP.Password = Einstellungen_ReadOnly.NtripPasswort
            mySettingsNTRIP.ServerAddress = Einstellungen_ReadOnly.NtripIpAdresse
            ' CInt fails on a non-numeric port, and the outer Catch then shows the error dialog
            ' without starting a survey.
            mySettingsNTRIP.ServerPort = CInt(Einstellungen_ReadOnly.NtripPort)
            mySettingsNTRIP.User = Einstellungen_ReadOnly.NtripBenutzername

            Dim myLinkParameterControllerInternetSettings As Rtk.ILinkParameterControllerInternetSettings

            'Ist die Funktion mit dieser GPS-Version überhaupt unterstützt?
            Dim Controller_Internet_unterstützt As Boolean = False
            ' Looks for InternalInternet among the supported link types; if the listing throws,
            ' support is assumed.
            Try
                For Each myLinkParameterType As Rtk.LinkParameterType In _RTK_Verbindung.ListSupportedLinkParameterTypes
                    If myLinkParameterType = Rtk.LinkParameterType.InternalInternet Then
                        Controller_Internet_unterstützt = True
                    End If
                Next
            Catch ex As Exception
                Controller_Internet_unterstützt = True
            End Try

            '-----------------------------------------------------------------------------------------------
            'Die Antenne nutzt ein modernes GPS-Gerät oder ein FC, das ein interner GPS-Empfänger variabler Technologie eingebaut ist.
            'In diesem Fall kann auf die Controller_Internet Vorgabe zurückgegriffen werden.
            '-----------------------------------------------------------------------------------------------
            Dim Diesem_System_Internet_nicht_direkt_zustellbar As Boolean = False
            ' Receiver internet with APN data is used only when InternalInternet is supported and
            ' neither ControllerNTRIPVerwenden nor the TPSDK_ControllerInternet special setting
            ' "1" is set; every other combination uses the controller's internet.
            If Controller_Internet_unterstützt Then
                If ControllerNTRIPVerwenden OrElse ParameterGPS.Spezielle_Einstellung(ParameterGPS.eSpezielle_Einstellung.TPSDK_ControllerInternet) = "1" Then
                    Diesem_System_Internet_nicht_direkt_zustellbar = True
                End If
            Else
                Diesem_System_Internet_nicht_direkt_zustellbar = True
            End If

            Dim mySurveySettings As Rtk.SurveySettings
            If Diesem_System_Internet_nicht_direkt_zustellbar Then
                '---------------------------------
                'Internetfunktion nicht unterstützt
                '------------------------------------------------------------------------------------
                'Einschub: erst Radio einschalten
                Try
                    ' Switches on the first phone radio found in the Off state and waits 2.5 s;
                    ' radio errors are ignored and do not stop the survey setup.
                    For Each myRadio As OpenNETCF.WindowsMobile.IRadio In OpenNETCF.WindowsMobile.Radios.GetRadios()
                        If TypeOf (myRadio) Is OpenNETCF.WindowsMobile.PhoneRadio Then
                            If myRadio.RadioState = OpenNETCF.WindowsMobile.RadioState.Off Then
                                'Phoneradio einschalten, sollte riesiges Popup-Fenster starten
                                myRadio.RadioState = OpenNETCF.WindowsMobile.RadioState.On
                                System.Threading.Thread.Sleep(2500)
                                Exit For
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try

                ' The controller internet link needs no further parameters before it is paired
                ' with the NTRIP source.
                myLinkParameterControllerInternetSettings = _RTK_Verbindung.CreateLinkParameter(Rtk.LinkParameterType.ControllerInternet)
                mySurveySettings = New Rtk.SurveySettings(myLinkParameterControllerInternetSettings, mySettingsNTRIP)
            Else
                '-----------------------------------
                'eigene Internetverbindung nutzen
                '-----------------------------------
                Dim myLinkParameterInternettype As Rtk.ILinkParameterInternalInternetSettings = _RTK_Verbindung.CreateLinkParameter(Rtk.LinkParameterType.InternalInternet)
                ' The receiver's own internet link takes APN, user, password and PIN from the
                ' settings.
                myLinkParameterInternettype.APN = Einstellungen_ReadOnly.APN
                myLinkParameterInternettype.User = Einstellungen_ReadOnly.APN_Benutzername
                myLinkParameterInternettype.Password = Einstellungen_ReadOnly.APN_Kennwort
                myLinkParameterInternettype.Pin = Einstellungen_ReadOnly.PIN

                mySurveySettings = New Rtk.SurveySettings(myLinkParameterInternettype, mySettingsNTRIP)
            End If
            ' Reset before the asynchronous start, because the callback sets it and the loop below
            ' waits for it.
            _Echtzeitkorrekturen_Verbindungsaufbau_abgeschlossen = False

            ' Starts the survey asynchronously; OnEchtzeitkorrekturen_verbunden runs when it
            ' finishes.
            _RTK_Verbindung.BeginStartSurvey(mySurveySettings, AddressOf OnEchtzeitkorrekturen_verbunden, Nothing)

            '-------------------------
            'warten, bis Thread durch
            '-------------------------
            While _Echtzeitkorrekturen_Verbindungsaufbau_abgeschlossen = False
                ' No timeout applies: the loop sleeps 100 ms and pumps messages until the callback
                ' has set the flag.
                System.Threading.Thread.Sleep(100)
                Application.DoEvents()
            End While

        Catch ex As Exception
            ' When something throws before BeginStartSurvey, the waiting loop is never entered and
            ' only the dialog appears.
            NorbeTia.Basis.Funktionen.Fehlerdialog(ex, "Fehler beim Aufbau der RTK-Verbindung!")
        End Try

    End Sub

    Private Sub OnEchtzeitkorrekturen_verbunden(ByVal ar As IAsyncResult)
        Try
            ' EndStartSurvey rethrows a failed start, and the failure is shown as a dialog.
            _RTK_Verbindung.EndStartSurvey(ar)
        Catch ex As Exception
            NorbeTia.Basis.Funktionen.Fehlerdialog(ex, "Fehler beim Aufbau der RTK-Verbindung!")
        End Try
        ' Set after success and failure alike, so the waiting loop in
        ' Echtzeitkorrekturen_verbinden always ends once the callback runs.
        _Echtzeitkorrekturen_Verbindungsaufbau_abgeschlossen = True
    End Sub

    Private Sub _RTK_Verbindung_ReferenceStationUpdated(ByVal sender As Object, ByVal e As ReferenceStationUpdateEventArgs) Handles _RTK_Verbindung.ReferenceStationUpdated
        SyncLock _Referenzstation_SyncLock
            ' Pads the ID with leading zeros to four characters, so ID 27 becomes "0027"; longer
            ' IDs stay unchanged.
            _Referenzstation = e.ReferenceStation.ID.ToString.PadLeft(4, "0"c)
        End SyncLock
    End Sub

    ''' <summary>
    ''' True, wenn die Verbindung zum NTRIP-Caster hergestellt wurde.
    ''' </summary>
    Public Overrides ReadOnly Property Echtzeitkorrekturen_verbunden() As Boolean
        Get
            ' Only Started and CorrectionLinkSuspended count as connected; Starting and all other
            ' states, as well as a missing survey, give False.
            If _RTK_Verbindung Is Nothing OrElse _
                (_RTK_Verbindung.SurveyState <> Interfaces.Gnss.Rtk.SurveyState.Started AndAlso _
                 _RTK_Verbindung.SurveyState <> Interfaces.Gnss.Rtk.SurveyState.CorrectionLinkSuspended) Then
                Return False
            End If
            Return True
        End Get
    End Property

    Public Overrides Function Hole_NMEA_Daten() As List(Of String)

        Dim AllNmeaLinesArray As New Generic.List(Of String)
        ' Without a connected sensor an empty list is returned and the buffer is left untouched.
        If _Sensor Is Nothing OrElse _Sensor.ConnectionState <> Connection.ConnectionState.CONNECTED Then Return AllNmeaLinesArray

        Dim tmpTimeSpan As New TimeSpan(Now.Ticks - _Timestamp_letzte_Daten)
        ' New sentences are generated only when more than 1000 ms have passed since the last run.
        ' When polled every 200 ms, about one call in five regenerates, and the calls in between
        ' return empty lists.
        If tmpTimeSpan.TotalMilliseconds > 1000 Then
            'Erst neue NMEA-Datensätze erzeugen
            NMEA_Messages_erzeugen()
            _Timestamp_letzte_Daten = Now.Ticks
        End If

        'jetzt in die gemeinsame Runde übernehmen
        SyncLock NmeaLines
            ' Copying and clearing under one lock delivers each buffered line exactly once.
            AllNmeaLinesArray.AddRange(NmeaLines)
            NmeaLines.Clear()
            NmeaLines.TrimExcess()
        End SyncLock

        Return AllNmeaLinesArray

    End Function

#End Region 'NTRIP / Echtzeitkorrekturen

#Region "NMEA"

    ''' <summary>
    ''' A container may carry only some observation types. Present types overwrite their field and
    ''' timestamp, while absent ones keep their last value until NMEA_Messages_erzeugen ages them
    ''' out.
    ''' </summary>
    Private Sub Ereignis_neue_Observationinfo(ByVal sender As Object, ByVal e As Interfaces.Gnss.Positioning.PositioningObservationEventArgs)

        '---------------------------------------------------
        'Hier werden die Sensor-Observationen eingesammelt
        '---------------------------------------------------
        Dim myObservations As IObservationContainer = e.GetObservations()

        SyncLock _Observation_Synclock

            If myObservations.HasObservation(Of ICoordinateObservation)(ObservationType.Coordinate) = True Then
                Koordinaten = myObservations.GetObservation(Of ICoordinateObservation)(ObservationType.Coordinate)
                _letzte_Observation_Koordinaten_Timestamp = Now.Ticks
            End If

            If myObservations.HasObservation(Of ICorrectionAgeObservation)(ObservationType.CorrectionAge) = True Then
                CorrectionAge = myObservations.GetObservation(Of ICorrectionAgeObservation)(ObservationType.CorrectionAge)
                _letzte_Observation_CorrectionAge_Timestamp = Now.Ticks
            End If

            If myObservations.HasObservation(Of IDilutionOfPrecisionObservation)(ObservationType.DilutionOfPrecision) = True Then
                DOP = myObservations.GetObservation(Of IDilutionOfPrecisionObservation)(ObservationType.DilutionOfPrecision)
                _letzte_Observation_DOP_Timestamp = Now.Ticks
            End If

            If myObservations.HasObservation(Of IExtendedDilutionOfPrecisionObservation)(ObservationType.ExtendedDilutionOfPrecision) = True Then
                DOP_Extended = myObservations.GetObservation(Of IExtendedDilutionOfPrecisionObservation)(ObservationType.ExtendedDilutionOfPrecision)
                _letzte_Observation_DOP_Extended_Timestamp = Now.Ticks
            End If

            If myObservations.HasObservation(Of IGpsTimeObservation)(ObservationType.GpsTime) = True Then
                Zeit = myObservations.GetObservation(Of IGpsTimeObservation)(ObservationType.GpsTime)
                _letzte_Observation_Zeit_Timestamp = Now.Ticks
            End If

            If myObservations.HasObservation(Of IPrecisionObservation)(ObservationType.Precision) = True Then
                KQ = myObservations.GetObservation(Of IPrecisionObservation)(ObservationType.Precision)
                _letzte_Observation_KQ_Timestamp = Now.Ticks
            End If

        End SyncLock

    End Sub

    Private Sub Ereignis_neue_Satelliteninfo(ByVal sender As Object, ByVal e As Interfaces.Gnss.Satellites.SatelliteUpdateEventArgs)
        SyncLock _letzte_Satelliten_Synclock
            ' The whole collection reference is replaced and stamped, so readers under the same
            ' lock see one consistent update.
            _letzte_Satelliten = e.SatelliteContainer.Satellites
            _letzte_Satelliten_Timestamp = Now.Ticks
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds one batch of NMEA sentences from the stored satellites and observations: GSV lines
    ''' per constellation, four GSA lines, then GGA and GST. It appends "*" and a checksum to each
    ''' line and adds the batch to NmeaLines. Observation data older than 2500 ms and satellite data
    ''' 5000 ms or older are dropped after use.
    ''' </summary>
    Private Sub NMEA_Messages_erzeugen()

        Dim NmeaDatensaetze As New List(Of String)
        'SV on view
        Dim GPGSV As New List(Of String)
        Dim GLGSV As New List(Of String)
        Dim GAGSV As New List(Of String)
        Dim BDGSV As New List(Of String)
        ' Factor from radians to degrees, used for satellite elevation and azimuth.
        Const c180DegToPI As Double = 180 / Math.PI

        SyncLock _letzte_Satelliten_Synclock
            If Not _letzte_Satelliten Is Nothing Then
                For Each tmpSatellit As ISatellite In _letzte_Satelliten
                    With tmpSatellit
                        Dim PRN As Integer = .Number
                        If .SatelliteType = Interfaces.Gnss.Satellites.SatelliteType.Glonass Then
                            ' Glonass numbers are shifted by 65, so Glonass satellite 3 appears as
                            ' 68 in GSV and GSA.
                            PRN += 65
                        End If

                        ' Each entry reads "PRN,elevation,azimuth,SNR" with floored whole degrees.
                        ' For example, PRN 12 at 0.5236 rad elevation, 1.5708 rad azimuth and SNR
                        ' 42.7 gives "12,30,90,42".
                        Dim tmpSatZeile As String = PRN.ToString & _
                                          "," & (Math.Floor(.Elevation * c180DegToPI)).ToString.Replace(",", ".") & _
                                          "," & (Math.Floor(.Azimuth * c180DegToPI)).ToString.Replace(",", ".") & _
                                          "," & (Math.Floor(.SNR1)).ToString.Replace(",", ".")

                        ' Satellite types other than the four listed are not written to any GSV
                        ' line.
                        Select Case .SatelliteType
                            Case Interfaces.Gnss.Satellites.SatelliteType.GPS
                                GPGSV.Add(tmpSatZeile)
                            Case Interfaces.Gnss.Satellites.SatelliteType.Glonass
                                GLGSV.Add(tmpSatZeile)
                            Case Interfaces.Gnss.Satellites.SatelliteType.Galileo
                                GAGSV.Add(tmpSatZeile)
                            Case Interfaces.Gnss.Satellites.SatelliteType.BeiDou
                                BDGSV.Add(tmpSatZeile)
                        End Select
                    End With
                Next
            End If
        End SyncLock

        Dim GSV_Datensaetze As New List(Of String)

        'Hier wird der Datensatz mit der Anzahl am Anfang des Datensatzes gepatched, damit er dort mit erscheint.
        Dim tmpDatensatzErzeugung As String
        If GPGSV.Any Then
            ' Each constellation gets a single GSV sentence listing all of its satellites. The
            ' message number is its position among the GSV lines, and the total count stays as the
            ' placeholder @Anzahl@ until every line exists. With 8 GPS and 6 Glonass satellites
            ' this yields "$GPGSV,@Anzahl@,1,8,…" and "$GLGSV,@Anzahl@,2,6,…".
            tmpDatensatzErzeugung = "$GPGSV,@Anzahl@," & (GSV_Datensaetze.Count + 1).ToString & "," & GPGSV.Count.ToString
            For n As Integer = 0 To GPGSV.Count - 1
                tmpDatensatzErzeugung &= "," & GPGSV(n)
            Next
            GSV_Datensaetze.Add(tmpDatensatzErzeugung)
        End If

        If GLGSV.Any Then
            tmpDatensatzErzeugung = "$GLGSV,@Anzahl@," & (GSV_Datensaetze.Count + 1).ToString & "," & GLGSV.Count.ToString
            For n As Integer = 0 To GLGSV.Count - 1
                tmpDatensatzErzeugung &= "," & GLGSV(n)
            Next
            GSV_Datensaetze.Add(tmpDatensatzErzeugung)
        End If

        If GAGSV.Any Then
            tmpDatensatzErzeugung = "$GAGSV,@Anzahl@," & (GSV_Datensaetze.Count + 1).ToString & "," & GAGSV.Count.ToString
            For n As Integer = 0 To GAGSV.Count - 1
                tmpDatensatzErzeugung &= "," & GAGSV(n)
            Next
            GSV_Datensaetze.Add(tmpDatensatzErzeugung)
        End If

        If BDGSV.Any Then
            tmpDatensatzErzeugung = "$BDGSV,@Anzahl@," & (GSV_Datensaetze.Count + 1).ToString & "," & BDGSV.Count.ToString
            For n As Integer = 0 To BDGSV.Count - 1
                tmpDatensatzErzeugung &= "," & BDGSV(n)
            Next
            GSV_Datensaetze.Add(tmpDatensatzErzeugung)
        End If

        'Jetzt können wir in jeden Datensatz die nun bekannte Anzahl Datensätze eintragen
        For n As Integer = 0 To GSV_Datensaetze.Count - 1
            ' Once all lines exist, the placeholder becomes the final count, so the example above
            ' ends as "$GPGSV,2,1,8,…" and "$GLGSV,2,2,6,…".
            GSV_Datensaetze(n) = GSV_Datensaetze(n).Replace("@Anzahl@", GSV_Datensaetze.Count.ToString)
        Next

        NmeaDatensaetze.AddRange(GSV_Datensaetze)


        ' Holding the observation lock keeps DOP, time, coordinates and precision consistent
        ' across GSA, GGA and GST; the satellite lock is taken inside it.
        SyncLock _Observation_Synclock

            Dim GSA_GPS, GSA_Glonas, GSA_Galileo, GSA_BeiDou, GST As String
            Dim GSA_DOP_DopFormat As String
            Dim GSA_System As String
            Dim GSA As String

            '---
            'GSA
            GSA_GPS = "$GNGSA,A,0,"

            GSA_DOP_DopFormat = String.Empty
            Dim List_GPS As New Generic.List(Of Integer)
            Dim List_Glonass As New Generic.List(Of Integer)
            Dim List_Galileo As New Generic.List(Of Integer)
            Dim List_BeiDou As New Generic.List(Of Integer)

            SyncLock _letzte_Satelliten_Synclock
                If Not _letzte_Satelliten Is Nothing Then
                    For Each tmpSatellit As ISatellite In _letzte_Satelliten
                        ' Only satellites flagged as used in the solution go into the GSA lists,
                        ' with the same Glonass +65 shift.
                        If tmpSatellit.Used Then
                            Dim PRN As Integer = tmpSatellit.Number
                            Select Case tmpSatellit.SatelliteType
                                Case Interfaces.Gnss.Satellites.SatelliteType.GPS
                                    List_GPS.Add(PRN)
                                Case Interfaces.Gnss.Satellites.SatelliteType.Glonass
                                    List_Glonass.Add(PRN + 65)
                                Case Interfaces.Gnss.Satellites.SatelliteType.Galileo
                                    List_Galileo.Add(PRN)
                                Case Interfaces.Gnss.Satellites.SatelliteType.BeiDou
                                    List_BeiDou.Add(PRN)
                            End Select
                        End If
                    Next 'tmpSatellit
                    ' After the used lists are read, a collection 5000 ms or older is discarded,
                    ' so later runs emit no GSV lines and empty GSA slots until a new update
                    ' arrives.
                    If (New TimeSpan(Now.Ticks - _letzte_Satelliten_Timestamp)).TotalMilliseconds >= 5000 Then _letzte_Satelliten = Nothing
                End If
            End SyncLock

            If (DOP_Extended Is Nothing) Then
                If (DOP Is Nothing) = False Then
                    GSA_DOP_DopFormat = GSA_DOP_DopFormat & (NorbeTia.Basis.Funktionen.Runden(DOP.PDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP.HDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP.VDOP, 1)).ToString.Replace(",", ".")
                Else
                    GSA_DOP_DopFormat &= ",,"
                End If
            Else
                GSA_DOP_DopFormat = GSA_DOP_DopFormat & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.PDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.HDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.VDOP, 1)).ToString.Replace(",", ".")
            End If

            ' Extended DOP takes precedence over plain DOP, each rounded to one decimal; with
            ' neither available, the GSA tail is "0,0,0".
            GSA_System = String.Empty
            If (DOP_Extended Is Nothing) Then
                If (DOP Is Nothing) = False Then
                    GSA_System = GSA_System & (NorbeTia.Basis.Funktionen.Runden(DOP.PDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP.HDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP.VDOP, 1)).ToString.Replace(",", ".")
                Else
                    GSA_System &= "0,0,0"
                End If
            Else
                GSA_System = GSA_System & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.PDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.HDOP, 1)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.VDOP, 1)).ToString.Replace(",", ".")
            End If

            GSA = GSA_GPS
            ' Each GSA line has 14 comma-terminated slots: the first ones hold used numbers, the
            ' rest stay empty, and numbers beyond 14 are not written. PDOP, HDOP and VDOP follow,
            ' then system id 1 for GPS, 2 for Glonass, 3 for Galileo and 4 for BeiDou. All four
            ' lines are emitted even when their list is empty.
            For i As Integer = 0 To 13
                If i <= List_GPS.Count - 1 Then GSA &= List_GPS(i).ToString
                GSA &= ","
            Next
            GSA &= GSA_System & ",1"
            NmeaDatensaetze.Add(GSA)

            GSA = GSA_GPS
            For i As Integer = 0 To 13
                If i <= List_Glonass.Count - 1 Then GSA &= List_Glonass(i).ToString
                GSA &= ","
            Next
            GSA &= GSA_System & ",2"
            NmeaDatensaetze.Add(GSA)

            GSA = GSA_GPS
            For i As Integer = 0 To 13
                If i <= List_Galileo.Count - 1 Then GSA &= List_Galileo(i).ToString
                GSA &= ","
            Next
            GSA &= GSA_System & ",3"
            NmeaDatensaetze.Add(GSA)

            GSA = GSA_GPS
            For i As Integer = 0 To 13
                If i <= List_BeiDou.Count - 1 Then GSA &= List_BeiDou(i).ToString
                GSA &= ","
            Next
            GSA &= GSA_System & ",4"
            NmeaDatensaetze.Add(GSA)

            '---------------------------
            'GGA - fix information.
            Dim GGA As String = "$GPGGA,"
            'Zeit
            If Not (Zeit Is Nothing) Then
                ' GPS time is written as hhmmss with ".00", so 9:05:07 becomes "090507.00";
                ' without a time observation the field stays empty.
                GGA &= Zeit.GpsTime.Hour.ToString.PadLeft(2, "0"c) & Zeit.GpsTime.Minute.ToString.PadLeft(2, "0"c) & Zeit.GpsTime.Second.ToString.PadLeft(2, "0"c) & ".00,"
            Else
                GGA &= ","
            End If
            If Not (Koordinaten Is Nothing) Then
                ' Both coordinates arrive in radians and are converted to degrees and minutes by
                ' Trimble_TPSDK_Koordinate_zu_NMEA_Koordinate.
                Dim Latitude As Decimal = Trimble_TPSDK_Koordinate_zu_NMEA_Koordinate(CDec(Koordinaten.Coordinates.Latitude))
                Dim Longitude As Decimal = Trimble_TPSDK_Koordinate_zu_NMEA_Koordinate(CDec(Koordinaten.Coordinates.Longitude))
                ' Latitude is written as converted. For longitude, the integer part is padded to
                ' five digits and the fraction, rounded to 8 places, is appended without its
                ' leading zero; 1312.34567 becomes "01312.34567". Replace turns a culture decimal
                ' comma into a point.
                GGA &= Latitude.ToString.Replace(",", ".") & ",N," & (Math.Floor(CDbl(Longitude))).ToString.PadLeft(5, "0"c) & (NorbeTia.Basis.Funktionen.Runden(CDbl(Longitude) - (Math.Floor(CDbl(Longitude))), 8)).ToString.Substring(1).Replace(",", ".") & ",E,"
            Else
                GGA &= ",N,,E,"
            End If
            ' The fix-quality field is written as 0, and the satellite count is the sum of the
            ' four used lists.
            GGA &= "0,"
            GGA &= (List_GPS.Count + List_Glonass.Count + List_Galileo.Count + List_BeiDou.Count).ToString & ","

            ' HDOP follows the same precedence as in GSA, extended DOP before plain DOP, and is
            ' left empty when neither exists.
            If (DOP_Extended Is Nothing) Then
                If (DOP Is Nothing) = False Then
                    GGA &= (NorbeTia.Basis.Funktionen.Runden(DOP.HDOP, 1)).ToString.Replace(",", ".") & ","
                Else
                    GGA &= ","
                End If
            Else
                GGA &= (NorbeTia.Basis.Funktionen.Runden(DOP_Extended.HDOP, 1)).ToString.Replace(",", ".") & ","
            End If
            If Not (Koordinaten Is Nothing) Then
                ' Height is rounded to three decimals, and the following geoid separation field is
                ' written as "0,M".
                GGA &= (NorbeTia.Basis.Funktionen.Runden(Koordinaten.Coordinates.Height, 3)).ToString.Replace(",", ".") & ",M,"
            Else
                GGA &= ",M,"
            End If
            GGA &= "0,M,"
            If (Not CorrectionAge Is Nothing) Then
                ' Correction age is given in seconds with one decimal, so 3.26 s becomes "3.3";
                ' the field is empty when no correction age has arrived.
                GGA &= CorrectionAge.Age.TotalSeconds.ToString("0.0").Replace(",", ".") & ","
            Else
                GGA &= ","
            End If

            SyncLock _Referenzstation_SyncLock
                ' The reference station ID from the RTK event fills the last GGA field and is
                ' empty while no survey is running.
                GGA &= _Referenzstation
            End SyncLock
            NmeaDatensaetze.Add(GGA)

            '-----
            'GST
            If Not (KQ Is Nothing) Then
                ' The first five GST fields stay empty. The latitude and longitude error fields
                ' both take the horizontal precision, and the height field takes the vertical
                ' precision, each rounded to 4 decimals; without a precision observation the fixed
                ' values 7,7,7 are written.
                GST = "$GNGST,,,,,," & _
                    (NorbeTia.Basis.Funktionen.Runden(KQ.HorizontalPrecision, 4)).ToString.Replace(",", ".") & "," & (NorbeTia.Basis.Funktionen.Runden(KQ.HorizontalPrecision, 4)).ToString.Replace(",", ".") & "," & _
                    (NorbeTia.Basis.Funktionen.Runden(KQ.VerticalPrecision, 4)).ToString.Replace(",", ".")
            Else
                GST = "$GNGST,,,,,,7,7,7"
            End If
            NmeaDatensaetze.Add(GST)

            '--------
            'Daten löschen
            Const cMaxGueltigkeitZeit_Datensaetze As Integer = 2500
            ' Ageing runs after the sentences have been built, so a value is used one last time
            ' before being dropped. For example, coordinates last received 3 s ago are still
            ' written now, and the next GGA shows ",N,,E,".
            If (New TimeSpan(Now.Ticks - _letzte_Observation_CorrectionAge_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then CorrectionAge = Nothing
            If (New TimeSpan(Now.Ticks - _letzte_Observation_DOP_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then DOP = Nothing
            If (New TimeSpan(Now.Ticks - _letzte_Observation_DOP_Extended_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then DOP_Extended = Nothing
            If (New TimeSpan(Now.Ticks - _letzte_Observation_Koordinaten_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then Koordinaten = Nothing
            If (New TimeSpan(Now.Ticks - _letzte_Observation_KQ_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then KQ = Nothing
            If (New TimeSpan(Now.Ticks - _letzte_Observation_Zeit_Timestamp)).TotalMilliseconds > cMaxGueltigkeitZeit_Datensaetze Then Zeit = Nothing

        End SyncLock

        '-----------------------------------------------------
        'Abschließen: Checksummen ergänzen und in Ausgabe-Array übertragen
        If NmeaDatensaetze.Count > 0 Then
            ' The batch always holds at least the four GSA lines, GGA and GST. Each line gets "*"
            ' plus the checksum that Funktionen.GetNMEAChecksum computes over the line, and the
            ' batch is then appended under the buffer lock.
            For i As Integer = 0 To NmeaDatensaetze.Count - 1
                NmeaDatensaetze(i) &= "*"
                NmeaDatensaetze(i) &= Funktionen.GetNMEAChecksum(NmeaDatensaetze(i))
            Next
            SyncLock NmeaLines
                NmeaLines.AddRange(NmeaDatensaetze)
            End SyncLock
        End If

    End Sub

    ''' <summary>
    ''' Converts radians to the NMEA ddmm.mmmm form and drops the sign through Math.Abs. For
    ''' example, 48.1234° becomes 48 degrees and 0.1234 × 60 = 7.404 minutes, giving 48 × 100 + 7 +
    ''' 0.404 = 4807.404, rounded to 8 decimals.
    ''' </summary>
    Private Shared Function Trimble_TPSDK_Koordinate_zu_NMEA_Koordinate(ByVal Koordinate As Decimal) As Decimal
        Dim outX1, outX2, outX3 As Decimal

        outX1 = CDec(CDbl(Decimal.Multiply(Koordinate, 180)) / Math.PI)
        outX2 = Math.Abs(outX1)
        outX3 = CDec(Math.Floor(CDbl(outX2)))
        outX2 = Decimal.Multiply(Decimal.Subtract(outX2, outX3), 60)
        outX1 = CDec(Math.Floor(CDbl(outX2)))
        outX1 = Decimal.Add(Decimal.Add(Decimal.Multiply(outX3, 100), outX1), Decimal.Subtract(outX2, outX1))

        Return CDec(NorbeTia.Basis.Funktionen.Runden(CDbl(outX1), 8))

    End Function

    Public Overrides ReadOnly Property KANN_GGA() As Boolean
        Get
            ' NMEA_Messages_erzeugen writes a GGA sentence on every run.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSV() As Boolean
        Get
            ' GSV lines are produced only when satellite data younger than 5000 ms is present.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GSA() As Boolean
        Get
            ' Four GSA sentences, one per constellation, are written on every run.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property KANN_GST() As Boolean
        Get
            ' A GST sentence is written on every run, with fixed values when no precision
            ' observation exists.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            ' Akkuabfrage reads the percentage through Funktionen_Trimble_TPSDK.Batteriestatus.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Verbindungstest() As Boolean
        Get
            ' Verbindungstest below opens the device connection itself when needed and logs the
            ' sensor properties.
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_ControllerNTRIP() As Boolean
        Get
            ' Echtzeitkorrekturen_verbinden honours ControllerNTRIPVerwenden by choosing the
            ' controller internet link.
            Return True
        End Get
    End Property

#End Region 'NMEA

#Region " ProduktEigenschaften"
    ''' <summary>
    ''' Hersteller spezifischer Parameter.
    ''' </summary>
    Public Overrides ReadOnly Property TRIMBLE_TPSDK_Treiber() As Boolean
        Get
            ' Marks this antenna as one driven through the Trimble TPSDK.
            Return True
        End Get
    End Property

#End Region 'ProduktEigenschaften

#Region "Geräteinformationen / Test"
    Public Overrides Sub Verbindungstest()

        ' The log is cleared and reinitialised so that it shows only this test.
        Log_Verbindung.Logeinträge.Clear()
        Log_Verbindung.Init_Verbindungstest()

        Log_Verbindung.Log("prüfe Geräteverbindung...", False)

        ' A connection is opened here only when none exists, and only that one is closed again at
        ' the end, so an active session is left untouched.
        Dim StartetAntenneSelbst As Boolean = Not Antenne_verbunden
        If StartetAntenneSelbst Then
            '------------------------
            'Standard für modernes Trimbel GPS
            Log_Verbindung.Log("Geräteverbindung wird initialisiert...", False)
            Dim myVerbindungsart As ConnectionType = ConnectionType.Usb
            Dim Verbindungsparameter As String = Me.COMPort

            'Eingestellte Variante aktualisieren
            If Me.Verbindungsart = mögliche_Verbindungsarten.Bluetooth Then
                myVerbindungsart = ConnectionType.Serial
            End If
            If Treiber_und_Verbindung_initialisieren(myVerbindungsart, Verbindungsparameter) Then
                Log_Verbindung.Log("Geräteverbindung wird aufgebaut...", False)
                ' The result is not checked, because Antenne_verbunden below reads the actual
                ' connection state.
                Verbindung_öffnen()
            End If
        End If

        If Antenne_verbunden Then
            Log_Verbindung.Log("Geräteverbindung OK!", False)
            Log_Verbindung.Log(String.Empty, False)
            ' Each property is read in its own Try, so a property that is missing or throws shows
            ' "?" while the others are still logged.
            Dim mySSIProperties As SensorProperties.ISsiSensorProperties = _Sensor.GetInterface(Of SensorProperties.ISsiSensorProperties)()


            If mySSIProperties Is Nothing = False Then

                'Sensorname
                Dim tmpName As String = "?"
                Try
                    Dim SensorName As SensorProperties.ISensorNameProperty = mySSIProperties.GetProperty(Of SensorProperties.ISensorNameProperty)()
                    If Not SensorName Is Nothing Then tmpName = SensorName.Value
                Catch ex As Exception
                End Try
                Log_Verbindung.Log("Sensorname: " & tmpName, False)

                'Modellname
                Dim tmpModellname As String = "?"
                Try
                    Dim SensorModel As SensorProperties.ISensorModelProperty = mySSIProperties.GetProperty(Of SensorProperties.ISensorModelProperty)()
                    If Not SensorModel Is Nothing Then tmpModellname = SensorModel.Value
                Catch ex As Exception
                End Try
                Log_Verbindung.Log("Modell: " & tmpModellname, False)

                'Seriennummer
                Dim tmpSerialNumber As String = "?"
                Try
                    Dim SensorSerialNumber As SensorProperties.ISensorSerialNumberProperty = mySSIProperties.GetProperty(Of SensorProperties.ISensorSerialNumberProperty)()
                    If Not SensorSerialNumber Is Nothing Then tmpSerialNumber = SensorSerialNumber.Value
                Catch ex As Exception
                End Try
                Log_Verbindung.Log("SerienNr: " & tmpSerialNumber, False)

                'Firmwareversion
                Dim tmpFirmware As String = "?"
                Try
                    Dim SensorFirmware As SensorProperties.ISensorFirmwareProperty = mySSIProperties.GetProperty(Of SensorProperties.ISensorFirmwareProperty)()
                    If Not SensorFirmware Is Nothing Then tmpFirmware = SensorFirmware.Value
                Catch ex As Exception
                End Try
                Log_Verbindung.Log("Firmware: " & tmpFirmware, False)

                'WarrantyDate
                Dim tmpWarrantyDate As String = "?"
                Try
                    Dim SensorWarrentyDate As SensorProperties.ISensorFirmwareWarrantyDateProperty = mySSIProperties.GetProperty(Of SensorProperties.ISensorFirmwareWarrantyDateProperty)()
                    ' The warranty date value is turned into text with CStr.
                    If Not SensorWarrentyDate Is Nothing Then tmpWarrantyDate = CStr(SensorWarrentyDate.Value)
                Catch ex As Exception
                End Try
                Log_Verbindung.Log("Firmware WarrantyDate: " & tmpWarrantyDate, False)

                Log_Verbindung.Log(String.Empty, False)

            Else
                Log_Verbindung.Log("Antenneneigenschaften konnten nicht ermittelt werden!", True)
            End If

        Else
            Log_Verbindung.Log("Geräteverbindung fehlgeschlagen!", True)
        End If

        If StartetAntenneSelbst Then
            Log_Verbindung.Log("trenne/deinitialisiere Geräteverbindung...", False)
            ' Verbindung_schließen also disposes a non-mock driver, so the next connect creates a
            ' fresh one.
            Verbindung_schließen()
            Log_Verbindung.Log("OK!", False)
        End If

        Log_Verbindung.Log_anzeigen()
    End Sub


#End Region 'Geräteinformationen

#Region "Mountpointliste VRS Varianten"

    Public Overrides ReadOnly Property Mountpointliste_unterstützt() As Boolean
        Get
            ' Reports False even though MountPointRequested can capture a source table.
            Return False
        End Get
    End Property

    Private Sub MountPointRequested(ByVal sender As Object, ByVal e As Interfaces.Gnss.Rtk.MountPointRequestedEventArgs)
        ' Stores the caster's source table when the NTRIP source asks for a mountpoint; no
        ' mountpoint is assigned here.
        _Mountpoints = e.LoadMountPointSourceTable()
    End Sub

#End Region 'Mountpointliste VRS Varianten

#Region "Klassen Eigenschaften"
    ''' <summary>
    ''' Zugriff auf den letzten Fehler.
    ''' </summary>
    Public Property letzter_Fehler() As System.Exception

        Get
            ' Returns the last stored exception.
            Return _letzter_Fehler
        End Get

        Set(ByVal value As System.Exception)
            ' Nothing is ignored, so the previous error remains; every other assignment stores the
            ' exception and shows an error dialog.
            If value Is Nothing Then Exit Property

            _letzter_Fehler = value
            NorbeTia.Basis.Funktionen.Fehlerdialog(value, "Trimble - GNSS - Fehlermeldung:")
        End Set
    End Property

#End Region 'Klassen Eigenschaften

End Class
