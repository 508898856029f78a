' Maps a SQLite project database onto the program's domain objects: points with their position
' (Lage) and height (Höhe) components, calculations and their steps, lines, labels, areas, axes,
' status tables and key/value parameters. Read paths run a query and pass the reader to a matching
' Build function, which resolves column ordinals from the first row, caches them in the instance
' fields below and turns each row into an object. Write paths fill a command's parameters and let
' InsertDs or UpdateDs derive the column list from the parameter names, and most of them end with
' BACKUP_Projekt_sichern. Calculations and steps are soft-deleted through GELOESCHT, while the
' other tables use DELETE. Non-SELECT statements can be appended to a per-database log file, one
' transaction is tracked per instance, and Datenbankupdate_Werte_prüfen_und_aktualisieren applies
' one-time data migrations gated by parameter flags.
Imports System.Data.SQLite
Imports NorbeTia.Basis.Funktionen
Imports System.IO
Imports NorbeTia.GPS
Imports NorbeTia.Formeln
Imports NorbeTia.Formeln.Funktionen.Berechnungsformeln
Imports System.Text

''' <summary>
''' Each instance owns its cached ordinals, its open log stream and its transaction state, so none
''' of these are shared between instances, even when two instances work on the same database.
''' </summary>
Public NotInheritable Class SQL_Datenbankzugriff ' In anderen Programmierumgebungen: "final" oder "sealed"
	' z.B. Ja, nur so kann z.B. die Vererbung unterbunden werden.

	' MUSS in der Klasse bleiben, sonst "verschwinden" die Objekte nach einer gewissen Zeit!
	Private _SQL As SQL_Datenbank

