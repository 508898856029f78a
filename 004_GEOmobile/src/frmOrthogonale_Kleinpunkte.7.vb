' Orthogonal detail point calculation from a start point A and an end point E, including stakeout
' of existing points. The constructor adapts the three pages to portrait screens. The page-two
' buttons manage the `_Neupunkte` list through the index `Position_aktuell`, and they save the
' displayed point before the index changes. `Berechnen` loads A and E, together with the measures
' typed into the detail view, into `_KP_Berechnung` and writes the results back. It is started by
' every change of a measure field and is kept from running nested by `_Berechnung_Läuft`. Clicking
' a coordinate header opens the point details for A or E.
Imports GEO_mobile.Berechnungsschritt
Imports NorbeTia.Formeln
Imports OpenNETCF.Windows.Forms
Imports Resco.Controls.DetailView

Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Maximum number of characters used by `PNR_Eingabefeld_PunktInfo` for the coordinates in the
    ''' A and E headers. The constructor raises it from 7 to 12 on portrait screens.
    ''' </summary>
    Dim _XY_Maximale_Anzahl_Zeichen As Integer = 7

    Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Funktionen.Combobox_Liste_OA_Füllen(cmbOA)
        ' Everything inside this block changes only layout (rows, widths, alignment, heights and
        ' button positions), never data.
        If Funktionen.ist_Hochformat_Bildschirm Then
            _XY_Maximale_Anzahl_Zeichen = 12  ' im Hochformat ist mehr Platz vorhanden

            HeaderTitel.LabelAlignment = HorizontalAlignment.Center
            HeaderTitel2.NewLine = True
            HeaderTitel2.ItemWidth = -1
            HeaderTitel2.LabelAlignment = HorizontalAlignment.Center

            cmdPNR_A.ItemWidth = 60
            txtPNR_A.ItemWidth = -1

            ItemA_XY.NewLine = True
            ItemA_XY.ItemWidth = 60
            ItemA_XY.Visible = True
            HeaderAPkt_Y.LabelAlignment = HorizontalAlignment.Center
            HeaderAPkt_Y.LabelWidth = 85
            HeaderAPkt_Y.ItemWidth = 90
            HeaderAPkt_X.LabelAlignment = HorizontalAlignment.Center
            HeaderAPkt_X.LabelWidth = 85
            HeaderAPkt_X.ItemWidth = 90

            cmdPNR_E.ItemWidth = 60
            txtPNR_E.ItemWidth = -1
            ItemE_XY.NewLine = True
            ItemE_XY.ItemWidth = 60
            ItemE_XY.Visible = True
            HeaderEPkt_Y.LabelAlignment = HorizontalAlignment.Center
            HeaderEPkt_Y.LabelWidth = 85
            HeaderEPkt_Y.ItemWidth = 90
            HeaderEPkt_X.LabelAlignment = HorizontalAlignment.Center
            HeaderEPkt_X.LabelWidth = 85
            HeaderEPkt_X.ItemWidth = 90

            txtMass_A.LabelWidth = 50
            txtMass_A.ItemWidth = 120
            txtMass_E.LabelWidth = 50
            txtMass_E.ItemWidth = 120

            HeaderGerEM.LabelWidth = 50
            HeaderGerEM.ItemWidth = 120
            Item15.ItemWidth = 120
            Item8.Height += 10
            Item18.Height += 10
            'Seite 2
            HeaderNeupunkte.LabelAlignment = HorizontalAlignment.Center
            cmdNeupunktposition.NewLine = True
            cmdNeupunktposition.ItemWidth = -1
            ' The four page-two buttons are 36 wide and placed in one row at y 250, 60 apart: x
            ' 12, 72, 132 and 192.
            cmdLinksNeu.Size = New Size(36, 29)
            cmdLinksNeu.Location = New Point(12, 250)
            cmdRechtsNeu.Size = New Size(36, 29)
            cmdRechtsNeu.Location = New Point(72, 250)
            cmdHinzu.Size = New Size(36, 29)
            cmdHinzu.Location = New Point(132, 250)
            cmdLöschen.Size = New Size(36, 29)
            cmdLöschen.Location = New Point(192, 250)

            txtLinie_seitl.NewLine = True
            txtLinie.ItemWidth = 140
            ' The lateral field copies its widths from `txtLinie` after `txtLinie.ItemWidth` has
            ' been set to 140. Copying them before that line would take the old width.
            txtLinie_seitl.LabelWidth = txtLinie.LabelWidth

            txtLinie_seitl.ItemWidth = txtLinie.ItemWidth
            txtPNR_N.ItemWidth = -1

            txtSY.LabelWidth = 40
            txtSY.ItemWidth = 110
            txtGST.LabelWidth = 40
            txtGST.ItemWidth = 110
            txtKST.LabelWidth = 40
            txtKST.ItemWidth = 110
            txtABM.LabelWidth = 40
            txtDES.LabelWidth = 40
            cmbOA.LabelWidth = 40
            Item47.ItemWidth = 0
            Item6.Height += 4
            Item42.Height += 4
            Item5.Height += 4

            'Seite 3 (Absteckung)
            HeaderAbsteckung.LabelAlignment = HorizontalAlignment.Center

            HeaderAbsteckung2.NewLine = True
            HeaderAbsteckung2.ItemWidth = -1
            HeaderAbsteckung2.LabelAlignment = HorizontalAlignment.Center

            txtLinie_seitl_Absteckung.NewLine = True
            txtLinie_Absteckung.ItemWidth = 140
            ' The stakeout lateral field takes its widths from `txtLinie` on page two, not from
            ' `txtLinie_Absteckung`.
            txtLinie_seitl_Absteckung.LabelWidth = txtLinie.LabelWidth
            txtLinie_seitl_Absteckung.ItemWidth = txtLinie.ItemWidth
            txtPNR_Absteckung.ItemWidth = -1
            ItmAbsteckung_nicht_vorhanden.NewLine = True
            ItmAbsteckung_nicht_vorhanden.Style = RescoItemStyle.SystemFont
            ItmAbsteckung_nicht_vorhanden.LabelWidth = 60
            txtSY_Absteckung.LabelWidth = 40
            txtSY_Absteckung.ItemWidth = 110
            txtGST_Absteckung.LabelWidth = 40
            txtGST_Absteckung.ItemWidth = 110
            txtKST_Absteckung.LabelWidth = 40
            txtKST_Absteckung.ItemWidth = 110
            txtABM_Absteckung.LabelWidth = 40

            txtDES_Absteckung.LabelWidth = 40
            txtOA_Absteckung.LabelWidth = 40

            Item14.ItemWidth = 0
            Item16.Height += 8

            ' Two buttons, each 110 wide, at x 5 and x 125, so a 10 pixel gap remains between
            ' them.
            cmdAbsteckung_Übernehmen.Size = New Size(110, 29)
            cmdAbsteckung_Übernehmen.Location = New Point(5, 250)
            cmdAbsteckung_Abbrechen.Size = New Size(110, 29)
            cmdAbsteckung_Abbrechen.Location = New Point(125, 250)
        End If
        ' Applied regardless of screen orientation.
        txtMass_A_seitl.Enabled = True
        txtMass_E_seitl.Enabled = True
    End Sub

