Option Strict On
Option Explicit On


Partial Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)

#Region " Member Variables "

    ' DB

    ' Basic info

    ' Columns and parameters are populated within appropriate Load and Store functions within clsDPTaskColumn and clsDPTaskParameter

#End Region

    Public Function HandleWorkUnitCompletion(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' This function is called by a work unit after it completes processing

        ' Perform appropriate processing to see if the task can be completed.

        Dim blnSuccess As Boolean = True
        Dim strErrorMessage As String = ""

        ' Reloads the task from storage first so the decisions below use the stored state rather
        ' than the in-memory copy.
        If Storage_Refresh(connection) Then

            ' Check first for failed or invalidated work units
            If HaveFailedWorkUnits(connection) Then

                ' One or more workunits failed, abort the task now
                If Not SetTaskState(TaskStateEnum.Failed, connection, False) Then
                    ' Failed to update the state
                    blnSuccess = False
                    strErrorMessage = "Could not set task to failed."
                End If

            ElseIf HaveInvalidatedWorkUnits(connection) Then

                ' One or more workunits invalidated, abort the task now
                If Not SetTaskState(TaskStateEnum.Invalidated, connection, False) Then
                    ' Failed to update the state
                    blnSuccess = False
                    strErrorMessage = "Could not set task to invalidated."
                End If

            Else

                If m_TaskState = TaskStateEnum.GarbageCollected Then
                    blnSuccess = False
                    strErrorMessage = "Task already garbage collected."

                ElseIf Not HaveOpenWorkUnits(connection) Then

                    ' A second pass is only ever started from Generated_FirstPass. A task already
                    ' in Generated_SecondPass, or any other state, goes straight to completion, so
                    ' at most two passes run.
                    If m_TaskState = TaskStateEnum.Generated_FirstPass Then

                        If NeedMultiplePasses(connection) Then
                            ' Need to create a 2nd pass for this task
                            ' Set the tasks public overall state to active while the results from the 2nd pass are being computed
                            If SetTaskState(TaskStateEnum.Generated_SecondPass, connection, False) Then
                                ' Generate second pass work units
                                blnSuccess = GenerateWorkUnits(connection)
                            Else
                                blnSuccess = False
                            End If
                        Else
                            ' All passes have been completed for this task
                            ' Handle task completion, which includes creating additional tasks if needed
                            blnSuccess = HandleTaskCompletion(connection)
                        End If
                    Else
                        ' All passes have been completed for this task
                        ' Handle task completion, which includes creating additional tasks if needed
                        blnSuccess = HandleTaskCompletion(connection)
                    End If

                End If
            End If
        Else
            ' Failed to update the values
            blnSuccess = False
            strErrorMessage = "Could not refresh task. May be deleted."
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strErrorMessage, "")

        Return blnSuccess

    End Function

    Public Function HaveFailedWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim blnHaveWorkUnits As Boolean = True
		Dim sqlString As String = clsDPWorkUnit.QueryStringForTaskIDAndStates(CInt(ID), clsDPWorkUnit.WorkUnitStateEnum.Failed, clsDPWorkUnit.WorkUnitStateEnum.Unset)

		' If no query string can be built, this returns True, so the task is treated as having
		' failed work units.
		If sqlString <> "" Then
			blnHaveWorkUnits = g_DBAccess.QueryHasData(sqlString, connection, False, True, Nothing)
		End If

		Return blnHaveWorkUnits

	End Function

	Public Function HaveInvalidatedWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim blnHaveWorkUnits As Boolean = True
		Dim sqlString As String = clsDPWorkUnit.QueryStringForTaskIDAndStates(CInt(ID), clsDPWorkUnit.WorkUnitStateEnum.Invalidated, clsDPWorkUnit.WorkUnitStateEnum.Unset)

		If sqlString <> "" Then
			blnHaveWorkUnits = g_DBAccess.QueryHasData(sqlString, connection, False, True, Nothing)
		End If

		Return blnHaveWorkUnits

	End Function

    Public Function NeedMultiplePasses(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' DataAllocation is only consulted for neural processing tasks. AndAlso skips it
        ' otherwise.
        If IsNeuralProcessing(connection) AndAlso DataAllocation(connection).NeedMultipleTaskPasses Then
            Return True
        Else
            Return False
        End If

    End Function


	Public Function HaveOpenWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim blnHaveWorkUnits As Boolean = True
		Dim sqlString As String = clsDPWorkUnit.QueryStringForTaskIDAndStates(CInt(ID), clsDPWorkUnit.WorkUnitStateEnum.Pending, clsDPWorkUnit.WorkUnitStateEnum.Running)

		' If no query string can be built, this returns True. The task then counts as still open
		' and is not completed.
		If sqlString <> "" Then
			blnHaveWorkUnits = g_DBAccess.QueryHasData(sqlString, connection, False, True, Nothing)
		End If

		Return blnHaveWorkUnits

	End Function

    ''' <summary>
    ''' Runs the same Pending/Running query as HaveOpenWorkUnits, so both functions always return
    ''' the same value.
    ''' </summary>
    Public Function HaveResultsAndPendingWork(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnHaveWorkUnits As Boolean = True
        Dim sqlString As String = clsDPWorkUnit.QueryStringForTaskIDAndStates(CInt(ID), clsDPWorkUnit.WorkUnitStateEnum.Pending, clsDPWorkUnit.WorkUnitStateEnum.Running)

        If sqlString <> "" Then
            blnHaveWorkUnits = g_DBAccess.QueryHasData(sqlString, connection, False, True, Nothing)
        End If

        Return blnHaveWorkUnits

    End Function

    Public Function HaveRunningWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnHaveRunningWorkUnits As Boolean = False
        Dim sqlString As String = clsDPWorkUnit.QueryStringForTaskIDAndStates(CInt(ID), clsDPWorkUnit.WorkUnitStateEnum.Running, clsDPWorkUnit.WorkUnitStateEnum.Unset)

        ' Unlike the other checks, an unbuildable query here yields False.
        If sqlString <> "" Then
            blnHaveRunningWorkUnits = g_DBAccess.QueryHasData(sqlString, connection, False, True, Nothing)
        End If

        Return blnHaveRunningWorkUnits

    End Function

    ''' <summary>
    ''' A task with no output columns can be collected as long as no work unit is running. A failed
    ''' column load blocks collection.
    ''' </summary>
    Public Function CanPerformGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns true if there are no output columns that have results and either have no consumers, or
        '  are not used by the project

        Dim blnCanGarbageCollect As Boolean


        blnCanGarbageCollect = True
        ' Any experiment ID <= 0 is treated as a project task.
        If m_ExperimentID <= 0 Then

            ' Project tasks should never be garbage collected
            blnCanGarbageCollect = False
        Else
            ' Check if any work units are running
            If HaveRunningWorkUnits(connection) Then
                blnCanGarbageCollect = False
            Else
                ' Iterate over the output columns and see if any of them have columns that need their results
                If Storage_LoadColumns(connection, False) Then
                    For Each objColumn In m_OutputColumnsFromAllSubtasks
                        If Not objColumn.CanPerformGarbageCollection(connection) Then
                            blnCanGarbageCollect = False
                            Exit For
                        End If
                    Next
                Else
                    blnCanGarbageCollect = False
                End If
            End If

        End If

        Return blnCanGarbageCollect

    End Function

    ''' <summary>
    ''' Copies the SetAside model statistics of this task onto the model of its source task. It then
    ''' updates that model's project score and marks it ProjectProcessingCompleted. Each step runs
    ''' only if the previous one succeeded.
    ''' </summary>
    Private Function CopyModelStatisticsToSourceTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean
        Dim strMessage As String

        blnSuccess = True
        strMessage = ""

        ' A task without a source task ID cannot copy its statistics, and this is reported as a
        ' failure.
        If m_SourceTaskID > 0 Then

            ' Get a copy of the stats from ourself first
            Dim objSourceModelStats As clsDPModelStatistics
            Dim objTargetModelStats As clsDPModelStatistics
            Const eDataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.SetAside

            Dim objSourceModel As clsDPModel
            Dim objTargetModel As clsDPModel


            objSourceModel = ModelForTask(connection)
            objTargetModel = ModelForSourceTask(connection)

            If objSourceModel IsNot Nothing AndAlso objTargetModel IsNot Nothing Then

                objSourceModelStats = objSourceModel.Statistics(eDataAllocationSet, connection)
                objTargetModelStats = objTargetModel.Statistics(eDataAllocationSet, connection)

                If objSourceModelStats IsNot Nothing AndAlso objTargetModelStats IsNot Nothing Then

                    ' Copy the parameters to the source task
                    If objTargetModelStats.Copy(objSourceModelStats, CopyReasonEnum.CopyValuesBetweenSiblings, connection) Then

                        ' Update the model score in the database
                        If objTargetModel.UpdateProjectScore(False, connection, False) Then
                            ' Change the state of the target model task to ProjectProcessingCompleted
                            If Not objTargetModel.SetState(clsDPModel.ModelStateEnum.ProjectProcessingCompleted, connection, False) Then
                                blnSuccess = False
                                strMessage = "SetState failed."
                            End If
                        Else
                            blnSuccess = False
                            strMessage = "UpdateProjectScore failed."
                        End If
                    Else
                        blnSuccess = False
                        strMessage = "Stats copy failed."
                    End If
                Else
                    If objSourceModelStats Is Nothing Then
                        blnSuccess = False
                        strMessage = "Source stats not found."
                    Else
                        blnSuccess = False
                        strMessage = "Target stats not found."
                    End If
                End If
            Else
                If objSourceModel Is Nothing Then
                    blnSuccess = False
                    strMessage = "Source model not found, task may be deleted."
                Else
                    blnSuccess = False
                    strMessage = "Target model not found, experiment or task may be deleted."
                End If
            End If

        Else
            blnSuccess = False
            strMessage = "Source task ID not set."
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

        Return blnSuccess

    End Function


    Public Function DecreasePriority(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If m_ProcessingPriority > clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low Then

            ' The priority is checked once before taking the lock, to avoid locking when it is
            ' already at Low. It is checked again after the refresh, because the stored value
            ' may differ from the in-memory one. Already at Low returns True with no change.
            If Storage_RequestRecordLockAndRefresh(connection, True, True) Then

                Try
                    If m_ProcessingPriority > clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low Then

                        ' Decrease the importance
                        m_ProcessingPriority = CType(CInt(m_ProcessingPriority) - 1, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)

                        ' HandleChange still runs when UpdateImportance fails. Both failures just
                        ' make the result False.
                        If Not UpdateImportance(connection, True, True) Then
                            blnSuccess = False
                        End If

                        If Not HandleChange(connection) Then
                            blnSuccess = False
                        End If

                    End If
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    ' The record lock is released on every path once it has been obtained,
                    ' including after an exception.
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                blnSuccess = False
            End If
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        Return blnSuccess

    End Function


    ''' <summary>
    ''' Walks the input columns' source tasks recursively to find the project-level equivalent of
    ''' this task. success, errorMessage and pendingProjectInputs are shared ByRef across every
    ''' level, so a failure or a pending input anywhere deep in the chain ends the search. The
    ''' function returns Nothing whenever success ends False or an input is still pending, except
    ''' for a project task, which returns itself.
    ''' </summary>
    Public Function GetProjectTask(ByRef pendingProjectInputs As Boolean, ByRef success As Boolean, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask

        Dim taskWasReplaced As Boolean = False
        Dim objReturnTask As clsDPTask

        objReturnTask = Nothing
        pendingProjectInputs = False

        success = True
        errorMessage = ""

        ' Only an experiment ID of exactly 0 counts as a project task here.
        ' CanPerformGarbageCollection treats every value <= 0 as project.
        If m_ExperimentID = 0 Then
            ' This task is in the project.  Return it.
            objReturnTask = Me
        Else

            If Not Storage_LoadColumns(connection, False) Then
                success = False
                errorMessage = "Could not load input columns."
            Else

                For Each objColumn In m_InputColumns

                    If objColumn.SourceTaskID(connection) > 0 Then
                        Dim sourceTask As clsDPTask
                        sourceTask = Database_TaskForID(objColumn.SourceTaskID(connection), connection)

                        If sourceTask Is Nothing Then
                            success = False
                            errorMessage = "Could not locate input task for " & objColumn.DisplayName(Nothing)
                        Else
                            Dim returnedTask As clsDPTask

                            ' Make a recursive call to this function itself
                            returnedTask = sourceTask.GetProjectTask(pendingProjectInputs, success, errorMessage, connection)

                            If Not success Then
                                ' Error has occurred
                                ' errorMessage should have been populated by the recursive call
                                If errorMessage = "" Then
                                    errorMessage = "GetProjectTask failed."
                                End If
                            ElseIf sourceTask Is returnedTask Then
                                ' Task was not replaced
                                ' No action to take
                            Else
                                taskWasReplaced = True

                                If Not pendingProjectInputs Then
                                    ' If pendingProjectInputs is True then no further action is required
                                    If returnedTask Is Nothing Then
                                        success = False
                                        errorMessage = "Input project task not found for " & objColumn.DisplayName(Nothing)
                                    Else
                                        ' If we get here then the project task for the input column is ready.
                                        ' Now check its state to make sure it's completed.  If it's not completed - yet - then
                                        '   we know that no further action is required.

                                        If returnedTask.TaskState = TaskStateEnum.Failed OrElse returnedTask.TaskState = TaskStateEnum.GarbageCollected OrElse returnedTask.TaskState = TaskStateEnum.Invalidated Then
                                            success = False
                                            errorMessage = "Input project task for " & objColumn.DisplayName(Nothing) & " is " & clsDPTask.TaskStateEnumString(returnedTask.TaskState)
                                        ElseIf Not returnedTask.TaskState = TaskStateEnum.Completed Then
                                            ' Project Task is not yet completed; we don't need to do anything
                                            pendingProjectInputs = True
                                        End If

                                        ' Released only after its state has been read for the
                                        ' checks above.
                                        returnedTask.ReleaseResources()

                                    End If
                                End If

                            End If

                            ' Released on every path once found. When no replacement happened,
                            ' this is the only release.
                            sourceTask.ReleaseResources()

                        End If
                    End If

                    ' Stops at the first failure or pending input. The remaining columns are not
                    ' checked.
                    If Not success OrElse pendingProjectInputs Then
                        Exit For
                    End If

                Next

            End If

            If success AndAlso Not pendingProjectInputs Then

                ' A project copy is built when any input was replaced, and also for neural
                ' processing or input projection tasks even if no input changed. Every other task
                ' is returned as is.
                If taskWasReplaced OrElse Me.IsNeuralProcessing(connection) OrElse Me.IsInputProjection(connection) Then

                    ' Create a seed task
                    Dim objSeedTask As clsDPTask
                    objSeedTask = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.None, "", True, connection, False, True, Nothing, Nothing, SpecialCaseTypeEnum.None, 0)

                    If taskWasReplaced Then
                        If Not objSeedTask.ReplaceInputsWithProjectInputs(connection) Then
                            success = False
                            errorMessage = "ReplaceInputsWithProjectInputs failed."
                        End If
                    End If

                    If Not success Then
                        ' No action to take
                    Else
                        Dim intTaskIDToUse As Integer = 0

                        ' See whether an identical task already exists
                        ' This steps also adds the Task to the DB if it doesn't yet exist

                        If objSeedTask.Storage_AddIfUniqueVariation(0, connection, intTaskIDToUse, True, 0) Then
                            ' Unique Variation found
                            ' Note that intTaskIDToUse will either be the ID of an existing task that is identical
                            '  to objSeedTask, or will be the ID of objSeedTask
                            If intTaskIDToUse > 0 Then
                                objReturnTask = Database_TaskForID(intTaskIDToUse, connection)
                            ElseIf objSeedTask.ID > 0 Then
                                objReturnTask = objSeedTask
                            Else
                                ' This code should never be reached; something went wrong
                                success = False
                                errorMessage = "Failed to add project task."
                            End If
                        Else
                            success = False
                            errorMessage = "Task Storage_AddIfUniqueVariation failed."
                        End If

                    End If

                Else
                    ' Project inputs are the same as inputs to this task
                    objReturnTask = Me
                End If
            End If

        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")

        Return objReturnTask

    End Function


    Public Function IncreasePriority(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If m_ProcessingPriority < clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory Then

            ' The same double check as in DecreasePriority applies, against Mandatory. Already at
            ' Mandatory returns True with no change.
            If Storage_RequestRecordLockAndRefresh(connection, True, True) Then


                Try
                    If m_ProcessingPriority < clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory Then

                        ' Increase the importance
                        m_ProcessingPriority = CType(CInt(m_ProcessingPriority) + 1, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)

                        If Not UpdateImportance(connection, True, True) Then
                            blnSuccess = False
                        End If

                        If Not HandleChange(connection) Then
                            blnSuccess = False
                        End If
                    End If

                Catch ex As Exception
                    blnSuccess = False
                Finally
                    ' The record lock is released on every path once it has been obtained.
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                blnSuccess = False
            End If

        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        Return blnSuccess


    End Function

    ''' <summary>
    ''' Rewrites each input column that has a source task so it points at the matching column of
    ''' that source's project task. Processing stops at the first failure.
    ''' </summary>
    Public Function ReplaceInputsWithProjectInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String = ""

        blnSuccess = True

        For Each objColumn In m_InputColumns
            If objColumn.SourceTaskID(connection) > 0 Then

                Dim objSourceTask As clsDPTask
                objSourceTask = Database_TaskForID(objColumn.SourceTaskID(connection), connection)

                If objSourceTask Is Nothing Then
                    blnSuccess = False
                    strErrorMessage = "Could not locate input task for " & objColumn.DisplayName(Nothing)
                Else
                    Dim objTaskForColumn As clsDPTask
                    Dim blnPendingProjectInputs As Boolean = False
                    ' GetProjectTask resets blnSuccess to True before it starts, so the result of
                    ' the previous column does not carry over.
                    objTaskForColumn = objSourceTask.GetProjectTask(blnPendingProjectInputs, blnSuccess, strErrorMessage, connection)

                    If Not blnSuccess Then
                        ' error message should have been populated by recursive function
                        If strErrorMessage = "" Then
                            strErrorMessage = "GetProjectTask failed."
                        End If
                    ElseIf blnPendingProjectInputs Then
                        blnSuccess = False
                        strErrorMessage = "Task has input pending project inputs."
                    ElseIf objTaskForColumn Is Nothing OrElse objSourceTask Is objTaskForColumn Then
                        ' Task doesn't need to be replaced; do nothing
                    Else
                        ' First, get the output index of the source task to use as a project input
                        Dim intOutputIndex As Integer

                        ' The project input is matched by position: the column's index among the
                        ' source task's outputs is looked up, and the column ID at that same index
                        ' in the project task is used. This relies on both tasks listing their
                        ' outputs in the same order.
                        intOutputIndex = objSourceTask.OutputIndexOfExperimentColumnID(CInt(objColumn.ExperimentColumnID), connection)
                        If intOutputIndex = -1 Then
                            blnSuccess = False
                            strErrorMessage = "Could not locate input column ID in its source task."
                            objTaskForColumn.ReleaseResources()
                            objSourceTask.ReleaseResources()
                            Exit For
                        Else
                            Dim intColumnIDToUse As Integer

                            intColumnIDToUse = objTaskForColumn.ExperimentColumnIDAtIndex(intOutputIndex, connection)
                            If intColumnIDToUse > 0 Then
                                blnSuccess = objColumn.SetExperimentColumnID(intColumnIDToUse, connection)
                            Else
                                blnSuccess = False
                                strErrorMessage = "Could not locate column to use as project input."
                            End If

                        End If

                        objTaskForColumn.ReleaseResources()

                    End If

                    objSourceTask.ReleaseResources()

                End If
            End If

            If Not blnSuccess Then
                ' Error has occurred
                Exit For
            End If
        Next

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strErrorMessage, "")

        Return blnSuccess


    End Function

	''' <summary>
	''' Returns True when the task simply cannot be collected yet. False only means an error
	''' occurred.
	''' </summary>
	Public Function RequestGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		' Returns true if no errors occurred

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String = ""

        blnSuccess = True

		Try

			If CanPerformGarbageCollection(connection) Then

				' Change the state of this task to GarbageCollected
				blnSuccess = SetTaskState(TaskStateEnum.GarbageCollected, connection, False)

                If blnSuccess Then
					' Load the columns to determine if there are any columns that can be garbage collected
					If Storage_LoadColumns(connection, False) Then
						' Every column is attempted even after one fails. The last failure decides
						' the message.
						For Each objColumn In m_OutputColumnsFromAllSubtasks
							If Not objColumn.RequestGarbageCollection(connection) Then
								blnSuccess = False
								strErrorMessage = "Column.RequestGarbageCollection failed."
							End If
						Next
					Else
						blnSuccess = False
						strErrorMessage = "LoadColumns failed."
					End If
                End If
            End If

        Catch ex As Exception
            blnSuccess = False
            strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strErrorMessage, "")

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Builds this task's parameter list from the processing list item and fills in
    ''' auto-initialized values. It refuses to run on a task that already has parameters loaded.
    ''' </summary>
    Protected Function SetParametersToDefault(ByVal listItem As clsDPProcessingListItem, ByVal conditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass, Optional ByVal deferAddToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Note: Do not call this sub directly; use clsDPProcessingListItemTaskProcessing.InitializeTask instead
        ' The list item, processing definition, parameters, columns, etc. can only be loaded for a task in processing

        Dim blnSuccess As Boolean
        Dim eNeuralLearning As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum
        Dim intTrainingIterations As Integer
        Dim dblInitialWeights As Double
        Dim dblInitialSmoothing As Double

        blnSuccess = True

        ' Make sure that the priority for this task is set to unused
        m_ProcessingPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused

        ' Returns False, without loading anything, when there is no list item or no processing
        ' definition.
        If listItem Is Nothing OrElse m_ProcessingDefinitionID <= 0 Then
            blnSuccess = False
            Exit Function
        End If

        ' Make sure the parameters for this task are empty
        If m_Parameters IsNot Nothing AndAlso m_Parameters.Count > 0 Then
            ' This function should never be called when parameters have already been loaded from the database
            blnSuccess = False
            Exit Function
        End If

		Try

			If Not Storage_LoadProcessingDefinition(True, connection) Then blnSuccess = False : Exit Try

            If Not SetParametersToDefault_HandleConditions(listItem, conditionInformation, connection) Then blnSuccess = False : Exit Try

            ' Initialize values
            ' These values are used to initialize-from-training-set
            intTrainingIterations = 0
            dblInitialWeights = 0
            dblInitialSmoothing = 0
            eNeuralLearning = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Unset

            ' Load the parameters return from the processing list Item object
            ' But don't load the ones marked UseParamForResults = False
            m_Parameters = New List(Of clsDPTaskParameter)

            For Each objListParameter In listItem.Parameters(connection)
                ' Parameters whose use-for-task flag is off are skipped entirely.
                If objListParameter.m_UseForTask Then
                    If objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.Priority) Then
                        ' Priority becomes the task's priority and is not stored as a
                        ' task parameter.
                        m_ProcessingPriority = CType(CInt(objListParameter.InitialValue), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)
                    Else
                        ' All other parameters get added to our thing
                        m_Parameters.Add(New clsDPTaskParameter(CInt(ID), objListParameter, deferAddToDatabase, connection))
                        If objListParameter.OptimizableType(Nothing) = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized Then
                            ' This parameter gets initialized here.  Do this now.
                            ' This doesn't require processing, since the task already exists with a column
                            ' What are the possible values?
                            If objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionParamA) Then
                                ' With one input, parameter A takes the training standard
                                ' deviation of that input. With two inputs, it takes the second
                                ' input's. Any other input count fails.
                                If NumberOfInputs(connection) = 1 Then
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionParamA), m_InputColumns(0).Statistics_StandardDeviation(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing), Nothing) Then
                                        blnSuccess = False
                                    End If
                                ElseIf NumberOfInputs(connection) = 2 Then
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionParamA), m_InputColumns(1).Statistics_StandardDeviation(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing), Nothing) Then
                                        blnSuccess = False
                                    End If
                                Else
                                    blnSuccess = False
                                End If

                            ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionParamB) Then
                                ' Parameter B is only defined for a single input, where it takes
                                ' that input's training mean.
                                If NumberOfInputs(connection) = 1 Then
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionParamB), m_InputColumns(0).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection), Nothing) Then
                                        blnSuccess = False
                                    End If
                                Else
                                    blnSuccess = False
                                End If
                            Else
                                ' Ridge Regression weights get set later in SetParametersToDefault_InitialWeights
                                If objListParameter.Name(connection).Contains(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RidgeRegressionWeight)) Then
                                ElseIf objListParameter.Name(connection).Contains(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MomentumStepSize_Prefix)) Then
                                    ' Momentum gets set later (just below)
                                ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing) Then
                                    ' Smoothing gets set later (SetParametersToDefault_InitialSmoothing, below)
                                ElseIf objListParameter.Name(connection).Contains(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.BiasWeight)) Then
                                ElseIf objListParameter.Name(connection).Contains(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix)) Then
                                    ' Number of nodes set to approximately half the number of inputs
                                    If NumberOfInputs(connection) > 1 Then
                                        If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix), CDbl(Math.Ceiling(NumberOfInputs(connection) / 2)), connection) Then
                                            blnSuccess = False
                                        End If
                                    Else
                                        blnSuccess = False
                                    End If
                                ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfProjectionOutputs) Then
                                    ' Projection outputs, like PEs, start at about half the number of inputs
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfProjectionOutputs), CDbl(Math.Ceiling(NumberOfInputs(connection) / 2)), connection) Then blnSuccess = False
                                ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue) Then
                                    ' Value comparisons need the mean (NeedMean): the target starts at the first input's training mean
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetValue), m_InputColumns(0).Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection), connection) Then blnSuccess = False
                                ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset) Then
                                    ' Near and soft comparisons need the deviation (NeedStandardDeviation): the offset starts at the first input's training standard deviation
                                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TargetOffset), m_InputColumns(0).Statistics_StandardDeviation(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing), connection) Then blnSuccess = False
                                Else
                                    ' Unknown optimizable auto-initialized parameter
                                    blnSuccess = False

                                    GenerateMessage("Unknown auto-initialize parameter: " & objListParameter.Name(connection), clsDPMessage.MessageSeverity.Severity_Debug_Error, True)
                                End If
                            End If
                        End If

                        ' Load the values for the neural parameters
                        ' These values are used to initialize-from-training-set
                        If objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochs) Then
                            ' Iterations
                            intTrainingIterations = CInt(objListParameter.InitialValue)
                        ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.RadBasFuncWgtFactor) Then
                            ' Initial Weights
                            dblInitialWeights = objListParameter.InitialValue
                        ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNTypicalSmoothing) Then
                            ' Typical smoothing, from which the initial PNN smoothing is computed
                            dblInitialSmoothing = objListParameter.InitialValue
                        ElseIf objListParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule) Then
                            ' Neural Learning Rule
                            eNeuralLearning = CType(CInt(objListParameter.InitialValue), clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum)
                        End If
                    End If
                End If
            Next

            If blnSuccess Then
                ' Initialize the weights and smoothing factor
                If intTrainingIterations > 0 Then

                    ' An explicit nonzero weight factor from the list item is kept as given.
                    If dblInitialWeights = 0 Then
                        ' Initialize based on training set
                        Dim intRows As Integer
                        intRows = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False, Nothing, connection, 0)
                        If intRows > 0 Then
                            ' The default weight factor is three times the cube root of the
                            ' training row count. For example, 1000 rows give 3 × 10 = 30, and 8
                            ' rows give 3 × 2 = 6. With no training rows it stays 0 and is still
                            ' passed on below.
                            dblInitialWeights = Math.Pow(intRows, (1 / 3)) * 3
                        End If
                    End If

                    If Not SetParametersToDefault_InitialWeights(dblInitialWeights, connection) Then blnSuccess = False
                End If

                ' Smoothing is only initialized when the list item gives a positive starting
                ' value.
                If dblInitialSmoothing > 0 Then
                    ' Initialize from training set
                    If Not SetParametersToDefault_InitialSmoothing(dblInitialSmoothing, connection) Then blnSuccess = False
                End If

                If eNeuralLearning = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch OrElse eNeuralLearning = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then
                    ' Set momentum
                    ' Momentum should decrease for every layer, based on the iterations
                    For intIteration As Integer = 1 To intTrainingIterations + 1
                        Dim dblValue As Double
                        dblValue = Math.Pow(0.1, intIteration - 1)
                        If eNeuralLearning = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then
                            ' Lower by 100X if online momentum
                            dblValue = dblValue * 0.01
                        End If
                        If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MomentumStepSize_Prefix) & CType(intIteration, String), dblValue, connection) Then
                            blnSuccess = False
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            blnSuccess = False

		End Try

		If blnSuccess Then
			' The display name is only refreshed when one is already set and everything above
			' succeeded.
			If m_DisplayName <> "" Then
				' Update the display name, in case the source task has been changed
				blnSuccess = UpdateDisplayName(connection)
			End If
		End If

		Return blnSuccess

    End Function

	''' <summary>
	''' PNN networks are adjusted through the smoothing value and all other neural types through the
	''' weights ratio. Non-neural tasks are left unchanged and return True.
	''' </summary>
	Public Function SetParametersToDefault_AdjustForNewInputs(ByVal previousSamplesToWeightsRatio As Double, ByVal previousTypicalSmoothing As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		' The input parameters are based on the existing training set, prior to the change in the number of inputs
		' Note: Do not call this sub directly; use clsDPProcessingListItemTaskProcessing.InitializeTask instead

		Dim blnSuccess As Boolean = True

		If Me.IsNeuralProcessing(Nothing) Then
			If InternalNeuralNetworkType(Nothing) = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
				If Not SetParametersToDefault_InitialSmoothing(previousTypicalSmoothing, connection) Then
					blnSuccess = False
				End If
			Else
				If Not SetParametersToDefault_InitialWeights(previousSamplesToWeightsRatio, connection) Then
					blnSuccess = False
				End If
			End If
		End If

		Return blnSuccess

	End Function

End Class
