' Module with shared constants, an unused version number and the CRLF terminator, plus a routine
' that disposes the global Alrinor parameter form and clears its reference.
Imports NorbeTia.Schnittstellen
Module pbAlrinor

    Public Const Version As Integer = 0 'not used
    ' general
    Public Const TRM As String = ((ChrW(13) & ChrW(10)))

    Public Sub FläLeicaDispose()
        If Globale_Objekte.myfrmAlrinorParameter IsNot Nothing Then
            Form_Dispose_x86(Globale_Objekte.myfrmAlrinorParameter)
            Globale_Objekte.myfrmAlrinorParameter = Nothing
        End If
    End Sub

End Module
