' Drives the form for the circle–line intersection calculation. It lays out the input page, loads
' a stored calculation back into the three given-point fields and the list of new points, and
' writes the given points and each new point back as calculation steps. The given points are held
' in _Punkt, and the new points in _Neupunkte, with Position_aktuell selecting the one shown in
' the detail view. Whenever a point is recomputed, Aktuellen_Neupunkt_anzeigen, Berechnen and
' Angezeigten_Neupunkt_in_Liste_aktualisieren are called in that order. Saving a new point first
' creates the calculation and its starting-values step if they are missing, so a new point is
' never stored before the starting values.
Imports Resco.Controls
Imports Resco.Controls.AdvancedComboBox
Imports Resco.Controls.DetailView


Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

#Region "New"
    ''' <summary>
    ''' The object type combobox is filled before any layout change, so both landscape and portrait
    ''' screens get the same list.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Funktionen.Combobox_Liste_OA_Füllen(Me.cmbOA)

        ' On portrait screens the detail view is rearranged. Headers are centred and each point's
        ' XY item moves to its own line. _XY_Maximale_Anzahl_Zeichen goes from 7 to 12; the field
        ' initializer runs before this body, so the 12 wins.
        If Funktionen.ist_Hochformat_Bildschirm Then
            _XY_Maximale_Anzahl_Zeichen = 12

            HeaderTitel.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.NewLine = True
            HeaderTitel2.ItemWidth = -1
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            ' The same settings are repeated below for points 2 and 3, so a change to this block
            ' usually belongs in all three.
            cmdPNR_1.ItemWidth = 70
            txtPNR_1.ItemWidth = -1
            Item1_XY.NewLine = True
            Item1_XY.ItemWidth = 60
            Item1_XY.Visible = True
            Header1Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_Y.LabelWidth = 85
            Header1Pkt_Y.ItemWidth = 90
            Header1Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header1Pkt_X.LabelWidth = 85
            Header1Pkt_X.ItemWidth = 90

            cmdPNR_2.ItemWidth = 70
            txtPNR_2.ItemWidth = -1
            Item2_XY.NewLine = True
            Item2_XY.ItemWidth = 60
            Item2_XY.Visible = True
            Header2Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_Y.LabelWidth = 85
            Header2Pkt_Y.ItemWidth = 90
            Header2Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header2Pkt_X.LabelWidth = 85
            Header2Pkt_X.ItemWidth = 90

            cmdPNR_3.ItemWidth = 70
            txtPNR_3.ItemWidth = -1
            Item3_XY.NewLine = True
            Item3_XY.ItemWidth = 60
            Item3_XY.Visible = True
            Header3Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header3Pkt_Y.LabelWidth = 85
            Header3Pkt_Y.ItemWidth = 90
            Header3Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header3Pkt_X.LabelWidth = 85
            Header3Pkt_X.ItemWidth = 90


            ' lbDX takes its label width and alignment from lbDY, so the two lines stay aligned
            ' once lbDX starts a new line.
            lbDX.NewLine = True
            lbDX.LabelWidth = lbDY.LabelWidth
            lbDX.LabelAlignment = lbDY.LabelAlignment
            lbDX.ItemWidth = -1
            lbDY.ItemWidth = -1

            HeaderNeupunkte.LabelAlignment = HorizontalAlignment.Center
            cmdNeupunktposition.NewLine = True
            cmdNeupunktposition.ItemWidth = -1

            ' The four navigation buttons get equal sizes in one row at y 250, each 60 pixels
            ' right of the previous one: 12, 72, 132 and 192.
            cmdLinksNeu.Size = New Size(36, 29)
            cmdLinksNeu.Location = New Point(12, 250)
            cmdRechtsNeu.Size = New Size(36, 29)
            cmdRechtsNeu.Location = New Point(72, 250)
            cmdHinzu.Size = New Size(36, 29)
            cmdHinzu.Location = New Point(132, 250)
            cmdLöschen.Size = New Size(36, 29)
            cmdLöschen.Location = New Point(192, 250)

            cmbNeupunktArt_Dummy.ItemWidth = -1
            cmbNeupunktArt.ItemWidth = -1
            txtPNR_N.ItemWidth = -1
            txtRadius.NewLine = True
            txtRaute1.LabelWidth = 50

            txtSY.LabelWidth = 35
            txtSY.ItemWidth = 110
            txtGST.LabelWidth = 35
            txtGST.ItemWidth = 110
            txtKST.LabelWidth = 35
            txtKST.ItemWidth = 110

            txtABM.LabelWidth = 40
            txtDES.LabelWidth = 40
            cmbOA.LabelWidth = 40

            Item5.Height += 4
            Item12.Height += 4
            Item14.Height += 4


        End If

    End Sub

#End Region

#Region "Variablen"

    ''' <summary>
    ''' Landscape default; the constructor raises it for portrait screens.
    ''' </summary>
    Private _XY_Maximale_Anzahl_Zeichen As Integer = 7
    ''' <summary>
    ''' Each array has three slots, indices 0 to 2, one per given point entered in txtPNR_1 to
    ''' txtPNR_3. A _Punkt slot that is Nothing marks a point not yet set, and focus placement and
    ''' saving test exactly that.
    ''' </summary>
    Private _Punkt(2) As Punkt
    Private _Punkt_Lagen(2) As Lage
    Private _Punkt_Höhen(2) As Höhe

#Region "Neupunkt und Punktcode"
    ''' <summary>
    ''' Holds the new points of this calculation; Position_aktuell indexes the one on screen.
    ''' Initialisiere_Berechnung adds an empty Neupunkt when none were stored, so the list it leaves
    ''' is never empty.
    ''' </summary>
    Private ReadOnly _Neupunkte As New List(Of Neupunkt)

    Private _Speichern_aktiv As Boolean = True
    Private _Speichern_Status_initialisiert As Boolean = False

    Private _PNR_N_zuletzt_in_Vervollständigung As String = ""
    Private _PNR_wird_vervollständigt As Boolean = False
