' Handles the form's steps for picking three starting points and one new point in a point-matrix
' dialog, checking them when the second page opens, and settling the stored calculation when the
' form closes. Each picker disposes and re-creates the shared myfrmPunktmatrix, sets
' _Verarbeite_Tastendruck while the dialog is open, and writes each chosen number into a text
' item, storing its ist_Altpunkt flag in Tag. _Seite1_dirty links the page handler and Closing:
' whichever runs first saves the starting values, recalculates and clears the flag.
' Speichern_aktiv drives the save icons and is read again at closing.
Imports MideVo_Controls

Partial Public Class frmKreis_Geraden_Schnitt

#Region "Deklarationen"

    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' The setter keeps the new-point button caption in step with the index, shown 1-based, so 0
    ''' with three entries in _Neupunkte gives position 1 of 3.
    ''' </summary>
    Private Property Position_aktuell() As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(value As Integer)
            _Position_aktuell = value
            cmdNeupunktposition.Text = Neupunktposition_Buttontext(value + 1, _Neupunkte.Count)
        End Set
    End Property

    ''' <summary>
    ''' Both icon pairs are always updated together, so every save indicator shows the same state.
    ''' </summary>
    Private Property Speichern_aktiv() As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(value As Boolean)
            _Speichern_aktiv = value
            ItemPicture_Speichern1.Image = Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern11.Image = Image_Speichern_Titelleiste_Disk
            If _Speichern_aktiv Then
                ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern12.Image = Image_Speichern_Titelleiste_Ja
            Else
                ItemPicture_Speichern2.Image = Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern12.Image = Image_Speichern_Titelleiste_Nein
            End If

            ' The first assignment only marks the status as initialised, so the beep sounds only
            ' on later changes made while the form is visible.
            If Me.Visible AndAlso _
                _Speichern_Status_initialisiert Then Beep()
            _Speichern_Status_initialisiert = True

            ' A refresh is needed so the new images are drawn at once.
            DetailView1.Refresh()
        End Set
    End Property

#End Region

#Region "Ereignisse"

    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        ' The four new-point buttons are shown on every page except page 0, and focus goes to
        ' txtRaute1 there.
        Dim neupunktposition_sichtbar As Boolean = Not DetailView1.Pages(0).IsCurrent
        cmdHinzu.Visible = neupunktposition_sichtbar
        cmdLinksNeu.Visible = neupunktposition_sichtbar
        cmdLöschen.Visible = neupunktposition_sichtbar
        cmdRechtsNeu.Visible = neupunktposition_sichtbar
        If neupunktposition_sichtbar Then txtRaute1.SetFocus()
        ' Automatic focusing of the first item is turned off on those pages so it does not move
        ' focus away from txtRaute1.
        DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = Not neupunktposition_sichtbar ' sonst führt er das item.focus aus

        If DetailView1.Pages(1).IsCurrent Then
            ' Page 1 needs all three starting points; focus goes to the first missing one in order
            ' 1, 2, 3.
            If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing OrElse _Punkt(2) Is Nothing Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie erst die drei Ausgangspunkte fest.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                If _Punkt(0) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_1
                ElseIf _Punkt(1) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_2
                Else
                    DetailView1.SelectedItem = txtPNR_3
                End If
            Else
                ' Any matching pair among the three point numbers sends the user back to page 0,
                ' for example 10, 12 and 10.
                If (_Punkt(0).Punktnummer = _Punkt(1).Punktnummer) OrElse _
                    (_Punkt(0).Punktnummer = _Punkt(2).Punktnummer) OrElse _
                    (_Punkt(1).Punktnummer = _Punkt(2).Punktnummer) Then

                    DetailView1.Pages(0).Show()
                    Messagebox_mit_Standardbuttons_anzeigen("Punktnummer mehrfach angegeben - bitte überprüfen!", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    DetailView1.SelectedItem = txtPNR_1
                Else
                    ' Saving and recalculating happen only when page-1 input changed, and the flag
                    ' is cleared afterwards so a later page change does not repeat the work.
                    If _Seite1_dirty Then
                        Berechnung_Ausgangswerte_Speichern()
                        Punkte_neu_berechnen()
                        _Seite1_dirty = False
                    End If
                    _Zuletzt_Selektiertes_Control = Nothing
                    DetailView1.SelectedItem = txtRaute1
                End If
            End If
        Else
            ' On any page other than page 1 the flag is cleared without saving.
            _Seite1_dirty = False
        End If
    End Sub

    Private Sub cmdPNR_1_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_1.Clicked

        ' The dialog is disposed and re-created so each pick starts fresh; the Nothing check
        ' creates it when none exists.
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        _Verarbeite_Tastendruck = True

        ' Up to three points may be chosen here, limited to the kinds A, E and KM, and filled into
        ' the three fields in selection order.
        myfrmPunktmatrix.ReInit(Punkte, 3, True, False, True, New String() {"A", "E", "KM"}, 0, Berechnung.Typdefinitionen.Dateibeginn)
        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        Dim gewählte_Punkte As Generic.List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' An empty selection leaves the fields unchanged and returns focus to the first field.
        If gewählte_Punkte.Count = 0 Then
            DetailView1.SelectedItem = txtPNR_1
        Else
            ' Each filled field moves focus to the next, so picking two points fills fields 1 and
            ' 2 and leaves txtPNR_3 selected without calculating.
            If gewählte_Punkte.Count >= 1 Then
                txtPNR_1.Value = gewählte_Punkte(0).Punkt.Punktnummer
                txtPNR_1.Tag = gewählte_Punkte(0).ist_Altpunkt
                txtPNR_1.OnLostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs) ' jedesmal Update damit bearbeiten sonst Bug:           
                Me.DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_2
            End If
            If gewählte_Punkte.Count >= 2 Then
                txtPNR_2.Value = gewählte_Punkte(1).Punkt.Punktnummer
                txtPNR_2.Tag = gewählte_Punkte(1).ist_Altpunkt
                txtPNR_2.OnLostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs) ' jedesmal Update damit bearbeiten sonst Bug:           
                Me.DetailView1.Focus()
                DetailView1.SelectedItem = txtPNR_3
            End If
            If gewählte_Punkte.Count >= 3 Then
                txtPNR_3.Value = gewählte_Punkte(2).Punkt.Punktnummer
                txtPNR_3.Tag = gewählte_Punkte(2).ist_Altpunkt
                txtPNR_3.OnLostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs) ' jedesmal Update damit bearbeiten sonst Bug:
                Me.DetailView1.Focus()
                DetailView1.SelectedItem = cmdSeiteWechseln
                ' The calculation runs only once the third point has been set.
                Berechnen()
            End If
        End If
    End Sub

    Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdPNR_2.Clicked, cmdPNR_3.Clicked

        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        _Verarbeite_Tastendruck = True
        Dim Punktnummer1 As String = txtPNR_1.Value
        Dim Punktnummer2 As String = txtPNR_2.Value
        Dim Punktnummer3 As String = txtPNR_3.Value
        ' A field counts as set only when it is not Nothing, not "0" and not empty.
        Dim Punktnummer1_vorhanden As Boolean = Punktnummer1 IsNot Nothing AndAlso Punktnummer1 <> "0" AndAlso Punktnummer1 <> String.Empty

        Dim Punktnummer2_vorhanden As Boolean = Punktnummer2 IsNot Nothing AndAlso Punktnummer2 <> "0" AndAlso Punktnummer2 <> String.Empty

        Dim Punktnummer3_vorhanden As Boolean = Punktnummer3 IsNot Nothing AndAlso Punktnummer3 <> "0" AndAlso Punktnummer3 <> String.Empty


        Dim Falsche_Reihenfolge_Punktnummern_festgelegt As Boolean = False
        Dim punktposition As Integer = 0

        ' Point 2 needs point 1 first, and point 3 needs points 1 and 2; otherwise the message is
        ' shown and the dialog is not opened.
        If sender Is cmdPNR_2 Then
            punktposition = 1
            If Punktnummer1_vorhanden = False Then Falsche_Reihenfolge_Punktnummern_festgelegt = True
        ElseIf sender Is cmdPNR_3 Then
            punktposition = 2
            If Punktnummer1_vorhanden = False OrElse Punktnummer2_vorhanden = False Then Falsche_Reihenfolge_Punktnummern_festgelegt = True
        End If

        If Falsche_Reihenfolge_Punktnummern_festgelegt Then
            Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie die Punkte entsprechend der Reihenfolge fest.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            _Verarbeite_Tastendruck = False
            Exit Sub
        End If

        ' Only one new point may be picked, and punktposition tells the dialog which slot is being
        ' edited.
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, New String() {"A", "E", "KM"}, punktposition, Berechnung.Typdefinitionen.Dateibeginn)
        ' Points already entered are preselected, so their order in the selection list matches
        ' their field index.
        If Punktnummer1_vorhanden Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(Punktnummer1)
        If Punktnummer2_vorhanden Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(Punktnummer2)
        If Punktnummer3_vorhanden Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(Punktnummer3)
        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        Dim gewählte_Punkte As Generic.List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        Dim sender_txtPNR_x As ItemTextBox_MideVo
        If sender Is cmdPNR_2 Then sender_txtPNR_x = txtPNR_2 Else sender_txtPNR_x = txtPNR_3 ' cmdPNR_3

        ' The result is taken from index punktposition. Example: for point 3 with points 1 and 2
        ' preselected, one new pick gives three entries, and entry 2 is used.
        If gewählte_Punkte.Count > punktposition Then
            sender_txtPNR_x.Value = gewählte_Punkte(punktposition).Punkt.Punktnummer
            sender_txtPNR_x.Tag = gewählte_Punkte(punktposition).ist_Altpunkt
            sender_txtPNR_x.OnLostFocus(sender_txtPNR_x, New Resco.Controls.DetailView.ItemEventArgs) ' jedesmal Update damit bearbeiten sonst Bug:           
            Me.DetailView1.Focus()
            If sender_txtPNR_x Is txtPNR_2 Then
                DetailView1.SelectedItem = txtPNR_3
            Else
                DetailView1.SelectedItem = cmdSeiteWechseln
            End If
        Else
            ' With no pick at that index the field keeps its old value and gets focus again.
            Me.DetailView1.Focus()
            DetailView1.SelectedItem = sender_txtPNR_x
        End If

    End Sub

#End Region


#Region "Funktionen"

    Private Sub Neupunkt_aus_Grafik_wählen()

        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        _Verarbeite_Tastendruck = True

        ' No type filter is passed, so any point may be chosen, and the zoom is prepared before
        ' the dialog opens.
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        Berechnungszoom_initialisieren()
        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        Dim gewählte_Punkte As Generic.List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte
        ' Only a selection of exactly one point is used; otherwise txtPNR_N keeps its value but
        ' still gets focus.
        If gewählte_Punkte.Count = 1 Then
            txtPNR_N.Value = gewählte_Punkte(0).Punkt.Punktnummer
            txtPNR_N.Tag = gewählte_Punkte(0).ist_Altpunkt
        End If
        DetailView1.SelectedItem = txtPNR_N
    End Sub

#End Region

#Region "Aufräumen"

    Private Sub frmKreis_Geraden_Schnitt_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Unsaved page-1 input is saved on close, but points are recalculated only outside edit
        ' mode.
        If _Seite1_dirty Then
            Berechnung_Ausgangswerte_Speichern()
            If Not _Bearbeiten_Modus Then Punkte_neu_berechnen()
        End If
        Call Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)
        ' Outside edit mode the stored calculation is deleted when saving is off, when no new
        ' points exist, or when the only new point still has step ID -1.
        If Not _Bearbeiten_Modus AndAlso _Berechnung_zum_Bearbeiten IsNot Nothing Then
            Dim löschen_erzwingen As Boolean = False
            If Speichern_aktiv Then
                If _Neupunkte.Count = 1 Then
                    If _Neupunkte(Position_aktuell).Berechnungsschritt_ID = -1 Then löschen_erzwingen = True
                ElseIf _Neupunkte.Count = 0 Then
                    löschen_erzwingen = True
                End If
            Else
                löschen_erzwingen = True
            End If
            If löschen_erzwingen Then _Berechnung_zum_Bearbeiten.Löschen()
        End If
        ' The references and background image are cleared so a later session starts without edit
        ' mode or old calculation data.
        _Berechnung_zum_Bearbeiten = Nothing
        _Berechnung_Ausgangswerte = Nothing
        _Bearbeiten_Modus = False
        DetailView1.BackgroundImage = Nothing
    End Sub

#End Region

End Class
