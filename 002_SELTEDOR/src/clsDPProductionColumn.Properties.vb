' Exposes the column's stored fields through read-only properties and Set functions, and derives
' checks from them that decide what kind of column it is (model, input projection, partial model
' combiner) and whether it falls in a given input or output group. The Set functions call
' HandleChange only when the value really changes, so assigning the current value writes nothing.
' Value and its setters act only on the in-memory row value. Inputs and weights are loaded on
' demand through the Storage_Load functions, and a failed load shows up as -1 or an empty string
' rather than an exception.
Partial Friend Class clsDPProductionColumn

#Region " Properties"

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.ProductionColumn
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property


    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' Only includeTypeForEmail changes the result, by adding the "Production Column: " prefix to
    ''' ReportString.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                                          Optional ByVal includeTypeForEmail As Boolean = False, _
                                                                          Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim messageSource As String = ReportString
            If includeTypeForEmail Then
                messageSource = "Production Column: " & messageSource
            End If

            Return messageSource
        End Get
    End Property


    Public Overrides ReadOnly Property ReportString() As String
        Get
            ' An unnamed column falls back to its ID, for example "Production Column #42".
            If Not Me.m_Name = "" Then
                Return Me.m_Name
            Else
                Return "Production Column #" & Me.m_ID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Decides whether a database column of the given type can hold this column's values. Equal
    ''' value types always pass. A String column accepts any type, and a Date column accepts only
    ''' dates. Boolean and Double columns reject date and string types, an Integer column also
    ''' rejects doubles, and any other value type passes only on an exact match. For example, an
    ''' Integer column with a Double database type fails, while a Double column with an Integer type
    ''' passes.
    ''' </summary>
    Public ReadOnly Property CanBeUsedForProductionColumnDataType(ByVal dataType As clsDPDatabaseAccess.ColumnDataTypeEnum) As Boolean
        Get
            Dim success As Boolean = True

            Dim columnValueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ConvertDatabaseDataTypeToValueType(dataType)

            If Not columnValueType = Me.m_ValueType Then
                Select Case Me.m_ValueType
                    Case clsDPProjectColumn.ValueTypeEnum.BooleanValues
                        If (columnValueType = clsDPProjectColumn.ValueTypeEnum.DateValues) _
                                OrElse (columnValueType = clsDPProjectColumn.ValueTypeEnum.StringValues) Then
                            success = False
                        End If
                    Case clsDPProjectColumn.ValueTypeEnum.DateValues
                        If (Not columnValueType = clsDPProjectColumn.ValueTypeEnum.DateValues) Then
                            success = False
                        End If
                    Case clsDPProjectColumn.ValueTypeEnum.DoubleValues
                        If (columnValueType = clsDPProjectColumn.ValueTypeEnum.DateValues) _
                                OrElse (columnValueType = clsDPProjectColumn.ValueTypeEnum.StringValues) Then
                            success = False
                        End If
                    Case clsDPProjectColumn.ValueTypeEnum.IntegerValues
                        If (columnValueType = clsDPProjectColumn.ValueTypeEnum.DateValues) _
                                OrElse (columnValueType = clsDPProjectColumn.ValueTypeEnum.StringValues) _
                                OrElse (columnValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues) Then
                            success = False
                        End If
                    Case clsDPProjectColumn.ValueTypeEnum.StringValues
                        ' All data types work with string
                        success = True
                    Case Else
                        success = False
                End Select
            End If

            Return success
        End Get
    End Property

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return Me.m_ColumnIndex
        End Get
    End Property

    Public ReadOnly Property CSWBreadboardFileName() As String
        Get
            ' The breadboard file name is the lower-cased DLL file name with ".dll" replaced, so
            ' "Net.DLL" becomes "net.nsb".
            Return CSWDLLFileName().ToLower.Replace(".dll", ".nsb")
        End Get
    End Property

    ''' <summary>
    ''' filePassword is cleared first, so a name without "|" returns an empty password. Otherwise
    ''' the text after the first "|" is decrypted with the same key used by Encrypt in the task
    ''' constructor. A "|" at position 0 gives an empty file name here, while
    ''' RequiredSupportFilePath returns the whole string in that case.
    ''' </summary>
    Public Function CSWDLLFileName(Optional ByRef filePassword As String = "") As String

        Dim position As Integer

        filePassword = ""

        position = Me.m_DLLName.IndexOf("|")
        If position > -1 Then
            CSWDLLFileName = Me.m_DLLName.Substring(0, position)
            filePassword = Decrypt(Me.m_DLLName.Substring(position + 1), "PASSWORD")
        Else
            CSWDLLFileName = Me.m_DLLName
        End If

    End Function

    ''' <summary>
    ''' Splits the stored value at the first "|". For "Red|R", True gives "Red" and False gives "R".
    ''' With no "|" or a leading "|", True returns the whole string and False returns "".
    ''' </summary>
    Public ReadOnly Property EncodedValue(Optional ByVal returnTrueValue As Boolean = True) As String
        Get
            Dim position As Integer

            EncodedValue = Me.m_EncodedValue
            position = Me.m_EncodedValue.IndexOf("|")
            If returnTrueValue Then
                If position > 0 Then
                    EncodedValue = Me.m_EncodedValue.Substring(0, position)
                Else
                    EncodedValue = Me.m_EncodedValue
                End If
            Else
                If position > 0 Then
                    EncodedValue = Me.m_EncodedValue.Substring(position + 1)
                Else
                    EncodedValue = ""
                End If
            End If

        End Get
    End Property

    Public Property ExperimentColumnID() As Integer
        Get
            Return Me.m_ExperimentColumnID
        End Get
        Set(ByVal value As Integer)
            Me.m_ExperimentColumnID = value
        End Set
    End Property

    ''' <summary>
    ''' Each input group admits more usages than the one before. Required sources always count;
    ''' Unused sources count in every group except RequiredInputsOnly; Ignored sources count only in
    ''' OriginalFileColumns. A column with Unset usage counts only when it has no inputs, so a
    ''' failed input load (-1) makes it a non-input.
    ''' </summary>
    Public ReadOnly Property IsInputColumn(Optional ByVal inputGroup As clsDPProductionDefinition.InputColumnGroupEnum = clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly) As Boolean
        Get
            Select Case Me.m_Usage
                Case clsDPProductionColumn.ColumnUsageEnum.Unset
                    Return (Me.NumberOfInputs() = 0)
                Case clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Required
                    Return True
                Case clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Unused
                    Return (Not (inputGroup = clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly))
                Case clsDPProductionColumn.ColumnUsageEnum.SourceColumn_Ignored
                    Return (inputGroup = clsDPProductionDefinition.InputColumnGroupEnum.OriginalFileColumns)
                Case Else
                    Return False
            End Select
        End Get
    End Property

    Public ReadOnly Property IsInputProjection() As Boolean
        Get

            ' Exactly five internal function IDs, all under Function_Internal, make a column a
            ' projection; such a column needs weights and is run by
            ' RunProductionRow_InputProjection.
            Return (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal) _
                    AndAlso ((Me.m_InternalID = clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_MDS) _
                            OrElse (Me.m_InternalID = clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_SOM) _
                            OrElse (Me.m_InternalID = clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_KMean) _
                            OrElse (Me.m_InternalID = clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_LLE) _
                            OrElse (Me.m_InternalID = clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_PCA))

        End Get
    End Property

    Public ReadOnly Property IsModel() As Boolean
        Get
            Return (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL) _
                    OrElse (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL)
        End Get
    End Property

    ''' <summary>
    ''' Relies on the order of the output group values, where each larger group includes the smaller
    ''' ones. For a column with Unset usage, position decides: with 10 columns and 2 outputs, only
    ''' columns 9 and 10 qualify. Source columns qualify only in the AllInputAndOutputValues group,
    ''' and only when IsInputColumn accepts them for inputGroup.
    ''' </summary>
    Public ReadOnly Property IsOutputColumn(Optional ByVal outputGroup As clsDPProductionDefinition.OutputColumnGroupEnum = clsDPProductionDefinition.OutputColumnGroupEnum.FinalOutputsOnly, _
                                            Optional ByVal inputGroup As clsDPProductionDefinition.InputColumnGroupEnum = clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly, _
                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Get

            Select Case Me.m_Usage
                Case clsDPProductionColumn.ColumnUsageEnum.Unset
                    If Not Me.m_ProductionDefinition Is Nothing Then
                        Return (Me.m_ColumnIndex > (Me.m_ProductionDefinition.Columns(connection).Count - Me.m_ProductionDefinition.NumberOfOutputs(outputGroup, inputGroup, connection)))
                    Else
                        Return False
                    End If
                Case clsDPProductionColumn.ColumnUsageEnum.Output
                    Return True
                Case clsDPProductionColumn.ColumnUsageEnum.IntermediateModelOutput
                    Return (outputGroup > clsDPProductionDefinition.OutputColumnGroupEnum.FinalOutputsOnly)
                Case clsDPProductionColumn.ColumnUsageEnum.CalculatedValue
                    Return (outputGroup >= clsDPProductionDefinition.OutputColumnGroupEnum.AllCalculatedValues)
                Case clsDPProductionColumn.ColumnUsageEnum.CleanedInput
                    Return (outputGroup >= clsDPProductionDefinition.OutputColumnGroupEnum.AdjustedInputsAndCalculatedValues)
                Case Else
                    Return (((outputGroup = clsDPProductionDefinition.OutputColumnGroupEnum.AllInputAndOutputValues)) AndAlso (Me.IsInputColumn(inputGroup)))
            End Select

        End Get
    End Property

    Public ReadOnly Property IsPartialModelCombiner() As Boolean
        Get

            Return (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support) _
                    AndAlso (Me.m_InternalID = clsDPProcessingDefinition.InternalProductionProcessingEnum.PartialModelCombiner)

        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me.m_Name
        End Get
    End Property

    ''' <summary>
    ''' The value is assigned before HandleChange runs, so it stays set in memory even when saving
    ''' fails.
    ''' </summary>
    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If Not Me.m_Name = value Then
            Me.m_Name = value
            success = Me.HandleChange(connection)
        End If

        Return success

    End Function

    ''' <summary>
    ''' Each read goes through Storage_LoadInputs, and -1 means the load failed rather than that the
    ''' column has no inputs.
    ''' </summary>
    Public ReadOnly Property NumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Me.Storage_LoadInputs(connection) Then
                Return Me.m_Inputs.Count
            Else
                Return -1
            End If
        End Get
    End Property

    Public ReadOnly Property NumberOfOutputs() As Integer
        Get
            Return Me.m_NumberOfOutputs
        End Get
    End Property

    Public ReadOnly Property ProcessingType() As clsDPProcessingDefinition.ProcessingTypeEnum
        Get
            Return Me.m_ProcessingType
        End Get
    End Property

    Public Function SetProcessingType(ByVal value As clsDPProcessingDefinition.ProcessingTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Not Me.m_ProcessingType = value Then
            Me.m_ProcessingType = value
            success = Me.HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property ProjectColumnID() As Integer
        Get
            Return Me.m_ProjectColumnID
        End Get
    End Property

    Public ReadOnly Property OutputNumber() As Integer
        Get
            Return Me.m_OutputNumber
        End Get
    End Property

    Public ReadOnly Property TaskID() As Integer
        Get
            Return Me.m_TaskID
        End Get
    End Property

    Public ReadOnly Property Usage() As ColumnUsageEnum
        Get
            Return Me.m_Usage
        End Get
    End Property

    Public Function SetUsage(ByVal value As ColumnUsageEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Not Me.m_Usage = value Then
            Me.m_Usage = value
            success = Me.HandleChange(connection)
        End If

        Return success
    End Function

    Public ReadOnly Property Value As Object
        Get
            Return Me.m_Value
        End Get
    End Property


    ''' <summary>
    ''' Returns true if no value is set.
    ''' </summary>
    Public ReadOnly Property ValueIsNull As Boolean
        Get
            ValueIsNull = (Me.m_Value Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Always returns True; the value is never written to the database.
    ''' </summary>
    Public Function SetValue(ByVal newValue As Object) As Boolean
        Dim success As Boolean = True

        Me.m_Value = newValue

        Return success
    End Function

    Public Function SetValueToNull() As Boolean
        Dim success As Boolean = True

        Me.m_Value = Nothing

        Return success
    End Function


    Public ReadOnly Property ValueType() As clsDPProjectColumn.ValueTypeEnum
        Get
            Return Me.m_ValueType
        End Get
    End Property

    ''' <summary>
    ''' A failed load also returns "", so it cannot be told apart from an empty weight string.
    ''' </summary>
    Public ReadOnly Property WeightString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Me.Storage_LoadWeights(connection) Then
                Return Me.m_ColumnWeights.WeightString
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The weights object has to load before it can accept the new string, and a failed load
    ''' reports False without writing anything.
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If Me.Storage_LoadWeights(connection) Then
            success = Me.m_ColumnWeights.SetWeightString(value, connection)
        Else
            success = False
        End If

        Return success

    End Function

#End Region

End Class
