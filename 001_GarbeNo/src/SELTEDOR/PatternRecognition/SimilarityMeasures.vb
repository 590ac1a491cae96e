' An enum choosing correlation, L2 distance or L1 distance as the similarity measure.
Namespace SELTEDOR.PatternRecognition
  
    Public Enum SimilarityMeasures
            CORRELATION = 0
            L2DISTANCE = 1
            L1DISTANCE = 2
    End Enum
End Namespace
