' Stores a hypercube of Depth^Dims doubles in one flat array and converts between a flat position
' and per-dimension coordinates. IndexToUnit reads a coordinate vector as a base-Depth number with
' the first coordinate most significant. UnitToIndex performs the reverse split, so values can be
' read either by flat unit or by coordinate vector. Values are fixed at construction, since both
' indexers are read-only.
Namespace SELTEDOR
Public Class clsJALDATIXMultiDimMatrix

    Private m_nDim As Integer
    Private m_Depth As Integer
    Private m_Values() As Double
    Private m_TempMatrix As clsJALDATIXMultiDimMatrix

    ''' <summary>
    ''' Fills every cell with value. When nDim or depth is not positive, no array is created and the
    ''' indexers have nothing to read.
    ''' </summary>
    Public Sub New(ByVal nDim As Integer, ByVal depth As Integer, Optional ByVal value As Double = 0)
        Dim i As Integer = 0
        Dim m_Length As Integer = CInt(Math.Pow(depth, nDim))

        m_nDim = nDim
        m_Depth = depth
        m_Values = Nothing
        m_TempMatrix = Nothing

        If (nDim > 0 AndAlso depth > 0) Then
            ReDim m_Values(m_Length - 1)

            For i = 0 To m_Length - 1
                m_Values(i) = value
            Next
        End If
    End Sub
    ''' <summary>
    ''' Copies the first depth^nDim entries of valueArray, which must be at least that long; for
    ''' example, nDim 2 and depth 3 read 9 values.
    ''' </summary>
    Public Sub New(ByVal nDim As Integer, ByVal depth As Integer, ByVal valueArray() As Double)
        Dim i As Integer = 0
        Dim m_Length As Integer = CInt(Math.Pow(depth, nDim))

        m_nDim = nDim
        m_Depth = depth
        m_TempMatrix = Nothing

        If (nDim > 0 AndAlso depth > 0) Then
            ReDim m_Values(m_Length - 1)

            For i = 0 To m_Length - 1
                m_Values(i) = valueArray(i)
            Next
        End If
    End Sub
    Public Sub Dispose()
        If (m_Values IsNot Nothing) Then
            m_Values = Nothing
        End If
        If (m_TempMatrix IsNot Nothing) Then
            m_TempMatrix.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Splits unit into base-Depth digits, with the last coordinate least significant. With Depth 4
    ''' and 3 dimensions, unit 27 gives 27 mod 4 = 3, then 27 mod 16 = 11 and 11\4 = 2, then 27 mod
    ''' 64 = 27 and 27\16 = 1, which is (1,2,3).
    ''' </summary>
    Public Function UnitToIndex(ByVal unit As Integer) As clsJALDATIXVector
        Dim i As Integer = 0
        Dim nDims As Integer = Me.Dims
        Dim d As Integer = Me.Depth
        Dim index As New clsJALDATIXVector(nDims)
        Dim x As Integer = unit Mod d
        Dim y As Integer = 1
        Dim z As Integer = d

        index(nDims - 1) = x / y

        For i = nDims - 2 To 0 Step -1

            ' Once unit is no larger than the remainder already taken, no higher digit remains, so
            ' the rest are 0; for example, unit 3 yields (0,0,3).
            If (unit > x) Then
                y = z
                z = CInt(Math.Pow(d, (nDims - i)))
                x = unit Mod z

                index(i) = If(unit = y, 1, x \ y)
            Else
                index(i) = 0
            End If
        Next

        Return index
    End Function
    ''' <summary>
    ''' Weights coordinate i by Depth^(Dims-i-1): (1,2,3) with Depth 4 gives 16+8+3 = 27. A vector
    ''' of the wrong length returns -1.
    ''' </summary>
    Public Function IndexToUnit(ByVal index As clsJALDATIXVector) As Integer
        Dim i As Integer = 0
        Dim nDims As Integer = Me.Dims
        Dim depth As Integer = Me.Depth
        Dim unit As Integer = 0

        If (index.Length <> Me.Dims) Then
            Return -1
        End If

        For i = 0 To nDims - 1
            unit = CInt(unit + CDbl(index(i)) * Math.Pow(depth, nDims - i - 1))
        Next

        Return unit
    End Function
    Default Public ReadOnly Property Value(ByVal unit As Integer) As Double
        Get
            Return m_Values(unit)
        End Get
    End Property
    ''' <summary>
    ''' Goes through IndexToUnit, so the vector must have exactly Dims entries.
    ''' </summary>
    Default Public ReadOnly Property Value(ByVal index As clsJALDATIXVector) As Double
        Get
            Return m_Values(IndexToUnit(index))
        End Get
    End Property
    Public Function Dims() As Integer
        Return m_nDim
    End Function
    Public Function Depth() As Integer
        Return m_Depth
    End Function
    ''' <summary>
    ''' Recomputed from Depth and Dims on each call instead of being read from the array.
    ''' </summary>
    Public Function Length() As Integer
        Return CInt(Math.Pow(m_Depth, m_nDim))
    End Function

End Class
End Namespace
