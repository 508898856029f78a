''' <summary>
''' Two plain records as read from the database: an area given as parallel Y and X coordinate lists
''' with a type, and a line between two point numbers with type, radius and a manual-creation flag.
''' </summary>
Public NotInheritable Class Fläche_aus_Datenbank

#Region "Deklarationen"

    Public ID As Int32 = - 1
    Public Art As String = String.Empty
    Public Y As New List(Of Double)
    Public X As New List(Of Double)

#End Region

End Class

Public NotInheritable Class Linie_aus_Datenbank

#Region "Deklarationen"

    Public ID As Int32 = - 1
    Public PNR1 As String = String.Empty
    Public PNR2 As String = String.Empty
    Public Art As String = String.Empty
    Public Radius As Double
    Public manuell_angelegt As Boolean

#End Region

End Class
