' Computes the station's height, the local coordinates of a measured polar point and the mean
' orientation of the station from the polar points entered on this form. Each routine takes slope
' distance S, direction R and zenith angle Z from a point's Messdaten, converts them to radians,
' and passes them through Polarpunkt_Exzentren_anbringen and ZweiteLage before using them. The
' source list is either the points of the continued measurement or _Polarpunkte, chosen via
' chkFortgesetzteMessung. Berechne_mittlere_Orientierung keeps state across calls in
' _letzte_mittlere_Orientierung and _mittlere_Orientierung_verworfen, which decide whether its
' confirmation dialog is shown again on the next call.
Imports System.Math
Imports NorbeTia.Basis.Funktionen
Imports NorbeTia.Platforminfo.Funktionen
Imports MideVo_Controls
Imports NorbeTia.Formeln
Imports NorbeTia.Formeln.Funktionen
Imports NorbeTia.Schnittstellen
Imports NorbeTia.Schnittstellen.Funktionen
Imports NorbeTia.Tachymeter
Imports NorbeTia.Tachymeter.Funktionen
Partial Public Class frmPolarpunktberechnung
    Inherits MideVo_Controls.Form

    ''' <summary>
    ''' Averages one station height estimate per usable height connection target (Anschluss_Z or
    ''' Anschluss_YXZ), each being target height + reflector height − cos(Z)·S − instrument height.
    ''' Returns Double.MinValue when no target could be used, and in that case leaves
    ''' Höhenanschlussziele_vorhanden as the caller passed it.
    ''' </summary>
    Public Function Berechne_Standpunkthöhe_aus_Anschlusszielen(Optional ByRef Höhenanschlussziele_vorhanden As Boolean = False, _
                                           Optional ByVal Trafo_nur_aktive_Passpunkte_berücksichtigen As Boolean = False, _
                                           Optional Trafo_aktive_Passpunkte_Liste As List(Of String) = Nothing) As Double
        Dim Anzahl_Anschlussziele As Integer = 0
        ' Double.MinValue marks that no target has been summed yet; it is reset to 0 when the
        ' first estimate arrives.
        Dim Höhe As Double = Double.MinValue

        Dim PP_Liste As New List(Of Polarpunkt)
        ' For a continued measurement the previous points are used, and the active pass point
        ' filter is switched off for them.
        If chkFortgesetzteMessung.Checked AndAlso _Fortgesetzte_Messung_vorherige_Punkte.Count > 0 Then
            PP_Liste.AddRange(_Fortgesetzte_Messung_vorherige_Punkte)
            Trafo_nur_aktive_Passpunkte_berücksichtigen = False
        Else
            PP_Liste.AddRange(_Polarpunkte)
        End If

        ' Without an explicit list, the filter falls back to _Trafo_PNR_Liste_Aktiv.
        If Trafo_nur_aktive_Passpunkte_berücksichtigen AndAlso Trafo_aktive_Passpunkte_Liste Is Nothing Then Trafo_aktive_Passpunkte_Liste = _Trafo_PNR_Liste_Aktiv
        Dim Index_Aktive_Passpunktliste As Integer = -1
        For i As Integer = 0 To PP_Liste.Count - 1
            If PP_Liste(i).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z OrElse PP_Liste(i).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ Then
                ' The filter list is matched by position: the n-th height target in PP_Liste takes
                ' the n-th entry. The count is taken before the SRZ check, so a target without
                ' measurement data still consumes an entry.
                If Trafo_nur_aktive_Passpunkte_berücksichtigen AndAlso Not Trafo_aktive_Passpunkte_Liste Is Nothing AndAlso Trafo_aktive_Passpunkte_Liste.Count > 0 Then
                    Index_Aktive_Passpunktliste += 1
                    ' Targets beyond the end of the filter list are kept. Within it, only entries
                    ' reading "1" or "true" (any case, trimmed) keep the target.
                    If Index_Aktive_Passpunktliste <= (Trafo_aktive_Passpunkte_Liste.Count - 1) Then
                        Select Case Trafo_aktive_Passpunkte_Liste(Index_Aktive_Passpunktliste).ToLower.Trim
                            Case "1", "true"
                            Case Else
                                Continue For
                        End Select
                    End If
                End If

                If Not PP_Liste(i).Messdaten_SRZ_vorhanden Then Continue For

                ' HP_aus_Bemerkung yields a height from the remark, or Double.MinValue when none
                ' is found. A remark height takes precedence over the stored point height.
                Dim HP As Double = HP_aus_Bemerkung(PP_Liste(i).Bemerkung)

                Dim Neubestimmter_Punkt As Punkt = Nothing
                If PP_Liste(i).Punktcode_SelectedIndex <> Berechnungsschritt.mögliche_Punktcodes.Neubestimmung Then
                    Dim Index_im_Array As Integer = -1
                    Neubestimmter_Punkt = Ermittle_Punkt_zu_PNR(PP_Liste(i).PNR, Index_im_Array)
                End If

                ' A target needs either a known point or a remark height.
                If Neubestimmter_Punkt Is Nothing AndAlso HP = Double.MinValue Then Continue For

                Dim Standardhöhe As Höhe = Nothing
                ' The stored height is only looked up when the remark gives none.
                ' Ziel_ALT_Koordinaten selects the current or the old coordinate set.
                If HP = Double.MinValue Then
                    Dim Standardlage As Lage = Nothing
                    If PP_Liste(i).Ziel_ALT_Koordinaten = False Then
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(Neubestimmter_Punkt, Standardlage, Standardhöhe)
                    Else
                        Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Neubestimmter_Punkt, Standardlage, Standardhöhe)
                    End If
                End If
                If Standardhöhe Is Nothing AndAlso HP = Double.MinValue Then Continue For

                Dim Strecke As Double = PP_Liste(i).Messdaten.S
                Dim R As Double = Gradmaß_zu_Bogenmaß(PP_Liste(i).Messdaten.R)
                Dim Z As Double = Gradmaß_zu_Bogenmaß(PP_Liste(i).Messdaten.Z)

                Polarpunkt_Exzentren_anbringen(PP_Liste(i), Strecke, R, Z)
                ZweiteLage(R, Z)

                Dim TPH As Double = 0
                If Not Standardhöhe Is Nothing Then TPH = Standardhöhe.ci
                If HP <> Double.MinValue Then TPH = HP

                ' Example: target height 100.000, reflector 1.500, horizontal sight (cos Z = 0)
                ' and instrument height 1.600 give 100.000 + 1.500 − 0 − 1.600 = 99.900.
                Dim Höhe_Anschlusspunkt As Double = TPH + PP_Liste(i).Reflektorhöhe - Cos(Z) * Strecke - txtInstrumentenhöhe.Value
                If Höhe = Double.MinValue Then Höhe = 0
                Höhe += Höhe_Anschlusspunkt
                Anzahl_Anschlussziele += 1
            End If
        Next
        PP_Liste.Clear()
        PP_Liste.TrimExcess()
        PP_Liste = Nothing

        ' Plain mean of the estimates; for example 99.900 and 99.910 give 99.905 before fns is
        ' applied.
        If Anzahl_Anschlussziele > 0 Then
            Höhe = fns(Höhe / Anzahl_Anschlussziele)
            Höhenanschlussziele_vorhanden = True
        End If
        Return Höhe
    End Function

    ''' <summary>
    ''' Computes Y, X and Z of PP relative to the station and writes them into PP. Missing start
    ''' coordinates (Double.MinValue) fall back to Y 1000, X 5000 and Z 100. mittlere_Orientierung
    ''' is in the same angle unit as Messdaten.R and is added to the direction. Errors are reported
    ''' through Fehlerdialog, and PP then keeps whatever was already written.
    ''' </summary>
    Public Sub Berechne_örtliche_Koordinaten(ByRef PP As Polarpunkt, _
                                             Optional ByVal X_Ausgangskoordinate As Double = Double.MinValue, _
                                             Optional ByVal Y_Ausgangskoordinate As Double = Double.MinValue, _
                                             Optional ByVal Z_Ausgangskoordinate As Double = Double.MinValue, _
                                             Optional ByVal Koordinaten_runden As Boolean = True, _
                                             Optional ByVal mittlere_Orientierung As Double = 0, _
                                             Optional ByVal Höhenberechnung_erzwingen As Boolean = False)
        Try
            Dim Höhenberechnung As Boolean
            ' Heights are computed when the checkbox is set or the caller forces it; otherwise
            ' Z_Koordinate ends as 0.
            If chkMitHöhenberechnung.Checked = False AndAlso Höhenberechnung_erzwingen = False Then
                Höhenberechnung = False
            Else
                Höhenberechnung = True
            End If
            Dim dX, dY As Double
            Dim Instrumentenhöhe, dZ_direct As Double
            If PP.Punktcode_SelectedIndex <> Berechnungsschritt.mögliche_Punktcodes.Kanalprisma Then
                Dim Strecke As Double = PP.Messdaten.S
                Dim R As Double = Gradmaß_zu_Bogenmaß(PP.Messdaten.R)
                Dim Z As Double = Gradmaß_zu_Bogenmaß(PP.Messdaten.Z)
                Polarpunkt_Exzentren_anbringen(PP, Strecke, R, Z)
                ZweiteLage(R, Z)

                Dim Richtungswinkel As Double
                Richtungswinkel = R + Gradmaß_zu_Bogenmaß(mittlere_Orientierung)
                ' Only one full turn is removed, so a positive sum below 4π ends in (0, 2π]. A
                ' negative sum is kept as is, which sin and cos accept.
                If Richtungswinkel > (2 * PI) Then
                    Richtungswinkel -= (2 * PI)
                End If
                ' Horizontal distance from slope distance and zenith angle, scaled by
                ' Rechenparameter.QStr.
                Dim Waagstrecke As Double = Sin(Z) * Strecke * Rechenparameter.QStr
                ' The sine component is added to Y_Koordinate and the cosine component to
                ' X_Koordinate, so a direction of 0 points along X. Example: S 10, horizontal
                ' sight, QStr 1 and a direction of π/4 give dX = dY = 7.071, so Y = 1007.071 and X
                ' = 5007.071 on the default start coordinates.
                dX = Sin(Richtungswinkel) * Waagstrecke
                dY = Cos(Richtungswinkel) * Waagstrecke
                If Höhenberechnung = True Then dZ_direct = Cos(Z) * Strecke
            Else
                Dim Prismenfehler_UO As Double
                ' Sewer prisms are computed from two sets of readings (S, R, Z and S2, R2, Z2).
                ' The helper returns the coordinate differences, the height difference and the
                ' prism error directly, and receives orientation and reflector height as
                ' arguments.
                Kanalprisma_berechne_Koordinaten_und_Fehler(PP.Messdaten.S, PP.Messdaten.R, PP.Messdaten.Z, PP.Messdaten.S2, PP.Messdaten.R2, PP.Messdaten.Z2, _
                                                            dX, dY, dZ_direct, _
                                                            Prismenfehler_UO, True, mittlere_Orientierung, PP.Reflektorhöhe)
                ' In automatic edit mode with info, a prism error at or above the INI tolerance is
                ' shown. Choosing any button other than the first clears
                ' _Bearbeiten_Automatik_mit_Info, so later prisms are not reported.
                If _Bearbeiten_Modus = True AndAlso _Bearbeiten_Automatik_mit_Info = True Then
                    Dim Fehlertoleranz As Double = INI_Wert_lesen(INIWert.Kanal_Fehlertoleranz)
                    If Abs(Prismenfehler_UO) >= Fehlertoleranz Then
                        Dim msgtext As String = "Kanalprisma PNR " & PP.PNR & _
                                                 Environment.NewLine & _
                                                 Environment.NewLine & _
                                                 "Prismenfehler UO: " & Prismenfehler_UO.ToString("0.000")
                        Dim msgtxts(1) As String
                        msgtxts(0) = frmMesswerte_Editieren.msgtxt_Button_OK
                        msgtxts(1) = frmMesswerte_Editieren.msgtxt_Button_OK_ohne_weitere_Abfragen

                        Dim Auswahl As Integer = Messagebox_mit_Auswahlliste_anzeigen(msgtext, 0, msgtxts)
                        If Auswahl <> 0 Then
                            _Bearbeiten_Automatik_mit_Info = False
                        End If
                    End If
                End If
            End If

            Instrumentenhöhe = txtInstrumentenhöhe.Value

            ' If either start coordinate is missing, both fall back to the defaults.
            If X_Ausgangskoordinate = Double.MinValue OrElse Y_Ausgangskoordinate = Double.MinValue Then
                PP.Y_Koordinate = 1000 + dX
                PP.X_Koordinate = 5000 + dY
            Else
                PP.Y_Koordinate = Y_Ausgangskoordinate + dX
                PP.X_Koordinate = X_Ausgangskoordinate + dY

            End If
            If Höhenberechnung = True Then
                If Z_Ausgangskoordinate = Double.MinValue Then
                    ' Z = start height + instrument height + vertical difference − reflector
                    ' height; for example 100 + 1.6 + 0.5 − 1.5 = 100.6.
                    PP.Z_Koordinate = 100 + Instrumentenhöhe + dZ_direct - PP.Reflektorhöhe
                Else
                    PP.Z_Koordinate = Z_Ausgangskoordinate + Instrumentenhöhe + dZ_direct - PP.Reflektorhöhe
                End If
                ' For a sewer prism the reflector height is added back, leaving Z as start +
                ' instrument height + dZ. In that case the reflector height was passed to the
                ' prism helper instead.
                If PP.Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Kanalprisma Then
                    PP.Z_Koordinate += PP.Reflektorhöhe
                End If
            Else
                PP.Z_Koordinate = 0
            End If

            If Koordinaten_runden = True Then
                PP.X_Koordinate = fns(PP.X_Koordinate)
                PP.Y_Koordinate = fns(PP.Y_Koordinate)
                PP.Z_Koordinate = fns(PP.Z_Koordinate)
            End If

        Catch ex As Exception
            Fehlerdialog(ex, "Fehler bei der Berechnung der örtlichen Koordinaten zu PNR " & PP.PNR & "!")
        End Try
    End Sub

    ''' <summary>
    ''' Derives the station's mean orientation from position connection targets as a
    ''' distance-weighted mean of (bearing from coordinates − measured direction), then computes
    ''' residuals per target. When the result has changed, the user confirms it in
    ''' frmPolarpunktberechnung_Orientierung. Returns 0 when there is no station position, no YX/YXZ
    ''' target, or the dialog is not confirmed.
    ''' </summary>
    Private Function Berechne_mittlere_Orientierung() As Double
        If _Standpunkt_Lage Is Nothing Then Return 0

        Try
            Dim Rückgabewert As Double
            Dim mittlere_Orientierung As Double
            Dim dX As Double
            Dim dY As Double
            Dim PP_Liste As New List(Of Polarpunkt)

            Dim Zielpunkt_Anzahl_Anschlusszeile_YX As Integer

            Dim Zielpunkt_Liste As New List(Of Zielpunkt_Berechnung)
            Dim Indizes_ohne_Höhe As New List(Of Integer)
            ' Unlike the height routine, the continued measurement points are used here when a
            ' previous calculation ID exists, not when that list is non-empty.
            If chkFortgesetzteMessung.Checked AndAlso _Fortgesetzte_Messung_BerechnungID > 0 Then
                PP_Liste.AddRange(_Fortgesetzte_Messung_vorherige_Punkte)
            Else
                PP_Liste.AddRange(_Polarpunkte)
            End If

            ' The first pass only counts position targets; without any, 0 is stored as the last
            ' orientation and returned.
            For p As Integer = 0 To PP_Liste.Count - 1
                Select Case PP_Liste(p).Punktcode_SelectedIndex
                    Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                    Case Else
                        Continue For
                End Select
                Zielpunkt_Anzahl_Anschlusszeile_YX += 1
            Next

            If Zielpunkt_Anzahl_Anschlusszeile_YX < 1 Then
                _letzte_mittlere_Orientierung = mittlere_Orientierung
                Rückgabewert = mittlere_Orientierung
                Return Rückgabewert
            End If

            For p As Integer = 0 To PP_Liste.Count - 1
                ' Points without a number, or numbered "0", are ignored.
                If PP_Liste(p).PNR.Trim <> "" AndAlso PP_Liste(p).PNR.Trim <> "0" Then
                    Select Case PP_Liste(p).Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                        Case Else
                            Continue For
                    End Select
                    Dim PNR As String = PP_Liste(p).PNR
                    Dim Index_im_Array As Integer = -1
                    Dim Neubestimmter_Punkt As Punkt = Ermittle_Punkt_zu_PNR(PNR, Index_im_Array)
                    Dim StandardLage As Lage = Nothing
                    Dim Standardhöhe As Höhe = Nothing
                    If Not Neubestimmter_Punkt Is Nothing Then
                        Dim Zielpunktdatensatz As New Zielpunkt_Berechnung
                        Zielpunktdatensatz.Polarpunkt_Objekt = PP_Liste(p)
                        If Zielpunktdatensatz.Polarpunkt_Objekt.Messdaten_SRZ_vorhanden = False Then Continue For
                        Dim Strecke As Double = Zielpunktdatensatz.Polarpunkt_Objekt.Messdaten.S
                        Dim R As Double = Gradmaß_zu_Bogenmaß(Zielpunktdatensatz.Polarpunkt_Objekt.Messdaten.R)
                        Dim Z As Double = Gradmaß_zu_Bogenmaß(Zielpunktdatensatz.Polarpunkt_Objekt.Messdaten.Z)
                        Polarpunkt_Exzentren_anbringen(Zielpunktdatensatz.Polarpunkt_Objekt, Strecke, R, Z)
                        ZweiteLage(R, Z)
                        If PP_Liste(p).Ziel_ALT_Koordinaten = False Then
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_NEU(Neubestimmter_Punkt, StandardLage, Standardhöhe, , , True)
                        Else
                            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(Neubestimmter_Punkt, StandardLage, Standardhöhe, , , True)
                        End If
                        Dim HP As Double = HP_aus_Bemerkung(PP_Liste(p).Bemerkung)
                        If StandardLage Is Nothing AndAlso Standardhöhe Is Nothing AndAlso HP = Double.MinValue Then
                            Continue For
                        End If
                        If PP_Liste(p).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX OrElse PP_Liste(p).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ Then
                            If Not StandardLage Is Nothing Then
                                Dim StandardOrtho As New Ortho(_Standpunkt_Lage.Y, _Standpunkt_Lage.X, 0)
                                Dim Vergleichsortho As New Ortho(StandardLage.Y, StandardLage.X, 0)
                                ' Funktionen.Richtungswinkel fills the distance and bearing from
                                ' the station to the known point. The bearing stays in radians
                                ' until it is converted below.
                                Funktionen.Richtungswinkel(Zielpunktdatensatz.Strecke_aus_Koordinaten, Zielpunktdatensatz.Richtungswinkel_aus_Koordinaten, StandardOrtho, Vergleichsortho, False)
                                Zielpunktdatensatz.Strecke_aus_Koordinaten = fns(Zielpunktdatensatz.Strecke_aus_Koordinaten)
                                dY = fns(StandardLage.Y - _Standpunkt_Lage.Y)
                                dX = fns(StandardLage.X - _Standpunkt_Lage.X)
                                ' The known point's coordinates, rebuilt from the rounded
                                ' differences, are written back into the polar point.
                                PP_Liste(p).Y_Koordinate = fns(_Standpunkt_Lage.Y + dY)
                                PP_Liste(p).X_Koordinate = fns(_Standpunkt_Lage.X + dX)

                                ' Orientation = bearing from coordinates − reduced measured
                                ' direction, wrapped once into 0..400. For example, bearing 50 and
                                ' direction 380 give −330 + 400 = 70.
                                Zielpunktdatensatz.Orientierung = Bogenmaß_zu_Gradmaß(Zielpunktdatensatz.Richtungswinkel_aus_Koordinaten - R)
                                Zielpunktdatensatz.Richtungswinkel_aus_Koordinaten = Bogenmaß_zu_Gradmaß(Zielpunktdatensatz.Richtungswinkel_aus_Koordinaten)
                                If Zielpunktdatensatz.Orientierung < 0 Then
                                    Zielpunktdatensatz.Orientierung += 400
                                ElseIf Zielpunktdatensatz.Orientierung > 400 Then
                                    Zielpunktdatensatz.Orientierung -= 400
                                End If
                            End If
                        End If
                        If chkMitHöhenberechnung.Checked Then
                            If PP_Liste(p).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z OrElse PP_Liste(p).Punktcode_SelectedIndex = Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ Then
                                Dim TPH As Double
                                If Not Standardhöhe Is Nothing Then TPH = Standardhöhe.ci
                                If HP <> Double.MinValue Then TPH = HP
                                ' Targets with neither a stored height nor a remark height are
                                ' recorded by their future index in Zielpunkt_Liste (Count before
                                ' Add). They are later left out of the mean height and the height
                                ' residuals; their TPH stays 0.
                                If Standardhöhe Is Nothing AndAlso HP = Double.MinValue Then Indizes_ohne_Höhe.Add(Zielpunkt_Liste.Count)

                                ' Same station height estimate as in
                                ' Berechne_Standpunkthöhe_aus_Anschlusszielen.
                                Dim Höhe_Anschlusspunkt As Double = TPH + PP_Liste(p).Reflektorhöhe - Cos(Z) * Strecke - txtInstrumentenhöhe.Value
                                Zielpunktdatensatz.Höhe = fns(Höhe_Anschlusspunkt)
                            End If
                        End If
                        Zielpunkt_Liste.Add(Zielpunktdatensatz)
                    End If
                End If
            Next

            Dim mittlere_Höhe As Double
            Dim Anzahl_Höhen As Integer
            If Zielpunkt_Liste.Count > 0 Then
                Dim Lagekreis_abgearbeitet_Kennzeichen As Boolean = False
                Dim CountWdh As Integer = 0
                ' The loop is bounded to the number of targets plus 3 passes.
                Dim MaxWdh As Integer = Zielpunkt_Liste.Count + 3
                ' Orientations straddling the 0/400 boundary are unified: while the spread between
                ' largest and smallest exceeds a half turn, the smallest is raised by a full turn.
                ' Example: 399.9 and 0.1 differ by 399.8, so 0.1 becomes 400.1. The spread is then
                ' 0.2 and the loop ends, giving a mean of 400.0, which is not wrapped back.
                Do
                    ' MaxOrientierung collects the smallest orientation, starting at one full
                    ' turn, while pMaxOrientierung collects the largest.
                    Dim MaxOrientierung As Double = Bogenmaß_zu_Gradmaß(2 * PI)
                    Dim pMaxOrientierung As Double = 0
                    Dim Index_MinOrientierung As Integer = -1

                    CountWdh += 1
                    For p As Integer = 0 To Zielpunkt_Liste.Count - 1
                        Select Case Zielpunkt_Liste(p).Polarpunkt_Objekt.Punktcode_SelectedIndex
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                            Case Else
                                Continue For
                        End Select
                        If Zielpunkt_Liste(p).Orientierung < MaxOrientierung Then
                            MaxOrientierung = Zielpunkt_Liste(p).Orientierung
                            Index_MinOrientierung = p
                        End If
                        If Zielpunkt_Liste(p).Orientierung > pMaxOrientierung Then
                            pMaxOrientierung = Zielpunkt_Liste(p).Orientierung
                        End If
                    Next
                    If Abs(pMaxOrientierung - MaxOrientierung) > Bogenmaß_zu_Gradmaß(PI) AndAlso Index_MinOrientierung > -1 Then
                        If CountWdh < MaxWdh Then
                            Zielpunkt_Liste(Index_MinOrientierung).Orientierung = Zielpunkt_Liste(Index_MinOrientierung).Orientierung + Bogenmaß_zu_Gradmaß(2 * PI)
                        Else
                            Lagekreis_abgearbeitet_Kennzeichen = True
                        End If
                    Else
                        Lagekreis_abgearbeitet_Kennzeichen = True
                    End If
                Loop Until Lagekreis_abgearbeitet_Kennzeichen = True

                Dim gewichtete_mittlere_Orientierung As Double
                Dim Summe_Strecken As Double
                For p As Integer = 0 To Zielpunkt_Liste.Count - 1
                    Select Case Zielpunkt_Liste(p).Polarpunkt_Objekt.Punktcode_SelectedIndex
                        Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_YX
                        Case Else
                            Continue For
                    End Select
                    Dim Strecke_Gewicht As Double
                    ' The weight is 1% of the distance from coordinates when a distance was
                    ' measured, otherwise 1. Example: 50 m and 150 m give weights 0.5 and 1.5, so
                    ' orientations 100.002 and 100.006 average to 200.010 / 2.0 = 100.005.
                    If Zielpunkt_Liste(p).Polarpunkt_Objekt.Messdaten.S > 0 Then
                        Strecke_Gewicht = 0.01 * Zielpunkt_Liste(p).Strecke_aus_Koordinaten
                    Else
                        Strecke_Gewicht = 1
                    End If
                    gewichtete_mittlere_Orientierung += Zielpunkt_Liste(p).Orientierung * Strecke_Gewicht
                    Summe_Strecken += Strecke_Gewicht
                Next
                If Summe_Strecken > 0 Then mittlere_Orientierung = gewichtete_mittlere_Orientierung / Summe_Strecken
                Anzahl_Höhen = 0
                ' The mean height uses only height targets that have a height source.
                If chkMitHöhenberechnung.Checked Then
                    For p As Integer = 0 To Zielpunkt_Liste.Count - 1
                        Select Case Zielpunkt_Liste(p).Polarpunkt_Objekt.Punktcode_SelectedIndex
                            Case Berechnungsschritt.mögliche_Punktcodes.Anschluss_YXZ, Berechnungsschritt.mögliche_Punktcodes.Anschluss_Z
                            Case Else
                                Continue For
                        End Select
                        If Indizes_ohne_Höhe.Contains(p) Then Continue For
                        mittlere_Höhe += Zielpunkt_Liste(p).Höhe
                        Anzahl_Höhen += 1
                    Next
                    If Anzahl_Höhen > 0 Then mittlere_Höhe /= Anzahl_Höhen
                End If
            End If

            If Zielpunkt_Liste.Count > 0 Then
                ' The reduced readings were not kept, so each target's S, R and Z are reduced
                ' again before the residuals are formed.
                For p As Integer = 0 To Zielpunkt_Liste.Count - 1
                    Dim Strecke As Double = Zielpunkt_Liste(p).Polarpunkt_Objekt.Messdaten.S
                    Dim R As Double = Gradmaß_zu_Bogenmaß(Zielpunkt_Liste(p).Polarpunkt_Objekt.Messdaten.R)
                    Dim Z As Double = Gradmaß_zu_Bogenmaß(Zielpunkt_Liste(p).Polarpunkt_Objekt.Messdaten.Z)
                    Polarpunkt_Exzentren_anbringen(Zielpunkt_Liste(p).Polarpunkt_Objekt, Strecke, R, Z)
                    ZweiteLage(R, Z)
                    ' Transverse deviation is the orientation difference in radians times the
                    ' distance from coordinates. For example, 0.001 out of 400 is about 1.571e-5
                    ' rad, which over 100 m gives 0.0016 m.
                    Zielpunkt_Liste(p).dQx_Querabweichung = Gradmaß_zu_Bogenmaß(Zielpunkt_Liste(p).Orientierung - mittlere_Orientierung) * Zielpunkt_Liste(p).Strecke_aus_Koordinaten
                    ' Distance deviation is the coordinate distance minus the measured horizontal
                    ' distance.
                    Zielpunkt_Liste(p).dSx_Streckenabweichung = Zielpunkt_Liste(p).Strecke_aus_Koordinaten - Sin(Z) * Strecke
                    If chkMitHöhenberechnung.Checked AndAlso Not Indizes_ohne_Höhe.Contains(p) Then
                        Zielpunkt_Liste(p).dZx_Höhenabweichung = mittlere_Höhe - Zielpunkt_Liste(p).Höhe
                    End If
                Next
                Dim Dialogergebnis As DialogResult = Windows.Forms.DialogResult.OK

                ' The dialog is only considered when the mean differs from
                ' _letzte_mittlere_Orientierung; an unchanged mean counts as OK. In automatic mode
                ' or during a recalculation, a previously discarded orientation is not offered
                ' again and counts as Cancel.
                If _Bearbeiten_Modus = False OrElse _Bearbeiten_Automatikmodus = False OrElse (_Bearbeiten_Automatikmodus = True AndAlso _Bearbeiten_Automatik_mit_Info = True) Then
                    If mittlere_Orientierung <> _letzte_mittlere_Orientierung Then
                        If (_Bearbeiten_Automatikmodus = False AndAlso _Neuberechnung_läuft = False) OrElse _mittlere_Orientierung_verworfen = False Then
                            ' The dialog form is created on first use and handed to
                            ' Form_Dispose_x86 after each showing.
                            If myfrmPolarPunktBerechnung_Orientierung Is Nothing Then myfrmPolarPunktBerechnung_Orientierung = New frmPolarpunktberechnung_Orientierung
                            myfrmPolarPunktBerechnung_Orientierung.Initialisiere_Werte(Zielpunkt_Liste, _Standpunkt.Punktnummer, mittlere_Orientierung, _Trafo_Maßstab, mittlere_Höhe)
                            Dialogergebnis = myfrmPolarPunktBerechnung_Orientierung.ShowDialog()
                            Form_Dispose_x86(myfrmPolarPunktBerechnung_Orientierung)
                        Else
                            Dialogergebnis = Windows.Forms.DialogResult.Cancel
                        End If
                    End If
                End If

                ' Any result other than OK discards the orientation: 0 is returned and remembered.
                ' The discard flag keeps the dialog from reappearing in automatic runs until a
                ' confirmed result clears it.
                If Dialogergebnis <> Windows.Forms.DialogResult.OK Then
                    _mittlere_Orientierung_verworfen = True
                    _letzte_mittlere_Orientierung = 0
                    Rückgabewert = 0
                    Return Rückgabewert
                Else
                    _mittlere_Orientierung_verworfen = False
                End If
            End If
            _letzte_mittlere_Orientierung = mittlere_Orientierung
            Rückgabewert = mittlere_Orientierung
            Return Rückgabewert
        Catch ex As Exception
            ' The error dialog appears only while _Fehler_mittlere_Orientierung_angezeigt is
            ' False, which this sets. Later failures just return the last stored orientation.
            If _Fehler_mittlere_Orientierung_angezeigt = False Then
                Fehlerdialog(ex, "Fehler bei der Berechnung der mittleren Orientierung!")
                _Fehler_mittlere_Orientierung_angezeigt = True
            End If
        End Try

        Return _letzte_mittlere_Orientierung
    End Function

    ''' <summary>
    ''' Alt plus a key on these four buttons is marked handled, so the button does not process it
    ''' further. The lowercased character of the key is then handed to
    ''' Detailview_Reiter_per_Tastendruck_wechseln for DetailView1.
    ''' </summary>
    Private Sub cmdOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        cmdLinksNeu.KeyDown, _
        cmdRechtsNeu.KeyDown, _
        cmdHinzu.KeyDown, _
        cmdLöschen.KeyDown
        If e.Alt Then
            e.Handled = True
            Dim Taste As String = ChrW(e.KeyValue).ToString.ToLower
            Detailview_Reiter_per_Tastendruck_wechseln(DetailView1, Taste)
        End If
    End Sub

End Class
