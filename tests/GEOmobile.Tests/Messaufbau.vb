Imports System.Windows.Forms
Imports GEO_mobile
Imports Resco.Controls.DetailView
Imports Xunit

''' <summary>Test-only steps the measuring tests (MessungTests, PolarTests, GNSSTests) share.</summary>
Public Module Messaufbau

    Private _vorbereitet As Boolean

    Public Sub Warten(ms As Integer, Optional bis As Func(Of Boolean) = Nothing)
        Dim sw = Diagnostics.Stopwatch.StartNew
        While sw.ElapsedMilliseconds < ms AndAlso (bis Is Nothing OrElse Not bis())
            Application.DoEvents() : Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>Main's steps around the licence check and frmMain's Load (the XML pick lists), then what
    ''' frmMain does when a project is opened (frmMain.5.vb, frmMain.3.vb): a new project database with a
    ''' local position status (NRW 96 limits), the given points (PNR, Y, X), batch 1, points and lines loaded.</summary>
    Public Sub Projekt_öffnen(ParamArray punkte()() As Object)
        If Not _vorbereitet Then
            Programmstart.Verbinden()
            If Globale_Objekte.Lizenz Is Nothing Then Globale_Objekte.Lizenz = New Softlock.Lizenz
            Funktionen_Auswahlhilfe.Lade_XMLs()
            _vorbereitet = True
        End If
        Dim db = IO.Path.Combine(IO.Path.GetTempPath, "messung15_" & Process.GetCurrentProcess.Id & ".db")
        Globale_Objekte.SQL_Datenbank.Schließe_Verbindungen(True)
        If IO.File.Exists(db) Then IO.File.Delete(db)
        Globale_Objekte.SQL_Datenbank.Init_Datenbank(db)
        Globale_Objekte.Parameter.Reset()
        Globale_Objekte.Parameter.Lagestati = New List(Of Lagestatus) From {New Lagestatus With {.LST = "-00", .Wert = "-00", .Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal, .Fehlergrenze = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96)}}
        Globale_Objekte.Parameter.Lagestati_Speichern()
        Globale_Objekte.Parameter.LST = "-00"
        For Each p In punkte
            Dim id As Integer = Globale_Objekte.SQL_Datenbankzugriff.setPunkt(New Punkt With {.Punktnummer = CStr(p(0))})
            Globale_Objekte.SQL_Datenbankzugriff.setLage(New Lage With {.Y = CDbl(p(1)), .X = CDbl(p(2)), .Lagestatus = "-00"}, id)
        Next
        Globale_Objekte.MeßstapelIndex = 1
        Call New Berechnung("1", Berechnung.Typdefinitionen.Dateibeginn).Speichern()
        Globale_Objekte.Punkte = Globale_Objekte.SQL_Datenbankzugriff.getPunkte(Nothing, Nothing)
        Globale_Objekte.Linien_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getLinien(Nothing, False)
        Globale_Objekte.Tachymetertreiber = Nothing
    End Sub

    ''' <summary>Opens the screen of the calculation page's entry as a user does (frmMain's menu,
    ''' frmMain.4.vb), in the project Projekt_öffnen made after Programmstart.frmMain_öffnen, and runs the
    ''' steps on it once it shows; then closes it and frmMain. What the steps throw is thrown here.</summary>
    Public Sub Über_Menü(index As Integer, schritte As Action(Of Form))
        Dim fehler As Exception = Nothing
        ' the day's batch question already answered
        Globale_Objekte.SQL_Datenbankzugriff.setParameter("Datum_Messstapelabfrage", Now.ToString("dd.MM.yyyy"))
        Dialoge.Antworten(New Action(Of Form)(Sub(f)
                                                  Dialoge.Gesteuert.Add(f)
                                                  Dim uhr As New Timer With {.Interval = 100}
                                                  AddHandler uhr.Tick, Sub()
                                                                           uhr.Dispose()
                                                                           Try
                                                                               schritte(f)
                                                                           Catch ex As Exception
                                                                               fehler = ex
                                                                           End Try
                                                                           f.Close()
                                                                       End Sub
                                                  uhr.Start()
                                              End Sub))
        Try
            BerechnungTests.Menü(Globale_Objekte.myfrmMain, index)
        Finally
            Programmstart.frmMain_schließen()
        End Try
        If fehler IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(fehler).Throw()
    End Sub

    ''' <summary>Fails unless each named control of the screen can be seen and tapped: shown, of a real
    ''' size, on the screen and uppermost at its middle.</summary>
    Public Sub Bedienbar(f As Form, ParamArray namen() As String)
        For Each n As String In namen
            Dim c As Control = Feld(Of Control)(f, n)
            Dim mitte As New Drawing.Point(c.Left + c.Width \ 2, c.Top + c.Height \ 2)
            Assert.True(c.Visible AndAlso c.Width >= 40 AndAlso c.Height >= 20 AndAlso Screen.PrimaryScreen.Bounds.Contains(c.RectangleToScreen(c.ClientRectangle)) AndAlso f.GetChildAtPoint(mitte, GetChildAtPointSkip.Invisible) Is c, n & ": " & c.Bounds.ToString)
        Next
    End Sub

    ''' <summary>Pseudo-terminal for the program's side of the serial line (socat makes the pair).</summary>
    Public Function Pty(name As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath, name & "_" & Process.GetCurrentProcess.Id)
    End Function

    Public Function Feld(Of T)(f As Object, name As String) As T
        Return Programmstart.Element(Of T)(f, name)
    End Function

    ''' <summary>Selects the item, enters the value and leaves the item, as the user's tab key does.</summary>
    Public Sub Eingeben(f As Object, name As String, wert As Object)
        Dim item As Item = Feld(Of Item)(f, name)
        Dim dv As DetailView = item.Parent
        dv.SelectedItem = item
        If TypeOf item Is ItemComboBox Then DirectCast(item, ItemComboBox).SelectedIndex = CInt(wert) Else item.Value = wert
        dv.SelectedItem = Nothing
        Application.DoEvents()
    End Sub

End Module
