Imports MideVo_Controls
Imports Resco.Controls.CommonControls
Imports Resco.Controls.DetailView

Partial Public Class frmPunktbearbeitung
    Inherits MideVo_Controls.Form

#Region "Private Methoden"

#Region "Toolbar-Buttons"
    ''' <summary>
    ''' Toolbar_bearbeiten switches the form into edit mode for whichever of the first three pages
    ''' is current. On every page it refuses to start when the list is empty or the current point is
    ''' a new point. Any other current page does nothing.
    ''' </summary>
    Private Sub Toolbar_bearbeiten()
        'Seite "Punkt":
        If DetailView1.Pages(0).IsCurrent Then
            'keine Punkte in der Liste
            If Punkte.Count = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Kein Punkt zur Bearbeitung vorhanden!", MessageBoxButtons.OK, _
                                                        MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If
            'Neupunkte können nicht bearbeitet werden! -> Korrektur in der Berechnung vorzunehmen
            If Punkt_aktuell_ist_Neupunkt() Then
                Messagebox_mit_Standardbuttons_anzeigen("Neupunkte können nicht bearbeitet werden!" & Environment.NewLine & Environment.NewLine & "Bitte nehmen Sie Korrekturen direkt in der entsprechenden Berechnung im Meßstapel vor.", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If

            ' This call unlocks every input field through Eingabefelder_Sperren. So the status
            ' combos can only be locked again after it, never before.
            Bearbeiten_Buttons_Anzeigen(True)

            'Detailfelder so füllen wie in der Punktmatrix:
            'ist LST-Item vorhanden?
            If Not cmbLST.SelectedItem = "" Then
                ' Once the point has a position status, it stays fixed while editing. Only an
                ' empty status can be chosen in this mode.
                cmbLST.Enabled = False
            End If

            'ist HST-Item vorhanden?
            If Not cmbHST.SelectedItem = "" Then
                cmbHST.Enabled = False
            End If

            'Cursor in Feld "PNR" stellen: 02.08.2016
            txtPNR.SetFocus()

            'Seite "Lagen":
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'keine Punkte in der Liste
            If Punkte.Count = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte erst einen zugehörigen Punkt anlegen!", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If
            'Neupunkte können nicht bearbeitet werden! -> Korrektur in der Berechnung vorzunehmen
            If Punkt_aktuell_ist_Neupunkt() Then
                Messagebox_mit_Standardbuttons_anzeigen("Neupunkte können nicht bearbeitet werden!" & Environment.NewLine & Environment.NewLine & "Bitte nehmen Sie Korrekturen direkt in der entsprechenden Berechnung im Meßstapel vor.", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If

            Bearbeiten_Buttons_Anzeigen(True)

            'ist LST-Item vorhanden?
            If Not cmbLagen_LST.SelectedItem = "" Then
                cmbLagen_LST.Enabled = False
                'Cursor in Feld "Genauigkeit" stellen: 20.11.2018
                txtLagenALKIS_Genauigkeit.SetFocus()
            Else
                'Cursor in Lagenstatuscombo stellen: 23.10.2018
                cmbLagen_LST.SetFocus()
            End If

            'Seite "Höhen":
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'keine Punkte in der Liste
            If Punkte.Count = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte erst einen zugehörigen Punkt anlegen!", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If
            'Neupunkte können nicht bearbeitet werden! -> Korrektur in der Berechnung vorzunehmen
            If Punkt_aktuell_ist_Neupunkt() Then
                Messagebox_mit_Standardbuttons_anzeigen("Neupunkte können nicht bearbeitet werden!" & Environment.NewLine & Environment.NewLine & "Bitte nehmen Sie Korrekturen direkt in der entsprechenden Berechnung im Meßstapel vor.", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1, -1)
                Exit Sub
            End If

            ' With no current height record and outside single-point mode, there is no height to
            ' edit. The form only beeps and stays read-only.
            If Höhe_aktuell Is Nothing AndAlso _Einzelpunktmodus = False Then
                Beep()
                Exit Sub
            End If

            Bearbeiten_Buttons_Anzeigen(True)

            'ist HST-Item vorhanden?
            If Not cmbHöhen_HST.SelectedItem = "" Then
                ' This locks the height status combo the same way as the one on the point page, so
                ' the existing status cannot be changed here.
                cmbHöhen_HST.Enabled = False
                'Cursor in Feld "Z" stellen: 20.11.2018
                txtHöhen_Z.SetFocus()
            Else
                'Cursor in Höhenstatuscombo stellen: 23.10.2018
                cmbHöhen_HST.SetFocus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toolbar_suchen opens the filter dialog. The filter form is created once and reused on later
    ''' calls, so its fields keep their last state.
    ''' </summary>
    Private Sub Toolbar_suchen()
        ' The point matrix form is disposed both before and after the dialog, so no copy of it
        ' survives a filter change.
        Form_Dispose_x86(myfrmPunktmatrix)
        If myfrmFilter Is Nothing Then myfrmFilter = New frmFilter

        ' Filter mode only changes when the dialog returns OK. It is on only when a last filter
        ' exists and is not empty; a missing or empty filter turns it off. Cancel leaves it as it
        ' was.
        If myfrmFilter.ShowDialog = DialogResult.OK Then
            If Not Letzter_Ausgeführter_Filter Is Nothing Then
                If Letzter_Ausgeführter_Filter.istFilterLeer Then
                    If Filter_Modus Then Filter_Modus = False
                Else
                    Filter_Modus = True
                End If
            Else
                If Filter_Modus Then Filter_Modus = False
            End If
        End If
        Form_Dispose_x86(myfrmPunktmatrix)
    End Sub

    ''' <summary>
    ''' Toolbar_ok validates and stores the fields of the current page. An early Exit Sub keeps edit
    ''' mode active, because the unlock/lock reset at the end is then skipped.
    ''' </summary>
    Private Sub Toolbar_ok()
        'Detailfelder in angezeigte Daten übernehmen und speichern:

        'Seite "Punkt":
        If DetailView1.Pages(0).IsCurrent Then
            'As ComboBoxEditItem devs 29.01.2015
            DetailView1.Focus()

            'Punktnummer ist leer?
            If txtPNR.Text.Trim = "" Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte geben Sie eine Punktnummer ein.", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                                        MessageBoxDefaultButton.Button1, -1)
                'Cursor in TextPNR setzen: 08.01.2015
                txtPNR.SetFocus()
                Exit Sub
            End If

            'Lagestatus nicht angegeben?
            If cmbLST.Text = "" AndAlso cmbLST.SelectedIndex = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie einen Lagestatus aus.", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                                        MessageBoxDefaultButton.Button1, -1)
                'Cursor in Combo LST setzen: 08.01.2015
                cmbLST.SetFocus()
                Exit Sub
            End If

            Dim Höhe_nötig As Integer
            ' A non-empty height status means a height is expected anyway. With no status, a Z
            ' that is neither Nothing nor 0 must be settled by the user first. A Z of exactly 0
            ' counts as empty.
            If cmbHST.Text IsNot Nothing AndAlso cmbHST.Text.Trim <> "" Then
                Höhe_nötig = 0 'Höhenauswahl brauchen wir bereits aufgrund des Höhenstatus
            Else
                Höhe_nötig = 1 'muss User manuell entscheiden
            End If
            'Prüfung: Bei fehlendem Höhenstatus ist auch "Z" ohne Wert:
            If Höhe_nötig = 1 AndAlso Not txtZ.Value Is Nothing AndAlso Not txtZ.Value = 0 Then
                'Da Höhenstatus fehlt, muss "Z" ohne Werte sein:Wenn nicht,
                'dann muss User wählenb "HST Eintragen " oder "Höhe löschen" verlangen
                Dim Auswahl As Integer
                ' The third choice, entering the default height status, is offered only when a
                ' default exists and the combo has at least two entries. This also guarantees that
                ' index 1 below is valid.
                If Parameter.HST = "" OrElse cmbHST.Items.Length < 2 Then
                    Auswahl = Messagebox_mit_Auswahlliste_anzeigen("Bitte wählen Sie entweder einen Höhenstatus aus oder leeren das Feld 'Z'.", _
                                                                   0, {"Korrektur", "Höhe verwerfen"}, 1)
                Else
                    Auswahl = Messagebox_mit_Auswahlliste_anzeigen("Bitte wählen Sie entweder einen Höhenstatus aus oder leeren das Feld 'Z'.", _
                                                                   0, {"Korrektur", "Höhe verwerfen", "HST '" & Parameter.HST & "' eintragen"}, 1)
                End If
                If Auswahl = 0 Then 'Korrektur
                    'Cursor in Combo HST setzen: 08.01.2015
                    cmbHST.SetFocus()
                    Exit Sub
                ElseIf Auswahl = 1 Then 'Höhe verwerfen
                    txtZ.Value = Nothing
                ElseIf Auswahl = 2 Then 'HST aus Parameter vorgeschlagen
                    ' If the default status is not among the entries, index 1 is selected instead.
                    ' With two or more entries, index 1 always exists.
                    If Not Combobox_FindeWert(cmbHST, Parameter.HST) Then
                        'Eintrag Null (Leer) einsetzen
                        cmbHST.SelectedIndex = 1
                    End If
                End If
            End If

            ' The flag is true only while the duplicate number check runs. It is reset on both
            ' outcomes, so a failed check does not leave it set.
            _Toolbar_Abgebrochen = True
            'Bei nur einem angezeigten Punkt kann die Punktnummer geändert worden sein -> prüfen, ob es diese nicht schon gibt: 31.01.2011 | 21.08.2018 verschoben
            If Not Punktnummer_doppelt_Prüfung() Then
                _Toolbar_Abgebrochen = False
                Exit Sub
            Else
                _Toolbar_Abgebrochen = False
            End If

            '05.03.2016
            If _Einzelpunktmodus = False Then
                'in Hauptliste und ggf. Filterliste speichern:
                Aktuellen_Punkt_speichern()
                'Detailfelder aktualisieren und bereit setzen zum Anlegen eines Neupunktes:
                Punkt_anzeigen(False) 'ok 
            Else 'einzelpunktmodus: Detailfelder in Punkt übernehmen und sperren
                '--> nur OK, wenn das Limit np nicht erreicht ist
                If Demomodus AndAlso Globale_Objekte.Punkte.Count >= Demomodus_Punkte_maximal Then
                    ' In demo mode, saving in single-point mode is refused once the global list
                    ' holds the maximum. For example, with a limit of 50, the 50th stored point
                    ' already blocks the next one.
                    Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Punkte_maximal & " Punkten in der Demoversion wurde erreicht!", _
                                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, Nothing, -1)
                    ' Setting DialogResult on a modal form closes it. The caller therefore sees
                    ' Cancel, and nothing is taken over.
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Exit Sub
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If

            'Seite "Lagen":
        ElseIf DetailView1.Pages(1).IsCurrent Then
            'As ComboBoxEditItem devs 29.01.2015
            DetailView1.Focus()

            'Lagestatus nicht angegeben?
            If cmbLagen_LST.Text = "" AndAlso cmbLagen_LST.SelectedIndex = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie einen Lagestatus aus.", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                                        MessageBoxDefaultButton.Button1, -1)
                'Cursor in Combo LST setzen: 08.01.2015
                cmbLagen_LST.SetFocus()
                Exit Sub
            End If

            '30.08.2017
            If Not LST_doppelt_Prüfung() Then Exit Sub

            '05.03.2016
            If _Einzelpunktmodus = False Then
                'in Hauptliste und ggf. Filterliste speichern:
                Aktuelle_Lage_Speichern()
                'Detailfelder aktualisieren und bereit setzen zum Anlegen einer Neulage:
                Lage_anzeigen(False) 'ok
            Else 'einzelpunktmodus: Detailfelder in Lage übernehmen und sperren
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

            'Seite Höhen:
        ElseIf DetailView1.Pages(2).IsCurrent Then
            'As ComboBoxEditItem devs 29.01.2015
            DetailView1.Focus()

            'Höhenstatus nicht angegeben?
            If cmbHöhen_HST.SelectedIndex = 0 Then
                Messagebox_mit_Standardbuttons_anzeigen("Bitte wählen Sie einen Höhenstatus aus.", _
                                                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk, _
                                                        MessageBoxDefaultButton.Button1, -1)
                'Cursor in Combo HST setzen: 08.01.2015
                cmbHöhen_HST.SetFocus()
                Exit Sub
            End If

            '30.08.2017
            If Not HST_doppelt_Prüfung() Then Exit Sub

            '05.03.2016
            If _Einzelpunktmodus = False Then
                'in Hauptliste und ggf. Filterliste speichern:
                Aktuelle_Höhe_Speichern()
                'Detailfelder aktualisieren und bereit setzen zum Anlegen einer Neuhöhe:
                Höhe_anzeigen(False) 'ok
            Else 'einzelpunktmodus: Detailfelder in Punkt übernehmen und sperren
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If

        Bearbeiten_Buttons_Anzeigen(False)
    End Sub

    ''' <summary>
    ''' Toolbar_abbrechen leaves edit mode without saving. The flag stays true so the redisplay runs
    ''' as a cancelled edit. Bearbeiten_Buttons_Anzeigen resets it at the end.
    ''' </summary>
    Private Sub Toolbar_abbrechen()
        _Toolbar_Abgebrochen = True

        'Seite "Punkt":
        If DetailView1.Pages(0).IsCurrent Then
            If Not _Einzelpunktmodus Then
                'Bereich: Punkte
                'Anfügen eines neuen Punktes: 24.01.2011
                If Position_Punkt = Punkte.Count - 1 AndAlso Punkt_aktuell.ID < 0 AndAlso Punkte.Count >= 1 Then
                    ' A record is dropped only if it is the last entry, has a negative ID (not yet
                    ' in the database) and the list is not empty. Stored records are only
                    ' redisplayed.
                    Punkte.RemoveAt(Position_Punkt)
                    Position_Punkt = _Position_vor_Neuanlage
                End If
                'Detailfelder zurück auf vorherigen Inhalt setzen:
                Punkt_anzeigen(False)
            Else
                'einzelpunktmodus: Abbruch
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ' On the point page in single-point mode the form is also closed explicitly. The
                ' other pages only set DialogResult.
                Me.Close()
            End If

            'Seite "Lagen":
        ElseIf DetailView1.Pages(1).IsCurrent Then
            If Not _Einzelpunktmodus Then
                'Bereich: Lagen
                'Anfügen einer neuen Lage: 29.02.2016
                If Position_Lagen = _Lagen_aktueller_Punkt.Count - 1 AndAlso Lage_aktuell.ID < 0 _
                    AndAlso _Lagen_aktueller_Punkt.Count >= 1 Then
                    ' This is the same rule as for points: only an appended, unsaved location
                    ' record at the end is removed. The position returns to where it was before
                    ' the record was added.
                    _Lagen_aktueller_Punkt.RemoveAt(Position_Lagen)
                    Position_Lagen = _Position_vor_Neuanlage
                End If
                'Detailfelder zurück auf vorherigen Inhalt setzen:
                Lage_anzeigen(False)
            Else
                'einzelpunktmodus: Abbruch
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If

            'Seite "Höhen":
        ElseIf DetailView1.Pages(2).IsCurrent Then
            If Not _Einzelpunktmodus Then
                'Bereich: Höhen
                'Anfügen einer neuen Höhe: 29.02.2016
                If Position_Höhen = _Höhen_aktueller_Punkt.Count - 1 AndAlso Höhe_aktuell.ID < 0 _
                    AndAlso _Höhen_aktueller_Punkt.Count >= 1 Then
                    _Höhen_aktueller_Punkt.RemoveAt(Position_Höhen)
                    Position_Höhen = _Position_vor_Neuanlage
                End If
                'Detailfelder zurück auf vorherigen Inhalt setzen:
                Höhe_anzeigen(False)
            Else
                'einzelpunktmodus: Abbruch
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If

        Bearbeiten_Buttons_Anzeigen(False)
    End Sub
#End Region
#Region "Punkt-, Lagen-, Höhendaten sammeln und speichern"
    ''' <summary>
    ''' Returns True as soon as a second point with this number is found. Zero or one match returns
    ''' False.
    ''' </summary>
    Private Function Punkt_als_ALT_und_NEU_Punkt_vorhanden(ByVal PNR As String) As Boolean
        Dim Counter_Alt_und_Neu_Punkte As Integer
        For I As Integer = 0 To Punkte.Count - 1
            If Punkte(I).Punktnummer = PNR Then
                Counter_Alt_und_Neu_Punkte += 1
                ' Stopping at two is enough, because only the pairing of an old and a new point is
                ' being tested.
                If Counter_Alt_und_Neu_Punkte = 2 Then _
                    Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Only the first other point with the same number is merged. Its location and height records
    ''' are appended to P's lists, so P.Lagen and P.Höhen must not be Nothing.
    ''' </summary>
    Private Sub Speichern_Lagen_und_Höhen_von_ALT_bzw_NEU_Punkt_ergänzen(ByRef P As Punkt, ByVal Aktuelle_Position As Integer)
        'Sind bereits zwei Punkte mit der gleichen Punktnummer verknüpft ("Neupunkt" und eine "Altpunktnummer")
        'und diese aktuell auch kopieren: dann müssen noch etwaige Lagen bzw.
        'Höhen des Schwesterpunktes ergänzt werden:
        For I As Integer = 0 To Punkte.Count - 1
            ' The point's own position is skipped, so it never merges its own records into itself.
            If I <> Aktuelle_Position Then
                If Punkte(I).Punktnummer = P.Punktnummer Then
                    If Not Punkte(I).Lagen Is Nothing AndAlso Punkte(I).Lagen.Count > 0 Then
                        For Each SL As Lage In Punkte(I).Lagen
                            If Not P.Lagen.Contains(SL) Then P.Lagen.Add(SL)
                        Next
                    End If
                    If Not Punkte(I).Höhen Is Nothing AndAlso Punkte(I).Höhen.Count > 0 Then
                        For Each SH As Höhe In Punkte(I).Höhen
                            If Not P.Höhen.Contains(SH) Then P.Höhen.Add(SH)
                        Next
                    End If
                    'Punkt speichern: 12.09.2014
                    If P.ID < 0 Then _
                        P.ID = Punkte(I).ID
                    ' An unsaved P (negative ID) takes over the sister point's ID. It is then
                    ' saved as that existing point.
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Aktuellen_Punkt_speichern writes point, first location and first height in one transaction.
    ''' The commit follows the point save, and the list updates come after the commit.
    ''' </summary>
    Private Sub Aktuellen_Punkt_speichern()
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

        Dim PNR_eingegeben_ist_anderer_Punkt As Boolean
        'Aktuellen Punkt aktualisieren:
        Dim P As Punkt = Punkt_aktuell
        Dim L As Lage
        Dim H As Höhe
        Dim Position_Neue_PNR_in_Punktliste As Integer

        '29.10.2016
        'Merke, ob Punktnummer geändert wurde, um ggf. Liste der Lagestati und der Punkte neu zu sortieren: 
        PNR_eingegeben_ist_anderer_Punkt = (P.Punktnummer.ToString.Trim <> txtPNR.Text.Trim)
        ' The number change must be detected before P.Punktnummer is overwritten below. Otherwise
        ' the comparison would always be equal and no re-sort would happen.
        If PNR_eingegeben_ist_anderer_Punkt Then Cursor_Waitcursor()

        'ID bleibt erhalten
        P.ALKIS_Abmarkung = txtALKIS_ABM.Text
        P.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbALKIS_OA.SelectedIndex)
        P.Symbolcode = txtSY.Value
        P.Punktnummer = txtPNR.Text.Trim

        'Lage bearbeiten:
        L = _Lagen_aktueller_Punkt(0)
        ' The point page always edits the first location record of the current point. That list
        ' must therefore hold at least one entry here.
        L.Lagestatus = cmbLST.SelectedItem
        L.ALKIS_Genauigkeitsstufe = txtALKIS_Genauigkeit.Text
        L.ALKIS_Description = txtALKIS_Description.Text
        L.ALKIS_Koordinatenstatus = txtALKIS_Koordstatus.Text
        L.X = txtX.Value
        L.Y = txtY.Value
        '08.04.2016
        L.ist_Alt_Lage = If(_Lagen_aktueller_Punkt(0).ID > 0, _Lagen_aktueller_Punkt(0).ist_Alt_Lage, True)

        ' Location and height are written directly only for a point that already has a database
        ' ID. A new point's records are stored by the point save further down.
        If Punkt_aktuell.ID > -1 Then
            'auch in DB speichern!
            L.Speichern(Punkt_aktuell.ID, Nothing, True)
        End If

        'neuen Wert vedeutlichen: 12.09.2014
        If Position_Lagen = 0 Then Lage_anzeigen(False)

        'Höhe bearbeiten:
        If _Höhen_aktueller_Punkt.Count > 0 OrElse cmbHST.SelectedItem <> "" Then
            '02.03.2016
            If _Höhen_aktueller_Punkt.Count = 0 Then
                ' A height record is created when none exists but a height status was chosen. It
                ' is added to the point and to the displayed list, so index 0 below exists.
                Punkt_aktuell.Höhen.Add(New Höhe)
                'wg. Have_to_write_value bei Höhe_anzeigen
                _Höhen_aktueller_Punkt.AddRange(Punkt_aktuell.Höhen)
            End If

            ' A stored record (ID > 0) keeps its old/new flag. A record not yet stored is always
            ' marked as old.
            H = _Höhen_aktueller_Punkt(0)
            'ID bleibt erhalten
            H.Höhenstatus = cmbHST.SelectedItem
            H.ci = txtZ.Value
            H.ist_Alt_Höhe = If(_Höhen_aktueller_Punkt(0).ID > 0, _Höhen_aktueller_Punkt(0).ist_Alt_Höhe, True)
            If Punkt_aktuell.ID > -1 Then
                'auch in DB speichern!
                H.Speichern(Punkt_aktuell.ID, Nothing, True)
            End If
        End If

        If Position_Höhen = 0 Then Höhe_anzeigen(False)

        'Sind bereits zwei Punkte mit der gleichen Punktnummer verknüpft ("Neupunkt" und eine "Altpunktnummer")
        'und diese aktuell auch kopieren: dann müssen noch etwaige Lagen bzw.
        'Höhen des Schwesterpunktes ergänzt werden:
        Speichern_Lagen_und_Höhen_von_ALT_bzw_NEU_Punkt_ergänzen(P, Position_Punkt)

        'Punkt in Punktliste speichern:
        '31.01.2011
        If Punkt_aktuell.ID > -1 Then
            ' The first two flags differ only by whether the point already has an ID: existing
            ' points pass False, unsaved ones True.
            P.Speichern(False, False, Nothing, True, True)
        Else
            P.Speichern(True, True, Nothing, True, True)
        End If
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()

        'Filterpunkte aktualisieren:
        If Filter_Modus Then
            For I As Integer = 0 To Filter_Punkte.Count - 1
                ' The filter list is matched by ID, so only the first entry with the same ID is
                ' replaced.
                If Filter_Punkte(I).ID = P.ID Then
                    'Punkt wurde bereits in DB gespeichert:
                    'Punkt sollte in Filterliste vorhanden sein =>
                    'Punkt in Filterliste via Position aktualisieren:
                    Filter_Punkte(I) = P
                    Exit For
                End If
            Next
        End If

        'Punkt auch in globale Variablen eintragen: 15.09.2014
        Punkt_Global_aktualisieren(P, False, False, -1)

        If PNR_eingegeben_ist_anderer_Punkt Then
            ' After a number change, the list is re-sorted and the displayed position follows the
            ' point to its new index.
            Position_Neue_PNR_in_Punktliste = Punkte_Sortieren(P.Punktnummer, P.Lagen(0).ist_Alt_Lage)
            Position_Punkt = Position_Neue_PNR_in_Punktliste
            Punkt_anzeigen(False) 'altmodular/false ist default
        End If

        _Punkte_wurden_bearbeitet = True

        ' This runs on every save, even when no wait cursor was set.
        Cursor_Default()
    End Sub

    ''' <summary>
    ''' Aktuelle_Lage_Speichern stores the location page. Position_Lagen must be a valid index into
    ''' the current point's location list.
    ''' </summary>
    Private Sub Aktuelle_Lage_Speichern()
        'Global aktuelle Lage aktualisieren:
        Dim L As Lage = Lage_aktuell

        If L Is Nothing Then L = New Lage

        'ID bleibt erhalten!
        L.ALKIS_Description = txtLagenALKIS_Description.Text
        L.ALKIS_Genauigkeitsstufe = txtLagenALKIS_Genauigkeit.Text
        L.ALKIS_Koordinatenstatus = txtLagenALKIS_Koordstatus.Text
        L.Lagestatus = cmbLagen_LST.SelectedItem
        L.X = txtLagen_X.Value
        L.Y = txtLagen_Y.Value

        'da aktualisierte Lage, daher Editstatus immer 'Bearbeitet:
        If Lage_aktuell Is Nothing Then
            L.ist_Alt_Lage = True
        Else
            L.ist_Alt_Lage = Lage_aktuell.ist_Alt_Lage
        End If

        Dim Neue_Lage As Boolean = False
        ' Only ID -1 counts as new. Any other value, including other negative IDs, takes the
        ' replace-by-ID path below.
        If L.ID = -1 Then
            'Neue_Lage
            Neue_Lage = True
        End If

        'in DB speichern:
        L.Speichern(Punkt_aktuell.ID, Nothing, True)

        'Neu unter Lage indizieren, da reference type? VB.net Copy Arraylist :-) 
        _Lagen_aktueller_Punkt.Item(Position_Lagen) = L

        'Lage auch zur Punktliste in den Variablen Punkte oder Filter_Punkte speichern: 15.09.2014
        If Filter_Modus AndAlso Filter_Punkte.Count > 0 Then
            ' The filter list is only touched in filter mode and when it has entries. The global
            ' list below is always updated.
            For I As Integer = 0 To Filter_Punkte.Count - 1
                If Filter_Punkte(I).ID = Punkt_aktuell.ID Then
                    'Punkt wurde bereits in DB gespeichert:
                    'Punkt sollte in Filterliste vorhanden sein =>
                    'Punkt in Filterliste via Position aktualisieren:
                    If Neue_Lage Then
                        Filter_Punkte(I).Lagen.Add(L)
                    Else
                        'ID ist vorhanden
                        For II As Integer = 0 To Filter_Punkte(I).Lagen.Count - 1
                            If Filter_Punkte(I).Lagen(II).ID = L.ID Then
                                'ID ist vorhanden
                                Filter_Punkte(I).Lagen.Item(II) = L
                                Exit For
                            End If
                        Next
                    End If
                    Exit For
                End If
            Next
        End If
        ' Only the first point with the current ID is changed. If no location with the same ID is
        ' found there, the list stays unchanged.
        For I As Integer = 0 To Globale_Objekte.Punkte.Count - 1
            If Globale_Objekte.Punkte(I).ID = Punkt_aktuell.ID Then
                'Punkt wurde bereits in DB gespeichert:
                'Punkt in Punktliste via Position aktualisieren:
                If Neue_Lage Then
                    Globale_Objekte.Punkte(I).Lagen.Add(L)
                Else
                    'ID ist vorhanden
                    For II As Integer = 0 To Globale_Objekte.Punkte(I).Lagen.Count - 1
                        If Globale_Objekte.Punkte(I).Lagen(II).ID = L.ID Then
                            'ID ist vorhanden
                            Globale_Objekte.Punkte(I).Lagen.Item(II) = L
                            Exit For
                        End If
                    Next
                End If
                Exit For
            End If
        Next

        'Detailfelder aktualisieren:
        _Punkte_wurden_bearbeitet = True
        Punkt_anzeigen(False) 'altmodular/false ist default
    End Sub

    ''' <summary>
    ''' Aktuelle_Höhe_Speichern follows the same rules as Aktuelle_Lage_Speichern, using the height
    ''' list and Position_Höhen.
    ''' </summary>
    Private Sub Aktuelle_Höhe_Speichern()
        'Global aktuelle Höhe aktualisieren:
        Dim H As Höhe = Höhe_aktuell

        If H Is Nothing Then H = New Höhe

        'ID bleibt erhalten!
        H.Höhenstatus = cmbHöhen_HST.SelectedItem
        H.ci = txtHöhen_Z.Value

        'da aktualisierte Höhe, daher Editstatus immer 'Bearbeitet:
        If Höhe_aktuell Is Nothing Then
            H.ist_Alt_Höhe = True
        Else
            H.ist_Alt_Höhe = Höhe_aktuell.ist_Alt_Höhe
        End If

        Dim Neue_Höhe As Boolean = False
        If H.ID = -1 Then
            'Neue_Höhe
            Neue_Höhe = True
        End If

        'in DB speichern:
        H.Speichern(Punkt_aktuell.ID, Nothing, True)

        'Neu unter Höhe indizieren, da reference type VB.net Copy Arraylist :-)
        _Höhen_aktueller_Punkt.Item(Position_Höhen) = H

        'Höhe auch zur Punktliste in den Variablen Punkte oder Filter_Punkte speichern: 15.09.2014
        If Filter_Modus AndAlso Filter_Punkte.Count > 0 Then
            For I As Integer = 0 To Filter_Punkte.Count - 1
                If Filter_Punkte(I).ID = Punkt_aktuell.ID Then
                    'Punkt wurde bereits in DB gespeichert:
                    'Punkt sollte in Filterliste vorhanden sein =>
                    'Punkt in Filterliste via Position aktualisieren:
                    If Neue_Höhe Then
                        Filter_Punkte(I).Höhen.Add(H)
                    Else
                        'ID ist vorhanden
                        For II As Integer = 0 To Filter_Punkte(I).Höhen.Count - 1
                            If Filter_Punkte(I).Höhen(II).ID = H.ID Then
                                'ID ist vorhanden
                                Filter_Punkte(I).Höhen.Item(II) = H
                                Exit For
                            End If
                        Next
                    End If
                    Exit For
                End If
            Next
        End If
        For I As Integer = 0 To Globale_Objekte.Punkte.Count - 1
            If Globale_Objekte.Punkte(I).ID = Punkt_aktuell.ID Then
                'Punkt wurde bereits in DB gespeichert:
                'Punkt in Punktliste via Position aktualisieren:
                If Neue_Höhe Then
                    Globale_Objekte.Punkte(I).Höhen.Add(H)
                Else
                    'ID ist vorhanden
                    For II As Integer = 0 To Globale_Objekte.Punkte(I).Höhen.Count - 1
                        If Globale_Objekte.Punkte(I).Höhen(II).ID = H.ID Then
                            'ID ist vorhanden
                            Globale_Objekte.Punkte(I).Höhen.Item(II) = H
                            Exit For
                        End If
                    Next
                End If
                Exit For
            End If
        Next

        'Detailfelder aktualisieren:
        _Punkte_wurden_bearbeitet = True
        Punkt_anzeigen(False) 'altmodular/false ist default
    End Sub
#End Region

#Region "Steuerelemente aktivieren, sperren etc."
    ''' <summary>
    ''' Anzeigen = True enters edit mode, False leaves it. The order matters: fields are unlocked
    ''' first, then the mode flag is set, then the combos are filled.
    ''' </summary>
    Private Sub Bearbeiten_Buttons_Anzeigen(ByVal Anzeigen As Boolean)
        Dim I As Integer

        If Anzeigen Then
            Detailview_ReadOnly(DetailView1, False)
            ' Paging items of the other pages are hidden so the page cannot be changed while
            ' editing.
            If Not DetailView1.Pages(0).IsCurrent Then
                DetailView1.Pages(0).PagingItem.Visible = False
            End If
            If Not DetailView1.Pages(1).IsCurrent Then
                DetailView1.Pages(1).PagingItem.Visible = False
            End If
            If Not DetailView1.Pages(2).IsCurrent Then
                DetailView1.Pages(2).PagingItem.Visible = False
            End If
            cmdSpringe_zu_NeuAlt_Punkt.Visible = False
        Else
            DetailView1.Pages(0).PagingItem.Visible = True
            DetailView1.Pages(1).PagingItem.Visible = True
            DetailView1.Pages(2).PagingItem.Visible = True
        End If

        Eingabefelder_Sperren(Not Anzeigen)
        _Bearbeiten_Modus = Anzeigen
        Lagestati_Comboboxen_füllen(Not Anzeigen)

        'Seite 'Punkte' anzeigen, wenn nicht bearbeitet wird und Punkte vorhanden sind: 11.08.2018
        'Aktuell kein Bearbeitungsmodus, da bei Aufruf im Belegungsmodus "Neuaufnahme" nicht erforderlich oder erwünscht!
        DetailView1.Pages(3).PagingItem.Visible = (If(Anzeigen, False, Punkte.Count > 0))

        ' This runs after Eingabefelder_Sperren, which moves focus to the toolbar. The point
        ' number field therefore ends up focused.
        If Anzeigen Then txtPNR.SetFocus()

        ' The size of item 12 is the toolbar height minus 88 scaled units. For example, with a
        ' factor of 1.0 and a height of 100, it is 12.
        Dim Y_SIZE As New Size(0, CInt(ToolbarControl1.Height - (88 * Skalierungsfaktor_Y)))
        ToolbarControl1.Items(12).CustomSize = Y_SIZE
        ' Items 12 to 15 are shown only in edit mode, items 0 to 9 only outside it. Items 10 and
        ' 11 are left as they are.
        For I = 12 To 15
            ToolbarControl1.Items(I).Visible = Anzeigen
        Next

        'Auch die Grundtoolbar ausblenden:
        For I = 0 To 9
            ToolbarControl1.Items(I).Visible = Not Anzeigen
        Next

        ' Every mode change clears the cancel flag.
        _Toolbar_Abgebrochen = False
    End Sub

    ''' <summary>
    ''' Eingabefelder_Sperren with True locks and with False unlocks all input fields. Coordinate
    ''' fields use ReadOnly, the others Enabled. In single-point mode the fields are always
    ''' unlocked, whatever is passed.
    ''' </summary>
    Private Sub Eingabefelder_Sperren(Optional ByVal Sperren As Boolean = True)
        'Gesperrt:=False --> User kann Eingabefelder bearbeiten
        'Gesperrt:=True --> User kann Eingabefelder nicht bearbeiten
        If _Einzelpunktmodus Then Sperren = False 'devs 26.09.2018

        'Aktuell angezeigten Punkt sperren:
        '"Punkt"
        cmbALKIS_OA.Enabled = Not Sperren

        cmbHöhen_HST.Enabled = Not Sperren
        cmbLagen_LST.Enabled = Not Sperren
        txtALKIS_ABM.Enabled = Not Sperren
        txtLagenALKIS_Description.Enabled = Not Sperren
        txtLagenALKIS_Genauigkeit.Enabled = Not Sperren

        txtLagenALKIS_Koordstatus.Enabled = Not Sperren
        txtPNR.Enabled = Not Sperren
        txtSY.Enabled = Not Sperren

        'Lagen
        txtLagen_X.ReadOnly = Sperren
        txtLagen_Y.ReadOnly = Sperren

        'Höhen
        txtHöhen_Z.ReadOnly = Sperren

        'PunktSeite 2
        cmbHST.Enabled = Not Sperren
        cmbLST.Enabled = Not Sperren

        txtALKIS_Genauigkeit.Enabled = Not Sperren
        txtALKIS_Description.Enabled = Not Sperren
        txtALKIS_Koordstatus.Enabled = Not Sperren

        'Lagen
        txtX.ReadOnly = Sperren
        txtY.ReadOnly = Sperren

        'Höhen
        txtZ.ReadOnly = Sperren

        ' Focus moves to the toolbar last, so callers that want a field focused must set it after
        ' this call.
        ToolbarControl1.Focus() 'devs 23.10.2018
    End Sub
#End Region

#End Region

End Class
