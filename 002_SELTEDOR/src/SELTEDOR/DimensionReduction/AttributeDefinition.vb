' Holds the settings for one attribute: lag and interval counts, an analog flag, a discretization
' type and a vAToDBounds vector, which the constructor creates.
Namespace SELTEDOR.DimensionReduction
    Public Class AttributeDefinition

        Public numberOfLags As Integer
        Public numberOfIntervals As Integer
        Public isAnalog As Boolean
        Public discretizationType As DiscretizationType
        Public vAToDBounds As clsJALDATIXVector

        Public Sub New()
            vAToDBounds = New clsJALDATIXVector
        End Sub

    End Class

End Namespace
