' Drives a Trimble total station through the Trimble SSI (TPSDK) interfaces: it opens and closes
' the connection, turns the instrument, measures distance and angles, picks the prism or
' reflectorless target, searches for and locks onto prisms, and controls joystick, track light,
' tilt and tracking. One sensor and one driver object are created by
' Tachymetertreiber_initialisieren, so that call comes first, then TachymeterVerbindung_öffnen,
' and TachymeterVerbindung_schließen comes last. Each device interface is fetched lazily from the
' sensor and cached in a field until the cache is emptied on opening or closing. Long operations
' start with Begin calls whose callbacks only raise flag fields, and the caller polls those flags
' while pumping Windows messages. Exceptions worth reporting go through letzter_Fehler, whose
' setter shows a German message and writes a log. Settings and the selected prism come from the
' driver object given to the constructor and from Parameter.
Imports Trimble.Ssi.Connection
Imports TPSDKTargets = Trimble.Ssi.Interfaces.TotalStation.Targets
Imports TPSDKMeasurement = Trimble.Ssi.Interfaces.TotalStation.Observations
Imports NorbeTia.Basis
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Schnittstellen

''' <summary>
''' Most public device methods first compare Verbindungsstatus with ConnectionState.Good and return
''' a failure value (False or -1) when it differs; exceptions are mostly caught and stored in
''' letzter_Fehler rather than rethrown.
''' </summary>
Public Class Tachymeter_Trimble_TPSDK

    ''' <summary>
    ''' Fixed at True, so Messen and Prismensuche take their Begin/End branches with polling loops
    ''' instead of the blocking SetTarget and Search calls.
    ''' </summary>
    Private Shared ReadOnly Property asynchrone_Funktionen_nutzen() As Boolean
        Get
            Return True
        End Get
    End Property

#Region " Sensor und Treiber "

    '-----------------------------------------------------------------------------------------------
    'Tachymeter initialisieren
    ' in der neueren TPSDK-Version werden die Aufträge an das Gerät für bestimmte Funktionen über eigene Interfaces
    ' abgewickelt; theoretisch braucht bei Funktionsaufruf also nur das entsprechende Interface abgerufen werden
    ' praktisch schlägt 'ich senge nur die ersten x Funktionsaufrufe fehl - leider werden Funktionsaufrufe aus dem
    ' null-Verweis-Exception-Handler noch dem Gerät zugeordnet. Insofern hält man zur Zeit beim Aufruf durch die
    ' gezielte Nutzung des Interfaces ein dauerhaftes Zwischenspeichern für sinnvoll
    Private _Sensor As Trimble.Ssi.ISensor
    ''' <summary>
    ''' Passed to Funktionen_Trimble_TPSDK.CreateSensor together with the DLL path; Dispose_Driver
    ''' disposes it, except for mock drivers, and sets it to Nothing.
    ''' </summary>
    Private _Driver As Trimble.Ssi.IDriver
    ''' <summary>
    ''' Handed to ConnectionSettings_initialisieren during driver initialisation and then to
    ''' Verbindung_öffnen, so both calls work on the same settings object.
    ''' </summary>
    Private _myConnectionSettings As ConnectionSettings

#Region " Interface-Abrufe "

#Region " Interface-TPSDK 'Target' "

    ''' <summary>
    ''' Cache for the target interface; Nothing means not fetched yet or not available on this
    ''' sensor.
    ''' </summary>
    Private _SensorInterface_Target As Trimble.Ssi.Interfaces.TotalStation.Targets.ISsiTargets = Nothing
    Private Property SensorInterface_Target() As Trimble.Ssi.Interfaces.TotalStation.Targets.ISsiTargets
        Get
            ' Fetches the interface on the first read; a failing GetInterface is swallowed and
            ' leaves the field Nothing, so the next read tries again and every caller has to allow
            ' for Nothing.
            If (IsNothing(_SensorInterface_Target) = True) Then
                Try
                    _SensorInterface_Target = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.TotalStation.Targets.ISsiTargets)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Target
        End Get
        Set(value As Trimble.Ssi.Interfaces.TotalStation.Targets.ISsiTargets)
            ' The setter is called only by Interfaches_im_Cache_leeren to clear the cache.
            _SensorInterface_Target = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'Measurement' "

    ''' <summary>
    ''' Measurement interface, same lazy pattern; Messen uses it for parameter creation and
    ''' BeginMeasure/EndMeasure, Messung_abbrechen for CancelMeasure.
    ''' </summary>
    Private _SensorInterface_Measurement As TPSDKMeasurement.ISsiMeasurement = Nothing
    Private Property SensorInterface_Measurement() As TPSDKMeasurement.ISsiMeasurement
        Get
            If (IsNothing(_SensorInterface_Measurement) = True) Then
                Try
                    _SensorInterface_Measurement = _Sensor.GetInterface(Of TPSDKMeasurement.ISsiMeasurement)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Measurement
        End Get
        Set(value As TPSDKMeasurement.ISsiMeasurement)
            _SensorInterface_Measurement = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'Servo' "

    ''' <summary>
    ''' Servo interface, same lazy pattern; used only by Anfahren.
    ''' </summary>
    Private _SensorInterface_Servo As Trimble.Ssi.Interfaces.Servo.ISsiServo = Nothing
    Private Property SensorInterface_Servo() As Trimble.Ssi.Interfaces.Servo.ISsiServo
        Get
            If (IsNothing(_SensorInterface_Servo) = True) Then
                Try
                    _SensorInterface_Servo = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.Servo.ISsiServo)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Servo
        End Get
        Set(value As Trimble.Ssi.Interfaces.Servo.ISsiServo)
            _SensorInterface_Servo = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'TrackLight' "

    ''' <summary>
    ''' Track light interface, same lazy pattern; used by Tracklight_An_Aus and Tracklight_Status.
    ''' </summary>
    Private _SensorInterface_Tracklight As Trimble.Ssi.Interfaces.TotalStation.ISsiTrackLight = Nothing
    Private Property SensorInterface_Tracklight() As Trimble.Ssi.Interfaces.TotalStation.ISsiTrackLight
        Get
            If (IsNothing(_SensorInterface_Tracklight) = True) Then
                Try
                    _SensorInterface_Tracklight = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.TotalStation.ISsiTrackLight)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Tracklight
        End Get
        Set(value As Trimble.Ssi.Interfaces.TotalStation.ISsiTrackLight)
            _SensorInterface_Tracklight = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'Joystick' "

    ''' <summary>
    ''' Joystick interface, same lazy pattern; used by Joystick_An_Aus and
    ''' Joystick_Geschwindigkeit_ändern.
    ''' </summary>
    Private _SensorInterface_Joystick As Trimble.Ssi.Interfaces.Joystick.ISsiJoystick = Nothing
    Private Property SensorInterface_Joystick() As Trimble.Ssi.Interfaces.Joystick.ISsiJoystick
        Get
            If (IsNothing(_SensorInterface_Joystick) = True) Then
                Try
                    _SensorInterface_Joystick = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.Joystick.ISsiJoystick)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Joystick
        End Get
        Set(value As Trimble.Ssi.Interfaces.Joystick.ISsiJoystick)
            _SensorInterface_Joystick = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'Search' "

    ''' <summary>
    ''' Search interface, same lazy pattern; used by Prismensuche and its completion callback.
    ''' </summary>
    Private _SensorInterface_Search As Trimble.Ssi.Interfaces.TotalStation.Search.ISsiSearch = Nothing
    Private Property SensorInterface_Search() As Trimble.Ssi.Interfaces.TotalStation.Search.ISsiSearch
        Get
            If (IsNothing(_SensorInterface_Search) = True) Then
                Try
                    _SensorInterface_Search = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.TotalStation.Search.ISsiSearch)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Search
        End Get
        Set(value As Trimble.Ssi.Interfaces.TotalStation.Search.ISsiSearch)
            _SensorInterface_Search = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'Tilt' "

    ''' <summary>
    ''' Tilt interface, same lazy pattern; read only by Neigungssensor_ermittle_Position.
    ''' </summary>
    Private _SensorInterface_Tilt As Trimble.Ssi.Interfaces.Tilt.ISsiTilt = Nothing
    Private Property SensorInterface_Tilt() As Trimble.Ssi.Interfaces.Tilt.ISsiTilt
        Get
            If (IsNothing(_SensorInterface_Tilt) = True) Then
                Try
                    _SensorInterface_Tilt = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.Tilt.ISsiTilt)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_Tilt
        End Get
        Set(value As Trimble.Ssi.Interfaces.Tilt.ISsiTilt)
            _SensorInterface_Tilt = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'PPM' "

    ''' <summary>
    ''' PPM correction interface, same lazy pattern; PPM reads its refractive index and carrier wave
    ''' length when it is present.
    ''' </summary>
    Private _SensorInterface_PPMCorrectionParameter As Trimble.Ssi.Interfaces.ISsiPpmCorrectionParameter = Nothing
    Private Property SensorInterface_PPMCorrectionParameter() As Trimble.Ssi.Interfaces.ISsiPpmCorrectionParameter
        Get
            If (IsNothing(_SensorInterface_PPMCorrectionParameter) = True) Then
                Try
                    _SensorInterface_PPMCorrectionParameter = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.ISsiPpmCorrectionParameter)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_PPMCorrectionParameter
        End Get
        Set(value As Trimble.Ssi.Interfaces.ISsiPpmCorrectionParameter)
            _SensorInterface_PPMCorrectionParameter = value
        End Set
    End Property

#End Region

#Region " Interface-TPSDK 'IdleAngles' "

    ''' <summary>
    ''' Idle angle interface, same lazy pattern; read only by GetIdleAngles.
    ''' </summary>
    Private _SensorInterface_IdleAngles As Trimble.Ssi.Interfaces.TotalStation.ISsiIdleAngles = Nothing
    Private Property SensorInterface_IdleAngles() As Trimble.Ssi.Interfaces.TotalStation.ISsiIdleAngles
        Get
            If (IsNothing(_SensorInterface_IdleAngles) = True) Then
                Try
                    _SensorInterface_IdleAngles = _Sensor.GetInterface(Of Trimble.Ssi.Interfaces.TotalStation.ISsiIdleAngles)()
                Catch ex As Exception

                End Try
            End If
            Return _SensorInterface_IdleAngles
        End Get
        Set(value As Trimble.Ssi.Interfaces.TotalStation.ISsiIdleAngles)
            _SensorInterface_IdleAngles = value
        End Set
    End Property

