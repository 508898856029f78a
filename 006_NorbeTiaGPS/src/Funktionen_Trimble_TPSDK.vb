' Wraps the Trimble SSI driver API in shared helper methods that load a driver assembly, create a
' sensor, build connection settings, open and close the connection, and read the sensor's name,
' serial number and battery level. The calls run in this order: CreateSensor (which calls
' LoadDriver), then ConnectionSettings_initialisieren, then Verbindung_öffnen, then the read-only
' queries while the state is OPEN, and finally Verbindung_schließen. Opening and closing start
' asynchronous SSI calls and then poll on the calling thread with Application.DoEvents until a
' callback or the connection state signals completion. The shared fields hand the sensor to those
' callbacks and allow only one connection attempt at a time. Most failures are passed back through
' the optional ByRef letzter_Fehler argument instead of being thrown.
Imports NorbeTia.Basis

Imports Trimble.Ssi
Imports Trimble.Ssi.Connection
Imports Trimble.Ssi.Interfaces


Public NotInheritable Class Funktionen_Trimble_TPSDK


    ' Trimble.Ssi.DriverManagement 
    ' möglicherweise muss die Fehlerbehandlung "strikter" gestaltet werden:
    ' "If the object passed to EndCommand is not the object returned from the corresponding
    ' BeginCommand call or if the method is called twice for the same BeginCommand call,
    ' an ArgumentException will be thrown. The SSI can also return errors for invalid parameters
    ' or invalid state."
    ' (siehe: SSI User Manual, z.B. Kapitel 6.1.2)

    ' Hinweise:
    ' Eine Verbindung "parallel" zweimal oder mehrmals zu öffnen führt nicht zu einer Fehlermeldung!


#Region "Eigene Variablen"

    ''' <summary>
    ''' Set while Verbindung_öffnen is waiting. Because DoEvents lets UI events run during the wait,
    ''' this flag blocks a second, nested connection attempt, which then returns False at once.
    ''' </summary>
    Private Shared _Verbindungsaufbau_läuft As Boolean = False
    ''' <summary>
    ''' Sensor used by the shared callbacks OnVerbindung_geöffnet and OnVerbindung_geschlossen to
    ''' call EndConnect or EndDisconnect, since the callbacks receive only the IAsyncResult.
    ''' </summary>
    Private Shared _Verbindung_Sensor As Trimble.Ssi.ISensor = Nothing
    ''' <summary>
    ''' Set by OnVerbindung_geöffnet once the connect callback has run, whether it succeeded or not;
    ''' Verbindung_öffnen resets it to False before each attempt and polls it.
    ''' </summary>
    Private Shared _Verbindung_geöffnet As Boolean = False

