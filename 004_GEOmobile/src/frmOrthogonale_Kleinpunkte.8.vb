' Runs an editing form for a calculation whose detail view has pages 0, 1 and 2: the A- and
' E-points with their measures, the list of new points, and a stake-out page. _Neupunkte holds
' every entry, Position_aktuell selects the one shown in the fields, and data moves between them
' through Aktuellen_Neupunkt_anzeigen and Angezeigten_Neupunkt_in_Liste_aktualisieren.
' Initialisiere_Berechnung loads stored calculation steps into these fields and the list. Page
' changes check that A and E are valid and recalculate when _Seite1_dirty is set. Closing saves
' the base values and may delete a new calculation that was never filled.
Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

#Region "Konstanten, Strukturen, Variablen, Initialisierung"


#End Region


#Region "Bedienelemente"

#Region "Initialisiere Berechnung"


#End Region

#Region "F-Tasten"

#End Region

#Region "Absteckung der Neupunkte"

#End Region

#End Region

#Region "Neupunkt-Funktionen"

#End Region

#Region "Detailview-Eigenschaften"

    ''' <summary>
    ''' Visibility is set before validation, so a bounce back to page 0 still leaves the buttons
    ''' matching the page the user tried to open.
    ''' </summary>
    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged

        ' Only page index 1 shows the four list-editing buttons and gives focus to txtLinie.
        Dim Neupunktseite As Boolean = DetailView1.Pages(1).IsCurrent

        cmdHinzu.Visible = Neupunktseite
        cmdLinksNeu.Visible = Neupunktseite
        cmdLöschen.Visible = Neupunktseite
        cmdRechtsNeu.Visible = Neupunktseite
        If Neupunktseite Then txtLinie.SetFocus()
        ' Automatic focus of the first item is turned off on the new-point page, because txtLinie
        ' has just received focus explicitly.
        DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = Not Neupunktseite

        'Visibility der Absteckung-Buttons setzen
        Dim Absteckung_aktiv = DetailView1.Pages(2).IsCurrent
        cmdAbsteckung_Übernehmen.Visible = Absteckung_aktiv
        cmdAbsteckung_Abbrechen.Visible = Absteckung_aktiv

        'Punkt A- oder E-Punkt noch nicht festgelegt?
        If Not DetailView1.Pages(0).IsCurrent Then
            ' Leaving page 0 without both points forces the view back. Focus goes to the A field
            ' if A is missing, otherwise to the E field.
            If _Punkt_A Is Nothing OrElse _Punkt_E Is Nothing Then
                DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie erst den A- und den E-Punkt fest.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
                DetailView1.SelectedItem = If(_Punkt_A Is Nothing, txtPNR_A, txtPNR_E)
                Exit Sub
            End If

            'Punktnummer A-Punkt = Punktnummer E-Punkt?
            If _Punkt_A.Punktnummer = _Punkt_E.Punktnummer Then
                ' Identical point numbers for A and E also send the user back, with focus on the A
                ' field.
                DetailView1.Pages(0).Show()
                Messagebox_mit_Standardbuttons_anzeigen("Punktnummer mehrfach angegeben - bitte überprüfen!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
                DetailView1.SelectedItem = txtPNR_A
                Exit Sub
            End If

            'Änderungen an A- oder E-Punkt oder an den Messdaten? Dann Daten abspeichern und neu berechnen!
            If _Seite1_dirty Then
                ' The base values are stored before the new points are recalculated. Clearing the
                ' flag afterwards stops the next page switch from repeating the work.
                Berechnung_Ausgangswerte_Speichern()
                Punkte_neu_berechnen()
                _Seite1_dirty = False
            End If

            'Text für 3. Seite anpassen.
            If Absteckung_aktiv Then
                ' Relies on _Neupunkte holding at least one entry. If the last entry already has
                ' line or lateral values, one more point is counted: with 3 entries and the last
                ' one filled, the label reads "Punkt 4 von 4", otherwise "Punkt 3 von 3".
                If _Neupunkte(_Neupunkte.Count - 1).Linie_oder_seitlich_vorhanden Then
                    HeaderAbsteckung2.Label = "Punkt " & _Neupunkte.Count + 1 & " von " & _Neupunkte.Count + 1
                Else
                    HeaderAbsteckung2.Label = "Punkt " & _Neupunkte.Count & " von " & _Neupunkte.Count
                End If

                ' Calls the lost-focus handler directly, so the stake-out fields are filled for
                ' the number that PageChanging copied into txtPNR_Absteckung.
                txtPNR_Absteckung_LostFocus(txtPNR_Absteckung, New Resco.Controls.DetailView.ItemEventArgs)
            End If
        Else
            ' Arriving on page 0 clears the flag, so only edits made during this visit cause the
            ' save and recalculation on leaving it.
            _Seite1_dirty = False

        End If
    End Sub


    Private Sub cmdNeupunktseite_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeupunktseite.Clicked
        ' Setting the index raises PageChanged, which can switch straight back to page 0. That is
        ' why the page index is checked again before focusing txtLinie.
        DetailView1.CurrentPageIndex = 1
        If DetailView1.CurrentPageIndex <> 0 Then
            DetailView1.SelectedItem = txtLinie
            txtLinie.SetFocus()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The chosen code controls the editor. Absteckung disables every measurement and attribute
    ''' field, and every other code enables them. Ignorieren also hides X and Y. Afterwards a
    ''' stake-out point reruns the point-number logic, any other point is recalculated, and in both
    ''' cases the new point number is checked.
    ''' </summary>
    Private Sub cmbNeupunktArt_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbNeupunktArt.Changed
        'Eigenschaften zum Punktcode hinzufügen / wegnehmen
        Dim Mit_Eigenschaft As Integer
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Absteckung Then
            Mit_Eigenschaft = 0
        Else
            Mit_Eigenschaft = 1
        End If

        'Detailview Enabled-Eigenschaft für Messdaten anpassen
        Dim Detailview_Sichtbar = Mit_Eigenschaft = 1
        txtLinie.Enabled = Detailview_Sichtbar
        txtLinie_seitl.Enabled = Detailview_Sichtbar
        txtSY.Enabled = Detailview_Sichtbar
        txtABM.Enabled = Detailview_Sichtbar
        txtDES.Enabled = Detailview_Sichtbar
        txtGST.Enabled = Detailview_Sichtbar
        txtKST.Enabled = Detailview_Sichtbar
        cmbOA.Enabled = Detailview_Sichtbar

        'Ignorierpunkt: X, Y nicht anzeigen
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
            txtX.Visible = False
            txtY.Visible = False
        Else
            txtX.Visible = True
            txtY.Visible = True
        End If

        'Positionsdaten neu berechnen und Punktcode nachrüsten
        If Not Detailview_Sichtbar Then
            ' Nothing is passed as event args, so the change handler must not depend on them.
            txtPNR_N_Changed(txtPNR_N, Nothing)
        Else
            Berechnen(False)
        End If

        Neupunktnummer_vorhanden_prüfen()

    End Sub

    '''<summary>Zeigt die aktuellen X-, Y- und Z-Werte an.</summary>
    Private Sub txtXY_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtY.LabelClicked, txtY.Clicked, txtX.LabelClicked, txtX.Clicked

        ' Shows the stored coordinates of the list entry at Position_aktuell, not the field
        ' contents, so values not yet written back to the list do not appear.
        Messagebox_mit_Standardbuttons_anzeigen("X: " & _Neupunkte(_Position_aktuell).X & Environment.NewLine &
                                                "Y: " & _Neupunkte(_Position_aktuell).Y & Environment.NewLine &
                                                "Z: " & _Neupunkte(_Position_aktuell).Z, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, -1)
    End Sub


#Region "Punktmatrix"


    ''' <summary>
    ''' Fills the point matrix with the A and E numbers plus each new point whose number is not
    ''' Nothing, "" or "0". For example, entries "", "101" and "0" add only "101" after A and E.
    ''' Only the accepted entries also go into the point-code list.
    ''' </summary>
    Public Sub Berechnungszoom_initialisieren()

        'Punktdaten erfassen (berechnete NP vorab hinzufügen)
        Dim PNR_of_Points As New List(Of String)
        Dim PNR_und_Punktcode As New List(Of PNR_und_Punktcode)
        PNR_of_Points.Add(txtPNR_A.Text)
        PNR_of_Points.Add(txtPNR_E.Text)
        If _Neupunkte.Count > 0 Then
            For i As Integer = 0 To _Neupunkte.Count - 1
                If Not _Neupunkte(i).PNR Is Nothing AndAlso _Neupunkte(i).PNR <> "" AndAlso _Neupunkte(i).PNR <> "0" Then
                    PNR_of_Points.Add(_Neupunkte(i).PNR)
                    PNR_und_Punktcode.Add(New PNR_und_Punktcode(_Neupunkte(i).PNR, _Neupunkte(i).Punktcode))
                End If
            Next
        End If

        'Matrix Form und Linien definieren
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        ' The points must be passed before the lines and point codes below.
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Punkte(PNR_of_Points)


        '###########################
        '### Definiere Km-Maße #####
        '###########################
        Dim Kmaße As New List(Of Object)
        ' The order is fixed as A lateral, A, E lateral, E, and the matrix receives the list in
        ' that order.
        Kmaße.Add(txtMass_A_seitl.Value)
        Kmaße.Add(txtMass_A.Value)
        Kmaße.Add(txtMass_E_seitl.Value)
        Kmaße.Add(txtMass_E.Value)

        '###########################
        '### Definiere Linien   ####
        '###########################
        Dim Linien_für_Punktmatrix_anzeigen As New List(Of Punktmatrix.Linie)
        ' One line, from A to E, labelled "A" and "E", is drawn as the reference line.
        Linien_für_Punktmatrix_anzeigen.Add(New Punktmatrix.Linie(txtPNR_A.Text, txtPNR_E.Text, "", "", "A", "E", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung))
        ' The type and measures are given so the matrix can draw the line for this kind of
        ' calculation.
        myfrmPunktmatrix.Berechnungszoom_initialisiere_Linien(Linien_für_Punktmatrix_anzeigen, Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung, Kmaße)


        '######################################
        '### Initialisiere aktuellen Punkt  ###
        '######################################
        myfrmPunktmatrix.Berechungszoom_initialisiere_Punktcodes(PNR_und_Punktcode)

    End Sub


    ''' <summary>
    ''' Recreates the point matrix each time, so no selection or state remains from an earlier
    ''' opening. The matrix is opened with the new points of this calculation marked, and the result
    ''' is written to txtPNR_N.
    ''' </summary>
    Private Sub cmdPNR_N_Clicked(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_N.Clicked

        'Form mit Dispose freigeben, Variablen nullen.
        Form_Dispose_x86(myfrmPunktmatrix)

        'Punktmatrix öffnen
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        'Silent Click schalten
        _Verarbeite_Tastendruck = True

        'Initialisiere Punktmatrix
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)

        ' Must come after ReInit, because ReInit resets the matrix that the zoom data is added to.
        Berechnungszoom_initialisieren()

        ' Modal, so the selection can be read as soon as the dialog returns.
        myfrmPunktmatrix.ShowDialog()

        'Silent Click wieder löschen
        _Verarbeite_Tastendruck = False

        'Datenveränderungen abarbeiten
        Dim PunktAusgewaehlt_Liste As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' Only a single chosen point is taken. With zero or several points chosen, txtPNR_N keeps
        ' its text.
        If PunktAusgewaehlt_Liste.Count = 1 Then
            txtPNR_N.Text = PunktAusgewaehlt_Liste(0).Punkt.Punktnummer
            ' Tag holds the old-point flag, the same convention used for txtPNR_A and txtPNR_E
            ' when a stored calculation is loaded.
            txtPNR_N.Tag = PunktAusgewaehlt_Liste(0).ist_Altpunkt
        End If

        'Textbox aktualisieren.
        DetailView1.SelectedItem = txtPNR_N
        txtPNR_N.SetFocus()

    End Sub


#End Region

    ''' <summary>Aktualisiert die Detailview-Oberfläche mit den Daten der Berechnung.</summary>
    ''' <param name="Berechnung_zum_Bearbeiten">Muss angegeben werden. Die Liste "Neupunkte" wird dann aus der Berechnung gefüllt. Für eine Berechnung sind mindestens die Ausgangsdaten notwendig.</param>
    ''' <param name="springe_zu_PNR">Optionaler Punkt, springt zur angegebenen PNR-Position</param>
    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, Optional ByVal springe_zu_PNR As String = "")
        ' Rebuilds the form from the stored steps of the calculation. Base-value steps fill page
        ' 0, calculation steps and stake-out steps each become a Neupunkt, and then one entry is
        ' shown and calculated. If A and E resolve, the view moves to the new-point page.
        Cursor_Waitcursor()

        ' Closing checks this flag to skip the recalculation and never deletes the calculation
        ' while it is set.
        _Bearbeiten_Modus = True

        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten


        ' The background marks correction mode. Closing sets it back to Nothing.
        DetailView1.BackgroundImage = Image_Korrekturmodus


        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung, Messgrößen_Typ.Winkelmaße)

        Leeren(True, 0)

        _Neupunkte.Clear()
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        If Berechnungsschritte.Count > 0 Then
            For i As Integer = 0 To Berechnungsschritte.Count - 1
                If Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte Then

                    txtPNR_A.Text = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    txtPNR_A.Tag = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    ' Runs the field's lost-focus processing as if the user had left the field, so
                    ' the stored number is resolved the same way as typed input.
                    txtPNR_A.OnLostFocus(txtPNR_A, New Resco.Controls.DetailView.ItemEventArgs)

                    ' The number is assigned again after that processing, so the field ends up
                    ' showing the stored value.
                    txtPNR_A.Text = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)

                    txtPNR_E.Text = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    txtPNR_E.Tag = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                    txtPNR_E.OnLostFocus(txtPNR_E, New Resco.Controls.DetailView.ItemEventArgs)

                    txtPNR_E.Text = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)

                    txtMass_A.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass)
                    txtMass_A_seitl.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass_seitlich)

                    txtMass_E.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass)
                    txtMass_E_seitl.Value = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass_seitlich)

                    ' Kept so Berechnung_Ausgangswerte_Speichern can update this existing step.
                    _Berechnung_Ausgangswerte = Berechnungsschritte(i)

                    _Seite1_dirty = False 'Verhindern, dass Berechnung durchgeführt wird, hier noch nichts vorhanden

                ElseIf Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung Then
                    'Neuer Neupunkt wird hinzugefügt.

                    'Neuen Punkt erstellen
                    Dim N As New Neupunkt

                    ' The stored index is converted to the point code. Stake-out steps below
                    ' ignore it and always get Absteckung.
                    N.Punktcode = CInt(Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))
                    N.PNR = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    N.Absteckung_ALT_Punkt = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    N.ABM = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    N.DES = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    N.GST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)

                    N.KST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    N.Linie = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie)
                    N.OA = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                    N.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(N.OA)
                    N.seitlich = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)
                    N.SY = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    ' Links the entry to its stored step. Closing treats an ID of -1 as a step not
                    ' yet stored.
                    N.Berechnungsschritt_ID = Berechnungsschritte(i).ID

                    _Neupunkte.Add(N)

                ElseIf Berechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.orthogonale_Absteckung Then
                    'Neue Absteckung wird hinzugefügt.

                    'Neuen Punkt erstellen
                    Dim N As New Neupunkt

                    ' The point code comes from the step type, not from a stored index.
                    N.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Absteckung
                    N.PNR = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    N.Absteckung_ALT_Punkt = Berechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    N.ABM = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    N.DES = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    N.GST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)

                    N.KST = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    N.Linie = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie)
                    N.OA = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                    N.OA_SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(N.OA)
                    N.seitlich = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich)
                    N.SY = Berechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    N.Berechnungsschritt_ID = Berechnungsschritte(i).ID

                    _Neupunkte.Add(N)

                    ' Unlike calculation entries, each stake-out entry is displayed, run through
                    ' the point-number change handler, calculated and written back to the list
                    ' immediately during loading.
                    Position_aktuell = _Neupunkte.Count - 1

                    Aktuellen_Neupunkt_anzeigen()
                    txtPNR_N.OnChanged(txtPNR_N, New Resco.Controls.DetailView.ItemEventArgs)

                    Berechnen(False)
                    Angezeigten_Neupunkt_in_Liste_aktualisieren(True, False)

                End If
            Next
        End If

        If _Neupunkte.Count > 0 Then
            ' The last entry is shown by default. If springe_zu_PNR is given, the first matching
            ' entry wins: with entries "101", "102", "101" and "101" requested, index 0 is shown.
            Position_aktuell = _Neupunkte.Count - 1
            'Wo befinden wir uns aufgrund des übergebenen Strings?
            If springe_zu_PNR <> "" Then
                For i As Integer = 0 To _Neupunkte.Count - 1
                    If _Neupunkte(i).PNR = springe_zu_PNR Then Position_aktuell = i : Exit For
                Next
            End If
        Else
            ' An empty calculation gets one blank entry, so index 0 is valid for display and for
            ' the handlers that read _Neupunkte(Position_aktuell).
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
        End If

        _txtPNR_LostFocus_läuft = True

        Aktuellen_Neupunkt_anzeigen()
        Berechnen(False)

        ' If A or E could not be resolved, the view stays on page 0 with focus on the missing
        ' field. Otherwise the switch to page 1 runs the PageChanged checks.
        If _Punkt_A Is Nothing OrElse _Punkt_E Is Nothing Then
            DetailView1.SelectedItem = If(_Punkt_A Is Nothing, txtPNR_A, txtPNR_E)
        Else
            DetailView1.CurrentPageIndex = 1
            cmdHinzu.Focus()
        End If

        _txtPNR_LostFocus_läuft = False

        Cursor_Default()
    End Sub

    ''' <summary>
    ''' The order matters: pending base values are saved, and points are recalculated only for a new
    ''' calculation. Then the displayed entry is written back before deciding whether to delete.
    ''' </summary>
    Private Sub frmOrthogonale_Kleinpunkte_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        'Irgendetwas geändert? Dann neu berechnen
        If _Seite1_dirty Then
            'Kleinen Teil aus Punkte_neu_berechnen übernehmen
            Berechnung_Ausgangswerte_Speichern()
            If Not _Bearbeiten_Modus Then Punkte_neu_berechnen()
        End If

        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

        'Ganze Berechnung löschen bzw. Blankoberechnung zurücksetzen.
        If Not _Bearbeiten_Modus AndAlso Not _Berechnung_zum_Bearbeiten Is Nothing Then

            Dim Berechnungsschritt_löschenmit_Berechnung As Boolean = False

            ' With saving active, the calculation is deleted only if the list is empty, or holds
            ' one entry with no stored step (ID -1). With saving off, it is always deleted.
            ' Example: one blank entry is deleted, two entries are kept.
            If Speichern_aktiv Then
                If _Neupunkte.Count = 1 Then
                    If _Neupunkte(Position_aktuell).Berechnungsschritt_ID = -1 Then
                        Berechnungsschritt_löschenmit_Berechnung = True
                    End If
                ElseIf _Neupunkte.Count = 0 Then
                    Berechnungsschritt_löschenmit_Berechnung = True
                End If
            Else
                Berechnungsschritt_löschenmit_Berechnung = True
            End If

            If Berechnungsschritt_löschenmit_Berechnung Then _Berechnung_zum_Bearbeiten.Löschen()
        End If


        ' Resets the shared state, so the next Initialisiere_Berechnung or new calculation starts
        ' without old references.
        _Berechnung_zum_Bearbeiten = Nothing
        _Berechnung_Ausgangswerte = Nothing
        _Bearbeiten_Modus = False

        DetailView1.BackgroundImage = Nothing

    End Sub

    ''' <summary>
    ''' Sets the flag consumed by PageChanged and Closing.
    ''' </summary>
    Private Sub Seite1_dirty()
        _Seite1_dirty = True
    End Sub

    ''' <summary>
    ''' Writes the displayed entry back, then walks the list. Each Neubestimmung entry is made
    ''' current, displayed, calculated and written back, and other codes are skipped.
    ''' Position_aktuell ends on the last Neubestimmung: with codes Neubestimmung, Absteckung,
    ''' Neubestimmung, entries 0 and 2 are calculated and index 2 stays current.
    ''' </summary>
    Private Sub Punkte_neu_berechnen()

        DetailView1.SuspendRedraw()

        If _Neupunkte.Count > 0 Then
            Cursor_Waitcursor()

            'Angezeigten Punkte in Liste aktualisieren
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

            For i As Integer = 0 To _Neupunkte.Count - 1
                'Aus dem Punktcode die Berechnungsart ableiten.
                Select Case _Neupunkte(i).Punktcode
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        Position_aktuell = i

                        Aktuellen_Neupunkt_anzeigen()

                        'Berechnen
                        Berechnen(False)

                        Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

                End Select
            Next


            Cursor_Default()

        End If
        ' Outside the If, so redraw resumes even when the list is empty and SuspendRedraw stays
        ' paired.
        DetailView1.ResumeRedraw()
    End Sub

#Region "KeyDown-Events"

    ''' <summary>
    ''' Alt plus a key on the list buttons switches the tab. The key code becomes a lowercase
    ''' character, so Alt+N (KeyValue 78) gives "n".
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdLinksNeu.KeyDown, cmdRechtsNeu.KeyDown, cmdHinzu.KeyDown, cmdLöschen.KeyDown
        If e.Alt Then
            e.Handled = True
            Dim Taste As String = ChrW(e.KeyValue).ToString.ToLower
            Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Taste)
        End If
    End Sub

