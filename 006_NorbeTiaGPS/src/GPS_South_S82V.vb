''' <summary>
''' (South Surveying and Mapping S82V)
''' </summary>
''' <remarks></remarks>
Public Class GPS_South_S82V
    Inherits GPS_Stonex_S9_kompatibel


    ''' <summary>
    ''' Typ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            ' Only the type, height offset, geoid flag and GSM support differ here; the
            ' protocol comes from GPS_Stonex_S9_kompatibel.
            Return mögliche_Antennentypen.SOUTH_S82V
        End Get
    End Property

    ''' <summary>
    ''' Eigendefinierter Höhenoffset
    ''' 1,1 77848um über GNSS  0,0884
    ''' 0,77848um über dem GPS-Center -0.0884
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides ReadOnly Property Höhenoffset() As Double
        Get
            ' Positive value, although the summary also lists -0.0884 measured from the GPS
            ' center.
            Return 0.0884
        End Get
    End Property

    Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            Return True
        End Get
    End Property

    Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
