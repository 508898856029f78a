' Runs a calculation that intersects two lines, each given by two point numbers, and produces a
' list of new points with parallel-point numbers and two offsets (Raute1, Raute2). The constructor
' fills the OA list and, on portrait screens only, rearranges the detail view. Saving is lazy and
' layered: a calculation record is created on first need, then one step for the four input point
' numbers, then one step for each new point, each linked by the parent's ID. Punkte_neu_berechnen
' and the navigation dialog move Position_aktuell through _Neupunkte, always writing the displayed
' point back to the list first. Point 3 can instead act as a perpendicular (Lot) point, which
' changes the second line drawn by Berechnungszoom_initialisieren.
Imports GEO_mobile.Schnittstellen
Imports GEO_mobile.Basis
Imports GEO_mobile.Formeln
Imports GEO_mobile.PlatformInfo

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Builds the designer layout, then fills cmbOA before any layout change. Everything inside the
    ''' portrait branch only resizes, moves or shows items, so landscape keeps the designer layout
    ''' unchanged.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Combobox_Liste_OA_Füllen(cmbOA)

        If ist_Hochformat_Bildschirm() Then
            _XY_Maximale_Anzahl_Zeichen = 12
            HeaderTitel.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.NewLine = True
            HeaderTitel2.ItemWidth = -1
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            ' Each of the four point blocks gets the same treatment: a 60-wide button, the XY item
            ' moved to its own line and made visible, and the Y and X headers centred with label
            ' width 85 and item width 90. A change to one block should be repeated in the other
            ' three to keep them aligned.
            cmdPNR_1.ItemWidth = 60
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

            cmdPNR_2.ItemWidth = 60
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

            cmdPNR_3.ItemWidth = 60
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

            cmdPNR_4.ItemWidth = 60
            txtPNR_4.ItemWidth = -1
            Item4_XY.NewLine = True
            Item4_XY.ItemWidth = 60
            Item4_XY.Visible = True
            Header4Pkt_Y.LabelAlignment = HorizontalAlignment.Center
            Header4Pkt_Y.LabelWidth = 85
            Header4Pkt_Y.ItemWidth = 90
            Header4Pkt_X.LabelAlignment = HorizontalAlignment.Center
            Header4Pkt_X.LabelWidth = 85
            Header4Pkt_X.ItemWidth = 90

            lbS_3_4.NewLine = True
            ' Copying the label width and alignment from lbS_1_2 keeps the two S rows in step, so
            ' lbS_3_4 matches whatever the designer set for the first row.
            lbS_3_4.LabelWidth = lbS_1_2.LabelWidth
            lbS_3_4.LabelAlignment = lbS_1_2.LabelAlignment
            lbS_1_2.ItemWidth = -1
            lbS_3_4.ItemWidth = -1

            Item5.Height -= 8
            Item10.Height -= 4
            Item1.Height = 6
            Item2.Height = 6
            Item3.Height = 6

            HeaderNeupunkte.LabelAlignment = HorizontalAlignment.Center
            cmdNeupunktposition.NewLine = True
            cmdNeupunktposition.ItemWidth = -1

            ' The four buttons share one row at y = 250, each 36 by 29, spaced 60 apart: x = 12,
            ' 72, 132 and 192.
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
            txtRaute1.LabelWidth = 20
            ' txtRaute1 must be narrowed before txtRaute2 copies its widths; in the reverse order
            ' the second box would keep the wider value and the two would no longer match.
            txtRaute1.ItemWidth -= 25
            txtRaute2.NewLine = True
            txtRaute2.LabelWidth = txtRaute1.LabelWidth
            txtRaute2.ItemWidth = txtRaute1.ItemWidth

            lbYXZ.LabelWidth -= 25
            lbN_1_2.LabelWidth -= 25
            lbN_3_4.LabelWidth -= 25

            txtSY.LabelWidth = 35
            txtSY.ItemWidth = 110
            txtGST.LabelWidth = 35
            txtGST.ItemWidth = 110
            txtKST.LabelWidth = 35
            txtKST.ItemWidth = 110
            txtABM.LabelWidth = 40
            txtDES.LabelWidth = 40
            cmbOA.LabelWidth = 40

            Item14.Height += 4
            Item12.Height += 6
            Item15.Height += 6
        End If
    End Sub

    ''' <summary>
    ''' Creates and saves the calculation record only when none exists and MeßstapelIndex is above
    ''' 0. Otherwise the field stays Nothing, which is why every caller checks it again after this
    ''' call.
    ''' </summary>
    Private Sub Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            If Globale_Objekte.MeßstapelIndex > 0 Then
                _Berechnung_zum_Bearbeiten = New Berechnung(Globale_Objekte.MeßstapelIndex, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt)
                _Berechnung_zum_Bearbeiten.Speichern()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the four input point numbers into one start-value step. It gives up silently when no
    ''' calculation could be created.
    ''' </summary>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If

        ' An existing step is reused so that later saves update the same step instead of adding a
        ' new one. A new step is only bound to the calculation's ID.
        Dim BerechnungsschrittAuszulesen As Berechnungsschritt = _Berechnung_Ausgangswerte
        If _Berechnung_Ausgangswerte Is Nothing Then
            BerechnungsschrittAuszulesen = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte)
        End If

        If _Punkt(0) IsNot Nothing Then
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, _Punkt(0).Punktnummer)
            ' The text box Tag is stored as the old-point flag. A missing point is written as "0",
            ' and its flag is then not set at all.
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, txtPNR_1.Tag)
        Else
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, "0")
        End If

        If _Punkt(1) IsNot Nothing Then
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, _Punkt(1).Punktnummer)
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, txtPNR_2.Tag)
        Else
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, "0")
        End If

        If _Punkt(2) IsNot Nothing Then
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3, _Punkt(2).Punktnummer)
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt, txtPNR_3.Tag)
        Else
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3, "0")
        End If

        If _Punkt(3) IsNot Nothing Then
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4, _Punkt(3).Punktnummer)
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4_istAltpunkt, txtPNR_4.Tag)
        Else
            BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR4, "0")
        End If

        BerechnungsschrittAuszulesen.Speichern(Nothing)

        ' Keeping the saved step here makes every later call take the reuse path above.
        _Berechnung_Ausgangswerte = BerechnungsschrittAuszulesen

    End Sub
    ''' <summary>
    ''' Saves the new point at Position_aktuell as its own step. It first makes sure the calculation
    ''' and its start-value step exist, in that order. Position_aktuell must be a valid index into
    ''' _Neupunkte.
    ''' </summary>
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then
            Berechnung_Anlegen()
            If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        End If

        If _Berechnung_Ausgangswerte Is Nothing Then
            Berechnung_Ausgangswerte_Speichern()
        End If

        Dim NP As Neupunkt = _Neupunkte.Item(Position_aktuell)
        Dim BerechnungsschrittAuszulesen As New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt)
        ' Taking the ID stored on the new point ties this step to the one saved before for the
        ' same point, rather than leaving it unbound.
        BerechnungsschrittAuszulesen.ID = NP.Berechnungsschritt_ID
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, Now)
        ' The point code is stored as its integer value, not as the enum name.
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, CInt(NP.Punktcode))
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, NP.PNR)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1, NP.Raute1)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute2, NP.Raute2)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, NP.ABM)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, NP.DES)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, NP.GST)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, NP.KST)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, NP.OA)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, NP.SY)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, NP.X)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, NP.Y)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, NP.Z)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR, NP.Parallelpunkt1_PNR)
        BerechnungsschrittAuszulesen.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt2_PNR, NP.Parallelpunkt2_PNR)
        BerechnungsschrittAuszulesen.Speichern(Nothing)

        ' The step's ID is written back onto the list entry so that the next save of this point
        ' carries it.
        _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID = BerechnungsschrittAuszulesen.ID
        BerechnungsschrittAuszulesen.Speichern(Nothing)

    End Sub
    ''' <summary>
    ''' Always records the calculation step. In edit mode it stops there. Otherwise only points
    ''' coded Neubestimmung are converted and pushed to the global point store; control points and
    ''' ignored points never reach it.
    ''' </summary>
    Private Sub Punkt_im_Punktspeicher_speichern(ByVal NP As Neupunkt)

        Berechnung_zu_aktuellem_Punkt_Speichern()

        If _Bearbeiten_Modus Then
            Exit Sub
        End If

        Select Case NP.Punktcode
            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                Dim MideVoPunkt As Punkt = Neupunkt_zu_MideVoPunkt(NP)
                Punkt_Global_aktualisieren(MideVoPunkt, False, False, -1)
        End Select

    End Sub
    ''' <summary>
    ''' Shared, so it compares only the two arguments and reads no form state. With the flag True,
    ''' only the point number, point code, parallel-point numbers and both offsets count. For
    ''' example, if only Z differs, the result is False with the flag True and True with the flag
    ''' False.
    ''' </summary>
    Private Shared Function wurde_aktueller_Punkt_geändert(ByVal NP_alt As Neupunkt, ByVal NP_neu As Neupunkt, ByVal nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean

        If nur_Koordinatenrelevante_Daten_prüfen = False Then
            If NP_alt.ABM <> NP_neu.ABM Then Return True
            If NP_alt.DES <> NP_neu.DES Then Return True
            If NP_alt.GST <> NP_neu.GST Then Return True
            If NP_alt.KST <> NP_neu.KST Then Return True
            If NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then Return True
            If NP_alt.SY <> NP_neu.SY Then Return True
            If NP_alt.X <> NP_neu.X Then Return True
            If NP_alt.Y <> NP_neu.Y Then Return True
            If NP_alt.Z <> NP_neu.Z Then Return True
        End If

        If NP_alt.PNR <> NP_neu.PNR Then Return True
        If NP_alt.Punktcode <> NP_neu.Punktcode Then Return True
        If NP_alt.Parallelpunkt1_PNR <> NP_neu.Parallelpunkt1_PNR Then Return True
        If NP_alt.Parallelpunkt2_PNR <> NP_neu.Parallelpunkt2_PNR Then Return True
        If NP_alt.Raute1 <> NP_neu.Raute1 Then Return True
        If NP_alt.Raute2 <> NP_neu.Raute2 Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Only changes to point numbers 1 and 2 set the flag here. The overload that takes event
    ''' arguments is also bound to all four boxes but does nothing.
    ''' </summary>
    Private Sub Seite1_dirty() Handles txtPNR_1.Changed, txtPNR_2.Changed
        _Seite1_dirty = True
    End Sub

    ''' <summary>
    ''' Redraw is suspended for the whole loop and resumed even when the list is empty. The
    ''' displayed point is saved to the list before the loop, so edits not yet stored are not lost
    ''' when the loop moves to another position.
    ''' </summary>
    Private Sub Punkte_neu_berechnen()
        DetailView1.SuspendRedraw()
        If _Neupunkte.Count > 0 Then
            Cursor_Waitcursor()

            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

            ' Only Neubestimmung entries are shown, recalculated and written back.
            ' Position_aktuell ends on the last such entry. For codes [Neubestimmung, Ignorieren,
            ' Neubestimmung], positions 0 and 2 are recalculated and the view stays on 2. If no
            ' entry qualifies, the position stays where it was.
            For i As Integer = 0 To _Neupunkte.Count - 1
                Select Case _Neupunkte.Item(i).Punktcode
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        Position_aktuell = i
                        Aktuellen_Neupunkt_anzeigen()
                        Berechnen()
                        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
                End Select
            Next

            Cursor_Default()
        End If
        DetailView1.ResumeRedraw()
    End Sub

    Private Sub cmbNeupunktArt_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbNeupunktArt.Changed
        ' For ignored points the three result labels are hidden. Any other code shows them again.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
            lbYXZ.Visible = False
            lbN_1_2.Visible = False
            lbN_3_4.Visible = False
        Else
            lbYXZ.Visible = True
            lbN_1_2.Visible = True
            lbN_3_4.Visible = True
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    '''     Berechnungszoom für die Globalen Markierungen initiallisieren
    ''' -----------------------------------------------------------------------------
    Public Sub Berechnungszoom_initialisieren()

        ' Gathers the point numbers for the graphic zoom. The four input boxes are added exactly
        ' as typed, even when empty. A new point is added only when its number is set, not empty
        ' and not "0", and only new points are also paired with their point code.
        Dim Punkte As New List(Of String)
        Dim PNR_bauen As New List(Of PNR_und_Punktcode)

        Punkte.Add(txtPNR_1.Text)
        Punkte.Add(txtPNR_2.Text)
        Punkte.Add(txtPNR_3.Text)
        Punkte.Add(txtPNR_4.Text)

        If _Neupunkte.Count > 0 Then
            For i As Integer = 0 To _Neupunkte.Count - 1
                If _Neupunkte.Item(i).PNR IsNot Nothing Then
                    If _Neupunkte.Item(i).PNR <> "" AndAlso _Neupunkte.Item(i).PNR <> "0" Then
                        Punkte.Add(_Neupunkte.Item(i).PNR)
                        PNR_bauen.Add(New PNR_und_Punktcode(_Neupunkte.Item(i).PNR, _Neupunkte.Item(i).Punktcode))
                    End If
                End If
            Next
        End If

        ' The matrix form is created once and then reused by later calls.
        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(Punkte)

        'Linien erstellen
        Dim _Linien As New List(Of Punktmatrix.Linie)
        ' The first line always runs from point 1 to point 2 with ends labelled A1 and E1. The
        ' second line joins points 3 and 4; in Lot mode it is labelled "L" with an empty end label
        ' instead of A2 and E2.
        _Linien.Add(New Punktmatrix.Linie(txtPNR_1.Text, txtPNR_2.Text, "", "", "A1", "E1", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        If Not Lotfußpunkt_Modus Then
            _Linien.Add(New Punktmatrix.Linie(txtPNR_3.Text, txtPNR_4.Text, "", "", "A2", "E2", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        Else
            _Linien.Add(New Punktmatrix.Linie(txtPNR_3.Text, txtPNR_4.Text, "", "", "L", "", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        End If


        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(_Linien, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt, Nothing)
        myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(PNR_bauen)

    End Sub

    Private Sub HeaderNeupunkte_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderNeupunkte.LabelClicked
        ' A click on any of the three headers toggles Speichern_aktiv, so two clicks restore the
        ' previous state.
        Me.Speichern_aktiv = Not Me.Speichern_aktiv
    End Sub

    Private Sub cmdPNR_N_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_N.Clicked
        Neupunkt_aus_Grafik_wählen()
    End Sub

    ''' <summary>
    ''' Selecting the whole number on focus means typing replaces it. Empty or Nothing text is left
    ''' alone.
    ''' </summary>
    Private Sub txtPNR_GotFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.GotFocus, txtPNR_2.GotFocus, txtPNR_3.GotFocus, txtPNR_4.GotFocus, txtPNR_N.GotFocus
        Dim Punktnummer As Resco.Controls.DetailView.ItemTextBox = sender
        If Punktnummer.Text IsNot Nothing AndAlso Punktnummer.Text <> "" Then
            Punktnummer.SelectionStart = 0
            Punktnummer.SelectionLength = Punktnummer.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Detail view values are pushed first so the dialog sees current data. The dialog works with
    ''' 1-based positions: from Position_aktuell 2 it receives 3, and an answer of 5 sets
    ''' Position_aktuell to 4. If the same position comes back, nothing is stored or redisplayed.
    ''' </summary>
    Private Sub cmdNeupunktposition_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeupunktposition.Clicked
        Aktualisiere_Detailview_Werte(True)
        Dim neue_Position As Integer = Messwerte_Punktnavigation_Dialog(Me.Position_aktuell + 1, Me._Neupunkte.Count, Me.Punkte_in_aktueller_Berechnung, True)
        If neue_Position <> Position_aktuell + 1 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            Position_aktuell = neue_Position - 1
            Aktuellen_Neupunkt_anzeigen()
        End If
        ' Focus moves to cmdHinzu, and DoEvents lets the pending UI messages run before the
        ' handler returns.
        cmdHinzu.Focus() : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists every new point for the navigation dialog with 1-based indices. The entry at
    ''' Position_aktuell is read from the text box and combo box, because those edits may not yet be
    ''' in _Neupunkte. A code other than the three named ones leaves the Punktcode text unset.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim pnr_i_Punktcode As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        For i As Integer = 0 To _Neupunkte.Count - 1
            Dim Suchdaten As New ctrlPunktnavigation.PNR_Suche_Daten
            Suchdaten.PNR = If(Position_aktuell = i, txtPNR_N.Text, _Neupunkte(i).PNR)
            Suchdaten.Index = i + 1
            Dim punktcode As Berechnungsschritt.mögliche_Punktcodes = If(Position_aktuell = i, Punktcode_in_Combobox, _Neupunkte(i).Punktcode)
            Select Case punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung : Suchdaten.Punktcode = "Neubestimmung"
                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : Suchdaten.Punktcode = "Ignorieren"
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : Suchdaten.Punktcode = "Kontrolle"
            End Select
            pnr_i_Punktcode.Add(Suchdaten)
        Next
        Return pnr_i_Punktcode
    End Function

    Private Sub Seite1_dirty(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.Changed, txtPNR_2.Changed, txtPNR_3.Changed, txtPNR_4.Changed

    End Sub
    ''' <summary>
    ''' The combo box order depends on the parameter. With control points offered, the indices are 0
    ''' Neubestimmung, 1 Kontrollpunkt, 2 Ignorieren; without them, 0 Neubestimmung and 1
    ''' Ignorieren. Any other index, such as -1, reads as Neubestimmung.
    ''' </summary>
    Private Property Punktcode_in_Combobox As Berechnungsschritt.mögliche_Punktcodes
        Get
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1 : Return Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                    Case 2 : Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else : Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            Else
                Select Case cmbNeupunktArt.SelectedIndex
                    Case 1 : Return Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else : Return Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                End Select
            End If
        End Get
        Set(ByVal value As Berechnungsschritt.mögliche_Punktcodes)
            ' The setter mirrors the getter. When control points are not offered, Kontrollpunkt
            ' selects index 0 and so reads back as Neubestimmung.
            If Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten Then
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 2
                    Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            Else
                Select Case value
                    Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : cmbNeupunktArt.SelectedIndex = 1
                    Case Else : cmbNeupunktArt.SelectedIndex = 0
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Polls until cmdPNR_3 has a laid-out text area, then stops itself and overlays the
    ''' right-click button exactly on that area. The overlay is widened by one scaled unit on each
    ''' side and made one unit taller; with Skalierungsfaktor_X = 2, Left moves by 2 and Width grows
    ''' by 4. Disabling cmdPNR_3 lets clicks reach only the overlay.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not cmdPNR_3.ItemTextAreaBounds.IsEmpty Then
            Timer1.Enabled = False
            cmdPNR_3_Rechtsklick.Bounds = cmdPNR_3.ItemTextAreaBounds
            cmdPNR_3_Rechtsklick.Left = cmdPNR_3_Rechtsklick.Left - 1 * Skalierungsfaktor_X
            cmdPNR_3_Rechtsklick.Width = cmdPNR_3_Rechtsklick.Width + 2 * Skalierungsfaktor_X
            cmdPNR_3_Rechtsklick.Height = cmdPNR_3_Rechtsklick.Height + 1 * Skalierungsfaktor_Y
            cmdPNR_3_Rechtsklick.Visible = True
            cmdPNR_3.Enabled = False
            cmdPNR_3_Rechtsklick.Font = cmdPNR_3.TextFont
            cmdPNR_3_Rechtsklick.BorderStyle = Resco.Controls.RescoBorderStyle.Flat
            cmdPNR_3_Rechtsklick.BorderSize = 1
        End If
    End Sub

    Private Sub cmdPNR_3_Rechtsklick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPNR_3_Rechtsklick.Click
        ' A normal click is forwarded to cmdPNR_3's own Clicked handling, so a left click behaves
        ' as it did without the overlay.
        cmdPNR_3.OnClicked(cmdPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
    End Sub

    Private Sub cmdPNR_3_Rechtsklick_Rechtsklick(ByVal sender As MideVo_Controls.ImageButton_MideVo) Handles cmdPNR_3_Rechtsklick.Rechtsklick
        Lotfußpunkt_Modus = Messagebox_mit_Auswahlliste_anzeigen("Punkt 3 verwenden als...", 0, _
            New String() {"Anfangspunkt Gerade 2", "Lotpunkt"}, 0) = 1
    End Sub
End Class
