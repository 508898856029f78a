' Looks up Punkt objects and their Lage and Höhe entries by status, resolves a typed or partial
' point number, and provides a few geometry and file-name helpers.
' Punkt_Standard_Lage_und_Höhe_ermitteln is the base lookup. The ALT, NEU, aktuell and ALT_und_NEU
' variants call it and then pick entries by their ist_Alt_Lage / ist_Alt_Höhe flags.
' Ermittle_Ähnliche_PNR calls it for every candidate point to build the rows it offers in
' myfrmAuswahlhilfe. Point searches read the shared Punkte list unless another list is given, and
' the similarity search caches its helper-point settings in shared fields on first use. Distance
' and bearing work goes to NorbeTia.Basis.Funktionen, using Rechenparameter.QStr as the reduction
' factor unless one is given.
Option Strict Off
Option Explicit On

Imports InTheHand.Net.Sockets
Imports InTheHand.Net
Imports Resco.SmartGrid
Imports System.Collections.Generic
Imports NorbeTia.Formeln
Imports NorbeTia.GPS
Imports NorbeTia.Tachymeter
Imports OpenNETCF.IO.Serial
Imports NorbeTia.Schnittstellen
Imports Resco.SmartGrid.ValueTypes
Imports System.Data.SQLite
Imports NorbeTia.Platforminfo
Imports Resco.Core
Partial Public NotInheritable Class Funktionen

    Public Const UserControls_Update_Intervall_ms As Integer = 20 'mindestabstand in ms


