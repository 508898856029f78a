' Handles the main window's menu choices, a periodic battery and memory check, a recurring demo
' notice and the program info overlay. Each menu choice stops the per-second timer and the Geo8
' exchange checks, shows the chosen dialog modally and lets go of it. A shared tail then checks
' free virtual memory, calls GC_Release, refreshes the project info and restarts both. The program
' info overlay is run by a polling loop in Programminfo; the loop ends when the ESC handler or the
' info control itself sets an abort flag, and both handlers reach that control through the
' _ProgrammInfo field. The battery and memory timer disables itself while it runs and keeps its
' warning state in fields, so a warning comes back only after the measured value has recovered or
' dropped further.
Imports System.Runtime.InteropServices
Imports NorbeTia.Formeln
Imports NorbeTia.Basis.Funktionen
Imports MideVo_Controls
Imports NorbeTia.Basis.Konstanten
Imports NorbeTia.Basis.Funktionen_Formeln


Partial Public Class frmMain
    Inherits MideVo_Controls.Form

#Region "Controls"

#End Region ' Controls

#Region "Private Members"

    ''' <summary>
    ''' Declared WithEvents so that the KeyDown and KeyPress handlers below attach to whatever
    ''' overlay Programminfo assigns here before showing it.
    ''' </summary>
    Private WithEvents _Programminfo_OverlayForm As MideVo_Controls.NorbeTia_OverlayForm

#End Region ' Private Members

