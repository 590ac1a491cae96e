Namespace JALDATIX.DimensionReduction

    ''' <summary>
    ''' These are separate types from the same-named SELTEDOR.DimensionReduction enums. Conversion
    ''' by number relies on equal order. BackElimination is cased differently there.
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

    Public Enum ProblemType
        Classification
        Prediction
    End Enum

    Public Enum ProjectionAlgorithmType
        NONE
        PCA
        MDS
        KMean
        LLE
        SOM
    End Enum

    Public Enum SearchAlgorithmType
        BackElimination
        ForwardSearch
    End Enum

    Public Enum StopCriteriaType
        OneLookout
        TwoLookout
        InfiniteLookout
    End Enum

End Namespace
