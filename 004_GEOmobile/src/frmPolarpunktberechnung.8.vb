' Handles point-number entry on a polar point calculation form: it completes a typed point number
' against stored points, lets the user pick points from a point matrix dialog, and moves the focus
' to the next input field. PNR_Vervollständigen and cmdPNR_Clicked both write a point number and
' its old-point flag (Tag) into a field. They then run that field's change and lost-focus handling
' and choose the next focus target, often through Nächstes_Control. The shared flags
' _Verarbeite_Tastendruck and _PNR_wird_vervollständigt are raised while fields are changed by
' code and cleared afterwards. Aktualisiere_Detailview_Werte commits pending DetailView input
' before field values are read.
Imports MideVo_Controls
Imports NorbeTia.GPS
Imports NorbeTia.Basis
Imports NorbeTia.Formeln.Funktionen
Imports Resco.Controls.DetailView


Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Deklaration der Objekte und Variablen"
#End Region

    ''' <summary>
    ''' Returns True as soon as txtS or txtR is nonzero, or txtZ is neither 0 nor 100, so a Z of 100
    ''' counts like an empty Z. For example S=0, R=0, Z=100 gives False, while S=0, R=0, Z=99.5
    ''' gives True.
    ''' </summary>
    Private Function SRZ_Werte_vorhanden() As Boolean
        If Not txtS.Value = 0 Then Return True
        If Not txtR.Value = 0 Then Return True
        If (Not txtZ.Value = 0 AndAlso Not txtZ.Value = 100) Then Return True
        Return False
    End Function


    ''' <summary>
    ''' Versucht die eingegebene Punktnummer gemäss vorgegebener Einstellungen zu vervollständigen
    ''' (z.B. Suchmessung auf ähnliche Punktnummer).
    ''' </summary>
    ''' <param name="Liste_erzwingen">
    ''' Angabe, ob bei Suchmessung eine Liste anzuzeigen ist
    ''' </param>
    ''' <param name="Neueingabe_erzwingen">
    ''' Angabe, ob die Eingabe der PNR bei Suchmessung zu löschen ist. Diese wird
    ''' allenfalls neu eingegeben.</param>
    Private Sub PNR_Vervollständigen(Optional ByVal Liste_erzwingen As Boolean = False,
                                     Optional ByVal Neueingabe_erzwingen As Boolean = False,
                                     Optional ByVal automatisch_Weiterspringen As Boolean = True,
                                     Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False)
        ' The completion flag stays raised for the whole method and is cleared at the end, after
        ' the Try block, so it is also cleared when an exception was caught.
        _PNR_wird_vervollständigt = True
        Try
            ' Nothing is done unless the DetailView itself has the focus; only the flag is
            ' toggled.
            If DetailView1.Focused Then

                ' Commits the pending input so that fld.Text and fld.Value below reflect what was
                ' just typed.
                Aktualisiere_Detailview_Werte()

                Dim fld As Item = DetailView1.SelectedItem


                'PNR-Grösse ist entscheidend
                If (fld Is txtPNR_1 OrElse
                    fld Is txtPNR_N OrElse
                    fld Is txtPNR_Absteckung OrElse
                    fld Is txtSG_Punkt_A OrElse
                    fld Is txtSG_Punkt_E) Then

                    ' Once set, this flag skips the lookup and the event firing, but the property
                    ' prefill and the focus routing further down still run.
                    Dim Vervollständigung_überspringen As Boolean = False

                    If fld Is txtPNR_N Then

                        'Falls OA-Punkt für alle gültig war, soll OA danach für alle Punkte gültig sein und OA-Inkrement setzen.
                        If Position_aktuell > 0 Then
                            ' The number of the previous polar point is passed as reference; when
                            ' the helper returns True it has already filled the field, and the
                            ' completion is skipped.
                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, _Polarpunkte(Position_aktuell - 1).PNR) Then
                                Vervollständigung_überspringen = True
                            End If
                        Else
                            ' At position 0 there is no previous point, so 0 is passed instead.
                            If PNR_Eingabefeld_Inkrement_und_OA_Automatik(txtPNR_N, cmbOA, 0) Then Vervollständigung_überspringen = True
                        End If

                    End If

                    If fld Is txtPNR_N AndAlso Not Vervollständigung_überspringen Then
                        ' The point code chosen in the combobox decides whether txtPNR_N is
                        ' completed. Codes not listed here leave the completion enabled.
                        Select Case Punktcode_in_Combobox
                            Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                Vervollständigung_überspringen = True  'Inkrement_und_OA_Automatik hat nur erhöht, wenn OA für alle Punkte gilt.
                            ' Neubestimmung skips the lookup unless the caller asked to list
                            ' matching numbers without a matching LST.
                            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                                'Muss eigentlich auch nur die PNR vorbelegen, wenn kein grosser Sprung der Punktnumemr
                                'Der Unterschied zu Kontrollpunkt ist einzig, dass immer eine Liste gezeigt wird
                                If übereinstimmende_PNR_auch_ohne_passenden_LST_listen = False Then Vervollständigung_überspringen = True
                            ' In a VB Select Case these cases have empty bodies, so Kontrollpunkt,
                            ' GNSS_Kontrolle and Abmarkungskontrolle leave the completion enabled;
                            ' only Kanalprisma sets the skip flag.
                            Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                            Case Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                            Case Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle
                            Case Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                                Vervollständigung_überspringen = True  'Inkrement_und_OA_Automatik hat nur erhöht, wenn OA für alle Punkte gilt.
                        End Select
                    End If


                    If Not Vervollständigung_überspringen Then

                        _Verarbeite_Tastendruck = True

                        ' An empty field or "0" counts as no entry, so no lookup is made, but the
                        ' change and lost-focus calls below still run.
                        If Not fld.Text = "" AndAlso
                           Not fld.Text = "0" Then

                            If Not Neueingabe_erzwingen Then 'sonst wird der Punkt wieder nachgesetzt!
                                'nur Vervollständigen, falls auf Felder Y, X, Z, N (PNR und Absteckpunkt) oder beides "Punktnummern"
                                If fld Is txtPNR_N Then
                                    ' Only txtPNR_N passes the caller's listing flag on; the other
                                    ' fields pass False there. Txt fields pass their Tag, the
                                    ' old-point flag set by a matrix selection.
                                    fld.Value = Ermittle_Ähnliche_PNR(fld.Value, Nothing, True, Liste_erzwingen,
                                                                      False, "", übereinstimmende_PNR_auch_ohne_passenden_LST_listen, fld.Tag)
                                ElseIf fld Is txtPNR_1 Then
                                    If chkFreieStationierung.Checked Then
                                        ' In free stationing the station point is looked up first,
                                        ' only to check whether a choice list is needed.
                                        Dim FST_Punkte As Punkt = Ermittle_Punkt_zu_PNR(fld.Value, -1)
                                        'Doppelpunkt suchen, aber kein Auswahl anzeigen, falls das der Fall. Es geht nur darum, die LST_-Liste anzuzeigen
                                        Dim x As Integer
                                        Dim Alt_Lage_Standard_vorhanden As Boolean = False
                                        Dim Neu_Lage_Standard_vorhanden As Boolean = False
                                        If Not FST_Punkte Is Nothing Then
                                            ' Each stored position of the point with status
                                            ' _Default_LST is counted as either old or new.
                                            For x = 0 To FST_Punkte.Lagen.Count - 1
                                                If FST_Punkte.Lagen(x).Lagestatus = _Default_LST Then
                                                    If FST_Punkte.Lagen(x).ist_Alt_Lage Then
                                                        Alt_Lage_Standard_vorhanden = True
                                                    Else
                                                        Neu_Lage_Standard_vorhanden = True
                                                    End If
                                                End If
                                            Next
                                            ' A list is forced only when the point has both an old
                                            ' and a new position with the default status. For
                                            ' example, one old and one new default position gives
                                            ' a list; two new ones do not.
                                            If Alt_Lage_Standard_vorhanden Then
                                                If Neu_Lage_Standard_vorhanden Then
                                                    Liste_erzwingen = True
                                                End If
                                            End If
                                        End If

                                        ' In free stationing the lookup runs only when a list is
                                        ' forced; otherwise the typed number is kept unchanged.
                                        If Liste_erzwingen Then
                                            fld.Value = Ermittle_Ähnliche_PNR(fld.Value, Nothing, True, Liste_erzwingen,
                                                                             False, "", False, fld.Tag)
                                        End If
                                    Else
                                        ' The station field outside free stationing, and the
                                        ' stake-out and segment fields below, use the same call
                                        ' with True as the fifth argument.
                                        fld.Value = Ermittle_Ähnliche_PNR(fld.Value, Nothing, True, Liste_erzwingen,
                                                                          True, "", False, fld.Tag)
                                    End If
                                Else
                                    fld.Value = Ermittle_Ähnliche_PNR(fld.Value, Nothing, True, Liste_erzwingen,
                                                                      True, "", False, fld.Tag)
                                End If

                            End If

                            ' An empty lookup result is written back as "0", the same value the
                            ' other checks treat as no entry.
                            If fld.Text = "" Then fld.Value = "0"
                        End If

                        ' Both flags are cleared before the handlers below are called, so these
                        ' handlers run with the flags down, except for the stake-out field.
                        _Verarbeite_Tastendruck = False
                        _PNR_wird_vervollständigt = False

                        ' For the stake-out field the completion flag is raised again around its
                        ' handlers, the same way cmdPNR_Clicked does around
                        ' txtPNR_Absteckung_LostFocus.
                        If fld Is txtPNR_Absteckung Then
                            _PNR_wird_vervollständigt = True
                        End If

                        ' The change and lost-focus handlers are called directly, because the
                        ' focus has not actually left the field.
                        Dim Ereignisargumente As New ItemEventArgs
                        fld.OnChanged(fld, Ereignisargumente)
                        fld.OnLostFocus(fld, Ereignisargumente)  '24.7.18: Neu eingefügt, Super?????

                        If fld Is txtPNR_Absteckung Then
                            _PNR_wird_vervollständigt = False
                        End If

                    End If

                    ' Property fields are prefilled only when the txtPNR_N value differs from the
                    ' one last prefilled, so repeated calls with the same number keep manual edits
                    ' in those fields.
                    If fld Is txtPNR_N AndAlso
                       (_PNR_N_zuletzt_in_Vervollständigung Is Nothing OrElse
                        Not _PNR_N_zuletzt_in_Vervollständigung = fld.Value) Then
                        _PNR_N_zuletzt_in_Vervollständigung = fld.Value
                        Funktionen.PNR_Eigenschaftsfelder_vorbelegen(fld.Value, fld.Tag, txtSY,
                                                         txtABM, cmbOA, txtGST, txtKST, txtDES)
                        Funktionen.Beziehung_SY_Bemerkung(txtSY,
                                                            txtBemerkungZielpunkt, True,
                                                            False, _Polarpunkte, Nothing, Position_aktuell, Nothing)
                    End If


                    ' With a real number the focus moves on according to the source field; with an
                    ' empty or "0" field, or without automatic advance, the focus is put back on
                    ' the field.
                    If automatisch_Weiterspringen Then
                        If Not fld.Text = "" AndAlso Not fld.Text = "0" Then

                            _Verarbeite_Tastendruck = True
                            If fld Is txtPNR_1 Then

                                DetailView1.Focus()
                                DetailView1.SelectedItem = txtBeobachter
                                txtBeobachter.SetFocus()

                            ElseIf fld Is txtPNR_Absteckung Then

                                ' Without a stored stake-out point and position, the cursor must
                                ' stay in the stake-out field; otherwise it goes to the approach
                                ' command.
                                If _Absteckpunkt Is Nothing OrElse
                                   _Absteckpunkt_Lage Is Nothing Then
                                    'PNR_Vervollständigen wird auch als Ersatz für PNR_N_Lost_Focus verwendet
                                    'Falls eingegebene Absteckpunktnummer noch nicht eine gespeicherte
                                    'Koordinate hat muss Cursor im Absteckfeld verbleiben
                                    DetailView1.Focus()
                                    DetailView1.SelectedItem = fld
                                    fld.SetFocus()
                                Else
                                    DetailView1.Focus()
                                    DetailView1.SelectedItem = cmdAbsteckung_Anfahren
                                    cmdAbsteckung_Anfahren.SetFocus()
                                End If


                            ElseIf fld Is txtSG_Punkt_A Then

                                DetailView1.Focus()
                                DetailView1.SelectedItem = txtSG_Punkt_E
                                txtSG_Punkt_E.SetFocus()


                            ElseIf fld Is txtSG_Punkt_E Then

                                ' The first set value field is the target only when it is both
                                ' enabled and visible; otherwise the OK command takes the focus.
                                If txtSG_Sollwert_Y.Enabled AndAlso
                                   txtSG_Sollwert_Y.Visible Then
                                    DetailView1.Focus()
                                    DetailView1.SelectedItem = txtSG_Sollwert_Y
                                    txtSG_Sollwert_Y.SetFocus()
                                Else
                                    cmdSG_OK.Focus()
                                End If

                            ElseIf fld Is txtPNR_N Then

                                ' With manual S/R/Z entry and a point number present, the
                                ' measurement is triggered at once instead of moving on to the
                                ' remark field.
                                If _SRZ_Manuelle_Eingabe AndAlso
                                    Not txtPNR_N.Text = "" AndAlso
                                    Not txtPNR_N.Text = "0" Then

                                    Messung_auslösen_manuelle_Eingabe()
                                Else
                                    DetailView1.Focus()
                                    DetailView1.SelectedItem = txtBemerkungZielpunkt
                                    txtBemerkungZielpunkt.SetFocus()
                                End If
                            End If
                            ' Cleared here because the focus calls above can raise events while
                            ' the flag is set.
                            _Verarbeite_Tastendruck = False

                        Else

                            DetailView1.Focus()
                            DetailView1.SelectedItem = fld
                            fld.SetFocus()

                        End If
                    Else

                        ' Reached when automatisch_Weiterspringen is False: the field keeps the
                        ' focus whatever its content.
                        DetailView1.Focus()
                        DetailView1.SelectedItem = fld
                        fld.SetFocus()

                    End If
                End If
            End If
        Catch ex As Exception
            ' The keypress flag is cleared here; the completion flag is cleared after the Try
            ' block.
            _Verarbeite_Tastendruck = False
            Funktionen.Fehlerdialog(ex, "Fehler beim Vervollständigen der PNR!")
        End Try
        _PNR_wird_vervollständigt = False
    End Sub

    ''' <summary>
    ''' One handler serves five buttons. It opens the point matrix filtered by point type and writes
    ''' the chosen point number and old-point flag into the field that belongs to the button.
    ''' </summary>
    Private Sub cmdPNR_Clicked(ByVal sender As Object, ByVal e As ItemEventArgs) Handles cmdPNR_1.Clicked, cmdPNR_N.Clicked, cmdSG_Punkt_A.Clicked, cmdSG_Punkt_E.Clicked, cmdPNR_Absteckung.Clicked
        'Punktmatrix für Punktnummern, welche an x-beliebiger Stelle eingegeben werden können
        Try
            ' Form_Dispose_x86 is called first; a new dialog is created only if the reference is
            ' Nothing afterwards.
            Form_Dispose_x86(myfrmPunktmatrix)
            If myfrmPunktmatrix Is Nothing Then myfrmPunktmatrix = New frmPunktmatrix(Nothing, 0)

            _Verarbeite_Tastendruck = True
            ' Typ stays Nothing for cmdPNR_Absteckung and for the point codes without a case
            ' below, and is passed to ReInit that way.
            Dim Typ As String() = Nothing

            If sender Is cmdPNR_1 Then

                Typ = New String() {"Stp"}

            ElseIf sender Is cmdPNR_N Then

                Select Case Punktcode_in_Combobox
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z,
                          Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                          Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                        Typ = New String() {"Z"}
                    Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung,
                          Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                        Typ = New String() {"N"}
                    Case Berechnungsschritt.mögliche_Punktcodes.Absteckung,
                          Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                    Case Else
                End Select


            ElseIf sender Is cmdSG_Punkt_A Then

                ' The A button asks for two points, one of type A or E and one of type E, which
                ' fill both segment fields at once.
                Typ = New String() {"A", "E"}

            ElseIf sender Is cmdSG_Punkt_E Then

                Typ = New String() {"E"}

            End If

            ' The second argument is 2 only for cmdSG_Punkt_A, matching the two-point selection
            ' handled in the Else branch below.
            myfrmPunktmatrix.ReInit(Punkte,
                         If((sender Is cmdSG_Punkt_A), 2, 1), True, True, False,
                         Typ, 0, Berechnung.Typdefinitionen.Dateibeginn)

            ' The zoom is initialised for every button except the station button.
            If Not sender Is cmdPNR_1 Then Berechnungszoom_initialisieren(False)
            myfrmPunktmatrix.ShowDialog()

            _Verarbeite_Tastendruck = False

            ' The selection is read only after the modal dialog has closed.
            Dim Ausgewählte_Punkte As List(Of frmPunktmatrix.Gewählter_Punkt) = myfrmPunktmatrix.Punktwahl_Gewählte_Punkte

            If Not sender Is cmdSG_Punkt_A Then
                ' Exactly one chosen point is required; any other count returns the focus to the
                ' field without changing it.
                If Ausgewählte_Punkte.Count = 1 Then
                    If sender Is cmdPNR_1 Then
                        txtPNR_1.Value = Ausgewählte_Punkte(0).Punkt.Punktnummer
                        txtPNR_1.Tag = Ausgewählte_Punkte(0).ist_Altpunkt
                        ' Value and Tag are set before the lost-focus handler is called, so the
                        ' handler sees the chosen point and its old-point flag.
                        txtPNR_1_LostFocus(txtPNR_1, Nothing)
                        DetailView1.Focus()
                        DetailView1.SelectedItem = txtPNR_1
                        Nächstes_Control()
                        Exit Sub
                    ElseIf sender Is cmdSG_Punkt_E Then
                        txtSG_Punkt_E.Value = Ausgewählte_Punkte(0).Punkt.Punktnummer
                        txtSG_Punkt_E.Tag = Ausgewählte_Punkte(0).ist_Altpunkt
                        txtPNR_LostFocus(txtSG_Punkt_E, Nothing)
                        DetailView1.Focus()
                        DetailView1.SelectedItem = txtSG_Punkt_E
                        Nächstes_Control()
                        Exit Sub
                    ElseIf sender Is cmdPNR_N Then
                        txtPNR_N.Value = Ausgewählte_Punkte(0).Punkt.Punktnummer
                        txtPNR_N.Tag = Ausgewählte_Punkte(0).ist_Altpunkt
                        ' Unlike the station and end-point cases, no Nächstes_Control follows, so
                        ' txtPNR_N stays selected.
                        txtPNR_N_LostFocus(txtPNR_N, Nothing)
                        DetailView1.Focus()
                        DetailView1.SelectedItem = txtPNR_N
                        Exit Sub
                    ElseIf sender Is cmdPNR_Absteckung Then
                        If Ausgewählte_Punkte.Count = 1 Then
                            txtPNR_Absteckung.Value = Ausgewählte_Punkte(0).Punkt.Punktnummer
                            txtPNR_Absteckung.Tag = Ausgewählte_Punkte(0).ist_Altpunkt
                            ' The completion flag is raised around the stake-out handler in the
                            ' same way as in PNR_Vervollständigen.
                            _PNR_wird_vervollständigt = True
                            txtPNR_Absteckung_LostFocus(txtPNR_Absteckung, Nothing)
                            _PNR_wird_vervollständigt = False
                            ' The approach command is the target only when it is visible and
                            ' enabled; otherwise the focus goes to cmdAbsteckung_I.
                            If cmdAbsteckung_Anfahren.Visible AndAlso cmdAbsteckung_Anfahren.Enabled Then
                                DetailView1.Focus()
                                DetailView1.SelectedItem = cmdAbsteckung_Anfahren
                                cmdAbsteckung_Anfahren.SetFocus()
                            Else
                                cmdAbsteckung_I.Focus()
                            End If
                        Else
                            DetailView1.Focus()
                            DetailView1.SelectedItem = txtPNR_Absteckung
                            txtPNR_Absteckung.SetFocus()
                        End If
                        Exit Sub
                    End If
                Else
                    ' For cmdPNR_Absteckung no branch matches here, so only the DetailView gets
                    ' the focus.
                    DetailView1.Focus()
                    If sender Is cmdPNR_1 Then
                        DetailView1.SelectedItem = txtPNR_1
                    ElseIf sender Is cmdSG_Punkt_E Then
                        DetailView1.SelectedItem = txtSG_Punkt_E
                    ElseIf sender Is cmdPNR_N Then
                        DetailView1.SelectedItem = txtPNR_N
                    End If
                End If
            Else
                ' The points are taken in selection order: the first becomes the start point and
                ' the second the end point.
                If Ausgewählte_Punkte.Count = 2 Then
                    txtSG_Punkt_A.Value = Ausgewählte_Punkte(0).Punkt.Punktnummer
                    txtSG_Punkt_A.Tag = Ausgewählte_Punkte(0).ist_Altpunkt
                    txtSG_Punkt_E.Value = Ausgewählte_Punkte(1).Punkt.Punktnummer
                    txtSG_Punkt_E.Tag = Ausgewählte_Punkte(1).ist_Altpunkt
                    txtPNR_LostFocus(txtSG_Punkt_A, Nothing)
                    txtPNR_LostFocus(txtSG_Punkt_E, Nothing)
                    DetailView1.Focus()
                    DetailView1.SelectedItem = txtSG_Punkt_E
                    Nächstes_Control()
                Else
                    DetailView1.Focus()
                    DetailView1.SelectedItem = txtSG_Punkt_E
                End If
            End If

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Punktauswahl per Grafik!")
        End Try


    End Sub

    ''' <summary>
    ''' Station-specific controls are passed in: the header coordinates, the observer field and the
    ''' _Standpunkt fields that receive the looked-up point.
    ''' </summary>
    Private Sub txtPNR_1_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.LostFocus

        Call txtPNR_LostFocus(txtPNR_1, Header1Pkt_X, Header1Pkt_Y, txtBeobachter, _Standpunkt, _Standpunkt_Lage, _Standpunkt_Höhe)

    End Sub

    ''' <summary>
    ''' The selected item is saved before UpdateControl and set again afterwards, so committing the
    ''' input does not lose the current selection. By default the keypress flag is raised during the
    ''' update.
    ''' </summary>
    Private Sub Aktualisiere_Detailview_Werte(Optional ByVal Events_ignorieren As Boolean = True)
        Try
            If Events_ignorieren Then _Verarbeite_Tastendruck = True
            Dim MyItem As Item = DetailView1.SelectedItem
            DetailView1.UpdateControl()
            DetailView1.SelectedItem = MyItem
            If Events_ignorieren Then _Verarbeite_Tastendruck = False
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim internen Aktualisieren der Eingabefelder!")
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the next focus target. Special cases exit early; otherwise the DetailView moves on
    ''' generically, and the code then checks for a point number that is still empty.
    ''' </summary>
    Private Sub Nächstes_Control()

        Try
            Aktualisiere_Detailview_Werte()

            ' After a search measurement the focus goes straight to cmdHinzu if a point number is
            ' present, or else back to txtPNR_N. The flag is cleared, so the next call uses the
            ' normal routing.
            If _PNR_Suchmessung_durchgeführt Then

                If Not txtPNR_N.Text.Trim = "" AndAlso
                Not txtPNR_N.Text.Trim = "0" Then


                    cmdHinzu.Focus()

                Else

                    DetailView1.SelectedItem = txtPNR_N
                    DetailView1.Focus()
                    txtPNR_N.SetFocus()

                End If

                _PNR_Suchmessung_durchgeführt = False

                Exit Sub

            End If

            If DetailView1.SelectedItem Is txtPNR_N Then

                ' An empty or "0" txtPNR_N blocks moving on unless a point search measurement is
                ' possible.
                If (txtPNR_N.Text.Trim = "0" OrElse
                        txtPNR_N.Text.Trim = "") AndAlso
                     Not PNR_Suchmessung_möglich(False) Then

                    Exit Sub

                End If

            ElseIf DetailView1.SelectedItem Is cmbOA Then

                cmdHinzu.Focus()
                Exit Sub

            ElseIf DetailView1.SelectedItem Is txtSG_Sollwert_Z Then

                cmdSG_OK.Focus()
                Exit Sub

            ElseIf DetailView1.SelectedItem Is cmdAbsteckung_Anfahren Then

                ' The target depends on what is available: cmdAbsteckung_T if visible,
                ' cmdAbsteckung_I in display mode, and cmdAbsteckung_R otherwise.
                If cmdAbsteckung_T.Visible Then
                    cmdAbsteckung_T.Focus()
                ElseIf Messmodus = Global.NorbeTia.Tachymeter.Parameter.Messmodus.Anzeige Then
                    cmdAbsteckung_I.Focus()
                Else
                    cmdAbsteckung_R.Focus()
                End If
                Exit Sub

            ElseIf DetailView1.SelectedItem Is txtAbsteckung_Bemerkung Then

                ' Falls back to the cancel command when the accept command is disabled.
                If cmdAbsteckung_Übernehmen.Enabled Then
                    cmdAbsteckung_Übernehmen.Focus()
                Else
                    cmdAbsteckung_Abbrechen.Focus()
                End If
                Exit Sub

            ElseIf DetailView1.SelectedItem Is cmbAchse Then

                cmdAchse_Hinzu.Focus()
                Exit Sub

            End If


            ' In topography mode (index 1) the last field before the line or dialog commands
            ' depends on the screen orientation: txtLEH in landscape, txtSY in portrait.
            If cmbTopografieModus.SelectedIndex = 1 Then
                If Funktionen.ist_Hochformat_Bildschirm = False Then
                    If DetailView1.SelectedItem Is txtLEH Then
                        If cmdAGLinienfunktion.Enabled Then
                            cmdAGLinienfunktion.Focus()
                        Else
                            cmdAGDialog.Focus()
                        End If
                        Exit Sub
                    End If
                Else
                    If DetailView1.SelectedItem Is txtSY Then
                        If cmdAGLinienfunktion.Enabled Then
                            cmdAGLinienfunktion.Focus()
                        Else
                            cmdAGDialog.Focus()
                        End If
                        Exit Sub
                    End If

                End If
            End If


            ' The generic move to the next DetailView control is made only after all the special
            ' cases above have been ruled out.
            Dim Control_übersprungen As Boolean = Funktionen.Detailview_Focus_NächstesControl(DetailView1, False, True, False)

            ' If the recorded last control was txtPNR_N and is still empty, with no search
            ' measurement possible, the selection is put back on it.
            If _Zuletzt_Selektiertes_Control Is txtPNR_N Then

                If (txtPNR_N.Text.Trim = "0" OrElse
                     txtPNR_N.Text.Trim = "") AndAlso
                     Not PNR_Suchmessung_möglich(False) Then

                    DetailView1.SelectedItem = txtPNR_N

                    Exit Sub

                End If

            End If

            ' The record is cleared, so a later call does not act on a stale control.
            _Zuletzt_Selektiertes_Control = Nothing

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler bei der Bestimmung des nächsten Eingabefeldes!")
        End Try

    End Sub


End Class
