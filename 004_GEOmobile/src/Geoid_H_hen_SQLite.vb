' Builds and queries SQLite tables of geoid undulation grid points, all through shared state.
' Three readers (a binary file with an 18-value header, a Trimble-style ASCII grid, and plain
' "latitude longitude height" text) fill the shared point list. SQL_DB_erstellen writes that list
' into a GEOID table with columns Y = latitude, X = longitude and Z = height. At run time
' Geoid_DB_öffnen picks and opens one table and sets the grid spacing. Geoid_Höhe then converts a
' UTM point to geographic coordinates, caches the nearby grid rows, and returns an exact,
' paired-line or inverse-distance-weighted height. Geoid_DB_schließen releases the connection and
' empties that cache.
Imports System.IO
Imports System.Data.SQLite

Public NotInheritable Class Geoid_Höhen_SQLite

    ''' <summary>
    ''' One grid node. Strecke is not read from any file; Geoid_Höhe fills it with the plain
    ''' Euclidean distance in degrees between the node and the query point, and uses it both for
    ''' sorting and for weighting.
    ''' </summary>
    Private NotInheritable Class Gitterpunkt
        Public Breite As Double
        Public Länge As Double
        Public Höhe As Double
        ''' <summary>
        ''' True when the height is above 99; SQL_DB_erstellen skips such points.
        ''' </summary>
        Public Höhe_ist_Pseudowert As Boolean
        Public Strecke As Double
    End Class

    ''' <summary>
    ''' Grid spacing in degrees, decoded from the binary header by Convert_Decimal. Only the binary
    ''' reader uses this and the next field.
    ''' </summary>
    Private Shared _Geoidhöhen_Gitterabstand_in_Breite As Double
    Private Shared _Geoidhöhen_Gitterabstand_in_Länge As Double
    ''' <summary>
    ''' Shared staging list. The readers append to it and SQL_DB_erstellen consumes it. Only the
    ''' Trimble reader and SQL_DB_erstellen (when given files) clear it first, so the binary and
    ''' plain ASCII readers add to whatever is already there.
    ''' </summary>
    Private Shared _Geoidhöhen_Gitterpunkte As List(Of Gitterpunkt) = New List(Of Gitterpunkt)


    ''' <summary>
    ''' All members are Shared, so instances carry no state.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "    Höhen einlesen"

    ''' <summary>
    ''' Header and data are little-endian Int32 values. The first 18 are six degree/minute/second
    ''' triples: max latitude, min latitude, max longitude, min longitude, latitude spacing and
    ''' longitude spacing. Every later value is a height in units of 1/10000, for example 483250
    ''' becomes 48.325.
    ''' </summary>
    Public Shared Sub Höhen_einlesen_Binärdatei(Dateiname As String)
        ' A missing file is ignored silently and leaves the shared list unchanged.
        If Not File.Exists(Dateiname) Then Exit Sub

        Dim Informationstabelle As List(Of Integer) = New List(Of Integer)
        Dim MaxBreite As Decimal
        Dim MinBreite As Decimal
        Dim MaxLänge As Decimal
        Dim MinLänge As Decimal

        Dim Höhen As List(Of Double) = New List(Of Double)



        'Infotabelle einlesen
        Using fs As FileStream = New FileStream(Dateiname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

            ' This 4-byte buffer is reused for every value. The return value of Read is not
            ' checked.
            Dim data(3) As Byte
            For i As Integer = 1 To 18 'Informationstabelle 18 Werte
                fs.Read(data, 0, 4)

                Informationstabelle.Add(BitConverter.ToInt32(data, 0))

            Next


            ' Reads until the last byte, consuming 4 bytes per height after the 72-byte header.
            While fs.Position < fs.Length - 1
                fs.Read(data, 0, 4)

                ' The Int32 result is divided by 1.0E+04, which gives Double division, so
                ' fractions are kept.
                Höhen.Add(BitConverter.ToInt32(data, 0) / 1.0E+04)

            End While

        End Using


        ' Each CInt value is converted to a String for Convert_Decimal, which parses it again with
        ' Val.
        MaxBreite = Convert_Decimal(CInt(Informationstabelle(0)), CInt(Informationstabelle(1)), CInt(Informationstabelle(2)))
        MinBreite = Convert_Decimal(CInt(Informationstabelle(3)), CInt(Informationstabelle(4)), CInt(Informationstabelle(5)))
        MaxLänge = Convert_Decimal(CInt(Informationstabelle(6)), CInt(Informationstabelle(7)), CInt(Informationstabelle(8)))
        MinLänge = Convert_Decimal(CInt(Informationstabelle(9)), CInt(Informationstabelle(10)), CInt(Informationstabelle(11)))


        _Geoidhöhen_Gitterabstand_in_Breite = Convert_Decimal(CInt(Informationstabelle(12)), CInt(Informationstabelle(13)), CInt(Informationstabelle(14)))
        _Geoidhöhen_Gitterabstand_in_Länge = Convert_Decimal(CInt(Informationstabelle(15)), CInt(Informationstabelle(16)), CInt(Informationstabelle(17)))

        'Höhen einlesen
        Dim aktPositionHeights As Integer
        aktPositionHeights = 0
        Dim Geoidhöhenpunkt As Gitterpunkt

        ' Heights are matched to nodes purely in file order. The latitude index starts at
        ' MinBreite and changes by minus the spacing each row. Within a row, longitude starts at
        ' MaxLänge and rises by the spacing. No coordinates are stored in the file.
        For IndexB As Double = CDbl(MinBreite) To CDbl(MaxBreite) Step -_Geoidhöhen_Gitterabstand_in_Breite
            For IndexL As Double = CDbl(MaxLänge) To CDbl(MinLänge) + _Geoidhöhen_Gitterabstand_in_Länge Step _Geoidhöhen_Gitterabstand_in_Länge
                Geoidhöhenpunkt = New Gitterpunkt
                ' Exit For leaves only the inner loop. Once the heights run out, each later outer
                ' pass creates one node and exits again, so no node is added without a height.
                If aktPositionHeights >= Höhen.Count Then Exit For
                Geoidhöhenpunkt.Breite = IndexB
                Geoidhöhenpunkt.Länge = IndexL

                Geoidhöhenpunkt.Höhe = Höhen(aktPositionHeights)
                Geoidhöhenpunkt.Höhe_ist_Pseudowert = Geoidhöhenpunkt.Höhe > 99
                _Geoidhöhen_Gitterpunkte.Add(Geoidhöhenpunkt)
                aktPositionHeights += 1
            Next
        Next

    End Sub

    ''' <summary>
    ''' Clears the shared list, walks a fixed grid defined by the constants below, and keeps every
    ''' token that is not the text "99.999". Coordinates are derived from token position, not read
    ''' from the file.
    ''' </summary>
    Public Shared Sub Höhen_einlesen_ASCII_Trimble_TRB(Dateiname As String)
        _Geoidhöhen_Gitterpunkte.Clear()
        _Geoidhöhen_Gitterpunkte.TrimExcess()

        If Not File.Exists(Dateiname) Then Exit Sub

        Dim aktuelle_Breite As Decimal
        Dim aktuelle_Länge As Decimal
        Dim Start_X_in_m As Decimal
        Dim geoid_Abstand_Breite As Decimal
        Dim Start_Lambda_in_m As Decimal


        ' The latitude steps downward from 52.6 by (52.6 - 50.25) / 141 per row, and longitude
        ' rises from 5.75 by (9.6 - 5.75) / 154 per token. Decimal is used so the repeated
        ' additions do not drift.
        Start_X_in_m = 50.25D
        Start_Lambda_in_m = 52.6D
        aktuelle_Breite = Start_Lambda_in_m
        geoid_Abstand_Breite = (Start_Lambda_in_m - Start_X_in_m) / New Decimal(141)

        Dim Start_Y_in_m As Decimal
        Dim geoid_Abstand_Länge As Decimal
        Dim Start_Phi_in_m As Decimal

        Start_Y_in_m = 5.75D
        Start_Phi_in_m = 9.6D
        aktuelle_Länge = Start_Y_in_m
        geoid_Abstand_Länge = (Start_Phi_in_m - Start_Y_in_m) / New Decimal(154)

        ' The third argument lets the reader detect a byte-order mark and override the Default
        ' encoding.
        Using sr As StreamReader = New StreamReader(Dateiname, System.Text.Encoding.Default, True)
            Do While Not sr.EndOfStream
                ' Drops the first character of each line, then splits on single spaces. Repeated
                ' spaces would produce empty tokens, and those tokens still advance the grid
                ' position.
                Dim geoidertext_Zeilen() As String = sr.ReadLine.Substring(1).Split(" "c)
                Dim i As Integer
                For i = 0 To geoidertext_Zeilen.Length - 1
                    ' Skipped "99.999" tokens still move the position forward below, so the
                    ' following values keep their correct nodes.
                    If geoidertext_Zeilen(i) <> "99.999" Then
                        Dim data2 As Gitterpunkt
                        data2 = New Gitterpunkt
                        data2.Breite = CDbl(aktuelle_Breite)
                        data2.Länge = CDbl(aktuelle_Länge)

                        ' Replacing "." with "," before CDbl works only under a culture whose
                        ' decimal separator is a comma, because CDbl uses the current culture.
                        data2.Höhe = CDbl(CStr(geoidertext_Zeilen(i)).Replace(".", ","))

                        _Geoidhöhen_Gitterpunkte.Add(data2)
                    End If

                    aktuelle_Länge = aktuelle_Länge + geoid_Abstand_Länge
                    ' Once longitude passes 9.6, it wraps to 5.75 and the latitude drops one row.
                    ' Rows are therefore defined by this overflow, not by line breaks in the file.
                    If aktuelle_Länge > Start_Phi_in_m Then
                        aktuelle_Länge = Start_Y_in_m

                        aktuelle_Breite = aktuelle_Breite - geoid_Abstand_Breite
                    End If

                Next i

            Loop
        End Using
    End Sub

