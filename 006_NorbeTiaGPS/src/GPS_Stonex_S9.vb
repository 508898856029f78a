''' <summary>
''' Specializes GPS_Stonex_S9_kompatibel with this model's antenna type, a fixed height offset of
''' 0.0884 and True for GGA_Geoidundulation_addieren. Everything else is inherited unchanged.
''' </summary>
Public Class GPS_Stonex_S9
    Inherits GPS_Stonex_S9_kompatibel

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.STONEX_S9
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.0884R
        End Get
    End Property

    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
