Namespace SELTEDOR
''' <summary>
''' A vector of Doubles, indexed from 0, used by the matrix, projection, selection and
''' optimization classes.
''' </summary>
Public Class clsJALDATIXVector
    ''' <summary>
    ''' Every constructor and resizing method replaces this array instead of growing it in place, so
    ''' its length is the vector's length at all times.
    ''' </summary>
    Private m_Values As Double()

    Public Sub New()
        m_Values = New Double() {}
    End Sub
    Public Sub New(ByVal n As Integer)
        ' Zero or negative n gives an empty vector; n = 3 gives New Double(2), which has three
        ' elements, all 0.
        m_Values = New Double(Math.Max(n, 0) - 1) {}
    End Sub
    Public Sub New(ByVal n As Integer, ByVal value As Double)
        Me.New(n)
        Assign(value)
    End Sub
    Public Sub New(ByVal v As clsJALDATIXVector)
        ' Cloning gives the new vector its own array, so later writes to either vector do not show
        ' in the other.
        m_Values = CType(v.m_Values.Clone(), Double())
    End Sub
    Public Sub New(ByVal values As List(Of Double))
        m_Values = values.ToArray()
    End Sub
    ''' <summary>
    ''' Takes count values of the array, starting at offset.
    ''' </summary>
    Public Sub New(ByVal values As Double(), ByVal count As Integer, ByVal offset As Integer)
        Me.New(count)
        ' offset + count must lie within values, or Array.Copy throws.
        Array.Copy(values, offset, m_Values, 0, count)
    End Sub

    Default Public Property Item(ByVal index As Integer) As Double
        Get
            Return m_Values(index)
        End Get
        Set(ByVal value As Double)
            m_Values(index) = value
        End Set
    End Property

    Public Function Length() As Integer
        Return m_Values.Length
    End Function
    Public Function Size() As Integer
        Return m_Values.Length
    End Function
    Public Function Count() As Integer
        Return m_Values.Length
    End Function

    ''' <summary>
    ''' With preserve False every value is 0 afterwards; with True the leading values stay.
    ''' </summary>
    Public Sub Resize(ByVal n As Integer, Optional ByVal preserve As Boolean = True)
        ' ReDim Preserve keeps the first Min(old length, n) values and zeroes any new slots, so
        ' [1, 2, 3] becomes [1, 2, 3, 0, 0] at n = 5 and [1, 2] at n = 2.
        If preserve Then
            ReDim Preserve m_Values(Math.Max(n, 0) - 1)
        Else
            m_Values = New Double(Math.Max(n, 0) - 1) {}
        End If
    End Sub
    Public Sub Assign(ByVal value As Double)
        For i As Integer = 0 To m_Values.Length - 1
            m_Values(i) = value
        Next
    End Sub
    ''' <summary>
    ''' Makes this vector a copy of v from index start on.
    ''' </summary>
    Public Sub CopyFrom(ByVal v As clsJALDATIXVector, ByVal start As Integer)
        ' A start at or past the end of v gives an empty vector; with v of length 5 and start 2,
        ' this takes v(2) to v(4).
        m_Values = New Double(Math.Max(v.Length() - start, 0) - 1) {}
        Array.Copy(v.m_Values, start, m_Values, 0, m_Values.Length)
    End Sub
    ''' <summary>
    ''' Writes the values of v into this vector from index offset on.
    ''' </summary>
    Public Sub Copy(ByVal v As clsJALDATIXVector, ByVal offset As Integer)
        ' Copies only as many values as fit, and this vector's length does not change: with length
        ' 5, offset 3 and v of length 4, only v(0) and v(1) land at indexes 3 and 4.
        Array.Copy(v.m_Values, 0, m_Values, offset, Math.Min(v.Length(), m_Values.Length - offset))
    End Sub
    Public Function DotProduct(ByVal v As clsJALDATIXVector) As Double
        Dim sum As Double = 0.0#
        ' Only the shared leading indexes count, so the longer vector's extra values are ignored:
        ' [1, 2, 3] with [4, 5] gives 4 + 10 = 14.
        For i As Integer = 0 To Math.Min(m_Values.Length, v.Length()) - 1
            sum += m_Values(i) * v.m_Values(i)
        Next
        Return sum
    End Function
    ''' <summary>
    ''' The elementwise product.
    ''' </summary>
    Public Function DirectProduct(ByVal v As clsJALDATIXVector) As clsJALDATIXVector
        ' The result is as long as the shorter operand.
        Dim result As New clsJALDATIXVector(Math.Min(m_Values.Length, v.Length()))
        For i As Integer = 0 To result.m_Values.Length - 1
            result.m_Values(i) = m_Values(i) * v.m_Values(i)
        Next
        Return result
    End Function
    Public Sub Delete(ByVal index As Integer)
        ' An index outside the vector makes RemoveAt throw.
        Dim values As New List(Of Double)(m_Values)
        values.RemoveAt(index)
        m_Values = values.ToArray()
    End Sub
    Public Sub PushBack(ByVal value As Double)
        ' The new upper bound equals the old length, so the vector grows by one slot, which gets
        ' value.
        ReDim Preserve m_Values(m_Values.Length)
        m_Values(m_Values.Length - 1) = value
    End Sub
    Public Sub PopBack()
        ' The upper bound Length - 2 drops the last value; a one-element vector becomes empty.
        ReDim Preserve m_Values(m_Values.Length - 2)
    End Sub
    ''' <summary>
    ''' In the ascending range from start up to (not including) finish, -1 meaning the end: the
    ''' index of the first value greater than value, or finish if there is none.
    ''' </summary>
    Public Function UpperBound(ByVal value As Double, ByVal start As Integer, ByVal finish As Integer) As Integer
        If finish < 0 Then finish = m_Values.Length
        Dim i As Integer = start
        ' A linear scan that passes every value not above value, so [1, 2, 2, 5] with value 2
        ' returns 3.
        While i < finish AndAlso m_Values(i) <= value
            i += 1
        End While
        Return i
    End Function
    ''' <summary>
    ''' Whether the values from start up to (not including) finish, -1 meaning the end, equal those
    ''' of v.
    ''' </summary>
    Public Function Equal(ByVal v As clsJALDATIXVector, ByVal start As Integer, ByVal finish As Integer) As Boolean
        If finish < 0 Then finish = m_Values.Length
        ' v must reach at least finish; values of v beyond that are ignored.
        If v.Length() < finish Then Return False
        For i As Integer = start To finish - 1
            If m_Values(i) <> v.m_Values(i) Then Return False
        Next
        Return True
    End Function
    Public Function Max() As Double
        ' An empty vector returns Double.MinValue.
        Dim result As Double = Double.MinValue
        For Each value As Double In m_Values
            If value > result Then result = value
        Next
        Return result
    End Function
    Public Function MaxAbs() As Double
        ' An empty vector returns 0.
        Dim result As Double = 0.0#
        For Each value As Double In m_Values
            If Math.Abs(value) > result Then result = Math.Abs(value)
        Next
        Return result
    End Function
    Public Function First() As Double
        ' Throws on an empty vector.
        Return m_Values(0)
    End Function
    Public Sub Sort(ByVal order As Sortby)
        Array.Sort(m_Values)
        ' Any order other than DESC leaves the values ascending.
        If order = Sortby.DESC Then Array.Reverse(m_Values)
    End Sub
    Public Sub Dispose()
        ' The vector remains usable afterwards as an empty one.
        m_Values = New Double() {}
    End Sub

    Public Shared Operator +(ByVal lhs As clsJALDATIXVector, ByVal rhs As clsJALDATIXVector) As clsJALDATIXVector
        ' The result has lhs's length; rhs must be at least as long, and its extra values are
        ' ignored. The copy leaves lhs unchanged.
        Dim result As New clsJALDATIXVector(lhs)
        For i As Integer = 0 To result.m_Values.Length - 1
            result.m_Values(i) += rhs.m_Values(i)
        Next
        Return result
    End Operator
    Public Shared Operator -(ByVal lhs As clsJALDATIXVector, ByVal rhs As clsJALDATIXVector) As clsJALDATIXVector
        Dim result As New clsJALDATIXVector(lhs)
        For i As Integer = 0 To result.m_Values.Length - 1
            result.m_Values(i) -= rhs.m_Values(i)
        Next
        Return result
    End Operator
    Public Shared Operator +(ByVal lhs As clsJALDATIXVector, ByVal rhs As Double) As clsJALDATIXVector
        Dim result As New clsJALDATIXVector(lhs)
        For i As Integer = 0 To result.m_Values.Length - 1
            result.m_Values(i) += rhs
        Next
        Return result
    End Operator
    Public Shared Operator -(ByVal lhs As clsJALDATIXVector, ByVal rhs As Double) As clsJALDATIXVector
        ' Subtraction reuses the scalar addition with the negated value.
        Return lhs + (-rhs)
    End Operator
    Public Shared Operator *(ByVal lhs As clsJALDATIXVector, ByVal rhs As Double) As clsJALDATIXVector
        Dim result As New clsJALDATIXVector(lhs)
        For i As Integer = 0 To result.m_Values.Length - 1
            result.m_Values(i) *= rhs
        Next
        Return result
    End Operator
End Class
End Namespace
