' Shows driver menus and file or folder pickers as pseudo-modal overlays. Each one centers a user
' control on a new borderless overlay form, shows it non-modally, and then blocks the caller in a
' loop of Sleep and DoEvents until the control or an Escape press sets a cancel state. For each
' overlay, a shared form field and its abgebrochen flag link the entry method to that form's
' KeyPress handler. The telemetry menu picks a control by driver type, can hand over to the serial
' special menu instead, copies the ATR option back to the driver, and reloads the global driver
' afterwards. Both driver menus put focus back on the control or DetailView item that was active
' before.
Imports NorbeTia.Tachymeter

Partial Public NotInheritable Class Funktionen

#Region "Konstanten"

#End Region

#Region " Control-/Form-Funktionen "

#Region " Telemetrie-Tachymetermenü "

    ''' <summary>
    ''' Shows the telemetry menu of the current driver as a borderless overlay. The caller is
    ''' blocked by a polling loop rather than ShowDialog. Prismensuche_durchführen runs a prism
    ''' search once the menu is up (Alrinor types only).
    ''' </summary>
    Public Shared Sub Zeige_TelemetrieTachymeter_Menü(ByVal FormCaller As System.Windows.Forms.Form, Optional ByVal Prismensuche_durchführen As Boolean = False, Optional ByRef Prisma_wurde_gefunden As Boolean = False)

        ' Nur jeweils 1 Instanz zulassen!
        If _TelemetrieTachymeter_Menü_läuft = True Then Exit Sub
        ' The flag is set before the Try so that the Finally always clears it. A second call that
        ' arrives while the first is still polling, for example through DoEvents, returns at once
        ' and does nothing.
        _TelemetrieTachymeter_Menü_läuft = True
        Try

        ' The wait cursor is set and painted through DoEvents before loading the driver, which may
        ' take noticeable time.
        Cursor_Waitcursor()
        Application.DoEvents()

        ' Aktuell aktives Controlelement des Formulars ermitteln und ggf. DetailView-Item auslesen. Beides wird später wieder zurückgesetzt!
        Dim ActiveControl As System.Windows.Forms.Control = Nothing
        Dim ActiveDetailviewItem As Resco.Controls.DetailView.Item = Nothing
        ' Both values come back by reference. They are restored at the end, because the overlay
        ' takes the focus away from the calling form.
        Funktionen.ActiveControl_mit_DetailviewItem_Prüfung(FormCaller, ActiveControl, ActiveDetailviewItem)

        Dim wurde_abgebrochen As Boolean
        ' This starts True and is cleared on every path that must not show the telemetry overlay:
        ' no driver loaded, a serial type that got its special menu instead, a non-telemetry type,
        ' or a type without a dedicated control.
        Dim OK_für_Anzeige As Boolean = True

        ' Globales Tachymeterobjekt initialisieren
        Funktionen.Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()

        ' Prüfen ob ein gültiger Tachymetertreiber geladen ist
        If Globale_Objekte.Tachymetertreiber IsNot Nothing Then
            ' Telemetry-capable and TPSDK drivers go straight to the telemetry menu. All other
            ' drivers either get the serial special menu instead, or, for Alrinor_TCA only, still
            ' get the telemetry menu.
            If ((Globale_Objekte.Tachymetertreiber.unterstützt_Telemetrie = True) OrElse (Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber)) Then

            Else
                ' Je nach Tachymetertyp unterschiedlichen Dialog zur Einstellung von Spezialfunktionen  für Telemteriemessung anzeigen
                OK_für_Anzeige = False

                ' This is only reached when the driver reports no telemetry support and is not a
                ' TPSDK driver.
                Select Case Globale_Objekte.Tachymetertreiber.Tachymetertyp

                    Case Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_seriell, Tachymeter_Basis.eTachymetertypen.Sokkia_seriell
                        ' The serial special menu runs its own blocking loop and returns here.
                        ' OK_für_Anzeige stays False, so no telemetry overlay follows it.
                        Funktionen.Zeige_Tachymeter_Spezialmenü(FormCaller, Globale_Objekte.Tachymetertreiber.Tachymetername)

                    Case Tachymeter_Basis.eTachymetertypen.Alrinor_TCA
                        ' Alrinor_TCA is shown the telemetry menu anyway. It gets the
                        ' ALRINOR_TPS_TS control in the selection below.
                        OK_für_Anzeige = True

                    Case Else
                        Messagebox_mit_Standardbuttons_anzeigen("Fehler: Der eingestellte Tachymetertreiber ist nicht Telemetrie-fähig!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))

                End Select

            End If

        Else
            ' Kein Treiber geladen!
            Messagebox_mit_Standardbuttons_anzeigen("Der Tachymetertreiber konnte nicht geladen werden!" & Environment.NewLine & Environment.NewLine & "Bitte prüfen Sie in den Projekteinstellungen, ob der korrekte Tachymetertreiber ausgewählt ist.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Asterisk, CType(-1, MessageBoxDefaultButton))
            OK_für_Anzeige = False
        End If


        ' This stays Nothing whenever OK_für_Anzeige ends up False. Every later use of it is
        ' guarded by OK_für_Anzeige = True.
        Dim Hauptcontrol As System.Windows.Forms.UserControl = Nothing


        wurde_abgebrochen = False
        If OK_für_Anzeige = True Then

            ' This mapping from type to control must match the casts in the polling loop and in
            ' the ATR read-back. CType throws if the control has a different type than the cast
            ' expects.
            If Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber = False Then

                Select Case Globale_Objekte.Tachymetertreiber.Tachymetertyp

                    Case Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_1200_Serie, Tachymeter_Basis.eTachymetertypen.Alrinor_TCR, Tachymeter_Basis.eTachymetertypen.Alrinor_TCA, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_extFunk, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_RadioHandle, Tachymeter_Basis.eTachymetertypen.Alrinor_TS_onboard
                        Hauptcontrol = New ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS

                    Case Tachymeter_Basis.eTachymetertypen.Selvatro_PS
                        Hauptcontrol = New ctrlTelemetrieTachymeterMenü_SELVATRO_PS

                    Case Tachymeter_Basis.eTachymetertypen.SELVATRO_GPT9000_mit_RC
                        Hauptcontrol = New ctrlTelemetrieTachymeterMenü_SELVATRO_GPT9000_mit_RC

                    Case Tachymeter_Basis.eTachymetertypen.Sokkia_DX_IX, Tachymeter_Basis.eTachymetertypen.Sokkia_IX_Robotik
                        Hauptcontrol = New ctrlTelemetrieTachymeterMenü_SOKKIA

                    Case Else
                        ' A telemetry-capable type without a dedicated control gets no overlay.
                        ' The driver is still reloaded and the focus restored further down.
                        OK_für_Anzeige = False

                End Select

            Else
                ' Trimble-Treiber auf Basis des Trimble TPSDK
                Hauptcontrol = New ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK

            End If

        End If

        If OK_für_Anzeige = True Then
            ' A new overlay form is created on each call. It is assigned to the shared field whose
            ' Handles clause connects the Escape handler below.
            _TelemetrieTachymeter_Menü_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            ' KeyPreview lets the form see Escape in its KeyPress event before the focused child
            ' control does.
            _TelemetrieTachymeter_Menü_OverlayForm.KeyPreview = True
            ' This resets the Escape flag, which may still be set from the previous run.
            _TelemetrieTachymeter_Menü_OverlayForm_abgebrochen = False

            ' Zentrierte Darstellung des Hauptcontrols auf dem Overlayform
            Hauptcontrol.Location = Funktionen.zentrierte_Location_für_Control(Hauptcontrol, Nothing)

            ' Diese Methode verhindert flackern!
            _TelemetrieTachymeter_Menü_OverlayForm.FormBorderStyle = FormBorderStyle.None
            _TelemetrieTachymeter_Menü_OverlayForm.Controls.Add(Hauptcontrol)
            ' Show is non-modal. The caller is blocked only by the loop below.
            _TelemetrieTachymeter_Menü_OverlayForm.Show()

            Cursor_Default()
            Application.DoEvents()

            ' This makes the one-time setup run only on the first pass: focus, status query,
            ' activating the main window and the optional prism search.
            Dim Fokus_auf_Aktivseite_gesetzt As Boolean = False


            ' Each pass syncs the cancel state with the control, sleeps, pumps messages and then
            ' tests for exit. The overlay flag is read after the exit test. So Escape pressed
            ' during pass n sets wurde_abgebrochen at the end of pass n, pass n+1 pushes it into
            ' the control, and the loop leaves after that pass's sleep.
            Do

                If Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber = False Then

                    Select Case Globale_Objekte.Tachymetertreiber.Tachymetertyp

                        Case Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_1200_Serie, Tachymeter_Basis.eTachymetertypen.Alrinor_TCR, Tachymeter_Basis.eTachymetertypen.Alrinor_TCA, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_extFunk, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_RadioHandle, Tachymeter_Basis.eTachymetertypen.Alrinor_TS_onboard
                            Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS)

                            If Fokus_auf_Aktivseite_gesetzt = False Then
                                myTelemetrieMenü.Fokus_LockStatus()
                                myTelemetrieMenü.Ermittle_Lock_und_Tachymeterstatus()
                                Aktiviere_MDI_Hauptfenster_x86()
                                Fokus_auf_Aktivseite_gesetzt = True

                                ' Prismensuche durchführen
                                If Prismensuche_durchführen = True Then
                                    ' Prismensuche runs synchronously inside this first pass. Only
                                    ' a found prism closes the menu. If no prism is found, the
                                    ' menu stays open for the user.
                                    If myTelemetrieMenü.Prismensuche() = True Then
                                        Prisma_wurde_gefunden = True
                                        wurde_abgebrochen = True
                                    End If
                                End If

                            End If

                            ' An external cancel (Escape or a found prism) is written into the
                            ' control. The following test copies a cancel made inside the control
                            ' back out. Together they keep both flags the same.
                            If wurde_abgebrochen = True AndAlso myTelemetrieMenü.ist_Abgebrochen = False Then
                                myTelemetrieMenü.ist_Abgebrochen = True
                            End If

                            If myTelemetrieMenü.ist_Abgebrochen Then
                                wurde_abgebrochen = True

                            End If


                        Case Tachymeter_Basis.eTachymetertypen.Selvatro_PS
                            Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_SELVATRO_PS = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_SELVATRO_PS)

                            If Fokus_auf_Aktivseite_gesetzt = False Then
                                myTelemetrieMenü.Fokus_LockStatus()
                                myTelemetrieMenü.Ermittle_Lock_und_Tachymeterstatus()
                                Aktiviere_MDI_Hauptfenster_x86()
                                Fokus_auf_Aktivseite_gesetzt = True
                            End If

                            If wurde_abgebrochen = True AndAlso myTelemetrieMenü.ist_Abgebrochen = False Then
                                myTelemetrieMenü.ist_Abgebrochen = True
                            End If

                            If myTelemetrieMenü.ist_Abgebrochen Then wurde_abgebrochen = True

                        Case Tachymeter_Basis.eTachymetertypen.SELVATRO_GPT9000_mit_RC
                            Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_SELVATRO_GPT9000_mit_RC = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_SELVATRO_GPT9000_mit_RC)

                            If Fokus_auf_Aktivseite_gesetzt = False Then
                                myTelemetrieMenü.Fokus_LockStatus()
                                ' This control queries only the instrument status, without the
                                ' lock status that the other controls also read.
                                myTelemetrieMenü.Ermittle_Tachymeterstatus()
                                Aktiviere_MDI_Hauptfenster_x86()
                                Fokus_auf_Aktivseite_gesetzt = True
                            End If

                            If wurde_abgebrochen = True AndAlso myTelemetrieMenü.ist_Abgebrochen = False Then
                                myTelemetrieMenü.ist_Abgebrochen = True
                            End If

                            If myTelemetrieMenü.ist_Abgebrochen Then wurde_abgebrochen = True

                        Case Tachymeter_Basis.eTachymetertypen.Sokkia_DX_IX, Tachymeter_Basis.eTachymetertypen.Sokkia_IX_Robotik
                            Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_SOKKIA = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_SOKKIA)

                            If Fokus_auf_Aktivseite_gesetzt = False Then
                                ' The page shown last is kept in one shared field, which both this
                                ' control and the TPSDK control read and write.
                                myTelemetrieMenü.Fokus_Seite(_TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite)
                                myTelemetrieMenü.Ermittle_Lock_und_Tachymeterstatus()
                                Aktiviere_MDI_Hauptfenster_x86()
                                Fokus_auf_Aktivseite_gesetzt = True
                            End If

                            If wurde_abgebrochen = True AndAlso myTelemetrieMenü.ist_Abgebrochen = False Then
                                myTelemetrieMenü.ist_Abgebrochen = True
                            End If

                            If myTelemetrieMenü.ist_Abgebrochen Then wurde_abgebrochen = True

                            ' The page index is saved only on the final pass, when the loop is
                            ' about to exit. A later call then reopens the same page.
                            If wurde_abgebrochen Then
                                ' Aktuelle Seite speichern
                                _TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_SOKKIA).DetailView1.CurrentPageIndex
                            End If

                        ' No type reaches this case while the overlay is shown, because unmapped
                        ' types already cleared OK_für_Anzeige.
                        Case Else


                    End Select


                Else
                    ' Trimble-Treiber auf Basis des Trimble TPSDK

                    Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK)

                    If Fokus_auf_Aktivseite_gesetzt = False Then
                        myTelemetrieMenü.Fokus_Seite(_TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite)
                        myTelemetrieMenü.Ermittle_Lock_und_Tachymeterstatus()
                        Aktiviere_MDI_Hauptfenster_x86()
                        Fokus_auf_Aktivseite_gesetzt = True
                    End If

                    If wurde_abgebrochen = True AndAlso myTelemetrieMenü.ist_Abgebrochen = False Then
                        myTelemetrieMenü.ist_Abgebrochen = True
                    End If

                    If myTelemetrieMenü.ist_Abgebrochen Then wurde_abgebrochen = True

                    If wurde_abgebrochen Then
                        ' Aktuelle Seite speichern
                        _TelemetrieTachymeter_Menü_zuletzt_angezeigte_Seite = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_TRIMBLE_TPSDK).DetailView1.CurrentPageIndex
                    End If

                End If

                ' The sleep limits how often the loop polls. DoEvents delivers clicks on the
                ' control and the overlay's KeyPress events while the caller stays blocked.
                System.Threading.Thread.Sleep(Funktionen.UserControls_Update_Intervall_ms)
                Application.DoEvents()

                If wurde_abgebrochen = True Then Exit Do

                If _TelemetrieTachymeter_Menü_OverlayForm_abgebrochen = True Then wurde_abgebrochen = True
            Loop

            ' Werte einlesen und ggf. Option speichern
            Select Case Globale_Objekte.Tachymetertreiber.Tachymetertyp
                ' Only the Alrinor controls carry the ATR option. It is taken over whether the menu
                ' was cancelled or closed after a found prism.
                Case Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_1200_Serie, Tachymeter_Basis.eTachymetertypen.Alrinor_TCR, Tachymeter_Basis.eTachymetertypen.Alrinor_TCA, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_extFunk, Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_TS_RadioHandle, Tachymeter_Basis.eTachymetertypen.Alrinor_TS_onboard
                    ' The ATR option is copied whether the menu ended by Escape, by the control's
                    ' own cancel or by a found prism.
                    Dim myTelemetrieMenü As ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS = CType(Hauptcontrol, ctrlTelemetrieTachymeterMenü_ALRINOR_TPS_TS)
                    Globale_Objekte.Tachymetertreiber.ATR_automatisch_einschalten = myTelemetrieMenü.ATR_automatisch_Status
            End Select


            ' Overlayform schliessen
            _TelemetrieTachymeter_Menü_OverlayForm.Close()
            ' The overlay is closed and disposed here on the normal path. The Finally below covers
            ' paths where an exception leaves the loop.
            _TelemetrieTachymeter_Menü_OverlayForm.Dispose()

            Hauptcontrol.Dispose()

        End If

        ' Sicherstellen, daß der Laserpointer wieder ausgeschaltet wird.
        If OK_für_Anzeige AndAlso Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber Then
            ' This only happens when the TPSDK driver's menu was shown, the interface manager last
            ' reported receiving data, and the laser pointer reports on. The polar point form is
            ' changed only if it exists.
            If Globale_Objekte.Tachymetertreiber.SchnittstellenManager_empfange_Daten_letzter_Status = True Then
                If Globale_Objekte.Tachymetertreiber.Laserpointer_Status() = True Then
                    If Globale_Objekte.myfrmPolarPunktBerechnung IsNot Nothing Then
                        Globale_Objekte.myfrmPolarPunktBerechnung.Messmodus = Parameter.Messmodus.Einzelmessung
                    End If
                End If
            End If
        End If


        ' The global driver is loaded and initialized again on every path that gets this far,
        ' including the paths without a driver or without an overlay.
        Funktionen.Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()

        ' A DetailView item that had focus is preferred over its containing control. Focusing the
        ' control alone would not return the user to the same item.
        If ActiveControl IsNot Nothing Then

            If ActiveDetailviewItem IsNot Nothing Then
                ActiveDetailviewItem.SetFocus()
            Else
                ActiveControl.Focus()
            End If

        End If

        Cursor_Default()
        Application.DoEvents()

        Finally
            ' This runs even when an exception escapes, so a later call is not blocked for good by
            ' a stale flag.
            _TelemetrieTachymeter_Menü_läuft = False
            ' The field is not cleared, so after a normal run this disposes the already disposed
            ' form again, which has no further effect. After an exception inside the loop, this is
            ' the only place where the overlay is released.
            If _TelemetrieTachymeter_Menü_OverlayForm IsNot Nothing Then _TelemetrieTachymeter_Menü_OverlayForm.Dispose()
        End Try
    End Sub


    Private Shared Sub TelemetrieTachymeter_Menü_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _TelemetrieTachymeter_Menü_OverlayForm.KeyPress
        ' Character 27 is Escape. Marking it handled keeps it from being processed further.
        If e.KeyChar = Chr(27) Then
            e.Handled = True

            ' While a prism search runs, Escape only aborts the search and the menu stays open. A
            ' second Escape closes the menu.
            If Globale_Objekte.Tachymetertreiber.Prismensuche_läuft = True Then
                Globale_Objekte.Tachymetertreiber.Prismensuche_abbrechen()

            Else
                _TelemetrieTachymeter_Menü_OverlayForm_abgebrochen = True

            End If

        End If
    End Sub

#End Region

#Region " Tachymeter Spezialmenü "

    ' Bemerkung: Separate Dialoge wie in der Vergangenheit nur für Tachymeter mit rein serieller Schnittstellenkommunikation 
    ''' <summary>
    ''' Special settings menu for drivers with purely serial communication. Tachymetertyp is matched
    ''' against driver names, not against the enum.
    ''' </summary>
    Public Shared Sub Zeige_Tachymeter_Spezialmenü(ByVal FormCaller As System.Windows.Forms.Form, ByVal Tachymetertyp As String)


        ' The cursor is painted before the control is built, because its constructor may already
        ' talk to the device.
        Cursor_Waitcursor()
        Application.DoEvents()

        ' Je nach Tachymetertyp unterschiedlichen Dialog zur Einstellung von Spezialfunktionen  für Telemteriemessung anzeigen
        Dim wurde_abgebrochen As Boolean
        Dim Spezialsmenü As System.Windows.Forms.UserControl


        ' The match is on the driver's name string as passed by the caller, not on the type enum.
        ' Both listed serial names share one control.
        Select Case Tachymetertyp
            Case Alrinor_TPS_1200.Tachymetername
                Spezialsmenü = New ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200
                ' The control may already report cancelled right after it is built. In that case
                ' no overlay is shown, but the control is still disposed, the driver reloaded and
                ' the focus restored.
                wurde_abgebrochen = CType(Spezialsmenü, ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200).ist_Abgebrochen

            Case Sokkia_DX.Tachymetername, Sokkia_IX_Robotik.Tachymetername
                Spezialsmenü = New ctrlTachymeterSpezialmenü_SOKKIA_DX
                wurde_abgebrochen = CType(Spezialsmenü, ctrlTachymeterSpezialmenü_SOKKIA_DX).ist_Abgebrochen

            Case Else
                ' Es ist kein Spezialmenü für den aktuell ausgewählten Tachymetertypen verfügbar.
                ' Die Methode Tachymetertreiber_unterstützt_Spezialmenü() überprüft deshalb in den meisten Fällen, ob das Starten dieser Routine überhaupt sinnvoll ist!
                Cursor_Default()
                ' Unknown names return before the focus is captured and before the driver is
                ' reloaded. Only the cursor is reset.
                Exit Sub

        End Select

        ' Aktuell aktives Controlelement des Formulars ermitteln und ggf. DetailView-Item auslesen. Beides wird später wieder zurückgesetzt!
        Dim ActiveControl As System.Windows.Forms.Control = Nothing
        Dim ActiveDetailviewItem As Resco.Controls.DetailView.Item = Nothing
        ' The focus is captured after the control has been built, so anything the constructor
        ' activates is recorded too.
        Funktionen.ActiveControl_mit_DetailviewItem_Prüfung(FormCaller, ActiveControl, ActiveDetailviewItem)

        ' Spezialmenü nur bei Bedarf anzeigen

        If wurde_abgebrochen = False Then
            ' This uses the same overlay pattern as the telemetry menu, with its own shared form
            ' field and flag, so the two menus can be nested. The telemetry menu calls this one
            ' while its own overlay does not exist yet.
            _Tachymeter_Spezialmenü_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _Tachymeter_Spezialmenü_OverlayForm.KeyPreview = True

            _Tachymeter_Spezialmenü_OverlayForm_abgebrochen = False

            ' Zentrierte Darstellung des Hauptcontrols auf dem Overlayform
            Spezialsmenü.Location = Funktionen.zentrierte_Location_für_Control(Spezialsmenü, Nothing)

            ' Diese Methode verhindert flackern!
            _Tachymeter_Spezialmenü_OverlayForm.FormBorderStyle = FormBorderStyle.None
            _Tachymeter_Spezialmenü_OverlayForm.Controls.Add(Spezialsmenü)
            _Tachymeter_Spezialmenü_OverlayForm.Show()

            Cursor_Default()
            Application.DoEvents()

            Dim Fokus_auf_Aktivseite_gesetzt As Boolean = False


            ' Unlike the telemetry loop, this one checks the overlay flag before the exit test. So
            ' Escape ends the loop in the same pass in which DoEvents delivered it.
            Do
                Select Case Tachymetertyp

                    Case Alrinor_TPS_1200.Tachymetername

                        If Fokus_auf_Aktivseite_gesetzt = False Then
                            ' The status is read once on the first pass, after the overlay is
                            ' visible.
                            CType(Spezialsmenü, ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200).Ermittle_Tachymeterstatus()
                            Aktiviere_MDI_Hauptfenster_x86()
                            Fokus_auf_Aktivseite_gesetzt = True
                        End If

                        If CType(Spezialsmenü, ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200).ist_Abgebrochen = True Then wurde_abgebrochen = True

                    Case Sokkia_DX.Tachymetername, Sokkia_IX_Robotik.Tachymetername

                        If Fokus_auf_Aktivseite_gesetzt = False Then
                            CType(Spezialsmenü, ctrlTachymeterSpezialmenü_SOKKIA_DX).Ermittle_Tachymeterstatus()
                            Aktiviere_MDI_Hauptfenster_x86()
                            Fokus_auf_Aktivseite_gesetzt = True
                        End If

                        If CType(Spezialsmenü, ctrlTachymeterSpezialmenü_SOKKIA_DX).ist_Abgebrochen = True Then wurde_abgebrochen = True

                    ' Unknown names already returned before the overlay was created.
                    Case Else
                        ' Nie erreichbar!

                End Select

                System.Threading.Thread.Sleep(Funktionen.UserControls_Update_Intervall_ms)
                Application.DoEvents()

                If _Tachymeter_Spezialmenü_OverlayForm_abgebrochen = True Then wurde_abgebrochen = True

                If wurde_abgebrochen Then Exit Do


            Loop


            ' Werte einlesen und ggf. Option speichern
            If Globale_Objekte.Tachymetertreiber IsNot Nothing Then
                Select Case Tachymetertyp
                    Case Alrinor_TPS_1200.Tachymetername
                        Globale_Objekte.Tachymetertreiber.ATR_automatisch_einschalten = CType(Spezialsmenü, ctrlTachymeterSpezialmenü_ALRINOR_TPS_1200).ATR_automatisch_Status
                    Case Sokkia_DX.Tachymetername, Sokkia_IX_Robotik.Tachymetername
                        Globale_Objekte.Tachymetertreiber.ATR_automatisch_einschalten = CType(Spezialsmenü, ctrlTachymeterSpezialmenü_SOKKIA_DX).ATR_automatisch_Status
                End Select
            End If

            ' Overlayform schliessen
            _Tachymeter_Spezialmenü_OverlayForm.Close()
            _Tachymeter_Spezialmenü_OverlayForm.Dispose()

        End If

        ' Usercontrol freigeben
        Spezialsmenü.Dispose()


        ' The driver is reloaded so that later callers work with a freshly initialized global
        ' driver after the special menu.
        Tachymeter.Globalen_Tachymetertreiber_laden_und_initialisieren()

        If ActiveControl IsNot Nothing Then

            If ActiveDetailviewItem IsNot Nothing Then
                ActiveDetailviewItem.SetFocus()
            Else
                ActiveControl.Focus()
            End If

        End If

        Application.DoEvents()

    End Sub
    Private Shared Sub _Tachymeter_Spezialmenü_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _Tachymeter_Spezialmenü_OverlayForm.KeyPress
        ' Here Escape always closes the menu, because no prism search is running in this overlay.
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _Tachymeter_Spezialmenü_OverlayForm_abgebrochen = True
        End If
    End Sub
    ''' <summary>
    ''' Returns True for telemetry-capable and TPSDK drivers, and for serial Alrinor, Alrinor_TCA and
    ''' serial Sokkia. Returns False when no driver is loaded.
    ''' </summary>
    Public Shared Function Tachymetertreiber_unterstützt_Spezialmenü() As Boolean
        ' This uses the same conditions as the first branch of Zeige_TelemetrieTachymeter_Menü,
        ' but it does not check whether a dedicated control exists for the type.
        If Globale_Objekte.Tachymetertreiber IsNot Nothing Then
            If (Globale_Objekte.Tachymetertreiber.unterstützt_Telemetrie) OrElse (Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber = True) Then
                Return True

            Else

                ' These enum values match the ones that either call the serial special menu or,
                ' for Alrinor_TCA, still show the telemetry menu.
                Select Case Globale_Objekte.Tachymetertreiber.Tachymetertyp

                    Case Tachymeter_Basis.eTachymetertypen.Alrinor_TPS_seriell, Tachymeter_Basis.eTachymetertypen.Alrinor_TCA, Tachymeter_Basis.eTachymetertypen.Sokkia_seriell
                        Return True

                End Select

            End If

        End If

        Return False
    End Function

#End Region


#Region " OpenSave_FileDialog "

    ''' <summary>
    ''' This returns whatever the control reports as the chosen file name after the loop ends,
    ''' whether it ended by Escape or by the control's own cancel. It returns String.Empty if the
    ''' loop throws.
    ''' </summary>
    Public Shared Function OpenSave_FileDialog(ByVal als_Datei_Speichern_Dialog As Boolean, Optional ByVal StartPfad As String = "", Optional ByVal DateiFilter As String = "", Optional ByVal Verzeichnis_wählbar As Boolean = True) As String

        Dim Dateiname As String = String.Empty

        Cursor_Waitcursor()
        Application.DoEvents()

        ' Using disposes the picker control even if an exception occurs outside the inner Try.
        Using OpenSaveDialog As New ctrlFileDialog(StartPfad, DateiFilter, Verzeichnis_wählbar)
            _OpenSave_FileDialog_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
            _OpenSave_FileDialog_OverlayForm.KeyPreview = True

            _OpenSave_FileDialog_OverlayForm_abgebrochen = False

            ' One control serves both purposes. Which Init method runs decides whether it acts as
            ' a save or an open dialog.
            If als_Datei_Speichern_Dialog = True Then
                OpenSaveDialog.Init_Speichern()
            Else
                OpenSaveDialog.Init_Öffnen()
            End If

            ' Zentrierte Darstellung des Hauptcontrols auf dem Overlayform
            OpenSaveDialog.Location = Funktionen.zentrierte_Location_für_Control(OpenSaveDialog, Nothing)

            ' Diese Methode verhindert flackern!
            _OpenSave_FileDialog_OverlayForm.FormBorderStyle = FormBorderStyle.None
            _OpenSave_FileDialog_OverlayForm.Controls.Add(OpenSaveDialog)
            _OpenSave_FileDialog_OverlayForm.Show()

            Cursor_Default()

            Application.DoEvents()

            ' The Try covers only the loop and reading the result. On an error a dialog is shown,
            ' Dateiname keeps its empty value, and the overlay is still closed below.
            Try

                Dim fokus_gesetzt As Boolean = False

                Do

                    If fokus_gesetzt = False Then
                        ' The directory listing is filled on the first pass, after the overlay is
                        ' shown and painted.
                        OpenSaveDialog.Liste_Verzeichnisse()
                        fokus_gesetzt = True
                    End If

                    System.Threading.Thread.Sleep(Funktionen.UserControls_Update_Intervall_ms)
                    Application.DoEvents()

                    ' Either the overlay's Escape flag or the control's own cancel ends the wait.
                    If _OpenSave_FileDialog_OverlayForm_abgebrochen = True Then Exit Do
                    If OpenSaveDialog.ist_Abgebrochen Then Exit Do
                Loop

                ' This is read on every exit path, so telling a cancel from a chosen name depends
                ' on what the control returns here.
                Dateiname = OpenSaveDialog.Gewählter_Dateiname

            Catch ex As Exception
                Fehlerdialog(ex, "Fehler im Dateiauswahldialog aufgetreten!")
            End Try

            ' Overlayform schliessen
            _OpenSave_FileDialog_OverlayForm.Close()
            _OpenSave_FileDialog_OverlayForm.Dispose()

        End Using

        Application.DoEvents()
        Return Dateiname

    End Function
    Private Shared Sub OpenSave_FileDialog_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _OpenSave_FileDialog_OverlayForm.KeyPress
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _OpenSave_FileDialog_OverlayForm_abgebrochen = True
        End If
    End Sub
