' Handles the project list of the main form: deleting one or several project database files,
' renaming a project, sorting the list by header clicks and showing the current GPS position. Most
' actions share the same state: the grid's selected row, the name of the open project in
' Projektname and the multi-delete flag. Each action ends by calling Projekte_auflisten to rebuild
' the list. Deletion always calls BACKUP_Projekt_löschen before File.Delete. Deleting or renaming
' the open project also deals with its temporary working copy in Globale_Objekte.SQL_Datenbank.
Option Strict Off
Option Explicit On

Imports Resco.Controls.SmartGrid
Imports NorbeTia.Basis.Funktionen
Imports System.IO
Imports NorbeTia.Basis.Konstanten
Imports NorbeTia.Schnittstellen.Funktionen
Imports NorbeTia.Basis.Geometrie
Imports NorbeTia.GeodätischeSchnittstellen
Imports NorbeTia.NorbeTia_Formeln
Imports NorbeTia.Tachymeter.Alrinor
Imports NorbeTia.Tachymeter.Selvatro
Imports InTheHand.Net.Bluetooth
Imports MideVo_Controls.ImageButton_MideVo
Imports NorbeTia.Platforminfo.Funktionen
Imports Resco.MessageBox
Imports NorbeTia.Basis.Funktionen.Meldungen
Imports NorbeTia.Basis.Funktionen.Projektverwaltung
Imports NorbeTia.Basis.Funktionen.Berechnung
Imports NorbeTia.Basis.Funktionen.Elektronischer_Tageslogbuchauszug
Imports NorbeTia.Basis.Funktionen.Datenbanken

Imports Softlock
Imports MideVo_Controls.PNR_Ansicht_Status_mit_Einfrieren
Imports MideVo_Controls.UserControl_MideVo

Imports NorbeTia.Basis.Klassen

Imports NorbeTia.Basis.Funktionen.AutoCAD

Imports OpenNETCF
Imports OpenNETCF.Windows.Forms
Imports MideVo_Controls
Imports System.Security.Cryptography

