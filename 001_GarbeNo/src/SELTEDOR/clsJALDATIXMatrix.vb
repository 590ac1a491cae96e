' Holds a dense matrix of doubles as a jagged array of row arrays, with construction, copying,
' block filling, slicing, arithmetic operators and row/column statistics. Storage is allocated
' through InitializeMatrix, which keeps the row and column counts in step with the array and drops
' to an empty 0-by-0 state on non-positive sizes. Operators and slicing return new matrices, while
' Copy, CopyFrom, the Fill methods and Resize change this instance in place. A clsJALDATIXVector
' is turned into a single-column matrix, so matrix-vector products run through the matrix product.
' The indexer hands out live row arrays, so m(i)(j) writes change the matrix itself.
Imports GarbeNo.SELTEDOR.LinearAlgebra
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace SELTEDOR
Public Class clsJALDATIXMatrix

#Region "Internal data members"

    ''' <summary>
    ''' Row and column counts mirror the shape of m_Matrix and are both 0 whenever m_Matrix is
    ''' Nothing.
    ''' </summary>
    Private m_nRows As Integer
    Private m_nCols As Integer
    ''' <summary>
    ''' Row-major jagged storage: m_Matrix(row)(column), one separate array per row.
    ''' </summary>
    Private m_Matrix As Double()()

#End Region

#Region "Internal functions"

    ''' <summary>
    ''' Allocates fresh zero-filled rows, so any previous contents are lost even when the shape is
    ''' unchanged; callers that need to keep data check the shape first, as Copy and CopyFrom do.
    ''' </summary>
    Public Sub InitializeMatrix(ByVal nRows As Integer, ByVal nCols As Integer)
        Dim i As Integer = 0

        ' A zero or negative size leaves the instance empty rather than raising, so later loops
        ' over Rows() and Cols() simply do nothing.
        If nRows <= 0 OrElse nCols <= 0 Then
            m_Matrix = Nothing

            m_nRows = 0
            m_nCols = 0
            Return
        End If

        If Not m_Matrix Is Nothing Then
            ClearMatrix()
        End If

        m_Matrix = New Double(nRows - 1)() {}

        For i = 0 To nRows - 1
            m_Matrix(i) = New Double(nCols - 1) {}
        Next

        m_nRows = nRows
        m_nCols = nCols
    End Sub

    ''' <summary>
    ''' Sets every element to the same value in place, keeping the current shape.
    ''' </summary>
    Public Sub Assign(ByVal value As Double)
        Dim i As Integer, j As Integer

        For i = 0 To Rows() - 1
            For j = 0 To Cols() - 1
                m_Matrix(i)(j) = value
            Next
        Next
    End Sub

    ''' <summary>
    ''' Drops each row reference before the outer array and resets the counts so Rows() and Cols()
    ''' report an empty matrix.
    ''' </summary>
    Public Sub ClearMatrix()
        Dim i As Integer = 0, j As Integer = 0

        If Not m_Matrix Is Nothing Then
            For i = 0 To Rows() - 1
                m_Matrix(i) = Nothing
            Next

            m_Matrix = Nothing

            m_nRows = 0
            m_nCols = 0
        End If
    End Sub

#End Region

