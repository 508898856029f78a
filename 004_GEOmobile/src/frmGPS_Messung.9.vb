' Reads and writes the calculation steps behind a GPS survey form, lets the user pick points from
' a point matrix, resolves typed point numbers to points with position and height, and resets the
' stake-out state. Saving follows a fixed chain: Berechnung_zu_aktuellem_Punkt_Speichern creates
' the calculation on first use, then its starting-values step, and only then stores the current
' GPS point as a step, whose ID is written back onto the point. Punkt_im_Punktspeicher_speichern
' runs that chain before it touches the global point store. The shared flag
' _Verarbeite_Tastendruck is raised while point dialogs are open, which makes the LostFocus
' handlers return without doing anything.
Option Explicit On

Imports VB = Microsoft.VisualBasic

Imports System.Math

Imports Resco.Controls
Imports Resco.Controls.DetailView

Imports GEO_mobile.Punktmatrix
Imports NorbeTia.Tachymeter

Imports MideVo_Controls

Partial Public Class frmGPS_Messung
    Inherits MideVo_Controls.Form


#Region "Berechnungsschritte Einlesen"

    ''' <summary>
    ''' Restores the topography mode and the two axis stake-out point fields from a starting-values
    ''' step. It reverses Berechnung_Ausgangswerte_Speichern. A read error only shows a dialog, and
    ''' the LostFocus calls at the end still run on whatever the fields hold by then.
    ''' </summary>
    Private Sub Lese_Berechnungsschritt_Ausgangswerte(ByVal Schritt As Berechnungsschritt)

        ' A stored True selects index 1 and False selects index 0, matching the save at 130, which
        ' stores True exactly when index 1 is selected.
        cmbTopografieModus.SelectedIndex = If(Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Topographie), 1, 0)

        Try
            txtSG_Punkt_A.Value = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1)
            ' The Tag is assigned after the check call, from the stored old-point flag. The
            ' overload at 239 later reads that Tag to choose between the current and the old
            ' position and height of the point.
            Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(Schritt, Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1, Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1_ist_Altpunkt)
            txtSG_Punkt_A.Tag = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1_ist_Altpunkt)
            txtSG_Punkt_E.Value = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2)
            Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(Schritt, Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2, Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2_ist_Altpunkt)
            txtSG_Punkt_E.Tag = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2_ist_Altpunkt)
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Lesen der Ausgangswerte der Berechnung!")
        End Try

        ' Setting Value in code raises no LostFocus event, so the handler is called directly. This
        ' makes the restored numbers go through the same processing as values typed by the user.
        txtPNR_LostFocus(txtSG_Punkt_A, New ItemEventArgs)
        txtPNR_LostFocus(txtSG_Punkt_E, New ItemEventArgs)

    End Sub

    ''' <summary>
    ''' Builds a GPS_Punkt field by field from a stored step. It is the reading counterpart of
    ''' GPS.GPS_Punkt_als_Berechnungsschritt, and it is Shared, so it reads no form state.
    ''' </summary>
    Private Shared Function Lese_Berechnungsschritt_GPS_Punkt(ByVal Schritt As Berechnungsschritt) As GPS_Punkt
        Dim GP As New GPS_Punkt(0)

        GP.PNR = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
        GP.Punktcode_SelectedIndex = CType(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index), Berechnungsschritt.mögliche_Punktcodes)
        GP.ABM = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
        GP.DES = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
        GP.GST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
        GP.KST = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
        GP.SH = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Sollhöhe)
        GP.Bemerkung = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung)
        GP.Bemerkung_intern = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung_intern)
        GP.OA = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
        ' The combo index is not stored in the step. It is derived from the stored OA value
        ' through the helper.
        GP.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(GP.OA)
        GP.SY = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
        GP.X_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate)
        GP.Y_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate)
        GP.Z_Koordinate = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate)
        GP.Antennenhöhe = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Antennenhöhe)
        ' The epoch count is stored as a number, so CInt rounds it back to an integer, for example
        ' 12.0 becomes 12.
        GP.Anzahl_der_Epochen = CInt(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Anzahl_der_Epochen))
        ' CDate parses the stored text, and text that is not a valid date raises an exception that
        ' reaches the caller.
        GP.Datum = CDate(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_Datum))
        ' Several quality values are read as Double and turned back into text with CStr, so
        ' formatting may differ from the original text, for example "1.50" comes back as "1.5".
        GP.Genauigkeit_Höhe = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Genauigkeit_Höhe))
        GP.SV = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_SV))
        GP.VRS = Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GPS_VRS)
        GP.X_Koordinate_GPS = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_X_Koordinate)
        GP.Y_Koordinate_GPS = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Y_Koordinate)
        GP.Z_Koordinate_GPS = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Z_Koordinate)
        GP.Geoidundulation = Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_Geoidundulation)
        GP.HDOP = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_HDOP))
        GP.VDOP = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_VDOP))
        GP.PDOP = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_PDOP))
        GP.KQ2D = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_2D))
        GP.KQ3D = CStr(Schritt.hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.GPS_KQ_3D))
        GP.Schrägmessung_durchgeführt = Schritt.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Schrägmessung)
        GP.Linienerfassungen = Linienerfassung.FromXMLString(Schritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen))
        GP.Foto_Dateinamen = Foto_Dateinamen_aus_Berechnungsschritt_ermitteln(Schritt)
        GP.BerechnungsschrittID = Schritt.ID
        Lese_Berechnungsschritt_GPS_Punkt = GP

    End Function

#End Region

#Region "Programm Menü"

    ''' <summary>
    ''' Saves the current point's calculation step first. Unless saving is switched off, it then
    ''' pushes the point into the global point store. An empty point number skips the counters. A
    ''' number of "0" leaves before counting. Every other number increases both counters, even when
    ''' the point is not stored.
    ''' </summary>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As GPS_Punkt, ByVal Messungen_gemittelt As Boolean)
        Berechnung_zu_aktuellem_Punkt_Speichern()
        If Not Nicht_Speichern Then
            Dim BerücksichtigeNeupunkt As Boolean = False
            If NP.PNR.Trim <> "" Then
                If NP.PNR.Trim = "0" Then Exit Sub
                ' Neubestimmung always qualifies the point. Ignorieren qualifies it only when
                ' measurements are averaged and averaged coordinates exist for this number. Every
                ' other code leaves the flag False.
                Select Case NP.Punktcode_SelectedIndex
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        BerücksichtigeNeupunkt = True
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                        If Messungen_gemittelt AndAlso _PNR_gemittelte_Koordinaten.ContainsKey(NP.PNR) Then BerücksichtigeNeupunkt = True
                End Select
                Anzahl_Punkte_berechnet += 1
                NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
                ' A point whose X or Y is exactly 0 is not written to the store, although it was
                ' already counted.
                If BerücksichtigeNeupunkt AndAlso NP.X_Koordinate <> 0 AndAlso NP.Y_Koordinate <> 0 Then
                    Dim PunktAusMessung As Punkt
                    ' These stay -1 unless averaged coordinates are found, and they are passed to
                    ' the conversion either way.
                    Dim Y As Double = -1, X As Double = -1, Z As Double = -1
                    If Messungen_gemittelt Then
                        Dim K As PNR_gemittelte_Koordinaten = Me._PNR_gemittelte_Koordinaten(NP.PNR)
                        If Not K Is Nothing Then
                            Y = K.Y : X = K.X : Z = K.Z
                        End If
                    End If
                    PunktAusMessung = Funktionen.GPS.GPS_Neupunkt_zu_GeoIntPunkt(NP, Y, X, Z)
                    Punkt_Global_aktualisieren(PunktAusMessung, False, False, -1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates and saves the calculation only once, and only when the measurement stack index is
    ''' positive. Its name is that index as text, for example index 7 gives "7". With index 0
    ''' nothing is created.
    ''' </summary>
    Private Sub Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing AndAlso MeßstapelIndex > 0 Then
            _Berechnung_zum_Bearbeiten = New Berechnung(CStr(MeßstapelIndex), Berechnung.Typdefinitionen.GPS_erfassen)
            _Berechnung_zum_Bearbeiten.Speichern()
        End If
    End Sub

    ''' <summary>
    ''' Reuses the cached starting-values step, or creates one for the current calculation. It
    ''' writes the topography flag and both stake-out fields with their old-point Tags, then saves.
    ''' </summary>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        Try
            Dim Schritt As Berechnungsschritt = _Berechnung_Ausgangswerte
            If _Berechnung_Ausgangswerte Is Nothing Then
                Schritt = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte)
            End If
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Topographie, CStr(cmbTopografieModus.SelectedIndex = 1))
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1, txtSG_Punkt_A.Value)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1_ist_Altpunkt, txtSG_Punkt_A.Tag)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2, txtSG_Punkt_E.Value)
            Schritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2_ist_Altpunkt, txtSG_Punkt_E.Tag)
            Schritt.Speichern(Nothing)
            ' The step is cached only after a successful save. After an exception the cache is
            ' unchanged, so a step that was new is created again on the next call.
            _Berechnung_Ausgangswerte = Schritt
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Speichern der Ausgangswerte der Berechnung!")
        End Try
    End Sub

    ''' <summary>
    ''' Persists the point at Position_aktuell as a calculation step. It first makes sure the
    ''' calculation and its starting values exist, because the point step is bound to the
    ''' calculation.
    ''' </summary>
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()
        If _Berechnung_Ausgangswerte Is Nothing Then
            Berechnung_Ausgangswerte_Speichern()
        ElseIf _Berechnung_Ausgangswerte.hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Topographie) <> (cmbTopografieModus.SelectedIndex = 1) Then
            _Berechnung_Ausgangswerte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Topographie, CStr(cmbTopografieModus.SelectedIndex = 1))
            _Berechnung_Ausgangswerte.Speichern(Nothing)
        End If
        Dim Schritt As Berechnungsschritt = GPS.GPS_Punkt_als_Berechnungsschritt(_GPS_Punkte(Position_aktuell), _Berechnung_zum_Bearbeiten)
        Schritt.Speichern(Nothing)
        ' The new step ID is stored on the point so that it keeps a reference to its persisted
        ' step.
        _GPS_Punkte(Position_aktuell).BerechnungsschrittID = Schritt.ID
    End Sub

#End Region

#Region "Punktmatrix Punktwahl"

    ''' <summary>
    ''' Shared click handler for five point buttons. It opens the point matrix, takes the selection
    ''' and writes it into the field that belongs to the clicked button.
    ''' </summary>
    Private Sub cmdPNR_Clicked(ByVal sender As System.Object, ByVal e As ItemEventArgs) Handles cmdPNR_N.Clicked, cmdPNR_Absteckung.Clicked, cmdSG_Punkt_A.Clicked, cmdSG_Punkt_E.Clicked, cmdSG_Punkt_N.Clicked
        ' While the flag is set, the LostFocus handlers at 228, 234 and 240 return at once, so
        ' focus leaving a field for the dialog triggers no lookup or prompt.
        _Verarbeite_Tastendruck = True
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        Dim gesuchte_Punktcodes As String() = Nothing
        ' Button A shows only points with codes "A" or "E", and button E shows only "E". The other
        ' buttons pass Nothing, which applies no code filter.
        If sender Is cmdSG_Punkt_A Then
            gesuchte_Punktcodes = New String() {"A", "E"}
        ElseIf sender Is cmdSG_Punkt_E Then
            gesuchte_Punktcodes = New String() {"E"}
        End If
        ' Button A asks for two points, the start and end of the axis. Every other button asks for
        ' one.
        myfrmPunktmatrix.ReInit(Punkte, If(sender Is cmdSG_Punkt_A, 2, 1), True, True, False, gesuchte_Punktcodes, 0, Berechnung.Typdefinitionen.Dateibeginn)
        ' Loads the current GPS points, and on the axis page the axis line, into the matrix before
        ' it is shown.
        Berechnungszoom_initialisieren()
        myfrmPunktmatrix.ShowDialog()
        ' The flag is cleared before the explicit LostFocus calls below, otherwise those calls
        ' would return without doing anything.
        _Verarbeite_Tastendruck = False
        Dim Gewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' For the single-point buttons a selection is used only when exactly one point was chosen.
        ' Otherwise focus goes back to the field so the user can type a number.
        If sender IsNot cmdSG_Punkt_A Then
            If sender Is cmdPNR_N Then
                If Gewählte_Punkte.Count = 1 Then
                    txtPNR_N.Value = Gewählte_Punkte.Item(0).Punkt.Punktnummer
                    txtPNR_N.Tag = Gewählte_Punkte.Item(0).ist_Altpunkt
                    txtPNR_N_LostFocus(txtPNR_N, Nothing)
                End If
                DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_N : txtPNR_N.SetFocus()
            ElseIf sender Is cmdSG_Punkt_E Then
                If Gewählte_Punkte.Count = 1 Then
                    txtSG_Punkt_E.Value = Gewählte_Punkte.Item(0).Punkt.Punktnummer
                    txtSG_Punkt_E.Tag = Gewählte_Punkte.Item(0).ist_Altpunkt
                    txtPNR_LostFocus(txtSG_Punkt_E, Nothing)
                    cmdMessung_StartStop_SG.Focus()
                Else
                    DetailView1.Focus()
                    DetailView1.SelectedItem = txtSG_Punkt_E : txtSG_Punkt_E.SetFocus()
                End If
            ElseIf sender Is cmdSG_Punkt_N Then
                If Gewählte_Punkte.Count = 1 Then
                    ' This field gets no follow-up LostFocus call, so its number is not processed
                    ' further here.
                    txtSG_Punkt_N.Value = Gewählte_Punkte.Item(0).Punkt.Punktnummer
                    txtSG_Punkt_N.Tag = Gewählte_Punkte.Item(0).ist_Altpunkt
                End If
                DetailView1.Focus()
                DetailView1.SelectedItem = txtSG_Punkt_N : txtSG_Punkt_N.SetFocus()
            ElseIf sender Is cmdPNR_Absteckung Then
                If Gewählte_Punkte.Count = 1 Then
                    txtPNR_Absteckung.Value = Gewählte_Punkte.Item(0).Punkt.Punktnummer
                    txtPNR_Absteckung.Tag = Gewählte_Punkte.Item(0).ist_Altpunkt
                    txtPNR_Absteckung_LostFocus(txtPNR_Absteckung, Nothing)
                    cmdMessung_StartStop_Absteckung.Focus()
                Else
                    DetailView1.Focus()
                    DetailView1.SelectedItem = txtPNR_Absteckung : txtPNR_Absteckung.SetFocus()
                End If
            End If
        Else
            ' Exactly two points are needed. The first becomes the axis start and the second the
            ' axis end. Any other count returns focus to the start field.
            If Gewählte_Punkte.Count = 2 Then
                txtSG_Punkt_A.Value = Gewählte_Punkte.Item(0).Punkt.Punktnummer
                txtSG_Punkt_A.Tag = Gewählte_Punkte.Item(0).ist_Altpunkt
                txtSG_Punkt_E.Value = Gewählte_Punkte.Item(1).Punkt.Punktnummer
                txtSG_Punkt_E.Tag = Gewählte_Punkte.Item(1).ist_Altpunkt
                txtPNR_LostFocus(txtSG_Punkt_A, Nothing)
                txtPNR_LostFocus(txtSG_Punkt_E, Nothing)
                cmdMessung_StartStop_SG.Focus()
            Else
                DetailView1.Focus()
                DetailView1.SelectedItem = txtSG_Punkt_A : txtSG_Punkt_A.SetFocus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks and corrects the new point number, then tests whether that number is already in use.
    ''' It does nothing while a dialog has the flag raised.
    ''' </summary>
    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As ItemEventArgs) Handles txtPNR_N.LostFocus
        If _Verarbeite_Tastendruck Then Exit Sub
        Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)
        Neupunktnummer_vorhanden_prüfen(txtPNR_N.Text, cmdPNR_N)
    End Sub

    ''' <summary>
    ''' After the number is corrected, the stake-out mode is set up again for the new target point.
    ''' </summary>
    Private Sub txtPNR_Absteckung_LostFocus(ByVal sender As Object, ByVal e As ItemEventArgs) Handles txtPNR_Absteckung.LostFocus
        If _Verarbeite_Tastendruck Then Exit Sub
        Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_Absteckung)
        Initialisiere_Absteckungsmodus()
    End Sub

    ''' <summary>
    ''' Resolves the point number in txtPNR_Control to a point, its position and its height,
    ''' returned through the ByRef parameters. It also fills the coordinate headers. When the point
    ''' or its position is missing, it offers to enter them in the point editing dialog.
    ''' </summary>
    Private Overloads Sub txtPNR_LostFocus(ByVal txtPNR_Control As Item, ByVal Header_X As Item, ByVal Header_Y As Item, ByVal txtPNR_Control_nach_OK As Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)
        ' In edit mode it always runs. Otherwise it is skipped while the flag is raised or the
        ' form is hidden.
        If Not _Bearbeiten_Modus AndAlso (_Verarbeite_Tastendruck OrElse Not Visible) Then Exit Sub
        If _PNR_wird_vervollständigt Then Exit Sub
        ' The headers are cleared first, so a lookup that fails or is cancelled leaves them empty.
        If Header_X IsNot Nothing Then Header_X.Label = ""
        If Header_Y IsNot Nothing Then Header_Y.Label = ""
        Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_Control)
        ' Trimming errors are ignored, and an empty field is normalised to "0".
        Try : txtPNR_Control.Value = txtPNR_Control.Text.Trim : Catch ex As Exception : End Try
        If txtPNR_Control.Text = "" Then txtPNR_Control.Value = "0"
        ' The outputs are reset before the lookup, so "0", a cancel or an unknown point returns
        ' Nothing.
        Punkt_Objekt = Nothing : Punkt_Objekt_Lage = Nothing : Punkt_Objekt_Höhe = Nothing
        If txtPNR_Control.Text.Trim = "0" Then Exit Sub
        Dim PNR As String = CStr(txtPNR_Control.Value)
        Dim PunktIndex As Integer = -1
        Dim P As Punkt = Ermittle_Punkt_zu_PNR(PNR, PunktIndex)
        If P IsNot Nothing Then
            Punkt_Objekt = P
            ' Tag False takes the current position and height. Tag True takes the old ones, as set
            ' from the old-point flag at 29 or at 178.
            If Not txtPNR_Control.Tag Then
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If
        End If
        ' For an unknown number the user is asked whether to enter it now. If they decline, the
        ' field goes back to "0" and is focused. If they accept, a new point with the default
        ' statuses opens in editing mode 0, and on OK its first position and height are returned,
        ' it is added to the global store, and focus moves to txtPNR_Control_nach_OK.
        If Punkt_Objekt Is Nothing Then
            _Verarbeite_Tastendruck = True
            If Not Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                txtPNR_Control.Value = "0" : DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus() : _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            Dim Neu As New Punkt
            Neu.Punktnummer = txtPNR_Control.Text : Neu.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
            If Neu.Höhen.Count > 0 Then Neu.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
            _Verarbeite_Tastendruck = True
            myfrmPunktBearbeitung.ReInit(Neu, 0, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                Punkt_Objekt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                Punkt_Objekt_Lage = Punkt_Objekt.Lagen(0)
                If Punkt_Objekt.Höhen.Count > 0 Then
                    Punkt_Objekt_Höhe = Punkt_Objekt.Höhen(0)
                Else
                    Punkt_Objekt_Höhe = Nothing
                End If
                Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
                DetailView1.SelectedItem = txtPNR_Control_nach_OK : txtPNR_Control_nach_OK.SetFocus()
            Else
                txtPNR_Control.Value = "0" : DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus()
            End If
            _Verarbeite_Tastendruck = False
        ElseIf Punkt_Objekt_Lage Is Nothing Then
            _Verarbeite_Tastendruck = True
            If Not Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Lage, Nothing) Then
                txtPNR_Control.Value = "0" : DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus() : _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            Dim Neu As New Punkt
            Neu.Punktnummer = txtPNR_Control.Text : Neu.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
            If Neu.Höhen.Count > 0 Then Neu.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
            _Verarbeite_Tastendruck = True
            myfrmPunktBearbeitung.ReInit(Neu, 1, Nothing, False, False)
            If myfrmPunktBearbeitung.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim NeueLage As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                Punkt_Objekt.Lagen.Add(NeueLage)
                Punkt_Objekt_Lage = NeueLage
                Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
            Else
                txtPNR_Control.Value = "0" : DetailView1.SelectedItem = txtPNR_Control : txtPNR_Control.SetFocus() : _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            _Verarbeite_Tastendruck = False
        End If
        If Punkt_Objekt IsNot Nothing Then
            ' The field is overwritten with the number stored on the point. The headers are
            ' filled, Y first and then X, only when both headers were passed in and a position
            ' exists.
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            If Header_X IsNot Nothing AndAlso Header_Y IsNot Nothing AndAlso Punkt_Objekt_Lage IsNot Nothing Then
                PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
                PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the point matrix what it should show for the current calculation. Every GPS point
    ''' whose number is not Nothing, empty or "0" is added with its code.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren()
        Dim Punkt_PNR As New List(Of String)
        Dim Punkt_PNR_Punktcode As New List(Of PNR_und_Punktcode)
        For i As Integer = 0 To _GPS_Punkte.Count - 1
            If Not _GPS_Punkte(i).PNR Is Nothing AndAlso _GPS_Punkte(i).PNR <> "" AndAlso _GPS_Punkte(i).PNR <> "0" Then
                Punkt_PNR.Add(_GPS_Punkte(i).PNR)
                Punkt_PNR_Punktcode.Add(New PNR_und_Punktcode(_GPS_Punkte(i).PNR, _GPS_Punkte(i).Punktcode_SelectedIndex))
            End If
        Next
        Dim Linien As New List(Of Linie)
        ' On the axis stake-out page (page index 3), when both axis points are set, their numbers
        ' and a line between them are added. Codes are not added for them.
        If DetailView1.CurrentPageIndex = 3 AndAlso Not _Achsabsteckung_Punkt(0) Is Nothing AndAlso Not _Achsabsteckung_Punkt(1) Is Nothing Then
            Punkt_PNR.Add(_Achsabsteckung_Punkt(0).Punktnummer) : Punkt_PNR.Add(_Achsabsteckung_Punkt(1).Punktnummer)
            Linien.Add(New Linie(_Achsabsteckung_Punkt(0).Punktnummer, _Achsabsteckung_Punkt(1).Punktnummer, "", "", "", "", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        End If
        ' The matrix form is created on first use, because this method can run before any point
        ' button was clicked.
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(Punkt_PNR)
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien, Berechnung.Typdefinitionen.GPS_erfassen, Nothing)
        myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(Punkt_PNR_Punktcode)
    End Sub

#End Region

#Region "Absteckung"

    ''' <summary>
    ''' Clears the stake-out target, its position and height, the difference headers, the result
    ''' rows in both layouts, the photo list and the oblique-measurement flag. The stake-out values
    ''' are recalculated last, so they see the cleared state.
    ''' </summary>
    Private Sub Absteckpunkt_zurücksetzen()
        _Absteckpunkt = Nothing : _Absteckpunkt_Lage = Nothing : _Absteckpunkt_Höhe = Nothing
        Absteckpunkt_Koordinatenanzeige_aktualisieren()
        HeaderAbsteckungDQ.Text = "" : HeaderAbsteckungDL.Text = "" : HeaderAbsteckungDZ.Text = ""
        ItemAbsteckung_Ergebnis_dS.Visible = False : ItemAbsteckung_Ergebnis_dZ.Visible = False
        ItemAbsteckung_Ergebnis_dS_Hochformat.Visible = False : ItemAbsteckung_Ergebnis_dZ_Hochformat.Visible = False
        _Foto_Dateinamen_Absteckung.Clear() : _Schrägmessung_Absteckung_durchgeführt = False
        Absteckwerte_aktualisieren()
    End Sub

#End Region

End Class
