' Event handlers and helpers of the main form that prepare and launch the self-update, move geoid
' undulation tables onto a connected device or into the local Parameter folder, start support
' tools, install a Windows Mobile shortcut, back up project databases and refresh a combobox and
' the remark list. Device work follows one pattern: disable the form, show a marquee or progress
' form, Connect, copy, Disconnect, then re-enable the form even after errors. Tablet_Version
' switches most paths between local folders and a device addressed through the shared Device
' object. Failures go to Fehlermeldung; a few cleanup steps swallow their own errors so the form
' is never left disabled.
Imports System.IO
Imports System.IO.Compression
Imports OpenNETCF.Desktop.Communication
Imports System.Threading

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "private Elemente"

#End Region

    Private Sub cmdUpdate_Download_Click(sender As Object, e As EventArgs) Handles cmdUpdate_Download.Click
        ' The tablet build and the desktop build each look for their own updater executable; this
        ' name is used in the search and in every error text below.
        Dim Programmname As String = If(Tablet_Version, "NorbeTia Tablet Update.exe", "NorbeTia Update.exe")
        Try
            ' When a forced update is allowed, the user must confirm first: OK calls
            ' Versionsdatei_löschen and continues, and Cancel leaves the click without changing
            ' anything.
            If Update_kann_erzwungen_werden = True Then
                If GsMessageBox.Show("Aktuelle Version erneut herunterladen?", "Sicherheitsabfrage", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then
                    Versionsdatei_löschen()
                Else
                    Exit Sub
                End If
            End If

            ' With unsaved changes, Yes saves through cmdOK's click handler before continuing, No
            ' continues without saving, and Cancel aborts. The DialogResult is compared as
            ' MsgBoxResult, whose Yes and Cancel have the same numeric values.
            If Dirty = True Then
                Dim res As MsgBoxResult = GsMessageBox.Show("Änderungen speichern?", "Sicherheitsabfrage", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Select Case res
                    Case MsgBoxResult.Yes
                        cmdOK.PerformClick()
                    Case MsgBoxResult.Cancel : Exit Sub
                End Select
            End If

            ' Every running process is checked before anything is started; the first process that
            ' blocks the update ends the click.
            Dim aProcesses() As Process = Process.GetProcesses
            For i = 0 To aProcesses.Length - 1
                ' Process names are compared lower-cased, without the extension. After a
                ' successful kill, the one-second pause gives the process time to exit, and
                ' Continue For skips the NorbeTia check for it. A process that ended after the
                ' listing has no name to read any more (Mono reads it only now): it is neither.
                Dim Prozessname As String = String.Empty
                ' Only InvalidOperationException is swallowed here; any other error while reading
                ' the name reaches the outer Catch and Fehlermeldung.
                Try : Prozessname = aProcesses(i).ProcessName.ToLower.Trim : Catch ex As InvalidOperationException : End Try
                If Prozessname = "mymobiler" Then
                    Try
                        ' If the kill is refused, for example for lack of rights, the user is told
                        ' to close the program by hand and the update stops.
                        aProcesses(i).Kill()
                        System.Threading.Thread.Sleep(1000)
                        Continue For
                    Catch ex As Exception
                        GsMessageBox.Show("Das Programm 'MyMobiler' muss vor dem Update beendet werden!" & vbNewLine & vbNewLine &
                                    "Bitte schließen Sie dieses (s. Symbol in der Taskleiste) und rufen das Update erneut auf.", Me.Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End Try
                End If

                ' A running instance of the program blocks the update outright; unlike the helper
                ' above, it is not killed.
                If Prozessname = "geo mobile" Then
                    GsMessageBox.Show("Bitte zunächst das laufende NorbeTia beenden.", Me.Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Next

            ' The updater is expected one level above the program folder. For example, a start
            ' path C:\A\NorbeTia\Programm gives C:\A\NorbeTia\NorbeTia Update.exe.
            Dim sDownloadPfad As String = Application.StartupPath

            ' Suche nach der 'Update.exe' Datei im Norbetia-Verzeichnis (d. h. ..\Norbetia)
            Dim di As New DirectoryInfo(sDownloadPfad)
            ' When the program runs from a drive root there is no parent folder, and the click
            ' ends without any message.
            If di.Parent IsNot Nothing Then
                Dim sUpdatepfad As String = Path.Combine(di.Parent.FullName, Programmname)
                If File.Exists(sUpdatepfad) Then
                    ' Neue Lizenzzahl abfragen und sichern, falls vorhanden und geändert
                    If Tablet_Version Then
                        Dim Projekt_Neu_erzeugt As Boolean
                        ' On the tablet the update continues only if Projekt_Neu_erzeugt is True
                        ' after this online licence query; it starts out False.
                        Aktualisiere_Lizenz_Onlineabfrage(sDownloadPfad, Hole_Büronamen_aus_Device_Lizenzdatei(sDownloadPfad), Projekt_Neu_erzeugt, True)
                        If Not Projekt_Neu_erzeugt Then
                            Exit Sub
                        End If
                    End If

                    ' The updater gets the parent folder as working directory and the argument
                    ' "silent"; then this process is killed at once, so no FormClosing handlers
                    ' run and unsaved data is lost unless it was saved above.
                    IO.Directory.SetCurrentDirectory(di.Parent.FullName)
                    Process.Start(New ProcessStartInfo(sUpdatepfad, "silent"))
                    Process.GetCurrentProcess.Kill()
                Else
                    GsMessageBox.Show("Update kann nicht durchgeführt werden: '" & Programmname & "' nicht gefunden!" & vbNewLine & vbNewLine &
                                      "Bitte installieren Sie die Anwendung ggf. erneut.", Me.Programmname, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End If
            End If
        Catch ex As Exception
            ' Errors from any step, including the process scan and the licence query, end up here
            ' with the updater name in the message.
            Fehlermeldung(ex, "Fehler beim Starten der '" & Programmname & "'!")
        End Try
    End Sub


    ''' <summary>
    ''' Lets the user pick a single existing .db file; Cancel leaves txtGeoidundulationsdatei
    ''' unchanged.
    ''' </summary>
    Private Sub cmdGeoidtabelle_Suchen_Click(sender As Object, e As EventArgs) Handles cmdGeoidtabelle_Suchen.Click
        Try
            Using opf As New OpenFileDialog
                opf.CheckFileExists = True
                opf.CheckPathExists = True
                opf.Title = "Geoidundulationstabelle suchen"
                opf.DefaultExt = ".db"
                opf.Multiselect = False
                opf.Filter = "Geoidundulationstabelle|*.db"
                If opf.ShowDialog = DialogResult.OK Then
                    txtGeoidundulationsdatei.Text = opf.FileName
                End If
            End Using

        Catch ex As Exception
            Fehlermeldung(ex, "Fehler bei der Auswahl der Geoidundulationstabelle!")
        End Try
    End Sub


    ''' <summary>
    ''' th stays Nothing until the device transfer begins, so the Catch block can tell whether a
    ''' connection and a marquee thread need cleaning up.
    ''' </summary>
    Private Sub cmdGeoidtabelle_Übertragen_Click(sender As Object, e As EventArgs) Handles cmdGeoidtabelle_Übertragen.Click
        Dim th As Thread = Nothing
        Dim Installationspfad As String
        Dim Position As String

        Try
            ' On a desktop with no known installations the click ends silently, because there is
            ' no target path on a device.
            If _GEOINT_Installationen.Count = 0 AndAlso Not Tablet_Version Then
                Exit Sub
            Else
                ' The path is read from the text box, which may have been typed, picked or
                ' dropped, so it is checked here before any copy.
                If Not File.Exists(txtGeoidundulationsdatei.Text) Then
                    GsMessageBox.Show("Die Geoidundulationstabelle wurde nicht gefunden!" & vbNewLine & vbNewLine & "Bitte Pfadangabe prüfen.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                Else
                    If Tablet_Version Then

                        Try
                            ' On the tablet the table goes straight into the local Parameter
                            ' folder under its own file name, overwriting an existing copy, and
                            ' the device steps below are skipped.
                            File.Copy(txtGeoidundulationsdatei.Text, Path.Combine(My.Application.Info.DirectoryPath, "Parameter\" & Path.GetFileName(txtGeoidundulationsdatei.Text)), True)
                            GsMessageBox.Show("Geoidundulationstabelle erfolgreich aktualisiert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            HST_vorhandene_Undulationstabellen_auflisten()
                        Catch ex As Exception
                            Fehlermeldung(ex, "Fehler beim Kopieren der Geoidundulationstabelle!")
                        End Try
                        Exit Sub
                    End If

                    ' The marquee runs on a background thread so it cannot keep the process alive
                    ' if the form closes.
                    th = New Thread(AddressOf Show_Progress_Marquee)
                    th.IsBackground = True
                    th.Start("Geoidundulationstabelle wird auf dem Gerät aktualisiert...")

                    Form_Enabled = False

                    Device.Connect()
                    ' SelectedValue is an Object and is converted to String here; an empty
                    ' selection leaves Installationspfad without a usable root.
                    Installationspfad = cmbGEOINTInstallation_Einrichtung.SelectedValue

                    Dim DI As FileInfo = New FileInfo(txtGeoidundulationsdatei.Text)

                    ' SelectedValue is the installation root on the device. For example, root
                    ' "\NorbeTia" and file "x.db" give "\NorbeTia\Parameter\x.db".
                    Position = Path.Combine(Installationspfad, "Parameter\" & DI.Name)
                    Device.CopyFileToDevice(txtGeoidundulationsdatei.Text, Position, True)
                    ' The device copy gets the local file's creation time as its last-access time.
                    Device.SetDeviceFileTime(Position, RAPI.RAPIFileTime.LastAccessTime, DI.CreationTime)
                    Device.Disconnect()
                    Try
                        ' A failure while stopping the marquee is ignored so the form is still
                        ' re-enabled and the success message shown.
                        Show_Progress_Marquee_Beenden(th)
                    Catch ex As Exception
                    End Try

                    Form_Enabled = True
                    Me.Activate()

                    Messagebox_BringToFront("Geoidundulationstabelle wurde erfolgreich auf das Gerät übertragen!" & vbNewLine & vbNewLine &
                                     "Verzeichnis '" & Position & "'", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    HST_vorhandene_Undulationstabellen_auflisten()
                End If
            End If

        Catch ex As Exception
            ' th is set only in the device branch, so tablet copies and failures before the
            ' transfer skip the disconnect and marquee cleanup.
            If th IsNot Nothing Then
                Try
                    Device.Disconnect()
                Catch exDisconnect As Exception
                End Try
                Show_Progress_Marquee_Beenden(th)
            End If
            Fehlermeldung(ex, "Fehler bei der Übertragung der Geoidundulationstabelle zum mobilen Gerät!")
        End Try
        ' Runs on every path that reaches the end, so the form is never left disabled after a
        ' failure.
        Form_Enabled = True
        Me.BringToFront()
        Me.Activate()
    End Sub


    Private Sub cmdFernwartung_Click(sender As Object, e As EventArgs) Handles cmdFernwartung.Click
        Try
            ' Holding Shift while clicking chooses the first support tool, which is started with
            ' the "runas" verb and so asks for elevation; otherwise the second tool is used.
            If My.Computer.Keyboard.ShiftKeyDown Then
                Dim AnyDeskPfad As String = Path.Combine(Application.StartupPath, "Support", "AnyDesk.exe")
                If Not File.Exists(AnyDeskPfad) Then
                    ' The download runs only when the file is missing: no credentials, a progress
                    ' UI, a 30 000 ms connection timeout and overwrite enabled.
                    My.Computer.Network.DownloadFile(New Uri("https://www.downloads.example/downloads/sonstiges/dateien/AnyDesk.exe"), AnyDeskPfad, New Net.NetworkCredential(), True, 30000, True)
                End If
                Dim ps As New ProcessStartInfo(AnyDeskPfad)
                ps.Verb = "runas" ' Das "Runas" als Administrator ausführen
                Process.Start(ps)
            Else
                Dim PGM_Pfad As String = Path.Combine(Application.StartupPath, "Support", "IXRITRA_TeamViewer.exe")
                If Not File.Exists(PGM_Pfad) Then
                    My.Computer.Network.DownloadFile(New Uri("https://www.downloads.example/downloads/sonstiges/dateien/IXRITRA_TeamViewer.exe"), PGM_Pfad, New Net.NetworkCredential(), True, 30000, True)
                End If
                ' Running instances are killed before the bundled copy starts, and kill failures
                ' are ignored; an empty array makes Any False, so nothing is killed.
                Dim proc As Process() = Process.GetProcessesByName("teamviewer")
                If proc?.Any Then
                    For Each p As Process In proc
                        Try
                            p.Kill()
                        Catch ex As Exception
                        End Try
                    Next
                End If
                Process.Start(PGM_Pfad)
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Starten der Fernwartungssoftware!")
        End Try
    End Sub


    Private Sub cmdGerätebildschirm_Click(sender As Object, e As EventArgs) Handles cmdGerätebildschirm.Click
        ' Looks for the helper in the MyMobiler subfolder of the program folder and starts it with
        ' "-open"; a missing file only produces a notice.
        Dim Progr_Pfad_MyMobiler As String = Path.Combine(Application.StartupPath, "MyMobiler\MyMobiler.exe")
        If File.Exists(Progr_Pfad_MyMobiler) Then
            Process.Start(Progr_Pfad_MyMobiler, "-open")
        Else
            Messagebox_BringToFront("Externes Programm 'MyMobiler' konnte nicht gefunden werden!", Me.Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub


    ''' <summary>
    ''' Only file drops are accepted; for any other data Effect stays None and the drop is refused.
    ''' </summary>
    Private Sub txtLizenzdatei_DragEnter(sender As Object, e As DragEventArgs) Handles txtLizenzdatei.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub txtLizenzdatei_DragDrop(sender As Object, e As DragEventArgs) Handles txtLizenzdatei.DragDrop
        ' GetData returns an Object that is converted to a string array; only the first dropped
        ' file is used, with no check of its type or existence.
        Dim aFiles() As String = e.Data.GetData(DataFormats.FileDrop)
        If aFiles IsNot Nothing AndAlso aFiles.Length > 0 Then
            txtLizenzdatei.Text = aFiles(0)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as for the licence field: only file drops are accepted.
    ''' </summary>
    Private Sub txtGeoidundulationsdatei_DragEnter(sender As Object, e As DragEventArgs) Handles txtGeoidundulationsdatei.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub txtGeoidundulationsdatei_DragDrop(sender As Object, e As DragEventArgs) Handles txtGeoidundulationsdatei.DragDrop
        ' Only the first dropped file is taken; whether it exists is checked when the table is
        ' transferred.
        Dim aFiles() As String = e.Data.GetData(DataFormats.FileDrop)
        If aFiles IsNot Nothing AndAlso aFiles.Length > 0 Then
            txtGeoidundulationsdatei.Text = aFiles(0)
        End If
    End Sub

    ''' <summary>
    ''' Installs a shortcut on a Windows Mobile device by copying a .cab file to it and running the
    ''' device's installer on it; devices connected over IP are turned away first.
    ''' </summary>
    Private Sub cmdWindowsMobile_TodayScreen_Verknüpfung_Click(sender As Object, e As EventArgs) Handles cmdWindowsMobile_TodayScreen_Verknüpfung.Click
        If Device.Verbindungsart = RAPI_Wrapper.eVerbindungsart.IP Then
            GsMessageBox.Show("Die Verknüpfung wird von diesem Gerät nicht unterstützt (nur für Windows Mobile)!", Device.DeviceName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim PFAD As String = Path.Combine(My.Application.Info.DirectoryPath, "NorbeTia_TodayScreen.cab")

        If Not File.Exists(PFAD) Then
            Messagebox_BringToFront("Die benötigte Setupdatei '" & PFAD & "' konnte nicht gefunden werden!" & vbNewLine & vbNewLine &
                                    "Bitte prüfen Sie, ob ein Update verfügbar ist oder installieren das Verwaltungsprogramm ggf. erneut an diesem PC.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Exit Sub
        End If

        ' Erfolg decides whether the closing hint is shown; it only becomes True when every device
        ' step finished without an exception.
        Dim Erfolg As Boolean = False

        Form_Enabled = False
        Dim th As New Threading.Thread(AddressOf Show_Progress_Marquee)
        th.IsBackground = True
        th.Start("Installation der Windows Mobile Desktop-Verknüpfung...")

        Try

            Dim fi As System.IO.FileInfo = New FileInfo(PFAD)
            Device.Connect()
            ' The .cab is copied under its bare file name, and the same name is passed to
            ' wceload.exe, so the two must match.
            Device.CopyFileToDevice(PFAD, fi.Name, True)
            Device.CreateProcess("\Windows\wceload.exe", fi.Name)
            Device.Disconnect()

            Erfolg = True

        Catch ex As Exception
            Try
                ' Disconnect errors are swallowed so that the original error is the one reported.
                Device.Disconnect()
            Catch exDisconnect As Exception
            End Try
            Fehlermeldung(ex, "Fehler bei der Installation der Windows Mobile Desktop-Verknüpfung!")
            Erfolg = False
        End Try

        Try
            ' Errors while ending the marquee thread are ignored so the form is always enabled
            ' again.
            Show_Progress_Marquee_Beenden(th)
        Catch ex As Exception
        End Try

        Form_Enabled = True
        Me.BringToFront()
        Me.Activate()

        ' The installation itself continues on the device after this returns, so the message asks
        ' the user to watch the device screen and restart it.
        If Erfolg Then GsMessageBox.Show("Die Windows Mobile Desktop-Verknüpfung wird nun installiert. Bitte prüfen Sie am Bildschirm des Gerätes, ob ggf. weitere Schritte erforderlich sind." & vbNewLine & vbNewLine &
                                         "Hinweis: Damit die Verknüpfung angezeigt wird, muss das Gerät abschließend einmal neu gestartet werden.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)


    End Sub

    ''' <summary>
    ''' Cancelling the dialog leaves the backup folder unchanged.
    ''' </summary>
    Private Sub cmdSicherungsverzeichnis_Click(sender As Object, e As EventArgs) Handles cmdSicherungsverzeichnis.Click
        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            txtSicherungsverzeichnis.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub


    ''' <summary>
    ''' Copies every .db project in the data folder into a backup folder on the same storage, after
    ''' asking the user. KopierteDateien counts successful copies only and drives the closing
    ''' message.
    ''' </summary>
    Private Sub Backup_alle_Projekte_sofort_sichern()

        Dim KopierteDateien As Integer = 0
        Dim Sicherungsverzeichnis As String = String.Empty
        Dim DatenVerzeichnis As String = String.Empty
        Dim DeviceBackupPath As String = String.Empty
        If Not Tablet_Version Then
            ' On the desktop both paths are device paths: the selected installation plus "Daten\"
            ' and the selected backup drive plus "NorbeTia Sicherung".
            DatenVerzeichnis = IO.Path.Combine(cmbGEOINTInstallation_Einrichtung.SelectedValue, "Daten\")
            DeviceBackupPath = IO.Path.Combine(cmbSicherungslaufwerk.SelectedItem.ToString, "NorbeTia Sicherung")
        Else
            ' On the tablet the data folder sits beside the program folder, for example
            ' C:\A\NorbeTia\Programm gives C:\A\NorbeTia\Daten\; a missing folder ends the backup
            ' without a question.
            DatenVerzeichnis = IO.Path.Combine(Directory.GetParent(My.Application.Info.DirectoryPath).FullName, "Daten\")
            DeviceBackupPath = Path.Combine(txtSicherungsverzeichnis.Text, "NorbeTia Sicherung")
            If Not IO.Directory.Exists(DatenVerzeichnis) Then
                Exit Sub
            End If
        End If

        If GsMessageBox.Show("Sie haben die automatische Sicherung von Projekten aktiviert." & vbNewLine & vbNewLine &
                                                    "Möchten Sie nun bereits vorab eine Sicherungskopie aller vorhandenen Projekte erzeugen?" & If(Tablet_Version, String.Empty, vbNewLine & vbNewLine & "Dies kann je nach Datenspeicher und Projektanzahl bis zu mehreren Minuten dauern."), Programmname, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then

            Try
                Device.Connect()
            Catch ex As Exception
                Fehlermeldung(ex, "Fehler beim Verbinden mit dem mobilen Gerät!")
                Exit Sub
            End Try

            Try
                ' The backup folder is created only when it is missing; any failure here
                ' disconnects and stops before files are touched.
                If Not Device.DeviceFileExists(DeviceBackupPath) Then
                    Device.CreateDeviceDirectory(DeviceBackupPath)
                End If
            Catch ex As Exception
                Fehlermeldung(ex, "Fehler beim Zugriff auf das Sicherungsverzeichnis!")
                Try
                    Device.Disconnect()
                Catch exDisconnect As Exception
                End Try
                Exit Sub
            End Try

            Try

                Form_Enabled = False

                ' Prüfung auf existenz des Daten-Verzeichnis auf dem mobilen Gerät
                If Device.DeviceFileExists(DatenVerzeichnis) Then

                    ' Alle im Datenverzeichnis liegenden Projekte ermitteln

                    Dim aAllDeviceFiles As List(Of RAPI_Wrapper.FileInformation) = Device.EnumFiles(Path.Combine(DatenVerzeichnis, "*.db"))

                    ' Progress-Form anzeigen
                    Using frm As frmProgress = New frmProgress
                        ' The progress form gets one step per file, and failed copies step too, so
                        ' the bar always reaches the end.
                        frm.Init("Sicherung wird ausgeführt...", aAllDeviceFiles.Count)
                        frm.Show(Me)

                        For Each fi As RAPI_Wrapper.FileInformation In aAllDeviceFiles
                            Try
                                ' Each copy overwrites an earlier backup of the same name; a
                                ' failing file is reported and the loop moves on to the next one.
                                Device.CopyFileOnDevice(Path.Combine(DatenVerzeichnis, fi.FileName), Path.Combine(DeviceBackupPath, fi.FileName), True)
                                KopierteDateien += 1
                            Catch ex As Exception
                                Fehlermeldung(ex, "Fehler beim Sichern der Datei '" & fi.FileName & "!")
                            End Try
                            frm.PerformStep()
                        Next
                        frm.Close()
                    End Using
                Else
                    ' Sicherung wird abgebrochen, weil Datenverzeichnis nicht existiert
                End If
            Catch ex As Exception
                Fehlermeldung(ex, "Allgemeiner Fehler beim Sichern der Projekte, die Sicherung wird abgebrochen!")
            Finally
                ' Finally re-enables the form even when enumeration or the progress form fails.
                Form_Enabled = True
            End Try
            Try
                Device.Disconnect()
            Catch ex As Exception
            End Try

            ' Nothing is shown when no file was copied. For example, 1 gives "Ein Projekt wurde"
            ' and 3 gives "3 Projekte wurden".
            If KopierteDateien > 0 Then
                GsMessageBox.Show(If(KopierteDateien = 1, "Ein Projekt wurde", KopierteDateien & " Projekte wurden") & " erfolgreich gesichert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub


    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' A negative Top is clamped to 0 so the title bar stays on screen.
        If Me.Top < 0 Then
            Me.Top = 0
        End If

        ' The three start-up checks run in this order once the form is visible, the geoid check
        ' with an empty argument.
        Geoidtabelle_prüfen("")
        FrameworkPrüfenUndInstallieren()
        Trimble_TPSDK_Prüfen()
    End Sub


    ''' <summary>
    ''' Rebuilds the accuracy-level list and restores the earlier choice, leaving the dirty flag as
    ''' it was when it started out clean.
    ''' </summary>
    Private Sub Combobox_GST_befüllen()
        Dim OriginalDirtyValue As Boolean = Dirty
        Try
            Dim LastSelectedValue As String = String.Empty
            If cmbGPS_DefaultGST.Items.Count > 0 AndAlso cmbGPS_DefaultGST.SelectedItem IsNot Nothing Then
                LastSelectedValue = cmbGPS_DefaultGST.SelectedValue
            End If

            cmbGPS_DefaultGST.Items.Clear()
            ' The empty first item lets the user choose no default level; it is selected before
            ' any earlier value is restored.
            cmbGPS_DefaultGST.Items.Add(String.Empty)
            For Each GS As Genauigkeitsstufe In _Genauigkeitsstufen
                cmbGPS_DefaultGST.Items.Add(GS.Wert)
            Next
            cmbGPS_DefaultGST.SelectedIndex = 0
            If Not String.IsNullOrEmpty(LastSelectedValue) Then
                Combobox_suche_Wert(cmbGPS_DefaultGST, LastSelectedValue)
            End If
        Catch ex As Exception
            ' Errors are swallowed; they only stop in the debugger when one is attached.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        ' Changing items and selection can set Dirty through other handlers; it is reset only when
        ' it was False before, so an already dirty form stays dirty.
        If OriginalDirtyValue = False Then
            Dirty = False
        End If
    End Sub

    ''' <summary>
    ''' Proposes a remark for each AUTOgraf line type that has none yet, but only after the line
    ''' types were edited; the flag is cleared afterwards even if an error was swallowed.
    ''' </summary>
    Private Sub AUTOgraf_Linienarten_in_Bemerkungen_vorschlagen()
        If _AUTOgraf_Linienarten_wurden_bearbeitet Then
            Try
                For Each r As Windows.Forms.DataGridViewRow In DataGridView_AUTOgraf.Rows
                    Dim aktuelleLinienart As String = r.Cells(0).Value
                    If aktuelleLinienart IsNot Nothing Then
                        ' Comparison ignores case and surrounding blanks, because both sides are
                        ' trimmed and upper-cased.
                        aktuelleLinienart = aktuelleLinienart.Trim.ToUpper
                        If aktuelleLinienart <> String.Empty Then
                            Dim bIstSchonAlsBemerkungVorhanden As Boolean = False
                            For Each rBem As Windows.Forms.DataGridViewRow In DataGridView_Bemerkungen.Rows
                                Dim BemerkungstextIstVorhanden As String = rBem.Cells(0).Value
                                If BemerkungstextIstVorhanden IsNot Nothing Then
                                    BemerkungstextIstVorhanden = BemerkungstextIstVorhanden.Trim.ToUpper
                                    ' The match is by prefix, so a line type "MAUER" counts as
                                    ' present when a remark "MAUERKRONE" or "[MAUER]" exists.
                                    If BemerkungstextIstVorhanden.StartsWith(aktuelleLinienart) OrElse BemerkungstextIstVorhanden.StartsWith("[" & aktuelleLinienart) Then
                                        bIstSchonAlsBemerkungVorhanden = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If bIstSchonAlsBemerkungVorhanden = False Then
                                ' Neue Bemerkung ergänzen:
                                Dim neueBemerkung As New Bemerkung
                                ' A line type is wrapped in brackets unless it already starts with
                                ' one. For example, "zaun " becomes "[ZAUN]" and "[ZAUN]" stays as
                                ' it is.
                                neueBemerkung.Wert = If(aktuelleLinienart.StartsWith("["), aktuelleLinienart, "[" & aktuelleLinienart & "]")
                                BS_Bemerkungen.Add(neueBemerkung)
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
            End Try
            _AUTOgraf_Linienarten_wurden_bearbeitet = False
        End If
    End Sub
End Class
