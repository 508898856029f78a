' Computes offset (parallel) point sequences for captured elements of several types, mainly Linie
' and Bogen, each with point numbers, coordinates and a signed offset. Linienerfassung_Basis nests
' four types: the element type LinienObjekt, the worker Auswertung, a coordinate type that carries
' an offset, and the type enum. Auswertung.Parallelen_zu_Linienobjekten first removes unusable
' elements from the caller's list and then walks the rest in order. Neighbouring elements with the
' same BerechnungID and LinienartMitNummer, and no end flag between them, form a polyline, and
' their coordinates decide how each vertex is offset. Results go into each element's
' Parallelpunkte, and a later element can still move points of an earlier one, so list order
' matters.
Imports NorbeTia

Public NotInheritable Class Linienerfassung_Basis

    ''' <summary>
    ''' One captured element: point numbers (PNR), their coordinates (PNRKoordinaten, which the
    ''' caller fills) and the offset to apply. Parallelpunkte receives the computed offset points,
    ''' one per coordinate unless a point comes out NaN or the loop stops early.
    ''' </summary>
    Public NotInheritable Class LinienObjekt
        Public Objekttyp As eObjektTyp = eObjektTyp.Linie
        Public Linienart As String = String.Empty
        ''' <summary>
        ''' Integer.MinValue means no number was taken from Linienart, and LinienartMitNummer then
        ''' returns the bare type.
        ''' </summary>
        Public Linienartnummer As Integer = Integer.MinValue
        Public PNR As New List(Of String)
        Public Parallelmaß As Double = 0.0
        ''' <summary>
        ''' Parallelen_zu_Linienobjekten drops any element with Integer.MaxValue here before it
        ''' calculates anything.
        ''' </summary>
        Public Sortierindex As Integer = 0
        ''' <summary>
        ''' Closes a polyline, so the following element does not join this one, even with the same
        ''' BerechnungID and line type.
        ''' </summary>
        Public istLinienzugEnde As Boolean = False
        Public Strecke_bzw_Radius As Double = 0.0
        Public BerechnungID As Integer = 0
        Public PNRKoordinaten As New List(Of Formeln.Ortho)
        Public Parallelpunkte As New List(Of Formeln.Ortho)

        ''' <summary>
        ''' Key for deciding whether neighbouring elements belong to one polyline. Example: number
        ''' 12 with Linienart "Zaun" gives "12-Zaun", and with no number the key is just "Zaun".
        ''' </summary>
        Public ReadOnly Property LinienartMitNummer() As String
            Get
                If Linienartnummer = Integer.MinValue Then Return Linienart
                Return CStr(Linienartnummer) & "-" & Linienart
            End Get
        End Property

        Public Sub New(ByVal Objekttyp As eObjektTyp, ByVal Linienart As String, ByVal BerechnungID As Integer, ByVal Parallelmaß As Double, ByVal Sortierindex As Integer, ByVal istLinienzugEnde As Boolean, ByVal Strecke_bzw_Radius As Double, ByVal Linienart_aus_Topografie_prüfen As Boolean, ByVal ParamArray PNR() As String)
            Me.Objekttyp = Objekttyp
            Me.Linienart = Linienart
            ' Splits a numeric prefix off at the first hyphen. " 12 - Zaun" gives Linienart "Zaun"
            ' and number 12, while "Zaun-alt" stays unchanged because "Zaun" is not numeric. Any
            ' exception is swallowed.
            If Linienart_aus_Topografie_prüfen AndAlso Linienart.Contains("-") Then
                Try
                    Dim Trennposition As Integer = Linienart.IndexOf("-")
                    If IsNumeric(Linienart.Substring(0, Trennposition).Trim) Then
                        ' Linienart is replaced before CInt runs, so a prefix that IsNumeric
                        ' accepts but CInt cannot convert leaves the shortened name with
                        ' Linienartnummer still at Integer.MinValue.
                        Me.Linienart = Linienart.Substring(Trennposition + 1).Trim
                        Linienartnummer = CInt(Linienart.Substring(0, Trennposition).Trim)
                    End If
                Catch ex As Exception
                End Try
            End If
            Me.BerechnungID = BerechnungID
            Me.Parallelmaß = Parallelmaß
            Me.Sortierindex = Sortierindex
            Me.istLinienzugEnde = istLinienzugEnde
            Me.Strecke_bzw_Radius = Strecke_bzw_Radius
            ' Nothing entries in the ParamArray are skipped, so PNR can end up shorter than the
            ' argument list.
            For Each Nummer As String In PNR
                If Nummer Is Nothing Then Continue For
                Me.PNR.Add(Nummer)
            Next
        End Sub
    End Class

''' <summary>
''' All members are Shared, and the only state carried from one element to the next lives in local
''' variables of Parallelen_zu_Linienobjekten.
''' </summary>
Public NotInheritable Class Auswertung
    ''' <summary>
    ''' Returns the input instances whose parallels were computed, with Parallelpunkte filled, plus
    ''' connector elements created between two consecutive arcs. The input list itself loses
    ''' elements without coordinates, elements with Sortierindex Integer.MaxValue, and arcs too
    ''' tight for their offset. An element is left out of the result when its offset is 0, it has
    ''' fewer than two coordinates, it has too few point numbers for its type, or its calculation
    ''' throws. Parallelpunkte is appended to and not cleared here.
    ''' </summary>
    Public Shared Function Parallelen_zu_Linienobjekten(ByVal Linienobjekte As List(Of LinienObjekt)) As List(Of LinienObjekt)

        Dim Parallelen As New List(Of LinienObjekt)

        'Linienobjekte ohne Koordinaten entfernen
        Dim Schleife_Neu As Boolean
        ' Index mirrors the For Each position below. It starts at -1 and is raised first in each
        ' pass, before any Continue For, so Linienobjekte(Index) stays the current element even
        ' when elements are skipped.
        Dim Index As Integer = -1
        ' Removing from a List while a For Each runs over it makes the enumerator throw. Each
        ' removal therefore leaves the For Each at once, and the Do loop restarts it until a full
        ' pass removes nothing.
        Do
            Schleife_Neu = False
            For Each _Objekt As LinienObjekt In Linienobjekte
                ' An element with no coordinates cannot be offset, and Sortierindex
                ' Integer.MaxValue marks an element to exclude.
                If _Objekt.PNRKoordinaten.Count = 0 OrElse _Objekt.Sortierindex = Integer.MaxValue Then
                    Linienobjekte.[Remove](_Objekt)
                    Schleife_Neu = True
                    Exit For
                End If
            Next _Objekt
        Loop While Schleife_Neu

        ' Must run after the removal and before the main loop. It reads the first three
        ' coordinates of every arc that has three, and Index in the loop refers to positions in the list after
        ' all removals.
        Linienerfassung_Parallelen_prüfe_Bogenradien(Linienobjekte)

        ' Carries one point across iterations: a line's starting point that an arc computed at its
        ' last point. The next polyline point that reaches the non-arc branch takes it over, and
        ' the variable is then reset.
        Dim LetztePARALLELE_zu_LINIE As Formeln.Ortho = Nothing

        'Parallele berechnen
        For Each Aktuelles_LinienObjekt As LinienObjekt In Linienobjekte
            Try

                Index += 1
                ' Zero-offset elements get no parallel and are not returned. They still hold their
                ' list positions and count as neighbours in the scans of other elements, since
                ' those scans do not look at the offset.
                If Aktuelles_LinienObjekt.Parallelmaß = 0.0 Then Continue For

                'Überprüfen, ob es sich um einen Linienzug handelt
                Dim PNR_Koordinaten_des_vorgehenden_Linienzugelementes As New List(Of Ortho_mit_Parallelmaß)
                Dim _vorgehendes_LinienObjekt As LinienObjekt = Nothing
                If Index > 0 Then
                    ' Scans every earlier element, and each one that fails the match clears what
                    ' was collected, so only the unbroken run just before this element remains.
                    ' Example: for elements X, A, B, C with X of another type, the scan for C
                    ' resets at X and ends with A's and B's coordinates and
                    ' _vorgehendes_LinienObjekt = B. If the direct predecessor is an end or does
                    ' not match, both stay empty.
                    For intS_vorher As Integer = 0 To Index - 1
                        If Not Linienobjekte(intS_vorher).istLinienzugEnde _
                            AndAlso Linienobjekte(intS_vorher).BerechnungID = Aktuelles_LinienObjekt.BerechnungID _
                            AndAlso Linienobjekte(intS_vorher).LinienartMitNummer = Aktuelles_LinienObjekt.LinienartMitNummer Then
                            _vorgehendes_LinienObjekt = Linienobjekte(intS_vorher)
                            For Each Koord As Formeln.Ortho In Linienobjekte(intS_vorher).PNRKoordinaten
                                ' Each copied coordinate keeps the offset of the element it came
                                ' from, and the line intersection below reads that as a1.
                                PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Add(New Ortho_mit_Parallelmaß(Koord, Linienobjekte(intS_vorher).Parallelmaß))
                            Next
                        Else
                            PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Clear()
                            _vorgehendes_LinienObjekt = Nothing
                        End If
                    Next
                End If

                'Punktenummern von diesem Linienzugelement in Liste schreiben
                Dim PNR_Koordinaten_dieses_Linienzugelementes As New List(Of Ortho_mit_Parallelmaß)
                For Each Koord As Formeln.Ortho In Aktuelles_LinienObjekt.PNRKoordinaten
                    PNR_Koordinaten_dieses_Linienzugelementes.Add(New Ortho_mit_Parallelmaß(Koord, Aktuelles_LinienObjekt.Parallelmaß))
                Next

                Dim PNR_Koordinaten_des_nächsten_Linienzugelementes As New List(Of Ortho_mit_Parallelmaß)
                Dim _nachfolgendes_LinienObjekt As LinienObjekt = Nothing
                ' Looks ahead only when this element does not close its polyline. Matching
                ' elements are gathered until the first one flagged as an end, which is still
                ' included, and _nachfolgendes_LinienObjekt is the first of them.
                If Not Aktuelles_LinienObjekt.istLinienzugEnde AndAlso Index < (Linienobjekte.Count - 1) Then

                    'nachfolgende Linienzugelemente durchmustern
                    For intS_nachher As Integer = Index + 1 To Linienobjekte.Count - 1
                        If Linienobjekte(intS_nachher).LinienartMitNummer <> Aktuelles_LinienObjekt.LinienartMitNummer _
                            OrElse Linienobjekte(intS_nachher).BerechnungID <> Aktuelles_LinienObjekt.BerechnungID Then Exit For

                        For Each Koord As Formeln.Ortho In Linienobjekte(intS_nachher).PNRKoordinaten
                            PNR_Koordinaten_des_nächsten_Linienzugelementes.Add(New Ortho_mit_Parallelmaß(Koord, Linienobjekte(intS_nachher).Parallelmaß))
                        Next
                        If _nachfolgendes_LinienObjekt Is Nothing Then _nachfolgendes_LinienObjekt = Linienobjekte(intS_nachher)
                        If Linienobjekte(intS_nachher).istLinienzugEnde Then
                            Exit For
                        End If
                    Next

                End If

                'Punkte berechnen
                If PNR_Koordinaten_dieses_Linienzugelementes.Count >= 2 Then
                    ' Reached only with at least two coordinates, because one point gives no
                    ' direction. An element with fewer gets no parallel and is not returned.
                    For _intKoordinate As Integer = 0 To PNR_Koordinaten_dieses_Linienzugelementes.Count - 1
                        Dim ParallelPunkt As New Formeln.Ortho
                        ' Open start of a non-arc polyline, with no preceding element: the point
                        ' is offset along its first segment, with the offset as the
                        ' Kleinpunktberechnung Y value and 0 as X. The open end, with no following
                        ' element, is handled the same way from the last point back toward the one
                        ' before it, and there the offset is negated along with the reversed
                        ' direction.
                        If _intKoordinate = 0 AndAlso PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count <= 0 AndAlso Aktuelles_LinienObjekt.Objekttyp <> eObjektTyp.Bogen Then
                            'erster Punkt - erster Teilabschnitt
                            Linienerfassung_Parallelen_rechtwinklig_rechnen(PNR_Koordinaten_dieses_Linienzugelementes(0), PNR_Koordinaten_dieses_Linienzugelementes(1), _
                                                                            PNR_Koordinaten_dieses_Linienzugelementes(0).Parallelmaß, 0.0, ParallelPunkt.Y, ParallelPunkt.X)
                        ElseIf _intKoordinate = PNR_Koordinaten_dieses_Linienzugelementes.Count - 1 AndAlso PNR_Koordinaten_des_nächsten_Linienzugelementes.Count <= 0 AndAlso Aktuelles_LinienObjekt.Objekttyp <> eObjektTyp.Bogen Then
                            'letzter Punkt - letzter Teilabschnitt
                            Linienerfassung_Parallelen_rechtwinklig_rechnen(PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate), PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate - 1), _
                                                                            PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate).Parallelmaß * -1.0, 0.0, ParallelPunkt.Y, ParallelPunkt.X)
                        Else
                            ' Every other point: vertices shared with neighbours, inner points,
                            ' and all points of an arc. istBehandelt stays False when no special
                            ' case applies, and the point then goes to the two-line intersection
                            ' further down.
                            Dim istBehandelt As Boolean = False
                            If PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count > 0 OrElse PNR_Koordinaten_des_nächsten_Linienzugelementes.Count > 0 OrElse Aktuelles_LinienObjekt.Objekttyp = eObjektTyp.Bogen Then

                                'Punkt befindet sich in einem Bogen ('ist Bestandteil eines Bogens')
                                If Aktuelles_LinienObjekt.Objekttyp = eObjektTyp.Bogen Then
                                    ' The circle always comes from the arc's first three
                                    ' coordinates. An arc with only two makes index 2 throw, and
                                    ' the Catch then logs it and leaves the element out.
                                    Dim _PNRO1 As Formeln.Ortho = PNR_Koordinaten_dieses_Linienzugelementes(0)
                                    Dim _PNRO2 As Formeln.Ortho = PNR_Koordinaten_dieses_Linienzugelementes(1)
                                    Dim _PNRO3 As Formeln.Ortho = PNR_Koordinaten_dieses_Linienzugelementes(2)
                                    Dim _Kreis3Punkte As New Formeln.Formeln.KreisAus3Punkten
                                    _Kreis3Punkte.P1 = _PNRO1
                                    _Kreis3Punkte.P2 = _PNRO2
                                    _Kreis3Punkte.P3 = _PNRO3
                                    _Kreis3Punkte.Rechnen()

                                    If _intKoordinate = 0 Then
                                        '1. Punkt

                                        'Wurde die voreilende Paralleler zu einem Linienobjekt gerechnet
                                        If Not (_vorgehendes_LinienObjekt Is Nothing) AndAlso _vorgehendes_LinienObjekt.Objekttyp = eObjektTyp.Linie AndAlso _vorgehendes_LinienObjekt.Parallelpunkte.Count >= 2 Then
                                            Dim _GradenKreisschnitt As New Formeln.Formeln.KreisGeradenschnitt
                                            _GradenKreisschnitt.PA = _vorgehendes_LinienObjekt.Parallelpunkte(0)
                                            _GradenKreisschnitt.PE = _vorgehendes_LinienObjekt.Parallelpunkte(1)
                                            _GradenKreisschnitt.PM = _Kreis3Punkte.PM
                                            ' Offset radius: the offset is added when
                                            ' Bogenrichtung is Rechts and subtracted otherwise.
                                            ' Example: radius 10 and offset 2 give 12 for Rechts
                                            ' and 8 otherwise.
                                            _GradenKreisschnitt.Radius = _Kreis3Punkte.Radius - If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß)
                                            _GradenKreisschnitt.Rechnen()
                                            ' With status KreisUndGeradeSindParallel no
                                            ' intersection is used, and the point is offset
                                            ' radially like the other arc points.
                                            If _GradenKreisschnitt.Status = Formeln.Formeln.KreisGeradenschnitt.StatusCodes.KreisUndGeradeSindParallel Then
                                                'Bögen sind hintereinander koordinatiert (z.b. Straßenmarkierung, Treppe, ...)
                                                Dim _PMO As New Formeln.Ortho(_Kreis3Punkte.PM.Y, _Kreis3Punkte.PM.X, 0.0)
                                                Dim _PNRO As Formeln.Ortho
                                                If _intKoordinate = 0 Then
                                                    _PNRO = New Formeln.Ortho(_PNRO1.Y, _PNRO1.X, 0.0)
                                                ElseIf _intKoordinate = 1 Then
                                                    _PNRO = New Formeln.Ortho(_PNRO2.Y, _PNRO2.X, 0.0)
                                                Else
                                                    _PNRO = New Formeln.Ortho(_PNRO3.Y, _PNRO3.X, 0.0)
                                                End If
                                                ' Radial offset: the arc point and the circle centre
                                                ' give the direction. The signed offset goes in as
                                                ' the X value, with the same Rechts sign rule as the
                                                ' offset radius.
                                                Linienerfassung_Parallelen_rechtwinklig_rechnen(_PNRO, _PMO, 0.0, If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß), ParallelPunkt.Y, ParallelPunkt.X)
                                            Else
                                                'Schnittgerade/Kreis rechnen, wenn die Geraden- und Bogenparalelle ungleich ist
                                                Dim _Schnittpunkt As Formeln.Ortho = _GradenKreisschnitt.ermittle_nächsten_Schnittpunkt()
                                                ParallelPunkt.Y = _Schnittpunkt.Y
                                                ParallelPunkt.X = _Schnittpunkt.X
                                                ' Moves the preceding line's second parallel point
                                                ' onto the intersection. That element was processed
                                                ' earlier and, if it was returned, is the same
                                                ' instance in Parallelen, so the returned line now
                                                ' ends where the arc parallel starts.
                                                _vorgehendes_LinienObjekt.Parallelpunkte(1) = New Formeln.Ortho(_Schnittpunkt.Y, _Schnittpunkt.X, 0.0)
                                            End If
                                            istBehandelt = True
                                        Else
                                            'voreilende Parallelpunktewurde mit Kleinpunktberechnung gerechnet
                                            Dim _PMO As New Formeln.Ortho(_Kreis3Punkte.PM.Y, _Kreis3Punkte.PM.X, 0.0)
                                            Dim _PNRO As Formeln.Ortho
                                            If _intKoordinate = 0 Then
                                                _PNRO = New Formeln.Ortho(_PNRO1.Y, _PNRO1.X, 0.0)
                                            ElseIf _intKoordinate = 1 Then
                                                _PNRO = New Formeln.Ortho(_PNRO2.Y, _PNRO2.X, 0.0)
                                            Else
                                                _PNRO = New Formeln.Ortho(_PNRO3.Y, _PNRO3.X, 0.0)
                                            End If
                                            ' Used when there is no preceding element, when the
                                            ' preceding element is an arc, or when the preceding
                                            ' line's parallel has fewer than two points.
                                            Linienerfassung_Parallelen_rechtwinklig_rechnen(_PNRO, _PMO, 0.0, If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß), ParallelPunkt.Y, ParallelPunkt.X)

                                            'Rechteckpunkts eines Bogen
                                            If Not _vorgehendes_LinienObjekt Is Nothing AndAlso _vorgehendes_LinienObjekt.Objekttyp = eObjektTyp.Bogen Then
                                                ' Two arcs in a row get a connector element from the
                                                ' preceding arc's third point number to this arc's
                                                ' first, whose parallel points are this point and
                                                ' the preceding arc's third parallel point. It goes
                                                ' into Parallelen ahead of the current arc and never
                                                ' into the input list. If the preceding arc has
                                                ' fewer than three parallel points, the read throws
                                                ' before the Add, and neither element is returned.
                                                Dim PNR_Array(1) As String
                                                PNR_Array(0) = Aktuelles_LinienObjekt.PNR(0)
                                                PNR_Array(1) = _vorgehendes_LinienObjekt.PNR(2)
                                                ' Nothing for the value parameters gives their
                                                ' defaults: Objekttyp Linie, offset 0, Sortierindex
                                                ' 0, not an end, length 0 and no prefix parsing.
                                                ' Because Linienartnummer stays MinValue, the
                                                ' connector's LinienartMitNummer carries no number.
                                                Dim _Rechteckpunkt As New LinienObjekt(Nothing, Aktuelles_LinienObjekt.Linienart, Aktuelles_LinienObjekt.BerechnungID, Nothing, Nothing, Nothing, Nothing, Nothing, PNR_Array)
                                                _Rechteckpunkt.Parallelpunkte.Add(New Formeln.Ortho(ParallelPunkt.Y, ParallelPunkt.X, 0.0))
                                                _Rechteckpunkt.Parallelpunkte.Add(New Formeln.Ortho(_vorgehendes_LinienObjekt.Parallelpunkte(2).Y, _vorgehendes_LinienObjekt.Parallelpunkte(2).X, 0.0))
                                                Parallelen.Add(_Rechteckpunkt)
                                            End If

                                            istBehandelt = True
                                        End If

                                    ElseIf _intKoordinate = 2 Then
                                        '2. Punkt

                                        'Wurde die nachfolgende Paralleler zu einer Linie gerechnet
                                        If Not _nachfolgendes_LinienObjekt Is Nothing AndAlso _nachfolgendes_LinienObjekt.Objekttyp = eObjektTyp.Linie Then
                                            ' Last arc point before a Linie: the arc's offset
                                            ' circle is cut with the following line's original
                                            ' coordinates, with this arc's offset as a1. The
                                            ' nearest intersection is used here and is also kept
                                            ' for that line's first point.
                                            Dim _GradenKreisschnitt As New Formeln.Formeln.KreisGeradenschnitt
                                            _GradenKreisschnitt.PA = _nachfolgendes_LinienObjekt.PNRKoordinaten(0)
                                            _GradenKreisschnitt.PE = _nachfolgendes_LinienObjekt.PNRKoordinaten(1)
                                            _GradenKreisschnitt.PM = _Kreis3Punkte.PM
                                            _GradenKreisschnitt.a1 = Aktuelles_LinienObjekt.Parallelmaß
                                            _GradenKreisschnitt.Radius = _Kreis3Punkte.Radius - If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß)
                                            _GradenKreisschnitt.Rechnen()
                                            Dim _Schnittpunkt As Formeln.Ortho = _GradenKreisschnitt.ermittle_nächsten_Schnittpunkt()
                                            ParallelPunkt.Y = _Schnittpunkt.Y
                                            ParallelPunkt.X = _Schnittpunkt.X
                                            ' Taken over by the next point that reaches the
                                            ' non-arc polyline branch, normally the first point of
                                            ' the following line.
                                            LetztePARALLELE_zu_LINIE = _Schnittpunkt
                                            istBehandelt = True

                                        Else
                                            'Kleinpunktberechnung
                                            Dim _PMO As New Formeln.Ortho(_Kreis3Punkte.PM.Y, _Kreis3Punkte.PM.X, 0.0)
                                            ' Last arc point with no following Linie: plain radial
                                            ' offset.
                                            Dim _PNRO As Formeln.Ortho
                                            If _intKoordinate = 0 Then
                                                _PNRO = New Formeln.Ortho(_PNRO1.Y, _PNRO1.X, 0.0)
                                            ElseIf _intKoordinate = 1 Then
                                                _PNRO = New Formeln.Ortho(_PNRO2.Y, _PNRO2.X, 0.0)
                                            Else
                                                _PNRO = New Formeln.Ortho(_PNRO3.Y, _PNRO3.X, 0.0)
                                            End If
                                            Linienerfassung_Parallelen_rechtwinklig_rechnen(_PNRO, _PMO, 0.0, If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß), ParallelPunkt.Y, ParallelPunkt.X)
                                            istBehandelt = True
                                        End If

                                    Else
                                        'Bei weiteren Punkten: Kleinpunktberechnung
                                        Dim _PMO As New Formeln.Ortho(_Kreis3Punkte.PM.Y, _Kreis3Punkte.PM.X, 0.0)
                                        Dim _PNRO As Formeln.Ortho
                                        If _intKoordinate = 0 Then
                                            _PNRO = New Formeln.Ortho(_PNRO1.Y, _PNRO1.X, 0.0)
                                        ElseIf _intKoordinate = 1 Then
                                            _PNRO = New Formeln.Ortho(_PNRO2.Y, _PNRO2.X, 0.0)
                                        Else
                                            _PNRO = New Formeln.Ortho(_PNRO3.Y, _PNRO3.X, 0.0)
                                        End If
                                        Linienerfassung_Parallelen_rechtwinklig_rechnen(_PNRO, _PMO, 0.0, If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Aktuelles_LinienObjekt.Parallelmaß * -1.0, Aktuelles_LinienObjekt.Parallelmaß), ParallelPunkt.Y, ParallelPunkt.X)
                                        istBehandelt = True

                                    End If
                                Else
                                    ' Takes over the point stored by a preceding arc, so the line
                                    ' parallel starts where the arc parallel ended. Clearing it
                                    ' keeps it from being used twice.
                                    If Not (LetztePARALLELE_zu_LINIE Is Nothing) Then
                                        ParallelPunkt.Y = LetztePARALLELE_zu_LINIE.Y
                                        ParallelPunkt.X = LetztePARALLELE_zu_LINIE.X
                                        LetztePARALLELE_zu_LINIE = Nothing
                                        istBehandelt = True
                                    End If
                                End If
                            End If

                            ' Vertex case: two neighbouring segments, each shifted by its own
                            ' offset, are intersected.
                            If istBehandelt = False Then
                                Dim _Winkelsegment_A As Ortho_mit_Parallelmaß = Nothing, _Winkelsegment_E As Ortho_mit_Parallelmaß = Nothing
                                Dim _ParallelenWinkelsegment_A As Ortho_mit_Parallelmaß = Nothing, _ParallelenWinkelsegment_E As Ortho_mit_Parallelmaß = Nothing

                                ' Start of a Linie that follows a Linie: the last segment of the
                                ' preceding run is intersected with this element's first segment,
                                ' each shifted by its own offset.
                                If Aktuelles_LinienObjekt.Objekttyp = eObjektTyp.Linie AndAlso _intKoordinate = 0 _
                                    AndAlso Not _vorgehendes_LinienObjekt Is Nothing AndAlso _vorgehendes_LinienObjekt.Objekttyp = eObjektTyp.Linie Then
                                    'Es handelt sich um die erste Parallele und um eine Linie, welche nach einer weiterenLinie koordinatiert wurde
                                    _Winkelsegment_A = PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 2)
                                    _Winkelsegment_E = PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 1)
                                    _ParallelenWinkelsegment_A = PNR_Koordinaten_dieses_Linienzugelementes(0)
                                    _ParallelenWinkelsegment_E = PNR_Koordinaten_dieses_Linienzugelementes(1)
                                ElseIf Aktuelles_LinienObjekt.Objekttyp = eObjektTyp.Linie AndAlso _intKoordinate = 1 _
                                    AndAlso Not _nachfolgendes_LinienObjekt Is Nothing AndAlso _nachfolgendes_LinienObjekt.Objekttyp = eObjektTyp.Linie Then
                                    'Es handelt sich um die zweite Parallele und um eine Linie, welche vor einer weiterenLinie koordinatiert wurde
                                    _Winkelsegment_A = PNR_Koordinaten_dieses_Linienzugelementes(0)
                                    ' Second point of a Linie that a Linie follows: this element's
                                    ' first segment is intersected with the following element's
                                    ' first segment.
                                    _Winkelsegment_E = PNR_Koordinaten_dieses_Linienzugelementes(1)
                                    _ParallelenWinkelsegment_A = PNR_Koordinaten_des_nächsten_Linienzugelementes(0)
                                    _ParallelenWinkelsegment_E = PNR_Koordinaten_des_nächsten_Linienzugelementes(1)
                                Else
                                    'Normale Bestimmung (Weder erste noch letzte Parallele, andere Koordinatenart...)

                                    If _intKoordinate - 1 < 0 Then
                                        ' The segment ending at this point starts at the previous
                                        ' coordinate, or at coordinate 0 at the last coordinate of
                                        ' the preceding run. If that one has exactly the same X
                                        ' and Y as this point, the one before it is used. Example:
                                        ' a run ending (0,0),(10,0) and this point (10,0) give the
                                        ' segment (0,0)-(10,0). Exit For leaves only the
                                        ' coordinate loop, so the remaining points get no parallel
                                        ' point, but the element can still be returned.
                                        If PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count = 0 Then Exit For
                                        If PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 1).X = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate).X _
                                            AndAlso PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 1).Y = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate).Y Then
                                            If PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count < 2 Then Exit For
                                            _Winkelsegment_A = PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 2)
                                        Else
                                            _Winkelsegment_A = PNR_Koordinaten_des_vorgehenden_Linienzugelementes(PNR_Koordinaten_des_vorgehenden_Linienzugelementes.Count - 1)
                                        End If
                                    Else
                                        _Winkelsegment_A = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate - 1)
                                    End If

                                    _Winkelsegment_E = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate)


                                    ' Same rule for the far end, using the next coordinate or else
                                    ' the first of the following run, and skipping it when it
                                    ' coincides with this point. Example: this point (10,0) and a
                                    ' following run (10,0),(10,10) make the second line
                                    ' (10,0)-(10,10).
                                    If _intKoordinate + 1 >= PNR_Koordinaten_dieses_Linienzugelementes.Count Then
                                        If PNR_Koordinaten_des_nächsten_Linienzugelementes.Count = 0 Then Exit For
                                        If PNR_Koordinaten_des_nächsten_Linienzugelementes(0).X = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate).X _
                                            AndAlso PNR_Koordinaten_des_nächsten_Linienzugelementes(0).Y = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate).Y Then
                                            If PNR_Koordinaten_des_nächsten_Linienzugelementes.Count < 2 Then Exit For
                                            _ParallelenWinkelsegment_E = PNR_Koordinaten_des_nächsten_Linienzugelementes(1)
                                        Else
                                            _ParallelenWinkelsegment_E = PNR_Koordinaten_des_nächsten_Linienzugelementes(0)
                                        End If
                                    Else
                                        _ParallelenWinkelsegment_E = PNR_Koordinaten_dieses_Linienzugelementes(_intKoordinate + 1)
                                    End If

                                End If

                                ' In the generic case only the far end was chosen, so the second
                                ' line starts at this point.
                                If _ParallelenWinkelsegment_A Is Nothing Then _ParallelenWinkelsegment_A = _Winkelsegment_E
                                Dim _Geradenschnitt As New Formeln.Formeln.Geradenschnitt
                                _Geradenschnitt.PA1 = _Winkelsegment_A
                                _Geradenschnitt.PE1 = _Winkelsegment_E
                                _Geradenschnitt.PA2 = _ParallelenWinkelsegment_A
                                _Geradenschnitt.PE2 = _ParallelenWinkelsegment_E
                                ' Each line is shifted by the offset stored with its starting
                                ' coordinate, so at a vertex between elements with different
                                ' offsets each side uses its own.
                                _Geradenschnitt.a1 = _Winkelsegment_A.Parallelmaß
                                _Geradenschnitt.a2 = _ParallelenWinkelsegment_A.Parallelmaß
                                _Geradenschnitt.Init()

                                ' When Init reports anything but Normal, no intersection is
                                ' computed, and the point is instead offset from this point toward
                                ' the far end with this point's offset.
                                If _Geradenschnitt.InitStatus = Formeln.Formeln.Geradenschnitt.InitCodes.Normal Then
                                    _Geradenschnitt.Rechnen()
                                    ParallelPunkt.Y = _Geradenschnitt.Werte.Y
                                    ParallelPunkt.X = _Geradenschnitt.Werte.X
                                Else
                                    'Kleinpunktberechnung
                                    Linienerfassung_Parallelen_rechtwinklig_rechnen(_Winkelsegment_E, _ParallelenWinkelsegment_E, _Winkelsegment_E.Parallelmaß, 0.0, ParallelPunkt.Y, ParallelPunkt.X)
                                End If
                            End If
                        End If

                        ' Points with a NaN coordinate are dropped, so Parallelpunkte can be
                        ' shorter than PNRKoordinaten. The index-based reads of Parallelpunkte(1)
                        ' and (2) made by later elements depend on that count.
                        If Not Double.IsNaN(ParallelPunkt.X) AndAlso Not Double.IsNaN(ParallelPunkt.Y) Then Aktuelles_LinienObjekt.Parallelpunkte.Add(ParallelPunkt)

                    Next

                    'Punktzahl prüfen
                    Select Case Aktuelles_LinienObjekt.Objekttyp
                        ' Minimum point-number counts: 2 for Linie, 3 for Bogen, 4 for Spline and
                        ' Tangentenschnitt, while other types pass without a check. The check
                        ' counts PNR, not coordinates, and runs after the calculation, so a
                        ' rejected element keeps its Parallelpunkte and can still act as a
                        ' neighbour for later elements.
                        Case eObjektTyp.Linie
                            If Aktuelles_LinienObjekt.PNR.Count < 2 Then Continue For
                        Case eObjektTyp.Bogen
                            If Aktuelles_LinienObjekt.PNR.Count < 3 Then Continue For
                        Case eObjektTyp.Spline, eObjektTyp.Tangentenschnitt
                            If Aktuelles_LinienObjekt.PNR.Count < 4 Then Continue For
                    End Select

                    Parallelen.Add(Aktuelles_LinienObjekt)
                End If
            Catch ex As Exception
                ' The exception goes to Funktionen.Fehler_Log_Datei_schreiben only when no
                ' debugger is attached. Either way the element is not returned, and the loop goes
                ' on with Index already advanced.
                If Not Debugger.IsAttached Then
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Auswertung einer Parallele (Linienerfassung)", False)
                End If
            End Try
        Next
        Return Parallelen
    End Function

    ''' <summary>
    ''' Wraps Kleinpunktberechnung: PA and PE set the reference line, ParallelmaßY and ParallelmaßX
    ''' go in as its Y and X, and the result comes back through the ByRef Y and X. Init is called
    ''' after the points are set and before the two values.
    ''' </summary>
    Private Shared Sub Linienerfassung_Parallelen_rechtwinklig_rechnen(ByVal PA As Formeln.Ortho, ByVal PE As Formeln.Ortho, ByVal ParallelmaßY As Double, ByVal ParallelmaßX As Double, ByRef Y As Double, ByRef X As Double)
        Dim _Kleinpunktberechnung As New Formeln.Formeln.Kleinpunktberechnung()
        _Kleinpunktberechnung.PA = PA
        _Kleinpunktberechnung.PE = PE
        _Kleinpunktberechnung.Init()
        _Kleinpunktberechnung.Y = ParallelmaßY
        _Kleinpunktberechnung.X = ParallelmaßX
        _Kleinpunktberechnung.Rechnen()
        Y = _Kleinpunktberechnung.m_Werte.Y
        X = _Kleinpunktberechnung.m_Werte.X
    End Sub

    ''' <summary>
    ''' Removes arcs whose radius is smaller than their offset, for example radius 1.5 with offset
    ''' 2. The offset is compared on the side it shrinks the arc (sign turned for a right-hand arc). Runs
    ''' backwards so RemoveAt does not shift entries still to visit. Arcs with fewer than three
    ''' coordinates are skipped here.
    ''' </summary>
    Private Shared Sub Linienerfassung_Parallelen_prüfe_Bogenradien(ByRef Linienobjekte As List(Of LinienObjekt))
        'Überprüfen, ob die Parallelmaße kleiner als die Radien sind
        For intI As Integer = Linienobjekte.Count - 1 To 0 Step -1
            ' Only arcs with a non-zero offset and three coordinates are tested. When the sign
            ' turn makes the offset negative, it never exceeds a non-negative radius. RemoveAt
            ' changes the caller's list itself.
            If Linienobjekte(intI).Objekttyp = eObjektTyp.Bogen AndAlso Linienobjekte(intI).Parallelmaß <> 0 AndAlso Linienobjekte(intI).PNRKoordinaten.Count >= 3 Then
                Dim _PNRO1 As Formeln.Ortho = Linienobjekte(intI).PNRKoordinaten(0)
                Dim _PNRO2 As Formeln.Ortho = Linienobjekte(intI).PNRKoordinaten(1)
                Dim _PNRO3 As Formeln.Ortho = Linienobjekte(intI).PNRKoordinaten(2)
                Dim _Kreis3Punkte As New Formeln.Formeln.KreisAus3Punkten
                _Kreis3Punkte.P1 = _PNRO1
                _Kreis3Punkte.P2 = _PNRO2
                _Kreis3Punkte.P3 = _PNRO3
                _Kreis3Punkte.Rechnen()
                If _Kreis3Punkte.Radius < If(_Kreis3Punkte.Bogenrichtung = Formeln.Formeln.KreisAus3Punkten.DrehwinkelEnum.Rechts, Linienobjekte(intI).Parallelmaß * -1.0, Linienobjekte(intI).Parallelmaß) Then Linienobjekte.RemoveAt(intI)
            End If
        Next
    End Sub
End Class

    ''' <summary>
    ''' A coordinate copy tagged with the offset of the element it came from, so coordinates
    ''' gathered from several elements of one polyline each keep their own offset. As a
    ''' Formeln.Ortho it goes straight into the Formeln calculations.
    ''' </summary>
    Private Class Ortho_mit_Parallelmaß
        Inherits Formeln.Ortho


        Public Parallelmaß As Double = 0.0

        Public Sub New(ByVal Y As Double, ByVal X As Double, ByVal Z As Double, ByVal Parallelmaß As Double)
            Me.Y = Y
            Me.X = X
            Me.Z = Z
            Me.Parallelmaß = Parallelmaß
        End Sub
        Public Sub New(ByVal o As Formeln.Ortho, ByVal Parallelmaß As Double)
            Me.Y = o.Y
            Me.X = o.X
            Me.Z = o.Z
            Me.Parallelmaß = Parallelmaß
        End Sub

    End Class

    ''' <summary>
    ''' Linie is 0, which is also what Nothing becomes for an Objekttyp argument. Only Bogen gets
    ''' its own geometry in Parallelen_zu_Linienobjekten, and Rechteck, Kreis and Baum skip its
    ''' point-count check.
    ''' </summary>
    Public Enum eObjektTyp As Integer
        Linie = 0
        Bogen = 1
        Spline = 2
        Tangentenschnitt = 3
        Rechteck = 4
        Kreis = 5
        Baum = 6
    End Enum
End Class
