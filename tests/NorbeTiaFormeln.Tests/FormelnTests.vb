Imports NorbeTia.Formeln
Imports NorbeTia.Formeln.Formeln
Imports Xunit

' Rechenparameter holds shared settings: these tests run one after another with a local system.
<Collection("Rechenparameter")>
Public Class FormelnTests

    Public Sub New()
        Rechenparameter.QStr = 1.0 : Rechenparameter.Qflaeche = 1.0
        Rechenparameter.YVerteilung = True : Rechenparameter.FlächenUeberMRW = False
    End Sub

    Private Shared Function P(y As Double, x As Double) As Ortho
        Return New Ortho(y, x, 0)
    End Function

    ' The diagonals of the square (0,0)-(10,10) meet at (5,5); parallel lines do not meet.
    <Fact>
    Public Sub Schnitt_zweier_Geraden()
        Dim g As New Geradenschnitt With {.PA1 = P(0, 0), .PE1 = P(10, 10), .PA2 = P(0, 10), .PE2 = P(10, 0)}
        g.Init()
        Assert.Equal(Geradenschnitt.InitCodes.Normal, g.InitStatus)
        g.Rechnen()
        Assert.Equal(5.0, g.Werte.Y, 6)
        Assert.Equal(5.0, g.Werte.X, 6)

        Dim parallel As New Geradenschnitt With {.PA1 = P(0, 0), .PE1 = P(0, 10), .PA2 = P(1, 0), .PE2 = P(1, 10)}
        parallel.Init()
        Assert.Equal(Geradenschnitt.InitCodes.KeinSchnittmöglich, parallel.InitStatus)
    End Sub

    ' Circles of radius 5 about (0,0) and (0,8) meet at X 4, Y ±3 (no height from the radius); radii 3 and 3 do not reach.
    <Fact>
    Public Sub Bogenschnitt_zweier_Kreise()
        Dim b As New KreisBogenschnitt With {.MP1 = P(0, 0), .MP2 = P(0, 8), .R1 = 5, .R2 = 5, .WO = WinkelOptionen.Rechts}
        b.Init() : b.Rechnen()
        Assert.Equal(4.0, b.Werte.X, 6)
        Assert.Equal(3.0, b.Werte.Y, 6)
        Assert.Equal(0.0, b.Werte.Z)
        b.WO = WinkelOptionen.Links : b.Rechnen()
        Assert.Equal(-3.0, b.Werte.Y, 6)

        Dim keiner As New KreisBogenschnitt With {.MP1 = P(0, 0), .MP2 = P(0, 8), .R1 = 3, .R2 = 3}
        keiner.Init() : keiner.Rechnen()
        Assert.Equal(KreisBogenschnitt.InitCodes.KeinSchnittMöglich, keiner.Status)
        ' The same object with radii that reach reports OK again.
        keiner.R1 = 5 : keiner.R2 = 5 : keiner.Rechnen()
        Assert.Equal(KreisBogenschnitt.InitCodes.OK, keiner.Status)
    End Sub

    ' The X axis cuts the circle of radius 5 about the origin at X -5 (nearer PA) and X 5.
    <Fact>
    Public Sub Kreis_Geradenschnitt()
        Dim k As New KreisGeradenschnitt With {.PA = P(0, -10), .PE = P(0, 10), .PM = P(0, 0), .Radius = 5}
        k.Rechnen()
        Assert.Equal(KreisGeradenschnitt.StatusCodes.OK, k.Status)
        Assert.Equal(-5.0, k.PS1.X, 6)
        Assert.Equal(5.0, k.PS2.X, 6)
        Assert.Equal(0.0, k.PS1.Y, 6)

        k.PM = P(6, 0) : k.Rechnen()
        Assert.Equal(KreisGeradenschnitt.StatusCodes.KeinSchnittpunkt, k.Status)
        k.Radius = 0 : k.Rechnen()
        Assert.Equal(KreisGeradenschnitt.StatusCodes.RadiusKleinerNull, k.Status)
    End Sub

    ' The line from (Y 10, X 0) to (Y -10, X 0) runs along -Y; its parallel 3 to the right (X 3)
    ' cuts the circle of radius 5 about the origin at Y 4 (nearer PA) and Y -4.
    <Fact>
    Public Sub Kreis_Geradenschnitt_Parallele_zu_fallender_Geraden()
        Dim k As New KreisGeradenschnitt With {.PA = P(10, 0), .PE = P(-10, 0), .PM = P(0, 0), .Radius = 5, .a1 = 3}
        k.Rechnen()
        Assert.Equal(4.0, k.PS1.Y, 3)
        Assert.Equal(3.0, k.PS1.X, 3)
    End Sub

    ' (-5,0), (0,5), (5,0) lie on the circle of radius 5 about the origin; points on a line give none.
    <Fact>
    Public Sub Kreis_aus_3_Punkten()
        Dim k As New KreisAus3Punkten With {.P1 = P(-5, 0), .P2 = P(0, 5), .P3 = P(5, 0)}
        k.Rechnen()
        Assert.Equal(KreisAus3Punkten.StatusCodes.Normal, k.Status)
        Assert.Equal(5.0, k.Radius, 6)
        Assert.Equal(0.0, k.PM.Y, 6)
        Assert.Equal(0.0, k.PM.X, 6)

        Dim gerade As New KreisAus3Punkten With {.P1 = P(0, 0), .P2 = P(0, 5), .P3 = P(0, 10)}
        gerade.Rechnen()
        Assert.Equal(KreisAus3Punkten.StatusCodes.PunkteAufEinerGeraden, gerade.Status)
    End Sub

    ' An arc of radius 2 fitted into the right angle between the axes touches them at 2 from the corner.
    <Fact>
    Public Sub Bogen_zwischen_zwei_Tangenten()
        Dim t As New TangentenSchnitt With {.PA1 = P(0, 10), .PE1 = P(0, 0), .PA2 = P(0, 0), .PE2 = P(10, 0), .Radius = 2}
        t.Rechnen()
        Assert.Equal(2.0, t.Tangentenlänge, 6)
        Assert.Equal(2.0, t.BM.Delta(t.BA).StreckeKoo, 6)
        Assert.Equal(2.0, t.BM.Delta(t.BE).StreckeKoo, 6)
        Assert.Equal(2.0, Math.Abs(t.BM.Y), 6)
        Assert.Equal(2.0, Math.Abs(t.BM.X), 6)
    End Sub

    ' On the line (0,0)-(0,100) measured as 100 m, station 30 / offset 2 is (Y 2, X 30);
    ' staking that point out gives the same measures back. A line measured 10 % long is scaled.
    <Fact>
    Public Sub Kleinpunkte_und_Absteckung()
        Dim k As New Kleinpunktberechnung With {.PA = P(0, 0), .PE = P(0, 100), .PEX = 100}
        k.Init()
        k.Y = 2 : k.X = 30 : k.Rechnen()
        Assert.Equal(2.0, k.m_Werte.Y, 6)
        Assert.Equal(30.0, k.m_Werte.X, 6)

        k.Altpunkt = P(-4, 50) : k.Abstecken()
        Assert.Equal(-4.0, k.Y, 6)
        Assert.Equal(50.0, k.X, 6)

        Dim lang As New Kleinpunktberechnung With {.PA = P(0, 0), .PE = P(0, 100), .PEX = 110}
        lang.Init()
        lang.Y = 0 : lang.X = 55 : lang.Rechnen()
        Assert.Equal(50.0, lang.m_Werte.X, 6)
    End Sub

    ' Two intermediate points on the quarter arc from (0,5) to (5,0) about the origin,
    ' at 30 and 60 degrees, each step 5·π/6 long; a centre that does not fit the ends is refused.
    <Fact>
    Public Sub Bogenzwischenpunkte()
        Dim z As New ZwischenPunktberechnung With {.BA = P(0, 5), .BE = P(5, 0), .BM = P(0, 0),
            .Typ = ZwischenPunktberechnung.Typen.AnzahlBogenpunkte, .Zwischenpunktanzahl = 2}
        z.Init() : z.Berechnen()
        Assert.Equal(5.0 * Math.Sin(Math.PI / 6), z.Zwischenpunkte(0).Y, 6)
        Assert.Equal(5.0 * Math.Cos(Math.PI / 6), z.Zwischenpunkte(0).X, 6)
        Assert.Equal(5.0 * Math.Sin(Math.PI / 3), z.Zwischenpunkte(1).Y, 6)
        Assert.Equal(Math.Round(5.0 * Math.PI / 6, 3), z.Bogenlänge)

        Dim schief As New ZwischenPunktberechnung With {.BA = P(0, 5), .BE = P(6, 0), .BM = P(0, 0)}
        schief.Init()
        Assert.Equal(ZwischenPunktberechnung.StatusCodes.RadiusTolleranzÜberschritten, schief.Status)
    End Sub

    ' Steps of 50 m on the quarter arc of radius 100 with the scale 0.9996: 3 points, each step 50 m.
    <Fact>
    Public Sub Bogenzwischenpunkte_nach_Bogenlänge_mit_Maßstab()
        Dim z As New ZwischenPunktberechnung With {.BA = P(0, 100), .BE = P(100, 0), .BM = P(0, 0),
            .Typ = ZwischenPunktberechnung.Typen.Bogenlänge, .Bogenlänge = 50}
        Try
            Rechenparameter.QStr = 0.9996
            z.Init()
        Finally
            Rechenparameter.QStr = 1.0
        End Try
        Assert.Equal(3, z.Zwischenpunktanzahl)
        Assert.Equal(50.0, z.Bogenlänge)
    End Sub

    ' Gauss-Krüger, mean easting 450 km, earth radius 6381 km, mean height 300 m:
    ' 1 + (50²/(2·6.381²) − 300/6.381)/10⁶ = 0.99998369; a local system keeps 1.
    <Fact>
    Public Sub Maßstabsfaktoren()
        Try
            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.GaußKrüger
            Rechenparameter.Erdradius = 6381 : Rechenparameter.MRW = 450 : Rechenparameter.MGH = 300
            Rechenparameter.KooStreckenMGH = True : Rechenparameter.FlächenUeberMGH = False : Rechenparameter.Land = ""
            Rechenparameter.MFaktorenBerechnen(True)
            Assert.Equal(0.99998369, Rechenparameter.QStr, 8)
            Assert.Equal(Math.Pow(1 + 30.6995 / 1000000.0, 2), Rechenparameter.Qflaeche, 9)

            Rechenparameter.Abbildung = Rechenparameter.Abbildungen.lokal
            Rechenparameter.MFaktorenBerechnen(True)
            Assert.Equal(1.0, Rechenparameter.QStr)
        Finally
            Rechenparameter.Erdradius = 0 : Rechenparameter.QStr = 1.0 : Rechenparameter.Qflaeche = 1.0
        End Try
    End Sub

    ' A 10 m square, corners clockwise, has 100 m².
    <Fact>
    Public Sub Fläche_eines_Quadrats()
        Dim f As New Flächenberechnung(4)
        Dim ecken() As Ortho = {P(0, 0), P(0, 10), P(10, 10), P(10, 0)}
        For i As Integer = 0 To 3
            f.Eckpunkte(i) = New EckpunktFLFormeln With {.Punkt = ecken(i)}
        Next
        f.FlächeRechnen()
        Assert.Equal(100.0, f.Fläche)
        Assert.Equal(100.0, f.FlächeQm)
    End Sub

End Class
