' Imports a list of decoded exchange records into the project database: points, lines, labels,
' areas and key/value parameters. Punkte_und_Linien_speichern first splits the list by kind,
' optionally subtracts geoid heights, lets the user average points that occur more than once in
' the file, and then writes everything inside one database transaction. Existing points are
' matched by point number and handled according to the shared Überschreibmodus. Lines whose end
' numbers encode coordinates are tied to existing or newly created helper points. Labels and areas
' are compared with the database so unchanged ones are not stored twice. After the commit, the
' cached lists are reloaded, new position statuses are added to the project, and a summary is
' shown.
Imports NorbeTia.Schnittstellen
Imports System.Windows.Forms
Imports NorbeTia.Formeln
Imports NorbeTia.Basis.Funktionen

Partial Public NotInheritable Class Datenaustausch

#Region "Punkte und Linien speichern"
    ''' <summary>
    ''' Decodiert alle Punkte und Linien in der Import_Liste und speichert diese in die Datenbank
    ''' Ggf. fragen, ob Punkt überschrieben werden soll.
    ''' Returns False, wenn der Import abgebrochen wurde!
    ''' </summary>
    Private Shared Function Punkte_und_Linien_speichern(ByVal importierte_Daten As List(Of Import_Daten), Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing, Optional ByVal Undulation_anbringen As Boolean = False) As Boolean

        ' Called before any list work, ahead of the stopwatch, so the time it takes is not part of
        ' the duration shown in the final summary.
        GC_Release(100, 25)

        ' Measures the whole import up to the summary dialog, and the elapsed seconds are shown
        ' there with two decimals.
        Dim Stoppuhr As New Stopwatch
        Stoppuhr.Start()

        ' Declared outside the Try so it survives the split below; it is filled while sorting the
        ' records and evaluated only after all points, lines, labels and areas are written.
        Dim importierte_Parameter As New Dictionary(Of String, String)

        Try
            'Zuerst alle Punkte und Linien aus importierte_Daten in seperate Listen speichern
            'Es wird dabei in Punkte, Linien, Beschriftungen, Flächen und Parameter unterschieden
            Dim importierte_Linien As New List(Of Linie_aus_Datenbank)
            ' Labels and areas are collected as whole objects from the records, ready to be passed
            ' to the database setters later.
            Dim importierte_Beschriftungen As New List(Of Beschriftung_aus_Datenbank)
            Dim importierte_Flächen As New List(Of Fläche_aus_Datenbank)

            ' After this split, importierte_Daten holds only the records that carry none of Linie,
            ' Beschriftung, Fläche or Parametername, and these are treated as points from here on.
            If importierte_Daten.Count > 0 Then
                ' Runs backwards so RemoveAt never shifts an entry that has not been visited yet.
                ' A record with several parts set is classified by the first that is not Nothing,
                ' in the order Linie, Beschriftung, Fläche, Parametername.
                For i As Integer = importierte_Daten.Count - 1 To 0 Step -1
                    If importierte_Daten(i).Linie IsNot Nothing Then
                        importierte_Linien.Add(importierte_Daten(i).Linie)
                        importierte_Daten.RemoveAt(i)
                    ElseIf importierte_Daten(i).Beschriftung IsNot Nothing Then
                        importierte_Beschriftungen.Add(importierte_Daten(i).Beschriftung)
                        importierte_Daten.RemoveAt(i)
                    ElseIf importierte_Daten(i).Fläche IsNot Nothing Then
                        importierte_Flächen.Add(importierte_Daten(i).Fläche)
                        importierte_Daten.RemoveAt(i)
                    ElseIf importierte_Daten(i).Parametername IsNot Nothing Then
                        ' Because the loop runs from the end, a parameter name that occurs twice
                        ' keeps the value from the record that comes later in the list, and the
                        ' earlier one is dropped.
                        If Not importierte_Parameter.ContainsKey(importierte_Daten(i).Parametername) Then importierte_Parameter.Add(importierte_Daten(i).Parametername, importierte_Daten(i).Parameterwert)
                        importierte_Daten.RemoveAt(i)
                    End If
                Next
            End If

            ' The geoid database is opened only when undulation is requested, and it is closed
            ' again after all point records are adjusted.
            If Undulation_anbringen AndAlso Geoid_Höhen_SQLite.Geoid_DB_öffnen(Nothing) Then
                For i As Integer = 0 To importierte_Daten.Count - 1
                    With importierte_Daten(i)
                        ' A Z of 0 means the record has no height, so it stays 0. Any other Z has
                        ' the geoid value for its Y and X subtracted; for example Z 350.20 with a
                        ' returned value of 47.50 becomes 302.70.
                        If .Z <> 0 Then .Z -= Geoid_Höhen_SQLite.Geoid_Höhe(.Y, .X, False)
                    End With
                Next
                Geoid_Höhen_SQLite.Geoid_DB_schließen()
            End If

            ' Errors in the duplicate handling are reported here and the import goes on with the
            ' list as it stands at that moment, which may already have some duplicates removed.
            Try
                'Doppelte Punkte in der Importdatei anzeigen und eine Mittelung durchführen.
                If importierte_Daten.Count > 1 Then
                    'Kriterien für Mittelung: PNR und LST und HST müssen identisch sein.
                    importierte_Daten.Sort(AddressOf Sortieren_nach_PNR_LST_HST)

                    ' For a run of equal records only the indices before the last one are added.
                    ' For example, sorted records 10, 10, 10, 11 with the same LST and HST give
                    ' the indices 0 and 1, so index 2 stays as the kept record and 11 is
                    ' untouched.
                    Dim doppelte_Punkte_Indizes As New List(Of Integer)
                    ' Comparing only neighbours finds the duplicates that the sort by PNR, LST and
                    ' HST puts next to each other.
                    For i As Integer = 1 To importierte_Daten.Count - 1
                        If importierte_Daten(i).PNR = importierte_Daten(i - 1).PNR AndAlso
                           importierte_Daten(i).LST = importierte_Daten(i - 1).LST AndAlso
                           importierte_Daten(i).HST = importierte_Daten(i - 1).HST Then
                            doppelte_Punkte_Indizes.Add(i - 1)
                        End If
                    Next

                    ' Duplicates are removed in every overwrite mode, but only the fragen mode
                    ' offers the averaging dialog first; in the other modes the last record of
                    ' each run is kept unchanged.
                    If doppelte_Punkte_Indizes.Count > 0 Then
                        'Mittelung anbieten:
                        If Überschreibmodus = Überschreibmodus_Typ.fragen Then
                            Dim doppelte_Punkte_PNR As New List(Of Integer)
                            For Each i As Integer In doppelte_Punkte_Indizes
                                ' The first index of each run is collected once, so a run of
                                ' three equal records opens only one dialog.
                                If Not doppelte_Punkte_Indizes.Contains(i - 1) Then doppelte_Punkte_PNR.Add(i)
                            Next
                            ' Runs once per group of equal records, using the first index of that
                            ' group to read the shared PNR, LST and HST.
                            For Each idx As Integer In doppelte_Punkte_PNR
                                Dim pnr As String = importierte_Daten(idx).PNR
                                Dim dup_LST As String = importierte_Daten(idx).LST
                                Dim dup_HST As String = importierte_Daten(idx).HST
                                ' Each matching record contributes its Y, X and Z, so the dialog
                                ' receives all observations of the group, including the one that
                                ' will be kept.
                                Dim mittelungILage As New List(Of Lage)
                                Dim mittelungsHöhe As New List(Of Höhe)
                                For i As Integer = 0 To importierte_Daten.Count - 1
                                    ' Every record with this PNR, LST and HST goes into the
                                    ' dialog, matching how duplicates were detected.
                                    If importierte_Daten(i).PNR = pnr AndAlso importierte_Daten(i).LST = dup_LST AndAlso importierte_Daten(i).HST = dup_HST Then
                                        Dim ILage As New Lage
                                        Dim HHöhe As New Höhe
                                        ILage.Y = importierte_Daten(i).Y
                                        ILage.X = importierte_Daten(i).X
                                        HHöhe.ci = importierte_Daten(i).Z
                                        mittelungILage.Add(ILage)
                                        mittelungsHöhe.Add(HHöhe)
                                    End If
                                Next
                                'Mittelungsdialog anzeigen:
                                If mittelungILage.Count > 0 Then
                                    ' The shared form field is passed to Form_Dispose_x86 before
                                    ' each use, and a new frmMittelung is created whenever the
                                    ' field is Nothing afterwards.
                                    Form_Dispose_x86(myfrmMittelung)
                                    If myfrmMittelung Is Nothing Then myfrmMittelung = New frmMittelung
                                    myfrmMittelung.Initialisiere_Werte(pnr, mittelungILage, mittelungsHöhe)
                                    ' On OK the averaged Y, X and Z are copied into the record
                                    ' that stays after the removal below.
                                    If myfrmMittelung.ShowDialog = Windows.Forms.DialogResult.OK Then
                                        'Punktdaten sind in myfrmMittelung nun ausgerechnet
                                        For i As Integer = 0 To importierte_Daten.Count - 1
                                            ' The averaged values go only to the record that is
                                            ' not in doppelte_Punkte_Indizes, because all others
                                            ' are removed right after. Grouping here is by PNR,
                                            ' LST and HST, as in the duplicate detection.
                                            If importierte_Daten(i).PNR = pnr AndAlso importierte_Daten(i).LST = dup_LST AndAlso importierte_Daten(i).HST = dup_HST AndAlso Not doppelte_Punkte_Indizes.Contains(i) Then
                                                importierte_Daten(i).Y = myfrmMittelung.Mittel_Y
                                                importierte_Daten(i).X = myfrmMittelung.Mittel_X
                                                importierte_Daten(i).Z = myfrmMittelung.Mittel_Z
                                            End If
                                        Next
                                    Else
                                        ' Answering Yes returns False before any transaction is
                                        ' opened, so the database is not touched by the import at
                                        ' all.
                                        Dim result As MsgBoxResult
                                        result = Messagebox_mit_Standardbuttons_anzeigen("Import abbrechen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                                        If result = MsgBoxResult.Yes Then Return False
                                        ' Answering No continues the import and still copies the
                                        ' form's Mittel values into the kept record, exactly as in
                                        ' the OK branch.
                                        For i As Integer = 0 To importierte_Daten.Count - 1
                                            If importierte_Daten(i).PNR = pnr AndAlso importierte_Daten(i).LST = dup_LST AndAlso importierte_Daten(i).HST = dup_HST AndAlso Not doppelte_Punkte_Indizes.Contains(i) Then
                                                importierte_Daten(i).Y = myfrmMittelung.Mittel_Y
                                                importierte_Daten(i).X = myfrmMittelung.Mittel_X
                                                importierte_Daten(i).Z = myfrmMittelung.Mittel_Z
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If

                        'Nun die doppelten Punkte aus importierte_Daten entfernen
                        For i As Integer = doppelte_Punkte_Indizes.Count - 1 To 0 Step -1
                            importierte_Daten.RemoveAt(doppelte_Punkte_Indizes.Item(i))
                        Next
                    End If
                End If
            Catch ex As Exception
                ' The dialog reports the exception, and the records are then processed as they are
                ' after whatever steps already completed.
                Fehlerdialog(ex, "Fehler bei der Überprüfung auf doppelte Punkte in der Importdatei!")
            End Try

            ' The total over all four kinds is the basis for the progress steps, so points, lines,
            ' labels and areas all advance the same counter.
            Dim Anzahl_Elemente_Gesamt As Integer = importierte_Daten.Count + importierte_Linien.Count + importierte_Beschriftungen.Count + importierte_Flächen.Count
            'Liste mit allen zu ergänzenden LST erstellen
            Dim LSTBeinhaltet_in_importierbaren_Daten As New List(Of String)

            ' Schrittzähler is shared by the point, line, label, area and parameter loops and is
            ' reset to 0 after each PerformStep.
            Dim Schrittzähler As Integer

            If ctrlProgress IsNot Nothing Then
                ' The text counts only point records; the infotext is replaced later when lines,
                ' labels and areas are processed.
                Dim progressText As String = If(importierte_Daten.Count = 1, "werte einen Datensatz aus", "werte " & importierte_Daten.Count & " Punkte aus")
                ctrlProgress.Starten(ctrlProgress.Parent, ctrlProgress.ProgressBar1.Maximum, ctrlProgress.itmTitel.Label, progressText, False, True)
            End If


            ' Number of processed elements per progress step, computed from the total below.
            Dim Anteil As Integer

            ' These trimmed project defaults replace a blank LST or HST in the records, both when
            ' collecting the statuses and when writing positions and heights.
            Dim LST_Standard As String = Globale_Objekte.Parameter.LST.Trim
            Dim HST_Standard As String = Globale_Objekte.Parameter.HST.Trim

            'Merken, ob alle Punkte im Import den LST von Parameter.LST haben
            Dim nur_Standard_LST As Boolean = True

            ' Collects every distinct LST of the point records in order of first appearance, with
            ' blank values counted as the standard LST. Only point records feed this list, not
            ' lines, labels or areas.
            For i As Integer = 0 To importierte_Daten.Count - 1
                Dim Aktuelle_LST As String = importierte_Daten(i).LST.Trim
                If Aktuelle_LST = "" Then Aktuelle_LST = LST_Standard
                If Not LSTBeinhaltet_in_importierbaren_Daten.Contains(Aktuelle_LST) Then LSTBeinhaltet_in_importierbaren_Daten.Add(Aktuelle_LST)
                If Aktuelle_LST <> LST_Standard Then nur_Standard_LST = False
            Next

            ' About one progress step per 2 % of the elements. CInt rounds to the nearest even
            ' number, so 120 elements give 2.4 and a step every 2 elements, 75 give 1.5 and a step
            ' every 2, and fewer than 26 give 0, so every element triggers a step.
            Anteil = CInt(Anzahl_Elemente_Gesamt / 50)  '2% der Elemente bearbeitet -> PerformStep aufrufen

            ' Counts point records that reach the end of the loop body; helper points created for
            ' lines are not included.
            Dim Anzahl_aktualisierte_Punkte As Integer = 0

            Dim alle_Punkte_neu_eintragen As Boolean
            ' When the project has no points yet and the mode is fragen, the lookup by point
            ' number is skipped, because no record can match and every point is entered as new.
            alle_Punkte_neu_eintragen = (Punkte.Count = 0 AndAlso Überschreibmodus = Überschreibmodus_Typ.fragen)

            ' If nothing is left to import, for example a file with only parameters, no
            ' transaction starts, the parameters are not evaluated and the function ends with
            ' False.
            If importierte_Daten.Count > 0 OrElse importierte_Linien.Count > 0 OrElse importierte_Beschriftungen.Count > 0 OrElse importierte_Flächen.Count > 0 Then
                ' All writes up to the commit after the parameter evaluation belong to this
                ' transaction; the cancel and error paths commit it as well, so work done up to
                ' that point stays in the database.
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

                'Punkte:
                For i As Integer = 0 To importierte_Daten.Count - 1

                    Dim idComp = importierte_Daten(i)

                    ' Cancelling through the progress control leaves this loop; the line, label
                    ' and area sections are skipped by their own checks, the transaction is still
                    ' committed, and the function returns False at the end.
                    If ctrlProgress IsNot Nothing Then
                        Schrittzähler += 1
                        If Schrittzähler >= Anteil Then
                            ctrlProgress.PerformStep(Schrittzähler)
                            Schrittzähler = 0
                            If ctrlProgress.ist_abgebrochen Then
                                Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                Exit For
                            End If
                        End If
                    End If

                    ' Punkt_List_Index stays -1 when no point is found, and the same variable is
                    ' later passed to Punkt_Global_aktualisieren together with the found or new
                    ' point.
                    Dim Punkt_List_Index As Integer = -1
                    Dim Punkt_gefunden As Punkt = Nothing
                    If Not alle_Punkte_neu_eintragen Then Punkt_gefunden = Ermittle_Punkt_zu_PNR(idComp.PNR, Punkt_List_Index)

                    ' These hold the existing position and height with the status being imported;
                    ' when they stay Nothing, new entries are created further down.
                    Dim alte_DB_Lage As Lage = Nothing
                    Dim alte_DB_Höhe As Höhe = Nothing

                    'In Abhängigkeit der zuzuordnenden LST/HST-Status den gültigen Lagestatus/Höhenstatus zum Anfügen an den Punkt herausfinden
                    Dim existiert_Punkt As Boolean = (Punkt_gefunden IsNot Nothing)

                    ' A blank status in the record falls back to the project standard, so a record
                    ' without LST updates the position with the standard status.
                    Dim LST_zum_Eintragen As String = idComp.LST.Trim
                    If LST_zum_Eintragen = "" Then LST_zum_Eintragen = LST_Standard
                    Dim HST_zum_Eintragen As String = idComp.HST.Trim
                    If HST_zum_Eintragen = "" Then HST_zum_Eintragen = HST_Standard

                    ' Only the first entry with the target status that also has ist_Alt_Lage or
                    ' ist_Alt_Höhe set is chosen for overwriting; entries with that flag unset are
                    ' never picked here.
                    If Punkt_gefunden IsNot Nothing Then
                        'Prüfen, ob alte Lage oder Höhe mit diesem Status vorhanden ist, die überschrieben werden muss:
                        For i01 As Integer = 0 To Punkt_gefunden.Lagen.Count - 1
                            With Punkt_gefunden.Lagen.Item(i01)
                                If .Lagestatus = LST_zum_Eintragen AndAlso .ist_Alt_Lage Then
                                    alte_DB_Lage = Punkt_gefunden.Lagen.Item(i01)
                                    Exit For
                                End If
                            End With
                        Next
                        For i02 As Integer = 0 To Punkt_gefunden.Höhen.Count - 1
                            With Punkt_gefunden.Höhen.Item(i02)
                                If .Höhenstatus = HST_zum_Eintragen AndAlso .ist_Alt_Höhe Then
                                    alte_DB_Höhe = Punkt_gefunden.Höhen.Item(i02)
                                    Exit For
                                End If
                            End With
                        Next
                    End If

                    'Damit werden die alten Koordinaten behalten
                    If Überschreibmodus = Überschreibmodus_Typ.alt_beibehalten Then
                        If alte_DB_Lage IsNot Nothing Then
                            If alte_DB_Höhe IsNot Nothing Then Continue For
                            If idComp.Z = 0 OrElse idComp.HST = "" Then Continue For
                        End If
                    ElseIf Überschreibmodus = Überschreibmodus_Typ.fragen AndAlso Punkt_gefunden IsNot Nothing Then

                        ' The two lists are aligned by index: entry 0 is the database value and
                        ' entry 1 the imported one, and Nothing in the height list stands for a
                        ' missing height.
                        Dim mittelungILage As New List(Of Lage)
                        Dim mittelungsHöhe As New List(Of Höhe)

                        Dim mittelungsPunkt As New Lage
                        ' Without a stored position of the target status, the imported coordinates
                        ' fill entry 0 as well, so both position entries are identical.
                        If alte_DB_Lage IsNot Nothing Then
                            mittelungsPunkt.X = alte_DB_Lage.X
                            mittelungsPunkt.Y = alte_DB_Lage.Y
                            mittelungILage.Add(mittelungsPunkt)
                        Else
                            mittelungsPunkt.X = idComp.X
                            mittelungsPunkt.Y = idComp.Y
                            mittelungILage.Add(mittelungsPunkt)
                        End If

                        If alte_DB_Höhe IsNot Nothing Then
                            Dim mittelungsHPunkt As New Höhe
                            mittelungsHPunkt.ci = alte_DB_Höhe.ci
                            mittelungsHöhe.Add(mittelungsHPunkt)
                        Else
                            mittelungsHöhe.Add(Nothing)
                        End If

                        Dim mittelungsPunktNeu As New Lage
                        mittelungsPunktNeu.X = idComp.X
                        mittelungsPunktNeu.Y = idComp.Y
                        mittelungILage.Add(mittelungsPunktNeu)

                        ' A Z of 0 is treated as no height, the same rule the undulation step
                        ' uses.
                        If idComp.Z <> 0 Then
                            Dim mittelungsHPunktNeu As New Höhe
                            mittelungsHPunktNeu.ci = idComp.Z
                            mittelungsHöhe.Add(mittelungsHPunktNeu)
                        Else
                            mittelungsHöhe.Add(Nothing)
                        End If

                        'Mittelungsdialog anzeigen:
                        Form_Dispose_x86(myfrmMittelung)
                        If myfrmMittelung Is Nothing Then myfrmMittelung = New frmMittelung
                        myfrmMittelung.Initialisiere_Werte(idComp.PNR, mittelungILage, mittelungsHöhe)
                        ' The dialog appears only when one of the means computed from the two
                        ' entries differs from the imported X, Y or Z; otherwise the record is
                        ' written unchanged.
                        If idComp.X <> myfrmMittelung.Mittel_X OrElse idComp.Y <> myfrmMittelung.Mittel_Y OrElse idComp.Z <> myfrmMittelung.Mittel_Z Then
                            If myfrmMittelung.ShowDialog = Windows.Forms.DialogResult.OK Then
                                'importierte Punktdaten sind in myfrmMittelung nun ausgerechnet
                                idComp.X = myfrmMittelung.Mittel_X
                                idComp.Y = myfrmMittelung.Mittel_Y
                                idComp.Z = myfrmMittelung.Mittel_Z
                            Else
                                Dim result As MsgBoxResult
                                result = Messagebox_mit_Standardbuttons_anzeigen("Import abbrechen?", MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1, MessageBoxIcon.Question, CType(-1, MessageBoxDefaultButton))
                                ' A cancel here commits the points written so far and returns
                                ' False, so lines, labels, areas and parameters are not processed.
                                ' The earlier cancel in the duplicate check returns False before
                                ' any transaction starts, so nothing is written there. This point
                                ' is not counted in Anzahl_aktualisierte_Punkte.
                                If result = MsgBoxResult.Yes Then
                                    Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                                    Return False
                                End If
                                ' Declining to cancel still takes the form's Mittel values, just
                                ' like the OK branch.
                                idComp.X = myfrmMittelung.Mittel_X
                                idComp.Y = myfrmMittelung.Mittel_Y
                                idComp.Z = myfrmMittelung.Mittel_Z
                            End If
                        End If
                    End If

                    ' With alt_beibehalten, an existing point keeps its symbol code and ALKIS
                    ' attributes; in every other case they are overwritten by the record, and this
                    ' also applies to points created here.
                    If Überschreibmodus = Überschreibmodus_Typ.alt_beibehalten AndAlso Punkt_gefunden IsNot Nothing Then
                        'Keine Änderung am vorhandenen Punkt vornehmen --> Überspringen
                    Else
                        'Punktcodes schreiben:
                        If Punkt_gefunden Is Nothing Then
                            ' A fresh Punkt already holds at least one Lage, as the helper point
                            ' code below writes Lagen.Item(0) directly. Clearing the lists means
                            ' the new point carries only the position and height added from this
                            ' record.
                            Punkt_gefunden = New Punkt
                            Punkt_gefunden.Lagen.Clear()
                            Punkt_gefunden.Höhen.Clear()
                            Punkt_gefunden.Punktnummer = idComp.PNR
                        End If
                        Punkt_gefunden.Symbolcode = idComp.SY
                        Punkt_gefunden.ALKIS_Objektart = idComp.OA
                        Punkt_gefunden.ALKIS_Abmarkung = idComp.ABM
                    End If

                    'Lage:
                    If Überschreibmodus = Überschreibmodus_Typ.alt_beibehalten AndAlso alte_DB_Lage IsNot Nothing Then
                        'Alte Lage wird beibehalten
                    ElseIf Math.Abs(idComp.X) < 999999999 AndAlso Math.Abs(idComp.Y) < 999999999 Then
                        ' A new position gets the target status and ist_Alt_Lage = True, so a
                        ' later record with the same PNR and LST finds and overwrites it in the
                        ' search above.
                        If alte_DB_Lage Is Nothing Then
                            'Neue Lage erstellen: mittels LST_zum_Eintragen
                            alte_DB_Lage = New Lage
                            alte_DB_Lage.Lagestatus = LST_zum_Eintragen
                            alte_DB_Lage.ist_Alt_Lage = True
                            Punkt_gefunden.Lagen.Add(alte_DB_Lage)
                        End If
                        alte_DB_Lage.X = idComp.X
                        alte_DB_Lage.Y = idComp.Y
                        alte_DB_Lage.ALKIS_Description = idComp.DES
                        alte_DB_Lage.ALKIS_Genauigkeitsstufe = idComp.GST
                        alte_DB_Lage.ALKIS_Koordinatenstatus = idComp.KST
                        ' The LST after the blank-default above is tested here, so a record that
                        ' got the standard LST is checked too if the standard LST ends in 89.
                        If LST_zum_Eintragen.EndsWith("89") Then alte_DB_Lage.Y = Import_Y_Koordinate_bei_LST_489_prüfen(alte_DB_Lage.Y)
                    End If

                    'Höhe:
                    If Überschreibmodus = Überschreibmodus_Typ.alt_beibehalten AndAlso alte_DB_Höhe IsNot Nothing Then
                        'Alte Höhe wird beibehalten
                    ElseIf HST_zum_Eintragen.Trim <> "" AndAlso Math.Abs(idComp.Z) < 999999999 Then
                        If alte_DB_Höhe Is Nothing Then
                            'Neue Höhe erstellen: mittels HST_zum_Eintragen
                            If idComp.Z <> 0 OrElse idComp.HST <> "" Then
                                alte_DB_Höhe = New Höhe
                                alte_DB_Höhe.ist_Alt_Höhe = True
                                alte_DB_Höhe.Höhenstatus = HST_zum_Eintragen
                                Punkt_gefunden.Höhen.Add(alte_DB_Höhe)
                            End If
                        End If
                        If alte_DB_Höhe IsNot Nothing Then alte_DB_Höhe.ci = idComp.Z
                    End If

                    ' The second argument marks the point as new when no point with this number
                    ' existed before this record, including points created just above.
                    Punkt_Global_aktualisieren(Punkt_gefunden, Not existiert_Punkt, True, Punkt_List_Index)

                    Anzahl_aktualisierte_Punkte += 1
                Next

                'Linien abarbeiten:
                Dim Anzahl_aktualisierter_Linien As Integer = 0
                ' Skipped when the point loop was cancelled, so the summary then reports 0 lines.
                If ctrlProgress Is Nothing OrElse Not ctrlProgress.ist_abgebrochen Then

                    ' The counter is read once and keeps rising across all lines, so numbers
                    ' already taken in this run are not probed again.
                    Dim naechstmögliche_Hilfspunktnummer As Decimal = CDec(GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_StartPNR))

                    If importierte_Linien.Count > 0 AndAlso ctrlProgress IsNot Nothing Then
                        If importierte_Linien.Count = 1 Then
                            ctrlProgress.Init_Infotext("werte eine Linie aus")
                        Else
                            ctrlProgress.Init_Infotext("werte " & importierte_Linien.Count & " Linien aus")
                        End If
                        Application.DoEvents()
                    End If

                    'Punktnummern überprüfen, erforderlichenfalls Hilfspunkte erzeugen
                    For i As Integer = 0 To importierte_Linien.Count - 1
                        For i01 As Integer = 0 To 1
                            'Punktnummern in der Form Y.Y.X.X enthalten Koordinaten:
                            Dim Import_PNR As String
                            ' Both ends of a line pass through the same handling: i01 = 0 works on
                            ' PNR1 and i01 = 1 on PNR2.
                            If i01 = 0 Then Import_PNR = importierte_Linien(i).PNR1 Else Import_PNR = importierte_Linien(i).PNR2

                            ' Only point numbers with exactly three dots are read as coordinates;
                            ' every other PNR is stored as given.
                            If String_Zeichenhäufigkeit(Import_PNR, "."c) <> 3 Then Continue For

                            Dim XY() As String = Import_PNR.Split(CChar("."))

                            Dim Koordinate As String = XY(0) & "," & XY(1)
                            Dim Koordinate_für_Schleife As String = XY(2) & "," & XY(3)

                            Dim Y_zu_vergleichen As Double = Convert.ToDouble(Koordinate)
                            Dim X_zu_vergleichen As Double = Convert.ToDouble(Koordinate_für_Schleife)
                            Dim ExistierendePunktnr As String = ""
                            Dim KoordinatenPNR_gefunden As Boolean = True

                            If KoordinatenPNR_gefunden Then
                                'Prüfen, ob bereits ein Punkt mit identischer Koordinate existiert:
                                'Wenn ja, dann einfach diesen als Start- bzw. Endpunkt verwenden. Der Punkt muss denselben LST wie Parameter.LST haben!
                                For i02 As Integer = 0 To Punkte.Count - 1
                                    For i03 As Integer = 0 To Punkte.Item(i02).Lagen.Count - 1
                                        If Punkte.Item(i02).Lagen.Item(i03).Y = Y_zu_vergleichen AndAlso Punkte.Item(i02).Lagen.Item(i03).X = X_zu_vergleichen Then
                                            If Not Punkte.Item(i02).Lagen.Item(i03).ist_Alt_Lage OrElse Punkte.Item(i02).Lagen.Item(i03).Lagestatus <> LST_Standard Then Exit For
                                            ExistierendePunktnr = Punkte.Item(i02).Punktnummer
                                            Exit For
                                        End If
                                    Next
                                    If ExistierendePunktnr <> "" Then Exit For
                                Next
                            End If

                            If ExistierendePunktnr <> "" Then
                                'Punkt existiert bereits und wird einfach als Start- bzw. Endpunkt der Linie zugeordnet
                                If i01 = 0 Then importierte_Linien(i).PNR1 = ExistierendePunktnr Else importierte_Linien(i).PNR2 = ExistierendePunktnr
                            Else
                                'neuen Hilfspunkt erstellen und diesen auch abspeichern
                                'Passende Punktnummer finden:
                                Dim KommissionsPunkt_Punktnummer As String = ""
                                ' Tries consecutive numbers from the counter until
                                ' Ermittle_Punkt_zu_PNR finds no point. The counter itself moves
                                ' on only for taken numbers, and the increment after creation
                                ' moves it past the number just used.
                                Do
                                    Dim PNR_string As String = CStr(naechstmögliche_Hilfspunktnummer)
                                    Dim Punkt_ist_vorhanden_zu_PNR As Integer = -1
                                    Dim Hilfspunkt_vorhanden As Punkt = Ermittle_Punkt_zu_PNR(PNR_string, Punkt_ist_vorhanden_zu_PNR)
                                    If Hilfspunkt_vorhanden Is Nothing Then
                                        KommissionsPunkt_Punktnummer = CStr(naechstmögliche_Hilfspunktnummer)
                                    Else
                                        naechstmögliche_Hilfspunktnummer += 1
                                    End If
                                Loop Until KommissionsPunkt_Punktnummer <> ""

                                'Hilfspunkt neu anlegen:
                                Dim KommissionsObjekt As New Punkt

                                ' A helper point gets exactly one position of the standard LST,
                                ' marked as ist_Alt_Lage so it can be found by the coordinate
                                ' search above for later line ends at the same spot.
                                KommissionsObjekt.Punktnummer = KommissionsPunkt_Punktnummer
                                KommissionsObjekt.Symbolcode = "9998"
                                KommissionsObjekt.Lagen.Item(0).Lagestatus = LST_Standard
                                KommissionsObjekt.Lagen.Item(0).ist_Alt_Lage = True
                                KommissionsObjekt.Lagen.Item(0).Y = Y_zu_vergleichen
                                KommissionsObjekt.Lagen.Item(0).X = X_zu_vergleichen
                                ' The value read from the INI file is assigned as the accuracy
                                ' level of the helper point's position.
                                KommissionsObjekt.Lagen.Item(0).ALKIS_Genauigkeitsstufe = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_GST)

                                naechstmögliche_Hilfspunktnummer += 1
                                ' Registered as a new point with list index -1, so the coordinate
                                ' search for the next line end sees it if the global point list it
                                ' updates is Punkte.
                                Punkt_Global_aktualisieren(KommissionsObjekt, True, True, -1)

                                'Nun die Linie so zuordnen, daß jeweils der Hilfspunkt als Start- bzw. Endpunkt der Linie fungiert:
                                If i01 = 0 Then importierte_Linien(i).PNR1 = KommissionsObjekt.Punktnummer Else importierte_Linien(i).PNR2 = KommissionsObjekt.Punktnummer

                            End If
                        Next

                        'Linie speichern:
                        Globale_Objekte.SQL_Datenbankzugriff.setLinie(importierte_Linien(i), False)

                        Anzahl_aktualisierter_Linien += 1

                        If ctrlProgress IsNot Nothing Then
                            Schrittzähler += 1
                            If Schrittzähler >= Anteil Then
                                ctrlProgress.PerformStep(Schrittzähler)
                                Schrittzähler = 0
                                If ctrlProgress.ist_abgebrochen Then
                                    Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

                'Beschriftungen abarbeiten
                Dim Anzahl_aktualisierter_Beschriftungen As Integer = 0
                Dim vorhandene_Beschriftungen As New List(Of Beschriftung_aus_Datenbank)
                If ctrlProgress Is Nothing OrElse Not ctrlProgress.ist_abgebrochen Then

                    'existierende Beschriftungen aus der Datenbank abrufen:
                    If importierte_Beschriftungen.Count > 0 Then
                        ' The existing labels are read once; the list is extended and trimmed in
                        ' the loop, so the comparison also covers labels stored earlier in this
                        ' run.
                        vorhandene_Beschriftungen = Globale_Objekte.SQL_Datenbankzugriff.getBeschriftungen(Nothing)
                        If ctrlProgress IsNot Nothing Then
                            If importierte_Beschriftungen.Count = 1 Then
                                ctrlProgress.Init_Infotext("werte eine Beschriftung aus")
                            Else
                                ctrlProgress.Init_Infotext("werte " & importierte_Beschriftungen.Count & " Beschriftungen aus")
                            End If
                            Application.DoEvents()
                        End If
                        'Loop rückwärts
                        For i As Integer = importierte_Beschriftungen.Count - 1 To 0 Step -1

                            Dim muss_gespeichert_werden As Boolean = True

                            For i02 As Integer = 0 To vorhandene_Beschriftungen.Count - 1

                                ' A label counts as the same object when Y, X and Text match;
                                ' Winkel and Art then decide whether it has changed.
                                If i02 <= vorhandene_Beschriftungen.Count - 1 AndAlso
                                   vorhandene_Beschriftungen.Item(i02).Y = importierte_Beschriftungen.Item(i).Y AndAlso
                                   vorhandene_Beschriftungen.Item(i02).X = importierte_Beschriftungen.Item(i).X AndAlso
                                   vorhandene_Beschriftungen.Item(i02).Text = importierte_Beschriftungen.Item(i).Text Then
                                    'Prüfen, ob überhaupt eine Änderung vorhanden ist:
                                    If vorhandene_Beschriftungen.Item(i02).Winkel = importierte_Beschriftungen.Item(i).Winkel AndAlso
                                        vorhandene_Beschriftungen.Item(i02).Art = importierte_Beschriftungen.Item(i).Art Then muss_gespeichert_werden = False 'keine Änderung vorhanden
                                    If Not muss_gespeichert_werden Then Exit For
                                    'Geänderte Beschriftung: alte Beschriftung löschen
                                    If vorhandene_Beschriftungen.Item(i02).ID > 0 Then
                                        Globale_Objekte.SQL_Datenbankzugriff.deleteBeschriftung(vorhandene_Beschriftungen.Item(i02).ID)
                                        vorhandene_Beschriftungen.RemoveAt(i02)
                                    End If
                                    Exit For
                                End If
                            Next

                            If muss_gespeichert_werden Then
                                Globale_Objekte.SQL_Datenbankzugriff.setBeschriftung(importierte_Beschriftungen.Item(i), False)
                                ' Adding the saved label lets later imported labels with the same
                                ' values be recognised as unchanged.
                                vorhandene_Beschriftungen.Add(importierte_Beschriftungen.Item(i))
                                Anzahl_aktualisierter_Beschriftungen += 1
                            End If

                            If ctrlProgress IsNot Nothing Then
                                Schrittzähler += 1
                                If Schrittzähler >= Anteil Then
                                    ctrlProgress.PerformStep(Schrittzähler)
                                    Schrittzähler = 0
                                    If ctrlProgress.ist_abgebrochen Then
                                        Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                'Flächen abarbeiten
                Dim Anzahl_aktualisierter_Flächen As Integer = 0
                Dim vorhandene_Flächen As New List(Of Fläche_aus_Datenbank)
                If ctrlProgress Is Nothing OrElse Not ctrlProgress.ist_abgebrochen Then

                    'existierende Flächen aus der Datenbank abrufen:
                    If importierte_Flächen.Count > 0 Then
                        ' Read once from the database; saved areas are added to this list, so an
                        ' identical area that occurs twice in the file is stored only once.
                        vorhandene_Flächen = Globale_Objekte.SQL_Datenbankzugriff.getFlächen(Nothing)
                        If ctrlProgress IsNot Nothing Then
                            If importierte_Flächen.Count = 1 Then
                                ctrlProgress.Init_Infotext("werte eine Fläche aus")
                            Else
                                ctrlProgress.Init_Infotext("werte " & importierte_Flächen.Count & " Flächen aus")
                            End If
                            Application.DoEvents()
                        End If
                        'Loop rückwärts
                        'Im Falle von Flächen wird auf die Löschung verzichtet
                        For i As Integer = importierte_Flächen.Count - 1 To 0 Step -1
                            Dim muss_gespeichert_werden As Boolean = True
                            For i02 As Integer = 0 To vorhandene_Flächen.Count - 1
                                ' Areas are compared by vertex count, Art and then each X and Y in
                                ' order. The same outline starting at a different vertex or
                                ' running in the other direction counts as a different area and is
                                ' stored in addition.
                                If vorhandene_Flächen.Item(i02).X.Count = importierte_Flächen.Item(i).X.Count AndAlso
                                    vorhandene_Flächen.Item(i02).Y.Count = importierte_Flächen.Item(i).Y.Count AndAlso
                                    vorhandene_Flächen.Item(i02).Art = importierte_Flächen.Item(i).Art Then
                                    'Prüfen, ob überhaupt eine Änderung vorhanden ist:
                                    Dim x_Werte_identisch As Boolean = True
                                    For i03 As Integer = 0 To vorhandene_Flächen.Item(i02).X.Count - 1
                                        If vorhandene_Flächen.Item(i02).X(i03) <> importierte_Flächen.Item(i).X(i03) Then
                                            x_Werte_identisch = False 'Abweichung
                                            Exit For
                                        End If
                                    Next
                                    If x_Werte_identisch Then
                                        'x-Werte stimmen überein, nun y-Werte vergleichen:
                                        Dim y_Werte_identisch As Boolean = True
                                        For i03 As Integer = 0 To vorhandene_Flächen.Item(i02).Y.Count - 1
                                            If vorhandene_Flächen.Item(i02).Y(i03) <> importierte_Flächen.Item(i).Y(i03) Then
                                                y_Werte_identisch = False 'Abweichung
                                                Exit For
                                            End If
                                        Next
                                        If y_Werte_identisch Then
                                            'x- und y-Werte stimmen überein --> Fläche ist bereits vorhanden
                                            muss_gespeichert_werden = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            If muss_gespeichert_werden Then
                                Globale_Objekte.SQL_Datenbankzugriff.setFläche(importierte_Flächen.Item(i), False)
                                vorhandene_Flächen.Add(importierte_Flächen.Item(i))
                                Anzahl_aktualisierter_Flächen += 1
                            End If

                            If ctrlProgress IsNot Nothing Then
                                Schrittzähler += 1
                                If Schrittzähler >= Anteil Then
                                    ctrlProgress.PerformStep(Schrittzähler)
                                    Schrittzähler = 0
                                    If ctrlProgress.ist_abgebrochen Then
                                        Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                'Parameter aus der Importdatei auswerten:
                Dim mrw_param As Double = 0
                Dim mhw_param As Double = 0
                ' Keys are compared in lower case, so LAND, Land and land are all read; unknown
                ' keys are ignored but still advance the progress counter.
                If importierte_Parameter.Count > 0 Then
                    For Each Paramwert As String In importierte_Parameter.Keys
                        Dim Zugriffsparam As String = importierte_Parameter(Paramwert)
                        Dim Param_kleins As String = Paramwert.ToLower
                        ' The value is upper-cased and accepted only when it is one of the sixteen
                        ' listed two-letter codes; any other value leaves Bundesland unchanged.
                        If Param_kleins = "land" Then
                            Select Case Zugriffsparam.ToUpper
                                Case "BW", "BY", "BE", "BB", "HB", "HH", "HE", "MV", "NI", "NW", "RP", "SL", "SN", "ST", "SH", "TH"
                                    Globale_Objekte.Parameter.Bundesland = Zugriffsparam.ToUpper
                            End Select
                        ElseIf Param_kleins = "mrw" Then
                            mrw_param = Convert.ToDouble(Zugriffsparam)
                        ElseIf Param_kleins = "mgh" Then
                            mhw_param = Convert.ToDouble(Zugriffsparam)
                        End If

                        If ctrlProgress IsNot Nothing Then
                            Schrittzähler += 1
                            If Schrittzähler >= Anteil Then
                                ctrlProgress.PerformStep(Schrittzähler)
                                Schrittzähler = 0
                                If ctrlProgress.ist_abgebrochen Then
                                    Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If


                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.Init_Infotext("speichere Daten...")
                    Application.DoEvents()
                End If


                ' The commit happens even after a cancel through the progress control, so all
                ' elements processed up to then stay stored.
                Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
                Globale_Objekte.SQL_Datenbankzugriff.Vacuum()
                ' The cached lines, labels and areas are reloaded only for the kinds that actually
                ' got new entries; areas also need Grafik_Flächen_initialisieren after the reload.
                If Anzahl_aktualisierter_Linien > 0 Then
                    Linien_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getLinien(Nothing, False)
                End If
                If Anzahl_aktualisierter_Beschriftungen > 0 Then
                    Beschriftungen_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getBeschriftungen(Nothing)
                End If

                If Anzahl_aktualisierter_Flächen > 0 Then
                    Flächen_aus_DB = Globale_Objekte.SQL_Datenbankzugriff.getFlächen(Nothing)
                    Grafik_Flächen_initialisieren()
                End If
                Dim LST_erfolgreich_erkannt_aber_nicht_vorhanden As Integer = 0
                'neue LSTs aus der Importdatei, sofern diese nicht bereits vorhanden sind, dem Projekt hinzufügen
                For Each LST_aus_Importdatei As String In LSTBeinhaltet_in_importierbaren_Daten
                    Dim LST_schon_vorhanden As Boolean = False
                    For Each ls As Lagestatus In Globale_Objekte.Parameter.Lagestati
                        If ls.LST.Trim = LST_aus_Importdatei.Trim Then
                            LST_schon_vorhanden = True
                            Exit For
                        End If
                    Next

                    If Not LST_schon_vorhanden Then
                        ' The file's mrw and mgh values go only to the first LST added; they are
                        ' reset to 0 afterwards, so any further new LST is added with 0 for both.
                        LST_zum_Projekt_hinzu(LST_aus_Importdatei, True, mrw_param, mhw_param)
                        mrw_param = 0
                        mhw_param = 0

                        LST_erfolgreich_erkannt_aber_nicht_vorhanden += 1
                    ElseIf LST_aus_Importdatei = "489" Then
                        'Bei vorhandenem LST die Parameter korrigieren
                        For Each ls As Lagestatus In Globale_Objekte.Parameter.Lagestati
                            If ls.LST.Trim = LST_aus_Importdatei.Trim Then
                                Select Case ls.Abbildungsvorschrift
                                    Case Lagestatus.Abbildungsvorschriften.GK, Lagestatus.Abbildungsvorschriften.UTM
                                        ls.mittlerer_Rechtswert = CDbl(Mittlerer_Rechtswert_zu_LST(LST_aus_Importdatei, "", 0, Nothing, 0))
                                        ls.mittlere_Gelände_Höhe = Mittlere_Geländehöhe_zu_HST(Globale_Objekte.Parameter.HST, 0, Nothing)
                                End Select
                                Call Globale_Objekte.Parameter.Lagestati_Speichern()
                                'WICHTIG: erforderlich, da sonst lediglich Lagestati.item(x)-Eigenschaft noch den alten Wert enthält!
                                Call Globale_Objekte.Parameter.Lagestati_Laden()
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' The summary counts only the elements written by this import, not the helper
                ' points or parameters.
                Stoppuhr.Stop()
                Messagebox_mit_Standardbuttons_anzeigen("Importvorgang beendet!" & Environment.NewLine & Environment.NewLine _
                                                        & "aktualisierte Punkte: " & CStr(Anzahl_aktualisierte_Punkte) & Environment.NewLine _
                                                        & "aktualisierte Linien: " & CStr(Anzahl_aktualisierter_Linien) & Environment.NewLine _
                                                        & "aktualisierte Beschriftungen: " & CStr(Anzahl_aktualisierter_Beschriftungen) & Environment.NewLine _
                                                        & "aktualisierte Flächen: " & CStr(Anzahl_aktualisierter_Flächen) & Environment.NewLine & Environment.NewLine _
                                                        & "Dauer: " & (Stoppuhr.ElapsedMilliseconds / 1000).ToString("0.00") & " Sek.",
                                                        MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))

                If LST_erfolgreich_erkannt_aber_nicht_vorhanden > 0 Then
                    Messagebox_mit_Standardbuttons_anzeigen(If(LST_erfolgreich_erkannt_aber_nicht_vorhanden = 1, "Ein neuer LST wurde dem Projekt hinzugefügt.",
                                                               LST_erfolgreich_erkannt_aber_nicht_vorhanden & " LSTs wurden dem Projekt hinzugefügt.") _
                                                            & Environment.NewLine & Environment.NewLine _
                                                            & "Bitte überprüfen Sie nun die LST-Parameter in den Projekteinstellungen.",
                                                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    ' Only when the points used more than one LST or a non-standard one does the
                    ' project LST switch to the first collected LST, which can still be the
                    ' standard one if it came first.
                    If Not nur_Standard_LST Then Globale_Objekte.Parameter.LST = LSTBeinhaltet_in_importierbaren_Daten.Item(0).Trim
                    Cursor_Default()
                    ' The parameter dialog opens right after the notice, so the user can check the
                    ' newly added statuses.
                    myfrmParameter.ShowDialog()
                End If

                ' A cancel through the progress control returns False even though the processed
                ' part is committed.
                If ctrlProgress IsNot Nothing Then Return Not ctrlProgress.ist_abgebrochen
                Return True
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Datenaustausch (Import)")
            ' After an error, work already written in the open transaction is committed, not
            ' discarded, and the function returns False.
            If Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try
        ' Reached after an error or when no points, lines, labels or areas were left to import.
        Return False
    End Function
#End Region

End Class
