Imports NorbeTia.Basis
Imports Trimble.Ssi.Interfaces.Gnss

''' <summary>
''' Uses the same R-series driver as GPS_Trimble_R8; only the antenna type and the height offset
''' differ.
''' </summary>
Public Class GPS_Trimble_R10
    Inherits GPS_Trimble_TPSDK

    Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Return GPS_Antenne_Basis.mögliche_Antennentypen.TRIMBLE_R10
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        MyBase.GNSS_DLL_Pfad = "Trimble.Ssi.Driver.RSeries.dll"

    End Sub

    ''' <summary>
    ''' The measured offset of 0.1491 refers to the antenna bottom edge and is returned as a fixed
    ''' value.
    ''' </summary>
    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            ' als Höhe wird die AntennenUnterkante des R10-Systems verwendet
            ' (siehe Skizze in DIN 18709-3 Abbildung 01)

            ' Hinweis: beschlossen als einzige Methode: gemessener Höhenoffset
            Return 0.1491
        End Get
    End Property

End Class
