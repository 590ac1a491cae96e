' Holds one cluster: its attribute vector, per-class count and probability vectors, a prediction,
' a total count and a cluster number. The default constructor starts the vectors new and the
' numbers at zero.
Namespace SELTEDOR.DimensionReduction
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
            prediction = 0.0
            totalCount = 0
            clusterNumber = 0
        End Sub

        ''' <summary>
        ''' Builds each vector as a new object from the source's vector, so the copy does not share
        ''' vector instances with copyCluster. Passing Nothing throws when its fields are read.
        ''' </summary>
        Public Sub New(ByVal copyCluster As Cluster)
            attributeVector = New clsJALDATIXVector(copyCluster.attributeVector)
            classCountVector = New clsJALDATIXVector(copyCluster.classCountVector)
            classProbVector = New clsJALDATIXVector(copyCluster.classProbVector)
            prediction = copyCluster.prediction
            totalCount = copyCluster.totalCount
            clusterNumber = copyCluster.clusterNumber
        End Sub

    End Class
End Namespace
