' Sets up and uses the database storage for tasks: it declares the Tasks table's columns, indices
' and foreign keys, copies the task's fields into a data wrapper for saving, saves the task's
' child column and parameter lists, and builds SQL text that selects tasks. The Storage_Verify
' overrides and Storage_Write_ClassSpecific override clsDPObject members, so the base class
' decides when they run. Every column filled in Storage_Write_ClassSpecific is declared in
' Storage_VerifyTable_ClassSpecific, so the two lists must change together. The child writers
' stamp each item with this task's current ID before saving it, so the task's ID must already be
' set for the link to be right. The shared query builders only return strings and run nothing
' themselves.
#Region "Imports"


#End Region

Partial Class clsDPTask
	Inherits clsDPObject
	Implements IComparable(Of clsDPTask)

#Region "Class-Specific Methods"

	''' <summary>
	''' Verifies and creates indices for the database table
	''' </summary>
	''' <param name="errorMessage">Output parameter allowing caller to understand why method failed</param>
	''' <param name="connection">Already open DB connection to benefit from during verification</param>
	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		' success starts True and is handed by reference to every verify call below; all of the
		' calls run even after one has failed, and whatever value is left at the end is returned.
		Dim success As Boolean = True

		' Each call gives an index number and ten column slots in key order, with empty strings
		' filling the slots that index does not use; this one leads with experiment, then state,
		' then output score.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ExperimentID, s_TaskState, s_ImprovementOutputScore, "", "", "", "", "", "", "")
		' Index 2 does not start with the experiment, so it serves lookups that filter on the
		' propagated and pending flags across all experiments.
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ScorePropagated, s_ImportanceUpdatePending, "", "", "", "", "", "", "", "")

		' Leads with the source task, so it serves lookups of child tasks by variation key without
		' parameters and by state.
		Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_SourceTaskID, s_TaskVariationKeyNoParameters, s_TaskState, "", "", "", "", "", "", "")

		Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, s_TaskVariationKey, s_ExperimentID, s_ProjectID, "", "", "", "", "", "", "")

		Database_VerifyIndexWithCheck(success, 5, Storage_TableName, connection, errorMessage, s_TaskVariationKeyNoParameters, s_ExperimentID, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 6, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ProcessingStartTime, "", "", "", "", "", "", "", "")

		Database_VerifyIndexWithCheck(success, 7, Storage_TableName, connection, errorMessage, s_ExperimentID, s_SourceTaskID, s_Importance, "", "", "", "", "", "", "")
		' The six columns of index 10 are, in the same order, the ones filtered in
		' QueryStringForCanBeEvolvedForExperimentID, with the output score last to match its ORDER
		' BY; keep the two aligned when changing either.
		Database_VerifyIndexWithCheck(success, 10, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ProcessingClass, s_ModelPartialIndex,
			s_TaskState, s_LastEmptyEvolutionInputChecksum, s_ImprovementOutputScore, "", "", "", "")

		' Index 11 adds the last complete evolution time ahead of the output score on the
		' experiment, partial index and state prefix.
		Database_VerifyIndexWithCheck(success, 11, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ModelPartialIndex, s_TaskState, s_LastCompleteEvolutionTime, s_ImprovementOutputScore, "", "", "", "", "")

		Database_VerifyIndexWithCheck(success, 12, Storage_TableName, connection, errorMessage, s_SourceTaskID, s_TaskState, s_RawImportance, "", "", "", "", "", "", "")
		' Experiment, state and best-model flag are the three columns filtered by
		' QueryStringForBestTaskFromBestOverallModelForExperiment.
		Database_VerifyIndexWithCheck(success, 13, Storage_TableName, connection, errorMessage, s_ExperimentID, s_TaskState, s_IsBestTaskForBestModelSourceTask, "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 14, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ModelPartialIndex, s_TaskState, s_RawImportance, "", "", "", "", "", "")

		' Leads with the pending flag and update time, so tasks waiting for an importance update
		' can be found in time order without naming an experiment.
		Database_VerifyIndexWithCheck(success, 15, Storage_TableName, connection, errorMessage, s_ImportanceUpdatePending, s_LastImportanceUpdateTime, s_Importance, "", "", "", "", "", "", "")

		Database_VerifyIndexWithCheck(success, 16, Storage_TableName, connection, errorMessage, s_ExperimentID, s_SourceTaskID, s_TaskState, s_EvolutionType, "", "", "", "", "", "")
		' Experiment plus special case type covers QueryStringForExperimentID when it leaves out
		' Potential tasks.
		Database_VerifyIndexWithCheck(success, 17, Storage_TableName, connection, errorMessage, s_ExperimentID, s_SpecialCaseType, "", "", "", "", "", "", "", "")
		' Its first five columns are the ones filtered in
		' QueryStringForBestTaskVariationKeyNoParameters, followed by the full variation key.
		Database_VerifyIndexWithCheck(success, 18, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ProcessingClass, s_ModelPartialIndex, s_TaskState, s_ProcessingDefinitionID, s_TaskVariationKey, "", "", "", "")
		Database_VerifyIndexWithCheck(success, 19, Storage_TableName, connection, errorMessage, s_SourceTaskID, s_TaskState, s_ProcessingClass, "", "", "", "", "", "", "")
		' Matches the three columns filtered by
		' QueryStringForBestTaskForTestingUnderusedInputsForExperiment.
		Database_VerifyIndexWithCheck(success, 20, Storage_TableName, connection, errorMessage, s_ExperimentID, s_TaskState, s_IsBestTaskForTestingUnderusedInputs, "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 21, Storage_TableName, connection, errorMessage, s_SourceTaskID, s_ImportanceUpdatePending, s_LastImportanceUpdateTime, "", "", "", "", "", "", "")

		' Experiment, display name and special case type are the columns
		' QueryStringForDisplayNameInExperiment filters on.
		Database_VerifyIndexWithCheck(success, 22, Storage_TableName, connection, errorMessage, s_ExperimentID, s_DisplayName, s_SpecialCaseType, "", "", "", "", "", "", "")


		Return success

	End Function

	''' <summary>
	''' Verify that constant relationship for the table exist in the database.  Create new ones if necessary.
	''' </summary>
	''' <param name="errorMessage">Output parameter. Empty if relationships were successfully verified, error message if unsuccessful</param>
	''' <param name="connection">Already open DB connection to benefit from during verification</param>
	''' <returns>TRUE if successful, FALSE otherwise</returns>
	Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String,
	  ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

		Dim success As Boolean = True

		' Task rows point to Experiments.ID through ExperimentID and to ProcessingDefinitions.ID
		' through ProcessingDefinitionID; the links differ only in the first action argument,
		' Cascade for experiments and NoAction for processing definitions.
		Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExperimentID,
			"Experiments", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
		Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProcessingDefinitionID,
								"ProcessingDefinitions", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

		' Both relationship calls run regardless of the first one's outcome, and the combined flag
		' is returned.
		Return success

	End Function

	''' <summary>
	''' This method is called during class Initialization to create the database table for this class if it doesn't
	''' exist, and make sure that required schema changes are added to the table.  Also updates the table description dataset and
	''' SQL command objects for reading/writing the table data.
	''' </summary>
	''' <param name="success">Set to False if an error occurs, otherwise unchanged</param>
	''' <param name="connection">Already open DB connection to benefit from during verification</param>
	''' <param name="errorMessage">Allows caller to determine why method failed</param>
	''' <param name="tableChanged">Set to True if table is created, or schema changes are made, otherwise unchanged</param>
	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean,
	 ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

		'ID column automatically added
		'CreationDate column automatically added
		'LastModificationDate column automatically added
		Storage_VerifyColumn_Integer(success, connection, s_ExperimentID, errorMessage, tableChanged, 0, False)
		' Each call adds its column when it is absent and then sets tableChanged; integer columns
		' default to 0, and the trailing False is passed the same way for every integer and string
		' column here.
		Storage_VerifyColumn_Integer(success, connection, s_ProjectID, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_TaskState, errorMessage, tableChanged, 0, False)
		' String columns are sized to MAX_TASKKEY_LENGTH, the same limit
		' Storage_Write_ClassSpecific passes to SetStringValue, so written text fits the column.
		Storage_VerifyColumn_String(success, connection, s_DisplayName, MAX_TASKKEY_LENGTH, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Double(success, connection, s_Importance, errorMessage, tableChanged, 0D)
		Storage_VerifyColumn_Double(success, connection, s_RawImportance, errorMessage, tableChanged, 0D)
		Storage_VerifyColumn_String(success, connection, s_ImportanceBasisString, MAX_TASKKEY_LENGTH, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Boolean(success, connection, s_ImportanceUpdatePending, errorMessage, tableChanged, False)
		Storage_VerifyColumn_Integer(success, connection, s_ImprovementInputDeclineCount, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Double(success, connection, s_ImprovementInputScore, errorMessage, tableChanged, 0D)
		Storage_VerifyColumn_Double(success, connection, s_ImprovementOutputScore, errorMessage, tableChanged, 0D)
		Storage_VerifyColumn_Boolean(success, connection, s_ImprovementIsBaseModel, errorMessage, tableChanged, False)
		Storage_VerifyColumn_Boolean(success, connection, s_ScorePropagated, errorMessage, tableChanged, False)
		Storage_VerifyColumn_Integer(success, connection, s_SourceTaskID, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_ModelPartialIndex, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Boolean(success, connection, s_IsBestTaskForImprovingCombinedModel, errorMessage, tableChanged, False)
		Storage_VerifyColumn_Boolean(success, connection, s_IsBestTaskForBestModelSourceTask, errorMessage, tableChanged, False)
		Storage_VerifyColumn_Boolean(success, connection, s_IsBestTaskForTestingUnderusedInputs, errorMessage, tableChanged, False)
		' Both variation key columns hold values computed at write time by TaskVariationKey rather
		' than stored fields.
		Storage_VerifyColumn_String(success, connection, s_TaskVariationKey, MAX_TASKKEY_LENGTH, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_String(success, connection, s_TaskVariationKeyNoParameters, MAX_TASKKEY_LENGTH, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Integer(success, connection, s_ProcessingListItemID, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_ProcessingDefinitionID, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_ProcessingPriority, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_SpecialCaseType, errorMessage, tableChanged, 0, False)
		' Date columns default to #1/1/1900# instead of a null, so readers see that date for a
		' time that was never set.
		Storage_VerifyColumn_Date(success, connection, s_ProcessingStartTime, errorMessage, tableChanged, #1/1/1900#)
		Storage_VerifyColumn_Date(success, connection, s_ProcessingEndTime, errorMessage, tableChanged, #1/1/1900#)
		Storage_VerifyColumn_Date(success, connection, s_LastCompleteEvolutionTime, errorMessage, tableChanged, #1/1/1900#)
		Storage_VerifyColumn_Date(success, connection, s_LastImportanceUpdateTime, errorMessage, tableChanged, #1/1/1900#)
		Storage_VerifyColumn_Integer(success, connection, s_LastEmptyEvolutionInputChecksum, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_ProcessingClass, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_EvolutionType, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_String(success, connection, s_EvolutionDescription, MAX_TASKKEY_LENGTH, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Integer(success, connection, s_EvolutionTasksGenerated, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Double(success, connection, s_SampleBasedPercentageGain, errorMessage, tableChanged, 0D)

	End Sub

	''' <summary>
	''' Provides a data wrapper object that can be used to update the class's database
	''' table with data from the class, in an automated way, when called by generic
	''' private/protected class method. Only needs to be overridden by a derived class
	''' if automated table write via the generic private/protected class method is actually used
	''' </summary>
	''' <param name="dataWrapper">Wrapper object to be updated for inserting a new record,
	''' and ready to be used for updating an existing record</param>
	''' <returns>TRUE if successful, FALSE if an error occurred</returns>
	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
		' Nothing below changes success, so this method always returns True.
		Dim success As Boolean = True

		With dataWrapper
			' ExperimentID and SourceTaskID, the two columns that link to other rows, are the only
			' ones set with the extra True argument, whose meaning is defined by
			' clsDPDataSetWrapper.Value.
			.Value(s_ExperimentID, True) = m_ExperimentID

			.Value(s_ProjectID) = m_ProjectID
			.Value(s_TaskState) = m_TaskState
			' SetStringValue takes the MAX_TASKKEY_LENGTH limit so the text matches the width the
			' column was created with.
			.SetStringValue(s_DisplayName, m_DisplayName, clsDPTask.MAX_TASKKEY_LENGTH)
			.Value(s_Importance) = m_Importance
			.Value(s_RawImportance) = m_RawImportance
			.SetStringValue(s_ImportanceBasisString, m_ImportanceBasisString, clsDPTask.MAX_TASKKEY_LENGTH)
			.Value(s_ImportanceUpdatePending) = m_ImportanceUpdatePending
			.Value(s_ImprovementInputDeclineCount) = m_ImprovementInputDeclineCount
			.Value(s_ImprovementInputScore) = m_ImprovementInputScore
			.Value(s_ImprovementOutputScore) = m_ImprovementOutputScore
			.Value(s_ImprovementIsBaseModel) = m_ImprovementIsBaseModel
			.Value(s_ScorePropagated) = m_ScorePropagated
			.Value(s_SourceTaskID, True) = m_SourceTaskID
			.Value(s_ModelPartialIndex) = m_ModelPartialIndex
			.Value(s_IsBestTaskForImprovingCombinedModel) = m_IsBestTaskForImprovingCombinedModel
			.Value(s_IsBestTaskForBestModelSourceTask) = m_IsBestTaskForBestModelSourceTask
			.Value(s_IsBestTaskForTestingUnderusedInputs) = m_IsBestTaskForTestingUnderusedInputs
			' The full key (True) and the key without parameters (False) are worked out from the
			' task's current state using the wrapper's own connection, so both keys reflect the
			' task as it is being saved.
			.SetStringValue(s_TaskVariationKey, Me.TaskVariationKey(True, .Connection), clsDPTask.MAX_TASKKEY_LENGTH)
			.SetStringValue(s_TaskVariationKeyNoParameters, Me.TaskVariationKey(False, .Connection), clsDPTask.MAX_TASKKEY_LENGTH)
			.Value(s_ProcessingListItemID) = m_ProcessingListItemID
			.Value(s_ProcessingDefinitionID) = m_ProcessingDefinitionID
			.Value(s_ProcessingPriority) = m_ProcessingPriority
			.Value(s_SpecialCaseType) = m_SpecialCaseType
			.Value(s_ProcessingStartTime) = m_ProcessingStartTime
			.Value(s_ProcessingEndTime) = m_ProcessingEndTime
			.Value(s_LastCompleteEvolutionTime) = m_LastCompleteEvolutionTime
			.Value(s_LastImportanceUpdateTime) = m_LastImportanceUpdateTime
			.Value(s_LastEmptyEvolutionInputChecksum) = m_LastEmptyEvolutionInputChecksum
			.Value(s_ProcessingClass) = m_ProcessingClass
			.Value(s_EvolutionType) = m_EvolutionType
			.SetStringValue(s_EvolutionDescription, m_EvolutionDescription, clsDPTask.MAX_TASKKEY_LENGTH)
			.Value(s_EvolutionTasksGenerated) = m_EvolutionTasksGenerated
			.Value(s_SampleBasedPercentageGain) = m_SampleBasedPercentageGain

		End With

		' Failures within the wrapper are not detected here; the caller only ever sees True.
		Return success

	End Function

	''' <summary>
	''' Since InputColumns, DesiredColumns, and OutputColumns are lists of objects that
	''' can change without the class knowing it, need a specialized full database write
	''' routine for the class that calls the generic write methods of the lists' objects
	''' </summary>
	''' <returns>True if write was successful for all items</returns>
	Public Function Storage_WriteColumns(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		' Returns True without writing anything when any of the three lists is Nothing, so an
		' unloaded task saves no columns.
		Dim success As Boolean = True

		If m_InputColumns IsNot Nothing AndAlso m_DesiredColumns IsNot Nothing AndAlso m_OutputColumnsFromAllSubtasks IsNot Nothing Then

			'Write any unsaved changes
			For Each colInput As clsDPTaskColumn In m_InputColumns
				' Each column is given this task's ID before its own write, so the row it saves
				' links back to this task even when it was created before the task had an ID.
				colInput.TaskID = ID
				If Not colInput.Storage_Write(connection) Then
					success = False
					' The input loop stops at its first failed write, while the desired and output
					' loops below write every remaining item and only record the failure.
					Exit For
				End If
			Next

			For Each colDesired As clsDPTaskColumn In m_DesiredColumns
				colDesired.TaskID = ID
				If Not colDesired.Storage_Write(connection) Then
					success = False
				End If
			Next

			' Output columns gathered from all subtasks are saved under this task's ID as well.
			For Each colOutputAllSubtasks As clsDPTaskColumn In m_OutputColumnsFromAllSubtasks
				colOutputAllSubtasks.TaskID = ID
				If Not colOutputAllSubtasks.Storage_Write(connection) Then
					success = False
				End If
			Next

		End If

		Return success

	End Function

	''' <summary>
	''' Since Parameters is a collection of objects that
	''' can change without the class knowing it, need a specialized full database write
	''' routine for the class that calls the generic write methods of the list's objects
	''' </summary>
	''' <returns>True if write was successful for all items</returns>
	Public Function Storage_WriteParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		' Unlike Storage_WriteColumns, a missing list here counts as a failure instead of a
		' success.
		If m_Parameters IsNot Nothing Then

			'Write any unsaved changes
			For Each colParameter As clsDPTaskParameter In m_Parameters
				' Parameters are stamped with the task ID, as the columns are, and the loop stops
				' at the first parameter that fails to save.
				colParameter.TaskID = ID
				If Not colParameter.Storage_Write(connection) Then
					success = False
					Exit For
				End If
			Next
		Else

			success = False

		End If

		Return success

	End Function

	''' <summary>
	''' Builds a combo column for ProcessingClass whose integer values display through
	''' ProcessingClassEnumString.
	''' </summary>
	Public Shared Function ComboColumnForProcessingClass() As clsNDComboColumn
		Dim colProcessingClass As New clsNDComboColumn(s_ProcessingClass, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
		' The bounds 0 to 3 are fixed here, so a processing class added outside that range will
		' not appear in the combo until this loop is widened.
		For intProcessingClass As Integer = 0 To 3
			colProcessingClass.AddComboValue(intProcessingClass, ProcessingClassEnumString(intProcessingClass))
		Next
		Return colProcessingClass
	End Function

	''' <summary>
	''' Builds a combo column for TaskState in the same way, using TaskStateEnumString for the
	''' labels.
	''' </summary>
	Public Shared Function ComboColumnForState() As clsNDComboColumn
		Dim colState As New clsNDComboColumn(s_TaskState, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
		' States 0 to 10 are listed; a state numbered outside that range gets no combo entry.
		For intState As Integer = 0 To 10
			colState.AddComboValue(intState, TaskStateEnumString(intState))
		Next
		Return colState
	End Function


	''' <summary>
	''' Returns SQL that selects the tasks of one experiment flagged as best for the best model's
	''' source task.
	''' </summary>
	Public Shared Function QueryStringForBestTaskFromBestOverallModelForExperiment(experimentID As Integer) As String

		Dim strQueryString As String
        ' TaskState < NeverProcessTask keeps every state numbered below NeverProcessTask, so this
        ' depends on the enum's order; DatabaseValue_IsTrue is appended directly after the column
        ' name, so it supplies the comparison as well as the value. For experimentID 7 the first
        ' condition reads "(<ExperimentID> = 7)".
        strQueryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.NeverProcessTask & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestTaskForBestModelSourceTask, False) & g_DBAccess.DatabaseValue_IsTrue & ")"

        Return strQueryString

	End Function

	''' <summary>
	''' Same filter shape as the query above, but tests the flag for improving the combined model.
	''' </summary>
	Public Shared Function QueryStringForBestTaskForImprovingCombinedModel(experimentID As Integer) As String

		Dim strQueryString As String

        strQueryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.NeverProcessTask & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestTaskForImprovingCombinedModel, False) & g_DBAccess.DatabaseValue_IsTrue & ")"

        Return strQueryString

    End Function

    ''' <summary>
    ''' Same shape again, testing the flag for testing underused inputs.
    ''' </summary>
    Public Shared Function QueryStringForBestTaskForTestingUnderusedInputsForExperiment(experimentID As Integer) As String

        Dim strQueryString As String

        strQueryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.NeverProcessTask & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestTaskForTestingUnderusedInputs, False) & g_DBAccess.DatabaseValue_IsTrue & ")"

        Return strQueryString

    End Function

    ''' <summary>
    ''' Returns SQL that gives one row per variation key without parameters, with the highest output
    ''' score among successful tasks matching the experiment, processing class, partial model index
    ''' and processing definition.
    ''' </summary>
    Public Shared Function QueryStringForBestTaskVariationKeyNoParameters(experimentID As Integer, processingClass As ProcessingClassEnum, procDefID As Integer, partialModelIndex As Integer, maxRecords As Integer) As String

		Dim strQueryString As String

		strQueryString = "SELECT "
		' For maxRecords 5 this yields "SELECT  TOP 5 " ahead of the column list; zero or a
		' negative value leaves out TOP and returns every group.
		If maxRecords > 0 Then
			strQueryString = strQueryString & " TOP " & maxRecords & " "
		End If

		strQueryString = strQueryString & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskVariationKeyNoParameters, False)
		strQueryString = strQueryString & ", MAX(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementOutputScore, False) & ") AS MaxScore"

		strQueryString = strQueryString & " FROM Tasks"
        ' processingClass is concatenated as its integer value, and only tasks in the
        ' RanSuccessfully state count toward a key's score.
        strQueryString = strQueryString & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingClass, False) & " = " & processingClass & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) & " = " & partialModelIndex & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " = " & TaskStateEnum.RanSuccessfully & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDefinitionID, False) & " = " & procDefID & ")"

		' Grouping on the key lets MAX pick the best score per key, exposed as MaxScore for the
		' ordering below.
		strQueryString = strQueryString & " GROUP BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskVariationKeyNoParameters, False)

		' The ordering is added only with TOP, so the limited rows are the highest scoring keys;
		' without a limit the groups come back in no set order.
		If maxRecords > 0 Then
			strQueryString = strQueryString & " ORDER BY MaxScore DESC"
		End If

		Return strQueryString

	End Function

	''' <summary>
	''' Returns SQL that selects successful tasks of one experiment, processing class and partial
	''' index that have a positive output score and can still be evolved with the given input list.
	''' </summary>
	Public Shared Function QueryStringForCanBeEvolvedForExperimentID(experimentID As Integer, processingClass As ProcessingClassEnum, partialModelIndex As Integer, inputListChecksum As Integer, maxRecords As Integer) As String

		Dim strQueryString As String

		' As above, a positive maxRecords adds TOP and a later ORDER BY; zero returns all matching
		' rows unordered.
		If maxRecords > 0 Then
			strQueryString = "SELECT TOP " & maxRecords & " * FROM Tasks"
		Else
			strQueryString = "SELECT * FROM Tasks"
		End If

        ' Tasks whose LastEmptyEvolutionInputChecksum equals inputListChecksum are left out, so a
        ' task whose last empty evolution used that same input list is not offered again; e.g.
        ' checksum 42 drops rows that stored 42.
        strQueryString = strQueryString & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingClass, False) & " = " & processingClass & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) & " = " & partialModelIndex & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " = " & TaskStateEnum.RanSuccessfully & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastEmptyEvolutionInputChecksum, False) & " <> " & inputListChecksum & ")" &
         " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementOutputScore, False) & " > 0)"

		' Sorting by output score descending makes TOP keep the best scoring tasks.
		If maxRecords > 0 Then
			strQueryString = strQueryString & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementOutputScore, False) & " DESC"
		End If

		Return strQueryString

	End Function

	''' <summary>
	''' Returns SQL that selects the tasks in one experiment with an exact display name, or an empty
	''' string when the inputs cannot form a query.
	''' </summary>
	Public Shared Function QueryStringForDisplayNameInExperiment(experimentID As Integer, displayName As String, Optional excludeNeuralPotentialTasks As Boolean = False) As String

		Dim strQueryString As String

		' Both a positive experiment ID and a non-empty name are required; callers must check for
		' the empty string before running the result.
		If experimentID > 0 AndAlso displayName <> "" Then
			' Single quotes in the name are doubled for the SQL literal, so a'b becomes 'a''b'.
			strQueryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" &
			 " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, False) & " = '" & displayName.Replace("'", "''") & "')"

			' Tasks of the Potential special case type are left out only when this is
			' asked for.
			If excludeNeuralPotentialTasks Then
				strQueryString = strQueryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SpecialCaseType, False) & " <> " & SpecialCaseTypeEnum.Potential & ")"
			End If

		Else
			' Signals to the caller that no query was built.
			strQueryString = ""
		End If

		Return strQueryString

	End Function

    ''' <summary>
    ''' Returns SQL that selects every task of one experiment, with no ordering.
    ''' </summary>
    Public Shared Function QueryStringForExperimentID(experimentID As Integer, Optional excludeNeuralPotentialTasks As Boolean = False) As String

        Dim strQueryString As String

        strQueryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")"

        ' With the default False, tasks of every special case type are returned, Potential ones
        ' included.
        If excludeNeuralPotentialTasks Then
            strQueryString = strQueryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SpecialCaseType, False) & " <> " & SpecialCaseTypeEnum.Potential & ")"
        End If

        Return strQueryString

    End Function

#End Region

End Class
