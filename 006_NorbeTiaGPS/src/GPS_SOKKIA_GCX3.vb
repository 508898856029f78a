''' <summary>
''' Antennentyp is not overridden, so this model reports the identifier from GPS_Selvatro_GRIL.
''' </summary>
Public Class GPS_SOKKIA_GCX3 : Inherits GPS_Selvatro_GRIL

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.1567
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Akkuabfrage() As Boolean
        Get
            Return True
        End Get
    End Property


End Class
