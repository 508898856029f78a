' Loads a fixed set of parameter XML files once into a shared list. On demand, it turns the
' entries for one selection type into XML_Objekt items, caches them per type and filters them by a
' responsible-office number. Lade_XMLs must run first, because it fills XML_Liste in Typ order and
' sizes the per-type cache and last-office lists. Lade_Auswahltyp reads XML_Liste by the enum
' value. XML_Liste_zu_Typ returns the cached list or builds it through Lade_Auswahltyp, which
' calls Ermittle_XML_Objekte and then normalizes some fields. Zuständige_Stelle_auswerten narrows
' a list in place and stores the result as the cache for that type.
Imports System.Windows.Forms
Imports System.Xml
Imports System.IO

Imports NorbeTia.Tachymeter
Imports NorbeTia.GPS
Imports System.Collections.Generic

Public Class Funktionen_Auswahlhilfe


    ''' <summary>
    ''' The guard on XML_Liste makes repeated calls do nothing, so the files are read and the cache
    ''' slots appended only on the first call.
    ''' </summary>
    Public Shared Sub Lade_XMLs()
        If Globale_Objekte.Auswahlhilfe.XML_Liste Is Nothing Then
            ' Twelve names at indices 0 to 11, and index i must be the file for Typ value i, e.g.
            ' Typ.Prismen = 10 reads "Prismen.xml"; reordering either side breaks the mapping.
            Dim XML_Namen_Punktobjekte(11) As String

            XML_Namen_Punktobjekte(0) = "ABM.xml"
            XML_Namen_Punktobjekte(1) = "GST.xml"
            XML_Namen_Punktobjekte(2) = "UnterstuetzteAlkisPunktObjekte.xml"
            XML_Namen_Punktobjekte(3) = "ZustaendigeStelle.xml"
            XML_Namen_Punktobjekte(4) = "AlkisObjekte.xml"
            XML_Namen_Punktobjekte(5) = "DES.xml"
            XML_Namen_Punktobjekte(6) = "KST.xml"
            XML_Namen_Punktobjekte(7) = "SY.xml"
            XML_Namen_Punktobjekte(8) = "HST.xml"
            XML_Namen_Punktobjekte(9) = "RH.xml"
            XML_Namen_Punktobjekte(10) = "Prismen.xml"
            XML_Namen_Punktobjekte(11) = "Exzentren.xml"

            Globale_Objekte.Auswahlhilfe.XML_Liste = New List(Of XmlDocument)

            For i = 0 To XML_Namen_Punktobjekte.Length - 1
                ' An empty name ends loading early; with all twelve names set the loop reads every
                ' file.
                If XML_Namen_Punktobjekte(i) = "" Then Exit For

                ' A missing or unreadable file still adds an entry (Nothing), so the later
                ' positions stay aligned with Typ, and that type then yields an empty list.
                Globale_Objekte.Auswahlhilfe.XML_Liste.Add(Lade_XML_aus_Verzeichnis(XML_Namen_Punktobjekte(i)))
            Next

            ' Anzahl is the number of Typ members, 12 here.
            Dim Anzahl As Integer = OpenNETCF.Enum2.GetValues(GetType(Funktionen_Auswahlhilfe.Typ)).Length

            ' The bound is inclusive, so Anzahl + 1 slots are appended (13 for 12 types). Nothing
            ' marks a list that is not built yet, and -1 marks no office filter.
            For i = 0 To Anzahl
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen.Add(Nothing)
                Globale_Objekte.Auswahlhilfe.XML_letzte_zuständige_Stelle.Add(-1)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Tries the name as given first, then under ParameterPfad. It returns Nothing when neither
    ''' exists, or after showing the error dialog when opening or parsing fails.
    ''' </summary>
    Private Shared Function Lade_XML_aus_Verzeichnis(ByVal Dateiname As String) As XmlDocument
        Try
            Dim Datei As String = Dateiname
            If Not System.IO.File.Exists(Datei) Then
                If System.IO.File.Exists(Path.Combine(Globale_Objekte.ParameterPfad, Datei)) Then
                    Datei = Path.Combine(Globale_Objekte.ParameterPfad, Datei)
                Else
                    Return Nothing
                End If
            End If
            Dim doc As XmlDocument = New XmlDocument()
            ' FileShare.ReadWrite lets the file be opened even while another handle has it open
            ' for writing; the whole text is read and then parsed with LoadXml.
            Using FS = New FileStream(Datei, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using SR = New StreamReader(FS)
                    doc.LoadXml(SR.ReadToEnd())
                End Using
            End Using
            Return doc
        Catch ex As Exception
            Funktionen.Fehlerdialog(ex, "Fehler beim Laden der Parameterdatei '" & Dateiname & "'!")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Always rebuilds from the loaded XML and overwrites the cached list for the type, discarding
    ''' any earlier office filtering. Each case only differs in the element name searched and the
    ''' follow-up normalization.
    ''' </summary>
    Public Shared Function Lade_Auswahltyp(ByVal Auswahltyp As Typ) As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)
        Dim Liste As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt) = New List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)

        Select Case Auswahltyp
            Case Typ.Abmarkungsarten
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Abmarkungsart")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Genauigkeitsstufe
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Genauigkeitsstufe")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Herkunft
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Herkunft")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Koordinatenstatus
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "EinKoordinatenstatus")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.ZustaendigeStelle 'abgeändert: Vorher unter Punktstatus...
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "ZustaendigeStelle")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            ' Both types search "PunktObjekt" elements, but each in its own file (indices 2 and
            ' 4).
            Case Typ.UnterstuetzeAlkisPunktObjekte, Typ.AlkisObjekte
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "PunktObjekt")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Symbolcode
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Symbolcode")
                ' Symbol codes with no office entries get both "1" and "2", so they pass a filter
                ' for either office.
                For Each xml_objekt In Liste
                    If xml_objekt.Zuständige_Stellen.Count = 0 Then
                        xml_objekt.Zuständige_Stellen.Add("1")
                        xml_objekt.Zuständige_Stellen.Add("2")
                    End If
                Next
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Höhenstatus
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Höhenstatus")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Reflektorhöhen_bzw_Antennenhöhen
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Reflektorhoehe")
                ' Reflector entries lose their Bezeichnung, get Kennung "0" when empty, and their
                ' first office entry becomes a flag: "1" when it started with "Antenne", otherwise
                ' "0". An entry without any office entry gets "0" added and keeps it.
                For Each objekt In Liste
                    objekt.Bezeichnung = String.Empty
                    If objekt.Zuständige_Stellen.Count <= 0 Then objekt.Zuständige_Stellen.Add("0")
                    If String.IsNullOrEmpty(objekt.Kennung) Then objekt.Kennung = "0"
                    If objekt.Zuständige_Stellen(0).StartsWith("Antenne") Then
                        objekt.Zuständige_Stellen(0) = "1"
                    Else
                        objekt.Zuständige_Stellen(0) = "0"
                    End If
                Next objekt
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Prismen
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Prisma")
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
            Case Typ.Exzentren
                Liste = Ermittle_XML_Objekte(Globale_Objekte.Auswahlhilfe.XML_Liste(Auswahltyp), "Exzentrum")
                ' "seitlich" becomes "1" and any other first entry "0"; entries with no office
                ' entry stay empty and so pass every office filter.
                For Each objekt In Liste
                    If objekt.Zuständige_Stellen.Count > 0 Then
                        If objekt.Zuständige_Stellen(0) = "seitlich" Then
                            objekt.Zuständige_Stellen(0) = "1"
                        Else
                            objekt.Zuständige_Stellen(0) = "0"
                        End If
                    End If
                Next objekt
                Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = Liste
        End Select

        Return Liste
    End Function
    
    ''' <summary>
    ''' Walks exactly two levels below the document node and compares element names
    ''' case-insensitively after trimming. Each matching element that has children becomes one
    ''' object, and a Nothing document gives an empty list.
    ''' </summary>
    Private Shared Function Ermittle_XML_Objekte(ByVal XML As XmlDocument, ByVal Objektname As String) As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)
        Dim Xml_Objekte_Liste As New List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)

        If XML Is Nothing Then
            Return Xml_Objekte_Liste
        End If

        Objektname = Objektname.ToLower.Trim

        For Each xmlknoten As XmlNode In XML.ChildNodes
            If xmlknoten.HasChildNodes Then
                For Each xmlunterknoten As XmlNode In xmlknoten.ChildNodes
                    ' An exception while reading one element skips only that element; the loop
                    ' continues with the next.
                    Try
                        If xmlunterknoten.HasChildNodes AndAlso xmlunterknoten.Name.ToLower.Trim = Objektname Then
                            'xmlunterknoten: Abmarkungsart
                            Dim tmpListenObjekt As New Globale_Objekte.Auswahlhilfe.XML_Objekt
                            For Each xmlsubunterknoten As XmlNode In xmlunterknoten.ChildNodes
                                ' A later bezeichner/name or kennung/wert child overwrites the
                                ' earlier value, while each zustaendigestelle/id child is
                                ' appended; other children are ignored.
                                If xmlsubunterknoten.Name.ToLower = "bezeichner" OrElse xmlsubunterknoten.Name.ToLower = "name" Then
                                    tmpListenObjekt.Bezeichnung = xmlsubunterknoten.InnerText
                                ElseIf xmlsubunterknoten.Name.ToLower = "kennung" OrElse xmlsubunterknoten.Name.ToLower = "wert" Then
                                    tmpListenObjekt.Kennung = xmlsubunterknoten.InnerText
                                ElseIf xmlsubunterknoten.Name.ToLower = "zustaendigestelle" OrElse xmlsubunterknoten.Name.ToLower = "id" Then
                                    tmpListenObjekt.Zuständige_Stellen.Add(xmlsubunterknoten.InnerText)
                                End If
                                ' For symbol codes, kataster true adds "1" and topografie true
                                ' adds "2", and each false adds "0". Example: kataster true,
                                ' topografie false gives ["1","0"], matching filters 1 and 0.
                                If Objektname = "symbolcode" Then
                                    If xmlsubunterknoten.Name.ToLower = "kataster" Then
                                        If xmlsubunterknoten.InnerText.ToLower = "true" Then 'Boolean!
                                            tmpListenObjekt.Zuständige_Stellen.Add("1")
                                        Else
                                            tmpListenObjekt.Zuständige_Stellen.Add("0")
                                        End If
                                    ElseIf xmlsubunterknoten.Name.ToLower = "topografie" Then
                                        If xmlsubunterknoten.InnerText.ToLower = "true" Then 'Boolean!
                                            tmpListenObjekt.Zuständige_Stellen.Add("2")
                                        Else
                                            tmpListenObjekt.Zuständige_Stellen.Add("0")
                                        End If
                                    End If
                                End If
                            Next
                            Xml_Objekte_Liste.Add(tmpListenObjekt)
                        End If
                    Catch Exc As Exception
                    End Try
                Next
            End If
        Next
        Return Xml_Objekte_Liste
    End Function

    ''' <summary>
    ''' The cache may hold a list already narrowed by Zuständige_Stelle_auswerten, which is returned
    ''' as is.
    ''' </summary>
    Public Shared Function XML_Liste_zu_Typ(ByVal Auswahltyp As Typ) As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)
        If Not Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) Is Nothing Then Return Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp)
        Return Lade_Auswahltyp(Auswahltyp)
    End Function

    ''' <summary>
    ''' Stores the office per type first, even for -1, which then leaves the list untouched.
    ''' Otherwise the caller's list object is emptied and refilled with items that have no office
    ''' entries or a numeric entry equal to the office, and that same object becomes the cache.
    ''' </summary>
    Public Shared Sub Zuständige_Stelle_auswerten(ByRef XML_Objekte As List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt), ByVal Auswahltyp As Typ, ByVal Zuständige_Stelle As Integer)
        Globale_Objekte.Auswahlhilfe.XML_letzte_zuständige_Stelle(Auswahltyp) = Zuständige_Stelle
        If Zuständige_Stelle = -1 Then Exit Sub
        Dim Quell_Liste As New List(Of Globale_Objekte.Auswahlhilfe.XML_Objekt)
        ' The copy is needed because the list passed in may be the cached list itself, and
        ' clearing it would otherwise empty the source being iterated.
        Quell_Liste.AddRange(XML_Objekte)

        XML_Objekte.Clear()
        XML_Objekte.TrimExcess()

        For Each xml_objekt In Quell_Liste
            If xml_objekt.Zuständige_Stellen.Count = 0 Then
                XML_Objekte.Add(xml_objekt)
            Else
                For Each s In xml_objekt.Zuständige_Stellen
                    ' IsNumeric comes first so non-numeric entries are skipped instead of being
                    ' compared with the integer. Example: " 2 " matches office 2, while "Antenne"
                    ' is skipped.
                    If IsNumeric(s) AndAlso s.Trim = Zuständige_Stelle Then
                        XML_Objekte.Add(xml_objekt)
                        Exit For
                    End If
                Next
            End If
        Next
        Globale_Objekte.Auswahlhilfe.XML_Objekt_Listen(Auswahltyp) = XML_Objekte
    End Sub

    ''' <summary>
    ''' Each value is also the index into XML_Liste, XML_Objekt_Listen and
    ''' XML_letzte_zuständige_Stelle, so values and file order must stay in step.
    ''' </summary>
    Public Enum Typ
        Abmarkungsarten = 0
        Genauigkeitsstufe = 1
        UnterstuetzeAlkisPunktObjekte = 2
        ZustaendigeStelle = 3
        AlkisObjekte = 4
        Herkunft = 5
        Koordinatenstatus = 6
        Symbolcode = 7
        Höhenstatus = 8
        Reflektorhöhen_bzw_Antennenhöhen = 9
        Prismen = 10
        Exzentren = 11
    End Enum

End Class
