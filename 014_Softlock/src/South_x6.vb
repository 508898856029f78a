' Declares three GPS power entry points of SDK_API.dll as public shared P/Invoke functions; each
' hands the native result back as Boolean with no further handling.
Imports System.Runtime.InteropServices

'Provides C system calls to the C API
Public Class South_X6

#Region "API_Systemcalls"

#Region "GEO_smart"


    <DllImport("SDK_API.dll")> _
   Public Shared Function GPSPowerOff() As Boolean

    End Function

    <DllImport("SDK_API.dll")> _
    Public Shared Function GPSPowerOn() As Boolean

    End Function

    <DllImport("SDK_API.dll")> _
    Public Shared Function GPSPowerState() As Boolean

    End Function

#End Region

#End Region
End Class
