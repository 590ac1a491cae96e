' Represents one column of a production run. The constructor loads the column's definition from an
' XML Column node; during a run, the column computes its value for the current row from other
' columns held by its owning clsDPProductionDefinition. The call order is: load the definition,
' call RunProduction_Initialize once, then call RunProductionRow for each row. The row step reads
' inputs through CalcData_InputValue and writes results through CalcData_SetOutputValue, which
' sends each result either to this column's m_Value or to a neighbouring column of the definition.
' Usage and processing type decide whether the column counts as an input or an output and which
' calculation runs, and StoreDefinitionToXML writes the same elements back out.
Imports System.Xml
Imports GarbeNo.JALDATIX.DimensionReduction
''' <summary>
''' Supplies the CalcData_* overrides, which map 1-based input and output indexes onto columns of
''' the owning production definition.
''' </summary>
Friend Class clsDPProductionColumn
    Inherits clsDPCalculationObject

#Region " Storage and probably-obsolete Constants "

    Public Const Object_ClassNameConst As String = "clsDPProductionColumn"
    Public Const Object_ClassFriendlyNameConst As String = "Production Column"
    Public Const Storage_TableNameConst As String = "ProductionColumns"
    ''' <summary>
    ''' StoreDefinitionToXML gives each column node this element name; on load the caller passes the
    ''' node in, so its name is not checked there.
    ''' </summary>
    Public Const XML_NODENAME As String = "Column"

#End Region

#Region " Column Variables "

    Protected m_Name As String
    Protected m_ValueType As clsDPProjectColumn.ValueTypeEnum
    Protected m_ProductionDefinitionID As Integer
    Protected m_ColumnIndex As Integer 'The column index in the file.

    ''' <summary>
    ''' Together with m_InternalID, this selects the calculation to run. The meaning of m_InternalID
    ''' depends on this type, because LoadDefinitionFromXML reads it from a different element for
    ''' each type.
    ''' </summary>
    Protected m_ProcessingType As clsDPProcessingDefinition.ProcessingTypeEnum
    Protected m_InternalID As Integer
    ''' <summary>
    ''' Holds either a bare DLL file name or a file name and an encrypted password separated by a
    ''' pipe; CSWDLLFileName splits it at the first pipe.
    ''' </summary>
    Protected m_DLLName As String
    ''' <summary>
    ''' Held as the value and the display text separated by a pipe; EncodedValue returns either
    ''' part, and UnaryEncoding compares input text with the value part.
    ''' </summary>
    Protected m_EncodedValue As String

    ''' <summary>
    ''' The 1-based position of this column among the outputs of one calculation. Only position 1
    ''' runs initialization and the row calculation; the sibling outputs occupy the following
    ''' columns and are written by that first column.
    ''' </summary>
    Protected m_OutputNumber As Integer
    ''' <summary>
    ''' Sizes the output arrays and bounds every loop over outputs, so it must match what the
    ''' calculation actually produces.
    ''' </summary>
    Protected m_NumberOfOutputs As Integer
    ''' <summary>
    ''' Returned by CalcData_TemporalLag; lagged values themselves are read through the definition's
    ''' TemporalBuffer.
    ''' </summary>
    Protected m_TemporalLag As Integer
    ''' <summary>
    ''' Drives IsInputColumn and IsOutputColumn; Unset falls back to rules based on the input count
    ''' and the column position.
    ''' </summary>
    Protected m_Usage As ColumnUsageEnum

#End Region

#Region " Non-stored Variables "

    ''' <summary>
    ''' Nothing stands for a null value. Otherwise holds a Double, or a String for Classification.
    ''' </summary>
    Protected m_Value As Object 'Local Value of this column. 
    ''' <summary>
    ''' Nothing until LoadDefinitionFromXML runs, then a list that may be empty; list order gives
    ''' the 1-based input numbers used by the CalcData_* methods.
    ''' </summary>
    Protected m_Inputs As List(Of clsDPProductionColumnInput)
    Protected m_Parameters As List(Of clsDPProductionColumnParameter)
    Protected m_ProjectColumnID As Integer
    Protected m_TaskID As Integer
    Protected m_ExperimentColumnID As Integer
    ''' <summary>
    ''' Owner that holds the current row's values; every input read and every write to a sibling
    ''' output goes through it.
    ''' </summary>
    Protected m_ProductionDefinition As clsDPProductionDefinition
    ''' <summary>
    ''' Created only for models and input projections whose XML carries a non-empty WeightString.
    ''' </summary>
    Protected m_ColumnWeights As clsDPProductionColumnWeights

#End Region

#Region " Classes "

    ''' <summary>
    ''' Leaves the child lists as Nothing, so AddInput and AddParameter fail until a load creates
    ''' the lists.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Links the column to its definition before loading, so the input and parameter children can
    ''' be built against it; a failed load clears m_IsValid instead of throwing.
    ''' </summary>
    Public Sub New(ByRef productionDefinition As clsDPProductionDefinition, ByRef xmlDocument As Xml.XmlDocument, ByRef columnNode As Xml.XmlNode, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_ProductionDefinitionID = productionDefinition.ID
        m_ProductionDefinition = productionDefinition

        If Not LoadDefinitionFromXML(xmlDocument, columnNode, connection) Then
            m_IsValid = False
        End If

    End Sub

#End Region

#Region " Cleaning and Releasing Resources "

    ''' <summary>
    ''' Resets every field to its default and returns only the result of Clear_Object. The child
    ''' lists are dropped without calling their ReleaseResources; ReleaseResources is the method
    ''' that does that.
    ''' </summary>
    Public Overrides Function Clear() As Boolean

        Dim returnValue As Boolean

        returnValue = Clear_Object()

        m_Name = ""
        m_ValueType = clsDPProjectColumn.ValueTypeEnum.Unknown
        m_ProductionDefinitionID = 0
        m_ColumnIndex = 0

        m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Unset
        m_InternalID = 0
        m_EncodedValue = ""
        m_DLLName = ""

        m_Inputs = Nothing
        m_Parameters = Nothing

        m_ProjectColumnID = 0
        m_TaskID = 0
        m_Usage = ColumnUsageEnum.Unset
        m_Value = Nothing
        m_ProductionDefinition = Nothing
        m_NumberOfOutputs = 0
        m_OutputNumber = 0
        m_TemporalLag = 0

        ' Dropping the network makes RunProductionRow_Neural return False until the network is set
        ' again.
        m_CSWNetwork = Nothing
        m_ColumnWeights = Nothing

        Clear = returnValue

    End Function

    ''' <summary>
    ''' Releases every input and parameter even after one fails, then the base. The result is False
    ''' if any release failed or an exception occurred. Afterwards both lists are Nothing, so
    ''' NumberOfInputs reports -1.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean

        Dim returnValue As Boolean = True
        Dim tempInput As clsDPProductionColumnInput
        Dim tempParameter As clsDPProductionColumnParameter

        Try

            If m_Inputs IsNot Nothing Then
                For Each tempInput In m_Inputs
                    If Not tempInput.ReleaseResources() Then
                        returnValue = False
                    End If
                Next tempInput
                m_Inputs = Nothing
            End If

            If m_Parameters IsNot Nothing Then
                For Each tempParameter In m_Parameters
                    If Not tempParameter.ReleaseResources() Then
                        returnValue = False
                    End If
                Next tempParameter
                m_Parameters = Nothing
            End If

            If Not MyBase.ReleaseResources() Then
                returnValue = False
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue

    End Function