#Region "Datenbank-Spaltenzugriff"
	''' <summary>
	''' Column ordinals start at -1, meaning "not resolved yet". A Build function resolves its group
	''' from the first row it reads and reuses the values for every later reader, so the queries
	''' feeding it must return the same column names in the same positions unless the group's
	''' sentinel is set back to -1 first. Ordinal_ID, Ordinal_Lage_ID and Ordinal_Höhe_ID act as
	''' those sentinels for their groups.
	''' </summary>
	Private Ordinal_ID As Integer = -1

	' tblPUNKT
	Private Ordinal_PNR As Integer = -1
	Private Ordinal_SY As Integer = -1
	Private Ordinal_OA As Integer = -1
	Private Ordinal_ABM As Integer = -1

	' tblLage
	Private Ordinal_Lage_ID As Integer = -1
	Private Ordinal_Lage_PUNKT_ID As Integer = -1
	Private Ordinal_Lage_LST As Integer = -1
	Private Ordinal_Lage_GST As Integer = -1
	Private Ordinal_Lage_KST As Integer = -1
	Private Ordinal_Lage_DES As Integer = -1
	Private Ordinal_Lage_Y As Integer = -1
	Private Ordinal_Lage_X As Integer = -1
	Private Ordinal_Lage_ALT As Integer = -1

	' tblHöhe
	Private Ordinal_Höhe_ID As Integer = -1
	Private Ordinal_Höhe_PUNKT_ID As Integer = -1
	Private Ordinal_Höhe_HST As Integer = -1
	Private Ordinal_Höhe_Z As Integer = -1
	Private Ordinal_Höhe_ALT As Integer = -1

	' tblBerechnungen
	Private Ordinal_Berechnungen_ID As Integer = -1
	Private Ordinal_Berechnungen_Datei As Integer = -1
	Private Ordinal_Berechnungen_Typ As Integer = -1
	Private Ordinal_Berechnungen_Datum As Integer = -1
	Private Ordinal_Berechnungen_Aktiv As Integer = -1
	Private Ordinal_Berechnungen_Info As Integer = -1
	Private Ordinal_Berechnungen_Bemerkung As Integer = -1
	Private Ordinal_Berechnungen_Geloescht As Integer = -1
	Private Ordinal_Berechnungen_Geloescht_Datum As Integer = -1

	' tblBerechnungsschritt
	Private Ordinal_Berechnungsschritt_ID As Integer = -1
	Private Ordinal_Berechnungsschritt_BerechnungID As Integer = -1
	Private Ordinal_Berechnungsschritt_Typ As Integer = -1
	Private Ordinal_Berechnungsschritt_Werte As Integer = -1
	Private Ordinal_Berechnungsschritt_Geloescht As Integer = -1
	Private Ordinal_Berechnungsschritt_Geloescht_Datum As Integer = -1

	' tblLST
	Private Ordinal_LST_ID As Integer = -1
	Private Ordinal_LST_LST As Integer = -1
	Private Ordinal_LST_AbbVorschrift As Integer = -1
	Private Ordinal_LST_Rechtswert As Integer = -1
	Private Ordinal_LST_Höhe As Integer = -1
	Private Ordinal_LST_Erdradius As Integer = -1
	Private Ordinal_LST_Fehlergrenze As Integer = -1

	' tblHST
	Private Ordinal_HST_ID As Integer = -1
	Private Ordinal_HST_HST As Integer = -1
	Private Ordinal_HST_Bezeichner As Integer = -1
	Private Ordinal_HST_Undulationstabelle As Integer = -1

	' tblLinie
	Private Ordinal_Linien_ID As Integer = -1
	Private Ordinal_Linien_PNR1 As Integer = -1
	Private Ordinal_Linien_PNR2 As Integer = -1
	Private Ordinal_Linien_Radius As Integer = -1
	Private Ordinal_Linien_Art As Integer = -1
	Private Ordinal_Linien_Manuell As Integer = -1

	' Beschriftung
	Private Ordinal_Beschriftungen_ID As Integer = -1
	Private Ordinal_Beschriftungen_Text As Integer = -1
	Private Ordinal_Beschriftungen_Art As Integer = -1
	Private Ordinal_Beschriftungen_Y As Integer = -1
	Private Ordinal_Beschriftungen_X As Integer = -1
	Private Ordinal_Beschriftungen_Winkel As Integer = -1
	Private Ordinal_Beschriftungen_Y_Ziel As Integer = -1
	Private Ordinal_Beschriftungen_X_Ziel As Integer = -1

	' Fläche
	Private Ordinal_Flächen_ID As Integer = -1
	Private Ordinal_Flächen_Art As Integer = -1
	Private Ordinal_Flächen_YX As Integer = -1

	' Achsen
	Private Ordinal_Achsen_ID As Integer = -1
	Private Ordinal_Achsen_Datei As Integer = -1
	Private Ordinal_Achsen_PNR_A As Integer = -1
	Private Ordinal_Achsen_PNR_E As Integer = -1
	Private Ordinal_Achsen_PNR_A_ist_alt As Integer = -1
	Private Ordinal_Achsen_PNR_E_ist_alt As Integer = -1
	Private Ordinal_Achsen_Soll_X As Integer = -1
	Private Ordinal_Achsen_Soll_Y As Integer = -1
	Private Ordinal_Achsen_Soll_Z As Integer = -1
	Private Ordinal_Achsen_Mass_A As Integer = -1
	Private Ordinal_Achsen_Mass_E As Integer = -1
#End Region

#Region "Datenbank-Spaltenkonvertierung"
	''' <summary>
	''' The reader helpers turn SQL NULL into a neutral value instead of throwing: "" for text, 0
	''' for numbers, False for flags and Date.MinValue for dates. As a result, a caller cannot tell
	''' a NULL apart from a stored empty string, zero or false.
	''' </summary>
	Private Shared Function GetString(ByVal sqldatareader As SQLiteDataReader, ByVal ColumnIndex As Integer) As String
		If sqldatareader.IsDBNull(ColumnIndex) Then
			Return ""
		Else
			Return sqldatareader.GetString(ColumnIndex)
		End If
	End Function

	''' <summary>
	''' The NULL check has to come first because the typed getters fail on NULL. The column is read
	''' as a 32-bit integer.
	''' </summary>
	Private Shared Function GetInteger(ByVal sqldatareader As SQLiteDataReader, ByVal ColumnIndex As Integer) As Integer
		If sqldatareader.IsDBNull(ColumnIndex) Then
			Return 0
		Else
			Return sqldatareader.GetInt32(ColumnIndex)
		End If
	End Function

	Private Shared Function GetDouble(ByVal sqldatareader As SQLiteDataReader, ByVal ColumnIndex As Integer) As Double
		If sqldatareader.IsDBNull(ColumnIndex) Then
			Return 0
		Else
			Return sqldatareader.GetDouble(ColumnIndex)
		End If
	End Function

	Private Shared Function GetBoolean(ByVal sqldatareader As SQLiteDataReader, ByVal ColumnIndex As Integer) As Boolean
		If sqldatareader.IsDBNull(ColumnIndex) Then
			Return False
		Else
			Return sqldatareader.GetBoolean(ColumnIndex)
		End If
	End Function

	''' <summary>
	''' Dates are stored as text, and the trimmed string goes through DateFromString.
	''' setBerechnungsdatei_Übertragungsdatum writes NULL for Date.MinValue, so that value
	''' round-trips: MinValue is stored as NULL and read back here as MinValue.
	''' </summary>
	Private Shared Function GetDatum(ByVal sqldatareader As SQLiteDataReader, ByVal ColumnIndex As Integer) As DateTime
		If sqldatareader.IsDBNull(ColumnIndex) Then
			Return Date.MinValue
		Else
			Return DateFromString(GetString(sqldatareader, ColumnIndex).Trim)
		End If
	End Function
#End Region

	''' <summary>
	''' The passed SQL_Datenbank supplies the default connection and the file name used for the log.
	''' It is kept for the lifetime of the instance.
	''' </summary>
	Public Sub New(ByVal SQL_Datenbank As SQL_Datenbank)
		_SQL = SQL_Datenbank
	End Sub

	''' <summary>
	''' This property is read only when a new log file name is computed, which happens when the
	''' database file name differs from the remembered one. Each read makes sure the log folder
	''' below the temp path exists. If the folder already existed, files last written more than 31
	''' days ago are deleted first: a log untouched for 40 days disappears the next time a different
	''' database is opened, while one written yesterday stays.
	''' </summary>
	Private Shared ReadOnly Property Logpfad() As String
		Get
			Dim Pfad As String = Path.Combine(Path.GetTempPath(), "NorbeTia\Datenbank")
			If Directory.Exists(Pfad) = False Then
				' Verzeichnis anlegen
				Directory.CreateDirectory(Pfad)
			Else
				' alte Logdateien löschen
				Dim Dateiinfo As FileInfo
				For Each datei As String In Directory.GetFiles(Pfad)
					Dateiinfo = New FileInfo(datei)
					' Deletion errors, such as a log held open by another process, are swallowed
					' so that cleanup never stops logging.
					If Dateiinfo.LastWriteTime < Now.AddDays(-31) Then
						Try
							File.Delete(datei)
						Catch ex As Exception
						End Try
					End If
				Next
			End If
			Return Pfad
		End Get
	End Property

	Private _Log_letzter_Datenbankdateiname As String = Nothing ' ist der letzte Name. Wir merken uns den Namen, denn wenn ein neues Projekt geöffnet wird, muss auch eine neue Logdatei erstellt werden.
	Private _Logdateiname As String = Nothing ' enthält den aktuellen Namen der Logdatei.

	''' <summary>
	''' The log file stays open between calls, so each statement is appended without reopening the
	''' file. LogFileStream_Schließen closes it, and a change of database file name closes it and
	''' reopens a new one.
	''' </summary>
	Private _LogFileStream As FileStream = Nothing
	Private _LogStreamWriter As StreamWriter = Nothing
	''' <summary>
	''' Overload for a single statement. The switch is checked here as well, so no list is built
	''' while logging is off.
	''' </summary>
	Private Sub Log(ByVal CommandText As String)
		' Nur, wenn protokolliert werden soll ...
		If INI_Wert_lesen(INIWert.SQL_Log) <> "1" Then Exit Sub
		Dim liste As New List(Of String)
		liste.Add(CommandText)
		Log(liste)
	End Sub

	''' <summary>
	''' Public so the log file can be released from outside. The method returns early only when
	''' logging is off and nothing is open, so a stream opened before logging was switched off is
	''' still closed.
	''' </summary>
	Public Sub LogFileStream_Schließen()
		Try
			' Nur, wenn protokolliert werden soll oder noch eine Logdatei offen ist ...
			If INI_Wert_lesen(INIWert.SQL_Log) <> "1" AndAlso _LogFileStream Is Nothing AndAlso _LogStreamWriter Is Nothing Then Exit Sub

			' The writer wraps the file stream, so it is closed first to flush its buffer. Both
			' fields are set to Nothing so that the next Log call reopens the file. Failures only
			' break into an attached debugger.
			If _LogStreamWriter IsNot Nothing Then
				_LogStreamWriter.Close()
				_LogStreamWriter.Dispose()
				_LogStreamWriter = Nothing
			End If

			If _LogFileStream IsNot Nothing Then
				_LogFileStream.Close()
				_LogFileStream.Dispose()
				_LogFileStream = Nothing
			End If
		Catch ex As Exception
			If Debugger.IsAttached Then Debugger.Break()
		End Try
	End Sub

	''' <summary>
	''' Writes each non-SELECT entry of the list, all with one shared timestamp. The log file name
	''' follows the current database file name and is recomputed only when that name changes.
	''' Entries are dropped silently when logging is off or an error occurs.
	''' </summary>
	Private Sub Log(ByVal CommandText As List(Of String))
		Try
			' Nur, wenn protokolliert werden soll ...
			If INI_Wert_lesen(INIWert.SQL_Log) <> "1" Then Exit Sub

			Dim ZeitStempel As String

			If _SQL IsNot Nothing Then
				' The comparison uses VB string semantics, so Nothing equals "". A changed name
				' closes the previous log file and inserts an opening marker at the front of the
				' caller's list, so the marker is written before the first statement and carries
				' the same timestamp.
				If _Log_letzter_Datenbankdateiname <> _SQL.SQL_Dateiname Then
					' Example: a database file named Projekt.db, whose name does not contain the
					' temp ending, becomes PROJEKT.DB. The extension is then dropped, and the log
					' becomes PROJEKT.dblog in the log folder. Names that differ only by
					' containing the temp ending map to the same log file.
					_Logdateiname = Path.Combine(Logpfad, Path.GetFileNameWithoutExtension(Path.GetFileName(_SQL.SQL_Dateiname).ToUpper.Replace(Globale_Objekte.TempDateiendung.ToUpper, String.Empty)) & ".dblog")
					_Log_letzter_Datenbankdateiname = _SQL.SQL_Dateiname
					LogFileStream_Schließen()
					CommandText.Insert(0, "### Datenbank geöffnet")
				End If
				' Until a database file name different from the remembered one (initially Nothing)
				' has been seen, no log file name exists and nothing is written.
				If _Logdateiname Is Nothing Then Exit Sub

				' Ja, hier absichtlich nicht Using
				If _LogFileStream Is Nothing Then
					' Append keeps earlier entries across sessions, and FileShare.ReadWrite lets
					' other programs read the log while it is held. AutoFlush writes each line
					' immediately, so nothing waits in a buffer if the program ends abruptly.
					_LogFileStream = New FileStream(_Logdateiname, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
					_LogStreamWriter = New StreamWriter(_LogFileStream, Encoding.Default)
					_LogStreamWriter.AutoFlush = True
				End If

				' The format is day.month.year hours:minutes:seconds followed by the milliseconds
				' padded to three digits. For example, millisecond 7 is written as .007.
				ZeitStempel = Now.ToString("dd.MM.yyyy HH:mm:ss") & "." & Now.Millisecond.ToString.PadLeft(3, "0"c) & ": "
				For Each SQLCommand As String In CommandText
					' Nothing entries are skipped. Only statements that begin with the exact
					' uppercase text SELECT are left out, so a lower-case select would still be
					' logged.
					If SQLCommand Is Nothing Then Continue For
					' SELECT-Anfrage nicht protokollieren
					If SQLCommand.StartsWith("SELECT") Then Continue For
					_LogStreamWriter.WriteLine(ZeitStempel & SQLCommand)
				Next
			End If
		Catch ex As Exception
			If Debugger.IsAttached Then Debugger.Break()
		End Try
	End Sub

#Region "Punkte"
	''' <summary>
	''' gibt eine Liste von Punktobjekten zurück
	''' </summary>
	Public Function getPunkte(Optional ByVal Filter As Punktfilter = Nothing, Optional ByVal SQLConnection As SQLiteConnection = Nothing) As List(Of Punkt)
		' If the query or the building fails, this empty list is returned, because the error is
		' caught below and Punkte is only replaced on success.
		Dim Punkte As New List(Of Punkt)
		Dim PunktIDs_Filterbedingungen_erfüllt As Dictionary(Of Integer, Boolean) = Nothing
		Try
			If SQLConnection Is Nothing Then
				SQLConnection = _SQL.SQL_Connection
			End If

			' The LEFT JOINs keep points that have no height or no position, with NULL in the
			' component columns. Each point yields one row per combination of its height and
			' position rows: 2 heights and 3 positions give 6 rows, which BuildPunkte collapses
			' again. ID and ALT exist in all three tables, so component IDs and ALT flags are read
			' through the aliases hoehen_id, lagen_id, hoehen_alt and lagen_alt.
			Using cmd As New SQLiteCommand("SELECT PUNKTE.*, HOEHEN.*, LAGEN.* , HOEHEN.ID AS hoehen_id, LAGEN.ID AS lagen_id , hoehen.alt as hoehen_alt, lagen.alt as lagen_alt FROM PUNKTE LEFT JOIN hoehen on punkte.id = hoehen.PUNKT_ID LEFT JOIN lagen on punkte.id = lagen.PUNKT_ID ", SQLConnection)
				If Filter IsNot Nothing Then
					' Only point-level conditions (PNR, SY, OA, ABM) go into the WHERE clause.
					' Component conditions are turned into a set of point IDs, which BuildPunkte
					' uses to drop whole points. The components of the points that are kept are
					' not filtered by the SQL.
					cmd.CommandText += " " & BuildFilterString_Punkt(Filter)
					' Punktfilter, die sich auf Lage- bzw. Höhenkomponenten des Punktes beziehen, müssen hier anders angegangen werden als die 
					' anderen, denn wenn sich ein Anwender z.B. Punkte 30.000 - 40.000 anzeigen lässt, möchte er auch nur Lage- bzw. Höhenkomponenten 
					' sehen, die ebenfalls innerhalb dieser Grenzen liegen, selbst wenn es x Lagen- oder Höhenkomponenten da gibt mit den Punktnummern
					' 120.000 - 150.000.
					PunktIDs_Filterbedingungen_erfüllt = Filter_Punktliste_Filterbedingungen_erfüllt(Filter)
				End If
				' Casting to NUMERIC sorts "9" before "10". BuildPunkte groups consecutive rows
				' that share the same point ID.
				cmd.CommandText += " ORDER BY CAST(PUNKTE.PNR AS NUMERIC)"
				Log(cmd.CommandText)
				Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
					Punkte = BuildPunkte(sqldatareader, PunktIDs_Filterbedingungen_erfüllt)
				End Using
			End Using
		Catch ex As Exception
			' The error is shown to the user instead of being rethrown, so callers receive an
			' empty list on failure.
			Fehlerdialog(ex, "Fehler beim Laden der Punktdaten (Datenbank)!")
		End Try
		' The ID set is only needed while the points are being built.
		If PunktIDs_Filterbedingungen_erfüllt IsNot Nothing Then
			PunktIDs_Filterbedingungen_erfüllt.Clear()
		End If

		Return Punkte
	End Function

	''' <summary>
	''' Expects the column layout of the joined query in getPunkte. The reader is advanced here.
	''' Each change of the point ID starts a new Punkt and adds the previous one to the list. An
	''' optional ID set restricts which points are kept: a point whose ID is missing from the set is
	''' skipped together with all its rows.
	''' </summary>
	Public Function BuildPunkte(ByRef sqldatareader As SQLiteDataReader, Optional ByVal PunktIDs_Filterbedingungen_erfüllt As Dictionary(Of Integer, Boolean) = Nothing) As List(Of Punkt)
		Dim PunktListe As New List(Of Punkt)

		Dim Punkt_ID As Integer = -1
		Dim Punkt As Punkt = Nothing
		If sqldatareader.Read Then
			' Ordinal_ID is set back to -1 at the end and before a rethrow, so this block runs on
			' every call that reaches a first row. It also overwrites the Lage and Höhe ordinals
			' that BuildLagen and BuildHöhen resolved against the plain table columns.
			If Ordinal_ID = -1 Then

				' The point's own ID is looked up by its plain name in a result that contains ID
				' more than once. The component IDs use the aliases so they stay unambiguous.
				Ordinal_ID = sqldatareader.GetOrdinal("ID")

				' tblPunkt
				Ordinal_PNR = sqldatareader.GetOrdinal("PNR")
				Ordinal_SY = sqldatareader.GetOrdinal("SY")
				Ordinal_OA = sqldatareader.GetOrdinal("OA")
				Ordinal_ABM = sqldatareader.GetOrdinal("ABM")

				' tblLage
				Ordinal_Lage_ID = sqldatareader.GetOrdinal("lagen_id")
				' PUNKT_ID exists in both joined component tables, so both fields receive the same
				' ordinal here. BuildPunkte does not read them; it assigns Punkt_ID from the point
				' instead.
				Ordinal_Lage_PUNKT_ID = sqldatareader.GetOrdinal("PUNKT_ID")
				Ordinal_Lage_LST = sqldatareader.GetOrdinal("LST")
				Ordinal_Lage_GST = sqldatareader.GetOrdinal("GST")
				Ordinal_Lage_KST = sqldatareader.GetOrdinal("KST")
				Ordinal_Lage_DES = sqldatareader.GetOrdinal("DES")
				Ordinal_Lage_Y = sqldatareader.GetOrdinal("Y")
				Ordinal_Lage_X = sqldatareader.GetOrdinal("X")
				Ordinal_Lage_ALT = sqldatareader.GetOrdinal("lagen_alt")

				' tblHöhe
				Ordinal_Höhe_ID = sqldatareader.GetOrdinal("hoehen_id")
				Ordinal_Höhe_PUNKT_ID = sqldatareader.GetOrdinal("PUNKT_ID")
				Ordinal_Höhe_HST = sqldatareader.GetOrdinal("HST")
				Ordinal_Höhe_Z = sqldatareader.GetOrdinal("Z")
				Ordinal_Höhe_ALT = sqldatareader.GetOrdinal("hoehen_alt")
			End If

			Do
				Try
					' Example: rows with IDs 5, 5, 5, 8. The first row builds point 5, and the
					' next two add components to it. When the first row of 8 arrives, point 5 is
					' added to the list. Point 8 is added after the loop.
					Dim ID As Integer = GetInteger(sqldatareader, Ordinal_ID)
					If Punkt_ID <> ID Then
						Punkt_ID = ID
						If Punkt IsNot Nothing Then
							' Punkt in die Liste legen, bevor der nächste Punkt gebaut wird.
							PunktListe.Add(Punkt)
						End If

						' Continue Do jumps to the loop condition and reads the next row. Punkt_ID
						' already holds the skipped ID, so the point's further rows do not start a
						' new point and are dropped by the Nothing check below.
						If PunktIDs_Filterbedingungen_erfüllt IsNot Nothing AndAlso PunktIDs_Filterbedingungen_erfüllt.ContainsKey(ID) = False Then
							' Die Lage- und/oder Höhenkomponente des aktuellen Punkts entspricht nicht den Filterbedingungen.
							Punkt = Nothing
							Continue Do
						End If
						Punkt = New Punkt
						With Punkt
							.Lagen.Clear()
							.ID = ID
							.Punktnummer = GetString(sqldatareader, Ordinal_PNR)
							.Symbolcode = GetString(sqldatareader, Ordinal_SY)
							.ALKIS_Objektart = GetString(sqldatareader, Ordinal_OA)
							.ALKIS_Abmarkung = GetString(sqldatareader, Ordinal_ABM)
						End With
					End If

					If Punkt Is Nothing Then Continue Do
					' A NULL height ID means the LEFT JOIN found no height for this point.
					If sqldatareader.IsDBNull(Ordinal_Höhe_ID) = False Then
						Dim Höhe_ID As Integer = GetInteger(sqldatareader, Ordinal_Höhe_ID)
						Dim Höhe_bereits_vorhanden As Boolean = False
						' The join repeats every height once per position row, so the height's ID
						' is first searched among the heights already attached. A point with h
						' heights and p positions arrives as h×p rows but keeps only its h
						' heights.
						For i As Integer = 0 To (Punkt.Höhen.Count - 1)
							If Punkt.Höhen(i).ID = Höhe_ID Then
								Höhe_bereits_vorhanden = True
								Exit For
							End If
						Next
						If Höhe_bereits_vorhanden = False Then
							Dim Höhe As New Höhe With {
								.ID = Höhe_ID,
								.Punkt_ID = Punkt_ID,
								.Höhenstatus = GetString(sqldatareader, Ordinal_Höhe_HST),
								.ci = GetDouble(sqldatareader, Ordinal_Höhe_Z),
								.ist_Alt_Höhe = GetBoolean(sqldatareader, Ordinal_Höhe_ALT)
							}
							Punkt.Höhen.Add(Höhe)
						End If
					End If

					' Same de-duplication for positions, which repeat once per height row.
					If sqldatareader.IsDBNull(Ordinal_Lage_ID) = False Then
						Dim Lage_ID As Integer = GetInteger(sqldatareader, Ordinal_Lage_ID)
						Dim Lage_bereits_vorhanden As Boolean = False
						For i As Integer = 0 To (Punkt.Lagen.Count - 1)
							If Punkt.Lagen(i).ID = Lage_ID Then
								Lage_bereits_vorhanden = True
								Exit For
							End If
						Next
						If Lage_bereits_vorhanden = False Then
							Dim Lage As New Lage With {
								.ID = Lage_ID,
								.Punkt_ID = Punkt_ID,
								.Lagestatus = GetString(sqldatareader, Ordinal_Lage_LST),
								.ALKIS_Genauigkeitsstufe = GetString(sqldatareader, Ordinal_Lage_GST),
								.ALKIS_Koordinatenstatus = GetString(sqldatareader, Ordinal_Lage_KST),
								.ALKIS_Description = GetString(sqldatareader, Ordinal_Lage_DES),
								.Y = GetDouble(sqldatareader, Ordinal_Lage_Y),
								.X = GetDouble(sqldatareader, Ordinal_Lage_X),
								.ist_Alt_Lage = GetBoolean(sqldatareader, Ordinal_Lage_ALT)
							}
							Punkt.Lagen.Add(Lage)
						End If
					End If
				Catch ex As Exception
					' With a debugger attached, the error only breaks, and the loop continues with
					' the next row; the faulty row's remaining components are left out. Otherwise
					' the three sentinels are reset, so the next call re-resolves its ordinals,
					' and the error is rethrown to getPunkte, which shows it.
					If Debugger.IsAttached Then
						Debugger.Break()
					Else
						Ordinal_ID = -1
						Ordinal_Lage_ID = -1
						Ordinal_Höhe_ID = -1
						Throw
					End If
				End Try
			Loop While sqldatareader.Read
		End If
		' Letzten Punkt in die Liste legen.
		If Punkt IsNot Nothing Then
			' The last point never meets a following row with a new ID, so it is added here. It is
			' again added only if it passes the ID set.
			If PunktIDs_Filterbedingungen_erfüllt IsNot Nothing Then
				If PunktIDs_Filterbedingungen_erfüllt.ContainsKey(Punkt.ID) = True Then
					PunktListe.Add(Punkt)
				End If
			Else
				PunktListe.Add(Punkt)
			End If
		End If


		' Resetting the sentinels forces re-resolution. Ordinal_ID is reset for the next
		' BuildPunkte call. Ordinal_Lage_ID and Ordinal_Höhe_ID are reset so that BuildLagen and
		' BuildHöhen look up the plain ID and ALT columns instead of the aliases resolved here.
		Ordinal_ID = -1

		Ordinal_Lage_ID = -1
		Ordinal_Höhe_ID = -1

		Return PunktListe
	End Function

	''' <summary>
	''' Returns either "" or a clause that starts with " WHERE " and joins its conditions with AND.
	''' Every quoted literal has its apostrophes doubled before it is placed in quotes.
	''' </summary>
	Private Shared Function BuildFilterString_Punkt(ByVal Filter As Punktfilter) As String
		Dim SQLSTring As String = ""

		' Without an upper bound, the lower value is treated as a single point number to search
		' for.
		If Filter.PNR_bis = "" Then
			' nur PNR von
			If Filter.PNR_von <> "" Then
				Dim PNR As String = Filter.PNR_von.Trim.Replace("'", "''")
				If Filter.genaue_Entsprechung Then
					' Exact mode matches the number itself or the number followed by a dot and any
					' suffix. For example, 100 matches 100 and 100.2, but not 1000 or 2100.
					Filterbedingung_hinzu(SQLSTring, "(PNR = '" & PNR & "' OR PNR LIKE '" & PNR & ".%')")
				Else
					' "Versteckte" LIKE-Operatoren entfernen 
					PNR = PNR.Replace("%", "")
					' Non-exact mode matches numbers that end with the value, with or without a
					' dot suffix. For example, 100 matches 100, 2100, 100.2 and 2100.3, but not
					' 1001. Percent signs in the input are removed first, so they cannot widen the
					' pattern.
					Filterbedingung_hinzu(SQLSTring, "(PNR LIKE('%" & PNR & "') OR PNR LIKE('%" & PNR & ".%'))")
				End If
			End If
		Else
			' PNR von und bis
			Dim from As String = Filter.PNR_von.Trim.Replace("%", "")
			' A range is applied only when both bounds are numeric after stripping percent signs.
			' The bounds are then inserted unquoted into numeric comparisons: 30000 and 40000
			' select PNR from 30000 to 40000 inclusive. If either bound is empty or not numeric,
			' no PNR condition is added at all.
			Dim bis As String = Filter.PNR_bis.Trim.Replace("%", "")
			If IsNumeric(from) AndAlso IsNumeric(bis) Then
				Filterbedingung_hinzu(SQLSTring, "CAST(PNR AS NUMERIC) >= " & from)
				Filterbedingung_hinzu(SQLSTring, "CAST(PNR AS NUMERIC) <= " & bis)
			End If
		End If

		' In non-exact mode, a given symbol code becomes a contains match by wrapping it in
		' percent signs, so AB becomes %AB%. In exact mode the condition is added even for an
		' empty value, which then matches only points whose SY is empty or NULL. Exact mode with
		' empty fields therefore narrows the result instead of matching everything.
		If Filter.SY <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim SY As String = Filter.SY
			If Filter.genaue_Entsprechung = False Then
				If Not SY.Trim.StartsWith("%") Then SY = "%" & SY
				If Not SY.Trim.EndsWith("%") Then SY = SY & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso SY = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(SY = '' OR SY IS NULL)")
			Else
				' SQLite's LIKE compares ASCII letters without regard to case, so even exact mode
				' matches ab and AB alike.
				Filterbedingung_hinzu(SQLSTring, "SY LIKE('" & Replace(SY, "'", "''") & "')")
			End If
		End If

		' OA follows the same rules as SY.
		If Filter.OA <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim OA As String = Filter.OA
			If Filter.genaue_Entsprechung = False Then
				If Not OA.Trim.StartsWith("%") Then OA = "%" & OA
				If Not OA.Trim.EndsWith("%") Then OA = OA & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso OA = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(OA = '' OR OA IS NULL)")
			Else
				Filterbedingung_hinzu(SQLSTring, "OA LIKE('" & Replace(OA, "'", "''") & "')")
			End If
		End If

		' ABM follows the same rules as SY.
		If Filter.ABM <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim ABM As String = Filter.ABM
			If Filter.genaue_Entsprechung = False Then
				If Not ABM.Trim.StartsWith("%") Then ABM = "%" & ABM
				If Not ABM.Trim.EndsWith("%") Then ABM = ABM & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso ABM = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(ABM = '' OR ABM IS NULL)")
			Else
				Filterbedingung_hinzu(SQLSTring, "ABM LIKE('" & Replace(ABM, "'", "''") & "')")
			End If
		End If

		Return SQLSTring
	End Function

	''' <summary>
	''' Builds the position conditions for the LAGEN table, in the same clause format as
	''' BuildFilterString_Punkt.
	''' </summary>
	Private Shared Function BuildFilterString_Lage(ByVal Filter As Punktfilter) As String
		Dim SQLSTring As String = ""

		' Unlike the other fields, LST is filtered only when a value is given, even in exact mode.
		If Filter.LST <> "" Then
			Dim LST As String = Filter.LST
			If Filter.genaue_Entsprechung = False Then
				If Not LST.Trim.StartsWith("%") Then LST = "%" & LST
				If Not LST.Trim.EndsWith("%") Then LST = LST & "%"
			End If
			Filterbedingung_hinzu(SQLSTring, "LST LIKE('" & Replace(LST, "'", "''") & "')")
		End If

		' GST, KST and DES follow the SY rules: a contains match in non-exact mode, and an
		' empty-or-NULL match for an empty value in exact mode.
		If Filter.GST <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim GST As String = Filter.GST
			If Filter.genaue_Entsprechung = False Then
				If Not GST.Trim.StartsWith("%") Then GST = "%" & GST
				If Not GST.Trim.EndsWith("%") Then GST = GST & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso GST = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(GST = '' OR GST IS NULL)")
			Else
				Filterbedingung_hinzu(SQLSTring, "GST LIKE('" & Replace(GST, "'", "''") & "')")
			End If
		End If

		If Filter.KST <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim KST As String = Filter.KST
			If Filter.genaue_Entsprechung = False Then
				If Not KST.Trim.StartsWith("%") Then KST = "%" & KST
				If Not KST.Trim.EndsWith("%") Then KST = KST & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso KST = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(KST = '' OR KST IS NULL)")
			Else
				Filterbedingung_hinzu(SQLSTring, "KST LIKE('" & Replace(KST, "'", "''") & "')")
			End If
		End If

		If Filter.DES <> "" OrElse Filter.genaue_Entsprechung = True Then
			Dim DES As String = Filter.DES
			If Filter.genaue_Entsprechung = False Then
				If Not DES.Trim.StartsWith("%") Then DES = "%" & DES
				If Not DES.Trim.EndsWith("%") Then DES = DES & "%"
			End If
			If Filter.genaue_Entsprechung AndAlso DES = String.Empty Then
				Filterbedingung_hinzu(SQLSTring, "(DES = '' OR DES IS NULL)")
			Else
				Filterbedingung_hinzu(SQLSTring, "DES LIKE('" & Replace(DES, "'", "''") & "')")
			End If
		End If

		' Restricts positions to the project's current status and its optional statuses. For
		' example, a current status A with optional status B yields (LST = 'A' OR LST = 'B'). The
		' parentheses keep the OR from escaping the AND chain.
		If Filter.nur_aktuelle_LSTs Then
			Dim LST As String = "LST = '" & Replace(Parameter.LST, "'", "''") & "'"
			If Parameter.optionale_LSTs_als_Liste.Count > 0 Then
				For i As Integer = 0 To Parameter.optionale_LSTs_als_Liste.Count - 1
					LST += " OR LST = '" & Replace(Parameter.optionale_LSTs_als_Liste(i), "'", "''") & "'"
				Next
			End If
			Filterbedingung_hinzu(SQLSTring, "(" & LST & ")")
		End If

		Return SQLSTring
	End Function

	''' <summary>
	''' Heights have only the HST field, and like LST it is filtered only when a value is given.
	''' </summary>
	Private Shared Function BuildFilterString_Höhe(ByVal Filter As Punktfilter) As String
		Dim SQLSTring As String = ""

		If Filter.HST <> "" Then
			Dim HST As String = Filter.HST
			If Filter.genaue_Entsprechung = False Then
				If Not HST.Trim.StartsWith("%") Then HST = "%" & HST
				If Not HST.Trim.EndsWith("%") Then HST = HST & "%"
			End If
			Filterbedingung_hinzu(SQLSTring, "HST LIKE('" & Replace(HST, "'", "''") & "')")
		End If

		Return SQLSTring
	End Function

	''' <summary>
	''' The first condition opens the clause, and each further one is appended with AND: "" becomes
	''' " WHERE a", then " WHERE a AND b". Each filter builder starts from "", so each result can
	''' head its own query.
	''' </summary>
	Private Shared Sub Filterbedingung_hinzu(ByRef SQL As String, ByVal Bedingung As String)
		If SQL.Length = 0 Then
			SQL &= " WHERE "
		Else
			SQL &= " AND "
		End If
		SQL &= Bedingung
	End Sub

	''' <summary>
	''' Returns the IDs of points that have at least one position row matching the position filter
	''' and at least one height row matching the height filter. A side without conditions
	''' contributes every point ID. Example: positions match {1, 2, 3}, there are no height
	''' conditions, and all points are {1..5}; the result is {1, 2, 3}. A point without any position
	''' row is excluded whenever position conditions exist.
	''' </summary>
	Private Function Filter_Punktliste_Filterbedingungen_erfüllt(ByVal Filter As Punktfilter) As Dictionary(Of Integer, Boolean)
		Dim Ergebnis As New Dictionary(Of Integer, Boolean)
		Dim Lagen_LIKE_Bedingung_erfüllt_ID As New Dictionary(Of Integer, Boolean)
		Dim Höhen_LIKE_Bedingung_erfüllt_ID As New Dictionary(Of Integer, Boolean)

		' LIKE-Bedingungen suchen
		Dim SQL_Statement_Lage As String = BuildFilterString_Lage(Filter)
		Dim SQL_Statement_Höhe As String = BuildFilterString_Höhe(Filter)
		Dim ID As Integer
		' Bei Lage
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Both queries run on _SQL.SQL_Connection, even when getPunkte was given a different
			' connection. They also run before the check below for an empty filter.
			If SQL_Statement_Lage <> "" Then
				cmd.CommandText = "SELECT DISTINCT(PUNKT_ID) FROM LAGEN " & SQL_Statement_Lage
			Else
				cmd.CommandText = "SELECT DISTINCT(ID) FROM PUNKTE"
			End If
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Do While sqldatareader.Read
					' DISTINCT keeps Add from meeting a duplicate key. A NULL PUNKT_ID would be
					' read as 0.
					ID = GetInteger(sqldatareader, 0)
					Lagen_LIKE_Bedingung_erfüllt_ID.Add(ID, True)
				Loop
			End Using
		End Using
		' Bei Höhe
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			If SQL_Statement_Höhe <> "" Then
				cmd.CommandText = "SELECT DISTINCT(PUNKT_ID) FROM HOEHEN " & SQL_Statement_Höhe
			Else
				cmd.CommandText = "SELECT DISTINCT(ID) FROM PUNKTE"
			End If
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Do While sqldatareader.Read
					ID = GetInteger(sqldatareader, 0)
					Höhen_LIKE_Bedingung_erfüllt_ID.Add(ID, True)
				Loop
			End Using
		End Using

		' Returning Nothing instead of an empty set matters: an empty set would drop every point,
		' while Nothing drops none.
		If SQL_Statement_Lage = "" AndAlso SQL_Statement_Höhe = "" Then
			' Keine LIKE-Bedingung vorhanden
			Return Nothing
		End If

		' Schnittmenge bilden
		For Each Eintrag As KeyValuePair(Of Integer, Boolean) In Lagen_LIKE_Bedingung_erfüllt_ID
			' Intersection: a point is kept only if it appears in both ID sets.
			If Höhen_LIKE_Bedingung_erfüllt_ID.ContainsKey(Eintrag.Key) Then
				Ergebnis.Add(Eintrag.Key, True)
			End If
		Next

		Lagen_LIKE_Bedingung_erfüllt_ID.Clear()
		Höhen_LIKE_Bedingung_erfüllt_ID.Clear()
		Return Ergebnis
	End Function
#End Region

#Region "Lagen"
	''' <summary>
	''' gibt eine Liste von Lageobjekten zurück.
	''' </summary>
	''' <param name="Punkt_ID">eindeutige Punkt-ID</param>
	Public Function getLagen(Optional ByVal Punkt_ID As Integer = -1) As List(Of Lage)
		' Without a point ID, all positions are returned in table order. With a point ID, old
		' positions (ALT = 1) come before current ones (ALT = 0), because ALT is sorted in
		' descending order.
		Using cmd As New SQLiteCommand("SELECT * FROM LAGEN " & If(Punkt_ID = -1, "", "WHERE PUNKT_ID = " & Punkt_ID & " ORDER BY ALT DESC"), _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildLagen(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Baut eine Liste von Lagen aus einer sqldatareader-Liste auf
	''' </summary>
	Public Function BuildLagen(ByVal sqldatareader As SQLiteDataReader) As List(Of Lage)
		' Expects the plain LAGEN columns. Ordinals are re-resolved whenever Ordinal_Lage_ID is
		' -1, which BuildPunkte sets after each run. One object is built per row, with no
		' de-duplication.
		Dim LageListe As New List(Of Lage)
		If sqldatareader.Read Then
			If Ordinal_Lage_ID = -1 Then
				Ordinal_Lage_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Lage_PUNKT_ID = sqldatareader.GetOrdinal("PUNKT_ID")
				Ordinal_Lage_LST = sqldatareader.GetOrdinal("LST")
				Ordinal_Lage_GST = sqldatareader.GetOrdinal("GST")
				Ordinal_Lage_KST = sqldatareader.GetOrdinal("KST")
				Ordinal_Lage_DES = sqldatareader.GetOrdinal("DES")
				Ordinal_Lage_Y = sqldatareader.GetOrdinal("Y")
				Ordinal_Lage_X = sqldatareader.GetOrdinal("X")
				Ordinal_Lage_ALT = sqldatareader.GetOrdinal("ALT")
			End If

			Do
				LageListe.Add(New Lage With {
					.ID = GetInteger(sqldatareader, Ordinal_Lage_ID),
					.Punkt_ID = GetInteger(sqldatareader, Ordinal_Lage_PUNKT_ID),
					.Lagestatus = GetString(sqldatareader, Ordinal_Lage_LST),
					.ALKIS_Genauigkeitsstufe = GetString(sqldatareader, Ordinal_Lage_GST),
					.ALKIS_Koordinatenstatus = GetString(sqldatareader, Ordinal_Lage_KST),
					.ALKIS_Description = GetString(sqldatareader, Ordinal_Lage_DES),
					.Y = GetDouble(sqldatareader, Ordinal_Lage_Y),
					.X = GetDouble(sqldatareader, Ordinal_Lage_X),
					.ist_Alt_Lage = GetBoolean(sqldatareader, Ordinal_Lage_ALT)
				})
			Loop While sqldatareader.Read
		End If

		Return LageListe
	End Function
