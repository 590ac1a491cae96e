' Computes Savitzky-Golay smoothing weights by a least-squares polynomial fit over the offsets -nl
' to nr, and applies them to a vector with clamped ends. The order-based ApplySavitzkyGolay builds
' the weights with GetSavitzkyGolayCoefficients and then calls the coefficient overload. Each
' routine returns 0 on success and a nonzero code on rejected input, and it writes no output in
' that case.
Option Strict On
Option Explicit On
Namespace SELTEDOR.SignalAnalysis
Public Class clsJALDATIXSavitzkyGolay
    Public Sub New()
        MyBase.New()
    End Sub
    Public Shared Function GetSavitzkyGolayCoefficients(ByVal c As clsJALDATIXVector, ByVal nl As Integer, ByVal nr As Integer, Optional ByVal order As Integer = 2) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim invAtA As clsJALDATIXMatrix
        Dim atA As clsJALDATIXMatrix
        ' The window must hold at least order + 1 points, since nl + nr + 1 points are needed to
        ' fit a polynomial of that order.
        If (nl < 0 Or nr < 0 Or nl + nr < order) Then
            GetSavitzkyGolayCoefficients = 1
            Exit Function
        End If
        If (c.Length <> nl + nr + 1) Then
            GetSavitzkyGolayCoefficients = 1
            Exit Function
        End If
        ' construct aTa matrix in normal equation ( See Numerical Recipes Section 14.8
        atA = New clsJALDATIXMatrix(order + 1, order + 1, 0.0#)

        For i = 0 To order
            For j = 0 To order
                For k = -nl To nr
                    ' Sums k^(i+j) over the window; 0^0 evaluates to 1, so the k = 0 term counts.
                    ' For nl = nr = 1 and order 1 this gives [[3, 0], [0, 2]].
                    atA(i)(j) += (k ^ (i + j))
                Next
            Next
        Next
        c.Assign(0.0#)
        invAtA = atA.OpXor(-1)

        For n As Integer = -nl To nr
            For m As Integer = 0 To order
                ' Each weight is row 0 of invAtA dotted with (1, n, n^2, ...), the fitted
                ' polynomial's value at offset 0. In the example, row 0 is [1/3, 0], so all three
                ' weights are 1/3, a moving average.
                c.Item(n + nl) += (invAtA.Item(0)(m) * (n ^ m))
            Next
        Next
        GetSavitzkyGolayCoefficients = 0
    End Function
    Public Shared Function ApplySavitzkyGolay(ByVal f As clsJALDATIXVector, ByVal g As clsJALDATIXVector, ByVal nl As Integer, ByVal nr As Integer, ByVal order As Integer) As Integer
        Dim result As Integer
        Dim c As New clsJALDATIXVector(nl + nr + 1, 0.0#)

        result = GetSavitzkyGolayCoefficients(c, nl, nr, order)

        If (result <> 0) Then
            ApplySavitzkyGolay = 1
            Return (ApplySavitzkyGolay)
        End If
        'now apply the coeffcient to the given signal
        result = ApplySavitzkyGolay(f, g, c, nl, nr)

        If (result <> 0) Then
            ' Code 2 marks a failure in applying the weights, apart from code 1 for building them.
            ApplySavitzkyGolay = 2
            Exit Function
        End If
        ApplySavitzkyGolay = 0
    End Function
    Public Shared Function ApplySavitzkyGolay(ByVal f As clsJALDATIXVector, ByVal g As clsJALDATIXVector, ByVal c As clsJALDATIXVector, ByVal nl As Integer, ByVal nr As Integer) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim n As Integer = f.Length
        Dim m As Integer = g.Length
        Dim accum As Double = 0.0#
        ' g is never resized, so it must already have f's length.
        If (nl < 0 Or nr < 0 Or c.Length <> nl + nr + 1 Or n <> m) Then
            ApplySavitzkyGolay = 1
            Exit Function
        End If
        For i = 0 To n - 1
            accum = 0.0#
            ' c(j + nl) multiplies f(i + j) without reversal, so weights follow offset order, as
            ' GetSavitzkyGolayCoefficients stores them.
            For j = -nl To nr
                k = i + j
                'deal with bound in a trival way:just use one-side data
                If (k < 0) Then
                    accum += (f.Item(0) * c.Item(j + nl))
                Else
                    If (k >= n) Then
                        accum += f.Item(n - 1) * c.Item(j + nl)
                    Else
                        accum += (f.Item(k) * c.Item(j + nl))
                    End If
                End If
            Next
            g.Item(i) = accum
        Next
        ApplySavitzkyGolay = 0
    End Function
End Class
End Namespace
