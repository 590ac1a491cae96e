Option Explicit On
Option Strict On

Imports SELTEDOR.LocalUtility
Imports SELTEDOR.LinearAlgebra
Imports SELTEDOR.Global_Tools
Imports SELTEDOR.Thread_Manager
Imports SELTEDOR.NOptimization
Imports SELTEDOR.PatternRecognition

Namespace SELTEDOR.DimensionReduction
''' <summary>
''' This class is used to project input vectors from a higher dimension to a lower dimension through the use of a number
''' of projection algorithms. This vector projection process can allow lower performing machine learning models to perform
''' significantly better by finding patterns or similarities in the input vectors. This process can filter noise or other
''' unwanted local structures in the data set being modeled.
''' </summary>
Friend Class clsJALDATIXInputProjection
    ''' <summary>A dictionary structure to hold configuration information about the projection algorithm</summary>
    Private m_ParamList As New SortedDictionary(Of Integer, Double)
    ''' <summary>Holds all the input vectors for training</summary>
    Private m_InputArray() As Double = Nothing
    ''' <summary>Holds the Transformation matrix</summary>
    Private m_Transformation() As Double = Nothing
    ''' <summary>Flag that specifies that this mode has been trained</summary>
    Private m_IsTrained As Boolean
    ''' <summary>
    ''' This module utilizes the L2 norm to find the nearest centoid for the given point
    ''' </summary>
    ''' <param name="centroids">the centroids being tested</param>
    ''' <param name="point">the current point being checked against the centroids</param>
    ''' <param name="numberOfInputs">the number of inputs of the input point and each centroid</param>
    ''' <param name="numberOfCentroids">the number of centroids</param>
    ''' <param name="nearestCentroid">the nearest centroid to the point, this value is the index of the centroid</param>
    ''' <param name="distance">the distance from the centroid to the point, this value is the L2 distance</param>
    ''' <param name="firstPointOffset">the offset of the start of the wanted vector in the first array</param>
    ''' <param name="secondPointOffset">the offset of the start of the wanted vector in the second array</param>
    ''' <returns>true if the point is an exact match to a centroid, false if the point is not exactly on a centroid </returns>
    Private Function L2NearestCentroid(ByRef centroids() As Double, ByRef point() As Double, ByVal numberOfInputs As Integer, ByVal numberOfCentroids As Integer, _
                                       ByRef nearestCentroid As Integer, ByRef distance As Double, Optional ByVal firstPointOffset As Integer = 0, Optional ByVal secondPointOffset As Integer = 0) As Boolean
        Dim i As Integer = 0                  'counter variable
        Dim isExactMatch As Boolean = False   'the flag that is set if the point matches a centroid
        Dim nDistanceL2 As Double             'the minimum distance found so far

        'use the first centroid as the base
        nDistanceL2 = clsJALDATIXUtility.L2Distance(centroids, point, numberOfInputs, firstPointOffset, secondPointOffset)
        nearestCentroid = 0

        'go though each centroid and see if there is one closer
        For i = 1 To numberOfCentroids - 1
            'get the L2 norm for the input
            distance = clsJALDATIXUtility.L2Distance(centroids, point, numberOfInputs, firstPointOffset + (i * numberOfInputs), secondPointOffset)

            'if a new minimum distance is found, record its index and the new minimum
            If distance <= nDistanceL2 Then
                nDistanceL2 = distance
                nearestCentroid = i
            End If
        Next i

        'set the distance to the current minimum
        distance = nDistanceL2

        'set return value
        If distance = 0 Then
            'an identical centroid found
            isExactMatch = True
        Else
            isExactMatch = False
        End If

        Return isExactMatch
    End Function

    ''' <summary>
    ''' Handles the projection of data from the higher dimension to a lower dimension using K-Mean Clustering
    ''' </summary>
    ''' <returns>True if successful, False otherwise</returns>
    Private Function KMeanClusteringProjection(ByRef examplarIn() As Double, _
                                               examplarOut() As Double) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success
        Dim i As Integer    'counter variable

        If (examplarOut Is Nothing) OrElse (examplarIn Is Nothing) Then
            funcReturn = ProjectionRC.BadFunctionParameters
        ElseIf HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False Then
            funcReturn = ProjectionRC.MissingParameters
        Else
            ' For KMean the row count equals the number of transformed inputs, so there is one
            ' output per centroid.
            Dim nCentroids As Integer = GetNumberOfRowsTrans()
            Dim nInputs As Integer = GetNumberOfInputs()

            'the relationship of the examplar and the centroids is simply the correlation
            For i = 0 To nCentroids - 1
                examplarOut(i) = clsJALDATIXUtility.Correlation(examplarIn, m_Transformation, nInputs, 0, i * nInputs)
            Next
        End If


        Return funcReturn
    End Function

    ''' <summary>
    ''' Sets the centroids to the first K input rows. The routine uses if the first centroid has any identical 
    ''' copies or if there is a centroid that has a zero length. It will remove those centroids and find more
    ''' until there are K centroids or fail.
    ''' </summary>
    ''' <param name="centroid">The centroid array to be populated. This array MUST be K * numOfInputs in size</param>
    ''' <param name="k">The number of centroids to find</param>
    ''' <returns>True if the initialization was successful, false otherwise.</returns>
    Private Function InitializeCentroids(ByRef centroid() As Double, ByVal k As Integer, Optional ByVal randomized As Boolean = True) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success  'the return code for this function
        Dim i As Integer                                    'loop counter variable
        Dim j As Integer                                    'loop counter variable
        Dim k2 As Integer                                   'set the number of centroids being searched for
        Dim nearestCentroid As Integer                      'the nearest centroid to the input vector
        Dim exactMatch As Boolean                           'flags that the input is identical to one of the centroids
        Dim nInputs As Integer                              'the number of inputs
        Dim nExemplars As Integer                           'the number of examplars
        Dim nTransInputs As Integer                         'the number of transformed inputs
        Dim exampleCount As New List(Of Integer)            'the index of examplars 
        Dim distance As Double                              'the distance from the nearest centroid

        Try
            'check for needed parameters
            If HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then
                retCode = ProjectionRC.MissingParameters
            Else
                'get number of inputs and centroids
                i = 0
                nInputs = GetNumberOfInputs()
                nExemplars = GetNumberOfExemplars()
                nTransInputs = GetNumberOfTransformedInputs()

                'create randomized queue of examplars
                For i = 0 To nExemplars - 1
                    exampleCount.Add(i)
                Next
                If randomized Then clsJALDATIXUtility.Shuffle(exampleCount)

                'the first centroid is the first vector
                k2 = 1                      'set the number of centroids being searched for
                nearestCentroid = 0         'set the nearest centroid as the first
                exactMatch = False          'there is no exact match yet
                ' The first centroid is always stored exemplar 0, whatever the shuffle order.
                retCode = clsJALDATIXUtility.CopyVector(centroid, m_InputArray, nInputs, 0, 0)  'set the first centroid

                'set other centroids
                If retCode = ProjectionRC.Success Then
                    'check each input
                    distance = Double.MaxValue
                    For j = 1 To nExemplars - 1
                        'get the nearest centroid
                        exactMatch = L2NearestCentroid(centroid, m_InputArray, nInputs, k2, nearestCentroid, distance, 0, exampleCount(j) * nInputs)

                        'if not exactly on a centroid, place the input vector in the next available centroid
                        If exactMatch = False Then
                            ' The new centroid goes to slot k2 at offset k2*nInputs, which is why
                            ' centroid must hold k*nInputs values.
                            retCode = clsJALDATIXUtility.CopyVector(centroid, m_InputArray, nInputs, k2 * nInputs, exampleCount(j) * nInputs)
                            k2 += 1
                        End If

                        'if the wanted number of centroids are reached, exit
                        If k2 >= k OrElse retCode <> ProjectionRC.Success Then
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch exc As Exception
            retCode = ProjectionRC.Exception
        End Try

        Return retCode
    End Function

    ''' <summary>
    ''' This function does the K-Mean Clustering Algorithm
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>True if the generation was successful.</returns>
    Private Function KMeanClustering(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success      'the return code message
        Dim nRow As Integer                                     'the current row of the transformation being updated
        Dim nCol As Integer                                     'the current column of the input being used
        Dim nTrans As Integer                                   'the number of rows of the transformation
        Dim nInputs As Integer                                  'the number of input entries
        Dim nExemplars As Integer                               'the number of input vectors 
        Dim nOutputs As Integer                                 'the number of transformation outputs
        Dim kMeans As PatternRecognition.clsNDNLKMeanClustering 'an object that the function creates and uses to find the clusters
        Dim centroids As clsJALDATIXMatrix                          'the matrix that holds all the centroids
        Dim err As Double                                       'the mean square error of the training so far

        'check for needed parameters
        If HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False Then
            retCode = ProjectionRC.MissingParameters
            Return retCode
        End If

        'set default values
        nRow = 0
        nCol = 0
        nTrans = GetNumberOfTransformedInputs()
        nInputs = GetNumberOfInputs()
        nExemplars = GetNumberOfExemplars()
        nOutputs = GetNumberOfTransformedInputs()
        err = -1.0#

        'check state
        If nExemplars < nTrans Then
            retCode = ProjectionRC.IncorrectState
            Return retCode
        ElseIf m_Transformation Is Nothing OrElse m_Transformation.Count < (nInputs * nTrans) Then
            retCode = ProjectionRC.IncorrectState
            Return retCode
        ElseIf m_Transformation.Count() < (GetNumberOfRowsTrans() * nInputs) Then
            retCode = ProjectionRC.IncorrectState
            Return retCode
        End If

        'zero out the transformation matrix
        For nRow = 0 To (nInputs * nTrans) - 1
            m_Transformation(nRow) = 0.0#
        Next

        'create the kMeans object
        kMeans = New PatternRecognition.clsNDNLKMeanClustering(m_InputArray, nExemplars, nInputs, nTrans)

        'do the clustering
        retCode = kMeans.Train(threadController, progressDelegate)

        If retCode = ProjectionRC.Success Then
            'if done with no error, get the centroids
            centroids = kMeans.GetCentroids()

            'set the transformation as a projection to the centroids
            For nRow = 0 To GetNumberOfRowsTrans() - 1
                For nCol = 0 To nInputs - 1
                    ' The matrix is row-major: centroid r occupies offsets r*nInputs to
                    ' r*nInputs+nInputs-1.
                    m_Transformation((nRow * nInputs) + nCol) = centroids(nRow)(nCol)
                Next
            Next
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' This function does the Principle Component Analysis Algorithm. It treats every input column as
    ''' a arbitrary feature and calculates the eigenvectors of each feature. The vectors are normalized
    ''' and sorted by the eigen values. The transformation matrix is set such that m_Transformation(j)(i)
    ''' defines the i(th) feature of the j(th) eigenvector. Note that the (number of inputs + 1) by
    ''' (number of inputs) matrix is filled. The extra row holds the adjustment vector for each mean.
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>True if the generation was successful.</returns>
    Private Function PrincipleComponentAnalysis(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success          'the return code message
        Dim i As Integer                                            'the current row of the transformation being updated
        Dim j As Integer                                            'the current column of the input being used
        Dim nTrans As Integer                                       'the number of rows in the transformation matrix
        Dim nInputs As Integer                                      'the number of inputs in a full input array
        Dim nExemplars As Integer                                   'the number of input vectors
        Dim Vmatrix As clsJALDATIXMatrix                                'a returned matrix that holds the transpose of the diagonalized eigen vectors of the covariance matrix of the data
        Dim mean As clsJALDATIXMatrix                                   'a returned matrix that holds the means vector of the data
        Dim pca As PatternRecognition.clsJALDATIXPrincipleComponentAnalysis 'a principal component analyzer object that is used to create the sorted normalized diagonalized eigen vectors

        Try
            'check for needed parameters
            If HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then
                retCode = ProjectionRC.MissingParameters
                Return retCode
            ElseIf m_Transformation Is Nothing OrElse m_Transformation.Count() < (GetNumberOfInputs() * GetNumberOfInputs()) Then
                retCode = ProjectionRC.IncorrectState
                Return retCode
            End If

            'set default values
            i = 0
            j = 0
            nTrans = GetNumberOfTransformedInputs()
            nInputs = GetNumberOfInputs()
            nExemplars = GetNumberOfExemplars()


            'create the pca object
            pca = New PatternRecognition.clsJALDATIXPrincipleComponentAnalysis(nExemplars, nInputs, m_InputArray)

            'do training
            retCode = pca.GetEigens(threadController, progressDelegate)

            'if done with no error, create the transformation matrix
            If retCode = ProjectionRC.Success Then
                'get the Vmatrix (a normalized eigen basis converter) and the mean vector from the pca object
                Vmatrix = pca.TransformationMatrix(nInputs)
                mean = pca.MeanVector()

                'build the transformation matrix
                For i = 0 To nInputs - 1
                    For j = 0 To nInputs - 1
                        ' A True result from the controller ends the copy with ThreadStopped.
                        If threadController.StopRequested(False) = False Then
                            m_Transformation((i * nInputs) + j) = Vmatrix(i)(j)
                        Else
                            retCode = ProjectionRC.ThreadStopped
                            Exit For
                        End If
                    Next

                    'update progress
                    progressDelegate(CDbl(i) / CDbl(nInputs))
                Next

                'build the mean vector
                If retCode = ProjectionRC.Success Then
                    For j = 0 To nInputs - 1
                        ' The mean row starts right after the basis, at offset nInputs squared,
                        ' which is 9 for 3 inputs.
                        m_Transformation((nInputs * nInputs) + j) = mean(0)(j)
                    Next
                End If
            End If
        Catch exc As Exception
            retCode = ProjectionRC.Exception
        End Try

        Return retCode
    End Function

    ''' <summary>
    ''' Handles the projection of data from the higher dimension to a lower dimension using PCA. 
    ''' </summary>
    ''' <returns>True if successful, False otherwise</returns>
    Private Function PCAProjection(ByRef examplarIn() As Double, ByRef examplarOut() As Double) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'the return value
        Dim i As Integer                                        'a counter variable
        Dim A As clsJALDATIXMatrix                                  'the example input vector
        Dim mean As clsJALDATIXMatrix                               'the mean vector
        Dim V As clsJALDATIXMatrix                                  'the V matrix, that normalizes the basis function of the projection
        Dim M As clsJALDATIXMatrix                                  'the transformation matrix that does the weighting for each basis vector

        Try
            'check for needed parameters
            If (examplarOut Is Nothing) OrElse (examplarIn Is Nothing) Then
                funcReturn = ProjectionRC.BadFunctionParameters
                ' Exit Try skips straight to the return with the failure code set.
                Exit Try
            ElseIf HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
                   HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then
                funcReturn = ProjectionRC.MissingParameters
                Exit Try
            End If
            i = 0
            'set values
            Dim nOutputs As Integer = GetNumberOfTransformedInputs()
            Dim nInputs As Integer = GetNumberOfInputs()

            'build matrices
            A = New clsJALDATIXMatrix(examplarIn, 1, nInputs, False, 0)
            ' The mean is read from the extra row stored after the basis.
            mean = New clsJALDATIXMatrix(m_Transformation, 1, nInputs, False, (nInputs * nInputs))

            'get V matrix
            V = New clsJALDATIXMatrix(m_Transformation, nInputs, nInputs, False, 0)
            ' Only the first nOutputs columns are kept, giving an nInputs by nOutputs matrix.
            V.CopyFrom(V.SubMatrix(0, 0, nInputs - 1, nOutputs - 1))

            'project the centered input onto the reduced basis
            M = (A - mean) * V
            M.ToArray(examplarOut, nOutputs)
        Catch exc As Exception
            funcReturn = ProjectionRC.Exception
        End Try

        Return funcReturn
    End Function

    ''' <summary>
    ''' This function does the Self Organizing Map Algorithm. It treats the input space as
    ''' a vector in the normalized sub volume shape of the world space. This lets the 
    ''' Transformation(K) vector act as a center of mass of the area defined by
    ''' the input space. 
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>True if the generation was successful.</returns>
    Private Function SelfOrganizingMap(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success  'the return code message
        Dim nInputs As Integer                              'the current column of the input number
        Dim nRow As Integer                                 'the current row of the transformation being updated
        Dim nTrans As Integer                               'the number of transformation vectors
        Dim nColumns As Integer                             'the number of columns of the transformation Vector
        Dim nDepth As Integer                               'the grid depth of the self organizing map
        Dim nExemplars As Integer                           'the number of input vectors
        Dim self As PatternRecognition.clsJALDATIXSelfOrganizingMap         'a self organizing map object that does the heavy work this function is calling
        Dim som As clsJALDATIXMatrix                            'the returned matrix of units that are used to project the data

        Try
            If HaveParameter(ParameterListKey.SOM_SHAPE_RADIUS) = False OrElse _
               HaveParameter(ParameterListKey.SOM_INIT_LEARNING_RATE) = False OrElse _
               HaveParameter(ParameterListKey.SOM_INIT_SIGMA) = False OrElse _
               HaveParameter(ParameterListKey.SOM_TOTAL_EPOCHS) = False OrElse _
               HaveParameter(ParameterListKey.SOM_GRID_DEPTH) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False Then
                retCode = ProjectionRC.MissingParameters
                Return retCode
            End If

            'set default values
            nRow = 0
            nColumns = 0
            nTrans = GetNumberOfTransformedInputs()
            ' This is the number of nodes along each grid axis.
            nDepth = CInt(GetParameter(ParameterListKey.SOM_GRID_DEPTH))
            nInputs = GetNumberOfInputs()
            nExemplars = GetNumberOfExemplars()

            'create the Self organizing map
            self = New PatternRecognition.clsJALDATIXSelfOrganizingMap(nExemplars, nInputs, m_InputArray)

            'set the self organizing features
            self.ShapeRadius = GetParameter(ParameterListKey.SOM_SHAPE_RADIUS)
            self.InitialLearningRate = GetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE)
            self.InitialNeighborhoodSigma = GetParameter(ParameterListKey.SOM_INIT_SIGMA)
            self.TotalEpochs = CInt(GetParameter(ParameterListKey.SOM_TOTAL_EPOCHS))

            'define the grid
            self.DefineGrid(nTrans, nDepth)

            'do training
            retCode = self.TrainSeq(threadController, progressDelegate)

            'create the transformation matrix
            som = self.GetTransformation(nTrans, nDepth)

            'build the transformation matrix
            For nRow = 0 To GetNumberOfRowsTrans() - 1
                For nColumns = 0 To nInputs - 1
                    ' Unit r occupies offsets r*nInputs onward, as in the KMean layout.
                    m_Transformation((nRow * nInputs) + nColumns) = som(nRow)(nColumns)
                Next
            Next

        Catch exc As Exception
            retCode = ProjectionRC.Exception
        End Try

        Return retCode
    End Function

    ''' <summary>
    ''' Handles the projection of data from the higher dimension to a lower dimension using SOM. 
    ''' </summary>
    ''' <returns>True if successful, False otherwise</returns>
    Private Function SOMProjection(ByRef examplarIn() As Double, examplarOut() As Double) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'the return value of the function
        Dim MinDistance As Double                               'the distance to the unit that matches the input parameters the best
        Dim LeastSumOfDistance As Double                        'the current smallest distance found so far
        Dim i As Integer                                        'counter variable
        Dim j As Integer                                        'counter variable
        Dim som As clsJALDATIXMultiDimMatrix                        'the array of all each units positions and connection values
        Dim input As clsJALDATIXVector                              'a vector that holds the winning units positions
        Dim nInputs As Integer                                  'the number of inputs
        Dim nDepth As Integer                                   'the Self Organizing Feature Map grid depth
        Dim winner As Integer                                   'the index of the unit that is the closest

        If (examplarIn Is Nothing) OrElse (examplarOut Is Nothing) Then
            funcReturn = ProjectionRC.BadFunctionParameters
            Return funcReturn
        ElseIf HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
           HaveParameter(ParameterListKey.SOM_GRID_DEPTH) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then

            funcReturn = ProjectionRC.MissingParameters
            Return funcReturn
        End If

        'set values
        nInputs = GetNumberOfInputs()
        Dim nNodes As Integer = GetNumberOfRowsTrans()
        Dim nOutputs As Integer = GetNumberOfTransformedInputs()
        nDepth = CInt(GetParameter(ParameterListKey.SOM_GRID_DEPTH))
        ' The stored node count must equal depth raised to the output count, for example 9 for
        ' depth 3 and 2 outputs. Otherwise the stored rows do not fit the grid.
        If nNodes <> (GetParameter(ParameterListKey.SOM_GRID_DEPTH) ^ nOutputs) Then
            Return ProjectionRC.IncorrectState
        End If

        'get best winner
        MinDistance = 0.0#
        LeastSumOfDistance = Double.MaxValue
        ' This grid is used only to turn a unit index into grid coordinates. Its zero fill values
        ' are not read here.
        som = New clsJALDATIXMultiDimMatrix(nOutputs, nDepth, 0.0#)
        input = New clsJALDATIXVector
        winner = -1
        For i = 0 To nNodes - 1
            MinDistance = clsJALDATIXUtility.L2Distance(m_Transformation, examplarIn, nInputs, i * nInputs, 0)
            ' The strict < keeps the lowest index when two units are equally close.
            If MinDistance < LeastSumOfDistance Then
                winner = i
                LeastSumOfDistance = MinDistance
            End If
        Next

        'get the units position
        input.CopyFrom(som.UnitToIndex(winner), 0)

        'transfer position to input vector
        For j = 0 To nOutputs - 1
            examplarOut(j) = input(j)
        Next

        Return funcReturn
    End Function

    ''' <summary>
    ''' This function does the Multi Dimensional Scaling Algorithm. Special care is taken when the similarity measure
    ''' is the dot product. If the any of the projected vectors are exactly equal then all the vectors will have that
    ''' same similarity. To work around this, the first input with any sign will be set to fully projected and zero otherwise.
    ''' All other inputs will have the same projection as their with the highest absolute value similarity as the 
    ''' first input. This insures that only the sign of the inputs change with a high similarity. Note that if
    ''' the inputs are orthogonal, this method does not work well.
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>True if the generation was successful.</returns>
    Private Function MultiDimensionalScaling(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success      'the return code message
        Dim i As Integer                                        'the current row of the transformation being updated
        Dim j As Integer                                        'the current column of the input being used
        Dim nTrans As Integer                                   'the number of transformation rows
        Dim nInputs As Integer                                  'the number of inputs
        Dim nExemplars As Integer                               'the number of input vectors
        Dim nOutputs As Integer                                 'the number of outputs
        Dim nColumns As Integer                                 'the number of columns of the transformation matrix
        Dim mds As PatternRecognition.clsJALDATIXMultiDimScaling    'a multi dimensional scaling object that does the work
        Dim projection As clsJALDATIXMatrix                         'the projection

        'check for needed parameters
        If HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) = False OrElse _
           HaveParameter(ParameterListKey.MDS_SA_SEED) = False OrElse _
           HaveParameter(ParameterListKey.MDS_SA_MAXITERATIONS) = False OrElse _
           HaveParameter(ParameterListKey.MDS_SA_MOVESPERTEMP) = False OrElse _
           HaveParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            retCode = ProjectionRC.MissingParameters
            Return retCode
        End If

        'set default values
        nExemplars = GetNumberOfExemplars()
        nInputs = GetNumberOfInputs()
        nOutputs = GetNumberOfTransformedInputs()
        nTrans = GetNumberOfRowsTrans()
        nColumns = GetNumberOfColumnsTrans()

        'create the mds object
        mds = New PatternRecognition.clsJALDATIXMultiDimScaling(m_InputArray, nExemplars, nInputs, nOutputs)

        'setup object
        mds.SimilarityType = CType(GetParameter(ParameterListKey.MDS_SIMILARITY_TYPE), PatternRecognition.SimilarityMeasures)
        mds.SASeed = CInt(GetParameter(ParameterListKey.MDS_SA_SEED))
        mds.SAMaxIterations = CInt(GetParameter(ParameterListKey.MDS_SA_MAXITERATIONS))
        mds.SAMovesPerTemp = CInt(GetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP))
        mds.SATerminationType = CType(GetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE), SELTEDOR.NOptimization.TerminationType)

        'do training
        retCode = mds.Train(threadController, progressDelegate)

        'if done with no error, create the transformation matrix
        If retCode = ProjectionRC.Success Then
            projection = mds.GetProjection()

            'build transformation matrix
            For i = 0 To nTrans - 1
                If threadController.StopRequested(False) = False Then
                    'Copy the input values to the beginning of each row
                    For j = 0 To nInputs - 1
                        ' The original exemplar is stored in each row so that projection can find
                        ' the most similar training vector.
                        m_Transformation((i * nColumns) + j) = m_InputArray((i * nInputs) + j)
                    Next

                    'Then copy the projected inputs to the rest of the row
                    For j = 0 To nOutputs - 1
                        ' The projection starts at column nInputs of each row.
                        m_Transformation((i * nColumns) + nInputs + j) = projection(i)(j)
                    Next
                    ' Continue For skips the stop handling below when the controller allows work
                    ' to go on.
                    Continue For
                End If

                retCode = ProjectionRC.ThreadStopped
                Exit For
            Next
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' Handles the projection of data from the higher dimension to a lower dimension using MDS. 
    ''' </summary>
    ''' <returns>True if successful, False otherwise</returns>
    Private Function MDSProjection(ByRef examplarIn() As Double, ByVal examplarOut() As Double) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'return value
        Dim nRowCount As Integer                                'row counter variable
        Dim nColumnCount As Integer                             'column counter variable
        Dim nInputs As Integer                                  'the number of inputs
        Dim nOutputs As Integer                                 'the number of transformation elements
        Dim nRows As Integer                                    'the number of rows in the transformation matrix
        Dim nColumns As Integer                                 'the number of columns in the transformation matrix
        Dim similarityMeasure As Integer                        'the type of similarity to measure
        Dim similarityMeasureIJ As Double                       'the similarity of the input and the transformation entry
        Dim MaxSimilarity As Double                             'the maximum similarity so far
        Dim epsilon As Double                                   'the epsilon used for the search

        If (examplarIn Is Nothing) OrElse (examplarOut Is Nothing) Then
            funcReturn = ProjectionRC.BadFunctionParameters
            Return funcReturn
        ElseIf HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            funcReturn = ProjectionRC.MissingParameters
            Return funcReturn
        End If

        'set values
        nRows = GetNumberOfRowsTrans()
        nInputs = GetNumberOfInputs()
        nColumns = GetNumberOfColumnsTrans()
        nOutputs = GetNumberOfTransformedInputs()
        similarityMeasure = CInt(GetParameter(ParameterListKey.MDS_SIMILARITY_TYPE))
        similarityMeasureIJ = 0.0#
        ' Type 0, the dot product, searches for the largest absolute similarity starting from 0.
        ' Other types search for the smallest value starting from MaxValue.
        MaxSimilarity = If(similarityMeasure = 0, 0.0#, Double.MaxValue)
        ' Double.Epsilon is the smallest positive Double, about 4.9E-324, so comparisons against
        ' it are in effect exact equality.
        epsilon = Double.Epsilon

        'find the best match for input
        For nRowCount = 0 To nRows - 1
            'get the similarity
            similarityMeasureIJ = PatternRecognition.clsJALDATIXMultiDimScaling.SimilarityIJ(m_Transformation, examplarIn, nInputs, similarityMeasure, nRowCount * nColumns, 0)

            'If we are dealing with the dot product, special care needs to be taken when the
            'dot product is equal to 1. In this case the result is not unique since all inputs
            'have a value of 1. If the input is the sign of the input, then the consequence is
            'that -abs(max) has the same similarity value. In this case, projection is well defined.
            'We use the first exact match (the unique case).
            '
            'We use the maximum absolute similarity for all other cases. This is equivalent to the first vector
            'with any input value to the infinite distance. All other vectors will have the similarity of
            'their greatest component to the infinite distance.
            If similarityMeasure = 0 Then
                'we want the dot product to be greater than the largest component product
                If Math.Abs(similarityMeasureIJ - 1.0#) <= epsilon Then
                    'that component of the transformation projects to this input
                    For nColumnCount = 0 To nOutputs - 1
                        examplarOut(nColumnCount) = m_Transformation((nRowCount * nColumns) + nInputs + nColumnCount)
                    Next
                    Exit For
                End If

                'we want the largest component
                If Math.Abs(similarityMeasureIJ) > Math.Abs(MaxSimilarity) Then
                    'set new max
                    MaxSimilarity = similarityMeasureIJ

                    'that component of the transformation projects to this input
                    For nColumnCount = 0 To nOutputs - 1
                        examplarOut(nColumnCount) = m_Transformation((nRowCount * nColumns) + nInputs + nColumnCount)
                    Next
                End If
            Else
                'we want the minimum similarity value
                If Math.Abs(similarityMeasureIJ) <= epsilon Then
                    'that component of the transformation projects to this input
                    For nColumnCount = 0 To nOutputs - 1
                        examplarOut(nColumnCount) = m_Transformation((nRowCount * nColumns) + nInputs + nColumnCount)
                    Next
                    Exit For
                End If

                ' If no row beats the starting value (all dot products 0, or all similarities at
                ' MaxValue), examplarOut keeps whatever the caller passed in.
                If similarityMeasureIJ < MaxSimilarity Then
                    'set new minimum
                    MaxSimilarity = similarityMeasureIJ

                    'that component of the transformation projects to this input
                    For nColumnCount = 0 To nOutputs - 1
                        examplarOut(nColumnCount) = m_Transformation((nRowCount * nColumns) + nInputs + nColumnCount)
                    Next
                End If
            End If
        Next

        Return funcReturn
    End Function

    ''' <summary>
    ''' This function does the Local Linear Embedding Algorithm.
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>True if the generation was successful.</returns>
    Private Function LLEmbedding(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success      'the return code message
        Dim i As Integer                                        'the current row of the transformation being updated
        Dim j As Integer                                        'the current column of the input being used
        Dim nExemplars As Integer                               'the number of input vectors
        Dim nInputs As Integer                                  'the current column of the input number
        Dim nOutputs As Integer                                 'the number of transformation outputs
        Dim nTrans As Integer                                   'the number of rows of the transformation
        Dim nColumns As Integer                                 'the number of columns of the transformation
        Dim nNeighbors As Integer                               'the number of neighbors used for the algorithm
        Dim lle As PatternRecognition.clsJALDATIXLocallyLinearEmbedding  'a Locally linear embedding object that is used to project the data 
        Dim embed As clsJALDATIXMatrix                          'the embedding from the lle algorithm

        'check for needed parameters
        If HaveParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            retCode = ProjectionRC.MissingParameters
            Return retCode
        End If

        'set default values
        nExemplars = GetNumberOfExemplars()
        nInputs = GetNumberOfInputs()
        nOutputs = GetNumberOfTransformedInputs()
        nTrans = GetNumberOfRowsTrans()
        nColumns = GetNumberOfColumnsTrans()

        'get the number of neighbors
        nNeighbors = CInt(GetParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS))

        'create the lle object
        lle = New PatternRecognition.clsJALDATIXLocallyLinearEmbedding(m_InputArray, nExemplars, nInputs, nNeighbors, nOutputs, True)

        'do training
        retCode = lle.LLE(threadController, progressDelegate)

        'if done with no error, create the transformation matrix
        If retCode = ProjectionRC.Success Then
            ' The embedding is transposed so that embed(i)(j) is exemplar i, component j, as the
            ' copy below reads it.
            embed = lle.GetEmbedding().Transpose

            'build transformation matrix
            For i = 0 To nTrans - 1
                'Copy the input values to the beginning of each row
                For j = 0 To nInputs - 1
                    ' The rows use the same layout as MDS: exemplar values first, then the
                    ' embedding from offset nInputs.
                    m_Transformation((i * nColumns) + j) = m_InputArray((i * nInputs) + j)
                Next

                'Then copy the projected inputs to the rest of the row
                For j = 0 To nOutputs - 1
                    m_Transformation((i * nColumns) + nInputs + j) = embed(i)(j)
                Next
            Next
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' Handles the projection of data from the higher dimension to a lower dimension using LLE. 
    ''' </summary>
    ''' <returns>True if successful, False otherwise</returns>
    Private Function LLEProjection(ByRef examplarIn() As Double, ByVal examplarOut() As Double) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'return value
        Dim nCount1 As Integer                                  'the outer counter variable
        Dim nCount2 As Integer                                  'the inner counter variable
        Dim epsilon As Double                                   'the threshold for a match
        Dim nInputs As Integer                                  'the number of inputs
        Dim nOutputs As Integer                                 'the number of transformation elements
        Dim nRows As Integer                                    'the number of rows in the transformation matrix
        Dim nColumns As Integer                                 'the number of columns in the transformation matrix
        Dim distance As Double                                  'the distance of the input and the transformation entry
        Dim minDistance As Double                               'the minimum distance so far

        ' examplarOut is passed ByVal, but the array is a reference, so writes below reach the
        ' caller's array.
        If (examplarIn Is Nothing) OrElse (examplarOut Is Nothing) Then
            funcReturn = ProjectionRC.BadFunctionParameters
            Return funcReturn
        ElseIf HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            funcReturn = ProjectionRC.MissingParameters
            Return funcReturn
        End If

        'set values
        nRows = GetNumberOfRowsTrans()
        nInputs = GetNumberOfInputs()
        nColumns = GetNumberOfColumnsTrans()
        nOutputs = GetNumberOfTransformedInputs()
        epsilon = Double.Epsilon
        distance = -1.0#
        minDistance = Double.MaxValue

        ' The output is a copy of the nearest stored exemplar's embedding, with no blending
        ' between neighbours.
        For nCount1 = 0 To nRows - 1
            'get the distance of the example and the transformaion input
            distance = clsJALDATIXUtility.L2Distance(examplarIn, Me.m_Transformation, nInputs, 0, nCount1 * nColumns)

            'if the distance is close to an exact match, use it
            If Math.Abs(distance) <= epsilon Then
                For nCount2 = 0 To nOutputs - 1
                    examplarOut(nCount2) = m_Transformation((nCount1 * nColumns) + nInputs + nCount2)
                Next
                Exit For
            ElseIf distance < minDistance Then
                'set new minimum match
                minDistance = distance

                For nCount2 = 0 To nOutputs - 1
                    examplarOut(nCount2) = m_Transformation((nCount1 * nColumns) + nInputs + nCount2)
                Next
            End If
        Next

        Return funcReturn
    End Function

    ''' <summary>
    ''' This method handles all the bookkeeping functions for changing the training state of the object.
    ''' It also handles updating internal variables that keep track of training
    ''' </summary>
    ''' <param name="isTrained">true if the object knows if it is fully trained and ready for work, false otherwise</param>
    Private Sub SetTrainedState(ByVal isTrained As Boolean)
        m_IsTrained = isTrained
    End Sub

    ''' <summary>Default Constructor</summary>
    Public Sub New()
        'set default algorithm values
        SetParameter(ParameterListKey.ALGORITHM_TYPE, 0.0#, False)
        ' Zero counts leave the input array unallocated until real sizes are set.
        SetParameter(ParameterListKey.NUM_OF_INPUTS, 0.0#, False)
        SetParameter(ParameterListKey.NUM_OF_EXEMPLARS, 0.0#, False)
        SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, 0.0#, False)
        SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, 0.0#, False)
        SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, 0.0#, False)

        SetParameter(ParameterListKey.SOM_GRID_DEPTH, 2.0#, False)
        SetParameter(ParameterListKey.SOM_INIT_SIGMA, 1.0#, False)
        SetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE, 0.1, False)
        SetParameter(ParameterListKey.SOM_SHAPE_RADIUS, 1.0#, False)
        SetParameter(ParameterListKey.SOM_TOTAL_EPOCHS, 400.0#, False)

        SetParameter(ParameterListKey.MDS_SIMILARITY_TYPE, 0.0#, False)
        SetParameter(ParameterListKey.MDS_SA_SEED, 0.0#, False)
        SetParameter(ParameterListKey.MDS_SA_MAXITERATIONS, 1000.0#, False)
        SetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP, 10.0#, False)
        SetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE, 3.0#, False)

        HandleParameterChange()

        m_IsTrained = False
    End Sub

    ''' <summary>
    ''' Disposal method to manually clean up the projector
    ''' </summary>
    Public Sub Dispose()
        'clean up memory
        If m_InputArray IsNot Nothing Then m_InputArray = Nothing
        ' Dropping the references lets the arrays be collected. The next HandleParameterChange
        ' allocates them again.
        If m_Transformation IsNot Nothing Then m_Transformation = Nothing
    End Sub

    ''' <summary>
    ''' Get the projection algorithm type
    ''' </summary>
    ''' <returns>the projection type</returns>
    Public Function GetAlgorithmType() As ProjectionAlgorithmType
        ' The type is stored as a Double. CInt rounds it to the nearest integer before the enum
        ' cast.
        Return CType(CInt(GetParameter(ParameterListKey.ALGORITHM_TYPE)), ProjectionAlgorithmType)
    End Function

    ''' <summary>
    ''' Set the projection algorithm type
    ''' </summary>
    ''' <param name="algorithmType">the projection type</param>
    Public Sub SetAlgorithmType(ByVal algorithmType As ProjectionAlgorithmType)
        SetParameter(ParameterListKey.ALGORITHM_TYPE, CDbl(algorithmType), True)
    End Sub

    ''' <summary>
    ''' Gets the training state of the projection object
    ''' </summary>
    ''' <returns>true iff the object is currently trained</returns>
    Public Function GetTrainedState() As Boolean
        Return m_IsTrained
    End Function

    ''' <summary>
    ''' The number of vector components that the projection expects.
    ''' </summary>
    ''' <returns>the number of inputs</returns>
    Public Function GetNumberOfInputs() As Integer
        Return CInt(GetParameter(ParameterListKey.NUM_OF_INPUTS))
    End Function

    ''' <summary>
    ''' Set projection space parameters.
    ''' </summary>
    ''' <param name="nInputs">the number of inputs</param>
    Public Sub SetNumberOfInputs(ByVal nInputs As Integer)
        ' This reallocates the arrays, discarding stored examples and the trained state. The same
        ' holds for the other size setters.
        SetParameter(ParameterListKey.NUM_OF_INPUTS, nInputs, True)
    End Sub

    ''' <summary>
    ''' The number of input vectors that the projection expects for training.
    ''' </summary>
    ''' <returns>the number of exemplars</returns>
    Public Function GetNumberOfExemplars() As Integer
        Return CInt(GetParameter(ParameterListKey.NUM_OF_EXEMPLARS))
    End Function

    ''' <summary>
    ''' Set the number of vectors that the projection expects.
    ''' </summary>
    ''' <param name="nExemplars">the number of exemplars</param>
    Public Sub SetNumberOfExemplars(ByVal nExemplars As Integer)
        SetParameter(ParameterListKey.NUM_OF_EXEMPLARS, nExemplars, True)
    End Sub

    ''' <summary>
    ''' The number of inputs for the transformed space.
    ''' </summary>
    ''' <returns>the number of output components</returns>
    Public Function GetNumberOfTransformedInputs() As Integer
        Return CInt(GetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS))
    End Function

    ''' <summary>
    ''' Sets the numbers of inputs of the transformed space.
    ''' </summary>
    ''' <param name="nTransInputs">the number of outputs</param>
    Public Sub SetNumberOfTransformedInputs(ByVal nTransInputs As Integer)
        SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, nTransInputs, True)
    End Sub

    ''' <summary>
    ''' We need a way to query the integer identifiers for various key values among the 
    ''' parameters for the declared missing parameters
    ''' </summary>
    ''' <param name="key">The constant key to the parameter value</param>
    ''' <returns>the parameter value</returns>
    Public Function GetParameter(ByVal key As ParameterListKey) As Double
        ' A missing key reads as 0, which cannot be told apart from a stored zero. The algorithms
        ' therefore test HaveParameter before reading.
        If HaveParameter(key) Then
            Return m_ParamList(key)
        End If

        Return 0.0#
    End Function

    ''' <summary>
    ''' Checks to see if the given parameter exists in the list of missing parameters
    ''' </summary>
    ''' <param name="key">the parameter to find</param>
    ''' <returns>true or false, depending on whether the parameter exists upon entry</returns>
    Public Function HaveParameter(ByVal key As ParameterListKey) As Boolean
        Return m_ParamList.ContainsKey(key)
    End Function

    ''' <summary>
    ''' We have the ability to add or modify a parameter in the list.  If we use a new
    ''' parameter in the coding, we will add it to the list at this point.
    ''' </summary>
    ''' <param name="key">The parameters identifier</param>
    ''' <param name="value">The parameters value</param>
    ''' <returns>Return code</returns>
    Public Function SetParameter(ByVal key As ParameterListKey, ByVal value As Double, _
                                 Optional ByVal handleChange As Boolean = False) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success

        ' The indexer adds the key if it is absent and overwrites it otherwise.
        m_ParamList(key) = value

        ' Without handleChange, the derived row and column counts and both arrays stay as they
        ' were. A caller that changes a size this way must call HandleParameterChange itself.
        If (handleChange) Then
            retCode = HandleParameterChange()
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' Get the number of rows in the transform matrix
    ''' </summary>
    ''' <returns>the number of rows in the transform matrix</returns>
    Public Function GetNumberOfRowsTrans() As Integer
        Return CInt(GetParameter(ParameterListKey.NUM_OF_ROWS_TRANS))
    End Function

    ''' <summary>
    ''' Get the number of columns in the transform matrix
    ''' </summary>
    ''' <returns>the number of columns in the transform matrix</returns>
    Public Function GetNumberOfColumnsTrans() As Integer
        Return CInt(GetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS))
    End Function

    ''' <summary>
    ''' Sets the parameter list.  The function takes a parameter list and copies it to internal storage overwriting any pre-existing values.
    ''' </summary>
    ''' <param name="paramlist">The list of parameters.</param>
    ''' <returns>It returns success or failure at this point.</returns>
    Public Function SetParameterList(ByVal paramlist As SortedDictionary(Of Integer, Double)) As ProjectionRC
        Dim RetCode As ProjectionRC = ProjectionRC.Success
        Dim Spot As SortedDictionary(Of Integer, Double).Enumerator

        Try
            'check to make sure that all needed parameters are given
            If HaveParameter(ParameterListKey.ALGORITHM_TYPE) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False Then
                RetCode = ProjectionRC.MissingParameters
                Return RetCode
            End If

            ' Incoming values overwrite existing keys. Keys not in paramlist keep their current
            ' values.
            Spot = paramlist.GetEnumerator()
            Do While Spot.MoveNext() = True
                m_ParamList(Spot.Current.Key) = Spot.Current.Value
            Loop

            ' One HandleParameterChange runs after the merge, so the sizes derive from the final
            ' values rather than a partial set.
            RetCode = HandleParameterChange()
        Catch exc As Exception
            RetCode = ProjectionRC.Exception
        End Try

        Return RetCode
    End Function


    ''' <summary>
    ''' Passes the expected input values to the projector and returns the output. If the object 
    ''' is the training mode, then the training set is filled with training information. The output
    ''' array must be the same size as the calculated number of outputs in the projector. The function
    ''' throws an exception if the output array is smaller than the projector.
    ''' </summary>
    ''' <param name="examplarIn">The input training vector</param>
    ''' <param name="examplarOut">The projection result</param>
    ''' <param name="trainingRow">The training vector row number</param>
    ''' <param name="inTrainMode">true if feeding in new training data</param>
    ''' <returns>the status of the projection</returns>
    Public Function FeedExemplar(ByRef examplarIn() As Double, ByRef examplarOut() As Double, _
                                 trainingRow As Integer, ByVal inTrainMode As Boolean) As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'the returned value of the function

        Try
            'check for the needed parameters
            If HaveParameter(ParameterListKey.ALGORITHM_TYPE) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
               HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS) = False Then
                funcReturn = ProjectionRC.MissingParameters
                Exit Try
            End If

            'if in training mode, save example to training set
            If inTrainMode AndAlso trainingRow >= 0 Then
                ' Rows at or beyond the exemplar count are ignored and still return Success. Row 2
                ' with 3 inputs is written to offsets 6 through 8.
                If trainingRow < GetNumberOfExemplars() Then
                    'copy the examplar input into the training set
                    funcReturn = clsJALDATIXUtility.CopyVector(m_InputArray, examplarIn, GetNumberOfInputs(), trainingRow * GetNumberOfInputs(), 0)
                End If
            ElseIf GetTrainedState() = False Then
                funcReturn = ProjectionRC.IncorrectState
            Else
                'if not in training mode, preform the projection
                Select Case GetAlgorithmType()
                    Case ProjectionAlgorithmType.PCA
                        funcReturn = PCAProjection(examplarIn, examplarOut)

                    Case ProjectionAlgorithmType.MDS
                        funcReturn = MDSProjection(examplarIn, examplarOut)

                    Case ProjectionAlgorithmType.KMean
                        funcReturn = KMeanClusteringProjection(examplarIn, examplarOut)

                    Case ProjectionAlgorithmType.LLE
                        funcReturn = LLEProjection(examplarIn, examplarOut)

                    Case ProjectionAlgorithmType.SOM
                        funcReturn = SOMProjection(examplarIn, examplarOut)

                    Case Else
                        funcReturn = ProjectionRC.IncorrectState
                End Select
            End If
        Catch exc As Exception
            funcReturn = ProjectionRC.Exception
        End Try

        Return funcReturn
    End Function


    ''' <summary>
    ''' This function takes the entire input array and does the projection using the current selected projection
    ''' </summary>
    ''' <param name="threadController">A thread management controller that is used to pause or stop the 
    ''' execution of the algorithm in a separate thread without out using Thread.Suspend(), Thread.Abort()
    ''' or similar thread functions. The object is checked periodically by the algorithm. Set to Nothing
    ''' to ignore.</param>
    ''' <param name="progressDelegate">A delegate that is called to update the progress of the algorithm. This
    ''' allows for the tracking of the progress without knowing the details of the algorithm. Set to Nothing
    ''' to ignore. The first value is the total progress of the work unit [0,1.0], the second value is 
    ''' the progress in a subtask [0,1.0], Note: In multi-threaded mode the subtask value is set to -1.0,
    ''' the subtask results may out of sync with the total progress value</param>
    ''' <returns>Returns true if everything is successful</returns>
    Public Function Train(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC

        Dim funcReturn As ProjectionRC = ProjectionRC.Success   'the return value of the function

        ' Nothing means no progress reports; the algorithms below call the delegate they are given.
        If progressDelegate Is Nothing Then progressDelegate = Function(percent As Double) Nothing

        Try
            ' Training overwrites the matrix, so the object counts as trained only once a run succeeds.
            SetTrainedState(False)

            'project the data to the lower dimension
            Select Case GetAlgorithmType()

                Case ProjectionAlgorithmType.PCA
                    funcReturn = PrincipleComponentAnalysis(threadController, progressDelegate)

                Case ProjectionAlgorithmType.MDS
                    funcReturn = MultiDimensionalScaling(threadController, progressDelegate)

                Case ProjectionAlgorithmType.KMean
                    funcReturn = KMeanClustering(threadController, progressDelegate)

                Case ProjectionAlgorithmType.LLE
                    funcReturn = LLEmbedding(threadController, progressDelegate)

                Case ProjectionAlgorithmType.SOM
                    funcReturn = SelfOrganizingMap(threadController, progressDelegate)

                Case Else
                    funcReturn = ProjectionRC.IncorrectState
            End Select

            'if successful, then set trained flag
            If funcReturn = ProjectionRC.Success Then
                SetTrainedState(True)
            End If

        Catch exc As Exception
            funcReturn = ProjectionRC.Exception
        End Try

        Return funcReturn
    End Function

    ''' <summary>
    ''' Based on the number of projections, transformations are made and help make the learn and project process more efficient.
    ''' </summary>
    Public Function HandleParameterChange() As ProjectionRC
        Dim funcReturn As ProjectionRC = ProjectionRC.Success
        Dim nExemplars As Integer
        Dim nInputs As Integer
        Dim nTransformedInputs As Integer

        'get some common values
        nExemplars = GetNumberOfExemplars()
        nInputs = GetNumberOfInputs()
        nTransformedInputs = GetNumberOfTransformedInputs()

        'set defaults
        Select Case GetAlgorithmType()
            Case ProjectionAlgorithmType.PCA
                ' PCA keeps one row per eigenvector plus a final row for the mean. With 3 inputs
                ' that is 4 rows of 3 values, and the mean starts at offset 9.
                SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, nInputs + 1, False)
                SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, nInputs, False)

            Case ProjectionAlgorithmType.MDS
                ' Each MDS row holds a stored exemplar followed by its projection. With 4 inputs
                ' projected to 2, rows are 6 wide and the projection of row r starts at r*6+4.
                SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, nExemplars, False)
                SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, nInputs + nTransformedInputs, False)

            Case ProjectionAlgorithmType.KMean
                ' KMean stores one centroid per output, each nInputs long.
                SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, nTransformedInputs, False)
                SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, nInputs, False)

            Case ProjectionAlgorithmType.LLE
                ' LLE uses the same row layout as MDS: the exemplar, then its embedding.
                SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, nExemplars, False)
                SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, nInputs + nTransformedInputs, False)

            Case ProjectionAlgorithmType.SOM
                ' SOM stores one row per grid node, which is depth raised to the number of
                ' outputs. Depth 2 with 3 outputs gives 8 rows. Without a grid depth, the row and
                ' column counts keep their previous values.
                If HaveParameter(ParameterListKey.SOM_GRID_DEPTH) Then
                    SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, GetParameter(ParameterListKey.SOM_GRID_DEPTH) ^ nTransformedInputs, False)
                    SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, nInputs, False)
                End If
        End Select

        'input array
        If m_InputArray IsNot Nothing Then
            m_InputArray = Nothing
        End If
        ' With zero exemplars or zero inputs, the input array stays Nothing.
        If nExemplars > 0 AndAlso nInputs > 0 Then
            ReDim m_InputArray(nExemplars * nInputs - 1)
        End If

        'transformation
        If m_Transformation IsNot Nothing Then
            m_Transformation = Nothing
        End If
        If HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) AndAlso _
            HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) Then
            ' Zero rows or columns give ReDim(-1), which makes an empty array rather than Nothing.
            ReDim m_Transformation((GetNumberOfRowsTrans() * GetNumberOfColumnsTrans()) - 1)
        End If

        ' Any parameter change invalidates the learned matrix, so the projector must be trained or
        ' loaded again.
        m_IsTrained = False

        Return funcReturn
    End Function


    ''' <summary>
    ''' Set the weights of the projection function. This is used in conjunction with GetWeights to store
    ''' the projection function.
    ''' </summary>
    ''' <param name="weights">the projection array</param>
    ''' <returns>the return code</returns>
    Public Function SetWeights(ByVal weights() As Double) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success  'the return code
        Dim i As Integer = 0                                'counter variable
        Dim j As Integer = 0                                'counter variable
        Dim k As Integer                                    'counter for the weight array
        Dim nInputs As Integer                              'the number of inputs
        Dim nOutputs As Integer                             'the number of outputs

        If HaveParameter(ParameterListKey.ALGORITHM_TYPE) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
           HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            retCode = ProjectionRC.MissingParameters
            Return retCode
        End If

        ' The array must hold the five header values, rows times columns matrix values and the
        ' algorithm's trailing values. A shorter array throws IndexOutOfRangeException, which this
        ' method does not catch.
        If weights Is Nothing Then
            retCode = ProjectionRC.BadFunctionParameters
            Return retCode
        End If

        'set the algorithm type
        k = 0
        ' Setting the type goes through SetParameter with handleChange True, so
        ' HandleParameterChange runs here. It recomputes the row and column counts from the
        ' current input counts, reallocates both arrays and clears the trained flag. That is why
        ' the stored sizes are read only after this call, and why they are written with
        ' handleChange False.
        SetAlgorithmType(CType(weights(k), ProjectionAlgorithmType))
        k += 1

        'set the number of rows and columns trans
        SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, weights(k), False)
        k += 1
        SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, weights(k), False)
        k += 1

        SetParameter(ParameterListKey.NUM_OF_INPUTS, weights(k), False)
        k += 1
        SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, weights(k), False)
        k += 1

        'get the size of the projection
        nInputs = GetNumberOfRowsTrans()
        nOutputs = GetNumberOfColumnsTrans()

        'redim the transformation
        If m_Transformation IsNot Nothing Then m_Transformation = Nothing
        ReDim m_Transformation(nInputs * nOutputs - 1)

        'get the projection matrix
        For i = 0 To nInputs - 1
            For j = 0 To nOutputs - 1
                m_Transformation((i * nOutputs) + j) = weights(k)
                k += 1
            Next
        Next

        'get other data depending on the type of algorithm
        Select Case GetAlgorithmType()
            Case ProjectionAlgorithmType.PCA
                'nothing to do

            Case ProjectionAlgorithmType.MDS
                SetParameter(ParameterListKey.MDS_SIMILARITY_TYPE, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.MDS_SA_SEED, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.MDS_SA_MAXITERATIONS, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE, weights(k), False)
                k += 1

            Case ProjectionAlgorithmType.KMean
                'nothing to do

            Case ProjectionAlgorithmType.LLE
                SetParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS, weights(k), False)
                k += 1

            Case ProjectionAlgorithmType.SOM
                SetParameter(ParameterListKey.SOM_GRID_DEPTH, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.SOM_SHAPE_RADIUS, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.SOM_INIT_SIGMA, weights(k), False)
                k += 1
                SetParameter(ParameterListKey.SOM_TOTAL_EPOCHS, weights(k), False)
                k += 1


        End Select

        'set the state as trained
        SetTrainedState(True)

        Return retCode
    End Function

    ''' <summary>
    ''' Get all the weights that encode the projection function. This can be used to save the state or optimize it.
    ''' The projection structure has to be enabled by a successful training or by a setWeights function.
    ''' </summary>
    ''' <param name="weights">the weight array</param>
    ''' <returns>the return code</returns>
    Public Function GetWeights(ByRef weights() As Double) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success  'the return value of the function
        Dim i As Integer = 0                                'counter variable
        Dim j As Integer = 0                                'counter variable
        Dim k As Integer                                    'the array index for the weight array
        Dim nInputs As Integer                              'the number of inputs
        Dim nOutputs As Integer                             'the number of outputs

        ' Only a trained or weight-loaded projector can be saved, because otherwise the matrix
        ' holds no learned values.
        If GetTrainedState() = False Then
            retCode = ProjectionRC.IncorrectState
            Return retCode
        ElseIf weights Is Nothing Then
            retCode = ProjectionRC.BadFunctionParameters
            Return retCode
        ElseIf HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
            HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False OrElse _
            HaveParameter(ParameterListKey.ALGORITHM_TYPE) = False OrElse _
            HaveParameter(ParameterListKey.NUM_OF_INPUTS) = False OrElse _
            HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS) = False OrElse _
            HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) = False OrElse _
            HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS) = False Then
            retCode = ProjectionRC.MissingParameters
            Return retCode
        End If

        'get the size of the projection
        nInputs = GetNumberOfRowsTrans()
        nOutputs = GetNumberOfColumnsTrans()

        'get the number of total values in the projection
        Dim nWeights As Integer = 0
        Select Case GetAlgorithmType()
            Case ProjectionAlgorithmType.PCA
                ' Each size is one for the type, plus the matrix, plus the remaining four header
                ' entries and any algorithm values. PCA with three inputs stores a 4 by 3 matrix,
                ' so 1 + 12 + 4 = 17 values.
                nWeights = 1 + (nInputs * nOutputs) + 4

            Case ProjectionAlgorithmType.MDS
                ' The four remaining header entries plus five MDS values.
                nWeights = 1 + (nInputs * nOutputs) + 9

            Case ProjectionAlgorithmType.KMean
                ' The four remaining header entries plus one slot. No KMean values are written, so
                ' that last slot stays 0.
                nWeights = 1 + (nInputs * nOutputs) + 5

            Case ProjectionAlgorithmType.LLE
                ' The four remaining header entries plus the neighbour count.
                nWeights = 1 + (nInputs * nOutputs) + 5

            Case ProjectionAlgorithmType.SOM
                ' The four remaining header entries plus five SOM values.
                nWeights = 1 + (nInputs * nOutputs) + 9

            Case Else
                nWeights = 0
                retCode = ProjectionRC.IncorrectState
        End Select

        If retCode = ProjectionRC.Success Then
            'set the weights array
            ReDim weights(nWeights - 1)

            'set the common values
            k = 0
            weights(k) = CDbl(GetAlgorithmType())
            k += 1
            ' These are the matrix rows and columns. The input counts follow as the fourth and
            ' fifth values, which SetWeights reads back in the same order.
            weights(k) = nInputs
            k += 1
            weights(k) = nOutputs
            k += 1
            weights(k) = GetNumberOfInputs()
            k += 1
            weights(k) = GetNumberOfTransformedInputs()
            k += 1

            'get the projection matrix
            For i = 0 To nInputs - 1
                For j = 0 To nOutputs - 1
                    weights(k) = m_Transformation((i * nOutputs) + j)
                    k += 1
                Next
            Next

            'get other data depending on the type of algorithm
            Select Case GetAlgorithmType()
                Case ProjectionAlgorithmType.PCA
                    'nothing to do

                Case ProjectionAlgorithmType.MDS
                    If HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) = False OrElse _
                       HaveParameter(ParameterListKey.MDS_SA_SEED) = False OrElse _
                       HaveParameter(ParameterListKey.MDS_SA_MAXITERATIONS) = False OrElse _
                       HaveParameter(ParameterListKey.MDS_SA_MOVESPERTEMP) = False OrElse _
                       HaveParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE) = False Then
                        retCode = ProjectionRC.MissingParameters
                        Return retCode
                    End If
                    weights(k) = GetParameter(ParameterListKey.MDS_SIMILARITY_TYPE)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.MDS_SA_SEED)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.MDS_SA_MAXITERATIONS)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE)
                    k += 1

                Case ProjectionAlgorithmType.KMean
                    'nothing to do

                Case ProjectionAlgorithmType.LLE
                    If HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) = False Then
                        retCode = ProjectionRC.MissingParameters
                        Return retCode
                    End If
                    weights(k) = GetParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS)
                    k += 1

                Case ProjectionAlgorithmType.SOM
                    If HaveParameter(ParameterListKey.SOM_GRID_DEPTH) = False OrElse _
                       HaveParameter(ParameterListKey.SOM_SHAPE_RADIUS) = False OrElse _
                       HaveParameter(ParameterListKey.SOM_INIT_LEARNING_RATE) = False OrElse _
                       HaveParameter(ParameterListKey.SOM_INIT_SIGMA) = False OrElse _
                       HaveParameter(ParameterListKey.SOM_TOTAL_EPOCHS) = False Then
                        retCode = ProjectionRC.MissingParameters
                        Return retCode
                    End If
                    weights(k) = GetParameter(ParameterListKey.SOM_GRID_DEPTH)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.SOM_SHAPE_RADIUS)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.SOM_INIT_SIGMA)
                    k += 1
                    weights(k) = GetParameter(ParameterListKey.SOM_TOTAL_EPOCHS)
                    k += 1

                Case Else
                    retCode = ProjectionRC.IncorrectState
            End Select
        End If

        Return retCode
    End Function

    ''' <summary>
    ''' Copy the transformation function into the function that is passed in. The number of rows and columns are also returned.
    ''' </summary>
    ''' <param name="nRows">the number of rows</param>
    ''' <param name="nCols">the number of columns</param>
    ''' <param name="transform">the array to copy to</param>
    ''' <returns>return code</returns>
    Public Function GetTransformation(ByRef nRows As Integer, ByRef nCols As Integer, _
                                      ByRef transform() As Double) As ProjectionRC
        Dim retCode As ProjectionRC = ProjectionRC.Success  'return code

        'set the number of rows and columns
        nRows = GetNumberOfRowsTrans()
        nCols = GetNumberOfColumnsTrans()

        'set the transformation matrix
        If transform Is Nothing Then
            retCode = ProjectionRC.BadFunctionParameters
        Else
            ' transform must already hold rows times columns values. nRows and nCols are returned
            ' even when the copy fails.
            retCode = clsJALDATIXUtility.CopyVector(transform, m_Transformation, nRows * nCols, 0, 0)
        End If

        Return retCode
    End Function

End Class

End Namespace
