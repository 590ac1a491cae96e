' Represents a complex number in polar form: modulus r and phase arg in radians, with arithmetic
' operators. Addition and subtraction go through Cartesian coordinates and come back via Sqrt and
' Atan2, so their phase lies in (-pi, pi]. Multiplication, division and powers work on r and arg
' directly and leave arg unwrapped. ArgToPrincipleValue folds such an arg back into one turn. Each
' operator returns a new instance and leaves its operands unchanged.
Namespace SELTEDOR

	Public Class clsJALDATIXComplexNumberP
#Region " Class Variables"
		Public r As Double
		Public arg As Double
#End Region
		Public Sub New()
			r = 0.0
			arg = 0.0
		End Sub
		Public Sub New(ByVal modulus As Double, ByVal phase As Double)
			r = modulus
			arg = phase
		End Sub
		Public Sub New(ByVal rhs As clsJALDATIXComplexNumberP)
			'copy constructor
			r = rhs.r
			arg = rhs.arg
		End Sub

		''' <summary>
		''' Changes arg in place and also returns it. The result lies in (lowerbound, lowerbound +
		''' 2pi], by default (-pi, pi]: -pi becomes pi, and 4 becomes 4 - 2pi, about -2.28.
		''' </summary>
		Public Function ArgToPrincipleValue(Optional ByVal lowerbound As Double = -System.Math.PI) As Double
			'will convert the arg value to 2pi principal value, randing -pi...pi
			Dim principalValue As Double = 0.0
			' Subtracting whole turns puts the value in [lowerbound + pi, lowerbound + 3pi); with
			' the default bound, arg 7 becomes 7 - 2pi, about 0.72, which then passes the next
			' check unchanged.
			principalValue = arg - System.Math.Floor((arg - (lowerbound + System.Math.PI)) / (2 * System.Math.PI)) * 2 * System.Math.PI
			' Values in the upper half of that window drop by one turn, which makes the lower end
			' open and the upper end closed.
			If principalValue > lowerbound + 2 * System.Math.PI Then
				arg = -2 * System.Math.PI + principalValue
			Else
				arg = principalValue
			End If

			ArgToPrincipleValue = arg
		End Function

		Public Sub CopyFrom(ByVal rhs As clsJALDATIXComplexNumberP)
			r = rhs.r
			arg = rhs.arg
		End Sub
		''' <summary>
		''' A negative vreal stays a negative r with arg 0; + and - still place it correctly because
		''' they work through Cos and Sin.
		''' </summary>
		Public Sub CopyFrom(ByVal vreal As Double)
			r = vreal
			arg = 0
		End Sub

#Region "+, -, /, *, ^ operators"
		Public Shared Operator +(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
			Dim sumX As Double
			Dim sumY As Double
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			' Example: (1, 0) + (1, pi/2) gives x = 1 and y = 1, so r is about 1.414 and arg about
			' 0.785.
			sumX = ImpliedObject.r * System.Math.Cos(ImpliedObject.arg) + rhs.r * System.Math.Cos(rhs.arg)
			sumY = ImpliedObject.r * System.Math.Sin(ImpliedObject.arg) + rhs.r * System.Math.Sin(rhs.arg)

			z.r = System.Math.Sqrt(sumX * sumX + sumY * sumY)
			z.arg = System.Math.Atan2(sumY, sumX)

			Return z
		End Operator

		Public Shared Operator -(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
			Dim sumX As Double
			Dim sumY As Double
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			sumX = ImpliedObject.r * System.Math.Cos(ImpliedObject.arg) - rhs.r * System.Math.Cos(rhs.arg)
			sumY = ImpliedObject.r * System.Math.Sin(ImpliedObject.arg) - rhs.r * System.Math.Sin(rhs.arg)

			z.r = System.Math.Sqrt(sumX * sumX + sumY * sumY)
			z.arg = System.Math.Atan2(sumY, sumX)

			Return z
		End Operator

		Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			z.r = ImpliedObject.r * rhs.r
			' Phases add without wrapping, so two args of 3 give 6; call ArgToPrincipleValue when
			' a value within one turn is needed.
			z.arg = ImpliedObject.arg + rhs.arg

			Return z
		End Operator

		Public Shared Operator /(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			z.r = ImpliedObject.r / rhs.r
			z.arg = ImpliedObject.arg - rhs.arg

			Return z
		End Operator
		''' <summary>
		''' Only the modulus is scaled, so a negative scalar yields a negative r rather than a phase
		''' shift of pi.
		''' </summary>
		Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal scalar As Double) As clsJALDATIXComplexNumberP
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			z.r = ImpliedObject.r * scalar
			z.arg = ImpliedObject.arg

			Return z
		End Operator

		Public Shared Operator /(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal scalar As Double) As clsJALDATIXComplexNumberP
			Dim z As New clsJALDATIXComplexNumberP(0.0, 0.0)

			z.r = ImpliedObject.r / scalar
			z.arg = ImpliedObject.arg

			Return z
		End Operator


		Public Shared Operator ^(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal exp As Integer) As clsJALDATIXComplexNumberP
			' Starting from (1, 0) makes an exponent of 0 return 1; a negative exponent inverts
			' the modulus, so (2, 0.5) ^ -2 gives r 0.25 and arg -1.0.
			Dim z As New clsJALDATIXComplexNumberP(1.0, 0.0)

			If exp > 0 Then
				z.r = System.Math.Pow(ImpliedObject.r, exp)
				z.arg = exp * ImpliedObject.arg
			ElseIf exp < 0 Then
				z.r = 1.0 / System.Math.Pow(ImpliedObject.r, -exp)
				z.arg = exp * ImpliedObject.arg
			End If

			Return z
		End Operator


#End Region

		Public Sub Dispose()

		End Sub

	End Class

End Namespace 'GarbeNo.SELTEDOR
