Imports NorbeTia.Basis
Imports Trimble.Ssi.Interfaces.Gnss

''' <summary>
''' Shares the R-series driver with GPS_Trimble_R10; only the antenna type and the height offset
''' differ.
''' </summary>
Public Class GPS_Trimble_R8
    Inherits GPS_Trimble_TPSDK

    Public Overrides ReadOnly Property Antennentyp() As GPS_Antenne_Basis.mögliche_Antennentypen
        Get
            Return GPS_Antenne_Basis.mögliche_Antennentypen.TRIMBLE_R6_R8
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        MyBase.GNSS_DLL_Pfad = "Trimble.Ssi.Driver.RSeries.dll"

    End Sub

    ''' <summary>
    ''' Fixed measured offset of 0.0649, the single method used for this model.
    ''' </summary>
    Public Overrides ReadOnly Property Höhenoffset() As Double
        Get
            ' Hinweis: beschlossen als einzige Methode: gemessener Höhenoffset
            ' Siehe auch PDFs "Messung Antennenoffset R8..." von 2011
            Return 0.0649
        End Get
    End Property

End Class