Partial Public Class frmMain
    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' IComparer for System.IO.FileInfo objects, ordered by last write time or by file name,
    ''' ascending by default. Both arguments must be FileInfo instances, or the CType calls in
    ''' Compare throw. Passing Nothing makes the property access throw instead.
    ''' </summary>
    Public Class Sorter_FileInfo_Änderungsdatum
        Implements System.Collections.IComparer

        ''' <summary>
        ''' Column choice for Compare, stored as 0 for the project name and 1 for the modification
        ''' date.
        ''' </summary>
        Enum mögliche_Sortierungen
            Projektname = 0
            Änderungsdatum = 1
        End Enum
        ''' <summary>
        ''' Defaults to sorting by modification date, so a new sorter orders by LastWriteTime unless
        ''' the caller changes this field.
        ''' </summary>
        Public Sortierung_nach_Spalte As mögliche_Sortierungen = mögliche_Sortierungen.Änderungsdatum

        ''' <summary>
        ''' Direction choice; descending is produced by swapping the arguments in Compare, not by
        ''' negating the result.
        ''' </summary>
        Enum mögliche_Sortierrichtungen
            Aufsteigend = 0
            Absteigend = 1
        End Enum
        ''' <summary>
        ''' Defaults to ascending, so the oldest file or the alphabetically first name comes first.
        ''' </summary>
        Public Sortierrichtung As mögliche_Sortierrichtungen = mögliche_Sortierrichtungen.Aufsteigend

        ''' <summary>
        ''' Returns a negative number when x sorts before y, zero when equal, positive otherwise.
        ''' Example: x written at 10:00 and y at 11:00 gives a negative result ascending; descending
        ''' swaps the arguments and gives a positive result, so y comes first.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            ' The casts fail for any object that is not a FileInfo, so the comparer only works on
            ' lists of FileInfo.
            Dim FileInfo_x As System.IO.FileInfo = CType(x, System.IO.FileInfo)
            Dim FileInfo_y As System.IO.FileInfo = CType(y, System.IO.FileInfo)

            Dim IntegerCompareResult As Integer

            ' If the field holds a value outside both enum members, no case matches and 0 is
            ' returned, so all files compare as equal.
            Select Case Sortierung_nach_Spalte
                Case mögliche_Sortierungen.Änderungsdatum
                    If Sortierrichtung = mögliche_Sortierrichtungen.Aufsteigend Then
                        ' Date.Compare on LastWriteTime compares local timestamps; two files
                        ' written at the same tick compare as 0 and keep no defined order.
                        IntegerCompareResult = Date.Compare(FileInfo_x.LastWriteTime, FileInfo_y.LastWriteTime)
                    Else
                        IntegerCompareResult = Date.Compare(FileInfo_y.LastWriteTime, FileInfo_x.LastWriteTime)
                    End If
                Case mögliche_Sortierungen.Projektname
                    If Sortierrichtung = mögliche_Sortierrichtungen.Aufsteigend Then
                        ' String.Compare with two arguments uses the current culture and is
                        ' case-sensitive. Name includes the extension, for example "Baustelle.db"
                        ' against "baustelle.db".
                        IntegerCompareResult = String.Compare(FileInfo_x.Name, FileInfo_y.Name)
                    Else
                        IntegerCompareResult = String.Compare(FileInfo_y.Name, FileInfo_x.Name)
                    End If
            End Select

            Return IntegerCompareResult

        End Function

    End Class


    ''' <summary>
    ''' Delete button handler with two modes selected by the multi-delete flag. Single mode deletes
    ''' the grid's current project after two confirmations, or switches to multi mode. Multi mode
    ''' deletes every checked row in one pass and then leaves multi mode.
    ''' </summary>
    Private Sub cmdProjekt_löschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProjekt_löschen.Click

        ' When multi mode is active, the same button deletes the checked rows instead of the
        ' current one.
        If _GridBerechnungsdateien_Multi_Löschmodus_aktiv = False Then

            ' With True the helper returns the full file path and with False the bare project
            ' name. An empty path means no row is chosen, and the handler only refocuses the grid.
            Dim Absoluter_Pfad As String = In_Grid_Gewähltes_Projekt(True)
            If Absoluter_Pfad <> "" Then
                Dim Gewähltes_Projekt As String = In_Grid_Gewähltes_Projekt(False)

                ' The comparison uses the default binary Option Compare, so the check is
                ' case-sensitive against the name of the open project.
                If Gewähltes_Projekt <> Projektname Then
                    ' Projekt ist nicht geöffnet, kann also zu 100% gelöscht werden

                    If Absoluter_Pfad <> "" Then

                        ' The choice list returns the index of the pressed button: 0 deletes, 1
                        ' switches to multi-select, and anything else cancels. The default index 2
                        ' makes cancel the preselected answer.
                        Dim Löschfrage As Integer = Messagebox_mit_Auswahlliste_anzeigen("Möchten Sie das Projekt '" & Gewähltes_Projekt & "' löschen?", 2, {"Löschen", "mehrere Projekte auswählen", "Abbrechen"}, 2)

                        If Löschfrage = 0 Then

                            ' Second confirmation with index 1 ("Abbrechen") preselected, so only
                            ' an explicit "Löschen" (index 0) proceeds.
                            Dim Antwort As Integer = Messagebox_mit_Auswahlliste_anzeigen("Projekt '" & Gewähltes_Projekt & "' unwiderruflich löschen?", 1, {"Löschen", "Abbrechen"}, 1)
                            If Antwort = 0 Then
                                ' The backup runs first and is keyed by the file name without
                                ' extension, e.g. "Baustelle" for "...\Baustelle.db". If the
                                ' backup throws, the Catch is reached before File.Delete, so the
                                ' file stays.
                                Try
                                    ' Backup der ganzen Projektdaten durchführen:
                                    BACKUP_Projekt_löschen(System.IO.Path.GetFileNameWithoutExtension(Absoluter_Pfad))
                                    ' Löschen durchführen:
                                    System.IO.File.Delete(Absoluter_Pfad)
                                    ' Receives the full path of the deleted .db file, not the bare
                                    ' project name.
                                    Löschen_Fotopfad_prüfen(Absoluter_Pfad)

                                    ' The list is rebuilt only on success; on failure the error
                                    ' dialog is shown and the grid keeps its old rows.
                                    Projekte_auflisten()
                                Catch ex As Exception
                                    ' The dialog names the project, so the user sees which
                                    ' deletion failed.
                                    Fehlerdialog(ex, "Fehler beim Löschen des Projekts '" & Gewähltes_Projekt & "'!")
                                End Try
                            End If

                        ElseIf Löschfrage = 1 Then
                            'auf Multi-Löschen Anforderungen anpassen
                            GridBerechnungsdateien_Multi_Löschmodus(True)

                            ' After switching to multi mode, the previously selected row is
                            ' pre-checked. Column 0 holds the check state as the string "True".
                            ' The guard skips this when no cell is selected or ActiveRowIndex is
                            ' -1.
                            If GridProjekte.SelectedCell IsNot Nothing AndAlso GridProjekte.ActiveRowIndex >= 0 Then
                                GridProjekte.Rows(GridProjekte.ActiveRowIndex).StringData(0) = "True"
                                GridProjekte.Refresh()
                            End If

                        Else
                            ' Löschabbruch

                        End If

                    End If

                Else
                    ' Projekt ist geöffnet, kann also nur in Ausnahmefällen gelöscht werden
                    Dim Antwort As Microsoft.VisualBasic.MsgBoxResult
                    ' Deleting the open project needs an extra Yes/No question with Button2 (No)
                    ' as the default, before the usual final confirmation.
                    Antwort = Messagebox_mit_Standardbuttons_anzeigen("Das gewählte Projekt ist aktuell geöffnet - wirklich löschen?", _
                                                                     MessageBoxButtons.YesNo, _
                                                                     MessageBoxDefaultButton.Button2, _
                                                                     MessageBoxIcon.Question, _
                                                                     CType(-1, MessageBoxDefaultButton))

                    If Antwort = MsgBoxResult.Yes Then
                        ' Same final choice-list confirmation as for a closed project, with
                        ' "Abbrechen" preselected.
                        Dim Antwort_endgültig As Integer = Messagebox_mit_Auswahlliste_anzeigen("Projekt '" & Gewähltes_Projekt & "' unwiderruflich löschen?", 1, {"Löschen", "Abbrechen"}, 1)
                        If Antwort_endgültig = 0 Then
                            Try
                                ' Backup der ganzen Projektdaten durchführen:
                                BACKUP_Projekt_löschen(System.IO.Path.GetFileNameWithoutExtension(Absoluter_Pfad))
                                ' Löschen durchführen:
                                System.IO.File.Delete(Absoluter_Pfad)
                                ' Receives the full path of the deleted file, as in the
                                ' closed-project branch.
                                Löschen_Fotopfad_prüfen(Absoluter_Pfad)

                                'Löschen der Projektdatei, Schließen des Projektes
                                Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                                ' The temporary working copy is discarded before Projektname is
                                ' cleared. This leaves no project counted as open and nothing
                                ' referring to the deleted database; _Vorwahl_Dateiname is also
                                ' reset.
                                Projektname = ""
                                Projekte_auflisten()
                                GridProjekte.Focus()
                                _Vorwahl_Dateiname = ""
                            Catch ex As Exception
                                ' On failure the list is rebuilt and the handler leaves early, so
                                ' _Auftragsnummern_Wahl_Zwingen is not set.
                                Fehlerdialog(ex, "Fehler beim Löschen des aktuellen Projekts '" & Gewähltes_Projekt & "'!")
                                Projekte_auflisten()
                                GridProjekte.Focus()
                                Exit Sub
                            End Try

                            ' Erst Auftragsnummer eintragen und wählen, sobald Projekt in der Liste angewählt wird:
                            _Auftragsnummern_Wahl_Zwingen = True
                        End If
                    End If

                End If
            End If

        Else
            ' Multi-Löschen
            Dim Zu_löschende_Projekte As New List(Of String)

            ' Collects the checked rows before deleting anything. The later deletion loop works on
            ' this list, not on the grid, which gets rebuilt inside the loop.
            For i As Integer = 0 To GridProjekte.Rows.Count - 1
                ' Only the exact string "True" counts as checked; column 1 holds the project name,
                ' trimmed of padding.
                If GridProjekte.Rows(i).StringData(0) = "True" Then
                    Zu_löschende_Projekte.Add(GridProjekte.Rows(i).StringData(1).Trim())
                End If
            Next

            ' With nothing checked, only a hint is shown and multi mode stays active, so the user
            ' can check rows and press again.
            If Zu_löschende_Projekte.Count <= 0 Then

                Messagebox_mit_Standardbuttons_anzeigen("Bitte haken Sie mindestens ein Projekt zum Löschen an!", _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxDefaultButton.Button1, _
                                                        MessageBoxIcon.None, _
                                                        CType(-1, MessageBoxDefaultButton))

            Else
                ' Benutzer fragen, ob Löschvorgang fortgesetzt werden soll

                Dim Frage_Text As String
                ' Singular wording for one project and plural wording with the count otherwise,
                ' e.g. "die 3 gewählten Projekte".
                If Zu_löschende_Projekte.Count = 1 Then
                    Frage_Text = "Möchten Sie das Projekt '" & Zu_löschende_Projekte(0) & "' wirklich löschen?"
                Else
                    Frage_Text = "Möchten Sie die " & CStr(Zu_löschende_Projekte.Count) & " gewählten Projekte wirklich löschen?"
                End If

                Dim Frage As Microsoft.VisualBasic.MsgBoxResult
                Frage = Messagebox_mit_Standardbuttons_anzeigen(Frage_Text, _
                                                                MessageBoxButtons.YesNo, _
                                                                MessageBoxDefaultButton.Button2, _
                                                                MessageBoxIcon.Question, _
                                                                CType(-1, MessageBoxDefaultButton))
                ' Confirmation has two stages. More than one project gets a second Yes/No naming
                ' the count; exactly one gets the same choice list as single mode. Refusing either
                ' stage exits with multi mode still active.
                If Frage = MsgBoxResult.Yes Then

                    If Zu_löschende_Projekte.Count > 1 Then
                        Dim Antwort As Microsoft.VisualBasic.MsgBoxResult
                        Antwort = Messagebox_mit_Standardbuttons_anzeigen("Mit JA löschen Sie unwiderruflich " & CStr(Zu_löschende_Projekte.Count) & " Projekte." & _
                                                                         Environment.NewLine & _
                                                                         Environment.NewLine & _
                                                                         "Fortfahren?", _
                                                                         MessageBoxButtons.YesNo, _
                                                                         MessageBoxDefaultButton.Button2, _
                                                                         MessageBoxIcon.Question, _
                                                                         CType(-1, MessageBoxDefaultButton))

                        If Antwort <> MsgBoxResult.Yes Then
                            GridProjekte.Focus()
                            Exit Sub
                        End If
                    ElseIf Zu_löschende_Projekte.Count = 1 Then

                        Dim Antwort As Integer = Messagebox_mit_Auswahlliste_anzeigen("Projekt '" & Zu_löschende_Projekte(0) & "' unwiderruflich löschen?", 1, {"Löschen", "Abbrechen"}, 1)
                        If Antwort <> 0 Then
                            'Benutzerabbruch
                            GridProjekte.Focus()
                            Exit Sub
                        End If
                    End If

                    ' The form is disabled during the loop to block input while files are removed;
                    ' it is re-enabled only around the question about the open project.
                    Me.Enabled = False
                    Dim Anzahl_Gelöschte_Projekte As Integer
                    ' Each project is handled in its own Try, so a failure on one is logged and
                    ' the loop continues with the next. Me.Enabled is therefore restored after the
                    ' loop.
                    For i As Integer = 0 To Zu_löschende_Projekte.Count - 1
                        Try
                            ' The path is rebuilt from DatenPfad plus the name and ".db", e.g.
                            ' "Baustelle" becomes DatenPfad\Baustelle.db. A name with no such file
                            ' is skipped and not counted.
                            Dim Absoluter_Pfad As String = System.IO.Path.Combine(DatenPfad, Zu_löschende_Projekte(i) & ".db")
                            If IO.File.Exists(Absoluter_Pfad) Then
                                ' The open project needs its own confirmation inside the loop.
                                ' Deleting it is counted in Anzahl_Gelöschte_Projekte like any
                                ' other project.
                                If Zu_löschende_Projekte(i) = Projektname Then
                                    ' Enabled briefly so the message box can be answered, then
                                    ' disabled again for the remaining iterations.
                                    Me.Enabled = True
                                    Dim Antwort As Microsoft.VisualBasic.MsgBoxResult
                                    Antwort = Messagebox_mit_Standardbuttons_anzeigen("Das Projekt '" & Zu_löschende_Projekte(i) & "' ist aktuell geöffnet - unwiderruflich löschen?", _
                                                                                     MessageBoxButtons.YesNo, _
                                                                                     MessageBoxDefaultButton.Button2, _
                                                                                     MessageBoxIcon.Question, _
                                                                                     CType(-1, MessageBoxDefaultButton))
                                    Me.Enabled = False
                                    ' Answering No keeps the open project and leaves it out of the
                                    ' count.
                                    If Antwort = MsgBoxResult.Yes Then
                                        ' Backup der ganzen Projektdaten durchführen:
                                        BACKUP_Projekt_löschen(System.IO.Path.GetFileNameWithoutExtension(Absoluter_Pfad))
                                        ' Löschen durchführen:
                                        System.IO.File.Delete(Absoluter_Pfad)
                                        'Löschen der Projektdatei, Schließen des Projektes
                                        Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                                        Projektname = ""
                                        ' Rebuilding the grid here is harmless to the loop,
                                        ' because the names were already copied into
                                        ' Zu_löschende_Projekte.
                                        Projekte_auflisten()
                                        GridProjekte.Focus()
                                        _Vorwahl_Dateiname = ""
                                        _Auftragsnummern_Wahl_Zwingen = True
                                        ' The flag forces choosing an order number next, as in the
                                        ' single-delete branch.
                                        Anzahl_Gelöschte_Projekte += 1
                                    End If
                                Else
                                    '  Eigentlicher Löschvorgang
                                    ' Backup der ganzen Projektdaten durchführen:
                                    BACKUP_Projekt_löschen(System.IO.Path.GetFileNameWithoutExtension(Absoluter_Pfad))
                                    ' Löschen durchführen:
                                    System.IO.File.Delete(Absoluter_Pfad)
                                    ' Counted only after File.Delete returns; a project whose
                                    ' backup or deletion throws is not counted.
                                    Anzahl_Gelöschte_Projekte += 1
                                End If

                            End If
                        Catch ex As Exception
                            ' Errors in multi mode go to the log file instead of a dialog, so one
                            ' failing project does not interrupt the batch.
                            Fehler_Log_Datei_schreiben(ex, "Fehler beim Löschen des Projektes '" & Zu_löschende_Projekte(i) & "'!", False)
                        End Try

                    Next
                    Me.Enabled = True

                    'Erfolgsmeldung
                    If Anzahl_Gelöschte_Projekte = 1 Then
                        ' Exactly one deletion uses the singular text. Any other count, including
                        ' 0 when all failed or were skipped, uses "n Projekte gelöscht."
                        Messagebox_mit_Standardbuttons_anzeigen("Ein Projekt gelöscht.", _
                                                                MessageBoxButtons.OK, _
                                                                MessageBoxDefaultButton.Button1, _
                                                                MessageBoxIcon.None, _
                                                                CType(-1, MessageBoxDefaultButton))
                    Else
                        Messagebox_mit_Standardbuttons_anzeigen(CStr(Anzahl_Gelöschte_Projekte) & " Projekte gelöscht.", _
                                                                MessageBoxButtons.OK, _
                                                                MessageBoxDefaultButton.Button1, _
                                                                MessageBoxIcon.None, _
                                                                CType(-1, MessageBoxDefaultButton))
                    End If
                    ' Multi mode is left and the list rebuilt only after a batch ran; the early
                    ' exits above keep multi mode.
                    GridBerechnungsdateien_Multi_Löschmodus(False)
                    Projekte_auflisten()
                End If

            End If
        End If

        ' Every path that reaches the end returns focus to the project grid.
        GridProjekte.Focus()

    End Sub

    ''' <summary>
    ''' The save button does exactly what choosing a project in the list does.
    ''' </summary>
    Private Sub cmdSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSpeichern.Click
        Projekt_ausgewählt()
    End Sub

    ''' <summary>
    ''' Renames by copying the .db file to the new name and deleting the old one. For the open
    ''' project it first writes back the working copy, then re-points the database and Projektname
    ''' to the new file.
    ''' </summary>
    Private Sub cmdProjekt_umbenennen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProjekt_umbenennen.Click

        Dim Absoluter_Pfad As String = In_Grid_Gewähltes_Projekt(True)
        If Absoluter_Pfad <> "" Then
            Dim Gewähltes_Projekt As String = In_Grid_Gewähltes_Projekt(False)

            ' The input box is prefilled with the current name; returning it unchanged or empty
            ' leads to no action below.
            Dim neuer_Name As String = Inputbox("'" & Gewähltes_Projekt & "' umbenennen in:", True, Gewähltes_Projekt, "", False, Nothing, 0, False)

            ' The character check runs before any path is built from the name.
            If Not ist_gültiger_Dateiname(neuer_Name) Then
                ' Rejected names leave the file untouched and end the handler after refocusing the
                ' grid.
                Messagebox_mit_Standardbuttons_anzeigen("Der neue Projektname enthält unzulässige Zeichen!" & Environment.NewLine & Environment.NewLine & "Der Dateiname wird nicht geändert.", _
                                                        MessageBoxButtons.OK, _
                                                        MessageBoxDefaultButton.Button1, _
                                                        MessageBoxIcon.None, _
                                                        CType(-1, MessageBoxDefaultButton))
                GridProjekte.Focus()
                Exit Sub
            End If

            ' Renaming a closed project only moves the file; renaming the open one also rebinds
            ' the database.
            If Gewähltes_Projekt <> Projektname Then
                ' Projekt ist nicht geöffnet, kann also zu 100% umbenannt werden

                If neuer_Name <> "" AndAlso neuer_Name <> Gewähltes_Projekt Then
                    ' Umbenennung durchführen
                    neuer_Name = System.IO.Path.Combine(DatenPfad, neuer_Name & ".db")

                    ' An existing target is refused with a message. Copy with overwrite False
                    ' would also throw in that case. Copy runs before Delete, so the original
                    ' still exists if the copy fails.
                    If IO.File.Exists(neuer_Name) = False Then
                        System.IO.File.Copy(Absoluter_Pfad, neuer_Name, False)
                        System.IO.File.Delete(Absoluter_Pfad)

                        ' Receives full paths for both arguments, since neuer_Name was replaced by
                        ' the combined path.
                        Umbenennen_Fotopfad_anpassen(Absoluter_Pfad, neuer_Name)
                        Projekte_auflisten()
                    Else
                        ' neuer_Name already holds the full path here, so the message shows e.g.
                        ' DatenPfad\Neu.db rather than "Neu".
                        Messagebox_mit_Standardbuttons_anzeigen("Projekt '" & neuer_Name & "' ist bereits vorhanden!" & Environment.NewLine & Environment.NewLine & "Der Dateiname wird nicht geändert.", _
                                                                MessageBoxButtons.OK, _
                                                                MessageBoxDefaultButton.Button1, _
                                                                MessageBoxIcon.None, _
                                                                CType(-1, MessageBoxDefaultButton))
                    End If
                End If

            Else
                ' Projekt ist geöffnet, kann also nur in Ausnahmefällen umbenannt werden

                If neuer_Name <> "" AndAlso neuer_Name <> Gewähltes_Projekt Then
                    ' Umbenennung durchführen
                    neuer_Name = System.IO.Path.Combine(DatenPfad, neuer_Name & ".db")

                    ' Same existence check as for a closed project.
                    If IO.File.Exists(neuer_Name) = False Then

                        'Vor dem Umbenennen sollte der Bentuzer die Sicherheit haben, dass die Projektübertragung erfolgreich ist:
                        If Globale_Objekte.SQL_Datenbank.Temporärdatei_zurückspielen() = False Then
                            ' If the temporary working file cannot be written back, the handler
                            ' exits before any file is copied. The grid is not refocused on this
                            ' path.
                            Messagebox_mit_Standardbuttons_anzeigen("Die temporäre Arbeitsdatei konnte nicht zurückgespielt werden!" & Environment.NewLine & "Umbenennen wird abgebrochen.", _
                                                                    MessageBoxButtons.OK, _
                                                                    MessageBoxDefaultButton.Button1, _
                                                                    MessageBoxIcon.None, _
                                                                    CType(-1, MessageBoxDefaultButton))
                            Exit Sub
                        End If

                        ' The file copied is the one just updated by writing back the working
                        ' copy, so the renamed project holds the latest data.
                        System.IO.File.Copy(Absoluter_Pfad, neuer_Name, False)
                        System.IO.File.Delete(Absoluter_Pfad)

                        Umbenennen_Fotopfad_anpassen(Absoluter_Pfad, neuer_Name)

                        ' The working copy of the old name is discarded before a new one is made
                        ' for the renamed file.
                        Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                        Projekte_auflisten()

                        ' The program is re-pointed to the new file: database name, project path,
                        ' temp file name, a fresh working copy and reinitialised database, then
                        ' Projektname.
                        myfrmMain.Setze_Datenbanknamen(neuer_Name)
                        Datenbank_Projekt_Pfad = neuer_Name

                        ' Derived by replacing the extension. Example: "D:\Daten\Neu.db" becomes
                        ' "D:\Daten\Neu" followed by TempDateiendung. A dot is always found, since
                        ' ".db" was appended.
                        TempDateiname = neuer_Name.Substring(0, neuer_Name.LastIndexOf(".")) & Globale_Objekte.TempDateiendung

                        If IO.File.Exists(neuer_Name) Then
                            RemoveWriteProtection(neuer_Name)
                            ' Write protection is removed from the new file first, and the copy
                            ' overwrites any existing working copy at Datenbank_Temporär_Pfad.
                            System.IO.File.Copy(neuer_Name, Datenbank_Temporär_Pfad, True)
                        End If
                        ' The database is reopened on the working copy, not on the renamed .db
                        ' file.
                        Globale_Objekte.SQL_Datenbank.Init_Datenbank(Datenbank_Temporär_Pfad, Nothing, Nothing, True)

                        Dim Neue_Datei_Temp As New IO.FileInfo(TempDateiname)
                        TempDateiname = Neue_Datei_Temp.Name
                        ' Projektname is the temp file name minus the temp extension, e.g. "Neu"
                        ' plus TempDateiendung gives "Neu".
                        Projektname = Neue_Datei_Temp.Name.Substring(0, Neue_Datei_Temp.Name.Length - Globale_Objekte.TempDateiendung.Length)

                        ' Runs after Projektname is updated, so the displayed info uses the new
                        ' name.
                        Aktualisiere_Projektinfo()
                    Else
                        Messagebox_mit_Standardbuttons_anzeigen("Projekt '" & neuer_Name & "' ist bereits vorhanden!" & Environment.NewLine & Environment.NewLine & "Der Dateiname wird nicht geändert.", _
                                                                MessageBoxButtons.OK, _
                                                                MessageBoxDefaultButton.Button1, _
                                                                MessageBoxIcon.None, _
                                                                CType(-1, MessageBoxDefaultButton))
                    End If
                End If

            End If
        End If

        ' Focus returns to the grid on every path except the failed write-back.
        GridProjekte.Focus()

    End Sub


    Private Shared Sub Umbenennen_Fotopfad_anpassen(ByVal Projektname_alt As String, ByVal Projektname_neu As String)

    End Sub

    Private Shared Sub Löschen_Fotopfad_prüfen(ByVal Projektname As String)

    End Sub


    ''' <summary>
    ''' Sorting by header click. Column 0 (the check box column) is ignored. A new column starts
    ''' ascending, and clicking the same column again flips the direction. Example: sorted by column
    ''' 1, clicking column 2 gives column 2 ascending; clicking column 2 again gives descending.
    ''' </summary>
    Private Sub GridProjekte_HeaderClick(ByVal sender As Object, ByVal e As Resco.Controls.SmartGrid.CellEventArgs) Handles GridProjekte.HeaderClick

        If e.Cell IsNot Nothing Then
            '(nur wenn der Nutzer einen Header angeklickt hat)
            If e.Cell.ColumnIndex <> 0 Then
                '(cbHeader ist nicht sortierbar)

                If _Sortierung_nach_Spaltennr <> e.Cell.ColumnIndex Then
                    _Sortierung_nach_Spaltennr = e.Cell.ColumnIndex
                    _Sortierung_aufsteigend = True
                Else
                    _Sortierung_aufsteigend = Not _Sortierung_aufsteigend
                End If

                ' The list is rebuilt after the sort fields change, since only then do the new
                ' settings take effect.
                Projekte_auflisten()
            End If
        End If
    End Sub


    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        ' The close button reuses the order-number cancel handler, passing that button as sender.
        cmdAuftragsnr_Abbrechen_Click(cmdAuftragsnr_Abbrechen, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Shows the current GPS position and offers to open the graphic. The live antenna position is
    ''' preferred. Otherwise the stored device position is converted from latitude/longitude to UTM.
    ''' If neither exists, only a message is shown.
    ''' </summary>
    Private Sub cmdGPS_Position_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGPS_Position.Click

        Dim NetCom_Position As frmGPS_Messung.PNR_gemittelte_Koordinaten = Nothing

        ' The live position is used only when an antenna object exists, is connected and has a
        ' current position.
        If GPS_Antenne IsNot Nothing Then
            If GPS_Antenne.Antenne_verbunden Then
                If GPS_Position_aktuell IsNot Nothing Then
                    NetCom_Position = New frmGPS_Messung.PNR_gemittelte_Koordinaten

                    NetCom_Position.X = GPS_Position_aktuell.X
                    NetCom_Position.Y = GPS_Position_aktuell.Y
                    NetCom_Position.Z = GPS_Position_aktuell.Z
                End If
            End If
        End If

        If NetCom_Position Is Nothing Then
            If _GPSDevice_Datenspeicher IsNot Nothing AndAlso _GPSDevice_Datenspeicher.Position IsNot Nothing Then
                NetCom_Position = New frmGPS_Messung.PNR_gemittelte_Koordinaten

                ' Latitude and longitude go in, with NetCom_Position.Y and .X passed in that order
                ' as the targets.
                Koordinatentransformation_Geografisch_UTM(_GPSDevice_Datenspeicher.Position.Latitude, _GPSDevice_Datenspeicher.Position.Longitude, NetCom_Position.Y, NetCom_Position.X, True)
                ' Altitude is taken over without conversion.
                NetCom_Position.Z = _GPSDevice_Datenspeicher.Position.Altitude
            End If
        End If

        ' Reached only when neither the antenna nor the device store supplied a position.
        If NetCom_Position Is Nothing Then
            Messagebox_mit_Standardbuttons_anzeigen("Keine aktuelle GPS-Position verfügbar (Datenspeicher)!", _
                                                    MessageBoxButtons.OK, _
                                                    MessageBoxDefaultButton.Button1, _
                                                    MessageBoxIcon.None, _
                                                    CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If


        Dim Frage As MsgBoxResult
        ' Coordinates are shown with three decimals. OK opens the graphic, and Cancel, which is
        ' the default button, does nothing.
        Frage = Messagebox_mit_Standardbuttons_anzeigen("GPS-Position (Datenspeicher):" & _
                                                        Environment.NewLine & _
                                                        Environment.NewLine & _
                                                        "Y: " & NetCom_Position.Y.ToString("0.000") & Environment.NewLine & _
                                                        "X: " & NetCom_Position.X.ToString("0.000") & Environment.NewLine & _
                                                        "Z: " & NetCom_Position.Z.ToString("0.000") & Environment.NewLine & _
                                                        Environment.NewLine & _
                                                        "Position in Grafik anzeigen?", _
                                                        MessageBoxButtons.OKCancel, _
                                                        MessageBoxDefaultButton.Button2, _
                                                        MessageBoxIcon.Question, _
                                                        MessageBoxDefaultButton.Button2)
        If Frage = MsgBoxResult.Ok Then
            Grafik_aufrufen(True)
        End If

    End Sub

End Class
