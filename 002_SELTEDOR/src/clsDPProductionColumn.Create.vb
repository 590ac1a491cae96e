' Builds a production column in one of five ways: empty, reloaded from a stored data row, parsed
' from an XML column node, mirrored from a project data column, or derived from one output of a
' trained task. Every constructor passes False to the base constructor. Except for the empty one,
' each then keeps a reference to the owning production definition, which later steps use to turn
' project, experiment and column IDs into column indexes. The table-column and task constructors
' fill the fields in memory and call Storage_Add before any input is attached, since AddInput
' hands this column's m_ID to each new input. Failures do not throw; they clear m_IsValid and are
' reported through GenerateFailMessage, so callers must check validity after construction.
Imports System.Reflection
Imports System.Xml

Partial Friend Class clsDPProductionColumn

#Region " Object Create Methods"

    ''' <summary>
    ''' This constructor initializes an unloaded object.
    ''' </summary>
    Public Sub New()

        ' No field is set here, so the object keeps the defaults of a freshly created instance
        ' until some other code loads it.
        MyBase.New(False)

    End Sub

    ''' <summary>
    ''' Use this constructor to load objects from the database.
    ''' </summary>
    Public Sub New(ByRef productionDefinition As clsDPProductionDefinition, ByVal dataWrapper As clsDPDataSetWrapper)

        MyBase.New(False)
        ' Unlike the XML and table-column constructors, this one does not copy
        ' productionDefinition.ID into m_ProductionDefinitionID before reloading.
        Me.m_ProductionDefinition = productionDefinition
        Storage_Reload(dataWrapper)

    End Sub

    ''' <summary>
    ''' Use this constructor to load the production definition from an XML file.
    ''' </summary>
    Public Sub New(ByRef productionDefinition As clsDPProductionDefinition, _
                   ByRef xmlDocument As XmlDocument, _
                   ByRef columnNode As XmlNode, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        ' The definition's ID and reference are set before parsing because LoadDefinitionFromXML
        ' may store the column through Storage_Add, and the inputs and parameters it builds are
        ' handed this column.
        Me.m_ProductionDefinitionID = productionDefinition.ID
        Me.m_ProductionDefinition = productionDefinition
        ' A parse failure only clears m_IsValid; the constructor still completes, so the caller
        ' has to test validity.
        If Not LoadDefinitionFromXML(xmlDocument, columnNode, connection) Then
            Me.m_IsValid = False
        End If

    End Sub

    ''' <summary>
    ''' Use this constructor for an input or output that comes directly from the data table.
    ''' </summary>
    Public Sub New(ByRef productionDefinition As clsDPProductionDefinition, _
                   ByVal columnIndex As Integer, _
                   ByVal projectColumn As clsDPProjectColumn, _
                   ByVal experimentColumnID As Integer, _
                   Optional ByVal isCleanColumnWithSameNameAsRawColumn As Boolean = False, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        Dim success As Boolean = True
        Dim inputIndex As Integer

        Me.m_ProductionDefinition = productionDefinition
        Me.m_ProductionDefinitionID = productionDefinition.ID
        Me.m_ColumnIndex = columnIndex
        Me.m_Name = projectColumn.Name
        ' A clean column that shares its raw column's name is renamed, for example "Price" becomes
        ' "Price (Clean)", so the two can be told apart in the definition.
        If isCleanColumnWithSameNameAsRawColumn Then
            Me.m_Name &= " (Clean)"
        End If
        Me.m_ValueType = projectColumn.ValueType
        ' A data-table column always carries exactly one output numbered 1, which is the number
        ' RunProduction_Initialize and RunProductionRow require before they do any work.
        Me.m_OutputNumber = 1
        Me.m_NumberOfOutputs = 1
        Me.m_ProjectColumnID = projectColumn.ID
        Me.m_ExperimentColumnID = experimentColumnID
        ' A unary-encoded column becomes a UnaryEncoding support column. It yields 1 when its raw
        ' input equals the encoded source value, and 0 otherwise.
        If projectColumn.UnaryEncoded Then
            Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
            Me.m_InternalID = clsDPProcessingDefinition.InternalProductionProcessingEnum.UnaryEncoding
            ' The whole source value is kept; the EncodedValue property later returns only the
            ' part before the first "|" when RunProductionRow_Special compares the raw input
            ' against it.
            Me.m_EncodedValue = projectColumn.UnaryEncodingSourceValue(False)
        Else
            Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Unset
            Me.m_InternalID = 0
        End If

        ' A project column that points at a raw column is a cleaned copy. Otherwise it is an
        ' original source column: Unused when marked as an input (with or without an offset), and
        ' Ignored for any other usage, which IsInputColumn counts only in the OriginalFileColumns
        ' group.
        If projectColumn.RawProjectColumnID <> 0 Then
            Me.m_Usage = clsDPProductionColumn.ColumnUsageEnum.CleanedInput
        Else
            If (projectColumn.Usage = clsDPProjectColumn.UsageTypeEnum.Input) _
                        OrElse (projectColumn.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
                Me.m_Usage = ColumnUsageEnum.SourceColumn_Unused
            Else
                Me.m_Usage = ColumnUsageEnum.SourceColumn_Ignored
            End If
        End If

        ' The column is stored before inputs are attached because AddInput passes m_ID to each new
        ' clsDPProductionColumnInput.
        Me.Storage_Add(connection)

        ' Only a unary-encoded cleaned column gets an input, namely the raw column it encodes,
        ' found by its project column ID. An index of 0 or less means that raw column is not in
        ' the definition, and the column becomes invalid.
        If Me.m_IsValid AndAlso projectColumn.UnaryEncoded AndAlso (projectColumn.RawProjectColumnID <> 0) Then
            Me.m_Inputs = New List(Of clsDPProductionColumnInput)
            inputIndex = Me.m_ProductionDefinition.ColumnIndexForProjectColumnID(projectColumn.RawProjectColumnID)
            If inputIndex > 0 Then
                Me.m_IsValid = Me.AddInput(inputIndex, connection)
            Else
                Me.m_IsValid = False
            End If
        End If

        Me.GenerateFailMessage(Me.m_IsValid, MethodBase.GetCurrentMethod)

    End Sub

    ''' <summary>
    ''' Use this constructor for prediction columns and use it for models only (not for result of change tasks).
    ''' </summary>
    Public Sub New(ByRef productionDefinition As clsDPProductionDefinition, _
                   ByVal columnIndex As Integer, _
                   ByVal task As clsDPTask, _
                   ByVal outputNumber As Integer, _
                   Optional ByVal useProjectWeights As Boolean = True, _
                   Optional ByVal internalProcessingType As clsDPProcessingDefinition.InternalProductionProcessingEnum = clsDPProcessingDefinition.InternalProductionProcessingEnum.None, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        MyBase.New(False)

        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim suffix As String
        Dim columnName As String
        Dim projectDataTableID As Integer
        Dim projectColumn As clsDPProjectColumn
        Dim rawProjectColumn As clsDPProjectColumn
        Dim count As Integer
        Dim originalName As String
        Dim desiredValue As String
        Dim singleOutputName As String

        ' m_ProjectColumnID is 0 because a prediction column is computed from a task and does not
        ' mirror a project column.
        Me.m_ProductionDefinition = productionDefinition
        Me.m_ProductionDefinitionID = productionDefinition.ID
        Me.m_ColumnIndex = columnIndex
        Me.m_TaskID = task.ID
        Me.m_OutputNumber = outputNumber
        Me.m_ProjectColumnID = 0

        ' A classification column produces a single string output by default. When the project has
        ' a clean external data table, the first desired column of the task is looked up there,
        ' and the value type is copied from the raw column behind it if one exists.
        If internalProcessingType = clsDPProcessingDefinition.InternalProductionProcessingEnum.Classification Then
            Me.m_NumberOfOutputs = 1
            Me.m_ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues
            projectDataTableID = Database_ProjectDataTableIDForProjectID(task.ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)
            If projectDataTableID > 0 Then
                projectColumn = Database_ProjectColumnForProjectDataTableIDAndColumnName(projectDataTableID, task.DesiredColumns(connection)(0).ColumnName, connection)
                If Not projectColumn Is Nothing Then
                    rawProjectColumn = Database_ProjectColumnForProjectColumnID(projectColumn.RawProjectColumnID, connection)
                    If rawProjectColumn Is Nothing Then
                        ' Do nothing as we've already set the value type as a string
                    Else
                        Me.m_ValueType = rawProjectColumn.ValueType
                    End If
                End If
            End If
            Me.m_TemporalLag = 0
            Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
            Me.m_InternalID = internalProcessingType

        ElseIf (internalProcessingType = clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange) _
                OrElse (internalProcessingType = clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfPercentChange) Then
            Me.m_NumberOfOutputs = task.NumberOfOutputs
            Me.m_ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues
            Me.m_TemporalLag = task.TemporalBufferSize
            Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
            Me.m_InternalID = internalProcessingType

        Else
            ' Other columns copy the task's processing type and internal ID. For an internal
            ' network DLL the name is stored as the file name, a "|", and the encrypted password,
            ' which CSWDLLFileName splits apart again.
            Me.m_NumberOfOutputs = task.NumberOfOutputs
            Me.m_ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues
            Me.m_ProcessingType = task.ProcessingType
            Me.m_InternalID = task.InternalID
            Me.m_TemporalLag = task.TemporalBufferSize
            If task.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                Me.m_DLLName = task.ProcessingFileName & "|" & Encrypt(task.ProcessingFilePassword, "PASSWORD")
            End If
        End If

        ' Names get a per-output suffix only for multi-output tasks. For example, with 3 outputs
        ' and 3 desired columns, output 2 gets ": " plus the display name of desired column 2; if
        ' the desired count differs from the output count, it gets ": Output #2".
        suffix = ""
        If task.NumberOfOutputs > 1 Then
            If task.NumberOfDesired = task.NumberOfOutputs Then
                suffix = ": " & task.DesiredColumns(connection)(outputNumber - 1).DisplayName
            Else
                suffix = ": Output #" & outputNumber
            End If
        End If
        ' IsModel reads m_ProcessingType, so naming must come after the processing type is set
        ' above. A model is named after its task only when ModelPartialIndex is positive;
        ' otherwise it is named "Model" plus the suffix.
        If Me.IsModel Then
            If task.ModelPartialIndex > 0 Then
                Me.m_Name = task.DisplayName & suffix
            Else
                Me.m_Name = "Model" & suffix
            End If
        ElseIf (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support) _
                AndAlso ((Me.m_InternalID = 4) OrElse (Me.m_InternalID = 5)) Then
            Me.m_Name = "Model" & suffix & " Result"
        ElseIf (Me.m_ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support) _
                AndAlso (Me.m_InternalID = 3) Then
            ' If this is a boolean to string column for a classification model
            ' then the name is derived from the common parts of the output columns
            originalName = ""
            ' Each desired display name has "=" plus its encoded source value removed. For
            ' example, "Color=Red" with source value "Red" leaves "Color". If every non-empty
            ' remainder agrees, the name becomes "Output: Color". The first mismatch gives the
            ' plain name "Output" and forces string values, and if no remainder is left the name
            ' is also "Output".
            For count = 0 To task.DesiredColumns.Count - 1
                desiredValue = task.DesiredColumns(connection)(count).DisplayName
                singleOutputName = "=" & task.DesiredColumns(connection)(count).UnaryEncodingSourceValue(True, connection)
                desiredValue = desiredValue.Replace(singleOutputName, "")
                If Not desiredValue = "" Then
                    If originalName = "" Then
                        originalName = desiredValue
                        Me.m_Name = "Output: " & desiredValue
                    ElseIf Not desiredValue = originalName Then
                        Me.m_Name = "Output"
                        Me.m_ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues
                        Exit For
                    End If
                End If
            Next count
            If originalName = "" Then
                Me.m_Name = "Output"
            End If
        Else
            Me.m_Name = task.DisplayName & suffix
        End If
        ' When the name is too long, it is rebuilt from the task display name with the shorter
        ' suffix " #n". This rebuild happens even for columns first named "Model" or "Output".
        If Me.m_Name.Length > 128 Then
            ' Trim name to fit in database field
            If Not (suffix = "") Then
                suffix = " #" & outputNumber
            End If
            Me.m_Name = task.DisplayName & suffix

            ' Example with suffix " #2": the name is cut to 122 characters and given " #2_", 126
            ' in total. If that name is already in the definition, it becomes the 122 characters
            ' plus "_2 #2", then "_3 #2" and so on, until HasColumnName finds it free. Uniqueness
            ' is checked only on this truncation path.
            If (Me.m_Name.Length > 128) Then
                Dim modelName As String = Me.m_Name.Substring(0, 128 - suffix.Length - 3)
                Dim numberRenamed As Integer = 1
                Me.m_Name = modelName & suffix & "_"
                Do While productionDefinition.HasColumnName(Me.m_Name, connection)
                    numberRenamed += 1
                    Me.m_Name = modelName & "_" & numberRenamed & suffix
                Loop
            End If
        End If

        Me.Storage_Add(connection)

        If Me.m_IsValid Then
            ' The task's columns must load before any InitializeSubclasses_ routine reads its
            ' outputs, inputs or desired columns. The internal processing type picks the routine,
            ' and any type other than the four handled ones invalidates the column.
            If task.Storage_LoadColumns(connection) Then
                Select Case internalProcessingType
                    Case clsDPProcessingDefinition.InternalProductionProcessingEnum.None
                        Me.InitializeSubclasses_Normal(task, useProjectWeights, errorMessage, connection)
                    Case clsDPProcessingDefinition.InternalProductionProcessingEnum.Classification
                        Me.InitializeSubclasses_Classification(task, errorMessage, connection)
                    Case clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfChange, clsDPProcessingDefinition.InternalProductionProcessingEnum.ResultOfPercentChange
                        Me.InitializeSubclasses_Prediction(task, internalProcessingType, errorMessage, connection)
                    Case Else
                        Me.m_IsValid = False
                        errorMessage = "Unexpected internal processing type: " & CInt(internalProcessingType)
                End Select
            Else
                Me.m_IsValid = False
                errorMessage = "Could not load basis task columns."
            End If

            ' HandleChange always runs to save the usage, inputs and weights set by the routine
            ' above. Its failure replaces the error message only when nothing failed earlier, so
            ' the first error reported is the one kept.
            If (Not Me.HandleChange(connection)) AndAlso Me.m_IsValid Then
                Me.m_IsValid = False
                errorMessage = "Could not save additional information."
            End If
        End If

        Me.GenerateFailMessage(Me.m_IsValid, MethodBase.GetCurrentMethod, errorMessage)

    End Sub

#End Region

End Class