#Region "Neupunkte"

    ''' <summary>
    ''' Before stepping back, the values shown are written into the list so that edits to the
    ''' current point are kept. The new point is then shown and recalculated.
    ''' </summary>
    Private Sub cmdLinksNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        If Position_aktuell > 0 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            Position_aktuell -= 1
            Aktuellen_Neupunkt_anzeigen()
            Berechnen()
        End If
    End Sub

    Private Sub cmdRechtsNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        ' Stepping right is only possible below the last index. With 3 points, only positions 0
        ' and 1 can move right.
        If Position_aktuell < _Neupunkte.Count - 1 Then
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            Position_aktuell += 1
            Aktuellen_Neupunkt_anzeigen()
            Berechnen()
        End If
    End Sub

    Private Sub cmdHinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        ' In demo mode no further point is added once the list holds
        ' `Demomodus_Berechnungspunkte_maximal` entries.
        If Demomodus AndAlso _Neupunkte.Count >= Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        ' Runs before the point number check, so the check works on the values after this update.
        Aktualisiere_Detailview_Werte(True)

        ' A point number of "0" or blank counts as missing: nothing is saved or added, and focus
        ' goes to the point number field.
        If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
            Beep()
            Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Neupunkt eingeben.", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            txtPNR_N.SetFocus()
            Exit Sub
        End If

        ' The displayed point is stored before `Neupunkt_hinzu` replaces the display with an empty
        ' point.
        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
        Neupunkt_hinzu()
    End Sub

    Private Sub Neupunkt_hinzu(Optional ByVal Fokus_Setzen As Boolean = True)
        ' In edit mode the user must confirm appending. Any answer other than OK shows the last
        ' existing point instead of creating one.
        If _Bearbeiten_Modus Then
            Dim Antwort As MsgBoxResult = Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, 256)
            If Antwort <> MsgBoxResult.Ok Then
                Position_aktuell = _Neupunkte.Count - 1
                Aktuellen_Neupunkt_anzeigen()
                cmdHinzu.Focus()
                Exit Sub
            End If
        End If
        ' The new point is appended at the end and becomes current at index Count - 1. Focus goes
        ' to the line measure only when `Fokus_Setzen` is True.
        Dim p As New Neupunkt
        _Neupunkte.Add(p)
        Position_aktuell = _Neupunkte.Count - 1
        Aktuellen_Neupunkt_anzeigen()

        If Fokus_Setzen Then txtLinie.SetFocus()
    End Sub

    Private Sub cmdLöschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        ' Removes the current point only if `Berechnung_Punkt_löschen_Abfrage`, given its point
        ' number and calculation step ID, returns True.
        If Berechnung_Punkt_löschen_Abfrage(_Neupunkte(Position_aktuell).PNR, _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID) Then
            _Neupunkte.RemoveAt(Position_aktuell)
            ' The previous entry is shown afterwards. Example with 3 points: deleting index 2
            ' shows index 1. Deleting index 0 gives -1, which is raised to 0 and shows the former
            ' second point.
            Position_aktuell -= 1
            ' zurück auf den ersten Eintrag in der Datenliste stellen
            If Position_aktuell < 0 Then Position_aktuell = 0
            ' The list is never left empty. A fresh point is created so the page always has one to
            ' display.
            If _Neupunkte.Count = 0 Then ' es muss zumindest ein Neupunkt angezeigt werden
                _Neupunkte.Add(New Neupunkt)
                Position_aktuell = 0
                txtLinie.SetFocus()

            End If
            Aktuellen_Neupunkt_anzeigen()
        End If
    End Sub

    ''' <summary>
    ''' Switches the five page-two navigation and edit buttons together.
    ''' </summary>
    Private Sub Seite_Zwei_enablen(ByVal Enabled As Boolean)
        cmdHinzu.Enabled = Enabled
        cmdLinksNeu.Enabled = Enabled
        cmdLöschen.Enabled = Enabled
        cmdNeupunktseite.Enabled = Enabled
        cmdRechtsNeu.Enabled = Enabled
    End Sub

#End Region

#Region "Berechnen"
    Private Sub Berechnen(Optional ByVal für_Absteckungsreiter As Boolean = False)
        ' Writing `txtLinie` and `txtLinie_seitl` below raises their Changed events, which call
        ' `Berechnen` again. While the flag is set, those nested calls return at once.
        If _Berechnung_Läuft Then Exit Sub

        ' Without A or E, the three result headers are reset to "0" and nothing is calculated.
        If _Punkt_A Is Nothing OrElse _Punkt_E Is Nothing Then
            HeaderGerEM.Value = "0"
            HeaderdSErl.Value = "0"
            HeaderdSIst.Value = "0"
            _Berechnung_Läuft = False
            Exit Sub
        End If
        ' A point without a position stops the calculation without resetting any field.
        If _Punkt_A_Lage Is Nothing Then Exit Sub
        If _Punkt_E_Lage Is Nothing Then Exit Sub
        _Berechnung_Läuft = True

        ' A missing height enters the calculation as 0.
        If _Punkt_A_Höhe Is Nothing Then
            _KP_Berechnung.PA = New Ortho(_Punkt_A_Lage.Y, _Punkt_A_Lage.X, 0)
        Else
            _KP_Berechnung.PA = New Ortho(_Punkt_A_Lage.Y, _Punkt_A_Lage.X, _Punkt_A_Höhe.ci)
        End If

        If _Punkt_E_Höhe Is Nothing Then
            _KP_Berechnung.PE = New Ortho(_Punkt_E_Lage.Y, _Punkt_E_Lage.X, 0)
        Else
            _KP_Berechnung.PE = New Ortho(_Punkt_E_Lage.Y, _Punkt_E_Lage.X, _Punkt_E_Höhe.ci)
        End If
        ' The `_seitl` fields supply the lateral (Y) measures. The plain fields supply the
        ' measures along the line (X).
        _KP_Berechnung.PAY = txtMass_A_seitl.Value
        _KP_Berechnung.PAX = txtMass_A.Value
        _KP_Berechnung.PEY = txtMass_E_seitl.Value
        _KP_Berechnung.PEX = txtMass_E.Value

        _KP_Berechnung.Y = txtLinie_seitl.Value
        _KP_Berechnung.X = txtLinie.Value
        HeaderGerEM.Value = 0.ToString("0.000")

        ' Heights are used only when both A and E have one. Otherwise the result Z is forced to 0.
        If _Punkt_A_Höhe IsNot Nothing AndAlso _Punkt_E_Höhe IsNot Nothing Then
            _KP_Berechnung.Höhen = True
        Else
            _KP_Berechnung.Höhen = False
            _KP_Berechnung.m_Werte.Z = 0
        End If
        ' `Init` runs after all inputs are set and before `Rechnen`.
        _KP_Berechnung.Init()
        _KP_Berechnung.Rechnen()

        If Not für_Absteckungsreiter Then
            ' With the stakeout point code on the main page, the line measures are derived from
            ' the existing point with the new point number rather than typed in. The branch then
            ' ends before the end measure check.
            If Punktcode_in_Combobox = mögliche_Punktcodes.Absteckung Then

                Dim A As Lage = Nothing
                Dim H As Höhe = Nothing
                Dim p As Punkt = Ermittle_Punkt_zu_PNR(txtPNR_N.Text, -1)
                If p IsNot Nothing Then
                    ' The `Tag` of `txtPNR_Absteckung` selects between the current position and
                    ' the ALT position with its height. It is used in both stakeout branches.
                    If Not txtPNR_Absteckung.Tag Then
                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(p, A, H, Parameter.LST, Parameter.HST, True, True, True)
                    Else
                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(p, A, H, "", "", True, True, True)
                    End If
                    ' If no standard position is found, the point's first position is used.
                    If A Is Nothing AndAlso p.Lagen.Count > 0 Then A = p.Lagen(0)
                    If A IsNot Nothing Then
                        _KP_Berechnung.Altpunkt = New Ortho(A.Y, A.X, 0)
                        _KP_Berechnung.Abstecken()
                        ' The "0.###" format drops trailing zeros, so a zero measure is written as
                        ' "0". The test further down compares against exactly that text.
                        txtLinie_seitl.Value = _KP_Berechnung.Y.ToString("0.###")
                        txtLinie.Value = _KP_Berechnung.X.ToString("0.###")
                    Else
                        txtLinie_seitl.Value = 0
                        txtLinie.Value = 0
                    End If
                Else
                    txtLinie_seitl.Value = 0
                    txtLinie.Value = 0
                End If
                ' When both line measures are "0", the coordinates show 0.000 instead of
                ' calculated values.
                If txtLinie.Value = "0" AndAlso txtLinie_seitl.Value = "0" Then
                    txtX.Value = 0.ToString("0.000")
                    txtY.Value = 0.ToString("0.000")
                    txtZ.Value = 0.ToString("0.000")
                Else
                    txtX.Value = _KP_Berechnung.m_Werte.X.ToString("0.000")
                    txtY.Value = _KP_Berechnung.m_Werte.Y.ToString("0.000")
                    txtZ.Value = _KP_Berechnung.m_Werte.Z.ToString("0.000")
                End If
                _Berechnung_Läuft = False
                Exit Sub
            End If
        Else
            ' On the stakeout page the point number comes from `txtPNR_Absteckung`, and the
            ' results go to that page's own fields.
            Dim A As Lage = Nothing
            Dim H As Höhe = Nothing
            Dim p As Punkt = Ermittle_Punkt_zu_PNR(txtPNR_Absteckung.Text, -1)
            If p IsNot Nothing Then
                If Not txtPNR_Absteckung.Tag Then
                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(p, A, H, Parameter.LST, Parameter.HST, True, True, True)
                Else
                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(p, A, H, "", "", True, True, True)
                End If
                If A Is Nothing AndAlso p.Lagen.Count > 0 Then A = p.Lagen(0)
                If A IsNot Nothing Then
                    _KP_Berechnung.Altpunkt = New Ortho(A.Y, A.X, 0)
                    _KP_Berechnung.Abstecken()
                    txtLinie_seitl_Absteckung.Value = _KP_Berechnung.Y.ToString("0.###")
                    txtLinie_Absteckung.Value = _KP_Berechnung.X.ToString("0.###")
                Else
                    txtLinie_seitl_Absteckung.Value = 0
                    txtLinie_Absteckung.Value = 0
                End If
            Else
                txtLinie_seitl_Absteckung.Value = 0
                txtLinie_Absteckung.Value = 0
            End If
            ' Shows the coordinates of the existing point found, or blanks them if none was found.
            If A Is Nothing Then
                txtX_Absteckung.Text = ""
                txtY_Absteckung.Text = ""
            Else
                txtX_Absteckung.Value = A.X.ToString("0.000")
                txtY_Absteckung.Value = A.Y.ToString("0.000")
            End If

            _Berechnung_Läuft = False
            Exit Sub
        End If

        Try
            ' If reading the calculated end measure throws, `_nicht_definiert` is displayed
            ' instead.
            HeaderGerEM.Value = _KP_Berechnung.EndmaßGer.Strecke.ToString("0.000")
        Catch ex As Exception
            HeaderGerEM.Value = _nicht_definiert
        End Try
        ' The permitted difference is looked up from the calculated distance `StreckeGer` using
        ' the distance comparison formula.
        HeaderdSErl.Value = Fehlergrenzen.ermittle_Fehlergrenze(_KP_Berechnung.StreckeGer.Strecke, Fehlergrenzen.mögliche_Formelkennungen.Streckenvergleich, Fehlergrenzen.mögliche_Fehlergrenzen.nicht_definiert).ToString("0.###")
        HeaderdSIst.Value = 0.ToString

        Dim X As Double, Y As Double
        ' As in the stakeout branch, zero line measures give zero coordinates.
        If txtLinie.Value = "0" AndAlso txtLinie_seitl.Value = "0" Then
            X = 0
            Y = 0
        Else
            X = _KP_Berechnung.m_Werte.X
            Y = _KP_Berechnung.m_Werte.Y
        End If
        If Not für_Absteckungsreiter Then
            txtX.Value = X.ToString("0.000")
            txtY.Value = Y.ToString("0.000")
            txtZ.Value = _KP_Berechnung.m_Werte.Z.ToString("0.000")
        Else
            txtX_Absteckung.Value = X.ToString("0.000")
            txtY_Absteckung.Value = Y.ToString("0.000")
        End If

        Dim dS As Double
        ' Calculated end measure minus the measured one. Example: 25.004 - 25.000 gives 0.004.
        ' With no measured value (`PEX` = 0) the difference equals the calculated distance and is
        ' shown as 0.
        dS = _KP_Berechnung.EndmaßGer.Strecke - _KP_Berechnung.PEX
        If dS = _KP_Berechnung.EndmaßGer.Strecke Then dS = 0
        HeaderdSIst.Value = dS.ToString("0.000")
        _Berechnung_Läuft = False
    End Sub

    ''' <summary>
    ''' Any of the six measure fields triggers a recalculation. Changes written by `Berechnen`
    ''' itself end at its running flag.
    ''' </summary>
    Private Sub txtMass_A_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtMass_A.Changed, txtMass_A_seitl.Changed, txtMass_E_seitl.Changed, txtMass_E.Changed, txtLinie_seitl.Changed, txtLinie.Changed
        Berechnen()
    End Sub
#End Region

#Region "Punktliste anzeigen"

    Private Sub HeaderAPkt_X_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderAPkt_X.LabelClicked, HeaderAPkt_X.Clicked, HeaderAPkt_Y.LabelClicked, HeaderAPkt_Y.Clicked
        ' Does nothing until point A has been set.
        If _Punkt_A Is Nothing Then Exit Sub
        Dim IstWGS84 As Boolean
        Punktdetails_anzeigen(_Punkt_A, _Punkt_A_Lage, _Punkt_A_Höhe, IstWGS84)
        ' When the details report WGS84, all four coordinate headers of A and E are rewritten with
        ' the current character limit.
        If IstWGS84 Then
            PNR_Eingabefeld_PunktInfo(HeaderAPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderAPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderEPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderEPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
        End If
        ' Afterwards the view returns to the point number field of A.
        DetailView1.Focus()
        DetailView1.SelectedItem = txtPNR_A
        txtPNR_A.SetFocus()
    End Sub

    ''' <summary>
    ''' Same as the A header handler, but opens point E's details and returns focus to `txtPNR_E`.
    ''' </summary>
    Private Sub HeaderEPkt_X_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderEPkt_X.LabelClicked, HeaderEPkt_X.Clicked, HeaderEPkt_Y.LabelClicked, HeaderEPkt_Y.Clicked
        If _Punkt_E Is Nothing Then Exit Sub
        Dim IstWGS84 As Boolean
        Punktdetails_anzeigen(_Punkt_E, _Punkt_E_Lage, _Punkt_E_Höhe, IstWGS84)
        If IstWGS84 Then
            PNR_Eingabefeld_PunktInfo(HeaderAPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderAPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderEPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
            PNR_Eingabefeld_PunktInfo(HeaderEPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
        End If
        DetailView1.Focus()
        DetailView1.SelectedItem = txtPNR_E
        txtPNR_E.SetFocus()
    End Sub
#End Region


End Class
