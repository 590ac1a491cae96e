Imports System.ServiceProcess

Partial Friend Class clsDPExperiment
    Inherits clsDPObject

#Region " Class Variables "

    ' These members can only be updated by executing a sql update command from within this class.


    ' These variables are only used for reporting

    ' These variables are only used for task reporting.


#End Region

#Region " Read-Only Properties "

    Public Function UpdateNeuralPotentialRatio() As Boolean

        ' i) This function will determine the lowest NeuralPotentialRatio for the experiment that
        ' has a value greater than zero.  If this function finds a value that differs from
        ' our current value, it will update the experiment.
        ' ii) This is a VERY time consuming function.
        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        ' Skip the update when the last one was too recent.
        If m_NeuralPotentialRatioUpdateTime = #1/1/1900# OrElse g_DBAccess.GetDatabaseTime().Subtract(m_NeuralPotentialRatioUpdateTime).TotalSeconds > 15 Then

            Dim connection As clsDPDatabaseConnectionWrapper = Nothing
            Dim blnShouldClose As Boolean = False
            If Database_OpenConnectionIfNeeded(connection, blnShouldClose) = True Then
                Try
                    Dim columnList As List(Of clsDPExperimentColumn)
                    columnList = Me.Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.LookupOnly_InputOrPreprocessingOutput, 0, 0, 0, connection)

                    If columnList Is Nothing Then
                        blnSuccess = False
                        strMessage = "Could not load experiment columns."
                        Exit Try
                    End If

                    ' At least 20 columns are needed before any work is done, and more than 20
                    ' positive ratios are needed before the stored value changes.
                    If columnList.Count < 20 Then
                        ' Too early to bother with.
                        Exit Try
                    End If
                    Dim intValidCount As Integer = 0
                    ' Double.MaxValue means no positive ratio has been seen yet, and ratios of
                    ' zero or less are ignored. Ratios 0, 0.4 and 0.2 give a minimum of 0.2 from 2
                    ' valid columns.
                    Dim dblCurrent As Double = Double.MaxValue
                    For Each objColumn As clsDPExperimentColumn In columnList
                        Dim dblTemp As Double = objColumn.NeuralPotentialRatio(connection)
                        If dblTemp > 0 Then
                            intValidCount += 1
                            If dblTemp < dblCurrent Then
                                dblCurrent = dblTemp
                            End If
                        End If
                    Next

                    If intValidCount > 20 AndAlso dblCurrent < Double.MaxValue Then
                        ' Even when the ratio is unchanged, the lock is taken to store a new
                        ' update time, so the 15-second check restarts for every reader of the
                        ' record.
                        If dblCurrent = m_NeuralPotentialRatio Then
                            ' No change.
                            ' Update the Update time so no one gets trigger-happy.
                            If Storage_RequestRecordLockAndRefresh(connection) Then
                                Try
                                    m_NeuralPotentialRatioUpdateTime = g_DBAccess.GetDatabaseTime(connection)

                                    blnSuccess = HandleChange(connection)
                                Catch objException As Exception
                                    blnSuccess = False
                                    strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "HandleChange", "")
                                Finally
                                    Storage_ReleaseRecordLock(connection)
                                End Try
                            Else
                                blnSuccess = False
                                strMessage = "Could not get record lock."
                            End If

                        Else
                            ' A new column is the best column.
                            If Storage_RequestRecordLockAndRefresh(connection) Then
                                Try
                                    m_NeuralPotentialRatio = dblCurrent
                                    m_NeuralPotentialRatioUpdateTime = g_DBAccess.GetDatabaseTime(connection)

                                    blnSuccess = HandleChange(connection)
                                Catch objException As Exception
                                    blnSuccess = False
                                    strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "HandleChange", "")
                                Finally
                                    Storage_ReleaseRecordLock(connection)
                                End Try
                            Else
                                blnSuccess = False
                                strMessage = "Could not get record lock."
                            End If

                            ' Every column is rescored only when the minimum has changed. A
                            ' failure on one column is recorded and the loop continues with the
                            ' rest.
                            For Each objColumn As clsDPExperimentColumn In columnList
                                If objColumn.UpdateScore(connection, False, False, Me) = False Then
                                    ' Unable to update this input.
                                    ' Report the error and continue.
                                    blnSuccess = False
                                    strMessage = "Could not update input score."
                                End If
                            Next
                        End If
                    End If
                Catch objException As Exception
                    blnSuccess = False
                    strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "connection", "")
                Finally
                    Database_CloseConnectionIfNeeded(connection, blnShouldClose)
                    connection = Nothing
                End Try
            Else
                blnSuccess = False
                strMessage = "Could not get connection."
            End If
        End If

        ' This is reached on every path, including the throttled skip, where success is True.
        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

