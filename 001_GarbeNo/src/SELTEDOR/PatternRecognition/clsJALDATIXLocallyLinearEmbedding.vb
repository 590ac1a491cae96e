Option Explicit On 
Option Strict On
Option Infer Off

Namespace SELTEDOR.PatternRecognition

    ''' <summary>
    ''' Provides implementation of <b>Locally Linear Embedding</b> or <b>LLE</b> methodology.
    ''' </summary>
    ''' <remarks>
    ''' <para><b>LLE</b> is an unsupervised methodology of manifold learning which involves both a clustering and
    ''' an eigenvalue problem with local dense matrix representation.</para>
    ''' </remarks>
    Friend Class clsJALDATIXLocallyLinearEmbedding

#Region " ATTRIBUTES "
        ''' <summary>
        ''' The set of samples.
        ''' </summary>
        Private m_Samples As New clsJALDATIXMatrix

        ''' <summary>
        ''' The set of embedded samples.
        ''' </summary>
        Private m_Embedding As New clsJALDATIXMatrix

        ''' <summary>
        ''' Number of neighbors.
        ''' </summary>
        Private m_NumberOfNeighbors As Int32

        ''' <summary>
        ''' Dimension of embedding.
        ''' </summary>
        Private m_DimOfEmbedding As Int32
#End Region 'ATTRIBUTES

#Region " PUBLIC METHODS "
        ''' <overloads>Initilizer.</overloads>
        ''' <summary>
        ''' Creates a <see cref="clsJALDATIXLocallyLinearEmbedding">LLE</see> object and initializes the  objects.
        ''' </summary>
        ''' <param name="a">The set of samples.</param>
        ''' <param name="m">Dimension of a sample.</param>
        ''' <param name="n">Number of samples.</param>
        ''' <param name="nNeighbors">Number of neighbors.</param>
        ''' <param name="dimEmb">Dimension of the embedding.</param>
        ''' <param name="rowwise">If true (default), the input set and the embedded outputs are
        ''' rowwise oriented; columnwise otherwise.</param>
        ''' <remarks>
        ''' <para><b>note:</b> Use <see cref="Dispose">Dispose()</see> method before deleting the object.</para>
        ''' </remarks>
        Public Sub New(ByRef a As Double(), _
                       ByVal m As Int32, _
                       ByVal n As Int32, _
                       ByVal nNeighbors As Int32, _
                       ByVal dimEmb As Int32, _
                       Optional ByVal rowwise As Boolean = True)

            ' set the number of neighbors
            m_NumberOfNeighbors = nNeighbors
            ' set the internal dimension of the LLE problem
            m_DimOfEmbedding = dimEmb

            ' set the input data set
            m_Samples = New clsJALDATIXMatrix(a, m, n, rowwise, 0)

            ' initialize the embedded set
            m_Embedding = New clsJALDATIXMatrix(dimEmb, NumberOfSamples())

        End Sub 'New

        ''' <summary>
        ''' Releases memory used by the <see cref="PatternRecognition.clsJALDATIXLocallyLinearEmbedding">LLE</see> object.
        ''' </summary>
        Public Sub Dispose()
            ' empty implementation so far
        End Sub 'Dispose

        ''' <overloads>Properties</overloads>
        ''' <summary>
        ''' Returns the number of samples.
        ''' </summary>
        ''' <returns>Return the number of samples.</returns>
        Public Function NumberOfSamples() As Int32
            ' Samples are the columns of m_Samples, so the sample count is its column count.
            Return m_Samples.Cols()
        End Function

        ''' <summary>
        ''' Returns the dimension of the input data set.
        ''' </summary>
        ''' <returns>Returns the number of inputs.</returns>
        Public Function NumberOfInputs() As Int32
            Return m_Samples.Rows()
        End Function

        ''' <summary>
        ''' Returns the  <see cref="m_NumberOfNeighbors">number of neighbors</see>.
        ''' </summary>
        ''' <returns>Returns the number of neighbors.</returns>
        Public Function NumberOfNeighbors() As Int32
            Return m_NumberOfNeighbors
        End Function

        ''' <summary>
        ''' Returns the <see cref="m_DimOfEmbedding">internal demension of the LLE problem</see>.
        ''' </summary>
        Public Function DimOfEmbedding() As Int32
            Return m_DimOfEmbedding
        End Function


        ''' <summary>
        ''' Returns the <see cref="m_Embedding">embedded samples</see>.
        ''' </summary>
        ''' <returns>Return the matrix of embedded samples.</returns>
        Public Function GetEmbedding() As clsJALDATIXMatrix
            Return m_Embedding
        End Function

        ''' <summary>
        ''' Identifies the neighbors of each samples.
        ''' </summary>
        ''' <returns>Return the matrix of indeces of neighbors.</returns>
        Public Function Neighborhood() As clsJALDATIXMatrix

            Dim i As Int32
            Dim j As Int32
            Dim nSamples As Int32
            Dim nInputs As Int32
            Dim nNeigh As Int32

            nSamples = NumberOfSamples()
            nInputs = NumberOfInputs()
            nNeigh = NumberOfNeighbors()

            ' Both arrays hold nSamples squared entries. For example, 10,000 samples need 100
            ' million entries, about 800 MB for the distances plus 400 MB for the indexes.
            Dim Distances As Double() = New Double(nSamples * nSamples - 1) {}
            Dim Indexes As Int32() = New Int32(nSamples * nSamples - 1) {}

            ' compute the distances among samples
            For i = 0 To nSamples - 1
                For j = 0 To nSamples - 1
                    ' The zero self-distance makes each sample sort first in its own column.
                    If (i = j) Then
                        Distances(i * nSamples + j) = 0.0
                    ElseIf (i > j) Then
                        ' Entries with j < i were computed when row j was filled, which happens
                        ' before row i.
                        Distances(i * nSamples + j) = Distances(j * nSamples + i)
                    Else
                        Distances(i * nSamples + j) = clsJALDATIXUtility.L2Distance(m_Samples.Column(i), m_Samples.Column(j))
                    End If
                    ' Entry (i, j) records sample i. After each column is sorted, column j lists
                    ' samples in increasing distance from sample j.
                    Indexes(i * nSamples + j) = i
                Next j
            Next i

            ' sort the distances
            clsJALDATIXUtility.Sort(Distances, Indexes, nSamples, nSamples, VectorDirection.COLUMNWISE)

            ' copy the indexes of the nNeigh best neighbors
            Dim NeighIdx As clsJALDATIXMatrix = New clsJALDATIXMatrix(nNeigh, nSamples)

            For j = 0 To nSamples - 1
                ' Position 0 holds a zero distance, normally the sample itself unless a duplicate
                ' ties with it, so it is skipped. nNeigh must not exceed nSamples - 1, or the
                ' index runs past the array.
                For i = 1 To nNeigh
                    ' The result is nNeigh by nSamples. Column j holds the neighbour indices of
                    ' sample j, nearest first, stored as doubles.
                    NeighIdx(i - 1)(j) = CDbl(Indexes(i * nSamples + j))
                Next i
            Next j

            ' clean the memory
            Distances = Nothing
            Indexes = Nothing

            ' return the result
            Return NeighIdx
        End Function
#End Region 'PUBLIC METHODS 

    End Class


End Namespace
