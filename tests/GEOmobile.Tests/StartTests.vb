Imports GEO_mobile
Imports Xunit

Public Class StartTests

    ' Main with "start" and no licence file beside the program: the check shows its message and
    ' Main ends before any window opens.
    <Fact>
    Public Sub Start_ohne_Lizenz_endet_mit_Meldung()
        Dialoge.Starten()
        Try
            Programmstart.Main("start")
        Finally
            Dialoge.Beenden()
        End Try
        Assert.StartsWith("Keine Lizenzdatei gefunden!", Assert.Single(Dialoge.Texte))
        Assert.Null(Globale_Objekte.myfrmMain)
    End Sub

End Class
