''' <summary>
''' Keeps everything from GPS_Stonex_S10 but reports its own antenna type and returns True from
''' Verwendet_Schrägmessung.
''' </summary>
Public Class GPS_Stonex_S10_mit_Schrägmessung
    Inherits GPS_Stonex_S10

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            Return mögliche_Antennentypen.STONEX_S10_mit_Schrägmessung
        End Get
    End Property

    Public Overrides ReadOnly Property Verwendet_Schrägmessung() As Boolean
        Get
            Return True
        End Get
    End Property

End Class
