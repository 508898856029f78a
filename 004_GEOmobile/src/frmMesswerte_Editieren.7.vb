' Re-evaluates two kinds of stored calculations for the measurement-editing form: a circle-line
' intersection and a Helmert transformation, plus a helper that reads a point number and its Alt
' flag from a calculation step. Both calculation methods load their steps from the database and
' walk them in stored order. A start-value step sets up the shared inputs, either the point arrays
' or the pass-point lists and parameters, which the result steps after it then use. Each result
' step builds a new Punkt from the step's stored attributes and the computed coordinates, runs it
' through Mittelung_und_Differenzen_prüfen, and writes it globally only for the Neubestimmung
' point code. Abort and skip flags end the step loops, intersection failures go to _Fehler_Log,
' and the database work of each method runs inside one transaction that a Finally block commits.
Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Intersection steps have no start points of their own. They reuse the arrays, R, h and
    ''' Parallelpunkt that the most recent Kreis_Geradenschnitt_Ausgangswerte step filled, so the
    ''' start-value step must come before them in the stored order.
    ''' </summary>
    Private Sub Kreis_Geradenschnitt_Berechnung(ByVal Berechnung_zum_Bearbeiten As Berechnung)
        Dim alle_Schritte As List(Of Berechnungsschritt)
        Dim Schritt_Index As Integer
        Dim Lösungsmethode As Integer
        Dim Lösungsmethode_Textdaten As String()
        Dim R As Double
        Dim h As Double
        Dim Parallelpunkt As String
        Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes
        Dim Ausgangspunkte As Punkt()
        Dim Ausgangslagen As Lage()
        Dim Ausgangshöhen As Höhe()
        Dim Akt_Geradenschnittpunkt As Global.NorbeTia.Formeln.Ortho
        Dim GST As String
        Dim ABM As String
        Dim SY As String
        Dim Description As String
        Dim KST As String
        Dim OA As String
        Dim Ausgabe_Fehler_Statuscode As Integer
        Dim Ausgabe_Fehler_Meldung As String

        Dim NeuPunkt As Punkt

        ' ReDim with upper bound 2 gives three elements (indices 0 to 1 to 2). The display below
        ' reads them as line start, line end and circle centre ("PNR 1", "PNR 2", "PNR KM").
        Lösungsmethode = 2
        ReDim Lösungsmethode_Textdaten(Lösungsmethode)
        ReDim Ausgangspunkte(Lösungsmethode)
        ReDim Ausgangslagen(Lösungsmethode)
        ReDim Ausgangshöhen(Lösungsmethode)
        'Berechnungsschritte laden
        alle_Schritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        ' R, h and Parallelpunkt are reset here so that the preview calculation in a start-value
        ' step runs with zero values. Each intersection step then overwrites them with its own
        ' stored values.
        R = 0
        h = 0
        Parallelpunkt = ""
        ' Starts at 0 and is handed to Ausgangspunkte_ermitteln. Whatever it holds afterwards is
        ' used as the fallback accuracy level for new points whose stored GST is empty or "0".
        Ausgabe_Fehler_Statuscode = 0
        'Berechnungsschritte durchlaufen und Kreis-Geradenschnitt berechnen
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        Try
        If alle_Schritte.Count > 0 Then
            For Schritt_Index = 0 To alle_Schritte.Count - 1
                If alle_Schritte(Schritt_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt_Ausgangswerte Then
                    ' The trailing True and the ByRef arrays let this call fill the three start
                    ' arrays and the text data for the two-point-plus-centre method. It may also
                    ' set the abort or skip flag that is checked right after it.
                    Ausgangspunkte_ermitteln(Lösungsmethode, alle_Schritte(Schritt_Index), Lösungsmethode_Textdaten, Ausgangspunkte, Ausgangslagen, Ausgangshöhen, Ausgabe_Fehler_Statuscode, True)
                    ' Both flags leave the step loop entirely, so no intersection step after this
                    ' start-value step is evaluated.
                    If _Neuauswertung_Abbruch = True Then
                        Exit For
                    ElseIf _Berechnung_überspringen = True Then
                        Exit For
                    ElseIf chkAusgabe.Checked = True Then
                        Try
                            ' Runs the intersection once with the reset values so that
                            ' _Kreis_Geradenschnitt holds PA, PE and PM for the interim figures
                            ' below.
                            Rechnen_Kreis_Geradenschnitt(Ausgangspunkte, Ausgangslagen, Ausgangshöhen, R, h, Parallelpunkt)
                            Dim Strecke As Double
                            Dim Istrichtungswinkel As Double
                            Dim Sollrichtungswinkel As Double
                            Dim sollstrecke As Double
                            Dim dy As Double
                            Dim dx As Double
                            Strecke = 0
                            Sollrichtungswinkel = 0
                            sollstrecke = 0
                            Istrichtungswinkel = 0
                            ' Richtungswinkel returns by reference the distance and the bearing
                            ' from PA, first towards PM and then towards PE. Strecke is thus the
                            ' line length S 1-2, and sollstrecke is the distance to the circle
                            ' point.
                            Funktionen.Richtungswinkel(sollstrecke, Sollrichtungswinkel, _Kreis_Geradenschnitt.PA, _Kreis_Geradenschnitt.PM, False)
                            Funktionen.Richtungswinkel(Strecke, Istrichtungswinkel, _Kreis_Geradenschnitt.PA, _Kreis_Geradenschnitt.PE, False)
                            ' Splits the PA→PM distance into a component across the line (dy, from
                            ' the sine of the bearing difference) and one along it (dx, from the
                            ' cosine), each divided by Rechenparameter.QStr. Example: a bearing
                            ' difference of 0 gives dy = 0 and dx = sollstrecke / QStr before a1
                            ' is subtracted.
                            dy = Math.Sin(Sollrichtungswinkel - Istrichtungswinkel) * sollstrecke / Global.NorbeTia.Formeln.Rechenparameter.QStr
                            dx = Math.Cos(Sollrichtungswinkel - Istrichtungswinkel) * sollstrecke / Global.NorbeTia.Formeln.Rechenparameter.QStr
                            dy = dy - _Kreis_Geradenschnitt.a1
                            ' Button index 0 is plain OK. Any other return, i.e. the "OK without
                            ' further prompts" button, unchecks chkAusgabe, so later start-value
                            ' steps of this run skip the display.
                            If Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Schnitt, Gerade-Kreis" & Environment.NewLine & Environment.NewLine & "PNR 1 : " & Ausgangspunkte(0).Punktnummer & Environment.NewLine & "PNR 2 : " & Ausgangspunkte(1).Punktnummer & Environment.NewLine & "PNR KM: " & Ausgangspunkte(2).Punktnummer & Environment.NewLine & Environment.NewLine & "S 1-2: " & Strecke.ToString("0.000") & Environment.NewLine & Environment.NewLine & "ΔY: " & dy.ToString("0.000") & " / ΔX: " & dx.ToString("0.000"), 0, New String() {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1) <> 0 Then
                                chkAusgabe.Checked = False
                            End If
                        Catch ex As Exception
                            Funktionen.Fehler_Log_Datei_schreiben(ex, "Neuauswertung: Fehler bei der Anzeige der Zwischenergebnisse", False)
                        End Try
                    End If
                ElseIf alle_Schritte(Schritt_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Kreis_Geradenschnitt Then
                    ' Both counters are raised before the point code is checked, so steps marked
                    ' Ignorieren are counted too.
                    _Anzahl_Punkte_berechnet += 1
                    NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
                    ' The point code is stored as text. It is converted to Integer and then cast
                    ' to the enum, so a non-numeric value throws here.
                    Punktcode = CType(CInt(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)), Berechnungsschritt.mögliche_Punktcodes)
                    If Punktcode <> Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        GST = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                        ABM = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                        SY = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                        Description = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                        KST = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                        OA = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                        ' R and h come from the Raute1 and Radius1 properties of this step and
                        ' replace the values left over from earlier steps before the intersection
                        ' is computed.
                        R = CDbl(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Raute1))
                        h = CDbl(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Radius1))
                        Parallelpunkt = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Parallelpunkt1_PNR)
                        Rechnen_Kreis_Geradenschnitt(Ausgangspunkte, Ausgangslagen, Ausgangshöhen, R, h, Parallelpunkt)
                        ' Nothing means no usable intersection. The Else branch then reads
                        ' _Kreis_Geradenschnitt.Status to pick the log text.
                        Akt_Geradenschnittpunkt = _Kreis_Geradenschnitt.ermittle_nächsten_Schnittpunkt()
                        'Bei Bedarf Neupunktliste aktualisieren
                        If Akt_Geradenschnittpunkt IsNot Nothing Then
                            ' A fresh Punkt is filled only from this step's stored attributes and
                            ' the computed X/Y. The Lagen(0) access relies on the constructor
                            ' providing a first position.
                            NeuPunkt = New Punkt
                            NeuPunkt.Punktnummer = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                            NeuPunkt.ALKIS_Abmarkung = ABM
                            NeuPunkt.ALKIS_Objektart = OA
                            NeuPunkt.Symbolcode = SY
                            NeuPunkt.Lagen(0).ALKIS_Description = Description
                            NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = GST
                            NeuPunkt.Lagen(0).ALKIS_Koordinatenstatus = KST
                            NeuPunkt.Lagen(0).Lagestatus = _Default_LST
                            NeuPunkt.Lagen(0).X = Akt_Geradenschnittpunkt.X
                            NeuPunkt.Lagen(0).Y = Akt_Geradenschnittpunkt.Y
                            NeuPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = alle_Schritte(Schritt_Index).ID
                            'Neupunkt möglicherweise mit einer Höhe vorbereiten um die Höhe des Schnittpunktes zu übernehmen:
                            If NeuPunkt.Höhen.Count = 0 AndAlso Akt_Geradenschnittpunkt.Z > 0 Then
                                NeuPunkt.Höhen.Add(New Höhe)
                            End If
                            If NeuPunkt.Höhen.Count > 0 Then 'Enthält der Arrayt Höhen einen Eintrag, so wird davon ausgegangen, daß mithilfe der Parameter eine Höhe erzeugt werden soll.
                                NeuPunkt.Höhen(0).ci = Akt_Geradenschnittpunkt.Z
                                NeuPunkt.Höhen(0).Höhenstatus = _Default_HST
                                NeuPunkt.Höhen(0).ist_Alt_Höhe = False
                            End If
                            ' May return Nothing, which is why the global update below checks for
                            ' it. Only points with code Neubestimmung are written through
                            ' Punkt_Global_aktualisieren, so other codes end here with no global
                            ' effect.
                            NeuPunkt = Mittelung_und_Differenzen_prüfen(NeuPunkt, alle_Schritte(Schritt_Index))
                            If Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso NeuPunkt IsNot Nothing Then
                                ' An empty or "0" accuracy level is replaced by the status value
                                ' obtained from the start-value step, so a stored level other than
                                ' these always wins.
                                If NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
                                    NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = CStr(Ausgabe_Fehler_Statuscode)
                                End If
                                Funktionen.Punkt_Global_aktualisieren(NeuPunkt, False, False, -1)
                            End If
                        Else
                            ' Default text. It is kept for any status not listed in the Select
                            ' Case below.
                            Ausgabe_Fehler_Meldung = "kein Schnittpunkt"
                            Select Case _Kreis_Geradenschnitt.Status
                                Case Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt.StatusCodes.AnfEndpktGleich
                                    Ausgabe_Fehler_Meldung = "Anfangs- und Endpunkt identisch"
                                Case Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt.StatusCodes.KeinSchnittpunkt
                                    Ausgabe_Fehler_Meldung = "kein Schnittpunkt"
                                Case Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt.StatusCodes.NurEinSchnittpkt
                                    Ausgabe_Fehler_Meldung = "nur ein Schnittpunkt"
                                Case Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt.StatusCodes.RadiusKleinerNull
                                    Ausgabe_Fehler_Meldung = "Radius < 0"
                                Case Global.NorbeTia.Formeln.Formeln.KreisGeradenschnitt.StatusCodes.SchleifenderSchnitt
                                    Ausgabe_Fehler_Meldung = "schleifender Schnitt"
                            End Select
                            ' Failures do not stop the loop. They are logged with the calculation,
                            ' the target point number, the current stack name and the calculation
                            ' index, and the next step is processed.
                            _Fehler_Log.Add(New Messwerte_Log_Eintrag(Berechnung_zum_Bearbeiten, alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1), Ausgabe_Fehler_Meldung, _Aktueller_Meßstapelname, _Aktuelle_Berechnung_Index))
                        End If
                    End If
                End If
            Next
        End If
        Finally
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try
    End Sub

    ''' <summary>
    ''' Pass-point pairs are collected from the Transformation_Ausgangswerte step and handed to
    ''' Rechnen_Helmerttransformation_Schritt1. Each following Transformation step then transforms a
    ''' single point or a range through Rechnen_Helmerttransformation_Schritt2, using the
    ''' Lagestatus, scale and Restklaffen setting of that start-value step.
    ''' </summary>
    Private Sub Helmerttransformation(ByVal Berechnung_zum_Bearbeiten As Berechnung)
        Dim alle_Schritte As List(Of Berechnungsschritt)
        Dim Schritt_Index As Integer
        Dim i As Integer
        Dim M As Double
        Dim dx As Double
        Dim dy As Double
        Dim h As Double
        ' Initialised to "" because Transformation steps read it and may come before any
        ' start-value step has set it.
        Dim Lagestatus As String = ""
        Dim Punktcode As Berechnungsschritt.mögliche_Punktcodes
        Dim PNR_Ursprung_Liste As List(Of String)
        Dim PNR_Ziel_Liste As List(Of String)
        Dim aktive_PNR_Liste As List(Of String)
        Dim PNR_Ursprung_ist_Altpunkt_Liste As List(Of String)
        Dim PNR_Ziel_ist_Altpunkt_Liste As List(Of String)
        Dim LN_Ausgangspunkt As Punkt
        Dim LN_Lage_Ausgangspunkt As Lage
        Dim LN_Höhe_Ausgangspunkt As Höhe
        Dim LN_Zielpunkt As Punkt
        Dim LN_Lage_Zielpunkt As Lage
        Dim LN_Höhe_Zielpunkt As Höhe
        Dim PN_Ausgangspunkte As List(Of Punkt)
        Dim PN_Ausgangslagen As List(Of Lage)
        Dim PN_Ausgangshöhen As List(Of Höhe)
        Dim PN_Zielpunkte As List(Of Punkt)
        Dim PN_Zielagen As List(Of Lage)
        Dim PN_Zielhöhen As List(Of Höhe)
        Dim ist_Altpunkt As Boolean
        Dim NeuPunkt As Punkt
        Dim PNR_1 As String
        Dim PNR_2 As String
        Dim PNR_Bereiche_Nummernliste As List(Of String)
        Dim Restklaffen_verteilen As Boolean = False
        Dim Neupunkt_erfolgreich_berechnet As Boolean
        ' A local flag, separate from the form's skip flag. It is set only by the "Berechnung
        ' überspringen" button in the pass-point dialogs.
        Dim Berechnung_überspringen As Boolean = False

        'Berechnungsschritte laden
        alle_Schritte = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte(Berechnung_zum_Bearbeiten.ID)
        'Initialisierung:
        Dim GST_Default As Integer = 0  'Defaultwert bei der Ermittlung des kleinsten Genauigkeitswertes der zuletzt verwendeten Lagen (Paßpunkte)
        ' The pass-point lists are created once per call, not per start-value step. Source and
        ' target lists are meant to stay index-aligned, pair i in one matching pair i in the
        ' other.
        PN_Ausgangspunkte = New List(Of Punkt)
        PN_Ausgangslagen = New List(Of Lage)
        PN_Ausgangshöhen = New List(Of Höhe)
        PN_Zielpunkte = New List(Of Punkt)
        PN_Zielagen = New List(Of Lage)
        PN_Zielhöhen = New List(Of Höhe)
        'Berechnungsschritte durchlaufen und Helmerttransformation starten
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()
        Try
        If alle_Schritte.Count > 0 Then
            For Schritt_Index = 0 To alle_Schritte.Count - 1
                If alle_Schritte(Schritt_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation_Ausgangswerte Then
                    Lagestatus = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.LST_Lagestatus)
                    Restklaffen_verteilen = CBool(IIf(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Restklaffen_verteilen) = "1", 0, 1))
                    ' The scale M is handed to Schritt1 together with the collected pass points.
                    M = alle_Schritte(Schritt_Index).hole_Wert_Double(Berechnungsschritt.mögliche_Eigenschaften.Transformation_Maßstab)
                    ' The five comma-separated lists are parallel: position i in each describes
                    ' the same pass-point pair (source number, target number, active flag, source
                    ' Alt flag, target Alt flag).
                    PNR_Ursprung_Liste = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_Liste), ",")
                    PNR_Ziel_Liste = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_Liste), ",")
                    aktive_PNR_Liste = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_aktiv_Liste), ",")
                    PNR_Ursprung_ist_Altpunkt_Liste = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ursprung_ist_Altpunkt_Liste), ",")
                    PNR_Ziel_ist_Altpunkt_Liste = Global.NorbeTia.Basis.Funktionen.String_zu_Generic_List(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Transformation_PNR_Ziel_ist_Altpunkt_Liste), ",")
                    'Ursprungs- und Zielpunkt der einzelnen Paßnummern ermitteln und den Punktlisten hinzufügen
                    If PNR_Ursprung_Liste.Count > 0 Then
                        For i = 0 To PNR_Ursprung_Liste.Count - 1
                            ' "0" in the active list leaves out both the source and the target of
                            ' pair i, so the two point lists stay aligned.
                            If aktive_PNR_Liste(i) <> "0" Then
                                'Ursprungspunkt:
                                LN_Ausgangspunkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR_Ursprung_Liste(i), -1)
                                ' An unknown point number first produces a warning and then an
                                ' attempt to add the point with the step's Lagestatus. Only if
                                ' that also yields Nothing does the whole re-evaluation abort.
                                If LN_Ausgangspunkt Is Nothing Then
                                    Fehlender_Punkt_Lage_Warnung(alle_Schritte(Schritt_Index), PNR_Ursprung_Liste(i), i, False, False)
                                    LN_Ausgangspunkt = Fehlenden_Punkt_nachtragen(PNR_Ursprung_Liste(i), Lagestatus)
                                End If
                                If LN_Ausgangspunkt Is Nothing Then
                                    _Neuauswertung_Abbruch = True
                                    ' Exit For leaves only the pair loop. The abort flag is picked
                                    ' up by the check at the end of the step loop.
                                    Exit For
                                Else
                                    LN_Lage_Ausgangspunkt = Nothing
                                    LN_Höhe_Ausgangspunkt = Nothing
                                    ist_Altpunkt = False
                                    ' The Alt-flag list may be shorter than the pair list. Missing
                                    ' entries count as False, so the NEU position is searched.
                                    If PNR_Ursprung_ist_Altpunkt_Liste.Count - 1 >= i Then
                                        ist_Altpunkt = CBool(PNR_Ursprung_ist_Altpunkt_Liste(i))
                                    End If
                                    If ist_Altpunkt = False Then
                                        'ermitteln NEU-Lage:
                                        'Nur für den Fall, das der Berechnungsschritt ohne Alt/Neu-Kennung ist, wird ein Neupunkt gesucht.
                                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(LN_Ausgangspunkt, LN_Lage_Ausgangspunkt, LN_Höhe_Ausgangspunkt, Lagestatus, _Default_HST, True, True, True)
                                        If LN_Lage_Ausgangspunkt Is Nothing Then
                                            'Fehlermeldung anzeigen
                                            Dim Ausgabe_Fehler_Meldung As String = ""
                                            Dim Ausgabe_Fehler_Lagestatus As String = ""
                                            Fehlender_Punkt_Bescheibung_zu_Berechnung(alle_Schritte(Schritt_Index), 0, Ausgabe_Fehler_Meldung, Ausgabe_Fehler_Lagestatus, CStr(False))
                                            ' The last argument 1 preselects "Neuauswertung
                                            ' abbrechen". Both buttons end the pair loop, and only
                                            ' the first one sets the local skip flag instead of
                                            ' the abort flag.
                                            Select Case Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Helmerttransformation" & Environment.NewLine & Environment.NewLine & "Keine NEU-Lage zu Paßpunkt " & LN_Ausgangspunkt.Punktnummer & " im Ursprungssystem gefunden!" & Environment.NewLine & Environment.NewLine, 0, New String() {"Berechnung überspringen", "Neuauswertung abbrechen"}, 1)
                                                Case 0 'Optionsschaltfläche 0 = 1.Schaltfläche = Berechnung überspringen
                                                    ' Skipping sets a flag and leaves the pair loop; the
                                                    ' step loop then ends without a transformation.
                                                    Berechnung_überspringen = True
                                                    Exit For
                                                Case Else
                                                    _Neuauswertung_Abbruch = True
                                                    Exit For
                                            End Select
                                        End If
                                    Else
                                        'ermittle ALT-Lage (Primärdaten können hier nur ALT-Lagen enthalten):
                                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(LN_Ausgangspunkt, LN_Lage_Ausgangspunkt, LN_Höhe_Ausgangspunkt, Lagestatus, _Default_HST, True, True, True)
                                    End If
                                    'Wenn immer noch keine Lage verfügbar ist, so wird nachgeprüft, ob ein Punktneuanfang durchgeführt werden kann:
                                    If LN_Lage_Ausgangspunkt Is Nothing Then
                                        ' Reached when no position was found, either as the ALT
                                        ' position or after a NEU lookup whose dialog did not end
                                        ' the loop. The point is then offered for a new start with
                                        ' the step's Lagestatus before giving up.
                                        Fehlender_Punkt_Lage_Warnung(alle_Schritte(Schritt_Index), LN_Ausgangspunkt.Punktnummer, i, True, ist_Altpunkt)
                                        LN_Lage_Ausgangspunkt = Fehlende_Lage_nachtragen(LN_Ausgangspunkt, Lagestatus)
                                    End If
                                    If LN_Lage_Ausgangspunkt Is Nothing Then
                                        _Neuauswertung_Abbruch = True
                                        Exit For
                                    End If
                                    ' Position and height are appended at the same index as the
                                    ' point. The height may be Nothing if the lookup found none.
                                    PN_Ausgangspunkte.Add(LN_Ausgangspunkt)
                                    PN_Ausgangslagen.Add(LN_Lage_Ausgangspunkt)
                                    PN_Ausgangshöhen.Add(LN_Höhe_Ausgangspunkt)
                                End If
                                'Zielpunkt:
                                LN_Zielpunkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR_Ziel_Liste(i), -1)
                                If LN_Zielpunkt Is Nothing Then
                                    Fehlender_Punkt_Lage_Warnung(alle_Schritte(Schritt_Index), PNR_Ziel_Liste(i), i, False, False)
                                    LN_Zielpunkt = Fehlenden_Punkt_nachtragen(PNR_Ziel_Liste(i), "")
                                End If
                                If LN_Zielpunkt Is Nothing Then
                                    _Neuauswertung_Abbruch = True
                                    Exit For
                                Else
                                    LN_Lage_Zielpunkt = Nothing
                                    LN_Höhe_Zielpunkt = Nothing
                                    ist_Altpunkt = False
                                    If PNR_Ziel_ist_Altpunkt_Liste.Count - 1 >= i Then
                                        ist_Altpunkt = CBool(PNR_Ziel_ist_Altpunkt_Liste(i))
                                    End If
                                    If ist_Altpunkt = False Then
                                        'ermitteln NEU-Lage:
                                        'Nur für den Fall, das der Berechnungsschritt ohne Alt/Neu-Kennung ist, wird ein Neupunkt gesucht.
                                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(LN_Zielpunkt, LN_Lage_Zielpunkt, LN_Höhe_Zielpunkt, _Default_LST, _Default_HST, True, True, True)
                                        If LN_Lage_Zielpunkt Is Nothing Then
                                            'Fehlermeldung anzeigen
                                            Dim Ausgabe_Fehler_Meldung As String = ""
                                            Dim Ausgabe_Fehler_Lagestatus As String = ""
                                            Fehlender_Punkt_Bescheibung_zu_Berechnung(alle_Schritte(Schritt_Index), 0, Ausgabe_Fehler_Meldung, Ausgabe_Fehler_Lagestatus, CStr(False))
                                            Select Case Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Helmerttransformation" & Environment.NewLine & Environment.NewLine & "Keine NEU-Lage zu Paßpunkt " & LN_Zielpunkt.Punktnummer & " im Zielsystem gefunden!" & Environment.NewLine & Environment.NewLine, 0, New String() {"Berechnung überspringen", "Neuauswertung abbrechen"}, 1)
                                                Case 0 'Optionsschaltfläche 0 = 1.Schaltfläche = Berechnung überspringen
                                                    Berechnung_überspringen = True
                                                    Exit For
                                                Case Else
                                                    _Neuauswertung_Abbruch = True
                                                    Exit For
                                            End Select
                                        End If
                                    Else
                                        'ermittle ALT-Lage (Primärdaten können hier nur ALT-Lagen enthalten):
                                        Funktionen.Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(LN_Zielpunkt, LN_Lage_Zielpunkt, LN_Höhe_Zielpunkt, _Default_LST, _Default_HST, True, True, True)
                                    End If
                                    'Wenn immer noch keine Lage verfügbar ist, so wird nachgeprüft, ob ein Punktneuanfang durchgeführt werden kann:
                                    If LN_Lage_Zielpunkt Is Nothing Then
                                        Fehlender_Punkt_Lage_Warnung(alle_Schritte(Schritt_Index), LN_Zielpunkt.Punktnummer, i, True, ist_Altpunkt)
                                        LN_Lage_Zielpunkt = Fehlende_Lage_nachtragen(LN_Zielpunkt, "")
                                    End If
                                    If LN_Lage_Zielpunkt Is Nothing Then
                                        _Neuauswertung_Abbruch = True
                                        Exit For
                                    End If
                                    PN_Zielpunkte.Add(LN_Zielpunkt)
                                    PN_Zielagen.Add(LN_Lage_Zielpunkt)
                                    PN_Zielhöhen.Add(LN_Höhe_Zielpunkt)
                                End If
                            End If
                        Next
                    End If
                    If Berechnung_überspringen = True Then
                        Exit For
                    End If

                    'GST_Default should be the lowest possible number of the used PNTs
                    Dim lagen_for_GST_calc As New List(Of Lage)
                    ' Source and target positions are interleaved into one list, skipping Nothing
                    ' entries. The i < Count guard covers a target list that is shorter than the
                    ' source list.
                    For i = 0 To PN_Ausgangslagen.Count - 1

                        If Not PN_Ausgangslagen(i) Is Nothing Then lagen_for_GST_calc.Add(PN_Ausgangslagen(i))
                        If i < PN_Zielagen.Count AndAlso Not PN_Zielagen(i) Is Nothing Then lagen_for_GST_calc.Add(PN_Zielagen(i))

                    Next
                    ' GST_Default later replaces an empty or "0" accuracy level of transformed
                    ' points.
                    GST_Default = Funktionen.Ermittle_Default_GST(lagen_for_GST_calc)

                    'Transformation ausführen:
                    Rechnen_Helmerttransformation_Schritt1(PN_Ausgangspunkte, PN_Zielpunkte, Lagestatus, M)
                ElseIf alle_Schritte(Schritt_Index).Typ = Berechnungsschritt.Typdefinitionen_BS.Transformation Then
                    Punktcode = CType(CInt(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Punktcode_Index)), Berechnungsschritt.mögliche_Punktcodes)

                    If Punktcode <> Berechnungsschritt.mögliche_Punktcodes.Ignorieren Then
                        'Anzahl der zu transformierende Punkte ermitteln
                        PNR_1 = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1)
                        PNR_2 = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR2)
                        ' 0 means a single point: PNR_1 is the point to transform and PNR_2 the
                        ' number the result is stored under. Any other value means a range from
                        ' PNR_1 to PNR_2, where each number is both source and result. Example:
                        ' single mode with PNR_1 = "10" and PNR_2 = "110" transforms 10 and stores
                        ' point 110.
                        Dim Einzelpunkt_oder_Punktgruppe As Integer = CInt(alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Einzelpunkt_oder_Punktgruppe))
                        ' The step's Alt flag is passed on only in single mode. Range mode always
                        ' passes False.
                        ist_Altpunkt = alle_Schritte(Schritt_Index).hole_Wert_Boolean(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt)

                        'Helmerttransformation wird nun zumindest mit allen gültigen Passpunkte berechnet.
                        'Sollten jedoch manuelle Passpunkte fehlen / nicht vorhanden sein, so wird die Berechnung nicht durchgeführt!!!

                        PNR_Bereiche_Nummernliste = New List(Of String)
                        If Einzelpunkt_oder_Punktgruppe = 0 Then
                            PNR_Bereiche_Nummernliste.Add(PNR_2)
                        Else
                            ' The expansion of the range is left to Nummernliste_anhand_Bereich.
                            ' Each returned number runs through one Schritt2 call.
                            PNR_Bereiche_Nummernliste = Funktionen.Nummernliste_anhand_Bereich(PNR_1, PNR_2, True, Nothing, False)
                        End If

                        For Each Akt_PNR As String In PNR_Bereiche_Nummernliste
                            ' After the call, dx becomes the new X, dy the new Y and h the height.
                            ' The fourth argument is True only in range mode. The returned flag
                            ' decides whether a point is built.
                            Neupunkt_erfolgreich_berechnet = Rechnen_Helmerttransformation_Schritt2(IIf(Einzelpunkt_oder_Punktgruppe = 0, PNR_1, Akt_PNR), Lagestatus, Restklaffen_verteilen, CBool(IIf(Einzelpunkt_oder_Punktgruppe = 0, False, True)), alle_Schritte(Schritt_Index), dx, dy, h, IIf(Einzelpunkt_oder_Punktgruppe = 0, ist_Altpunkt, False))

                            ' Checked before the result is used, so a point whose transformation
                            ' triggered the abort is never stored.
                            If _Neuauswertung_Abbruch = True Then
                                Exit For
                            End If

                            'Bei Bedarf Neupunktliste aktualisieren
                            If Neupunkt_erfolgreich_berechnet = True Then
                                _Anzahl_Punkte_berechnet += 1
                                NeuAuswertung_Anzahl_Punkte_neu_berechnet += 1
                                NeuPunkt = New Punkt
                                NeuPunkt.Punktnummer = Akt_PNR
                                NeuPunkt.ALKIS_Abmarkung = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.ABM_Abmarkungsart)
                                NeuPunkt.ALKIS_Objektart = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.OA_Objektart)
                                NeuPunkt.Symbolcode = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode)
                                NeuPunkt.Lagen(0).ALKIS_Description = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.DES_Description)
                                NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.GST_Genauigkeit)
                                NeuPunkt.Lagen(0).ALKIS_Koordinatenstatus = alle_Schritte(Schritt_Index).hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.KST_Koordinatenstatus)
                                NeuPunkt.Lagen(0).Lagestatus = _Default_LST
                                NeuPunkt.Lagen(0).X = dx
                                NeuPunkt.Lagen(0).Y = dy
                                NeuPunkt.Lagen(0).entstanden_bei_BerechnungsschrittID = alle_Schritte(Schritt_Index).ID
                                'Wenn der Punkt keine Höhe aufweist, aber eine berechnete Höhe größer Null vorhanden ist, wird eine Höhe
                                'hinzugefügt, um damit die berechnete Höhe abzuspeichern.
                                If NeuPunkt.Höhen.Count = 0 AndAlso h > 0 Then
                                    NeuPunkt.Höhen.Add(New Höhe)
                                End If
                                If NeuPunkt.Höhen.Count > 0 Then 'Enthält der Arrayt Höhen einen Eintrag, so wird davon ausgegangen, daß mithilfe der Parameter eine Höhe erzeugt werden soll.
                                    NeuPunkt.Höhen(0).ci = h
                                    NeuPunkt.Höhen(0).Höhenstatus = _Default_HST
                                    NeuPunkt.Höhen(0).ist_Alt_Höhe = False
                                End If
                                ' The global update runs only for code Neubestimmung and a
                                ' non-Nothing result of the check.
                                NeuPunkt = Mittelung_und_Differenzen_prüfen(NeuPunkt, alle_Schritte(Schritt_Index))
                                If Punktcode = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung AndAlso NeuPunkt IsNot Nothing Then
                                    If NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "" OrElse NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = "0" Then
                                        NeuPunkt.Lagen(0).ALKIS_Genauigkeitsstufe = CStr(GST_Default)
                                    End If
                                    Funktionen.Punkt_Global_aktualisieren(NeuPunkt, False, False, -1)
                                End If
                            End If
                        Next
                    End If
                End If
                ' Catches aborts raised in the pair loop or the range loop, which can only leave
                ' their own loop, and stops all further steps.
                If _Neuauswertung_Abbruch = True Then
                    Exit For
                End If
            Next
        End If
        Finally
        Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
        End Try
    End Sub

    ''' <summary>
    ''' Fills PNR and ist_Altpunkt by reference from the two given step properties. The Alt flag is
    ''' read only after the ALT/NEU check has run on the step.
    ''' </summary>
    Private Shared Sub Ausgangspunkt_ermitteln(ByRef PNR As String, ByRef ist_Altpunkt As Boolean, ByRef Schritt As Berechnungsschritt, ByVal Eigenschaft_PNR As Berechnungsschritt.mögliche_Eigenschaften, ByVal Eigenschaft_Ist_Altpunkt As Berechnungsschritt.mögliche_Eigenschaften)
        PNR = Schritt.hole_Wert(Eigenschaft_PNR)
        ' Runs between reading the number and reading the flag, so the flag read next reflects
        ' whatever this check set on the step for that property pair.
        Funktionen.Berechnungsschritt_prüfe_ALT_NEU_Unterscheidung(Schritt, Eigenschaft_PNR, Eigenschaft_Ist_Altpunkt)
        ist_Altpunkt = Schritt.hole_Wert_Boolean(Eigenschaft_Ist_Altpunkt)
    End Sub
End Class