#End Region

#Region "Höhen"
	''' <summary>
	''' gibt eine Liste von Höhenobjekten zurück.
	''' </summary>
	''' <param name="Punkt_ID">eindeutige Punkt-ID</param>
	Public Function getHöhen(Optional ByVal Punkt_ID As Integer = -1) As List(Of Höhe)
		' Same ordering rule as getLagen: when a point ID is given, heights flagged as old come
		' first.
		Using cmd As New SQLiteCommand("SELECT * FROM HOEHEN " & If(Punkt_ID = -1, "", "WHERE PUNKT_ID = " & Punkt_ID & " ORDER BY ALT DESC"), _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildHöhen(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Baut eine Liste von Höhen aus einer sqldatareader-Liste auf
	''' </summary>
	Public Function BuildHöhen(ByVal sqldatareader As SQLiteDataReader) As List(Of Höhe)
		' Same ordinal caching as BuildLagen, keyed on Ordinal_Höhe_ID. BuildPunkte resets that
		' sentinel after it has used the alias columns.
		Dim HöhenListe As New List(Of Höhe)
		If sqldatareader.Read Then
			If Ordinal_Höhe_ID = -1 Then
				Ordinal_Höhe_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Höhe_PUNKT_ID = sqldatareader.GetOrdinal("PUNKT_ID")
				Ordinal_Höhe_HST = sqldatareader.GetOrdinal("HST")
				Ordinal_Höhe_Z = sqldatareader.GetOrdinal("Z")
				Ordinal_Höhe_ALT = sqldatareader.GetOrdinal("ALT")
			End If

			Do
				HöhenListe.Add(New Höhe With {
					.ID = GetInteger(sqldatareader, Ordinal_Höhe_ID),
					.Punkt_ID = GetInteger(sqldatareader, Ordinal_Höhe_PUNKT_ID),
					.Höhenstatus = GetString(sqldatareader, Ordinal_Höhe_HST),
					.ci = GetDouble(sqldatareader, Ordinal_Höhe_Z),
					.ist_Alt_Höhe = GetBoolean(sqldatareader, Ordinal_Höhe_ALT)
				})
			Loop While sqldatareader.Read
		End If

		Return HöhenListe
	End Function
#End Region

#Region "Parameter"
	''' <summary>
	''' gibt einen Parameterwert zurück
	''' </summary>
	''' <param name="Bezeichnung">Bezeichnung des Parameters</param>
	''' <param name="Defaultwert">Defaultwert, falls Parameter nicht in der Datenbank vorhanden ist.</param>
	Public Function getParameter(ByVal Bezeichnung As String, Optional ByVal Defaultwert As String = "") As String
		' Without an open connection, the default is returned without touching the database.
		If _SQL.SQL_Connection Is Nothing Then Return Defaultwert
		' The requested name is trimmed and compared case-insensitively with the stored names.
		' setParameter stores names in that lowercased, trimmed form.
		Using cmd As New SQLiteCommand("SELECT WERT FROM PARAMETER WHERE LOWER(BEZ) = '" & Replace(Bezeichnung.ToLower.Trim, "'", "''") & "'", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Dim Wert = cmd.ExecuteScalar
			' ExecuteScalar returns Nothing when no row matches, and only then is the default
			' used. A row that is found returns its stored value, even if that value is empty.
			If Wert Is Nothing Then
				Return Defaultwert
			Else
				Return CStr(Wert)
			End If
		End Using
	End Function
#End Region

#Region "Berechnungen"
	''' <summary>
	''' gibt eine Liste von Berechnungsobjekten zurück.
	''' </summary>
	Public Function getBerechnungen(Optional ByVal Messstapelindex As String = "") As List(Of Berechnung)
		' Soft-deleted rows are excluded. NOT applies to the whole expression GELOESCHT=1, so a
		' row whose GELOESCHT is NULL yields NULL and is excluded as well. Rows must therefore
		' hold 0 to be visible, and the delete routines likewise only touch rows with GELOESCHT=0.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			If Messstapelindex.Trim = "" Then
				cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1)"
			Else
				' The file index is lowercased and trimmed before the comparison. An empty or
				' blank index returns the calculations of all files.
				cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE LOWER(DATEI) = '" & Replace(Messstapelindex.ToLower.Trim, "'", "''") & "' AND (NOT GELOESCHT=1)"
			End If
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungen(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Collects the most recent distinct remarks from the step values, newest step first. A remark
	''' is stored inside WERTE as BEM= followed by the text and the separator |-|, so the LIKE
	''' patterns keep only steps with a non-empty remark.
	''' </summary>
	Public Function getBemerkungen(Optional ByVal max_Anzahl As Integer = 10) As List(Of String)
		Dim Bemerkungsliste As New List(Of String)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.CommandText = "SELECT WERTE FROM BERECHNUNGSSCHRITTE WHERE WERTE LIKE('%BEM=%') AND NOT WERTE LIKE('%BEM=|-|%') AND (NOT GELOESCHT=1) ORDER BY ID DESC"
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					Dim Werte As String
					Dim Startposition_Bemerkung As Integer
					Dim Bemerkung As String
					Dim bemerkung_bereits_vorhanden As Boolean
					Do
						Werte = GetString(sqldatareader, 0)
						' Example: WERTE ...|-|BEM= Zaun |-|... yields the text between BEM= and
						' the next |-|, trimmed to Zaun. Every matching row must contain |-| after
						' BEM=; otherwise the length becomes negative and Substring throws.
						Startposition_Bemerkung = Werte.IndexOf("BEM=") + 4
						Bemerkung = Werte.Substring(Startposition_Bemerkung, Werte.IndexOf("|-|", Startposition_Bemerkung) - Startposition_Bemerkung).Trim
						' Prüfen, ob die Bemerkung bereits in der Liste ist
						bemerkung_bereits_vorhanden = False
						' Duplicates are detected case-insensitively, and the first (newest)
						' spelling is the one kept.
						For i As Integer = 0 To (Bemerkungsliste.Count - 1)
							If Bemerkungsliste(i).ToLower = Bemerkung.ToLower Then
								bemerkung_bereits_vorhanden = True
								Exit For
							End If
						Next
						' The limit counts distinct remarks only. With max_Anzahl at 0 or below,
						' the count never equals the limit after an Add, so every distinct remark
						' is returned.
						If bemerkung_bereits_vorhanden = False Then
							Bemerkungsliste.Add(Bemerkung)
							' Jetzt könnten wir vorher aufhören, wenn wir 10 Bemerkungen haben - normalerweise. Wenn aber manche Bemerkungen
							' doppelt vorhanden sind, nehmen wir solange neue hinzu, bis wir wirklich 10 neue unterschiedliche Bemerkungen haben.
							If Bemerkungsliste.Count = max_Anzahl Then Exit Do
						End If
					Loop While sqldatareader.Read
				End If
			End Using
		End Using
		Return Bemerkungsliste
	End Function

	''' <summary>
	''' gibt eine Liste von Berechnungsobjekten zurück, die für die automatisierte Auswertung relevant sind.
	''' </summary>
	Public Function getBerechnungen_für_AUTOGRAF_Auswertung(Optional ByVal Messstapelindex As String = "") As List(Of Berechnung)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Loads only calculations with these two type codes that are active and not deleted.
			' BuildBerechnungen then moves the file start and GPS calculations to the front.
			Dim SQLstring As String = " TYP IN(" & CStr(104) & "," & CStr(103) & ")"
			If Messstapelindex.Trim = "" Then
				cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE" & SQLstring
			Else
				cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE LOWER(DATEI) = '" & Replace(Messstapelindex.ToLower.Trim, "'", "''") & "' AND" & SQLstring
			End If
			' nur die Berechnungen mit aktiviertem Auswertungshäkchen (AKTIV) laden. Das sind normalerweise die gelben Häkchen.
			' Nur wenn eine Neuauswertung initiiert wird, werden auch alle anderen Berechnungen geladen, die bereits ausgewertet wurden (also die grünen Häkchen haben).
			cmd.CommandText += " AND AKTIV = 1 AND (NOT GELOESCHT=1)"
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungen(sqldatareader)
			End Using
		End Using
	End Function

	Public Function getBerechnungsschritte_für_AUTOGRAF_Auswertung(ByVal Berechnung_ID As Integer) As List(Of Berechnungsschritt)
		' Keeps the steps whose WERTE contain at least one of three property keys followed by =,
		' that is, steps carrying a symbol code, a remark or line captures. String_zu_Eigenschaft
		' supplies the text of each key.
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGSSCHRITTE WHERE (NOT GELOESCHT=1) AND BERECHNUNG_ID = " & Berechnung_ID & " AND (WERTE LIKE '%" & Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode) & "=%' OR WERTE LIKE '%" & Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung) & "=%' OR WERTE LIKE '%" & Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen) & "=%')", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungsschritte(sqldatareader)
			End Using
		End Using
	End Function

	Public Function getBerechnungsschritte_mit_Fotos() As List(Of Berechnungsschritt)
		' Searches every calculation, not just one, for steps that carry a photo file name key.
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGSSCHRITTE WHERE (NOT GELOESCHT=1)  AND (WERTE LIKE '%" & Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Foto_Dateiname) & "=%')", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungsschritte(sqldatareader)
			End Using
		End Using
	End Function

	Public Function getBerechnungsschritte_zu_PNR(ByVal PNR As String) As List(Of Berechnungsschritt)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' The trailing |-| anchors the point number: P1=100|-| matches point 100 but not 1000.
			' The leading % lets P1 appear anywhere in the value string.
			cmd.CommandText = "SELECT * FROM BERECHNUNGSSCHRITTE WHERE WERTE LIKE('%P1=" & Replace(PNR, "'", "''") & "|-|%') AND (NOT GELOESCHT=1)"
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungsschritte(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Returns the non-deleted calculation with this ID, or Nothing when it is missing or
	''' soft-deleted.
	''' </summary>
	Public Function getBerechnung(ByVal Berechnung_ID As Integer) As Berechnung
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGEN WHERE ID = " & Berechnung_ID & " AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Dim Berechnungen As List(Of Berechnung)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Berechnungen = BuildBerechnungen(sqldatareader)
			End Using
			If Berechnungen.Count > 0 Then
				Return Berechnungen(0)
			Else
				Return Nothing
			End If
		End Using
	End Function

	''' <summary>
	''' Ordinals are resolved once per instance and never reset, so every caller must select all
	''' BERECHNUNGEN columns. All callers shown use SELECT *.
	''' </summary>
	Public Function BuildBerechnungen(ByVal sqldatareader As SQLiteDataReader) As List(Of Berechnung)
		Dim BerechnungenListe As New List(Of Berechnung)
		Dim GPS_erfassen_dabei As Boolean ' Wird später benötigt.
		If sqldatareader.Read Then
			If Ordinal_Berechnungen_ID = -1 Then
				Ordinal_Berechnungen_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Berechnungen_Datei = sqldatareader.GetOrdinal("DATEI")
				Ordinal_Berechnungen_Typ = sqldatareader.GetOrdinal("TYP")
				Ordinal_Berechnungen_Datum = sqldatareader.GetOrdinal("DATUM")
				Ordinal_Berechnungen_Aktiv = sqldatareader.GetOrdinal("AKTIV")
				Ordinal_Berechnungen_Info = sqldatareader.GetOrdinal("INFO")
				Ordinal_Berechnungen_Bemerkung = sqldatareader.GetOrdinal("BEMERKUNG")
			End If

			Do
				Dim Berechnung As New Berechnung()
				Berechnung.ID = GetInteger(sqldatareader, Ordinal_Berechnungen_ID)
				Berechnung.Datei = GetString(sqldatareader, Ordinal_Berechnungen_Datei)
				Berechnung.Typ = CType(GetInteger(sqldatareader, Ordinal_Berechnungen_Typ), Berechnung.Typdefinitionen)
				' DATUM is parsed with Convert.ToDateTime under the current culture. setBerechnung
				' stores it as yyyy-MM-dd HH:mm:ss.
				Berechnung.Datum = Convert.ToDateTime(GetString(sqldatareader, Ordinal_Berechnungen_Datum))
				' Any non-zero AKTIV or INFO value counts as True. NULL reads as 0 and therefore
				' as False.
				Berechnung.Aktiv = If(GetInteger(sqldatareader, Ordinal_Berechnungen_Aktiv) = 0, False, True)
				Berechnung.Info_Ausgeben = If(GetInteger(sqldatareader, Ordinal_Berechnungen_Info) = 0, False, True)
				Berechnung.Bemerkung = GetString(sqldatareader, Ordinal_Berechnungen_Bemerkung)
				BerechnungenListe.Add(Berechnung)
				' Remembered so that the reordering below runs only when at least one GPS capture
				' is present. Without one, the database order is returned untouched.
				If Berechnung.Typ = Berechnung.Typdefinitionen.GPS_erfassen Then GPS_erfassen_dabei = True
			Loop While sqldatareader.Read
		End If
		' Für die automatische Auswertung müssen die Berechnungen, die im GPS erfasst wurden
		' vor allen anderen Berechnungen, die ausgewertet werden wollen, berechnet werden.
		' Der Einzelpunkt muss immer die erste Berechnung sein.
		If GPS_erfassen_dabei Then
			' Builds the new order: the first file start calculation, then every GPS capture in
			' database order, then all remaining calculations. For example, [Start, A, G1, B, G2]
			' becomes [Start, G1, G2, A, B]. A second file start row is dropped from the result,
			' because the first loop stops after one and the last loop skips that type.
			Dim BerechnungenListe_GPS_zuerst As New List(Of Berechnung)
			For i As Integer = 0 To (BerechnungenListe.Count - 1)
				If BerechnungenListe(i).Typ = Berechnung.Typdefinitionen.Dateibeginn Then
					BerechnungenListe_GPS_zuerst.Add(BerechnungenListe(i))
					Exit For
				End If
			Next
			For i As Integer = 0 To (BerechnungenListe.Count - 1)
				If BerechnungenListe(i).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
					BerechnungenListe_GPS_zuerst.Add(BerechnungenListe(i))
				End If
			Next
			For i As Integer = 0 To (BerechnungenListe.Count - 1)
				Select Case BerechnungenListe(i).Typ
					Case Berechnung.Typdefinitionen.GPS_erfassen, Berechnung.Typdefinitionen.Dateibeginn
					Case Else
						BerechnungenListe_GPS_zuerst.Add(BerechnungenListe(i))
				End Select
			Next
			Return BerechnungenListe_GPS_zuerst
		Else
			Return BerechnungenListe
		End If
	End Function

	''' <summary>
	'''  gibt eine Liste der vorhandenen Berechungsdateien zurück
	''' </summary>
	Public Function getBerechnungsdateiIndizes() As List(Of String)
		Dim DateiIndizes As New List(Of String)
		' The numeric cast orders index 2 before 10. A file is listed as long as at least one
		' non-deleted calculation of it exists.
		Using cmd As New SQLiteCommand("SELECT DISTINCT(DATEI) FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1) ORDER BY CAST(DATEI AS INTEGER)", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Do While sqldatareader.Read
					DateiIndizes.Add(GetString(sqldatareader, 0))
				Loop
			End Using
		End Using
		Return DateiIndizes
	End Function

	''' <summary>
	'''  gibt für die angegebene Berechungsdatei das jüngste Datum zurück.
	''' </summary>
	Public Function getBerechnungsdatei_jüngstes_Datum(ByVal Dateiname As String) As DateTime
		' DATUM is text in yyyy-MM-dd HH:mm:ss form, so the largest text value is the latest date.
		Using cmd As New SQLiteCommand("SELECT MAX(DATUM) FROM BERECHNUNGEN WHERE LOWER(DATEI) = '" & Replace(Dateiname, "'", "''") & "' AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
			Try
				Log(cmd.CommandText)
				Return CDate(cmd.ExecuteScalar)
			Catch ex As Exception
				' With no matching rows, MAX yields NULL, CDate fails, and the catch returns
				' Date.MinValue. Any other failure returns the same value.
				Return Date.MinValue
			End Try
		End Using
	End Function

	''' <summary>
	''' Rückgabe der Anzahl an Berechnungen
	''' </summary>
	''' <param name="Dateiname">falls explizit in einer Berechnungsdatei gefragt</param>
	Public Function getBerechnungenAnzahl(Optional ByVal Dateiname As String = "") As Integer
		' Rows with TYP Integer.MinValue hold per-file data (the name in BEMERKUNG and the
		' transfer date, as the functions below read them) and are not counted. An empty Dateiname
		' counts across all files.
		Using cmd As New SQLiteCommand("SELECT COUNT(*) FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1) AND TYP != " & Integer.MinValue & If(Dateiname = "", "", " AND DATEI = '" & Replace(Dateiname, "'", "''") & "'"), _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					Return GetInteger(sqldatareader, 0)
				End If
			End Using
		End Using
		Return 0
	End Function

	Public Function getBerechnungsdateiname(ByVal DateiIndex As String) As String
		' Reads the file's name from the BEMERKUNG of its Integer.MinValue record. Returns "" when
		' the record is missing, and otherwise the stored value, with NULL also giving "".
		Using cmd As New SQLiteCommand("SELECT BEMERKUNG FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1) AND TYP = " & Integer.MinValue & " AND DATEI = '" & Replace(DateiIndex, "'", "''") & "'", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					Return GetString(sqldatareader, 0)
				End If
			End Using
		End Using
		Return String.Empty
	End Function

	Public Function getBerechnungsdatei_Übertragungsdatum(ByVal DateiIndex As String) As Date
		' Reads the same record as the file name. A NULL value and a missing record both give
		' Date.MinValue.
		Using cmd As New SQLiteCommand("SELECT UEBERTRAGUNGSDATUM FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1) AND TYP = " & Integer.MinValue & " AND DATEI = '" & Replace(DateiIndex, "'", "''") & "'", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					Return GetDatum(sqldatareader, 0)
				End If
			End Using
		End Using
		Return Date.MinValue
	End Function

	Public Function getBerechnungsschritteAnzahl(ByVal Berechnung_ID As Integer, ByVal Typ As Berechnungsschritt.Typdefinitionen_BS) As Integer
		' Typ is passed as its integer value. Any error returns 0. Since no Using block is used
		' here, the Finally disposes the command on every path.
		Dim cmd As New SQLiteCommand("SELECT COUNT(*) FROM BERECHNUNGSSCHRITTE WHERE BERECHNUNG_ID = " & Berechnung_ID & " AND TYP = " & CType(Typ, Integer) & " AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
		Try
			Log(cmd.CommandText)
			Return CInt(cmd.ExecuteScalar)
		Catch ex As Exception
			Return 0
		Finally
			cmd.Dispose()
		End Try
	End Function

	''' <summary>
	''' gibt eine Liste von Berechnungsschrittobjekten zurück.
	''' </summary>
	''' <param name="Berechnung_ID">ID der Berechnung</param>
	Public Function getBerechnungsschritte(ByVal Berechnung_ID As Integer) As List(Of Berechnungsschritt)
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGSSCHRITTE WHERE BERECHNUNG_ID = " & Berechnung_ID & " AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungsschritte(sqldatareader)
			End Using
		End Using
	End Function
	''' <summary>
	''' gibt einen bestimmten Berechnungsschritt zurück.
	''' </summary>
	''' <param name="Berechnungsschritt_ID">eindeutige Berechnungsschritt-ID</param>
	Public Function getBerechnungsschritt_einzeln(ByVal Berechnungsschritt_ID As Integer) As Berechnungsschritt
		' Returns the step only on a single hit; zero rows give Nothing.
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGSSCHRITTE WHERE ID = " & Berechnungsschritt_ID & " AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Dim BSl As List(Of Berechnungsschritt)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				BSl = BuildBerechnungsschritte(sqldatareader)
			End Using
			If BSl.Count = 1 Then
				Return BSl(0)
			Else
				Return Nothing
			End If
		End Using
	End Function

	''' <summary>
	''' Comma-separated list of the step types that carry source values. It is built on first use
	''' and kept for the lifetime of the instance.
	''' </summary>
	Private _Ausgangswerte_Typen As String = ""

	''' <summary>
	''' gibt eine Liste von Ausgangswert-Berechnungsschrittobjekten zurück.
	''' </summary>
	''' <param name="Berechnung_ID">eindeutige Berechnungs-ID</param>
	Public Function getBerechnungsschritt_Ausgangswerte(ByVal Berechnung_ID As Integer) As List(Of Berechnungsschritt)
		' Liste von Typen mit Ausgangswertqualität erzeugen, wenn diese noch nicht erzeugt wurde.
		If _Ausgangswerte_Typen = "" Then
			' CStr turns each enum member into its numeric value, so the IN clause receives a list
			' of numbers.
			_Ausgangswerte_Typen = CStr(Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Flächenberechnung) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Richtungswinkel_und_Entfernung) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte) & "," &
			CStr(Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen)
		End If
		' Selects only the non-deleted steps of the calculation whose type is in that list.
		Using cmd As New SQLiteCommand("SELECT * FROM BERECHNUNGSSCHRITTE WHERE BERECHNUNG_ID = " & Berechnung_ID & " AND TYP IN(" & _Ausgangswerte_Typen & ") AND (NOT GELOESCHT=1)", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildBerechnungsschritte(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Baut eine Liste von Berechnungsobjekten aus einer sqldatareader-Liste auf
	''' </summary>
	Public Function BuildBerechnungsschritte(ByVal sqldatareader As SQLiteDataReader) As List(Of Berechnungsschritt)
		' Each row becomes a step constructed from its calculation ID and type; its remaining
		' properties are parsed from WERTE by init_aus_String. Ordinals are cached once per
		' instance, so callers must return the BERECHNUNGSSCHRITTE columns, and the shown callers
		' all select *.
		Dim BerechnungsschrittListe As New List(Of Berechnungsschritt)
		Dim GPS_erfassen_dabei As Boolean ' Wird später benötigt.
		If sqldatareader.Read Then
			If Ordinal_Berechnungsschritt_ID = -1 Then
				Ordinal_Berechnungsschritt_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Berechnungsschritt_BerechnungID = sqldatareader.GetOrdinal("BERECHNUNG_ID")
				Ordinal_Berechnungsschritt_Typ = sqldatareader.GetOrdinal("TYP")
				Ordinal_Berechnungsschritt_Werte = sqldatareader.GetOrdinal("WERTE")
				Ordinal_Berechnungsschritt_Geloescht = sqldatareader.GetOrdinal("GELOESCHT")
				Ordinal_Berechnungsschritt_Geloescht_Datum = sqldatareader.GetOrdinal("GELOESCHT_DATUM")
			End If

			Do
				Dim bs As New Berechnungsschritt(GetInteger(sqldatareader, Ordinal_Berechnungsschritt_BerechnungID), CType(GetInteger(sqldatareader, Ordinal_Berechnungsschritt_Typ), Berechnungsschritt.Typdefinitionen_BS)) With {
					.ID = GetInteger(sqldatareader, Ordinal_Berechnungsschritt_ID)
				}
				bs.init_aus_String(GetString(sqldatareader, Ordinal_Berechnungsschritt_Werte))
				BerechnungsschrittListe.Add(bs)
				If bs.Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then GPS_erfassen_dabei = True
			Loop While sqldatareader.Read
		End If
		' Für die automatische Auswertung müssen die Berechnungsschritte, die im GPS erfasst wurden
		' aufgrund der Sortierung stets an erster Stelle stehen.
		If GPS_erfassen_dabei Then
			' Stable partition: GPS capture steps come first, then all other steps, each group in
			' database order. For example, [A, G1, B, G2] becomes [G1, G2, A, B].
			Dim BerechnungenListe_GPS_zuerst As New List(Of Berechnungsschritt)
			For i As Integer = 0 To (BerechnungsschrittListe.Count - 1)
				If BerechnungsschrittListe(i).Typ = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
					BerechnungenListe_GPS_zuerst.Add(BerechnungsschrittListe(i))
				End If
			Next
			For i As Integer = 0 To (BerechnungsschrittListe.Count - 1)
				If BerechnungsschrittListe(i).Typ <> Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen Then
					BerechnungenListe_GPS_zuerst.Add(BerechnungsschrittListe(i))
				End If
			Next
			Return BerechnungenListe_GPS_zuerst
		Else
			Return BerechnungsschrittListe
		End If
	End Function
#End Region

#Region "Linien"
	''' <summary>
	''' gibt eine Liste von linien_aus_Datenbank-Objekten zurück
	''' </summary>
	''' <remarks>besteht nicht sofort nach einer Berechnung, sondern erst nach OK!!</remarks>
	Public Function getLinien(Optional ByVal SQLConnection As SQLiteConnection = Nothing, Optional ByVal nur_manuell_angelegte As Boolean = False) As List(Of Linie_aus_Datenbank)
		Dim LinienListe As New List(Of Linie_aus_Datenbank)
		' A connection passed in is used instead of the instance's own.
		If SQLConnection Is Nothing Then SQLConnection = _SQL.SQL_Connection

		If nur_manuell_angelegte = False Then
			' The sorting follows the INI setting. A value that matches no Case falls through, and
			' the empty list is returned.
			Select Case INI_Werte.Liniensortierung
				' No sorting: all lines are returned in table order, manual ones included.
				Case INI_Werte_Klasse.enum_Liniensortierung.keine
					Using Cmd As New SQLiteCommand("SELECT * FROM LINIEN", SQLConnection)
						Log(Cmd.CommandText)
						Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
							Return BuildLinien(sqldatareader)
						End Using
					End Using
				' Automatically recognised lines come first, sorted by ART, and the manual lines
				' are appended after them. Manual lines carry MANUELL = 1 and all others NULL.
				' setLinie writes these values, and the migration that turns 0 into NULL applies
				' the same rule to old rows.
				Case INI_Werte_Klasse.enum_Liniensortierung.aufsteigend_anhand_Ebene, INI_Werte_Klasse.enum_Liniensortierung.absteigend_anhand_Ebene
					' Erst die Linien anzeigen, die automatisch erkannt wurden. Danach die manuell gezeichneten, damit diese "oben" liegen - auf lange Sicht!
					Dim SortierSQL As String
					' AUTOGRAF-Ebenen sind die "echten" Positivzahlen. Alles, was darunter liegt, soll immer zuletzt "darübergelegt werden".
					If INI_Werte.Liniensortierung = INI_Werte_Klasse.enum_Liniensortierung.aufsteigend_anhand_Ebene Then
						SortierSQL = "ORDER BY ART ASC"
					Else
						SortierSQL = "ORDER BY ART DESC"
					End If
					Using Cmd = New SQLiteCommand("SELECT * FROM LINIEN WHERE MANUELL IS NULL " & SortierSQL, SQLConnection)
						Log(Cmd.CommandText)
						Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
							LinienListe = BuildLinien(sqldatareader)
						End Using
					End Using
					Using Cmd = New SQLiteCommand("SELECT * FROM LINIEN WHERE MANUELL = 1", SQLConnection)
						Log(Cmd.CommandText)
						Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
							Dim manuelleLinien = BuildLinien(sqldatareader)
							LinienListe.AddRange(manuelleLinien)
						End Using
					End Using
			End Select
		Else
			' Returns only the lines flagged as manual.
			Using Cmd = New SQLiteCommand("SELECT * FROM LINIEN WHERE MANUELL = 1", SQLConnection)
				Log(Cmd.CommandText)
				Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
					Return BuildLinien(sqldatareader)
				End Using
			End Using
		End If
		Return LinienListe
	End Function

	Public Function BuildLinien(ByVal sqldatareader As SQLiteDataReader) As List(Of Linie_aus_Datenbank)
		' Ordinals are cached once per instance. A NULL RADIUS reads as 0 and a NULL MANUELL as
		' False, which mirrors setLinie writing NULL for those two values.
		Dim LinienListe As New List(Of Linie_aus_Datenbank)
		If sqldatareader.Read Then
			If Ordinal_Linien_ID = -1 Then
				Ordinal_Linien_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Linien_PNR1 = sqldatareader.GetOrdinal("PNR1")
				Ordinal_Linien_PNR2 = sqldatareader.GetOrdinal("PNR2")
				Ordinal_Linien_Radius = sqldatareader.GetOrdinal("RADIUS")
				Ordinal_Linien_Art = sqldatareader.GetOrdinal("ART")
				Ordinal_Linien_Manuell = sqldatareader.GetOrdinal("MANUELL")
			End If
			Do
				Dim L = New Linie_aus_Datenbank()
				L.ID = GetInteger(sqldatareader, Ordinal_Linien_ID)
				L.PNR1 = GetString(sqldatareader, Ordinal_Linien_PNR1)
				L.PNR2 = GetString(sqldatareader, Ordinal_Linien_PNR2)
				L.Radius = GetDouble(sqldatareader, Ordinal_Linien_Radius)
				L.Art = GetString(sqldatareader, Ordinal_Linien_Art)
				L.manuell_angelegt = GetBoolean(sqldatareader, Ordinal_Linien_Manuell)
				LinienListe.Add(L)
			Loop While sqldatareader.Read
		End If
		Return LinienListe
	End Function
#End Region

#Region "Beschriftungen"
	''' <summary>
	''' gibt eine Liste von beschriftung_aus_Datenbank-Objekten zurück
	''' </summary>
	''' <remarks>besteht nicht sofort nach einer Berechnung, sondern erst nach OK!!</remarks>
	Public Function getBeschriftungen(Optional ByVal SQLConnection As SQLiteConnection = Nothing) As List(Of Beschriftung_aus_Datenbank)
		' Same connection rule as getLinien.
		If SQLConnection Is Nothing Then SQLConnection = _SQL.SQL_Connection
		Using Cmd = New SQLiteCommand("SELECT * FROM BESCHRIFTUNGEN", SQLConnection)
			Log(Cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
				Return BuildBeschriftungen(sqldatareader)
			End Using
		End Using
	End Function

	Public Function BuildBeschriftungen(ByVal sqldatareader As SQLiteDataReader) As List(Of Beschriftung_aus_Datenbank)
		Dim BeschriftungenListe As New List(Of Beschriftung_aus_Datenbank)
		If sqldatareader.Read Then
			If Ordinal_Beschriftungen_ID = -1 Then
				Ordinal_Beschriftungen_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Beschriftungen_Text = sqldatareader.GetOrdinal("TXT")
				Ordinal_Beschriftungen_Art = sqldatareader.GetOrdinal("ART")
				Ordinal_Beschriftungen_Y = sqldatareader.GetOrdinal("Y")
				Ordinal_Beschriftungen_X = sqldatareader.GetOrdinal("X")
				Ordinal_Beschriftungen_Winkel = sqldatareader.GetOrdinal("WINKEL")
				Ordinal_Beschriftungen_Y_Ziel = sqldatareader.GetOrdinal("YZIEL")
				Ordinal_Beschriftungen_X_Ziel = sqldatareader.GetOrdinal("XZIEL")
			End If
			Do
				Dim B As New Beschriftung_aus_Datenbank()
				B.ID = GetInteger(sqldatareader, Ordinal_Beschriftungen_ID)
				B.Text = GetString(sqldatareader, Ordinal_Beschriftungen_Text)
				B.Art = GetString(sqldatareader, Ordinal_Beschriftungen_Art)
				B.Y = GetDouble(sqldatareader, Ordinal_Beschriftungen_Y)
				B.X = GetDouble(sqldatareader, Ordinal_Beschriftungen_X)
				B.Winkel = GetDouble(sqldatareader, Ordinal_Beschriftungen_Winkel)
				' Both target coordinates are set only when YZIEL is not NULL; XZIEL is not
				' checked on its own. setBeschriftung writes NULL for a target coordinate of 0, so
				' a target of 0 comes back as unset.
				If sqldatareader.IsDBNull(Ordinal_Beschriftungen_Y_Ziel) = False Then
					B.Y_Ziel = GetDouble(sqldatareader, Ordinal_Beschriftungen_Y_Ziel)
					B.X_Ziel = GetDouble(sqldatareader, Ordinal_Beschriftungen_X_Ziel)
				End If
				BeschriftungenListe.Add(B)
			Loop While sqldatareader.Read
		End If
		Return BeschriftungenListe
	End Function
#End Region

#Region "Flächen"
	''' <summary>
	''' gibt eine Liste von fläche_aus_Datenbank-Objekten zurück
	''' </summary>
	''' <remarks>besteht nicht sofort nach einer Berechnung, sondern erst nach OK!!</remarks>
	Public Function getFlächen(Optional ByVal SQLConnection As SQLiteConnection = Nothing) As List(Of Fläche_aus_Datenbank)
		If SQLConnection Is Nothing Then SQLConnection = _SQL.SQL_Connection
		Using Cmd = New SQLiteCommand("SELECT * FROM FLAECHEN", SQLConnection)
			Log(Cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = Cmd.ExecuteReader
				Return BuildFlächen(sqldatareader)
			End Using
		End Using
	End Function

	Public Function BuildFlächen(ByVal sqldatareader As SQLiteDataReader) As List(Of Fläche_aus_Datenbank)
		Dim FlächenListe As New List(Of Fläche_aus_Datenbank)
		If sqldatareader.Read Then
			' Unlike the other Build functions, these ordinals are resolved again on every call.
			Ordinal_Flächen_ID = sqldatareader.GetOrdinal("ID")
			Ordinal_Flächen_Art = sqldatareader.GetOrdinal("ART")
			Ordinal_Flächen_YX = sqldatareader.GetOrdinal("YX")
			Do
				Dim F As New Fläche_aus_Datenbank()
				Dim Ergebnis_Eintrag_OK As Boolean = True
				' A row whose YX cannot be parsed is skipped instead of aborting the whole list.
				Try
					F.ID = GetInteger(sqldatareader, Ordinal_Flächen_ID)
					F.Art = GetString(sqldatareader, Ordinal_Flächen_Art)
					Dim YX As String = GetString(sqldatareader, Ordinal_Flächen_YX)
					' YX alternates Y and X. "1,5|-|3|-|2|-|4,25" gives Y = [1.5, 2] and X =
					' [3, 4.25], the comma being read as the decimal separator. An odd
					' count leaves a last Y without an X. An empty YX splits into one empty
					' entry, which the parse rejects, so an area without corners is not returned.
					Dim Yx_Liste() As String = Split(YX, "|-|")
					Dim YKoordinate_kommt As Boolean = True
					For i As Integer = 0 To (Yx_Liste.Length - 1)
						If YKoordinate_kommt Then
							F.Y.Add(Double.Parse(Yx_Liste(i).Replace(",", "."), Globalization.CultureInfo.InvariantCulture))
						Else
							F.X.Add(Double.Parse(Yx_Liste(i).Replace(",", "."), Globalization.CultureInfo.InvariantCulture))
						End If
						YKoordinate_kommt = Not YKoordinate_kommt
					Next
				Catch ex As Exception
					Ergebnis_Eintrag_OK = False
					If Debugger.IsAttached Then Debugger.Break()
				End Try
				If Ergebnis_Eintrag_OK Then FlächenListe.Add(F)
			Loop While sqldatareader.Read
		End If
		Return FlächenListe
	End Function
#End Region
#Region "Lagestatus"
	''' <summary>
	''' gibt eine Liste von Lagestatus-Objekten zurück
	''' </summary>
	Public Function getLagestati() As List(Of Lagestatus)
		' Same caching as the other Build functions, keyed on Ordinal_LST_ID. Abbildungsvorschrift
		' is cast from its stored integer, Erdradius is read as an integer, and Fehlergrenze as
		' text.
		Dim LagestatusListe As New List(Of Lagestatus)
		Using cmd As New SQLiteCommand("SELECT * FROM LAGESTATI", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					If Ordinal_LST_ID = -1 Then
						Ordinal_LST_ID = sqldatareader.GetOrdinal("ID")
						Ordinal_LST_LST = sqldatareader.GetOrdinal("LST")
						Ordinal_LST_AbbVorschrift = sqldatareader.GetOrdinal("ABB_VORSCHRIFT")
						Ordinal_LST_Rechtswert = sqldatareader.GetOrdinal("RECHTSWERT")
						Ordinal_LST_Höhe = sqldatareader.GetOrdinal("HOEHE")
						Ordinal_LST_Erdradius = sqldatareader.GetOrdinal("ERDRADIUS")
						Ordinal_LST_Fehlergrenze = sqldatareader.GetOrdinal("FEHLERGRENZE")
					End If
					Do
						Dim LagestatusObjekt As New Lagestatus() With {
							.ID = GetInteger(sqldatareader, Ordinal_LST_ID),
							.LST = GetString(sqldatareader, Ordinal_LST_LST),
							.Abbildungsvorschrift = CType(GetInteger(sqldatareader, Ordinal_LST_AbbVorschrift), Lagestatus.Abbildungsvorschriften),
							.mittlerer_Rechtswert = GetDouble(sqldatareader, Ordinal_LST_Rechtswert),
							.mittlere_Gelände_Höhe = GetDouble(sqldatareader, Ordinal_LST_Höhe),
							.Erdradius = GetInteger(sqldatareader, Ordinal_LST_Erdradius),
							.Fehlergrenze = GetString(sqldatareader, Ordinal_LST_Fehlergrenze)
						}
						LagestatusListe.Add(LagestatusObjekt)
					Loop While sqldatareader.Read
				End If
			End Using
		End Using
		Return LagestatusListe
	End Function

	''' <summary>
	''' Entries with ID -1 are inserted and receive their new ID; all others are updated by ID.
	''' Insert_Erzwingen inserts every entry regardless of its ID. One backup follows the whole
	''' list.
	''' </summary>
	Public Sub setLagestati(ByRef Lagestati As List(Of Lagestatus), Optional ByVal Insert_Erzwingen As Boolean = False)
		For i As Integer = 0 To (Lagestati.Count - 1)
			If Lagestati(i).ID = -1 OrElse Insert_Erzwingen Then
				InsertLagestatus(Lagestati(i))
			Else
				UpdateLagestatus(Lagestati(i))
			End If
		Next
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	Private Shared Sub PrepareSetLagestatus(ByRef cmd As SQLiteCommand, ByVal LST As Lagestatus)
		cmd.Parameters.AddWithValue("@LST", LST.LST)
		cmd.Parameters.AddWithValue("@ABB_VORSCHRIFT", LST.Abbildungsvorschrift)
		cmd.Parameters.AddWithValue("@RECHTSWERT", LST.mittlerer_Rechtswert.ToString.Replace(",", "."))
		cmd.Parameters.AddWithValue("@HOEHE", LST.mittlere_Gelände_Höhe.ToString.Replace(",", "."))
		cmd.Parameters.AddWithValue("@ERDRADIUS", LST.Erdradius)
		cmd.Parameters.AddWithValue("@FEHLERGRENZE", LST.Fehlergrenze)
	End Sub

	Private Sub InsertLagestatus(ByRef LST As Lagestatus)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			PrepareSetLagestatus(cmd, LST)
			' InsertDs returns the new rowid, which is written back into the passed status.
			LST.ID = InsertDs(cmd, "LAGESTATI")
		End Using
	End Sub

	Private Sub UpdateLagestatus(ByVal LST As Lagestatus)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			PrepareSetLagestatus(cmd, LST)
			' The WHERE condition is built from the integer ID, so only that row changes.
			Call UpdateDs(cmd, "LAGESTATI", "ID=" & LST.ID)
		End Using
	End Sub
#End Region
#Region "Höhenstatus"
	''' <summary>
	''' gibt eine Liste von Höhenstatus-Objekten zurück
	''' </summary>
	Public Function getHöhenstati() As List(Of Höhenstatus)
		' Same pattern as getLagestati, keyed on Ordinal_HST_ID.
		Dim HöhenstatusListe As New List(Of Höhenstatus)
		Using cmd As New SQLiteCommand("SELECT * FROM HOEHENSTATI", _SQL.SQL_Connection)
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				If sqldatareader.Read Then
					If Ordinal_HST_ID = -1 Then
						Ordinal_HST_ID = sqldatareader.GetOrdinal("ID")
						Ordinal_HST_HST = sqldatareader.GetOrdinal("HST")
						Ordinal_HST_Bezeichner = sqldatareader.GetOrdinal("BEZEICHNER")
						Ordinal_HST_Undulationstabelle = sqldatareader.GetOrdinal("UNDULATIONSTABELLE")
					End If
					Do
						Dim HöhenstatusObjekt As New Höhenstatus() With {
							.ID = GetInteger(sqldatareader, Ordinal_HST_ID),
							.HST = GetString(sqldatareader, Ordinal_HST_HST),
							.Bezeichner = GetString(sqldatareader, Ordinal_HST_Bezeichner),
							.Undulationstabelle = GetString(sqldatareader, Ordinal_HST_Undulationstabelle)
						}
						HöhenstatusListe.Add(HöhenstatusObjekt)
					Loop While sqldatareader.Read
				End If
			End Using
		End Using
		Return HöhenstatusListe
	End Function

	''' <summary>
	''' Same insert/update rule as setLagestati.
	''' </summary>
	Public Sub setHöhenstati(ByRef Höhenstati As List(Of Höhenstatus), Optional ByVal Insert_Erzwingen As Boolean = False)
		For i As Integer = 0 To (Höhenstati.Count - 1)
			If Höhenstati(i).ID = -1 OrElse Insert_Erzwingen Then
				InsertHöhenstatus(Höhenstati(i))
			Else
				UpdateHöhenstatus(Höhenstati(i))
			End If
		Next
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	''' <summary>
	''' The column names are taken from these parameter names.
	''' </summary>
	Private Shared Sub PrepareSetHöhenstatus(ByRef cmd As SQLiteCommand, ByVal HST As Höhenstatus)
		cmd.Parameters.AddWithValue("@HST", HST.HST)
		cmd.Parameters.AddWithValue("@BEZEICHNER", HST.Bezeichner)
		cmd.Parameters.AddWithValue("@UNDULATIONSTABELLE", HST.Undulationstabelle)
	End Sub

	''' <summary>
	''' Used both by setHöhenstati and by the migration that fills HOEHENSTATI.
	''' </summary>
	Private Sub InsertHöhenstatus(ByRef HST As Höhenstatus)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			PrepareSetHöhenstatus(cmd, HST)
			HST.ID = InsertDs(cmd, "HOEHENSTATI")
		End Using
	End Sub

	Private Sub UpdateHöhenstatus(ByVal HST As Höhenstatus)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			PrepareSetHöhenstatus(cmd, HST)
			Call UpdateDs(cmd, "HOEHENSTATI", "ID=" & HST.ID)
		End Using
	End Sub
#End Region

	''' <summary>
	''' setzt einen Punkt bzw. aktualisiert einen vorhandenen Punkt in der Datenbank und gibt die ID des Punkts zurück.
	''' </summary>
	''' <param name="Punkt">Punktobjekt</param>
	''' <returns>ID des eingefügten bzw. aktualisierten Punkts</returns>
	Public Function setPunkt(ByRef Punkt As Punkt) As Integer
		' Empty optional fields are stored as NULL rather than "", which is why the exact-match
		' filters test for both "" and NULL. The point number is trimmed before saving.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@PNR", Punkt.Punktnummer.ToString.Trim)
			If Punkt.Symbolcode Is Nothing OrElse Punkt.Symbolcode = String.Empty Then
				cmd.Parameters.AddWithValue("@SY", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@SY", Punkt.Symbolcode)
			End If
			If Punkt.ALKIS_Objektart Is Nothing OrElse Punkt.ALKIS_Objektart = String.Empty Then
				cmd.Parameters.AddWithValue("@OA", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@OA", Punkt.ALKIS_Objektart)
			End If
			If Punkt.ALKIS_Abmarkung Is Nothing OrElse Punkt.ALKIS_Abmarkung = String.Empty Then
				cmd.Parameters.AddWithValue("@ABM", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@ABM", Punkt.ALKIS_Abmarkung)
			End If

			' ID -1 marks a new point. InsertDs writes the new rowid back into the object, and the
			' same ID is returned.
			If Punkt.ID = -1 Then
				' Neu anlegen
				Punkt.ID = InsertDs(cmd, "PUNKTE")
			Else
				' Ändern
				Call UpdateDs(cmd, "PUNKTE", "ID=" & Punkt.ID)
			End If
		End Using
		' A backup follows every point write.
		BACKUP_Projekt_sichern("", False, _SQL)
		Return Punkt.ID
	End Function

	''' <summary>
	''' setzt eine Lage bzw. aktualisiert einen vorhandene Lage in der Datenbank.
	''' </summary>
	''' <param name="Lage">Lageobjekt</param>
	''' <returns>ID der eingefügten bzw. aktualisierten Lage</returns>
	Public Function setLage(ByRef Lage As Lage, ByVal Punkt_ID As Integer, Optional ByVal ID_aktualisieren As Boolean = True) As Integer
		' Coordinates go through getNumericString_für_SQL, which turns NaN or infinity into 0.
		' Empty ALKIS fields are stored as NULL.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@PUNKT_ID", Punkt_ID)
			cmd.Parameters.AddWithValue("@LST", Lage.Lagestatus)
			If Lage.ALKIS_Genauigkeitsstufe Is Nothing OrElse Lage.ALKIS_Genauigkeitsstufe = String.Empty Then
				cmd.Parameters.AddWithValue("@GST", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@GST", Lage.ALKIS_Genauigkeitsstufe)
			End If
			If Lage.ALKIS_Koordinatenstatus Is Nothing OrElse Lage.ALKIS_Koordinatenstatus = String.Empty Then
				cmd.Parameters.AddWithValue("@KST", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@KST", Lage.ALKIS_Koordinatenstatus)
			End If
			If Lage.ALKIS_Description Is Nothing OrElse Lage.ALKIS_Description = String.Empty Then
				cmd.Parameters.AddWithValue("@DES", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@DES", Lage.ALKIS_Description)
			End If
			cmd.Parameters.AddWithValue("@Y", getNumericString_für_SQL(Lage.Y))
			cmd.Parameters.AddWithValue("@X", getNumericString_für_SQL(Lage.X))
			' ALT is stored as 1 or 0, the values getLagen sorts on and deleteLagen_ohne_Alt_Flag
			' tests.
			cmd.Parameters.AddWithValue("@ALT", If(Lage.ist_Alt_Lage, 1, 0))

			' With ID_aktualisieren False, a new row is inserted without reading back its rowid,
			' so the object keeps ID -1 and -1 is returned.
			If Lage.ID = -1 Then
				' Neu anlegen
				If ID_aktualisieren Then
					Lage.ID = InsertDs(cmd, "LAGEN")
				Else
					InsertDs(cmd, "LAGEN", False)
				End If
			Else
				' Ändern
				Call UpdateDs(cmd, "LAGEN", "ID=" & Lage.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return Lage.ID
	End Function

	''' <summary>
	''' setzt eine Höhe bzw. aktualisiert eine vorhandene Hohe in der Datenbank.
	''' </summary>
	''' <param name="Höhe">Höhenobjekt</param>
	''' <returns>ID der eingefügten bzw. aktualisierten Höhe</returns>
	Public Function setHöhe(ByRef Höhe As Höhe, ByVal Punkt_ID As Integer, Optional ByVal ID_aktualisieren As Boolean = True) As Integer
		' Same insert/update rules as setLage, applied to heights. The height value ci is written
		' to the column Z.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@PUNKT_ID", Punkt_ID)
			cmd.Parameters.AddWithValue("@HST", Höhe.Höhenstatus)
			cmd.Parameters.AddWithValue("@Z", getNumericString_für_SQL(Höhe.ci))
			cmd.Parameters.AddWithValue("@ALT", If(Höhe.ist_Alt_Höhe, 1, 0))

			If Höhe.ID = -1 Then
				' Neu anlegen
				If ID_aktualisieren Then
					Höhe.ID = InsertDs(cmd, "HOEHEN")
				Else
					InsertDs(cmd, "HOEHEN", False)
				End If
			Else
				' Ändern
				Call UpdateDs(cmd, "HOEHEN", "ID=" & Höhe.ID)
			End If

		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return Höhe.ID
	End Function

	''' <summary>
	''' setzt eine Linie bzw. aktualisiert eine vorhandene Linie in der Datenbank.
	''' </summary>
	''' <param name="L">Linienobjekt</param>
	''' <param name="ID_aktualisieren">falls True, wird die ID der Linie im übergebenen Parameter aktualisiert.</param>
	''' <returns>ID der eingefügten bzw. aktualisierten Linie</returns>
	Public Function setLinie(ByRef L As Linie_aus_Datenbank, Optional ByVal ID_aktualisieren As Boolean = True) As Integer
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@PNR1", L.PNR1)
			cmd.Parameters.AddWithValue("@PNR2", L.PNR2)
			cmd.Parameters.AddWithValue("@ART", L.Art)
			' A radius of 0 and a non-manual line are both stored as NULL. This matches the
			' MANUELL IS NULL and MANUELL = 1 queries in getLinien and the NULL handling in
			' BuildLinien.
			If L.Radius = 0 Then
				cmd.Parameters.AddWithValue("@RADIUS", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@RADIUS", getNumericString_für_SQL(L.Radius))
			End If
			If L.manuell_angelegt = False Then
				cmd.Parameters.AddWithValue("@MANUELL", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@MANUELL", 1)
			End If
			If L.ID = -1 Then
				' Neu anlegen
				If ID_aktualisieren Then
					L.ID = InsertDs(cmd, "LINIEN")
				Else
					InsertDs(cmd, "LINIEN", False)
				End If
			Else
				' Ändern
				Call UpdateDs(cmd, "LINIEN", "ID=" & L.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return L.ID
	End Function

	Public Function setBeschriftung(ByRef B As Beschriftung_aus_Datenbank, Optional ByVal ID_aktualisieren As Boolean = True) As Integer
		' VB string literals have no escape sequences, so "\n" here is the two characters
		' backslash and n. They are replaced by a real line break in the object itself.
		If B.Text.Contains("\n") Then B.Text = B.Text.Replace("\n", Environment.NewLine)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Apostrophes are stored as ´ and are not converted back when read.
			cmd.Parameters.AddWithValue("@TXT", Sonderzeichen_Schutz(B.Text))
			cmd.Parameters.AddWithValue("@ART", B.Art)
			cmd.Parameters.AddWithValue("@Y", getNumericString_für_SQL(B.Y))
			cmd.Parameters.AddWithValue("@X", getNumericString_für_SQL(B.X))
			cmd.Parameters.AddWithValue("@WINKEL", getNumericString_für_SQL(B.Winkel))
			' Each target coordinate that is 0 is stored as NULL, independently of the other.
			' BuildBeschriftungen reads the targets only when YZIEL is set.
			If B.Y_Ziel = 0 Then
				cmd.Parameters.AddWithValue("@YZIEL", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@YZIEL", getNumericString_für_SQL(B.Y_Ziel))
			End If
			If B.X_Ziel = 0 Then
				cmd.Parameters.AddWithValue("@XZIEL", DBNull.Value)
			Else
				cmd.Parameters.AddWithValue("@XZIEL", getNumericString_für_SQL(B.X_Ziel))
			End If

			If B.ID = -1 Then
				' Neu anlegen
				If ID_aktualisieren Then
					B.ID = InsertDs(cmd, "BESCHRIFTUNGEN")
				Else
					InsertDs(cmd, "BESCHRIFTUNGEN", False)
				End If
			Else
				' Ändern
				Call UpdateDs(cmd, "BESCHRIFTUNGEN", "ID=" & B.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return B.ID
	End Function

	''' <summary>
	''' setzt eine Fläche bzw. aktualisiert eine vorhandene Fläche in der Datenbank.
	''' </summary>
	''' <param name="F">Flächenpunktobjekt</param>
	''' <param name="ID_aktualisieren">falls True, wird die ID der Fläche im übergebenen Parameter aktualisiert.</param>
	''' <returns>ID der eingefügten bzw. aktualisierten Fläche</returns>
	Public Function setFläche(ByRef F As Fläche_aus_Datenbank, Optional ByVal ID_aktualisieren As Boolean = True) As Integer
		' The inverse of BuildFlächen's parsing: Y and X alternate, separated by |-|, with dots
		' replaced by commas. For example, Y = [10.5] and X = [20] give 10,5|-|20. Extra entries
		' of the longer list are dropped. With no pairs, YX stays "", which BuildFlächen rejects.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			Dim YX As String = ""
			Dim i As Integer
			' Laufindex
			Dim max_index As Integer = F.Y.Count - 1 ' Maximaler Index wird vom kleineren Array ermittelt. Normalerweise sind Y und X aber gleich groß und besitzen somot den selben maximalen Index.
			If (F.X.Count - 1) < max_index Then max_index = (F.X.Count - 1)
			For i = 0 To max_index
				If YX <> "" Then YX &= "|-|"
				YX &= F.Y(i).ToString.Replace(".", ",") & "|-|" & F.X(i).ToString.Replace(".", ",")
			Next
			cmd.Parameters.AddWithValue("@ART", F.Art)
			cmd.Parameters.AddWithValue("@YX", YX)

			If F.ID = -1 Then
				' Neu anlegen
				If ID_aktualisieren Then
					F.ID = InsertDs(cmd, "FLAECHEN")
				Else
					InsertDs(cmd, "FLAECHEN", False)
				End If
			Else
				' Ändern
				Call UpdateDs(cmd, "FLAECHEN", "ID=" & F.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return F.ID
	End Function

	''' <summary>
	''' Passed as the default to getParameter so that a missing row can be told apart from a stored
	''' empty value.
	''' </summary>
	Private Const _Parameter_nicht_vorhanden_Text As String = "nicht_vorhanden"

	''' <summary>
	''' setzt einen Parameterwert in die Datenbank
	''' </summary>
	''' <param name="Bezeichnung">Bezeichnung des Parameters</param>
	''' <param name="Wert">Wert des Parameters</param>
	Public Sub setParameter(ByVal Bezeichnung As String, ByVal Wert As String)
		' Writes only when the value has changed: an unknown name is inserted, and a known one is
		' updated. Names are stored lowercased and trimmed, and values with apostrophes replaced
		' by ´. The backup runs even when nothing was written.
		Dim alterWert As String = getParameter(Bezeichnung, _Parameter_nicht_vorhanden_Text)
		If alterWert <> Wert Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.Parameters.AddWithValue("@BEZ", Bezeichnung.ToLower.Trim)
				cmd.Parameters.AddWithValue("@WERT", Sonderzeichen_Schutz(Wert))

				If alterWert = _Parameter_nicht_vorhanden_Text Then
					' Neu anlegen
					Call InsertDs(cmd, "PARAMETER", False)
				Else
					' Ändern
					Call UpdateDs(cmd, "PARAMETER", "LOWER(BEZ)='" & Replace(Bezeichnung.ToLower.Trim, "'", "''") & "'")
				End If
			End Using
		End If
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	''' <summary>
	''' setzt eine Berechnung bzw. aktualisiert eine vorhandene Berechnung in der Datenbank.
	''' </summary>
	''' <param name="Berechnung">Berechnungsobjekt</param>
	''' <returns>ID der eingefügten bzw. aktualisierten Berechnung</returns>
	Public Function setBerechnung(ByRef Berechnung As Berechnung) As Integer
		' Datei and Bemerkung are trimmed, and Datum uses the sortable text form from
		' Datum_für_SQL. The flags are stored as 1 or 0.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@DATEI", Berechnung.Datei.Trim)
			cmd.Parameters.AddWithValue("@TYP", Berechnung.Typ)
			cmd.Parameters.AddWithValue("@DATUM", Datum_für_SQL(Berechnung.Datum))
			cmd.Parameters.AddWithValue("@AKTIV", If(Berechnung.Aktiv, 1, 0))
			cmd.Parameters.AddWithValue("@INFO", If(Berechnung.Info_Ausgeben, 1, 0))
			cmd.Parameters.AddWithValue("@BEMERKUNG", Berechnung.Bemerkung.Trim)
			If Berechnung.ID = -1 Then
				' Neu anlegen
				Berechnung.ID = InsertDs(cmd, "BERECHNUNGEN")
			Else
				' Ändern
				Call UpdateDs(cmd, "BERECHNUNGEN", "ID=" & Berechnung.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return Berechnung.ID
	End Function

	''' <summary>
	''' setzt einen "Übertragungsdatei"-Namen in die Datenbank
	''' </summary>
	Public Sub setBerechnungsdateiname(ByVal DateiIndex As String, ByVal Name As String)
		' Updates only an existing, non-deleted Integer.MinValue record of the file. If none
		' exists, nothing is inserted and the name is not stored.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@BEMERKUNG", Name.Trim)
			UpdateDs(cmd, "BERECHNUNGEN", "TYP = " & Integer.MinValue & " AND DATEI = '" & Replace(DateiIndex, "'", "''") & "' AND (NOT GELOESCHT=1)")
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	''' <summary>
	''' The date is stored as day.month.year time text, or as NULL for Date.MinValue.
	''' getBerechnungsdatei_Übertragungsdatum reads NULL back as Date.MinValue.
	''' </summary>
	Public Sub setBerechnungsdatei_Übertragungsdatum(ByVal DateiIndex As String, ByVal Datum As Date)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			If Datum <> Date.MinValue Then
				cmd.Parameters.AddWithValue("@UEBERTRAGUNGSDATUM", Datum.ToString("dd.MM.yyyy HH:mm:ss"))
			Else
				cmd.Parameters.AddWithValue("@UEBERTRAGUNGSDATUM", DBNull.Value)
			End If
			UpdateDs(cmd, "BERECHNUNGEN", "TYP = " & Integer.MinValue & " AND DATEI = '" & Replace(DateiIndex, "'", "''") & "' AND (NOT GELOESCHT=1)")
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	Public Sub setBerechnungen_InfoAusgeben(ByVal Meßstapelindex As String, ByVal Info_Ausgeben As Boolean)
		' Applies to every row of the file, including soft-deleted ones and the Integer.MinValue
		' record, because the WHERE only tests DATEI.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.CommandText = "UPDATE BERECHNUNGEN SET INFO = " & If(Info_Ausgeben, 1, 0) & " WHERE DATEI = '" & Replace(Meßstapelindex, "'", "''") & "'"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	''' <summary>
	''' fügt einen Berechnungsschritt hinzu.
	''' </summary>
	''' <param name="Berechnung">Berechnungsschrittobjekt</param>
	''' <returns>ID des eingefügten bzw. aktualisierten Berechnungsschritts</returns>
	Public Function setBerechnungsschritt(ByRef Berechnung As Berechnungsschritt) As Integer
		' WERTE receives the step's ToString form, which BuildBerechnungsschritte parses back
		' through init_aus_String.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.Parameters.AddWithValue("@BERECHNUNG_ID", Berechnung.gehört_zu_Berechnung_ID)
			cmd.Parameters.AddWithValue("@TYP", Berechnung.Typ)
			cmd.Parameters.AddWithValue("@WERTE", Berechnung.ToString)

			If Berechnung.ID = -1 Then
				' Neu anlegen
				Berechnung.ID = InsertDs(cmd, "BERECHNUNGSSCHRITTE")
			Else
				' Ändern
				Call UpdateDs(cmd, "BERECHNUNGSSCHRITTE", "ID=" & Berechnung.ID)
			End If
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
		Return Berechnung.ID

	End Function

	''' <summary>
	''' löscht einen Punkt.
	''' </summary>
	Public Sub deletePunkt(ByVal ID As Integer)
		' IDs from 0 upward are accepted, while -1 does nothing, not even the backup. The point is
		' deleted hard, then its positions and heights, all through one reused command.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM PUNKTE WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()

				' ...und dessen Inhalte!
				cmd.CommandText = "DELETE FROM LAGEN WHERE PUNKT_ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
				cmd.CommandText = "DELETE FROM HOEHEN WHERE PUNKT_ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht eine Lage.
	''' </summary>
	Public Sub deleteLage(ByVal ID As Integer)
		' Hard delete of one position. A negative ID does nothing.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM LAGEN WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht Lagen eines Punkts.
	''' </summary>
	Public Sub deleteLagen(ByVal Punkt_ID As Integer)
		' Deletes all positions of the point, current and old alike.
		If Punkt_ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM LAGEN WHERE PUNKT_ID = " & Punkt_ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht eine Höhe.
	''' </summary>
	Public Sub deleteHöhe(ByVal ID As Integer)
		' Hard delete of one height. A negative ID does nothing.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM HOEHEN WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht Höhen eines Punkts.
	''' </summary>
	Public Sub deleteHöhen(ByVal Punkt_ID As Integer)
		' Deletes all heights of the point, current and old alike.
		If Punkt_ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM HOEHEN WHERE PUNKT_ID = " & Punkt_ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub
	''' <summary>
	''' löscht eine Berechnung
	''' </summary>
	Public Sub deleteBerechnung(ByVal ID As Integer)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Soft delete: the row stays and gets GELOESCHT=1 plus a deletion time. GELOESCHT=0 in
			' the WHERE keeps the first deletion time of a row that is already deleted. The backup
			' below runs even for a negative ID.
			If ID > -1 Then
				' ... und dessen Inhalte!
				cmd.CommandText = "UPDATE BERECHNUNGEN SET GELOESCHT=1, GELOESCHT_DATUM='" & Now.ToString("dd.MM.yyyy HH:mm:ss") & "' WHERE GELOESCHT=0 AND ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
				' The steps of the calculation are soft-deleted the same way.
				deleteBerechnungsschritte(ID)
			End If
			BACKUP_Projekt_sichern("", False, _SQL)
		End Using
	End Sub

	''' <summary>
	''' löscht eine Meßstapelindex inclusiv seiner Berechungen
	''' </summary>
	Public Sub deleteMeßstapelindex(ByVal DateiIndex As Integer)
		' Only positive indices are handled. The index is compared as its decimal text, so 7
		' matches DATEI '7'.
		If DateiIndex > 0 Then
			Dim Meßstapelindex_als_String As String = DateiIndex.ToString.ToLower.Trim
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				' Alle Schritte der Berechnungen in der angegebenen Datei löschen.
				cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE (NOT GELOESCHT=1) AND LOWER(DATEI) = '" & Meßstapelindex_als_String & "'"
				Log(cmd.CommandText)
				' The steps are soft-deleted while this reader is still open, through separate
				' commands on the same connection. Each of those calls also runs a backup.
				Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
					' The ordinal comes from the result's schema, so it is available before the
					' first Read.
					Dim ID_Ordinal As Integer = sqldatareader.GetOrdinal("ID")
					Do While sqldatareader.Read
						deleteBerechnungsschritte(CInt(sqldatareader.Item(ID_Ordinal)))
					Loop
				End Using
			End Using

			' ... und dessen Inhalte!
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				' Afterwards, the calculations of the file themselves are marked as deleted.
				cmd.CommandText = "UPDATE BERECHNUNGEN SET GELOESCHT=1, GELOESCHT_DATUM='" & Now.ToString("dd.MM.yyyy HH:mm:ss") & "' WHERE GELOESCHT=0 AND LOWER(DATEI) = '" & Meßstapelindex_als_String & "'"
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht eine Linie
	''' </summary>
	Public Sub deleteLinie(ByVal ID As Integer)
		' Hard delete of one line. A negative ID does nothing.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM LINIEN WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	Public Sub deleteBeschriftung(ByVal ID As Integer)
		' Hard delete of one label. A negative ID does nothing.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM BESCHRIFTUNGEN WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht eine Fläche
	''' </summary>
	Public Sub deleteFläche(ByVal ID As Integer)
		' Hard delete of one area. A negative ID does nothing.
		If ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				cmd.CommandText = "DELETE FROM FLAECHEN WHERE ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht einen Berechnungsschritt
	''' </summary>
	Public Sub deleteBerechnungsschritt(ByVal ID As Integer)
		' Soft delete. Unlike deleteBerechnung, the backup runs only when an ID was given.
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			If ID > -1 Then
				cmd.CommandText = "UPDATE BERECHNUNGSSCHRITTE SET GELOESCHT=1, GELOESCHT_DATUM='" & Now.ToString("dd.MM.yyyy HH:mm:ss") & "' WHERE GELOESCHT=0 AND ID = " & ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
				BACKUP_Projekt_sichern("", False, _SQL)
			End If
		End Using
	End Sub
	''' <summary>
	''' löscht Berechunsschritte einer Berechnung
	''' </summary>
	Public Sub deleteBerechnungsschritte(ByVal Berechnung_ID As Integer)
		If Berechnung_ID > -1 Then
			Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
				' Marks every step of the calculation that is not yet deleted.
				cmd.CommandText = "UPDATE BERECHNUNGSSCHRITTE SET GELOESCHT=1, GELOESCHT_DATUM='" & Now.ToString("dd.MM.yyyy HH:mm:ss") & "' WHERE GELOESCHT=0 AND BERECHNUNG_ID = " & Berechnung_ID
				Log(cmd.CommandText)
				cmd.ExecuteNonQuery()
			End Using
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' löscht Lagestati
	''' </summary>
	Public Sub deleteLagestati(Optional ByVal ID As Integer = -1)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' -1 empties the whole table.
			If ID = -1 Then
				' Alle Lagestati löschen.
				cmd.CommandText = "DELETE FROM LAGESTATI"
			Else
				cmd.CommandText = "DELETE FROM LAGESTATI WHERE ID = " & ID
			End If
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
			BACKUP_Projekt_sichern("", False, _SQL)
		End Using
	End Sub

	''' <summary>
	''' löscht Höhenstati
	''' </summary>
	Public Sub deleteHöhenstati(Optional ByVal ID As Integer = -1)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' -1 empties the whole table.
			If ID = -1 Then
				' Alle Höhenstati löschen
				cmd.CommandText = "DELETE FROM HOEHENSTATI"
			Else
				cmd.CommandText = "DELETE FROM HOEHENSTATI WHERE ID = " & ID
			End If
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
			BACKUP_Projekt_sichern("", False, _SQL)
		End Using
	End Sub

	''' <summary>
	''' löscht alle Lagen ohne Alt-Flag
	''' </summary>
	''' <remarks>wird vor Neuberechnungen benötigt.</remarks>
	Public Sub deleteLagen_ohne_Alt_Flag()
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Removes current positions (ALT = 0) and keeps those flagged as old. Rows with a NULL
			' ALT are kept too.
			cmd.CommandText = "DELETE FROM LAGEN WHERE ALT = 0"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
		End Using
		BACKUP_Projekt_sichern("", False, _SQL)
	End Sub

	''' <summary>
	''' löscht alle Höhen ohne Alt-Flag
	''' </summary>
	''' <remarks>wird vor Neuberechnungen benötigt.</remarks>
	Public Sub deleteHöhen_ohne_Alt_Flag()
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Removes current heights (ALT = 0) and keeps those flagged as old. Rows with a NULL
			' ALT are kept too.
			cmd.CommandText = "DELETE FROM HOEHEN WHERE ALT = 0"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
			BACKUP_Projekt_sichern("", False, _SQL)
		End Using
	End Sub

	''' <summary>
	''' löscht alle Punkte ohne Lagen- oder Höhenwert
	''' </summary>
	Public Sub deletePunkte_ohne_Lagen()
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' A point counts as orphaned when it has no position row, even if it has heights. The
			' second statement then removes heights whose point no longer exists, so a point with
			' one height and no position loses both.
			cmd.CommandText = "DELETE FROM PUNKTE WHERE NOT EXISTS(SELECT PUNKT_ID FROM LAGEN WHERE PUNKTE.ID = LAGEN.PUNKT_ID)"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
			cmd.CommandText = "DELETE FROM HOEHEN WHERE NOT EXISTS(SELECT ID FROM PUNKTE WHERE HOEHEN.PUNKT_ID = PUNKTE.ID)"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
			BACKUP_Projekt_sichern("", False, _SQL)
		End Using
	End Sub

	''' <summary>
	''' One transaction per instance; the flag below records whether it is open.
	''' </summary>
	Private _Transaction As SQLiteTransaction
	Private _Transaction_Aktiv As Boolean = False
	Public Sub Transaction_Begin()
		' Starting while a transaction is open commits the open one first instead of nesting.
		If Transaction_Aktiv = True Then Transaction_Commit()
		_Transaction = _SQL.SQL_Connection.BeginTransaction
		_Transaction_Aktiv = True
	End Sub
	Public Sub Transaction_Commit()
		' Does nothing when no transaction is open. After the commit, a backup is written.
		If _Transaction_Aktiv = True Then
			_Transaction.Commit()
			_Transaction_Aktiv = False
			BACKUP_Projekt_sichern("", False, _SQL)
		End If

	End Sub
	Public Sub Transaction_Rollback()
		If _Transaction_Aktiv = True Then
			' The flag is cleared before the rollback, so even a failing rollback leaves the
			' instance marked as not in a transaction.
			_Transaction_Aktiv = False
			_Transaction.Rollback()
			BACKUP_Projekt_sichern("", False, _SQL)
		End If
	End Sub

	''' <summary>
	''' Lets callers such as setAchsen_für_Achsabsteckung decide whether to start and finish their
	''' own transaction.
	''' </summary>
	Public ReadOnly Property Transaction_Aktiv() As Boolean
		Get
			Return _Transaction_Aktiv
		End Get
	End Property

#Region "Vacuum"
	''' <summary>
	''' Rebuilds the database file to reclaim space. SQLite refuses VACUUM inside an open
	''' transaction, so call this only while Transaction_Aktiv is False. No backup is written
	''' afterwards.
	''' </summary>
	Public Sub Vacuum()
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.CommandText = "VACUUM"
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
		End Using
	End Sub
#End Region

	' Dies ist das Datum, das in der Datenbank gespeichert werden soll
	Private Shared Function Datum_für_SQL(ByVal NET_Datum As DateTime) As String
		' The year-first format with zero-padded fields makes text order equal to time order,
		' which MAX(DATUM) relies on.
		Return NET_Datum.ToString("yyyy-MM-dd HH:mm:ss")
	End Function

	Public Function getPunkte_VorhandeneLagestati() As List(Of String)
		Dim l As New List(Of String)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Distinct status values in use by positions; a NULL comes back as "".
			cmd.CommandText = "SELECT DISTINCT(LST) FROM LAGEN"
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Do While sqldatareader.Read
					l.Add(GetString(sqldatareader, 0))
				Loop
			End Using
		End Using
		Return l
	End Function

	Public Function getPunkte_VorhandeneHöhenstati() As List(Of String)
		Dim l As New List(Of String)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Distinct status values in use by heights; a NULL comes back as "".
			cmd.CommandText = "SELECT DISTINCT(HST) FROM HOEHEN"
			Log(cmd.CommandText)
			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Do While sqldatareader.Read
					l.Add(GetString(sqldatareader, 0))
				Loop
			End Using
		End Using
		Return l
	End Function

#Region "Achsen"
	''' <summary>
	''' gibt eine Liste von Achsenobjekten zurück.
	''' </summary>
	Public Function getAchsen_für_Achsabsteckung(Optional ByVal Messstapelindex As String = "") As List(Of Achse)
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			' Without an index, all axes are returned sorted by DATEI. With an index, only that
			' file's axes are returned, compared lowercased.
			If Messstapelindex.Trim = "" Then
				cmd.CommandText = "SELECT * FROM ACHSEN ORDER BY DATEI"
			Else
				cmd.CommandText = "SELECT * FROM ACHSEN WHERE LOWER(DATEI) = '" & Replace(Messstapelindex.ToLower.Trim, "'", "''") & "'"
			End If
			Log(cmd.CommandText)

			Using sqldatareader As SQLiteDataReader = cmd.ExecuteReader
				Return BuildAchsen(sqldatareader)
			End Using
		End Using
	End Function

	''' <summary>
	''' Ordinals are cached once per instance. DATEI is read as an integer, and both Altpunkt flags
	''' become 0 or 1 from any stored value, with NULL giving 0.
	''' </summary>
	Public Function BuildAchsen(ByVal sqldatareader As SQLiteDataReader) As List(Of Achse)
		Dim AchsenListe As New List(Of Achse)
		If sqldatareader.Read Then
			If Ordinal_Achsen_ID = -1 Then
				Ordinal_Achsen_ID = sqldatareader.GetOrdinal("ID")
				Ordinal_Achsen_Datei = sqldatareader.GetOrdinal("DATEI")
				Ordinal_Achsen_PNR_A = sqldatareader.GetOrdinal("PNR_A")
				Ordinal_Achsen_PNR_E = sqldatareader.GetOrdinal("PNR_E")
				Ordinal_Achsen_PNR_A_ist_alt = sqldatareader.GetOrdinal("PNR_A_ALT")
				Ordinal_Achsen_PNR_E_ist_alt = sqldatareader.GetOrdinal("PNR_E_ALT")
				Ordinal_Achsen_Soll_X = sqldatareader.GetOrdinal("SOLL_X")
				Ordinal_Achsen_Soll_Y = sqldatareader.GetOrdinal("SOLL_Y")
				Ordinal_Achsen_Soll_Z = sqldatareader.GetOrdinal("SOLL_Z")
				Ordinal_Achsen_Mass_A = sqldatareader.GetOrdinal("MASS_A")
				Ordinal_Achsen_Mass_E = sqldatareader.GetOrdinal("MASS_E")
			End If

			Do
				Dim A_Eintrag As New Achse
				A_Eintrag.Meßstapelindex = GetInteger(sqldatareader, Ordinal_Achsen_Datei)
				A_Eintrag.PNR_A = GetString(sqldatareader, Ordinal_Achsen_PNR_A)
				A_Eintrag.PNR_E = GetString(sqldatareader, Ordinal_Achsen_PNR_E)
				A_Eintrag.PNR_A_ist_Altpunkt = If(GetInteger(sqldatareader, Ordinal_Achsen_PNR_A_ist_alt) = 0, 0, 1)
				A_Eintrag.PNR_E_ist_Altpunkt = If(GetInteger(sqldatareader, Ordinal_Achsen_PNR_E_ist_alt) = 0, 0, 1)
				A_Eintrag.Soll_X = GetDouble(sqldatareader, Ordinal_Achsen_Soll_X)
				A_Eintrag.Soll_Y = GetDouble(sqldatareader, Ordinal_Achsen_Soll_Y)
				A_Eintrag.Soll_Z = GetDouble(sqldatareader, Ordinal_Achsen_Soll_Z)
				A_Eintrag.Maß_A = GetDouble(sqldatareader, Ordinal_Achsen_Mass_A)
				A_Eintrag.Maß_E = GetDouble(sqldatareader, Ordinal_Achsen_Mass_E)
				AchsenListe.Add(A_Eintrag)
			Loop While sqldatareader.Read
		End If

		Return AchsenListe
	End Function

	''' <summary>
	''' Schreibt die Achsen des angegebenen Meßstapelindex in die Datenbank.
	''' </summary>
	Public Sub setAchsen_für_Achsabsteckung(ByVal Achsen As List(Of Achse), ByVal Meßstapelindex As Integer)
		' Replaces all axes of the index: the existing rows are deleted, then one row is inserted
		' per axis. A transaction is opened only if none is active; it is then committed on
		' success and rolled back on error, while an outer transaction is left to its owner. The
		' error is always rethrown.
		Dim Transaction_selber_begonnen As Boolean = Transaction_Aktiv = False

		If Transaction_selber_begonnen Then Transaction_Begin()
		Try
		Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
			cmd.CommandText = "DELETE FROM ACHSEN WHERE DATEI = " & Meßstapelindex
			Log(cmd.CommandText)
			cmd.ExecuteNonQuery()
		End Using

		' Nothing only clears the index's axes.
		If Not Achsen Is Nothing Then
			For Each Achse As Achse In Achsen
				Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
					cmd.Parameters.AddWithValue("@DATEI", Meßstapelindex)
					cmd.Parameters.AddWithValue("@PNR_A", Achse.PNR_A.Trim)
					cmd.Parameters.AddWithValue("@PNR_E", Achse.PNR_E.Trim)
					cmd.Parameters.AddWithValue("@PNR_A_ALT", If(Achse.PNR_A_ist_Altpunkt = True, 1, 0))
					cmd.Parameters.AddWithValue("@PNR_E_ALT", If(Achse.PNR_E_ist_Altpunkt = True, 1, 0))
					cmd.Parameters.AddWithValue("@SOLL_X", getNumericString_für_SQL(Achse.Soll_X))
					cmd.Parameters.AddWithValue("@SOLL_Y", getNumericString_für_SQL(Achse.Soll_Y))
					cmd.Parameters.AddWithValue("@SOLL_Z", getNumericString_für_SQL(Achse.Soll_Z))
					cmd.Parameters.AddWithValue("@MASS_A", getNumericString_für_SQL(Achse.Maß_A))
					cmd.Parameters.AddWithValue("@MASS_E", getNumericString_für_SQL(Achse.Maß_E))
					InsertDs(cmd, "ACHSEN", True)
				End Using
			Next
		End If
		' The backup is written before the commit.
		BACKUP_Projekt_sichern("", False, _SQL)
		If Transaction_selber_begonnen Then Transaction_Commit()
		Catch
			If Transaction_selber_begonnen Then Transaction_Rollback()
			Throw
		End Try
	End Sub
#End Region

	Public Shared Function getNumericString_für_SQL(ByRef Expression As Double) As String
		' Because Expression is passed ByRef, a NaN or infinite argument is also reset to 0 in the
		' caller's variable. Other values are formatted in the current culture with a comma turned
		' into a dot, so 12,5 becomes 12.5.
		If Double.IsNaN(Expression) OrElse Double.IsInfinity(Expression) Then
			Expression = 0
			Return "0"
		Else
			Return Expression.ToString.Replace(",", ".")
		End If
	End Function

	Public Shared Function Sonderzeichen_Schutz(ByVal Wert As String) As String
		' Replaces apostrophes with an acute accent ´. Nothing passes through unchanged.
		If Wert IsNot Nothing Then
			Wert = Wert.Replace("'", "´")
		End If
		Return Wert
	End Function

	Private Function InsertDs(ByRef cmd As SQLiteCommand, ByVal tabellenname As String, Optional ByVal SCOPE_IDENTITY As Boolean = True, Optional ByVal DEV_SCOPE As Integer = -1) As Integer
		' Builds INSERT INTO table (A,B) VALUES(@A,@B); from the parameter names already on the
		' command. The names must therefore equal the column names, and at least one parameter
		' must exist, because the removed last character is expected to be a trailing comma. For
		' example, setHöhe produces INSERT INTO HOEHEN (PUNKT_ID,HST,Z,ALT)
		' VALUES(@PUNKT_ID,@HST,@Z,@ALT);.
		Dim QueryStr As New StringBuilder("INSERT INTO " & tabellenname & " (")
		For i As Integer = 0 To (cmd.Parameters.Count - 1)
			QueryStr.Append(cmd.Parameters(i).ParameterName.Replace("@", String.Empty) & ",")
		Next
		QueryStr.Remove(QueryStr.Length - 1, 1)
		QueryStr.Append(") VALUES(")

		For i As Integer = 0 To (cmd.Parameters.Count - 1)
			QueryStr.Append(cmd.Parameters(i).ParameterName & ",")
		Next
		QueryStr.Remove(QueryStr.Length - 1, 1)
		QueryStr.Append(");")
		Dim Log_Inhalt As List(Of String) = New List(Of String)
		' When logging is on, each parameter is logged as name=value ahead of the statement.
		If INI_Wert_lesen(INIWert.SQL_Log) = "1" Then
			For i As Integer = 0 To (cmd.Parameters.Count - 1)
				Try
					Log_Inhalt.Add(cmd.Parameters(i).ParameterName & "=" & cmd.Parameters(i).Value)
				Catch ex As Exception
					If Debugger.IsAttached Then Debugger.Break()
				End Try
			Next

			' Erst, wenn alle Parameterwerte gesetzt sind, kann der CommandText angehängt werden.
			' Andernfalls kommt es zu folgendem Ausnahmefehler:
			' "Ausnahme wurde nicht behandelt. SQL-Befehl muss karein leerer String sein.ParameterName: SQL"
		End If
		If SCOPE_IDENTITY Then
			' The appended SELECT runs in the same ExecuteScalar call, which returns the rowid
			' that the INSERT has just created on this connection.
			QueryStr.Append(" SELECT last_insert_rowid();")
			cmd.CommandText = QueryStr.ToString
			If INI_Wert_lesen(INIWert.SQL_Log) = "1" Then
				Log_Inhalt.Add(cmd.CommandText)
				Log(Log_Inhalt)
			End If
			' The rowid is 64-bit, so values beyond Integer.MaxValue make Convert.ToInt32 throw. A
			' result of 0 is reported as DEV_SCOPE, which is -1 by default.
			Dim NewId As Integer = Convert.ToInt32(cmd.ExecuteScalar)
			If NewId.Equals(0) Then Return DEV_SCOPE
			Return NewId
		Else
			cmd.CommandText = QueryStr.ToString
			If INI_Wert_lesen(INIWert.SQL_Log) = "1" Then
				Log_Inhalt.Add(cmd.CommandText)
				Log(Log_Inhalt)
			End If
			cmd.ExecuteNonQuery()
			' Without SCOPE_IDENTITY, the insert runs as a non-query and DEV_SCOPE (-1 by default)
			' is returned. This is why callers keep their object ID at -1 in that case.
			Return DEV_SCOPE
		End If
	End Function

	Private Function UpdateDs(ByVal cmd As SQLiteCommand, ByVal tabellenname As String, ByVal WHEREbedingung As String) As Integer
		' Builds UPDATE table SET A=@A,B=@B WHERE condition from the parameter names. An empty
		' condition updates every row. Returns the number of affected rows.
		Dim QueryStr As New StringBuilder("UPDATE " & tabellenname & " SET ")
		For i As Integer = 0 To (cmd.Parameters.Count - 1)
			QueryStr.Append(cmd.Parameters(i).ParameterName.Replace("@", String.Empty) & "=" & cmd.Parameters(i).ParameterName & ",")
		Next
		QueryStr.Remove(QueryStr.Length - 1, 1)
		' The condition is inserted as raw SQL text. Callers build it from integer IDs or from
		' strings with doubled apostrophes.
		If WHEREbedingung.Trim.Length > 0 Then QueryStr.Append(" WHERE " & WHEREbedingung)
		cmd.CommandText = QueryStr.ToString
		If INI_Wert_lesen(INIWert.SQL_Log) = "1" Then
			Dim Log_Inhalt As New List(Of String)
			For i As Integer = 0 To (cmd.Parameters.Count - 1)
				Try
					Log_Inhalt.Add(cmd.Parameters(i).ParameterName & "=" & cmd.Parameters(i).Value)
				Catch ex As Exception
					If Debugger.IsAttached Then Debugger.Break()
				End Try
			Next

			' Erst, wenn alle Parameterwerte gesetzt sind, kann der CommandText angehängt werden.
			' Andernfalls kommt es zu folgendem Ausnahmefehler:
			' "Ausnahme wurde nicht behandelt. SQL-Befehl muss karein leerer String sein.ParameterName: SQL"
			Log_Inhalt.Add(cmd.CommandText)
			Log(Log_Inhalt)
		End If
		Return cmd.ExecuteNonQuery()
	End Function

	Private Const Trennzeichen As Char = "@"c

#Region "Updateroutinen"
	''' <summary>
	''' Überprüft, ob gewisse Eigenschaften der Datenbank aktualisiert werden müssen, da
	''' deren Wert oder Funktionsweise sich geändert haben.
	''' </summary>
	Public Sub Datenbankupdate_Werte_prüfen_und_aktualisieren(ByVal ist_neues_Projekt As Boolean, Optional ByVal DB_Parameter_Version_GEOINT As String = "")
		' Runs one-time data migrations on an opened project. Most blocks are gated by a parameter
		' flag that is set to 1 afterwards, so they run once per database; the merge and repair
		' steps at the end run on every call for existing projects. All changes go into one
		' transaction, which is opened lazily at the first change and committed at the end.
		Dim lat As Double
		Dim lon As Double
		Dim alt As Double
		' Set at the first actual change, so databases that need no change never open a
		' transaction. Opening it commits any transaction the caller had left open.
		Dim Transaction_selber_begonnen As Boolean = False
		Dim LanlaTro_neu_installiert As Boolean = False
		' New projects never enter the version-gated blocks below, so the flags of those blocks
		' stay unset for them. Existing projects enter them when the stored version is missing or
		' older than 13.5.27.1.
		If ist_neues_Projekt = False Then
			If DB_Parameter_Version_GEOINT = String.Empty Then
				DB_Parameter_Version_GEOINT = getParameter("Version_GEOINT")
			End If
			If DB_Parameter_Version_GEOINT.Trim <> String.Empty Then
				' New Version throws on a string it cannot parse, for example one with fewer than
				' two parts.
				Dim Version_Projekt = New Version(DB_Parameter_Version_GEOINT)
				If Version_Projekt < New Version(13, 5, 27, 1) Then
					LanlaTro_neu_installiert = True
				End If
			Else
				LanlaTro_neu_installiert = True
			End If
		End If

		If LanlaTro_neu_installiert Then
			'########################################################
			If getParameter("2012020801", "0") <> "1" Then
				' dazu müssen alle GPS-Punkte neu berechnet werden, da die Strings innerhalb der Datenbank enthaltenen Felder anders lauten als nach dem Einlesen mittels init_von_Datenbank_einlesen!

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					' Only GPS capture calculations are examined. A step needs work when it has
					' measurement data but an empty GPS_X_Koordinate value.
					Dim l_Berechnung As List(Of Berechnung) = getBerechnungen()
					For i_Berechnung As Integer = 0 To (l_Berechnung.Count - 1)
						If l_Berechnung(i_Berechnung).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
							Dim l_Berechnungsschritte As List(Of Berechnungsschritt) = getBerechnungsschritte(l_Berechnung(i_Berechnung).ID)
							' Bei jedem Berechnungsschritt nach einem GPS-Punkt mit nur Messdaten und ohne Y-X-Daten suchen und diesen dann in der Datenbank überschreiben.
							For i_Schritt As Integer = 0 To (l_Berechnungsschritte.Count - 1)
								Dim Messdaten As String = l_Berechnungsschritte(i_Schritt).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Messdaten)
								Dim Y As String = l_Berechnungsschritte(i_Schritt).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_X_Koordinate)
								If Y = "" AndAlso Messdaten <> "" Then
									' ROGPS-3 hat nur Messdaten, aber noch keine Länge etc. Diese müssen noch berechnet und eingefügt werden.
									If Transaction_selber_begonnen = False Then
										Transaction_Begin()
										Transaction_selber_begonnen = True
									End If

									Dim l_GPS_Datensätze As List(Of GPS_Datensatz) = Funktionen.GPS.Messdaten_als_Berechnungsschritt_Eigenschaften(Messdaten)

									' Zuerst muss die Position berechnet werden,
									' bevor die DOP- und KQ-Werte berechnet werden können.
									Dim GPS_Antennenhöhe As Double = l_Berechnungsschritte(i_Schritt).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Antennenhöhe)
									Dim GPS_Höhenoffset_anbringen As Boolean = l_Berechnungsschritte(i_Schritt).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.GPS_Höhenoffset_anbringen)
									' lat, lon and alt are filled by this call and are then
									' written into the step as its GPS_Y, GPS_X and GPS_Z values.
									Funktionen.GPS.Koordinaten_aus_Messdaten(l_GPS_Datensätze, lat, lon, alt, GPS_Antennenhöhe, False, GPS_Höhenoffset_anbringen, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue, 0.0, False, Double.MinValue, Double.MinValue, 0.0)

									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Y_Koordinate, CStr(lat))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_X_Koordinate, CStr(lon))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Z_Koordinate, CStr(alt))

									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_PDOP, CStr(Global.NorbeTia.GPS.Funktionen.DOP(l_GPS_Datensätze, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.PDOP)))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_HDOP, CStr(Global.NorbeTia.GPS.Funktionen.DOP(l_GPS_Datensätze, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.HDOP)))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_VDOP, CStr(Global.NorbeTia.GPS.Funktionen.DOP(l_GPS_Datensätze, Global.NorbeTia.GPS.Funktionen.unterstützte_DOP_Werte.VDOP)))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_2D, CStr(Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(l_GPS_Datensätze, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.zweiDimensional)))
									l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_3D, CStr(Global.NorbeTia.GPS.Funktionen.Genauigkeit_Lage(l_GPS_Datensätze, Global.NorbeTia.GPS.Funktionen.unterstützte_KQ_Werte.dreiDimensional)))

									' Speichern(Me) writes the step back through this instance,
									' inside the open transaction.
									l_Berechnungsschritte(i_Schritt).Speichern(Me)
								End If
							Next
						End If
					Next
				End If

				' Flagge auf bereits aktualisiert setzen
				setParameter("2012020801", "1")

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					GC_Release(100, 25)
				End If

			End If
			'########################################################
			' Reihung der Punktcodes geändert.

			If getParameter("2012022401", "0") <> "1" Then
				' Laufweise Berechnung der Punktcodes auswerten und dabei die Reihung ändern!
				' 2 wird zu 1, 3 wird zu 2.

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					' Only target capture and GPS capture calculations are remapped here. Each
					' positive code shifts: 1 becomes 2, and every higher code n becomes n−1, so
					' 2→1, 3→2 and 5→4. Codes 0 and below stay unchanged.
					Dim l_Berechnung As List(Of Berechnung) = getBerechnungen()
					Dim neue_ID As Integer
					For i_Berechnung As Integer = 0 To (l_Berechnung.Count - 1)
						Select Case l_Berechnung(i_Berechnung).Typ
							Case Berechnung.Typdefinitionen.Ziele_erfassen, Berechnung.Typdefinitionen.GPS_erfassen
							Case Else
								' Punktcodes sind nur in diesen Berechnungsarten vorhanden.
								Continue For
						End Select
						Dim l_Berechnungsschritte As List(Of Berechnungsschritt) = getBerechnungsschritte(l_Berechnung(i_Berechnung).ID)
						For i_Schritt As Integer = 0 To (l_Berechnungsschritte.Count - 1)
							' The code is stored as a number in the step's values and converted to
							' an integer here.
							Dim i_Punktcode As Integer = CInt(l_Berechnungsschritte(i_Schritt).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
							If i_Punktcode > 0 Then
								If Transaction_selber_begonnen = False Then
									Transaction_Begin()
									Transaction_selber_begonnen = True
								End If
								If i_Punktcode = 1 Then
									neue_ID = 2
								Else
									neue_ID = i_Punktcode - 1
								End If
								l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CStr(neue_ID))
								l_Berechnungsschritte(i_Schritt).Speichern(Me)
							End If
						Next
					Next
				End If

				' Flagge auf bereits aktualisiert setzen
				setParameter("2012022401", "1")

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					GC_Release(100, 25)
				End If

			End If
			'########################################################
			' Polygonkodierung mit PNR ungleich NULL trennen
			If getParameter("2012031301", "0") <> "1" Then
				' Laufweise Berechnung der Punktcodes auswerten und dabei bis auf Polygone unbrauchbare Werte löschen.

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					Dim l_Berechnung As List(Of Berechnung) = getBerechnungen()
					' The notice is shown only when the project holds more than one calculation.
					If l_Berechnung.Count > 1 Then
						Funktionen.Messagebox_mit_Standardbuttons_anzeigen(
							"Das Projekt wird nun automatisiert an die neuen NorbeTia-Punktcodes angepasst." & Environment.NewLine & Environment.NewLine &
							"Bitte führen Sie zunächst unter 'Stapel bearbeiten / auswerten' eine Neuauswertung durch und prüfen anschließend die berechneten Koordinaten." & Environment.NewLine,
							MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
					End If

					Dim l_Berechnungsschritte As List(Of Berechnungsschritt)
					Dim Quell_Zahl As Integer
					Dim Ziel_Zahl As Integer
					For i_Berechnung As Integer = 0 To (l_Berechnung.Count - 1)
						l_Berechnungsschritte = getBerechnungsschritte(l_Berechnung(i_Berechnung).ID)
						' Maps old codes to new ones per calculation type. Types that are not
						' listed get an empty map and are skipped. For example, in a target
						' capture calculation, code 5 becomes 3 and 7 becomes 5, while codes 1 and
						' 2 both become 0.
						Dim dic_Punktcode As New Dictionary(Of Integer, Integer)
						Select Case l_Berechnung(i_Berechnung).Typ
							Case Berechnung.Typdefinitionen.Bogenschnitt,
								Berechnung.Typdefinitionen.Geraden_Parallelenschnitt,
								Berechnung.Typdefinitionen.GPS_erfassen,
								Berechnung.Typdefinitionen.Kreis_Geradenschnitt,
								Berechnung.Typdefinitionen.Kreisbogenberechnung,
								Berechnung.Typdefinitionen.Transformation
								dic_Punktcode.Add(1, 0) ' Trägerpunkt
								dic_Punktcode.Add(2, 0) ' Trägerpunkt
								dic_Punktcode.Add(3, 1) ' Polygon
							Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
								dic_Punktcode.Add(1, 0) ' Trägerpunkt
								dic_Punktcode.Add(2, 0) ' Trägerpunkt
								dic_Punktcode.Add(3, 1) ' Polygon
								dic_Punktcode.Add(4, 2) ' orthogonaler Kleinpunkt
							Case Berechnung.Typdefinitionen.Ziele_erfassen
								dic_Punktcode.Add(1, 0) ' Trägerpunkt
								dic_Punktcode.Add(2, 0) ' Trägerpunkt
								dic_Punktcode.Add(3, 1) ' Polygon
								dic_Punktcode.Add(4, 2) ' orthogonaler Kleinpunkt
								dic_Punktcode.Add(5, 3) ' Handmaß
								dic_Punktcode.Add(6, 4) ' Kurzzeichen
								dic_Punktcode.Add(7, 5) ' Polar-Ziel
						End Select
						' noch Broken Line angedacht

						' Punktcodes sind nur in diesen Berechnungsarten vorhanden.
						If dic_Punktcode.Count > 0 Then
							For i_Schritt As Integer = 0 To (l_Berechnungsschritte.Count - 1)
								' nicht andere Dinge aus vorherigen Versionen
								If l_Berechnungsschritte(i_Schritt).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Punktcodes_Version) = False Then
									' Only steps without a Punktcodes_Version are touched. Marking
									' them with version 1 keeps this block from mapping a step
									' twice and selects them for the next block.
									Quell_Zahl = CInt(l_Berechnungsschritte(i_Schritt).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
									' Codes that are 0, or that are absent from the map, keep
									' their value and stay unversioned.
									If Quell_Zahl > 0 AndAlso dic_Punktcode.TryGetValue(Quell_Zahl, Ziel_Zahl) Then
										If Transaction_selber_begonnen = False Then
											Transaction_Begin()
											Transaction_selber_begonnen = True
										End If
										l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CStr(Ziel_Zahl))
										l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcodes_Version, "1")
										l_Berechnungsschritte(i_Schritt).Speichern(Me)
									End If
								End If
							Next
						End If
					Next
				End If

				' Flagge auf bereits aktualisiert setzen
				setParameter("2012031301", "1")

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					GC_Release(100, 25)
				End If

			End If
			'########################################################
			If getParameter("2013050201", "0") <> "1" Then
				' Vorhandene neue Polygoncodierungen neu anordnen

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					' Second remap, applied only to steps marked with version 1, which are then
					' marked with version 2. The maps include 0, so a step with code 0 is still
					' rewritten with version 2. For target capture, 1→3, 3→5, 4→2 and 5→6; for
					' Bogenschnitt and the other types of the first group, 1 becomes 2.
					Dim l_Berechnung As List(Of Berechnung) = getBerechnungen()
					Dim l_Berechnungsschritte As List(Of Berechnungsschritt)
					Dim Quell_Zahl As Integer
					Dim Ziel_Zahl As Integer
					For i_Berechnung As Integer = 0 To (l_Berechnung.Count - 1)
						l_Berechnungsschritte = getBerechnungsschritte(l_Berechnung(i_Berechnung).ID)
						Dim dic_Punktcode As New Dictionary(Of Integer, Integer)
						Select Case l_Berechnung(i_Berechnung).Typ
							Case Berechnung.Typdefinitionen.Bogenschnitt,
								Berechnung.Typdefinitionen.Geraden_Parallelenschnitt,
								Berechnung.Typdefinitionen.GPS_erfassen,
								Berechnung.Typdefinitionen.Kreis_Geradenschnitt,
								Berechnung.Typdefinitionen.Kreisbogenberechnung,
								Berechnung.Typdefinitionen.Transformation
								dic_Punktcode.Add(0, 0) ' Trägerpunkt (unbenutzt)
								dic_Punktcode.Add(1, 2) ' Polygon
							Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
								dic_Punktcode.Add(0, 0) ' Trägerpunkt (unbenutzt)
								dic_Punktcode.Add(1, 1) ' Polygon
								dic_Punktcode.Add(2, 2) ' orthogonaler Kleinpunkt
							Case Berechnung.Typdefinitionen.Ziele_erfassen
								dic_Punktcode.Add(0, 0) ' Trägerpunkt (unbenutzt)
								dic_Punktcode.Add(1, 3) ' Handmaß
								dic_Punktcode.Add(2, 4) ' Kurzzeichen
								dic_Punktcode.Add(3, 5) ' Polar-Ziel
								dic_Punktcode.Add(4, 2) ' orthogonaler Kleinpunkt
								dic_Punktcode.Add(5, 6) ' Broken Line
						End Select

						' Punktcodes sind nur in diesen Berechnungsarten vorhanden.
						If dic_Punktcode.Count > 0 Then
							For i_Schritt As Integer = 0 To (l_Berechnungsschritte.Count - 1)
								' nicht andere Dinge aus vorherigen Versionen
								If l_Berechnungsschritte(i_Schritt).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcodes_Version) = "1" Then
									Quell_Zahl = CInt(l_Berechnungsschritte(i_Schritt).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
									If dic_Punktcode.TryGetValue(Quell_Zahl, Ziel_Zahl) Then
										If Transaction_selber_begonnen = False Then
											Transaction_Begin()
											Transaction_selber_begonnen = True
										End If
										l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CStr(Ziel_Zahl))
										l_Berechnungsschritte(i_Schritt).setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcodes_Version, "2")
										l_Berechnungsschritte(i_Schritt).Speichern(Me)
									End If
								End If
							Next
						End If
					Next
				End If

				' Flagge auf bereits aktualisiert setzen
				setParameter("2013050201", "1")

				' Nur, wenn es nicht bereits ein leeres Projekt ist!
				If ist_neues_Projekt = False Then
					GC_Release(100, 25)
				End If

			End If

		End If

		'########################################################
		If getParameter("2016120601", "0") <> "1" Then
			' Nur, wenn es nicht bereits ein leeres Projekt ist!
			If ist_neues_Projekt = False Then
				' 1. Die Tabelle HOEHENSTATI mit den Daten aus der XML ersetzen!
				Dim HSTs_Projekt_String As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("HSTs_Projekt", "").Trim
				' The project's height statuses come from a comma-separated parameter, and each
				' becomes a new HOEHENSTATI row. The parameters are read through the global
				' instance Globale_Objekte.SQL_Datenbankzugriff, while the rows are inserted
				' through this instance.
				Dim listHST As List(Of String) = String_zu_Generic_List(HSTs_Projekt_String, ",")
				Dim listHöhenstati As List(Of Höhenstatus) = Funktionen.Höhenstati_XML_einlesen

				Dim neuer_Höhenstatus As Höhenstatus
				For Each aktHST As String In listHST
					neuer_Höhenstatus = New Höhenstatus
					neuer_Höhenstatus.HST = aktHST

					' XML durchsuchen, falls bereits vorhanden. 
					For Each HST_XML As Höhenstatus In listHöhenstati
						' Description and undulation table are copied from the first XML entry
						' with the same HST.
						If HST_XML.HST = neuer_Höhenstatus.HST Then
							neuer_Höhenstatus.Bezeichner = HST_XML.Bezeichner
							neuer_Höhenstatus.Undulationstabelle = HST_XML.Undulationstabelle
							' Ein Eintrag aus dem XML reicht.
							Exit For
						End If
					Next

					' Alte Werte aus den früheren Parametern holen.
					Dim DB_Parameter_Undulationstabelle As String = Globale_Objekte.SQL_Datenbankzugriff.getParameter("geoidundulationstabelle", "")
					' A non-empty legacy project-wide undulation table overrides the XML value, so
					' every status receives that same table.
					If DB_Parameter_Undulationstabelle <> String.Empty Then
						neuer_Höhenstatus.Undulationstabelle = DB_Parameter_Undulationstabelle
					End If

					' In die Datenbank einfügen.
					InsertHöhenstatus(neuer_Höhenstatus)
				Next
			End If

			' Flagge auf bereits aktualisiert setzen
			setParameter("2016120601", "1")
		End If
		'########################################################
		If getParameter("2017042501", "0") <> "1" Then
			' "NULL" aus den Feldern YZIEL und XZIEL (der Beschriftungen) entfernen, da der String "NULL" in NULL umgewandelt werden soll, die Konvertierung für Strings beim Einlesen jedoch später erfolgt!

			' Nur, wenn es nicht bereits ein leeres Projekt ist!
			If ist_neues_Projekt = False Then
				Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
					' The text NULL in YZIEL and XZIEL becomes a real NULL, so BuildBeschriftungen
					' treats those targets as unset. MANUELL 0 and RADIUS 0 also become NULL,
					' matching what setLinie writes and what getLinien queries.
					cmd.CommandText = "UPDATE Beschriftungen SET YZIEL = NULL WHERE YZIEL = 'NULL'"
					Log(cmd.CommandText)
					cmd.ExecuteNonQuery()
					cmd.CommandText = "UPDATE Beschriftungen SET XZIEL = NULL WHERE XZIEL = 'NULL'"
					Log(cmd.CommandText)
					cmd.ExecuteNonQuery()

					cmd.CommandText = "UPDATE Linien SET Manuell = NULL WHERE Manuell = 0"
					Log(cmd.CommandText)
					cmd.ExecuteNonQuery()

					cmd.CommandText = "UPDATE Linien SET Radius = NULL WHERE Radius = 0"
					Log(cmd.CommandText)
					cmd.ExecuteNonQuery()
				End Using
			End If

			' Flagge auf bereits aktualisiert setzen
			setParameter("2017042501", "1")
		End If
		'########################################################
		If ist_neues_Projekt = False Then
			'########################################################
			' Bisher wurde beim Stapel-Import vergessen, den Einzelpunkt als Berechnungsschritt in die Datenbank zu übernehmen.
			' Nur, weil die Datei-begonnen-Berechnung und GPS-Berechnung gleichzeitig geladen wurden und beide
			' die selbe Datei-ID hatten, unterschied sich ebenfalls die Berechnung vom "realen Leben", in der der
			' Einzelpunkt als Berechnungsschritt bei GPS-Punkten existiert. Wird nun die Datei-begonnen-Berechnung mit
			' der sich darin befindlichen GPS-Punkt-Berechnung zusammengeführt, verschwindet die alte nutzlos gewordene
			' Datei-begonnen-Berechnung.

			' Alle Berechnungen auslesen, auf Dateiebene GPS-Berechnungen suchen, prüfen, ob sich innerhalb dieser Datei
			' noch eine Datei-begonnen-Berechnung befindet und falls ja, die GPS-Berechnung der Datei-begonnen-Berechnung
			' zuschlagen.
			Dim Index_zu_löschender_Berechnung As Integer
			' Runs for every existing project on each call. Within each file, the first GPS
			' capture calculation in the list becomes the target; every later GPS capture of that
			' file hands its steps over to the target and is deleted. For example, GPS
			' calculations 12, 15 and 20 in one file end up as 12 holding the steps of all three,
			' while 15 and 20 are deleted.
			Dim Es_muss_aktualisiert_werden As Boolean = False
			Dim listBerechnungsdateiIndizes As List(Of String) = getBerechnungsdateiIndizes()
			For i_Index As Integer = 0 To listBerechnungsdateiIndizes.Count - 1
				Dim listBerechnungen As List(Of Berechnung) = getBerechnungen(listBerechnungsdateiIndizes(i_Index))
				' 0 means that no target has been chosen yet.
				Index_zu_löschender_Berechnung = 0
				' Es soll nur eine Berechnung geben, die als GPS-Berechnung läuft und dann eine Datei-begonnen-Berechnung. Wir können hier also sofort abbrechen, wenn eine Berechnung gelöscht werden soll, da sowie alle weiteren GPS-Berechnungen der aktuellen Datei relevant sind.
				For i_Berechnung As Integer = 0 To listBerechnungen.Count - 1
					If listBerechnungen(i_Berechnung).Typ = Berechnung.Typdefinitionen.GPS_erfassen Then
						If Index_zu_löschender_Berechnung = 0 Then
							' Es existiert noch keine "bedrohte" Datei-begonnen-Berechnung (Es darf ohnehin nur eine geben.)
							Index_zu_löschender_Berechnung = listBerechnungen(i_Berechnung).ID
						Else
							If Transaction_selber_begonnen = False Then
								Transaction_Begin()
								Transaction_selber_begonnen = True
							End If
							' Die GPS-Berechnung der Datei-begonnen-Berechnung zuschlagen.
							Es_muss_aktualisiert_werden = True
							Dim listBerechnungsschritte As List(Of Berechnungsschritt) = getBerechnungsschritte(listBerechnungen(i_Berechnung).ID)
							For i_Berechnungsschritt As Integer = 0 To listBerechnungsschritte.Count - 1
								' Steps of type GPS_erfassen_Ausgangswerte are deleted instead of
								' moved, so the target keeps only its own steps of that type.
								If listBerechnungsschritte(i_Berechnungsschritt).Typ <> Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte Then
									listBerechnungsschritte(i_Berechnungsschritt).gehört_zu_Berechnung_ID = Index_zu_löschender_Berechnung
									listBerechnungsschritte(i_Berechnungsschritt).Speichern(Me)
								Else
									' Berechnungsschritte vom Typ GPS_erfassen_Ausgangswerte löschen.
									listBerechnungsschritte(i_Berechnungsschritt).Löschen(Me)
								End If
							Next
							listBerechnungen(i_Berechnung).Löschen()
						End If
					End If
				Next
			Next
			If Es_muss_aktualisiert_werden Then
				GC_Release(100, 25)
			End If
			'########################################################
			' Falls der Datei-begonnen-Berechnungsschritt aus irgendwelchen Gründen gelöscht wurde,
			' diesen LMZ-Messstapelindex-bezogen neu einfügen.
			Dim listBerechnungsdateiIndizes_2 As List(Of String) = getBerechnungsdateiIndizes()
			' Repairs files whose calculations lack a file start calculation.
			For i_Index As Integer = 0 To listBerechnungsdateiIndizes_2.Count - 1
				Dim listBerechnungen As List(Of Berechnung) = getBerechnungen(listBerechnungsdateiIndizes_2(i_Index))
				If listBerechnungen.Count > 0 Then
					' Prüfen, ob sich die Berechnung Datei-begonnen in der Liste befindet.
					Dim Einträge_Dateibeginn_vorhanden As Boolean = False
					For i As Integer = 0 To listBerechnungen.Count - 1
						If listBerechnungen(i).Typ = Berechnung.Typdefinitionen.Dateibeginn Then
							Einträge_Dateibeginn_vorhanden = True
							Exit For
						End If
					Next
					' Fehlt der Berechnungsschritt "Datei-Anfang", so muss dieser eingefügt werden.
					If Einträge_Dateibeginn_vorhanden = False Then
						If Transaction_selber_begonnen = False Then
							Transaction_Begin()
							Transaction_selber_begonnen = True
						End If
						' The new calculation must take an ID below the file's first calculation.
						' Starting one below that ID, the loop walks down to the first ID that has
						' no BERECHNUNGEN row; soft-deleted rows still occupy their IDs. For
						' example, if the first calculation is 50, row 49 exists and 48 is
						' missing, the file start gets ID 48. If the first ID is 1, or every lower
						' ID is taken, nothing is inserted.
						Dim id_neuer_Berechnungsschritt As Integer = 0 ' zum Start der Suche

						' Beim ersten Eintrag allgemein nach rückwärts suchen, wo der Dateianfang liegt
						' und diesen dann voranschreiben. Theoretisch ist es möglich, dass die ersten Datensätze
						' gar nicht vorhanden sind.
						If listBerechnungen(0).ID > 1 Then
							Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
								For i2 As Integer = listBerechnungen(0).ID - 1 To 1 Step -1
									cmd.CommandText = "SELECT * FROM BERECHNUNGEN WHERE ID = " & i2
									Log(cmd.CommandText)
									' ExecuteScalar returns Nothing when no row has that ID.
									Dim cmd_ID As Object = cmd.ExecuteScalar
									If cmd_ID Is Nothing Then
										id_neuer_Berechnungsschritt = i2
										Exit For
									End If
								Next
							End Using
						End If

						If id_neuer_Berechnungsschritt > 0 Then
							' Werte des Dateibeginns hinzufügen
							Dim neue_Berechnung As New Berechnung(listBerechnungen(0).Datei, Berechnung.Typdefinitionen.Dateibeginn)
							' The file start copies the file and the date from the first
							' calculation of the list.
							neue_Berechnung.Datum = listBerechnungen(0).Datum

							' Neuen Berechnungsschritt als Ersatzteil einfügen
							neue_Berechnung.Speichern()
							Using cmd As New SQLiteCommand(_SQL.SQL_Connection)
								' Saving assigns a fresh rowid, and the row is then moved to the
								' free ID found above.
								cmd.CommandText = "UPDATE BERECHNUNGEN SET ID = " & id_neuer_Berechnungsschritt & " WHERE ID = " & neue_Berechnung.ID
								Log(cmd.CommandText)
								cmd.ExecuteNonQuery()
							End Using
						Else
							' Without a free lower ID, the file is left without a file start
							' calculation.
							If Debugger.IsAttached Then Debugger.Break()
							' Ab irgendeinem Zeitpunkt gab es auch keinen Dateianfang mehr in der Datenbank.
						End If
					End If
				End If
			Next
			'########################################################
		End If
		' Commits only when one of the migration steps opened the transaction.
		If Transaction_selber_begonnen = True Then
			Transaction_Commit()
		End If
	End Sub
#End Region
End Class
