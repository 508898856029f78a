''' <summary>
''' Turns a list of survey records into line, arc, spline, rectangle, circle and tree objects, with
''' record roles taken from symbol codes in an INI file. Optionen reads those codes once and caches
''' them. Auswertung.Linien_aus_Rohdaten first gives every record a line type. It then makes two
''' passes: the first builds arcs and splines from runs of line-point, arc-start and arc-end symbols
''' and flags the records it used; the second links the remaining points into two-point objects and
''' adds shapes read from each record's remark. Every object goes through a duplicate check, and the
''' result is sorted by Sortierindex.
''' </summary>
Public NotInheritable Class Linienerfassung_Autograf

#Region "Optionen"
''' <summary>
''' Holds the symbol codes that Auswertung compares against each record's SY. Each getter reads its
''' INI value on first access and then returns the cached string.
''' </summary>
Public Class Optionen

    ' Symbole und Bedeutungen

    Public Shared ReadOnly Property SY_6_Einzelbaum() As String
        Get
            ' Nothing marks "not yet read". If the INI lookup itself returns Nothing, the value is
            ' read again on every access.
            If _SY_6_Einzelbaum Is Nothing Then
                _SY_6_Einzelbaum = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_6)
            End If
            Return _SY_6_Einzelbaum
        End Get
    End Property
    ''' <summary>
    ''' Shared cache for the whole process, so a changed INI value is only seen after a restart.
    ''' </summary>
    Private Shared _SY_6_Einzelbaum As String = Nothing

    Public Shared ReadOnly Property SY_31_Rechteck() As String
        Get
            If _SY_31_Rechteck Is Nothing Then
                _SY_31_Rechteck = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_31)
            End If
            Return _SY_31_Rechteck
        End Get
    End Property
    Private Shared _SY_31_Rechteck As String = Nothing

    Public Shared ReadOnly Property SY_32_Kreis() As String
        Get
            If _SY_32_Kreis Is Nothing Then
                _SY_32_Kreis = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_32)
            End If
            Return _SY_32_Kreis
        End Get
    End Property
    Private Shared _SY_32_Kreis As String = Nothing

    Public Shared ReadOnly Property SY_81_Linienpunkt() As String
        Get
            If _SY_81_Linienpunkt Is Nothing Then
                _SY_81_Linienpunkt = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_81)
            End If
            Return _SY_81_Linienpunkt
        End Get
    End Property
    Private Shared _SY_81_Linienpunkt As String = Nothing

    Public Shared ReadOnly Property SY_82_Bogenanfang() As String
        Get
            If _SY_82_Bogenanfang Is Nothing Then
                _SY_82_Bogenanfang = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_82)
            End If
            Return _SY_82_Bogenanfang
        End Get
    End Property
    Private Shared _SY_82_Bogenanfang As String = Nothing

    Public Shared ReadOnly Property SY_83_Bogenende() As String
        Get
            If _SY_83_Bogenende Is Nothing Then
                _SY_83_Bogenende = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.AUTOGRAF_SY_83)
            End If
            Return _SY_83_Bogenende
        End Get
    End Property
    Private Shared _SY_83_Bogenende As String = Nothing

End Class
#End Region

