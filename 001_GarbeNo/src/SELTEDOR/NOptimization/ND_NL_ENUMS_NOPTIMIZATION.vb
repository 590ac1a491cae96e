' Enums for an optimizer's deviation distribution, objective direction, termination rules,
' variable data types and outcome.
Namespace SELTEDOR.NOptimization
    Public Enum DeviationType
        UNIFORM = 0
        GAUSSIAN = 1
        CAUCHY = 2
    End Enum

    ''' <summary>
    ''' Minimize is 0 here, the reverse of SELTEDOR.OptimizationType, where MAX is 0.
    ''' </summary>
    Public Enum ObjectiveType
        Minimize = 0
        Maximize = 1

    End Enum

    Public Enum TerminationType
        NONE = 0
        MINTEMP = 1
        STRICTDOWNHILL = 2
        ''' <summary>
        ''' Value 3 is 1 plus 2, but the enum has no Flags attribute, so it is simply a fourth
        ''' choice.
        ''' </summary>
        MINTEMP_AND_STRICTDOWNHILL = 3
    End Enum

    Public Enum Datatype
        [DOUBLE] = 0
        [INTEGER] = 1
        [BOOLEAN] = 2
    End Enum


    Public Enum TerminationReason
        ''' <summary>
        ''' An uninitialized field of this type holds 0, which is SUCCESS, so UNSET must be assigned
        ''' explicitly.
        ''' </summary>
        UNSET = -1
        SUCCESS = 0
        REACH_MAX_ITERS = 1
        INFEASIBILITY = 2
        DIVERGE = 3
        UNKNOWN = 4
    End Enum

End Namespace
