' Manages the new points of an intersection of a circle with a line on a form that takes three
' point numbers as input. Leaving a point-number field loads that point, and Berechnen then
' recomputes the intersection from the three loaded positions, the Raute1 value and the radius.
' The new points are kept in _Neupunkte, and Position_aktuell selects the one shown in the lower
' fields. Before the toolbar moves to another entry, adds one or deletes one,
' Angezeigten_Neupunkt_in_Liste_aktualisieren writes the shown fields back into the list and can
' store the point, and Aktuellen_Neupunkt_anzeigen then fills the fields from the newly selected
' entry. Both methods share the _Neupunkt_Anzeige_wird_aufgebaut and _Berechnung_Läuft flags,
' which stop change events from starting a recalculation while the fields are being filled or a
' calculation is running.
Imports NorbeTia.Basis

Partial Public Class frmKreis_Geraden_Schnitt
    Inherits MideVo_Controls.Form

#Region "Variablendefinitionen"

#End Region


#Region "Formular- und Vererbungsvariablen und -Prozeduren"


#End Region

#Region "Prozeduren zum Punkt- und Sichtungshandling"
    ''' <summary>
    ''' Asks whether a new cut should be appended once the point numbers change, and returns True
    ''' only when the user chose to append and the form was reset with the old point numbers kept.
    ''' In edit mode it never asks.
    ''' </summary>
    Private Function Neue_Berechnung_beginnen_Abfrage() As Boolean
        If _Bearbeiten_Modus Then Return False
        If _Neupunkte.Count <= 1 Then Return False 'nur bei mehr als als 1 bereits berechnetem Schnitt, die Frage anzeigen
        Dim Antwort As Int32

        'Prüfen, ob alle Punktnummern gleich geblieben sind, wenn danach alle unveränderten PNR ignoriert werden
        Dim PNR1ge As Boolean = True
        ' Each flag stays True when its slot is empty or its stored number differs from the text
        ' field, so it means "this input may have changed".
        Dim PNR2ge As Boolean = True
        Dim PNR3ge As Boolean = True
        If _Punkt(0) IsNot Nothing Then
            If _Punkt(0).Punktnummer = txtPNR_1.Text Then PNR1ge = False
        End If
        If _Punkt(1) IsNot Nothing Then
            If _Punkt(1).Punktnummer = txtPNR_2.Text Then PNR2ge = False
        End If
        If _Punkt(2) IsNot Nothing Then
            If _Punkt(2).Punktnummer = txtPNR_3.Text Then PNR3ge = False
        End If
        ' If all three stored numbers still match their fields, nothing has changed and no
        ' question is asked.
        If PNR1ge = False AndAlso PNR2ge = False AndAlso PNR3ge = False Then Return False


        'Frage
        Antwort = Funktionen.Messagebox_mit_Auswahlliste_anzeigen( _
            "Möchten Sie einen neuen Schnitt definieren?", 1, _
            New String() {"Ja, neue Berechnung anhängen", "Nein, aktuellen Schnitt ändern"}, 1)

        ' Only an answer of 0 takes the append path. Any other answer returns False and leaves the
        ' current cut open for editing.
        If Antwort = 0 Then
            ' The shown new point is written back into the list first, because Leeren below would
            ' otherwise discard its field values.
            Angezeigten_Neupunkt_in_Liste_aktualisieren()

            'Alle Formulareingabefelder löschen
            _Berechnung_zum_Bearbeiten = Nothing
            ' Clearing both references means the reset form starts with no calculation being
            ' edited and no starting values.
            _Berechnung_Ausgangswerte = Nothing
            Dim PNR1 As String = txtPNR_1.Text
            Dim PNR1_ist_Altpunkt As Boolean = CBool(txtPNR_1.Tag)
            Dim PNR2 As String = txtPNR_2.Text
            Dim PNR2_ist_Altpunkt As Boolean = CBool(txtPNR_2.Tag)
            Dim PNR3 As String = txtPNR_3.Text
            Dim PNR3_ist_Altpunkt As Boolean = CBool(txtPNR_3.Tag)
            ' Leeren clears all inputs, so the three point numbers and their old-point flags are
            ' saved before it runs and restored after it.
            Leeren(True, 0)
            'Bisher verwendete PNS behalten
            txtPNR_1.Text = PNR1 : txtPNR_1.Tag = PNR1_ist_Altpunkt
            ' The Tag holds the old-point flag, and CBool restores it to its Boolean form.
            txtPNR_2.Text = PNR2 : txtPNR_2.Tag = PNR2_ist_Altpunkt
            txtPNR_3.Text = PNR3 : txtPNR_3.Tag = PNR3_ist_Altpunkt

            ' Called with True before the points are reloaded, so the detail view holds the
            ' restored numbers.
            Aktualisiere_Detailview_Werte(True)

            ' The flag is cleared before the three loads below run.
            _txtPNR_LostFocus_läuft = False
            'Die 3 Punkte separat laden
            txtPNR_LostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs())
            ' Each call goes through the routing handler, so each can run Berechnen. Berechnen
            ' exits while any slot is still empty, so only the third call, with all three points
            ' loaded, produces a full result.
            txtPNR_LostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs())
            txtPNR_LostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs())

            ' True tells the caller that a new cut was started.
            Return True

        Else
            ' Reached when the user chose to keep editing the current cut.
            Return False
        End If
    End Function


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Ausgangspunkte nachladen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub txtPNR_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_1.LostFocus, txtPNR_2.LostFocus, txtPNR_3.LostFocus
        ' Each point-number field is mapped to its X and Y headers, the control that comes after
        ' it in the input order and the point, position and height stored at the matching index.
        If sender Is txtPNR_1 Then
            txtPNR_LostFocus(txtPNR_1, Header1Pkt_X, Header1Pkt_Y, txtPNR_2, _Punkt(0), _Punkt_Lagen(0), _Punkt_Höhen(0))
        ElseIf sender Is txtPNR_2 Then
            txtPNR_LostFocus(txtPNR_2, Header2Pkt_X, Header2Pkt_Y, txtPNR_3, _Punkt(1), _Punkt_Lagen(1), _Punkt_Höhen(1))
        Else
            ' Any sender other than the first two fields is treated as the third field, and the
            ' third field's following control is the page-switch button.
            txtPNR_LostFocus(txtPNR_3, Header3Pkt_X, Header3Pkt_Y, cmdSeiteWechseln, _Punkt(2), _Punkt_Lagen(2), _Punkt_Höhen(2))
        End If

        ' While a key press is being processed, the recalculation is skipped.
        If _Verarbeite_Tastendruck = False Then  'beim lostfocus nachfolgende Tätigkeiten ausführen
            'Kreis- und Geradenschnitt neu berechnen
            Berechnen()
        End If

        ' The sender is remembered even when the recalculation was skipped.
        _Zuletzt_Selektiertes_Control = sender
    End Sub
    ''' <summary>
    ''' Controls für die Punktinformationen bei Klick auf das X- oder Y-Label aufrufen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub HeaderPkt_XY_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles Header1Pkt_Y.Clicked, Header1Pkt_X.Clicked, Header2Pkt_Y.Clicked, Header2Pkt_X.Clicked, Header3Pkt_Y.Clicked, Header3Pkt_X.Clicked, Header1Pkt_Y.LabelClicked, Header1Pkt_X.LabelClicked, Header2Pkt_Y.LabelClicked, Header2Pkt_X.LabelClicked, Header3Pkt_Y.LabelClicked, Header3Pkt_X.LabelClicked
        ' These locals receive the data of whichever of the three rows owns the clicked header.
        Dim Punkt As Punkt
        Dim Höhe As Höhe
        Dim Lage As Lage
        Dim Eingabefeld As ItemTextBox_MideVo
        ' Both the Clicked and LabelClicked events of the X and Y headers arrive here, and any
        ' header not in row 1 or row 2 falls through to row 3.
        If sender Is Header1Pkt_X OrElse sender Is Header1Pkt_Y Then
            Punkt = _Punkt(0)
            Lage = _Punkt_Lagen(0)
            Höhe = _Punkt_Höhen(0)
            Eingabefeld = txtPNR_1
        ElseIf sender Is Header2Pkt_X OrElse sender Is Header2Pkt_Y Then
            Punkt = _Punkt(1)
            Lage = _Punkt_Lagen(1)
            Höhe = _Punkt_Höhen(1)
            Eingabefeld = txtPNR_2
        Else
            Punkt = _Punkt(2)
            Lage = _Punkt_Lagen(2)
            Höhe = _Punkt_Höhen(2)
            Eingabefeld = txtPNR_3
        End If

        ' Details open only when a point and its position are loaded. The height may be Nothing
        ' and is passed on as it is.
        If Punkt IsNot Nothing AndAlso Lage IsNot Nothing Then
            Dim UmbenennungA As Boolean
            Funktionen.Punktdetails_anzeigen(Punkt, Lage, Höhe, UmbenennungA)
            ' After a rename, all six headers are refreshed, not only the clicked row, with False
            ' for the Y header and True for the X header.
            If UmbenennungA Then 'LSTs neu übertragen
                Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header1Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(0))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header2Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(1))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header3Pkt_Y, False, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))
                Funktionen.PNR_Eingabefeld_PunktInfo(Header3Pkt_X, True, _XY_Maximale_Anzahl_Zeichen, _Punkt_Lagen(2))
            End If
            ' The detail view gets focus first, so that selecting and focusing the row's input
            ' field takes effect.
            DetailView1.Focus() 'Damit der Fokuswechsel auch für spbN auch funktioniert
            DetailView1.SelectedItem = Eingabefeld
            Eingabefeld.SetFocus()
        End If
    End Sub
    ''' <summary>
    ''' de angezeigten Informationen zu einem Neupunkt aktualisieren. 
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub Aktuellen_Neupunkt_anzeigen()

        ' Exits when the position is past the end of the list or the entry is Nothing, so the
        ' fields keep their previous content.
        If _Neupunkte.Count - 1 < Position_aktuell OrElse _Neupunkte.Item(Position_aktuell) Is Nothing Then Exit Sub
        ' While this flag is True, txtRaute1_Changed skips its recalculation, so filling Raute1
        ' and Radius does not start Berechnen twice with half-set values.
        _Neupunkt_Anzeige_wird_aufgebaut = True

        Punktcode_in_Combobox = _Neupunkte(Position_aktuell).Punktcode 'muss vor dem Menügeneration stehen

        ' The point-type combo can be changed in edit mode, on any entry but the last, for an
        ' entry with a step ID above 0, or when check points are offered. Example: the last entry,
        ' ID 0, not in edit mode and the parameter off leaves it disabled, and the dummy is shown
        ' instead.
        cmbNeupunktArt.Enabled = If(_Bearbeiten_Modus OrElse (Position_aktuell < _Neupunkte.Count - 1) _
            OrElse (_Neupunkte(Position_aktuell).Berechnungsschritt_ID > 0) _
            OrElse (Globale_Objekte.Parameter.Punktcode_Kontrollpunkt_anbieten), True, False)
        cmbNeupunktArt.Visible = cmbNeupunktArt.Enabled
        cmbNeupunktArt_Dummy.Visible = Not cmbNeupunktArt.Visible

        txtRaute1.Value = _Neupunkte(Position_aktuell).Raute1
        txtRadius.Value = _Neupunkte(Position_aktuell).Radius

        ' Empty strings become Nothing, so these fields show as empty rather than holding an empty
        ' value.
        txtSY.Value = If(_Neupunkte(Position_aktuell).SY = "", Nothing, _Neupunkte(Position_aktuell).SY)
        txtABM.Value = If(_Neupunkte(Position_aktuell).ABM = "", Nothing, _Neupunkte(Position_aktuell).ABM)
        txtGST.Value = If(_Neupunkte(Position_aktuell).GST = "", Nothing, _Neupunkte(Position_aktuell).GST)
        txtDES.Value = If(_Neupunkte(Position_aktuell).DES = "", Nothing, _Neupunkte(Position_aktuell).DES)
        txtKST.Value = If(_Neupunkte(Position_aktuell).KST = "", Nothing, _Neupunkte(Position_aktuell).KST)

        cmbOA.SelectedIndex = _Neupunkte(Position_aktuell).OA_SelectedIndex

        txtPNR_N.Value = _Neupunkte(Position_aktuell).PNR

        ' Colors the number label red when a point with this number already exists.
        Neupunktnummer_vorhanden_prüfen()

        ' Only Neubestimmung and Kontrollpunkt entries are recomputed on display. Other point
        ' codes keep the values already in the fields.
        Select Case _Neupunkte(Position_aktuell).Punktcode
            Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung, _
                Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt
                'wenn Neubestimmung gehören die Werte ins Eingabefeld
                Berechnen()
        End Select
        ' Remembers the number now shown, for later completion of the new-point number field.
        _PNR_N_zuletzt_in_Vervollständigung = txtPNR_N.Value
        _Neupunkt_Anzeige_wird_aufgebaut = False
    End Sub

    ''' <summary>
    ''' Alle Werte, die für die Berechnung des Schnittes relevant sind, neu berechnen
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub Berechnen()
        ' Guards against re-entry, for example from a change event raised while this method writes
        ' to txtRaute1.
        If _Berechnung_Läuft Then Exit Sub

        ' With any of the three points missing, the distance and offset labels are cleared and no
        ' calculation runs.
        If _Punkt(0) Is Nothing OrElse _Punkt(1) Is Nothing OrElse _Punkt(2) Is Nothing Then
            lbS_1_2.Text = ""
            lbDX.Value = ""
            lbDY.Value = ""
            _Berechnung_Läuft = False
            Exit Sub
        End If
        ' Without a position for a slot there are no coordinates, so the method stops and leaves
        ' the labels as they are.
        If _Punkt_Lagen(0) Is Nothing Then Exit Sub
        If _Punkt_Lagen(1) Is Nothing Then Exit Sub
        If _Punkt_Lagen(2) Is Nothing Then Exit Sub

        _Berechnung_Läuft = True

        ' A fresh calculation object is built on every run, so no result from an earlier run
        ' carries over.
        _Berechnung = New Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt

        If _Punkt_Höhen(0) Is Nothing Then
            ' A point without a height gets 0 as its third value. Coordinates are passed in Y, X,
            ' height order.
            _Berechnung.PA = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, 0)
        Else
            _Berechnung.PA = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(0).Y, _Punkt_Lagen(0).X, _Punkt_Höhen(0).ci)
        End If
        If _Punkt_Höhen(1) Is Nothing Then
            _Berechnung.PE = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, 0)
        Else
            _Berechnung.PE = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(1).Y, _Punkt_Lagen(1).X, _Punkt_Höhen(1).ci)
        End If
        If _Punkt_Höhen(2) Is Nothing Then
            _Berechnung.PM = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, 0)
        Else
            _Berechnung.PM = New Global.NorbeTia.Formeln.Ortho(_Punkt_Lagen(2).Y, _Punkt_Lagen(2).X, _Punkt_Höhen(2).ci)
        End If

        'Parallelpunkt laden
        If _Neupunkte.Count > 0 AndAlso _Neupunkte(Position_aktuell).Parallelpunkt1_PNR <> "" Then
            _PP1 = Funktionen.Parallelpunkt_initialisieren(_Neupunkte(Position_aktuell).Parallelpunkt1_PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False)
        End If
        ' PP receives Nothing when no parallel point was loaded.
        _Berechnung.PP = _PP1

        'Beginn
        Dim Si, DI, DY As Double
        Dim StrA As Double = 0
        Dim Richtungswinkel_PA_PE As Double = 0
        Dim Strecke_PA_PM As Double = 0
        Dim Richtungswinkel_PA_PM As Double = 0
        Dim pEF As Double
        ' Gets the distance and bearing from the first point to the third, then the baseline
        ' distance and bearing from the first point to the second.
        Funktionen.Richtungswinkel(Strecke_PA_PM, Richtungswinkel_PA_PM, _Berechnung.PA, _Berechnung.PM, False)
        Funktionen.Richtungswinkel(StrA, Richtungswinkel_PA_PE, _Berechnung.PA, _Berechnung.PE, False)

        ' Math.Sin and Math.Cos take radians, so Richtungswinkel_PA_PM and Richtungswinkel_PA_PE
        ' must come back from Richtungswinkel in radians. The sine part lies across the PA→PE
        ' direction and the cosine part lies along it. With equal directions, DI is 0 and Si is
        ' Strecke_PA_PM / QStr.
        DI = Math.Sin(Richtungswinkel_PA_PM - Richtungswinkel_PA_PE) * Strecke_PA_PM / Global.NorbeTia.Formeln.Rechenparameter.QStr
        ' Si is the component along the baseline and DI the component across it, both divided by
        ' QStr.
        Si = Math.Cos(Richtungswinkel_PA_PM - Richtungswinkel_PA_PE) * Strecke_PA_PM / Global.NorbeTia.Formeln.Rechenparameter.QStr

        ' With a parallel point, the offset measured along the baseline replaces the typed Raute1
        ' value.
        If _Berechnung.PP IsNot Nothing Then
            'Mit Hilfe des Parallelpunktes Laufmaß um den Schnitt in GON ermitteln
            Funktionen.PktLinie(_Berechnung.PA, Richtungswinkel_PA_PE, _Berechnung.PP, DY, pEF)
            ' The value is written with three decimals and read back below, so the calculation
            ' uses the rounded figure. Example: 12.34567 becomes "12.346", and a1 is 12.346.
            txtRaute1.Value = DY.ToString("0.000")
        End If




        ' a1 and Radius come from the input fields, so whatever the fields hold at this moment
        ' drives Rechnen.
        _Berechnung.a1 = CDbl(txtRaute1.Value)
        _Berechnung.Radius = CDbl(txtRadius.Value)
        _Berechnung.Rechnen()

        ' DI is reduced by a1 after the calculation. Example: a cross component of 5.000 with a1
        ' of 2.000 shows 3.000 in lbDY.
        DI = DI - _Berechnung.a1
        'Matrix Ausgabe
        lbS_1_2.Value = StrA.ToString("0.000")
        lbDX.Value = Si.ToString("0.000")
        lbDY.Value = DI.ToString("0.000")

        'Schnittpunkt berechnen
        Dim SP As Global.NorbeTia.Formeln.Ortho = _Berechnung.ermittle_nächsten_Schnittpunkt()

        ' Y and X share one label, separated by three spaces, and the height goes to its own
        ' label.
        lbYX.Value = SP.Y.ToString("0.000") & "   " & SP.X.ToString("0.000")
        lbZ.Value = SP.Z.ToString("0.000")

        ' Clearing _PP1 makes the next run load the parallel point again from whichever entry is
        ' current then.
        _PP1 = Nothing

        _Berechnung_Läuft = False

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Prüfen, ob die Neupunktnummer bereits vorhanden ist
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Neupunktnummer_vorhanden_prüfen()

        Dim pBestandsPunkt As Punkt
        Dim Existiert_bereits As Boolean = False

        ' An empty field or "0" counts as no number, so the label turns black without a lookup.
        If txtPNR_N.Text <> "" AndAlso txtPNR_N.Text <> "0" Then
            pBestandsPunkt = Funktionen.Ermittle_Punkt_zu_PNR(txtPNR_N.Text, -1)
            Existiert_bereits = pBestandsPunkt IsNot Nothing
        End If

        If Existiert_bereits Then txtPNR_N.LabelForeColor = Color.Red Else txtPNR_N.LabelForeColor = Color.Black
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Einen Punkt zur Neupunktliste hinzufügen
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub Angezeigten_Neupunkt_in_Liste_aktualisieren(Optional ByVal alle_Punkte_Prüfen As Boolean = True, Optional ByVal Punktspeicher_updaten As Boolean = True)
        Dim pNeuer_Neupunkt As New Neupunkt
        pNeuer_Neupunkt.Punktcode = Punktcode_in_Combobox
        pNeuer_Neupunkt.PNR = txtPNR_N.Value
        ' A missing number is stored as "0", which the checks below treat the same as an empty
        ' number.
        If pNeuer_Neupunkt.PNR Is Nothing Then pNeuer_Neupunkt.PNR = "0"
        pNeuer_Neupunkt.Raute1 = txtRaute1.Value
        pNeuer_Neupunkt.Radius = txtRadius.Value
        pNeuer_Neupunkt.SY = txtSY.Value
        pNeuer_Neupunkt.ABM = txtABM.Value
        pNeuer_Neupunkt.OA = cmbOA.Value
        pNeuer_Neupunkt.OA_SelectedIndex = cmbOA.SelectedIndex
        pNeuer_Neupunkt.GST = txtGST.Value
        pNeuer_Neupunkt.DES = txtDES.Value
        pNeuer_Neupunkt.KST = txtKST.Value
        ' The coordinates come from the last calculation. If it returns Nothing, X, Y and Z keep
        ' their defaults.
        Dim pKoordinaten As Global.NorbeTia.Formeln.Ortho = _Berechnung.ermittle_nächsten_Schnittpunkt()
        If pKoordinaten IsNot Nothing Then
            pNeuer_Neupunkt.X = pKoordinaten.X
            pNeuer_Neupunkt.Y = pKoordinaten.Y
            pNeuer_Neupunkt.Z = pKoordinaten.Z
        End If
        ' The parallel point number and step ID have no input field, so they are carried over from
        ' the entry being replaced.
        pNeuer_Neupunkt.Parallelpunkt1_PNR = _Neupunkte.Item(Position_aktuell).Parallelpunkt1_PNR
        pNeuer_Neupunkt.Berechnungsschritt_ID = _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID
        ' A symbol code with a leading minus sets the height to 0 and drops the minus. Example:
        ' "-12" becomes "12", and "-" alone becomes empty.
        If pNeuer_Neupunkt.SY IsNot Nothing AndAlso pNeuer_Neupunkt.SY.StartsWith("-") Then
            pNeuer_Neupunkt.Z = 0
            If pNeuer_Neupunkt.SY.Length > 1 Then pNeuer_Neupunkt.SY = pNeuer_Neupunkt.SY.Substring(1) Else pNeuer_Neupunkt.SY = String.Empty
        End If

        ' The old entry is kept so the change checks below compare it with the new one.
        Dim pAlter_Neupunkt As Neupunkt = _Neupunkte.Item(Position_aktuell) 'Ise speichern --> wird weiter unten zur Prüfung benötigt, ob Lageänderungen vorgefallen sind
        _Neupunkte(Position_aktuell) = pNeuer_Neupunkt

        ' Checked with False here, and with True again for the check-point case.
        Dim wurde_geändert As Boolean = wurde_aktueller_Punkt_geändert(pAlter_Neupunkt, pNeuer_Neupunkt, False)

        If pNeuer_Neupunkt.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
            'beim Neubestimmung testen, ob eine Mittelung letztlich durchgeführt wurde
            Dim als_Mittelung_erkannt As Boolean = Funktionen.Mittelung_prüfen(pNeuer_Neupunkt.PNR, pNeuer_Neupunkt.Berechnungsschritt_ID, pNeuer_Neupunkt.Y, pNeuer_Neupunkt.X, pNeuer_Neupunkt.Z, If(_Bearbeiten_Modus OrElse wurde_geändert = False, False, True), False, False)

            ' Differences are computed only when no averaging was recognized and the entry
            ' changed, or when the caller turned off the full check.
            If Not als_Mittelung_erkannt AndAlso (wurde_geändert OrElse Not alle_Punkte_Prüfen) Then
                'Differenzen erst rechnen, wenn alle Punkte auch gesetzt sind
                If pNeuer_Neupunkt.PNR <> "" AndAlso pNeuer_Neupunkt.PNR <> "0" AndAlso pNeuer_Neupunkt.Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso _Bearbeiten_Modus = False AndAlso (pNeuer_Neupunkt.X <> 0 OrElse pNeuer_Neupunkt.Y <> 0 OrElse pNeuer_Neupunkt.Z <> 0) Then
                    Dim pPunkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(pNeuer_Neupunkt.PNR, -1)
                    If pPunkt IsNot Nothing Then
                        Dim pLage_ALTS As Lage = Nothing
                        Dim pHöhe_ALT As Höhe = Nothing
                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(pPunkt, pLage_ALTS, pHöhe_ALT, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, False, True, True)
                        ' With neither an old position nor an old height, nothing is reported.
                        If pLage_ALTS IsNot Nothing OrElse pHöhe_ALT IsNot Nothing Then
                            Dim Y_Differenz As Double = _Neupunkte.Item(Position_aktuell).X  'Y und X getauscht
                            If pLage_ALTS IsNot Nothing Then
                                Y_Differenz -= pLage_ALTS.X
                            End If
                            Dim X_Differenz As Double = _Neupunkte.Item(Position_aktuell).Y 'Y und X getauscht
                            If pLage_ALTS IsNot Nothing Then
                                X_Differenz -= pLage_ALTS.Y
                            End If
                            Dim Z_Differenz As Double = _Neupunkte.Item(Position_aktuell).Z

                            If pHöhe_ALT IsNot Nothing Then
                                Z_Differenz -= pHöhe_ALT.ci
                            End If

                            ' Without an old position only the height difference is kept, and both
                            ' position differences are set to 0.
                            If pLage_ALTS Is Nothing Then Y_Differenz = 0 : X_Differenz = 0
                            Y_Differenz *= -1  'Vorzeichen tauschen
                            X_Differenz *= -1  'Vorzeichen tauschen
                            ' After the sign change each difference is old minus new. Example: a
                            ' new value of 105.020 against an old value of 105.000 gives -0.020.
                            Z_Differenz *= -1  'Vorzeichen tauschen

                            Funktionen.Differenzen(_Neupunkte(Position_aktuell).PNR, X_Differenz, Y_Differenz, Z_Differenz, True)
                        End If
                    End If
                End If
            End If

        End If
        ' Check points are compared outside edit mode whenever the second change check reports a
        ' change.
        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt AndAlso _Bearbeiten_Modus = False AndAlso wurde_aktueller_Punkt_geändert(pAlter_Neupunkt, pNeuer_Neupunkt, True) Then
            'Nachträglich die berechneten Differenzen berechnen ohne Speicherung der KP-Lage in der DB- jedoch Speicherung der Werte im Berechnungsdatensatz
            Call Funktionen.Kontrollpunkt_Differenzen_prüfen(Me._Neupunkte.Item(Me.Position_aktuell).PNR, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST, pNeuer_Neupunkt.Y, pNeuer_Neupunkt.X, pNeuer_Neupunkt.Z, False)
        End If


        ' The point is saved only when updates are requested, the entry changed or the full check
        ' is off, and the number is real.
        If Punktspeicher_updaten Then
            If wurde_geändert OrElse Not alle_Punkte_Prüfen Then
                'Nur wenn sich eines der relevanten Werte ändert -- ohne weiter danach zu fragen (wird erst später, nachdem die Maske wieder geschlossen ist, generiert) 
                If pNeuer_Neupunkt.PNR <> "" AndAlso pNeuer_Neupunkt.PNR <> "0" Then
                    ' With alle_Punkte_Prüfen False, no transaction is started or committed here,
                    ' and the save runs without one.
                    If alle_Punkte_Prüfen Then Call Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                    Call Punkt_im_Punktspeicher_speichern(pNeuer_Neupunkt)
                    If alle_Punkte_Prüfen Then Call Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                End If
            End If
        End If
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   erstellt einen GEO-Int Punkt aus einem Neupunkt 
    ''' </summary>
    ''' <param name="NP">Beliebiger Neupunkt</param>
    ''' <returns>Punktobjekt (kann neu oder mit Fehler sein)</returns>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Function Neupunkt_zu_GeoIntPunkt(ByVal NP As Neupunkt) As Punkt
        'Nachstehenden Programmcode nicht in die Funktion Punkt_im_Punktspeicher_speichern einbauen.
        'Grund: Bei Berechungsprogrammen hat der Anwender die Möglichkeit jeder Zeit verschiedene Höhen für einen Neupunkt zu setzen.
        If NP.SY IsNot Nothing AndAlso NP.SY.StartsWith("-") Then
            ' This applies the same minus rule to NP itself, so the entry passed in is changed as
            ' well.
            NP.Z = 0
            If NP.SY.Length > 1 Then NP.SY = NP.SY.Substring(1) Else NP.SY = String.Empty
        End If

        'Berechungs - Punktkoordinaten 
        Dim pPunkt_temp As New Punkt

        pPunkt_temp.Punktnummer = NP.PNR
        pPunkt_temp.Symbolcode = NP.SY

        'Metainformationen eintragen
        pPunkt_temp.ALKIS_Abmarkung = NP.ABM
        ' Status values come from the global parameters, not from the entry.
        pPunkt_temp.Lagen(0).Lagestatus = Globale_Objekte.Parameter.LST
        pPunkt_temp.Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
        pPunkt_temp.Lagen(0).ALKIS_Description = NP.DES
        pPunkt_temp.Lagen(0).ALKIS_Koordinatenstatus = NP.KST

        'Lageneuübernahme
        pPunkt_temp.Lagen(0).X = NP.X
        pPunkt_temp.Lagen(0).Y = NP.Y
        ' The position records the step ID that created it, and so does the height below.
        pPunkt_temp.Lagen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID

        'Allfällig: Höheneinfügung --> Neupunkte entstehen ohne Höhen, können aber im Zuge der Berechnung welche bekommen, deshalb diese Abfrage
        If pPunkt_temp.Höhen.Count = 0 AndAlso NP.Z <> 0 Then pPunkt_temp.Höhen.Add(New Höhe)
        ' Any height present at this point, whether it was just added or already existed, takes
        ' the entry's Z and the global status.
        If pPunkt_temp.Höhen.Count > 0 Then
            pPunkt_temp.Höhen(0).ci = NP.Z
            pPunkt_temp.Höhen(0).Höhenstatus = Globale_Objekte.Parameter.HST
            pPunkt_temp.Höhen(0).entstanden_bei_BerechnungsschrittID = NP.Berechnungsschritt_ID
        End If

        'Objektart eintragen
        'oa nach oa_selectedindex ermitteln
        pPunkt_temp.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

        'vorhandener Punkt suchen (auch bei Mittelungen soll Lage und Höhe berücksichtigt werden).
        Dim pVorhandener_Punkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(NP.PNR, -1)
        'Lage eintragen: entweder vorhandene oder neuzugehörige (dies holt auch neu hinzugefügte)
        Funktionen.Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(pVorhandener_Punkt, pPunkt_temp, Globale_Objekte.Parameter.LST, Globale_Objekte.Parameter.HST)

        ' An empty accuracy level or "0" after the merge means none was set, and a default is
        ' derived from the positions of the up to three loaded input points.
        If pPunkt_temp.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse pPunkt_temp.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
            'Default-GST ermitteln, wenn der Punkt ein neuer Punkt ist
            Dim pInProblemBeteiligtePunkte As New List(Of Lage)
            If _Punkt_Lagen(0) IsNot Nothing Then pInProblemBeteiligtePunkte.Add(_Punkt_Lagen(0))
            If _Punkt_Lagen(1) IsNot Nothing Then pInProblemBeteiligtePunkte.Add(_Punkt_Lagen(1))
            If _Punkt_Lagen(2) IsNot Nothing Then pInProblemBeteiligtePunkte.Add(_Punkt_Lagen(2))

            pPunkt_temp.Lagen(0).ALKIS_Genauigkeitsstufe = CStr(Funktionen.Ermittle_Default_GST(pInProblemBeteiligtePunkte))
        End If

        Return pPunkt_temp
    End Function