#End Region

#Region "Neuer Neupunkt"


    ''' <summary>
    ''' Clicking any header toggles Speichern_aktiv, which Closing uses to decide whether an unsaved
    ''' new calculation is deleted.
    ''' </summary>
    Private Sub HeaderNeupunkte_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles HeaderTitel.LabelClicked, HeaderTitel2.LabelClicked, HeaderNeupunkte.LabelClicked, HeaderAbsteckung.LabelClicked, HeaderAbsteckung2.LabelClicked
        Speichern_aktiv = Not Speichern_aktiv
    End Sub

    ''' <summary>
    ''' Selects the whole number so typing replaces it. Empty fields are left alone.
    ''' </summary>
    Private Sub txtPNR_GotFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_A.GotFocus, txtPNR_E.GotFocus, txtPNR_N.GotFocus
        Dim txt As Resco.Controls.DetailView.ItemTextBox = sender
        If txt.Text Is Nothing OrElse txt.Text = "" Then Exit Sub
        txt.SelectionStart = 0
        txt.SelectionLength = txt.Text.Length
    End Sub

    ''' <summary>
    ''' The dialog counts from 1: Position_aktuell 2 is passed as 3, and a returned 5 selects index
    ''' 4. The shown entry is written back only when the position actually changes.
    ''' </summary>
    Private Sub cmdNeupunktposition_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdNeupunktposition.Clicked
        Aktualisiere_Detailview_Werte(True)

        Dim s As Integer = Messwerte_Punktnavigation_Dialog(Position_aktuell + 1, _Neupunkte.Count, Punkte_in_aktueller_Berechnung(), True)
        If s <> Position_aktuell + 1 Then
            'gesuchte Punktnummer wurde gefunden
            Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
            Position_aktuell = s - 1
            Aktuellen_Neupunkt_anzeigen()
        End If
        cmdHinzu.Focus()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds the navigation list with 1-based indexes. For the current entry it uses the text box
    ''' and combobox, because those edits may not be written back yet.
    ''' </summary>
    Private Function Punkte_in_aktueller_Berechnung() As List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        Dim Punktdetails As ctrlPunktnavigation.PNR_Suche_Daten
        Dim Punktnummerliste As New List(Of ctrlPunktnavigation.PNR_Suche_Daten)
        For i As Integer = 0 To _Neupunkte.Count - 1
            Punktdetails = New ctrlPunktnavigation.PNR_Suche_Daten
            Punktdetails.PNR = If(i = Position_aktuell, txtPNR_N.Text, _Neupunkte(i).PNR)
            Punktdetails.Index = CInt(i + 1)

            Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes = If(i = Position_aktuell, Punktcode_in_Combobox, _Neupunkte(i).Punktcode)

            ' A code outside these four leaves Punktcode unset for that entry.
            Select Case Punktcode
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung : Punktdetails.Punktcode = "Neubestimmung"
                Case Berechnungsschritt.mögliche_Punktcodes.Absteckung : Punktdetails.Punktcode = "Absteckung"
                Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren : Punktdetails.Punktcode = "Ignorieren"
                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt : Punktdetails.Punktcode = "Kontrolle"
            End Select

            Punktnummerliste.Add(Punktdetails)
        Next
        Return Punktnummerliste
    End Function


#End Region


    Private Sub DetailView1_PageChanging(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.PageChangeEventArgs) Handles DetailView1.PageChanging
        ' Entering the stake-out page clears its fields and copies the new point number, which
        ' PageChanged then processes through the stake-out lost-focus handler.
        If e.NewPageIndex = 2 Then
            Leeren(False, 3)
            txtPNR_Absteckung.Text = txtPNR_N.Text
        ElseIf e.NewPageIndex = 1 AndAlso e.OldPageIndex = 2 Then
            Aktuellen_Neupunkt_anzeigen()
            Berechnen(False)
        End If
    End Sub

End Class
