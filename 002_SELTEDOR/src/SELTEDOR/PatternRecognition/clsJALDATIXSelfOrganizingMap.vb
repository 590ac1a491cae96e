Imports SELTEDOR.DimensionReduction
Imports SELTEDOR.Random

Namespace SELTEDOR.PatternRecognition

''' <summary>
''' Self-organizing map whose codebook vectors are stored flat: unit i owns m_Weights(i *
''' NumberOfInputs) to m_Weights(i * NumberOfInputs + NumberOfInputs - 1), and samples use the same
''' row layout.
''' </summary>
Friend Class clsJALDATIXSelfOrganizingMap

    Private m_TotalEpochs As Integer
    Private m_CurrentEpoch As Integer
    Private m_Scheduling As Boolean
    Private m_InitialLearningRate As Double
    Private m_NumberOfSamples As Integer
    Private m_NumberOfInputs As Integer
    Private m_ShapeRadius As Double
    Private m_InitialNeighborhoodSigma As Double
    Private m_Weights() As Double
    Private m_Samples() As Double
    ''' <summary>
    ''' Holds GridSize * neighborhoodSize unit indices, one stencil row per unit; -1 marks a stencil
    ''' cell that falls outside the grid.
    ''' </summary>
    Private m_Neighborhood() As Integer
    Private m_Grid As clsJALDATIXMultiDimMatrix

    'Find the minimal distance to the codebook vectors
    Private Function WinningUnit(ByVal sampleRow As Integer) As Integer
        Dim dist As Double
        Dim i As Integer
        Dim idxMin As Integer
        Dim dist_min As Double
        Dim nCodeBookVec As Integer

        nCodeBookVec = NumberOfInputs()

        ' Stays -1 if no distance is below Double.MaxValue, for example when the grid has no
        ' units.
        idxMin = -1
        dist_min = Double.MaxValue

        'Calculate the distance between the sample and each codebook:
        dist = Double.MaxValue
        'Find the smallest distance and the corresponding codebook index
        dist_min = dist

        For i = 0 To GridSize() - 1
            dist = clsJALDATIXUtility.L2Distance(m_Samples, m_Weights, nCodeBookVec, sampleRow * nCodeBookVec, i * nCodeBookVec)

            ' Strict comparison, so on a tie the lowest unit index wins.
            If dist < dist_min Then
                idxMin = i

                dist_min = dist
            End If
        Next i

        Return idxMin
    End Function

    Private Function Neighborhood(ByVal i As Integer, ByVal j As Integer) As Double
        Dim sigma As Double = 0.0
        Dim g As Double = 0.0
        Dim r As Double

        r = GridDistance(i, j)

        If (m_Scheduling) Then
            ' Sigma shrinks linearly over the epochs: with initial 0.1 and 1000 epochs it is 0.05
            ' at epoch 500 and 0.0001 at epoch 999.
            sigma = InitialNeighborhoodSigma() * (1 - CurrentEpoch() / TotalEpochs)
        Else
            sigma = InitialNeighborhoodSigma()
        End If
        ' Gaussian weight, 1 at the winner itself; with sigma 0.1 a neighbour at distance 1 gets
        ' exp(-50), about 2e-22, so in effect only the winner moves.
        g = Math.Exp((-r * r) / 2 / (sigma * sigma))
        Return g
    End Function

    Private Function LearningRate() As Double
        'We choose a learning rate function whose value tends to the value of 0.01*InitialLearningRate() and
        'whose derivative with respect to the number of epochs asymptotically to 0. Therefore, the function
        'we choose is a * (1 - epoch/(numberOfEpochs + b))
        Dim b, a As Double

        ' b is chosen so that the rate equals 0.01 exactly at epoch TotalEpochs: initial 0.5 with
        ' 1000 epochs gives b of about 20.41 and rate 0.5 * 0.02 = 0.01. With the default initial
        ' rate of 0.01, b is infinite and the rate stays 0.01. Below 0.01 the rate rises toward
        ' 0.01.
        b = Me.TotalEpochs / (1 - 0.01 / InitialLearningRate()) - TotalEpochs

        a = InitialLearningRate() * (1 - CurrentEpoch() / (TotalEpochs + b))

        Return a
    End Function

#Region "---------------------------------- PUBLIC ----------------------------------"

    Public Sub New()
        m_NumberOfSamples = 0
        m_NumberOfInputs = 0
        m_TotalEpochs = 1000

        m_ShapeRadius = 0.0
        m_InitialNeighborhoodSigma = 0.1
        m_InitialLearningRate = 0.01
        m_CurrentEpoch = 0
    End Sub

    ''' <summary>
    ''' samples must hold numberOfSamples * numberOfInputs values in rows of one sample each.
    ''' </summary>
    Public Sub New(ByVal numberOfSamples As Integer, ByVal numberOfInputs As Integer, ByRef samples() As Double)
        Me.m_NumberOfSamples = numberOfSamples
        Me.m_NumberOfInputs = numberOfInputs
        m_TotalEpochs = 1000

        m_ShapeRadius = 0.0
        m_InitialNeighborhoodSigma = 0.1
        m_InitialLearningRate = 0.01
        m_CurrentEpoch = 0

        'Copy the samples:
        ReDim m_Samples(numberOfSamples * numberOfInputs - 1)
        clsJALDATIXUtility.CopyVector(m_Samples, samples, numberOfSamples * numberOfInputs, 0, 0)
    End Sub

    Public Sub Dispose()
        If m_Grid IsNot Nothing Then
            m_Grid.Dispose()
        End If
        If m_Weights IsNot Nothing Then
            m_Weights = Nothing
        End If
        If m_Samples IsNot Nothing Then
            m_Samples = Nothing
        End If
        If m_Neighborhood IsNot Nothing Then
            m_Neighborhood = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A grid of depth units along each of nDim axes, for example 2 axes of depth 10 give 100
    ''' units. m_Weights and m_Neighborhood are not resized here, so InitializeWeights and
    ''' UpdateNeighborhood must follow.
    ''' </summary>
    Public Sub DefineGrid(ByVal nDim As Integer, ByVal depth As Integer)
        If m_Grid IsNot Nothing Then
            m_Grid.Dispose()
        End If
        m_Grid = New clsJALDATIXMultiDimMatrix(nDim, depth, 0.0)
    End Sub

    'typically a hypercubic sphere of side radius*2 + 1
    Public Function UpdateNeighborhood(Optional ByVal r As Integer = -1) As ProjectionRC
        Dim res As ProjectionRC = ProjectionRC.Success
        Dim i As Integer
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim gridUnits As Integer
        Dim neighborhoodSize As Integer = -1
        Dim nDims As Integer
        Dim nDepth As Integer
        Dim ind As clsJALDATIXVector 'Length must be nDims of the grid
        Dim off As clsJALDATIXVector 'Length must be nDims of the grid
        Dim lattice As clsJALDATIXMultiDimMatrix

        gridUnits = m_Grid.Length()
        nDims = m_Grid.Dims()
        nDepth = m_Grid.Depth()

        If r < 0 Then r = CInt(ShapeRadius)

        'Create the stencil:
        lattice = New clsJALDATIXMultiDimMatrix(nDims, 2 * r + 1, 0.0)
        neighborhoodSize = lattice.Length()

        'Create neighborhood table:
        'For each unit, we associate a vector with all the indices of the units in the neighborhood
        If m_Neighborhood IsNot Nothing Then
            m_Neighborhood = Nothing
        End If
        ReDim m_Neighborhood(gridUnits * neighborhoodSize - 1)

        ind = New clsJALDATIXVector(nDims)
        off = New clsJALDATIXVector(nDims)
        Dim wrongIndex As Integer = -1
        For i = 0 To gridUnits - 1
            'transform the unit to a grid index
            ind.CopyFrom(m_Grid.UnitToIndex(i), 0)

            For j = 0 To neighborhoodSize - 1
                'transform the unit to a lattice index
                off.CopyFrom(lattice.UnitToIndex(j), 0)

                'calculate the current neighbor index by grid index+lattice offset-stencil shift
                off = ind + (off - r)

                Dim inGrid As Boolean = True
                'for all dimensions
                For k = 0 To nDims - 1
                    'verify that the current offset is within the grid
                    If (off(k) < 0.0) OrElse (off(k) >= nDepth) Then
                        inGrid = False
                    End If
                Next k
                If inGrid Then
                    'If it is within the grid, calculate its index
                    m_Neighborhood(i * neighborhoodSize + j) = m_Grid.IndexToUnit(off)
                Else
                    ' There is no wrap-around, so edge units keep fewer real neighbours: a 2-D
                    ' corner with r = 1 has 4 valid cells out of 9.
                    m_Neighborhood(i * neighborhoodSize + j) = wrongIndex
                End If
            Next j
        Next i

        Return res
    End Function

    'Euclidean distance
    Public Function GridDistance(ByVal i As Integer, ByVal j As Integer) As Double
        Dim dist As Double
        Dim iv, jv As clsJALDATIXVector

        iv = m_Grid.UnitToIndex(i)
        jv = m_Grid.UnitToIndex(j)

        dist = clsJALDATIXUtility.L2Distance(iv, jv)

        Return dist
    End Function

    ''' <summary>
    ''' Returns IncorrectState without a grid. The generator is always seeded with 0. Without
    ''' randomize, the weights are left at zero by ReDim.
    ''' </summary>
    Public Function InitializeWeights(Optional ByVal randomize As Boolean = True) As ProjectionRC
        Dim res As ProjectionRC = ProjectionRC.Success
        Dim nCodeBookVec, nCodeBookEl As Integer

        If m_Grid Is Nothing Then Return ProjectionRC.IncorrectState

        nCodeBookVec = GridSize()
        nCodeBookEl = NumberOfInputs()

        'Create a table with the codebook vectors:
        If m_Weights IsNot Nothing Then
            m_Weights = Nothing
        End If
        ReDim m_Weights(nCodeBookVec * nCodeBookEl - 1)

        If randomize Then
            Dim rnd As New clsJALDATIXRandom(0)
            rnd.FillDblArray(m_Weights, nCodeBookVec * nCodeBookEl, 0.0, 1.0)
        End If

        Return res
    End Function

    Public Function GetTransformation(ByRef gridDimsVal As Integer, ByRef gridDepthVal As Integer) As clsJALDATIXMatrix
        Dim t As clsJALDATIXMatrix

        gridDimsVal = GridDims()
        gridDepthVal = GridDepth()
        t = New clsJALDATIXMatrix(m_Weights, GridSize(), NumberOfInputs(), False, 0)

        Return t
    End Function

    ''' <summary>
    ''' nRows and nCols are set before the null check, so a caller can pass Nothing first to learn
    ''' the size, then allocate nRows * nCols values.
    ''' </summary>
    Public Function GetTransformation(ByRef nRows As Integer, ByRef nCols As Integer, ByVal weights() As Double) As ProjectionRC
        Dim i As Integer

        nRows = GridSize()
        nCols = NumberOfInputs()

        If weights Is Nothing Then Return ProjectionRC.IncorrectState
        For i = 0 To nRows * nCols - 1
            weights(i) = m_Weights(i)
        Next i

        Return ProjectionRC.Success
    End Function

    Public Function SetTransformation(ByVal weights As clsJALDATIXMatrix, ByVal gridDims As Integer, ByVal gridDepth As Integer) As ProjectionRC
        Dim i, j As Integer

        ' The grid is rebuilt first so that GridSize matches before the weight table is allocated.
        ' weights.Rows() must equal gridDepth ^ gridDims.
        DefineGrid(gridDims, gridDepth)

        'Create as many vectors of inputs as units in the grid
        m_NumberOfInputs = weights.Cols()
        InitializeWeights(False)

        For i = 0 To weights.Rows() - 1
            For j = 0 To NumberOfInputs() - 1
                m_Weights(i * NumberOfInputs() + j) = weights(i)(j)
            Next j
        Next i

        Return ProjectionRC.Success
    End Function

    ''' <summary>
    ''' Weights are always re-randomized here, so weights from earlier training or from
    ''' SetTransformation are discarded. Samples are visited in fixed order, and a stop request is
    ''' checked before each one.
    ''' </summary>
    Public Function TrainSeq(ByVal threadController As clsDPThreadController, ByVal progressDelegate As clsDPWorkUnit.Delegate_UpdateSubProgress) As ProjectionRC
        'Sample:
        Dim ep, s, j, i As Integer 'counter: epochs, samples, inputs, neighborhood

        Dim res, uResult As ProjectionRC
        Dim CalculateInputAndTargets As Boolean = True

        ep = 0

        res = ProjectionRC.Success
        m_Scheduling = True

        res = InitializeWeights()
        If res = ProjectionRC.Success Then
            uResult = UpdateNeighborhood()
            If uResult = ProjectionRC.Success Then
                Dim unit As Integer = -1
                Dim unitIndex As Integer = 0
                Dim ngUnit As Integer = -1
                Dim sigma, lr, g As Double
                ' Must equal the row stride UpdateNeighborhood used, (2r + 1) ^ dims: radius 2 on
                ' 2 axes gives 25.
                Dim NeighborhoodSize As Integer = CInt(Math.Pow(2.0 * ShapeRadius() + 1.0, m_Grid.Dims()))
                Dim dist As Double = -1.0
                lr = LearningRate()
                g = 0.0

                For ep = 0 To TotalEpochs() - 1
                    If Not threadController.StopRequested(False) Then
                        'We update the epoch counter, the neighborhood
                        'function and the learning rate
                        m_CurrentEpoch = ep
                        lr = LearningRate()

                        For s = 0 To NumberOfSamples() - 1
                            If Not threadController.StopRequested(False) Then

                                'For each selected sample, we calculate the most similar unit (winning unit)
                                unit = WinningUnit(s)

                                'For each unit of the lattice that is close to the winning unit, we adapt the
                                'weight vectors reducing its distance to the sample selected
                                For unitIndex = 0 To NeighborhoodSize - 1
                                    ngUnit = m_Neighborhood(unit * NeighborhoodSize + unitIndex)
                                    ' g is only applied when ngUnit is inside the grid.
                                    g = Neighborhood(unit, ngUnit)
                                    'determine the distance between the sample and the winning unit
                                    If ngUnit >= 0 Then
                                        'Adapt the weights of the unit
                                        For j = 0 To NumberOfInputs - 1
                                            ' Moves the unit toward the sample: g = 1, lr = 0.01,
                                            ' sample 1 and weight 0.5 give 0.505.
                                            m_Weights(ngUnit * NumberOfInputs + j) += g * lr * (m_Samples(s * NumberOfInputs + j) - m_Weights(ngUnit * NumberOfInputs + j))
                                        Next j
                                    End If
                                Next unitIndex
                            Else
                                res = ProjectionRC.ThreadStopped
                                Exit For
                            End If

                        Next s
                        ' Reported after each completed epoch, so the last report is (TotalEpochs
                        ' - 1) / TotalEpochs, not 1.
                        progressDelegate(ep / TotalEpochs)
                    Else
                        res = ProjectionRC.ThreadStopped
                        Exit For
                    End If

                Next ep
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' samples holds nRows rows of NumberOfInputs values. Each output row holds the grid
    ''' coordinates of that sample's nearest unit, with ties going to the lowest unit index.
    ''' </summary>
    Public Function Recall(ByRef samples() As Double, Optional ByVal nRows As Integer = 1) As clsJALDATIXMatrix
        If (samples Is Nothing) OrElse (nRows <= 0) Then Return Nothing

        Dim min_dist, dist As Double
        Dim nSample As Integer
        Dim winner As Integer
        Dim unit As clsJALDATIXVector
        Dim i, j As Integer
        Dim res As clsJALDATIXMatrix

        dist = 0.0
        min_dist = Double.MaxValue

        res = New clsJALDATIXMatrix(nRows, GridDims())
        unit = New clsJALDATIXVector()

        For nSample = 0 To nRows - 1
            winner = -1
            min_dist = Double.MaxValue
            For i = 0 To GridSize() - 1
                'Calculate the distance between the sample and each codebook:
                dist = clsJALDATIXUtility.L2Distance(m_Weights, samples, NumberOfInputs(), i * NumberOfInputs(), (nSample) * NumberOfInputs())
                'Find the smallest distance and the corresponding codebook index
                If (dist < min_dist) Then
                    winner = i
                    min_dist = dist
                End If
            Next i
            'Now, we transform the unitIndex into the [x,y,..] index of the grid and assign it to the output vector
            unit.CopyFrom(m_Grid.UnitToIndex(winner), 0)
            For j = 0 To GridDims() - 1
                res(nSample)(j) = unit(j)
            Next j
        Next nSample

        Return res
    End Function

    Public Function NumberOfSamples() As Integer
        Return m_NumberOfSamples
    End Function

    Public Function NumberOfInputs() As Integer
        Return m_NumberOfInputs
    End Function

    Public Function GridDims() As Integer
        If m_Grid IsNot Nothing Then
            Return m_Grid.Dims()
        End If
        Return 0
    End Function

    Public Function GridDepth() As Integer
        If m_Grid IsNot Nothing Then
            Return m_Grid.Depth()
        End If
        Return 0
    End Function

    Public Function GridSize() As Integer
        ' Math.Pow(0, 0) is 1, so this returns 1 when no grid is defined.
        Return CInt(Math.Pow(GridDepth(), GridDims()))
    End Function

    Public Property TotalEpochs As Integer
        Set(ByVal epochs As Integer)
            m_TotalEpochs = epochs
        End Set
        Get
            Return m_TotalEpochs
        End Get
    End Property

    Public Function CurrentEpoch() As Integer
        Return m_CurrentEpoch
    End Function

    Public Property InitialNeighborhoodSigma As Double
        Set(ByVal sigma As Double)
            m_InitialNeighborhoodSigma = sigma
        End Set
        Get
            Return m_InitialNeighborhoodSigma
        End Get
    End Property

    Public Property ShapeRadius As Double
        Set(ByVal radius As Double)
            m_ShapeRadius = radius
        End Set
        Get
            Return m_ShapeRadius
        End Get
    End Property

    Public Property InitialLearningRate As Double
        Set(ByVal value As Double)
            m_InitialLearningRate = value
        End Set
        Get
            Return m_InitialLearningRate
        End Get
    End Property

    Public Function Scheduling() As Boolean
        Return m_Scheduling
    End Function

#End Region

End Class
End Namespace
