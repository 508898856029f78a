' Computes intermediate points on a circular arc, and the area of a ring of corners whose edges
' may be straight lines or arcs. For arcs, Init checks the radius against the distances from the
' start and end points to the centre, and derives the arc angle, the turning direction and the
' angular step. Berechnen then places the points from the fields that Init filled, so Init must
' run first. For areas, FlächeRechnen drops empty corners, rounds the coordinates and finds the
' centroid with FlSchwerP. It then replaces radii between 0 and 0.02 with three-point circles and
' sums trapezoid terms relative to the centroid through FlTeil and FlbRad. Finally it applies sign
' handling, the reduction in FlbRed and rounding.
Imports System.Windows.Forms
Imports NorbeTia.Basis

Namespace Formeln
	''' <summary>
	''' Holds the arc BA to BE around centre BM together with its inputs and results; Init fills the
	''' private direction, step and radius fields that Berechnen reads.
	''' </summary>
	Public NotInheritable Class ZwischenPunktberechnung
		Public BA, BE, BM As Ortho
		''' <summary>
		''' RadiusGerechnetBA and RadiusgerechnetBE are the distances from BA and BE to BM, and
		''' RadiusGerechnet is their mean; RadiusDifferenz keeps the last difference that was
		''' compared against the 0.03 tolerance.
		''' </summary>
		Public Radius As Double, RadiusGerechnet As Double = Double.NaN, RadiusDifferenz, RadiusGerechnetBA, RadiusgerechnetBE As Double
		''' <summary>
		''' m_RiWiba is the direction from BM to BA, m_Ridelta is the unsigned angular step between
		''' neighbouring points, and m_Radius is the working radius, which Init multiplies by
		''' Rechenparameter.QStr.
		''' </summary>
		Private m_RiWiba, m_Ridelta, m_Radius As Double
		Private m_LinksDrehung As Boolean = False
		Public Status As StatusCodes
		Public Art As Arten
		Public Typ As Typen
		Public Zwischenpunkte() As Ortho
		Public Zwischenpunktanzahl As Integer
		Public Bogenlänge, Pfeilhöhe As Double
		Public ZwischenPunktAnzahlEingabe As Integer
		''' <summary>
		''' When False, Init keeps clockwise turning whichever side of the chord BM lies on.
		''' </summary>
		Public Linksdrehung_zulassen As Boolean = True
		Enum Arten As Byte
			BA_BE_BM
			BA_BP_BE
			BA_BE_Radius_P1
			BA_BE_Radius_P2
			BA_BE
			Bogen = BA_BE_BM ' 004's name
		End Enum
		Enum StatusCodes As Byte
			Normal
			RadiusTolleranzÜberschritten
			RadiusTolleranzÜberschrittenRechnenJa
		End Enum
		''' <summary>
		''' Typ chooses how Init finds the step between points; each alias shares its value with a
		''' main member, so Select Case treats them alike.
		''' </summary>
		Enum Typen As Byte
			Bogenlänge
			Pfeilhöhe
			AnzahlBogenpunkte
			' 004's names: a count of points, or the entered length
			Kreisbogenberechnung = AnzahlBogenpunkte
			Kreisbogen = AnzahlBogenpunkte
			auf_Kreisbogen = AnzahlBogenpunkte
			Sehnenberechnung = Bogenlänge
		End Enum
		Public Property Linksdrehung() As Boolean
			Get
				Return m_LinksDrehung
			End Get
			Set(ByVal Value As Boolean)
				m_LinksDrehung = Value
			End Set
		End Property
		''' <summary>
		''' Places Zwischenpunktanzahl points around BM, the i-th at direction m_RiWiba plus i
		''' steps, with the sign set by the turning direction; example: m_RiWiba 0 and step 0.5236
		''' give directions 0.5236 and 1.0472 for two clockwise points, so BA itself is not
		''' repeated.
		''' </summary>
		Public Sub Berechnen()
			ReDim Zwischenpunkte(Zwischenpunktanzahl)
			Dim drehfaktor As Integer
			If m_LinksDrehung Then
				drehfaktor = -1
			Else
				drehfaktor = 1
			End If
			For i As Integer = 1 To Zwischenpunktanzahl
				Dim pol As Polar = New Polar
				pol.Strecke = m_Radius
				pol.Richtung = Helfer.WinkelOk(m_RiWiba + m_Ridelta * i * drehfaktor)
				Dim ort As Ortho = New Ortho(pol, True)
				ort.Y += BM.Y : ort.X += BM.X
				Zwischenpunkte(i - 1) = ort
			Next
		End Sub
		''' <summary>
		''' Returns the signed perpendicular offset of Pabst from the line PA to PE, found as the
		''' sine of the angle between the two directions times the distance PA to Pabst; the sign
		''' tells the side, and zero means the point lies on the line.
		''' </summary>
		Private Shared Function PktAbstecken(ByVal PA As Ortho, ByVal PE As Ortho, ByVal Pabst As Ortho) As Double
			Dim deltaBA As Ortho = PA.Delta(PE)
			Dim RiBA As Double = deltaBA.Richtung
			Dim deltaAP As Ortho = PA.Delta(Pabst)
			Dim RiAP As Double = deltaAP.Richtung
			Dim Absteckung As Double = deltaAP.StreckeOert
			Dim Abstand As Double = Math.Sin(RiAP - RiBA) * Absteckung
			Return Abstand
		End Function
		''' <summary>
		''' Validates the radius, derives the arc angle and turning direction, and sets
		''' Zwischenpunktanzahl, m_Ridelta, Bogenlänge and Pfeilhöhe; it exits early, leaving those
		''' as they were, on a tolerance failure, coincident BA and BE, a negative radius or
		''' unusable Typ inputs.
		''' </summary>
		Public Sub Init()
			m_Radius = Radius
			RadiusGerechnetBA = BA.Delta(BM).StreckeOert
			RadiusgerechnetBE = BE.Delta(BM).StreckeOert
			RadiusGerechnet = (RadiusGerechnetBA + RadiusgerechnetBE) / 2
			' A radius of zero means it is taken from the points: BA and BE must be within 0.03 of
			' the same distance from BM, otherwise Status is set and nothing further is computed.
			If m_Radius = 0 Then
				RadiusDifferenz = RadiusGerechnetBA - RadiusgerechnetBE
				If Math.Abs(RadiusDifferenz) > 0.03 Then
					Status = StatusCodes.RadiusTolleranzÜberschritten
					Exit Sub
				End If
				m_Radius = RadiusGerechnet
			Else
				' An entered radius is checked against both distances, but a mismatch only sets
				' Status; the calculation continues with the entered radius.
				RadiusDifferenz = m_Radius - RadiusGerechnetBA
				If Math.Abs(RadiusDifferenz) > 0.03 Then
					Status = StatusCodes.RadiusTolleranzÜberschrittenRechnenJa
				Else
					RadiusDifferenz = m_Radius - RadiusgerechnetBE
					If Math.Abs(RadiusDifferenz) > 0.03 Then
						Status = StatusCodes.RadiusTolleranzÜberschrittenRechnenJa
					End If
				End If
				'bei Radius immer Berechnung durchführen
			End If
			If m_Radius < 0 Then Exit Sub
			If BA.Y = BE.Y AndAlso BA.X = BE.X Then Exit Sub
			Dim RiBaBM As Double = BM.Delta(BA).Richtung
			Dim deltaBeBa As Ortho = BA.Delta(BE)
			' The offset of BM from chord BA to BE and half the chord give the arc angle as twice
			' the arctangent of their ratio; example: chord 10 and offset 5 give 2·atan(1), a
			' quarter circle. A zero offset gives the largest result, a half circle.
			Dim Abstand As Double = PktAbstecken(BA, BE, BM)
			Dim LdirektBeBa As Double = deltaBeBa.StreckeKoo
			Dim Bogen2Hälfte As Double = LdirektBeBa / 2
			Dim Bogenwinkel As Double = Math.Atan(Bogen2Hälfte / (Math.Abs(Abstand))) * 2
			'dreht sich der Bogen im Uhrzeigersinn?
			m_RiWiba = RiBaBM
			m_LinksDrehung = False
			' A positive offset keeps clockwise turning; a zero or negative offset turns the other
			' way, so Berechnen steps with a negative sign.
			If Linksdrehung_zulassen Then
				If Abstand > 0 Then
					m_LinksDrehung = False
				Else
					m_LinksDrehung = True
				End If
			End If
			' All lengths from here on are in units scaled by Rechenparameter.QStr, and the
			' results at the end are divided back.
			m_Radius *= Rechenparameter.QStr
			Dim Bogenlänge_Gesamt As Double = m_Radius * Math.Abs(Bogenwinkel)
			Select Case Typ
				' For a given count, the entered Zwischenpunktanzahl is kept and the arc is split
				' into that many plus one equal steps.
				Case Typen.AnzahlBogenpunkte
				Case Typen.Pfeilhöhe
					' Turns the sagitta into the central angle of a chord with that sagitta and
					' counts how many fit; example: R 100 and sagitta 0.5 give a = 99.5, b ≈ 9.99
					' and about 0.2 rad, so a 1.5708 rad arc holds 7 points, later spread as 8
					' steps of 0.196 rad.
					If Pfeilhöhe = 0 Then Exit Sub
					Dim PfeilhöheVar As Double = Pfeilhöhe
					PfeilhöheVar *= Rechenparameter.QStr
					Dim R As Double = m_Radius
					Dim a As Double = R - PfeilhöheVar
					Dim b As Double = Math.Sqrt((R * R) - (a * a))
					Dim Bogenwinkel_TP As Double = Math.Atan(b / a) * 2
					Zwischenpunktanzahl = Math.Floor(Bogenwinkel / Bogenwinkel_TP)
				Case Typen.Bogenlänge
					Dim length As Double
					' A length that exceeds the whole arc or is not positive is rejected; the
					' count found here is replaced just below.
					length = Math.Abs(Bogenlänge) * Rechenparameter.QStr
					If length > Bogenlänge_Gesamt Then Exit Sub
					If length <= 0 Then Exit Sub
					Zwischenpunktanzahl = Math.Floor(Bogenlänge_Gesamt / length)
				Case Else
					Exit Sub
			End Select
			' For a length, the step is that arc length divided by the radius and the count is the
			' rounded quotient; example: R 100, a quarter circle and length 20 give step 0.2 and
			' CInt(7.85) = 8.
			If Typ = Typen.Bogenlänge Then
				m_Ridelta = Math.Abs(Bogenlänge) * Rechenparameter.QStr / m_Radius
				Zwischenpunktanzahl = CInt(Bogenwinkel / m_Ridelta)
			Else
				m_Ridelta = Bogenwinkel / (Zwischenpunktanzahl + 1)
			End If
			' A positive entered count can only lower the count derived from the length.
			If Typ = Typen.Bogenlänge AndAlso ZwischenPunktAnzahlEingabe > 0 Then
				If ZwischenPunktAnzahlEingabe < Zwischenpunktanzahl Then
					Zwischenpunktanzahl = ZwischenPunktAnzahlEingabe
				End If
			End If
			' Drops the last point when it would fall on or past BE; in the length example 8 × 0.2
			' = 1.6 exceeds 1.5708, leaving 7 points.
			If Zwischenpunktanzahl * m_Ridelta >= Bogenwinkel Then
				Zwischenpunktanzahl -= 1
			End If
			If Typ <> Typen.Pfeilhöhe Then
				' Reports the sagitta of one step's chord, R(1 − cos(step/2)) written as
				' 2R·sin²(step/4); with an entered sagitta this step is skipped and the input is
				' kept.
				Pfeilhöhe = 2 * m_Radius * Math.Sin(m_Ridelta / 4) * Math.Sin(m_Ridelta / 4)
			End If
			Bogenlänge = m_Radius * m_Ridelta
			' Both results are divided by Rechenparameter.QStr and passed through Helfer.CGeo with
			' the NKStreckeA digit count.
			Pfeilhöhe = Helfer.CGeo(Pfeilhöhe / Rechenparameter.QStr, Rechenparameter.NKStreckeA)
			Bogenlänge = Helfer.CGeo(Bogenlänge / Rechenparameter.QStr, Rechenparameter.NKStreckeA)

		End Sub
	End Class
	''' <summary>
	''' One ring corner; a nonzero Radius makes the edge from this corner to the next an arc, and
	''' its sign chooses the side of the centre.
	''' </summary>
	Public Class EckpunktFLFormeln
		Public AM, EM, Radius As Double
		Public Punkt As Ortho
		Public Objektart As String = ""
	End Class
	''' <summary>
	''' Computes a ring's area from Eckpunkte in order, with the last corner joining back to the
	''' first; FlächeRechnen sets Fläche, FlächeQm, AnteilRad, AnteilGK, Statuscode and
	''' LinksDrehung.
	''' </summary>
	Public Class Flächenberechnung
		Private _LinksDrehung As Boolean = False, _RadiusVorhanden As Boolean = False
		Public Eckpunkte() As EckpunktFLFormeln
		Public Fläche As Double
		Private FLächeAusKoo, m_BogenSegmentFlaeche As Double
		Public FlächeQm, Bogenanteil As Double
		Public Fehlerindex As Integer
		Public AnteilRad, AnteilGK As Double
		Public Statuscode As StatusCodes
		Public Shared s_FLBFehlerMeldung As String
		Public Bundesland As String
		Public RPFModus As Boolean = False
		Public Abbildung As String
		Public Property LinksDrehung() As Boolean
			Get
				Return _LinksDrehung
			End Get
			Set(ByVal Value As Boolean)
				_LinksDrehung = Value
			End Set
		End Property
		Public Property RadiusVorhanden() As Boolean
			Get
				Return _RadiusVorhanden
			End Get
			Set(ByVal Value As Boolean)
				_RadiusVorhanden = Value
			End Set
		End Property
		''' <summary>
		''' Allocates AnzahlEckpunkte empty slots, which the caller fills before calling
		''' FlächeRechnen.
		''' </summary>
		Public Sub New(ByVal AnzahlEckpunkte As Integer)
			ReDim Eckpunkte(AnzahlEckpunkte - 1)
		End Sub
		Private m_mrwflaeche As Double
		''' <summary>
		''' Holds the mean value that only the RPF/UTM branch of FlbRed reads; set it before
		''' FlächeRechnen.
		''' </summary>
		Public WriteOnly Property MRWFlaeche() As Double
			Set(ByVal Value As Double)
				m_mrwflaeche = Value
			End Set
		End Property
		''' <summary>
		''' Punkt is a reference, since it is tested with IsNothing, so the caller's point objects
		''' are changed in place to NKStellenKooFlächen digits.
		''' </summary>
		Private Sub FlKooRu()
			For i As Integer = 0 To Eckpunkte.Length - 1
				With Eckpunkte(i)
					.Punkt.Y = Helfer.CGeo(.Punkt.Y, Rechenparameter.NKStellenKooFlächen)
					.Punkt.X = Helfer.CGeo(.Punkt.X, Rechenparameter.NKStellenKooFlächen)
				End With
			Next
		End Sub
		''' <summary>
		''' Replaces any radius strictly between 0 and 0.02 with the radius of the circle through
		''' this corner and the next two, storing it on both this corner and the next so the arc
		''' spans two edges; the result is a distance and never negative.
		''' </summary>
		Private Sub FlbKr3P(ByVal AnzZ As Integer)
			Dim P1 As Ortho = New Ortho
			Dim P2 As Ortho = New Ortho
			Dim P3 As Ortho = New Ortho
			For I As Integer = 0 To AnzZ
				If Eckpunkte(I).Radius > 0 And Eckpunkte(I).Radius < 0.02 Then
					Dim n1 As Integer = I + 1
					Dim n2 As Integer = I + 2
					If n2 > AnzZ Then
						' Past the end the ring continues with its first corners; a last entry that
						' repeats corner 0 is skipped.
						n1 = 0 : n2 = 1
						If Eckpunkte(AnzZ).Punkt.Y <> Eckpunkte(0).Punkt.Y OrElse Eckpunkte(AnzZ).Punkt.X <> Eckpunkte(0).Punkt.X Then
							n1 = I + 1 : n2 = 0
						End If
					End If
					P1.Y = Eckpunkte(I).Punkt.Y
					P1.X = Eckpunkte(I).Punkt.X
					P2.Y = Eckpunkte(n1).Punkt.Y
					P2.X = Eckpunkte(n1).Punkt.X
					P3.Y = Eckpunkte(n2).Punkt.Y
					P3.X = Eckpunkte(n2).Punkt.X
					Dim s_GSB_FlbRadius As Double = RadiusAus3Punkten(P1, P2, P3)
					Eckpunkte(I).Radius = s_GSB_FlbRadius
					Eckpunkte(n1).Radius = s_GSB_FlbRadius
				End If
			Next
		End Sub
		Private Function FlbRed(ByVal AnzZ As Integer, ByRef Fläche As Double, ByRef AnteilGK As Double) As Boolean
			Dim FlA, FlF0 As Double
			Dim FB As Boolean = False
			If Bundesland = "RPF" AndAlso Abbildung = "UTM" Then
				FlF0 = 0

				Dim sm0 As Double = 0.9992001600000001
				Dim Y As Double = 500 - m_mrwflaeche
				'Radius auf 6381,8 erhöht (statt 6379,72016278 Berechneter Rw)
				Dim RW As Double = 6381.8
				FlF0 = Fläche / sm0 * (1 - sm0 - ((Y ^ 2) / (RW ^ 2)))
				AnteilGK = FlF0
				Fläche += AnteilGK
				Return True
			End If
			FlA = Fläche
			AnteilGK = Fläche - (Fläche * Rechenparameter.Qflaeche)
			Fläche += AnteilGK
			Return True
		End Function
		''' <summary>
		''' Finds the centre where the perpendicular bisectors of P1 to P2 and P2 to P3 cross, and
		''' returns its distance from P2.
		''' </summary>
		Private Function RadiusAus3Punkten(ByVal P1 As Ortho, ByVal P2 As Ortho, ByVal P3 As Ortho) As Double
			Dim PktKrF0, PktKrF2 As Ortho
			Dim PktKrF1 As Ortho = New Ortho
			Dim P12 As Ortho
			Dim P23 As Ortho = New Ortho
			Dim PktKr As Ortho = New Ortho

			PktKrF1.Y = (P1.Y + P2.Y) / 2
			PktKrF1.X = (P1.X + P2.X) / 2
			P23.Y = (P2.Y + P3.Y) / 2
			P23.X = (P2.X + P3.X) / 2

			P12 = P1.Delta(P2)
			PktKrF0 = P2.Delta(P3)
			PktKrF2 = PktKrF1.Delta(P23)

			' KrStrecke is how far the centre lies from the midpoint of P2 to P3 along that
			' chord's perpendicular: the offset between the two midpoints, projected onto P1 to
			' P2, divided by the sine of the angle between the chords.
			Dim KrStrecke As Double = PktKrF2.StreckeOert * Math.Cos(PktKrF2.Richtung - P12.Richtung) / Math.Sin(PktKrF0.Richtung - P12.Richtung)

			'Kreismittelpunkt berechnen
			PktKr.Y = P23.Y + KrStrecke * Math.Sin(PktKrF0.Richtung + Math.PI / 2)
			PktKr.X = P23.X + KrStrecke * Math.Cos(PktKrF0.Richtung + Math.PI / 2)

			'Radius berechnen
			Return PktKr.Delta(P2).StreckeOert
		End Function
		''' <summary>
		''' Every exit before the end leaves Fläche at 0.
		''' </summary>
		Public Sub FlächeRechnen()
			Dim FlbRadius, Nachkomma As Double
			Dim FlPktKr As Ortho = New Ortho
			Dim nf As Integer
			Nachkomma = 0 : Fläche = 0 : AnteilRad = 0 : AnteilGK = 0 : m_BogenSegmentFlaeche = 0
			_LinksDrehung = False : _RadiusVorhanden = False
			Dim AnzZ As Integer = Eckpunkte.Length - 1

			Dim liste_eckpunkte As New List(Of EckpunktFLFormeln)
			Dim indizeintern As Integer = -1
			Dim letzterindizeintern As Integer = -1
			Dim letzteobjektart As String = ""
			Dim anzahl_objektarten_wiederholung As Integer = 0
			' Entries without a point are dropped and Eckpunkte is replaced by the shorter array,
			' so Fehlerindex refers to the filtered ring.
			For k As Integer = 0 To AnzZ
				If Not IsNothing(Eckpunkte(k).Punkt) Then
					indizeintern += 1
					liste_eckpunkte.Add(Eckpunkte(k))
				End If
			Next

			' When the last corner starts an arc, a copy of the first corner without radius is
			' appended so the arc has an end point.
			If liste_eckpunkte.Count >= 3 Then
				If liste_eckpunkte(liste_eckpunkte.Count - 1).Radius <> 0 Then
					Dim schlusspunkt As New EckpunktFLFormeln
					schlusspunkt.Punkt = liste_eckpunkte(0).Punkt
					liste_eckpunkte.Add(schlusspunkt)
				End If
			End If
			Eckpunkte = liste_eckpunkte.ToArray
			AnzZ = Eckpunkte.Length - 1
			If AnzZ < 2 Then
				Exit Sub
			End If

			FlKooRu()

			' YMinus and YPlus start as the Y values of the corners before and after corner 0,
			' which gives corner 0's term.
			Dim YMinus As Double = Eckpunkte(AnzZ).Punkt.Y
			Dim YPlus As Double = Eckpunkte(1).Punkt.Y
			Dim SchwerP As Ortho = FlSchwerP(AnzZ)

			If IsNothing(SchwerP) Then Exit Sub
			FlbKr3P(AnzZ)

			Dim i As Integer = -1

			Do
				i += 1
				If i = 0 Then
					nf = AnzZ
				Else
					nf = i - 1
				End If
				Dim nb As Integer
				If i = AnzZ Then
					nb = 0
				Else
					nb = i + 1
				End If
				' A corner with a radius starts an arc to the next corner; the chord must be
				' nonzero and at most twice the radius, otherwise Statuscode is set and the area
				' is 0.
				If Eckpunkte(i).Radius <> 0 Then
					Dim Distanz As Double
					Dim PKT1 As Ortho = New Ortho
					Dim PKT2 As Ortho = New Ortho
					_RadiusVorhanden = True
					PKT1.Y = Eckpunkte(i).Punkt.Y
					PKT1.X = Eckpunkte(i).Punkt.X
					PKT2.Y = Eckpunkte(nb).Punkt.Y
					PKT2.X = Eckpunkte(nb).Punkt.X
					If PKT1.Y = PKT2.Y AndAlso PKT1.X = PKT2.X Then
						Statuscode = StatusCodes.RadiusNichtOk
						Fläche = 0
						Exit Sub
					End If
					Dim Delta As Ortho = PKT1.Delta(PKT2)
					Distanz = Delta.StreckeOert / 2
					Distanz = Delta.StreckeKoo / 2
					FlbRadius = Eckpunkte(i).Radius
					If Distanz > Math.Abs(FlbRadius) Then
						Fläche = 0
						Fehlerindex = i
						Statuscode = StatusCodes.RadiusNichtOk
						Exit Sub
					End If

					' FlbRad adds the chord terms to Fläche directly and returns the segment area
					' beyond them; through YMinus it passes back the Y of the last inner arc
					' point, which the next corner needs as its predecessor.
					Bogenanteil = FlbRad(SchwerP, Fläche, FlbRadius, i, nb, YMinus, YPlus)
					AnteilRad += Bogenanteil
				Else
					' Straight edge: the term uses X_i·(Y_next − Y_prev), and this corner then
					' becomes the predecessor.
					Fläche += FlTeil(SchwerP, Eckpunkte(i).Punkt.X, YPlus, YMinus)
					YMinus = Eckpunkte(i).Punkt.Y

				End If
				'yPlus
				'es werden Radien mit berücksichtigt
				If i = AnzZ - 1 Then
					YPlus = Eckpunkte(0).Punkt.Y
				ElseIf i + 2 > AnzZ Then
					YPlus = 0
				Else
					YPlus = Eckpunkte(i + 2).Punkt.Y
				End If
			Loop Until i >= AnzZ

			' The sum is negative for a ring running counterclockwise when drawn with Y to the
			' right and X up; with Helfer.s_Alkis "1" both sums are flipped, otherwise they stay
			' negative and Statuscode marks the ring.
			If Fläche < 0 Then
				_LinksDrehung = True
				If Helfer.s_Alkis = "1" Then
					Fläche *= -1
					AnteilRad *= -1
				Else
					Statuscode = StatusCodes.Linksläufig
				End If
			End If
			' The trapezoid sum is twice the polygon area, so it is halved before the arc segments
			' are added.
			Fläche = Fläche / 2 + AnteilRad
			FLächeAusKoo = Fläche
			If Rechenparameter.FlächenUeberMRW Then
				If FlbRed(AnzZ, Fläche, AnteilGK) Then
					Statuscode = StatusCodes.Ok
				Else
					Statuscode = StatusCodes.ReduktionNichtMöglich
				End If
			End If
			' Fläche goes through Helfer.CGeo with 3 digits; FlächeQm uses 1 digit for negative
			' areas and 0 otherwise, while below 0.5 TH keeps 1 digit and HE keeps 2.
			Fläche = Helfer.CGeo(Fläche, 3)
			If Fläche < 0 Then
				FlächeQm = Helfer.CGeo(Fläche, 1)
			Else
				FlächeQm = Helfer.CGeo(Fläche, 0)
				If Rechenparameter.Land = "TH" Then
					If Fläche < 0.5 Then FlächeQm = Helfer.CGeo(Fläche, 1) Else FlächeQm = Helfer.CGeo(Fläche, 0)
				End If
				If Rechenparameter.Land = "HE" Then
					If Fläche < 0.5 Then FlächeQm = Helfer.CGeo(Fläche, 2)
				End If
			End If
		End Sub
		''' <summary>
		''' Replaces the arc from corner Nba to Nbe with equal chords whose sagitta is about 0.01 in
		''' scaled units, adds each chord's term to Fläche, and returns the area between the chords
		''' and the arc, signed like Drad.
		''' </summary>
		Private Function FlbRad(ByVal Schwerp As Ortho, ByRef Fläche As Double, ByVal Drad As Double, ByVal Nba As Integer _
		  , ByVal Nbe As Integer, ByRef Yminus As Double, ByRef Xminus As Double) As Double
			Dim BogenStrecke, BsegFlG As Double
			Dim AnteilGrundfläche, BogenSegmentWinkel, SegmentFlaeche As Double
			Dim SL0 As Double
			Dim Xplus As Double
			Dim Yplus As Double
			Dim Xakt As Double
			Dim Yakt As Double
			Dim BSeg As Integer


			Dim ba, be As Ortho
			ba = New Ortho : be = New Ortho
			ba.Y = Eckpunkte(Nba).Punkt.Y : ba.X = Eckpunkte(Nba).Punkt.X
			be.Y = Eckpunkte(Nbe).Punkt.Y : be.X = Eckpunkte(Nbe).Punkt.X


			'Der Idee des Flächen-berchnung nach Zipplies (Vermessungen und Informationen S.48/49) folgend,  wird der Mittelpunkte kreis in den Ursprung des Koordinatesystems gelegt.
			'Übertragen auf die Rechnerei heißt das: Der *erste* Punkt der Linie auf die Ortho zwischen Kreismittelpunkt und Schwerpunkt liegen soll, wird wie gewohnt gerechnet
			'Der zweite Punkt muss 180° versetzt auf dem Kreis liegen. Nur so funktioniert die einfache Trigonometrie (sehr schön).
			Dim dabe As Ortho = ba.Delta(be)
			Dim Halbsehnenlänge As Double = dabe.StreckeKoo
			'Radius immer positiv
			Dim Radius As Double = Math.Abs(Drad) * Rechenparameter.QStr
			'zwischenverfahren
			Dim alpha As Double = 2 * Math.Atan(Math.Sqrt((Radius ^ 2 - (Halbsehnenlänge - Radius) ^ 2) / ((Radius + Halbsehnenlänge) ^ 2 - Radius ^ 2)))
			alpha = dabe.Richtung + alpha * Math.Sign(Drad)
			Dim nullpunkt_y As Double = ba.Y + Radius * Math.Sin(alpha)
			Dim nullpunkt_x As Double = ba.X + Radius * Math.Cos(alpha)
			'Der 180° Punkt läuft gegen den Uhrzeigersinn
			Dim beta As Double = alpha + Math.PI
			If beta > 2 * Math.PI Then
				beta -= 2 * Math.PI
			End If
			If Radius = Halbsehnenlänge / 2 Then
				SL0 = Math.PI
			Else
				' SL0 is the arc's central angle; when the radius equals half the chord, the arc
				' is a half circle.
				SL0 = Math.Atan((Halbsehnenlänge / 2) / Math.Sqrt(Radius ^ 2 - (Halbsehnenlänge / 2) ^ 2)) * 2
			End If
			Dim Delta As Double = 1 / 100
			Dim anzsegmente As Integer
			Dim betapunkt As Double
			' Picks the segment angle whose sagitta is Delta, dividing Delta by ten while the arc
			' is too short for one segment; example: R 10 gives 0.0894 rad, so a 1.0472 rad arc
			' gets CInt(11.7) = 12 segments.
			Do
				BogenSegmentWinkel = Math.Atan(Math.Sqrt(Radius ^ 2 - (Radius - Delta) ^ 2) / (Radius - Delta)) * 2
				anzsegmente = CInt(SL0 / BogenSegmentWinkel)
				If anzsegmente = Int32.MinValue Then Return 0
				If anzsegmente = 0 Then
					Delta /= 10
				End If
			Loop Until anzsegmente > 0

			BogenSegmentWinkel = SL0 / anzsegmente
			SegmentFlaeche = (Math.Sin(BogenSegmentWinkel / 2) * Radius) * 2
			AnteilGrundfläche = (Radius - Math.Cos(BogenSegmentWinkel / 2) * Radius)

			'Einfach davon ausgehen, dass der Kreis gegen den Uhrzeigersinn läuft, bei Drad als vorzeichen geht das in der Winkelberechnung auf.
			Xakt = ba.X : Yakt = ba.Y
			betapunkt = beta
			BogenSegmentWinkel *= Math.Sign(Drad)
			' Each step adds the term for the current point, using the next arc point and the
			' previous Y; the term for the final point, at be, is left to the caller's next
			' corner.
			For BSeg = 1 To anzsegmente
				betapunkt += BogenSegmentWinkel
				Yplus = nullpunkt_y + Math.Sin(betapunkt) * Radius
				Xplus = nullpunkt_x + Math.Cos(betapunkt) * Radius
				Fläche += FlTeil(Schwerp, Xakt, Yplus, Yminus)
				Yminus = Yakt : Xakt = Xplus : Yakt = Yplus
			Next


			' BogenStrecke is one segment's arc length, so BsegFlG = R²θ − R² sin θ, twice one
			' circular segment's area.
			BogenStrecke = Radius * 2 * Math.PI / (2 * Math.PI / Math.Abs(BogenSegmentWinkel))
			BsegFlG = BogenStrecke * Radius - SegmentFlaeche * (Radius - AnteilGrundfläche)
			FlbRad += BsegFlG / 2 * anzsegmente * Math.Sign(Drad)
			Return FlbRad
		End Function
		''' <summary>
		''' One term of the trapezoid sum: the corner's X times the difference of the next and
		''' previous Y, all relative to the centroid.
		''' </summary>
		Private Function FlTeil(ByVal Schwerp As Ortho, ByVal Xakt As Double, ByVal Yplus As Double _
		  , ByVal Yminus As Double) As Double
			Dim Dx As Double
			Dim Dyp As Double
			Dx = Xakt - Schwerp.X
			Dyp = Yplus - Schwerp.Y
			Dim Dym As Double = Yminus - Schwerp.Y
			FlTeil = Dx * (Dyp - Dym)
		End Function
		''' <summary>
		''' Returns the area-weighted centroid with coordinates relative to corner 0; the closing
		''' edge back to corner 0 adds nothing there, so summing up to AnZpunkte covers the whole
		''' ring. Two corners give their midpoint, and a missing point gives Nothing.
		''' </summary>
		Public Function FlSchwerP(ByVal AnZpunkte As Integer) As Ortho
			If AnZpunkte <= 0 Then Exit Function
			If Eckpunkte Is Nothing Then Exit Function
			Dim SP As Ortho = New Ortho
			Dim A, F As Double
			Dim D As Ortho = New Ortho
			F = 0 : A = 0
			Dim I As Integer
			Dim Xm As Double = 0
			Dim Xp As Double = 0
			Dim Yp As Double
			Dim SPx As Double = 0
			Dim SPy As Double = 0
			If Eckpunkte(0) Is Nothing OrElse Eckpunkte(0).Punkt Is Nothing Then Exit Function
			If AnZpunkte = 2 Then
				If Eckpunkte(1) Is Nothing OrElse Eckpunkte(1).Punkt Is Nothing Then Exit Function
				SP.Y = (Eckpunkte(0).Punkt.Y + Eckpunkte(1).Punkt.Y) / 2
				SP.X = (Eckpunkte(0).Punkt.X + Eckpunkte(1).Punkt.X) / 2
				Return SP
			End If
			D.Y = Eckpunkte(0).Punkt.Y : D.X = Eckpunkte(0).Punkt.X
			For I = 0 To AnZpunkte - 1
				If Eckpunkte(I) Is Nothing OrElse Eckpunkte(I).Punkt Is Nothing OrElse Eckpunkte(I + 1) Is Nothing OrElse Eckpunkte(I + 1).Punkt Is Nothing Then Return Nothing
				Xm = D.X - Eckpunkte(I).Punkt.X : Xp = D.X - Eckpunkte(I + 1).Punkt.X
				SPx = D.Y - Eckpunkte(I).Punkt.Y : SPy = D.Y - Eckpunkte(I + 1).Punkt.Y
				F += Xm * SPy - Xp * SPx
			Next
			A = F / 2
			F = 0
			Dim SX As Double = 0
			Dim SY As Double = 0
			Yp = 0
			For I = 0 To AnZpunkte - 1
				Xm = D.X - Eckpunkte(I).Punkt.X
				Xp = D.X - Eckpunkte(I + 1).Punkt.X
				SPx = D.Y - Eckpunkte(I).Punkt.Y : SPy = D.Y - Eckpunkte(I + 1).Punkt.Y
				F += (Xm + Xp) * (Xm * SPy - Xp * SPx)
				SY += (SPx + SPy) * (Xm * SPy - Xp * SPx)
			Next
			SY = 1 / (6 * A) * SY
			F = 1 / (6 * A) * F
			SP.Y = D.Y - SY
			SP.X = D.X - F
			Return SP
		End Function
		''' <summary>
		''' Averages the corners 0 to AnZpunkte − 2 that have a point; an exception inside the loop
		''' shows a message and the loop continues.
		''' </summary>
		Public Function FlMittlerRW(ByVal AnZpunkte As Integer) As Ortho
			Dim Ortho As Ortho = New Ortho
			Dim anzahlekr As Integer = 0
			Dim summeyrw As Double
			Dim summexrw As Double
			For r As Integer = 0 To AnZpunkte - 2
				Try
					If Not IsNothing(Eckpunkte(r).Punkt) Then
						summeyrw += Eckpunkte(r).Punkt.Y
						summexrw += Eckpunkte(r).Punkt.X
						anzahlekr += 1
					End If
				Catch ex As Exception
					Call Funktionen.Messagebox_mit_Standardbuttons_anzeigen("Flurstücksumring nicht ok", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information, MessageBoxDefaultButton.Button3)
				End Try

			Next
			Ortho.Y = summeyrw / anzahlekr
			Ortho.X = summexrw / anzahlekr
			Return Ortho
		End Function
	End Class
End Namespace
