' Fills a MEMORYSTATUS structure with memory figures from the Windows CE GlobalMemoryStatus call.
Imports System.Runtime.InteropServices

Public NotInheritable Class MemoryInfo
    <DllImport("CoreDll.dll")> _
    <CLSCompliant(False)> _
    Public Shared Sub GlobalMemoryStatus(ByRef lpBuffer As MEMORYSTATUS)
    End Sub

    <CLSCompliant(False)> _
    Public Structure MEMORYSTATUS
        Public dwLength As UInt32
        Public dwMemoryLoad As UInt32
        Public dwTotalPhys As UInt32
        Public dwAvailPhys As UInt32
        Public dwTotalPageFile As UInt32
        Public dwAvailPageFile As UInt32
        Public dwTotalVirtual As UInt32
        Public dwAvailVirtual As UInt32
    End Structure

    <CLSCompliant(False)> _
    Public Shared Function GetMemoryStatus(ByRef memStatus As MEMORYSTATUS) As Boolean
        ' dwLength must hold the structure size before the call: eight 32-bit fields make 32
        ' bytes. Any exception yields False; otherwise the result is True, since the native
        ' routine returns nothing to check.
        Try
            'Set structure size
            memStatus.dwLength = 32
            'Call memory status
            GlobalMemoryStatus(memStatus)
        Catch
            Return False
        End Try

        Return True
    End Function
End Class
