' Holds the line attributes captured for one surveyed point (line function, arc function, line
' type, connection point numbers and parallel offset), writes lists of them to compact XML and
' reads them back, and turns an ordered list of raw point records into line and spline objects.
' Linien_aus_Rohdaten makes two passes over the same list. The first pass finds arc runs, emits
' splines and marks the records it used through their verarbeitet flag. The second pass emits
' closing lines, straight segments and connection lines and skips the marked records, so the two
' passes must run in that order. Both passes rely on the list order, with BerechnungID and
' Linienart grouping records into runs, and the XML serializer, settings, namespaces and code
' lists are shared statics created on first use.
Imports OpenNETCF


''' <summary>
''' Each instance holds the line attributes of one point, and all fields are public and serialized
''' under short element names; changing an element name stops previously written XML from filling
''' that field.
''' </summary>
Public NotInheritable Class Linienerfassung

    ''' <summary>
    ''' Role of the point within its line run: ohne (0) marks a point that belongs to no line and is
    ''' stepped over by most checks in Linien_aus_Rohdaten, while Linienschluss closes the run back
    ''' to its first Linienpunkt.
    ''' </summary>
    Public Enum eLinienfunktion
        ohne = 0
        Linienpunkt = 1
        Linienende = 2
        Linienschluss = 3
    End Enum
    ''' <summary>
    ''' Marks where an arc starts or ends; points between a Bogenanfang and a Bogenende carry ohne
    ''' here and are still Linienpunkt.
    ''' </summary>
    Public Enum eBogenfunktion
        ohne = 0
        Bogenanfang = 1
        Bogenende = 2
    End Enum


    ''' <summary>
    ''' A deserialized object keeps these field defaults when its XML lacks the matching element.
    ''' </summary>
    <Xml.Serialization.XmlElement("LFkt")> _
   Public Linienfunktion As eLinienfunktion = eLinienfunktion.ohne
    <Xml.Serialization.XmlElement("BFkt")> _
    Public Bogenfunktion As eBogenfunktion = eBogenfunktion.ohne
    <Xml.Serialization.XmlElement("Art")> _
   Public Linienart As String = String.Empty
    <Xml.Serialization.XmlElement("PAn")> _
    Public PNR_Anschluss As String = String.Empty
    <Xml.Serialization.XmlElement("PAb")> _
    Public PNR_Abschluss As String = String.Empty
    ''' <summary>
    ''' Parallelmaß only takes effect while Parallele is True, see Parallelmaß_für_Auswertung.
    ''' </summary>
    <Xml.Serialization.XmlElement("Par")> _
    Public Parallele As Boolean = False
    <Xml.Serialization.XmlElement("ParD")> _
    Public Parallelmaß As Double = 0

    ''' <summary>
    ''' Copies all seven public fields into a new instance, and because they are strings, enums, a
    ''' Boolean and a Double, the copy shares no mutable state with the source; any field added to
    ''' the class must also be copied here.
    ''' </summary>
    Public Function Clone() As Linienerfassung
        Clone = New Linienerfassung
        Clone.Bogenfunktion = Bogenfunktion
        Clone.Linienart = Linienart
        Clone.Linienfunktion = Linienfunktion
        Clone.Parallele = Parallele
        Clone.Parallelmaß = Parallelmaß
        Clone.PNR_Abschluss = PNR_Abschluss
        Clone.PNR_Anschluss = PNR_Anschluss
    End Function

    ''' <summary>
    ''' Maps a line function to its two-letter code, and ohne or any value outside the enum gives an
    ''' empty string.
    ''' </summary>
    Public Shared Function Linienfunktion_to_String(ByVal LF As eLinienfunktion) As String
        Select Case LF
            Case eLinienfunktion.Linienpunkt : Return "LP"
            Case eLinienfunktion.Linienende : Return "LE"
            Case eLinienfunktion.Linienschluss : Return "LS"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Maps an arc function to its two-letter code, and ohne or any undefined value gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function Bogenfunktion_to_String(ByVal BF As eBogenfunktion) As String
        Select Case BF
            Case eBogenfunktion.Bogenanfang : Return "BA"
            Case eBogenfunktion.Bogenende : Return "BE"
            Case Else : Return String.Empty
        End Select
    End Function
    ''' <summary>
    ''' Cache for Linienfunktionen_StringListe, where Nothing means it has not been built yet.
    ''' </summary>
    Private Shared _Linienfunktionen_StringListe As List(Of String) = Nothing
    ''' <summary>
    ''' Builds one code per enum value in the order Enum2.GetValues returns them, so ohne adds an
    ''' empty-string entry; every later call returns this same List instance, so any change a caller
    ''' makes is seen by all callers.
    ''' </summary>
    Public Shared Function Linienfunktionen_StringListe() As List(Of String)
        If _Linienfunktionen_StringListe Is Nothing Then
            _Linienfunktionen_StringListe = New List(Of String)
            ' Enum2 from the imported OpenNETCF namespace supplies the enum values.
            For Each EnumItem In Enum2.GetValues(GetType(eLinienfunktion))
                _Linienfunktionen_StringListe.Add(Linienfunktion_to_String(EnumItem))
            Next
        End If
        Return _Linienfunktionen_StringListe
    End Function

    Private Shared _Bogenfunktionen_StringListe As List(Of String) = Nothing
    ''' <summary>
    ''' Same caching pattern as Linienfunktionen_StringListe, built from the arc codes, with ohne
    ''' adding an empty-string entry.
    ''' </summary>
    Public Shared Function Bogenfunktionen_StringListe() As List(Of String)
        If _Bogenfunktionen_StringListe Is Nothing Then
            _Bogenfunktionen_StringListe = New List(Of String)
            For Each EnumItem In Enum2.GetValues(GetType(eBogenfunktion))
                _Bogenfunktionen_StringListe.Add(Bogenfunktion_to_String(EnumItem))
            Next
        End If
        Return _Bogenfunktionen_StringListe
    End Function

    ''' <summary>
    ''' Returns 0 whenever Parallele is off, even if a Parallelmaß is stored; Linien_aus_Rohdaten
    ''' reads offsets only through this method and takes them from the first point of a run.
    ''' </summary>
    Public Function Parallelmaß_für_Auswertung() As Double
        If Parallele = True Then Return Parallelmaß Else Return 0
    End Function


    ''' <summary>
    ''' Converts the ordered raw point records of a survey into line and spline objects for
    ''' evaluation.
    ''' </summary>
    Public Class Auswertung

        ''' <summary>
        ''' One raw point: BerechnungID groups records into runs, PNR is the point number handed to
        ''' the line objects, and pass 1 sets verarbeitet once a record is used in a spline so that
        ''' pass 2 starts no straight segment from it.
        ''' </summary>
        Public Class Rohdatensatz
            Public BerechnungID As Integer = 0
            Public PNR As String = String.Empty
            Public Liniendaten As Linienerfassung = Nothing
            Public verarbeitet As Boolean = False
        End Class

        ''' <summary>
        ''' Every record needs Liniendaten set, because both passes read it without a Nothing check;
        ''' any exception is caught and reported, and the objects made up to that point are still
        ''' sorted and returned.
        ''' </summary>
        Public Shared Function Linien_aus_Rohdaten(ByVal Linienerfassungen As System.Collections.Generic.List(Of Rohdatensatz)) As List(Of Linienerfassung_Basis.LinienObjekt)
            Linien_aus_Rohdaten = New List(Of Linienerfassung_Basis.LinienObjekt)
            Dim lParallelmaß As Double
            Try
                ' Pass 1 must complete over the whole list before pass 2 begins, because pass 2
                ' reads verarbeitet flags that pass 1 also sets on records after the current one.
                For Durchgang As Integer = 1 To 2
                    For InsI As Integer = 0 To Linienerfassungen.Count - 1
                        With Linienerfassungen(InsI)
                            If Durchgang = 1 Then
                                '*********************************************************************
                                'innerhalb dieser Durchgangs sollen nur bogenförmige Linienzüge erkannt
                                'uns als Polylinie oder Spline in den Auswertelisten erkannt werden.
                                'Dazu gehören linienhafte Strukturen, Node und Kontrollelemente
                                '*********************************************************************
                                If .verarbeitet Then Continue For 'der Datensatz ist schon verarbeitet
                                ' Only a Linienpunkt can start an arc, so Linienende,
                                ' Linienschluss and ohne records wait for pass 2.
                                If Linienerfassungen(InsI).Liniendaten.Linienfunktion <> eLinienfunktion.Linienpunkt Then Continue For

                                Select Case .Liniendaten.Bogenfunktion

                                    ' A plain point followed directly by Bogenanfang, Bogenende
                                    ' and another plain point forms a two-point arc with one
                                    ' neighbour on each side: records 5 to 8 give a spline through
                                    ' their four points. The pattern is checked by position only,
                                    ' without comparing BerechnungID or Linienart.
                                    Case eBogenfunktion.ohne
                                        ' InsI < Count - 3 keeps InsI + 3 a valid index.
                                        If InsI < Linienerfassungen.Count - 3 Then 'geprüft werden müssen drei weitere Rohdatensätze
                                            If Linienerfassungen(InsI + 1).Liniendaten.Bogenfunktion = eBogenfunktion.Bogenanfang AndAlso _
                                                Linienerfassungen(InsI + 1).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                                Linienerfassungen(InsI + 2).Liniendaten.Bogenfunktion = eBogenfunktion.Bogenende AndAlso _
                                                Linienerfassungen(InsI + 2).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                                Linienerfassungen(InsI + 3).Liniendaten.Bogenfunktion = eBogenfunktion.ohne AndAlso _
                                                Linienerfassungen(InsI + 3).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt Then
                                                'einen Zweipunkt-Spline aus vier Elementen gefunden

                                                For I As Integer = InsI To InsI + 3 : Linienerfassungen(I).verarbeitet = True : Next

                                                ' The offset comes from the first Linienpunkt of the
                                                ' run that contains this record.
                                                lParallelmaß = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                                ' The sort index is the list position InsI, so
                                                ' objects with equal LinienartMitNummer sort in
                                                ' capture order.
                                                Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                    Linienerfassung_Basis.eObjektTyp.Spline, _
                                                     .Liniendaten.Linienart, _
                                                     .BerechnungID, _
                                                     lParallelmaß, _
                                                     InsI, _
                                                     False, _
                                                     0, _
                                                     True, _
                                                     .PNR, _
                                                     Linienerfassungen(InsI + 1).PNR, _
                                                     Linienerfassungen(InsI + 2).PNR, _
                                                     Linienerfassungen(InsI + 3).PNR))
                                            End If
                                        End If
                                    ' Three shapes are tried in order at a Bogenanfang: a spline
                                    ' through two or more intermediate arc points up to the
                                    ' Bogenende, then a three-point arc that may chain into
                                    ' following arcs, then a two-point arc whose Bogenende follows
                                    ' directly.
                                    Case eBogenfunktion.Bogenanfang
                                        'prüfen, ob bis zum Bogenende mehr bogenförmige Elemente existieren
                                        'die Prüfung soll mindestens vier Punkte vorsehen, damit sie als Spline erkannt wird
                                        If InsI < Linienerfassungen.Count - 3 Then 'prüfen, ob Bogenende im Datenbestand
                                            ' The value -1 means the scan stopped before reaching
                                            ' a Bogenende.
                                            Dim IndexBogenende As Integer = -1
                                            Dim AnzahlBogenpunkte As Integer = 0
                                            ' The scan stops at another BerechnungID, a new
                                            ' Bogenanfang, the Bogenende, or after counting a
                                            ' point that is not a Linienpunkt; records of another
                                            ' Linienart or with function ohne are stepped over, so
                                            ' interleaved lines do not break the run.
                                            For I As Integer = InsI + 1 To Linienerfassungen.Count - 1
                                                With Linienerfassungen(I)
                                                    If .Liniendaten.Linienfunktion = eLinienfunktion.ohne Then Continue For
                                                    If Linienerfassungen(I).Liniendaten.Linienart <> Linienerfassungen(InsI).Liniendaten.Linienart Then Continue For
                                                    If .BerechnungID <> Linienerfassungen(InsI).BerechnungID Then Exit For 'anderer Linienzug
                                                    Select Case .Liniendaten.Bogenfunktion
                                                        Case eBogenfunktion.Bogenende : IndexBogenende = I : Exit For
                                                        Case eBogenfunktion.Bogenanfang : Exit For 'nächster Bogenanfang
                                                        Case eBogenfunktion.ohne : AnzahlBogenpunkte += 1
                                                    End Select
                                                    ' Only the ohne arc case reaches this test, since
                                                    ' the other two cases have already left the loop.
                                                    If Linienerfassungen(I).Liniendaten.Linienfunktion <> eLinienfunktion.Linienpunkt Then Exit For
                                                End With
                                            Next
                                            ' With a Bogenanfang at 10, plain arc points at 11 and
                                            ' 12 and a Bogenende at 13, IndexBogenende is 13 =
                                            ' InsI + 3 and the count is 2, so one spline runs
                                            ' through 10 to 13. With a single intermediate point
                                            ' the count is 1 and the three-point check below takes
                                            ' over.
                                            If IndexBogenende >= InsI + 3 AndAlso AnzahlBogenpunkte >= 2 Then 'Polylinie als Spline vorhanden
                                                ' The VB upper bound IndexBogenende - InsI gives one
                                                ' slot for each index from InsI to IndexBogenende
                                                ' inclusive.
                                                Dim BasispunkteNummern(IndexBogenende - InsI) As String
                                                Dim BasispunkteCount As Integer = 0
                                                ' Gathers the point numbers in list order, using the
                                                ' same skip rules as the scan above.
                                                For I As Integer = InsI To IndexBogenende
                                                    If Linienerfassungen(I).Liniendaten.Linienfunktion = eLinienfunktion.ohne Then Continue For
                                                    If Linienerfassungen(I).Liniendaten.Linienart <> Linienerfassungen(InsI).Liniendaten.Linienart Then Continue For
                                                    ' If the Bogenende is a Linienpunkt, leaving it
                                                    ' unmarked lets pass 2 start a straight segment from
                                                    ' it to the next point of the run.
                                                    If I <> IndexBogenende Then Linienerfassungen(I).verarbeitet = True
                                                    BasispunkteNummern(BasispunkteCount) = Linienerfassungen(I).PNR
                                                    BasispunkteCount += 1
                                                Next
                                                lParallelmaß = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                                Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                    Linienerfassung_Basis.eObjektTyp.Spline, _
                                                     .Liniendaten.Linienart, _
                                                     .BerechnungID, _
                                                     lParallelmaß, _
                                                     InsI, _
                                                     (Linienerfassungen(IndexBogenende).Liniendaten.Linienfunktion <> Linienerfassung.eLinienfunktion.Linienpunkt), _
                                                     0, _
                                                     True, _
                                                     BasispunkteNummern))
                                                ' Skips the three-point and two-point checks for
                                                ' this Bogenanfang.
                                                Continue For
                                            End If
                                        End If

                                        'prüfen, ob es mindestens zwei rohdatensätze bis zum nächsten Bogenenfang sind
                                        If InsI < Linienerfassungen.Count - 2 Then 'prüfen, ob Bogenende im Datenbestand
                                            ' IndexBogenmitte is the Bogenanfang itself, and
                                            ' IndexBogenanfang is overwritten at each plain arc
                                            ' point met, so it holds the last one before the scan
                                            ' stops.
                                            Dim IndexBogenmitte As Integer = InsI
                                            Dim IndexBogenanfang As Integer = -1
                                            Dim IndexBogenende As Integer = -1
                                            For I As Integer = IndexBogenmitte + 1 To Linienerfassungen.Count - 1
                                                With Linienerfassungen(I)
                                                    If .Liniendaten.Linienfunktion = eLinienfunktion.ohne Then Continue For
                                                    If Linienerfassungen(I).Liniendaten.Linienart <> Linienerfassungen(InsI).Liniendaten.Linienart Then Continue For
                                                    If .BerechnungID <> Linienerfassungen(InsI).BerechnungID Then Exit For 'anderer Linienzug
                                                    Select Case .Liniendaten.Bogenfunktion
                                                        Case eBogenfunktion.Bogenanfang : Exit For 'nächster Bogenanfang
                                                        Case eBogenfunktion.Bogenende : IndexBogenende = I : Exit For
                                                        Case eBogenfunktion.ohne : IndexBogenanfang = I
                                                    End Select
                                                    If Linienerfassungen(I).Liniendaten.Linienfunktion <> eLinienfunktion.Linienpunkt Then Exit For
                                                End With
                                            Next
                                            ' The > 0 tests also reject the starting value -1. For
                                            ' example, a Bogenanfang at 10, a plain point at 11
                                            ' and a Bogenende at 12 give a spline through 10, 11
                                            ' and 12.
                                            If IndexBogenanfang > 0 AndAlso IndexBogenende > 0 AndAlso IndexBogenende > IndexBogenanfang Then 'Linie als Dreipunkt-Spline vorhanden
                                                ' The Bogenende stays unmarked because it may start
                                                ' the next chained arc here or a straight segment in
                                                ' pass 2.
                                                Linienerfassungen(IndexBogenmitte).verarbeitet = True
                                                Linienerfassungen(IndexBogenanfang).verarbeitet = True

                                                lParallelmaß = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                                Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                    Linienerfassung_Basis.eObjektTyp.Spline, _
                                                     .Liniendaten.Linienart, _
                                                     .BerechnungID, _
                                                     lParallelmaß, _
                                                     InsI, _
                                                     (Linienerfassungen(IndexBogenende).Liniendaten.Linienfunktion <> Linienerfassung.eLinienfunktion.Linienpunkt), _
                                                     0, _
                                                     True, _
                                                     .PNR, _
                                                     Linienerfassungen(IndexBogenanfang).PNR, _
                                                     Linienerfassungen(IndexBogenende).PNR))

                                                ' Chaining continues only while the last Bogenende
                                                ' is itself a Linienpunkt, so a Bogenende carrying
                                                ' Linienende or Linienschluss ends the run of arcs.
                                                Dim IstLetzterBogen As Boolean = (Linienerfassungen(IndexBogenende).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt)
                                                Dim InsII As Integer = IndexBogenende
                                                Do While IstLetzterBogen
                                                    IstLetzterBogen = False
                                                    ' Only the next two positions are checked, for the
                                                    ' pattern Bogenende, plain Linienpunkt, Bogenende.
                                                    ' After the arc ending at 12, records 13 (plain) and
                                                    ' 14 (Bogenende) give a spline through 12, 13 and
                                                    ' 14, and the loop moves on to 14; any other pattern
                                                    ' leaves IstLetzterBogen False and ends the loop.
                                                    If InsII < Linienerfassungen.Count - 2 Then
                                                        If Linienerfassungen(InsII).Liniendaten.Bogenfunktion = eBogenfunktion.Bogenende AndAlso _
                                                            Linienerfassungen(InsII).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                                            Linienerfassungen(InsII + 1).Liniendaten.Bogenfunktion = eBogenfunktion.ohne AndAlso _
                                                            Linienerfassungen(InsII + 1).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                                            Linienerfassungen(InsII + 2).Liniendaten.Bogenfunktion = eBogenfunktion.Bogenende AndAlso _
                                                            Linienerfassungen(InsII + 2).Liniendaten.Linienfunktion <> eLinienfunktion.ohne Then

                                                            For I As Integer = InsII To InsII + 1 : Linienerfassungen(I).verarbeitet = True : Next
                                                            ' Chained arcs reuse the offset found for the first
                                                            ' arc and take InsII as their sort index.
                                                            Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                                Linienerfassung_Basis.eObjektTyp.Spline, _
                                                                 .Liniendaten.Linienart, _
                                                                 .BerechnungID, _
                                                                 lParallelmaß, _
                                                                 InsII, _
                                                                 (Linienerfassungen(InsII + 2).Liniendaten.Linienfunktion <> Linienerfassung.eLinienfunktion.Linienpunkt), _
                                                                 0, _
                                                                 True, _
                                                                 Linienerfassungen(InsII).PNR, _
                                                                 Linienerfassungen(InsII + 1).PNR, _
                                                                 Linienerfassungen(InsII + 2).PNR))

                                                            IstLetzterBogen = (Linienerfassungen(InsII + 2).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt)
                                                            ' InsII moves to the Bogenende just used, which may
                                                            ' start the next arc.
                                                            InsII += 2
                                                        End If
                                                    End If
                                                Loop
                                            ElseIf IndexBogenende = IndexBogenmitte + 1 AndAlso InsI > 0 Then 'Linie als Zweipunkt-Spline gefunden
                                                    ' This branch runs when the Bogenende directly
                                                    ' follows the Bogenanfang. InsI > 0 keeps InsI - 1
                                                    ' valid, and the guard InsI < Count - 2 keeps
                                                    ' IndexBogenende + 1 = InsI + 2 valid, so the spline
                                                    ' runs through the point before the arc, both arc
                                                    ' points and the point after.
                                                    For I As Integer = IndexBogenmitte To IndexBogenende : Linienerfassungen(I).verarbeitet = True : Next
                                                    lParallelmaß = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                                    Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                        Linienerfassung_Basis.eObjektTyp.Spline, _
                                                         .Liniendaten.Linienart, _
                                                         .BerechnungID, _
                                                         lParallelmaß, _
                                                         InsI, _
                                                        False, _
                                                        0, _
                                                        True, _
                                                        Linienerfassungen(IndexBogenmitte - 1).PNR, _
                                                        Linienerfassungen(IndexBogenmitte).PNR, _
                                                        Linienerfassungen(IndexBogenende).PNR, _
                                                        Linienerfassungen(IndexBogenende + 1).PNR))
                                            End If
                                        End If
                                End Select
                            ElseIf Durchgang = 2 Then 'hier werden Linien, Kontrollpunkte, Nodes usw. in die Auswertedateien erstellt
                                ' A Linienschluss closes the run back to its first point, and the
                                ' shape used depends on whether an arc begins at or just before
                                ' the closing point.
                                If .Liniendaten.Linienfunktion = eLinienfunktion.Linienschluss Then
                                    ' Index 0 has no earlier record to close to.
                                    If InsI = 0 Then Continue For
                                    'ist die Linie schon erstellt worden?
                                    Dim IndexLinienanfang As Integer = Index_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                    ' Getting InsI back means no earlier Linienpunkt of the same
                                    ' run and Linienart exists, so there is nothing to close.
                                    If IndexLinienanfang = InsI Then Continue For
                                    'ist ein Bogenschluss unmittelbar vor dem Linienschluss?
                                    Dim NeueLinie As Boolean = True
                                    ' Gives the same offset Parallelmaß_vom_Linienanfang_ermitteln
                                    ' would return, read straight from the start index found
                                    ' above.
                                    lParallelmaß = Linienerfassungen(IndexLinienanfang).Liniendaten.Parallelmaß_für_Auswertung
                                    Select Case .Liniendaten.Bogenfunktion
                                        ' Fall 3 applies when the closing point itself starts an
                                        ' arc into the first point, and InsI - 1 must lie beyond
                                        ' IndexLinienanfang + 1. With start 20 and Linienschluss
                                        ' 25, 24 > 21 holds and the spline runs through 24, 25, 20
                                        ' and 21.
                                        Case eBogenfunktion.Bogenanfang
                                            'Fall 3: Bogenanfang vor Linienschluss
                                            If InsI - 1 > IndexLinienanfang + 1 Then 'eine Linie mit fünf Punkten und einem Zweipunktbogen
                                                    Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                    Linienerfassung_Basis.eObjektTyp.Spline, _
                                                     .Liniendaten.Linienart, _
                                                     .BerechnungID, _
                                                     lParallelmaß, _
                                                     InsI, _
                                                    False, _
                                                    0, _
                                                    True, _
                                                    Linienerfassungen(InsI - 1).PNR, _
                                                    Linienerfassungen(InsI).PNR, _
                                                    Linienerfassungen(IndexLinienanfang).PNR, _
                                                    Linienerfassungen(IndexLinienanfang + 1).PNR))
                                                ' Keeps Fall 2 and Fall 1 from adding a second
                                                ' object for this closing point.
                                                NeueLinie = False
                                            End If
                                    End Select
                                    ' Fall 2 also runs when a Linienschluss with Bogenanfang is on
                                    ' a run too short for Fall 3. The record before the closing
                                    ' point starts the arc, which runs through that record, the
                                    ' closing point and the start point.
                                    If NeueLinie AndAlso _
                                        Linienerfassungen(InsI - 1).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                        Linienerfassungen(InsI - 1).Liniendaten.Bogenfunktion = eBogenfunktion.Bogenanfang Then
                                        'Fall 2: Bogenanfang unmittelbar vor dem Linienschluss
                                        Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                            Linienerfassung_Basis.eObjektTyp.Spline, _
                                             .Liniendaten.Linienart, _
                                             .BerechnungID, _
                                             lParallelmaß, _
                                             InsI, _
                                             True, _
                                             0, _
                                             True, _
                                             Linienerfassungen(InsI - 1).PNR, _
                                             .PNR, _
                                             Linienerfassungen(IndexLinienanfang).PNR))
                                        NeueLinie = False
                                    End If
                                    ' Fall 1 draws a straight closing segment from the
                                    ' Linienschluss point back to the start point.
                                    If NeueLinie Then
                                        'Fall 1: nur Linienschluss
                                        Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                            Linienerfassung_Basis.eObjektTyp.Linie, _
                                             .Liniendaten.Linienart, _
                                             .BerechnungID, _
                                             lParallelmaß, _
                                             InsI, _
                                             True, _
                                             0, _
                                             True, _
                                             Linienerfassungen(InsI).PNR, _
                                             Linienerfassungen(IndexLinienanfang).PNR))
                                    End If
                                ' Draws a straight segment from each unmarked Linienpunkt to the
                                ' next record of the same Linienart within its BerechnungID;
                                ' records marked in pass 1 are skipped here, and the last record
                                ' has no successor.
                                ElseIf .Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt AndAlso _
                                    Not .verarbeitet AndAlso _
                                    InsI <> Linienerfassungen.Count - 1 Then
                                    'einzelnstehende Polylinie
                                    For II As Integer = InsI + 1 To Linienerfassungen.Count - 1
                                        ' The first record with another BerechnungID ends the
                                        ' search without adding a segment.
                                        If Linienerfassungen(II).BerechnungID <> .BerechnungID Then Exit For
                                        If Linienerfassungen(II).Liniendaten.Linienart = .Liniendaten.Linienart Then
                                            ' A Bogenanfang whose next point is the Linienschluss
                                            ' is left to the Fall 2 or Fall 3 handling of that
                                            ' Linienschluss.
                                            If .Liniendaten.Bogenfunktion = eBogenfunktion.Bogenanfang AndAlso Linienerfassungen(II).Liniendaten.Linienfunktion = eLinienfunktion.Linienschluss Then Exit For
                                            lParallelmaß = Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen, InsI)
                                            ' The sixth argument is True when the target record is
                                            ' not a Linienpunkt.
                                            Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                                      Linienerfassung_Basis.eObjektTyp.Linie, _
                                                       .Liniendaten.Linienart, _
                                                       .BerechnungID, _
                                                       lParallelmaß, _
                                                       InsI, _
                                                       Not (Linienerfassungen(II).Liniendaten.Linienfunktion = eLinienfunktion.Linienpunkt), _
                                                       0, _
                                                       True, _
                                                       .PNR, _
                                                       Linienerfassungen(II).PNR))
                                            ' Only the nearest matching record is joined.
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' This check runs for every record in pass 2, whatever its line
                                ' function or verarbeitet flag. Each connection point adds a line
                                ' with offset 0 and sort index Integer.MaxValue, so these lines
                                ' sort after all other objects with the same LinienartMitNummer.
                                If .Liniendaten.PNR_Anschluss <> String.Empty Then
                                    'eine horizontalen Geraden-Linie erzeugen
                                    Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                       Linienerfassung_Basis.eObjektTyp.Linie, _
                                        .Liniendaten.Linienart, _
                                        .BerechnungID, _
                                        0, _
                                        Integer.MaxValue, _
                                        False, _
                                        0, _
                                        True, _
                                        .PNR, _
                                        .Liniendaten.PNR_Anschluss))
                                End If
                                ' Works like the PNR_Anschluss case, so a record with both fields
                                ' set adds two lines.
                                If .Liniendaten.PNR_Abschluss <> String.Empty Then
                                    'eine horizontalen Geraden-Linie erzeugen
                                    Linien_aus_Rohdaten.Add(New Linienerfassung_Basis.LinienObjekt( _
                                       Linienerfassung_Basis.eObjektTyp.Linie, _
                                        .Liniendaten.Linienart, _
                                        .BerechnungID, _
                                        0, _
                                        Integer.MaxValue, _
                                        False, _
                                        0, _
                                        True, _
                                        .PNR, _
                                        .Liniendaten.PNR_Abschluss))
                                End If
                            End If
                        End With
                    Next
                Next

            Catch ex As Exception
                ' Objects added before the exception are kept and are still sorted below.
                Fehlerdialog(ex, "Fehler bei der Initialisierung der Linien (Topographie-Modus)")
            End Try
            '********************************************************************
            'jetzt alle Linien sortieren
            Linien_aus_Rohdaten.Sort(New LinienSorter)
            ' The result is ordered by LinienartMitNummer and then by capture position, see
            ' LinienSorter.
            Return Linien_aus_Rohdaten
        End Function

        ''' <summary>
        ''' Returns the offset of the first Linienpunkt in the run that contains aktueller_Index,
        ''' respecting that record's Parallele flag.
        ''' </summary>
        Private Shared Function Parallelmaß_vom_Linienanfang_ermitteln(Linienerfassungen As List(Of Rohdatensatz), ByVal aktueller_Index As Integer) As Double
            Return Linienerfassungen(Index_vom_Linienanfang_ermitteln(Linienerfassungen, aktueller_Index)).Liniendaten.Parallelmaß_für_Auswertung
        End Function

        ''' <summary>
        ''' Walks back from aktueller_Index - 1 while BerechnungID stays the same. Among records of
        ''' the same Linienart, each Linienpunkt becomes the candidate, and a Linienschluss or
        ''' Linienende ends the search as the end of an earlier run. With 3 Linienende, 4 and 5
        ''' Linienpunkt and 6 Linienschluss, index 6 gives 4; when no earlier Linienpunkt exists,
        ''' aktueller_Index itself comes back, which callers read as no start.
        ''' </summary>
        Private Shared Function Index_vom_Linienanfang_ermitteln(Linienerfassungen As List(Of Rohdatensatz), ByVal aktueller_Index As Integer) As Integer
            Index_vom_Linienanfang_ermitteln = aktueller_Index
            If aktueller_Index > 0 Then
                For i As Integer = aktueller_Index - 1 To 0 Step -1
                    With Linienerfassungen(i)
                        If .BerechnungID <> Linienerfassungen(aktueller_Index).BerechnungID Then Exit For 'anderer Linienzug
                        If .Liniendaten.Linienart = Linienerfassungen(aktueller_Index).Liniendaten.Linienart Then
                            ' Records of the same Linienart with function ohne neither move the
                            ' start nor stop the search.
                            Select Case .Liniendaten.Linienfunktion
                                Case eLinienfunktion.Linienpunkt : Index_vom_Linienanfang_ermitteln = i
                                Case eLinienfunktion.Linienschluss, eLinienfunktion.Linienende : Exit For
                            End Select
                        End If
                    End With
                Next
            End If
        End Function

        ''' <summary>
        ''' Orders line objects by LinienartMitNummer and, for equal values, by Sortierindex, which
        ''' Linien_aus_Rohdaten sets to the raw record index or to Integer.MaxValue for connection
        ''' lines.
        ''' </summary>
        Private Class LinienSorter
            Implements System.Collections.Generic.IComparer(Of Linienerfassung_Basis.LinienObjekt)

            Public Function Compare(ByVal x As GEO_mobile.Linienerfassung_Basis.LinienObjekt, ByVal y As GEO_mobile.Linienerfassung_Basis.LinienObjekt) As Integer Implements System.Collections.Generic.IComparer(Of GEO_mobile.Linienerfassung_Basis.LinienObjekt).Compare
                If x.LinienartMitNummer = y.LinienartMitNummer Then
                    Return x.Sortierindex.CompareTo(y.Sortierindex)
                Else
                    Return x.LinienartMitNummer.CompareTo(y.LinienartMitNummer)
                End If
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Created on first use and shared by ToXMLString and FromXMLString.
    ''' </summary>
    Private Shared _XMLSerializer As Xml.Serialization.XmlSerializer
    Private Shared _XMLSettings As Xml.XmlWriterSettings
    Private Shared _XMLNamespaces As System.Xml.Serialization.XmlSerializerNamespaces

    ''' <summary>
    ''' Built once for List(Of Linienerfassung), and the empty list exists only to supply that type.
    ''' </summary>
    Private Shared ReadOnly Property XMLSerializer() As Xml.Serialization.XmlSerializer
        Get
            If _XMLSerializer Is Nothing Then
                Dim ListeArtpointAlle As New List(Of Linienerfassung)
                _XMLSerializer = New Xml.Serialization.XmlSerializer(ListeArtpointAlle.GetType)
            End If
            Return _XMLSerializer
        End Get
    End Property

    ''' <summary>
    ''' The output carries no XML declaration, and ConformanceLevel.Auto lets the writer decide
    ''' between document and fragment rules.
    ''' </summary>
    Private Shared ReadOnly Property XMLSettings() As Xml.XmlWriterSettings
        Get
            If _XMLSettings Is Nothing Then
                _XMLSettings = New Xml.XmlWriterSettings
                _XMLSettings.OmitXmlDeclaration = True
                _XMLSettings.ConformanceLevel = System.Xml.ConformanceLevel.Auto
            End If
            Return _XMLSettings
        End Get
    End Property

    ''' <summary>
    ''' Mapping an empty prefix to the empty namespace keeps the serializer from adding the xsi and
    ''' xsd namespace declarations to the root element.
    ''' </summary>
    Private Shared ReadOnly Property XMLNamespaces() As Xml.Serialization.XmlSerializerNamespaces
        Get
            If _XMLNamespaces Is Nothing Then
                _XMLNamespaces = New Xml.Serialization.XmlSerializerNamespaces
                _XMLNamespaces.Add(String.Empty, String.Empty)
            End If
            Return _XMLNamespaces
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string for Nothing, for an empty list, or when serialization fails, and a
    ''' failure is also written to the error log.
    ''' </summary>
    Public Shared Function ToXMLString(ByVal Linienerfassungen As List(Of Linienerfassung)) As String
        ToXMLString = String.Empty
        If Not Linienerfassungen Is Nothing AndAlso Linienerfassungen.Count > 0 Then
            Try
                Using Writer As New System.IO.StringWriter
                    Using XmlWr As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(Writer, Linienerfassung.XMLSettings)
                        XMLSerializer.Serialize(XmlWr, Linienerfassungen, XMLNamespaces)
                        Return Writer.ToString
                    End Using
                End Using
            Catch ex As System.Exception
                Fehler_Log_Datei_schreiben(ex, "Fehler bei der XML-Serialisierung (Linienerfassungen)", False)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns an empty list for Nothing, for an empty string, or for XML that fails to
    ''' deserialize, and only the last case is logged; the element names in the XML must match the
    ''' XmlElement attributes on the fields.
    ''' </summary>
    Public Shared Function FromXMLString(ByVal Linienerfassungen As String) As List(Of Linienerfassung)
        FromXMLString = New List(Of Linienerfassung)
        If Not Linienerfassungen Is Nothing AndAlso Linienerfassungen <> String.Empty Then
            Try
                Using Reader As New IO.StringReader(Linienerfassungen)
                    ' Deserialize returns an Object, which is converted implicitly to List(Of
                    ' Linienerfassung).
                    Return XMLSerializer.Deserialize(Reader)
                End Using
            Catch ex As Exception
                Fehler_Log_Datei_schreiben(ex, "Fehler bei der XML-Deserialisierung (Linienerfassungen)", False)
            End Try
        End If
    End Function

End Class