#End Region


    ''' <summary>
    ''' Registers the assembly at driverAssemblyPath with a new DriverManager and creates a driver
    ''' from the first entry it lists, so an assembly exposing several drivers yields only the
    ''' first. Any failure, including a missing file or an empty driver list (index 0 out of range),
    ''' is caught and returned in letzter_Fehler, with Nothing as the result.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function LoadDriver(ByVal driverAssemblyPath As String, Optional ByRef letzter_Fehler As Exception = Nothing) As Trimble.Ssi.IDriver
        Try
            '' Ermittlung des Driver-name zur DLL

            Dim isvDetails As New Trimble.Ssi.DriverManagement.IsvDetails("YOUR_ISV_NAME", "YOUR_ISV_GUID")
            Dim manager As Trimble.Ssi.DriverManagement.IDriverManager = New Trimble.Ssi.DriverManagement.DriverManager(isvDetails)

            Dim driverAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(driverAssemblyPath)
            manager.RegisterDriverAssembly(driverAssembly)

            Dim availableDrivers As Collections.Generic.IList(Of IDriverInformation) = manager.ListAvailableDrivers()

            Dim driverInfo As IDriverInformation = availableDrivers(0)
            Return manager.CreateDriver(driverInfo)

        Catch ex As Exception
            letzter_Fehler = ex
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the driver cannot be loaded, otherwise the sensor created by the
    ''' driver. The driver itself is handed back through the ByRef Driver argument, so the caller
    ''' also gets a reference to it.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function CreateSensor(ByVal DLL_Pfad As String, _
                                        Optional ByRef letzter_Fehler As Exception = Nothing, _
                                        Optional ByRef Driver As Trimble.Ssi.IDriver = Nothing) As Trimble.Ssi.ISensor

        Driver = LoadDriver(DLL_Pfad, letzter_Fehler)
        If Driver IsNot Nothing Then
            Return Driver.CreateSensor()
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Treats a missing sensor as CLOSED, so the query methods below can test for OPEN without a
    ''' separate null check.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function Verbindungsstatus(ByVal Sensor As Trimble.Ssi.ISensor) As Trimble.Ssi.Connection.ConnectionState
        If Sensor Is Nothing Then
            Return Trimble.Ssi.Connection.ConnectionState.CLOSED
        Else
            Return Sensor.ConnectionState
        End If
    End Function

    ''' <summary>
    ''' Returns String.Empty when the sensor is not OPEN, or when it exposes no properties interface
    ''' or no name property.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function GetSensorName(ByVal Sensor As Trimble.Ssi.ISensor) As String
        If Verbindungsstatus(Sensor) = Trimble.Ssi.Connection.ConnectionState.OPEN Then
            Dim sensorProps As Trimble.Ssi.Interfaces.SensorProperties.ISsiSensorProperties = Sensor.GetInterface(Of Trimble.Ssi.Interfaces.SensorProperties.ISsiSensorProperties)()
            If sensorProps IsNot Nothing Then
                Dim sensorNameProp As Trimble.Ssi.Interfaces.SensorProperties.ISensorNameProperty = sensorProps.GetProperty(Of Trimble.Ssi.Interfaces.SensorProperties.ISensorNameProperty)()
                If sensorNameProp IsNot Nothing Then
                    Return sensorNameProp.Value
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same lookup as GetSensorName but for the serial number property, with the same String.Empty
    ''' fallbacks.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function GetSerialNumber(ByVal Sensor As Trimble.Ssi.ISensor) As String
        If Verbindungsstatus(Sensor) = Trimble.Ssi.Connection.ConnectionState.OPEN Then
            Dim sensorProps As Trimble.Ssi.Interfaces.SensorProperties.ISsiSensorProperties = Sensor.GetInterface(Of Trimble.Ssi.Interfaces.SensorProperties.ISsiSensorProperties)()
            If sensorProps IsNot Nothing Then
                Dim serialNumProp As Trimble.Ssi.Interfaces.SensorProperties.ISensorSerialNumberProperty = sensorProps.GetProperty(Of Trimble.Ssi.Interfaces.SensorProperties.ISensorSerialNumberProperty)()
                If serialNumProp IsNot Nothing Then
                    Return serialNumProp.Value
                End If
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the mean level of all internal batteries as a fraction, or -1 when the sensor is not
    ''' open, reports no internal battery, or throws. A sensor without a power interface also gives
    ''' -1, because its Nothing is dereferenced inside the Try.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function Batteriestatus(ByVal Sensor As Trimble.Ssi.ISensor, Optional ByRef letzter_Fehler As Exception = Nothing) As Single

        If Verbindungsstatus(Sensor) <> Trimble.Ssi.Connection.ConnectionState.OPEN Then Return -1

        Dim power As Trimble.Ssi.Interfaces.Power.ISsiPower = Sensor.GetInterface(Of Trimble.Ssi.Interfaces.Power.ISsiPower)()

        Try
            Dim summeLevel, anzahl As Integer
            summeLevel = 0
            anzahl = 0
            Dim p As Trimble.Ssi.Interfaces.Power.IInternalBattery
            For Each p In power.GetPowerSources(Of Trimble.Ssi.Interfaces.Power.IInternalBattery)()
                summeLevel += p.Level
                anzahl += 1
            Next
            If anzahl = 0 Then Return -1
            ' Levels are treated as percentages: two batteries at 80 and 60 give 140 / 2 = 70,
            ' returned as 0.7. The / operator yields a Double, so the average is not truncated
            ' before scaling.
            Return (summeLevel / anzahl) / 100.0

        Catch ex As Exception
            letzter_Fehler = ex
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Builds the ConnectionSettings for the chosen type into the ByRef myConnectionSettings and
    ''' returns True. For an unsupported type it returns False and leaves the argument unchanged;
    ''' when building throws, it returns False with the error in letzter_Fehler.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function ConnectionSettings_initialisieren(ByVal Verbindungsart As Trimble.Ssi.Connection.ConnectionType, _
                                                             ByVal Verbindungsparameter1 As String, _
                                                             ByVal Sensor As Trimble.Ssi.ISensor, _
                                                             ByRef myConnectionSettings As Trimble.Ssi.Connection.ConnectionSettings, _
                                                             Optional ByRef letzter_Fehler As Exception = Nothing) As Boolean

        Try

            ' ********* Nur für Windows CE notwendig ********************
            ' Notwendig zur de-facto Vorgabe der Com-Ports
            If Verbindungsart = Trimble.Ssi.Connection.ConnectionType.SERIAL AndAlso Verbindungsparameter1.ToLower.Trim.StartsWith("com") Then
                ' A serial port name other than exactly COM1, COM2 or COM3 is reclassified as a
                ' Bluetooth serial port, so COM7 becomes
                ' PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH while COM2 stays SERIAL. The
                ' prefix test above is trimmed and lowercased, but this comparison uses the raw
                ' string.
                Select Case Verbindungsparameter1
                    Case "COM1", "COM2", "COM3"
                        ' ok
                    Case Else
                        Verbindungsart = Trimble.Ssi.Connection.ConnectionType.PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH
                End Select
            End If

            Select Case Verbindungsart

                Case Trimble.Ssi.Connection.ConnectionType.RADIO
                    Dim settings As Trimble.Ssi.Connection.IConnectionParameterRadioSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.RADIO)
                    ' Radio channel and network ID come from the global ParameterGPS settings;
                    ' Verbindungsparameter1 is not used for this type.
                    settings.Channel = CInt(ParameterGPS.Verbindung.Funk_Kanal)
                    settings.NetworkId = CInt(ParameterGPS.Verbindung.Funk_NetzwerkID)
                    Dim connectionParams(0) As Trimble.Ssi.Connection.IConnectionParameter
                    connectionParams(0) = settings
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.RADIO, connectionParams)

                Case Trimble.Ssi.Connection.ConnectionType.SERIAL
                    Dim settings As Trimble.Ssi.Connection.IConnectionParameterSerialSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.SERIAL)
                    ' Removes the uppercase COM prefix and parses the rest, so COM2 gives port 2.
                    ' A prefix in any other case is not removed, so CInt throws and control ends
                    ' in the Catch.
                    settings.Port = CInt(Verbindungsparameter1.Replace("COM", String.Empty))
                    Dim connectionParams(0) As Trimble.Ssi.Connection.IConnectionParameter
                    connectionParams(0) = settings
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.SERIAL, connectionParams)

                Case Trimble.Ssi.Connection.ConnectionType.PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH
                    Dim settings As Trimble.Ssi.Connection.IConnectionParameterBluetoothSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH)
                    ' Same parsing as the serial case, so a reclassified COM7 connects over
                    ' Bluetooth port 7.
                    settings.Port = CInt(Verbindungsparameter1.Replace("COM", String.Empty))
                    Dim connectionParams(0) As Trimble.Ssi.Connection.IConnectionParameter
                    connectionParams(0) = settings
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH, connectionParams)

                Case Trimble.Ssi.Connection.ConnectionType.BLUETOOTH_PERSONAL_SOCKETS
                    Dim settings As Connection.IConnectionParameterBluetoothSocketSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.BLUETOOTH_PERSONAL_SOCKETS)
                    ' Here Verbindungsparameter1 must hold the device address as a decimal 64-bit
                    ' integer. Its BluetoothAddress ToString form is what gets passed to
                    ' CreateBluetoothParameter.
                    Dim BTA As New InTheHand.Net.BluetoothAddress(CLng(Verbindungsparameter1))
                    settings.BluetoothParameter = settings.CreateBluetoothParameter(BTA.ToString)
                    Dim connectionParams(0) As Trimble.Ssi.Connection.IConnectionParameter
                    connectionParams(0) = settings
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.BLUETOOTH_PERSONAL_SOCKETS, connectionParams)

                Case Trimble.Ssi.Connection.ConnectionType.SHARE_WITH_TCU
                    ' SHARE_WITH_TCU and MOCK are built without any connection parameter objects.
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.SHARE_WITH_TCU)

                Case Trimble.Ssi.Connection.ConnectionType.MOCK
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.MOCK)

                Case Trimble.Ssi.Connection.ConnectionType.TCPIP
                    Dim settings As Trimble.Ssi.Connection.IConnectionParameterIPSettings = Sensor.CreateConnectionParameter(Trimble.Ssi.Connection.ConnectionParameterType.TCPIP)
                    Dim connectionParams(0) As Trimble.Ssi.Connection.IConnectionParameter
                    connectionParams(0) = settings
                    myConnectionSettings = New Trimble.Ssi.Connection.ConnectionSettings(Trimble.Ssi.Connection.ConnectionType.TCPIP, connectionParams)

                Case Else
                    Return False
            End Select

        Catch ex As Exception
            letzter_Fehler = ex
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Starts an asynchronous connect and blocks the caller, pumping UI messages every 100 ms,
    ''' until the connect callback fires or Timeout_in_Sekunden elapses (default 45, i.e. 45000 ms).
    ''' It returns True only when the sensor ends in OPEN or REFRESH_INFORMATION. On timeout it
    ''' cancels the connect, shows a message box and returns False.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function Verbindung_öffnen(ByRef Sensor As Trimble.Ssi.ISensor, _
                                   ByVal myConnectionSettings As Trimble.Ssi.Connection.ConnectionSettings, _
                                   Optional ByRef letzter_Fehler As Exception = Nothing, _
                                   Optional ByVal Timeout_in_Sekunden As Integer = 45) As Boolean

        ' Refuses re-entry, whether through DoEvents or a second caller, while an attempt is still
        ' running.
        If _Verbindungsaufbau_läuft Then Return False

        ' Gegenmaßnahme für einen Trimble-Bug bei Verbindung.
        ' Sonst dauert das Öffnen der Verbindung sehr lange (solange bis das TPS-Gerät nach 30 Sekunden ausgeschaltet wird)

        _Verbindungsaufbau_läuft = True
        Try

            ' The flag and the shared sensor must be set before BeginConnect, because the callback
            ' reads them as soon as the connect completes.
            _Verbindung_geöffnet = False
            _Verbindung_Sensor = Sensor

            Sensor.BeginConnect(myConnectionSettings, AddressOf OnVerbindung_geöffnet, Nothing)

            Dim t As New System.Diagnostics.Stopwatch
            t.Start()
            Do Until _Verbindung_geöffnet
                Application.DoEvents()
                Threading.Thread.Sleep(100)
                If t.ElapsedMilliseconds > Timeout_in_Sekunden * 1000 Then
                    Sensor.CancelConnect()
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Verbindungsaufbau abgebrochen: Timeout!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, MessageBoxDefaultButton.Button3)
                    ' The guard is cleared on every exit path; otherwise every later call would
                    ' return False at once.
                    _Verbindungsaufbau_läuft = False
                    Return False
                End If
            Loop
            t.Stop()

            _Verbindungsaufbau_läuft = False
            ' The callback sets the flag even when EndConnect fails, so the final connection
            ' state, not the callback, decides the result.
            Select Case _Verbindung_Sensor.ConnectionState
                Case ConnectionState.REFRESH_INFORMATION, ConnectionState.OPEN
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            letzter_Fehler = ex
            _Verbindungsaufbau_läuft = False
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Completes the connect when the SSI invokes the callback. Errors only appear in a dialog and
    ''' are not returned to Verbindung_öffnen, which sees them only as a state other than open.
    ''' </summary>
    Private Shared Sub OnVerbindung_geöffnet(ByVal ar As IAsyncResult)
        Try
            _Verbindung_Sensor.EndConnect(ar)
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Öffnen der Verbindung!")
        End Try
        _Verbindung_geöffnet = True
    End Sub


    ''' <summary>
    ''' Disconnects only if the sensor is OPEN, REFRESH_INFORMATION or CONNECTING, then waits up to
    ''' Timeout_in_Sekunden (default 30) in 200 ms steps for CLOSED; a timeout ends the wait without
    ''' an error. Unless the sensor is Nothing, it then disposes it, sleeps 500 ms and clears the
    ''' caller's variable through ByRef.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Sub Verbindung_schließen(ByRef Sensor As Trimble.Ssi.ISensor, _
                                           Optional ByRef letzter_Fehler As Exception = Nothing, _
                                           Optional ByVal Timeout_in_Sekunden As Integer = 30)

        ' Sub code:
        ' * if the object is not created, just exit
        ' * If closed, just dispose object and exit
        ' * If closedPartially state, then just dispose it and exit
        ' * If open, trigger closing and wait for it to be finished. Then dispose it.
        ' * Always call the dispose method so there is a proper cleanup before the object gets deleted
        ' * add a "Thread.Sleep(500)" to make sure the communication thread gets a chance to run its cleanup code.

        If Sensor Is Nothing Then Exit Sub

        Try
            Select Case Sensor.ConnectionState

                Case ConnectionState.CLOSED, ConnectionState.CLOSED_PARTIALLY
                    ' Exit Try jumps past End Try straight to the Dispose call; the Case Else
                    ' branch does the same for any other state.
                    Exit Try                        'Nothing needed to be done besides calling the disposal
                Case ConnectionState.OPEN, ConnectionState.REFRESH_INFORMATION, ConnectionState.CONNECTING
                    Exit Select
                Case Else
                    Exit Try
            End Select

            ' Stored so OnVerbindung_geschlossen can call EndDisconnect on the same sensor.
            _Verbindung_Sensor = Sensor
            Sensor.BeginDisconnect(AddressOf OnVerbindung_geschlossen, Nothing)

            Dim t As New System.Diagnostics.Stopwatch
            t.Start()
            ' Completion is detected from the connection state rather than from the callback,
            ' which sets no flag.
            Do Until Sensor.ConnectionState = Trimble.Ssi.Connection.ConnectionState.CLOSED
                Application.DoEvents()
                Threading.Thread.Sleep(200)
                If t.ElapsedMilliseconds > Timeout_in_Sekunden * 1000 Then Exit Do
            Loop
            t.Stop()

        Catch ex As Exception
            ' The error is recorded, but disposal below still runs.
            letzter_Fehler = ex
        End Try

        ' Gegenmaßnahme für Bug der Trimble-TPS800-Sensoren bei Verbindung über Bluetooth (COM7)
        ' Durch mehrmaligen Aufruf der IDisposable.Dispose - Funktion wird die Verbindung endgültig geschlossen,
        ' wenn sich seit dem Verbindungsaufbau in der Zwischenzeit genügend lange nichts getan hat!
        ' Siehe auch: KB-Artikel von Trimble
        Sensor.Dispose()
        Threading.Thread.Sleep(500)
        Sensor = Nothing

    End Sub

    ''' <summary>
    ''' Finishes the disconnect started in Verbindung_schließen; failures only show a dialog.
    ''' </summary>
    Private Shared Sub OnVerbindung_geschlossen(ByVal ar As IAsyncResult)
        Try
            _Verbindung_Sensor.EndDisconnect(ar)
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Schließen der Verbindung!")
        End Try
    End Sub


End Class