#End Region

#Region "    Konvertieren der Gitterpunkte in eine .db Datei"
    ''' <summary>
    ''' Appends one node per line and never clears the list, so SQL_DB_erstellen can merge several
    ''' files by calling it repeatedly.
    ''' </summary>
    Public Shared Sub Höhen_einlesen_ASCIIdatei(Dateiname As String)
        If Not File.Exists(Dateiname) Then Exit Sub


        'Klassenvariable _Geoidhöhen_Gitterpunkte auffüllen
        'Dateiformat:
        ' 47.83333333333000000000000000000000000000000 20.04166666666666666666666666666666666666667  50.082
        Using fs As FileStream = New FileStream(Dateiname, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using sw As StreamReader = New StreamReader(fs)

                Do While Not sw.EndOfStream
                    ' Replace("  ", " ") handles only one pass, so three or more consecutive
                    ' spaces still leave empty tokens. The code expects fields 0, 1 and 2 to be
                    ' latitude, longitude and height, as in the sample above.
                    Dim geoidertext_Zeilen() As String = sw.ReadLine.Trim.Replace("  ", " ").Split(" "c)
                    Dim data As Gitterpunkt
                    data = New Gitterpunkt
                    data.Breite = CDbl(geoidertext_Zeilen(0).Replace(".", ","))
                    data.Länge = CDbl(geoidertext_Zeilen(1).Replace(".", ","))
                    data.Höhe = CDbl(geoidertext_Zeilen(2).Replace(".", ","))
                    ' Marks heights above 99 so SQL_DB_erstellen leaves them out.
                    data.Höhe_ist_Pseudowert = data.Höhe > 99
                    _Geoidhöhen_Gitterpunkte.Add(data)
                Loop
            End Using
        End Using
    End Sub
#End Region

#Region "    SQL DB erstellen"
    ''' <summary>
    ''' Turns degree, minute and second strings into decimal degrees: degrees + minutes/60 +
    ''' seconds/3600/1000000. Seconds are therefore read in millionths. For example, 50, 30 and 0
    ''' give 50.5, and 0, 1 and 0 give 0.0166666…. Val returns 0 for text it cannot parse.
    ''' </summary>
    Private Shared Function Convert_Decimal(ByVal sDegrees As String, ByVal sMinutes As String, ByVal sSeconds As String) As Double
        Dim iDegrees As Double
        Dim iMinutes As Double
        Dim iSeconds As Double
        Dim Flaeche As Double
        Dim Flaeche_in_m2 As Double

        iDegrees = Val(sDegrees)
        iMinutes = Val(sMinutes)
        iSeconds = Val(sSeconds)

        ' Despite the variable names, this value is in degrees, not an area.
        Flaeche = iMinutes / 60 + iSeconds / 3600.0# / 1000000.0#
        Flaeche_in_m2 = Flaeche + iDegrees

        Return Flaeche_in_m2
    End Function
    ''' <summary>
    ''' With a file list, the shared list is rebuilt from those plain ASCII files. Without one, it
    ''' writes whatever the earlier reader calls left in the shared list. Any existing database file
    ''' is deleted first.
    ''' </summary>
    Public Shared Sub SQL_DB_erstellen(ByVal Dateiname As String, Optional BKG_Quasigeoid_Binärdateien As List(Of String) = Nothing)
        If BKG_Quasigeoid_Binärdateien IsNot Nothing Then
            _Geoidhöhen_Gitterpunkte.Clear()
            _Geoidhöhen_Gitterpunkte.TrimExcess()
            For Each Quelldateiname As String In BKG_Quasigeoid_Binärdateien
                Höhen_einlesen_ASCIIdatei(Quelldateiname)
            Next
        End If

        ' Deleting first and then calling CreateFile guarantees an empty database. CREATE TABLE
        ' would fail if GEOID already existed.
        If File.Exists(Dateiname) Then File.Delete(Dateiname)

        Dim DbConnection As System.Data.SQLite.SQLiteConnection

        SQLiteConnection.CreateFile(Dateiname)
        DbConnection = New System.Data.SQLite.SQLiteConnection("Data Source=" & Dateiname & ";Version=3;")

        Using (DbConnection)

            Dim Sqltransaction As SQLiteTransaction


            DbConnection.Open()

            Using Sqlcommand As SQLiteCommand = New SQLiteCommand(DbConnection)

                ' The ID column is the rowid alias and numbers rows automatically. Geoid_Höhe
                ' reads columns by position (1 = Y, 2 = X, 3 = Z), so the column order must stay
                ' as it is.
                Sqlcommand.CommandText = "CREATE TABLE GEOID (ID INTEGER PRIMARY KEY, Y NUMERIC, X NUMERIC, Z NUMERIC)"
                Sqlcommand.ExecuteNonQuery()

            End Using


            ' All inserts share one transaction and one commit. Without it, SQLite would commit
            ' each row separately, which is far slower for large grids.
            Sqltransaction = DbConnection.BeginTransaction

            For i As Integer = 0 To _Geoidhöhen_Gitterpunkte.Count - 1
                With _Geoidhöhen_Gitterpunkte(i)
                    If Not .Höhe_ist_Pseudowert Then
                        ' A new parameterised command is built for each point. Parameter binding
                        ' keeps culture formatting out of the stored numbers.
                        Using Sqlcommand2 As SQLiteCommand = New System.Data.SQLite.SQLiteCommand("INSERT INTO GEOID " &
                                                  "(Y,X,Z) VALUES(@Y,@X,@Z)", DbConnection)

                            Sqlcommand2.Parameters.AddWithValue("@Y", .Breite)
                            Sqlcommand2.Parameters.AddWithValue("@X", .Länge)
                            Sqlcommand2.Parameters.AddWithValue("@Z", .Höhe)
                            Sqlcommand2.ExecuteNonQuery()
                        End Using
                    End If
                End With
            Next

            Sqltransaction.Commit()

        End Using
    End Sub
#End Region

#Region "    Geoid DB öffnen"

    ''' <summary>
    ''' The open table used by Geoid_Höhe. Geoid_DB_geöffnet reports whether it is set.
    ''' </summary>
    Private Shared _SQL_Connection As SQLiteConnection = Nothing
    ''' <summary>
    ''' Cache of the grid rows around the last query. Geoid_Höhe reuses it between calls, and
    ''' Geoid_DB_schließen empties it.
    ''' </summary>
    Private Shared _nächste_Punkte As List(Of Gitterpunkt) = New List(Of Gitterpunkt)
    ''' <summary>
    ''' These two lists are computed on first use and then kept for the life of the process, so
    ''' files added or removed later are not seen.
    ''' </summary>
    Private Shared _vorhandene_Undulationstabellen As List(Of String)
    Private Shared _vorhandene_lizenzfreie_Undulationstabellen As List(Of String)
    ''' <summary>
    ''' Grid spacing in degrees of latitude (Y) and longitude (X). It sizes the query box in
    ''' Geoid_Höhe and decides when the cache is stale.
    ''' </summary>
    Private Shared _Gitterabstand_Y As Double
    Private Shared _Gitterabstand_X As Double

    ''' <summary>
    ''' Lists the .db files in Undulationstabellenpfad whose base name starts with "Geoid_" or
    ''' "GCG", or contains "_NHN". All other .db files are ignored.
    ''' </summary>
    Public Shared Function vorhandene_Undulationstabellen() As List(Of String)
        If _vorhandene_Undulationstabellen Is Nothing Then
            _vorhandene_Undulationstabellen = New List(Of String)
            Dim Geoidname As String

            'vorhandene geoid db's suchen

            For Each s As String In System.IO.Directory.GetFiles(Undulationstabellenpfad, "*.db")
                Geoidname = System.IO.Path.GetFileNameWithoutExtension(s)

                If Not Geoidname.StartsWith("Geoid_") AndAlso Not Geoidname.Contains("_NHN") AndAlso Not Geoidname.StartsWith("GCG") Then
                    Continue For
                End If
                _vorhandene_Undulationstabellen.Add(s)
            Next
        End If
        Return _vorhandene_Undulationstabellen
    End Function

    Public Shared Function vorhandene_lizenzfreie_Undulationstabellen() As List(Of String)
        If _vorhandene_lizenzfreie_Undulationstabellen Is Nothing Then
            _vorhandene_lizenzfreie_Undulationstabellen = New List(Of String)

            ' Fixed names of the license-free tables. Only the ones that exist on disk are kept.
            Dim lizenzfreie_Datenbanken As List(Of String) = New List(Of String)
            lizenzfreie_Datenbanken.Add("Geoid_NRW_frei.db")
            lizenzfreie_Datenbanken.Add("NW_NHN92.db")
            lizenzfreie_Datenbanken.Add("NW_NHN2007.db")
            lizenzfreie_Datenbanken.Add("NW_NHN2016.db")
            lizenzfreie_Datenbanken.Add("TH_NHN2016.db")


            Dim Dateipfad As String
            ' Walks the list backwards, so the cached list holds the names in reverse order of
            ' this declaration.
            For i As Integer = lizenzfreie_Datenbanken.Count - 1 To 0 Step -1
                Dateipfad = IO.Path.Combine(Undulationstabellenpfad, lizenzfreie_Datenbanken(i))
                If File.Exists(Dateipfad) Then
                    _vorhandene_lizenzfreie_Undulationstabellen.Add(Dateipfad)
                End If
            Next
        End If
        Return _vorhandene_lizenzfreie_Undulationstabellen
    End Function

    Public Shared Function Lizenzfreie_Datenbank_vorhanden() As Boolean
        Return vorhandene_lizenzfreie_Undulationstabellen.Count > 0
    End Function

    ''' <summary>
    ''' Compares base names without the extension, case-insensitively and trimmed, so a full path or
    ''' a name without ".db" both match.
    ''' </summary>
    Public Shared Function ist_Undulationstabelle_lizenzfrei(Dateiname As String) As Boolean
        Dateiname = System.IO.Path.GetFileNameWithoutExtension(Dateiname).ToLower.Trim
        For i As Integer = 0 To vorhandene_lizenzfreie_Undulationstabellen.Count - 1
            If IO.Path.GetFileNameWithoutExtension(vorhandene_lizenzfreie_Undulationstabellen(i)).ToLower.Trim = Dateiname Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns True only when a table was opened. Order of checks: license gate, close any previous
    ''' table, parameter switch, table choice, per-table license gate, then open and set the grid
    ''' spacing. Every earlier exit returns False and leaves the connection closed.
    ''' </summary>
    Public Shared Function Geoid_DB_öffnen(Optional Testmodus_Tabelle As String = Nothing) As Boolean
        If Not Lizenzfreie_Datenbank_vorhanden AndAlso Lizenz.Modul_Geoid = Softlock.Lizenz.Modulstatus.Nicht_freigeschaltet Then Return False

        ' Closing first ensures that a False result never leaves an older table or its cached
        ' points active.
        Geoid_DB_schließen()

        ' A test-mode table is opened even when the parameter switch is off.
        If Testmodus_Tabelle Is Nothing AndAlso Not Parameter.Geoidundulation_SQLite_anbringen Then Return False

        Dim Geoidnamen As List(Of String) = vorhandene_Undulationstabellen()
        Dim Geoidname As String = ""

        If Testmodus_Tabelle IsNot Nothing Then
            'Testmodusdatenbank wird pauschal als lizenzfrei angenommen, um direkt nach der Initialisierung der Klasse die Testmodusdatenbank öffnen zu können:
            Geoidname = IO.Path.Combine(Undulationstabellenpfad, Testmodus_Tabelle)
        Else

            ' With no candidate tables, the function returns False through its default value.
            If Geoidnamen.Count = 0 Then Exit Function
            If Geoidnamen.Count = 1 Then
                Geoidname = Geoidnamen(0)

            Else
                ' If no base name matches Parameter.Geoidundulationstabelle, the first file found
                ' is used.
                Geoidname = Geoidnamen(0)

                For i As Integer = 0 To Geoidnamen.Count - 1
                    If IO.Path.GetFileNameWithoutExtension(Geoidnamen(i)).ToLower.Trim = Parameter.Geoidundulationstabelle.ToLower.Trim Then
                        Geoidname = Geoidnamen(i)
                        Exit For
                    End If
                Next
            End If
        End If
        Dim _Geoidname_ohne_Pfad_und_Endung As String = IO.Path.GetFileNameWithoutExtension(Geoidname)
        ' The test-mode table skips this license check.
        If Testmodus_Tabelle Is Nothing AndAlso Not ist_Undulationstabelle_lizenzfrei(Geoidname) AndAlso Lizenz.Modul_Geoid = Softlock.Lizenz.Modulstatus.Nicht_freigeschaltet Then Return False

        Try

            _SQL_Connection = New SQLiteConnection("Data Source=" & Geoidname & ";Version=3;")

            _SQL_Connection.Open()
            ' Default spacing for tables that are not license-free. License-free tables measure
            ' their own spacing below.
            _Gitterabstand_Y = 0.01666667
            _Gitterabstand_X = 0.025
            If ist_Undulationstabelle_lizenzfrei(Geoidname) Then

                'Rasterabstand ermitteln
                _Gitterabstand_Y = 0
                _Gitterabstand_X = 0
                ' The spacing is the difference between the first two distinct Y values, rounded
                ' to 8 places, for example 50.0 and 50.0166667 give 0.0166667. DISTINCT without
                ' ORDER BY relies on the order SQLite returns. If only one distinct value exists,
                ' the spacing stays equal to that coordinate.
                Dim SqlCommand As New SQLiteCommand("SELECT DISTINCT(Y) FROM GEOID LIMIT 2", _SQL_Connection)
                Using (SqlCommand)
                    Dim SqlReader As SQLiteDataReader = SqlCommand.ExecuteReader()
                    Dim Gitterpunkt_Breite As Double
                    Using (SqlReader)
                        Do While SqlReader.Read
                            Gitterpunkt_Breite = SqlReader.GetDouble(0)
                            If _Gitterabstand_Y = 0 Then
                                _Gitterabstand_Y = Gitterpunkt_Breite
                            Else
                                _Gitterabstand_Y = Global.NorbeTia.Basis.Funktionen.Runden(Math.Abs(_Gitterabstand_Y - Gitterpunkt_Breite), 8)
                            End If
                        Loop
                        SqlReader.Close()
                    End Using

                End Using
                Dim SqlCommand2 As New SQLiteCommand("SELECT DISTINCT(X) FROM GEOID LIMIT 2", _SQL_Connection)
                Using (SqlCommand2)
                    Dim SqlReader As SQLiteDataReader = SqlCommand2.ExecuteReader()
                    Dim Gitterpunkt_Länge As Double
                    Using (SqlReader)
                        Do While SqlReader.Read
                            Gitterpunkt_Länge = SqlReader.GetDouble(0)

                            If _Gitterabstand_X = 0 Then
                                _Gitterabstand_X = Gitterpunkt_Länge
                            Else
                                _Gitterabstand_X = Global.NorbeTia.Basis.Funktionen.Runden(Math.Abs(_Gitterabstand_X - Gitterpunkt_Länge), 8)
                            End If
                        Loop
                        SqlReader.Close()
                    End Using
                End Using

            End If

            Return True

        Catch ex As Exception
            ' On failure the user sees a dialog, the connection is released, and the function
            ' returns False.
            Fehlerdialog(ex, "Fehler beim Öffnen der Geoidhöhen-Datenbank ('" & Geoidname & "') - die Undulation wird nicht ausgewertet!")

            If _SQL_Connection IsNot Nothing Then Geoid_DB_schließen()
        End Try

    End Function

    ''' <summary>
    ''' Clears the point cache as well, so a later table never interpolates with rows from a
    ''' previous one. Errors during close are logged, not shown.
    ''' </summary>
    Public Shared Sub Geoid_DB_schließen()
        _nächste_Punkte.Clear()
        _nächste_Punkte.TrimExcess()
        Try
            If _SQL_Connection IsNot Nothing Then
                _SQL_Connection.Close()
                _SQL_Connection.Dispose()
            End If

            _SQL_Connection = Nothing
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Schließen der Geoid-DB!", False)

        End Try
    End Sub

    Public Shared ReadOnly Property Geoid_DB_geöffnet As Boolean
        Get
            Return _SQL_Connection IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Y and X are UTM easting and northing, with the zone taken from the easting. The result is
    ''' the undulation in the table's units, rounded to 3 places. It is 0 when no table is open,
    ''' when a coordinate is not positive, when the switch is off, or when no grid rows are found.
    ''' </summary>
    Public Shared Function Geoid_Höhe(Y As Double, X As Double, Optional nächste_Gitterpunkte_neu_bestimmen As Boolean = False) As Double
        If _SQL_Connection Is Nothing Then Return 0
        If Y <= 0 OrElse X <= 0 Then Return 0

        Try
            If Not Parameter.Geoidundulation_SQLite_anbringen Then
                Return 0
            End If
        Catch ex As Exception
            ' Outside the debugger, a failure reading the parameter is rethrown. With a debugger
            ' attached, it is ignored and the calculation continues.
            If Not Debugger.IsAttached Then
                Throw
            End If
        End Try

        Dim UTMZone As Integer = AlrinorDBX.UTMZoneErmittelnAusRW(Y)
        Dim Punkt_Geo As AlrinorDBX.Koordinate
        Dim Höhe As Double
        Dim Summe_Höhe As Double = 0
        Dim Summe_Gewicht As Double = 0
        Dim Gewicht As Double
        Punkt_Geo = New AlrinorDBX.Koordinate With {.Y = Y, .X = X}
        ' After the transform, Punkt_Geo's Y and X are compared with the table's Y (latitude) and
        ' X (longitude) columns.
        AlrinorDBX.TransformUTMToGEOgraf(UTMZone, New AlrinorDBX.Koordinate() {Punkt_Geo})

        Dim nächste_Gitterpunkte_wurden_neu_ermittelt As Boolean = False
        ' Runs at most twice: once with the cached rows, and once more after a fresh query if the
        ' cache turns out to be stale.
        Do
            If _nächste_Punkte.Count = 0 OrElse nächste_Gitterpunkte_neu_bestimmen Then
                _nächste_Punkte.Clear()
                nächste_Gitterpunkte_wurden_neu_ermittelt = True

                ' Loads every row within two grid spacings in each direction, about a 5×5 block.
                ' Heights of 99.998 and above are excluded.
                Using Sqlcommand As SQLiteCommand = New SQLiteCommand("SELECT * FROM GEOID WHERE Y BETWEEN @Y_min AND @Y_max AND X BETWEEN @X_min AND @X_max AND Z < 99.998", _SQL_Connection)
                    Sqlcommand.Parameters.AddWithValue("@Y_min", Punkt_Geo.Y - _Gitterabstand_Y * 2)
                    Sqlcommand.Parameters.AddWithValue("@Y_max", Punkt_Geo.Y + _Gitterabstand_Y * 2)
                    Sqlcommand.Parameters.AddWithValue("@X_min", Punkt_Geo.X - _Gitterabstand_X * 2)
                    Sqlcommand.Parameters.AddWithValue("@X_max", Punkt_Geo.X + _Gitterabstand_X * 2)

                    Dim Sqlreader As SQLiteDataReader = Sqlcommand.ExecuteReader()

                    Using (Sqlreader)

                        Dim Gitterpunkt As Gitterpunkt

                        Do While Sqlreader.Read
                            Gitterpunkt = New Gitterpunkt
                            With Gitterpunkt
                                .Breite = Sqlreader.GetDouble(1)
                                .Länge = Sqlreader.GetDouble(2)
                                .Höhe = Sqlreader.GetDouble(3)
                            End With
                            _nächste_Punkte.Add(Gitterpunkt)

                        Loop
                    End Using
                End Using
            End If

            ' Distances are computed in raw degrees, so latitude and longitude are weighted
            ' equally even though they differ in length on the ground.
            Dim Kleinster_Abstand As Double = Double.MaxValue
            For i As Integer = 0 To _nächste_Punkte.Count - 1
                With _nächste_Punkte(i)
                    .Strecke = Math.Sqrt((.Länge - Punkt_Geo.X) ^ 2 + (.Breite - Punkt_Geo.Y) ^ 2)
                    ' An exact hit on a node returns that node's height directly. Höhe stays 0
                    ' otherwise, and 0 is what selects interpolation below.
                    If .Strecke = 0 Then
                        'der Koordinatenpunkt liegt auf einem Geoid-Gitterpunkt, dessen Höhe vorliegt. Es muss keinerlei Interpolierung erfolgen
                        Höhe = .Höhe
                        Exit For
                    End If
                    If .Strecke < Kleinster_Abstand Then Kleinster_Abstand = .Strecke
                End With
            Next
            ' Cached rows whose nearest node is farther than one longitude spacing are reloaded
            ' once. Freshly loaded rows are always accepted.
            If Not nächste_Gitterpunkte_wurden_neu_ermittelt AndAlso Kleinster_Abstand > _Gitterabstand_X Then
                nächste_Gitterpunkte_neu_bestimmen = True
            Else
                Exit Do
            End If
        Loop

        'Gewichtete Interpolierung

        If Höhe = 0 Then
            ' With two or more rows, a height is interpolated. With one row, that row's height is
            ' used. With no rows, the result is 0.
            If _nächste_Punkte.Count > 1 Then


                Dim letzterWert_für_Interpolierung As Integer
                ' With more than four rows, they are sorted by distance so that indices 0–3 are
                ' the four nearest. With four or fewer rows, all of them are used unsorted, and
                ' the paired-line method below is not attempted.
                If _nächste_Punkte.Count > 4 Then
                    _nächste_Punkte.Sort(Function(p1, p2) p1.Strecke.CompareTo(p2.Strecke))
                    letzterWert_für_Interpolierung = 3
                Else
                    letzterWert_für_Interpolierung = _nächste_Punkte.Count - 1
                End If

                Dim mit_Kleinpunktberechnung_interpoliert As Boolean = False

                ' Kleinpunktberechnung
                ' =================================================================================================
                If letzterWert_für_Interpolierung = 3 Then
                    Dim P1 As Integer = -1
                    Dim P2 As Integer = -1
                    Dim P3 As Integer = -1
                    Dim P4 As Integer = -1

                    ' Picks the nearest row in each quadrant around the point: P1 south-west, P2
                    ' north-west, P3 south-east, P4 north-east. Rows exactly on the point's
                    ' latitude or longitude count as north or east.
                    For i As Integer = 0 To _nächste_Punkte.Count - 1
                        With _nächste_Punkte(i)
                            If .Breite < Punkt_Geo.Y Then
                                If .Länge < Punkt_Geo.X Then
                                    If P1 = -1 Then P1 = i
                                Else
                                    If P3 = -1 Then P3 = i
                                End If
                            Else
                                If .Länge < Punkt_Geo.X Then
                                    If P2 = -1 Then P2 = i
                                Else
                                    If P4 = -1 Then P4 = i
                                End If
                            End If
                        End With

                        If P1 > -1 AndAlso P3 > -1 AndAlso P2 > -1 AndAlso P4 > -1 Then
                            Exit For
                        End If
                    Next



                    ' Needs one row in every quadrant. Otherwise the weighted average below is
                    ' used.
                    If P1 > -1 AndAlso P3 > -1 AndAlso P2 > -1 AndAlso P4 > -1 Then


                        Try
                            Dim KPB As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                            Dim m_KPB_db As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                            Dim m_KPB_dl As Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung

                            Dim Y_P1 As Double, X_P1 As Double
                            Dim Y_P2 As Double, X_P2 As Double
                            Dim Y_P3 As Double, X_P3 As Double
                            Dim Y_P4 As Double, X_P4 As Double


                            ' Kleinpunktberechnung von Y mit Höhen und Länge von P1 und P2 ==================================
                            KPB = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                            ' The grid nodes are transformed to UTM so each pair can be combined
                            ' with the UTM input point Y, X. P1–P2 forms the western pair and
                            ' P3–P4 the eastern pair.
                            With _nächste_Punkte(P1)
                                Funktionen.Koordinatentransformation_Geografisch_UTM(.Breite, .Länge, Y_P1, X_P1, False)
                                KPB.PA = New Global.NorbeTia.Formeln.Ortho(Y_P1, X_P1, .Höhe)
                            End With

                            With _nächste_Punkte(P2)
                                Funktionen.Koordinatentransformation_Geografisch_UTM(.Breite, .Länge, Y_P2, X_P2, False)
                                KPB.PE = New Global.NorbeTia.Formeln.Ortho(Y_P2, X_P2, .Höhe)
                            End With
                            KPB.Höhen = True
                            KPB.Init()
                            KPB.Rechnen()

                            KPB.Altpunkt = New Global.NorbeTia.Formeln.Ortho(Y, X, 0)
                            KPB.Abstecken()

                            KPB.Y = 0
                            KPB.Altpunkt = Nothing
                            KPB.Init()
                            KPB.Rechnen()

                            ' The western result is kept, and the same steps are repeated for the
                            ' eastern pair.
                            m_KPB_db = KPB

                            ' Kleinpunktberechnung von Y mit Höhen und Länge von P3 und P4 ==================================
                            KPB = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                            With _nächste_Punkte(P3)
                                Funktionen.Koordinatentransformation_Geografisch_UTM(.Breite, .Länge, Y_P3, X_P3, False)
                                KPB.PA = New Global.NorbeTia.Formeln.Ortho(Y_P3, X_P3, .Höhe)
                            End With

                            With _nächste_Punkte(P4)
                                Funktionen.Koordinatentransformation_Geografisch_UTM(.Breite, .Länge, Y_P4, X_P4, False)
                                KPB.PE = New Global.NorbeTia.Formeln.Ortho(Y_P4, X_P4, .Höhe)
                            End With
                            KPB.Höhen = True
                            KPB.Init()
                            KPB.Rechnen()

                            KPB.Altpunkt = New Global.NorbeTia.Formeln.Ortho(Y, X, 0)
                            KPB.Abstecken()

                            KPB.Y = 0
                            KPB.Altpunkt = Nothing
                            KPB.Init()
                            KPB.Rechnen()

                            m_KPB_dl = KPB
                            ' Kleinpunktberechnung von X mit Höhen und Breite von m_KPB_db und m_KPB_dl =================================

                            If m_KPB_db.m_Werte IsNot Nothing AndAlso m_KPB_dl.m_Werte IsNot Nothing Then
                                KPB = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung
                                With m_KPB_db.m_Werte
                                    KPB.PA = New Global.NorbeTia.Formeln.Ortho(.Y, .X, .Z)
                                End With

                                With m_KPB_dl.m_Werte
                                    KPB.PE = New Global.NorbeTia.Formeln.Ortho(.Y, .X, .Z)
                                End With
                                KPB.Höhen = True
                                KPB.Init()
                                KPB.Rechnen()

                                KPB.Altpunkt = New Global.NorbeTia.Formeln.Ortho(Y, X, 0)
                                KPB.Abstecken()

                                KPB.Altpunkt = Nothing
                                KPB.Init()
                                KPB.Rechnen()

                                Höhe = Global.NorbeTia.Basis.Funktionen.Runden(KPB.m_Werte.Z, 3)
                                mit_Kleinpunktberechnung_interpoliert = True

                            End If
                        Catch ex As Exception
                            ' A failure here is only logged. Since the flag stays False, the
                            ' weighted average still supplies a height.
                            Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung der Undulation! (Y: " & Global.NorbeTia.Basis.Funktionen.Runden(Y, 3) & " / X: " & Global.NorbeTia.Basis.Funktionen.Runden(X, 3) & ")", False)
                        End Try


                    End If
                End If
                ' =================================================================================================
                If Not mit_Kleinpunktberechnung_interpoliert Then
                    ' Inverse-distance weighting with weight 1/d^1.5. For example, heights 40 and
                    ' 48 at distances 1 and 4 get weights 1 and 0.125, giving (40 + 6) / 1.125 =
                    ' 40.889.
                    For i As Integer = 0 To letzterWert_für_Interpolierung
                        With _nächste_Punkte(i)
                            Gewicht = 1 / (.Strecke * Math.Sqrt(.Strecke))
                            Summe_Höhe += .Höhe * Gewicht
                            Summe_Gewicht += Gewicht
                        End With
                    Next

                    Höhe = Global.NorbeTia.Basis.Funktionen.Runden((Summe_Höhe / Summe_Gewicht), 3)
                End If

            ElseIf _nächste_Punkte.Count = 1 Then
                Höhe = Global.NorbeTia.Basis.Funktionen.Runden(_nächste_Punkte(0).Höhe, 3)
            End If
        End If
        Return Höhe
    End Function

#End Region

End Class
