Imports System.Windows.Forms
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports NorbeTia.Basis

''' <summary>
''' Stellt Funktionen für die Kommunikation mit einem Tachymeter über Long-Range-Bluetooth bereit.
''' Das Gerät wird über seinen Namen gesucht; die Verbindung selbst läuft über Schnittstelle_Bluetooth.
''' </summary>
Public NotInheritable Class Schnittstelle_ALRINOR_LongRange_Bluetooth

#Region "Member"
    Private _Schnittstelle_Bluetooth As New Schnittstelle_Bluetooth
    Private Shared _GEOCOM_Binary_FTR As Boolean = False
#End Region

    ''' <summary>
    ''' Gibt an, ob gerade eine GEOCOM-Dateiübertragung (binär) läuft (wird vom Tachymetertreiber für die Dauer des Empfangs gesetzt)
    ''' </summary>
    Public Shared Property GEOCOM_Binary_FTR() As Boolean
        Get
            Return _GEOCOM_Binary_FTR
        End Get
        Set(ByVal Wert As Boolean)
            _GEOCOM_Binary_FTR = Wert
        End Set
    End Property

#Region "Gerätesuche"
    ''' <summary>
    ''' Sucht die Bluetooth-Geräte in der Umgebung
    ''' </summary>
    ''' <returns>Die Namen der gefundenen Geräte</returns>
    Public Shared Function Suche_Bluetooth_Devices() As List(Of String)
        Dim Namen As New List(Of String)
        Using cli As New BluetoothClient
            For Each Gerät As BluetoothDeviceInfo In cli.DiscoverDevices(16, True, True, True, True)
                If Not Namen.Contains(Gerät.DeviceName) Then Namen.Add(Gerät.DeviceName)
            Next
        End Using
        Return Namen
    End Function
#End Region

#Region "Funktionen zum Verbindungsaufbau"
    ''' <summary>
    ''' Sucht das Gerät mit dem angegebenen Namen und baut die Verbindung dazu auf
    ''' </summary>
    ''' <param name="DeviceName">Name des Tachymeters (wie von Suche_Bluetooth_Devices geliefert)</param>
    ''' <param name="ParentForm">Fenster des UI-Threads; wird aus einem anderen Thread geöffnet, läuft der Verbindungsaufbau über dessen Invoke</param>
    ''' <returns>True, wenn der Verbindungsaufbau erfolgreich war</returns>
    Public Function Öffnen(ByVal DeviceName As String, ByVal ParentForm As Form) As Boolean
        If ParentForm IsNot Nothing AndAlso ParentForm.InvokeRequired Then
            Return CBool(ParentForm.Invoke(New Func(Of String, Form, Boolean)(AddressOf Öffnen), DeviceName, Nothing))
        End If

        If Not _Schnittstelle_Bluetooth.Bluetooth_Aktivieren() Then
            Return False
        End If

        Dim Adresse As BluetoothAddress = Nothing
        Try
            Using cli As New BluetoothClient
                For Each Gerät As BluetoothDeviceInfo In cli.DiscoverDevices(16, True, True, True, True)
                    If Gerät.DeviceName = DeviceName Then
                        Adresse = Gerät.DeviceAddress
                        Exit For
                    End If
                Next
            End Using
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Gerätesuche (Long-Range-Bluetooth)!", False)
            End If
        End Try

        'Gerät nicht in der Umgebung gefunden
        If Adresse Is Nothing Then
            _Schnittstelle_Bluetooth.Bluetooth_Status_wiederherstellen()
            Return False
        End If

        Return _Schnittstelle_Bluetooth.Öffnen(Adresse, DeviceName)
    End Function

    ''' <summary>
    ''' Schließt die Verbindung
    ''' </summary>
    Public Sub [Schließen]()
        _Schnittstelle_Bluetooth.Schließen()
    End Sub
#End Region

#Region "Funktionen zur Datenübertragung"
    Public Function Sende_Daten(ByVal Daten As String, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Schnittstelle_Bluetooth.Sende_Daten(Daten, Timeout)
    End Function

    Public Function Empfange_Daten(ByRef Daten As String, Optional ByVal Endzeichen As Integer = -1, Optional ByVal Timeout As Integer = -1) As Boolean
        Return _Schnittstelle_Bluetooth.Empfange_Daten(Daten, Endzeichen, Timeout)
    End Function

    Public Sub FlushBuffer()
        _Schnittstelle_Bluetooth.FlushBuffer()
    End Sub
#End Region

End Class
