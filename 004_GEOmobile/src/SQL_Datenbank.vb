''' <summary>
''' Manages one SQLite project file: it opens and configures the connection, checks and compacts the
''' file, creates the base schema and upgrades it step by step, and can copy a temporary working
''' copy back over the project file or delete it. Init_Datenbank is the entry point: a missing file
''' goes through Neue_Datenbank_erzeugen and then Datenbank_update, and an existing file goes
''' through CreateConnection and then Datenbank_update. All methods share SQL_Connection and
''' SQL_Dateiname, and they reach parameters and transactions through SQL_DB_Zugriff_lokal.
''' Schließe_Verbindungen must run before any file copy or delete, so the connection no longer holds
''' the file.
''' </summary>
Public NotInheritable Class SQL_Datenbank
    ''' <summary>
    ''' Access object set explicitly for this database; while it is Nothing, every call goes to the
    ''' global access object instead.
    ''' </summary>
    Private _SQL_DB_Zugriff As SQL_Datenbankzugriff
    Property SQL_DB_Zugriff As SQL_Datenbankzugriff
        Get
            Return _SQL_DB_Zugriff
        End Get
        Set(value As SQL_Datenbankzugriff)
            _SQL_DB_Zugriff = value
        End Set
    End Property
    ''' <summary>
    ''' Resolves which access object to use: the explicit one if set, otherwise the global one.
    ''' Transaction checks, parameter reads and writes, and rollback all go through here.
    ''' </summary>
    Private ReadOnly Property SQL_DB_Zugriff_lokal As SQL_Datenbankzugriff
        Get
            If _SQL_DB_Zugriff Is Nothing Then
                Return Globale_Objekte.SQL_Datenbankzugriff
            Else
                Return _SQL_DB_Zugriff
            End If
        End Get
    End Property
    ''' <summary>
    ''' Path that the connection string is built from; Init_Datenbank sets it before any connection
    ''' is opened.
    ''' </summary>
    Public SQL_Dateiname As String = ""
    Public SQL_Connection As SQLite.SQLiteConnection

    ''' <summary>
    ''' Commits any open transaction and closes the log stream first, then closes the connection on
    ''' a background thread. It waits for that thread by polling every 50 ms while pumping window
    ''' messages, so the UI keeps responding, and gives up after about 50 seconds.
    ''' </summary>
    Public Sub Schließe_Verbindungen(Optional nach_Abschluss_kurz_Warten As Boolean = True)
        If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then SQL_DB_Zugriff_lokal.Transaction_Commit()
        SQL_DB_Zugriff_lokal.LogFileStream_Schließen()
        ' Reset before the thread starts, so the wait loop below waits for this run and not for an
        ' earlier one that already set the flag.
        _Schließe_Verbindungen_Thread_abgeschlossen = False
        Dim t As New Threading.Thread(AddressOf Schließe_Verbindungen_Thread)
        t.IsBackground = True
        t.Start()
        Dim stW As New Stopwatch
        stW.Start()
        While Not _Schließe_Verbindungen_Thread_abgeschlossen AndAlso stW.ElapsedMilliseconds <= 50000
            Threading.Thread.Sleep(50)
            Application.DoEvents()
        End While
        stW.Stop()
        ' With a debugger attached, a close that took 5 seconds or longer stops here so the delay
        ' can be inspected.
        If Debugger.IsAttached AndAlso stW.ElapsedMilliseconds >= 5000 Then Debugger.Break()

        If nach_Abschluss_kurz_Warten Then Threading.Thread.Sleep(250) '##### Workaround, damit die Verbindung auch wirklich geschlossen ist.
    End Sub
    ''' <summary>
    ''' Set only by the closing thread and polled by Schließe_Verbindungen; it is the only signal
    ''' between the two.
    ''' </summary>
    Private _Schließe_Verbindungen_Thread_abgeschlossen As Boolean
    ''' <summary>
    ''' Close and Dispose are in separate Try blocks, so a failed Close still gets a Dispose
    ''' attempt. Each failure is only logged, and the done flag is set in every case so the waiting
    ''' loop ends.
    ''' </summary>
    Private Sub Schließe_Verbindungen_Thread()
        Try
            If SQL_Connection IsNot Nothing Then
                SQL_Connection.Close()
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Hinweis: DB-Connection konnte nicht korrekt geschlossen werden.", False)
        End Try
        Try
            If SQL_Connection IsNot Nothing Then
                SQL_Connection.Dispose()
                SQL_Connection = Nothing
            End If
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Hinweis: DB-Connection konnte nicht korrekt verworfen werden.", False)
        End Try
        ' Set last, after the connection has been released or the attempt has failed, so the
        ' waiting loop does not move on early.
        _Schließe_Verbindungen_Thread_abgeschlossen = True
    End Sub

    ''' <summary>
    ''' Copies the temporary working file over the project file and then backs up the project.
    ''' Returns True when there is nothing to do, that is no connection or a connection not opened
    ''' on the temporary file. Returns False only when an exception was logged.
    ''' </summary>
    Public Function Temporärdatei_zurückspielen() As Boolean
        Try
            If SQL_Connection IsNot Nothing Then
                ' The file is recognised by comparing the connection's DataSource, with ".db"
                ' appended, to the global temporary file name, ignoring case. For example,
                ' DataSource "work" is compared as "work.db".
                Dim SQL_DatenbankName_lower As String = (SQL_Connection.DataSource & ".db").ToLower
                If SQL_DatenbankName_lower = Globale_Objekte.TempDateiname.ToLower Then
                    ' The connection is closed before the copy so that the file is no longer held
                    ' open by this process while it is read.
                    If _Connection_Initialisiert Then Schließe_Verbindungen(True)

                    ' Overwrite is True, so an existing project file is replaced.
                    IO.File.Copy(Datenbank_Temporär_Pfad, Datenbank_Projekt_Pfad, True)
                    BACKUP_Projekt_sichern(IO.Path.GetFileNameWithoutExtension(Datenbank_Projekt_Pfad), True, Nothing)
                End If
            End If
            Return True
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Hinweis: Fehler beim Zurückspielen der temporären Arbeitsdatei!", False)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Closes the connection first so the files can be deleted. Failed deletes are logged and not
    ''' thrown, and GC_Release runs in every case.
    ''' </summary>
    Public Sub Temporärdatei_Löschen()
        If _Connection_Initialisiert Then Schließe_Verbindungen(True)
        Try
            If IO.File.Exists(Datenbank_Temporär_Pfad) Then IO.File.Delete(Datenbank_Temporär_Pfad)
            ' Also removes the leftover rollback journal that SQLite keeps next to the database
            ' file, named as the file plus "-journal".
            If IO.File.Exists(Datenbank_Temporär_Pfad & "-journal") Then IO.File.Delete(Datenbank_Temporär_Pfad & "-journal")
        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Hinweis: Fehler beim Löschen der temporären Arbeitsdatei!", False)
        End Try
        GC_Release(100, 25)
    End Sub

    Public Enum Option_Journal_Mode
        DELETE
        TRUNCATE
        PERSIST
        MEMORY
        OFF
    End Enum
    ''' <summary>
    ''' The integer values 0 to 3 are sent directly as the synchronous level, so the order must stay
    ''' OFF, NORMAL, FULL, EXTRA to match SQLite's numbering.
    ''' </summary>
    Public Enum Option_Synchronous
        OFF
        NORMAL
        FULL
        EXTRA
    End Enum
    Public Enum Option_locking_mode
        NORMAL
        EXCLUSIVE
    End Enum
    ''' <summary>
    ''' Also sent as integers 0 to 2 (default, file, memory), matching SQLite's temp_store
    ''' numbering, so the order must not change.
    ''' </summary>
    Public Enum Option_temp_Store
        DEF
        FILE
        MEMORY
    End Enum

    ''' <summary>
    ''' Returns a new connection that is already open on SQL_Dateiname; the caller owns it and must
    ''' close it.
    ''' </summary>
    Public Function SQL_Connection_aufbauen() As SQLite.SQLiteConnection
        Return New SQLite.SQLiteConnection("Data Source=" & SQL_Dateiname & ";Version=3;").OpenAndReturn
    End Function

    ''' <summary>
    ''' True once a connection has been opened here; it makes later opens and temp-file operations
    ''' close the old connection first.
    ''' </summary>
    Private _Connection_Initialisiert As Boolean
    Private Function CreateConnection(Optional ByVal Neue_Datenbank_erstellen As Boolean = False) As Boolean
        Try
            If _Connection_Initialisiert Then Schließe_Verbindungen(True)

            If Neue_Datenbank_erstellen Then SQLite.SQLiteConnection.CreateFile(SQL_Dateiname)
            SQL_Connection = SQL_Connection_aufbauen()
            _Connection_Initialisiert = True

            ' OrElse means the integrity check runs only when the INI flag is not "1"; with the
            ' flag set, the file is compacted without being checked.
            If Not Neue_Datenbank_erstellen Then
                'Temporäre Datenbankdatei komprimieren
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DB_Komprimieren_beim_Start) = "1" OrElse Not Datenbank_auf_Fehler_prüfen() Then
                    If Not Datenbank_komprimieren() Then Return False
                End If
            End If

            ' Applied after any compaction because Datenbank_komprimieren turns journaling and
            ' syncing off. These lines bring them back to TRUNCATE journaling, exclusive locking
            ' and EXTRA sync.
            PRAGMA_Journal_Mode(Option_Journal_Mode.TRUNCATE)
            PRAGMA_locking_mode(Option_locking_mode.EXCLUSIVE)
            PRAGMA_synchronous(Option_Synchronous.EXTRA)
            SQL_Connection.SetAvRetry(10, 200)

        Catch ex As Exception
            Fehlerdialog(ex, "Verbindungsaufbau zur Datenbank fehlgeschlagen (DB: '" & SQL_Dateiname & "')")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Runs SQLite's integrity check and returns False at the first result row that is neither
    ''' blank nor "ok". A healthy file yields the single row "ok", so the result is True.
    ''' </summary>
    Public Function Datenbank_auf_Fehler_prüfen() As Boolean
        Dim Datenbank_OK As Boolean = True
        Using cmd As New SQLite.SQLiteCommand("PRAGMA integrity_check", SQL_Connection)
            Using dtrReader As SQLite.SQLiteDataReader = cmd.ExecuteReader
                While dtrReader.Read
                    Dim val As String = CStr(dtrReader(0))
                    If val.Trim <> "" AndAlso val.Trim.ToLower <> "ok" Then
                        If Debugger.IsAttached Then Debugger.Break()
                        Datenbank_OK = False
                        Exit While
                    End If
                End While
            End Using
        End Using
        ' On failure it copies the project file, not SQL_Dateiname, to "_bak" only if no such copy
        ' exists yet, so a first backup is never overwritten by later checks.
        If Not Datenbank_OK AndAlso Not IO.File.Exists(Datenbank_Projekt_Pfad & "_bak") Then
            'Sicherung erstellen, bevor Datenbank bis zum Ende getestet wird bzw. bis der erste Fehler auftritt.
            IO.File.Copy(Datenbank_Projekt_Pfad, Datenbank_Projekt_Pfad & "_bak", True)
        End If
        Return Datenbank_OK
    End Function
    ''' <summary>
    ''' Opens its own short-lived connection to the given file, runs VACUUM and closes it, without
    ''' touching SQL_Connection. Exceptions are passed on to the caller unchanged.
    ''' </summary>
    Public Function Arbeitsdatei_nur_Journal_verarbeiten_und_wieder_schließen(ByVal Arbeitsdatei As String) As Boolean
        Try
            Using con As SQLite.SQLiteConnection = New SQLite.SQLiteConnection("Data Source=" & Arbeitsdatei & ";Version=3;").OpenAndReturn
                Using cmd As New SQLite.SQLiteCommand("VACUUM", con)
                    cmd.ExecuteNonQuery()
                End Using
                con.Close()
                Return True
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Sub PRAGMA_Journal_Mode(ByVal value As Option_Journal_Mode)
        If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then
            Exit Sub
        End If
        Dim val As String
        ' journal_mode takes a mode name, not a number, so each member is turned into its text;
        ' anything unexpected falls back to DELETE.
        Select Case value
            Case Option_Journal_Mode.DELETE : val = "DELETE"
            Case Option_Journal_Mode.PERSIST : val = "PERSIST"
            Case Option_Journal_Mode.TRUNCATE : val = "TRUNCATE"
            Case Option_Journal_Mode.MEMORY : val = "MEMORY"
            Case Option_Journal_Mode.OFF : val = "OFF"
            Case Else : val = "DELETE"
        End Select
        Using cmd As New SQLite.SQLiteCommand("PRAGMA journal_mode = " & val, SQL_Connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    Public Sub PRAGMA_locking_mode(ByVal value As Option_locking_mode)
        If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then
            Exit Sub
        End If
        ' When the INI value Sicherung_Aktiv is "1", EXCLUSIVE is turned into NORMAL, so SQLite
        ' releases its file lock at the end of each transaction instead of holding it for the
        ' whole connection.
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Aktiv) = "1" Then value = Option_locking_mode.NORMAL
        Dim val As String
        Select Case value
            Case Option_locking_mode.NORMAL
                val = "NORMAL"
            Case Option_locking_mode.EXCLUSIVE
                val = "EXCLUSIVE"
            Case Else : val = "NORMAL"
        End Select
        Using cmd As New SQLite.SQLiteCommand("PRAGMA locking_mode = " & val, SQL_Connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    Public Sub PRAGMA_synchronous(ByVal value As Option_Synchronous)
        If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then
            Exit Sub
        End If
        Using cmd As New SQLite.SQLiteCommand("PRAGMA synchronous = " & CStr(CInt(value)), SQL_Connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
    Public Sub PRAGMA_temp_Store(ByVal value As Option_temp_Store)
        If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then
            Exit Sub
        End If
        ' Same numeric mapping: FILE sends 1 and MEMORY sends 2.
        Using cmd As New SQLite.SQLiteCommand("PRAGMA temp_Store = " & CStr(CInt(value)), SQL_Connection)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Turns journaling and syncing off before VACUUM to reduce disk writes; CreateConnection
    ''' restores both afterwards. A failure shows a dialog and returns False, which makes
    ''' CreateConnection fail too.
    ''' </summary>
    Private Function Datenbank_komprimieren() As Boolean
        Try
            PRAGMA_Journal_Mode(Option_Journal_Mode.OFF)
            PRAGMA_synchronous(Option_Synchronous.OFF)
            PRAGMA_locking_mode(Option_locking_mode.EXCLUSIVE)
            Using cmd As New SQLite.SQLiteCommand("VACUUM", SQL_Connection)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Fehlerdialog(ex, "Komprimieren der Datenbank fehlgeschlagen (DB: '" & SQL_Dateiname & "')")
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Brings the schema up to DB_Version 12 one step at a time, then optionally checks the stored
    ''' values. Each step checks the stored version and writes the next one, so a single call runs
    ''' every pending step in order. On any exception it shows a dialog, rolls back an open
    ''' transaction and returns False.
    ''' </summary>
    Private Function Datenbank_update(ByVal Struktur_prüfen As Boolean, ByVal Daten_prüfen As Boolean, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing, Optional ByVal ist_neues_Projekt As Boolean = False, Optional ByVal DB_Parameter_Version_GEOINT As String = "") As Boolean
        Try
            If ctrlProgress IsNot Nothing Then
                ctrlProgress.itmInfotext.Text = "aktualisiere Projekt..."
                ctrlProgress.PerformStep(1)
            End If
            If Struktur_prüfen Then
                ' With no DB_Version stored, the default "1" makes this first step run, and each
                ' later read then sees the value the step before wrote. A new database therefore
                ' gets every table added here on top of the base schema. Example: a file at "4"
                ' skips the first three steps and runs 4→5, 5→6, 6→8, 8→9, 9→10, 10→11 and 11→12.
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "1") = "1" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "CREATE TABLE LINIEN(ID INTEGER PRIMARY KEY, PNR1 TEXT, PNR2 TEXT, RADIUS NUMERIC, ART TEXT)" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "2")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "2") = "2" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "CREATE TABLE BESCHRIFTUNGEN(ID INTEGER PRIMARY KEY, TXT TEXT, ART TEXT, Y NUMERIC, X NUMERIC, WINKEL NUMERIC)" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "3")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "3") = "3" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "CREATE TABLE FLAECHEN(ID INTEGER PRIMARY KEY, ART TEXT, YX TEXT)" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "4")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "4") = "4" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "ALTER TABLE Beschriftungen ADD COLUMN YZIEL NUMERIC" : cmd.ExecuteNonQuery()
                        cmd.CommandText = "ALTER TABLE Beschriftungen ADD COLUMN XZIEL NUMERIC" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "5")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "5") = "5" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "ALTER TABLE LINIEN ADD COLUMN MANUELL INTEGER DEFAULT 0" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "6")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "6") = "6" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        '##### Achsen
                        cmd.CommandText = "CREATE TABLE ACHSEN(ID INTEGER PRIMARY KEY, DATEI INTEGER, PNR_A TEXT, PNR_E TEXT, PNR_A_ALT INTEGER DEFAULT 0, PNR_E_ALT INTEGER DEFAULT 0, SOLL_X NUMERIC, SOLL_Y NUMERIC, SOLL_Z NUMERIC, MASS_A NUMERIC, MASS_E NUMERIC)" : cmd.ExecuteNonQuery()
                    End Using
                    ' This step writes 8, and the next check looks for 8.
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "8")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "8") = "8" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        '##### Undulationstabelle
                        cmd.CommandText = "CREATE TABLE HOEHENSTATI(ID INTEGER PRIMARY KEY, HST TEXT, BEZEICHNER TEXT, UNDULATIONSTABELLE TEXT)" : cmd.ExecuteNonQuery()
                    End Using
                    ' Forces the value check below after this step, even if the caller passed
                    ' Daten_prüfen as False.
                    Daten_prüfen = True
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "9")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "9") = "9" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "ALTER TABLE BERECHNUNGEN ADD COLUMN BEMERKUNG TEXT DEFAULT ''" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "10")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "10") = "10" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "ALTER TABLE BERECHNUNGEN ADD COLUMN GELOESCHT INTEGER DEFAULT 0" : cmd.ExecuteNonQuery()
                        cmd.CommandText = "ALTER TABLE BERECHNUNGEN ADD COLUMN GELOESCHT_DATUM TEXT" : cmd.ExecuteNonQuery()
                        cmd.CommandText = "ALTER TABLE BERECHNUNGSSCHRITTE ADD COLUMN GELOESCHT INTEGER DEFAULT 0" : cmd.ExecuteNonQuery()
                        cmd.CommandText = "ALTER TABLE BERECHNUNGSSCHRITTE ADD COLUMN GELOESCHT_DATUM TEXT" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "11")
                End If
                If SQL_DB_Zugriff_lokal.getParameter("DB_Version", "11") = "11" Then
                    Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                        cmd.CommandText = "ALTER TABLE BERECHNUNGEN ADD COLUMN UEBERTRAGUNGSDATUM TEXT" : cmd.ExecuteNonQuery()
                    End Using
                    SQL_DB_Zugriff_lokal.setParameter("DB_Version", "12")
                End If
            End If
            ' Runs after the structure steps, so the value checks see the final tables; the
            ' new-project flag and the stored program version are passed through from
            ' Init_Datenbank.
            If Daten_prüfen Then
                SQL_DB_Zugriff_lokal.Datenbankupdate_Werte_prüfen_und_aktualisieren(ist_neues_Projekt, DB_Parameter_Version_GEOINT)
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Datenbankupdate (DB: '" & SQL_Dateiname & "')")
            ' Both branches reach the same object that SQL_DB_Zugriff_lokal would return, and roll
            ' back only if a transaction is open.
            If SQL_DB_Zugriff Is Nothing Then
                If SQL_DB_Zugriff_lokal.Transaction_Aktiv Then SQL_DB_Zugriff_lokal.Transaction_Rollback()
            Else
                If SQL_DB_Zugriff.Transaction_Aktiv Then SQL_DB_Zugriff.Transaction_Rollback()
            End If
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Entry point: stores the file name and optional access object, then creates and upgrades a
    ''' new file, or opens and possibly upgrades an existing one. On the existing-file path it can
    ''' return early with the connection open and no update done.
    ''' </summary>
    Public Sub Init_Datenbank(ByVal SQL_DB_Dateiname As String, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing, Optional ByVal SQL_Datenbank_Zugriff As SQL_Datenbankzugriff = Nothing, Optional Datenbankupdate_ggf_durchführen As Boolean = True)
        SQL_Dateiname = SQL_DB_Dateiname
        If SQL_Datenbank_Zugriff IsNot Nothing Then SQL_DB_Zugriff = SQL_Datenbank_Zugriff
        ' New file: the base schema is created first, then a full update with the new-project flag
        ' set. The creating program version is then stored, and any error while storing it is
        ' ignored.
        If Not IO.File.Exists(SQL_Dateiname) Then
            If Neue_Datenbank_erzeugen() Then
                Datenbank_update(True, True, ctrlProgress, True, "")
                Try
                    SQL_DB_Zugriff_lokal.setParameter("DB_ErstelltMitProgrammversion", Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString)
                Catch ex As Exception
                End Try
            End If
        Else
            ' If the connection cannot be opened, nothing else happens; CreateConnection has
            ' already shown the error.
            If CreateConnection(False) Then
                If Datenbankupdate_ggf_durchführen Then
                    Dim Version_Parameter As String = SQL_DB_Zugriff_lokal.getParameter("Version_GEOINT", "")
                    If Version_Parameter.Trim <> "" Then
                        ' A stored value that is not a valid version string makes the Version
                        ' constructor throw out of this method, because nothing here catches it.
                        Dim pVersion_DB_Erstellt As New Version(Version_Parameter)
                        If pVersion_DB_Erstellt > Reflection.Assembly.GetExecutingAssembly.GetName.Version Then
                            'Vorsicht, die Datenbank wurde mit einer neueren Version erstellt!
                            Exit Sub
                        End If
                    End If
                    ' Reads from the access object used for this database.
                    ' Like the check above, it leaves the connection open and skips the
                    ' update.
                    If Not String.IsNullOrEmpty(SQL_DB_Zugriff_lokal.getParameter("NorbeTia2", "")) Then
                        'Vorsicht, die Datenbank wird gerade mit NorbeTia2 bearbeitet!
                        Exit Sub
                    End If
                    ' The stored program version is passed on, so the value check can take into
                    ' account which version wrote the file.
                    Datenbank_update(True, True, ctrlProgress, False, Version_Parameter)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates the file through CreateConnection(True), which skips the integrity check and
    ''' compaction, and then creates the base tables. Returns False when the connection fails or any
    ''' statement throws; the error is shown in a dialog.
    ''' </summary>
    Public Function Neue_Datenbank_erzeugen() As Boolean
        Try
            If CreateConnection(True) Then
                Using cmd As New SQLite.SQLiteCommand(SQL_Connection)
                    '##### Punkte
                    cmd.CommandText = "CREATE TABLE PUNKTE(ID INTEGER PRIMARY KEY, PNR TEXT, SY TEXT, OA TEXT, ABM TEXT)" : cmd.ExecuteNonQuery()
                    ' The later tables (LINIEN, BESCHRIFTUNGEN, FLAECHEN, ACHSEN, HOEHENSTATI) and
                    ' the extra columns are not created here; Datenbank_update adds them because a
                    ' new file has no DB_Version yet.
                    cmd.CommandText = "CREATE INDEX PUNKTE_IDX ON PUNKTE(ID)" : cmd.ExecuteNonQuery()

                    '##### Lagen
                    cmd.CommandText = "CREATE TABLE LAGEN(ID INTEGER PRIMARY KEY, PUNKT_ID INTEGER, LST TEXT, GST TEXT, KST TEXT, DES TEXT, Y NUMERIC, X NUMERIC, ALT INTEGER DEFAULT 0)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX LAGEN_IDX ON LAGEN(ID)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX LAGEN_PID ON LAGEN(PUNKT_ID)" : cmd.ExecuteNonQuery()

                    '##### Höhen
                    cmd.CommandText = "CREATE TABLE HOEHEN(ID INTEGER PRIMARY KEY, PUNKT_ID INTEGER, HST TEXT, Z NUMERIC, ALT INTEGER DEFAULT 0)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX HOEHEN_IDX ON HOEHEN(ID)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX HOEHEN_PID ON HOEHEN(PUNKT_ID)" : cmd.ExecuteNonQuery()

                    '##### PARAMETER
                    cmd.CommandText = "CREATE TABLE PARAMETER(ID INTEGER PRIMARY KEY, BEZ TEXT, WERT TEXT)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX PARAMETER_IDX ON PARAMETER(ID)" : cmd.ExecuteNonQuery()

                    '##### BERECHNUNGEN
                    cmd.CommandText = "CREATE TABLE BERECHNUNGEN(ID INTEGER PRIMARY KEY, DATEI TEXT, TYP INTEGER, DATUM TEXT, AKTIV INTEGER, INFO INTEGER)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX BERECHNUNGEN_DATEI ON BERECHNUNGEN(DATEI)" : cmd.ExecuteNonQuery()

                    '##### BERECHNUNGENSSCHRITTE
                    cmd.CommandText = "CREATE TABLE BERECHNUNGSSCHRITTE(ID INTEGER PRIMARY KEY, BERECHNUNG_ID INTEGER, TYP INTEGER, WERTE TEXT)" : cmd.ExecuteNonQuery()
                    cmd.CommandText = "CREATE INDEX BERECHNUNGSSCHRITTE_BERECHNUNG_ID ON BERECHNUNGSSCHRITTE(BERECHNUNG_ID)" : cmd.ExecuteNonQuery()

                    '##### LAGESTATI
                    cmd.CommandText = "CREATE TABLE LAGESTATI(ID INTEGER PRIMARY KEY, LST TEXT, ABB_VORSCHRIFT NUMERIC, RECHTSWERT NUMERIC, HOEHE NUMERIC, ERDRADIUS NUMERIC, FEHLERGRENZE TEXT)" : cmd.ExecuteNonQuery()

                End Using
            Else
                Return False
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Aufbau der neuen Datenbank fehlgeschlagen!")
            Return False
        End Try
        Return True
    End Function
End Class
