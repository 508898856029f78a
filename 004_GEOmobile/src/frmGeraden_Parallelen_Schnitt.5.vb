' Builds a line-intersection calculation from four points entered by point number and shows its
' results on the form. Each of the four number fields, on losing focus, resolves its point through
' Funktionen, or lets the user create the point or add a position in myfrmPunktBearbeitung. It
' stores point, position and height ByRef in slots 0–3 of _Punkt, _Punkt_Lagen and _Punkt_Höhen,
' then triggers Berechnen. Berechnen feeds points 1–2 as the first line and 3–4 as the second into
' a Geradenschnitt object and writes coordinates and distances to labels. The flags
' _txtPNR_LostFocus_läuft, _Verarbeite_Tastendruck and _Berechnung_Läuft stop the focus changes
' and recalculations these steps cause from running nested.
Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

    ''' <summary>
    '''    Wird aufgerufen sobald der Fokus von einem txtPNR verloren geht
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal txtPNR_Control As Resco.Controls.DetailView.Item, ByVal Header_X As Resco.Controls.DetailView.Item, ByVal Header_Y As Resco.Controls.DetailView.Item, ByVal txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)
        Dim Punkt_Objekt_hilf As Punkt
        Dim Objekt As Punkt = Nothing

        ' Reentrancy guard: this method changes SelectedItem and focus, which can raise LostFocus
        ' again, and nested calls must exit here. Every Exit Sub below resets the flag first,
        ' otherwise later focus changes would be ignored.
        If _txtPNR_LostFocus_läuft Then Exit Sub
        _txtPNR_LostFocus_läuft = True

        ' Outside edit mode, the field is skipped while a key is being processed, while the form
        ' is hidden, or when the new-calculation question has already reprocessed all four fields.
        If _Bearbeiten_Modus = False Then
            If _Verarbeite_Tastendruck = True Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If

            If Me.Visible = False Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If

            ' A True result means the four fields were already handled by nested calls inside the
            ' question, so this outer call only releases its flag.
            If Neue_Berechnung_beginnen_Abfrage() = True Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
        End If


        ' While point-number completion is running, the field is left as it is.
        If _PNR_wird_vervollständigt Then
            _txtPNR_LostFocus_läuft = False
            Exit Sub
        End If

        ' Headers are cleared before the lookup, so a zero, declined or failed entry leaves no
        ' stale coordinates on screen.
        Header_X.Label = ""
        Header_Y.Label = ""

        Header_X.LabelBackColor = System.Drawing.Color.Transparent
        Header_Y.LabelBackColor = System.Drawing.Color.Transparent

        ' Any exception while copying the trimmed text is swallowed and processing goes on with
        ' the current text.
        Try
            txtPNR_Control.Value = txtPNR_Control.Text.Trim
        Catch ex As Exception
        End Try

        ' An empty field becomes "0", which the check below treats as "no point".
        If txtPNR_Control.Text = "" Then
            txtPNR_Control.Value = "0"
        End If

        ' reset Variablen zur Punktesicherung
        Punkt_Objekt = Nothing
        ' These are ByRef, so the caller's slot stays empty whenever the method leaves before a
        ' point is resolved, for example for number 0 or a cancelled dialog.
        Punkt_Objekt_Lage = Nothing
        Punkt_Objekt_Höhe = Nothing

        ' Wenn der Punkt auf 0 steht, nichts bearbeiten
        If txtPNR_Control.Text.Trim = "0" Then
            _txtPNR_LostFocus_läuft = False
            Exit Sub
        End If

        ' Identifiziere Punkt 
        Objekt = Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_Control.Value, -1)

        If Objekt IsNot Nothing Then
            Punkt_Objekt = Objekt

            ' The field's Tag acts as a Boolean. False looks up the current standard position and
            ' height, True the ALT ones. Both calls fill the ByRef position and height.
            If Not txtPNR_Control.Tag Then
                Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                Call Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If
        End If

        ' Three outcomes follow: no point at all means create it completely, a point without
        ' position means add a position, and a point with position goes straight to the display
        ' block.
        If Punkt_Objekt Is Nothing Then
            ' Punkt Existiert Überhaupt nicht, daher vollständig anlegen
            If Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Punkt, Nothing) = False Then
                ' The user declined entering data, so the field goes back to "0" and focus returns
                ' to the same field.
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control    ' wichtig für Punkte löschung etc., damit Focus wieder korrekt gesetzt werden kann.
                txtPNR_Control.SetFocus()

                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If


            ' The helper point only carries the typed number and the default statuses from
            ' Parameter. Position 0 is set without a count check, while heights are checked first.
            Punkt_Objekt_hilf = New Punkt
            Punkt_Objekt_hilf.Punktnummer = txtPNR_Control.Text
            Punkt_Objekt_hilf.Lagen.Item(0).Lagestatus = Parameter.LST
            If Punkt_Objekt_hilf.Höhen.Count > 0 Then Punkt_Objekt_hilf.Höhen.Item(0).Höhenstatus = Parameter.HST

            myfrmPunktBearbeitung.ReInit(Punkt_Objekt_hilf, 0, Nothing, False, False)

            If myfrmPunktBearbeitung.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' On OK the dialog's point becomes the selected point, with its first position
                ' and, if any, its first height.
                Punkt_Objekt = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog

                Punkt_Objekt_Lage = Punkt_Objekt.Lagen.Item(0)
                If Punkt_Objekt.Höhen.Count > 0 Then
                    Punkt_Objekt_Höhe = Punkt_Objekt.Höhen.Item(0)
                Else
                    Punkt_Objekt_Höhe = Nothing
                End If

                ' Punkt wurde bereits gespeichert , aber nicht in globale Liste eingefügt
                Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)

                ' The flag is True while the selection moves, so the event wrapper skips Berechnen
                ' for the focus change this causes.
                _Verarbeite_Tastendruck = True
                Me.DetailView1.SelectedItem = txtPNR_Control_nach_OK
                _Verarbeite_Tastendruck = False

                ' Focus moves on to the field the caller named, which is the next number field or
                ' cmdSeiteWechseln after field 4.
                txtPNR_Control_nach_OK.SetFocus()

            Else
                ' On cancel, the field is reset. The display block below then does nothing because
                ' the point is still Nothing.
                txtPNR_Control.Value = "0"
                Me.DetailView1.SelectedItem = txtPNR_Control ' wichtig für Punkte löschung etc., damit Focus wieder korrekt gesetzt werden kann.
                txtPNR_Control.SetFocus()

            End If
        ElseIf Punkt_Objekt_Lage Is Nothing Then
            ' Punkt exisitert, jedoch ohne Lage,-> Dialog aufrufen um Lage einzugeben
            If Funktionen.Abfrage_Punktdaten_jetzt_eingeben(txtPNR_Control.Value, Funktionen.Abfrage_Punktdaten_Art.Lage, Nothing) = False Then
                ' Declining the position entry resets the field the same way as declining a new
                ' point.
                txtPNR_Control.Value = "0"

                Me.DetailView1.SelectedItem = txtPNR_Control ' wichtig für Punkte löschung etc., damit Focus wieder korrekt gesetzt werden kann.
                txtPNR_Control.SetFocus()

                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If

            ' Only the number and statuses go into the dialog. The position it returns is appended
            ' to the already existing point.
            Dim EinzelpunktObjekt As New Punkt
            EinzelpunktObjekt.Punktnummer = txtPNR_Control.Text
            EinzelpunktObjekt.Lagen.Item(0).Lagestatus = Parameter.LST
            If EinzelpunktObjekt.Höhen.Count > 0 Then EinzelpunktObjekt.Höhen.Item(0).Höhenstatus = Parameter.HST

            myfrmPunktBearbeitung.ReInit(EinzelpunktObjekt, 1, Nothing, False, False)

            If myfrmPunktBearbeitung.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The new position becomes the selected position, while the height found by the
                ' lookup is kept.
                Dim EinzelLageObjekt As Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog()
                Punkt_Objekt.Lagen.Add(EinzelLageObjekt)
                Punkt_Objekt_Lage = EinzelLageObjekt

                ' Punktlage wurde bereits gespeichert , aber nicht in globale Liste eingefügt
                Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
            Else
                txtPNR_Control.Value = "0"

                Me.DetailView1.SelectedItem = txtPNR_Control ' wichtig für Punkte löschung etc., damit Focus wieder korrekt gesetzt werden kann.
                txtPNR_Control.SetFocus()

                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
        End If

        'Anzeigen in GUI-Felder
        If Punkt_Objekt IsNot Nothing Then
            ' A point whose ID is 0 or negative is passed to Punkt_Global_aktualisieren again,
            ' this time with True as its second argument.
            If Punkt_Objekt.ID <= 0 Then
                Call Funktionen.Punkt_Global_aktualisieren(Punkt_Objekt, True, False, -1)
            End If

            ' The field is overwritten with the stored point number, and both header rows show the
            ' chosen position, Y with False and X with True.
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            Call Funktionen.PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            Call Funktionen.PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
        End If

        _txtPNR_LostFocus_läuft = False
    End Sub


    ''' <summary>
    ''' Falls bereits eine Berechnung vorhanden ist, fragen ob neue Berechnung anhängen oder aktuellen Schnitt ändern.
    ''' </summary>
    Private Function Neue_Berechnung_beginnen_Abfrage() As Boolean
        Dim Ergebnis As Integer

        ' In edit mode the question is never asked.
        If _Bearbeiten_Modus Then Return False

        ' The question only matters once more than one new point exists.
        If _Neupunkte.Count > 1 Then
            Dim Punkt_1_ändern As Boolean = True
            Dim Punkt_2_ändern As Boolean = True
            Dim Punkt_3_ändern As Boolean = True
            Dim Punkt_4_ändern As Boolean = True

            ' A field counts as changed unless its slot holds a point whose number equals the
            ' field text. An empty slot always counts as changed.
            If _Punkt(0) IsNot Nothing AndAlso _Punkt(0).Punktnummer = txtPNR_1.Text Then Punkt_1_ändern = False
            If _Punkt(1) IsNot Nothing AndAlso _Punkt(1).Punktnummer = txtPNR_2.Text Then Punkt_2_ändern = False
            If _Punkt(2) IsNot Nothing AndAlso _Punkt(2).Punktnummer = txtPNR_3.Text Then Punkt_3_ändern = False
            If _Punkt(3) IsNot Nothing AndAlso _Punkt(3).Punktnummer = txtPNR_4.Text Then Punkt_4_ändern = False

            ' Example: fields 1–3 match their points and field 4 now holds another number, so the
            ' question is asked. If all four match, nothing happens.
            If Punkt_1_ändern = False AndAlso Punkt_2_ändern = False AndAlso Punkt_3_ändern = False AndAlso Punkt_4_ändern = False Then
                Return False
            End If

            ' Result 0 is the first option, appending a new calculation. Any other result keeps
            ' the current intersection and returns False.
            Ergebnis = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Möchten Sie einen neuen Schnitt definieren?", 1, {"Ja, neue Berechnung anhängen", "Nein, aktuellen Schnitt ändern"}, 1)

            ' JA! 
            If Ergebnis = 0 Then
                Dim PNR_1 As String
                Dim PNR_2 As String
                Dim PNR_3 As String
                Dim PNR_4 As String
                Dim Bestanden_1 As Boolean
                Dim Bestanden_2 As Boolean
                Dim Bestanden_3 As Boolean
                Dim Bestanden_4 As Boolean

                ' Angezeigten Neupunkt in Liste aktualisieren
                Call Angezeigten_Neupunkt_in_Liste_aktualisieren(True, True)

                ' The calculation being edited and its starting values are dropped, so the next
                ' result is not tied to them.
                _Berechnung_zum_Bearbeiten = Nothing
                _Berechnung_Ausgangswerte = Nothing

                ' Punktnummern sichern
                PNR_1 = txtPNR_1.Text
                ' The Tag is saved with the number because it decides between current and ALT
                ' lookup.
                Bestanden_1 = txtPNR_1.Tag

                PNR_2 = txtPNR_2.Text
                Bestanden_2 = txtPNR_2.Tag

                PNR_3 = txtPNR_3.Text
                Bestanden_3 = txtPNR_3.Tag

                PNR_4 = txtPNR_4.Text
                Bestanden_4 = txtPNR_4.Tag

                ' Leeren runs between saving and restoring the four numbers and Tags, so those
                ' survive the reset of the form.
                Call Leeren(True, 0)

                txtPNR_1.Text = PNR_1
                txtPNR_1.Tag = Bestanden_1

                txtPNR_2.Text = PNR_2
                txtPNR_2.Tag = Bestanden_2

                txtPNR_3.Text = PNR_3
                txtPNR_3.Tag = Bestanden_3

                txtPNR_4.Text = PNR_4
                txtPNR_4.Tag = Bestanden_4

                Call Aktualisiere_Detailview_Werte(True)

                ' The calling handler still holds this flag True. It is released here so the four
                ' nested calls below are not stopped by the guard.
                _txtPNR_LostFocus_läuft = False

                ' Each call goes through the event wrapper with the field as sender, so the point
                ' is resolved again and Berechnen runs unless a key is being processed.
                Call txtPNR_LostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs())
                Call txtPNR_LostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs())
                Call txtPNR_LostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs())
                Call txtPNR_LostFocus(txtPNR_4, New Resco.Controls.DetailView.ItemEventArgs())

                ' True tells the handler that the fields were already reprocessed.
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the sender to its slot. Field n uses header pair n and slot n-1 and hands focus to the
    ''' next field, or to cmdSeiteWechseln after field 4.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.LostFocus, _
            txtPNR_2.LostFocus, _
            txtPNR_3.LostFocus, _
            txtPNR_4.LostFocus

        If sender Is txtPNR_1 Then
            Call txtPNR_LostFocus(txtPNR_1, Header1Pkt_X, Header1Pkt_Y, txtPNR_2, _Punkt(0), _Punkt_Lagen(0), _Punkt_Höhen(0))
        ElseIf sender Is txtPNR_2 Then
            Call txtPNR_LostFocus(txtPNR_2, Header2Pkt_X, Header2Pkt_Y, txtPNR_3, _Punkt(1), _Punkt_Lagen(1), _Punkt_Höhen(1))
        ElseIf sender Is txtPNR_3 Then
            Call txtPNR_LostFocus(txtPNR_3, Header3Pkt_X, Header3Pkt_Y, txtPNR_4, _Punkt(2), _Punkt_Lagen(2), _Punkt_Höhen(2))

            ' In Lotfußpunkt mode, field 4 copies field 3's number and is resolved as well, so
            ' slots 2 and 3 hold the same point.
            If Lotfußpunkt_Modus = True Then
                txtPNR_4.Text = txtPNR_3.Text
                Call txtPNR_LostFocus(txtPNR_4, Header4Pkt_X, Header4Pkt_Y, cmdSeiteWechseln, _Punkt(3), _Punkt_Lagen(3), _Punkt_Höhen(3))
            End If
        Else
            Call txtPNR_LostFocus(txtPNR_4, Header4Pkt_X, Header4Pkt_Y, cmdSeiteWechseln, _Punkt(3), _Punkt_Lagen(3), _Punkt_Höhen(3))
        End If

        ' The calculation is refreshed after each focus loss, except while a key is being
        ' processed.
        If _Verarbeite_Tastendruck = False Then Call Berechnen()
    End Sub

    Private Sub HeaderPkt_XY_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_Y.Clicked, Header1Pkt_Y.LabelClicked, _
            Header1Pkt_X.Clicked, Header1Pkt_X.LabelClicked, _
            Header2Pkt_Y.Clicked, Header2Pkt_Y.LabelClicked, _
            Header2Pkt_X.Clicked, Header2Pkt_X.LabelClicked, _
            Header3Pkt_Y.Clicked, Header3Pkt_Y.LabelClicked, _
            Header3Pkt_X.Clicked, Header3Pkt_X.LabelClicked, _
            Header4Pkt_Y.Clicked, Header4Pkt_Y.LabelClicked, _
            Header4Pkt_X.Clicked, Header4Pkt_X.LabelClicked
        Dim Punkt_Objekt As Punkt
        Dim Punkt_Objekt_Lage As Lage
        Dim Punkt_Objekt_Höhe As Höhe
        Dim PNR_Control As ItemTextBox_MideVo
        Dim Punktdetailzeile_ja_nein As Boolean

        ' The Else branch covers both headers of point 4.
        If sender Is Header1Pkt_X OrElse sender Is Header1Pkt_Y Then
            Punkt_Objekt = _Punkt(0)
            Punkt_Objekt_Lage = _Punkt_Lagen(0)
            Punkt_Objekt_Höhe = _Punkt_Höhen(0)
            PNR_Control = txtPNR_1
        ElseIf sender Is Header2Pkt_X OrElse sender Is Header2Pkt_Y Then
            Punkt_Objekt = _Punkt(1)
            Punkt_Objekt_Lage = _Punkt_Lagen(1)
            Punkt_Objekt_Höhe = _Punkt_Höhen(1)
            PNR_Control = txtPNR_2
        ElseIf sender Is Header3Pkt_X OrElse sender Is Header3Pkt_Y Then
            Punkt_Objekt = _Punkt(2)
            Punkt_Objekt_Lage = _Punkt_Lagen(2)
            Punkt_Objekt_Höhe = _Punkt_Höhen(2)
            PNR_Control = txtPNR_3
        Else
            Punkt_Objekt = _Punkt(3)
            Punkt_Objekt_Lage = _Punkt_Lagen(3)
            Punkt_Objekt_Höhe = _Punkt_Höhen(3)
            PNR_Control = txtPNR_4
        End If

        ' Details are only shown for a point that has a position. Clicking the header of an empty
        ' slot does nothing.
        If Punkt_Objekt IsNot Nothing AndAlso Punkt_Objekt_Lage IsNot Nothing Then
            ' When the flag comes back True, all eight headers are redrawn, not only the pair that
            ' was clicked.
            Call Funktionen.Punktdetails_anzeigen(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, Punktdetailzeile_ja_nein)

            If Punktdetailzeile_ja_nein = True Then
                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))

                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))

                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header3Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))
                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header3Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))

                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header4Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(3))
                Call Funktionen.PNR_Eingabefeld_PunktInfo(Header4Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(3))
            End If

            ' Focus goes back to the detail view first and then to this point's number field.
            Me.DetailView1.Focus()

            ' Sicherstellen, dass der Focus sofort nach Anzeige wieder hingesetzt wird, da sonst die Fremdeingabe im Eingabefeld landet.
            Me.DetailView1.SelectedItem = PNR_Control
            PNR_Control.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Aktualisiert die Anzeige der neuen Punkte (formatieren).
    ''' </summary>
    Private Sub Aktuellen_Neupunkt_anzeigen()
        ' Position_aktuell must be a valid index. With 3 new points, positions 0 to 2 pass and 3
        ' does nothing.
        If _Neupunkte.Count - 1 >= Position_aktuell Then

            If _Neupunkte(Position_aktuell) IsNot Nothing Then

                ' This flag stays True while the fields are filled from the new point and is reset
                ' at the end.
                _Neupunkt_Anzeige_wird_aufgebaut = True

                Punktcode_in_Combobox = _Neupunkte(Position_aktuell).Punktcode


                ' The combo is disabled only when all four hold: not edit mode, at the last new
                ' point, step ID 0 or less, and no control point offered. Example: a fresh
                ' calculation on its last, unsaved point locks it.
                cmbNeupunktArt.Enabled = _
                    (Not _Bearbeiten_Modus AndAlso _
                    Position_aktuell >= _Neupunkte.Count - 1 AndAlso _
                    _Neupunkte(Position_aktuell).Berechnungsschritt_ID <= 0 AndAlso _
                    Not Parameter.Punktcode_Kontrollpunkt_anbieten) = False

                ' The dummy combo takes the place of the real one whenever the real one is
                ' disabled.
                cmbNeupunktArt.Visible = cmbNeupunktArt.Enabled
                cmbNeupunktArt_Dummy.Visible = Not cmbNeupunktArt.Visible


                txtRaute1.Value = _Neupunkte(Position_aktuell).Raute1
                txtRaute2.Value = _Neupunkte(Position_aktuell).Raute2

                ' Empty strings become Nothing, so these fields show no value.
                Me.txtSY.Value = If(_Neupunkte(Position_aktuell).SY = "", Nothing, _Neupunkte(Position_aktuell).SY)
                Me.txtABM.Value = If(_Neupunkte(Position_aktuell).ABM = "", Nothing, _Neupunkte(Position_aktuell).ABM)

                Me.txtGST.Value = If(_Neupunkte(Position_aktuell).GST = "", Nothing, _Neupunkte(Position_aktuell).GST)
                Me.txtDES.Value = If(_Neupunkte(Position_aktuell).DES = "", Nothing, _Neupunkte(Position_aktuell).DES)
                Me.txtKST.Value = If(_Neupunkte(Position_aktuell).KST = "", Nothing, _Neupunkte(Position_aktuell).KST)
                cmbOA.SelectedIndex = _Neupunkte(Position_aktuell).OA_SelectedIndex


                ' A missing number is shown as an empty field.
                If _Neupunkte(Position_aktuell).PNR Is Nothing Then
                    txtPNR_N.Value = ""
                Else
                    txtPNR_N.Value = _Neupunkte(Position_aktuell).PNR
                End If


                ' The new number is checked against existing points and the label is colored.
                Call Neupunktnummer_vorhanden_prüfen()

                ' Only the code Neubestimmung triggers a recalculation right away.
                Select Case _Neupunkte(Position_aktuell).Punktcode
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                        Call Berechnen()
                End Select


                ' The displayed number is remembered as the last value used for completion.
                _PNR_N_zuletzt_in_Vervollständigung = txtPNR_N.Value

                _Neupunkt_Anzeige_wird_aufgebaut = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Berechnen und Refresh routine
    ''' </summary>
    Private Sub Berechnen()
        ' A second call while a calculation is running is ignored.
        If _Berechnung_Läuft = True Then Exit Sub

        ' All four points are needed. If any position is missing, the method exits without
        ' clearing the labels.
        If _Punkt(0) IsNot Nothing AndAlso _Punkt(1) IsNot Nothing AndAlso _Punkt(2) IsNot Nothing AndAlso _Punkt(3) IsNot Nothing Then
            If _Punkt_Lagen(0) Is Nothing OrElse _
                    _Punkt_Lagen(1) Is Nothing OrElse _
                    _Punkt_Lagen(2) Is Nothing OrElse _
                    _Punkt_Lagen(3) Is Nothing Then Exit Sub

            _Berechnung_Läuft = True

            ' A new calculation object is created on every run, so no result carries over between
            ' runs.
            _Berechnung = New Global.NorbeTia.Formeln.Formeln.Geradenschnitt

            ' A missing height is passed as 0. Points 1 and 2 give PA1 and PE1 of the first line,
            ' points 3 and 4 give PA2 and PE2 of the second.
            If _Punkt_Höhen(0) Is Nothing Then
                _Berechnung.PA1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, 0)
            Else
                _Berechnung.PA1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, _Punkt_Höhen(0).ci)
            End If
            If _Punkt_Höhen(1) Is Nothing Then
                _Berechnung.PE1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, 0)
            Else
                _Berechnung.PE1 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, _Punkt_Höhen(1).ci)
            End If

            If _Punkt_Höhen(2) Is Nothing Then
                _Berechnung.PA2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, 0)
            Else
                _Berechnung.PA2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, _Punkt_Höhen(2).ci)
            End If
            If _Punkt_Höhen(3) Is Nothing Then
                _Berechnung.PE2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(3).Y, _Punkt_Lagen(3).X, 0)
            Else
                _Berechnung.PE2 = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(3).Y, _Punkt_Lagen(3).X, _Punkt_Höhen(3).ci)
            End If


            ' Both a values start at 0 for the first pass. Non-zero field values are only applied
            ' in a second pass.
            _Berechnung.a1 = 0
            _Berechnung.a2 = 0

            ' Parallel points come from the current new point. With an empty number, _PP1 or _PP2
            ' keeps its previous value.
            If _Neupunkte.Count > 0 Then
                If _Neupunkte(Position_aktuell).Parallelpunkt1_PNR <> "" Then
                    _PP1 = Funktionen.Parallelpunkt_initialisieren(_Neupunkte(Position_aktuell).Parallelpunkt1_PNR, Parameter.LST, Parameter.HST, False)
                End If
                If _Neupunkte(Position_aktuell).Parallelpunkt2_PNR <> "" Then
                    _PP2 = Funktionen.Parallelpunkt_initialisieren(_Neupunkte(Position_aktuell).Parallelpunkt2_PNR, Parameter.LST, Parameter.HST, False)
                End If
            End If

            _Berechnung.PP1 = _PP1
            _Berechnung.PP2 = _PP2

            ' Example: heights on points 1, 2 and 3 only fail the first test and pass the second,
            ' giving Schneidend. Heights only on 3 and 4 give LotHöhe. Otherwise Keine is used and
            ' Z is set to 0.
            If _Punkt_Höhen(0) IsNot Nothing AndAlso _Punkt_Höhen(1) IsNot Nothing AndAlso _Punkt_Höhen(2) IsNot Nothing AndAlso _Punkt_Höhen(3) IsNot Nothing Then
                _Berechnung.m_HöhenOption = Global.NorbeTia.Formeln.Formeln.Geradenschnitt.HöhenOptionen.PunkteVorgegeben
            ElseIf _Punkt_Höhen(0) IsNot Nothing AndAlso _Punkt_Höhen(1) IsNot Nothing Then
                _Berechnung.m_HöhenOption = Global.NorbeTia.Formeln.Formeln.Geradenschnitt.HöhenOptionen.Schneidend
            ElseIf _Punkt_Höhen(2) IsNot Nothing AndAlso _Punkt_Höhen(3) IsNot Nothing Then
                _Berechnung.m_HöhenOption = Global.NorbeTia.Formeln.Formeln.Geradenschnitt.HöhenOptionen.LotHöhe
            Else
                _Berechnung.m_HöhenOption = Global.NorbeTia.Formeln.Formeln.Geradenschnitt.HöhenOptionen.Keine
                If _Berechnung.Werte IsNot Nothing Then _Berechnung.Werte.Z = 0
            End If

            ' Init must run before Rechnen. The same pair repeats for the second pass below.
            _Berechnung.Init()
            _Berechnung.Rechnen()

            Me.lbS_1_2.Value = _Berechnung.StrG1.ToString("0.000")
            Me.lbS_3_4.Value = _Berechnung.StrG2.ToString("0.000")

            ' In Lotfußpunkt mode these labels show distances instead of the intersection quality
            ' and the angle. The angle is converted from radians to degrees.
            If Lotfußpunkt_Modus = False Then
                Me.lbSchnittgüte.Value = _Berechnung.SchnittGüte.ToString("0.0000")
                Me.lbSchnittwinkel.Value = Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(_Berechnung.SchnittWinkel).ToString("0.0000")
            Else
                Me.lbSchnittgüte.Value = _Berechnung.Strecke(0).ToString("0.000") & "   " & _Berechnung.Strecke(1).ToString("0.000")
                Me.lbSchnittwinkel.Value = _Berechnung.Strecke(2).ToString("0.000")
            End If

            ' Rauten neu setzen damit seitenrichtung erhalten werden kann.
            If Not (txtRaute1.Value = 0) OrElse Not (txtRaute2.Value = 0) Then
                _Berechnung.a1 = txtRaute1.Value
                _Berechnung.a2 = txtRaute2.Value

                _Berechnung.Init()
                _Berechnung.Rechnen()
            End If


            ' When a parallel point was used, the resulting a value is written back to its field
            ' and the point is cleared, so the next run only uses it if the new point still names
            ' it.
            If _PP1 IsNot Nothing Then
                txtRaute1.Value = _Berechnung.a1
                _PP1 = Nothing
            End If
            If _PP2 IsNot Nothing Then
                txtRaute2.Value = _Berechnung.a2
                _PP2 = Nothing
            End If

            ' Y, X and Z are shown with three decimals, separated by three spaces.
            lbYXZ.Value = _Berechnung.Werte.Y.ToString("0.000") & "   " & _Berechnung.Werte.X.ToString("0.000") & "   " & _Berechnung.Werte.Z.ToString("0.000")

            lbN_1_2.Value = _Berechnung.Strecke(0).ToString("0.000") & "   " & _Berechnung.Strecke(1).ToString("0.000")
            If Lotfußpunkt_Modus = False Then
                lbN_3_4.Value = _Berechnung.Strecke(2).ToString("0.000") & "   " & _Berechnung.Strecke(3).ToString("0.000")
            Else
                ' In Lotfußpunkt mode only Strecke(2) is shown here.
                lbN_3_4.Value = _Berechnung.Strecke(2).ToString("0.000")
            End If
        Else
            ' When a point is missing, only these four labels are cleared.
            lbS_1_2.Text = ""
            lbS_3_4.Text = ""
            lbSchnittgüte.Text = ""
            lbSchnittwinkel.Text = ""
        End If

        ' The guard is released on every path that got past the missing-position check.
        _Berechnung_Läuft = False
    End Sub

    ''' <summary>
    ''' Prüft, ob die Neupunktnummer bereits vorhanden ist, und färbt das Feld entsprechend
    ''' </summary>
    Private Sub Neupunktnummer_vorhanden_prüfen()
        Dim Positionszähler As Integer
        Dim Neupunktnummer_vorhandend As Boolean = False

        ' An empty field or "0" never counts as an existing number, so the label stays black.
        If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
            Positionszähler = -1
            Neupunktnummer_vorhandend = (Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_N.Text, Positionszähler) IsNot Nothing)
        End If

        ' Red marks a new-point number that already belongs to an existing point.
        If Neupunktnummer_vorhandend = True Then
            txtPNR_N.LabelForeColor = System.Drawing.Color.Red
        Else
            txtPNR_N.LabelForeColor = System.Drawing.Color.Black
        End If
    End Sub

End Class
