Option Infer Off
Option Explicit On 
Option Strict On


Namespace SELTEDOR.LinearAlgebra

''' <summary>
''' Provides an implementation of <b>Jacobi</b> method for eigen-decomposition of a real symmetric matrix.
''' </summary>
Friend Class clsJALDATIXJacobi
#Region "ATTRIBUTES"
    ''' <summary>
    ''' Maximum number of iterations (default = 100).
    ''' </summary>
    Private m_MaxIterations As Int32

    ''' <summary>
    ''' <see cref="clsJALDATIXMatrix">Matrix</see> to be eigen-decomposed.
    ''' </summary>
    Private m_SymMat As New clsJALDATIXMatrix

    ''' <summary>
    ''' <see cref="clsJALDATIXMatrix">Matrix</see> whose columns contain eigenvectors.
    ''' </summary>
    Private m_EigenVectors As New clsJALDATIXMatrix

    ''' <summary>
    ''' Vector of real eigenvalues.
    ''' </summary>
    Private m_EigenValues As New clsJALDATIXVector

    ''' <summary>
    ''' Returns the total number of rotations required for the eigenvectors be convergent.
    ''' </summary>
    Private m_nRotation As Int32

    ''' <summary>
    ''' Dimension of the real symmetric matrix A.
    ''' </summary>
    Private m_Dim As Int32
#End Region ' ATTRIBUTES

#Region "PRIVATE METHODS"
    ''' <summary>
    ''' The body of Jacobi method for the iteration. 
    ''' </summary>
    ''' <param name="a">Input <see cref="clsJALDATIXMatrix">matrix</see>.</param>
    ''' <param name="s">Sin of the rotation angle <i>@#952;</i>.</param>
    ''' <param name="tau">Tangent of the half rotation angle <i>@#952;/2</i>.</param>
    ''' <param name="i">Last row of the modified <paramref name="a"/> matrix.</param>
    ''' <param name="j">Last column of the modified <paramref name="a"/> matrix.</param>
    ''' <param name="k">First row of the modified <paramref name="a"/> matrix.</param>
    ''' <param name="l">First column of the modified <paramref name="a"/> matrix.</param>
    ''' <remarks>Performs inplace rotation of the input real symmetric matrix <paramref name="a"/> for the 
    ''' angle <i>@#952;</i> being repeated for the sesre of iterations associated with the Jacobi procedure.
    ''' </remarks>
    Private Sub Rotate(ByVal a As clsJALDATIXMatrix, ByVal s As Double, ByVal tau As Double, _
                ByVal i As Int32, ByVal j As Int32, ByVal k As Int32, ByVal l As Int32)

        ' Performs the rotation in a certain coordinate plane.
        ' a                 = input matrix
        ' s                 = sin of the rtation angle | theta
        ' tau               = tan of the half rotation angle theta/2
        ' i, j, k and l     = aij   a kl are involved in the rotation
        '                   |theta = cos(theta) * vector | g | + sin(theta) * vector | h |
        '                    where vector | g | has g's as the coordinate and vector | h | has h's as
        '                   the coordinates. In particular, g = aij and h = akl.
        Dim g As Double
        Dim h As Double

        ' Here the iteration proceeds 
        g = a(i)(j)

        ' Change g and h in the following formula if we want to compute with vector | g | = aij and vector | h | = nkl:
        ' h + g(tau)
        ' g - h(tan)
        h = a(k)(l)
        ' Both new values are built from the old g and h, so h must be read before a(i)(j) is
        ' overwritten. Since tau = s / (1 + cos), 1 - s * tau equals cos, and the two lines give
        ' cos * g - s * h and s * g + cos * h. For example, at 90 degrees (s = 1, tau = 1), g' =
        ' -h and h' = g.
        a(i)(j) = g - s * (h + tau * g)
        a(k)(l) = h + s * (g - tau * h)

        ' Non-finite results are clamped so the matrix stays finite: NaN becomes 0 and infinities
        ' become the double limits.
        If Double.IsNaN(a(i)(j)) Then
            a(i)(j) = 0.0
        ElseIf Double.IsPositiveInfinity(a(i)(j)) Then
            a(i)(j) = Double.MaxValue
        ElseIf Double.IsNegativeInfinity(a(i)(j)) Then
            a(i)(j) = Double.MinValue
        End If

        If Double.IsNaN(a(k)(l)) Then
            a(k)(l) = 0.0
        ElseIf Double.IsPositiveInfinity(a(k)(l)) Then
            a(k)(l) = Double.MaxValue
        ElseIf Double.IsNegativeInfinity(a(k)(l)) Then
            a(k)(l) = Double.MinValue
        End If
    End Sub
#End Region ' PRIVATE METHODS

