Namespace JALDATIX.DimensionReduction
    ''' <summary>
    ''' These enums have the same members and values as the like-named enums in
    ''' SELTEDOR.DimensionReduction. Changing one set does not change the other.
    ''' </summary>
    Public Enum SearchAlgorithmType
        BackElimination = 0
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
        ''' <summary>
        ''' NONE is 0, so an unset field of this type reads as NONE.
        ''' </summary>
        NONE = 0
        PCA = 1
        MDS = 2
        KMean = 3
        LLE = 4
        SOM = 5
    End Enum
    Public Enum DataSetType
        Train = 0
        CV = 1
        Test = 2
        All = 3
    End Enum
End Namespace
