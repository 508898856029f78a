' Turns configuration data into drawing objects and keeps them in shared caches: colours for
' accuracy-level (GST) and origin (DES) codes, pens for line types, and the type of info shown by
' the point-number input field. Most members fill their caches on first use, from INI values and
' the G8L XML file, and answer later calls from dictionaries. Farbe_zu_GST and Farbe_zu_DES take
' the same path through Farbe_aus_INI_Wert and Nummernliste_anhand_Bereich.
' Linienart_für_Grafik_ermittle_PEN tries, in order, its pen cache, the lowercase G8L list, an
' "R;G;B" form and finally the INI default. A separate routine sets up an empty export dataset of
' projects and measurement stacks.
Imports System.Xml

Partial Public NotInheritable Class Funktionen

#Region "NorbeTia interface"
    ''' <summary>
    ''' Replaces the shared export dataset with a new, empty one, so every row from an earlier call
    ''' is dropped. The PROJEKTE table is the parent level and MESSSTAPEL is the child level.
    ''' </summary>
    Private Shared Sub Export_Projekt_Dataset_initialisieren()
        _Geo8_Export_TreeDataset = New DataSet

        With _Geo8_Export_TreeDataset
            .Tables.Add("PROJEKTE")
            .Tables("PROJEKTE").Columns.Add("GEWAEHLT", GetType(Boolean))
            .Tables("PROJEKTE").Columns.Add("ID", GetType(Integer))
            .Tables("PROJEKTE").Columns.Add("BEZEICHNUNG", GetType(String))
            .Tables.Add("MESSSTAPEL")
            .Tables("MESSSTAPEL").Columns.Add("GEWAEHLT", GetType(Boolean))
            .Tables("MESSSTAPEL").Columns.Add("ID", GetType(Integer))
            .Tables("MESSSTAPEL").Columns.Add("ID_PROJEKT", GetType(Integer))
            .Tables("MESSSTAPEL").Columns.Add("BEZEICHNUNG", GetType(String))
            .Tables("MESSSTAPEL").Columns.Add("BEARBEITUNGSDATUM", GetType(String))
            .Tables("MESSSTAPEL").Columns.Add("NAME", GetType(String))
            .Tables("MESSSTAPEL").Columns.Add("UEBERTRAGUNGSDATUM", GetType(Date))

            ' Adding a DataRelation with its default settings also creates a unique constraint on
            ' PROJEKTE.ID and a foreign key on MESSSTAPEL.ID_PROJEKT. A MESSSTAPEL row with a
            ' non-null ID_PROJEKT therefore needs its project row added first, or the add throws.
            .Relations.Add("REL_LEVEL0_LEVEL1", .Tables("PROJEKTE").Columns("ID"), .Tables("MESSSTAPEL").Columns("ID_PROJEKT"))
        End With

    End Sub

#End Region

#Region "Allgemeine Farbenzuordnung  - basierend auf INI Parameter Liste Farben GST bzw. DES"

    'Kreiert aus einem INI-Wert eine Farbe
    Private Shared Function Farbe_aus_INI_Wert(ByVal INI_Wert As GEOINT_INI.INIWert) As Color
        ' The INI value is expected as "R,G,B". For example, "255,128,0" splits into three parts
        ' and gives Color.FromArgb(255, 128, 0).
        Dim Farbe_String As String = GEOINT_INI.INI_Wert_lesen(INI_Wert)
        Dim Farbe As Color
        Dim Rot, Gruen, Blau As String
        Dim Farbe_split() As String
        Farbe_split = Farbe_String.Split(New Char() {","}) 'Schritt 1: Der Farbstring wird in 3 Strings unterteilt.
        ' "255,128" or "1,2,3,4" give Transparent at once. Text that is not a number, or a
        ' component outside 0 to 255 (which makes FromArgb throw), is caught below and also gives
        ' Transparent.
        If Farbe_split.Length = 3 Then 'Nur wenn alle 3 Werte vom String bereitstehen, kann die Farbe berechnet werden.
            Dim ROT_Integer, Gruen_Integer, Blau_Integer As Integer
            Rot = Farbe_split(0)
            Gruen = Farbe_split(1)
            Blau = Farbe_split(2)

            Try
                ROT_Integer = CInt(Rot)
                Gruen_Integer = CInt(Gruen)
                Blau_Integer = CInt(Blau)
                Farbe = Color.FromArgb(ROT_Integer, Gruen_Integer, Blau_Integer)
            Catch ex As Exception
                Farbe = Color.Transparent
            End Try

        Else
            Return Color.Transparent
        End If
        Return Farbe
    End Function


