' Runs a production column: it adds inputs and parameters, prepares the processing engine,
' computes one data row, and reads and writes the column's XML definition. Inputs are kept as
' column indexes into the owning production definition, and at run time each input value is read
' from that definition's current row. The column's own output goes into Value, and its other
' outputs go into the neighbouring columns of the definition. RunProduction_Initialize has to
' succeed before RunProductionRow, because it loads the inputs and parameters and builds the
' network or projection object that the row methods use. Only the column holding output number 1
' does the work; its sibling columns receive their values from it.
Imports System.Reflection
Imports System.Xml

Partial Friend Class clsDPProductionColumn

#Region " Tasks"


    ''' <summary>
    ''' Fails when the input list has not been created, so the caller must create it first. Each new
    ''' input gets this column's ID and its zero-based position, which is the current count, so
    ''' inputs are numbered in the order they are added. An invalid input is not added.
    ''' </summary>
    Protected Function AddInput(ByVal inputColumnIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim newInput As clsDPProductionColumnInput

        If Not Me.m_Inputs Is Nothing Then
            newInput = New clsDPProductionColumnInput(Me.m_ID, Me.m_Inputs.Count, inputColumnIndex, connection)
            If newInput.IsValid Then
                Me.m_Inputs.Add(newInput)
            Else
                success = False
            End If
        Else
            success = False
        End If
        Me.GenerateFailMessage(success, MethodBase.GetCurrentMethod)

        Return success

    End Function

    ''' <summary>
    ''' Like AddInput, this needs the parameter list to exist, and a parameter that fails validation
    ''' is not kept.
    ''' </summary>
    Protected Function AddParameter(ByVal name As String, ByVal value As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim newParameter As clsDPProductionColumnParameter

        If Not Me.m_Parameters Is Nothing Then
            newParameter = New clsDPProductionColumnParameter(Me.m_ID, name, value, connection)
            If newParameter.IsValid Then
                Me.m_Parameters.Add(newParameter)
            Else
                success = False
            End If
        Else
            success = False
        End If
        Me.GenerateFailMessage(success, MethodBase.GetCurrentMethod)

        Return success

    End Function


    ''' <summary>
    ''' Performs initialization before performing a production run.
    ''' </summary>
    Public Function RunProduction_Initialize(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                             Optional ByRef errorMessage As String = "") As Boolean

        Dim success As Boolean = True
        Dim fileName As String
        Dim filePassword As String = ""

        errorMessage = ""
        ' Sibling columns of a multi-output set return True without loading anything, because the
        ' first output column computes all the outputs.
        If Me.m_OutputNumber = 1 Then
            ' Inputs and parameters must be loaded before any engine is prepared; a failed load
            ' returns False without setting an error message.
            If Not Me.Storage_LoadInputs(connection) Then
                success = False
            ElseIf Not Me.Storage_LoadParameters(connection) Then
                success = False
            Else
                Select Case Me.m_ProcessingType
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL
                        success = False
                        errorMessage = "External Function DLL's not supported yet."
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
                        If Me.IsInputProjection Then
                            ' A projection is built from the algorithm for the internal ID, the
                            ' input and output counts, and the stored weights, so a missing weight
                            ' string stops initialization.
                            If Me.WeightString(connection) = "" Then
                                success = False
                                errorMessage = "Weight string not available."
                            Else
                                success = Me.Projection_Initialize(InputProjectionAlgorithmForInternalID(Me.m_InternalID), _
                                            Me.NumberOfInputs(), Me.NumberOfOutputs(), Me.WeightString(connection))
                            End If
                        Else
                            success = True
                        End If

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        ' No initialization needed for these
                        success = True
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        success = False
                        errorMessage = "External CSW DLL's not supported yet."
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL
                        ' The DLL is looked up in the non-32-bit DLL folder, with the password
                        ' split from m_DLLName. After the network is initialized, its weights are
                        ' loaded from the stored string, and any nonzero return code counts as
                        ' failure.
                        fileName = modNDFileSystem.FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), Me.CSWDLLFileName(filePassword))
                        If Not fileName = "" Then
                            If Not Me.CalcNeural_Initialize(fileName, filePassword, Me.m_InternalID, errorMessage) Then
                                success = False
                                errorMessage = "Neural Initialize failed: " & errorMessage
                            ElseIf Me.m_CSWNetwork.LoadWeightsFromString(Me.WeightString(connection)) <> 0 Then
                                success = False
                                errorMessage = "Could not reload weights."
                            End If
                        Else
                            success = False
                            errorMessage = "File name missing."
                        End If
                    ' Unset columns are plain source columns whose values come straight from the
                    ' data, so there is nothing to prepare.
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Unset
                        success = True
                    Case Else
                        success = False
                        errorMessage = "Unexpected processing type #" & CInt(Me.m_ProcessingType)
                End Select
            End If
        End If
        Me.GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)

        Return success

    End Function

    Public Function RunProductionRow(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try
            ' Columns other than the first output return True without computing, and any exception
            ' thrown by a row method becomes False.
            If Me.m_OutputNumber = 1 Then
                Select Case Me.m_ProcessingType
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL
                        success = False
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
                        If Me.IsInputProjection Then
                            success = Me.RunProductionRow_InputProjection(connection)
                        Else
                            success = Me.CalculateRow_Function()
                        End If
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        success = Me.RunProductionRow_Special()
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        success = False
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL
                        success = Me.RunProductionRow_Neural(connection)
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Unset
                        success = True
                    Case Else
                        success = False
                End Select
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function


    ''' <summary>
    ''' Needs the projection object built by RunProduction_Initialize. The 1-based inputs are copied
    ''' into a 0-based array, and any NaN or infinite output is stored as null. The first failed
    ''' write stops the loop.
    ''' </summary>
    Public Function RunProductionRow_InputProjection(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim inputData() As Double
        Dim outputData() As Double
        Dim result As SELTEDOR.DimensionReduction.ProjectionRC
        Dim inputNumber As Integer
        Dim outputNumber As Integer

        Try
            If Not Me.m_Projection Is Nothing Then
                ReDim inputData(Me.NumberOfInputs(connection) - 1)
                ReDim outputData(Me.NumberOfOutputs() - 1)
                For inputNumber = 0 To Me.NumberOfInputs(connection) - 1
                    inputData(inputNumber) = Me.CalcData_InputValue(inputNumber + 1)
                Next
                result = Me.m_Projection.FeedExemplar(inputData, outputData, 0, False)
                If result = SELTEDOR.DimensionReduction.ProjectionRC.Success Then
                    For outputNumber = 1 To Me.NumberOfOutputs
                        If Double.IsInfinity(outputData(outputNumber - 1)) _
                                OrElse Double.IsNaN(outputData(outputNumber - 1)) Then
                            ' Neural network returns NaN if cannot handle an input, so convert it 
                            ' to a real output value (i.e. null)
                            If Not Me.CalcData_SetOutputValueToNull(outputNumber) Then
                                success = False
                                Exit For
                            End If
                        Else
                            If Not Me.CalcData_SetOutputValue(outputNumber, outputData(outputNumber - 1)) Then
                                success = False
                                Exit For
                            End If
                        End If
                    Next outputNumber
                Else
                    success = False
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    ''' <summary>
    ''' Works the same way as the projection path but feeds the network object built at
    ''' initialization, and counts only a return code of 0 as success.
    ''' </summary>
    Public Function RunProductionRow_Neural(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim inputData() As Double
        Dim outputData() As Double
        Dim result As Integer
        Dim inputNumber As Integer
        Dim outputNumber As Integer

        Try
            If Not Me.m_CSWNetwork Is Nothing Then
                ReDim inputData(Me.NumberOfInputs(connection) - 1)
                ReDim outputData(Me.NumberOfOutputs() - 1)
                For inputNumber = 0 To Me.NumberOfInputs(connection) - 1
                    inputData(inputNumber) = Me.CalcData_InputValue(inputNumber + 1)
                Next
                result = Me.m_CSWNetwork.GetResponse_Double(1, inputData, outputData)
                If result = 0 Then
                    For outputNumber = 1 To Me.NumberOfOutputs
                        If Double.IsInfinity(outputData(outputNumber - 1)) _
                                OrElse Double.IsNaN(outputData(outputNumber - 1)) Then
                            ' Neural network returns NaN if cannot handle an input, so convert it 
                            ' to a real output value (i.e. null)
                            If Not Me.CalcData_SetOutputValueToNull(outputNumber) Then
                                success = False
                                Exit For
                            End If
                        Else
                            If Not Me.CalcData_SetOutputValue(outputNumber, outputData(outputNumber - 1)) Then
                                success = False
                                Exit For
                            End If
                        End If
                    Next outputNumber
                Else
                    success = False
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function RunProductionRow_Special() As Boolean

        Dim success As Boolean = True
        Dim inputValue As Object = Nothing
        Dim inputNumber As Integer
        Dim outputNumber As Integer
        Dim outputValue As Double
        Dim previousInputValue, currentInputValue As Double
        Dim outputValue_Str As String
        Dim maxValue As Double

        Try
            Select Case Me.m_InternalID
                ' Needs exactly one input, otherwise nothing is written and True is still
                ' returned. Example: with encoded value "Red|x", an input of "Red" gives 1, while
                ' "Blue" or null gives 0.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.UnaryEncoding
                    If (Not Me.m_Inputs Is Nothing) _
                            AndAlso (Me.m_Inputs.Count = 1) Then
                        outputValue = 0
                        inputValue = Me.m_ProductionDefinition.ColumnValue(Me.m_Inputs(0).ColumnIndex)
                        If Not inputValue Is Nothing Then
                            If Convert.ToString(inputValue) = Me.EncodedValue() Then
                                outputValue = 1
                            End If
                        End If
                        success = Me.CalcData_SetOutputValue(1, outputValue)
                    End If

                ' With one input, the encoded value of the input column is chosen by comparing the
                ' input with 0.5. With several inputs, the largest one wins, so inputs of 0.2, 0.7
                ' and 0.1 pick the second input column's encoded value; because the comparison is
                ' strict, a tie keeps the earlier input. A null input stores an empty string, not
                ' Nothing, so ValueIsNull stays False, and the string goes only into this column's
                ' own Value.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.Classification
                    outputValue_Str = ""
                    If Me.m_Inputs Is Nothing OrElse (Me.m_Inputs.Count = 0) Then
                        success = False
                    ElseIf (Me.m_Inputs.Count = 1) Then
                        If Me.CalcData_InputValueIsNull(1) Then
                            ' Do nothing -- leave output value as null
                        Else
                            outputValue_Str = Me.m_ProductionDefinition.ColumnEncodedValue(Me.m_Inputs(0).ColumnIndex, Me.CalcData_InputValue(1) >= 0.5)
                        End If
                    Else
                        maxValue = Double.MinValue
                        For inputNumber = 1 To Me.m_Inputs.Count
                            If Me.CalcData_InputValueIsNull(inputNumber) Then
                                outputValue_Str = ""
                                Exit For
                            ElseIf Me.CalcData_InputValue(inputNumber) > maxValue Then
                                maxValue = Me.CalcData_InputValue(inputNumber)
                                outputValue_Str = Me.m_ProductionDefinition.ColumnEncodedValue(Me.m_Inputs(inputNumber - 1).ColumnIndex, True)
                            End If
                        Next
                    End If
                    If Not Me.SetValue(outputValue_Str) Then
                        success = False
                    End If

                ' Output k reads input 2k-1 (the model output) and input 2k (the raw value), as
                ' paired by InitializeSubclasses_Prediction. Example: with a model output of 0.5
                ' and a raw value of 10, the change result is 10.5 and the percent-change result
                ' is 10 + 10 × 0.5 = 15. A null in either input gives a null output, and failures
                ' are collected without stopping the loop.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange, clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfPercentChange
                    If (Me.m_Inputs Is Nothing) _
                            OrElse (Me.NumberOfInputs() <> Me.NumberOfOutputs * 2) Then
                        success = False
                    Else
                        For outputNumber = 1 To Me.NumberOfOutputs
                            If Me.CalcData_InputValueIsNull(outputNumber * 2 - 1) _
                                    OrElse Me.CalcData_InputValueIsNull(outputNumber * 2) Then
                                success = Me.CalcData_SetOutputValueToNull(outputNumber) AndAlso success
                            Else
                                previousInputValue = Me.CalcData_InputValue(outputNumber * 2 - 1)
                                currentInputValue = Me.CalcData_InputValue(outputNumber * 2)
                                If Me.m_InternalID = clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange Then
                                    success = Me.CalcData_SetOutputValue(outputNumber, currentInputValue + previousInputValue) AndAlso success
                                Else
                                    success = Me.CalcData_SetOutputValue(outputNumber, currentInputValue + (currentInputValue * previousInputValue)) AndAlso success
                                End If
                            End If
                        Next
                    End If

                ' Copies input k to output k, nulls included, and requires the input and output
                ' counts to be equal.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.PartialModelCombiner
                    If (Me.m_Inputs Is Nothing) _
                            OrElse (Me.NumberOfInputs() <> Me.NumberOfOutputs()) Then
                        success = False
                    Else
                        For outputNumber = 1 To Me.NumberOfOutputs
                            If Me.CalcData_InputValueIsNull(outputNumber) Then
                                success = Me.CalcData_SetOutputValueToNull(outputNumber) AndAlso success
                            Else
                                success = Me.CalcData_SetOutputValue(outputNumber, Me.CalcData_InputValue(outputNumber)) AndAlso success
                            End If
                        Next outputNumber
                    End If

                ' Any other internal ID cannot be computed here and returns False.
                Case Else
                    success = False
            End Select

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Protected Overrides Function CalcData_AnyInputValuesAreNull() As Boolean

        Dim isNull As Boolean
        Dim inputNumber As Integer

        isNull = False
        If Not Me.m_Inputs Is Nothing Then
            For inputNumber = 1 To Me.m_Inputs.Count
                If Me.CalcData_InputValueIsNull(inputNumber) Then
                    isNull = True
                    Exit For
                End If
            Next
        End If

        Return isNull

    End Function

    ''' <summary>
    ''' Input numbers are 1-based. A null, non-numeric or out-of-range input returns 0, so callers
    ''' that must tell null from zero use CalcData_InputValueIsNull. Dates become OLE Automation
    ''' date numbers.
    ''' </summary>
    Protected Overrides Function CalcData_InputValue(ByVal inputIndex As Integer) As Double

        Dim inputValue As Object

        If (Not Me.m_Inputs Is Nothing) _
                AndAlso (inputIndex > 0) _
                AndAlso (inputIndex <= Me.m_Inputs.Count) Then
            inputValue = Me.m_ProductionDefinition.ColumnValue(Me.m_Inputs(inputIndex - 1).ColumnIndex)
            If inputValue Is Nothing Then
                Return 0
            ElseIf IsNumeric(inputValue) Then
                Return Convert.ToDouble(inputValue)
            ElseIf (TypeOf (inputValue) Is Date) OrElse (TypeOf (inputValue) Is Date) Then
                Return inputValue.ToOADate()
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' An out-of-range input number or a missing input list counts as null.
    ''' </summary>
    Protected Overrides Function CalcData_InputValueIsNull(ByVal inputIndex As Integer) As Boolean

        Dim isNull As Boolean = True
        Dim inputValue As Object

        If (Not Me.m_Inputs Is Nothing) _
                AndAlso (inputIndex > 0) _
                AndAlso (inputIndex <= Me.m_Inputs.Count) Then
            inputValue = Me.m_ProductionDefinition.ColumnValue(Me.m_Inputs(inputIndex - 1).ColumnIndex)
            If Not inputValue Is Nothing Then
                isNull = False
            End If
        End If

        Return isNull

    End Function

    ''' <summary>
    ''' The same stored ID is read as an InternalProcessingEnum, whatever the processing type.
    ''' </summary>
    Protected Overrides Function CalcData_InternalProcessingType() As clsDPProcessingDefinition.InternalProcessingEnum
        Return Me.m_InternalID
    End Function

    Protected Overrides Function CalcData_NumberOfInputs() As Integer
        Return Me.NumberOfInputs()
    End Function

    Protected Overrides Function CalcData_NumberOfOutputs() As Integer
        Return Me.NumberOfOutputs
    End Function

    Protected Overrides Function CalcData_SetOutputsToNull() As Boolean

        Dim success As Boolean = True
        Dim outputNumber As Integer

        For outputNumber = 1 To Me.NumberOfOutputs
            If Not Me.CalcData_SetOutputValueToNull(outputNumber) Then
                success = False
            End If
        Next

        Return success

    End Function

    ''' <summary>
    ''' Output numbers are counted from the column's own output number. For example, a column at
    ''' index 12 with output number 1 writes output 3 to column 14, so sibling outputs must sit in
    ''' consecutive columns. Without a production definition, nothing is written but True is still
    ''' returned.
    ''' </summary>
    Protected Overrides Function CalcData_SetOutputValue(ByVal outputIndex As Integer, ByVal value As Double) As Boolean

        Dim success As Boolean = True
        Dim columnIndex As Integer

        If outputIndex = Me.m_OutputNumber Then
            success = Me.SetValue(CObj(value))
        ElseIf Not Me.m_ProductionDefinition Is Nothing Then
            columnIndex = Me.m_ColumnIndex + (outputIndex - Me.m_OutputNumber)
            success = Me.m_ProductionDefinition.SetColumnValue(columnIndex, CObj(value))
        End If

        Return success

    End Function

    ''' <summary>
    ''' Uses the same offset from this column's index as CalcData_SetOutputValue, but clears the
    ''' value instead of setting it.
    ''' </summary>
    Protected Function CalcData_SetOutputValueToNull(ByVal outputIndex As Integer) As Boolean

        Dim success As Boolean = True
        Dim columnIndex As Integer

        If outputIndex = Me.m_OutputNumber Then
            success = Me.SetValueToNull()
        ElseIf Not Me.m_ProductionDefinition Is Nothing Then
            columnIndex = Me.m_ColumnIndex + (outputIndex - Me.m_OutputNumber)
            success = Me.m_ProductionDefinition.SetColumnValueToNull(columnIndex)
        End If

        Return success

    End Function

    ''' <summary>
    ''' The first parameter whose name matches exactly wins, and valueIfNotAvailable is returned
    ''' when none does.
    ''' </summary>
    Public Overrides Function CalcData_ParameterValue(ByVal parameterName As String, Optional ByVal valueIfNotAvailable As Double = 0) As Double

        CalcData_ParameterValue = valueIfNotAvailable
        If Not Me.m_Parameters Is Nothing Then
            For Each parameter As clsDPProductionColumnParameter In Me.m_Parameters
                If parameter.Name = parameterName Then
                    CalcData_ParameterValue = parameter.Value
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Works only for a column with a single input. Lag 0 reads the current row, and lag n reads
    ''' TemporalBuffer(n-1, column index - 1), since both buffer indexes start at zero. A null or
    ''' non-numeric value returns Double.MaxValue, so CalcData_TemporalBufferValueIsNull is how a
    ''' caller detects that case.
    ''' </summary>
    Protected Overrides Function CalcData_TemporalBufferValue(ByVal lag As Integer) As Double

        Dim bufferValue As Object = Nothing

        If Not Me.m_Inputs Is Nothing AndAlso Me.m_Inputs.Count = 1 Then
            If lag = 0 Then
                bufferValue = Me.m_ProductionDefinition.ColumnValue(Me.m_Inputs(0).ColumnIndex)
            Else
                bufferValue = Me.m_ProductionDefinition.TemporalBuffer(lag - 1, Me.m_Inputs(0).ColumnIndex - 1)
            End If
        End If
        If (Not bufferValue Is Nothing) AndAlso IsNumeric(bufferValue) Then
            Return Convert.ToDouble(bufferValue)
        Else
            Return Double.MaxValue
        End If

    End Function

    Protected Overrides Function CalcData_TemporalBufferValueIsNull(ByVal lag As Integer) As Boolean

        Dim bufferValue As Object = Nothing

        If Not Me.m_Inputs Is Nothing AndAlso Me.m_Inputs.Count = 1 Then
            If lag = 0 Then
                bufferValue = Me.m_ProductionDefinition.ColumnValue(Me.m_Inputs(0).ColumnIndex)
            Else
                bufferValue = Me.m_ProductionDefinition.TemporalBuffer(lag - 1, Me.m_Inputs(0).ColumnIndex - 1)
            End If
        End If
        Return (bufferValue Is Nothing)

    End Function

    Public Overrides Function CalcData_TemporalLag() As Integer
        Return Me.m_TemporalLag
    End Function

    ''' <summary>
    ''' Loads only into a fresh object whose inputs, parameters and weights are all Nothing, so the
    ''' same column cannot be loaded twice. A column without an ID is stored before its children are
    ''' built, because each child is built from this column. A bad Input or Parameter node marks
    ''' failure, but the remaining nodes are still read.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As XmlDocument, _
                                      ByRef columnNode As XmlNode, _
                                      Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim inputCount As Integer
        Dim parameterCount As Integer
        Dim count As Integer
        Dim subnode As XmlNode
        Dim anInput As clsDPProductionColumnInput
        Dim aParameter As clsDPProductionColumnParameter
        Dim weightString As String

        Try
            If (Not xmlDocument Is Nothing) AndAlso (Not columnNode Is Nothing) _
                    AndAlso (Me.m_Inputs Is Nothing) AndAlso (Me.m_Parameters Is Nothing) AndAlso (Me.m_ColumnWeights Is Nothing) Then
                Me.m_Name = XML_GetValueAsString(columnNode, clsDPProductionColumn.s_Name, "")
                Me.m_ValueType = clsDPProjectColumn.ConvertValueNameToValueType(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_ValueType, ""))
                Me.m_ColumnIndex = XML_GetValueAsInteger(columnNode, clsDPProductionColumn.s_ColumnIndex, 0)
                Me.m_ProcessingType = clsDPProcessingDefinition.ConvertProcessingNameToProcessingType(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_ProcessingType, ""))
                ' Which XML element holds the internal ID depends on the processing type, matching
                ' StoreDefinitionToXML; for any other type m_InternalID keeps its current value.
                If Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                    Me.m_InternalID = clsDPProcessingDefinition.ConvertFunctionNameToInternalID(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_XML_InternalFunction, ""))
                ElseIf Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                    Me.m_InternalID = clsDPProcessingDefinition.ConvertProductionFunctionNameToInternalID(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_XML_ProductionFunction, ""))
                ElseIf Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                    Me.m_InternalID = clsDPProcessingDefinition.ConvertNetworkNameToInternalID(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_XML_InternalNetwork, ""))
                End If
                Me.m_EncodedValue = XML_GetValueAsString(columnNode, clsDPProductionColumn.s_XML_EncodedValue, "")
                Me.m_DLLName = XML_GetValueAsString(columnNode, clsDPProductionColumn.s_DLLName, "")
                Me.m_OutputNumber = XML_GetValueAsInteger(columnNode, clsDPProductionColumn.s_OutputNumber, 0)
                Me.m_NumberOfOutputs = XML_GetValueAsInteger(columnNode, clsDPProductionColumn.s_NumberOfOutputs, 0)
                Me.m_TemporalLag = XML_GetValueAsInteger(columnNode, clsDPProductionColumn.s_TemporalLag, 0)
                Me.m_Usage = clsDPProductionColumn.ConvertUsageNameToUsageType(XML_GetValueAsString(columnNode, clsDPProductionColumn.s_Usage, ""))

                If Me.m_ID = 0 Then
                    If Not Me.Storage_Add(connection) Then
                        success = False
                    End If
                End If
                If success Then
                    Me.m_Inputs = New List(Of clsDPProductionColumnInput)
                    inputCount = XML_GetChildNodeNameCount(columnNode, "Input")
                    If inputCount > 0 Then
                        For count = 1 To inputCount
                            subnode = XML_GetChildNode(columnNode, "Input", count)
                            If Not subnode Is Nothing Then
                                anInput = New clsDPProductionColumnInput(Me, xmlDocument, subnode, connection)
                                If anInput.IsValid Then
                                    Me.m_Inputs.Add(anInput)
                                Else
                                    success = False
                                End If
                            Else
                                success = False
                            End If
                        Next
                    End If
                    Me.m_Parameters = New List(Of clsDPProductionColumnParameter)
                    parameterCount = XML_GetChildNodeNameCount(columnNode, "Parameter")
                    If parameterCount > 0 Then
                        For count = 1 To parameterCount
                            subnode = XML_GetChildNode(columnNode, "Parameter", count)
                            If Not subnode Is Nothing Then
                                aParameter = New clsDPProductionColumnParameter(Me, xmlDocument, subnode, connection)
                                If aParameter.IsValid Then
                                    Me.m_Parameters.Add(aParameter)
                                Else
                                    success = False
                                End If
                            Else
                                success = False
                            End If
                        Next
                    End If
                    ' Only models and input projections carry weights, and an empty weight string
                    ' leaves m_ColumnWeights as Nothing, which the check at the top of this
                    ' function requires for a fresh object.
                    If Me.IsModel OrElse Me.IsInputProjection Then
                        weightString = XML_GetValueAsString(columnNode, clsDPProductionColumn.s_XML_WeightString, "")
                        If Not weightString = "" Then
                            Me.m_ColumnWeights = New clsDPProductionColumnWeights(Me.m_ID, weightString, connection)
                        End If
                    End If
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function


    ''' <summary>
    ''' Returns the path of the support files for external objects.
    ''' </summary>
    Public Function RequiredSupportFilePath(Optional ByVal force32Bit As Boolean = False,
                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        Dim success As Boolean = True
        Dim fileName As String = ""
        Dim position As Integer

        ' Only internal network columns need a support file; for every other type the result is ""
        ' and no failure is reported. When m_DLLName is empty the result is also "", but a failure
        ' message is generated.
        If Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
            If Not Me.m_DLLName = "" Then
                fileName = Me.m_DLLName
                position = Me.m_DLLName.IndexOf("|")
                ' Only the part before the first "|" is the file name, and force32Bit picks which
                ' DLL folder the path is built in.
                If position > 0 Then
                    fileName = Me.m_DLLName.Substring(0, position)
                End If
                fileName = modNDFileSystem.FileSystem_PathNameOfFileInFolder(CSWDLLPath(force32Bit), fileName)
            Else
                success = False
            End If
        End If
        Me.GenerateFailMessage(success, MethodBase.GetCurrentMethod)

        Return fileName

    End Function

    ''' <summary>
    ''' Use this method to store the definition of this object as a child of the passed XML node.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As XmlDocument, ByRef parentNode As XmlNode, _
                    Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim node As XmlNode
        Dim anInput As clsDPProductionColumnInput
        Dim aParameter As clsDPProductionColumnParameter

        Try
            If (Not xmlDocument Is Nothing) AndAlso (Not parentNode Is Nothing) Then
                ' Inputs and parameters are loaded first so that all of them are written. The
                ' internal ID is written by name under the element that matches the processing
                ' type, which is the element LoadDefinitionFromXML reads back.
                If Me.Storage_LoadInputs(connection) AndAlso Me.Storage_LoadParameters(connection) Then
                    node = XML_CreateNewNode(xmlDocument, clsDPProductionColumn.XML_NODENAME)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_Name, Me.m_Name)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_ValueType, clsDPProjectColumn.ValueTypeEnumStringForGrid(Me.m_ValueType))
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_ColumnIndex, Me.m_ColumnIndex)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_ProcessingType, clsDPProcessingDefinition.ProcessingTypeEnumString(Me.m_ProcessingType))
                    If Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                        XML_SetValue(xmlDocument, node, s_XML_InternalFunction, clsDPProcessingDefinition.InternalProcessingEnumString_BriefName(Me.m_InternalID))
                    ElseIf Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                        XML_SetValue(xmlDocument, node, s_XML_ProductionFunction, clsDPProcessingDefinition.InternalProductionProcessingEnumString(Me.m_InternalID))
                    ElseIf Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                        XML_SetValue(xmlDocument, node, s_XML_InternalNetwork, clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(Me.m_InternalID))
                    End If
                    ' The encoded value and DLL name are written only when non-empty; on reading,
                    ' a missing element gives the same empty default.
                    If Not Me.m_EncodedValue = "" Then
                        XML_SetValue(xmlDocument, node, s_XML_EncodedValue, Me.m_EncodedValue)
                    End If
                    If Not Me.m_DLLName = "" Then
                        XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_DLLName, Me.m_DLLName)
                    End If
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_OutputNumber, Me.m_OutputNumber)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_NumberOfOutputs, Me.m_NumberOfOutputs)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_TemporalLag, Me.m_TemporalLag)
                    XML_SetValue(xmlDocument, node, clsDPProductionColumn.s_Usage, ColumnUsageEnumString(Me.m_Usage))

                    For Each anInput In Me.m_Inputs
                        If Not anInput.StoreDefinitionToXML(xmlDocument, node, connection) Then
                            success = False
                            Exit For
                        End If
                    Next
                    For Each aParameter In Me.m_Parameters
                        If Not aParameter.StoreDefinitionToXML(xmlDocument, node, connection) Then
                            success = False
                            Exit For
                        End If
                    Next
                    If Me.IsModel OrElse Me.IsInputProjection Then
                        If Me.Storage_LoadWeights(connection) Then
                            XML_SetValue(xmlDocument, node, s_XML_WeightString, Me.m_ColumnWeights.WeightString)
                        Else
                            success = False
                        End If
                    End If

                    ' The node is appended even if writing an input, parameter or weight failed,
                    ' so a partly written column can appear in the document while the function
                    ' returns False.
                    XML_AppendNode(parentNode, node)
                Else
                    success = False
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success


    End Function

#End Region

End Class
