' Holds per-class true-positive counts, total counts and detection values, plus overall totals.
' The constructor creates the vectors, and the scalar totals start at zero by default.
Namespace SELTEDOR.DimensionReduction
    Public Class Statistics

        Public truePositiveCounts As clsJALDATIXVector
        Public totalClassCounts As clsJALDATIXVector
        Public conditionalDetection As clsJALDATIXVector
        Public totalTruePositiveCount As Integer
        Public totalCount As Integer
        Public totalDetection As Double

        Public Sub New()
            truePositiveCounts = New clsJALDATIXVector
            totalClassCounts = New clsJALDATIXVector
            conditionalDetection = New clsJALDATIXVector
        End Sub

    End Class
End Namespace
