' Wraps a Trimble SSI total-station sensor for a Windows Forms program. LoadDriver and
' CreateSensor load a driver assembly and create the sensor. ConnectionSettings_initialisieren
' turns a connection type and one text parameter into SSI connection settings. Verbindung_öffnen
' and Verbindung_schließen start the SDK's asynchronous connect and disconnect and block the
' caller until they finish, keeping the UI alive with DoEvents. Shared fields carry the sensor and
' a completion flag to the callbacks, so only one connect can run at a time.
Imports System.Reflection
Imports NorbeTia.Basis
Imports InTheHand.Net
Imports Trimble.Ssi
Imports Trimble.Ssi.Connection
Imports Trimble.Ssi.DriverManagement
Imports Trimble.Ssi.Interfaces.Power
Imports Trimble.Ssi.Interfaces.SensorProperties

Public NotInheritable Class Funktionen_Trimble_TPSDK
#Region "Statusvariablen"
    ''' <summary>
    ''' Guards Verbindung_öffnen against a second connect, which DoEvents in its wait loop could
    ''' otherwise start re-entrantly.
    ''' </summary>
    Private Shared _Verbindungsaufbau_läuft As Boolean = False
    ''' <summary>
    ''' Sensor that the static callbacks call EndConnect or EndDisconnect on; it must be set before
    ''' the matching Begin call.
    ''' </summary>
    Private Shared _Verbindung_Sensor As ISensor = Nothing
    ''' <summary>
    ''' Set only by the connect callback; the wait loop in Verbindung_öffnen polls it.
    ''' </summary>
    Private Shared _Verbindung_geöffnet As Boolean = False
#End Region

#Region "Treiber laden und Sensor erstellen"
    ''' <summary>
    ''' Registers the assembly at the given path and builds a driver from the first driver the
    ''' manager lists. Any failure, including an empty driver list where Item(0) throws, ends in the
    ''' Catch: the exception goes to letzter_Fehler and the result is Nothing.
    ''' </summary>
    Public Shared Function LoadDriver(driverAssemblyPath As String, Optional ByRef letzter_Fehler As Exception = Nothing) As IDriver
        Try
            Dim sysDet As New IsvDetails("YOUR_ISV_NAME", "YOUR_ISV_LICENSE_KEY")
            Dim driverLnk As IDriverManager = New DriverManagement.DriverManager(sysDet)

            Dim myAssembly As Assembly = Assembly.LoadFrom(driverAssemblyPath)
            driverLnk.RegisterDriverAssembly(myAssembly)
            Dim driverInfoList As IList(Of IDriverInformation) = driverLnk.ListAvailableDrivers()
            Dim ssiDriverInfo As IDriverInformation = driverInfoList.Item(0)
            Return driverLnk.CreateDriver(ssiDriverInfo)
        Catch ex As Exception
            letzter_Fehler = ex
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The loaded driver is also handed back through the ByRef Driver argument, so it is Nothing
    ''' when loading failed; the reason is then in letzter_Fehler.
    ''' </summary>
    Public Shared Function CreateSensor(DLL_Pfad As String, Optional ByRef letzter_Fehler As Exception = Nothing, Optional ByRef Driver As IDriver = Nothing) As ISensor
        Driver = Funktionen_Trimble_TPSDK.LoadDriver(DLL_Pfad, letzter_Fehler)
        If Driver IsNot Nothing Then Return Driver.CreateSensor Else Return Nothing
    End Function
#End Region

