' Saves and edits a circular-arc calculation. The code checks that the new point-number range is
' free, validates the three defining points and the start number, and on OK writes the calculated
' intermediate points and their calculation records inside one database transaction. cmdOK_Click
' calls Berechnen to refresh _Berechnung, then walks its Zwischenpunkte, numbering them upward
' from the start number, finding or creating a point for each, and recording an Ausgangswerte step
' and one Neupunkte step under a Berechnung. Initialisiere_Berechnung switches the form into edit
' mode and refills its fields from the steps of a stored Berechnung; in that mode the OK path
' rewrites the steps but leaves point records and difference checks alone. The methods share state
' such as _Bearbeiten_Modus, _Punkt, _Default_LST, _Default_HST and _Berechnungschritt_Neupunkte.
Partial Public Class frmBogenberechnung
    Inherits MideVo_Controls.Form

    '2023-10-12
    '1. Aktuelle Berechnung/Punktwerte aufzeichnen und speichern



    Private Sub Neupunktnummer_vorhanden_prüfen()


        ' The start number's label turns red when any number in the range is already taken, and
        ' black otherwise, including when no start number is set.
        Dim blnBereits_vorhanden As Boolean = False
        If txtPNR_N.Value IsNot Nothing Then

            'Neupunktbereich aufgefrischt: bitte vorhandene PNR checken!

            Dim Anzahl_Bogenpunkte As Integer = txtAnzahlBogenpunkte.Value
            ' The point is swapped for a comma before parsing and back after adding. Under a
            ' culture with a comma decimal separator, a start of "100.5" therefore yields numbers
            ' such as "101.5" and "102.5".
            Dim Startpunktnummer As Decimal = Convert.ToDecimal(CStr(txtPNR_N.Value).Replace(".", ","))

            ' The loop runs from 0 to the count inclusive, so Anzahl+1 numbers are tested: start
            ' 100 with 3 arc points tests 100, 101, 102 and 103. The first number found ends the
            ' search.
            For Nummer As Integer = 0 To Anzahl_Bogenpunkte
                If GEO_mobile.Funktionen.ist_PNR_vorhanden((Startpunktnummer + Nummer).ToString.Replace(",", ".")) Then
                    blnBereits_vorhanden = True
                    Exit For
                End If
            Next

        End If

        If blnBereits_vorhanden Then
            txtPNR_N.LabelForeColor = Color.Red
        Else
            txtPNR_N.LabelForeColor = Color.Black
        End If

    End Sub


    ''' <summary>
    ''' Setting DialogResult on a modally shown form closes it and returns Cancel to the caller;
    ''' nothing is saved.
    ''' </summary>
    Private Sub cmdAbbrechen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAbbrechen.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' All input checks come before the transaction opens. A missing defining point, or an empty or
    ''' "0" start number, shows a message, moves the detail view to that field and returns.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click


        If _Punkt(0) Is Nothing Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte den 1. Punkt eingeben bzw. überprüfen.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
            DetailView1.SelectedItem = txtPNR_1
            txtPNR_1.SetFocus()
            Exit Sub
        End If

        If _Punkt(1) Is Nothing Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte den 2. Punkt eingeben bzw. überprüfen.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
            DetailView1.SelectedItem = txtPNR_2
            txtPNR_2.SetFocus()
            Exit Sub
        End If

        If _Punkt(2) Is Nothing Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte den 3. Punkt eingeben bzw. überprüfen.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
            DetailView1.SelectedItem = txtPNR_3
            txtPNR_3.SetFocus()
            Exit Sub
        End If

        ' "0" counts as empty, because the new point numbers are counted upward from this value.
        If txtPNR_N.Text.Trim = "" OrElse txtPNR_N.Text.Trim = "0" Then
            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Bitte eine Startpunktnummer für den 'ab PNR'-Bereich eingeben.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxIcon.None, -1)
            DetailView1.SelectedItem = txtPNR_N
            txtPNR_N.SetFocus()
            Exit Sub
        End If

        ' The form stays disabled until the commit or rollback further down, so no second click can
        ' start another save.
        Me.Enabled = False

        Funktionen.Cursor_Waitcursor()

        Dim fehler As Boolean = False
        Try
            ' Everything from here to the commit or rollback below runs in one transaction,
            ' including the handling of the defining points.
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

            ' This reset makes the first intermediate point's averaging check run against step ID
            ' 0, and a fresh Neupunkte step gets created during this save.
            _Berechnungschritt_Neupunkte = Nothing

            ' Defining points with a negative ID are handed to Punkt_Global_aktualisieren with
            ' True before the calculation refers to them by number.
            If _Punkt(0).ID < 0 Then
                GEO_mobile.Funktionen.Punkt_Global_aktualisieren(_Punkt(0), True, False, -1)
            End If
            If _Punkt(1).ID < 0 Then
                GEO_mobile.Funktionen.Punkt_Global_aktualisieren(_Punkt(1), True, False, -1)
            End If
            If _Punkt(2).ID < 0 Then
                GEO_mobile.Funktionen.Punkt_Global_aktualisieren(_Punkt(2), True, False, -1)
            End If

            ' _Berechnung is recomputed from the current inputs, so the saved points match what
            ' the fields hold when OK is pressed.
            Berechnen()

            'Spinner initialisieren!

            _myctrlBitteWarten.Starten(Me, _Berechnung.Zwischenpunkte.Length - 1, "", "Speichern...", False, False)

            ' An empty or "0" accuracy level is replaced by a default derived from whichever of
            ' the three positions are present.
            If txtGST.Value Is Nothing OrElse txtGST.Value = "0" Then
                '2.2 Wenn keine GST eingegeben wurde: Default ermitteln über die vorhandenen 3 Punkte!
                Dim allePunkte As New List(Of Lage)

                If _Punkt_Lagen(0) IsNot Nothing Then allePunkte.Add(_Punkt_Lagen(0))
                If _Punkt_Lagen(1) IsNot Nothing Then allePunkte.Add(_Punkt_Lagen(1))
                If _Punkt_Lagen(2) IsNot Nothing Then allePunkte.Add(_Punkt_Lagen(2))
                txtGST.Value = GEO_mobile.Funktionen.Ermittle_Default_GST(allePunkte)
            End If

            Dim StartInt As String = txtPNR_N.Value
            ' Zähler counts saved points, not loop positions. It only grows past the Continue For
            ' that skips null entries, so numbers stay gapless: with start "500" and entries [p,
            ' Nothing, p], the points get 500 and 501.
            Dim Zähler As Integer = 0

            If _Berechnung.Zwischenpunkte.Length > 0 Then

                Dim mySQLBerechnung As Berechnung = Nothing

                ' In new mode, a Berechnung record is created only when MeßstapelIndex is above 0.
                ' Otherwise mySQLBerechnung stays Nothing, no steps are written, and the points
                ' are still saved.
                If Not _Bearbeiten_Modus Then

                    'Keine Berechnung zuvor ausgewählt: Hintergrundberechnung "aufs Skelett" neu berechnen!
                    If MeßstapelIndex > 0 Then
                        mySQLBerechnung = New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.Kreisbogenberechnung)

                        mySQLBerechnung.Speichern()

                        ' An ID of -1 or below after Speichern means the record was not stored.
                        ' The user is told, the reference is dropped so no steps are attached, and
                        ' the point loop still runs.
                        If mySQLBerechnung.ID <= -1 Then
                            Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Berechnungen konnten nicht gespeichert werden!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxIcon.None, -1)
                            mySQLBerechnung = Nothing
                        Else
                            _Gespeicherte_Berechnungen_IDs.Add(mySQLBerechnung.ID)
                        End If

                    End If

                Else
                    'Bearbeiten-Modus, die Berechnung steht sowieso zurückschreibbar in der Datenbank

                    Globale_Objekte.SQL_Datenbankzugriff.deleteBerechnungsschritte(_Berechnung_zum_Bearbeiten.ID)
                    ' Edit mode deletes the stored steps of the calculation and reuses its record,
                    ' so the Ausgangswerte and Neupunkte steps below are written anew instead of
                    ' being added beside the old ones.
                    mySQLBerechnung = _Berechnung_zum_Bearbeiten
                    'Bestehende Zwischenpunkteberechnung löschen
                    'man startet mit leeren Zwischenpunkte-Tabellen (nur hier im Fall der Kreisbogenberechnung)

                End If

                ' The Ausgangswerte step keeps the three defining point numbers plus each number
                ' field's Tag as its old-point flag; Initialisiere_Berechnung reads these back.
                If mySQLBerechnung IsNot Nothing Then

                    'Ausgangswerte-Berechnungsschritt aufrufen...

                    Dim myAusgangswerteSchritt As New Berechnungsschritt(mySQLBerechnung.ID, Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, _Punkt(0).Punktnummer)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, txtPNR_1.Tag)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2, _Punkt(1).Punktnummer)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt, txtPNR_2.Tag)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3, _Punkt(2).Punktnummer)
                    myAusgangswerteSchritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt, txtPNR_3.Tag)
                    myAusgangswerteSchritt.Speichern(Nothing)

                End If


                ' This flag keeps the Neupunkte step to one per save, created with the first
                ' non-null intermediate point.
                Dim blnNeupunkteBerechnungsschritt_angelegt As Boolean = False

                For i As Integer = 0 To _Berechnung.Zwischenpunkte.Length - 1

                    ' A null entry is skipped without using up a point number.
                    If _Berechnung.Zwischenpunkte(i) Is Nothing Then
                        Continue For
                    End If

                    ' This uses the same comma round trip as Neupunktnummer_vorhanden_prüfen. The
                    ' number is rebuilt from StartInt plus Zähler each time rather than
                    ' incremented as text.
                    Dim aktPunktnummer As String = (Convert.ToDecimal(StartInt.Replace(".", ",")) + Zähler).ToString.Replace(",", ".")

                    '2. Punktstamm ermitteln
                    '2.1. Punkt über Punktnummer ermitteln
                    Dim aktLage_Neu As Lage = Nothing
                    Dim aktLage_Alt As Lage = Nothing

                    Dim aktHöhe_Neu As Höhe = Nothing
                    Dim aktHöhe_Alt As Höhe = Nothing

                    ' When no point exists for the number, a new Punkt is built and its Lagen(0)
                    ' becomes the new position. A height is only added when the computed Z is
                    ' nonzero, so a Z of 0 leaves the point without a written height.
                    Dim PunktSQL As Punkt = GEO_mobile.Funktionen.Ermittle_Punkt_zu_PNR(aktPunktnummer, -1)
                    If PunktSQL Is Nothing Then
                        'Punkt (0/0/0) mit der entsprechenden Punktnummer anlegen
                        PunktSQL = New Punkt
                        aktLage_Neu = PunktSQL.Lagen(0)
                        If _Berechnung.Zwischenpunkte(i).Z <> 0 Then
                            aktHöhe_Neu = New Höhe
                            PunktSQL.Höhen.Add(aktHöhe_Neu)
                        End If

                    Else
                        '2.1.1. Lage im Punktstamm ermitteln
                        If PunktSQL.Lagen.Count > 0 Then
                            ' For an existing point, only positions with the default Lagestatus
                            ' count. Each is sorted into old or new, and the scan ends once one of
                            ' each is found; until then, a later match of the same kind replaces
                            ' an earlier one.
                            For iLage As Integer = 0 To PunktSQL.Lagen.Count - 1
                                If PunktSQL.Lagen(iLage).Lagestatus = _Default_LST Then
                                    '2.1.1.1. Wenn eine Lage mit dem Default-Lagestatus vorhanden ist...
                                    '	...Daten überschreiben!
                                    If PunktSQL.Lagen(iLage).ist_Alt_Lage Then
                                        aktLage_Alt = PunktSQL.Lagen(iLage)
                                    Else
                                        aktLage_Neu = PunktSQL.Lagen(iLage)
                                    End If

                                    If aktLage_Alt IsNot Nothing AndAlso aktLage_Neu IsNot Nothing Then Exit For

                                End If
                            Next
                        End If

                        ' When no new-style position with the default status exists, a fresh Lage
                        ' is appended. An old position with that status is kept and later serves
                        ' as the base for differences.
                        If aktLage_Neu Is Nothing Then
                            'Standardlagestatus
                            aktLage_Neu = New Lage
                            PunktSQL.Lagen.Add(aktLage_Neu)
                        End If

                        '2.1.2. Höhe überprüfen, wenn vorhanden!
                        If _Berechnung.Zwischenpunkte(i).Z <> 0 Then
                            ' Heights follow the same old/new split by _Default_HST, but only when
                            ' Z is nonzero. With Z = 0, both height references stay Nothing, so no
                            ' height is written and no Z difference is taken.
                            If PunktSQL.Höhen.Count > 0 Then

                                '2.1.2.1. Wenn eine Höhe mit dem Default-Höhenstatus vorhanden ist...
                                '	...Daten überschreiben!
                                For iHöhe As Integer = 0 To PunktSQL.Höhen.Count - 1
                                    If PunktSQL.Höhen(iHöhe).Höhenstatus = _Default_HST Then


                                        If PunktSQL.Höhen(iHöhe).ist_Alt_Höhe Then
                                            aktHöhe_Alt = PunktSQL.Höhen(iHöhe)
                                        Else
                                            aktHöhe_Neu = PunktSQL.Höhen(iHöhe)
                                        End If

                                        If aktHöhe_Alt IsNot Nothing AndAlso aktHöhe_Neu IsNot Nothing Then Exit For

                                    End If
                                Next
                            End If


                            If aktHöhe_Neu Is Nothing Then
                                'Standardhöhenstatus
                                aktHöhe_Neu = New Höhe
                                PunktSQL.Höhen.Add(aktHöhe_Neu)
                            End If
                        End If

                    End If

                    ' Averaging is checked only for Neubestimmung points. Until the Neupunkte step
                    ' exists (the first point), step ID 0 is passed; afterwards the step's ID is
                    ' passed, and Not _Bearbeiten_Modus goes along as a flag.
                    If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then

                        Dim blnGemittelt As Boolean

                        If _Berechnungschritt_Neupunkte IsNot Nothing Then
                            blnGemittelt = Funktionen.Mittelung_prüfen(aktPunktnummer, _Berechnungschritt_Neupunkte.ID, _Berechnung.Zwischenpunkte(i).Y, _Berechnung.Zwischenpunkte(i).X, _Berechnung.Zwischenpunkte(i).Z, Not _Bearbeiten_Modus, False, False)
                        Else
                            blnGemittelt = Funktionen.Mittelung_prüfen(aktPunktnummer, 0, _Berechnung.Zwischenpunkte(i).Y, _Berechnung.Zwischenpunkte(i).X, _Berechnung.Zwischenpunkte(i).Z, Not _Bearbeiten_Modus, False, False)
                        End If


                        ' Differences are only considered when Mittelung_prüfen returned False and
                        ' the number is neither empty nor "0".
                        If Not blnGemittelt AndAlso aktPunktnummer <> "" AndAlso aktPunktnummer <> "0" Then
                            'Berechne Diffs!
                            If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso Not _Bearbeiten_Modus Then

                                ' An all-zero coordinate triple is skipped, and there must be an
                                ' old position or an old height to compare against.
                                If _Berechnung.Zwischenpunkte(i).X <> 0 OrElse _Berechnung.Zwischenpunkte(i).Y <> 0 OrElse _Berechnung.Zwischenpunkte(i).Z <> 0 Then
                                    If aktLage_Alt IsNot Nothing OrElse aktHöhe_Alt IsNot Nothing Then

                                        ' Each difference stays 0 when its old value is missing.
                                        ' The signs are flipped below, so old minus new is passed:
                                        ' a new X of 100.03 against an old X of 100.00 gives 0.03,
                                        ' passed as -0.03.
                                        Dim myDiffX As Double = 0
                                        If aktLage_Alt IsNot Nothing Then myDiffX = _Berechnung.Zwischenpunkte(i).X - aktLage_Alt.X
                                        Dim myDiffY As Double = 0
                                        If aktLage_Alt IsNot Nothing Then myDiffY = _Berechnung.Zwischenpunkte(i).Y - aktLage_Alt.Y
                                        Dim myDiffZ As Double = 0
                                        If aktHöhe_Alt IsNot Nothing Then myDiffZ = _Berechnung.Zwischenpunkte(i).Z - aktHöhe_Alt.ci

                                        myDiffX *= -1
                                        myDiffY *= -1
                                        myDiffZ *= -1

                                        ' The arguments go in Y, X, Z order, the same Y-before-X
                                        ' order used in the other Funktionen calls here.
                                        Funktionen.Differenzen(aktPunktnummer, myDiffY, myDiffX, myDiffZ, True)

                                    End If
                                End If

                            End If

                            '5. Wenn ein Kontrollpunkt: Differenzenberechnung durchführen!
                        End If
                    End If


                    ' A Kontrollpunkt is compared with the stored point under the default
                    ' statuses; this is skipped in edit mode.
                    If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt AndAlso Not _Bearbeiten_Modus Then


                        Funktionen.Kontrollpunkt_Differenzen_prüfen(aktPunktnummer, _Default_LST, _Default_HST, _Berechnung.Zwischenpunkte(i).Y, _Berechnung.Zwischenpunkte(i).X, _Berechnung.Zwischenpunkte(i).Z, False)


                    End If

                    ' The step is created on the first point that reaches here with a valid
                    ' Berechnung. Its PNR1 and X/Y/Z are those of that first point, together with
                    ' the form's attribute fields, and later points only refer to its ID.
                    If mySQLBerechnung IsNot Nothing AndAlso mySQLBerechnung.ID > -1 AndAlso Not blnNeupunkteBerechnungsschritt_angelegt Then

                        _Berechnungschritt_Neupunkte = New Berechnungsschritt(mySQLBerechnung.ID, Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung)

                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, Now)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, Punktcode_in_Combobox)

                        '2023-09-27
                        '1. Berechnungsprotokollierung
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, aktPunktnummer)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Anzahl_Bogenpunkte, txtAnzahlBogenpunkte.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bogenlänge, txtBogenlänge.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, txtABM.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex))
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, txtSY.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, txtDES.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, txtGST.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, txtKST.Value)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus, _Default_LST)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, _Berechnung.Zwischenpunkte(i).X)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, _Berechnung.Zwischenpunkte(i).Y)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.HST_Höhenstatus, _Default_HST)
                        _Berechnungschritt_Neupunkte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, _Berechnung.Zwischenpunkte(i).Z)

                        ' The step is saved here, before the position below reads
                        ' _Berechnungschritt_Neupunkte.ID, so even the first point carries that ID
                        ' as its origin.
                        _Berechnungschritt_Neupunkte.Speichern(Nothing)

                        blnNeupunkteBerechnungsschritt_angelegt = True

                    End If

                    ' In edit mode, the point records are not changed; only the calculation steps
                    ' were rewritten.
                    If Not _Bearbeiten_Modus Then
                        'Wenn nicht 'ändern' wird, die Punktnummer und ALKIS-Koordinaten überschreiben! 
                        PunktSQL.Punktnummer = aktPunktnummer
                        PunktSQL.Symbolcode = txtSY.Value
                        PunktSQL.ALKIS_Abmarkung = txtABM.Value
                        PunktSQL.ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(cmbOA.SelectedIndex)

                        ' The position receives the default Lagestatus, so a newly appended Lage
                        ' is found by the default-status search on a later save of the same
                        ' number.
                        aktLage_Neu.Lagestatus = _Default_LST
                        aktLage_Neu.ALKIS_Genauigkeitsstufe = txtGST.Value
                        aktLage_Neu.ALKIS_Description = txtDES.Value
                        aktLage_Neu.ALKIS_Koordinatenstatus = txtKST.Value

                        aktLage_Neu.X = _Berechnung.Zwischenpunkte(i).X
                        aktLage_Neu.Y = _Berechnung.Zwischenpunkte(i).Y

                        ' Without a Neupunkte step (no Berechnung record), the origin step ID is
                        ' 0.
                        If _Berechnungschritt_Neupunkte IsNot Nothing Then
                            aktLage_Neu.entstanden_bei_BerechnungsschrittID = _Berechnungschritt_Neupunkte.ID
                        Else
                            aktLage_Neu.entstanden_bei_BerechnungsschrittID = 0
                        End If

                        ' aktHöhe_Neu is set only when Z was nonzero, so a Z of 0 leaves the
                        ' heights as they were.
                        If aktHöhe_Neu IsNot Nothing Then
                            aktHöhe_Neu.Höhenstatus = _Default_HST
                            aktHöhe_Neu.ci = _Berechnung.Zwischenpunkte(i).Z

                            If _Berechnungschritt_Neupunkte IsNot Nothing Then
                                aktHöhe_Neu.entstanden_bei_BerechnungsschrittID = _Berechnungschritt_Neupunkte.ID
                            Else
                                aktHöhe_Neu.entstanden_bei_BerechnungsschrittID = 0
                            End If
                        End If

                        ' Only Neubestimmung points are written. The second argument is True when
                        ' the point has no stored ID yet (0 or below); for other point codes, the
                        ' values set on PunktSQL above are not passed on here.
                        If Punktcode_in_Combobox = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                            Funktionen.Punkt_Global_aktualisieren(PunktSQL, PunktSQL.ID <= 0, False, -1)
                        End If

                    End If

                    Zähler += 1

                    ' The progress bar moves once per saved point; skipped null entries do not
                    ' move it.
                    _myctrlBitteWarten.PerformStep(1)

                Next

            End If
        Catch ex As Exception
            ' Any exception while saving is reported and marks the save failed; it is then rolled
            ' back.
            fehler = True
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der Bogenpunkte!")
        End Try

        ' The commit comes after every point and step has been written, so a calculation is saved
        ' together with its points. A failed save keeps none of them and leaves the form open.
        If Not fehler Then
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        Else
            Globale_Objekte.SQL_Datenbankzugriff.Transaction_Rollback()
        End If

        ' The spinner is stopped and the cursor restored whether the save went through or not.
        _myctrlBitteWarten.Stoppen()

        Funktionen.Cursor_Default()
        Me.Enabled = True

        ' The dialog result is only set while the form is still shown, and only after a save that
        ' went through.
        If Me.Visible AndAlso Not fehler Then Me.DialogResult = Windows.Forms.DialogResult.OK


    End Sub

    ''' <summary>
    ''' _Wechsle_zu_Neupunkt_Button_geklickt is set before the selection moves to the arc point
    ''' count field.
    ''' </summary>
    Private Sub cmdSeiteWechseln_Clicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles cmdSeiteWechseln.Clicked
        _Wechsle_zu_Neupunkt_Button_geklickt = True
        DetailView1.SelectedItem = txtAnzahlBogenpunkte
    End Sub

    ''' <summary>
    ''' Each edit of the start number rechecks the whole range, so the label colour follows the
    ''' input.
    ''' </summary>
    Private Sub txtPNR_N_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.Changed
        Neupunktnummer_vorhanden_prüfen()
    End Sub


    ''' <summary>
    ''' Both the arc point count and the arc length feed the calculation, so a change to either
    ''' recomputes it immediately.
    ''' </summary>
    Private Sub txtRaute1_Changed(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtAnzahlBogenpunkte.Changed, txtBogenlänge.Changed
        Berechnen()
    End Sub
    Private Sub txtPNR_N_LostFocus(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles txtPNR_N.LostFocus

        ' While a key press is being processed, the lost-focus work is skipped.
        If _Verarbeite_Tastendruck Then Exit Sub

        ' The field is recorded as the last selected control before the range check.
        _Zuletzt_Selektiertes_Control = txtPNR_N

        Neupunktnummer_vorhanden_prüfen()

    End Sub


    Public Sub Initialisiere_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung, ByVal Default_LST As String, ByVal Default_HST As String, ByVal Default_optionale_LSTs As List(Of String))

        Funktionen.Cursor_Waitcursor()

        _Bearbeiten_Modus = True

        _Berechnung_zum_Bearbeiten = Berechnung_zum_Bearbeiten

        ' The different background image marks correction mode.
        DetailView1.BackgroundImage = Image_Korrekturmodus

        Funktionen.Combobox_optionale_Punktcodes_ergänzen(cmbNeupunktArt, Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung, 1)
        ' Leeren runs before the default statuses and stored values are filled in.
        Me.Leeren(True, 0)

        _Default_LST = Default_LST
        _Default_HST = Default_HST

        Dim myBerechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        Dim ausgewählten_Berechnungsschritt_ausgegeben As Boolean = False
        ' Steps are handled in the order getBerechnungsschritte returns them. Every Ausgangswerte
        ' step is applied, with later ones overwriting earlier ones, while only the first
        ' Kreisbogenberechnung step fills the new-point fields.
        If myBerechnungsschritte.Count > 0 Then

            For i As Integer = 0 To myBerechnungsschritte.Count - 1
                If myBerechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte Then
                    '1.1.1.1. Ausgangswerte eintragen
                    txtPNR_1.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    txtPNR_1.Tag = myBerechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)
                    'Option-Script auslösen!
                    txtPNR_1.OnLostFocus(txtPNR_1, New Resco.Controls.DetailView.ItemEventArgs)
                    ' Each number is written, its old-point flag goes into Tag, and the lost-focus
                    ' handler runs to resolve the point as if the user had left the field. The
                    ' number is then written again, so the stored value is what stays in the
                    ' field.
                    txtPNR_1.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)


                    txtPNR_2.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                    txtPNR_2.Tag = myBerechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR2_istAltpunkt)
                    txtPNR_2.OnLostFocus(txtPNR_2, New Resco.Controls.DetailView.ItemEventArgs)
                    txtPNR_2.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)


                    txtPNR_3.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)
                    txtPNR_3.Tag = myBerechnungsschritte(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR3_istAltpunkt)
                    txtPNR_3.OnLostFocus(txtPNR_3, New Resco.Controls.DetailView.ItemEventArgs)
                    txtPNR_3.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR3)
                ElseIf myBerechnungsschritte(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung AndAlso Not ausgewählten_Berechnungsschritt_ausgegeben Then

                    'Der 1. Berechnungsschritt des Typs Neupunkte!
                    Punktcode_in_Combobox = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)
                    ' This step's PNR1 is the first saved point, so it becomes the start number
                    ' again.
                    txtPNR_N.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                    txtAnzahlBogenpunkte.Value = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Anzahl_Bogenpunkte)

                    'Reset-Wert initialisieren!
                    _Letzte_Anzahl = 0

                    Dim strStringwert_NP1, strStringwert_NP2, strStringwert_NP3, strStringwert_NP4, strStringwert_NP5 As String

                    strStringwert_NP1 = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                    strStringwert_NP2 = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                    strStringwert_NP3 = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    strStringwert_NP4 = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                    strStringwert_NP5 = myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    ' Empty stored strings become Nothing, so the fields show no value.
                    txtABM.Value = If(strStringwert_NP1 = "", Nothing, strStringwert_NP1)
                    txtDES.Value = If(strStringwert_NP2 = "", Nothing, strStringwert_NP2)
                    txtGST.Value = If(strStringwert_NP3 = "", Nothing, strStringwert_NP3)
                    txtKST.Value = If(strStringwert_NP4 = "", Nothing, strStringwert_NP4)
                    txtSY.Value = If(strStringwert_NP5 = "", Nothing, strStringwert_NP5)

                    ' The stored object type is mapped back to a combobox index, the reverse of
                    ' the mapping used when saving.
                    cmbOA.SelectedIndex = Global.NorbeTia.Basis.Funktionen.Objektart_ComboboxIndex_zu_OA(myBerechnungsschritte(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart))

                    ausgewählten_Berechnungsschritt_ausgegeben = True

                End If

            Next

        End If

        ' _txtPNR_LostFocus_läuft is held True only while the selection moves here. Focus goes to
        ' the first defining point still missing; with all three present, the view switches to
        ' page index 1 and focuses Cancel.
        _txtPNR_LostFocus_läuft = True
        If _Punkt(0) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_1
        ElseIf _Punkt(1) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_2
        ElseIf _Punkt(2) Is Nothing Then
            DetailView1.SelectedItem = txtPNR_3
        Else
            DetailView1.CurrentPageIndex = 1
            cmdAbbrechen.Focus()
        End If

        _txtPNR_LostFocus_läuft = False

        Funktionen.Cursor_Default()

    End Sub

    ''' <summary>
    ''' With Alt held, the key's character, lowercased, selects a detail view tab, and e.Handled
    ''' keeps the buttons from processing the key further.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdAbbrechen.KeyDown, cmdOK.KeyDown

        If e.Alt Then

            e.Handled = True

            Dim Funktionstaste As String = ChrW(e.KeyValue).ToString.ToLower

            Funktionen.Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Funktionstaste)

        End If

    End Sub

End Class