#End Region

#End Region

    ' Statusdaten abrufen
    <CLSCompliant(False)>
    Public Function Verbindungsstatus() As ConnectionState
        ' Delegates to the shared helper with the current sensor; most device methods compare this
        ' result with ConnectionState.Good before touching the sensor.
        Return Funktionen_Trimble_TPSDK.Verbindungsstatus(_Sensor)
    End Function
    Public Function GetSensorName() As String
        Return Funktionen_Trimble_TPSDK.GetSensorName(_Sensor)
    End Function
    Public Function Batteriestatus() As Double
        Batteriestatus = Funktionen_Trimble_TPSDK.Batteriestatus(_Sensor, Me.letzter_Fehler)
    End Function

    ' Tachymetertreiber initialisieren - Speichern des Objektes eines geöffneten Driver-Objektes
    <CLSCompliant(False)>
    Public Function Tachymetertreiber_initialisieren(ByVal Tachymeter_DLL_Pfad As String, ByVal Verbindungsart As ConnectionType, Optional ByVal Verbindungsparameter1 As String = "") As Boolean
        ' Creates sensor and driver, then builds the connection settings. Returns False when no
        ' sensor is created, when the settings helper reports failure, or when any step throws,
        ' the exception then being stored in letzter_Fehler.
        Try
            _Sensor = Funktionen_Trimble_TPSDK.CreateSensor(Tachymeter_DLL_Pfad, Me.letzter_Fehler, _Driver)
            If (IsNothing(_Sensor) = True) Then Return False

            ' A sensor whose type name contains '.mock' in any case is connected as Mock, whatever
            ' connection type the caller asked for.
            If (Me._Sensor.ToString().ToLower.Contains(".mock") = True) Then
                Verbindungsart = ConnectionType.Mock
            End If

            'Wenn Verbindungsart 'Bluetooth' ist, dann wird bei 'ConnectionType.Bluetooth' der
            'Haken 'Sensor Bluetooth-Verbindung ermöglichen' bereits vorausgesetzt. Zudem erscheint
            'in der Geräteliste auch der Erfassungs-PC, den man abfragen soll. Der Namen dieses
            'PC berechnet sich aus Sensorprefix + '-Windows Mobile Phone'. Da ist die Interaktion
            'mit dem Benutzer komplex. Man wählt 'ConnectionType.Bluetooth_DeviceAddress' und gibt
            'die zufällige Bluetooth-Adresse des gekoppelten Sensors mit. Die kann man dann
            'ansprechen und etwas Sand streuen.
            If (Verbindungsart = ConnectionType.Bluetooth) Then
                ' The caller's Verbindungsparameter1 is replaced by the stored Bluetooth device
                ' address, so a parameter passed together with ConnectionType.Bluetooth has no
                ' effect.
                Verbindungsart = ConnectionType.Bluetooth_DeviceAddress
                Verbindungsparameter1 = Parameter.Verbindung.Bluetooth_DeviceAddress
            End If
            ' The function result is whatever the settings helper returns; _myConnectionSettings
            ' is the object TachymeterVerbindung_öffnen later opens with.
            Tachymetertreiber_initialisieren = Funktionen_Trimble_TPSDK.ConnectionSettings_initialisieren(Verbindungsart, Verbindungsparameter1, Me._Sensor, Me._myConnectionSettings, Me.letzter_Fehler)

        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return False
        End Try

    End Function
    Public Function TachymeterVerbindung_öffnen() As Boolean

        'Interface im Cache löschen
        Interfaches_im_Cache_leeren()

        ' Cached interfaces are dropped first so none from an earlier connection is reused; the
        ' connection is then opened with the prepared settings and a timeout argument of 45.
        Dim tmpVerbindungOffen As Boolean = Funktionen_Trimble_TPSDK.Verbindung_öffnen(_Sensor, Me._myConnectionSettings, Me.letzter_Fehler, 45)
        If (tmpVerbindungOffen = False) Then
            Try
                ' On failure the sensor is disposed, given 500 ms, released, and the driver is
                ' disposed too. _Sensor is assigned only in Tachymetertreiber_initialisieren, so a
                ' new attempt after this has to start there.
                DirectCast(_Sensor, IDisposable).Dispose()
                System.Threading.Thread.Sleep(500)
                _Sensor = Nothing
            Catch ex As Exception

            End Try
            Dispose_Driver()
            Return False
        End If

        Return tmpVerbindungOffen
    End Function
    ''' <summary>
    ''' Interfaces im Cache löschen - empfohlen vor dem Aufruf von ui.Sensor.Dispose()
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Interfaches_im_Cache_leeren()
        ' Sets each cached interface to Nothing so the next property read fetches it again from
        ' the current sensor.
        Me.SensorInterface_IdleAngles = Nothing
        Me.SensorInterface_Joystick = Nothing
        Me.SensorInterface_Measurement = Nothing
        Me.SensorInterface_PPMCorrectionParameter = Nothing
        Me.SensorInterface_Search = Nothing
        Me.SensorInterface_Servo = Nothing
        Me.SensorInterface_Target = Nothing
        Me.SensorInterface_Tilt = Nothing
        Me.SensorInterface_Tracklight = Nothing
        ' The tracking interface has no lazy property, so its field is cleared directly; assigning
        ' Nothing to the WithEvents field also unhooks _TrackingInterface_NewTrackingObservations.
        Me._SensorInterface_Tracking = Nothing
    End Sub
    Public Sub TachymeterVerbindung_schließen()
        'Interface im Cache löschen
        Interfaches_im_Cache_leeren()

        ' Closes with a timeout argument of 30 after the cache is emptied and then releases the
        ' driver; unlike the failure path of TachymeterVerbindung_öffnen, _Sensor keeps its
        ' reference here.
        Funktionen_Trimble_TPSDK.Verbindung_schließen(_Sensor, Me.letzter_Fehler, 30)
        Dispose_Driver()
    End Sub
    Private Sub Dispose_Driver()
        Try
            If (IsNothing(_Driver) = False) Then
                ' Drivers whose display name contains 'mock' are not disposed, but the reference
                ' is dropped in both cases; a real driver gets 250 ms after Dispose. Any exception
                ' on the way is swallowed.
                If (_Driver.Information.DisplayName.ToLower.Contains("mock") = False) Then
                    DirectCast(_Driver, IDisposable).Dispose()
                    System.Threading.Thread.Sleep(250)
                End If
                _Driver = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub


    ' Punkt anfahren
    Public Enum Anfahren_mögliche_Arten
        ''' <summary>
        ''' Hz_anfahren turns only the horizontal direction; Hz_V_anfahren, the default, turns
        ''' direction and zenith together.
        ''' </summary>
        Hz_anfahren
        Hz_V_anfahren
    End Enum
    Public Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double, Optional Anfahren_Art As Anfahren_mögliche_Arten = Anfahren_mögliche_Arten.Hz_V_anfahren)
        ' Without a Good connection or without a servo interface the call silently does nothing;
        ' exceptions from the SDK go to letzter_Fehler and the method returns normally.
        If (Me.Verbindungsstatus() <> ConnectionState.Good) Then Exit Sub

        Try
            If (IsNothing(SensorInterface_Servo) = False) Then
                If (Anfahren_Art = Anfahren_mögliche_Arten.Hz_V_anfahren) Then
                    Dim TuneTo As Trimble.Ssi.Interfaces.Servo.ITurnToParameterAngle
                    TuneTo = DirectCast(SensorInterface_Servo.CreateTurnToParameter(Trimble.Ssi.Interfaces.Servo.TurnToParameterType.Angles), Trimble.Ssi.Interfaces.Servo.ITurnToParameterAngle)

                    ' Both angles go through Gradmaß_zu_Bogenmaß; SphericalAngles receives the
                    ' direction first and the zenith second, the same order getWinkel reads
                    ' HorizontalAngle and VerticalAngle back.
                    TuneTo.Angles = New Trimble.Ssi.SphericalAngles(Gradmaß_zu_Bogenmaß(dRichtung), Gradmaß_zu_Bogenmaß(dZenit))
                    SensorInterface_Servo.TurnTo(TuneTo)
                Else
                    Dim TuneTo As Trimble.Ssi.Interfaces.Servo.ITurnToParameterHorizontalAngle
                    TuneTo = DirectCast(SensorInterface_Servo.CreateTurnToParameter(Trimble.Ssi.Interfaces.Servo.TurnToParameterType.HorizontalAngle), Trimble.Ssi.Interfaces.Servo.ITurnToParameterHorizontalAngle)

                    ' Only the horizontal angle is passed in this branch; dZenit takes no part in
                    ' it.
                    TuneTo.HorizontalAngle = Gradmaß_zu_Bogenmaß(dRichtung)
                    SensorInterface_Servo.TurnTo(TuneTo)
                End If
            End If

        Catch ex As Exception
            Me.letzter_Fehler = ex
        End Try

    End Sub


    ' Messung - Einzelpunktmessung im Vermessungsmodus
    Public Enum Messmodus
        ''' <summary>
        ''' Reflektorlos and Winkel both measure with a DirectReflex target, Infrarot with a prism
        ''' target; Winkel requests AngleAndOrDistance, the other two AngleAndDistance.
        ''' </summary>
        Reflektorlos
        Infrarot
        Winkel
    End Enum
    Public Function Messen(ByVal Messmodus As Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean

        ' Outputs are zeroed first, so the early returns leave 0 in all three.
        dStrecke = 0 : dRichtung = 0 : dZenit = 0
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False
        ' Reentry guard: the wait loops below call DoEvents, so a UI event can call Messen again
        ' while a measurement runs, and that call returns False at once. Each exit path below
        ' clears the flag again.
        If (_Messung_läuft = True) Then Return False

        _Messung_läuft = True
        Try
            Dim tmpMessung_Parameter As TPSDKMeasurement.MeasurementSettings
            Dim tmpMessung_Abschluss As TPSDKMeasurement.IObservationContainer
            Dim tmpMessung_Stoppuhr As Stopwatch
            Dim tmpSetTarget_Info As System.IAsyncResult = Nothing

            ' Inside this block, members starting with a dot, such as .Messmodus_Genauigkeit,
            ' belong to the driver object from the constructor, except within the nested With
            ' blocks on targets.
            With Treiber
                ' Parameterobjekt instanzieren
                If (Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Winkel) Then
                    tmpMessung_Parameter = New TPSDKMeasurement.MeasurementSettings(TPSDKMeasurement.MeasurementType.AngleAndOrDistance)
                Else
                    Dim tmpMessung_Parameter_Liste As New List(Of TPSDKMeasurement.IMeasurementParameter)

                    ' wenn sich die Messmodusgenauigkeit (Standard/Schnell) ändert, Parameter nochmal einstellen
                    If (Treiber.unterstützt_Messmodus_Genauigkeit = True) Then
                        Try
                            ' Parameter types are queried for AngleAndDistance; any exception
                            ' inside the loop ends it, and the settings are built from the
                            ' parameters added before the failure.
                            For Each tmpParameterTyp As TPSDKMeasurement.MeasurementParameterType In SensorInterface_Measurement.ListSupportedMeasurementParameterTypes(TPSDKMeasurement.MeasurementType.AngleAndDistance)
                                Select Case tmpParameterTyp
                                    Case TPSDKMeasurement.MeasurementParameterType.DistancePrecision
                                        Dim tmpParm_DistancePrecision As TPSDKMeasurement.IMeasurementParameterDistancePrecision
                                        tmpParm_DistancePrecision = DirectCast(SensorInterface_Measurement.CreateMeasurementParameter(TPSDKMeasurement.MeasurementParameterType.DistancePrecision), TPSDKMeasurement.IMeasurementParameterDistancePrecision)
                                        ' Target standard deviation, worked: it starts at 0.003.
                                        ' Standard keeps 0.003 unless the device minimum is
                                        ' larger, so a minimum of 0.005 gives 0.005 and a minimum
                                        ' of 0.001 keeps 0.003. Schnell takes the device maximum
                                        ' outright. Any other value leaves 0.003.
                                        Dim tmpStdDev_Soll As Double = 0.003
                                        Select Case .Messmodus_Genauigkeit
                                            Case Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Standard
                                                If (tmpParm_DistancePrecision.StandardDeviationMinLimit > tmpStdDev_Soll) Then
                                                    tmpStdDev_Soll = tmpParm_DistancePrecision.StandardDeviationMinLimit
                                                End If
                                            Case Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Schnell
                                                tmpStdDev_Soll = tmpParm_DistancePrecision.StandardDeviationMaxLimit
                                        End Select

                                        ' The precision parameter is sent only when it differs
                                        ' from the value the freshly created parameter carries,
                                        ' whereas the mode parameter is always added.
                                        If (tmpParm_DistancePrecision.StandardDeviation <> tmpStdDev_Soll) Then
                                            tmpParm_DistancePrecision.StandardDeviation = tmpStdDev_Soll
                                            tmpMessung_Parameter_Liste.Add(tmpParm_DistancePrecision)
                                        End If

                                    Case TPSDKMeasurement.MeasurementParameterType.Mode
                                        Dim tmpParm_Mode As TPSDKMeasurement.IMeasurementParameterMode
                                        tmpParm_Mode = DirectCast(SensorInterface_Measurement.CreateMeasurementParameter(TPSDKMeasurement.MeasurementParameterType.Mode), TPSDKMeasurement.IMeasurementParameterMode)

                                        ' Standard maps to MeasurementMode.Default and Schnell to
                                        ' Fast; for any other value the mode parameter is added as
                                        ' the SDK created it.
                                        Select Case .Messmodus_Genauigkeit
                                            Case Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Standard
                                                tmpParm_Mode.Mode = TPSDKMeasurement.MeasurementMode.Default

                                            Case Trimble_TPSDK_Tachymeter.Messmodus_Genauigkeit_mögliche_Werte.Schnell
                                                tmpParm_Mode.Mode = TPSDKMeasurement.MeasurementMode.Fast
                                        End Select
                                        tmpMessung_Parameter_Liste.Add(tmpParm_Mode)
                                End Select
                            Next tmpParameterTyp
                        Catch ex As Exception

                        End Try
                    End If

                    tmpMessung_Parameter = New TPSDKMeasurement.MeasurementSettings(TPSDKMeasurement.MeasurementType.AngleAndDistance, tmpMessung_Parameter_Liste)
                End If

                ' Target - ggf. Messmodus anpassen
                Me._SetTarget_abgeschlossen = False
                Dim tmpTargetInterface = Me.SensorInterface_Target       ' tmpTargetInterface wird für ein asynchrones Setzen benötigt
                Dim tmpNewTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = Nothing
                Dim tmpOldTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = Nothing

                'analysieren, ob Targetwechsel zwischen Laser/Prisma notwendig ist
                Try
                    ' A failing GetTarget leaves tmpOldTarget Nothing, which the branches below
                    ' treat as no matching target, so a new target is created.
                    tmpOldTarget = tmpTargetInterface.GetTarget()
                Catch ex As Exception

                End Try

                Select Case Messmodus
                    Case Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos, Tachymeter_Trimble_TPSDK.Messmodus.Winkel
                        ' Only a missing or non-DirectReflex target is replaced; a DirectReflex
                        ' target already set is kept as it is, with its laser pointer state.
                        If (IsNothing(tmpOldTarget) = True OrElse (tmpOldTarget.TargetType <> Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.DirectReflex)) Then
                            tmpNewTarget = tmpTargetInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.DirectReflex)

                            With DirectCast(tmpNewTarget, TPSDKTargets.IDirectReflexTarget)
                                ' In this branch the current target is not DirectReflex, so
                                ' Laserpointer_Status returns False and the new target starts with
                                ' the laser pointer off.
                                .UseLaserPointer = Me.Laserpointer_Status()
                            End With

                        End If

                    Case Else
                        ' With lock support the target depends on the selected prism ID; without
                        ' it a plain Prism target is used.
                        If (Treiber.unterstützt_Prisma_einloggen = True) Then

                            'Prismentyp (Prisma-ID, <""> als Defaultwert) im String tmp_Prisma bereitstellen

                            Dim tmpPrisma As Parameter.Prisma_aus_XML = Treiber.gewähltes_Prisma()
                            Dim tmp_Prisma As String = String.Empty
                            ' Prism ID normalisation: Nothing, a blank ID or a non-numeric one
                            ' such as 'A1' all end as an empty string, and ' 3 ' becomes '3'. An
                            ' empty result selects a PrismAdvanced target, a numeric one an ID
                            ' target.
                            If (IsNothing(tmpPrisma) = False) AndAlso (String.IsNullOrEmpty(tmpPrisma.ID) = False) Then
                                tmp_Prisma = tmpPrisma.ID.Trim
                                If (tmp_Prisma <> String.Empty) Then
                                    If (IsNumeric(tmp_Prisma) = False) Then tmp_Prisma = String.Empty
                                End If
                            End If

                            If (tmp_Prisma = String.Empty) Then
                                tmpNewTarget = tmpTargetInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.PrismAdvanced)

                                With DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget)
                                    ' With automatic locking the working mode is Lock when the
                                    ' target supports it, otherwise NoTrack; without automatic
                                    ' locking it is NoTrack.
                                    If (Tachymeter_Basis.automatisch_Einloggen = True) Then
                                        If (.IsSupported(TPSDKTargets.WorkingMode.Lock)) Then
                                            .WorkingMode = TPSDKTargets.WorkingMode.Lock
                                        Else
                                            .WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                                        End If
                                    Else
                                        .WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                                    End If
                                End With

                                ' If the instrument already has a PrismAdvanced target in the same
                                ' working mode, the new target is dropped so no SetTarget is sent.
                                If (IsNothing(tmpOldTarget) = False AndAlso (tmpOldTarget.TargetType = TPSDKTargets.TargetType.PrismAdvanced)) Then
                                    Dim tmpAdvancedTarget As TPSDKTargets.IPrismAdvancedTarget = DirectCast(tmpOldTarget, TPSDKTargets.IPrismAdvancedTarget)
                                    Dim tmpNewAdvancedTarget As TPSDKTargets.IPrismAdvancedTarget = DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget)
                                    If (tmpAdvancedTarget.WorkingMode = tmpNewAdvancedTarget.WorkingMode) Then
                                        tmpNewTarget = Nothing
                                    End If
                                End If
                            Else
                                ' With a numeric ID, MultiTrackPrism is used when the instrument
                                ' lists it, otherwise Trimble360; both carry the ID as TargetId.
                                Dim tmplistTargetTypes As IEnumerable(Of TPSDKTargets.TargetType) = tmpTargetInterface.ListSupportedTargetTypes
                                If (tmplistTargetTypes.Contains(TPSDKTargets.TargetType.MultiTrackPrism)) Then
                                    tmpNewTarget = tmpTargetInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.MultiTrackPrism)
                                    With DirectCast(tmpNewTarget, TPSDKTargets.ITrimbleMultiTrackTarget)
                                        Dim tmpChecIDMode As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TRIMBLE_CheckIDModus)
                                        ' Here setting '0' gives CheckFullLock and every other
                                        ' value gives DisableCheckIdLock; the Trimble360 branch
                                        ' uses Trimble360CheckIdMode_aus_Einstellung, which also
                                        ' knows a third mode.
                                        If (tmpChecIDMode = "0") Then
                                            .CheckIdMode = TPSDKTargets.TrimbleMultiTrackCheckIdMode.CheckFullLock
                                        Else
                                            .CheckIdMode = TPSDKTargets.TrimbleMultiTrackCheckIdMode.DisableCheckIdLock
                                        End If
                                        ' CInt rounds a numeric string with decimals, which
                                        ' IsNumeric above accepts, so an ID '3.6' becomes 4.
                                        DirectCast(tmpNewTarget, TPSDKTargets.IPrismIdTarget).TargetId = CInt(tmp_Prisma)
                                        If (Tachymeter_Basis.automatisch_Einloggen = True) Then
                                            ' Without automatic locking ConstrainX is set only
                                            ' when listed as supported; otherwise the working mode
                                            ' stays as CreateTarget made it. The Trimble360 branch
                                            ' sets ConstrainX without that check.
                                            DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.Lock
                                        ElseIf (DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget).ListSupportedWorkingModes().Contains(TPSDKTargets.WorkingMode.ConstrainX) = True) Then
                                            DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.ConstrainX
                                        End If
                                    End With
                                    ' The new MultiTrack target is dropped when the current one
                                    ' already has the same check mode, ID and working mode, so no
                                    ' redundant SetTarget is sent.
                                    If (IsNothing(tmpOldTarget) = False AndAlso (tmpOldTarget.TargetType = TPSDKTargets.TargetType.MultiTrackPrism)) Then
                                        Dim tmpMT As TPSDKTargets.ITrimbleMultiTrackTarget = DirectCast(tmpOldTarget, TPSDKTargets.ITrimbleMultiTrackTarget)
                                        Dim tmpNewMT As TPSDKTargets.ITrimbleMultiTrackTarget = DirectCast(tmpNewTarget, TPSDKTargets.ITrimbleMultiTrackTarget)
                                        If (tmpMT.CheckIdMode = tmpNewMT.CheckIdMode) AndAlso (DirectCast(tmpMT, TPSDKTargets.IPrismIdTarget).TargetId = DirectCast(tmpNewMT, TPSDKTargets.IPrismIdTarget).TargetId) AndAlso (DirectCast(tmpMT, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = DirectCast(tmpNewMT, TPSDKTargets.IPrismAdvancedTarget).WorkingMode) Then
                                            tmpNewTarget = Nothing
                                        End If
                                    End If
                                Else
                                    tmpNewTarget = tmpTargetInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.Trimble360)

                                    With DirectCast(tmpNewTarget, TPSDKTargets.ITrimble360Target)
                                        .CheckIdMode = Trimble360CheckIdMode_aus_Einstellung()
                                        DirectCast(tmpNewTarget, TPSDKTargets.IPrismIdTarget).TargetId = CInt(tmp_Prisma)
                                        If (Tachymeter_Basis.automatisch_Einloggen = True) Then
                                            DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.Lock
                                        Else
                                            DirectCast(tmpNewTarget, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.ConstrainX
                                        End If
                                    End With

                                    ' Same comparison for Trimble360: equal check mode, ID and
                                    ' working mode mean no target change.
                                    If (IsNothing(tmpOldTarget) = False AndAlso (tmpOldTarget.TargetType = TPSDKTargets.TargetType.Trimble360)) Then
                                        Dim tmp360 As TPSDKTargets.ITrimble360Target = DirectCast(tmpOldTarget, TPSDKTargets.ITrimble360Target)
                                        Dim tmpNew360 As TPSDKTargets.ITrimble360Target = DirectCast(tmpNewTarget, TPSDKTargets.ITrimble360Target)
                                        If (tmp360.CheckIdMode = tmpNew360.CheckIdMode) AndAlso (DirectCast(tmp360, TPSDKTargets.IPrismIdTarget).TargetId = DirectCast(tmpNew360, TPSDKTargets.IPrismIdTarget).TargetId) AndAlso (DirectCast(tmp360, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = DirectCast(tmpNew360, TPSDKTargets.IPrismAdvancedTarget).WorkingMode) Then
                                            tmpNewTarget = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            ' Without lock support an existing Prism target is kept, and any other
                            ' target, or none, is replaced by a plain Prism target.
                            If (IsNothing(tmpOldTarget) = False AndAlso (tmpOldTarget.TargetType = TPSDKTargets.TargetType.Prism)) Then
                                ' Prismen-Target steht
                            Else
                                tmpNewTarget = tmpTargetInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.Prism)
                            End If
                        End If

                End Select

                ' tmpNewTarget is Nothing whenever the current target already matches, so the
                ' instrument is only asked to change for a real difference.
                If (IsNothing(tmpNewTarget) = False) Then
                    '------------------------------------------------------------------------
                    '30 Sek. (30's Timeout innerhalb BeginSetTarget?)
                    If asynchrone_Funktionen_nutzen Then
                        ' The callback only raises a flag; the loop polls it every 10 ms while
                        ' pumping messages, and after 30000 ms returns False without calling
                        ' EndSetTarget.
                        tmpSetTarget_Info = tmpTargetInterface.BeginSetTarget(tmpNewTarget, AddressOf SetTarget_abgeschlossen, Nothing)
                        Dim tmpTarget_Timeout_Zähler As New Stopwatch
                        tmpTarget_Timeout_Zähler.Start()
                        Do While (Me._SetTarget_abgeschlossen = False)
                            System.Threading.Thread.Sleep(10)
                            System.Windows.Forms.Application.DoEvents()
                            If (tmpTarget_Timeout_Zähler.ElapsedMilliseconds > 30000L) Then
                                _Messung_läuft = False
                                Return False
                            End If
                        Loop
                        ' EndSetTarget is called once the flag is seen, so an exception from the
                        ' target change surfaces here and reaches the Catch below.
                        tmpTargetInterface.EndSetTarget(tmpSetTarget_Info)
                    Else
                        tmpTargetInterface.SetTarget(tmpNewTarget)
                    End If
                End If

                ' For prism measurements with automatic locking a search starts when the
                ' instrument is not locked; '0' matters only in not being 'cancel'. The search
                ' result is not checked, so the measurement goes ahead either way.
                If (Treiber.unterstützt_Prisma_einloggen = True AndAlso (Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Infrarot) AndAlso (Tachymeter_Basis.automatisch_Einloggen = True)) Then
                    If (Lockstatus() = False) Then Call Prismensuche("0")
                End If

                ' getStrecke adds no prism constant for reflectorless measurements, so the global
                ' last constant is set to 0 here; the global prism name is left as it was.
                If (Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos) Then Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = 0.0#


                ' Reset before BeginMeasure so the wait loop does not see completion from an
                ' earlier measurement.
                _Messung_abgeschlossen = False
                Dim tmpMessung_Abschluss_Info As System.IAsyncResult
                tmpMessung_Abschluss_Info = SensorInterface_Measurement.BeginMeasure(tmpMessung_Parameter, AddressOf Messung_abgeschlossen, Nothing)
                '' Messung abwarten und ggf. abbrechen
                tmpMessung_Stoppuhr = New Stopwatch
                tmpMessung_Stoppuhr.Start()
                ' Timeout in seconds: 30 by default, 120 for reflectorless measurements.
                Dim tmpMessung_TimeOut As Integer = 30
                Select Case Messmodus
                    Case Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos
                        ' Timeout bei Reflektorloser Messung
                        tmpMessung_TimeOut = 120

                End Select
                Do While (_Messung_abgeschlossen = False)

                    System.Threading.Thread.Sleep(10)
                    System.Windows.Forms.Application.DoEvents()
                    ' When the timeout passes, the stopwatch is stopped and reset, so
                    ' Messung_abbrechen is called once and the loop then keeps waiting, with no
                    ' further timeout, for the completion callback of the cancelled measurement.
                    If (tmpMessung_Stoppuhr.ElapsedMilliseconds > tmpMessung_TimeOut * 1000) Then
                        tmpMessung_Stoppuhr.Stop()
                        tmpMessung_Stoppuhr.Reset()
                        Messung_abbrechen()
                    End If

                Loop

                ' Results are read only after EndMeasure; distance and angles come from separate
                ' observations in the container, so a container lacking one of them leaves that
                ' output at 0.
                tmpMessung_Abschluss = SensorInterface_Measurement.EndMeasure(tmpMessung_Abschluss_Info)

                getStrecke(tmpMessung_Abschluss, dStrecke, Messmodus)
                getWinkel(tmpMessung_Abschluss, dRichtung, dZenit)
            End With

        Catch ex As Exception
            ' In angle-only mode a busy sensor or a missing target is not stored in
            ' letzter_Fehler; any other exception there, and every exception in the distance
            ' modes, is.
            Select Case Messmodus
                Case Tachymeter_Trimble_TPSDK.Messmodus.Winkel
                    Select Case True
                        Case TypeOf ex Is Trimble.Ssi.SensorBusyException
                        Case TypeOf ex Is Trimble.Ssi.Interfaces.TotalStation.Targets.NoTargetException

                        Case Else
                            Me.letzter_Fehler = ex

                    End Select

                Case Else
                    Me.letzter_Fehler = ex

            End Select

            _Messung_läuft = False
            Return False
        End Try
        _Messung_läuft = False
        Return True

    End Function
    Private _Messung_läuft As Boolean = False
    Private _Messung_abgeschlossen As Boolean = False
    ''' <summary>
    ''' Completion callback of BeginMeasure; it only raises the flag polled in Messen, and
    ''' EndMeasure is called there, not here.
    ''' </summary>
    Private Sub Messung_abgeschlossen(ByVal ar As System.IAsyncResult)
        _Messung_abgeschlossen = True
    End Sub
    Private _SetTarget_abgeschlossen As Boolean = False
    ''' <summary>
    ''' Completion callback of BeginSetTarget, same pattern as Messung_abgeschlossen.
    ''' </summary>
    Private Sub SetTarget_abgeschlossen(ByVal ar As System.IAsyncResult)
        _SetTarget_abgeschlossen = True
    End Sub


    ''' <summary>
    ''' Builds the corrected slope distance: raw slope distance, plus the selected prism constant
    ''' unless reflectorless, then scaled by the ppm value. Example: 100 m raw, constant 0.0344 m
    ''' and 10 ppm give 100.0344 + 10 / 1000000 × 100.0344 ≈ 100.0354 m. Without a distance
    ''' observation the result is 0 and no global changes.
    ''' </summary>
    Private Sub getStrecke(ByVal Messdaten As TPSDKMeasurement.IObservationContainer, ByRef Strecke_gemessen As Double, Optional ByVal Messmodus As Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Infrarot)
        Strecke_gemessen = 0.0#

        Dim tmpObsDistance As TPSDKMeasurement.IDistanceObservation = Messdaten.GetObservation(Of TPSDKMeasurement.IDistanceObservation)()
        If (IsNothing(tmpObsDistance) = False) Then
            Strecke_gemessen = tmpObsDistance.SlopeDistance
            If (Messmodus <> Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos) Then
                Dim tmpPrisma As Parameter.Prisma_aus_XML = Treiber.gewähltes_Prisma()
                ' A prism without a numeric Additionskonstante adds nothing, and the global last
                ' constant and prism name keep their previous values.
                If (IsNothing(tmpPrisma) = False) AndAlso (IsNumeric(tmpPrisma.Additionskonstante) = True) Then
                    ' The stored constant uses a point. A comma is swapped to a point and the value
                    ' is parsed with the invariant culture, so "0.0344" reads as 0.0344 under any
                    ' culture.
                    Dim tmpPRK As Double = Double.Parse(tmpPrisma.Additionskonstante.Replace(",", "."), System.Globalization.CultureInfo.InvariantCulture)
                    Strecke_gemessen += tmpPRK
                    Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = tmpPRK
                    Globale_Objekte.Tachymeter_letzte_Messung_Prismenname = tmpPrisma.Bezeichnung
                End If
            End If

            ' The ppm comes from the temperature and pressure settings through PPM; it is applied
            ' after the prism constant, so it scales the constant too.
            Dim tmpPPM As Double = PPM(CDbl(Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.PPM_Temperatur)), CDbl(Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.PPM_Luftdruck)))
            Strecke_gemessen += tmpPPM / 1000000 * Strecke_gemessen
            ' Stored globally even when it is 0, for example when PPM ran without a Good
            ' connection.
            Globale_Objekte.Tachymeter_letzte_Messung_PPM = tmpPPM
        End If

    End Sub
    ''' <summary>
    ''' Converts the angle observation with Bogenmaß_zu_Gradmaß; Shared because it uses no instance
    ''' state. Without an angle observation both outputs stay 0.
    ''' </summary>
    Private Shared Sub getWinkel(ByVal Messdaten As TPSDKMeasurement.IObservationContainer, ByRef Richtungswinkel As Double, ByRef Zenitwinkel As Double)

        Richtungswinkel = 0 : Zenitwinkel = 0
        Dim tmpObsAngle As TPSDKMeasurement.IAngleObservation = Messdaten.GetObservation(Of TPSDKMeasurement.IAngleObservation)()
        If (IsNothing(tmpObsAngle) = False) Then
            Richtungswinkel = Bogenmaß_zu_Gradmaß(tmpObsAngle.Angles.HorizontalAngle)
            Zenitwinkel = Bogenmaß_zu_Gradmaß(tmpObsAngle.Angles.VerticalAngle)
        End If

    End Sub
    Public Sub Messung_abbrechen()
        ' Does nothing without a Good connection or without a measurement interface. A failing
        ' cancel is not stored in letzter_Fehler; it only breaks into an attached debugger.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Exit Sub

        If (IsNothing(SensorInterface_Measurement) = False) Then
            Try
                SensorInterface_Measurement.CancelMeasure()
            Catch ex As Exception
                If (System.Diagnostics.Debugger.IsAttached = True) Then
                    System.Diagnostics.Debugger.Break()
                End If
            End Try
            ' The running flag is left to Messen, which clears it once the cancelled measurement
            ' has completed.
        End If

    End Sub

    ' Laserpointer an-/ausschalten
    Public Function Laserpointer_An_Aus(ByVal Einschalten As Boolean) As Integer
        ' Returns 0 on success, -1 without connection or on error. When the current target is not
        ' DirectReflex a new DirectReflex target is set, so switching the laser pointer also moves
        ' the instrument off a prism target.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return -1

        Try
            ' Target abrufen und Einstellung ändern
            With Me.SensorInterface_Target
                Dim tmpTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = .GetTarget()
                If (IsNothing(tmpTarget) = True OrElse (tmpTarget.TargetType <> TPSDKTargets.TargetType.DirectReflex)) Then
                    Dim tmpNewTarget As TPSDKTargets.IDirectReflexTarget = DirectCast(.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.DirectReflex), TPSDKTargets.IDirectReflexTarget)

                    tmpNewTarget.UseLaserPointer = Einschalten
                    .SetTarget(tmpNewTarget)
                Else
                    DirectCast(tmpTarget, TPSDKTargets.IDirectReflexTarget).UseLaserPointer = Einschalten
                    .SetTarget(tmpTarget)

                End If
            End With


        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return -1
        End Try
        Return 0

    End Function

    ' Laserpointerstatus abrufen
    Public Function Laserpointer_Status() As Boolean
        ' True only when the current target is DirectReflex with the laser pointer on; any other
        ' target, no target or an error gives False.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            ' Target abrufen und Einstellung ändern

            With SensorInterface_Target
                Dim tmpTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = .GetTarget()
                If (IsNothing(tmpTarget) = False) Then

                    If (tmpTarget.TargetType = TPSDKTargets.TargetType.DirectReflex) Then
                        Return DirectCast(tmpTarget, TPSDKTargets.IDirectReflexTarget).UseLaserPointer
                    End If
                End If
            End With


        Catch ex As Exception
            Me.letzter_Fehler = ex
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Only PrismAdvanced, Trimble360 and MultiTrackPrism targets can report Locked; every other
    ''' target type, no target, no connection or an error gives False.
    ''' </summary>
    Public Function Lockstatus() As Boolean

        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try

            With SensorInterface_Target
                Dim tmpTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = .GetTarget()
                If (IsNothing(tmpTarget) = False) Then

                    If (tmpTarget.TargetType = TPSDKTargets.TargetType.PrismAdvanced) Then
                        Return (DirectCast(tmpTarget, TPSDKTargets.IPrismAdvancedTarget).State = TPSDKTargets.TargetState.Locked)
                    End If
                    If (tmpTarget.TargetType = TPSDKTargets.TargetType.Trimble360) Then
                        Return (DirectCast(tmpTarget, TPSDKTargets.ITrimble360Target).State = TPSDKTargets.TargetState.Locked)
                    End If
                    If (tmpTarget.TargetType = TPSDKTargets.TargetType.MultiTrackPrism) Then
                        Return (DirectCast(tmpTarget, TPSDKTargets.ITrimbleMultiTrackTarget).State = TPSDKTargets.TargetState.Locked)
                    End If
                    Return False
                End If
            End With


        Catch ex As Exception
            Me.letzter_Fehler = ex
        End Try
        Return False
    End Function

    ' Prisma ausloggen
    Public Function Prisma_ausloggen() As Boolean
        ' Releases the lock by changing the working mode of the current prism target:
        ' PrismAdvanced goes to NoTrack, Trimble360 and MultiTrackPrism to ConstrainX when listed
        ' and otherwise NoTrack, and the changed target is set again.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try

            With SensorInterface_Target

                Dim tmpTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = .GetTarget()
                ' With no current target nothing is changed and the function still returns True.
                If (IsNothing(tmpTarget) = False) Then

                    If (tmpTarget.TargetType = TPSDKTargets.TargetType.PrismAdvanced) Then
                        DirectCast(tmpTarget, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                        .SetTarget(tmpTarget)
                    ElseIf (tmpTarget.TargetType = TPSDKTargets.TargetType.Trimble360) Then
                        With DirectCast(tmpTarget, TPSDKTargets.ITrimble360Target)
                            If (.ListSupportedWorkingModes().Contains(TPSDKTargets.WorkingMode.ConstrainX) = True) Then
                                .WorkingMode = TPSDKTargets.WorkingMode.ConstrainX
                            Else
                                .WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                            End If
                        End With
                        .SetTarget(tmpTarget)

                    ElseIf (tmpTarget.TargetType = TPSDKTargets.TargetType.MultiTrackPrism) Then
                        With DirectCast(tmpTarget, TPSDKTargets.ITrimbleMultiTrackTarget)
                            If (.ListSupportedWorkingModes().Contains(TPSDKTargets.WorkingMode.ConstrainX) = True) Then
                                .WorkingMode = TPSDKTargets.WorkingMode.ConstrainX
                            Else
                                .WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                            End If
                        End With
                        .SetTarget(tmpTarget)

                    Else
                        ' Any other target type is replaced by a PrismAdvanced target in NoTrack,
                        ' but only when the driver supports prism locking; otherwise nothing
                        ' changes.
                        If (Treiber.unterstützt_Prisma_einloggen = True) Then
                            Dim tmpNewTarget As TPSDKTargets.IPrismAdvancedTarget = DirectCast(.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.PrismAdvanced), TPSDKTargets.IPrismAdvancedTarget)
                            tmpNewTarget.WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                            .SetTarget(tmpNewTarget)
                        End If
                    End If

                End If

            End With


        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return False
        End Try
        ' Returns True unless an error occurred.
        Return True

    End Function


    ' Displaybeleuchtung an/ausschalten
    Public Function Tracklight_An_Aus(ByVal Einschalten As Boolean) As Integer
        ' Returns 0 on success, also when no track light interface exists, and -1 without
        ' connection or on error.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return -1

        Try
            If (IsNothing(SensorInterface_Tracklight) = False) Then
                If (Einschalten = True) Then
                    SensorInterface_Tracklight.SetTrackLightState(Trimble.Ssi.Interfaces.TotalStation.TrackLightState.On)
                Else
                    SensorInterface_Tracklight.SetTrackLightState(Trimble.Ssi.Interfaces.TotalStation.TrackLightState.Off)
                End If
            End If
        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return -1
        End Try
        Return 0

    End Function


    ' Displaybeleuchtung Status auslesen
    Public Function Tracklight_Status() As Boolean
        ' False without connection, without a track light interface or on error, so False does not
        ' by itself mean the light is off.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            If (IsNothing(SensorInterface_Tracklight) = False) Then
                If SensorInterface_Tracklight.GetTrackLightState() = Trimble.Ssi.Interfaces.TotalStation.TrackLightState.On Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Me.letzter_Fehler = ex
        End Try
        Return False

    End Function


    'Joystick starten
    Public Function Joystick_An_Aus(ByVal Einschalten As Boolean) As Integer
        ' Switching on is a no-op returning 0; motion starts only through
        ' Joystick_Geschwindigkeit_ändern. Switching off stops the joystick and returns 0, or -1
        ' without connection, interface or on error.
        If (Einschalten = True) Then Return 0
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return -1

        Try
            If (IsNothing(SensorInterface_Joystick) = True) Then Return -1

            If (Einschalten = False) Then
                SensorInterface_Joystick.StopJoystick()
            End If

        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return -1
        End Try
        Return 0

    End Function
    ''' <summary>
    ''' H and V are factors applied to the configured speed, after which StartJoystick is called;
    ''' returns 0 after starting, -1 otherwise.
    ''' </summary>
    Public Function Joystick_Geschwindigkeit_ändern(ByVal H As Double, ByVal V As Double) As Integer
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return -1

        Try
            If (IsNothing(SensorInterface_Joystick) = True) Then Return -1

            Dim tmpJoystick As Trimble.Ssi.Interfaces.Joystick.IJoystickTurnVariableDirection
            tmpJoystick = DirectCast(SensorInterface_Joystick.CreateTurn(Trimble.Ssi.Interfaces.Joystick.JoystickTurnType.VariableDirection), Trimble.Ssi.Interfaces.Joystick.IJoystickTurnVariableDirection)


            'Geschwindigkeit kalibrieren
            Try
                Dim tmp_Geschwindigkeit As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Joystick_Geschwindigkeit_TRIMBLE)

                ' A non-numeric or failing setting leaves the turn's speeds as CreateTurn made
                ' them, and the joystick is still started with them.
                If (IsNumeric(tmp_Geschwindigkeit) = True) Then
                    ' The setting is a percentage of the instrument maximum: CInt rounds it,
                    ' values at or below 0 become 1 and values above 100 become 100. Example:
                    ' setting '50' with a maximum of 2.0 gives 1.0, and H = 0.5 then yields a
                    ' horizontal speed of 0.5.
                    Dim tmpSpeed As Double = CInt(tmp_Geschwindigkeit)
                    If (tmpSpeed <= 0.0#) Then
                        tmpSpeed = 1
                    ElseIf (tmpSpeed > 100) Then
                        tmpSpeed = 100
                    End If
                    tmpSpeed = tmpSpeed * (tmpJoystick.MaximumSpeed / 100)
                    ' Caps the product at MaximumSpeed, which with the percentage limited to 100
                    ' only matters for floating-point rounding.
                    If (tmpSpeed > tmpJoystick.MaximumSpeed) Then
                        tmpSpeed = tmpJoystick.MaximumSpeed
                    End If
                    tmpJoystick.VerticalSpeed = V * tmpSpeed
                    tmpJoystick.HorizontalSpeed = H * tmpSpeed
                End If

            Catch ex As Exception
                Dim tmp_Debug As String = ""
            End Try

            SensorInterface_Joystick.StartJoystick(tmpJoystick)
            Return 0
        Catch ex As Exception
            Me.letzter_Fehler = ex
        End Try
        Return -1

    End Function


    ' Suchfenster positionieren
    Public Function Prismensuche(ByVal Modus As String) As Integer
        ' Return codes: 0 search finished or cancel sent, -1 no connection, no search interface or
        ' error, -2 OperationCanceledException, -3 aborted through
        ' Globale_Objekte.Tachymeter_Prismensuche_abbrechen. Modus is only compared with 'cancel',
        ' ignoring case and surrounding blanks; any other text starts a search.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return -1

        Try
            If (Modus.ToLower.Trim() = "cancel") Then
                If (IsNothing(SensorInterface_Search) = False) Then
                    SensorInterface_Search.CancelSearch()
                End If
                Return 0
            End If

            If (IsNothing(SensorInterface_Search) = True) Then Return -1

            Dim tmpSearchParameter As Trimble.Ssi.Interfaces.TotalStation.Search.ISearchParameterRelativeAngles
            tmpSearchParameter = DirectCast(SensorInterface_Search.CreateParameter(Trimble.Ssi.Interfaces.TotalStation.Search.SearchParameterType.RelativeAngles), Trimble.Ssi.Interfaces.TotalStation.Search.ISearchParameterRelativeAngles)

            Try
                ' The search window is first set to the device maximum and then overwritten by the
                ' configured sector in degrees; each step has its own Try, so a missing or invalid
                ' setting keeps the maximum.
                tmpSearchParameter.HorizontalAngle = tmpSearchParameter.HorizontalAngleMaximum
            Catch ex As Exception
            End Try
            Try
                tmpSearchParameter.VerticalAngle = tmpSearchParameter.VerticalAngleMaximum
            Catch ex As Exception
            End Try

            Try
                tmpSearchParameter.HorizontalAngle = Gradmaß_zu_Bogenmaß(CDbl(Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_H)))
            Catch ex As Exception
            End Try
            Try
                tmpSearchParameter.VerticalAngle = Gradmaß_zu_Bogenmaß(CDbl(Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.Prismensuche_Sektor_V)))
            Catch ex As Exception
            End Try

            ' Same prism ID normalisation as in Messen, but a numeric ID here always gives a
            ' Trimble360 target, never MultiTrackPrism, with working mode Lock regardless of
            ' automatisch_Einloggen.
            Dim tmpTInterface = SensorInterface_Target
            Dim tmp_Prisma As Parameter.Prisma_aus_XML = Treiber.gewähltes_Prisma()
            Dim tmp_vorhandene_PrismaID As String = String.Empty
            If (IsNothing(tmp_Prisma) = False) AndAlso (String.IsNullOrEmpty(tmp_Prisma.ID) = False) Then
                tmp_vorhandene_PrismaID = tmp_Prisma.ID.Trim
                If (tmp_vorhandene_PrismaID <> String.Empty) Then
                    If (IsNumeric(tmp_vorhandene_PrismaID) = False) Then tmp_vorhandene_PrismaID = String.Empty
                End If
            End If

            Dim tmpTarget As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = tmpTInterface.GetTarget()

            Dim tmp_neues_Target As Trimble.Ssi.Interfaces.TotalStation.Targets.ITarget = Nothing
            If (tmp_vorhandene_PrismaID <> String.Empty) Then
                tmp_neues_Target = tmpTInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.Trimble360)
                With DirectCast(tmp_neues_Target, TPSDKTargets.ITrimble360Target)
                    .CheckIdMode = Trimble360CheckIdMode_aus_Einstellung()
                    DirectCast(tmp_neues_Target, TPSDKTargets.IPrismIdTarget).TargetId = CInt(tmp_vorhandene_PrismaID)
                    DirectCast(tmp_neues_Target, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = TPSDKTargets.WorkingMode.Lock
                End With
                ' As in Messen, a current target equal in type, check mode, ID and working mode is
                ' not set again.
                If (IsNothing(tmpTarget) = False AndAlso (tmpTarget.TargetType = TPSDKTargets.TargetType.Trimble360)) Then
                    Dim tmp360 As TPSDKTargets.ITrimble360Target = DirectCast(tmpTarget, TPSDKTargets.ITrimble360Target)
                    Dim tmpNew360 As TPSDKTargets.ITrimble360Target = DirectCast(tmp_neues_Target, TPSDKTargets.ITrimble360Target)
                    If (tmp360.CheckIdMode = tmpNew360.CheckIdMode) AndAlso (DirectCast(tmp360, TPSDKTargets.IPrismIdTarget).TargetId = DirectCast(tmpNew360, TPSDKTargets.IPrismIdTarget).TargetId) AndAlso (DirectCast(tmp360, TPSDKTargets.IPrismAdvancedTarget).WorkingMode = DirectCast(tmpNew360, TPSDKTargets.IPrismAdvancedTarget).WorkingMode) Then
                        tmp_neues_Target = Nothing
                    End If
                End If

            Else
                ' Without a usable ID a PrismAdvanced target is used, in Lock when supported and
                ' otherwise NoTrack, and dropped if the current PrismAdvanced target already has
                ' that mode.
                tmp_neues_Target = tmpTInterface.CreateTarget(Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType.PrismAdvanced)
                With DirectCast(tmp_neues_Target, TPSDKTargets.IPrismAdvancedTarget)
                    If (.IsSupported(TPSDKTargets.WorkingMode.Lock)) Then
                        .WorkingMode = TPSDKTargets.WorkingMode.Lock
                    Else
                        .WorkingMode = TPSDKTargets.WorkingMode.NoTrack
                    End If
                End With
                If (IsNothing(tmpTarget) = False AndAlso (tmpTarget.TargetType = TPSDKTargets.TargetType.PrismAdvanced)) Then
                    Dim tmpCurrentPrisma As TPSDKTargets.IPrismAdvancedTarget = DirectCast(tmpTarget, TPSDKTargets.IPrismAdvancedTarget)
                    Dim tmp_neues_PrismAdvanced As TPSDKTargets.IPrismAdvancedTarget = DirectCast(tmp_neues_Target, TPSDKTargets.IPrismAdvancedTarget)
                    If (tmpCurrentPrisma.WorkingMode = tmp_neues_PrismAdvanced.WorkingMode) Then
                        tmp_neues_Target = Nothing
                    End If
                End If
            End If

            ' The target is set with the blocking call even though the search itself runs
            ' asynchronously.
            If (IsNothing(tmp_neues_Target) = False) Then tmpTInterface.SetTarget(tmp_neues_Target)

            ' Stays True for the whole search; the Finally clears it on each exit, including the
            ' -3 and error returns.
            Treiber.Prismensuche_läuft_TPSDK = True
            ' The abort flag is cleared before starting so an old request cannot end the new
            ' search at once.
            Globale_Objekte.Tachymeter_Prismensuche_abbrechen = False

            If (asynchrone_Funktionen_nutzen = True) Then
                Me._Prismensuche_abgeschlossen = False
                Dim tmpSearchresult As System.IAsyncResult
                tmpSearchresult = SensorInterface_Search.BeginSearch(tmpSearchParameter, AddressOf Prismensuche_abgeschlossen, Nothing)
                ' Polls every 50 ms while pumping messages; there is no timeout, so the loop ends
                ' only with the completion callback or an abort request.
                Do While (Me._Prismensuche_abgeschlossen = False)
                    System.Threading.Thread.Sleep(50)
                    System.Windows.Forms.Application.DoEvents()

                    'Abbruchmöglichkeit beim Auslösen einer Prismensuche durch die Schnittstelle
                    If Globale_Objekte.Tachymeter_Prismensuche_abbrechen Then
                        ' On abort the flag is cleared and a cancel sent by calling this method
                        ' recursively; -3 is returned without waiting, and the callback later sets
                        ' _Prismensuche_abgeschlossen on its own.
                        Globale_Objekte.Tachymeter_Prismensuche_abbrechen = False
                        Prismensuche("cancel")
                        Return -3
                    End If

                Loop

            Else
                SensorInterface_Search.Search(tmpSearchParameter)
            End If

            Return 0

        Catch ex As Exception
            ' An OperationCanceledException caught here returns -2 and is not stored in
            ' letzter_Fehler.
            If TypeOf (ex) Is Trimble.Ssi.OperationCanceledException Then
                Return -2
            End If

            Me.letzter_Fehler = ex
            Return -1

        Finally
            Treiber.Prismensuche_läuft_TPSDK = False

        End Try

    End Function
    ''' <summary>
    ''' EndSearch runs in the callback, so search errors are recorded here and a cancellation is
    ''' ignored. The flag is set last, after EndSearch, so Prismensuche only continues once the
    ''' result has been handled.
    ''' </summary>
    Private Sub Prismensuche_abgeschlossen(ByVal ar As System.IAsyncResult)
        Try
            Me.SensorInterface_Search.EndSearch(ar)
        Catch ex As Exception
            If (TypeOf (ex) Is Trimble.Ssi.OperationCanceledException) = True Then
            Else
                Me.letzter_Fehler = ex
            End If
        End Try
        Me._Prismensuche_abgeschlossen = True
    End Sub
    Private _Prismensuche_abgeschlossen As Boolean = False

    ' Methode zur Prüfung, ob UI.Targets die entsprechenden Parameter nutzt
    Public Function unterstützte_Prismen() As System.Collections.Generic.List(Of String)

        ' Returns the enum names of the target types the instrument lists, for example
        ' 'DirectReflex' or 'Trimble360'; this method has no connection check.
        Dim tmpResult As New List(Of String)
        For Each tmpItem As Trimble.Ssi.Interfaces.TotalStation.Targets.TargetType In Me.SensorInterface_Target.ListSupportedTargetTypes()
            tmpResult.Add(tmpItem.ToString)
        Next tmpItem

        Return tmpResult

    End Function

    ' Neigung abrufen
    Public Function Neigungssensor_ermittle_Position(ByRef CrossIncline As Double, ByRef LengthIncline As Double) As Boolean
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            If (IsNothing(SensorInterface_Tilt) = False) Then
                Dim tmpTilt As Trimble.Ssi.Interfaces.Tilt.LevelTilt
                tmpTilt = SensorInterface_Tilt.GetTilt()
                If (IsNothing(tmpTilt) = True) Then Return False

                Select Case tmpTilt.State
                    Case Trimble.Ssi.Interfaces.Tilt.TiltState.Valid, Trimble.Ssi.Interfaces.Tilt.TiltState.Unvalidated
                        ' Both tilt values are multiplied by 20, so a trunnion tilt of 0.0005
                        ' gives CrossIncline 0.01. Only Valid and Unvalidated return True; other
                        ' states, a missing interface or no reading return False and leave the
                        ' outputs untouched.
                        Dim NeigungVielfaches As Integer = 20
                        CrossIncline = tmpTilt.Trunnion * NeigungVielfaches            'Bogenmaß
                        LengthIncline = tmpTilt.Sighting * NeigungVielfaches
                        Return True
                End Select

            End If

        Catch ex As Exception
            ' A busy sensor is not reported; other errors go to letzter_Fehler.
            If (TypeOf ex Is Trimble.Ssi.SensorBusyException) = False Then
                Me.letzter_Fehler = ex
            End If
        End Try

        Return False

    End Function
    'Parts-Per-Million (ppm)-Korrektur
    Public Function PPM(ByVal Temperatur As Double, ByVal Luftdruck As Double) As Double
        ' Return Nothing in a Double function yields 0, so without a Good connection the
        ' correction is 0 ppm.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return Nothing
        Dim tmpRefractiveIndex As Double = 274.41           ' Empfohlene Werte abhängig vom Messgerät bzw. Hersteller
        Dim tmpCarrierWavelength As Double = 79.39
        ' Reads the lazy property. The SDK correction values are used when the interface is
        ' available; otherwise the fixed fallback pair below applies.
        If (IsNothing(SensorInterface_PPMCorrectionParameter) = False) Then
            tmpRefractiveIndex = SensorInterface_PPMCorrectionParameter.RefractiveIndex
            tmpCarrierWavelength = SensorInterface_PPMCorrectionParameter.CarrierWaveLength
        End If
        ' Refractive index minus carrier wave length × pressure / (273.16 + temperature), handed
        ' to Runden with 0. With the fallback pair, 20 and 1013.25: 274.41 − 79.39 × 1013.25 /
        ' 293.16 ≈ 274.41 − 274.396 ≈ 0.014 before Runden.
        Return Runden(tmpRefractiveIndex - tmpCarrierWavelength * Luftdruck / (273.16 + Temperatur), 0)
    End Function


    ' Tracking Modus
    Private WithEvents _SensorInterface_Tracking As TPSDKMeasurement.ISsiTracking
    ''' <summary>
    ''' Captured when tracking starts; decides in the event handler whether getStrecke adds the
    ''' prism constant.
    ''' </summary>
    Private _Trackingmodus_Messmodus As Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Infrarot
    Public Function Trackingmodus_einschalten() As Boolean
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            ' Fetched once and kept until the cache is emptied; because the field is WithEvents,
            ' assigning it hooks the NewTrackingObservations handler.
            If (IsNothing(_SensorInterface_Tracking) = True) Then
                _SensorInterface_Tracking = _Sensor.GetInterface(Of TPSDKMeasurement.ISsiTracking)()
            End If
            ' Defaults to Infrarot and switches to Reflektorlos only when the current target is
            ' DirectReflex; a failure while reading the target keeps Infrarot.
            _Trackingmodus_Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Infrarot
            Try
                If (IsNothing(Me.SensorInterface_Target) = False) Then
                    Dim tmpTrackingTarget As TPSDKTargets.ITarget = Me.SensorInterface_Target.GetTarget()
                    If (IsNothing(tmpTrackingTarget) = False AndAlso (tmpTrackingTarget.TargetType = TPSDKTargets.TargetType.DirectReflex)) Then
                        _Trackingmodus_Messmodus = Tachymeter_Trimble_TPSDK.Messmodus.Reflektorlos
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Tracking delivers angles and distance; each update arrives through
            ' NewTrackingObservations.
            _SensorInterface_Tracking.StartTracking(TPSDKMeasurement.TrackingMode.AnglesAndDistance)

        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return False
        End Try
        Return True
    End Function
    Public Function Trackingmodus_ausschalten() As Boolean
        ' Returns True when tracking was never started or its interface has been cleared;
        ' otherwise False without connection or on error.
        If (IsNothing(_SensorInterface_Tracking) = True) Then Return True
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            _SensorInterface_Tracking.StopTracking()
        Catch ex As Exception
            Me.letzter_Fehler = ex
            Return False
        End Try
        Return True
    End Function
