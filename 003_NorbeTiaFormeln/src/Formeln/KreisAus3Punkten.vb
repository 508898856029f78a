' Finds the circle through P1, P2 and P3: centre PM, Radius, arc direction and central angle. P2's
' offset YAB from the chord P1–P3, worked out with Kleinpunktberechnung, decides collinearity,
' direction and angle.
Namespace Formeln
Public NotInheritable Class KreisAus3Punkten
   ' Kreis aus 3 Punkten
   ' Start  P121 (Vermessungskunde 1), Punktefolge bei geschlossene Kurven dazu auch noch im Bericht.

#Region "Felder"
   Public Enum StatusCodes As Byte
      Normal = 0
      PunkteAufEinerGeraden = 1
   End Enum
#End Region

#Region "öffentliche Variablen"
   Public P1 As New Ortho()
   Public P2 As New Ortho()
   Public P3 As New Ortho()
   Public PM As New Ortho(), Radius As Double, GRS As Geradenschnitt
   Public MittelpunktsWinkel As Double
   Public ProblemPunkt As Boolean = False
   Public Bogenrichtung As DrehwinkelEnum
   Public Status As StatusCodes

#End Region
#Region "enum"
   Public Enum DrehwinkelEnum As Integer
      links '0
      rechts '1
   End Enum
#End Region

#Region "Rechnen"
   'D031 (Aus Kleinpunktberechnung, Setzt PA und PE voraus.
   Public Sub Rechnen()
      Dim PS As Ortho
      Dim DS As Ortho
      Dim DA As Ortho
      Dim DSehne As Ortho
      Dim DBS As Ortho
      Dim DM As Ortho
      Dim M As Kleinpunktberechnung

      PS = P1(P2)
      DS = P2(P3)

      DA = P1.Delta(P2)
      DBS = P2.Delta(P3)
      DM = PS.Delta(DS)
      DSehne = P1.Delta(P3)

      ' Init must run before Abstecken, which gives P2's offset YAB from the line P1–P3.
      M = New Kleinpunktberechnung()
      M.PA = P1
      M.PE = P3
      M.Init()
      M.Altpunkt = P2
      M.Abstecken()


      ' An offset that rounds to zero at two decimals counts as collinear; PM becomes Nothing, so
      ' callers must check Status first.
      If CGeo(M.YAB, 2) = 0 Then
         Status = StatusCodes.PunkteAufEinerGeraden
         PM = Nothing
         Exit Sub
      Else
         Status = StatusCodes.Normal
         ' An earlier collinear call may have left PM as Nothing.
         If PM Is Nothing Then PM = New Ortho()
      End If

      Dim dis As Double

      dis = ((DM.StreckeKoo * Math.Cos(DM.Richtung - DA.Richtung)) / Math.Sin(DBS.Richtung - DA.Richtung))
      PM.Y = DS.Y + (dis * Math.Sin(DBS.Richtung + (Math.PI / 2)))
      PM.X = DS.X + (dis * Math.Cos(DBS.Richtung + (Math.PI / 2)))

      'Die Bogenrichtung ist im Diagramm aufzeigen 
      If (M.YAB < 0) Then Bogenrichtung = DrehwinkelEnum.rechts Else Bogenrichtung = DrehwinkelEnum.links
      Radius = PM.Delta(P2).StreckeOert
      ' In radians: offset 1 and chord 4 give 4·atan(0.5) ≈ 1.85.
      MittelpunktsWinkel = 4 * Math.Atan(2 * Math.Abs(M.YAB) / DSehne.StreckeOert)
   End Sub
#End Region

End Class
End Namespace
