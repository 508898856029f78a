' Runs the main form's start-up, keyboard control and shutdown. On load it shows a splash screen
' with progress, builds the two main menu pages to suit the display orientation, preloads images
' and subordinate forms, then opens the project dialog and optionally a start project. The key
' handlers normalise hardware keys through Tastaturbelegung.Bereinige_Keycode and send them, like
' letter shortcuts, to the same click handlers the buttons use; they also move through the project
' grid. Closing asks for confirmation and writes back or discards the temporary database file, and
' Closed then releases GPS, total station driver and antenna in turn. The flags
' Beenden_ohne_Nachfrage and Beenden_Änderungen_Verwerfen steer Closing, and exchange checks are
' switched off while a modal graphic or shutdown runs.
Imports Berechnung
Imports Resco.Controls.SmartGrid
Imports System.Data.SQLite
Imports Microsoft.Win32
Imports MideVo_Controls
Imports Vermarkungsmethoden
Imports System.ComponentModel
Imports GEO_mobile.Funktionen

Partial Public Class frmMain
    Inherits MideVo_Controls.Form

#Region "Variablen"
#End Region

#Region "Lebenszyklusbehandlung"
    ''' <summary>
    ''' Runs only after Closing has accepted the exit. The menu is disabled and the wait cursor
    ''' shown first, so no menu input arrives during the slow disconnects; DoEvents lets the cursor
    ''' repaint before each blocking call. Each device shutdown has its own Try, so a failing driver
    ''' does not skip the steps after it. The outer Catch reports any other error through
    ''' Fehlerdialog.
    ''' </summary>
    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            CtrlMenü1.Enabled = False
            Cursor_Waitcursor()
            Application.DoEvents()
            'Schnittstelle trennen
            GPS_intern_deinitialisieren(True)
            'Schnittstellenmanager
            If Tachymetertreiber IsNot Nothing Then
                Try
                    Cursor_Waitcursor()
                    Application.DoEvents()
                    ' An exception from closing the interface manager is swallowed, and the driver
                    ' reference is cleared either way.
                    Tachymetertreiber.SchnittstellenManager_schließen()
                Catch ex As Exception
                    'Fehler tritt v.a bei einem Update auf
                End Try
                Tachymetertreiber = Nothing
            End If

            If GPS_Antenne IsNot Nothing Then
                Try
                    GPS_Antenne.ParentForm = Me
                    If GPS_Antenne.Echtzeitkorrekturen_verbunden Then
                        ' The correction link is separated here only when it is connected and the
                        ' antenna is of this exact type. This happens before the antenna itself is
                        ' disconnected.
                        If TypeOf GPS_Antenne Is Global.NorbeTia.GPS.GPS_Alrinor_GG02_03 Then
                            Cursor_Waitcursor()
                            Application.DoEvents()
                            GPS_Antenne.Echtzeitkorrekturen_trennen()
                        End If
                    End If
                    If GPS_Antenne.Antenne_verbunden = True Then
                        Cursor_Waitcursor()
                        Application.DoEvents()
                        GPS_Antenne.Antenne_trennen(False)
                    End If
                    ' Driver deinitialisation runs whether or not the antenna was connected. Any
                    ' exception in this block is ignored, and the reference is still set to
                    ' Nothing below.
                    GPS_Antenne.Treiber_Deinitialisieren()
                Catch ex As Exception
                    'Fehler bei Treiberproblem ignorieren
                End Try
                GPS_Antenne = Nothing
            End If
            Projektverwaltung_anzeigen(False)
            Cursor_Default()
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Schließen!")
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the exit goes ahead. Touch scrolling on the menu list is turned off while
    ''' the question is shown and is restored only on cancel. Beenden_ohne_Nachfrage skips the
    ''' question and counts as Ok.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim TouchScrolling_vorher As Boolean = CtrlMenü1.AdvancedList1.TouchScrolling
        CtrlMenü1.AdvancedList1.TouchScrolling = False
        Application.DoEvents()
        Dim result As MsgBoxResult
        If Beenden_ohne_Nachfrage Then
            result = MsgBoxResult.Ok
        Else
            ' Default button Button2 is Cancel for OKCancel, so an accidental Enter does not end
            ' the program.
            result = Messagebox_mit_Standardbuttons_anzeigen("NorbeTia beenden?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
        If result <> MsgBoxResult.Ok Then
            ' Both flags are reset on cancel, so the next close asks again and keeps changes
            ' instead of discarding them.
            Beenden_ohne_Nachfrage = False
            Beenden_Änderungen_Verwerfen = False
            CtrlMenü1.AdvancedList1.TouchScrolling = TouchScrolling_vorher
            e.Cancel = True
        Else
            ' Exchange checks are stopped before the database work and are not switched back on,
            ' because the form is closing.
            Geo8_Austausch_Überprüfungen_aktivieren(False)
            'sqlDatenbericht beenden
            If Globale_Objekte.SQL_Datenbank IsNot Nothing Then
                If Beenden_Änderungen_Verwerfen = False Then
                    ' The temporary file is deleted only when write-back reports success. On False
                    ' the file stays, so unsaved data is not thrown away. With
                    ' Beenden_Änderungen_Verwerfen the else branch deletes it without writing
                    ' back.
                    If Globale_Objekte.SQL_Datenbank.Temporärdatei_zurückspielen() Then
                        Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                    End If
                Else
                    Globale_Objekte.SQL_Datenbank.Temporärdatei_Löschen()
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Each key branch sets e.Handled so that events generated via TAG are not processed a second
    ''' time. The branches are separate Ifs, not one chain, so one key is tested against several of
    ''' them.
    ''' </summary>
    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' A key that normalises to TAB but is not the real Tab key is replaced by a synthesised
        ' Tab. A "+" prefix makes it Shift+Tab when Shift is held. The handler then exits so no
        ' other mapping sees it.
        If e.KeyCode <> Keys.Tab AndAlso Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_TAB Then
            'Normalerweise  keycode für tab 112, sonst das nummernblock Zeichen
            e.Handled = True 'verhindern, dass der TAB auch nochmal verarbeitet wird
            SendKeys(If(e.Shift, "+", "") & "{TAB}")
            Exit Sub
        End If
        'Im Hauptfenster
        'F4
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F4 AndAlso Not pnlProjektverwaltung.Visible Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
            ' F4 opens the graphic only outside project management, without preselecting the
            ' current GPS position.
            Grafik_aufrufen(False)
        End If
        'F6
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F6 AndAlso Not pnlProjektverwaltung.Visible Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
            ' F6 opens the telemetry menu, likewise only while project management is hidden.
            Zeige_TelemetrieTachymeter_Menü(Me, False, False)
        End If
        'F8 & F9 werden an das Ctrlmenü1  weitergeleitet
        If CtrlMenü1.Visible AndAlso CtrlMenü1.Focused Then
            ' F8 and F9 switch menu pages only while the main menu is visible and focused; the
            ' Boolean argument gives the direction.
            If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F8 Then
                e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
                CtrlMenü1.Menü_wechseln(False)
            ElseIf Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F9 Then
                e.Handled = True ' über TAG erzeugt
                CtrlMenü1.Menü_wechseln(True)
            End If
        End If
        'F10 bzw. GR-Taste
        If Tastaturbelegung.Bereinige_Keycode(e.KeyCode) = Tastaturbelegung.Taste_F10 Then 'GR-Taste und F10/ Enter/ 
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
            ' F10 acts on the first match in this order: save button, open-project button, then
            ' the selected main menu entry. A button counts only if it is both visible and
            ' enabled.
            If cmdSpeichern.Visible AndAlso cmdSpeichern.Enabled = True Then
                cmdSpeichern_Click(cmdSpeichern, New EventArgs)
            ElseIf cmdProjekt_öffnen.Visible AndAlso cmdProjekt_öffnen.Enabled = True Then
                cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New EventArgs)
            ElseIf CtrlMenü1.Visible Then 'Hauptmenü ist sichtbar, Bedienung über die Tastatur, -> Enter-Taste wertet die gewählte Funktion aus          ' Hauptmenüpunktauswahl auswerten
                CtrlMenü1_Menüpunkt_gewählt()
            End If
            'Projektverwaltung
            'Entfernen
        ElseIf e.KeyCode = Keys.Delete Then
            e.Handled = True 'über TAG erzeugte Events nicht doppelt ausführen 
            ' Delete and Insert are marked handled even when the matching project-management
            ' button is hidden and nothing happens.
            If cmdProjekt_löschen.Visible = True Then cmdProjekt_löschen_Click(cmdProjekt_löschen, New EventArgs)
            'Einfügen
        ElseIf e.KeyCode = Keys.Insert Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
            If cmdProjekt_neu.Visible = True Then cmdProjekt_neu_Click(cmdProjekt_neu, New EventArgs)
        End If
        'Grid
        If GridProjekte.Focused AndAlso GridProjekte.Rows.Count > 0 Then
            'Pos 1
            If e.KeyCode = Keys.Home Then
                e.Handled = True
                ' Home scrolls the first row into view before activating its first cell.
                Me.GridProjekte.EnsureVisible(0, 0)
                Me.GridProjekte.ActivateCell(0, 0)
                'Ende
            ElseIf e.KeyCode = Keys.End Then
                e.Handled = True  ' über TAG erzeugte Events nicht doppelt ausführen
                Me.GridProjekte.EnsureVisible(Me.GridProjekte.Rows.Count - 1, 0)
                Me.GridProjekte.ActivateCell(Me.GridProjekte.Rows.Count - 1, 0)
                'Pfeil hoch bzw. runter
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
                e.Handled = True  ' über TAG erzeugte Events nicht doppelt ausführen
                If e.KeyCode = Keys.Down Then
                    'Pfeil runter
                    If Me.GridProjekte.ActiveRowIndex + 1 <= Me.GridProjekte.Rows.Count - 1 Then
                        ' Down is ignored on the last row and Up on the first, so the index stays
                        ' in 0 to Rows.Count-1.
                        Me.GridProjekte.ActiveRowIndex += 1
                    End If
                Else
                    'Pfeil hoch
                    If Me.GridProjekte.ActiveRowIndex - 1 >= 0 Then
                        Me.GridProjekte.ActiveRowIndex -= 1
                    End If

                End If
            ElseIf e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown Then
                'Pagedown | Pageup
                e.Handled = True  ' über TAG erzeugte Events nicht doppelt ausführen
                Dim Zeilen_pro_Seite As Integer

                ' Page size is the grid height minus the header, divided by the row height and
                ' converted to Integer. For example, height 300, header 20 and row height 25 give
                ' 280/25 = 11.2, which becomes 11 rows per page.
                Zeilen_pro_Seite = CType(((Me.GridProjekte.Height - Me.GridProjekte.ColumnHeaderHeight) / Me.GridProjekte.RowHeight), Integer)
                If e.KeyCode = Keys.PageDown Then
                    'Pagedown
                    If Me.GridProjekte.ActiveRowIndex + Zeilen_pro_Seite < Me.GridProjekte.Rows.Count - 1 Then
                        ' If a full page step would reach or pass the last index, the index is
                        ' clamped to the last row. Example: 30 rows, active row 20 and page size
                        ' 11 give 31, which is not below 29, so the row becomes 29.
                        Me.GridProjekte.ActiveRowIndex += Zeilen_pro_Seite
                    Else
                        Me.GridProjekte.ActiveRowIndex = Me.GridProjekte.Rows.Count - 1
                    End If
                Else
                    'Pageup
                    If Me.GridProjekte.ActiveRowIndex - Zeilen_pro_Seite > 0 Then
                        ' PageUp clamps to row 0 when a full step would land on 0 or below.
                        Me.GridProjekte.ActiveRowIndex -= Zeilen_pro_Seite
                    Else
                        Me.GridProjekte.ActiveRowIndex = 0
                    End If
                End If
                'Leertaste (Auswahl togglen)
            ElseIf e.KeyCode = Keys.Space Then
                e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
                If Me.GridProjekte.SelectedCell IsNot Nothing Then
                    If Me.GridProjekte.ActiveRowIndex >= 0 Then
                        ' The row toggled is the one of the selected cell, not ActiveRowIndex.
                        ' Column 0 holds the selection as the text "True" or "False". Any value
                        ' other than "false", in any case, becomes "False".
                        Dim currentrow As Resco.Controls.SmartGrid.Row = Me.GridProjekte.Rows(Me.GridProjekte.SelectedCell.RowIndex)
                        If currentrow.StringData(0).ToLower = "false" Then
                            currentrow.StringData(0) = "True"
                        Else
                            currentrow.StringData(0) = "False"
                        End If
                        ' Refresh repaints the grid so the changed checkbox text shows at once.
                        Me.GridProjekte.Refresh()
                    End If
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Exchange checks are suspended while the point graphic is shown modally and resumed after it
    ''' closes. Focus then returns to the main menu. ReInit must run before ShowDialog so the form
    ''' shows the current Punkte.
    ''' </summary>
    Private Sub Grafik_aufrufen(Optional ByVal aktuelle_GPS_Position_anzeigen As Boolean = False)
        Geo8_Austausch_Überprüfungen_aktivieren(False)
        Form_Dispose_x86(myfrmPunktmatrix)
        ' If the disposal helper has left the reference set, the existing instance is reused; a
        ' new one is created only when it is Nothing.
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        myfrmPunktmatrix.ReInit(Punkte, 0, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        If aktuelle_GPS_Position_anzeigen Then
            ' Pre-checking the current-position button makes the graphic open with the live GPS
            ' position shown.
            myfrmPunktmatrix.cmdPositionAktuell.Checked = True
        End If
        myfrmPunktmatrix.ShowDialog()
        Geo8_Austausch_Überprüfungen_aktivieren(True)
        CtrlMenü1.Focus()
    End Sub

    Private Sub frmMain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Chr(27) is ESC. In Arbeitsdateimodus the first ESC only moves focus to the file-name
        ' combo. A second ESC, with the combo focused, cancels the dialog; in other modes ESC
        ' cancels at once.
        If e.KeyChar = Chr(27) Then ' Es wurde ESC gedrückt -> Projektverwaltung verlassen
            ' über TAG erzeugte Events nicht doppelt ausführen -> e.handled = True
            e.Handled = True
            If pnlProjektverwaltung.Visible Then
                If _Arbeitsdateimodus AndAlso Not cmbAuftragsnr_Dateiname.Focused Then
                    cmbAuftragsnr_Dateiname.Focus()
                Else
                    cmdAuftragsnr_Abbrechen_Click(cmdAuftragsnr_Abbrechen, Nothing)
                End If
            End If
        End If
        'Im Hauptfenster
        'G
        If Char.ToLower(e.KeyChar) = "g" AndAlso Not pnlProjektverwaltung.Visible Then
            ' Letters are compared in lower case, so shortcuts work with or without Shift. "g"
            ' works only outside project management.
            e.Handled = True
            Grafik_aufrufen(False)
        End If
        'Projektverwaltung
        'n -> Neues Projekt
        If Char.ToLower(e.KeyChar) = "n" AndAlso pnlProjektverwaltung.Visible AndAlso cmdProjekt_neu.Enabled = True Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
            If cmdProjekt_neu.Visible = True Then cmdProjekt_neu_Click(cmdProjekt_neu, New EventArgs)
        End If
        'o -> öffnen
        If Char.ToLower(e.KeyChar) = "o" OrElse Char.ToLower(e.KeyChar) = "ö" Then
            ' Both "o" and "ö" open a project, and only when the open button is enabled; the
            ' visibility check follows inside.
            If pnlProjektverwaltung.Visible AndAlso cmdProjekt_öffnen.Enabled = True Then
                e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
                If cmdProjekt_öffnen.Visible = True Then cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New EventArgs)
            End If
        End If
        'i -> Info
        If Char.ToLower(e.KeyChar) = "i" AndAlso pnlProjektverwaltung.Visible AndAlso cmdProjekt_Info.Enabled = True Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
            If cmdProjekt_Info.Visible = True Then cmdProjekt_Info_Click(cmdProjekt_Info, New EventArgs)
        End If
        'l -> löschen
        If Char.ToLower(e.KeyChar) = "l" AndAlso pnlProjektverwaltung.Visible AndAlso cmdProjekt_löschen.Enabled = True Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
            If cmdProjekt_löschen.Visible = True Then cmdProjekt_löschen_Click(cmdProjekt_löschen, New EventArgs)
        End If
        'u ->umbenennen
        If Char.ToLower(e.KeyChar) = "u" AndAlso pnlProjektverwaltung.Visible AndAlso cmdProjekt_umbenennen.Enabled = True Then
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen 
            If cmdProjekt_umbenennen.Visible = True Then cmdProjekt_umbenennen_Click(cmdProjekt_umbenennen, New EventArgs)
        End If
        'enter
        If e.KeyChar = Chr(13) AndAlso GridProjekte.Focused Then
            'Projekt öffnen
            cmdProjekt_öffnen_Click(cmdProjekt_öffnen, New EventArgs)
            ' Unlike the letter shortcuts, Enter in the focused project grid calls the open
            ' handler without checking the button's state.
            e.Handled = True ' über TAG erzeugte Events nicht doppelt ausführen
        End If
    End Sub

#Region "Projektverwaltung"
    ''' <summary>
    ''' Start-up order matters. Scaling and hardware-key setup come before the splash screen, and
    ''' menus and images before the preloaded forms. Forms_laden_abgeschlossen is set before the
    ''' project dialog opens. The splash closes only after any demo notice, and the timer and
    ''' exchange checks start last.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)
        _mySplash = New frmSplashscreen
        _mySplash.Show()
        'Vorladen der Instanzen
        _mySplash.PerformStep("wird gestartet...", 5, False)
        ' Portrait displays get shorter entry texts. The "[DEMO]" suffix appears only in the
        ' landscape branch. The extra developer entry is added only while a debugger is attached;
        ' otherwise an empty string takes its place.
        If ist_Hochformat_Bildschirm() Then
            'Auf QVGA-Displays senkrecht
            CtrlMenü1.Neuer_Menüpunkt("NorbeTia - Berechnung", _
                                      New String() {"Punktverwaltung", _
                                                    "orthogonale Punkte rechnen", _
                                                    "polare Punkte messen / abstecken", _
                                                    "GNSS Punkte messen / abstecken", _
                                                    "Flächenberechnung", _
                                                    "Schnitt, Geraden / Lotfußpunkt", _
                                                    "Schnitt, Gerade-Kreis", _
                                                    "Schnitt, Kreis-Kreis", _
                                                    "Kreisbogenberechnung", _
                                                    "Helmerttransformation", _
                                                    "Richtungswinkel und Entfernung", _
                                                    "Dreiecksberechnungen", _
                                                    "Taschenrechner"}) '13
            'Höhe des Listeneintrages: (3 + 13) * 2 * 9 = 288
            CtrlMenü1.Neuer_Menüpunkt("NorbeTia - Verwaltung", _
                                      New String() {"Projekte verwalten", _
                                                    "Stapel verwalten", _
                                                    "Stapel bearbeiten / auswerten", _
                                                    "Projekt- & Systemeinstellungen", _
                                                    "Projekt importieren", _
                                                    "Projekt exportieren", _
                                                    "Programminfo", _
                                                    "Grafik", _
                                                    "Projektfotos aufnehmen", _
                                                    "Beenden", _
                                                    "Beenden & Änderungen verwerfen", _
                                                    If(System.Diagnostics.Debugger.IsAttached, "[Entwicklertest]", "")})
        Else
            'Für  VGA-Displays
            CtrlMenü1.Neuer_Menüpunkt(If(Demomodus = False, "NorbeTia - Berechnung", "NorbeTia - Berechnung [DEMO]"), _
                                      New String() {"Punktverwaltung (Eingabe, Ausgabe)", _
                                                    "orthogonale Punkte rechnen / abstecken", _
                                                    "polare Punkte messen / abstecken", _
                                                    "GNSS Punkte messen / abstecken", _
                                                    "Flächenberechnung", _
                                                    "Schnitt, Geraden / Lotfußpunkt", _
                                                    "Schnitt, Gerade-Kreis", _
                                                    "Schnitt, Kreis-Kreis", _
                                                    "Kreisbogenberechnung", _
                                                    "Helmerttransformation", _
                                                    "Richtungswinkel und Entfernung", _
                                                    "Dreiecksberechnungen", _
                                                    "Taschenrechner"}) '13
            ' By the nearby comments, each page's height grows with its entry count: (3 + 11) * 2
            ' * 10 = 280 for this page.
            CtrlMenü1.Neuer_Menüpunkt(If(Demomodus = False, "NorbeTia - Verwaltung", "NorbeTia - Verwaltung [DEMO]"), _
                                      New String() {"Projekte verwalten", _
                                                    "Stapel verwalten", _
                                                    "Stapel bearbeiten / auswerten", _
                                                    "Projekt- & Systemeinstellungen", _
                                                    "Projekt importieren", _
                                                    "Projekt exportieren", _
                                                    "Programminfo", _
                                                    "Grafik", _
                                                    "Projektfotos aufnehmen", _
                                                    "Beenden", _
                                                    "Beenden & Änderungen verwerfen"})
            'Höhe des Listeneintrages: (3 + 11) * 2 * 10 = 280
        End If
        'Vorladen der Images ( bei Nachricht "functiondisplay nicht funktionsfähig")
        CtrlMenü1.Zeichne_Hauptmenüpunkt()
        ' Title-bar save images come from the normal list at scale factor 1 and from the 32-pixel
        ' list at any other factor.
        Image_Korrekturmodus = ImageList_Korrekturmodus.Images(0)
        If Skalierungsfaktor_X = 1 Then
            Image_Speichern_Titelleiste_Disk = ImageList_Speichern_Titelleiste.Images(0)
            Image_Speichern_Titelleiste_Ja = ImageList_Speichern_Titelleiste.Images(1)
            Image_Speichern_Titelleiste_Nein = ImageList_Speichern_Titelleiste.Images(2)
        Else
            Image_Speichern_Titelleiste_Disk = ImageList_Speichern_Titelleiste32.Images(0)
            Image_Speichern_Titelleiste_Ja = ImageList_Speichern_Titelleiste32.Images(1)
            Image_Speichern_Titelleiste_Nein = ImageList_Speichern_Titelleiste32.Images(2)
        End If
        _mySplash.PerformStep("wird gestartet...", 10, False)
        ' Subordinate forms are built here in advance, and the splash progress moves in steps from
        ' 10 to 90 percent.
        myfrmAuswahlhilfe = New frmAuswahlhilfe
        myfrmParameter = New frmParameter(True)
        _mySplash.PerformStep("wird gestartet...", 20, False)
        'Hinweis: Wegen Umstieg auf VS2010 frmPunktbearbeitung.dll als Copy local einbinden -> siehe csproj-Datei und "vorherige Lösung einbinden.txt"-Datei
        myfrmPunktBearbeitung = New frmPunktbearbeitung
        myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        Me.BringToFront()
        _mySplash.PerformStep("wird gestartet...", 30, False)
        myfrmPunktÜbersicht = New frmPunktübersicht
        _mySplash.PerformStep("wird gestartet...", 40, False)
        _mySplash.PerformStep("wird gestartet...", 50, False)
        ' The GPS measurement form is created only when that licence module is not locked, so
        ' myfrmGPSMessung can stay Nothing.
        If Not Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Gesperrt Then
            myfrmGPSMessung = New frmGPS_Messung
        End If
        _mySplash.PerformStep("wird gestartet...", 60, False)
        _mySplash.PerformStep("wird gestartet...", 70, False)
        ' The on-screen keyboard instance exists only when the setting is not "keine".
        If Not INI_Werte.Bildschirmtastatur_anzeigen = INI_Werte_Klasse.enum_Bildschirmtastatur_anzeigen.keine Then
            Bildschirmtastatur_Instanz_erstellen()
        End If
        _mySplash.PerformStep("wird gestartet...", 80, False)
        myfrmPolarPunktBerechnung = New frmPolarpunktberechnung
        _mySplash.PerformStep("wird gestartet...", 90, False)
        Me.BringToFront()
        Forms_laden_abgeschlossen = True
        Auftragsnummern_Dialog(True, "")
        If Demomodus Then
            ' In demo mode the notice timer gets its interval and on/off state from the demo
            ' settings. The point limit is shown once before the splash closes.
            tmrDemo.Interval = Demomodus_Hinweis_Timer_Häufigkeit_ms
            tmrDemo.Enabled = Demomodus_Hinweis_Timer_aktiv
            Messagebox_mit_Standardbuttons_anzeigen("Demoversion!" & Environment.NewLine & Environment.NewLine & "Beschränkt auf maximal " & Demomodus_Punkte_maximal & " Punkte.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
        Me.BringToFront()
        Application.DoEvents()
        _mySplash.Close()
        _mySplash.Dispose()
        Me.Activate()
        Application.DoEvents()
        ' Initial focus goes to the file-name combo in Arbeitsdateimodus. Otherwise it goes to the
        ' grid when it has projects, or to the new-project button when it has none.
        If _Arbeitsdateimodus = True Then
            cmbAuftragsnr_Dateiname.Focus()
        Else
            If GridProjekte.Rows.Count > 0 Then
                GridProjekte.Focus()
            Else
                cmdProjekt_neu.Focus()
            End If
        End If
        Me.Activate()
        ' The per-second timer and the exchange checks start only after the form is fully set up
        ' and activated.
        tmrSekündlich.Enabled = True
        Geo8_Austausch_Überprüfungen_aktivieren(True)
        ' A start project is looked up by comparing column 1 after trimming and lower-casing, so
        ' "Abc " matches "abc". The first match is selected and opened. If nothing matches, the
        ' new-project handler runs with Nothing arguments.
        If _Arbeitsdateimodus = False AndAlso Startprojektname <> String.Empty Then
            'Gewünschtes Projekt öffnen
            For i As Integer = 0 To GridProjekte.Rows.Count - 1
                'Vorhandene Projektdaten ins Grid laden
                If GridProjekte.Rows(i).Item(1).ToString.ToLower.Trim = Startprojektname.ToLower.Trim Then
                    ' The name is cleared before opening, so the start project is handled only
                    ' once.
                    Startprojektname = String.Empty
                    GridProjekte.ActiveRowIndex = i
                    Projekt_ausgewählt()
                    Exit Sub
                End If

            Next
            Call cmdProjekt_neu_Click(Nothing, Nothing)
            Startprojektname = String.Empty
        End If
    End Sub
#End Region
End Class
