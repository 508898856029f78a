' Writes survey project data to XML files for data exchange: a project's points and lines, the
' calculations of one measurement stack, or a bundle of both. Each export reads from the in-memory
' globals when the requested name matches the open project, and otherwise from that project's .db
' file under the data path, which it opens itself. Export_aktuelles_Projekt_vollständig_über_XML
' drives the other two exports. It calls the point export once and the stack export once per stack
' index, reads each resulting file into bytes, deletes it and serializes the collected bytes into
' one file. All three return the written path, or an empty string after a failed serialization or
' a reported exception. Before writing, the stack export can re-code new-determination steps,
' reorder GPS measurements and append device settings to the first step.
Imports System.Windows.Forms
Imports OpenNETCF
Imports System.Resources
Imports System.IO

Imports Resco
Imports Resco.AdvancedList
Imports Resco.DateTimePicker
Imports Resco.Controls.DetailView
Imports Resco.SmartGrid
Imports Resco.CommonControls
Imports Resco.MessageBox
Imports Resco.Controls.AdvancedTree

Imports GEO_mobile.NorbeTia
Imports GEO_mobile.NorbeTia.Basis
Imports GEO_mobile.NorbeTia.Globale_Objekte
Imports GEO_mobile.NorbeTia.Basis.Funktionen

Imports funk = NorbeTia.Basis.Funktionen
Imports Berechnung_Typen = GEO_mobile.Berechnung.Typdefinitionen