#Region "Events"
    ''' <summary>
    ''' Runs once for each chosen menu entry. The outer Select picks the menu (0 calculation, 1 base
    ''' data) and the inner Select picks the entry. Exceptions from any dialog are caught and shown,
    ''' so the tail with the memory check and the timer restart still runs. Only the two exit
    ''' entries leave early with Exit Sub, which skips that tail.
    ''' </summary>
    Private Sub CtrlMenü1_Menüpunkt_gewählt() Handles CtrlMenü1.Menüpunkt_gewählt

        ' Both are switched off while a modal dialog is open and switched back on at the end of
        ' this handler, even when no menu entry was returned.
        tmrSekündlich.Enabled = False
        Geo8_Austausch_Überprüfungen_aktivieren(False)

        ' Gewählter_Menüpunkt may be Nothing; then no dialog, memory check or project refresh
        ' happens, and only the timers are restarted.
        Dim MenuIndex As ctrlMenü.MenüPunkt = Me.CtrlMenü1.Gewählter_Menüpunkt
        If MenuIndex IsNot Nothing Then
            Try
                Dim Antwort As MsgBoxResult
                Select Case MenuIndex.Index_Obermenüpunkt
                    Case 0
                        'Berechnungsmenü
                        Disto_initialisieren(Nothing)
                        Select Case MenuIndex.Index
                            Case 0
                                ' Each calculation entry follows one pattern: pass any leftover
                                ' instance to Form_Dispose_x86, create a new form under a wait
                                ' cursor if the field is empty, show it modally, then hand it to
                                ' Form_Dispose_x86 or Dispose again.
                                Form_Dispose_x86(myfrmPunktÜbersicht)
                                If myfrmPunktÜbersicht Is Nothing Then
                                    myfrmPunktÜbersicht = New frmPunktübersicht
                                End If
                                myfrmPunktÜbersicht.ShowDialog()
                                Form_Dispose_x86(myfrmPunktÜbersicht)
                            Case 1
                                ' Entries 1 to 10 call Prüfe_Abfrage_neuer_Meßstapel before
                                ' opening their form; entries 0, 11 and 12 do not.
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmOrthogonaleKleinpunkte)
                                If myfrmOrthogonaleKleinpunkte Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmOrthogonaleKleinpunkte = New frmOrthogonale_Kleinpunkte
                                    Cursor_Default()
                                End If
                                myfrmOrthogonaleKleinpunkte.ShowDialog()
                                Form_Dispose_x86(myfrmOrthogonaleKleinpunkte)
                            Case 2
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmPolarPunktBerechnung)
                                If myfrmPolarPunktBerechnung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmPolarPunktBerechnung = New frmPolarpunktberechnung
                                    Cursor_Default()
                                End If
                                myfrmPolarPunktBerechnung.ShowDialog()
                                ' The polar points are reset after the dialog closes and before
                                ' the form goes to Form_Dispose_x86, so the reset acts on the
                                ' instance that was just shown.
                                myfrmPolarPunktBerechnung.Polarpunkte_zurücksetzen()
                                Form_Dispose_x86(myfrmPolarPunktBerechnung)
                            Case 3
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmGPSMessung)
                                If myfrmGPSMessung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmGPSMessung = New frmGPS_Messung()
                                    Cursor_Default()
                                End If
                                ' The flag is True only while the modal GPS dialog is open. If
                                ' ShowDialog or the point reset throws, the Catch below sets it
                                ' back to False.
                                GPS_Messung_ist_geöffnet = True
                                myfrmGPSMessung.ShowDialog()
                                myfrmGPSMessung.GPS_Punkte_zurücksetzen()
                                GPS_Messung_ist_geöffnet = False
                                Form_Dispose_x86(myfrmGPSMessung)

                            Case 4
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmFlächenberechnung)
                                If myfrmFlächenberechnung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmFlächenberechnung = New frmFlächenberechnung
                                    Cursor_Default()
                                End If
                                myfrmFlächenberechnung.ShowDialog()
                                ' From here on the forms are disposed directly and their field is
                                ' set to Nothing, so the next selection always builds a new
                                ' instance.
                                myfrmFlächenberechnung.Dispose()
                                myfrmFlächenberechnung = Nothing
                            Case 5
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmGeradenParallelenSchnitt)
                                If myfrmGeradenParallelenSchnitt Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmGeradenParallelenSchnitt = New frmGeraden_Parallelen_Schnitt
                                    Cursor_Default()
                                End If
                                myfrmGeradenParallelenSchnitt.ShowDialog()
                                myfrmGeradenParallelenSchnitt.Dispose()
                                myfrmGeradenParallelenSchnitt = Nothing
                            Case 6
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmKreisParallelenschnitt)
                                If myfrmKreisParallelenschnitt Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmKreisParallelenschnitt = New frmKreis_Geraden_Schnitt
                                    Cursor_Default()
                                End If
                                myfrmKreisParallelenschnitt.ShowDialog()
                                myfrmKreisParallelenschnitt.Dispose()
                                myfrmKreisParallelenschnitt = Nothing
                            Case 7
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmBogenschnitt)
                                If myfrmBogenschnitt Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmBogenschnitt = New frmBogenschnitt
                                    Cursor_Default()
                                End If
                                myfrmBogenschnitt.ShowDialog()
                                myfrmBogenschnitt.Dispose()
                                myfrmBogenschnitt = Nothing
                            Case 8
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmBogenberechnung)
                                If myfrmBogenberechnung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmBogenberechnung = New frmBogenberechnung
                                    Cursor_Default()
                                End If
                                myfrmBogenberechnung.ShowDialog()
                                myfrmBogenberechnung.Dispose()
                                myfrmBogenberechnung = Nothing
                            Case 9
                                Prüfe_Abfrage_neuer_Meßstapel()
                                ' Unlike the other entries, this one disposes an existing instance
                                ' directly, so the check that follows always creates a new form.
                                If myfrmTransformation IsNot Nothing Then
                                    myfrmTransformation.Dispose()
                                    myfrmTransformation = Nothing
                                End If
                                If myfrmTransformation Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmTransformation = New frmTransformation
                                    Cursor_Default()
                                End If
                                ' Reset_BearbeitenModus is called on the newly created form before
                                ' it is shown.
                                myfrmTransformation.Reset_BearbeitenModus()
                                myfrmTransformation.ShowDialog()
                                myfrmTransformation.Dispose()
                                myfrmTransformation = Nothing
                            Case 10
                                Prüfe_Abfrage_neuer_Meßstapel()
                                Form_Dispose_x86(myfrmStreckenberechnung)
                                If myfrmStreckenberechnung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmStreckenberechnung = New frmStreckenberechnung
                                    Cursor_Default()
                                End If
                                myfrmStreckenberechnung.ShowDialog()
                                myfrmStreckenberechnung.Dispose()
                                myfrmStreckenberechnung = Nothing
                            Case 11
                                Form_Dispose_x86(myfrmDreiecksberechnung)
                                If myfrmDreiecksberechnung Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmDreiecksberechnung = New frmDreiecksberechnung
                                    Cursor_Default()
                                End If
                                myfrmDreiecksberechnung.ShowDialog()
                                myfrmDreiecksberechnung.Dispose()
                                myfrmDreiecksberechnung = Nothing
                            Case 12
                                Form_Dispose_x86(myfrmTaschenrechner)
                                If myfrmTaschenrechner Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmTaschenrechner = New frmTaschenrechner
                                    Cursor_Default()
                                End If
                                myfrmTaschenrechner.ShowDialog()
                                myfrmTaschenrechner.Dispose()
                                myfrmTaschenrechner = Nothing
                        End Select

                    Case 1
                        ' Grunddatenmenü
                        Select Case MenuIndex.Index
                            Case 0
                                Auftragsnummern_Dialog(False, Datenbank_Projekt_Pfad)
                            Case 1
                                Form_Dispose_x86(myfrmMeßstapel)
                                ' The stack form is created without a wait cursor and is
                                ' initialised with Init(True) before every showing.
                                If myfrmMeßstapel Is Nothing Then myfrmMeßstapel = New frmMeßstapel
                                myfrmMeßstapel.Init(True)
                                myfrmMeßstapel.ShowDialog()
                                myfrmMeßstapel.Dispose()
                                myfrmMeßstapel = Nothing
                            Case 2
                                Form_Dispose_x86(myfrmMesswerteEditieren)
                                If myfrmMesswerteEditieren Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmMesswerteEditieren = New frmMesswerte_Editieren
                                    Cursor_Default()
                                End If
                                myfrmMesswerteEditieren.ShowDialog()
                                myfrmMesswerteEditieren.Dispose()
                                myfrmMesswerteEditieren = Nothing
                            Case 3
                                ' The parameter form stays in its field and is reused;
                                ' ReInit(True) prepares it again each time. The project info is
                                ' refreshed right after it closes, in addition to the refresh in
                                ' the shared tail.
                                myfrmParameter.ReInit(True)
                                myfrmParameter.ShowDialog()
                                Aktualisiere_Projektinfo()
                            Case 4
                                Form_Dispose_x86(myfrmDatenaustausch)
                                If myfrmDatenaustausch Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmDatenaustausch = New frmDatenaustausch
                                    Cursor_Default()
                                End If
                                ' Entries 4 and 5 use the same data exchange form and differ only
                                ' in the InitModus argument: False for entry 4, True for entry 5.
                                myfrmDatenaustausch.InitModus(False)
                                myfrmDatenaustausch.ShowDialog()
                                myfrmDatenaustausch.Dispose()
                                myfrmDatenaustausch = Nothing
                            Case 5
                                Form_Dispose_x86(myfrmDatenaustausch)
                                If myfrmDatenaustausch Is Nothing Then
                                    Cursor_Waitcursor()
                                    myfrmDatenaustausch = New frmDatenaustausch
                                    Cursor_Default()
                                End If
                                myfrmDatenaustausch.InitModus(True)
                                myfrmDatenaustausch.ShowDialog()
                                myfrmDatenaustausch.Dispose()
                                myfrmDatenaustausch = Nothing
                            Case 6
                                Programminfo()
                            Case 7
                                Grafik_aufrufen(False)
                            Case 8 ' Buchsicht
                                ' This entry only shows a notice; no form is opened.
                                Messagebox_mit_Standardbuttons_anzeigen("Diese Funktionalität ist nur bei der TABLET-Version verfügbar.",
                                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            Case 9
                                ' Closing the main form and leaving with Exit Sub skips the memory
                                ' check, the project refresh and the timer restart at the end of
                                ' this handler.
                                Me.Close()
                                Exit Sub
                            Case 10
                                ' Discarding changes needs two confirmations, each with Cancel
                                ' (Button2) as the default. Only OK in both sets the exit flags,
                                ' writes the log entry and closes the form; any Cancel falls
                                ' through to the normal tail.
                                Antwort = Messagebox_mit_Standardbuttons_anzeigen(Environment.NewLine &
                                                                                       "NorbeTia beenden und alle am aktuellen Projekt '" & Projektname & "' gemachten Änderungen verwerfen?" & Environment.NewLine &
                                                                                       Environment.NewLine,
                                                                                       MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                                If Antwort = MsgBoxResult.Ok Then
                                    Antwort = Messagebox_mit_Standardbuttons_anzeigen("Wirklich beenden und verwerfen?",
                                                                                           MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                                    If Antwort = MsgBoxResult.Ok Then
                                        Beenden_ohne_Nachfrage = True
                                        Beenden_Änderungen_Verwerfen = True
                                        Projekt_Logdatei_Eintrag("Projektänderungen wurden vom Benutzer verworfen (Hauptmenü -> Beenden und Verwerfen)")
                                        Me.Close()
                                        Exit Sub
                                    End If
                                End If
                            Case 11
                                Entwicklertest()
                        End Select
                End Select
            Catch ex As Exception
                ' Any exception from the dialog branches ends up here, and processing continues
                ' with the memory check below.
                Fehlerdialog(ex, "")
                ' Resets the GPS flag in case the exception was thrown between its set and its
                ' reset in entry 3.
                GPS_Messung_ist_geöffnet = False
            End Try

            Cursor_Waitcursor()
            Try
                ' Überprüfen, ob noch genug freier Speicher vorhanden ist. Sonst kann es
                ' zu einem Datenverlust kommen, da nicht mehr gespeichert werden kann!
                Dim sMem As New MemoryInfo.MEMORYSTATUS
                ' GetMemoryStatus fills sMem and returns whether that worked. On failure or on an
                ' exception the check is skipped without a message.
                If MemoryInfo.GetMemoryStatus(sMem) Then
                    ' dwAvailVirtual is in bytes, and dividing twice by 1024 gives megabytes. For
                    ' example, 4,194,304 bytes gives 4.0 MB, which is under 5 and triggers the
                    ' release below.
                    Dim freierVirtuellerSpeicherMB As Double = (sMem.dwAvailVirtual / 1024 / 1024)
                    If freierVirtuellerSpeicherMB < 5 Then
                        ' Geöffnete Formen vorläufig schließen, wieder Speicher frei.
                        If myfrmPunktÜbersicht IsNot Nothing Then
                            myfrmPunktÜbersicht.Dispose()
                            myfrmPunktÜbersicht = Nothing
                        End If
                        If myfrmOrthogonaleKleinpunkte IsNot Nothing Then
                            myfrmOrthogonaleKleinpunkte.Dispose()
                            myfrmOrthogonaleKleinpunkte = Nothing
                        End If
                        If myfrmPolarPunktBerechnung IsNot Nothing Then
                            myfrmPolarPunktBerechnung.Dispose()
                            myfrmPolarPunktBerechnung = Nothing
                        End If
                        If myfrmGPSMessung IsNot Nothing Then
                            myfrmGPSMessung.Dispose()
                            myfrmGPSMessung = Nothing
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            ' Runs after every menu choice that returned an entry, whether or not the memory check
            ' worked.
            GC_Release(100, 25)

            Aktualisiere_Projektinfo()
            Cursor_Default()

            ' When Springe_zu_Neuauswertung is True at this point, the measured-value editor opens
            ' right away without another menu choice. The flag is cleared afterwards, so this
            ' happens once per setting.
            If Springe_zu_Neuauswertung Then
                ' Springt direkt zu den Ergebnissen
                If myfrmMesswerteEditieren Is Nothing Then
                    Cursor_Waitcursor()
                    myfrmMesswerteEditieren = New frmMesswerte_Editieren
                    Cursor_Default()
                End If
                myfrmMesswerteEditieren.ShowDialog()
                myfrmMesswerteEditieren.Dispose()
                myfrmMesswerteEditieren = Nothing
                Springe_zu_Neuauswertung = False
            End If
        End If

        tmrSekündlich.Enabled = True
        Geo8_Austausch_Überprüfungen_aktivieren(True)
        ' Focus goes back to the menu only if it is still visible.
        If CtrlMenü1.Visible Then
            Me.Activate()
            CtrlMenü1.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Every key pressed on the overlay is passed to the info control's own KeyDown handler. This
    ''' works because Programminfo sets KeyPreview on the overlay.
    ''' </summary>
    Private Sub _Programminfo_OverlayForm_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles _Programminfo_OverlayForm.KeyDown
        _ProgrammInfo.ctrlProgrammInfo_KeyDown(sender, e)
    End Sub
    ''' <summary>
    ''' ESC (character 27) is always marked handled, but it ends the info polling loop only when the
    ''' licence info is not being shown.
    ''' </summary>
    Private Sub Programminfo_OverlayForm_abgebrochen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Programminfo_OverlayForm.KeyPress
        If e.KeyChar = ChrW(27) Then
            e.Handled = True
            ' Here the abort flag stays False, so the loop in Programminfo keeps running. The key
            ' has already reached the info control through the KeyDown handler above.
            If _ProgrammInfo.LizenzInfo_wird_angezeigt Then
                ' Gerade wird die Lizenzinfo angezeigt. => ESC wird zuerst nur an die Lizenz-Anzeigevorrichtung weitergeleitet...
            Else
                ' Programminfo ist wirklich abgebrochen worden...
                _Programminfo_OverlayForm_abgebrochen = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Does nothing while the point matrix form is visible, so neither battery nor memory warnings
    ''' appear over it. The timer is not disabled on this path, so the check is simply retried on
    ''' the next tick.
    ''' </summary>
    Private Sub tmrAkku_und_Speicher_Tick(sender As Object, e As System.EventArgs) Handles tmrAkku_und_Speicher.Tick
        If myfrmPunktmatrix IsNot Nothing Then
            If myfrmPunktmatrix.Visible = True Then
                ' Wird die Punktmatrix angezeigt, nichts tun!
                Exit Sub
            End If
        End If
        ' The timer is off for the whole check because the message boxes below are modal, and a
        ' WinForms timer keeps ticking inside a modal message loop. It is switched back on at the
        ' end.
        Me.tmrAkku_und_Speicher.Enabled = False
        Dim myLifePercent As Byte = 100 ' Damit im Fehlerfall nicht empfindlich reagiert wird...
        Try
            Me.BatteryLife1.UpdateBatteryLife()
            myLifePercent = Me.BatteryLife1.PowerStatus.BatteryLifePercent
        Catch ex As Exception
            ' Fehler bei Akkustandsabfrage (trat unter Win7 auf)
            If Debugger.IsAttached Then Debugger.Break()
        End Try
        ' The low-battery warning is shown once and then held back by _Meldung_wenig_Akku_gezeigt.
        ' With a threshold of 10, for example: 10 % shows it, 11 % keeps it suppressed, and only
        ' 12 % or more re-arms it, so it appears again at the next drop to 10 % or below.
        If myLifePercent <= _Meldung_wenig_Akku_Prozent Then
            If _Meldung_wenig_Akku_gezeigt = False Then
                Messagebox_mit_Standardbuttons_anzeigen("Nur noch wenig Akkuleistung vorhanden!" & Environment.NewLine &
                                                        Environment.NewLine &
                                                        "Ladezustand: " & myLifePercent & "%" & Environment.NewLine &
                                                        Environment.NewLine &
                                                        "Bitte speichern Sie baldmöglichst alle Änderungen und Berechnungen" & Environment.NewLine &
                                                        "und laden den Akku auf.",
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                ' Meldung speichern (falls MDK aufgezeichnet wird)...
                Fehler_Log_Datei_schreiben(New Exception("Warnung bezüglich wenig Akkuladung angezeigt (" & myLifePercent & "%)"), "", False)
                ' Set after the message and the log entry, so that later ticks at the same low
                ' level stay silent.
                _Meldung_wenig_Akku_gezeigt = True
            End If
        Else
            If _Meldung_wenig_Akku_gezeigt Then
                If myLifePercent >= _Meldung_wenig_Akku_Prozent + 2 Then
                    ' Die Anzeige wurde bereits vom Benutzer akzeptiert.
                    ' Soll er nochmals gewarnt werden, sobald der Ladestand 2 Prozent steigt.
                    ' Dieser Sprung kann nur beim Aufladen des Akkus passieren...
                    _Meldung_wenig_Akku_gezeigt = False
                End If
            End If
        End If

        Try
            ' Überprüfen, ob noch genug freier Speicher vorhanden ist. Sonst kann es
            ' zu einem Datenverlust kommen, da nicht mehr gespeichert werden kann!
            Dim sMem As New MemoryInfo.MEMORYSTATUS
            If MemoryInfo.GetMemoryStatus(sMem) Then
                ' Same byte-to-megabyte conversion as in the menu handler.
                Dim freierVirtuellerSpeicherMB As Double = (sMem.dwAvailVirtual / 1024 / 1024)
                ' The warning threshold moves down 1 MB after each warning, so the user is warned
                ' again only for each further megabyte lost. For example, with threshold 4: 3.5 MB
                ' warns and sets 3, 3.2 MB stays silent, and 2.8 MB warns and sets 2.
                If freierVirtuellerSpeicherMB < _Meldung_wenig_freier_Speicher_MB_nächste_Warnung Then

                    Messagebox_mit_Standardbuttons_anzeigen("WARNUNG: nur noch sehr wenig freier Speicher verfügbar (" & Global.NorbeTia.Basis.Funktionen.Dateigröße_String_anhand_Bytes(CLng(sMem.dwAvailVirtual)) & ")!" & Environment.NewLine &
                                                                               Environment.NewLine &
                                                                               "Bitte starten Sie NorbeTia umgehend neu, um Speicher freizugeben und unvorhersehbare Probleme zu vermeiden." & Environment.NewLine &
                                                                               Environment.NewLine,
                                                                               MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                    _Meldung_wenig_freier_Speicher_MB_nächste_Warnung -= 1

                    GC_Release(100, 25)
                    Fehler_Log_Datei_schreiben(New Exception("Warnung bezüglich wenig freiem Speicher angezeigt."), "", False)
                Else
                    ' Recovering above 4 MB puts the threshold back to 4. Between the current
                    ' threshold and 4 MB the threshold is left as it is.
                    If freierVirtuellerSpeicherMB > 4 Then
                        ' Speicher wieder beschreibbar
                        _Meldung_wenig_freier_Speicher_MB_nächste_Warnung = 4
                    End If
                End If
            Else
                ' Fehler: GetMemoryStatus
                ' Ohne Meldung
            End If
        Catch ex As Exception
        End Try

        ' Re-enabled only on this path; the early exit for the point matrix never disabled it.
        Me.tmrAkku_und_Speicher.Enabled = True

    End Sub
    ''' <summary>
    ''' The timer is disabled while Hinweis_mit_Timeout_anzeigen runs, so the Tick cannot start a
    ''' second notice during the call. Re-enabling it afterwards makes the notice recur at each
    ''' timer interval.
    ''' </summary>
    Private Sub tmrDemo_Tick(sender As Object, e As System.EventArgs) Handles tmrDemo.Tick
        Me.tmrDemo.Enabled = False
        Hinweis_mit_Timeout_anzeigen("Demoversion!" & Environment.NewLine &
                                     "Programm wird in wenigen Sekunden fortgesetzt...",
                                     Demomodus_Hinweis_Anzeigedauer_ms, ctrlHinweis_mit_Timeout.Icon.Info, False, False)
        Me.tmrDemo.Enabled = True
    End Sub
#End Region ' Events


#Region "Methoden"
    ''' <summary>
    ''' Shows the info control on a borderless overlay without ShowDialog. The overlay is shown
    ''' non-modally, and a DoEvents/Sleep loop waits until the ESC handler or the control ends it.
    ''' The help dialog opens only after both are disposed, based on a value read from the control
    ''' beforehand.
    ''' </summary>
    Private Sub Programminfo()
        Dim Hilfe_anzeigen As Boolean = False
        Using myProgramminfo As New ctrlProgrammInfo
            ' Storing the control in the field lets the overlay's key handlers reach it while the
            ' loop below runs.
            _ProgrammInfo = myProgramminfo
            Using myOverlayForm As New MideVo_Controls.NorbeTia_OverlayForm
                _Programminfo_OverlayForm = myOverlayForm
                ' KeyPreview makes the overlay raise KeyDown and KeyPress before the focused child
                ' control, which is how the handlers above see ESC.
                _Programminfo_OverlayForm.KeyPreview = True
                _Programminfo_OverlayForm_abgebrochen = False
                _Programminfo_OverlayForm.Name = "NorbeTia"
                ' The location is computed before the control is added to the overlay.
                _ProgrammInfo.Location = zentrierte_Location_für_Control(_ProgrammInfo, Nothing)
                _Programminfo_OverlayForm.FormBorderStyle = FormBorderStyle.None
                _Programminfo_OverlayForm.Controls.Add(_ProgrammInfo)
                _Programminfo_OverlayForm.Show()
                ' Processes pending messages once so the overlay can appear before the main window
                ' is activated again.
                Application.DoEvents()

                'Falls das Hauptfenster inaktiv ist (Dieser Fall tritt in UAC auf) - das Hauptfenster wieder in den Fokus nehmen
                Aktiviere_MDI_Hauptfenster_x86()
                Do
                    Application.DoEvents()
                    ' Sleeping 20 ms per pass keeps the wait from spinning at full load, while
                    ' DoEvents still processes key and paint messages.
                    Threading.Thread.Sleep(20)
                    If _Programminfo_OverlayForm_abgebrochen Then Exit Do
                    If _ProgrammInfo.ist_Abgebrochen Then Exit Do
                Loop
                ' Read inside the Using blocks, because the control is disposed at End Using.
                Hilfe_anzeigen = myProgramminfo.Hilfe_anzeigen
                _Programminfo_OverlayForm.Close()
            End Using
        End Using
        Application.DoEvents()
        ' The help dialog runs after the overlay is gone. Errors go to the error dialog, and the
        ' cursor is reset in both cases.
        If Hilfe_anzeigen Then
            Try
                Cursor_Waitcursor()
                Using myOnlineHilfeDialog As New frmOnlinehilfe
                    myOnlineHilfeDialog.ShowDialog()
                End Using
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler bei der Anzeige des Hilfedialogs!")
            End Try
            Cursor_Default()
            Application.DoEvents()
        End If
    End Sub
    ''' <summary>
    ''' Saves every point in Punkte 100 times after beginning a transaction through
    ''' SQL_Datenbankzugriff, then ends the process at once with Kill, so no form closing code runs
    ''' afterwards. Exceptions break into an attached debugger only; otherwise they are ignored and
    ''' the program keeps running. It is reached from entry 11 of the base data menu.
    ''' </summary>
    Private Shared Sub Entwicklertest()
        ' Performance-Test für SQL insert...
        ' Nur als Entwickler...

        Try
            Dim myStopWatch As New Stopwatch
            myStopWatch.Start()

            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

            ' With n points this makes 100 × n save calls, for example 5,000 for 50 points.
            For x = 1 To 100
                For i As Integer = 0 To Punkte.Count - 1
                    Punkte(i).Speichern(True, True, Nothing, True, True)
                Next
            Next

            ' Mit Kill wird das Programm einfach beendet (Crash oder so ähnlich)
            System.Diagnostics.Process.GetCurrentProcess().Kill()
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try
    End Sub

#End Region ' Methoden

End Class
