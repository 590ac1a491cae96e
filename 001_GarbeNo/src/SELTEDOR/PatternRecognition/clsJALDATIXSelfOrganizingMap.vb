Option Strict Off
Option Explicit On

Imports GarbeNo.SELTEDOR.DimensionReduction, GarbeNo.SELTEDOR.Random

Namespace SELTEDOR.PatternRecognition

' GRIDS :  Grid is a fully connected neighborhood structure.
'          The Grid consist of units that represents the
'          winning-neighbor-and-neighborhood.
'          Each unit is represented by an index. A multi-dimensional
'          table stores physical units with corresponding indexes.
'          Grid consists of d-dimensional K^d units. For each n-dimensional
'          sample there is a unit that represents the winning sample.

Friend Class clsJALDATIXSelfOrganizingMap

    Private m_TotalEpochs As Integer
    Private m_CurrentEpoch As Integer
    Private m_Scheduling As Boolean
    Private m_InitialLearningRate As Double

    Private m_NumberOfSamples As Integer
    Private m_NumberOfInputs As Integer
    Private m_ShapeRadius As Double
    Private m_InitialNeighborhoodSigma As Double
    ''' <summary>
    ''' Unit i owns entries i * NumberOfInputs through i * NumberOfInputs + NumberOfInputs - 1.
    ''' </summary>
    Private m_Weights() As Double           'Synaptic table that contains the weights in row-major order

    'Neighborhood PDTable
    Private m_Samples() As Double           'Training set
    ''' <summary>
    ''' Row i holds W = (2r + 1)^Dims unit indexes, with -1 where the neighbor falls outside the
    ''' grid.
    ''' </summary>
    Private m_Neighborhood() As Integer     'Neighborhood
    Private m_Grid As clsJALDATIXMultiDimMatrix     'Grid that contains nodes (i.e. winners)


    'Returns the index of the neuron (in the grid) that
    ' "is closer" to the vector pointed by sampleID
    Private Function WinningUnit(ByVal sampleRow As Integer) As Integer
        Dim MS As Double
        Dim i As Integer, win As Integer
        Dim N As Integer
        Dim D As Integer
        Dim distWin As Double

        N = Me.NumberOfInputs()
        win = -1
        D = Me.GridSize()
        MS = Double.MaxValue
        distWin = MS

        'Find the closest prototype for the projected sample
        For i = 0 To D - 1
            'Minimum similarity error (MSE) defines the winner
            MS = clsJALDATIXUtility.L2Distance(Me.m_Samples, Me.m_Weights, N, sampleRow * N, i * N) 'The closest prototype has the maximum similarity with the current sampled point
            ' Strict less-than keeps the lowest index on ties; -1 is returned only when the grid
            ' has no units.
            If MS < distWin Then
                win = i
                distWin = MS
            End If
        Next
        Return win

    End Function

    Private Function Neighborhood(ByVal i As Integer, ByVal j As Integer) As Double
        Dim d As Double
        Dim eta As Double 'Neighborhood
        Dim sigma As Double
        sigma = 0.0#
        eta = 0.0#
        'returns a value between (0,1)
        'neighborhood is the current exponential positive part between
        'winning and a neuron inside the shape-radius
        d = Me.GridDistance(i, j)
        If m_Scheduling Then
            ' Sigma shrinks linearly with the epoch: an initial 0.1 at epoch 500 of 1000 gives
            ' 0.05.
            sigma = InitialNeighborhoodSigma * (1.0# - CDbl(CurrentEpoch) / CDbl(TotalEpochs))
        Else 'No-schedule
            sigma = InitialNeighborhoodSigma
        End If
        ' Gaussian of the grid distance: 1 at the winner itself, about 0.61 at distance sigma.
        eta = Math.Exp(((-d * d) / 2.0#) / (sigma * sigma))
        Return eta

    End Function


    Private Function LearningRate() As Double
        Const LRN_END As Double = 0.01
        Dim k As Double

        'Piechocki ,Nadler
        k = Me.TotalEpochs / (1 - LRN_END / Me.InitialLearningRate) - Me.TotalEpochs
        LearningRate = Me.InitialLearningRate * (1 - CurrentEpoch / (Me.TotalEpochs + k))

    End Function

    '---------------------------------------------------------------------------
    'Public Methods
    '---------------------------------------------------------------------------

    Public Sub New()
        Me.m_NumberOfSamples = 0
        Me.m_NumberOfInputs = 0
        m_TotalEpochs = 1000
        m_ShapeRadius = 0
        m_InitialNeighborhoodSigma = 0.1
        m_InitialLearningRate = 0.01
        m_CurrentEpoch = 0
    End Sub

    Public Sub New(ByVal numberOfSamples As Integer, ByVal numberOfInputs As Integer, ByRef samples() As Double)
        Me.m_NumberOfSamples = numberOfSamples
        Me.m_NumberOfInputs = numberOfInputs
        m_TotalEpochs = 1000
        m_ShapeRadius = 0
        m_InitialNeighborhoodSigma = 0.1
        m_InitialLearningRate = 0.01
        m_CurrentEpoch = 0
        ReDim m_Samples(numberOfSamples * numberOfInputs - 1)
        ' Samples are row-major; sample s starts at s * numberOfInputs, as WinningUnit expects.
        clsJALDATIXUtility.CopyVector(m_Samples, samples, numberOfSamples * numberOfInputs, 0, 0)
    End Sub

    Public Sub Dispose()

        If Not Me.m_Grid Is Nothing Then
            Me.m_Grid.Dispose()
        End If

        If Not Me.m_Weights Is Nothing Then
            Me.m_Weights = Nothing
        End If

        If Not Me.m_Samples Is Nothing Then
            Me.m_Samples = Nothing
        End If

        If Not Me.m_Neighborhood Is Nothing Then
            Me.m_Neighborhood = Nothing
        End If

    End Sub

    Public Sub DefineGrid(ByVal nDim As Integer, ByVal depth As Integer)
        If Not m_Grid Is Nothing Then
            m_Grid.Dispose()
        End If

        ' A new grid does not resize the weights or the neighborhood table; InitializeWeights and
        ' UpdateNeighborhood must run again afterwards.
        m_Grid = New clsJALDATIXMultiDimMatrix(nDim, depth, 0.0#)

    End Sub

    ''' <summary>
    ''' Requires a grid from DefineGrid.
    ''' </summary>
    Public Function UpdateNeighborhood(Optional ByVal r As Integer = -1) As ProjectionRC

        UpdateNeighborhood = ProjectionRC.Success

        Dim i As Integer, j As Integer, k As Integer
        Dim unit As clsJALDATIXVector
        Dim indexNeigh As clsJALDATIXVector
        Dim nRows As Integer, D As Integer, W As Integer
        Dim neighborhoodMx As clsJALDATIXMultiDimMatrix

        i = 0
        j = 0
        k = 0
        nRows = m_Grid.Length()
        W = -1
        D = m_Grid.Dims()
        Dim depth As Integer
        depth = m_Grid.Depth()

        If r < 0 Then
            ' ShapeRadius is a Double and is converted to Integer here, so it is rounded.
            r = ShapeRadius
        End If

        ' An offset cube of side 2r + 1: r = 1 in 2 dimensions gives W = 9 offsets per unit, the
        ' unit itself included.
        neighborhoodMx = New clsJALDATIXMultiDimMatrix(D, 2 * r + 1, 0.0#)
        W = neighborhoodMx.Length

        ' Each unit of the grid can be represent as 'n' dimensional vector
        ' Each neighbor of the unit can be represent as 'n' dimensional vector of indexes
        If Not m_Neighborhood Is Nothing Then
            m_Neighborhood = Nothing
        End If

        'Table of neigIndexes
        ReDim m_Neighborhood(nRows * W - 1)

        unit = New clsJALDATIXVector(D)
        indexNeigh = New clsJALDATIXVector(D)

        'Find the neighborhood around the unit i
        For i = 0 To nRows - 1

            unit.CopyFrom(m_Grid.UnitToIndex(i), 0)

            For j = 0 To W - 1

                indexNeigh.CopyFrom(neighborhoodMx.UnitToIndex(j), 0)
                ' Subtracting r maps cube indexes 0..2r to offsets -r..r around the unit.
                indexNeigh = unit + (indexNeigh - r)
                For k = 0 To D - 1
                    ' One coordinate outside 0..depth - 1 marks the whole entry -1 and stops
                    ' checking the rest.
                    If indexNeigh(k) < 0.0# OrElse indexNeigh(k) >= depth Then
                        m_Neighborhood(i * W + j) = -1
                        Exit For
                    Else
                        m_Neighborhood(i * W + j) = m_Grid.IndexToUnit(indexNeigh)
                    End If
                Next

            Next
        Next
    End Function

    ' Returns the euclidean distance between two units in the grid
    Public Function GridDistance(ByVal i As Integer, ByVal j As Integer) As Double
        Dim unitI As clsJALDATIXVector
        Dim unitJ As clsJALDATIXVector

        unitI = m_Grid.UnitToIndex(i)
        unitJ = m_Grid.UnitToIndex(j)
        GridDistance = clsJALDATIXUtility.L2Distance(unitI, unitJ)

    End Function

    ' Initialize the weights of a grid with random values between (0,1)
    '
    Public Function InitializeWeights(Optional ByVal randomize As Boolean = True) As ProjectionRC


        InitializeWeights = ProjectionRC.Success
        ' GridSize depends on the grid, so DefineGrid must come first.
        If Me.m_Grid Is Nothing Then
            Return ProjectionRC.IncorrectState
        End If

        Dim nRows, nCols As Integer
        Dim rnd As clsJALDATIXRandom

        nRows = Me.GridSize()
        nCols = Me.NumberOfInputs()

        'Remove obsolete links
        If Me.m_Weights Is Nothing Then
        Else
            Me.m_Weights = Nothing
        End If

        'Create the synaptic table
        ReDim m_Weights(nRows * nCols - 1)

        ' Without randomize the new array keeps its default zeros; SetTransformation overwrites
        ' them.
        If randomize Then

            rnd = New clsJALDATIXRandom(0)
            rnd.FillDblArray(m_Weights, nRows * nCols, 0.0#, 1.0#)

        End If

    End Function

    ' Defines the projection step that maps the input data to a
    ' d-dimensional lattice
    Public Function GetTransformation(ByRef gridDimsVal As Integer, ByRef gridDepthVal As Integer) As clsJALDATIXMatrix
        gridDimsVal = Me.GridDims
        gridDepthVal = Me.GridDepth
        Return New clsJALDATIXMatrix(Me.m_Weights, Me.GridSize, Me.NumberOfInputs, False, 0)
    End Function

    Public Function GetTransformation(ByRef nRows As Integer, ByRef nCols As Integer,
                                        ByVal weights() As Double) As ProjectionRC
        Dim i As Integer

        ' nRows and nCols are set even when IncorrectState is returned; the caller's array must
        ' hold at least nRows * nCols values.
        nRows = Me.GridSize
        nCols = Me.NumberOfInputs
        If weights Is Nothing Then
            GetTransformation = ProjectionRC.IncorrectState
            Exit Function
        End If

        For i = 0 To nRows * nCols - 1
            weights(i) = Me.m_Weights(i)
        Next
        Return ProjectionRC.Success
    End Function


    ' Defines the projection step that maps the input data to a
    ' d-dimensional lattice
    Public Function SetTransformation(ByVal weights As clsJALDATIXMatrix, ByVal gridDims As Integer,
                                        ByVal gridDepth As Integer) As ProjectionRC

        Dim i, j As Integer
        Me.DefineGrid(gridDims, gridDepth)
        ' NumberOfInputs must be set before InitializeWeights so the table gets GridSize * Cols
        ' entries.
        Me.m_NumberOfInputs = weights.Cols()
        Me.InitializeWeights(False)
        ' weights is expected to have one row per unit in unit order, matching the layout of
        ' m_Weights.
        For i = 0 To weights.Rows() - 1
            For j = 0 To Me.NumberOfInputs - 1
                Me.m_Weights(i * Me.NumberOfInputs + j) = weights(i)(j)
            Next
        Next

        Return ProjectionRC.Success
    End Function

    ' For a given sample of input, feeds the sample equations to the map and returns
    ' a vector that points to the closest prototype (i.e. grid).
    '
    Public Function Recall(ByRef samples() As Double, Optional ByVal nRows As Integer = 1) As clsJALDATIXMatrix

        ' Samples are row-major with NumberOfInputs values each; row k of the result holds the
        ' grid coordinates of the winning unit for sample k.
        If samples Is Nothing OrElse nRows <= 0 Then
            Return Nothing
        End If

        Dim k As Integer
        Dim i As Integer
        Dim j As Integer
        Dim MS As Double
        Dim MSMin As Double
        Dim pos As clsJALDATIXVector
        Dim win As Integer
        Dim result_ As clsJALDATIXMatrix
        MS = 0.0#
        MSMin = Double.MaxValue

        result_ = New clsJALDATIXMatrix(nRows, Me.GridDims)
        pos = New clsJALDATIXVector

        For k = 0 To nRows - 1
            'Find the closest prototype for the projected sample
            win = -1
            ' Reset for each sample so every search starts fresh.
            MSMin = Double.MaxValue
            For i = 0 To Me.GridSize() - 1
                'Minimum similarity error (MSE) defines the winner
                MS = clsJALDATIXUtility.L2Distance(Me.m_Weights, samples, Me.NumberOfInputs, i * Me.NumberOfInputs, k * Me.NumberOfInputs) 'The closest prototype has the maximum similarity with the current sampled point
                If MS < MSMin Then
                    win = i
                    MSMin = MS
                End If
            Next

            pos.CopyFrom(m_Grid.UnitToIndex(win), 0)
            For j = 0 To Me.GridDims - 1
                result_(k)(j) = pos(j)
            Next

        Next

        Return result_

    End Function

    Public Function NumberOfSamples() As Integer
        Return Me.m_NumberOfSamples
    End Function

    Public Function NumberOfInputs() As Integer
        Return Me.m_NumberOfInputs
    End Function

    Public Function GridDims() As Integer
        If Not Me.m_Grid Is Nothing Then
            Return Me.m_Grid.Dims
        Else
            Return 0
        End If
    End Function


    Public Function GridDepth() As Integer
        If Not Me.m_Grid Is Nothing Then
            Return Me.m_Grid.Depth
        Else
            Return 0
        End If
    End Function

    Public Function GridSize() As Integer
        ' Depth^Dims units, for example depth 10 in 2 dimensions gives 100. Without a grid both
        ' are 0 and Math.Pow(0, 0) is 1, so GridSize is 1, not 0.
        GridSize = Math.Pow(Me.GridDepth, Me.GridDims)
    End Function

    ' The number of the training epochs in the Self-Organizing Map.
    ' The epochs should be greater than the number of grids.
    ' Each epoch consists of the neighborhood function and the training
    ' process of the training set.
    Public Property TotalEpochs() As Integer
        Get
            Return m_TotalEpochs
        End Get

        Set(ByVal value As Integer)
            m_TotalEpochs = value
        End Set
    End Property

    ' Returns the current epoch of the running map
    Public Function CurrentEpoch() As Integer
        Return Me.m_CurrentEpoch
    End Function

    ' Initial Sigma parameter of the neighborhood function
    Public Property InitialNeighborhoodSigma() As Double
        Get
            Return m_InitialNeighborhoodSigma
        End Get

        Set(ByVal value As Double)
            m_InitialNeighborhoodSigma = value
        End Set
    End Property

    Public Property ShapeRadius() As Double

        Get
            Return m_ShapeRadius
        End Get

        Set(ByVal value As Double)
            m_ShapeRadius = value
        End Set

    End Property

    ' Initial value of the learning rate parameter of the training function
    Public Property InitialLearningRate() As Double
        Get
            Return m_InitialLearningRate
        End Get

        Set(ByVal value As Double)
            m_InitialLearningRate = value
        End Set
    End Property

    ' Returns a value of True if the current epoch decreases the training parameters.
    '
    Public Function Scheduling() As Boolean
        Return m_Scheduling
    End Function


End Class


End Namespace
