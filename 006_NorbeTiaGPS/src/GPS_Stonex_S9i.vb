''' <summary>
''' Describes a Stonex S9i receiver by reusing GPS_Stonex_S9_III_kompatibel and overriding four
''' properties: antenna type STONEX_S9i, a fixed height offset of 0.085, and True for the
''' GGA_Geoidundulation_addieren and Unterstützt_Libelle flags. All other behaviour is inherited
''' unchanged.
''' </summary>
Public Class GPS_Stonex_S9i
    Inherits GPS_Stonex_S9_III_kompatibel

    Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Return GPS_Antenne_Basis.mögliche_Antennentypen.STONEX_S9i
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.085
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