#End Region

#Region " Column Names and Information "

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return clsDPObject.ObjectClassIDEnum.ProductionColumn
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
    ''' Only includeTypeForEmail changes the result, by prefixing the type name; the other two
    ''' arguments leave the text as ReportString gives it.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim returnString As String

            returnString = ReportString

            If includeTypeForEmail Then
                returnString = "Production Column: " & returnString
            End If

            Return returnString
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the ID when no name was loaded; for example, an unnamed column with ID 12
    ''' reports Production Column #12.
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            If m_Name <> "" Then
                Return m_Name
            Else
                Return "Production Column #" & m_ID
            End If
        End Get
    End Property

    Public ReadOnly Property ColumnIndex() As Integer
        Get
            Return m_ColumnIndex
        End Get
    End Property

    ''' <summary>
    ''' Built from the file part of m_DLLName, lower-cased as a whole before the swap, so Model.DLL
    ''' gives model.nsb. Replace changes every occurrence of .dll in the name, not only the
    ''' extension.
    ''' </summary>
    Public ReadOnly Property CSWBreadboardFileName() As String
        Get
            Return CSWDLLFileName.ToLower.Replace(".dll", ".nsb")
        End Get
    End Property

    ''' <summary>
    ''' The text before the first pipe is the file name, and the rest goes through Decrypt into
    ''' filePassword. Without a pipe, the whole name is returned and the password is empty; a pipe
    ''' at position 0 gives an empty file name.
    ''' </summary>
    Public Function CSWDLLFileName(Optional ByRef filePassword As String = "") As String

        Dim index As Integer

        ' Cleared first, so a variable the caller reuses never keeps a password from an earlier
        ' call.
        filePassword = ""

        index = m_DLLName.IndexOf("|")
        If index > -1 Then
            CSWDLLFileName = m_DLLName.Substring(0, index)
            filePassword = Decrypt(m_DLLName.Substring(index + 1), "PASSWORD")
        Else
            CSWDLLFileName = m_DLLName
        End If


    End Function

    ''' <summary>
    ''' With A|Alpha, the true value is A and the display value is Alpha; with A alone, they are A
    ''' and an empty string. The separator only counts after position 0, so for |Alpha the true
    ''' value is the whole string and the display value is empty.
    ''' </summary>
    Public ReadOnly Property EncodedValue(Optional ByVal returnTrueValue As Boolean = True) As String
        Get
            Dim returnString As String
            Dim location As Integer

            returnString = m_EncodedValue
            location = m_EncodedValue.IndexOf("|")

            If returnTrueValue Then
                'We are looking for the value, not the display value.
                If location > 0 Then
                    'Return the first part of the string.
                    returnString = m_EncodedValue.Substring(0, location)
                Else
                    returnString = m_EncodedValue
                End If
            Else
                'We are looking for the display value.
                If location > 0 Then
                    'Return the second part of the string.
                    returnString = m_EncodedValue.Substring(location + 1)
                Else
                    returnString = ""
                End If
            End If

            Return returnString

        End Get
    End Property

    ''' <summary>
    ''' The default group, RequiredInputsOnly, accepts only required source columns; wider groups
    ''' also accept unused ones, and OriginalFileColumns accepts ignored ones too. With usage Unset,
    ''' a column is an input only when its input list is loaded and empty, since an unloaded list
    ''' gives -1.
    ''' </summary>
    Public ReadOnly Property IsInputColumn(Optional ByVal inputGroup As clsDPProductionDefinition.InputColumnGroupEnum = clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly) As Boolean
        Get
            Select Case m_Usage
                Case ColumnUsageEnum.Unset
                    Return (NumberOfInputs() = 0)
                Case ColumnUsageEnum.SourceColumn_Required

                    Return True
                Case ColumnUsageEnum.SourceColumn_Unused
                    Return (inputGroup <> clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly)
                Case ColumnUsageEnum.SourceColumn_Ignored
                    Return (inputGroup = clsDPProductionDefinition.InputColumnGroupEnum.OriginalFileColumns)
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' True only for Function_Internal columns whose InternalID is one of 20 to 24. Such columns
    ''' are initialized from a weight string and run through m_Projection instead of
    ''' CalculateRow_Function.
    ''' </summary>
    Public ReadOnly Property IsInputProjection() As Boolean
        Get
            Return (m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal AndAlso Not ((m_InternalID <> 22) AndAlso (m_InternalID <> 23) AndAlso (m_InternalID <> 21) AndAlso (m_InternalID <> 20) AndAlso (m_InternalID <> 24)))
        End Get
    End Property

    ''' <summary>
    ''' Both CSW DLL kinds count as models, so both read weights on load and both need them on
    ''' store, though only the internal kind can run.
    ''' </summary>
    Public ReadOnly Property IsModel() As Boolean
        Get
            Return (m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL OrElse m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL)
        End Get
    End Property

    ''' <summary>
    ''' With usage Unset, the last NumberOfOutputs columns of the definition are outputs; with 10
    ''' columns and 2 outputs, ColumnIndex 9 and 10 qualify. The other cases compare outputGroup
    ''' with &gt; and &gt;=, so they depend on the declared order of OutputColumnGroupEnum, where
    ''' each later group includes the earlier ones.
    ''' </summary>
    Public ReadOnly Property IsOutputColumn(Optional ByVal outputGroup As clsDPProductionDefinition.OutputColumnGroupEnum = clsDPProductionDefinition.OutputColumnGroupEnum.FinalOutputsOnly, Optional ByVal inputGroup As clsDPProductionDefinition.InputColumnGroupEnum = clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Select Case m_Usage
                Case ColumnUsageEnum.Unset
                    If m_ProductionDefinition IsNot Nothing Then
                        Return (m_ColumnIndex > m_ProductionDefinition.Columns(connection).Count - m_ProductionDefinition.NumberOfOutputs(outputGroup, inputGroup))
                    Else
                        Return False
                    End If
                Case ColumnUsageEnum.Output
                    Return True
                Case ColumnUsageEnum.IntermediateModelOutput
                    Return (outputGroup > clsDPProductionDefinition.OutputColumnGroupEnum.FinalOutputsOnly)
                Case ColumnUsageEnum.CalculatedValue
                    Return (outputGroup >= clsDPProductionDefinition.OutputColumnGroupEnum.AllCalculatedValues)
                Case ColumnUsageEnum.CleanedInput
                    Return (outputGroup >= clsDPProductionDefinition.OutputColumnGroupEnum.AdjustedInputsAndCalculatedValues)
                Case Else
                    ' Source-column usages count as outputs only when all input and output values
                    ' are wanted and IsInputColumn accepts the column for inputGroup.
                    Return (outputGroup = clsDPProductionDefinition.OutputColumnGroupEnum.AllInputAndOutputValues AndAlso Me.IsInputColumn(inputGroup))
            End Select
        End Get
    End Property

    ''' <summary>
    ''' True for Function_Internal_Support columns whose InternalID is 2.
    ''' </summary>
    Public ReadOnly Property IsPartialModelCombiner() As Boolean
        Get
            Return (m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support AndAlso m_InternalID = 2)
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Always returns True; the name is held in memory and reaches XML only through
    ''' StoreDefinitionToXML.
    ''' </summary>
    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        If m_Name <> value Then
            m_Name = value
        End If

        SetName = returnValue
    End Function

    ''' <summary>
    ''' -1 means the list does not exist (before loading, or after ReleaseResources or Clear), as
    ''' distinct from 0 for a loaded column without inputs; IsInputColumn relies on this difference.
    ''' </summary>
    Public ReadOnly Property NumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If m_Inputs IsNot Nothing Then
                Return (m_Inputs.Count)
            Else
                Return -1
            End If
        End Get
    End Property

    Public ReadOnly Property NumberOfOutputs() As Integer
        Get
            Return (m_NumberOfOutputs)
        End Get
    End Property

    Public ReadOnly Property ProcessingType() As clsDPProcessingDefinition.ProcessingTypeEnum
        Get
            Return (m_ProcessingType)
        End Get
    End Property

    ''' <summary>
    ''' Always returns True; changing the type does not reread m_InternalID, whose meaning depends
    ''' on the type.
    ''' </summary>
    Public Function SetProcessingType(ByVal value As clsDPProcessingDefinition.ProcessingTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        If m_ProcessingType <> value Then
            m_ProcessingType = value
        End If

        SetProcessingType = returnValue

    End Function

    Public ReadOnly Property OutputNumber() As Integer
        Get
            OutputNumber = m_OutputNumber
        End Get
    End Property

    Public ReadOnly Property TaskID() As Integer
        Get
            Return m_TaskID
        End Get
    End Property

    ''' <summary>
    ''' Values start at 0 in declared order and index ColumnUsageEnumString, so a new usage must go
    ''' before NumberOfUsages and get a string at the same position.
    ''' </summary>
    Public Enum ColumnUsageEnum
        Unset = 0

        SourceColumn_Ignored
        SourceColumn_Unused
        SourceColumn_Required

        CleanedInput

        CalculatedValue

        IntermediateModelOutput

        Output

        NumberOfUsages

    End Enum

    ''' <summary>
    ''' Eight names, one per usage from Unset to Output in enum order; StoreDefinitionToXML writes
    ''' them and ConvertUsageNameToUsageType matches them.
    ''' </summary>
    Public Shared ColumnUsageEnumString() As String = New String() {"Unset", "SourceColumn_Ignored", "SourceColumn_Unused", "SourceColumn_Required", "CleanedInput", "CalculatedValue", "IntermediateModelOutput", "Output"}

    Public ReadOnly Property Usage() As ColumnUsageEnum
        Get
            Return m_Usage
        End Get
    End Property

    ''' <summary>
    ''' Always returns True; the usage affects only the IsInputColumn and IsOutputColumn answers and
    ''' what StoreDefinitionToXML writes.
    ''' </summary>
    Public Function SetUsage(ByVal value As ColumnUsageEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        If m_Usage <> value Then
            m_Usage = value
        End If

        SetUsage = returnValue

    End Function

    Public ReadOnly Property Value() As Object
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' Only Nothing counts as null, so the empty string that Classification stores for a null input
    ''' is not null here.
    ''' </summary>
    Public ReadOnly Property ValueIsNull() As Boolean
        Get
            Return (m_Value Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Stores the object without a type check: a Double from CalcData_SetOutputValue, or a String
    ''' from Classification.
    ''' </summary>
    Public Function SetValue(ByVal newValue As Object) As Boolean
        Dim returnValue As Boolean = True

        m_Value = newValue

        SetValue = returnValue
    End Function

    Public Function SetValueToNull() As Boolean
        Dim returnValue As Boolean = True

        m_Value = Nothing

        SetValueToNull = returnValue
    End Function

    Public ReadOnly Property ValueType() As clsDPProjectColumn.ValueTypeEnum
        Get
            Return m_ValueType
        End Get
    End Property

    ''' <summary>
    ''' Empty both when no weights object exists and when it holds an empty string;
    ''' RunProduction_Initialize rejects a projection in either case.
    ''' </summary>
    Public ReadOnly Property WeightString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If m_ColumnWeights IsNot Nothing Then
                Return m_ColumnWeights.WeightString
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fails when no weights object was created at load time, because it never creates one.
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        If m_ColumnWeights IsNot Nothing Then
            returnValue = m_ColumnWeights.SetWeightString(value, connection)
        Else
            returnValue = False
        End If

        SetWeightString = returnValue
    End Function

#End Region

#Region " Production "

#Region " Production - Setup "

    ''' <summary>
    ''' Passes the current list count to the new input, so successive inputs receive 0, 1, 2 in the
    ''' order they are added. Fails when the list does not exist or the new input is invalid, and
    ''' GenerateFailMessage reports the failure.
    ''' </summary>
    Protected Function AddInput(ByVal inputColumnIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        If m_Inputs IsNot Nothing Then
            Dim newInput As clsDPProductionColumnInput
            newInput = New clsDPProductionColumnInput(m_ID, m_Inputs.Count, inputColumnIndex, connection)
            If newInput.IsValid Then
                m_Inputs.Add(newInput)
            Else
                returnValue = False
            End If
        Else
            returnValue = False
        End If

        GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod)
        AddInput = returnValue
    End Function

    ''' <summary>
    ''' Works like AddInput for named numeric parameters; duplicate names are accepted, and
    ''' CalcData_ParameterValue then returns the first one.
    ''' </summary>
    Protected Function AddParameter(ByVal name As String, ByVal value As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        If m_Parameters IsNot Nothing Then
            Dim newParameter As clsDPProductionColumnParameter
            newParameter = New clsDPProductionColumnParameter(m_ID, name, value, connection)
            If newParameter.IsValid Then
                m_Parameters.Add(newParameter)
            Else
                returnValue = False
            End If
        Else
            returnValue = False
        End If

        GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod)
        AddParameter = returnValue
    End Function

    ''' <summary>
    ''' Runs once before the rows, and only the column with OutputNumber 1 does any work. Sibling
    ''' outputs and columns without inputs succeed at once, while a column with inputs but no
    ''' parameter list fails. Projections are built from the weight string and the input and output
    ''' counts, and internal CSW networks are loaded from their DLL and then given their weights.
    ''' Failures set errorMessage and are passed to GenerateFailMessage.
    ''' </summary>
    Public Function RunProduction_Initialize(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean

        Dim returnValue As Boolean = True
        Dim filePassword As String = ""
        Dim path As String

        errorMessage = ""

        If m_OutputNumber = 1 Then
            If m_Inputs Is Nothing Then
                'This column does not have inputs.
                returnValue = True
            ElseIf m_Parameters Is Nothing Then
                returnValue = False
            Else
                Select Case m_ProcessingType
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL
                        returnValue = False
                        errorMessage = "External Function DLL's not supported yet."
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
                        If Me.IsInputProjection Then
                            If WeightString(connection) = "" Then
                                returnValue = False
                                errorMessage = "Weight string not available."
                            Else
                                ' The algorithm comes from m_InternalID, the same ID that
                                ' IsInputProjection checks at row time.
                                returnValue = Me.Projection_Initialize(InputProjectionAlgorithmForInternalID(m_InternalID), Me.NumberOfInputs, Me.NumberOfOutputs, WeightString(connection), "")
                            End If
                        Else
                            returnValue = True
                        End If
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        returnValue = True
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        returnValue = False
                        errorMessage = "External CSW DLL's not supported yet."
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL
                        ' CSWDLLFileName fills filePassword through ByRef, so it must run before
                        ' CalcNeural_Initialize receives the password.
                        path = FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), CSWDLLFileName(filePassword))
                        If path <> "" Then
                            ' Even when initialization succeeds, LoadWeightsFromString must return
                            ' 0; any other code becomes the Could not reload weights message.
                            If Not CalcNeural_Initialize(path, filePassword, m_InternalID, errorMessage) Then
                                returnValue = False
                                errorMessage = "Neural Initialize failed: " & errorMessage
                            ElseIf m_CSWNetwork.LoadWeightsFromString(WeightString(connection)) = 0 Then
                                'Then success.
                            Else
                                returnValue = False
                                errorMessage = "Could not reload weights."
                            End If
                        Else
                            returnValue = False
                            errorMessage = "File name missing."
                        End If
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Unset
                        returnValue = True
                    Case Else
                        returnValue = False
                        errorMessage = "Unexpected processing type #" & CStr(m_ProcessingType)
                End Select
            End If

        End If

        GenerateFailMessage(returnValue, System.Reflection.MethodInfo.GetCurrentMethod, errorMessage)
        Return returnValue

    End Function

#End Region

#Region " Production - Row "

    ''' <summary>
    ''' Runs after the definition holds the current row's values. Only the column with OutputNumber
    ''' 1 calculates; the others return True and depend on that column to write them. Unsupported
    ''' external types return False, Unset returns True, and any exception returns False.
    ''' </summary>
    Public Function RunProductionRow(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        Try

            If m_OutputNumber = 1 Then
                Select Case m_ProcessingType
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL
                        'External Function DLLs are not currently supported.
                        returnValue = False

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
                        If IsInputProjection Then
                            Return RunProductionRow_InputProjection(connection)
                        Else
                            Return CalculateRow_Function()

                        End If


                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        Return RunProductionRow_Special()

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        'External Neural Networks DLLs are not currently supported.
                        returnValue = False

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL
                        Return RunProductionRow_Neural(connection)
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Unset
                        returnValue = True
                    Case Else
                        returnValue = False
                End Select
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Copies inputs 1..n into a 0-based array, feeds one exemplar to m_Projection, and writes
    ''' output j from output(j - 1). Infinity or NaN becomes a null output, and the first failed
    ''' write stops the loop with False. Returns False if m_Projection was not prepared by
    ''' RunProduction_Initialize.
    ''' </summary>
    Public Function RunProductionRow_InputProjection(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True
        Dim input(), output() As Double
        Dim projectionResult As SELTEDOR.DimensionReduction.ProjectionRC
        Dim i, j As Integer

        Try

            If m_Projection IsNot Nothing Then
                ' A column with 3 inputs and 2 outputs gets input(0..2) and output(0..1).
                ReDim input(Me.NumberOfInputs(connection) - 1)
                ReDim output(Me.NumberOfOutputs - 1)

                'First, fill the input array with the relevant input data.
                For i = 0 To Me.NumberOfInputs(connection) - 1
                    input(i) = CalcData_InputValue(i + 1)
                Next i

                projectionResult = m_Projection.FeedExemplar(input, output, 0, False)

                If projectionResult <> SELTEDOR.DimensionReduction.ProjectionRC.Success Then
                    returnValue = False
                Else

                    For j = 1 To Me.NumberOfOutputs
                        'Then we got an outcome.  Now, deal with the outcome.
                        If Double.IsInfinity(output(j - 1)) OrElse Double.IsNaN(output(j - 1)) Then
                            If Not CalcData_SetOutputValueToNull(j) Then
                                returnValue = False
                                Exit For
                            End If
                        Else
                            If Not CalcData_SetOutputValue(j, output(j - 1)) Then
                                returnValue = False
                                Exit For
                            End If
                        End If
                    Next j
                End If

            Else
                returnValue = False
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        Return (returnValue)

    End Function

    ''' <summary>
    ''' Follows the same flow as the projection path, but queries the network through
    ''' GetResponse_Double, where 0 means success. m_CSWNetwork must have been prepared by
    ''' RunProduction_Initialize, otherwise the result is False.
    ''' </summary>
    Public Function RunProductionRow_Neural(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True
        Dim input(), output() As Double
        Dim cswReturnValue As Integer
        Dim i, j As Integer

        Try

            If m_CSWNetwork IsNot Nothing Then
                ReDim input(Me.NumberOfInputs(connection) - 1)
                ReDim output(Me.NumberOfOutputs - 1)

                'First, fill the input array with the relevant input data.
                For i = 0 To Me.NumberOfInputs(connection) - 1
                    input(i) = CalcData_InputValue(i + 1)
                Next i

                cswReturnValue = m_CSWNetwork.GetResponse_Double(1, input, output)

                If cswReturnValue <> 0 Then
                    returnValue = False
                Else

                    For j = 1 To Me.NumberOfOutputs
                        'Then we got an outcome.  Now, deal with the outcome.
                        If Double.IsInfinity(output(j - 1)) OrElse Double.IsNaN(output(j - 1)) Then
                            If Not CalcData_SetOutputValueToNull(j) Then
                                returnValue = False
                                Exit For
                            End If
                        Else
                            If Not CalcData_SetOutputValue(j, output(j - 1)) Then
                                returnValue = False
                                Exit For
                            End If
                        End If
                    Next j
                End If

            Else
                returnValue = False
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        Return (returnValue)

    End Function

    ''' <summary>
    ''' Runs the support function selected by m_InternalID. Each branch checks its own input count,
    ''' and any ID not listed returns False.
    ''' </summary>
    Public Function RunProductionRow_Special() As Boolean

        Dim returnValue As Boolean = True
        Dim inputValue As Object
        Dim value As Double

        Dim bestPriorString As String
        Dim bestPriorValueDouble As Double

        Dim i As Integer
        Dim internalID As clsDPProcessingDefinition.InternalProductionProcessingEnum

        Dim baseValue As Double
        Dim finalValue As Double

        Try
            ' The stored integer is read here as InternalProductionProcessingEnum, which is why
            ' LoadDefinitionFromXML reads support functions from their own element.
            internalID = m_InternalID
            Select Case internalID
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.UnaryEncoding

                    ' Needs exactly one input. The raw column value is read instead of
                    ' CalcData_InputValue so it can be compared as text with the value part of
                    ' EncodedValue. A null or different value yields 0. With EncodedValue
                    ' "A|Alpha", input "A" gives 1 and "B" gives 0. With no inputs or several
                    ' (a source column), nothing is written and the call succeeds.
                    If m_Inputs IsNot Nothing AndAlso m_Inputs.Count = 1 Then
                        value = 0
                        inputValue = m_ProductionDefinition.ColumnValue(m_Inputs(0).ColumnIndex)
                        If inputValue IsNot Nothing Then
                            If Convert.ToString(inputValue) = EncodedValue Then
                                value = 1
                            End If
                        End If

                        returnValue = CalcData_SetOutputValue(1, value)

                    End If

                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.Classification

                    'First, check for null values.
                    bestPriorString = ""

                    ' Writes the text with SetValue, so only this column is filled. With one
                    ' input, a value of at least 0.5 selects the True encoded value of that
                    ' input's column, so 0.7 picks the True text and 0.3 the False text. With
                    ' several inputs, the highest value wins and ties keep the earlier input, so
                    ' values 0.2, 0.9, 0.9 pick input 2. Any null input gives an empty string, and
                    ' no inputs gives False.
                    If m_Inputs Is Nothing OrElse m_Inputs.Count = 0 Then
                        returnValue = False
                    ElseIf m_Inputs.Count = 1 Then
                        If Not CalcData_InputValueIsNull(1) Then
                            bestPriorString = m_ProductionDefinition.ColumnEncodedValue(m_Inputs(0).ColumnIndex, CalcData_InputValue(1) >= 0.5)
                        End If
                    Else
                        ' if value is "greatest", 
                        bestPriorValueDouble = Double.MinValue
                        'Sort through all the inputs
                        For i = 1 To m_Inputs.Count
                            If CalcData_InputValueIsNull(i) Then
                                bestPriorString = ""
                                Exit For
                            Else
                                If CalcData_InputValue(i) > bestPriorValueDouble Then
                                    bestPriorValueDouble = CalcData_InputValue(i)
                                    bestPriorString = m_ProductionDefinition.ColumnEncodedValue(m_Inputs(i - 1).ColumnIndex, True)
                                End If
                            End If
                        Next i
                    End If

                    If Not SetValue(bestPriorString) Then
                        returnValue = False
                    End If

                ' Inputs come in pairs, one pair per output: input 2i-1 is the base and input 2i
                ' is the final value. ResultOfChange gives final + base. ResultOfPercentChange gives
                ' final * (1 + base), so base 0.1 and final 200 give 220. A null in either member
                ' of a pair makes that output null.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange, clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfPercentChange
                    'Base Scalar and Delta scalar.

                    If m_Inputs Is Nothing OrElse Me.NumberOfInputs <> (NumberOfOutputs * 2) Then
                        returnValue = False
                    Else
                        For i = 1 To Me.NumberOfOutputs

                            ' Each write is called before AndAlso, so every output is still
                            ' written after an earlier failure, and the result ends False if any
                            ' write failed.
                            If CalcData_InputValueIsNull(i * 2 - 1) OrElse CalcData_InputValueIsNull(i * 2) Then
                                'One or both values null
                                returnValue = CalcData_SetOutputValueToNull(i) AndAlso returnValue
                            Else

                                ' ResultOfChange with base 5 and final 3 gives 8.
                                baseValue = CalcData_InputValue(i * 2 - 1)
                                finalValue = CalcData_InputValue(i * 2)

                                If internalID = clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange Then
                                    'Processing by adding base and scalar
                                    returnValue = CalcData_SetOutputValue(i, finalValue + baseValue) AndAlso returnValue
                                Else
                                    'Processing the delta scalar by final * (1 + base).
                                    returnValue = CalcData_SetOutputValue(i, finalValue + (finalValue * baseValue)) AndAlso returnValue
                                End If
                            End If
                        Next i
                    End If
                ' Copies input i to output i unchanged, keeping nulls, so the input count must
                ' equal the output count; for example, 3 inputs fill this column and the two
                ' columns after it.
                Case clsDPProcessingDefinition.InternalProductionProcessingEnum.PartialModelCombiner
                    If m_Inputs Is Nothing OrElse Me.NumberOfInputs <> Me.NumberOfOutputs Then
                        returnValue = False
                    Else
                        For i = 1 To Me.NumberOfOutputs
                            If (CalcData_InputValueIsNull(i)) Then
                                returnValue = CalcData_SetOutputValueToNull(i) AndAlso returnValue
                            Else
                                returnValue = CalcData_SetOutputValue(i, CalcData_InputValue(i)) AndAlso returnValue
                            End If
                        Next
                    End If
                Case Else
                    returnValue = False
            End Select


        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue

    End Function

#End Region

#Region " Calculation Data "

    ''' <summary>
    ''' Stops at the first null input; it returns False when there is no input list or the list is
    ''' empty.
    ''' </summary>
    Protected Overrides Function CalcData_AnyInputValuesAreNull() As Boolean
        CalcData_AnyInputValuesAreNull = False

        If m_Inputs IsNot Nothing Then
            For i As Integer = 1 To m_Inputs.Count
                If CalcData_InputValueIsNull(i) Then
                    CalcData_AnyInputValuesAreNull = True
                    Exit For
                End If
            Next i
        End If

    End Function

    ''' <summary>
    ''' Converts the referenced column's current value to Double: numbers directly and dates as OLE
    ''' Automation dates. A null value, non-numeric text or an index outside 1..count all give 0, so
    ''' callers check CalcData_InputValueIsNull whenever a real 0 must be told apart from null. The
    ''' date branch calls ToOADate on an Object, which relies on late binding.
    ''' </summary>
    Protected Overrides Function CalcData_InputValue(ByVal inputIndex As Integer) As Double
        Dim value As Object

        If m_Inputs IsNot Nothing AndAlso inputIndex > 0 AndAlso inputIndex <= m_Inputs.Count Then
            value = m_ProductionDefinition.ColumnValue(m_Inputs(inputIndex - 1).ColumnIndex)
            If value Is Nothing Then
                Return 0
            ElseIf IsNumeric(value) Then
                Return Convert.ToDouble(value)
            ElseIf TypeOf value Is Date OrElse TypeOf value Is DateTime Then
                'Return the date value.
                Return value.ToOADate
            Else
                Return 0
            End If
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' An index outside the list, or no list at all, also counts as null, matching the 0 that
    ''' CalcData_InputValue returns in that case.
    ''' </summary>
    Protected Overrides Function CalcData_InputValueIsNull(ByVal inputIndex As Integer) As Boolean
        Dim value As Object

        CalcData_InputValueIsNull = True
        If m_Inputs IsNot Nothing AndAlso inputIndex > 0 AndAlso inputIndex <= m_Inputs.Count Then
            value = m_ProductionDefinition.ColumnValue(m_Inputs(inputIndex - 1).ColumnIndex)
            If value IsNot Nothing Then
                CalcData_InputValueIsNull = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns m_InternalID as InternalProcessingEnum; only for Function_Internal columns does it
    ''' hold that meaning.
    ''' </summary>
    Protected Overrides Function CalcData_InternalProcessingType() As clsDPProcessingDefinition.InternalProcessingEnum
        Return (m_InternalID)
    End Function

    Protected Overrides Function CalcData_NumberOfInputs() As Integer
        Return Me.NumberOfInputs
    End Function

    Protected Overrides Function CalcData_NumberOfOutputs() As Integer
        Return (NumberOfOutputs)
    End Function

    ''' <summary>
    ''' Writes null to every output, continues past failures, and returns False if any write failed.
    ''' </summary>
    Protected Overrides Function CalcData_SetOutputsToNull() As Boolean
        Dim returnValue, tempResult As Boolean
        Dim i As Integer

        returnValue = True

        For i = 1 To Me.NumberOfOutputs
            tempResult = Me.CalcData_SetOutputValueToNull(i)
            If Not tempResult Then
                returnValue = False
            End If
        Next i

        CalcData_SetOutputsToNull = returnValue
    End Function

    ''' <summary>
    ''' Output numbers are 1-based, and the output matching m_OutputNumber is this column; the
    ''' others sit at fixed offsets from it. With ColumnIndex 7 and OutputNumber 1, output 3 goes to
    ''' column 7 + (3 - 1) = 9. Without a definition, writes to other columns are skipped and still
    ''' return True.
    ''' </summary>
    Protected Overrides Function CalcData_SetOutputValue(ByVal outputIndex As Integer, ByVal value As Double) As Boolean
        Dim returnValue As Boolean = True
        Dim currentColIndex As Integer

        If outputIndex = m_OutputNumber Then
            'Set value of this calculation column
            returnValue = SetValue(value)

        Else
            'Set value of other output colum with the production definition.
            If m_ProductionDefinition IsNot Nothing Then
                currentColIndex = m_ColumnIndex + (outputIndex - m_OutputNumber)
                returnValue = m_ProductionDefinition.SetColumnValue(currentColIndex, value)
            End If

        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Writes null using the same offset rule as CalcData_SetOutputValue.
    ''' </summary>
    Protected Function CalcData_SetOutputValueToNull(ByVal outputIndex As Integer) As Boolean
        Dim returnValue As Boolean = True
        Dim currentColIndex As Integer

        If outputIndex = m_OutputNumber Then
            'Set value of this calculation column
            returnValue = SetValueToNull()
        Else
            'Set value of other output colum with the production definition.
            If m_ProductionDefinition IsNot Nothing Then
                currentColIndex = m_ColumnIndex + (outputIndex - m_OutputNumber)
                returnValue = m_ProductionDefinition.SetColumnValueToNull(currentColIndex)
            End If
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Searches the list in order and returns the first parameter whose Name equals parameterName;
    ''' valueIfNotAvailable is returned when nothing matches or no list exists.
    ''' </summary>
    Public Overrides Function CalcData_ParameterValue(ByVal parameterName As String, Optional ByVal valueIfNotAvailable As Double = 0) As Double
        CalcData_ParameterValue = valueIfNotAvailable

        If m_Parameters IsNot Nothing Then
            For Each tempParameter As clsDPProductionColumnParameter In m_Parameters
                If tempParameter.Name = parameterName Then
                    Return (tempParameter.Value)
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Only single-input columns have history. Lag 0 reads the input column's current value, and
    ''' lag n reads TemporalBuffer(n - 1, ColumnIndex - 1), so lag 1 with input column 4 reads slot
    ''' (0, 3). A null or non-numeric value returns Double.MaxValue; non-numeric text does so
    ''' without counting as null in CalcData_TemporalBufferValueIsNull.
    ''' </summary>
    Protected Overrides Function CalcData_TemporalBufferValue(ByVal lag As Integer) As Double

        Dim returnValue As Object = Nothing

        If m_Inputs IsNot Nothing AndAlso m_Inputs.Count = 1 Then
            If lag = 0 Then
                returnValue = m_ProductionDefinition.ColumnValue(m_Inputs(0).ColumnIndex)
            Else
                returnValue = m_ProductionDefinition.TemporalBuffer(lag - 1, m_Inputs(0).ColumnIndex - 1)
            End If

        End If

        If (returnValue IsNot Nothing) AndAlso (IsNumeric(returnValue)) Then
            Return (Convert.ToDouble(returnValue))
        Else
            Return (Double.MaxValue)
        End If

    End Function

    ''' <summary>
    ''' Uses the same lookup as CalcData_TemporalBufferValue; a column without exactly one input
    ''' always reports null.
    ''' </summary>
    Protected Overrides Function CalcData_TemporalBufferValueIsNull(ByVal lag As Integer) As Boolean
        Dim value As Object = Nothing

        If m_Inputs IsNot Nothing AndAlso m_Inputs.Count = 1 Then
            If lag = 0 Then
                value = m_ProductionDefinition.ColumnValue(m_Inputs(0).ColumnIndex)
            Else
                value = m_ProductionDefinition.TemporalBuffer(lag - 1, m_Inputs(0).ColumnIndex - 1)
            End If

        End If

        Return (value Is Nothing)

    End Function

    Public Overrides Function CalcData_TemporalLag() As Integer
        Return m_TemporalLag
    End Function

#End Region

#End Region

#Region " Definition Storage "

    ''' <summary>
    ''' Refuses to run when input, parameter or weight objects already exist, so reloading needs
    ''' Clear, which drops all three. Scalar settings are read with defaults for missing elements,
    ''' then the Input and Parameter children in document order. An invalid child is skipped and
    ''' makes the result False while loading goes on, and any exception also returns False.
    ''' </summary>
    Public Function LoadDefinitionFromXML(ByRef xmlDocument As Xml.XmlDocument, ByRef columnNode As XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        Dim inputNodes As Integer
        Dim parameterNodes As Integer
        Dim i As Integer
        Dim currentNode As XmlNode
        Dim inputObject As clsDPProductionColumnInput
        Dim parameterObject As clsDPProductionColumnParameter
        Dim weightValue As String

        Try

            If xmlDocument IsNot Nothing AndAlso columnNode IsNot Nothing AndAlso m_Inputs Is Nothing AndAlso m_Parameters Is Nothing AndAlso m_ColumnWeights Is Nothing Then
                m_Name = XML_GetValueAsString(columnNode, s_Name, "")
                m_ValueType = clsDPProjectColumn.ConvertValueNameToValueType(XML_GetValueAsString(columnNode, s_ValueType, ""))
                m_ColumnIndex = XML_GetValueAsInteger(columnNode, s_ColumnIndex, 0)

                m_ProcessingType = clsDPProcessingDefinition.ConvertProcessingNameToProcessingType(XML_GetValueAsString(columnNode, s_ProcessingType, ""))
                ' InternalID is stored by name, in a different element and through a different
                ' converter for each processing type; types not listed keep m_InternalID as it
                ' was.
                If m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                    m_InternalID = clsDPProcessingDefinition.ConvertFunctionNameToInternalID(XML_GetValueAsString(columnNode, s_XML_InternalFunction, ""))
                ElseIf m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                    m_InternalID = clsDPProcessingDefinition.ConvertProductionFunctionNameToInternalID(XML_GetValueAsString(columnNode, s_XML_ProductionFunction, ""))
                ElseIf m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                    m_InternalID = clsDPProcessingDefinition.ConvertNetworkNameToInternalID(XML_GetValueAsString(columnNode, s_XML_InternalNetwork, ""))
                End If
                m_EncodedValue = XML_GetValueAsString(columnNode, s_XML_EncodedValue, "")
                m_DLLName = XML_GetValueAsString(columnNode, s_DLLName, "")

                m_OutputNumber = XML_GetValueAsInteger(columnNode, s_OutputNumber, 0)
                m_NumberOfOutputs = XML_GetValueAsInteger(columnNode, s_NumberOfOutputs, 0)
                m_TemporalLag = XML_GetValueAsInteger(columnNode, s_TemporalLag, 0)
                m_Usage = ConvertUsageNameToUsageType(XML_GetValueAsString(columnNode, s_Usage, ""))

                If Not returnValue Then Exit Try

                'Load the inputs.
                m_Inputs = New List(Of clsDPProductionColumnInput)
                inputNodes = XML_GetChildNodeNameCount(columnNode, "Input")
                If inputNodes > 0 Then
                    For i = 1 To inputNodes
                        currentNode = XML_GetChildNode(columnNode, "Input", i)
                        If currentNode IsNot Nothing Then
                            inputObject = New clsDPProductionColumnInput(Me, xmlDocument, currentNode, connection)
                            If inputObject.IsValid Then
                                m_Inputs.Add(inputObject)
                            Else
                                returnValue = False
                            End If
                        Else
                            returnValue = False
                        End If
                    Next
                End If

                'Load the parameters.
                m_Parameters = New List(Of clsDPProductionColumnParameter)
                parameterNodes = XML_GetChildNodeNameCount(columnNode, "Parameter")
                If parameterNodes > 0 Then
                    For i = 1 To parameterNodes
                        currentNode = XML_GetChildNode(columnNode, "Parameter", i)
                        If currentNode IsNot Nothing Then
                            parameterObject = New clsDPProductionColumnParameter(Me, xmlDocument, currentNode, connection)
                            If parameterObject.IsValid Then
                                m_Parameters.Add(parameterObject)
                            Else
                                returnValue = False
                            End If
                        Else
                            returnValue = False
                        End If
                    Next i
                End If

                ' Must come after m_ProcessingType and m_InternalID are set, because IsModel and
                ' IsInputProjection read them.
                If IsModel() OrElse IsInputProjection() Then
                    weightValue = XML_GetValueAsString(columnNode, s_XML_WeightString, "")
                    If weightValue <> "" Then
                        m_ColumnWeights = New clsDPProductionColumnWeights(m_ID, weightValue, connection)
                    End If
                End If

            Else
                returnValue = False
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue

    End Function

    ''' <summary>
    ''' Appends a new Column node under parentNode and requires both child lists to exist.
    ''' EncodedValue and DLLName are written only when non-empty, and LoadDefinitionFromXML reads a
    ''' missing element back as the same empty default. A model or projection without weights, or a
    ''' child that fails to store, makes the result False, yet the node is still appended.
    ''' </summary>
    Public Function StoreDefinitionToXML(ByRef xmlDocument As Xml.XmlDocument, ByRef parentNode As Xml.XmlNode, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True

        Try

            If xmlDocument Is Nothing OrElse parentNode Is Nothing Then
                returnValue = False
            ElseIf m_Inputs Is Nothing OrElse m_Parameters Is Nothing Then
                returnValue = False
            Else

                Dim columnNode As Xml.XmlNode

                'Create the column node.
                columnNode = XML_CreateNewNode(xmlDocument, XML_NODENAME)

                'Save the column values.
                XML_SetValue(xmlDocument, columnNode, s_Name, m_Name)
                XML_SetValue(xmlDocument, columnNode, s_ValueType, clsDPProjectColumn.ValueTypeEnumStringForGrid(m_ValueType))
                XML_SetValue(xmlDocument, columnNode, s_ColumnIndex, m_ColumnIndex)
                XML_SetValue(xmlDocument, columnNode, s_ProcessingType, clsDPProcessingDefinition.ProcessingTypeEnumString(m_ProcessingType))
                If m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
                    XML_SetValue(xmlDocument, columnNode, s_XML_InternalFunction, clsDPProcessingDefinition.InternalProcessingEnumString_BriefName(m_InternalID))
                ElseIf m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                    XML_SetValue(xmlDocument, columnNode, s_XML_ProductionFunction, clsDPProcessingDefinition.InternalProductionProcessingEnumString(m_InternalID))
                ElseIf m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                    XML_SetValue(xmlDocument, columnNode, s_XML_InternalNetwork, clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(m_InternalID))
                End If

                If (m_EncodedValue <> "") Then XML_SetValue(xmlDocument, columnNode, s_XML_EncodedValue, m_EncodedValue)
                If (m_DLLName <> "") Then XML_SetValue(xmlDocument, columnNode, s_DLLName, m_DLLName)

                XML_SetValue(xmlDocument, columnNode, s_OutputNumber, m_OutputNumber)
                XML_SetValue(xmlDocument, columnNode, s_NumberOfOutputs, m_NumberOfOutputs)
                XML_SetValue(xmlDocument, columnNode, s_TemporalLag, m_TemporalLag)
                ' Usage is written by name so that ConvertUsageNameToUsageType can read it back.
                XML_SetValue(xmlDocument, columnNode, s_Usage, ColumnUsageEnumString(m_Usage))

                'Save the inputs
                For Each tempInput As clsDPProductionColumnInput In m_Inputs
                    If Not tempInput.StoreDefinitionToXML(xmlDocument, columnNode, connection) Then
                        returnValue = False
                        Exit For
                    End If
                Next

                'Save the parameters
                For Each tempParameter As clsDPProductionColumnParameter In m_Parameters
                    If Not tempParameter.StoreDefinitionToXML(xmlDocument, columnNode, connection) Then
                        returnValue = False
                        Exit For
                    End If
                Next

                If IsModel() OrElse IsInputProjection() Then
                    If m_ColumnWeights IsNot Nothing Then
                        XML_SetValue(xmlDocument, columnNode, s_XML_WeightString, m_ColumnWeights.WeightString)
                    Else
                        returnValue = False
                    End If
                End If

                'Append the column node to the parent node.
                XML_AppendNode(parentNode, columnNode)

            End If

        Catch ex As Exception
            returnValue = False
        End Try

        StoreDefinitionToXML = returnValue
    End Function

    ''' <summary>
    ''' Element names shared by LoadDefinitionFromXML and StoreDefinitionToXML; renaming one stops
    ''' definitions written under the old name from being read.
    ''' </summary>
    Public Const s_Name As String = "Name"
    Public Const s_ValueType As String = "ValueType"
    Public Const s_ProductionDefinitionID As String = "ProductionDefinitionID"
    Public Const s_ColumnIndex As String = "ColumnIndex"

    Public Const s_ProcessingType As String = "ProcessingType"
    Public Const s_InternalID As String = "InternalID"
    Public Const s_DB_EncodedValue As String = "StringParameter"
    Public Const s_DLLName As String = "DLLName"

    Public Const s_OutputNumber As String = "OutputNumber"
    Public Const s_NumberOfOutputs As String = "NumberOfOutputs"
    Public Const s_TemporalLag As String = "TemporalLag"
    Public Const s_Usage As String = "Usage"

    Public Const s_XML_InternalFunction As String = "InternalFunction"
    Public Const s_XML_ProductionFunction As String = "ProductionFunction"
    Public Const s_XML_InternalNetwork As String = "InternalNetwork"
    Public Const s_XML_WeightString As String = "WeightString"
    Public Const s_XML_EncodedValue As String = "EncodedValue"

    ''' <summary>
    ''' Matches usageName against the names for Unset through Output, ignoring case, so output gives
    ''' Output. An unknown or empty name gives Unset, which leaves the column classified by its
    ''' inputs and position. A Nothing name raises an exception at ToLower.
    ''' </summary>
    Public Shared Function ConvertUsageNameToUsageType(ByVal usageName As String) As ColumnUsageEnum

        Dim i As ColumnUsageEnum

        ConvertUsageNameToUsageType = ColumnUsageEnum.Unset
        i = ColumnUsageEnum.Unset

        Do
            If (usageName.ToLower = ColumnUsageEnumString(i).ToLower) Then
                ConvertUsageNameToUsageType = i
                Exit Do
            End If

            i = CType((i + 1), ColumnUsageEnum)
        Loop While (i <= ColumnUsageEnum.Output)

    End Function

#End Region


End Class
