' Sets the shared look of the Resco message box, switches the wait cursor, and answers the GEO8
' export exchange, which runs through request and response files. A caller first uses the
' ..._vorhanden functions to check that a request file exists and is no longer locked, then calls
' the matching ..._verarbeiten routine. The project-list step fills the shared
' _Geo8_Export_TreeDataset with projects and their measurement stacks (Messstapel) from a day
' range and writes it as the response. The project-data step reads a dataset of the same shape,
' with ticks, from the second request and exports every ticked item, writing the returned strings
' as the response. Both steps delete their request file when they finish.
Imports System.IO
Imports System.Data.SQLite

Partial Public NotInheritable Class Funktionen


#Region "Resco"
  ''' <summary>
  ''' Sets process-wide defaults on MessageBoxEx, so every later Resco message box uses them. The
  ''' button captions are German, Abort and Cancel share one caption, and No and None share another.
  ''' </summary>
  Public Shared Sub Initialisiere_Resco_Messagebox()
    'Default-Farben
    Resco.Controls.MessageBox.MessageBoxEx.Settings.Background = System.Drawing.Color.White
    Resco.Controls.MessageBox.MessageBoxEx.Settings.Foreground = System.Drawing.Color.Black
    Resco.Controls.MessageBox.MessageBoxEx.Settings.SelectedBackground = System.Drawing.Color.DarkOrange
    Resco.Controls.MessageBox.MessageBoxEx.Settings.SelectedForeground = System.Drawing.Color.Black
    Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleBackground = System.Drawing.Color.Gainsboro
    Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleForeground = System.Drawing.Color.Black
    Resco.Controls.MessageBox.MessageBoxEx.Settings.SelectedBackgroundGradient = New Resco.Drawing.GradientColor(System.Drawing.Color.NavajoWhite, System.Drawing.Color.FromArgb(250, 135, 0), Resco.Drawing.FillDirection.Vertical)
    Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleBackgroundGradient = New Resco.Drawing.GradientColor(System.Drawing.Color.FromArgb(255, 255, 255), System.Drawing.Color.FromArgb(210, 210, 210), Resco.Drawing.FillDirection.Vertical)

    Resco.Controls.MessageBox.MessageBoxEx.Settings.AutoDefaultButton = True
    Resco.Controls.MessageBox.MessageBoxEx.Settings.AutoDefaultResult = False

    Resco.Controls.MessageBox.MessageBoxEx.Settings.MultilineSpace = False

    'Default-Buttonlabels:
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.Abort) = "Abbrechen"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.Cancel) = "Abbrechen"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.Ignore) = "Ignorieren"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.No) = "Nein"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.None) = "Nein"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.OK) = "OK"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.Retry) = "Wiederholen"
    Resco.Controls.MessageBox.MessageBoxEx.DefaultButtonLabels(System.Windows.Forms.DialogResult.Yes) = "Ja"

    ' Width weight starts at 90 and is raised to 98 on portrait screens.
    Resco.Controls.MessageBox.MessageBoxEx.Settings.WidthWeight = 90

    If ist_Hochformat_Bildschirm() Then
      Resco.Controls.MessageBox.MessageBoxEx.Settings.WidthWeight = 98
    End If

    ' Only applies when font scaling is on. The text font gets a fixed base size, 13 in landscape
    ' or 10 in portrait, times Skalierungsfaktor_Y; for example 13 * 1.5 gives 19.5. The family is
    ' Font_x86 unless that is empty, in which case the current family is kept.
    If Globale_Objekte.Font_Scaling Then
      Dim Font_Size As Double = 13
      If Funktionen.ist_Hochformat_Bildschirm() = True Then
        Font_Size = 10
      End If
      Resco.Controls.MessageBox.MessageBoxEx.Settings.TextFont = New Font(If(Globale_Objekte.Font_x86 = String.Empty, Resco.Controls.MessageBox.MessageBoxEx.Settings.TextFont.Name, Globale_Objekte.Font_x86), CType((Font_Size * Globale_Objekte.Skalierungsfaktor_Y), Single), Resco.Controls.MessageBox.MessageBoxEx.Settings.TextFont.Style)
      ' Unlike the text size, the title size is taken from the current title font and multiplied,
      ' so each further call scales it again.
      Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont = New Font(If(Globale_Objekte.Font_x86 = String.Empty, Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont.Name, Globale_Objekte.Font_x86), CType((Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont.Size * Globale_Objekte.Skalierungsfaktor_Y), Single), Resco.Controls.MessageBox.MessageBoxEx.Settings.TitleFont.Style)
    End If
  End Sub
