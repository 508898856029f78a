' Holds the attributes of new points for a coordinate transformation and shows the details of a
' selected transformation result after a long press on the results grid. Neupunkt keeps per-point
' values, a coordinate list keyed by trimmed point number, and a cached list of point numbers
' built from a single number or a range. The press handler maps the active result row back to a
' row of Grid_Paßpunkte, using only rows that have both a source and a target point and are
' checked in column 3. It then loads source and target positions, either from the polar points or
' from the stored point records. Finally it passes both sides to Punktdetails_Trafo_anzeigen.
Imports GEO_mobile.Berechnungsschritt
Imports InTheHand
Imports Resco.Controls.DetailView


Partial Public Class frmTransformation
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Per-point record; point numbers start as "0" and Berechnungsschritt_ID as -1 until they are
    ''' assigned.
    ''' </summary>
    Private Class Neupunkt
        Public Punktcode As mögliche_Punktcodes = Berechnungsschritt.mögliche_Punktcodes.Neubestimmung
        Public Einzel_oder_Gruppe_SelectedIndex As Integer
        Public PNR_alt As String = "0"
        Public PNR_neu As String = "0"
        Public PNR_alt_ist_ALTPunkt As Boolean = False
        Public OA As String = ""
        Public OA_SelectedIndex As Integer
        Public SY As String = Nothing
        Public ABM As String = Nothing
        Public LST As String = Nothing
        Public HST As String = Nothing
        Public GST As String = Nothing
        Public DES As String = Nothing
        Public KST As String = Nothing
        Public Berechnungsschritt_ID As Integer = -1

#Region "Sub-Class Koordinaten"

        Public Class Koordinaten
            Public X As Double
            Public Y As Double
            Public Z As Double
            Public PNR As String = ""
        End Class

