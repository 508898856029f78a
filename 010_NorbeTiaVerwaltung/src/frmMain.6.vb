' Works with the main form's settings and transfer logic. It reads and writes INI keys against
' defaults, serialises objects to and from XML files, and reloads files on request. Its OK handler
' saves GEOINT.INI and pushes the local XML, INI and line-type files to the target: over RAPI to a
' connected device, or by plain file copy in the tablet build. Grid edits set Dirty, and only an
' error-free save clears it again. _Fehler_gemeldet is reset at the start of each save and set by
' Fehlermeldung, so it decides whether the success notice appears and whether Dirty is cleared.
Imports OpenNETCF.Desktop.Communication
Imports System.IO
Imports Nini.Config
Imports System.Xml
Imports NorbeTia_Verwaltung.clsGlobal
Imports System.Text
Imports System.Threading.Tasks
Imports System.Threading.Thread
Imports System.IO.File

Partial Public Class frmMain
  Inherits Form


#Region "                               Vordefinierte Werte übernehmen"

  'liest einen gegebenen Wert aus der INI, überprüft ob dieser inhaltlich zulässig ist oder liefert als Alternative
  'den vorhandenen Default_wert zurück
  Private Function Lese_INI_Wert(ByRef INI As IniConfigSource, Key As String, Default_Wert As String, Optional IsNumeric_Prüfen As Boolean = False) As String

    ' Without any config section there is nothing to read, so the caller's default is used. For
    ' example, an empty INI file returns Default_Wert for every key.
    If INI.Configs.Count <= 0 Then Return Default_Wert
    ' _Wert_nicht_vorhanden is passed as the fallback to GetString, so getting it back means the
    ' key is absent. This lets an absent key be told apart from a key that is present but empty.
    Dim Gelesener_Wert As String = INI.Configs(0).GetString(Key, _Wert_nicht_vorhanden)
    ' Two cases fall back to the default: the key is missing, or a numeric check was requested and
    ' fails. For example, Key present with "abc" and IsNumeric_Prüfen = True returns Default_Wert,
    ' while the same value without the check is returned as read.
    If Gelesener_Wert = _Wert_nicht_vorhanden OrElse (IsNumeric_Prüfen AndAlso Not IsNumeric(Gelesener_Wert)) Then Return Default_Wert

    'wenn die Einstellung bekannt war (und die notwendigen überprüfungen durchlaufen sind), können wir
    'den Wert weitergeben und als gesetzt betrachten
    Return Gelesener_Wert
  End Function

  ''' <summary>
  ''' Keeps the INI down to deviations only. A value equal to DefaultWert is removed instead of
  ''' written, and Lese_INI_Wert then hands back the default for the missing key. Unlike the reader,
  ''' this assumes Configs(0) exists.
  ''' </summary>
  Private Sub Speichere_INI_Wert(ByRef INI As IniConfigSource, Key As String, Wert As String, Optional DefaultWert As String = "")
    ' Example: Wert "0" with DefaultWert "0" removes the key, and Wert "5" stores it. The default
    ' of "" means an empty value removes the key unless a DefaultWert is passed.
    If Wert <> DefaultWert Then
      INI.Configs(0).Set(Key, Wert)
    Else
      INI.Configs(0).Remove(Key)
    End If
  End Sub

  Private Sub cmdHoleDateien_Click(sender As Object, e As EventArgs) Handles cmdHoleDateien.Click
    ' The question is asked only when there are unsaved grid edits. Answering No keeps the current
    ' edits and skips the reload; without Dirty, the reload happens immediately.
    If Dirty AndAlso GsMessageBox.Show("Sie haben die Dateien bereits bearbeitet, jedoch noch nicht gespeichert." + vbNewLine +
                                   "Wenn Sie fortfahren, werden ihre Änderungen verworfen!" + vbNewLine +
                                   vbNewLine +
                                   "Möchten Sie die Dateien wirklich neu laden?", String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

    ' The files are reloaded before they are read, so LeseDateien works on the freshly loaded
    ' files.
    LadeDateien()
    LeseDateien()
  End Sub

  ''' <summary>
  ''' Returns True on success and False on any exception, so callers get no exception details.
  ''' Create runs before the serializer is built, so a failure while serialising can leave a
  ''' truncated or empty file behind.
  ''' </summary>
  Private Function SerialisiereObjekt_XML(Objekt As Object, AbsoluterPfad As String) As Boolean

    Try
      'die xml-Datei auf der Festplatte erzeugen, falls sie noch nicht vorhanden ist. ... 
      '(wenn die Datei bereits existiert, wird sie überschrieben!)
      Using fs As Stream = Create(AbsoluterPfad)

        'XML-Serialisierung initialisieren ...
        Dim serializer As New Xml.Serialization.XmlSerializer(Objekt.GetType)

        'und das Objekt mit allen untergeordneten Elementen in die xml-Datei serialisieren.
        serializer.Serialize(fs, Objekt)

      End Using
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The counterpart of SerialisiereObjekt_XML. It returns an object of the given Type, or Nothing
  ''' on any failure (missing file, unreadable or malformed XML), so callers must test for Nothing
  ''' before casting.
  ''' </summary>
  Private Function DeSerialisiereObjekt_XML(Type As Type, AbsoluterPfad As String) As Object
    Try
      Dim FormerSerializedInstance As Object = Nothing

      ' FileMode.Open requires an existing file; if it is missing, the exception is caught and
      ' Nothing is returned.
      Using StreamReader As Stream = Open(AbsoluterPfad, FileMode.Open)
        Dim xSerializer As New Xml.Serialization.XmlSerializer(Type)
        FormerSerializedInstance = xSerializer.Deserialize(StreamReader)
      End Using

      Return FormerSerializedInstance
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

#End Region

#Region "                               Dateien und Daten an NorbeTia übertragen und speichern"
  ''' <summary>
  ''' Validates the backup settings, saves GEOINT.INI, then copies each enabled file to the device
  ''' or tablet target. Each copy is wrapped in its own Try, so one failure is reported and the
  ''' remaining files are still attempted.
  ''' </summary>
  Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

    Dim INI_ok As Boolean = True

    ' This flag is set to True here and never changed below, so Linienarten.G8L is copied on every
    ' confirmation.
    Dim LinienartenKopieren As Boolean = True
    Dim SY_kopieren, RH_kopieren, Prismen_kopieren, ABM_kopieren, DES_kopieren, GST_kopieren, KST_kopieren, LST_Kopieren, HST_kopieren, Bemerkungen_kopieren, Meßstapel_kopieren, Exzentren_kopieren As Boolean

    ' Both backup checks exit before Form_Enabled is set to False, so a rejected setting leaves
    ' the form usable and nothing is saved or copied.
    If chkProjekteSichern.Checked Then
      If Not Tablet_Version Then
        ' The non-tablet build needs a drive chosen in the combo box. An empty or whitespace-only
        ' entry counts as none.
        If cmbSicherungslaufwerk.SelectedItem Is Nothing OrElse cmbSicherungslaufwerk.SelectedItem.ToString.Trim = String.Empty Then
          GsMessageBox.Show("Bitte wählen Sie ein Sicherungslaufwerk aus oder deaktivieren die Option 'Projekte automatisch sichern'." & vbNewLine & vbNewLine &
                            "Sollte die Option vorher bereits aktiviert gewesen sein, stellen Sie bitte sicher, dass die bisher verwendete Speicherkarte korrekt eingelegt ist und starten das Verwaltungsprogramm erneut.", "Einstellungen überprüfen", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        End If
      Else
        ' The tablet build needs the directory in the text box to exist at this moment. An empty
        ' path is rejected without touching the file system.
        If txtSicherungsverzeichnis.Text = String.Empty OrElse Not Directory.Exists(txtSicherungsverzeichnis.Text) Then
          GsMessageBox.Show("Auf das eingestellte Sicherungsverzeichnis konnte nicht zugegriffen werden!" & vbNewLine & vbNewLine &
                            "Bitte wählen Sie ein anderes Sicherungsverzeichnis aus oder deaktivieren die Option 'Projekte automatisch sichern'.", "Einstellungen überprüfen", MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
        End If
      End If

      'nur wenn Projekte sichern aktiviert ist, aber noch nicht so in der ini berücksichtigt wurde, soll neu eingerichtet werden. Ansonsten wird bereits in der geoint.ini nachgerechnet!
      If Not _Sicherung_in_INI_eingestellt Then Backup_alle_Projekte_sofort_sichern()
    End If

    'INFO auflaufen für Hilfspunkte ohne definierte Genauigkeitsangaben
    If Not chkHilfspunkte_Suchen.Checked AndAlso String.IsNullOrWhiteSpace(txtHilfspunkte_GST.Text) Then
      ' This is only a notice: after it is closed, the save continues. It appears when
      ' 'Hilfspunkte bei Suche berücksichtigen' is off and no GST value for auxiliary points is
      ' set.
      GsMessageBox.Show("HINWEIS: " & vbNewLine & vbNewLine &
                        "Die Option Einrichtung -> Grafik -> 'Hilfspunkte bei Suche berücksichtigen' bezieht sich auf den unter 'GST für Hilfspunkte' eingestellten Wert." & vbNewLine &
                        "Da dort keine Genauigkeitsstufe festgelegt wurde, wirkt sich die deaktivierte Option nicht aus (= d.h. Hilfspunkte werden berücksichtigt)." & vbNewLine & vbNewLine &
                        "Bitte kontrollieren Sie ggf. ihre Einstellungen.", "Einstellungen überprüfen", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If

    ' The form is disabled only after all checks have passed, for the duration of the transfer.
    Form_Enabled = False
    ' The flag is reset before any save or copy, so after the copies it shows only errors from
    ' this run.
    _Fehler_gemeldet = False


    'vorher abgleichen, ob Linienarten zulässig sind ...
    AUTOgraf_Linienarten_in_Bemerkungen_vorschlagen()


    ' Parallel.For's upper bound is exclusive, so i runs from 1 to 12, one per file type. Each
    ' iteration writes a different local flag. A file is copied when Kopieren(i) returns anything
    ' other than -1, so every index must match the file named in its Case.
    Parallel.For(1, 13, Sub(i)
                          Select Case i
                            Case 1 : LST_Kopieren = (Kopieren(i) <> -1)
                            Case 2 : HST_kopieren = (Kopieren(i) <> -1)
                            Case 3 : SY_kopieren = (Kopieren(i) <> -1)
                            Case 4 : RH_kopieren = (Kopieren(i) <> -1)
                            Case 5 : Exzentren_kopieren = (Kopieren(i) <> -1)
                            Case 6 : Prismen_kopieren = (Kopieren(i) <> -1)
                            Case 7 : ABM_kopieren = (Kopieren(i) <> -1)
                            Case 8 : DES_kopieren = (Kopieren(i) <> -1)
                            Case 9 : GST_kopieren = (Kopieren(i) <> -1)
                            Case 10 : KST_kopieren = (Kopieren(i) <> -1)
                            Case 11 : Bemerkungen_kopieren = (Kopieren(i) <> -1)
                            Case 12 : Meßstapel_kopieren = (Kopieren(i) <> -1)
                          End Select
                        End Sub)


    'GEOINT.INI kann direkt abgespeichert werden ...
    Try
      ' The INI is saved before any copy, because the copy further down transfers this local file.
      Speichere_GEOINT_ini(_lokal_GEOINT_ini)
    Catch ex As Exception
      Fehlermeldung(ex, "Fehler beim Speichern der GEOINT.INI! Die Datei wird sicherheitshalber nicht auf das mobile Gerät übertragen.")
      ' If saving fails, INI_ok stays False, and both branches below skip copying geoint.ini so a
      ' half-written file never reaches the target.
      INI_ok = False
    End Try

    If Not Tablet_Version Then
      'dann eine Verbindung zum Device herstellen.
      Try
        ' A failed connection is reported but does not end the handler. Every copy below is still
        ' attempted and reports its own error.
        Device.Connect()
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Verbinden mit dem mobilen Gerät!")
      End Try

      Try
        If LST_Kopieren Then
          ' A file already on the device has its attributes reset to Normal before it is
          ' overwritten, so a read-only attribute cannot block the copy. The same pattern repeats
          ' for every file below.
          If Device.DeviceFileExists(_Device_LST_xml) Then Device.SetDeviceFileAttributes(_Device_LST_xml, RAPI.RAPIFileAttributes.Normal)
          ' The last argument allows overwriting, so the local version always replaces the device
          ' copy.
          Device.CopyFileToDevice(_lokal_LST_xml, _Device_LST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'LST.xml' auf das mobile Gerät!")
      End Try

      Try
        If HST_kopieren Then
          If Device.DeviceFileExists(_Device_HST_xml) Then Device.SetDeviceFileAttributes(_Device_HST_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_HST_xml, _Device_HST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'HST.xml' auf das mobile Gerät!")
      End Try

      Try
        If SY_kopieren Then
          If Device.DeviceFileExists(_Device_SY_xml) Then Device.SetDeviceFileAttributes(_Device_SY_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_SY_xml, _Device_SY_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'SY.xml' auf das mobile Gerät!")
      End Try

      Try
        If RH_kopieren Then
          If Device.DeviceFileExists(_Device_RH_xml) Then Device.SetDeviceFileAttributes(_Device_RH_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_RH_xml, _Device_RH_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'RH.xml' auf das mobile Gerät!")
      End Try

      Try
        If Exzentren_kopieren Then
          If Device.DeviceFileExists(_Device_Exzentren_xml) Then Device.SetDeviceFileAttributes(_Device_Exzentren_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_Exzentren_xml, _Device_Exzentren_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'Exzentren.xml' auf das mobile Gerät!")
      End Try

      Try
        If Prismen_kopieren Then
          If Device.DeviceFileExists(_Device_Prismen_xml) Then Device.SetDeviceFileAttributes(_Device_Prismen_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_Prismen_xml, _Device_Prismen_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'Prismen.xml' auf das mobile Gerät!")
      End Try

      Try
        If ABM_kopieren Then
          If Device.DeviceFileExists(_Device_ABM_xml) Then Device.SetDeviceFileAttributes(_Device_ABM_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_ABM_xml, _Device_ABM_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'ABM.xml' auf das mobile Gerät!")
      End Try

      Try
        If DES_kopieren Then
          If Device.DeviceFileExists(_Device_DES_xml) Then Device.SetDeviceFileAttributes(_Device_DES_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_DES_xml, _Device_DES_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'DES.xml' auf das mobile Gerät!")
      End Try

      Try
        If GST_kopieren Then
          If Device.DeviceFileExists(_Device_GST_xml) Then Device.SetDeviceFileAttributes(_Device_GST_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_GST_xml, _Device_GST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'GST.xml' auf das mobile Gerät!")
      End Try

      Try
        If KST_kopieren Then
          If Device.DeviceFileExists(_Device_KST_xml) Then Device.SetDeviceFileAttributes(_Device_KST_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_KST_xml, _Device_KST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'KST.xml' auf das mobile Gerät!")
      End Try

      Try
        If Bemerkungen_kopieren Then
          If Device.DeviceFileExists(_Device_Bemerkungen_xml) Then Device.SetDeviceFileAttributes(_Device_Bemerkungen_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_Bemerkungen_xml, _Device_Bemerkungen_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'Bemerkungen.xml' auf das mobile Gerät!")
      End Try

      Try
        If Meßstapel_kopieren Then
          If Device.DeviceFileExists(_Device_Meßstapel_xml) Then Device.SetDeviceFileAttributes(_Device_Meßstapel_xml, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_Meßstapel_xml, _Device_Meßstapel_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'Meßstapel.xml' auf das mobile Gerät!")
      End Try

      Try
        If INI_ok Then
          If Device.DeviceFileExists(_Device_GEOINT_ini) Then Device.SetDeviceFileAttributes(_Device_GEOINT_ini, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_GEOINT_ini, _Device_GEOINT_ini, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'geoint.ini' auf das mobile Gerät!")
      End Try

      Try
        If LinienartenKopieren Then
          If Device.DeviceFileExists(_Device_Linienarten_G8L) Then Device.SetDeviceFileAttributes(_Device_Linienarten_G8L, RAPI.RAPIFileAttributes.Normal)
          Device.CopyFileToDevice(_lokal_Linienarten_G8L, _Device_Linienarten_G8L, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Zurückkopieren der 'Linienarten.G8L' auf das mobile Gerät!")
      End Try

      'Verbindung zum Device trennen.
      Try
        ' A disconnect is attempted even when the connect or the copies failed, and its own error
        ' is reported separately.
        Device.Disconnect()
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Trennen der Verbindung zum mobilen Gerät!")
      End Try

    Else
      ' The tablet build writes straight to the configured paths. Write protection is removed
      ' before each copy for the same reason as the attribute reset in the device branch.
      Try
        If LST_Kopieren Then
          ' Removing write protection and copying share one Try, so if removal fails the copy of
          ' that file is skipped and only this one error is shown.
          Funktionen.RemoveWriteProtection(_Device_LST_xml)
          File.Copy(_lokal_LST_xml, _Device_LST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'LST.xml'!")
      End Try

      Try
        If HST_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_HST_xml)
          File.Copy(_lokal_HST_xml, _Device_HST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'HST.xml'!")
      End Try

      Try
        If SY_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_SY_xml)
          File.Copy(_lokal_SY_xml, _Device_SY_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'SY.xml'!")
      End Try

      Try
        If RH_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_RH_xml)
          File.Copy(_lokal_RH_xml, _Device_RH_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'RH.xml'!")
      End Try

      Try
        If Exzentren_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_Exzentren_xml)
          File.Copy(_lokal_Exzentren_xml, _Device_Exzentren_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'Exzentren.xml'!")
      End Try

      Try
        If Prismen_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_Prismen_xml)
          File.Copy(_lokal_Prismen_xml, _Device_Prismen_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'Prismen.xml'!")
      End Try

      Try
        If ABM_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_ABM_xml)
          File.Copy(_lokal_ABM_xml, _Device_ABM_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'ABM.xml'!")
      End Try

      Try
        If DES_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_DES_xml)
          File.Copy(_lokal_DES_xml, _Device_DES_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'DES.xml'!")
      End Try

      Try
        If GST_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_GST_xml)
          File.Copy(_lokal_GST_xml, _Device_GST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'GST.xml'!")
      End Try

      Try
        If KST_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_KST_xml)
          File.Copy(_lokal_KST_xml, _Device_KST_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'KST.xml'!")
      End Try

      Try
        If Bemerkungen_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_Bemerkungen_xml)
          File.Copy(_lokal_Bemerkungen_xml, _Device_Bemerkungen_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'Bemerkungen.xml'!")
      End Try

      Try
        If Meßstapel_kopieren Then
          Funktionen.RemoveWriteProtection(_Device_Meßstapel_xml)
          File.Copy(_lokal_Meßstapel_xml, _Device_Meßstapel_xml, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'Meßstapel.xml'!")
      End Try

      Try
        If INI_ok Then
          Funktionen.RemoveWriteProtection(_Device_GEOINT_ini)
          File.Copy(_lokal_GEOINT_ini, _Device_GEOINT_ini, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'geoint.ini'!")
      End Try

      Try
        If LinienartenKopieren Then
          Funktionen.RemoveWriteProtection(_Device_Linienarten_G8L)
          File.Copy(_lokal_Linienarten_G8L, _Device_Linienarten_G8L, True)
        End If
      Catch ex As Exception
        Fehlermeldung(ex, "Fehler beim Speichern der 'Linienarten.G8L'!")
      End Try
    End If

    ' The success notice appears only when no Fehlermeldung call happened during this save.
    If Not _Fehler_gemeldet Then Notify.Notify.ZeigeHinweis("Änderungen gespeichert!", "Bitte starten Sie NorbeTia ggf. neu, damit die Einstellungen berücksichtigt werden.", String.Empty, False, 5, Nothing, Nothing)

    ' This runs even if copies failed, because every failure is caught above. Dirty is reset
    ' only if no error was reported.
    Form_Enabled = True
    ' Dirty stays True after any reported error, so a later reload still asks before discarding
    ' the edits.
    If Not _Fehler_gemeldet Then Dirty = False

  End Sub

#End Region

  ''' <summary>
  ''' A single handler serves every grid. Any cell change marks the data as unsaved, and the two
  ''' grids with extra rules return early after handling it.
  ''' </summary>
  Private Sub DataGridView_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView_LST.CellValueChanged, DataGridView_HST.CellValueChanged, DataGridView_SY.CellValueChanged, DataGridView_AH_RH.CellValueChanged, DataGridView_Exzentren.CellValueChanged, DataGridView_Prismen.CellValueChanged, DataGridView_ABM.CellValueChanged, DataGridView_DES.CellValueChanged, DataGridView_GST.CellValueChanged, DataGridView_KST.CellValueChanged, DataGridView_Bemerkungen.CellValueChanged, DataGridView_Meßstapel.CellValueChanged, DataGridView_AUTOgraf.CellValueChanged

    ' Dirty is set before the grid checks, so even changes in the AUTOgraf grid count as unsaved.
    Dirty = True

    '=================================================================================================================================================================
    'autograf-linienarten auswerten
    If sender Is DataGridView_AUTOgraf Then

      ' Only column 1 of the AUTOgraf grid triggers the preview, which is written into column 2 of
      ' the same row.
      If e.ColumnIndex = 1 Then
        'Linienart geändert ==> vorschau aktualisieren
        LinienartenVorschau_Aktualisieren()
      End If

      Exit Sub
    End If

    If sender Is DataGridView_AH_RH Then

      ' Only a change in column 0 or column 2 can break the rule that, for each column-0 value, at
      ' most one row has column 2 set to True.
      If e.ColumnIndex = 0 OrElse
         e.ColumnIndex = 2 Then

        ' The current row must exist and carry a non-empty column 2 that equals True. Otherwise
        ' there is no new default to enforce and no other row changes.
        If DataGridView_AH_RH.CurrentRow IsNot Nothing AndAlso
           Not String.IsNullOrEmpty(CStr(DataGridView_AH_RH.CurrentRow.Cells(2).Value)) AndAlso
           DataGridView_AH_RH.CurrentRow.Cells(2).Value = True Then

          'erst die anderen Zeilen, die ggf. einen Projektcode besitzen, der als Abmarkung standardmäßig definiert ist
          ' ... als nicht standardmäßig verwendeten Code markieren, 
          ' ... die aktuelle Zeile wurde soeben neu als STANDARD-Projektcode für die angegebene Abmarkung definiert
          For Each row As DataGridViewRow In DataGridView_AH_RH.Rows
            ' Clears column 2 in every other row that shares the current row's column-0 value.
            ' Example: rows A(True) and B(True) exist and a new row A is set to True, so the first
            ' A is cleared and B keeps its mark.
            If row.Index <> DataGridView_AH_RH.CurrentRow.Index AndAlso
               Not String.IsNullOrEmpty(CStr(row.Cells(2).Value)) AndAlso
               row.Cells(2).Value = True AndAlso
               DataGridView_AH_RH.CurrentRow.Cells(0).Value = row.Cells(0).Value Then row.Cells(2).Value = Nothing
          Next

        End If

      End If

      Exit Sub
    End If

  End Sub

  ''' <summary>
  ''' Writes the preview for the current AUTOgraf row into column 2. A given Linienart takes
  ''' precedence; otherwise column 1 of that row is used. Without a current row, nothing happens.
  ''' </summary>
  Private Sub LinienartenVorschau_Aktualisieren(Optional Linienart As String = Nothing)
    'die Vorschau und auch die Richtigkeit der Linienart kann unterschiedlich geprüft werden (bisang immer aufgerufen wie soeben), oder aber direkt, wo ein bestimmter Wert übergeben wird

    If DataGridView_AUTOgraf.CurrentRow Is Nothing Then Exit Sub

    ' CStr turns a Nothing cell value into an empty string before it is passed to
    ' LinienartenVorschau.
    DataGridView_AUTOgraf.CurrentRow.Cells(2).Value = LinienartenVorschau(CStr(If(Linienart Is Nothing, DataGridView_AUTOgraf.CurrentRow.Cells(1).Value, Linienart)))

  End Sub

  ''' <summary>
  ''' Set only by Fehlermeldung and reset at the start of cmdOK_Click. It decides the success notice
  ''' and the Dirty reset after a save.
  ''' </summary>
  Private _Fehler_gemeldet As Boolean

  ''' <summary>
  ''' Shows an error dialog and marks that an error occurred. Every caught failure in the save goes
  ''' through here, which is how the save learns that something failed.
  ''' </summary>
  Private Sub Fehlermeldung(ex As Exception, Optional ZusatzInfo As String = "")
    _Fehler_gemeldet = True
    ' Brings the form to the front and activates it before the dialog opens, so the message is not
    ' hidden behind other windows during the transfer.
    Me.BringToFront()
    Me.Activate()

    Dim message As String = String.Empty
    ' An optional context text comes first and is separated by a blank line. The exception message
    ' and stack trace always follow.
    If ZusatzInfo <> String.Empty Then message = ZusatzInfo & vbNewLine & vbNewLine

    message &= "Fehler: " & ex.Message & vbNewLine & vbNewLine & "StackTrace:" & vbNewLine & ex.StackTrace
    GsMessageBox.Show(message, "Fehler!", MessageBoxButtons.OK, MessageBoxIcon.Error)

  End Sub

#Region "                               PNR prozentualer Zuschlag behandeln"

  Private Sub txtAbsteckung_PNR_Zuschlag_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAbsteckung_PNR_Zuschlag.KeyPress
    ' Each key press is passed to PNR_Eingabefeld_verarbeite_Tastendruck together with the current
    ' text and e.Handled, which decides whether the character is accepted.
    PNR_Eingabefeld_verarbeite_Tastendruck(e.KeyChar, txtAbsteckung_PNR_Zuschlag.Text, e.Handled, True, False)
  End Sub

  Private Sub txtAbsteckung_PNR_Zuschlag_LostFocus(sender As Object, e As EventArgs) Handles txtAbsteckung_PNR_Zuschlag.LostFocus
    ' A field left empty is set to "0", so a blank entry is never kept.
    If txtAbsteckung_PNR_Zuschlag.Text.Trim = String.Empty Then txtAbsteckung_PNR_Zuschlag.Text = "0"
  End Sub

#End Region

  ''' <summary>
  ''' Accepts only an unsigned whole number. Anything else is cleared, and an empty field is what
  ''' triggers the notice in cmdOK_Click.
  ''' </summary>
  Private Sub txtHilfspunkte_GST_LostFocus(sender As Object, e As EventArgs) Handles txtHilfspunkte_GST.LostFocus
    'UNZULÄSSIGES Eingabefeld überprüfen!
    txtHilfspunkte_GST.Text = txtHilfspunkte_GST.Text.Trim
    ' After trimming, the text must consist of ASCII digits only. For example, " 12 " becomes "12"
    ' and is kept, while "3.5", "3,5", "-1", "+4" and letters are cleared. An empty field fails
    ' IsNumeric and stays empty.
    If Not IsNumeric(txtHilfspunkte_GST.Text) OrElse txtHilfspunkte_GST.Text.Contains(".") OrElse txtHilfspunkte_GST.Text.Contains(",") OrElse txtHilfspunkte_GST.Text.Contains("-") OrElse txtHilfspunkte_GST.Text.Contains("+") OrElse Not System.Text.RegularExpressions.Regex.IsMatch(txtHilfspunkte_GST.Text, "\A[0-9]+\z") Then
      'wir können nich-zahlen, nicht-isnumerics und ähnlich unzulässige Werte nicht übernehmen ...
      '... und werden diesen 'löschen'
      txtHilfspunkte_GST.Text = String.Empty
    End If
  End Sub

End Class
