''' <summary>
''' E90
''' </summary>
''' <remarks></remarks>
Public Class GPS_South_Galaxy_G1_V2
    Inherits GPS_South_Galaxy_G1_Plus

    ''' <summary>
    ''' Typ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            ' Only the type, height offset, geoid flag and GSM support are overridden here;
            ' connection handling and everything else come from GPS_South_Galaxy_G1_Plus.
            Return mögliche_Antennentypen.SOUTH_GALAXY_G1_V2
        End Get
    End Property

    ''' <summary>
    ''' Eigendefinierter Höhenoffset
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.1095
        End Get
    End Property

    ''' <summary>
    ''' Geoid-Undulation des NMEA-GGA-Protokoll addieren?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property GGA_Geoidundulation_addieren() As Boolean
        Get
            ' True means the geoid undulation field of GGA sentences is added to the height.
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Wird GSM-Telefonverbindung unterstützt?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Unterstützt_GSM_Telefonverbindung() As Boolean
        Get
            Return True
        End Get
    End Property
End Class
