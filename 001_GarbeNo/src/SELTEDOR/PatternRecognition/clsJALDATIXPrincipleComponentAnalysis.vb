' Stores a sample matrix with its column means and projects samples onto the leading columns of
' m_EigenVectors. The constructor unpacks a flat row-major array and computes the mean row. Each
' GetTransformedData overload subtracts that mean through GetMeanAdjustedSamples and multiplies by
' TransformationMatrix. m_NumberOfComponents starts at the column count and is used whenever zero
' components are requested.
Option Strict On
Option Explicit On

Namespace SELTEDOR.PatternRecognition
Friend Class clsJALDATIXPrincipleComponentAnalysis
    Private m_NumberOfComponents As Integer
    Private m_EigenVectors As New clsJALDATIXMatrix
    Private m_EigenValues As New clsJALDATIXVector
    Private m_Samples As New clsJALDATIXMatrix
    Private m_Mean As New clsJALDATIXMatrix
    Public Sub New(ByVal nRows As Integer, ByVal nCols As Integer, ByVal samples() As Double)
        Dim r As Integer = 0
        Dim c As Integer = 0
        Dim nsum As Double = 0.0#

        m_NumberOfComponents = nCols
        m_Samples.InitializeMatrix(nRows, nCols)
        For r = 0 To nRows - 1
            For c = 0 To nCols - 1
                ' Flat index r*nCols + c reads the array row by row; with 3 columns, element 4
                ' lands at row 1, column 1.
                m_Samples(r)(c) = samples(r * nCols + c)
            Next
        Next
        m_Mean.InitializeMatrix(1, nCols)
        'compute mean vector
        For c = 0 To nCols - 1
            nsum = 0.0#
            For r = 0 To nRows - 1
                nsum += m_Samples(r)(c)
            Next
            ' Floating division, so nRows of zero gives NaN means rather than an exception.
            m_Mean(0)(c) = nsum / nRows
        Next
    End Sub
    Public Function MeanVector() As clsJALDATIXMatrix
        MeanVector = m_Mean
    End Function
    Public Function TransformationMatrix(Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix
        If numberOfComponents = 0 Then
            numberOfComponents = m_NumberOfComponents
        End If
        ' Keeps every row and columns 0 through numberOfComponents-1, so k components give a Rows
        ' by k block.
        TransformationMatrix = m_EigenVectors.SubMatrix(0, 0, m_EigenVectors.Rows - 1, numberOfComponents - 1)
    End Function
    Public Function GetMeanAdjustedSamples(ByVal samples As clsJALDATIXMatrix) As clsJALDATIXMatrix
        ' A column of ones times the 1 by nCols mean row repeats the mean on every row; for mean
        ' [2, 5], each sample row has 2 and 5 subtracted.
        Dim vOne As New clsJALDATIXMatrix(samples.Rows, 1, 1.0#)
        GetMeanAdjustedSamples = samples - (vOne * m_Mean)
    End Function
    Public Overloads Function GetTransformedData(Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix
        GetTransformedData = GetTransformedData(New clsJALDATIXMatrix(m_Samples), numberOfComponents)
    End Function
    Public Overloads Function GetTransformedData(ByVal samples As clsJALDATIXMatrix, Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix
        Dim samplesMeanZero As clsJALDATIXMatrix 'mean adjusted samples
        samplesMeanZero = GetMeanAdjustedSamples(samples)
        GetTransformedData = samplesMeanZero * TransformationMatrix(numberOfComponents)
    End Function
    Public Overloads Function GetTransformedData(ByVal a() As Double, ByVal nRows As Integer, Optional ByVal numberOfComponents As Integer = 0) As clsJALDATIXMatrix
        Dim nRank As Integer = m_EigenVectors.Rows
        ' The column count is the number of rows of m_EigenVectors, so a must hold nRows samples
        ' of that many values each.
        Dim samples As New clsJALDATIXMatrix(a, nRows, nRank, False, 0)
        GetTransformedData = GetTransformedData(New clsJALDATIXMatrix(samples), numberOfComponents)
    End Function
    Public Function GetNumberOfComponents() As Integer
        GetNumberOfComponents = m_NumberOfComponents
    End Function
    Public Sub SetNumberOfComponents(ByVal numberOfComponents As Integer)
        m_NumberOfComponents = numberOfComponents
    End Sub
End Class
End Namespace
