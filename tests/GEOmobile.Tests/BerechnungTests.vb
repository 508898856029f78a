Imports GEO_mobile
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports Resco.Controls.DetailView
Imports Xunit

' Calculation page (frmMain.4.vb CtrlMenü1_Menüpunkt_gewählt, "NorbeTia - Berechnung") behind the
' licence check, in a project frmMain creates (Datenbank_Öffnen on a new file). Known (old) points,
' LST -00 / HST 100: 1 (Y 100, X 200, H 10), 2 (100/300, H 12), 3 (200/300), 4 (200/200); in LST -01
' the points 1-3 lie 10/20 lower and 5 (140/230) lies only there.
Public Class BerechnungTests

    ''' <summary>
    ''' Builds a fresh project for one test. Files in the data folder whose names start with the
    ''' given name are deleted, the globals are reset and the main form is opened. The database is
    ''' created before anything is saved, because every later Speichern call needs the open
    ''' connection. The first batch and the two local position statuses are then stored, and, unless
    ''' mit_Punkten is False, the known points are seeded.
    ''' </summary>
    Private Shared Function Projekt_öffnen(name As String, Optional mit_Punkten As Boolean = True) As frmMain
        ' The pattern matches by prefix, so "Ber12" also matches the files of "Ber12f" and
        ' "Ber12leer" in the same folder.
        For Each d In IO.Directory.GetFiles(Globale_Objekte.DatenPfad, name & "*") : IO.File.Delete(d) : Next
        ' as in a new process: no project name, no project settings read yet
        Globale_Objekte.Projektname = "" : Globale_Objekte.Forms_laden_abgeschlossen = False
        ' A new parameter object replaces the one an earlier test in the same process left behind.
        ' The statuses added below therefore start from its initial list and not from a previous
        ' run's.
        Globale_Objekte.Parameter = New Globale_Objekte.Projekt_Parameter
        Dim f As frmMain = Programmstart.frmMain_öffnen()
        ' The database name must be set on the form before Datenbank_Öffnen, which has to return
        ' True or the test stops here.
        f.Setze_Datenbanknamen(IO.Path.Combine(Globale_Objekte.DatenPfad, name & ".db"))
        Assert.True(f.Datenbank_Öffnen())
        ' as frmMain.5.vb starts the first batch and the settings add local position states
        Globale_Objekte.MeßstapelIndex = 1
        ' Stores a calculation of type Dateibeginn in the new batch. This happens after
        ' MeßstapelIndex is set, so it belongs to batch 1.
        Assert.True(New Berechnung("1", Berechnung.Typdefinitionen.Dateibeginn).Speichern())
        ' The date is written in the day.month.year pattern given here.
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datum_Messstapelabfrage", Now.ToString("dd.MM.yyyy"))
        For Each lst In {"-00", "-01"}
            ' Both statuses get their own code as Wert, the local mapping and the NRW_96 error
            ' limits. Only the code differs between -00 and -01.
            Globale_Objekte.Parameter.Lagestati.Add(New Lagestatus With {.LST = lst, .Wert = lst, .Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal,
                                                    .Fehlergrenze = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96)})
        Next
        ' Saving and loading again leaves the parameter list exactly as the program reads it back
        ' from the database.
        Globale_Objekte.Parameter.Lagestati_Speichern() : Globale_Objekte.Parameter.Lagestati_Laden()
        ' HST "100" matches the status the seeded heights are given in Punkt. LST "-00" matches
        ' the default that Gespeichert queries.
        Globale_Objekte.Parameter.LST = "-00" : Globale_Objekte.Parameter.HST = "100"
        ' Punktübersicht_ohne_Punkte uses this early return to get a project with batch and
        ' statuses but no points.
        If Not mit_Punkten Then Return f
        Punkt("1", "-00", 100, 200, 10) : Punkt("2", "-00", 100, 300, 12) : Punkt("3", "-00", 200, 300) : Punkt("4", "-00", 200, 200) : Punkt("5", "-01", 140, 230)
        For Each p In {"1", "2", "3"}
            ' Each point is read back from the database, so the extra position is added to the
            ' stored point before it is saved again with both positions.
            Dim pk As Punkt = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing).Find(Function(q) q.Punktnummer = p)
            ' Lagen(0) is the -00 position written by Punkt. For point 1, 100/200 becomes 90/180
            ' in -01, the 10/20 shift the Helmert test recovers.
            pk.Lagen.Add(New Lage With {.Lagestatus = "-01", .Y = pk.Lagen(0).Y - 10, .X = pk.Lagen(0).X - 20, .ist_Alt_Lage = True})
            Assert.True(pk.Speichern())
        Next
        ' Reloaded after all saves, so the calculation screens see points 1 to 3 with both
        ' positions and point 5 with its -01 position only.
        Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
        Return f
    End Function

    ''' <summary>
    ''' Fills the first position entry of a new point with the status and coordinates and marks it
    ''' as old. The NaN default means no height, as for points 3, 4 and 5.
    ''' </summary>
    Private Shared Sub Punkt(pnr As String, lst As String, y As Double, x As Double, Optional z As Double = Double.NaN)
        Dim p As New Punkt With {.Punktnummer = pnr}
        p.Lagen(0).Lagestatus = lst : p.Lagen(0).Y = y : p.Lagen(0).X = x : p.Lagen(0).ist_Alt_Lage = True
        ' A given height is stored as ci under status "100", the HST set in Projekt_öffnen. For
        ' point 1 that is 10.
        If Not Double.IsNaN(z) Then p.Höhen.Add(New Höhe With {.Höhenstatus = "100", .ci = z, .ist_Alt_Höhe = True})
        Assert.True(p.Speichern())
    End Sub

    ' Entry of the calculation page chosen as a user does (double click); returns when its screen closed.
    Friend Shared Sub Menü(f As frmMain, index As Integer)
        Dim m As ctrlMenü = Programmstart.Element(Of ctrlMenü)(f, "CtrlMenü1")
        ' Each Menü_wechseln(True) call moves to another menu. The loop stops at the first one
        ' whose title button contains "Berechnung", so index counts rows of that menu's list.
        Do Until Programmstart.Element(Of Control)(m, "cmdTitel").Text.Contains("Berechnung")
            m.Menü_wechseln(True)
        Loop
        Dim liste = Programmstart.Element(Of Resco.Controls.AdvancedList.AdvancedList)(m, "AdvancedList1")
        ' The row is selected before the double click, so the handler acts on row index. An index
        ' beyond DataRows throws before anything opens.
        liste.SelectedRow = liste.DataRows(index)
        ' OnDoubleClick is protected on Control, so reflection with NonPublic and Instance raises
        ' it as a user's double click would. The call returns only after the screen it opens has
        ' closed.
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(liste, {EventArgs.Empty})
    End Sub

    ' A calculation run: the project opened, the screen driven by the steps (answers: the windows after it).
    Private Shared Sub Rechnen(projekt As String, index As Integer, schritte As Action(Of Form), ParamArray antworten() As Object)
        ' Starten takes the steps for the first window shown, and Antworten takes the rest in the
        ' order the windows open. Both are set before the menu entry is triggered.
        Dialoge.Starten(schritte)
        Dialoge.Antworten(antworten)
        ' Beenden and frmMain_schließen run even when the menu call throws, so the next test
        ' starts without a leftover main form.
        Try
            Menü(Projekt_öffnen(projekt), index)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        ' This is checked after cleanup, so an exception a step recorded inside a window fails the
        ' test only once everything is closed.
        Assert.Empty(Dialoge.Ausnahmen)
    End Sub

    ' Drives a shown window: one step per timer tick, then closes it (a step that throws is recorded).
    Friend Shared Function Schritte(ParamArray s() As Action(Of Form)) As Action(Of Form)
        ' The returned action receives the shown window. A Windows Forms timer raises Tick on the
        ' UI thread, so steps run inside the dialog's own message loop, one step per tick.
        Return Sub(fenster)
                   Dim gezeigt As Boolean = False, i As Integer = -1, ticks As Integer = 0
                   ' Gesteuert holds the windows currently being driven. The window is removed
                   ' again once it is closed.
                   Dialoge.Gesteuert.Add(fenster)
                   AddHandler fenster.Shown, Sub() gezeigt = True
                   ' Ticks come every 100 ms, so a window whose Shown never fires gets its first
                   ' step on tick 15, about 1.5 s after start.
                   Dim uhr As New Timer With {.Interval = 100}
                   AddHandler uhr.Tick, Sub()
                                            ticks += 1
                                            ' Until Shown has fired, returning here keeps the
                                            ' timer running and only counts the tick.
                                            If Not gezeigt AndAlso ticks < 15 Then Return
                                            ' The timer is stopped before a step runs, so a step
                                            ' that opens a nested modal window gets no re-entrant
                                            ' ticks. It restarts only after the step returns.
                                            uhr.Stop() : i += 1
                                            Try
                                                ' With three steps, ticks run steps 0, 1 and 2, and
                                                ' the fourth tick finds i = 3 and falls through to
                                                ' closing.
                                                If i < s.Length Then s(i)(fenster) : uhr.Start() : Return
                                            Catch ex As Exception
                                                ' A throwing step is recorded and the timer is not
                                                ' restarted, so the remaining steps are skipped and
                                                ' the window is closed.
                                                Dialoge.Ausnahmen.Add(ex)
                                            End Try
                                            uhr.Dispose()
                                            ' The check is needed because a step such as an OK
                                            ' button may already have closed the window.
                                            If fenster.Visible Then fenster.Close()
                                            Dialoge.Gesteuert.Remove(fenster)
                                        End Sub
                   uhr.Start()
               End Sub
    End Function

    Private Shared Function It(f As Object, name As String) As Item
        Return Programmstart.Element(Of Item)(f, name)
    End Function
    ' Typed into the item's field (the view's editor); taken over when the field is left.
    Friend Shared Function Ein(name As String, text As String) As Action(Of Form)
        Return Sub(f)
                   ' Focus comes first, so the editing TextBox the parent view hands out belongs
                   ' to this item.
                   Dim i As Item = It(f, name)
                   i.SetFocus()
                   i.Parent.GetControl(GetType(TextBox)).Text = text
               End Sub
    End Function
    Private Shared Function Fokus(name As String) As Action(Of Form)
        ' Only moves the focus. The tests use this to leave the previous field, so its typed text
        ' is taken over and the checks on leaving, such as an unknown point number, run.
        Return Sub(f) It(f, name).SetFocus()
    End Function
    Private Shared Function Klick(name As String) As Action(Of Form)
        Return Sub(f)
                   Dim i As Item = It(f, name)
                   ' The item is focused first, then its Clicked handler is called with the item
                   ' itself as sender, as a tap in the view would do.
                   i.SetFocus() : i.OnClicked(i, New ItemEventArgs(i))
               End Sub
    End Function
    Private Shared Function Knopf(name As String) As Action(Of Form)
        ' Raises the protected OnClick of a named control through reflection without moving the
        ' focus. That is why the tests put a Fokus step before buttons that save typed values.
        Return Sub(f) GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Programmstart.Element(Of Control)(f, name), {EventArgs.Empty})
    End Function
    Private Shared Function Taste(c As Char) As Action(Of Form)
        ' OnKeyPress is raised on the form itself, so a form-level key handler sees the character,
        ' for example ChrW(13) for Enter.
        Return Sub(f) GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {New KeyPressEventArgs(c)})
    End Function
    ' The labels of two items that stand side by side in one row, each whole in its place ("" where not).
    Private Shared Function Beieinander(links As Item, rechts As Item) As String
        Dim l As Drawing.Rectangle = links.Parent.GetItemBounds(links), r As Drawing.Rectangle = rechts.Parent.GetItemBounds(rechts)
        ' A label counts as whole when its bounds are at least as wide as its text measured in the
        ' item's label font.
        Dim ganz = Function(i As Item, b As Drawing.Rectangle) b.Width >= TextRenderer.MeasureText(i.Label, i.LabelFont).Width
        ' Both items must share the same Top, and the right one may not start before the left one
        ' ends. Left 0–80 with right 80–160 passes; right starting at 70 returns "".
        If l.Top <> r.Top OrElse r.Left < l.Right OrElse Not ganz(links, l) OrElse Not ganz(rechts, r) Then Return ""
        Return links.Label & " " & rechts.Label
    End Function
    Private Shared Function Lesen(ziel As Dictionary(Of String, String), ParamArray namen() As String) As Action(Of Form)
        Return Sub(f)
                   ' Each named item's Text is copied into the dictionary at the moment this step
                   ' runs. A later read of the same name overwrites the earlier value.
                   For Each n In namen : ziel(n) = It(f, n).Text : Next
               End Sub
    End Function

    ' Y, X and Z (or "") of the point in the working copy; "" for a point not stored.
    Private Shared Function Gespeichert(pnr As String, Optional lst As String = "-00") As String
        ' Reads the working copy's connection directly, not the program's point lists. The height
        ' comes from a scalar subquery, which in SQLite yields the first matching row.
        Using cmd As New SQLiteCommand("SELECT L.Y, L.X, (SELECT H.Z FROM HOEHEN H WHERE H.PUNKT_ID = P.ID) FROM PUNKTE P JOIN LAGEN L ON L.PUNKT_ID = P.ID WHERE P.PNR = @p AND L.LST = @l", Globale_Objekte.SQL_Datenbank.SQL_Connection)
            cmd.Parameters.AddWithValue("@p", pnr) : cmd.Parameters.AddWithValue("@l", lst)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return ""
                ' Formatted with the current culture, so the expected strings such as "300,000
                ' 400,000" rely on a decimal comma. Z is appended only when a height row exists.
                Return CDbl(r(0)).ToString("0.000") & " " & CDbl(r(1)).ToString("0.000") & If(r.IsDBNull(2), "", " " & CDbl(r(2)).ToString("0.000"))
            End Using
        End Using
    End Function
    Private Shared Function Schritte_der_Berechnung(typ As Berechnung.Typdefinitionen) As List(Of String)
        Dim l As New List(Of String)
        ' Collects the WERTE of all non-deleted steps of every calculation of the given type, in
        ' the order they were inserted.
        Using cmd As New SQLiteCommand("SELECT S.WERTE FROM BERECHNUNGEN B JOIN BERECHNUNGSSCHRITTE S ON S.BERECHNUNG_ID = B.ID WHERE B.TYP = @t AND S.GELOESCHT = 0 ORDER BY S.ID", Globale_Objekte.SQL_Datenbank.SQL_Connection)
            cmd.Parameters.AddWithValue("@t", CInt(typ))
            Using r = cmd.ExecuteReader()
                While r.Read() : l.Add(r.GetString(0)) : End While
            End Using
        End Using
        Return l
    End Function

    ' Search 3, edit it (Y 250), add 7, filter 2-3, delete 3 from the filter.
    <Fact>
    Public Sub Punktverwaltung()
        ' Raises ItemEnter for the toolbar item at position i of the window's ToolbarControl, as
        ' tapping it would.
        Dim werkzeug = Function(i As Integer) New Action(Of Form)(Sub(d) Programmstart.Element(Of Resco.Controls.CommonControls.ToolbarControl)(d, "ToolbarControl1").ItemEnter(i))
        ' Types the number into the search field, then sends Enter both as KeyDown to the editor
        ' TextBox and as KeyPress to the form, so either handler can start the search.
        Dim suche As Action(Of Form) = Sub(f)
                                           Ein("txtPNR_Suche", "3")(f)
                                           GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(It(f, "txtPNR_Suche").Parent.GetControl(GetType(TextBox)), {New KeyEventArgs(Keys.Enter)})
                                           Taste(ChrW(13))(f)
                                       End Sub
        Dim zeilen As New List(Of String)
        ' The answers are listed in the order their windows open. After the search comes the edit
        ' window, Y set to 250 and saved. cmdHinzu opens the new-point window for 7 at 300/400.
        ' cmdFilter opens the filter window for 2–3. cmdLöschen is answered with the string "Punkt
        ' 3".
        Rechnen("Ber12", 0, Schritte(suche, Knopf("cmdHinzu"), Knopf("cmdFilter"),
                                     Sub(f) zeilen.AddRange(Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "GridPunkte").Rows.Cast(Of Resco.Controls.SmartGrid.Row).Select(Function(r) r.StringData(4))),
                                     Knopf("cmdLöschen")),
                Schritte(werkzeug(9), Ein("txtY", "250"), werkzeug(13)),
                Schritte(Ein("txtPNR", "7"), Ein("txtY", "300"), Ein("txtX", "400"), werkzeug(13)),
                Schritte(Ein("txtPNR", "2"), Ein("txtPNR_bis", "3"), Knopf("cmdOK")),
                "Punkt 3")
        ' Column 4 of the grid rows read while the 2–3 filter is active.
        Assert.Equal({"A 2", "A 3"}, zeilen)
        ' Point 3 is deleted after its edit, so no -00 position remains and Gespeichert returns
        ' "".
        Assert.Equal("", Gespeichert("3"))
        Assert.Equal("300,000 400,000", Gespeichert("7"))
    End Sub

    ' Point 3 deleted from the filter 2-3 stays gone when the filter is cleared; point 1 saved with its
    ' height status emptied and "Höhe verwerfen" keeps no height value.
    <Fact>
    Public Sub Punktverwaltung_Filter_löschen_und_Höhe_verwerfen()
        Dim zeilen As New List(Of String)
        Dim grid = Function(f As Form) Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "GridPunkte")
        Dim werkzeug = Function(i As Integer) New Action(Of Form)(Sub(d) Programmstart.Element(Of Resco.Controls.CommonControls.ToolbarControl)(d, "ToolbarControl1").ItemEnter(i))
        Dim suche As Action(Of Form) = Sub(f)
                                           Ein("txtPNR_Suche", "1")(f)
                                           GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(It(f, "txtPNR_Suche").Parent.GetControl(GetType(TextBox)), {New KeyEventArgs(Keys.Enter)})
                                           Taste(ChrW(13))(f)
                                       End Sub
        ' Row 1 is the second row of the 2–3 filter, point 3. The second cmdFilter is answered
        ' with cmdReset, the rows are read after that, and the search for point 1 opens the edit
        ' window that sets the height status to index 0.
        Rechnen("Ber12f", 0, Schritte(Knopf("cmdFilter"), Sub(f) grid(f).ActivateCell(1, 0), Knopf("cmdLöschen"), Knopf("cmdFilter"),
                                      Sub(f) zeilen.AddRange(grid(f).Rows.Cast(Of Resco.Controls.SmartGrid.Row).Select(Function(r) r.StringData(4))), suche),
                Schritte(Ein("txtPNR", "2"), Ein("txtPNR_bis", "3"), Knopf("cmdOK")), "Punkt 3", Schritte(Knopf("cmdReset")),
                Schritte(werkzeug(9), Sub(d) CType(It(d, "cmbHST"), ItemComboBox).SelectedIndex = 0, werkzeug(13)), "Höhe verwerfen")
        ' After the filter is reset, point 3 is still missing between 2 and 4.
        Assert.Equal({"A 1", "A 2", "A 4"}, zeilen)
        ' For point 1 the expected string still carries a Z, read as 0,000 after the save.
        Assert.Equal("100,000 200,000 0,000", Gespeichert("1"))
    End Sub

    ' On a project with no points the overview opens with an empty list, its Load runs through.
    <Fact>
    Public Sub Punktübersicht_ohne_Punkte()
        ' Starts at -1, so the assertion fails if the step never ran.
        Dim zeilen As Integer = -1
        ' Rechnen is not used here because the project has to be opened with mit_Punkten False.
        Dialoge.Starten(Schritte(Sub(f) zeilen = Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "GridPunkte").Rows.Count))
        Try
            Menü(Projekt_öffnen("Ber12leer", False), 0)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        Assert.Equal(0, zeilen)
    End Sub

    ' Line 1-2 measured 100 m; point 30 at 30 m, 20 m right: Y 120, X 230, H 10 + 0.3 * 2; stake-out of 3: 100 / 100.
    <Fact>
    Public Sub Orthogonale_Kleinpunkte()
        Dim w As New Dictionary(Of String, String)
        ' Leaving the measured-length field with Fokus lets the header show the measured distance
        ' 100 before it is read. Point 30 is 30 m along 1–2 (X 200 to 230) and 20 m to the side (Y
        ' 100 to 120). Its height is interpolated as 10 + 30/100 × (12 − 10) = 10.6.
        Rechnen("Ber13", 1, Schritte(Ein("txtPNR_A", "1"), Ein("txtPNR_E", "2"), Ein("txtMass_E", "100"), Fokus("cmdNeupunktseite"),
                                     Lesen(w, "HeaderGerEM"), Klick("cmdNeupunktseite"), Ein("txtLinie", "30"), Ein("txtLinie_seitl", "20"),
                                     Ein("txtPNR_N", "30"), Fokus("txtSY"), Knopf("cmdHinzu"),
                                     Ein("txtPNR_Absteckung", "3"), Fokus("cmdPNR_Absteckung"), Lesen(w, "txtLinie_Absteckung", "txtLinie_seitl_Absteckung"),
                                     Ein("txtPNR_Absteckung", "99"), Fokus("cmdPNR_Absteckung"), Lesen(w, "ItmAbsteckung_nicht_vorhanden")))
        Assert.Equal("100,000", w("HeaderGerEM"))
        ' Point 30 was saved from cmdHinzu together with its interpolated height.
        Assert.Equal("120,000 230,000 10,600", Gespeichert("30"))
        Assert.Equal({"100", "100"}, {w("txtLinie_Absteckung"), w("txtLinie_seitl_Absteckung")})
        Assert.Contains(Schritte_der_Berechnung(Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung), Function(s) s.Contains("P1=30") AndAlso s.Contains("LIN=30") AndAlso s.Contains("SEIT=20"))
    End Sub

    ' Square 1-2-3-4 = 10000 m², taken the other way round (1-4-3-2) the same; 9 is no point;
    ' with two corners left nothing is computed; the changed corners are saved over the first.
    <Fact>
    Public Sub Flächenberechnung()
        Dim w As New Dictionary(Of String, String), w2 As New Dictionary(Of String, String)
        Dim steps As New List(Of Action(Of Form))
        ' Each number is committed by moving the focus to cmdOK. The unknown 9 leaves a message
        ' instead of a corner.
        For Each p In {"1", "2", "3", "4", "9"} : steps.Add(Ein("txtPNR", p)) : steps.Add(Fokus("cmdOK")) : Next
        ' After the first area, two removals leave two corners and cmdOK gives the minimum-corner
        ' message. A third removal leaves only point 1 for the second input order.
        steps.AddRange({Klick("cmdOK"), Lesen(w, "lbEckpunkte", "lbFläche"), Klick("cmdEntfernen"), Klick("cmdEntfernen"), Klick("cmdOK"), Klick("cmdEntfernen")})
        For Each p In {"4", "3", "2"} : steps.Add(Ein("txtPNR", p)) : steps.Add(Fokus("cmdOK")) : Next
        steps.AddRange({Klick("cmdOK"), Lesen(w2, "lbEckpunkte", "lbFläche")})
        Rechnen("Ber16", 4, Schritte(steps.ToArray))
        Assert.Equal({"1 - 2 - 3 - 4", "10000,00 m²"}, {w("lbEckpunkte"), w("lbFläche")})
        Assert.Equal({"1 - 4 - 3 - 2", "10000,00 m²"}, {w2("lbEckpunkte"), w2("lbFläche")})
        ' The first recorded text is left out of the comparison.
        Assert.Equal({"Punkt 9 nicht vorhanden!", "Bitte geben Sie mindestens 3 Eckpunkte an!"}, Dialoge.Texte.Skip(1))
        ' Only the corners of the second input order appear as steps, so saving the second list
        ' replaces the first.
        Assert.Equal({"P1=1", "P1=4", "P1=3", "P1=2"}, Schritte_der_Berechnung(Berechnung.Typdefinitionen.Flächenberechnung))
    End Sub

    ' Diagonals 1-3 and 2-4 cross at 150/250 at right angles; 1-2 and 4-3 are parallel (quality 0).
    <Fact>
    Public Sub Geradenschnitt()
        Dim w As New Dictionary(Of String, String), par As New Dictionary(Of String, String)
        Rechnen("Ber17", 5, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "3"), Ein("txtPNR_3", "2"), Ein("txtPNR_4", "4"), Fokus("cmdSeiteWechseln"),
                                     Lesen(w, "lbSchnittwinkel"), Sub(f) w("Pkt 1") = Beieinander(It(f, "Header1Pkt_Y"), It(f, "Header1Pkt_X")), Klick("cmdSeiteWechseln"), Ein("txtPNR_N", "10"), Fokus("txtSY"), Knopf("cmdHinzu")))
        Assert.Equal("150,000 250,000", Gespeichert("10"))
        Rechnen("Ber17p", 5, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "2"), Ein("txtPNR_3", "4"), Ein("txtPNR_4", "3"), Fokus("cmdSeiteWechseln"),
                                      Lesen(par, "lbSchnittgüte")))
        ' 100 gon is a right angle.
        Assert.Equal("100,0000", w("lbSchnittwinkel"))
        Assert.Equal("100,000 200,000", w("Pkt 1"))
        Assert.Equal("0,0000", par("lbSchnittgüte"))
    End Sub

    ' The point picker for the last start point closed without a choice leaves the screen usable.
    <Fact>
    Public Sub Punktwahl_ohne_Auswahl()
        ' Each run ends by opening the point picker for the last start point with no answer given
        ' for it. It passes only if no step recorded an exception.
        Rechnen("Ber17w", 5, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "3"), Ein("txtPNR_3", "2"), Klick("cmdPNR_4")))
        Rechnen("Ber18w", 6, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "2"), Klick("cmdPNR_3")))
        Rechnen("Ber20w", 8, Schritte(Ein("txtPNR_1", "2"), Ein("txtPNR_2", "1"), Klick("cmdPNR_3")))
    End Sub

    ' Line 1-2 (Y = 100) and the circle of 125 m about 4: 100 / 275; 99 is no point.
    <Fact>
    Public Sub Gerade_Kreis_Schnitt()
        Rechnen("Ber18", 6, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "2"), Ein("txtPNR_3", "4"), Fokus("cmdSeiteWechseln"), Klick("cmdSeiteWechseln"),
                                     Ein("txtRadius", "125"), Ein("txtPNR_N", "11"), Fokus("txtSY"), Knopf("cmdHinzu")))
        Assert.Equal("100,000 275,000", Gespeichert("11"))
        ' Leaving the first field with the unknown number 99 must produce a message that names it.
        Rechnen("Ber18f", 6, Schritte(Ein("txtPNR_1", "99"), Fokus("txtPNR_2")))
        Assert.Contains(Dialoge.Texte, Function(t) t.Contains("99"))
    End Sub

    Private Shared Function Berechnungszoom(an As Boolean) As Action(Of Form)
        ' Switches the map's calculation zoom by setting the button's Checked state, as toggling
        ' it would.
        Return Sub(k) Programmstart.Element(Of Resco.Controls.OutlookControls.ImageButton)(k, "cmdBerechnungszoom").Checked = an
    End Function

    ' Line 4-3 and the circle of 125 m about 1 (passed third, not the third smallest number): the
    ' map's calculation zoom marks 200 / 275 (3/4 of the way from 4 to 3; about 4 it would be 325).
    ' Zoomed, hidden and zoomed again, the map holds the calculation's one line once.
    <Fact>
    Public Sub Gerade_Kreis_Schnitt_Grafik()
        Dim markiert As New List(Of Boolean), linien As Integer = -1
        Dim prüfen As Action(Of Form) = Sub(k)
                                            Dim m = Karte(k)
                                            m.Refresh()
                                            ' The bitmap field and the panel's scroll position are
                                            ' read after Refresh, so the check sees the freshly
                                            ' drawn map.
                                            Dim b = Programmstart.Element(Of Drawing.Bitmap)(m, "bmp"), s = Programmstart.Element(Of ctrlPunktmatrix_mit_Scrolling)(k, "picGrafik").Panel1.AutoScrollPosition
                                            Dim p4 = m.Punkte.Find(Function(p) p.Punktnummer = "4"), p3 = m.Punkte.Find(Function(p) p.Punktnummer = "3")
                                            ' violet beside the line 4-3 near the point t of the way from 4 to 3: the marker's cross
                                            Dim kreuz = Function(t As Double)
                                                            ' Interpolates the screen position t of the way from
                                                            ' point 4 to point 3 and subtracts the scroll
                                                            ' position to get bitmap coordinates.
                                                            Dim x = CInt(p4.X + t * (p3.X - p4.X)) - s.X, y = CInt(p4.Y + t * (p3.Y - p4.Y)) - s.Y
                                                            For dx = -8 To 8
                                                                For dy = -8 To 8
                                                                    ' Columns within 2 px of the line are skipped, so
                                                                    ' only violet to the side of the line, the marker's
                                                                    ' cross, counts. Pixels outside the bitmap are
                                                                    ' ignored.
                                                                    If Math.Abs(dx) >= 3 AndAlso New Drawing.Rectangle(0, 0, b.Width, b.Height).Contains(x + dx, y + dy) AndAlso
                                                                       b.GetPixel(x + dx, y + dy).ToArgb = Drawing.Color.DarkViolet.ToArgb Then Return True
                                                                Next
                                                            Next
                                                            Return False
                                                        End Function
                                            markiert.AddRange({kreuz(0.75), kreuz(0.5)})
                                            ' Counts only the lines the calculation added
                                            ' temporarily. After on, off and on again the expected
                                            ' count is 1.
                                            linien = m.Linien.Where(Function(l) l.ist_temporäre_Linie_aus_Berechnung).Count
                                        End Sub
        Rechnen("Ber18g", 6, Schritte(Ein("txtPNR_1", "4"), Ein("txtPNR_2", "3"), Ein("txtPNR_3", "1"), Fokus("cmdSeiteWechseln"), Klick("cmdSeiteWechseln"),
                                      Ein("txtRadius", "125"), Klick("cmdPNR_N")),
                Schritte(AddressOf Aktivieren, Berechnungszoom(True), Berechnungszoom(False), Berechnungszoom(True), prüfen))
        Assert.Equal({True, False}, markiert)
        Assert.Equal(1, linien)
    End Sub

    ' With 6 (200 / 400) added and -01 as optional LST, line 4-6 about 1: reloaded with the
    ' alternative LSTs switched off (5, only in LST -01, drops out before 6), the map's calculation
    ' line still joins 4 and 6.
    <Fact>
    Public Sub Gerade_Kreis_Schnitt_Grafik_neu_geladen()
        Dim linien As New List(Of String)
        Dim einstellen As Action(Of Form) = Sub(k)
                                                Knopf("cmdEinstellungen")(k)
                                                ' Unchecking this box in the settings switches the
                                                ' alternative LSTs off before the map is read again.
                                                CType(It(k, "chkAlternative_LSTs"), ItemCheckBox).Checked = False
                                                Knopf("cmdEinstellungen_OK")(k)
                                            End Sub
        Dim lesen As Action(Of Form) = Sub(k)
                                           ' A line's point index is mapped back to its point
                                           ' number, with "?" for an index outside the current
                                           ' point list.
                                           Dim m = Karte(k), pnr = Function(i As Integer) If(i >= 0 AndAlso i < m.Punkte.Count, m.Punkte(i).Punktnummer, "?")
                                           linien.AddRange(m.Linien.Where(Function(l) l.ist_temporäre_Linie_aus_Berechnung).Select(Function(l) pnr(l.Punkt_1_Index) & "-" & pnr(l.Punkt_2_Index)))
                                       End Sub
        Dialoge.Starten(Schritte(Ein("txtPNR_1", "4"), Ein("txtPNR_2", "6"), Ein("txtPNR_3", "1"), Fokus("cmdSeiteWechseln"), Klick("cmdSeiteWechseln"),
                                 Ein("txtRadius", "125"), Klick("cmdPNR_N")))
        Dialoge.Antworten(Schritte(AddressOf Aktivieren, Berechnungszoom(True), einstellen, lesen))
        Try
            Dim f = Projekt_öffnen("Ber18n")
            ' Point 6 is added after Projekt_öffnen, so Punkte has to be reloaded before the menu
            ' opens the screen.
            Punkt("6", "-00", 200, 400) : Globale_Objekte.Parameter.optionale_LSTs = "-01"
            Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
            Menü(f, 6)
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        Assert.Empty(Dialoge.Ausnahmen)
        ' The indices still resolve to 4 and 6 even though point 5 left the list in front of 6.
        Assert.Equal({"4-6"}, linien)
    End Sub

    ' Arcs of 100 m about 1 and 2 (100 m apart): 100 + 100·sin 60° = 186.603 / 250; no height taken.
    <Fact>
    Public Sub Bogenschnitt()
        Dim w As New Dictionary(Of String, String)
        ' The two arcs of 100 m about points 100 m apart meet at 100 + 86.603 / 250. Radii of 10
        ' and 10 cannot reach across 100 m, and the result label then reads zero.
        Rechnen("Ber19", 7, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "2"), Fokus("cmdSeiteWechseln"), Klick("cmdSeiteWechseln"),
                                     Ein("txtRadius1", "100"), Ein("txtRadius2", "100"), Ein("txtPNR_N", "12"), Fokus("txtSY"), Knopf("cmdHinzu"),
                                     Ein("txtRadius1", "10"), Ein("txtRadius2", "10"), Fokus("txtSY"), Lesen(w, "lbYX")))
        Assert.Equal("186,603 250,000", Gespeichert("12"))
        ' The result label shows the zero result with three spaces between the values.
        Assert.Equal("0,000   0,000", w("lbYX"))
    End Sub

    ' Quarter circle 2 - (centre 1) - 4, r 100: length 157.080; one arc point at 50 gon: 170.711 / 270.711.
    <Fact>
    Public Sub Kreisbogenberechnung()
        Dim w As New Dictionary(Of String, String)
        ' Start 2 (100/300), centre 1 (100/200), end 4 (200/200). One arc point at the middle lies
        ' at 100 + 100 × sin 50 gon = 170.711 and 200 + 70.711 = 270.711.
        Rechnen("Ber20", 8, Schritte(Ein("txtPNR_1", "2"), Ein("txtPNR_2", "1"), Ein("txtPNR_3", "4"), Fokus("cmdSeiteWechseln"), Lesen(w, "lbBogenlänge", "lbR1"),
                                     Klick("cmdSeiteWechseln"), Ein("txtAnzahlBogenpunkte", "1"), Ein("txtPNR_N", "20"), Fokus("txtSY"), Knopf("cmdOK")))
        Assert.Equal({"157,080", "100,000"}, {w("lbBogenlänge"), w("lbR1")})
        ' Point 20 was saved by cmdOK.
        Assert.Equal("170,711 270,711", Gespeichert("20"))
    End Sub

    ' Point 5 has no position in the current LST: it is refused ("0"), and saving the arc then fails.
    ' The error is shown, nothing is kept, and the screen is usable again with no transaction open.
    <Fact>
    Public Sub Kreisbogenberechnung_Speichern_fehlgeschlagen()
        Dim zustand As String = Nothing
        Dim speichern As Action(Of Form) = Sub(f)
                                               Try
                                                   ' The Finally block records the state even when the
                                                   ' click throws.
                                                   Knopf("cmdOK")(f)
                                               Finally
                                                   ' Booleans joined with & give "True" or "False".
                                                   ' "True True False" means enabled, visible and no
                                                   ' open transaction.
                                                   zustand = f.Enabled & " " & f.Visible & " " & Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv
                                                   ' a disabled screen takes no Close: ended so the run goes on
                                                   If Not f.Enabled Then f.DialogResult = DialogResult.Abort
                                               End Try
                                           End Sub
        Rechnen("Ber20f", 8, Schritte(Ein("txtPNR_1", "2"), Ein("txtPNR_2", "1"), Ein("txtPNR_3", "5"), Fokus("cmdSeiteWechseln"),
                                      Klick("cmdSeiteWechseln"), Ein("txtPNR_N", "20"), Fokus("txtSY"), speichern))
        ' The screen stayed enabled and visible after the failed save, and no transaction was left
        ' open.
        Assert.Equal("True True False", zustand)
        Assert.Contains(Dialoge.Texte, Function(t) t.StartsWith("Fehler beim Speichern der Bogenpunkte!"))
        Assert.Equal("", Gespeichert("20"))
    End Sub

    ' Control points 1-3 from LST -01 to -00 (shift 10/20): scale 1, no rotation, no residuals;
    ' point 5 transformed as 15 to 150/250; a set needs two control points (one: not saved).
    <Fact>
    Public Sub Helmerttransformation()
        Dim w As New Dictionary(Of String, String), zeilen As New List(Of String)
        ' Enters the point number into columns 1 and 2 of the grid's last row, each through its
        ' editing TextBox and an Enter on the form.
        Dim pp = Function(pnr As String) New Action(Of Form)(Sub(f)
                                                                   Dim g = Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "Grid_Paßpunkte")
                                                                   Dim z = g.Rows.Count - 1
                                                                   For sp = 1 To 2
                                                                       g.Focus() : g.ActivateCell(z, sp) : g.EditSelectedCell() : g.EditingTextBox.Focus() : g.EditingTextBox.Text = pnr
                                                                       Taste(ChrW(13))(f)
                                                                   Next
                                                               End Sub)
        ' Index 1 of the old-LST list selects the second status, -01. Point 5 at 140/230 in -01,
        ' shifted by 10/20, becomes point 15 at 150/250.
        Rechnen("Ber21", 9, Schritte(Sub(f) CType(It(f, "cmbLST_alt"), ItemComboBox).SelectedIndex = 1, pp("1"), pp("2"), pp("3"), Klick("cmdSeiteWechseln"),
                                     Lesen(w, "itmAnzahlPP", "cmbMaßstab", "itmVerdrehung"),
                                     Sub(f) zeilen.AddRange(Programmstart.Element(Of Resco.Controls.SmartGrid.SmartGrid)(f, "Grid_Ergebnisse").Rows.Cast(Of Resco.Controls.SmartGrid.Row).Select(Function(r) r.StringData(1) & " " & r.StringData(2))),
                                     Klick("cmdTransformation"), Ein("txtPNR_alt", "5"), Ein("txtPNR_neu", "15"), Fokus("txtNeupunkt_SY"), Knopf("cmdHinzu")))
        Assert.Equal({"3", "1,000000", "0,0000"}, {w("itmAnzahlPP"), w("cmbMaßstab"), w("itmVerdrehung")})
        ' One result row per control point. All residuals are zero because the three points differ
        ' by the same pure shift.
        Assert.Equal({"0,000 0,000", "0,000 0,000", "0,000 0,000"}, zeilen)
        ' Point 15 holds the transformed position of point 5.
        Assert.Equal("150,000 250,000", Gespeichert("15"))
        Assert.Contains(Schritte_der_Berechnung(Berechnung.Typdefinitionen.Transformation), Function(s) s.Contains("P_LST_UR=1, 2, 3") AndAlso s.Contains("LST=-01"))
    End Sub

    ' 1 -> 3: 141.421 m, 50 gon, ΔH -10 (3 has no height); 9 is no point.
    <Fact>
    Public Sub Richtungswinkel_und_Strecke()
        Dim w As New Dictionary(Of String, String)
        ' From 1 (100/200) to 3 (200/300), ΔY = ΔX = 100, giving √20000 = 141.421 and a bearing of
        ' 50 gon. After cmdOK, the unknown 9 is entered.
        Rechnen("Ber22", 10, Schritte(Ein("txtPNR_1", "1"), Ein("txtPNR_2", "3"), Fokus("txtStreckeGemessen"), Lesen(w, "lbStrecke", "lbRichtung", "lbdH21"),
                                      Klick("cmdOK"), Ein("txtPNR_2", "9"), Fokus("txtStreckeGemessen")))
        Assert.Equal({"141,421", "50,0000", "-10,000"}, {w("lbStrecke"), w("lbRichtung"), w("lbdH21")})
        ' Exactly one step is stored. S is 0,000 because no measured distance was typed.
        Assert.Equal({"P1=1|-|P1_IST_ALT=False|-|P2=3|-|P2_IST_ALT=False|-|S=0,000"}, Schritte_der_Berechnung(Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung))
        Assert.Equal("Punkt 9 nicht vorhanden!", Dialoge.Texte.Last)
    End Sub

    ' 3-4-5: α 40.9666, β 59.0334, γ 100 gon, 6 m²; a, b and γ 100 give c 5; 1-2-5 is no triangle.
    <Fact>
    Public Sub Dreiecksberechnung()
        Dim w As New Dictionary(Of String, String), w2 As New Dictionary(Of String, String)
        ' For 3-4-5, α = asin(3/5) = 36.87° = 40.9666 gon and the area is 3 × 4 / 2 = 6. Clearing
        ' c and giving γ = 100 gon yields √(9 + 16) = 5. Sides 1, 2, 5 fail because 1 + 2 < 5.
        Rechnen("Ber23", 11, Schritte(Ein("txtSeite_a", "3"), Ein("txtSeite_b", "4"), Ein("txtSeite_c", "5"), Klick("cmdOK"), Lesen(w, "lbWinkel", "lbFläche"),
                                      Ein("txtSeite_c", ""), Ein("txtWinkel_Gamma", "100"), Klick("cmdOK"), Lesen(w2, "txtSeite_c"),
                                      Ein("txtSeite_a", "1"), Ein("txtSeite_b", "2"), Ein("txtSeite_c", "5"), Klick("cmdOK")))
        ' Angles are shown in gon, separated by " / ".
        Assert.Equal("40,9666 / 59,0334 / 100,0000", w("lbWinkel"))
        Assert.Equal("6,000 m²", w("lbFläche"))
        Assert.Equal("5,0000", w2("txtSeite_c"))
        Assert.Equal("Aus diesen Seiten lässt sich kein Dreieck bilden!", Dialoge.Texte.Last)
    End Sub

    ' (12 + 3) * 4 = 60; 5 / 0 gives 0; 2 + changed to * before the 3 gives 6.
    <Fact>
    Public Sub Taschenrechner()
        Dim anzeige As New List(Of String)
        Dim tasten As New List(Of Action(Of Form))
        For Each k In {"one", "two", "plus", "three", "multiplication", "four", "equals", "*", "clear", "five", "division", "zero", "equals", "*",
                       "clear", "two", "plus", "multiplication", "three", "equals", "*"}
            ' Each button's name is its key name plus "Button". A "*" entry reads the display
            ' instead of pressing a key.
            Dim n = k
            ' n holds this iteration's key for the lambda, so each step presses its own button.
            tasten.Add(If(n = "*", Sub(f) anzeige.Add(It(f, "displayLabel").Text), Knopf(n & "Button")))
        Next
        Rechnen("Ber24", 12, Schritte(tasten.ToArray))
        Assert.Equal({"60", "0", "6"}, anzeige)
    End Sub

    ' After 2 + 3 = a typed 7 = gives 10, + ,5 = gives 10,5; -5 shortened to "-" and -4's root
    ' leave a number for the sign key; 10 ^ 50 (beyond Decimal) gives 0.
    <Fact>
    Public Sub Taschenrechner_nach_Ergebnis()
        Dim anzeige As New List(Of String)
        Dim tasten As New List(Of Action(Of Form))
        ' 2 + 3 = gives 5. Then 7 = repeats + 3 to give 10, and + ,5 = adds 0.5 to give 10.5. The
        ' next reads come after sign and backspace on -5, after sign, root and sign on 4, and
        ' after 10 ^ 50 =.
        For Each k In {"two", "plus", "three", "equals", "seven", "equals", "*", "plus", "decimal", "five", "equals", "*",
                       "clear", "five", "sign", "backspace", "sign", "*", "clear", "four", "sign", "root", "sign", "*",
                       "clear", "one", "zero", "exponent", "five", "zero", "equals", "*"}
            Dim n = k
            tasten.Add(If(n = "*", Sub(f) anzeige.Add(It(f, "displayLabel").Text), Knopf(n & "Button")))
        Next
        Rechnen("Ber24n", 12, Schritte(tasten.ToArray))
        Assert.Equal({"10", "10,5", "0", "4", "0"}, anzeige)
    End Sub

    ' UTM (zone 32) back to geographic, as the geoid heights of the GNSS screen are looked up:
    ' 44 N / 11 E there and back stays 44 N / 11 E (a northing below 5,000,000 m is not shifted).
    <Fact>
    Public Sub UTM_südlich_45_Grad()
        Dim Y, X, Breite, Länge As Double
        ' Converts 44 N / 11 E to UTM and writes easting and northing into Y and X.
        Funktionen.Koordinatentransformation_Geografisch_UTM(44, 11, Y, X, False)
        Funktionen.Koordinatentransformation_UTM_Geografisch(Y, X, Breite, Länge)
        ' Both values are rounded to six decimals before comparing, so tiny round-trip differences
        ' do not count.
        Assert.Equal({44.0, 11.0}, {Math.Round(Breite, 6), Math.Round(Länge, 6)})
    End Sub

    ' Averaging as the import opens it (old 100/200/10, new 100.02/200.04/10.1): 100.01 / 200.02 / 10.05.
    <Fact>
    Public Sub Mittelung()
        Dim m As frmMittelung = Nothing
        ' The first window shown, the averaging form, is driven by a single click on cmdMittelung.
        Dialoge.Starten(Schritte(Knopf("cmdMittelung")))
        Try
            Projekt_öffnen("Ber27")
            m = New frmMittelung
            ' Two positions and two heights of point 1. Their means are (100 + 100.02)/2 = 100.01,
            ' (200 + 200.04)/2 = 200.02 and (10 + 10.1)/2 = 10.05.
            m.Initialisiere_Werte("1", New List(Of Lage) From {New Lage With {.Y = 100, .X = 200}, New Lage With {.Y = 100.02, .X = 200.04}},
                                  New List(Of Höhe) From {New Höhe With {.ci = 10}, New Höhe With {.ci = 10.1}})
            Assert.Equal(DialogResult.OK, m.ShowDialog())
        Finally
            Dialoge.Beenden()
            Programmstart.frmMain_schließen()
        End Try
        ' m is declared outside the Try, so its means can be read after the cleanup. They are
        ' rounded to three decimals.
        Assert.Equal({100.01, 200.02, 10.05}, {Math.Round(m.Mittel_Y, 3), Math.Round(m.Mittel_X, 3), Math.Round(m.Mittel_Z, 3)})
    End Sub

End Class
