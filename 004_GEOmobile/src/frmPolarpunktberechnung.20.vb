' Manages the axis setting-out tab of the polar point form, where the user defines axes between a
' start and an end point. Each axis also holds target values and offsets, and the tab shows the
' resulting length, angle, distance and direction from the current station. Point-number fields
' resolve their points through the shared txtPNR_LostFocus routine, which writes them into the
' _Achsabsteckung_Punkt, _Lagen and _Höhen slots 0 (start) and 1 (end). The list
' _Achsabsteckung_Achsen holds one Achse per entry of cmbAchse, matched by index. Edits are copied
' from the fields into the list entry at the selected index, and Berechne_Achsabsteckung_Reiter
' then recomputes the headers. Tracking and single measurements fill the measurement panel, and
' the OK button copies those values into the main form's fields.
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Basis.Datenstrukturen
Imports NorbeTia.Formeln.Formeln
Imports NorbeTia.Tachymeter

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Pointer Allgemein"

#Region "Global gültige Funktionen"

    ''' <summary>
    ''' Shared point-number handler: resolves the number typed into txtPNR_Control to a point, a
    ''' position and a height, and returns them through the ByRef parameters. If the point or its
    ''' position is missing, it can open the point editing dialog so the user can enter one.
    ''' Header_X and Header_Y get the coordinate preview, and focus moves to txtPNR_Control_nach_OK
    ''' when a new point is confirmed.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal txtPNR_Control As Resco.Controls.DetailView.Item, ByVal Header_X As Resco.Controls.DetailView.Item, ByVal Header_Y As Resco.Controls.DetailView.Item, ByVal txtPNR_Control_nach_OK As Resco.Controls.DetailView.Item, ByRef Punkt_Objekt As Punkt, ByRef Punkt_Objekt_Lage As Lage, ByRef Punkt_Objekt_Höhe As Höhe)
        ' In edit mode the keystroke and visibility guards are skipped, so the field is resolved
        ' even while a key is being processed or the form is hidden; the completion guard below
        ' always applies.
        If Not _Bearbeiten_Modus Then
            If _Verarbeite_Tastendruck Then Exit Sub
            If Not Me.Visible Then Exit Sub
        End If
        If _PNR_wird_vervollständigt Then Exit Sub

        'Anzeige der Punktinformationen zurücksetzen
        If Header_X IsNot Nothing Then
            ' Headers are cleared before the lookup, so a failed or empty lookup never leaves the
            ' preview of a previous point visible.
            Header_X.Label = ""
            Header_X.LabelBackColor = Color.Transparent
        End If
        If Header_Y IsNot Nothing Then
            Header_Y.Label = ""
            Header_Y.LabelBackColor = Color.Transparent
        End If

        Try
            ' Any failure to write the trimmed text back into Value is ignored, and processing
            ' continues with the current text.
            txtPNR_Control.Value = txtPNR_Control.Text.Trim
        Catch ex As Exception
        End Try
        If txtPNR_Control.Text = "" Then
            ' An empty field is normalized to "0", which the check below treats as "no point".
            txtPNR_Control.Value = "0"
        End If

        ' Outputs are reset first, so every early exit below leaves the caller's slots at Nothing
        ' unless a point was found or created.
        Punkt_Objekt = Nothing
        Punkt_Objekt_Lage = Nothing
        Punkt_Objekt_Höhe = Nothing
        If txtPNR_Control.Text.Trim = "0" Then Exit Sub

        Dim PNR As String = CStr(txtPNR_Control.Value)
        Dim Index As Integer = -1
        Dim Gefundener_Punkt As Punkt = Ermittle_Punkt_zu_PNR(PNR, Index)
        If Gefundener_Punkt IsNot Nothing Then
            Punkt_Objekt = Gefundener_Punkt
            ' The field's Tag is used as a Boolean switch: False resolves the point through the
            ' _nur_aktuell routine, True through the _nur_ALT routine.
            If Not txtPNR_Control.Tag Then
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            Else
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Punkt_Objekt, Punkt_Objekt_Lage, Punkt_Objekt_Höhe, "", "", True, True, True)
            End If
        End If

        ' With free stationing, the field txtPNR_1 never prompts for a new point; a missing
        ' position is replaced by a placeholder with X = 5000 and Y = 1000, so that later
        ' calculations have coordinates to start from.
        If txtPNR_Control Is txtPNR_1 AndAlso chkFreieStationierung.Checked Then
            'Bei freier Stationierung eine Näherungslage vorgeben
            If Punkt_Objekt_Lage Is Nothing Then
                Punkt_Objekt_Lage = New Lage
                Punkt_Objekt_Lage.X = 5000
                Punkt_Objekt_Lage.Y = 1000
            End If
        ElseIf Punkt_Objekt Is Nothing Then
            'Punkt existiert nicht - ggf. neu erfassen
            _Verarbeite_Tastendruck = True
            ' When silent re-evaluation is active, or the user declines to enter data now, the
            ' field is reset to "0" and keeps the focus. _Verarbeite_Tastendruck must be cleared
            ' before leaving, because it also blocks this handler and the recalculation in the
            ' target-value handler.
            If _Neuauswertung_keine_Meldung_ausgeben OrElse Not Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Punkt, Nothing) Then
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            Dim Neuer_Punkt As New Punkt
            Neuer_Punkt.Punktnummer = txtPNR_Control.Text
            ' A new Punkt is indexed at Lagen(0) directly, while Höhen is guarded by its count,
            ' because the code allows the height list to be empty.
            Neuer_Punkt.Lagen(0).Lagestatus = _Default_LST
            If Neuer_Punkt.Höhen.Count > 0 Then
                Neuer_Punkt.Höhen(0).Höhenstatus = _Default_HST
            End If
            _Verarbeite_Tastendruck = True
            ' ReInit is called with 0 here for a whole new point; the missing-position branch
            ' below passes 1 and reads back only a single position.
            Globale_Objekte.myfrmPunktBearbeitung.ReInit(Neuer_Punkt, 0, Nothing, False, False)
            If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog() = DialogResult.OK Then
                ' The confirmed point replaces the output point, and its first position and first
                ' height (if any) become the selected position and height.
                ' Punkt_Global_aktualisieren then stores the point before focus moves on.
                Punkt_Objekt = Globale_Objekte.myfrmPunktBearbeitung.Einzelpunkt_aus_Dialog()
                Punkt_Objekt_Lage = Punkt_Objekt.Lagen(0)
                If Punkt_Objekt.Höhen.Count > 0 Then
                    Punkt_Objekt_Höhe = Punkt_Objekt.Höhen(0)
                Else
                    Punkt_Objekt_Höhe = Nothing
                End If
                Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
                DetailView1.SelectedItem = txtPNR_Control_nach_OK
                txtPNR_Control_nach_OK.SetFocus()
            Else
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
            End If
            _Verarbeite_Tastendruck = False
        ElseIf Punkt_Objekt_Lage Is Nothing Then
            'Punkt existiert ohne Lage - ggf. Lage neu erfassen
            _Verarbeite_Tastendruck = True
            ' Same decline path as for a missing point, but here the point itself exists, so
            ' Punkt_Objekt must also be cleared; otherwise the caller would get a point without a
            ' position.
            If _Neuauswertung_keine_Meldung_ausgeben OrElse Not Abfrage_Punktdaten_jetzt_eingeben(CStr(txtPNR_Control.Value), Abfrage_Punktdaten_Art.Lage, Nothing) Then
                Punkt_Objekt = Nothing
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            Dim Neuer_Punkt As New Punkt
            Neuer_Punkt.Punktnummer = txtPNR_Control.Text
            Neuer_Punkt.Lagen(0).Lagestatus = _Default_LST
            If Neuer_Punkt.Höhen.Count > 0 Then
                Neuer_Punkt.Höhen(0).Höhenstatus = _Default_HST
            End If
            _Verarbeite_Tastendruck = True
            Globale_Objekte.myfrmPunktBearbeitung.ReInit(Neuer_Punkt, 1, Nothing, False, False)
            If Globale_Objekte.myfrmPunktBearbeitung.ShowDialog() = DialogResult.OK Then
                Dim Neue_Lage As Lage = Globale_Objekte.myfrmPunktBearbeitung.EinzelLage_aus_Dialog()
                ' The entered position is appended to the existing point rather than replacing its
                ' positions, and it becomes the selected position.
                Punkt_Objekt.Lagen.Add(Neue_Lage)
                Punkt_Objekt_Lage = Neue_Lage
                Punkt_Global_aktualisieren(Punkt_Objekt, False, False, -1)
            Else
                ' On cancel, the branch clears the point and exits early, so the point-number
                ' write-back and the header preview below are skipped.
                Punkt_Objekt = Nothing
                txtPNR_Control.Value = "0"
                DetailView1.SelectedItem = txtPNR_Control
                txtPNR_Control.SetFocus()
                _Verarbeite_Tastendruck = False
                Exit Sub
            End If
            _Verarbeite_Tastendruck = False
        End If

        If Punkt_Objekt IsNot Nothing Then
            ' The field is overwritten with the stored point number, so the display matches the
            ' stored point even if the typed text differed.
            txtPNR_Control.Value = Punkt_Objekt.Punktnummer
            If Header_X IsNot Nothing AndAlso Header_Y IsNot Nothing AndAlso Punkt_Objekt_Lage IsNot Nothing Then
                ' The Y preview is written before the X preview; the Boolean argument selects
                ' which coordinate a header shows.
                PNR_Eingabefeld_PunktInfo(Header_Y, False, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
                PNR_Eingabefeld_PunktInfo(Header_X, True, _XY_Maximale_Anzahl_Zeichen, Punkt_Objekt_Lage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both axis point fields. The axis data are passed as array elements ByRef, so the
    ''' shared routine writes directly into slot 0 for the start point and slot 1 for the end point.
    ''' Focus then moves from the start field to the end field, and from the end field to target
    ''' value Y.
    ''' </summary>
    Private Sub txtPNR_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSG_Punkt_A.LostFocus, txtSG_Punkt_E.LostFocus
        If sender Is txtSG_Punkt_A Then
            txtPNR_LostFocus(txtSG_Punkt_A, HeaderAPkt_X, HeaderAPkt_Y, txtSG_Punkt_E, _Achsabsteckung_Punkt(0), _Achsabsteckung_Punkt_Lagen(0), _Achsabsteckung_Punkt_Höhen(0))
        ElseIf sender Is txtSG_Punkt_E Then
            txtPNR_LostFocus(txtSG_Punkt_E, HeaderEPkt_X, HeaderEPkt_Y, txtSG_Sollwert_Y, _Achsabsteckung_Punkt(1), _Achsabsteckung_Punkt_Lagen(1), _Achsabsteckung_Punkt_Höhen(1))
        End If
        ' While cmbAchse_Changed is replaying the fields, this rebuild is skipped. Otherwise the
        ' half-loaded display would overwrite the list entry and relist the combo during the axis
        ' switch.
        If Not _Achsabsteckung_Achse_wird_gewechselt Then
            'Diese Funktionen werden aber nur aufgerufen, wenn die Achse nicht automatisch vom !Achse Hinzufügen-Control gewechselt wird!
            Achsabsteckung_Achse_aus_Anzeige_übernehmen()
            Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
            Berechne_Achsabsteckung_Reiter()
        End If
        ' The sender is remembered as the last selected control even when the rebuild was skipped.
        _Zuletzt_Selektiertes_Control = sender
    End Sub


#End Region

#Region "Namensgebung"

    ' Alle für die Gerade (Achse) benötigten Informationen aus der Anzeige auslesen und in die Achsenliste übernehmen.
    Private Sub Achsabsteckung_Achse_aus_Anzeige_übernehmen()
        ' A fresh Achse is built from the current field contents on every call, so any value not
        ' shown in the fields is lost unless it is copied here; the two offsets come from the form
        ' fields, not from controls.
        Dim NEUE_ACHSE As New Achse
        NEUE_ACHSE.PNR_A = txtSG_Punkt_A.Text.Trim
        NEUE_ACHSE.PNR_E = txtSG_Punkt_E.Text.Trim
        ' The Tag of each point field is kept as the "old point" flag, so reloading the axis later
        ' resolves the point through the same routine.
        NEUE_ACHSE.PNR_A_ist_Altpunkt = CBool(txtSG_Punkt_A.Tag)
        NEUE_ACHSE.PNR_E_ist_Altpunkt = CBool(txtSG_Punkt_E.Tag)
        NEUE_ACHSE.Soll_X = CDbl(txtSG_Sollwert_X.Value)
        NEUE_ACHSE.Soll_Y = CDbl(txtSG_Sollwert_Y.Value)
        NEUE_ACHSE.Soll_Z = CDbl(txtSG_Sollwert_Z.Value)
        NEUE_ACHSE.Maß_A = _Achsabsteckung_Achse_Maß_A
        NEUE_ACHSE.Maß_E = _Achsabsteckung_Achse_Maß_E
        ' An empty list gets its first entry here. Otherwise the entry at cmbAchse.SelectedIndex
        ' is replaced, which relies on the combo selection pointing at the axis being edited.
        If _Achsabsteckung_Achsen.Count = 0 Then
            _Achsabsteckung_Achsen.Add(NEUE_ACHSE)
        Else
            _Achsabsteckung_Achsen(cmbAchse.SelectedIndex) = NEUE_ACHSE
        End If
    End Sub

#End Region

#End Region

#Region "Reiter Achsabsteckung von"

    ''' <summary>
    ''' Loads the selected axis into the fields. cmbAchse.Tag acts as an enable switch, so changes
    ''' made while it is False are ignored entirely.
    ''' </summary>
    Private Sub cmbAchse_Changed(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmbAchse.Changed

        If cmbAchse.Tag Then
            ' Offsets are zeroed first, so an out-of-range index leaves the offsets at 0 while the
            ' fields keep their old text.
            _Achsabsteckung_Achse_Maß_A = 0
            _Achsabsteckung_Achse_Maß_E = 0
            If _Achsabsteckung_Achsen IsNot Nothing AndAlso cmbAchse.SelectedIndex >= 0 AndAlso cmbAchse.SelectedIndex <= _Achsabsteckung_Achsen.Count - 1 Then
                Dim A As Achse = _Achsabsteckung_Achsen(cmbAchse.SelectedIndex)
                txtSG_Punkt_A.Text = A.PNR_A
                txtSG_Punkt_A.Tag = A.PNR_A_ist_Altpunkt
                txtSG_Punkt_E.Text = A.PNR_E
                txtSG_Punkt_E.Tag = A.PNR_E_ist_Altpunkt
                txtSG_Sollwert_X.Value = A.Soll_X
                txtSG_Sollwert_Y.Value = A.Soll_Y
                txtSG_Sollwert_Z.Value = A.Soll_Z
                _Achsabsteckung_Achse_Maß_A = A.Maß_A
                _Achsabsteckung_Achse_Maß_E = A.Maß_E
                A = Nothing
                ' Only a change made by the user re-resolves both points: axis mode is left, the
                ' last recording is dropped, and both LostFocus handlers are replayed to fill the
                ' point slots. _Achsabsteckung_Achse_wird_gewechselt is set around the replay and
                ' cleared afterwards, so that the handlers do not write back into the list.
                If Not _Bearbeiten_Automatikmodus Then 'Nur wenn Änderung aktiv an combo durchgeführt wird - dann auch Up-To-Date halten
                    _Achsabsteckung_Achse_wird_gewechselt = True 'Verhindert die - in Folge noch notwendige, automatische Aktualisierung der Übersicht
                    Achsabsteckung_Modus = False
                    Achsabsteckung_letzte_Aufnahme = Nothing
                    txtPNR_LostFocus(txtSG_Punkt_A, New Resco.Controls.DetailView.ItemEventArgs)
                    txtPNR_LostFocus(txtSG_Punkt_E, New Resco.Controls.DetailView.ItemEventArgs)
                    _Achsabsteckung_Achse_wird_gewechselt = False
                End If
                ' The recalculation runs once after loading, even in automatic mode, where the
                ' point slots keep their previous contents.
                Berechne_Achsabsteckung_Reiter()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds an axis, up to 99 entries. The current display is stored into the selected entry first,
    ''' so pending edits are not lost. An empty Achse is then appended and selected, and focus moves
    ''' to its start point field.
    ''' </summary>
    Private Sub cmdAchse_Hinzu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Hinzu.Click
        'Neue Achse hinzufügen
        If _Achsabsteckung_Achsen.Count = 99 Then
            Messagebox_mit_Standardbuttons_anzeigen("Es können maximal 99 Achsen je Meßstapel definiert werden!")
        Else
            Achsabsteckung_Achse_aus_Anzeige_übernehmen()
            _Achsabsteckung_Achsen.Add(New Achse)
            Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
            ' Selecting the last index points cmbAchse at the new empty entry, so the next store
            ' into the list targets that entry.
            cmbAchse.SelectedIndex = cmbAchse.Items.Length - 1
            DetailView1.SelectedItem = txtSG_Punkt_A
            txtSG_Punkt_A.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected axis after a Yes/No confirmation whose default is the second button.
    ''' </summary>
    Private Sub cmdAchse_Löschen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Löschen.Click
        'ausgewählte Achsendefinition löschen
        If Messagebox_mit_Standardbuttons_anzeigen("Gewählte Achsendefinition wirklich löschen?", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> MsgBoxResult.Yes Then Exit Sub
        ' The last remaining axis is never removed: the fields are cleared with Leeren and the
        ' list is reset to a single empty Achse, so the list and the combo always keep at least
        ' one entry.
        If cmbAchse.Items.Length = 1 Then
            'Existiert nur die letzte Achse, Standardwerte einsetzen
            Leeren(False, 3)
            _Achsabsteckung_Achsen.Clear()
            _Achsabsteckung_Achsen.Add(New Achse)
            Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
            Exit Sub
        End If
        'Achsendefinition (inklusive Inhalt) aus Auswahlliste löschen und im Anschluss die Achsauswahl aktualisieren
        _Achsabsteckung_Achsen.RemoveAt(cmbAchse.SelectedIndex)
        Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
        ' Passing through -1 makes the next assignment a real index change even when the removed
        ' entry's index equals the new last index. Example: with 3 axes, deleting index 1 leaves
        ' the last index at 1.
        cmbAchse.SelectedIndex = -1
        cmbAchse.SelectedIndex = cmbAchse.Items.Length - 1
    End Sub

    ''' <summary>
    ''' Computes the current distance from start to end and offers it to the offset dialog.
    ''' Double.MinValue means "no distance available"; it is used when either point or position is
    ''' missing, or when the calculation throws.
    ''' </summary>
    Private Sub cmdAchse_Maße_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchse_Maße.Click
        Dim DistanzAA As Double = Double.MinValue
        Try
            If _Achsabsteckung_Punkt(0) IsNot Nothing AndAlso _Achsabsteckung_Punkt_Lagen(0) IsNot Nothing AndAlso _Achsabsteckung_Punkt(1) IsNot Nothing AndAlso _Achsabsteckung_Punkt_Lagen(1) IsNot Nothing Then
                Dim PunktA As Global.NorbeTia.Formeln.Ortho
                ' A point without a height is passed to Ortho with 0 as its third value; with a
                ' height, its ci value is used. Y is passed before X in both cases.
                If _Achsabsteckung_Punkt_Höhen(0) Is Nothing Then
                    PunktA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, 0)
                Else
                    PunktA = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, _Achsabsteckung_Punkt_Höhen(0).ci)
                End If
                Dim PunktE As Global.NorbeTia.Formeln.Ortho
                If _Achsabsteckung_Punkt_Höhen(1) Is Nothing Then
                    PunktE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, 0)
                Else
                    PunktE = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, _Achsabsteckung_Punkt_Höhen(1).ci)
                End If
                Dim RP_Berechnung As New Kleinpunktberechnung
                RP_Berechnung.Höhen = True
                RP_Berechnung.PA = PunktA
                RP_Berechnung.PE = PunktE
                RP_Berechnung.Init()
                RP_Berechnung.Rechnen()
                DistanzAA = RP_Berechnung.StreckeGer.Strecke 'Setze Distanz A - Akt auf die Strecke von A nach E!
            End If
        Catch ex As Exception
            DistanzAA = Double.MinValue
        End Try
        ' The offset fields are passed to Achsabsteckung_Maße_abfragen. Only when it returns True
        ' is the axis stored, the combo relisted and the tab recalculated.
        If Achsabsteckung_Maße_abfragen(_Achsabsteckung_Achse_Maß_A, _Achsabsteckung_Achse_Maß_E, DistanzAA) Then
            Achsabsteckung_Achse_aus_Anzeige_übernehmen()
            Achsabsteckung_Achsen_auflisten(cmbAchse, _Achsabsteckung_Achsen)
            Berechne_Achsabsteckung_Reiter()
        End If
        cmdAchse_Maße.Focus()
    End Sub

#End Region

#Region "Reiter Achsabsteckung differenziert"

    ''' <summary>
    ''' Recomputes the tab headers from the current axis. The length and angle come from a
    ''' Kleinpunktberechnung between start and end, shifted by the offsets, with the target values
    ''' assigned to X and Y. Distance and direction from the station to the computed point are added
    ''' when target values and a station position exist.
    ''' </summary>
    Private Sub Berechne_Achsabsteckung_Reiter()
        'Rechenkern Kleinpunktberechnung mit den Sollwerten der jeweils ausgewählten Achse füttern.

        HeaderSG_Länge.Text = ""
        HeaderSG_Winkel.Text = ""
        HeaderSG_Strecke.Value = Nothing
        HeaderSG_Richtung.Value = Nothing

        If _Achsabsteckung_Punkt(0) IsNot Nothing AndAlso _Achsabsteckung_Punkt(1) IsNot Nothing Then

            'Werte sammeln
            Dim Xsoll, Ysoll As Double
            Dim Standpunkt As Global.NorbeTia.Formeln.Ortho
            Dim Zielpunkt As Global.NorbeTia.Formeln.Ortho
            Dim RP_Berechnung As Kleinpunktberechnung
            Dim PolamB As Global.NorbeTia.Formeln.Ortho

            Xsoll = CDbl(txtSG_Sollwert_X.Value)
            Ysoll = CDbl(txtSG_Sollwert_Y.Value)

            If _Achsabsteckung_Punkt_Höhen(0) Is Nothing Then
                Standpunkt = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, 0)
            Else
                Standpunkt = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(0).Y, _Achsabsteckung_Punkt_Lagen(0).X, _Achsabsteckung_Punkt_Höhen(0).ci)
            End If
            If _Achsabsteckung_Punkt_Höhen(1) Is Nothing Then
                Zielpunkt = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, 0)
            Else
                Zielpunkt = New Global.NorbeTia.Formeln.Ortho(_Achsabsteckung_Punkt_Lagen(1).Y, _Achsabsteckung_Punkt_Lagen(1).X, _Achsabsteckung_Punkt_Höhen(1).ci)
            End If
            RP_Berechnung = New Kleinpunktberechnung
            RP_Berechnung.PA = Standpunkt
            RP_Berechnung.PE = Zielpunkt
            RP_Berechnung.Y = Ysoll
            RP_Berechnung.X = Xsoll
            ' _Achsabsteckung_Achse_Maß_A is assigned to PAX and _Achsabsteckung_Achse_Maß_E to
            ' PEX before Init and Rechnen. As set by the form's own fields, they default to 0 when
            ' a new axis is loaded.
            RP_Berechnung.PAX = _Achsabsteckung_Achse_Maß_A 'Die Länge von PA bis in Richtung Ziel auf verlängerter Achsgeraden, setzt Offset (+ in Richtung Zielpunkt)
            RP_Berechnung.PEX = _Achsabsteckung_Achse_Maß_E 'Die Pkt_A zugewandte Länge von PE auf verlängerter Achsgeraden, setzt Offset (+ von Zielpunkt weg)
            RP_Berechnung.Init()
            RP_Berechnung.Rechnen()
            'Richtung auf den Bereich von 0 bis 400g bringen
            If RP_Berechnung.StreckeGer.Richtung < 0 Then
                RP_Berechnung.StreckeGer.Richtung += Global.NorbeTia.Basis.Konstanten.PI_mal_2
            ElseIf RP_Berechnung.StreckeGer.Richtung >= Global.NorbeTia.Basis.Konstanten.PI_mal_2 Then
                RP_Berechnung.StreckeGer.Richtung -= Global.NorbeTia.Basis.Konstanten.PI_mal_2
            End If

            'Werte in Anzeige zeigen
            HeaderSG_Länge.Text = RP_Berechnung.StreckeGer.Strecke.ToString("0.000")
            HeaderSG_Winkel.Text = Bogenmaß_zu_Gradmaß(RP_Berechnung.StreckeGer.Richtung).ToString("0.0000")
            ' With both target values at 0 there is no point to set out, so only length and angle
            ' are shown.
            If Not (Xsoll = 0 AndAlso Ysoll = 0) Then
                'Polarberechnung durchführen
                If Not _Standpunkt_Lage Is Nothing Then
                    ' The computed point is read from m_Werte with Y, X, Z in the order Ortho
                    ' expects, and the current station is built in the same way, with 0 when it
                    ' has no height. Richtungswinkel returns distance and direction through its
                    ' first two arguments.
                    PolamB = New Global.NorbeTia.Formeln.Ortho(RP_Berechnung.m_Werte.Y, RP_Berechnung.m_Werte.X, RP_Berechnung.m_Werte.Z)
                    Dim StandpunktAbsteckung As Global.NorbeTia.Formeln.Ortho
                    If _Standpunkt_Höhe Is Nothing Then
                        StandpunktAbsteckung = New Global.NorbeTia.Formeln.Ortho(_Standpunkt_Lage.Y, _Standpunkt_Lage.X, 0)
                    Else
                        StandpunktAbsteckung = New Global.NorbeTia.Formeln.Ortho(_Standpunkt_Lage.Y, _Standpunkt_Lage.X, _Standpunkt_Höhe.ci)
                    End If
                    Dim Strecke, Richtung As Double
                    Funktionen.Richtungswinkel(Strecke, Richtung, StandpunktAbsteckung, PolamB, False)
                    HeaderSG_Strecke.Value = Strecke.ToString("0.000")
                    'Orientierung ggf. rauskürzen
                    If Not chkFreieStationierung.Checked Then Richtung = Richtung - Gradmaß_zu_Bogenmaß(_letzte_mittlere_Orientierung)
                    HeaderSG_Richtung.Value = Bogenmaß_zu_Gradmaß(Richtung).ToString("0.0000")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles all three target fields: the axis is always stored back into the list, but the
    ''' recalculation is skipped while a keystroke is being processed, such as a point dialog opened
    ''' by txtPNR_LostFocus.
    ''' </summary>
    Private Sub txtSG_Sollwert_X_LostFocus(ByVal sender As System.Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtSG_Sollwert_Y.LostFocus, txtSG_Sollwert_X.LostFocus, txtSG_Sollwert_Z.LostFocus
        Achsabsteckung_Achse_aus_Anzeige_übernehmen()
        If Not _Verarbeite_Tastendruck Then
            Berechne_Achsabsteckung_Reiter()
        End If
    End Sub

    ''' <summary>
    ''' Confirms the axis and enters axis mode. Mode and last recording are reset first, so a failed
    ''' check leaves axis mode off.
    ''' </summary>
    Private Sub cmdSG_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSG_OK.Click
        Dim Meldung As Boolean = True
        Dim Antwort As String = ""
        Achsabsteckung_Modus = False
        Achsabsteckung_letzte_Aufnahme = Nothing
        'Beiden Punkte müssen gesetzt sein.
        If _Achsabsteckung_Punkt(0) Is Nothing AndAlso _Achsabsteckung_Punkt(1) Is Nothing Then
            Call cmdSG_Abbrechen_Click(cmdSG_Abbrechen, New EventArgs)
        End If
        If _Achsabsteckung_Punkt(0) Is Nothing Then
            Antwort = "Bitte legen Sie den Anfangspunkt der Referenzgeraden fest."
            Meldung = False
        ElseIf _Achsabsteckung_Punkt(1) Is Nothing Then
            Antwort = "Bitte legen Sie den Endpunkt der Referenzgeraden fest."
            Meldung = False
        End If
        If Not Meldung Then
            Messagebox_mit_Standardbuttons_anzeigen(Antwort, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1, System.Windows.Forms.MessageBoxIcon.Exclamation)
            If _Achsabsteckung_Punkt(0) Is Nothing Then
                txtSG_Punkt_A.SetFocus()
            Else
                txtSG_Punkt_E.SetFocus()
            End If
        Else
            'Setzt den Modus auf Achsabsteckung
            If Position_aktuell <> _Polarpunkte.Count - 1 Then
                Angezeigten_Polarpunkt_in_Liste_aktualisieren(True, True)
                Position_aktuell = _Polarpunkte.Count - 1
                Aktuellen_Polarpunkt_anzeigen(False)
            End If
            If Not SRZ_Werte_vorhanden() Then
                'Zurücksetzen - ohne Messwerte besteht hier kein Bedarf an der Suchfunktion
                Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
            End If

            ' Axis mode is switched on only after both points have been checked and the polar
            ' point position is set.
            Achsabsteckung_Modus = True
            txtPNR_N.SetFocus()

        End If

    End Sub

    ''' <summary>
    ''' Leaves axis mode without touching the axis list or the point slots.
    ''' </summary>
    Private Sub cmdSG_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSG_Abbrechen.Click
        Achsabsteckung_Modus = False
        Achsabsteckung_letzte_Aufnahme = Nothing
        txtPNR_N.SetFocus()
    End Sub

    ''' <summary>
    ''' Handles the measure button. When the sender is cmdAchsabsteckung_T, it toggles tracking; for
    ''' any other sender, it starts a single measurement through Messung_auslösen with the same
    ''' field and button reset.
    ''' </summary>
    Private Sub cmdAchsabsteckung_Meßwerte_neu_Messen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchsabsteckung_Meßwerte_neu_Messen.Click
        If sender Is cmdAchsabsteckung_T Then
            If sender Is cmdAchsabsteckung_T AndAlso Tachymetertreiber.Trackingmodus_aktiv Then
                'Stoppe den Trackingmodus
                cmdAchsabsteckung_T.Enabled = False
                _Trackingmodus_abbrechen = True
                Application.DoEvents()
            Else
                'Starte den Trackingmodus
                Achsabsteckung_Felder_leeren()
                ItemÜbernehmenFrage.Visible = False
                cmdAchsabsteckung_Meßwerte_OK.Enabled = False
                cmdAchsabsteckung_I.Enabled = False
                cmdAchsabsteckung_O.Enabled = False
                cmdAchsabsteckung_T.Enabled = False
                cmdAchsabsteckung_Meßwerte_Abbrechen.Focus()
                Application.DoEvents()

                _Trackingmodus_abbrechen = False
                Cursor_Waitcursor()
                Application.DoEvents()
                ' While tracking runs, the loop polls the instrument about every 20 ms. DoEvents
                ' keeps the form responsive, so the stop and cancel buttons can set
                ' _Trackingmodus_abbrechen. Readings with a distance of 0 are skipped. Tracking is
                ' switched off in both the success and the failure path.
                If Tachymetertreiber.Trackingmodus_einschalten() Then
                    Cursor_Default()
                    cmdAchsabsteckung_T.Enabled = True
                    cmdAchsabsteckung_T.Focus()
                    While Tachymetertreiber.Trackingmodus_aktiv AndAlso Not _Trackingmodus_abbrechen
                        _Messung_Strecke = Tachymetertreiber.Trackingmodus_S
                        _Messung_Richtung = Tachymetertreiber.Trackingmodus_R
                        _Messung_Zenit = Tachymetertreiber.Trackingmodus_Z

                        If _Messung_Strecke <> 0 Then
                            Achsabsteckungmodus_Messergebnisse_verarbeiten()
                        End If

                        Application.DoEvents()
                        System.Threading.Thread.Sleep(20)
                    End While
                    Tachymetertreiber.Trackingmodus_ausschalten()
                    Panel_Achsabsteckung_Messwerte_anzeigen(True)
                    cmdAchsabsteckung_I.Focus()
                Else
                    Tachymetertreiber.Trackingmodus_ausschalten()
                    Cursor_Default()
                    Messagebox_mit_Standardbuttons_anzeigen("Trackingmodus konnte nicht aktiviert werden!" & System.Environment.NewLine & _
                                                            System.Environment.NewLine & _
                                                            "Bitte überprüfen Sie die Verbindung und ob das Prisma gefunden bzw. eingeloggt werden kann.")
                    Panel_Achsabsteckung_Messwerte_anzeigen(True)
                    cmdAchsabsteckung_T.Focus()
                End If

            End If
        Else
            'Neue Messung starten
            Achsabsteckung_Felder_leeren()
            ItemÜbernehmenFrage.Visible = False
            Header_pnl_SG_MessungLäuft.Visible = True
            cmdAchsabsteckung_Meßwerte_OK.Enabled = False
            cmdAchsabsteckung_I.Enabled = False
            cmdAchsabsteckung_O.Enabled = False
            cmdAchsabsteckung_T.Enabled = False
            cmdAchsabsteckung_Meßwerte_Abbrechen.Focus()
            Application.DoEvents()
            Messung_auslösen()
        End If
    End Sub
    ''' <summary>
    ''' Cancels the measurement panel. During tracking it only sets the abort flag and leaves the
    ''' cleanup to the tracking loop; otherwise it hides the panel, writes default values into the
    ''' measurement fields, hides SRZ, returns focus to the point number and clears the manual-call
    ''' flag.
    ''' </summary>
    Private Sub cmdAchsabsteckung_Meßwerte_Abbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchsabsteckung_Meßwerte_Abbrechen.Click
        If Messung_läuft Then Messung_läuft = False
        If Tachymetertreiber IsNot Nothing AndAlso Tachymetertreiber.Trackingmodus_aktiv Then
            _Trackingmodus_abbrechen = True
        Else
            Panel_Achsabsteckung_Messwerte_anzeigen(False)
            txtR.Value = 0
            txtS.Value = 0
            txtZ.Value = 100
            txtLEH.Value = 0
            txtSE.Value = 0
            txtLEH_Hochformat.Value = 0
            txtSE_Hochformat.Value = 0
            SRZ_Visible(False)
            DetailView1.Focus()
            txtPNR_N.SetFocus()
            _Achsabsteckung_SRZ_manueller_Aufruf = False
        End If
    End Sub

    ''' <summary>
    ''' Accepts the panel values into the main form. Measured direction, distance and zenith are
    ''' copied only after an automatic measurement; the two fields below are copied in both cases,
    ''' and twice on a portrait screen. The form is then recalculated with Berechnen(False).
    ''' </summary>
    Private Sub cmdAchsabsteckung_Meßwerte_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAchsabsteckung_Meßwerte_OK.Click
        If Not _Achsabsteckung_SRZ_manueller_Aufruf Then
            txtR.Value = _Messung_Richtung
            txtS.Value = _Messung_Strecke
            txtZ.Value = _Messung_Zenit
            SRZ_Visible(True)
        End If
        'In beiden Versionen (automatisch gemessen oder händisch)
        txtLEH.Value = txtAchsabsteckung_LEH.Value
        txtSE.Value = txtAchsabsteckung_SE.Value
        If ist_Hochformat_Bildschirm() Then
            txtLEH_Hochformat.Value = txtAchsabsteckung_LEH.Value
            txtSE_Hochformat.Value = txtAchsabsteckung_SE.Value
        End If

        Panel_Achsabsteckung_Messwerte_anzeigen(False)
        Berechnen(False)
        cmdHinzu.Focus()
        ' The manual-call flag is cleared last, so the next acceptance copies measured values
        ' again unless the panel is reopened manually.
        _Achsabsteckung_SRZ_manueller_Aufruf = False
    End Sub

#End Region

End Class
