' Sets up and runs the geometric calculations behind the measurement-step editor form. Each
' Rechnen_ method turns point positions and optional heights into Formeln.Ortho coordinates, with
' height 0 when none is given. It fills a calculation object kept in a class-level field and runs
' it, so callers read the results from that field afterwards. The Helmert transformation takes two
' calls: step 1 computes parameters from pass-point pairs into _Transformation, and step 2
' transforms single points with them, so step 1 must run first. The constructor rearranges the
' layout for portrait screens, and small handlers toggle checkboxes or open the selected
' calculation.
Imports NorbeTia

Partial Public Class frmMesswerte_Editieren
    Inherits MideVo_Controls.Form

#Region "Definitionen"
    Private _Berechnungen As New List(Of Berechnung)
    Private _ctrlBitteWarten As New ctrlBitteWarten
    ''' <summary>
    ''' One log dialog instance is kept and reused; Log_anzeigen re-initialises it with the current
    ''' _Fehler_Log before each display.
    ''' </summary>
    Private _myfrmLog As New frmMesswerte_Editieren_Fehlerlog
    Private _Aktueller_Meßstapelname As String = ""

    ''' <summary>
    ''' Captions for the choice dialogs in Rechnen_orthogonale_Absteckung; picking the second
    ''' caption there unchecks chkAusgabe, which stops later prompts from being tied to output.
    ''' </summary>
    Public msgtxt_Button_OK As String = "OK"
    Public msgtxt_Button_OK_ohne_weitere_Abfragen As String = "OK, keine weiteren Abfragen"

    ''' <summary>
    ''' Collected log entries, handed to the log dialog in Log_anzeigen.
    ''' </summary>
    Private _Fehler_Log As New List(Of Messwerte_Log_Eintrag)
    Private _Stopwatch_Zeit_seit_letztem_ButtonKlick As New Stopwatch()
    Private _zuletzt_selektierte_DataRow As Integer = 0

    Private Checkbox_per_Code_gesetzt As Boolean = False
    Private _chkAusgabe_automatisch_gesetzt As Boolean = True
    Private _Update_immer_aktualisieren As Boolean = False
#End Region

#Region "Messwertberechnungen"
    ''' <summary>
    ''' Computes a small-point (orthogonal) calculation between start point A and end point E and
    ''' leaves the result in _KP_Berechnung; nothing happens when either point or either position is
    ''' missing.
    ''' </summary>
    Private Sub Rechnen_Kleinpunktberechnung(ByVal Punkt_A As Punkt, ByVal Punkt_E As Punkt, ByVal Punkt_A_Lage As Lage, ByVal Punkt_A_Höhe As Höhe, ByVal Punkt_E_Lage As Lage, ByVal Punkt_E_Höhe As Höhe, ByVal Mass_A_seitl As Double, ByVal Mass_A As Double, ByVal Mass_E_seitl As Double, ByVal Mass_E As Double, ByVal Linie As Double, ByVal Linie_seitl As Double)

        ' The object is replaced before any check, so an early exit leaves a fresh, uncomputed
        ' _KP_Berechnung rather than the previous result.
        _KP_Berechnung = New Formeln.Formeln.Kleinpunktberechnung

        If Punkt_A IsNot Nothing AndAlso Punkt_E IsNot Nothing Then

            If Punkt_A_Lage Is Nothing Then Exit Sub
            If Punkt_E_Lage Is Nothing Then Exit Sub

            ' Ortho receives Y first, then X, then height; a missing height becomes 0, so the
            ' calculation still runs in position only.
            If Punkt_A_Höhe Is Nothing Then
                _KP_Berechnung.PA = New Formeln.Ortho(Punkt_A_Lage.Y, Punkt_A_Lage.X, 0)
            Else
                _KP_Berechnung.PA = New Formeln.Ortho(Punkt_A_Lage.Y, Punkt_A_Lage.X, Punkt_A_Höhe.ci)
            End If

            If Punkt_E_Höhe Is Nothing Then
                _KP_Berechnung.PE = New Formeln.Ortho(Punkt_E_Lage.Y, Punkt_E_Lage.X, 0)
            Else
                _KP_Berechnung.PE = New Formeln.Ortho(Punkt_E_Lage.Y, Punkt_E_Lage.X, Punkt_E_Höhe.ci)
            End If

            ' Side offset and along-line measure at the start go to PAY/PAX, those at the end to
            ' PEY/PEX; the measured point on the line goes to X (along) and Y (side). Init must
            ' run before Rechnen.
            _KP_Berechnung.PAY = Mass_A_seitl
            _KP_Berechnung.PAX = Mass_A
            _KP_Berechnung.PEY = Mass_E_seitl
            _KP_Berechnung.PEX = Mass_E

            _KP_Berechnung.Y = Linie_seitl
            _KP_Berechnung.X = Linie

            _KP_Berechnung.Init()
            _KP_Berechnung.Rechnen()

        End If

    End Sub

    ''' <summary>
    ''' Computes stakeout values for point PNR against line A–E. It returns False when the stakeout
    ''' point or a usable position is missing, and True on success. It also returns True when
    ''' Punkt_A or Punkt_E is Nothing, because the whole block is skipped.
    ''' </summary>
    Private Function Rechnen_orthogonale_Absteckung(ByVal Punkt_A As Punkt, ByVal Punkt_E As Punkt, ByVal Punkt_A_Lage As Lage, ByVal Punkt_A_Höhe As Höhe, ByVal Punkt_E_Lage As Lage, ByVal Punkt_E_Höhe As Höhe, ByVal Mass_A_seitl As Double, ByVal Mass_A As Double, ByVal Mass_E_seitl As Double, ByVal Mass_E As Double, PNR As String, Absteckpunkt_ist_Altpunkt As Boolean, myBerechnungsschritt As Berechnungsschritt) As Boolean

        _KP_Berechnung = New Formeln.Formeln.Kleinpunktberechnung

        If Punkt_A IsNot Nothing AndAlso Punkt_E IsNot Nothing Then

            If Punkt_A_Lage Is Nothing Then Return False
            If Punkt_E_Lage Is Nothing Then Return False

            If Punkt_A_Höhe Is Nothing Then
                _KP_Berechnung.PA = New Formeln.Ortho(Punkt_A_Lage.Y, Punkt_A_Lage.X, 0)
            Else
                _KP_Berechnung.PA = New Formeln.Ortho(Punkt_A_Lage.Y, Punkt_A_Lage.X, Punkt_A_Höhe.ci)
            End If

            If Punkt_E_Höhe Is Nothing Then
                _KP_Berechnung.PE = New Formeln.Ortho(Punkt_E_Lage.Y, Punkt_E_Lage.X, 0)
            Else
                _KP_Berechnung.PE = New Formeln.Ortho(Punkt_E_Lage.Y, Punkt_E_Lage.X, Punkt_E_Höhe.ci)
            End If

            _KP_Berechnung.PAY = Mass_A_seitl
            _KP_Berechnung.PAX = Mass_A
            _KP_Berechnung.PEY = Mass_E_seitl
            _KP_Berechnung.PEX = Mass_E

            ' Line values are zeroed so the line geometry is set up without a measured point;
            ' Abstecken then works against the stakeout point instead.
            _KP_Berechnung.Y = 0
            _KP_Berechnung.X = 0
            _KP_Berechnung.Init()
            _KP_Berechnung.Rechnen()

            Dim myAbsteckpunkt_Lage As Lage = Nothing
            Dim myAbsteckpunkt_Höhe As Höhe = Nothing

            Dim Absteckpunkt As Punkt = Funktionen.Ermittle_Punkt_zu_PNR(PNR, -1)
            If Absteckpunkt IsNot Nothing Then
                ' The step's flag decides whether the new or the old position of the stakeout
                ' point is looked up, in the default position and height systems.
                If Not Absteckpunkt_ist_Altpunkt Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Absteckpunkt, myAbsteckpunkt_Lage, myAbsteckpunkt_Höhe, _Default_LST, _Default_HST, True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Absteckpunkt, myAbsteckpunkt_Lage, myAbsteckpunkt_Höhe, _Default_LST, _Default_HST, True, True, True)
                End If
                If myAbsteckpunkt_Lage IsNot Nothing Then
                    ' The stakeout point is handed over with height 0; only its position takes
                    ' part in Abstecken.
                    _KP_Berechnung.Altpunkt = New Formeln.Ortho(myAbsteckpunkt_Lage.Y, myAbsteckpunkt_Lage.X, 0)
                    _KP_Berechnung.Abstecken()
                Else
                    _KP_Berechnung.Y = 0
                    _KP_Berechnung.X = 0
                End If
            Else
                _KP_Berechnung.Y = 0
                _KP_Berechnung.X = 0
            End If

            ' Two-button dialog: answer 0 is plain OK; any other answer ("no further queries")
            ' unchecks chkAusgabe. Either way the step fails.
            If Absteckpunkt Is Nothing Then
                Dim Antwort As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Absteckpunkt " & PNR & " nicht vorhanden!", 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                If Antwort <> 0 Then chkAusgabe.Checked = False
                Return False
            End If

            ' The requested category had no position, so the opposite category is tried. Only its
            ' success decides which dialog is shown; the position found is not used in this call.
            If myAbsteckpunkt_Lage Is Nothing Then
                If Absteckpunkt_ist_Altpunkt Then
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Absteckpunkt, myAbsteckpunkt_Lage, myAbsteckpunkt_Höhe, _Default_LST, _Default_HST, True, True, True)
                Else
                    Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Absteckpunkt, myAbsteckpunkt_Lage, myAbsteckpunkt_Höhe, _Default_LST, _Default_HST, True, True, True)
                End If
                If myAbsteckpunkt_Lage IsNot Nothing Then
                    Dim Antwort As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Keine " & If(Absteckpunkt_ist_Altpunkt, "ALT", "NEU") & "-Lage mit aktuellem LST zu Absteckpunkt " & PNR & " gefunden!", 1, {If(Absteckpunkt_ist_Altpunkt, "zukünftig Neupunkt verwenden", "zukünftig Altpunkt verwenden"), msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                    ' Answer 0 flips PNR1_istAltpunkt in the step, saves it, and recomputes
                    ' recursively with the flipped flag. Example: the flag is False, the NEU
                    ' lookup fails and the ALT lookup succeeds; choosing 0 stores True and reruns
                    ' with the ALT lookup first. Answer 2 unchecks chkAusgabe, and answer 1 just
                    ' fails.
                    If Antwort = 0 Then
                        myBerechnungsschritt.setze_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1_istAltpunkt, Not Absteckpunkt_ist_Altpunkt) : myBerechnungsschritt.Speichern(Nothing) : Absteckpunkt_ist_Altpunkt = Not Absteckpunkt_ist_Altpunkt
                        Return Rechnen_orthogonale_Absteckung(Punkt_A, Punkt_E, Punkt_A_Lage, Punkt_A_Höhe, Punkt_E_Lage, Punkt_E_Höhe, Mass_A_seitl, Mass_A, Mass_E_seitl, Mass_E, PNR, Absteckpunkt_ist_Altpunkt, myBerechnungsschritt)
                    ElseIf Antwort = 2 Then
                        chkAusgabe.Checked = False
                    End If
                Else
                    ' Neither category has a position, so only the two-button dialog is offered
                    ' and the step fails.
                    Dim Antwort As Integer = Funktionen.Messagebox_mit_Auswahlliste_anzeigen("Keine " & If(Absteckpunkt_ist_Altpunkt, "ALT", "NEU") & "-Lage mit aktuellem LST zu Absteckpunkt " & PNR & " gefunden!", 0, {msgtxt_Button_OK, msgtxt_Button_OK_ohne_weitere_Abfragen}, -1)
                    If Antwort <> 0 Then chkAusgabe.Checked = False
                End If
                Return False
            End If


        End If

        Return True

    End Function

    ''' <summary>
    ''' Circular arc through start, middle and end point (indices 0, 1, 2) with Anzahl_Bogenpunkte
    ''' intermediate points. All three arrays must have at least three entries. The object is
    ''' created only after the checks, so an early exit keeps the previous _Bogenberechnung.
    ''' </summary>
    Private Sub Rechnen_Bogenberechnung(ByVal Punkt() As Punkt, ByVal Punkt_Lagen() As Lage, ByVal Punkt_Höhen() As Höhe, ByVal Anzahl_Bogenpunkte As Integer)

        If Punkt(0) IsNot Nothing AndAlso Punkt(1) IsNot Nothing AndAlso Punkt(2) IsNot Nothing Then

            If Punkt_Lagen(0) Is Nothing Then Exit Sub
            If Punkt_Lagen(1) Is Nothing Then Exit Sub
            If Punkt_Lagen(2) Is Nothing Then Exit Sub

            _Bogenberechnung = New Formeln.Formeln.ZwischenPunktberechnung

            If Punkt_Höhen(0) Is Nothing Then
                _Bogenberechnung.BA = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, 0)
            Else
                _Bogenberechnung.BA = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, Punkt_Höhen(0).ci)
            End If

            If Punkt_Höhen(1) Is Nothing Then
                _Bogenberechnung.BM = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, 0)
            Else
                _Bogenberechnung.BM = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, Punkt_Höhen(1).ci)
            End If

            If Punkt_Höhen(2) Is Nothing Then
                _Bogenberechnung.BE = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, 0)
            Else
                _Bogenberechnung.BE = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, Punkt_Höhen(2).ci)
            End If

            ' The arc type is fixed to circular arc here; the other inputs only supply the three
            ' defining points and the count.
            _Bogenberechnung.Typ = Formeln.Formeln.ZwischenPunktberechnung.Typen.Kreisbogen
            _Bogenberechnung.Zwischenpunktanzahl = Anzahl_Bogenpunkte

            _Bogenberechnung.Init()
            _Bogenberechnung.Berechnen()

        End If

    End Sub

    ''' <summary>
    ''' Intersection of two circles with centres at indices 0 and 1 and radii Radius1 and Radius2;
    ''' the result stays in _Bogenschnitt. An early exit keeps the previous object.
    ''' </summary>
    Private Sub Rechnen_Bogenschnitt(ByVal Punkt() As Punkt, ByVal Punkt_Lagen() As Lage, ByVal Punkt_Höhen() As Höhe, ByVal Radius1 As Double, ByVal Radius2 As Double)

        If Punkt(0) IsNot Nothing AndAlso Punkt(1) IsNot Nothing Then

            If Punkt_Lagen(0) Is Nothing Then Exit Sub
            If Punkt_Lagen(1) Is Nothing Then Exit Sub

            _Bogenschnitt = New Formeln.Formeln.KreisBogenschnitt

            If Punkt_Höhen(0) Is Nothing Then
                _Bogenschnitt.MP1 = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, 0)
            Else
                _Bogenschnitt.MP1 = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, Punkt_Höhen(0).ci)
            End If

            If Punkt_Höhen(1) Is Nothing Then
                _Bogenschnitt.MP2 = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, 0)
            Else
                _Bogenschnitt.MP2 = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, Punkt_Höhen(1).ci)
            End If

            _Bogenschnitt.R1 = Radius1
            _Bogenschnitt.R2 = Radius2

            _Bogenschnitt.Init()
            _Bogenschnitt.Rechnen()

        End If

    End Sub

    Private Sub Rechnen_Geraden_Parallelenschnitt(ByVal Punkt() As Punkt, ByVal Punkt_Lagen() As Lage, ByVal Punkt_Höhen() As Höhe, ByVal Raute1 As Double, ByVal Raute2 As Double, ByVal Parallelpunkt1_PNR As String, ByVal Parallelpunkt2_PNR As String, ByVal Parallelpunkt1_PNR_ist_Altpunkt As Boolean, ByVal Parallelpunkt2_PNR_ist_Altpunkt As Boolean)

        If Punkt(0) IsNot Nothing AndAlso Punkt(1) IsNot Nothing AndAlso Punkt(2) IsNot Nothing AndAlso Punkt(3) IsNot Nothing Then

            If Punkt_Lagen(0) Is Nothing Then Exit Sub
            If Punkt_Lagen(1) Is Nothing Then Exit Sub
            If Punkt_Lagen(2) Is Nothing Then Exit Sub
            If Punkt_Lagen(3) Is Nothing Then Exit Sub

            _Geraden_Parallelenschnitt = New Formeln.Formeln.Geradenschnitt

            If Punkt_Höhen(0) Is Nothing Then
                _Geraden_Parallelenschnitt.PA1 = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, 0)
            Else
                _Geraden_Parallelenschnitt.PA1 = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, Punkt_Höhen(0).ci)
            End If

            If Punkt_Höhen(1) Is Nothing Then
                _Geraden_Parallelenschnitt.PE1 = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, 0)
            Else
                _Geraden_Parallelenschnitt.PE1 = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, Punkt_Höhen(1).ci)
            End If

            If Punkt_Höhen(2) Is Nothing Then
                _Geraden_Parallelenschnitt.PA2 = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, 0)
            Else
                _Geraden_Parallelenschnitt.PA2 = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, Punkt_Höhen(2).ci)
            End If

            If Punkt_Höhen(3) Is Nothing Then
                _Geraden_Parallelenschnitt.PE2 = New Formeln.Ortho(Punkt_Lagen(3).Y, Punkt_Lagen(3).X, 0)
            Else
                _Geraden_Parallelenschnitt.PE2 = New Formeln.Ortho(Punkt_Lagen(3).Y, Punkt_Lagen(3).X, Punkt_Höhen(3).ci)
            End If

            _Geraden_Parallelenschnitt.a1 = Raute1
            _Geraden_Parallelenschnitt.a2 = Raute2

            'Parallelpunkte initialisieren
            Dim myParallelpunkt1 As Formeln.Ortho = Nothing
            Dim myParallelpunkt2 As Formeln.Ortho = Nothing

            ' A blank or all-space number leaves the parallel point Nothing; the PNR strings
            ' themselves must not be Nothing because Trim is called on them. Each parallel point
            ' is looked up as old or new according to its own flag.
            If Parallelpunkt1_PNR.Trim <> "" Then myParallelpunkt1 = Funktionen.Parallelpunkt_initialisieren(Parallelpunkt1_PNR, _Default_LST, _Default_HST, Parallelpunkt1_PNR_ist_Altpunkt)
            If Parallelpunkt2_PNR.Trim <> "" Then myParallelpunkt2 = Funktionen.Parallelpunkt_initialisieren(Parallelpunkt2_PNR, _Default_LST, _Default_HST, Parallelpunkt2_PNR_ist_Altpunkt)

            _Geraden_Parallelenschnitt.PP1 = myParallelpunkt1
            _Geraden_Parallelenschnitt.PP2 = myParallelpunkt2

            _Geraden_Parallelenschnitt.Init()
            _Geraden_Parallelenschnitt.Rechnen()

        End If

    End Sub

    ''' <summary>
    ''' Intersection of line PA–PE (indices 0, 1) with a circle of the given radius around PM (index
    ''' 2). Rechnen is called without a preceding Init here.
    ''' </summary>
    Private Sub Rechnen_Kreis_Geradenschnitt(ByVal Punkt() As Punkt, ByVal Punkt_Lagen() As Lage, ByVal Punkt_Höhen() As Höhe, ByVal Raute1 As Double, ByVal Radius As Double, ByVal Parallelpunkt1_PNR As String)

        If Punkt(0) IsNot Nothing AndAlso Punkt(1) IsNot Nothing AndAlso Punkt(2) IsNot Nothing Then

            If Punkt_Lagen(0) Is Nothing Then Exit Sub
            If Punkt_Lagen(1) Is Nothing Then Exit Sub
            If Punkt_Lagen(2) Is Nothing Then Exit Sub

            _Kreis_Geradenschnitt = New Formeln.Formeln.KreisGeradenschnitt

            If Punkt_Höhen(0) Is Nothing Then
                _Kreis_Geradenschnitt.PA = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, 0)
            Else
                _Kreis_Geradenschnitt.PA = New Formeln.Ortho(Punkt_Lagen(0).Y, Punkt_Lagen(0).X, Punkt_Höhen(0).ci)
            End If

            If Punkt_Höhen(1) Is Nothing Then
                _Kreis_Geradenschnitt.PE = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, 0)
            Else
                _Kreis_Geradenschnitt.PE = New Formeln.Ortho(Punkt_Lagen(1).Y, Punkt_Lagen(1).X, Punkt_Höhen(1).ci)
            End If

            If Punkt_Höhen(2) Is Nothing Then
                _Kreis_Geradenschnitt.PM = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, 0)
            Else
                _Kreis_Geradenschnitt.PM = New Formeln.Ortho(Punkt_Lagen(2).Y, Punkt_Lagen(2).X, Punkt_Höhen(2).ci)
            End If

            'Parallelpunkte initialisieren
            Dim myParallelpunkt1 As Formeln.Ortho = Nothing
            ' The parallel point is always looked up as a new point (flag False). When found, it
            ' overrides the caller's Raute1.
            If Parallelpunkt1_PNR.Trim <> "" Then myParallelpunkt1 = Funktionen.Parallelpunkt_initialisieren(Parallelpunkt1_PNR, _Default_LST, _Default_HST, False)

            _Kreis_Geradenschnitt.PP = myParallelpunkt1
            If _Kreis_Geradenschnitt.PP IsNot Nothing Then
                Dim myPktLinie_Lage As Double = 0
                Dim myPktLinie_Höhe As Double = 0
                ' PktLinie measures the parallel point against PA; only the position result is
                ' used, and it becomes the new a1.
                Funktionen.PktLinie(_Kreis_Geradenschnitt.PA, 0, _Kreis_Geradenschnitt.PP, myPktLinie_Lage, myPktLinie_Höhe)
                ' Rounds to three decimals by formatting and parsing back in the current culture.
                ' Example: 12.34567 becomes "12.346", then 12.346.
                Raute1 = CDbl(myPktLinie_Lage.ToString("0.000"))
            End If

            _Kreis_Geradenschnitt.a1 = Raute1
            _Kreis_Geradenschnitt.Radius = Radius

            _Kreis_Geradenschnitt.Rechnen()

        End If

    End Sub

    ''' <summary>
    ''' Computes Helmert parameters from index-paired source and target points. Punkte_Ziel needs at
    ''' least as many entries as Punkte_Ursprung. The results stay in _Transformation and
    ''' _Transformation_Paßpunkte for Rechnen_Helmerttransformation_Schritt2.
    ''' </summary>
    Private Sub Rechnen_Helmerttransformation_Schritt1(Punkte_Ursprung As List(Of Punkt), Punkte_Ziel As List(Of Punkt), LST_Ursprung As String, Maßstab As Double)

        Dim myRest As Double = 0
        _Transformation = New Polarpunktberechnung_MideVo
        _Transformation_Paßpunkte = New Polarpunktberechnung_MideVo.TrafoVar
        ' A scale of exactly 1 is stored as 0, and any other value is stored unchanged.
        If Maßstab <> 1 Then
            _Transformation_Paßpunkte.Mass = Maßstab
        Else
            _Transformation_Paßpunkte.Mass = 0
        End If
        _Transformation_Paßpunkte.LST_Quellsystem = LST_Ursprung
        _Transformation_Paßpunkte.LST_Zielsystem = Parameter.LST

        ' Only pairs with both points present become pass points, and each keeps its original
        ' index. Example: four pairs with the source at index 2 missing give AnzPP = 3, with
        ' PPAktiv false at index 2.
        For n = 0 To Punkte_Ursprung.Count - 1

            If Punkte_Ursprung(n) IsNot Nothing AndAlso Punkte_Ziel(n) IsNot Nothing Then

                _Transformation_Paßpunkte.ASys(n) = Polarpunktberechnung_MideVo.Punkt_zu_PktVar(Punkte_Ursprung(n), LST_Ursprung, Parameter.HST, False, False, Nothing, Nothing)
                _Transformation_Paßpunkte.NSys(n) = Polarpunktberechnung_MideVo.Punkt_zu_PktVar(Punkte_Ziel(n), Parameter.LST, Parameter.HST, False, False, Nothing, Nothing)
                _Transformation_Paßpunkte.PPAktiv(n) = True
                _Transformation_Paßpunkte.AnzPP += 1

            End If

        Next

        ' With no valid pair, TrafoRech is skipped and the transformation keeps no parameters. The
        ' residual written to myRest is not used further.
        If _Transformation_Paßpunkte.AnzPP > 0 Then _Transformation.TrafoRech(_Transformation_Paßpunkte, myRest)

    End Sub

    ''' <summary>
    ''' Transforms one point with the parameters from step 1. The source coordinates go out through
    ''' X, Y and Z, and Z is 0 without a height. Returns False when no point or position is found.
    ''' </summary>
    Private Function Rechnen_Helmerttransformation_Schritt2(ByVal PNR As String, LST_Ursprung As String, Restklaffen_verteilen As Boolean, ist_Einzelpunkt As Boolean, Berechnungsschritt As Berechnungsschritt, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, PNR_alt_ist_Altpunkt As Boolean) As Boolean

        Dim myPunkt_Ursprung As Punkt = Ermittle_Punkt_zu_PNR(PNR, -1)
        ' Only a single-point run offers to enter a missing point. If the user supplies none,
        ' _Neuauswertung_Abbruch is set to stop the whole re-evaluation. In other runs the point
        ' is silently skipped.
        If myPunkt_Ursprung Is Nothing Then
            If ist_Einzelpunkt Then
                Fehlender_Punkt_Lage_Warnung(Berechnungsschritt, PNR, -1, False, False)
                myPunkt_Ursprung = Fehlenden_Punkt_nachtragen(PNR, LST_Ursprung)
                If myPunkt_Ursprung Is Nothing Then
                    _Neuauswertung_Abbruch = True
                    Return False
                End If
            End If
        End If

        If myPunkt_Ursprung IsNot Nothing Then

            Dim myLage_Ursprung As Lage = Nothing
            Dim myHöhe_Ursprung As Höhe = Nothing

            ' Without the old-point flag the current position is taken, otherwise the old one.
            ' Both use the source position system and the global height system.
            If Not PNR_alt_ist_Altpunkt Then
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(myPunkt_Ursprung, myLage_Ursprung, myHöhe_Ursprung, LST_Ursprung, Parameter.HST, False, True, True)
            Else
                Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(myPunkt_Ursprung, myLage_Ursprung, myHöhe_Ursprung, LST_Ursprung, Parameter.HST, False, True, True)
            End If
            If myLage_Ursprung Is Nothing Then
                ' A missing position is handled like a missing point: warn, offer entry, and abort
                ' the re-evaluation if nothing is entered.
                If ist_Einzelpunkt Then
                    Fehlender_Punkt_Lage_Warnung(Berechnungsschritt, myPunkt_Ursprung.Punktnummer, -1, True, PNR_alt_ist_Altpunkt)
                    myLage_Ursprung = Fehlende_Lage_nachtragen(myPunkt_Ursprung, LST_Ursprung)
                    If myLage_Ursprung Is Nothing Then
                        _Neuauswertung_Abbruch = True
                        Return False
                    End If
                End If
            End If

            If myLage_Ursprung IsNot Nothing Then
                X = myLage_Ursprung.X : Y = myLage_Ursprung.Y : If myHöhe_Ursprung IsNot Nothing Then Z = myHöhe_Ursprung.ci Else Z = 0
                ' TrafoNeu gets Y before X. Restklaffen_verteilen is passed through, and so are
                ' the pass points from step 1.
                _Transformation.TrafoNeu(Y, X, Z, Restklaffen_verteilen, _Transformation_Paßpunkte, True)
                Return True
            End If

        End If

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Shows the error log modally in the default position and height systems; the table is rebuilt
    ''' only after the dialog closes, so changes made there become visible.
    ''' </summary>
    Private Sub Log_anzeigen()

        _myfrmLog.init(_Fehler_Log, _Default_LST, _Default_HST, _Default_optionale_LSTs)
        _myfrmLog.ShowDialog()
        Tabelle_aufbauen(-1)

    End Sub

    ''' <summary>
    ''' On portrait screens the layout is reshaped in fixed pixel values. The header is recentred,
    ''' items wrap to new lines, and the list moves down and grows. Each list template is set to 42
    ''' pixels high with its cells repositioned, and the three buttons move 80 pixels down, OK also
    ''' 80 to the left.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        DetailView1.BackColor = Detailview_Hintergrundfarbe
        chkAktiv.BackColor = Detailview_Hintergrundfarbe

        If ist_Hochformat_Bildschirm() Then
            HeaderMeßstapel.LineAlign = Resco.Controls.DetailView.VerticalAlignment.Center
            HeaderMeßstapel.Height = 26
            Item1.NewLine = True : Item1.ItemWidth = 50
            lbErgebnisseAusgeben.LabelHeight += 8
            cmbMessstapel.Width = 235 - cmbMessstapel.Left
            chkMittelung_Punktcodes.NewLine = True
            Item3.Visible = True
            advancedList1.Top += 45 : advancedList1.Width = 240 : advancedList1.Height += 35
            ' Template cells 0, 1, 4, 5, 6 and 7 are addressed by index, so every template must
            ' have at least eight cells. Cells 5 and 7 get width -1.
            For n = 0 To advancedList1.Templates.Count - 1
                advancedList1.Templates(n).Height = 42
                advancedList1.Templates(n)(0).Bounds = New System.Drawing.Rectangle(0, 0, 40, 42)
                CType(advancedList1.Templates(n)(0), Resco.Controls.AdvancedList.ButtonCell).ImagePosition = New Point(11, 20)
                advancedList1.Templates(n)(1).Bounds = New System.Drawing.Rectangle(8, 2, 22, 18)
                advancedList1.Templates(n)(4).Bounds = New System.Drawing.Rectangle(40, 13, 75, 16)
                advancedList1.Templates(n)(5).Bounds = New System.Drawing.Rectangle(85, 13, -1, 16)
                advancedList1.Templates(n)(6).Bounds = New System.Drawing.Rectangle(40, 27, 75, 16)
                CType(advancedList1.Templates(n)(6), Resco.Controls.AdvancedList.TextCell).Alignment = Resco.Controls.AdvancedList.Alignment.TopRight
                advancedList1.Templates(n)(7).Bounds = New System.Drawing.Rectangle(85, 27, -1, 16)
                CType(advancedList1.Templates(n)(7), Resco.Controls.AdvancedList.TextCell).Alignment = Resco.Controls.AdvancedList.Alignment.TopRight
            Next
            cmdGrafik.Top += 80
            cmdBearbeiten.Top += 80
            cmdOK.Top += 80 : cmdOK.Left -= 80
        End If

    End Sub

    ''' <summary>
    ''' Clicking the label toggles the checkbox, so the label also works as a click target.
    ''' </summary>
    Private Sub lbErgebnisseAusgeben_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles lbErgebnisseAusgeben.LabelClicked
        chkAusgabe.Checked = Not chkAusgabe.Checked
    End Sub

    ''' <summary>
    ''' Same label-to-checkbox toggle, here for averaging by point code.
    ''' </summary>
    Private Sub lbMittelungPunktcodes_LabelClicked(ByVal sender As Object, ByVal e As Resco.Controls.DetailView.ItemEventArgs) Handles lbMittelungPunktcodes.LabelClicked
        chkMittelung_Punktcodes.Checked = Not chkMittelung_Punktcodes.Checked
    End Sub

    ''' <summary>
    ''' Opens the selected calculation with the flags False and True; with no selection it only
    ''' beeps.
    ''' </summary>
    Private Sub cmdGrafik_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGrafik.Click

        If Selektierte_Berechnung() IsNot Nothing Then

            Berechnung_Bearbeiten(Selektierte_Berechnung(), False, True)

        Else

            Beep()

        End If

    End Sub

End Class
