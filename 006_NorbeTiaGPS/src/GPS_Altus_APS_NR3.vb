''' <summary>
''' Die Klasse dient als Basis für ALTUS APS_NR3 Sensoren
''' </summary>
''' <remarks></remarks>
Public Class GPS_Altus_APS_NR3
    Inherits GPS_Altus_APS_NR2

    'überprüft am 22.7.2020

    Public Overrides ReadOnly Property Antennentyp() As mögliche_Antennentypen
        Get
            ' All behaviour comes from GPS_Altus_APS_NR2; only the reported receiver type
            ' differs.
            Return mögliche_Antennentypen.ALTUS_APS_NR3
        End Get
    End Property

End Class
