' Reads a GEO8 export file and turns its contents into a list of Import_Daten records for the
' caller to import. Text files are read line by line: the first non-empty line must name a
' supported format (v1 to v4), and each later line is routed by its first letter to point, line,
' label, area or parameter parsing. XML files are checked first by their root element, and a
' complete project file is unpacked to its embedded point document. In that case the nodes are
' walked instead, and each point yields one record per position entry. An optional progress
' control is updated throughout, with its maximum adjusted whenever a row or node produces no
' record or more than one.
Imports NorbeTia.Basis

Imports MideVo_Controls
Imports System.Data.SQLite
Imports System.Text
Imports System.IO
Imports System.Xml

Partial Public NotInheritable Class Datenaustausch

#Region "FUNKTIONEN GEO 8 Import/Export"

    ''' <summary>
    ''' Funktionalität zum Import und Export von Daten aus und von NorbeTia
    ''' </summary>
    Partial Public Class Geo8

        ''' <summary>
        ''' Returns the collected records, or Nothing when the text header names an unsupported
        ''' format or an XML file has an unrecognised root element.
        ''' Zeilen_mit_unerwarteter_Wertanzahl is incremented, not reset, for every text row whose
        ''' value count does not fit its row type, so the caller must pass in a starting value. Any
        ''' exception escaping the inner handlers shows an error dialog and ends the import, and the
        ''' records gathered up to that point are still returned.
        ''' </summary>
        Public Shared Function Lese_Geo8_Exportdatei(ByVal Dateiname As String, Optional ByRef Zeilen_mit_unerwarteter_Wertanzahl As Integer = 0, Optional ByRef ctrlProgress As ctrlBitteWarten = Nothing) As List(Of Import_Daten)

            Dim Import_Daten As New List(Of Import_Daten)

            Try
                If ctrlProgress IsNot Nothing Then
                    ctrlProgress.itmInfotext.Label = "lese Datei"
                    ' DoEvents lets the label repaint before the long synchronous read blocks the
                    ' UI thread.
                    Application.DoEvents()
                End If

                ' VB's Split treats this whole three-character string as one delimiter, so a
                ' single '|' or ':' inside a value does not split it.
                Dim Trennzeichen_GEO8_Export As String = "|:|"

                '---------------------------------------------------
                'Prüfung des Dateityps
                Dim Dateityp As mögliche_Importdateitypen = mögliche_Importdateitypen.Pkt_Punkte_und_Linien
                ' Stays Nothing for text files; for XML it holds the document whose top-level
                ' nodes' children are walked in the XML_Projekt branch.
                Dim xmld As XmlDocument = Nothing
                ' Errors while probing an XML file are only logged. Dateityp then keeps the value
                ' it had, so a failure before it was changed sends the file on to the text-line
                ' parser.
                Try

                    ' Only the name's ending is checked, with no dot, so any name ending in "xml"
                    ' in any letter case takes the XML path.
                    If Dateiname.ToLower.EndsWith("xml") Then
                        xmld = New XmlDocument
                        ' With no resolver, external DTDs or entities referenced by the file are
                        ' not fetched while loading.
                        xmld.XmlResolver = Nothing
                        xmld.Load(Dateiname)

                        'Prüfung, ob es sich um eine 'vollständige XML - Projektdatei' handelt
                        If xmld.LastChild.Name = "Projekt_vollständig_XML" Then
                            Dateityp = mögliche_Importdateitypen.XML_Projekt

                            Try
                                'Deserialisierung 'Projekt_vollständig_XML', um die eingebettete XML-Datei mit den Punktdaten zu lesen
                                Dim VorlageProjekt As Projekt_vollständig_XML = Global.NorbeTia.Basis.Funktionen.DeSerialisiereObjekt_XML(GetType(Projekt_vollständig_XML), Dateiname, True, Nothing)
                                Using xmlms As New MemoryStream(VorlageProjekt.Punktdaten_XML)
                                    xmld.Load(xmlms)
                                End Using
                            Catch ex As Exception
                                Funktionen.Fehlerdialog(ex, "Fehler beim Einlesen der XML-Importdatei ('" & Dateiname & "')")
                                ' Clearing xmld makes the XML_Projekt branch skip all work, so a
                                ' broken embedded document results in an empty list after the
                                ' error dialog.
                                xmld = Nothing
                            End Try
                        ElseIf xmld.LastChild.Name = "ArrayOfPL" Then
                            ' A bare ArrayOfPL document already has the point structure, so it is
                            ' walked directly without unpacking.
                            Dateityp = mögliche_Importdateitypen.XML_Projekt
                        Else
                            ' Any other root element is rejected outright, and the caller receives
                            ' Nothing rather than an empty list.
                            Return Nothing
                        End If
                    End If

                Catch ex As Exception
                    Funktionen.Fehler_Log_Datei_schreiben(ex, "Fehler bei der Überprüfung der XML-Importdatei ('" & Dateiname & "')", False)
                End Try
                '---------------------------------------------------

                Select Case Dateityp

                    Case mögliche_Importdateitypen.Pkt_Punkte_und_Linien
                        Dim DateiZeilen As New List(Of String)
                        ' With BOM detection on, a byte-order mark overrides the system default
                        ' encoding; files without one are decoded with the default.
                        Using sr As New StreamReader(Dateiname, System.Text.Encoding.Default, True)
                            While sr.EndOfStream = False
                                Dim Zeile = sr.ReadLine.Trim
                                ' Blank lines are dropped here, so index 0 below is always the
                                ' first non-empty line and every later index is a content row.
                                If Zeile = "" Then Continue While
                                DateiZeilen.Add(Zeile)
                            End While
                        End Using

                        ' The header row produces no record, hence Count - 1; for example, 101
                        ' stored lines give a maximum of 100.
                        If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum = DateiZeilen.Count - 1

                        Dim PositionsCounter As Integer
                        ' CInt rounds half to even: 101 lines give 10.1, which becomes 10, and 25
                        ' lines give 2.5, which becomes 2. Below five lines the step is 0, so
                        ' every importable row triggers a progress step.
                        Dim StepCount As Integer = CInt(DateiZeilen.Count / 10)
                        For index = 0 To DateiZeilen.Count - 1
                            Dim Zeile = DateiZeilen(index)

                            Dim LinieImportierbar As Boolean = False

                            ' The header is validated only once, on the first row, before any data
                            ' is parsed.
                            If index = 0 Then
                                'Prüfungen beim ersten Satz
                                Dim AktuellVersion As Boolean = False

                                Try
                                    ' The comparison ignores case and surrounding spaces, so "V3"
                                    ' and " v3 " are both accepted.
                                    Select Case Zeile.ToLower.Trim
                                        Case "v1"
                                            AktuellVersion = True
                                        Case "v2"
                                            AktuellVersion = True
                                        Case "v3"
                                            AktuellVersion = True
                                        Case "v4"
                                            AktuellVersion = True
                                    End Select
                                Catch ex As Exception
                                    AktuellVersion = False
                                End Try

                                If AktuellVersion = False Then
                                    ' Only the first ten characters of the unexpected header are
                                    ' shown, keeping the message short even when a data line sits
                                    ' where the header should be.
                                    If Zeile.Length > 10 Then Zeile = Zeile.Substring(0, 10)
                                    ' The message box is guarded so that a failure showing it
                                    ' still leads to the Nothing return.
                                    Try
                                        Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Das Format der GEO8 - Datei wird nicht von dieser NorbeTia-Version unterstützt!" & Environment.NewLine & Environment.NewLine & _
                                                                           "ermitteltes Format: " & Zeile & Environment.NewLine & Environment.NewLine & _
                                                                           "Bitte prüfen Sie ggf. auch, ob es sich tatsächlich um eine GEO8 - Exportdatei handelt.", _
                                                                           MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, CType(-1, MessageBoxDefaultButton))

                                    Catch ex As Exception
                                    End Try
                                    Return Nothing
                                End If
                            End If

                            ' The header row carries no data and has already been validated, so it
                            ' is skipped for parsing.
                            If index < 1 Then Continue For

                            ' Any row not tagged L, T, F or P is taken as a point row. Point
                            ' numbers that begin with one of these capital letters would be routed
                            ' to the other parsers instead.
                            If Not Zeile.StartsWith("L") AndAlso _
                                    Not Zeile.StartsWith("T") AndAlso _
                                    Not Zeile.StartsWith("F") AndAlso _
                                    Not Zeile.StartsWith("P") Then
                                'Import für neue Version des GEO8 - Linien- und Punkt-Exports
                                Dim Werte() As String = Split(Zeile, Trennzeichen_GEO8_Export)
                                ' Field order is PNR, Y, X, Z, SY, OA, ABM, LST, GST, KST, DES,
                                ' HST; a 13th value is allowed but never read.
                                If Werte.Length = 12 OrElse Werte.Length = 13 Then
                                    For i = 0 To Werte.Length - 1
                                        Werte(i) = Werte(i).Trim
                                    Next

                                    Dim PunktDaten As New Import_Daten

                                    ' Commas in point numbers become dots, while coordinates get
                                    ' the reverse treatment. CDbl parses with the current culture,
                                    ' so a decimal comma is what it is given to parse.
                                    PunktDaten.PNR = Werte(0).Replace(",", ".")
                                    ' Double.MaxValue marks a missing coordinate so that the check
                                    ' below rejects the row. A non-empty value that is not numeric
                                    ' throws instead and ends the whole import through the outer
                                    ' handler.
                                    If Werte(1) <> "" Then PunktDaten.Y = CDbl(Werte(1).Replace(".", ",")) Else PunktDaten.Y = Double.MaxValue
                                    If Werte(2) <> "" Then PunktDaten.X = CDbl(Werte(2).Replace(".", ",")) Else PunktDaten.X = Double.MaxValue
                                    ' An empty height leaves Z at its default value, and the row
                                    ' is still accepted.
                                    If Werte(3) <> "" Then PunktDaten.Z = CDbl(Werte(3).Replace(".", ","))
                                    PunktDaten.SY = Werte(4)
                                    PunktDaten.OA = Werte(5)
                                    PunktDaten.ABM = Werte(6)
                                    PunktDaten.LST = Werte(7)
                                    PunktDaten.GST = Werte(8)
                                    PunktDaten.KST = Werte(9)
                                    PunktDaten.DES = Werte(10)
                                    PunktDaten.HST = Werte(11)

                                    ' A point needs a number and both planar coordinates; height
                                    ' and all status fields are optional.
                                    If PunktDaten.PNR <> "" AndAlso PunktDaten.X <> Double.MaxValue AndAlso PunktDaten.Y <> Double.MaxValue Then
                                        Import_Daten.Add(PunktDaten)
                                        LinieImportierbar = True
                                    End If
                                Else
                                    ' Rows with the wrong value count are counted for the caller
                                    ' and otherwise skipped without a message.
                                    Zeilen_mit_unerwarteter_Wertanzahl += 1
                                End If



                            ElseIf Zeile.StartsWith("L") Then
                                'Import der Linien
                                Dim Werte() As String = Split(Zeile, Trennzeichen_GEO8_Export)

                                ' Index 0 holds the "L" tag, followed by PNR1, PNR2, Art and
                                ' Radius; at least these five values must be present.
                                If Werte.Length >= 5 Then
                                    For i = 0 To Werte.Length - 1
                                        Werte(i) = Werte(i).Trim
                                    Next

                                    Dim Linie As New Import_Daten
                                    Linie.Linie = New Linie_aus_Datenbank
                                    Linie.Linie.PNR1 = Werte(1).Replace(",", ".")
                                    Linie.Linie.PNR2 = Werte(2).Replace(",", ".")
                                    Linie.Linie.Art = Werte(3)

                                    ' The radius is converted without a guard, so an empty or
                                    ' non-numeric radius raises an exception that stops the whole
                                    ' import.
                                    Linie.Linie.Radius = CDbl(Werte(4).Replace(".", ","))

                                    ' A line is kept only if both end point numbers are present;
                                    ' the points themselves are not checked against the imported
                                    ' set.
                                    If Linie.Linie.PNR1 <> "" AndAlso Linie.Linie.PNR2 <> "" Then
                                        Import_Daten.Add(Linie)
                                        LinieImportierbar = True
                                    End If
                                Else
                                    Zeilen_mit_unerwarteter_Wertanzahl += 1
                                End If

                                'Import der Beschriftungen (GEOTEXT)
                            ElseIf Zeile.StartsWith("T") Then
                                ' Layout: tag, Text, Y, X, Winkel, then optionally Art, Y_Ziel and
                                ' X_Ziel.
                                Dim Werte() As String = Split(Zeile, Trennzeichen_GEO8_Export)
                                If Werte.Length >= 5 Then
                                    For i = 0 To Werte.Length - 1
                                        Werte(i) = Werte(i).Trim
                                    Next
                                    Dim Beschriftung As New Import_Daten
                                    Beschriftung.Beschriftung = New Beschriftung_aus_Datenbank
                                    Beschriftung.Beschriftung.Text = Werte(1)
                                    'Mit 'TRY' absichern, da beim Einlesen einer Geo8 Testversion Fehler 
                                    'auftraten; Dort waren die Koordinaten '0sym Wert' + '[Kleinbuchstabe]'
                                    'z.B 0,123z
                                    Try
                                        ' If either coordinate fails to parse, both are reset to
                                        ' 0. The acceptance check below then drops the label, so
                                        ' malformed coordinates skip the label rather than end the
                                        ' import.
                                        Beschriftung.Beschriftung.Y = CDbl(Werte(2).Replace(".", ","))
                                        Beschriftung.Beschriftung.X = CDbl(Werte(3).Replace(".", ","))
                                    Catch ex As Exception
                                        Beschriftung.Beschriftung.Y = 0
                                        Beschriftung.Beschriftung.X = 0
                                    End Try

                                    ' Unlike the coordinates, the angle is not guarded, so a
                                    ' non-numeric angle ends the whole import through the outer
                                    ' handler.
                                    Beschriftung.Beschriftung.Winkel = CDbl(Werte(4).Replace(".", ","))
                                    If Werte.Length >= 6 Then Beschriftung.Beschriftung.Art = Werte(5)
                                    If Werte.Length >= 7 Then
                                        Try
                                            ' Target coordinates are optional. A parse failure
                                            ' sets both to 0 but, unlike the main position, does
                                            ' not reject the label.
                                            Beschriftung.Beschriftung.Y_Ziel = CDbl(Werte(6).Replace(".", ","))
                                            Beschriftung.Beschriftung.X_Ziel = CDbl(Werte(7).Replace(".", ","))
                                        Catch ex As Exception
                                            Beschriftung.Beschriftung.Y_Ziel = 0
                                            Beschriftung.Beschriftung.X_Ziel = 0
                                        End Try
                                    End If

                                    ' A coordinate of exactly 0 is treated as missing, so a label
                                    ' sitting on a zero axis value is dropped too.
                                    If Beschriftung.Beschriftung.Text <> "" AndAlso _
                                            Beschriftung.Beschriftung.X <> 0 AndAlso _
                                            Beschriftung.Beschriftung.Y <> 0 Then
                                        Import_Daten.Add(Beschriftung)
                                        LinieImportierbar = True
                                    End If


                                Else
                                    Zeilen_mit_unerwarteter_Wertanzahl += 1
                                End If

                            ElseIf Zeile.StartsWith("F") Then
                                'Import der ALKIS-Flächen
                                Dim Werte() As String = Split(Zeile, Trennzeichen_GEO8_Export)
                                ' Needs the tag, the area type and at least one coordinate value;
                                ' the acceptance check below raises the practical minimum to two
                                ' pairs.
                                If Werte.Length >= 6 Then
                                    For i = 0 To Werte.Length - 1
                                        Werte(i) = Werte(i).Trim
                                    Next
                                    Dim Flaeche As New Import_Daten
                                    Flaeche.Fläche = New Fläche_aus_Datenbank
                                    Flaeche.Fläche.Art = Werte(1)


                                    'einlesen der Eckkoordinaten
                                    Try
                                        ' Values from index 2 alternate Y, X, Y, X. For example,
                                        ' "F|:|A|:|1|:|2|:|3|:|4" gives Y = [1, 3] and X = [2, 4].
                                        Dim bolY As Boolean = True
                                        For i = 2 To Werte.Length - 1
                                            If bolY = True Then
                                                Flaeche.Fläche.Y.Add(CDbl(Werte(i).Replace(".", ",")))
                                            Else
                                                Flaeche.Fläche.X.Add(CDbl(Werte(i).Replace(".", ",")))
                                            End If
                                            bolY = Not bolY
                                        Next
                                    Catch ex As Exception
                                        ' On a parse failure the loop stops, and the coordinates
                                        ' read so far are kept. Execution pauses here only while a
                                        ' debugger is attached.
                                        If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                                    End Try

                                    ' At least two Y and two X values are required. An odd value
                                    ' count leaves one more Y than X, and such an area is still
                                    ' accepted.
                                    If Flaeche.Fläche.Y.Count > 1 AndAlso _
                                            Flaeche.Fläche.X.Count > 1 Then
                                        Import_Daten.Add(Flaeche)
                                        LinieImportierbar = True
                                    End If
                                Else
                                    Zeilen_mit_unerwarteter_Wertanzahl += 1
                                End If
                            ElseIf Zeile.StartsWith("P") Then
                                '-----------------------
                                'Einlesen der Textdatei, die die benutzerdefinierten Texte zur Lage- und Höhenbeurteilung enthält 
                                Dim Werte() As String = Split(Zeile, Trennzeichen_GEO8_Export)

                                ' Parameter rows are tag, name and value; values past the third
                                ' are ignored, and only the two used values are trimmed.
                                If Werte.Length >= 3 Then
                                    Dim Parameterwert As New Import_Daten
                                    Parameterwert.Parametername = Werte(1).Trim
                                    Parameterwert.Parameterwert = Werte(2).Trim

                                    ' An empty value is allowed, but a parameter without a name is
                                    ' discarded.
                                    If Parameterwert.Parametername <> String.Empty Then
                                        Import_Daten.Add(Parameterwert)
                                        LinieImportierbar = True
                                    End If
                                Else
                                    Zeilen_mit_unerwarteter_Wertanzahl += 1
                                End If
                            End If

                            ' Progress is reported in batches of StepCount importable rows,
                            ' passing the batch size to PerformStep.
                            If LinieImportierbar = True Then
                                If ctrlProgress IsNot Nothing Then
                                    PositionsCounter += 1
                                    If PositionsCounter >= StepCount Then
                                        ctrlProgress.PerformStep(PositionsCounter)
                                        PositionsCounter = 0
                                    End If
                                End If
                            Else
                                ' Each row that yields no record lowers the maximum by one, so the
                                ' bar can still reach its end.
                                If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum -= 1
                            End If

                        Next

                    Case mögliche_Importdateitypen.XML_Projekt
                        'Import der Daten einer 'Projekt_vollständig_XML' - Datei. 
                        'Diese enthält die projektbezogenen Daten sowie eine XML-Datei mit der Projektstruktur
                        If xmld IsNot Nothing Then
                            ' Counts every child of each top-level node, one per point or line
                            ' record, to size the progress bar before the second pass. Top-level
                            ' nodes without children, such as the XML declaration, add nothing.
                            Dim NodeCount As Integer
                            For Each XML_Parentnode As XmlNode In xmld.ChildNodes
                                If XML_Parentnode.HasChildNodes Then
                                    For Each XML_Childnode As XmlNode In XML_Parentnode.ChildNodes
                                        NodeCount += 1
                                    Next
                                End If
                            Next

                            If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum = NodeCount - 1

                            Dim PositionsCounter As Integer
                            Dim StepCount As Integer = CInt(NodeCount / 10)
                            ' Each child of a top-level node is one record, and its own children
                            ' are the fields read below.
                            For Each XML_Parentnode As XmlNode In xmld.ChildNodes

                                If XML_Parentnode.HasChildNodes Then
                                    For Each XML_Childnode As XmlNode In XML_Parentnode.ChildNodes

                                        Dim Punktdaten As New Import_Daten
                                        Dim Lagen As New List(Of Lage)
                                        Dim Höhen As New List(Of Höhe)
                                        For Each XML_Attribut As XmlNode In XML_Childnode.ChildNodes

                                            ' Element names are compared in lower case, and both
                                            ' the long and the short tag spelling map to the same
                                            ' field.
                                            Select Case XML_Attribut.Name.ToLower
                                                Case "punktnummer", "pnr"
                                                    Punktdaten.PNR = XML_Attribut.InnerText.Trim
                                                Case "symbolcode", "sy"
                                                    Punktdaten.SY = XML_Attribut.InnerText.Trim
                                                Case "alkis_objektart", "oa"
                                                    Punktdaten.OA = XML_Attribut.InnerText.Trim

                                                Case "alkis_abmarkung", "abm"
                                                    Punktdaten.ABM = XML_Attribut.InnerText.Trim
                                                Case "höhen"
                                                    ' Each child of "höhen" is one height entry whose
                                                    ' own child elements hold status, value and the
                                                    ' old-entry flag.
                                                    For Each EinzelHöhe As XmlNode In XML_Attribut.ChildNodes
                                                        Dim Höhe As New Höhe
                                                        For Each EinzelAttribut As XmlNode In EinzelHöhe.ChildNodes
                                                            Select Case EinzelAttribut.Name.ToLower
                                                                Case "höhenstatus", "hst"
                                                                    Höhe.Höhenstatus = EinzelAttribut.InnerText.Trim
                                                                Case "höhe", "z"
                                                                    ' Heights and coordinates are read without a guard,
                                                                    ' so a non-numeric value here ends the import
                                                                    ' through the outer handler.
                                                                    Höhe.ci = CDbl(EinzelAttribut.InnerText.Trim.Replace(".", ","))
                                                                Case "ist_alt_höhe", "alt"
                                                                    Höhe.ist_Alt_Höhe = CBool(EinzelAttribut.InnerText.Trim)
                                                            End Select
                                                        Next
                                                        'Testen, ob Höhenstatus bereits als alte Angabe enthalten war
                                                        Dim bolHöheSchonEnthalten As Boolean = False
                                                        ' A new height replaces an earlier entry with the
                                                        ' same status only if that entry is flagged as old.
                                                        ' For example, an old entry with status "100"
                                                        ' followed by a new one with status "100" leaves one
                                                        ' entry, the new one. A second non-old entry with
                                                        ' the same status is appended instead.
                                                        For iHöhe = 0 To Höhen.Count - 1

                                                            If Höhen(iHöhe).Höhenstatus = Höhe.Höhenstatus AndAlso _
                                                                    Höhen(iHöhe).ist_Alt_Höhe Then
                                                                Höhen(iHöhe) = Höhe
                                                                bolHöheSchonEnthalten = True
                                                                Exit For
                                                            End If
                                                        Next

                                                        If bolHöheSchonEnthalten = False Then Höhen.Add(Höhe)

                                                    Next
                                                Case "lagen"
                                                    ' Position entries are handled like heights. Each
                                                    ' Lage later becomes its own record, so their order
                                                    ' here is the order of the output records.
                                                    For Each EinzelLage As XmlNode In XML_Attribut.ChildNodes
                                                        Dim neueLage As New Lage
                                                        For Each EinzelAttribut As XmlNode In EinzelLage.ChildNodes
                                                            Select Case EinzelAttribut.Name.ToLower
                                                                Case "lagestatus", "lst"
                                                                    neueLage.Lagestatus = EinzelAttribut.InnerText.Trim
                                                                Case "alkis_genauigkeitsstufe", "gst"
                                                                    neueLage.ALKIS_Genauigkeitsstufe = EinzelAttribut.InnerText.Trim
                                                                Case "alkis_koordinatenstatus", "kst"
                                                                    neueLage.ALKIS_Koordinatenstatus = EinzelAttribut.InnerText.Trim
                                                                Case "alkis_description", "des"
                                                                    neueLage.ALKIS_Description = EinzelAttribut.InnerText.Trim
                                                                Case "y"
                                                                    neueLage.Y = CDbl(EinzelAttribut.InnerText.Trim.Replace(".", ","))
                                                                Case "x"
                                                                    neueLage.X = CDbl(EinzelAttribut.InnerText.Trim.Replace(".", ","))
                                                                Case "ist_alt_lage", "alt"
                                                                    neueLage.ist_Alt_Lage = CBool(EinzelAttribut.InnerText.Trim)
                                                            End Select
                                                        Next
                                                        'Testen, ob Lagestatus bereits als alte Angabe enthalten war
                                                        Dim bolLageSchonEnthalten As Boolean = False
                                                        ' The same replace-old-or-append rule as for heights
                                                        ' applies, keyed on Lagestatus.
                                                        For iLAGE = 0 To Lagen.Count - 1

                                                            If Lagen(iLAGE).Lagestatus = neueLage.Lagestatus AndAlso _
                                                                    Lagen(iLAGE).ist_Alt_Lage Then
                                                                Lagen(iLAGE) = neueLage
                                                                bolLageSchonEnthalten = True
                                                                Exit For
                                                            End If
                                                        Next

                                                        If bolLageSchonEnthalten = False Then Lagen.Add(neueLage)

                                                    Next
                                                Case "l_pnr1"
                                                    ' Each line field creates the Linie object on first
                                                    ' use, so the four tags may appear in any order or
                                                    ' be partly missing.
                                                    If Punktdaten.Linie Is Nothing Then Punktdaten.Linie = New Linie_aus_Datenbank
                                                    Punktdaten.Linie.PNR1 = XML_Attribut.InnerText.Trim
                                                Case "l_pnr2"

                                                    If Punktdaten.Linie Is Nothing Then Punktdaten.Linie = New Linie_aus_Datenbank
                                                    Punktdaten.Linie.PNR2 = XML_Attribut.InnerText.Trim
                                                Case "l_art"
                                                    If Punktdaten.Linie Is Nothing Then Punktdaten.Linie = New Linie_aus_Datenbank
                                                    Punktdaten.Linie.Art = XML_Attribut.InnerText.Trim
                                                Case "l_rad"
                                                    If Punktdaten.Linie Is Nothing Then Punktdaten.Linie = New Linie_aus_Datenbank
                                                    Punktdaten.Linie.Radius = CDbl(XML_Attribut.InnerText.Trim.Replace(".", ","))

                                            End Select
                                        Next

                                        ' A point node produces records only when it has a number
                                        ' and at least one position. Its line fields are then not
                                        ' imported, because the line branch is reached only when
                                        ' this condition fails.
                                        If Punktdaten.PNR <> "" AndAlso Lagen.Count > 0 Then
                                            ' One node now yields Lagen.Count records instead of
                                            ' one, so the maximum grows by the extra count; for
                                            ' example, three positions add 2.
                                            If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum += If(Lagen.Count <= 1, 0, Lagen.Count - 1)
                                            For i = 0 To Lagen.Count - 1
                                                'pro Lage muss jeweils ein Import_Daten - Datensatz angelegt werden
                                                Dim ImportDaten_neuerSatz As New Import_Daten
                                                'mehrfach benötigte Eigenschaften in neuen Import_Daten - Satz übertragen
                                                ImportDaten_neuerSatz.ABM = Punktdaten.ABM
                                                ' Position-specific fields come from the Lage, while
                                                ' number, symbol, object type and boundary marking
                                                ' are copied unchanged into every record.
                                                ImportDaten_neuerSatz.DES = Lagen(i).ALKIS_Description
                                                ImportDaten_neuerSatz.GST = Lagen(i).ALKIS_Genauigkeitsstufe
                                                ImportDaten_neuerSatz.KST = Lagen(i).ALKIS_Koordinatenstatus
                                                ImportDaten_neuerSatz.OA = Punktdaten.OA
                                                ImportDaten_neuerSatz.PNR = Punktdaten.PNR
                                                ImportDaten_neuerSatz.SY = Punktdaten.SY
                                                ImportDaten_neuerSatz.LST = Lagen(i).Lagestatus
                                                ImportDaten_neuerSatz.X = Lagen(i).X
                                                ImportDaten_neuerSatz.Y = Lagen(i).Y
                                                ' Heights are paired with positions by index. With
                                                ' two positions and one height, the second record
                                                ' gets no HST and no Z.
                                                If Höhen.Count > i Then
                                                    ImportDaten_neuerSatz.HST = Höhen(i).Höhenstatus
                                                    ImportDaten_neuerSatz.Z = Höhen(i).ci
                                                End If
                                                ' Each record counts one progress step, matching the
                                                ' maximum raised above.
                                                Import_Daten.Add(ImportDaten_neuerSatz)
                                                If ctrlProgress IsNot Nothing Then
                                                    PositionsCounter += 1
                                                    If PositionsCounter >= StepCount Then
                                                        ctrlProgress.PerformStep(PositionsCounter)
                                                        PositionsCounter = 0
                                                    End If
                                                End If
                                            Next
                                        ElseIf Punktdaten.Linie IsNot Nothing AndAlso _
                                            Punktdaten.Linie.PNR1 <> "" AndAlso _
                                            Punktdaten.Linie.PNR2 <> "" Then
                                            'Einfügen der Linie
                                            Import_Daten.Add(Punktdaten)
                                            ' A line node counts as one progress step, the same as
                                            ' the single slot it was given in the initial node
                                            ' count.
                                            If ctrlProgress IsNot Nothing Then
                                                PositionsCounter += 1
                                                If PositionsCounter >= StepCount Then
                                                    ctrlProgress.PerformStep(PositionsCounter)
                                                    PositionsCounter = 0
                                                End If
                                            End If

                                        Else
                                            'Keinen passenden Satz gefunden
                                            If ctrlProgress IsNot Nothing Then ctrlProgress.ProgressBar1.Maximum -= 1
                                        End If
                                    Next
                                End If
                            Next
                        End If

                End Select

            Catch ex As Exception
                ' Any unguarded conversion or structural error lands here; after the dialog, the
                ' records parsed so far are still returned.
                Funktionen.Fehlerdialog(ex, "Fehler beim Einlesen der GEO8 - Importdatei!")
            End Try

            ' An empty list means nothing importable was found, while Nothing is returned only on
            ' the early rejections above.
            Return Import_Daten

        End Function

    End Class

#End Region

End Class
