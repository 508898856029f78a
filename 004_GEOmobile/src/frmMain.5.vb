Imports Softlock

Partial Public Class frmMain
    Inherits MideVo_Controls.Form

    Private Sub tmrSekündlich_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSekündlich.Tick

        ' tmrSekündlich als Backup-Timer, in den Sekundentakt bzw. Millisekundentakt absolut 
        ' alles einzufügen was getimed werden soll

        tmrSekündlich.Enabled = False
        Geräteinformationen.Display_gesperrt = False

        ' Update-Batteriestatus: im Sekundentakt prüfen, ob sich der Batteriestand seit dem letzten Check
        ' geändert hat. Falls ja, dann wird ebenfalls der Balken neu gezeichnet.
        ' Damit kann zeitlich tmrAkku_und_Speicher_Tick entlastet werden
        _Batteriestatus_Refresh_Zähler += 1
        ' The battery is read only on every sixth tick.
        If _Batteriestatus_Refresh_Zähler > 5 Then
            ' Stays 100 when reading the battery fails, so a failed read is treated as a 100 %
            ' level in the comparison below.
            Dim NeuerAkkuStand As Byte = 100
            Try
                BatteryLife1.UpdateBatteryLife()
                NeuerAkkuStand = BatteryLife1.PowerStatus.BatteryLifePercent
            Catch ex As Exception
                If Diagnostics.Debugger.IsAttached Then
                    Diagnostics.Debugger.Break()
                End If
            End Try
            ' The bar is redrawn only when the level or the charging state changed since the last
            ' check.
            If NeuerAkkuStand <> _Batteriestatus_Refresh_letzter_AkkuStand OrElse _
                 Geräteinformationen.Batterie_wird_geladen <> _Batteriestatus_Refresh_Laden_aktiv Then
                BatteryLife1.Refresh()
            End If
            ' Stored after the comparison so the next check compares against this reading.
            _Batteriestatus_Refresh_letzter_AkkuStand = NeuerAkkuStand
            _Batteriestatus_Refresh_Laden_aktiv = Geräteinformationen.Batterie_wird_geladen
            _Batteriestatus_Refresh_Zähler = 0
        End If

        ' Ende:
        tmrSekündlich.Enabled = True

    End Sub

    ''' <summary>
    ''' With Erzwingen True, the Cancel button closes the form instead of returning to the open
    ''' project, and leftover working copies are searched for.
    ''' </summary>
    Public Sub Auftragsnummern_Dialog(ByVal Erzwingen As Boolean, Optional ByVal Vorwahl_Dateiname As String = "")

        ' Anzeigen des Formulars, in welchem die Projekte angezeigt, neu angelegt, geöffnet oder gelöscht werden können

        ' Erzwingen: soll der Dialog erzwungen werden, d.h. kann nicht abgebrochen werden (Abbrechen-Button ausgeblendet)?

        Dim Dateiname_ohne_Hochkommas As String
        Dim i As Integer

        Dim Dateiname_zu_öffnen As String
        Dim Datei_zu_öffnen As System.IO.FileInfo

        ' Kennzeichnen, ob der Dialog abbrechbar ist oder nicht (also durch ESC beendet wird)
        _Auftragsnummern_Wahl_Zwingen = Erzwingen

        ' neu einlesen der Auftragsnummern
        Projekte_auflisten()

        ' Projektverwaltung einblenden
        pnlProjektverwaltung.Enabled = True
        Projektverwaltung_anzeigen(True)

        ' Menupanel ausblenden und deaktivieren
        CtrlMenü1.Visible = False

        ' Arbeitsdateimodus löschen: wird am Ende / Abschluss der Auftragsnr-Wahl neu bestimmt
        _Arbeitsdateimodus = False
        _Arbeitsdateiname = ""
        lbArbeitsdatei.Visible = False
        lbArbeitsdatei.Enabled = False
        Bildschirm_Arbeitsdatei_anpassen(False)

        ' Vorwahldateinamen löschen
        _Vorwahl_Dateiname = ""
        If Vorwahl_Dateiname <> "" Then
            ' geg.: Dateinamen aus dem Vorwahlparameter ermitteln; wenn die Datei vorhanden ist, das Projekt vorwählen
            ' Schritt 1: Enthält der übergebene String (Dateiname) einen Pfad:
            Dateiname_zu_öffnen = ""
            ' The preselection is tried as given first, then relative to DatenPfad. If neither
            ' file exists, nothing is preselected and _Vorwahl_Dateiname stays empty.
            If System.IO.File.Exists(Vorwahl_Dateiname) Then
                Datei_zu_öffnen = New System.IO.FileInfo(Vorwahl_Dateiname)
                Dateiname_zu_öffnen = Datei_zu_öffnen.Name
            ElseIf System.IO.File.Exists(System.IO.Path.Combine(DatenPfad, Vorwahl_Dateiname)) Then
                Datei_zu_öffnen = New System.IO.FileInfo(System.IO.Path.Combine(DatenPfad, Vorwahl_Dateiname))
                Dateiname_zu_öffnen = Datei_zu_öffnen.Name
            End If

            ' Schritt 2: gefundenen Projektnamen visualisieren und merken:
            If Dateiname_zu_öffnen <> "" Then
                ' Combobox visualisieren
                For i = 0 To cmbAuftragsnr_Dateiname.Items.Count - 1
                    ' Combo entries are names without extension, so a match counts with or without
                    ' ".db", ignoring case. For example "A1.db" matches the entry "A1".
                    Dateiname_ohne_Hochkommas = cmbAuftragsnr_Dateiname.Items.Item(i).ToString.ToLower.Trim()
                    If Dateiname_ohne_Hochkommas = Dateiname_zu_öffnen.ToLower.Trim OrElse _
                            Dateiname_ohne_Hochkommas & ".db" = Dateiname_zu_öffnen.ToLower.Trim Then
                        cmbAuftragsnr_Dateiname.SelectedIndex = i
                        ' Remembers the combo entry, which has no extension. Projekt_ausgewählt
                        ' compares against it to return to this project without reopening it.
                        _Vorwahl_Dateiname = CType(cmbAuftragsnr_Dateiname.Items.Item(i), String)
                        Exit For                            ' es gibt nur einen Datensatz!
                    End If
                Next i
                For i = 0 To GridProjekte.Rows.Count - 1
                    If GridProjekte.Rows(i)(1).ToString.ToLower.Trim = Dateiname_zu_öffnen.ToLower.Trim OrElse _
                            GridProjekte.Rows(i)(1).ToString.ToLower.Trim & ".db" = Dateiname_zu_öffnen.ToLower.Trim Then
                        GridProjekte.EnsureVisible(i, 0)
                        GridProjekte.ActivateCell(i, 0)
                        Exit For
                    End If
                Next i
            End If
        End If

        ' Prüfen ob Arbeitsdatei vorhanden -> dann kann das Projekt nur geschlossen werden durch
        ' Wiederherstellung der Arbeitsdatei oder Löschen!
        If Erzwingen Then
            ' This relies on _Vorhandene_Dateien from the Projekte_auflisten call above, so that
            ' call must stay ahead of this check.
            Dim Arbeitsdateiname As String = Prüfen_ob_Arbeitsdatei_vorhanden()
            If Arbeitsdateiname.Trim <> "" Then
                _Arbeitsdateimodus = True
                _Arbeitsdateiname = Arbeitsdateiname
                Dim Arbeitsdatei_nur_name As New System.IO.FileInfo(Arbeitsdateiname)

                ' Label-Arbeitsdatei aktivieren
                lbArbeitsdatei.Text = "Arbeitsdatei '" & Arbeitsdatei_nur_name.Name & "' noch vorhanden!"
                lbArbeitsdatei.Visible = True
                lbArbeitsdatei.Enabled = True

                ' Bildschirm umwandeln auf Arbeitsdatei-Modus:
                Bildschirm_Arbeitsdatei_anpassen(True)

                If cmbAuftragsnr_Dateiname.Items.Count > 0 Then
                    ' Cuts the 7-character "_tmp.db" suffix to get the project name, e.g.
                    ' "A1_tmp.db" gives "A1". The name always ends in "_tmp.db" here because
                    ' Prüfen_ob_Arbeitsdatei_vorhanden returns only such files.
                    Dim Dateiname_zu_Arbeitsdatei As String = Arbeitsdatei_nur_name.Name.Substring(0, Arbeitsdatei_nur_name.Name.Length - Globale_Objekte.TempDateiendung.Length)
                    For i = 0 To cmbAuftragsnr_Dateiname.Items.Count - 1
                        ' Compared after trimming, with case taken into account.
                        If cmbAuftragsnr_Dateiname.Items.Item(i).ToString.Trim = Dateiname_zu_Arbeitsdatei.Trim Then
                            cmbAuftragsnr_Dateiname.SelectedIndex = i
                            Exit For
                        End If
                    Next i

                End If
            End If
        End If


        ' Focus setzen je nach Situation:
        If _Arbeitsdateimodus Then

            cmbAuftragsnr_Dateiname.Focus()

        Else

            If GridProjekte.Rows.Count > 0 Then
                GridProjekte.Focus()
                ' Projekte_auflisten has already activated a row, so the active row is kept.
                GridProjekte.ActivateCell(GridProjekte.ActiveRowIndex, 0)
            Else
                cmdProjekt_neu.Focus()
            End If

        End If

        ' Ende:

    End Sub

    ''' <summary>
    ''' Returns only the first working copy in the current sort order. If several exist, the others
    ''' are not reported here.
    ''' </summary>
    Private Function Prüfen_ob_Arbeitsdatei_vorhanden() As String

        ' Untersuchen, ob eine Arbeitsdatei noch vorhanden ist
        ' Rückgabe des Pfades und Dateinamens zu dieser Datei (nur wenn vorhanden, ansonsten leerer String)

        For i As Integer = 0 To _Vorhandene_Dateien.Length - 1
            If _Vorhandene_Dateien(i).Name.Trim.ToLower.EndsWith(Globale_Objekte.TempDateiendung) Then
                Return _Vorhandene_Dateien(i).FullName
            End If
        Next i
        Return String.Empty
    End Function

    ''' <summary>
    ''' Switches between two exclusive layouts. With a working copy, only the combo box, Save and
    ''' Cancel are offered, and the grid and project buttons are hidden. Without one, it is the
    ''' reverse.
    ''' </summary>
    Private Sub Bildschirm_Arbeitsdatei_anpassen(ByVal Arbeitsdatei_vorhanden As Boolean)

        If Not Arbeitsdatei_vorhanden Then
            ' Darstellung ohne Arbeitsdatei:

            cmdSpeichern.Visible = False
            cmdSpeichern.Enabled = False

            cmdAuftragsnr_Abbrechen.Visible = False
            cmdSchließen.Visible = True

            cmbAuftragsnr_Dateiname.Visible = False

            cmdProjekt_neu.Visible = True
            cmdProjekt_öffnen.Visible = True
            cmdProjekt_Info.Visible = True
            cmdProjekt_löschen.Visible = True
            cmdProjekt_umbenennen.Visible = True

            GridProjekte.Visible = True

            itmArbeitsdatei.Visible = False
        Else

            ' Darstellung mit Arbeitsdatei:

            cmdSpeichern.Visible = True
            cmdSpeichern.Enabled = True

            cmdAuftragsnr_Abbrechen.Visible = True
            cmdSchließen.Visible = False

            cmbAuftragsnr_Dateiname.Visible = True

            cmdProjekt_neu.Visible = False
            cmdProjekt_öffnen.Visible = False
            cmdProjekt_Info.Visible = False
            cmdProjekt_löschen.Visible = False
            cmdProjekt_umbenennen.Visible = False

            GridProjekte.Visible = False

            itmArbeitsdatei.Visible = True
            HeaderTitel2.Label = ""
        End If

    End Sub

    ''' <summary>
    ''' In working-file mode the typed combo text counts. Otherwise the grid selection counts.
    ''' </summary>
    Private ReadOnly Property gewähltes_Projekt As String
        Get
            ' gewähltes Projekt ermitteln und zurückgeben, je nach Arbeitsdateimodus oder Gridprojekt
            If _Arbeitsdateimodus Then
                Return cmbAuftragsnr_Dateiname.Text.Trim
            Else
                Return In_Grid_Gewähltes_Projekt(False)
            End If
        End Get
    End Property

    Private Sub Projekte_auflisten()

        ' Auflistung der Auftragsnummern = Projektdateien in der Combobox
        ' Pfad wird aus dem Konfigurationseintrag ermittelt

        Dim Auftragsnr_erw As String, Auftragsnr_ungültig As String, Auftragsnr_params As String
        Dim i As Integer
        Dim Dateiname_temporär As String

        ' Wartecursor setzen, falls noch nicht gesetzt
        Dim Cursor_Schon_gesetzt As Boolean = (System.Windows.Forms.Cursor.Current Is System.Windows.Forms.Cursors.WaitCursor)
        ' Sets the wait cursor only when no caller has set it yet, and resets it at the end only
        ' in that case, so an outer wait cursor survives. DoEvents lets the cursor be drawn before
        ' the slow file scan.
        If Not Cursor_Schon_gesetzt Then
            Cursor_Waitcursor()
            Application.DoEvents()
        End If

        ' Both the typed text and the chosen project are captured before the lists are cleared.
        ' They are used afterwards to restore the selection.
        Auftragsnr_ungültig = cmbAuftragsnr_Dateiname.Text
        Auftragsnr_params = gewähltes_Projekt

        GridProjekte.SuspendLayout()
        GridProjekte.BeginInit()
        GridProjekte.Rows.Clear()

        cmbAuftragsnr_Dateiname.SuspendLayout()
        cmbAuftragsnr_Dateiname.BeginUpdate()
        cmbAuftragsnr_Dateiname.Items.Clear()

        ' Kontrolle ob Arbeitsdateien noch vorhanden sind und keine richtige Datei hinter sich hergezogen wird:
        If Diagnostics.Debugger.IsAttached Then

            ' das folgend gekapselte ist Entwicklungsumgebung spezifisch:
            ' normalerweise, wenn das Programm immer richtig beendet wird, sind keine temporären Arbeitsdateien vorhanden.
            ' Wegen der Tests in der VS-IDE kann es sein, dass zwar die Originaldatei vorhanden ist, aber auch die Arbeitskopie vorhanden ist
            ' wegen Absturz (bei einem Absturz wird leider trotz entsprechendem Terminate-Code in der VS-IDE die Originaldatei nicht wie
            ' in einer Release-Runtime-Umgebung zurückgesichert):
            ' -> wandeln wir die <dateiname>_tmp-Dateien in die Originaldateinamen um:
            _Vorhandene_Dateien = (New System.IO.DirectoryInfo(DatenPfad)).GetFiles("*_tmp.db")

            ' Runs only under the debugger. A leftover "X_tmp.db" is renamed to "X.db" only when
            ' "X.db" does not exist.
            For i = 0 To _Vorhandene_Dateien.Length - 1
                Dateiname_temporär = _Vorhandene_Dateien(i).FullName().Replace(Globale_Objekte.TempDateiendung, ".db")
                If Not System.IO.File.Exists(Dateiname_temporär) Then
                    System.IO.File.Move(_Vorhandene_Dateien(i).FullName, Dateiname_temporär)
                End If
            Next

        End If

        ' The "*.db" pattern also returns the "_tmp.db" working copies. They stay in
        ' _Vorhandene_Dateien, which Prüfen_ob_Arbeitsdatei_vorhanden and Projekt_ausgewählt
        ' search, but the loop below keeps them out of the combo box and the grid.
        _Vorhandene_Dateien = New System.IO.DirectoryInfo(DatenPfad).GetFiles("*.db")

        If _Vorhandene_Dateien.Length > 0 Then

            ' Die Projektliste wird gemäß ihrer bisherigen Sortierung sortiert (Dateiname oder Änderungszeit):
            Try

                ' If sorting throws, the files keep the order GetFiles returned.
                Dim sortDatei As New Sorter_FileInfo_Änderungsdatum

                sortDatei.Sortierrichtung = If(_Sortierung_aufsteigend, Sorter_FileInfo_Änderungsdatum.mögliche_Sortierrichtungen.aufsteigend, Sorter_FileInfo_Änderungsdatum.mögliche_Sortierrichtungen.absteigend)
                ' Column 2 is the date column of the grid. Any other column number sorts by file
                ' name.
                sortDatei.Sortierung_nach_Spalte = If(_Sortierung_nach_Spaltennr = 2, Sorter_FileInfo_Änderungsdatum.mögliche_Sortierungen.Änderungsdatum, Sorter_FileInfo_Änderungsdatum.mögliche_Sortierungen.Projektname)

                Array.Sort(_Vorhandene_Dateien, sortDatei)

            Catch ex As Exception
            End Try

            For i = 0 To _Vorhandene_Dateien.Length - 1
                With _Vorhandene_Dateien(i)
                    If Not .Name.Trim.ToLower.EndsWith(Globale_Objekte.TempDateiendung) Then
                        ' Drops the extension, e.g. "A1.db" becomes "A1".
                        Auftragsnr_erw = .Name.Substring(0, .Name.Length - .Extension.Length)
                        cmbAuftragsnr_Dateiname.Items.Add(Auftragsnr_erw)
                        ' The row cells are the unchecked selection flag, the project name, and
                        ' the last write date as dd.MM.yyyy.
                        GridProjekte.Rows.Add(New Resco.Controls.SmartGrid.Row(New String() {"False", Auftragsnr_erw, .LastWriteTime.ToString("dd.MM.yyyy")}))
                    End If
                End With
            Next i
        End If

        cmbAuftragsnr_Dateiname.EndUpdate()
        cmbAuftragsnr_Dateiname.ResumeLayout()

        GridProjekte.EndInit()
        GridProjekte.ResumeLayout()

        If cmbAuftragsnr_Dateiname.Items.Count > 0 Then
            Try
                cmbAuftragsnr_Dateiname.SelectedIndex = 0
            Catch ex As Exception
            End Try
        End If

        ' Typed text overrides the first-item selection made just above.
        If Auftragsnr_ungültig <> "" Then
            cmbAuftragsnr_Dateiname.Text = Auftragsnr_ungültig
        End If

        If GridProjekte.Rows.Count > 0 Then
            Try
                ' The last row is activated as a fallback. The previously chosen project, if still
                ' listed, takes over below.
                GridProjekte.EnsureVisible(GridProjekte.Rows.Count - 1, 0)
                GridProjekte.ActivateCell(GridProjekte.Rows.Count - 1, 0)
            Catch
            End Try
        End If

        If Auftragsnr_params <> "" Then
            For i = 0 To GridProjekte.Rows.Count - 1
                ' Exact comparison, case included, against column 1 (the project name).
                If GridProjekte.Rows(i)(1).ToString = Auftragsnr_params Then
                    GridProjekte.EnsureVisible(i, 0)
                    GridProjekte.ActivateCell(i, 0)
                    Exit For
                End If
            Next i
        End If

        If Not Cursor_Schon_gesetzt Then
            Cursor_Default()
        End If

        ' Ende:

    End Sub

    Private Sub Projekt_ausgewählt()

        ' Nach einer Auftragsnummer-/Projektnummer-Wahl durch Klick (egal ob neue Projektnummer oder bestehende)
        ' immer hierher springen: Dateien der Auftragsnummer sollen geladen werden
        ' Parameter: Dateiname mit Endung "db"

        Dim Dateiname As String
        Dim i As Integer
        Dim Dateiname_temporär As String
        Dim Result As MsgBoxResult
        Dim Datenbankverbindung As SQL_Datenbank, gemerkter_Projektname As String
        Dim Berechnungsdateien As List(Of String)

        ' Guards against the handler running again while a project is being opened. The Finally
        ' block clears the flag on every path, including each Exit Sub inside the Try.
        If _Projekt_ausgewählt_läuft Then
            Exit Sub
        End If

        Try

            _Projekt_ausgewählt_läuft = True

            Dateiname = gewähltes_Projekt

            ' Kontrollen: ist ein Dateiname gewählt?
            If Dateiname = String.Empty Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie einen Dateinamen für das Projekt an.", _
                                              MessageBoxButtons.OK, _
                                              MessageBoxDefaultButton.Button1, _
                                              MessageBoxIcon.Hand, _
                                              CType(-1, MessageBoxDefaultButton))

                If _Arbeitsdateimodus Then
                    cmbAuftragsnr_Dateiname.Focus()
                Else
                    If GridProjekte.Rows.Count > 0 Then
                        GridProjekte.Focus()
                    Else
                        cmdProjekt_neu.Focus()
                    End If
                End If
                Exit Sub
            End If

            ' The preselected project is already loaded. Only the project manager is hidden, and
            ' no database is reopened.
            If _Vorwahl_Dateiname <> "" AndAlso Dateiname.Trim.ToLower = _Vorwahl_Dateiname.Trim.ToLower Then
                ' das bereits vorausgewählte Projekt wird gewählt und
                ' kann sofort geöffnet werden (wenn man durch ESC oder Cancel den Auftragsnummern-Dialog verlassen hat, 
                ' kehrt man gleich wieder zu diesem Projekt zurück)
                Aktualisiere_Projektinfo()
                Projektverwaltung_anzeigen(False)

                CtrlMenü1.Visible = True
                CtrlMenü1.Focus()
                Exit Sub
            End If

            ' Checks both with and without ".db" because grid and combo names carry no extension,
            ' e.g. "A1_tmp" is tested as "a1_tmp.db".
            If Dateiname.Trim.ToLower().EndsWith(Globale_Objekte.TempDateiendung) OrElse (Dateiname.Trim.ToLower() & ".db").EndsWith(Globale_Objekte.TempDateiendung) Then
                Messagebox_mit_Standardbuttons_anzeigen("Der gewählte Dateiname ist für NorbeTia reserviert." & _
                                              Environment.NewLine & _
                                              "Bitte geben Sie einen anderen Dateinamen für das Projekt an.", _
                                              MessageBoxButtons.OK, _
                                              MessageBoxDefaultButton.Button1, _
                                              MessageBoxIcon.Hand, _
                                              CType(-1, MessageBoxDefaultButton))

                If _Arbeitsdateimodus Then
                    cmbAuftragsnr_Dateiname.Focus()
                Else
                    If GridProjekte.Rows.Count > 0 Then
                        GridProjekte.Focus()
                    Else
                        cmdProjekt_neu.Focus()
                    End If
                End If
                Exit Sub
            End If


            ' Datei-Endung anfügen, falls nicht vorhanden
            ' (sollte bereits der Fall sein)
            If Not Dateiname.EndsWith(".db") Then
                Dateiname = Dateiname & ".db"
            End If

            ' Kontrolle eines unerwarteten Verlassens der letzten Auftragsnr 

            If Not _Arbeitsdateimodus Then

                ' bei der Auftragsnummernsuche: suche nach Arbeitsdatei:
                For i = 0 To _Vorhandene_Dateien.Length - 1
                    If _Vorhandene_Dateien(i).Name.Trim.ToLower = Dateiname.Trim.ToLower Then
                        ' Derives the working-copy path from the project file, e.g. "...\A1.db"
                        ' gives "...\A1_tmp.db".
                        Dateiname_temporär = _Vorhandene_Dateien(i).FullName.Substring(0, _Vorhandene_Dateien(i).FullName.LastIndexOf(".")) & Globale_Objekte.TempDateiendung
                        If System.IO.File.Exists(Dateiname_temporär) Then
                            Result = Messagebox_mit_Standardbuttons_anzeigen("Es wurde eine Arbeitsdatei des Projektes gefunden:" & Environment.NewLine & _
                                                   "Möchten Sie diese wiederherstellen? (im Normalfall empfohlen)", _
                                                   MessageBoxButtons.YesNoCancel, _
                                                   MessageBoxDefaultButton.Button1, _
                                                   MessageBoxIcon.None, _
                                                   CType(-1, MessageBoxDefaultButton))
                            ' Yes: the journal is processed first, then the working copy
                            ' overwrites the project file. If journal processing throws, it is
                            ' only logged and the copy still happens. The working copy itself
                            ' stays in place.
                            If Result = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                                ' nur journalisierte Arbeitsdateien bearbeiten!
                                Try
                                    Datenbankverbindung = New SQL_Datenbank
                                    Datenbankverbindung.Arbeitsdatei_nur_Journal_verarbeiten_und_wieder_schließen(Dateiname_temporär)
                                Catch ex As Exception
                                    Fehler_Log_Datei_schreiben(ex, "Fehler beim temporären Öffnen der letzten Arbeitsdatei!", False)
                                End Try
                                System.IO.File.Copy(Dateiname_temporär, _Vorhandene_Dateien(i).FullName, True)

                            ElseIf Result = Microsoft.VisualBasic.MsgBoxResult.No Then
                                ' Arbeitsdatei löschen
                                gemerkter_Projektname = Projektname ' Logdatei sichern
                                ' Projektname is switched for a moment so the log entry goes to
                                ' the log of the discarded working copy's project. It is restored
                                ' right after.
                                Projektname = System.IO.Path.GetFileName(Dateiname_temporär).Replace(Globale_Objekte.TempDateiendung, String.Empty)
                                Projekt_Logdatei_Eintrag("Arbeitsdatei wurde vom Benutzer verworfen!")
                                Projektname = gemerkter_Projektname
                                System.IO.File.Delete(Dateiname_temporär)

                            ElseIf Result = Microsoft.VisualBasic.MsgBoxResult.Cancel Then
                                ' Wahl abbrechen!
                                cmbAuftragsnr_Dateiname.Focus()
                                ' Cancel leaves without opening anything. The Finally block still
                                ' resets _Projekt_ausgewählt_läuft.
                                Exit Sub

                            End If
                        End If

                    End If
                Next i

            Else
                ' _Arbeitsdateimodus = True

                If System.IO.File.Exists(_Arbeitsdateiname) Then

                    ' Kontrollen:
                    Dim Projekt_als_Arbeitsdatei_noch_vorhanden As String = System.IO.Path.Combine(DatenPfad, Dateiname)

                    ' In working-file mode the target is the chosen name inside DatenPfad. If that
                    ' file exists and belongs to a different project, the user must confirm before
                    ' it is overwritten.
                    If System.IO.File.Exists(Projekt_als_Arbeitsdatei_noch_vorhanden) Then
                        ' Kontrollen:
                        ' - wenn die Arbeitsdatei (temporäre Datei) nicht in Originaldatei umgewandelt werden soll, wird ein 
                        ' erneutes Einbeziehen ihrer Daten verhindert, indem sie berücksichtigt aber gelöscht wird! 
                        ' hier wird kontrolliert ob der Benutzer wirklich die Originaldatei und somit alle nachfolgenden Daten
                        ' überspielen möchte:
                        Dim Projektname As String = System.IO.Path.GetFileName(_Arbeitsdateiname).Replace(Globale_Objekte.TempDateiendung, String.Empty).ToLower.Trim
                        Dim Projektname_Überspielen As String = Dateiname.Replace(".db", String.Empty).ToLower.Trim
                        If Projektname <> Projektname_Überspielen Then
                            ' A result of 1 means the second option, "Abbrechen", was chosen. That
                            ' aborts with no file changed.
                            If Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Möchten Sie wirklich das Projekt '" & _
                                                                   Projektname_Überspielen.ToUpper & _
                                                                   "' mit der Sicherungsdatei des Projektes '" & _
                                                                   Projektname.ToUpper & "' überschreiben?" & _
                                                                   Environment.NewLine & Environment.NewLine & _
                                                                   "Eventuell im Projekt '" & _
                                                                   Projektname_Überspielen.ToUpper & _
                                                                   "' vorhandene Daten (Punkte, Messungen etc.) gehen damit verloren!" & Environment.NewLine, _
                                                                    1, New String() {"Ja, überschreiben", "Abbrechen"}, 1) = 1 Then
                                ' Anwender hat gewünscht, den Umwandlungsvorgang abzubrechen
                                Exit Sub
                            End If
                        End If

                        Try
                            ' A failed delete is ignored, because the Copy below overwrites the
                            ' target anyway.
                            System.IO.File.Delete(Projekt_als_Arbeitsdatei_noch_vorhanden)
                        Catch ex As Exception
                        End Try
                    End If


                    Try
                        Datenbankverbindung = New SQL_Datenbank
                        Datenbankverbindung.Arbeitsdatei_nur_Journal_verarbeiten_und_wieder_schließen(_Arbeitsdateiname)
                    Catch ex As Exception
                        Fehler_Log_Datei_schreiben(ex, "Fehler beim temporären Öffnen der letzten Arbeitsdatei!", False)
                    End Try
                    ' Restores the project from the working copy, then removes the working copy.
                    ' The forced dialog below lists the files again, so the restored project then
                    ' shows up as a normal entry.
                    System.IO.File.Copy(_Arbeitsdateiname, Projekt_als_Arbeitsdatei_noch_vorhanden, True)
                    System.IO.File.Delete(_Arbeitsdateiname)

                End If

                ' The dialog is always reopened in forced mode here. No project is opened directly
                ' from working-file mode, even when the working copy had already vanished.
                Auftragsnummern_Dialog(True)
                Exit Sub
            End If
            ' Ende Kontrollen der Arbeitsdateien

            ' Kontrolle einer geöffneten Kopie der Datenkbank beenden
            ' und DB verwerfen
            If (Not Globale_Objekte.SQL_Datenbank Is Nothing) AndAlso Globale_Objekte.SQL_Datenbank.Temporärdatei_zurückspielen Then
                ' A temporary database copy still open from a previous project is discarded before
                ' the new project is opened.
                Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
            End If

            ' Projektfenster deaktivieren:
            pnlProjektverwaltung.Enabled = False

            ' Datenbankname setzen:
            Setze_Datenbanknamen(Gewähltes_Projekt_Dateiname)

            ' Zweig Projekt manuell geöffnet
            If Datenbank_Öffnen() Then
                tmrAkku_und_Speicher.Enabled = True
                Geo8_Austausch_Überprüfungen_aktivieren(False)

                Projektverwaltung_anzeigen(False)

                ' Meßstapel wählen, falls gewünscht:
                ' abbrechen und das Projekt schließen, wenn ESC gedrückt wird!!!
                MeßstapelIndex = 1
                ' More than one calculation file requires choosing a measurement set. Exactly one
                ' keeps MeßstapelIndex 1. None creates a starting entry with index 1.
                Berechnungsdateien = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes()
                If Berechnungsdateien.Count > 1 Then
                    Form_Dispose_x86(myfrmMeßstapel)
                    If myfrmMeßstapel Is Nothing Then
                        myfrmMeßstapel = New frmMeßstapel
                    End If
                    myfrmMeßstapel.Init(False)
                    If myfrmMeßstapel.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                        ' Cancelling the measurement-set choice discards the temporary copy and
                        ' forces the project manager again. From then on, Cancel there closes the
                        ' app.
                        If (Not Globale_Objekte.SQL_Datenbank Is Nothing) AndAlso Globale_Objekte.SQL_Datenbank.Temporärdatei_zurückspielen Then
                            Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                        End If

                        Projektverwaltung_anzeigen(True)
                        pnlProjektverwaltung.Enabled = True
                        _Vorwahl_Dateiname = String.Empty
                        _Auftragsnummern_Wahl_Zwingen = True
                        If GridProjekte.Rows.Count > 0 Then
                            GridProjekte.Focus()
                        Else
                            cmdAuftragsnr_Abbrechen.Focus()
                        End If

                        Geo8_Austausch_Überprüfungen_aktivieren(True)

                        Exit Sub
                    End If
                ElseIf Berechnungsdateien.Count = 0 Then
                    Dim myBerechnung = New Berechnung(CStr(MeßstapelIndex), Berechnung.Typdefinitionen.Dateibeginn)
                    myBerechnung.Speichern()
                End If

                ' Bei manueller Projektanwahl:
                If myfrmParameter Is Nothing Then
                    myfrmParameter = New frmParameter(True)
                End If
                myfrmParameter.ReInit(True)
                ' Cancelling the parameters returns to the forced project manager. Clearing
                ' Projektname and raising the changed event keeps the measurement-program
                ' selection from being called again.
                If myfrmParameter.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    Cursor_Waitcursor()

                    Projektverwaltung_anzeigen(True)

                    ' Kopie der Datenbank zurückspielen und Temporärdatei löschen
                    If (Not Globale_Objekte.SQL_Datenbank Is Nothing) AndAlso Globale_Objekte.SQL_Datenbank.Temporärdatei_zurückspielen Then
                        Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                    End If

                    pnlProjektverwaltung.Enabled = True
                    _Vorwahl_Dateiname = String.Empty
                    _Auftragsnummern_Wahl_Zwingen = True

                    ' --> Projektname muss noch gelöscht werden, weil frmWahlMessprogramm sonst nochmal aufgerufen wird
                    Projektname = String.Empty

                    ' --> Triggern eines Projekt_gewechselt-Events, weil Projektname = "" ist
                    Projekt_gewechselt_Event_auslösen()

                    If GridProjekte.Rows.Count > 0 Then
                        GridProjekte.Focus()
                    Else
                        cmdAuftragsnr_Abbrechen.Focus()
                    End If

                    Geo8_Austausch_Überprüfungen_aktivieren(True)

                    Cursor_Default()

                    Exit Sub

                ElseIf Springe_zu_Neuauswertung Then
                    If myfrmMesswerteEditieren Is Nothing Then
                        Cursor_Waitcursor()
                        myfrmMesswerteEditieren = New frmMesswerte_Editieren()
                        Cursor_Default()
                    End If
                    ' The editor form is disposed after each use and created again next time.
                    myfrmMesswerteEditieren.ShowDialog()
                    myfrmMesswerteEditieren.Dispose()
                    myfrmMesswerteEditieren = Nothing

                    ' Reset so the jump to re-evaluation happens only once.
                    Springe_zu_Neuauswertung = False
                End If

                Aktualisiere_Projektinfo()

                Me.Activate()

                ' Top-Menüpanel anzeigen & deaktivieren
                CtrlMenü1.Visible = True
                CtrlMenü1.Focus()

                Geo8_Austausch_Überprüfungen_aktivieren(True)
            Else
                ' Opening failed, so the panel is enabled again to allow another choice.
                pnlProjektverwaltung.Enabled = True

                ' Focus auf cmdAuftragsnr_Abbrechen setzen:
                cmdAuftragsnr_Abbrechen.Focus()

            End If

        Catch ex As Exception
            ' Fehlerlog-Datei schreiben
            Fehlerdialog(ex, "Fehler beim Öffnen des Projekts!")
        Finally

            _Projekt_ausgewählt_läuft = False

        End Try

        ' Ende: 
    End Sub

    ''' <summary>
    ''' Handles three cases in turn: leaving grid multi-delete mode, leaving or closing the project
    ''' manager, or discarding a working copy.
    ''' </summary>
    Private Sub cmdAuftragsnr_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAuftragsnr_Abbrechen.Click

        ' Auftragsnr-Dialog abbrechen: 
        '   - falls Arbeitsdateimodus, dann die Arbeitsdatei verwerfen,
        '   - ansonsten wird das Projektfenster verborgen und auf den Zustand vor Aufruf des Dialogs gesetzt

        Dim Result As MsgBoxResult, gemerkter_Projektname As String

        ' Kontrollen, ob die Projektwahl nicht noch als Arbeitsdatei im Hintergrund existiert bzw. durch unterbrochenes Programmverhalten
        ' (Absturz oder gewaltsames Beenden des Programmes) 

        If Not _Arbeitsdateimodus Then
            ' manuelle Wahl durch Anwender abbrechen:

            If _GridBerechnungsdateien_Multi_Löschmodus_aktiv Then
                ' Only leaves multi-delete mode. The project manager stays open.
                GridBerechnungsdateien_Multi_Löschmodus(False)
                Exit Sub
            End If

            ' das Fenster darf nur abgebrochen werden, sofern das Programm bereits mit einer Auftragsnummer
            ' eine Weile gearbeitet hat (Auftragsnummern_Dialog() wurde mit Erzwingen = False aufgerufen)
            If Not _Auftragsnummern_Wahl_Zwingen Then
                Projektverwaltung_anzeigen(False)
                CtrlMenü1.Visible = True
                CtrlMenü1.Focus()
            Else
                ' In forced mode no project is open to return to, so the form is closed.
                Close()
            End If

        Else

            ' Arbeitsdatei löschen (verwerfen) und neues Formular öffnen:
            Result = Messagebox_mit_Standardbuttons_anzeigen("Arbeitsdatei wirklich verwerfen?" & Environment.NewLine & _
                                           Environment.NewLine & _
                                           "ACHTUNG: alle bei der letzten Verwendung des Projektes gemachten Änderungen / Messungen" _
                                            & Environment.NewLine & "gehen damit verloren!", _
                                           MessageBoxButtons.YesNo, _
                                           MessageBoxDefaultButton.Button2, _
                                           MessageBoxIcon.None, _
                                           CType(-1, MessageBoxDefaultButton))
            ' The default button is No. Yes logs the discard for that project, deletes the working
            ' copy and shows the forced dialog again.
            If Result = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                gemerkter_Projektname = Projektname ' Logdatei sichern
                Projektname = System.IO.Path.GetFileName(_Arbeitsdateiname).Replace(Globale_Objekte.TempDateiendung, String.Empty)
                Projekt_Logdatei_Eintrag("Arbeitsdatei wurde vom Benutzer verworfen!")
                Projektname = gemerkter_Projektname

                System.IO.File.Delete(_Arbeitsdateiname)
                Auftragsnummern_Dialog(True)
            Else
                ' verwerfen abgebrochen: beenden!
                ' dann kommt die Eigenabfrage auch nicht beim Schließen des Programmes:
                Beenden_ohne_Nachfrage = True
                Close()
            End If

        End If

        ' Ende:
    End Sub

End Class
