' Manages the main form's project list and a recurring exchange timer. The project grid holds one
' row per project, with a text flag in the first cell, the project name in the second and a status
' in the third, where "neu" marks a placeholder row that is not yet a database file. Selection
' changes set the header text and which buttons are enabled, and every way of opening a project
' goes through Projekt_ausgewählt. Geo8_Austausch_Überprüfungen_aktivieren turns the timer, a
' marker file and the GPS on or off together. Each tick imports paired .s/.pkt files, handles one
' export request and animates the GPS button, and the timer stays stopped until the tick finishes.
Imports System.Data.SQLite
Imports System.IO

Partial Public Class frmMain
    Inherits MideVo_Controls.Form

#Region " Definitionen "

  'Allgemeine Parameter

  'Geo8-Parameter und sonstige

#End Region

#Region " Funktionen und Routinen "

  ''' <summary>
  ''' Appends ".db" only when the name lacks it, so "Bau1" becomes DatenPfad\Bau1.db and "Bau1.db"
  ''' is unchanged. The check is case-sensitive: "Bau1.DB" becomes "Bau1.DB.db". Trim runs on the
  ''' combined path before the check, so trailing spaces in the name do not block the extension
  ''' test.
  ''' </summary>
  Public Function Gewähltes_Projekt_Dateiname() As String
    Dim strDBName As String = Path.Combine(Globale_Objekte.DatenPfad, Me.gewähltes_Projekt).Trim
    If Not strDBName.EndsWith(".db") Then
      strDBName = strDBName & ".db"
    End If
    Return strDBName
  End Function

  ''' <summary>
  ''' Enter in the combo box acts like the open button in normal mode, but only while that button is
  ''' enabled. In Arbeitsdateimodus it calls Projekt_ausgewählt directly, which skips the empty-name
  ''' and backup-directory checks in cmdProjekt_öffnen_Click. Handled stops any further processing
  ''' of the key.
  ''' </summary>
  Private Sub cmbAuftragsnr_Dateiname_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cmbAuftragsnr_Dateiname.KeyPress
    If e.KeyChar = Chr(Keys.Return) Then
      If Not _Arbeitsdateimodus Then
        If cmdProjekt_öffnen.Enabled Then
          e.Handled = True
          cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New System.EventArgs)
        End If
      Else
        e.Handled = True
        Projekt_ausgewählt()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Shows a stronger selection colour while the grid has focus; the LostFocus handler restores the
  ''' paler colours, so the two must be changed together.
  ''' </summary>
  Private Sub GridBerechnungsdateien_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridProjekte.GotFocus
    If TypeOf sender Is Resco.Controls.SmartGrid.SmartGrid Then
      With DirectCast(sender, Resco.Controls.SmartGrid.SmartGrid)
        .SelectionBackColor = Color.DarkBlue
        .SelectionForeColor = Color.White
      End With
    End If
  End Sub

  Private Sub GridBerechnungsdateien_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridProjekte.LostFocus
    If TypeOf sender Is Resco.Controls.SmartGrid.SmartGrid Then
      With DirectCast(sender, Resco.Controls.SmartGrid.SmartGrid)
        .SelectionBackColor = Color.LightSteelBlue
        .SelectionForeColor = Color.Black
      End With
    End If
  End Sub

  Private Sub Projektverwaltung_anzeigen(Anzeigen As Boolean)
    pnlProjektverwaltung.Visible = Anzeigen
  End Sub

  ''' <summary>
  ''' Switches polling, the global flag, the marker file and the internal GPS together. A failure in
  ''' the file part is logged and does not stop the GPS part, and GPS errors are ignored.
  ''' </summary>
  Private Sub Geo8_Austausch_Überprüfungen_aktivieren(Aktiv As Boolean)
    tmrGeo8_Austausch.Enabled = Aktiv
    Globale_Objekte.Geo8_Datenaustauschprüfung_aktiv = Aktiv

    'Dateierstellung bzw. Entferung prüfen
    Try
      ' The marker path is built on first use and then kept in the field; an empty string means it
      ' has not been set yet.
      If _Projektverwaltung_angezeigt_Datei = "" Then
        _Projektverwaltung_angezeigt_Datei = Path.Combine(Globale_Objekte.ProgrammPfad, "PV.tmp")
      End If
      If Aktiv Then
        If Not File.Exists(_Projektverwaltung_angezeigt_Datei) Then
          ' File.Create returns an open stream, and closing it at once releases the handle so the
          ' file is not left locked.
          File.Create(_Projektverwaltung_angezeigt_Datei).Close()
        End If
      Else
        File.Delete(_Projektverwaltung_angezeigt_Datei)
      End If
    Catch ex As Exception
      Fehler_Log_Datei_schreiben(ex, "Fehler beim Zugriff auf eine temporäre Datei (PV.tmp)", False)
    End Try

    'GPS- Geräte Überprüfung
    Try
      If Aktiv Then
        ' The first activation initialises the GPS device, while later activations restart the
        ' existing device object.
        If _GPSDevice_Datenspeicher Is Nothing Then
          GPS_intern_initialisieren()
        Else
          _GPSDevice_Datenspeicher.Start()
        End If
      Else
        GPS_intern_deinitialisieren(True)
      End If
      ' The button stays hidden until a tick detects reception; starting the animation at index 1
      ' means the first frame shown is image 1.
      Me.cmdGPS_Position.Visible = False
      _GPS_Animation_ImageIndex = 1
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' The timer is stopped first and restarted last, so a long import or a modal dialog cannot cause
  ''' a second tick to overlap this one. While a message box or input box is showing, import and
  ''' export are skipped, but the GPS part still runs.
  ''' </summary>
  Private Sub tmrGeo8_Austausch_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrGeo8_Austausch.Tick
    Dim aktualisieren As Boolean

    Me.tmrGeo8_Austausch.Enabled = False

    If Not Funktionen.Messagebox_wird_angezeigt AndAlso Not Funktionen.Inputbox_wird_angezeigt Then

      'Importdateien auf .pkt und .s überprüfen
      Dim Ueberlauf_Fenster As MideVo_Controls.NorbeTia_OverlayForm = Nothing
      Dim Aktuelle_Importdatei As String = Nothing

      Try

        ' Each .s file signals that a .pkt file with the same base name is ready to import.
        Dim Geo8_Importdateien() As String = Directory.GetFiles(Globale_Objekte.ImportPfad, "*.s")

        For Zähler As Integer = 0 To Geo8_Importdateien.Length - 1
          Dim Datei As New IO.FileInfo(Geo8_Importdateien(Zähler))
          Aktuelle_Importdatei = Geo8_Importdateien(Zähler)
          ' Dropping the last character of the name and appending "pkt" turns "Bau1.s" into
          ' "Bau1." and then "Bau1.pkt"; this relies on the extension being the single character
          ' "s".
          Dim PKT_Datei As String = Path.Combine(Globale_Objekte.ImportPfad, Datei.Name.Substring(0, Datei.Name.Length - 1) + "pkt")
          ' A .s file without a matching .pkt file is deleted without importing anything.
          If File.Exists(PKT_Datei) Then

            ' Compares the base name ("Bau1") with the open project's name, case-sensitively. A
            ' file for the open project is not imported: the user is told to import it by hand,
            ' and only its .s file is removed.
            If Globale_Objekte.Projektname <> Datei.Name.Substring(0, Datei.Name.Length - Datei.Extension.Length) Then
              ' The form is disabled and repainted before the import. The overlay is created once
              ' per tick and reused for any further files.
              Me.Enabled = False
              Application.DoEvents()

              If Ueberlauf_Fenster Is Nothing Then
                Ueberlauf_Fenster = New MideVo_Controls.NorbeTia_OverlayForm
                Ueberlauf_Fenster.FormBorderStyle = FormBorderStyle.None
                Ueberlauf_Fenster.Show()
              End If

              ' Waits up to 60000 ms, checking every 500 ms, for the .pkt file to be released by
              ' whatever is writing it.
              Global.NorbeTia.Basis.Funktionen.FileInUse_WaitForUnlock(PKT_Datei, 60000, 500)

              'Daten importieren
              Dim ImportProjekt As New GEO_mobile.Import_neues_Projekt
              ' Imports through a new Import_neues_Projekt and passes it the overlay. After
              ' success only the .s file is deleted; the .pkt file stays in the import folder.
              ImportProjekt.Importiere(PKT_Datei, Ueberlauf_Fenster, Nothing, "")
              ImportProjekt = Nothing

              'Importdateien löschen
              File.Delete(Geo8_Importdateien(Zähler))

              'Import erfolgreich 
              aktualisieren = True
              Me.Enabled = True
            Else
              Messagebox_mit_Standardbuttons_anzeigen(
                            "Die Datei '" & Globale_Objekte.Projektname & ".pkt' kann nicht automatisiert importiert werden," & System.Environment.NewLine &
                            "da das gleichnamige NorbeTia-Projekt aktuell bereits geöffnet ist." & System.Environment.NewLine & System.Environment.NewLine &
                            "Bitte lesen Sie die Datei manuell über den Datenaustausch ein.",
                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
              File.Delete(Geo8_Importdateien(Zähler))
            End If
          Else
            File.Delete(Geo8_Importdateien(Zähler))
          End If
        Next
      Catch ex As Exception
        ' After an error the rest of this tick's files are skipped. The .s file of the failed
        ' import is deleted, so it is not tried again on the next tick; the .pkt file stays.
        Me.Enabled = True
        Fehler_Log_Datei_schreiben(ex, "Fehler beim automatischen GEO8-Import!", False)
        Try
          If Aktuelle_Importdatei IsNot Nothing Then File.Delete(Aktuelle_Importdatei)
        Catch
        End Try
        Fehlerdialog(ex, "Fehler beim automatischen GEO8-Import!")
        If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
      End Try

      ' Runs after the loop whether it finished or ended in an error, so the overlay is closed and
      ' disposed exactly once per tick.
      If Not Ueberlauf_Fenster Is Nothing Then
        Me.Enabled = False
        Me.Enabled = True
        Ueberlauf_Fenster.Close()
        Ueberlauf_Fenster.Dispose()
        Ueberlauf_Fenster = Nothing
      End If

      ' After at least one import the list is reloaded and focus is set, unless the menu is
      ' visible, in which case only the menu gets focus and the list is not reloaded. Focus then
      ' goes to the combo box, the grid or the new-project button, the same choice
      ' cmdProjekt_öffnen_Click makes.
      If aktualisieren Then
        If Me.CtrlMenü1.Visible Then
          Me.CtrlMenü1.Focus()
        Else
          Projekte_auflisten()

          If _Arbeitsdateimodus Then
            Me.cmbAuftragsnr_Dateiname.Focus()
          Else
            If Me.GridProjekte.Rows.Count > 0 Then
              Me.GridProjekte.Focus()
            Else
              Me.cmdProjekt_neu.Focus()
            End If
          End If
        End If
      End If

      'Überprüfung auf Export-Requests
      If Not _Export_Request_Datei_wird_verarbeitet Then
        ' Only one request is handled per tick: if both kinds exist, the project-list request runs
        ' first and the project-data request waits for a later tick. The processing flag is
        ' checked here and reset to False after handling.
        If Datenaustausch_Geo8_Export_Request_Projektliste_vorhanden() OrElse Datenaustausch_Geo8_Export_Request2_Projektdaten_vorhanden() Then
          Cursor_Waitcursor()
          ' The focused control is remembered so focus can be restored after the form is enabled
          ' again.
          Dim AktivesControl = Funktionen.ActiveControl(Me)
          Me.Enabled = False

          Try
            If Datenaustausch_Geo8_Export_Request_Projektliste_vorhanden() Then
              Datenaustausch_Geo8_Export_Request_Projektliste_verarbeiten(Me, Nothing)
            ElseIf Datenaustausch_Geo8_Export_Request2_Projektdaten_vorhanden() Then
              Datenaustausch_Geo8_Export_Request2_Projektdaten_verarbeiten(Me, Nothing)
            End If
          Catch ex As Exception
            ' Errors here are only logged, without a dialog; the form is enabled, focus restored
            ' and the cursor reset either way.
            Fehler_Log_Datei_schreiben(ex, "Fehler beim GEO8 - Datenaustausch!", False)
          End Try

          Me.Enabled = True
          If Not AktivesControl Is Nothing Then AktivesControl.Focus()
          Cursor_Default()
          _Export_Request_Datei_wird_verarbeitet = False
        End If
      End If

    End If

    'GPS - Positionsabfrage
    If Not Me._GPSDevice_Datenspeicher Is Nothing Then

      ' Reception counts if the external antenna is connected and has a current position.
      ' Otherwise the internal device must have a position and at least one satellite in view. Any
      ' error is ignored, so a missing image cannot stop the timer from restarting.
      Try
        Dim GPS_receive = False

        If Not Globale_Objekte.GPS_Antenne Is Nothing Then
          If Globale_Objekte.GPS_Antenne.Antenne_verbunden Then
            GPS_receive = Not Globale_Objekte.GPS_Position_aktuell Is Nothing
          End If
        End If

        If Not GPS_receive Then
          If Me._GPSDevice_Datenspeicher Is Nothing OrElse _GPSDevice_Datenspeicher.Position Is Nothing OrElse _GPSDevice_Datenspeicher.SatellitesInView <= 0 Then
            GPS_receive = False
          Else
            GPS_receive = True
          End If
        End If

        If GPS_receive Then
          ' The index goes up after each use and wraps from 6 to 0. After activation the frames
          ' run 1,2,3,4,5,0,1…, and after losing reception they restart at 0. The image list
          ' therefore needs at least six images.
          Me.cmdGPS_Position.ImageVgaDefault = ImageListGPS64.Images(_GPS_Animation_ImageIndex)
          Me.cmdGPS_Position.Visible = True
          _GPS_Animation_ImageIndex = _GPS_Animation_ImageIndex + 1
          If _GPS_Animation_ImageIndex = 6 Then _GPS_Animation_ImageIndex = 0
        Else
          Me.cmdGPS_Position.Visible = False
          _GPS_Animation_ImageIndex = 0
        End If
      Catch ex As Exception
      End Try
    End If

    Me.tmrGeo8_Austausch.Enabled = True
  End Sub


#End Region

#Region " Projektverwaltung "

  ''' <summary>
  ''' A double click opens a project only when a row is active and a project name is selected.
  ''' </summary>
  Private Sub GridProjekte_DoubleClick(sender As Object, e As System.EventArgs) Handles GridProjekte.DoubleClick
    If GridProjekte.ActiveRowIndex >= 0 AndAlso Me.gewähltes_Projekt <> "" Then
      cmdProjekt_öffnen_Click(Me.cmdProjekt_öffnen, New System.EventArgs)
    End If
  End Sub

  ''' <summary>
  ''' RowIndex counts from zero, so the third of ten rows shows "3 von 10" in portrait and "Projekt
  ''' 3 von 10" in landscape; with no selection the header shows "10 Projekte". In multi-delete mode
  ''' delete and info stay available, but open and rename do not.
  ''' </summary>
  Private Sub GridProjekte_SelectionChanged(sender As Object, e As System.EventArgs) Handles GridProjekte.SelectionChanged
    Dim zelleSelektiert As Boolean = False

    If Not GridProjekte.SelectedCell Is Nothing AndAlso GridProjekte.ActiveRowIndex >= 0 Then
      If ist_Hochformat_Bildschirm() Then
        Me.HeaderTitel2.Label = GridProjekte.SelectedCell.RowIndex + 1 & " von " & GridProjekte.Rows.Count
      Else
        Me.HeaderTitel2.Label = "Projekt " & GridProjekte.SelectedCell.RowIndex + 1 & " von " & GridProjekte.Rows.Count
      End If
      zelleSelektiert = True
    Else
      Me.HeaderTitel2.Label = GridProjekte.Rows.Count & " Projekte"
    End If

    Me.cmdProjekt_löschen.Enabled = zelleSelektiert
    Me.cmdProjekt_öffnen.Enabled = zelleSelektiert AndAlso Not _GridBerechnungsdateien_Multi_Löschmodus_aktiv
    Me.cmdProjekt_umbenennen.Enabled = zelleSelektiert AndAlso Not _GridBerechnungsdateien_Multi_Löschmodus_aktiv
    Me.cmdProjekt_Info.Enabled = zelleSelektiert

    DetailView1.Refresh()
  End Sub

  ''' <summary>
  ''' Asks again until the name passes the file-name check, and each rejected input becomes the next
  ''' default.
  ''' </summary>
  Private Sub cmdProjekt_neu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProjekt_neu.Click
    Dim Projektname_neu As String
    Dim Projektname_Vorgabe As String = Globale_Objekte.Startprojektname
    Dim Projekt_Vorhanden_Index As Integer
    Dim i As Integer

    Do
      Projektname_neu = Funktionen.Inputbox("neues Projekt anlegen", True, Projektname_Vorgabe, "Projektname:", False, Nothing, 0, False)

      ' The cut is case-insensitive and happens at the first ".db": "Alt.db.Neu.db" gives "Alt".
      If Projektname_neu.ToLower.Trim.EndsWith(".db") Then Projektname_neu = Projektname_neu.Substring(0, Projektname_neu.ToLower.IndexOf(".db"))

      If Global.NorbeTia.Basis.Funktionen.ist_gültiger_Dateiname(Projektname_neu) Then Exit Do

      Messagebox_mit_Standardbuttons_anzeigen("Der Projektname enthält ungültige Zeichen - bitte korrigieren!",
                                              MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
      Application.DoEvents()
      Projektname_Vorgabe = Projektname_neu
    Loop

    ' An empty name changes nothing and only puts focus back on the grid.
    If Projektname_neu <> "" Then
      Projekt_Vorhanden_Index = -1
      ' For an existing project, choice 0 ("Öffnen") selects that row and opens it; any other
      ' choice just puts focus back on the grid.
      If Projekt_vorhanden_Prüfung(Projektname_neu, Projekt_Vorhanden_Index) Then
        i = Messagebox_mit_Auswahlliste_anzeigen("Das Projekt '" & Projektname_neu & "' ist bereits vorhanden!", 0, {"Öffnen", "Abbrechen"}, 1)
        If i = 0 Then
          Me.GridProjekte.ActivateCell(Projekt_Vorhanden_Index, 0)
          cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New System.EventArgs)
          Exit Sub
        Else
          Me.GridProjekte.Focus()
          Exit Sub
        End If
      Else
        ' A new name becomes a "neu" row that is opened at once; no database file is created here.
        neues_Projekt_in_Grid_eintragen(Projektname_neu)
        Me.cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New System.EventArgs)
      End If
    Else
      Me.GridProjekte.Focus()
    End If
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Compares the name column without regard to case or surrounding spaces, and skips "neu" rows so
  ''' a placeholder never counts as existing. On a match it returns the first matching row index
  ''' through FundIndex; otherwise FundIndex is left unchanged.
  ''' </summary>
  Private Function Projekt_vorhanden_Prüfung(ByVal Projektname_neu As String, Optional ByRef FundIndex As Integer = -1) As Boolean
    Dim intLoop As Integer
    For intLoop = 0 To GridProjekte.Rows.Count - 1
      If GridProjekte.Rows(intLoop).StringData(1).ToLower.Trim = Projektname_neu.ToLower.Trim AndAlso
         GridProjekte.Rows(intLoop).StringData(2) <> "neu" Then
        FundIndex = intLoop
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Keeps at most one placeholder: an existing "neu" row is renamed instead of adding a second
  ''' one. Otherwise a row ("false", name, "neu") is appended at the end.
  ''' </summary>
  Private Sub neues_Projekt_in_Grid_eintragen(ByVal Projektname_neu As String)
    'Prüfen ob Eintrag mit 'neu' vorhanden ist
    Dim RowIndex As Integer = -1
    Dim i As Integer
    For i = 0 To Me.GridProjekte.Rows.Count - 1
      If Me.GridProjekte.Rows(i).StringData(2) = "neu" Then
        'Projektname festlegen
        Me.GridProjekte.Rows(i).StringData(1) = Projektname_neu
        Me.GridProjekte.Refresh()
        RowIndex = i
        Exit For
      End If
    Next
    If RowIndex = -1 Then
      'Neuen Projektnamen eintragen
      Me.GridProjekte.Rows.Add(New Resco.Controls.SmartGrid.Row(New String() {"false", Projektname_neu, "neu"}))
      RowIndex = Me.GridProjekte.Rows.Count - 1
    End If
    ' Selects the row's first cell so the open that follows acts on this row.
    If RowIndex >= 0 Then
      Me.GridProjekte.ActivateCell(RowIndex, 0)
    End If
  End Sub

  ''' <summary>
  ''' Opening with no selected name shows an error and then sets focus the same way the tick does.
  ''' </summary>
  Private Sub cmdProjekt_öffnen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProjekt_öffnen.Click
    If gewähltes_Projekt = "" Then
      Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie ein Projekt aus oder geben einen Namen für ein neues Projekt an.",
                                              MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Error, CType(-1, MessageBoxDefaultButton))
      If _Arbeitsdateimodus Then
        cmbAuftragsnr_Dateiname.Focus()
      Else
        If Me.GridProjekte.Rows.Count > 0 Then
          Me.GridProjekte.Focus()
        Else
          Me.cmdProjekt_neu.Focus()
        End If
      End If
    Else
      'Prüfen ob die automatische Sicherung aktiviert ist und auf aktuelles Verzeichnis setzen
      If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Aktiv) = "1" Then
        ' Backup is checked only when the INI file enables it and the runtime override is unset or
        ' "1". A missing backup directory prompts the user: No cancels the open, and Yes sets the
        ' override to "0", so backup stays off for the session and the question is not asked
        ' again.
        If (Funktionen._Sicherung_Aktiv Is Nothing) OrElse (Funktionen._Sicherung_Aktiv = "1") Then
          Dim strSicherungsverzeichnis As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Sicherung_Verzeichnis)
          If Not Directory.Exists(strSicherungsverzeichnis) Then
            Dim eButtonClicked As MsgBoxResult
            eButtonClicked = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das eingestellte Sicherungsverzeichnis '" & strSicherungsverzeichnis &
                                                                                "' wurde nicht gefunden!" & System.Environment.NewLine &
                                                                                System.Environment.NewLine &
                                                                                "Bis zum nächsten Start von NorbeTia wird die Sicherung daher vorübergehend deaktiviert." &
                                                                                System.Environment.NewLine & System.Environment.NewLine &
                                                                                "Trotzdem starten?",
                                                                                MessageBoxButtons.YesNo,
                                                                                MessageBoxDefaultButton.Button2,
                                                                                MessageBoxIcon.Question,
                                                                                MessageBoxDefaultButton.Button2)
            If eButtonClicked <> MsgBoxResult.Yes Then
              Exit Sub
            End If
            'Neue Variable um den Aktivstatus nachträglich zu
            'überschreiben (ist in _Allgemein eingestellt)
            Funktionen._Sicherung_Aktiv = "0"
          End If
        End If
      End If
      Projekt_ausgewählt()
    End If
  End Sub

  ''' <summary>
  ''' Returns the selected row's name, or by default a full path with ".db" always appended, unlike
  ''' Gewähltes_Projekt_Dateiname. Returns an empty string when no row is validly selected, or after
  ''' showing a dialog if reading the row fails.
  ''' </summary>
  Private Function In_Grid_Gewähltes_Projekt(Optional ByVal vollständiger_Pfad As Boolean = True) As String
    If Not Me.GridProjekte.SelectedCell Is Nothing AndAlso
       (Me.GridProjekte.SelectedCell.RowIndex >= 0 And Me.GridProjekte.SelectedCell.RowIndex <= Me.GridProjekte.Rows.Count - 1) Then
      Dim Zeile As Resco.Controls.SmartGrid.Row = Me.GridProjekte.Rows(Me.GridProjekte.SelectedCell.RowIndex)

      Try
        If vollständiger_Pfad Then
          Return System.IO.Path.Combine(Globale_Objekte.DatenPfad, CType(Zeile.Item(1) & ".db", String))
        Else
          Return CType(Zeile.Item(1), String)
        End If
      Catch ex As Exception
        Fehlerdialog(ex, "Fehler bei der Ermittlung der selektierten Zeile!")
      End Try

    End If
    Return String.Empty
  End Function

  Private Sub cmdProjekt_Info_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProjekt_Info.Click
    ' Both values come from the same selection; an empty path means nothing is selected, and then
    ' only focus is reset.
    Dim Projektdatei As String = In_Grid_Gewähltes_Projekt(True)
    Dim Projektdatei_Kurzname As String = In_Grid_Gewähltes_Projekt(False)

    If Projektdatei <> "" Then
      Dim Gesamtspeicher, Freierspeicher As String
      Dim DateiGröße As FileInfo
      Dim Anzahl_Punkte, Anzahl_Meßstapel, Anzahl_Berechnungsvorgänge As Integer
      Dim Projekt_is_open As Boolean

      Try
        'Meßstapel, Berechnungen und Punkte zählen
        If Projektdatei_Kurzname.ToLower.Trim = Globale_Objekte.Projektname.ToLower.Trim Then
          'Derzeit geöffnetes Projekt
          Projekt_is_open = True
          ' For the open project (name matched without regard to case or spaces), counts come from
          ' the global database access object and the in-memory point list rather than the file.
          Anzahl_Meßstapel = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes.Count
          Anzahl_Berechnungsvorgänge = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungenAnzahl("")
          Anzahl_Punkte = Globale_Objekte.Punkte.Count

        Else
          'Nicht geöffnetes Projekt
          Using Projektdatenbank As New SQLite.SQLiteConnection("Data Source=" & Projektdatei & ";Version=3;")
            ' A project that is not open is read through its own SQLite connection, which the
            ' Using block closes.
            Projektdatenbank.Open()

            'Meßstapel und Berechnungsvorgänge zählen
            Using cmd As New SQLiteCommand("SELECT DISTINCT(DATEI) FROM BERECHNUNGEN", Projektdatenbank)

              Using reader = cmd.ExecuteReader

                ' Each distinct DATEI value counts as one Meßstapel. For each, a second query on
                ' the same connection, run while the outer reader is still open, reads that file's
                ' rows except those with TYP = Int32.MinValue.
                Do While reader.Read()
                  Anzahl_Meßstapel += 1

                  'Lesen der Berechnungsdateien für das Projekt
                  Using cmd_Berechnungsdatei As New SQLiteCommand("SELECT * FROM BERECHNUNGEN WHERE TYP != " _
                                                                  & Int32.MinValue & " AND DATEI = @Datei", Projektdatenbank)
                    cmd_Berechnungsdatei.Parameters.AddWithValue("@Datei", reader.GetString(0))
                    Using readerBerechnung = cmd_Berechnungsdatei.ExecuteReader()
                      'Prüfen ob Berechnung gelöscht ist und danach reinzählen (oder nicht)
                      Dim colIndex As Integer = readerBerechnung.GetOrdinal("GELOESCHT")

                      Do While readerBerechnung.Read()
                        ' A row is skipped only when GELOESCHT equals 1; if the column's ordinal
                        ' is not greater than zero, every row is counted.
                        If colIndex > 0 Then
                          If readerBerechnung.GetInt32(colIndex) <> 1 Then
                            Anzahl_Berechnungsvorgänge += 1
                          End If
                        Else
                          Anzahl_Berechnungsvorgänge += 1
                        End If
                      Loop

                    End Using
                  End Using

                Loop

                reader.Close()
              End Using

              'Punkte zählen
              Using cmd_Punkte As New SQLiteCommand("SELECT COUNT(*) FROM PUNKTE", Projektdatenbank)
                ' ExecuteScalar returns an Object that is implicitly converted to Integer here.
                Anzahl_Punkte = cmd_Punkte.ExecuteScalar
              End Using

            End Using

            Projektdatenbank.Close()

          End Using
        End If

      Catch ex As Exception
        ' Any read error shows a dialog and ends without the info message.
        Fehlerdialog(ex, "Fehler beim Lesen des Projekts!")
        Me.GridProjekte.Focus()
        Exit Sub
      End Try

      'Größen und Meldung
      If Projekt_is_open Then
        ' For the open project the size is read from Datenbank_Temporär_Pfad; total and free space
        ' are reported for the root of that file's drive.
        DateiGröße = New FileInfo(Globale_Objekte.Datenbank_Temporär_Pfad)
      Else
        DateiGröße = New FileInfo(Projektdatei)
      End If
      Gesamtspeicher = Global.NorbeTia.Basis.Funktionen.GetTotalSpace(DateiGröße.Directory.Root.Name)
      Freierspeicher = Global.NorbeTia.Basis.Funktionen.GetFreeSpace(DateiGröße.Directory.Root.Name)

      Messagebox_mit_Standardbuttons_anzeigen(Projektdatei_Kurzname.ToUpper & If(Projekt_is_open, " (aktuell geöffnet)", String.Empty) _
                                              & System.Environment.NewLine & System.Environment.NewLine _
                                              & "Punkte: " & Anzahl_Punkte & System.Environment.NewLine _
                                              & "Meßstapel: " & Anzahl_Meßstapel & System.Environment.NewLine _
                                              & "Berechnungen: " & Anzahl_Berechnungsvorgänge & System.Environment.NewLine _
                                              & System.Environment.NewLine _
                                              & "Größe: " & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(DateiGröße.Length) & System.Environment.NewLine _
                                              & "--------------------------------" & System.Environment.NewLine _
                                              & "Speicher: " & Gesamtspeicher & " / verfügbar: " & Freierspeicher,
                                              MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
    End If
    Me.GridProjekte.Focus()
  End Sub

  ''' <summary>
  ''' Entering the mode disables new, open and rename, relabels the close button "Abbrechen" and
  ''' resets every flag cell to "False". The first column is widened to 20 times the scale factor
  ''' (40 at factor 2) and set to width 0 when the mode ends.
  ''' </summary>
  Private Sub GridBerechnungsdateien_Multi_Löschmodus(Aktiv As Boolean)
    Me.cmdProjekt_neu.Enabled = Not Aktiv
    Me.cmdProjekt_öffnen.Enabled = Not Aktiv
    Me.cmdProjekt_umbenennen.Enabled = Not Aktiv
    Me.cmdSchließen.Text = If(Aktiv, "Abbrechen", "Schließen")

    If Aktiv Then
      Me.GridProjekte.SuspendLayout()
      Dim intLoop As Integer
      For intLoop = 0 To Me.GridProjekte.Rows.Count - 1
        Me.GridProjekte.Rows.Item(intLoop).StringData(0) = "False"
      Next
      Me.GridProjekte.ResumeLayout()
    End If

    Me.Column1.MinimumWidth = If(Aktiv, 20 * Globale_Objekte.Skalierungsfaktor_X, 0)
    Me.Column1.Width = If(Aktiv, 20 * Globale_Objekte.Skalierungsfaktor_X, 0)
    ' Stored last, so later SelectionChanged calls keep open and rename disabled while the mode is
    ' active.
    _GridBerechnungsdateien_Multi_Löschmodus_aktiv = Aktiv
  End Sub

#End Region

End Class
