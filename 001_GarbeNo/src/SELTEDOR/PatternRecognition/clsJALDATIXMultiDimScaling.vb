' Holds the samples and settings for a multidimensional scaling projection and sizes its working
' buffers. The constructor copies the sample block and records its shape. Initialization then
' allocates two pairwise buffers in packed triangular form, sized through SizeOfOffTriangle and
' IndexOfIJ, plus a flat projection buffer, which GetProjection wraps as a matrix. Initialization
' must run before GetProjection, because the constructor leaves every result buffer Nothing.
' SimilarityIJ picks correlation, L2 or L1 distance by a SimilarityMeasures value, and the
' simulated annealing settings are only stored and returned here.
Option Strict On
Option Explicit On
Imports GarbeNo.SELTEDOR.DimensionReduction
Imports GarbeNo.SELTEDOR.NOptimization
Namespace SELTEDOR.PatternRecognition
Friend Class clsJALDATIXMultiDimScaling
    Private m_SimilarityType As SimilarityMeasures

    Private m_NumberOfInputs As Integer
    Private m_NumberOfSamples As Integer
    Private m_Samples As Double()

    ''' <summary>
    ''' Holds one value per unordered pair of samples, addressed through IndexOfIJ, and is sized
    ''' N(N-1)/2 by Initialization.
    ''' </summary>
    Private m_SimilarityMatrix As Double()
    Private m_DimOfProjection As Integer
    ''' <summary>
    ''' Flat buffer of NumberOfSamples times DimOfProjection values, allocated only by
    ''' Initialization.
    ''' </summary>
    Private m_MDSProjection As Double()
    Private m_MDSSimilarityMatrix As Double()

    'parameters for simulated annealing
    Private m_SASeed As Integer

    Private m_SAMovesPerTemp As Integer
    Private m_SAMaxIterations As Integer
    Private m_SATerminationType As TerminationType
    Public Property SimilarityType() As SimilarityMeasures
        Get
            SimilarityType = m_SimilarityType
        End Get
        Set(ByVal value As SimilarityMeasures)
            m_SimilarityType = value
        End Set
    End Property
    Public Property SASeed() As Integer
        Get
            SASeed = m_SASeed
        End Get
        Set(ByVal value As Integer)
            m_SASeed = value
        End Set
    End Property
    Public Property SAMovesPerTemp() As Integer
        Get
            SAMovesPerTemp = m_SAMovesPerTemp
        End Get
        Set(ByVal value As Integer)
            m_SAMovesPerTemp = value
        End Set
    End Property
    Public Property SAMaxIterations() As Integer
        Get
            SAMaxIterations = m_SAMaxIterations
        End Get
        Set(ByVal value As Integer)
            m_SAMaxIterations = value
        End Set
    End Property
    Public Property SATerminationType() As TerminationType
        Get
            SATerminationType = m_SATerminationType
        End Get
        Set(ByVal value As TerminationType)
            m_SATerminationType = value
        End Set
    End Property
    Public Property NumberOfInputs() As Integer
        Get
            NumberOfInputs = m_NumberOfInputs
        End Get
        Set(ByVal value As Integer)
            m_NumberOfInputs = value
        End Set
    End Property
    Public Property NumberOfSamples() As Integer
        Get
            NumberOfSamples = m_NumberOfSamples
        End Get
        Set(ByVal value As Integer)
            m_NumberOfSamples = value
        End Set
    End Property
    Public Property DimOfProjection() As Integer
        Get
            DimOfProjection = m_DimOfProjection
        End Get
        Set(ByVal value As Integer)
            m_DimOfProjection = value
        End Set
    End Property
    Public Function GetProjection() As clsJALDATIXMatrix
        ' Reads m_MDSProjection with the current NumberOfSamples and DimOfProjection, so those
        ' properties must still match the values used when Initialization sized the buffer.
        GetProjection = New clsJALDATIXMatrix(m_MDSProjection, NumberOfSamples, DimOfProjection, False, 0)
    End Function
    Public Sub New(ByRef samples() As Double, ByVal nRows As Integer, ByVal nCols As Integer, ByVal nProjectDim As Integer)
        MyBase.New()
        ' m_Samples is sized to exactly nRows*nCols entries before CopyVector fills it.
        ReDim m_Samples(nRows * nCols - 1)
        clsJALDATIXUtility.CopyVector(m_Samples, samples, nRows * nCols, 0, 0)

        m_NumberOfSamples = nRows
        m_NumberOfInputs = nCols
        m_DimOfProjection = nProjectDim
        m_SimilarityMatrix = Nothing
        m_MDSProjection = Nothing
        m_MDSSimilarityMatrix = Nothing
        m_SASeed = 0
    End Sub
    Public Sub Dispose()
        If (Not m_Samples Is Nothing) Then
            m_Samples = Nothing
        End If

        If (Not m_SimilarityMatrix Is Nothing) Then
            m_SimilarityMatrix = Nothing
        End If

        If (Not m_MDSProjection Is Nothing) Then
            m_MDSProjection = Nothing
        End If
        If (Not m_MDSSimilarityMatrix Is Nothing) Then
            m_MDSSimilarityMatrix = Nothing
        End If
    End Sub
    Public Function SimilarityIJ(ByRef point1() As Double, ByRef point2() As Double, ByVal nDim As Integer, Optional ByVal point1Offset As Integer = 0, Optional ByVal point2Offset As Integer = 0) As Double
        ' Passes the SimilarityType property, so a value outside the three handled measures gets
        ' -1 from the shared overload.
        SimilarityIJ = SimilarityIJ(point1, point2, nDim, Me.m_SimilarityType, point1Offset, point2Offset)
    End Function
    Private Sub SizeOfOffTriangle(ByRef sizeOfOT As Integer)
        ' IndexOfIJ(N-1, N-1) is (N-1)(N-2)/2 + N-1 = N(N-1)/2, the number of unordered pairs; for
        ' N = 4 that is 3 + 3 = 6.
        sizeOfOT = IndexOfIJ(NumberOfSamples - 1, NumberOfSamples - 1)
    End Sub
    Public Shared Function SimilarityIJ(ByRef point1() As Double, ByRef point2() As Double, ByVal nDim As Integer, ByVal similarityType As Integer, Optional ByVal point1Offset As Integer = 0, Optional ByVal point2Offset As Integer = 0) As Double
        Select Case (similarityType)
            Case SimilarityMeasures.Correlation
                SimilarityIJ = clsJALDATIXUtility.Correlation(point1, point2, nDim, point1Offset, point2Offset)
            Case SimilarityMeasures.L2DISTANCE
                SimilarityIJ = clsJALDATIXUtility.L2Distance(point1, point2, nDim, point1Offset, point2Offset)
            Case SimilarityMeasures.L1DISTANCE
                SimilarityIJ = clsJALDATIXUtility.L1Distance(point1, point2, nDim, point1Offset, point2Offset)
            Case Else
                ' Unrecognised measure values give -1 rather than an exception.
                SimilarityIJ = -1.0#
        End Select
    End Function
    ''' <summary>
    ''' Puts the larger index first and packs the strictly lower triangle row by row: slot =
    ''' big(big-1)/2 + small. It is symmetric, e.g. (3,1) and (1,3) both give 3 + 1 = 4, and for
    ''' distinct indices in 0..N-1 the slots run from 0 to N(N-1)/2 - 1.
    ''' </summary>
    Public Function IndexOfIJ(ByVal i As Integer, ByVal j As Integer) As Integer
        If i < j Then
            ' j(j-1) is always even, so dividing by 2.0 is exact before CInt.
            IndexOfIJ = CInt((j * (j - 1) / 2.0) + i)
        Else
            IndexOfIJ = CInt((i * (i - 1) / 2.0) + j)
        End If
    End Function

    Public Function Initialization() As ProjectionRC
        Dim nSizeOfTri As Integer
        ' Always reports Success; with one or zero samples the triangle size works out to 0 and
        ' both pairwise buffers become empty arrays.
        Initialization = ProjectionRC.Success
        SizeOfOffTriangle(nSizeOfTri)
        If Not m_SimilarityMatrix Is Nothing Then
            m_SimilarityMatrix = Nothing
        End If
        ReDim m_SimilarityMatrix(nSizeOfTri - 1)
        If Not m_MDSSimilarityMatrix Is Nothing Then
            m_MDSSimilarityMatrix = Nothing
        End If
        ReDim m_MDSSimilarityMatrix(nSizeOfTri - 1)
        If Not m_MDSProjection Is Nothing Then
            m_MDSProjection = Nothing
        End If
        ReDim m_MDSProjection(NumberOfSamples * DimOfProjection - 1)
    End Function

End Class
End Namespace
