' Starts the main program by passing the single argument "Start" to NorbeTia.Main.
Imports Microsoft.VisualBasic.Devices


Public Class Start_EXE_Hilfsklasse
    Public Shared Sub GEO_mobile_starten()
        Dim sargs(0) As String
        sargs(0) = "Start"
        NorbeTia.Main(sargs)

    End Sub

End Class
