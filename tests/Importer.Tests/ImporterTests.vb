Imports System.Data.SQLite
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

' The importer program, started with a GEO8 file, makes <DatenPfad>\<name>.db.
Public Class ImporterTests

    ''' <summary>
    ''' Directory of the test assembly; the tests expect the importer's databases in its "Daten"
    ''' subfolder, so that is where they delete, seed and query files.
    ''' </summary>
    Private Shared ReadOnly Programmordner As String = Path.GetDirectoryName(GetType(ImporterTests).Assembly.Location)
    Private Shared ReadOnly Datenordner As String = Path.Combine(Programmordner, "Daten")

    ' Runs Sub Main(args) as the program is started; a modal message box is closed and its text kept.
    Private Shared Function Starten(ParamArray args() As String) As String
        Dim meldung As String = Nothing
        ' A Windows Forms timer fires only while a message loop runs, so it ticks while a modal
        ' message box pumps messages and checks every 200 ms for one to close; the lambda writes
        ' its text into meldung.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal Then
                                       ' The loop stops right after Close, so it does not go on
                                       ' enumerating OpenForms once closing the form has changed
                                       ' it.
                                       meldung = Texte(f) : f.Close()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            ' Main runs synchronously on the test thread with the argument array as its single
            ' parameter; if no modal form appeared, Nothing is returned.
            Reflection.Assembly.Load("Importer").EntryPoint.Invoke(Nothing, New Object() {args})
        Finally
            ' Disposing in Finally keeps the timer from firing during later tests even when Main
            ' throws.
            t.Dispose()
        End Try
        Return meldung
    End Function

    ''' <summary>
    ''' Depth-first: a form's caption comes first, then each child control's text, all separated by
    ''' single spaces.
    ''' </summary>
    Private Shared Function Texte(c As Control) As String
        Dim s As String = c.Text
        For Each k As Control In c.Controls
            s &= " " & Texte(k)
        Next
        Return s
    End Function

    Private Shared Function Pkt_Datei(name As String) As String
        Dim datei As String = Path.Combine(Path.GetTempPath(), name & ".pkt")
        ' A "v4" header, three points with fields split by "|:|", and two L lines joining
        ' 1001-1002 and 1002-1003; point 1003 leaves its height field empty, so no HOEHEN row is
        ' expected for it.
        File.WriteAllLines(datei, {"v4",
            "1001|:|4500000.123|:|5600000.456|:|100.5|:||:||:||:|1|:||:||:||:|1",
            "1002|:|4500010.000|:|5600000.456|:|101.000|:||:||:||:|1|:||:||:||:|1",
            "1003|:|4500010.000|:|5600010.000|:||:||:||:||:|1|:||:||:||:|",
            "L|:|1001|:|1002|:|1|:|0",
            "L|:|1002|:|1003|:|1|:|0"})
        Return datei
    End Function

    Private Shared Function Abfrage(db As String, sql As String) As List(Of String)
        Dim zeilen As New List(Of String)
        Using con As New SQLiteConnection("Data Source=" & db & ";Version=3;")
            con.Open()
            Using cmd As New SQLiteCommand(sql, con), r = cmd.ExecuteReader()
                While r.Read()
                    Dim felder As New List(Of String)
                    For i As Integer = 0 To r.FieldCount - 1
                        ' Invariant culture keeps "." as the decimal separator; Double formatting
                        ' drops trailing zeros, so 4500010.000 reads back as "4500010".
                        felder.Add(Convert.ToString(r.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                    Next
                    zeilen.Add(String.Join(";", felder))
                End While
            End Using
        End Using
        Return zeilen
    End Function

    <Fact>
    Public Sub Importiert_Punkte_Höhen_und_Linien_in_ein_neues_Projekt()
        Dim db As String = Path.Combine(Datenordner, "Hof.db")
        ' Removing an earlier result ensures the assertions read a fresh import.
        If File.Exists(db) Then File.Delete(db)
        Starten(Pkt_Datei("Hof"))
        Assert.Equal({"1001;4500000.123;5600000.456", "1002;4500010;5600000.456", "1003;4500010;5600010"},
                     Abfrage(db, "SELECT PNR, Y, X FROM PUNKTE JOIN LAGEN ON LAGEN.PUNKT_ID = PUNKTE.ID ORDER BY PNR"))
        Assert.Equal({"1001;100.5", "1002;101"}, Abfrage(db, "SELECT PNR, Z FROM PUNKTE JOIN HOEHEN ON HOEHEN.PUNKT_ID = PUNKTE.ID ORDER BY PNR"))
        Assert.Equal({"1001;1002", "1002;1003"}, Abfrage(db, "SELECT PNR1, PNR2 FROM LINIEN ORDER BY PNR1"))
    End Sub

    ' While a working copy <name>_tmp.db exists the project may be open: the import is refused.
    <Fact>
    Public Sub Verweigert_den_Import_solange_eine_Arbeitskopie_besteht()
        Directory.CreateDirectory(Datenordner)
        Dim db As String = Path.Combine(Datenordner, "Offen.db")
        Dim tmp As String = Path.Combine(Datenordner, "Offen_tmp.db")
        ' The content "alt" marks the old project so that the test can show it was not
        ' overwritten; the empty working copy only needs to exist.
        File.WriteAllText(db, "alt") : File.WriteAllText(tmp, "")
        Try
            Dim meldung As String = Starten(Pkt_Datei("Offen"))
            Assert.Contains("Sicherungsdatei", meldung)
            Assert.Equal("alt", File.ReadAllText(db))
        Finally
            ' Only the working copy is removed; Offen.db stays behind.
            File.Delete(tmp)
        End Try
    End Sub

    <Fact>
    Public Sub Ein_Argument_ohne_Datei_importiert_nichts()
        Dim db As String = Path.Combine(Datenordner, "Fehlt.db")
        ' No file is written at this path, so the importer gets a name that does not exist.
        Starten(Path.Combine(Path.GetTempPath(), "Fehlt.pkt"))
        Assert.False(File.Exists(db))
    End Sub

End Class
