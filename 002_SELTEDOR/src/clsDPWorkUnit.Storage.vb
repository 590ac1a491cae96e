' Binds a work unit to its database row and to the calculation engine it inherits from. The
' calculation hooks hand inputs, outputs, parameters and lagged values through to the processing
' data held in m_Data and the loaded task. Storage_InitializeData must run before those hooks,
' because it loads the task and then builds m_Data from it. The Storage_ methods read, write and
' verify the work unit table, its indexes and its links to tasks, processing definitions and
' computers. The shared functions build SQL text for scheduling, monitoring, display and lookup
' queries on work units joined to their tasks.
Imports System.Reflection

Partial Friend Class clsDPWorkUnit
    Inherits clsDPCalculationObject

#Region "Class Variables"

#End Region

#Region "Data Storage"

    'Persisted fields


    'Local fields

#End Region

#Region "Column Name Constants (Child's then Parent's)"

    'Child

#End Region

#Region "Calculation -  Must be reflected in clsDPWorkUnitIndexes too!!"

    Protected Overrides Function CalcData_InputValueIsNull(inputIndex As Integer) As Boolean
        ' Asks the processing data about the current row, so m_Data must already exist from
        ' Storage_InitializeData.
        Return m_Data.CurrentInputValueIsNull(inputIndex)
    End Function

    Protected Overrides Function CalcData_InternalProcessingType() As clsDPProcessingDefinition.InternalProcessingEnum
        Return InternalProcessingType()
    End Function

    Protected Overrides Function CalcData_NumberOfInputs() As Integer
        Return NumberOfInputs()
    End Function

    Protected Overrides Function CalcData_NumberOfOutputs() As Integer
        Return NumberOfOutputs()
    End Function

    Protected Overrides Function CalcData_SetOutputsToNull() As Boolean
        ' The result from the processing data is passed back unchanged, so the engine sees whether
        ' clearing the outputs worked.
        Return m_Data.SetOutputsToNull()
    End Function

    Protected Overrides Function CalcData_SetOutputValue(inputIndex As Integer, value As Double) As Boolean
        ' A non-finite result does not blank just one slot; it clears every output. For example, a
        ' value of 1/0 at index 2 sets outputs 0, 1 and 2 to null, not only index 2.
        If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then
            Return CalcData_SetOutputsToNull()
        Else
            ' Only finite values reach storage, so downstream readers never see NaN or infinity in
            ' an output.
            Return m_Data.SetOutputValue(inputIndex, value)
        End If

    End Function

    Public Overrides Function CalcData_ParameterValue(parameterName As String, Optional valueIfNotAvailable As Double = 0.0) As Double
        ' Public so that code outside the class hierarchy can read parameters; a missing parameter
        ' returns valueIfNotAvailable, which defaults to 0.
        Return ParameterValue(parameterName, valueIfNotAvailable)
    End Function

    Protected Overrides Function CalcData_TemporalBufferValue(lag As Integer) As Double
        ' The lag indexes m_TemporalBuffer directly; a lag outside the buffer's bounds is not
        ' checked here.
        Return m_TemporalBuffer(lag)
    End Function

    Protected Overrides Function CalcData_TemporalBufferValueIsNull(lag As Integer) As Boolean
        ' Double.MaxValue is the marker for an empty buffer slot, so a real value equal to
        ' Double.MaxValue would also read as null.
        Return m_TemporalBuffer(lag) = Double.MaxValue
    End Function

    Public Overrides Function CalcData_TemporalLag() As Integer
        ' With no task loaded there is no temporal buffer size, so the lag is reported as zero.
        If m_Task IsNot Nothing Then
            Return m_Task.TemporalBufferSize()
        Else : Return 0
        End If
    End Function


#End Region

