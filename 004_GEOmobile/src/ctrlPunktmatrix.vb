Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports Nini
Imports NorbeTia.Formeln

Partial Public Class ctrlPunktmatrix : Inherits Control

#Region "Eigenschaften (Funktion)"

    ''' <summary>
    ''' Points shown on the map. After each reload in Punkte_neu_anordnen they are sorted ascending
    ''' by Punktnummer_Decimal, and Punktindex and the BinarySearch calls in
    ''' Linie_aus_Autograf_Generieren depend on that order. Every Linie refers to its points by
    ''' index into this list, so a reload or reorder leaves those indexes pointing at other points
    ''' until Linien_neu_auswerten finds them again.
    ''' </summary>
    Private _Punkte As New List(Of Punktmatrix.Punkt)
    ''' <summary>
    ''' Lines drawn over the points. Entries hold indexes into _Punkte, not point objects. Temporary
    ''' calculation lines live here too and are told apart by ist_temporäre_Linie_aus_Berechnung.
    ''' </summary>
    Private _Linien As New List(Of Punktmatrix.Linie)

    ''' <summary>
    ''' Search modes. Punktsuche and Liniensuche each set exactly one of the two to True.
    ''' </summary>
    Private _Liniensuche As Boolean = False
    Private _Punktsuche As Boolean = True

    ''' <summary>
    ''' Backing fields for the two line editing modes. The property setters keep them exclusive:
    ''' switching one on turns the other off, while switching one off leaves the other unchanged.
    ''' </summary>
    Private _Linienmodus_hinzu As Boolean = False
    Private _Linienmodus_löschen As Boolean = False

    Public Linienart_aktuell_bei_Hinzu As String = ""
    ''' <summary>
    ''' Lines the user removed, the most recent last. Rückgängig_letzte_gelöschte_Linie restores
    ''' from the end, Linien_Änderungen_speichern deletes the entries with a Datenbank_ID above 0
    ''' from the database, and ReInit empties the list.
    ''' </summary>
    Private _Linien_Löschen_Cache As New List(Of Punktmatrix.Linie)

    ''' <summary>
    ''' Line type given to lines created by point picking. Linien_Änderungen_speichern does not
    ''' write lines of this type to the database.
    ''' </summary>
    Public Const Linienart_Punktwahl As String = "punktwahl"

    ''' <summary>
    ''' Setting True clears Linienmodus_löschen. Setting False leaves it as it was.
    ''' </summary>
    Public Property Linienmodus_hinzu As Boolean
        Get
            Return _Linienmodus_hinzu
        End Get
        Set(value As Boolean)
            _Linienmodus_hinzu = value
            If value Then _Linienmodus_löschen = False
        End Set
    End Property

    ''' <summary>
    ''' Mirror of Linienmodus_hinzu: setting True clears the add mode.
    ''' </summary>
    Public Property Linienmodus_löschen As Boolean
        Get
            Return _Linienmodus_löschen
        End Get
        Set(value As Boolean)
            _Linienmodus_löschen = value
            If value Then _Linienmodus_hinzu = False
        End Set
    End Property

#End Region

#Region "Eigenschaften (Design)"

    ''' <summary>
    ''' Creates the back buffer once, sized to the parent at that moment, and records that size as
    ''' the base for all zoom sizes (Width_Grafik = base width * (Zoom_Faktor + 1)). Nothing happens
    ''' while bmp already exists or while the control has no parent, so a later parent resize does
    ''' not change the base size through this method.
    ''' </summary>
    Public Sub Aktualisiere_Größe()
        If bmp Is Nothing AndAlso Not Parent_Touchpanel() Is Nothing Then
            GC_Release(100, 25)

            bmp = New Bitmap(Parent.Width, Parent.Height, PixelFormat.Format32bppRgb)

            _picGrafik_start_width = Parent.Width

            _picGrafik_start_height = Parent.Height
        End If
    End Sub

    Private _picGrafik_start_width As Integer
    Private _picGrafik_start_height As Integer
    ''' <summary>
    ''' Base point diameter. Anzeige_neu_aufbauen sets Zentrum_Add = Ausgangsgröße * Zoom_Faktor /
    ''' 2, so with the value 2 the point radius in pixels equals the zoom, e.g. 3 pixels at zoom 3.
    ''' </summary>
    Private Ausgangsgröße As Double = 2.0
    Public Zoom_Faktor As Double = 1.0
    Public Zoomschritt As Double = 0.5

    ''' <summary>
    ''' Point radius and diameter in pixels, recomputed on each display rebuild. Once
    ''' Zentrum_Add_doppelt exceeds Punkt_Maximalgröße, the point helpers switch to the fixed radius
    ''' Punkt_Maximalgröße_halb.
    ''' </summary>
    Public Zentrum_Add As Double = Ausgangsgröße / 2.0
    Public Zentrum_Add_doppelt As Double = Ausgangsgröße

    ''' <summary>
    ''' Scroll offset in graphic pixels. Every drawing helper subtracts it from projected positions
    ''' to get window coordinates, and Mausposition adds it to mouse positions to get graphic
    ''' coordinates.
    ''' </summary>
    Private Scroll_X As Integer = 0
    Private Scroll_Y As Integer = 0

    ''' <summary>
    ''' A mouse move counts as scrolling only after the time measured by Klick_Dauer exceeds this
    ''' many milliseconds.
    ''' </summary>
    Private Scrollmodus_Aktivieren_Dauer_ms As Integer = 200
    ''' <summary>
    ''' Two corner points of the zoom rectangle. Every assignment to Zoom_Bereich_Modus resets both
    ''' to Point.Empty, whether the mode is switched on or off.
    ''' </summary>
    Private Zoom_Bereich_Punkte(1) As Point
    Private _Zoom_Bereich_Modus As Boolean = False

    Public Property Zoom_Bereich_Modus As Boolean
        Get
            Return _Zoom_Bereich_Modus
        End Get
        Set(value As Boolean)
            _Zoom_Bereich_Modus = value
            Zoom_Bereich_Punkte(0) = Point.Empty
            Zoom_Bereich_Punkte(1) = Point.Empty
        End Set
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy. Callers that add, remove or reorder entries change what
    ''' is drawn and can break the sort order and line indexes this control relies on.
    ''' </summary>
    Public ReadOnly Property Punkte As List(Of Punktmatrix.Punkt)
        Get
            Return _Punkte
        End Get
    End Property

    Public ReadOnly Property Linien As List(Of Punktmatrix.Linie)
        Get
            Return _Linien
        End Get
    End Property

    Private _Punktwahl_Anzahl As Integer = 0

    Public Property Punktwahl_Anzahl As Integer
        Get
            Return _Punktwahl_Anzahl
        End Get
        Set(Anzahl As Integer)
            _Punktwahl_Anzahl = Anzahl
        End Set
    End Property

    Private _Punktwahl_Linien_ziehen As Boolean = False

    Public Property Punktwahl_Linien_ziehen As Boolean
        Get
            Return _Punktwahl_Linien_ziehen
        End Get
        Set(linien_ziehen As Boolean)
            _Punktwahl_Linien_ziehen = linien_ziehen
        End Set
    End Property

    ''' <summary>
    ''' IDs of the points picked so far, in picking order. Punktwahl_neu_zeichnen turns them into
    ''' marked and confirmed flags.
    ''' </summary>
    Public Punktwahl_bisher_selektiert_IDs As New List(Of Integer)

    Private Color_markiert_und_bestätigt As Color = Color.DarkOrange
    Private Color_markiert As Color = Color.Red
    Private Color_normal As Color = Color.Black
    ''' <summary>
    ''' Red with 254 in its red channel, so it differs in value from Color_markiert (Color.Red). The
    ''' Farbe = Color_markiert tests in the point and symbol helpers therefore do not treat new
    ''' points as selected.
    ''' </summary>
    Private Color_neu As Color = Color.FromArgb(254, 0, 0)
    Private Color_Text As Color = Color.DarkViolet
    Private Color_Text_neu As Color = Color.DarkRed

    Private Text_PNR_Offset_X As Integer = 2
    Private Text_PNR_Offset_Y As Integer = 2

    ''' <summary>
    ''' When True, Punkte_zeichnen and Linien_Zeichnen draw every item. When False, they draw only
    ''' items whose own Update flag is set, and they clear that flag on the items they handle.
    ''' </summary>
    Private _Update_alles As Boolean = True

    Public Property Update_alles As Boolean
        Get
            Return _Update_alles
        End Get
        Set
            _Update_alles = Value
        End Set
    End Property

    Private _Punktnummern_anzeigen As Boolean = False

    Public Property Punktnummern_anzeigen As Boolean
        Get
            Return _Punktnummern_anzeigen
        End Get
        Set(anzeigen As Boolean)
            _Punktnummern_anzeigen = anzeigen
        End Set
    End Property

    Private _Punktnummern_Anzahl_Stellen As Integer = 0

    ''' <summary>
    ''' Number of trailing digits shown for point numbers. A value of 0, or any negative value
    ''' (stored as 0), shows the full number. With 3, the number 12345 is drawn as 345 through
    ''' Strings.Right.
    ''' </summary>
    Public Property Punktnummern_Anzahl_Stellen As Integer
        Get
            Return _Punktnummern_Anzahl_Stellen
        End Get
        Set(value As Integer)
            If value > 0 Then
                _Punktnummern_Anzahl_Stellen = value
            Else
                _Punktnummern_Anzahl_Stellen = 0
            End If
        End Set
    End Property

    Private _auch_alternative_LSTs_verwenden As Boolean = True

    Public Property auch_alternative_LSTs_verwenden As Boolean
        Get
            Return _auch_alternative_LSTs_verwenden
        End Get
        Set(allelsts As Boolean)
            _auch_alternative_LSTs_verwenden = allelsts
        End Set
    End Property

    Private _Altpunkte_anzeigen As Boolean = True

    Public Property Altpunkte_anzeigen As Boolean
        Get
            Return _Altpunkte_anzeigen
        End Get
        Set(altpunkte_anzeigen As Boolean)
            _Altpunkte_anzeigen = altpunkte_anzeigen
        End Set
    End Property

    Private _Neupunkte_anzeigen As Boolean = True

    Public Property Neupunkte_anzeigen As Boolean
        Get
            Return _Neupunkte_anzeigen
        End Get
        Set(neupunkte_anzeigen As Boolean)
            _Neupunkte_anzeigen = neupunkte_anzeigen
        End Set
    End Property

    ''' <summary>
    ''' When True, the next Punkte_neu_anordnen rebuilds _Punkte from the list passed to ReInit,
    ''' picks the cluster, sorts and re-evaluates the lines. It then resets the flag, so later calls
    ''' only reproject the existing points.
    ''' </summary>
    Public Property Punkte_aus_Punktspeicher_ermitteln As Boolean
        Get
            Return _Punkte_aus_Punktspeicher_ermitteln
        End Get
        Set(value As Boolean)
            _Punkte_aus_Punktspeicher_ermitteln = value
        End Set
    End Property

#End Region

#Region "Eigenschaften (GeoInt)"

    ''' <summary>
    ''' Raised with the chosen point and the shown points inside the search box around it, nearest
    ''' first. Springe_zu_PNR raises it with Nothing as the list.
    ''' </summary>
    Public Event Punkt_gewählt(P As Punktmatrix.Punkt, Punkte_im_Umkreis As List(Of Punktmatrix.Punkt))
    Public Event Punkt_abgewählt(P As Punktmatrix.Punkt)

    Public Event Linie_gewählt(L As Punktmatrix.Linie)
    Public Event Linie_abgewählt(L As Punktmatrix.Linie)

    ''' <summary>
    ''' Source points handed to ReInit. The reference is kept, and Punkte_neu_anordnen reads it on
    ''' each reload.
    ''' </summary>
    Private _GeoInt_Punkte As List(Of Punkt)

    Private _Standard_LST As String = ""
    Private _Standard_HST As String = ""

    ''' <summary>
    ''' Lets ReInit reset Zoom_Faktor to 1 on its first call only, so later reinitialisations keep
    ''' the current zoom.
    ''' </summary>
    Private _Größe_einmalig_initialisiert As Boolean = False
    Private _Farbe_anhand_DES As Boolean = False

    Private _Punktwahl_Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn

    ''' <summary>
    ''' Reads the display settings from the INI again and stores the new source points. The point
    ''' list is rebuilt here only when Letzte_Zoomstufe_wiederhergestellt is True; otherwise the new
    ''' points are loaded when Punkte_neu_anordnen next runs with Punkte_aus_Punktspeicher_ermitteln
    ''' set.
    ''' </summary>
    Public Sub ReInit(ByVal Punkte As List(Of Punkt), Optional ByVal Letzte_Zoomstufe_wiederhergestellt As Boolean = False, Optional Punktwahl_Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn)

        Punkt_Maximalgröße = INI_Wert_lesen(INIWert.Grafik_Punkt_Maximalgröße)
        Linie_Maximalbreite = INI_Wert_lesen(INIWert.Grafik_Linie_Maximalbreite)
        Text_Minimalgröße = INI_Wert_lesen(INIWert.Grafik_Text_Minimalgröße)
        ' Colouring by DES is on only when the INI value is exactly "1".
        _Farbe_anhand_DES = INI_Wert_lesen(INIWert.Grafik_Farbe_anhand_DES) = "1"
        ' The quotient is a Double. Assigning it to the Integer field rounds halves to even, so a
        ' maximum size of 9 gives 4.5 and then 4.
        Punkt_Maximalgröße_halb = Punkt_Maximalgröße / 2

        If _Größe_einmalig_initialisiert = False Then
            Zoom_Faktor = 1
            _Größe_einmalig_initialisiert = True
        End If

        _Punktwahl_Berechnungsart = Punktwahl_Berechnungsart

        ' Old lines are dropped because their indexes refer to the previous point list. The delete
        ' cache goes too, so an undo cannot bring back a line from the earlier data.
        _Linien.Clear()
        _Linien.TrimExcess()
        _Linien_Löschen_Cache.Clear()
        _Linien_Löschen_Cache.TrimExcess()

        ' Standard LST and HST are taken from Parameter only once the forms have finished loading,
        ' and any exception keeps the previous values. Each Punktmatrix.Punkt receives them, and a
        ' point without a position for them (Lage_zu_aktuellen_LSTs_gefunden False) is not shown.
        Try
            If Forms_laden_abgeschlossen = True Then
                _Standard_LST = Parameter.LST
                _Standard_HST = Parameter.HST
            End If
        Catch ex As Exception
        End Try

        _GeoInt_Punkte = Punkte

        If Letzte_Zoomstufe_wiederhergestellt = True Then
            Punkte_neu_anordnen()
        End If
    End Sub

    ''' <summary>
    ''' Twice the common coordinate-per-pixel factor, set in Punkte_neu_anordnen. Drawing code
    ''' divides radii and widths given in coordinate units by this field to get pixels.
    ''' </summary>
    Private _Maßstab_je_Pixel As Double = 0.0

    Private _Koordinate_zu_Pixel_Faktor_X As Double
    Private _Koordinate_zu_Pixel_Faktor_Y As Double
    Private _Mittelpunkt_Koordinaten_X As Double
    Private _Mittelpunkt_Koordinaten_Y As Double
    Private _picGrafik_Width_halbe As Double
    Private _picGrafik_Height_halbe As Double
    ''' <summary>
    ''' Multiplier applied to every projected offset from the centre, so the points fill only part
    ''' of the enlarged graphic. Punkte_neu_anordnen sets it to 0.375.
    ''' </summary>
    Private _Mittelpunkt_Annäherung As Double

    Private _Punkte_aus_Punktspeicher_ermitteln As Boolean = True

    ''' <summary>
    ''' Coordinate units per pixel after the multiplier. With a factor of 2 from
    ''' Punkte_neu_anordnen, the field holds 4 and this returns 4 / (0.375 * 2) = 5.33. Before the
    ''' first arrangement both fields are 0 and the result is NaN.
    ''' </summary>
    Public ReadOnly Property Maßstab_je_Pixel As Double
        Get
            Return _Maßstab_je_Pixel / (_Mittelpunkt_Annäherung * 2)
        End Get
    End Property

    ''' <summary>
    ''' Maps survey coordinates to graphic pixels. The Y coordinate drives the horizontal axis and
    ''' the X coordinate the vertical axis, pointing up, so _Mittelpunkt_Koordinaten_X holds the
    ''' centre of the Y values. Example: half width 500, centre 1000, factor 2: Y 1200 gives 500 +
    ''' 200 / 2 * 0.375 = 537.5, and an X value equal to its centre gives exactly the half height.
    ''' </summary>
    Private Sub Koordinaten_zu_Grafikposition(ByVal X_Koordinate As Double, ByVal Y_Koordinate As Double, ByRef X_Grafik As Double, ByRef Y_Grafik As Double)

        X_Grafik = _picGrafik_Width_halbe + (Y_Koordinate - _Mittelpunkt_Koordinaten_X) / _Koordinate_zu_Pixel_Faktor_X * _Mittelpunkt_Annäherung
        Y_Grafik = _picGrafik_Height_halbe - (X_Koordinate - _Mittelpunkt_Koordinaten_Y) / _Koordinate_zu_Pixel_Faktor_Y * _Mittelpunkt_Annäherung
    End Sub

    ''' <summary>
    ''' Rotates a pixel point about a centre by an angle in degrees and rounds the result with CInt.
    ''' Example: (1, 0) around (0, 0) by 90 gives (0, 1). An angle of exactly 0 returns the point
    ''' unchanged.
    ''' </summary>
    Private Shared Function PunktUmZentrumRotieren(ByVal QuellPunkt As Point, ByVal Zentrum As Point, ByVal WinkelInGrad As Double) As Point
        If WinkelInGrad = 0 Then Return QuellPunkt

        Dim WinkelInRadians As Double = Math.PI / 180 * WinkelInGrad
        Dim cosinus As Double = Math.Cos(WinkelInRadians)
        Dim sinus As Double = Math.Sin(WinkelInRadians)

        ' Verschiebung des Ursprungspunktes
        Return New Point() With {.X = CInt(cosinus * (QuellPunkt.X - Zentrum.X) - sinus * (QuellPunkt.Y - Zentrum.Y) + Zentrum.X),
                                 .Y = CInt(sinus * (QuellPunkt.X - Zentrum.X) + cosinus * (QuellPunkt.Y - Zentrum.Y) + Zentrum.Y)}
    End Function

    ''' <summary>
    ''' Rebuilds the projection of all points. It saves the marked and confirmed IDs, reloads and
    ''' filters the list when Punkte_aus_Punktspeicher_ermitteln is set, derives one scale from the
    ''' coordinate extent, gives every point new pixel positions and puts the saved flags back. It
    ''' does nothing until the forms have finished loading, and any exception is shown in a dialog
    ''' while the cursor is reset in Finally.
    ''' </summary>
    Public Sub Punkte_neu_anordnen()
        If Forms_laden_abgeschlossen = False Then Exit Sub

        Dim Stoppuhr As New Stopwatch

        Stoppuhr.Start()

        Try
            Cursor_Waitcursor()

            ' Flags are saved by PunktID because a reload replaces the Punkt objects, so the old
            ' objects cannot carry them over.
            Dim markierte_IDs, bestätigte_IDs As New List(Of Integer)

            For i = 0 To _Punkte.Count - 1
                If _Punkte(i).Markiert_readonly = True Then markierte_IDs.Add(_Punkte(i).PunktID)
                If _Punkte(i).Punktwahl_markiert_und_bestätigt_readonly = True Then bestätigte_IDs.Add(_Punkte(i).PunktID)
            Next

            ' Clearing the list also flags the samples of Punkt_zu_PNR for rebuilding, since they
            ' hold positions in the old list.
            If _Punkte_aus_Punktspeicher_ermitteln = True Then
                _Punkte.Clear()
                _Punkt_zu_PNR_Cache_neu_aufbauen = True
            End If

            If _GeoInt_Punkte IsNot Nothing AndAlso _GeoInt_Punkte.Count > 0 Then
                If _Punkte_aus_Punktspeicher_ermitteln = True Then
                    For i = 0 To _GeoInt_Punkte.Count - 1
                        ' Points without a position for the current LST are left out entirely.
                        Dim p As New Punktmatrix.Punkt(_GeoInt_Punkte(i), _Standard_LST, _Standard_HST, _auch_alternative_LSTs_verwenden, _Farbe_anhand_DES)
                        If p.Lage_zu_aktuellen_LSTs_gefunden = True Then _Punkte.Add(p)
                    Next

                    Dim bereiche As New List(Of Bereich)

                    ' Groups points into clusters: a point joins the first cluster whose first
                    ' point lies less than 10000 away in both X and Y, otherwise it starts a new
                    ' one. Example: (0, 0), (5000, 5000) and (20000, 0) give two clusters, the
                    ' first with two points. Only one cluster is kept below, so points far away
                    ' from the rest do not widen the extent used for the scale.
                    If _Punkte.Count > 0 Then
                        Dim bereich As New Bereich
                        bereich.Punkte.Add(_Punkte(0))
                        bereiche.Add(bereich)

                        If _Punkte.Count > 1 Then
                            For i = 1 To _Punkte.Count - 1
                                Dim punkt_in_bereich_vorhanden As Boolean = False

                                For n = 0 To bereiche.Count - 1
                                    ' Distances are measured to the first point of a cluster, not
                                    ' its centre, so two members of one cluster can lie almost
                                    ' 20000 apart.
                                    If Math.Abs(bereiche(n).Punkte(0).X - _Punkte(i).X) < 10000 AndAlso Math.Abs(bereiche(n).Punkte(0).Y - _Punkte(i).Y) < 10000 Then
                                        bereiche(n).Punkte.Add(_Punkte(i))
                                        punkt_in_bereich_vorhanden = True
                                        Exit For
                                    End If
                                Next

                                If punkt_in_bereich_vorhanden = False Then
                                    Dim bereich_neu As New Bereich
                                    bereich_neu.Punkte.Add(_Punkte(i))
                                    bereiche.Add(bereich_neu)
                                End If
                            Next
                        End If

                        ' The largest cluster wins, ties going to the earlier one. When
                        ' calculation zoom points are set, the first cluster holding all of them
                        ' is taken instead; if none does, sel_bereich stays Nothing and the
                        ' unfiltered list is kept.
                        Dim sel_bereich As Bereich = bereiche(0)

                        If bereiche.Count > 0 Then
                            ' Größten Punktbereich selektieren
                            For i = 1 To bereiche.Count - 1
                                If bereiche(i).Punkte.Count > sel_bereich.Punkte.Count Then
                                    sel_bereich = bereiche(i)
                                End If
                            Next

                            If Berechnungszoom_zu_berücksichtigende_Punkte.Count > 0 Then
                                ' Punktbereich berücksichtigen, der alle Berechnungspunkte enthält
                                sel_bereich = Nothing

                                Try
                                    For i = 0 To bereiche.Count - 1
                                        Dim anzahl_gefunden = 0

                                        For n = 0 To Berechnungszoom_zu_berücksichtigende_Punkte.Count - 1
                                            Dim gefunden As Boolean = False

                                            For w = 0 To bereiche(i).Punkte.Count - 1
                                                If bereiche(i).Punkte(w).Punktnummer_Decimal = Berechnungszoom_zu_berücksichtigende_Punkte(n) Then
                                                    gefunden = True
                                                    anzahl_gefunden += 1
                                                    Exit For
                                                End If
                                            Next

                                            If gefunden = False Then ' Alle müssen vorhanden sein
                                                Exit For
                                            End If
                                        Next

                                        ' A cluster counts only if every calculation point was
                                        ' found in it; the inner loop stops at the first missing
                                        ' number.
                                        If anzahl_gefunden = Berechnungszoom_zu_berücksichtigende_Punkte.Count Then ' Gesuchter Punktbereich gefunden
                                            sel_bereich = bereiche(i)
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                    Fehler_Log_Datei_schreiben(ex, "Fehler bei der Ermittlung des anzuzeigenden Punktbereichs (Berechnungszoom)!", False)
                                End Try
                            End If
                        End If

                        ' _Punkte is replaced by the members of the chosen cluster; the points of
                        ' all other clusters are no longer shown or searchable.
                        If sel_bereich IsNot Nothing Then
                            _Punkte.Clear()
                            _Punkte.AddRange(sel_bereich.Punkte)
                        End If
                    End If

                    ' Sorting makes the list usable for BinarySearch. It runs only after a reload;
                    ' a plain reprojection keeps the existing order.
                    _Punkte.Sort(Function(p1, p2) p1.Punktnummer_Decimal.CompareTo(p2.Punktnummer_Decimal))
                End If

                ' Extent of the LST coordinates of the kept points, the basis for the scale and
                ' the centre of the projection.
                Dim KCenter_Y_min As Double = Double.MaxValue
                Dim KCenter_Y_max As Double = Double.MinValue
                Dim KCenter_X_min As Double = Double.MaxValue
                Dim KCenter_X_max As Double = Double.MinValue

                For i = 0 To _Punkte.Count - 1
                    If _Punkte(i).X_Koordinate_LST < KCenter_X_min Then KCenter_X_min = _Punkte(i).X_Koordinate_LST
                    If _Punkte(i).X_Koordinate_LST > KCenter_X_max Then KCenter_X_max = _Punkte(i).X_Koordinate_LST
                    If _Punkte(i).Y_Koordinate_LST < KCenter_Y_min Then KCenter_Y_min = _Punkte(i).Y_Koordinate_LST
                    If _Punkte(i).Y_Koordinate_LST > KCenter_Y_max Then KCenter_Y_max = _Punkte(i).Y_Koordinate_LST
                Next

                ' Width comes from the Y coordinates and height from the X coordinates, matching
                ' the swapped axes in Koordinaten_zu_Grafikposition.
                Dim Breite_lang As Double = KCenter_Y_max - KCenter_Y_min
                Dim Höhe_lang As Double = KCenter_X_max - KCenter_X_min

                _Mittelpunkt_Koordinaten_X = (KCenter_Y_min + KCenter_Y_max) / 2
                _Mittelpunkt_Koordinaten_Y = (KCenter_X_min + KCenter_X_max) / 2

                _Mittelpunkt_Annäherung = 0.375

                Dim W_Grafik, H_Grafik As Double

                ' Only while both sizes are still 0, before any display rebuild, is the graphic
                ' size derived here; afterwards Anzeige_neu_aufbauen sets Width_Grafik and
                ' Height_Grafik.
                If Width_Grafik = 0 AndAlso Height_Grafik = 0 Then
                    Width_Grafik = _picGrafik_start_width * (Zoom_Faktor + 1)
                    Height_Grafik = _picGrafik_start_height * (Zoom_Faktor + 1)
                End If

                W_Grafik = Width_Grafik
                H_Grafik = Height_Grafik

                _picGrafik_Width_halbe = W_Grafik / 2
                _picGrafik_Height_halbe = H_Grafik / 2

                ' Coordinate units per pixel on each axis. Example: an extent 2000 wide over 1000
                ' pixels gives 2, an extent 1000 high over 800 pixels gives 1.25.
                _Koordinate_zu_Pixel_Faktor_X = Breite_lang / W_Grafik
                _Koordinate_zu_Pixel_Faktor_Y = Höhe_lang / H_Grafik

                ' A zero extent on one axis takes the other axis' factor. A single point, zero on
                ' both, falls back to 0.01, so the projection never divides by zero.
                If _Koordinate_zu_Pixel_Faktor_X = 0 Then _Koordinate_zu_Pixel_Faktor_X = If(_Koordinate_zu_Pixel_Faktor_Y = 0, 0.01, _Koordinate_zu_Pixel_Faktor_Y)
                If _Koordinate_zu_Pixel_Faktor_Y = 0 Then _Koordinate_zu_Pixel_Faktor_Y = If(_Koordinate_zu_Pixel_Faktor_X = 0, 0.01, _Koordinate_zu_Pixel_Faktor_X)

                ' Both axes take the larger factor, giving equal scale in X and Y with the whole
                ' extent fitting; in the example above both become 2.
                If _Koordinate_zu_Pixel_Faktor_X > _Koordinate_zu_Pixel_Faktor_Y Then
                    _Koordinate_zu_Pixel_Faktor_Y = _Koordinate_zu_Pixel_Faktor_X
                Else
                    _Koordinate_zu_Pixel_Faktor_X = _Koordinate_zu_Pixel_Faktor_Y
                End If

                ' Stored as twice the factor. Maßstab_je_Pixel divides it by 2 *
                ' _Mittelpunkt_Annäherung to report units per pixel.
                _Maßstab_je_Pixel = _Koordinate_zu_Pixel_Faktor_X * 2

                ' Restoring stops looking up IDs once both saved lists are empty, so most points
                ' skip the Contains calls when only a few were marked.
                Dim markierte_aktiv As Boolean
                markierte_aktiv = True

                For i = 0 To _Punkte.Count - 1
                    ' Punkte töpfern, sodass der Mittelpunkt wirklich in der Mitte ist
                    With _Punkte(i)
                        'Skaliere auf Bildschirmgröße
                        Koordinaten_zu_Grafikposition(.X_Koordinate_LST, .Y_Koordinate_LST, .X, .Y)

                        If markierte_aktiv = True Then
                            If markierte_IDs.Contains(.PunktID) = True Then
                                .Markiert = True
                                markierte_IDs.Remove(.PunktID)
                            End If

                            If bestätigte_IDs.Contains(.PunktID) = True Then
                                .Punktwahl_markiert_und_bestätigt = True
                                bestätigte_IDs.Remove(.PunktID)
                            End If

                            If markierte_IDs.Count = 0 AndAlso bestätigte_IDs.Count = 0 Then markierte_aktiv = False
                        End If
                    End With
                Next
            End If

            ' Lines are rebuilt only after a reload, as only then have the point indexes changed.
            If _Punkte_aus_Punktspeicher_ermitteln = True Then
                Linien_neu_auswerten()
            End If

            _Punkte_aus_Punktspeicher_ermitteln = False

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Neuanordnung der Punkte!")
        Finally
            Cursor_Default()
        End Try

        Stoppuhr.Stop()
        Stoppuhr.Stop()
    End Sub

    Private _Rotation As Double = 0.0

    ''' <summary>
    ''' Setting a rotation forces a full redraw: it lifts the paint suppression flag, marks
    ''' everything for update, reprojects the points and invalidates.
    ''' </summary>
    Public Property Rotation() As Double
        Get
            Return _Rotation
        End Get
        Set(Wert As Double)
            _Rotation = Wert
            _paint_läuft = False
            Update_alles = True
            Punkte_neu_anordnen()
            Invalidate()
        End Set
    End Property

#End Region

#Region "Zoom-Funktion"

    ''' <summary>
    ''' Upper bound for Zoom_Faktor. Anzeige_neu_aufbauen clamps to it and Zoom_Optimal starts its
    ''' search there.
    ''' </summary>
    Public Shared ReadOnly Property Max_Zoom_Faktor() As Double
        Get
            Return 2000.0
        End Get
    End Property

    ''' <summary>
    ''' Steps of 0.5 below zoom 10 and 10 percent of the current zoom from 10 on: from 20 the step
    ''' is 2, giving 22.
    ''' </summary>
    Private Sub Zoomschritt_aktualisieren()
        If Zoom_Faktor < 10 Then
            Zoomschritt = 0.5
        Else
            Zoomschritt = Zoom_Faktor / 10.0
        End If
    End Sub

    ''' <summary>
    ''' Exits only at exactly the maximum. A step that overshoots, e.g. 1900 + 190, is clamped back
    ''' to 2000 by Anzeige_neu_aufbauen.
    ''' </summary>
    Public Sub Zoom_vergrößern()
        If Zoom_Faktor = Max_Zoom_Faktor Then Exit Sub

        Zoomschritt_aktualisieren()

        Zoom_Faktor += Zoomschritt

        Anzeige_neu_aufbauen()
    End Sub

    ''' <summary>
    ''' Exits only at exactly 1. From 1.5 the 0.5 step reaches 1; from 1.2 it would reach 0.7, which
    ''' Anzeige_neu_aufbauen raises to 1.
    ''' </summary>
    Public Sub Zoom_verkleinern()
        If Zoom_Faktor = 1 Then Exit Sub

        Zoomschritt_aktualisieren()

        Zoom_Faktor -= Zoomschritt

        Anzeige_neu_aufbauen()
    End Sub

    ''' <summary>
    ''' Size of the whole zoomed graphic in pixels, (Zoom_Faktor + 1) times the base size: at zoom 1
    ''' with an 800 pixel wide parent it is 1600. Punkte_neu_anordnen centres the projection on half
    ''' of it.
    ''' </summary>
    Private _Width_Grafik As Long

    Private Property Width_Grafik As Long
        Get
            Return _Width_Grafik
        End Get
        Set(value As Long)
            _Width_Grafik = value
        End Set
    End Property

    Private _Height_Grafik As Long

    Private Property Height_Grafik As Long
        Get
            Return _Height_Grafik
        End Get
        Set(value As Long)
            _Height_Grafik = value
        End Set
    End Property

    Private _Anzeige_bereits_initialisiert As Boolean = False

    ''' <summary>
    ''' Applies Zoom_Faktor: clamps it to 1 through 2000, sets the point radius, resizes the graphic
    ''' and the scroll range of the parent panel, then reprojects all points and invalidates. The
    ''' body runs only while _Anzeige_bereits_initialisiert is False, and the flag is set to False
    ''' at the end; any exception is shown in a dialog.
    ''' </summary>
    Public Sub Anzeige_neu_aufbauen()
        If Not _Anzeige_bereits_initialisiert Then
            Try
                If Zoom_Faktor > Max_Zoom_Faktor Then Zoom_Faktor = Max_Zoom_Faktor
                If Zoom_Faktor < 1 Then Zoom_Faktor = 1

                ' With Ausgangsgröße 2 this makes Zentrum_Add equal to the zoom: zoom 4 gives
                ' radius 4 and diameter 8.
                Zentrum_Add = Ausgangsgröße * Zoom_Faktor / 2.0
                Zentrum_Add_doppelt = Zentrum_Add * 2

                _paint_läuft = True

                Width_Grafik = _picGrafik_start_width * (Zoom_Faktor + 1)
                Height_Grafik = _picGrafik_start_height * (Zoom_Faktor + 1)

                ' The panel's scroll range follows the new graphic size so its whole area can be
                ' reached.
                Parent_Touchpanel().Scrolling_X_Maximum = Width_Grafik
                Parent_Touchpanel().Scrolling_Y_Maximum = Height_Grafik

                _paint_läuft = False
                Update_alles = True
                ' Reprojecting here places the points in the resized graphic; the scroll position
                ' itself is not changed by this method.
                Punkte_neu_anordnen()

                Invalidate()
            Catch ex As Exception
                Fehlerdialog(ex, "Fehler beim Neuaufbau der Anzeige!")
            End Try
        End If

        _Anzeige_bereits_initialisiert = False
    End Sub

