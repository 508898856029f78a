' Intersects a straight line, or a parallel to it, with a circle. Rechnen validates the inputs and
' builds the offset line, from a1 or through PP when that is set. It then drops the perpendicular
' from the centre PM onto that line and lays half the chord both ways from its foot to give PS1
' and PS2, with PS1 the one nearer PA. Status, Tau and IstBerührpunkt describe the result, and
' ermittle_nächsten_Schnittpunkt must run after Rechnen to pick the point nearer PE.
Imports NorbeTia.Formeln.Formeln

Namespace Formeln
#Region " Kreis-Geradenschnitt "

Public NotInheritable Class KreisGeradenschnitt
	' Achtung! Die besondere Bedeutung der Parameter bei dieser Berechnung ist zu beachten:
	'  die Berechnung liefert zunächst zwei Schnittpunkte zurück.
	' Der dem Endpunkt der Geraden näherliegende Schnittpunkt ist der wahre Schnittpunkt.

	Public PA As Ortho			   'input: Anfangspunkt der Geraden
	Public PE As Ortho			   'input: Endpunkt der Geraden
	Public PM As Ortho			   'input: Kreismittelpunkt
	Public Par As Double			 'input: Abstand zwischenAnfangspunkt und Kreisschnittpunkt
	Public Radius As Double		 'input: Kreisradius
	Public Tau As Double			 'output: Winkel Mittelpunkt-Schpkt
	''' <summary>
	''' Typed by the nested enum below, which hides Formeln.StatusCodes inside this class.
	''' </summary>
	Public Status As StatusCodes	 'output: Berechnungswert
	' Lösungshilfen
	Public a1 As Double
	Public R1 As Double
	Public PP As Ortho			   'input optional: abzustekender Punkt
	Public PS1 As Ortho
	Public PS2 As Ortho
	Public IstBerührpunkt As Boolean

	Public Enum StatusCodes As Byte
		OK
		NurEinSchnittpkt
		SchleifenderSchnitt
		BerechnungTrotzfehler
		KeinSchnittpunkt
		RadiusKleinerNull
		AnfEndpktGleich
		' Names 004 uses for the same states; ZweideutigeStandpunkte is never given here.
		NurTangente = NurEinSchnittpkt
		Ergebnis2Schnittpunkte = OK
		KreisUndGeradeSindParallel = KeinSchnittpunkt
		ZweideutigeStandpunkte = 7
	End Enum

	Public Sub Init()
		'Start der Rechnung
		Rechnen()
	End Sub

	''' <summary>
	''' On a non-positive radius or identical end points it only sets Status and returns, leaving
	''' PS1 and PS2 as fresh default points.
	''' </summary>
	Public Sub Rechnen()
		Dim AbsteckPkt As Boolean
		Dim dtanAlpha As Double
		Dim dAlpha As Double
		Dim dAlphaLot As Double
		Dim drDeltaX1 As Double
		Dim drDeltaX2 As Double
		Dim dY As Double
		Dim Hilf As Double
		Dim Hilfspkt As Ortho
		Dim Hilfspkt1 As Ortho
		Dim Kreisradius As Double
		Dim RadiusTest As Double
		Dim Verhältnis As Double
		Dim Sehnenhälfte As Double

		Kreisradius = Radius
		Hilf = Par

		PS1 = New Ortho
		PS2 = New Ortho

		IstBerührpunkt = False

		Hilfspkt = New Ortho
		Hilfspkt1 = New Ortho

		If PP Is Nothing Then
			AbsteckPkt = False
		Else
			AbsteckPkt = True
		End If

		'vorbereitungen
		Hilf = a1
		' Kontrolle über Plausibilität der Eingaben
		Status = StatusCodes.OK
		If Kreisradius <= 0 Then
			Status = StatusCodes.RadiusKleinerNull
		End If

		If (PA.Y = PE.Y AndAlso PA.X = PE.X) Then
			Status = StatusCodes.AnfEndpktGleich
		End If
		If Status <> StatusCodes.OK Then Exit Sub

		' A vertical line gets slope ±1e6, signed by its Y difference, and perpendicular slope 0,
		' so no later division hits zero.
		If ((PE.X - PA.X) = 0) Then
			Dim TestPunkt As Ortho = PA.Delta(PE)
			If TestPunkt.X = 0 Then TestPunkt.X = 0.0000000001
			dtanAlpha = TestPunkt.Y / TestPunkt.X
			dtanAlpha = Math.Sign(PE.Y - PA.Y) * 1000000
			dAlpha = 0
		Else
			dY = PE.Y - PA.Y
			' Equal Y gets a tiny slope so that the perpendicular slope -1/slope stays finite.
			If dY = 0 Then
				dtanAlpha = 0.00000000001
			Else
				dtanAlpha = (PE.Y - PA.Y) / (PE.X - PA.X)
			End If
			dAlpha = -1 / dtanAlpha
		End If
		dAlphaLot = Math.Atan(dtanAlpha)
		If (PE.X - PA.X) < 0 Then
			dAlphaLot += Math.PI
		End If

		Hilf *= Rechenparameter.QStr : Kreisradius *= Rechenparameter.QStr

		' Berechnung des Hilfspunktes (Schnittpunkt Kreis/Gerade)
		If Hilf < 0 Then
			dAlphaLot -= (Math.PI / 2)
		Else
			dAlphaLot += (Math.PI / 2)
		End If
		' Without PP the line is shifted sideways by |offset|, to the side given by the offset's
		' sign; with PP it passes through PP.
		If AbsteckPkt = False Then
			Hilfspkt.Y = PA.Y + Math.Abs(Hilf) * Math.Sin(dAlphaLot)
			Hilfspkt.X = PA.X + Math.Abs(Hilf) * Math.Cos(dAlphaLot)
		Else
			Hilf = PktAbstecken(PA, PE, PP)
			Hilfspkt = PP
		End If

		dAlphaLot = Math.Atan(dtanAlpha) + Math.PI
		' Berechnung Schnittpunkt Lotgrade/Gerade --> PR
		Hilfspkt1.X = (PM.Y - Hilfspkt.Y + dtanAlpha * Hilfspkt.X - dAlpha * PM.X) / (dtanAlpha - dAlpha)
		Hilfspkt1.Y = Hilfspkt.Y + (dtanAlpha * (Hilfspkt1.X - Hilfspkt.X))
		RadiusTest = Hilfspkt1.Delta(PM).StreckeKoo

		' Above 1 the centre lies farther away than the radius, so the line misses the circle.
		Verhältnis = RadiusTest / Kreisradius
		If Verhältnis > 1 Then
			Status = StatusCodes.KeinSchnittpunkt
			Exit Sub
		End If
		Sehnenhälfte = Math.Sqrt(Kreisradius * Kreisradius - RadiusTest * RadiusTest)

		If Verhältnis = 1 Then
			Tau = 0
		Else
			' This equals arccos of the ratio; for example, radius 5 and distance 3 give ratio
			' 0.6, Tau ≈ 0.927 rad and half chord 4.
			Tau = Math.Atan(-Verhältnis / Math.Sqrt(-Verhältnis * Verhältnis + 1)) + 2 * Math.Atan(1)
		End If

		''''Berechnung Hilfspunkt PS1
		'''' - Berechnung Schnittpunkt Kreis/Lotgerade
		Status = StatusCodes.OK
		' sin Tau is half chord over radius; below the thresholds the cut is graded as grazing,
		' but both points are still computed.
		If Math.Sin(Tau) < Math.Sin(0.15707963267948966) Then
			Status = StatusCodes.SchleifenderSchnitt
			If Math.Sin(Tau) < Math.Sin(0.039269908169872414) Then
				Status = StatusCodes.BerechnungTrotzfehler
			End If
		End If
		PS1.Y = Hilfspkt1.Y + Sehnenhälfte * Math.Sin(dAlphaLot)
		PS1.X = Hilfspkt1.X + Sehnenhälfte * Math.Cos(dAlphaLot)
		' An exact touch makes PS1 and PS2 one shared object and overrides any grazing status.
		If Verhältnis = 1 Then
			PS2 = PS1
			Status = StatusCodes.NurEinSchnittpkt
		Else
			PS2.Y = Hilfspkt1.Y - Sehnenhälfte * Math.Sin(dAlphaLot)
			PS2.X = Hilfspkt1.X - Sehnenhälfte * Math.Cos(dAlphaLot)
			' Kontrolle, ob die errechneten Schnittpunkt monoton in Richtung PA-->PE, falls nicht -> Vertauschung
			Dim Delta_PA1 As Ortho = PA.Delta(PS1)
			Dim Delta_PA2 As Ortho = PA.Delta(PS2)
			drDeltaX1 = Delta_PA1.StreckeKoo
			drDeltaX2 = Delta_PA2.StreckeKoo
			Dim Vertauschen As Boolean = False
			If drDeltaX2 < drDeltaX1 Then Vertauschen = True
			If Vertauschen Then
				Hilfspkt = PS1
				PS1 = PS2
				PS2 = Hilfspkt
			End If
		End If

		' Within 0.01 coordinate units of tangency both points collapse to their midpoint as one
		' object, and Status is kept.
		If Math.Abs(RadiusTest - Kreisradius) < 0.01 Then
			PS1.Y = (PS1.Y + PS2.Y) / 2
			PS1.X = (PS1.X + PS2.X) / 2
			PS2 = PS1
			IstBerührpunkt = True
		End If
	End Sub

	''' <summary>
	''' Signed perpendicular distance of Pabst from the line PA→PE in local units; its sign gives
	''' the side.
	''' </summary>
	Private Shared Function PktAbstecken(ByVal PA As Ortho, ByVal PE As Ortho, ByVal Pabst As Ortho) As Double
		Dim DeltaNeu As Ortho = PA.Delta(PE)
		Dim DeltaAbst As Ortho = PA.Delta(Pabst)

		Dim Alpha As Double = DeltaNeu.Richtung
		Dim Beta As Double = DeltaAbst.Richtung
		Dim Strecke As Double = DeltaAbst.StreckeOert

		Return (Math.Sin((Beta - Alpha)) * Strecke)
	End Function


	''' <summary>
	''' A tie returns PS2; Nothing comes back while PE or a result point is unset.
	''' </summary>
	Public Function ermittle_nächsten_Schnittpunkt() As Ortho
		If PE IsNot Nothing AndAlso PS1 IsNot Nothing AndAlso PS2 IsNot Nothing Then
			Dim Strecke_PeZuPS1 As Double = Math.Sqrt((PE.X - PS1.X) ^ 2 + (PE.Y - PS1.Y) ^ 2) / Rechenparameter.QStr
			Dim Strecke_PeZuPS2 As Double = Math.Sqrt((PE.X - PS2.X) ^ 2 + (PE.Y - PS2.Y) ^ 2) / Rechenparameter.QStr
			If Strecke_PeZuPS1 < Strecke_PeZuPS2 Then
				Return PS1
			Else
				Return PS2
			End If
		Else
			Return Nothing
		End If
	End Function
End Class

#End Region
End Namespace