#Region "Zuordnung von Farben zu GST und Herkunft - basiert auf INI Parametern für Farben/GST/DES"

    ''' <summary>
    ''' Builds the colour lists and code lists once, then answers from the _Farbe_zu_GST cache. Code
    ''' list i belongs to colour i (indexes 0 to 4), because both are filled in the same INI order 1
    ''' to 5.
    ''' </summary>
    Public Shared Function Farbe_zu_GST(ByVal GST As String) As Color
        ' A null or empty code returns Transparent without starting the lazy setup or touching the
        ' cache.
        If GST Is Nothing OrElse GST = String.Empty Then Return Color.Transparent
        Dim P_Farbe As Color = Color.Transparent

        Try
            If _mögliche_Farben_GST Is Nothing Then
                _mögliche_Farben_GST = New List(Of Color)

                _mögliche_Farben_GST.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.GST_Farbe1))
                _mögliche_Farben_GST.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.GST_Farbe2))
                _mögliche_Farben_GST.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.GST_Farbe3))
                _mögliche_Farben_GST.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.GST_Farbe4))
                _mögliche_Farben_GST.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.GST_Farbe5))

                ' The identifiers (Kennung) of all known accuracy levels from the selection-help
                ' XML list are collected here. They are handed to Nummernliste_anhand_Bereich
                ' whenever a range entry is expanded.
                Dim mögliche_GST_infos As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt) = Funktionen_Auswahlhilfe.XML_Liste_zu_Typ(Funktionen_Auswahlhilfe.Typ.Genauigkeitsstufe)
                _mögliche_GSTs = New List(Of String)
                For i As Integer = 0 To mögliche_GST_infos.Count - 1
                    _mögliche_GSTs.Add(mögliche_GST_infos(i).Kennung)
                Next

                _mögliche_GSTs_je_Farbe = New List(Of List(Of String))
                Dim INI_Farbe_Werte As String = ""
                For i As Integer = 1 To 5
                    Select Case i
                        Case 1 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GST_Farbe1_Werte)
                        Case 2 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GST_Farbe2_Werte)
                        Case 3 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GST_Farbe3_Werte)
                        Case 4 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GST_Farbe4_Werte)
                        Case 5 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.GST_Farbe5_Werte)
                    End Select

                    Dim GST_je_Farbe As New List(Of String)
                    ' Each colour's INI value is a comma-separated list such as "1, 3, 9-11".
                    ' Entries are trimmed, and empty entries, for example from "1,,3", are
                    ' skipped.
                    Dim Eintraege() As String = INI_Farbe_Werte.Split(New Char() {","})
                    Dim Wert As String

                    Dim GST1, GST2 As String
                    For Each einzel As String In Eintraege
                        Wert = einzel
                        Wert = Wert.Trim
                        If Wert = "" Then
                            Continue For
                        ElseIf Wert.Length > 1 AndAlso Wert.IndexOf("-") > 0 AndAlso Wert.IndexOf("-") < (Wert.Length - 1) Then
                            'Wird beispielsweise durch Eintrag gelöst  '9-11'

                            GST1 = Wert.Substring(0, Wert.IndexOf("-"))
                            ' Only entries whose hyphen is neither the first nor the last
                            ' character reach this branch. For "9-11" the bounds become "9" and
                            ' "11", and whatever Nummernliste_anhand_Bereich returns for them is
                            ' added. "-5" and "5-" fall through to the Else and are stored as
                            ' literal text.
                            GST2 = Wert.Substring(Wert.IndexOf("-") + 1)

                            GST_je_Farbe.AddRange(Nummernliste_anhand_Bereich(GST1, GST2, False, _mögliche_GSTs, True))
                        Else
                            ' Single codes are stored as trimmed text. The later Contains lookup
                            ' is an exact, case-sensitive string comparison.
                            GST_je_Farbe.Add(Wert)
                        End If
                    Next
                    _mögliche_GSTs_je_Farbe.Add(GST_je_Farbe)
                Next
                ' The list of known identifiers is only needed while ranges are expanded, so it is
                ' emptied once all five colour lists exist.
                _mögliche_GSTs.Clear()
                _mögliche_GSTs.TrimExcess()
            End If

            ' On a cache miss, TryGetValue writes the default Color into P_Farbe, so a code found
            ' in no list is returned and cached as that default value. It is not returned as
            ' Transparent.
            If Not _Farbe_zu_GST.TryGetValue(GST, P_Farbe) Then
                For i As Integer = 0 To _mögliche_GSTs_je_Farbe.Count - 1
                    ' Lists are searched in INI order and the first hit wins. If "10" appears in
                    ' lists 2 and 4, it gets colour 2 (index 1).
                    If _mögliche_GSTs_je_Farbe(i).Contains(GST) Then
                        P_Farbe = _mögliche_Farben_GST(i)
                        Exit For
                    End If
                Next
                _Farbe_zu_GST.Add(GST, P_Farbe)
            End If
        Catch ex As Exception
            ' Errors are swallowed, and the debugger stops only if one is attached. The caller
            ' gets whatever P_Farbe held at the moment of failure.
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        Return P_Farbe
    End Function

    ''' <summary>
    ''' Same steps as Farbe_zu_GST, but for origin codes. It uses the DES INI keys, the Herkunft
    ''' selection list and its own caches, so the two colour maps never mix.
    ''' </summary>
    Public Shared Function Farbe_zu_DES(ByVal DES As String) As Color
        If DES Is Nothing OrElse DES = String.Empty Then Return Color.Transparent

        Dim P_Farbe As Color = Color.Transparent

        Try

            If _mögliche_Farben_DES Is Nothing Then
                _mögliche_Farben_DES = New List(Of Color)

                _mögliche_Farben_DES.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.DES_Farbe1))
                _mögliche_Farben_DES.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.DES_Farbe2))
                _mögliche_Farben_DES.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.DES_Farbe3))
                _mögliche_Farben_DES.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.DES_Farbe4))
                _mögliche_Farben_DES.Add(Farbe_aus_INI_Wert(GEOINT_INI.INIWert.DES_Farbe5))

                Dim mögliche_Herkunft_infos As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt) = Funktionen_Auswahlhilfe.XML_Liste_zu_Typ(Funktionen_Auswahlhilfe.Typ.Herkunft)
                _mögliche_DESs = New List(Of String)
                For i As Integer = 0 To mögliche_Herkunft_infos.Count - 1
                    _mögliche_DESs.Add(mögliche_Herkunft_infos(i).Kennung)
                Next

                _mögliche_DESs_je_Farbe = New List(Of List(Of String))
                Dim INI_Farbe_Werte As String = ""
                For i As Integer = 1 To 5
                    Select Case i
                        Case 1 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DES_Farbe1_Werte)
                        Case 2 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DES_Farbe2_Werte)
                        Case 3 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DES_Farbe3_Werte)
                        Case 4 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DES_Farbe4_Werte)
                        Case 5 : INI_Farbe_Werte = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.DES_Farbe5_Werte)
                    End Select

                    Dim DES_je_Farbe As New List(Of String)
                    Dim Eintraege() As String = INI_Farbe_Werte.Split(New Char() {","})
                    Dim Wert As String
                    Dim DES1, DES2 As String
                    For Each einzel As String In Eintraege
                        Wert = einzel
                        Wert = Wert.Trim
                        If Wert = "" Then
                            Continue For
                        ElseIf Wert.Length > 1 AndAlso Wert.IndexOf("-") > 0 AndAlso Wert.IndexOf("-") < (Wert.Length - 1) Then
                            'Wird beispielsweise durch Eintrag gelöst  '9-11'

                            DES1 = Wert.Substring(0, Wert.IndexOf("-"))
                            DES2 = Wert.Substring(Wert.IndexOf("-") + 1)

                            ' Range entries are expanded against the known origin identifiers, in
                            ' the same way as the GST ranges.
                            DES_je_Farbe.AddRange(Nummernliste_anhand_Bereich(DES1, DES2, False, _mögliche_DESs, True))


                        Else
                            DES_je_Farbe.Add(Wert)
                        End If
                    Next
                    _mögliche_DESs_je_Farbe.Add(DES_je_Farbe)
                Next
                _mögliche_DESs.Clear()
                _mögliche_DESs.TrimExcess()
            End If

            ' As with GST, a miss leaves P_Farbe at the default Color, and the code is cached with
            ' that value.
            If Not _Farbe_zu_DES.TryGetValue(DES, P_Farbe) Then
                For i As Integer = 0 To _mögliche_DESs_je_Farbe.Count - 1
                    If _mögliche_DESs_je_Farbe(i).Contains(DES) Then
                        P_Farbe = _mögliche_Farben_DES(i)
                        Exit For
                    End If
                Next
                _Farbe_zu_DES.Add(DES, P_Farbe)
            End If
        Catch ex As Exception
            If Debugger.IsAttached Then Debugger.Break()
        End Try

        Return P_Farbe

    End Function

#End Region

#End Region

#Region "Linienarten"


    ''' <summary>
    ''' Line types are loaded with their original case. The file is read again on every access while
    ''' the cached list is null or empty, for example when the file is missing.
    ''' </summary>
    Public Shared ReadOnly Property Linienarten_G8L As List(Of Linienart_G8L)
        Get
            If _Linienarten_G8L_CaseSensitive Is Nothing OrElse _Linienarten_G8L_CaseSensitive.Count = 0 Then
                _Linienarten_G8L_CaseSensitive = Funktionen.Lese_G8L_Linienarten(False)
            End If
            Return _Linienarten_G8L_CaseSensitive
        End Get
    End Property

    ''' <summary>
    ''' Linienart is passed ByRef and may be filled from the start-code mapping. LinienArt_erkannt
    ''' reports whether a real match was found. Callers always get a clone, so disposing or changing
    ''' the returned pen leaves the cached pen unchanged.
    ''' </summary>
    Public Shared Function Linienart_für_Grafik_ermittle_PEN(Optional ByVal Linienstartcode As String = "", Optional ByRef Linienart As String = "", Optional ByRef LinienArt_erkannt As Boolean = True) As Pen
        ' The start-code mapping, the lowercase line-type list and the INI default name are loaded
        ' together. The null check on the mapping alone guards all three.
        If _Linienstartcode_Linienart_Zuordnung Is Nothing Then
            'Falls die Liste der Linienstartcode - Linienart - Zuordnung noch nicht existiert wird sie hier initialisiert
            _Linienstartcode_Linienart_Zuordnung = GEOINT_INI.Linienstartcode_Linienart_Zuordnung

            'Zusätzlich werden die verfügbaren Linienarten als ToLower eingelesen
            _Linienarten_G8L_ToLower = Funktionen.Lese_G8L_Linienarten(True)

            ' The default name is lowercased to match the lowercase names in
            ' _Linienarten_G8L_ToLower.
            _Linienart_Standard_laut_INI = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.Linienarten_ZeichenArt_G8L_Standard).Trim.ToLower
        End If

        Dim P As Pen

        ' This runs only when the caller gave no line type. The first mapping entry whose start
        ' code is equal to Linienstartcode sets Linienart. If none matches, Linienart stays empty
        ' and ends in the default branch.
        If Linienart = String.Empty AndAlso Linienstartcode <> String.Empty Then
            'Wenn noch keine Linienart gewählt ist, dann sollte auf Basis des LS-Codes eine Linienart festgelegt werden
            For z As Integer = 0 To _Linienstartcode_Linienart_Zuordnung.Count - 1
                If _Linienstartcode_Linienart_Zuordnung(z).Startcode = Linienstartcode Then
                    Linienart = _Linienstartcode_Linienart_Zuordnung(z).Art
                    Exit For
                End If
            Next
        End If


        P = Nothing
        ' This hit also covers names that earlier fell back to the default pen. Because the
        ' default pen is cached under the requested name, a repeated unknown name, or an empty
        ' one, reports LinienArt_erkannt = True.
        If _Linienart_Pen.TryGetValue(Linienart, P) Then
            LinienArt_erkannt = True
            Return P.Clone
        ElseIf Linienart <> String.Empty Then
            'Die Linienart ist in Deklaration unbekannt; möglicherweise wurde sie noch nicht geladen. Es müssen dann erst alle Linienarten aufbereitet werden.
            Dim i As Integer
            'Ist Linienart korrekt geschrieben, dann kann sie gefunden werden
            If Linienart = "punktwahl" Then
                'Linienart findet sich erst gar nicht im Dictionary
                LinienArt_erkannt = False
                ' "punktwahl" gets a new orange-red pen each time. It is never cached.
                Return New Pen(Color.OrangeRed, 1) 'Defaultauswahl
            Else
                i = -1
                ' The names in this list are lowercase, so a requested name containing capitals
                ' cannot match here exactly.
                For j As Integer = 0 To _Linienarten_G8L_ToLower.Count - 1
                    If _Linienarten_G8L_ToLower(j).Name = Linienart Then
                        i = j
                        Exit For
                    End If
                Next

                If Linienart.Contains(".") Then
                    'Ebene angegeben (Ebene.Linienart)
                    Dim Part() As String = Linienart.Split(CChar("."))
                    If i = -1 AndAlso Part.Length = 2 AndAlso Part(0).Trim <> String.Empty Then
                        'Nachsehen, ob die ANGEGEBENE Ebene korrekt ist (kann der Anwender ja auch verschrieben haben)
                        For z As Integer = 0 To _Linienarten_G8L_ToLower.Count - 1
                            ' For "a.b", the entry must have level "a" (trimmed and lowercased)
                            ' and name "b". Part(0) itself is not trimmed.
                            If _Linienarten_G8L_ToLower(z).Ebene.Trim.ToLower = Part(0) AndAlso _Linienarten_G8L_ToLower(z).Name = Part(1) Then
                                i = z
                                Exit For
                            End If
                        Next
                    End If
                    If i = -1 Then
                        'Wenn die Ebene NICHT GRÖßER LEER ist aber nicht stimmt des Ebenen.Namen, darf ohne Ebene weitergesucht werden
                        For z As Integer = 0 To _Linienarten_G8L_ToLower.Count - 1
                            ' The fallback ignores the level and takes the first entry whose name
                            ' is a suffix of the whole string. For example, "x.grenze" matches an
                            ' entry "enze" if that entry comes before "grenze".
                            If Linienart.EndsWith(_Linienarten_G8L_ToLower(z).Name) Then
                                'Die Ebene ist hier nur ein Suchkriterium.
                                'Wird jedoch eine Linienart nicht gefunden, so kann sich die Suche ruhig über alle Ebenen erstrecken
                                i = z
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' The new pen is cached under the exact string the caller passed in, including any
                ' level prefix.
                If i > -1 Then
                    'Erzeuge daraus Pen und add in die "Pen-Liste"
                    P = Pen_anhand_Linienart_G8L(_Linienarten_G8L_ToLower(i))
                    LinienArt_erkannt = True
                    _Linienart_Pen.Add(Linienart, P)
                    Return P.Clone
                ElseIf Linienart.Contains(";") Then
                    Dim info() As String = Linienart.Split(CChar(";"))
                    ' This handles the form "R;G;B[;DashStyle[;Breite]]". For "255;0;0;1;2.5" the
                    ' colour is red and DashStyle is value 1 (Dash). The width text becomes "2,5"
                    ' and is converted by CSng under the current culture.
                    If info.Length >= 3 AndAlso IsNumeric(info(0)) AndAlso IsNumeric(info(1)) AndAlso IsNumeric(info(2)) AndAlso CInt(info(0)) <= 255 AndAlso CInt(info(1)) <= 255 AndAlso CInt(info(2)) <= 255 Then
                        Dim Farbe As Color = Color.FromArgb(CInt(info(0).Trim), CInt(info(1).Trim), CInt(info(2).Trim))
                        Dim DashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid 'Default ist Linie durchzeichnen
                        Dim Breite As Single = 1
                        If info.Length >= 4 AndAlso IsNumeric(info(3)) Then DashStyle = CType(CInt(info(3)), Drawing2D.DashStyle)
                        If info.Length >= 5 AndAlso IsNumeric(info(4)) Then Breite = CSng(info(4).Replace(".", ","))
                        Dim PP As New Pen(Farbe, Breite)
                        PP.DashStyle = DashStyle
                        _Linienart_Pen.Add(Linienart, PP)
                        Return PP.Clone
                    End If
                End If
            End If
        End If

        ' Nothing matched, so the pen is built from the INI default line type if that name is in
        ' the list, and otherwise is a solid blue pen of width 1.
        LinienArt_erkannt = False

        Dim Standard_INI_Wert_gefunden As Boolean = False
        If _Linienart_Standard_laut_INI <> String.Empty Then
            For j As Integer = 0 To _Linienarten_G8L_ToLower.Count - 1
                If _Linienarten_G8L_ToLower(j).Name = _Linienart_Standard_laut_INI Then
                    P = Pen_anhand_Linienart_G8L(_Linienarten_G8L_ToLower(j))
                    Standard_INI_Wert_gefunden = True
                    Exit For
                End If
            Next
        End If

        If Not Standard_INI_Wert_gefunden Then
            P = New Pen(Color.Blue, 1)
            P.DashStyle = Drawing2D.DashStyle.Solid
        End If
        ' The fallback pen is cached under the requested name, so later calls with that name
        ' return it from the cache.
        _Linienart_Pen.Add(Linienart, P)
        Return P.Clone

    End Function

    ''' <summary>
    ''' Dash codes "1" to "5" all give a plain Dash pen with its width forced to 1. Any other value
    ''' keeps the configured width and draws solid.
    ''' </summary>
    Private Shared Function Pen_anhand_Linienart_G8L(ByVal Linienart As Linienart_G8L) As Pen
        Dim P As New Pen(Linienart.Farbe, Linienart.Breite)

        Select Case Linienart.DashStyle
            Case "1", "2", "3", "4", "5" : P.DashStyle = Drawing2D.DashStyle.Dash : P.Width = 1
            Case Else : P.DashStyle = Drawing2D.DashStyle.Solid
        End Select

        Return P
    End Function

    ''' <summary>
    ''' Reads Linienarten.G8L from the parameter path. Errors are reported through Fehlerdialog, and
    ''' the caller then gets the entries read so far.
    ''' </summary>
    Public Shared Function Lese_G8L_Linienarten(Optional ByVal NameToLower As Boolean = True) As List(Of Linienart_G8L)
        Dim Liste As New List(Of Linienart_G8L)
        Try
            Dim Dateiname As String = IO.Path.Combine(Globale_Objekte.ParameterPfad, "Linienarten.G8L")
            ' A Linienarten_Debug.G8L file takes precedence only while a debugger is attached.
            If Debugger.IsAttached Then
                'Falls es eine Linienarten_Debug.G8L im Parameterpfad gibt, so wird vorrangig die Debugfile konsultiert.
                Dim Debug As String = IO.Path.Combine(Globale_Objekte.ParameterPfad, "Linienarten_Debug.G8L")
                If IO.File.Exists(Debug) Then
                    Dateiname = Debug
                End If
            End If

            If IO.File.Exists(Dateiname) Then
                Dim XML As New XmlDocument
                XML.Load(Dateiname)
                ' LastChild is used as the root, so an XML declaration before the root does no
                ' harm. Any node after the root element, such as a trailing comment, makes the
                ' check fail, and nothing is loaded.
                If XML.LastChild IsNot Nothing AndAlso XML.LastChild.Name.ToLower.Trim = "linienarten" Then
                    For Each X As XmlNode In XML.LastChild.ChildNodes
                        If X.Name.Trim.ToLower = "linienart" Then
                            Dim LA As New Linienart_G8L
                            For Each Attribut As XmlAttribute In X.Attributes
                                Select Case Attribut.Name.ToLower.Trim
                                    Case "name" : If NameToLower Then LA.Name = Attribut.Value.Trim.ToLower Else LA.Name = Attribut.Value.Trim
                                    ' Attribute names are matched trimmed and case-insensitively.
                                    ' A width that is not an integer becomes 1, and a colour that
                                    ' is not an integer becomes blue. The colour is read as one
                                    ' packed ARGB integer.
                                    Case "width" : Try : LA.Breite = CInt(Attribut.Value) : Catch ex As Exception : LA.Breite = 1 : End Try
                                    Case "dashstyle" : LA.DashStyle = Attribut.Value
                                    Case "color" : Try : LA.Farbe = Color.FromArgb(CInt(Attribut.Value)) : Catch ex As Exception : LA.Farbe = Color.Blue : End Try
                                    Case "ebene" : LA.Ebene = Attribut.Value
                                    ' CBool throws on text that is not a boolean. The outer Catch
                                    ' then ends reading, so later line types are missing from the
                                    ' list.
                                    Case "norbetia" : LA.NorbeTia_sichtbar = CBool(Attribut.Value)
                                End Select
                            Next

                            ' Entries without a name are dropped, because every lookup above works
                            ' by name.
                            If LA.Name.Trim <> String.Empty Then
                                Liste.Add(LA)
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler beim Einlesen der Linienarten (G8L - Datei)!")
        End Try

        Return Liste

    End Function