#Region "Initialize and de-initialize"

    Public Sub New()
        m_nRows = 0
        m_nCols = 0
        m_Matrix = Nothing
    End Sub

    ''' <summary>
    ''' Builds an n-by-1 column matrix from the vector, one element per row.
    ''' </summary>
    Public Sub New(ByVal v As clsJALDATIXVector)
        m_Matrix = Nothing

        InitializeMatrix(v.Length(), 1)
        For i As Integer = 0 To Rows() - 1
            m_Matrix(i)(0) = v(i)
        Next
    End Sub

    ''' <summary>
    ''' Reads a flat row-major array of nRows*nCols values starting at aOffset; with transpose the
    ''' result is nCols-by-nRows.
    ''' </summary>
    Public Sub New(ByVal a As Double(), ByVal nRows As Integer, ByVal nCols As Integer, Optional ByVal transpose As Boolean = False, Optional ByVal aOffset As Integer = 0)
        m_Matrix = Nothing

        Dim i As Integer, j As Integer, rowCount As Integer = nRows, colCount As Integer = nCols

        If transpose Then
            rowCount = nCols
            colCount = nRows
        End If

        InitializeMatrix(rowCount, colCount)

        For i = 0 To rowCount - 1
            For j = 0 To colCount - 1
                ' Example: a = {1,2,3,4,5,6}, nRows 2, nCols 3, transpose True gives 3-by-2;
                ' element (0,1) reads a(1*3+0) = 4, so row 0 is 1,4, the transpose of the 2-by-3
                ' reading.
                If transpose Then
                    m_Matrix(i)(j) = a(j * nCols + i + aOffset)
                Else
                    m_Matrix(i)(j) = a(i * nCols + j + aOffset)
                End If
            Next
        Next
    End Sub

    Public Sub New(ByVal nRows As Integer, ByVal nCols As Integer)
        m_Matrix = Nothing
        InitializeMatrix(nRows, nCols)
    End Sub

    Public Sub New(ByVal nRows As Integer, ByVal nCols As Integer, ByVal value As Double)
        m_Matrix = Nothing

        Dim rowIndex As Integer = 0, columnIndex As Integer = 0

        InitializeMatrix(nRows, nCols)

        For rowIndex = 0 To nRows - 1
            For columnIndex = 0 To nCols - 1
                m_Matrix(rowIndex)(columnIndex) = value
            Next
        Next
    End Sub

    ''' <summary>
    ''' Deep copy: new row arrays are allocated and filled value by value, so later edits to rhs do
    ''' not show here.
    ''' </summary>
    Public Sub New(ByVal rhs As clsJALDATIXMatrix)
        m_Matrix = Nothing

        InitializeMatrix(rhs.Rows(), rhs.Cols())

        Dim i As Integer = 0, j As Integer = 0

        For i = 0 To Rows() - 1
            For j = 0 To Cols() - 1
                m_Matrix(i)(j) = rhs(i)(j)
            Next
        Next
    End Sub

    Public Sub Dispose()
        ClearMatrix()
    End Sub

    ''' <summary>
    ''' Same copy as Copy but returns Me so calls can be chained; copying an instance onto itself is
    ''' skipped.
    ''' </summary>
    Public Function CopyFrom(ByVal rhs As clsJALDATIXMatrix) As clsJALDATIXMatrix

        Dim i As Integer, j As Integer

        If Not Me Is rhs Then
            ' Reallocates only when the shape differs; otherwise the existing row arrays are
            ' overwritten in place.
            If Rows() <> rhs.Rows() OrElse Cols() <> rhs.Cols() Then
                InitializeMatrix(rhs.Rows(), rhs.Cols())
            End If

            For i = 0 To Rows() - 1
                For j = 0 To Cols() - 1
                    m_Matrix(i)(j) = rhs(i)(j)
                Next
            Next
        End If

        Return Me
    End Function

    Public Sub Copy(ByVal rhs As clsJALDATIXMatrix)
        Dim i As Integer = 0, j As Integer = 0

        If Not Me Is rhs Then
            If Rows() <> rhs.Rows() OrElse Cols() <> rhs.Cols() Then
                InitializeMatrix(rhs.Rows(), rhs.Cols())
            End If

            For i = 0 To Rows() - 1
                For j = 0 To Cols() - 1
                    m_Matrix(i)(j) = rhs(i)(j)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resize clears the contents, then FillBlock writes the vector as column 0, giving a
    ''' length-by-1 matrix.
    ''' </summary>
    Public Function CopyFrom(ByVal vRhs As clsJALDATIXVector) As clsJALDATIXMatrix
        Dim length As Integer = vRhs.Length()

        Resize(length, 1)
        FillBlock(0, 0, New clsJALDATIXMatrix(vRhs))

        m_nRows = length
        m_nCols = 1

        Return Me
    End Function

#End Region

    ''' <summary>
    ''' Returns the stored row array itself, not a copy, so m(i)(j) = x writes straight into this
    ''' matrix; operators and copies rely on this to fill results.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal i As Integer) As Double()
        Get
            Return m_Matrix(i)
        End Get
    End Property

    ''' <summary>
    ''' Standard product: element (i,j) sums lhs row i times rhs column j over lhs.Cols() terms, and
    ''' the result takes lhs rows by rhs columns, e.g. 2-by-3 times 3-by-4 gives 2-by-4.
    ''' </summary>
    Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal rhs As clsJALDATIXMatrix) As clsJALDATIXMatrix
        If rhs.Rows() > 0 AndAlso rhs.Cols() > 0 Then
            If ImpliedObject.Cols() <> rhs.Rows() Then
            End If
        End If

        Dim i As Integer = 0, j As Integer = 0, k As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = rhs.Cols()
        Dim value As Double = 0
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                value = 0

                For k = 0 To ImpliedObject.Cols() - 1
                    value += ImpliedObject.m_Matrix(i)(k) * rhs(k)(j)
                Next

                ' Each summed element is kept finite: +Infinity becomes Double.MaxValue, -Infinity
                ' becomes Double.MinValue and NaN becomes 0.
                If Double.IsPositiveInfinity(value) Then
                    value = Double.MaxValue
                ElseIf Double.IsNegativeInfinity(value) Then
                    value = Double.MinValue
                ElseIf Double.IsNaN(value) Then
                    value = 0
                End If

                matrix(i)(j) = value
            Next
        Next

        Return matrix
    End Operator

    ''' <summary>
    ''' Wraps the vector as a column matrix, multiplies, copies the Rows()-by-1 product into
    ''' matrixLhs and returns its only column as a vector.
    ''' </summary>
    Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal rhs As clsJALDATIXVector) As clsJALDATIXVector
        Dim matrixRhs As New clsJALDATIXMatrix(rhs)
        Dim matrixLhs As New clsJALDATIXMatrix(ImpliedObject.Rows(), 1)

        matrixLhs.CopyFrom(ImpliedObject * matrixRhs)
        Return matrixLhs.Column(0)
    End Operator

    Public Shared Operator *(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal scalar As Double) As clsJALDATIXMatrix
        Dim i As Integer = 0, j As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = ImpliedObject.Cols()
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = ImpliedObject.m_Matrix(i)(j) * scalar
            Next
        Next

        Return matrix
    End Operator

    ''' <summary>
    ''' Division multiplies by the reciprocal, so m / 4 scales each element by 0.25; the scalar
    ''' product does not clamp infinities as the matrix product does.
    ''' </summary>
    Public Shared Operator /(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal scalar As Double) As clsJALDATIXMatrix
        Return ImpliedObject * (1 / scalar)
    End Operator

    ''' <summary>
    ''' The result takes the left operand's shape and reads rhs at the same (i,j), so rhs must have
    ''' at least as many rows and columns.
    ''' </summary>
    Public Shared Operator +(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal rhs As clsJALDATIXMatrix) As clsJALDATIXMatrix
        If rhs.Rows() > 0 AndAlso rhs.Cols() > 0 Then
            If ImpliedObject.Cols() = rhs.Cols() AndAlso ImpliedObject.Rows() <> rhs.Rows() Then
            End If
        End If

        Dim i As Integer = 0, j As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = ImpliedObject.Cols()
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = ImpliedObject.m_Matrix(i)(j) + rhs(i)(j)
            Next
        Next

        Return matrix
    End Operator

    Public Shared Operator +(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal scalar As Double) As clsJALDATIXMatrix

        Dim i As Integer = 0, j As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = ImpliedObject.Cols()
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = ImpliedObject.m_Matrix(i)(j) + scalar
            Next
        Next

        Return matrix
    End Operator

    Public Shared Operator -(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal rhs As clsJALDATIXMatrix) As clsJALDATIXMatrix
        If rhs.Rows() > 0 AndAlso rhs.Cols() > 0 Then
            If ImpliedObject.Cols() = rhs.Cols() AndAlso ImpliedObject.Rows() <> rhs.Rows() Then
            End If
        End If

        Dim i As Integer = 0, j As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = ImpliedObject.Cols()
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = ImpliedObject.m_Matrix(i)(j) - rhs(i)(j)
            Next
        Next

        Return matrix
    End Operator

    Public Shared Operator -(ByVal ImpliedObject As clsJALDATIXMatrix, ByVal scalar As Double) As clsJALDATIXMatrix
        Dim i As Integer = 0, j As Integer = 0, rowIndex As Integer = ImpliedObject.Rows(), columnIndex As Integer = ImpliedObject.Cols()
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = ImpliedObject.m_Matrix(i)(j) - scalar
            Next
        Next

        Return matrix
    End Operator

    ''' <summary>
    ''' Integer power of a square matrix: exponent 0 gives the identity, a negative exponent first
    ''' takes the inverse through clsNDNLLUDecomposition, then the base is multiplied by itself
    ''' |exponents| - 1 times; for exponent 3 the loop runs twice, giving M*M*M.
    ''' </summary>
    Public Function OpXor(ByVal exponents As Integer) As clsJALDATIXMatrix
        If Rows() <> Cols() Then
        End If

        Dim matrix As New clsJALDATIXMatrix(Me)
        If exponents = 0 Then
            matrix = Eye(Rows())
        ElseIf exponents < 0 Then
            Dim matrixLU As New clsNDNLLUDecomposition(matrix)

            matrixLU.Inverse(matrix)
        End If

        ' The base is a separate copy so that repeated multiplication does not compound on the
        ' running result.
        Dim baseMatrix As New clsJALDATIXMatrix(matrix)
        For index As Integer = 1 To Math.Abs(exponents) - 1
            matrix *= baseMatrix
        Next

        Return matrix
    End Function

    Public Function Rows() As Integer
        Return m_nRows
    End Function

    Public Function Cols() As Integer
        Return m_nCols
    End Function

    ''' <summary>
    ''' Compares each element below the diagonal with its mirror above it using exact equality, so
    ''' tiny rounding differences count as asymmetric; 0 or 1 rows return True.
    ''' </summary>
    Public Function IsSymmetric() As Boolean
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim issym As Boolean = True

        For i = 1 To m_nRows - 1
            For j = 0 To i - 1
                If m_Matrix(i)(j) <> m_Matrix(j)(i) Then
                    Return False
                End If
            Next
        Next

        Return issym
    End Function

    Public Function Transpose() As clsJALDATIXMatrix
        Dim i As Integer = 0, j As Integer = 0

        Dim matrix As New clsJALDATIXMatrix(Cols(), Rows())

        For i = 0 To Rows() - 1
            For j = 0 To Cols() - 1
                matrix(j)(i) = m_Matrix(i)(j)
            Next
        Next

        Return matrix
    End Function

    ''' <summary>
    ''' Bounds are inclusive on both ends: rows 1..2 and columns 0..0 give a 2-by-1 block, and all
    ''' defaults give the 1-by-1 block at (0,0).
    ''' </summary>
    Public Function SubMatrix(Optional ByVal rowTop As Integer = 0, Optional ByVal columnTop As Integer = 0, Optional ByVal rowBot As Integer = 0, Optional ByVal columnBot As Integer = 0) As clsJALDATIXMatrix
        If rowBot < rowTop OrElse columnBot < columnTop Then
        End If

        Dim i As Integer, j As Integer, rowIndex As Integer = rowBot - rowTop + 1, columnIndex As Integer = columnBot - columnTop + 1
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)

        For i = 0 To rowIndex - 1
            For j = 0 To columnIndex - 1
                matrix(i)(j) = m_Matrix(rowTop + i)(columnTop + j)
            Next
        Next

        Return matrix
    End Function

    ''' <summary>
    ''' Picks whole rows (direction 0) or whole columns (any other direction) in the order listed in
    ''' index; values are rounded to Integer by CInt, and repeated indices repeat rows or columns.
    ''' </summary>
    Public Function SubMatrix(ByVal index As clsJALDATIXVector, Optional ByVal direction As Integer = 0) As clsJALDATIXMatrix
        Dim length As Integer = index.Length()

        If direction = 0 Then
            Dim matrix As New clsJALDATIXMatrix(length, Cols())
            Dim i As Integer, j As Integer

            For i = 0 To length - 1
                For j = 0 To Cols() - 1
                    matrix(i)(j) = m_Matrix(CInt(index(i)))(j)
                Next
            Next

            Return matrix
        Else
            Dim matrix As New clsJALDATIXMatrix(Rows(), length)
            Dim i As Integer, j As Integer

            For j = 0 To length - 1
                For i = 0 To Rows() - 1
                    matrix(i)(j) = m_Matrix(i)(CInt(index(j)))
                Next
            Next

            Return matrix
        End If
    End Function

    ''' <summary>
    ''' Tiles a copy of seedMat m times down and n times across without using this instance's data;
    ''' a 2-by-3 seed with m = 2, n = 3 gives a 4-by-9 result.
    ''' </summary>
    Public Function RepMatrix(ByVal seedMat As clsJALDATIXMatrix, ByVal m As Integer, ByVal n As Integer) As clsJALDATIXMatrix
        Dim seedRows As Integer = seedMat.Rows(), seedCols As Integer = seedMat.Cols(), rowIndex As Integer = seedRows * m, columnIndex As Integer = seedCols * n
        Dim matrix As New clsJALDATIXMatrix(rowIndex, columnIndex)
        Dim i As Integer, j As Integer

        For i = 0 To m - 1
            For j = 0 To n - 1
                matrix.FillBlock(seedRows * i, seedCols * j, New clsJALDATIXMatrix(seedMat))
            Next
        Next

        Return matrix
    End Function

    ''' <summary>
    ''' Direction 0 averages row index across all columns; the default direction 1 averages column
    ''' index down all rows.
    ''' </summary>
    Public Function Mean(ByVal index As Integer, Optional ByVal direction As Integer = 1) As Double
        Dim j As Integer = 0
        Dim value As Double = 0

        If direction = 0 Then
            For j = 0 To Cols() - 1
                value += m_Matrix(index)(j)
            Next
            value /= Cols()
        Else
            For j = 0 To Rows() - 1
                value += m_Matrix(j)(index)
            Next
            value /= Rows()
        End If

        Return value
    End Function

    ''' <summary>
    ''' Direction 1 yields one mean per column, any other direction one mean per row.
    ''' </summary>
    Public Function MeanVector(Optional ByVal direction As Integer = 1) As clsJALDATIXVector
        Dim length As Integer = If(direction = 1, Cols(), Rows())
        Dim v As New clsJALDATIXVector(length, 0)
        Dim i As Integer

        For i = 0 To length - 1
            v(i) = Mean(i, direction)
        Next

        Return v
    End Function

    ''' <summary>
    ''' Same direction rule as Mean but without dividing, giving a row sum for 0 and a column sum
    ''' otherwise.
    ''' </summary>
    Public Function Sum(ByVal index As Integer, Optional ByVal direction As Integer = 1) As Double
        Dim j As Integer = 0
        Dim value As Double = 0

        If direction = 0 Then
            For j = 0 To Cols() - 1
                value += m_Matrix(index)(j)
            Next
        Else
            For j = 0 To Rows() - 1
                value += m_Matrix(j)(index)
            Next
        End If

        Return value
    End Function

    ''' <summary>
    ''' Column-wise gives a 1-by-Cols() row of column sums; otherwise a Rows()-by-1 column of row
    ''' sums.
    ''' </summary>
    Public Function Sum(Optional ByVal isColumnWise As Boolean = True) As clsJALDATIXMatrix
        Dim i As Integer
        Dim s, v As clsJALDATIXMatrix

        If isColumnWise Then
            s = New clsJALDATIXMatrix(1, Cols())
            For i = 0 To Cols() - 1
                s(0)(i) = Sum(i, 1)
            Next

            Return s
        Else
            v = New clsJALDATIXMatrix(Rows(), 1)
            For i = 0 To Rows() - 1
                v(i)(0) = Sum(i, 0)
            Next

            Return v
        End If
    End Function

    ''' <summary>
    ''' Starts from Double.MinValue, so an empty matrix returns that value rather than raising.
    ''' </summary>
    Public Function Max() As Double
        Dim m As Integer = Rows()
        Dim n As Integer = Cols()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim f As Double = Double.MinValue

        For i = 0 To m - 1
            For j = 0 To n - 1
                f = System.Math.Max(f, Me.Item(i)(j))
            Next
        Next

        Return f
    End Function

    ''' <summary>
    ''' Largest absolute value; on an empty matrix the Double.MinValue start value is returned.
    ''' </summary>
    Public Function MaxAbs() As Double
        Dim m As Integer = Rows()
        Dim n As Integer = Cols()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim f As Double = Double.MinValue

        For i = 0 To m - 1
            For j = 0 To n - 1
                f = System.Math.Max(f, System.Math.Abs(Me.Item(i)(j)))
            Next
        Next

        Return f
    End Function

    Public Function Min() As Double
        Dim m As Integer = Rows()
        Dim n As Integer = Cols()
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' Starts from Double.MaxValue, so an empty matrix returns that value.
        Dim f As Double = Double.MaxValue

        For i = 0 To m - 1
            For j = 0 To n - 1
                f = System.Math.Min(f, Me.Item(i)(j))
            Next
        Next

        Return f
    End Function

    ''' <summary>
    ''' Two-step use: pass Nothing to receive the needed length in length, then pass an array of
    ''' that size to receive the elements row-major; length is not set on the second call.
    ''' </summary>
    Public Sub ToArray(ByVal a As Double(), ByRef length As Integer)
        Dim i As Integer, j As Integer

        If a Is Nothing Then
            length = Rows() * Cols()
        Else
            For i = 0 To Rows() - 1
                For j = 0 To Cols() - 1
                    a(i * Cols() + j) = m_Matrix(i)(j)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the column into a new vector, so changing the vector does not change the matrix.
    ''' </summary>
    Public Function Column(ByVal nCol As Integer) As clsJALDATIXVector
        Dim i As Integer = 0

        Dim col As New clsJALDATIXVector(Rows())

        For i = 0 To Rows() - 1
            col(i) = m_Matrix(i)(nCol)
        Next

        Return col
    End Function

    Public Function Row(ByVal nRow As Integer) As clsJALDATIXVector
        Dim i As Integer = 0
        Dim rowVector As New clsJALDATIXVector(Cols())

        For i = 0 To Cols() - 1
            rowVector(i) = m_Matrix(nRow)(i)
        Next

        Return rowVector
    End Function

    Public Sub FillRow(ByVal nRow As Integer, ByVal pRow As Double())
        Dim i As Integer

        For i = 0 To Cols() - 1
            m_Matrix(nRow)(i) = pRow(i)
        Next
    End Sub

    ''' <summary>
    ''' Copies only the first min(vector length, Cols()) values; a shorter vector leaves the rest of
    ''' the row unchanged.
    ''' </summary>
    Public Sub FillRow(ByVal nRow As Integer, ByVal vRow As clsJALDATIXVector)
        Dim i As Integer
        Dim length As Integer = Math.Min(vRow.Length(), Cols())

        For i = 0 To length - 1
            m_Matrix(nRow)(i) = vRow(i)
        Next
    End Sub

    ''' <summary>
    ''' Reads Rows() values from pCol, which must hold at least that many.
    ''' </summary>
    Public Sub FillColumn(ByVal nCol As Integer, ByVal pCol As Double())
        Dim i As Integer

        For i = 0 To Rows() - 1
            m_Matrix(i)(nCol) = pCol(i)
        Next
    End Sub

    Public Sub FillColumn(ByVal nCol As Integer, ByVal vCol As clsJALDATIXVector)
        Dim i As Integer

        For i = 0 To Rows() - 1
            m_Matrix(i)(nCol) = vCol(i)
        Next
    End Sub

    ''' <summary>
    ''' Writes X with its top-left corner at row topx, column topy; if it would overhang the bottom
    ''' or right edge nothing is written and BadFunctionParameters is returned, e.g. a 2-by-2 block
    ''' at row 2 of a 3-row matrix.
    ''' </summary>
    Public Function FillBlock(ByVal topx As Integer, ByVal topy As Integer, ByVal X As clsJALDATIXMatrix) As ProjectionRC
        Dim i As Integer, j As Integer
        Dim rc As ProjectionRC = ProjectionRC.Success
        Dim m As Integer = X.Rows(), n As Integer = X.Cols()

        If topx + m > Rows() OrElse topy + n > Cols() Then
            rc = ProjectionRC.BadFunctionParameters
        Else
            For i = 0 To m - 1
                For j = 0 To n - 1
                    m_Matrix(topx + i)(topy + j) = X(i)(j)
                Next
            Next
        End If

        Return rc
    End Function

    ''' <summary>
    ''' Reads x as an m-by-n row-major block and does no fit check, returning Success in every case.
    ''' </summary>
    Public Function FillBlock(ByVal topx As Integer, ByVal topy As Integer, ByVal x As Double(), ByVal m As Integer, ByVal n As Integer) As ProjectionRC
        Dim i As Integer, j As Integer
        Dim rc As ProjectionRC = ProjectionRC.Success

        For i = 0 To m - 1
            For j = 0 To n - 1
                m_Matrix(topx + i)(topy + j) = x(i * n + j)
            Next
        Next

        Return rc
    End Function

    ''' <summary>
    ''' Sums the main diagonal over min(Rows(), Cols()) entries, so non-square matrices are
    ''' accepted.
    ''' </summary>
    Public Function Trace() As Double
        Dim s As Integer = Math.Min(Rows(), Cols())
        Dim i As Integer, t As Double = 0

        For i = 0 To s - 1
            t += m_Matrix(i)(i)
        Next

        Return t
    End Function

    ''' <summary>
    ''' Resizing reallocates through InitializeMatrix, so all elements become 0.
    ''' </summary>
    Public Sub Resize(ByVal nRows As Integer, ByVal nCols As Integer)
        InitializeMatrix(nRows, nCols)
    End Sub

    ''' <summary>
    ''' Square identity of size m built from a zero-filled matrix.
    ''' </summary>
    Public Shared Function Eye(ByVal m As Integer) As clsJALDATIXMatrix
        Dim matrix As New clsJALDATIXMatrix(m, m, 0.0)
        Dim i As Integer

        For i = 0 To m - 1
            matrix(i)(i) = 1
        Next

        Return matrix
    End Function

    Public Shared Function Ones(ByVal m As Integer, ByVal n As Integer) As clsJALDATIXMatrix
        Return New clsJALDATIXMatrix(m, n, 1.0)
    End Function

End Class
End Namespace
