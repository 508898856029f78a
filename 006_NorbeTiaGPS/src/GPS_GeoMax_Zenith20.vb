''' <summary>
''' Inherits all behaviour from GPS_Stonex_S9_III_kompatibel and changes only the reported antenna
''' type, GEOMAX_ZENITH20, and the height offset, 0.0781.
''' </summary>
Public Class GPS_GeoMax_Zenith20
    Inherits GPS_Stonex_S9_III_kompatibel

    'überprüft mit Stonex S9 am 01.08.2013

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.GEOMAX_ZENITH20
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.0781
        End Get
    End Property

End Class
