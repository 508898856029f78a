' Point or coordinate difference with X, Y and Z, where X pairs with the cosine and Y with the
' sine of a direction. Delta and Richtung turn two points into a difference vector and its
' direction. StreckeOert and StreckeKoo give its horizontal length in local or coordinate scale
' through Rechenparameter.QStr, and the Polar constructor goes the other way.
Imports System.Math

<Serializable()> _
Public Class Ortho

	Public Property Z() As Double
	Public Property X() As Double
	Public Property Y() As Double

	<DebuggerStepThrough()> _
	Public Sub New()
		' nothing -- just to allow initialization using WITH
	End Sub

	Public Sub New(ByVal Ortho As Ortho)
		Y = Ortho.Y
		X = Ortho.X
		Z = Ortho.Z
	End Sub

	''' <summary>
	''' A non-zero Zenit reduces the slope distance to horizontal and sets Z to the height
	''' difference; Oertlich False scales the length by QStr.
	''' </summary>
	Public Sub New(ByVal Polar As Polar, ByVal Oertlich As Boolean)

		Dim Strecke As Double
		If Polar.Zenit = 0 Then
			Strecke = Abs(Polar.Strecke)
		Else
			Strecke = Abs(Polar.Strecke * Sin(Polar.Zenit))
		End If

		If Oertlich = False Then Strecke *= Rechenparameter.QStr

		Y = Strecke * Sin(Polar.Richtung)
		X = Strecke * Cos(Polar.Richtung)
		If Polar.Zenit <> 0 Then Z = Polar.Deltah
	End Sub

	Public Function Klonen() As Ortho
		Dim Rueckgabe As New Ortho
		Rueckgabe.Y = Me.Y
		Rueckgabe.X = Me.X
		Rueckgabe.Z = Me.Z
		Return Rueckgabe
	End Function

	''' <summary>
	''' Default property: p(q) returns the midpoint of p and q as a new point.
	''' </summary>
	Default Public ReadOnly Property Mittel(ByVal Punkt As Ortho) As Ortho
		Get
			Mittel = New Ortho
			With Punkt
				Mittel.Y = (Me.Y + .Y) / 2
				Mittel.X = (Me.X + .X) / 2
				Mittel.Z = (Me.Z + .Z) / 2
			End With
		End Get
	End Property

	''' <summary>
	''' Difference from Me to Punkt, that is, Punkt minus Me.
	''' </summary>
	Public ReadOnly Property Delta(ByVal Punkt As Ortho) As Ortho
		Get
			Delta = New Ortho
			With Punkt
				Delta.Y = .Y - Me.Y
				Delta.X = .X - Me.X
				Delta.Z = .Z - Me.Z
			End With
		End Get
	End Property


	''' <summary>
	''' Horizontal length of the vector divided by QStr; StreckeKoo multiplies it back.
	''' </summary>
	Public ReadOnly Property StreckeOert() As Double
		' liefert die unreduzierte Strecke zwischen zwei Punkten stets als positiver Wert
		Get
			Dim Ergebnis As Double
			If Me.Y <> 0 AndAlso Me.X <> 0 Then
				Ergebnis = -1
				On Error Resume Next
				Ergebnis = Math.Sqrt(Me.Y * Me.Y + Me.X * Me.X)
			ElseIf Me.Y = 0 AndAlso Me.X = 0 Then
				Ergebnis = 0
			ElseIf Me.Y = 0 Then
				Ergebnis = Abs(Me.X)
			ElseIf Me.X = 0 Then
				Ergebnis = Abs(Me.Y)
			End If
			StreckeOert = Ergebnis / Rechenparameter.QStr
		End Get
	End Property


	Public Sub New(ByVal Y As Double, ByVal X As Double, ByVal Z As Double)
		Me.Y = Y
		Me.X = X
		Me.Z = Z
	End Sub

	''<summary> return Strecke in Coordinatensystem </summary>
	Public ReadOnly Property StreckeKoo() As Double
		Get
			Return Me.StreckeOert * Rechenparameter.QStr
		End Get
	End Property

	''' <summary>
	''' Direction measured from the X axis toward Y, in [0, 2π): X=0, Y=-1 gives 3π/2, and X=1, Y=-1
	''' gives -π/4, wrapped to 7π/4.
	''' </summary>
	Public ReadOnly Property Richtung() As Double
		Get
			Dim Ergebnis As Double
			If Me.X = 0 Then
				Ergebnis = Helfer.PIHalbe
				If Me.Y < 0 Then Ergebnis += Math.PI
			Else
				Ergebnis = Atan(Me.Y / Me.X)
			End If
			If Me.X < 0 Then Ergebnis += Math.PI
			Return Helfer.WinkelOk(Ergebnis)
		End Get
	End Property
End Class
