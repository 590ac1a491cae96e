Option Explicit On

Imports System.Math
Imports GarbeNo.SELTEDOR.DimensionReduction

Namespace SELTEDOR.DimensionReduction
''' <summary>
''' IO for finite discrete form for given supervised problems
''' </summary>
Public Class clsJALDATIXInputSelection
#Region " Member Variables"

    Private m_ObjectiveType As ObjectiveType            ' Type of objective to use for input selection

    Private m_ProblemType As ProblemType                ' Type for current problem, such as classification or regression

    Private m_PerformanceBase As DataSetType            ' Type of dataset to use for choosing the optimum input set

    Private m_SearchType As SearchAlgorithmType         ' Search algroithm type to use

    Private m_StopCriteria As StopCriteriaType

    Private m_vChosenInputs As New clsJALDATIXVector        ' Vector of chosen input numbers (index)

    ''' <summary>
    ''' The search adds one entry per accepted step, and GetOptimalInputSet picks the highest
    ''' objective among them. Each search clears it first.
    ''' </summary>
    Private m_InputSelectionPath As New List(Of InputSetObjective)

    Private m_vAttributeDefinitions As New List(Of AttributeDefinition) ' Vector holding defnitions of each input - number of lags, analog o binary, ...

    Private m_iNumberOfDesiredOutputs As Integer        ' Number of desired outputs

    Private m_iNumberOfRecords As Integer               ' Number of records in the dataset

    ''' <summary>
    ''' Input j of record i lives at j * numRecords + i. With 3 inputs and 100 records, input 2 of
    ''' record 5 is element 205. SetDataSet builds this layout from the caller's row-major data.
    ''' </summary>
    Private m_dblInputArray As Double()                 ' Array holding the input data - it is in column major format,
                                                        ' Each column consists of a single dimension over all examples
                                                        ' Each row represent nearby dimensions for an example

    Private m_dblDesiredOutputArray As Double()         ' Array holding the output data - it is in column major format,

    ''' <summary>
    ''' There is one tag per record. ClusterTableGenerate and the searches read it for every record,
    ''' so a SetDataSetTag call must come after SetDataSet and before any table is generated.
    ''' </summary>
    Private m_DataSetTag As Int32()                     ' Array of tags to uniquely identify the dataset for each record.
                                                        ' 0 - Training, 1 - CV, 2 - Test

    Private m_TrainClusterTable As New List(Of Cluster) ' Training Cluster Table

    Private m_CVClusterTable As New List(Of Cluster)    ' CV Cluster Table

    Private m_TestClusterTable As New List(Of Cluster)  ' Test Cluster Table

    Private m_ClusterTable As New List(Of Cluster)
#End Region


#Region "Cluster Table Functionality"

#Region "Generation/Update Methods"
    ''' <summary>
    ''' Generate a Cluster Table of the form (Attribute, Count, CDProb, UDProb)
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="dst">Dataset to generate the cluster table for</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableGenerate(ByVal clusterTable As List(Of Cluster), ByVal dst As DataSetType) As Integer
        Dim i As Integer = 0        ' Current Record Number
        Dim j As Integer = 0        ' Current Attribute
        Dim k As Integer = 0        ' Current Lag
        Dim result As Integer       ' Result of the cluster table operations
        Dim numRecs As Integer      ' Number of Records in the data set
        Dim numInputs As Integer    ' Number of Inputs in the data set
        Dim numlags As Integer      ' Maximum number of lags
        Dim numExpandedInputs As Integer ' Number of Expanded Inputs
        Dim numDesiredOutputs As Integer ' Number of Desired Outputs
        Dim attributeVector As List(Of Double)
        Dim attribute As Integer        ' Current binned attribute value for analog attributes
        Dim aToDBound As Integer                ' Bound for the attribute to be used for placing in the bin
        Dim firstTime As Boolean                ' First Time flag to check if the current attribute vector does not exist in the clusterTable
        Dim totalClassCount As Double           ' Total class counts over the classes
        Dim currentCluster As Cluster           ' Current Cluster
        Dim numLagIter As Integer               ' Current number of lags being processed (less than numLags due to limited samples at earlier iterations

        ' Variable iniitalization
        result = 0
        numRecs = GetNumberOfRecords()
        numInputs = GetNumberOfInputs()
        numExpandedInputs = GetNumberOfExpandedInputs()
        numDesiredOutputs = GetNumberOfDesiredOutputs()
        ' The record loop starts at numlags - 1. That way every lag k up to numlags - 1 reads
        ' index i - k inside the same attribute column and never the previous column. With a
        ' maximum of 3 lags, records 0 and 1 produce no cluster whatever their tag.
        numlags = GetMaxNumberOfLags()
        attributeVector = New List(Of Double)
        attribute = 0
        aToDBound = 0
        firstTime = False
        totalClassCount = 0.0
        currentCluster = New Cluster
        currentCluster.attributeVector.Resize(numExpandedInputs, False)
        currentCluster.classCountVector.Resize(numDesiredOutputs, False)
        currentCluster.classProbVector.Resize(numDesiredOutputs, False)

        ' Start processing for each example
        For i = numlags - 1 To numRecs - 1
            ' Only proceed if the record is assigned to the dataset type being processed
            If m_DataSetTag(i) = CInt(dst) Then
                ' Start a new attribute vector for the current record
                attributeVector = New List(Of Double)
                ' Start encoding attributes
                ' Cycle through attributes
                For j = 0 To numInputs - 1
                    ' Each attribute contributes numberOfLags entries, lag 0 first. The expanded
                    ' index of attribute j, lag k is the sum of the lags of attributes 0..j-1 plus
                    ' k. With lags 2, 1 and 3, attribute 2 at lag 1 sits at expanded index 4.
                    ' Search tags and derived tables use these expanded indexes.
                    numLagIter = Attributes(j).numberOfLags
                    ' Cycle through lags
                    For k = 0 To numLagIter - 1
                        If (Attributes(j).isAnalog) Then
                            ' Look up the bin number if the attribute is analog
                            attribute = Attributes(j).vAToDBounds.UpperBound(m_dblInputArray(j * numRecs + i - k), 0, -1)
                            ' Add it to the attributeVector
                            attributeVector.Add(attribute)
                        Else
                            ' If its binary, add it anyway
                            attributeVector.Add(m_dblInputArray(j * numRecs + i - k))
                        End If
                    Next
                Next

                ' Assign the attributevector to the cluster
                currentCluster.attributeVector = New clsJALDATIXVector(attributeVector)

                ' Now encode the output
                For k = 0 To numDesiredOutputs - 1
                    ' Add to the class count vector
                    currentCluster.classCountVector(k) = m_dblDesiredOutputArray(k * numRecs + i)
                Next

                ' Incorporate the cluster into the table.
                result = ClusterTableIncorpCluster(clusterTable, New Cluster(currentCluster))
            End If
        Next

        ' Update the derived statistics
        result = ClusterTableUpdateDerivedStatistics(clusterTable)

        ' The returned code is the one from ClusterTableUpdateDerivedStatistics, which always
        ' returns 0.
        Return result
    End Function

    ''' <summary>
    ''' This function derives a new cluster table with attributes defined in vAttributeTag
    ''' </summary>
    ''' <param name="sourceClusterTB"></param>
    ''' <param name="derivedClusterTB"></param>
    ''' <param name="vAttributeTag"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableDerive(ByVal sourceClusterTB As List(Of Cluster), _
                                        ByVal derivedClusterTB As List(Of Cluster), _
                                        ByVal vAttributeTag As clsJALDATIXVector) As Integer
        Dim i As Integer ' Result
        Dim j As Integer = 0 ' Current Attribute
        Dim numAttributes As Integer  ' Number of attributes in the derived cluster table
        Dim numClusters As Integer ' Number of clusters in the source table
        Dim r As Integer
        Dim curCluster As Cluster
        Dim newCluster As Cluster
        Dim firstTime As Boolean

        ' Initialization
        i = 0
        ' Entry j of vAttributeTag names the source expanded attribute that becomes derived
        ' attribute j. Patterns that become identical after the projection merge and their counts
        ' add. With tag {0, 2}, source patterns (1, 0, 2) and (1, 3, 2) both become (1, 2).
        numAttributes = vAttributeTag.Length
        numClusters = sourceClusterTB.Count
        r = 0
        newCluster = New Cluster
        newCluster.attributeVector.Resize(numAttributes, False)
        firstTime = False
        ' Parse all the clusters in the source cluster table
        For Each curCluster In sourceClusterTB
            ' Derive complexity reduced cluster
            ' Now compute the new cluster - pattern based on the tag
            For j = 0 To numAttributes - 1
                ' Tag entries are stored as doubles and must be whole numbers below the source
                ' vector length.
                newCluster.attributeVector(j) = curCluster.attributeVector(CInt(vAttributeTag(j)))
            Next
            ' Now derive its class counts
            newCluster.classCountVector = curCluster.classCountVector

            ' Put it in the list
            i = ClusterTableIncorpCluster(derivedClusterTB, New Cluster(newCluster))
        Next

        ' Derive the rest of the cluster table
        i = ClusterTableUpdateDerivedStatistics(derivedClusterTB)
        ' Probabilities and predictions of the derived table are recomputed from its merged
        ' counts.
        Return i
    End Function
    ''' <summary>
    ''' Update the derived statistics (conditional probabilities, least points
    ''' in each cluster
    ''' </summary>
    ''' <param name="clusterTB">List of clusters of pattern or useful clusters</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableUpdateDerivedStatistics(ByVal clusterTB As List(Of Cluster)) As Integer
        Dim k As Integer = 0
        Dim numClasses As Integer = 0
        Dim totalCount As Double = 0.0
        Dim maxProb As Double = -1.0
        Dim maxClass As Double = -2.0
        Dim curCluster As Cluster

        For Each curCluster In clusterTB
            numClasses = curCluster.classCountVector.Size()
            curCluster.classProbVector.Resize(numClasses, False)
            totalCount = 0.0
            For k = 0 To numClasses - 1
                totalCount = totalCount + curCluster.classCountVector(k)
            Next

            ' The count total is stored through CInt, which rounds to the nearest integer and
            ' sends halves to the even one.
            curCluster.totalCount = CInt(totalCount)

            ' Starting at -1 lets a first class with probability 0 still become the prediction.
            ' The reset has to happen per cluster so the previous cluster's maximum does not carry
            ' over.
            maxProb = -1.0
            maxClass = -2.0
            For k = 0 To numClasses - 1
                ' If every count of a cluster is 0, each probability is 0/0 = NaN. No comparison
                ' with maxProb then succeeds, so the prediction stays -2.
                curCluster.classProbVector(k) = (curCluster.classCountVector(k) / totalCount)
                ' The comparison is strict, so on a tie the lowest class index wins. Counts (3, 5,
                ' 5) predict class 1.
                If (curCluster.classProbVector(k) > maxProb) Then
                    maxProb = curCluster.classProbVector(k)
                    maxClass = k
                End If
            Next

            curCluster.prediction = maxClass
        Next

        Return 0
    End Function
#End Region

#Region "Specific Cluster Operations"

