' Backs up and restores the program's parameter folder as a ZIP archive, and keeps a copy of it
' when the form closes. Export and import both work through the same "NorbeTia Parameter" folder
' under the user's temp directory, which is cleared before each use. On the tablet build they read
' or write the local Parameter folder under the application directory; otherwise they reach the
' device through `Device`, connecting only when it is not already connected. The export cleans the
' copy and adds an empty NorbeTia.tmp marker before packing, and the import refuses archives
' without that marker. The nested classes hold simple settings entries, and StandardWert maps its
' Abbildung code to a display name.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports Janus.Windows.EditControls
Imports Janus.Windows.UI.Tab
Imports OpenNETCF.Desktop.Communication

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Disabling the tab and calling DoEvents repaints the form as disabled before the long copy
    ''' starts. The outer Finally turns the tab back on however the handler ends, including the
    ''' early Returns.
    ''' </summary>
    Private Sub cmdDatenaustauschExport_Click(sender As Object, e As EventArgs) Handles cmdDatenaustauschExport.Click
        Try
            Tab_Datenaustausch.Enabled = False
            Application.DoEvents()
            Using dlg As New SaveFileDialog()
                dlg.AddExtension = True
                dlg.CheckPathExists = True
                dlg.DefaultExt = ".zip"
                dlg.FileName = "NorbeTia_Parameter.zip"
                dlg.Filter = "ZIP-Dateien (*.zip)|*.zip"
                dlg.OverwritePrompt = True
                dlg.Title = "NorbeTia-Parameter speichern unter..."
                dlg.ValidateNames = True
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ' This temp folder is shared with the import. It is deleted first so that
                    ' files left from an earlier run cannot end up in the new archive.
                    Dim tempVerzeichnis As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "NorbeTia Parameter")
                    If Directory.Exists(tempVerzeichnis) Then
                        Directory.Delete(tempVerzeichnis, True)
                    End If
                    ' Unsaved changes are saved through the OK handler first. If the form is still
                    ' dirty afterwards, the export stops without writing any archive.
                    If Dirty Then
                        cmdOK_Click(cmdOK, Nothing)
                        If Dirty Then
                            Return
                        End If
                    End If
                    If Funktionen.Tablet_Version Then
                        Dim quellVerzeichnis As String = Path.Combine(My.Application.Info.DirectoryPath, "Parameter")
                        My.Computer.FileSystem.CopyDirectory(quellVerzeichnis, tempVerzeichnis, True)
                        Datenaustausch_temporären_Parameterordner_bereinigen(tempVerzeichnis, True)
                        ' The user already confirmed overwriting in the dialog, so an existing
                        ' archive is removed before packing into that name.
                        If File.Exists(dlg.FileName) Then
                            File.Delete(dlg.FileName)
                        End If
                        Funktionen.OrdnerPacken(tempVerzeichnis, dlg.FileName)
                    Else
                        ' The marquee runs on its own background thread and receives its message
                        ' as the thread's start argument. Because the thread is a background
                        ' thread, it cannot keep the process alive.
                        Dim progressThread As New Thread(Sub(a) Funktionen.Show_Progress_Marquee(CStr(a)))
                        progressThread.IsBackground = True
                        progressThread.Start("Einstellungen werden gesichert...")
                        ' The flag records whether this handler opened the connection. The Finally
                        ' block then disconnects only a connection it made itself, and a
                        ' connection that already existed stays open.
                        Dim verbunden As Boolean = False
                        If Not Device.Connected Then
                            Device.Connect()
                            verbunden = True
                        End If
                        Try
                        Directory.CreateDirectory(tempVerzeichnis)
                        ' The device-side path is built from the value selected in the
                        ' installation combo box plus "Parameter".
                        Dim geraetVerzeichnis As String = Path.Combine(CStr(cmbGEOINTInstallation_Einrichtung.SelectedValue), "Parameter")
                        ' Two levels are walked. Files at the top are copied directly, and for
                        ' each top-level folder, the entries directly inside it are copied into a
                        ' matching local folder.
                        For Each eintrag As RAPI_Wrapper.FileInformation In Device.EnumFiles(geraetVerzeichnis & "\*")
                            If CType(eintrag.FileAttributes, RAPI.RAPIFileAttributes).HasFlag(RAPI.RAPIFileAttributes.Directory) Then
                                Dim ordnerName As String = eintrag.FileName.ToLower().Trim()
                                ' The name is lowercased and trimmed before comparing, so
                                ' help-text and sound folders are never fetched from the device in
                                ' any casing. The cleanup step would delete them anyway.
                                If ordnerName <> "hilfetexte" AndAlso ordnerName <> "wav" Then
                                    Dim lokalerOrdner As String = Path.Combine(tempVerzeichnis, eintrag.FileName)
                                    Dim geraetOrdner As String = Path.Combine(geraetVerzeichnis, eintrag.FileName)
                                    Directory.CreateDirectory(lokalerOrdner)
                                    For Each unterEintrag As RAPI_Wrapper.FileInformation In Device.EnumFiles(geraetOrdner & "\*")
                                        Dim lokaleDatei As String = Path.Combine(lokalerOrdner, unterEintrag.FileName)
                                        Device.CopyFileFromDevice(lokaleDatei, Path.Combine(geraetOrdner, unterEintrag.FileName), True)
                                    Next
                                End If
                            Else
                                Dim lokaleDatei As String = Path.Combine(tempVerzeichnis, eintrag.FileName)
                                Device.CopyFileFromDevice(lokaleDatei, Path.Combine(geraetVerzeichnis, eintrag.FileName), True)
                            End If
                        Next
                        Datenaustausch_temporären_Parameterordner_bereinigen(tempVerzeichnis, True)
                        If File.Exists(dlg.FileName) Then
                            File.Delete(dlg.FileName)
                        End If
                        Funktionen.OrdnerPacken(tempVerzeichnis, dlg.FileName)
                        Finally
                        If verbunden Then
                            Device.Disconnect()
                        End If
                        End Try
                        ' This end call sits outside the Try. When an exception skips it, the
                        ' Catch clears Show_Progress_Marquee_aktiv instead.
                        Funktionen.Show_Progress_Marquee_Beenden(progressThread)
                    End If
                    GsMessageBox.Show("Einstellungen erfolgreich gesichert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    TabControl2.SelectedTab = Tab_Einrichtung
                End If
            End Using
        Catch ex As Exception
            ' A ThreadAbortException gets no error message, but the marquee flag below is still
            ' cleared.
            If Not TypeOf ex Is ThreadAbortException Then
                Fehlermeldung(ex, "Fehler beim Sichern der Einstellungen!")
            End If
            Try
                ' This is the fallback for when the exception left before
                ' Show_Progress_Marquee_Beenden ran. Its own errors are ignored so that they
                ' cannot replace the original exception.
                Funktionen.Show_Progress_Marquee_aktiv = False
                Application.DoEvents()
            Catch
            End Try
        Finally
            Tab_Datenaustausch.Enabled = True
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Strips a copied parameter folder of help texts, sound files, the error log and top-level
    ''' *.bak files. When the flag is set, it writes the zero-byte NorbeTia.tmp marker that the
    ''' import checks for.
    ''' </summary>
    Private Sub Datenaustausch_temporären_Parameterordner_bereinigen(Verzeichnis As String, Optional Hilfsdatei_NorbeTia_tmp_anlegen As Boolean = True)
        ' Only these two folders are removed, and only when they sit directly under Verzeichnis.
        Dim ordner As New List(Of String)
        ordner.Add("Hilfetexte")
        ordner.Add("wav")
        For Each ordnerName As String In ordner
            Dim ordnerPfad As String = Path.Combine(Verzeichnis, ordnerName)
            If Directory.Exists(ordnerPfad) Then
                Directory.Delete(ordnerPfad, True)
            End If
        Next
        Dim dateien As New List(Of String)
        dateien.Add("GeoInt_Fehlerlog.txt")
        ' GetFiles without a search option looks only in the top directory, so *.bak files in
        ' subfolders stay in place.
        dateien.AddRange(Directory.GetFiles(Verzeichnis, "*.bak"))
        For Each datei As String In dateien
            ' GetFiles returns full paths while the log entry is a bare name, so both are reduced
            ' to the file name and recombined. For example, "C:\Temp\NorbeTia Parameter\a.bak"
            ' becomes "a.bak", then the same full path again.
            Dim dateiPfad As String = Path.Combine(Verzeichnis, Path.GetFileName(datei))
            ' The existence check lets a missing error log or backup file pass without raising an
            ' error.
            If File.Exists(dateiPfad) Then
                File.Delete(dateiPfad)
            End If
        Next
        If Hilfsdatei_NorbeTia_tmp_anlegen Then
            ' FileMode.Create creates or truncates the file, so the marker always has zero bytes.
            ' The Using block closes the handle at once, before the folder is packed.
            Using New FileStream(Path.Combine(Verzeichnis, "NorbeTia.tmp"), FileMode.Create)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the export. The archive is unpacked into the shared temp folder, checked for the
    ''' marker, and copied either to the local Parameter folder or to the device, after which the
    ''' form reloads its data.
    ''' </summary>
    Private Sub cmdDatenaustauschImport_Click(sender As Object, e As EventArgs) Handles cmdDatenaustauschImport.Click
        Try
            Tab_Datenaustausch.Enabled = False
            Application.DoEvents()
            Using dlg As New OpenFileDialog()
                dlg.AddExtension = True
                dlg.CheckFileExists = True
                dlg.CheckPathExists = True
                dlg.DefaultExt = ".zip"
                dlg.FileName = "NorbeTia_Parameter.zip"
                dlg.Filter = "ZIP-Dateien (*.zip)|*.zip"
                dlg.Multiselect = False
                dlg.Title = "NorbeTia-Parameter importieren"
                dlg.ValidateNames = True
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ' Any answer other than OK returns here, before the temp folder or any target
                    ' is touched.
                    If GsMessageBox.Show("HINWEIS:" & vbCrLf & vbCrLf & "Durch den Import der Datei werden sämtliche Einstellungen im Verwaltungsprogramm überschrieben!" & vbCrLf & vbCrLf & "Sollte NorbeTia aktuell noch auf dem Gerät geöffnet sein, beenden Sie dieses bitte vorab." & vbCrLf & vbCrLf & "Wirklich fortfahren?", Programmname, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) <> DialogResult.OK Then
                        Return
                    End If
                    ' Clearing the folder stops files from a previous export or import from mixing
                    ' with the unpacked archive.
                    Dim tempVerzeichnis As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "NorbeTia Parameter")
                    If Directory.Exists(tempVerzeichnis) Then
                        Directory.Delete(tempVerzeichnis, True)
                    End If
                    Funktionen.DateiEntpacken(dlg.FileName, tempVerzeichnis, "")
                    ' The export writes an empty NorbeTia.tmp marker into the archive, so an
                    ' archive without it is rejected here before anything on the device or tablet
                    ' is overwritten.
                    If Not File.Exists(Path.Combine(tempVerzeichnis, "NorbeTia.tmp")) Then
                        GsMessageBox.Show("Bei der gewählten ZIP-Datei handelt es sich offenbar nicht um eine NorbeTia-Sicherung!" & vbCrLf & vbCrLf & "Bitte prüfen Sie, ob Sie die korrekte Datei ausgewählt haben oder führen Sie den Export ggf. erneut am Quellsystem durch.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    ' The marker is removed before copying, so it never reaches the target folder.
                    File.Delete(Path.Combine(tempVerzeichnis, "NorbeTia.tmp"))
                    If Funktionen.Tablet_Version Then
                        Dim zielVerzeichnis As String = Path.Combine(My.Application.Info.DirectoryPath, "Parameter")
                        ' Existing files are overwritten. Files in the target that are not in the
                        ' archive remain.
                        My.Computer.FileSystem.CopyDirectory(tempVerzeichnis, zielVerzeichnis, True)
                    Else
                        ' Same connection rule as in the export: only a connection opened here is
                        ' closed in the Finally block.
                        Dim verbunden As Boolean = False
                        If Not Device.Connected Then
                            Device.Connect()
                            verbunden = True
                        End If
                        Try
                        Dim progressThread As New Thread(Sub(a) Funktionen.Show_Progress_Marquee(CStr(a)))
                        progressThread.IsBackground = True
                        progressThread.Start("Einstellungen werden importiert...")
                        Dim geraetVerzeichnis As String = Path.Combine(CStr(cmbGEOINTInstallation_Einrichtung.SelectedValue), "Parameter")
                        ' Top-level files are copied first. The loop below then handles one level
                        ' of subfolders, so folders nested deeper in the archive are not copied.
                        For Each quellDatei As String In Directory.GetFiles(tempVerzeichnis, "*.*")
                            Dim zielDatei As String = Path.Combine(geraetVerzeichnis, Path.GetFileName(quellDatei))
                            ' An existing device file is first set to Normal, which clears a
                            ' read-only flag, and then deleted. Failures of either step are
                            ' swallowed, and the copy with overwrite set is still attempted.
                            If Device.DeviceFileExists(zielDatei) Then
                                Try
                                    Try
                                        Device.SetDeviceFileAttributes(zielDatei, RAPI.RAPIFileAttributes.Normal)
                                    Catch
                                    End Try
                                    Device.DeleteDeviceFile(zielDatei)
                                Catch
                                End Try
                            End If
                            Device.CopyFileToDevice(quellDatei, zielDatei, True)
                        Next
                        For Each quellOrdner As String In Directory.GetDirectories(tempVerzeichnis)
                            ' The device path is rebuilt for each archive subfolder. No folder is
                            ' created on the device here.
                            geraetVerzeichnis = Path.Combine(CStr(cmbGEOINTInstallation_Einrichtung.SelectedValue), "Parameter", Path.GetFileName(quellOrdner))
                            For Each quellDatei As String In Directory.GetFiles(quellOrdner, "*.*")
                                Dim zielDatei As String = Path.Combine(geraetVerzeichnis, Path.GetFileName(quellDatei))
                                If Device.DeviceFileExists(zielDatei) Then
                                    Try
                                        Try
                                            Device.SetDeviceFileAttributes(zielDatei, RAPI.RAPIFileAttributes.Normal)
                                        Catch
                                        End Try
                                        Device.DeleteDeviceFile(zielDatei)
                                    Catch
                                    End Try
                                End If
                                Device.CopyFileToDevice(quellDatei, zielDatei, True)
                            Next
                        Next
                        ' This end call is inside the Try, so an exception during copying skips it
                        ' and leaves the marquee to the flag in the Catch.
                        Funktionen.Show_Progress_Marquee_Beenden(progressThread)
                        Finally
                        If verbunden Then
                            Device.Disconnect()
                        End If
                        End Try
                    End If
                    ' Runs after either branch, only once copying has finished, and before the
                    ' success message.
                    LadeDateien()
                    LeseDateien()
                    GsMessageBox.Show("Einstellungen erfolgreich importiert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    TabControl2.SelectedTab = Tab_Einrichtung
                End If
            End Using
        Catch ex As Exception
            If Not TypeOf ex Is ThreadAbortException Then
                Fehlermeldung(ex, "Fehler beim Importieren der Einstellungen!")
            End If
            Try
                Funktionen.Show_Progress_Marquee_aktiv = False
                Application.DoEvents()
            Catch
            End Try
        Finally
            Tab_Datenaustausch.Enabled = True
            Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Runs only on the tablet build, when saving is checked and a backup path is entered. The
    ''' backup then holds a cleaned copy of the local Parameter folder.
    ''' </summary>
    Private Sub frmMain_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If Funktionen.Tablet_Version AndAlso chkProjekteSichern.Checked AndAlso Not String.IsNullOrWhiteSpace(txtSicherungsverzeichnis.Text) Then
                Dim sicherungsVerzeichnis As String = Path.Combine(txtSicherungsverzeichnis.Text, "NorbeTia Sicherung")
                Try
                    If Not Directory.Exists(sicherungsVerzeichnis) Then
                        Directory.CreateDirectory(sicherungsVerzeichnis)
                    End If
                Catch ex As Exception
                    ' If the backup folder cannot be created, the backup is skipped. Closing is
                    ' not cancelled, and the Finally block still re-enables the form.
                    Return
                End Try
                ' The form is disabled for the duration of the copy and re-enabled in the Finally
                ' block.
                Me.Enabled = False
                Dim quellVerzeichnis As String = Path.Combine(My.Application.Info.DirectoryPath, "Parameter")
                Dim zielVerzeichnis As String = Path.Combine(sicherungsVerzeichnis, "Parameter")
                ' The previous backup is removed entirely, so files since deleted from the source
                ' do not linger in it.
                If Directory.Exists(zielVerzeichnis) Then
                    Directory.Delete(zielVerzeichnis, True)
                End If
                My.Computer.FileSystem.CopyDirectory(quellVerzeichnis, zielVerzeichnis, True)
                ' No NorbeTia.tmp marker is written into the backup folder.
                Datenaustausch_temporären_Parameterordner_bereinigen(zielVerzeichnis, False)
            End If
        Catch ex As Exception
            ' Errors are swallowed and the form still closes. A break happens only while a
            ' debugger is attached.
            If Debugger.IsAttached Then
                Debugger.Break()
            End If
        Finally
            Me.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Both flags default to True, so a new symbol code counts for both Kataster and Topografie
    ''' unless it is set otherwise.
    ''' </summary>
    Public Class Symbolcode
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
        Public Property Kataster As Boolean = True
        Public Property Topografie As Boolean = True
    End Class

    ''' <summary>
    ''' Unlike the other entries, Bezeichner starts as Nothing rather than an empty string.
    ''' zustaendigestelle carries a fixed default label.
    ''' </summary>
    Public Class Reflektorhoehe
        Public Property Bezeichner As String = Nothing
        Public Property Wert As String = String.Empty
        Public Property zustaendigestelle As String = "Reflektorhöhe"
    End Class

    ''' <summary>
    ''' zustaendigestelle defaults to "linear".
    ''' </summary>
    Public Class Exzentrum
        Public Property zustaendigestelle As String = "linear"
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
    End Class
    ''' <summary>
    ''' An ID is kept alongside the value and label.
    ''' </summary>
    Public Class Prisma
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
        Public Property ID As String = String.Empty
    End Class

    ''' <summary>
    ''' Holds a value and a label, like the following entry classes.
    ''' </summary>
    Public Class Abmarkungsart
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
    End Class

    Public Class Herkunft
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
    End Class

    Public Class Genauigkeitsstufe
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
    End Class

    Public Class EinKoordinatenstatus
        Public Property Wert As String = String.Empty
        Public Property Bezeichner As String = String.Empty
    End Class

    ''' <summary>
    ''' Holds only a value, with no label.
    ''' </summary>
    Public Class Bemerkung
        Public Property Wert As String = String.Empty
    End Class
    ''' <summary>
    ''' Holds only a name.
    ''' </summary>
    Public Class Meßstapel
        Public Property Name As String = String.Empty
    End Class

    Partial Public Class StandardWert
        Implements IXmlSerializable

        ''' <summary>
        ''' Every setting is stored as a string, and all except Abbildung start empty.
        ''' </summary>
        Public Property LST As String = String.Empty

        Public Property Wert As String = String.Empty

        Public Property FlächenMGH As String = String.Empty

        Public Property FlächenMRW As String = String.Empty

        Public Property KooStreckenMGH As String = String.Empty

        Public Property KooStreckenMRW As String = String.Empty

        Public Property Fehlergrenze As String = String.Empty

        ''' <summary>
        ''' Holds the projection code. The default "2" reads as "lokal" through Abbildung_Text.
        ''' </summary>
        Public Property Abbildung As String = "2"

        Public Property Abbildung_Text As String
            Get
                ' Only "0" and "1" have names; any other code, including an empty string, reads as
                ' "lokal". In the setter, any text other than "GK" or "UTM" stores "2". For
                ' example, an Abbildung of "5" reads as "lokal", and writing that text back stores
                ' "2", so a round trip turns unknown codes into "2".
                Select Case Abbildung
                    Case "0"
                        Return "GK"
                    Case "1"
                        Return "UTM"

                    Case Else
                        Return "lokal"
                End Select
            End Get
            Set(ByVal value As String)
                Select Case value
                    Case "GK"
                        Abbildung = "0"
                    Case "UTM"
                        Abbildung = "1"
                    Case Else
                        Abbildung = "2"
                End Select
            End Set
        End Property
    End Class

End Class
