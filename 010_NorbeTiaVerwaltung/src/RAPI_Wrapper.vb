' Gives one set of device file operations over two transports: an ActiveSync connection through
' the OpenNETCF RAPI class, or a network share on one of the configured IP devices. Reading
' DevicePresent probes the transports and records the one it finds in _Verbindungsart and
' _IP_verbundenes_Gerät. The file methods dispatch on that recorded value without probing again,
' so a caller must read DevicePresent, Connected, or call Connect first. In IP mode, device paths
' such as "\SD Card\x" are mapped onto UNC share paths by GetIPDevicePfad. FileInformation gives
' RAPI and local file-system listings one common shape.
Imports OpenNETCF.Desktop.Communication
Imports System.Net.NetworkInformation
Imports System.IO

Public Class RAPI_Wrapper

    ''' <summary>
    ''' Describes one IP device: the address to ping, the UNC base path of its share, and the
    ''' display name that DeviceName returns.
    ''' </summary>
    Private Class Device_IP_Info
        Public IP As String = Nothing
        Public Basispfad As String = Nothing
        Public Bezeichnung As String = Nothing
        Public Sub New(ByVal IP As String, ByVal Basispfad As String, ByVal Bezeichnung As String)
            Me.IP = IP
            Me.Basispfad = Basispfad
            Me.Bezeichnung = Bezeichnung
        End Sub
    End Class
    ''' <summary>
    ''' A read-only snapshot of six values copied from a RAPI entry, a local file or a local
    ''' directory, so that EnumFiles returns one type for both transports.
    ''' </summary>
    Public Class FileInformation
        ' Zusammenfassung:
        '     Gets the create time of file or directory.
        ' Rückgabewerte:
        '     A System.DateTime structure that represents day and time for creating an
        '     or directory.
        Public ReadOnly Property CreateTime() As System.DateTime
            Get
                Return _CreateTime
            End Get
        End Property
        ''' <summary>
        ''' Zusammenfassung:
        '''     Gets the last access time of file or directory.
        ''' Rückgabewerte:
        '''     A System.DateTime structure that represents day and time for last access
        '''     or directory.
        ''' </summary>
        Public ReadOnly Property LastAccessTime() As System.DateTime
            Get
                Return _LastAccessTime
            End Get
        End Property
        
        ' Zusammenfassung:
        '     Gets the last write time of file or directory.
        '
        ' Rückgabewerte:
        '     A System.DateTime structure that represents day and time for last writing
        '     to file or directory.
        Public ReadOnly Property LastWriteTime() As System.DateTime
            Get
                Return _LastWriteTime
            End Get
        End Property
        
        ' Zusammenfassung:
        '     Gets the file attributes.
        ' Rückgabewerte:
        '     An file attributes value
        Public ReadOnly Property FileAttributes() As Integer
            Get
                Return _FileAttributes
            End Get
        End Property
        
        ' Zusammenfassung:
        '     Gets the name of file or directory.
        '
        ' Rückgabewerte:
        '     Contains name of file or directory.
        Public ReadOnly Property FileName() As String
            Get
                Return _FileName
            End Get
        End Property
        
        ' Zusammenfassung:
        '     Gets the file size in bytes.
        '
        ' Rückgabewerte:
        '     Contains file size.
        Public ReadOnly Property FileSize() As Long
            Get
                Return _FileSize
            End Get
        End Property
        
        Public Sub New(ByVal Source As OpenNETCF.Desktop.Communication.FileInformation)
            With Source
                Me._CreateTime = .CreateTime
                Me._FileAttributes = .FileAttributes
                Me._FileName = .FileName
                Me._FileSize = .FileSize
                Me._LastAccessTime = .LastAccessTime
                Me._LastWriteTime = .LastWriteTime
            End With
        End Sub
        Public Sub New(ByVal Source As System.IO.FileInfo)
            With Source
                Me._CreateTime = .CreationTime
                ' The FileAttributes enum is stored as its Integer value, the same form the RAPI
                ' constructor stores.
                Me._FileAttributes = .Attributes
                Me._FileName = .Name
                Me._FileSize = .Length
                Me._LastAccessTime = .LastAccessTime
                Me._LastWriteTime = .LastWriteTime
            End With
        End Sub
        Public Sub New(ByVal Source As System.IO.DirectoryInfo)
            With Source
                Me._CreateTime = .CreationTime
                Me._FileAttributes = .Attributes
                Me._FileName = .Name
                ' DirectoryInfo has no length, so directories always report size 0.
                Me._FileSize = 0
                Me._LastAccessTime = .LastAccessTime
                Me._LastWriteTime = .LastWriteTime
            End With
        End Sub

        Private _CreateTime As DateTime
        Private _LastAccessTime As DateTime
        Private _LastWriteTime As DateTime
        Private _FileAttributes As Integer
        Private _FileName As String
        Private _FileSize As Long
    End Class
    ''' <summary>
    ''' keine is the state before any probe and after a probe that found nothing.
    ''' </summary>
    Public Enum eVerbindungsart
        keine
        RAPI
        IP
    End Enum

    ''' <summary>
    ''' Registers the two configured IP devices. For a setting value "dev1", the share path becomes
    ''' "\\dev1\SD card".
    ''' </summary>
    Public Sub New()
        _Device_IP_Infos.Add(New Device_IP_Info(My.Settings.Geraet_IP_CS20, "\\" & My.Settings.Geraet_IP_CS20 & "\SD card", "Alrinor CS20"))
        _Device_IP_Infos.Add(New Device_IP_Info(My.Settings.Geraet_IP_TS, "\\" & My.Settings.Geraet_IP_TS & "\SD card", "Alrinor TS"))
    End Sub

