' Re-evaluates three kinds of stored construction calculations for the measurement editing form:
' intermediate points on a circular arc, a circle-circle intersection, and a line intersection
' with optional parallel shifts. Each method loads the steps of one calculation from the database
' and walks them in stored order inside a database transaction. A start-values step fills the
' shared point, position and height arrays first, and a result step then computes from those
' arrays through the matching Rechnen_* helper. The helper's output is read back from the form
' fields _Bogenberechnung, _Bogenschnitt or _Geraden_Parallelenschnitt and turned into Punkt
' objects. Each point goes through Mittelung_und_Differenzen_prüfen and, for the Neubestimmung
' code, is stored via Punkt_Global_aktualisieren; failures are added to _Fehler_Log instead. The
' form flags _Neuauswertung_Abbruch and _Berechnung_überspringen end the step loop, and chkAusgabe
' switches an optional intermediate-result dialog on or off.
Imports Resco.AdvancedList
Imports Resco.Controls
Imports Resco.BaseControls
Imports Resco.Controls.AdvancedTree
Imports NorbeTia
Imports NorbeTia.Basis.Funktionen
Imports Messfunktionen = NorbeTia.Basis.Funktionen

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

    'Kreisbogenberechnung
    Private Sub Bogen_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung)

        ' Number of intermediate points the result step asks for. It sets both how many point
        ' numbers are generated and how many points Rechnen_Bogenberechnung is asked for.
        Dim Anzahl_Bogenpunkte As Integer

        ' Steps are processed in stored order. The start-values step must come before the
        ' Kreisbogenberechnung step, because Rechnen_Bogenberechnung reads the arrays that step
        ' fills. The first Kreisbogenberechnung step ends the loop whether or not it produced
        ' points, so later steps are never reached.
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        ' Fallback accuracy level for points whose step carries an empty or "0" GST. It is handed
        ' to Ausgangspunkte_ermitteln before the fallback check further down uses it.
        Dim GST_Default As String = ""

        ' VB array bounds are upper indices, so 2 gives three slots (0..2): start, middle and end
        ' point of the arc, shown in the preview as BA, M and BE.
        Dim Anzahl_Ausgangspunkte As Integer = 2
        Dim Ausgangspunkt_Punktnummern(Anzahl_Ausgangspunkte) As String

        Dim Ausgangspunkte(Anzahl_Ausgangspunkte) As Punkt

        Dim Ausgangspunkt_Lagen(Anzahl_Ausgangspunkte) As Lage
        Dim Ausgangspunkt_Höhen(Anzahl_Ausgangspunkte) As Höhe

        ' The Finally block commits this transaction on every exit: normal end, any Exit For, or
        ' an exception, which still propagates to the caller after the commit.
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        Try

        If Berechnungsschritte.Count > 0 Then


            For i As Integer = 0 To Berechnungsschritte.Count - 1

                If Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung_Ausgangswerte Then

                    ' Fills the parallel arrays slot by slot for the three arc points. The two
                    ' flags checked next are read right after this call.
                    Me.Ausgangspunkte_ermitteln(Anzahl_Ausgangspunkte, Berechnungsschritte.Item(i), Ausgangspunkt_Punktnummern, Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, GST_Default, True)

                    ' An abort leaves the loop at once, so no result step of this calculation is
                    ' computed. Only the counter step after the loop still runs.
                    If _Neuauswertung_Abbruch = True Then
                        Exit For
                    End If

                    ' Skipping this calculation also ends the loop, with the same effect here as
                    ' an abort.
                    If _Berechnung_überspringen = True Then
                        Exit For
                    End If


                    ' The optional preview runs the arc calculation with 0 as the point count,
                    ' because the text only needs arc length and the two computed radii.
                    If Me.chkAusgabe.Checked = True Then
                        Try
                            Rechnen_Bogenberechnung(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, 0)

                            Dim Ergebnistext As String

                            ' Lists the point numbers in slots 0, 1 and 2, the arc length, and
                            ' radii R1 and R2 computed towards BA and BE, all with three decimals.
                            Ergebnistext = "Kreisbogenberechnung" & Environment.NewLine & Environment.NewLine & "PNR BA: " & Ausgangspunkte(0).Punktnummer & Environment.NewLine & "PNR M : " & Ausgangspunkte(1).Punktnummer & Environment.NewLine & "PNR BE: " & Ausgangspunkte(2).Punktnummer & Environment.NewLine & Environment.NewLine & _
                                "Bogenlänge: " & _Bogenberechnung.Bogenlänge.ToString("0.000") & Environment.NewLine & Environment.NewLine & _
                                "R1: " & _Bogenberechnung.RadiusGerechnetBA.ToString("0.000") & " / R2: " & _Bogenberechnung.RadiusgerechnetBE.ToString("0.000")

                            ' Answer 0 is the plain OK button. Any other index, such as the second
                            ' button, clears chkAusgabe, so later start-values steps in this and
                            ' further calculations skip the preview.
                            Dim diAntwort As Integer = Messagebox_mit_Auswahlliste_anzeigen(Ergebnistext, 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)

                            If Not diAntwort = 0 Then
                                chkAusgabe.Checked = False
                            End If
                        Catch ex As Exception
                            ' A failure while building or showing the preview is logged and
                            ' swallowed, so evaluation carries on with the current step.
                            Fehler_Log_Datei_schreiben(ex, "Neuauswertung: Fehler bei der Anzeige der Zwischenergebnisse", False)
                        End Try
                    End If

                ElseIf Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreisbogenberechnung Then

                    Dim Punktcode_Index As Berechnungsschritt.mögliche_Punktcodes

                    ' The stored code is a string; CInt converts it before it is taken as the enum
                    ' value.
                    Punktcode_Index = CInt(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))

                    Dim Grenz_Art As String
                    Dim GST As String
                    Dim Description As String
                    Dim LST As String
                    Dim OA As String
                    Dim SYM As String

                    ' Unlike the other two methods, which use Continue For, an ignored arc step
                    ' ends the loop. No points are created for it and later steps are skipped.
                    If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        Exit For
                    End If

                    GST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    Grenz_Art = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)

                    SYM = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    Description = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)

                    LST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)

                    OA = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)

                    ' The fallback is applied before any point is built, so every generated point
                    ' of this step carries the same accuracy level.
                    If GST = "" OrElse GST = "0" Then
                        GST = GST_Default
                    End If

                    Anzahl_Bogenpunkte = CInt(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Anzahl_Bogenpunkte))

                    ' This time the calculation runs with the requested count; the intermediate
                    ' points are read from _Bogenberechnung.Zwischenpunkte below.
                    Rechnen_Bogenberechnung(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Anzahl_Bogenpunkte)

                    Dim liZwischenpunkt_Punktnummern As New List(Of String)

                    ' PNR1 is the first point number. Dots are swapped to commas before
                    ' Convert.ToDecimal, which parses with the current culture, so this expects a
                    ' comma as decimal separator.
                    Dim PUNKTNUMMER_AUTOINKREMENT As Decimal = Convert.ToDecimal(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1).Replace(".", ","))

                    ' Generates consecutive numbers from PNR1 in steps of 1 and converts them back
                    ' to dot notation. Example: PNR1 "5000" with 3 arc points gives "5000",
                    ' "5001", "5002". Under a comma culture, "12.5" gives "12.5", "13.5", "14.5".
                    For i1 As Integer = 0 To Anzahl_Bogenpunkte - 1
                        liZwischenpunkt_Punktnummern.Add((PUNKTNUMMER_AUTOINKREMENT + i1).ToString.Replace(",", "."))
                    Next

                    ' An empty Zwischenpunkte array means no intermediate points came back. The
                    ' Else branch then logs one entry per expected point number.
                    If _Bogenberechnung.Zwischenpunkte.Length > 0 Then

                        ' Numbers are matched by array position, so liZwischenpunkt_Punktnummern
                        ' needs at least as many entries as Zwischenpunkte. A Nothing entry is
                        ' skipped but still uses up its number.
                        For llPunkt As Integer = 0 To _Bogenberechnung.Zwischenpunkte.Length - 1
                            If _Bogenberechnung.Zwischenpunkte(llPunkt) Is Nothing Then Continue For

                            Dim liPunkt As New Punkt

                            liPunkt.Punktnummer = liZwischenpunkt_Punktnummern.Item(llPunkt)
                            liPunkt.ALKIS_Abmarkung = Grenz_Art
                            liPunkt.ALKIS_Objektart = OA
                            liPunkt.Symbolcode = SYM
                            liPunkt.Lagen(0).ALKIS_Description = Description
                            liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = GST
                            liPunkt.Lagen(0).ALKIS_Koordinatenstatus = LST
                            ' The position status comes from the form default, not from the step.
                            liPunkt.Lagen(0).Lagestatus = _Default_LST
                            liPunkt.Lagen(0).X = _Bogenberechnung.Zwischenpunkte(llPunkt).X
                            liPunkt.Lagen(0).Y = _Bogenberechnung.Zwischenpunkte(llPunkt).Y
                            ' Records the producing step, so the stored position can be traced
                            ' back to it.
                            liPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = Berechnungsschritte.Item(i).ID

                            ' A height entry is created only for a non-zero Z; with Z = 0 and no
                            ' existing height, the point stays position-only. The other two
                            ' methods require Z > 0 instead.
                            If liPunkt.Höhen.Count = 0 AndAlso _Bogenberechnung.Zwischenpunkte(llPunkt).Z <> 0 Then
                                liPunkt.Höhen.Add(New Höhe)
                            End If
                            If liPunkt.Höhen.Count > 0 Then
                                liPunkt.Höhen(0).ci = _Bogenberechnung.Zwischenpunkte(llPunkt).Z
                                liPunkt.Höhen(0).Höhenstatus = _Default_HST
                                liPunkt.Höhen(0).ist_Alt_Höhe = False
                            End If

                            ' The returned point is the one passed on. In this method it is used
                            ' without a Nothing check.
                            liPunkt = Mittelung_und_Differenzen_prüfen(liPunkt, Berechnungsschritte.Item(i))

                            ' Only Neubestimmung points are stored and counted. Other codes still
                            ' go through the comparison above but are not written.
                            If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                                Punkt_Global_aktualisieren(liPunkt, False, False, -1)


                                Me._Anzahl_Punkte_berechnet += 1

                                ' When the flag is off, each stored arc point adds one to the
                                ' global counter. When it is on, the whole arc adds one after the
                                ' loop instead.
                                If Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen = False Then
                                    Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
                                End If

                            End If

                        Next
                        ' Leaves the loop after the first arc result step.
                        Exit For

                    Else

                        For llPunkt As Integer = 0 To liZwischenpunkt_Punktnummern.Count - 1
                            ' The message stays empty when the calculator reports Normal status;
                            ' any other status is logged as an exceeded radius tolerance.
                            _Fehler_Log.Add(New Messwerte_Log_Eintrag(Berechnung_zum_Bearbeiten, liZwischenpunkt_Punktnummern.Item(llPunkt), If(_Bogenberechnung.Status = Formeln.Formeln.ZwischenPunktberechnung.StatusCodes.Normal, "", "Radius: Toleranz überschritten"), _Aktueller_Meßstapelname, _Aktuelle_Berechnung_Index))
                        Next

                        Exit For
                    End If
                End If
            Next
        End If


        ' Runs whenever the loop ends without an exception, including after an abort, a skip, an
        ' ignored step or an empty arc. The calculation then counts as one computed point in each
        ' of those cases.
        If Anzahl_zu_berechnende_Neupunkte_Kreisbogenberechnung_als_1_zählen Then
            Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
        End If

        Finally
        ' Commits even while an exception is passing through.
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try

    End Sub

    'Bogenschnitt
    Private Sub Bogenschnitt_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung)

        ' Set to 1 below, which gives two-slot arrays (0..1) for the circle centres MP1 and MP2.
        Dim Anzahl_Ausgangspunkte As Integer

        ' A start-values step fills the centre arrays, and each following Bogenschnitt step
        ' intersects circles around those centres with radii stored in that step. The loop
        ' continues after a result step, so one calculation can yield several points from the same
        ' centres.
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        ' The radii keep their values between steps. A preview before any result step runs with
        ' both radii at 0, and a later preview reuses the radii of the previous result step.
        Dim Radius1 As Double = 0
        Dim Radius2 As Double = 0

        ' Passed to Ausgangspunkte_ermitteln. Later it is written into the accuracy level of
        ' stored points whose level is empty or "0"; the Integer becomes a String on that
        ' assignment.
        Dim Anzahl_Ausgangspunkte_Index As Integer = 0

        Anzahl_Ausgangspunkte = 1 'MP1/MP2

        Dim Ausgangspunkt_Punktnummern(Anzahl_Ausgangspunkte) As String

        Dim Ausgangspunkte(Anzahl_Ausgangspunkte) As Punkt

        Dim Ausgangspunkt_Lagen(Anzahl_Ausgangspunkte) As Lage
        Dim Ausgangspunkt_Höhen(Anzahl_Ausgangspunkte) As Höhe

        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        Try

        If Berechnungsschritte.Count > 0 Then


            For i As Integer = 0 To Berechnungsschritte.Count - 1

                If Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt_Ausgangswerte Then

                    ' Fills the two centre slots. The abort and skip flags read next end the loop
                    ' just as in the arc method.
                    Me.Ausgangspunkte_ermitteln(Anzahl_Ausgangspunkte, Berechnungsschritte.Item(i), Ausgangspunkt_Punktnummern, Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Anzahl_Ausgangspunkte_Index, True)

                    If _Neuauswertung_Abbruch = True Then
                        Exit For
                    End If

                    If _Berechnung_überspringen = True Then
                        Exit For
                    End If

                    If Me.chkAusgabe.Checked = True Then
                        Try
                            Rechnen_Bogenschnitt(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Radius1, Radius2)

                            Dim Ausgabetext As String

                            Dim STR_mp1_mp2 As Double = 0
                            Dim AZ_mp1_mp2 As Double = 0

                            ' Its first argument is shown below as the distance S 1-2 between the
                            ' two centres, with three decimals.
                            Funktionen.Richtungswinkel(STR_mp1_mp2, AZ_mp1_mp2, _Bogenschnitt.MP1, _Bogenschnitt.MP2, False)

                            Ausgabetext = "Schnitt, Kreis-Kreis" & Environment.NewLine & Environment.NewLine & "PNR 1: " & Ausgangspunkte(0).Punktnummer & Environment.NewLine & "PNR 2: " & Ausgangspunkte(1).Punktnummer & Environment.NewLine & Environment.NewLine & _
                                "S 1-2: " & STR_mp1_mp2.ToString("0.000")

                            ' Same handling as the arc preview: any answer other than 0 turns
                            ' previews off.
                            Dim diAntwort As Integer = Messagebox_mit_Auswahlliste_anzeigen(Ausgabetext, 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)

                            If Not diAntwort = 0 Then
                                chkAusgabe.Checked = False
                            End If
                        Catch ex As Exception
                            Fehler_Log_Datei_schreiben(ex, "Neuauswertung: Fehler bei der Anzeige der Zwischenergebnisse", False)
                        End Try
                    End If

                ElseIf Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Bogenschnitt Then
                    ' Both counters rise before the Ignorieren check, so ignored steps are counted
                    ' too.
                    _Anzahl_Punkte_berechnet += 1
                    Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1

                    Dim Punktcode_Index As Berechnungsschritt.mögliche_Punktcodes

                    Punktcode_Index = CInt(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))

                    Dim Grenz_Art As String
                    Dim GST As String
                    Dim Description As String
                    Dim LST As String
                    Dim OA As String
                    Dim SYM As String

                    If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        ' An ignored step is skipped, and the loop moves on to the next step.
                        Continue For
                    End If

                    GST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)


                    Grenz_Art = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)

                    SYM = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    Description = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)

                    LST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)

                    OA = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)

                    ' CDbl parses with the current culture. These radii stay in place for the next
                    ' preview and result step.
                    Radius1 = CDbl(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1))
                    Radius2 = CDbl(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius2))

                    Rechnen_Bogenschnitt(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Radius1, Radius2)

                    ' Werte is Nothing when no usable intersection exists; the reason is then read
                    ' from _Bogenschnitt.Status.
                    If Not _Bogenschnitt.Werte Is Nothing Then

                        Dim liPunkt As New Punkt

                        ' The point number is taken from PNR1 as stored, without the dot/comma
                        ' handling of the arc method.
                        liPunkt.Punktnummer = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        liPunkt.ALKIS_Abmarkung = Grenz_Art
                        liPunkt.ALKIS_Objektart = OA
                        liPunkt.Symbolcode = SYM
                        liPunkt.Lagen(0).ALKIS_Description = Description
                        liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = GST
                        liPunkt.Lagen(0).ALKIS_Koordinatenstatus = LST
                        liPunkt.Lagen(0).Lagestatus = _Default_LST
                        liPunkt.Lagen(0).X = _Bogenschnitt.Werte.X
                        liPunkt.Lagen(0).Y = _Bogenschnitt.Werte.Y
                        liPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = Berechnungsschritte.Item(i).ID

                        ' A height entry is created only for Z greater than 0.
                        If liPunkt.Höhen.Count = 0 AndAlso _Bogenschnitt.Werte.Z > 0 Then
                            liPunkt.Höhen.Add(New Höhe)
                        End If
                        If liPunkt.Höhen.Count > 0 Then
                            liPunkt.Höhen(0).ci = _Bogenschnitt.Werte.Z
                            liPunkt.Höhen(0).Höhenstatus = _Default_HST
                            liPunkt.Höhen(0).ist_Alt_Höhe = False
                        End If

                        liPunkt = Mittelung_und_Differenzen_prüfen(liPunkt, Berechnungsschritte.Item(i))

                        If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso Not liPunkt Is Nothing Then
                            ' The accuracy fallback is applied after
                            ' Mittelung_und_Differenzen_prüfen, and only to a non-Nothing point
                            ' that will be stored.
                            If liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
                                liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = Anzahl_Ausgangspunkte_Index
                            End If

                            Punkt_Global_aktualisieren(liPunkt, False, False, -1)
                        End If

                    Else

                        Dim Fehler_String As String = ""

                        ' Statuses other than these four leave the message empty, yet an entry is
                        ' still logged.
                        Select Case _Bogenschnitt.Status
                            Case Formeln.Formeln.KreisBogenschnitt.InitCodes.BogenpunkteGleich
                                Fehler_String = "Bogenpunkte identisch"
                            Case Formeln.Formeln.KreisBogenschnitt.InitCodes.KeinSchnittMöglich
                                Fehler_String = "kein Schnitt möglich"
                            Case Formeln.Formeln.KreisBogenschnitt.InitCodes.nurEinSchnittpunkt
                                Fehler_String = "nur ein Schnittpunkt"
                            Case Formeln.Formeln.KreisBogenschnitt.InitCodes.schleifenderSchnitt
                                Fehler_String = "schleifender Schnitt"
                        End Select

                        ' Logged under the point number this step would have created.
                        _Fehler_Log.Add(New Messwerte_Log_Eintrag(Berechnung_zum_Bearbeiten, Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1), Fehler_String, _Aktueller_Meßstapelname, _Aktuelle_Berechnung_Index))

                    End If

                End If

            Next

        End If

        Finally
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try

    End Sub

    'Geradenschnitt und Parallelverschiebung der Geraden
    Private Sub Geraden_Parallelenschnitt_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung)

        Dim Anzahl_Ausgangspunkte As Integer

        ' Follows the same step pattern as the circle intersection. A start-values step fills the
        ' four line points, and each later result step intersects the two lines after the parallel
        ' data given in that step. The loop continues after each result step.
        Dim Berechnungsschritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)

        ' The shift values and parallel point data keep their values across steps. A preview
        ' before the first result step uses 0, empty numbers and False, and a later one reuses the
        ' previous step's values.
        Dim Rauten1 As Double = 0
        Dim Rauten2 As Double = 0

        Dim Parallel1_PNR As String = ""
        Dim Parallel2_PNR As String = ""

        Dim Parallel1_Altpunkt As Boolean
        Dim Parallel2_Altpunkt As Boolean

        Dim Anzahl_Ausgangspunkte_Index As Integer = 0

        Anzahl_Ausgangspunkte = 3 '1-2/3-4

        Dim Ausgangspunkt_Punktnummern(Anzahl_Ausgangspunkte) As String

        Dim Ausgangspunkte(Anzahl_Ausgangspunkte) As Punkt

        Dim Ausgangspunkt_Lagen(Anzahl_Ausgangspunkte) As Lage
        Dim Ausgangspunkt_Höhen(Anzahl_Ausgangspunkte) As Höhe

        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        Try

        If Berechnungsschritte.Count > 0 Then


            For i As Integer = 0 To Berechnungsschritte.Count - 1

                If Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt_Ausgangswerte Then

                    Me.Ausgangspunkte_ermitteln(Anzahl_Ausgangspunkte, Berechnungsschritte.Item(i), Ausgangspunkt_Punktnummern, Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Anzahl_Ausgangspunkte_Index, True)

                    If _Neuauswertung_Abbruch = True Then
                        Exit For
                    End If

                    If _Berechnung_überspringen = True Then
                        Exit For
                    End If

                    If Me.chkAusgabe.Checked = True Then
                        Try
                            ' The preview shows StrG1 and StrG2 as S 1-2 and S 3-4 with three
                            ' decimals. It also shows the intersection quality and the angle
                            ' converted by Bogenmaß_zu_Gradmaß, both with four decimals.
                            Rechnen_Geraden_Parallelenschnitt(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Rauten1, Rauten2, Parallel1_PNR, Parallel2_PNR, Parallel1_Altpunkt, Parallel2_Altpunkt)

                            Dim Ausgabetext As String

                            Ausgabetext = "Schnitt, Geraden" & Environment.NewLine & Environment.NewLine & _
                                "Gerade 1: " & Ausgangspunkte(0).Punktnummer & " - " & Ausgangspunkte(1).Punktnummer & Environment.NewLine & _
                                "Gerade 2: " & Ausgangspunkte(2).Punktnummer & " - " & Ausgangspunkte(3).Punktnummer & Environment.NewLine & Environment.NewLine & _
                                "S 1-2: " & _Geraden_Parallelenschnitt.StrG1.ToString("0.000") & " / S 3-4: " & _Geraden_Parallelenschnitt.StrG2.ToString("0.000") & Environment.NewLine & Environment.NewLine & _
                                "Schnittgüte: " & _Geraden_Parallelenschnitt.SchnittGüte.ToString("0.0000") & Environment.NewLine & "Schnittwinkel: " & Global.NorbeTia.Basis.Funktionen.Bogenmaß_zu_Gradmaß(_Geraden_Parallelenschnitt.SchnittWinkel).ToString("0.0000")

                            Dim diAntwort As Integer = Messagebox_mit_Auswahlliste_anzeigen(Ausgabetext, 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)

                            If Not diAntwort = 0 Then
                                chkAusgabe.Checked = False
                            End If
                        Catch ex As Exception
                            Fehler_Log_Datei_schreiben(ex, "Neuauswertung: Fehler bei der Anzeige der Zwischenergebnisse", False)
                        End Try
                    End If

                ElseIf Berechnungsschritte.Item(i).Typ = Berechnungsschritt.Typdefinitionen_BS.Geraden_Parallelenschnitt Then
                    ' Counted before the Ignorieren check, as in the circle intersection.
                    _Anzahl_Punkte_berechnet += 1
                    Globale_Objekte.NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1

                    Dim Punktcode_Index As Berechnungsschritt.mögliche_Punktcodes

                    Punktcode_Index = CInt(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index))

                    Dim Grenz_Art As String
                    Dim GST As String
                    Dim Description As String
                    Dim LST As String
                    Dim OA As String
                    Dim SYM As String

                    If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        Continue For
                    End If

                    GST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                    Grenz_Art = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)

                    SYM = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)

                    Description = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)

                    LST = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)

                    OA = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)

                    Rauten1 = CDbl(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1))
                    Rauten2 = CDbl(Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute2))

                    ' Parallel point numbers and their Altpunkt flags are read from the step and
                    ' passed unchanged to Rechnen_Geraden_Parallelenschnitt together with the two
                    ' shift values.
                    Parallel1_PNR = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR)
                    Parallel2_PNR = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt2_PNR)

                    Parallel1_Altpunkt = Berechnungsschritte.Item(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR_ist_Altpunkt)
                    Parallel2_Altpunkt = Berechnungsschritte.Item(i).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt2_PNR_ist_Altpunkt)

                    'Geradenschnitt und Parallelverschiebung der Geraden
                    Rechnen_Geraden_Parallelenschnitt(Ausgangspunkte, Ausgangspunkt_Lagen, Ausgangspunkt_Höhen, Rauten1, Rauten2, Parallel1_PNR, Parallel2_PNR, Parallel1_Altpunkt, Parallel2_Altpunkt)

                    ' Werte is Nothing when no intersection point is produced; the cause is then
                    ' looked up first in InitStatus and then in Status.
                    If Not _Geraden_Parallelenschnitt.Werte Is Nothing Then

                        Dim liPunkt As New Punkt

                        liPunkt.Punktnummer = Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        liPunkt.ALKIS_Abmarkung = Grenz_Art
                        liPunkt.ALKIS_Objektart = OA
                        liPunkt.Symbolcode = SYM
                        liPunkt.Lagen(0).ALKIS_Description = Description
                        liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = GST
                        liPunkt.Lagen(0).ALKIS_Koordinatenstatus = LST
                        liPunkt.Lagen(0).Lagestatus = _Default_LST
                        liPunkt.Lagen(0).X = _Geraden_Parallelenschnitt.Werte.X
                        liPunkt.Lagen(0).Y = _Geraden_Parallelenschnitt.Werte.Y
                        liPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = Berechnungsschritte.Item(i).ID

                        ' A height entry is created only for Z greater than 0.
                        If liPunkt.Höhen.Count = 0 AndAlso _Geraden_Parallelenschnitt.Werte.Z > 0 Then
                            liPunkt.Höhen.Add(New Höhe)
                        End If
                        If liPunkt.Höhen.Count > 0 Then
                            liPunkt.Höhen(0).ci = _Geraden_Parallelenschnitt.Werte.Z
                            liPunkt.Höhen(0).Höhenstatus = _Default_HST
                            liPunkt.Höhen(0).ist_Alt_Höhe = False
                        End If

                        liPunkt = Mittelung_und_Differenzen_prüfen(liPunkt, Berechnungsschritte.Item(i))

                        ' Storing follows the circle intersection rules: Neubestimmung only, a
                        ' non-Nothing point, and the accuracy fallback to
                        ' Anzahl_Ausgangspunkte_Index.
                        If Punktcode_Index = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso Not liPunkt Is Nothing Then
                            If liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
                                liPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = Anzahl_Ausgangspunkte_Index
                            End If

                            Punkt_Global_aktualisieren(liPunkt, False, False, -1)
                        End If

                    Else

                        Dim Fehler_String As String = ""

                        ' Setup errors from InitStatus take precedence; Status is consulted only
                        ' if none of them matched.
                        Select Case _Geraden_Parallelenschnitt.InitStatus
                            Case Formeln.Formeln.Geradenschnitt.InitCodes.KeinSchnittmöglich
                                Fehler_String = "kein Schnitt möglich"
                            Case Formeln.Formeln.Geradenschnitt.InitCodes.schleifenderSchnitt
                                Fehler_String = "schleifender Schnitt"
                        End Select

                        If Fehler_String = "" Then
                            ' Schnitt_AP is the only run status turned into a message. Any other
                            ' status leaves the message empty, and the entry is logged without
                            ' text.
                            Select Case _Geraden_Parallelenschnitt.Status
                                Case Formeln.Formeln.Geradenschnitt.StatusCodes.Schnitt_AP
                                    Fehler_String = "Schnittpunkt außerhalb"
                            End Select
                        End If

                        _Fehler_Log.Add(New Messwerte_Log_Eintrag(Berechnung_zum_Bearbeiten, Berechnungsschritte.Item(i).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1), Fehler_String, _Aktueller_Meßstapelname, _Aktuelle_Berechnung_Index))

                    End If

                End If

            Next

        End If

        Finally
        ' Commits on every exit path, as in the other two methods.
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try

    End Sub

End Class