#Region "Punktsuche"

    ''' <summary>
    ''' Fills both lists by status, using the given LST or HST or else the project defaults from
    ''' Globale_Objekte.Parameter. When no Lage matches and ggf_alternativ_LST_suchen is set, the
    ''' optional LSTs are tried in list order and the first one that yields a result wins. Heights
    ''' have no such list; they fall back to the status of the point's first Höhe instead. When
    ''' LST_suchen or HST_suchen is False, the matching ByRef argument is not touched and keeps what
    ''' the caller passed in.
    ''' </summary>
    Public Shared Sub Punkt_Standard_Lage_und_Höhe_ermitteln(Ausgangspunkt As Punkt, ByRef Standard_Lagen As List(Of Lage), ByRef Standard_Höhen As List(Of Höhe), Optional ByVal zu_suchender_LST As String = "", Optional ByVal zu_suchender_HST As String = "", Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, Optional ByVal LST_suchen As Boolean = True, Optional ByVal HST_suchen As Boolean = True)
        Dim i As Integer, j As Integer
        ' Wenn Punkt nicht vorhanden, dann terminieren
        If Ausgangspunkt Is Nothing Then
            Standard_Lagen = Nothing
            Standard_Höhen = Nothing
            Exit Sub
        End If
        'Standard_Lage_und_Höhe ermitteln
        '----------------------------------
        ' --> Standard-Lage ermitteln
        If LST_suchen Then
            If zu_suchender_LST = String.Empty Then
                Standard_Lagen = Ausgangspunkt.Lagen_zu_LST(Globale_Objekte.Parameter.LST)
            Else
                Standard_Lagen = Ausgangspunkt.Lagen_zu_LST(zu_suchender_LST)
            End If
            If Standard_Lagen Is Nothing Then
                If ggf_alternativ_LST_suchen Then
                    ' wenn keine passende Lage vorhanden, so optionale LSTs durchgehen
                    Dim optionale_LSTs As List(Of String) = Globale_Objekte.Parameter.optionale_LSTs_als_Liste
                    ' An empty optional list skips the loop and leaves Standard_Lagen as Nothing.
                    For i = 0 To optionale_LSTs.Count - 1
                        Standard_Lagen = Ausgangspunkt.Lagen_zu_LST(optionale_LSTs(i))
                        If Standard_Lagen IsNot Nothing Then
                            Exit For
                        End If
                    Next i
                End If
            End If
        End If
        ' --> Standard-Höhe ermitteln
        If HST_suchen Then
            If zu_suchender_HST = String.Empty Then
                Standard_Höhen = Ausgangspunkt.Höhen_zu_HST(Globale_Objekte.Parameter.HST)
            Else
                Standard_Höhen = Ausgangspunkt.Höhen_zu_HST(zu_suchender_HST)
            End If

            If Standard_Höhen Is Nothing Then
                ' wenn keine passende Höhe gefunden, erste vorhandene Höhe verwenden
                If Ausgangspunkt.Höhen.Count > 0 Then
                    ' The lookup is repeated with the status of Höhen(0). For example, if the
                    ' point's heights have statuses B then C, status B is used.
                    Standard_Höhen = Ausgangspunkt.Höhen_zu_HST(Ausgangspunkt.Höhen.Item(0).Höhenstatus)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Picks the first Lage flagged ist_Alt_Lage and the first Höhe flagged ist_Alt_Höhe from the
    ''' status lookup. When none is flagged, or the lookup yields Nothing, the ByRef output is left
    ''' as the caller passed it, so a caller that needs a clear result must preset it to Nothing.
    ''' </summary>
    Public Shared Sub Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Ausgangspunkt As Punkt, ByRef Standard_Lage As Lage, ByRef Standard_Höhe As Höhe, Optional ByVal zu_suchender_LST As String = "", Optional ByVal zu_suchender_HST As String = "", Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, Optional ByVal LST_suchen As Boolean = True, Optional ByVal HST_suchen As Boolean = True)
        Dim Standard_lagen As List(Of Lage) = Nothing, Standard_höhen As List(Of Höhe) = Nothing
        Dim i, j As Integer
        Punkt_Standard_Lage_und_Höhe_ermitteln(Ausgangspunkt, Standard_lagen, Standard_höhen, zu_suchender_LST, zu_suchender_HST, ggf_alternativ_LST_suchen, LST_suchen, HST_suchen)
        If Standard_lagen IsNot Nothing Then
            For i = 0 To Standard_lagen.Count - 1
                If Standard_lagen(i).ist_Alt_Lage Then
                    Standard_Lage = Standard_lagen(i)
                    Exit For
                End If
            Next
        End If
        If Standard_höhen IsNot Nothing Then
            For j = 0 To Standard_höhen.Count - 1
                If Standard_höhen(j).ist_Alt_Höhe Then
                    Standard_Höhe = Standard_höhen(j)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the ALT variant: it takes the first unflagged Lage and Höhe. Again, an output is
    ''' left untouched when no entry qualifies.
    ''' </summary>
    Public Shared Sub Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Ausgangspunkt As Punkt, ByRef Standard_Lage As Lage, ByRef Standard_Höhe As Höhe, Optional ByVal zu_suchender_LST As String = "", Optional ByVal zu_suchender_HST As String = "", Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, Optional ByVal LST_suchen As Boolean = True, Optional ByVal HST_suchen As Boolean = True)
        Dim Standard_lagen As List(Of Lage) = Nothing, Standard_höhen As List(Of Höhe) = Nothing
        Dim i, j As Integer
        Punkt_Standard_Lage_und_Höhe_ermitteln(Ausgangspunkt, Standard_lagen, Standard_höhen, zu_suchender_LST, zu_suchender_HST, ggf_alternativ_LST_suchen, LST_suchen, HST_suchen)
        If Standard_lagen IsNot Nothing Then
            For i = 0 To Standard_lagen.Count - 1
                If Not Standard_lagen(i).ist_Alt_Lage Then
                    Standard_Lage = Standard_lagen(i)
                    Exit For
                End If
            Next
        End If
        If Standard_höhen IsNot Nothing Then
            For j = 0 To Standard_höhen.Count - 1
                If Not Standard_höhen(j).ist_Alt_Höhe Then
                    Standard_Höhe = Standard_höhen(j)
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Prefers the first unflagged entry; flagged entries met before it are assigned along the way
    ''' and then overwritten. Example: flags [alt, alt, neu, neu] give the third entry, and [alt,
    ''' alt] gives the second, the last flagged one.
    ''' </summary>
    Public Shared Sub Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Ausgangspunkt As Punkt, ByRef Standard_Lage As Lage, ByRef Standard_Höhe As Höhe, Optional ByVal zu_suchender_LST As String = "", Optional ByVal zu_suchender_HST As String = "", Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, Optional ByVal LST_suchen As Boolean = True, Optional ByVal HST_suchen As Boolean = True)
        Dim Standard_lagen As List(Of Lage) = Nothing, Standard_höhen As List(Of Höhe) = Nothing
        Dim i, j As Integer
        Punkt_Standard_Lage_und_Höhe_ermitteln(Ausgangspunkt, Standard_lagen, Standard_höhen, zu_suchender_LST, zu_suchender_HST, ggf_alternativ_LST_suchen, LST_suchen, HST_suchen)
        If Standard_lagen IsNot Nothing Then
            For i = 0 To Standard_lagen.Count - 1
                If Standard_lagen(i).ist_Alt_Lage Then
                    Standard_Lage = Standard_lagen(i)
                Else
                    Standard_Lage = Standard_lagen(i)
                    Exit For
                End If
            Next
        End If
        If Standard_höhen IsNot Nothing Then
            For j = 0 To Standard_höhen.Count - 1
                If Standard_höhen(j).ist_Alt_Höhe Then
                    Standard_Höhe = Standard_höhen(j)
                Else
                    Standard_Höhe = Standard_höhen(j)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts each status list into the two outputs by flag without stopping, so the last flagged
    ''' and the last unflagged entry win. Example: Lagen [alt1, neu1, alt2] give ALT = alt2 and NEU
    ''' = neu1. A kind that never occurs leaves its output unchanged.
    ''' </summary>
    Public Shared Sub Punkt_Standard_Lage_und_Höhe_ermitteln_ALT_und_NEU(Ausgangspunkt As Punkt, ByRef Standard_Lage_ALT As Lage, ByRef Standard_Höhe_ALT As Höhe, ByRef Standard_Lage_NEU As Lage, ByRef Standard_Höhe_NEU As Höhe, Optional ByVal zu_suchender_LST As String = "", Optional ByVal zu_suchender_HST As String = "", Optional ByVal ggf_alternativ_LST_suchen As Boolean = True, Optional ByVal LST_suchen As Boolean = True, Optional ByVal HST_suchen As Boolean = True)
        Dim StandardLagen As List(Of Lage) = Nothing, StandardHöhen As List(Of Höhe) = Nothing
        Dim i, j As Integer
        Punkt_Standard_Lage_und_Höhe_ermitteln(Ausgangspunkt, StandardLagen, StandardHöhen, zu_suchender_LST, zu_suchender_HST, ggf_alternativ_LST_suchen, LST_suchen, HST_suchen)
        If StandardLagen IsNot Nothing Then
            For i = 0 To StandardLagen.Count - 1
                If StandardLagen(i).ist_Alt_Lage Then
                    Standard_Lage_ALT = StandardLagen(i)
                Else
                    Standard_Lage_NEU = StandardLagen(i)
                End If
            Next
        End If
        If StandardHöhen IsNot Nothing Then
            For j = 0 To StandardHöhen.Count - 1
                If StandardHöhen(j).ist_Alt_Höhe Then
                    Standard_Höhe_ALT = StandardHöhen(j)
                Else
                    Standard_Höhe_NEU = StandardHöhen(j)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Finds the point whose Punktnummer_Decimal equals the parsed number and also reports its list
    ''' index through PunktIndex, which stays unchanged when nothing is found. Empty text, "0" and
    ''' "." count as no number and return Nothing before any parse.
    ''' </summary>
    Public Shared Function Ermittle_Punkt_zu_PNR(PNR As String, Optional ByRef PunktIndex As Integer = -1) As Punkt
        Dim i As Integer, j As Integer
        Dim punktNummer As Decimal

        If PNR Is Nothing Then Return Nothing
        PNR = PNR.Trim
        If PNR = "" OrElse PNR = "0" OrElse PNR = "." Then Return Nothing

        'ermittle Punkt selbst
        ' --> Punkte werden je nach Lage zur Listenmitte aufsteigend oder absteigend durchsucht
        i = 0
        j = Punkte.Count - 1
        Dim Rasterung As Integer = 1
        Try
            ' The point is turned into a comma before Convert.ToDecimal parses with the current
            ' culture, so "12.5" becomes "12,5". Text that does not parse returns Nothing instead
            ' of throwing.
            punktNummer = Convert.ToDecimal(PNR.Replace(".", ","))
        Catch ex As Exception
            Return Nothing
        End Try
        ' With more than 100 points and a number above the middle entry, the scan runs backwards
        ' from the end. Punkte.Count / 2 is a Double here and is rounded to an index under Option
        ' Strict Off. Both directions visit every entry, so the direction only changes how soon a
        ' match is met and, with duplicate numbers, which one is returned.
        If Punkte.Count > 100 AndAlso punktNummer > Punkte.Item(Punkte.Count / 2).Punktnummer_Decimal Then
            ' ggf absteigende Rasterung statt aufsteigender
            i = j
            j = 0
            Rasterung = -1
        End If
        ' For an empty list the loop runs from 0 to -1 with Step 1, so its body never executes.
        For ii = i To j Step Rasterung
            If Punkte.Item(ii).Punktnummer_Decimal = punktNummer Then
                PunktIndex = ii
                Return Punkte.Item(ii)
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Linear scan in which the first point with the ID wins; Nothing means no match.
    ''' </summary>
    Public Shared Function Ermittle_Punkt_zu_PunktID(ID As Integer) As Punkt
        Dim i As Integer

        For i = 0 To Punkte.Count - 1
            If Punkte.Item(i).ID = ID Then Return Punkte.Item(i)
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the largest numeric ALKIS_Genauigkeitsstufe among the Lagen, skipping empty and
    ''' non-numeric values. GST starts at 0, so an empty list, a list without numeric values, or one
    ''' with only negative values yields 0. Example: "3", "x", "7" give 7.
    ''' </summary>
    Public Shared Function Ermittle_Default_GST(LagenListe As List(Of Lage)) As Integer
        Dim GST As Long = 0, tmpGST As Long
        Dim i As Integer

        For i = 0 To LagenListe.Count - 1
            With LagenListe(i)
                If .ALKIS_Genauigkeitsstufe <> String.Empty AndAlso IsNumeric(.ALKIS_Genauigkeitsstufe) Then
                    tmpGST = Convert.ToInt64(.ALKIS_Genauigkeitsstufe)
                    If tmpGST > GST Then GST = tmpGST
                End If
            End With
        Next

        Return GST
    End Function

    ''' <summary>
    ''' Flattens the Lagen of all given points into one list and hands it to the list overload. An
    ''' empty point list returns 0 directly.
    ''' </summary>
    Public Shared Function Ermittle_Default_GST(Punkte As List(Of Punkt)) As Integer
        ' nimmt die größte GST aus den Lage-Elementen
        Dim Lagen As List(Of Lage), i As Integer

        If Punkte.Count > 0 Then
            Lagen = New List(Of Lage)
            For i = 0 To Punkte.Count - 1
                Lagen.AddRange(Punkte.Item(i).Lagen)
            Next
            Return Ermittle_Default_GST(Lagen)
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Resolves a typed point number against the list, using Punkte when none is given. Every point
    ''' yields one row per matching Lage, or one placeholder row, across parallel lists that stay
    ''' index-aligned: label, Y, X, LST, point, Lage, Höhe and a Gefunden flag. Rows for
    ''' non-matching points are kept with Gefunden False so the dialog can switch between all and
    ''' filtered points. Zero found rows leave the search value as the result, one is taken
    ''' directly, and more than one opens myfrmAuswahlhilfe.
    ''' </summary>
    Public Shared Function Ermittle_Ähnliche_PNR(Suchwert As String, Optional ByVal Punktliste As List(Of Punkt) = Nothing, Optional ByVal auf_aktuelle_Projekt_LSTs_prüfen As Boolean = True, Optional ByVal Liste_erzwingen As Boolean = False, Optional ByVal Null_bei_Abbruch As Boolean = True, Optional ByVal prüfe_auf_bestimmten_LST As String = "", Optional ByVal übereinstimmende_PNR_auch_ohne_passenden_LST_listen As Boolean = False, Optional ByRef Altpunkt_ausgewählt As Boolean = False) As String
        'Gleicht den Suchwert mit der eingehenden Punktliste ab und gibt als Ergebnis die PNR aus, bei der identische oder ähnliche
        'Übereinstimmungen gefunden wurden. Ist dies nicht eindeutig, werden alle in Frage kommenden PNR's in einer Auswahlliste angezeigt, aus der der User
        'die gewünschte PNR auswählen kann.

        Dim i As Integer, j As Integer
        Dim IdentPNR As New List(Of String)
        Dim IdentPNR_Untermaß As New List(Of String)
        Dim IdentPkt_YKoord As New List(Of String), IdentPkt_XKoord As New List(Of String)
        Dim Lagestatus_temp As New List(Of String)
        Dim IdentPkt_Objekte As New List(Of Punkt)
        Dim myPlage As Höhe
        Dim IdentLagen As New List(Of Lage), IdentPlage As New List(Of Höhe)
        Dim LageListe As List(Of Lage) = Nothing, HöhenListe As List(Of Höhe) = Nothing
        Dim gefunden_temp As Boolean

        Dim auswahlergebnis As String = Suchwert
        Dim Suchwert_enthält_Abstand As Boolean = Suchwert.Contains(".")
        If Punktliste Is Nothing Then Punktliste = Punkte
        ' The helper-point settings are read from the INI once and cached in shared fields; a
        ' non-Nothing _Hilfspunkte_GST marks them as loaded. An empty GST setting turns skipping
        ' off, since no Lage could then be recognised as a helper point.
        If _Hilfspunkte_GST Is Nothing Then
            _Hilfspunkte_berücksichtigen = INI_Wert_lesen(INIWert.Linien_Hilfspunkte_suchen) = "1"
            _Hilfspunkte_GST = INI_Wert_lesen(INIWert.Linien_Hilfspunkte_GST)
            If _Hilfspunkte_GST = String.Empty Then _Hilfspunkte_berücksichtigen = True
        End If
        Punktliste_sortieren(Punktliste, False)
        ' Reset here so every exit path, including the early return, starts from False.
        Altpunkt_ausgewählt = False
        Dim Gefunden As New List(Of Boolean)
        'Übereinstimmungen identifizieren. Übereinstimmung, falls:
        '    a: der Suchwert übereinstimmt
        '    b: der Suchwert im Text-Teil übereinstimmt
        If Punktliste.Count > 0 Then
            ' For large lists the wait cursor is set, and DoEvents lets it appear before the long
            ' scan. Cursor_Default restores it on both the early return and the normal end.
            If Punktliste.Count > 2000 Then
                Cursor_Waitcursor()
                Application.DoEvents()
            End If
            For i = 0 To Punktliste.Count - 1
                If Not _Hilfspunkte_berücksichtigen Then
                    ' A point is skipped as a helper point only when it has exactly one Lage and
                    ' that Lage carries the configured GST.
                    If Punktliste(i).Lagen.Count = 1 AndAlso Punktliste(i).Lagen.Item(0).ALKIS_Genauigkeitsstufe = _Hilfspunkte_GST Then Continue For
                End If
                If Punktliste(i).Punktnummer = Suchwert Then
                    'Übereinstimmung
                    gefunden_temp = True
                    If prüfe_auf_bestimmten_LST <> "" Then
                        'Hole die Standardlagen oder Standardhöhen, wenn nicht vorhanden, dann alternative bzw. irgendeine Lage oder Höhe
                        Punkt_Standard_Lage_und_Höhe_ermitteln(Punktliste(i), LageListe, HöhenListe, prüfe_auf_bestimmten_LST, "", False)
                    Else
                        'Hole die Standardlagen oder Standardhöhen, wenn nicht vorhanden, dann alternative bzw. irgendeine Lage oder Höhe
                        Punkt_Standard_Lage_und_Höhe_ermitteln(Punktliste(i), LageListe, HöhenListe)
                    End If
                    ' With LST checking on, a point without a matching Lage is still listed but
                    ' marked not found, unless übereinstimmende_PNR_auch_ohne_passenden_LST_listen
                    ' allows it.
                    If auf_aktuelle_Projekt_LSTs_prüfen OrElse prüfe_auf_bestimmten_LST <> "" Then
                        If Not übereinstimmende_PNR_auch_ohne_passenden_LST_listen Then
                            'nur, wenn ein übereinstimmender LST vorhanden ist, kann die PNR gelistet werden
                            If LageListe Is Nothing Then gefunden_temp = False
                        End If
                    End If
                    ' Several Lagen on an exact match always need a choice, so the list is forced.
                    ' Liste_erzwingen is a ByVal copy that is never reset, so once it is set,
                    ' every later exact match in this call also goes to the list.
                    If Not LageListe Is Nothing AndAlso LageListe.Count > 1 Then
                        If Not Liste_erzwingen Then Liste_erzwingen = True
                    End If
                    ' Another point whose number before the "." ends with the search value also
                    ' forces the list. Example: when searching "12" while "112.5" exists, "112"
                    ' ends with "12". A search value that itself contains "." skips this check.
                    If Not Liste_erzwingen AndAlso Not Suchwert_enthält_Abstand Then
                        'keine Liste erzwingen und ermittle, ob weitere Punkte mit diesem Abstand vorhanden sind:
                        For j = 0 To Punktliste.Count - 1
                            If Punktliste(j).Punktnummer.Contains(".") AndAlso Punktliste(j).Punktnummer.Substring(0, Punktliste(j).Punktnummer.IndexOf(".")).EndsWith(Suchwert) Then
                                ' es gibt einen für einen übereinstimmender Punkt mit anderem Abstand
                                Liste_erzwingen = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Without a forced list, the exact match returns the search value at once,
                    ' before the remaining points are scanned. The Altpunkt flag comes from the
                    ' first Lage.
                    If Not Liste_erzwingen Then
                        ' kein Erzwingen einer Punktliste
                        If Not LageListe Is Nothing AndAlso LageListe.Count > 0 Then Altpunkt_ausgewählt = LageListe(0).ist_Alt_Lage
                        Cursor_Default()
                        Return Suchwert
                    End If
                    Dim StatusAkzeptanz As New List(Of String)
                    ' The placeholder row uses "-" coordinates, the project LST and no A/N prefix,
                    ' which keeps all parallel lists the same length.
                    If LageListe Is Nothing Then
                        'keine passende Lage: Platzhalter eintragen
                        IdentPkt_YKoord.Add("-")
                        IdentPkt_XKoord.Add("-")
                        Lagestatus_temp.Add(Globale_Objekte.Parameter.LST)
                        IdentLagen.Add(Nothing)
                        IdentPlage.Add(Nothing)
                        StatusAkzeptanz.Add(String.Empty)
                    Else
                        'Festlegen der Text
                        For j = 0 To LageListe.Count - 1
                            With LageListe(j)
                                IdentPkt_YKoord.Add(.Y.ToString("0.000"))
                                IdentPkt_XKoord.Add(.X.ToString("0.000"))
                                Lagestatus_temp.Add(.Lagestatus)
                                IdentLagen.Add(LageListe(j))
                                If Not HöhenListe Is Nothing Then
                                    If HöhenListe.Count > 0 Then
                                        ' The default is the first Höhe, but a Höhe whose
                                        ' ist_Alt_Höhe equals the Lage's ist_Alt_Lage replaces it.
                                        ' This way alt and neu rows get heights of their own kind
                                        ' when one exists.
                                        myPlage = HöhenListe(0)
                                        'Sucht ob eine übergeben Höhe vom selben Status wie die Lage dabei ist
                                        'sofern das der Fall ist, soll diese genommen werden
                                        For hl = 0 To HöhenListe.Count - 1
                                            If HöhenListe(hl).ist_Alt_Höhe = LageListe(j).ist_Alt_Lage Then
                                                myPlage = HöhenListe(hl)
                                                Exit For
                                            End If
                                        Next
                                        IdentPlage.Add(myPlage)
                                    Else
                                        IdentPlage.Add(Nothing)
                                    End If
                                Else
                                    IdentPlage.Add(Nothing)
                                End If
                                ' The two-character "A " or "N " prefix tells the rows of one
                                ' point apart in the dialog and is stripped again at the end.
                                StatusAkzeptanz.Add(If(.ist_Alt_Lage, "A ", "N "))
                            End With
                        Next
                    End If
                    'PNR je Lage listen
                    For j = 0 To StatusAkzeptanz.Count - 1
                        ' Adds one row per prefix entry, each carrying this point and this point's
                        ' gefunden_temp.
                        IdentPNR.Add(StatusAkzeptanz(j) & Punktliste(i).Punktnummer)
                        IdentPkt_Objekte.Add(Punktliste(i))
                        Gefunden.Add(gefunden_temp)
                    Next j
                Else
                    'strukturierter Vergleich Hauptpunkt - Untermaß nur, wenn der Suchwert KEINEN "." enthält
                    gefunden_temp = Punktliste(i).Punktnummer.EndsWith(Suchwert)
                    If Not gefunden_temp AndAlso Not Suchwert_enthält_Abstand Then
                        'nach "." = Abstand zum Untermaß
                        Dim j_punktabstand = Punktliste(i).Punktnummer.IndexOf(".")
                        If j_punktabstand > 0 Then gefunden_temp = Punktliste(i).Punktnummer.Substring(0, j_punktabstand).EndsWith(Suchwert)
                    End If
                    If prüfe_auf_bestimmten_LST <> "" Then
                        'Hole die Standardlagen oder Standardhöhen, wenn nicht vorhanden, dann alternative bzw. irgendeine Lage oder Höhe
                        Punkt_Standard_Lage_und_Höhe_ermitteln(Punktliste(i), LageListe, HöhenListe, prüfe_auf_bestimmten_LST, "", False)
                    Else
                        'Hole die Standardlagen oder Standardhöhen, wenn nicht vorhanden, dann alternative bzw. irgendeine Lage oder Höhe
                        Punkt_Standard_Lage_und_Höhe_ermitteln(Punktliste(i), LageListe, HöhenListe)
                    End If
                    If auf_aktuelle_Projekt_LSTs_prüfen OrElse prüfe_auf_bestimmten_LST <> "" Then
                        If Not übereinstimmende_PNR_auch_ohne_passenden_LST_listen Then
                            'nur, wenn ein übereinstimmender LST vorhanden ist, kann die PNR gelistet werden
                            If LageListe Is Nothing Then gefunden_temp = False
                        End If
                    End If
                    ' Row building is identical to the exact-match branch, so changes to the row
                    ' layout must be made in both places.
                    Dim StatusAkzeptanz As New List(Of String)
                    If LageListe Is Nothing Then
                        'keine passende Lage: Platzhalter eintragen
                        IdentPkt_YKoord.Add("-")
                        IdentPkt_XKoord.Add("-")
                        Lagestatus_temp.Add(Globale_Objekte.Parameter.LST)
                        IdentLagen.Add(Nothing)
                        IdentPlage.Add(Nothing)
                        StatusAkzeptanz.Add(String.Empty)
                    Else
                        'Festlegen der Text
                        For j = 0 To LageListe.Count - 1
                            With LageListe(j)
                                IdentPkt_YKoord.Add(.Y.ToString("0.000"))
                                IdentPkt_XKoord.Add(.X.ToString("0.000"))
                                Lagestatus_temp.Add(.Lagestatus)
                                IdentLagen.Add(LageListe(j))
                                If Not HöhenListe Is Nothing Then
                                    If HöhenListe.Count > 0 Then
                                        myPlage = HöhenListe(0)
                                        'Sucht ob eine übergeben Höhe vom selben Status wie die Lage dabei ist
                                        'sofern das der Fall ist, soll diese genommen werden
                                        For hl = 0 To HöhenListe.Count - 1
                                            If HöhenListe(hl).ist_Alt_Höhe = LageListe(j).ist_Alt_Lage Then
                                                myPlage = HöhenListe(hl)
                                                Exit For
                                            End If
                                        Next
                                        IdentPlage.Add(myPlage)
                                    Else
                                        IdentPlage.Add(Nothing)
                                    End If
                                Else
                                    IdentPlage.Add(Nothing)
                                End If
                                StatusAkzeptanz.Add(If(.ist_Alt_Lage, "A ", "N "))
                            End With
                        Next
                    End If
                    'PNR je Lage listen
                    For j = 0 To StatusAkzeptanz.Count - 1
                        IdentPNR.Add(StatusAkzeptanz(j) & Punktliste(i).Punktnummer)
                        IdentPkt_Objekte.Add(Punktliste(i))
                        Gefunden.Add(gefunden_temp)
                    Next j
                End If
            Next i
            Cursor_Default()
        End If
        ' Only rows flagged Gefunden are counted, so a found point with three Lagen contributes
        ' three.
        Dim iGefunden As Integer = 0
        For i = 0 To Gefunden.Count - 1
            If Gefunden(i) Then iGefunden += 1
        Next
        If iGefunden > 0 Then
            If iGefunden > 1 Then
                Dim zeilenumbruchText As Boolean = True
                Dim LenAbkürzung As Integer = 14
                Dim LenAbkürzungUntermaß As Integer = 9
                ' Labels and coordinates are only shortened in landscape on devices other than
                ' Gamin420 and Phone; elsewhere the full text is shown.
                If ist_Hochformat_Bildschirm() Then
                    zeilenumbruchText = False
                End If
                Select Case Platforminfo.Gerätetyp
                    Case Platforminfo.mögliche_Gerätetypen.Gamin420, Platforminfo.mögliche_Gerätetypen.Phone
                        zeilenumbruchText = False
                End Select
                If zeilenumbruchText Then
                    For i = 0 To IdentPNR.Count - 1
                        ' Labels of 14 or more characters with an A/N prefix keep the full number,
                        ' prefix removed, in IdentPNR_Untermaß and show only the prefix, " .." and
                        ' the last 9 characters. Example: "N 1234567890123" (15 characters) is
                        ' stored as "1234567890123" and shown as "N ..567890123".
                        ' IdentPNR_Untermaß is not index-aligned with the rows, since it only
                        ' holds shortened numbers.
                        If IdentPNR(i).Length >= LenAbkürzung Then
                            If IdentPNR(i).StartsWith("A") OrElse IdentPNR(i).StartsWith("N") Then
                                IdentPNR_Untermaß.Add(IdentPNR(i).Substring(2))
                                IdentPNR(i) = IdentPNR(i).Substring(0, 1) & " .." & IdentPNR(i).Substring(IdentPNR(i).Length - LenAbkürzungUntermaß)
                            End If
                        End If
                        ' Coordinates of 12 or more characters lose leading characters: X drops
                        ' the first two and Y the first three, each replaced by "..". Example:
                        ' "12345678.901" shows as "..345678.901" for X and "..45678.901" for Y.
                        ' Only the displayed text changes; the Lage objects keep their full
                        ' values.
                        If IdentPkt_XKoord(i).Length >= 12 Then
                            IdentPkt_XKoord(i) = ".." & IdentPkt_XKoord(i).Substring(2)
                        End If
                        If IdentPkt_YKoord(i).Length >= 12 Then
                            IdentPkt_YKoord(i) = ".." & IdentPkt_YKoord(i).Substring(3)
                        End If
                    Next
                End If
                Dim Spaltenüberschrift_PNR As String = "Punktnummer"
                If ist_Hochformat_Bildschirm() Then
                    Spaltenüberschrift_PNR = "PNR"
                End If
                ' Passes all parallel lists plus Gefunden, so the dialog can offer both "alle
                ' Punkte" and "gefilterte Punkte".
                myfrmAuswahlhilfe.init_eigene_Werteliste(IdentPNR, String.Empty, "Punkt wählen", IdentPkt_YKoord, IdentPkt_XKoord, Lagestatus_temp, Spaltenüberschrift_PNR, "Y", "X", "LST", IdentPkt_Objekte, IdentLagen, IdentPlage, Gefunden, True, "alle Punkte", "gefilterte Punkte")
                myfrmAuswahlhilfe.TopMost = True
                If myfrmAuswahlhilfe.ShowDialog() = DialogResult.OK Then
                    auswahlergebnis = myfrmAuswahlhilfe.Gewählte_Bezeichnung
                    ' Gewählter_Index is a row index when all rows are listed. In the filtered
                    ' view it counts only Gefunden rows, so the loop below maps it back by
                    ' counting found rows. Example: Gefunden [F, T, F, T] and filtered index 1
                    ' refer to row 3.
                    If myfrmAuswahlhilfe.Punktwahl_alle_Punkte_werden_gelistet Then
                        If IdentLagen(myfrmAuswahlhilfe.Gewählter_Index) IsNot Nothing Then
                            Altpunkt_ausgewählt = IdentLagen(myfrmAuswahlhilfe.Gewählter_Index).ist_Alt_Lage
                        Else
                            Altpunkt_ausgewählt = False
                        End If
                    Else
                        Dim iGefundene As Integer = 0
                        For i = 0 To IdentPNR.Count - 1
                            If Gefunden(i) Then
                                If iGefundene = myfrmAuswahlhilfe.Gewählter_Index Then
                                    If IdentLagen(i) IsNot Nothing Then
                                        Altpunkt_ausgewählt = IdentLagen(i).ist_Alt_Lage
                                        Exit For
                                    End If
                                    Altpunkt_ausgewählt = False
                                    Exit For
                                End If
                                iGefundene += 1
                            End If
                        Next
                    End If
                Else
                    ' On cancel without Null_bei_Abbruch, the original search value remains the
                    ' result.
                    If Null_bei_Abbruch Then auswahlergebnis = "0"
                End If
            Else
                ' With exactly one found row, its prefixed label is taken without a dialog; a
                ' placeholder row leaves Altpunkt_ausgewählt False.
                For i = 0 To Gefunden.Count - 1
                    If Gefunden.Item(i) Then
                        auswahlergebnis = IdentPNR(i)
                        If IdentLagen(i) Is Nothing Then Exit For
                        Altpunkt_ausgewählt = IdentLagen(i).ist_Alt_Lage
                        Exit For
                    End If
                Next
            End If
        End If

        ' Strips the one-letter prefix and the space after it. This applies to any result starting
        ' with "A" or "N", including a search value returned unchanged.
        If auswahlergebnis.StartsWith("A") OrElse auswahlergebnis.StartsWith("N") Then
            auswahlergebnis = auswahlergebnis.Substring(1).Trim
            ' A leading ".." means a shortened label was chosen, so the full number is recovered
            ' from the chosen row's point, with the filtered index mapped the same way as above.
            If auswahlergebnis.StartsWith("..") Then
                Dim PNR_gefunden As Boolean = False
                auswahlergebnis = auswahlergebnis.Substring(2)
                If myfrmAuswahlhilfe.Punktwahl_alle_Punkte_werden_gelistet Then
                    If IdentLagen(myfrmAuswahlhilfe.Gewählter_Index) IsNot Nothing Then
                        auswahlergebnis = IdentPkt_Objekte(myfrmAuswahlhilfe.Gewählter_Index).Punktnummer
                        PNR_gefunden = True
                    End If
                Else
                    Dim iGefundene As Integer = 0
                    For i = 0 To IdentPNR.Count - 1
                        If Gefunden(i) Then
                            If iGefundene = myfrmAuswahlhilfe.Gewählter_Index Then
                                If IdentPkt_Objekte(i) Is Nothing Then
                                    Exit For
                                Else
                                    auswahlergebnis = IdentPkt_Objekte(i).Punktnummer
                                    PNR_gefunden = True
                                    Exit For
                                End If
                            End If
                            iGefundene += 1
                        End If
                    Next
                End If
                ' Fallback: the first stored full number that ends with the visible tail is used.
                If Not PNR_gefunden Then
                    For i = 0 To IdentPNR_Untermaß.Count - 1
                        If IdentPNR_Untermaß.Item(i).EndsWith(auswahlergebnis) Then
                            auswahlergebnis = IdentPNR_Untermaß.Item(i)
                            PNR_gefunden = True
                            Exit For
                        End If
                    Next i
                End If
                ' nicht die Punktnummer als Fehlermeldung anzeigen
                If Not PNR_gefunden Then auswahlergebnis = "0"
            End If
        End If

        Ermittle_Ähnliche_PNR = auswahlergebnis

    End Function

    ''' <summary>
    ''' Ortho overload: passes Y and X of both points plus Double.MaxValue, which the other overload
    ''' reads as "use the default factor".
    ''' </summary>
    Public Shared Sub Richtungswinkel(ByRef S As Double, ByRef R As Double, PA As Ortho, PE As Ortho, Optional ByVal nur_Strecke_berechnen As Boolean = False)
        Richtungswinkel(S, R, PA.Y, PA.X, PE.Y, PE.X, nur_Strecke_berechnen, Double.MaxValue)

    End Sub
    Public Shared Sub Richtungswinkel(ByRef S As Double, ByRef R As Double, Y1 As Double, X1 As Double, Y2 As Double, X2 As Double, Optional ByVal nur_Strecke_berechnen As Boolean = False, Optional ByVal Reduktionsfaktor As Double = Double.MaxValue)
        ' Double.MaxValue is the sentinel for "no factor given" and is replaced by
        ' Rechenparameter.QStr, read at call time.
        If Reduktionsfaktor = Double.MaxValue Then
            Reduktionsfaktor = Rechenparameter.QStr
        End If
        ' Distance-only calls leave R unchanged.
        If nur_Strecke_berechnen Then
            S = Global.NorbeTia.Basis.Funktionen.Strecke(Y1, X1, Y2, X2, Reduktionsfaktor)
        Else
            Global.NorbeTia.Basis.Funktionen.Richtungswinkel(S, R, Y1, X1, Y2, X2, Reduktionsfaktor)
        End If

    End Sub
    ''' <summary>
    ''' Splits the vector from PA to Absteckpunkt into components relative to a line through PA with
    ''' the given bearing: DX along the line, DY across it. Math.Sin and Math.Cos take radians, so R
    ''' and Richtungswinkel_Linie are used as radians here. Example: s = 10 with R equal to the line
    ''' bearing gives DX = 10 and DY = 0.
    ''' </summary>
    Public Shared Sub PktLinie(PA As Ortho, Richtungswinkel_Linie As Double, Absteckpunkt As Ortho, ByRef DY As Double, ByRef DX As Double)
        Dim Winkel As Double, R As Double, s As Double
        Richtungswinkel(s, R, PA, Absteckpunkt)
        Winkel = R - Richtungswinkel_Linie
        DY = Math.Sin(Winkel) * s
        DX = Math.Cos(Winkel) * s
    End Sub

    ''' <summary>
    ''' Returns True as soon as any Lage carries exactly this LST; a Nothing point gives False.
    ''' </summary>
    Public Shared Function Lagestatus_am_Punkt_vorhanden(Punkt As Punkt, LST As String) As Boolean
        Dim i As Integer
        If Punkt Is Nothing Then Return False
        For i = 0 To Punkt.Lagen.Count - 1
            If Punkt.Lagen.Item(i).Lagestatus = LST Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Same check, run against the Höhen list and the HST.
    ''' </summary>
    Public Shared Function Höhenstatus_am_Punkt_vorhanden(Punkt As Punkt, HST As String) As Boolean
        Dim i As Integer
        If Punkt Is Nothing Then Return False
        For i = 0 To Punkt.Höhen.Count - 1
            If Punkt.Höhen.Item(i).Höhenstatus = HST Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Builds a display name from the optional project name, ".M", the index with at least two
    ''' digits, and the stored file name in quotes when one exists. Example: project "P", index 3
    ''' and stored name "abc" give P.M03 "abc". An index of -1 stands for the current
    ''' MeßstapelIndex.
    ''' </summary>
    Public Shared Function Meßstapelindex_aktuellen_Dateinamen_ermitteln(Optional ByVal Index As Integer = -1, Optional ByVal mit_Projektnamen As Boolean = True) As String
        If Index = -1 Then Index = MeßstapelIndex
        Dim MeßstapelDateiname As String = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsdateiname(CStr(Index))
        Return If(mit_Projektnamen, Projektname, String.Empty) & ".M" & Index.ToString("00") & If(MeßstapelDateiname = String.Empty, String.Empty, " """ & MeßstapelDateiname & """")
    End Function
    ''' <summary>
    ''' Reads the two characters after the first ".M" as the index, so P.M03 "abc" gives 3. No ".M",
    ''' or a non-numeric pair, gives 0. Substring throws if fewer than two characters follow ".M".
    ''' </summary>
    Public Shared Function Meßstapelindex_aus_Dateiname_ermitteln(Meßstapeldateiname As String) As Integer
        If Meßstapeldateiname.IndexOf(".M") >= 0 AndAlso IsNumeric(Meßstapeldateiname.Substring(Meßstapeldateiname.IndexOf(".M") + 2, 2).Trim) Then
            Meßstapelindex_aus_Dateiname_ermitteln = CInt(Meßstapeldateiname.Substring(Meßstapeldateiname.IndexOf(".M") + 2, 2).Trim)
        Else
            Meßstapelindex_aus_Dateiname_ermitteln = 0
        End If
    End Function

    ''' <summary>
    ''' Finds the smallest Punktnummer_Decimal, skipping Nothing entries; Decimal.MaxValue marks
    ''' "none found" and yields an empty string. Any comma in the culture-formatted text is replaced
    ''' by a point, so 12,5 returns "12.5".
    ''' </summary>
    Public Shared Function PNR_Kleinste_ermitteln(Punkte As List(Of Punkt)) As String
        Dim iPNR As Decimal = Decimal.MaxValue
        For i = 0 To Punkte.Count - 1
            If Not Punkte(i) Is Nothing Then
                With Punkte(i)
                    If .Punktnummer_Decimal < iPNR Then
                        iPNR = .Punktnummer_Decimal
                    End If
                End With
            End If
        Next
        If iPNR = Decimal.MaxValue Then Return String.Empty
        Return iPNR.ToString.Replace(",", ".")
    End Function

#End Region

End Class
