Imports Resco.Controls.DetailView

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

    Private Property Position_aktuell() As Integer
        Get
            Return _Position_aktuell
        End Get
        Set(ByVal value As Integer)
            ' The button shows a 1-based position. For example, value 0 with 3 new points gives
            ' (1, 3).
            _Position_aktuell = value

            ' Buttontext anpassen
            cmdNeupunktposition.Text = Funktionen.Neupunktposition_Buttontext(value + 1, _Neupunkte.Count)
        End Set
    End Property

    Private Property Speichern_aktiv() As Boolean
        Get
            Return _Speichern_aktiv
        End Get
        Set(ByVal value As Boolean)
            _Speichern_aktiv = value

            ' The disk image is always set. Only the second image switches between yes and no.
            ItemPicture_Speichern1.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk
            ItemPicture_Speichern11.Image = Globale_Objekte.Image_Speichern_Titelleiste_Disk

            If _Speichern_aktiv = True Then
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Ja
            Else
                ItemPicture_Speichern2.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
                ItemPicture_Speichern12.Image = Globale_Objekte.Image_Speichern_Titelleiste_Nein
            End If

            ' No beep on the first assignment, which only sets the flag below, and none while the
            ' form is hidden.
            If Me.Visible = True AndAlso _Speichern_Status_initialisiert = True Then Beep()

            _Speichern_Status_initialisiert = True

            DetailView1.Refresh()
        End Set
    End Property

    Private Property Lotfußpunkt_Modus() As Boolean
        Get
            Return _Lotfußpunkt_Modus
        End Get
        Set(ByVal value As Boolean)
            ' Nur bei Wechsel etwas tun:
            If _Lotfußpunkt_Modus = value Then Exit Property

            _Lotfußpunkt_Modus = value

            ' Logik:
            ' Wenn value=TRUE, dann verändert sich der Schnitt 3-4 beim Daten-Berechnen nicht: es wird als Lot von N auf G(3,4) (obwohl je nach Abgriff KEIN Schnitt vorhanden oder G(3,4) nicht definiert)
            ' Es werden nur die Lotfußpunkte berechnet, sonst NICHTS
            '----------------------------------------------------------------------------------------------

            ' Punkt 4 vs. Punkt 3-4
            cmdPNR_4.Enabled = Not (value) ' Punkt 4 sperren /freischalten
            ' Point 4 is locked while only foot points are calculated.
            txtPNR_4.Enabled = Not (value)

            ' 3-4:
            If value = True Then txtPNR_LostFocus(txtPNR_3, New ItemEventArgs) ' Schnittwinkel berechnen, ob N orthogonal ist zu G(1,2)
            lbS_3_4.Visible = Not (value)
            lbS_1_2.Visible = Not (value)
            ' In foot-point mode the placeholder takes the place of the hidden 1/2 and 3/4 labels.
            ItemPlatzhalter_Lot.Visible = value

            ' Bezeichnungen:
            lbSchnittgüte.Label = If(value = True, "N-1/2:", "Schnittgüte:")
            lbSchnittwinkel.Label = If(value = True, "N-Lot:", "Schnittwinkel:")
            lbN_3_4.Label = If(value = True, "N-Lot:", "N-3/4:")

            ' Hilfslinien aus, da sie sonst ewig stehen bleiben, da sie in der Berechnung sonst nicht angefasst werden
            txtRaute2.Enabled = Not (value)

            ' The recalculation runs only after every control has been switched, so it sees the
            ' new mode. It runs only on a real change of mode.
            Me.Berechnen()
        End Set
    End Property

    Private Sub DetailView1_PageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DetailView1.PageChanged
        ' Boolean arithmetic in VB: True is -1, so this is -1 - (-1) = 0 (False) while Pages(0) is
        ' current, and -1 - 0 = -1 (True) on any other page. The variable is True only away from
        ' the first page.
        Dim mybool_sichtbar As Boolean = True - DetailView1.Pages(0).IsCurrent

        cmdHinzu.Visible = mybool_sichtbar
        cmdLinksNeu.Visible = mybool_sichtbar
        cmdLöschen.Visible = mybool_sichtbar
        cmdRechtsNeu.Visible = mybool_sichtbar
        ' The right-click button shows only on the first page, the opposite of the four list
        ' buttons.
        cmdPNR_3_Rechtsklick.Visible = Not (mybool_sichtbar)

        If mybool_sichtbar Then
            ' Bei Wechsel auf Seite 1 (Feldliste), auf das erste Feld gehen
            txtRaute1.SetFocus()
        End If

        ' Selektiert (: ausgewählt) / fokussiert ist NIE das Label, d.h. "bis txtRaute1.SetFocus()" ist obiges irrelevant
        DetailView1.automatisch_erstes_Item_nach_Reiterwechsel_fokussieren = Not (mybool_sichtbar)


        ' Bei Wechsel auf Seite 2 checken, ob wir über 4 Ausgangspunkte verfügen
        '-------------------------------------------------------------

        If DetailView1.Pages(1).IsCurrent Then
            ' All four points are needed before anything is calculated for page 2.
            If _Punkt(0) IsNot Nothing AndAlso _Punkt(1) IsNot Nothing AndAlso _Punkt(2) IsNot Nothing AndAlso _Punkt(3) IsNot Nothing Then
                ' OK, alle Punkte sind vorhanden

                ' Geänderte Ausgangswerte erst prüfen und umrechnen, bevor die Berechnng neu angestossen wird
                If _Seite1_dirty = True Then
                    ' Ausgangswerte neu berechnen
                    Me.Berechnung_Ausgangswerte_Speichern()

                    ' The input values are stored before the points are recalculated, because the
                    ' recalculation works from them.
                    Me.Punkte_neu_berechnen()

                    ' Reset, da Berechnungen durchgeführt
                    _Seite1_dirty = False
                End If

                DetailView1.SelectedItem = txtRaute1

            Else
                ' Irgendein Ausgangspunkt ist noch unvollständig: Betroffenes Feld hervorheben und dorthin springen
                Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie erst die vier Ausgangspunkte fest.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                ' Focus jumps to the first missing point in the order 1, 2, 3. Only when those
                ' three are set is point 4 the missing one.
                If _Punkt(0) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_1
                    Exit Sub
                End If
                If _Punkt(1) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_2
                    Exit Sub
                End If
                If _Punkt(2) Is Nothing Then
                    DetailView1.SelectedItem = txtPNR_3
                    Exit Sub
                End If
                DetailView1.SelectedItem = txtPNR_4
            End If

        Else
            ' A switch to any page other than Pages(1) clears the flag without recalculating.
            _Seite1_dirty = False
        End If
    End Sub


    Private Sub cmdPNR_1_Clicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmdPNR_1.Clicked
        ' Punktmatrix-Klasse initialisieren / aktualisieren:
        ' -----------------------------------------------------------

        Funktionen.Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        ' True only while the modal matrix dialog is open. It is reset right after ShowDialog
        ' returns.
        _Verarbeite_Tastendruck = True

        ' The button for point 1 lets all four points be chosen in one pass, starting at index 0.
        ' The other buttons allow one point each.
        myfrmPunktmatrix.ReInit(Punkte, 4, True, True, True, New String() {"A1", "E1", "A2", "E2"}, 0, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt)
        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        ' * Ergebnis holen *
        '------------------------------------------------------------------------------------------

        Dim myPunktliste As List(Of frmPunktmatrix.Gewählter_Punkt)
        myPunktliste = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        ' When no point comes back, focus returns to the first point field and nothing is
        ' calculated.
        If myPunktliste.Count = 0 Then
            Me.DetailView1.SelectedItem = txtPNR_1
        Else

            With myPunktliste
                If .Count >= 1 Then
                    txtPNR_1.Value = .Item(0).Punkt.Punktnummer
                    txtPNR_1.Tag = .Item(0).ist_Altpunkt
                    ' This runs the field's lost-focus handling as if the user had typed the
                    ' number. The fields are handled in order 1 to 4.
                    txtPNR_1.OnLostFocus(txtPNR_1, New ItemEventArgs)

                    DetailView1.Focus()
                    Me.DetailView1.SelectedItem = txtPNR_2
                End If
                If .Count >= 2 Then
                    txtPNR_2.Value = .Item(1).Punkt.Punktnummer
                    txtPNR_2.Tag = .Item(1).ist_Altpunkt
                    txtPNR_2.OnLostFocus(txtPNR_2, New ItemEventArgs)

                    DetailView1.Focus()
                    Me.DetailView1.SelectedItem = txtPNR_3
                End If
                If .Count >= 3 Then
                    txtPNR_3.Value = .Item(2).Punkt.Punktnummer
                    txtPNR_3.Tag = .Item(2).ist_Altpunkt
                    txtPNR_3.OnLostFocus(txtPNR_3, New ItemEventArgs)

                    DetailView1.Focus()
                    Me.DetailView1.SelectedItem = txtPNR_4
                End If
                If .Count >= 4 Then
                    txtPNR_4.Value = .Item(3).Punkt.Punktnummer
                    txtPNR_4.Tag = .Item(3).ist_Altpunkt

                    txtPNR_4.OnLostFocus(txtPNR_4, New ItemEventArgs)

                    DetailView1.Focus()
                    Me.DetailView1.SelectedItem = cmdSeiteWechseln
                    ' The calculation starts only when all four points came back. With fewer,
                    ' focus stops at the next empty field.
                    Me.Berechnen()
                End If
            End With
        End If
    End Sub

    Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmdPNR_2.Clicked, cmdPNR_3.Clicked, cmdPNR_4.Clicked
        ' Punktmatrix-Klasse initialisieren / aktualisieren:
        ' Im abgewählten Modus möchte man schon wissen, wo der Lotfußpunkt hin zeigt!! --> wie MeistBenutzt&Bearbeiten laden
        '-----------------------------------------------------------

        Funktionen.Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

        _Verarbeite_Tastendruck = True

        Dim mytextbox As ItemTextBox_MideVo

        ' * Vorher getätigte Auswahl berücksichtigen *
        '----------------------------------------------------
        Dim myPNR1 As String = txtPNR_1.Value
        Dim myPNR2 As String = txtPNR_2.Value
        Dim myPNR3 As String = txtPNR_3.Value
        Dim myPNR4 As String = txtPNR_4.Value

        ' Gesetzte Punkte prüfen
        Dim myPNR1_gesetzt As Boolean = If(myPNR1 Is Nothing OrElse myPNR1 = "0" OrElse myPNR1 = String.Empty, False, True)
        Dim myPNR2_gesetzt As Boolean = If(myPNR2 Is Nothing OrElse myPNR2 = "0" OrElse myPNR2 = String.Empty, False, True)
        Dim myPNR3_gesetzt As Boolean = If(myPNR3 Is Nothing OrElse myPNR3 = "0" OrElse myPNR3 = String.Empty, False, True)
        Dim myPNR4_gesetzt As Boolean = If(myPNR4 Is Nothing OrElse myPNR4 = "0" OrElse myPNR4 = String.Empty, False, True)

        Dim myFehler_aufgetreten As Boolean = False ' Wird später auf TRUE gesetzt, wenn die Punktreihenfolge nicht stimmt
        Dim myPNR_Matrix As Integer = 0 ' Der wievielte Punkt ist das überhaupt

        If sender Is cmdPNR_2 Then ' 2. Punkt
            myPNR_Matrix = 1

            ' Each point needs all earlier points. Point 4, for example, needs points 1, 2 and 3.
            If myPNR1_gesetzt = False Then myFehler_aufgetreten = True

        ElseIf sender Is cmdPNR_3 Then ' 3. Punkt
            myPNR_Matrix = 2
            If myPNR1_gesetzt = False OrElse myPNR2_gesetzt = False Then myFehler_aufgetreten = True

        Else ' 4. Punkt
            myPNR_Matrix = 3
            If myPNR1_gesetzt = False OrElse myPNR2_gesetzt = False OrElse myPNR3_gesetzt = False Then myFehler_aufgetreten = True
        End If


        If myFehler_aufgetreten = True Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte legen Sie die Punkte entsprechend der Reihenfolge fest.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

            ' The flag is reset on this early exit as well, so it never stays True without an open
            ' dialog.
            _Verarbeite_Tastendruck = False
            Exit Sub
        End If

        ' Matrix anpassen
        myfrmPunktmatrix.ReInit(Punkte, 1, True, True, False, New String() {"A1", "E1", "A2", "E2"}, myPNR_Matrix, Berechnung.Typdefinitionen.Geraden_Parallelenschnitt)
        ' The selection is seeded in the order 1 to 4, so each chosen point keeps its index in the
        ' returned list.
        If myPNR1_gesetzt = True Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(myPNR1)
        If myPNR2_gesetzt = True Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(myPNR2)
        If myPNR3_gesetzt = True Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(myPNR3)
        If myPNR4_gesetzt = True Then myfrmPunktmatrix.Punktwahl_Gewählten_Punkt_hinzufügen(myPNR4)

        myfrmPunktmatrix.ShowDialog()

        _Verarbeite_Tastendruck = False

        ' * Ergebnis holen *
        '------------------------------------------------------------------------------------------

        Dim myPunktliste As List(Of frmPunktmatrix.Gewählter_Punkt)
        myPunktliste = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        If sender Is cmdPNR_2 Then ' 2. Punkt
            mytextbox = txtPNR_2
        ElseIf sender Is cmdPNR_3 Then ' 3. Punkt
            mytextbox = txtPNR_3
        Else ' 4. Punkt
            mytextbox = txtPNR_4
        End If

        If myPunktliste.Count > myPNR_Matrix Then
            ' The dialog was seeded with the earlier points in order 1 to 4, so the point for this
            ' button is read at index myPNR_Matrix (1 to 3), not at index 0.
            mytextbox.Value = myPunktliste.Item(myPNR_Matrix).Punkt.Punktnummer
            mytextbox.Tag = myPunktliste.Item(myPNR_Matrix).ist_Altpunkt
            mytextbox.OnLostFocus(mytextbox, New ItemEventArgs)


            DetailView1.Focus()
            If mytextbox Is txtPNR_2 Then ' 2. Punkt
                DetailView1.SelectedItem = txtPNR_3
            ElseIf mytextbox Is txtPNR_3 Then ' 3. Punkt
                DetailView1.SelectedItem = txtPNR_4
            ElseIf mytextbox Is txtPNR_4 Then
                DetailView1.SelectedItem = cmdSeiteWechseln
            End If

        Else
            DetailView1.Focus()
            DetailView1.SelectedItem = mytextbox
        End If
    End Sub


    Private Sub frmGeraden_Parallelen_Schnitt_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If _Seite1_dirty = True Then
            ' Nach der Berechnung eine Geraden-Berechnung checken, ob eine Eingabe in die Eingabefelder vorliegt.
            ' Wenn Ja, diese Berechnung abspeichern, und Eingabefelder löschen:
            '-------------------------------------------

            ' Neu berechnen
            Me.Berechnung_Ausgangswerte_Speichern()

            ' Punkte nochmals neu berechnen, falls Änderungen in Punkt 3+4 vorgenommen wurden (bei "neu" und Bearbeitung)
            If _Bearbeiten_Modus = False Then
                ' In edit mode the stored input values are updated, but the points are not
                ' recalculated here.
                Me.Punkte_neu_berechnen()
            End If


        End If


        ' Angezeigten Neupunkt (wegen Änderung evtl.) abspeichern, falls zum Auflösungszeitpunkt überhaupt ein Neupunkt existiert
        Me.Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True) ' Prüfen und Neberechnung Nötig, falls Änderung im Formular aufgetreten?

        ' Unterschied Neu / Bearbeiten:
        If _Bearbeiten_Modus = False AndAlso _Berechnung_zum_Bearbeiten IsNot Nothing Then

            ' Neu
            Dim mybool_löschen As Boolean = False

            ' In new mode the calculation is deleted when saving is off, when no new point exists,
            ' or when the only new point has Berechnungsschritt_ID -1.
            If Speichern_aktiv = True Then ' Fall 1
                If _Neupunkte.Count = 1 Then
                    If _Neupunkte(Me.Position_aktuell).Berechnungsschritt_ID = -1 Then mybool_löschen = True
                ElseIf _Neupunkte.Count = 0 Then ' Wurde nicht gezeichnet
                    mybool_löschen = True
                End If
            Else
                ' Bei enthaltenem oder nicht enthaltenem (mid. 1 war leer) keinen Neupunkt
                mybool_löschen = True
            End If

            If mybool_löschen = True Then _Berechnung_zum_Bearbeiten.Löschen()
        End If

        ' These are cleared only after the delete decision above, which needs
        ' _Berechnung_zum_Bearbeiten.
        _Berechnung_zum_Bearbeiten = Nothing
        _Berechnung_Ausgangswerte = Nothing

        _Bearbeiten_Modus = False
        DetailView1.BackgroundImage = Nothing

    End Sub
End Class
