' Drives the station, polar-point and setting-out pages of the polar point calculation form and
' starts instrument measurements. Leeren resets page fields and, on Reset, the whole calculation
' state, while DetailView1_PageChanged sets which buttons are visible, checks that a station
' number exists and saves or recomputes when the station page changed. A press on a measurement
' button is timed between MouseDown and MouseUp, so that a short press measures and a long press
' or ALT opens the instrument menu. Messwerte_ermitteln_Start clears the result fields and runs
' Messwerte_ermitteln_Thread on a background thread or inline, and that method sets
' _Messung_Thread_abgeschlossen as its last step.
Option Explicit On
Option Infer Off

Imports NorbeTia.Tachymeter
Imports NorbeTia.Schnittstellen
Imports System.Threading
Imports MideVo_Controls

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Nur_Seite_n 0 clears every page, and 1, 2 or 3 clear the station, polar-point or setting-out
    ''' page. Reset is True by default and clears all pages whatever Nur_Seite_n is, so a plain
    ''' Leeren() call resets the whole calculation.
    ''' </summary>
    Private Sub Leeren(Optional Reset As Boolean = True, Optional Nur_Seite_n As Integer = 0)
        Try
            'Seite 1
            If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 OrElse Reset Then
                _Zuletzt_Selektiertes_Control = Nothing

                _Standpunkt = Nothing
                _Standpunkt_Lage = Nothing
                _Standpunkt_Höhe = Nothing

                Header1Pkt_X.Label = "" : Header1Pkt_Y.Label = ""
                Header1Pkt_X.LabelBackColor = Color.Transparent : Header1Pkt_Y.LabelBackColor = Color.Transparent
                chkFortgesetzteMessung.Checked = False
                chkFreieStationierung.Checked = False

                txtPNR_1.Value = Nothing
                txtBeobachter.Value = ""
                txtBemerkungStandpunkt.Value = ""

                ' The height option comes from the registry and defaults to "1", so it is on when
                ' no value is stored.
                chkMitHöhenberechnung.Checked = RegRead_MIDEVO("Polar", "mit_Hoehenberechnung", "1") = "1"
                txtStandpunkthöhe.Value = 0 : txtInstrumentenhöhe.Value = 0
            End If
            If Nur_Seite_n = 0 OrElse Nur_Seite_n = 2 OrElse Reset Then
                Messung_läuft = False
                _Zuletzt_Selektiertes_Control = Nothing
                cmbPunktcode.SelectedIndex = 0
                txtReflektorhöhe.Value = 0
                txtPNR_N.Value = Nothing : txtPNR_N.Tag = False
                txtS.Value = 0
                txtR.Value = 0
                ' With manual S/R/Z entry the zenith field is preset to 100, and otherwise it is
                ' 0.
                txtZ.Value = If(_SRZ_Manuelle_Eingabe, 100, 0)
                txtBemerkungZielpunkt.Value = ""

                txtSY.Value = Nothing
                txtABM.Value = Nothing
                txtDES.Value = Nothing
                txtGST.Value = Nothing
                txtKST.Value = Nothing
                cmbOA.SelectedIndex = 0
                txtLEH.Value = Nothing
                txtSE.Value = Nothing
                txtLEH_Hochformat.Value = Nothing
                txtSE_Hochformat.Value = Nothing

                SRZ_Visible(False)

                ' NaN marks that no default reflector height is set. In edit mode the value is
                ' cleared to 0 and not replaced.
                If Not _Bearbeiten_Modus AndAlso Not Double.IsNaN(Default_Reflektorhöhe) Then
                    txtReflektorhöhe.Value = Default_Reflektorhöhe
                End If
            End If

            'Abstecken
            If Nur_Seite_n = 0 OrElse Nur_Seite_n = 3 OrElse Reset Then
                Achsabsteckung_Modus = False

                HeaderAPkt_X.Label = "" : HeaderAPkt_Y.Label = "" : HeaderEPkt_X.Label = "" : HeaderEPkt_Y.Label = ""
                HeaderAPkt_X.LabelBackColor = Color.Transparent : HeaderAPkt_Y.LabelBackColor = Color.Transparent : HeaderEPkt_X.LabelBackColor = Color.Transparent : HeaderEPkt_Y.LabelBackColor = Color.Transparent
                txtSG_Punkt_A.Value = Nothing : txtSG_Punkt_E.Value = Nothing
                _Achsabsteckung_Punkt(0) = Nothing : _Achsabsteckung_Punkt_Lagen(0) = Nothing : _Achsabsteckung_Punkt_Höhen(0) = Nothing
                _Achsabsteckung_Punkt(1) = Nothing : _Achsabsteckung_Punkt_Lagen(1) = Nothing : _Achsabsteckung_Punkt_Höhen(1) = Nothing
                txtSG_Sollwert_X.Value = Nothing : txtSG_Sollwert_Y.Value = Nothing : txtSG_Sollwert_Z.Value = Nothing
                _Achsabsteckung_Achse_Maß_A = 0 : _Achsabsteckung_Achse_Maß_E = 0
                HeaderSG_Länge.Text = "" : HeaderSG_Winkel.Text = ""
                HeaderSG_Strecke.Text = Nothing : HeaderSG_Richtung.Text = Nothing
            End If 'Nur_Seite_n = 0 OrElse Nur_Seite_n = 3 OrElse Reset

            If Reset Then
                Messung_läuft = False
                _Zuletzt_Selektiertes_Control = Nothing

                'Gesamte Berechnung zurücksetzen
                DetailView1.CurrentPageIndex = 0
                Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung
                _Polarpunkte.Clear() : _Polarpunkte.TrimExcess()
                ' After a reset the list holds exactly one starting Polarpunkt with the default
                ' LST/HST, so a Count greater than 1 means at least one more point exists.
                _Polarpunkte.Add(New Polarpunkt(_Default_LST, _Default_HST, 0))
                Position_aktuell = 0
                txtPNR_Absteckung.Value = "" : Achsabsteckung_Modus = False
                _letzte_mittlere_Orientierung = 0
                _letzte_Paßpunkte_freie_Stationierung.Clear() : _letzte_Paßpunkte_freie_Stationierung.TrimExcess()
                _Trafo_durchgeführt = False : _Trafo_Maßstab = 1 : _Trafo_Restklaffen_verteilen = True
                _Trafo_PNR_Liste_Ursprung.Clear() : _Trafo_PNR_Liste_Ziel.Clear() : _Trafo_PNR_Liste_Aktiv.Clear()
                _Trafo_PNR_Liste_Ursprung.TrimExcess() : _Trafo_PNR_Liste_Ziel.TrimExcess() : _Trafo_PNR_Liste_Aktiv.TrimExcess()
                Fortgesetzte_Messung_möglich_prüfen()
            End If 'Reset

            ' The local LST setting is read again from the INI on every call, reset or not.
            _lokaler_LST_laut_INI = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Lokaler_LST)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Zurücksetzen des Dialogs!")
        End Try

        ' Runs after the Try block, so the form is enabled again even when clearing failed.
        Me.Enabled = True
    End Sub

    Private Sub Messbuttons_anzeigen(Anzeigen As Boolean)
        cmdMessung_GW.Visible = Anzeigen
        ' E is shown only while all of S, R and Z are nonzero. For example S=12.3, R=45.6, Z=98.7
        ' shows E and hides GW, while any zero shows GW.
        cmdMessung_E.Visible = If(Anzeigen, txtS.Value <> 0 AndAlso txtR.Value <> 0 AndAlso txtZ.Value <> 0, False)
        If cmdMessung_E.Visible Then cmdMessung_GW.Visible = False
        cmdMessung_I.Visible = Anzeigen
        cmdMessung_R.Visible = Anzeigen
        cmdMessung_W.Visible = Anzeigen
    End Sub

#End Region

    ''' <summary>
    ''' The station, instrument and reflector heights can only be edited while height calculation is
    ''' checked.
    ''' </summary>
    Private Sub chkMitHöhenberechnung_Changed(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles chkMitHöhenberechnung.Changed
        txtStandpunkthöhe.Enabled = chkMitHöhenberechnung.Checked
        txtInstrumentenhöhe.Enabled = chkMitHöhenberechnung.Checked
        txtReflektorhöhe.Enabled = chkMitHöhenberechnung.Checked
    End Sub

    Private Sub DetailView1_PageChanged(sender As Object, e As EventArgs) Handles DetailView1.PageChanged
        Dim Seite_3_aktiv, Seite_4_aktiv As Boolean
        Dim Seite_2_aktiv As Boolean
        Try
            ' Measured values that are still pending are discarded on any page change, so they
            ' cannot be applied on another page.
            Messwerte_verwerfen()
            'Buttonsichtbarkeit regeln
            Seite_2_aktiv = Me.DetailView1.Pages(1).IsCurrent
            cmdHinzu.Visible = Seite_2_aktiv : cmdLinksNeu.Visible = Seite_2_aktiv : cmdLöschen.Visible = Seite_2_aktiv : cmdRechtsNeu.Visible = Seite_2_aktiv
            Messbuttons_anzeigen(Seite_2_aktiv)
            ' The four AG buttons need page 2 and topography mode index 1 together.
            cmdAGLinienarten.Visible = If(Seite_2_aktiv = True AndAlso cmbTopografieModus.SelectedIndex = 1, True, False)
            cmdAGLinienfunktion.Visible = If(Seite_2_aktiv = True AndAlso cmbTopografieModus.SelectedIndex = 1, True, False)
            cmdAGBogenfunktion.Visible = If(Seite_2_aktiv = True AndAlso cmbTopografieModus.SelectedIndex = 1, True, False)
            cmdAGDialog.Visible = If(Seite_2_aktiv = True AndAlso cmbTopografieModus.SelectedIndex = 1, True, False)

            Seite_3_aktiv = Me.DetailView1.Pages(3).IsCurrent
            cmdSG_OK.Visible = Seite_3_aktiv : cmdSG_Abbrechen.Visible = Seite_3_aktiv : cmdAchse_Hinzu.Visible = Seite_3_aktiv : cmdAchse_Löschen.Visible = Seite_3_aktiv : cmdAchse_Maße.Visible = Seite_3_aktiv

            Seite_4_aktiv = Me.DetailView1.Pages(2).IsCurrent
            cmdAbsteckung_Übernehmen.Visible = Seite_4_aktiv : cmdAbsteckung_Abbrechen.Visible = Seite_4_aktiv
            cmdAbsteckung_R.Visible = Seite_4_aktiv : cmdAbsteckung_I.Visible = Seite_4_aktiv
            ' The tracking button appears only when a driver exists and it reports tracking
            ' support.
            cmdAbsteckung_T.Visible = If(Seite_4_aktiv = True AndAlso Not Tachymetertreiber Is Nothing AndAlso Tachymetertreiber.unterstützt_Trackingmodus, True, False)
            cmdAbsteckung_Anfahren.Visible = Seite_4_aktiv
            If Seite_4_aktiv Then
                ' If the last polar point already has S/R/Z data, the next free position is one
                ' past the count. With 3 points, the label shows 4 when the last one is measured
                ' and 3 when it is not.
                If _Polarpunkte(_Polarpunkte.Count - 1).Messdaten_SRZ_vorhanden Then
                    HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_Polarpunkte.Count + 1, _Polarpunkte.Count + 1)
                Else
                    HeaderAbsteckungPosition.Label = Neupunktposition_Buttontext(_Polarpunkte.Count, _Polarpunkte.Count)
                End If

                Absteckung_Differenzen_anzeigen(False)

                '645 Punktnr Vervollständigung laufen lassen:
                _PNR_wird_vervollständigt = True
                txtPNR_Absteckung_LostFocus(txtPNR_Absteckung, New Resco.Controls.DetailView.ItemEventArgs)
                _PNR_wird_vervollständigt = False

                'Vorauswahl von Buttons
                If Not _Absteckpunkt_Lage Is Nothing Then
                    Select Case Messmodus
                        Case Global.NorbeTia.Tachymeter.Parameter.Messmodus.Richtung
                            cmdAbsteckung_R.Focus()
                        Case Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung
                            cmdAbsteckung_I.Focus()
                        Case Else
                            cmdAbsteckung_R.Focus()
                    End Select
                Else
                    txtPNR_Absteckung.SetFocus()
                End If
            End If

            'Daten-Handling
            If Me.DetailView1.Pages(1).IsCurrent Then
                ' An empty station number or "0" sends the user back to page 1 (Pages(0)) and ends
                ' the handler before any saving or recomputing.
                If txtPNR_1.Text.Trim() = String.Empty OrElse txtPNR_1.Text.Trim() = "0" Then
                    DetailView1.Pages(0).Show()
                    Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie die Standpunktnummer ein.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    DetailView1.SelectedItem = txtPNR_1
                    Exit Sub
                Else

                    ' Saving and recomputing only happen while the form is visible and the station
                    ' page was edited. Both dirty flags are then cleared.
                    If Me.Visible AndAlso _Seite1_dirty Then
                        Berechnung_Ausgangswerte_Speichern()
                        If _Seite1_dirty_und_neu_berechnen Then
                            Punkte_neu_berechnen(True)
                        End If
                        _Seite1_dirty = False : _Seite1_dirty_und_neu_berechnen = False
                    End If
                End If
            ElseIf Me.DetailView1.Pages(2).IsCurrent Then 'wir zu Seite 4 gewechselt
                Initialisiere_Absteckungsmodus(True)
                _Seite1_dirty = False : _Seite1_dirty_und_neu_berechnen = False
            Else 'Seite 1 und 3
                ' New evaluation needs at least one point beyond the starting placeholder, or a
                ' continued measurement.
                cmdNeuAuswerten.Enabled = If(_Polarpunkte.Count > 1 OrElse chkFortgesetzteMessung.Checked, True, False)
                _Seite1_dirty = False : _Seite1_dirty_und_neu_berechnen = False
            End If
            ' The LEH/LES label is refreshed on every page change, so a changed global setting
            ' shows up on the next switch.
            LinExzArt_Anzeige_aktualisieren()

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Wechseln der Seite!")
        End Try
    End Sub

    Private Sub LinExzArt_Anzeige_aktualisieren()
        ' The label switches between LES and LEH from the global parameter and is copied to the
        ' portrait and setting-out fields, so all three always match.
        If Globale_Objekte.Parameter.LinExzArt_ist_schräg Then
            txtLEH.Label = "&LES:"
        Else
            txtLEH.Label = "&LEH:"
        End If
        txtLEH_Hochformat.Label = txtLEH.Label
        txtAbsteckung_LEH.Label = txtLEH.Label
    End Sub

    Private Sub Absteckung_Differenzen_anzeigen(anzeigen As Boolean)
        Try
            ' Hiding clears the texts and images, and showing keeps the current values. The DZ
            ' value is also blanked and greyed whenever height calculation is off.
            If anzeigen = False Then
                HeaderAbsteckungDL.Text = ""
                HeaderAbsteckungDQ.Text = ""
                HeaderAbsteckungDZ.Text = ""
                HeaderAbsteckungDQPic.Image = Nothing
                HeaderAbsteckungDLPic.Image = Nothing
                HeaderAbsteckungDZPic.Image = Nothing
            End If
            HeaderAbsteckungDLPic.Visible = anzeigen
            HeaderAbsteckungDQPic.Visible = anzeigen
            HeaderAbsteckungDZPic.Visible = anzeigen

            If chkMitHöhenberechnung.Checked = False Then
                HeaderAbsteckungDZ.Text = ""
                HeaderAbsteckungDZ.LabelForeColor = Me.DetailView1.DisabledForeColor
            Else
                HeaderAbsteckungDZ.LabelForeColor = Me.DetailView1.ForeColor
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Anzeige der Differenzen (Absteckung)!")
        End Try

    End Sub

    Private Sub cmdSeiteWechseln_Clicked(sender As Object, e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        DetailView1.CurrentPageIndex = 1
        ' The index is checked again because PageChanged can send the view back to page 1 when no
        ' station number is set. In that case focus must not move to the new-point field.
        If DetailView1.CurrentPageIndex <> 0 Then
            DetailView1.SelectedItem = txtPNR_N
            txtPNR_N.SetFocus()
        End If
    End Sub

    Private Sub cmdMessung_Click(sender As Object)
        If sender Is cmdMessung_E Then
            ' For an E measurement the current mode is saved in _Messmodus_E_Cache before
            ' switching to telemetry mode.
            _Messmodus_E_Cache = Messmodus : Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Telemetriemessung
        ElseIf sender Is cmdMessung_I Then
            Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung
        ElseIf sender Is cmdMessung_R Then
            Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Richtung
        ElseIf sender Is cmdMessung_W Then
            Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.WinkelUndStrecke
        End If
        ' Focus is moved to the new-point number field before measuring.
        Me.DetailView1.Focus()
        DetailView1.SelectedItem = txtPNR_N
        txtPNR_N.SetFocus()

        Messung_auslösen()
    End Sub

    Private Sub cmdMessung_MouseDown(sender As Object, e As MouseEventArgs) Handles cmdMessung_W.MouseDown, cmdMessung_R.MouseDown, cmdMessung_I.MouseDown, cmdMessung_E.MouseDown, cmdAbsteckung_I.MouseDown, cmdAbsteckung_R.MouseDown, cmdAbsteckung_T.MouseDown
        Me._cmd_Messung_MouseUp_ignorieren = False

        If sender Is cmdAbsteckung_T AndAlso Me.Messung_Trackingmessung_aktiv Then
            Me._Trackingmodus_abbrechen = True
            Me._cmd_Messung_MouseUp_ignorieren = True
            Exit Sub
        ElseIf sender Is cmdMessung_I AndAlso Me.Messung_Trackingmessung_aktiv Then
            Me._cmd_Messung_MouseUp_ignorieren = True
            Me.Messung_beenden_Trackingmessung()
            Exit Sub
        End If
        Me._cmd_Messung_MouseDown.Reset()
        Me._cmd_Messung_MouseDown.Start()
    End Sub

    Private Sub cmdAbsteckung_I_Rechtsklick(sender As MideVo_Controls.ImageButton_MideVo) Handles cmdMessung_W.Rechtsklick, cmdMessung_R.Rechtsklick, cmdMessung_I.Rechtsklick, cmdMessung_E.Rechtsklick, cmdAbsteckung_I.Rechtsklick, cmdAbsteckung_R.Rechtsklick, cmdAbsteckung_T.Rechtsklick, cmdMessung_GW.Rechtsklick
        If Me._cmd_Messung_MouseUp_ignorieren Then Exit Sub
        If Tachymetertreiber Is Nothing Then Exit Sub
        If Tachymetertreiber.ist_Trimble_TPSDK_Treiber Then
            Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
        Else
            Select Case Tachymetertreiber.Tachymetertyp
                Case Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Selvatro_ES_Serie, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Selvatro_Virtuell, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Selvatro_GTS102N, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Selvatro_GTS7xx
                    Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
                Case Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Trimble_5500, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Trimble_S6, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Trimble_Virtuell
                    Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
                Case Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.NDS_Nivel210
                    Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
                Case Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.NDS_Virtuell
                    Zeige_TelemetrieTachymeter_Menü(Me, False, Nothing)
                Case Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Trimble_VX, Global.NorbeTia.Tachymeter.Tachymeter_Basis.eTachymetertypen.Masterfile
            End Select
        End If
        Aktualisiere_I_Button()
    End Sub

    Private Sub cmdMessung_MouseUp(sender As Object, e As MouseEventArgs) Handles cmdMessung_W.MouseUp, cmdMessung_R.MouseUp, cmdMessung_I.MouseUp, cmdMessung_E.MouseUp, cmdAbsteckung_I.MouseUp, cmdAbsteckung_R.MouseUp, cmdAbsteckung_T.MouseUp
        Me._cmd_Messung_MouseDown.Stop()
        If Me._cmd_Messung_MouseUp_ignorieren Then Exit Sub

        ' A press shorter than Rechtsklick_Klickdauer without ALT continues as a normal
        ' measurement. A longer press or ALT stops here when the driver has a special menu, which
        ' the right-click handler then shows, and otherwise falls through to measuring.
        If Me._cmd_Messung_MouseDown.ElapsedMilliseconds < MideVo_Controls.ImageButton_MideVo.Rechtsklick_Klickdauer AndAlso Not Me._KeyDown_ALT_gedrückt Then
        Else
            If Tachymetertreiber_unterstützt_Spezialmenü() Then Exit Sub
        End If

        Try
            ' The setting-out buttons go to the setting-out handler and all other buttons go to
            ' normal measuring.
            If sender Is cmdAbsteckung_I OrElse sender Is cmdAbsteckung_R OrElse sender Is cmdAbsteckung_T Then
                cmdAbsteckung_FGRI_Click(sender)
            Else
                cmdMessung_Click(sender)
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Auslösen der Messung!")
        End Try
    End Sub

    ''' <summary>
    ''' Double.MinValue, Nothing and an empty string mark the last-measurement details as not set
    ''' before a new measurement.
    ''' </summary>
    Private Shared Sub letzte_Messung_globale_Infos_zurücksetzen()
        Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Prismenkonstante = Double.MinValue
        Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_PPM = Double.MinValue
        Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum = Nothing
        Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Prismenname = String.Empty
    End Sub

    ''' <summary>
    ''' Clears the error, success, ATR and prism results before starting, so the previous
    ''' measurement's values are not read again. The mode flag and timer are set after the start, so
    ''' on the inline path they change only once the measurement has ended.
    ''' </summary>
    Private Sub Messwerte_ermitteln_Start(Absteckungsmodus As Boolean)
        Me.Messung_läuft = True
        Me._Messung_Thread_abgeschlossen = False

        Sound_abspielen(Midevo_Sound.Messung_läuft_kurz)

        letzte_Messung_globale_Infos_zurücksetzen()

        Me._Messung_Fehler = Nothing
        Me._Messung_erfolgreich = False
        Me._Messung_ATR_aktiviert = False
        Me._Messung_Prisma = Nothing

        ' Only drivers that report themselves thread-capable are measured on a background thread.
        ' The IsBackground setting lets the thread end with the application.
        If Not Tachymetertreiber Is Nothing AndAlso Tachymetertreiber.ist_Threadfähig Then
            Me._Thread_Messwerte_ermitteln = New Thread(AddressOf Me.Messwerte_ermitteln_Thread)
            Me._Thread_Messwerte_ermitteln.IsBackground = True
            Me._Thread_Messwerte_ermitteln.Start()
        Else
            Me.Messwerte_ermitteln_Thread()
        End If

        Me._Messung_im_Absteckungmodus = Absteckungsmodus
        Me.tmr_Messung.Enabled = True
    End Sub

    ''' <summary>
    ''' Stores its results only in the _Messung_* fields and sets _Messung_Thread_abgeschlossen
    ''' last, after all of them are written.
    ''' </summary>
    Private Sub Messwerte_ermitteln_Thread()
        Me.Messwerte_verwerfen()
        Try
            If Not Tachymetertreiber Is Nothing Then
                Select Case Me.Messmodus
                    ' A telemetry (E) measurement always asks the driver for angle and distance,
                    ' whatever the requested mode.
                    Case Global.NorbeTia.Tachymeter.Parameter.Messmodus.Telemetriemessung
                        'E-Messung
                        Me._Messung_erfolgreich = Tachymetertreiber.Messen(Global.NorbeTia.Tachymeter.Parameter.Messmodus.WinkelUndStrecke,
                                                                           Me._Messung_Richtung, Me._Messung_Strecke, Me._Messung_Zenit)
                    Case Else
                        ' Only angle mode records the ATR status and, with telemetry support, the
                        ' selected prism. Errors while reading the prism are ignored so the
                        ' measurement still runs.
                        If Me.Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Winkelmessung Then
                            Me._Messung_ATR_aktiviert = Tachymetertreiber.ATR_Anzielhilfe_Status
                            If Tachymetertreiber.unterstützt_Telemetrie Then
                                Try
                                    Me._Messung_Prisma = Tachymetertreiber.gewähltes_Prisma
                                Catch
                                End Try
                            End If
                        End If
                        'eigentliche Messung ausführen
                        Me._Messung_erfolgreich = Tachymetertreiber.Messen(Me.Messmodus, Me._Messung_Richtung, Me._Messung_Strecke, Me._Messung_Zenit)
                End Select
                If Me._Messung_erfolgreich Then
                    ' A reported success with a distance or direction but a zenith of 0 counts as
                    ' failed. If distance and direction are both 0, the zenith is not checked.
                    If Me._Messung_Strecke <> 0 OrElse Me._Messung_Richtung <> 0 Then
                        If Me._Messung_Zenit = 0 Then
                            Me._Messung_erfolgreich = False
                            Me.Messwerte_verwerfen()
                            Messagebox_mit_Standardbuttons_anzeigen("Messung nicht erfolgreich: " & Environment.NewLine & Environment.NewLine & "Keinen Zenitwinkel vom Tachymeter erhalten!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                        End If
                    End If
                End If
            Else
                Me._Messung_erfolgreich = False
            End If

        Catch ex As Exception
            ' A thread abort is not kept as an error, but the measurement still counts as failed.
            If Not TypeOf ex Is ThreadAbortException Then
                Me._Messung_Fehler = ex
            End If
            Me._Messung_erfolgreich = False
        End Try

        If Me._Messung_erfolgreich Then
            ' The measurement time is set only on success, so after a failure it stays Nothing
            ' from the reset.
            Global.NorbeTia.Tachymeter.Globale_Objekte.Tachymeter_letzte_Messung_Datum = Now()
        End If

        Me._Messung_Thread_abgeschlossen = True
    End Sub

End Class
