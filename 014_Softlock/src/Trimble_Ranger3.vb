' Drives the Trimble Ranger3 compass and backlight through Windows CE coredll calls. CompassOpen
' opens the CMP1: driver, sets its polling interval and keeps the handle in shared state.
' CompassGetHeading and the polling helpers send DeviceIoControl requests on that handle, so they
' rely on a successful CompassOpen, and CompassClose releases the handle. BackLightChangeEvent
' signals a named system event after the backlight registry values change.
Imports System.Runtime.InteropServices

Public Class Trimble_Ranger3

    Private Declare Function CreateFile Lib "coredll" ( _
            ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
            ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, _
            ByVal dwCreationDisposition As Integer, ByVal dwFLagsAndAttributes As Integer, _
            ByVal hTemplateFile As Integer) As Integer

    <DllImport("coredll")> _
    Private Shared Function SetDevicePower( _
            ByVal pvDevice As String, ByVal dwDeviceFlags As Integer, _
            ByVal DeviceState As DevicePowerState) As Integer
    End Function

    Public Enum DevicePowerState
        Unspecified = -1
        D0 = 0 'Full On: full power, full functionality
        D1 = 1 'Low power, device ready to get back to D0
        D2 = 2 'Standby: Lowest power consumption with full device context loss
        D3 = 3 'lower than D2. Between standby and power off
        D4 = 4 'Power off
    End Enum

    ''' <summary>
    ''' Packs an I/O control code as DeviceType×65536 | Access×16384 | Function×4 | Method, which
    ''' shifts the fields by 16, 14 and 2 bits. Example: CTL_CODE(34, 2432, 2, 0) = 2228224 + 9728 +
    ''' 2 = 2237954 (0x222602). The untyped parameters are multiplied as Double and converted to
    ''' Long by Or.
    ''' </summary>
    Private Shared Function CTL_CODE(ByVal lngDeviceType, ByVal lngFunction, ByVal lngMethod, ByVal lngAccess) As Long
        Return lngDeviceType * 65536.0 _
                Or lngAccess * 16384.0 _
                Or lngFunction * 4.0 _
                Or lngMethod
    End Function

