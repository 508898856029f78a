' Fits a plane similarity (Helmert) transformation between matching points of a source system and
' a target system, then applies it to further points. Punkt_zu_PktVar reduces a stored point to
' plain coordinates. The caller fills a TrafoVar with those points, flags the active slots and
' sets AnzPP, then calls TrafoRech. TrafoRech computes rotation, scale, shifts, residuals and a
' mean height offset. TrafoNeu maps each point with those parameters and can spread the residuals
' over the result through TrafoRestVert.
Option Strict On
Option Explicit On
Option Infer On

Imports GEO_mobile.Globale_Objekte
Imports NorbeTia.Basis.Funktionen

Public NotInheritable Class Polarpunktberechnung_MideVo

    ''' <summary>
    ''' Arrays in TrafoVar are declared with upper bound PPMax, so they hold 51 slots, 0 to 50, and
    ''' every loop runs over all of them.
    ''' </summary>
    Public Const PPMax As Integer = 50
    Public Const FSTATY As Integer = 1000
    Public Const FSTATX As Integer = 5000
    Public Const FSTATZ As Integer = 100

    Public Class PktVar
        Public pn, y, x, z As Double
        Public xy_vorhanden, z_vorhanden As Boolean
        Public Höhenanschluss_aus_Bemerkung As Boolean
    End Class

    ''' <summary>
    ''' MemberwiseClone gives a shallow copy, so a clone shares its arrays and PktVar objects with
    ''' the original.
    ''' </summary>
    Public Class TrafoVar : Implements ICloneable
        Function Clone() As Object Implements ICloneable.Clone
            Return Me.MemberwiseClone
        End Function
        Public AnzPP As Integer
        ''' <summary>
        ''' Each slot flagged in PPAktiv must hold a PktVar in both ASys and NSys, since TrafoRech
        ''' reads them without a null check.
        ''' </summary>
        Public ASys(PPMax) As PktVar ' Startsystem
        Public NSys(PPMax) As PktVar
        Public PPAktiv(PPMax) As Boolean
        Public RestX(PPMax) As Double
        Public RestY(PPMax) As Double
        Public RestM1(PPMax) As Double
        Public RestVert As Boolean
        Public Teilred(PPMax) As Double ' Teilredundanz je Punkt
        ''' <summary>
        ''' tpo and tpa are scale times sine and scale times cosine of the rotation. tp1 and tp2 are
        ''' the shifts in y and x. Verdr is the rotation angle in radians, from 0 to 2π.
        ''' </summary>
        Public tpo, tpa, tp1, tp2, Verdr, Mass As Double

        Public Mass_berechnet As Double

        Public Hoehenver As Double ' Mittlerer Maßstab Höhe
        Public HoehenverPkt(PPMax) As Double ' Mittlerer Maßstab Höhe
        Public LST_Quellsystem As String = "", LST_Zielsystem As String = ""
    End Class

    Public Class Grund
        ''' <summary>
        ''' The value is read once into a shared field and picks the weighting used in
        ''' TrafoRestVert.
        ''' </summary>
        Public Shared RestVertArt As Integer = INI_Werte_Klasse.TrafoRestVertArt
    End Class


    ''' <summary>
    ''' ALT coordinates are only preferred on request, and the lookup falls back to current ones
    ''' when no position is found. The found flags report only whether the lookup succeeded, so a
    ''' height taken from the remark does not set Höhe_gefunden.
    ''' </summary>
    Public Shared Function Punkt_zu_PktVar(P As Punkt, Optional LST As String = "", Optional HST As String = "", Optional ggf_alternativ_LST_suchen As Boolean = False, Optional ermittle_bevorzugt_ALT_Koordinaten As Boolean = False, Optional ByRef Lage_gefunden As Boolean = Nothing, Optional ByRef Höhe_gefunden As Boolean = Nothing) As PktVar
        Dim Polar_Pkt As New PktVar
        Dim LP As Lage = Nothing, HP As Höhe = Nothing
        If Not ermittle_bevorzugt_ALT_Koordinaten Then
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(P, LP, HP, LST, HST, ggf_alternativ_LST_suchen, True, True)
        Else
            Punkt_Standard_Lage_und_Höhe_ermitteln_nur_ALT(P, LP, HP, LST, HST, ggf_alternativ_LST_suchen, True, True)
            If LP Is Nothing Then Punkt_Standard_Lage_und_Höhe_ermitteln_nur_aktuell(P, LP, HP, LST, HST, ggf_alternativ_LST_suchen, True, True)
        End If
        ' Punktnummer is parsed after turning dots into commas, so a non-numeric number throws
        ' here.
        Polar_Pkt.pn = CDbl(P.Punktnummer.Replace(".", ","))
        If Not LP Is Nothing Then
            Polar_Pkt.y = LP.Y : Polar_Pkt.x = LP.X : Polar_Pkt.xy_vorhanden = True
        Else
            Polar_Pkt.y = 0 : Polar_Pkt.x = 0
        End If
        If Not HP Is Nothing Then
            Polar_Pkt.z = HP.ci : Polar_Pkt.z_vorhanden = True
        Else
            Polar_Pkt.z = 0
        End If
        ' A parseable "HP=" value in the remark overrides any stored height. Double.MinValue marks
        ' a remark that could not be used.
        If Not P.Tag Is Nothing AndAlso P.Tag.ToUpper.Contains("HP=") Then
            Dim HP_Bemerkung As Double = HP_aus_Bemerkung(P.Tag)
            If HP_Bemerkung <> Double.MinValue Then
                Polar_Pkt.z = HP_Bemerkung : Polar_Pkt.z_vorhanden = True
            End If
        End If
        Lage_gefunden = Not LP Is Nothing
        Höhe_gefunden = Not HP Is Nothing
        Return Polar_Pkt
    End Function

#Region "Trafo"

    ''' <summary>
    ''' If Mass is 0 on entry, the scale is fixed rather than fitted. Centroids are divided by
    ''' AnzPP, not by the number of points summed, so AnzPP must equal the count of active points
    ''' with coordinates.
    ''' </summary>
    Public Sub TrafoRech(ByRef Trafo As TrafoVar, ByRef dhvmax As Double)
        Dim DS, DF As Double
        Dim np1, np2, np, i, j As Integer
        Dim Pkt_für_kx_ky_berechnung_herangezogen As Boolean

        If Trafo.Mass = 0 Then Pkt_für_kx_ky_berechnung_herangezogen = True
        Dim YS, YN, XS, XN, dY, dY2, dX, dYY As Double


        Dim YTS, XTS, YTN, XTN As Double, dz As Double, rxX, rZZ As Double, dnZz, rzym As Double
        Dim YY, XX, DFPkt As Double

        For j = 0 To PPMax
            If Trafo.PPAktiv(j) Then
                ' A point at 0/0 without xy_vorhanden counts as missing and is left out of every
                ' sum.
                If Trafo.ASys(j).x = 0 AndAlso Trafo.ASys(j).y = 0 AndAlso Not Trafo.ASys(j).xy_vorhanden Then Continue For
                YS += Trafo.ASys(j).y : XS += Trafo.ASys(j).x
                YN += Trafo.NSys(j).y : XN += Trafo.NSys(j).x
                If np1 = 0 Then np1 = j Else np2 = j
            End If
        Next j


        YS /= Trafo.AnzPP : XS /= Trafo.AnzPP
        YN /= Trafo.AnzPP : XN /= Trafo.AnzPP

        For j = 0 To PPMax
            If Trafo.PPAktiv(j) Then
                If Trafo.ASys(j).x = 0 AndAlso Trafo.ASys(j).y = 0 AndAlso Not Trafo.ASys(j).xy_vorhanden Then Continue For

                YTS = Trafo.ASys(j).y - YS : XTS = Trafo.ASys(j).x - XS
                YTN = Trafo.NSys(j).y - YN : XTN = Trafo.NSys(j).x - XN


                dYY += XTS * YTN      'Zähler Pes
                dY2 += YTS * XTN      'Zähler Qes
                dX += XTS * XTN       'Zähler P = Nenner
                dY += YTS * YTN       'Zähler Q
                DS += YTS ^ 2 + XTS ^ 2
                DF += (YN - Trafo.NSys(j).y) ^ 2 + (XN - Trafo.NSys(j).x) ^ 2 'Sx
            End If
        Next j

        ' These are least-squares sums over coordinates reduced to the centroids. For a pure 90°
        ' rotation with scale 1, tpo is 1 and tpa is 0. The guard below then keeps the Atan
        ' division finite.
        Trafo.tpo = (dYY - dY2) / DS  'Zähler P = Nenner
        Trafo.tpa = (dX + dY) / DS    'Zähler Q
        If Trafo.tpa = 0 Then Trafo.tpa = 0.0000000001

        Trafo.Mass = Math.Sqrt((Trafo.tpo ^ 2 + Trafo.tpa ^ 2))

        Trafo.Mass_berechnet = Trafo.Mass


        If Pkt_für_kx_ky_berechnung_herangezogen Then
            Dim Korrekturfaktor_Strecke As Double = 1.0#

            If Trafo.LST_Quellsystem <> "" AndAlso Trafo.LST_Quellsystem.ToLower.Trim <> "polar" AndAlso Trafo.LST_Quellsystem <> Trafo.LST_Zielsystem Then
                Dim QStrQ As Double = 1 : Dim QStrZ As Double = 1
                Dim LageLokalQ As Boolean = False : Dim LageLokalZ As Boolean = False
                ' Strecken so verkleinern, daß die Trafo "mehr" auf der Zielebene ist. Damit es bei gleichverteilten Strecken Maßstab 1 gibt.
                For i = 0 To Parameter.Lagestati.Count - 1
                    If Parameter.Lagestati(i).LST = Trafo.LST_Quellsystem Then
                        Parameter.Lagestati(i).Berechne_Faktoren()
                        QStrQ = Parameter.Lagestati(i).Faktoren.QStr
                        LageLokalQ = Parameter.Lagestati(i).Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal
                    ElseIf Parameter.Lagestati(i).LST = Trafo.LST_Zielsystem Then
                        Parameter.Lagestati(i).Berechne_Faktoren()
                        QStrZ = Parameter.Lagestati(i).Faktoren.QStr
                        LageLokalZ = Parameter.Lagestati(i).Abbildungsvorschrift = Lagestatus.Abbildungsvorschriften.lokal
                    End If
                Next
                If LageLokalQ AndAlso LageLokalZ Then
                    '??? Was tun, wenn beide lokal sind, z.B. von lokal Schweiz nach lokal Neumarkt
                    '    Realistischerweise ist lokal nach lokal nur mit demselben System sinnvoll.

                ElseIf LageLokalQ Then
                    Korrekturfaktor_Strecke = 1 / QStrZ
                ElseIf LageLokalZ Then
                    Korrekturfaktor_Strecke = QStrQ
                End If
            End If
            ' Dividing by the fitted Mass makes the rotation vector unit length. The factor then
            ' sets the final scale to 1 / Korrekturfaktor_Strecke, yet Mass is reported as 1.
            Trafo.tpo /= (Trafo.Mass * Korrekturfaktor_Strecke) : Trafo.tpa /= (Trafo.Mass * Korrekturfaktor_Strecke) : Trafo.Mass = 1.0#
        End If

        ' The quadrant is fixed from the signs. For example, tpo = -1 and tpa = -1 give π/4 + π +
        ' 2π = 13π/4, which the loop reduces to 5π/4.
        Trafo.Verdr = Math.Atan(Trafo.tpo / Trafo.tpa)
        If Trafo.tpa < 0 Then Trafo.Verdr += Math.PI
        If Trafo.tpo < 0 Then Trafo.Verdr += Math.PI * 2
        While Trafo.Verdr < 0 OrElse Trafo.Verdr > Math.PI * 2
            Trafo.Verdr -= Math.PI * 2 * Math.Sign(Trafo.Verdr)
        End While

        ' The shifts are chosen so that the source centroid maps exactly onto the target centroid.
        Trafo.tp1 = YN - Trafo.tpo * XS - Trafo.tpa * YS
        Trafo.tp2 = XN - Trafo.tpa * XS + Trafo.tpo * YS

        If Trafo.AnzPP > 2 Then
            For i = 0 To PPMax 'Für Mittelwertsrechnung
                If Trafo.PPAktiv(i) Then
                    If Trafo.ASys(i).x = 0 AndAlso Trafo.ASys(i).y = 0 AndAlso Not Trafo.ASys(i).xy_vorhanden Then Continue For
                    ' rechnen X AufX
                    YY = Trafo.ASys(i).y : XX = Trafo.ASys(i).x
                    ' The omitted arguments arrive as False, so this call neither rounds nor
                    ' spreads residuals. It only applies the fitted parameters.
                    TrafoNeu(YY, XX, dz, Nothing, Trafo, Nothing)

                    Trafo.RestY(i) = Trafo.NSys(i).y - YY
                    Trafo.RestX(i) = Trafo.NSys(i).x - XX
                    If Trafo.Mass = 1.0# Then Trafo.RestM1(i) = Math.Sqrt((Trafo.RestY(i)) ^ 2 + (Trafo.RestX(i)) ^ 2)
                    DFPkt = (YN - Trafo.NSys(i).y) ^ 2 + (XN - Trafo.NSys(i).x) ^ 2
                    ' Teilred is 1 − 1/n minus the point's share of the summed squared distances
                    ' from the target centroid.
                    Trafo.Teilred(i) = 1 - 1 / Trafo.AnzPP - DFPkt / DF 'Sx*m*m
                End If
            Next i
        End If

        'Höhenveränderung
        np = 0 : Trafo.Hoehenver = 0 : dhvmax = 0
        For i = 0 To PPMax
            Trafo.HoehenverPkt(i) = 0
            If Trafo.PPAktiv(i) Then
                ' A height of exactly 0 in either system is treated as missing, so such points do
                ' not enter the mean height offset.
                If Trafo.ASys(i).z <> 0 AndAlso _
                   Trafo.NSys(i).z <> 0 Then
                    Trafo.HoehenverPkt(i) = Trafo.NSys(i).z - Trafo.ASys(i).z
                    Trafo.Hoehenver += Trafo.HoehenverPkt(i) : np += 1
                End If
            End If
        Next i
        If np > 0 Then
            Trafo.Hoehenver /= np
            ' Höhenverbesserungsmaximum auf den Wert mit dem größten Betrag und dem Vorzeichen des Maximums korrigieren
            j = 0
            For i = 0 To PPMax
                If Trafo.PPAktiv(i) Then
                    If Trafo.ASys(i).z <> 0 AndAlso _
                       Trafo.NSys(i).z <> 0 Then
                        ' dhvmax keeps the signed deviation with the largest magnitude. For
                        ' offsets 0.02 and 0.06 the mean is 0.04, and the stored value is the
                        ' first ±0.02 met.
                        dnZz = Trafo.Hoehenver - Trafo.HoehenverPkt(i)
                        If Math.Abs(dnZz) > Math.Abs(dhvmax) Then dhvmax = dnZz
                        j += 1 : If j = np Then Exit For
                    End If
                End If
            Next i
        End If

        'Sonderfall mit 2 Punkten
        If Trafo.AnzPP = 2 Then
            ' With only two points there are no residuals, so RestY(0) and RestY(1) instead hold
            ' the bearing of the baseline in the source and target systems.
            Funktionen.Richtungswinkel(rZZ, rxX, Trafo.ASys(np1).y, Trafo.ASys(np1).x, Trafo.ASys(np2).y, Trafo.ASys(np2).x, True, Double.MaxValue)
            Funktionen.Richtungswinkel(rzym, rxX, Trafo.NSys(np1).y, Trafo.NSys(np1).x, Trafo.NSys(np2).y, Trafo.NSys(np2).x, True, Double.MaxValue)
            Trafo.RestY(0) = rZZ : Trafo.RestY(1) = rzym
        End If
    End Sub

    Public Sub TrafoNeu(ByRef y As Double, ByRef x As Double, ByRef sz As Double, ByRef nRestVert As Boolean, Trafo As TrafoVar, Optional runden As Boolean = True)

        Dim dyn, dxn As Double

        dyn = Trafo.tp1 + Trafo.tpo * x + Trafo.tpa * y
        dxn = Trafo.tp2 + Trafo.tpa * x - Trafo.tpo * y

        ' Heights are only shifted by the mean offset and are never scaled or rotated.
        sz += Trafo.Hoehenver

        y = dyn
        x = dxn

        If nRestVert Then
            If Trafo.AnzPP > 2 Then
                TrafoRestVert(Trafo, y, x, 1)
            Else
                ' Spreading residuals needs more than two points. Otherwise nRestVert is reset,
                ' telling the caller none was applied.
                nRestVert = False
            End If
        End If

        'auf cm runden
        If runden Then
            y = fns(y) : x = fns(x) : sz = fns(sz)
        End If
    End Sub

    ''' <summary>
    ''' Interpolates the residuals of the control points at (y, x) as a weighted mean and adds it,
    ''' or subtracts it when nVorZeichen is −1.
    ''' </summary>
    Public Shared Sub TrafoRestVert(Trafo As TrafoVar, ByRef y As Double, ByRef x As Double, nVorZeichen As Integer)

        Dim i As Integer
        Dim qi, Sry, Srx, Srg, vertrx As Double

        For i = 0 To PPMax
            If Trafo.PPAktiv(i) Then
                vertrx = Math.Sqrt((y - Trafo.NSys(i).y) ^ 2 + (x - Trafo.NSys(i).x) ^ 2)
                If vertrx > 0 Then
                    ' Art 0 weights by 1/d^1.5. Art 1 weights by about 2^-(d/100)², which is 0.5
                    ' at 100. Art 2 weights by 1/d². With art 2, distances 1 and 2 and RestY
                    ' values 0.01 and 0.02, the shift is (0.01 + 0.25·0.02) / 1.25 = 0.012.
                    If Grund.RestVertArt = 0 Then
                        qi = 1.0# / (vertrx * Math.Sqrt(vertrx))
                    ElseIf Grund.RestVertArt = 1 Then
                        qi = 1 / Math.Pow(2.71828, (vertrx / 100) ^ 2 * 0.69315)
                    ElseIf Grund.RestVertArt = 2 Then
                        qi = 1 / (vertrx * vertrx)
                    End If
                    If qi = 0 Then qi = 0.000000001
                Else
                    ' A control point at the same position gets an overwhelming weight, so the
                    ' result takes nearly its own residual.
                    qi = 100000000
                End If

                Sry += qi * Trafo.RestY(i) : Srx += qi * Trafo.RestX(i) : Srg += qi
            End If
        Next i
        y += Sry / Srg * nVorZeichen : x += Srx / Srg * nVorZeichen
    End Sub

#End Region


End Class
