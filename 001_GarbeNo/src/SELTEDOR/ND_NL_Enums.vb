' Small enums for sort order, optimization direction and row or column orientation.
Namespace SELTEDOR
Public Enum Sortby
        ASC = 0
        DESC = 1
End Enum
Public Enum OptimizationType
        MAX = 0
        MIN = 1
End Enum
Public Enum VectorDirection
        ROWWISE = 0
        COLUMNWISE = 1
End Enum
End Namespace
