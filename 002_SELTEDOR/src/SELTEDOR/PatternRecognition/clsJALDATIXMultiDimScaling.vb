' Builds a low-dimensional embedding of row-major sample data by running simulated annealing over
' the coordinates of every projected point. The constructor keeps the samples. Initialization
' sizes the packed lower-triangle similarity arrays and the projection buffer.
' UpdateSampleSimilarityMatrix then fills the sample-to-sample similarities once. Train runs these
' steps in order and hands this object and an all-mean starting vector to the annealer, while
' Energy scores a candidate projection by copying it into m_MDSProjection, recomputing the
' projected similarities and comparing them with the sample ones. Both pair arrays use the
' IndexOfIJ layout, so they must be sized for the same NumberOfSamples.
Imports SELTEDOR.DimensionReduction
Namespace SELTEDOR.PatternRecognition
Friend Class clsJALDATIXMultiDimScaling
    Private m_SimilarityType As SimilarityMeasures
    Private m_NumberOfInputs As Integer
    Private m_NumberOfSamples As Integer
    ''' <summary>
    ''' Samples in row-major order: row i occupies positions i*NumberOfInputs up to
    ''' i*NumberOfInputs+NumberOfInputs-1.
    ''' </summary>
    Private m_Samples() As Double
    ''' <summary>
    ''' Packed strict lower triangle of sample similarities, NumberOfSamples*(NumberOfSamples-1)/2
    ''' entries addressed through IndexOfIJ; Nothing until Initialization.
    ''' </summary>
    Private m_SimilarityMatrix() As Double
    Private m_DimOfProjection As Integer
    ''' <summary>
    ''' Row-major NumberOfSamples-by-DimOfProjection coordinates, overwritten by every candidate
    ''' that Energy scores.
    ''' </summary>
    Private m_MDSProjection() As Double
    ''' <summary>
    ''' Same packed layout as m_SimilarityMatrix, but computed from m_MDSProjection.
    ''' </summary>
    Private m_MDSSimilarityMatrix() As Double
    Private m_SASeed As Integer
    Private m_SAMovesPerTemp As Integer
    Private m_SAMaxIterations As Integer
    Private m_SATerminationType As SELTEDOR.NOptimization.TerminationType


    ''' <summary>
    ''' Gets the pair count from the diagonal slot: for 4 samples, IndexOfIJ(3,3) = 3*2/2+3 = 6,
    ''' which equals 4*3/2.
    ''' </summary>
    Private Function SizeOfOffTriangle() As Integer
        Return IndexOfIJ(NumberOfSamples - 1, NumberOfSamples - 1)
    End Function

    Public Property SimilarityType() As SimilarityMeasures
        Get
            Return m_SimilarityType
        End Get
        Set(ByVal value As SimilarityMeasures)
            m_SimilarityType = value
        End Set
    End Property
    Public Property SASeed() As Integer
        Get
            Return m_SASeed
        End Get
        Set(ByVal value As Integer)
            m_SASeed = value
        End Set
    End Property
    Public Property SAMovesPerTemp() As Integer
        Get
            Return m_SAMovesPerTemp
        End Get
        Set(ByVal value As Integer)
            m_SAMovesPerTemp = value
        End Set
    End Property
    Public Property SAMaxIterations() As Integer
        Get
            Return m_SAMaxIterations
        End Get
        Set(ByVal value As Integer)
            m_SAMaxIterations = value
        End Set
    End Property
    Public Property SATerminationType() As SELTEDOR.NOptimization.TerminationType
        Get
            Return m_SATerminationType
        End Get
        Set(ByVal value As SELTEDOR.NOptimization.TerminationType)
            m_SATerminationType = value
        End Set
    End Property
    Public Property NumberOfInputs() As Integer
        Get
            Return m_NumberOfInputs
        End Get
        Set(ByVal value As Integer)
            m_NumberOfInputs = value
        End Set
    End Property
    Public Property NumberOfSamples() As Integer
        Get
            Return m_NumberOfSamples
        End Get
        Set(ByVal value As Integer)
            m_NumberOfSamples = value
        End Set
    End Property
    Public Property DimOfProjection() As Integer
        Get
            Return m_DimOfProjection
        End Get
        Set(ByVal value As Integer)
            m_DimOfProjection = value
        End Set
    End Property
    ''' <summary>
    ''' Wraps the coordinates most recently copied in by Energy. Straight after Initialization they
    ''' are all zero, and before Initialization the array is Nothing.
    ''' </summary>
    Public Function GetProjection() As clsJALDATIXMatrix
        Return New clsJALDATIXMatrix(m_MDSProjection, NumberOfSamples, DimOfProjection, False, 0)
    End Function

    ''' <summary>
    ''' nRows is the sample count and nCols the number of inputs per sample, so samples must hold at
    ''' least nRows*nCols values in row-major order. The similarity and projection arrays stay
    ''' Nothing until Initialization.
    ''' </summary>
    Public Sub New(ByRef samples() As Double, ByVal nRows As Integer, ByVal nCols As Integer, ByVal nProjectDim As Integer)

        ReDim m_Samples(nRows * nCols - 1)

        Call clsJALDATIXUtility.CopyVector(m_Samples, samples, nRows * nCols, 0, 0)

        m_NumberOfSamples = nRows
        m_NumberOfInputs = nCols
        m_DimOfProjection = nProjectDim

        m_SimilarityMatrix = Nothing
        m_MDSProjection = Nothing
        m_MDSSimilarityMatrix = Nothing

        ' The other annealing settings keep their default values unless they are set before Train,
        ' which copies them into the annealer.
        m_SASeed = 0
    End Sub
    ''' <summary>
    ''' No method here reassigns m_Samples after this, so training again needs a new instance.
    ''' </summary>
    Public Sub Dispose()
        If (m_Samples IsNot Nothing) Then
            m_Samples = Nothing
        End If
        If (m_SimilarityMatrix IsNot Nothing) Then
            m_SimilarityMatrix = Nothing
        End If
        If (m_MDSProjection IsNot Nothing) Then
            m_MDSProjection = Nothing
        End If
        If (m_MDSSimilarityMatrix IsNot Nothing) Then
            m_MDSSimilarityMatrix = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Returns a score for a candidate projection, where lower means the projected similarities are
    ''' closer to a common multiple of the sample similarities.
    ''' </summary>
    Public Function Energy(ByVal projection As clsJALDATIXVector, ByVal threadController As clsDPThreadController) As Double
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim nRows As Integer = Me.NumberOfSamples
        Dim dimProject As Integer = Me.DimOfProjection
        Dim multiplier As Double
        Dim SumUp As Double
        Dim SumLow As Double
        Dim haveNonZero As Boolean
        Dim threadStopped As Boolean

        ' Needs Initialization to have sized m_MDSProjection, and projection must have at least
        ' NumberOfSamples*DimOfProjection entries.
        For i = 0 To nRows * dimProject - 1
            m_MDSProjection(i) = projection(i)
        Next
        Energy = 0
        haveNonZero = False
        ' If the thread is stopped or every projected similarity is zero, the result stays 0.
        If (Me.UpdateMDSSimilarityMatrix(threadController, haveNonZero) = ProjectionRC.Success) Then
            If (haveNonZero) Then
                ' This factor is one over the number of pairs: for four samples, 2/4/3 = 1/6 for
                ' six pairs.
                multiplier = 2 / nRows / (nRows - 1)
                SumUp = 0
                SumLow = 0
                For i = 1 To nRows - 1
                    For j = 0 To i - 1
                        ' Pairs with zero sample similarity are skipped to avoid dividing by zero,
                        ' so they neither raise nor lower the score.
                        If (Not m_SimilarityMatrix(Me.IndexOfIJ(i, j)) = 0) Then
                            SumUp += m_MDSSimilarityMatrix(Me.IndexOfIJ(i, j)) / m_SimilarityMatrix(Me.IndexOfIJ(i, j))
                            SumLow += Math.Pow(m_MDSSimilarityMatrix(Me.IndexOfIJ(i, j)), 2) / Math.Pow(m_SimilarityMatrix(Me.IndexOfIJ(i, j)), 2)
                        End If
                    Next
                Next
                If (Not SumLow = 0) Then
                    ' With r = projected/sample similarity, this is 1 - (Σr)²/(pairs·Σr²). For
                    ' three samples with all ratios 2, it is 1 - (1/3)*36/12 = 0, so uniform
                    ' scaling scores 0. Ratios 1, 1 and 4 give 1 - (1/3)*36/18 = 1/3. When no pair
                    ' is skipped, Cauchy–Schwarz keeps the value at 0 or above.
                    Energy = 1 - multiplier * Math.Pow(SumUp, 2) / SumLow
                End If
            End If
        Else 'thread has stopped
            threadStopped = True
        End If

    End Function
    Public Function SimilarityIJ(ByRef point1() As Double, ByRef point2() As Double, ByVal nDim As Integer, Optional ByVal point1Offset As Integer = 0, Optional ByVal point2Offset As Integer = 0) As Double
        ' Delegates to the shared overload, using this instance's SimilarityType.
        Return SimilarityIJ(point1, point2, nDim, CInt(SimilarityType), point1Offset, point2Offset)
    End Function
    ''' <summary>
    ''' Compares nDim consecutive values starting at each offset, so two rows of one flat row-major
    ''' array can be compared in place. An unrecognised type gives -1 instead of throwing.
    ''' </summary>
    Public Shared Function SimilarityIJ(ByRef point1() As Double, ByRef point2() As Double, ByVal nDim As Integer, ByVal similarityType As Integer, Optional ByVal point1Offset As Integer = 0, Optional ByVal point2Offset As Integer = 0) As Double

        Select Case similarityType
            Case SimilarityMeasures.CORRELATION
                Return clsJALDATIXUtility.Correlation(point1, point2, nDim, point1Offset, point2Offset)
            Case SimilarityMeasures.L2DISTANCE
                Return clsJALDATIXUtility.L2Distance(point1, point2, nDim, point1Offset, point2Offset)
            Case SimilarityMeasures.L1DISTANCE
                Return clsJALDATIXUtility.L1Distance(point1, point2, nDim, point1Offset, point2Offset)
            Case Else
                Return -1
        End Select

    End Function
    ''' <summary>
    ''' Needs the arrays from Initialization. threadController.StopRequested(False) is True once the thread is
    ''' stopped. Exit For leaves only the inner loop, so the outer loop keeps polling the controller
    ''' for each remaining row while the result stays ThreadStopped.
    ''' </summary>
    Public Function UpdateSampleSimilarityMatrix(ByVal threadController As clsDPThreadController) As ProjectionRC
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim nRows As Integer = Me.NumberOfSamples
        Dim nCols As Integer = Me.NumberOfInputs

        For i = 1 To nRows - 1
            For j = 0 To i - 1
                If (Not threadController.StopRequested(False)) Then
                    ' Row i starts at i*nCols. For example, with 3 inputs the pair (2,0) compares
                    ' elements 6–8 with 0–2 and stores the result at IndexOfIJ(2,0) = 1.
                    m_SimilarityMatrix(Me.IndexOfIJ(i, j)) = Me.SimilarityIJ(m_Samples, m_Samples, nCols, i * nCols, j * nCols)
                Else  'thread has stopped so return
                    result = ProjectionRC.ThreadStopped
                    Exit For
                End If
            Next
        Next

        Return result

    End Function
    ''' <summary>
    ''' Recomputes pairwise similarities between projected points in the same packed layout.
    ''' haveNonZero tells Energy whether any projected pair is nonzero; after a stop it covers only
    ''' the pairs computed before the stop.
    ''' </summary>
    Public Function UpdateMDSSimilarityMatrix(ByVal threadController As clsDPThreadController, Optional ByRef haveNonZero As Boolean = False) As ProjectionRC
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim nRows As Integer = Me.NumberOfSamples
        Dim nDim As Integer = Me.DimOfProjection

        ' Reset here so that a True passed in by the caller cannot survive when every computed
        ' pair is zero.
        haveNonZero = False
        For i = 1 To nRows - 1
            For j = 0 To i - 1
                If (Not threadController.StopRequested(False)) Then
                    m_MDSSimilarityMatrix(Me.IndexOfIJ(i, j)) = Me.SimilarityIJ(m_MDSProjection, m_MDSProjection, nDim, i * nDim, j * nDim)
                    If (Not m_MDSSimilarityMatrix(Me.IndexOfIJ(i, j)) = 0) Then
                        haveNonZero = True
                    End If
                Else  'thread has stopped so return
                    result = ProjectionRC.ThreadStopped
                    Exit For
                End If
            Next
        Next

        Return result

    End Function
    ''' <summary>
    ''' Maps an unordered pair to its slot in the packed lower triangle, with the larger index
    ''' choosing the row: (1,0)→0, (2,0)→1, (2,1)→2, (3,1)→4. k*(k-1) is always even, so the
    ''' division is exact before CInt. Only pairs with i ≠ j are stored; the diagonal form is used
    ''' only to count slots.
    ''' </summary>
    Public Function IndexOfIJ(ByVal i As Integer, ByVal j As Integer) As Integer
        If (i < j) Then
            Return CInt(j * (j - 1) / 2 + i)
        Else
            Return CInt(i * (i - 1) / 2 + j)
        End If
    End Function
    ''' <summary>
    ''' Must run before the Update methods or Energy, since they write into these arrays. Each call
    ''' replaces them with fresh zeroed arrays sized from the current NumberOfSamples and
    ''' DimOfProjection. With zero samples, the pair count is 0 and the arrays are empty.
    ''' </summary>
    Public Function Initialization() As SELTEDOR.DimensionReduction.ProjectionRC
        Dim numberOfDataPoints As Integer
        Dim result As SELTEDOR.DimensionReduction.ProjectionRC = SELTEDOR.DimensionReduction.ProjectionRC.Success


        numberOfDataPoints = SizeOfOffTriangle()

        If (m_SimilarityMatrix IsNot Nothing) Then
            m_SimilarityMatrix = Nothing
        End If
        ReDim m_SimilarityMatrix(numberOfDataPoints - 1)

        If (m_MDSSimilarityMatrix IsNot Nothing) Then
            m_MDSSimilarityMatrix = Nothing
        End If
        ReDim m_MDSSimilarityMatrix(numberOfDataPoints - 1)

        If (m_MDSProjection IsNot Nothing) Then
            m_MDSProjection = Nothing
        End If
        ReDim m_MDSProjection(NumberOfSamples * DimOfProjection - 1)

        Return result

    End Function
    ''' <summary>
    ''' Returns Success only if sizing, the sample similarity pass and the annealer all succeed. A
    ''' stop, an invalid size or an exception becomes the matching ProjectionRC.
    ''' </summary>
    Public Function Train(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        Dim result As ProjectionRC = ProjectionRC.Success
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim mean As Double
        Dim stdev As Double
        Dim nRows As Integer
        Dim nCols As Integer

        Try

            ' Sample similarities are computed once here, so each later Energy call recomputes
            ' only the projected side.
            result = Initialization()
            If (result = ProjectionRC.Success) Then
                result = Me.UpdateSampleSimilarityMatrix(threadController)
            End If

            If (result = ProjectionRC.Success) Then
                'initialize the simulated annealing object
                Dim annealingObject As New NOptimization.clsJALDATIXSimulatedAnnealing
                Dim initialProjection As clsJALDATIXVector

                annealingObject.CoolingCoefficient = 0.95
                ' The mean and standard deviation are taken over all sample values pooled
                ' together, not per input, so every coordinate shares one search range.
                mean = clsJALDATIXUtility.Mean(m_Samples, NumberOfSamples * NumberOfInputs)
                stdev = clsJALDATIXUtility.Stdev(m_Samples, NumberOfSamples * NumberOfInputs)

                nRows = Me.NumberOfSamples
                nCols = Me.DimOfProjection

                ' This check comes after the similarity pass, so zero samples or zero projection
                ' dimensions reach it with empty arrays and end as IncorrectState.
                If nRows <= 0 OrElse nCols <= 0 Then
                    result = ProjectionRC.IncorrectState
                Else
                    initialProjection = New clsJALDATIXVector(nRows * nCols)
                    'set problem size to be optimized and initialize with random variables of this mean and stdev

                    annealingObject.AddParameters((nRows * nCols))

                    For i = 0 To nRows - 1
                        For j = 0 To nCols - 1
                            ' Each coordinate is bounded to mean ± 5 stdev; for example, mean 2
                            ' and stdev 0.5 give -0.5 to 4.5. Every coordinate, and the starting
                            ' vector, begin at the mean.
                            annealingObject.Parameters(i * nCols + j).Distribution = NOptimization.DeviationType.CAUCHY
                            annealingObject.Parameters(i * nCols + j).LowerBound = mean - 5 * stdev
                            annealingObject.Parameters(i * nCols + j).UpperBound = mean + 5 * stdev
                            annealingObject.Parameters(i * nCols + j).Type = NOptimization.Datatype.DOUBLE
                            annealingObject.Parameters(i * nCols + j).Initial = mean
                            initialProjection(i * nCols + j) = mean
                        Next
                    Next
                    'perform the simulated annealing
                    annealingObject.TerminationType = Me.SATerminationType
                    annealingObject.RandomSeed(Me.SASeed)
                    annealingObject.NumberOfMovesPerTemperature = Me.SAMovesPerTemp
                    annealingObject.MaxIterations = Me.SAMaxIterations

                    ' The annealer's return code becomes Train's result.
                    result = annealingObject.Anneal(Me, initialProjection, threadController, progressDelegate)
                End If
                ' Reached on both the valid path and the IncorrectState path.
                annealingObject.Dispose()

            End If

        Catch e As Exception
            ' Exceptions from any step above are reported as a return code, not rethrown.
            result = ProjectionRC.Exception
        End Try

        Return result

    End Function

End Class
End Namespace
