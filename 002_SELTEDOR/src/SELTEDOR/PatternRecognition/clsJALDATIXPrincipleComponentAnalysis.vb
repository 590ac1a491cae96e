' Computes a principal component projection for a block of row-major samples. The constructor
' copies the samples into a matrix and stores their column means. GetEigens then decomposes the
' sample covariance matrix with a Jacobi solver and keeps its eigenvectors and eigenvalues. The
' GetTransformedData overloads subtract the stored means and multiply by the leading eigenvector
' columns, so GetEigens must run before any transform. The component count set through
' SetNumberOfComponents is used whenever a method is passed 0.
Namespace SELTEDOR.PatternRecognition
Friend Class clsJALDATIXPrincipleComponentAnalysis
    Private m_NumberOfComponents As Integer
    Private m_EigenVectors As New clsJALDATIXMatrix
    'eigen values are sorted from high to low
    Private m_EigenValues As New clsJALDATIXVector
    Private m_Samples As New clsJALDATIXMatrix
    Private m_Mean As New clsJALDATIXMatrix

    ''' <summary>
    ''' samples must hold nRows*nCols values, with sample i starting at i*nCols. The component count
    ''' starts at nCols, meaning all components are kept.
    ''' </summary>
    Public Sub New(ByVal nRows As Integer, ByVal nCols As Integer, ByVal samples() As Double)

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim sum As Double = 0

        m_NumberOfComponents = nCols

        m_Samples.InitializeMatrix(nRows, nCols)
        For i = 0 To nRows - 1
            For j = 0 To nCols - 1
                m_Samples(i)(j) = samples(i * nCols + j)
            Next
        Next

        m_Mean.InitializeMatrix(1, nCols)
        For j = 0 To nCols - 1
            sum = 0
            For i = 0 To nRows - 1
                sum += m_Samples(i)(j)
            Next
            ' Column mean: for example, column values 1, 2 and 6 give 3. With nRows 0 this divides
            ' 0 by 0 and gives NaN.
            m_Mean(0)(j) = sum / nRows
        Next


    End Sub
    Public Function GetEigens(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As SELTEDOR.DimensionReduction.ProjectionRC

        Dim result As SELTEDOR.DimensionReduction.ProjectionRC = SELTEDOR.DimensionReduction.ProjectionRC.Success
        Dim covMatrix As clsJALDATIXMatrix
        Dim Jac As SELTEDOR.LinearAlgebra.clsJALDATIXJacobi

        covMatrix = clsJALDATIXUtility.CovarianceMatrix(m_Samples, False)

        Jac = New SELTEDOR.LinearAlgebra.clsJALDATIXJacobi(covMatrix, 100)

        result = Jac.PerformRotations(threadController, progressDelegate)

        ' The eigen results are copied whatever code PerformRotations returns, so callers must
        ' check the returned code before using them.
        m_EigenVectors.CopyFrom(Jac.EigenVectors)
        m_EigenValues.CopyFrom(Jac.EigenValues, 0)

        Return result
    End Function
    Public Function MeanVector() As clsJALDATIXMatrix

        Return m_Mean

    End Function
    ''' <summary>
    ''' Keeps every row and eigenvector columns 0 to numberOfComponents-1. With 5 inputs and 2
    ''' components it is 5-by-2, so each transformed sample gets 2 values.
    ''' </summary>
    Public Function TransformationMatrix(Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix

        If (numberOfComponents = 0) Then
            numberOfComponents = m_NumberOfComponents
        End If

        Return m_EigenVectors.SubMatrix(0, 0, m_EigenVectors.Rows - 1, numberOfComponents - 1)

    End Function
    ''' <summary>
    ''' Centres the given samples with the mean of the constructor's samples, not their own, so new
    ''' data is shifted the same way as the training data.
    ''' </summary>
    Public Function GetMeanAdjustedSamples(ByVal samples As clsJALDATIXMatrix) As clsJALDATIXMatrix

        Dim ones As clsJALDATIXMatrix

        ones = New clsJALDATIXMatrix(samples.Rows, 1, 1)

        Return samples - ones * m_Mean

    End Function
    Public Function GetTransformedData(Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix

        ' Transforms a copy of the stored training samples.
        Return GetTransformedData(New clsJALDATIXMatrix(m_Samples), numberOfComponents)

    End Function
    Public Function GetTransformedData(ByVal samples As clsJALDATIXMatrix, Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix

        Dim MAdjSamples As SELTEDOR.clsJALDATIXMatrix

        MAdjSamples = GetMeanAdjustedSamples(samples)
        Return MAdjSamples * TransformationMatrix(numberOfComponents)

    End Function
    ''' <summary>
    ''' a is read as nRows samples, each as wide as the eigenvector matrix has rows, which is the
    ''' input width used in training.
    ''' </summary>
    Public Function GetTransformedData(ByVal a() As Double, ByVal nRows As Integer, Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix

        Dim nCols As Integer
        Dim aMat As clsJALDATIXMatrix

        nCols = m_EigenVectors.Rows
        aMat = New clsJALDATIXMatrix(a, nRows, nCols, False, 0)

        Return GetTransformedData(New clsJALDATIXMatrix(aMat), numberOfComponents)

    End Function
    Public Function GetNumberOfComponents() As Integer
        Return m_NumberOfComponents
    End Function
    Public Sub SetNumberOfComponents(ByVal numberOfComponents As Integer)
        ' Changes only the default that is used when 0 is passed to the transform methods.
        m_NumberOfComponents = numberOfComponents
    End Sub
End Class
End Namespace