#End Region


#Region "Auswahlhilfe (Popup)"
    Private WithEvents Auswahlhilfe As New ctrlAuswahlhilfe
    Private _Auswahlhilfe_angezeigt As Boolean = False
    Private _Auswahlhilfe_Item As Resco.Controls.DetailView.Item = Nothing
    ''' <summary>
    ''' Initialisiere_Berechnung sets this flag while it displays and computes the loaded point, and
    ''' clears it afterwards.
    ''' </summary>
    Private _txtPNR_LostFocus_läuft As Boolean = False
#End Region

    Private _Neupunkt_Anzeige_wird_aufgebaut As Boolean = False

    Private _Berechnung_Läuft As Boolean = False
    Private _Wechsle_zu_Neupunkt_Button_geklickt As Boolean = False

    ''' <summary>
    ''' Cleared after the starting values are loaded and set again by Seite1_dirty.
    ''' </summary>
    Private _Seite1_dirty As Boolean = False
#End Region


    ''' <summary>
    ''' Puts the form into edit mode for a stored calculation. It rebuilds the given points and the
    ''' new-point list from the calculation's steps, recomputes, and shows either the last new point
    ''' or the one named by springe_zu_PNR.
    ''' </summary>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, Optional ByVal springe_zu_PNR As String = "")
        Cursor_Waitcursor()

        'Bearbeiten_Modus
        Me._Bearbeiten_Modus = True

        'Ausgangswerte der zu bearbeitenden Berechnung wieder herstellen
        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten
        ' The background image marks the form as being in correction mode.
        DetailView1.BackgroundImage = Image_Korrekturmodus

        Dim Typ As Berechnungsschritt.Typdefinitionen_BS = Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt
        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Typ, 1)
        Leeren(True)

        'Ausgangswerte und Neupunkte füllen
        _Neupunkte.Clear()
        ' Only two step types are used: the starting-values step fills the three given-point
        ' fields, and each intersection step becomes one Neupunkt. Any other step type is skipped.
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        If Berechnungsschritte.Count > 0 Then
            For i As Integer = 0 To Berechnungsschritte.Count - 1

                If Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte Then
                    txtPNR_1.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    ' Tag carries the old-point flag, which Berechnung_Ausgangswerte_Speichern
                    ' writes back unchanged.
                    txtPNR_1.Tag = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    ' OnLostFocus is raised by hand, as if the user had left the field, so the
                    ' stored number is processed like typed input. Value is then assigned again,
                    ' so the field shows the stored number whatever the handler left in it.
                    txtPNR_1.OnLostFocus(txtPNR_1, New ItemEventArgs)
                    txtPNR_1.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)

                    txtPNR_2.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    txtPNR_2.Tag = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                    txtPNR_2.OnLostFocus(txtPNR_2, New ItemEventArgs)
                    txtPNR_2.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)

                    txtPNR_3.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)
                    txtPNR_3.Tag = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt)
                    txtPNR_3.OnLostFocus(txtPNR_3, New ItemEventArgs)
                    txtPNR_3.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)

                    ' Keeping this step lets a later save update it rather than create a second
                    ' starting-values step.
                    _Berechnung_Ausgangswerte = Berechnungsschritte(i)
                    ' Filling the fields from storage leaves page 1 counted as unchanged.
                    _Seite1_dirty = False
                ElseIf Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt Then
                    'Neupunkte
                    Dim NP As New Neupunkt
                    NP.Punktcode = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)
                    NP.PNR = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)

                    NP.ABM = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    NP.DES = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    NP.GST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    NP.KST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    NP.OA = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                    ' The combobox index is derived from OA because wurde_aktueller_Punkt_geändert
                    ' compares OA_SelectedIndex, not OA.
                    NP.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(NP.OA)
                    NP.SY = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                    NP.Raute1 = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1)
                    NP.Radius = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1)
                    NP.Parallelpunkt1_PNR = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR)

                    ' The step ID goes with the point, so saving it later updates this step
                    ' instead of adding one.
                    NP.Berechnungsschritt_ID = Berechnungsschritte(i).ID
                    _Neupunkte.Add(NP)
                End If
            Next i

        End If
        ' The last point is shown unless springe_zu_PNR matches one. For example, with PNRs 101,
        ' 102 and 103, "102" selects index 1, while an unknown number keeps index 2.
        If _Neupunkte.Count > 0 Then
            'Letzten Neupunkt anzeigen
            Position_aktuell = _Neupunkte.Count - 1

            If springe_zu_PNR <> "" Then
                'Diesen Neupunkt jetzt anzeigen
                For i As Integer = 0 To _Neupunkte.Count - 1
                    If _Neupunkte(i).PNR = springe_zu_PNR Then
                        Position_aktuell = i
                        Exit For
                    End If
                Next i
            End If
        Else
            ' An empty placeholder keeps Position_aktuell 0 a valid index for a calculation
            ' without stored new points.
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
        End If

        ' The flag stays set while the point is displayed and computed, and is cleared before
        ' returning.
        _txtPNR_LostFocus_läuft = True
        Aktuellen_Neupunkt_anzeigen()
        Berechnen()

        'Fokus auf ersten leeren Punkt setzen
        If _Punkt(0) Is Nothing Then
            ' Focus goes to the first given point still missing. With all three set, the form
            ' moves to page index 1 and focuses cmdHinzu.
            Me.DetailView1.SelectedItem = txtPNR_1
        ElseIf _Punkt(1) Is Nothing Then
            Me.DetailView1.SelectedItem = txtPNR_2
        ElseIf _Punkt(2) Is Nothing Then
            Me.DetailView1.SelectedItem = txtPNR_3
        Else
            Me.DetailView1.CurrentPageIndex = 1
            Me.cmdHinzu.Focus()
        End If

        _txtPNR_LostFocus_läuft = False
        Cursor_Default()

    End Sub

    ''' <summary>
    ''' Bound to all four navigation buttons. Alt plus a letter switches the detail view tab, and
    ''' the key is marked handled so the button does not act on it.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdLöschen.KeyDown, cmdHinzu.KeyDown, cmdRechtsNeu.KeyDown, cmdLinksNeu.KeyDown
        If e.Alt = True Then
            e.Handled = True

            ' The key value becomes a lower-case one-character string; Alt+B gives "b".
            Dim str As String = ChrW(e.KeyValue).ToString.ToLower

            Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, str)

        End If
    End Sub


    ''' <summary>
    ''' A calculation is created only when none exists and MeßstapelIndex is above 0. Otherwise the
    ''' field stays Nothing, and both saving methods test for that and exit.
    ''' </summary>
    Private Sub Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing AndAlso MeßstapelIndex > 0 Then
            _Berechnung_zum_Bearbeiten = New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.Kreis_Geradenschnitt)
            _Berechnung_zum_Bearbeiten.Speichern()
        End If
    End Sub
    ''' <summary>
    ''' Writes the three given point numbers into the starting-values step, creating that step on
    ''' first use, then caches it.
    ''' </summary>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If
        ' An existing starting-values step is reused, so repeated saves update one step.
        Dim BS As Berechnungsschritt = _Berechnung_Ausgangswerte
        If _Berechnung_Ausgangswerte Is Nothing Then
            BS = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte)
        End If

        ' A missing point is written as "0" and its old-point flag is not touched. For example,
        ' with only points 1 and 3 set, PNR2 becomes "0".
        If _Punkt(0) IsNot Nothing Then
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, _Punkt(0).Punktnummer)
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, txtPNR_1.Tag)
        Else
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, "0")
        End If
        If _Punkt(1) IsNot Nothing Then
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, _Punkt(1).Punktnummer)
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, txtPNR_2.Tag)
        Else
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, "0")
        End If
        If _Punkt(2) IsNot Nothing Then
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3, _Punkt(2).Punktnummer)
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt, txtPNR_3.Tag)
        Else
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3, "0")
        End If
        BS.Speichern()

        _Berechnung_Ausgangswerte = BS

    End Sub

    ''' <summary>
    ''' Stores the point at Position_aktuell as one intersection step, together with its codes,
    ''' attributes, coordinates, radius and Raute1.
    ''' </summary>
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If
        If _Berechnung_Ausgangswerte Is Nothing Then
            Berechnung_Ausgangswerte_Speichern()
        End If

        Dim NP As Neupunkt = _Neupunkte(Position_aktuell)
        Dim BS As New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt)
        ' The ID comes from the Neupunkt, so a point that was loaded or saved before maps to the
        ' same step. After Speichern the ID is copied back, so the next save of this point reuses
        ' it.
        BS.ID = NP.Berechnungsschritt_ID
        ' Datum is set to the current time on every save.
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, Now)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, NP.Punktcode)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, NP.PNR)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1, NP.Raute1)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1, NP.Radius)

        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, NP.ABM)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, NP.DES)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, NP.GST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, NP.KST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, NP.OA)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, NP.SY)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, NP.X)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, NP.Y)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, NP.Z)

        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR, NP.Parallelpunkt1_PNR)
        BS.Speichern()
        _Neupunkte(Position_aktuell).Berechnungsschritt_ID = BS.ID

        BS.Speichern()
    End Sub

    ''' <summary>
    ''' The calculation step is saved on every call. The global point store is updated only outside
    ''' edit mode and only for Neubestimmung, so control points and ignored points stay in the
    ''' calculation alone.
    ''' </summary>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As Neupunkt)
        Berechnung_zu_aktuellem_Punkt_Speichern()
        If Not _Bearbeiten_Modus Then
            'Anlegen, wenn neu bestimmt und gespeichert und nicht bearbeitet wird
            Select Case NP.Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Dim Pkt As Punkt = Neupunkt_zu_GeoIntPunkt(NP)
                    Funktionen.Punkt_Global_aktualisieren(Pkt)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' With the flag set, only PNR, Punktcode, Parallelpunkt1_PNR, Radius and Raute1 are compared.
    ''' For example, a point differing only in DES gives False with the flag and True without it.
    ''' </summary>
    Private Shared Function wurde_aktueller_Punkt_geändert(ByVal NP_alt As Neupunkt, ByVal NP_neu As Neupunkt, ByVal nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean
        If Not nur_Koordinatenrelevante_Daten_prüfen Then
            If NP_alt.ABM <> NP_neu.ABM Then
                Return True
            End If
            If NP_alt.DES <> NP_neu.DES Then
                Return True
            End If
            If NP_alt.GST <> NP_neu.GST Then
                Return True
            End If
            If NP_alt.KST <> NP_neu.KST Then
                Return True
            End If
            If NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then
                Return True
            End If
            If NP_alt.SY <> NP_neu.SY Then
                Return True
            End If
            If NP_alt.X <> NP_neu.X Then
                Return True
            End If
            If NP_alt.Y <> NP_neu.Y Then
                Return True
            End If
            If NP_alt.Z <> NP_neu.Z Then
                Return True
            End If
        End If
        If NP_alt.PNR <> NP_neu.PNR Then
            Return True
        End If
        If NP_alt.Punktcode <> NP_neu.Punktcode Then
            Return True
        End If
        If NP_alt.Parallelpunkt1_PNR <> NP_neu.Parallelpunkt1_PNR Then
            Return True
        End If
        If NP_alt.Radius <> NP_neu.Radius Then
            Return True
        End If
        If NP_alt.Raute1 <> NP_neu.Raute1 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only sets the flag; Initialisiere_Berechnung is the code shown that resets it.
    ''' </summary>
    Private Sub Seite1_dirty()
        _Seite1_dirty = True
    End Sub

    ''' <summary>
    ''' Recomputes every Neubestimmung point by displaying it, calling Berechnen and writing the
    ''' result back. Redraw is suspended for the whole loop and resumed even when the list is empty.
    ''' </summary>
    Private Sub Punkte_neu_berechnen()
        DetailView1.SuspendRedraw()
        If _Neupunkte.Count > 0 Then
            Cursor_Waitcursor()
            ' The point on screen is written back first, so edits to it survive when another point
            ' is displayed.
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            For i As Integer = 0 To _Neupunkte.Count - 1
                Select Case _Neupunkte(i).Punktcode
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        ' When the loop ends, Position_aktuell is left on the last Neubestimmung
                        ' point, or unchanged if there is none.
                        Position_aktuell = i
                        Aktuellen_Neupunkt_anzeigen()
                        Berechnen()
                        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
                End Select
            Next i
            Cursor_Default()
        End If
        DetailView1.ResumeRedraw()
    End Sub

    Private Sub cmbNeupunktArt_Changed(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmbNeupunktArt.Changed
        ' Coordinate labels are hidden for a point marked Ignorieren and shown for every other
        ' code.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
            lbYX.Visible = False
            lbZ.Visible = False
        Else
            lbYX.Visible = True
            lbZ.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the point matrix the points, new-point codes and line needed to draw this
    ''' calculation's zoom.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren()
        Dim Punktnummern As New List(Of String)
        Dim Punktcodes As New List(Of PNR_und_Punktcode)
        ' The three given-point texts are added unfiltered. New points are skipped when their PNR
        ' is Nothing, empty or "0", the value saved for a missing point.
        Punktnummern.Add(txtPNR_1.Text)
        Punktnummern.Add(txtPNR_2.Text)
        Punktnummern.Add(txtPNR_3.Text)
        If _Neupunkte.Count > 0 Then
            For i As Integer = 0 To _Neupunkte.Count - 1
                If _Neupunkte(i).PNR IsNot Nothing AndAlso _Neupunkte(i).PNR <> "" AndAlso _Neupunkte(i).PNR <> "0" Then
                    Punktnummern.Add(_Neupunkte(i).PNR)
                    Punktcodes.Add(New PNR_und_Punktcode(_Neupunkte(i).PNR, _Neupunkte(i).Punktcode))
                End If
            Next i
        End If
        ' The point matrix form is created on first use and then reused.
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(Punktnummern)
        Dim Argumente As New List(Of Object)
        Argumente.Add(txtRaute1.Value)
        Argumente.Add(txtRadius.Value)
        Dim Linien As New List(Of Punktmatrix.Linie)
        ' Only points 1 and 2 form a line, labelled A and E. Raute1 and Radius are passed as
        ' arguments in that order.
        Linien.Add(New Punktmatrix.Linie(txtPNR_1.Text, txtPNR_2.Text, "", "", "A", "E", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien, Berechnung.Typdefinitionen.Kreis_Geradenschnitt, Argumente)
        myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(Punktcodes)
    End Sub

    Private Sub HeaderNeupunkte_LabelClicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderNeupunkte.LabelClicked
        ' Each click on any of the three headers flips Speichern_aktiv.
        Speichern_aktiv = Not Speichern_aktiv
    End Sub

    Private Sub cmdPNR_N_Clicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmdPNR_N.Clicked
        Neupunkt_aus_Grafik_wählen()
    End Sub

    ''' <summary>
    ''' The whole text is selected, so typing replaces the point number instead of appending to it.
    ''' </summary>
    Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As ItemEventArgs) Handles txtPNR_1.GotFocus, txtPNR_2.GotFocus, txtPNR_3.GotFocus, txtPNR_N.GotFocus
        Dim txt As ItemTextBox = CType(sender, ItemTextBox)
        If txt.Text IsNot Nothing AndAlso txt.Text <> "" Then
            txt.SelectionStart = 0
            txt.SelectionLength = txt.Text.Length
        End If
    End Sub

    Private Sub cmdNeupunktposition_Clicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmdNeupunktposition.Clicked
        ' Detail view values are pushed first, so the dialog and the write-back see the current
        ' input.
        Aktualisiere_Detailview_Werte(True)
        ' The dialog counts from 1. For example, Position_aktuell 2 is shown as 3, and choosing 5
        ' sets Position_aktuell to 4 after the shown point is written back.
        Dim Position_neu As Integer = Funktionen.Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _Neupunkte.Count, Punkte_in_aktueller_Berechnung(), True)
        If Position_neu <> Position_aktuell + 1 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            Position_aktuell = Position_neu - 1
            Aktuellen_Neupunkt_anzeigen()
        End If
        cmdHinzu.Focus()
        ' Pending window messages are processed so the focus change takes effect before the
        ' handler returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' For the point on screen, the live txtPNR_N text and combobox code are used, because those
    ''' edits may not yet be written to _Neupunkte. Codes other than the three listed leave
    ''' Punktcode unset.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim Liste As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        For i As Integer = 0 To _Neupunkte.Count - 1
            Dim Daten As New ctrlPunktnavigation.PNR_Suche_Daten
            Daten.PNR = If(i = Position_aktuell, txtPNR_N.Text, _Neupunkte(i).PNR)
            Daten.Index = i + 1
            Select Case If(i = Position_aktuell, Punktcode_in_Combobox, _Neupunkte(i).Punktcode)
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Daten.Punktcode = "Neubestimmung"
                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Daten.Punktcode = "Ignorieren"
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Daten.Punktcode = "Kontrolle"
            End Select
            Liste.Add(Daten)
        Next i
        Return Liste
    End Function

End Class