#End Region

#Region "Selektion"

    ''' <summary>
    ''' Unmarks every marked point and line and raises Punkt_abgewählt or Linie_abgewählt for each
    ''' one that was actually marked.
    ''' </summary>
    Public Sub Selektion_Aufheben()

        If _Punkte.Count > 0 Then
            For i = _Punkte.Count - 1 To 0 Step -1
                If _Punkte(i).Markiert_readonly = True Then
                    _Punkte(i).Markiert = False
                    RaiseEvent Punkt_abgewählt(_Punkte(i))
                End If
            Next
        End If

        If _Linien.Count > 0 Then
            For i = 0 To _Linien.Count - 1
                If _Linien(i).Markiert = True Then
                    _Linien(i).Markiert = False
                    RaiseEvent Linie_abgewählt(_Linien(i))
                End If
            Next
        End If
    End Sub

#End Region

#Region "Punkt-/Linien- und Sektoren-Suche"

    ''' <summary>
    ''' Returns the index of the shown point nearest to (X, Y) in graphic pixels, or -1 when no
    ''' shown point lies inside DrawingRectangle. Squared distances are compared, which gives the
    ''' same order as real distances without a square root: distances 3 and 4 compare as 9 and 16.
    ''' </summary>
    Private Function Punkt_vorhanden(ByVal X As Integer, ByVal Y As Integer) As Integer
        Dim Index As Integer = -1

        Try
            Dim Xdiff As Double
            Dim Ydiff As Double
            Dim Distanz As Double = Double.MaxValue

            For i = 0 To _Punkte.Count - 1
                With _Punkte(i)
                    ' ALT points are skipped while old data is hidden, and points of a
                    ' switched-off kind are skipped as in Punkte_zeichnen, so only points that can
                    ' be drawn can be hit.
                    If .ist_ALT_Punkt = True AndAlso AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then Continue For
                    If Not ((.ist_ALT_Punkt AndAlso _Altpunkte_anzeigen) OrElse (.ist_NEU_Punkt AndAlso _Neupunkte_anzeigen) OrElse .hat_ALT_und_NEU_Lage) Then Continue For

                    If DrawingRectangle.Contains(.X, .Y) Then
                        'Punkt relativ zu der Maus
                        Xdiff = .X - X
                        Ydiff = .Y - Y

                        'Waagrechtengleichung
                        Dim z As Double = Ydiff * Ydiff + Xdiff * Xdiff

                        If z < Distanz Then
                            Distanz = z
                            Index = i
                        End If
                    End If
                End With
            Next
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Ermittlung des nächsten Punktes!")
        End Try

        Return Index
    End Function

    ''' <summary>
    ''' Returns the index of the line whose segment between its first two points is nearest to (X,
    ''' Y), or -1 without lines. Database lines are ignored while old data is hidden. Arcs and
    ''' shapes are measured by that straight segment as well.
    ''' </summary>
    Private Function Linie_vorhanden(ByVal X As Integer, ByVal Y As Integer) As Integer
        Dim Index As Integer = -1

        Try
            Dim dist As Double = Double.MaxValue

            If _Linien.Count > 0 Then
                Dim dist_new As Double

                For i = _Linien.Count - 1 To 0 Step -1
                    If AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen AndAlso _Linien(i).Herkunft = Punktmatrix.Linie.mögliche_Herkunft.Datenbank Then Continue For

                    dist_new = Linienentfernung(X, Y, _Punkte(_Linien(i).Punkt_1_Index).X, _Punkte(_Linien(i).Punkt_1_Index).Y,
                                                    _Punkte(_Linien(i).Punkt_2_Index).X, _Punkte(_Linien(i).Punkt_2_Index).Y)

                    If dist_new < dist Then
                        dist = dist_new
                        Index = i
                    End If
                Next
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Ermittlung der nächsten Linie!")
        End Try

        Return Index
    End Function

    ''' <summary>
    ''' Distance from point c to the segment a-b. r is the position of c's projection along a-b as a
    ''' fraction of its length; between 0 and 1 the perpendicular distance is returned, otherwise
    ''' the distance to the nearer end. Example: c (0, 1), a (0, 0), b (2, 0): r = 0, ss = -0.5,
    ''' result 0.5 * 2 = 1.
    ''' </summary>
    Private Shared Function Linienentfernung(ByVal cx As Double, ByVal cy As Double, ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double) As Double
        Dim r As Double
        Dim s As Double
        Dim L As Double = (cx - ax) * (bx - ax) + (cy - ay) * (by - ay)
        s = (bx - ax) * (bx - ax) + (by - ay) * (by - ay)
        r = L / s

        ' If a and b coincide, L and s are both 0 and r is NaN; the range test then fails and the
        ' distance to an end point is returned.
        If r >= 0.0 AndAlso r <= 1.0 Then
            Dim ss As Double = ((ay - cy) * (bx - ax) - (ax - cx) * (by - ay)) / s
            Return Math.Abs(ss) * Math.Sqrt(s)
        Else
            Dim L1 As Double = (cx - ax) * (cx - ax) + (cy - ay) * (cy - ay)
            Dim L2 As Double = (cx - bx) * (cx - bx) + (cy - by) * (cy - by)

            If L1 < L2 Then
                Return Math.Sqrt(L1)
            Else
                Return Math.Sqrt(L2)
            End If
        End If
    End Function

#End Region

#Region "Maus-Bewegungen"

    ''' <summary>
    ''' Leaving this empty skips the default background fill, so nothing is erased before Paint
    ''' runs.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        'Nicht implementieren!
    End Sub

    Private _Scrolling_Modus As Boolean = False

    ''' <summary>
    ''' Losing focus ends both scrolling and zoom rectangle mode, and the mode setter clears the
    ''' rectangle points.
    ''' </summary>
    Private Sub ctrlPunktmatrix_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        _Scrolling_Modus = False
        Zoom_Bereich_Modus = False
    End Sub

    ''' <summary>
    ''' Maps negative mouse coordinates into the positive range: a value v between -32768 and -1
    ''' becomes 32767 + (32767 + v), so -100 becomes 65434. Lower values are caught by the wider
    ''' ranges for n = 2 to 16, e.g. -40000 becomes 25534. The result keeps only the button, with -1
    ''' for clicks and wheel delta.
    ''' </summary>
    Private Shared Function Korrigiere_Mauskoordinaten(e As MouseEventArgs) As MouseEventArgs
        Dim AnzahlPositiveKoordinaten As Integer
        Dim AnzahlNegativeKoordinaten As Integer

        Dim y As Integer = e.Y
        Dim x As Integer = e.X

        AnzahlPositiveKoordinaten = 32767
        AnzahlNegativeKoordinaten = -32768

        Try
            While x < 0 OrElse y < 0
                For n As Integer = 1 To 16
                    If y >= (AnzahlNegativeKoordinaten * n) AndAlso y < 0 Then y = CInt(AnzahlPositiveKoordinaten + (AnzahlPositiveKoordinaten + y))
                    If x >= (AnzahlNegativeKoordinaten * n) AndAlso x < 0 Then x = CInt(AnzahlPositiveKoordinaten + (AnzahlPositiveKoordinaten + x))
                    If x >= 0 AndAlso y >= 0 Then Exit For
                Next
            End While
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Auswertung der Mauskoordinaten!")
        End Try

        Return New MouseEventArgs(e.Button, -1, x, y, -1)
    End Function

    ''' <summary>
    ''' Current mouse position in graphic pixels: scroll offset added, then negative values mapped
    ''' by Korrigiere_Mauskoordinaten.
    ''' </summary>
    Private Function Mausposition() As Point
        Dim MP As Point = Mausposition_aktuell()
        Dim args As New MouseEventArgs(Windows.Forms.MouseButtons.None, -1, MP.X + Scroll_X, MP.Y + Scroll_Y, -1)
        args = Korrigiere_Mauskoordinaten(args)
        Return New Point(args.X, args.Y)
    End Function

    Private _Start_X As Integer
    Private _Start_Y As Integer
    Private _Mausklick_StartZeit As Integer
    Private _Scrolling_letzte_X_Pos As Integer = 0
    Private _Scrolling_letzte_Y_Pos As Integer = 0

    ''' <summary>
    ''' Milliseconds since _Mausklick_StartZeit, taken from Environment.TickCount.
    ''' </summary>
    Private Function Klick_Dauer() As Integer
        Return Environment.TickCount - _Mausklick_StartZeit
    End Function

    ''' <summary>
    ''' Once more than 200 ms have passed since the click start, a move switches scrolling mode on.
    ''' In both scrolling and zoom rectangle mode the control repaints only after the pointer moved
    ''' more than 5 pixels on an axis since the last repaint: from 100, a move to 104 is ignored and
    ''' a move to 106 repaints.
    ''' </summary>
    Private Sub ctrlPunktmatrix_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        ' On the two device types listed, moves without a pressed button are ignored.
        Select Case Global.NorbeTia.Platforminfo.Platforminfo.Gerätetyp
            Case Global.NorbeTia.Platforminfo.Platforminfo.mögliche_Gerätetypen.Dioptra, Global.NorbeTia.Platforminfo.Platforminfo.mögliche_Gerätetypen.Dioptra_compact
                If e.Button = Windows.Forms.MouseButtons.None Then Exit Sub
        End Select

        Dim msPosition As Point = Mausposition()

        If Zoom_Bereich_Modus = False Then
            If Klick_Dauer() > Scrollmodus_Aktivieren_Dauer_ms Then
                _Scrolling_Modus = True

                If Math.Abs(msPosition.X - _Scrolling_letzte_X_Pos) > 5 OrElse Math.Abs(msPosition.Y - _Scrolling_letzte_Y_Pos) > 5 Then
                    Invalidate()
                    _Scrolling_letzte_X_Pos = msPosition.X
                    _Scrolling_letzte_Y_Pos = msPosition.Y
                End If
            End If
        Else
            If Math.Abs(msPosition.X - _Scrolling_letzte_X_Pos) > 5 OrElse Math.Abs(msPosition.Y - _Scrolling_letzte_Y_Pos) > 5 Then
                Invalidate()
                _Scrolling_letzte_X_Pos = msPosition.X
                _Scrolling_letzte_Y_Pos = msPosition.Y
            End If
        End If
    End Sub

#End Region

