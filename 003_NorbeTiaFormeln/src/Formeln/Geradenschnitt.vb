Option Strict On

Namespace Formeln
''' <summary>
''' Intersects line PA1–PE1 with line PA2–PE2, either of which can be shifted sideways by a1/a2 or
''' through PP1/PP2. Call Init before Rechnen, because Rechnen relies on the slopes Init sets.
''' </summary>
Public NotInheritable Class Geradenschnitt
#Region "Felder"
   Public PA1 As Ortho 'der erste Anfangspunkt
   Public PE1 As Ortho 'der erste Endpunkt
   Public PA2 As Ortho 'der zweite Anfangspunkt
   Public PE2 As Ortho 'der zweite Endpunkt
#End Region

#Region "öffentliche Variablen"
   Public Steigung1_m As Double 'die Steigung der Geraden 1
   Public Steigung2_n As Double 'die Steigung der Geraden 2
   Public Lot As Boolean 'Lotberechnung
   Public StrG1 As Double 'Strecke der Geraden 1
   Public StrG2 As Double 'Strecke der Geraden 2
   Public RichtungsWinkel1 As Double 'behält den Ricthungswinkel der Geraden 1 bei
   Public RichtungsWinkel2 As Double 'behält den Richtungswinkel der Geraden 2 bei
   Public v1 As Double 'die Parallele zur X-Achse (Abszisse) Geradenschnitt 1
   Public v2 As Double 'die Parallele zur X-Achse (Abszisse) Geradenschnitt 2
   Public SchnittWinkel As Double 'Winkel zwischen den Geraden
   Public SchnittGüte As Double 'Güte in % (Sin des Winkel | = DefGüte)
   Private ParallelFall1 As Boolean 'wird benötigt, damit bei Parallelen ein schöner Schnitt zustande kommt
   Private ParallelFall2 As Boolean 'wird benötigt, damit bei Parallelen ein schöner Schnitt zustande kommt

   Public m_HöhenOption As HöhenOptionen
   Public InitStatus As InitCodes  'Status bei der Inizialisierung
   Public Status As StatusCodes 'Status bei der Benutzung
   Public a1 As Double 'Adivewert Seite 1
   Public a2 As Double 'Adivewert Seite 2
   Public PP1 As Ortho 'Punkt links vom Strahl
   Public PP2 As Ortho 'Punkt rechts vom Strahl
   Public Werte As Ortho
   Public Strecke(3) As Double
#End Region

   Public Enum InitCodes As Byte
      Normal = 0
      SchleifenderSchnitt = 1 'unter 20gon und größer 5gon
      BerechnungTrotzFehler = 2 'unter 5gon und größer 0.1gon
      KeinSchnittmöglich = 3
      PA1Nichtvorhanden = 4
      PE1Nichtvorhanden = 5
      PA2NichtVorhanden = 6
      PE2NichtVorhanden = 7
   End Enum

   Public Enum HöhenOptionen As Byte
      Keine = 0
      G1 = 1
      G2 = 2
      G1_G2 = 3
      ' Names 004 uses: heights on all four points, on line 1, on line 2, between the points of line 1.
      PunkteVorgegeben = G1_G2
      Schneidend = G1
      LotHöhe = G2
      ZwischenPunkten = G1
   End Enum

   Public Enum StatusCodes As Byte
      Normal = 0
      Code4 = 1
      SchnittpunktAußerhalb = 2
      ' Names 004 uses for the intersection outside the segment.
      Schnitt_AP = SchnittpunktAußerhalb
      SchnitthalbgeradeRückwärts = SchnittpunktAußerhalb
   End Enum

   ''' <summary>
   ''' Linear height at distance StrNeup from HA along a span of length StrHAHE. Example: HA 100, he
   ''' 102, span 50 and distance 10 give 100.4. A zero span returns 0, not HA.
   ''' </summary>
   Friend Shared Function InterpolHoehe(HA As Double, he As Double, StrHAHE As Double, StrNeup As Double) As Double
      If Not (StrHAHE = 0) Then
         Dim hDif As Double = he - HA
         Dim hNeu As Double = hDif / StrHAHE
         Dim hZwi As Double = hNeu * StrNeup
         Return HA + CGeo(hZwi, Rechenparameter.NKStellenZ)
      End If
      Return 0
   End Function