#End Region

#Region "Cursor"
  ''' <summary>
  ''' Changes the cursor only where Softlock reports wait-cursor support; elsewhere this call and
  ''' Cursor_Default do nothing.
  ''' </summary>
  Public Shared Sub Cursor_Waitcursor()
    If Softlock.Geräteinformationen.unterstützt_WaitCursor Then
      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
    End If
  End Sub

  Public Shared Sub Cursor_Default()
    If Softlock.Geräteinformationen.unterstützt_WaitCursor Then
      System.Windows.Forms.Cursor.Current = Cursors.Default
    End If
  End Sub
#End Region

#Region "Datenaustausch - GEO8 Export"
  'Dateiname des GEO8 - Requests (Projektliste) -> Projekte nach Zeitraum für die Auswahl anbieten
  'Dateiname des GEO8 - Request2 (Projektdaten) -> Projekte nach Auswahl im XML-Format exportieren (Mstp, Punkte, Etc.)
  'Dateiname der GEO8 - Response

  Public Shared Function Datenaustausch_Geo8_Export_Request_Projektliste_vorhanden() As Boolean
    ' A request counts as present only if the file exists and FileInUse reports it free, so a file
    ' still being written is ignored until a later check.
    If Not File.Exists(_Dateiname_Request) OrElse Global.NorbeTia.Basis.Funktionen.FileInUse(_Dateiname_Request) Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Same check as above, for the second request file (project data).
  ''' </summary>
  Public Shared Function Datenaustausch_Geo8_Export_Request2_Projektdaten_vorhanden() As Boolean
    If Not File.Exists(_Dateiname_Request_2) OrElse Global.NorbeTia.Basis.Funktionen.FileInUse(_Dateiname_Request_2) Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Answers the project-list request: it reads the day range from the request, builds the project
  ''' tree and writes it into the response file.
  ''' </summary>
  Public Shared Sub Datenaustausch_Geo8_Export_Request_Projektliste_verarbeiten(ByVal ParentForm As Form, Optional ByVal ctrlProgress As ctrlBitteWarten = Nothing)
    ' Records whether the progress control is owned here. Only an owned control is stopped and
    ' disposed at the end; a control passed in by the caller is left running.
    Dim My_ctrlProgress_created As Boolean = False
    If ctrlProgress Is Nothing Then
      My_ctrlProgress_created = True
      ctrlProgress = New ctrlBitteWarten
      ctrlProgress.Starten(ParentForm, 1, "exportiere Daten", "Bitte warten...", False, False)
      ctrlProgress.Start_Marquee(False)
    End If
    ctrlProgress.itmInfotext.Label = "ermittle Projekte im Zeitraum"
    System.Windows.Forms.Application.DoEvents()
    ' Pauses one second with the UI pumped before and after, then waits through
    ' FileInUse_WaitForUnlock (limits 60000 and 500) for the request file to be released.
    System.Threading.Thread.Sleep(1000)
    System.Windows.Forms.Application.DoEvents()
    Global.NorbeTia.Basis.Funktionen.FileInUse_WaitForUnlock(_Dateiname_Request, 60000, 500)
    Try
      Dim Anfrage_Schritt1 As XML_Austausch_Geo8_Schritt1 = Global.NorbeTia.Basis.Funktionen.DeSerialisiereObjekt_XML(GetType(XML_Austausch_Geo8_Schritt1), _Dateiname_Request, True, Nothing)
      System.Windows.Forms.Application.DoEvents()
      If Anfrage_Schritt1 IsNot Nothing Then
        ' A version mismatch only warns, and the export still goes ahead. The message names the
        ' side to update: NorbeTia if the request's version is higher, otherwise GEO8.
        If Anfrage_Schritt1.Schnittstellen_Version <> Geo8_Export_Schnittstellenversion Then
          'Schnittstellenversionen stimmen nicht überein!
          Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Die Schnittstellenversionen stimmen nicht überein!" & Environment.NewLine & Environment.NewLine & _
                                                         "Bitte " & If(Anfrage_Schritt1.Schnittstellen_Version > Geo8_Export_Schnittstellenversion, "NorbeTia", "GEO8") & " updaten, um eine fehlerfreie und vollständige Übertragung zu gewährleisten.", _
                                                         MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
        System.Windows.Forms.Application.DoEvents()
        ' Rebuilds _Geo8_Export_TreeDataset for the requested number of days and writes the whole
        ' dataset as XML into the response file.
        Export_bearbeitete_Projekte_ermitteln(Anfrage_Schritt1.Anzahl_Tage)
        System.Windows.Forms.Application.DoEvents()
        _Geo8_Export_TreeDataset.WriteXml(_Dateiname_Response)
        System.Windows.Forms.Application.DoEvents()
      End If
      ' The request is deleted even when deserialization returned Nothing, so the same request is
      ' not handled twice, and a failed delete is ignored. An exception earlier skips the delete
      ' and shows an error dialog instead.
      Try
        File.Delete(_Dateiname_Request)
      Catch ex As Exception

      End Try
    Catch ex As Exception
      Funktionen.Fehlerdialog(ex, "Fehler bei der Verarbeitung der GEO8 - Anfrage!")
    End Try

    If My_ctrlProgress_created Then
      ctrlProgress.Stoppen()
      ctrlProgress.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Answers the project-data request. The request file holds the project tree with a tick flag in
  ''' column 0 of each row, and every ticked project and stack is exported.
  ''' </summary>
  Public Shared Sub Datenaustausch_Geo8_Export_Request2_Projektdaten_verarbeiten(ByVal ParentForm As Form, Optional ByVal ctrlProgress As ctrlBitteWarten = Nothing)
    Dim My_ctrlProgress_created As Boolean = False
    If ctrlProgress Is Nothing Then
      My_ctrlProgress_created = True
      ctrlProgress = New ctrlBitteWarten
      ctrlProgress.Starten(ParentForm, 1, "exportiere Daten", "Bitte warten...", False, False)
      ctrlProgress.Start_Marquee(False)
    End If
    ctrlProgress.itmInfotext.Label = "exportiere XML-Daten..."
    System.Windows.Forms.Application.DoEvents()

    Datum_aktualisieren_ImEx()
    System.Threading.Thread.Sleep(1000)
    System.Windows.Forms.Application.DoEvents()
    Global.NorbeTia.Basis.Funktionen.FileInUse_WaitForUnlock(_Dateiname_Request_2, 60000, 500)
    Try
      System.Windows.Forms.Application.DoEvents()
      ' The dataset is prepared through Export_Projekt_Dataset_initialisieren before ReadXml, so
      ' the request's rows are read into it rather than added to rows left from the list step.
      Export_Projekt_Dataset_initialisieren()
      System.Windows.Forms.Application.DoEvents()
      _Geo8_Export_TreeDataset.ReadXml(_Dateiname_Request_2)
      System.Windows.Forms.Application.DoEvents()

      Dim ProjektMessstapelListe As List(Of String) = New List(Of String)
      Dim ZaehlerProjekte As Integer = 0
      Dim ZaehlerProjektMessstapel As Integer = 0

      ' This first pass only counts ticked projects (table 0) and their ticked child rows (stacks)
      ' to size the progress bar.
      For i As Integer = 0 To _Geo8_Export_TreeDataset.Tables(0).Rows.Count - 1
        If _Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(0) = True Then
          ZaehlerProjekte += 1
        End If
        If _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1").Length > 0 Then
          For j As Integer = 0 To _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1").Length - 1
            If _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1")(j).ItemArray(0) = True Then
              ZaehlerProjektMessstapel += 1
            End If
          Next j
        End If
      Next i
      System.Windows.Forms.Application.DoEvents()

      ' With more than one item, the marquee becomes a stepped bar with one step per export; one
      ' ticked project with two ticked stacks gives 3 steps. With a single item, the marquee
      ' stays.
      If ZaehlerProjekte + ZaehlerProjektMessstapel > 1 Then
        ctrlProgress.Stop_Marquee()
        ctrlProgress.Starten(ParentForm, ZaehlerProjekte + ZaehlerProjektMessstapel, ctrlProgress.itmTitel.Label, ctrlProgress.itmInfotext.Label, False, False)
      End If

      System.Windows.Forms.Application.DoEvents()

      For i As Integer = 0 To _Geo8_Export_TreeDataset.Tables(0).Rows.Count - 1
        If _Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(0) = True Then
          ctrlProgress.itmInfotext.Label = "exportiere Punkte (" & _Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(2) & ")"
          System.Windows.Forms.Application.DoEvents()
          ' Column 2 holds the project name. Each export call returns a string, which is collected
          ' for the response.
          ProjektMessstapelListe.Add(Datenaustausch.Geo8.Export_Projekt_Punktdaten_über_XML(CStr(_Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(2)), ""))
          ctrlProgress.PerformStep(1)
        End If
        If _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1").Length > 0 Then
          ' True only for the first ticked stack of each project, because it is reset for every
          ' project.
          Dim Projekt_erster_Messstapel As Boolean = True
          For j As Integer = 0 To _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1").Length - 1
            If _Geo8_Export_TreeDataset.Tables(0).Rows(i).GetChildRows("REL_LEVEL0_LEVEL1")(j).ItemArray(0) = True Then
              ctrlProgress.itmInfotext.Label = "exportiere .M" & (j + 1).ToString("00") & " (" & _Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(2) & ")"
              System.Windows.Forms.Application.DoEvents()
              ' The stack number passed is the position j+1 among the project's child rows. With
              ' children M01 to M03 and only the second ticked, "2" is exported with the
              ' first-stack flag set.
              ProjektMessstapelListe.Add(Datenaustausch.Geo8.Export_Meßstapel_über_XML(CStr(_Geo8_Export_TreeDataset.Tables(0).Rows(i).ItemArray(2)), (j + 1).ToString(), "", Projekt_erster_Messstapel, True))
              ctrlProgress.PerformStep(1)
              Projekt_erster_Messstapel = False
            End If
          Next j
        End If
      Next i


      ' A control passed in by the caller goes back to marquee mode during serialization; an owned
      ' control is stopped right afterwards.
      If Not My_ctrlProgress_created Then
        ctrlProgress.Start_Marquee(True)
      End If
      ' The response is the list of returned strings in export order: for each project, its point
      ' data first, then its ticked stacks.
      Global.NorbeTia.Basis.Funktionen.SerialisiereObjekt_XML(ProjektMessstapelListe, _Dateiname_Response, Nothing)
      Try
        File.Delete(_Dateiname_Request_2)
      Catch ex As Exception

      End Try
    Catch ex As Exception
      Funktionen.Fehlerdialog(ex, "Fehler bei der Verarbeitung der GEO8 - Anfrage!")
    End Try

    If My_ctrlProgress_created Then
      ctrlProgress.Stoppen()
      ctrlProgress.Dispose()
    End If
  End Sub

  ''' <summary>
  ''' Fills PROJEKTE with rows (ticked, id, name) and MESSSTAPEL with rows (ticked, number, project
  ''' id, label, latest date, description, transfer date). The open project gets id 0 and every
  ''' other project gets i+1 from its position in the filtered file list. A stack is ticked when its
  ''' latest date is on or after today minus seit_n_Tagen.
  ''' </summary>
  Private Shared Sub Export_bearbeitete_Projekte_ermitteln(ByVal seit_n_Tagen As Integer)
    Dim Projekte As List(Of String) = New List(Of String)
    ' Formatting the date and converting it back drops the time, so heute is today at midnight and
    ' the cutoff falls on a whole day.
    Dim heute As Date = Now.ToString("dd.MM.yyyy")

    Export_Projekt_Dataset_initialisieren()

    'Das aktuell offene Projekt aufnehmen!
    If Globale_Objekte.Projektname <> "" AndAlso Globale_Objekte.SQL_Datenbank.SQL_Connection IsNot Nothing AndAlso Globale_Objekte.SQL_Datenbank.SQL_Connection.State = ConnectionState.Open Then
      ' The open project is added only when a project name is set and its connection is open. It
      ' is then listed and ticked regardless of the day range.
      _Geo8_Export_TreeDataset.Tables("PROJEKTE").Rows.Add(True, 0, Globale_Objekte.Projektname)

      Dim Berechnungsdatei_Indizes As List(Of String) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes()
      For i As Integer = 0 To Berechnungsdatei_Indizes.Count - 1
        ' Index entries without calculations are skipped, but the stack number still comes from
        ' the index position, so the numbers can have gaps such as M01 and M03.
        If Globale_Objekte.SQL_Datenbankzugriff.getBerechnungenAnzahl(Berechnungsdatei_Indizes(i)) <> 0 Then
          Dim Berechnungsdatei_Datum As Date = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdatei_jüngstes_Datum(Berechnungsdatei_Indizes(i))
          Dim Berechnungsdatei_Name As String = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiname(Berechnungsdatei_Indizes(i))
          Dim Berechnungsdatei_Uebertragungsdatum As Date = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdatei_Übertragungsdatum(Berechnungsdatei_Indizes(i))

          ' Cutoff example: with today being the 10th and seit_n_Tagen being 3, the cutoff is the
          ' 7th. A stack last calculated on the 8th gives 1 and is ticked; one from the 5th gives
          ' a negative value and is listed unticked.
          _Geo8_Export_TreeDataset.Tables("MESSSTAPEL").Rows.Add( _
                                                                  DateDiff(DateInterval.Day, heute.AddDays(-1 * seit_n_Tagen), Berechnungsdatei_Datum) >= 0, _
                                                                  i + 1, _
                                                                  0, _
                                                                  "M" & (i + 1).ToString().PadLeft(2, "0"c), _
                                                                  Berechnungsdatei_Datum.ToString("dd.MM.yyyy HH:mm"), _
                                                                  Berechnungsdatei_Name, _
                                                                  Berechnungsdatei_Uebertragungsdatum)
        End If
      Next i
    End If

    Dim tmp_Projekt As String
    Dim tmp_ProjektMessstapel As List(Of String)
    Dim tmp_ProjektMessstapelZeit As List(Of Date)
    Dim tmp_ProjektMessstapelBezeichnung As List(Of String)
    Dim tmp_ProjektMessstapelUebertragungsZeit As List(Of Date)


    ' Other projects are the .db files in DatenPfad, ordered by CompareFileInfo. Temporary files
    ' and the open project's own file, which was already added above, are skipped.
    Dim fioProjektverzeichnis As String() = Directory.GetFiles(Globale_Objekte.DatenPfad, "*.db")
    Dim fioliste As List(Of FileInfo) = New List(Of FileInfo)
    For fioi As Integer = 0 To fioProjektverzeichnis.Length - 1
      fioliste.Add(New FileInfo(fioProjektverzeichnis(fioi)))
    Next fioi
    fioliste.Sort(AddressOf Funktionen.CompareFileInfo)
    For fioi As Integer = 0 To fioliste.Count - 1
      If Not fioliste(fioi).Name.EndsWith(Globale_Objekte.TempDateiendung) AndAlso Not fioliste(fioi).Name = Globale_Objekte.Projektname & ".db" Then
        Dim fileDate As Date = fioliste(fioi).LastWriteTime.ToString("dd.MM.yyyy")
        ' Files are preselected by the date of their last write, using the same cutoff. The name
        ' without its three-character ".db" ending becomes the project name.
        If DateDiff(DateInterval.Day, heute.AddDays(-1 * seit_n_Tagen), fileDate) >= 0 Then
          Projekte.Add(fioliste(fioi).Name.Substring(0, fioliste(fioi).Name.Length - 3))
        End If
      End If
    Next fioi

    If Projekte.Count > 0 Then
      For i As Integer = 0 To Projekte.Count - 1

        ' Four parallel lists per project, all indexed alike: stack file, latest date, description
        ' and transfer date. Every path below that keeps a stack adds exactly one entry to each
        ' list.
        tmp_ProjektMessstapel = New List(Of String)
        tmp_ProjektMessstapelZeit = New List(Of Date)
        tmp_ProjektMessstapelBezeichnung = New List(Of String)
        tmp_ProjektMessstapelUebertragungsZeit = New List(Of Date)

        tmp_Projekt = Path.Combine(Globale_Objekte.DatenPfad, Projekte(i) & ".db")

        Try
          Dim finfo As FileInfo = New FileInfo(tmp_Projekt)
          ' Empty files are never opened; they collect no stacks and so get no row.
          If finfo.Length > 0 Then
            Dim SQLCon As SQLiteConnection = New SQLiteConnection("Data Source=" & tmp_Projekt & ";Version=3;")
            Try
              ' Failures while opening or querying are only written to the error log, never shown.
              ' The connection is disposed in Finally whatever happens.
              SQLCon.Open()
              Try
                ' DATEI values are sorted by casting them to integers, so 10 comes after 9 rather
                ' than after 1.
                Using SQLCmd_BerechnungenGueltigeDateien As New SQLiteCommand("SELECT DISTINCT(DATEI) FROM BERECHNUNGEN ORDER BY CAST(DATEI AS INTEGER)", SQLCon)
                  Using rdmb As SQLiteDataReader = SQLCmd_BerechnungenGueltigeDateien.ExecuteReader()
                    While rdmb.Read
                      Dim Anzahl_gueltige_Berechnungen As Integer = -1
                      ' Counts the rows of this file whose GELOESCHT is not 1. The column is
                      ' lower-cased and compared with the lower-cased, trimmed DATEI value.
                      Using SQLCmd_BerechnungenGueltig As New SQLiteCommand("SELECT * FROM BERECHNUNGEN WHERE LOWER(DATEI) = @DATEI", SQLCon)
                        SQLCmd_BerechnungenGueltig.Parameters.AddWithValue("@DATEI", rdmb.GetString(0).ToLower.Trim)
                        Try
                          Using rdmbX As SQLiteDataReader = SQLCmd_BerechnungenGueltig.ExecuteReader()
                            Dim nIndex_BerechnungGeloescht As Integer = rdmbX.GetOrdinal("GELOESCHT")
                            While rdmbX.Read
                              If nIndex_BerechnungGeloescht > 0 Then
                                If rdmbX.GetInt32(nIndex_BerechnungGeloescht) <> 1 Then
                                  Anzahl_gueltige_Berechnungen += 1
                                End If
                              Else
                                Anzahl_gueltige_Berechnungen += 1
                              End If
                            End While
                          End Using
                        Catch ex As Exception
                          Fehler_Log_Datei_schreiben(ex, "", False)
                        End Try
                      End Using
                      If Anzahl_gueltige_Berechnungen > 0 Then
                        tmp_ProjektMessstapel.Add(rdmb.GetString(0))

                        Using SQLCmdDatum As New SQLiteCommand("SELECT MAX(DATUM) FROM BERECHNUNGEN WHERE LOWER(DATEI) = @DATEI", SQLCon)
                          SQLCmdDatum.Parameters.AddWithValue("@DATEI", rdmb.GetString(0).ToLower.Trim)
                          Dim tmpDate As Date
                          Try
                            ' If the latest DATUM cannot be converted to a date, the stack name
                            ' just added is removed and the loop moves to the next file, so no
                            ' list gets an entry for that file.
                            tmpDate = CDate(SQLCmdDatum.ExecuteScalar)
                            tmp_ProjektMessstapelZeit.Add(tmpDate)
                          Catch ex As Exception
                            Fehler_Log_Datei_schreiben(ex, "", False)
                            tmp_ProjektMessstapel.RemoveAt(tmp_ProjektMessstapel.Count - 1)
                            Continue While
                          End Try
                        End Using

                        Dim tmpBez As String = String.Empty
                        ' The description comes from the file's row with TYP = Integer.MinValue. A
                        ' failed read or conversion falls into the catch, which adds an empty
                        ' string so the lists stay aligned.
                        Using SQLCmdDatum As New SQLiteCommand("SELECT BEMERKUNG FROM BERECHNUNGEN WHERE TYP = " & Integer.MinValue & " AND LOWER(DATEI) = @DATEI", SQLCon)
                          SQLCmdDatum.Parameters.AddWithValue("@DATEI", rdmb.GetString(0).ToLower.Trim)
                          Try
                            tmpBez = CStr(SQLCmdDatum.ExecuteScalar)
                            tmp_ProjektMessstapelBezeichnung.Add(tmpBez)
                          Catch ex As Exception
                            Fehler_Log_Datei_schreiben(ex, "", False)
                            tmp_ProjektMessstapelBezeichnung.Add(String.Empty)
                          End Try
                        End Using

                        'Übertragungsdatum bei den Berechnungen ermitteln:
                        Try
                          Using SQLCmdSpaltenanzahl_Ueberprufen As New SQLiteCommand("SELECT COUNT(*) AS CNTREC FROM pragma_table_info('BERECHNUNGEN') WHERE name='UEBERTRAGUNGSDATUM'", SQLCon)
                            If SQLCmdSpaltenanzahl_Ueberprufen.ExecuteScalar() > 0 Then

                              Using SQLCmdUebertragungsdatum As New SQLiteCommand("SELECT UEBERTRAGUNGSDATUM FROM BERECHNUNGEN WHERE TYP = " & Integer.MinValue & " AND LOWER(DATEI) = @DATEI", SQLCon)
                                SQLCmdUebertragungsdatum.Parameters.AddWithValue("@DATEI", rdmb.GetString(0).ToLower.Trim)
                                Dim tmpDateObj As Object = SQLCmdUebertragungsdatum.ExecuteScalar()
                                If Not IsDBNull(tmpDateObj) Then
                                  ' The transfer date is stored as text and parsed with
                                  ' DateFromString.
                                  tmp_ProjektMessstapelUebertragungsZeit.Add(Global.NorbeTia.Basis.Funktionen.DateFromString(CStr(tmpDateObj)))
                                Else
                                  tmp_ProjektMessstapelUebertragungsZeit.Add(Nothing)
                                End If
                              End Using
                            Else
                              tmp_ProjektMessstapelUebertragungsZeit.Add(Nothing)
                            End If
                          End Using
                        Catch ex As Exception
                          Fehler_Log_Datei_schreiben(ex, "", False)
                          tmp_ProjektMessstapelUebertragungsZeit.Add(Nothing)
                        End Try
                      End If
                    End While
                  End Using
                End Using
              Catch ex As Exception
                Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung der letzten Bearbeitung des Projektes '" & tmp_Projekt & "'!", False)
              End Try
            Finally
              SQLCon.Dispose()
            End Try
          End If
        Catch ex As Exception
          Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung der letzten Bearbeitung des Projektes '" & tmp_Projekt & "' (Datenbank konnte nicht geöffnet werden)!", False)
        End Try

        ' Only projects with at least one kept stack get a row, so project ids can skip numbers.
        ' Each stack row points to its project through the third value, i+1.
        If tmp_ProjektMessstapel.Count > 0 Then

          _Geo8_Export_TreeDataset.Tables("PROJEKTE").Rows.Add(True, i + 1, Projekte(i))
          For j As Integer = 0 To tmp_ProjektMessstapel.Count - 1
            ' Stacks here are numbered by their position among the kept files, not by their DATEI
            ' value, and use the same day cutoff for the tick. The project row itself is always
            ' ticked.
            _Geo8_Export_TreeDataset.Tables("MESSSTAPEL").Rows.Add(DateDiff(DateInterval.Day, heute.AddDays(-1 * seit_n_Tagen), tmp_ProjektMessstapelZeit(j)) >= 0, j + 1, i + 1, "M" & (j + 1).ToString().PadLeft(2, "0"c), tmp_ProjektMessstapelZeit(j).ToString("dd.MM.yyyy HH:mm"), tmp_ProjektMessstapelBezeichnung(j), tmp_ProjektMessstapelUebertragungsZeit(j))
          Next j
        End If
      Next i
    End If
  End Sub

#End Region

End Class
