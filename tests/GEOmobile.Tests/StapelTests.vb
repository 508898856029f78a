Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Reflection
Imports Xunit

' Jobs 3, 8, 28 and 29 behind the licence check, in a project opened as BerechnungTests opens it;
' its helpers (Projekt_öffnen, Schritte, Ein, Fokus, Klick, Knopf, Lesen, Gespeichert) are reused.
Public Class StapelTests

    Private Shared Function B(Of T)(name As String, ParamArray a() As Object) As T
        Return CType(GetType(BerechnungTests).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, a), T)
    End Function
    Private Shared Function A(name As String, ParamArray w() As Object) As Action(Of Form)
        Return B(Of Action(Of Form))(name, w)
    End Function
    Private Shared Function Schritte(ParamArray s() As Action(Of Form)) As Action(Of Form)
        Return B(Of Action(Of Form))("Schritte", New Object() {s})
    End Function
    Private Shared Function Taste(name As String, k As Keys) As Action(Of Form)
        Return Sub(f) GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(If(name = "", f, Programmstart.Element(Of Control)(f, name)), {New KeyEventArgs(k)})
    End Function

    ' The entry of a menu page chosen as a user does (double click); returns when its screen closed.
    Private Shared Sub Menü(f As frmMain, seite As String, index As Integer)
        Dim m As ctrlMenü = Programmstart.Element(Of ctrlMenü)(f, "CtrlMenü1")
        Do Until Programmstart.Element(Of Control)(m, "cmdTitel").Text.Contains(seite)
            m.Menü_wechseln(True)
        Loop
        Dim liste = Programmstart.Element(Of Resco.Controls.AdvancedList.AdvancedList)(m, "AdvancedList1")
        liste.SelectedRow = liste.DataRows(index)
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(liste, {EventArgs.Empty})
    End Sub

    ' 3: the line intersection 1-3 x 2-4 (point 10) computed on the calculation page is listed in
    ' batch 1 (menu "Messwerte editieren"); Space switches it off (BERECHNUNGEN.AKTIV 0), the
    ' re-evaluation deletes its new point when asked to; on again, re-evaluated with the old points
    ' the program offers, 10 is computed anew; Enter reopens its screen with the stored points.
    <Fact>
    Public Sub Stapel_bearbeiten_und_neu_auswerten()
        Dim w As New List(Of String), r As New Dictionary(Of String, String)
        Dim stand As Action(Of Form) = Sub(s)
                                           Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT AKTIV FROM BERECHNUNGEN WHERE TYP = 12", Globale_Objekte.SQL_Datenbank.SQL_Connection)
                                               w.Add(cmd.ExecuteScalar() & " " & B(Of String)("Gespeichert", "10", "-00"))
                                           End Using
                                       End Sub
        Dialoge.Starten(Schritte(A("Ein", "txtPNR_1", "1"), A("Ein", "txtPNR_2", "3"), A("Ein", "txtPNR_3", "2"), A("Ein", "txtPNR_4", "4"), A("Fokus", "cmdSeiteWechseln"),
                                 A("Klick", "cmdSeiteWechseln"), A("Ein", "txtPNR_N", "10"), A("Fokus", "txtSY"), A("Knopf", "cmdHinzu")))
        Try
            Dim f As frmMain = B(Of frmMain)("Projekt_öffnen", "Stapel3")
            Menü(f, "Berechnung", 5)
            Dialoge.Antworten(Schritte(Sub(s)
                                           Dim z = Programmstart.Element(Of Resco.Controls.AdvancedList.AdvancedList)(s, "advancedList1").DataRows(0)
                                           w.Add(z(1) & " " & z(2))
                                       End Sub, Taste("advancedList1", Keys.Space), stand, A("Klick", "cmdNeuAuswerten_DV"), stand,
                                       Taste("advancedList1", Keys.Space), A("Klick", "cmdNeuAuswerten_DV"), stand, Taste("advancedList1", Keys.Enter)),
                              "Deaktivieren", "Löschen", "Altpunkt verwenden", "Altpunkt verwenden", "Altpunkt verwenden", "Altpunkt verwenden", Nothing,
                              Schritte(A("Lesen", r, New String() {"txtPNR_1", "txtPNR_4"})))
            Menü(f, "Verwaltung", 2)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal({"Geraden/Parallelenschnitt 1 - 4", "0 150,000 250,000", "0 ", "1 150,000 250,000"}, w)
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Schnitt, Geraden") AndAlso t.Contains("Schnittwinkel: 100,0000"))
        Assert.Equal({"1", "4"}, {r("txtPNR_1"), r("txtPNR_4")})
    End Sub

End Class
