' Runs the experiment's actions from the controlling thread: it keeps the "best" flags on tasks
' and models up to date, builds the data routing table, and switches the adjust and halt states.
' It also counts failures, checks the halt and adjust triggers, emails the user, and
' garbage-collects models and preprocessing columns. Each function starts with a success flag set
' to True, clears it and records failure text when a step fails, and calls GenerateFailMessage
' before returning the flag. AdjustExperiment, HaltExperiment and IncrementFailCount take the
' record lock with a refresh, change fields, call HandleChange, and release the lock in a Finally
' block. MonitorActions ties these together by calling HaltExperiment, which in turn calls
' NotifyUser, or AdjustExperiment. Data-set wrappers are closed in Finally blocks, and each loaded
' task or model has ReleaseResources called once it has been used.
Imports System.Reflection

Partial Friend Class clsDPExperiment
    Inherits clsDPObject


#Region "Variables"




#End Region


#Region "Classwide Variables and Access"


#End Region


#Region "Controlling Thread Only Layer"

    ''' <summary>
    ''' Determines which tasks should be the best for testing unused input columns.
    '''  We want to give every column at least a few tests, so this function helps us decide which one needs testing the most.
    ''' </summary>
    ''' <param name="connection"></param>
    ''' <returns></returns>
    ''' <remarks>You may have multiple tasks for this experiment set to best if multiple underused inputs each have only 1 or 2 tests.</remarks>
    Public Function ExpandTasks_UpdateBestOverallModelFlags_BestUnderusedInput(
                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
      As Boolean

        ' Starts True. Database failures clear it, but finding no underused input leaves it True
        ' and changes no flags.
        Dim returnFlag As Boolean = True
        ' Despite the comment beside it, this holds a task ID: the highest pending neural task ID
        ' returned for an underused column. 0 means none has been found yet.
        Dim underusedInputForExperimentID As Integer ' experiment column id

        ' Without a database accessor nothing is read and the method reports failure.
        If g_DBAccess IsNot Nothing Then

            underusedInputForExperimentID = 0

            ' The query lists at most UNDERUSEDINPUTS_INPUTSTOCONSIDER top underused columns for
            ' this experiment. An empty query string skips the search without counting as a
            ' failure.
            Dim queryString As String = clsDPExperimentColumn.QueryStringForTopUnderusedInputForExperimentID(m_ID, UNDERUSEDINPUTS_INPUTSTOCONSIDER)

            If queryString <> "" Then

                Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection)

                If dataWrapper IsNot Nothing Then

                    Try

                        ' Columns are tried in query order, and the loop stops at the first one
                        ' that yields a nonzero task ID. For example, with columns 7 then 9, if
                        ' column 7 returns 0 (no pending neural task), column 9 is tried.
                        Do Until dataWrapper.EOF OrElse underusedInputForExperimentID <> 0

                            Dim tempID As Integer = CInt(dataWrapper(s_ID))

                            ' Rows with a non-positive ID are stepped over without a lookup.
                            If tempID > 0 Then
                                underusedInputForExperimentID = Database_ExperimentColumnHighestPendingNeuralTaskID(tempID, connection)
                            End If

                            dataWrapper.MoveNext()

                        Loop
                    Catch ex As Exception
                        ' An exception ends the search. Even if a task ID was already found,
                        ' returnFlag False keeps the flag update below from running.
                        returnFlag = False
                    Finally
                        ' Closing in Finally releases the wrapper on both the normal path and the
                        ' exception path.
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try

                Else
                    returnFlag = False
                End If

            End If

            ' Flags change only when the first phase succeeded and actually found a task.
            If returnFlag AndAlso underusedInputForExperimentID > 0 Then

                Dim alreadyCorrectFlag As Boolean = False

                ' Every task this query returns has its flag cleared, except the chosen task,
                ' which is only noted as already flagged.
                queryString = clsDPTask.QueryStringForBestTaskForTestingUnderusedInputsForExperiment(m_ID)

                If queryString <> "" Then

                    Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection)

                    If dataWrapper IsNot Nothing Then

                        Try

                            Do Until dataWrapper.EOF

                                Dim tempTask As New clsDPTask(dataWrapper)
                                ' Noting the match lets the set step below be skipped, so the
                                ' chosen task is not written twice.
                                If tempTask.ID = underusedInputForExperimentID Then
                                    alreadyCorrectFlag = True
                                Else
                                    ' A failed clear does not stop the loop; the remaining tasks
                                    ' are still cleared and only the result flag records the
                                    ' failure.
                                    If Not tempTask.SetIsBestTaskForTestingUnderusedInputs(False, connection) Then
                                        returnFlag = False
                                    End If
                                End If
                                tempTask.ReleaseResources()

                                dataWrapper.MoveNext()
                            Loop

                        Catch ex As Exception
                            returnFlag = False
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try

                    Else
                        returnFlag = False
                    End If

                Else
                    ' Unlike the first phase, an empty query string counts as a failure here.
                    returnFlag = False
                End If

                ' The set runs even when an earlier clear failed. It is skipped only when the
                ' chosen task was already in the flagged list.
                If Not alreadyCorrectFlag Then

                    ' If no task exists for the ID, nothing is set and returnFlag is left
                    ' unchanged.
                    Dim underutilizedTask As clsDPTask = Database_TaskForID(underusedInputForExperimentID, connection)

                    If underutilizedTask IsNot Nothing Then

                        If Not underutilizedTask.SetIsBestTaskForTestingUnderusedInputs(True, connection) Then
                            returnFlag = False
                        End If

                        underutilizedTask.ReleaseResources()

                    End If

                End If

            End If

        Else
            returnFlag = False
        End If

        Me.GenerateFailMessage(returnFlag, MethodBase.GetCurrentMethod)

        ExpandTasks_UpdateBestOverallModelFlags_BestUnderusedInput = returnFlag
    End Function

    ''' <summary>
    ''' For each partial index, this moves the per-index best flag onto the model with the lowest
    ''' partial score. It then gives the combined-model flag to the task with the highest raw
    ''' importance in the index with the lowest score.
    ''' </summary>
    Public Function ExpandTasks_UpdateBestPartialModelFlags(ByVal threadController As clsDPThreadController, _
                                                               Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        Dim returnFlag As Boolean = True
        Dim failureText As String = ""

        Dim partialModel As clsDPModel
        ' Starts at 1000 so that the first real score below it is taken; scores of 1000 or more
        ' never select an index.
        Dim bestPartialScore As Double = 1000
        ' 0 means no index has been chosen, and that skips the combined-model task step after the
        ' loop.
        Dim bestPartialIndex As Integer = 0

        Dim partialIndex As Integer
        ' Partial indexes are 1-based. The upper bound is evaluated once, and a count of 0 skips
        ' the loop entirely.
        For partialIndex = 1 To NumberOfPartialModels(connection)

            partialModel = modDPDatabase.Database_ModelWithBestPartialModelScoreForExperiment(m_ID, partialIndex, connection)

            ' An index with no model counts as score 0 and beats any positive score. For example,
            ' with scores 0.4, none, 0.2, index 2 wins: 0 < 0.4, and 0.2 is not below 0.
            If partialModel Is Nothing Then
                If bestPartialScore > 0 Then
                    bestPartialScore = 0
                    bestPartialIndex = partialIndex
                End If
            Else
                ' Strict less-than means that on a tie the earlier index is kept.
                If partialModel.ExperimentScore < bestPartialScore Then
                    bestPartialScore = partialModel.ExperimentScore
                    bestPartialIndex = partialIndex
                End If

                ' This runs only when the model lacks the flag. The current holder is cleared
                ' before the new model is set, so at most one model per index stays flagged after
                ' a successful swap.
                If Not partialModel.HasBestExperimentScoreForPartialIndex Then
                    Dim existingBestPartialModel As clsDPModel = modDPDatabase.Database_ModelWithBestPartialModelFlagForExperiment(m_ID, partialIndex, connection)
                    If existingBestPartialModel IsNot Nothing Then

                        If Not existingBestPartialModel.SetIsBestExperimentScoreForPartialIndex(False, connection) Then
                            returnFlag = False
                            failureText = "Could not clear partial index flag."
                        End If

                        existingBestPartialModel.ReleaseResources()
                    End If


                    If Not partialModel.SetIsBestExperimentScoreForPartialIndex(True, connection) Then
                        returnFlag = False
                        failureText = "Could not set partial index flag."
                    End If
                End If

                ' The model is released on every path through the loop body once its score and
                ' flag have been handled.
                partialModel.ReleaseResources()
            End If
        Next

        ' The combined-model flag is moved only if every partial flag update succeeded and some
        ' index was chosen.
        If returnFlag AndAlso bestPartialIndex > 0 Then
            Dim partialTask As clsDPTask = modDPDatabase.Database_TaskWithHighestRawImportanceForExperimentPartialIndex(m_ID, bestPartialIndex, connection)
            If partialTask IsNot Nothing Then

                ' Uses the same clear-then-set swap as the partial flags, but for the single
                ' experiment-wide combined-model flag.
                If Not partialTask.IsBestTaskForImprovingCombinedModel Then
                    Dim existingBestTask As clsDPTask = modDPDatabase.Database_BestTaskForImprovingCombinedModel(m_ID, connection)
                    If existingBestTask IsNot Nothing Then

                        If Not existingBestTask.SetIsBestTaskForImprovingCombinedModel(False, connection) Then
                            returnFlag = False
                            failureText = "Could not clear best combined flag."
                        End If

                        existingBestTask.ReleaseResources()
                    End If

                    If Not partialTask.SetIsBestTaskForImprovingCombinedModel(True, connection) Then
                        returnFlag = False
                        failureText = "Could not set best combined flag."
                    End If
                End If

                partialTask.ReleaseResources()
            End If
        End If

        ' failureText keeps only the last failure recorded, because each later failure overwrites
        ' it.
        Me.GenerateFailMessage(returnFlag, MethodBase.GetCurrentMethod, failureText)

        ExpandTasks_UpdateBestPartialModelFlags = returnFlag
    End Function


    ''' <summary>
    ''' Builds the routing table from the project's clean external data when the allocation is not
    ''' sequential, then moves the experiment from CreatingRouting to Processing.
    ''' </summary>
    Public Function GenerateDataRouting(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

        Dim returnFlag As Boolean = True
        Dim failureText As String = ""

        ' The allocation has to be loaded first, because IsSequential and GenerateRoutingTable are
        ' both read from m_DataAllocation.
        If Storage_LoadDataAllocation(connection) Then

            Dim dataTable As clsDPProjectDataTable = Database_ProjectDataTableForProjectID(m_ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)

            If dataTable IsNot Nothing Then

                ' Only a table in the CleanData state is accepted; any other state fails without
                ' generating routing.
                If dataTable.State = clsDPProjectDataTable.DataTableStateEnum.CleanData Then

                    ' AndAlso short-circuits, so sequential allocations skip table generation and
                    ' count as success. Non-sequential ones get the experiment's total row count
                    ' and first row.
                    If Not m_DataAllocation.IsSequential AndAlso Not m_DataAllocation.GenerateRoutingTable(m_ProjectID, m_ID, dataTable, TotalExperimentRows(connection, False), ExperimentDataFirstRow(connection, False), connection, threadController) Then
                        returnFlag = False
                        failureText = "GenerateRoutingTable failed."
                    End If

                    ' The state advances only from CreatingRouting; in any other state routing is
                    ' rebuilt but the state is left as is.
                    If returnFlag AndAlso m_State = ExperimentStateEnum.CreatingRouting Then
                        If Not SetState(ExperimentStateEnum.Processing, connection, False) Then
                            returnFlag = False
                            failureText = "Failed to set state to Processing."
                        End If
                    End If
                Else
                    returnFlag = False
                    failureText = "Clean project data is in wrong state."
                End If
            Else
                returnFlag = False
                failureText = "Could not access clean project data."
            End If
        Else
            returnFlag = False
            failureText = "Storage_LoadDataAllocation failed."
        End If

        ' The condition passed is True whenever a stop has been requested, even if returnFlag is
        ' False. The returned value is still returnFlag alone.
        Me.GenerateFailMessage(returnFlag OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested()), _
                       MethodBase.GetCurrentMethod, failureText)

        GenerateDataRouting = returnFlag

    End Function

    ''' <summary>
    ''' Moves m_AdjustExperimentState between Off, Triggered and ManuallyActivated while holding the
    ''' record lock. A clear without override turns only Triggered off; a clear with override turns
    ''' off either. A manual set works only from Off; an automatic set turns anything but Triggered
    ''' into Triggered.
    ''' </summary>
    Public Function AdjustExperiment(Optional ByVal forClearAdjust As Boolean = False, Optional ByVal forManualOverride As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failureText As String = ""

        Dim shouldUpdatePriorities As Boolean = False

        ' Locking and refreshing first means the transition decisions below use the stored state,
        ' not a stale copy.
        If Storage_RequestRecordLockAndRefresh(connection) Then
            Try

                Dim changeMade As Boolean = False

                If forClearAdjust Then
                    If m_AdjustExperimentState = AdjustExperimentStateEnum.Triggered OrElse _
                       (m_AdjustExperimentState = AdjustExperimentStateEnum.ManuallyActivated AndAlso forManualOverride) Then
                        changeMade = True
                        m_AdjustExperimentState = AdjustExperimentStateEnum.Off
                        shouldUpdatePriorities = True
                    End If
                Else
                    If forManualOverride Then
                        If m_AdjustExperimentState = AdjustExperimentStateEnum.Off Then
                            changeMade = True
                            m_AdjustExperimentState = AdjustExperimentStateEnum.ManuallyActivated
                            shouldUpdatePriorities = True
                        End If
                    Else
                        If m_AdjustExperimentState <> AdjustExperimentStateEnum.Triggered Then
                            changeMade = True
                            m_AdjustExperimentState = AdjustExperimentStateEnum.Triggered
                            shouldUpdatePriorities = True
                        End If
                    End If
                    ' The contribution count threshold is updated on every call that is not a
                    ' clear, even when the state does not change.
                    UpdateAdjustExperimentContributionCountThreshold(connection)
                End If

                ' shouldUpdatePriorities is always set together with changeMade, so the inner test
                ' matches the outer one.
                If changeMade Then
                    If shouldUpdatePriorities Then
                        RequestPendingTaskPriorityUpdate(PendingTaskPriorityUpdateEnum.NeuralOnly, connection, True)
                    End If
                End If

                ' AndAlso short-circuits, so HandleChange runs only when a transition happened; a
                ' call that changes nothing returns True.
                If changeMade AndAlso Not HandleChange(connection) Then
                    returnValue = False
                    failureText = "HandleChange failed."
                End If

            Catch ex As Exception
                returnValue = False
                failureText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
            Finally
                ' The lock is released in Finally, so an exception cannot leave the record locked.
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            returnValue = False
            failureText = "Could not get record lock."
        End If

        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failureText)

        AdjustExperiment = returnValue
    End Function

    ''' <summary>
    ''' Puts the experiment into the Halted state with the given reason, unless it is Deleted, then
    ''' emails the user.
    ''' </summary>
    Public Function HaltExperiment(ByVal haltReason As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failureText As String = ""

        If Storage_RequestRecordLockAndRefresh(connection) Then
            Try
                ' A Deleted experiment is left untouched. returnValue stays True, so the
                ' notification below is still sent.
                If m_State <> ExperimentStateEnum.Deleted Then
                    ' The reason is assigned before SetState and HandleChange are called.
                    m_HaltedReason = haltReason
                    If Not SetState(ExperimentStateEnum.Halted, connection, True) Then
                        returnValue = False
                        failureText = "Set state to Halted failed."
                    End If

                    ' HandleChange runs even if SetState failed, and its failure text replaces the
                    ' earlier one.
                    If Not HandleChange(connection) Then
                        returnValue = False
                        failureText = "HandleChange failed."
                    End If
                End If
            Catch ex As Exception
                returnValue = False
                failureText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            returnValue = False
            failureText = "Could not get record lock."
        End If

        ' Notification happens after the lock is released, and its outcome does not change the
        ' returned value.
        If returnValue Then
            NotifyUser(haltReason, True, connection)
        End If

        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failureText)

        HaltExperiment = returnValue
    End Function

    ''' <summary>
    ''' Under the record lock, adds one to the failure count. From the fourth failure on, a
    ''' Processing experiment is halted.
    ''' </summary>
    Public Function IncrementFailCount(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection) Then
            Try

                m_FailCount += 1
                ' For example, going from 3 to 4 halts a Processing experiment. Later calls find
                ' it already Halted and only count; experiments in other states only count.
                If m_FailCount >= 4 Then
                    If m_State = ExperimentStateEnum.Processing Then
                        If Not SetState(ExperimentStateEnum.Halted, connection, True) Then
                            returnValue = False
                        End If
                        ' The reason is set after SetState is called, and even when SetState
                        ' failed.
                        m_HaltedReason = "too many errors occurred. (see Error Log)."
                    End If
                End If

                ' HandleChange runs on every call, not only when the state changed.
                If Not HandleChange(connection) Then
                    returnValue = False
                End If

            Catch ex As Exception
                returnValue = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            returnValue = False
        End If

        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod)

        IncrementFailCount = returnValue
    End Function

    ''' <summary>
    ''' Checks the halt trigger first, then the adjust trigger (only if no halt was attempted), then
    ''' a halt for finished task generation.
    ''' </summary>
    Public Function MonitorActions(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failureText As String = ""
        Dim alreadyHalted As Boolean = False
        Dim numberOfProcessors As Integer = 0
        Dim shouldAdjust As Boolean
        Dim tempInt As Integer
        Dim inputRemovalsTried As Integer
        Dim tempDbl As Double

        ' shouldHalt starts True, and each criterion below, scaled by the trigger level, can veto
        ' it. Halting needs every criterion to pass.
        If m_HaltExperimentTriggerLevel <> TriggerLevelEnum.Never Then
            Dim shouldHalt As Boolean = True

            Dim modelCount As Integer = 0
            Dim variationCount As Integer = 0
            Dim percentVariationsTried As Double = 0

            ' Halting is vetoed if the percentage of variations tried is below the level's
            ' threshold. A failed count call does not veto.
            If BestModelVariationCount(modelCount, variationCount, percentVariationsTried, clsDPTask.EvolutionTypeEnum.None, connection, 5) AndAlso percentVariationsTried < TriggerLevelHalt_PercentVariationsTried(m_HaltExperimentTriggerLevel) Then
                shouldHalt = False
            End If

            If shouldHalt Then
                ' Runs the same check for topology variations. The counters are reused ByRef from
                ' the previous call.
                If BestModelVariationCount(modelCount, variationCount, percentVariationsTried, clsDPTask.EvolutionTypeEnum.Topology, connection, 2) AndAlso percentVariationsTried < TriggerLevelHalt_PercentTopologiesTried(m_HaltExperimentTriggerLevel) Then
                    shouldHalt = False
                End If
            End If

            If shouldHalt Then
                ' A processor count of 0 is treated as 1, so the per-processor requirement never
                ' drops to zero. For example, 100 per processor with 4 processors needs 400 models
                ' since the best.
                numberOfProcessors = Database_GetOverallActiveProcessorCount(connection)
                If numberOfProcessors = 0 Then
                    numberOfProcessors = 1
                End If

                If ModelsSinceBest(connection) < TriggerLevelHalt_ModelsTriedSinceBestPerProcessor(m_HaltExperimentTriggerLevel) * numberOfProcessors Then
                    shouldHalt = False
                End If
            End If

            If shouldHalt Then
                ' Halting is also vetoed while the best model's top inputs have not all been tried
                ' at the level's count.
                If Not BestModelTopInputsTried(TriggerLevelHalt_TopInputsTriedForBest(m_HaltExperimentTriggerLevel), connection) Then
                    shouldHalt = False
                End If
            End If

            If shouldHalt Then
                tempInt = 0
                ' tempInt receives, ByRef, the count that the number of tried removals is divided
                ' by.
                inputRemovalsTried = BestModelInputRemovalsTried(connection, tempInt)

                ' The ratio test applies only when that count is above 1, so with 0 or 1 it never
                ' vetoes.
                If tempInt > 1 Then
                    ' VB's / operator gives a Double even for Integer operands, so 3 / 10 yields
                    ' 0.3, which is then compared with the level's threshold.
                    tempDbl = inputRemovalsTried / tempInt

                    If tempDbl < TriggerLevelHalt_PercentInputRemovalsTriedForBest(m_HaltExperimentTriggerLevel) Then
                        shouldHalt = False
                    End If
                End If
            End If


            If shouldHalt Then

                ' The halt reason is built from the trigger level's display string.
                If Not HaltExperiment(TriggerLevelEnumString(m_HaltExperimentTriggerLevel) + " halt experiment level reached.", connection) Then
                    returnValue = False
                    failureText = "Halt experiment failed."
                End If
                ' This is set even if the halt failed, so the adjust check is skipped in either
                ' case.
                alreadyHalted = True
            End If
        End If

        'Check the adjust experiment trigger.
        If Not alreadyHalted Then

            If m_AdjustExperimentTriggerLevel <> TriggerLevelEnum.Never Then

                shouldAdjust = True
                ' The processor count is reused if the halt check already computed it; otherwise
                ' it is queried here, with 0 again treated as 1.
                If numberOfProcessors = 0 Then
                    numberOfProcessors = Database_GetOverallActiveProcessorCount(connection)
                    If numberOfProcessors = 0 Then numberOfProcessors = 1
                End If

                ' Adjusting is vetoed while the number of models during the plateau is below the
                ' level's per-processor requirement times the processor count.
                If ModelsDuringPlateau(ADJUST_THRESHOLDS_PER_ENTRY, connection) < TriggerLevelAdjust_ModelsTriedSincePlateauPerProcessor(m_AdjustExperimentTriggerLevel) * numberOfProcessors Then
                    shouldAdjust = False
                End If

                If shouldAdjust Then
                    ' Turning adjustment on from any state but Triggered, including
                    ' ManuallyActivated, makes the state Triggered.
                    If m_AdjustExperimentState <> AdjustExperimentStateEnum.Triggered Then
                        If Not AdjustExperiment(False, , connection) Then
                            returnValue = False
                            failureText = "Adjust experiment failed."
                        End If
                    End If
                Else

                    ' Only an automatic Triggered state is cleared here. A clear without override
                    ' leaves ManuallyActivated alone.
                    If m_AdjustExperimentState = AdjustExperimentStateEnum.Triggered Then
                        If Not AdjustExperiment(True, , connection) Then
                            returnValue = False
                            failureText = "Clear adjustment experiment failed."
                        End If
                    End If
                End If
            End If

        End If


        'Check for Experiment halt.
        If returnValue AndAlso m_State = ExperimentStateEnum.Processing Then

            ' Both the last generation flags and the last evolution flags must show no timeout, no
            ' new tasks, no states advanced, and fewer than the maximum inputs. The evolution
            ' flags must also show fewer than the maximum tasks.
            If (m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.TimedOut) = 0 AndAlso (m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.NoNewTasks) <> 0 AndAlso (m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.NoStatesAdvanced) <> 0 AndAlso (m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.LessThanMaxInputs) <> 0 AndAlso (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.TimedOut) = 0 AndAlso (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.NoNewTasks) <> 0 AndAlso (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.NoStatesAdvanced) <> 0 AndAlso (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.LessThanMaxInputs) <> 0 AndAlso (m_LastTaskEvolution_Flags And TaskGenerationFlagsEnum.LessThanMaxTasks) <> 0 Then
                ' Halting also requires that no queued work remains for the experiment and that
                ' the experiment has tasks.
                If Not Database_HaveWorkForExperimentIDInWorkQueue(m_ID, connection) Then
                    If Database_ExperimentHasTasks(m_ID, True, connection) Then
                        ' The halt result replaces returnValue directly.
                        returnValue = HaltExperiment("task generation completed", connection)
                    End If
                End If
            End If

        End If

        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failureText)
        MonitorActions = returnValue
    End Function

    ''' <summary>
    ''' Builds a text report of the project, experiment, message and best model, then sends it
    ''' through the computer record to m_NotificationEmail.
    ''' </summary>
    Public Function NotifyUser(ByVal messageBody As String, Optional ByVal onHalt As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failureText As String = ""

        If MyComputerRecord IsNot Nothing Then

            ' With invalid notification settings, a halt notice is skipped and still returns True;
            ' other notices fail.
            If MyComputerRecord.NotificationSettingsValid Then

                Dim topModel As clsDPModel
                Dim bodyString As String = ""

                ' The body is built as: Project line, Experiment line, a blank line, "Halted: " or
                ' "Notification: " followed by the message, and then, if there is a best model,
                ' its name and email summary.
                bodyString = "Project: " + ProjectName
                bodyString = bodyString + vbCrLf + "Experiment: " + Me.Name

                ' The best model is loaded here and released right after its summary is added.
                topModel = BestModel(connection)

                If onHalt Then
                    bodyString += vbCrLf + vbCrLf + "Halted: "
                Else
                    bodyString += vbCrLf + vbCrLf + "Notification: "
                End If

                bodyString += messageBody

                If topModel IsNot Nothing Then
                    bodyString = bodyString + vbCrLf + vbCrLf + "Best Model: " + topModel.DisplayName
                    bodyString = bodyString + vbCrLf + vbCrLf + topModel.EmailSummary(connection)

                    topModel.ReleaseResources()
                End If


                ' The subject is "Notification from " followed by the experiment name.
                If Not MyComputerRecord.SendNotificiation("Notification from " + Me.Name, bodyString, m_NotificationEmail) Then
                    returnValue = False
                    failureText = "SendNotificiation failed."
                End If
            ElseIf Not onHalt Then
                returnValue = False
                failureText = "NotificationSettingsValid failed."
            End If
        Else
            returnValue = False
            failureText = "MyComputerRecord not available."
        End If

        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failureText)

        NotifyUser = returnValue
    End Function

    ''' <summary>
    ''' Runs two passes: model garbage collection for the overall best model and for each partial
    ''' index, then preprocessing-column garbage collection. The protection thresholds shrink as the
    ''' database fills and keep shrinking along each scan.
    ''' </summary>
    Public Function HandleGarbageCollection(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal produceReport As Boolean = False) As Boolean


        Dim returnFlag As Boolean = True
        Dim failureText As String = ""


        Try
            If m_State <> ExperimentStateEnum.Deleted Then

                Dim tempInt As Integer
                Dim partialIndex As Integer
                Dim dataWrapper As clsDPDataSetWrapper
                Dim queryString As String
                Dim partialModel As clsDPModel
                Dim bestCombinedModel As clsDPModel
                Dim modelTotal As Integer ' count of models checked
                Dim modelKept As Integer ' used in garbage collection report, the actual number kept due to decided by size
                Dim modelThresholded As Integer
                Dim modelSkipped As Integer
                Dim modelCollected As Integer
                ' Number of leading rows kept untouched: 5 for index 0, and CInt(5 * 0.25) = 1 for
                ' each partial index.
                Dim minModelsKept As Integer = 5
                ' Number of leading preprocessing columns kept untouched before thresholds apply;
                ' a nearly full database lowers it below.
                Dim minPreprocKept As Integer = 100
                Dim minModelThreshold As Integer = INITIAL_THRESHOLD_NUMBEROFWEIGHTS
                Dim minConnectionThreshold As Integer = INITIAL_THRESHOLD_NUMBEROFVALUES
                Dim adjustThresholdsPerEntry As Double = ADJUST_THRESHOLDS_PER_ENTRY

                Dim databasePercent As Double = g_DBAccess.DatabasePercentMaxSize(connection)

                Dim numberModelOutputs As Integer

                Dim dictionaryReport As String

                ' Above 25% full, both size thresholds shrink linearly, reaching zero at 0.25 +
                ' KEEP_DATABASEPERCENTADJUSTMENT. The entry adjustment grows by the excess; for
                ' example, 0.40 full adds 0.15.
                If databasePercent > 0.25 Then
                    minModelThreshold = CInt(minModelThreshold * (1 - (databasePercent - 0.25) / KEEP_DATABASEPERCENTADJUSTMENT))
                    minConnectionThreshold = CInt(minConnectionThreshold * (1 - (databasePercent - 0.25) / KEEP_DATABASEPERCENTADJUSTMENT))
                    adjustThresholdsPerEntry += (databasePercent - 0.25)
                End If

                ' Past KEEP_DATABASEPERCENTADJUSTMENT, the column keep count falls from 100 to 50
                ' over the next 0.25. Halfway through that range it is 50 + 0.5 * 50 = 75.
                If databasePercent > KEEP_DATABASEPERCENTADJUSTMENT Then
                    minPreprocKept = CInt(50 + (1 - (databasePercent - KEEP_DATABASEPERCENTADJUSTMENT) / 0.25) * 50)
                End If

                ' The total project row count multiplies output counts to give the size estimates
                ' compared with the connection threshold.
                numberModelOutputs = CInt(TotalProjectRows(connection, False, Nothing))

                ' Index 0 covers the overall best model; indexes 1 to N cover the partial models.
                For partialIndex = 0 To NumberOfPartialModels()

                    tempInt = minModelsKept
                    partialModel = Nothing
                    bestCombinedModel = Nothing

                    If partialIndex > 0 Then
                        tempInt = CInt(minModelsKept * 0.25)
                        partialModel = BestPartialModel(partialIndex, connection)
                    Else

                        partialModel = BestModel(connection)

                        If partialModel IsNot Nothing Then
                            ' A second best model is also protected, from the other class:
                            ' GreedySearch when the best is BackElimination, otherwise
                            ' BackElimination.
                            Dim selectClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.Neural_BackElimination
                            If partialModel.ProcessingClass(connection) = clsDPTask.ProcessingClassEnum.Neural_BackElimination Then
                                selectClass = clsDPTask.ProcessingClassEnum.Neural_GreedySearch
                            End If

                            bestCombinedModel = BestModel(connection, selectClass)

                        End If
                    End If

                    ' Once a failure or stop request happens, later indexes are not scanned, but
                    ' their protected models are still released below.
                    If returnFlag AndAlso (threadController Is Nothing OrElse Not threadController.StopRequested()) Then

                        Dim tempModelThreshold As Integer = minModelThreshold
                        Dim tempConnectionThreshold As Integer = minConnectionThreshold
                        Dim tempModel As clsDPModel

                        ' The first tempInt rows of each query are kept as returned, so the
                        ' query's row order decides which models survive.
                        queryString = clsDPModel.QueryStringForExperimentGarbageCollection(m_ID, partialIndex)
                        dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection)

                        If dataWrapper IsNot Nothing Then
                            Try

                                modelTotal = 0
                                modelKept = 0
                                modelThresholded = 0
                                modelSkipped = 0
                                modelCollected = 0

                                Do Until dataWrapper.EOF OrElse Not returnFlag OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested())
                                    modelTotal += 1

                                    ' Rows within the keep count are only counted, never loaded.
                                    If modelTotal > tempInt Then

                                        tempModel = New clsDPModel(dataWrapper)

                                        ' A model is spared if it is a protected best model, or if
                                        ' its source task ID equals that best model's task ID.
                                        If partialModel IsNot Nothing AndAlso (tempModel.ID = partialModel.ID OrElse tempModel.SourceTaskIDOfTask(connection) = partialModel.TaskID) Then
                                            modelThresholded += 1
                                        ElseIf bestCombinedModel IsNot Nothing AndAlso (tempModel.ID = bestCombinedModel.ID OrElse tempModel.SourceTaskIDOfTask(connection) = bestCombinedModel.TaskID) Then
                                            modelThresholded += 1
                                        ElseIf tempModel.NumberOfOutputs(connection) * numberModelOutputs <= tempConnectionThreshold OrElse tempModel.NumberOfWeights(connection) <= tempModelThreshold Then
                                            modelThresholded += 1
                                        Else
                                            Dim removedFlag As Boolean = False ' We ignore this.

                                            ' The request may decline to remove the model;
                                            ' removedFlag tells collected from skipped. A failed
                                            ' request ends the scan through returnFlag.
                                            If Not tempModel.RequestGarbageCollection(connection, adjustThresholdsPerEntry, removedFlag) Then
                                                returnFlag = False
                                                failureText = "Model garbage collection failed."
                                            End If

                                            If removedFlag Then
                                                modelCollected += 1
                                            Else
                                                modelSkipped += 1
                                            End If

                                        End If

                                        tempModel.ReleaseResources()


                                        ' After each loaded row, both thresholds drop by 10%
                                        ' whatever the outcome, so later rows must be smaller to
                                        ' be spared. For example, 1000, then 900, then 810.
                                        tempConnectionThreshold = CInt(tempConnectionThreshold * 0.9)
                                        tempModelThreshold = CInt(tempModelThreshold * 0.9)
                                    Else
                                        modelKept += 1 ' this is only for reporting.
                                    End If

                                    dataWrapper.MoveNext()
                                Loop

                                ' Only index 0 produces a report, because the counters are reset
                                ' for each index.
                                If produceReport AndAlso partialIndex = 0 Then
                                    dictionaryReport = "GC Models: Total=" & modelTotal & ", Kept=" & modelKept & ", Thresholded=" & modelThresholded & ", Skipped=" & modelSkipped & ", Collected=" & modelCollected
                                    GenerateMessage(dictionaryReport,
                                                       clsDPMessage.MessageSeverity.Severity_Debug_Info, True)
                                End If

                            Catch ex As Exception
                                returnFlag = False
                                failureText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "Model")
                            Finally
                                dataWrapper.Close()
                                dataWrapper = Nothing
                            End Try
                        Else
                            returnFlag = False
                            failureText = "Could not access models: " & g_DBAccess.GetLastError
                        End If

                    End If

                    If partialModel IsNot Nothing Then partialModel.ReleaseResources()
                    If bestCombinedModel IsNot Nothing Then bestCombinedModel.ReleaseResources()

                Next

                Dim columnModelCount As Integer
                Dim columnsVisited As List(Of Integer)
                Dim minInputCount As Integer

                queryString = clsDPExperimentColumn.QueryStringForExperimentGarbageCollection(m_ID)
                dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection)

                Dim numberOfBanks As Integer

                If dataWrapper IsNot Nothing Then


                    Try

                        ' The column pass starts from the connection threshold as scaled by
                        ' database size, not from the per-model values shrunk during the model
                        ' scan.
                        minInputCount = minConnectionThreshold
                        columnModelCount = 0
                        columnsVisited = New List(Of Integer)

                        modelTotal = 0
                        modelKept = 0
                        modelThresholded = 0
                        modelSkipped = 0
                        modelCollected = 0

                        Do Until dataWrapper.EOF OrElse Not returnFlag OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested())

                            modelTotal += 1

                            Dim tempPreprocColumn As New clsDPExperimentColumn(dataWrapper)
                            Dim tempTaskID As Integer = tempPreprocColumn.SourceTaskID
                            Dim inputBelowThreshold As Boolean = True

                            columnModelCount += 1

                            ' Beyond the keep count, a column whose source task is already in
                            ' columnsVisited counts as kept and is not examined.
                            If columnModelCount > minPreprocKept AndAlso Not columnsVisited.Contains(tempTaskID) Then

                                ' Defaults to one bank when the source task cannot be loaded.
                                numberOfBanks = 1

                                Dim tempTask As clsDPTask = Database_TaskForID(tempTaskID, connection)

                                If tempTask IsNot Nothing Then
                                    numberOfBanks = tempTask.NumberOfOutputs(connection)
                                    tempTask.ReleaseResources()
                                End If

                                ' Rows × banks above the current threshold sends the column to
                                ' garbage collection; otherwise it is counted as thresholded.
                                If numberModelOutputs * numberOfBanks > minInputCount Then

                                    Dim garbageCollectedFlag As Boolean = False
                                    inputBelowThreshold = False
                                    If Not tempPreprocColumn.RequestGarbageCollection(connection, False, garbageCollectedFlag) Then
                                        returnFlag = False
                                        failureText = "Preprocessing garbage collection failed."
                                    End If

                                    If garbageCollectedFlag Then
                                        modelCollected += 1
                                    Else
                                        modelSkipped += 1
                                    End If
                                Else
                                    modelThresholded += 1
                                End If

                                ' The threshold drops by 10% after each examined column, whatever
                                ' the outcome.
                                minInputCount = CInt(minInputCount * 0.9)
                            Else
                                modelKept += 1
                            End If

                            ' inputBelowThreshold stays True for kept and thresholded columns, so
                            ' their source tasks are recorded. Later columns from those tasks are
                            ' then kept. Columns sent to garbage collection do not record their
                            ' task.
                            If inputBelowThreshold AndAlso Not columnsVisited.Contains(tempTaskID) Then
                                columnsVisited.Add(tempTaskID)
                            End If

                            dataWrapper.MoveNext()
                        Loop

                        If produceReport Then
                            dictionaryReport = "GC Columns: Total=" & modelTotal & ", Kept=" & modelKept & ", Thresholded=" & modelThresholded & ", Skipped=" & modelSkipped & ", Collected=" & modelCollected
                            GenerateMessage(dictionaryReport,
                                               clsDPMessage.MessageSeverity.Severity_Debug_Info, True)
                        End If
                    Catch ex As Exception
                        returnFlag = False
                        failureText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "Preproc")
                    Finally
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    returnFlag = False
                    failureText = "Could not access prepocessing: " & g_DBAccess.GetLastError
                End If
            End If

        Catch ex As Exception
            returnFlag = False
            failureText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "Outer")
        End Try

        ' The condition passed is True whenever a stop has been requested; the returned value is
        ' still returnFlag alone.
        Me.GenerateFailMessage(returnFlag OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested()), _
                        MethodBase.GetCurrentMethod, failureText)

        HandleGarbageCollection = returnFlag
    End Function

#End Region

End Class