#Region "Punktsuche"

    ''' <summary>
    ''' Reusable probe for BinarySearch in Punktindex, so no probe object is created per search.
    ''' Only its Punktnummer_Decimal is set; BinarySearch compares with the default comparer of
    ''' Punktmatrix.Punkt on a list sorted by that number.
    ''' </summary>
    Private _Punktindexsuche_INTERN As New Punktmatrix.Punkt(Nothing, "", "", True, False)

    ''' <summary>
    ''' Index of the point with this number in _Punkte, or a negative value when it is missing
    ''' (List.BinarySearch returns the complement of the insertion point).
    ''' </summary>
    Private Function Punktindex(ByVal PNR As Decimal) As Integer
        _Punktindexsuche_INTERN.Punktnummer_Decimal = PNR
        Return _Punkte.BinarySearch(_Punktindexsuche_INTERN)
    End Function

    ''' <summary>
    ''' Turns a dot into a comma before CDec, which parses with the current culture; a string that
    ''' cannot be parsed throws.
    ''' </summary>
    Private Function Punktindex(ByVal PNR As String) As Integer
        Return Punktindex(CDec(PNR.Replace(".", ",")))
    End Function

    ''' <summary>
    ''' Marks the point with the given number and raises Punkt_gewählt with every shown point whose
    ''' pixel position lies within 10 * Skalierungsfaktor_X of it on both axes, the chosen point
    ''' included, sorted by distance. Returns False without raising anything when the number is not
    ''' in _Punkte. Other selections are left unchanged.
    ''' </summary>
    Public Function Punkt_wählen_mit_Umkreissuche(ByVal PNR As String) As Boolean
        Dim i As Integer = Punktindex(PNR.Replace(".", ","))
        If i < 0 Then Return False

        _Punkte(i).Markiert = True

        Dim Toleranz_Maximaldistanz_m As Integer = 10 * Skalierungsfaktor_X
        Dim Umkreispunkte As New List(Of Punktmatrix.Punkt)

        For n = 0 To _Punkte.Count - 1
            ' ALT points are left out of the neighbours while old data is hidden; the search box
            ' is a square in pixels, not a circle.
            If _Punkte(n).ist_ALT_Punkt = True AndAlso AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then Continue For

            If Math.Abs(_Punkte(n).X - _Punkte(i).X) <= Toleranz_Maximaldistanz_m AndAlso
                Math.Abs(_Punkte(n).Y - _Punkte(i).Y) <= Toleranz_Maximaldistanz_m Then
                ' The point's Umkreissuche_Entfernung_zum_gewählten_Punkt is passed to
                ' Richtungswinkel as the value to fill, and the list is sorted by it below.
                Richtungswinkel(_Punkte(n).Umkreissuche_Entfernung_zum_gewählten_Punkt, 0.0, _Punkte(n).Y, _Punkte(n).X, _Punkte(i).Y, _Punkte(i).X, True, 1.0)
                Umkreispunkte.Add(_Punkte(n))
            End If
        Next

        Umkreispunkte.Sort(Function(p1, p2) p1.Umkreissuche_Entfernung_zum_gewählten_Punkt.CompareTo(p2.Umkreissuche_Entfernung_zum_gewählten_Punkt))

        RaiseEvent Punkt_gewählt(_Punkte(i), Umkreispunkte)

        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the picking state from Punktwahl_bisher_selektiert_IDs: all flags are cleared, then
    ''' every listed point is marked and confirmed except the entry at Aktuelle_Position - 1, which
    ''' is only marked. Example: IDs 7, 9, 12 with position 3 confirm 7 and 9 and leave 12 marked;
    ''' the default -1 confirms all three.
    ''' </summary>
    Public Sub Punktwahl_neu_zeichnen(Optional Aktuelle_Position As Integer = -1)
        For n = _Punkte.Count - 1 To 0 Step -1
            _Punkte(n).Markiert = False
            _Punkte(n).Punktwahl_markiert_und_bestätigt = False
        Next

        For Index = 0 To Punktwahl_bisher_selektiert_IDs.Count - 1
            For n = _Punkte.Count - 1 To 0 Step -1
                If _Punkte(n).PunktID = Punktwahl_bisher_selektiert_IDs(Index) Then
                    _Punkte(n).Markiert = True
                    If Index = Aktuelle_Position - 1 Then
                        ' Aktueller Punkt bleibt nur markiert, ist noch nicht bestätigt und wird in der Punktwahl nochmals erfasst
                        Exit For
                    Else
                        _Punkte(n).Punktwahl_markiert_und_bestätigt = True
                        Exit For
                    End If
                End If
            Next
        Next

        Invalidate()

    End Sub

#End Region

#Region "Scroll-Positionen"

    Private _Scrolling_Wiederherstellen_Position As Point

    Public Property Scrolling_Wiederherstellen_Position As Point
        Get
            Return _Scrolling_Wiederherstellen_Position
        End Get
        Set(position As Point)
            _Scrolling_Wiederherstellen_Position = position
        End Set
    End Property

    ''' <summary>
    ''' Scrolls the panel so the middle of the graphic is in view: a 1600 pixel wide graphic in an
    ''' 800 pixel view gives X 400. The current zoom is also recorded in _letzter_Zoomfaktor.
    ''' </summary>
    Public Sub Zentriere_Mittelpunkt_der_Grafik()
        Dim tp As Scrolling_Panel_Wrapper = Parent_Touchpanel()

        _paint_läuft = True
        _letzter_Zoomfaktor = Zoom_Faktor

        Dim X_Width As Integer = DrawingRectangle.Width
        Dim Y_Height As Integer = DrawingRectangle.Height

        ' An empty or square DrawingRectangle is not used; the parent size is taken instead.
        If X_Width = 0 OrElse Y_Height = 0 OrElse X_Width = Y_Height Then
            X_Width = Parent.Width
            Y_Height = Parent.Height
        End If

        tp.Scrolling_X = Width_Grafik / 2 - X_Width / 2
        tp.Scrolling_Y = Height_Grafik / 2 - Y_Height / 2

        _paint_läuft = False

        Invalidate()
    End Sub

#End Region

#Region "Grafikeinstellungen"

    Private _Linien_anzeigen As Boolean = True

    Public Property Linien_anzeigen As Boolean
        Get
            Return _Linien_anzeigen
        End Get
        Set(anzeigen As Boolean)
            _Linien_anzeigen = anzeigen
        End Set
    End Property

    Private _Beschriftungen_anzeigen As Boolean = True

    Public Property Beschriftungen_anzeigen As Boolean
        Get
            Return _Beschriftungen_anzeigen
        End Get
        Set(anzeigen As Boolean)
            _Beschriftungen_anzeigen = anzeigen
        End Set
    End Property

    Private _Flächen_anzeigen As Boolean = True

    Public Property Flächen_anzeigen As Boolean
        Get
            Return _Flächen_anzeigen
        End Get
        Set(anzeigen As Boolean)
            _Flächen_anzeigen = anzeigen
        End Set
    End Property

    Private _Gitter_anzeigen As Boolean = True

    Public Property Gitter_anzeigen As Boolean
        Get
            Return _Gitter_anzeigen
        End Get
        Set(anzeigen As Boolean)
            _Gitter_anzeigen = anzeigen
        End Set
    End Property

    Private _Berechnungspunkte_markieren As Boolean = True

    Public Property Berechnungspunkte_markieren As Boolean
        Get
            Return _Berechnungspunkte_markieren
        End Get
        Set(anzeigen As Boolean)
            _Berechnungspunkte_markieren = anzeigen
        End Set
    End Property

    ''' <summary>
    ''' anzeigen draws old data normally. nicht_anzeigen hides ALT points and database lines and
    ''' suppresses labels and areas entirely. hellgrau draws them in light grey.
    ''' </summary>
    Public Enum eAltbestandAnzeige As Integer
        anzeigen = 0
        nicht_anzeigen = 1
        hellgrau = 2
    End Enum

    Private _AltbestandAnzeige As eAltbestandAnzeige = eAltbestandAnzeige.anzeigen

    Public Property AltbestandAnzeige As eAltbestandAnzeige
        Get
            Return _AltbestandAnzeige
        End Get
        Set(value As eAltbestandAnzeige)
            _AltbestandAnzeige = value
        End Set
    End Property

#End Region

#Region "Zoom bei Projektwechsel"

    Public Projektwechsel_zentriere_Grafik As Boolean

    ''' <summary>
    ''' Starts at 1, the initial Zoom_Faktor, because Zoom_Faktor is declared earlier in this file
    ''' and its initialiser runs first.
    ''' </summary>
    Private _letzter_Zoomfaktor As Double = Zoom_Faktor

    Public WriteOnly Property letzter_Zoomfaktor As Double
        Set(value As Double)
            _letzter_Zoomfaktor = value
        End Set
    End Property

#End Region

#Region "Grafik-Details ein/ausblenden"

    Private _Grafik_Detailmodus_ab_n_Metern As Integer = Integer.MaxValue

    Private Shared ReadOnly Property Altbestand_Farbe_hellgrau As Color
        Get
            Return Color.FromArgb(220, 220, 220)
        End Get
    End Property

    Private g_attribute As New ImageAttributes
    Private DrawingRectangle As Rectangle

    ''' <summary>
    ''' Draws the points in two passes, each going from the end of the list: pass 0 draws plain
    ''' points, pass 1 marked points and calculation points, so these end up on top. Only points
    ''' inside DrawingRectangle are drawn, and when _Update_alles is False only points with their
    ''' Update flag set.
    ''' </summary>
    Private Sub Punkte_zeichnen(ByVal g As Graphics)
        ' A font size below 1 is raised to 1. Numbers are drawn regular below size 8 and bold from
        ' 8 on.
        If _Schrift_Größe < 1 Then _Schrift_Größe = 1
        Using Schriftart As New Font(FontFamily.GenericSerif, CSng(_Schrift_Größe), If(_Schrift_Größe < 8, FontStyle.Regular, FontStyle.Bold))

            ' Punkt zeichnen
            If _Punkte.Count > 0 Then
                ' Visible area in graphic pixels: End__X and End__Y are the left and top edge,
                ' Start_X and Start_Y the right and bottom edge.
                Dim End__X As Double = DrawingRectangle.X
                Dim End__Y As Double = DrawingRectangle.Y

                Dim Start_X As Double = End__X + DrawingRectangle.Width
                Dim Start_Y As Double = End__Y + DrawingRectangle.Height

                For renderStufe = 0 To 1
                    ' renderStufe = 0 => Linear aufsteigend
                    ' renderStufe = 1 => Markierte Punkte bzw. Berechnungspunkte

                    For n = _Punkte.Count - 1 To 0 Step -1
                        With _Punkte(n)
                            If _Update_alles = False AndAlso .Update = False Then Continue For

                            ' A BinarySearch result of 0 or more means the point is a calculation
                            ' point; each point is handled in exactly one of the two passes.
                            If renderStufe = 0 Then
                                If .Markiert_readonly = True OrElse Berechnungszoom_zu_berücksichtigende_Punkte.BinarySearch(.Punktnummer_Decimal) > -1 Then Continue For
                            Else
                                If .Markiert_readonly = False AndAlso Berechnungszoom_zu_berücksichtigende_Punkte.BinarySearch(.Punktnummer_Decimal) <= -1 Then Continue For
                            End If

                            ' Nach Änderung prüfen und Änderung zurücksetzen
                            .Update = False

                            ' The Update flag is already cleared here, so a point skipped by this
                            ' or the next visibility test loses its pending redraw as well.
                            If Not ((.ist_ALT_Punkt AndAlso _Altpunkte_anzeigen) OrElse (.ist_NEU_Punkt AndAlso _Neupunkte_anzeigen) OrElse .hat_ALT_und_NEU_Lage) Then Continue For

                            ' Prüfen ob der Punkte aktuell auch angezeigt werden soll
                            If .Y < End__Y OrElse .Y > Start_Y OrElse .X < End__X OrElse .X > Start_X Then Continue For

                            ' Nur die den aktuellen Punkt einzeichnen
                            If .Markiert_readonly = True Then
                                ' Outside detail mode, marked points are filled dots, confirmed
                                ' ones in orange and the others in red with a selection ring. In
                                ' detail mode Punkt_oder_Symbol draws their symbol instead.
                                If _Detailmodus = False Then
                                    If .Punktwahl_markiert_und_bestätigt_readonly = True Then
                                        Punkt_Einfach_mit_Füllung(g, .X, .Y, Color_markiert_und_bestätigt, .GST_bzw_DES_Farbe, .GST, .DES)
                                    Else
                                        Punkt_Einfach_mit_Füllung(g, .X, .Y, Color_markiert, .GST_bzw_DES_Farbe, .GST, .DES)
                                    End If
                                Else
                                    If .Punktwahl_markiert_und_bestätigt_readonly = True Then
                                        Punkt_oder_Symbol(g, .X, .Y, Color_markiert_und_bestätigt, .GST_bzw_DES_Farbe, .SY, .ist_NEU_Punkt AndAlso _Neupunkte_anzeigen, .GST, .DES)
                                    Else
                                        Punkt_oder_Symbol(g, .X, .Y, Color_markiert, .GST_bzw_DES_Farbe, .SY, .ist_NEU_Punkt AndAlso _Neupunkte_anzeigen, .GST, .DES)
                                    End If
                                End If

                                _Punkt_ist_selektiert = True
                            Else
                                ' Unmarked points are red when they are new and new points are
                                ' shown, otherwise black. With Berechnungspunkte_markieren set,
                                ' calculation points turn orange.
                                Dim c As Color = If(.ist_NEU_Punkt AndAlso _Neupunkte_anzeigen = True, Color_neu, Color_normal)

                                If _Berechnungspunkte_markieren = True AndAlso Berechnungszoom_zu_berücksichtigende_Punkte.BinarySearch(.Punktnummer_Decimal) > -1 Then
                                    c = Color_markiert_und_bestätigt
                                End If

                                ' Outside detail mode ordinary points are hollow dots, and ALT
                                ' points turn light grey or disappear according to
                                ' AltbestandAnzeige. Points with symbol code 9998 get only a tiny
                                ' rectangle.
                                If _Detailmodus = False Then
                                    'Art ist nicht SY_9998_Anderer_Aufnahmepunkt
                                    If .SY <> "9998" Then
                                        If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau AndAlso .ist_ALT_Punkt Then
                                            Punkt_Einfach_ohne_Füllung(g, .X, .Y, Altbestand_Farbe_hellgrau, Color.Empty, .GST, .DES)
                                        ElseIf Not (_AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen AndAlso .ist_ALT_Punkt) Then
                                            Punkt_Einfach_ohne_Füllung(g, .X, .Y, c, .GST_bzw_DES_Farbe, .GST, .DES)
                                        End If

                                    Else
                                        ' pen_1_A is shared with the other helpers, so its colour
                                        ' is set here before every use.
                                        pen_1_A.Color = Color.Black
                                        Dim zeichnen As Boolean = True

                                        If .ist_ALT_Punkt Then
                                            If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
                                                pen_1_A.Color = Altbestand_Farbe_hellgrau
                                            ElseIf _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then
                                                zeichnen = False
                                            End If
                                        End If

                                        If zeichnen = True Then
                                            g.DrawRectangle(pen_1_A, New Rectangle(.X - Scroll_X, .Y - Scroll_Y, 1, 1))
                                        End If
                                    End If

                                Else
                                    Punkt_oder_Symbol(g, .X, .Y, c, .GST_bzw_DES_Farbe, .SY, .ist_NEU_Punkt AndAlso _Neupunkte_anzeigen, .GST, .DES)
                                End If
                            End If

                            ' Point numbers appear only in detail mode, 2 pixels right of and
                            ' below the point. New points use dark red; other points are grey
                            ' whenever AltbestandAnzeige is hellgrau and get no number when it is
                            ' nicht_anzeigen.
                            If _Punktnummern_anzeigen = True AndAlso _Detailmodus = True Then
                                If _Punktnummern_Anzahl_Stellen > 0 Then
                                    If .ist_NEU_Punkt AndAlso _Neupunkte_anzeigen = True Then
                                        Text_Einfach(Strings.Right(.Punktnummer, _Punktnummern_Anzahl_Stellen), g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Color_Text_neu, Schriftart)
                                    ElseIf _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
                                        Text_Einfach(Strings.Right(.Punktnummer, _Punktnummern_Anzahl_Stellen), g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Altbestand_Farbe_hellgrau, Schriftart)
                                    ElseIf Not _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then
                                        Text_Einfach(Strings.Right(.Punktnummer, _Punktnummern_Anzahl_Stellen), g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Color_Text, Schriftart)
                                    End If

                                Else ' Gesamte Punktnummer anzeigen
                                    If .ist_NEU_Punkt AndAlso _Neupunkte_anzeigen = True Then
                                        Text_Einfach(.Punktnummer, g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Color_Text_neu, Schriftart)
                                    ElseIf _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
                                        Text_Einfach(.Punktnummer, g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Altbestand_Farbe_hellgrau, Schriftart)
                                    ElseIf Not _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then
                                        Text_Einfach(.Punktnummer, g, .X + Text_PNR_Offset_X, .Y + Text_PNR_Offset_Y, Color_Text, Schriftart)
                                    End If
                                End If
                            End If
                        End With
                    Next
                Next
            End If

        End Using
    End Sub

    ''' <summary>
    ''' Draws the stored lines when Linien_anzeigen is set, then the temporary calculation lines
    ''' when the calculation zoom is active. The early exit checks Berechnungszoom_Linien, while the
    ''' second part draws the temporary entries of _Linien that Berechnungszoom_durchführen built
    ''' from that list.
    ''' </summary>
    Private Sub Linien_Zeichnen(ByVal g As Graphics)
        If _Linien.Count = 0 AndAlso Berechnungszoom_Linien.Count = 0 Then Exit Sub

        If _Linien_anzeigen = True Then
            'Linien zeichnen
            Dim Breite As Integer = Parent.Width
            Dim Hoehe As Integer = Parent.Height

            Dim Pen As Pen = Nothing
            ' One pen per layer and line type, keyed "Ebene#Art" (layer zaun with type strich
            ' gives zaun#strich), built before drawing so all lines of one kind share it.
            Dim PensByLinienart As New Dictionary(Of String, Pen)

            Dim PensByLinienart_Update_benötigt As Boolean

            For i = 0 To _Linien.Count - 1
                If _Linien(i).ist_temporäre_Linie_aus_Berechnung = True Then Continue For
                ' Pens are built for exactly the lines the drawing loop below handles, same
                ' conditions, so every key it looks up exists.
                If _Update_alles = True OrElse _Linien(i).Update = True Then
                    With _Linien(i)
                        Dim key As String = .Ebene & "#" & .Art
                        If PensByLinienart.ContainsKey(key) Then Continue For

                        Dim neuer_Pen As Pen = Linienart_für_Grafik_ermittle_PEN(.Ebene, .Art, PensByLinienart_Update_benötigt)

                        key = .Ebene & "#" & .Art
                        If Not PensByLinienart.ContainsKey(key) Then
                            ' At zoom 1 every pen is 1 pixel wide. Above it, a pen wider than the
                            ' zoom is narrowed to Zoom_Faktor when
                            ' Linienart_für_Grafik_ermittle_PEN sets its flag, and no pen exceeds
                            ' Linie_Maximalbreite. Example with a maximum of 4: width 5 at zoom
                            ' 2.5 with the flag becomes 2.5, at zoom 8 it becomes 4.
                            If Zoom_Faktor = 1 Then
                                neuer_Pen.Width = 1
                            Else
                                If PensByLinienart_Update_benötigt AndAlso Zoom_Faktor < neuer_Pen.Width Then neuer_Pen.Width = CSng(Zoom_Faktor)
                                If neuer_Pen.Width > Linie_Maximalbreite Then neuer_Pen.Width = Linie_Maximalbreite
                            End If

                            PensByLinienart.Add(key, neuer_Pen)
                        End If
                    End With
                End If
            Next

            For seq = 0 To _Linien.Count - 1
                If _Linien(seq).ist_temporäre_Linie_aus_Berechnung = True Then Continue For

                If _Update_alles = True OrElse _Linien(seq).Update = True Then
                    With _Linien(seq)
                        'Linie zeichen

                        Select Case .LinienArt
                            Case Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Rechteck, Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Kreis,
                                     Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Spline
                                ' Linienverläufe können auch außerhalb des Bildschirms liegen und dennoch sichtbar sein (ggf. auch wenn die Linienpunkte selbst gar nicht sichtbar sind)
                            Case Else
                                ' A straight line is skipped only when both ends lie beyond the
                                ' same edge; a line crossing the view with its ends outside on
                                ' opposite sides is still drawn. Breite and Hoehe are the parent's
                                ' size.
                                If _Punkte(.Punkt_1_Index).X < Scroll_X AndAlso _Punkte(.Punkt_2_Index).X < Scroll_X Then Continue For
                                If _Punkte(.Punkt_1_Index).Y < Scroll_Y AndAlso _Punkte(.Punkt_2_Index).Y < Scroll_Y Then Continue For
                                If _Punkte(.Punkt_1_Index).X > Scroll_X + Breite AndAlso _Punkte(.Punkt_2_Index).X > Scroll_X + Breite Then Continue For
                                If _Punkte(.Punkt_1_Index).Y > Scroll_Y + Hoehe AndAlso _Punkte(.Punkt_2_Index).Y > Scroll_Y + Hoehe Then Continue For
                        End Select

                        Dim P1X As Integer = _Punkte(.Punkt_1_Index).X - Scroll_X
                        Dim P1Y As Integer = _Punkte(.Punkt_1_Index).Y - Scroll_Y
                        Dim P2X As Integer = _Punkte(.Punkt_2_Index).X - Scroll_X
                        Dim P2Y As Integer = _Punkte(.Punkt_2_Index).Y - Scroll_Y

                        ' Pens are shared per key, so greying a database line changes the shared
                        ' pen; BackColor keeps the original colour to put back after this line, or
                        ' every later line of that kind would be grey too.
                        Pen = PensByLinienart(.Ebene & "#" & .Art)
                        Dim BackColor As Color = Color.Empty

                        If .Herkunft = Punktmatrix.Linie.mögliche_Herkunft.Datenbank Then
                            If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
                                BackColor = Pen.Color
                                Pen.Color = Altbestand_Farbe_hellgrau

                            ElseIf _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then
                                Continue For
                            End If
                        End If

                        Select Case .LinienArt
                            Case Punktmatrix.Linie.mögliche_Linienarten.einfache_Linie_P1_P2
                                ' A radius turns the line into an arc. The two points are the
                                ' centres of two circles with that radius, and the status of
                                ' KreisBogenschnitt decides what is drawn: LösungMittelPunkt gives
                                ' a full circle around the first point, Lösung2Bögen nothing, any
                                ' other status an arc through both points around the computed
                                ' centre. Exceptions leave the line out.
                                If .Radius = 0 Then
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)
                                Else
                                    Try
                                        Dim br As New Formeln.KreisBogenschnitt
                                        br.MP1 = New Ortho(_Punkte(.Punkt_1_Index).Y_Koordinate_LST, _Punkte(.Punkt_1_Index).X_Koordinate_LST, 0)
                                        br.MP2 = New Ortho(_Punkte(.Punkt_2_Index).Y_Koordinate_LST, _Punkte(.Punkt_2_Index).X_Koordinate_LST, 0)
                                        br.R1 = .Radius
                                        br.R2 = .Radius
                                        br.Init()
                                        br.Rechnen()

                                        Select Case br.Status
                                            Case Formeln.KreisBogenschnitt.InitCodes.Lösung2Bögen
                                                ' KEINE ANGABE
                                            Case Formeln.KreisBogenschnitt.InitCodes.LösungMittelPunkt
                                                ' Kreis zeichnen
                                                Dim r As Double = .Radius / _Maßstab_je_Pixel
                                                g.DrawEllipse(Pen, CSng(P1X - r), CSng(P1Y - r), CSng(r * 2), CSng(r * 2))
                                            Case Else
                                                ' Bogen zeichnen anhand Mittelpunkt
                                                Linie_zeichnen_Bogen_anhand_3_Punkten(g, Pen, _Punkte(.Punkt_1_Index).X_Koordinate_LST, _Punkte(.Punkt_1_Index).Y_Koordinate_LST,
                                                                                      _Punkte(.Punkt_2_Index).X_Koordinate_LST, _Punkte(.Punkt_2_Index).Y_Koordinate_LST,
                                                                                      br.Werte.X, br.Werte.Y, True, .Radius, True,
                                                                                      _Punkte(.Punkt_1_Index).Punktnummer_Decimal, _Punkte(.Punkt_2_Index).Punktnummer_Decimal, False)
                                        End Select

                                    Catch ex As Exception
                                    End Try
                                End If

                            ' Arc through start, middle and end point; an AUTOGRAF origin is
                            ' passed on as the last flag.
                            Case Punktmatrix.Linie.mögliche_Linienarten.Bogen_BA_BM_BE
                                Dim P3X As Integer = _Punkte(.Punkt_3_Index).X - Scroll_X
                                Dim P3Y As Integer = _Punkte(.Punkt_3_Index).Y - Scroll_Y
                                Linie_zeichnen_Bogen_anhand_3_Punkten(g, Pen, P1X, P1Y, P2X, P2Y, P3X, P3Y, False, 0, False, 0D, 0D, (.Herkunft = Punktmatrix.Linie.mögliche_Herkunft.AUTOGRAF))

                            ' Two tangent segments with the arc joining them, from four points;
                            ' see Linie_zeichnen_Bogen_anhand_2_Tangenten.
                            Case Punktmatrix.Linie.mögliche_Linienarten.Tangentenschnitt_PA1PA2_PE1PE2
                                Dim P3X As Integer = _Punkte(.Punkt_3_Index).X - Scroll_X
                                Dim P3Y As Integer = _Punkte(.Punkt_3_Index).Y - Scroll_Y
                                Dim P4X As Integer = _Punkte(.Punkt_4_Index).X - Scroll_X
                                Dim P4Y As Integer = _Punkte(.Punkt_4_Index).Y - Scroll_Y
                                Linie_zeichnen_Bogen_anhand_2_Tangenten(g, Pen, P1X, P1Y, P2X, P2Y, P3X, P3Y, P4X, P4Y)

                            ' For rectangles the Radius field holds the rectangle width in
                            ' coordinate units.
                            Case Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Rechteck
                                Rechteck_zeichnen(g, Pen, P1X, P1Y, P2X, P2Y, .Radius)

                            ' The radius in coordinate units becomes pixels by dividing by
                            ' _Maßstab_je_Pixel: 3 over 0.5 gives a 6 pixel radius around the
                            ' first point.
                            Case Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Kreis
                                Dim r As Double = .Radius / _Maßstab_je_Pixel
                                g.DrawEllipse(Pen, CSng(P1X - r), CSng(P1Y - r), CSng(r * 2), CSng(r * 2))

                            Case Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Spline
                                Spline_zeichnen(g, Pen, .Spline_Punktindizes)

                        End Select

                        ' Puts the shared pen's original colour back after a greyed database line.
                        If Not BackColor = Color.Empty Then Pen.Color = BackColor
                    End With

                    _Linien(seq).Update = False
                End If
            Next

            ' Every pen built for this pass is disposed once the lines are drawn.
            For Each pn In PensByLinienart
                pn.Value.Dispose()
            Next

            If Pen IsNot Nothing Then Pen.Dispose()
        End If

        ' Draws temporary calculation lines with a dashed dim grey pen for construction lines,
        ' dark violet for measured lines and bold labels. What is drawn depends on
        ' _Berechnungszoom_Berechnungsart, and _Berechnungszoom_Daten must hold the values the
        ' chosen case reads.
        If _Berechnungszoom_Linien_zeigen = True AndAlso Berechnungszoom_Linien.Count > 0 Then
            Using Pen As New Pen(Color.DimGray, 1),
                myBrush As New SolidBrush(Color.DimGray),
                myFont As New Font(FontFamily.GenericSansSerif, CSng(_Schrift_Größe), FontStyle.Bold)

                Pen.DashStyle = DashStyle.Dash

                ' Height of one line of text, used to centre labels vertically on a point.
                Dim fs As SizeF = g.MeasureString("A", myFont)

                For Index = 0 To _Linien.Count - 1
                    If _Linien(Index).ist_temporäre_Linie_aus_Berechnung = False Then Continue For

                    If _Update_alles = True OrElse _Linien(Index).Update = True Then
                        With _Linien(Index)
                            Dim P1X As Integer = _Punkte(.Punkt_1_Index).X - Scroll_X
                            Dim P1Y As Integer = _Punkte(.Punkt_1_Index).Y - Scroll_Y
                            Dim P2X As Integer = _Punkte(.Punkt_2_Index).X - Scroll_X
                            Dim P2Y As Integer = _Punkte(.Punkt_2_Index).Y - Scroll_Y
                            Pen.Color = Color.DimGray

                            Select Case _Berechnungszoom_Berechnungsart
                                Case Berechnung.Typdefinitionen.orthogonale_Kleinpunktberechnung
                                    'Basispunktenimodus (Punktlängen und Punktabstände angeben)
                                    Dim Kleinpunktberechnung As New Formeln.Kleinpunktberechnung()
                                    ' PA and PE take the LST coordinates of the line's points;
                                    ' PAY, PAX, PEY and PEX take the first four values of
                                    ' _Berechnungszoom_Daten in that order.
                                    Kleinpunktberechnung.PA = New Ortho(_Punkte(.Punkt_1_Index).Y_Koordinate_LST, _Punkte(.Punkt_1_Index).X_Koordinate_LST, 0)
                                    Kleinpunktberechnung.PE = New Ortho(_Punkte(.Punkt_2_Index).Y_Koordinate_LST, _Punkte(.Punkt_2_Index).X_Koordinate_LST, 0)

                                    Kleinpunktberechnung.PAY = _Berechnungszoom_Daten(0)
                                    Kleinpunktberechnung.PAX = _Berechnungszoom_Daten(1)
                                    Kleinpunktberechnung.PEY = _Berechnungszoom_Daten(2)
                                    Kleinpunktberechnung.PEX = _Berechnungszoom_Daten(3)

                                    Kleinpunktberechnung.Init()
                                    Kleinpunktberechnung.Rechnen()

                                    ' Transformierte Koordinaten ermitteln
                                    Koordinaten_zu_Grafikposition(Kleinpunktberechnung.m_Werte.X, Kleinpunktberechnung.m_Werte.Y, P1X, P1Y)
                                    P1X -= Scroll_X
                                    P1Y -= Scroll_Y
                                    Koordinaten_zu_Grafikposition(Kleinpunktberechnung.PE.X, Kleinpunktberechnung.PE.Y, P2X, P2Y)
                                    P2X -= Scroll_X
                                    P2Y -= Scroll_Y

                                    Dim Entfernung, Winkel As Double

                                    ' Richtungswinkel gives the screen direction from P1 to P2.
                                    ' The length is then replaced by twice the screen width, so
                                    ' the construction line runs that far both ways from P1 and
                                    ' crosses the whole view.
                                    Richtungswinkel(Entfernung, Winkel, P1Y, P1X, P2Y, P2X, False, Double.MaxValue)
                                    Entfernung = Bildschirm_width() * 2

                                    Linie_zeichnen_Einfach(g, Pen, Math.Cos(Winkel) * -Entfernung + P1X, Math.Sin(Winkel) * -Entfernung + P1Y,
                                                           Math.Cos(Winkel) * Entfernung + P1X, Math.Sin(Winkel) * Entfernung + P1Y)

                                    ' The second construction line is the first turned by the
                                    ' angle Gradmaß_zu_Bogenmaß returns for 100.
                                    Winkel = (Global.NorbeTia.Basis.Funktionen.Gradmaß_zu_Bogenmaß(100)) + Winkel
                                    Linie_zeichnen_Einfach(g, Pen, Math.Cos(Winkel) * -Entfernung + P1X, Math.Sin(Winkel) * -Entfernung + P1Y,
                                                           Math.Cos(Winkel) * Entfernung + P1X, Math.Sin(Winkel) * Entfernung + P1Y)

                                    Pen.Color = Color.DarkViolet
                                    ' The measured line joins the two original line points, not
                                    ' the computed ones.
                                    Linie_zeichnen_Einfach(g, Pen, _Punkte(.Punkt_1_Index).X - Scroll_X, _Punkte(.Punkt_1_Index).Y - Scroll_Y, _Punkte(.Punkt_2_Index).X - Scroll_X, _Punkte(.Punkt_2_Index).Y - Scroll_Y)

                                    ' Labels sit two maximum point sizes to the right of each
                                    ' point and are centred on it vertically.
                                    g.DrawString(.Beschriftung_Punkt_1, myFont, myBrush, _Punkte(.Punkt_1_Index).X - Scroll_X + Punkt_Maximalgröße * 2, _Punkte(.Punkt_1_Index).Y - Scroll_Y - fs.Height / 2)
                                    g.DrawString(.Beschriftung_Punkt_2, myFont, myBrush, _Punkte(.Punkt_2_Index).X - Scroll_X + Punkt_Maximalgröße * 2, _Punkte(.Punkt_2_Index).Y - Scroll_Y - fs.Height / 2)

                                ' The line joins both points. When either radius in
                                ' _Berechnungszoom_Daten(0) or (1) is set, KreisBogenschnitt finds
                                ' the intersection S, and the circles are drawn in pixels with
                                ' radii measured on screen from each point to S, so they pass
                                ' through S.
                                Case Berechnung.Typdefinitionen.Bogenschnitt
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)

                                    'Bogenschnitt
                                    If Not _Berechnungszoom_Daten(0) = 0 OrElse Not _Berechnungszoom_Daten(1) = 0 Then
                                        Dim br As New Formeln.KreisBogenschnitt()
                                        br.MP1 = New Ortho(_Punkte(.Punkt_1_Index).Y_Koordinate_LST, _Punkte(.Punkt_1_Index).X_Koordinate_LST, 0)
                                        br.MP2 = New Ortho(_Punkte(.Punkt_2_Index).Y_Koordinate_LST, _Punkte(.Punkt_2_Index).X_Koordinate_LST, 0)
                                        br.R1 = _Berechnungszoom_Daten(0)
                                        br.R2 = _Berechnungszoom_Daten(1)
                                        br.Init()
                                        br.Rechnen()

                                        Dim r1 As Double = 0
                                        Dim r2 As Double = 0
                                        Dim sx As Double = 0
                                        Dim sy As Double = 0

                                        Select Case br.Status
                                            Case Formeln.KreisBogenschnitt.InitCodes.LösungStandpunkt, Formeln.KreisBogenschnitt.InitCodes.ZweideutigeStandpunkte,
                                                     Formeln.KreisBogenschnitt.InitCodes.UnendlichVieleLösungen
                                                Koordinaten_zu_Grafikposition(br.Werte.X, br.Werte.Y, sx, sy)
                                                sx -= Scroll_X
                                                sy -= Scroll_Y

                                                Richtungswinkel(r1, 0, P1Y, P1X, sy, sx, True, Double.MaxValue)
                                                Richtungswinkel(r2, 0, P2Y, P2X, sy, sx, True, Double.MaxValue)
                                                g.DrawEllipse(Pen, CSng(P1X - r1), CSng(P1Y - r1), CSng(r1 * 2), CSng(r1 * 2))
                                                g.DrawEllipse(Pen, CSng(P2X - r2), CSng(P2Y - r2), CSng(r2 * 2), CSng(r2 * 2))
                                        End Select

                                        ' S is crossed out and labelled only when it was found; a
                                        ' result exactly at screen position (0, 0) counts as not
                                        ' found.
                                        If sx <> 0 OrElse sy <> 0 Then
                                            Using Pen_S As New Pen(Color.DarkViolet, 2)
                                                Dim d As Double
                                                ' The cross's half size is twice the smaller of
                                                ' point diameter and Punkt_Maximalgröße: diameter 4
                                                ' with maximum 9 gives 8, a cross 16 pixels wide.
                                                d = If(Zentrum_Add_doppelt > Punkt_Maximalgröße, Punkt_Maximalgröße, Zentrum_Add_doppelt) * 2
                                                g.DrawLine(Pen_S, CSng(sx - d), CSng(sy - d), CSng(sx + d), CSng(sy + d))
                                                g.DrawLine(Pen_S, CSng(sx - d), CSng(sy + d), CSng(sx + d), CSng(sy - d))
                                            End Using

                                            g.DrawString("S", myFont, myBrush, CSng(sx + Punkt_Maximalgröße * 2), CSng(sy - fs.Height / 2))
                                        End If
                                    End If

                                ' A long dim grey construction line along P1-P2, and the measured
                                ' segment in dark violet with both labels.
                                Case Berechnung.Typdefinitionen.Geraden_Parallelenschnitt
                                    Dim Entfernung, Winkel As Double

                                    Richtungswinkel(Entfernung, Winkel, P1Y, P1X, P2Y, P2X, False, Double.MaxValue)
                                    Entfernung = Bildschirm_width() * 2

                                    Linie_zeichnen_Einfach(g, Pen, Math.Cos(Winkel) * -Entfernung + P1X, Math.Sin(Winkel) * -Entfernung + P1Y,
                                                           Math.Cos(Winkel) * Entfernung + P1X, Math.Sin(Winkel) * Entfernung + P1Y)

                                    Pen.Color = Color.DarkViolet
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)

                                    g.DrawString(.Beschriftung_Punkt_1, myFont, myBrush, CSng(P1X + Punkt_Maximalgröße * 2), CSng(P1Y - fs.Height / 2))
                                    g.DrawString(.Beschriftung_Punkt_2, myFont, myBrush, CSng(P2X + Punkt_Maximalgröße * 2), CSng(P2Y - fs.Height / 2))

                                Case Berechnung.Typdefinitionen.Richtungswinkel_und_Entfernung
                                    Pen.Color = Color.DarkViolet
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)

                                    g.DrawString(.Beschriftung_Punkt_1, myFont, myBrush, CSng(P1X + Punkt_Maximalgröße * 2), CSng(P1Y - fs.Height / 2))
                                    g.DrawString(.Beschriftung_Punkt_2, myFont, myBrush, CSng(P2X + Punkt_Maximalgröße * 2), CSng(P2Y - fs.Height / 2))

                                Case Berechnung.Typdefinitionen.Flächenberechnung
                                    Pen.Color = Color.DarkViolet
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)

                                ' The line P1-P2 is extended by twice Width_Grafik each way. When
                                ' _Berechnungszoom_Daten(1) holds a radius, the nearest
                                ' intersection with the circle around the third passed point is
                                ' crossed out and a circle through it is drawn around P2.
                                Case Berechnung.Typdefinitionen.Kreis_Geradenschnitt
                                    Dim Entfernung, Winkel As Double

                                    Richtungswinkel(Entfernung, Winkel, P1Y, P1X, P2Y, P2X, False, Double.MaxValue)
                                    Entfernung = Width_Grafik * 2

                                    Linie_zeichnen_Einfach(g, Pen, Math.Cos(Winkel) * -Entfernung + P1X, Math.Sin(Winkel) * -Entfernung + P1Y,
                                                           Math.Cos(Winkel) * Entfernung + P1X, Math.Sin(Winkel) * Entfernung + P1Y)

                                    Pen.Color = Color.DarkViolet
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)

                                    g.DrawString(.Beschriftung_Punkt_1, myFont, myBrush, CSng(P1X + Punkt_Maximalgröße * 2), CSng(P1Y - fs.Height / 2))
                                    g.DrawString(.Beschriftung_Punkt_2, myFont, myBrush, CSng(P2X + Punkt_Maximalgröße * 2), CSng(P2Y - fs.Height / 2))

                                    Pen.Color = Color.DimGray

                                    If Not _Berechnungszoom_Daten(1) = 0 Then
                                        Dim sgs As New Formeln.KreisGeradenschnitt
                                        sgs.PA = New Ortho(_Punkte(.Punkt_1_Index).Y_Koordinate_LST, _Punkte(.Punkt_1_Index).X_Koordinate_LST, 0)
                                        sgs.PE = New Ortho(_Punkte(.Punkt_2_Index).Y_Koordinate_LST, _Punkte(.Punkt_2_Index).X_Koordinate_LST, 0)
                                        For n = 0 To _Punkte.Count - 1
                                            ' The centre is the third number passed in, taken
                                            ' from the list in the order passed (the list of
                                            ' points to consider is sorted). The list must hold
                                            ' at least three entries here.
                                            If _Punkte(n).Punktnummer_Decimal = _Berechnungszoom_Punkte_wie_übergeben(2) Then
                                                sgs.PM = New Ortho(_Punkte(n).Y_Koordinate_LST, _Punkte(n).X_Koordinate_LST, 0)
                                                Exit For
                                            End If
                                        Next
                                        sgs.a1 = 0
                                        sgs.Radius = _Berechnungszoom_Daten(1)
                                        sgs.Init()
                                        sgs.Rechnen()

                                        Dim r2 As Double = 0
                                        Dim sx As Double = 0
                                        Dim sy As Double = 0

                                        ' Only these statuses give an intersection;
                                        ' ermittle_nächsten_Schnittpunkt may still return Nothing,
                                        ' and then nothing is marked.
                                        Select Case sgs.Status
                                            Case Formeln.KreisGeradenschnitt.StatusCodes.NurTangente, Formeln.KreisGeradenschnitt.StatusCodes.Ergebnis2Schnittpunkte, Formeln.KreisGeradenschnitt.StatusCodes.ZweideutigeStandpunkte
                                                'nächsten Schnittpunkt (PA) ermittlen
                                                Dim P As Ortho = sgs.ermittle_nächsten_Schnittpunkt()
                                                If P IsNot Nothing Then
                                                    Koordinaten_zu_Grafikposition(P.X, P.Y, sx, sy)
                                                    sx -= Scroll_X
                                                    sy -= Scroll_Y

                                                    Richtungswinkel(r2, 0, P2Y, P2X, sy, sx, True, Double.MaxValue)
                                                    g.DrawEllipse(Pen, CSng(P2X - r2), CSng(P2Y - r2), CSng(r2 * 2), CSng(r2 * 2))
                                                End If
                                        End Select

                                        If sx <> 0 OrElse sy <> 0 Then
                                            Using Pen_S As New Pen(Color.DarkViolet, 2)
                                                Dim d As Double
                                                d = If(Zentrum_Add_doppelt > Punkt_Maximalgröße, Punkt_Maximalgröße, Zentrum_Add_doppelt) * 2
                                                g.DrawLine(Pen_S, CSng(sx - d), CSng(sy - d), CSng(sx + d), CSng(sy + d))
                                                g.DrawLine(Pen_S, CSng(sx - d), CSng(sy + d), CSng(sx + d), CSng(sy - d))
                                            End Using
                                        End If
                                    End If

                                ' Target lines run from the station to each target as arrows
                                ' coloured by point code: green for the Anschluss codes, light
                                ' grey for Ignorieren, red for Neubestimmung, Absteckung and
                                ' Kanalprisma, blue for Kontrollpunkt, Abmarkungskontrolle and
                                ' GNSS_Kontrolle. Anschluss targets also get a code and number
                                ' label, and the station the label STP.
                                Case Berechnung.Typdefinitionen.Ziele_erfassen
                                    Select Case .Berechnung_Punktcode
                                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX,
                                                 Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                            'Pfeil zeichnen
                                            If Not (P1X = P2X AndAlso P1Y = P2Y) Then
                                                ' With a non-empty list of active pass point numbers
                                                ' on the form, only targets in it get an arrow; with
                                                ' an empty list every Anschluss target does. A
                                                ' target at the station's own pixel gets neither
                                                ' arrow nor STP label.
                                                If myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Count = 0 OrElse myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Contains(.Punkt_2_Nummer) Then _
                                                    Pfeil_zeichnen(g, P1X, P1Y, P2X, P2Y, Color.Green, 8, False, True, 2, True, Nothing, False)

                                                g.DrawString("STP", myFont, myBrush, _Punkte(.Punkt_1_Index).X - Scroll_X - Punkt_Maximalgröße * 2, _Punkte(.Punkt_1_Index).Y - Scroll_Y - fs.Height / 2)
                                            End If

                                            Dim t As String = String.Empty

                                            Select Case .Berechnung_Punktcode
                                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ
                                                    t = "YXZ"
                                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                                                    t = "YX"
                                                Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                                                    t = "Z"
                                            End Select

                                            ' Example: code Anschluss_YX, number 40123 and 3
                                            ' digits give "YX 123".
                                            If _Punktnummern_Anzahl_Stellen > 0 Then
                                                t &= " " & Strings.Right(.Punkt_2_Nummer, _Punktnummern_Anzahl_Stellen)
                                            Else
                                                t &= " " & .Punkt_2_Nummer
                                            End If

                                            g.DrawString(t, myFont, myBrush, CSng(P2X), CSng(P2Y - fs.Height / 2))

                                            ' Targets missing from a non-empty active list get
                                            ' their label framed in dim grey instead of an arrow.
                                            If myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Count > 0 AndAlso
                                                    Not myfrmPunktmatrix.Sonderfall_TrafoAnzeige_AktivePasspunktnummern.Contains(.Punkt_2_Nummer) Then
                                                'Pärchen, die beide nicht geladen werden sollen,
                                                'mit einem Rechteck markieren

                                                Dim fs_new As SizeF = g.MeasureString(t, myFont)

                                                Pen.Color = Color.DimGray
                                                g.DrawRectangle(Pen, New Rectangle(P2X, CSng(P2Y - fs.Height / 2), fs_new.Width, fs_new.Height))
                                            End If

                                        Case Berechnungsschritt.mögliche_Punktcodes.Ignorieren
                                            Pfeil_zeichnen(g, P1X, P1Y, P2X, P2Y, Color.LightGray, 8, True, True, 2, True, Nothing, False)

                                        Case Berechnungsschritt.mögliche_Punktcodes.Neubestimmung, Berechnungsschritt.mögliche_Punktcodes.Absteckung,
                                                 Berechnungsschritt.mögliche_Punktcodes.Kanalprisma
                                            Pfeil_zeichnen(g, P1X, P1Y, P2X, P2Y, Color.Red, 8, True, True, 2, True, Nothing, False)

                                        Case Berechnungsschritt.mögliche_Punktcodes.Kontrollpunkt, Berechnungsschritt.mögliche_Punktcodes.Abmarkungskontrolle,
                                                 Berechnungsschritt.mögliche_Punktcodes.GNSS_Kontrolle
                                            Pfeil_zeichnen(g, P1X, P1Y, P2X, P2Y, Color.Blue, 8, True, True, 2, True, Nothing, False)
                                    End Select

                                Case Berechnung.Typdefinitionen.GPS_erfassen
                                    'normale Linie
                                    Linie_zeichnen_Einfach(g, Pen, P1X, P1Y, P2X, P2Y)
                            End Select
                        End With

                        _Linien(Index).Update = False
                    End If
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Draws a straight line. Some callers pass Double values, which VB converts to Integer by
    ''' rounding, halves to even.
    ''' </summary>
    Private Shared Sub Linie_zeichnen_Einfach(ByVal g As Graphics, ByVal p As Pen, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer)
        If p.DashStyle = DashStyle.Solid Then
            ' Linie ohne Versatz zeichnen (andernfalls gibt es manchmal optische Fehler)
            g.DrawPolygon(p, New Point() {New Point(X1, Y1), New Point(X2, Y2)})
        Else
            g.DrawLine(p, X1, Y1, X2, Y2)
        End If
    End Sub

    ''' <summary>
    ''' Draws a rectangle whose base runs from (X1, Y1) to (X2, Y2) and whose opposite side is
    ''' shifted by a vector of Breite_Pixel length. The vector's direction comes from the base
    ''' direction, turned with Konstanten.rho and 100.
    ''' </summary>
    Private Sub Rechteck_zeichnen(ByVal g As Graphics, ByVal p As Pen, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal Breite As Double)
        Dim Winkel As Double
        Dim Entfernung As Double

        Richtungswinkel(Entfernung, Winkel, Y2, X2, Y1, X1, False, 1.0)
        Winkel = Winkel * Global.NorbeTia.Basis.Konstanten.rho + 100
        Winkel *= -1

        ' Width in pixels, rounded: 6 coordinate units at _Maßstab_je_Pixel 0.5 give 12.
        Dim Breite_Pixel As Integer = CInt(Breite / _Maßstab_je_Pixel)

        Dim Y As Double = Math.Sin((Winkel - 100) / Global.NorbeTia.Basis.Konstanten.rho) * Breite_Pixel
        Dim X As Double = Math.Cos((Winkel - 100) / Global.NorbeTia.Basis.Konstanten.rho) * Breite_Pixel

        Dim _X2 As Double = X2 - Y
        Dim _Y2 As Double = Y2 - X
        Dim _X1 As Double = X1 - Y
        Dim _Y1 As Double = Y1 - X

        ' Base, the two sides leaving each base end, then the side joining the shifted ends.
        Linie_zeichnen_Einfach(g, p, X1, Y1, X2, Y2)
        Linie_zeichnen_Einfach(g, p, X2, Y2, CInt(_X2), CInt(_Y2))
        Linie_zeichnen_Einfach(g, p, X1, Y1, CInt(_X1), CInt(_Y1))
        Linie_zeichnen_Einfach(g, p, CInt(_X2), CInt(_Y2), CInt(_X1), CInt(_Y1))
    End Sub

    Private Class Bogen_Indizes
        Public BA As Integer
        Public BM As Integer
        Public BE As Integer
    End Class

    ''' <summary>
    ''' Sample for Punkt_zu_PNR: a point number and its position in the sorted _Punkte.
    ''' </summary>
    Private Class PNR_Index
        Public PNR As Decimal
        Public Index As Integer
    End Class

    ''' <summary>
    ''' Joins consecutive spline points with straight segments; fewer than two indexes draw nothing.
    ''' </summary>
    Private Sub Spline_zeichnen(ByVal g As Graphics, ByVal p As Pen, ByVal Punktindizes As List(Of Integer))
        For i = 0 To Punktindizes.Count - 2
            Linie_zeichnen_Einfach(g, p, _Punkte(Punktindizes(i)).X - Scroll_X, _Punkte(Punktindizes(i)).Y - Scroll_Y,
                                   _Punkte(Punktindizes(i + 1)).X - Scroll_X, _Punkte(Punktindizes(i + 1)).Y - Scroll_Y)
        Next
    End Sub

    ''' <summary>
    ''' Draws two tangent segments and the arc joining them. TangentenSchnitt is run once to get BM;
    ''' the radius is then set from half the angle between the directions to BM and the distance
    ''' from PE1 to BM, and a second run gives the arc ends BA and BE. All values are screen pixels,
    ''' and failures are only logged.
    ''' </summary>
    Private Sub Linie_zeichnen_Bogen_anhand_2_Tangenten(ByVal g As Graphics, ByVal p As Pen, ByVal X_PA1 As Integer, ByVal Y_PA1 As Integer, ByVal X_PE1 As Integer, ByVal Y_PE1 As Integer, ByVal X_PA2 As Integer, ByVal Y_PA2 As Integer, ByVal X_PE2 As Integer, ByVal Y_PE2 As Integer)
        Try
            Dim myTS As New Formeln.TangentenSchnitt()

            myTS.PA1 = New Ortho(Y_PA1, X_PA1, 0)
            myTS.PE1 = New Ortho(Y_PE1, X_PE1, 0)
            myTS.PA2 = New Ortho(Y_PA2, X_PA2, 0)
            myTS.PE2 = New Ortho(Y_PE2, X_PE2, 0)
            myTS.Rechnen()

            Dim Winkel1, Winkel2 As Double
            Dim Distanz1, Distanz2 As Double
            Richtungswinkel(Distanz1, Winkel1, myTS.PE1, myTS.BM, False)
            Richtungswinkel(Distanz2, Winkel2, myTS.PA2, myTS.BM, False)

            Dim Winkeldifferenz As Double = Winkel1 - Winkel2
            ' Example: a direction difference of 1 radian and a distance of 40 pixels give
            ' tan(0.5) * 40 ≈ 21.9 pixels.
            myTS.Radius = Math.Tan(Winkeldifferenz / 2) * Distanz1

            myTS.Rechnen()
            Linie_zeichnen_Einfach(g, p, X_PA1, Y_PA1, X_PE1, Y_PE1)
            Linie_zeichnen_Einfach(g, p, X_PA2, Y_PA2, X_PE2, Y_PE2)
            Linie_zeichnen_Bogen_anhand_3_Punkten(g, p, myTS.BA.X, myTS.BA.Y, myTS.BE.X, myTS.BE.Y, myTS.BM.X, myTS.BM.Y, True, myTS.Radius, False, 0D, 0D, False)

        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Berechnen eines Bogens (über Tangentenschnitt)!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the database labels. Styles are read once into _Beschriftungsarten from
    ''' Beschriftungen.ini and from label kinds written as numbers separated by semicolons; the
    ''' dictionary exists before reading starts, so a failed read is not retried. Labels are drawn
    ''' rotated, in a map size converted to pixels, and only near the view.
    ''' </summary>
    Private Sub Beschriftungen_zeichnen(ByVal g As Graphics)
        If _Beschriftungen_anzeigen = False Then Exit Sub
        If _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then Exit Sub

        If _Beschriftungsarten Is Nothing Then
            _Beschriftungsarten = New Dictionary(Of String, Beschriftungsart)

            Try
                Dim inifile As String = Path.Combine(ParameterPfad, "Beschriftungen.ini")
                If File.Exists(inifile) = True Then
                    ' Each section name is a label kind; its größe and farbe keys set size and
                    ' colour, other keys are ignored.
                    Using s As New StreamReader(inifile, System.Text.Encoding.Default, True)
                        Dim doc As New Nini.Ini.IniDocument(s)

                        For Index = 0 To doc.Sections.Count - 1
                            Dim farbe As String = doc.Sections(Index).Name

                            Dim res As New Beschriftungsart

                            For n = 0 To doc.Sections(Index).ItemCount - 1
                                Dim item As Ini.IniItem = doc.Sections(Index).GetItem(n)

                                If item.Type = Ini.IniType.KeyAndValue AndAlso item.Value IsNot Nothing Then
                                    item.Value = item.Value.Trim
                                    Try
                                        Select Case item.Name.Trim.ToLower
                                            Case "größe"
                                                ' A non-numeric size is skipped. Otherwise the dot
                                                ' becomes a comma and the string is converted to
                                                ' Double with the current culture.
                                                If IsNumeric(item.Value) Then res.Größe = item.Value.Replace(".", ",") Else Continue For
                                            Case "farbe"
                                                ' A six-digit hex colour is read as red, green and
                                                ' blue pairs: FF8000 gives 255, 128, 0. Other
                                                ' lengths keep the default black.
                                                If item.Value.Length = 6 Then
                                                    Dim r As Integer = CInt("&H" & item.Value.Substring(0, 2))
                                                    Dim gr As Integer = CInt("&H" & item.Value.Substring(2, 2))
                                                    Dim b As Integer = CInt("&H" & item.Value.Substring(4, 2))

                                                    res.Farbe = Color.FromArgb(r, gr, b)
                                                End If
                                        End Select
                                    Catch ex As Exception
                                        If Debugger.IsAttached Then Debugger.Break()
                                        Fehler_Log_Datei_schreiben(ex, "Ungültiger Wert in der 'Beschriftungen.ini' (Art " & doc.Sections(Index).Name & ")!", False)
                                    End Try
                                End If
                            Next

                            _Beschriftungsarten.Add(farbe, res)
                        Next
                    End Using
                End If

                ' Database label kinds made of numbers separated by semicolons define their own
                ' style: 255;0;0;3 gives red at size 3, and without the fourth value the size
                ' stays 1.0. A kind already read from the INI keeps the INI style.
                For Index = 0 To Beschriftungen_aus_DB.Count - 1
                    Dim item As Beschriftung_aus_Datenbank = Beschriftungen_aus_DB(Index)

                    If item.Art IsNot Nothing AndAlso item.Art.Contains(";") AndAlso Not _Beschriftungsarten.ContainsKey(item.Art) Then
                        Dim argb As String() = item.Art.Split(";"c)
                        If argb.Length >= 3 AndAlso IsNumeric(argb(0)) AndAlso IsNumeric(argb(1)) AndAlso IsNumeric(argb(2)) Then
                            Dim newb As New Beschriftungsart()
                            newb.Farbe = Color.FromArgb(CInt(argb(0).Trim), CInt(argb(1).Trim), CInt(argb(2).Trim))
                            If argb.Length >= 4 AndAlso IsNumeric(argb(3)) Then newb.Größe = CDbl(argb(3))
                            _Beschriftungsarten.Add(item.Art, newb)
                        End If
                    End If
                Next

            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Einlesen der 'Beschriftungen.ini'!", False)
            End Try
        End If

        ' Labels are drawn within the view widened by a third of its size on every side, so text
        ' anchored just outside can still reach into view: a 900 pixel wide view accepts anchors
        ' up to 300 pixels beyond each edge.
        Dim dX As Double = DrawingRectangle.Width / 3
        Dim dY As Double = DrawingRectangle.Height / 3

        Dim X1 As Double = DrawingRectangle.X - dX
        Dim Y1 As Double = DrawingRectangle.Y - dY
        Dim X2 As Double = DrawingRectangle.X + DrawingRectangle.Width + dX
        Dim Y2 As Double = DrawingRectangle.Y + DrawingRectangle.Height + dY

        Try
            Using myBrush As New SolidBrush(Color.Black)
                Dim BA As Beschriftungsart = Nothing

                For i As Integer = 0 To Beschriftungen_aus_DB.Count - 1
                    With Beschriftungen_aus_DB(i)
                        Dim X, Y As Double
                        Koordinaten_zu_Grafikposition(.X, .Y, X, Y)

                        ' A label with Y_Ziel above 0 gets an arrow to its target, drawn even when
                        ' the label itself lies outside the accepted area.
                        If .Y_Ziel > 0 Then
                            Dim Zx, Zy As Double
                            Koordinaten_zu_Grafikposition(.X_Ziel, .Y_Ziel, Zx, Zy)

                            Pfeil_zeichnen(g, CSng(X - Scroll_X), CSng(Y - Scroll_Y), CSng(Zx - Scroll_X), CSng(Zy - Scroll_Y), Nothing, 4, False, True, 1, False, Nothing, True)
                        End If

                        If Y > Y1 AndAlso Y < Y2 AndAlso X > X1 AndAlso X < X2 Then
                            Dim winkel As Integer
                            ' Angles above 400 have 400 subtracted, then everything is scaled by
                            ' 0.9: 450 gives 45 and 100 gives 90. A zero or negative angle gives
                            ' 90.
                            If .Winkel > 0 Then winkel = CInt((If(.Winkel > 400, .Winkel - 400, .Winkel) * 0.9)) Else winkel = 90

                            Dim dgroesse As Double

                            ' Unknown kinds use size 1.8 in black. Light grey replaces any colour
                            ' while old data is greyed.
                            If _Beschriftungsarten.TryGetValue(.Art, BA) Then
                                dgroesse = BA.Größe
                                myBrush.Color = BA.Farbe
                            Else
                                dgroesse = 1.8
                                myBrush.Color = Color.Black
                            End If
                            If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then myBrush.Color = Altbestand_Farbe_hellgrau

                            ' The size in map units becomes pixels: 1.8 at _Maßstab_je_Pixel 0.5
                            ' and scaling 1 gives 3.6, passed to CreateRotatedFont as 4.
                            dgroesse = dgroesse / (_Maßstab_je_Pixel * Skalierungsfaktor_Y)

                            Using neueSchriftart As Font = CreateRotatedFont("Arial", CInt(dgroesse), winkel, True)
                                ' The text start is moved back by one font size along the
                                ' direction given by the angle over Konstanten.rho.
                                Dim s As Double = winkel / Global.NorbeTia.Basis.Konstanten.rho
                                Dim y_f As Double = Math.Sin(s) * -neueSchriftart.Size
                                Dim x_f As Double = Math.Cos(s) * -neueSchriftart.Size

                                g.DrawString(.Text, neueSchriftart, myBrush, CSng(X - Scroll_X + x_f), CSng(Y - Scroll_Y + y_f), New StringFormat(StringFormatFlags.NoClip Or StringFormatFlags.NoWrap))
                            End Using
                        End If
                    End With
                Next
            End Using

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws a grid of 11 lines in each direction, 1000 units apart, around a round value built
    ''' from the map centre. Lines whose start lies left of or above the view are skipped, and
    ''' errors are logged.
    ''' </summary>
    Private Sub KMQ_Gitter_zeichnen(ByVal g As Graphics)
        If _Gitter_anzeigen = False Then Exit Sub

        Try
            Dim cnt As Integer = 5

            Dim akt_X, akt_Y As Double
            ' The centre values are rounded, then rebuilt as text that ends in the kilometre value
            ' from KM_Wert_aus_Koordinate followed by 000, and converted back to numbers.
            akt_X = Global.NorbeTia.Basis.Funktionen.Runden(_Mittelpunkt_Koordinaten_X, 0)
            akt_Y = Global.NorbeTia.Basis.Funktionen.Runden(_Mittelpunkt_Koordinaten_Y, 0)

            Dim akt_KM_X, akt_KM_Y As Integer
            akt_KM_X = Global.NorbeTia.Basis.Funktionen.KM_Wert_aus_Koordinate(akt_X)
            akt_KM_Y = Global.NorbeTia.Basis.Funktionen.KM_Wert_aus_Koordinate(akt_Y)

            akt_X = akt_X.ToString.Substring(0, akt_X.ToString.IndexOf(CStr(akt_KM_X))) & akt_KM_X & "000"
            akt_Y = akt_Y.ToString.Substring(0, akt_Y.ToString.IndexOf(CStr(akt_KM_Y))) & akt_KM_Y & "000"

            Using p As New Pen(Color.DarkGray)
                Dim y As Double
                Dim x As Double
                Dim x_1, y_1, y_2, x_2, x_3, y_3 As Double

                ' Vertical lines: each sits at a fixed Y coordinate and spans 5000 on either side
                ' of the centre X coordinate; the variable names follow the swapped axes of
                ' Koordinaten_zu_Grafikposition.
                For y = akt_X - cnt * 1000 To akt_X + cnt * 1000 Step 1000
                    Koordinaten_zu_Grafikposition(akt_Y - cnt * 1000, y, x_1, y_1)
                    Koordinaten_zu_Grafikposition(akt_Y + cnt * 1000, y, x_1, y_2)

                    x_1 -= Scroll_X
                    y_1 -= Scroll_Y
                    y_2 -= Scroll_Y

                    If x_1 < 0 Then Continue For

                    Linie_zeichnen_Einfach(g, p, CInt(x_1), CInt(y_1), CInt(x_1), CInt(y_2))
                Next

                ' Horizontal lines: each sits at a fixed X coordinate and spans 5000 on either
                ' side of the centre Y coordinate.
                For x = akt_Y - cnt * 1000 To akt_Y + cnt * 1000 Step 1000
                    Koordinaten_zu_Grafikposition(x, akt_X - cnt * 1000, x_2, y_3)
                    Koordinaten_zu_Grafikposition(x, akt_X + cnt * 1000, x_3, y_3)

                    x_2 -= Scroll_X
                    x_3 -= Scroll_X
                    y_3 -= Scroll_Y

                    If y_3 < 0 Then Continue For

                    Linie_zeichnen_Einfach(g, p, CInt(x_2), CInt(y_3), CInt(x_3), CInt(y_3))
                Next
            End Using

        Catch ex As Exception
            Fehler_Log_Datei_schreiben(ex, "Fehler beim Zeichnen des KMQ-Gitters!", False)
        End Try
    End Sub

    ''' <summary>
    ''' Area colours by kind, filled once by Flächen_zeichnen on first use.
    ''' </summary>
    Private _Flächenarten_Farbe As Dictionary(Of String, Color)
    Private bmp As Bitmap
    Private bmp_enthält_Daten As Boolean = False
    Private _Screenshot As Bitmap
    ''' <summary>
    ''' Set True around programmatic scroll changes and through Neuzeichnen_unterbinden, and reset
    ''' to False before the following invalidation.
    ''' </summary>
    Private _paint_läuft As Boolean = False
    Public Zentriert As Boolean
    Private _Schrift_Größe As Double

    ''' <summary>
    ''' One area ready to draw: pixel polygon, colour, and flags that choose between outlining
    ''' circles, filling, and leaving out excluded parts.
    ''' </summary>
    Private Class Fläche
        Public Points As Point()
        Public Farbe As Color
        Public ist_Exclude As Boolean
        Public ist_Kreis As Boolean
    End Class

    ''' <summary>
    ''' Style of a label kind; entries from the INI start at size 1.0 in black until their keys
    ''' override this.
    ''' </summary>
    Private Class Beschriftungsart
        Public Größe As Double = 1.0
        Public Farbe As Color = Color.Black
    End Class

    ''' <summary>
    ''' Draws database areas whose kind has a known colour. Colours come once from Flächen.ini,
    ''' where each section's farbe key gives the colour for the section name, and from kinds written
    ''' as r;g;b. Polygons are computed first, recoloured for light grey mode, then drawn: circles
    ''' as outlines, other areas filled, excluded ones not at all.
    ''' </summary>
    Private Sub Flächen_zeichnen(ByVal g As Graphics)
        If _Flächen_anzeigen = False Then Exit Sub
        If Flächen_aus_DB.Count = 0 Then Exit Sub
        If _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then Exit Sub

        If _Flächenarten_Farbe Is Nothing Then
            _Flächenarten_Farbe = New Dictionary(Of String, Color)

            Try
                Dim inifile As String = Path.Combine(ParameterPfad, "Flächen.ini")
                If File.Exists(inifile) = True Then
                    Using s As New StreamReader(inifile, System.Text.Encoding.Default, True)
                        Dim doc As New Nini.Ini.IniDocument(s)

                        For Index = 0 To doc.Sections.Count - 1
                            For n = 0 To doc.Sections(Index).ItemCount - 1
                                Dim item As Ini.IniItem = doc.Sections(Index).GetItem(n)

                                If item.Type = Ini.IniType.KeyAndValue AndAlso item.Value IsNot Nothing Then

                                    item.Value = item.Value.Trim
                                    Try
                                        Select Case item.Name.Trim.ToLower
                                            Case "farbe"
                                                If item.Value.Length = 6 Then
                                                    Dim r As Integer = CInt("&H" & item.Value.Substring(0, 2))
                                                    Dim gr As Integer = CInt("&H" & item.Value.Substring(2, 2))
                                                    Dim b As Integer = CInt("&H" & item.Value.Substring(4, 2))

                                                    ' A name already present makes Add throw; the inner
                                                    ' handler logs it and reading goes on.
                                                    _Flächenarten_Farbe.Add(doc.Sections(Index).Name, Color.FromArgb(r, gr, b))
                                                End If
                                        End Select
                                    Catch ex As Exception
                                        If Debugger.IsAttached Then Debugger.Break()
                                        Fehler_Log_Datei_schreiben(ex, "Ungültiger Wert in der 'Flächen.ini' (Art " & doc.Sections(Index).Name & ")!", False)
                                    End Try
                                End If
                            Next
                        Next
                    End Using
                End If

                For Index = 0 To Flächen_aus_DB.Count - 1
                    Dim item As Fläche_aus_Datenbank = Flächen_aus_DB(Index)

                    ' Database kinds written as r;g;b give their own colour, e.g. 0;128;0 a green
                    ' area; an INI colour of the same name takes precedence.
                    If item.Art IsNot Nothing AndAlso item.Art.Contains(";") AndAlso Not _Flächenarten_Farbe.ContainsKey(item.Art) Then
                        Dim argb As String() = item.Art.Split(";"c)
                        If argb.Length >= 3 AndAlso IsNumeric(argb(0)) AndAlso IsNumeric(argb(1)) AndAlso IsNumeric(argb(2)) Then
                            _Flächenarten_Farbe.Add(item.Art, Color.FromArgb(CInt(argb(0).Trim), CInt(argb(1).Trim), CInt(argb(2).Trim)))
                        End If
                    End If
                Next

            Catch ex As Exception
                If Debugger.IsAttached Then Debugger.Break()
                Fehler_Log_Datei_schreiben(ex, "Fehler beim Einlesen der 'Flächen.ini'!", False)
            End Try
        End If

        ' Slots stay Nothing for unknown kinds or failed calculations, and the drawing loops skip
        ' them.
        Dim thread_Flächen_Punkte(Flächen_aus_DB.Count - 1) As Fläche
        Dim farbe As Color

        For d = 0 To Flächen_aus_DB.Count - 1
            With Flächen_aus_DB(d)
                Try
                    If _Flächenarten_Farbe.TryGetValue(.Art, farbe) Then
                        thread_Flächen_Punkte(d) = Fläche_berechnen(g, farbe, .Y, .X)
                    End If
                Catch ex As Exception
                End Try
            End With
        Next

        ' Excluded areas keep their colour; all others turn light grey.
        If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
            For d = 0 To thread_Flächen_Punkte.Length - 1
                If thread_Flächen_Punkte(d) Is Nothing Then Continue For
                If thread_Flächen_Punkte(d).ist_Exclude = False Then thread_Flächen_Punkte(d).Farbe = Altbestand_Farbe_hellgrau
            Next
        End If

        For d = 0 To thread_Flächen_Punkte.Length - 1
            If thread_Flächen_Punkte(d) Is Nothing Then Continue For

            If thread_Flächen_Punkte(d).ist_Exclude = False Then
                If thread_Flächen_Punkte(d).ist_Kreis = True Then
                    Using Pen_Exclude As New Pen(thread_Flächen_Punkte(d).Farbe, 1)
                        g.DrawPolygon(Pen_Exclude, thread_Flächen_Punkte(d).Points)
                    End Using
                Else
                    brush_A.Color = thread_Flächen_Punkte(d).Farbe
                    Try
                        ' An OverflowException from FillPolygon skips only that area.
                        g.FillPolygon(brush_A, thread_Flächen_Punkte(d).Points)
                    Catch ex As OverflowException
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' When True, Punkte_zeichnen draws symbols and point numbers instead of plain dots.
    ''' </summary>
    Private _Detailmodus As Boolean = False
    Private _Punkt_ist_selektiert As Boolean = False
    ''' <summary>
    ''' Shared pen and brush; each helper sets their colour before drawing, so no colour carries
    ''' over between calls.
    ''' </summary>
    Private pen_1_A As New Pen(Color_normal, 1)
    Private brush_A As New SolidBrush(Color_normal)
    Private Linie_Maximalbreite As Integer = 4
    Private _Beschriftungsarten As Dictionary(Of String, Beschriftungsart)
    Private Text_Minimalgröße As Integer = 9
    ''' <summary>
    ''' Symbol caches keyed by SY, by SY for tinted new-point symbols, and by SY &amp; "_" &amp; ARGB
    ''' of the group or DES colour for tinted symbols. Missing symbols are cached as Nothing so the
    ''' files are not searched again.
    ''' </summary>
    Private _Symbol_Cache As New Dictionary(Of String, Bitmap)
    Private _Symbol_Cache_Neupunkte As New Dictionary(Of String, Bitmap)
    Private _Symbol_Cache_GST As New Dictionary(Of String, Bitmap)
    ''' <summary>
    ''' Pixel limit for point size and selection rings; ReInit replaces it from the INI and derives
    ''' Punkt_Maximalgröße_halb from it.
    ''' </summary>
    Private Punkt_Maximalgröße As Integer = 9
    Private Punkt_Maximalgröße_halb As Integer = CInt(Punkt_Maximalgröße / 2)

    ''' <summary>
    ''' Draws text at a graphic position shifted by the scroll offset, using the shared brush.
    ''' </summary>
    Private Sub Text_Einfach(ByVal Text As String, ByVal g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Farbe As Color, ByVal Schriftart As Font)
        brush_A.Color = Farbe
        g.DrawString(Text, Schriftart, brush_A, CSng((X - Scroll_X)), CSng((Y - Scroll_Y)))
    End Sub

    ''' <summary>
    ''' Draws a point in detail mode. Points not passed as new are greyed or skipped according to
    ''' AltbestandAnzeige unless selected. A symbol file named after SY is used when present, tinted
    ''' for new points or by group or DES colour, with selected symbols on a filled disc; without a
    ''' symbol a plain dot is drawn, filled for selected points.
    ''' </summary>
    Private Sub Punkt_oder_Symbol(ByVal g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Farbe As Color, ByVal GST_bzw_DES_Farbe As Color, ByVal SY As String, ByVal ist_Neupunkt As Boolean, Optional GST As String = "", Optional DES As String = "")

        ' Greyed points lose their symbol and fill colour and fall through to a light grey dot;
        ' selection colours are kept.
        If ist_Neupunkt = False Then
            If _AltbestandAnzeige = eAltbestandAnzeige.hellgrau Then
                If Not Farbe = Color_markiert AndAlso Not Farbe = Color_markiert_und_bestätigt Then
                    Farbe = Altbestand_Farbe_hellgrau
                    GST_bzw_DES_Farbe = Color.Empty
                    SY = String.Empty
                End If
            ElseIf _AltbestandAnzeige = eAltbestandAnzeige.nicht_anzeigen Then
                Exit Sub
            End If
        End If

        If Not SY = String.Empty Then
            Dim bmp As Bitmap = Nothing

            ' The first lookup of a code tries png, jpg, jpeg, gif and bmp under Symbole in the
            ' parameter folder and takes the first file found; codes that are not valid file names
            ' are not looked up.
            If Not _Symbol_Cache.TryGetValue(SY, bmp) Then
                'Bitmap im Cache nicht vorhanden => 'ermitteln
                Dim dn As String
                Dim erw As String

                For n = 0 To 4
                    erw = ""

                    Select Case n
                        Case 0 : erw = ".png"
                        Case 1 : erw = ".jpg"
                        Case 2 : erw = ".jpeg"
                        Case 3 : erw = ".gif"
                        Case 4 : erw = ".bmp"
                    End Select

                    If Global.NorbeTia.Basis.Funktionen.ist_gültiger_Dateiname(SY) = True Then
                        dn = Path.Combine(ParameterPfad, "Symbole\" & SY & erw)

                        If File.Exists(dn) = True Then
                            bmp = New Bitmap(dn)
                            Exit For
                        End If
                    End If
                Next

                _Symbol_Cache.Add(SY, bmp)
            End If

            If Not bmp Is Nothing Then
                ' Selected red symbols are drawn without tint.
                If Not Farbe = Color_markiert Then
                    ' AndAlso binds tighter than OrElse. Without a usable group colour (GST, or
                    ' DES when colouring by DES), new points get the red tint cached per code and
                    ' other points keep the original; with a colour, a tinted copy is cached per
                    ' code and ARGB value.
                    If Not _Farbe_anhand_DES AndAlso (GST = "" OrElse GST_bzw_DES_Farbe.IsEmpty) OrElse
                        (_Farbe_anhand_DES AndAlso (DES = "" OrElse GST_bzw_DES_Farbe.IsEmpty)) Then
                        If ist_Neupunkt = True Then
                            Dim bmp_Neu As Bitmap = Nothing

                            If Not _Symbol_Cache_Neupunkte.TryGetValue(SY, bmp_Neu) Then
                                bmp_Neu = SY_einfärben(bmp, Color_neu)
                                _Symbol_Cache_Neupunkte.Add(SY, bmp_Neu)
                            End If

                            bmp = bmp_Neu
                        End If

                    ElseIf Not GST_bzw_DES_Farbe.IsEmpty Then
                        Dim bmp_Neu As Bitmap = Nothing

                        If Not _Symbol_Cache_GST.TryGetValue(SY & "_" & GST_bzw_DES_Farbe.ToArgb, bmp_Neu) Then
                            bmp_Neu = SY_einfärben(bmp, GST_bzw_DES_Farbe)
                            _Symbol_Cache_GST.Add(SY & "_" & GST_bzw_DES_Farbe.ToArgb, bmp_Neu)
                        End If

                        bmp = bmp_Neu
                    End If
                End If

                X -= Scroll_X
                Y -= Scroll_Y

                ' The symbol is centred on the point with a one pixel shift; the selection disc
                ' behind it is 8 pixels larger in each dimension.
                Dim pp As New Rectangle(CInt(X + 1 - bmp.Width / 2), CInt(Y + 1 - bmp.Height / 2), bmp.Width, bmp.Height)

                ' Selektierung durch einen roten Kreis kennzeichnen
                If Farbe = Color_markiert OrElse Farbe = Color_markiert_und_bestätigt Then

                    Using p As New SolidBrush(Farbe)
                        Dim rec As New Rectangle(CInt(X - bmp.Width / 2 - 4), CInt(Y - bmp.Height / 2 - 4), bmp.Width + 8, bmp.Height + 8)
                        g.FillEllipse(p, rec)
                    End Using
                End If

                g.DrawImage(bmp, pp, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, g_attribute)
                Exit Sub
            End If

        End If

        ' Fallback without a symbol: selected points get a filled dot, others a hollow or
        ' group-coloured dot with its outline drawn over the fill.
        If Farbe = Color_markiert OrElse Farbe = Color_markiert_und_bestätigt Then
            Punkt_Einfach_mit_Füllung(g, CInt(X), CInt(Y), Farbe, GST_bzw_DES_Farbe, GST, DES, True)
        Else
            Punkt_Einfach_ohne_Füllung(g, CInt(X), CInt(Y), Farbe, GST_bzw_DES_Farbe, GST, DES, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns a recoloured copy: every pixel whose ARGB value is neither opaque white nor that of
    ''' Color.Transparent takes the given colour, so the symbol keeps its shape.
    ''' </summary>
    Private Shared Function SY_einfärben(ByVal SY_Quelle As Bitmap, ByVal Farbe As Color) As Bitmap
        Dim bmp_Neu As New Bitmap(SY_Quelle)

        For w = 0 To bmp_Neu.Width - 1
            For h = 0 To bmp_Neu.Height - 1
                Dim cPixel As Color = bmp_Neu.GetPixel(w, h)
                If cPixel.ToArgb = Color.White.ToArgb Then
                ElseIf cPixel.ToArgb = Color.Transparent.ToArgb Then
                Else
                    'Alle anderen Farben einfärben
                    bmp_Neu.SetPixel(w, h, Farbe)
                End If
            Next
        Next

        Return bmp_Neu
    End Function

    ''' <summary>
    ''' Draws a selection ring: the position moves up and left by half the given size and the
    ''' diameter doubles. For a point at 100 with maximum 9, the caller passes 91 and 18; this gives
    ''' 82 and 36, a ring from 82 to 118 centred on 100. The pen is 1 pixel for doubled sizes up to
    ''' 4, otherwise 2, times Skalierungsfaktor_X.
    ''' </summary>
    Private Sub Punkt_gewählt_Markierung(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Größe As Integer, Optional ByVal GST As String = "", Optional ByVal DES As String = "")
        X = CInt(X - Größe / 2)
        Y = CInt(Y - Größe / 2)
        Größe = Größe * 2

        Using Pen As New Pen(Color_markiert, If(Größe <= 4, 1, 2) * Skalierungsfaktor_X)
            Dim r As New Color()

            ' Farbe_zu_GST or Farbe_zu_DES supplies the ring colour; an empty result keeps red.
            If Not _Farbe_anhand_DES Then
                If Not GST = "" Then
                    r = Farbe_zu_GST(GST)
                End If
            Else
                If Not DES = "" Then
                    r = Farbe_zu_DES(DES)
                End If
            End If

            If Not r.IsEmpty Then
                Pen.Color = r
            End If

            g.DrawEllipse(Pen, X, Y, Größe, Größe)
        End Using
    End Sub

    ''' <summary>
    ''' Draws a hollow dot, or a dot filled with the group colour when one is given, outlined in
    ''' Farbe on request. The radius is Zentrum_Add, equal to the zoom, until the diameter exceeds
    ''' Punkt_Maximalgröße, then Punkt_Maximalgröße_halb. Example with maximum 9: zoom 3 gives
    ''' radius 3, zoom 5 gives diameter 10 and radius 4.
    ''' </summary>
    Private Sub Punkt_Einfach_ohne_Füllung(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Farbe As Color, ByVal GST_bzw_DES_Farbe As Color, Optional ByVal GST As String = "", Optional ByVal DES As String = "", Optional Umrandung_bei_Füllung_zeichnen As Boolean = False)
        X -= Scroll_X
        Y -= Scroll_Y

        If Zentrum_Add_doppelt > Punkt_Maximalgröße Then
            If Not GST_bzw_DES_Farbe.IsEmpty Then
                Punkt_Einfach_2_mit_Füllung(g, X, Y, Punkt_Maximalgröße_halb, GST_bzw_DES_Farbe)
                If Umrandung_bei_Füllung_zeichnen = True Then Punkt_Einfach_2_ohne_Füllung(g, X, Y, Punkt_Maximalgröße_halb, Farbe)
            Else
                Punkt_Einfach_2_ohne_Füllung(g, X, Y, Punkt_Maximalgröße_halb, Farbe)
            End If

        Else
            If Not GST_bzw_DES_Farbe.IsEmpty Then
                Punkt_Einfach_2_mit_Füllung(g, X, Y, CInt(Zentrum_Add), GST_bzw_DES_Farbe)
                If Umrandung_bei_Füllung_zeichnen = True Then Punkt_Einfach_2_ohne_Füllung(g, X, Y, CInt(Zentrum_Add), Farbe)
            Else
                Punkt_Einfach_2_ohne_Füllung(g, X, Y, CInt(Zentrum_Add), Farbe)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws a dot filled in Farbe with the same radius rule; red dots also get the selection ring,
    ''' sized from the maximum or from the point diameter.
    ''' </summary>
    Private Sub Punkt_Einfach_mit_Füllung(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Farbe As Color, ByVal GST_bzw_DES_Farbe As Color, Optional ByVal GST As String = "", Optional ByVal DES As String = "", Optional Umrandung_bei_Füllung_zeichnen As Boolean = False)
        X -= Scroll_X
        Y -= Scroll_Y

        If Zentrum_Add_doppelt > Punkt_Maximalgröße Then
            'Selektierung durch einen roten Kreis kennzeichnen
            If Farbe = Color_markiert Then
                Punkt_gewählt_Markierung(g, X - Punkt_Maximalgröße, Y - Punkt_Maximalgröße, Punkt_Maximalgröße * 2, GST, DES)
            End If

            Punkt_Einfach_2_mit_Füllung(g, X, Y, Punkt_Maximalgröße_halb, Farbe)
        Else
            'Selektierung durch einen roten Kreis kennzeichnen
            If Farbe = Color_markiert Then
                Punkt_gewählt_Markierung(g, CInt(X - Zentrum_Add_doppelt), CInt(Y - Zentrum_Add_doppelt), CInt(Zentrum_Add_doppelt * 2), GST, DES)
            End If

            Punkt_Einfach_2_mit_Füllung(g, X, Y, CInt(Zentrum_Add), Farbe)
        End If
    End Sub

    ''' <summary>
    ''' A radius of 1 draws a small square instead of an ellipse.
    ''' </summary>
    Private Sub Punkt_Einfach_2_ohne_Füllung(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Radius As Integer, ByVal Farbe As Color)
        pen_1_A.Color = Farbe
        If Radius = 1 Then
            g.DrawRectangle(pen_1_A, X - Radius, Y - Radius, Radius * 2, Radius * 2)
        Else
            g.DrawEllipse(pen_1_A, X - Radius, Y - Radius, Radius * 2, Radius * 2)
        End If
    End Sub

    Private Sub Punkt_Einfach_2_mit_Füllung(ByVal g As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal Radius As Integer, ByVal Farbe As Color)
        brush_A.Color = Farbe
        If Radius = 1 Then
            g.FillRectangle(brush_A, X - Radius, Y - Radius, Radius * 2, Radius * 2)
        Else
            g.FillEllipse(brush_A, X - Radius, Y - Radius, Radius * 2, Radius * 2)
        End If
    End Sub

