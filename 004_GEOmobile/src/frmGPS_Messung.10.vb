' Drives the stake-out screens of the GPS measuring form: it loads a target point by its point
' number, computes how far the current GPS position is from it, and shows the offsets with
' direction arrows. Initialisiere_Absteckungsmodus stores the target point, its position and its
' height in the shared fields _Absteckpunkt, _Absteckpunkt_Lage and _Absteckpunkt_Höhe.
' Absteckwerte_aktualisieren reads those fields, turns them into three offsets in the mode held by
' Absteckwerte_Bestimmungsart, and passes each offset to Absteckung_zeige_Messwert.
' Double.MinValue is used throughout as the "no value" marker and is shown as an empty field. The
' other routines prefill the input fields, open or close the device compass, and handle the cancel
' and accept buttons.
Option Explicit On

Imports NorbeTia.GPS
Imports NorbeTia.Platforminfo
Imports MideVo_Controls.Eigene_Klassen
Imports Resco.CustomKeyboard
Imports Resco.MessageBox
Imports Softlock
Imports Resco.Controls.CommonControls
Imports GEO_mobile.Basis.Funktionen
Imports GEO_mobile.Globale_Objekte

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Cancels the current stake-out. A running measurement is stopped first by calling the
    ''' start/stop handler directly, and only then is the measurement discarded, so the stop logic
    ''' runs before the data is thrown away. Focus then goes back to the point-number field.
    ''' </summary>
    Private Sub cmdAbsteckung_Abbrechen_Click(sender As Object, e As EventArgs) Handles cmdAbsteckung_Abbrechen.Click

        If Messung_läuft Then
            cmdMessung_StartStop_Absteckung_Click(Nothing, Nothing)
        End If
        _zuletzt_gemessene_PNR_Absteckung = ""
        Messung_Verwerfen(True)

        DetailView1.SelectedItem = txtPNR_N
    End Sub

    ''' <summary>
    ''' Clears the previous target, then looks up the point named in txtPNR_Absteckung. An empty
    ''' number or "0" counts as no target. The field's Tag decides whether current or old
    ''' coordinates are used. The display is refreshed in every case, so a lookup that fails still
    ''' shows the "not found" state.
    ''' </summary>
    Private Sub Initialisiere_Absteckungsmodus()
        Absteckpunkt_zurücksetzen()

        If Not txtPNR_Absteckung.Value Is Nothing AndAlso txtPNR_Absteckung.Value <> "" AndAlso txtPNR_Absteckung.Value <> "0" Then

            Dim PNR As String = CStr(txtPNR_Absteckung.Value)
            Dim Punkt_det As Punkt
            Dim Lage_det As Lage
            Dim Höhe_det As Höhe
            Dim Koordinatenart As Integer = -1
            Punkt_det = Ermittle_Punkt_zu_PNR(PNR, Koordinatenart)
            Lage_det = Nothing
            Höhe_det = Nothing
            ' When the point is not found, Lage_det stays Nothing and the target fields keep the
            ' values left by Absteckpunkt_zurücksetzen.
            If Not Punkt_det Is Nothing Then
                If Not txtPNR_Absteckung.Tag Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_det, Lage_det, Höhe_det, "", "", True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_det, Lage_det, Höhe_det, "", "", True, True, True)
                End If
            End If

            ' The target is only taken over when a position was found; a missing height is
            ' allowed, and Absteckwerte_aktualisieren then handles _Absteckpunkt_Höhe being
            ' Nothing.
            If Not Lage_det Is Nothing Then
                _Absteckpunkt = Punkt_det
                _Absteckpunkt_Lage = Lage_det
                _Absteckpunkt_Höhe = Höhe_det
                Absteckwerte_aktualisieren()
            End If

        End If

        Absteckpunkt_Koordinatenanzeige_aktualisieren()

    End Sub

    ''' <summary>
    ''' Shows the target coordinates in one of three states: no valid point number hides both header
    ''' items; a number with no stored position shows a red and yellow "nicht vorhanden!" label on
    ''' the Y item with X hidden; a found point shows both coordinates.
    ''' </summary>
    Private Sub Absteckpunkt_Koordinatenanzeige_aktualisieren()

        If txtPNR_Absteckung.Value Is Nothing OrElse txtPNR_Absteckung.Text.Trim = "" OrElse txtPNR_Absteckung.Text = "0" Then    'verschub => ungültige PNR
            HeaderAbstPkt_X.NewLine = False
            HeaderAbstPkt_Y.Visible = False
            HeaderAbstPkt_X.Visible = False
        Else
            If _Absteckpunkt Is Nothing OrElse _Absteckpunkt_Lage Is Nothing Then
                HeaderAbstPkt_Y.LabelBackColor = Drawing.Color.Red
                HeaderAbstPkt_Y.LabelForeColor = Drawing.Color.Yellow
                HeaderAbstPkt_Y.Label = "nicht vorhanden!"
                HeaderAbstPkt_X.NewLine = True
                ' Widens the label so the warning fits, scaled to the screen. For example, a
                ' factor of 1.5 gives 150 pixels.
                HeaderAbstPkt_Y.LabelWidth = CInt(100 * Skalierungsfaktor_X)
                HeaderAbstPkt_Y.Visible = True
                HeaderAbstPkt_X.Visible = False

                If ist_Hochformat_Bildschirm() Then
                    HeaderAbstPkt_Y.Label = "n. vorhanden!"
                End If
            Else
                HeaderAbstPkt_Y.LabelBackColor = Drawing.Color.Transparent

                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
                PNR_Eingabefeld_PunktInfo(HeaderAbstPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Absteckpunkt_Lage)
                HeaderAbstPkt_X.NewLine = False
                HeaderAbstPkt_Y.LabelWidth = -1
                HeaderAbstPkt_Y.Visible = True
                HeaderAbstPkt_X.Visible = True
            End If
        End If

        ' This portrait block runs after both branches, so it overrides any LabelWidth set above.
        ' A width of -1 or 100 times the scale factor becomes 85 in portrait.
        If ist_Hochformat_Bildschirm() Then
            HeaderAbstPkt_Y.LabelWidth = 85
            HeaderAbstPkt_Y.ItemWidth = 90
        End If
    End Sub

    ''' <summary>
    ''' Prefills antenna height, SY and remark. If the current position is the last GPS point, the
    ''' values come from the live input fields. Otherwise they come from the last stored point in
    ''' _GPS_Punkte.
    ''' </summary>
    Private Sub Absteckung_Felder_vorbelegen()

        txtAbsteckung_Antennenhöhe.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtAntennenhöhe.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).Antennenhöhe)

        txtAbsteckung_SY.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtSY.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).SY)

        txtAbsteckung_Bemerkung.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtBemerkungZielpunkt.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).Bemerkung)

        _Schrägmessung_Absteckung_durchgeführt = False


        ' A fixed GNSS antenna height, meaning any value that is not NaN, replaces whatever was
        ' prefilled above.
        If Not Double.IsNaN(GNSS_fixe_Antennenhöhe) Then
            txtAbsteckung_Antennenhöhe.Value = GNSS_fixe_Antennenhöhe
        End If

        ' Photos of a previous stake-out are dropped, and the camera button is updated to match
        ' the empty list.
        _Foto_Dateinamen_Absteckung.Clear()
        Kamera_Button_anpassen()

    End Sub

    ''' <summary>
    ''' Same prefill as Absteckung_Felder_vorbelegen, but for the axis stake-out fields, its
    ''' oblique-measurement flag and its own photo list.
    ''' </summary>
    Private Sub Achsabsteckung_Felder_vorbelegen()

        txtAchsabsteckung_Antennenhöhe.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtAntennenhöhe.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).Antennenhöhe)

        txtAchsabsteckung_SY.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtSY.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).SY)

        txtAchsabsteckung_Bemerkung.Value = If(Position_aktuell = _GPS_Punkte.Count - 1, txtBemerkungZielpunkt.Value, _GPS_Punkte(_GPS_Punkte.Count - 1).Bemerkung)

        _Schrägmessung_Achsabsteckung_durchgeführt = False


        If Not Double.IsNaN(GNSS_fixe_Antennenhöhe) Then
            txtAchsabsteckung_Antennenhöhe.Value = GNSS_fixe_Antennenhöhe
        End If

        _Foto_Dateinamen_Achsabsteckung.Clear()
        Kamera_Button_anpassen()

    End Sub

    ''' <summary>
    ''' Opens the compass through the driver that matches the detected device type. Device types not
    ''' listed here do nothing.
    ''' </summary>
    Private Shared Sub Kompass_initialisieren()
        Select Case Platforminfo.Gerätetyp
            Case Platforminfo.mögliche_Gerätetypen.Fujitsu_Siemens_Point_4600, Platforminfo.mögliche_Gerätetypen.Trimble_Ranger_3eX_2004
                Trimble_Ranger3.CompassOpen(1)
            Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                GETAC_PS_336.CompassOpen()
        End Select
    End Sub
    ''' <summary>
    ''' Closes the compass through the driver that matches the device type. Like the open routine,
    ''' it does nothing for unlisted device types.
    ''' </summary>
    Private Shared Sub Kompass_deinitialisieren()
        Select Case Platforminfo.Gerätetyp
            Case Platforminfo.mögliche_Gerätetypen.Fujitsu_Siemens_Point_4600, Platforminfo.mögliche_Gerätetypen.Trimble_Ranger_3eX_2004
                Trimble_Ranger3.CompassClose()
            Case Platforminfo.mögliche_Gerätetypen.GETAC_PS_336
                GETAC_PS_336.CompassClose()
        End Select
    End Sub

    ''' <summary>
    ''' Setting the mode also switches hardware on compass devices: Nord opens the compass and every
    ''' other mode closes it. The mode button shows the icon whose index equals the mode value. The
    ''' exception is Nord on a compass device, where Kompass_aktualisieren(-1) draws the button
    ''' instead.
    ''' </summary>
    Private Property Absteckwerte_Bestimmungsart As Absteckwerte_mögliche_Bestimmungsarten
        Get
            Return _Absteckwerte_Bestimmungsart
        End Get
        Set(value As Absteckwerte_mögliche_Bestimmungsarten)
            _Absteckwerte_Bestimmungsart = value
            If Geräteinformationen.unterstützt_Kompass Then
                If value = Absteckwerte_mögliche_Bestimmungsarten.Nord Then
                    Kompass_initialisieren()
                Else
                    Kompass_deinitialisieren()
                End If
            End If
            If Not Geräteinformationen.unterstützt_Kompass OrElse
               Geräteinformationen.unterstützt_Kompass AndAlso value <> Absteckwerte_mögliche_Bestimmungsarten.Nord Then
                cmdAbsteckmodus.MaxStretchImageSize = New System.Drawing.Size(CInt(32 * Skalierungsfaktor_X), CInt(64 * Skalierungsfaktor_Y))
                cmdAbsteckmodus.ImageDefault = ImageList_Absteckmodi.Images(value)
                cmdAbsteckmodus.ImageVgaDefault = ImageList_Absteckmodi.Images(value)
            Else
                Kompass_aktualisieren(-1)

            End If

        End Set
    End Property

    ''' <summary>
    ''' Computes the stake-out offsets DQ, DL and DZ between the current antenna position and the
    ''' target, and shows them. All three start at Double.MinValue, so any offset the code cannot
    ''' compute is shown as an empty field.
    ''' </summary>
    Private Sub Absteckwerte_aktualisieren()
        Dim Delta_DQ As Double = Double.MinValue
        Dim Delta_DL As Double = Double.MinValue
        Dim Delta_DZ As Double = Double.MinValue


        If Not _Absteckpunkt_Lage Is Nothing Then
            ' The current position is corrected by the antenna height typed in the stake-out
            ' field.
            Dim Absteckung_Koordinaten As PNR_gemittelte_Koordinaten = ermittle_Koordinaten_zu_aktueller_Position(txtAbsteckung_Antennenhöhe.Value)

            ' If X or Y is zero, the position is treated as unusable and the horizontal offsets
            ' stay at the MinValue marker.
            If Absteckung_Koordinaten.X <> 0 AndAlso Absteckung_Koordinaten.Y <> 0 Then

                ' A point shift given by distance and direction is applied as precomputed dY and
                ' dX to the measured position before any offset is formed.
                If _Punktverschub_Strecke <> 0 OrElse _Punktverschub_Richtung <> 0 Then
                    Absteckung_Koordinaten.Y += _Punktverschub_dY
                    Absteckung_Koordinaten.X += _Punktverschub_dX
                End If

                Select Case _Absteckwerte_Bestimmungsart
                    ' Nord mode uses plain coordinate differences, target minus current. Example:
                    ' target Y 100.50 and current Y 100.20 give DQ = +0.30, which shows arrow
                    ' image 2.
                    Case Absteckwerte_mögliche_Bestimmungsarten.Nord
                        Delta_DQ = _Absteckpunkt_Lage.Y - Absteckung_Koordinaten.Y
                        Delta_DL = _Absteckpunkt_Lage.X - Absteckung_Koordinaten.X
                        If Not _Absteckpunkt_Höhe Is Nothing Then
                            Delta_DZ = _Absteckpunkt_Höhe.ci - Absteckung_Koordinaten.Z
                        Else
                            ' Without a target height, DZ holds the measured Z itself rather than
                            ' a difference.
                            Delta_DZ = Absteckung_Koordinaten.Z
                        End If
                    ' The sun modes rotate the offset into a frame aligned with a sun angle
                    ' computed for the current position. Richtungswinkel returns the horizontal
                    ' distance in Lot_Rechts and the bearing to the target in Lot_Hoch.
                    Case Absteckwerte_mögliche_Bestimmungsarten.Sonne, Absteckwerte_mögliche_Bestimmungsarten.Sonne_plus_180_Grad
                        Dim Sonnenwinkel As Double = Funktionen.GPS.Absteckung_Sonnenwinkel(Absteckung_Koordinaten)
                        Dim Lot_Rechts As Double
                        Dim Lot_Hoch As Double


                        Richtungswinkel(Lot_Rechts, Lot_Hoch, Absteckung_Koordinaten.Y, Absteckung_Koordinaten.X, _Absteckpunkt_Lage.Y, _Absteckpunkt_Lage.X, False, Double.MaxValue)

                        ' The sun angle is scaled by the factor 180/162 before it is used as the
                        ' reference direction.
                        Dim Sonnenwinkel_GPS As Double = Sonnenwinkel * (180 / 162)

                        Dim Rücksetzen_Antenne_auf_Sonne As Boolean = False
                        ' For this antenna type, the antenna's own bearing replaces the sun angle
                        ' once the target is at least the configured distance away. The INI value
                        ' has its "." replaced by "," before CDbl converts it.
                        If Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Antennentyp = GPS_Antenne_Basis.mögliche_Antennentypen.Alrinor_SmartAntenna Then
                            Dim Entf_ab_welcher_Antenne_richtungsgebend As Double = CDbl(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.ALRINOR_Antennenrichtung_ab_Entfernung).Replace(".", ","))
                            If Lot_Rechts >= Entf_ab_welcher_Antenne_richtungsgebend Then
                                Sonnenwinkel_GPS = GPS_Antenne.Richtungswinkel
                                Rücksetzen_Antenne_auf_Sonne = True
                            End If
                            ' The special icon at index 4 marks that the antenna bearing is in
                            ' use. Otherwise the normal icon for the mode is restored.
                            If Rücksetzen_Antenne_auf_Sonne Then
                                cmdAbsteckmodus.ImageDefault = ImageList_Absteckmodi.Images(4)
                                cmdAbsteckmodus.ImageVgaDefault = ImageList_Absteckmodi.Images(4)
                            Else
                                cmdAbsteckmodus.ImageDefault = ImageList_Absteckmodi.Images(_Absteckwerte_Bestimmungsart)
                                cmdAbsteckmodus.ImageVgaDefault = ImageList_Absteckmodi.Images(_Absteckwerte_Bestimmungsart)
                            End If
                        End If


                        ' Sonne_plus_180_Grad adds 200 to the reference angle. The offset is
                        ' dropped when the antenna bearing is in use.
                        Dim Sonnenwinkel_plus_180_Grad As Double = If(_Absteckwerte_Bestimmungsart = Absteckwerte_mögliche_Bestimmungsarten.Sonne_plus_180_Grad, 200, 0)
                        If Rücksetzen_Antenne_auf_Sonne Then Sonnenwinkel_plus_180_Grad = 0

                        ' The bearing is converted, reduced by the reference direction and
                        ' converted back. DQ and DL are then the sine and cosine parts of the
                        ' distance. Example: if the bearing equals the reference, the angle is 0,
                        ' DQ = 0 and DL equals the full distance.
                        Dim Winkel_DQ As Double = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Lot_Hoch) - (Sonnenwinkel_GPS + Sonnenwinkel_plus_180_Grad))

                        Delta_DQ = Math.Sin(Winkel_DQ) * Lot_Rechts
                        Delta_DL = Math.Cos(Winkel_DQ) * Lot_Rechts

                        If Not _Absteckpunkt_Höhe Is Nothing Then
                            Delta_DZ = _Absteckpunkt_Höhe.ci - Absteckung_Koordinaten.Z
                        Else
                            Delta_DZ = Absteckung_Koordinaten.Z
                        End If
                    ' Axis mode uses the same rotation, with the user-given
                    ' _Absteckwerte_Bezugsrichtung as the reference direction.
                    Case Absteckwerte_mögliche_Bestimmungsarten.beliebige_Achse
                        Dim Lot_Rechts As Double
                        Dim Lot_Hoch As Double

                        Richtungswinkel(Lot_Rechts, Lot_Hoch, Absteckung_Koordinaten.Y, Absteckung_Koordinaten.X, _Absteckpunkt_Lage.Y, _Absteckpunkt_Lage.X, False, Double.MaxValue)

                        Dim Winkel_DQ As Double = Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(Lot_Hoch) - _Absteckwerte_Bezugsrichtung)

                        Delta_DQ = Math.Sin(Winkel_DQ) * Lot_Rechts
                        Delta_DL = Math.Cos(Winkel_DQ) * Lot_Rechts

                        If Not _Absteckpunkt_Höhe Is Nothing Then
                            Delta_DZ = _Absteckpunkt_Höhe.ci - Absteckung_Koordinaten.Z
                        Else
                            Delta_DZ = Absteckung_Koordinaten.Z
                        End If
                End Select
            End If

            ' With oblique measurement in static mode, the antenna height is also taken off DZ.
            ' This step runs even when the horizontal offsets were skipped.
            If Not GPS_Antenne Is Nothing AndAlso GPS_Antenne.Verwendet_Schrägmessung AndAlso GPS_Antenne.Unterstützt_StatischenModus Then
                Delta_DZ -= txtAbsteckung_Antennenhöhe.Value
            End If

            ' In pure Z mode, DZ shows the measured height, whatever was computed before.
            If AbsteckungZModus = eAbsteckungZ.Z Then
                Delta_DZ = Absteckung_Koordinaten.Z
            End If

        End If

        Absteckung_zeige_Messwert(HeaderAbsteckungDQ, Delta_DQ)
        Absteckung_zeige_Messwert(HeaderAbsteckungDL, Delta_DL)
        Absteckung_zeige_Messwert(HeaderAbsteckungDZ, Delta_DZ)

        ' The offsets are shown first and the difference panel is refreshed afterwards. The view
        ' is then invalidated so the new arrow images are redrawn.
        Absteckung_Differenzen_anzeigen(True)

        DetailView1.Invalidate()

    End Sub
    ''' <summary>
    ''' Writes one offset into the header item passed in, which is matched by reference identity.
    ''' Only the six stake-out and axis stake-out items are handled; any other item is ignored. The
    ''' number is shown as an absolute value with three decimals, and its sign is shown only by the
    ''' arrow image. MinValue shows an empty field, and als_ungültig_anzeigen shows "-.---". In both
    ''' of those cases Wert is set to 0, so no arrow is drawn.
    ''' </summary>
    Private Sub Absteckung_zeige_Messwert(ByRef HeaderAbsteckungDelta As Resco.Controls.DetailView.Item, ByVal Wert As Double, Optional ByVal als_ungültig_anzeigen As Boolean = False)

        If HeaderAbsteckungDelta Is HeaderAbsteckungDQ OrElse HeaderAbsteckungDelta Is HeaderAbsteckungDL OrElse
                                       HeaderAbsteckungDelta Is HeaderAbsteckungDZ Then
            If HeaderAbsteckungDelta Is HeaderAbsteckungDQ Then
                If Not als_ungültig_anzeigen Then
                    If Wert <> Double.MinValue Then
                        HeaderAbsteckungDQ.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                    Else
                        HeaderAbsteckungDQ.Text = ""
                        Wert = 0
                    End If
                Else
                    HeaderAbsteckungDQ.Text = "-.---"
                    Wert = 0
                End If

                ' A positive DQ shows arrow 2 and a negative DQ shows arrow 1. The axis stake-out
                ' uses the opposite pair for DQ.
                If Wert > 0 Then
                    HeaderAbsteckungDQPic.Image = CType(ImageList_Pfeile.Images(2), System.Drawing.Bitmap)
                ElseIf Wert < 0 Then
                    HeaderAbsteckungDQPic.Image = CType(ImageList_Pfeile.Images(1), System.Drawing.Bitmap)
                Else
                    HeaderAbsteckungDQPic.Image = Nothing
                End If
            ElseIf HeaderAbsteckungDelta Is HeaderAbsteckungDL Then
                If Not als_ungültig_anzeigen Then
                    If Wert <> Double.MinValue Then
                        HeaderAbsteckungDL.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                    Else
                        HeaderAbsteckungDL.Text = ""
                        Wert = 0
                    End If
                Else
                    HeaderAbsteckungDL.Text = "-.---"
                    Wert = 0
                End If

                ' DL and DZ use arrows 3 and 0. For the axis DL the pair is swapped, while the
                ' axis DZ keeps the same mapping as here.
                If Wert > 0 Then
                    HeaderAbsteckungDLPic.Image = CType(ImageList_Pfeile.Images(3), System.Drawing.Bitmap)
                ElseIf Wert < 0 Then
                    HeaderAbsteckungDLPic.Image = CType(ImageList_Pfeile.Images(0), System.Drawing.Bitmap)
                Else
                    HeaderAbsteckungDLPic.Image = Nothing
                End If
            ElseIf HeaderAbsteckungDelta Is HeaderAbsteckungDZ Then
                If AbsteckungZModus = eAbsteckungZ.DeltaZ Then

                    If Not als_ungültig_anzeigen Then
                        If Wert <> Double.MinValue Then
                            HeaderAbsteckungDZ.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                        Else
                            HeaderAbsteckungDZ.Text = ""
                            Wert = 0
                        End If
                    Else
                        HeaderAbsteckungDZ.Text = "-.---"
                        Wert = 0
                    End If

                    If Wert > 0 Then
                        HeaderAbsteckungDZPic.Image = CType(ImageList_Pfeile.Images(3), System.Drawing.Bitmap)
                    ElseIf Wert < 0 Then
                        HeaderAbsteckungDZPic.Image = CType(ImageList_Pfeile.Images(0), System.Drawing.Bitmap)
                    Else
                        HeaderAbsteckungDZPic.Image = Nothing
                    End If
                Else
                    ' nur Z Modus
                    If Wert = 0 OrElse Wert = Double.MinValue Then
                        HeaderAbsteckungDZ.Text = ""
                    Else
                        HeaderAbsteckungDZ.Value = Global.NorbeTia.Basis.Funktionen.fns(Wert).ToString("0.000")
                    End If
                    HeaderAbsteckungDZPic.Image = Nothing
                End If
            End If
        Else
            ' Axis stake-out items follow the same rules as above, with their own Z-mode setting
            ' AchsabsteckungZModus.
            If HeaderAbsteckungDelta Is HeaderAchsabsteckungDQ OrElse HeaderAbsteckungDelta Is HeaderAchsabsteckungDL OrElse HeaderAbsteckungDelta Is HeaderAchsabsteckungDZ Then
                If HeaderAbsteckungDelta Is HeaderAchsabsteckungDQ Then
                    If Not als_ungültig_anzeigen Then
                        If Wert <> Double.MinValue Then
                            HeaderAchsabsteckungDQ.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                        Else
                            HeaderAchsabsteckungDQ.Text = ""
                            Wert = 0
                        End If
                    Else
                        HeaderAchsabsteckungDQ.Text = "-.---"
                        Wert = 0
                    End If

                    If Wert > 0 Then
                        HeaderAchsabsteckungDQPic.Image = CType(ImageList_Pfeile.Images(1), System.Drawing.Bitmap)
                    ElseIf Wert < 0 Then
                        HeaderAchsabsteckungDQPic.Image = CType(ImageList_Pfeile.Images(2), System.Drawing.Bitmap)
                    Else
                        HeaderAchsabsteckungDQPic.Image = Nothing
                    End If
                ElseIf HeaderAbsteckungDelta Is HeaderAchsabsteckungDL Then
                    If Not als_ungültig_anzeigen Then
                        If Wert <> Double.MinValue Then
                            HeaderAchsabsteckungDL.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                        Else
                            HeaderAchsabsteckungDL.Text = ""
                            Wert = 0
                        End If
                    Else
                        HeaderAchsabsteckungDL.Text = "-.---"
                        Wert = 0
                    End If

                    If Wert > 0 Then
                        HeaderAchsabsteckungDLPic.Image = CType(ImageList_Pfeile.Images(0), System.Drawing.Bitmap)
                    ElseIf Wert < 0 Then
                        HeaderAchsabsteckungDLPic.Image = CType(ImageList_Pfeile.Images(3), System.Drawing.Bitmap)
                    Else
                        HeaderAchsabsteckungDLPic.Image = Nothing
                    End If
                ElseIf HeaderAbsteckungDelta Is HeaderAchsabsteckungDZ Then
                    If AchsabsteckungZModus = eAchsabsteckungZ.DeltaZ Then

                        If Not als_ungültig_anzeigen Then
                            If Wert <> Double.MinValue Then
                                HeaderAchsabsteckungDZ.Value = Global.NorbeTia.Basis.Funktionen.fns(Math.Abs(Wert)).ToString("0.000")
                            Else
                                HeaderAchsabsteckungDZ.Text = ""
                                Wert = 0
                            End If
                        Else
                            HeaderAchsabsteckungDZ.Text = "-.---"
                            Wert = 0
                        End If

                        If Wert > 0 Then
                            HeaderAchsabsteckungDZPic.Image = CType(ImageList_Pfeile.Images(3), System.Drawing.Bitmap)
                        ElseIf Wert < 0 Then
                            HeaderAchsabsteckungDZPic.Image = CType(ImageList_Pfeile.Images(0), System.Drawing.Bitmap)
                        Else
                            HeaderAchsabsteckungDZPic.Image = Nothing
                        End If
                    Else ' nur Z Modus
                        ' As in the stake-out Z mode, a value of exactly 0 is indistinguishable
                        ' from no value here and leaves the field blank.
                        If Wert = 0 OrElse Wert = Double.MinValue Then
                            HeaderAchsabsteckungDZ.Text = ""
                        Else
                            HeaderAchsabsteckungDZ.Value = Global.NorbeTia.Basis.Funktionen.fns(Wert).ToString("0.000")
                        End If
                        HeaderAchsabsteckungDZPic.Image = Nothing
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Transfers the current stake-out to the target points. If the transfer returns False while
    ''' page 2 is shown and the view does not have focus, focus goes to the accept button. The last
    ''' staked-out point number is cleared whether or not the transfer succeeded.
    ''' </summary>
    Private Sub cmdAbsteckung_Übernehmen_Click(sender As Object, e As EventArgs) Handles cmdAbsteckung_Übernehmen.Click
        If Not Aktuelle_Absteckung_zu_Zielpunkten_übertragen(True) AndAlso Not DetailView1.Focused AndAlso DetailView1.CurrentPageIndex = 2 Then
            cmdAbsteckung_Übernehmen.Focus()
        End If
        _zuletzt_gemessene_PNR_Absteckung = ""
    End Sub

End Class