#Region "Eigenschaften"
    Private WithEvents _Device As New OpenNETCF.Desktop.Communication.RAPI
    Private _Device_IP_Infos As New List(Of Device_IP_Info)
    Private _IP_verbundenes_Gerät As Device_IP_Info = Nothing
    Private _Verbindungsart As eVerbindungsart = eVerbindungsart.keine
    Public ReadOnly Property Verbindungsart As eVerbindungsart
        Get
            Return _Verbindungsart
        End Get
    End Property
    ''' <summary>
    ''' Reading this property re-runs the DevicePresent probe. In RAPI mode, Connect and Disconnect
    ''' each probe again. Any exception, including a missing Ident key or Name value, results in
    ''' String.Empty.
    ''' </summary>
    Public ReadOnly Property DeviceName As String
        Get
            Try
                If DevicePresent Then
                    Select Case Verbindungsart
                        Case eVerbindungsart.RAPI
                            Me.Connect()
                            Dim r As String = CERegistry.LocalMachine.OpenSubKey("Ident").GetValue("Name").ToString()
                            Me.Disconnect()
                            Return r
                        Case eVerbindungsart.IP
                            Return _IP_verbundenes_Gerät.Bezeichnung
                    End Select
                End If
            Catch ex As Exception
            End Try
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' This getter has side effects: it clears the recorded transport and device first and sets
    ''' them again only on success. ActiveSync takes precedence over IP. The IP device found by the
    ''' previous call is checked alone before the others, which avoids pinging every device when the
    ''' connection still stands. Each IP check can wait up to 2 seconds.
    ''' </summary>
    Public ReadOnly Property DevicePresent As Boolean
        Get
            _Verbindungsart = eVerbindungsart.keine
            Dim letztes_IP_Gerät As Device_IP_Info = _IP_verbundenes_Gerät
            _IP_verbundenes_Gerät = Nothing
            If _Device.DevicePresent Then
                ' Es ist ein Gerät per Activesync angeschlossen
                _Verbindungsart = eVerbindungsart.RAPI
                Return True
            Else
                ' Es ist kein Gerät per Activesync angeschlossen
                ' Beim letzten Zugriff (Anforderung verbunden zu sein) war eine Verbindung per IP aktiv und wenn prüfen ergab, dass die Verbindung immernoch besteht, keinen Funktionsaufrufe realisieren.
                If Not letztes_IP_Gerät Is Nothing Then
                    If PrüfeIP(letztes_IP_Gerät) Then
                        _Verbindungsart = eVerbindungsart.IP
                        _IP_verbundenes_Gerät = letztes_IP_Gerät
                        Return True
                    End If
                End If

                Dim gefunden As Boolean = False
                ' The remaining devices are probed concurrently, so the wait is roughly that of
                ' the slowest probe rather than the sum of all probes. The gefunden flag only lets
                ' iterations that have not yet started skip their probe.
                Parallel.ForEach(
                    _Device_IP_Infos,
                    Sub(Gerät As Device_IP_Info)
                        If Not gefunden Then
                            If Gerät IsNot letztes_IP_Gerät Then
                                If PrüfeIP(Gerät) Then
                                    _Verbindungsart = eVerbindungsart.IP
                                    _IP_verbundenes_Gerät = Gerät
                                    gefunden = True
                                End If
                            End If
                        End If
                    End Sub
                )
                If gefunden Then
                    Return True
                End If
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' A device counts as reachable only if the ping answers within 2000 ms and its share directory
    ''' exists, so a device that answers pings without a reachable share is rejected. Exceptions
    ''' thrown by Ping.Send are not caught here.
    ''' </summary>
    Private Function PrüfeIP(ByVal Gerät As Device_IP_Info) As Boolean
        Using p As New Ping
            If p.Send(Gerät.IP, 2000).Status = IPStatus.Success AndAlso Directory.Exists(Gerät.Basispfad) Then
                Return True
            Else
                Return False
            End If
        End Using
    End Function
    ''' <summary>
    ''' In IP mode there is no session to ask about, so a successful probe alone reports True.
    ''' </summary>
    Public ReadOnly Property Connected As Boolean
        Get
            If DevicePresent Then
                Select Case Verbindungsart
                    Case eVerbindungsart.RAPI
                        Return _Device.Connected 'Nicht sicher!
                    Case eVerbindungsart.IP
                        Return True 'Nicht sicher!
                    Case Else
                        Return False
                End Select
            End If
            Return False
        End Get
    End Property
#End Region

#Region "Public Methoden"
    ''' <summary>
    ''' In IP mode, Connect and Disconnect do nothing, because share access needs no session. Their
    ''' only effect there is the probe that DevicePresent performs.
    ''' </summary>
    Public Sub Connect()
        If DevicePresent Then
            Select Case Verbindungsart
                Case eVerbindungsart.RAPI
                    _Device.Connect()
                Case eVerbindungsart.IP
            End Select
        End If
    End Sub
    Public Sub Disconnect()
        If DevicePresent Then
            Select Case Verbindungsart
                Case eVerbindungsart.RAPI
                    _Device.Disconnect()
                Case eVerbindungsart.IP
            End Select
        End If
    End Sub

#Region "IP-Devices"
    ''' <summary>
    ''' Turns a device path into a share path. For "\SD Card\Daten\a.txt" with base "\\dev1\SD
    ''' card", the first 8 characters are removed to give "\Daten\a.txt", then the leading backslash
    ''' is removed to give "Daten\a.txt", and the result is "\\dev1\SD card\Daten\a.txt". The
    ''' leading backslash must go because Path.Combine returns a rooted second argument unchanged.
    ''' The "\SD Card" test is case-sensitive. With no IP device recorded, the result is
    ''' String.Empty.
    ''' </summary>
    Private Function GetIPDevicePfad(ByVal RemoteFileName As String) As String
        If Not _IP_verbundenes_Gerät Is Nothing Then
            If RemoteFileName.Length > 8 AndAlso RemoteFileName.StartsWith("\SD Card") AndAlso _IP_verbundenes_Gerät.Basispfad.ToLower.EndsWith("sd card") Then
                RemoteFileName = RemoteFileName.Substring(8)
            End If
            If RemoteFileName.StartsWith("\") AndAlso RemoteFileName.Length > 0 Then
                RemoteFileName = RemoteFileName.Substring(1)
            End If

            Return IO.Path.Combine(_IP_verbundenes_Gerät.Basispfad, RemoteFileName)
        End If
        Return String.Empty
    End Function
    ''' <summary>
    ''' Like the other file methods, this uses the transport recorded by the last probe and does not
    ''' probe again. With no transport, it returns False. Over IP, either a file or a directory at
    ''' the path counts as existing.
    ''' </summary>
    Public Function DeviceFileExists(ByVal RemoteFileName As String) As Boolean
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                Return _Device.DeviceFileExists(RemoteFileName)
            Case eVerbindungsart.IP
                Dim Pfad As String = GetIPDevicePfad(RemoteFileName)
                Return IO.File.Exists(Pfad) OrElse IO.Directory.Exists(Pfad)
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Over IP, this is a plain File.Copy from the share to the local path. With Overwrite False
    ''' and an existing target, File.Copy throws an IOException.
    ''' </summary>
    Public Sub CopyFileFromDevice(ByVal LocalFileName As String, ByVal RemoteFileName As String, Optional ByVal Overwrite As Boolean = True)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.CopyFileFromDevice(LocalFileName, RemoteFileName, Overwrite)
            Case eVerbindungsart.IP
                IO.File.Copy(GetIPDevicePfad(RemoteFileName), LocalFileName, Overwrite)
        End Select
    End Sub
    ''' <summary>
    ''' Over IP, Directory.CreateDirectory also creates missing parent folders and does not fail if
    ''' the folder already exists.
    ''' </summary>
    Public Sub CreateDeviceDirectory(ByVal PathName As String)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.CreateDeviceDirectory(PathName)
            Case eVerbindungsart.IP
                IO.Directory.CreateDirectory(GetIPDevicePfad(PathName))
        End Select
    End Sub
    Public Sub CopyFileOnDevice(ByVal ExistingFileName As String, ByVal NewFileName As String, Optional ByVal Overwrite As Boolean = True)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.CopyFileOnDevice(ExistingFileName, NewFileName, Overwrite)
            Case eVerbindungsart.IP
                IO.File.Copy(GetIPDevicePfad(ExistingFileName), GetIPDevicePfad(NewFileName), Overwrite)
        End Select
    End Sub
    ''' <summary>
    ''' Over IP, the RAPI attribute value is passed to File.SetAttributes as its numeric value.
    ''' </summary>
    Public Sub SetDeviceFileAttributes(ByVal FileName As String, ByVal Attributes As RAPI.RAPIFileAttributes)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.SetDeviceFileAttributes(FileName, Attributes)
            Case eVerbindungsart.IP
                IO.File.SetAttributes(GetIPDevicePfad(FileName), Attributes)
        End Select
    End Sub
    Public Sub CopyFileToDevice(ByVal LocalFileName As String, ByVal RemoteFileName As String, Optional ByVal Overwrite As Boolean = True)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.CopyFileToDevice(LocalFileName, RemoteFileName, Overwrite)
            Case eVerbindungsart.IP
                IO.File.Copy(LocalFileName, GetIPDevicePfad(RemoteFileName), Overwrite)
        End Select
    End Sub
    Public Sub DeleteDeviceFile(ByVal FileName As String)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.DeleteDeviceFile(FileName)
            Case eVerbindungsart.IP
                IO.File.Delete(GetIPDevicePfad(FileName))
        End Select
    End Sub
#End Region

#Region "Nur Active-Sync"
    ''' <summary>
    ''' Over IP, or with no transport, this does nothing and raises no error.
    ''' </summary>
    Public Sub CreateDeviceShortcut(ByVal ShortcutName As String, ByVal Target As String)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.CreateDeviceShortcut(ShortcutName, Target)
        End Select
    End Sub
    ''' <summary>
    ''' Over IP this throws, while with no transport it does nothing. An empty command line selects
    ''' the overload that takes no arguments.
    ''' </summary>
    Public Sub CreateProcess(ByVal FileName As String, Optional ByVal CommandLine As String = "")
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                If CommandLine <> String.Empty Then
                    _Device.CreateProcess(FileName, CommandLine)
                Else
                    _Device.CreateProcess(FileName)
                End If
            Case eVerbindungsart.IP
                Throw New NotImplementedException
        End Select
    End Sub
    ''' <summary>
    ''' FileName combines a folder and a search pattern. For example, "\SD Card\Daten\*.txt" splits
    ''' into the folder "\SD Card\Daten" and the pattern "*.txt". Any exception is swallowed, so the
    ''' result can be partial or empty, and it is also empty when no transport is recorded.
    ''' </summary>
    Public Function EnumFiles(ByVal FileName As String) As List(Of RAPI_Wrapper.FileInformation)
        Dim Rückgabeliste As New List(Of RAPI_Wrapper.FileInformation)
        Try
            Dim alleFiles As OpenNETCF.Desktop.Communication.FileList
            Select Case Verbindungsart
                Case eVerbindungsart.RAPI
                    alleFiles = _Device.EnumFiles(FileName)
                    For c As Integer = 0 To alleFiles.Count - 1
                        Rückgabeliste.Add(New RAPI_Wrapper.FileInformation(alleFiles(c)))
                    Next c
                Case eVerbindungsart.IP
                    Dim Pfad As String = IO.Path.GetDirectoryName(FileName)
                    Dim Suchmuster As String = IO.Path.GetFileName(FileName)
                    ' The leading backslash is removed here only for paths outside "\SD Card".
                    ' Paths under "\SD Card" keep it, so that GetIPDevicePfad can remove that
                    ' prefix itself.
                    If Pfad.StartsWith("\") AndAlso Pfad.Length > 1 AndAlso Not Pfad.StartsWith("\SD Card") Then
                        Pfad = Pfad.Substring(1)
                    End If

                    ' Matching directories are added before matching files, and both lists use the
                    ' same pattern.
                    Dim Directories As String() = IO.Directory.GetDirectories(GetIPDevicePfad(Pfad), Suchmuster)
                    Dim files As String() = IO.Directory.GetFiles(GetIPDevicePfad(Pfad), Suchmuster)
                    For Each Dir As String In Directories
                        Rückgabeliste.Add(New FileInformation(New IO.DirectoryInfo(Dir)))
                    Next
                    For Each File As String In files
                        Rückgabeliste.Add(New FileInformation(New IO.FileInfo(File)))
                    Next
            End Select
        Catch ex As Exception
        End Try
        Return Rückgabeliste
    End Function
    ''' <summary>
    ''' Over IP this throws, and with no transport it leaves pSI unchanged.
    ''' </summary>
    Public Sub GetDeviceSystemInfo(ByRef pSI As SYSTEM_INFO)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.GetDeviceSystemInfo(pSI)
            Case eVerbindungsart.IP
                Throw New NotImplementedException
        End Select
    End Sub
    ''' <summary>
    ''' Over IP, each RAPIFileTime value maps to the matching File.Set...Time call. Any other value
    ''' is ignored.
    ''' </summary>
    Public Sub SetDeviceFileTime(ByVal FileName As String, ByVal DesiredTime As RAPI.RAPIFileTime, ByVal NewTime As Date)
        Select Case Verbindungsart
            Case eVerbindungsart.RAPI
                _Device.SetDeviceFileTime(FileName, DesiredTime, NewTime)
            Case eVerbindungsart.IP
                Select Case DesiredTime
                    Case RAPI.RAPIFileTime.Creation
                        IO.File.SetCreationTime(GetIPDevicePfad(FileName), NewTime)
                    Case RAPI.RAPIFileTime.LastAccess
                        IO.File.SetLastAccessTime(GetIPDevicePfad(FileName), NewTime)
                    Case RAPI.RAPIFileTime.LastWrite
                        IO.File.SetLastWriteTime(GetIPDevicePfad(FileName), NewTime)
                End Select
        End Select
    End Sub
#End Region

#End Region
End Class
