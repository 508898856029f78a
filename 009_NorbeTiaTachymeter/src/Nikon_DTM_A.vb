''' <summary>
''' Nikon DTM-A series. The program holds no remote protocol for this instrument: it can be chosen
''' and named, it turns nowhere, and a measurement reports failure.
''' </summary>
Public Class Nikon_DTM_A
    Inherits Tachymeter_Basis

    Public Shared Tachymetername As String = "Nikon DTM-A Serie"

    Public Sub New()
        Tachytyp = eTachymetertypen.Nikon_DTM_A_Serie
        Tachynummer = 201
        Tachyname = Tachymetername
        unterstützt_Anfahren_lokal = False
    End Sub

    Public Overrides Sub Anfahren(ByVal dZenit As Double, ByVal dRichtung As Double, ByVal dStrecke As Double)
    End Sub

    Public Overrides Function Messen(ByVal Messmodus As Parameter.Messmodus, ByRef dRichtung As Double, ByRef dStrecke As Double, ByRef dZenit As Double) As Boolean
        Return False
    End Function

End Class
