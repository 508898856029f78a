' Drives point-number entry, navigation and the property selection helper for a DetailView form
' titled "Schnitt, Geraden". Point numbers are entered in four input fields txtPNR_1 to txtPNR_4
' and one new-point field txtPNR_N. PNR_Vervollständigen completes the value in the selected
' field, fills the new point's property fields and moves the selection on. Nächstes_Control and
' Vorheriges_Control move focus, but hold it on a PNR field that is still empty or "0". Leeren
' resets page one, page two or both, and on reset starts a fresh calculation with a single empty
' new point.
Imports Resco.Controls.DetailView
Imports MideVo_Controls

Partial Public Class frmGeraden_Parallelen_Schnitt
    Inherits MideVo_Controls.Form

#Region " Variablen"
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on Auswahlhilfe_geschlossen binds to whatever
    ''' instance is assigned to this field.
    ''' </summary>
    Private WithEvents Auswahlhilfe As ctrlAuswahlhilfe
#End Region

#Region " Eigenschaften"
    ''' <summary>
    ''' Acts only while DetailView1 has focus and one of the five PNR items is selected; otherwise
    ''' it just sets and clears _PNR_wird_vervollständigt. The flag is cleared again after End Try,
    ''' so it also ends up False when an exception is shown through Fehlerdialog.
    ''' </summary>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Neueingabe_erzwingen As Boolean = False, Optional ByVal automatisch_Weiterspringen As Boolean = True, Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        ' _PNR_wird_vervollständigt ist für das Caret-Ereignis interessant.
        ' Bei automatischer Vervollständigung per Tastendruck wird der Cursor ggf. mit "SelectionStart" neu positioniert.
        ' Wenn der Cursor allerdings auch bei einer Änderung per Selektieren in die Liste neu positioniert wird, wird bei der Listenansicht
        ' eine im Text nach Hinten gesetzte 0 direkt wieder gestrichen. (Beispiel: "21000" wird zu "2100" oder „2000“ wird zu „200“, ...)
        ' Dies wird mit der Variable _PNR_wird_vervollständigt verhindert.

        _PNR_wird_vervollständigt = True

        Try
            Dim DVActive_Item As Resco.Controls.DetailView.Item

            If DetailView1.Focused = True Then
                ' Called before the selected item is read; it re-selects the same item after
                ' DetailView1.UpdateControl, so DVActive_Item is the item that was active.
                Aktualisiere_Detailview_Werte()

                DVActive_Item = DetailView1.SelectedItem
                ' Select Case True takes the first case whose expression is True; the empty first
                ' branch lets the five PNR items through, and any other item leaves through Exit
                ' Try.
                Select Case True
                    Case DVActive_Item Is txtPNR_1, DVActive_Item Is txtPNR_2, DVActive_Item Is txtPNR_3, DVActive_Item Is txtPNR_4, DVActive_Item Is txtPNR_N

                    Case Else
                        Exit Try
                End Select

                ' For the new point, the previous new point's PNR is passed in, e.g.
                ' Position_aktuell = 2 passes _Neupunkte.Item(1).PNR; at position 0 there is no
                ' predecessor, so 0 is passed. A True result skips the lookup and change events
                ' and goes straight to prefilling and jumping at weiter.
                If DVActive_Item Is txtPNR_N Then
                    If Position_aktuell > 0 Then
                        If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _Neupunkte.Item(Position_aktuell - 1).PNR) = True Then
                            GoTo weiter
                        End If
                    Else
                        If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) = True Then
                            GoTo weiter
                        End If
                    End If
                End If

                ' For the new point, the code chosen in the combobox decides whether a lookup
                ' runs: Anschluss, Kanalprisma and Kontrollpunkt codes always go on, Neubestimmung
                ' only when the last parameter is True, and Ignorieren never does.
                If DVActive_Item Is txtPNR_N Then
                    Select Case Punktcode_in_Combobox
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Kanalprisma, Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt

                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                            If übereinstimmende_PNR_auch_ohne_passenden_LST_listen = False Then GoTo weiter

                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                            GoTo weiter
                    End Select
                End If

                _Verarbeite_Tastendruck = True

                ' Empty or "0" text counts as nothing entered, so no lookup is made. The input
                ' fields pass their Tag to Ermittle_Ähnliche_PNR, while the new-point field passes
                ' different flags and False in that position.
                If DVActive_Item.Text <> "" AndAlso DVActive_Item.Text <> "0" Then
                    If Not Neueingabe_erzwingen Then
                        If DVActive_Item Is txtPNR_N Then
                            With DVActive_Item
                                .Value = Ermittle_Ähnliche_PNR(DVActive_Item.Value, Nothing, True, Liste_erzwingen, False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, False)
                            End With
                        Else
                            With DVActive_Item
                                .Value = Ermittle_Ähnliche_PNR(DVActive_Item.Value, Nothing, True, Liste_erzwingen, True, "", False, .Tag)
                            End With
                        End If
                    End If

                    ' An empty lookup result is replaced by "0", which the jump logic below treats
                    ' as unfilled, so the selection stays on this item.
                    If DVActive_Item.Text = "" Then
                        DVActive_Item.Value = "0"
                    End If
                End If

                _Verarbeite_Tastendruck = False

                ' Cleared before the manual OnChanged and OnLostFocus calls so that those handlers
                ' run with the flag False; paths that jump to weiter are covered by the reset
                ' after End Try.
                _PNR_wird_vervollständigt = False

                ' The item's change and lost-focus handlers are invoked directly with empty event
                ' args, so the completed value reaches them just as after an edit.
                Dim myea As Resco.Controls.DetailView.ItemEventArgs = New Resco.Controls.DetailView.ItemEventArgs()
                DVActive_Item.OnChanged(DVActive_Item, myea)
                DVActive_Item.OnLostFocus(DVActive_Item, myea)

weiter:
                If (DVActive_Item Is txtPNR_N) Then
                    ' Remembers the last number used, so the property fields are prefilled only
                    ' when the new-point number changed; completing the same number again does not
                    ' overwrite txtSY, txtABM and the others.
                    If (_PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse Not _PNR_N_zuletzt_in_Vervollständigung = DVActive_Item.Value) Then
                        _PNR_N_zuletzt_in_Vervollständigung = DVActive_Item.Value
                        PNR_Eigenschaftsfelder_vorbelegen(DVActive_Item.Value, DVActive_Item.Tag, txtSY, txtABM, cmbOA, txtGST, txtKST, txtDES)
                    End If
                End If

                ' Jump order is txtPNR_1, txtPNR_2, txtPNR_3, txtPNR_4, then cmdSeiteWechseln;
                ' txtPNR_N moves focus to cmdHinzu instead. With an empty or "0" value, or with
                ' jumping off, the same item is re-selected.
                If automatisch_Weiterspringen = True Then
                    If DVActive_Item.Text <> "" AndAlso DVActive_Item.Text <> "0" Then
                        _Verarbeite_Tastendruck = True
                        If DVActive_Item Is txtPNR_1 Then
                            DetailView1.SelectedItem = txtPNR_2
                        ElseIf DVActive_Item Is txtPNR_2 Then
                            DetailView1.SelectedItem = txtPNR_3
                        ElseIf DVActive_Item Is txtPNR_3 Then
                            DetailView1.SelectedItem = txtPNR_4
                        ElseIf DVActive_Item Is txtPNR_4 Then
                            DetailView1.SelectedItem = cmdSeiteWechseln
                        ElseIf DVActive_Item Is txtPNR_N Then
                            cmdHinzu.Focus()
                        End If
                        _Verarbeite_Tastendruck = False
                    Else
                        DetailView1.SelectedItem = DVActive_Item
                    End If
                Else
                    DetailView1.SelectedItem = DVActive_Item
                End If
            End If

        Catch ex As System.Exception
            Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try

        _PNR_wird_vervollständigt = False
    End Sub
    ''' <summary>
    ''' With Events_ignorieren True, _Verarbeite_Tastendruck stays True while DetailView1 is updated
    ''' and the previous selection restored.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        If Events_ignorieren = True Then _Verarbeite_Tastendruck = True

        Dim aktives_Control As Object = DetailView1.SelectedItem

        DetailView1.UpdateControl()

        DetailView1.SelectedItem = aktives_Control

        If Events_ignorieren = True Then _Verarbeite_Tastendruck = False
    End Sub
    ''' <summary>
    ''' Moves forward only when the current PNR field holds a value. "0" jumps to keine_Änderung,
    ''' which leaves focus and _Zuletzt_Selektiertes_Control as they are; empty text exits the same
    ''' way.
    ''' </summary>
    Private Sub Nächstes_Control()
        Aktualisiere_Detailview_Werte()

        'Focus nur ändern, wenn das vorherige Control korrekt gefüllt wurde (kein text und PNR ungleich 0)
        If DetailView1.SelectedItem Is txtPNR_1 OrElse _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" Then
                GoTo keine_Änderung
            ElseIf txtPNR_1.Text.Trim = "" Then
                Exit Sub
            End If
        End If

        If DetailView1.SelectedItem Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" Then
                GoTo keine_Änderung
            ElseIf txtPNR_2.Text.Trim = "" Then
                Exit Sub
            End If
        End If

        If DetailView1.SelectedItem Is txtPNR_3 Then
            If txtPNR_3.Text.Trim = "0" Then
                GoTo keine_Änderung
            ElseIf txtPNR_3.Text.Trim = "" Then
                Exit Sub
            End If
        End If

        If DetailView1.SelectedItem Is txtPNR_4 Then
            If txtPNR_4.Text.Trim = "0" Then
                GoTo keine_Änderung
            ElseIf txtPNR_4.Text.Trim = "" Then
                Exit Sub
            End If
        End If

        If DetailView1.SelectedItem Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" Then
                GoTo keine_Änderung
            ElseIf txtPNR_N.Text.Trim = "" Then
                Exit Sub
            End If
        End If

        ' cmbOA is the last item before the add button, so focus goes to cmdHinzu instead of the
        ' next DetailView item.
        If DetailView1.SelectedItem Is cmbOA Then
            cmdHinzu.Focus()
            Exit Sub
        End If

        ' After the move, if _Zuletzt_Selektiertes_Control names a PNR field that is still empty
        ' or "0", the selection is put back on it. Otherwise the marker is cleared.
        Dim geändert As Boolean = Detailview_Focus_NächstesControl(DetailView1, False, True, False)

        If _Zuletzt_Selektiertes_Control Is txtPNR_1 Then
            If txtPNR_1.Text.Trim = "0" OrElse txtPNR_1.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_1
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_2 Then
            If txtPNR_2.Text.Trim = "0" OrElse txtPNR_2.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_2
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_3 Then
            If txtPNR_3.Text.Trim = "0" OrElse txtPNR_3.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_3
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_4 Then
            If txtPNR_4.Text.Trim = "0" OrElse txtPNR_4.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_4
                Exit Sub
            End If
        End If
        If _Zuletzt_Selektiertes_Control Is txtPNR_N Then
            If txtPNR_N.Text.Trim = "0" OrElse txtPNR_N.Text.Trim = "" Then
                DetailView1.SelectedItem = txtPNR_N
                Exit Sub
            End If
        End If
        _Zuletzt_Selektiertes_Control = Nothing
keine_Änderung:
    End Sub
    ''' <summary>
    ''' Moving backwards has no fill check. The marker is cleared so that a later Nächstes_Control
    ''' does not pull focus back to an earlier field.
    ''' </summary>
    Private Sub Vorheriges_Control()
        Dim geändert As Boolean = Detailview_Focus_NächstesControl(DetailView1, True, True, False)
        _Zuletzt_Selektiertes_Control = Nothing
    End Sub
    Private Sub Neupunkt_aus_Grafik_wählen()
        ' If myfrmPunktmatrix is Nothing after Form_Dispose_x86, a new instance is built; ReInit
        ' then loads Punkte into it before the modal dialog.
        Form_Dispose_x86(myfrmPunktmatrix)

        If myfrmPunktmatrix Is Nothing Then
            myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)
        End If

        ' Held True for the whole time the modal point matrix is open.
        _Verarbeite_Tastendruck = True
        myfrmPunktmatrix.ReInit(Punkte, 1, True, False, False, Nothing, 0, Berechnung.Typdefinitionen.Dateibeginn)
        Berechnungszoom_initialisieren()
        myfrmPunktmatrix.ShowDialog()
        _Verarbeite_Tastendruck = False

        Dim Punktliste As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

        ' Only a single chosen point is taken over; zero or several leave txtPNR_N unchanged,
        ' though it is still selected afterwards. Tag stores ist_Altpunkt, which
        ' PNR_Vervollständigen later passes to PNR_Eigenschaftsfelder_vorbelegen.
        If Punktliste.Count = 1 Then
            With txtPNR_N
                .Value = Punktliste.Item(0).Punkt.Punktnummer
                .Tag = Punktliste.Item(0).ist_Altpunkt
            End With
        End If
        DetailView1.SelectedItem = txtPNR_N
    End Sub

    ''' <summary>
    ''' Opens the helper only for one of six property items. _Auswahlhilfe_Item keeps which item it
    ''' was, and Auswahlhilfe_geschlossen reads it again. For cmbOA, the index is converted with
    ''' Objektart_OA_zu_ComboboxIndex before it is passed.
    ''' </summary>
    Private Sub Auswahlhilfe_anzeigen()
        _Auswahlhilfe_angezeigt = False
        _Auswahlhilfe_Item = DetailView1.SelectedItem
        'Abmarkungsart
        If _Auswahlhilfe_Item Is txtABM Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Abmarkungsarten, txtABM, Me, -1, CStr(txtABM.Value), "Abmarkungsart")
            'OA, Objektart
        ElseIf _Auswahlhilfe_Item Is cmbOA Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.UnterstuetzeAlkisPunktObjekte, cmbOA, Me, -1, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex), "Objektart")
            'SY, OA, Symbolcodes
        ElseIf _Auswahlhilfe_Item Is txtSY Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Symbolcode, txtSY, Me, -1, CStr(txtSY.Value), "Symbolcode")
            'Genauigkeitsstufe
        ElseIf _Auswahlhilfe_Item Is txtGST Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe, txtGST, Me, -1, CStr(txtGST.Value), "Genauigkeit")
            'Koordinatenstatus
        ElseIf _Auswahlhilfe_Item Is txtKST Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Koordinatenstatus, txtKST, Me, -1, CStr(txtKST.Value), "Koord.-Status")
            'Herkunft
        ElseIf _Auswahlhilfe_Item Is txtDES Then
            _Auswahlhilfe_angezeigt = True
            Auswahlhilfe.Init(Funktionen_Auswahlhilfe.Typ.Herkunft, txtDES, Me, -1, CStr(txtDES.Value), "Herkunft")
        End If
        If _Auswahlhilfe_angezeigt Then
            Auswahlhilfe.Show()
            Auswahlhilfe.BringToFront()
        End If
    End Sub
    ''' <summary>
    ''' On OK, the chosen Kennung is written into the remembered item; for cmbOA, the Bezeichnung is
    ''' converted back to a combobox index. Whatever the result, selection and focus return to the
    ''' remembered item.
    ''' </summary>
    Private Sub Auswahlhilfe_geschlossen() Handles Auswahlhilfe.Fenster_geschlossen
        If Auswahlhilfe.DialogResult = Windows.Forms.DialogResult.OK Then
            If _Auswahlhilfe_Item Is txtABM Then
                txtABM.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is cmbOA Then
                cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(Auswahlhilfe.Gewählte_Bezeichnung)
            ElseIf _Auswahlhilfe_Item Is txtSY Then
                txtSY.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtGST Then
                txtGST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtKST Then
                txtKST.Value = Auswahlhilfe.Gewählte_Kennung
            ElseIf _Auswahlhilfe_Item Is txtDES Then
                txtDES.Value = Auswahlhilfe.Gewählte_Kennung
            End If
        End If
        DetailView1.SelectedItem = _Auswahlhilfe_Item
        ' SelectedItem can be Nothing here, so SetFocus is guarded before DetailView1 itself takes
        ' focus.
        If Not IsNothing(DetailView1.SelectedItem) Then DetailView1.SelectedItem.SetFocus()
        DetailView1.Focus()

        _Auswahlhilfe_angezeigt = False
    End Sub
#End Region

    Private Sub frmGeraden_Parallelen_Schnitt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True 'alle Tastendrücke zuerst an Form (nicht an aktives Control) übergeben
        Skalieren(Me, 0, 0)
        Form_initialisiere_HardwareKeys_und_OnScreenTastatur(Me)

        'Combobox-Einträge für Punktcodes (neu, wird nur verwendet, bei Neubestimmung vorhandener Punkte bzw. bei Anschlusspunkten)
        Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt, 1)
        TABLET_numerische_Tastatur_anzeigen()

        Me.Speichern_aktiv = Parameter.Vorwahl_BerechnungSpeichern_interpretiert

        ' In edit mode the save pictures are hidden and Leeren is not called below, so values
        ' already in the form are kept.
        ItemPicture_Speichern1.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern2.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern11.Visible = Not _Bearbeiten_Modus
        ItemPicture_Speichern12.Visible = Not _Bearbeiten_Modus

        ' Outside edit mode the title is padded with spaces equal to Skalierungsfaktor_X rounded
        ' away from zero. For example, 1.5 rounds to 2, giving 2 spaces plus the seven in the
        ' literal. On a portrait screen, Trim removes all of these leading spaces.
        HeaderTitel.Label = If(_Bearbeiten_Modus = False, Global.NorbeTia.Basis.Funktionen.String_anhand_Zeichen_und_Anzahl(" ", CInt(Global.NorbeTia.Basis.Funktionen.RoundAwayFromZero(Skalierungsfaktor_X, 0))) + "       Schnitt, Geraden", "Schnitt, Geraden")
        If ist_Hochformat_Bildschirm() Then HeaderTitel.Label = HeaderTitel.Label.Trim
        HeaderNeupunkte.Label = HeaderTitel.Label
        If _Bearbeiten_Modus = False Then
            DetailView1.CurrentPageIndex = 0
            Leeren()
        End If

        ' The timer starts last, after the page, title and fields are set up.
        Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Nur_Seite_n set to 0 clears both pages, 1 only the input points and 2 only the new-point
    ''' page. For example, Leeren(False, 2) clears the new-point page but keeps the input points and
    ''' _Neupunkte. _Neupunkt_Anzeige_wird_aufgebaut stays True until Aktuellen_Neupunkt_anzeigen
    ''' has returned.
    ''' </summary>
    Private Sub Leeren(Optional ByVal Reset As Boolean = True, Optional ByVal Nur_Seite_n As Integer = 0)
        _Neupunkt_Anzeige_wird_aufgebaut = True
        'Punktanzeige
        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 Then
            _Zuletzt_Selektiertes_Control = Nothing

            Header1Pkt_X.Label = ""
            Header1Pkt_Y.Label = ""
            Header2Pkt_X.Label = ""
            Header2Pkt_Y.Label = ""
            Header3Pkt_X.Label = ""
            Header3Pkt_Y.Label = ""
            Header4Pkt_X.Label = ""
            Header4Pkt_Y.Label = ""

            Header1Pkt_X.LabelBackColor = System.Drawing.Color.Transparent
            Header1Pkt_Y.LabelBackColor = System.Drawing.Color.Transparent
            Header2Pkt_X.LabelBackColor = System.Drawing.Color.Transparent
            Header2Pkt_Y.LabelBackColor = System.Drawing.Color.Transparent
            Header3Pkt_X.LabelBackColor = System.Drawing.Color.Transparent
            Header3Pkt_Y.LabelBackColor = System.Drawing.Color.Transparent
            Header4Pkt_X.LabelBackColor = System.Drawing.Color.Transparent
            Header4Pkt_Y.LabelBackColor = System.Drawing.Color.Transparent

            lbS_1_2.Text = ""
            lbS_3_4.Text = ""

            lbSchnittgüte.Text = ""
            lbSchnittwinkel.Text = ""

            txtPNR_1.Value = ""
            txtPNR_2.Value = ""
            txtPNR_3.Value = ""
            txtPNR_4.Value = ""

            ' Tag False matches the ist_Altpunkt value that a graphical selection stores in a PNR
            ' field's Tag.
            txtPNR_1.Tag = False
            txtPNR_2.Tag = False
            txtPNR_3.Tag = False
            txtPNR_4.Tag = False

            ' Indexes 0 to 3 hold the data of the four input points, in the order of txtPNR_1 to
            ' txtPNR_4.
            _Punkt(0) = Nothing
            _Punkt(1) = Nothing
            _Punkt(2) = Nothing
            _Punkt(3) = Nothing

            _Punkt_Höhen(0) = Nothing
            _Punkt_Höhen(1) = Nothing
            _Punkt_Höhen(2) = Nothing
            _Punkt_Höhen(3) = Nothing

            _Punkt_Lagen(0) = Nothing
            _Punkt_Lagen(1) = Nothing
            _Punkt_Lagen(2) = Nothing
            _Punkt_Lagen(3) = Nothing
        End If

        'Neupunktanzeige
        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 2 Then
            _Zuletzt_Selektiertes_Control = Nothing

            txtPNR_N.Value = Nothing
            txtRaute1.Value = Nothing
            txtRaute2.Value = Nothing
            txtSY.Value = Nothing
            txtABM.Value = Nothing
            txtDES.Value = Nothing
            txtGST.Value = Nothing
            txtKST.Value = Nothing
            cmbOA.SelectedIndex = 0

            lbYXZ.Text = ""
            lbN_1_2.Text = ""
            lbN_3_4.Text = ""

            txtPNR_N.LabelForeColor = Color.Black
        End If

        'vorbereiten
        If Reset Then
            _Zuletzt_Selektiertes_Control = Nothing
            _Berechnung = New Global.NorbeTia.Formeln.Formeln.Geradenschnitt
            DetailView1.CurrentPageIndex = 0
            _Neupunkte.Clear()
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
            DetailView1.SelectedItem = txtPNR_1
            txtPNR_1.SetFocus()
        End If
        ' Set False on every call, whatever Reset and Nur_Seite_n are.
        Lotfußpunkt_Modus = False

        Aktuellen_Neupunkt_anzeigen()
        _Neupunkt_Anzeige_wird_aufgebaut = False
    End Sub

End Class
