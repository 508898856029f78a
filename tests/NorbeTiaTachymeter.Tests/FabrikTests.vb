Imports NorbeTia.Tachymeter
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FabrikTests

    ' The settings screen lists getTachymetername of every type; the factory makes the
    ' driver of that type from the name.
    <Fact>
    Public Sub Jeder_gelistete_Name_gibt_seinen_Treiber()
        For Each Typ As Tachymeter_Basis.eTachymetertypen In [Enum].GetValues(GetType(Tachymeter_Basis.eTachymetertypen))
            Dim Treiber As Tachymeter_Basis = Tachymeter_Basis.getTachymetertreiber(Tachymeter_Basis.getTachymetername(Typ))
            ' manuelle_Eingabe and the instruments without a driver here (no name) give none.
            If Typ = Tachymeter_Basis.eTachymetertypen.manuelle_Eingabe OrElse Tachymeter_Basis.getTachymetername(Typ) = "" Then
                Assert.Null(Treiber)
            Else
                Assert.Equal(Typ, Treiber.Tachymetertyp)
            End If
        Next
    End Sub

End Class
