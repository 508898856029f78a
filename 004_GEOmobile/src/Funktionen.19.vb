Partial Public NotInheritable Class Funktionen

    ''' <summary>Order of project files by file name, case ignored.</summary>
    Public Shared Function CompareFileInfo(ByVal x As System.IO.FileInfo, ByVal y As System.IO.FileInfo) As Integer
        Return String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
