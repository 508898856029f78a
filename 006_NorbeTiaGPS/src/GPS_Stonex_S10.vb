''' <summary>
''' Configures GPS_Stonex_S9_III_kompatibel for one model: its own antenna type, a fixed height
''' offset of 0.14, geoid undulation added to GGA heights, and the level reported as supported.
''' </summary>
Public Class GPS_Stonex_S10
    Inherits GPS_Stonex_S9_III_kompatibel

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.STONEX_S10
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.14R
        End Get
    End Property

    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Libelle() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
