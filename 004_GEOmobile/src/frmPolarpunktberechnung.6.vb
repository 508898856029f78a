' Drives the measuring side of the polar point form: starting a tachymeter measurement, manual
' S/R/Z entry or continuous tracking, and looking up a point number near the measured position.
' Messung_auslösen is the entry point. It checks the point number and the reflector height, then
' hands off to the tracking start, to manual entry, or to Messwerte_ermitteln_Start. Tracking runs
' on a timer that copies the driver's S, R and Z into the form every 250 ms until Messung_läuft is
' cleared, and calling Messung_auslösen while tracking is active stops it.
' _PNR_Suchmessung_durchgeführt keeps the nearby-point search from repeating for a number of "0"
' and is cleared after each manual entry. Prüfe_kombinierte_GPS_Messung separately lets a
' connection point without position be measured by GPS and stored as a step of a GPS calculation
' in the current stack.
Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region " Variablendeklarationen"

#End Region

    ''' <summary>
    ''' Runs only outside edit mode, when the licence status of Modul_GPS_Erfassung is anything but
    ''' Nicht_vorhanden, and when an antenna object exists that has both antenna and real-time
    ''' corrections connected, or when _Prüfe_kombinierte_GPS_Messung_Testmodus_ohne_Antenne is set.
    ''' </summary>
    Private Sub Prüfe_kombinierte_GPS_Messung()
        If _Bearbeiten_Modus Then Exit Sub
        If Not Globale_Objekte.Lizenz.Modul_GPS_Erfassung = Softlock.Lizenz.Modulstatus.Nicht_vorhanden Then
            If Not Globale_Objekte.GPS_Antenne Is Nothing Then
                If _Prüfe_kombinierte_GPS_Messung_Testmodus_ohne_Antenne OrElse (Globale_Objekte.GPS_Antenne.Antenne_verbunden AndAlso Globale_Objekte.GPS_Antenne.Echtzeitkorrekturen_verbunden) Then
                    ' The earlier _Verarbeite_Tastendruck value is put back at abbruch, which both
                    ' the cancel jump and normal completion reach, so the True set for the dialogs
                    ' does not persist after either path.
                    Dim Verarbeite_Tastendruck_vorher As Boolean = _Verarbeite_Tastendruck
                    _Verarbeite_Tastendruck = True
                    Select Case Punktcode_in_Combobox
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            ' Nothing, an empty string and "0" all count as no point number, so no
                            ' GPS offer is made for them.
                            If Not txtPNR_N.Value Is Nothing AndAlso Not txtPNR_N.Value = "" AndAlso Not txtPNR_N.Value = "0" Then
                                Dim StrPNR As String = CStr(txtPNR_N.Value)
                                Dim MideVoPunktExistent As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(StrPNR, -1)
                                ' Only points without position status for the configured LST are
                                ' offered for GPS; a point that already has it is left unchanged.
                                If Not Lagestatus_am_Punkt_vorhanden(MideVoPunktExistent, Globale_Objekte.Parameter.LST) Then
                                    ' Yes falls through to the measurement; No or any other result
                                    ' jumps to abbruch.
                                    Select Case Messagebox_mit_Standardbuttons_anzeigen("Zielpunkt mit GPS bestimmen?", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                        Case MsgBoxResult.Yes
                                        Case Else
                                            GoTo abbruch
                                    End Select

                                    Dim GPS_Neupunkt_Neu As GPS_Punkt = Nothing
                                    ' The dialog gets reflector height plus the configured GPS
                                    ' height offset, and the offset is later taken off the
                                    ' returned antenna height: with 1.500 and offset 0.100 the
                                    ' dialog sees 1.600, and an unchanged result is stored as
                                    ' 1.500.
                                    Dim ggf_Höhenoffset As Double = CDbl(Globale_Objekte.Parameter.GPS_Höhenoffset)
                                    If Funktionen.GPS.GPS_Einzelmessungsdialog_anzeigen(GPS_Neupunkt_Neu, CDbl(txtReflektorhöhe.Value + ggf_Höhenoffset)) Then
                                        ' The measured point takes its number and attribute values
                                        ' from the form, including the selected index of cmbOA.
                                        GPS_Neupunkt_Neu.PNR = txtPNR_N.Value
                                        GPS_Neupunkt_Neu.SY = txtSY.Text
                                        GPS_Neupunkt_Neu.ABM = txtABM.Text
                                        GPS_Neupunkt_Neu.GST = txtGST.Text
                                        GPS_Neupunkt_Neu.DES = txtDES.Text
                                        GPS_Neupunkt_Neu.KST = txtKST.Text
                                        GPS_Neupunkt_Neu.OA_SelectedIndex = cmbOA.SelectedIndex
                                        GPS_Neupunkt_Neu.Antennenhöhe -= ggf_Höhenoffset

                                        Dim Punkt_MideVo As Punkt = Funktionen.GPS.GPS_Neupunkt_zu_GeoIntPunkt(GPS_Neupunkt_Neu, -1, -1, -1)

                                        ' The converted point is written to the global point data
                                        ' before the calculation step is built.
                                        Funktionen.Punkt_Global_aktualisieren(Punkt_MideVo, False, False, -1)
                                        'Punkt anlegen und in Berechnung ergänzen (+ speichern!)

                                        Dim Berechnung As Berechnung = Funktionen.GPS.GPS_Messung_im_aktuellen_Meßstapel_ermitteln
                                        ' If the current stack holds no GPS measurement yet, a new
                                        ' Berechnung of type GPS_erfassen keyed by the stack index
                                        ' is created and saved before the step is attached to it.
                                        If Nothing Is Berechnung Then Berechnung = New Berechnung(CStr(Globale_Objekte.MeßstapelIndex), Berechnung.Typdefinitionen.GPS_erfassen) : Berechnung.Speichern()

                                        Dim GPS_Schritt As Berechnungsschritt = GPS.GPS_Punkt_als_Berechnungsschritt(GPS_Neupunkt_Neu, Berechnung)
                                        GPS_Schritt.Speichern(Nothing)
                                        ' Re-runs the number field's lost-focus handling so the
                                        ' form processes the number again now that the point has
                                        ' GPS coordinates.
                                        Me.txtPNR_N_LostFocus(txtPNR_N, Nothing)
                                    End If
                                End If
                            End If

                    End Select
abbruch:
                    _Verarbeite_Tastendruck = Verarbeite_Tastendruck_vorher
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Clears the channel-prism flags and, with pnlGeradeWinkelMessung hidden, the three
    ''' _GW_Messdaten slots. It then either stops a running tracking measurement or checks the
    ''' number and reflector height before dispatching by Messmodus. With _SRZ_Manuelle_Eingabe set,
    ''' it goes straight to manual entry after the number check. Any exception is shown in an error
    ''' dialog.
    ''' </summary>
    Private Sub Messung_auslösen()
        Try
            _Messung_Kanalpunkt_Korrektur_Einzelprisma = False
            _Messung_Kanalpunkt_oberes_Prisma = False
            ' The tachymeter parameters receive this form as ParentForm before any measurement
            ' call is made.
            Global.NorbeTia.Tachymeter.Parameter.ParentForm = Me

            If Not Me.pnlGeradeWinkelMessung.Visible Then
                _GW_Messdaten(0) = Nothing
                _GW_Messdaten(1) = Nothing
                _GW_Messdaten(2) = Nothing
            End If
            ' Works as a toggle: when the driver supports tracking and tracking is already active,
            ' this call only ends it and returns.
            If Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Trackingmessung AndAlso Not Globale_Objekte.Tachymetertreiber Is Nothing AndAlso Globale_Objekte.Tachymetertreiber.I_Messung_im_Trackingmodus AndAlso Messung_Trackingmessung_aktiv() Then
                Me.Messung_beenden_Trackingmessung()
                Exit Sub
            End If

            If Not _SRZ_Manuelle_Eingabe Then
                Aktualisiere_Detailview_Werte(True)
                ' In edit mode the number is completed, and unless Messmodus is Polarer_Punkt
                ' nothing is measured.
                If _Bearbeiten_Modus Then
                    PNR_Vervollständigen(False, False, True, False)
                    If Not Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Polarer_Punkt Then
                        Exit Sub
                    End If
                End If

                ' Any number other than Nothing, "0" or empty skips the search check. For those
                ' three values the nearby-point search must be possible, otherwise focus returns
                ' to the number field.
                If Not txtPNR_N.Value Is Nothing Then
                    If txtPNR_N.Value = "0" Then

                    ElseIf txtPNR_N.Value = "" Then

                        'Hinweis auf die Suchmessung 
                    Else
                        GoTo PNR_gefüllt
                    End If
                End If

                If Not PNR_Suchmessung_möglich(True) Then
                    DetailView1.SelectedItem = txtPNR_N
                    txtPNR_N.SetFocus()
                    Exit Sub
                End If
