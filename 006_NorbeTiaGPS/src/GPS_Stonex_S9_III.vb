''' <summary>
''' Specializes GPS_Stonex_S9_III_kompatibel like GPS_Stonex_S10, but with a height offset of 0.085,
''' its own antenna type, and Unterstützt_Libelle left as inherited.
''' </summary>
Public Class GPS_Stonex_S9_III
    Inherits GPS_Stonex_S9_III_kompatibel

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.STONEX_S9_III
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.085R
        End Get
    End Property

    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
