' Represents a complex number by a modulus r and a phase arg in radians, both public and mutable.
' Multiplication, division and integer powers work directly in polar form: they multiply or divide
' moduli and add, subtract or scale phases, so their result phase is never reduced. Addition and
' subtraction convert both operands to Cartesian form, combine them, and convert back with Sqrt
' and Atan2, which puts their phase in [-pi, pi]. Each operator returns a new instance, while
' CopyFrom and ArgToPrincipleValue change the object in place.
Imports System
Imports System.Math

Namespace SELTEDOR
    'Class represent Complex number in Polar Coordinate System
    Public Class clsJALDATIXComplexNumberP
        ''' <summary>
        ''' Nothing keeps r non-negative: a negative real in CopyFrom or a negative scalar factor
        ''' stores a negative modulus.
        ''' </summary>
        Public r As Double
        Public arg As Double

        Public Sub New()
            r = 0.0
            arg = 0.0
        End Sub

        Public Sub New(ByVal modulus As Double, ByVal phase As Double)
            r = modulus
            arg = phase
        End Sub

        ''' <summary>
        ''' Copies both fields, so later changes to rhs do not reach this object.
        ''' </summary>
        Public Sub New(ByVal rhs As clsJALDATIXComplexNumberP)
            r = rhs.r
            arg = rhs.arg
        End Sub

        ''' <summary>
        ''' Overwrites arg with its value in (lowerbound, lowerbound + 2pi], by default (-pi, pi],
        ''' and returns it. Example with the default: 3pi/2 becomes -pi/2, and -pi becomes pi.
        ''' </summary>
        Public Function ArgToPrincipleValue(Optional ByVal lowerbound As Double = -PI) As Double
            Dim reduceArg As Double

            ' Floor rounds toward minus infinity, so lower phases also land in
            ' [lowerbound + pi, lowerbound + 3pi); with the default, -pi/2 gives 3pi/2.
            reduceArg = arg - (Floor((arg - (lowerbound + PI)) / (2 * PI)) * 2 * PI)
            ' Phases above lowerbound + 2pi are shifted down one turn; with the default, -pi/2
            ' reaches here as 3pi/2 and leaves as -pi/2.
            If (reduceArg > lowerbound + 2 * PI) Then
                arg = (-2 * PI) + reduceArg
            Else
                arg = reduceArg
            End If

            Return (arg)
        End Function

        ''' <summary>
        ''' Overwrites this instance instead of allocating a new one, so callers can reuse one
        ''' object in a loop.
        ''' </summary>
        Public Sub CopyFrom(ByVal rhs As clsJALDATIXComplexNumberP)
            r = rhs.r
            arg = rhs.arg
        End Sub

        Public Sub CopyFrom(ByVal vreal As Double)
            r = vreal
            arg = 0
        End Sub

        Public Shared Operator +(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
            Dim vImaginary, vReal As Double

            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)

            ' Example: (1, 0) + (1, pi/2) gives vReal = 1 and vImaginary = 1, so the result is
            ' modulus Sqrt(2) with phase pi/4.
            vReal = ImpliedObject.r * Cos(ImpliedObject.arg) + rhs.r * Cos(rhs.arg)
            vImaginary = ImpliedObject.r * Sin(ImpliedObject.arg) + rhs.r * Sin(rhs.arg)

            result.r = Sqrt((vReal * vReal) + (vImaginary * vImaginary))
            ' Atan2(0, 0) is 0, so a zero sum comes back as (0, 0).
            result.arg = Atan2(vImaginary, vReal)

            Return (result)
        End Operator

        Public Shared Operator -(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
            Dim vImaginary, vReal As Double

            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)

            vReal = ImpliedObject.r * Cos(ImpliedObject.arg) - rhs.r * Cos(rhs.arg)
            vImaginary = ImpliedObject.r * Sin(ImpliedObject.arg) - rhs.r * Sin(rhs.arg)

            result.r = Sqrt((vReal * vReal) + (vImaginary * vImaginary))
            result.arg = Atan2(vImaginary, vReal)

            Return (result)
        End Operator

        ''' <summary>
        ''' Example: (2, 3pi/4) * (3, 3pi/4) gives (6, 3pi/2); ArgToPrincipleValue turns that phase
        ''' into -pi/2.
        ''' </summary>
        Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)
            result.r = ImpliedObject.r * rhs.r
            result.arg = ImpliedObject.arg + rhs.arg

            Return (result)
        End Operator

        Public Shared Operator /(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal rhs As clsJALDATIXComplexNumberP) As clsJALDATIXComplexNumberP
            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)
            ' A zero divisor modulus yields Infinity or NaN through floating-point division rather
            ' than an exception.
            result.r = ImpliedObject.r / rhs.r
            result.arg = ImpliedObject.arg - rhs.arg

            Return (result)
        End Operator

        Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal scalar As Double) As clsJALDATIXComplexNumberP
            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)
            result.r = ImpliedObject.r * scalar
            result.arg = ImpliedObject.arg

            Return (result)
        End Operator

        Public Shared Operator /(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal scalar As Double) As clsJALDATIXComplexNumberP
            Dim result As New clsJALDATIXComplexNumberP(0.0, 0.0)
            result.r = ImpliedObject.r / scalar
            result.arg = ImpliedObject.arg

            Return (result)
        End Operator

        ''' <summary>
        ''' For exp = 0 the result stays (1, 0) whatever the base. A negative exp inverts the
        ''' modulus, so (2, pi/3) ^ -2 gives (0.25, -2pi/3).
        ''' </summary>
        Public Shared Operator ^(ByVal ImpliedObject As clsJALDATIXComplexNumberP, ByVal exp As Integer) As clsJALDATIXComplexNumberP
            Dim result As New clsJALDATIXComplexNumberP(1, 0) 'default argument phase is zero

            If (exp > 0) Then
                result.r = Math.Pow(ImpliedObject.r, exp)
                result.arg = exp * ImpliedObject.arg
            ElseIf (exp < 0) Then
                result.r = 1 / Math.Pow(ImpliedObject.r, -exp)
                result.arg = exp * ImpliedObject.arg
            End If

            Return (result)
        End Operator

        ''' <summary>
        ''' Has no body; the class holds only two doubles.
        ''' </summary>
        Public Sub Dispose()
        End Sub

    End Class
End Namespace
