Imports GEO_mobile
Imports System.Windows.Forms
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

    ' A licence file whose signature does not match is refused with its message, and Main ends.
    <Fact>
    Public Sub Start_mit_falsch_signierter_Lizenz_endet_mit_Meldung()
        Dim datei As String = IO.Path.Combine(Globale_Objekte.ProgrammPfad, "geoint.gslic")
        IO.File.WriteAllText(datei, "Lizenz=" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("<Lizenz><Büroname>X</Büroname></Lizenz>")) & vbLf &
                                    "Signatur=" & Convert.ToBase64String(New Byte(127) {}))
        Dialoge.Starten()
        Try
            Programmstart.Main("start")
        Finally
            Dialoge.Beenden()
            IO.File.Delete(datei)
        End Try
        Assert.StartsWith("Die Lizenz konnte nicht verifiziert werden!", Assert.Single(Dialoge.Texte))
        Assert.Null(Globale_Objekte.myfrmMain)
    End Sub

    ' Behind the check frmMain opens with its menu: both pages are listed, and choosing an entry
    ' (double click, as frmMain.4.vb CtrlMenü1_Menüpunkt_gewählt takes it) opens its screen.
    <Fact>
    Public Sub Hauptfenster_Menü_öffnet_Bildschirm()
        Dim geöffnet As String = Nothing
        Dialoge.Starten()
        Try
            Dim f As frmMain = Programmstart.frmMain_öffnen()
            Dim menü As ctrlMenü = Programmstart.Element(Of ctrlMenü)(f, "CtrlMenü1")
            Dim liste As Resco.Controls.AdvancedList.AdvancedList = Programmstart.Element(Of Resco.Controls.AdvancedList.AdvancedList)(menü, "AdvancedList1")
            Dim seiten As New List(Of String)
            For i As Integer = 1 To 2
                seiten.Add(Programmstart.Element(Of Control)(menü, "cmdTitel").Text)
                menü.Menü_wechseln(True)
            Next
            Assert.Contains("NorbeTia - Berechnung", seiten)
            Assert.Contains("NorbeTia - Verwaltung", seiten)
            Assert.Equal("13 - Taschenrechner", liste.DataRows(12)(0).ToString())
            Dialoge.Antworten(New Action(Of Form)(Sub(fenster)
                                                       geöffnet = fenster.GetType().Name
                                                       fenster.Close()
                                                   End Sub))
            liste.SelectedRow = liste.DataRows(12)
            GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(liste, {EventArgs.Empty})
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal("frmTaschenrechner", geöffnet)
    End Sub

End Class