#Region "Cluster Incorporation"
    ''' <summary>
    ''' Incorporates a cluster to the cluster table.
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="theCluster"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableIncorpCluster(ByVal clusterTable As List(Of Cluster), ByVal theCluster As Cluster) As Integer
        Dim i As Integer = 0
        Dim k As Integer = 0
        Dim numClusters As Integer = 0
        Dim numClasses As Integer = 0
        Dim found As Boolean = False

        found = False
        numClusters = clusterTable.Count
        ' The class count comes from the incoming cluster. Matching table entries must have at
        ' least that many classes.
        numClasses = theCluster.classCountVector.Length
        'Check to see if this cluster already exists in the cluster table
        For i = 0 To numClusters - 1
            ' The scan is linear, so building a table of n distinct patterns costs on the order of
            ' n squared comparisons.
            found = theCluster.attributeVector.Equal(clusterTable(i).attributeVector, 0, -1)
            If (found) Then
                ' Add the class count vectors to those in the cluster table
                For k = 0 To numClasses - 1
                    ' The counts are summed into the existing entry. Its probabilities and
                    ' prediction stay stale until ClusterTableUpdateDerivedStatistics runs.
                    clusterTable(i).classCountVector(k) += theCluster.classCountVector(k)
                Next
                ' Patterns stay unique in the table, so the first match is the only one.
                Exit For
            End If
        Next
        If (Not found) Then
            ' Else if the cluster does not exist in the table, add it to the table
            clusterTable.Add(theCluster)
        End If

        Return 0
    End Function
    
    ''' <summary>
    ''' Incorporate a list of clusters to another cluster.
    ''' </summary>
    ''' <param name="clusterTB">List of clusters of pattern or useful clusters</param>
    ''' <param name="clustersToAdd">Clusters to add</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableIncorpCluster(ByVal clusterTB As List(Of Cluster), ByVal clustersToAdd As List(Of Cluster)) As Integer
        Dim currCluster As Cluster
        Dim result As Integer = 0

        For Each currCluster In clustersToAdd
            result = ClusterTableIncorpCluster(clusterTB, currCluster)
            ' Stops at the first nonzero code. The single-cluster overload always returns 0.
            If (result <> 0) Then
                Return result
            End If
        Next

        Return result
    End Function
#End Region

    ''' <summary>
    ''' Evaluate the cluster table and get the overall conditional or
    ''' detection probability or probability of correct for used dataset
    ''' </summary>
    ''' <param name="trainTable">Training Cluster Table</param>
    ''' <param name="testTable">Test Cluster Table</param>
    ''' <param name="ct">Objective function type to evaluate (CDP,PCC,UDP)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableObjective(ByVal trainTable As List(Of Cluster), ByVal testTable As List(Of Cluster), ByVal ct As ObjectiveType) As Double
        Dim i As Integer = 0
        Dim dblPerformance As Double

        dblPerformance = 0.0
        ' For symmetric uncertainty the test clusters are pooled into the training table before
        ' scoring. Callers pass a new List, so their own list keeps its length.
        If (ct = ObjectiveType.SymmetricUncertaintyRatio) Then
            i = ClusterTableIncorpCluster(trainTable, New List(Of Cluster)(testTable))
            i = CInt(ClusterTableSymmetricUncertaintyRatio(New List(Of Cluster)(trainTable), dblPerformance))
        Else
            Dim perfStats As New Statistics
            i = CInt(ClusterTablePerformanceStatistics(New List(Of Cluster)(trainTable), New List(Of Cluster)(testTable), perfStats))
            ' The score is the fraction of test points whose class matches the prediction recalled
            ' from the training table.
            dblPerformance = perfStats.totalDetection
        End If
        
        Return dblPerformance
    End Function

    Private Function ClusterTableObjective(ByVal trainTable As List(Of Cluster), ByVal testTable As List(Of Cluster), ByVal ct As ObjectiveType, ByVal vAttributeTag As clsJALDATIXVector) As Double
        Dim dblPerformance As Double = -1.0
        Dim derivedTrainTable As New List(Of Cluster)
        Dim derivedTestTable As New List(Of Cluster)
        Dim result As Integer = 0

        ' Both tables are projected onto the same expanded attributes, so distances and pattern
        ' matches compare like with like.
        result = ClusterTableDerive(New List(Of Cluster)(trainTable), derivedTrainTable, New clsJALDATIXVector(vAttributeTag))
        result = ClusterTableDerive(New List(Of Cluster)(testTable), derivedTestTable, New clsJALDATIXVector(vAttributeTag))

        dblPerformance = ClusterTableObjective(New List(Of Cluster)(derivedTrainTable), New List(Of Cluster)(derivedTestTable), ct)

        Return dblPerformance
    End Function
    ''' <summary>
    ''' Given a particular attribute list, generate the symmetric uncertainty metric
    ''' su = 2* ( I(X,Y)/(H(X)+H(Y))
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="vAttributeTag">Subset of the attibutes currently considered </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableSymmetricUncertainty(ByVal clusterTable As List(Of Cluster), ByVal vAttributeTag As clsJALDATIXVector) As Double
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim numAttributes As Integer    ' Number of attributes specified in vAttributeTag
        Dim dblEntropy1 As Double       ' Marginal Feature Entropy
        Dim dblEntropy2 As Double       ' Marginal Desired Output Entropy
        Dim dblJointEntropy As Double   ' Joint Entropy
        Dim dblSymmetricUncertainty As Double   ' Symmetric uncertainty

        numAttributes = vAttributeTag.Length
        dblEntropy1 = 0.0
        dblEntropy2 = 0.0
        dblSymmetricUncertainty = 0.0

        ' First get the new table of derived clusters
        Dim newTable As New List(Of Cluster)          ' New Table of derived clusters
        i = ClusterTableDerive(New List(Of Cluster)(clusterTable), newTable, New clsJALDATIXVector(vAttributeTag))

        ' Now do the analysis for the cases - 1 attribute, 2 attributes
        ' Using specific entropies instead of vectors
        ' Note that desired output entropy does not depend on the vAttributeTag
        If (numAttributes = 1) Then
            ' With one attribute the measure is between that attribute and the desired output.
            dblEntropy1 = Entropy(New List(Of Cluster)(newTable), JointEntropyType.InputInput)
            dblEntropy2 = Entropy(New List(Of Cluster)(newTable), JointEntropyType.Desired)

            dblJointEntropy = Entropy(New List(Of Cluster)(newTable), JointEntropyType.InputDesired)
        ElseIf (numAttributes = 2) Then
            ' With two attributes the measure is between the two attributes themselves and the
            ' desired output plays no part. The ratio uses this for its redundancy denominator.
            Dim attributeTag As New clsJALDATIXVector(1)
            attributeTag(0) = 0
            dblEntropy1 = Entropy(New List(Of Cluster)(newTable), JointEntropyType.InputInput, New clsJALDATIXVector(attributeTag))
            attributeTag(0) = 1
            dblEntropy2 = Entropy(New List(Of Cluster)(newTable), JointEntropyType.InputInput, New clsJALDATIXVector(attributeTag))
            attributeTag.Resize(2, False)
            attributeTag(0) = 0
            attributeTag(1) = 1

            dblJointEntropy = Entropy(New List(Of Cluster)(newTable), JointEntropyType.InputInput, New clsJALDATIXVector(attributeTag))
        Else
            ' 3-way attribute vectors and higher are not handled
            i = 1
        End If

        ' SU = 2 * I(X;Y) / (H(X) + H(Y)), with I = H(X) + H(Y) - H(X,Y). For H(X) = 1, H(Y) = 1
        ' and H(X,Y) = 1.5 this gives 2 * 0.5 / 2 = 0.5. If both marginal entropies are 0 the
        ' result is 0/0, which is NaN.
        dblSymmetricUncertainty = (2.0 * (dblEntropy1 + dblEntropy2 - dblJointEntropy) / (dblEntropy1 + dblEntropy2))

        Return dblSymmetricUncertainty
    End Function

    ''' <summary>
    ''' Calculate the symmetric uncertainity ratio which is defined as the ratio
    ''' of the sum of the symmetric uncertainities to the sqrt( of the sum of
    ''' all symmetrc uncertainties which are defined by swapping the rolkes of
    ''' the attributes. 
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="dblRatio">Symmetric Uncertainty Ratio</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableSymmetricUncertaintyRatio(ByVal clusterTable As List(Of Cluster), ByRef dblRatio As Double) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim j As Integer = 0

        Dim numAttributes As Integer = 0    ' Number of attributes (inputs)
        Dim dblEntropySUMarg As Double = 0.0    ' Sum of entropies of the marginal attributes
        Dim dblEntropySUMrg As Double = 0.0     ' Sum of entropies of the joint attribute and desired output

        ' An empty or missing table returns BadFunctionParameters and leaves dblRatio as the
        ' caller passed it.
        If ((clusterTable Is Nothing) OrElse (clusterTable.Count < 1)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        dblEntropySUMarg = 0.0
        dblEntropySUMrg = 0.0
        ' Get number of attributes (unexpanded)
        numAttributes = clusterTable(0).attributeVector.Length

        ' Iterate through all features which form the denominator

        Dim attributeTag As New clsJALDATIXVector(2, 0.0)
        Dim dummyTag As New clsJALDATIXVector(1, 0.0)

        ' First get the marginal contributions of the non joint variables
        For i = 0 To numAttributes - 1
            dummyTag(0) = i
            ' The numerator sums, over every expanded attribute on its own, the symmetric
            ' uncertainty between that attribute and the desired output. Each call derives a fresh
            ' one-attribute table from the pooled clusters.
            dblEntropySUMarg = dblEntropySUMarg + ClusterTableSymmetricUncertainty(New List(Of Cluster)(clusterTable), New clsJALDATIXVector(dummyTag))
        Next

        ' Get the joint entropies rescaled by appropriate amounts based on how
        ' many sequences consist of the same variables
        For i = 0 To numAttributes - 1
            ' Visits each unordered pair once, with j running only up to i. The off-diagonal pairs
            ' count twice so that they stand for both (i, j) and (j, i), which gives the same sum
            ' as the full square matrix. With 3 attributes this is 3 diagonal terms plus 3 pairs
            ' counted twice, 9 terms in all. A pair (i, i) has a joint entropy equal to its
            ' marginal, so its symmetric uncertainty is 1 whenever H(Xi) > 0. With a single
            ' attribute the denominator is therefore sqrt(1) and the ratio reduces to SU(X, Y).
            For j = 0 To i
                attributeTag(0) = j
                attributeTag(1) = i
                If (i <> j) Then
                    dblEntropySUMrg = dblEntropySUMrg + (2.0 * ClusterTableSymmetricUncertainty(New List(Of Cluster)(clusterTable), New clsJALDATIXVector(attributeTag)))
                Else
                    dblEntropySUMrg = dblEntropySUMrg + ClusterTableSymmetricUncertainty(New List(Of Cluster)(clusterTable), New clsJALDATIXVector(attributeTag))
                End If
            Next
        Next

        ' Now compute the ratio
        dblRatio = dblEntropySUMarg / Math.Sqrt(dblEntropySUMrg)
        ' Past the guard the result is always Success.
        Return result
    End Function
    
    ''' <summary>
    ''' Given a combined training/CV Cluster Table, train with the training portion,
    ''' then test the CV portion to get the training and CV errors
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="testTable"></param>
    ''' <param name="performanceStats"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTablePerformanceStatistics(ByVal clusterTable As List(Of Cluster), ByVal testTable As List(Of Cluster), ByVal performanceStats As Statistics) As ProjectionRC
        ' Training predictions must be brought up to date first, because recall copies them into
        ' the test clusters.
        Dim result As ProjectionRC = ProjectionRC.Success

        ' First update the derived stats for the training portion
        result = CType(ClusterTableUpdateDerivedStatistics(clusterTable), ProjectionRC)
        If (result = ProjectionRC.Success) Then
            ' Go out to look for the nearest nighbor for all test data. Train table is the table. Test table is the CV table
            result = ClusterTableRecall(New List(Of Cluster)(clusterTable), testTable)
        End If

        ' Now get the statistics from the CV portion
        If (result = ProjectionRC.Success) Then
            ' Statistics are taken over the test clusters, using the predictions recall just set.
            result = ClusterTablePerformanceStatistics(New List(Of Cluster)(testTable), performanceStats)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Predict the output from the nearest cluster (Euclidean distance)
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="testTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTableRecall(ByVal clusterTable As List(Of Cluster), ByVal testTable As List(Of Cluster)) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim k As Integer = 0
        Dim n As Integer = 0
        Dim numClasses As Integer = 0
        Dim numClusters As Integer = 0
        Dim numAttributes As Integer = 0
        Dim dblDistance As Double = 0.0
        Dim minDistance As Double = 0.0
        Dim minCluster As Cluster
        'For all test clusters
        numClasses = clusterTable(0).classCountVector.Length
        numClusters = clusterTable.Count
        numAttributes = clusterTable(0).attributeVector.Length

        dblDistance = 0.0
        minDistance = Double.MaxValue
        minCluster = New Cluster
        ' For Each Test Cluster
        For Each curTestCluster In testTable
            minDistance = Double.MaxValue
            k = 0
            ' Try to match it with all the clusters in the cluster table
            For Each curCluster In clusterTable
                ' Compute its distance from the cluster
                dblDistance = Distance(curTestCluster, curCluster)

                ' If there is a perfect match
                If dblDistance = 0.0 Then
                    ' An exact pattern match takes the training cluster's prediction and records
                    ' its position k.
                    curTestCluster.prediction = curCluster.prediction
                    curTestCluster.clusterNumber = k
                    ' Jumps past the remaining training clusters and on to the next test cluster.
                    GoTo BayesRecall
                Else
                    ' If there is no perfect match and the distance is less than the minimum
                    ' distance, do the following
                    ' Start a new minimum distance cluster and leastCluster
                    If dblDistance < minDistance Then
                        minDistance = dblDistance
                        minCluster = New Cluster(curCluster)
                        minCluster.clusterNumber = -1
                    ElseIf (dblDistance = minDistance) Then
                        ' There is a tie with the minimum distance - combine the two
                        ' Combine the minimum distance cluster
                        For n = 0 To numClasses - 1
                            minCluster.classCountVector(n) = minCluster.classCountVector(n) + curCluster.classCountVector(n)
                        Next
                    End If

                    ' If there is no match, the minimum distance cluster
                    ' gives the prediction
                    If (minCluster.clusterNumber = -1) Then
                        curTestCluster.prediction = 0
                        For n = 1 To numClasses - 1
                            If minCluster.classCountVector(n) > minCluster.classCountVector(CInt(curTestCluster.prediction)) Then
                                curTestCluster.prediction = n
                            End If
                        Next
                        ' Define the cluster number as negative to indicate that it is the least distance reference
                        curTestCluster.clusterNumber = -1
                    End If

                End If

                k = k + 1
            Next
' The label sits just before Next, so a jump here continues with the next test cluster.
BayesRecall:
        Next
        Return result
    End Function
    ''' <summary>
    ''' Given a cluster table, get the performance statistics
    ''' (total count, incorrect, correct, condfusion matrix,
    ''' etc.)
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="performanceStats"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClusterTablePerformanceStatistics(ByVal clusterTable As List(Of Cluster), _
                                                       ByVal performanceStats As Statistics) As ProjectionRC
        Dim j As Integer
        Dim numClasses As Integer

        Dim result As ProjectionRC = ProjectionRC.Success

        ' Now compute everything else. After classification is complete,
        ' we are ready to get the important analytical measures.
        j = 0
        ' The class count comes from the first cluster, so an empty table throws here. Every
        ' cluster's prediction must be a valid class index before this runs.
        numClasses = clusterTable(0).classCountVector.Length

        ' Initialization
        performanceStats.conditionalDetection.Resize(numClasses, False)
        performanceStats.totalClassCounts.Resize(numClasses, False)
        performanceStats.truePositiveCounts.Resize(numClasses, False)
        performanceStats.totalCount = 0
        performanceStats.totalTruePositiveCount = 0
        performanceStats.totalDetection = 0.0

        ' Example: cluster (8, 2) predicting class 0 and cluster (1, 9) predicting class 1 give
        ' true positives 8 and 9 and class totals 9 and 11. Conditional detection is then 8/9 and
        ' 9/11, and total detection is 17/20 = 0.85.
        For Each curCluster In clusterTable
            ' From the average prediction for the cluster, evaluate the true positives
            performanceStats.truePositiveCounts(CInt(curCluster.prediction)) += curCluster.classCountVector(CInt(curCluster.prediction))
            ' Compute the class match for the total test cases
            For j = 0 To numClasses - 1
                performanceStats.totalClassCounts(j) += curCluster.classCountVector(j)  ' Total points were predicted as class J
            Next
        Next

        For j = 0 To numClasses - 1
            ' Compute the conditional detection probability for each class
            performanceStats.conditionalDetection(j) = CDbl(performanceStats.truePositiveCounts(j)) / performanceStats.totalClassCounts(j)

            ' Compute the total true positive count and use it to complete the total count
            performanceStats.totalTruePositiveCount += performanceStats.truePositiveCounts(j)
            performanceStats.totalCount += performanceStats.totalClassCounts(j)
        Next

        ' Done computing total count (hence total UDP). Complete the total detection and false alarm with it
        performanceStats.totalDetection = CDbl(performanceStats.totalTruePositiveCount) / CDbl(performanceStats.totalCount)

        Return result

    End Function

    ''' <summary>
    ''' Performs equal interval binnning to discretize an analog variable. The number of
    ''' intervals is the same as the number of bins. Therefore for M bins, use M-1 intervals
    ''' </summary>
    ''' <param name="dblInputArray">Input array for the dimension to be converted</param>
    ''' <param name="iDim">Dimension of the input array (assumes that the array is in column major form</param>
    ''' <param name="dblBoundsArray">Bounds of the intervals. Has to be of size (NumIntervals-1)</param>
    ''' <param name="iNumOfIntervals">Number of bins</param>
    ''' <param name="inputArrayOffset">Offset to the start of the input data</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EqualIntervalBinning(ByRef dblInputArray As Double(), ByVal iDim As Integer, ByVal dblBoundsArray As Double(), ByVal iNumOfIntervals As Integer, Optional ByVal inputArrayOffset As Integer = 0) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim dblMaximum As Double       ' Maximum element in the array
        Dim dblMinimum As Double       ' Minimum element in the array
        Dim dblDelta As Double         ' Delta obtained from the max and min

        ' Sanity checking
        If ((dblInputArray Is Nothing) OrElse (dblBoundsArray Is Nothing)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        ' Find the maximum and minimum of the sent input array
        dblMaximum = CDbl(clsJALDATIXUtility.MaxElement(dblInputArray, inputArrayOffset, iDim + inputArrayOffset))
        dblMinimum = CDbl(clsJALDATIXUtility.MinElement(dblInputArray, inputArrayOffset, iDim + inputArrayOffset))

        ' Get an interval difference value
        dblDelta = (dblMaximum - dblMinimum) / CDbl(Math.Max(iNumOfIntervals - 2, 1))

        ' Fill the bound array
        For i = 0 To iNumOfIntervals - 2
            ' Example: with 10 intervals, minimum 0 and maximum 80, delta is 80 / 8 = 10. The 9
            ' bounds are 0, 10, ..., 80, so the first bound equals the minimum and the last equals
            ' the maximum. With 2 intervals the divisor is held at 1.
            dblBoundsArray(i) = dblMinimum + CDbl(i) * dblDelta
        Next

        Return result

    End Function

    ''' <summary>
    ''' Get the size of binning intervals in terms of standard deviation starting
    ''' from the centroid of the dataset and partitioning the space along a given direction. 
    ''' </summary>
    ''' <param name="dblInputArray">Input array for the dimension to be converted</param>
    ''' <param name="iDim">Dimension of the input array (assumes that the array is in column major form</param>
    ''' <param name="dblBoundsArray">Bounds of the intervals. Has to be of size (NumBins-1)</param>
    ''' <param name="iNumberOfIntervals">Number of intervals</param>
    ''' <param name="inputArrayOffset">Offset to the start of the input data</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function STDEqualIntervalBinning(ByRef dblInputArray As Double(), _
                                             ByVal iDim As Integer, _
                                             ByVal dblBoundsArray As Double(), _
                                             ByVal iNumberOfIntervals As Integer, _
                                             Optional ByVal inputArrayOffset As Integer = 0) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim dblMean As Double
        Dim dblStdev As Double
        Dim dblStart As Double

        ' Sanity checking
        If ((dblInputArray Is Nothing) OrElse (dblBoundsArray Is Nothing)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        ' First get the mean of the sent data
        dblMean = Mean(dblInputArray, iDim, inputArrayOffset)

        ' Second get the standard deviation
        dblStdev = Stdev(dblInputArray, iDim, inputArrayOffset)

        ' Get the starting position so that event is equispaced in intervals in
        ' increasing order of standard deviation.
        dblStart = dblMean - CDbl((dblStdev * CDbl(iNumberOfIntervals - 2)) / 2.0)

        ' Fill the bound array
        For i = 0 To iNumberOfIntervals - 2
            ' Example: mean 50, standard deviation 10 and 4 intervals give a start of 50 - 10 = 40
            ' and the 3 bounds 40, 50 and 60.
            dblBoundsArray(i) = dblStart + CDbl(i) * dblStdev
        Next

        Return result

    End Function

    ''' <summary>
    ''' Performs histogram (equal frequency) binnning to discretize an analog variable. The number of
    ''' intervals is the same as the number of bins. Therefore for M bins, use M-1 intervals
    ''' </summary>
    ''' <param name="dblInputArray">Input array for the dimension to be converted</param>
    ''' <param name="iDim">Dimension of the input array (assumes that the array is in column major form</param>
    ''' <param name="dblBoundsArray">Bounds of the intervals. Has to be of size (NumIntervals-1)</param>
    ''' <param name="iNumberOfIntervals">Number of bins</param>
    ''' <param name="inputArrayOffset">Offset to the start of the input data</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HistogramBinning(ByVal dblInputArray As Double(), ByVal iDim As Integer, ByVal dblBoundsArray As Double(), ByVal iNumberOfIntervals As Integer, Optional ByVal inputArrayOffset As Integer = 0) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim iSpacing As Integer         ' Spacing in terms of number of samples maintained between intervals


        ' Sanity checking
        If ((dblInputArray Is Nothing) OrElse (dblBoundsArray Is Nothing)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        ' Sort a copy of the input array
        dblInputArray = CType(dblInputArray.Clone(), Double())
        clsJALDATIXUtility.Sort(dblInputArray, iDim, inputArrayOffset)

        ' Get the spacing
        iSpacing = CInt(iDim / CDbl(iNumberOfIntervals - 1))

        ' Fill the bound array
        For i = 0 To iNumberOfIntervals - 2
            ' The spacing is iDim / (M - 1), rounded by CInt. With 100 records and 5 intervals it
            ' is 25, and the bounds are the sorted values at positions 0, 25, 50 and 75 of the
            ' column. The highest position, (M - 2) * spacing, must stay below iDim.
            dblBoundsArray(i) = dblInputArray(i * iSpacing + inputArrayOffset)
        Next

        Return result

    End Function

    ''' <summary>
    ''' Entropy Based discretization of the input dimension.
    ''' </summary>
    ''' <param name="iColumnNumber">Column Number of available data to use to get the splits</param>
    ''' <param name="dblBoundsArray">Bounds of the intervals. Should be of Size (NumIntervals-1)</param>
    ''' <param name="iNumberOfIntervals">Number of intervals</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EntropyBasedBinning(ByVal iColumnNumber As Integer, ByRef dblBoundsArray As Double(), ByRef iNumberOfIntervals As Integer) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim l As Integer = 0
        Dim numExamples As Integer = 0      ' Number of examples in the data set
        Dim numClasses As Integer = 0      ' Number of classes in the data set
        Dim vecSorted As clsJALDATIXVector          ' Sorted vector of the analog data for all the training data
        Dim splitNumber As Integer = 0          ' Split counter used to track the number of splits currently selected
        Dim maximumNumberOfSplits As Integer = 0    ' Maximumbumber of possible viable splits
        Dim setOfPossibleSplits As SortedDictionary(Of Double, Integer) ' Set of all possible splits, both viable and unviable (exact duplicates)
        Dim it As SortedDictionary(Of Double, Integer).Enumerator ' Iterator to the set
        Dim idsc As SortedDictionary(Of Double, Integer).Enumerator ' Iterator to the selected set of splits
        Dim dblZPlus As Double() ' Number of examples belonging to the plus class
        Dim dblZMinus As Double() ' Number of examples belonging to the negative class
        Dim dblLeftEntropy As Double = 0.0          ' Entropy of the left half of the node at the time of the split
        Dim dblRightEntropy As Double = 0.0         ' Entropy of the right split of the node at the time of the split
        Dim dblFinalEntropy As Double = 1000.0       ' Total entropy of all splits
        Dim mSplitsSelected As SortedDictionary(Of Double, Integer)     ' Selected splits

        ' initialization
        l = 0
        j = 0
        numExamples = GetNumberOfRecords()

        ' Clone the data array to a double array which will be sorted
        ' Note the caller is required to ensure that there is sufficient data 
        ' in the column to ensure discretization
        ' First assign a vector to the sorted input data transpose. This vector
        ' represents the currently available sorted transpose data for a
        ' particular normalized input dimension
        vecSorted = New clsJALDATIXVector(m_dblInputArray, numExamples, iColumnNumber * numExamples)
        vecSorted.Sort(Sortby.ASC)

        ' Now find all the divisions where there is an actual split in the input range and store them in a
        ' list of possible splits (not bounds). These bounds may include those found to be unviable
        setOfPossibleSplits = New SortedDictionary(Of Double, Integer)
        it = setOfPossibleSplits.GetEnumerator()

        ' Initialize split (start of filtration)
        splitNumber = 0
        
        ' The flag to indicate whether the split is vriable or not for which to compute the
        ' information gain is turned off initially. Later on we depend on processing in order
        ' of the split to eliminate all unviable splits. If splits can be at the same place but
        ' of different classes, they are allowed and the test is performed for those
        For i = 1 To vecSorted.Count - 1
            ' If the split is a new one and not a repeated copy of a previous one,
            ' it is entered into the possible list. It may still fail the node impurity
            ' elimination test since it may not be viable
            If (vecSorted(i) <> vecSorted(i - 1)) Then
                ' A candidate split is the midpoint between two neighbouring distinct sorted
                ' values. For the values 1, 1, 3, 4 the splits are 2 and 3.5. The values are
                ' distinct and ascending, so the midpoints strictly increase and Add never meets a
                ' duplicate key. The stored value is the split's rank, which later indexes the
                ' ZPlus and ZMinus rows.
                setOfPossibleSplits.Add((vecSorted(i) + vecSorted(i - 1)) / 2.0, splitNumber)
                splitNumber = splitNumber + 1
            End If
        Next

        ' If there are fewer splits than bins, adjust the number of bins to one more than the
        ' number of splits available and use the available splits as bounds
        If (setOfPossibleSplits.Count < (iNumberOfIntervals - 1)) Then
            ' The number of splits is not more than the number of available bins
            ' Remove the bound array
            dblBoundsArray = Nothing

            ' Adjust the number of bins
            iNumberOfIntervals = setOfPossibleSplits.Count + 1

            ' Dynamically allocate the bounds array
            dblBoundsArray = New Double(iNumberOfIntervals - 2) {}

            ' Get the bounds array from the list of possible splits
            i = 0
            ' There are fewer distinct splits than the M - 1 bounds asked for, so every split
            ' becomes a bound and iNumberOfIntervals shrinks through ByRef to splits + 1. Two
            ' distinct values give one split, 2 intervals and 1 bound. A constant column gives no
            ' split, 1 interval and an empty bounds array.
            it = setOfPossibleSplits.GetEnumerator()
            While it.MoveNext
                ' Assign the ith bound from the set of possible splits
                dblBoundsArray(i) = it.Current.Key
                ' Update the list size
                i = i + 1
            End While

            GoTo Termination
        End If

        ' Now that we have a viable range of splits, find the best set
        ' Will require the ZPlus and ZMinus Matrix (Counts of the pos and neg class wher
        ' the feature lies to the left and right of all possible splits)
        ' Initially, all class counts of each class are equal to the corresponding class
        ' probabilities (all examples from current node are still lying on one side of the decision boundary)

        ' Get the counts for the classes for the points that fall to the left and the points
        ' that fall to the right with all splits selected.
        maximumNumberOfSplits = setOfPossibleSplits.Count
        numClasses = GetNumberOfDesiredOutputs()
        ' Both arrays are laid out as split rank * numClasses + class, matching the rank stored
        ' with each split.
        dblZPlus = New Double(maximumNumberOfSplits * numClasses - 1) {}
        dblZMinus = New Double(maximumNumberOfSplits * numClasses - 1) {}

        For i = 0 To maximumNumberOfSplits - 1
            For j = 0 To numClasses - 1
                dblZPlus(i * numClasses + j) = 0
                dblZMinus(i * numClasses + j) = 0
            Next
        Next

        ' Incorporate the splits one by one and compute the class counts falling to the left
        ' and the right of the decision boundary
        splitNumber = 0
        it = setOfPossibleSplits.GetEnumerator()
        While it.MoveNext
            ' Fo each record, proceed to accumulate the number of records,
            ' left and right in their respective places. The Z plus and minus arrays basically
            ' provide this information mineus any sparsification
            For l = 0 To numExamples - 1
                For k = 0 To numClasses - 1
                    ' If the given point falls in the left side wide
                    If (m_dblInputArray(iColumnNumber * numExamples + l) < it.Current.Key) Then
                        ' For split s, ZPlus gathers the desired output values of records strictly
                        ' left of the split and ZMinus those at or right of it. Every record in
                        ' the column counts here whatever its dataset tag. The cost is splits
                        ' times records times classes.
                        dblZPlus(splitNumber * numClasses + k) += m_dblDesiredOutputArray(k * numExamples + l)
                        ' else on the right side
                    Else
                        dblZMinus(splitNumber * numClasses + k) += m_dblDesiredOutputArray(k * numExamples + l)
                    End If
                Next
            Next
            ' Go to the next split
            splitNumber = splitNumber + 1
        End While

        ' At this point we have all the information about all the possible vertical lines
        ' Now do the computation of the entropy for the feature under
        ' investigation for each of the selected splits. We have to do a maximum of one more division
        ' to drop below M bins   
        dblLeftEntropy = 0.0
        dblRightEntropy = 0.0
        dblFinalEntropy = 0.0

        ' Each AddSplitBasedOnEntropy call adds exactly one split. After M - 1 calls the set holds
        ' the M - 1 bounds the array was sized for.
        mSplitsSelected = New SortedDictionary(Of Double, Integer)
        idsc = mSplitsSelected.GetEnumerator()
        ' For all the bins from 2 to M, get the M-1 best splits for the current feature
        For j = 0 To iNumberOfIntervals - 2
            ' Add the split that has the best information gain
            AddSplitBasedOnEntropy(setOfPossibleSplits, mSplitsSelected, dblZPlus, dblZMinus)
        Next

        ' Copy the mSplitsSelected into the bounds array.
        idsc = mSplitsSelected.GetEnumerator()
        j = 0
        While idsc.MoveNext
            ' A SortedDictionary enumerates its keys in ascending order, so the bounds come out
            ' sorted.
            dblBoundsArray(j) = idsc.Current.Key
            j = j + 1
        End While
        ' Delete the zplus and zminus arrays
        dblZPlus = Nothing
        dblZMinus = Nothing

Termination:
        Return result

    End Function

#End Region

#End Region

#Region "Math Functions"
    ''' <summary>
    ''' Returns the mean of the selected array
    ''' </summary>
    ''' <param name="dblInputArray">Input array</param>
    ''' <param name="iDim">Dimension of the input array</param>
    ''' <param name="offset">Offset to the start of the data in the array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Mean(ByRef dblInputArray As Double(), ByVal iDim As Integer, Optional ByVal offset As Integer = 0) As Double
        Dim dblSum As Double
        dblSum = Summation(dblInputArray, iDim, 1, offset)
        ' With iDim 0 this divides by zero.
        Return dblSum / iDim
    End Function

    ''' <summary>
    ''' Returns the Standard deviation of the selected array
    ''' </summary>
    ''' <param name="dblInputArray">Input array</param>
    ''' <param name="iDim">Dimension of the input array</param>
    ''' <param name="offset">Offset to the start of the data in the array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Stdev(ByVal dblInputArray As Double(), ByVal iDim As Integer, Optional ByVal offset As Integer = 0) As Double
        Dim i As Integer = 0
        Dim dblMean As Double
        Dim dblVal As Double

        dblMean = Mean(dblInputArray, iDim, offset)
        dblVal = 0.0

        For i = 0 To iDim - 1
            dblVal += (dblInputArray(i + offset) - dblMean) ^ 2.0
        Next

        ' The sample standard deviation divides by n - 1, so a single record gives 0/0.
        Return ((dblVal / CDbl(iDim - 1)) ^ 0.5)
    End Function

    ''' <summary>
    ''' Generate a single row containing the sum of all rows from within a range for a matrix.
    ''' </summary>
    ''' <param name="dblInputArray">Input array</param>
    ''' <param name="dblSumArray">Array which should contain the sum of the rows. This array MUST have been allocated by the caller to be of size 1 by iNumberOfColumns</param>
    ''' <param name="iNumberOfRows"></param>
    ''' <param name="iNumberOfColumns"></param>
    ''' <param name="iStartRow">Start row</param>
    ''' <param name="iEndRow">End Row</param>
    ''' <param name="offset"></param>
    ''' <returns>ProjectionsRC</returns>
    ''' <remarks></remarks>
    Private Function SumRows(ByVal dblInputArray As Double(), ByVal dblSumArray As Double(), ByVal iNumberOfRows As Integer, ByVal iNumberOfColumns As Integer, ByVal iStartRow As Integer, ByVal iEndRow As Integer, Optional ByVal offset As Integer = 0) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer
        Dim j As Integer = 0

        ' Sanity checking
        If ((dblInputArray Is Nothing) OrElse (dblSumArray Is Nothing)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        ' First fill the array with zeroes
        For i = 0 To iNumberOfColumns - 1
            dblSumArray(i) = 0.0
        Next

        For i = iStartRow To iEndRow
            For j = 0 To iNumberOfColumns - 1
                ' With one column the index walks consecutive elements from offset, which is how
                ' Summation adds up one column of the column-major data.
                dblSumArray(j) = dblSumArray(j) + dblInputArray(i * iNumberOfColumns + j + offset)
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Generate a single column containing the sum of all the columns from within a range for a matrix.
    ''' </summary>
    ''' <param name="dblInputArray">Input array</param>
    ''' <param name="dblSumArray">Array which should contain the sum of the columns.</param>
    ''' <param name="iNumberOfRows"></param>
    ''' <param name="iNumberOfColumns"></param>
    ''' <param name="iStartColumn"></param>
    ''' <param name="iEndColumn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SumColumns(ByVal dblInputArray As Double(), ByVal dblSumArray As Double(), ByVal iNumberOfRows As Integer, ByVal iNumberOfColumns As Integer, ByVal iStartColumn As Integer, ByVal iEndColumn As Integer) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer
        Dim j As Integer = 0

        ' Sanity checking
        If ((dblInputArray Is Nothing) OrElse (dblSumArray Is Nothing)) Then
            Return ProjectionRC.BadFunctionParameters
        End If

        ' First fill the array with zeroes
        For i = 0 To iNumberOfRows - 1
            dblSumArray(i) = 0.0
        Next

        For i = 0 To iNumberOfRows - 1
            For j = iStartColumn To iEndColumn
                dblSumArray(i) = dblSumArray(i) + dblInputArray(i * iNumberOfColumns + j)
            Next
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns the overall summation for an Array
    ''' </summary>
    ''' <param name="dblInputArray">Input array</param>
    ''' <param name="iNumberOfRows"></param>
    ''' <param name="iNumberOfColumns"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Summation(ByRef dblInputArray As Double(), ByVal iNumberOfRows As Integer, ByVal iNumberOfColumns As Integer, Optional ByVal offset As Integer = 0) As Double
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer
        Dim dblSum As Double
        Dim dblSumTemp As Double()

        i = 0
        dblSum = 0.0
        ' One partial sum per column.
        dblSumTemp = New Double(iNumberOfColumns - 1) {}

        ' First get the rowise summation
        result = SumRows(dblInputArray, dblSumTemp, iNumberOfRows, iNumberOfColumns, 0, iNumberOfRows - 1, offset)

        ' Second get the overall summation
        If (result = ProjectionRC.Success) Then
            For i = 0 To iNumberOfColumns - 1
                dblSum += dblSumTemp(i)
            Next
        End If
        Return dblSum
    End Function

    ''' <summary>
    ''' Evaluate the entropy of a random variable with a probability
    ''' distribution function given in a vector
    ''' Entropy is only valid for random variables that have ranges
    ''' from 0 to 1.
    ''' </summary>
    ''' <param name="dblProbArray">Probability array</param>
    ''' <param name="iDim">Dimsension of the probability array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Entropy(ByVal dblProbArray As Double(), ByVal iDim As Integer) As Double
        Dim i As Integer = 0
        Dim dblEntropy As Double

        dblEntropy = 0.0
        ' Calculate entropy
        For i = 0 To iDim - 1
            ' A zero probability makes its term NaN rather than 0.
            dblEntropy += (-dblProbArray(i) * log2(dblProbArray(i)))
        Next

        Return dblEntropy
    End Function
    
    ''' <summary>
    ''' Evaluates the entropy of a random variable with a count distribution specified in a vector
    ''' </summary>
    ''' <param name="dblCountArray">Array with the counts of each symbol</param>
    ''' <param name="iDim">Dimension of the count array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function EntropyCount(ByVal dblCountArray As Double(), ByVal iDim As Integer) As Double
        Dim i As Integer = 0
        Dim dblEntropy As Double
        Dim dblTotalCount As Double

        dblEntropy = 0.0
        ' Summation with one column adds iDim consecutive values starting at index 0.
        dblTotalCount = Summation(dblCountArray, iDim, 1, 0)
        For i = 0 To iDim - 1
            ' A zero count contributes nothing, as 0 * log2(0) is taken as 0.
            If (dblCountArray(i) > 0.0) Then
                dblEntropy += (-dblCountArray(i) / dblTotalCount * log2(dblCountArray(i) / dblTotalCount))
            End If
        Next

        Return dblEntropy
    End Function

    ''' <summary>
    ''' Evaluates the total entropy of a specified joint random variable in the cluster table.
    ''' Input. 2 possible joint variables are used at a time - The input-input distribution or 
    ''' the input-output distribution
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="jet">Input or Desired Type of joint entropy to evaluate</param>
    ''' <param name="vTag">Input/ Output Tag for the joint entropy (i.e. which input or largest desired output, ...)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Entropy(ByVal clusterTable As List(Of Cluster), ByVal jet As JointEntropyType, ByVal vTag As clsJALDATIXVector) As Double
        Dim derivedTable As List(Of Cluster)
        Dim result As Integer
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim numAttributes As Integer
        Dim numClasses As Integer
        Dim returnValue As Double
        Dim classProb As Double

        result = 0
        numAttributes = vTag.Length
        numClasses = clusterTable(0).classCountVector.Length
        returnValue = 0.0
        classProb = 0.0
        derivedTable = New List(Of Cluster)

        ' First derive a new cluster table with all clusters described in terms
        ' of the feature only
        result = ClusterTableDerive(New List(Of Cluster)(clusterTable), derivedTable, New clsJALDATIXVector(vTag))

        ' Get total samples
        For Each countCluster In derivedTable
            ' i is the total sample count over the derived table. It is the common denominator for
            ' all three modes, and a table whose counts sum to 0 divides by zero.
            i += countCluster.totalCount
        Next

        ' Accumulate entropy
        Dim clusterVector As New List(Of Integer)(New Integer(numClasses - 1) {})

        ' InputInput is the entropy of the projected patterns alone. InputDesired is the joint
        ' entropy of pattern and class. Any other type is the marginal entropy of the classes,
        ' which does not depend on vTag.
        Select Case jet
            Case (JointEntropyType.InputInput)
                For Each cur1Cluster In derivedTable
                    ' A cluster with totalCount 0 is treated as holding one point when its share
                    ' of the i samples is taken.
                    returnValue = returnValue - (CDbl(Math.Max(cur1Cluster.totalCount, 1)) / CDbl(i) * log2(CDbl(Math.Max(cur1Cluster.totalCount, 1)) / CDbl(i)))
                Next
                Exit Select
            Case (JointEntropyType.InputDesired)
                For Each curCluster In derivedTable
                    ' Get entrpoy for each count
                    For j = 0 To curCluster.classCountVector.Size() - 1
                        ' A zero count is skipped, so log2 never sees 0. For class counts (4, 0)
                        ' over 4 points the sum is -(1 * log2 1) = 0.
                        If (curCluster.classCountVector(j) > 0.0) Then
                            returnValue = returnValue - (curCluster.classCountVector(j) / i * log2(curCluster.classCountVector(j) / i))
                        End If
                    Next
                Next
                Exit Select
            Case Else
                ' Get total count for each class
                For Each curCluster In derivedTable
                    For j = 0 To numClasses - 1
                        clusterVector(j) = CInt(clusterVector(j) + curCluster.classCountVector(j))
                    Next
                Next

                For j = 0 To numClasses - 1
                    If (clusterVector(j) > 0) Then
                        returnValue = returnValue - (CDbl(clusterVector(j)) / CDbl(i) * log2(CDbl(clusterVector(j)) / CDbl(i)))
                    End If
                Next
                Exit Select
        End Select
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the complete entropy over all variables
    ''' </summary>
    ''' <param name="clusterTable">List of clusters of pattern or useful clusters</param>
    ''' <param name="jet">Input Type or Desired Type of joint entropy to evaluate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Entropy(ByVal clusterTable As List(Of Cluster), ByVal jet As JointEntropyType) As Double
        ' Projects onto the single expanded attribute given by the one-element tag. The only
        ' caller passes a table already derived to one attribute, so the only valid index there is
        ' 0.
        Dim tag As New clsJALDATIXVector(1)
        Return Entropy(New List(Of Cluster)(clusterTable), jet, New clsJALDATIXVector(tag))
    End Function

    ''' <summary>
    ''' Log base 2 of a number
    ''' </summary>
    ''' <param name="dblInput"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function log2(ByVal dblInput As Double) As Double
        ' log10(x) / log10(2) is log base 2. For 8 this is 0.903 / 0.301 = 3.
        Return Log10(dblInput) / Log10(2.0)
    End Function
#End Region

#Region "Support Functions for Entropy Based Binning"
    ''' <summary>
    ''' Select the best of the remaining splits for the current feature and add it
    ''' to mBounds. mSplits has all the recommended splits.
    ''' mBounds indicates which splits of mSplits have been been selected
    ''' </summary>
    ''' <param name="mSplits">Sorted possible splits</param>
    ''' <param name="mBounds">New Bounds with one more split</param>
    ''' <param name="dblCountLess">Number of values less than the split</param>
    ''' <param name="dblCountGreater">Number of values greater than the split</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AddSplitBasedOnEntropy(ByVal mSplits As SortedDictionary(Of Double, Integer), _
                       ByVal mBounds As SortedDictionary(Of Double, Integer), _
                       ByVal dblCountLess As Double(), _
                       ByVal dblCountGreater As Double()) As Integer
        Dim i As Integer
        Dim j As Integer = 0
        Dim numClasses As Integer      ' Number of output classes
        Dim iSplitsSize As Integer          ' Number of splits
        Dim dblMinimumEntropyValue As Double
        Dim probVector As Double() ' Probability Vector
        Dim dblTotalLeftCount As Double() ' Total number of points that fall to the left of the feature
        Dim dblTotalLeftEntropy As Double
        Dim dblMaximumInformationGain As Double
        Dim dblBestSplitFeatureValue As Double
        Dim candidateSplits As SortedDictionary(Of Double, Integer).Enumerator ' Iterator to the possible splits
        Dim splitResults As SortedDictionary(Of Double, Integer).Enumerator    ' Iterator to the selected splits
        Dim tempSplit As Integer

        numClasses = GetNumberOfDesiredOutputs()
        iSplitsSize = mSplits.Count
        probVector = New Double(numClasses - 1) {}
        dblTotalLeftCount = New Double(numClasses - 1) {}
        ' 1000 is the starting ceiling: any candidate whose summed entropy falls below it replaces
        ' the current best.
        dblMinimumEntropyValue = 1000.0
        dblMaximumInformationGain = 0
        ' The first split is the fallback choice. The selected split is stored later through the
        ' indexer, which overwrites instead of throwing, so re-choosing an already selected split
        ' leaves mBounds unchanged.
        dblBestSplitFeatureValue = mSplits.First().Key
        candidateSplits = mSplits.GetEnumerator()
        While candidateSplits.MoveNext
            tempSplit = candidateSplits.Current.Value
            ' If the possible split is not present in the selected split, then:
            If (Not mBounds.ContainsKey(candidateSplits.Current.Key)) Then
                ' Add the split in the list of selected splits
                mBounds.Add(candidateSplits.Current.Key, candidateSplits.Current.Value)
                ' Get the total count for each class for the left and right splits.
                ' For this, we need to itertae through all the slects splits. Also
                ' for each split, we need to iterate through all the labels
                splitResults = mBounds.GetEnumerator()
                i = 0
                While splitResults.MoveNext
                    ' Special Case for the first split (or if there is only one selected)
                    If (i = 0) Then
                        ' Load the count arrays
                        For j = 0 To numClasses - 1
                            ' The counts are cumulate counts i.e. they are numbers of points lying to one side
                            ' of the current split that was just introduced. Therefore, the count of all the points
                            ' lying to one of the sides of the split is specified by the corresponding elements of the
                            ' dblCountLess and dblCountGreater Arrays
                            probVector(j) = dblCountLess(splitResults.Current.Value * numClasses + j)
                            dblTotalLeftCount(j) = dblCountGreater(splitResults.Current.Value * numClasses + j)
                        Next
                        dblTotalLeftEntropy = EntropyCount(probVector, numClasses)
                    Else
                        For j = 0 To numClasses - 1
                            probVector(j) = dblTotalLeftCount(j) - dblCountGreater(splitResults.Current.Value * numClasses + j)
                            dblTotalLeftCount(j) = dblCountGreater(splitResults.Current.Value * numClasses + j)
                        Next
                        dblTotalLeftEntropy += EntropyCount(probVector, numClasses)
                    End If
                    i = i + 1
                End While

                ' Add the entropy of the remaining counts
                dblTotalLeftEntropy += EntropyCount(dblTotalLeftCount, numClasses)

                ' Update the minimum entropy 
                If dblTotalLeftEntropy < dblMinimumEntropyValue Then
                    dblMinimumEntropyValue = dblTotalLeftEntropy
                    dblBestSplitFeatureValue = candidateSplits.Current.Key
                End If

                ' Now delete the current split from the selected set
                mBounds.Remove(candidateSplits.Current.Key)

            End If
        End While

        ' Add the best split to the selected set
        mBounds(dblBestSplitFeatureValue) = mSplits(dblBestSplitFeatureValue)

        ' Delete the probability vector and count arrays
        probVector = Nothing
        dblTotalLeftCount = Nothing

        Return 0
    End Function
#End Region

#Region "Distance Metrics"
    ''' <summary>
    ''' Get the Euclidean Distance between two clusters.
    ''' </summary>
    ''' <param name="cluster1">Example of first cluster</param>
    ''' <param name="cluster2">Example of second cluster</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Distance(ByVal cluster1 As Cluster, ByVal cluster2 As Cluster) As Double
        Dim i As Integer = 0
        Dim numElems As Integer = 0
        Dim dblDistance As Double

        dblDistance = 0.0
        ' The length comes from cluster1, so cluster2 must be at least as long. Both come from
        ' tables derived with the same tag. The distance is over bin indexes for analog
        ' attributes, not raw values.
        numElems = cluster1.attributeVector.Length
        For i = 0 To numElems - 1
            dblDistance += ((cluster1.attributeVector(i) - cluster2.attributeVector(i)) ^ 2.0)
        Next

        dblDistance = Sqrt(dblDistance)

        Return dblDistance
    End Function
#End Region

#Region "Optimum Input Selection and Greedy Input Search Helper Functions"
    ''' <summary>
    ''' Get optimal inpout set based on objectives computed along the way
    ''' </summary>
    ''' <param name="vOptInputSet">Defined Optimal Input Set</param>
    ''' <param name="dblOptObjective">Maximum Objective Value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetOptimalInputSet(ByRef vOptInputSet As clsJALDATIXVector, ByRef dblOptObjective As Double) As Integer
        Dim result As Integer = 0
        Dim curEntry As InputSetObjective

        ' Starting at -1 lets any non-negative objective replace it. The strict comparison keeps
        ' the earliest entry on a tie. An empty path leaves vOptInputSet as it was.
        dblOptObjective = -1

        For Each curEntry In m_InputSelectionPath
            If curEntry.objectiveValue > dblOptObjective Then
                vOptInputSet = curEntry.inputSet
                dblOptObjective = curEntry.objectiveValue
            End If
        Next

        Return result
    End Function
    Private Function [Stop]() As Boolean
        Dim bStop As Boolean = False
        Dim iListCount As Integer

        iListCount = m_InputSelectionPath.Count

        If (m_StopCriteria = StopCriteriaType.OneLookout) Then
            If (m_InputSelectionPath.Item(iListCount - 1).objectiveValue <= m_InputSelectionPath.Item(iListCount - 2).objectiveValue) Then
                bStop = True
            End If
        ElseIf (m_StopCriteria = StopCriteriaType.TwoLookout) Then
            If ((m_InputSelectionPath.Item(iListCount - 1).objectiveValue <= m_InputSelectionPath.Item(iListCount - 2).objectiveValue) AndAlso _
            (m_InputSelectionPath.Item(iListCount - 2).objectiveValue <= m_InputSelectionPath.Item(iListCount - 3).objectiveValue)) Then
                bStop = True
            End If
        Else
            bStop = False
        End If

        Return bStop
    End Function
    ''' <summary>
    ''' Evaluates the fitness value for a particular choice of inputs given in vSelection
    ''' using the objective specified by the caller.
    ''' </summary>
    ''' <param name="ct">Cluster table objective to use in input selection</param>
    ''' <param name="vSelection">Attribute tag (different from the attributes themselves)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFitness(ct As ObjectiveType, ByVal vSelection As clsJALDATIXVector) As Double
        ' Scores against m_TrainClusterTable and m_CVClusterTable, which only Initialization
        ' fills.
        Dim thetaVal As Double = 0.0
        ' Get the cluster table for the selected input set computed on the training and CV clusrter tables
        ' (Note that the cluster table objective deals with redefining the set)

        thetaVal = ClusterTableObjective(New List(Of Cluster)(m_TrainClusterTable), New List(Of Cluster)(m_CVClusterTable), ct, New clsJALDATIXVector(vSelection))

        Return thetaVal
    End Function

#End Region

#Region "AttributeDefinition and Utility Functions AttributeDefinitions"
    ''' <summary>
    ''' Call order sets the attribute number j, which must match column j of the input data. Ten
    ''' intervals means nine bounds.
    ''' </summary>
    Public Sub AddAttributeDefinition(Optional ByVal iNumberOfLags As Integer = 1, Optional ByVal iNumberOfIntervals As Integer = 10, Optional ByVal bIsAnalog As Boolean = True, Optional ByVal dType As DiscretizationType = DiscretizationType.EqualInterval)
        Dim newDef As New AttributeDefinition

        newDef.numberOfLags = iNumberOfLags
        newDef.numberOfIntervals = iNumberOfIntervals
        newDef.isAnalog = bIsAnalog
        newDef.discretizationType = dType
        m_vAttributeDefinitions.Add(newDef)
    End Sub
    Public Function RemoveAttributeDefinition(ByVal iIndex As Integer) As Integer
        ' An index at or past the end returns 1 and removes nothing.
        If (m_vAttributeDefinitions.Count() > iIndex) Then
            m_vAttributeDefinitions.RemoveAt(iIndex)
        Else
            Return 1
        End If

        Return 0
    End Function

    Public Function Attributes(ByVal index As Integer) As AttributeDefinition
        Return m_vAttributeDefinitions(index)
    End Function

#End Region

#Region "Accessors and Mutators"
    Public Function GetObjectiveType() As Integer
        Return CInt(m_ObjectiveType)
    End Function
    Public Sub SetObjectiveType(ByVal objType As ObjectiveType)
        m_ObjectiveType = objType
    End Sub

    Public Function GetProblemType() As Integer
        Return CInt(m_ProblemType)
    End Function
    Public Sub SetProblemType(ByVal probType As ProblemType)
        m_ProblemType = probType
    End Sub

    Public Function GetPerformanceBase() As Integer
        Return CInt(m_PerformanceBase)
    End Function
    Public Sub SetPerformanceBase(ByVal pBase As DataSetType)
        m_PerformanceBase = pBase
    End Sub

    Public Function GetSearchType() As Integer
        Return CInt(m_SearchType)
    End Function
    Public Sub SetSearchType(ByVal searchType As SearchAlgorithmType)
        m_SearchType = searchType
    End Sub

    Public Function GetStopCriteria() As Integer
        Return CInt(m_StopCriteria)
    End Function
    Public Sub SetStopCriteria(ByVal stopType As StopCriteriaType)
        m_StopCriteria = stopType
    End Sub
    ''' <summary>
    ''' Number of inputs to each neuron / unneuron
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNumberOfInputs() As Integer
        Return m_vAttributeDefinitions.Count
    End Function

    Public Function GetMaxNumberOfLags() As Integer
        Dim i As Integer
        Dim numInputs As Integer
        Dim dblMaxInputs As Integer

        numInputs = GetNumberOfInputs()
        i = 0
        ' With no attributes the result is -1.
        dblMaxInputs = -1
        For i = 0 To numInputs - 1
            dblMaxInputs = Math.Max(dblMaxInputs, Attributes(i).numberOfLags)
        Next

        Return dblMaxInputs
    End Function
    Public Function GetNumberOfExpandedInputs() As Integer
        Dim i As Integer = 0
        Dim numExpandedInputs As Integer = 0

        ' Lags 2, 1 and 3 give 6 expanded inputs.
        For i = 0 To GetNumberOfInputs() - 1
            numExpandedInputs = numExpandedInputs + Attributes(i).numberOfLags
        Next

        Return numExpandedInputs
    End Function
    Public Function GetChosenInputs() As clsJALDATIXVector
        Return m_vChosenInputs
    End Function

    Public Function GetInputSelectionPath() As List(Of InputSetObjective)
        Return m_InputSelectionPath
    End Function

    Public Function GetNumberOfDesiredOutputs() As Integer
        Return m_iNumberOfDesiredOutputs
    End Function

    Public Function GetNumberOfRecords() As Integer
        Return m_iNumberOfRecords
    End Function

#End Region

#Region "Dataset Loading and Processing"
    ''' <summary>
    ''' Load the dataset into the dataset array
    ''' </summary>
    ''' <param name="dblInputArray"></param>
    ''' <param name="dblDesiredOutputArray"></param>
    ''' <param name="iNumberOfInputs"></param>
    ''' <param name="iNumberOfRecords"></param>
    ''' <param name="iNumberOfDesiredOutputs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDataSet(ByVal dblInputArray As Double(), ByVal dblDesiredOutputArray As Double(), ByVal iNumberOfInputs As Integer, ByVal iNumberOfRecords As Integer, ByVal iNumberOfDesiredOutputs As Integer) As Integer
        ' The sizes are stored before the arrays are rebuilt, so every later Get call and tag call
        ' sees the new record count.
        m_iNumberOfDesiredOutputs = iNumberOfDesiredOutputs
        m_iNumberOfRecords = iNumberOfRecords

        If (Not ((m_dblInputArray Is Nothing))) Then
            m_dblInputArray = Nothing
        End If

        If (Not ((m_dblDesiredOutputArray Is Nothing))) Then
            m_dblDesiredOutputArray = Nothing
        End If

        m_dblInputArray = New Double(iNumberOfInputs * iNumberOfRecords - 1) {}
        m_dblDesiredOutputArray = New Double(iNumberOfDesiredOutputs * iNumberOfRecords - 1) {}

        Dim i As Integer = 0
        Dim j As Integer = 0

        ' Load the data into the array
        ' generate the transpose
        For i = 0 To iNumberOfRecords - 1
            For j = 0 To iNumberOfInputs - 1
                ' The caller's data is row-major (record i, input j at i * inputs + j) and is
                ' stored column-major (j * records + i). With 2 inputs and 3 records, record 1
                ' input 0 moves from element 2 to element 1. The caller's arrays must hold at
                ' least records times inputs values.
                m_dblInputArray(j * iNumberOfRecords + i) = dblInputArray(i * iNumberOfInputs + j)
            Next

            For j = 0 To iNumberOfDesiredOutputs - 1
                m_dblDesiredOutputArray(j * iNumberOfRecords + i) = dblDesiredOutputArray(i * iNumberOfDesiredOutputs + j)
            Next
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Set each record to the appropriate data set.
    ''' </summary>
    ''' <param name="iStartRecord">Start record number</param>
    ''' <param name="iEndRecord">End record number (must be less than number of records)</param>
    ''' <param name="dst">Dataset type for the current record which belongs to the start-end interval</param>
    ''' <param name="bNew">Create a new tag array before tagging</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDataSetTag(ByVal iStartRecord As Integer, ByVal iEndRecord As Integer, ByVal dst As DataSetType, ByVal bNew As Boolean) As Integer
        Dim i As Integer = 0

        ' Only the upper end is checked. iStartRecord must be 0 or more, and with bNew False a tag
        ' array must already exist.
        If (iEndRecord >= m_iNumberOfRecords) Then
            Return 1
        End If

        If bNew Then
            If (Not (m_DataSetTag Is Nothing)) Then
                m_DataSetTag = Nothing
            End If

            ' A new Int32 array starts at 0, so records outside the given range carry tag 0.
            m_DataSetTag = New Int32(m_iNumberOfRecords - 1) {}
        End If

        For i = iStartRecord To iEndRecord
            m_DataSetTag(i) = CInt(dst)
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Set the dataset tag for each record in the dataset
    ''' </summary>
    ''' <param name="iTrainRecords">Number of training records</param>
    ''' <param name="iCVRecords">Number of CV records</param>
    ''' <param name="iTestRecords">Number of test records</param>
    ''' <param name="bRandomize">Randomize choice of records (TRUE) or sequential tagging (False)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDataSetTag(ByRef iTrainRecords As Integer, ByRef iCVRecords As Integer, ByRef iTestRecords As Integer, ByVal bRandomize As Boolean) As Integer

        Dim i As Integer = 0
        Dim number As Integer
        Dim iUnprocessed As Integer
        Dim vcandidates As List(Of KeyValuePair(Of Integer, Integer))
        Dim vcenum As List(Of KeyValuePair(Of Integer, Integer)).Enumerator

        number = GetNumberOfRecords()
        iUnprocessed = number
        ' Negative counts are clamped to 0. iTestRecords is not checked: it is overwritten through
        ' ByRef with whatever remains. With 100 records, 60 train and 25 CV, test becomes 15.
        iTrainRecords = Math.Max(0, iTrainRecords)
        iTestRecords = Math.Max(0, iTestRecords)
        iCVRecords = Math.Max(0, iCVRecords)

        If (iTrainRecords > number) Then
            Return 1
        End If
        iUnprocessed = number - iTrainRecords

        If (iCVRecords > iUnprocessed) Then
            Return 2
        End If
        iUnprocessed = iUnprocessed - iCVRecords
        iTestRecords = iUnprocessed

        ' Now we randomize the record indexes for each dataset

        vcandidates = New List(Of KeyValuePair(Of Integer, Integer))

        vcenum = Nothing

        For i = 0 To number - 1
            If bRandomize Then
                ' Random keys shuffle the records once the list is sorted by key. In the
                ' sequential case the key is the record index, so the first iTrainRecords records
                ' become training.
                vcandidates.Add(New KeyValuePair(Of Integer, Integer)(modJALDATIXRandomNumbers.NextNumber(), i))
            Else
                vcandidates.Add(New KeyValuePair(Of Integer, Integer)(i, i))
            End If
        Next

        vcandidates.Sort(Function(x, y) x.Key.CompareTo(y.Key))

        ' Delete the dataset tag if it exists
        If (Not (m_DataSetTag Is Nothing)) Then
            m_DataSetTag = Nothing
        End If

        m_DataSetTag = New Int32(number - 1) {}

        i = 0

        ' Now assign all records sequentially
        vcenum = vcandidates.GetEnumerator

        While vcenum.MoveNext
            ' Records are handed out in sorted-key order: first the training count, then the CV
            ' count, and the rest go to test.
            If (i < iTrainRecords) Then
                m_DataSetTag(vcenum.Current.Value) = CInt(DataSetType.Train)
            ElseIf (i < (iTrainRecords + iCVRecords)) Then
                m_DataSetTag(vcenum.Current.Value) = CInt(DataSetType.CV)
            Else
                m_DataSetTag(vcenum.Current.Value) = CInt(DataSetType.Test)
            End If

            i = i + 1
        End While

        Return 0
    End Function

    ''' <summary>
    ''' Assign a dataset tag based on the given portion composition of the dataset
    ''' </summary>
    ''' <param name="dblTrainPortion">Training portion of the dataset</param>
    ''' <param name="dblCVPortion">Cross validation portion of the dataset</param>
    ''' <param name="dblTestPortion">Test portion of the dataset</param>
    ''' <param name="bRandomize">Flag indicating whether assignment is done in a random (True) or a sequential fashion (false)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetDataSetTag(ByVal dblTrainPortion As Double, ByVal dblCVPortion As Double, ByVal dblTestPortion As Double, ByVal bRandomize As Boolean) As Integer
        Dim TrainRecords As Integer
        Dim CVRecords As Integer
        Dim TestRecords As Integer
        Dim iNumberOfRecords As Integer
        Dim iResult As Integer

        iNumberOfRecords = GetNumberOfRecords()

        ' CInt rounds to nearest with halves to even. With 101 records and portions 0.6 and 0.2,
        ' train gets 61 and CV 20, and the overload below recomputes test as the remainder, 20.
        ' Portions whose rounded counts exceed the record count return 2.
        TrainRecords = CInt(iNumberOfRecords * dblTrainPortion)
        CVRecords = CInt(iNumberOfRecords * dblCVPortion)
        TestRecords = iNumberOfRecords - TrainRecords - CVRecords

        iResult = SetDataSetTag(TrainRecords, CVRecords, TestRecords, bRandomize)

        Return iResult
    End Function

    ''' <summary>
    ''' The A-to-D bounds must exist before the tables are built, because generation bins analog
    ''' values with them. Codes 1 to 4 name the failing step. The tables are not cleared here, so a
    ''' second call adds every record's counts again into the same patterns.
    ''' </summary>
    Public Function Initialization() As Integer
        Dim result As Integer = 0

        ' For each dimension in the data, get the A to D table
        result = InitializeAToDTable()
        If (result <> 0) Then
            Return 1
        End If

        ' Generate the table for the entire train data
        result = ClusterTableGenerate(m_TrainClusterTable, DataSetType.Train)
        If (result <> 0) Then
            Return 2
        End If
        ClusterTableUpdateDerivedStatistics(m_TrainClusterTable)

        ' Generate table for the Cross validate data
        result = ClusterTableGenerate(m_CVClusterTable, DataSetType.CV)
        If (result <> 0) Then
            Return 3
        End If
        ClusterTableUpdateDerivedStatistics(m_CVClusterTable)

        ' Generate the relevant test table
        result = ClusterTableGenerate(m_TestClusterTable, DataSetType.Test)
        If (result <> 0) Then
            Return 4
        End If
        ClusterTableUpdateDerivedStatistics(m_TestClusterTable)
        Return result
    End Function

    ''' <summary>
    ''' Find an AToD table simply based on the number of
    ''' available intervals
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function InitializeAToDTable() As Integer
        Dim i As Integer = 0
        Dim result As Integer
        Dim numInputs As Integer
        Dim j As Integer = 0
        Dim modifiedDblClusters As Double()
        ' The bounds array for each attribute holds numIntervals - 1 entries.
        Dim numIntervals As Integer
        Dim vAToDBoundsClone As clsJALDATIXVector

        result = 0
        numInputs = GetNumberOfInputs()

        ' Process all the inputs and compute their bounds
        For i = 0 To numInputs - 1
            ' Get the number of bins for the current attribute
            numIntervals = Attributes(i).numberOfIntervals
            ' Allocate the bounds array
            modifiedDblClusters = New Double(numIntervals - 2) {}
            ' Use the discretization scheme of the attribute - Entropy based discretization scheme
            ' default
            Select Case Attributes(i).discretizationType
                Case (DiscretizationType.EqualInterval)
                    result = CInt(EqualIntervalBinning(m_dblInputArray, m_iNumberOfRecords, modifiedDblClusters, numIntervals, i * m_iNumberOfRecords))
                    Exit Select
                Case (DiscretizationType.STDEqualInterval)
                    result = CInt(STDEqualIntervalBinning(m_dblInputArray, m_iNumberOfRecords, modifiedDblClusters, numIntervals, i * m_iNumberOfRecords))
                    Exit Select
                Case (DiscretizationType.Histogram)
                    result = CInt(HistogramBinning(m_dblInputArray, m_iNumberOfRecords, modifiedDblClusters, numIntervals, i * m_iNumberOfRecords))
                    Exit Select
                Case Else
                    ' The bounds array and numIntervals go in ByRef because entropy-based binning
                    ' may replace the array and lower the interval count. The vector built next
                    ' uses the updated numIntervals - 1 as its length. Any discretization type not
                    ' matched above falls through to this scheme.
                    result = CInt(EntropyBasedBinning(i, modifiedDblClusters, numIntervals))
                    Exit Select
            End Select

            ' Proceed to copy the modified bound array to the particular vector
            vAToDBoundsClone = New clsJALDATIXVector(modifiedDblClusters, numIntervals - 1, 0)
            ' Bounds are computed for binary attributes as well, but generation reads them only
            ' for analog ones.
            Attributes(i).vAToDBounds = New clsJALDATIXVector(vAToDBoundsClone)
            modifiedDblClusters = Nothing
        Next

        Return result
    End Function
#End Region

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="dblInputArray">Input Array Data (must be long to accomodate all Lags of data)</param>
    ''' <param name="dblDesiredOutputArray">Desired Output Array Data (must be long to accomodate all Lags of data)</param>
    ''' <param name="iNumberOfInputs">Number of Inputs (used to vertify the suffice of data)</param>
    ''' <param name="iNumberOfRecords">Number of Records</param>
    ''' <param name="iNumberOfDesiredOutputs">Number of desired outputs</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef dblInputArray As Double(), ByRef dblDesiredOutputArray As Double(), ByVal iNumberOfInputs As Integer, ByVal iNumberOfRecords As Integer, ByVal iNumberOfDesiredOutputs As Integer)

        ' First keep this class from destroying a non empty library
        m_dblInputArray = Nothing
        m_dblDesiredOutputArray = Nothing
        m_DataSetTag = Nothing

        ' Provide default objective type, problem type and search structure
        m_ProblemType = ProblemType.Classification
        ' The defaults are classification, detection probability, the CV base, forward search and
        ' one lookout.
        m_ObjectiveType = ObjectiveType.DetectionProbability
        m_PerformanceBase = DataSetType.CV
        m_SearchType = SearchAlgorithmType.ForwardSearch
        m_StopCriteria = StopCriteriaType.OneLookout

        ' Load the dataset from fast access from the input data
        SetDataSet(dblInputArray, dblDesiredOutputArray, iNumberOfInputs, iNumberOfRecords, iNumberOfDesiredOutputs)

    End Sub

    ''' <summary>
    ''' A class made this way needs SetDataSet before any tagging, since tags are sized from the
    ''' stored record count.
    ''' </summary>
    Public Sub New()
        ' First keep this class from destroying a non empty library
        m_dblInputArray = Nothing
        m_dblDesiredOutputArray = Nothing
        m_DataSetTag = Nothing

        ' Provide default objective type, problem type and search structure
        m_ProblemType = ProblemType.Classification
        m_ObjectiveType = ObjectiveType.DetectionProbability
        m_PerformanceBase = DataSetType.CV
        m_SearchType = SearchAlgorithmType.ForwardSearch
        m_StopCriteria = StopCriteriaType.OneLookout
    End Sub

    ''' <summary>
    ''' Destructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose()
        ' Only drops the array references; nothing else is released.
        Dim i As Integer = 0

        ' Free up memory
        If (Not (m_dblInputArray Is Nothing)) Then
            m_dblInputArray = Nothing
        End If

        If (Not (m_dblDesiredOutputArray Is Nothing)) Then
            m_dblDesiredOutputArray = Nothing
        End If

        If (Not (m_DataSetTag Is Nothing)) Then
            m_DataSetTag = Nothing
        End If
    End Sub
#End Region

#Region "Greedy Search Elimination"
    ''' <summary>
    ''' Does greedy search for input selection. Starts with the empty set and adds
    ''' inputs that improve the objective the most (maximizes the objective). 
    ''' Selects based on the training portion of the cluster table; the objective
    ''' is evaluated on the CV portion of the cluster table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GreedySearch(ByVal vChosenInputs As clsJALDATIXVector) As Integer
        Dim result As Integer = 0
        Dim i As Integer = 0
        Dim numExpInputs As Integer = GetNumberOfExpandedInputs() ' Number of expanded inputs
        Dim numAdd As Integer = 0 ' Number of attributes still available to add
        Dim theta As Double = 0.0 ' Objective
        Dim bestTheta As Double = -1.0 ' Best objective so far
        Dim optAdd As Integer = 0 ' Optimum attribute to add
        Dim mTrainTable As New List(Of Cluster)
        Dim mCVTable As New List(Of Cluster)
        Dim inputSetObj As InputSetObjective
        Dim currSelAttribs As clsJALDATIXVector
        Dim currTheseAttribs As New clsJALDATIXVector(numExpInputs, 0.0) ' Attributes currently available to add

        ' Initialize the selected attributes and the input selection path
        currSelAttribs = New clsJALDATIXVector()
        inputSetObj = New InputSetObjective()
        m_InputSelectionPath.Clear()

        ' It is assumed that the data has been loaded properly. So 
        ' no need again to initialize the A to D table and the lags

        ' That aside, the cluster table must be filled up properly prior to searches

        result = ClusterTableGenerate(mTrainTable, DataSetType.Train)
        ' Each search builds its own tables from the current tags and bounds, so
        ' InitializeAToDTable must have run first.
        result = ClusterTableGenerate(mCVTable, DataSetType.CV)

        ' Fill the set of attributes available to add
        For i = 0 To numExpInputs - 1
            ' The candidates are the expanded attribute indexes 0 to n - 1.
            currTheseAttribs(i) = i
        Next

        ' We now wrap to select the best feature iteratively.
        ' Continue selecting features and testing them until no attribute improves the objective
        While (currTheseAttribs.Count <> 0)
            ' For each of the remaining attributes, push to
            ' the available attributes and evaluate their fitting. 
            numAdd = currTheseAttribs.Count
            ' i is a position in currTheseAttribs, not an attribute number. optAdd keeps that
            ' position, and currTheseAttribs(optAdd) gives the attribute.
            For i = 0 To numAdd - 1
                ' Tentatively add the selected attribute
                currSelAttribs.PushBack(currTheseAttribs(i))
                theta = ClusterTableObjective(New List(Of Cluster)(mTrainTable), New List(Of Cluster)(mCVTable), m_ObjectiveType, New clsJALDATIXVector(currSelAttribs))

                If theta > bestTheta Then
                    bestTheta = theta
                    optAdd = i
                End If
                ' Removes the tentative attribute so the next candidate is scored against the same
                ' base set.
                currSelAttribs.PopBack()
            Next
            ' Check to see if this step improved our objective
            If (optAdd < 0) Then
                Exit While
            End If
            ' Add the best attribute and push into the selection set that will produce the evaluation result
            currSelAttribs.PushBack(currTheseAttribs(optAdd))
            ' Then delete the attribute from the set of attributes to be selected
            currTheseAttribs.Delete(optAdd)
            ' Push the best objective and the corresponding input set to
            ' the input selection path
            inputSetObj.objectiveValue = bestTheta
            inputSetObj.inputSet = New clsJALDATIXVector(currSelAttribs)
            m_InputSelectionPath.Add(inputSetObj)
            optAdd = -1
        End While

        ' Get the optimal input set
        result = GetOptimalInputSet(vChosenInputs, bestTheta)
        m_vChosenInputs = vChosenInputs

        Return result
    End Function

#End Region

#Region "Backward Elimination"
    ''' <summary>
    ''' Does backtracking for input selection. The performance measure to use 
    ''' from optimization is decided by the base upon which the optimization is done
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BackElimination(ByVal vChosenInputs As clsJALDATIXVector) As Integer
        Dim result As Integer = 0
        Dim i As Integer = 0
        Dim numExpInputs As Integer = GetNumberOfExpandedInputs() ' Number of expanded inputs
        Dim numDel As Integer = 0 'Number of Attributes to delete
        Dim optDelete As Integer
        Dim numCurExpInputs As Integer = 0 ' Number of currently selected attributes
        Dim theta As Double
        Dim bestTheta As Double
        Dim mTrainTable As List(Of Cluster)
        Dim mCVTable As List(Of Cluster)
        Dim inputSetObj As InputSetObjective
        Dim tempAttribs As clsJALDATIXVector
        Dim currTheseAttribs As New clsJALDATIXVector(numExpInputs)

        optDelete = -1
        theta = 0.0
        bestTheta = -1.0
        mTrainTable = New List(Of Cluster)
        mCVTable = New List(Of Cluster)
        tempAttribs = New clsJALDATIXVector()
        inputSetObj = New InputSetObjective()
        ' Initialize Input Selection Path
        m_InputSelectionPath.Clear()
        ' It is assumed that the data has been loaded properly. So 
        ' no need again to initialize the A to D table and the lags

        ' That aside, the cluster table must be filled up properly prior to searches

        result = ClusterTableGenerate(mTrainTable, DataSetType.Train)
        result = ClusterTableGenerate(mCVTable, DataSetType.CV)

        ' We now have everything set up for backward elimination
        ' First create the original set

        For i = 0 To numExpInputs - 1
            currTheseAttribs(i) = i
        Next

        ' We now backtrack to select the best feature iteratively.
        ' Continue selecting features and testing them until the stopping criteria is met
        ' First get the current number of inputs
        numCurExpInputs = currTheseAttribs.Count
        ' Get the objective from the full set of attributes
        bestTheta = ClusterTableObjective(New List(Of Cluster)(mTrainTable), New List(Of Cluster)(mCVTable), m_ObjectiveType, New clsJALDATIXVector(currTheseAttribs))

        ' The loop ends once no single removal keeps the objective, or when no attributes are
        ' left.
        While (currTheseAttribs.Count <> 0)
            ' For each of the remaining attributes, delete them from
            ' the available attributes and evaluate fitness. 
            numDel = currTheseAttribs.Count
            For i = 0 To numDel - 1
                ' Make a new copy of the current list of attributes
                tempAttribs = New clsJALDATIXVector(currTheseAttribs)
                ' Delete the particular element
                tempAttribs.Delete(i)
                ' Each candidate set is the current set without the attribute at position i.
                theta = ClusterTableObjective(New List(Of Cluster)(mTrainTable), New List(Of Cluster)(mCVTable), m_ObjectiveType, New clsJALDATIXVector(tempAttribs))

                ' Check to see if the current selection does not reduce the objective
                If theta >= bestTheta Then
                    ' Remember the best objective so far and the least important attribute so far
                    ' Because this is backwards elimination, assign best theta to the equal case too
                    bestTheta = theta
                    ' Backward elimination takes the first removal that keeps the objective at or
                    ' above the best so far, not the best removal. Attribute order therefore
                    ' matters: if dropping position 0 ties the best, position 0 goes without the
                    ' others being tried. The equal case counts as acceptable, so a removal that
                    ' costs nothing is always taken.
                    optDelete = i
                    Exit For
                End If
            Next
            ' Check to see if an attribute could be deleted without reducing the objective
            If (optDelete < 0) Then
                Exit While
            End If
            ' If so, delete that attribute.
            currTheseAttribs.Delete(optDelete)
            inputSetObj.objectiveValue = bestTheta
            inputSetObj.inputSet = New clsJALDATIXVector(currTheseAttribs)
            m_InputSelectionPath.Add(inputSetObj)
            optDelete = -1
        End While

        ' Get the optimal input set
        result = GetOptimalInputSet(vChosenInputs, bestTheta)
        m_vChosenInputs = vChosenInputs

        Return result
    End Function

    ''' <summary>
    ''' Main function to execute in the clsJALDATIXInputSelection class. Identifies
    ''' the best input set based on the search parameters sent and the search
    ''' objectives. Performs all the necessary dataset checking and necessary
    ''' pre processing.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SelectInputSet() As Integer
        Dim result As Integer = 0

        ' Perform initialization
        result = InitializeAToDTable()

        ' Check the search type - either a forwards search a backwards elimination (or rejection)
        If (m_SearchType = SearchAlgorithmType.ForwardSearch) Then
            ' Any search type other than ForwardSearch runs backward elimination. Dataset tags
            ' must already be set.
            result = GreedySearch(m_vChosenInputs)
        Else
            result = BackElimination(m_vChosenInputs)
        End If

        Return result
    End Function
#End Region

End Class
End Namespace