Partial Public NotInheritable Class Datenaustausch

    Partial Public Class Geo8



        Public Shared Function Export_Projekt_Punktdaten_über_XML(ByVal Projektname As String, Optional Verzeichnis_manuell As String = "") As String
            ' Runs before any list is built, as it does at the start of the stack export and
            ' before the final serialization of the full export.
            Funktionen.GC_Release(100, 25)

            ' Stays empty unless serialization succeeds, so both a false result and an exception
            ' lead to the empty-string return.
            Dim Datei As String = ""

            Try
                ' Holds points and lines together. Each PL carries either a point or a line, with
                ' the other argument Nothing; points come first, then lines.
                Dim Liste As List(Of PL) = New List(Of PL)


                ' The exact name comparison picks the source. The open project is read from the
                ' in-memory global lists; any other name opens "<Projektname>.db" in the data
                ' path.
                If Projektname = Globale_Objekte.Projektname Then
                    '-------------------------------------------------------------------------------------------------------
                    '--Aktuelles Projekt ermitteln-----------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------
                    For x = 0 To Globale_Objekte.Punkte.Count - 1
                        ' Every point of the open project is exported, with no filter.
                        Liste.Add(New PL(Globale_Objekte.Punkte(x), Nothing))
                    Next
                    ' Processes pending window messages between the two collection loops so the
                    ' form can still repaint during a long export.
                    System.Windows.Forms.Application.DoEvents()
                    For x = 0 To Globale_Objekte.Linien_aus_DB.Count - 1
                        ' For the open project, only lines flagged as manually created are
                        ' exported; all other lines in the global list are skipped.
                        If Globale_Objekte.Linien_aus_DB(x).manuell_angelegt = True Then
                            Liste.Add(New PL(Nothing, Globale_Objekte.Linien_aus_DB(x)))
                        End If
                    Next
                    System.Windows.Forms.Application.DoEvents()
                Else
                    '-------------------------------------------------------------------------------------------------------
                    '--anderes Projekt ermitteln------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------
                    Dim Pfad_Temp As String = System.IO.Path.Combine(Globale_Objekte.DatenPfad, Projektname & ".db")
                    ' A separate database object and access object are created for the other
                    ' project, so the global connection of the open project is left untouched.
                    Dim DB_Temp As New SQL_Datenbank
                    Dim DB_Access_Temp As New SQL_Datenbankzugriff(DB_Temp)
                    DB_Temp.Init_Datenbank(Pfad_Temp, Nothing, DB_Access_Temp, True)

                    ' Reads the other project's points; both arguments are passed as Nothing.
                    Dim Punkte As List(Of Punkt) = DB_Access_Temp.getPunkte(Nothing, Nothing)

                    For x = 0 To Punkte.Count - 1
                        ' Each point of the other project is wrapped the same way as in the
                        ' open-project branch.
                        Liste.Add(New PL(Punkte(x), Nothing))
                    Next
                    ' After copying, the source list is emptied and trimmed so that only Liste
                    ' keeps references to the points.
                    Punkte.Clear()
                    Punkte.TrimExcess()
                    System.Windows.Forms.Application.DoEvents()

                    ' For another project, every line that getLinien returns with these arguments
                    ' is taken; no manuell_angelegt check is applied here.
                    Dim Linien As List(Of Linie_aus_Datenbank) = DB_Access_Temp.getLinien(Nothing, True)
                    For x = 0 To Linien.Count - 1
                        Liste.Add(New PL(Nothing, Linien(x)))
                    Next
                    Linien.Clear()
                    Linien.TrimExcess()
                    System.Windows.Forms.Application.DoEvents()

                    ' Closes the temporary connection once points and lines have been copied into
                    ' Liste.
                    DB_Temp.Schließe_Verbindungen(False)

                End If

                Dim Dateiname As String
                ' An empty directory argument falls back to the global export path. Example:
                ' project "Nord" with no directory gives ExportPfad\Nord_PRJ.xml.
                If Verzeichnis_manuell = "" Then
                    Dateiname = Path.Combine(Globale_Objekte.ExportPfad, Projektname & "_PRJ.xml")
                Else
                    Dateiname = Path.Combine(Verzeichnis_manuell, Projektname & "_PRJ.xml")
                End If
                ' The whole mixed list is serialized at once. Datei receives the path only when
                ' the serializer reports success.
                If funk.SerialisiereObjekt_XML(Liste, Dateiname, Nothing) = True Then
                    Datei = Dateiname
                End If
            Catch ex As Exception
                ' Exceptions are shown in an error dialog and not rethrown, so callers only see
                ' the empty return value.
                Global.NorbeTia.Basis.Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 Projekt-XML)")
            End Try

            Return Datei 'Pfad zum XML-Export (oder "")
        End Function

        ''' <summary>
        ''' Bundles the point file and every measurement stack into one
        ''' "&lt;Projektname&gt;_PELVOMEX.xml". The sub-exports are written as temporary files, read back
        ''' as bytes, deleted, and stored inside the Projekt_vollständig_XML object.
        ''' </summary>
        Public Shared Function Export_aktuelles_Projekt_vollständig_über_XML(ByVal Projektname As String, Optional Verzeichnis_manuell As String = "",
                                                                             Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As String
            ' The bundle is named "<Projektname>_PELVOMEX.xml" and written into the given
            ' directory.
            Dim Dateiname As String = Path.Combine(Verzeichnis_manuell, Projektname & "_PELVOMEX.xml")
            ' Container that receives the point file as one byte array and each stack file as one
            ' more byte array.
            Dim Ausgabefile As New Projekt_vollständig_XML

            ' The progress control is optional; each update below is skipped when it is Nothing.
            ' When it is given, it advances three steps in total.
            Try

                '-------------------------------------------------------------------------------------------------
                '-- Punktdaten erzeugen und in Objekt ablegen --------------------------------------------------
                '-------------------------------------------------------------------------------------------------
                If Not ctrlProgress Is Nothing Then
                    ctrlProgress.itmInfotext.Label = "exportiere Punkte"
                End If

                ' The point export runs for the open project and is written to the same directory
                ' argument; its file is only an intermediate step.
                Dim Punktdatei As String = Export_Projekt_Punktdaten_über_XML(Globale_Objekte.Projektname, Verzeichnis_manuell)
                Dim Daten_Punkte As Byte() = Funktionen.ReadAllBytes(Punktdatei)
                ' The intermediate file is removed as soon as its bytes are read, so only the
                ' bundle remains on disk.
                File.Delete(Punktdatei) 'löschen der XML-Datei
                Ausgabefile.Punktdaten_XML = Daten_Punkte

                '-------------------------------------------------------------------------------------------------
                '-- Berechnungsdaten erzeugen und in Objekt ablegen --------------------------------------------
                '-------------------------------------------------------------------------------------------------
                If Not ctrlProgress Is Nothing Then
                    ctrlProgress.itmInfotext.Label = "exportiere Meßdaten"
                    ' First progress step, after the points are done.
                    ctrlProgress.PerformStep(1)
                End If

                Dim Meßstapelliste As List(Of String)
                ' One index string per stored stack. An empty list yields a bundle with point data
                ' and no stacks.
                Meßstapelliste = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiIndizes

                ' Linien_exportieren is true only for the first stack, so the line data goes into
                ' exactly one stack file and is not repeated in the bundle.
                Dim first As Boolean = True
                For Each Meßstapel As String In Meßstapelliste

                    ' Passing False for the last argument means no transfer date is recorded for
                    ' the stacks during a full export.
                    Dim Berechnungsdatei As String = Export_Meßstapel_über_XML(Globale_Objekte.Projektname, Meßstapel, Verzeichnis_manuell, first, False)
                    Dim Daten_Berechnungen As Byte() = Funktionen.ReadAllBytes(Berechnungsdatei)
                    File.Delete(Berechnungsdatei) 'löschen der XML-Datei
                    ' Stack bytes are stored in the order the indices were returned.
                    Ausgabefile.Meßstapel.Add(Daten_Berechnungen)

                    first = False
                Next

                '-------------------------------------------------------------------------------------------------
                '-- Speichern der erzeugten Gesamtinformationen in Datei ---------------------------------------
                '-------------------------------------------------------------------------------------------------
                If Not ctrlProgress Is Nothing Then
                    ctrlProgress.itmInfotext.Label = "speichere Exportdatei"
                    ' Second progress step, before the bundle is serialized.
                    ctrlProgress.PerformStep(1)
                End If

                ' Runs again before serialization, after the byte arrays of all intermediate files
                ' have been collected.
                Funktionen.GC_Release(100, 25)
                ' A failed serialization returns "", as the other exports do.
                If funk.SerialisiereObjekt_XML(Ausgabefile, Dateiname, Nothing) = False Then Dateiname = ""

                ' Third and last progress step, after the bundle file is written.
                If Not ctrlProgress Is Nothing Then ctrlProgress.PerformStep(1)

            Catch ex As Exception
                ' The message is shown in a dialog; execution then returns the empty name instead
                ' of throwing.
                Funktionen.Fehlerdialog(ex, "Fehler beim Exportieren des Projekts!")
                Dateiname = ""
            End Try

            ' Like the other exports, this returns "" after an error, so the caller does not take an
            ' older file of the same name for this export.
            Return Dateiname
        End Function


        ''' <summary>
        ''' exportiert die durch die Übergebenen Parameter spezifizierte Meßstapel in XML
        ''' </summary>
        ''' <param name="Projektname"></param>
        ''' <param name="Meßstapel"></param>
        ''' <param name="Verzeichnis_manuell"></param>
        ''' <param name="Linien_exportieren">legt fest, ob zusätzlich zu den Messungen die noch nicht exportierten Liniendaten mit exportiert werden</param>
        ''' <param name="Übertragungsdatum_vermerken">legt fest, ob das Datum der Übertragung bei den Messungen vermerkt wird</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Export_Meßstapel_über_XML(ByVal Projektname As String, ByVal Meßstapel As String, Optional Verzeichnis_manuell As String = "",
                                                         Optional Linien_exportieren As Boolean = True, Optional Übertragungsdatum_vermerken As Boolean = False) As String
            ' Runs before the calculations are loaded, as in the point export.
            Funktionen.GC_Release(100, 25)

            Dim Datei As String = ""
            ' Declared outside the Try so the connection to another project can be closed after
            ' the Catch as well.
            Dim DB_Temp As SQL_Datenbank = Nothing
            Dim DB_Access_Temp As SQL_Datenbankzugriff = Nothing

            Try
                ' One XML_Berechnung per calculation of the stack, plus one optional last entry
                ' holding the line data.
                Dim Liste_Meßstapel As New List(Of XML_Berechnung)
                Dim Liste_MP_Index As New List(Of String) 'Liste der zu exportierenden Foto-Dateien (RelativeURI)

                Dim Berechnungen As List(Of Berechnung)

                ' Same source choice as the point export. Here the temporary database stays open
                ' until the end of the method, because steps, points, parameters and lines are
                ' read from it later.
                If Projektname = Globale_Objekte.Projektname Then
                    '-------------------------------------------------------------------------------------------------------
                    '--Aktuelles Projekt ermitteln-----------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------
                    Berechnungen = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen(Meßstapel)
                    If Übertragungsdatum_vermerken = True Then
                        ' Stores Now as the transfer date of the stack, right after loading and
                        ' before any conversion or file writing.
                        Globale_Objekte.SQL_Datenbankzugriff.setBerechnungsdatei_Übertragungsdatum(Meßstapel, Now)
                    End If
                Else
                    '-------------------------------------------------------------------------------------------------------
                    '--anderes Projekt ermitteln------------------------------------------------------------------------
                    '-------------------------------------------------------------------------------------------------------
                    Dim Pfad_Temp As String = System.IO.Path.Combine(Globale_Objekte.DatenPfad, Projektname & ".db")
                    DB_Temp = New SQL_Datenbank
                    DB_Access_Temp = New SQL_Datenbankzugriff(DB_Temp)
                    DB_Temp.Init_Datenbank(Pfad_Temp, Nothing, DB_Access_Temp, True)

                    Berechnungen = DB_Access_Temp.getBerechnungen(Meßstapel)
                    If Übertragungsdatum_vermerken = True Then
                        ' Same transfer-date update, written into the other project's database.
                        DB_Access_Temp.setBerechnungsdatei_Übertragungsdatum(Meßstapel, Now)
                    End If
                End If

                '-----------------------------------------------------------------------------------------------------------
                '--Wandeln der Berechnungsdaten und Berechnungsschritte--------------------------------------------------
                '-----------------------------------------------------------------------------------------------------------
                For x = 0 To Berechnungen.Count - 1
                    Dim Berechnung As New XML_Berechnung
                    ' Keeps the original calculation object and copies its type into the separate
                    ' identification field.
                    Berechnung.Berechnung = Berechnungen(x)
                    Berechnung.Berechnung_Typ_Kennzeichnung = Berechnungen(x).Typ

                    Dim Berechnungsschritte As List(Of Berechnungsschritt)
                    If Projektname = Globale_Objekte.Projektname Then
                        ' Steps are loaded per calculation ID from the same source as the
                        ' calculation.
                        Berechnungsschritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnungen(x).ID)
                    Else
                        Berechnungsschritte = DB_Access_Temp.getBerechnungsschritte(Berechnungen(x).ID)
                    End If

                    ' A calculation without steps skips all conversion and GPS/TS additions below;
                    ' it is still added to the list with an empty step list.
                    If Berechnungsschritte.Count > 0 Then
                        '-----------------------------------------------------------------------------------------
                        '--Einlesen, ob Kennzeichnung "Kontrollpunkt" vergeben werden soll---------------------
                        '-----------------------------------------------------------------------------------------
                        Try
                            ' The control-point check runs only when the INI value is exactly "1".
                            ' It changes step objects in place, so it has to run before the steps
                            ' are turned into strings below.
                            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Datenaustausch_Kontrollpunkt_Prüfung) = "1" Then
                                ' Loaded lazily, at most once per calculation and only for another
                                ' project, and then reused for all of that calculation's steps.
                                Dim Punkte As List(Of Punkt) = Nothing

                                For Each Berechnungsschritt In Berechnungsschritte
                                    Dim Typ As String = Berechnungsschritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)
                                    ' Steps with an empty or non-numeric point code are left
                                    ' unchanged.
                                    If Typ.Trim <> String.Empty Then
                                        If IsNumeric(Typ) = False Then Continue For
                                        Dim mögl As Berechnungsschritt.mögliche_Punktcodes = CType(Typ, Global.GEO_mobile.Berechnungsschritt.mögliche_Punktcodes)
                                        ' Only steps whose point code is the new-determination
                                        ' code are examined further.
                                        If mögl = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                                            '-- Neubestimmung --------------------------------------------------------------------------
                                            Dim PNR As String = Berechnungsschritt.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                                            If PNR Is Nothing = False Then
                                                If PNR <> String.Empty Then
                                                    '-- Punktnummer wurde angegeben --------------------------------------------------------------
                                                    If Projektname = Globale_Objekte.Projektname Then
                                                        '-- aktuelles Projekt ----------------------------------------------------------------
                                                        Dim p As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1)
                                                        If p Is Nothing = False Then
                                                            ' Only position entries marked as old positions
                                                            ' count. The first one that qualifies re-codes the
                                                            ' step and ends the search.
                                                            For i = 0 To p.Lagen.Count - 1
                                                                If p.Lagen(i).ist_Alt_Lage = True Then
                                                                    Dim weiter As Boolean = False
                                                                    Try
                                                                        ' Checks the accuracy level first. Whenever it is a
                                                                        ' numeric text, only it decides: "2000" qualifies,
                                                                        ' "2200" does not, and the description is not looked
                                                                        ' at.
                                                                        If String.IsNullOrEmpty(p.Lagen(i).ALKIS_Genauigkeitsstufe) = False AndAlso IsNumeric(p.Lagen(i).ALKIS_Genauigkeitsstufe) = True Then
                                                                            If Int(p.Lagen(i).ALKIS_Genauigkeitsstufe) <= 2100 Then
                                                                                weiter = True
                                                                            End If
                                                                        Else
                                                                            ' The description is consulted only when the
                                                                            ' accuracy level is empty or non-numeric. Example:
                                                                            ' level "" and description "1010" qualifies;
                                                                            ' description "1030" does not.
                                                                            If String.IsNullOrEmpty(p.Lagen(i).ALKIS_Description) = False AndAlso IsNumeric(p.Lagen(i).ALKIS_Description) = True Then
                                                                                If Int(p.Lagen(i).ALKIS_Description) <= 1020 Then
                                                                                    weiter = True
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    Catch ex As Exception
                                                                    End Try

                                                                    If weiter = True Then
                                                                        ' Re-codes the step to point code 7 and empties
                                                                        ' description, symbol code, accuracy, coordinate
                                                                        ' status and object type, so none of the earlier
                                                                        ' values are exported for it.
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, 7)
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, String.Empty)
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, String.Empty)
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, String.Empty)
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, String.Empty)
                                                                        Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, String.Empty)

                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    Else
                                                        '-- anderes Projekt -------------------------------------------------------------------
                                                        Dim Punktnummer_Decimal As Decimal = System.Convert.ToDecimal(PNR.Replace(".", ","))
                                                        If Punkte Is Nothing = True Then
                                                            Punkte = DB_Access_Temp.getPunkte(Nothing, Nothing)
                                                        End If

                                                        ' Linear search over all points of the other
                                                        ' project, compared as decimals, so "12" and "12.0"
                                                        ' match the same point.
                                                        For Each pa As Punkt In Punkte
                                                            If pa.Punktnummer_Decimal = Punktnummer_Decimal Then
                                                                ' Same qualification rules and re-coding as in the
                                                                ' open-project branch.
                                                                For i = 0 To pa.Lagen.Count - 1
                                                                    If pa.Lagen(i).ist_Alt_Lage = True Then
                                                                        Dim weiter As Boolean = False
                                                                        Try
                                                                            If String.IsNullOrEmpty(pa.Lagen(i).ALKIS_Genauigkeitsstufe) = False AndAlso IsNumeric(pa.Lagen(i).ALKIS_Genauigkeitsstufe) = True Then
                                                                                If Int(pa.Lagen(i).ALKIS_Genauigkeitsstufe) <= 2100 Then
                                                                                    weiter = True
                                                                                End If
                                                                            Else
                                                                                If String.IsNullOrEmpty(pa.Lagen(i).ALKIS_Description) = False AndAlso IsNumeric(pa.Lagen(i).ALKIS_Description) = True Then
                                                                                    If Int(pa.Lagen(i).ALKIS_Description) <= 1020 Then
                                                                                        weiter = True
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Catch ex As Exception
                                                                        End Try

                                                                        If weiter = True Then
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index, 7)
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description, String.Empty)
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode, String.Empty)
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit, String.Empty)
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus, String.Empty)
                                                                            Berechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart, String.Empty)

                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next

                                                                ' The search stops at the first point with a
                                                                ' matching number, whether or not one of its
                                                                ' positions qualified.
                                                                Exit For
                                                            End If
                                                        Next

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                            End If

                        Catch ex As Exception
                            ' Failures of the check are only logged; steps already re-coded keep
                            ' their changes and the export goes on.
                            Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung, ob Punktcode 'Kontrollpunkt' vorbelegt werden soll.", False)
                            ' Breaks into an attached debugger only; in normal runs execution
                            ' continues.
                            If Debugger.IsAttached Then Stop
                        End Try

                        ' Every step becomes an XML_Berechnungsschritt whose value list holds the
                        ' step's string form split at "|-|". The entries have the form
                        ' "Name=Value", which the GPS sorting below relies on.
                        For y = 0 To Berechnungsschritte.Count - 1
                            '-- Umwandeln von Berechnungsschritt(string) in XML_Berechnungsschritt(string.array) zur Verbesserung der lesbarkeit
                            Dim Schritt As New XML_Berechnungsschritt
                            Schritt.Typ_Bezeichnung = Berechnungsschritte(y).Typ
                            ' Both the description and the identification of the step are taken
                            ' from the same Typ value.
                            Schritt.Typ_Kennzeichnung = Berechnungsschritte(y).Typ

                            Dim Auftrennung_Berechnungsschritte As String() = Split(Berechnungsschritte(y).ToString, "|-|")

                            '-- Eintragen der Berechnungsdaten in Array
                            For i = 0 To Auftrennung_Berechnungsschritte.Length - 1
                                Schritt.Werte.Add(Auftrennung_Berechnungsschritte(i))

                            Next
                            Berechnung.Berechnungsschritte.Add(Schritt)
                        Next

                        '-- Zusammentragen der evtl vorhandenen MP_Index vorhandenen Messungen
                        For y = 0 To Berechnungsschritte.Count - 1
                            Select Case Berechnungsschritte(y).Typ
                                Case Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen
                                Case Berechnungsschritt.Typdefinitionen_BS.Ziele_erfassen
                                Case Else
                                    Continue For
                            End Select
                            Liste_MP_Index.AddRange(Funktionen.Foto_Dateinamen_aus_Berechnungsschritt_ermitteln(Berechnungsschritte(y)))
                        Next


                        '=====================================================================================================
                        '== Besonderheit GPS: Daten sortieren, wenn gewünscht ================================================
                        '-- angenommen wird, dass die Punktnummermessungen im Meßstapel='Hauptstapel' stehen! --------------
                        If Berechnung.Berechnung.Typ = Berechnung_Typen.GPS_erfassen Then
                            ' Reordering happens only for GPS calculations and only when the INI
                            ' value is exactly "1".
                            If GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GPS_Punkte_sortiert_exportieren) = "1" Then
                                Dim NeuerBerechnungsschritt_kopf As XML_Berechnungsschritt = Nothing
                                Dim Liste_Berechnungsschritte_sort As New List(Of XML_Berechnungsschritt_für_Sortierung)

                                ' Prefixes "Name=" built from the property names, used to find the
                                ' point-number and date entries in a step's values.
                                Dim String_pnr As String = Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.PNR1) & "="
                                Dim String_datum As String = Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.GPS_Datum) & "="

                                Dim Fehlerbehandlung_Sortierung_initial As Boolean = False
                                Try
                                    '-- Aufteilung in Ausgangswerte (erster Berechnungsschritt später =0) und alle weiteren Berechnungsschritte
                                    For i = 0 To Berechnung.Berechnungsschritte.Count - 1
                                        If Berechnung.Berechnungsschritte(i).Typ_Bezeichnung = Berechnungsschritt.Typdefinitionen_BS.GPS_erfassen_Ausgangswerte Then
                                            '-- Kopfdaten enthalten
                                            NeuerBerechnungsschritt_kopf = Berechnung.Berechnungsschritte(i)
                                        Else
                                            '-- masstabspezifische Daten
                                            Dim NeuerBerechnungsschritt_sort As New XML_Berechnungsschritt_für_Sortierung
                                            NeuerBerechnungsschritt_sort.XML_Berechnungsschritt = Berechnung.Berechnungsschritte(i)

                                            '-- PNR und Datum ermitteln
                                            With Berechnung.Berechnungsschritte(i)
                                                For j = 0 To .Werte.Count - 1
                                                    ' The length check requires text after the "=". An
                                                    ' entry that is only the prefix is skipped and
                                                    ' leaves the default value.
                                                    If .Werte(j).StartsWith(String_pnr) = True AndAlso .Werte(j).Trim.Length > String_pnr.Length Then
                                                        ' Takes everything after the first "=" and converts
                                                        ' it like the point numbers above. A conversion
                                                        ' error here ends the sorting through the outer
                                                        ' Catch.
                                                        NeuerBerechnungsschritt_sort.PNR = System.Convert.ToDecimal(.Werte(j).Substring(.Werte(j).IndexOf("=") + 1).Replace(".", ","))
                                                    ElseIf .Werte(j).StartsWith(String_datum) = True AndAlso .Werte(j).Trim.Length > String_datum.Length Then
                                                        Try
                                                            ' A date that CDate cannot read is ignored, and this
                                                            ' step keeps its default date.
                                                            NeuerBerechnungsschritt_sort.Datum = CDate(.Werte(j).Substring(.Werte(j).IndexOf("=") + 1))
                                                        Catch ex As Exception
                                                            If Debugger.IsAttached Then Stop
                                                        End Try
                                                    End If
                                                Next
                                            End With

                                            Liste_Berechnungsschritte_sort.Add(NeuerBerechnungsschritt_sort)
                                        End If
                                    Next

                                    '-- sortieren der masstabspezifischen Daten
                                    Liste_Berechnungsschritte_sort.Sort(New Sorter_GPS_Messungen)
                                Catch ex As Exception
                                    Funktionen.Fehlerdialog(ex, "Fehler beim Sortieren der GPS-Messungen!")
                                    ' After a sorting error, the flag leaves the steps in their
                                    ' original order.
                                    Fehlerbehandlung_Sortierung_initial = True
                                End Try

                                '-- Neuer Export (inkl. Übernehmen der kopfdaten)
                                If Fehlerbehandlung_Sortierung_initial = False Then
                                    ' Rebuilds the step list: head first, then the sorted
                                    ' measurements, so index 0 is the start-value step when
                                    ' sorting succeeded.
                                    Berechnung.Berechnungsschritte.Clear()

                                    Berechnung.Berechnungsschritte.Add(NeuerBerechnungsschritt_kopf)
                                    For i = 0 To Liste_Berechnungsschritte_sort.Count - 1
                                        Berechnung.Berechnungsschritte.Add(Liste_Berechnungsschritte_sort(i).XML_Berechnungsschritt)
                                    Next
                                End If
                            End If
                        End If


                        '=====================================================================================================
                        '== Besonderheit GPS: Geräteeinstellungen im Kopf abspeichern (Antennentyp, Höhenstatus) ============
                        If Berechnung.Berechnung.Typ = Berechnung_Typen.GPS_erfassen Then
                            ' Device settings start out empty; whatever remains empty is still
                            ' written as "Name=" with no value.
                            Dim Antennentyp As String = String.Empty
                            Dim Antennen_Seriennummer As String = String.Empty
                            Dim Auswertemodus As String = String.Empty
                            Dim Höhenstatus As String = String.Empty
                            Dim Undulationstabelle As String = String.Empty
                            Dim Höhenoffset As String = String.Empty

                            If Projektname = Globale_Objekte.Projektname Then
                                '-- Antennentyp
                                Try
                                    ' For the open project, the settings come from the global
                                    ' parameter object.
                                    Antennentyp = Globale_Objekte.Parameter.GPS_Antennentyp
                                Catch ex As Exception
                                    Antennentyp = ""
                                End Try
                                '-- Seriennummer
                                Antennen_Seriennummer = Globale_Objekte.Parameter.GPS_Seriennummer_Antenne
                                '-- Auswertetyp (DOP-Modus)
                                Auswertemodus = Globale_Objekte.Parameter.GPS_DOP_prüfen
                                '-- Höhenoffset, der manuell festgelegt wurde
                                Höhenoffset = Globale_Objekte.Parameter.GPS_Höhenoffset
                                '-- Höhenstatus
                                If Globale_Objekte.Parameter.Höhenstatus_aktuell Is Nothing = False Then
                                    ' Height status and undulation table are only read when a
                                    ' current height status exists; otherwise both stay empty.
                                    Höhenstatus = Globale_Objekte.Parameter.Höhenstatus_aktuell.HST
                                    '-- Undulationstabelle
                                    If Globale_Objekte.Parameter.Höhenstatus_aktuell.Undulationstabelle Is Nothing = False Then
                                        Undulationstabelle = Globale_Objekte.Parameter.Höhenstatus_aktuell.Undulationstabelle
                                    End If
                                End If
                            Else
                                '-- Antennentyp
                                Try
                                    ' For another project, the settings are read from its stored
                                    ' parameters, each with its own default.
                                    Antennentyp = DB_Access_Temp.getParameter("GPS_Antenne", "0")
                                Catch ex As Exception
                                    Antennentyp = ""
                                End Try
                                '-- Seriennummer
                                Antennen_Seriennummer = DB_Access_Temp.getParameter("gps_seriennummer_antenne", String.Empty)
                                '-- Auswertetyp (DOP-Modus)
                                Dim Text_Defaultwert As String = String.Empty
                                ' The default DOP mode for another project comes from the INI
                                ' setting: HDOP gives "0", PDOP gives "1", and any other value
                                ' gives "".
                                Select Case Globale_Objekte.INI_Werte_Klasse.GPS_DOP_prüfen
                                    Case Globale_Objekte.INI_Werte_Klasse.enum_GPS_DOP_prüfen.HDOP
                                        Text_Defaultwert = "0"
                                    Case Globale_Objekte.INI_Werte_Klasse.enum_GPS_DOP_prüfen.PDOP
                                        Text_Defaultwert = "1"
                                End Select
                                Auswertemodus = DB_Access_Temp.getParameter("GPS_DOP_prüfen", Text_Defaultwert)
                                '-- Höhenoffset, der manuell festgelegt wurde
                                Höhenoffset = DB_Access_Temp.getParameter("GPS_Höhenoffset", String.Empty)
                                '-- Höhenstatus
                                Höhenstatus = DB_Access_Temp.getParameter("HST", String.Empty)
                                ' The undulation table is looked up only when a height status is
                                ' stored. The first height status with the same HST supplies it.
                                If Höhenstatus <> String.Empty Then
                                    '-- Undulationstabelle
                                    Dim Parameterliste As List(Of Höhenstatus) = DB_Access_Temp.getHöhenstati
                                    For Each ht As Höhenstatus In Parameterliste
                                        If ht.HST = Höhenstatus Then
                                            Undulationstabelle = ht.Undulationstabelle
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            ' Maps the stored mode to its name: "0" becomes HDOP, while "1", ""
                            ' and any other value become PDOP.
                            If Auswertemodus = "0" Then
                                Auswertemodus = "HDOP"
                            Else
                                Auswertemodus = "PDOP"
                            End If
                            ' The settings are appended to the first step, which is the head after
                            ' a successful sort. Without sorting, it is whichever step came first.
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.GPS_Antennentyp) & "=" & Antennentyp)
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.GPS_SerienNr_Antenne) & "=" & Antennen_Seriennummer)
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.GPS_DOP) & "=" & Auswertemodus)
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.HST_Höhenstatus) & "=" & Höhenstatus)
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Undulationstabelle) & "=" & Undulationstabelle)
                            ' The height offset is added to every step, not only the first, and
                            ' only when it is not empty.
                            If Höhenoffset <> String.Empty Then
                                For Each ber As XML_Berechnungsschritt In Berechnung.Berechnungsschritte
                                    ber.Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.GPS_Höhenoffset) & "=" & Höhenoffset)
                                Next
                            End If
                        End If

                        '=====================================================================================================
                        '== Besonderheit TS: Geräteeinstellungen im Kopf abspeichern (Linienexzentrizitätsart, Instrumententyp) ====
                        If Berechnung.Berechnung.Typ = Berechnung_Typen.Ziele_erfassen Then
                            ' Total-station calculations get the line eccentricity type and
                            ' instrument type appended to their first step in the same way.
                            Dim Tachymetertyp As String = String.Empty
                            Dim LinExzArt As String = String.Empty

                            If Projektname = Globale_Objekte.Projektname Then
                                '-- Linienexzentrizitätsart
                                LinExzArt = Globale_Objekte.Parameter.LinExzArt
                                '-- Tachymetertyp
                                Tachymetertyp = Globale_Objekte.Parameter.Tachymetertyp
                            Else
                                '-- Linienexzentrizitätsart
                                LinExzArt = DB_Access_Temp.getParameter("linexzart", "LExz. schräg")
                                '-- Tachymetertyp
                                Tachymetertyp = DB_Access_Temp.getParameter("Tachymetertyp", "manuelle Eingabe")
                            End If

                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.LinExzArt) & "=" & LinExzArt)
                            Berechnung.Berechnungsschritte.Item(0).Werte.Add(Berechnungsschritt.String_zu_Eigenschaft(Berechnungsschritt.mögliche_Eigenschaften.Instrument) & "=" & Tachymetertyp)
                        End If
                    End If
                    ' Every calculation is added, whether or not it had steps.
                    Liste_Meßstapel.Add(Berechnung)
                Next

                '-----------------------------------------------------------------------------------------------------------
                '--Wandeln der Liniendaten ------------------------------------------------------------------------------
                '-----------------------------------------------------------------------------------------------------------
                If Linien_exportieren = True Then Liste_Meßstapel.Add(Linien_zu_XML_Berechnung(If(DB_Access_Temp Is Nothing = True, Globale_Objekte.SQL_Datenbankzugriff, DB_Access_Temp)))

                '-----------------------------------------------------------------------------------------------------------
                '--Serialisieren und speichern der Informationen --------------------------------------------------------
                '-----------------------------------------------------------------------------------------------------------
                Dim VerzFinal As String
                ' Same directory fallback as the point export.
                If Verzeichnis_manuell = "" Then
                    VerzFinal = Globale_Objekte.ExportPfad
                Else
                    VerzFinal = Verzeichnis_manuell
                End If

                ' The stack index is padded to two digits. Example: project "Nord" with stack "3"
                ' gives Nord_M03.xml, "12" gives Nord_M12.xml, and "123" stays unpadded as
                ' Nord_M123.xml.
                Dim Dateiname As String = Path.Combine(VerzFinal, Projektname & "_M" & Meßstapel.PadLeft(2, "0"c) & ".xml")
                ' As in the point export, the path is returned only when the serializer reports
                ' success.
                If funk.SerialisiereObjekt_XML(Liste_Meßstapel, Dateiname, Nothing) = True Then
                    Datei = Dateiname
                End If


            Catch ex As Exception
                ' Reported in a dialog and not rethrown; the method then closes the connection and
                ' returns the empty string.
                Funktionen.Fehlerdialog(ex, "Datenaustausch (GEO8 Meßstapel-XML)")
            End Try

            ' Runs after both success and a caught exception, so a connection to another project
            ' opened above is closed on either path.
            If Not DB_Temp Is Nothing Then
                DB_Temp.Schließe_Verbindungen(False)
            End If

            Return Datei 'Pfad zum XML-Export (oder "")
        End Function

    End Class


End Class