#Region "Storage"

    ''' <summary>
    ''' Builds the processing data lazily and only once. When m_Data already exists the method
    ''' returns True without reloading, even if includeSourceTree differs from the first call.
    ''' </summary>
    Public Function Storage_InitializeData(Optional includeSourceTree As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        success = True

        If m_Data Is Nothing Then
            ' The task has to be loaded first because the processing data is constructed from
            ' m_Task and m_SubtaskNumber.
            If Storage_LoadTask(connection) Then
                m_Data = New clsDPProcessingData(m_Task, m_SubtaskNumber, True, includeSourceTree, connection)
                ' Success depends on whether the new processing data reports itself valid. m_Data
                ' is kept even when it is invalid, so a later call will not rebuild it.
                success = m_Data.IsValid
            Else
                success = False

            End If


        End If
        Return success
    End Function

    ''' <summary>
    ''' Loads the processing definition once and caches it. When loadParameters is set, its
    ''' parameters are loaded again on every call, even when the definition was already cached.
    ''' </summary>
    Protected Function Storage_LoadProcessingDefinition(Optional loadParameters As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        success = True

        ' An ID of zero or below means no definition is assigned, and that counts as failure.
        If m_ProcessingDefinitionID > 0 Then

            If m_ProcessingDefinition Is Nothing Then
                m_ProcessingDefinition = modDPDatabase.Database_ProcessingDefinitionForID(m_ProcessingDefinitionID, connection)
                ' Marks the definition as fetched by this object rather than supplied from
                ' outside; other code can use the flag to tell the two apart.
                m_ProcessingDefinitionLoadedLocally = True
            End If
            If m_ProcessingDefinition IsNot Nothing Then
                If loadParameters Then
                    If Not m_ProcessingDefinition.Storage_LoadParameters(connection) Then success = False
                End If
            Else
                success = False
            End If
        Else
            success = False
        End If
        ' Called on every path; the success flag is passed in so the fail message is produced only
        ' when something failed.
        GenerateFailMessage(success, "Storage_LoadProcDef", "", "")

        Return success
    End Function

    ''' <summary>
    ''' Returns True straight away when a task is already attached, even if m_TaskID is zero. A load
    ''' is attempted only when m_Task is Nothing and m_TaskID is positive.
    ''' </summary>
    Protected Function Storage_LoadTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean
        success = True

        Dim failReason As String
        failReason = ""

        If m_Task Is Nothing Then

            If m_TaskID > 0 Then
                If m_Task Is Nothing Then
                    m_Task = modDPDatabase.Database_TaskForID(m_TaskID, connection)
                    m_TaskLoadedLocally = True
                    ' A lookup that returns Nothing fails without a reason string, so only a
                    ' missing ID produces a specific message.
                    success = m_Task IsNot Nothing

                End If
            Else
                success = False
                failReason = "Work unit task ID not set."

            End If
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), failReason, "")

        Return success
    End Function

    ''' <summary>
    ''' Copies each persisted column from the data row into its field; the column set must stay
    ''' matched with Storage_Write_ClassSpecific and Storage_VerifyTable_ClassSpecific.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean
        success = True

        m_TaskID = dataWrapper(s_TaskID, False)
        m_SubtaskNumber = dataWrapper(s_SubtaskNumber, False)


        m_DisplayName = dataWrapper(s_DisplayName, False)
        m_State = dataWrapper(s_State, False)

        m_ProcessingDefinitionID = dataWrapper(s_ProcessingDefinitionID, False)
        m_SpecialProcessingType = dataWrapper(s_SpecialProcessingType, False)


        m_PercentComplete_Database = dataWrapper(s_PercentComplete, False)
        m_LastStatusUpdate_Database = dataWrapper(s_LastStatusUpdate, False)

        m_ComputerID = dataWrapper(s_ComputerID, False)

        m_FailCount = dataWrapper(s_FailCount, False)


        'Update below so can separate local and db
        m_PercentComplete_Local = m_PercentComplete_Database
        m_LastStatusUpdate_Local = m_LastStatusUpdate_Database

        Return success
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Each call adds to the shared success flag, so a failure on one index is not undone by the
    ''' checks that follow. The empty strings fill unused column slots, and the numbers 1 to 4 tell
    ''' the indexes apart.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean
        success = True

        modDPDatabase.Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_State, s_SpecialProcessingType, "", "", "", "", "", "", "", "")
        modDPDatabase.Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_State, s_LastStatusUpdate, "", "", "", "", "", "", "", "")
        modDPDatabase.Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_TaskID, s_State, "", "", "", "", "", "", "", "")
        ' Index 4 includes the row ID after state and computer, so rows for one computer in one
        ' state can be read in ID order.
        modDPDatabase.Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, s_State, s_ComputerID, s_ID, "", "", "", "", "", "", "")

        Return success
    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean
        success = True

        ' The task link is the only one given a Cascade action; the processing definition and
        ' computer links use NoAction for both.
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_TaskID, "Tasks", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProcessingDefinitionID, "ProcessingDefinitions", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        modDPDatabase.Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ComputerID, "Computers", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success
    End Function

    ''' <summary>
    ''' Declares each column's type, default and size; adding a persisted field means adding a
    ''' column here and in the read and write methods.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        'Child

        Storage_VerifyColumn_Integer(success, connection, s_TaskID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_SubtaskNumber, errorMessage, tableChanged, 0, False)
        ' The 255 length here matches the limit applied to the display name in
        ' Storage_Write_ClassSpecific.
        Storage_VerifyColumn_String(success, connection, s_DisplayName, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged, 0, False)

        Storage_VerifyColumn_Integer(success, connection, s_ProcessingDefinitionID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_SpecialProcessingType, errorMessage, tableChanged, 0, False)

        Storage_VerifyColumn_Double(success, connection, s_PercentComplete, errorMessage, tableChanged, 0.0)
        Storage_VerifyColumn_Date(success, connection, s_LastStatusUpdate, errorMessage, tableChanged, #12/30/1899#)

        Storage_VerifyColumn_Integer(success, connection, s_ComputerID, errorMessage, tableChanged, 0, False)

        Storage_VerifyColumn_Integer(success, connection, s_FailCount, errorMessage, tableChanged, 0, False)
    End Sub

    ''' <summary>
    ''' Writes only the _Database copies of progress and status time, so a local change reaches the
    ''' row only after it is copied into those fields.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean
        success = True

        dataWrapper(s_TaskID, False) = m_TaskID
        dataWrapper(s_SubtaskNumber, False) = m_SubtaskNumber

        ' The display name goes through SetStringValue with the same 255 limit as its column, so a
        ' longer name cannot overrun the column width.
        dataWrapper.SetStringValue(s_DisplayName, m_DisplayName, 255)
        dataWrapper(s_State, False) = m_State

        dataWrapper(s_ProcessingDefinitionID, False) = m_ProcessingDefinitionID
        dataWrapper(s_SpecialProcessingType, False) = m_SpecialProcessingType

        dataWrapper(s_PercentComplete, False) = m_PercentComplete_Database
        dataWrapper(s_LastStatusUpdate, False) = m_LastStatusUpdate_Database

        ' ComputerID is the only column written with True as the second index argument.
        dataWrapper(s_ComputerID, True) = m_ComputerID

        dataWrapper(s_FailCount, False) = m_FailCount

        Return success
    End Function

    ''' <summary>
    ''' Builds a drop-down column for the special processing type from integer codes 0 to 5 and
    ''' their label strings. A code above 5 would get no entry unless the loop bound is raised.
    ''' </summary>
    Public Shared Function ComboColumnForSpecialProcessingState_Accelerator() As clsNDComboColumn
        ComboColumnForSpecialProcessingState_Accelerator = New clsNDComboColumn(s_SpecialProcessingType, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        ' The bound of 5 must stay in step with the codes that
        ' SpecialProcessingTypeEnumString_Accelerator can label.
        For i As Integer = 0 To 5
            ComboColumnForSpecialProcessingState_Accelerator.AddComboValue(i, SpecialProcessingTypeEnumString_Accelerator(i))

        Next

        Return ComboColumnForSpecialProcessingState_Accelerator
    End Function


    ''' <summary>
    ''' Builds the same kind of integer drop-down for work unit state, with codes 0 to 5 labelled by
    ''' WorkUnitStateEnumString.
    ''' </summary>
    Public Shared Function ComboColumnForState() As clsNDComboColumn
        ComboColumnForState = New clsNDComboColumn(s_State, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        For i As Integer = 0 To 5
            ComboColumnForState.AddComboValue(i, clsDPWorkUnit.WorkUnitStateEnumString(i))

        Next

        Return ComboColumnForState
    End Function

    ''' <summary>
    ''' Lists up to WORKUNITS_ACTIVE_ANALYSIS work units that are ready or running, joined to their
    ''' task. Position is a row number ranked by task importance, highest first.
    ''' </summary>
    Public Shared Function QueryStringForActiveAnalysis(Optional projectID As Integer = 0, Optional experimentID As Integer = 0) As String

        ' Every select column except the last passes True, and the last passes False just before
        ' FROM. Keep that pattern when adding or moving columns.
        QueryStringForActiveAnalysis = "SELECT TOP " & WORKUNITS_ACTIVE_ANALYSIS & " " & "ROW_NUMBER() OVER (ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC) AS [Position]," & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SourceTaskID", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ModelPartialIndex", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionType", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SpecialCaseType", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & _
            " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & _
            ") WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.ReadyToRun & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.Running & "))"

        ' An experiment filter takes precedence over a project filter; when both IDs are zero, no
        ' extra filter is added.
        If experimentID <> 0 Then
            QueryStringForActiveAnalysis &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & _
                " = " & experimentID & ")"
        ElseIf projectID <> 0 Then
            ' The project filter also requires the task to be running or scheduled to run. The
            ' experiment filter does not add that condition.
            QueryStringForActiveAnalysis &= " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
                " = " & clsDPTask.TaskStateEnum.Running & ")"
            QueryStringForActiveAnalysis &= " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
                " = " & clsDPTask.TaskStateEnum.Scheduled_Run & "))"

            QueryStringForActiveAnalysis &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ProjectID", False) & _
                " = " & projectID & ")"
        End If
        ' Rows are sorted by higher state values first, then by importance. For a given state
        ' value, a more important task comes first.
        QueryStringForActiveAnalysis &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " DESC, " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC"

    End Function


    ''' <summary>
    ''' Selects full work unit rows that are ready to run and whose task is running or scheduled to
    ''' run, with the most important task first. The optional filters are each added with AND.
    ''' </summary>
    Public Shared Function QueryStringForAvailableWork(Optional experimentID As Integer = 0, Optional processingClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.NumberOfClasses, _
                                                       Optional excludePartialModels As Boolean = False, Optional excludeAcceleratorPrefered As Boolean = False) As String

        QueryStringForAvailableWork = "SELECT WorkUnits.* FROM (WorkUnits INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & _
            " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ")" & _
            " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & WorkUnitStateEnum.ReadyToRun & ") AND ((" & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
            " = " & clsDPTask.TaskStateEnum.Running & ")" & _
            " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
            " = " & clsDPTask.TaskStateEnum.Scheduled_Run & "))"

        ' A positive experimentID matches that experiment, a negative one matches tasks with no
        ' experiment, and zero adds no experiment filter. For example, -1 returns only unassigned
        ' tasks.
        If experimentID > 0 Then
            QueryStringForAvailableWork &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & _
                " = " & experimentID & ")"
        ElseIf experimentID < 0 Then
            QueryStringForAvailableWork &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & " IS NULL)"
        End If

        ' NumberOfClasses is not a real class; it is the default that means no processing class
        ' filter.
        If processingClass <> clsDPTask.ProcessingClassEnum.NumberOfClasses Then
            QueryStringForAvailableWork &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", False) & _
                " = " & processingClass & ")"
        End If

        If excludePartialModels Then
            ' A ModelPartialIndex of 0 keeps only tasks that are not partial models.
            QueryStringForAvailableWork &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ModelPartialIndex", False) & _
                " = 0)"
        End If

        If excludeAcceleratorPrefered Then
            ' Drops units whose special processing type is Prefer_Accel; units with any other type
            ' still qualify.
            QueryStringForAvailableWork &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SpecialProcessingType, False) & _
                " <> " & clsDPWorkUnit.SpecialProcessingTypeEnum.Prefer_Accel & ")"
        End If


        QueryStringForAvailableWork &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC"

    End Function

    ''' <summary>
    ''' Finds running work units whose last status update is older than the cutoff. For example, a
    ''' database time of 10:00 with 15 minutes gives a cutoff of 9:45, so a unit last updated at
    ''' 9:40 is returned.
    ''' </summary>
    Public Shared Function QueryStringForDelinquent_Minutes(currentDatabaseTime As DateTime, Optional delinquentMinutes As Integer = DELINQUENT_MINUTES) As String

        QueryStringForDelinquent_Minutes = "SELECT * FROM WorkUnits WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.Running & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusUpdate, False) & _
            " < " & modDPGlobals.g_DBAccess.DatabaseValue_Date(currentDatabaseTime.AddMinutes(-delinquentMinutes), True) & ")"

    End Function

    ''' <summary>
    ''' Returns every running work unit with no time cutoff, sorted by last status update in
    ''' ascending order, so the unit updated longest ago comes first.
    ''' </summary>
    Public Shared Function QueryStringForDelinquent_Oldest(currentDatabaseTime As DateTime) As String

        QueryStringForDelinquent_Oldest = "SELECT * FROM WorkUnits WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.Running & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusUpdate, False)

    End Function

    Public Shared Function QueryStringForDisplay(Optional projectID As Integer = 0, Optional experimentID As Integer = 0) As String
        ' Builds the grid of up to 1000 ready or running units. The first argument of each column
        ' is its caption, passed through unchanged.
        QueryStringForDisplay = "SELECT TOP 1000 " & "ROW_NUMBER() OVER (ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC) AS [Position]," & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("ID", Storage_TableNameConst, s_ID, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Task Name", Storage_TableNameConst, s_DisplayName, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Importance@F3", "Tasks", "Importance", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Processing Class", "Tasks", "EvolutionClass", True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery(s_State, Storage_TableNameConst, s_State, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Accelerator", Storage_TableNameConst, s_SpecialProcessingType, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Percent Complete@P0", Storage_TableNameConst, s_PercentComplete, Engine_InNDMode())

        If Engine_InNDMode() Then
            ' This column is added only in that mode and passes False, since it is then the last
            ' column before FROM.
            QueryStringForDisplay &= clsDPDatabaseAccess.ConstructColumnNameForQuery("ND:Importance Basis", "Tasks", "ImportanceBasisString", False)
        End If

        QueryStringForDisplay &= " FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & _
            " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & _
            ") WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.ReadyToRun & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.Running & "))"

        ' The filters work as in QueryStringForActiveAnalysis: the experiment filter wins, and the
        ' project filter also requires a running or scheduled task.
        If experimentID <> 0 Then
            QueryStringForDisplay &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & _
                " = " & experimentID & ")"

        ElseIf projectID <> 0 Then
            QueryStringForDisplay &= " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
                " = " & clsDPTask.TaskStateEnum.Running & ")"
            QueryStringForDisplay &= " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
                " = " & clsDPTask.TaskStateEnum.Scheduled_Run & "))"

            QueryStringForDisplay &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ProjectID", False) & _
                " = " & projectID & ")"

        End If

        QueryStringForDisplay &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " DESC, " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC"
    End Function

    ''' <summary>
    ''' Unlike QueryStringForAvailableWork, an experimentID of zero here matches tasks with no
    ''' experiment instead of skipping the filter. The state filter defaults to Running.
    ''' </summary>
    Public Shared Function QueryStringForExperimentID(experimentID As Integer, Optional workUnitState As WorkUnitStateEnum = WorkUnitStateEnum.Running, Optional countOnly As Boolean = False, _
                                                      Optional highestNeuralFullOnly As Boolean = False, Optional baseModelOnly As Boolean = False) As String

        QueryStringForExperimentID = "SELECT "
        ' With countOnly, the query returns one number instead of rows.
        If countOnly Then
            QueryStringForExperimentID &= "COUNT(*)"
        Else
            QueryStringForExperimentID &= "WorkUnits.*"
        End If

        QueryStringForExperimentID &= " FROM (WorkUnits INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & _
            " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ")" & _
            " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & workUnitState & ") AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
            " = " & clsDPTask.TaskStateEnum.Running & ")" & _
            " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & _
            " = " & clsDPTask.TaskStateEnum.Scheduled_Run & "))"

        If experimentID = 0 Then
            QueryStringForExperimentID &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & " IS NULL)"
        Else
            QueryStringForExperimentID &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & _
                " = " & experimentID & ")"
        End If

        ' Excludes NeuralTrained tasks and partial models, and sorts by percent complete, highest
        ' first. Without this flag the query has no ORDER BY.
        If highestNeuralFullOnly Then
            QueryStringForExperimentID &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", False) & _
                " <> " & clsDPTask.ProcessingClassEnum.NeuralTrained & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ModelPartialIndex", False) & _
                " = 0)"
            ' baseModelOnly only has an effect together with highestNeuralFullOnly. It keeps
            ' pipeline run tasks that have no source task, where SourceTaskID is zero or negative.
            If baseModelOnly Then
                QueryStringForExperimentID &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SourceTaskID", False) & _
                " <= 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SpecialCaseType", False) & " = " & clsDPTask.SpecialCaseTypeEnum.PipelineRun & ")"
            End If

            QueryStringForExperimentID &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PercentComplete, False) & " DESC"
        End If
    End Function

    ''' <summary>
    ''' Matches ready or running units for one experiment without checking task state, so units
    ''' whose task is not running or scheduled are still returned.
    ''' </summary>
    Public Shared Function QueryStringForExperimentIDInWorkQueue(experimentID As Integer) As String
        QueryStringForExperimentIDInWorkQueue = "SELECT WorkUnits.* FROM (WorkUnits INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & _
            " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ")" & _
            " WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.ReadyToRun & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & _
            " = " & WorkUnitStateEnum.Running & ")) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ExperimentID", False) & _
            " = " & experimentID & ")"

    End Function


    ''' <summary>
    ''' Returns the single row with this ID, or no rows if none exists.
    ''' </summary>
    Public Shared Function QueryStringForID(workUnitID As Integer) As String
        QueryStringForID = "SELECT * FROM WorkUnits WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & _
            " = " & workUnitID & ")"
    End Function

#End Region

End Class
