' Plain data holders with public fields: attribute settings with a bounds vector, a cluster's
' attribute, class-count and class-probability vectors with its prediction, detection statistics,
' and an input set paired with an objective value. Each constructor allocates fresh empty vectors,
' so no vector field starts as Nothing.
Namespace SELTEDOR.DimensionReduction
Public Class AttributeDefinition
    Public numberOfLags As Integer
    Public numberOfIntervals As Integer
    Public isAnalog As Boolean
    Public discretizationType As DiscretizationType
    Public vAToDBounds As clsJALDATIXVector

    ''' <summary>
    ''' Only vAToDBounds is allocated here. numberOfLags and numberOfIntervals start at 0, isAnalog
    ''' at False, and discretizationType at its zero value.
    ''' </summary>
    Public Sub New()
        vAToDBounds = New clsJALDATIXVector

    End Sub
End Class

Public Class Cluster
    Public attributeVector As clsJALDATIXVector
    Public classCountVector As clsJALDATIXVector
    Public classProbVector As clsJALDATIXVector
    Public prediction As Double
    Public totalCount As Integer
    Public clusterNumber As Integer

    Public Sub New()
        attributeVector = New clsJALDATIXVector
        classCountVector = New clsJALDATIXVector
        classProbVector = New clsJALDATIXVector
        ' These assignments match the language defaults, so a new cluster has empty vectors, a
        ' prediction of 0.0 and cluster number 0.
        prediction = 0.0
        totalCount = 0
        clusterNumber = 0

    End Sub

    ''' <summary>
    ''' Each vector field gets a new clsJALDATIXVector built from the source's, so no vector object
    ''' is shared with copyCluster. copyCluster must not be Nothing.
    ''' </summary>
    Public Sub New(ByVal copyCluster As Cluster)
        attributeVector = New clsJALDATIXVector(copyCluster.attributeVector)
        classCountVector = New clsJALDATIXVector(copyCluster.classCountVector)
        classProbVector = New clsJALDATIXVector(copyCluster.classProbVector)
        ' Scalars are copied by value, so later changes to either cluster's counts or prediction
        ' stay separate.
        prediction = copyCluster.prediction
        totalCount = copyCluster.totalCount
        clusterNumber = copyCluster.clusterNumber

    End Sub
End Class

Public Class Statistics
    Public truePositiveCounts As clsJALDATIXVector
    Public totalClassCounts As clsJALDATIXVector
    Public conditionalDetection As clsJALDATIXVector
    Public totalTruePositiveCount As Integer
    Public totalCount As Integer
    Public totalDetection As Double

    ''' <summary>
    ''' Allocates the three vectors but leaves totalTruePositiveCount, totalCount and totalDetection
    ''' at their zero defaults.
    ''' </summary>
    Public Sub New()
        truePositiveCounts = New clsJALDATIXVector
        totalClassCounts = New clsJALDATIXVector
        conditionalDetection = New clsJALDATIXVector
    End Sub
End Class

Public Class InputSetObjective
    Public inputSet As clsJALDATIXVector
    Public objectiveValue As Double

    ''' <summary>
    ''' objectiveValue is left at 0.0 until the caller sets it.
    ''' </summary>
    Public Sub New()
        inputSet = New clsJALDATIXVector
    End Sub
End Class
End Namespace
