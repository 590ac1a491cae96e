' Defines the usage categories a production column can have and turns their names back into
' values. The string table is indexed by enum value, so its order must match the enum:
' StoreDefinitionToXML writes ColumnUsageEnumString(m_Usage), and LoadDefinitionFromXML reads it
' back through ConvertUsageNameToUsageType.
Partial Friend Class clsDPProductionColumn

#Region " Enumerations"

    Public Enum ColumnUsageEnum
        Unset = 0
        SourceColumn_Ignored = 1
        SourceColumn_Unused = 2
        SourceColumn_Required = 3
        CleanedInput = 4
        CalculatedValue = 5
        IntermediateModelOutput = 6
        Output = 7
        NumberOfUsages
    End Enum

    Public Shared ColumnUsageEnumString() As String = {"Unset", _
                                                       "SourceColumn_Ignored", _
                                                       "SourceColumn_Unused", _
                                                       "SourceColumn_Required", _
                                                       "CleanedInput", _
                                                       "CalculatedValue", _
                                                       "IntermediateModelOutput", _
                                                       "Output"}

#End Region

#Region " XML Methods"

    Public Shared Function ConvertUsageNameToUsageType(ByVal usageName As String) As ColumnUsageEnum

        ConvertUsageNameToUsageType = ColumnUsageEnum.Unset
        Dim usageType As ColumnUsageEnum = ColumnUsageEnum.Unset
        ' A case-insensitive scan from Unset to Output; an unknown or empty name falls back to
        ' Unset.
        Do
            If usageName.ToLower = ColumnUsageEnumString(usageType).ToLower Then
                ConvertUsageNameToUsageType = usageType
                Exit Do
            End If
            usageType += 1
        Loop While usageType <= ColumnUsageEnum.Output

    End Function

#End Region

End Class
