Option Strict On
Option Explicit On 
Option Infer Off

Namespace SELTEDOR.LinearAlgebra

''' <summary>
''' Provides <b>LU</b> factorization or <b>LU</b> decomposition for general matrices.
''' </summary>
''' <remarks>
''' <para>The implementation is based on <b>LAPACK</b> routines <i>dgetrf</i> and <i>dgetri</i>.</para>
''' </remarks>
Public Class clsNDNLLUDecomposition
#Region "ATTRIBUTES"
    ''' <summary>
    ''' Order of the matrix.
    ''' </summary>
    Private m_N As Int32

    ''' <summary>
    ''' Parity of the permutation.
    ''' </summary>
    Private m_Parity As Int32

    ''' <summary>
    ''' The column-pivoted <strong>LU</strong> factors of <b>A</b> (stored in the row-wise order). 
    ''' </summary>
    Private m_LU As New clsJALDATIXMatrix

    ''' <summary>
    ''' The vector of ordered four-tuples defining the successive row interchanges.
    ''' </summary>
    Private m_Index As New clsJALDATIXVector
#End Region 'ATTRIBUTES

#Region "PUBLIC METHODS"
    ''' <overloads>Initializer.</overloads>
    ''' <summary>
    ''' Provides the constructor for the <see cref="clsNDNLLUDecomposition">LU</see> factorization. 
    ''' </summary>
    ''' <param name="a">Nonsingular squared matrix to be decomposed using <see cref="clsNDNLLUDecomposition">Lower and Upper triangular factorization</see>.</param>
    ''' <remarks>
    ''' <para>This initializer method implements Gauss elimination method with partial pivoting. It divides a nonsingular matrix <b>A</b> into the product of a lower (<b>L</b>) and 
    ''' an upper (<b>U</b>) triangular squared <see cref="clsJALDATIXMatrix">matrices</see>. In particular, taking into account the process of Gauss
    ''' elimination with partial pivoting, let <b>G</b> be the first Gauss transformation, which zeroes the first column of <b>A</b> below 
    ''' the main diagonal, and let <b>P</b> be the permutation of <sub>N</sub>, whose arguments 1 and <i>r</i> are interchanged. Then,
    ''' the matrix product <b>PA</b> will be of the form:
    ''' <para><i>b</i><sub>11</sub>      c<sup>T</sup><br/>
    ''' 0       B<sub>1</sub></para>
    ''' where <i>b</i><sub>11</sub> is nonzero and <b>B<sub>1</sub></b> is the matrix of order <i>N</i>-1. With this manner, the first column of Gauss
    ''' transformation <b>G</b> is 
    ''' <para><b>g</b><sub>1</sub> = <b>a<sub>1</sub>/b<sub>11</sub></b></para>
    ''' and therefore
    ''' <para>GPA = <b>M<sub>1</sub>P<sub>1</sub>A</b></para>
    ''' is 
    ''' <para><i>b</i><sub>11</sub>  c<sup>T</sup><br/>
    '''          0  B<sub>2</sub></para>
    ''' where <b>B<sub>2</sub></b> is of the order <i>N</i>-1. Continuing in this manner, one will reduce
    ''' the matrix to the form
    ''' <para><b>M<sub>n-1</sub>P<sub>n-1</sub>...M<sub>1</sub>P<sub>1</sub>A=U</b></para>
    ''' where <b>U</b> is an upper triangular matrix. The permutation <b>P</b> performed during the course of Gauss procedure does not
    ''' commute with the Gauss transformations. To obtain well structured lower triangular matrix <b>L = P<sub>n</sub>M<sub>n</sub>P<sub>n</sub>T...P<sub>1</sub>M<sub>1</sub>P<sub>1</sub></b> one commutes
    ''' the Gauss transform with the permutations:
    ''' <para><b>LU=A</b></para>
    ''' </remarks>
    Public Sub New(ByVal a As clsJALDATIXMatrix)
        Dim row As Int32
        Dim column As Int32
        Dim pivot As Int32
        Dim i As Int32

        Dim maxLUki As Double

        Dim rr As Double
        Dim tmp As Double
        ' A zero pivot is replaced by this tiny subnormal value so that the diagonal of U is never
        ' exactly zero. The factorization therefore runs to the end even for a singular matrix
        ' instead of stopping.
        Dim minLU As Double = 5.0e-323 ' min double

        Dim scaleFactor As clsJALDATIXVector

        ' Only the row count is read. Every loop below also uses it as the column count, so a must
        ' be square.
        m_N = a.Rows()
        m_LU.CopyFrom(a)
        m_Index.Resize(m_N, True)
        m_Parity = 1


        tmp = 0.0
        rr = 0.0
        maxLUki = Double.MinValue

        scaleFactor = New clsJALDATIXVector(Rows())

        ' Implicit scaling: each row's largest absolute entry is recorded so that pivots are
        ' compared relative to their own row. For example, the row [2, -8, 4] gets the scale
        ' factor 0.125.
        For row = 0 To Rows() - 1
            maxLUki = 0.0
            For pivot = 0 To Rows() - 1
                If Math.Abs(m_LU(row)(pivot)) > maxLUki Then
                    maxLUki = Math.Abs(m_LU(row)(pivot))
                End If
            Next pivot

            ' An all-zero row gets a scale of 0. Its scaled candidate is then 0 and never beats
            ' the strict comparison below, so it is never chosen as pivot.
            If (maxLUki > 0.0) Then
                scaleFactor(row) = 1.0 / maxLUki
            Else
                scaleFactor(row) = 0.0
            End If
            ' This starts as the identity, but every entry is overwritten with the pivot row of
            ' its step in the column loop.
            m_Index(row) = row
        Next row


        ' Gaussian elimination with partial pivoting:
        For column = 0 To Rows() - 1
            ' Crout order: the entries of this column above the diagonal become U values, using
            ' only L and U entries already finished.
            For i = 0 To column - 1
                rr = m_LU(i)(column)
                For row = 0 To i - 1
                    rr -= m_LU(i)(row) * m_LU(row)(column)
                Next row
                m_LU(i)(column) = rr
            Next i

            maxLUki = 0.0
            pivot = column

            ' Diagonal and below-diagonal entries are reduced first. Only after that are they
            ' compared as pivot candidates by scaled magnitude.
            For i = column To Rows() - 1
                rr = m_LU(i)(column)
                For row = 0 To column - 1
                    rr -= m_LU(i)(row) * m_LU(row)(column)
                Next row

                m_LU(i)(column) = rr
                tmp = scaleFactor(i) * Math.Abs(rr)
                ' The strict comparison keeps the earliest row on ties. If every candidate is
                ' zero, the pivot stays on the diagonal.
                If (tmp > maxLUki) Then
                    maxLUki = tmp
                    pivot = i
                End If
            Next i

            ' Whole rows are swapped, including the L multipliers already stored. L and U
            ' therefore factor the row-interchanged A, not A itself.
            If (column <> pivot) Then
                For row = 0 To Rows() - 1
                    clsJALDATIXUtility.Swap(m_LU(pivot)(row), m_LU(column)(row))
                Next row
                ' Row column is finished as a pivot candidate. Only the row now sitting at pivot
                ' needs the scale it carried before the swap.
                scaleFactor(pivot) = scaleFactor(column)
                ' Each interchange flips the sign of the determinant. Determinant starts from this
                ' value.
                m_Parity = -m_Parity
            End If
            ' This stores the partner row of step column, not a full permutation. For example, {2,
            ' 2, 2} for order 3 means rows 0 and 2 were swapped at step 0 and nothing afterwards.
            ' Interchanges must be replayed in increasing step order.
            m_Index(column) = pivot

            If (m_LU(column)(column) = 0.0) Then
                m_LU(column)(column) = minLU
            End If

            ' The last column has no entries below the diagonal to divide.
            If (column <> Rows() - 1) Then
                tmp = 1.0 / m_LU(column)(column)
                For i = column + 1 To Rows() - 1
                    ' These become the multipliers of L below the diagonal. L's unit diagonal is
                    ' not stored.
                    m_LU(i)(column) /= m_LU(column)(column)
                Next i
            End If
        Next column
    End Sub

    ''' <summary>
    ''' Destructor.
    ''' </summary>
    Public Sub Dispose()
    End Sub

    ''' <overloads>Initilizer.</overloads>
    ''' <summary>
    ''' Returns the order of the matrix.
    ''' </summary>
    Public Function Rows() As Int32
        Return m_N
    End Function

    ''' <summary>
    ''' Returns the permutation matrix.
    ''' </summary>
    Public Function Permutation() As clsJALDATIXVector
        Return m_Index
    End Function

    ''' <summary>
    ''' Returns the column-pivoted <strong>LU</strong> factors of <b>A</b> (stored in the row-wise order). 
    ''' </summary>
    Public Function LU() As clsJALDATIXMatrix
        Return m_LU
    End Function

    ''' <overloads>Solves the linear set of equations.</overloads>
    ''' <summary>
    ''' Solves the set of <i>N</i> linear equations <b>Ax=b</b>. 
    ''' </summary>
    ''' <param name="b">Known right hand side of the linear equations.</param>
    ''' <param name="x">Solution vector; contains the right-hand side <b>b</b> as input.</param>
    ''' <remarks>
    ''' <para>Solution of a set of linear equations. Upon input, <paramref name="x"/> should be set to the right-hand-side vector
    ''' <b>b</b>. Upon return, <paramref name="x"/> will contain the output solution vector.</para>
    ''' </remarks>
    Public Sub Solve(ByVal b As clsJALDATIXVector, ByVal x As clsJALDATIXVector)
        Dim i As Int32
        Dim ii As Int32
        Dim ip As Int32
        Dim j As Int32

        Dim sum As Double = 0.0

        ii = 0

        ' forward substitution
        For i = 0 To Rows() - 1
            ' Replays the recorded interchanges in the same order as the factorization while doing
            ' forward substitution.
            ip = CInt(m_Index(i))
            sum = x(ip)
            x(ip) = x(i)

            ' ii holds one plus the index of the first nonzero permuted right-hand-side entry.
            ' Leading zeros are never multiplied. For example, with permuted entries [0, 0, 3,
            ' ...], ii becomes 3 at i = 2, and later rows sum from j = 2.
            If (ii > 0) Then
                For j = ii - 1 To i - 1
                    sum -= m_LU(i)(j) * x(j)
                Next j
            ElseIf (sum <> 0.0) Then
                ii = i + 1
            End If
            x(i) = sum
        Next i

        ' backward substitution
        For i = Rows() - 1 To 0 Step -1
            sum = x(i)
            For j = i + 1 To Rows() - 1
                sum -= m_LU(i)(j) * x(j)
            Next j
            ' Division by the stored U diagonal, which the factorization never leaves exactly
            ' zero.
            x(i) = sum / m_LU(i)(i)

            ' Non-finite results are clamped: +Infinity becomes Double.MaxValue, -Infinity becomes
            ' Double.MinValue (the most negative double), and NaN becomes 0. Every x(i) is
            ' therefore finite on return.
            If Double.IsPositiveInfinity(x(i)) Then
                x(i) = Double.MaxValue
            ElseIf Double.IsNegativeInfinity(x(i)) Then
                x(i) = Double.MinValue
            ElseIf Double.IsNaN(x(i)) Then
                x(i) = 0.0
            End If
        Next i
    End Sub ' lusolve

    ''' <summary>
    ''' Solves the set of <i>N</i> linear equations <b>Ax=b</b>. 
    ''' </summary>
    ''' <param name="b">Known right hand side of the linear equations.</param>
    ''' <param name="x">Solution vector; contains the right-hand side <b>b</b> as input.</param>
    ''' <remarks>
    ''' <para>Solves a set of linear equations. The routine will result in inplace replacement of the provided
    ''' matrix <paramref name="x"/> with the solution of the linear equation.</para>
    ''' </remarks>
    Public Sub Solve(ByVal b As clsJALDATIXMatrix, ByVal x As clsJALDATIXMatrix)
        Dim j As Int32
        Dim bcol As Int32 = b.Cols()
        Dim xcol As clsJALDATIXVector = New clsJALDATIXVector()
        For j = 0 To bcol - 1
            ' Each column is solved on its own. This is why b and x may be the same matrix: a
            ' column is read in full before it is written back.
            xcol = b.Column(j)
            ' The vector overload works in place on its second argument, so the extracted column
            ' serves as both input and output.
            Solve(xcol, xcol)
            x.FillColumn(j, xcol)
        Next j
    End Sub 'solve

    ''' <summary>
    ''' Provides the inversion of the square matrix <b>A</b>.
    ''' </summary>
    ''' <param name="matInv">Store the inverse of the matrix.</param>
    ''' <remarks>
    ''' <para>The routine will result in inplace replacement of the provided
    ''' matrix <paramref name="matInv"/> with its inverse. It initializes <paramref name="matInv"/> to an identity matrix 
    ''' and uses the  <see cref="LinearAlgebra.clsNDNLLUDecomposition.Solve(clsJALDATIXMatrix, clsJALDATIXMatrix)">Solve</see> method.</para>
    ''' </remarks>
    Public Sub Inverse(ByVal matInv As clsJALDATIXMatrix)
        Dim i As Int32
        Dim j As Int32
        matInv.Resize(Rows(), Rows())
        For i = 0 To Rows() - 1
            For j = 0 To Rows() - 1
                matInv(i)(j) = 0.0
            Next j
            matInv(i)(i) = 1.0
        Next i
        ' Passing matInv as both arguments relies on the column-by-column read-then-write order of
        ' the matrix Solve.
        Me.Solve(matInv, matInv)
    End Sub 'inverse


    ''' <summary>
    ''' Returns the determinant of the matrix.
    ''' </summary>
    ''' <remarks>
    ''' <para>If the determinant is not finite (as in case of the singular matrix), the return value is zero.</para>
    ''' </remarks>
    Public Function Determinant() As Double
        Dim i As Int32
        ' The determinant is the parity sign times the product of the U diagonal, because L has a
        ' unit diagonal.
        Dim det As Double = CDbl(m_Parity)

        For i = 0 To Rows() - 1
            det *= m_LU(i)(i)
        Next i
        Return det
    End Function


    ''' <summary>
    ''' Provides the lower triangular matrix from the <strong>LU</strong> decomposition.
    ''' </summary>
    Public Function L() As clsJALDATIXMatrix
        Dim i As Int32
        Dim j As Int32
        Dim m_matL As clsJALDATIXMatrix = New clsJALDATIXMatrix(Rows(), Rows(), 0.0)

        For i = 0 To Rows() - 1
            For j = 0 To i - 1
                m_matL(i)(j) = m_LU(i)(j)
            Next j
            ' L's diagonal is implicit in the packed storage and is restored here as 1.
            m_matL(i)(i) = 1.0
        Next i

        Return m_matL
    End Function

    ''' <summary>
    ''' Provides the upper triangular matrix from the <strong>LU</strong> decomposition.
    ''' </summary>
    Public Function U() As clsJALDATIXMatrix
        Dim i As Int32
        Dim j As Int32
        Dim m_matU As clsJALDATIXMatrix = New clsJALDATIXMatrix(Rows(), Rows(), 0.0)

        For i = 0 To Rows() - 1
            ' U takes the diagonal and everything to its right. The entries below the diagonal
            ' belong to L.
            For j = i To Rows() - 1
                m_matU(i)(j) = m_LU(i)(j)
            Next j
        Next i

        Return m_matU
    End Function
#End Region 'PUBLIC METHODS

End Class 'CLASS LUDecomposition

End Namespace
