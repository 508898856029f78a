Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Reflection
Imports Xunit

' Batches, pick lists, the on-screen keyboard and help texts behind the licence check, in a project
' opened as BerechnungTests opens it; its helpers (Projekt_öffnen, Schritte, Ein, Fokus, Klick, Knopf,
' Lesen, Gespeichert) are reused.
Public Class StapelTests

    Private Shared Function B(Of T)(name As String, ParamArray a() As Object) As T
        Dim m As MethodInfo = GetType(BerechnungTests).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static)
        Return CType(m.Invoke(Nothing, a.Concat(m.GetParameters().Skip(a.Length).Select(Function(p) p.DefaultValue)).ToArray()), T)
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

    ' Clicks the named control of a form or user control (its OnClick, as a tap raises it).
    Private Shared Sub Drück(c As Object, name As String)
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(c, name), {EventArgs.Empty})
    End Sub
    ' A control the program shows in its own overlay window: acted on once it is there.
    Private Shared Sub Sobald(Of T As Control)(aktion As Action(Of T))
        Dim uhr As New Timer With {.Interval = 150}
        AddHandler uhr.Tick, Sub()
                                 For Each fenster As Form In Application.OpenForms
                                     Dim c As T = fenster.Controls.OfType(Of T).FirstOrDefault()
                                     If c Is Nothing OrElse Not c.Visible Then Continue For
                                     uhr.Dispose()
                                     aktion(c)
                                     Return
                                 Next
                             End Sub
        uhr.Start()
    End Sub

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

    ' The line intersection 1-3 x 2-4 (point 10) computed on the calculation page is listed in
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

    ' F4 in a field of the arc intersection's new point shows the pick list of the catalogue
    ' Parameter\GST.xml; Escape leaves the field as it was; the row chosen lands in the field and,
    ' with the point, in LAGEN.GST; it is remembered to be listed first next time.
    <Fact>
    Public Sub Auswahlhilfe_aus_Katalog()
        Dim zeilen As New List(Of String), felder As New List(Of String)
        Dim liste = Function(f As Form) Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(Programmstart.Element(Of Control)(f, "Auswahlhilfe"), "SmartGrid1")
        Dim f4 As Action(Of Form) = Sub(f)
                                        A("Fokus", "txtGST")(f)
                                        Taste("", Keys.F4)(f)
                                    End Sub
        Dialoge.Starten(Schritte(A("Ein", "txtPNR_1", "1"), A("Ein", "txtPNR_2", "2"), A("Fokus", "cmdSeiteWechseln"), A("Klick", "cmdSeiteWechseln"),
                                 A("Ein", "txtRadius1", "100"), A("Ein", "txtRadius2", "100"), A("Ein", "txtPNR_N", "12"), f4,
                                 Sub(f) zeilen.AddRange(liste(f).Rows.Cast(Of Resco.Controls.SmartGrid.Row).Select(Function(z) z.StringData(1))),
                                 Sub(f) GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(f, "Auswahlhilfe"), {New KeyPressEventArgs(ChrW(27))}),
                                 Sub(f) felder.Add(Programmstart.Element(Of Resco.Controls.DetailView.Item)(f, "txtGST").Text), f4,
                                 Sub(f)
                                     liste(f).ActivateCell(1, 1)
                                     Drück(Programmstart.Element(Of Control)(f, "Auswahlhilfe"), "cmdOK")
                                     felder.Add(Programmstart.Element(Of Resco.Controls.DetailView.Item)(f, "txtGST").Text)
                                 End Sub, A("Fokus", "txtSY"), A("Knopf", "cmdHinzu")))
        Dim gst As Object = Nothing
        Funktionen.RegWrite_MIDEVO("Auswahlhilfe_Recent", "GST", "")
        Try
            Menü(B(Of frmMain)("Projekt_öffnen", "Ausw28"), "Berechnung", 7)
            Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT L.GST FROM PUNKTE P JOIN LAGEN L ON L.PUNKT_ID = P.ID WHERE P.PNR = '12'", Globale_Objekte.SQL_Datenbank.SQL_Connection)
                gst = cmd.ExecuteScalar()
            End Using
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal({"2100", "2200", "2300"}, zeilen)
        Assert.Equal({"", "2200"}, felder)
        Assert.Equal("2200", CStr(gst))
        Assert.Equal({"2200"}, Funktionen.Auswahlhilfe_zuletzt_gewählte_Werte(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe))
    End Sub

    ' The symbol-code list shown again as the screens call it (Stelle -1) keeps the Stelle of
    ' its pressed button (Kataster, 1) in the registry.
    <Fact>
    Public Sub Auswahlhilfe_Symbolcode_zweimal()
        Programmstart.Verbinden()
        Funktionen.RegWrite_MIDEVO("Auswahlhilfe", "SY_ZuständigeStelle", "1")
        Using f As New Form, a As New ctrlAuswahlhilfe
            f.Show()
            For i As Integer = 1 To 2
                a.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, Nothing, f, -1, "", "Symbolcode")
            Next
        End Using
        Assert.Equal("1", Funktionen.RegRead_MIDEVO("Auswahlhilfe", "SY_ZuständigeStelle"))
    End Sub

    ' The on-screen keyboard (scroll-lock key in the symbol field of the arc intersection) types
    ' into its own input field; OK takes the text into the field, Abbrechen leaves it as it was.
    <Fact>
    Public Sub Bildschirmtastatur()
        Dim felder As New List(Of String)
        Dim tippen = Function(knopf As String) Schritte(Sub(k)
                                                            Dim kb = Programmstart.Element(Of Resco.Controls.Keyboard.CustomKeyboard)(k, "CustomKeyboard_1")
                                                            kb.PressKey(kb.KeyboardLayouts(kb.ActiveLayoutIndex).KeyDescriptors.First(Function(d) d.KeyText = "A"))
                                                            felder.Add(Programmstart.Element(Of Resco.Controls.DetailView.Item)(k, "txtEingabe").Text)
                                                        End Sub, Sub(k) Drück(k, knopf))
        Dim feld As Action(Of Form) = Sub(f) felder.Add(Programmstart.Element(Of Resco.Controls.DetailView.Item)(f, "txtSY").Text)
        Dialoge.Starten(Schritte(A("Ein", "txtPNR_1", "1"), A("Ein", "txtPNR_2", "2"), A("Fokus", "cmdSeiteWechseln"), A("Klick", "cmdSeiteWechseln"),
                                 A("Fokus", "txtSY"), Taste("DetailView1", Keys.Scroll), feld, A("Fokus", "txtSY"), Taste("DetailView1", Keys.Scroll), feld),
                        tippen("cmdAbbrechen"), tippen("cmdOK"))
        Try
            Menü(B(Of frmMain)("Projekt_öffnen", "Tast29"), "Berechnung", 7)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal({"A", "", "A", "A"}, felder)
    End Sub

    ' Help texts: the help button of the program info opens the help list of Parameter\Hilfetexte;
    ' "Anzeigen" on a group shows nothing, on a text it shows that text.
    <Fact>
    Public Sub Hilfetexte()
        Dim text As String = Nothing, knoten As Integer
        Dialoge.Starten()
        Try
            Dim f As frmMain = B(Of frmMain)("Projekt_öffnen", "Hilfe8")
            Sobald(Of ctrlProgrammInfo)(Sub(info) Drück(info, "cmdHilfe"))
            Dialoge.Antworten(Schritte(Sub(h)
                                           Dim baum = Programmstart.Element(Of TreeView)(h, "TreeView1")
                                           knoten = baum.Nodes.Count
                                           Sobald(Of ctrlRTF_Anzeige)(Sub(c)
                                                                          text = Programmstart.Element(Of Control)(c, "RichTextBox1").Text
                                                                          Drück(c, "cmdOK")
                                                                      End Sub)
                                           Drück(h, "cmdAnzeigen")
                                           baum.SelectedNode = baum.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Messwerte").Nodes(0)
                                           Drück(h, "cmdAnzeigen")
                                       End Sub))
            Menü(f, "Verwaltung", 6)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal("Messwerte editieren", text.Trim())
    End Sub

End Class
