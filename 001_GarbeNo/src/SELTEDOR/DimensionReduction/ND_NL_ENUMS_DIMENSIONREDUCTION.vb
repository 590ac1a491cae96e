' Enumerations naming the options, data subsets and result codes used by feature search and data
' projection. Most repeat the names and values of JALDATIX.DimensionReduction, but they are
' separate types. A value moved between the two namespaces needs an explicit cast, and that cast
' goes by the number alone.
Namespace SELTEDOR.DimensionReduction
    Public Enum ComputationType
        Rowwise = 0
        Columnwise = 1
    End Enum
    Public Enum SearchAlgorithmType
        BackElMINation = 0
        ForwardSearch = 1
    End Enum
    Public Enum ProblemType
        Classification = 0
        Prediction = 1
    End Enum
    Public Enum DiscretizationType
        EqualInterval = 0
        STDEqualInterval = 1
        Histogram = 2
        Entropy = 3
    End Enum
    Public Enum ObjectiveType
        DetectionProbability = 0
        SymmetricUncertaintyRatio = 1
    End Enum
    Public Enum StopCriteriaType
        OneLookout = 0
        TwoLookout = 1
        InfiniteLookout = 2
    End Enum
    Public Enum ProjectionAlgorithmType
        NONE = 0
        PCA = 1
        MDS = 2
        KMean = 3
        LLE = 4
        SOM = 5
    End Enum
    ''' <summary>
    ''' Only ALGORITHM_TYPE has an explicit value, and each later key is one more than the one
    ''' before it. So SOM_GRID_DEPTH is 6 and LLE_NUM_OF_NEIGHBORS is 16, and adding or moving a key
    ''' shifts every number after it.
    ''' </summary>
    Public Enum ParameterListKey
        ALGORITHM_TYPE = 0
        NUM_OF_INPUTS
        NUM_OF_EXEMPLARS
        NUM_OF_TRANSFORMED_INPUTS
        NUM_OF_ROWS_TRANS
        NUM_OF_COLUMNS_TRANS
        'SOM
        SOM_GRID_DEPTH
        SOM_INIT_SIGMA
        SOM_INIT_LEARNING_RATE
        SOM_SHAPE_RADIUS
        SOM_TOTAL_EPOCHS
        'MDS
        MDS_SIMILARITY_TYPE
        MDS_SA_SEED
        MDS_SA_MAXITERATIONS
        MDS_SA_MOVESPERTEMP
        MDS_SA_TERMINATIONTYPE
        'LLE
        LLE_NUM_OF_NEIGHBORS

    End Enum
    Public Enum DataSetType
        Train = 0
        CV = 1
        Test = 2
        All = 3
    End Enum
    Public Enum JointEntropyType
        InputInput = 0
        InputDesired = 1
        Desired = 2
    End Enum
    Public Enum ProjectionRC
        Success = 0
        Exception = 1
        MissingParameters = 2
        BadFunctionParameters = 3
        TrainingFailedToConverge = 4
        IncorrectState = 5
        InternalError = 6
        ThreadStopped = 7
    End Enum

End Namespace
