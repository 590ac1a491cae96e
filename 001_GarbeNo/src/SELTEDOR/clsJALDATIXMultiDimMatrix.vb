' Stores a hypercube of values with nDim dimensions, each of size depth, in one flat array of
' depth^nDim entries. A position is given either as a flat unit index or as a clsJALDATIXVector of
' coordinates, and UnitToIndex and IndexToUnit convert between them in base depth with the first
' coordinate most significant. Non-positive sizes leave the storage as Nothing.
Namespace SELTEDOR
Public Class clsJALDATIXMultiDimMatrix
    Private m_nDim As Integer
    Private m_Depth As Integer
    Private m_Values As Double()
    Private m_TempMatrix As clsJALDATIXMultiDimMatrix

    Public Sub New(ByVal nDim As Integer, ByVal depth As Integer, Optional ByVal value As Double = 0)
        m_nDim = nDim
        m_Depth = depth
        m_Values = Nothing
        m_TempMatrix = Nothing

        ' The element count is depth raised to nDim, e.g. depth 3 and nDim 2 give 9 values.
        Dim i As Integer = 0, n As Integer = CInt(Math.Pow(depth, nDim))

        If nDim > 0 AndAlso depth > 0 Then
            m_Values = InitializeWithDefaultInstances(n)

            For i = 0 To n - 1
                m_Values(i) = value
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the first depth^nDim entries of valueArray, which must hold at least that many.
    ''' </summary>
    Public Sub New(ByVal nDim As Integer, ByVal depth As Integer, ByVal valueArray As Double())
        m_nDim = nDim
        m_Depth = depth
        m_TempMatrix = Nothing

        Dim i As Integer = 0, n As Integer = CInt(Math.Pow(depth, nDim))

        If nDim > 0 AndAlso depth > 0 Then
            m_Values = InitializeWithDefaultInstances(n)

            For i = 0 To n - 1
                m_Values(i) = valueArray(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' An array of n values, each 0.
    ''' </summary>
    Private Shared Function InitializeWithDefaultInstances(ByVal n As Integer) As Double()
        Return New Double(n - 1) {}
    End Function

    Public Sub Dispose()
        If Not m_Values Is Nothing Then
            m_Values = Nothing
        End If

        If Not m_TempMatrix Is Nothing Then
            m_TempMatrix.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Splits a flat unit into base-depth digits from the last coordinate backwards: with depth 3
    ''' and 2 dimensions, unit 5 gives last = 5 Mod 3 = 2, then 5 Mod 9 = 5 and 5 \ 3 = 1, so the
    ''' index is (1,2).
    ''' </summary>
    Public Function UnitToIndex(ByVal unit As Integer) As clsJALDATIXVector
        Dim i As Integer = 0
        Dim dimCount As Integer = Dims(), depthValue As Integer = Me.Depth()
        Dim index As New clsJALDATIXVector(dimCount)
        Dim rest As Integer, dividend As Integer, divisor As Integer

        rest = unit Mod depthValue
        divisor = 1
        dividend = depthValue

        index(dimCount - 1) = rest / divisor

        For i = dimCount - 2 To 0 Step -1
            If unit > rest Then
                divisor = dividend
                dividend = CInt(Math.Pow(depthValue, dimCount - i))
                rest = unit Mod dividend
                index(i) = If(unit = divisor, 1.0, rest \ divisor)
            Else
                index(i) = 0
            End If
        Next

        Return index
    End Function

    ''' <summary>
    ''' Weights coordinate i by depth^(dims - i - 1): with depth 3, index (1,2) gives 1*3 + 2 = 5; a
    ''' vector whose length differs from Dims() returns -1.
    ''' </summary>
    Public Function IndexToUnit(ByVal index As clsJALDATIXVector) As Integer
        Dim i As Integer = 0
        Dim dimCount As Integer = Dims()
        Dim depthValue As Integer = Me.Depth()

        If index.Length() <> Dims() Then
            Return -1
        End If

        Dim unit As Integer = 0

        For i = 0 To dimCount - 1
            unit = CInt(unit + index(i) * Math.Pow(depthValue, dimCount - i - 1))
        Next

        Return unit
    End Function

    Default Public ReadOnly Property Item(ByVal unit As Integer) As Double
        Get
            Return m_Values(unit)
        End Get
    End Property

    ''' <summary>
    ''' Looks up the flat position from IndexToUnit, so a wrong-length index vector leads to
    ''' position -1.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As clsJALDATIXVector) As Double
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
    ''' Recomputes depth^nDim, matching the size allocated by the constructors when both sizes are
    ''' positive.
    ''' </summary>
    Public Function Length() As Integer
        Return CInt(Math.Pow(m_Depth, m_nDim))
    End Function
End Class
End Namespace