#Region "Auswertung"
''' <summary>
''' Stateless evaluator. The records passed in are changed in place: Linienart is filled in and
''' verarbeitet is set. Pass 2 relies on the flags that pass 1 leaves behind.
''' </summary>
Public NotInheritable Class Auswertung

    ''' <summary>Erstellung der Linienobjekte (Rohdatensätze auswerten)</summary>
    Public Shared Function Linien_aus_Rohdaten(ByVal Linienerfassungen As List(Of Rohdatensatz)) _
                            As List(Of Linienerfassung_Basis.LinienObjekt)

        ' Filled only through LinienObjekt_hinzufügen, so objects with the same point set are not
        ' added twice.
        Dim Ergebnisliste As New List(Of Linienerfassung_Basis.LinienObjekt)

        ' An exception shows a dialog and stops the evaluation, but the objects built so far are
        ' still sorted and returned.
        Try

        Dim linienart As String = String.Empty
        ' Propagates the line type: a record whose remark starts with "nl" uses its full remark as
        ' Linienart, and later records inherit it. Records before the first "nl" get String.Empty.
        For k As Integer = 0 To Linienerfassungen.Count - 1
            With Linienerfassungen(k)
                If .NeueLinie Then
                    .Linienart = .BEM
                    linienart = .Linienart
                Else
                    .Linienart = linienart
                End If
            End With
        Next k

        Dim i As Integer
        Dim p, x, y, z As Integer
        Dim Liniendurchlauf As Integer
        ' Every call to Parallelmaß_vom_Linienanfang_ermitteln returns 0, so this value is always
        ' 0.
        Dim Parallelmass As Double

        ' ************************************************************************************************
        ' Auswertedurchläufe
        ' 1. Datensätze mit Punktliste
        ' 2. Punktlistenunabhände Datensätze
        ' ************************************************************************************************

        For Liniendurchlauf = 1 To 2

            ' The same index loop runs twice. Pass 2 needs every verarbeitet flag from pass 1 to
            ' be final, which is why the passes are not merged into one loop.
            For i = 0 To Linienerfassungen.Count - 1
                With Linienerfassungen(i)

                    ' Durchlauf 1: Linien mit Punktlisten
                    ' ***********************************

                    If Liniendurchlauf = 1 Then

                        ' verarbeitete Datensätze brauchen nicht mehr ausgewertet zu werden
                        If .verarbeitet Then Continue For

                        ' alle Datensätze ignorieren, die nicht als Punktlisten-Symbol gespeichert sind
                        ' (nur Punktlisten verarbeiten!)
                        Select Case .SY
                            ' Only line points, arc starts and arc ends take part in pass 1. If
                            ' two INI codes hold the same string, the first matching Case wins in
                            ' every Select in this class.
                            Case Optionen.SY_81_Linienpunkt, Optionen.SY_82_Bogenanfang, Optionen.SY_83_Bogenende
                            Case Else
                                Continue For
                        End Select

                        ' Generierung von Linien
                        ' **********************
                        Select Case .SY
                            ' RG2 pattern: point, arc start, arc end, point at i..i+3, none of
                            ' i+1..i+3 starting a new line. The bound i < Count-3 keeps i+3 inside
                            ' the list. BerechnungID is not compared here.
                            Case Optionen.SY_81_Linienpunkt

                                'Linientests
                                'RG2
                                If i < Linienerfassungen.Count - 3 Then

                                    'Linie mit BA-BE
                                    If Linienerfassungen(i + 1).SY = Optionen.SY_82_Bogenanfang _
                                    AndAlso Not Linienerfassungen(i + 1).NeueLinie _
                                    AndAlso Linienerfassungen(i + 2).SY = Optionen.SY_83_Bogenende _
                                    AndAlso Not Linienerfassungen(i + 2).NeueLinie _
                                    AndAlso Linienerfassungen(i + 3).SY = Optionen.SY_81_Linienpunkt _
                                    AndAlso Not Linienerfassungen(i + 3).NeueLinie Then

                                        'alle 4 Punkte als verarbeitet markieren
                                        For p = i To i + 3
                                            ' Flagging all four records keeps pass 1 from reusing
                                            ' them as the start of another pattern, and keeps pass
                                            ' 2 from adding straight pieces between them.
                                            Linienerfassungen(p).verarbeitet = True
                                        Next p

                                        ' The spline takes Linienart and BerechnungID from the
                                        ' first record and lists its four PNRs in recorded order.
                                        Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                        'Linienobjekt generieren
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(Linienerfassung_Basis.eObjektTyp.Spline, _
                                                                                                             .Linienart, _
                                                                                                             .BerechnungID, _
                                                                                                             Parallelmass, _
                                                                                                             i, _
                                                                                                             False, _
                                                                                                             0, _
                                                                                                             False, _
                                                                                                             .PNR, _
                                                                                                             Linienerfassungen(i + 1).PNR, _
                                                                                                             Linienerfassungen(i + 2).PNR, _
                                                                                                             Linienerfassungen(i + 3).PNR))

                                    End If
                                End If

                            ' An arc start first searches forward for a spline through several
                            ' points. RG3 below is tried only if that search builds nothing.
                            Case Optionen.SY_82_Bogenanfang
                                If i < Linienerfassungen.Count - 3 Then

                                    ' y stays -1 if no arc end is found before the run stops.
                                    y = -1 ' Index Bogenende
                                    x = 0  ' Anzahl Linienpunkte (Test auf direkte Auswertbarkeit)

                                    ' The scan stops at a new line, at a change of BerechnungID,
                                    ' or at another arc start. Records with any other symbol are
                                    ' skipped without being counted.
                                    For p = i + 1 To Linienerfassungen.Count - 1

                                        ' alles stoppen, wenn eine neue Linie beginnt oder die BG-Kennung wechselt
                                        If Linienerfassungen(p).NeueLinie OrElse Linienerfassungen(p).BerechnungID <> .BerechnungID Then Exit For

                                        Select Case Linienerfassungen(p).SY
                                            Case Optionen.SY_83_Bogenende 'Bogenende gefunden -> Start der Auswertung
                                                y = p
                                                Exit For
                                            Case Optionen.SY_82_Bogenanfang 'Bogenanfang gefunden -> nicht weiter suchen
                                                Exit For
                                            Case Optionen.SY_81_Linienpunkt
                                                x += 1  'Zähler erhöhen
                                        End Select

                                    Next p


                                    ' ************************************************************************************************

                                    'Bogen suchen nach Punktlisten-Bogenanfang
                                    If y >= i + 3 AndAlso x >= 2 Then
                                        ' Example: arc start at 5, points at 6 and 7, arc end at 8
                                        ' gives y=8 and x=2, which passes y >= i+3 and x >= 2. The
                                        ' array gets y-i+1 = 4 slots.
                                        Dim Spline_PNRs(y - i) As String
                                        Dim punktanzahl As Integer = 0

                                        ' Only the start, the end and the line points between them
                                        ' go into the spline and are flagged. Records with other
                                        ' symbols in between are left for pass 2.
                                        For p = i To y
                                            With Linienerfassungen(p)
                                                'nur Punkte anzeigen, die verarbeitet wurden
                                                If .SY = Optionen.SY_81_Linienpunkt _
                                                OrElse (p = i OrElse p = y) Then
                                                    .verarbeitet = True
                                                    Spline_PNRs(punktanzahl) = .PNR : punktanzahl += 1
                                                End If
                                            End With
                                        Next p
                                        ' Shrinks the array to the PNRs actually stored, dropping
                                        ' the slots of skipped records.
                                        ReDim Preserve Spline_PNRs(punktanzahl - 1)
                                        Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(Linienerfassung_Basis.eObjektTyp.Spline, _
                                                                                                             .Linienart, .BerechnungID, Parallelmass, i, _
                                                                                                             False, _
                                                                                                             0, _
                                                                                                             False, _
                                                                                                             Spline_PNRs))
                                        ' Skips RG3 for this arc start, so one arc start never
                                        ' yields both a spline and an arc.
                                        Continue For
                                    End If

                                    ' ************************************************************************************************

                                End If

                                ' ************************************************************************************************

                                'RG3
                                If i < Linienerfassungen.Count - 2 Then

                                    ' RG3 pattern: arc start at i, line point at i+1, arc end at
                                    ' i+2. Here the point at i+1 is used as the arc's middle
                                    ' point.
                                    Dim Anfang_BE_Index As Integer = i
                                    Dim Mitte_BA_Index As Integer = -1
                                    Dim Ende_BE_Index As Integer = -1

                                    'Arc-Spline-Arc (Linie mit BA-BE)
                                    If Linienerfassungen(i + 1).SY = Optionen.SY_81_Linienpunkt _
                                    AndAlso Not Linienerfassungen(i + 1).NeueLinie _
                                    AndAlso Linienerfassungen(i + 2).SY = Optionen.SY_83_Bogenende _
                                    AndAlso Not Linienerfassungen(i + 2).NeueLinie Then

                                        Mitte_BA_Index = i + 1
                                        Ende_BE_Index = i + 2
                                    End If

                                    ' Both indices are set together or not at all, and i+1 is at
                                    ' least 1, so this holds exactly when the pattern matched.
                                    If Mitte_BA_Index > 0 AndAlso Ende_BE_Index > 0 AndAlso Ende_BE_Index > Mitte_BA_Index Then
                                        'erste zwei Punkte als verarbeitet markieren
                                        'Startpunkt
                                        Linienerfassungen(Anfang_BE_Index).verarbeitet = True
                                        'Punkt in der Bogenmitte
                                        Linienerfassungen(Mitte_BA_Index).verarbeitet = True

                                        ' Only the start and middle are flagged. The arc end stays
                                        ' open so it can begin the next chained arc, and pass 2
                                        ' still tests it for "ep" and connection points.
                                        Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(Linienerfassung_Basis.eObjektTyp.Bogen, _
                                                                                                             .Linienart, _
                                                                                                             .BerechnungID, _
                                                                                                             Parallelmass, _
                                                                                                             i, _
                                                                                                             False, _
                                                                                                             0, _
                                                                                                             False, _
                                                                                                             .PNR, _
                                                                                                             Linienerfassungen(Mitte_BA_Index).PNR, _
                                                                                                             Linienerfassungen(Ende_BE_Index).PNR))

                                        ' ************************************************************************************************

                                        ' Suche nach vielen Bögen aneinander, Linienart identisch, kein Attributwechsel > erstes und letztes Punktpaar eines jeden Bogens loggen.

                                        Dim b As Boolean = True
                                        ' Follows a chain of arcs that share end points: each arc
                                        ' end followed by a point and another arc end with the
                                        ' same BerechnungID adds one more three-point arc.
                                        ' Example: arc ends at 7, 9 and 11 with points at 8 and 10
                                        ' give arcs 7-8-9 and 9-10-11.
                                        Dim t As Integer = Ende_BE_Index

                                        While b

                                            b = False

                                            ' The bound t < Count-2 keeps t+2 inside the list.
                                            ' Unlike the first arc, these steps also require the
                                            ' BerechnungID to match.
                                            If t < Linienerfassungen.Count - 2 _
                                            AndAlso Linienerfassungen(t).SY = Optionen.SY_83_Bogenende _
                                            AndAlso Linienerfassungen(t + 1).SY = Optionen.SY_81_Linienpunkt _
                                            AndAlso Not Linienerfassungen(t + 1).NeueLinie _
                                            AndAlso Linienerfassungen(t + 1).BerechnungID = .BerechnungID _
                                            AndAlso Linienerfassungen(t + 2).SY = Optionen.SY_83_Bogenende _
                                            AndAlso Not Linienerfassungen(t + 2).NeueLinie _
                                            AndAlso Linienerfassungen(t + 2).BerechnungID = .BerechnungID Then

                                                'die ersten 2 Datensätze als verarbeitet markieren
                                                For ii As Integer = t To t + 1
                                                    Linienerfassungen(ii).verarbeitet = True
                                                Next ii

                                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(Linienerfassung_Basis.eObjektTyp.Bogen, _
                                                                                                             .Linienart, _
                                                                                                             .BerechnungID, _
                                                                                                             Parallelmass, _
                                                                                                             t, _
                                                                                                             False, _
                                                                                                             0, _
                                                                                                             False, _
                                                                                                             Linienerfassungen(t).PNR, _
                                                                                                             Linienerfassungen(t + 1).PNR, _
                                                                                                             Linienerfassungen(t + 2).PNR))

                                                ' Advancing by two makes the end of this arc the
                                                ' start of the next, so shared end points stay
                                                ' unflagged.
                                                b = True
                                                t += 2
                                            End If
                                        End While
                                    End If

                                    ' ************************************************************************************************

                                End If

                            ' An arc end never starts an object in pass 1. It is only reached from
                            ' an earlier point or arc start.
                            Case Optionen.SY_83_Bogenende
                        End Select

                        ' Durchlauf 2: alles vorher nicht Verarbeitete 
                        ' *********************************************

                    ElseIf Liniendurchlauf = 2 Then

                        ' keine Verarbeitungen wiederholen
                        If Not (.verarbeitet) Then

                            ' Only records not yet flagged get straight pieces or shapes here.
                            ' Flagged arc starts are handled in the ElseIf below.
                            Select Case .SY

                                ' Searches backward for the nearest earlier line point, arc start
                                ' or arc end of the same line. Records with other symbols are
                                ' skipped. The search stops at once if this record starts a new
                                ' line or the BerechnungID or Linienart differs.
                                Case Optionen.SY_81_Linienpunkt
                                    'Suche Linienanfang
                                    If i <> 0 _
                                    Then
                                        'Linie suchen
                                        For p = i - 1 To 0 Step -1
                                            If Not .NeueLinie _
                                            AndAlso Linienerfassungen(p).BerechnungID = .BerechnungID _
                                            AndAlso Linienerfassungen(p).Linienart = .Linienart Then


                                                ' An empty Case accepts the record, and Continue For
                                                ' moves past records with other symbols without
                                                ' ending the search.
                                                Select Case Linienerfassungen(p).SY
                                                    Case Optionen.SY_81_Linienpunkt
                                                    Case Optionen.SY_82_Bogenanfang
                                                    Case Optionen.SY_83_Bogenende
                                                    Case Else
                                                        Continue For
                                                End Select
                                                Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                                ' A piece between two unflagged points is also built
                                                ' by the earlier point's forward search. The
                                                ' duplicate check drops the second copy because it
                                                ' ignores point order.
                                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0, False, .PNR, Linienerfassungen(p).PNR))
                                                Exit For
                                            Else
                                                Exit For
                                            End If
                                        Next p
                                    End If
                                    'Linienende suchen
                                    If i <> Linienerfassungen.Count - 1 _
                                    Then
                                        'Linie suchen
                                        For p = i + 1 To Linienerfassungen.Count - 1
                                            ' Forward search with the same rules, except that the
                                            ' stop test uses the later record's new-line flag. A
                                            ' piece is never drawn into a record that starts a new
                                            ' line.
                                            If Not Linienerfassungen(p).NeueLinie _
                                            AndAlso Linienerfassungen(p).BerechnungID = .BerechnungID _
                                            AndAlso Linienerfassungen(p).Linienart = .Linienart Then
                                                Select Case Linienerfassungen(p).SY
                                                    Case Optionen.SY_81_Linienpunkt
                                                    Case Optionen.SY_82_Bogenanfang
                                                    Case Optionen.SY_83_Bogenende
                                                    Case Else
                                                        Continue For
                                                End Select
                                                Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0.0, False, .PNR, Linienerfassungen(p).PNR))
                                                Exit For
                                            Else
                                                Exit For
                                            End If
                                        Next p
                                    End If


                                ' A rectangle side needs a nonzero "s=" value. Any nonzero Double,
                                ' negative ones included, counts as True here.
                                Case Optionen.SY_31_Rechteck
                                    If .Rechteck_Strecke Then
                                        If i <> Linienerfassungen.Count - 1 Then
                                            Dim p3 As Integer = i + 1
                                            ' The partner must be the very next record, with the
                                            ' same BerechnungID and the rectangle symbol. Flagging
                                            ' it stops it from starting a second rectangle of its
                                            ' own.
                                            If Not Linienerfassungen(p3).NeueLinie AndAlso _
                                                    Linienerfassungen(p3).BerechnungID = .BerechnungID AndAlso _
                                                    Linienerfassungen(p3).SY = Optionen.SY_31_Rechteck Then
                                                Dim Parallelmass2 As Double = 0
                                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(4, .Linienart, .BerechnungID, Parallelmass2, i, True, .Rechteck_Strecke, False, .PNR, Linienerfassungen(p3).PNR))
                                                Linienerfassungen(p3).verarbeitet = True
                                            End If
                                        End If
                                    End If

                                ' A circle needs an "r=" radius above zero and carries only its
                                ' own PNR.
                                Case Optionen.SY_32_Kreis
                                    If .Kreis_Radius > 0 Then
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(5, .Linienart, .BerechnungID, 0, i, True, .Kreis_Radius, False, .PNR))
                                    End If

                                ' A tree can add two type-6 objects, one for the stem and one for
                                ' the crown. The duplicate check keeps them apart unless both
                                ' radii are equal.
                                Case Optionen.SY_6_Einzelbaum
                                    If .Baum_Radius_Stamm > 0 Then
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(6, .Linienart, .BerechnungID, 0, i, True, .Baum_Radius_Stamm, False, .PNR))
                                    End If
                                    If .Baum_Radius_Krone > 0 Then
                                        LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(6, .Linienart, .BerechnungID, 0, i, True, .Baum_Radius_Krone, False, .PNR))
                                    End If

                            End Select


                        ' A flagged arc start whose previous record is an arc end of the same line
                        ' gets a two-point piece back to that arc end. This links arcs that meet
                        ' at this point.
                        ElseIf .SY = Optionen.SY_82_Bogenanfang Then 'SYDatensatz ist verarbeitet: mindestens die Mitte eines Bogens wurde bereits gefunden

                            'Die folgende Logik prüft nicht, ob auch ein Bogenende vorhanden ist. Bei der Brückenbildung
                            'muss nämlich auf jeden Fall ein Rest entstehen, der dann als Start für den oberen Bogenteil dient.
                            'Im Rest ist die Linie unbearbeitet (weil noch kein Bogenende gefunden ist) und wird später als
                            'Geradenteilstück erkannt, falls kein Bogenende mehr folgt.

                            'Bogenlinie zwischen Bogenanfang und Bogenmitte generieren
                            If i <> 0 _
                            AndAlso Not .NeueLinie AndAlso Linienerfassungen(i - 1).BerechnungID = .BerechnungID AndAlso Linienerfassungen(i - 1).Linienart = .Linienart AndAlso Linienerfassungen(i - 1).SY = Optionen.SY_83_Bogenende Then
                                Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0.0, False, .PNR, Linienerfassungen(i - 1).PNR))
                            End If
                        End If

                        ' Applies to every record in pass 2, flagged or not. A remark starting
                        ' with "ep" closes the line back to the nearest record at or before i that
                        ' starts a new line.
                        If .BEM.ToLower.Trim.StartsWith("ep") AndAlso i <> 0 Then
                            'letzte Linienende suchen
                            Dim vorherigerLinienendPunktenrOB As Integer = i
                            ' The search includes i itself. If record i starts a new line, or no
                            ' earlier record does, the index stays i and nothing is added.
                            For p = i To 0 Step -1
                                If Linienerfassungen(p).NeueLinie Then
                                    vorherigerLinienendPunktenrOB = p
                                    Exit For
                                End If
                            Next
                            'Wenn es nicht der gleiche Punkt ist, gehen wir davon aus, dass es eine Linie gab oder das wir sie gefunden haben
                            If vorherigerLinienendPunktenrOB <> i Then
                                Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                                LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0.0, False, .PNR, Linienerfassungen(vorherigerLinienendPunktenrOB).PNR))
                            End If
                        End If

                        'Anschlußstrecke generieren
                        If .Anschluss_PNR <> String.Empty Then
                            ' A connection point ("anp") takes precedence: a record with both
                            ' "anp" and "abp" only gets the "anp" piece.
                            Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                            LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0.0, False, .PNR, .Anschluss_PNR))

                            'Abschlußstrecke generieren
                        ElseIf .Abschluss_PNR <> String.Empty Then

                            Parallelmass = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, i)
                            LinienObjekt_hinzufügen(Ergebnisliste, New Linienerfassung_Basis.LinienObjekt(0, .Linienart, .BerechnungID, Parallelmass, i, False, 0.0, False, .PNR, .Abschluss_PNR))
                        End If

                    End If 'If Liniendurchlauf = 1 Then

                End With 'With Linienerfassungen(i)
            Next 'For i = 0 To Linienerfassungen.Count - 1
        Next 'For Liniendurchlauf = 1 To 2

        Catch ex As Exception
            ' Shows the error to the user instead of passing it on to the caller.
            Funktionen.Fehlerdialog(ex, "Fehler bei der Initialisierung der Linien (AUTOgraf)")
        End Try

        ' List.Sort is not stable, so objects with equal Sortierindex may end up in any order.
        Ergebnisliste.Sort(Function(p1, p2) p1.Sortierindex.CompareTo(p2.Sortierindex))
        Return Ergebnisliste
    End Function

    ''' <summary>Neues Element zur Liste hinzufügen, falls es nicht in der Liste enthalten ist</summary>
    Private Shared Sub LinienObjekt_hinzufügen(ByRef Liste As List(Of Linienerfassung_Basis.LinienObjekt), ByVal Linie As Linienerfassung_Basis.LinienObjekt)
        ' Linear scan for an existing object with the same type, point count, LinienartMitNummer
        ' and Strecke_bzw_Radius, whose PNRs all appear in the new object.
        For i As Integer = 0 To Liste.Count - 1
            With Liste(i)
                If .Objekttyp = Linie.Objekttyp _
                AndAlso .PNR.Count = Linie.PNR.Count _
                AndAlso .LinienartMitNummer = Linie.LinienartMitNummer _
                AndAlso .Strecke_bzw_Radius = Linie.Strecke_bzw_Radius Then

                    Dim enthalten As Boolean = True
                    ' Point order is ignored: an existing {A,B} matches a new {B,A}. The test only
                    ' checks that the existing points appear in the new ones, so with repeated
                    ' numbers an existing {A,A} also matches a new {A,B}.
                    For p1 As Integer = 0 To .PNR.Count - 1
                        Dim enthalten2 As Boolean = False
                        For p2 As Integer = 0 To Linie.PNR.Count - 1
                            If .PNR(p1) = Linie.PNR(p2) Then
                                enthalten2 = True : Exit For
                            End If
                        Next p2
                        If Not enthalten2 Then
                            enthalten = False : Exit For
                        End If
                    Next p1
                    If enthalten Then Exit Sub
                End If
            End With
        Next i
        ' Reached only when no existing object matched, so the first of several equal objects is
        ' the one kept.
        Liste.Add(Linie)
    End Sub

    ''' <summary>
    ''' Returns 0 for any list and index.
    ''' </summary>
    Private Shared Function Parallelmaß_vom_Linienanfang_ermitteln(Liste As List(Of Rohdatensatz), aktueller_Index As Integer) As Double
        Return 0
    End Function

    ''' <summary>
    ''' One survey record. The remark (BEM) controls new lines, closing ("ep"), connection points,
    ''' offset and shape sizes.
    ''' </summary>
    Public NotInheritable Class Rohdatensatz
        Public PNR As String = String.Empty
        Public SY As String = String.Empty

        Private _BEM As String = String.Empty
        Private _BEM_ToLower As String = String.Empty
        ''' <summary>
        ''' The setter stores a lowercased, trimmed copy that every parsing member reads. Setting
        ''' Nothing throws at ToLower.
        ''' </summary>
        Public Property BEM() As String
            Get
                Return _BEM
            End Get
            Set(ByVal value As String)
                _BEM = value
                _BEM_ToLower = value.ToLower.Trim
            End Set
        End Property

        Public BerechnungID As Integer = 0
        ''' <summary>
        ''' Set by pass 1 of Linien_aus_Rohdaten, and in pass 2 for rectangle partners.
        ''' </summary>
        Public verarbeitet As Boolean = False
        ''' <summary>
        ''' Filled by Linien_aus_Rohdaten from the nearest earlier "nl" remark, and left empty
        ''' otherwise.
        ''' </summary>
        Public Linienart As String = String.Empty

        ''' <summary>
        ''' A remark starting with "nl", in any case and with leading spaces ignored, starts a new
        ''' line.
        ''' </summary>
        Public ReadOnly Property NeueLinie() As Boolean
            Get
                Return _BEM_ToLower.StartsWith("nl")
            End Get
        End Property

        Public ReadOnly Property EP() As Boolean
            Get
                Return _BEM_ToLower.StartsWith("ep")
            End Get
        End Property

        ''' <summary>
        ''' Only a new-line remark containing " #" has an offset. The text after the first "#" of
        ''' the original remark is used.
        ''' </summary>
        Public ReadOnly Property Parallelmaß() As Double
            Get
                Dim Ergebnis As Double
                If NeueLinie Then
                    If _BEM_ToLower.Contains(" #") Then
                        Try
                            Dim zahltext As String = _BEM.Substring(_BEM.IndexOf("#") + 1).Trim
                            If IsNumeric(zahltext) Then
                                ' Dots become commas before CDbl, so "nl x #1.5" gives 1.5 only
                                ' where the current culture uses a comma as the decimal separator.
                                ' Any failure gives 0.
                                Ergebnis = CDbl(zahltext.Replace(".", ","))
                                Return Ergebnis
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    Return 0
                End If
                Return 0
            End Get
        End Property

        Private _Anschluss_PNR As String = Nothing
        Public ReadOnly Property Anschluss_PNR() As String
            Get
                ' The search never returns Nothing, so it runs at most once per record.
                If _Anschluss_PNR Is Nothing Then
                    _Anschluss_PNR = CStr(Anschluss_bzw_Abschluss_PNR_suchen("anp"))
                End If
                Return _Anschluss_PNR
            End Get
        End Property
        Private _Abschluss_PNR As String = Nothing
        Public ReadOnly Property Abschluss_PNR() As String
            Get
                If _Abschluss_PNR Is Nothing Then
                    _Abschluss_PNR = CStr(Anschluss_bzw_Abschluss_PNR_suchen("abp"))
                End If
                Return _Abschluss_PNR
            End Get
        End Property
        Private Function Anschluss_bzw_Abschluss_PNR_suchen(ByVal Bemerkungskürzel As String) As String
            ' The key counts if the remark starts with it, or anywhere in an "nl" remark. The
            ' result is lowercase because it comes from the lowered copy.
            If _BEM_ToLower.StartsWith(Bemerkungskürzel) _
            OrElse (_BEM_ToLower.StartsWith("nl") AndAlso _BEM_ToLower.Contains(Bemerkungskürzel)) Then
                Dim position As Integer = _BEM_ToLower.IndexOf(Bemerkungskürzel)
                Dim tmpText As String = _BEM_ToLower.Substring(position)
                Dim tmpTextZerlegung() As String = tmpText.Split(" "c)
                ' Both keys are three characters long. "anp17" gives "17" from the same token, and
                ' "anp 17" gives "17" from the next token. "anp  17", with two spaces, gives an
                ' empty token and so String.Empty.
                If tmpTextZerlegung(0).Length > 3 Then
                    Return tmpTextZerlegung(0).Substring(3).Trim
                ElseIf tmpTextZerlegung(0).Length = 3 AndAlso tmpTextZerlegung.Length > 1 Then
                    Return tmpTextZerlegung(1).Trim
                End If
            End If
            Return String.Empty
        End Function

