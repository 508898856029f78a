' Builds a new Polarpunkt from the values on the polar-point form and writes it over the entry at
' Position_aktuell in _Polarpunkte. It then runs Berechnen and re-reads that entry. Depending on
' the point code, it checks averaging of repeated determinations or the differences at control
' points, which can show dialogs or change point codes in the list and in stored calculation
' steps. Last, it saves the point to the point store. The two navigation handlers call this update
' before they move Position_aktuell, so edits on screen reach _Polarpunkte before another point is
' displayed.
Imports System.Xml.Serialization
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Formeln
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Tachymeter
Imports NorbeTia.Tachymeter.Globale_Objekte

Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form


    ''' <summary>
    ''' alle_Punkte_Prüfen does two jobs: when False it forces the difference dialog even for an
    ''' unchanged point, and when True it wraps the point-store write in a transaction.
    ''' Punktspeicher_updaten turns the final write on or off. Any exception ends in Fehlerdialog
    ''' and the method returns normally, so callers such as the navigation buttons carry on.
    ''' </summary>
    Private Sub Angezeigten_Polarpunkt_in_Liste_aktualisieren(Optional alle_Punkte_Prüfen As Boolean = True, Optional Punktspeicher_updaten As Boolean = True)
        Try
            'Neuen Polarpunkt initialisieren
            Dim Polar_neu As New Polarpunkt(_Default_LST, _Default_HST, 0)

            'Anzeige -> Punkt
            Polar_neu.PNR = txtPNR_N.Value
            ' A missing number becomes "0", and "0" counts as "no number" below, so such a point
            ' skips the difference dialog and is never written to the point store.
            If Polar_neu.PNR Is Nothing Then Polar_neu.PNR = "0"
            ' These are plain copies from the controls; the later steps read back only the point
            ' code, the number and the coordinates.
            Polar_neu.SY = txtSY.Value

            Polar_neu.ABM = txtABM.Value
            Polar_neu.OA = cmbOA.Value
            Polar_neu.OA_SelectedIndex = cmbOA.SelectedIndex
            Polar_neu.GST = txtGST.Value
            Polar_neu.DES = txtDES.Value
            Polar_neu.KST = txtKST.Value
            Polar_neu.Bemerkung = txtBemerkungZielpunkt.Value

            ' The code index set here drives both Select Case blocks below and the choice between
            ' averaging and control-point checks.
            Polar_neu.Punktcode_SelectedIndex = Punktcode_in_Combobox

            ' CDbl throws on an empty or non-numeric box; the exception goes to the Catch, and
            ' nothing after this line runs.
            Polar_neu.Messdaten.R = CDbl(txtR.Value)
            Polar_neu.Messdaten.S = CDbl(txtS.Value)
            Polar_neu.Messdaten.Z = CDbl(txtZ.Value)
            Polar_neu.Messdaten.Exz_Lin = CDbl(txtLEH.Value)
            Polar_neu.Messdaten.Exz_Seit = CDbl(txtSE.Value)

            Polar_neu.Reflektorhöhe = CDbl(txtReflektorhöhe.Value)

            ' The coordinates come from the existing list entry, not from the screen; Berechnen
            ' recomputes them after the entry is replaced.
            Polar_neu.X_Koordinate = fns(_Polarpunkte(Position_aktuell).X_Koordinate)
            Polar_neu.Y_Koordinate = fns(_Polarpunkte(Position_aktuell).Y_Koordinate)
            Polar_neu.Z_Koordinate = fns(_Polarpunkte(Position_aktuell).Z_Koordinate)

            ' CBool of an unset Tag gives False. For connection codes the value is only a starting
            ' preference and may be flipped below.
            Polar_neu.Ziel_ALT_Koordinaten = CBool(txtPNR_N.Tag)

            ' Double.MinValue is the marker for "not sent by the instrument"; in that case the old
            ' point's value is kept, so re-saving an unchanged point does not lose it.
            If Tachymeter_letzte_Messung_Prismenkonstante = Double.MinValue Then
                'Die beim Tachymeter verwendete Prismenkonstante ist nicht übermittelt worden:
                'Prismenkonstante des bisherigen Punktes übernehmen
                Polar_neu.Messung_Prismenkonstante = _Polarpunkte(Position_aktuell).Messung_Prismenkonstante
            Else
                'Aktuelle Prismenkonstante ist übermittelt worden und daher auch im Tachymeter verwendet worden
                Polar_neu.Messung_Prismenkonstante = Tachymeter_letzte_Messung_Prismenkonstante
            End If

            ' Only a freshly sent PPM passes through Runden(…, 1); a value inherited from the old
            ' point is taken as is.
            If Tachymeter_letzte_Messung_PPM = Double.MinValue Then
                'Der bei der Messung verwendete PPM-Wert ist nicht übermittelt worden:
                'PPM-Wert des bisherigen Punktes übernehmen
                Polar_neu.Messung_PPM = _Polarpunkte(Position_aktuell).Messung_PPM
            Else
                'Aktueller PPM-Wert ist übermittelt worden und daher auch im Tachymeter verwendet worden
                Polar_neu.Messung_PPM = Runden(Tachymeter_letzte_Messung_PPM, 1)
            End If

            ' Comparing a Date with Nothing compares it with the default date, so an unset
            ' measurement date means "no new measurement". The prism name follows the date, so the
            ' two always come from the same source.
            If Tachymeter_letzte_Messung_Datum <> Nothing Then
                Polar_neu.Messung_Datum = Tachymeter_letzte_Messung_Datum
                Polar_neu.Messung_Prismenname = Tachymeter_letzte_Messung_Prismenname
            Else 'Den alten übernehmen
                Polar_neu.Messung_Datum = _Polarpunkte(Position_aktuell).Messung_Datum
                Polar_neu.Messung_Prismenname = _Polarpunkte(Position_aktuell).Messung_Prismenname
            End If

            'Danach löschen, damit beim nächsten Punkt die Werte nicht erneut übernommen werden
            letzte_Messung_globale_Infos_zurücksetzen()

            ' In portrait layout the eccentricities come from the portrait boxes and replace the
            ' values read from txtLEH and txtSE above.
            If ist_Hochformat_Bildschirm() Then
                Polar_neu.Messdaten.Exz_Lin = CDbl(txtLEH_Hochformat.Value)
                Polar_neu.Messdaten.Exz_Seit = CDbl(txtSE_Hochformat.Value)
            End If

            'Bei bearbeiteten Punkten wird die Zielkoordinatenart nicht neu ermittelt,
            'deswegen nur außerhalb des Bearbeiten-Modus bestimmen.

            If _Bearbeiten_Modus = False Then

                'Zielpunkt ermitteln und prüfen, ob ALT- oder NEU-Koordinaten vorhanden sind
                Select Case Polar_neu.Punktcode_SelectedIndex
                    ' For connection codes the flag is flipped only when the preferred set is
                    ' empty and the other set has a position or height. Example: the flag is True,
                    ' ALT gives nothing and NEU gives a height, so the flag becomes False. If both
                    ' sets are empty, the flag stays as it is.
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                         Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z,
                         Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ

                        ' Each lookup here gets empty strings for the position and height types.
                        Dim ZielP As Punkt = Ermittle_Punkt_zu_PNR(Polar_neu.PNR, -1)
                        Dim Lage As Lage = Nothing
                        Dim Hoe As Höhe = Nothing
                        'Bei einem ALT-Koordinaten Punkt zuerst aus ALT-Datensatz die Standardwerte ermitteln
                        If Polar_neu.Ziel_ALT_Koordinaten Then
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(ZielP, Lage, Hoe, "", "", True, True, True)
                            If Lage Is Nothing AndAlso Hoe Is Nothing Then
                                'NEU-Koordinaten probieren
                                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(ZielP, Lage, Hoe, "", "", True, True, True)
                                If Lage IsNot Nothing OrElse Hoe IsNot Nothing Then
                                    Polar_neu.Ziel_ALT_Koordinaten = False
                                End If
                            End If
                        Else
                            Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(ZielP, Lage, Hoe, "", "", True, True, True)
                            If Lage Is Nothing AndAlso Hoe Is Nothing Then
                                'ALT-Koordinaten probieren
                                Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(ZielP, Lage, Hoe, "", "", True, True, True)
                                If Lage IsNot Nothing OrElse Hoe IsNot Nothing Then
                                    Polar_neu.Ziel_ALT_Koordinaten = True
                                End If
                            End If
                        End If
                End Select
            End If

            ' Carrying the old BerechnungsschrittID keeps the rebuilt point tied to the same
            ' stored calculation step; the averaging logic below looks that step up by this ID.
            Polar_neu.BerechnungsschrittID = _Polarpunkte(Position_aktuell).BerechnungsschrittID

            'Linienerfassungsart: "ohne" -> Bogenfunktion zurücksetzen
            For Each Linie As Linienerfassung In _Linienerfassungen
                ' This changes the form's own _Linienerfassungen in place before they are attached
                ' to the point, so a line with no line function never keeps an arc function.
                If Linie.Linienfunktion = Linienerfassung.eLinienfunktion.ohne Then
                    Linie.Bogenfunktion = Linienerfassung.eBogenfunktion.ohne
                End If
            Next

            Polar_neu.Linienerfassungen = _Linienerfassungen

            ' Clearing first stops photo names from piling up when the same point is updated more
            ' than once.
            Polar_neu.Foto_Dateinamen.Clear()
            Polar_neu.Foto_Dateinamen.AddRange(_Foto_Dateinamen)

            Dim Polar_alt As Polarpunkt

            ' Polar_alt keeps the entry as it was before the update; it is the reference for every
            ' "was the point changed" test below.
            Polar_alt = _Polarpunkte(Position_aktuell)

            ' Second-face readings have no controls on this form, so they are copied from the old
            ' entry to survive the rebuild.
            Polar_neu.Messdaten.S2 = Polar_alt.Messdaten.S2
            Polar_neu.Messdaten.R2 = Polar_alt.Messdaten.R2
            Polar_neu.Messdaten.Z2 = Polar_alt.Messdaten.Z2

            'Ins Sammelarray einfügen bzw. vorhandene überschreiben
            _Polarpunkte(Position_aktuell) = Polar_neu

            'Berechnen
            Berechnen(False)

            ' Re-read after Berechnen so the checks below use whatever Berechnen left at
            ' Position_aktuell, including the computed coordinates.
            Polar_neu = _Polarpunkte(Position_aktuell)

            ' Taken once with False; the averaging and control-point conditions call the same
            ' function again with True.
            Dim Aktueller_Punkt_geändert As Boolean = wurde_aktueller_Punkt_geändert(Polar_alt, Polar_neu, False)

            Select Case Polar_neu.Punktcode_SelectedIndex
                'Neubestimmung, Kanalprisma
                Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung,
                     Berechnungsschritt.mögliche_Punktcodes.Kanalprisma

                    'SRZ-Werte vorhanden - für eine Mittelung benötigt
                    If SRZ_Werte_vorhanden() Then
                        ' A point with X and Y both 0 is treated as not computed, and averaging is
                        ' skipped for it.
                        If Not (Polar_neu.X_Koordinate = 0 AndAlso Polar_neu.Y_Koordinate = 0) Then
                            Dim eineMittelungfinished As Boolean
                            Dim letzer_Punkt_verworfen As Boolean
                            Dim Mittelung_wird_nicht_verwendet As Boolean
                            ' The averaging check runs in automatic editing with info, when the
                            ' point changed, or when its number appears more than once in
                            ' _Polarpunkte.
                            If (_Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) OrElse
                               wurde_aktueller_Punkt_geändert(Polar_alt, Polar_neu, True) OrElse
                               PNR_mehrfach_in_Berechnung_vorhanden(Polar_neu.PNR) Then

                                ' The sixth argument is True when not editing and the point
                                ' changed, when editing automatically with info, or while the
                                ' station is being re-evaluated. The two trailing variables start
                                ' as False and are read after the call.
                                eineMittelungfinished = Funktionen.Mittelung_prüfen(Polar_neu.PNR, Polar_neu.BerechnungsschrittID,
                                                Polar_neu.Y_Koordinate, Polar_neu.X_Koordinate, Polar_neu.Z_Koordinate,
                                                (_Bearbeiten_Modus = False AndAlso wurde_aktueller_Punkt_geändert(Polar_alt, Polar_neu, True)) OrElse
                                                (_Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) OrElse _Standpunkt_Neuauswertung_läuft,
                                                letzer_Punkt_verworfen, Mittelung_wird_nicht_verwendet)

                                ' eineMittelungReleased stays True unless an earlier point's
                                ' stored calculation step is rewritten below; only then is the
                                ' later renaming step skipped.
                                If eineMittelungfinished Then
                                    Dim iIndex_Loop As Integer
                                    Dim eineMittelungReleased As Boolean
                                    eineMittelungReleased = True
                                    If Mittelung_wird_nicht_verwendet Then
                                        ' The code is set in both the local variable and the list
                                        ' entry, so the control-point Select and the store write
                                        ' below both see Ignorieren.
                                        Polar_neu.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                        _Polarpunkte(Position_aktuell).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                    ElseIf letzer_Punkt_verworfen Then
                                        'Den vorhergehenden Punkt mit gleicher PNR finden
                                        If _Polarpunkte.Count > 1 Then
                                            ' The loop runs from the end but skips indices at or
                                            ' after Position_aktuell, so the first index it checks
                                            ' is the nearest earlier point. Exit For sits inside
                                            ' the Case, so an earlier match with some other code
                                            ' does not stop the search. Example: Count 5, position
                                            ' 3, same PNR at 2 (Kontrollpunkt) and 0
                                            ' (Neubestimmung): index 0 is set to Ignorieren.
                                            For iIndex_Loop = _Polarpunkte.Count - 1 To 0 Step -1
                                                If iIndex_Loop < Position_aktuell _
                                                        AndAlso _Polarpunkte(iIndex_Loop).PNR = Polar_neu.PNR Then
                                                    'Neubestimmung bzw. auf Kanalprisma prüfen
                                                    Select Case _Polarpunkte(iIndex_Loop).Punktcode_SelectedIndex
                                                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung,
                                                                 Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                                                            _Polarpunkte(iIndex_Loop).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                                            ' Only a point with a positive step ID has a stored
                                                            ' calculation step to update. If the lookup returns
                                                            ' Nothing, only the list entry changes and the
                                                            ' release flag stays True.
                                                            If _Polarpunkte(iIndex_Loop).BerechnungsschrittID > 0 Then
                                                                Dim ehemaliger_Berechnungsschritt_des_Punktes = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_einzeln(_Polarpunkte(iIndex_Loop).BerechnungsschrittID)
                                                                If ehemaliger_Berechnungsschritt_des_Punktes IsNot Nothing Then
                                                                    ' The stored step gets this Punktcode_Index value
                                                                    ' and is saved at once, outside any transaction
                                                                    ' begun in this method.
                                                                    ehemaliger_Berechnungsschritt_des_Punktes.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, 2)
                                                                    ehemaliger_Berechnungsschritt_des_Punktes.Speichern(Nothing)
                                                                    eineMittelungReleased = False
                                                                End If
                                                            End If
                                                            Exit For
                                                    End Select
                                                End If
                                            Next
                                        End If
                                    End If
                                    'Nur wenn die Mittelung released wurde und die Option "Mittelungen interpretiert setzen" auf Ja ist
                                    If eineMittelungReleased AndAlso _Bearbeiten_Automatikmodus AndAlso
                               Globale_Objekte.Parameter.Vorwahl_Auswertung_MittelungPunktcodes_interpretiert Then
                                        'Punkte mit gleicher PNR bei Neuberechnung auf Ignorieren setzen
                                        If letzer_Punkt_verworfen OrElse Mittelung_wird_nicht_verwendet Then
                                            ' This runs only with automatic editing, the
                                            ' evaluation parameter set, and no earlier step
                                            ' rewritten. It passes the current number, its stored
                                            ' step and the discard flag to frmMesswerte_Editieren,
                                            ' which handles the other points with the same number.
                                            If Polar_neu.BerechnungsschrittID > 0 Then
                                                Dim ehemaliger_Berechnungsschritt_des_Punktes = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritt_einzeln(Polar_neu.BerechnungsschrittID)
                                                If ehemaliger_Berechnungsschritt_des_Punktes IsNot Nothing Then
                                                    frmMesswerte_Editieren.PNR_Neuberechnung_auf_Ignorieren_setzen(Polar_neu.PNR, ehemaliger_Berechnungsschritt_des_Punktes, letzer_Punkt_verworfen)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' The difference dialog is only for points where no averaging
                                ' finished.
                                If eineMittelungfinished = False Then
                                    If Aktueller_Punkt_geändert OrElse Not alle_Punkte_Prüfen Then
                                        If Polar_neu.PNR <> "" AndAlso Polar_neu.PNR <> "0" Then
                                            If (_Bearbeiten_Modus = False) OrElse
                                           (_Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) Then

                                                'Nur Punkte mit Koordinaten prüfen
                                                If Polar_neu.X_Koordinate = 0 AndAlso
                                            Polar_neu.Y_Koordinate = 0 AndAlso
                                            Polar_neu.Z_Koordinate = 0 Then
                                                Else

                                                    ' The stored ALT coordinates are read with the
                                                    ' form's default position and height types, to
                                                    ' compare against the freshly computed coordinates.
                                                    Dim SDpDB As Punkt = Ermittle_Punkt_zu_PNR(Polar_neu.PNR, -1)
                                                    If Not (SDpDB Is Nothing) Then

                                                        Dim SDLDB As Lage = Nothing
                                                        Dim SDhDB As Höhe = Nothing
                                                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(SDpDB,
                                                                SDLDB, SDhDB,
                                                                _Default_LST, _Default_HST, False, True, True)
                                                        If SDLDB IsNot Nothing OrElse SDhDB IsNot Nothing Then

                                                            'Text für Differenzen-Dialog

                                                            Dim diffX As Double = Polar_neu.X_Koordinate
                                                            ' Each component is reduced only when a stored value
                                                            ' exists; without a stored height, diffZ stays equal
                                                            ' to the computed Z.
                                                            If SDLDB IsNot Nothing Then diffX = diffX - SDLDB.X
                                                            Dim diffY As Double = Polar_neu.Y_Koordinate
                                                            If SDLDB IsNot Nothing Then diffY = diffY - SDLDB.Y
                                                            Dim diffZ As Double = Polar_neu.Z_Koordinate
                                                            If SDhDB IsNot Nothing Then diffZ = diffZ - SDhDB.ci

                                                            ' A dialog needs a stored position; a height alone
                                                            ' never produces one.
                                                            If SDLDB IsNot Nothing Then
                                                                ' Height differences count only when height
                                                                ' calculation is checked; with it unchecked,
                                                                ' matching X and Y mean "unchanged".
                                                                If diffX = 0 AndAlso diffY = 0 AndAlso
                                                                    (diffZ = 0 OrElse Not chkMitHöhenberechnung.Checked) Then
                                                                    'Punkt hat sich nicht geändert
                                                                Else
                                                                    ' The sign flip shows stored minus computed.
                                                                    ' Example: computed Y 100.012 and stored Y 100.000
                                                                    ' give 0.012, shown as ΔY -0.012.
                                                                    diffX = -diffX
                                                                    diffY = -diffY
                                                                    diffZ = -diffZ
                                                                    Dim meldung As String =
                                                                "Differenzen zu PNR " & Polar_neu.PNR & Environment.NewLine & Environment.NewLine &
                                                                "ΔY: " & fns(diffY).ToString("0.000") & Environment.NewLine &
                                                                "ΔX: " & fns(diffX).ToString("0.000") & Environment.NewLine
                                                                    If chkMitHöhenberechnung.Checked Then
                                                                        meldung = meldung & "ΔZ: " & fns(diffZ).ToString("0.000") & Environment.NewLine
                                                                    End If

                                                                    'Spurdifferenz berechnen
                                                                    Dim Entfernung As Double = Math.Sqrt(diffY * diffY + diffX * diffX)
                                                                    ' Entfernung is the horizontal offset. Example: ΔY
                                                                    ' 0.003 and ΔX 0.004 give 0.005, which is then
                                                                    ' divided by Rechenparameter.QStr for the S line.
                                                                    Dim Spurdiff As Double = Entfernung / Rechenparameter.QStr
                                                                    meldung = meldung & Environment.NewLine & " S: " & fns(Spurdiff).ToString("0.000")

                                                                    ' Outside automatic-with-info mode only an OK box
                                                                    ' appears. In that mode, any choice other than index
                                                                    ' 0 clears _Bearbeiten_Automatik_mit_Info, and the
                                                                    ' checks gated on that flag are skipped for the rest
                                                                    ' of the run.
                                                                    If _Bearbeiten_Automatik_mit_Info = False Then
                                                                        Messagebox_mit_Standardbuttons_anzeigen(meldung, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                                                    Else
                                                                        Dim iAntwort As Integer
                                                                        iAntwort = Messagebox_mit_Auswahlliste_anzeigen(meldung, 0,
                                                                                                                        {frmMesswerte_Editieren.msgtxt_Button_OK,
                                                                frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                                                                        If iAntwort <> 0 Then
                                                                            _Bearbeiten_Automatik_mit_Info = False
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

            End Select

            ' The code is read again, so a point just set to Ignorieren cannot match here. The
            ' control-point check gets the point's own LST and HST rather than the form defaults.
            Select Case Polar_neu.Punktcode_SelectedIndex

                Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt,
                    Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle,
                    Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle

                    ' This uses the same gate as the dialog above: outside editing, or in editing
                    ' only with automatic info.
                    If (_Bearbeiten_Modus = False) OrElse
                       (_Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) Then

                        'SRZ-Werte vorhanden
                        If SRZ_Werte_vorhanden() Then
                            ' As with averaging, a control point with X and Y both 0 is not
                            ' checked.
                            If Not (Polar_neu.X_Koordinate = 0 AndAlso Polar_neu.Y_Koordinate = 0) Then
                                If (_Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) OrElse
                                       wurde_aktueller_Punkt_geändert(Polar_alt, Polar_neu, True) Then

                                    Kontrollpunkt_Differenzen_prüfen(Polar_neu.PNR,
                                                               Polar_neu.LST,
                                                               Polar_neu.HST,
                                                               Polar_neu.Y_Koordinate,
                                                               Polar_neu.X_Koordinate,
                                                               Polar_neu.Z_Koordinate,
                                                               _Bearbeiten_Automatik_mit_Info)
                                End If
                            End If
                        End If
                    End If
            End Select

            ' Points without a number ("" or "0") are never stored. When alle_Punkte_Prüfen is
            ' False, the store call runs with no transaction begun or committed here.
            If Punktspeicher_updaten Then
                If Polar_neu.PNR <> "" AndAlso
               Polar_neu.PNR <> "0" Then

                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
                    Punkt_im_Punktspeicher_speichern(Polar_neu)
                    If alle_Punkte_Prüfen Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                End If
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Aktualisieren des Polarpunktes im Speicher!")
        End Try
    End Sub

    ''' <summary>
    ''' Counts list entries with this number and returns True as soon as a second one is found; an
    ''' empty list or a single match gives False. VB's "=" treats Nothing and "" as equal here.
    ''' </summary>
    Private Function PNR_mehrfach_in_Berechnung_vorhanden(PNR As String) As Boolean
        Dim PNR_Anzahl As Integer = 0
        For Index As Integer = 0 To _Polarpunkte.Count - 1
            If _Polarpunkte(Index).PNR = PNR Then
                PNR_Anzahl = PNR_Anzahl + 1
                If PNR_Anzahl > 1 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads the raw Text rather than Value and colors the number button red when a point with that
    ''' number is already found, and black otherwise.
    ''' </summary>
    Private Sub Neupunktnummer_vorhanden_prüfen()
        Dim PNR As String = txtPNR_N.Text
        Dim WP_Index As Integer = -1
        If Ermittle_Punkt_zu_PNR(PNR, WP_Index) IsNot Nothing Then
            'Ist schon im Speicher vorhanden
            cmdPNR_N.TextForeColor = Color.Red
        Else
            cmdPNR_N.TextForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Clicks are refused with a beep while a measurement runs, and when the line capture check
    ''' fails, so the displayed point is not saved or replaced in those cases.
    ''' </summary>
    Private Sub cmdLinksNeu_Click(sender As Object, e As EventArgs) Handles cmdLinksNeu.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        If Linienerfassung_prüfen() = False Then Exit Sub

        ' At the first point nothing happens, not even the save, so edits stay on screen until
        ' another action stores them.
        If Position_aktuell > 0 Then
            'Aktuellen Polarpunkt in Liste aktualisieren
            Angezeigten_Polarpunkt_in_Liste_aktualisieren()

            'Eins zurück
            Position_aktuell -= 1
            ' Display happens only after the index has moved, so the form shows the earlier point
            ' taken from _Polarpunkte.
            Aktuellen_Polarpunkt_anzeigen(False)
        End If
    End Sub

    Private Sub cmdRechtsNeu_Click(sender As Object, e As EventArgs) Handles cmdRechtsNeu.Click
        If Messung_läuft Then
            Beep()
            Exit Sub
        End If

        If Linienerfassung_prüfen() = False Then Exit Sub

        ' At the last index the click is ignored and the current edits are not written back here.
        If Position_aktuell < _Polarpunkte.Count - 1 Then
            Angezeigten_Polarpunkt_in_Liste_aktualisieren()

            'Eins weiter
            Position_aktuell += 1
            Aktuellen_Polarpunkt_anzeigen(False)
        End If
    End Sub

End Class
