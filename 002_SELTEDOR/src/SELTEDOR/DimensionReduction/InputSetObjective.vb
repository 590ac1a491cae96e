' Pairs a set of inputs, held as a vector, with its objective value.
Namespace SELTEDOR.DimensionReduction
    Public Class InputSetObjective

        Public inputSet As clsJALDATIXVector
        Public objectiveValue As Double

        Public Sub New()
            inputSet = New clsJALDATIXVector
        End Sub

    End Class
End Namespace