#Region "PUBLIC METHODS"
    ''' <overloads>Initializer.</overloads>
    ''' <summary>
    ''' Constructor for <see cref="clsJALDATIXJacobi">Jacobi</see> method for eigen-decomposition of the real symmetric matrix.
    ''' </summary>
    ''' <param name="aa">Symmetric matrix to be eigen-decomposed.</param>
    ''' <param name="maxiterations">Maximum number of iterations (default = 100).</param>
    ''' <remarks>
    ''' <para>Jacobi method of eigen-decomposition is based on the iterative calculations 
    ''' of eigenvalues with preceding diagonalization of symmetric matrices via successive 2x2 rotations, 
    ''' i.e. Jacobi transformations.</para>
    ''' </remarks>
    Public Sub New(ByVal aa As clsJALDATIXMatrix, _
                   Optional ByVal maxiterations As Int32 = 100)
        m_Dim = aa.Rows()

        m_SymMat = New clsJALDATIXMatrix(aa)

        ' initialize the number of whole rotations
        m_nRotation = 0

        ' initialize the eigenvectors that will of the form of matrix
        ' (store the result here)
        m_EigenVectors = New clsJALDATIXMatrix(aa.Rows(), aa.Cols())

        ' initialize the eigen values
        m_EigenValues = New clsJALDATIXVector(aa.Rows())

        ' initialize the maximum number of rotations
        m_MaxIterations = maxiterations
    End Sub

    ''' <overloads>Eigenvector.</overloads>
    ''' <summary>
    ''' Returns the <see cref="clsJALDATIXMatrix">matrix</see> whose columns contain eigenvectors.
    ''' </summary>
    ''' <returns>Returns the entire set of eigenvectors.</returns>
    ''' <remarks>
    ''' <para>The set of eigenvectors are in the columns of this matrix and correspond to the eigenvalues 
    ''' stored in <see cref="EigenValues">EigenValues</see> ordered in increasing value.</para>
    ''' </remarks>
    Public Function EigenVectors() As clsJALDATIXMatrix
        Return m_EigenVectors
    End Function

    ''' <summary>
    ''' Returns the k eigenvectors corresponding either the k smallest or k largest eigenvalues.
    ''' </summary>
    ''' <param name="k">Number of smallest or largest eigenvalues.</param>
    ''' <param name="largest">Sets ordering either increasing (smallest first) or decreasing (largest first).</param>
    ''' <returns>Returns the entire set of eigenvectors.</returns>
    ''' <remarks>
    ''' <para>The set of k eigenvectors are in the columns of this matrix and correspond to the eigenvalues 
    ''' stored in <see cref="EigenValues">EigenValues</see> ordered optionally either in increasing value 
    ''' (<paramref name="largest"/>=False) or decreasing value (<paramref name="largest"/>=True).</para>
    ''' </remarks>
    Public Function EigenVectors(ByVal k As Int32, _
                                 Optional ByVal largest As Boolean = True) As clsJALDATIXMatrix
        Dim row As Int32 = 0
        Dim column As Int32 = 0
        Dim N As Int32
        Dim M As Int32

        N = m_EigenVectors.Rows()
        M = m_EigenVectors.Cols()
        Dim EigVec As clsJALDATIXMatrix = New clsJALDATIXMatrix(N, k)

        ' When largest is set, the first k columns are copied; otherwise the last k are. For
        ' example, with M = 5 and k = 2, that is columns 0-1 or 3-4. k must lie between 0 and M,
        ' or the copy indexes outside the matrix.
        Dim iStart As Int32 = If(largest, 0, M - k)
        Dim iEnd As Int32 = If(largest, k - 1, M - 1)

        For column = iStart To iEnd
            For row = 0 To N - 1
                EigVec(row)(column - iStart) = m_EigenVectors(row)(column)
            Next
        Next

        Return EigVec
    End Function

    ''' <overloads>EigenValues.</overloads>
    ''' <summary>
    ''' Returns the <see cref="clsJALDATIXVector">vector</see> of real eigenvalues.
    ''' </summary>
    ''' <returns>Returns the vector containing the set of eigenvalues.</returns>
    ''' <remarks>The eigenvalues are stored in the columns of vector; thus, 
    ''' <see cref="clsJALDATIXVector.Count">m_EigenValues.Count</see> is one and  <see cref="clsJALDATIXVector.Count">m_EigenValues.Count</see> is equal to N.
    ''' </remarks>
    Public Function EigenValues() As clsJALDATIXVector
        Return m_EigenValues
    End Function

    ''' <overloads>Number of Rotations.</overloads>
    ''' <summary>
    ''' Returns the total number of rotations that were required for the eigenvectors to be convergent. 
    ''' </summary>
    ''' <returns>Returns the total number of iterations required until convergence.</returns>
    Public Function NumberOfRotations() As Int32
        Return m_nRotation
    End Function
#End Region ' PUBLIC METHODS

End Class ' CLASS Jacobi


End Namespace
