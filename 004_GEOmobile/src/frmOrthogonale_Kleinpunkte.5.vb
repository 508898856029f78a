' Handles entry of the two base points A and E for an orthogonal small-point calculation, resets
' the form's pages, and stores the calculation and its steps. When a point-number field loses
' focus, the number is looked up and its position and height are picked. If the point or its
' position is missing, the point editing dialog can collect it. The header fields are then filled
' and Berechnen runs. All of these methods share the fields _Punkt_A/_Punkt_E and their Lage/Höhe.
' The save methods must run in a fixed order: the Berechnung record first, then the base-value
' step, then one step per new point, each creating its predecessor on demand.
Imports NorbeTia.Basis.Funktionen
Imports Resco.Controls.DetailView
Imports GEOInt = GEO_mobile

Partial Public Class frmOrthogonale_Kleinpunkte
    Inherits MideVo_Controls.Form

#Region "Ereignisprozeduren"

#Region "Bearbeiten_Seite_1"

    ''' <summary>
    ''' Serves both point-number fields, so every branch tests the sender. The flag
    ''' _txtPNR_LostFocus_läuft blocks re-entry while dialogs and SetFocus calls inside can raise
    ''' LostFocus again. Every exit path resets the flag to False, so a new early exit must do the
    ''' same or the handler stays blocked.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_A.LostFocus, txtPNR_E.LostFocus
        If _txtPNR_LostFocus_läuft Then Exit Sub
        _txtPNR_LostFocus_läuft = True

        ' Outside edit mode the handler ignores focus loss when _Verarbeite_Tastendruck is set,
        ' when the form is hidden, or when Neue_Berechnung_beginnen_Abfrage returns True.
        If Not _Bearbeiten_Modus Then
            If _Verarbeite_Tastendruck Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
            If Not Me.Visible Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
            If Neue_Berechnung_beginnen_Abfrage() Then
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
        End If

        ' While a point number is being completed, the field's text is not final, so nothing is
        ' looked up.
        If _PNR_wird_vervollständigt Then
            _txtPNR_LostFocus_läuft = False
            Exit Sub
        End If

        ' Page two stays disabled until both the A and E positions are known again. The checks
        ' after each lookup, after the dialogs and at the end turn it back on.
        Seite_Zwei_enablen(False)
        _Zuletzt_Selektiertes_Control = sender

        ' Geänderte Punktnummer übernehmen ' '

        If sender Is txtPNR_A Then
            ' A-Punktfelder inital ' '
            HeaderAPkt_X.Label = ""
            HeaderAPkt_Y.Label = ""
            HeaderAPkt_X.LabelBackColor = Color.Transparent
            HeaderAPkt_Y.LabelBackColor = Color.Transparent
            ' A blank entry is normalized to "0", the value this form uses for "no point". That
            ' case clears the A data, recalculates and leaves.
            txtPNR_A.Text = txtPNR_A.Text.Trim
            If txtPNR_A.Text = "" Then txtPNR_A.Text = "0"

            ' The old A point and its position and height are dropped first. Otherwise the
            ' coordinates of the previous number would survive a failed lookup.
            _Punkt_A = Nothing
            _Punkt_A_Höhe = Nothing
            _Punkt_A_Lage = Nothing

            HeaderAPkt_X.LabelForeColor = Farbe_Koordinaten_ALT
            HeaderAPkt_Y.LabelForeColor = Farbe_Koordinaten_ALT
            If txtPNR_A.Text.Trim = "0" Then
                ' The guard is reset before Berechnen, because the early exit below skips the
                ' usual reset at the end.
                _txtPNR_LostFocus_läuft = False
                Berechnen(False)
                Exit Sub
            End If
        ElseIf sender Is txtPNR_E Then
            ' E-Punktfelder initial ' '
            HeaderEPkt_X.Label = ""
            HeaderEPkt_Y.Label = ""
            HeaderEPkt_X.LabelBackColor = Color.Transparent
            HeaderEPkt_Y.LabelBackColor = Color.Transparent
            txtPNR_E.Text = txtPNR_E.Text.Trim
            If txtPNR_E.Text = "" Then txtPNR_E.Text = "0"

            _Punkt_E = Nothing
            _Punkt_E_Höhe = Nothing
            _Punkt_E_Lage = Nothing

            HeaderEPkt_X.LabelForeColor = Farbe_Koordinaten_ALT
            HeaderEPkt_Y.LabelForeColor = Farbe_Koordinaten_ALT
            If txtPNR_E.Text.Trim = "0" Then
                _txtPNR_LostFocus_läuft = False
                Berechnen(False)
                Exit Sub
            End If
        End If

        Dim Punkt As GEOInt.Punkt = Nothing

        If sender Is txtPNR_A Then
            ' A-Punktfelder ' '
            Dim PNR As String = txtPNR_A.Text
            Dim AnzahlGefundenerPunkte As Integer = -1
            ' The result is used only when it is not Nothing; the found count is not read here.
            Punkt = Ermittle_Punkt_zu_PNR(PNR, AnzahlGefundenerPunkte)

            If Punkt IsNot Nothing Then
                ' Eindeutig gefundener Punkt '
                _Punkt_A = Punkt
                ' Tag holds a Boolean that is also saved as PNR1_istAltpunkt. When it is False,
                ' the current position and height are picked; when True, the ALT ones.
                If Not txtPNR_A.Tag Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(_Punkt_A, _Punkt_A_Lage, _Punkt_A_Höhe, "", "", True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(_Punkt_A, _Punkt_A_Lage, _Punkt_A_Höhe, "", "", True, True, True)
                End If
                ' Page two opens as soon as both positions exist, even before the rest of this
                ' handler finishes.
                If _Punkt_A_Lage IsNot Nothing AndAlso _Punkt_E_Lage IsNot Nothing Then Seite_Zwei_enablen(True)
            End If
        ElseIf sender Is txtPNR_E Then
            ' E-Punktfelder ' '
            Dim PNR As String = txtPNR_E.Text
            Dim AnzahlGefundenerPunkte As Integer = -1
            Punkt = Ermittle_Punkt_zu_PNR(PNR, AnzahlGefundenerPunkte)

            If Punkt IsNot Nothing Then
                ' Eindeutig gefundener Punkt '
                _Punkt_E = Punkt
                If Not txtPNR_E.Tag Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(_Punkt_E, _Punkt_E_Lage, _Punkt_E_Höhe, "", "", True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(_Punkt_E, _Punkt_E_Lage, _Punkt_E_Höhe, "", "", True, True, True)
                End If
                If _Punkt_A_Lage IsNot Nothing AndAlso _Punkt_E_Lage IsNot Nothing Then Seite_Zwei_enablen(True)
            End If
        End If

        ' Three cases follow: the sender's point was not found at all, the point exists without a
        ' position, or both are present and nothing has to be entered.
        If If(sender Is txtPNR_A, _Punkt_A Is Nothing, _Punkt_E Is Nothing) Then
            ' Punktnummer nicht in der Datenbank vorhanden '
            If Not Abfrage_Punktdaten_jetzt_eingeben(If(sender Is txtPNR_A, txtPNR_A.Text, txtPNR_E.Text), Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                If sender Is txtPNR_A Then
                    txtPNR_A.Text = "0"
                    DetailView1.SelectedItem = txtPNR_A
                    txtPNR_A.SetFocus()
                ElseIf sender Is txtPNR_E Then
                    txtPNR_E.Text = "0"
                    DetailView1.SelectedItem = txtPNR_E
                    txtPNR_E.SetFocus()
                End If
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            End If
            ' The new point gets the typed number and the default position and height status from
            ' Parameter. Lagen(0) is indexed directly, while Höhen is only touched when it has
            ' entries.
            Dim EingabePunkt As New GEOInt.Punkt
            EingabePunkt.Punktnummer = If(sender Is txtPNR_A, txtPNR_A.Text, txtPNR_E.Text)
            EingabePunkt.Lagen(0).Lagestatus = Parameter.LST
            If EingabePunkt.Höhen.Count > 0 Then EingabePunkt.Höhen(0).Höhenstatus = Parameter.HST

            ' The second ReInit argument is 0 here for a whole point. The position-only branches
            ' below pass 1 and read EinzelLage_aus_Dialog instead.
            myfrmPunktBearbeitung.ReInit(EingabePunkt, 0, Nothing, False, False) ' Punktnummer wird für die neue Punktnummer beibehalten '
            If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
                If sender Is txtPNR_A Then
                    _Punkt_A = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                    _Punkt_A_Lage = _Punkt_A.Lagen(0)
                    ' The dialog's point becomes the working A point, with its first position and
                    ' first height, or no height if it has none.
                    If _Punkt_A.Höhen.Count > 0 Then _Punkt_A_Höhe = _Punkt_A.Höhen(0) Else _Punkt_A_Höhe = Nothing
                    Punkt_Global_aktualisieren(_Punkt_A, False, False, -1)
                    ' _Verarbeite_Tastendruck is True only around the selection change. The
                    ' LostFocus that change raises then exits early at the check above, at least
                    ' when not in edit mode. After A, the focus moves on to E.
                    _Verarbeite_Tastendruck = True
                    DetailView1.SelectedItem = txtPNR_E
                    _Verarbeite_Tastendruck = False
                    txtPNR_E.SetFocus()
                ElseIf sender Is txtPNR_E Then
                    _Punkt_E = myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog
                    _Punkt_E_Lage = _Punkt_E.Lagen(0)
                    If _Punkt_E.Höhen.Count > 0 Then _Punkt_E_Höhe = _Punkt_E.Höhen(0) Else _Punkt_E_Höhe = Nothing
                    Punkt_Global_aktualisieren(_Punkt_E, False, False, -1)
                    _Verarbeite_Tastendruck = True
                    ' After E, the focus moves on to the A measure, the next input in sequence.
                    DetailView1.SelectedItem = txtMass_A
                    _Verarbeite_Tastendruck = False
                    txtMass_A.SetFocus()
                End If
            Else
                If sender Is txtPNR_A Then
                    txtPNR_A.Text = "0"
                    DetailView1.SelectedItem = txtPNR_A
                    txtPNR_A.SetFocus()
                ElseIf sender Is txtPNR_E Then
                    txtPNR_E.Text = "0"
                    DetailView1.SelectedItem = txtPNR_E
                    txtPNR_E.SetFocus()
                End If
            End If
        ElseIf (sender Is txtPNR_A AndAlso _Punkt_A_Lage Is Nothing) Then
            ' A-Lage nicht vorhanden '
            If Not Abfrage_Punktdaten_jetzt_eingeben(txtPNR_A.Text, Abfrage_Punktdaten_Art.Lage, Nothing) Then
                txtPNR_A.Text = "0"
                DetailView1.SelectedItem = txtPNR_A
                txtPNR_A.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            Else
                ' Lagedaten aufrufen '
                Dim EingabePunkt As New GEOInt.Punkt
                EingabePunkt.Punktnummer = txtPNR_A.Text
                EingabePunkt.Lagen(0).Lagestatus = Parameter.LST
                If EingabePunkt.Höhen.Count > 0 Then EingabePunkt.Höhen(0).Höhenstatus = Parameter.HST

                myfrmPunktBearbeitung.ReInit(EingabePunkt, 1, Nothing, False, False) ' Punktnummer wird für die neue Punktnummer beibehalten '
                If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
                    Dim myLage As GEOInt.Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                    _Punkt_A.Lagen.Add(myLage)
                    _Punkt_A_Lage = myLage
                    Punkt_Global_aktualisieren(_Punkt_A, False, False, -1)

                Else
                    ' Lagedaten nicht gefunden '
                    txtPNR_A.Text = "0"
                    DetailView1.SelectedItem = txtPNR_A
                    txtPNR_A.SetFocus()
                    _txtPNR_LostFocus_läuft = False
                    Exit Sub
                End If
            End If
        ElseIf sender Is txtPNR_E AndAlso _Punkt_E_Lage Is Nothing Then
            ' E-Lage nicht vorhanden: Dialog zum tatsächlichen Eingeben der Sollwerte ' '
            If Not Abfrage_Punktdaten_jetzt_eingeben(txtPNR_E.Text, Abfrage_Punktdaten_Art.Lage, Nothing) Then
                txtPNR_E.Text = "0"
                DetailView1.SelectedItem = txtPNR_E
                txtPNR_E.SetFocus()
                _txtPNR_LostFocus_läuft = False
                Exit Sub
            Else
                ' Lagedaten aufrufen '
                Dim EingabePunkt As New GEOInt.Punkt
                EingabePunkt.Punktnummer = txtPNR_E.Text
                EingabePunkt.Lagen(0).Lagestatus = Parameter.LST
                If EingabePunkt.Höhen.Count > 0 Then EingabePunkt.Höhen(0).Höhenstatus = Parameter.HST

                myfrmPunktBearbeitung.ReInit(EingabePunkt, 1, Nothing, False, False) ' Punktnummer wird für die neue Punktnummer beibehalten '
                If myfrmPunktBearbeitung.ShowDialog = DialogResult.OK Then
                    Dim myLage As GEOInt.Lage = myfrmPunktBearbeitung.EinzelLage_aus_Dialog
                    _Punkt_E.Lagen.Add(myLage)
                    _Punkt_E_Lage = myLage
                    Punkt_Global_aktualisieren(_Punkt_E, False, False, -1)
                Else
                    ' Lagedaten nicht gefunden '
                    txtPNR_E.Text = "0"
                    DetailView1.SelectedItem = txtPNR_E
                    txtPNR_E.SetFocus()
                    _txtPNR_LostFocus_läuft = False
                    Exit Sub
                End If
            End If
        End If

        ' Points with ID <= 0 are passed to Punkt_Global_aktualisieren with True as the second
        ' argument. The field then shows the point's stored number, and the headers show the Y and
        ' X of the chosen position.
        If sender Is txtPNR_A Then
            If _Punkt_A IsNot Nothing Then
                If _Punkt_A.ID <= 0 Then Punkt_Global_aktualisieren(_Punkt_A, True, False, -1)
                txtPNR_A.Text = _Punkt_A.Punktnummer
                PNR_Eingabefeld_PunktInfo(HeaderAPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
                PNR_Eingabefeld_PunktInfo(HeaderAPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_A_Lage)
            End If
        Else
            If _Punkt_E IsNot Nothing Then
                If _Punkt_E.ID <= 0 Then Punkt_Global_aktualisieren(_Punkt_E, True, False, -1)
                txtPNR_E.Text = _Punkt_E.Punktnummer
                PNR_Eingabefeld_PunktInfo(HeaderEPkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
                PNR_Eingabefeld_PunktInfo(HeaderEPkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_E_Lage)
            End If
        End If
        If _Punkt_A_Lage IsNot Nothing AndAlso _Punkt_E_Lage IsNot Nothing Then Seite_Zwei_enablen(True)
        ' Berechnen runs on every path that reaches here, including when only one of the two
        ' points is known.
        Berechnen(False)
        _txtPNR_LostFocus_läuft = False
    End Sub

#End Region


#End Region

#Region "Subs und Funktionen"

    ''' <summary>
    ''' Reset clears all pages and the new-point list. Nur_Seite_n is 0 for all pages or 1 to 3 for
    ''' a single one. Leeren(False, 3) skips the A/E block, jumps from the first Select to Seite_3,
    ''' clears page 3 and then skips Aktuellen_Neupunkt_anzeigen. Leeren(False, 2) clears only page
    ''' 2 and then shows the current new point. With Reset True, neither GoTo runs and every block
    ''' is cleared.
    ''' </summary>
    Private Sub Leeren(Optional ByVal Reset As Boolean = True, Optional ByVal Nur_Seite_n As Integer = 0)
        ' The flag stays True for the whole rebuild and is cleared just before the form is
        ' re-enabled.
        _Neupunkt_Anzeige_wird_aufgebaut = True
        If Nur_Seite_n = 0 OrElse Nur_Seite_n = 1 OrElse Reset Then
            _Zuletzt_Selektiertes_Control = Nothing

            ' A,E-Punkt '

            _Punkt_A = Nothing
            _Punkt_E = Nothing
            _Punkt_A_Lage = Nothing
            _Punkt_A_Höhe = Nothing
            _Punkt_E_Lage = Nothing
            _Punkt_E_Höhe = Nothing

            ' A,E-Punkt Felder initial '
            HeaderAPkt_X.Label = ""
            HeaderAPkt_Y.Label = ""
            HeaderEPkt_X.Label = ""
            HeaderEPkt_Y.Label = ""

            HeaderAPkt_X.LabelBackColor = Color.Transparent
            HeaderAPkt_Y.LabelBackColor = Color.Transparent
            HeaderEPkt_X.LabelBackColor = Color.Transparent
            HeaderEPkt_Y.LabelBackColor = Color.Transparent
            ' A,E Masse '
            HeaderGerEM.Value = "0"
            HeaderdSErl.Value = "0"
            HeaderdSIst.Value = "0"
            txtMass_A.Value = Nothing
            txtMass_A_seitl.Value = Nothing
            txtMass_E.Value = Nothing
            txtMass_E_seitl.Value = Nothing

            ' Textfelder der Punktnummer-Controls '
            txtPNR_A.Text = "" : txtPNR_E.Text = "" : txtPNR_A.Tag = False : txtPNR_E.Tag = False

        End If

        ' Case 0 and 2 fall through to clear page 2. Any other page skips it unless Reset is set.
        Select Case Nur_Seite_n
            Case 0, 2

            Case Else
                If Not Reset Then GoTo Seite_3
        End Select

        _Zuletzt_Selektiertes_Control = Nothing

        ' Neupunktnummer und Text (nicht Neupunktcode(=cmbNeupunktArt)!) '
        txtPNR_N.Text = "" : txtPNR_N.Tag = False

        cmbNeupunktArt.SelectedIndex = 0
        txtLinie.Value = Nothing : txtLinie_seitl.Value = Nothing : txtSY.Value = "" : txtABM.Value = Nothing : txtDES.Value = Nothing : txtGST.Value = Nothing : txtKST.Value = Nothing
        cmbOA.SelectedIndex = 0
        txtX.Value = Nothing : txtY.Value = Nothing : txtZ.Value = Nothing
        cmdPNR_N.TextForeColor = Color.Black

