' Distance, direction and zenith angle of a measurement, built from an Ortho or set directly;
' Ortho's constructor converts it back.
Imports System.Math

Public NotInheritable Class Polar

	Public Property Strecke() As Double
	Public Property Richtung() As Double
	Public Property Zenit() As Double

	Public Sub New(ByVal Ortho As Ortho)
		Strecke = Ortho.StreckeOert
		Richtung = Ortho.Richtung
	End Sub

	Public Sub New()
		' nichts
	End Sub

	''' <summary>
	''' Angles are shown in gon.
	''' </summary>
	Public Overrides Function ToString() As String
		Return "S: " & Strecke & " R: " & (Richtung * Helfer.cRohGon) & " Z: " & (Zenit * Helfer.cRohGon)
	End Function

	Public Sub StrOertlich()
		Strecke *= Rechenparameter.QStr
	End Sub


	''' <summary>
	''' With Zenit 0 this returns the full Strecke; Ortho's constructor reads it only when Zenit is
	''' non-zero.
	''' </summary>
	Public ReadOnly Property Deltah() As Double
		Get
			Return Strecke * Cos(Zenit)
		End Get
	End Property

	Public ReadOnly Property StreckeHor() As Double
		Get
			Return (Strecke * Abs(Sin(Zenit)))
		End Get
	End Property
End Class
