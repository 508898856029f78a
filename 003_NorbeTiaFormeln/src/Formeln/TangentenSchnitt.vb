' Fits a circle of given radius into the corner between two lines. Rechnen hands the four points
' to Geradenschnitt for the cutting angle, quality and slopes, then intersects the lines at
' Pschnitt. The tangent length comes from the angle between the directions toward PA1 and PA2 and
' is laid off along both to get the tangent points BA and BE. The centre BM is placed one radius
' off the first tangent at BA.
Imports System.Math
Imports NorbeTia.Formeln.Formeln

Namespace Formeln

#Region " Tangentenschnitt "

    Public NotInheritable Class TangentenSchnitt
        'Einholen vierer Punkte und des Radiuswertes
        Public PA1 As Ortho = New Ortho
        Public PE1 As Ortho = New Ortho
        Public PA2 As Ortho = New Ortho
        Public PE2 As Ortho = New Ortho
        Public Radius As Double
        Public BA As Ortho = New Ortho
        Public BE As Ortho = New Ortho
        Public BM As Ortho = New Ortho
        Public SchnittWinkel As Double
        Public SchnittGüte As Double
        Public StrG1 As Double
        Public StrG2 As Double
        Public Tangentenlänge As Double

        Public Sub Rechnen()
            Dim Beta As Double
            Dim Gamma As Double
            Dim StreckeAbschnitt As Double
            Dim P1 As Ortho
            Dim P2 As Ortho
            Dim hPolar As Polar
            Dim Pschnitt As Ortho

            Pschnitt = New Ortho
            P1 = New Ortho
            P2 = New Ortho
            hPolar = New Polar

            ' Berechnung Schnittpunkt der Geraden und die Schnittgüte
            Dim Schnitt As New Geradenschnitt
            Schnitt.PA1 = PA1
            Schnitt.PE1 = PE1
            Schnitt.PA2 = PA2
            Schnitt.PE2 = PE2
            Schnitt.Init()
            Schnitt.Rechnen()
            SchnittWinkel = Schnitt.SchnittWinkel
            SchnittGüte = Schnitt.SchnittGüte

            Dim R As Double = Me.Radius * Rechenparameter.QStr

            P1 = Schnitt.PA1
            P2 = Schnitt.PA2

            ' Point-slope intersection of the lines through PA1 and PA2, using Geradenschnitt's
            ' slopes.
            Pschnitt.X = (P2.Y - P1.Y + Schnitt.Steigung1_m * P1.X - Schnitt.Steigung2_n * P2.X) / (Schnitt.Steigung1_m - Schnitt.Steigung2_n)
            Pschnitt.Y = P1.Y + (Schnitt.Steigung1_m * (Pschnitt.X - P1.X))

            Dim D1 As Ortho = Pschnitt.Delta(Schnitt.PA1)
            Dim D2 As Ortho = Pschnitt.Delta(Schnitt.PA2)

            Dim R1 As Double = D1.Richtung
            Dim R2 As Double = D2.Richtung

            ' Gamma is the turn from R1 to R2 brought into [0, 2π), and Beta, π minus its size, is
            ' the angle at the centre. Lines meeting at a right angle give Gamma π/2 or 3π/2 and
            ' tan(Beta/2) = ±1, so after Abs the tangent length equals the radius.
            If R1 < R2 Then
                Gamma = R2 - R1
            Else
                Gamma = Helfer.WinkelOk(R2 - R1)
            End If
            Beta = Helfer.WinkelOk(Math.PI - Abs(Gamma))

            ' Berechnung des Abschnitts Tangentenpunkt zu Schnittpunkt
            StreckeAbschnitt = Abs(R * Tan(Beta / 2))
            ' Tangentenlänge is in local units, while StreckeAbschnitt stays in coordinate scale
            ' for laying out the points.
            Me.Tangentenlänge = StreckeAbschnitt / Rechenparameter.QStr

            ' Berechnung erster Tangentenschnittpunkt
            hPolar.Richtung = R1
            hPolar.Strecke = StreckeAbschnitt
            ' Oertlich True keeps the length unscaled, and the polar offset is added to Pschnitt;
            ' hPolar's Zenit stays 0 throughout.
            Me.BA = New Ortho(hPolar, True)
            BA.Y += Pschnitt.Y
            BA.X += Pschnitt.X

            ' Berechnung zweiter Tangentenschnitt BE
            hPolar.Richtung = R2
            hPolar.Strecke = StreckeAbschnitt
            Me.BE = New Ortho(hPolar, True)
            BE.Y += Pschnitt.Y
            BE.X += Pschnitt.X

            ' The sign of BE's offset from the line BA→PA1 picks which perpendicular to R1 at BA
            ' receives the centre, one radius R away.
            Dim Strecke As Double = PktAbstecken(BA, Schnitt.PA1, BE)

            ' Berechnung Kreismittelpunkt
            If Strecke > 0 Then
                hPolar.Richtung = R1 + (Math.PI / 2)
            Else
                hPolar.Richtung = R1 - (Math.PI / 2)
            End If
            hPolar.Strecke = R
            Me.BM = New Ortho(hPolar, True)
            BM.Y += Me.BA.Y
            BM.X += Me.BA.X
        End Sub

        ''' <summary>
        ''' Signed perpendicular distance of Pabst from the line PA→PE in local units; only its sign
        ''' is used here.
        ''' </summary>
        Private Shared Function PktAbstecken(ByVal PA As Ortho, ByVal PE As Ortho, ByVal Pabst As Ortho) As Double
            Dim DeltaNeu As Ortho = PA.Delta(PE)
            Dim DeltaAbst As Ortho = PA.Delta(Pabst)

            Dim Alpha As Double = DeltaNeu.Richtung
            Dim Beta As Double = DeltaAbst.Richtung
            Dim Strecke As Double = DeltaAbst.StreckeOert

            Return (Sin((Beta - Alpha)) * Strecke)
        End Function
    End Class

#End Region
End Namespace