#End Region

        ''' <summary>
        ''' Each instance starts with the LST and HST values current in Parameter at construction
        ''' time.
        ''' </summary>
        Public Sub New()
            LST = Parameter.LST
            HST = Parameter.HST
        End Sub

        ''' <summary>
        ''' Linear search on the trimmed key, so Me(" 12 ") finds an entry stored as "12". Get
        ''' returns a new, unstored Koordinaten with zero coordinates when nothing matches, so
        ''' reading never adds an entry and callers must Set to keep it. Set replaces the first
        ''' match or appends; the stored object's own PNR is trimmed but is not forced to equal the
        ''' key.
        ''' </summary>
        Public Default Property Koordinaten_zu_PNR(ByVal PNR As String) As Neupunkt.Koordinaten
            Get
                PNR = PNR.Trim
                For i As Integer = 0 To Koordinaten_Liste.Count - 1
                    If Koordinaten_Liste(i).PNR = PNR Then
                        Return Koordinaten_Liste(i)
                    End If
                Next
                Dim Koord As New Koordinaten
                Koord.PNR = PNR
                Return Koord
            End Get
            Set(ByVal value As Neupunkt.Koordinaten)
                PNR = PNR.Trim
                For i As Integer = 0 To Koordinaten_Liste.Count - 1
                    If Koordinaten_Liste(i).PNR = PNR Then
                        ' Trimming keeps stored numbers comparable with trimmed lookups; entries
                        ' added straight to Koordinaten_Liste skip this.
                        value.PNR = value.PNR.Trim
                        Koordinaten_Liste(i) = value
                        Exit Property
                    End If
                Next
                value.PNR = value.PNR.Trim
                Koordinaten_Liste.Add(value)
            End Set
        End Property
        Public Koordinaten_Liste As New List(Of Koordinaten)

        Private _PNR_Liste As New List(Of String)
        Private _letzte_PNR_alt As String = ""
        Private _letzte_PNR_neu As String = ""
        ''' <summary>
        ''' The -1 guarantees that the first PNR_Liste call rebuilds the list instead of returning
        ''' the empty cache.
        ''' </summary>
        Private _letzte_Einzel_oder_Gruppe_SelectedIndex As Integer = -1

        ''' <summary>
        ''' Returns the cached list while PNR_alt, PNR_neu and the selection index are unchanged;
        ''' callers get the list object itself, so changing it changes the cache. For example, index
        ''' 0 with PNR_neu "105" gives {"105"}, and any other index asks Nummernliste_anhand_Bereich
        ''' for the range from PNR_alt to PNR_neu.
        ''' </summary>
        Public Function PNR_Liste() As List(Of String)
            If PNR_alt = _letzte_PNR_alt AndAlso _
               PNR_neu = _letzte_PNR_neu AndAlso _
               Einzel_oder_Gruppe_SelectedIndex = _letzte_Einzel_oder_Gruppe_SelectedIndex Then
                Return _PNR_Liste
            End If
            ' The remembered inputs are updated before the list is filled, so a failure while
            ' building the range still counts as cached on the next call.
            _PNR_Liste.Clear()
            _PNR_Liste.TrimExcess()
            _letzte_PNR_alt = PNR_alt
            _letzte_PNR_neu = PNR_neu
            _letzte_Einzel_oder_Gruppe_SelectedIndex = Einzel_oder_Gruppe_SelectedIndex
            If Einzel_oder_Gruppe_SelectedIndex = 0 Then
                _PNR_Liste.Add(PNR_neu)
            Else
                ' This replaces the list object, so a list returned earlier is no longer the cache
                ' after this branch runs.
                _PNR_Liste = Nummernliste_anhand_Bereich(PNR_alt, PNR_neu, True, Nothing, False)
            End If
            Return _PNR_Liste
        End Function
    End Class


#Region "Deklarationsteil"

#End Region '################################################################################


    ''' <summary>
    ''' Acts only on a long press: more than 750 ms must have passed since the tick count stored in
    ''' _Grid_Ergebnisse_MouseDown_Start; shorter taps do nothing.
    ''' </summary>
    Private Sub Grid_Ergebnisse_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Grid_Ergebnisse.MouseUp
        If Environment.TickCount - _Grid_Ergebnisse_MouseDown_Start > 750 Then
            Try

                Dim Quelle_Y_String As String = String.Empty
                Dim Quelle_X_String As String = String.Empty
                Dim Quelle_ist_Altpunktkoordinate As Boolean = False
                Dim Ziel_ist_Altpunktkoordinate As Boolean = False
                'Ursprung
                Dim Quelle_GST As String = String.Empty
                Dim Quelle_DES As String = String.Empty
                Dim Quelle_OA As String = String.Empty
                'Ziel
                Dim Ziel_GST As String = String.Empty
                Dim Ziel_DES As String = String.Empty
                Dim Ziel_OA As String = String.Empty
                '#######################

                'Zur Auswahl passenden PNR-Zeile ermitteln
                Dim Ausgewählte_Zeile As Integer = -1
                Dim Zeile_nach_Auswahl_Ergebnisgrid As Integer = 0
                ' Result rows exist only for control-point rows with both points present and
                ' column 3 reading "True". Counting those rows finds the matching one: with row 0
                ' unchecked and rows 1 and 2 checked, ActiveRowIndex 1 selects row 2.
                For i As Integer = 0 To Grid_Paßpunkte.Rows.Count - 1
                    If _Punkte_Ursprung(i) Is Nothing OrElse _
                       _Punkte_Ziel(i) Is Nothing OrElse _
                       Not (Grid_Paßpunkte.Rows(i)(3) = "True") Then Continue For
                    If Zeile_nach_Auswahl_Ergebnisgrid = Grid_Ergebnisse.ActiveRowIndex Then
                        Ausgewählte_Zeile = i
                        Exit For
                    Else
                        Zeile_nach_Auswahl_Ergebnisgrid += 1
                    End If
                Next
                ' No matching row means no details are shown and no error is raised.
                If Ausgewählte_Zeile = -1 Then Exit Sub

                Try
                    ' Column 1 holds the source point number and column 2 the target point number;
                    ' the non-polar branch looks both up by number.
                    Quelle_Y_String = Grid_Paßpunkte.Cells(Ausgewählte_Zeile, 1).Text
                    Quelle_X_String = Grid_Paßpunkte.Cells(Ausgewählte_Zeile, 2).Text
                Catch ex As Exception
                    Debugger.Break()
                End Try

                ' A failed read above leaves these strings empty, which ends the handler here.
                If Quelle_Y_String = String.Empty OrElse _
                   Quelle_X_String = String.Empty Then Exit Sub

                Dim Quelle_Y As Double
                Dim Quelle_X As Double
                Dim Ziel_Y As Double
                Dim Ziel_X As Double

                ' In polar mode the source is the first connection-type polar point whose PNR
                ' equals the column 1 text. Its own Y/X and attributes form the source side; the
                ' stored point of the same number forms the target side, read as ALT or NEU
                ' according to Ziel_ALT_Koordinaten. If nothing matches, the details are shown
                ' with zero coordinates and empty attributes.
                If _Polarpunkt_Transformation Then
                    For i As Integer = 0 To _Polarpunkte.Count - 1
                        With _Polarpunkte(i)
                            Select Case .Punktcode_SelectedIndex
                                Case mögliche_Punktcodes.Anschluss_YX, _
                                     mögliche_Punktcodes.Anschluss_YXZ, _
                                     mögliche_Punktcodes.Anschluss_Z 'Anschluss_YX, Anschluss_Z, Anschluss_YXZ
                                    If Quelle_Y_String = .PNR Then
                                        ' Both strings are set to the same number, so the detail
                                        ' view shows one point number on both sides.
                                        Quelle_Y_String = .PNR
                                        Quelle_X_String = .PNR

                                        Dim Quelle_Punktnummer_String = Quelle_Y_String
                                        Dim Quelle_Punkt As Punkt = Ermittle_Punkt_zu_PNR(Quelle_Punktnummer_String, -1)

                                        Dim Quelle_Lage As Lage = Nothing
                                        If .Ziel_ALT_Koordinaten Then
                                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Quelle_Punkt, Quelle_Lage, Nothing, "", "", True, True, False)
                                            Ziel_ist_Altpunktkoordinate = True
                                        Else
                                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Quelle_Punkt, Quelle_Lage, Nothing, "", "", True, True, False)
                                        End If

                                        Quelle_GST = .GST
                                        Quelle_DES = .DES
                                        Quelle_OA = .OA

                                        Quelle_Y = .Y_Koordinate
                                        Quelle_X = .X_Koordinate

                                        ' A missing point or position leaves the target fields at
                                        ' empty strings and zero.
                                        If Quelle_Punkt IsNot Nothing Then
                                            If Quelle_Lage IsNot Nothing Then

                                                Ziel_GST = Quelle_Lage.ALKIS_Genauigkeitsstufe
                                                Ziel_DES = Quelle_Lage.ALKIS_Description

                                                Ziel_Y = Quelle_Lage.Y
                                                Ziel_X = Quelle_Lage.X
                                            End If

                                            Ziel_OA = Quelle_Punkt.ALKIS_Objektart
                                        End If

                                        Exit For
                                    End If
                            End Select
                        End With
                    Next
                Else
                    'Punkte aus Nummer ermitteln
                    Dim Quelle_Punkt As Punkt = Ermittle_Punkt_zu_PNR(Quelle_Y_String, -1)
                    ' Outside polar mode, each side's position is read as ALT or NEU according to
                    ' the flag arrays for the selected row.
                    Dim Ziel_Punkt As Punkt = Ermittle_Punkt_zu_PNR(Quelle_X_String, -1)

                    Dim Quelle_Lage As Lage = Nothing
                    Dim Ziel_Lage As Lage = Nothing
                    If _ist_Altpunkt_Ursprung(Ausgewählte_Zeile) = True Then
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Quelle_Punkt, Quelle_Lage, Nothing, "", "", True, True, False)
                        Quelle_ist_Altpunktkoordinate = True
                    Else
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Quelle_Punkt, Quelle_Lage, Nothing, "", "", True, True, False)
                    End If

                    If _ist_Altpunkt_Ziel(Ausgewählte_Zeile) = True Then
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Ziel_Punkt, Ziel_Lage, Nothing, "", "", True, True, False)
                        Ziel_ist_Altpunktkoordinate = True
                    Else
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Ziel_Punkt, Ziel_Lage, Nothing, "", "", True, True, False)
                    End If

                    ' Fields are overwritten only when a point was found, so unknown numbers still
                    ' show their number with empty attributes and zero coordinates.
                    If Quelle_Punkt IsNot Nothing Then
                        'Datenherkunft und Genauigkeit
                        If Quelle_Lage IsNot Nothing Then
                            Quelle_GST = Quelle_Lage.ALKIS_Genauigkeitsstufe
                            Quelle_DES = Quelle_Lage.ALKIS_Description
                            Quelle_Y = Quelle_Lage.Y
                            Quelle_X = Quelle_Lage.X
                        End If
                        Quelle_OA = Quelle_Punkt.ALKIS_Objektart
                    End If

                    If Ziel_Punkt IsNot Nothing Then
                        'Datenherkunft und Genauigkeit
                        If Ziel_Lage IsNot Nothing Then
                            Ziel_GST = Ziel_Lage.ALKIS_Genauigkeitsstufe
                            Ziel_DES = Ziel_Lage.ALKIS_Description
                            Ziel_Y = Ziel_Lage.Y
                            Ziel_X = Ziel_Lage.X
                        End If
                        Ziel_OA = Ziel_Punkt.ALKIS_Objektart
                    End If
                End If

                ' The argument order puts the target point number (Quelle_X_String) between the
                ' source coordinates and the target attributes.
                Punktdetails_Trafo_anzeigen(Quelle_Y_String, Quelle_OA, Quelle_GST, Quelle_DES, Quelle_Y, Quelle_X, Quelle_X_String, Ziel_OA, Ziel_GST, Ziel_DES, Ziel_Y, Ziel_X, Quelle_ist_Altpunktkoordinate, Ziel_ist_Altpunktkoordinate)
            Catch ex As Exception
                ' Any exception during lookup or display is reported to the user instead of ending
                ' the event.
                Fehlerdialog(ex, "Fehler beim Anzeigen der Details zum ausgewählten Punkt!")
            End Try
        End If
    End Sub


End Class 'frmTransformation