Seite_3:
        ' Same pattern for page 3: only 0 and 3 clear it without Reset.
        Select Case Nur_Seite_n
            Case 0, 3

            Case Else
                If Not Reset Then GoTo Reset_Nei_Neu
        End Select

        _Zuletzt_Selektiertes_Control = Nothing

        'Punktnummer und Text '
        txtPNR_Absteckung.Text = "" : txtPNR_Absteckung.Tag = False

        txtLinie_Absteckung.Value = Nothing : txtLinie_seitl_Absteckung.Value = Nothing : txtSY_Absteckung.Value = "" : txtABM_Absteckung.Value = "" : txtDES_Absteckung.Value = Nothing : txtGST_Absteckung.Value = Nothing : txtKST_Absteckung.Value = Nothing : txtOA_Absteckung.Value = Nothing
        txtX_Absteckung.Value = Nothing : txtY_Absteckung.Value = Nothing
        cmdPNR_Absteckung.TextForeColor = Color.Black
        txtGST_Absteckung.TextBackColor = Color.Transparent : txtDES_Absteckung.TextBackColor = Color.Transparent
        ItmAbsteckung_nicht_vorhanden.Visible = False

Reset_Nei_Neu:
        ' A full reset replaces the calculation object and returns to the first page. The
        ' new-point list is rebuilt with one empty entry at index 0, so Position_aktuell = 0
        ' always refers to an existing entry.
        If Reset Then
            _Zuletzt_Selektiertes_Control = Nothing

            ' KP-Berechnungsobjekt '
            _KP_Berechnung = New Global.NorbeTia.Formeln.Formeln.Kleinpunktberechnung

            ' Seitenindex des Detailviews '
            DetailView1.CurrentPageIndex = 0

            ' Neupunkte '
            _Neupunkte.Clear()
            _Neupunkte.Add(New Neupunkt) ' Nullpunkt einfügen '
            Position_aktuell = 0
        End If

        ' After clearing only page 3, the current new point is not redrawn, because pages 1 and 2
        ' were left as they were.
        If Nur_Seite_n <> 3 Then Aktuellen_Neupunkt_anzeigen()
        _Neupunkt_Anzeige_wird_aufgebaut = False
        Me.Enabled = True
    End Sub
    
    ''' <summary>
    ''' A Berechnung is created only once and only when MeßstapelIndex &gt; 0. It is saved right
    ''' away so its ID can tag the steps. Otherwise _Berechnung_zum_Bearbeiten stays Nothing, and
    ''' both save methods below exit without writing.
    ''' </summary>
    Private Sub Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing AndAlso MeßstapelIndex > 0 Then
            _Berechnung_zum_Bearbeiten = New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung)
            _Berechnung_zum_Bearbeiten.Speichern()
        End If
    End Sub

    ' ''' <summary>
    ' ''' Sichert oder aktualisiert die Ausgangswerte:
    ' ''' PNR_A, PNR_E (Punktnummer von A und E)
    ' ''' Maß_A, Maß_E (Maß von A bzw. E)
    ' ''' </summary>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub

        ' When base values were saved before, the same step object is filled and saved again
        ' rather than a new one created.
        Dim BS As Berechnungsschritt = _Berechnung_Ausgangswerte

        If _Berechnung_Ausgangswerte Is Nothing Then
            BS = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Ausgangswerte)
        End If

        If _Punkt_A IsNot Nothing Then
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, _Punkt_A.Punktnummer)
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, txtPNR_A.Tag)
        Else
            ' A missing point is stored as "0", the same convention the point-number fields use.
            ' No Altpunkt flag is written in that case.
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, "0")
        End If
        If _Punkt_E IsNot Nothing Then
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, _Punkt_E.Punktnummer)
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, txtPNR_E.Tag)
        Else
            BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, "0")
        End If
        ' The measures are stored as the raw field values, which are Nothing after Leeren.
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass, txtMass_A.Value)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.AMass_seitlich, txtMass_A_seitl.Value)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass, txtMass_E.Value)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.EMass_seitlich, txtMass_E_seitl.Value)
        BS.Speichern(Nothing)

        ' Keeping the step lets later calls reuse it and lets
        ' Berechnung_zu_aktuellem_Punkt_Speichern see that base values already exist.
        _Berechnung_Ausgangswerte = BS
    End Sub

    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()
        If _Berechnung_zum_Bearbeiten Is Nothing Then Exit Sub
        ' The base values are saved before the first new-point step, so each point step follows
        ' the data it was computed from.
        If _Berechnung_Ausgangswerte Is Nothing Then Berechnung_Ausgangswerte_Speichern()

        Dim BS As Berechnungsschritt

        Dim NP As frmOrthogonale_Kleinpunkte.Neupunkt = _Neupunkte(Position_aktuell)
        ' The step type follows the point code: Absteckung gives orthogonale_Absteckung, and every
        ' other code gives orthogonale_Kleinpunktberechnung.
        BS = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, If(NP.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Absteckung, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Absteckung, Berechnungsschritt.Typdefinitionen_BS.orthogonale_Kleinpunktberechnung))

        ' The new point's stored step ID is carried over, so saving the same point again reuses
        ' that ID instead of starting from a fresh step.
        BS.ID = NP.Berechnungsschritt_ID

        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, Now) ' p.entstanden_am
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, NP.Punktcode)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, NP.PNR)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, NP.Absteckung_ALT_Punkt)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie, NP.Linie)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich, NP.seitlich)

        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, NP.ABM)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, NP.DES)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, NP.GST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, NP.KST)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, NP.OA)

        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, NP.SY)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, NP.X)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, NP.Y)
        BS.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, NP.Z)

        BS.Speichern(Nothing)

        ' The ID after saving is written back to the list entry, which is what the ID assignment
        ' above picks up on the next save.
        _Neupunkte(Position_aktuell).Berechnungsschritt_ID = BS.ID
    End Sub

    ''' <summary>
    ''' A symbol code starting with "-" suppresses the height. "-12" gives the symbol "12" with no
    ''' height written, and "-" alone gives an empty symbol.
    ''' </summary>
    Private Function Neupunkt_zu_GeoIntPunkt(ByVal NP As Neupunkt) As GEOInt.Punkt
        Dim Höhe_einsetzen As Boolean = True
        Dim SY_direkt As String = NP.SY
        If NP.SY IsNot Nothing AndAlso NP.SY.StartsWith("-") Then
            Höhe_einsetzen = False
            If SY_direkt.Length > 1 Then SY_direkt = SY_direkt.Substring(1) Else SY_direkt = String.Empty
        End If

        Dim Ergebnispunkt As New GEOInt.Punkt
        Ergebnispunkt.ID = NP.ID
        Ergebnispunkt.Punktnummer = NP.PNR
        Ergebnispunkt.Symbolcode = SY_direkt
        Ergebnispunkt.ALKIS_Abmarkung = NP.ABM
        Ergebnispunkt.Lagen(0).Lagestatus = Parameter.LST
        Ergebnispunkt.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
        Ergebnispunkt.Lagen(0).ALKIS_Description = NP.DES
        Ergebnispunkt.Lagen(0).ALKIS_Koordinatenstatus = NP.KST
        Ergebnispunkt.Lagen(0).X = NP.X
        Ergebnispunkt.Lagen(0).Y = NP.Y
        Ergebnispunkt.Lagen(0).ist_Alt_Lage = False
        Ergebnispunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
        If Höhe_einsetzen Then
            ' A height entry is added only when the point has none and Z is not 0. With Z = 0 and
            ' no heights, the point stays without a height.
            If Ergebnispunkt.Höhen.Count = 0 AndAlso NP.Z <> 0 Then
                Ergebnispunkt.Höhen.Add(New Höhe)
            End If
            If Ergebnispunkt.Höhen.Count > 0 Then
                Ergebnispunkt.Höhen(0).ci = NP.Z
                Ergebnispunkt.Höhen(0).Höhenstatus = Parameter.HST
                Ergebnispunkt.Höhen(0).ist_Alt_Höhe = False
                Ergebnispunkt.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
            End If
        End If

        ' The object type comes from the combobox index stored in the new point, not from its OA
        ' text.
        Ergebnispunkt.ALKIS_Objektart = Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

        Dim PNR As String = NP.PNR
        Dim vgl_punkt As GEOInt.Punkt
        Dim AnzahlGefundenerPunkte As Integer = -1
        ' Any point already stored under the same number is looked up and passed, possibly as
        ' Nothing, together with the result and the default statuses.
        vgl_punkt = Ermittle_Punkt_zu_PNR(PNR, AnzahlGefundenerPunkte)
        Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(vgl_punkt, Ergebnispunkt, Parameter.LST, Parameter.HST)

        ' If the accuracy level is still empty or "0", a default is derived from the A and E
        ' positions that are set. The list is empty when neither is known.
        If Ergebnispunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse Ergebnispunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
            Dim lgn As New List(Of GEOInt.Lage)
            If _Punkt_A_Lage IsNot Nothing Then lgn.Add(_Punkt_A_Lage)
            If _Punkt_E_Lage IsNot Nothing Then lgn.Add(_Punkt_E_Lage)
            Ergebnispunkt.Lagen(0).ALKIS_Genauigkeitsstufe = Ermittle_Default_GST(lgn)
        End If

        Return Ergebnispunkt
    End Function

#End Region

End Class
