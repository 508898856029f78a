' Handles two jobs on the main form: it tracks edits on the settings controls, and it installs or
' updates the mobile application on a device connected through the Device wrapper. A fresh install
' or a per-row update enters Update_bzw_Neuinstallation_durchführen. That method picks target
' directories and runs Update_mobil_einspielen once in counting mode to size the progress bar,
' then again to copy. Each file is copied on a background thread, and the two sides share
' _Thread_Device_Datei_kopieren_Obj and Thread_Device_Datei_kopieren_ex. Afterwards the
' installation list is rebuilt, and the list view lazily gets one update button per row; a row's
' button click must set _UpdateButton_gewählter_Index before the update path reads it.
Imports OpenNETCF.Desktop.Communication
Imports System.Threading
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Janus.Windows.Common

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


#Region "Allgemein"
    ''' <summary>
    ''' One handler serves all listed settings controls. Some senders also enable dependent controls
    ''' or mirror a value, and every sender marks the form Dirty, which the installation combo box
    ''' later checks before offering to save.
    ''' </summary>
    Private Sub Einstellung_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbFotos_Projekt.ValueChanged, tbFotos_Messung.ValueChanged, chkAbsteckung_PNR_ZuschlagAbfragen.CheckedChanged, cmbGPS_DefaultGST.SelectedIndexChanged, chkAuswertung_Standpunkt_ohne_Ziele.CheckedChanged, txtGPS_Antennenhöhe_Fix.ValueChanged, chkGPS_Antennenhöhe_Fix.CheckedChanged, chkGPS_Mittelung_ZeitlicherAbstand.CheckedChanged, chkGPS_Mittelung_VRS.CheckedChanged, txtGPS_Mittelung_ZeitlicherAbstand.ValueChanged, cmbKompasskorrektur.SelectedIndexChanged, cmbGrafik_Schnittstelle.SelectedIndexChanged, cmbAbsteckungPunktcode.SelectedIndexChanged, chkGPS_Messung_schlechte_Epochen_verwerfen.CheckedChanged, txtPunktMaximalgröße.ValueChanged, chkPNRFelder_GST_anzeigen.CheckedChanged, chkPunktliste_GST_anzeigen.CheckedChanged, chkProjekteSichern.CheckedChanged
        If sender Is txtPunktMaximalgröße Then
            ' The mirroring runs one way only: changing the point size overwrites the text size,
            ' but changing the text size leaves the point size alone.
            txtTextMaximalgröße.Value = txtPunktMaximalgröße.Value
        ElseIf sender Is chkPNRFelder_GST_anzeigen Then
            cmbPNRFelder_GST_anzeigen.Enabled = chkPNRFelder_GST_anzeigen.Checked
        ElseIf sender Is chkPunktliste_GST_anzeigen Then
            cmbPunktliste_GST_anzeigen.Enabled = chkPunktliste_GST_anzeigen.Checked
        ElseIf sender Is chkProjekteSichern Then
            ' All four backup controls follow the checkbox, so the drive, interval and folder can
            ' only be edited while backups are enabled.
            cmbSicherungslaufwerk.Enabled = chkProjekteSichern.Checked
            cmbSicherungsintervall.Enabled = chkProjekteSichern.Checked
            txtSicherungsverzeichnis.Enabled = chkProjekteSichern.Checked
            cmdSicherungsverzeichnis.Enabled = chkProjekteSichern.Checked
        ElseIf sender Is tbFotos_Messung Then
            ' The trackbar value is shown as a percentage label; for example, a value of 75
            ' displays "75%".
            lbFotos_Messung.Text = tbFotos_Messung.Value & "%"
        ElseIf sender Is tbFotos_Projekt Then
            lbFotos_Projekt.Text = tbFotos_Projekt.Value & "%"
        ElseIf sender Is chkGPS_Antennenhöhe_Fix Then
            txtGPS_Antennenhöhe_Fix.Enabled = chkGPS_Antennenhöhe_Fix.Checked
        ElseIf sender Is chkGPS_Mittelung_ZeitlicherAbstand Then
            txtGPS_Mittelung_ZeitlicherAbstand.Enabled = chkGPS_Mittelung_ZeitlicherAbstand.Checked
        End If

        ' Set for every sender, including those with no branch above.
        Dirty = True
    End Sub
#End Region

#Region "Update Installieren"
    Private Sub cmdInstallieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstallieren.Click
        ' This button always takes the fresh-install path.
        Update_bzw_Neuinstallation_durchführen(True)
    End Sub

    ''' <summary>
    ''' With ist_Neuinstallation True, the method installs into exactly one directory, chosen in a
    ''' dialog or derived as the standard program folder. With False, it updates the installation
    ''' row picked through _UpdateButton_gewählter_Index. When no target results, for example
    ''' because the dialog was cancelled, nothing is copied and the form is simply re-enabled.
    ''' </summary>
    Private Sub Update_bzw_Neuinstallation_durchführen(ByVal ist_Neuinstallation As Boolean)
        Try
            ' ### Die Quellpfade der zu kopierenden Dateien ermitteln ###
            Dim Quellpfad As String = Path.Combine(Application.StartupPath, "mobil")

            ' ### Prüfen ob alle Installationsdateien vorhanden sind ###
            If Not Directory.Exists(Quellpfad) Then
                ' Returns before the form is disabled, so there is nothing to restore on this
                ' path.
                Messagebox_BringToFront("Die Installationsdateien für das mobile Gerät (Ordner 'mobil') wurden nicht gefunden!" &
                                        vbNewLine & vbNewLine & "Um diese erneut herunterzuladen, löschen Sie bitte das aktuelle Verzeichnis """ & Application.StartupPath & """ und führen die ""NorbeTia Update.exe"" aus.", Programmname,
                                        MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            ' Stays disabled until the end of the method, which is also reached after errors
            ' caught by the outer Try.
            Form_Enabled = False

            Dim ist_Neueinrichtung = False
            '###############################################################################################################
            ' ### Den Pfad über den Benutzer wählen lassen und Installationsverzeichnis prüfen ###
            Dim Ziel As New List(Of String)
            If ist_Neuinstallation Then
                Dim Zielpfad = String.Empty
                ' Marks this run as a first installation, which later selects the progress
                ' caption, skips the license check and triggers the rescan and shortcut creation.
                ist_Neueinrichtung = True
                ' If the user cancels the browser dialog, Ziel stays empty and the copy block
                ' below is skipped.
                If Not chkInstallStandardpfad.Checked Then
                    ' ### Pfad vom Benutzer erfragen ###
                    Using vb As New frmPELVOMEX_VerzeichnisBrowser
                        vb.Init_Titel("Installationsverzeichnis wählen")
                        If vb.ShowDialog(Me) = DialogResult.OK Then
                            ' Endbenennung
                            If Not vb.Pfad.ToLower.EndsWith("geo mobile") Then
                                Zielpfad = Path.Combine(vb.Pfad, "GEO mobile")
                            Else
                                Zielpfad = vb.Pfad
                            End If

                            Ziel.Add(Zielpfad)
                        End If
                    End Using
                Else
                    ' ### STANDARDPFAD - INSTALLATION ###
                    ' ### 1. NorbeTia im Verzeichnis \Program Files\GEO mobile\ installieren ###
                    Device.Connect()

                    Dim Programme As String = String.Empty

                    ' The localized folder name is preferred when it exists on the device;
                    ' otherwise the English name is used and created if missing.
                    If Device.DeviceFileExists("Programme") Then Programme = "Programme" Else Programme = "Program Files"

                    If Not Device.DeviceFileExists(Programme) Then
                        Device.CreateDeviceDirectory(Programme)
                    End If

                    ' Both parts are relative, so the result is "Programme\GEO mobile" or "Program
                    ' Files\GEO mobile" with no leading separator.
                    Zielpfad = Path.Combine(Programme, "GEO mobile")

                    ' The connection is closed here and reopened before copying.
                    Device.Disconnect()

                    Ziel.Add(Zielpfad)
                End If
            Else
                ' ### Prüfen welche Installationen aktualisiert werden sollen ###
                If _GEOINT_Installationen.Count >= 1 Then
                    ' ### getickte Verzeichnisse holen ###
                    Ziel = Update_Gewählte_Verzeichnisse()
                End If
            End If

            ' ### Prüfen ob mindestens ein Verzeichnis gewählt wurde ###
            '###############################################################################################################
            If Ziel.Count >= 1 Then
                ' ### Es wurde ein Zielverzeichnis gewählt! ###
                Device.Connect()

                ' Reset before the counting pass, because Update_mobil_einspielen only ever adds
                ' to this counter.
                _Anzahl_Dateien_zum_Kopieren = 0

                ' ### 1. Dateien kopieren ###
                ' Hinweis: Der erste Aufruf mit nur_Anzahl_ermitteln = True dient nur zum Zählen der zu kopierenden Dateien für die Progressbar!
                Update_mobil_einspielen(Quellpfad, String.Empty, True, True, Nothing, True)

                ' Timer zum sammeln der GPS - Buchse stoppen!
                Timer1.Enabled = False
                ' The settings tabs are locked while files are transferred.
                TabControl2.Enabled = False

                Using f As New frmProgress
                    If ist_Neueinrichtung Then
                        ' ### 1 x installieren ###
                        f.Init("NorbeTia wird auf dem Gerät installiert...", _Anzahl_Dateien_zum_Kopieren)
                    Else
                        ' ### mehrere Verzeichnisse aktualisieren ###
                        _Anzahl_Dateien_zum_Kopieren *= Ziel.Count
                        ' Each target receives the full file set, so the step count is multiplied.
                        ' For example, 120 files and 2 targets give 240 progress steps.
                        f.Init("NorbeTia wird auf dem Gerät aktualisiert...", _Anzahl_Dateien_zum_Kopieren)
                    End If

                    f.Show(Me)

                    Dim abgebrochen As Boolean = False

                    Try
                        ' Targets are processed in order. A failure in one target is recorded in
                        ' abgebrochen, but the later targets are still tried.
                        For y As Integer = 0 To Ziel.Count - 1
                            ' Lizenzdatei des Zielverzeichnisses aktualisieren!
                            ' Wenn die Lizenz nicht upgedatet (verlängert) werden konnte oder vom Benutzer nicht erwünscht: NICHT updaten!
                            Dim ist_Update_erlaubt As Boolean = True
                            If Not ist_Neueinrichtung Then
                                ' The flag is passed into the license step so it can veto copying
                                ' into this target. A veto counts as an abort and suppresses the
                                ' success message.
                                Aktualisiere_Lizenz_Onlineabfrage(Ziel(y), Hole_Büronamen_aus_Device_Lizenzdatei(Ziel(y)), ist_Update_erlaubt, True)
                            End If

                            If ist_Update_erlaubt Then
                                Update_mobil_einspielen(Quellpfad, Ziel(y), True, False, f, True)

                                ' Update_mobil_einspielen returns early after a failed file
                                ' without clearing the worker's exception field, so a non-Nothing
                                ' value here signals that the copy stopped.
                                If Not Thread_Device_Datei_kopieren_ex Is Nothing Then abgebrochen = True
                                If Not ist_Neueinrichtung AndAlso Not abgebrochen Then
                                    ' neue Geoidtabelle(n) zum gewählten Verzeichnis kopieren, sofern die Installation ein Update benötigt
                                    Geoidtabelle_prüfen(Ziel(y))
                                End If
                            Else
                                abgebrochen = True
                            End If
                        Next
                    Catch ex As Exception
                        ' Any exception from the license check, the copy or the geoid step lands
                        ' here and aborts the whole loop, including remaining targets.
                        abgebrochen = True
                        Messagebox_BringToFront("Fehler beim Kopieren der NorbeTia - Programmdateien auf das mobile Gerät!" & vbNewLine & "Bitte stellen Sie sicher, dass NorbeTia auf dem Gerät aktuell NICHT gestartet ist!" &
                                        vbNewLine & vbNewLine & "Beschreibung: " & ex.Message & vbNewLine & vbNewLine & ex.StackTrace, Programmname, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
                    End Try

                    ' The GPS timer is restarted whether or not copying succeeded.
                    Timer1.Enabled = True

                    ' ### 3. Device disconnecten ###
                    Device.Disconnect()

                    ' A fresh install rescans the device to find the new directory. An update only
                    ' refreshes version data of the already known list.
                    If ist_Neueinrichtung Then
                        '###############################################################################################################

                        _GEOINT_Installationen = Suche_GEOINT_Installationen_auf_dem_Gerät()

                        '###############################################################################################################

                        ' ### Desktop und Startmenüverknüpfungen erstellen ###
                        If Device.Verbindungsart <> RAPI_Wrapper.eVerbindungsart.IP Then
                            ' Shortcuts are created only for non-IP connections. Any failure is
                            ' swallowed after a best-effort disconnect, so shortcut problems never
                            ' fail the installation.
                            Try
                                If _GEOINT_Installationen.Count > 0 Then
                                    Device.Connect()

                                    ' Verknüpfung auf dem Desktop erstellen!
                                    Dim Dateiname As String = "\windows\desktop\NorbeTia.lnk"
                                    If Device.DeviceFileExists("\windows\desktop") Then
                                        If Device.DeviceFileExists(Dateiname) Then Device.DeleteDeviceFile(Dateiname)
                                        ' The target is wrapped in quotes because the path
                                        ' contains a space. The shortcut points at the first
                                        ' installation found by the rescan, and an existing
                                        ' shortcut is deleted first so it is replaced.
                                        Device.CreateDeviceShortcut(Dateiname, """" & Path.Combine(_GEOINT_Installationen(0).Pfad, "Start.exe") & """")
                                    End If

                                    ' Startmenüverknüpfung erstellen!
                                    Dateiname = String.Empty
                                    ' The localized start menu folder is tried first, then the
                                    ' English one. If neither exists, Dateiname stays empty and no
                                    ' start menu shortcut is made.
                                    If Device.DeviceFileExists("\windows\startmenü") Then
                                        Dateiname = "\windows\startmenü\NorbeTia.lnk"
                                    ElseIf Device.DeviceFileExists("\windows\start menu") Then
                                        Dateiname = "\windows\start menu\NorbeTia.lnk"
                                    End If
                                    If Not Dateiname = String.Empty Then

                                        If Device.DeviceFileExists(Dateiname) Then Device.DeleteDeviceFile(Dateiname)
                                        Device.CreateDeviceShortcut(Dateiname, """" & Path.Combine(_GEOINT_Installationen(0).Pfad, "Start.exe") & """")
                                    End If
                                    Device.Disconnect()
                                End If
                            Catch ex As Exception
                                Try
                                    Device.Disconnect()
                                Catch
                                End Try
                            End Try
                        End If
                    Else
                        ' ### Version etc. neu ermitteln ###
                        Funktionen.Update_GEOINT_Installationsinformationen(_GEOINT_Installationen)
                    End If


                    ' ### mögliche neu aufgefundene Installationen anzeigen lassen ###
                    '###############################################################################################################
                    Update_Init_Installationen(_GEOINT_Installationen)
                    ' The success message and the jump to the license tab only happen when no
                    ' target was aborted.
                    If Not abgebrochen Then
                        If ist_Neueinrichtung Then
                            Messagebox_BringToFront("NorbeTia wurde erfolgreich auf dem Gerät installiert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                            Me.TabControl2.SelectedTab = Tab_Lizenz
                            cmdSoftlock.Focus()
                        Else
                            Messagebox_BringToFront("NorbeTia wurde erfolgreich auf Version " & Funktionen.InstallierteVersion() & " aktualisiert.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                        End If
                    End If
                    f.Close()
                End Using
            End If
        Catch ex As Exception
            ' Thread aborts are not reported to the user; all other errors are.
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                Fehlermeldung(ex, "Fehler bei der Installation des Updates auf dem mobilen Gerät!")
            End If
        End Try

        ' Reached after success, after a cancelled selection and after caught errors, so the form
        ' is always usable again.
        Form_Enabled = True
        Me.BringToFront()
        Me.Activate()
    End Sub

    ' Grundfunktion zur Meldungsausgabe im Vordergrund
    Private Function Messagebox_BringToFront(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, ByVal defaultbutton As MessageBoxDefaultButton) As DialogResult
        ' nach vorne bringen
        Me.Activate()

        ' Raising the form before showing the box keeps the message above this window instead of
        ' behind other applications.
        Me.BringToFront()

        ' Anzeige der Meldung
        Return GsMessageBox.Show(text, caption _
                                            , buttons, icon _
                                            , defaultbutton)
    End Function


    ''' <summary>
    ''' Recursive copy of a source tree to a device directory. With nur_Anzahl_ermitteln True it
    ''' only adds file counts to _Anzahl_Dateien_zum_Kopieren and never touches the device. With
    ''' Überschreiben False, files that already exist on the device are kept. Only the top-level
    ''' call passes ist_Basis_Verzeichnis True; recursive calls fall back to False, so old-file
    ''' deletion, version-file staging and the abort-on-error behaviour apply to the base folder
    ''' only.
    ''' </summary>
    Private Sub Update_mobil_einspielen(ByVal Quellverzeichnis As String, ByVal Zielverzeichnis As String, Optional ByVal Überschreiben As Boolean = True, Optional ByVal nur_Anzahl_ermitteln As Boolean = False, Optional formProgress As frmProgress = Nothing, Optional ByVal ist_Basis_Verzeichnis As Boolean = False)
        Dim Dateien As String()

        ' ###############################################################################################################################
        ' ### Mit dem neuen GSCOMMAND Updater werden bei einem Update alle Dateien zuerst gelöscht!
        ' ### Löschen der alten Dateien! ###
        If Not nur_Anzahl_ermitteln Then
            ' A missing target is created. An existing base target first has selected old files
            ' removed, matched by the four wildcard patterns below.
            If Not Device.DeviceFileExists(Zielverzeichnis) Then
                Device.CreateDeviceDirectory(Zielverzeichnis)
            ElseIf ist_Basis_Verzeichnis Then
                Dim DI_DLL As List(Of RAPI_Wrapper.FileInformation)()
                ' ReDim with upper bound 3 gives four slots, one per pattern.
                ReDim DI_DLL(3)

                DI_DLL(0) = Device.EnumFiles(Path.Combine(Zielverzeichnis, "SQLite.Interop*"))
                DI_DLL(1) = Device.EnumFiles(Path.Combine(Zielverzeichnis, "Ver_*"))
                DI_DLL(2) = Device.EnumFiles(Path.Combine(Zielverzeichnis, "geoint mobile.exe"))
                DI_DLL(3) = Device.EnumFiles(Path.Combine(Zielverzeichnis, "supersonic*"))

                ' *dll zum löschen durchlaufen ##############################################################################
                For z As Integer = 0 To DI_DLL.Count - 1
                    For i As Integer = 0 To DI_DLL(z).Count - 1
                        ' Keeps the UI painting while files are deleted one by one.
                        Application.DoEvents()

                        Dim DateinameQ As String = Path.Combine(Zielverzeichnis, DI_DLL(z).Item(i).FileName)

                        Try
                            Try
                                ' The attribute reset is attempted first so that read-only files
                                ' can be deleted. Its failure is ignored, and so is a failed
                                ' delete, because the copy that follows overwrites anyway.
                                Device.SetDeviceFileAttributes(DateinameQ, RAPI.RAPIFileAttributes.Normal)
                            Catch ex2 As Exception
                            End Try
                            Device.DeleteDeviceFile(DateinameQ)
                        Catch ex As Exception
                        End Try
                    Next i
                Next z
            End If
        End If

        Try
            ' ############################################################################################################################### 
            ' ### neue Versionsdatei anlegen! ###
            If ist_Basis_Verzeichnis Then
                Dim VersionsDateien As String()
                Dim VersionsDatei As FileInfo
                Dim VersionsDateiQ As String

                ' Exactly one Ver_* file next to the executable is staged into the source folder,
                ' so the copy pass deploys it. With zero or several matches nothing is staged, and
                ' any error is ignored. This also runs in counting mode, so the counting pass
                ' already includes the staged file.
                VersionsDateien = Directory.GetFiles(Application.StartupPath, "Ver_*")
                If VersionsDateien.Length = 1 Then
                    VersionsDatei = New FileInfo(VersionsDateien(0))
                    VersionsDateiQ = Path.Combine(Quellverzeichnis, VersionsDatei.Name)

                    If Not File.Exists(VersionsDateiQ) Then
                        File.Copy(VersionsDateien(0), VersionsDateiQ)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        ' ############################################################################################################################### 
        ' ### zu kopierende Dateien ermitteln ###
        Dateien = Directory.GetFiles(Quellverzeichnis)

        ' ### Anzahl der im Progress beim Kopieren anzuzeigenden Schritte erhöhen ###
        _Anzahl_Dateien_zum_Kopieren += Dateien.Length

        If Not nur_Anzahl_ermitteln Then

            ' ### geo mobile.exe ans Ende der Liste verschieben (falls enthalten), damit läuft die Installation im Hintergrund sicher fertig ###
            For i As Integer = 0 To Dateien.Count - 1
                ' The match is case-insensitive, and the entries after it shift left by one. For
                ' example, [a, geo mobile.exe, b, c] becomes [a, b, c, geo mobile.exe], so the
                ' main executable is copied last.
                If Path.GetFileName(Dateien(i)).ToLower = "geo mobile.exe" Then
                    Dim Programmdatei = Dateien(i)

                    For n As Integer = i To Dateien.Count - 1
                        If n = Dateien.Count - 1 Then
                            Dateien(n) = Programmdatei
                        Else
                            Dateien(n) = Dateien(n + 1)
                        End If
                    Next

                    Exit For
                End If
            Next

            For Each Datei In Dateien

                Dim DateiInfo As New FileInfo(Datei)

                ' Over non-IP connections this file is skipped but still advances the progress
                ' bar, keeping the steps in line with the count taken earlier.
                If Device.Verbindungsart <> RAPI_Wrapper.eVerbindungsart.IP AndAlso DateiInfo.Name.ToLower = "einrichtung.exe" Then
                    ' ### Bei Kopiervorgang die einrichtung.exe nicht kopieren (falls 32-bit - Device die 64-bit - Version installiert hat oder umgekehrt => Exception!
                    ' ### Außerdem ist eine Standardeinrichtung immer durch die neue mitgelieferte ( = vorgegebene) einrichtung.exe erfolgt. ###
                    If Not formProgress Is Nothing Then formProgress.PerformStep()
                Else
                    Try
                        ' ### Datei kopieren (neuen Thread starten damit es nicht bei Netzwerkinstallation mit Thread-Blockade abstürzt: Problem bleibt aber, wenn Kabelsalat defekt ist, denn dann ist kein Device mehr da!) ###
                        Dim Kopierdaten As New Thread_Device_Datei_kopieren_Daten
                        ' The copy parameters go through the shared field
                        ' _Thread_Device_Datei_kopieren_Obj, because the worker is started without
                        ' arguments.
                        Kopierdaten.DI = DateiInfo
                        Kopierdaten.DeviceDateiname = Path.Combine(Zielverzeichnis, Kopierdaten.DI.Name)
                        Kopierdaten.Überschreiben = Überschreiben
                        Kopierdaten.Device = Device

                        _Thread_Device_Datei_kopieren_Obj = Kopierdaten

                        Dim Kopierthread As New Threading.Thread(AddressOf Thread_Device_Datei_kopieren)
                        ' A background thread cannot keep the process alive if the application
                        ' closes during a copy.
                        Kopierthread.IsBackground = True
                        Kopierthread.Start()

                        ' Polls every 50 ms while pumping messages, so the UI stays responsive.
                        ' There is no timeout, so the wait lasts as long as the device call does.
                        While Kopierthread.IsAlive
                            Thread.Sleep(50) : Application.DoEvents()
                        End While

                        ' Rethrows the worker's error on this thread so the Catch below handles
                        ' it.
                        If Not Thread_Device_Datei_kopieren_ex Is Nothing Then Throw Thread_Device_Datei_kopieren_ex
                    Catch ex As Exception
                        ' ### Form_Progress verstecken da sonst bei gestarteter Einrichtung.exe, welche die Datei geoint mobile.exe kopieren will, Exception entsteht ###
                        If ist_Basis_Verzeichnis Then
                            ' Only the base-level call hides the progress dialog, reports the
                            ' failure and stops. In recursive calls the error is not reported here
                            ' and the loop moves on to the next file.
                            formProgress.Hide()

                            Messagebox_BringToFront("Fehler beim Kopieren der Datei '" & DateiInfo.Name & "' auf das mobile Gerät!" & vbNewLine & vbNewLine & "Beschreibung: " & ex.Message &
                                            vbNewLine & vbNewLine & "Bitte stellen Sie sicher, dass NorbeTia beendet wurde und starten das Gerät ggf. einmal neu.", Programmname, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                            ' Leaves Thread_Device_Datei_kopieren_ex set, which the caller reads
                            ' as an abort.
                            Exit Sub
                        End If
                    End Try

                    ' ### Schrittweite des Progress um einen Schritt erhöhen ###
                    If Not formProgress Is Nothing Then formProgress.PerformStep()
                End If
            Next
        End If

        ' ############################################################################################################################### 
        ' ### Für jedes Unterverzeichnis rekursiv aufrufen ###
        Dim Verzeichnisse As String() = Directory.GetDirectories(Quellverzeichnis)

        For Each Verzeichnis In Verzeichnisse

            Dim DirInfo As New DirectoryInfo(Verzeichnis)
            Dim Ziel As String = String.Empty
            If Not nur_Anzahl_ermitteln Then
                ' The device path is built by swapping the source prefix. For example, source
                ' "C:\App\mobil" and subfolder "C:\App\mobil\symbole" with target "\Programme\GEO
                ' mobile" give "\Programme\GEO mobile\symbole". In counting mode the target stays
                ' empty because it is never used.
                Ziel = Zielverzeichnis & Verzeichnis.Substring(Quellverzeichnis.Length)
            End If

            ' The folder name is compared trimmed and lowercase, so "Symbole " also matches.
            Select Case DirInfo.Name.ToLower.Trim
                Case "parameter", "symbole"
                    ' These two folders are copied without overwriting, so files already on the
                    ' device are kept while new files are added.
                    Update_mobil_einspielen(Verzeichnis, Ziel, False, nur_Anzahl_ermitteln, formProgress)
                Case Else
                    Update_mobil_einspielen(Verzeichnis, Ziel, True, nur_Anzahl_ermitteln, formProgress)
            End Select

        Next

    End Sub

    ' ### Device - Datei in zweitem Thread kopieren damit es auch bei einer Netzwerkinstallation ohne Blockade funktioniert, denn beim Netzwerk - Einrichtung ist der interne Device - Kopier-Befehl manchmal 1x (bei 26 Auswahlmöglichkeiten der Testdatei) länger als 26 Sekunden und der Thread Kopierbefehl bricht ab ###
    ' ### aber befehle kommen durch, der RAPI - Befehl bricht bloß ab. ###
    Private Sub Thread_Device_Datei_kopieren()
        ' Cleared at the start of each run, so the field only ever holds the error of the most
        ' recent file.
        Thread_Device_Datei_kopieren_ex = Nothing

        Dim Kopierdaten As Thread_Device_Datei_kopieren_Daten = _Thread_Device_Datei_kopieren_Obj

        ' Overwrite mode clears attributes first so read-only device files can be replaced. It
        ' then copies the file and sets the device times, using the source creation time as the
        ' access time and the source write time as the last write time.
        If Kopierdaten.Überschreiben Then
            Try
                If Device.DeviceFileExists(Kopierdaten.DeviceDateiname) Then Device.SetDeviceFileAttributes(Kopierdaten.DeviceDateiname, RAPI.RAPIFileAttributes.Normal)
                Device.CopyFileToDevice(Kopierdaten.DI.FullName, Kopierdaten.DeviceDateiname, True)

                Device.SetDeviceFileTime(Kopierdaten.DeviceDateiname, RAPI.RAPIFileTime.LastAccessTime, Kopierdaten.DI.CreationTime)
                Device.SetDeviceFileTime(Kopierdaten.DeviceDateiname, RAPI.RAPIFileTime.LastWriteTime, Kopierdaten.DI.LastWriteTime)
            Catch ex As Exception
                ' The error is stored for the waiting loop instead of being thrown, because an
                ' exception on this thread would not reach the caller.
                Thread_Device_Datei_kopieren_ex = ex
                Exit Sub
            End Try
        Else
            Try
                ' In keep mode a file is copied only when it is absent; an existing device file is
                ' left completely untouched.
                If Not Device.DeviceFileExists(Kopierdaten.DeviceDateiname) Then
                    Device.CopyFileToDevice(Kopierdaten.DI.FullName, Kopierdaten.DeviceDateiname, True)
                    Device.SetDeviceFileTime(Kopierdaten.DeviceDateiname, RAPI.RAPIFileTime.LastAccessTime, Kopierdaten.DI.CreationTime)
                    Device.SetDeviceFileTime(Kopierdaten.DeviceDateiname, RAPI.RAPIFileTime.LastWriteTime, Kopierdaten.DI.LastWriteTime)
                End If
            Catch ex As Exception
                Thread_Device_Datei_kopieren_ex = ex
                Exit Sub
            End Try
        End If

        Kopierdaten = Nothing
    End Sub

#End Region

#Region "Update 'Einrichtung'"
    ''' <summary>
    ''' Blinks the device picture by toggling between image 1 and no image on each tick. The timer
    ''' is paused during the swap so ticks cannot overlap.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False

        If IsNothing(picDevice.Image) Then
            picDevice.Image = ImageList1.Images(1)
        Else : picDevice.Image = Nothing
        End If

        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Returns the path of the list row whose button was clicked (_UpdateButton_gewählter_Index).
    ''' The loop exits at that row in both branches, so the list holds at most one path. When the
    ''' user declines a confirmation, an empty list is returned, and the caller then copies nothing.
    ''' </summary>
    Public Function Update_Gewählte_Verzeichnisse() As List(Of String)
        Update_Gewählte_Verzeichnisse = New List(Of String)
        Dim Anzahl_Verzeichnisse As Integer = 0
        Dim Anzahl_Verzeichnisse_ohne_Versionsnummer As Integer = 0
        Dim ist_bereits_installiert As Boolean

        ' ### Alle gewählten Verzeichnisse auflisten und überprüfen ob es sich um irgendwo bereits existierende Installationen handelt ###
        For i = 0 To lvInstallationen.Items.Count - 1
            If i = _UpdateButton_gewählter_Index Then
                Anzahl_Verzeichnisse += 1 : Update_Gewählte_Verzeichnisse.Add(_GEOINT_Installationen(i).Pfad)

                ' IsNumeric on the version string decides whether the version counts as
                ' determined.
                If Not IsNumeric(_GEOINT_Installationen(i).Version) Then
                    Anzahl_Verzeichnisse_ohne_Versionsnummer += 1
                End If

                ' The plain string comparison with the local version decides whether an update is
                ' needed or this version is already installed.
                If _GEOINT_Installationen(i).Version <> Funktionen.InstallierteVersion() Then
                    Exit For
                Else
                    ist_bereits_installiert = True
                    Exit For
                End If
            End If
        Next

        ' The undetermined-version prompt takes precedence, so the already-installed prompt is
        ' shown only when every selected version was determined.
        If Anzahl_Verzeichnisse_ohne_Versionsnummer > 0 Then
            Dim meldungstext As String = String.Empty
            If Anzahl_Verzeichnisse_ohne_Versionsnummer = 1 Then
                meldungstext = "Bei der ausgewählten Installation konnte die Versionsnummer nicht bestimmt werden."
            Else
                meldungstext = "Bei " & Anzahl_Verzeichnisse_ohne_Versionsnummer & " ausgewählten Installationen konnte die Versionsnummer nicht bestimmt werden."
            End If
            If Not Messagebox_BringToFront(meldungstext & vbNewLine & vbNewLine & "Möchten Sie diese nun trotzdem updaten?", Programmname, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                Update_Gewählte_Verzeichnisse.Clear()
            End If
        ElseIf ist_bereits_installiert Then
            If Not Messagebox_BringToFront("Die aktuelle Version scheint bereits auf dem Gerät installiert zu sein." & vbNewLine & vbNewLine & "Möchten Sie das Update nun trotzdem erneut übertragen?",
                Programmname, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                Update_Gewählte_Verzeichnisse.Clear()
            End If
        End If
    End Function

    ' ### Befüllt die ListView ###
    Public Sub Update_Init_Installationen(ByVal Installationen As List(Of Funktionen.GEOINT_Installation))
        ' The button list is cleared together with the rows, so lvInstallationen_DrawItem creates
        ' fresh buttons for the new rows.
        Try
            lvInstallationen.Items.Clear() : _lvInstallationen_Buttons.Clear()
            For Each Item In Installationen
                Dim li As New ListViewItem(Item.Pfad)

                ' Versions are compared as System.Version values. For example, an installed
                ' "2.1.0" against a local "2.3" compares as older, so the row turns pink and is
                ' checked. An equal or newer version turns green and unchecked.
                If Funktionen.InstallierteVersion() <> String.Empty Then
                    Dim v_lokal As New Version(Funktionen.InstallierteVersion())
                    Try
                        Dim v_installation As New Version(Item.Version)
                        If v_installation.CompareTo(v_lokal) >= 0 Then
                            li.BackColor = Color.LightGreen
                            li.Checked = False
                        Else
                            li.BackColor = Color.LightPink
                            li.Checked = True
                        End If

                    Catch ex As Exception
                        ' An installed version that cannot be parsed leaves the row's default
                        ' color and unchecked.
                        li.Checked = False
                    End Try
                Else
                    ' Without a local version no comparison is possible, so every row stays
                    ' unchecked.
                    li.Checked = False
                End If

                li.SubItems.Add(Item.Version)
                lvInstallationen.Items.Add(li)
            Next
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler bei der Neuermittelung der installierten NorbeTia - Versionen!")
        End Try
    End Sub

#Region "Update - Buttons in Listview zeichnen"
    Public Sub UpdateButton_Click(ByVal ItemIndex As Integer)
        ' Stored before the call, because Update_Gewählte_Verzeichnisse reads this index to pick
        ' the row.
        _UpdateButton_gewählter_Index = ItemIndex
        Update_bzw_Neuinstallation_durchführen(False)
    End Sub

    Private Sub lvInstallationen_DrawColumnHeader(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewColumnHeaderEventArgs) Handles lvInstallationen.DrawColumnHeader
        e.DrawDefault = True
    End Sub

    Private Sub lvInstallationen_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewItemEventArgs) Handles lvInstallationen.DrawItem
        ' Creates a button the first time a row is drawn while fewer buttons than index plus one
        ' exist. For example, drawing row 0 with an empty list adds the first button. The button
        ' covers column 2, offset by the summed widths of columns 0 and 1, and carries the row
        ' index in Tag.
        If _lvInstallationen_Buttons.Count < e.ItemIndex + 1 Then
            Dim cmdButton As New Update_Button

            cmdButton.Text = "Update einspielen"
            cmdButton.Font = New Font("Tahoma", 8, FontStyle.Bold)
            cmdButton.BackColor = cmdHandbuch.BackColor
            cmdButton.UseVisualStyleBackColor = True
            cmdButton.Tag = e.ItemIndex
            cmdButton.Size = New Size(lvInstallationen.Columns(2).Width, e.Bounds.Height)
            cmdButton.Location = New Point(lvInstallationen.Columns(0).Width + lvInstallationen.Columns(1).Width, e.Bounds.Y)
            cmdButton.Parent = lvInstallationen
            cmdButton.BringToFront()
            _lvInstallationen_Buttons.Add(cmdButton)
        End If
        ' The row itself is still painted by the default renderer; the button is only an overlaid
        ' child control.
        e.DrawDefault = True
    End Sub

    Private Sub lvInstallationen_DrawSubItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawListViewSubItemEventArgs) Handles lvInstallationen.DrawSubItem
        e.DrawDefault = True
    End Sub

    Private Sub lvInstallationen_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lvInstallationen.ItemSelectionChanged
        ' Selection is cleared right away, so rows never show a selected state.
        lvInstallationen.SelectedItems.Clear()
    End Sub

#End Region
#End Region

#Region "GEOINT Installationsverzeichnisauswahl"
    ' ### Füllt nur die Combobox ###
    Private Sub Einrichtung_Init_Installationen(ByVal Installationen As List(Of Funktionen.GEOINT_Installation))
        ' Refills the combo box while keeping the user's choice. The previously selected path is
        ' reselected by text match. With no previous choice the first entry is taken; if the old
        ' path is no longer present, no selection is set.
        Try
            ' ### zuerst derzeit gewählten Pfad merken ###
            Dim Wahl As String = cmbGEOINTInstallation_Einrichtung.SelectedValue

            ' ### Dropdown - Liste leeren und neu befüllen ###
            cmbGEOINTInstallation_Einrichtung.Items.Clear()
            For Each Item In Installationen
                cmbGEOINTInstallation_Einrichtung.Items.Add(Item.Pfad)
            Next

            If Installationen.Count > 0 Then
                ' A Nothing SelectedValue also equals String.Empty in Visual Basic string
                ' comparison, so the first-fill case lands here.
                If Wahl = String.Empty Then
                    cmbGEOINTInstallation_Einrichtung.SelectedIndex = 0
                Else
                    For i = 0 To cmbGEOINTInstallation_Einrichtung.Items.Count - 1
                        If cmbGEOINTInstallation_Einrichtung.Items(i).Text = Wahl Then
                            cmbGEOINTInstallation_Einrichtung.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Auflisten der vorhandenen NorbeTia - Versionen!")
        End Try
    End Sub

    Private Sub cmbGEOINTInstallation_Einrichtung_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbGEOINTInstallation_Einrichtung.SelectedIndexChanged
        Try
            ' Pending settings edits are offered for saving before another installation's files
            ' replace them, but only while a device is present.
            If Dirty AndAlso Device.DevicePresent Then
                If Messagebox_BringToFront("Änderungen speichern?", String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                    cmdOK.PerformClick()
                End If
            End If

            If cmbGEOINTInstallation_Einrichtung.Items.Count > 0 Then
                ' Prüfen ob bereits geladen: So kann der Auswahlknopf auch noch zum nochmaligen laden angeklickt werden!
                Dim neuladen As Boolean = True
                ' The files are reloaded unless both the device name and the path match the last
                ' load. An empty stored device name means nothing has been loaded yet, so the
                ' files are always reloaded. Reselecting the same entry therefore does not reload,
                ' but still marks the files as loaded.
                If _letzter_Devicename <> String.Empty AndAlso _letzter_Devicename = GetDeviceName() AndAlso _letzter_Pfad = cmbGEOINTInstallation_Einrichtung.SelectedValue Then
                    neuladen = False
                End If

                If neuladen Then
                    ' Paths must be updated first, because the two loading steps that follow work
                    ' on the chosen installation's files.
                    Update_DevicePfade()
                    LadeDateien()
                    LeseDateien() ' ints einlesen
                Else
                    _Dateien_geladen = True
                End If

                ' Remembered only after a successful load or skip; an exception leaves the
                ' previous values in place.
                _letzter_Devicename = GetDeviceName()
                _letzter_Pfad = cmbGEOINTInstallation_Einrichtung.SelectedValue
            End If

        Catch ex As Exception
            Fehlermeldung(ex, "Fehler beim Initialisieren der gewählten NorbeTia - Installation!")
        End Try
    End Sub
#End Region

End Class
