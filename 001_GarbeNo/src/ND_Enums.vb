''' <summary>
''' Two enums choosing which output and which input column groups to include, numbered from zero in
''' listed order.
''' </summary>
Public Enum OutputColumnGroupType
    FinalOutputsOnly = 0
    ModelOutputsAndFinalOutputs = 1
    AllCalculatedValues = 2
    AdjustedInputsAndCalculatedValues = 3
    AllInputAndOutputValues = 4
End Enum
Public Enum InputColumnGroupType
    RequiredInputsOnly = 0
    ProjectInputsOnly = 1
    OriginalFileColumns = 2
End Enum