#End Region

#Region "Konfiguration PNR - Eingabefeld Draufinfos"

    ''' <summary>
    ''' The INI value is read once and then cached as text. While it is empty, it is read again on
    ''' every access.
    ''' </summary>
    Public Shared ReadOnly Property PNR_Eingabefeld_PunktInfo_Typ_interpretiert As ePNR_Eingabefeld_PunktInfo_Typ
        Get
            If _PNR_Eingabefeld_PunktInfo_Typ = "" Then
                _PNR_Eingabefeld_PunktInfo_Typ = GEOINT_INI.INI_Wert_lesen(GEOINT_INI.INIWert.PNR_Eingabefeld_Infotyp)
            End If
            ' "1" to "4" select the matching field-info type. Any other value, including an empty
            ' one, gives Koordinaten.
            Select Case _PNR_Eingabefeld_PunktInfo_Typ
                Case "1" : Return ePNR_Eingabefeld_PunktInfo_Typ.GST_OA
                Case "2" : Return ePNR_Eingabefeld_PunktInfo_Typ.DES_OA
                Case "3" : Return ePNR_Eingabefeld_PunktInfo_Typ.ABM_OA
                Case "4" : Return ePNR_Eingabefeld_PunktInfo_Typ.ABM_GST
                Case Else : Return ePNR_Eingabefeld_PunktInfo_Typ.Koordinaten
            End Select
        End Get
    End Property

#End Region

End Class
