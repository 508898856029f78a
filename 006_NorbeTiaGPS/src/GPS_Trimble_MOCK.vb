' Mock GNSS antenna. It reuses the GPS_Trimble_TPSDK behaviour but loads the SSI mock GNSS driver
' assembly, reports the TRIMBLE_MOCK antenna type and applies a height offset of zero.
Imports NorbeTia.Basis
Imports Trimble.Ssi.Interfaces.Gnss

Public Class GPS_Trimble_MOCK
    Inherits GPS_Trimble_TPSDK

    Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Return GPS_Antenne_Basis.mögliche_Antennentypen.TRIMBLE_MOCK
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        MyBase.GNSS_DLL_Pfad = "Trimble.Ssi.Driver.MockGnss.dll"

    End Sub

    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            Return 0
        End Get
    End Property

End Class
