' Polls a running tachymeter measurement with a timer, blinks the status labels while it runs, and
' hands the result to the active mode once the measuring side sets _Messung_Thread_abgeschlossen.
' tmr_Messung_Tick reads shared fields filled elsewhere (_Messung_Fehler, _Messung_Richtung,
' _Messung_Strecke, _Messung_Zenit and the mode flags). It routes the result into axis stake-out,
' the straight-angle panel, mean-reference evaluation, or the current Polarpunkt's measurement
' data. A channel-prism point takes two measurements: the second, taken after the prompt to aim at
' the upper prism, goes into S2/R2/Z2. Kanalprisma_Messergebnisse_verarbeiten then checks the
' prism spacing through Kanalprisma_berechne_Koordinaten_und_Fehler and asks how to continue.
Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Only assigning Nothing changes the display: it hides the three improvement headers. A
    ''' non-null value is just stored.
    ''' </summary>
    Private Property Achsabsteckung_letzte_Aufnahme As Polarpunkt
        Get
            Return _Achsabsteckung_letzte_Aufnahme
        End Get
        Set(ByVal value As Polarpunkt)
            'Nur aktuellsten Wert anzeigen
            If value Is Nothing Then
                'Wenn keine Aufnahme vorhanden (z.B. Start) -> Anzeige löschen
                'Die Messwertfelder werden hier bewusst nicht über Achsabsteckung_Felder_leeren geleert,
                'da sonst die Anzeige der Achsabsteckung irrtümlicherweise ausgeblendet werden kann.

                Header_pnl_SG_Verbesserung.Visible = False
                Header_pnl_SG_Verbesserung2.Visible = False
                Header_pnl_SG_VerbesserungPic.Visible = False
            End If

            _Achsabsteckung_letzte_Aufnahme = value
        End Set
    End Property
    ''' <summary>
    ''' Resets the stake-out display. Delta and coordinate texts are blanked, but both height fields
    ''' are set to "-" rather than left empty. Icons are removed and the improvement panels hidden.
    ''' </summary>
    Private Sub Achsabsteckung_Felder_leeren()
        Header_pnl_SG_dX.Text = ""
        Header_pnl_SG_dY.Text = ""
        Header_pnl_SG_dZ.Text = "-"
        Header_pnl_SG_X.Text = ""
        Header_pnl_SG_Y.Text = ""
        Header_pnl_SG_Z.Text = "-"
        Header_pnl_SG_dX_Pic.Image = Nothing
        Header_pnl_SG_dY_Pic.Image = Nothing
        Header_pnl_SG_dZ_Pic.Image = Nothing
        Header_pnl_SG_Y_Pic.Image = Nothing
        Header_pnl_SG_Verbesserung.Visible = False
        Header_pnl_SG_Verbesserung2.Visible = False
        Header_pnl_SG_VerbesserungPic.Visible = False
    End Sub