#End Region

#Region " FolderBrowse_Dialog "

    ''' <summary>
    ''' This follows the same pattern as OpenSave_FileDialog but without Using, returning the chosen
    ''' directory. It returns an empty string when an exception occurs in the loop.
    ''' </summary>
    Public Shared Function FolderBrowseDialog(Optional ByVal StartPfad As String = "") As String

        Dim OpenSaveDialog As ctrlFolderBrowseDialog
        Dim Dateiname As String = ""

        Cursor_Waitcursor()
        Application.DoEvents()

        OpenSaveDialog = New ctrlFolderBrowseDialog(StartPfad)

        _FolderBrowseDialog_OverlayForm = New MideVo_Controls.NorbeTia_OverlayForm
        _FolderBrowseDialog_OverlayForm.KeyPreview = True

        _FolderBrowseDialog_OverlayForm_abgebrochen = False

        ' Zentrierte Darstellung des Hauptcontrols auf dem Overlayform
        OpenSaveDialog.Location = Funktionen.zentrierte_Location_für_Control(OpenSaveDialog, Nothing)

        ' Diese Methode verhindert flackern!
        _FolderBrowseDialog_OverlayForm.FormBorderStyle = FormBorderStyle.None
        _FolderBrowseDialog_OverlayForm.Controls.Add(OpenSaveDialog)
        _FolderBrowseDialog_OverlayForm.Show()

        Cursor_Default()

        Application.DoEvents()

        Try
            Dim fokus_gesetzt As Boolean = False

            Do

                If fokus_gesetzt = False Then
                    ' The first pass lists the directories once the overlay is visible, starting
                    ' from StartPfad as passed to the constructor.
                    OpenSaveDialog.Liste_Verzeichnisse()
                    fokus_gesetzt = True
                End If

                System.Threading.Thread.Sleep(Funktionen.UserControls_Update_Intervall_ms)
                Application.DoEvents()

                If _FolderBrowseDialog_OverlayForm_abgebrochen = True Then Exit Do
                If OpenSaveDialog.ist_Abgebrochen Then Exit Do
            Loop

            ' This is read on both exit paths: Escape and the control's own cancel.
            Dateiname = OpenSaveDialog.Gewähltes_Verzeichnis

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler im Verzeichnisauswahl-Dialog aufgetreten!")

        End Try


        ' Overlayform schliessen

        _FolderBrowseDialog_OverlayForm.Close()
        ' The overlay is closed and disposed on every path, because the Try above catches any
        ' error from the loop.
        _FolderBrowseDialog_OverlayForm.Dispose()

        Application.DoEvents()
        Return Dateiname
    End Function

    Private Shared Sub _FolderBrowseDialog_OverlayForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _FolderBrowseDialog_OverlayForm.KeyPress
        ' Escape only sets the flag. The loop in FolderBrowseDialog sees it after its next
        ' DoEvents and exits.
        If e.KeyChar = Chr(27) Then
            e.Handled = True
            _FolderBrowseDialog_OverlayForm_abgebrochen = True
        End If
    End Sub

#End Region

#End Region

End Class
