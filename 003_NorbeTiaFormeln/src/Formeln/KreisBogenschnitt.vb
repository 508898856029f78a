Namespace Formeln
''' <summary>
''' Intersects the circle of radius R1 about MP1 with the circle of radius R2 about MP2. Init must
''' run first, and again whenever MP1 or MP2 change.
''' </summary>
Public NotInheritable Class KreisBogenschnitt
   Public MP1 As Ortho 'bekannter Punkt Bogen 1
   Public MP2 As Ortho 'bekannter Punkt Bogen 2
   Public Par As Polar
   Public WO As WinkelOptionen
   Public Status As InitCodes
   Public R1 As Double
   Public R2 As Double
   Public SchnittWinkel As Double
   Public SchnittGüte As Double
   'Winkelangabe Richtung Bogen 1 -> Bogen 2
   Public Enum InitCodes As Byte
      OK = 0
      BogenpunkteGleich = 1
      KeinSchnittMöglich = 2
      NureinSchnittpunkt = 3
      SchleifenderSchnitt = 4
      BerechnungTrotzFehler = 5
      ' Names 004 uses: the same states, and the map's states that this computation never gives.
      Fehler = KeinSchnittMöglich
      OKMitHinweis = SchleifenderSchnitt
      LösungStandpunkt = OK
      Lösung2Bögen = 6
      LösungMittelPunkt = 7
      ZweideutigeStandpunkte = 8
      UnendlichVieleLösungen = 9
   End Enum

   Public Enum StatusCodes As Byte
      Normal = 0
      SchnittpunktAußerhalb = 1
   End Enum

#Region "Init"
   Public Sub Init()
      Par = New Polar(MP1.Delta(MP2))
   End Sub
#End Region

#Region "Rechnen"
   Public Sub Rechnen()
      Dim U, V, PLN As Double, P As New Polar
      ' Any runtime error jumps to the end and leaves Werte unchanged. Status starts at OK, so a
      ' normal result reports OK after an earlier failed call.
      Status = InitCodes.OK
      On Error GoTo hinweis
      Dim Winkmod As Double = 63.661977236758140790329425571832

      If Not WO = WinkelOptionen.Links Then WO = WinkelOptionen.Rechts


      'Test KP_strecke und Radien
      PLN = Par.Strecke
      If PLN = 0 Then Status = InitCodes.BogenpunkteGleich : Exit Sub
      If (R1 + R2 < PLN) OrElse (R1 = 0) OrElse (R2 = 0) OrElse (Math.Abs(R1 - R2) > PLN) Then
         Status = InitCodes.KeinSchnittMöglich
         Exit Sub
      ElseIf CGeo(R1 + R2, 3) = CGeo(PLN, 3) Then
         P.Strecke = R1
         P.Richtung = Par.Richtung
         Status = InitCodes.NureinSchnittpunkt
         GoTo ende
      End If
      'Berechne Bogenschnittpunkte und Winkel
      Dim R1_Quad As Double = R1 * R1
      Dim R2_Quad As Double = R2 * R2
      Dim PLN_Quad As Double = PLN * PLN
      V = (-R1_Quad + R2_Quad + PLN_Quad) / (2 * R2 * PLN)
      ' atan(v / −√(1 − v²)) + π/2 equals arccos v, so U and V are the angles at MP1 and MP2 by
      ' the law of cosines. Example: R1 = R2 = 5 and distance 8 give cos U = 0.8.
      V = Math.Atan(V / -Math.Sqrt(1 - (V * V))) + (Math.PI / 2)
      U = (R1_Quad - R2_Quad + PLN_Quad) / (2 * R1 * PLN)
      U = Math.Atan(U / -Math.Sqrt(1 - (U ^ 2))) + (Math.PI / 2)

      SchnittWinkel = Math.PI - V - U
      SchnittGüte = Math.Sin(SchnittWinkel)
      If SchnittGüte < Math.Sin(20.0 / Winkmod) Then
         Status = InitCodes.SchleifenderSchnitt
         If SchnittGüte < Math.Sin(5.0 / Winkmod) Then
            Status = InitCodes.BerechnungTrotzFehler
         End If
      End If

      P.Strecke = R1
      ' Links negates U, which picks the other of the two intersections.
      If WO = WinkelOptionen.Links Then
         U *= -1.0
      End If
      P.Richtung = Par.Richtung + U

ende:
      Werte = New Ortho(P, False)
      Werte.Y += MP1.Y
      Werte.X += MP1.X
      Exit Sub

hinweis:

   End Sub
#End Region

   Public Werte As Ortho
   Public InitStatus As InitCodes
End Class
End Namespace