#Region "Win32-API"
    Private Declare Function OpenEvent Lib "coredll.dll" (ByVal desiredAccess As Integer, ByVal inheritHandle As Boolean, ByVal name As String) As IntPtr
    Private Declare Function EventModify Lib "coredll.dll" (ByVal hEvent As IntPtr, ByVal func As Integer) As Boolean
    Private Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Boolean
    Private Declare Function DeviceIoControl Lib "coredll.dll" (ByVal hDevice As Integer, ByVal dwIoControlCode As Integer, ByVal lpInBuffer() As Byte, ByVal nInBufferSize As Integer, ByVal lpOutBuffer() As Byte, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Shared ReadOnly EVENT_ALL_ACCESS As Integer = 2031619
#End Region

#Region "Hintergrundbeleuchtung"
    Public Shared Sub BackLightChangeEvent()
        Dim hBacklightChangeEvent As IntPtr
        ' Opens the existing event by name, modifies it with function 3 and closes the handle
        ' straight away. Geräteinformationen calls this after writing a new brightness level.
        hBacklightChangeEvent = OpenEvent(EVENT_ALL_ACCESS, False, "BackLightChangeEvent")
        EventModify(hBacklightChangeEvent, 3)
        CloseHandle(hBacklightChangeEvent)
    End Sub
#End Region

#Region "Kompass"
    ''' <summary>
    ''' Kompassstatus : Offen oder geschlossen?
    ''' </summary>
    Public Shared ReadOnly Property Compass_ist_Offen() As Boolean
        Get
            Return _CompassOffen
        End Get
    End Property

    Private Shared _compasshandle As IntPtr
    Private Shared _CompassOffen As Boolean
    ''' <summary>
    ''' Kompass einschalten
    ''' </summary>
    Public Shared Sub CompassOpen(Optional ByVal Polling_Intervall As Integer = 1)
        ' Opens the compass driver by device name with zero access, share and creation arguments.
        ' A result of -1 means the open failed, and the method then returns leaving _CompassOffen
        ' False.
        _compasshandle = CreateFile("CMP1:", 0, 0, 0, 0, 0, 0)
        If _compasshandle.ToInt32() = -1 Then Return
        ' The interval defaults to 1 second; the result of setting it does not affect
        ' _CompassOffen.
        CompassSetPolling(Polling_Intervall)
        _CompassOffen = True
    End Sub

    ''' <summary>
    ''' Kompass ausschalten
    ''' </summary>
    Public Shared Sub CompassClose()
        ' The handle is closed only after a successful open, so a second close, or one without an
        ' open, only clears the flag.
        If _CompassOffen Then
            CloseHandle(_compasshandle)
        End If
        _CompassOffen = False
    End Sub

    ''' <summary>
    ''' Kompass Richtung abfragen (0° bis 359°) bei Fehler -1 zurückgeben
    ''' </summary>
    ''' <returns>0° bis 359°</returns>
    Public Shared Function CompassGetHeading() As Integer
        Dim bReturn As Boolean
        Dim BytesReturned As Integer
        Dim RB(8) As Byte
        '#define   IOCTL_CMP_GET_HEADING      CTL_CODE(FILE_DEVICE_UNKNOWN, 0x980, METHOD_OUT_DIRECT, FILE_ANY_ACCESS)

        bReturn = DeviceIoControl(_compasshandle, CTL_CODE(34, 2432, 2, 0), Nothing, 0, RB, 8, BytesReturned, 0)
        ' On success the buffer is cut to the bytes the driver wrote, and the heading is read from
        ' its first four bytes as an Int32.
        If bReturn Then
            ReDim Preserve RB(BytesReturned - 1)
            Dim s As String = ""
            For Each B As Byte In RB
                s &= (B & " ")
            Next
            Return BitConverter.ToInt32(RB, 0)
        End If
        ' -1 marks a failed IOCTL; Geräteinformationen.Kompass_Richtung passes it on unchanged.
        Return -1

    End Function

    ''' <summary>
    ''' Kompass Messintervall Abfragen (in Sekunden)
    ''' </summary>
    Private Shared Function CompassGetPolling() As Integer
        Dim bReturn As Boolean
        Dim Buffer(4) As Byte

        '#define   IOCTL_CMP_GET_POLLING      CTL_CODE(FILE_DEVICE_UNKNOWN, 0x982, METHOD_OUT_DIRECT, FILE_ANY_ACCESS)
        bReturn = DeviceIoControl(_compasshandle, CTL_CODE(34, 2434, 2, 0), Nothing, 0, Buffer, 4, 0, 0)

        If bReturn Then
            ' The request uses CTL_CODE(34, 2434, 2, 0) = 2237962 and returns only the first
            ' output byte, that is the low byte of the interval; a failed call gives -1.
            Return Buffer(0)
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Kompass Messintervall setzen. 
    ''' </summary>
    ''' <param name="Intervall_in_Sekunden"></param>
    Private Shared Function CompassSetPolling(ByVal Intervall_in_Sekunden As Integer) As Boolean

        Dim bReturn As Boolean
        Dim Buffer() As Byte

        ' The interval travels as the four bytes of an Int32 in machine order, so 1 becomes 01 00
        ' 00 00 on a little-endian device. It is sent with CTL_CODE(34, 2435, 1, 0) = 2237965.
        Buffer = BitConverter.GetBytes(Intervall_in_Sekunden)

        '#define   IOCTL_CMP_SET_POLLING      CTL_CODE(FILE_DEVICE_UNKNOWN, 0x983, METHOD_IN_DIRECT, FILE_ANY_ACCESS)
        bReturn = DeviceIoControl(_compasshandle, CTL_CODE(34, 2435, 1, 0), Buffer, Buffer.Length, Nothing, 0, 0, 0)

        ' True only when the driver accepts the new interval.
        Return bReturn
    End Function
#End Region


End Class
