''' <summary>
''' Creates a new project database from a GEO8 export file and fills it with the file's points,
''' lines, labels, areas, parameters and position statuses. Importiere prepares the target file and
''' the database connection. It then hands the read records to Punkte_speichern, which splits them
''' by kind and writes them inside one transaction. Every point written during the run is kept in
''' _Punkte, which is the lookup list for merging records with the same number and for reusing line
''' endpoints. Position statuses collected from the points are resolved against LST.xml by
''' LST_zum_Projekt_hinzu and written after the commit.
''' </summary>
Public NotInheritable Class Import_neues_Projekt

    Private _DB As SQL_Datenbank
    Private _DB_Zugriff As SQL_Datenbankzugriff
    ''' <summary>
    ''' Every point written in this run, in the order it was added; the PNR lookup, the line
    ''' endpoint reuse and the mean value calculations all search this list.
    ''' </summary>
    Private _Punkte As New List(Of Punkt)
    ''' <summary>
    ''' Last non-empty height status seen in the import; it is later used to compute the mean ground
    ''' height for GK/UTM position statuses.
    ''' </summary>
    Dim _Default_HST As String = ""

    ''' <summary>
    ''' Ensures the demo limit message appears once while the limit holds; it is reset as soon as a
    ''' point is added below the limit.
    ''' </summary>
    Private _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt As Boolean


#Region "Import"
    Public Sub Importiere(Importdatei As String, ParentForm As Form,
                          Optional ctrlProgress As ctrlBitteWarten = Nothing,
                          Optional Projektname As String = "")


        ' A missing import file ends the call without a progress display or cursor change.
        If IO.File.Exists(Importdatei) = False Then Exit Sub
        Dim IPFile As New IO.FileInfo(Importdatei)

        Cursor_Waitcursor()

        ' Without a caller-supplied progress control a private one is made; either way it is
        ' stopped and disposed at Abschluss.
        If ctrlProgress Is Nothing Then
            ctrlProgress = New ctrlBitteWarten
        End If
        ctrlProgress.Starten(ParentForm, 1, "erstelle '" & IPFile.Name & "'", "initialisiere Datenbank...", False, False)

        Datum_aktualisieren_ImEx()

        Dim importierte_Daten As List(Of Datenaustausch.Import_Daten)
        Dim temp_Datenbank As String
        ' With no project name given, the target is "<import file name>.db" in DatenPfad and any
        ' file already there is removed first; a caller-supplied name is used as is, without
        ' deleting.
        If Projektname.Trim = "" Then
            Projektname = IO.Path.Combine(DatenPfad, IPFile.Name.Substring(0, IPFile.Name.Length - IPFile.Extension.Length) & ".db")
            If IO.File.Exists(Projektname) Then
                Try
                    Global.NorbeTia.Basis.Funktionen.RemoveWriteProtection(Projektname)
                    IO.File.Delete(Projektname)
                Catch ex As Exception
                    ' Aborts the whole import rather than writing into a project that could not be
                    ' removed.
                    Fehlerdialog(ex, "Das vorhandene Projekt '" & Projektname & "' konnte nicht gelöscht werden!" & System.Environment.NewLine &
                                     "Die Neuanlage des Projektes wird abgebrochen.")
                    GoTo Abschluss
                End Try
            End If
        End If

        ' The temp file next to the project marks an open project or a leftover backup; its
        ' presence blocks the import so nothing is overwritten.
        temp_Datenbank = Projektname.Substring(0, Projektname.LastIndexOf(".")) & Globale_Objekte.TempDateiendung
        If IO.File.Exists(temp_Datenbank) Then
            Messagebox_mit_Standardbuttons_anzeigen("Entweder ist das Projekt gerade geöffnet oder es liegt noch eine Sicherungsdatei vor." & System.Environment.NewLine & System.Environment.NewLine &
                                                    "Die Neuanlage wird sicherheitshalber abgebrochen." & System.Environment.NewLine & System.Environment.NewLine &
                                                    "=> um den Import zu erzwingen, löschen Sie ggf. die Datei '" & temp_Datenbank & "'",
                                                    MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
            GoTo Abschluss
        End If

        _DB = New SQL_Datenbank
        _DB_Zugriff = New SQL_Datenbankzugriff(_DB)
        ' Creates and opens the database at the project path, wiring it to the access object used
        ' by all later writes.
        _DB.Init_Datenbank(Projektname, Nothing, _DB_Zugriff, True)
        With _DB
            ' In-memory journal and synchronous OFF speed up the bulk insert in SQLite, at the
            ' cost of durability if the process stops mid-import.
            .PRAGMA_Journal_Mode(SQL_Datenbank.Option_Journal_Mode.MEMORY)
            .PRAGMA_synchronous(SQL_Datenbank.Option_Synchronous.OFF)
        End With

        ctrlProgress.Starten(ParentForm, 1, "erstelle '" & IPFile.Name & "'", "lese Punkte...", False, False)
        importierte_Daten = Datenaustausch.Geo8.Lese_Geo8_Exportdatei(Importdatei, 0, Nothing)
        If importierte_Daten IsNot Nothing Then
            ' Progress maximum is the record count minus one; Punkte_speichern reports steps
            ' against it.
            ctrlProgress.Starten(ParentForm, importierte_Daten.Count - 1, "erstelle '" & IPFile.Name & "'", "werte " & importierte_Daten.Count & " Datensätze aus", False, False)
            ' On success the source file is deleted, but kept while a debugger is attached; a
            ' failed delete is ignored.
            If Punkte_speichern(importierte_Daten, ctrlProgress) Then
                Try
                    If Not Debugger.IsAttached Then IO.File.Delete(Importdatei)
                Catch ex As Exception
                End Try
            End If
        End If

        ' Vacuum runs for both success and failure, before the connections close.
        _DB_Zugriff.Vacuum()

        _DB.Schließe_Verbindungen(False)
        _DB = Nothing

        ' When the file could not be read, the freshly created database is deleted; the pause and
        ' message pumping give the closed connections time to release the file first.
        If importierte_Daten Is Nothing Then
            Try
                Application.DoEvents()
                Threading.Thread.Sleep(1000)
                Application.DoEvents()
                Global.NorbeTia.Basis.Funktionen.RemoveWriteProtection(Projektname)
                IO.File.Delete(Projektname)
            Catch ex As Exception
            End Try
        End If

Abschluss:
        ' Runs on every path after the start, including the early aborts, so a caller-supplied
        ' progress control is disposed here too.
        ctrlProgress.Stoppen()
        ctrlProgress.Dispose()

        Cursor_Default()

    End Sub

    ''' <summary>
    ''' Writes all imported records into the open database and returns True only when the list is
    ''' non-empty and no exception occurs. Points come first, then lines (which may create helper
    ''' points), labels, areas and parameters, all inside one transaction. Position statuses are
    ''' written after the commit. The list passed in is changed: non-point records are removed and
    ''' the rest is sorted.
    ''' </summary>
    Private Function Punkte_speichern(importierte_Daten As List(Of Datenaustausch.Import_Daten), Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As Boolean

        ' Shared step counter across all phases; it is flushed to the progress control whenever it
        ' reaches Progressschritt_Anzahl.
        Dim progr_i As Integer

        Try

            Dim importiertes_Projekt_hat_nur_eine_Lage_pro_Punkt As Boolean

            Dim Lagestati_Liste As New List(Of String)
            Dim Linien As New List(Of Linie_aus_Datenbank)
            Dim Beschriftungen As New List(Of Beschriftung_aus_Datenbank)
            Dim Flächen As New List(Of Fläche_aus_Datenbank)
            Dim Parameter As New Dictionary(Of String, String)
            ' Based on the full record count before non-point records are removed; Integer
            ' conversion rounds, so 250 records give 12.5 → 12, and fewer than 10 records give 0,
            ' so every item triggers a step.
            Dim Progressschritt_Anzahl As Integer = importierte_Daten.Count / 20

            If importierte_Daten.Count > 0 Then

                '   IMPORT-Daten abwickeln

                If importierte_Daten.Count > 0 Then
                    '!   separate Linien, Beschriftungen und Flächen aus dieser Liste entfernen und anhängen
                    For i = importierte_Daten.Count - 1 To 0 Step -1
                        ' Walks backwards so RemoveAt does not shift entries not yet visited; the
                        ' extracted lists therefore hold their items in reverse file order.
                        If importierte_Daten(i).Linie IsNot Nothing Then
                            Linien.Add(importierte_Daten(i).Linie)
                            importierte_Daten.RemoveAt(i)
                        ElseIf importierte_Daten(i).Beschriftung IsNot Nothing Then
                            Beschriftungen.Add(importierte_Daten(i).Beschriftung)
                            importierte_Daten.RemoveAt(i)
                        ElseIf importierte_Daten(i).Fläche IsNot Nothing Then
                            Flächen.Add(importierte_Daten(i).Fläche)
                            importierte_Daten.RemoveAt(i)
                        ElseIf importierte_Daten(i).Parametername IsNot Nothing Then
                            ' Because the scan runs from the end, the first key seen is the last
                            ' occurrence in the file, so for duplicate parameter names the later
                            ' value wins.
                            If Parameter.ContainsKey(importierte_Daten(i).Parametername) = False Then
                                Parameter.Add(importierte_Daten(i).Parametername, importierte_Daten(i).Parameterwert)
                            End If
                            importierte_Daten.RemoveAt(i)
                        End If
                    Next
                End If

                If ctrlProgress IsNot Nothing Then
                    If importierte_Daten.Count = 1 Then
                        ctrlProgress.Init_Infotext("importiere einen Punkt")
                    Else
                        ctrlProgress.Init_Infotext("importiere " & importierte_Daten.Count & " Punkte")
                    End If
                    Application.DoEvents()
                End If

                ' The flag becomes True when at least two point records share a PNR; only then is
                ' each record looked up among the already written points so later records merge
                ' into the earlier point.
                importiertes_Projekt_hat_nur_eine_Lage_pro_Punkt = False
                If importierte_Daten.Count > 1 Then
                    ' Sorting makes equal PNRs neighbours, so a single pass over adjacent pairs
                    ' finds any duplicate.
                    importierte_Daten.Sort(Function(p1, p2) p1.PNR.CompareTo(p2.PNR))
                    For vergleichs_index = 1 To importierte_Daten.Count - 1
                        If importierte_Daten(vergleichs_index).PNR = importierte_Daten(vergleichs_index - 1).PNR Then
                            importiertes_Projekt_hat_nur_eine_Lage_pro_Punkt = True
                            Exit For
                        End If
                    Next
                End If


                '   Verfügbare Lagestati ermitteln
                For i = 0 To importierte_Daten.Count - 1
                    Dim LST As String = importierte_Daten(i).LST.Trim
                    ' Distinct non-blank statuses in sorted-PNR order; the first one becomes the
                    ' status for line helper points.
                    If LST <> "" AndAlso Lagestati_Liste.Contains(LST) = False Then Lagestati_Liste.Add(LST)
                Next


                ' One transaction covers points, lines, labels, areas and parameters; it is
                ' committed before the position statuses are written.
                _DB_Zugriff.Transaction_Begin()

                '*******************************************************************************************
                '   Punkte hinzufügen und in DB-Schreiben
                '*******************************************************************************************
                For i = 0 To importierte_Daten.Count - 1
                    Dim P As Punkt
                    Dim Punkt_existiert_bereits As Boolean

                    With importierte_Daten(i)

                        If ctrlProgress IsNot Nothing Then
                            progr_i += 1
                            If progr_i >= Progressschritt_Anzahl Then
                                ctrlProgress.PerformStep(progr_i)
                                progr_i = 0
                            End If
                        End If

                        Dim L As Lage = Nothing
                        Dim H As Höhe = Nothing

                        '   IMPORT in bestehenden Punkt?
                        If importiertes_Projekt_hat_nur_eine_Lage_pro_Punkt Then
                            ' Only points already written earlier in this loop can be found, so
                            ' the first record of a PNR always creates the point.
                            P = Ermittle_Punkt_zu_PNR(.PNR)
                            Punkt_existiert_bereits = Not P Is Nothing
                        Else
                            P = Nothing
                            Punkt_existiert_bereits = False
                        End If

                        If Punkt_existiert_bereits Then
                            For j = 0 To P.Lagen.Count - 1
                                ' In a merged point, an existing old position with the same status
                                ' is reused, so its coordinates are overwritten instead of a
                                ' second position being added.
                                If P.Lagen(j).Lagestatus = .LST AndAlso P.Lagen(j).ist_Alt_Lage Then
                                    L = P.Lagen(j)
                                    Exit For
                                End If
                            Next
                            For j = 0 To P.Höhen.Count - 1
                                If P.Höhen(j).Höhenstatus = .HST AndAlso P.Höhen(j).ist_Alt_Höhe Then
                                    H = P.Höhen(j)
                                    Exit For
                                End If
                            Next
                        End If

                        If Not Punkt_existiert_bereits Then
                            '   neuen Punkt anlegen
                            P = New Punkt
                            ' A new Punkt apparently carries a default position (line helper
                            ' points rely on Lagen(0)); it is cleared so only positions from the
                            ' file are kept.
                            P.Lagen.Clear()
                            P.Punktnummer = .PNR
                        Else
                            '   Punkt gleicher PNR ist bereits vorhanden
                            '   => fehlende Lage aufnehmen, fehlende Höhe aufnehmen
                        End If

                        '   PSCode-Info
                        P.Symbolcode = .SY

                        '   ALKIS-Info
                        P.ALKIS_Objektart = .OA
                        P.ALKIS_Abmarkung = .ABM

                        ' Coordinates with a magnitude of 999999999 or more are treated as absent:
                        ' no position is created or updated, but the point is still saved.
                        If Math.Abs(.X) < 999999999 AndAlso Math.Abs(.Y) < 999999999 Then
                            If L Is Nothing Then
                                L = New Lage
                                L.Lagestatus = .LST
                                ' A record without a position status falls back to "489".
                                If L.Lagestatus = String.Empty Then L.Lagestatus = "489"
                                L.ist_Alt_Lage = True
                                P.Lagen.Add(L)
                            End If
                            L.X = .X
                            L.Y = .Y

                            '   ALKIS
                            L.ALKIS_Description = .DES
                            L.ALKIS_Genauigkeitsstufe = .GST
                            L.ALKIS_Koordinatenstatus = .KST

                            ' Applies to every status ending in "89", and runs after the raw Y
                            ' value has been assigned.
                            If .LST.EndsWith("89") Then L.Y = Import_Y_Koordinate_bei_LST_489_prüfen(L.Y)

                        End If

                        '   Höhe

                        If .HST <> "" Then
                            ' Height data is handled only for records with a height status; the
                            ' last such status is remembered for the mean ground height later.
                            _Default_HST = .HST
                            ' A new height needs a non-zero, in-range Z, but an existing old
                            ' height with the same status is overwritten with Z whatever its
                            ' value.
                            If H Is Nothing AndAlso .Z <> 0 AndAlso Math.Abs(.Z) < 999999999 Then
                                H = New Höhe
                                H.ist_Alt_Höhe = True
                                H.Höhenstatus = .HST
                                If H.Höhenstatus = String.Empty Then H.Höhenstatus = "100"
                                P.Höhen.Add(H)
                            End If
                            If H IsNot Nothing Then H.ci = .Z
                        End If

                    End With

                    ' New points are appended without searching; merged points take the update
                    ' path, which keeps the stored ID and replaces the list entry.
                    Punkt_Global_aktualisieren(P, Not Punkt_existiert_bereits)

                Next

                '*******************************************************************************************
                '   Linien abwickeln in DB-Schreiben
                '*******************************************************************************************

                Dim Linien_Startnummer As Decimal = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_StartPNR)

                Dim T As New Stopwatch
                T.Start()

                Dim Linien_LST As String = "489"
                ' Helper points take the first status collected from the point records, or "489"
                ' if there was none.
                If Lagestati_Liste.Count > 0 Then Linien_LST = Lagestati_Liste(0)
                Dim Linien_GST As String = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linien_Hilfspunkte_GST)

                If Linien.Count > 0 AndAlso ctrlProgress IsNot Nothing Then
                    If Linien.Count = 1 Then
                        ctrlProgress.Init_Infotext("importiere eine Linie")
                    Else
                        ctrlProgress.Init_Infotext("importiere " & Linien.Count & " Linien")
                    End If
                    Application.DoEvents()
                End If

                For i = 0 To Linien.Count - 1

                    For HP_Nummer = 0 To 1

                        Dim Punktnummer_des_HP As String
                        If HP_Nummer = 0 Then
                            Punktnummer_des_HP = Linien(i).PNR1
                        Else
                            Punktnummer_des_HP = Linien(i).PNR2
                        End If

                        ' An endpoint number with exactly three dots is read as an encoded
                        ' coordinate instead of a point number; a line is written only after both
                        ' endpoints are checked.
                        If Global.NorbeTia.Basis.Funktionen.String_Zeichenhäufigkeit(Punktnummer_des_HP, "."c) = 3 Then

                            '   HP_Liniennummer bei GEOcad-Liniendatei handelt es sich um eine eingemessene Y-Koordinate
                            '   in diesem Fall wird ein Punkt erzeugt und in DB geschrieben

                            Dim XKo As String = ""
                            Dim YKo As String = ""

                            Dim arPID() = Punktnummer_des_HP.Split("."c)
                            YKo = arPID(0) & "," & arPID(1)
                            XKo = arPID(2) & "," & arPID(3)
                            Dim Koordinate_Y As Double = Convert.ToDouble(YKo)
                            Dim Koordinate_X As Double = Convert.ToDouble(XKo)

                            Dim PNR_des_HP As String = ""

                            '   suche einen Punkt mit identischer Koordinate und gleichem Lagestatus
                            '       wird keiner gefunden, wird ein neuer Punkt erzeugt
                            If _Punkte.Count > 0 Then

                                Dim hatSuchKoordinaten As Boolean = True
                                If hatSuchKoordinaten Then
                                    ' Searches newest points first for a position with exactly
                                    ' equal X, Y and the helper status; the first hit supplies the
                                    ' number and ends both loops.
                                    For ii = _Punkte.Count - 1 To 0 Step -1
                                        Dim P As Punkt = _Punkte(ii)
                                        For j = 0 To P.Lagen.Count - 1
                                            If P.Lagen(j).Y = Koordinate_Y AndAlso P.Lagen(j).X = Koordinate_X AndAlso P.Lagen(j).Lagestatus = Linien_LST Then
                                                PNR_des_HP = P.Punktnummer  '  Punkt gefunden
                                                Exit For
                                            End If
                                        Next
                                        If PNR_des_HP <> "" Then Exit For
                                        P = Nothing
                                    Next
                                End If
                            End If

                            If PNR_des_HP <> "" Then
                                '   Punkt existiert bereits
                                If HP_Nummer = 0 Then
                                    ' The encoded coordinate in the line is replaced by the number
                                    ' of the matching point, so the line references a real point.
                                    Linien(i).PNR1 = PNR_des_HP
                                Else
                                    Linien(i).PNR2 = PNR_des_HP
                                End If
                            Else
                                '   Punkt an gegebenen Koordinaten existiert nicht
                                '   => neuen Punkt anlegen
                                Dim neuer_HP As New Punkt
                                ' A helper point gets the next running number, symbol code "9998",
                                ' the helper status and the INI accuracy level, and is saved
                                ' immediately so later endpoints at the same spot reuse it.
                                neuer_HP.Punktnummer = Linien_Startnummer
                                neuer_HP.Symbolcode = "9998"
                                neuer_HP.Lagen(0).Lagestatus = Linien_LST
                                neuer_HP.Lagen(0).ist_Alt_Lage = True
                                neuer_HP.Lagen(0).Y = Koordinate_Y
                                neuer_HP.Lagen(0).X = Koordinate_X
                                neuer_HP.Lagen(0).ALKIS_Genauigkeitsstufe = Linien_GST
                                Linien_Startnummer += 1
                                ' Always appended without a search, since its number comes from
                                ' the running helper sequence.
                                Punkt_Global_aktualisieren(neuer_HP, True)
                                If HP_Nummer = 0 Then
                                    Linien(i).PNR1 = neuer_HP.Punktnummer
                                Else
                                    Linien(i).PNR2 = neuer_HP.Punktnummer
                                End If

                            End If

                        End If
                    Next
                    ' Written after both endpoints are resolved, so the stored line holds point
                    ' numbers only.
                    _DB_Zugriff.setLinie(Linien(i), False)

                    If ctrlProgress IsNot Nothing Then
                        progr_i += 1
                        If progr_i >= Progressschritt_Anzahl Then
                            ctrlProgress.PerformStep(progr_i)
                            progr_i = 0
                        End If
                    End If

                Next

                T.Stop()


                '*******************************************************************************************
                '   Beschriftungen in DB-Schreiben
                '*******************************************************************************************


                If Beschriftungen.Count > 0 Then

                    If ctrlProgress IsNot Nothing Then
                        If Beschriftungen.Count = 1 Then
                            ctrlProgress.Init_Infotext("importiere eine Beschriftung")
                        Else
                            ctrlProgress.Init_Infotext("importiere " & Beschriftungen.Count & " Beschriftungen")
                        End If
                        Application.DoEvents()
                    End If

                    ' Iterating from the end reverses the backward extraction, so labels are
                    ' written in file order.
                    For i = Beschriftungen.Count - 1 To 0 Step -1
                        _DB_Zugriff.setBeschriftung(Beschriftungen(i), False)

                        If ctrlProgress IsNot Nothing Then
                            progr_i += 1
                            If progr_i >= Progressschritt_Anzahl Then
                                ctrlProgress.PerformStep(progr_i)
                                progr_i = 0
                            End If
                        End If

                    Next

                End If


                '*******************************************************************************************
                '   Flächen in DB-Schreiben
                '*******************************************************************************************


                If Flächen.Count > 0 Then

                    If ctrlProgress IsNot Nothing Then
                        If Flächen.Count = 1 Then
                            ctrlProgress.Init_Infotext("importiere eine Fläche")
                        Else
                            ctrlProgress.Init_Infotext("importiere " & Flächen.Count & " Flächen")
                        End If
                        Application.DoEvents()
                    End If

                    ' As with labels, the reverse loop restores the file order of the areas.
                    For i = Flächen.Count - 1 To 0 Step -1

                        _DB_Zugriff.setFläche(Flächen(i), False)

                        If ctrlProgress IsNot Nothing Then
                            progr_i += 1
                            If progr_i >= Progressschritt_Anzahl Then
                                ctrlProgress.PerformStep(progr_i)
                                progr_i = 0
                            End If
                        End If

                    Next

                End If

                ' Mean easting and ground height from the file; zero means "not given" and leaves
                ' the computed values in place.
                Dim MRW As Double = 0
                Dim MGH As Double = 0

                If Parameter.Count > 0 Then

                    For Each P_name In Parameter.Keys
                        Dim P_wert As String = Parameter(P_name)
                        Select Case P_name.ToLower
                            Case "land"
                                Select Case P_wert.ToUpper
                                    ' Only the sixteen listed two-letter codes are stored,
                                    ' uppercased, as "Bundesland"; any other value is ignored.
                                    Case "BW", "BY", "BE", "BB", "HB", "HH", "HE", "MV", "NI", "NW", "RP", "SL", "SN", "ST", "SH", "TH"
                                        _DB_Zugriff.setParameter("Bundesland", P_wert.ToUpper)
                                End Select
                            Case "mrw"
                                MRW = Convert.ToDouble(P_wert)
                            Case "mgh"
                                MGH = Convert.ToDouble(P_wert)
                        End Select

                        If ctrlProgress IsNot Nothing Then
                            progr_i += 1
                            If progr_i >= Progressschritt_Anzahl Then
                                ctrlProgress.PerformStep(progr_i)
                                progr_i = 0
                                ' Cancellation is checked only inside the parameter loop; it stops
                                ' parameter handling, but the transaction is still committed.
                                If ctrlProgress.ist_abgebrochen Then
                                    Messagebox_mit_Standardbuttons_anzeigen("Import durch Benutzer abgebrochen.",
                                                                            MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                                    Exit For
                                End If
                            End If
                        End If

                    Next
                End If

                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.Init_Infotext("speichere Datenbank")
                    ' Adds the remaining point count as a final step before the commit.
                    ctrlProgress.PerformStep(importierte_Daten.Count)
                    Application.DoEvents()
                End If

                _DB_Zugriff.Transaction_Commit()


                '   Lagestati hinzufügen
                For Each LST In Lagestati_Liste
                    ' File-supplied MRW and MGH go only to the first status; they are reset to 0
                    ' so later statuses keep their computed means.
                    LST_zum_Projekt_hinzu(LST, True, MRW, MGH)
                    MRW = 0
                    MGH = 0
                Next
                ' Existing status rows are deleted and the complete collected list is written
                ' afresh, outside the committed transaction.
                _DB_Zugriff.deleteLagestati(-1)
                _DB_Zugriff.setLagestati(_Lagestati, True)

                Return True

            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Datenaustausch (Importer / GEO8 IM)")
            ' On error, the data written so far is committed, not discarded, so a partial project
            ' remains; the function then returns False.
            If _DB_Zugriff.Transaction_Aktiv Then _DB_Zugriff.Transaction_Commit()
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Finds a point in _Punkte by numeric PNR comparison, so "12" and "12.0" match. Blank, "0" or
    ''' Nothing return Nothing. The search is linear: with more than 100 points and a PNR above the
    ''' middle entry's number, it runs from the end backwards, which pays off because records are
    ''' added in sorted PNR order.
    ''' </summary>
    Private Function Ermittle_Punkt_zu_PNR(ByVal PNR As String) As Punkt

        If PNR Is Nothing Then Return Nothing
        PNR = PNR.Trim
        If PNR = "" OrElse PNR = "0" Then Return Nothing

        Dim upperbound As Integer = 0
        Dim lowerbound As Integer = _Punkte.Count - 1
        Dim stepsize As Integer = 1
        ' Dots become commas so the number parses under a comma-decimal culture; a non-numeric PNR
        ' throws and ends the import in Punkte_speichern's error handler.
        Dim Such_PNR_Decimal As Decimal = Convert.ToDecimal(PNR.Replace(".", ","))
        ' The middle index comes from a rounded division, e.g. 101 points give 50.5 → index 50.
        If _Punkte.Count > 100 AndAlso Such_PNR_Decimal > _Punkte(_Punkte.Count / 2).Punktnummer_Decimal Then
            'downsearch
            upperbound = lowerbound
            lowerbound = 0
            stepsize = -1
        End If
        For i = upperbound To lowerbound Step stepsize
            If _Punkte(i).Punktnummer_Decimal = Such_PNR_Decimal Then
                Return _Punkte(i)
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Updates or appends a point in both the database and _Punkte. Unless Nur_Hinzufügen is set, a
    ''' point with the same numeric number is saved under that point's ID and replaces the list
    ''' entry. Otherwise the point is saved as new and appended, subject to the demo limit. ByRef
    ''' lets the caller's variable be passed through unchanged.
    ''' </summary>
    Private Sub Punkt_Global_aktualisieren(ByRef P As Punkt, Optional Nur_Hinzufügen As Boolean = False)

        If P Is Nothing Then Exit Sub

        '   bereits vorhandenen Punkt suchen und Änderung der Datenbank mitteilen
        If Not Nur_Hinzufügen Then
            For i = 0 To _Punkte.Count - 1
                If _Punkte(i).Punktnummer_Decimal = P.Punktnummer_Decimal Then
                    ' Copying the stored ID makes Speichern update the existing row instead of
                    ' inserting a new one.
                    P.ID = _Punkte(i).ID
                    P.Speichern(True, True, _DB_Zugriff, True, True)
                    _Punkte(i) = P
                    Exit Sub
                End If
            Next
        End If

        '   Punkt neu in DB schreiben und neu anhängen

        '   DEMO-Modus => Punkte-Limit
        If Demomodus Then
            ' In demo mode points beyond the maximum are silently dropped after one message; the
            ' caller still proceeds, e.g. a line may reference a helper point that was never
            ' stored.
            If _Punkte.Count >= Demomodus_Punkte_maximal Then
                If Not _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt Then
                    Messagebox_mit_Standardbuttons_anzeigen("Das Limit von " & Demomodus_Punkte_maximal & " Punkten in der Demoversion wurde erreicht!" & Environment.NewLine & Environment.NewLine &
                                                    "Weitere Punkte werden nicht im Punktspeicher eingeführt.",
                                                    MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.None, CType(-1, MessageBoxDefaultButton))
                    _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt = True
                End If
                Exit Sub
            Else
                _Punkt_Global_aktualisieren_Demo_Warnung_angezeigt = False
            End If
        End If


        ' Saved before being appended, using a different flag set from the update path above.
        P.Speichern(True, True, _DB_Zugriff, False, False)
        _Punkte.Add(P)

    End Sub

#End Region

#Region "Lagestatus hinzufügen"
    ''' <summary>
    ''' Statuses collected during one import; they are written in one batch by Punkte_speichern
    ''' after the commit.
    ''' </summary>
    Private _Lagestati As New List(Of Lagestatus)

    ''' <summary>
    ''' Builds a Lagestatus for one status code and appends it to _Lagestati; it returns False only
    ''' when an exception occurs. Definitions from LST.xml take precedence. An unknown code gets a
    ''' local mapping, the NRW_96 error limit and the code itself as value. For GK and UTM mappings,
    ''' the mean easting and ground height are computed from _Punkte and can be replaced by values
    ''' from the file.
    ''' </summary>
    Private Function LST_zum_Projekt_hinzu(LST As String, Optional mittleren_RW_und_GH_berechnen As Boolean = True,
                              Optional MRW As Double = 0, Optional MGH As Double = 0) As Boolean

        Try

            ' Loads the XML definitions on first use; later calls reuse the cached list.
            Lagestaten_XML_einlesen()

            ' An empty code is stored as "-00", and this replaced value is also the one passed to
            ' the mean easting calculation.
            If LST = "" Then LST = "-00"

            Dim LS As New Lagestatus
            Dim LST_erkannt As Boolean = False

            If _Lagestaten_aus_XML.Count > 0 Then
                For i = 0 To _Lagestaten_aus_XML.Count - 1
                    If _Lagestaten_aus_XML(i).LST = LST Then
                        LS.LST = _Lagestaten_aus_XML(i).LST
                        LS.Abbildungsvorschrift = _Lagestaten_aus_XML(i).Abbildungsvorschrift
                        LS.Fehlergrenze = _Lagestaten_aus_XML(i).Fehlergrenze
                        LS.Wert = _Lagestaten_aus_XML(i).Wert
                        LST_erkannt = True
                        Exit For
                    End If
                Next
            End If

            If Not LST_erkannt Then
                LS.LST = LST
                LS.Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal
                LS.Fehlergrenze = Fehlergrenzen.Bezeichnung_zu_Fehlergrenze(Fehlergrenzen.mögliche_Fehlergrenzen.NRW_96)
                LS.Wert = LST
            End If


            If mittleren_RW_und_GH_berechnen Then
                Select Case LS.Abbildungsvorschrift
                    Case Lagestatus.Abbildungsvorschriften.GK, Lagestatus.Abbildungsvorschriften.UTM
                        ' The means are taken from all points imported so far; the ground height
                        ' uses the last height status seen, not one tied to this position status.
                        LS.mittlerer_Rechtswert = Mittlerer_Rechtswert_zu_LST(LST, "", 0, _Punkte, 0)
                        LS.mittlere_Gelände_Höhe = Mittlere_Geländehöhe_zu_HST(_Default_HST, 0, _Punkte)
                    Case Else
                End Select
            End If

            Select Case LS.Abbildungsvorschrift
                Case Lagestatus.Abbildungsvorschriften.GK, Lagestatus.Abbildungsvorschriften.UTM
                    ' A non-zero, non-infinite value from the file replaces the computed mean.
                    If MRW <> 0 Then If Not Double.IsInfinity(MRW) OrElse Double.IsNaN(MRW) Then LS.mittlerer_Rechtswert = MRW
                    If MGH <> 0 Then If Not Double.IsInfinity(MGH) OrElse Double.IsNaN(MGH) Then LS.mittlere_Gelände_Höhe = MGH
                Case Else
            End Select

            _Lagestati.Add(LS)

        Catch ex As Exception
            Fehlerdialog(ex, "LST '" & LST & "' konnte nicht hinzugefügt werden!")
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Cache of the status definitions from LST.xml; it is filled only while empty, so a missing or
    ''' unreadable file is tried again on each call.
    ''' </summary>
    Dim _Lagestaten_aus_XML As New List(Of Lagestatus)

    ''' <summary>
    ''' Reads LST.xml from ParameterPfad into the cache; a missing file leaves the cache empty
    ''' without a message. Each child element of a top-level node becomes one Lagestatus built from
    ''' its LST, Wert, Abbildung and Fehlergrenze attributes.
    ''' </summary>
    Public Sub Lagestaten_XML_einlesen()
        If _Lagestaten_aus_XML.Count = 0 Then
            Try
                Dim LST_Dateipfad As String = IO.Path.Combine(ParameterPfad, "LST.xml")
                If IO.File.Exists(LST_Dateipfad) Then
                    Dim XMLDoc As New System.Xml.XmlDocument
                    ' Without a resolver, the document loads without fetching external DTDs or
                    ' entities.
                    XMLDoc.XmlResolver = Nothing
                    XMLDoc.Load(LST_Dateipfad)

                    If XMLDoc.ChildNodes.Count > 0 Then
                        With XMLDoc
                            For i = 0 To .ChildNodes.Count - 1
                                If .ChildNodes(i).HasChildNodes Then
                                    For j = 0 To .ChildNodes(i).ChildNodes.Count - 1
                                        Dim ls As New Lagestatus
                                        ls.LST = .ChildNodes(i).ChildNodes(j).Attributes("LST").Value
                                        ls.Wert = .ChildNodes(i).ChildNodes(j).Attributes("Wert").Value
                                        ' The Abbildung text is converted to the enum through its
                                        ' numeric value.
                                        ls.Abbildungsvorschrift = CType(.ChildNodes(i).ChildNodes(j).Attributes("Abbildung").Value, Lagestatus.Abbildungsvorschriften)
                                        ls.Fehlergrenze = .ChildNodes(i).ChildNodes(j).Attributes("Fehlergrenze").Value
                                        _Lagestaten_aus_XML.Add(ls)
                                    Next
                                End If
                            Next
                        End With
                    End If
                End If
            Catch ex As Exception
                ' A missing attribute or a bad value ends loading with a dialog; entries read
                ' before the error stay in the cache, so it is not reloaded later.
                Fehlerdialog(ex, "Fehler beim Einlesen der 'Lagestaten.xml'.")
            End Try
        End If
    End Sub

#End Region

End Class
