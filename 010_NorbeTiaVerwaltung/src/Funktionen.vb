' Shared helper routines for a desktop management tool: finding program installations on a device
' reached over a RAPI connection, choosing Compact Framework CAB files, showing a progress form,
' web downloads, scaling forms, logging, zip packing and unpacking, and HKEY_CURRENT_USER registry
' access. The device search starts in Suche_GEOINT_Installationen_auf_dem_Gerät, which runs
' Durchsuche_Verzeichnisse_Thread in the background. That thread walks the device folders
' recursively and fills the shared result list through
' GEOINT_Installationsinformation_anhand_Dateiname. All device routines use the one shared Device
' connection, connecting before and disconnecting after their own work. DownloadFile and
' getInternetDatum get their client from BuildWebClient, and RegRead_GEOINT and RegWrite_GEOINT
' prefix a fixed base key before calling the general registry routines.
Imports System.IO
Imports GSMessagebox
Imports Janus.Windows
Imports System.IO.Compression


Public Class Funktionen

  ''' <summary>
  ''' Describes one found installation: Pfad_mit_GEOINT_EXE is the lowercased full device path of
  ''' the matching executable, Pfad its folder including the trailing backslash (empty when the path
  ''' has no backslash), and Version either a version text or "unbekannt".
  ''' </summary>
  Public Class GEOINT_Installation

    Public Pfad_mit_GEOINT_EXE As String = String.Empty
    Public Pfad As String = String.Empty
    Public Version As String = String.Empty

  End Class

  ''' <summary>
  ''' One connection object shared by every device routine in this class; each of them opens it
  ''' before and closes it after its work, so two of them running at the same time would share and
  ''' could close the same connection.
  ''' </summary>
  Private Shared WithEvents Device As New RAPI_Wrapper
  ''' <summary>
  ''' Cancellation flag polled by Suche_GEOINT_Installationen_auf_dem_Gerät; nothing in this class
  ''' sets it back to False, so a caller must reset it before starting another search or that search
  ''' is aborted on its first polling pass.
  ''' </summary>
  Public Shared Suche_GEOINT_Installationen_auf_dem_Gerät_Abbrechen As Boolean = False
  ''' <summary>
  ''' Last directory pattern and file name visited by the walk; kept only so the search thread's
  ''' error message can say where it stopped.
  ''' </summary>
  Private Shared _Durchsuche_Verzeichnisse_aktueller_Pfad As String = String.Empty
  Private Shared _Durchsuche_Verzeichnisse_aktuelle_Datei As String = String.Empty
  ''' <summary>
  ''' Result list filled by the search thread and handed to callers as this same instance, not a
  ''' copy; the next search clears it.
  ''' </summary>
  Private Shared _GEOINT_Installationen As New List(Of GEOINT_Installation)()
  ''' <summary>
  ''' Base key below HKEY_CURRENT_USER that RegRead_GEOINT and RegWrite_GEOINT put in front of their
  ''' sub path.
  ''' </summary>
  Private Const _RegistryPfad_GEOINT As String = "Software\IXRITRA\GEOINT_Mobile"

  ''' <summary>
  ''' Returns False, so Device_Framework_35_installiert does not take its early True return.
  ''' </summary>
  Public Shared ReadOnly Property Tablet_Version() As Boolean
    Get
      Return False
    End Get
  End Property

  'durchsucht das Gerät nach allen vorliegenden Versionen
  Public Shared Function Suche_GEOINT_Installationen_auf_dem_Gerät() As List(Of GEOINT_Installation)
    ' Runs the directory walk on a background thread while the calling thread polls every 50 ms
    ' and pumps messages with DoEvents, so the window stays responsive and a set cancel flag is
    ' noticed. The loop ends once the worker is no longer alive, whether it finished or was
    ' aborted. On an error a message is shown, and the list gathered up to that point is still
    ' returned.
    Try
      _GEOINT_Installationen.Clear()

      Device.Connect()

      Dim IndexSearch_Thread As New System.Threading.Thread(AddressOf Durchsuche_Verzeichnisse_Thread)
      IndexSearch_Thread.IsBackground = True
      IndexSearch_Thread.Start()

      Do Until Not IndexSearch_Thread.IsAlive
        System.Threading.Thread.Sleep(50)
        Application.DoEvents()

        If Suche_GEOINT_Installationen_auf_dem_Gerät_Abbrechen = True Then
          ' Abort raises ThreadAbortException in the worker; the worker and the info routine both
          ' ignore that exception type, so cancelling shows no error dialog. Polling goes on until
          ' IsAlive turns False.
          IndexSearch_Thread.Abort()
        End If
      Loop

      Device.Disconnect()

    Catch ex As Exception
      Fehlermeldung(ex, "Fehler bei der Suche nach auf dem Gerät installierten NorbeTia-Versionen!")
    End Try

    Return _GEOINT_Installationen

  End Function

  Private Shared Sub Durchsuche_Verzeichnisse_Thread()
    ' Thread entry point: starts the walk at the device root with the fixed pattern
    ' "geo*mobile.exe". Errors other than the abort used for cancelling are shown together with
    ' the last path and file recorded by Durchsuche_Verzeichnisse.
    Try
      Dim MyStopWatch As New System.Diagnostics.Stopwatch
      MyStopWatch.Start()

      Durchsuche_Verzeichnisse("geo*mobile.exe")

      MyStopWatch.Stop()

      MyStopWatch.Stop()

    Catch ex As Exception
      If (TypeOf ex IsNot Threading.ThreadAbortException) Then
        Fehlermeldung(ex, "Fehler bei der Suche nach auf dem Gerät installierten NorbeTia-Versionen!" & vbNewLine & vbNewLine &
                      "Letzter Pfad: " & _Durchsuche_Verzeichnisse_aktueller_Pfad & vbNewLine &
                      "Letzte Datei: " & _Durchsuche_Verzeichnisse_aktuelle_Datei)
      End If

    End Try

  End Sub

  ''' <summary>
  ''' Walks one device directory, given as a wildcard pattern ("*" for the root, otherwise like
  ''' "\A\B\*"), recursing into each subdirectory and testing each file against Suchtext. A matching
  ''' file is turned into a GEOINT_Installation and added to the shared list.
  ''' </summary>
  Private Shared Sub Durchsuche_Verzeichnisse(ByVal Suchtext As String, Optional ByVal Pfad As String = "*")

    ' Lowercased once here because the path built below is lowercased too, which makes the match
    ' case-insensitive.
    Suchtext = Suchtext.ToLower.Trim

    ' Connects only when no connection is open; recursive calls reuse the existing one.
    If Device.Connected = False Then Device.Connect()

    _Durchsuche_Verzeichnisse_aktueller_Pfad = Pfad

    Dim Dateien = Device.EnumFiles(Pfad)
    For i = 0 To Dateien.Count - 1
      _Durchsuche_Verzeichnisse_aktuelle_Datei = Dateien(i).FileName

      Dim FileAttributes = CType(Dateien(i).FileAttributes, OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes)

      'ignoriere Systemdateien
      If FileAttributes.HasFlag(OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes.System) Then
        ' Entries with the System flag are skipped, whether files or directories, so they are
        ' neither matched nor descended into.
        Continue For
      End If

      'bearbeite Verzeichnisse
      If FileAttributes.HasFlag(OpenNETCF.Desktop.Communication.RAPI.RAPIFileAttributes.Directory) Then

        ' A child pattern drops the last two characters ("\*") of the current pattern and appends
        ' the child name: "\Programme\*" with "GEO" gives "\Programme\GEO\*". The root pattern "*"
        ' has no "\*" to drop, hence the separate branch giving "\GEO\*".
        If Pfad <> "*" Then
          Durchsuche_Verzeichnisse(Suchtext, Pfad.Substring(0, Pfad.Length - 2) & "\" & Dateien(i).FileName & "\*")
        Else
          Durchsuche_Verzeichnisse(Suchtext, "\" & Dateien(i).FileName & "\*")
        End If

      Else 'bearbeite Dateien

        ' Builds the full device path by dropping the "*" wildcard and lowercasing.
        ' "\Programme\GEO\*" plus "NorbeTia.exe" gives "\programme\geo\norbetia.exe".
        Dim Datei = (Pfad & Dateien(i).FileName).Replace("*", String.Empty).ToLower.Trim

        Dim showdatei As Boolean = False

        ' With wildcards, each piece between the stars only has to occur somewhere in the full
        ' path, in any order. "geo*mobile.exe" splits into "geo" and "mobile.exe", so
        ' "\programme\geo\xmobile.exe" matches. A pattern of only "*" splits into two empty
        ' pieces, which every path contains.
        If Suchtext.Contains("*") Then

          Dim SuchText_Part = Split(Suchtext, "*")

          If SuchText_Part.Count > 1 Then

            showdatei = True

            For j = 0 To SuchText_Part.Count - 1

              showdatei = Datei.Contains(SuchText_Part(j).ToLower)

              If showdatei = False Then
                Exit For
              End If
            Next

          End If

        Else
          ' Without a star, the pattern must form the end of the full path; "mobile.exe" matches
          ' "\a\geomobile.exe".
          showdatei = Datei.EndsWith(Suchtext)

        End If

        If showdatei = True Then

          Dim Installation As GEOINT_Installation = GEOINT_Installationsinformation_anhand_Dateiname(Datei)

          ' Duplicates are detected by folder (Pfad) rather than by file, so a second matching
          ' executable in an already listed folder is dropped.
          Dim Vorhanden As Boolean = False
          For j = 0 To _GEOINT_Installationen.Count - 1
            If _GEOINT_Installationen(j).Pfad = Installation.Pfad Then
              Vorhanden = True
              Exit For
            End If
          Next
          If Vorhanden = False Then _GEOINT_Installationen.Add(Installation)
        End If

      End If

    Next

  End Sub

  ''' <summary>
  ''' Builds the record for one device executable path. The version comes from a marker file named
  ''' "Ver_&lt;version&gt;" in the same folder when exactly one such file exists. Otherwise, with no
  ''' debugger attached, the executable is copied to a local temp file and its file version resource
  ''' is read. Errors other than ThreadAbortException are shown, and the partly filled record is
  ''' still returned.
  ''' </summary>
  Private Shared Function GEOINT_Installationsinformation_anhand_Dateiname(ByVal Dateiname As String) As GEOINT_Installation
    Dim Installation As New GEOINT_Installation
    Try

      Installation.Pfad_mit_GEOINT_EXE = Dateiname

      ' Keeps the folder with its trailing backslash: "\programme\geo\geomobile.exe" gives
      ' "\programme\geo\". A root file has no backslash in its built path, so Pfad stays empty.
      If Dateiname.IndexOf("\") >= 0 Then Installation.Pfad = Dateiname.Substring(0, Dateiname.LastIndexOf("\") + 1)

      Installation.Version = "unbekannt"
      Dim Versionsdateien = Device.EnumFiles(Path.Combine(Installation.Pfad, "Ver_*"))
      ' No marker file or several leave "unbekannt"; a single "Ver_1.4.2" yields "1.4.2".
      If Versionsdateien.Count = 1 Then
        Installation.Version = Versionsdateien(0).FileName.Replace("Ver_", String.Empty)
      End If

      'falls TabletPC ...
      If Not Debugger.IsAttached Then
        If Installation.Version = String.Empty OrElse Installation.Version = "unbekannt" Then
          Dim tmpFile = System.IO.Path.GetTempFileName()

          Try
            ' Overwrites the empty temp file that GetTempFileName just created with the device
            ' executable.
            Device.CopyFileFromDevice(tmpFile, Dateiname, True)

            Installation.Version = FileVersionInfo.GetVersionInfo(tmpFile).FileVersion

          Catch ex As Exception
            Installation.Version = "unbekannt"

          End Try

          ' The temp file is removed whether or not the copy and the version read succeeded.
          If File.Exists(tmpFile) Then
            File.Delete(tmpFile)
          End If
        End If

      End If

    Catch ex As Exception
      If (TypeOf ex IsNot Threading.ThreadAbortException) Then
        Fehlermeldung(ex, "Fehler beim Ermitteln der Versionsinformationen einer NorbeTia - Installation!")

      End If
    End Try
    Return Installation
  End Function

  ''' <summary>
  ''' Re-reads each entry's folder and version by rebuilding it from its stored executable path. The
  ''' list slots are replaced with new objects, so references to the old elements keep their old
  ''' values. One connection is held for the whole loop.
  ''' </summary>
  Public Shared Sub Update_GEOINT_Installationsinformationen(ByRef Installationen As List(Of GEOINT_Installation))
    Try

      Device.Connect()

      For i = 0 To Installationen.Count - 1
        Installationen(i) = GEOINT_Installationsinformation_anhand_Dateiname(Installationen(i).Pfad_mit_GEOINT_EXE)
      Next

      Device.Disconnect()

    Catch ex As Exception
      If (TypeOf ex IsNot Threading.ThreadAbortException) Then
        Fehlermeldung(ex, "Fehler beim Ermitteln der Versionsinformationen zu den vorhandenen NorbeTia-Installationen!")

      End If
    End Try
  End Sub

  ''' <summary>
  ''' Reads the version installed next to this program from local files starting with "Ver" in the
  ''' startup folder. They are sorted so the highest version comes last, and "Ver_" is removed from
  ''' that last name. No such file, or any error, gives an empty string.
  ''' </summary>
  Public Shared Function InstallierteVersion() As String
    Try
      Dim Versionsdateien = Directory.GetFiles(System.Windows.Forms.Application.StartupPath, "Ver*")
      ' Names that parse as versions are compared by number, others as text, and the last name
      ' wins. "Ver_2.10" sorts after "Ver_2.9".
      Array.Sort(Of String)(Versionsdateien, AddressOf Versionsname_Vergleich)

      If Versionsdateien.Length > 0 Then
        ' DirectoryInfo.Name serves only to take the last path segment, which here is the file
        ' name.
        Return New DirectoryInfo(Versionsdateien(Versionsdateien.Length - 1)).Name.Replace("Ver_", String.Empty)
      Else
        Return String.Empty
      End If

    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Comparer for Array.Sort. Both names, stripped of their folder and of "Ver_", must parse as
  ''' System.Version (at least major.minor) to be compared by number. "Ver_3" does not parse and
  ''' falls back to String.Compare on the full paths, which is culture-sensitive text order.
  ''' </summary>
  Private Shared Function Versionsname_Vergleich(ByVal a As String, ByVal b As String) As Integer
    Dim Version_A As System.Version = Nothing
    Dim Version_B As System.Version = Nothing
    If System.Version.TryParse(Path.GetFileName(a).Replace("Ver_", String.Empty), Version_A) AndAlso
       System.Version.TryParse(Path.GetFileName(b).Replace("Ver_", String.Empty), Version_B) Then
      Return Version_A.CompareTo(Version_B)
    End If
    Return String.Compare(a, b)
  End Function

  Public Shared Sub Versionsdatei_löschen()
    '=============================
    'löscht alle Dateien "Ver*" aus dem Startverzeichnis
    '=============================

    '....................
    'Dateien suchen
    '....................

    Dim VerList = Directory.GetFiles(Application.StartupPath, "Ver*")

    If VerList.Length > 0 Then
      For Each VerFile In VerList
        ' Each delete is tried on its own; a file that cannot be deleted is skipped and the
        ' remaining ones are still attempted.
        Try
          File.Delete(VerFile)
        Catch ex As Exception

        End Try
      Next
    End If

  End Sub

  ''' <summary>
  ''' Checks on the device whether any value name under the Compact Framework registry key starts
  ''' with "3.5", such as "3.5.7283.0". Any failure, including a failed connection, yields False,
  ''' and the connection is closed if it is still open.
  ''' </summary>
  Public Shared Function Device_Framework_35_installiert() As Boolean
    If Tablet_Version Then
      Return True
    End If

    Dim FrameworkInstalliert As Boolean
    Try
      Device.Connect()

      Dim Frameworkversionen() As String = OpenNETCF.Desktop.Communication.CERegistry.LocalMachine.OpenSubKey("Software\Microsoft\.NETCompactFramework").GetValueNames()

      If Frameworkversionen.Length > 0 Then
        For Each Frameworkversion As String In Frameworkversionen
          If Frameworkversion.StartsWith("3.5") Then
            FrameworkInstalliert = True
            Exit For
          End If
        Next

      End If

      Device.Disconnect()
    Catch ex As Exception
      If Device.Connected Then Device.Disconnect()
    End Try

    Return FrameworkInstalliert
  End Function

  ''' <summary>
  ''' Composes the framework CAB name as NETCFv35.&lt;OS&gt;.&lt;processor&gt;.CAB. SH-type
  ''' processors get "sh4"; any other architecture gets "armv4i" when the abbreviation is exactly
  ''' "wm" (case-sensitive here) and "armv4" otherwise. For example, "wm" on an ARM device gives
  ''' "NETCFv35.wm.armv4i.CAB". If the device query throws, an error is shown and the processor part
  ''' stays empty, as in "NETCFv35.wm..CAB".
  ''' </summary>
  Public Shared Function Compact_Framework_benötigte_CAB_Datei(ByVal Betriebssystem_Kürzel As String) As String
    'benötigte CAB - Datei für das Compact - Framework auf Basis des übergebnen Betriebssystemkürzels

    Dim CABDatei As String = String.Empty
    Dim FW As String = "NETCFv35"
    Dim OS As String = Betriebssystem_Kürzel
    Dim Prozessor As String = String.Empty
    Dim Dateityp As String = "CAB"

    Try

      Device.Connect()
      Dim sysinfo As OpenNETCF.Desktop.Communication.SYSTEM_INFO
      Device.GetDeviceSystemInfo(sysinfo)

      Select Case sysinfo.wProcessorArchitecture
        Case OpenNETCF.Desktop.Communication.ProcessorArchitecture.SHX
          Prozessor = "sh4"
        Case Else
          If OS = "wm" Then Prozessor = "armv4i" Else Prozessor = "armv4"
      End Select

      Device.Disconnect()

    Catch ex As Exception
      Fehlermeldung(ex, "Fehler bei der Ermittlung der benötigten .NET - Framework - Installationsdatei!")

    End Try

    Return FW & "." & OS & "." & Prozessor & "." & Dateityp

  End Function

  ''' <summary>
  ''' Unlike the framework CAB, the messages CAB depends only on the abbreviation, compared after
  ''' lowercasing and trimming, so " WM " also selects the wm file; no device connection is
  ''' involved.
  ''' </summary>
  Public Shared Function Compact_Framework_Messages_benötigte_CAB_Datei(ByVal Betriebssystem_Kürzel As String) As String
    'benötigte CAB - Datei für das Compact - Framework auf Basis des übergebnen Betriebssystemkürzels

    If Betriebssystem_Kürzel.ToLower.Trim = "wm" Then
      Return "NETCFv35.Messages.DE.wm.cab"
    Else
      Return "NETCFv35.Messages.DE.cab"
    End If

  End Function

  ''' <summary>
  ''' Returns the full path of the framework CAB inside the "CompactFramework" folder below the
  ''' startup folder, or an empty string when it cannot be used. The checks run in order: the
  ''' startup folder must have a parent (not be a drive root), the folder must exist, a name must be
  ''' produced, and the file must exist. Every failure except the first shows its own message box.
  ''' </summary>
  Public Shared Function Compact_Framework_benötigte_CAB_Datei_mit_Pfad(ByVal Betriebssystem_Kürzel As String) As String
    'benötigte CAB - Datei für das Compact - Framework einschließlich Pfad auf Basis des übergebnen Betriebssystemkürzels

    Dim Pfad As String = String.Empty

    Try
      Dim myStartupPathInfo As New DirectoryInfo(System.Windows.Forms.Application.StartupPath)

      'Existiert das übergeordnete Verzeichnis? Ist dies nicht der Fall wurde eventuell das Setup des GEO+ Managers auf diesem Gerät gestartet ...
      If IsNothing(myStartupPathInfo.Parent) Then
        Return String.Empty
      End If

      ' The trailing backslash marks this as a folder, so the later Path.Combine appends the file
      ' name inside it, e.g. "...\CompactFramework\NETCFv35.wm.armv4i.CAB".
      Pfad = Path.Combine(myStartupPathInfo.FullName, "CompactFramework\")

      'Setup - Dateien wurden nicht gefunden! Company - Setup?
      If Not Directory.Exists(Pfad) Then
        GsMessageBox.Show("Das Verzeichnis '" & Pfad & "' mit den benötigten Installationsdateien wurde nicht gefunden!" & vbNewLine & vbNewLine &
                      "Bitte installieren Sie NorbeTia ggf. erneut am PC oder installieren das .NET - Framework manuell auf diesem Gerät.",
                      "NorbeTia Verwaltung",
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
        Return String.Empty
      End If

      Dim FW_CAB_Datei = Compact_Framework_benötigte_CAB_Datei(Betriebssystem_Kürzel)

      If FW_CAB_Datei <> String.Empty Then
        Pfad = Path.Combine(Pfad, FW_CAB_Datei)
      Else
        'Die benötigte CAB-Datei konnte nicht bestimmt werden!
        GsMessageBox.Show("Die benötigte Installationsdatei konnte nicht bestimmt werden!" & vbNewLine & vbNewLine &
                          "Bitte installieren Sie das .NET - Framework ggf. manuell auf diesem Gerät.",
                          "NorbeTia Verwaltung",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)
        Return String.Empty
      End If

      If Not File.Exists(Pfad) Then
        'Die CAB-Datei liegt nicht vor! Company - Setup?
        GsMessageBox.Show("Die benötigte Installationsdatei '" & Pfad & "' liegt nicht vor!" & vbNewLine & vbNewLine &
                      "Bitte installieren Sie NorbeTia ggf. erneut am PC oder installieren das .NET - Framework manuell auf diesem Gerät.",
                      "NorbeTia Verwaltung",
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
        Return String.Empty
      End If

    Catch ex As Exception
      Fehlermeldung(ex, "Fehler bei der Ermittlung der benötigten .NET - Framework - Installationsdatei!")

    End Try

    Return Pfad

  End Function

  ''' <summary>
  ''' Same sequence of checks as Compact_Framework_benötigte_CAB_Datei_mit_Pfad, but for the
  ''' messages CAB named by Compact_Framework_Messages_benötigte_CAB_Datei, with message texts
  ''' referring to the framework messages.
  ''' </summary>
  Public Shared Function Compact_Framework_Messages_benötigte_CAB_Datei_mit_Pfad(ByVal Betriebssystem_Kürzel As String) As String
    'benötigte CAB - Datei für das Compact - Framework einschließlich Pfad auf Basis des übergebnen Betriebssystemkürzels

    Dim Pfad As String = String.Empty

    Try
      Dim myStartupPathInfo As New DirectoryInfo(System.Windows.Forms.Application.StartupPath)

      'Existiert das übergeordnete Verzeichnis? Ist dies nicht der Fall wurde eventuell das Setup des GEO+ Managers auf diesem Gerät gestartet ...
      If IsNothing(myStartupPathInfo.Parent) Then
        Return String.Empty
      End If

      Pfad = Path.Combine(myStartupPathInfo.FullName, "CompactFramework\")

      'Setup - Dateien wurden nicht gefunden! Company - Setup?
      If Not Directory.Exists(Pfad) Then
        GsMessageBox.Show("Das Verzeichnis '" & Pfad & "' mit den benötigten Installationsdateien wurde nicht gefunden!" & vbNewLine & vbNewLine &
                      "Bitte installieren Sie NorbeTia ggf. erneut am PC oder installieren die .NET - Framework - Meldungen manuell auf diesem Gerät.",
                      "NorbeTia Verwaltung",
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
        Return String.Empty
      End If

      Dim FW_CAB_Datei = Compact_Framework_Messages_benötigte_CAB_Datei(Betriebssystem_Kürzel)

      If FW_CAB_Datei <> String.Empty Then
        Pfad = Path.Combine(Pfad, FW_CAB_Datei)
      Else
        'Die benötigte CAB-Datei konnte nicht bestimmt werden!
        GsMessageBox.Show("Die benötigte Installationsdatei konnte nicht bestimmt werden!" & vbNewLine & vbNewLine &
                          "Bitte installieren Sie die .NET - Framework - Meldungen ggf. manuell auf diesem Gerät.",
                          "NorbeTia Verwaltung",
                          MessageBoxButtons.OK,
                          MessageBoxIcon.Error)
        Return String.Empty
      End If

      If Not File.Exists(Pfad) Then
        'Die CAB-Datei liegt nicht vor! Company - Setup?
        GsMessageBox.Show("Die benötigte Installationsdatei '" & Pfad & "' liegt nicht vor!" & vbNewLine & vbNewLine &
                      "Bitte installieren Sie NorbeTia ggf. erneut am PC oder installieren die .NET - Framework - Meldungen manuell auf diesem Gerät.",
                      "NorbeTia Verwaltung",
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Error)
        Return String.Empty
      End If

    Catch ex As Exception
      Fehlermeldung(ex, "Fehler bei der Ermittlung der benötigten .NET - FrameworkMessages - Installationsdatei!")

    End Try

    Return Pfad

  End Function

  ''' <summary>
  ''' While True, Show_Progress_Marquee keeps its form open and looping.
  ''' </summary>
  Private Shared _Show_Progress_Marquee_aktiv As Boolean

  Public Shared Property Show_Progress_Marquee_aktiv() As Boolean
    Get
      Return _Show_Progress_Marquee_aktiv
    End Get
    Set(ByVal value As Boolean)
      ' Setting the flag also pauses 100 ms and processes pending messages of the calling thread,
      ' giving the marquee loop, which polls every 100 ms, a chance to notice the change.
      _Show_Progress_Marquee_aktiv = value
      Threading.Thread.Sleep(100)
      Application.DoEvents()
    End Set
  End Property

  ''' <summary>
  ''' Shows a marquee progress form and blocks the calling thread until the flag is cleared, so
  ''' callers run it on a separate thread and later pass that thread to
  ''' Show_Progress_Marquee_Beenden. Each 100 ms pass keeps the form in front, redraws it and pumps
  ''' that thread's messages. All errors are swallowed, and the form is closed and disposed at the
  ''' end.
  ''' </summary>
  Public Shared Sub Show_Progress_Marquee(ByVal InfoText As String)
    Try
      _Show_Progress_Marquee_aktiv = True

      Using myfrm As New frmProgress
        Try
          myfrm.Init_Marquee(InfoText)
          myfrm.Show()
          myfrm.TopMost = True

          Do Until _Show_Progress_Marquee_aktiv = False
            Threading.Thread.Sleep(100)
            myfrm.BringToFront()
            myfrm.Refresh()
            Application.DoEvents()
          Loop

        Catch ex As Exception

        End Try

        myfrm.Close()

      End Using

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Clears the flag and waits, pumping the caller's messages, until the given progress thread has
  ''' ended.
  ''' </summary>
  Public Shared Sub Show_Progress_Marquee_Beenden(ByVal ProgressThread As Threading.Thread)
    Try
      Show_Progress_Marquee_aktiv = False
      Do Until ProgressThread.IsAlive = False
        ' Set again on every pass: a thread that only starts now sets the flag to True first.
        Show_Progress_Marquee_aktiv = False
        Application.DoEvents()
      Loop
    Catch ex As Exception
    End Try
  End Sub

#Region "Netzelemente"

  ''' <summary>
  ''' WebClient whose HTTP requests share one cookie container for the lifetime of the instance, so
  ''' cookies set by one response are sent with later requests from the same client.
  ''' </summary>
  Public Class MyCookieClient

    Inherits Net.WebClient

    Private m_container As New Net.CookieContainer

    Protected Overrides Function GetWebRequest(ByVal address As System.Uri) As System.Net.WebRequest
      Dim Request As Net.WebRequest = Nothing
      Try

        Request = MyBase.GetWebRequest(address)

        If TypeOf Request Is Net.HttpWebRequest Then
          CType(Request, Net.HttpWebRequest).CookieContainer = m_container
        End If
      Catch ex As Exception
        ' On failure an error dialog is shown and Nothing is handed back to the WebClient.
        Fehlermeldung(ex, "Fehler beim Erzeugen einer Web-Anfrage!")
      End Try

      Return Request

    End Function

  End Class

  ''' <summary>
  ''' Shows a modal error box made of the optional context text, a blank line, the exception message
  ''' and its stack trace.
  ''' </summary>
  Private Shared Sub Fehlermeldung(ByVal ex As Exception, Optional ByVal ZusatzInfo As String = "")
    Dim Auszug As String = String.Empty

    If ZusatzInfo <> String.Empty Then Auszug = ZusatzInfo & vbNewLine & vbNewLine

    Auszug &= "Fehler: " & ex.Message & vbNewLine & vbNewLine &
              "StackTrace:" & vbNewLine & ex.StackTrace

    GsMessageBox.Show(Auszug, "Fehler!", MessageBoxButtons.OK, MessageBoxIcon.Error)
  End Sub

  ''' <summary>
  ''' Downloads through BuildWebClient, so the proxy settings and cookie handling apply; any
  ''' exception is swallowed and reported only as False.
  ''' </summary>
  Public Shared Function DownloadFile(address As String, fileName As String) As Boolean
    'Return True on success
    Try
      Using myClient As Net.WebClient = Funktionen.BuildWebClient()
        myClient.DownloadFile(address, fileName)
      End Using

      Return True
    Catch
    End Try

    Return False
  End Function

  ''' <summary>
  ''' Fetches the current date as text from a web service into a temp file and parses it with CDate
  ''' using the current culture. Any failure in the download, parse or file access falls back to the
  ''' local clock. Only the date part is returned, with the time at midnight.
  ''' </summary>
  Public Shared Function getInternetDatum() As DateTime
    Dim internetDatum As DateTime = Now()

    Try
      Dim tmpFile = Path.GetTempFileName()
      Try
        If DownloadFile("http://www.software-updates.example/dl/GwNet/datum.php", tmpFile) Then
          internetDatum = CDate(File.ReadAllText(tmpFile))
        End If
      Finally
        ' Finally removes the temp file even when parsing throws.
        File.Delete(tmpFile)
      End Try
    Catch
    End Try

    Return internetDatum.Date
  End Function

  ''' <summary>
  ''' Derives a file name from an office name: lowercase it, strip invalid file-name characters only
  ''' at the start and end (inner ones stay), replace umlauts and ß with ue/oe/ae/ss, and turn
  ''' spaces into underscores. "Büro Nord" gives "buero_nord". Lowercasing first means uppercase
  ''' umlauts are caught by the lowercase replacements too.
  ''' </summary>
  Public Shared Function Lizenz_Online_Dateiname(ByVal Büroname As String) As String
    Return Büroname.ToLower().Trim(IO.Path.GetInvalidFileNameChars()).Replace("ü", "ue").Replace("ö", "oe").Replace("ä", "ae").Replace("ß", "ss").Replace(" ", "_")
  End Function

#End Region

#Region "Grafikfunktionen"

  ''' <summary>
  ''' Zero factors, which are the defaults, count as 1. When both are 1, the same Image instance is
  ''' returned rather than a new bitmap, so callers must not dispose the result as if it were a
  ''' copy. Otherwise a new bitmap with a transparent background is drawn; 200x100 with factors 0.5
  ''' and 2 gives 100x200. Sizes are rounded with CInt, and a size that rounds to 0 or below makes
  ''' the Bitmap constructor throw.
  ''' </summary>
  Public Shared Function Image_Skalieren(ByVal myImage As Image, Optional ByVal Faktor_X As Double = 0, Optional ByVal Faktor_Y As Double = 0) As Image
    'Skalierung des Bildes myImage um den Faktor Faktor_X bzw. Faktor_Y
    'Faktor_X, Faktor_Y > 1 ... Vergrößerung
    'Faktor_X, Faktor_Y < 1 ... Verkleinerung

    If Faktor_X = 0 Then Faktor_X = 1
    If Faktor_Y = 0 Then Faktor_Y = 1

    If Faktor_X = 1 AndAlso Faktor_Y = 1 Then
      Return myImage
    End If

    Dim myDestinationBmp = New Bitmap(CInt(myImage.Width * Faktor_X), CInt(myImage.Height * Faktor_Y))
    Using myGr As Graphics = Graphics.FromImage(myDestinationBmp)
      myGr.Clear(Color.Transparent)
      myGr.DrawImage(myImage,
                     New Rectangle(0, 0, myDestinationBmp.Width, myDestinationBmp.Height),
                     New Rectangle(0, 0, myImage.Width, myImage.Height),
                     GraphicsUnit.Pixel)
    End Using

    Return myDestinationBmp
  End Function

#End Region

#Region "Formularelemente"

  ''' <summary>
  ''' Scales all controls recursively, then fixes the form at its scaled size by setting maximum,
  ''' size and minimum to one value. MaximumSize goes first so that a larger Size is not clipped by
  ''' the old maximum. MinimumSize is set last, which leaves no room to resize the form.
  ''' </summary>
  Public Shared Sub Form_Skalieren(ByRef Frm As Form, ByVal Faktor As Double)

    '1. Skalierung der Controls, welche direkt vom Formular abgeleitet werden
    For i = 0 To Frm.Controls.Count - 1
      Control_Skalieren(Frm.Controls(i), Faktor)
    Next

    Frm.MaximumSize = New Size(CInt(Frm.Width * Faktor), CInt(Frm.Height * Faktor))
    Frm.Size = Frm.MaximumSize
    Frm.MinimumSize = Frm.MaximumSize

  End Sub


  ''' <summary>
  ''' Scales the children first, then the control itself. Dock is cleared so the explicit sizes take
  ''' effect. Only controls anchored exactly Top+Left get both position and size scaled;
  ''' Top+Left+Bottom and Top+Left+Right get only the position scaled, and any other anchor
  ''' combination keeps its bounds. With factor 1.5, Left 10, Top 20 and 100x30 become 15, 30 at
  ''' 150x45; CInt rounds halves to even.
  ''' </summary>
  Private Shared Sub Control_Skalieren(ByRef ctrl As Control, ByVal Faktor As Double)

    'Parent - Control bearbeiten

    'rekursiver Aufruf der Prozedur, um alle Conrols inkl. der Unter-Koordinaten umzurechnen ...
    For i = 0 To ctrl.Controls.Count - 1
      Control_Skalieren(ctrl.Controls(i), Faktor)
    Next

    ctrl.Dock = DockStyle.None

    If ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Left) Then
      'Die Anker Top und Left entsprechen in Ihrer Ausgangs- und Zielposition dem Ursprung des Ziels.
      ctrl.Location = New Point(CInt(ctrl.Left * Faktor), CInt(ctrl.Top * Faktor))
      ctrl.Size = New Size(CInt(ctrl.Width * Faktor), CInt(ctrl.Height * Faktor))
    ElseIf (ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom) OrElse
            ctrl.Anchor = (AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right)) Then
      'Die Anker Top & Left entsprechen in Ihrer Ausgangs- und Zielposition dem Ursprung des Ziels
      ctrl.Location = New Point(CInt(ctrl.Left * Faktor), CInt(ctrl.Top * Faktor))
    End If

    'Ausnahmen behandeln

    If TypeOf ctrl Is Janus.Windows.UI.Tab.UITab Then

      With CType(ctrl, Janus.Windows.UI.Tab.UITab)
        ' Tab headers have their own item size, which is scaled along with the control.
        .ItemSize = New Size(CInt(.ItemSize.Width * Faktor), CInt(.ItemSize.Height * Faktor))
      End With

    ElseIf TypeOf ctrl Is PictureBox Then

      With CType(ctrl, PictureBox)
        ' Stretch mode makes the image follow the scaled box size.
        .SizeMode = PictureBoxSizeMode.StretchImage
      End With

    ElseIf TypeOf ctrl Is Janus.Windows.EditControls.UIButton Then

      With CType(ctrl, Janus.Windows.EditControls.UIButton)
        If Not .Image Is Nothing Then
          ' The image size is scaled only when the button has an image.
          .ImageSize = New Size(CInt(.ImageSize.Width * Faktor), CInt(.ImageSize.Height * Faktor))
        End If
      End With

    ElseIf TypeOf ctrl Is DataGridView Then
      With CType(ctrl, DataGridView)

        .RowHeadersWidth = CInt(.RowHeadersWidth * Faktor)
        .ColumnHeadersHeight = CInt(.ColumnHeadersHeight * Faktor)

        'Height des Row - Templates anpassen
        .RowTemplate.Height = CInt(.RowTemplate.Height * Faktor)
        ' MinimumHeight is tied to the scaled template height, so rows created from the template
        ' afterwards cannot be shorter than that.
        .RowTemplate.MinimumHeight = .RowTemplate.Height

        For i = 0 To .Columns.Count - 1
          .Columns(i).Width = CInt(.Columns(i).Width * Faktor)
        Next
      End With

    ElseIf TypeOf ctrl Is Janus.Windows.Ribbon.RibbonStatusBar Then
      ' Status bars are docked at the bottom again because Dock was cleared above for every
      ' control.
      CType(ctrl, Janus.Windows.Ribbon.RibbonStatusBar).Dock = DockStyle.Bottom
    End If

  End Sub

#End Region

#Region "Logdatei"
  ''' <summary>
  ''' Appends lines to the log file, creating it if missing; FileShare.ReadWrite lets other
  ''' processes keep the file open for reading or writing meanwhile. Text is written with
  ''' Encoding.Default, and Nothing entries are skipped. With the flag set, each line gets a
  ''' "dd.MM.yyyy HH:mm:ss: " prefix taken from the time that line is written. Every error, such as
  ''' a locked or invalid path, is swallowed.
  ''' </summary>
  Public Shared Sub Logdatei_Ausgabe(ByVal Dateiname As String, ByVal Text As List(Of String), Optional ByVal Datum_und_Uhrzeit_voranstellen As Boolean = False)
    Try
      Using myFileStream As New FileStream(Dateiname, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        Using myStreamWriter As New StreamWriter(myFileStream, System.Text.Encoding.Default)

          For i = 0 To Text.Count - 1

            If Not Text(i) Is Nothing Then
              If Datum_und_Uhrzeit_voranstellen = True Then
                myStreamWriter.WriteLine(Format(Now, "dd.MM.yyyy HH:mm:ss") & ": " & Text(i))
              Else
                myStreamWriter.WriteLine(Text(i))
              End If
            End If
          Next

        End Using
      End Using

    Catch ex As Exception

    End Try

  End Sub
  Public Shared Sub Logdatei_Ausgabe(ByVal Dateiname As String, ByVal Text As String, Optional ByVal Datum_und_Uhrzeit_voranstellen As Boolean = False)
    ' Single-line overload that wraps the text in a one-element list.
    Dim Zeilen As New List(Of String)
    Zeilen.Add(Text)
    Logdatei_Ausgabe(Dateiname, Zeilen, Datum_und_Uhrzeit_voranstellen)
  End Sub

#End Region

#Region "Dateien komprimieren und entpacken"

  ''' <summary>
  ''' Clears the read-only attribute and leaves all other attributes as they are; the Xor runs only
  ''' when the bit is set, so it can never turn it on. Returns False when the file is missing or the
  ''' attribute change fails.
  ''' </summary>
  Public Shared Function RemoveWriteProtection(ByVal sFile As String) As Boolean
    If Not File.Exists(sFile) Then
      Return False
    End If

    Dim myFileInfo As New FileInfo(sFile)
    Try
      If (myFileInfo.Attributes And FileAttributes.ReadOnly) <> 0 Then
        myFileInfo.Attributes = myFileInfo.Attributes Xor FileAttributes.ReadOnly
      End If
      Return True
    Catch
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Counts a file as in use when it cannot be opened for exclusive read/write access
  ''' (FileShare.None); any exception counts, including missing rights. A file that does not exist
  ''' is reported as not in use.
  ''' </summary>
  Private Shared Function FileInUse(ByVal sFile As String) As Boolean
    If File.Exists(sFile) Then
      Try
        Using f As New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
      Catch ex As Exception
        Return True
      End Try
    End If
    Return False
  End Function

  ''' <summary>
  ''' Adds a folder tree to a zip file, which is created if absent and updated otherwise.
  ''' Directories go in first, so that empty folders also get entries, then all files. Each call to
  ''' DateienKomprimieren opens the archive on its own.
  ''' </summary>
  Public Shared Sub OrdnerPacken(ByVal Ordner As String, ByVal Ziel As String)

    'erst alle Verzeichnisse in den Pfad aufnehmen
    DateienKomprimieren(Ordner, Directory.GetDirectories(Ordner, "*", SearchOption.AllDirectories), Ziel)
    'nun die Dateien aufnehmen
    DateienKomprimieren(Ordner, Directory.GetFiles(Ordner, "*", SearchOption.AllDirectories), Ziel)

  End Sub

  Private Shared Sub DateienKomprimieren(ByVal StammOrdner As String, ByVal Dateien As String(), ByVal Ziel As String)
    ' Index skips the root folder and its separator: "C:\Daten" (length 8) gives 9, so
    ' "C:\Daten\a\b.txt" becomes the entry "a\b.txt". With a trailing backslash, the length alone
    ' already skips it.
    Dim Index = StammOrdner.Length + If(StammOrdner.EndsWith("\"), 0, 1)   'avoid starting '\' path
    Using Archive = ZipFile.Open(Ziel, ZipArchiveMode.Update)
      For Each path In Dateien
        Dim name = path.Substring(Index)
        If File.Exists(path) Then
          'avoid double entries (i.e. when we came from Directory this may be already present)
          Dim OldEntry = Archive.GetEntry(name)
          If OldEntry IsNot Nothing Then
            OldEntry.Delete()
          End If
          '---------------------------------------------

          Dim current = Archive.CreateEntry(name, CompressionLevel.Fastest)

          Try
            Dim tempName As String = String.Empty
            If FileInUse(path) Then
              'kopien zu tmp-Dateien
              tempName = path & ".tmp"
              File.Copy(path, tempName, True)
              path = tempName
            End If
            Using reader As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
              Using writer = current.Open()
                reader.CopyTo(writer)
              End Using
            End Using
            If tempName <> String.Empty Then
              'datei wieder entfernen
              File.Delete(tempName)
            End If
          Catch ex As Exception
            If (Debugger.IsAttached) Then
              Debugger.Break()
            End If
            Throw ex
          End Try

        ElseIf Directory.Exists(path) Then
          ' A trailing "/" marks the entry as a directory, which is how DateiEntpacken recognises
          ' folder entries when reading.
          name += "/"
          '===============================
          'avoid double entries (i.e. when we came from Directory this may be already present)
          Dim OldEntry = Archive.GetEntry(name)
          If OldEntry IsNot Nothing Then
            OldEntry.Delete()
          End If
          '-----------------------------------------
          Archive.CreateEntry(name)
        End If
      Next
    End Using

  End Sub

  ''' <summary>
  ''' Tells whether Pfad, once fully resolved, lies inside Ordner; DateiEntpacken uses it to skip
  ''' entries whose names would lead out of the target through ".." or absolute paths. The separator
  ''' appended to the base keeps "C:\Ziel" from also accepting "C:\Ziel2\x". The comparison ignores
  ''' case, and an empty folder means the current directory.
  ''' </summary>
  Private Shared Function Pfad_im_Ordner(ByVal Ordner As String, ByVal Pfad As String) As Boolean
    Dim Basis As String = Path.GetFullPath(If(String.IsNullOrEmpty(Ordner), ".", Ordner))
    If Not Basis.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
      Basis &= Path.DirectorySeparatorChar
    End If
    Dim Ziel As String = Path.GetFullPath(Pfad)
    Return Ziel.StartsWith(Basis, StringComparison.OrdinalIgnoreCase)
  End Function

  ''' <summary>
  ''' Extracts all entries, or only those whose file name matches Filter with VB Like (both
  ''' lowercased, e.g. "*.dll"), into ZielOrdner, overwriting existing files. Entry names are
  ''' decoded with the current culture's OEM code page. Folder entries have an empty Name, so with a
  ''' filter they never match, and folders are then created only as parents of extracted files.
  ''' </summary>
  Public Shared Sub DateiEntpacken(ByVal ZipDatei As String, ByVal ZielOrdner As String, Optional ByVal Filter As String = "")
    Using zipToOpen As New FileStream(ZipDatei, FileMode.Open, FileAccess.Read, FileShare.Read)
      Using archive As New ZipArchive(zipToOpen, ZipArchiveMode.Read, False, System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentCulture.TextInfo.OEMCodePage))

        '.....................
        'Varianten beachtend entpacken
        ' - // und \\ im Pfad
        For Each entry In archive.Entries
          If Filter = String.Empty OrElse (entry.Name.ToLower Like Filter.ToLower) Then

            If entry.Name = String.Empty AndAlso entry.FullName.EndsWith("/") Then
              'Die Datei ist ein Ordner
              Dim newPath As String = Path.Combine(ZielOrdner, entry.FullName)
              If Not Pfad_im_Ordner(ZielOrdner, newPath) Then
                Continue For
              End If
              If Not Directory.Exists(newPath) Then
                Directory.CreateDirectory(newPath)
              End If
            Else
              'Die Datei ist eine Datei
              Dim newFile As String = Path.Combine(ZielOrdner, entry.FullName)
              If Not Pfad_im_Ordner(ZielOrdner, newFile) Then
                Continue For
              End If
              Dim directoryName As String = Path.GetDirectoryName(newFile)

              ' Parent folders are created on demand because a file entry can come before its
              ' folder entry, or without one.
              If Not Directory.Exists(directoryName) Then
                Directory.CreateDirectory(directoryName)
              End If
              Try
                entry.ExtractToFile(newFile, True)
              Catch ex As Exception
                ' On an IOException, it waits 100 ms, then polls FileInUse every 100 ms for about
                ' 500 ms more, and extracts again in any case; a second failure propagates to the
                ' caller. Other exceptions are rethrown.
                If TypeOf ex Is IOException Then
                  System.Threading.Thread.Sleep(100)
                  Dim Wartezeit As New System.Diagnostics.Stopwatch
                  Wartezeit.Start()
                  Do While FileInUse(newFile)
                    System.Threading.Thread.Sleep(100)

                    If Wartezeit.ElapsedMilliseconds > 500 Then
                      'spätestens nach 500ms wird die Datei überschrieben
                      Exit Do
                    End If

                  Loop

                  entry.ExtractToFile(newFile, True)
                Else
                  Throw (ex)
                End If
              End Try

            End If
          End If


        Next

      End Using
    End Using


  End Sub

#End Region

#Region "Registry GEOINT"

  ''' <summary>
  ''' Appends the sub path to the fixed base key. An empty sub path gives an empty string, which
  ''' makes RegRead_CurrentUser return the default and RegWrite_CurrentUser do nothing, so these
  ''' routines never touch the base key itself.
  ''' </summary>
  Private Shared Function GetRegPfad_GEOINT(ByVal Pfad As String) As String
    If Pfad.Length > 0 Then
      Return _RegistryPfad_GEOINT & "\" & Pfad
    End If

    Return String.Empty
  End Function


  Public Shared Function RegRead_GEOINT(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
    Return RegRead_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, DefaultWert)
  End Function

  Public Shared Sub RegWrite_GEOINT(ByVal Pfad As String, ByVal Feldname As String, ByVal Wert As Object)
    RegWrite_CurrentUser(GetRegPfad_GEOINT(Pfad), Feldname, Wert)
  End Sub
#End Region

#Region "Registry allgemeines"

  ''' <summary>
  ''' Reads a value from HKEY_CURRENT_USER as text. A 64-bit process tries the 32-bit registry view
  ''' first; if that throws, the default view is used, and an error there propagates to the caller.
  ''' CreateSubKey creates missing keys, so even a read leaves the key behind. A missing value
  ''' yields DefaultWert, and CStr turns numeric values into text.
  ''' </summary>
  Public Shared Function RegRead_CurrentUser(ByVal Pfad As String, ByVal Feldname As String, Optional ByVal DefaultWert As String = "") As String
    If Pfad = String.Empty Then Return DefaultWert

    Try
      If Environment.Is64BitProcess Then
        Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32), subKey = baseKey.CreateSubKey(Pfad)
          Return CStr(subKey.GetValue(Feldname, DefaultWert))
        End Using
      End If
    Catch ex As Exception
    End Try

    Using subKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
      Return CStr(subKey.GetValue(Feldname, DefaultWert))
    End Using
  End Function

  ''' <summary>
  ''' Writes to the same registry view that RegRead_CurrentUser reads, the 32-bit view for a 64-bit
  ''' process. Nothing is stored as an empty string, and the stored value kind follows the .NET type
  ''' of Wert, e.g. Integer as DWORD and String as text. All errors are swallowed.
  ''' </summary>
  Public Shared Sub RegWrite_CurrentUser(ByVal Pfad As String, ByVal Feldname As String, ByVal Wert As Object)
    If Pfad <> String.Empty Then
      If Wert Is Nothing Then Wert = String.Empty

      Try
        If Environment.Is64BitProcess Then
          Using baseKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32), subKey = baseKey.CreateSubKey(Pfad)
            subKey.SetValue(Feldname, Wert)
          End Using
        Else
          Using subKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad)
            subKey.SetValue(Feldname, Wert)
          End Using
        End If

      Catch ex As Exception
      End Try
    End If
  End Sub

#End Region

#Region "Framework Installation"

  ''' <summary>
  ''' Reads the Release value of the v4 Full setup key in the 32-bit registry view and returns True
  ''' when it is at least 528040. Any error also returns True, including a missing key, where
  ''' OpenSubKey gives Nothing and the GetValue call then throws.
  ''' </summary>
  Public Shared Function istFramework48OderNeuerInstalliert() As Boolean
    Try
      Dim regKey As Microsoft.Win32.RegistryKey

      regKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full\\", False)
      If CInt(regKey.GetValue("Release")) >= 528040 Then
        Return True
      Else
        Return False
      End If

    Catch ex As Exception
      Return True  'davon ausgehen, dass es richtig ist ...
    End Try
  End Function

  Public Shared Sub FrameworkPrüfenUndInstallieren()
  End Sub

#End Region

#Region "TrimbleTPSDK"

  Public Shared Sub Trimble_TPSDK_Prüfen()
  End Sub

#End Region

#Region "Benutzerrechte"

  ''' <summary>
  ''' True only when the current Windows identity is in the Administrators role; for a process that
  ''' is not elevated under UAC this is normally False. Errors give False.
  ''' </summary>
  Public Shared Function Administratorrechte_vorhanden() As Boolean
    Try
      Return New Security.Principal.WindowsPrincipal(Security.Principal.WindowsIdentity.GetCurrent()).IsInRole(Security.Principal.WindowsBuiltInRole.Administrator)
    Catch ex As Exception
      Return False
    End Try
  End Function

#End Region

#Region "WebRequest"

  ''' <summary>
  ''' Creates a cookie-keeping client with a fixed browser-style User-Agent and a proxy. "proxy.ini"
  ''' is looked for in the startup folder and, failing that, in its parent folder. Its Proxy section
  ''' supplies uid, pwd, adresse and port (default 80) for a WebProxy with credentials. A missing
  ''' file, or any read error such as an absent section, gives the system default proxy.
  ''' </summary>
  Public Shared Function BuildWebClient() As Net.WebClient
    Dim myClient As Net.WebClient = New MyCookieClient()

    Try
      myClient.Headers(Net.HttpRequestHeader.UserAgent) = "Mozilla/5.0 (Windows NT 6.0; WOW64) AppleWebKit/535.7 (KHTML, like Gecko) Chrome/16.0.912.75 Safari/535.7"

      Dim myProxyDatei As String = Path.Combine(Application.StartupPath, "proxy.ini")

      Try
        If Not (File.Exists(myProxyDatei)) Then
          ' When the startup folder is a drive root, Parent is Nothing and this line throws; the
          ' error is caught and the startup-folder path is kept, which then fails the existence
          ' check below.
          myProxyDatei = Path.Combine(New DirectoryInfo(Application.StartupPath).Parent.FullName, "proxy.ini")
        End If
      Catch ex As Exception
      End Try

      If File.Exists(myProxyDatei) Then

        Try
          Dim myProxyINI = New Nini.Config.IniConfigSource(myProxyDatei)
          ' Section and key names are then matched without regard to case.
          myProxyINI.CaseSensitive = False

          'Daten lesen
          '===========
          Dim myUID As String = (myProxyINI.Configs("Proxy")).GetString("uid", String.Empty)
          Dim myPWD As String = (myProxyINI.Configs("Proxy")).GetString("pwd", String.Empty)
          Dim myPROXY As String = (myProxyINI.Configs("Proxy")).GetString("adresse", String.Empty)
          Dim myPort As Integer = (myProxyINI.Configs("Proxy")).GetInt("port", 80)

          Dim myWebProxy As New Net.WebProxy(myPROXY, myPort)
          myWebProxy.Credentials = New Net.NetworkCredential(myUID, myPWD)

          myClient.Proxy = myWebProxy

        Catch ex As Exception
          myClient.Proxy = Net.WebRequest.DefaultWebProxy
        End Try

      Else
        myClient.Proxy = Net.WebRequest.DefaultWebProxy
      End If

    Catch ex As Exception

    End Try

    Return myClient

  End Function

  ''' <summary>
  ''' Enables every protocol defined in the runtime's SecurityProtocolType except SystemDefault and
  ''' Ssl3, for all later ServicePointManager connections in the process. SystemDefault is 0, so
  ''' leaving it out changes nothing in the Or. The result replaces the previous setting, and a
  ''' failure leaves that setting unchanged.
  ''' </summary>
  Public Shared Sub SetTlsVersions()
    Try
      Dim allProtocolFlags As Net.SecurityProtocolType = Nothing
      For Each allSecurityProtocol As Net.SecurityProtocolType In [Enum].GetValues(GetType(Net.SecurityProtocolType))
        If allSecurityProtocol <> Net.SecurityProtocolType.SystemDefault And allSecurityProtocol <> Net.SecurityProtocolType.Ssl3 Then
          allProtocolFlags = allProtocolFlags Or allSecurityProtocol
        End If
      Next
      Net.ServicePointManager.SecurityProtocol = allProtocolFlags
    Catch ex As Exception
    End Try
  End Sub

#End Region


End Class