#End Region

#Region "Funktionen übergreifend"

    ''' <summary>
    ''' Switches to point search, clears all selections with their events and forces a full redraw.
    ''' </summary>
    Public Sub Punktsuche()
        Selektion_Aufheben()
        _Liniensuche = False
        _Punktsuche = True
        _Update_alles = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' Switches to line search, clears all selections with their events and forces a full redraw.
    ''' </summary>
    Public Sub Liniensuche()
        Selektion_Aufheben()
        _Liniensuche = True
        _Punktsuche = False
        _Update_alles = True
        Invalidate()
    End Sub

#End Region

#Region "Berechnungszoom"

    ''' <summary>
    ''' Lets Linien_Zeichnen draw the temporary calculation lines; Berechnungszoom_durchführen sets
    ''' it.
    ''' </summary>
    Private _Berechnungszoom_Linien_zeigen As Boolean = False

    ''' <summary>
    ''' Hides the calculation lines and rebuilds the display. The temporary entries stay in _Linien
    ''' until a later Berechnungszoom_durchführen or ReInit removes them.
    ''' </summary>
    Public Sub Berechnungszoom_Linien_ausblenden()
        _Berechnungszoom_Linien_zeigen = False

        Anzeige_neu_aufbauen()
    End Sub

    ''' <summary>
    ''' Zooms to the calculation points: collects their Punkt objects, replaces the temporary lines,
    ''' switches their display on and passes the pixel box of the points to Zoom_Optimal with the
    ''' margin factor. Does nothing without calculation points, and numbers missing from _Punkte are
    ''' ignored.
    ''' </summary>
    Public Sub Berechnungszoom_durchführen()
        If Berechnungszoom_zu_berücksichtigende_Punkte.Count = 0 Then Exit Sub

        Dim Punkte_Berechnungszoom As New List(Of Punktmatrix.Punkt)

        For Index = 0 To Berechnungszoom_zu_berücksichtigende_Punkte.Count - 1
            For Punkt_Index = 0 To _Punkte.Count - 1
                If _Punkte(Punkt_Index).Punktnummer_Decimal = Berechnungszoom_zu_berücksichtigende_Punkte(Index) Then
                    Punkte_Berechnungszoom.Add(_Punkte(Punkt_Index))
                    Exit For
                End If
            Next
        Next

        ' Calculation lines are added to _Linien as temporary lines, in place of those an earlier
        ' zoom added. Linien_Zeichnen draws them in its second pass only.
        _Linien.RemoveAll(Function(l) l.ist_temporäre_Linie_aus_Berechnung)
        If Berechnungszoom_Linien.Count > 0 Then
            For Index = 0 To Berechnungszoom_Linien.Count - 1
                With Berechnungszoom_Linien(Index)
                    Linie_Hinzufügen(.Punkt_1_Nummer, .Punkt_2_Nummer, Punktmatrix.Linie.mögliche_Herkunft.Berechnung, 0,
                                     "", 0, 0, True, _Berechnungszoom_Berechnungsart, 0D, 0D, 0, .Beschriftung_Punkt_1, .Beschriftung_Punkt_2,
                                     .Berechnung_Punktcode)
                End With
            Next
        End If

        _Berechnungszoom_Linien_zeigen = True

        Dim KCenter_Y_min As Double = Double.MaxValue
        Dim KCenter_Y_max As Double = Double.MinValue
        Dim KCenter_X_min As Double = Double.MaxValue
        Dim KCenter_X_max As Double = Double.MinValue

        ' Without any found point no zoom happens, although the lines are already switched on.
        If Punkte_Berechnungszoom.Count > 0 Then

            For i = 0 To Punkte_Berechnungszoom.Count - 1
                If Punkte_Berechnungszoom(i).X < KCenter_X_min Then KCenter_X_min = Punkte_Berechnungszoom(i).X
                If Punkte_Berechnungszoom(i).X > KCenter_X_max Then KCenter_X_max = Punkte_Berechnungszoom(i).X
                If Punkte_Berechnungszoom(i).Y < KCenter_Y_min Then KCenter_Y_min = Punkte_Berechnungszoom(i).Y
                If Punkte_Berechnungszoom(i).Y > KCenter_Y_max Then KCenter_Y_max = Punkte_Berechnungszoom(i).Y
            Next

            ' The box is in current pixel positions; Zoom_Optimal scales it for the zooms it
            ' tries.
            Zoom_Optimal(KCenter_X_min, KCenter_Y_min, KCenter_X_max, KCenter_Y_max, True)
            myfrmPunktmatrix.Maßstab_aktualisieren()
        End If
    End Sub

    ''' <summary>
    ''' Numbers of the points in the current calculation, sorted ascending.
    ''' </summary>
    Public Berechnungszoom_zu_berücksichtigende_Punkte As New List(Of Decimal)
    Private _Berechnungszoom_Punkte_wie_übergeben As New List(Of Decimal)
    Public Berechnungszoom_Linien As New List(Of Punktmatrix.Linie)
    Private _Berechnungszoom_Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn
    ''' <summary>
    ''' Values whose meaning depends on the calculation type, e.g. the two radii at 0 and 1 for
    ''' Bogenschnitt; the cases that read them need the list set.
    ''' </summary>
    Private _Berechnungszoom_Daten As List(Of Object)

    ''' <summary>
    ''' A number that cannot be converted throws.
    ''' </summary>
    Public Sub Berechnungszoom_initialisiere_Punkte(ParamArray PNR() As String)
        Berechnungszoom_zu_berücksichtigende_Punkte.Clear()
        Berechnungszoom_Linien.Clear()

        If PNR IsNot Nothing AndAlso PNR.Length > 0 Then
            For Index = 0 To PNR.Length - 1
                ' Convert.ToDecimal uses the current culture, hence the dot to comma replacement:
                ' with a comma decimal separator "12.5" is read as twelve and a half.
                Berechnungszoom_zu_berücksichtigende_Punkte.Add(Convert.ToDecimal(PNR(Index).Replace(".", ",")))
            Next
        End If

        ' This ascending order is required by the BinarySearch calls in Punkte_zeichnen. Duplicate
        ' numbers are kept. The order passed is kept aside for the circle centre.
        _Berechnungszoom_Punkte_wie_übergeben = New List(Of Decimal)(Berechnungszoom_zu_berücksichtigende_Punkte)
        Berechnungszoom_zu_berücksichtigende_Punkte.Sort(Function(p1, p2) p1.CompareTo(p2))
    End Sub

    Public Sub Berechnungszoom_initialisiere_Linien(ByVal Linienliste As List(Of Punktmatrix.Linie), ByVal Berechnungsart As Berechnung.Typdefinitionen, Optional ByVal Berechnungsdaten As List(Of Object) = Nothing)
        ' Keeps the caller's list object itself, so later changes to it show up here.
        Berechnungszoom_Linien = Linienliste
        _Berechnungszoom_Berechnungsart = Berechnungsart
        _Berechnungszoom_Daten = Berechnungsdaten
    End Sub

    ''' <summary>
    ''' Nothing clears the current list instead of replacing it.
    ''' </summary>
    Public Sub Berechungszoom_initialisiere_Punktcodes(ByVal PNR_und_Punktcode As List(Of PNR_und_Punktcode))
        If Not PNR_und_Punktcode Is Nothing Then
            Berechungszoom_PNR_und_Punktcode = PNR_und_Punktcode
        Else
            Berechungszoom_PNR_und_Punktcode.Clear()
        End If
    End Sub

    Public Berechungszoom_PNR_und_Punktcode As New List(Of PNR_und_Punktcode)
    ''' <summary>
    ''' Margin factor for the calculation zoom, read from the INI on first use; a value outside 1 to
    ''' 10 or a failed read gives 1.75.
    ''' </summary>
    Private _Berechnungszoom_Umringsfaktor As Double = 0.0

    ''' <summary>
    ''' Finds the largest zoom at which a pixel box fits the parent, applies it and scrolls. Without
    ''' arguments the box of all points is used, and given bounds are put in order. The box is
    ''' divided by Zoom_Faktor + 1, then scaled by each zoom tried, from 2000 down in steps of 0.1;
    ''' with mit_Umring_Faktor, the box times the margin factor must fit.
    ''' </summary>
    Public Sub Zoom_Optimal(Optional ByVal X1 As Double = -1,
                            Optional ByVal Y1 As Double = -1,
                            Optional ByVal X2 As Double = -1,
                            Optional ByVal Y2 As Double = -1,
                            Optional mit_Umring_Faktor As Boolean = False)

        Dim DrawingRec_Height As Integer
        Dim DrawingRec_Width As Integer

        Dim ende_Koordinate_X As Double
        Dim start_Koordinate_X As Double
        Dim ende_Koordinate_Y As Double
        Dim start_Koordinate_Y As Double

        Dim temp As Double

        Dim temp_zoom As Double = Zoom_Faktor + 1

        ' All four defaults of -1 stand for "all points"; starting from the graphic size and 0
        ' lets the loop shrink and grow the box to the points.
        If X1 = -1 AndAlso X2 = -1 AndAlso Y1 = -1 AndAlso Y2 = -1 Then
            start_Koordinate_X = Width_Grafik

            ende_Koordinate_X = 0

            start_Koordinate_Y = Height_Grafik
            ende_Koordinate_Y = 0
            If _Punkte.Count > 0 Then
                For i = 0 To _Punkte.Count - 1
                    If _Punkte(i).X < start_Koordinate_X Then start_Koordinate_X = _Punkte(i).X
                    If _Punkte(i).X > ende_Koordinate_X Then ende_Koordinate_X = _Punkte(i).X

                    If _Punkte(i).Y < start_Koordinate_Y Then start_Koordinate_Y = _Punkte(i).Y
                    If _Punkte(i).Y > ende_Koordinate_Y Then ende_Koordinate_Y = _Punkte(i).Y
                Next
            End If
        Else
            start_Koordinate_X = X1
            ende_Koordinate_X = X2
            start_Koordinate_Y = Y1
            ende_Koordinate_Y = Y2

            If start_Koordinate_X > ende_Koordinate_X Then
                temp = CInt(ende_Koordinate_X)
                ende_Koordinate_X = start_Koordinate_X
                start_Koordinate_X = temp
            End If

            If start_Koordinate_Y > ende_Koordinate_Y Then
                temp = CInt(ende_Koordinate_Y)
                ende_Koordinate_Y = start_Koordinate_Y
                start_Koordinate_Y = temp
            End If
        End If

        DrawingRec_Width = Parent.Width
        DrawingRec_Height = Parent.Height

        ende_Koordinate_X = ende_Koordinate_X / temp_zoom
        start_Koordinate_X = start_Koordinate_X / temp_zoom

        start_Koordinate_Y = start_Koordinate_Y / temp_zoom
        ende_Koordinate_Y = ende_Koordinate_Y / temp_zoom

        If _Berechnungszoom_Umringsfaktor = 0 Then
            Try
                Dim tempUMRF As Double = INI_Wert_lesen(INIWert.Berechnungszoom_Umringsfaktor)
                If tempUMRF < 1 OrElse tempUMRF > 10 Then
                    _Berechnungszoom_Umringsfaktor = 1.75
                Else
                    _Berechnungszoom_Umringsfaktor = tempUMRF
                End If
            Catch ex As Exception
                _Berechnungszoom_Umringsfaktor = 1.75
            End Try
        End If

        Dim theoret_scroll_x As Integer = 0
        Dim theoret_scroll_y As Integer = 0

        ' Example: a 100 pixel box at zoom 1 becomes 50. With an 800 pixel parent and margin 1.75,
        ' the first zoom with 50 * zoom * 1.75 below 800 fits, about 9.1. If no zoom fits,
        ' Zoom_Faktor keeps the last value tried, near 1, no rebuild runs and the scroll goes to
        ' 0, 0.
        For dec = Max_Zoom_Faktor To 1 Step -0.1
            Zoom_Faktor = dec

            Dim ende_X As Double = ende_Koordinate_X * Zoom_Faktor
            Dim ende_Y As Double = ende_Koordinate_Y * Zoom_Faktor

            Dim start_X As Double = start_Koordinate_X * Zoom_Faktor
            Dim start_Y As Double = start_Koordinate_Y * Zoom_Faktor

            Dim test_Width As Double = (ende_X - start_X)
            Dim test_Height As Double = (ende_Y - start_Y)

            If mit_Umring_Faktor = False AndAlso test_Width < DrawingRec_Width AndAlso test_Height < DrawingRec_Height OrElse
                mit_Umring_Faktor = True AndAlso test_Width * _Berechnungszoom_Umringsfaktor < DrawingRec_Width AndAlso
                test_Height * _Berechnungszoom_Umringsfaktor < DrawingRec_Height Then

                Dim _Zoom_prüfen As Boolean = True

                ' With the margin, points lying exactly on the passed bounds are looked up; if all
                ' four are found, the rebuild runs and the scroll centres on their new positions.
                If mit_Umring_Faktor = True Then
                    Dim index_X1 As Integer = -1
                    Dim index_X2 As Integer = -1
                    Dim index_Y1 As Integer = -1
                    Dim index_Y2 As Integer = -1

                    For p = 0 To _Punkte.Count - 1
                        If _Punkte(p).X = X1 Then
                            index_X1 = p
                        ElseIf _Punkte(p).X = X2 Then
                            index_X2 = p
                        End If

                        If _Punkte(p).Y = Y1 Then
                            index_Y1 = p
                        ElseIf _Punkte(p).Y = Y2 Then
                            index_Y2 = p
                        End If
                    Next

                    If index_X1 > -1 AndAlso index_X2 > -1 AndAlso index_Y1 > -1 AndAlso index_Y2 > -1 Then

                        _Zoom_prüfen = False

                        Anzeige_neu_aufbauen()

                        theoret_scroll_x = CInt((_Punkte(index_X1).X + _Punkte(index_X2).X) / 2 - DrawingRec_Width / 2)
                        theoret_scroll_y = CInt((_Punkte(index_Y1).Y + _Punkte(index_Y2).Y) / 2 - DrawingRec_Height / 2)
                        Exit For
                    End If
                End If

                ' Otherwise the scroll target is the centre of the scaled box.
                If _Zoom_prüfen Then
                    theoret_scroll_x = CInt(start_X + test_Width / 2)
                    theoret_scroll_y = CInt(start_Y + test_Height / 2)

                    Anzeige_neu_aufbauen()
                    Exit For
                End If
            End If
        Next

        ' The scroll position is set while painting is suppressed, then a single invalidation
        ' redraws.
        _paint_läuft = True
        _letzter_Zoomfaktor = Zoom_Faktor

        Dim tp As Scrolling_Panel_Wrapper = Parent_Touchpanel()

        tp.Scrolling_X = theoret_scroll_x
        tp.Scrolling_Y = theoret_scroll_y

        _paint_läuft = False
        Invalidate()
    End Sub

    ''' <summary>
    ''' Lets callers suspend and resume painting through _paint_läuft.
    ''' </summary>
    Public Sub Neuzeichnen_unterbinden(Unterbinden As Boolean)
        _paint_läuft = Unterbinden
    End Sub

