' Shared angle constants plus helpers for rounding and for bringing angles into one turn.
Imports System
Imports System.Math

Public NotInheritable Class Helfer

	Public Shared s_Alkis As String

	Public Structure PointF
		Dim X, Y As Double
	End Structure

	Public Const ZweiPI As Double = Math.PI * 2
	Public Const PIHalbe As Double = Math.PI / 2
	Public Const cRohGon As Double = 200 / Math.PI

	''' <summary>
	''' Rounds through Decimal to Stellen places, to even at midpoints; NaN is returned as is
	''' because CDec cannot take it.
	''' </summary>
	Public Shared Function CGeo(ByVal Zahl As Double, ByVal Stellen As Integer) As Double
		If Double.IsNaN(Zahl) Then
			' Liefert komischerweise einen Fehler bei der Konvertierung
			Return Zahl
		Else
			Dim d As Decimal = CDec(Zahl)
			Return CDbl(Decimal.Round(d, Stellen))
		End If
	End Function

	''' <summary>
	''' Adds or subtracts full turns until the angle lies in [0, 2π); for example, -π/2 becomes
	''' 3π/2.
	''' </summary>
	Public Shared Function WinkelOk(ByVal winkel As Double) As Double
		Do While (winkel < 0)
			winkel += Helfer.ZweiPI
		Loop
		Do While (winkel >= Helfer.ZweiPI)
			winkel -= Helfer.ZweiPI
		Loop
		Return winkel
	End Function

End Class
