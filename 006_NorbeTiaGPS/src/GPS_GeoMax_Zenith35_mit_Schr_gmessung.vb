''' <summary>
''' Same as GPS_GeoMax_Zenith35, with the same antenna type, but Verwendet_Schrägmessung returns
''' True; everything else is inherited.
''' </summary>
Public Class GPS_GeoMax_Zenith35_mit_Schrägmessung
    Inherits GPS_GeoMax_Zenith35

    'überprüft mit Stonex S9 am 01.08.2013

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.GEOMAX_ZENITH35
        End Get
    End Property

    Public Overrides ReadOnly Property Verwendet_Schrägmessung() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