#End Region

#Region "Verwaltung Punktbereiche"

    ''' <summary>
    ''' Cluster used by Punkte_neu_anordnen; its first point is the anchor for the distance test.
    ''' </summary>
    Private Class Bereich
        Public Punkte As New List(Of Punktmatrix.Punkt)
    End Class

    ''' <summary>
    ''' Tells Punkt_zu_PNR to rebuild its samples; set when the point list is reloaded.
    ''' </summary>
    Private _Punkt_zu_PNR_Cache_neu_aufbauen As Boolean = True
    Private _Punkt_zu_PNR_Punkte_PNR_Index As New List(Of PNR_Index)

#End Region

#Region "Aktuelle Position (Variablen)"

    Private _aktuelle_Position_anzeigen As Boolean = False
    Private _aktuelle_Position_verfolgen As Boolean = True
    ''' <summary>
    ''' Last drawn GPS position in graphic pixels, or Nothing when hidden or outside the graphic.
    ''' </summary>
    Private _aktuelle_Position As Lage

#End Region

#Region "Konstruktor"

    ''' <summary>
    ''' Sizes the buffer as soon as a parent exists; the mouse and paint handlers are attached with
    ''' AddHandler here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Aktualisiere_Größe()

        AddHandler Me.MouseDown, AddressOf picGrafik_MouseDown
        AddHandler Me.MouseUp, AddressOf ctrlPunktmatrix_MouseUp
        AddHandler Me.Paint, AddressOf picGrafik_Paint
    End Sub

