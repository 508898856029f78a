Imports System.Runtime.InteropServices
Imports System.Xml.XPath

''' <summary>
''' External API Funktionen. Die DLL muss bereits vorhanden sein.
''' </summary>
''' <summary>
''' Static wrappers around the GETAC PS336 functions exported by externapi.dll; the DLL has to be
''' present on the device, otherwise each call throws when it is first used.
''' </summary>
Public Class GETAC_PS_336

#Region "API_Compass"
    <DllImport("externapi.dll", EntryPoint:="EComAcc_InitDevice", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function EComAcc_InitDevice() As Boolean

    End Function

    <DllImport("externapi.dll", EntryPoint:="EComAcc_DeinitDevice", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function EComAcc_DeinitDevice() As Boolean

    End Function

    <DllImport("externapi.dll", EntryPoint:="EComAcc_GetData", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function EComAcc_GetData(Data() As Integer) As Boolean

    End Function

    ''' <summary>
    ''' Kompass eingeschaltet?
    ''' </summary>
    Public Shared ReadOnly Property Compass_ist_Offen() As Boolean
        Get
            Return _CompassOffen
        End Get
    End Property
    Private Shared _CompassOffen As Boolean
    ''' <summary>
    ''' Kompass einschalten
    ''' </summary>
    Public Shared Sub CompassOpen()
        ' The flag follows the return value of the init call, so a failed init leaves the compass
        ' reported as closed.
        _CompassOffen = EComAcc_InitDevice()
    End Sub

    ''' <summary>
    ''' Kompass ausschalten
    ''' </summary>
    Public Shared Sub CompassClose()
        ' Deinit is called even when the compass was never opened; afterwards the flag is always
        ' False.
        EComAcc_DeinitDevice()

        _CompassOffen = False
    End Sub

    ''' <summary>
    ''' Kompass Richtung abfragen (0° bis 359°) bei Fehler 0 zurückgeben
    ''' </summary>
    ''' <returns>0° bis 359°</returns>
    Public Shared Function CompassGetHeading() As Integer
        ' Four integers are passed to the driver, and only the first one is used as the heading.
        Dim Data(3) As Integer

        If (EComAcc_GetData(Data)) Then
            Return Data(0)
        End If
        ' Nothing is 0 for Integer, so a failed read looks the same as a heading of north.
        Return Nothing
    End Function
#End Region

#Region "API_Systemcalls"

    <DllImport("externapi.dll", EntryPoint:="Backlight_GetLevel", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function Backlight_GetLevel(ByRef Level As UInt32) As Boolean
    End Function

    <DllImport("externapi.dll", EntryPoint:="Backlight_SetLevel", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function Backlight_SetLevel(ByVal Level As UInt32) As Boolean
    End Function

    <DllImport("externapi.dll", EntryPoint:="GetSerialNumber", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function GetSerialNumber(ByVal lpszSN() As Char, ByVal dwSize As Integer, ByVal dwMode As Integer) As Boolean
    End Function
#End Region

#Region "API Funktionen    "
    ''' <summary>
    ''' Seriennummer zurückgeben
    ''' </summary>
    Public Shared Function GetSerialNumber() As String
        ' The buffer holds 8 characters. The result is built from the whole buffer, so it is
        ' always 8 characters long.
        Dim SN() As Char = New Char(7) {}
        If GetSerialNumber(SN, 8, 0) Then
            Return New String(SN)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Hintergrundbeleuchtung (0 = dunkel bis 255 = ganz hell)
    ''' </summary>
    Public Shared Property BackLight_Level() As Integer
        Get
            Dim value As UInt32

            If Backlight_GetLevel(value) Then
                ' The driver level 0..8 is scaled to 0..255. For example, level 4 gives 4 * 31.875
                ' = 127.5, which VB rounds to 128.
                Return value * (255 / 8)
            End If
            ' Returns 0 when the level cannot be read.
            Return Nothing
        End Get
        Set(ByVal value As Integer)
            ' This is the reverse scaling, truncated into UInt32. For example, 128 / 31.875 =
            ' 4.02, which gives level 4.
            Backlight_SetLevel(value / (255 / 8))

        End Set
    End Property
#End Region

End Class
