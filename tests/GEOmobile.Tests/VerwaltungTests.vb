Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports Xunit

' Administration page (frmMain.4.vb CtrlMenü1_Menüpunkt_gewählt, "NorbeTia - Verwaltung"), behind the
' licence check as Programmstart opens frmMain.
Public Class VerwaltungTests

    Private Shared Function Daten(name As String) As String
        Return IO.Path.Combine(Globale_Objekte.DatenPfad, name)
    End Function

    ' Clicks a button of a form (its Click handler, as the button raises it).
    Private Shared Sub Knopf(f As Object, name As String)
        f.GetType().GetMethod(name & "_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
    End Sub

    ' The answer to a ShowDialog form: its button clicked once the form has been shown (a dialog
    ' whose Load pumps messages is seen by the answering timer while it still loads).
    Private Shared Function Mit(name As String) As Action(Of Form)
        Return Sub(fenster)
                   Dim gezeigt As Boolean = False, ticks As Integer = 0
                   AddHandler fenster.Shown, Sub() gezeigt = True
                   Dim uhr As New Timer With {.Interval = 100}
                   AddHandler uhr.Tick, Sub()
                                            ticks += 1
                                            If Not gezeigt AndAlso ticks < 20 Then Return
                                            uhr.Dispose()
                                            Knopf(fenster, name)
                                        End Sub
                   uhr.Start()
               End Sub
    End Function

    ' 1: a new project gets its schema and is opened as the working copy <name>_tmp.db
    <Fact>
    Public Sub Projekt_neu_anlegen_und_öffnen()
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, "Neu1*") : IO.File.Delete(d) : Next
        Dialoge.Starten()
        Try
            Dim f As frmMain = Programmstart.frmMain_öffnen()
            Eingaben.Eingeben("Neu1")
            Dialoge.Antworten(Mit("cmdOK"))
            Knopf(f, "cmdProjekt_neu")
            Assert.True(IO.File.Exists(Daten("Neu1_tmp.db")))
            Assert.Equal("Neu1", Globale_Objekte.Projektname)
        Finally
            Dialoge.Beenden()
            Console.WriteLine(String.Join(Environment.NewLine, Dialoge.Texte))
            For Each a In Dialoge.Ausnahmen : Console.WriteLine(a) : Next
            Programmstart.frmMain_schließen()
        End Try
    End Sub

End Class
