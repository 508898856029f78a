''' <summary>
''' Reuses GPS_externes_Tool's serial or Bluetooth NMEA reading unchanged, and only reports the
''' EMLID_REACH_RS2 antenna type and a height offset of 0.134.
''' </summary>
Public Class GPS_Emlid_Reach_RS2
    Inherits GPS_externes_Tool

    'Getrennt vom Controller

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.EMLID_REACH_RS2
        End Get
    End Property

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0.134
        End Get
    End Property

End Class
