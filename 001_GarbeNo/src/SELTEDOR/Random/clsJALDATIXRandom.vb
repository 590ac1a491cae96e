' Turns raw integers from modJALDATIXRandomNumbers into bounded integers, uniform doubles,
' booleans and Cauchy deviates, and fills vectors, arrays and matrices with them. Each draw scales
' or reduces NextNumber against the bounds, and the Fill methods call NextInt or NextDouble once
' per element in index order. CauchyDev reuses the uniform draw on (-pi/2, pi/2) and maps it
' through the tangent.
Option Strict On
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime

Namespace SELTEDOR.Random
''' <summary>
''' The seed is passed to modJALDATIXRandomNumbers rather than kept per instance, so seeding any
''' instance restarts the sequence every instance draws from.
''' </summary>
Public Class clsJALDATIXRandom
    Public Const RAND_MAX As Integer = &H7FFFFFFF
    Private m_Seed As Integer
    Public Sub New(ByVal s As Integer)
        MyBase.New()
        m_Seed = s
        Call modJALDATIXRandomNumbers.Seed(s)
    End Sub
    Public Sub New()
        MyBase.New()
        ' The seed is seconds since midnight rounded by CInt, so instances created within the same
        ' second restart the same sequence.
        m_Seed = CInt(Now.TimeOfDay.TotalSeconds)
        Call modJALDATIXRandomNumbers.Seed(m_Seed)
    End Sub
    Public Sub Dispose()

    End Sub
    Public Sub Seed(ByVal s As Integer)
        Call modJALDATIXRandomNumbers.Seed(s)
    End Sub
    Public Overridable Function NextInt(Optional ByVal lowerBound As Integer = 0, Optional ByVal upperBound As Integer = 100) As Integer
        ' Reduces the raw draw modulo the range width, so a non-negative draw gives a result in
        ' [lowerBound, upperBound); bounds 0 and 100 with draw 12345 give 45. Equal bounds make
        ' Mod divide by zero and throw.
        NextInt = lowerBound + (modJALDATIXRandomNumbers.NextNumber Mod (upperBound - lowerBound))
    End Function
    Public Overridable Function NextDouble(Optional ByVal lowerBound As Double = 0.0#, Optional ByVal upperBound As Double = 1.0#) As Double
        ' Scales draw times width by RAND_MAX, so draws from 0 to RAND_MAX map linearly onto
        ' [lowerBound, upperBound], both ends included.
        NextDouble = lowerBound + (modJALDATIXRandomNumbers.NextNumber * (upperBound - lowerBound)) / &H7FFFFFFF
    End Function
    Public Overridable Function NextBool() As Boolean
        ' The 2L literal makes the doubling a Long, so it cannot overflow Integer; draws up to
        ' half of RAND_MAX give False.
        If (2L * modJALDATIXRandomNumbers.NextNumber) <= RAND_MAX Then
            NextBool = False
        Else
            NextBool = True
        End If
    End Function
    Public Function NextDoubleCauchy(Optional ByVal mu As Double = 0.0#, Optional ByVal sigma As Double = 1.0#) As Double
        Dim a As Double
        ' Get uniform random on ( -Pi / 2,  Pi / 2 ).
        a = NextDouble(-1.5707963267948966, 1.5707963267948966)
        ' The tangent of a uniform angle on (-pi/2, pi/2) is a standard Cauchy variate; sigma
        ' scales it and mu shifts it.
        NextDoubleCauchy = mu + sigma * Tan(a)
    End Function
    Public Sub FillIntVector(ByVal v As clsJALDATIXVector, Optional ByVal lowerBound As Integer = 0, Optional ByVal upperBound As Integer = 100)
        Dim i As Integer
        Dim n As Integer
        n = v.Length
        For i = 0 To n - 1
            v(i) = NextInt(lowerBound, upperBound)
        Next
    End Sub
    Public Sub FillDblVector(ByVal v As clsJALDATIXVector, Optional ByVal lowerBound As Double = 0.0#, Optional ByVal upperBound As Double = 1.0#)
        Dim i As Integer
        Dim n As Integer
        n = v.Length
        For i = 0 To n - 1
            v(i) = NextDouble(lowerBound, upperBound)
        Next
    End Sub
    ''' <summary>
    ''' Fills only the first length entries; a length beyond the array's size throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Sub FillIntArray(ByVal arr() As Integer, ByVal length As Integer, Optional ByVal lowerBound As Integer = 0, Optional ByVal upperBound As Integer = 100)
        For i As Integer = 0 To length - 1
            arr(i) = NextInt(lowerBound, upperBound)
        Next
    End Sub
    Public Sub FillDblArray(ByVal arr() As Double, ByVal length As Integer, Optional ByVal lowerBound As Double = 0.0#, Optional ByVal upperBound As Double = 1.0#)
        For i As Integer = 0 To length - 1
            arr(i) = NextDouble(lowerBound, upperBound)
        Next
    End Sub
    Public Sub FillIntMatrix(ByVal mat As clsJALDATIXMatrix, Optional ByVal lowerBound As Integer = 0, Optional ByVal upperBound As Integer = 100)
        For i As Integer = 0 To mat.Rows - 1
            For j As Integer = 0 To mat.Cols - 1
                mat(i)(j) = NextInt(lowerBound, upperBound)
            Next
        Next
    End Sub
    Public Sub FillDblMatrix(ByVal mat As clsJALDATIXMatrix, Optional ByVal lowerBound As Double = 0.0#, Optional ByVal upperBound As Double = 1.0#)
        For i As Integer = 0 To mat.Rows - 1
            For j As Integer = 0 To mat.Cols - 1
                mat(i)(j) = NextDouble(lowerBound, upperBound)
            Next
        Next
    End Sub
End Class
''' <summary>
''' NextDouble here hides the base method instead of overriding it. Calls through a clsJALDATIXRandom
''' reference, including FillDblVector and the other Fill methods, still return uniform values.
''' </summary>
Public Class CauchyDev
    Inherits clsJALDATIXRandom
    Public Sub New(ByVal seed As Integer)
        MyBase.New(seed)
    End Sub
    ''' <summary>
    ''' Here mu and sigma are location and scale, not range bounds; the mapping is the same as in
    ''' NextDoubleCauchy.
    ''' </summary>
    Public Overloads Function NextDouble(Optional ByVal mu As Double = 0.0#, Optional ByVal sigma As Double = 1.0#) As Double
        Dim a As Double
        ' Get uniform random on ( -Pi / 2,  Pi / 2 ).
        a = MyBase.NextDouble(-1.5707963267948966, 1.5707963267948966)
        NextDouble = mu + sigma * Tan(a)
    End Function
End Class
End Namespace