#End Region

#Region "Sprungziele"

    ''' <summary>
    ''' Finds the point by number with a linear scan, optionally makes it the only selection and
    ''' raises Punkt_gewählt without neighbours, then returns the scroll position that centres it.
    ''' Returns Point.Empty when the number is missing; an unparsable number throws.
    ''' </summary>
    Public Function Springe_zu_PNR(ByVal PNR As String, ByVal Selektieren As Boolean, Optional ByVal direkt_scrollen As Boolean = True) As Point
        Dim PNR_Dec As Decimal = Convert.ToDecimal(PNR.Trim.Replace(".", ","))

        For i = 0 To _Punkte.Count - 1
            If _Punkte(i).Punktnummer_Decimal = PNR_Dec Then
                If Selektieren = True Then
                    Selektion_Aufheben()
                    _Punkte(i).Markiert = True
                    RaiseEvent Punkt_gewählt(_Punkte(i), Nothing)
                End If

                Return Springe_zu_Position(CInt(_Punkte(i).X), CInt(_Punkte(i).Y), direkt_scrollen)
            End If
        Next

        Return Point.Empty
    End Function

    ''' <summary>
    ''' Scroll position that puts (X, Y) in the middle of the parent: X 1000 with an 800 pixel
    ''' parent gives 600. With direkt_scrollen the panel scrolls there at once.
    ''' </summary>
    Public Function Springe_zu_Position(ByVal X As Integer, ByVal Y As Integer, Optional ByVal direkt_scrollen As Boolean = True) As Point
        Dim Ziel_X As Integer = CInt(X - Parent.Width / 2)
        Dim Ziel_Y As Integer = CInt(Y - Parent.Height / 2)

        If direkt_scrollen = True Then
            Dim tp As Scrolling_Panel_Wrapper = Parent_Touchpanel()
            _paint_läuft = True
            tp.Scrolling_X = Ziel_X
            _paint_läuft = False
            tp.Scrolling_Y = Ziel_Y
        End If

        Return New Point(Ziel_X, Ziel_Y)
    End Function

    ''' <summary>
    ''' The parent must be a ctrlPunktmatrix_mit_Scrolling, as CType throws otherwise; without a
    ''' parent Nothing is returned.
    ''' </summary>
    Private Function Parent_Touchpanel() As Scrolling_Panel_Wrapper
        If Parent Is Nothing Then Return Nothing

        Return CType(Parent, ctrlPunktmatrix_mit_Scrolling).Panel1
    End Function

#End Region

#Region "Linienverwaltung"

    ''' <summary>
    ''' Adds a line between two points found by number, or nothing when either is missing from
    ''' _Punkte.
    ''' </summary>
    Public Sub Linie_Hinzufügen(ByVal PNR1 As String, ByVal PNR2 As String,
                                Optional ByVal Herkunft As Punktmatrix.Linie.mögliche_Herkunft = Punktmatrix.Linie.mögliche_Herkunft.manuell_und_nicht_gespeichert,
                                Optional ByVal Radius As Double = 0,
                                Optional ByVal Art As String = "",
                                Optional ByVal Suchstart1 As Integer = 0,
                                Optional ByVal Datenbank_ID As Integer = 0,
                                Optional ByVal ist_temporäre_Linie_aus_Berechnung As Boolean = False,
                                Optional ByVal ist_temporäre_Linie_aus_Berechnung_Berechnungsart As Berechnung.Typdefinitionen = Berechnung.Typdefinitionen.Dateibeginn,
                                Optional ByVal PNR1_Dec As Decimal = 0,
                                Optional ByVal PNR2_Dec As Decimal = 0,
                                Optional ByVal Suchstart2 As Integer = 0,
                                Optional ByVal PNR1_Beschriftung As String = "",
                                Optional ByVal PNR2_Beschriftung As String = "",
                                Optional ByVal Linie_aus_Berechnung_Punktcode As Berechnungsschritt.mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung)

        ' Only PNR1_Dec decides whether the numbers are parsed: a caller passing PNR1_Dec must
        ' pass PNR2_Dec too, since PNR2_Dec is then used as given.
        If PNR1_Dec = 0 Then
            PNR1_Dec = Convert.ToDecimal(PNR1.Trim.Replace(".", ","))
            PNR2_Dec = Convert.ToDecimal(PNR2.Trim.Replace(".", ","))
        End If

        Dim Index1 As Integer = Punktindex(PNR1_Dec)
        Dim Index2 As Integer = Punktindex(PNR2_Dec)

        If Index1 > -1 AndAlso Index2 > -1 Then
            Dim neue_Linie As New Punktmatrix.Linie("", "", "", "", "", "", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung)
            neue_Linie.Punkt_1_Index = Index1
            neue_Linie.Punkt_2_Index = Index2
            neue_Linie.Punkt_1_Nummer = PNR1
            neue_Linie.Punkt_2_Nummer = PNR2
            neue_Linie.Radius = Radius
            ' The line type is stored trimmed and in lower case, as used in the pen keys.
            neue_Linie.Art = Art.ToLower.Trim
            neue_Linie.Herkunft = Herkunft
            neue_Linie.Beschriftung_Punkt_1 = PNR1_Beschriftung
            neue_Linie.Beschriftung_Punkt_2 = PNR2_Beschriftung
            neue_Linie.Berechnung_Punktcode = Linie_aus_Berechnung_Punktcode
            neue_Linie.Datenbank_ID = Datenbank_ID
            neue_Linie.ist_temporäre_Linie_aus_Berechnung = ist_temporäre_Linie_aus_Berechnung
            neue_Linie.ist_temporäre_Linie_aus_Berechnung_Berechnungsart = ist_temporäre_Linie_aus_Berechnung_Berechnungsart
            _Linien.Add(neue_Linie)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds lines after the points were reloaded: drops derived lines and reindexes the rest,
    ''' builds AUTOGRAF and topography lines from the stored calculations, then adds the database
    ''' lines. Each source runs in its own Try, so a failure in one still lets the others load.
    ''' </summary>
    Public Sub Linien_neu_auswerten()
        If Forms_laden_abgeschlossen = False Then Exit Sub
        If _Punkte.Count = 0 Then Exit Sub

        ' Only derived lines are removed: AUTOGRAF, database and saved manual ones. Unsaved manual
        ' lines and calculation lines remain. Their point indices are found anew from their point
        ' numbers, as the reloaded _Punkte may hold other points; a line whose point is gone is
        ' dropped, as Linie_Hinzufügen drops it.
        If _Linien.Count > 0 Then
            For i = _Linien.Count - 1 To 0 Step -1
                Select Case _Linien(i).Herkunft
                    Case Punktmatrix.Linie.mögliche_Herkunft.AUTOGRAF, Punktmatrix.Linie.mögliche_Herkunft.Datenbank,
                             Punktmatrix.Linie.mögliche_Herkunft.Datenbank_manuell_angelegt
                        _Linien.RemoveAt(i)
                    Case Else
                        _Linien(i).Punkt_1_Index = Punktindex(_Linien(i).Punkt_1_Nummer)
                        _Linien(i).Punkt_2_Index = Punktindex(_Linien(i).Punkt_2_Nummer)
                        If _Linien(i).Punkt_1_Index < 0 OrElse _Linien(i).Punkt_2_Index < 0 Then _Linien.RemoveAt(i)
                End Select
            Next

            _Linien.TrimExcess()
        End If

        ' Generated parallel points get numbers counting up by 1 from this start, one per point,
        ' across both the AUTOGRAF and topography passes.
        Dim PNR_Parallelpunkt As Decimal = 7777777.789D
        Dim AUTOGRAF_Rohdaten As New List(Of Linienerfassung_Autograf.Auswertung.Rohdatensatz)
        Dim Topo_Rohdaten As New List(Of Linienerfassung.Auswertung.Rohdatensatz)

        Try
            ' Every step of every calculation is read. Steps with one of the listed symbol codes
            ' become raw AUTOGRAF records, and the line captures stored as XML in each step give
            ' topography records for line points, line ends and closings.
            Dim Berechnungen As List(Of Berechnung) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungen_für_AUTOGRAF_Auswertung("")

            For b = 0 To Berechnungen.Count - 1
                Dim Schritte As List(Of Berechnungsschritt) = Globale_Objekte.SQL_Datenbankzugriff.getBerechnungsschritte_für_AUTOGRAF_Auswertung(Berechnungen(b).ID)

                For s = 0 To Schritte.Count - 1
                    With Schritte(s)
                        Dim SY As String = .hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.SY_Symbolcode).Trim

                        Select Case SY
                            Case Linienerfassung_Autograf.Optionen.SY_81_Linienpunkt, Linienerfassung_Autograf.Optionen.SY_82_Bogenanfang,
                                     Linienerfassung_Autograf.Optionen.SY_83_Bogenende, Linienerfassung_Autograf.Optionen.SY_31_Rechteck,
                                     Linienerfassung_Autograf.Optionen.SY_32_Kreis, Linienerfassung_Autograf.Optionen.SY_6_Einzelbaum
                                Dim AG_Satz As New Linienerfassung_Autograf.Auswertung.Rohdatensatz
                                AG_Satz.SY = SY
                                AG_Satz.PNR = .hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1).Trim
                                AG_Satz.BEM = .hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Bemerkung).Trim
                                AG_Satz.BerechnungID = .gehört_zu_Berechnung_ID
                                AUTOGRAF_Rohdaten.Add(AG_Satz)
                        End Select

                        Dim Linienerfassungen As List(Of Linienerfassung) = Linienerfassung.FromXMLString(.hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.Linienerfassungen))

                        For Each LE As Linienerfassung In Linienerfassungen
                            Select Case LE.Linienfunktion
                                Case Linienerfassung.eLinienfunktion.Linienpunkt, Linienerfassung.eLinienfunktion.Linienende,
                                         Linienerfassung.eLinienfunktion.Linienschluss
                                    Dim Topo_Satz As New Linienerfassung.Auswertung.Rohdatensatz
                                    Topo_Satz.PNR = .hole_Wert(Berechnungsschritt.mögliche_Eigenschaften.PNR1).Trim
                                    Topo_Satz.BerechnungID = Berechnungen(b).ID
                                    Topo_Satz.Liniendaten = LE
                                    Topo_Rohdaten.Add(Topo_Satz)
                            End Select
                        Next
                    End With
                Next
            Next

            Dim AUTOGRAF_Linienobjekte As List(Of Linienerfassung_Basis.LinienObjekt) = Linienerfassung_Autograf.Auswertung.Linien_aus_Rohdaten(AUTOGRAF_Rohdaten)

            For Each LO As Linienerfassung_Basis.LinienObjekt In AUTOGRAF_Linienobjekte
                Dim neue_Linie As Punktmatrix.Linie = Linie_aus_Linienobjekt_Generieren(LO, True, False)

                If neue_Linie IsNot Nothing Then
                    ' For an object with a parallel distance, the coordinates of its points are
                    ' collected; if any number is missing from _Punkte, the parallel is dropped by
                    ' setting the distance to 0.
                    If LO.Parallelmaß <> 0 Then
                        For Each PNR As String In LO.PNR
                            Dim P As Punktmatrix.Punkt = Punkt_zu_PNR(Convert.ToDecimal(PNR.Replace(".", ",")))

                            If P IsNot Nothing Then
                                LO.PNRKoordinaten.Add(New Ortho(P.Y_Koordinate_LST, P.X_Koordinate_LST, 0))
                            Else
                                LO.Parallelmaß = 0
                                LO.PNRKoordinaten.Clear()
                                Exit For
                            End If
                        Next
                    End If

                    _Linien.Add(neue_Linie)
                End If
            Next

            ' Each parallel gets new points from its computed coordinates, appended to _Punkte
            ' after the sorted points; a coordinate of (0, 0) makes the parallel invalid and no
            ' line is added for it.
            For Each LO As Linienerfassung_Basis.LinienObjekt In Linienerfassung_Basis.Auswertung.Parallelen_zu_Linienobjekten(AUTOGRAF_Linienobjekte)
                LO.PNR.Clear()

                Dim Parallele_gültig As Boolean = True

                For Each Koordinate As Ortho In LO.Parallelpunkte
                    If Koordinate.Y <> 0 OrElse Koordinate.X <> 0 Then
                        Dim P As New Punktmatrix.Punkt(Nothing, "", "", True, False)
                        P.Punktnummer = PNR_Parallelpunkt.ToString.Replace(",", ".")
                        P.Punktnummer_Decimal = PNR_Parallelpunkt
                        P.Y_Koordinate_LST = Koordinate.Y
                        P.X_Koordinate_LST = Koordinate.X
                        Koordinaten_zu_Grafikposition(P.X_Koordinate_LST, P.Y_Koordinate_LST, P.X, P.Y)
                        LO.PNR.Add(P.Punktnummer)
                        _Punkte.Add(P)
                        PNR_Parallelpunkt += 1
                    Else
                        Parallele_gültig = False
                        Exit For
                    End If
                Next

                ' Parallels use a linear search, which finds the appended points wherever they sit
                ' in the list.
                If Parallele_gültig = True Then
                    Dim neue_Linie As Punktmatrix.Linie = Linie_aus_Linienobjekt_Generieren(LO, False, False)
                    If neue_Linie IsNot Nothing Then _Linien.Add(neue_Linie)
                End If
            Next

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Initialisierung der Linien (AUTOgraf)")
        End Try

        Try
            Dim Topo_Linienobjekte As List(Of Linienerfassung_Basis.LinienObjekt) = Linienerfassung.Auswertung.Linien_aus_Rohdaten(Topo_Rohdaten)

            For Each LO As Linienerfassung_Basis.LinienObjekt In Topo_Linienobjekte
                Dim neue_Linie As Punktmatrix.Linie = Linie_aus_Linienobjekt_Generieren(LO, True, True)

                If neue_Linie IsNot Nothing Then
                    If LO.Parallelmaß <> 0 Then
                        For Each PNR As String In LO.PNR
                            Dim P As Punktmatrix.Punkt = Punkt_zu_PNR(Convert.ToDecimal(PNR.Replace(".", ",")))

                            If P IsNot Nothing Then
                                LO.PNRKoordinaten.Add(New Ortho(P.Y_Koordinate_LST, P.X_Koordinate_LST, 0))
                            Else
                                LO.Parallelmaß = 0
                                LO.PNRKoordinaten.Clear()
                                Exit For
                            End If
                        Next
                    End If

                    _Linien.Add(neue_Linie)
                End If
            Next

            For Each LO As Linienerfassung_Basis.LinienObjekt In Linienerfassung_Basis.Auswertung.Parallelen_zu_Linienobjekten(Topo_Linienobjekte)
                LO.PNR.Clear()

                Dim Parallele_gültig As Boolean = True

                For Each Koordinate As Ortho In LO.Parallelpunkte
                    If Koordinate.Y <> 0 OrElse Koordinate.X <> 0 Then
                        Dim P As New Punktmatrix.Punkt(Nothing, "", "", True, False)
                        P.Punktnummer = PNR_Parallelpunkt.ToString.Replace(",", ".")
                        P.Punktnummer_Decimal = PNR_Parallelpunkt
                        P.Y_Koordinate_LST = Koordinate.Y
                        P.X_Koordinate_LST = Koordinate.X
                        Koordinaten_zu_Grafikposition(P.X_Koordinate_LST, P.Y_Koordinate_LST, P.X, P.Y)
                        LO.PNR.Add(P.Punktnummer)
                        _Punkte.Add(P)
                        PNR_Parallelpunkt += 1
                    Else
                        Parallele_gültig = False
                        Exit For
                    End If
                Next

                If Parallele_gültig = True Then
                    Dim neue_Linie As Punktmatrix.Linie = Linie_aus_Linienobjekt_Generieren(LO, False, True)
                    If neue_Linie IsNot Nothing Then _Linien.Add(neue_Linie)
                End If
            Next

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Initialisierung der Linien (Topographie-Modus)")
        End Try

        Dim Stoppuhr As New Stopwatch
        Stoppuhr.Start()

        ' Database lines become Datenbank or Datenbank_manuell_angelegt lines depending on how
        ' they were created; Linie_Hinzufügen leaves out those whose points are missing.
        Try
            Dim DB_Linien As List(Of Linie_aus_Datenbank) = Linien_aus_DB

            If DB_Linien.Count > 0 Then
                For i = 0 To DB_Linien.Count - 1
                    With DB_Linien(i)
                        Linie_Hinzufügen(.PNR1, .PNR2, If(.manuell_angelegt, Punktmatrix.Linie.mögliche_Herkunft.Datenbank_manuell_angelegt, Punktmatrix.Linie.mögliche_Herkunft.Datenbank),
                                         .Radius, .Art, 0, .ID, False, Berechnung.Typdefinitionen.Dateibeginn, 0D, 0D, 0, "", "",
                                         Berechnungsschritt.mögliche_Punktcodes.Neubestimmung)
                    End With
                Next
            End If
        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Initialisierung der Linien (DB)")
        End Try

        Stoppuhr.Stop()
        Stoppuhr.Stop()
    End Sub

    Private Function Linie_aus_Linienobjekt_Generieren(ByVal LO As Linienerfassung_Basis.LinienObjekt, Optional ByVal PNRBinarySearch As Boolean = True, Optional ByVal istTopographiemodus As Boolean = True) As Punktmatrix.Linie
        If LO Is Nothing Then Return Nothing

        Dim Ebene As String = String.Empty
        Dim Linienart As String = Nothing

        ' In topography mode the object's line type becomes the line type. Otherwise it becomes
        ' the layer, and the line type stays as passed. Rectangles, circles and trees take the
        ' line type set for them in the INI.
        If istTopographiemodus = True Then
            Linienart = LO.Linienart
        Else
            Ebene = LO.Linienart
        End If

        ' Point numbers by object type: a line uses its first two, an arc its first and third as
        ' ends and its second as middle, a spline all of them, a tangent intersection four.
        Select Case LO.Objekttyp
            Case Linienerfassung_Basis.eObjektTyp.Linie
                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(1), Ebene, "", "", "", 0, 0, Nothing, Linienart, PNRBinarySearch)

            Case Linienerfassung_Basis.eObjektTyp.Bogen
                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(2), Ebene, "", LO.PNR(1), "", 0, 0, Nothing, Linienart, PNRBinarySearch)

            Case Linienerfassung_Basis.eObjektTyp.Spline
                Return Linie_aus_Autograf_Generieren(String.Empty, String.Empty, Ebene, "", "", "", 0, 0, LO.PNR, Linienart, PNRBinarySearch)

            Case Linienerfassung_Basis.eObjektTyp.Tangentenschnitt
                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(1), Ebene, "", LO.PNR(2), LO.PNR(3), 0, 0, Nothing, Linienart, PNRBinarySearch)

            Case Linienerfassung_Basis.eObjektTyp.Rechteck
                Linienart = INI_Wert_lesen(INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen).ToLower.Trim

                ' A positive length passes the second point first; otherwise the negated length
                ' goes with the points in order, e.g. -5 becomes 5. A length of 0 leaves the
                ' default line type.
                If LO.Strecke_bzw_Radius > 0 Then
                    Return Linie_aus_Autograf_Generieren(LO.PNR(1), LO.PNR(0), Ebene, "", "", "", LO.Strecke_bzw_Radius, 0, Nothing, Linienart, PNRBinarySearch)
                End If

                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(1), Ebene, "", "", "", LO.Strecke_bzw_Radius * -1, 0, Nothing, Linienart, PNRBinarySearch)

            ' Circles and trees use the same point as both ends, with the object's radius.
            Case Linienerfassung_Basis.eObjektTyp.Kreis
                Linienart = INI_Wert_lesen(INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Flächen).ToLower.Trim
                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(0), Ebene, "", "", "", 0, LO.Strecke_bzw_Radius, Nothing, Linienart, PNRBinarySearch)

            Case Linienerfassung_Basis.eObjektTyp.Baum
                Linienart = INI_Wert_lesen(INIWert.Linienarten_ZeichenArt_G8L_AUTOGRAF_Bäume).ToLower.Trim
                Return Linie_aus_Autograf_Generieren(LO.PNR(0), LO.PNR(0), Ebene, "", "", "", 0, LO.Strecke_bzw_Radius, Nothing, Linienart, PNRBinarySearch)

            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Finds a point by number. Up to 200 points the list is scanned linearly. Above that every
    ''' n-th point is sampled, n being the count over 20 rounded (1000 points: every 50th; 210
    ''' points: CInt(10.5) = 10), and scans start at the last sample whose number is not above the
    ''' wanted one, moving to lower samples if that fails. Returns Nothing when the number is not
    ''' found.
    ''' </summary>
    Private Function Punkt_zu_PNR(ByVal PNR As Decimal) As Punktmatrix.Punkt
        If _Punkte.Count = 0 Then Return Nothing

        If _Punkt_zu_PNR_Cache_neu_aufbauen = True Then
            _Punkt_zu_PNR_Punkte_PNR_Index = New List(Of PNR_Index)

            If _Punkte.Count > 200 Then
                Dim Anzahl_Abschnitte As Integer = 20
                Dim Schrittweite As Integer = CInt(_Punkte.Count / Anzahl_Abschnitte)

                For i = 0 To _Punkte.Count - 1 Step Schrittweite
                    Dim Eintrag As New PNR_Index
                    Eintrag.PNR = _Punkte(i).Punktnummer_Decimal
                    Eintrag.Index = i
                    _Punkt_zu_PNR_Punkte_PNR_Index.Add(Eintrag)
                Next
            End If

            _Punkt_zu_PNR_Cache_neu_aufbauen = False
        End If

        ' Each scan runs to the end of the list, so points appended after the samples were taken,
        ' such as generated parallel points, are still found.
        If _Punkt_zu_PNR_Punkte_PNR_Index.Count > 0 Then
            For i = _Punkt_zu_PNR_Punkte_PNR_Index.Count - 1 To 0 Step -1
                If PNR >= _Punkt_zu_PNR_Punkte_PNR_Index(i).PNR Then
                    For n = _Punkt_zu_PNR_Punkte_PNR_Index(i).Index To _Punkte.Count - 1
                        If _Punkte(n).Punktnummer_Decimal = PNR Then Return _Punkte(n)
                    Next
                End If
            Next
        Else
            For i = 0 To _Punkte.Count - 1
                If _Punkte(i).Punktnummer_Decimal = PNR Then Return _Punkte(i)
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an AUTOGRAF line from point numbers, or returns Nothing when a needed point is
    ''' missing. PNRBinarySearch chooses BinarySearch on the sorted list or a linear scan. The type
    ''' follows the points given: a fourth point makes a tangent intersection, a third an arc, then
    ''' a rectangle width or circle radius; a spline list replaces all of this.
    ''' </summary>
    Private Function Linie_aus_Autograf_Generieren(ByVal PNR1 As String, ByVal PNR2 As String,
                                                   Optional ByVal Ebene_bzw_Startcode As String = "",
                                                   Optional ByVal PNR_Linienanfangspunkt As String = "",
                                                   Optional ByVal PNR_Mittelpunkt_oder_AnfangspunktTangente2 As String = "",
                                                   Optional ByVal PNR_EndpunktTangente2 As String = "",
                                                   Optional ByVal AUTOGRAF_Rechteck_Strecke As Double = 0,
                                                   Optional ByVal AUTOGRAF_Kreis_Radius As Double = 0,
                                                   Optional ByVal Spline_Punktnummern As List(Of String) = Nothing,
                                                   Optional ByVal Linienart As String = Nothing,
                                                   Optional ByVal PNRBinarySearch As Boolean = True) As Punktmatrix.Linie

        Dim neue_Linie As New Punktmatrix.Linie("", "", "", "", "", "", Berechnungsschritt.mögliche_Punktcodes.Neubestimmung)
        neue_Linie.Herkunft = Punktmatrix.Linie.mögliche_Herkunft.AUTOGRAF
        neue_Linie.Update = True

        If Linienart IsNot Nothing Then neue_Linie.Art = Linienart.ToLower

        If Spline_Punktnummern Is Nothing Then
            neue_Linie.Punkt_1_Nummer = PNR1
            neue_Linie.Punkt_2_Nummer = PNR2
            neue_Linie.Punkt_3_Nummer = PNR_Mittelpunkt_oder_AnfangspunktTangente2
            neue_Linie.Punkt_4_Nummer = PNR_EndpunktTangente2

            Dim PNR1_Dec As Decimal = Convert.ToDecimal(PNR1.Replace(".", ","))
            Dim PNR2_Dec As Decimal = Convert.ToDecimal(PNR2.Replace(".", ","))
            Dim PNR3_Dec As Decimal
            Dim PNR4_Dec As Decimal

            ' Empty third and fourth numbers become 0 but are not searched, since each lookup
            ' checks the stored number first.
            If PNR_Mittelpunkt_oder_AnfangspunktTangente2 = "" Then
                PNR3_Dec = CDec("0")
            Else
                PNR3_Dec = Convert.ToDecimal(PNR_Mittelpunkt_oder_AnfangspunktTangente2.Replace(".", ","))
            End If

            If PNR_EndpunktTangente2 = "" Then
                PNR4_Dec = CDec("0")
            Else
                PNR4_Dec = Convert.ToDecimal(PNR_EndpunktTangente2.Replace(".", ","))
            End If

            neue_Linie.Punkt_1_Index = -1
            neue_Linie.Punkt_2_Index = -1
            neue_Linie.Punkt_3_Index = -1
            neue_Linie.Punkt_4_Index = -1

            If PNRBinarySearch = True Then
                Dim Suchpunkt As New Punktmatrix.Punkt(Nothing, "", "", True, False)

                Suchpunkt.Punktnummer_Decimal = PNR1_Dec
                neue_Linie.Punkt_1_Index = _Punkte.BinarySearch(Suchpunkt)

                Suchpunkt.Punktnummer_Decimal = PNR2_Dec
                neue_Linie.Punkt_2_Index = _Punkte.BinarySearch(Suchpunkt)

                If neue_Linie.Punkt_3_Nummer <> String.Empty Then
                    Suchpunkt.Punktnummer_Decimal = PNR3_Dec
                    neue_Linie.Punkt_3_Index = _Punkte.BinarySearch(Suchpunkt)
                End If

                If neue_Linie.Punkt_4_Nummer <> String.Empty Then
                    Suchpunkt.Punktnummer_Decimal = PNR4_Dec
                    neue_Linie.Punkt_4_Index = _Punkte.BinarySearch(Suchpunkt)
                End If
            Else
                ' In the linear scan each point fills at most one slot, the first matching in the
                ' order 1, 2, 3, 4.
                For i = 0 To _Punkte.Count - 1
                    If _Punkte(i).Punktnummer_Decimal = PNR1_Dec Then
                        neue_Linie.Punkt_1_Index = i
                    ElseIf _Punkte(i).Punktnummer_Decimal = PNR2_Dec Then
                        neue_Linie.Punkt_2_Index = i
                    ElseIf _Punkte(i).Punktnummer_Decimal = PNR3_Dec Then
                        If neue_Linie.Punkt_3_Nummer <> String.Empty Then neue_Linie.Punkt_3_Index = i
                    ElseIf _Punkte(i).Punktnummer_Decimal = PNR4_Dec AndAlso neue_Linie.Punkt_4_Nummer <> String.Empty Then
                        neue_Linie.Punkt_4_Index = i
                    End If
                Next
            End If

            If neue_Linie.Punkt_1_Index > -1 AndAlso neue_Linie.Punkt_2_Index > -1 AndAlso
                (neue_Linie.Punkt_3_Nummer = "" OrElse neue_Linie.Punkt_3_Index > -1) AndAlso
                (neue_Linie.Punkt_4_Nummer = "" OrElse neue_Linie.Punkt_4_Index > -1) Then

                ' The layer is the text before the first space, in lower case: "Zaun 12" gives
                ' "zaun".
                If Ebene_bzw_Startcode.Trim.Contains(" ") Then Ebene_bzw_Startcode = Ebene_bzw_Startcode.Substring(0, Ebene_bzw_Startcode.IndexOf(" "))
                neue_Linie.Ebene = Ebene_bzw_Startcode.Trim.ToLower

                If neue_Linie.Punkt_4_Index > -1 Then
                    neue_Linie.LinienArt = Punktmatrix.Linie.mögliche_Linienarten.Tangentenschnitt_PA1PA2_PE1PE2
                ElseIf neue_Linie.Punkt_3_Index > -1 Then
                    neue_Linie.LinienArt = Punktmatrix.Linie.mögliche_Linienarten.Bogen_BA_BM_BE
                ElseIf AUTOGRAF_Rechteck_Strecke > 0 Then
                    neue_Linie.Radius = AUTOGRAF_Rechteck_Strecke
                    neue_Linie.LinienArt = Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Rechteck
                ElseIf AUTOGRAF_Kreis_Radius > 0 Then
                    neue_Linie.Radius = AUTOGRAF_Kreis_Radius
                    neue_Linie.LinienArt = Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Kreis
                End If

                Return neue_Linie
            End If
        Else
            ' Nothing entries are skipped and unknown numbers dropped; the spline needs at least
            ' two found points.
            For i = 0 To Spline_Punktnummern.Count - 1
                If Spline_Punktnummern(i) Is Nothing Then Continue For

                Dim Suchpunkt As New Punktmatrix.Punkt(Nothing, "", "", True, False)
                Suchpunkt.Punktnummer_Decimal = Convert.ToDecimal(Spline_Punktnummern(i).Replace(".", ","))

                Dim Index As Integer = _Punkte.BinarySearch(Suchpunkt)
                If Index >= 0 Then neue_Linie.Spline_Punktindizes.Add(Index)
            Next

            If neue_Linie.Spline_Punktindizes.Count >= 2 Then
                If Ebene_bzw_Startcode.Trim.Contains(" ") Then Ebene_bzw_Startcode = Ebene_bzw_Startcode.Substring(0, Ebene_bzw_Startcode.IndexOf(" "))
                neue_Linie.Ebene = Ebene_bzw_Startcode.Trim.ToLower
                neue_Linie.LinienArt = Punktmatrix.Linie.mögliche_Linienarten.AUTOGRAF_Spline

                Return neue_Linie
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes pending line edits to the database: deletes removed lines that have a database ID and
    ''' stores unsaved manual lines other than point-picking lines, keeping Linien_aus_DB in step.
    ''' It uses its own transaction unless one is already active, and returns before touching the
    ''' database when there is nothing to do. It also resets the point picking calculation type.
    ''' </summary>
    Public Sub Linien_Änderungen_speichern()
        _Punktwahl_Berechnungsart = Berechnung.Typdefinitionen.Dateibeginn

        Dim Anzahl_Änderungen As Integer = 0

        For i = 0 To _Linien_Löschen_Cache.Count - 1
            If _Linien_Löschen_Cache(i).Datenbank_ID > 0 Then Anzahl_Änderungen += 1
        Next

        For i = 0 To Linien.Count - 1
            If Linien(i).Herkunft = Punktmatrix.Linie.mögliche_Herkunft.manuell_und_nicht_gespeichert Then Anzahl_Änderungen += 1
        Next

        If Anzahl_Änderungen = 0 Then Exit Sub

        ' A transaction opened by a caller is left to that caller; only one begun here is
        ' committed here.
        Dim eigene_Transaktion As Boolean = Not Globale_Objekte.SQL_Datenbankzugriff.Transaction_Aktiv

        If eigene_Transaktion = True Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Begin()

        For i = 0 To _Linien_Löschen_Cache.Count - 1
            If _Linien_Löschen_Cache(i).Datenbank_ID > 0 Then
                Globale_Objekte.SQL_Datenbankzugriff.deleteLinie(_Linien_Löschen_Cache(i).Datenbank_ID)

                For n = 0 To Linien_aus_DB.Count - 1
                    If Linien_aus_DB(n).ID = _Linien_Löschen_Cache(i).Datenbank_ID Then
                        Linien_aus_DB.RemoveAt(n)
                        Exit For
                    End If
                Next
            End If
        Next

        For i = 0 To Linien.Count - 1
            If Linien(i).Herkunft = Punktmatrix.Linie.mögliche_Herkunft.manuell_und_nicht_gespeichert Then
                With Linien(i)
                    If .Art <> Linienart_Punktwahl Then
                        Dim DB_Linie As New Linie_aus_Datenbank
                        DB_Linie.PNR1 = .Punkt_1_Nummer
                        DB_Linie.PNR2 = .Punkt_2_Nummer
                        DB_Linie.Art = .Art
                        DB_Linie.manuell_angelegt = True

                        Globale_Objekte.SQL_Datenbankzugriff.setLinie(DB_Linie, True)
                        Linien_aus_DB.Add(DB_Linie)
                    End If
                End With
            End If
        Next

        If eigene_Transaktion = True Then Globale_Objekte.SQL_Datenbankzugriff.Transaction_Commit()
    End Sub

    ''' <summary>
    ''' Undo is last in, first out: the most recently deleted line goes back to _Linien and a full
    ''' redraw follows.
    ''' </summary>
    Public Sub Rückgängig_letzte_gelöschte_Linie()
        If _Linien_Löschen_Cache.Count > 0 Then
            _Linien.Add(_Linien_Löschen_Cache(_Linien_Löschen_Cache.Count - 1))
            _Linien_Löschen_Cache.RemoveAt(_Linien_Löschen_Cache.Count - 1)

            Update_alles = True
            Invalidate()
        End If
    End Sub

#End Region

#Region "Aktuelle Position"

    ''' <summary>
    ''' Takes effect at once by running the timer handler directly and rebuilding the display.
    ''' </summary>
    Public Property aktuelle_Position_anzeigen As Boolean
        Get
            Return _aktuelle_Position_anzeigen
        End Get
        Set(value As Boolean)
            _aktuelle_Position_anzeigen = value
            tmr_Position_Tick(tmr_Position, New EventArgs())
            Anzeige_neu_aufbauen()
        End Set
    End Property

    Public Property aktuelle_Position_verfolgen As Boolean
        Get
            Return _aktuelle_Position_verfolgen
        End Get
        Set(value As Boolean)
            _aktuelle_Position_verfolgen = value
        End Set
    End Property

    ''' <summary>
    ''' Polls the position, disabling the timer while working and enabling it again on every exit.
    ''' With display on, the newest valid GGA sentence from a connected antenna is used, with the
    ''' device data store converted from latitude and longitude to UTM as fallback. The position is
    ''' drawn only inside the graphic, and in follow mode the view jumps when it leaves the visible
    ''' rectangle.
    ''' </summary>
    Private Sub tmr_Position_Tick(sender As Object, e As EventArgs) Handles tmr_Position.Tick
        tmr_Position.Enabled = False

        If aktuelle_Position_anzeigen = True Then
            ' While the GPS measurement form is open, GPS_Position_aktuell is not refreshed here
            ' and its current value is drawn.
            If GPS_Messung_ist_geöffnet = False Then
                GPS_Position_aktuell = Nothing

                If GPS_Antenne IsNot Nothing AndAlso GPS_Antenne.Antenne_verbunden Then
                    Dim NMEA_Daten As List(Of String) = GPS_Antenne.Hole_NMEA_Daten()

                    If NMEA_Daten.Count > 0 Then
                        ' The list is read from its end; a sentence whose coordinates contain a
                        ' zero ends the search without a position.
                        For i = NMEA_Daten.Count - 1 To 0 Step -1
                            Dim Datensatz As New Global.NorbeTia.GPS.GPS_Datensatz(NMEA_Daten(i), True)

                            If Datensatz.Datensatz_ok AndAlso Datensatz.Art = Global.NorbeTia.GPS.GPS_Datensatz.mögliche_Arten.GGA_GPS_Positionsdaten Then
                                Dim Datensätze As New List(Of Global.NorbeTia.GPS.GPS_Datensatz)
                                Datensätze.Add(Datensatz)

                                Dim Koordinaten As frmGPS_Messung.PNR_gemittelte_Koordinaten = Funktionen.GPS.ermittle_Koordinaten_zu_aktueller_Position(0, 0, Datensätze)

                                If Koordinaten.X = 0 OrElse Koordinaten.Y = 0 Then Exit For

                                GPS_Position_aktuell = Koordinaten
                                Exit For
                            End If
                        Next
                    End If
                End If

                Try
                    If GPS_Position_aktuell Is Nothing AndAlso myfrmPunktmatrix.GPSDevice_Datenspeicher IsNot Nothing Then
                        With myfrmPunktmatrix.GPSDevice_Datenspeicher
                            If .SatellitesInView > 0 AndAlso .Position IsNot Nothing Then
                                Dim UTM_Position As New frmGPS_Messung.PNR_gemittelte_Koordinaten
                                Koordinatentransformation_Geografisch_UTM(.Position.Latitude, .Position.Longitude, UTM_Position.Y, UTM_Position.X, False)
                                GPS_Position_aktuell = UTM_Position
                            End If
                        End With
                    End If
                Catch ex As Exception
                    If Debugger.IsAttached Then Debugger.Break()
                End Try
            End If

            If GPS_Position_aktuell IsNot Nothing Then
                Dim Grafikposition As New Lage
                Koordinaten_zu_Grafikposition(GPS_Position_aktuell.X, GPS_Position_aktuell.Y, Grafikposition.X, Grafikposition.Y)

                If Grafikposition.X > 0 AndAlso Grafikposition.Y > 0 AndAlso Grafikposition.X < Width_Grafik AndAlso Grafikposition.Y < Height_Grafik Then
                    If aktuelle_Position_verfolgen = True Then
                        ' As in Zentriere_Mittelpunkt_der_Grafik, a DrawingRectangle with equal
                        ' width and height is not used for this test.
                        If DrawingRectangle.Height <> DrawingRectangle.Width AndAlso Not DrawingRectangle.Contains(CInt(Grafikposition.X), CInt(Grafikposition.Y)) Then
                            _aktuelle_Position = Grafikposition
                            Springe_zu_Position(CInt(Grafikposition.X), CInt(Grafikposition.Y), True)
                            tmr_Position.Enabled = True
                            Exit Sub
                        End If
                    End If
                Else
                    _aktuelle_Position = Nothing
                End If

                If _aktuelle_Position IsNot Nothing Then
                    ' Redraws only after a move of 2 pixels or more on an axis: from (100, 100),
                    ' (101, 101) does nothing and (102, 100) rebuilds.
                    If Math.Abs(_aktuelle_Position.Y - Grafikposition.Y) >= 2 OrElse Math.Abs(_aktuelle_Position.X - Grafikposition.X) >= 2 Then
                        _aktuelle_Position = Grafikposition
                        Anzeige_neu_aufbauen()
                    End If
                Else
                    _aktuelle_Position = Grafikposition
                    Anzeige_neu_aufbauen()
                End If
            Else
                _aktuelle_Position = Nothing
            End If
        Else
            _aktuelle_Position = Nothing
        End If

        tmr_Position.Enabled = True
    End Sub

#End Region

End Class
