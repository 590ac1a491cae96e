Namespace SELTEDOR.DimensionReduction

    ''' <summary>
    ''' Enums in this file without explicit values are numbered from 0 in declaration order.
    ''' Inserting or reordering a member shifts every later value that is stored or passed as a
    ''' number.
    ''' </summary>
    Public Enum ProjectionAlgorithmType
        NONE
        PCA
        MDS
        KMean
        LLE
        SOM
    End Enum

    Public Enum ComputationType
        Rowwise
        Columnwise
    End Enum

    ''' <summary>
    ''' Success is 0, the default of an unassigned ProjectionRC, so a result never set reads as
    ''' Success.
    ''' </summary>
    Public Enum ProjectionRC
        Success

        ' The transform failed due to a runtime (unhandled) exception.
        Exception

        ' The transform failed because parameters were expected but not found.
        MissingParameters

        ' The transform failed because parameters were found but had an incorrect value.
        BadFunctionParameters

        TrainingFailedToConverge
        IncorrectState ' executing some command that shoudlnt be executed in the current state.
        InternalError
        ThreadStopped
    End Enum

#Region "ITransform"

    ''' <summary>
    ''' Keys are numbered by position across all algorithm groups. A key added inside a group
    ''' renumbers every key after it.
    ''' </summary>
    Public Enum ParameterListKey
        ALGORITHM_TYPE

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

        ' MDS
        MDS_SIMILARITY_TYPE
        MDS_SA_SEED
        MDS_SA_MAXITERATIONS
        MDS_SA_MOVESPERTEMP
        MDS_SA_TERMINATIONTYPE

        'LLE
        LLE_NUM_OF_NEIGHBORS
    End Enum

#End Region

End Namespace

#Region "IPatternRecognition"

Namespace SELTEDOR.PatternRecognition

    Public Enum SimilarityMeasures
        CORRELATION
        L2DISTANCE
        L1DISTANCE
    End Enum

End Namespace

#End Region

#Region "IFeatureSelection"

Namespace SELTEDOR.DimensionReduction

    Public Enum ProblemType
        Classification
        Prediction
    End Enum

    Public Enum SearchAlgorithmType
        BackElMINation
        ForwardSearch
    End Enum

    Public Enum StopCriteriaType
        OneLookout
        TwoLookout
        InfiniteLookout
    End Enum

    Public Enum JointEntropyType
        InputInput
        InputDesired
        Desired
    End Enum

End Namespace

#End Region

Namespace SELTEDOR
    Public Enum OptimizationType
        MAX
        MIN
    End Enum

    Public Enum Sortby
        ASC
        DESC
    End Enum

    Public Enum VectorDirection
        ROWWISE
        COLUMNWISE
    End Enum

End Namespace

#Region "Admin Related Enumerations"

Namespace SELTEDOR.NOptimization

    ''' <summary>
    ''' Termination type methodology for OptiGen.
    ''' </summary>
    Public Enum TerminationType
        NONE
        MINTEMP
        STRICTDOWNHILL
        MINTEMP_AND_STRICTDOWNHILL
    End Enum

    ''' <summary>
    ''' Termination reason returned by OptiGen
    ''' </summary>
    Public Enum TerminationReason
        ''' <summary>
        ''' UNSET is -1 so it cannot be confused with SUCCESS. An uninitialised TerminationReason is
        ''' 0, which reads as SUCCESS, so it must be set to UNSET explicitly.
        ''' </summary>
        UNSET = -1
        SUCCESS = 0
        REACH_MAX_ITERS = 1
        INFEASIBILITY = 2
        DIVERGE = 3
        UNKNOWN = 4
    End Enum

    ''' <summary>
    ''' The same type name exists in SELTEDOR.DimensionReduction. Importing both namespaces makes
    ''' the bare name ambiguous.
    ''' </summary>
    Public Enum ObjectiveType
        Minimize
        Maximize
    End Enum


    Public Enum DeviationType
        UNIFORM = 0
        GAUSSIAN = 1
        CAUCHY = 2
    End Enum

    ''' <summary>
    ''' Datatypes of optigen
    ''' </summary>
    Public Enum Datatype
        ''' <summary>
        ''' Brackets let the keywords Double, Integer and Boolean serve as member names. Qualified
        ''' references such as Datatype.DOUBLE need no brackets.
        ''' </summary>
        [DOUBLE]
        [INTEGER]
        [BOOLEAN]
    End Enum

End Namespace

#End Region

Namespace SELTEDOR.DimensionReduction
    ''' <summary>
    ''' This is a separate type from JALDATIX.DimensionReduction.DataSetType. Converting between the
    ''' two only works by number while the member order stays the same.
    ''' </summary>
    Public Enum DataSetType
        Train
        CV
        Test
        All
    End Enum

    Public Enum DiscretizationType
        EqualInterval
        STDEqualInterval
        Histogram
        Entropy
    End Enum

    Public Enum ObjectiveType
        DetectionProbability
        SymmetricUncertaintyRatio
    End Enum
End Namespace