#Region "Messung starten und abschließen"
    Private Sub tmr_Messung_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr_Messung.Tick
        ' Disabling first keeps ticks from stacking while this handler shows modal dialogs or
        ' pumps messages. The timer is switched back on at the end only while Messung_läuft is
        ' still True.
        tmr_Messung.Enabled = False

        Dim Textspeicher As String = String.Empty

        If _Messung_ATR_aktiviert Then
            Textspeicher = "MESS. [FZ]"
        Else
            Textspeicher = "MESSUNG"
        End If

        ' A non-empty additive constant of the chosen prism replaces the generic label, with "
        ' [FZ]" appended when ATR is active.
        If _Messung_Prisma IsNot Nothing AndAlso Not String.IsNullOrEmpty(_Messung_Prisma.Additionskonstante) Then
            Textspeicher = _Messung_Prisma.Additionskonstante
            If _Messung_ATR_aktiviert Then
                Textspeicher &= " [FZ]"
            End If
        End If

        If Not _Messung_im_Absteckungmodus Then
            ' Each tick swaps a label between empty and the text, so it blinks with the timer
            ' interval.
            Me.HeaderMessung.Text = If(Me.HeaderMessung.Text = "", Textspeicher, "")
            Me.Header_pnl_SG_MessungLäuft.Text = If(Me.Header_pnl_SG_MessungLäuft.Text = "", Textspeicher & " LÄUFT", "")
        Else
            Me.HeaderMessungAbsteckmodus.Text = If(Me.HeaderMessungAbsteckmodus.Text = "", Textspeicher, "")
        End If

        ' While a Trimble TPSDK driver is not yet connected, the label just set is overwritten.
        ' "VERBINDE" alternates with empty, and _Messung_Verbindungsstatus acts as the blink
        ' phase, flipped on every tick.
        If Globale_Objekte.Tachymetertreiber.ist_Trimble_TPSDK_Treiber Then
            If Not CType(Globale_Objekte.Tachymetertreiber, Global.NorbeTia.Tachymeter.Trimble_TPSDK_Tachymeter).ist_verbunden Then
                If Not _Messung_im_Absteckungmodus Then
                    Me.HeaderMessung.Text = If(_Messung_Verbindungsstatus, "", "VERBINDE")
                    Me.Header_pnl_SG_MessungLäuft.Text = If(_Messung_Verbindungsstatus, "", "VERBINDE")
                Else
                    Me.HeaderMessungAbsteckmodus.Text = If(_Messung_Verbindungsstatus, "", "VERBINDE")
                End If
                _Messung_Verbindungsstatus = Not _Messung_Verbindungsstatus
            End If
        End If

        ' The wait control is created only on the first tick of a prism search. Later ticks only
        ' pump messages, so the control stays responsive.
        If Globale_Objekte.Tachymetertreiber.Prismensuche_läuft AndAlso Not _Messung_Thread_abgeschlossen Then
            'Prismensuche
            If _Messung_ctrlPrismaSuchen Is Nothing Then
                Try
                    _Messung_ctrlPrismaSuchen = New ctrlBitteWarten()
                    _Messung_ctrlPrismaSuchen.Starten(Globale_Objekte.myfrmPolarPunktBerechnung, 1, "Messung", "Prisma suchen / einloggen...", True, False)
                Catch ex As Exception
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Öffnen des 'Prisma suchen'-Fensters.", False)
                End Try
            Else
                Application.DoEvents()
            End If

        Else
            'Prismensuche
            Try
                ' Once the search ends or the measurement finishes, the wait control is stopped,
                ' disposed and set to Nothing, so the next search builds a fresh one. Failures
                ' here are only logged.
                If _Messung_ctrlPrismaSuchen IsNot Nothing Then
                    _Messung_ctrlPrismaSuchen.Stoppen()
                    _Messung_ctrlPrismaSuchen.Dispose()
                    _Messung_ctrlPrismaSuchen = Nothing
                End If
            Catch ex As Exception
                Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler beim Schließen des 'Prisma suchen'-Fensters.", False)
            End Try

        End If

        If _Messung_Thread_abgeschlossen Then
            ' Cleared here so the timer stays off at the end, unless a call inside this block sets
            ' Messung_läuft again.
            Me.Messung_läuft = False

            If _Messung_Fehler IsNot Nothing Then
                Funktionen.Fehlerdialog(_Messung_Fehler, "Fehler bei der Messung!")
            Else
                ' After a failed automatic login, the three values are zeroed, so every "any value
                ' non-zero" test below treats this as no measurement.
                If Globale_Objekte.Tachymetertreiber.automatisch_Einloggen_fehlgeschlagen Then
                    'Tachymeter wird zum automatischen Einloggen verwendet
                    'und das automatische Einloggen ist fehlgeschlagen
                    Dim Messung_neu_auslösen As Boolean = False
                    _Messung_Richtung = 0
                    _Messung_Strecke = 0
                    _Messung_Zenit = 0

                    If Not _Messung_im_Absteckungmodus Then
                        Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen, Messung_neu_auslösen)
                    ElseIf Me.txtPNR_Absteckung.Value IsNot Nothing AndAlso Me.txtPNR_Absteckung.Value.ToString.Trim <> "0" AndAlso Me.txtPNR_Absteckung.Value.ToString.Trim <> String.Empty Then
                        Funktionen.Zeige_TelemetrieTachymeter_Menü(Me, Globale_Objekte.Parameter.Tachymeter_automatisch_Einloggen, Messung_neu_auslösen)
                    End If

                    ' A new measurement is started only if Messung_neu_auslösen is True after the
                    ' menu call.
                    If Messung_neu_auslösen Then
                        If Not _Messung_im_Absteckungmodus Then
                            Messung_auslösen()
                        Else
                            Call Absteckwerte_ermitteln_berechnen_und_anzeigen(False, False)
                        End If
                    End If

                Else
                    ' The short success sound plays only when there was no error and no login
                    ' failure.
                    Funktionen.Sound_abspielen(Funktionen.Midevo_Sound.Messung_beendet_kurz)
                End If
            End If

            Try
                'Messdaten in Berechnungsformular eintragen
                If Not _Messung_im_Absteckungmodus Then

                    ' Both the axis stake-out branch and the straight-angle branch consume the
                    ' result and leave the Sub. That also skips the point-code check, the PNR
                    ' search and the button refresh further down.
                    If Achsabsteckung_Modus Then
                        Call Achsabsteckungmodus_Messergebnisse_verarbeiten()
                        Call Panel_Achsabsteckung_Messwerte_anzeigen(True)
                        Exit Sub
                    ElseIf pnlGeradeWinkelMessung.Visible Then
                        ' A result counts as present when any of R, S, Z is non-zero. For example,
                        ' R=0, S=0, Z=0 clears GW_aktuelle_Messdaten instead of storing zeros.
                        If _Messung_Fehler Is Nothing AndAlso (_Messung_Richtung <> 0 OrElse _Messung_Strecke <> 0 OrElse _Messung_Zenit <> 0) Then
                            Dim Messdaten As New Polarpunkt.clsMessdaten()
                            Messdaten.S = _Messung_Strecke
                            Messdaten.R = _Messung_Richtung
                            Messdaten.Z = _Messung_Zenit

                            Me.GW_aktuelle_Messdaten = Messdaten
                        Else
                            Me.GW_aktuelle_Messdaten = Nothing
                        End If

                        Call Me.GW_Werte_aktualisieren()
                        Exit Sub
                    End If

                    If _Messung_Fehler Is Nothing Then
                        If _Messung_Richtung <> 0 OrElse _Messung_Strecke <> 0 OrElse _Messung_Zenit <> 0 Then
                            ' In mean-reference mode the result becomes a lateral offset in the
                            ' remark. Otherwise R/S/Z go into the input fields, except for the
                            ' upper-prism measurement, which must not overwrite the first values
                            ' shown.
                            If _Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.MittlereVorlage Then
                                Call Me.Messung_E_auswerten()
                            Else
                                If Not _Messung_Kanalpunkt_oberes_Prisma Then
                                    Me.txtR.Value = _Messung_Richtung
                                    Me.txtS.Value = _Messung_Strecke
                                    Me.txtZ.Value = _Messung_Zenit
                                    SRZ_Visible(SRZ_Werte_vorhanden())
                                End If
                            End If

                            ' A normal or first channel measurement fills S/R/Z. The upper-prism
                            ' measurement fills S2/R2/Z2 of the same point.
                            If Not _Messung_Kanalpunkt_oberes_Prisma Then
                                Me._Polarpunkte(Position_aktuell).Messdaten.S = _Messung_Strecke
                                Me._Polarpunkte(Position_aktuell).Messdaten.R = _Messung_Richtung
                                Me._Polarpunkte(Position_aktuell).Messdaten.Z = _Messung_Zenit
                            Else
                                Me._Polarpunkte(Position_aktuell).Messdaten.S2 = _Messung_Strecke
                                Me._Polarpunkte(Position_aktuell).Messdaten.R2 = _Messung_Richtung
                                Me._Polarpunkte(Position_aktuell).Messdaten.Z2 = _Messung_Zenit
                            End If

                            _Messung_aktueller_NP_durchgeführt = True     'wird benötigt, um nur eine Messung auszulösen
                        End If
                    End If

                    ' Point-number check runs only with a point code selected and not while the
                    ' new-point display is being built.
                    If _Messung_Fehler Is Nothing AndAlso Me.cmbPunktcode.SelectedIndex <> -1 AndAlso Not _Neupunkt_Anzeige_wird_aufgebaut Then
                        Call Me.Neupunktnummer_vorhanden_prüfen()
                    End If

                    ' A failed or all-zero measurement sends focus back to the new-point number.
                    If _Messung_Fehler IsNot Nothing OrElse (_Messung_Richtung = 0 AndAlso _Messung_Strecke = 0 AndAlso _Messung_Zenit = 0) Then
                        Me.txtPNR_N.SetFocus()
                    End If

                    ' Channel-prism sequence. After the first measurement the user is asked to aim
                    ' at the upper prism, and OK sets the flag and starts the second measurement;
                    ' Cancel keeps only the first values. After the second measurement, or a
                    ' single upper-prism repeat, both flags are cleared before processing, so the
                    ' next point starts again with a first measurement.
                    If Me.Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kanalprisma AndAlso _Messung_Fehler Is Nothing AndAlso (_Messung_Richtung <> 0 OrElse _Messung_Strecke <> 0 OrElse _Messung_Zenit <> 0) Then
                        If _Messung_Kanalpunkt_oberes_Prisma OrElse _Messung_Kanalpunkt_Korrektur_Einzelprisma Then
                            _Messung_Kanalpunkt_oberes_Prisma = False
                            _Messung_Kanalpunkt_Korrektur_Einzelprisma = False
                            Call Kanalprisma_Messergebnisse_verarbeiten()
                        Else
                            Dim Meldung_Ausgabe As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Oberes Prisma anzielen", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                            If Meldung_Ausgabe = MsgBoxResult.Ok Then
                                _Messung_Kanalpunkt_oberes_Prisma = True
                                Call Messwerte_ermitteln_Start(False)
                            End If
                        End If
                    End If

                    ' A positive distance triggers the point-number search measurement.
                    If _Messung_Strecke > 0 Then
                        Call PNR_Suchmessung()
                    End If

                End If


                ' The measure buttons are refreshed only when the second detail page is the
                ' current one.
                If Me.DetailView1.Pages(1).IsCurrent Then
                    'Nach Messung: Fortsetzen noch möglich?
                    Call Messbuttons_anzeigen(True)
                End If

            Catch ex As Exception
                Funktionen.Fehlerdialog(ex, "Fehler bei der Verarbeitung des Messergebnisses!")
            End Try


        End If

        If Messung_läuft Then
            tmr_Messung.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Converts the angle difference to the reference into a lateral offset E. For example, field R
    ''' 100.0000, measured 100.0100 and S 50 give E = 50 * 0.01 / 63.662 ≈ 0.00785, appended as "
    ''' E=0.008".
    ''' </summary>
    Private Sub Messung_E_auswerten()
        'Messung mit mittlerer Vorlage auswerten
        'E = (Messung - Vorlage) * s / rho (rho in gon = 63.661977...)
        Dim Winkel_E As Double = (_Messung_Richtung - txtR.Value)
        Dim Entfernung As Double = txtS.Value
        Dim E As Double = Entfernung * Winkel_E / Global.NorbeTia.Basis.Konstanten.rho

        'Winkel "übertragen"
        txtR.Value = _Messung_Richtung

        ' The zenith angle is taken over only when the INI value reads exactly "1".
        If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Messung_E_Winkel) = "1" Then
            txtZ.Value = _Messung_Zenit
        End If

        ' The remark is passed through Bemerkung_E_Info_entfernen before a new E is appended. If E
        ' is exactly zero, nothing is appended.
        Me.txtBemerkungZielpunkt.Value = Bemerkung_E_Info_entfernen(Me.txtBemerkungZielpunkt.Value)

        If E <> 0 Then
            Me.txtBemerkungZielpunkt.Value = CStr(Me.txtBemerkungZielpunkt.Value & " E=" & E.ToString("0.000")).Trim
        End If

        ' Restores the measuring mode held in _Messmodus_E_Cache.
        Me.Messmodus = _Messmodus_E_Cache

    End Sub

    ''' <summary>
    ''' Takes two S/R/Z measurements to the channel-stick prisms. Both are reduced to horizontal
    ''' components (shifted by mittlere_Orientierung) and to vertical components. dFehlerUO returns
    ''' the configured prism spacing minus the measured spatial spacing. With Koordinaten_berechnen
    ''' True, Y/X/Z of the channel point are extrapolated from the second measurement. If an
    ''' exception occurs, the error dialog is shown and the ByRef outputs keep whatever they held at
    ''' that point.
    ''' </summary>
    Private Shared Sub Kanalprisma_berechne_Koordinaten_und_Fehler(ByVal S1 As Double, ByVal R1 As Double, ByVal Z1 As Double, ByVal S2 As Double, ByVal R2 As Double, ByVal Z2 As Double, Optional ByRef Y As Double = Nothing, Optional ByRef X As Double = Nothing, Optional ByRef Z As Double = Nothing, Optional ByRef dFehlerUO As Double = Nothing, Optional ByVal Koordinaten_berechnen As Boolean = True, Optional ByVal mittlere_Orientierung As Double = Nothing, Optional ByVal Reflektorhöhe As Double = 0.0)

        Try
            ' CDbl on the INI text throws on a non-numeric value, which ends in the error dialog.
            Dim dPrismenabstand As Double = CDbl(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Kanal_Prismenabstand))

            ' Angles are converted to radians only for ZweiteLage and then converted back. The
            ' trig calls below convert again per use.
            R1 = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R1)
            Z1 = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z1)
            R2 = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R2)
            Z2 = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z2)

            Funktionen.ZweiteLage(R1, Z1)
            Funktionen.ZweiteLage(R2, Z2)

            R1 = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(R1)
            Z1 = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Z1)
            R2 = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(R2)
            Z2 = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Z2)

            'Strecken der Messung oberes Prisma reduzieren 
            Dim RedStreckeLot1 As Double = Math.Sin(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z1)) * S1  'Reduzierte Strecke nach Z1
            Dim RedStreckeLotY1 As Double = Math.Sin(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R1 + mittlere_Orientierung)) * RedStreckeLot1      'y-1
            Dim RedStreckeLotX1 As Double = Math.Cos(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R1 + mittlere_Orientierung)) * RedStreckeLot1      'x-1
            Dim RedStreckeLotZ1 As Double = Math.Cos(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z1)) * S1  '1

            'Strecke der Messung unteres Prisma reduzieren 
            Dim RedStreckeLot2 As Double = Math.Sin(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z2)) * S2  'Reduzierte Strecke nach Z2
            Dim RedStreckeLotY2 As Double = Math.Sin(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R2 + mittlere_Orientierung)) * RedStreckeLot2  'y-2
            Dim RedStreckeLotX2 As Double = Math.Cos(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(R2 + mittlere_Orientierung)) * RedStreckeLot2   'x-2
            Dim RedStreckeLotZ2 As Double = Math.Cos(Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Z2)) * S2  '2

            'RTP mit Kanalprisma
            Dim dRichtung As Double
            Dim dFehlerRL As Double
            ' Richtungswinkel returns the horizontal distance dFehlerRL and the bearing dRichtung
            ' between the two reduced prism positions. dRichtung is later used directly in
            ' Sin/Cos.
            Call Funktionen.Richtungswinkel(dFehlerRL, dRichtung, RedStreckeLotY2, RedStreckeLotX2, RedStreckeLotY1, RedStreckeLotX1, False, Double.MaxValue) 'Kanalprisma
            Dim dFehlerUO_nach_X_RL As Double = Math.Abs(RedStreckeLotZ1 - RedStreckeLotZ2) 'Höhenunterschied der beiden Prismen

            ' Example: horizontal 0.600 and vertical 0.800 give a spatial spacing of 1.000, so
            ' with a configured spacing of 1.000, dFehlerUO = 0.
            Dim Kanal_Messung_Entfernung As Double = Global.NorbeTia.Basis.Funktionen.fns(Math.Sqrt(dFehlerRL ^ 2.0 + dFehlerUO_nach_X_RL ^ 2.0))
            dFehlerUO = dPrismenabstand - Kanal_Messung_Entfernung 'dFehlerUO: Fehler im Prismenabstand (Kanal)

            If Koordinaten_berechnen Then
                Dim reduzierte_Entfernung As Double
                Dim Strecke_bis_Kanalpunkt As Double

                Dim Kanalstabkonstante As Double = CDbl(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Kanal_Kanalstabkonstante))

                ' Only INI value "1" divides by the measured spacing. The ratios below then scale
                ' exactly to the measurement; otherwise the configured spacing is used.
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Kanal_FehlerVerteilen) = "1" Then
                    'Fehler verteilen
                    reduzierte_Entfernung = Kanal_Messung_Entfernung
                Else
                    'Fehler nicht verteilen
                    reduzierte_Entfernung = dPrismenabstand

                End If

                ' Example: stick constant 0.5, reflector height 0, spacing 1.0 and dFehlerRL 0.6
                ' give (0.5 + 0 + 1.0) * 0.6 / 1.0 = 0.9 along dRichtung from point 2.
                Strecke_bis_Kanalpunkt = (Kanalstabkonstante + Reflektorhöhe + reduzierte_Entfernung) * dFehlerRL / reduzierte_Entfernung
                Y = RedStreckeLotY2 + Math.Sin(dRichtung) * Strecke_bis_Kanalpunkt
                X = RedStreckeLotX2 + Math.Cos(dRichtung) * Strecke_bis_Kanalpunkt
                ' Same scaling on the vertical: 1.5 * 0.8 / 1.0 = 1.2 below Z2. Because the
                ' vertical difference is absolute, this term is always subtracted.
                Z = RedStreckeLotZ2 - (Kanalstabkonstante + Reflektorhöhe + reduzierte_Entfernung) * dFehlerUO_nach_X_RL / reduzierte_Entfernung
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Kanalprismen-Berechnung!")
        End Try

    End Sub

    ''' <summary>
    ''' Checks a completed channel-prism pair and lets the user decide how to continue. If neither
    ''' the spacing check nor the zenith check finds a problem, no message appears and nothing
    ''' further happens here.
    ''' </summary>
    Private Sub Kanalprisma_Messergebnisse_verarbeiten()
        Dim dFehlerUO As Double
        Try
            Dim dFehlertoleranzPrismenabstand As Double = CDbl(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Kanal_Fehlertoleranz))

            Dim aktueller_Polarpunkt As Polarpunkt = Me._Polarpunkte(Position_aktuell)
            Dim S1 As Double = aktueller_Polarpunkt.Messdaten.S
            Dim R1 As Double = aktueller_Polarpunkt.Messdaten.R
            Dim Z1 As Double = aktueller_Polarpunkt.Messdaten.Z
            Dim S2 As Double = aktueller_Polarpunkt.Messdaten.S2
            Dim R2 As Double = aktueller_Polarpunkt.Messdaten.R2
            Dim Z2 As Double = aktueller_Polarpunkt.Messdaten.Z2


            Dim Y As Double = 0.0, X As Double = 0.0, Z As Double = 0.0
            ' Only dFehlerUO is used. Coordinates are skipped and orientation and reflector height
            ' are passed as 0, since the spacing error does not depend on them.
            Call Kanalprisma_berechne_Koordinaten_und_Fehler(S1, R1, Z1, S2, R2, Z2, Y, X, Z, dFehlerUO, False, 0.0, 0.0)

            Dim Textspeicher As String = String.Empty
            ' Example: tolerance 0.005 and dFehlerUO -0.007 give 0.007 >= 0.005, so the message
            ' shows "Prismenfehler UO: -0.007!".
            If Math.Abs(dFehlerUO) >= dFehlertoleranzPrismenabstand Then
                Textspeicher &= "Prismenfehler UO: " & dFehlerUO.ToString("0.000") & "!" & Environment.NewLine & Environment.NewLine
            End If

            ' The second measurement (upper prism) having the larger zenith angle is reported as a
            ' warning.
            If aktueller_Polarpunkt.Messdaten.Z2 > aktueller_Polarpunkt.Messdaten.Z Then
                Textspeicher &= "Zenitwinkel oberes Prisma > unteres Prisma!"
            End If

            If Textspeicher <> String.Empty Then
                If Not _SRZ_Manuelle_Eingabe Then
                    ' Choice 0 adds the point, and 1 returns to the point-number field. Choice 2
                    ' repeats both measurements, because the caller already cleared the flags.
                    ' Choice 3 sets both flags, so only the upper prism is measured again and the
                    ' pair is then re-checked.
                    Dim Meldung_Ausgabe As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen(Textspeicher, 1, {"OK", "Abbrechen", "U + O neu messen", "O neu messen"}, -1)
                    Select Case Meldung_Ausgabe
                        Case 0
                            Call Me.cmdHinzu_Click(Me.cmdHinzu, New EventArgs)
                        Case 1
                            Me.DetailView1.SelectedItem = Me.txtPNR_N
                            Me.DetailView1.Focus()
                            Me.txtPNR_N.SetFocus()
                        Case 2
                            'Wiederholen mit Neumessung!
                            Call Messwerte_ermitteln_Start(False)
                        Case 3
                            'Wiederholen mit Neumessung des oberen Prismas!
                            _Messung_Kanalpunkt_Korrektur_Einzelprisma = True
                            _Messung_Kanalpunkt_oberes_Prisma = True
                            Call Messwerte_ermitteln_Start(False)
                    End Select
                Else
                    ' With manual R/S/Z entry there is nothing to remeasure, so only an OK message
                    ' is shown.
                    Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen(Textspeicher, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                End If
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Verarbeitung der Kanalprismen-Messwerte!")
        End Try
    End Sub

#End Region

End Class
