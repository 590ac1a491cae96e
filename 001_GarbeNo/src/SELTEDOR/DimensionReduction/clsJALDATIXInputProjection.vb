' Holds one input-projection model and maps an input vector into a lower-dimensional feature space
' with one of five algorithms: PCA, MDS, k-means, LLE or SOM. Its state is a parameter table of
' Doubles keyed by ParameterListKey, a flat buffer of training rows and a flat row-major
' transformation matrix. Every setter called with change handling goes through
' HandleParameterChange, which derives the matrix shape for the chosen algorithm, reallocates both
' buffers and clears the trained flag. FeedExemplar either stores a training row or, once trained,
' dispatches to the private projection for the current algorithm. Only SetWeights raises the
' trained flag, loading a matrix in the same flat layout that GetWeights writes out, so weights
' must be loaded before any projection call succeeds.
Option Explicit On
Option Strict On


Imports GarbeNo.SELTEDOR.PatternRecognition


Namespace SELTEDOR.DimensionReduction

    ' This class implements the basic general framework for the various
    ' projection transformation algorithm approaches for the automatic dimension
    ' reduction methodology that we utilize in this work.
    Friend Class clsJALDATIXInputProjection

        '------------------------------------------------------------------------------'
        '                   Private variable section                                   '
        '------------------------------------------------------------------------------'
        Private m_ParamList As New SortedDictionary(Of Integer, Double)

        ' Array to hold the training list of input examples
        Private m_InputArray() As Double = Nothing

        ' Array that holds the transformation matrix
        Private m_Transformation() As Double = Nothing

        ' Indication that the projection transformation has completed a training cycle
        Private m_IsTrained As Boolean


        '------------------------------------------------------------------------------'
        '                   Private function section                                   '
        '------------------------------------------------------------------------------'

        ' This private function is to find the nearest centroid to the given 
        ' point, function returns true when there is a data point that is exactly 
        ' the same as the given point
        Private Function L2NearestCentroid(ByRef centroids() As Double, _
                ByRef point() As Double, ByVal numberOfInputs As Integer, _
                ByVal numberOfCentroids As Integer, ByRef nearestCentroid As Integer, _
                ByRef distance As Double, Optional ByVal firstPointOffset As Integer = 0, _
                Optional ByVal secondPointOffset As Integer = 0) As Boolean
            ' Scans numberOfCentroids vectors of numberOfInputs values laid end to end in
            ' centroids and reports, through the ByRef arguments, the index and distance of the
            ' one closest to point. The Boolean result says whether that closest distance is
            ' exactly zero.
            Dim i As Integer = 0
            Dim pointsAreTheSame As Boolean = False
            Dim dist As Double = 0.0

            ' The distance to centroid 0 seeds the running minimum, so the loop starts at 1 and at
            ' least one centroid must exist. firstPointOffset marks where centroid 0 begins and
            ' secondPointOffset where the query point begins.
            dist = clsJALDATIXUtility.L2Distance(centroids, point, numberOfInputs, _
                                             firstPointOffset, secondPointOffset)
            nearestCentroid = 0
            ' Centroid i starts i*numberOfInputs past firstPointOffset. The ByRef distance
            ' argument serves as scratch space inside the loop and only gets its final value after
            ' it.
            For i = 1 To numberOfCentroids - 1
                distance = clsJALDATIXUtility.L2Distance(centroids, point, numberOfInputs, _
                                                     firstPointOffset + (i * numberOfInputs), _
                                                     secondPointOffset)
                ' Using <= lets a later centroid win a tie: with distances 2.0, 1.5, 1.5 for
                ' centroids 0, 1 and 2, the result is centroid 2.
                If distance <= dist Then
                    dist = distance
                    nearestCentroid = i
                End If
            Next

            ' Publishes the minimum, not the last distance computed in the loop.
            distance = dist

            ' Only an exact 0.0 counts as identical, and InitializeCentroids relies on this to
            ' skip samples that duplicate a centroid already chosen.
            If distance = 0.0 Then
                pointsAreTheSame = True
            Else
                pointsAreTheSame = False
            End If

            Return pointsAreTheSame
        End Function

        ' This is the method to project the given test exampler into a new feature space
        ' by using the cluster definitions that have been identified with the k-mean
        ' algorithm
        Private Function KMeanClusteringProjection(ByRef examplarIn() As Double, _
                                                   ByVal examplarOut() As Double) _
                                                   As ProjectionRC
            ' Produces one output per transformation row. In the k-means layout there are
            ' NUM_OF_ROWS_TRANS rows of NUM_OF_INPUTS columns, and output i is
            ' clsJALDATIXUtility.Correlation of the input against row i. examplarOut is passed
            ' ByVal, but as an array its elements are written in place, so it must hold at least
            ' the row count.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer = 0
            Dim numberOfRows As Integer = 0
            Dim numberOfCols As Integer = 0

            If (examplarOut Is Nothing) OrElse (examplarIn Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If

            ' Both shape values are read from the parameter table, so they describe the matrix
            ' only while HandleParameterChange or SetWeights last sized m_Transformation from
            ' them.
            If (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) Then
                Return ProjectionRC.MissingParameters
            End If

            numberOfRows = GetNumberOfRowsTrans()
            numberOfCols = GetNumberOfInputs()
            ' Row i of the matrix starts at i*numberOfCols, while the input always starts at 0.
            ' Example: three rows of four inputs are read from offsets 0, 4 and 8.
            For i = 0 To numberOfRows - 1
                examplarOut(i) = clsJALDATIXUtility.Correlation(examplarIn, _
                                                            m_Transformation, _
                                                            numberOfCols, _
                                                            0, _
                                                            i * numberOfCols)
            Next

            Return rc
        End Function

        ' This function is to initialize the centroid using random training samples from
        ' the training set, the returned value from this function determines the total
        ' expected epoch training cycle for this class. 
        Private Function InitializeCentroids(ByRef centroid() As Double, _
                ByVal k As Integer, Optional ByVal randomized As Boolean = True) _
                As ProjectionRC
            ' Fills centroid with up to k distinct training rows taken from m_InputArray, which
            ' FeedExemplar must already have filled. The centroid array must hold k*numberOfInputs
            ' values. The return value is only a status code and does not report how many
            ' centroids were placed.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer
            Dim nearestCentroid As Integer
            Dim pointIsTheSame As Boolean
            Dim centroidCounter As Integer
            Dim distance As Double
            Dim numberOfTrainingSamples As Integer
            Dim numberOfInputs As Integer
            Dim numberOfTransformedInputs As Integer
            Dim availableSamples As List(Of Integer)

            Try
                ' A missing count key ends with MissingParameters before any buffer is touched.
                If (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) Then
                    rc = ProjectionRC.MissingParameters
                    Exit Try
                End If

                i = 0
                numberOfInputs = GetNumberOfInputs()
                numberOfTrainingSamples = GetNumberOfExemplars()
                numberOfTransformedInputs = GetNumberOfTransformedInputs()
                ' This index list holds the order in which training rows are offered as candidate
                ' centroids. When randomized is set it is shuffled, so different runs can choose
                ' different rows.
                availableSamples = New List(Of Integer)
                For i = 0 To numberOfTrainingSamples - 1
                    availableSamples.Add(i)
                Next
                If randomized Then
                    clsJALDATIXUtility.Shuffle(availableSamples)
                End If

                ' The first stored training row, at offset 0 of m_InputArray, always becomes
                ' centroid 0, which is why centroidCounter starts at 1.
                centroidCounter = 1
                nearestCentroid = 0
                pointIsTheSame = False
                rc = clsJALDATIXUtility.CopyVector(centroid, m_InputArray, numberOfInputs, _
                                               0, 0)
                If rc <> ProjectionRC.Success Then
                    Exit Try
                End If

                ' distance is only an output of L2NearestCentroid, and the first call overwrites
                ' this start value.
                distance = Double.MaxValue
                ' Candidates are taken from shuffled positions 1 onward, each at row offset
                ' availableSamples(i)*numberOfInputs. Each one is compared only with the
                ' centroidCounter centroids chosen so far.
                For i = 1 To numberOfTrainingSamples - 1
                    pointIsTheSame = _
                        L2NearestCentroid(centroid, _
                                          m_InputArray, _
                                          numberOfInputs, _
                                          centroidCounter, _
                                          nearestCentroid, _
                                          distance, 0, availableSamples(i) * numberOfInputs)
                    ' A candidate identical to an existing centroid is skipped, so repeated
                    ' training rows never produce duplicate centroids. Example: if centroid 0
                    ' holds vector A and the next candidates are A, B and C, the second A is
                    ' skipped and B and C become centroids 1 and 2.
                    If Not pointIsTheSame Then
                        rc = clsJALDATIXUtility.CopyVector(centroid, m_InputArray, numberOfInputs, _
                                                       centroidCounter * numberOfInputs, _
                                                       availableSamples(i) * numberOfInputs)
                        centroidCounter += 1
                    End If

                    ' Stops once k centroids exist or a copy fails. If the samples run out first,
                    ' fewer than k centroids are placed and the rest of centroid keeps whatever it
                    ' held.
                    If (centroidCounter >= k) OrElse (rc <> ProjectionRC.Success) Then
                        Exit For
                    End If
                Next
            Catch ex As Exception
                ' Any exception, such as an index past the end of centroid or m_InputArray, is
                ' returned as the Exception status instead of propagating.
                rc = ProjectionRC.Exception
            End Try

            Return rc
        End Function


        ' This is the method to project the given test exampler into a new feature space
        ' by using the PCA directions that each pattern is projected onto.
        ' PCA: (numberOfInputs + 1) x (numberOfInputs)
        Private Function PCAProjection(ByRef examplarIn() As Double, _
                                       ByRef examplarOut() As Double) As ProjectionRC
            ' Centres the input by subtracting a stored row and multiplies the result by the
            ' leading direction columns. m_Transformation is read as inputs+1 rows of inputs
            ' values: rows 0 to inputs-1 form the square direction matrix, and the last row, at
            ' offset inputs*inputs, is the vector subtracted from the input.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer
            Dim exemplarMatrix As clsJALDATIXMatrix
            Dim transposeMatrix As clsJALDATIXMatrix
            Dim resultMatrix As clsJALDATIXMatrix
            Dim normVec As clsJALDATIXMatrix
            Dim numberOfPC As Integer
            Dim dimension As Integer

            Try
                If (examplarOut Is Nothing) OrElse _
                        (examplarIn Is Nothing) Then
                    rc = ProjectionRC.BadFunctionParameters
                    Exit Try
                End If
                If (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) Then
                    rc = ProjectionRC.MissingParameters
                    Exit Try
                End If

                i = 0
                ' numberOfPC sets how many columns of the square matrix are kept and how many
                ' values are written to examplarOut.
                numberOfPC = GetNumberOfTransformedInputs()
                dimension = GetNumberOfInputs()
                ' The input becomes a 1 x dimension row matrix, so it can have normVec subtracted
                ' and then be multiplied on the right by the dimension x numberOfPC block.
                exemplarMatrix = New clsJALDATIXMatrix(examplarIn, 1, dimension, False, 0)
                normVec = New clsJALDATIXMatrix(m_Transformation, 1, dimension, False, _
                                            dimension * dimension)
                transposeMatrix = New clsJALDATIXMatrix(m_Transformation, dimension, dimension, False, 0)

                ' Keeps the block bounded by rows 0 to dimension-1 and columns 0 to numberOfPC-1.
                ' Example: with 4 inputs and 2 components, the 4 x 4 matrix shrinks to 4 x 2.
                transposeMatrix.CopyFrom(transposeMatrix.SubMatrix(0, 0, _
                                                                   dimension - 1, _
                                                                   numberOfPC - 1))
                ' (1 x dimension) times (dimension x numberOfPC) gives 1 x numberOfPC, which
                ' ToArray writes into the caller's array. Example: 1 x 4 times 4 x 2 yields two
                ' projected values.
                resultMatrix = (exemplarMatrix - normVec) * transposeMatrix
                resultMatrix.ToArray(examplarOut, numberOfPC)
            Catch ex As Exception
                ' Any exception raised by the matrix operations is returned as the Exception
                ' status.
                rc = ProjectionRC.Exception
            End Try

            Return rc
        End Function


        ' This is the method to project the given test exampler into a new feature space
        ' by using the self-organizing grid of this projection module.
        ' SOM: (gridDepth ^ numberOfTransformedInputs) x numberOfInputs
        Private Function SOMProjection(ByRef examplarIn() As Double, _
                                       ByVal examplarOut() As Double) As ProjectionRC
            ' Finds the grid unit whose weight row lies nearest to the input and returns that
            ' unit's grid coordinates, one per transformed input. m_Transformation holds
            ' gridDepth^transformed rows of numberOfInputs weights, with unit i at offset
            ' i*numberOfInputs.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer
            Dim numberOfInputs As Integer
            Dim numberOfUnits As Integer
            Dim numberOfTransformedInputs As Integer
            Dim d As Double
            Dim dist As Double
            Dim neuron As clsJALDATIXVector
            Dim somGrid As clsJALDATIXMultiDimMatrix
            Dim gridDepth As Integer

            If (examplarIn Is Nothing) OrElse _
                    (examplarOut Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If
            If (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.SOM_GRID_DEPTH)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) Then
                Return ProjectionRC.MissingParameters
            End If

            numberOfInputs = GetNumberOfInputs()
            numberOfUnits = GetNumberOfRowsTrans()
            numberOfTransformedInputs = GetNumberOfTransformedInputs()
            gridDepth = CInt(GetParameter(ParameterListKey.SOM_GRID_DEPTH))

            ' Checks that the stored row count matches the grid the weights are read for. Example:
            ' depth 3 with 2 transformed inputs needs exactly 9 units, so loaded weights with any
            ' other row count give IncorrectState.
            If numberOfUnits <> Math.Pow(GetParameter(ParameterListKey.SOM_GRID_DEPTH), numberOfTransformedInputs) Then
                Return ProjectionRC.IncorrectState
            End If

            d = 0.0
            dist = Double.MaxValue
            ' This grid only translates a flat unit number into coordinates; its cell values of
            ' 0.0 are never read.
            somGrid = New clsJALDATIXMultiDimMatrix(numberOfTransformedInputs, _
                                                gridDepth, 0.0)
            neuron = New clsJALDATIXVector
            Dim nearestNeuron As Integer = -1
            For i = 0 To numberOfUnits - 1
                d = clsJALDATIXUtility.L2Distance(m_Transformation, examplarIn, numberOfInputs, _
                                              i * numberOfInputs, 0)
                ' The strict < keeps the first of several equally close units.
                If d < dist Then
                    nearestNeuron = i
                    dist = d
                End If
            Next
            ' UnitToIndex turns the winning unit number into one index per grid dimension. These
            ' indices, not any weights, become the projected features.
            neuron.CopyFrom(somGrid.UnitToIndex(nearestNeuron), 0)
            For i = 0 To numberOfTransformedInputs - 1
                examplarOut(i) = neuron.Item(i)
            Next

            Return rc
        End Function


        ' This is the method to project the given test exampler into a new feature space
        ' by using a modified multidimensional scaling algorithm.
        ' MDS: numberOfTrainingSamples x (numberOfInputs + numberOfTransformedInputs)
        Private Function MDSProjection(ByRef examplarIn() As Double, _
                ByVal examplarOut() As Double) As ProjectionRC
            ' Picks the training row most similar to the input and copies that row's stored
            ' embedding. Each of the NUM_OF_ROWS_TRANS rows holds numberOfInputs original values
            ' followed by numberOfTransformedInputs embedded coordinates, so one row spans
            ' numberOfColumns values.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer
            Dim j As Integer
            Dim numberOfTrainingSamples As Integer
            Dim numberOfColumns As Integer
            Dim numberOfInputs As Integer
            Dim numberOfTransformedInputs As Integer
            Dim similarityMeasure As Integer
            Dim similarityIJ As Double
            Dim refSimilarityIJ As Double
            Dim tolerance As Double


            If (examplarIn Is Nothing) OrElse _
                    (examplarOut Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If
            If (Not HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) Then
                Return ProjectionRC.MissingParameters
            End If

            numberOfTrainingSamples = GetNumberOfRowsTrans()
            numberOfInputs = GetNumberOfInputs()
            numberOfColumns = GetNumberOfColumnsTrans()
            numberOfTransformedInputs = GetNumberOfTransformedInputs()
            ' Similarity type 0 is handled as a score where larger magnitude is better and 1 is a
            ' perfect match. Any other type is handled as a distance where smaller is better and 0
            ' is a perfect match. The reference value is seeded to the worst case for each.
            similarityMeasure = CInt(GetParameter(ParameterListKey.MDS_SIMILARITY_TYPE))
            similarityIJ = 0.0
            If similarityMeasure = 0 Then
                refSimilarityIJ = 0.0
            Else
                refSimilarityIJ = Double.MaxValue
            End If
            ' Double.Epsilon is the smallest positive Double, so the tolerance checks below amount
            ' to exact matches.
            tolerance = Double.Epsilon

            For i = 0 To numberOfTrainingSamples - 1
                ' Compares only the first numberOfInputs values of row i, at offset
                ' i*numberOfColumns, with the input; the embedded part of the row is left out of
                ' the comparison.
                similarityIJ = clsJALDATIXMultiDimScaling.SimilarityIJ(m_Transformation, examplarIn, numberOfInputs, _
                                                                   similarityMeasure, i * numberOfColumns, 0)
                If similarityMeasure = 0 Then
                    ' A score within tolerance of 1 ends the scan at once with that row's
                    ' embedding, which starts numberOfInputs past the row offset.
                    If (Math.Abs(similarityIJ - 1.0) <= tolerance) Then
                        For j = 0 To numberOfTransformedInputs - 1
                            examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                        Next
                        Exit For
                    Else
                        ' Magnitudes are compared, so a strongly negative score also wins.
                        ' Example: scores 0.3, -0.8 and 0.5 select row 1. Because the reference
                        ' starts at 0, if every score is 0 no row is copied and examplarOut keeps
                        ' its previous contents.
                        If (Math.Abs(similarityIJ) > Math.Abs(refSimilarityIJ)) Then
                            refSimilarityIJ = similarityIJ
                            For j = 0 To numberOfTransformedInputs - 1
                                examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                            Next
                        End If
                    End If
                Else
                    ' For the distance-like types, a distance of 0 marks a perfect match and stops
                    ' the scan.
                    If (Math.Abs(similarityIJ) <= tolerance) Then
                        For j = 0 To numberOfTransformedInputs - 1
                            examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                        Next
                        Exit For
                    Else
                        ' The strict < keeps the first of equal distances. Example: distances 2.0,
                        ' 0.5 and 0.5 select row 1.
                        If (similarityIJ < refSimilarityIJ) Then
                            refSimilarityIJ = similarityIJ
                            For j = 0 To numberOfTransformedInputs - 1
                                examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                            Next
                        End If
                    End If
                End If
            Next

            Return rc
        End Function

        ' This is the method to project the given test exampler into a new feature space
        ' by using the most similar training pattern projection.
        ' LLE: numberOfTrainingSamples x (numberOfTransformedInputs + numberOfInputs)
        Private Function LLEProjection(ByRef examplarIn() As Double, _
                                       ByVal examplarOut() As Double) As ProjectionRC
            ' Uses the same row layout as MDS: each training row stores numberOfInputs original
            ' values, then numberOfTransformedInputs embedded values. The input is matched to the
            ' row with the smallest L2 distance over the original part and receives that row's
            ' embedded values unweighted.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim i As Integer
            Dim j As Integer
            Dim numberOfTrainingSamples As Integer
            Dim numberOfColumns As Integer
            Dim numberOfInputs As Integer
            Dim numberOfTransformedInputs As Integer
            Dim tolerance As Double
            Dim distance As Double
            Dim minDistance As Double

            If (examplarIn Is Nothing) OrElse _
                    (examplarOut Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If
            If (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) Then
                Return ProjectionRC.MissingParameters
            End If

            numberOfTrainingSamples = GetNumberOfRowsTrans()
            numberOfInputs = GetNumberOfInputs()
            numberOfColumns = GetNumberOfColumnsTrans()
            numberOfTransformedInputs = GetNumberOfTransformedInputs()

            tolerance = Double.Epsilon
            distance = -1.0
            minDistance = Double.MaxValue
            For i = 0 To numberOfTrainingSamples - 1
                distance = clsJALDATIXUtility.L2Distance(examplarIn, m_Transformation, numberOfInputs, _
                                                     0, i * numberOfColumns)
                ' An exact match, a distance of 0, stops the scan early with that row's embedding.
                If (Math.Abs(distance) <= tolerance) Then
                    For j = 0 To numberOfTransformedInputs - 1
                        examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                    Next
                    Exit For
                Else
                    ' Otherwise the first strictly closest row is kept. Example: distances 3.0,
                    ' 1.0 and 1.0 copy row 1's embedding.
                    If (distance < minDistance) Then
                        minDistance = distance
                        For j = 0 To numberOfTransformedInputs - 1
                            examplarOut(j) = m_Transformation(i * numberOfColumns + numberOfInputs + j)
                        Next
                    End If
                End If
            Next

            Return rc
        End Function

        ''' <summary>
        ''' Only SetWeights calls this, and always with True. Every other state change goes through
        ''' HandleParameterChange, which clears the flag directly.
        ''' </summary>
        Private Sub SetTrainedState( _
                ByVal isTrained As Boolean)
            m_IsTrained = isTrained
        End Sub

        '------------------------------------------------------------------------------'
        '                   Public function section                                    '
        '------------------------------------------------------------------------------'

        ' Constructor
        Public Sub New()

            ' Every key that a Have check looks for is seeded here. handleChange is False so the
            ' buffers are not reallocated once per call. The counts start at 0, which leaves
            ' m_InputArray unallocated until both the exemplar and input counts are positive.
            SetParameter(ParameterListKey.ALGORITHM_TYPE, 0.0, False)
            SetParameter(ParameterListKey.NUM_OF_INPUTS, 0.0, False)
            SetParameter(ParameterListKey.NUM_OF_EXEMPLARS, 0.0, False)
            SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, 0.0, False)
            SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, 0.0, False)
            SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, 0.0, False)

            ' SOM and MDS training settings get defaults, so GetWeights can export the tail values
            ' for either algorithm without returning MissingParameters.
            SetParameter(ParameterListKey.SOM_GRID_DEPTH, 2.0, False)
            SetParameter(ParameterListKey.SOM_INIT_SIGMA, 1.0, False)
            SetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE, 0.1, False)
            SetParameter(ParameterListKey.SOM_SHAPE_RADIUS, 1.0, False)
            SetParameter(ParameterListKey.SOM_TOTAL_EPOCHS, 400.0, False)

            SetParameter(ParameterListKey.MDS_SIMILARITY_TYPE, 0.0, False)
            SetParameter(ParameterListKey.MDS_SA_SEED, 0.0, False)
            SetParameter(ParameterListKey.MDS_SA_MAXITERATIONS, 1000.0, False)
            SetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP, 10.0, False)
            SetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE, 3.0, False)

            ' One pass derives rows and columns and sizes the buffers. With every count at 0, each
            ' branch gives rows*cols = 0, so m_Transformation becomes an empty array.
            HandleParameterChange()

            m_IsTrained = False
        End Sub

        ' Destructor
        Public Sub Dispose()
            ' Only drops the two buffer references. The parameter table and trained flag stay as
            ' they are, and a later HandleParameterChange or SetWeights allocates new buffers.
            If Not m_InputArray Is Nothing Then
                m_InputArray = Nothing
            End If
            If Not m_Transformation Is Nothing Then
                m_Transformation = Nothing
            End If
        End Sub

        ' Set and Get property of the type of algorithm used in this projection object
        Public Function GetAlgorithmType() As ProjectionAlgorithmType
            ' The type is stored as a Double and converted back to the enum here. For a value
            ' matching none of the five types, FeedExemplar and GetWeights return IncorrectState,
            ' and HandleParameterChange leaves rows and columns unchanged.
            Return CType(GetParameter(ParameterListKey.ALGORITHM_TYPE), _
                         ProjectionAlgorithmType)
        End Function
        ''' <summary>
        ''' Passes handleChange True, so changing the algorithm recomputes the matrix shape,
        ''' discards the contents of both buffers and clears the trained flag.
        ''' </summary>
        Public Sub SetAlgorithmType( _
                ByVal algorithmType As ProjectionAlgorithmType)
            SetParameter(ParameterListKey.ALGORITHM_TYPE, _
                         CInt(algorithmType), True)
        End Sub

        ' Access to the trained state of this projection object
        Public Function GetTrainedState() As Boolean
            Return m_IsTrained
        End Function

        ' Set and Get property of the number of input cylinders in this projection object
        Public Function GetNumberOfInputs() As Integer
            Return CInt(GetParameter(ParameterListKey.NUM_OF_INPUTS))
        End Function
        ''' <summary>
        ''' Like the other public count setters, this triggers HandleParameterChange, which
        ''' reallocates the training buffer and matrix as empty and clears the trained flag. All
        ''' counts should therefore be set before any training rows are fed.
        ''' </summary>
        Public Sub SetNumberOfInputs( _
                ByVal nInputs As Integer)
            SetParameter(ParameterListKey.NUM_OF_INPUTS, _
                         nInputs, True)
        End Sub

        ' Set and Get property of the number of training samples expected to be feed into this training set
        Public Function GetNumberOfExemplars() As Integer
            Return CInt(GetParameter(ParameterListKey.NUM_OF_EXEMPLARS))
        End Function
        ''' <summary>
        ''' Resizes the training buffer to exemplars*inputs through HandleParameterChange,
        ''' discarding any rows already fed.
        ''' </summary>
        Public Sub SetNumberOfExemplars( _
                ByVal nExemplars As Integer)
            SetParameter(ParameterListKey.NUM_OF_EXEMPLARS, _
                         nExemplars, True)
        End Sub

        ' Set and Get property of the number of transformed input cylinders in this projection object
        Public Function GetNumberOfTransformedInputs() As Integer
            Return CInt(GetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS))
        End Function
        ''' <summary>
        ''' For PCA this is the number of components kept, and for SOM the number of grid
        ''' dimensions. For k-means, MDS and LLE it enters the matrix shape as set out in
        ''' HandleParameterChange.
        ''' </summary>
        Public Sub SetNumberOfTransformedInputs( _
                ByVal nTransInputs As Integer)
            SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, _
                         nTransInputs, True)
        End Sub

        ' Set and Get the parameter within the parameter list
        Public Function GetParameter( _
                ByVal key As ParameterListKey) As Double
            ' A missing key yields 0.0 rather than an error, so callers that must tell absence
            ' from zero check HaveParameter first, as the projection methods do.
            If HaveParameter(key) Then
                Return m_ParamList(key)
            End If

            Return 0.0
        End Function
        Public Function HaveParameter(ByVal key As ParameterListKey) As Boolean
            Return m_ParamList.ContainsKey(key)
        End Function
        ''' <summary>
        ''' Adds the key or overwrites it. Without handleChange the buffers keep their old size, so
        ''' a caller that changes a count this way must call HandleParameterChange before relying on
        ''' the sizes.
        ''' </summary>
        Public Function SetParameter(ByVal key As ParameterListKey, _
                ByVal value As Double, Optional ByVal handleChange As Boolean = False) As ProjectionRC
            Dim rc As ProjectionRC = ProjectionRC.Success

            m_ParamList(key) = value

            If handleChange Then
                rc = HandleParameterChange()
            End If

            Return rc
        End Function

        ' Get the number of TRANSFORMATION rows and columns moving into this subpattern
        Public Function GetNumberOfRowsTrans() As Integer
            ' Rows and columns are derived values. HandleParameterChange computes them from the
            ' algorithm type and counts, and SetWeights overwrites them from the weight header.
            Return CInt(GetParameter(ParameterListKey.NUM_OF_ROWS_TRANS))
        End Function
        Public Function GetNumberOfColumnsTrans() As Integer
            Return CInt(GetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS))
        End Function

        ' Set the parameter list so that this learning machine is identical to something
        '   that has been previously somewhere else.
        Public Function SetParameterList( _
                ByVal paramlist As SortedDictionary(Of Integer, Double)) _
                As ProjectionRC
            ' Merges a parameter table saved elsewhere into this one. Keys present in paramlist
            ' overwrite local values, keys absent from it keep their local values, and the buffers
            ' are then resized for the merged settings.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim enumList As SortedDictionary(Of Integer, Double).Enumerator

            Try
                ' The check runs on this object's own table, not on paramlist. The constructor
                ' seeds all four keys and none of the code here removes keys, so the check passes
                ' on any constructed instance.
                If (Not HaveParameter(ParameterListKey.ALGORITHM_TYPE)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) Then
                    rc = ProjectionRC.MissingParameters
                    Exit Try
                End If

                ' A Nothing paramlist throws here and is reported as the Exception status.
                enumList = paramlist.GetEnumerator
                While enumList.MoveNext()
                    m_ParamList(enumList.Current.Key) = enumList.Current.Value
                End While


                ' Applies the merged values: new shapes, fresh empty buffers and a cleared trained
                ' flag, so weights must be loaded again with SetWeights.
                rc = HandleParameterChange()
            Catch ex As Exception
                rc = ProjectionRC.Exception
            End Try

            Return rc
        End Function

        ' Interaction function for this cylindrical processing object
        Public Function FeedExemplar(ByRef examplarIn() As Double, _
                                     ByRef examplarOut() As Double, _
                                     ByVal trainingRow As Integer, _
                                     ByVal inTrainMode As Boolean) As ProjectionRC
            ' inTrainMode and trainingRow select between two roles. In training mode with a
            ' non-negative row, examplarIn is stored in the training buffer. Otherwise examplarIn
            ' is projected into examplarOut, which requires the trained flag set by SetWeights.
            Dim rc As ProjectionRC = ProjectionRC.Success

            Try
                If (Not HaveParameter(ParameterListKey.ALGORITHM_TYPE)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                        (Not HaveParameter(ParameterListKey.NUM_OF_EXEMPLARS)) Then
                    rc = ProjectionRC.MissingParameters
                    Exit Try
                End If

                ' A negative trainingRow in training mode falls through to the projection branch.
                If inTrainMode AndAlso (trainingRow >= 0) Then
                    ' in this mode, the function is copy out the training buffer entry 
                    '   to external buffer
                    If trainingRow < GetNumberOfExemplars() Then
                        ' CopyVector fills its first argument, as in GetTransformation and
                        ' InitializeCentroids, so this writes examplarIn into row trainingRow of
                        ' m_InputArray. Example: with 4 inputs, row 2 fills elements 8 to 11. A
                        ' row at or beyond the exemplar count is skipped, and Success is still
                        ' returned.
                        rc = clsJALDATIXUtility.CopyVector(m_InputArray, examplarIn, _
                                                       GetNumberOfInputs(), _
                                                       trainingRow * GetNumberOfInputs(), 0)
                    End If
                Else
                    ' Projection needs loaded weights. Until SetWeights runs the flag stays False,
                    ' and IncorrectState is returned before any algorithm runs.
                    If Not GetTrainedState() Then
                        rc = ProjectionRC.IncorrectState
                    Else
                        ' Transform the given test exemplar into a new feature space 
                        '   defined by this projection algorithm.
                        Select Case GetAlgorithmType()
                            ' Each projection checks its own parameters and arrays, and its status
                            ' is passed straight back to the caller.
                            Case ProjectionAlgorithmType.PCA
                                ' With the PCA approach, the examplarIn is being projected onto
                                '   the space spanned by the eigen-vectors corresponding to 
                                '   the k largest eigen-values of the training sample dot-product
                                '   after zero mean normalization. 
                                rc = PCAProjection(examplarIn, examplarOut)

                            Case ProjectionAlgorithmType.MDS
                                ' With the MDS approach, the examplarIn is being projected onto
                                '   the feature space by using a modified multidimensional scaling
                                '   algorithm. 
                                rc = MDSProjection(examplarIn, examplarOut)

                            Case ProjectionAlgorithmType.KMean
                                ' With the k-mean approach, an iterative k-means clustering strategy
                                '   is used to cluster training data onto a set of identified centers.
                                '   This training sample is then projected onto these centers to 
                                '   generate a within cluster distance based feature map.
                                ' In theory, the k-mean clustering is not considered a projection 
                                '   or feature selection approach, if you want to be stringent 
                                '   about it. 
                                rc = KMeanClusteringProjection(examplarIn, examplarOut)

                            Case ProjectionAlgorithmType.LLE
                                ' With the LLE approach, the examplarIn is compared to each 
                                ' training sample within the training data set, and the 
                                ' most similar training pattern is selected by an identification 
                                ' function. 
                                rc = LLEProjection(examplarIn, examplarOut)

                            Case ProjectionAlgorithmType.SOM
                                ' With the SOM approach, the examplarIn is compared to each 
                                ' unit within the self-organizing grid, and the closest neuron
                                ' is selected for the corresponding input elements within 
                                ' the identified unit of the grid. 
                                rc = SOMProjection(examplarIn, examplarOut)

                            ' Reached when the stored type, for example one read from the first
                            ' element of a weight vector, matches none of the five cases.
                            Case Else
                                rc = ProjectionRC.IncorrectState
                        End Select
                    End If
                End If

            Catch ex As Exception
                ' Any exception from a projection, such as an output array shorter than the
                ' projected dimension, is returned as the Exception status.
                rc = ProjectionRC.Exception

            End Try

            Return rc
        End Function

        ' This function handles the change event of parameter
        Public Function HandleParameterChange() As ProjectionRC
            ' Central resize step: derives the transformation shape from the algorithm and counts,
            ' then reallocates both buffers, so all training rows and matrix values are lost and
            ' the trained flag is cleared. It returns Success in every case.
            Dim samples As Integer
            Dim dimension As Integer
            Dim transDim As Integer
            Dim rc As ProjectionRC = ProjectionRC.Success

            samples = GetNumberOfExemplars()
            dimension = GetNumberOfInputs()
            transDim = GetNumberOfTransformedInputs()

            ' Example with 4 inputs, 2 transformed inputs and 100 exemplars: PCA gets 5 x 4 (four
            ' direction rows plus the subtracted row), MDS and LLE get 100 x 6 (one row per
            ' exemplar with its embedding), k-means gets 2 x 4 (one row per output), and SOM with
            ' depth 2 gets 4 x 4 (one weight row per grid unit).
            Select Case GetAlgorithmType()
                Case ProjectionAlgorithmType.PCA
                    SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                                    (dimension + 1), False)
                    SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                                    dimension, False)

                Case ProjectionAlgorithmType.MDS
                    SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                                    samples, False)
                    SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                                    (dimension + transDim), False)

                Case ProjectionAlgorithmType.KMean
                    SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                                    transDim, False)
                    SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                                    dimension, False)

                Case ProjectionAlgorithmType.LLE
                    SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                                    samples, False)
                    SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                                    (dimension + transDim), False)
                ' Rows grow as depth raised to the transformed count: depth 3 with 3 transformed
                ' inputs gives 27 units.
                Case ProjectionAlgorithmType.SOM
                    ' Set Rows trans
                    If HaveParameter(ParameterListKey.SOM_GRID_DEPTH) Then
                        SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                                     Math.Pow(GetParameter(ParameterListKey.SOM_GRID_DEPTH), transDim), False)
                        SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                                     dimension, False)
                    End If
            End Select

            ' The old buffer is dropped. When either count is 0 the buffer stays Nothing, so
            ' training rows can only be fed once both counts are positive.
            If Not m_InputArray Is Nothing Then
                m_InputArray = Nothing
            End If
            If (samples > 0) AndAlso (dimension > 0) Then
                ReDim m_InputArray(0 To samples * dimension - 1)
            End If

            If Not m_Transformation Is Nothing Then
                m_Transformation = Nothing
            End If
            ' The constructor seeds both keys, so the matrix is reallocated on every call. A zero
            ' row or column count gives ReDim 0 To -1, which is an empty array.
            If (HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS) AndAlso _
                    HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) Then
                ReDim m_Transformation(0 To _
                            GetNumberOfRowsTrans() * GetNumberOfColumnsTrans() - 1)
            End If

            ' Weights loaded earlier no longer match the new shape, so projection is blocked until
            ' SetWeights runs again.
            m_IsTrained = False

            Return rc
        End Function

        ' Interaction ability to set the weight of connections of this class
        Public Function SetWeights(ByVal weights() As Double) As ProjectionRC
            ' Loads a model from the flat vector that GetWeights produces. The header is type,
            ' rows, cols, inputs and transformed inputs. Next come rows*cols matrix values row by
            ' row, then an algorithm-specific tail: none for PCA and k-means, five MDS settings,
            ' one LLE neighbour count, or five SOM settings.
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim idx1 As Integer
            Dim idx2 As Integer
            Dim idxv As Integer
            Dim numberOfRows As Integer
            Dim numberOfCols As Integer

            If (Not HaveParameter(ParameterListKey.ALGORITHM_TYPE)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) Then
                Return ProjectionRC.MissingParameters
            End If
            ' There is no Try block here, so a vector shorter than its header declares raises
            ' IndexOutOfRangeException to the caller.
            If (weights Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If

            idx1 = 0
            idx2 = 0
            idxv = 0

            ' SetAlgorithmType runs HandleParameterChange with the counts held before this call.
            ' The rows and columns read next then replace whatever shape that produced, and the
            ' later SetParameter calls default to handleChange False, so no further reallocation
            ' happens.
            Me.SetAlgorithmType(CType(weights(idxv), _
                                      ProjectionAlgorithmType))
            idxv += 1
            Me.SetParameter(ParameterListKey.NUM_OF_ROWS_TRANS, _
                            weights(idxv))
            idxv += 1
            Me.SetParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS, _
                            weights(idxv))
            idxv += 1
            Me.SetParameter(ParameterListKey.NUM_OF_INPUTS, _
                            weights(idxv))
            idxv += 1
            Me.SetParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS, _
                            weights(idxv))
            idxv += 1
            ' Rows and columns come straight from the header instead of being derived, so the
            ' matrix keeps its saved shape even if it differs from what HandleParameterChange
            ' would compute.
            numberOfRows = GetNumberOfRowsTrans()
            numberOfCols = GetNumberOfColumnsTrans()
            If Not m_Transformation Is Nothing Then
                m_Transformation = Nothing
            End If
            ReDim m_Transformation(0 To _
                                        numberOfRows * numberOfCols - 1)
            ' Values are read in row-major order, the same order GetWeights writes them. Example:
            ' a 2 x 3 matrix fills weights(5) to weights(10), and the tail starts at weights(11).
            For idx1 = 0 To numberOfRows - 1
                For idx2 = 0 To numberOfCols - 1
                    m_Transformation(idx1 * numberOfCols + idx2) = _
                        weights(idxv)
                    idxv += 1
                Next
            Next

            Select Case Me.GetAlgorithmType()
                Case ProjectionAlgorithmType.PCA

                ' The five MDS settings follow in this fixed order, the same order GetWeights
                ' writes them.
                Case ProjectionAlgorithmType.MDS
                    Me.SetParameter(ParameterListKey.MDS_SIMILARITY_TYPE, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.MDS_SA_SEED, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.MDS_SA_MAXITERATIONS, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE, _
                                    weights(idxv))
                    idxv += 1

                Case ProjectionAlgorithmType.KMean

                Case ProjectionAlgorithmType.LLE
                    Me.SetParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS, _
                                    weights(idxv))
                    idxv += 1

                ' The five SOM settings follow in the order GetWeights writes them, starting with
                ' the grid depth that SOMProjection checks against the row count.
                Case ProjectionAlgorithmType.SOM
                    Me.SetParameter(ParameterListKey.SOM_GRID_DEPTH, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.SOM_SHAPE_RADIUS, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.SOM_INIT_SIGMA, _
                                    weights(idxv))
                    idxv += 1
                    Me.SetParameter(ParameterListKey.SOM_TOTAL_EPOCHS, _
                                    weights(idxv))
                    idxv += 1
            End Select

            ' The trained flag is set although no training ran here, and the buffer of training
            ' rows is not restored by this method.
            Me.SetTrainedState(True)

            Return rc
        End Function

        ' Interaction ability to obtain the weight of connections of this class
        Public Function GetWeights(ByRef weights() As Double) As ProjectionRC
            Dim rc As ProjectionRC = ProjectionRC.Success
            Dim idx1 As Integer
            Dim idx2 As Integer
            Dim idxv As Integer
            Dim numberOfRows As Integer
            Dim numberOfCols As Integer
            Dim sizeOfWeightVec As Integer

            ' Serialises the model into the layout that SetWeights reads. weights must be
            ' non-Nothing on entry, but ReDim replaces it, so its original length does not matter.
            If Not Me.GetTrainedState() Then
                Return ProjectionRC.IncorrectState
            End If
            If (weights Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If
            If (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.ALGORITHM_TYPE)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_TRANSFORMED_INPUTS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_ROWS_TRANS)) OrElse _
                    (Not HaveParameter(ParameterListKey.NUM_OF_COLUMNS_TRANS)) Then
                Return ProjectionRC.MissingParameters
            End If

            idx1 = 0
            idx2 = 0
            idxv = 0
            numberOfRows = GetNumberOfRowsTrans()
            numberOfCols = GetNumberOfColumnsTrans()
            sizeOfWeightVec = 0

            ' Size = 1 + rows*cols + extra, where the 1 and the first four extra slots form the
            ' five-value header. Example: PCA with 4 inputs gives 1 + 20 + 4 = 25. MDS and SOM add
            ' five tail values (+9) and LLE adds one (+5). k-means is also sized +5, but no tail
            ' values are written, so its last slot stays 0.
            Select Case Me.GetAlgorithmType
                Case ProjectionAlgorithmType.PCA
                    sizeOfWeightVec = 1 + (numberOfRows * numberOfCols) + 4

                Case ProjectionAlgorithmType.MDS
                    sizeOfWeightVec = 1 + (numberOfRows * numberOfCols) + 9

                Case ProjectionAlgorithmType.KMean
                    sizeOfWeightVec = 1 + (numberOfRows * numberOfCols) + 5

                Case ProjectionAlgorithmType.LLE
                    sizeOfWeightVec = 1 + (numberOfRows * numberOfCols) + 5

                Case ProjectionAlgorithmType.SOM
                    sizeOfWeightVec = 1 + (numberOfRows * numberOfCols) + 9

                Case Else
                    sizeOfWeightVec = 0
                    rc = ProjectionRC.IncorrectState
            End Select

            If rc = ProjectionRC.Success Then
                ReDim weights(0 To sizeOfWeightVec - 1)

                ' The header is written in the order SetWeights reads it: type, rows, cols,
                ' inputs, transformed inputs.
                weights(idxv) = CInt(Me.GetAlgorithmType)
                idxv += 1
                weights(idxv) = numberOfRows
                idxv += 1
                weights(idxv) = numberOfCols
                idxv += 1
                weights(idxv) = Me.GetNumberOfInputs
                idxv += 1
                weights(idxv) = Me.GetNumberOfTransformedInputs
                idxv += 1
                For idx1 = 0 To numberOfRows - 1
                    For idx2 = 0 To numberOfCols - 1
                        ' Row-major copy; the matrix values start at index 5.
                        weights(idxv) = m_Transformation(idx1 * numberOfCols + idx2)
                        idxv += 1
                    Next
                Next

                Select Case Me.GetAlgorithmType
                    Case ProjectionAlgorithmType.PCA

                    Case ProjectionAlgorithmType.MDS
                        ' These early returns come after the ReDim and the matrix copy, so the
                        ' caller's array has already been replaced and partly filled when
                        ' MissingParameters is returned.
                        If Not (HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) AndAlso _
                                HaveParameter(ParameterListKey.MDS_SA_SEED) AndAlso _
                                HaveParameter(ParameterListKey.MDS_SA_MAXITERATIONS) AndAlso _
                                HaveParameter(ParameterListKey.MDS_SA_MOVESPERTEMP) AndAlso _
                                HaveParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE)) Then
                            Return ProjectionRC.MissingParameters
                        End If
                        weights(idxv) = GetParameter(ParameterListKey.MDS_SIMILARITY_TYPE)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.MDS_SA_SEED)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.MDS_SA_MAXITERATIONS)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.MDS_SA_MOVESPERTEMP)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.MDS_SA_TERMINATIONTYPE)
                        idxv += 1

                    Case ProjectionAlgorithmType.KMean

                    Case ProjectionAlgorithmType.LLE
                        If Not HaveParameter(ParameterListKey.MDS_SIMILARITY_TYPE) Then
                            Return ProjectionRC.MissingParameters
                        End If
                        ' The constructor does not seed LLE_NUM_OF_NEIGHBORS, so unless it was set
                        ' or loaded, GetParameter supplies 0.0 here.
                        weights(idxv) = GetParameter(ParameterListKey.LLE_NUM_OF_NEIGHBORS)
                        idxv += 1

                    Case ProjectionAlgorithmType.SOM
                        If Not (HaveParameter(ParameterListKey.SOM_GRID_DEPTH) AndAlso _
                                HaveParameter(ParameterListKey.SOM_SHAPE_RADIUS) AndAlso _
                                HaveParameter(ParameterListKey.SOM_INIT_LEARNING_RATE) AndAlso _
                                HaveParameter(ParameterListKey.SOM_INIT_SIGMA) AndAlso _
                                HaveParameter(ParameterListKey.SOM_TOTAL_EPOCHS)) Then
                            Return ProjectionRC.MissingParameters
                        End If
                        weights(idxv) = GetParameter(ParameterListKey.SOM_GRID_DEPTH)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.SOM_SHAPE_RADIUS)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.SOM_INIT_LEARNING_RATE)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.SOM_INIT_SIGMA)
                        idxv += 1
                        weights(idxv) = GetParameter(ParameterListKey.SOM_TOTAL_EPOCHS)
                        idxv += 1

                    Case Else
                        rc = ProjectionRC.IncorrectState
                End Select
            End If

            Return rc
        End Function

        ' Interaction ability to obtain the transformated weights after training
        Public Function GetTransformation(ByRef nRows As Integer, _
                                           ByRef nCols As Integer, _
                                           ByRef transform() As Double) _
                                           As ProjectionRC
            ' Copies the whole matrix into a caller-supplied array, which is not resized here and
            ' must already hold rows*cols values. nRows and nCols are filled in before the Nothing
            ' check, so they are set even when BadFunctionParameters is returned.
            Dim rc As ProjectionRC = ProjectionRC.Success

            nRows = GetNumberOfRowsTrans()
            nCols = GetNumberOfColumnsTrans()

            If (transform Is Nothing) Then
                Return ProjectionRC.BadFunctionParameters
            End If

            ' The copy runs whether or not the trained flag is set, so before SetWeights it
            ' returns the zero-filled matrix left by the last HandleParameterChange.
            rc = clsJALDATIXUtility.CopyVector(transform, m_Transformation, _
                                           nRows * nCols, 0, 0)

            Return rc
        End Function
    End Class

End Namespace