#End Region

#Region "mittlere Symbolleiste" '-----------------------------------------------------------------------------
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Zum vorherigen Neupunkt wechseln
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub cmdLinksNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLinksNeu.Click
        ' The first entry has no previous one.
        If Position_aktuell <= 0 Then Exit Sub

        Angezeigten_Neupunkt_in_Liste_aktualisieren()

        Position_aktuell -= 1
        Aktuellen_Neupunkt_anzeigen()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Zum nachfolgenden Neupunkt wechseln
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub cmdRechtsNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRechtsNeu.Click
        ' The last entry has no next one.
        If Position_aktuell >= _Neupunkte.Count - 1 Then Exit Sub

        Angezeigten_Neupunkt_in_Liste_aktualisieren()

        Position_aktuell += 1
        Aktuellen_Neupunkt_anzeigen()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' aktuellen Neupunkt in die Liste einfügen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub cmdHinzu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdHinzu.Click
        ' In demo mode, adding stops once the list holds the maximum number of entries.
        If Globale_Objekte.Demomodus AndAlso _Neupunkte.Count >= Globale_Objekte.Demomodus_Berechnungspunkte_maximal Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Globale_Objekte.Demomodus_Berechnungspunkte_maximal & " Punkten je Berechnung in der Demoversion wurde erreicht!", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            Exit Sub
        End If

        'Aktuellen Punkt in der Liste updaten
        Aktualisiere_Detailview_Werte(True)
        ' Nothing, an empty number or "0" blocks adding, and focus goes to the number field.
        If txtPNR_N.Value Is Nothing OrElse txtPNR_N.Value.ToString.Trim = "0" OrElse txtPNR_N.Value.ToString.Trim = "" Then
            Beep()
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte erst eine Punktnummer für diesen Neupunkt eingeben.", MessageBoxButtons.OK, CType(64, MessageBoxDefaultButton), MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            txtPNR_N.SetFocus()
            Exit Sub
        End If
        Angezeigten_Neupunkt_in_Liste_aktualisieren()

        If _Bearbeiten_Modus Then
            Dim Antwort As MsgBoxResult = Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Neuen Punkt anhängen?", MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            ' Cancelling jumps to the last entry instead of appending.
            If Antwort <> MsgBoxResult.Ok Then
                Position_aktuell = _Neupunkte.Count - 1 'zum letzten Neupunkt wechseln
                Aktuellen_Neupunkt_anzeigen()
                cmdHinzu.Focus()
                Exit Sub
            End If
        End If

        'Neue Punkt anhängen
        Dim pNeuPunkt As New Neupunkt
        ' The new entry is empty. Showing it fills the fields with its defaults, and focus moves
        ' to Raute1.
        _Neupunkte.Add(pNeuPunkt)
        Position_aktuell = _Neupunkte.Count - 1 'zum neuen Punkt wechseln
        Aktuellen_Neupunkt_anzeigen()
        txtRaute1.SetFocus()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Neupunkt löschen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub cmdLöschen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLöschen.Click
        ' The confirmation receives the entry's number and step ID, and a False answer leaves the
        ' list unchanged.
        If Funktionen.Berechnung_Punkt_löschen_Abfrage(_Neupunkte.Item(Position_aktuell).PNR, _Neupunkte.Item(Position_aktuell).Berechnungsschritt_ID) = False Then Exit Sub
        _Neupunkte.RemoveAt(Position_aktuell)

        ' Moves to the previous entry, clamped at 0. Example: deleting index 0 of three entries
        ' shows the former index 1.
        Position_aktuell -= 1
        If Position_aktuell < 0 Then Position_aktuell = 0
        ' The list is never left empty, so indexing by Position_aktuell stays valid after the last
        ' entry is deleted.
        If _Neupunkte.Count = 0 Then
            _Neupunkte.Add(New Neupunkt)
            Position_aktuell = 0
            txtRaute1.SetFocus()
        End If
        Aktuellen_Neupunkt_anzeigen()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' SeitePuntkeingabe abfragen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        _Wechsle_zu_Neupunkt_Button_geklickt = True
        DetailView1.SelectedItem = txtRaute1
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Bei Änderung von Raute oder Radius neu berechnen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' 
    Private Sub txtRaute1_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtRaute1.Changed, txtRadius.Changed
        If _Neupunkt_Anzeige_wird_aufgebaut Then Exit Sub
        'wirklich berechnen
        Berechnen()
        ' A Raute1 typed by hand drops the link to the parallel point, so the next Berechnen does
        ' not overwrite the typed value. Changing the radius keeps the link.
        If sender Is txtRaute1 Then _Neupunkte(Position_aktuell).Parallelpunkt1_PNR = ""
    End Sub
#End Region

#Region "Untere Symbolleiste"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Neupunktnummer prüfen und korrigieren
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus
        If _Verarbeite_Tastendruck = False Then 'beim lostfocus nachfolgende Tätigkeiten ausführen
            ' Only remembered on this path, so a key press does not change the last selected
            ' control.
            _Zuletzt_Selektiertes_Control = txtPNR_N
            Funktionen.Punktnummerneingabe_prüfen_und_korrigieren(txtPNR_N)
            Neupunktnummer_vorhanden_prüfen()
        End If

    End Sub
#End Region

End Class
