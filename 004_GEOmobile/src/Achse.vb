'''	<exclude />
Public NotInheritable Class Achse
    ''' <exclude />
    Public PNR_A As String = String.Empty
    ''' <exclude />
    Public PNR_E As String = String.Empty
    ''' <exclude />
    Public PNR_A_ist_Altpunkt As Boolean
    ''' <exclude />
    Public PNR_E_ist_Altpunkt As Boolean
    ''' <exclude />
    Public Meßstapelindex As Integer
    ''' <exclude />
    Public Soll_Y As Double
    ''' <exclude />
    Public Soll_X As Double
    ''' <exclude />
    Public Soll_Z As Double
    ''' <exclude />
    Public Maß_A As Double
    ''' <exclude />
    Public Maß_E As Double
End Class