#Region "Verbindungsparameter abfragen und einstellen"
    Public Shared Function Verbindungsstatus(Sensor As ISensor) As ConnectionState
        ' Treating a Nothing sensor as Closed lets the other helpers accept Nothing without their
        ' own null checks.
        If Sensor Is Nothing Then Return ConnectionState.Closed Else Return Sensor.ConnectionState
    End Function

    Public Shared Function GetSensorName(Sensor As ISensor) As String
        ' Gives an empty string when the sensor is not open or does not expose the properties
        ' interface or the name property.
        If Verbindungsstatus(Sensor) = ConnectionState.Open Then
            Dim properties As ISsiSensorProperties = Sensor.GetInterface(Of ISsiSensorProperties)()
            If properties IsNot Nothing Then
                Dim sensorNameProp As ISensorNameProperty = properties.GetProperty(Of ISensorNameProperty)()
                If sensorNameProp IsNot Nothing Then Return sensorNameProp.Value
            End If
        End If
        Return String.Empty
    End Function

    Public Shared Function GetSerialNumber(Sensor As ISensor) As String
        ' Same fallback pattern as GetSensorName: anything missing yields an empty string.
        If Verbindungsstatus(Sensor) = ConnectionState.Open Then
            Dim properties As ISsiSensorProperties = Sensor.GetInterface(Of ISsiSensorProperties)()
            If properties IsNot Nothing Then
                Dim serNumProp As ISensorSerialNumberProperty = properties.GetProperty(Of ISensorSerialNumberProperty)()
                If serNumProp IsNot Nothing Then Return serNumProp.Value
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Three kinds of result: 0 when the sensor is not open, -1 on no battery or any exception,
    ''' otherwise the average level as a fraction. A Nothing power interface fails inside the Try
    ''' and so also gives -1.
    ''' </summary>
    Public Shared Function Batteriestatus(Sensor As ISensor, Optional ByRef letzter_Fehler As Exception = Nothing) As Double
        If Verbindungsstatus(Sensor) <> ConnectionState.Open Then Return 0
        Dim power As ISsiPower = Sensor.GetInterface(Of ISsiPower)
        Try
            Dim charge As Integer = 0
            Dim count As Integer = 0
            For Each battery As IInternalBattery In power.GetPowerSources(Of IInternalBattery)
                charge = charge + battery.Level
                count = count + 1
            Next
            ' Averages the battery levels and scales them to 0..1, e.g. levels 80 and 60 give 140
            ' / 2 / 100 = 0.7. With no internal battery, count stays 0 and the result is -1.
            If count = 0 Then Return -1
            ' VB's "/" is floating-point division, so three batteries at 80, 60 and 0 give 140 / 3
            ' / 100 ≈ 0.467 and not a truncated value.
            Return charge / count / 100
        Catch ex As Exception
            letzter_Fehler = ex
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Fills myConnectionSettings and returns True only for the handled types. On False, from an
    ''' unhandled type or a caught exception, the ByRef settings are left as they were. Every
    ''' parameterised case calls Sensor.CreateConnectionParameter, so a Nothing sensor throws there
    ''' and yields False; AutoConnect and None do not touch the sensor.
    ''' </summary>
    Public Shared Function ConnectionSettings_initialisieren(Verbindungsart As ConnectionType,
                           Verbindungsparameter1 As String, Sensor As ISensor,
                           ByRef myConnectionSettings As Trimble.Ssi.Connection.ConnectionSettings,
                           Optional ByRef letzter_Fehler As Exception = Nothing) As Boolean
        Try
            ' Only COM1 to COM3 stay serial. Any other port name starting with "com" is treated as
            ' a Bluetooth serial port, so "COM5" becomes Bluetooth port 5. The port name is trimmed
            ' and upper-cased first, so " COM1" or "com1" stay serial.
            If Verbindungsart = ConnectionType.ComPort AndAlso Verbindungsparameter1.ToLower.Trim.StartsWith("com") Then
                ' The later Replace("COM", ...) calls are case-sensitive, so the name must be
                ' upper-cased here for them to strip the prefix.
                Verbindungsparameter1 = Verbindungsparameter1.Trim.ToUpper
                Select Case Verbindungsparameter1
                    Case "COM1", "COM2", "COM3"
                    Case Else
                        Verbindungsart = ConnectionType.Bluetooth
                End Select
            End If
            Select Case Verbindungsart
                Case ConnectionType.Radio
                    ' Channel and network ID come from the global connection parameters;
                    ' Verbindungsparameter1 is not used for radio.
                    Dim TRadioSettings As IConnectionParameterRadioSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Radio)
                    TRadioSettings.Channel = Parameter.Verbindung.Funk_Kanal
                    TRadioSettings.NetworkId = Parameter.Verbindung.Funk_NetzwerkID
                    Dim connectionParameters(0) As IConnectionParameter
                    connectionParameters(0) = TRadioSettings
                    myConnectionSettings = New ConnectionSettings(ConnectionType.Radio, connectionParameters)

                Case ConnectionType.ComPort
                    Dim SerialSettings As IConnectionParameterSerialSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Serial)
                    ' "COM2" becomes the port text "2". A ComPort name that does not start with
                    ' "com" skipped the normalisation above and is passed through as it is.
                    SerialSettings.Port = Verbindungsparameter1.Replace("COM", String.Empty)
                    Dim connectionParameters(0) As IConnectionParameter
                    connectionParameters(0) = SerialSettings
                    myConnectionSettings = New ConnectionSettings(ConnectionType.ComPort, connectionParameters)

                Case ConnectionType.Bluetooth
                    Dim bluetoothSettings As IConnectionParameterBluetoothSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Tachymeter_Bluetooth)
                    ' "COM5" becomes the integer 5. A non-numeric remainder makes CInt throw,
                    ' which the Catch turns into False.
                    bluetoothSettings.Port = CInt(Verbindungsparameter1.Replace("COM", String.Empty))
                    Dim connectionParameters(0) As IConnectionParameter
                    connectionParameters(0) = bluetoothSettings
                    myConnectionSettings = New ConnectionSettings(ConnectionType.Bluetooth, connectionParameters)

                Case ConnectionType.InternalBluetooth
                    ' Here Verbindungsparameter1 must be a Bluetooth address written as a whole
                    ' number; CType to Long and BluetoothAddress.ToString turn it into the address
                    ' text the SDK expects. An unconvertible value throws and gives False.
                    If Parameter.Verbindung.Funk_externer_Empfänger Then
                        Dim bluetoothRadioSettings As IConnectionParameterBluetoothRadioSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Network_Sensor_Bluetooth)
                        bluetoothRadioSettings.Channel = Parameter.Verbindung.Funk_Kanal
                        bluetoothRadioSettings.NetworkId = Parameter.Verbindung.Funk_NetzwerkID
                        bluetoothRadioSettings.BluetoothParameter = bluetoothRadioSettings.CreateBluetoothParameter(New BluetoothAddress(CType(Verbindungsparameter1, Long)).ToString)
                        Dim connectionParameters(0) As IConnectionParameter
                        connectionParameters(0) = bluetoothRadioSettings
                        ' With an external receiver, the settings are built as Radio_Bluetooth and
                        ' not InternalBluetooth: a radio link with channel and network ID, reached
                        ' over Bluetooth.
                        myConnectionSettings = New ConnectionSettings(ConnectionType.Radio_Bluetooth, connectionParameters)
                    Else
                        Dim BTsettings As IConnectionParameterBluetoothSocketSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Network_Sensor_Bluetooth_Socket)
                        BTsettings.BluetoothParameter = BTsettings.CreateBluetoothParameter(New BluetoothAddress(CType(Verbindungsparameter1, Long)).ToString)
                        Dim connectionParameters(0) As IConnectionParameter
                        connectionParameters(0) = BTsettings
                        myConnectionSettings = New ConnectionSettings(ConnectionType.InternalBluetooth, connectionParameters)
                    End If

                Case ConnectionType.AutoConnect
                    myConnectionSettings = New ConnectionSettings(ConnectionType.AutoConnect)

                Case ConnectionType.None
                    myConnectionSettings = New ConnectionSettings(ConnectionType.None)

                Case ConnectionType.Network_Sensor_IP_Socket
                    Dim NetworkSensorIPSocketSettings As IConnectionParameterIPSettings = Sensor.CreateConnectionParameter(ConnectionParameterType.Network_Sensor_IP_Socket)
                    Dim connectionParameters(0) As IConnectionParameter
                    connectionParameters(0) = NetworkSensorIPSocketSettings
                    myConnectionSettings = New ConnectionSettings(ConnectionType.Network_Sensor_IP_Socket, connectionParameters)

                ' Any other connection type is reported as unsupported without an exception.
                Case Else
                    Return False
            End Select
            Return True
        Catch ex As Exception
            letzter_Fehler = ex
            Return False
        End Try
    End Function
#End Region

#Region "Verbindung zum Sensor herstellen"
    ''' <summary>
    ''' Blocks until the connect callback has run or the timeout passes. It returns True only when
    ''' the sensor is then Open or Connecting. It returns False at once if a connect is already
    ''' running.
    ''' </summary>
    Public Shared Function Verbindung_öffnen(ByRef Sensor As ISensor, myConnectionSettings As ConnectionSettings, Optional ByRef letzter_Fehler As Exception = Nothing, Optional Timeout_in_Sekunden As Integer = 45) As Boolean
        If _Verbindungsaufbau_läuft Then Return False Else _Verbindungsaufbau_läuft = True
        Try
            ' Reset before BeginConnect so that a flag left from an earlier connect cannot end the
            ' wait loop immediately.
            _Verbindung_geöffnet = False
            _Verbindung_Sensor = Sensor
            Sensor.BeginConnect(myConnectionSettings, AddressOf OnVerbindung_geöffnet, Nothing)
            Dim Stopuhr As New Stopwatch
            Stopuhr.Start()
            ' Polls in 100 ms steps while pumping UI messages, so the window stays responsive
            ' during the blocking wait.
            Do Until _Verbindung_geöffnet
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
                ' With the default 45 s the limit is 45000 ms; time spent in DoEvents counts too,
                ' since the stopwatch measures wall time.
                If Stopuhr.ElapsedMilliseconds > Timeout_in_Sekunden * 1000 Then 'timeout
                    Sensor.CancelConnect()
                    Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Verbindungsaufbau abgebrochen: Timeout!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.None, System.Windows.Forms.MessageBoxDefaultButton.Button3)
                    ' The guard must be cleared on every exit path, including the timeout and the
                    ' Catch, or all later connect attempts would return False at once.
                    _Verbindungsaufbau_läuft = False
                    Return False
                End If
            Loop
            Stopuhr.Stop()
            _Verbindungsaufbau_läuft = False
            ' The callback sets the flag even when EndConnect throws, so success is judged from
            ' the sensor's state and not from the flag.
            Select Case _Verbindung_Sensor.ConnectionState
                Case ConnectionState.Open, ConnectionState.Connecting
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
    ''' Reports connect errors in a dialog but always sets the completion flag so the wait loop
    ''' ends.
    ''' </summary>
    Private Shared Sub OnVerbindung_geöffnet(ar As IAsyncResult)
        Try
            _Verbindung_Sensor.EndConnect(ar)
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Öffnen der Verbindung!")
        End Try
        _Verbindung_geöffnet = True
    End Sub
#End Region

#Region "Verbindung zum Sensor schließen"
    ''' <summary>
    ''' Disconnects only when the state is Open, Connecting or Error and waits up to the timeout for
    ''' Closed. It then always disposes the sensor and clears the caller's variable, even after a
    ''' timeout or exception; a timeout is not reported.
    ''' </summary>
    Public Shared Sub Verbindung_schließen(ByRef Sensor As ISensor, Optional ByRef letzter_Fehler As Exception = Nothing, Optional Timeout_in_Sekunden As Integer = 30)
        If Sensor Is Nothing Then Exit Sub
        Try
            Select Case Sensor.ConnectionState
                Case ConnectionState.Open, ConnectionState.Connecting, ConnectionState.Error
                Case Else
                    ' Sensors in any other state skip the disconnect and go straight to disposal.
                    GoTo close
            End Select
            _Verbindung_Sensor = Sensor
            Sensor.BeginDisconnect(AddressOf OnVerbindung_geschlossen, Nothing)
            Dim Stopuhr As New Stopwatch
            Stopuhr.Start()
            ' Completion is detected by polling the state in 200 ms steps, because the disconnect
            ' callback sets no flag; with the default 30 s the loop gives up after 30000 ms.
            Do Until Sensor.ConnectionState = ConnectionState.Closed
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(200)
                If Stopuhr.ElapsedMilliseconds > Timeout_in_Sekunden * 1000 Then Exit Do 'timeout
            Loop
            Stopuhr.Stop()
        Catch ex As Exception
            letzter_Fehler = ex
        End Try
close:
        ' Reached on every path past the null check, so the sensor object is not reusable
        ' afterwards; the ByRef parameter then clears the caller's reference.
        Sensor.Dispose()
        System.Threading.Thread.Sleep(500)
        Sensor = Nothing
    End Sub

    ''' <summary>
    ''' Only finishes the asynchronous disconnect and shows a dialog on error; the closing loop
    ''' learns of completion from the state it polls.
    ''' </summary>
    Private Shared Sub OnVerbindung_geschlossen(ar As IAsyncResult)
        Try
            _Verbindung_Sensor.EndDisconnect(ar)
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Schließen der Verbindung!")
        End Try
    End Sub
#End Region

End Class
