' Event handlers on the main form that service a connected mobile device or a tablet install:
' softlock generation and retrieval, licence replacement, and Compact Framework CAB installation
' over the `Device` connection, plus tab, radio-button and DataGridView editing behaviour. The
' device handlers share one pattern: disable the form, start a background marquee thread, connect,
' work on paths under the `_GEOINT_Installationen` entries, disconnect, stop the marquee, then
' re-enable and reactivate the form. Failures go to `Fehlermeldung`. Grid handlers keep shared
' fields (`DataGridView_EditBox`, `DataGridView_Keypress`, the AUTOgraf editing controls) so that
' later key and selection events know which grid and control they belong to.
Imports System.ComponentModel
Imports NorbeTia_Verwaltung.Funktionen
Imports Janus.Windows.GridEX.EditControls
Imports System.Threading
Imports OpenNETCF
Imports System.IO
Imports NorbeTia_Verwaltung.Funktionen.General
Imports System.Drawing.Text
Imports GSMessagebox

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Three paths are possible. On the tablet version, a local Softlock.exe is started with the
    ''' "runas" verb, which asks Windows for elevation. Over an IP connection, no generation happens
    ''' and only an existing softlock*.gid in the first installation is fetched. Otherwise
    ''' softlock.exe is run on the device through the connection and the result is polled for.
    ''' </summary>
    Private Sub cmdSoftlock_Click(sender As Object, e As EventArgs) Handles cmdSoftlock.Click
        If Tablet_Version() Then
            Dim prozess As New Process
            prozess.StartInfo.FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "Softlock.exe")
            prozess.StartInfo.Verb = "runas"
            prozess.Start()
        Else
            If Device.Verbindungsart = RAPI_Wrapper.eVerbindungsart.IP Then
                ' IP devices cannot run the generator remotely, so an empty result means the user
                ' must create the file on the device first; the message explains that.
                Dim files = Device.EnumFiles(IO.Path.Combine(_GEOINT_Installationen(0).Pfad, "softlock*.gid"))
                If files.Count = 0 Then
                    GsMessageBox.Show("Die automatische Erstellung des Softlocks wird von diesem Gerät leider nicht unterstützt!" & vbCrLf & vbCrLf & "Bitte wechseln Sie daher direkt am Gerät in das NorbeTia-Verzeichnis und rufen dort die 'Einrichtung.exe' auf." & vbCrLf & "Im Anschluss können Sie die Softlockdatei über diesen Button direkt auf Ihren Desktop holen.", Device.DeviceName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Only the first match is copied when several softlock*.gid files exist.
                    Dim filename = files(0).FileName
                    Dim desktop_file = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop), filename)
                    ' The local desktop path comes first and the device path second. The True flag
                    ' lets an earlier copy on the desktop be replaced.
                    Device.CopyFileFromDevice(desktop_file, IO.Path.Combine(_GEOINT_Installationen(0).Pfad, filename), True)
                    Messagebox_BringToFront("Der Softlock wurde auf dem Desktop als '" & filename & "' abgelegt." & vbCrLf & vbCrLf & "Bitte schicken Sie diese Datei an info@hersteller.example", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            Else
                Dim Thread_Progress As Thread = Nothing

                Try
                    ' Leaves before the form is disabled or a connection is opened, so nothing
                    ' needs undoing on this exit.
                    If _GEOINT_Installationen.Count = 0 Then Exit Sub

                    Dim remote_Softlock As String = IO.Path.Combine(_GEOINT_Installationen(0).Pfad, "softlock.exe")
                    Dim erzeugte_Datei As String = String.Empty
                    Form_Enabled = False

                    Device.Connect()

                    If Device.DeviceFileExists(remote_Softlock) Then
                        ' The marquee runs on its own background thread so it keeps animating
                        ' while this UI thread blocks in the polling loop below. Being a
                        ' background thread, it cannot keep the process alive.
                        Thread_Progress = New Thread(AddressOf Funktionen.Show_Progress_Marquee)
                        Thread_Progress.IsBackground = True
                        Thread_Progress.Start("Softlock wird generiert...")

                        'prüfen, ob bereits eine Softlockdatei vorliegt und diese löschen, sonst wird der Vorgang direkt abgebrochen...
                        Dim files = Device.EnumFiles(IO.Path.Combine(_GEOINT_Installationen(0).Pfad, "softlock*.gid"))
                        For i As Integer = 0 To files.Count - 1
                            ' Attributes are reset to Normal first so that read-only or hidden
                            ' files can also be deleted.
                            Device.SetDeviceFileAttributes(IO.Path.Combine(_GEOINT_Installationen(0).Pfad, files(i).FileName), OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes.Normal)
                            Device.DeleteDeviceFile(IO.Path.Combine(_GEOINT_Installationen(0).Pfad, files(i).FileName))
                        Next

                        ' Started with no arguments. Completion is detected only by the appearance
                        ' of a new softlock*.gid file, not by waiting on the process.
                        Device.CreateProcess(remote_Softlock, "")

                        'Zeitmessung mit starten
                        Dim stoppuhr As Stopwatch = New Stopwatch()
                        Call stoppuhr.Start()

                        ' Despite its name, `abbrechen` = True means "keep waiting". The loop ends
                        ' when a file is found or the user cancels after a timeout.
                        Dim abbrechen As Boolean = True
                        While abbrechen = True
                            Try
                                Call Thread.Sleep(200)
                                ' Polled every 200 ms. At that rate the 30-second check below is
                                ' reached after roughly 150 empty polls.
                                files = Device.EnumFiles(IO.Path.Combine(_GEOINT_Installationen(0).Pfad, "softlock*.gid"))

                                If files.Count > 0 Then
                                    erzeugte_Datei = files(0).FileName
                                    abbrechen = False
                                    ' The loop pauses a further second after the name first
                                    ' appears, so the copy does not start the instant the file
                                    ' shows up.
                                    System.Threading.Thread.Sleep(1000)
                                    Exit While
                                Else
                                    If stoppuhr.ElapsedMilliseconds >= 30000 Then
                                        ' Anything other than OK (Cancel is the default button)
                                        ' stops waiting with `erzeugte_Datei` still empty. In that
                                        ' case nothing is copied and no success message follows.
                                        If Messagebox_BringToFront("Die Erzeugung des Softlocks dauert ungewöhnlich lange - evtl. ist ein Fehler aufgetreten oder das mobile Gerät nicht richtig verbunden." & vbCrLf & "Bitte stellen Sie auch sicher, dass gerade nach Möglichkeit keine anderen Programme auf dem Gerät ausgeführt werden." & vbCrLf & vbCrLf & "Möchten Sie weiter warten? (Abfrage erscheint ggf. erneut)", Programmname, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.OK Then
                                            abbrechen = False
                                        Else
                                            ' Restarting the stopwatch gives another full 30
                                            ' seconds before the question is asked again.
                                            stoppuhr.Restart()
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                ' An exception during one poll stops the marquee and reports the
                                ' error. The loop condition is unchanged, so polling carries on.
                                If Not IsNothing(Thread_Progress) Then
                                    Call Funktionen.Show_Progress_Marquee_Beenden(Thread_Progress)
                                End If
                                Call Fehlermeldung(ex, "Fehler bei der Erzeugung eines Softlocks (Warteschleife)!")
                            End Try
                        End While

                        ' Only true when a file was detected. A cancelled wait skips the copy and
                        ' the message.
                        If Not erzeugte_Datei = String.Empty Then
                            If Not IsNothing(Thread_Progress) Then
                                Call Funktionen.Show_Progress_Marquee_Beenden(Thread_Progress)
                            End If

                            Dim desktop_file = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop), erzeugte_Datei)
                            'Softlockdatei auf Desktop sichern
                            Device.CopyFileFromDevice(desktop_file, IO.Path.Combine(_GEOINT_Installationen(0).Pfad, erzeugte_Datei), True)

                            Messagebox_BringToFront("Der Softlock wurde erzeugt und auf dem Desktop als '" & erzeugte_Datei & "' abgelegt!" & vbCrLf & vbCrLf & "Bitte schicken Sie diese Datei an info@hersteller.example", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                        End If
                    Else

                        If Not IsNothing(Thread_Progress) Then
                            Call Funktionen.Show_Progress_Marquee_Beenden(Thread_Progress)
                        End If

                        Messagebox_BringToFront("Die benötigte Datei 'Softlock.exe' wurde nicht im NorbeTia - Verzeichnis '" _
                                             & _GEOINT_Installationen(0).Pfad _
                                             & " gefunden!" & vbCrLf & vbCrLf & "Bitte aktualisieren Sie ggf. die Dateien auf dem mobilen Gerät.", _
                                             Programmname, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    End If

                    ' Reached only when no exception occurred. After an exception the connection
                    ' is left as it is, and control goes straight to the cleanup below.
                    Call Device.Disconnect()

                Catch ex As Exception

                    Fehlermeldung(ex, "Fehler bei der Erzeugung eines Softlocks!")

                End Try

                ' Runs after success and failure alike. Ending the marquee may already have
                ' happened above, so a second attempt is wrapped in a try that ignores errors.
                If Not IsNothing(Thread_Progress) Then
                    Try
                        Call Funktionen.Show_Progress_Marquee_Beenden(Thread_Progress)
                    Catch ex As Exception

                    End Try
                End If
                ' Re-enables and refocuses the form in every outcome of the RAPI path, because the
                ' message boxes and marquee may have taken focus.
                Form_Enabled = True
                BringToFront()
                Activate()

            End If
        End If
    End Sub

    Private Sub cmdLizenzDateiSuchen_Click(sender As Object, e As EventArgs) Handles cmdLizenzDateiSuchen.Click
        Try
            ' The dialog is disposed by Using. With CheckFileExists set, only an existing *.gslic
            ' file can be chosen. It is written into the text box and not validated further here.
            Using Datei As New OpenFileDialog
                With Datei
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .Title = "Lizenzdatei suchen"
                    .DefaultExt = ".gslic"
                    .Multiselect = False
                    .Filter = "Lizenzdatei|*.gslic"
                    If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        txtLizenzdatei.Text = .FileName
                    End If
                End With
            End Using
        Catch ex As Exception

            Fehlermeldung(ex, "Fehler bei der Auswahl der Lizenzdatei!")

        End Try
    End Sub
    ''' <summary>
    ''' Replaces every licence file with the one named in `txtLizenzdatei`. On the tablet this
    ''' happens in the program folder. On a device it happens in every known installation directory.
    ''' </summary>
    Private Sub cmdLizenzAktualisieren_Click(sender As Object, e As EventArgs) Handles cmdLizenzAktualisieren.Click
        Try
            ' A device needs at least one installation to target. The tablet path works without
            ' any, so it is exempted.
            If _GEOINT_Installationen.Count = 0 AndAlso Not Tablet_Version() Then Exit Sub
            If Not IO.File.Exists(txtLizenzdatei.Text) Then
                GsMessageBox.Show("Die Lizenzdatei wurde nicht gefunden! Bitte Pfadangabe prüfen.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If Tablet_Version() Then
                Try
                    ' All *.gslic files are removed first, so afterwards only the newly copied
                    ' licence exists, whatever its file name.
                    For Each datei As String In IO.Directory.GetFiles(My.Application.Info.DirectoryPath, "*.gslic")
                        RemoveWriteProtection(datei)
                        IO.File.Delete(datei)
                    Next
                    File.Copy(txtLizenzdatei.Text, IO.Path.Combine(My.Application.Info.DirectoryPath, IO.Path.GetFileName(txtLizenzdatei.Text)), True)
                    GsMessageBox.Show("Lizenz erfolgreich aktualisiert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Catch ex As Exception
                    Call Fehlermeldung(ex, "Fehler beim Kopieren der Lizenzdatei!")

                End Try
                ' Exit Sub inside the Try still skips the closing re-enable lines. That is
                ' harmless here because this branch never disabled the form.
                Exit Sub

            Else
                Dim Thread_Progress As Thread = New Thread(AddressOf Funktionen.Show_Progress_Marquee)
                Thread_Progress.IsBackground = True
                Thread_Progress.Start("Lizenz wird auf dem Gerät aktualisiert...")

                Form_Enabled = False
                Call Device.Connect()

                'bestehende Lizenz löschen
                For Each installation In _GEOINT_Installationen
                    Dim files = Device.EnumFiles(IO.Path.Combine(installation.Pfad, "*.gslic"))
                    For i As Integer = 0 To files.Count - 1
                        Device.SetDeviceFileAttributes(IO.Path.Combine(installation.Pfad, files(i).FileName), OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes.Normal)
                        Call Device.DeleteDeviceFile(IO.Path.Combine(installation.Pfad, files(i).FileName))
                    Next
                    ' Lets the UI process pending messages between installations while this thread
                    ' is busy.
                    Application.DoEvents()
                Next
                ' Read once and reused for each installation, for both the target file name and
                ' the creation time.
                Dim file_info = New FileInfo(txtLizenzdatei.Text)
                For Each installation In _GEOINT_Installationen
                    Dim lizenz_ziel As String = IO.Path.Combine(installation.Pfad, file_info.Name)
                    Call Device.CopyFileToDevice(txtLizenzdatei.Text, lizenz_ziel, True)
                    ' The device file's last-access time is set to the local file's creation time.
                    Call Device.SetDeviceFileTime(lizenz_ziel, OpenNETCF.Desktop.Communication.RAPI.RAPIFileTime.LastAccessTime, file_info.CreationTime)
                Next

                Call Device.Disconnect()

                Try
                    ' Errors while stopping the marquee are swallowed, so they cannot keep the
                    ' form disabled or hide the success message.
                    Call Funktionen.Show_Progress_Marquee_Beenden(Thread_Progress)
                Catch ex As Exception

                End Try
                Form_Enabled = True
                Activate()
                Messagebox_BringToFront("Lizenz wurde erfolgreich auf das Gerät übertragen.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If

        Catch ex As Exception
            Call Fehlermeldung(ex, "Fehler bei der Übertragung der Lizenz zum mobilen Gerät!")
        End Try

        ' Also reached after an exception in the device branch, which bypasses the re-enable lines
        ' inside it. The form therefore never stays disabled.
        Form_Enabled = True
        BringToFront()
        Activate()
    End Sub
    ''' <summary>
    ''' Installs the Compact Framework 3.5 CAB for the platform chosen by the radio buttons. The CAB
    ''' is copied to the device and handed to wceload.exe there.
    ''' </summary>
    Private Sub cmdCompactFrameworkInstallieren_Click(sender As Object, e As EventArgs) Handles cmdCompactFrameworkInstallieren.Click
        If Device.Verbindungsart = RAPI_Wrapper.eVerbindungsart.IP Then
            GsMessageBox.Show("Das .NET - Framework ist auf diesem Gerät bereits vorinstalliert, eine Neuinstallation über das Verwaltungsprogramm ist nicht möglich.", Device.DeviceName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Only asks the user for confirmation. Choosing OK continues with a normal reinstall.
        If Device_Framework_35_installiert = True Then
            If GsMessageBox.Show("Das .NET - Compact Framework 3.5 wurde bereits auf diesem Gerät installiert." & vbCrLf & vbCrLf & _
                                  "Trotzdem erneut installieren?", Programmname, MessageBoxButtons.OKCancel, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        Dim benötigte_CAB_Datei As String = String.Empty
        If rbWinMobile.Checked Then
            ' "wm" selects the Windows Mobile package and "wce" the Windows CE one. An empty
            ' result from the helper ends the click without any message here.
            benötigte_CAB_Datei = Compact_Framework_benötigte_CAB_Datei_mit_Pfad("wm")
        Else
            benötigte_CAB_Datei = Compact_Framework_benötigte_CAB_Datei_mit_Pfad("wce")
        End If
        If benötigte_CAB_Datei = String.Empty Then Exit Sub

        Dim Installation_erfolgreich As Boolean = False
        Form_Enabled = False

        Dim sThread As Thread = New Thread(AddressOf Funktionen.Show_Progress_Marquee)
        sThread.IsBackground = True
        sThread.Start("Installation des .NET - Compact Frameworks...")

        Try
            Dim Datei = New IO.FileInfo(benötigte_CAB_Datei)
            Call Device.Connect()

            Dim Fehler_kopieren As Boolean = False
            ' The body runs for indices 0 and 1. Any exception in a copy only sets
            ' `Fehler_kopieren`, which is turned into one IOException after the loop. Parallel.For
            ' then has no aggregate exception to raise.
            Call Parallel.For(0, 2, Sub(Durchlauf)
                                        If Fehler_kopieren = False Then
                                            Try
                                                ' The target is only the bare file name. The wceload
                                                ' call below passes that same name, so the two must
                                                ' stay identical.
                                                Device.CopyFileToDevice(benötigte_CAB_Datei, Datei.Name)
                                            Catch ex As Exception
                                                Fehler_kopieren = True
                                            End Try
                                        End If
                                    End Sub)
            If Fehler_kopieren Then Throw New IO.IOException("Die Datei '" & Datei.Name & "' konnte nicht auf das Gerät kopiert werden.")

            ' wceload only starts the installation on the device. Success here means the CAB was
            ' handed over, not that installation finished, which is why the user is asked to check
            ' the device screen.
            Device.CreateProcess("\Windows\wceload.exe", Datei.Name)
            Call Device.Disconnect()
            Installation_erfolgreich = True
        Catch ex As Exception
            Try
                ' Disconnect is attempted in its own try so that a second failure cannot suppress
                ' the error message for the first.
                Call Device.Disconnect()
            Catch exDisconnect As Exception
            End Try
            Call Fehlermeldung(ex, "Fehler bei der Installation des .NET - Compact Frameworks!")
            Installation_erfolgreich = False
        End Try
        Try
            Call Funktionen.Show_Progress_Marquee_Beenden(sThread)
        Catch ex As Exception

        End Try

        Form_Enabled = True
        BringToFront()
        Activate()

        If Installation_erfolgreich = True Then
            ' Only set once the CAB has been handed over.
            _Compact_Framework_35_installiert = True
            GsMessageBox.Show("Das .NET - Compact Framework 3.5 wird nun installiert. Bitte prüfen Sie am Bildschirm des Gerätes, ob ggf. weitere Schritte erforderlich sind.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Installs the Compact Framework message CAB in the same way as the framework installer. It
    ''' uses one direct copy with the overwrite flag and no "already installed" check.
    ''' </summary>
    Private Sub cmdCompactFramework_Meldungen_Installieren_Click(sender As Object, e As EventArgs) Handles cmdCompactFramework_Meldungen_Installieren.Click
        If Device.Verbindungsart = RAPI_Wrapper.eVerbindungsart.IP Then
            GsMessageBox.Show("Das .NET - Framework ist auf diesem Gerät bereits vorinstalliert, eine Neuinstallation über das Verwaltungsprogramm ist nicht möglich.", Device.DeviceName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim Meldungen_CAB_Datei As String = String.Empty
        If rbWinMobile.Checked Then
            Meldungen_CAB_Datei = Compact_Framework_Messages_benötigte_CAB_Datei_mit_Pfad("wm")
        Else
            Meldungen_CAB_Datei = Compact_Framework_Messages_benötigte_CAB_Datei_mit_Pfad("wce")
        End If
        ' When no CAB path is found, the whole handler does nothing and the form is never
        ' disabled.
        If Not Meldungen_CAB_Datei = String.Empty Then
            Dim Installation_erfolgreich As Boolean = False
            Form_Enabled = False

            Dim sThread As Thread = New Thread(AddressOf Funktionen.Show_Progress_Marquee)
            sThread.IsBackground = True
            sThread.Start("Installation der .NET - Compact Framework - Meldungen...")

            Try
                Dim Datei = New IO.FileInfo(Meldungen_CAB_Datei)
                Call Device.Connect()
                Call Device.CopyFileToDevice(Meldungen_CAB_Datei, Datei.Name, True)
                Call Device.CreateProcess("\Windows\wceload.exe", Datei.Name)
                Call Device.Disconnect()
                Installation_erfolgreich = True
            Catch ex As Exception
                Try
                    Call Device.Disconnect()
                Catch exDisconnect As Exception
                End Try
                Call Fehlermeldung(ex, "Fehler bei der Installation der .NET - Compact Framework - Meldungen!")
                Installation_erfolgreich = False
            End Try
            Try
                Call Funktionen.Show_Progress_Marquee_Beenden(sThread)
            Catch ex As Exception

            End Try

            Form_Enabled = True
            BringToFront()
            Activate()

            If Installation_erfolgreich = True Then
                ' A successful hand-over of the message CAB sets
                ' `_Compact_Framework_35_installiert` to True as well.
                _Compact_Framework_35_installiert = True
                GsMessageBox.Show("Die .NET - Compact Framework - Meldungen werden nun installiert. Bitte prüfen Sie am Bildschirm des Gerätes, ob ggf. weitere Schritte erforderlich sind.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles both buttons and keeps them mutually exclusive. Setting the other button raises this
    ''' handler again, but that call computes the same state, so CheckedChanged does not fire a
    ''' third time.
    ''' </summary>
    Private Sub rbWinCE_CheckedChanged(sender As Object, e As EventArgs) Handles rbWinCE.CheckedChanged, rbWinMobile.CheckedChanged

        If sender Is Me.rbWinCE Then
            rbWinMobile.Checked = Not rbWinCE.Checked
        Else
            rbWinCE.Checked = Not rbWinMobile.Checked
        End If

        ' The Today-screen shortcut button is only enabled for Windows Mobile.
        cmdWindowsMobile_TodayScreen_Verknüpfung.Enabled = rbWinMobile.Checked

    End Sub
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Refreshed on every tab change, whichever tab is chosen.
        Call AUTOgraf_Linienarten_in_Bemerkungen_vorschlagen()

        If TabControl1.SelectedTab Is TabPage_GEOINT_INI_Erfassung Then Call Combobox_GST_befüllen()

        Dim Tbl = Aktives_DataGrid()
        ' Selecting the first row gives actions such as delete or move a defined starting row
        ' after switching tabs. Empty grids and tabs without a grid are skipped.
        If Not Tbl Is Nothing AndAlso Tbl.Rows.Count > 0 Then
            Tbl.ClearSelection()
            Tbl.Rows(0).Selected = True

        End If

        ' Up and down appear on tab index 2 and on indices above 4. Delete appears on index 2 and
        ' above 3. For example, index 4 shows delete but not the move buttons, and index 3 shows
        ' none of them. The GEOID tab hides all three whatever its index.
        Me.cmdRunter.Visible = (TabControl1.SelectedIndex = 2 OrElse TabControl1.SelectedIndex > 4) AndAlso Not TabControl1.SelectedTab Is TabPage_GEOID
        Me.cmdHoch.Visible = (TabControl1.SelectedIndex = 2 OrElse TabControl1.SelectedIndex > 4) AndAlso Not TabControl1.SelectedTab Is TabPage_GEOID
        Me.cmdLöschen.Visible = (TabControl1.SelectedIndex = 2 OrElse TabControl1.SelectedIndex > 3) AndAlso Not TabControl1.SelectedTab Is TabPage_GEOID

        ' Import is offered on the SY XML and AUTOgraf tabs. Export is offered only on SY XML.
        Me.cmdImport.Visible = TabControl1.SelectedTab Is TabPage_SY_XML OrElse TabControl1.SelectedTab Is TabPage_AUTOgraf
        Me.cmdExport.Visible = TabControl1.SelectedTab Is TabPage_SY_XML

        'Fix: DataGrids zeigen sich gelegentlich als unsichtbar, deshalb Scrollbalken AUS+EIN
        If Not Tbl Is Nothing Then
            ' The two assignments must stay in this order and both stay present. Setting None and
            ' then Both forces the grid to re-layout its scrollbars.
            Tbl.ScrollBars = Windows.Forms.ScrollBars.None
            Tbl.ScrollBars = Windows.Forms.ScrollBars.Both
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its editing TextBox, so the handler is removed before it is added. This
    ''' prevents KeyPress from running `txtEdit_Keypress` several times per key. The sending grid is
    ''' stored because the key handler receives only the edit control.
    ''' </summary>
    Private Sub DataGridView_Prismen_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView_Exzentren.EditingControlShowing, DataGridView_Prismen.EditingControlShowing, DataGridView_AH_RH.EditingControlShowing
        If TypeOf (e.Control) Is TextBox Then
            DataGridView_EditBox = CType(e.Control, TextBox)
            DataGridView_Keypress = sender
            RemoveHandler DataGridView_EditBox.KeyPress, AddressOf txtEdit_Keypress
            AddHandler DataGridView_EditBox.KeyPress, AddressOf txtEdit_Keypress
        End If
    End Sub
    Private Sub txtEdit_Keypress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        ' Only the listed columns are restricted: column 0 in AH_RH, and column 1 in Prismen and
        ' Exzentren. In all other columns every key passes through.
        Dim erlaubte_Spalten = New List(Of Integer)
        If DataGridView_Keypress Is DataGridView_AH_RH Then
            erlaubte_Spalten.Add(0)
        ElseIf DataGridView_Keypress Is DataGridView_Prismen Then
            erlaubte_Spalten.Add(1)
        ElseIf DataGridView_Keypress Is DataGridView_Exzentren Then
            erlaubte_Spalten.Add(1)
        End If
        If erlaubte_Spalten.Contains(DataGridView_Keypress.CurrentCell.ColumnIndex) Then
            Dim txb As DataGridViewTextBoxEditingControl = DirectCast(sender, DataGridViewTextBoxEditingControl)

            ' Digits, Backspace, '.' and '-' are candidates. Any other key in a restricted column
            ' is swallowed by the final `e.Handled = True`.
            If IsNumeric(e.KeyChar.ToString()) OrElse e.KeyChar = Chr(Keys.Back) OrElse e.KeyChar = "." OrElse e.KeyChar = "-" Then
                ' When the whole text is selected, the typed key replaces it, so the duplicate and
                ' position checks are skipped. For example, typing '.' over a fully selected "1.5"
                ' is accepted.
                If txb.SelectedText.Trim <> txb.Text.Trim Then
                    ' Only one minus sign is allowed. With "-2" already present, another '-' is
                    ' rejected.
                    If e.KeyChar = "-" AndAlso txb.Text.Contains("-") Then
                        e.Handled = True
                        Exit Sub
                    End If

                    ' Only one decimal point is allowed. With text "1.5", typing '.' is rejected.
                    If e.KeyChar = "." AndAlso txb.Text.Contains(".") Then
                        e.Handled = True
                        Exit Sub
                    End If

                    ' A minus is accepted only with the caret at position 0. Typing '-' after "12"
                    ' is rejected, while typing it before "12" gives "-12".
                    If e.KeyChar = "-" AndAlso txb.SelectionStart <> 0 Then
                        e.Handled = True
                        Exit Sub
                    End If

                End If
                e.Handled = False
                Exit Sub
            End If
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clause below react to the grid's reused editing controls once
    ''' they have been captured.
    ''' </summary>
    Dim WithEvents _DGV_AUTOgraf_Textbox As DataGridViewTextBoxEditingControl
    Dim WithEvents _DGV_AUTOgraf_Combobox As DataGridViewComboBoxEditingControl

    Private Sub DataGridView_AUTOgraf_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView_AUTOgraf.EditingControlShowing
        ' Entering edit mode alone marks the line-type list as changed, even if no value is
        ' changed afterwards.
        _AUTOgraf_Linienarten_wurden_bearbeitet = True
        ' Each control is captured only once. The grid reuses the same instance for later edits,
        ' so the WithEvents subscription stays valid.
        If _DGV_AUTOgraf_Combobox Is Nothing AndAlso TypeOf (e.Control) Is DataGridViewComboBoxEditingControl Then
            _DGV_AUTOgraf_Combobox = DirectCast(e.Control, DataGridViewComboBoxEditingControl)
        End If

        If _DGV_AUTOgraf_Textbox Is Nothing AndAlso TypeOf (e.Control) Is DataGridViewTextBoxEditingControl Then
            _DGV_AUTOgraf_Textbox = DirectCast(e.Control, DataGridViewTextBoxEditingControl)
        End If
    End Sub
    Private Sub DataGridView_AUTOgraf_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DataGridView_AUTOgraf.RowsRemoved
        _AUTOgraf_Linienarten_wurden_bearbeitet = True
    End Sub
    Private Sub _DGV_AUTOgraf_Combobox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _DGV_AUTOgraf_Combobox.SelectedIndexChanged
        ' Refreshes the line-type preview as soon as a different combo entry is picked, before the
        ' cell edit is committed.
        Call LinienartenVorschau_Aktualisieren(_DGV_AUTOgraf_Combobox.SelectedItem)
    End Sub
    Private Sub DataGridView_AUTOgraf_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DataGridView_AUTOgraf.RowsAdded
        Try
            _AUTOgraf_Linienarten_wurden_bearbeitet = True
            ' Walks every row of the added block. For example, RowIndex 5 and RowCount 2 cover
            ' rows 5 and 6. Only the placeholder new row gets a preview built from an empty line
            ' type in column 2.
            For i As Integer = e.RowIndex To e.RowIndex + e.RowCount - 1
                If DataGridView_AUTOgraf.Rows(i).IsNewRow Then
                    DataGridView_AUTOgraf.Rows(i).Cells(2).Value = LinienartenVorschau(String.Empty)
                End If
            Next
        Catch ex As Exception
            ' Errors are swallowed, so adding rows never fails for the user. With a debugger
            ' attached, execution stops here instead.
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

#Region " Designer "

#End Region

End Class
