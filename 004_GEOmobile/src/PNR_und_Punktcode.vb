''' <summary>
''' Pairs a point number, parsed to Decimal after dots become commas, with its point code. An empty
''' number leaves PNR_Decimal at 0, and a non-numeric one throws.
''' </summary>
Public NotInheritable Class PNR_und_Punktcode
    Public PNR_Decimal As Decimal
    Public Punktcode As Berechnungsschritt.mögliche_Punktcodes


    Public Sub New(ByVal Punktnummer As String, ByVal Code As Berechnungsschritt.mögliche_Punktcodes)
        Me.Punktcode = Code
        If Not Punktnummer = String.Empty Then
            Me.PNR_Decimal = Convert.ToDecimal(Punktnummer.Replace(".", ","))
        End If
    End Sub
End Class