PNR_gefüllt:
                If Not Me.pnlGeradeWinkelMessung.Visible AndAlso Not Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Polarer_Punkt Then
                    'Prüfen, ob bereits SRZ-Messwerte vorhanden sind (betrifft rechts und links)
                    If (Not txtS.Value = 0 OrElse Not txtR.Value = 0) AndAlso Position_aktuell < _Polarpunkte.Count - 1 Then
                        Select Case Messagebox_mit_Standardbuttons_anzeigen("Es sind bereits Messwerte zum aktuellen Punkt vorhanden." & Environment.NewLine & Environment.NewLine _
                                                           & "Messung trotzdem auslösen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                            ' Both answers move focus to the number field; only No aborts.
                            Case MsgBoxResult.Yes
                                DetailView1.SelectedItem = txtPNR_N
                                txtPNR_N.SetFocus()
                            Case Else
                                DetailView1.SelectedItem = txtPNR_N
                                txtPNR_N.SetFocus()
                                Exit Sub
                        End Select
                    End If
                End If

                ' Completion may change the number, so an empty or "0" result is checked again,
                ' this time without a message.
                If Not Me.pnlGeradeWinkelMessung.Visible AndAlso DetailView1.SelectedItem Is txtPNR_N Then
                    PNR_Vervollständigen(False, False, False, False)
                    If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
                        If Not PNR_Suchmessung_möglich(False) Then Exit Sub
                    End If
                End If

                'Hinweis auf Löschung der Reflektorhöhe
                Try
                    ' In Reflektorlos mode, a non-zero reflector height prompts an offer to set it
                    ' to 0; errors in this prompt are ignored.
                    If Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Reflektorlos AndAlso Not txtReflektorhöhe.Value = 0 Then
                        Select Case Messagebox_mit_Standardbuttons_anzeigen("Reflektorhöhe auf 0 setzen?", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                            Case MsgBoxResult.Yes
                                txtReflektorhöhe.Value = 0
                            Case Else

                        End Select
                    End If
                Catch ex As Exception

                End Try

                Try

                    ' Reflektorlos re-arms the restore question, so the next tracking measurement
                    ' after a reflectorless one may ask again.
                    If Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Reflektorlos Then
                        _Reflektorhöhe_wiederherstellen_gefragt = False
                    End If
                    ' Asked at most once per arming, only in tracking mode, with reflector height
                    ' 0 at the last list entry.
                    If Not _Reflektorhöhe_wiederherstellen_gefragt AndAlso Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Trackingmessung AndAlso txtReflektorhöhe.Value = 0 AndAlso Position_aktuell = _Polarpunkte.Count - 1 Then
                        Dim dblRHAlt As Double = 0
                        ' Walks back from the last entry to the first non-zero height; with two or
                        ' fewer entries nothing is offered. For heights 1.500, 0, 0 the loop
                        ' checks i=2 and i=1, both 0, and then i=0 yields 1.500.
                        If _Polarpunkte.Count > 2 Then
                            For i As Integer = _Polarpunkte.Count - 1 To 0 Step -1
                                dblRHAlt = _Polarpunkte(i).Reflektorhöhe
                                If Not dblRHAlt = 0 Then Exit For
                            Next
                        End If

                        If Not dblRHAlt = 0 Then
                            Select Case Messagebox_mit_Standardbuttons_anzeigen("Reflektorhöhe wieder auf " & dblRHAlt.ToString("0.000") & " setzen?", System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                Case MsgBoxResult.Yes
                                    txtReflektorhöhe.Value = dblRHAlt
                                Case Else

                            End Select
                            ' Set whatever the answer, so the question does not return until
                            ' Reflektorlos clears the flag.
                            _Reflektorhöhe_wiederherstellen_gefragt = True
                        End If
                    End If
                Catch ex As Exception

                End Try
                DetailView1.SelectedItem = Nothing
                cmdHinzu.Focus()
                If Messung_läuft Then
                    Messung_läuft = False
                End If
                ' Polarer_Punkt uses manual entry and then restores Messmodus from
                ' _Messmodus_E_Cache; every other case without driver tracking starts a normal
                ' measurement.
                If Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Trackingmessung AndAlso Not Globale_Objekte.Tachymetertreiber Is Nothing AndAlso Globale_Objekte.Tachymetertreiber.I_Messung_im_Trackingmodus Then
                    Me.Messung_auslösen_Trackingmessung()
                ElseIf Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Polarer_Punkt Then
                    Messung_auslösen_manuelle_Eingabe()
                    Messmodus = _Messmodus_E_Cache
                Else
                    Messwerte_ermitteln_Start(False)
                End If
            Else
                ' Same completion and silent search check as the measuring path, followed by
                ' manual entry without the reflector height prompts.
                If Not Me.pnlGeradeWinkelMessung.Visible AndAlso DetailView1.SelectedItem Is txtPNR_N Then
                    PNR_Vervollständigen(False, False, False, False)
                    If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
                        If Not PNR_Suchmessung_möglich(False) Then Exit Sub
                    End If
                End If

                Messung_auslösen_manuelle_Eingabe()

            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Auslösen der Messung!")
        End Try
    End Sub



    ''' <summary>Gibt zurück, ob aktuell eine Trackingmessung aktiv ist. </summary>
    Private Shared Function Messung_Trackingmessung_aktiv() As Boolean
        ' Returns False whenever no tachymeter driver exists.
        Return Not Globale_Objekte.Tachymetertreiber Is Nothing AndAlso Globale_Objekte.Tachymetertreiber.Trackingmodus_aktiv
    End Function

    ''' <summary>
    ''' Messung_läuft is set before the driver switches tracking on, because the timer tick treats a
    ''' cleared flag as the end of tracking.
    ''' </summary>
    Private Sub Messung_auslösen_Trackingmessung()
        Me.HeaderMessung.Text = "TRACKING"
        Sound_abspielen(Midevo_Sound.Messung_läuft_kurz)
        letzte_Messung_globale_Infos_zurücksetzen()
        Messung_läuft = True
        ' On success the timer polls every 250 ms and the list, delete and photo buttons are
        ' disabled, while cmdMessung_I and the number field stay enabled. On failure the end
        ' routine switches the driver off and re-enables those buttons.
        If Globale_Objekte.Tachymetertreiber.Trackingmodus_einschalten() Then
            tmrTrackingmessung.Enabled = True
            tmrTrackingmessung.Interval = 250

            cmdLinksNeu.Enabled = False
            cmdRechtsNeu.Enabled = False
            cmdLöschen.Enabled = False
            cmdFoto.Enabled = False

            cmdMessung_I.Enabled = True
            txtPNR_N.Enabled = True
        Else
            Messagebox_mit_Standardbuttons_anzeigen("Trackingmodus konnte nicht aktiviert werden.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Messung_beenden_Trackingmessung()
        End If
    End Sub

    Private Sub Messung_beenden_Trackingmessung()
        ' The timer stops first, so no tick reads driver values while tracking is being switched
        ' off.
        tmrTrackingmessung.Enabled = False
        Globale_Objekte.Tachymetertreiber.Trackingmodus_ausschalten()
        Messung_läuft = False

        cmdLinksNeu.Enabled = True
        cmdRechtsNeu.Enabled = True
        cmdLöschen.Enabled = True
        cmdFoto.Enabled = True
    End Sub

    Private Sub tmrTrackingmessung_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTrackingmessung.Tick
        ' Each tick copies the driver's current S, R and Z into the fields. Toggling HeaderMessung
        ' between TRACKING and empty makes it blink at the timer interval.
        If Messung_läuft Then
            Me.txtS.Value = Globale_Objekte.Tachymetertreiber.Trackingmodus_S
            Me.txtR.Value = Globale_Objekte.Tachymetertreiber.Trackingmodus_R
            Me.txtZ.Value = Globale_Objekte.Tachymetertreiber.Trackingmodus_Z
            SRZ_Visible(True)
            Me.HeaderMessung.Text = If(Me.HeaderMessung.Text = "", "TRACKING", "")
        Else
            ' Once Messung_läuft is false, the next tick ends tracking and restores the buttons.
            Messung_beenden_Trackingmessung()
        End If
    End Sub

    ''' <summary>
    ''' Manual S/R/Z entry with three branches: the pnlGeradeWinkelMessung panel, ordinary and
    ''' Kanalprisma points, and Projektionsmessung.
    ''' </summary>
    Private Sub Messung_auslösen_manuelle_Eingabe()
        If Not Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Projektionsmessung Then


            ' The dialog is pre-filled from GW_aktuelle_Messdaten, or with S and R 0 and Z 100. A
            ' confirmed entry replaces it with a new object, and the GW values refresh either way.
            ' This branch returns early, skipping the button and SRZ updates at the end.
            If Me.pnlGeradeWinkelMessung.Visible Then
                Dim dblS As Double
                Dim dblR As Double
                Dim dblZ As Double = 100
                If Not GW_aktuelle_Messdaten Is Nothing Then
                    dblS = GW_aktuelle_Messdaten.S
                    dblR = GW_aktuelle_Messdaten.R
                    dblZ = GW_aktuelle_Messdaten.Z
                End If
                If SRZ_über_manuelle_Eingabe_abfragen(dblS, dblR, dblZ, "") Then
                    Dim NeueMessdaten As New Polarpunkt.clsMessdaten
                    NeueMessdaten.S = dblS
                    NeueMessdaten.R = dblR
                    NeueMessdaten.Z = dblZ
                    GW_aktuelle_Messdaten = NeueMessdaten
                End If
                GW_Werte_aktualisieren()
                Exit Sub
            Else

                ' The caption names the lower prism only for Kanalprisma, and a confirmed entry
                ' stamps the last measurement time with Now.
                If SRZ_über_manuelle_Eingabe_abfragen(txtS.Value, txtR.Value, txtZ.Value, If(Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kanalprisma, "Meßwerte (unteres Prisma)", "")) Then
                    Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum = Now
                    If Achsabsteckung_Modus Then
                        cmdHinzu.Focus()
                        _Achsabsteckung_SRZ_manueller_Aufruf = True
                        Achsabsteckungmodus_Messergebnisse_verarbeiten()
                        Me.Panel_Achsabsteckung_Messwerte_anzeigen(True)
                    ElseIf Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kanalprisma Then
                        'untere Prismen gemessen, jetzt noch obere Prismen
                        Dim dblS As Double = _Polarpunkte(Position_aktuell).Messdaten.S2
                        Dim dblR As Double = _Polarpunkte(Position_aktuell).Messdaten.R2
                        Dim dblZ As Double = _Polarpunkte(Position_aktuell).Messdaten.Z2
                        ' A second dialog asks for the upper prism, pre-filled with the stored S2,
                        ' R2 and Z2. Only when it is confirmed are both the upper values and the
                        ' lower values from txtS, txtR and txtZ written to the current point and
                        ' processed; cancelling stores neither.
                        If SRZ_über_manuelle_Eingabe_abfragen(dblS, dblR, dblZ, "Meßwerte (oberes Prisma)") Then
                            _Polarpunkte(Position_aktuell).Messdaten.S2 = dblS
                            _Polarpunkte(Position_aktuell).Messdaten.R2 = dblR
                            _Polarpunkte(Position_aktuell).Messdaten.Z2 = dblZ

                            _Polarpunkte(Position_aktuell).Messdaten.S = CDbl(txtS.Value)
                            _Polarpunkte(Position_aktuell).Messdaten.R = CDbl(txtR.Value)
                            _Polarpunkte(Position_aktuell).Messdaten.Z = CDbl(txtZ.Value)
                            cmdHinzu.Focus()
                            Kanalprisma_Messergebnisse_verarbeiten()
                        Else
                            txtPNR_N.SetFocus()
                        End If

                    Else
                        ' Other points go through the nearby-point search, after which the flag is
                        ' cleared so the next entry with number "0" can search again.
                        PNR_Suchmessung()
                        _PNR_Suchmessung_durchgeführt = False
                        cmdHinzu.Focus()
                    End If
                Else
                    txtPNR_N.SetFocus()

                End If
            End If
        Else
            ' S is pre-filled from txtS, R with 0 and Z with 100. Only the confirmed R and Z are
            ' kept, as _Messung_Richtung and _Messung_Zenit, before Messung_E_auswerten.
            Dim dblS As Double = txtS.Value
            Dim dblR As Double
            Dim dblZ As Double = 100
            If SRZ_über_manuelle_Eingabe_abfragen(dblS, dblR, dblZ, "") Then
                _Messung_Richtung = dblR
                _Messung_Zenit = dblZ
                Messung_E_auswerten()
            End If
            cmdHinzu.Focus()
        End If
        ' The measure buttons appear only while page 1 of DetailView1 is current, and the SRZ
        ' fields are shown only if values exist.
        If Me.DetailView1.Pages(1).IsCurrent Then Me.Messbuttons_anzeigen(True)
        SRZ_Visible(SRZ_Werte_vorhanden)
    End Sub

    ''' <summary>Prüft, ob die PNR-Suchmessung möglich ist. Wird sie nicht unterstützt, kann ein Hinweis angezeigt werden (Default=False)</summary>
    Private Function PNR_Suchmessung_möglich(Optional ByVal ggf_Hinweis_anzeigen As Boolean = False) As Boolean
        ' With a debugger attached the check always passes. Otherwise it needs a non-zero last
        ' mean orientation or a completed transformation, and the message appears only when
        ' requested and the check fails.
        If System.Diagnostics.Debugger.IsAttached Then Return True
        PNR_Suchmessung_möglich = _letzte_mittlere_Orientierung <> 0 OrElse _Trafo_durchgeführt
        If ggf_Hinweis_anzeigen AndAlso Not PNR_Suchmessung_möglich Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie eine PNR ein!" & System.Environment.NewLine & System.Environment.NewLine & "Die Suche nach in der Nähe befindlichen Punkten kann erst genutzt werden, wenn die Orientierung bestimmt wurde." & System.Environment.NewLine, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
        End If
    End Function

#Region " PNR-Suchmessung"

    ''' <summary> Plaziert bei leerer PNR-Eingabe den letzten Messpunkt als nächstgelegener Punkt, ermittelt die PNR und springt zurück zum Neupunktfeld. </summary>
    Private Sub PNR_Suchmessung()
        Try
            ' Runs for an empty number, or for "0" only if no search has run since the flag was
            ' last cleared. Setting the flag first stops a repeat within the same cycle.
            If txtPNR_N.Text.Trim = "" OrElse (txtPNR_N.Text.Trim = "0" AndAlso Not _PNR_Suchmessung_durchgeführt) Then        'Erweiterung durchsuchen nach PNR: Punkt mit letzten Tachymeterwerten ablegen (Berechnung!) und suchen, Übernahme der gefundenen PNR
                _PNR_Suchmessung_durchgeführt = True
                ' The displayed point is written back to the list, so the coordinates read next
                ' reflect the current input.
                Angezeigten_Polarpunkt_in_Liste_aktualisieren(False, False)
                Dim dblY As Double = _Polarpunkte(Position_aktuell).Y_Koordinate
                Dim dblX As Double = _Polarpunkte(Position_aktuell).X_Koordinate
                Select Case Punktcode_in_Combobox
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        'Anschlusspunkt
                        If chkFreieStationierung.Checked Then
                            ' Connection codes get local coordinates recomputed. With free
                            ' stationing this happens without station coordinates and with
                            ' orientation 0, then the point is transformed if a transformation
                            ' exists; otherwise the station position and last mean orientation are
                            ' used. Other codes keep the list coordinates.
                            Berechne_örtliche_Koordinaten(_Polarpunkte(Position_aktuell), Double.MinValue, Double.MinValue, Double.MinValue, True, 0, False)
                            If _Trafo_durchgeführt Then
                                Globale_Objekte.myfrmTransformation.Transformiere_Einzelpunkt(_Polarpunkte(Position_aktuell).X_Koordinate, _Polarpunkte(Position_aktuell).Y_Koordinate, _Polarpunkte(Position_aktuell).Z_Koordinate)
                            End If
                        Else
                            Berechne_örtliche_Koordinaten(_Polarpunkte(Position_aktuell), _Standpunkt_Lage.X, _Standpunkt_Lage.Y, Double.MinValue, True, _letzte_mittlere_Orientierung, False)
                        End If

                        dblY = _Polarpunkte(Position_aktuell).Y_Koordinate
                        dblX = _Polarpunkte(Position_aktuell).X_Koordinate
                End Select

                ' Returns a number or empty. A leading N or A is stripped, and Tag becomes True
                ' for A and False for N: "A 1234" gives Tag True and number "1234". A number
                ' without a prefix keeps the previous Tag.
                Dim strNächsterPunkt As String = Funktionen.PNR_im_Umkreis_suchen_mit_Auswahldialog(dblY, dblX, 0)
                If Not strNächsterPunkt = "" Then
                    If strNächsterPunkt.StartsWith("N") OrElse strNächsterPunkt.StartsWith("A") Then
                        txtPNR_N.Tag = strNächsterPunkt.StartsWith("A")
                        strNächsterPunkt = strNächsterPunkt.Substring(1).Trim
                    End If
                    txtPNR_N.Value = strNächsterPunkt
                    Neupunktnummer_vorhanden_prüfen()
                    ' The number and Tag drive the prefill of the attribute fields and the
                    ' symbol-remark relation for the current position.
                    PNR_Eigenschaftsfelder_vorbelegen(CStr(txtPNR_N.Value), CBool(txtPNR_N.Tag), txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    Beziehung_SY_Bemerkung(txtSY, txtBemerkungZielpunkt, True, False, _Polarpunkte, Nothing, Position_aktuell, Nothing)
                    cmdHinzu.Focus()
                Else
                    ' When nothing is found or chosen, focus returns to the number field for
                    ' manual input.
                    DetailView1.SelectedItem = txtPNR_N
                    DetailView1.Focus()
                    txtPNR_N.SetFocus()
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Suchen der nächsten PNR!")
        End Try
    End Sub
#End Region

End Class
