Option Strict Off
Option Explicit On

Partial Public Class ModelWork

	Public Property RinchiMode As Integer = 0

	Dim ActiveLineBld1() As Hairetsu.Line
	Dim ActiveLineBld2() As Hairetsu.Line

	Dim MinDstLineBld1 As Hairetsu.Line
	Dim MinDstLineBld2 As Hairetsu.Line

	Dim MinDstLineBld1b As Hairetsu.Line
	Dim MinDstLineBld2b As Hairetsu.Line

	''' <summary>
	''' Atan(1) is pi/4, so multiplying by 4 gives pi, about 3.14159.
	''' </summary>
	Dim PI As Double = Math.Atan(1) * 4

End Class
