' Handles stake-out on the polar point form. It loads the point to set out and computes the
' horizontal distance and direction from the station to it, plus a zenith angle when the settings
' ask for one. It then compares a measurement with that target and shows transverse, longitudinal
' and height offsets with arrow images. Initialisiere_Absteckungsmodus resets the state, fills
' _Absteckpunkt, _Absteckpunkt_Lage and _Absteckpunkt_Höhe, and calls Absteckwerte_rechnen.
' Measurements reach _Messung_Strecke, _Messung_Richtung and _Messung_Zenit from a triggered
' measurement, the tracking loop, manual S/R/Z entry or the drive-to button. The shared flag
' Messung_läuft makes the handlers beep instead of starting a second measurement or drive.
Option Explicit On
Imports System.Threading
Imports NorbeTia.GPS
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Formeln
Imports NorbeTia.Tachymeter
Imports MideVo_Controls.ColorButton_MideVo
Imports NorbeTia.Basis
Imports NorbeTia.Platforminfo
Imports Resco.Controls
Imports Resco.Controls.DetailView

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Private Variablen"

#End Region

#Region "Screen Layout"

#End Region

#Region "Funktionen/Subs"
    ''' <summary>
    ''' Shows the stake-out point's Y and X coordinates in two header items. When a point number is
    ''' entered but no point with a position is loaded, a red warning appears in the Y item instead.
    ''' Without a usable point number both items are hidden.
    ''' </summary>
    Private Sub Absteckpunkt_Koordinatenanzeige_aktualisieren()

        'PNR
        If txtPNR_Absteckung.Value IsNot Nothing AndAlso txtPNR_Absteckung.Text.Trim <> "" AndAlso txtPNR_Absteckung.Text <> "0" Then
            'Object wird nur dann übergeben, wenn ein Punkt existiert. Ansonsten wird er Nothing übergeben und es gibt schon keine Koordinaten mehr.
            If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                HeaderAbstPkt_Y.LabelBackColor = Color.Red
                HeaderAbstPkt_Y.LabelForeColor = Color.Yellow

                'Text festlegen
                HeaderAbstPkt_Y.Label = "nicht vorhanden!"
                ' In the warning case the X item is hidden and the Y label is widened so the text
                ' fits; in portrait the label is shortened.
                HeaderAbstPkt_X.NewLine = True
                HeaderAbstPkt_Y.LabelWidth = CInt(100 * Globale_Objekte.Skalierungsfaktor_X)
                HeaderAbstPkt_Y.Visible = True
                HeaderAbstPkt_X.Visible = False
                If ist_Hochformat_Bildschirm() Then
                    HeaderAbstPkt_Y.Label = "n. vorhanden!"
                End If
            Else
                HeaderAbstPkt_Y.LabelBackColor = Color.Transparent
                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
                HeaderAbstPkt_X.NewLine = False
                HeaderAbstPkt_Y.LabelWidth = -1 'Standardlänge des Headers (damit es nicht gequetscht wird)
                HeaderAbstPkt_Y.Visible = True
                HeaderAbstPkt_X.Visible = True
            End If
        Else
            HeaderAbstPkt_X.NewLine = False
            HeaderAbstPkt_Y.Visible = False
            HeaderAbstPkt_X.Visible = False
        End If

        ' Runs after both branches, so in portrait these fixed widths override whatever width was
        ' set above, including -1 and the scaled 100.
        If ist_Hochformat_Bildschirm() Then
            'Bei Hochformat muss die LabelWidth breiter sein, ansonsten wird der text nicht richtig angezeigt
            HeaderAbstPkt_Y.LabelWidth = 85
            HeaderAbstPkt_Y.ItemWidth = 90
        End If
    End Sub

    ''' <summary>
    ''' Clears the loaded point, the displayed distance, direction and offsets, and the collected
    ''' photo names. The point fields are Nothing before the refresh, so a point number still in the
    ''' field shows the "nicht vorhanden!" warning until a point is loaded again.
    ''' </summary>
    Private Sub Absteckpunkt_zurücksetzen()

        _Absteckpunkt = Nothing
        _Absteckpunkt_Lage = Nothing
        _Absteckpunkt_Höhe = Nothing

        Absteckpunkt_Koordinatenanzeige_aktualisieren()

        HeaderAbsteckungStrecke.Text = ""
        HeaderAbsteckungRichtung.Text = ""

        Absteckung_zeige_Messwert(HeaderAbsteckungDQ, 0)
        Absteckung_zeige_Messwert(HeaderAbsteckungDL, 0)
        Absteckung_zeige_Messwert(HeaderAbsteckungDZ, 0)

        _Foto_Dateinamen_Absteckung.Clear()

    End Sub

    ''' <summary>
    ''' Order matters: the reset runs first, then the optional prefill, which also empties the point
    ''' number. With Felder_vorbelegen the lookup below is therefore skipped, and only the reset
    ''' display remains.
    ''' </summary>
    Private Sub Initialisiere_Absteckungsmodus(ByVal Felder_vorbelegen As Boolean)

        Absteckpunkt_zurücksetzen()

        If Felder_vorbelegen Then
            Absteckung_Felder_vorbelegen()
            txtPNR_Absteckung.Value = "" 'PNR leeren
        End If

        ' Previous measurement values are kept only when they were taken for the point number now
        ' entered; otherwise they are discarded and the offset rows are hidden.
        If _zuletzt_gemessene_PNR_Absteckung = "" OrElse Not (txtPNR_Absteckung.Value = _zuletzt_gemessene_PNR_Absteckung) Then
            Messwerte_verwerfen()
            Absteckung_Differenzen_anzeigen(False)
        End If

        If txtPNR_Absteckung.Value IsNot Nothing AndAlso Not (txtPNR_Absteckung.Value = "") AndAlso Not (txtPNR_Absteckung.Value = "0") Then 'NICHT 0 SETZEN. DANN KLAPPT ES AUCH MIT PUNKT-ID!
            Dim iPNR As String = txtPNR_Absteckung.Value

            Dim myId As Integer = -1
            Dim Absteckpunkt_DB As Punkt = Ermittle_Punkt_zu_PNR(iPNR, myId)
            Dim Absteckungslage As Lage = Nothing : Dim Absteckungshöhe As Höhe = Nothing
            If Absteckpunkt_DB IsNot Nothing Then

                ' The field's Tag chooses the coordinate set: when it is false the current
                ' position and height are used, otherwise the old ones.
                If Not txtPNR_Absteckung.Tag Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Absteckpunkt_DB, Absteckungslage, Absteckungshöhe, "", "", True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Absteckpunkt_DB, Absteckungslage, Absteckungshöhe, "", "", True, True, True)
                End If

                ' A point without a position is not loaded, so the fields stay Nothing and the
                ' refresh shows the warning. A missing height alone is accepted.
                If Absteckungslage IsNot Nothing Then
                    _Absteckpunkt = Absteckpunkt_DB : _Absteckpunkt_Lage = Absteckungslage : _Absteckpunkt_Höhe = Absteckungshöhe
                    Absteckwerte_rechnen()
                End If
            End If
        End If
        Absteckpunkt_Koordinatenanzeige_aktualisieren()
    End Sub

    ''' <summary>
    ''' Acquires a measurement, then computes and shows the offsets. Manual S/R/Z entry takes
    ''' precedence over tracking. Suchmessung_bereits_durchgeführt skips acquisition and recomputes
    ''' with the values already in _Messung_Strecke, _Messung_Richtung and _Messung_Zenit.
    ''' </summary>
    Private Sub Absteckwerte_ermitteln_berechnen_und_anzeigen(ByVal Trackingmodus As Boolean, ByVal Suchmessung_bereits_durchgeführt As Boolean)
        If Messung_läuft = True Then Beep() : Exit Sub

        Absteckung_Differenzen_anzeigen(False)
        If Not Suchmessung_bereits_durchgeführt Then 'Wenn Suchmessung bereits vorhanden, dann diese nicht wiederholen!!!
            If Not _SRZ_Manuelle_Eingabe Then
                If Not Trackingmodus Then

                    Cursor_Waitcursor()
                    'Hier wird die Messung gestartet
                    Messwerte_ermitteln_Start(True) 'NUR AUSLÖSEN (TRIGGERN), NICHT MITWARTEN, da sonst auch hier wieder ein Lock sichtbar ist!!

                    ' Polls every 20 ms while pumping window messages, so the form stays
                    ' responsive until Messung_läuft clears or the measurement thread reports
                    ' completion.
                    While Messung_läuft = True AndAlso _Messung_Thread_abgeschlossen = False
                        System.Threading.Thread.Sleep(20)
                        System.Windows.Forms.Application.DoEvents()
                    End While

                Else
                    'Trackingmodus (Iteratives Anfahren)
                    _Trackingmodus_abbrechen = False
                    ' Tracking disables the form and every stake-out button and sets Messung_läuft
                    ' itself. Handlers that check the flag therefore beep instead of starting
                    ' anything.
                    DetailView1.Enabled = False
                    Messung_läuft = True
                    _Messung_im_Absteckungmodus = True

                    cmdAbsteckung_I.Enabled = False
                    cmdAbsteckung_R.Enabled = False
                    cmdAbsteckung_Übernehmen.Enabled = False
                    cmdAbsteckung_Abbrechen.Enabled = False
                    cmdAbsteckung_T.Enabled = False

                    Cursor_Waitcursor()
                    'Problem: Wenn die Messung nicht am Ausgangsort beendet wird, so stürzt das CE ab!
                    Application.DoEvents()

                    If Globale_Objekte.Tachymetertreiber.Trackingmodus_einschalten() Then
                        Cursor_Default()

                        ' During the loop the T button is the only stake-out button enabled, and
                        ' it receives focus.
                        cmdAbsteckung_T.Enabled = True
                        cmdAbsteckung_T.Focus()

                        Dim myAktualisiere_InterfaceWatch As New Stopwatch
                        myAktualisiere_InterfaceWatch.Start()

                        ' Each pass copies the instrument's latest S, R and Z, recomputes silently
                        ' so missing data raises no message box, and sleeps 20 ms. The loop ends
                        ' when the instrument leaves tracking or _Trackingmodus_abbrechen becomes
                        ' true.
                        While Globale_Objekte.Tachymetertreiber.Trackingmodus_aktiv = True AndAlso _Trackingmodus_abbrechen = False
                            _Messung_Strecke = Globale_Objekte.Tachymetertreiber.Trackingmodus_S
                            _Messung_Richtung = Globale_Objekte.Tachymetertreiber.Trackingmodus_R
                            _Messung_Zenit = Globale_Objekte.Tachymetertreiber.Trackingmodus_Z
                            'Ermittelten Messwert anzeigen
                            Absteckung_Differenzen_anzeigen(True)
                            'Absteckwerte rechnen
                            Absteckwerte_rechnen(True)
                            'Warten und Anzeige aktualisieren
                            If myAktualisiere_InterfaceWatch.ElapsedMilliseconds > 500 Then
                                ' Alternates the text between "MESSUNG" and empty every 500 ms, so
                                ' it blinks while tracking runs.
                                HeaderMessungAbsteckmodus.Text = If(HeaderMessungAbsteckmodus.Text = "", "MESSUNG", "")
                                myAktualisiere_InterfaceWatch.Reset() : myAktualisiere_InterfaceWatch.Start()
                            End If
                            System.Threading.Thread.Sleep(20)
                            System.Windows.Forms.Application.DoEvents()
                        End While
                        myAktualisiere_InterfaceWatch.Stop()

                        'Wird der Trackingmodus vom Anwender verlassen, so wird er auch am Tachymeter ausgeschaltet
                        Globale_Objekte.Tachymetertreiber.Trackingmodus_ausschalten()

                    Else
                        ' Tracking is also switched off on the failure path before the message is
                        ' shown.
                        Globale_Objekte.Tachymetertreiber.Trackingmodus_ausschalten()
                        cmdAbsteckung_T.Enabled = True

                        Cursor_Default()
                        Messagebox_mit_Standardbuttons_anzeigen("Trackingmodus konnte nicht aktiviert werden!" & Environment.NewLine & Environment.NewLine & "Bitte überprüfen Sie ggf. die Verbindung und ob das Prisma gefunden bzw. eingeloggt werden kann.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                    End If

                    ' Re-enables the controls and clears Messung_läuft. The T button was already
                    ' re-enabled in both branches above.
                    DetailView1.Enabled = True

                    Messung_läuft = False

                    cmdAbsteckung_I.Enabled = True
                    cmdAbsteckung_R.Enabled = True
                    cmdAbsteckung_Übernehmen.Enabled = True
                    cmdAbsteckung_Abbrechen.Enabled = True

                End If
            Else
                'S,R,Z-Eingabe
                Dim myS As Double = _Absteckung_manuelleEingabe_letzterWert_S : Dim myR As Double = _Absteckung_manuelleEingabe_letzterWert_R : Dim myZ As Double = _Absteckung_manuelleEingabe_letzterWert_Z
                If SRZ_über_manuelle_Eingabe_abfragen(myS, myR, myZ, "") Then
                    _Messung_Strecke = myS
                    _Messung_Richtung = myR
                    _Messung_Zenit = myZ

                    'SRZ merken. Dann kann ich viel einfacher nach Festlegung der zugehörigen X-/Y- und Z-Koordinaten neue Punkte anlegen!!!
                    _Absteckung_manuelleEingabe_letzterWert_S = myS
                    _Absteckung_manuelleEingabe_letzterWert_R = myR
                    _Absteckung_manuelleEingabe_letzterWert_Z = myZ

                End If
            End If
        End If
        ' Runs after every route, including a cancelled entry or an aborted tracking session. This
        ' non-silent call shows a message box when station or point data is missing.
        Absteckung_Differenzen_anzeigen(True)
        Absteckwerte_rechnen()
        Cursor_Default()
        If _Absteckung_Strecke > 0 Then
            If Trackingmodus = True Then
                cmdAbsteckung_I.Focus()
            Else
                cmdAbsteckung_Übernehmen.Focus()
            End If
        Else
            If Trackingmodus = True Then
                cmdAbsteckung_T.Focus()
            Else
                Select Case Messmodus
                    Case Global.NorbeTia.Tachymeter.Parameter.Messmodus.TM_kleinste_Winkelaenderung
                        cmdAbsteckung_R.Focus()
                    Case Global.NorbeTia.Tachymeter.Parameter.Messmodus.TM_permanent_und_DeltaS
                        cmdAbsteckung_I.Focus()
                    Case Else
                        cmdAbsteckung_R.Focus()
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Computes the target distance, direction and zenith angle from the station, and the three
    ''' offsets when a measured distance exists. It returns False without computing when a required
    ''' position is missing. _Verarbeite_Tastendruck is True only while the method runs, and every
    ''' exit resets it.
    ''' </summary>
    Private Function Absteckwerte_rechnen(Optional ByVal Silent As Boolean = False) As Boolean
        Dim Zielstrecke As Double = 0
        Dim Zielrichtung As Double = 0
        Dim ZielLageObject As Ortho = Nothing
        Dim StandpunktLageObjekt As Ortho = Nothing
        Dim X As Double = 0 : Dim Y As Double = 0 : Dim h As Double = 0
        _Verarbeite_Tastendruck = True
        ' Without a station position the method can continue only in free stationing, where the
        ' station gets fixed local coordinates.
        If _Standpunkt_Lage Is Nothing AndAlso chkFreieStationierung.Checked = False Then
            If Not Silent Then Messagebox_mit_Standardbuttons_anzeigen("Standpunktdaten nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            _Verarbeite_Tastendruck = False
            Return False
        End If

        If _Absteckpunkt_Lage Is Nothing Then
            If Not Silent Then Messagebox_mit_Standardbuttons_anzeigen("Absteckpunktdaten nicht vorhanden!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            _Verarbeite_Tastendruck = False
            Return False
        End If
        If _Standpunkt_Lage IsNot Nothing Then
            X = _Standpunkt_Lage.X : Y = _Standpunkt_Lage.Y 'Stationierer Standpunkt laden
            If _Standpunkt_Höhe IsNot Nothing Then
                h = _Standpunkt_Höhe.ci
            End If
        Else
            ' Fixed local station X 5000, Y 1000, height 100. The same values are used after the
            ' transformation below.
            X = 5000 : Y = 1000 : h = 100 'Stationierer Standpunkt laden
        End If 'Standpunkt
        ' Ortho takes Y before X, as in the target constructors below.
        StandpunktLageObjekt = New Ortho(Y, X, h)
        'Soll Punkt laden
        If _Absteckpunkt_Höhe IsNot Nothing Then
            ZielLageObject = New Ortho(_Absteckpunkt_Lage.Y, _Absteckpunkt_Lage.X, _Absteckpunkt_Höhe.ci)
        Else
            ZielLageObject = New Ortho(_Absteckpunkt_Lage.Y, _Absteckpunkt_Lage.X, 0)
        End If
        'FehlerquadrateAusgleichAufrufen
        If Not _Trafo_durchgeführt AndAlso chkFreieStationierung.Checked AndAlso Fortgesetzte_Messung_Zielpunkte_vorhanden() Then

            Cursor_Waitcursor()

            'Objekt erzeugen, falls nötig
            If myfrmTransformation Is Nothing Then myfrmTransformation = New frmTransformation
            Berechnen(True)

            Cursor_Default()

        End If
        If chkFreieStationierung.Checked AndAlso _Trafo_durchgeführt Then
            Dim y_roh As Double = ZielLageObject.Y
            Dim x_roh As Double = ZielLageObject.X
            Dim z_roh As Double = 0 : If _Absteckpunkt_Höhe IsNot Nothing Then z_roh = _Absteckpunkt_Höhe.ci

            ' Residuals are applied to the grid coordinates before they are transformed back.
            myfrmTransformation.Restklaffen_anbringen_Einzelpunkt(x_roh, y_roh, -1)

            ' Inverts the similarity transformation Y = tp1 + tpa·y + tpo·x, X = tp2 + tpa·x −
            ' tpo·y. The new y depends on the x just computed, so these two lines must stay in
            ' this order. Example: tpa 1, tpo 0, tp1 200, tp2 300 turn target X 310, Y 205 into x
            ' 10, y 5. The height shift is removed as well.
            x_roh = (myfrmTransformation.TrafoVar.tpa * x_roh + myfrmTransformation.TrafoVar.tpo * y_roh - myfrmTransformation.TrafoVar.tpa * myfrmTransformation.TrafoVar.tp2 - myfrmTransformation.TrafoVar.tpo * myfrmTransformation.TrafoVar.tp1) / (myfrmTransformation.TrafoVar.tpa ^ 2 + myfrmTransformation.TrafoVar.tpo ^ 2)
            y_roh = (y_roh - myfrmTransformation.TrafoVar.tp1 - myfrmTransformation.TrafoVar.tpo * x_roh) / myfrmTransformation.TrafoVar.tpa
            z_roh = z_roh - myfrmTransformation.TrafoVar.Hoehenver

            ' The target is now in the instrument's local system. The station is moved to local
            ' 5000/1000/100, so distance and direction come out directly in that system and no
            ' orientation is subtracted below.
            ZielLageObject.X = x_roh
            ZielLageObject.Y = y_roh
            ZielLageObject.Z = z_roh

            'Orientierung aus Trafo übernehmen
            StandpunktLageObjekt.X = 5000
            StandpunktLageObjekt.Y = 1000
            StandpunktLageObjekt.Z = 100

        End If
        'Nur horizontale Strecke!!!!
        Richtungswinkel(Zielstrecke, Zielrichtung, StandpunktLageObjekt, ZielLageObject, False)
        _Absteckung_Strecke = Zielstrecke : _Absteckung_Absteckrichtung = Zielrichtung
        ' In normal stationing, subtracting the mean orientation (gon) turns the grid bearing into
        ' a horizontal circle reading.
        If Not chkFreieStationierung.Checked Then
            _Absteckung_Absteckrichtung = Zielrichtung - Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(_letzte_mittlere_Orientierung)
        End If
        _Absteckung_Absteckrichtung = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(_Absteckung_Absteckrichtung)
        ' Wraps the direction once into 0..400 gon: −30 becomes 370, and 430 becomes 30.
        If _Absteckung_Absteckrichtung < 0 OrElse _Absteckung_Absteckrichtung > 400 Then _Absteckung_Absteckrichtung = _Absteckung_Absteckrichtung - (400 * (Math.Sign(_Absteckung_Absteckrichtung)))
        'Und der Zenitwinkel
        _Absteckung_Zenitwinkel = 100 'Nur Libellieren, daher in die Waagrechte fahren

        ' Only with the Hz_V_anfahren setting, a nonzero distance and both heights is the zenith
        ' angle aimed at the target height. Example: height difference 1.0 m, instrument and
        ' reflector heights both 1.5 m, distance 10 m gives atan(0.1) = 6.3451 gon, so the zenith
        ' angle is 93.6549 gon.
        If Globale_Objekte.Parameter.Sollwertabsteckung_Interpretiert = Globale_Objekte.Projekt_Parameter.Sollwertabsteckung_mögliche_Werte.Hz_V_anfahren AndAlso _Absteckung_Strecke <> 0 AndAlso _Absteckpunkt_Höhe IsNot Nothing AndAlso _Standpunkt_Höhe IsNot Nothing Then
            _Absteckung_Zenitwinkel = Global.NorbeTia.Basis.Funktionen.fnr(100 - Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Math.Atan(((ZielLageObject.Z - StandpunktLageObjekt.Z) - txtInstrumentenhöhe.Value + txtAbsteckung_RH.Value) / Zielstrecke)))
        End If

        'Und die Winkelanzeigewerte
        HeaderAbsteckungStrecke.Value = Global.NorbeTia.Basis.Funktionen.fns(Zielstrecke).ToString("0.000")
        HeaderAbsteckungRichtung.Value = Global.NorbeTia.Basis.Funktionen.fnr(_Absteckung_Absteckrichtung).ToString("0.0000")
        'Nun die Zustellwerte errechnen
        'Dq Dl Dz rechnen und ausgeben

        If _Messung_Strecke <> 0 Then

            'Strecken und Winkelwerte rechnen

            Dim Messrichtung_orientiert As Double
            Dim DifferenzStrecke As Double = 1
            Dim MessungStrecke As Double
            Dim MessungRichtung As Double
            Dim MessungZenit As Double
            Dim MessungStrecke_orig As Double

            MessungStrecke = _Messung_Strecke : MessungRichtung = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(_Messung_Richtung) : MessungZenit = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(_Messung_Zenit) 'Richtung und Strecke ist immer in Gradmaß. Nie in Bogenmaß

            ' Longitudinal and lateral eccentricities are applied only when entered as nonzero,
            ' before the horizontal distance is derived.
            If txtAbsteckung_LEH.Value <> 0 Then Global.NorbeTia.Basis.Funktionen.ExzAusLin(CDbl(txtAbsteckung_LEH.Value), MessungStrecke, MessungZenit, Globale_Objekte.Parameter.LinExzArt_ist_schräg)
            If txtAbsteckung_SE.Value <> 0 Then Global.NorbeTia.Basis.Funktionen.ExzAusSeit(CDbl(txtAbsteckung_SE.Value), MessungStrecke, MessungRichtung, MessungZenit)

            ' Reduces the slope distance to horizontal with sin(zenith) and applies the scale
            ' factor Rechenparameter.QStr.
            MessungStrecke_orig = MessungStrecke * Math.Sin(MessungZenit) * Rechenparameter.QStr

            Dim Zielhöhe As Double = 0

            If _Absteckpunkt_Höhe IsNot Nothing AndAlso _Standpunkt_Höhe IsNot Nothing Then

                ' Prism height is station height plus instrument height plus the vertical
                ' component minus reflector height. DeltaZ mode shows target minus prism, positive
                ' when the target is higher. The other mode shows the prism height itself. Without
                ' both heights the value stays 0.
                Dim HInstPrisma As Double = _Standpunkt_Höhe.ci + txtInstrumentenhöhe.Value + (Math.Cos(MessungZenit) * MessungStrecke) - txtAbsteckung_RH.Value

                If AbsteckungZModus = eAbsteckungZ.DeltaZ Then
                    Zielhöhe = _Absteckpunkt_Höhe.ci - HInstPrisma
                Else
                    Zielhöhe = HInstPrisma
                End If

            End If
            Dim StandpunktOrientierung As Double = _letzte_mittlere_Orientierung
            Dim ZielX As Double = _Absteckpunkt_Lage.X, ZielY As Double = _Absteckpunkt_Lage.Y

            ' After the transformation, station, target and orientation 0 all refer to the local
            ' system, consistent with the target direction above. DifferenzStrecke stays 1 on
            ' every path.
            If chkFreieStationierung.Checked AndAlso _Trafo_durchgeführt Then
                X = 5000 : Y = 1000
                ZielX = ZielLageObject.X : ZielY = ZielLageObject.Y
                DifferenzStrecke = 1 : StandpunktOrientierung = 0
            End If

            Messrichtung_orientiert = MessungRichtung + Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(StandpunktOrientierung)
            ' The measured prism position uses sine for Y and cosine for X, the same convention as
            ' the bearings. AbsteckpunktDistanz is therefore the station-to-prism horizontal
            ' distance.
            Dim MessungY As Double = Y + (Math.Sin(Messrichtung_orientiert) * MessungStrecke_orig) * DifferenzStrecke
            Dim MessungX As Double = X + (Math.Cos(Messrichtung_orientiert) * MessungStrecke_orig) * DifferenzStrecke
            Dim AbsteckpunktDistanz As Double = Math.Sqrt((Y - MessungY) ^ 2 + (X - MessungX) ^ 2)

            Dim KopflotDistanzZumPunkt As Double = 0
            Dim LotDistanzZumPunkt As Double

            If AbsteckpunktDistanz > 0 Then

                Dim rechnerohB As Double = (((MessungX - X) / AbsteckpunktDistanz))
                Dim rechnerechstB As Double = (((MessungY - Y) / AbsteckpunktDistanz))
                ' The Y component is a divisor below, so an exact zero is replaced by 1e-12.
                If rechnerechstB = 0 Then rechnerechstB = 0.000000000001

                ' Splits the station-to-target vector into a part across the line of sight (a
                ' cross product) and a part along it, minus the prism distance. Example: unit
                ' vector 0.6/0.8, prism distance 10, target ΔX 8.2, ΔY 12.6 gives transverse 7.56
                ' − 6.56 = 1.0 and longitudinal (12.6 − 0.6)/0.8 − 10 = 5.0.
                KopflotDistanzZumPunkt = (rechnerohB * (ZielY - Y) - rechnerechstB * (ZielX - X)) / ((rechnerohB ^ 2 + rechnerechstB ^ 2))

                LotDistanzZumPunkt = ((ZielY - Y) - (rechnerohB * KopflotDistanzZumPunkt)) / rechnerechstB - AbsteckpunktDistanz
            End If

            'Strecken und Winkelwerte aufbereiten
            If _Tachymeter_ist_Telemetrietachymeter Then
                ' For telemetry tachymeters both horizontal offsets change sign unless the INI
                ' value is "1". The height offset keeps its sign.
                If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Telemetrie_vom_Standpunkt) <> "1" Then
                    KopflotDistanzZumPunkt = KopflotDistanzZumPunkt * -1
                    LotDistanzZumPunkt = LotDistanzZumPunkt * -1
                End If
            End If

            Absteckung_zeige_Messwert(HeaderAbsteckungDQ, KopflotDistanzZumPunkt)
            Absteckung_zeige_Messwert(HeaderAbsteckungDL, LotDistanzZumPunkt)
            Absteckung_zeige_Messwert(HeaderAbsteckungDZ, Zielhöhe)

            DetailView1.Invalidate()
        End If

        _Verarbeite_Tastendruck = False

        Return True

    End Function

    ''' <summary>
    ''' Rounds with fns and shows the absolute value, while an arrow image carries the sign. The
    ''' item is only compared by reference to choose the row; any item other than DQ and DL is
    ''' treated as the height row.
    ''' </summary>
    Private Sub Absteckung_zeige_Messwert(ByRef HeaderAbsteckungDelta As Resco.Controls.DetailView.Item, ByVal Wert As Double)

        Wert = Global.NorbeTia.Basis.Funktionen.fns(Wert)
        If HeaderAbsteckungDelta Is HeaderAbsteckungDQ Then
            ' Zero appears as 0.000 while the arrow image is visible, and as blank otherwise.
            If HeaderAbsteckungDQPic.Visible OrElse Wert <> 0 Then
                HeaderAbsteckungDQ.Value = Math.Abs(Wert).ToString("0.000")
            Else : HeaderAbsteckungDQ.Value = ""
            End If
            ' DQ uses image 2 for positive and image 1 for negative; DL and DeltaZ use images 3
            ' and 0. Zero removes the image.
            If Wert > 0 Then
                HeaderAbsteckungDQPic.Image = ImageList_Pfeile.Images.Item(2)
            ElseIf Wert < 0 Then
                HeaderAbsteckungDQPic.Image = ImageList_Pfeile.Images.Item(1)
            Else
                HeaderAbsteckungDQPic.Image = Nothing
            End If
        ElseIf HeaderAbsteckungDelta Is HeaderAbsteckungDL Then
            If HeaderAbsteckungDLPic.Visible OrElse Wert <> 0 Then
                HeaderAbsteckungDL.Value = Math.Abs(Wert).ToString("0.000")
            Else : HeaderAbsteckungDL.Value = ""
            End If
            If Wert > 0 Then
                HeaderAbsteckungDLPic.Image = ImageList_Pfeile.Images.Item(3)
            ElseIf Wert < 0 Then
                HeaderAbsteckungDLPic.Image = ImageList_Pfeile.Images.Item(0)
            Else
                HeaderAbsteckungDLPic.Image = Nothing
            End If
        Else 'z
            If AbsteckungZModus = eAbsteckungZ.DeltaZ Then
                If HeaderAbsteckungDZPic.Visible OrElse Wert <> 0 Then
                    HeaderAbsteckungDZ.Value = Math.Abs(Wert).ToString("0.000")
                Else : HeaderAbsteckungDZ.Value = ""
                End If
                If Wert > 0 Then
                    HeaderAbsteckungDZPic.Image = ImageList_Pfeile.Images.Item(3)
                ElseIf Wert < 0 Then
                    HeaderAbsteckungDZPic.Image = ImageList_Pfeile.Images.Item(0)
                Else
                    HeaderAbsteckungDZPic.Image = Nothing
                End If
            Else
                ' In absolute-height mode, 0 or Double.MinValue shows "-", so a real height of
                ' exactly 0 also shows "-". No arrow is shown in this mode.
                If Wert = 0 OrElse Wert = Double.MinValue Then
                    HeaderAbsteckungDZ.Text = "-"
                Else
                    HeaderAbsteckungDZ.Value = Global.NorbeTia.Basis.Funktionen.fns(Wert).ToString("0.000")
                End If
                HeaderAbsteckungDZPic.Image = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Drives the instrument to the computed zenith angle, direction and horizontal stake-out
    ''' distance. Nothing happens without a tachymeter driver.
    ''' </summary>
    Private Sub cmdAbsteckung_Anfahren_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdAbsteckung_Anfahren.Clicked
        If Globale_Objekte.Tachymetertreiber Is Nothing Then Exit Sub
        If _Tachymeter_unterstützt_Anfahren = False Then
            Messagebox_mit_Standardbuttons_anzeigen("Tachymeter unterstützt kein Anfahren!", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))
            ' After the message, selection and focus return to this button.
            DetailView1.SelectedItem = cmdAbsteckung_Anfahren
            DetailView1.Focus()
            cmdAbsteckung_Anfahren.SetFocus()
        Else
            If Messung_läuft = True Then Beep() : Exit Sub
            ' und anfahren unter Angabe der gewünschten HorSt, HorRi und Schrägstrecke
            Cursor_Waitcursor()
            Globale_Objekte.Tachymetertreiber.Anfahren(_Absteckung_Zenitwinkel, _Absteckung_Absteckrichtung, _Absteckung_Strecke)
            Cursor_Default()
            ' The target distance and direction are stored as the measured values; _Messung_Zenit
            ' keeps its previous value.
            _Messung_Strecke = _Absteckung_Strecke
            _Messung_Richtung = _Absteckung_Absteckrichtung
            'Endwerte für Übernahme anzeigen
            Absteckung_Differenzen_anzeigen(False)
            If Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.TM_permanent_und_DeltaS Then
                'Barcodeeingabe => immer zur Strecke! (Ansonsten wird weiter angefahren!)
                cmdAbsteckung_I.Focus()
            Else
                cmdAbsteckung_R.Focus()
            End If

        End If
    End Sub

#End Region

End Class
