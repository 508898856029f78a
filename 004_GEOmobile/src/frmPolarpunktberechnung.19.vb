' Part of a form that turns measured polar-point records into stored points and records each
' computation as saved calculation steps. Punkte_neu_berechnen walks the _Polarpunkte list inside
' one SQL transaction, setting Position_aktuell for each record, and the per-point routines read
' _Polarpunkte(Position_aktuell). Punkt_im_Punktspeicher_speichern first saves a step for the
' current record (unless in automatic mode), then decides by point code, point number and
' measurements whether to convert it with Neupunkt_zu_MideVoPunkt and pass it to
' Punkt_Global_aktualisieren. The parent calculation and the single initial-values step are
' created lazily and cached in _Berechnung_zum_Bearbeiten and _Berechnung_Ausgangswerte, so later
' calls reuse them. Change handlers set dirty flags for page 1.
Imports Resco.Controls.AdvancedList

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

#Region "Variablendefinition"

#End Region

#Region "Funktionen"

    ''' <summary>
    ''' Wandelt einen Neupunktdatensatz (Polarpunkt) in einen MideVo Punkt um (bei bereits existierenden Punkten wird auf die Lagen und Höhen abgeglichen.
    ''' </summary>
    ''' <param name="NP"></param>
    ''' <returns></returns>
    ''' <remarks>Achtung es wird hier Punktdaten aus dem SQL-Punktspeicher geholt. Daher kann es sein, 
    ''' dass für Objekte welche noch nicht weiter als RAM Punkt bestehen Probleme mit der Lage/Höhen-Historie entstehen oder feslgeschrieben wird.
    ''' </remarks>
    Private Function Neupunkt_zu_MideVoPunkt(NP As Polarpunkt) As Punkt

        ' Stays True unless the symbol code carries a leading minus; when False, no height data is
        ' copied into the new point below.
        Dim nur_Hundprozentig_Annehmen As Boolean

        Neupunkt_zu_MideVoPunkt = New Punkt
        nur_Hundprozentig_Annehmen = True
        Dim mySymbolcode As String = NP.SY

        ' A leading "-" is stripped from the stored symbol code, e.g. "-123" becomes "123" and a
        ' lone "-" becomes an empty string; if SY is Nothing, mySymbolcode stays Nothing.
        If NP.SY IsNot Nothing Then
            If NP.SY.StartsWith("-") Then
                nur_Hundprozentig_Annehmen = False
                If mySymbolcode.Length > 1 Then
                    mySymbolcode = mySymbolcode.Substring(1)
                Else
                    mySymbolcode = String.Empty
                End If
            End If
        End If

        Try
            ' Lagen(0) is written without adding a Lage first, so a new Punkt must already hold
            ' one; any exception in this block ends up in the outer Catch.
            With Neupunkt_zu_MideVoPunkt
                .Punktnummer = NP.PNR
                .Symbolcode = mySymbolcode
                .ALKIS_Abmarkung = NP.ABM
                .Lagen(0).Lagestatus = NP.LST
                .Lagen(0).ALKIS_Genauigkeitsstufe = NP.GST
                .Lagen(0).ALKIS_Description = NP.DES
                .Lagen(0).ALKIS_Koordinatenstatus = NP.KST
                .Lagen(0).X = NP.X_Koordinate
                .Lagen(0).Y = NP.Y_Koordinate
                .Lagen(0).entstanden_bei_BerechnungsschrittID = NP.BerechnungsschrittID
                'Höhe 1
                If nur_Hundprozentig_Annehmen Then
                    ' A height entry is created only if Z is above 0 or height calculation is
                    ' switched on; with Z = 0 and the checkbox off, the point gets no height,
                    ' while with the checkbox on a height of 0 is written.
                    If (.Höhen.Count = 0 AndAlso NP.Z_Koordinate > 0) Then .Höhen.Add(New Höhe)
                    If (.Höhen.Count = 0 AndAlso chkMitHöhenberechnung.Checked) Then .Höhen.Add(New Höhe)
                    If .Höhen.Count > 0 Then
                        .Höhen(0).ci = NP.Z_Koordinate
                        .Höhen(0).Höhenstatus = NP.HST
                        .Höhen(0).entstanden_bei_BerechnungsschrittID = NP.BerechnungsschrittID
                    End If
                End If

                ' The combobox index of the object type is mapped to the stored object type value.
                .ALKIS_Objektart = Global.NorbeTia.Basis.Funktionen.Objektart_OA_zu_ComboboxIndex(NP.OA_SelectedIndex)

                Dim myPunkt As Punkt
                ' Looks up any existing point with the same number; the result, possibly Nothing,
                ' is handed with the new point and both status values to the helper that
                ' reconciles existing positions and heights.
                myPunkt = Funktionen.Ermittle_Punkt_zu_PNR(NP.PNR, -1)
                Funktionen.Neupunkt_zu_MIDEVO_Punkt_Lagen_und_Höhen_Beibehalten(myPunkt, Neupunkt_zu_MideVoPunkt, NP.LST, NP.HST)
                '**************************************************************************************************************

                'Genauigkeit ermitteln, Standpunktgenauigkeit und alle Punktgenauigkeiten auf denen der Neupunkt basiert
                Try
                    ' An accuracy level is derived only when the record has none (Nothing, "" or
                    ' "0"); it becomes the largest numeric level found among the station position
                    ' and the tie points, e.g. station "2", one tie record "3" and a stored tie
                    ' point "4" give 4. Values that are non-numeric or not above 0 are ignored.
                    If (.Lagen(0).ALKIS_Genauigkeitsstufe Is Nothing OrElse .Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse .Lagen(0).ALKIS_Genauigkeitsstufe = "0") Then
                        Dim Genauigkeit_Max As Integer = 0

                        '1) Standpunktgenauigkeit bestimmen
                        If _Standpunkt_Lage IsNot Nothing AndAlso
                                    _Standpunkt_Lage.ALKIS_Genauigkeitsstufe IsNot Nothing AndAlso
                                    _Standpunkt_Lage.ALKIS_Genauigkeitsstufe <> String.Empty AndAlso
                                    IsNumeric(_Standpunkt_Lage.ALKIS_Genauigkeitsstufe) AndAlso
                                    CInt(_Standpunkt_Lage.ALKIS_Genauigkeitsstufe) > 0 AndAlso
                                    CDbl(_Standpunkt_Lage.ALKIS_Genauigkeitsstufe) > Genauigkeit_Max Then

                            ' Only a positive numeric station level that exceeds the running
                            ' maximum is taken over.
                            Genauigkeit_Max = CInt(_Standpunkt_Lage.ALKIS_Genauigkeitsstufe)
                        End If

                        '2) Anschlusspunkte bestimmen
                        If als_örtlichen_Standpunkt_berechnen_Prüfung() = False Then
                            For i = 0 To _Polarpunkte.Count - 1
                                Select Case _Polarpunkte(i).Punktcode_SelectedIndex
                                    Case Is = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ,
                                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                                            Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                        ' True means the record's own GST did not raise the
                                        ' maximum, so the stored point for that number is queried
                                        ' instead; this also happens when GST is numeric but not
                                        ' larger than the current maximum.
                                        Dim abfrageweise_die_nächsten_Punkte_durchlaufen As Boolean
                                        abfrageweise_die_nächsten_Punkte_durchlaufen = True
                                        If _Polarpunkte(i).GST IsNot Nothing AndAlso
                                            _Polarpunkte(i).GST <> String.Empty AndAlso
                                            IsNumeric(_Polarpunkte(i).GST) AndAlso
                                            CInt(_Polarpunkte(i).GST) > 0 AndAlso
                                        CDbl(_Polarpunkte(i).GST) > Genauigkeit_Max Then
                                            Genauigkeit_Max = CInt(_Polarpunkte(i).GST)
                                            abfrageweise_die_nächsten_Punkte_durchlaufen = False
                                        End If
                                        If abfrageweise_die_nächsten_Punkte_durchlaufen Then
                                            Dim NPPunkt As Punkt
                                            NPPunkt = Funktionen.Ermittle_Punkt_zu_PNR(_Polarpunkte(i).PNR, -1)
                                            If NPPunkt IsNot Nothing Then
                                                Dim NPPunkt_Lage As Lage = Nothing
                                                ' The stored point's standard position is taken from
                                                ' old or new coordinates, matching which coordinates
                                                ' the target record used.
                                                If _Polarpunkte(i).Ziel_ALT_Koordinaten = True Then
                                                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(NPPunkt, NPPunkt_Lage, Nothing, "", "", False, True, False)
                                                Else
                                                    Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(NPPunkt, NPPunkt_Lage, Nothing, "", "", False, True, False)
                                                End If
                                                If NPPunkt_Lage IsNot Nothing AndAlso
                                                    NPPunkt_Lage.ALKIS_Genauigkeitsstufe IsNot Nothing AndAlso
                                                    NPPunkt_Lage.ALKIS_Genauigkeitsstufe <> String.Empty AndAlso
                                                    IsNumeric(NPPunkt_Lage.ALKIS_Genauigkeitsstufe) AndAlso
                                                    CInt(NPPunkt_Lage.ALKIS_Genauigkeitsstufe) > 0 AndAlso
                                                    CDbl(NPPunkt_Lage.ALKIS_Genauigkeitsstufe) > Genauigkeit_Max Then
                                                    Genauigkeit_Max = CInt(NPPunkt_Lage.ALKIS_Genauigkeitsstufe)
                                                End If
                                            End If
                                        End If
                                End Select

                            Next
                        End If
                        ' The integer is written into a string property, so 3 becomes "3"; when no
                        ' usable level was found, the field keeps its empty or "0" value.
                        If Genauigkeit_Max <> 0 Then .Lagen(0).ALKIS_Genauigkeitsstufe = Genauigkeit_Max
                    End If
                Catch ex As Exception
                    ' Errors while deriving accuracy are swallowed (only a debugger break); the
                    ' point is still returned with everything set before the failure.
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
            End With
        Catch ex As Exception
            ' Because the return value was assigned before the Try, an error here leaves the
            ' caller with a partly filled Punkt, not Nothing.
            Funktionen.Fehlerdialog(ex, "Fehler bei der internen Umwandlung von Polarpunkt zu NorbeTia - Punkt!")
        End Try

    End Function
    ''' <summary>
    ''' Kennzeichen dirty für Bildschirmseite 1 setzen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Seite1_dirty() Handles txtSG_Punkt_A.Changed, txtSG_Punkt_E.Changed, chkFortgesetzteMessung.Changed, txtSG_Sollwert_Y.Changed, txtSG_Sollwert_X.Changed, txtBeobachter.Changed, txtBemerkungStandpunkt.Changed
        ' These page-1 fields only mark the page as changed and do not trigger a recalculation.
        _Seite1_dirty = True
    End Sub
    ''' <summary>
    ''' Instrument height, station height, free stationing and the station number affect the
    ''' computed coordinates, so they also request a recalculation.
    ''' </summary>
    Private Sub Seite1_dirty_und_neu_berechnen() Handles txtInstrumentenhöhe.Changed, txtStandpunkthöhe.Changed, chkFreieStationierung.Changed, txtPNR_1.Changed
        _Seite1_dirty = True
        _Seite1_dirty_und_neu_berechnen = True
    End Sub
    ''' <summary>
    ''' Anlegen der Berechnung nach erfolgter PNR-Zuweisung
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Berechnung_Anlegen()
        Try
            ' The calculation is created at most once and only when MeßstapelIndex is above 0;
            ' otherwise _Berechnung_zum_Bearbeiten stays Nothing.
            If _Berechnung_zum_Bearbeiten Is Nothing AndAlso MeßstapelIndex > 0 Then
                _Berechnung_zum_Bearbeiten = New Berechnung(MeßstapelIndex, Berechnung.Typdefinitionen.Ziele_erfassen)

                '''''''''''''''''''''''''''''''''''''
                'Berechnung Speichern und Anzeigen:::
                '''''''''''''''''''''''''''''''''''''
                _Berechnung_zum_Bearbeiten.Speichern()

            End If
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der Berechnung!")
        End Try

    End Sub

    ''' <summary>
    ''' Speichert die Aktuellen Ausgangswerte 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Berechnung_Ausgangswerte_Speichern()
        Try
            ' Ensures the parent calculation exists before a step is built on its ID.
            If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()
            ' Reuses the cached initial-values step, so repeated calls update the same step; a new
            ' one is created only on the first call.
            Dim myBerechnungsschritt As Berechnungsschritt = _Berechnung_Ausgangswerte
            If _Berechnung_Ausgangswerte Is Nothing Then myBerechnungsschritt = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen_Ausgangswerte)

            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, CType(txtPNR_1.Value, String))
            ' The Tag of the station-number box carries the old-point marker and is stored as a
            ' string.
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CType(txtPNR_1.Tag, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Fortgesetzte_Messung, chkFortgesetzteMessung.Checked)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.freie_Stationierung_Flag, chkFreieStationierung.Checked)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Beobachter, CType(txtBeobachter.Value, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung, CType(txtBemerkungStandpunkt.Value, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.mit_Höhenberechnung_Flag, chkMitHöhenberechnung.Checked)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Instrumentenhöhe, txtInstrumentenhöhe.Value)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Standpunkthöhe, txtStandpunkthöhe.Value)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1, CType(txtSG_Punkt_A.Value, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR1_ist_Altpunkt, CType(txtSG_Punkt_A.Tag, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2, CType(txtSG_Punkt_E.Value, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_PNR2_ist_Altpunkt, CType(txtSG_Punkt_E.Tag, String))
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_Soll_Y, txtSG_Sollwert_Y.Value)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_Soll_X, txtSG_Sollwert_X.Value)
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Achsabsteckung_Soll_Z, txtSG_Sollwert_Z.Value)
            ' Stored as a Boolean that is True only when the topography combobox is at index 1.
            myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Topographie, cmbTopografieModus.SelectedIndex = 1)

            ' Transformation parameters are written only after a transformation ran; the
            ' point-number lists are joined with ", ", e.g. {"10","11"} becomes "10, 11".
            If _Trafo_durchgeführt Then
                'Transformationsdaten in den Berechnungsschritt einfügen
                myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Restklaffen_verteilen, _Trafo_Restklaffen_verteilen)
                myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Maßstab, _Trafo_Maßstab)
                myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste, Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(_Trafo_PNR_Liste_Ursprung, ", "))
                myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste, Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(_Trafo_PNR_Liste_Ziel, ", "))
                myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste, Global.NorbeTia.Basis.Funktionen.Generic_List_zu_String(_Trafo_PNR_Liste_Aktiv, ", "))
            End If

            '''''''''''''''''''''''''''''''''''''''''
            'Berechnungsschritt Speichern und Anzeigen:::
            '''''''''''''''''''''''''''''''''''''''''

            myBerechnungsschritt.Speichern(Nothing)
            ' Cached after saving, so later calls and the topography check in
            ' Berechnung_zu_aktuellem_Punkt_Speichern use this step.
            _Berechnung_Ausgangswerte = myBerechnungsschritt

        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Speichern der Ausgangswerte der Berechnung!")
        End Try
    End Sub
    ''' <summary>
    ''' Speichert zu einem Polarpunkt-Datensatz die Berechnungsdaten 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Berechnung_zu_aktuellem_Punkt_Speichern()
        ' Creates the parent calculation lazily if no calculation is loaded yet.
        If _Berechnung_zum_Bearbeiten Is Nothing Then Berechnung_Anlegen()


        '''''''''''''
        'Ausgangswerte
        '''''''''''''
        If _Berechnung_Ausgangswerte Is Nothing Then
            ' On the first save of a point, all initial values are written.
            Berechnung_Ausgangswerte_Speichern()
        Else
            ' Once initial values exist, only the topography flag is compared and re-saved when it
            ' changed; other page-1 values are not rewritten here.
            If _Berechnung_Ausgangswerte.hole_Wert_Boolean((Berechnungsschritt.mögliche_Eigenschaften.Topographie)) = (cmbTopografieModus.SelectedIndex = 1) Then
                'Nichts neu speichern und aktualisieren
            Else
                'Topografie neu speichern;
                _Berechnung_Ausgangswerte.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Topographie, cmbTopografieModus.SelectedIndex = 1)
                _Berechnung_Ausgangswerte.Speichern(Nothing)
            End If
        End If

        '''''''''''''''''''''
        'Polarpunktberechnung
        '''''''''''''''''''''
        Dim myNP As Polarpunkt = _Polarpunkte(Position_aktuell)
        ' A fresh step object is built for every save, but it takes the record's existing step ID,
        ' so a record saved before keeps its step ID.
        Dim myBerechnungsschritt As Berechnungsschritt = New Berechnungsschritt(_Berechnung_zum_Bearbeiten.ID, Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen) 'Für jeden Punkt einen eigenen Berechnungsschritt anlegen.
        myBerechnungsschritt.ID = myNP.BerechnungsschrittID
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Datum, myNP.Messung_Datum)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1, myNP.PNR)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, myNP.Punktcode_SelectedIndex)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart, myNP.ABM)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, myNP.DES)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, myNP.GST)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, myNP.KST)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus, myNP.LST)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.HST_Höhenstatus, myNP.HST)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung, myNP.Bemerkung)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Reflektorhöhe, myNP.Reflektorhöhe)
        ' Distance, direction and zenith are formatted by the library's fns / fnr helpers before
        ' being stored, for both measurement sets.
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Strecke, Global.NorbeTia.Basis.Funktionen.fns(myNP.Messdaten.S))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Richtung, Global.NorbeTia.Basis.Funktionen.fnr(myNP.Messdaten.R))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Zenit, Global.NorbeTia.Basis.Funktionen.fnr(myNP.Messdaten.Z))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Strecke2, Global.NorbeTia.Basis.Funktionen.fns(myNP.Messdaten.S2))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Richtung2, Global.NorbeTia.Basis.Funktionen.fnr(myNP.Messdaten.R2))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Zenit2, Global.NorbeTia.Basis.Funktionen.fnr(myNP.Messdaten.Z2))
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linie, myNP.Messdaten.Exz_Lin)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Seitlich, myNP.Messdaten.Exz_Seit)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, myNP.OA)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, myNP.SY)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.X_Koordinate, myNP.X_Koordinate)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Y_Koordinate, myNP.Y_Koordinate)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Z_Koordinate, myNP.Z_Koordinate)
        ' The Boolean old-coordinates flag is stored as its string form, e.g. "True".
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, CType(myNP.Ziel_ALT_Koordinaten, String))

        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Prismenkonstante, myNP.Messung_Prismenkonstante)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Prismenbezeichnung, myNP.Messung_Prismenname)
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PPM, myNP.Messung_PPM)
        ' Always stored as True for steps saved here.
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Prismenkonstante_PPM_angebracht, True)


        ' Line captures are stored as one XML string; photo file names are attached by the
        ' following helper.
        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen, Linienerfassung.ToXMLString(myNP.Linienerfassungen))
        Funktionen.Foto_Dateinamen_in_Berechnungsschritt_vermerken(myBerechnungsschritt, myNP.Foto_Dateinamen)

        myBerechnungsschritt.Speichern(Nothing)
        ' The saved step ID is written back into the list entry at Position_aktuell, so the
        ' position must still point at the record that was saved.
        _Polarpunkte(Position_aktuell).BerechnungsschrittID = myBerechnungsschritt.ID
    End Sub

    ''' <summary>
    ''' Berechnete Punkte nur unter bestimmten Bedingungen in den SQL-Midevo-Punktspeicher eintragen
    ''' er wird eine Verbindung zum History Pool hergestellt und der Punkt in die History übernommen.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Punkt_im_Punktspeicher_speichern(NP As Polarpunkt)
        '########################################################################
        '### Immer Punktcode prüfen und neuanlegen / aktualisieren des Punktes bei Übergang in einen Anschlusspunktcode
        '### Keine Punktberechnungen durchführen welche ausschließlich NOK sind
        '########################################################################

        'Falls aktueller BS noch nicht gespeichert ist, dann für den aktuellen Polarpunkt einen BS anlegen
        If _Bearbeiten_Automatikmodus = False Then
            ' In automatic mode no calculation step is saved for the point here.
            Berechnung_zu_aktuellem_Punkt_Speichern()
        End If

        ' When Nicht_Speichern is set, nothing below runs: no counting and no point update.
        If Nicht_Speichern = False Then

            'Punktdaten:
            Dim Punkt_geschrieben As Boolean
            Punkt_geschrieben = False
            ' A blank or "0" point number (after trimming) jumps to the end without counting the
            ' record.
            If NP.PNR.Trim = "" Then GoTo Init_Punkt_nicht_speichern   'Wenn keine Punktnummer vorhanden dann nichts speichern.
            If NP.PNR.Trim = "0" Then GoTo Init_Punkt_nicht_speichern  'Wenn Punktnummer = 0 dann nichts speichern.

            'Alle Neupunkte speichern welche berechnet wurden:
            Select Case NP.Punktcode_SelectedIndex
                Case Is = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
                    Punkt_geschrieben = True
                Case Is = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                    If als_örtlichen_Standpunkt_berechnen_Prüfung() Then Punkt_geschrieben = True
                Case Is = Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                    Punkt_geschrieben = True
            End Select

            ' Without distance, direction and zenith data the record is never written, whatever
            ' its code.
            If Not NP.Messdaten_SRZ_vorhanden() Then Punkt_geschrieben = False 'Ohne Messdaten keine Berechnung und kein Neupunktrechnung.

            'Hat der NP die Position zur Berechnung?
            If Punkt_geschrieben Then
                ' Counts only records that will be written, while the counter below counts every
                ' record that passed the point-number check.
                Anzahl_Punkte_berechnet += 1
            End If

            Neuauswertung_Anzahl_Punkte_neu_berechnet += 1 'Alle berechneten Punkte (egal ob für übergang geeignet)

            'Neupunkte schreiben, wenn deren Ursprungsberechnung als Berechnungsprozess eingetragen wurde.
            If Punkt_geschrieben Then

                ' Both coordinates must be zero to skip, e.g. X = 0 and Y = 5 is still written.
                If NP.X_Koordinate = 0 AndAlso NP.Y_Koordinate = 0 Then  'Sicherheitsabfrage - NP mit X = 0 & Y = 0 werden nicht gespeichert
                    'Nichts speichern
                Else
                    'NP schreiben
                    Dim myNPPunkt As Punkt
                    ' Converts the record, including derived accuracy and reconciled history, then
                    ' hands it to the global point update.
                    myNPPunkt = Neupunkt_zu_MideVoPunkt(NP)

                    'Aktualisierung des Temp-Punktes mit dem neuen Punkt.
                    Punkt_Global_aktualisieren(myNPPunkt, False, False, -1)
                End If


            End If
        End If

' Jump target for records without a usable point number.
Init_Punkt_nicht_speichern:

    End Sub

    ''' <summary>
    ''' Returns True at the first difference found. With the flag set, the attribute fields and the
    ''' remark are skipped and only coordinate-relevant data is compared.
    ''' </summary>
    Private Function wurde_aktueller_Punkt_geändert(NP_alt As Polarpunkt, NP_neu As Polarpunkt, nur_Koordinatenrelevante_Daten_prüfen As Boolean) As Boolean
        '############################################################
        '### Prüft ob sich bei 2 unterschiedlichen Polarpunkt-Instanzen Attribute geändert haben.
        '### Liefert True zurück wenn eine Änderung zwischen den Instanzen festgestellt wird. False wenn keine Unterschiede festgestellt wurden.
        '############################################################

        'Unterschiede im Objekt selbst prüfen
        If nur_Koordinatenrelevante_Daten_prüfen = False Then
            ' VB string comparison with <> treats Nothing and "" as equal, so a field going from
            ' Nothing to empty does not count as a change.
            If NP_alt.ABM <> NP_neu.ABM Then Return True
            If NP_alt.DES <> NP_neu.DES Then Return True
            If NP_alt.GST <> NP_neu.GST Then Return True
            If NP_alt.HST <> NP_neu.HST Then Return True
            If NP_alt.KST <> NP_neu.KST Then Return True
            If NP_alt.LST <> NP_neu.LST Then Return True
            If NP_alt.OA_SelectedIndex <> NP_neu.OA_SelectedIndex Then Return True
            If NP_alt.SY <> NP_neu.SY Then Return True
        End If

        'Unterschiede im Zielkontext prüfen
        If NP_alt.PNR <> NP_neu.PNR Then Return True
        If NP_alt.Punktcode_SelectedIndex <> NP_neu.Punktcode_SelectedIndex Then Return True
        ' A measurement taken for the current record forces True even if all compared values
        ' happen to match.
        If _Messung_aktueller_NP_durchgeführt Then Return True  'Wurde angeklickt. Daher wurde hier etwas neu gemessen bzw. geändert (Redundanzen)
        If nur_Koordinatenrelevante_Daten_prüfen = False Then
            If NP_alt.Bemerkung <> NP_neu.Bemerkung Then Return True
        End If
        ' Reflector height, both eccentricities and both measurement sets are always compared,
        ' whatever the flag.
        If NP_alt.Reflektorhöhe <> NP_neu.Reflektorhöhe Then Return True

        If NP_alt.Messdaten.Exz_Lin <> NP_neu.Messdaten.Exz_Lin Then Return True
        If NP_alt.Messdaten.Exz_Seit <> NP_neu.Messdaten.Exz_Seit Then Return True

        If NP_alt.Messdaten.R <> NP_neu.Messdaten.R Then Return True
        If NP_alt.Messdaten.S <> NP_neu.Messdaten.S Then Return True
        If NP_alt.Messdaten.Z <> NP_neu.Messdaten.Z Then Return True

        If NP_alt.Messdaten.R2 <> NP_neu.Messdaten.R2 Then Return True
        If NP_alt.Messdaten.S2 <> NP_neu.Messdaten.S2 Then Return True
        If NP_alt.Messdaten.Z2 <> NP_neu.Messdaten.Z2 Then Return True

        Return False
    End Function

    ''' <summary>
    ''' sämtliche Punkte der Punktliste neu berechnen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Punkte_neu_berechnen(Optional Angezeigten_Punkt_in_Liste_aktualisieren As Boolean = True)
        ' The running flag also acts as the cancel signal checked inside the loop; it and the
        ' orientation flag are reset at both start and end.
        _Neuberechnung_läuft = True
        _mittlere_Orientierung_verworfen = False

        ' Redraw stays suspended for the whole run and is resumed below even when the list is
        ' empty.
        DetailView1.SuspendRedraw()

        If _Polarpunkte.Count > 0 Then
            Cursor_Waitcursor()  'Sanduhr einblenden
            ' First pushes the currently displayed record into the list, so its edits are part of
            ' the recalculation.
            If Angezeigten_Punkt_in_Liste_aktualisieren Then Angezeigten_Polarpunkt_in_Liste_aktualisieren(False, False)

            'Prüfung können Localsystem-Messungen berechnet werden 
            If Abfrage_örtliches_System_wenn_keine_Ziele_vorhanden() Then
                ''''''''''''''''''''''''''''''''''''''''
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                ''''''''''''''''''''''''''''''''''''''''

                For myposition As Integer = 0 To _Polarpunkte.Count - 1
                    ' Leaving through Exit For still reaches the commit below.
                    If _Neuberechnung_läuft = False Then Exit For 'Prüft ob die Ausführung unterbrochen werden soll.
                    ' Position_aktuell must be set before display, since the display and per-point
                    ' save routines read the record at this position.
                    Position_aktuell = myposition
                    Aktuellen_Polarpunkt_anzeigen(Me._Bearbeiten_Automatikmodus)
                    If Not Globale_Objekte.myfrmTransformation Is Nothing Then
                        ' A cancel from the transformation form jumps to init_Ende and bypasses
                        ' the commit.
                        If Globale_Objekte.myfrmTransformation.Neuauswertung_wurde_abgebrochen Then GoTo init_Ende  'Abbruch, wenn Neuauswertung über Formular Transformation Abgebrochen wird.
                    End If

                    ' Writes the recalculated record back into the list before moving to the next
                    ' position.
                    Angezeigten_Polarpunkt_in_Liste_aktualisieren(False, True)

                Next

                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                ''''''''''''''''''''''''''''''''''''''
            End If
            ''''''''''''''''''''''''''''''''''
init_Ende:  'für Abbruch durch vorzeitigen User-Abbruch

            ' Reached on both normal completion and cancel, so the wait cursor is always removed.
            Cursor_Default()   'Sanduhr entfernen
        End If

        DetailView1.ResumeRedraw()

        ' Clears the running flag so that change handling outside a recalculation applies again.
        _Neuberechnung_läuft = False
        _mittlere_Orientierung_verworfen = False
    End Sub
#End Region

End Class