#Disable Warning BC40012 ' Die Member-Gruppe '_TrackingInterface_NewTrackingObservations' verdeckt das Event 'NewTrackingObservations' der Basisklasse des übergeordneten Elements. Verwenden Sie das Schlüsselwort 'Shadows', um zu verdeckende Member zu bezeichnen.
    ''' <summary>
    ''' Tracking events reuse getStrecke with the mode taken from the target when tracking started.
    ''' With a prism target each update adds the selected prism constant and the ppm, and overwrites
    ''' the global last-prism values just like a single measurement.
    ''' </summary>
    Private Sub _TrackingInterface_NewTrackingObservations(sender As Object, e As TPSDKMeasurement.TrackingObservationsEventArgs) Handles _SensorInterface_Tracking.NewTrackingObservations
#Enable Warning BC40012 ' Die Member-Gruppe '_TrackingInterface_NewTrackingObservations' verdeckt das Event 'NewTrackingObservations' der Basisklasse des übergeordneten Elements. Verwenden Sie das Schlüsselwort 'Shadows', um zu verdeckende Member zu bezeichnen.
        ' Distance and angles are written straight into the fields behind Trackingmodus_S, _R and
        ' _Z in two calls, so a reader in between can see a new distance with the previous angles.
        Dim tmpBeobachtungen As TPSDKMeasurement.IObservationContainer = e.GetMeasurement()
        getStrecke(tmpBeobachtungen, Me._Trackingmodus_S, Me._Trackingmodus_Messmodus)
        getWinkel(tmpBeobachtungen, Me._Trackingmodus_R, Me._Trackingmodus_Z)
    End Sub
    ''' <summary>
    ''' Latest tracking values, in the units getStrecke and getWinkel produce; they keep the last
    ''' update after tracking stops.
    ''' </summary>
    Private _Trackingmodus_S As Double = 0
    Public ReadOnly Property Trackingmodus_S() As Double
        Get
            Return _Trackingmodus_S
        End Get
    End Property
    Private _Trackingmodus_R As Double = 0
    Public ReadOnly Property Trackingmodus_R() As Double
        Get
            Return _Trackingmodus_R
        End Get
    End Property
    Private _Trackingmodus_Z As Double = 0
    Public ReadOnly Property Trackingmodus_Z() As Double
        Get
            Return _Trackingmodus_Z
        End Get
    End Property

    ' abrufen Pauschale Winkel
    Public Function GetIdleAngles(ByRef Richtung As Double, ByRef Zenit As Double) As Boolean
        ' Errors are swallowed without touching letzter_Fehler and give False, as does a missing
        ' interface.
        If (Verbindungsstatus() <> ConnectionState.Good) Then Return False

        Try
            If (IsNothing(SensorInterface_IdleAngles) = False) Then
                Dim tmpIdleAngle As Trimble.Ssi.SphericalAngles = SensorInterface_IdleAngles.GetIdleAngles
                ' Converted with Bogenmaß_zu_Gradmaß like the measured angles.
                Richtung = Bogenmaß_zu_Gradmaß(tmpIdleAngle.HorizontalAngle)
                Zenit = Bogenmaß_zu_Gradmaß(tmpIdleAngle.VerticalAngle)
                Return True
            End If

        Catch ex As Exception

        End Try
        Return False

    End Function

#End Region

#Region " Hilfsmethoden "

    ''' <summary>
    ''' Maps the check ID setting for Trimble360 targets: '0' gives CheckFullLock, '1'
    ''' DisableCheckIdLock, and every other value CheckIdPermanent.
    ''' </summary>
    Private Shared Function Trimble360CheckIdMode_aus_Einstellung() As Trimble.Ssi.Interfaces.TotalStation.Targets.Trimble360CheckIdMode
        Dim tmp_Einstellung As String = Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TRIMBLE_CheckIDModus)
        If (tmp_Einstellung = "0") Then
            Return Trimble.Ssi.Interfaces.TotalStation.Targets.Trimble360CheckIdMode.CheckFullLock
        ElseIf (tmp_Einstellung = "1") Then
            Return Trimble.Ssi.Interfaces.TotalStation.Targets.Trimble360CheckIdMode.DisableCheckIdLock
        Else
            Return Trimble.Ssi.Interfaces.TotalStation.Targets.Trimble360CheckIdMode.CheckIdPermanent
        End If

    End Function

#End Region

#Region " Fehlerbehandlung "

    Private _letzter_Fehler As Exception = Nothing
    Public Property letzter_Fehler() As Exception
        Get
            Return Me._letzter_Fehler
        End Get
        Set(ByVal value As Exception)
            ' Nothing and the exception already stored are ignored, so setting the same instance
            ' twice shows only one message.
            If (IsNothing(value) = True) Then Exit Property
            If (value Is Me._letzter_Fehler) Then Exit Property
            Me._letzter_Fehler = value
            Dim tmpErrortext As String = String.Empty
            ' Known SDK exceptions get a German hint after their message; cancellations, thread
            ' aborts and busy errors leave the text empty and are stored without a message or log
            ' entry.
            If (TypeOf (value) Is TPSDKMeasurement.InvalidMeasurementException) = True Then
                Dim tmpError As TPSDKMeasurement.InvalidMeasurementException = DirectCast(value, TPSDKMeasurement.InvalidMeasurementException)
                tmpErrortext = tmpError.Message & System.Environment.NewLine & System.Environment.NewLine
                If (tmpError.IsStdDevNotReached = True) Then tmpErrortext &= "StdDevNotReached" & System.Environment.NewLine
                If (tmpError.IsTiltOutOfRange = True) Then tmpErrortext &= "Bitte stellen Sie sicher, dass das Gerät gerade steht (Neigungswinkel außerhalb der Toleranz)." & System.Environment.NewLine
                If (tmpError.IsWrongTargetDistance = True) Then tmpErrortext &= "Ungültige Entfernung zum Ziel."
            ElseIf (TypeOf (value) Is Trimble.Ssi.Interfaces.TotalStation.Targets.NoTargetException) = True Then
                Dim tmpError As Trimble.Ssi.Interfaces.TotalStation.Targets.NoTargetException = DirectCast(value, Trimble.Ssi.Interfaces.TotalStation.Targets.NoTargetException)
                tmpErrortext = tmpError.Message & System.Environment.NewLine & System.Environment.NewLine
                tmpErrortext &= "Bitte stellen Sie sicher, dass sich das Prisma in einer zulässigen Entfernung befindet und korrekt angezielt wird."
            ElseIf (TypeOf (value) Is Trimble.Ssi.Interfaces.TotalStation.Targets.TargetLostException) = True Then
                Dim tmpError As Trimble.Ssi.Interfaces.TotalStation.Targets.TargetLostException = DirectCast(value, Trimble.Ssi.Interfaces.TotalStation.Targets.TargetLostException)
                tmpErrortext = tmpError.Message & System.Environment.NewLine & System.Environment.NewLine
                tmpErrortext &= "Bitte stellen Sie sicher, dass keine Hindernisse die Sicht zum Prisma einschränken."
            ElseIf (TypeOf value Is Trimble.Ssi.OperationCanceledException) Then
                'Funktionsabbruch durch aktiven Aufruf - keine Meldung ausgeben
            ElseIf (TypeOf (value) Is System.Threading.ThreadAbortException) = True Then
                'Funktionsabbruch durch Thread-Abbruch - keine Meldung ausgeben
            ElseIf (TypeOf value Is Trimble.Ssi.SensorBusyException) Then
                'Gerät zur Zeit beschäftigt. Fehlermeldung unterdrücken
            Else
                tmpErrortext = value.Message
                ' The COM port hint is appended only when the message contains '(1034)' and the
                ' connection type is Funk.
                If tmpErrortext.Contains("(1034)") AndAlso Parameter.Verbindung.Verbindungsart = Parameter.Verbindung.eVerbindungsart.Funk Then
                    tmpErrortext &= System.Environment.NewLine & System.Environment.NewLine & "Bitte prüfen Sie ggf. den eingestellten Funk-COM-Port (COM" & Parameter.Spezielle_Einstellung(Parameter.eSpezielle_Einstellung.TRIMBLE_Funk_COM_Port) & ")!"
                End If
                ' For other exceptions the shown text ends with the stack trace.
                tmpErrortext &= System.Environment.NewLine & System.Environment.NewLine & value.StackTrace
            End If
            If (tmpErrortext <> String.Empty) Then
                NorbeTia.Basis.Funktionen.Messagebox_mit_Standardbuttons_anzeigen(tmpErrortext, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                Dim tmpWriteLogFile As Boolean = True

                ' The message box appears for every non-empty text, but texts containing any of
                ' these four markers are not written to the log file.
                If (tmpErrortext.Contains("E_NoTarget")) Then tmpWriteLogFile = False
                If (tmpErrortext.Contains("TargetNotFound")) Then tmpWriteLogFile = False
                If (tmpErrortext.Contains("E_TargetLost")) Then tmpWriteLogFile = False
                If (tmpErrortext.Contains("E_Timeout")) Then tmpWriteLogFile = False

                If (tmpWriteLogFile = True) Then
                    NorbeTia.Basis.Funktionen.Fehler_Log_Datei_schreiben(value, "TRIMBLE TPSDK", False)
                End If
            End If

        End Set
    End Property

#End Region

    ''' <summary>
    ''' Driver object supplying settings and state: measurement precision, lock support, the
    ''' selected prism and the search-running flag.
    ''' </summary>
    Protected ReadOnly Property Treiber() As Trimble_TPSDK_Tachymeter
        Get
            Return _Treiber
        End Get
    End Property
    ''' <summary>
    ''' Stores the driver object that Messen, getStrecke, Prisma_ausloggen and Prismensuche read
    ''' through Treiber.
    ''' </summary>
    Public Sub New(ByVal Treiber As Trimble_TPSDK_Tachymeter)
        Me._Treiber = Treiber
    End Sub
    <CLSCompliant(False)>
    Protected _Treiber As Trimble_TPSDK_Tachymeter = Nothing

End Class