#End Region

#Region " Task Generation "

    ''' <summary>
    ''' This runs after the experiment is saved, because each new column is constructed with the
    ''' experiment ID.
    ''' </summary>
    Protected Function CreateExperimentColumnsFromProjectColumns(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' After the experiment has been saved, this function will configure the experiment's
        ' columns based on the raw project data tables.

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        ' Only the clean external-data table is used, and an ID of 0 or less means none was found.
        Dim lngDataTableID As Integer = Database_ProjectDataTableIDForProjectID(m_ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)
        If lngDataTableID > 0 Then

            ' Get the state of the raw data tables.  We need these to configure the initial
            ' experiment columns
            Dim intRawDataTableState As clsDPProjectDataTable.DataTableStateEnum = Database_ProjectDataTableStateForID(lngDataTableID, connection)

            ' Set the state for the experiment columns.
            Dim intExperimentColumnState As clsDPExperimentColumn.ColumnStateEnum = clsDPExperimentColumn.ColumnStateEnum.Unavailable
            ' Columns are marked ValuesAvailable only when the data table is in the CleanData
            ' state. Any other state leaves them Unavailable.
            If intRawDataTableState = clsDPProjectDataTable.DataTableStateEnum.CleanData Then
                intExperimentColumnState = clsDPExperimentColumn.ColumnStateEnum.ValuesAvailable
            End If

            Dim strSQL As String = clsDPProjectColumn.QueryStringForProjectDataTableID(lngDataTableID, clsDPProjectColumn.UsageTypeEnum.Unset)

            If strSQL <> "" Then
                Dim objDS As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQL, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                If objDS Is Nothing = False Then
                    Try
                        ' An empty result is a failure, because an experiment needs at least one
                        ' column.
                        If objDS.EOF = True Then
                            blnSuccess = False
                            strMessage = "Project data table #" & lngDataTableID & " not found."
                        Else
                            While objDS.EOF = False AndAlso blnSuccess = True
                                Dim objProjectColumn As New clsDPProjectColumn(objDS)
                                Dim objExperimentColumn As New clsDPExperimentColumn(CInt(ID), objProjectColumn, intExperimentColumnState, connection)

                                objDS.MoveNext()

                            End While

                        End If
                    Catch objException As Exception
                        blnSuccess = False
                        strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "", "")
                    Finally
                        ' The dataset is closed even when a row throws, and the exception ends the
                        ' loop.
                        objDS.Close()
                        objDS = Nothing
                    End Try
                Else
                    blnSuccess = False
                    strMessage = "Could not get data wrapper for project data table #" & lngDataTableID
                End If
            Else
                blnSuccess = False
                strMessage = "Could not get sql to access project data table #" & lngDataTableID
            End If
        Else
            blnSuccess = False
            strMessage = "Could not locate raw project data table for project #" & m_ProjectID
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Expected to run once per processing thread pass. It only evolves existing tasks, and it does
    ''' so only while the experiment is in the Processing state after a refresh.
    ''' </summary>
    Public Function ExpandTasks_EvolveTasks(ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' We expect this procedure to be called only once each time through the processing thread.
        ' This procedure will evolve tasks that already exist.
        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        Dim strStep As String = "init"
        Try

            ' This code is being executed before the refresh.
            m_BestModelIDDuringEvolution = 0

            strStep = "refresh/update"
            ' While the experiment is processing, refresh the experiment and the condition information before generating
            ' more tasks.
            If Storage_Refresh(connection) = True AndAlso UpdateConditionInformation(False, connection) = True Then
                If m_State = ExperimentStateEnum.Processing Then

                    ' Evolve existing tasks if we can.
                    Dim strStatusText As String = ""
                    threadController.SetStatusText("Evolve " & Name, strStatusText)

                    strStep = "CanCreate"
                    ' Evolve tasks with results
                    If threadController.StopRequested(False) = False AndAlso ExpandTasks_CanCreateNewTasks() = True Then
                        strStep = "EvolveWithResults"
                        If ExpandTasks_EvolveTasksWithResults(threadController, tasksAdded, connection) = False Then
                            blnSuccess = False
                            strMessage = "ExpandTasks_EvolveTasksWithResults failed."
                        End If
                    End If

                    strStep = "UpdateBest"
                    ' This was moved to before the partial model combination generation to help
                    ' ensure the best partial models/step calculation/time series method
                    ' combination is used to generate partial models for the best group models.
                    If ExpandTasks_UpdateBestModelFlags(threadController, connection) = False Then
                        blnSuccess = False
                        strMessage = "ExpandTasks_UpdateBestModelFlags failed."
                    End If

                    strStep = "CanCreate2"
                    ' If we can use partial models, and we still have processing time, then try to
                    ' create partial model combinations.
                    If ExpandTasks_CanCreateNewTasks() = True Then
                        If CanUsePartialModels(connection) = True Then
                            strStep = "GenCombo"
                            ' 3. Generate partial model combination task.
                            If ExpandTasks_GeneratePartialModelCombinationTask(connection) = False Then
                                blnSuccess = False
                                strMessage = "GeneratePartialModelCombinationTask failed."
                            End If
                        End If
                    End If

                    threadController.SetStatusText(strStatusText)
                End If
            Else
                blnSuccess = False
                strMessage = "Storage or condition load failed."
            End If
        Catch objException As System.Exception

            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "outer:" & strStep, "")
        End Try

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Builds the base model and projections for an experiment without tasks. Otherwise it builds
    ''' tasks from the current inputs, and only while the experiment is Processing after a refresh.
    ''' </summary>
    Public Function ExpandTasks_GenerateTasks(ByRef performedWork As Boolean, ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        Try
            ' While the experiment is processing, refresh the experiment and the condition information before generating
            ' more tasks.
            If Storage_Refresh(connection) = True AndAlso UpdateConditionInformation(False, connection) = True Then
                If m_State = ExperimentStateEnum.Processing Then
                    Dim blnGenerateTasksForExistingInputs As Boolean = False

                    ' if we don't have any tasks, then generate the base model as a new task.
                    If Database_ExperimentHasTasks(m_ID, True, connection) = False Then

                        ' Generate base model
                        If ExpandTasks_GenerateBaseModel(blnGenerateTasksForExistingInputs, threadController, tasksAdded, connection) = False Then
                            blnSuccess = False
                            strMessage = "ExpandTasks_GenerateBaseModel failed."
                        End If

                        ' If we're doing neural processing, then look for projections.
                        If ExpandTasks_GenerateInitialProjections(blnGenerateTasksForExistingInputs, threadController, tasksAdded, connection) = False Then
                            blnSuccess = False
                            strMessage = "ExpandTasks_GenerateInitialProjections failed."
                        End If

                    End If

                    ' Either generator may set this flag through its ByRef argument. When it is
                    ' True, task generation from current inputs is skipped on this call.
                    If blnGenerateTasksForExistingInputs = False Then
                        ' if we haven't generated new tasks, then we need to figure out which additional tasks to create.
                        ' Use the best tasks and iterate through the sets of inputs.
                        Dim strStatusText As String = ""
                        threadController.SetStatusText("Generate Tasks for " & Name, strStatusText)

                        If threadController.StopRequested(False) = False AndAlso ExpandTasks_CanCreateNewTasks() = True Then
                            If ExpandTasks_GenerateBaseTasksFromCurrentInputs(performedWork, threadController, tasksAdded, connection) = False Then
                                blnSuccess = False
                                strMessage = "ExpandTasks_GenerateBaseTasksFromCurrentInputs failed."
                            End If

                        End If

                        threadController.SetStatusText(strStatusText)
                    Else
                        ' We created tasks for base model and/or projections.

                        ' Do not call EvolveTasksWithResults and ExpandTasks for the same experiment in the same method.
                    End If
                End If
            Else
                blnSuccess = False
                strMessage = "Storage or condition load failed."
            End If
        Catch objException As System.Exception

            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "outer", "")
        End Try

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

    ''' <summary>
    ''' This currently always returns True, so callers that guard on it depend only on their other
    ''' conditions.
    ''' </summary>
    Protected Function ExpandTasks_CanCreateNewTasks() As Boolean
        ' The current assumption is that tasks should just continue processing and we shouldn't
        ' worry about going over the allocated seconds by a little.
        ' It could also be possible (even probable) that the processing times will undershoot 
        ' substantially when running in parallel as large tasks start and are lagged by
        ' other tasks.
        Dim blnCanCreateNewTasks As Boolean = True
        Return blnCanCreateNewTasks

    End Function

    ''' <summary>
    ''' For definitions that need desired outputs, this creates a general task plus one task per
    ''' desired column. Other definitions get a single task with no desired list.
    ''' </summary>
    Protected Function ExpandTasks_CheckDefaultTasksForDefAndAllDesired(processingDef As clsDPProcessingDefinition, listItem As clsDPProcessingListItem, inputList As List(Of clsDPExperimentColumn), desiredList As List(Of clsDPExperimentColumn), Optional specialCaseType As clsDPTask.SpecialCaseTypeEnum = clsDPTask.SpecialCaseTypeEnum.None, Optional threadController As clsDPThreadController = Nothing, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional failOnInvalidMainTask As Boolean = False) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        ' Check Default Combination for Processing Def and Inputs
        If processingDef.NeedsDesiredOutputs = True Then
            ' Neural tasks require one task for each output column.
            If desiredList.Count > 0 Then
                ' Call once using the general case.
                If ExpandTasks_CheckDefaultTaskForDef(processingDef, listItem, inputList, desiredList, , specialCaseType, tasksAdded, connection, failOnInvalidMainTask) = False Then
                    blnSuccess = False
                    strMessage = "ExpandTasks_CheckDefaultTasksForDef failed."
                End If

                ' Call again for each desired column.
                If desiredList.Count > 1 AndAlso processingDef.IsNeuralPotential = False Then
                    ' If we only have one desired column, then we did it in the general case and
                    ' don't need to redo it.

                    ' If it is a neural potential task, then skip this part; just do the 1st.

                    If blnSuccess = True Then
                        ' We want to create at least one neural task for each desired column.
                        Dim inputColumnList As New List(Of clsDPExperimentColumn)

                        ' Index used to identify partial model when multiple partial models
                        ' exist for the same set of inputs.  Starts at 1.
                        Dim intPartialModelIndex As Integer = 1

                        For Each objDesired As clsDPExperimentColumn In desiredList
                            ' A cancelled thread skips the remaining desired columns, and their
                            ' indexes are not consumed.
                            If threadController Is Nothing OrElse threadController.StopRequested(False) = False Then

                                ' Define the list of desired outputs for this partial model
                                inputColumnList.Clear()
                                inputColumnList.Add(objDesired)
                                If ExpandTasks_CheckDefaultTaskForDef(processingDef, listItem, inputList, inputColumnList, intPartialModelIndex, clsDPTask.SpecialCaseTypeEnum.None, tasksAdded, connection) = False Then
                                    blnSuccess = False
                                    strMessage = "ExpandTasks_CheckDefaultTasksForDef failed."
                                End If

                                intPartialModelIndex += 1
                            End If
                        Next
                    End If
                End If
            Else
                ' A definition that needs desired outputs but has none is treated as a failure,
                ' not skipped.
                blnSuccess = False
                strMessage = "Have neural task with no desired outputs."
            End If

        Else
            ' Non-Neural procesing requires a different set:

            ' 1) TimeSeriesLinearFit applied to best steps (regular time series partial outputs)
            ' 2) LimitedInputHistory Cascade - too many inputs might cause this to fail.
            ' 3) Difference Cascade -- drift measurement processing
            ' 4) Difference Regression Cascade -- Regression to line with a zero slope for estimating regular outputs.
            ' Compare the drift models (1) for desireds to the zero slope models from (3).
            ' 3 and 4 won't be necessary when trend-adjusted parameters are replaced by trends.

            If ExpandTasks_CheckDefaultTaskForDef(processingDef, listItem, inputList, Nothing, , specialCaseType, tasksAdded, connection, failOnInvalidMainTask) = False Then
                blnSuccess = False
                strMessage = "ExpandTasks_CheckDefaultTasksForDef(F) failed"
            End If

        End If


        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Stores a task only when the definition accepts the inputs and the task is valid under the
    ''' experiment filters. Duplicate variations are handled by Storage_AddIfUniqueVariation.
    ''' </summary>
    Protected Function ExpandTasks_CheckDefaultTaskForDef(processingDef As clsDPProcessingDefinition, listItem As clsDPProcessingListItem, inputList As List(Of clsDPExperimentColumn), desiredList As List(Of clsDPExperimentColumn), Optional modelPartialIndex As Integer = 0, Optional specialCaseType As clsDPTask.SpecialCaseTypeEnum = clsDPTask.SpecialCaseTypeEnum.None, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional failOnInvalidTask As Boolean = False) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        ' Test to see if we can use the processing definition with the inputs.
        If processingDef.CanUseInputs(inputList, , , connection) = True Then

            Dim objNew As New clsDPTask(Me, m_ProjectID, processingDef, listItem, inputList, desiredList, m_ConditionInformation, modelPartialIndex, specialCaseType, True, connection)
            If objNew.IsValidUnderExperimentFilters(m_PreprocessingLevel, NeuralProcessingLevelEnum.LimitedSettings, m_TemporalProcessingLevel, connection) = True Then
                If objNew.Storage_AddIfUniqueVariation(tasksAdded, connection) = False Then
                    blnSuccess = False
                    strMessage = "Storage_AddIfUniqueVariation failed."
                End If
            Else
                ' An invalid task is dropped silently unless the caller asked for it to be treated
                ' as an error.
                If failOnInvalidTask = True Then
                    ' We expected the task to be added to the table, but it was not added.
                    blnSuccess = False
                    strMessage = "Task invalid."
                End If
            End If
            ' Resources are released whether or not the task was stored.
            objNew.ReleaseResources()
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Splits the remaining thread time across three passes and, within each pass, across the group
    ''' model and partial models. It then stores statistics that set the input limit for the next
    ''' call.
    ''' </summary>
    Protected Function ExpandTasks_EvolveTasksWithResults(ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        Dim utcTimeoutTime As DateTime = threadController.TimeoutUTCTime
        Dim sngSecondsToAllocate As Double = 0
        ' Limit the processing time for evolving existing tasks.

        If threadController Is Nothing = False Then
            sngSecondsToAllocate = threadController.TimeoutSecondsRemaining
        End If

        Dim intTasksInitial As Integer = tasksAdded

        Dim intTasksEvolvedWithStateAdvance As Integer = 0
        Dim blnHitEndOfTasksInEvolution As Boolean = False

        Dim intMaxInputs As Integer = m_LastTaskEvolution_MaximumInputs
        ' These flags were stored at the end of the previous evolution pass. If that pass added
        ' tasks, the input limit is reset. If it added none, did not time out, advanced no task
        ' states and had a full input list, the limit grows by 20 to avoid stagnation. For
        ' example, 20 becomes 40.
        If (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.NoNewTasks) = 0 Then
            ' If we did add tasks when we last processed, then reset the maximum count.
            intMaxInputs = 0
        Else
            If (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.TimedOut) = 0 Then
                ' If we did not time out last time, then we didn't try to create all tasks.
                If (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.NoNewTasks) <> 0 Then
                    ' No new tasks created.
                    If (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.NoStatesAdvanced) <> 0 Then
                        ' No tasks advanced to different states.
                        If (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.LessThanMaxInputs) = 0 Then
                            ' We used all allowed inputs.

                            ' We expand our max inputs to prevent growing stagnation.
                            intMaxInputs += 20
                        End If
                    End If
                End If
            End If
        End If

        If intMaxInputs = 0 Then
            ' No records yet.
            intMaxInputs = Me.NumberOfRawInputs(connection)
            intMaxInputs = 20
        End If

        ' Find the most predictive inputs.
        Dim colInputs As List(Of clsDPExperimentColumn) = Me.Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.LookupOnly_InputOrPreprocessingOutput, 0, 0, intMaxInputs, connection)

        If colInputs Is Nothing = False Then

            ' This sum of input column IDs identifies the current input set to the query and to
            ' Evolve. For example, IDs 3, 5 and 9 give 17. Integer addition is overflow-checked,
            ' so a sum beyond Integer.MaxValue throws.
            Dim intBestModelsDuringEvolution_InputHorizontalSum As Integer = 0
            For Each objInput As clsDPExperimentColumn In colInputs
                intBestModelsDuringEvolution_InputHorizontalSum = CInt(intBestModelsDuringEvolution_InputHorizontalSum + objInput.ID)
            Next

            Dim datProcessingClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.Neural_GreedySearch
            ' The best model's task ID becomes the group model ID and its class seeds pass 1. With
            ' no best model, the group ID stays 0 and greedy search is used.
            Dim objModel As clsDPModel = Me.BestModel(connection, clsDPTask.ProcessingClassEnum.NumberOfClasses)
            Dim intGroupModelID As Integer = 0
            If objModel Is Nothing = False Then
                intGroupModelID = objModel.TaskID
                datProcessingClass = objModel.ProcessingClass(connection)
                objModel.ReleaseResources()
            End If

            ' Process greedy search on neural, then backelimination on neural, then preprocess both.
            For intTypeIndex As Integer = 1 To 3

                ' Once the overall deadline has passed, the remaining passes are skipped entirely.
                If DateTime.UtcNow < utcTimeoutTime Then

                    ' Start each pass from the overall timeout.
                    threadController.TimeoutUTCTime = utcTimeoutTime
                    Dim sngSecondsAllocated As Double = threadController.TimeoutSecondsRemaining
                    Select Case intTypeIndex
                        Case 1
                            ' Each pass resets the timeout to the overall deadline and then takes
                            ' a share of what remains. With 100 seconds left, pass 1 gets 45. If
                            ' pass 1 used all 45, pass 2 gets 90% of the remaining 55, about 49.5.
                            ' Pass 3 keeps its whole remainder for preprocessing.
                            sngSecondsAllocated *= 0.45
                        Case 2
                            ' Pass 1 uses the processing class of the best model, or greedy search
                            ' if there is no best model. Pass 2 switches greedy search to back
                            ' elimination, and any other class to greedy search.
                            If datProcessingClass = clsDPTask.ProcessingClassEnum.Neural_GreedySearch Then
                                datProcessingClass = clsDPTask.ProcessingClassEnum.Neural_BackElimination
                            Else
                                datProcessingClass = clsDPTask.ProcessingClassEnum.Neural_GreedySearch
                            End If
                            sngSecondsAllocated *= 0.9
                            ' Keep more time for preprocessing on the last pass.
                        Case 3
                            datProcessingClass = clsDPTask.ProcessingClassEnum.Preprocessing
                    End Select
                    ' Fraction of remaining time equals our fraction of tasks.
                    If sngSecondsAllocated < 1 Then
                        ' Always allocate at least one second for evolution processing.
                        sngSecondsAllocated = 1
                    End If
                    threadController.TimeoutSecondsRemaining = sngSecondsAllocated
                    Dim utcTypeTimeoutTime As DateTime = threadController.TimeoutUTCTime

                    ' FYI, bug in .NET debugging.
                    ' When you access a read/write property that is not treated like a field by the compiler,
                    ' then the debugging window will not update with the property's value when the watch expression 
                    ' is expanded.
                    ' For example: threadController.TimeoutSecondsRemaining
                    ' To see the proper value, put the cursor in the code and press control-shift-W to add it as a watch.

                    Dim intPartialModelItemCount As Integer = 0
                    If datProcessingClass <> clsDPTask.ProcessingClassEnum.Preprocessing Then
                        intPartialModelItemCount = Me.NumberOfPartialModels(Nothing)
                    End If
                    ' Index 0 is the group model and indexes 1 to the count are the partial
                    ' models, so the loop runs count + 1 times. With no partial models, or on the
                    ' preprocessing pass, only index 0 runs, and the pass time is not subdivided.
                    For intPartialModelIndex As Integer = 0 To intPartialModelItemCount

                        If DateTime.UtcNow < utcTypeTimeoutTime Then

                            If intPartialModelItemCount > 0 Then
                                ' Adjust the task's timeout period by the number of partial models.
                                ' Fraction is the number of partial models.
                                threadController.TimeoutUTCTime = utcTypeTimeoutTime

                                Dim sngSecondsForPartial As Double = threadController.TimeoutSecondsRemaining
                                ' With 40 seconds left in the pass and 3 partial models, the group
                                ' gets 20 seconds. Each partial model then gets a third of
                                ' whatever remains before the pass deadline at the time it starts.
                                If intPartialModelIndex = 0 Then
                                    ' For group:  Use half of the remaining seconds.
                                    sngSecondsForPartial *= 0.5
                                Else
                                    sngSecondsForPartial /= intPartialModelItemCount
                                End If
                                If sngSecondsForPartial < 1 Then
                                    sngSecondsForPartial = 1
                                End If
                                threadController.TimeoutSecondsRemaining = sngSecondsForPartial

                            End If

                            ' Very expensive - but need for denormalization:
                            ' I'm not sure which tasks are in a positive state for processing unless I query based on all conditions and inputs IDs.
                            ' This means the table's clustered index column must come first in the where clause.
                            Dim strSQL As String = clsDPTask.QueryStringForCanBeEvolvedForExperimentID(m_ID, datProcessingClass, intPartialModelIndex, intBestModelsDuringEvolution_InputHorizontalSum, 100)
                            If strSQL <> "" Then

                                Dim objDS As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQL, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly, 30, True, False)

                                If objDS Is Nothing = False Then

                                    ' We have hit the end of the tasks to be evolved when the query returns a full set of tasks.
                                    blnHitEndOfTasksInEvolution = objDS.RecordCount = 100

                                    ' This text will be influenced by the number of partial models.
                                    Dim strStatusText As String = ""
                                    threadController.SetStatusText("Evolving Tasks", strStatusText)

                                    Dim intTasksAddedOuter As Integer = 0
                                    Try
                                        Dim blnAllowNewTasks As Boolean = True
                                        Dim intRecords As Integer = 0
                                        While objDS.EOF = False AndAlso blnAllowNewTasks = True AndAlso threadController.StopRequested(False) = False AndAlso CanExpand(True, connection)
                                            Dim objTask As New clsDPTask(objDS)

                                            threadController.SetStatusText("Evolve " & objTask.ReportString)

                                            ' The algorithm processes the top 1000 tasks.
                                            ' If the top 1000 tasks have already been evolved, then we avoid evolving the rest of the tasks because
                                            ' the results are not likely to come to the top during our current processing window.

                                            ' Once we allow evolution of the lower-ranking tasks, then we set a flag and don't allow this to happen again.


                                            Dim blnIsFirstEvolve As Boolean = Not objTask.HasHadCompletedEvolve()

                                            ' The first row is always evolved. Later rows are
                                            ' evolved only if they have never completed an evolve;
                                            ' rows already evolved are skipped but still counted.
                                            If intRecords = 0 OrElse blnIsFirstEvolve = True Then
                                                ' If we don't need to check "IsFirstEvolve", or if we do need to check it and this is
                                                ' the first evolve.
                                                Dim blnMadeAdvance As Boolean = False

                                                ' Sequential evolution 
                                                If objTask.Evolve(colInputs, intBestModelsDuringEvolution_InputHorizontalSum, threadController, intTasksAddedOuter, blnMadeAdvance, Me, intGroupModelID, connection) = False Then
                                                    blnSuccess = False
                                                    strMessage = "Evolve failed for " & objTask.DisplayName(Nothing) & "."
                                                End If

                                                If blnMadeAdvance = True Then
                                                    intTasksEvolvedWithStateAdvance += 1
                                                End If
                                                If objTask.ID = intGroupModelID Then
                                                    ' Special processing for the case when a task becomes the best model.
                                                    ExpandTasks_UpdateBestOverallModelFlags(connection)
                                                End If

                                                ' When partial models exist, a task's first evolve
                                                ' stops this query's loop after the current row, so
                                                ' the current combinations are evolved before
                                                ' lower-ranked ones.
                                                If blnIsFirstEvolve = True AndAlso NumberOfPartialModels(connection) > 0 Then
                                                    ' This is an important step to evolve the current steps' combinations before evolving
                                                    ' lower-performing combinations.
                                                    blnAllowNewTasks = False
                                                End If

                                                ' Evolution is limited to 1000 added tasks.
                                                If intTasksAddedOuter > 1000 Then
                                                    blnAllowNewTasks = False
                                                End If
                                            End If

                                            objTask.ReleaseResources()

                                            intRecords += 1
                                            objDS.MoveNext()
                                        End While
                                    Catch objException As Exception
                                        blnSuccess = False
                                        strMessage = clsDPMessage.GenerateExceptionMessageText(objException, System.Reflection.MethodBase.GetCurrentMethod, "", "")
                                    Finally

                                        objDS.Close()
                                        objDS = Nothing

                                    End Try

                                    ' This runs after the Finally block, so tasks added before an
                                    ' exception are still counted.
                                    tasksAdded += intTasksAddedOuter

                                    threadController.SetStatusText(strStatusText)
                                Else
                                    blnSuccess = False
                                    strMessage = "Could not access tasks: " & g_DBAccess.GetLastError()
                                End If
                            Else
                                blnSuccess = False
                                strMessage = "Could not get query."
                            End If
                        End If
                    Next

                End If
            Next

            ' Just in case this method is called again...
            threadController.TimeoutUTCTime = utcTimeoutTime

            Dim strLastEvolutionReportString As String = ""
            ' Statistics are saved only when every pass succeeded, so a failed pass leaves the
            ' previous flags and input limit in place for the next call.
            If blnSuccess = True AndAlso CanExpand(True, connection) = True Then

                ' The record is locked and refreshed before the fields are written. The lock is
                ' released even if HandleChange throws.
                If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
                    Try
                        strLastEvolutionReportString &= "Evolve: "

                        ' lastTaskEvolutionTaskCount, from an object field, is now used only for reporting.
                        m_LastTaskEvolution_Time = g_DBAccess.GetDatabaseTime(connection)
                        ' This records the seconds captured at entry, before the passes subdivided
                        ' the timeout, not the time of any single pass.
                        m_LastTaskEvolution_SecondsAllocated = CInt(sngSecondsToAllocate)
                        strLastEvolutionReportString &= "AllocSeconds=" & CStr(sngSecondsToAllocate)
                        strLastEvolutionReportString &= ", TasksAdded=" & CStr(tasksAdded - intTasksInitial)

                        ' lastEvolutionMaximumInputs is used to determine when max inputs were used in task generation or evolution
                        m_LastTaskEvolution_MaximumInputs = intMaxInputs
                        strLastEvolutionReportString &= ", MaxInputs=" & CStr(intMaxInputs)

                        ' lastTaskEvolutionFlags is used to determine which of the following flags were not met:
                        m_LastTaskEvolution_Flags = TaskGenerationFlagsEnum.None
                        If threadController.HasTimedOut = True Then
                            m_LastTaskEvolution_Flags += TaskGenerationFlagsEnum.TimedOut
                            strLastEvolutionReportString &= ", Timed Out"
                        End If

                        If tasksAdded = intTasksInitial Then
                            m_LastTaskEvolution_Flags += TaskGenerationFlagsEnum.NoNewTasks
                            strLastEvolutionReportString &= ", No New Tasks"
                        End If

                        If intTasksEvolvedWithStateAdvance = 0 Then
                            m_LastTaskEvolution_Flags += TaskGenerationFlagsEnum.NoStatesAdvanced
                            strLastEvolutionReportString &= ", No States Advanced"
                        End If

                        If colInputs.Count < intMaxInputs Then
                            m_LastTaskEvolution_Flags += TaskGenerationFlagsEnum.LessThanMaxInputs
                            strLastEvolutionReportString &= ", Less Than Max Inputs"
                        End If

                        If blnHitEndOfTasksInEvolution = False Then
                            ' if blnHitEndOfTasksInEvolution is false at the end of task evolution, then that means that we evolved
                            ' fewer tasks than we wanted to evolve in the processing period.
                            m_LastTaskEvolution_Flags += TaskGenerationFlagsEnum.LessThanMaxTasksEvolved
                            strLastEvolutionReportString &= ", Less Than Max Tasks"
                        End If

                        blnSuccess = HandleChange(connection)

                    Catch objException As Exception

                        blnSuccess = False
                    Finally
                        Storage_ReleaseRecordLock(connection)
                    End Try
                Else
                    blnSuccess = False
                End If
            End If

        Else
            blnSuccess = False
            strMessage = "Could not get input list."
        End If

        GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage)

        Return blnSuccess

    End Function

#End Region

End Class