#Region "Radien"
        ''' <summary>
        ''' Double.MinValue marks "not yet parsed". A parsed 0 is cached too, so each value is
        ''' parsed once.
        ''' </summary>
        Private _Rechteck_Strecke As Double = Double.MinValue
        Public ReadOnly Property Rechteck_Strecke() As Double
            Get
                If _Rechteck_Strecke = Double.MinValue Then
                    _Rechteck_Strecke = ermittle_Radius_in_Bemerkung("s")
                End If
                Return _Rechteck_Strecke
            End Get
        End Property
        Private _Kreis_Radius As Double = Double.MinValue
        Public ReadOnly Property Kreis_Radius() As Double
            Get
                If _Kreis_Radius = Double.MinValue Then
                    _Kreis_Radius = ermittle_Radius_in_Bemerkung("r")
                End If
                Return _Kreis_Radius
            End Get
        End Property
        Private _Baum_Radius_Stamm As Double = Double.MinValue
        Public ReadOnly Property Baum_Radius_Stamm() As Double
            Get
                If _Baum_Radius_Stamm = Double.MinValue Then
                    ' The remark holds a diameter under "d=", so it is halved. Example: "d=0.30m"
                    ' gives 0.3 and a stem radius of 0.15.
                    _Baum_Radius_Stamm = ermittle_Radius_in_Bemerkung("d") / 2
                End If
                Return _Baum_Radius_Stamm
            End Get
        End Property
        Private _Baum_Radius_Krone As Double = Double.MinValue
        Public ReadOnly Property Baum_Radius_Krone() As Double
            Get
                If _Baum_Radius_Krone = Double.MinValue Then
                    ' The crown also uses a diameter, under "kr=", so it is halved the same way.
                    _Baum_Radius_Krone = ermittle_Radius_in_Bemerkung("kr") / 2
                End If
                Return _Baum_Radius_Krone
            End Get
        End Property
        ''' <summary>
        ''' Finds the first space-separated token containing the key followed by "=". It reads the
        ''' number after the key's length plus one, so the token must start with the key.
        ''' </summary>
        Private Function ermittle_Radius_in_Bemerkung(ByVal RadiusName As String) As Double
            RadiusName = RadiusName.Replace("=", "")
            Dim Ergebnis As Double = 0
            If _BEM_ToLower.Contains(RadiusName & "=") Then
                For Each Radiusteil As String In _BEM_ToLower.Split(" "c)
                    If Radiusteil.Contains(RadiusName & "=") Then
                        Try
                            ' A trailing unit "m" is removed, and dots become commas, as in
                            ' Parallelmaß.
                            Ergebnis = CDbl(Radiusteil.Trim.Substring(RadiusName.Length + 1).Replace("m", "").Replace(".", ","))
                        Catch ex As Exception
                            'Falls eine Bemerkung von Hand geändert wurde, kommt es eventuell zu Paßfehlern
                            'bei den Nachkommastellen
                        End Try
                        ' Only the first matching token is tried. If it fails to convert, the
                        ' result stays 0.
                        Exit For
                    End If
                Next
            End If
            Return Ergebnis
        End Function
#End Region 'Radien

    End Class

End Class
#End Region

End Class