#Region "Init/Rechnen"
   'berechnet die Steigungen
   'überprüft ob Schnitt möglich 
   Public Sub Init()
      Dim hp As Polar
      ' Equals 200/π, so dividing a gon value by it gives radians. This matches the 20, 5 and 0.1
      ' gon limits of InitCodes.
      Dim Winkmod As Double = 63.661977236758140790329425571832
      Dim SchnittWinkel As Double

      Lot = False

      ' Changes the field PA1 itself, so the nudge stays in effect for Rechnen and its distance
      ' checks.
      If PA1.X = PE1.X Then PA1.X = PA1.X + 0.0001 '(Verhindert 0 Stecken)

      ' Berechnung der Winkel, Steigen und Versatzstrecken 
      hp = New Polar(PA1.Delta(PE1))
      StrG1 = PA1.Delta(PE1).StreckeOert
      Steigung1_m = Math.Tan(hp.Richtung)
      RichtungsWinkel1 = hp.Richtung
      If PA1.X = PE1.X Then Steigung1_m = 1000000000.0
      v1 = PA1.Delta(PE1).X

      If (PA2.Y = PE2.Y) And (PA2.X = PE2.X) Then
         Lot = True
         If PA1.X = PE1.X Then Steigung1_m = Double.MaxValue
         If (Steigung1_m = 0) Then Steigung1_m = Double.Epsilon
         Steigung2_n = -1.0 / Steigung1_m
      Else
         hp = New Polar(PA2.Delta(PE2))
         StrG2 = PA2.Delta(PE2).StreckeOert
         Steigung2_n = Math.Tan(hp.Richtung)
         RichtungsWinkel2 = hp.Richtung
         v2 = PA2.Delta(PE2).X
      End If

      ' The slopes come from Tan, so the lines have no orientation: directions that differ by π
      ' give the same slope.
      SchnittWinkel = Math.Atan(Steigung2_n) - Math.Atan(Steigung1_m)

      SchnittWinkel = WinkelOk(SchnittWinkel)

      If SchnittWinkel > Math.PI Then SchnittWinkel = SchnittWinkel - Math.PI
      If SchnittWinkel < 0 Then SchnittWinkel = SchnittWinkel + (Math.PI * 2)

      InitStatus = InitCodes.Normal
      Me.SchnittWinkel = SchnittWinkel
      SchnittGüte = Math.Sin(SchnittWinkel)
      ' The limits are sin(20 gon) ≈ 0.309, sin(5 gon) ≈ 0.078 and sin(0.1 gon) ≈ 0.0016. The
      ' checks are nested, so the worst matching code wins.
      If SchnittGüte < Math.Sin(20.0 / Winkmod) Then
         InitStatus = InitCodes.SchleifenderSchnitt
         If SchnittGüte < Math.Sin(5.0 / Winkmod) Then InitStatus = InitCodes.BerechnungTrotzFehler
         If SchnittGüte < Math.Sin(0.1 / Winkmod) Then InitStatus = InitCodes.KeinSchnittmöglich
      End If

      ' Abs is applied after the classification, so a negative sine has already been rated
      ' KeinSchnittmöglich.
      SchnittGüte = Math.Abs(SchnittGüte)
   End Sub


   ''' <summary>
   ''' Writes the intersection to Werte, its distances to the four points to Strecke(0..3), and a
   ''' Status. For parallel lines Steigung1_m equals Steigung2_n and the denominator below is zero,
   ''' so check InitStatus first.
   ''' </summary>
   Public Sub Rechnen()
      Dim höheP1 As Boolean
      Dim HöheP2 As Boolean
      Dim hoP1 As Double
      Dim hoP2 As Double

      ' Temporäre Ortho Variablen wegen verschiebung.
      Dim PA_1 As New Ortho(PA1)
      Dim PA_2 As New Ortho(PA2)

      Werte = New Ortho

      'Schnittpunktberechnung
      'Verschiebung bei NichtLoten
      ParallelFall1 = False
      ParallelFall2 = False
      GerSNeuParallel(PA_1, a1, Not PP1 Is Nothing, 1)
      GerSNeuParallel(PA_2, a2, Not PP2 Is Nothing, 2)

      'überprüfung auf Parralelität (Bei Parralel stimmt etwas nicht so ganz)
      If Not a1 = 0 Then ParallelFall1 = True
      If Not a2 = 0 Then ParallelFall2 = True

      ' Anfangs- Endpunktproblem
      HöheP2 = Rechenparameter.HöhenRechnen
      Select Case m_HöhenOption
         Case HöhenOptionen.G1
            höheP1 = True
         Case HöhenOptionen.G2
            HöheP2 = True
         Case HöhenOptionen.G1_G2
            höheP1 = True
            HöheP2 = True
         Case HöhenOptionen.Keine
            höheP1 = False
            HöheP2 = False
      End Select


      Werte.X = (PA_2.Y - PA_1.Y + Steigung1_m * PA_1.X - Steigung2_n * PA_2.X) / (Steigung1_m - Steigung2_n)
      Werte.Y = PA_1.Y + Steigung1_m * (Werte.X - PA_1.X)

      If Lot And (Not a2 = 0) Then
         Dim hO As New Ortho()
         Dim HP As Polar = New Polar(Werte.Delta(PA_1))
         If (a2 < 0) Then HP.Richtung = HP.Richtung + Math.PI
         HP.Strecke = a2
         hO = New Ortho(HP, False)
         Werte.Y = Werte.Y + hO.Y
         Werte.X = Werte.X + hO.X
      End If

      ' Code4 set below does not survive Rechnen. Status is reset before the two final
      ' PktAbstecken calls, and only those calls decide the value it ends with.
      Status = StatusCodes.Normal
      Strecke(0) = PA1.Delta(Werte).StreckeOert
      Strecke(1) = PE1.Delta(Werte).StreckeOert
      Strecke(2) = PA2.Delta(Werte).StreckeOert
      Strecke(3) = PE2.Delta(Werte).StreckeOert
      If Lot = False Then
         Dim hln As Double
         ' A point counts as off the line when it is farther from either end than the line length
         ' plus the diagonal of length and offset. Example: StrG1 100 and a1 5 give 100 + 100.125
         ' = 200.125; with a1 0 the limit is 100.
         If (Not a1 = 0) Then
            hln = Math.Sqrt((StrG1 ^ 2) + (a1 ^ 2))
         Else
            hln = 0
         End If
         If (Strecke(0) > StrG1 + hln) Or (Strecke(1) > StrG1 + hln) Then Status = StatusCodes.Code4
         If (Not a2 = 0) Then
            hln = Math.Sqrt((StrG2 ^ 2) + (a2 ^ 2))
         Else
            hln = 0
         End If
         If (Strecke(2) > StrG2 + hln) Or (Strecke(3) > StrG2 + hln) Then Status = StatusCodes.Code4
      End If


      'Höhenberechnung
      If höheP1 Then
         Dim HO As New Ortho()
         Dim Strhoehe1 As Double = (PE1.Z - PA1.Z) / StrG1
         HO = PktAbstecken(PA1, PE1, Werte, False)
         hoP1 = PA1.Z + HO.X * Strhoehe1
      End If

      If HöheP2 Then
         Dim HO As New Ortho()
         Dim Strhoehe1 As Double = (PE2.Z - PA2.Z) / StrG2
         HO = PktAbstecken(PA2, PE2, Werte, False)
         hoP2 = PA2.Z + HO.X * Strhoehe1
      End If

      ' When both heights exist, the result is their mean rounded to NKStellenZ places.
      If höheP1 And HöheP2 Then
         Werte.Z = CGeo((hoP1 + hoP2) / 2.0, Rechenparameter.NKStellenZ)
      Else
         If höheP1 Then Werte.Z = hoP1
         If HöheP2 Then Werte.Z = hoP2
      End If

      ' Schnittpunktabstecken
      Status = StatusCodes.Normal
      ' Schnittpunktabstecken unterTabelle 1
      PktAbstecken(PA1, PE1, Werte, ParallelFall1)

      ' Schnittpunktabstecken unterTabelle 2
      PktAbstecken(PA2, PE2, Werte, ParallelFall2)


   End Sub
#End Region

#Region "private Sub"

   'Methode zum verschieben einer Geraden, damit sie sich nicht überschneidet
   '(Nur nötig, wenn nicht Lot gefällt werden soll)
   'Wenn Punkt ist ein Strahl abghängigkeit von der Seite a und PP (kein PP= 0, PP links =-1, PP rechts =1)
   Private Sub GerSNeuParallel(ByRef PA As Ortho, ByRef parallel As Double, benutzePunkt As Boolean, Gerade As Byte)
      ' With a helper point, its perpendicular offset from the line replaces a1 or a2 through the
      ' ByRef argument. That offset is Y after rotating into the line direction.
      Dim DeltaP As Ortho
      Dim Pres As Ortho
      Dim parallel1 As Double
      Dim Versatz As Ortho
      Dim PresP As Ortho
      Dim Strecke As New Polar
      Dim PolP As Polar
      Dim v As Double

      If Gerade = 1 Then
         parallel1 = parallel
         v = v1
         Strecke.Richtung = RichtungsWinkel1
         PresP = PP1
      Else
         parallel1 = Steigung2_n
         v = v2
         Strecke.Richtung = RichtungsWinkel2
         PresP = PP2
      End If

      If (benutzePunkt) Then

         If Gerade = 1 Then
            DeltaP = PA1.Delta(PresP)
            ParallelFall1 = True
         Else
            DeltaP = PA2.Delta(PresP)
            ParallelFall2 = True
         End If

         PolP = New Polar(DeltaP)
         PolP.Richtung -= Strecke.Richtung

         Pres = New Ortho(PolP, True)

         parallel = Pres.Y
      End If

      If Lot And (Gerade = 2) And (Not parallel = 0) Then Exit Sub
      If Not parallel = 0 Then
         parallel = parallel
         Strecke.Strecke = Math.Abs(parallel)
         ' Shifts the start point perpendicular to the line: positive values turn +90°, negative
         ' values −90°.
         Strecke.Richtung = Strecke.Richtung + Math.Sign(parallel) * (Math.PI / 2)
         Versatz = New Ortho(Strecke, False)
         PA.Y = PA.Y + Versatz.Y
         PA.X = PA.X + Versatz.X
         parallel = parallel
      End If
   End Sub

   'Methode Parallele bisher private Sub InterStre
   'Methode Parallele bisher private Sub AbsteckOrt 
   Private Function PktAbstecken(PA As Ortho, PE As Ortho, Pabst As Ortho, parallel As Boolean) As Ortho
      ' Returns Pabst in the frame of PA→PE, with X the station along the line and Y the offset.
      ' Sets SchnittpunktAußerhalb when X is below 0 or beyond the line length, unless parallel is
      ' set; it never resets Status. Example: line length 100 and station 120 set the status.
      Dim RW_GES As Polar
      Dim Pres As Ortho
      Dim Strecke As Ortho
      Dim Str As Double

      RW_GES = New Polar()
      Pres = PA.Delta(PE)
      Str = Pres.Richtung
      Strecke = PA.Delta(Pabst)
      RW_GES.Richtung = Strecke.Richtung - Str
      RW_GES.Strecke = Strecke.StreckeOert

      'Versatz auf Gerade
      Strecke = New Ortho(RW_GES, True)

      If Not parallel Then
         If Not (Pres.StreckeOert = 0) Then
            If (Strecke.X < 0) Or (Strecke.X > Pres.StreckeOert) Then Status = StatusCodes.SchnittpunktAußerhalb
         End If
      End If

      Return Strecke
   End Function
#End Region
End Class
End Namespace
