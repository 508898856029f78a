''' <summary>
''' Gathers the sentences of one epoch. GSV and GSA are lists because several arrive per epoch,
''' while the others hold one record each.
''' </summary>
Public NotInheritable Class GPS_Epoche

    Public GSV As New List(Of GPS_Datensatz) ' GSV werden von allen Systemen in einer Message mitgeliefert
    Public GSA As New List(Of GPS_Datensatz) ' pro System eine GSA Message

    Public GGA As GPS_Datensatz ' System wird angegeben
    Public GGQ As GPS_Datensatz ' System wird nicht angegeben. Es gibt auch hier keine differenzierung für die High Precision Daten des NTRIP

    Public RMC As GPS_Datensatz ' System wird angegeben
    Public LLQ As GPS_Datensatz ' System wird nicht angegeben

    Public GST As GPS_Datensatz ' System wird nicht angegeben

End Class
