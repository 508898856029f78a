''' <summary>
''' Keeps the GPS_Stonex_S9_III_kompatibel behaviour but reports the GEOMAX_ZENITH35 antenna type
''' and a height offset of zero, and returns True for Unterstützt_Libelle.
''' </summary>
Public Class GPS_GeoMax_Zenith35
    Inherits GPS_Stonex_S9_III_kompatibel

    'überprüft mit Stonex S9 am 01.08.2013

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.GEOMAX_ZENITH35
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property Unterstützt_Libelle As Boolean
        Get
            'Adatpiert am 06.08.2018
            Return True
        End Get
    End Property
End Class
