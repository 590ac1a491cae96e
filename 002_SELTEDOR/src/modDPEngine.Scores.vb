' Runs background maintenance for the engine on dedicated threads: an alert loop that generates
' project statistics and monitors active experiments, a score-propagation pass, and the start of
' an object-deletion thread. The two DoServerProcessing_CheckFor... functions are polled with an
' optional connection. Each starts a worker through its StartAsynchProcessing_... function only
' when the module-level controller for that job is absent or idle and the database reports work to
' do. The starter creates or reuses that controller, names the thread after it and passes it as
' the thread argument, so the controller is the state shared between the polling side and the
' worker. Score propagation runs in a fixed order: experiment columns mark tasks, tasks mark
' derived tasks, and pending tasks then have their importance recomputed.
Imports System.Threading

Partial Module modDPEngine

    ''' <summary>
    ''' Work budget for the alert loop, in seconds: 5 * 60 = 300. Thread_MonitorAlerts copies it
    ''' into TimeoutSecondsRemaining and divides it by 60 to size the semaphore timeout.
    ''' </summary>
    Private Const MAXIMUM_WORKTIME_MONITORALERTS_SECONDS As Integer = 5 * 60

#Region "Alerts"

    ''' <summary>
    ''' Worker for the alert loop, started with its thread controller. Each pass processes models
    ''' that need project processing, then monitors every active experiment, and repeats until a
    ''' stop is requested, a step fails, or no active experiment is left.
    ''' </summary>
    Private Sub Thread_MonitorAlerts( _
        ByVal threadController As clsDPThreadController)

        ' Outcome for the whole thread. Each failing step sets both values, so when several steps
        ' fail, the message from the last one is the one reported.
        Dim blnSuccess As Boolean = True
        Dim strFailureMessage As String = ""

        ' If entry fails, no work runs, HandleThreadExit is not called, and only the entry failure
        ' is reported.
        If threadController.HandleThreadEntry() Then

            Try

                threadController.SetStatusText("Monitor Alerts", "", clsDPThreadController.StateEnum.Running)

                'Defensive MonitorAlerts work.
                ' Execute the MonitorAlerts work soft-locked within a 5-minute timeout duration.
                ' If the work goes beyond the usual database timeout periods, that is fine so long as
                ' the GetSemaphore timeout is larger.
                Dim timeBudgetMinutes As Integer = MAXIMUM_WORKTIME_MONITORALERTS_SECONDS
                ' Takes the "MonitorAlerts" semaphore without waiting. Its timeout is Ceiling(300
                ' / 60) + 3 = 8, which keeps it longer than the work budget. If it is not granted,
                ' the whole block is skipped and blnSuccess stays True, so a busy semaphore is not
                ' reported as a failure.
                If g_DBAccess.GetSemaphore( _
                    "MonitorAlerts", _
                        Nothing, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, _
                        CShort(Math.Ceiling(timeBudgetMinutes / 60) + 3), False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                    ' This Try exists so that the Finally releases the semaphore after it was
                    ' granted, however the loop ends.
                    Try

                        ' Gives the controller the 300-second budget before the first pass.
                        threadController.TimeoutSecondsRemaining = timeBudgetMinutes
                        Dim blnContinue As Boolean = True
                        ' Each pass opens its own connection and closes it in the Finally below,
                        ' so no connection is held across the sleep between passes.
                        While blnContinue AndAlso blnSuccess AndAlso Not threadController.StopRequested(True)
                            Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                            Dim blnConnectionOpenedLocally As Boolean = False
                            ' The opened-locally flag is handed back to
                            ' Database_CloseConnectionIfNeeded in the Finally, so the close
                            ' matches how this call obtained the connection.
                            If Database_OpenConnectionIfNeeded(connection, blnConnectionOpenedLocally, True, True, "", 0) Then

                                Try

                                    ' The model query is built from the database's clock rather
                                    ' than the local one. An empty query string counts as a
                                    ' failure.
                                    Dim strSQLScript_GetModels As String = clsDPModel.QueryStringForProjectProcessingRequired(g_DBAccess.GetDatabaseTime(connection, False))
                                    If strSQLScript_GetModels <> "" Then
                                        Dim datasetModels As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                                          strSQLScript_GetModels, _
                                          connection, _
                                          clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                                          MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                                          True)
                                        If Not datasetModels Is Nothing Then

                                            Try

                                                ' A failed model clears blnSuccess, which ends this
                                                ' loop before the remaining models are processed.
                                                While (Not datasetModels.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                                                    Dim model As clsDPModel = New clsDPModel(datasetModels)
                                                    If Not model.GenerateProjectStatisticsTask(connection) Then
                                                        blnSuccess = False
                                                        strFailureMessage = "GenerateProjectStatisticsTask failed."
                                                    End If

                                                    ' Released for every model, whether or not its
                                                    ' statistics task succeeded.
                                                    model.ReleaseResources()

                                                    datasetModels.MoveNext()
                                                End While

                                            Catch exModels As Exception
                                                blnSuccess = False
                                                strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exModels, System.Reflection.MethodBase.GetCurrentMethod, "model")

                                            Finally
                                                ' Closed in Finally, so the dataset is released on
                                                ' success, on failure and on exception.
                                                datasetModels.Close()
                                                datasetModels = Nothing
                                            End Try
                                        Else
                                            blnSuccess = False
                                            strFailureMessage = "Could not access models: " & g_DBAccess.GetLastError()
                                        End If
                                    Else
                                        blnSuccess = False
                                        strFailureMessage = "Could not get model query."
                                    End If

                                    ' Do experiment work

                                    Dim strSQLScript_GetExperiments As String = clsDPExperiment.QueryStringForActiveExperiments()
                                    ' The experiment step runs even after the model step failed.
                                    ' Its loop tests blnSuccess, though, so in that case no
                                    ' experiment is processed.
                                    If strSQLScript_GetExperiments <> "" Then
                                        Dim datasetExperiments As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                                          strSQLScript_GetExperiments, _
                                          connection, _
                                          clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                                          MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                                          True)
                                        If Not datasetExperiments Is Nothing Then

                                            Try

                                                ' An empty experiment set clears blnContinue. That
                                                ' ends the outer loop after this pass and skips the
                                                ' sleep.
                                                If datasetExperiments.EOF() Then
                                                    blnContinue = False
                                                Else

                                                    While (Not datasetExperiments.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(False))

                                                        Dim experiment As clsDPExperiment = New clsDPExperiment(datasetExperiments)
                                                        threadController.SetStatusText("Monitoring " & experiment.Name, "", clsDPThreadController.StateEnum.Running)
                                                        ' The result is assigned directly to blnSuccess, so
                                                        ' one failed experiment ends this loop and the outer
                                                        ' one.
                                                        blnSuccess = experiment.MonitorActions(threadController, connection)

                                                        ' A pending task-priority update is applied only
                                                        ' when monitoring that experiment succeeded.
                                                        If blnSuccess AndAlso experiment.PendingTaskPriorityUpdate <> clsDPExperiment.PendingTaskPriorityUpdateEnum.None Then
                                                            blnSuccess = experiment.UpdatePendingTaskImportanceOnThread(connection)
                                                        End If

                                                        datasetExperiments.MoveNext()
                                                    End While

                                                End If

                                            Catch exExperiments As Exception
                                                blnSuccess = False
                                                strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exExperiments, System.Reflection.MethodBase.GetCurrentMethod, "inner")

                                            Finally
                                                datasetExperiments.Close()
                                                datasetExperiments = Nothing
                                            End Try
                                        Else
                                            blnSuccess = False
                                            strFailureMessage = "Could not access experiments: " & g_DBAccess.GetLastError()
                                        End If
                                    Else
                                        blnSuccess = False
                                        strFailureMessage = "Could not create query."
                                    End If

                                Catch exConnection As Exception
                                    blnSuccess = False
                                    strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exConnection, System.Reflection.MethodBase.GetCurrentMethod, "connection")

                                Finally
                                    ' Runs on every path out of the pass, including exceptions
                                    ' caught above.
                                    Database_CloseConnectionIfNeeded(connection, blnConnectionOpenedLocally, True)
                                    connection = Nothing

                                End Try

                            Else
                                blnSuccess = False
                                strFailureMessage = "Could not get connection."
                            End If

                            ' Sleeps only when another pass is due. After a stop, a failure or an
                            ' empty experiment set, the loop exits without waiting.
                            If blnContinue AndAlso blnSuccess AndAlso Not threadController.StopRequested(False) Then
                                Status_Sleep(1, "", False, True, connection)
                            End If

                        End While

                    Catch exOuter As Exception
                        blnSuccess = False
                        strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exOuter, System.Reflection.MethodBase.GetCurrentMethod, "outer")

                    Finally
                        ' Always reached once the semaphore was granted, so the next alert thread
                        ' can take it.
                        g_DBAccess.ReleaseSemaphore("MonitorAlerts", Nothing, True, False, True)
                    End Try

                End If

            Catch ex As Exception
                blnSuccess = False
                strFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)

            Finally
                ' HandleThreadExit is always called after a successful entry. Its failure is
                ' recorded only when nothing failed earlier, so an earlier message is not
                ' overwritten.
                If Not threadController.HandleThreadExit() AndAlso blnSuccess Then
                    blnSuccess = False
                    strFailureMessage = "HandleThreadExit failed."
                End If

            End Try
        Else
            blnSuccess = False
            strFailureMessage = "HandleThreadEntry failed."
        End If

        ' A requested stop counts as success here. A thread that was stopped therefore produces no
        ' failure message, even if a step failed.
        General_GenerateFailMessage(blnSuccess OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod, strFailureMessage)

    End Sub

#End Region

#Region "Misc Processing Maintenance"

    ''' <summary>
    ''' Polled check that starts the score-update thread when needed. It returns True when nothing
    ''' needs to start, and False only when the start itself failed.
    ''' </summary>
    Private Function DoServerProcessing_CheckForUpdateScores( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
        ) As Boolean

        Dim blnSuccess As Boolean = True

        ' A controller that exists and is in use means a score thread is already running, so no
        ' second one is started.
        If l_ThreadController_UpdateScores Is Nothing OrElse Not l_ThreadController_UpdateScores.IsInUse Then

            ' AndAlso short-circuits: the database is asked whether propagation is needed only
            ' after CanHandleCrucialProcessing has passed.
            If CanHandleCrucialProcessing(connection) AndAlso Database_ScorePropagationNeeded(connection) Then
                blnSuccess = StartAsynchProcessing_UpdateScores()
            End If

        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod)
        DoServerProcessing_CheckForUpdateScores = blnSuccess

    End Function

    ''' <summary>
    ''' Starts Thread_UpdateScores on a new thread and returns at once, without waiting for the work
    ''' to finish.
    ''' </summary>
    Private Function StartAsynchProcessing_UpdateScores() As Boolean

        Dim blnSuccess As Boolean = True

        Try
            ' The controller is created on first use and reused afterwards. If Reuse returns
            ' False, no thread is started and False is returned.
            If l_ThreadController_UpdateScores Is Nothing Then
                l_ThreadController_UpdateScores = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.UpdateScores)
            Else
                blnSuccess = l_ThreadController_UpdateScores.Reuse()
            End If

            If blnSuccess Then
                ' The thread takes the controller's name and receives the controller as its
                ' argument. That same object is what DoServerProcessing_CheckForUpdateScores tests
                ' with IsInUse.
                Dim t As New Thread(New ParameterizedThreadStart(AddressOf Thread_UpdateScores)) With {.Name = l_ThreadController_UpdateScores.Name}
                t.Start(l_ThreadController_UpdateScores)
            End If

        Catch ex As Exception
            ' Any exception while creating or starting the thread becomes a False result, which is
            ' reported just below.
            blnSuccess = False
        End Try

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod)
        StartAsynchProcessing_UpdateScores = blnSuccess

    End Function

    ''' <summary>
    ''' Worker for score propagation. Under the "UpdateScores" semaphore it runs three phases in
    ''' order against one shared deadline: experiment columns, then tasks, then tasks pending an
    ''' importance update.
    ''' </summary>
    Private Sub Thread_UpdateScores( _
        ByVal threadController As clsDPThreadController)

        Dim blnSuccess As Boolean = True
        Dim strFailureMessage As String = ""

        If threadController.HandleThreadEntry() Then

            Try

                threadController.SetStatusText("Update Scores", "", clsDPThreadController.StateEnum.Running)

                Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim blnConnectionOpenedLocally As Boolean = False
                ' Unlike the alert loop, the connection is opened before the semaphore is taken,
                ' and the semaphore is requested on that connection.
                If Database_OpenConnectionIfNeeded(connection, blnConnectionOpenedLocally, True, True) Then
                    Try

                        Dim timeBudgetMinutes As Integer = 1
                        ' A one-minute budget, with a semaphore timeout of 1 + 3 = 4 minutes. When
                        ' the semaphore is not granted, the phases are skipped and no failure is
                        ' recorded.
                        If g_DBAccess.GetSemaphore("UpdateScores", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, CShort(timeBudgetMinutes + 3), False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                            Try

                                ' One deadline for all three phases, taken from UTC now plus one
                                ' minute.
                                Dim dtimeTimeout As Date = System.DateTime.UtcNow.AddMinutes(timeBudgetMinutes)
                                threadController.TimeoutUTCTime = dtimeTimeout

                                ' Cuts the controller's remaining seconds to a third for the first
                                ' phase. The second phase halves them again, and the third leaves
                                ' them unchanged.
                                threadController.TimeoutSecondsRemaining /= 3
                                If Not PropagateExperimentColumnScores(threadController, connection) Then
                                    blnSuccess = False
                                    strFailureMessage = "PropagateExperimentColumnScores failed."
                                End If

                                ' Later phases do not depend on earlier ones succeeding; they are
                                ' skipped only once the deadline has passed. For example, if phase
                                ' one takes 70 seconds, phases two and three do not run and no
                                ' failure is recorded for that.
                                If System.DateTime.UtcNow < dtimeTimeout Then
                                    ' The same deadline is assigned again before each later phase.
                                    threadController.TimeoutUTCTime = dtimeTimeout
                                    threadController.TimeoutSecondsRemaining /= 2
                                    If Not PropagateTaskScores(threadController, connection) Then
                                        blnSuccess = False
                                        strFailureMessage = "PropagateTaskScores failed."
                                    End If
                                End If

                                If System.DateTime.UtcNow < dtimeTimeout Then
                                    threadController.TimeoutUTCTime = dtimeTimeout
                                    If Not UpdateTasksPendingImportanceUpdates(threadController, connection) Then
                                        blnSuccess = False
                                        strFailureMessage = "UpdateTasksPendingImportanceUpdates failed."
                                    End If
                                End If

                            Catch exOuter As Exception
                                blnSuccess = False
                                strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exOuter, System.Reflection.MethodBase.GetCurrentMethod, "outer")

                            Finally
                                ' The semaphore is released inside the connection's Try, so this
                                ' happens before the connection is closed below.
                                g_DBAccess.ReleaseSemaphore("UpdateScores", connection, True, False, True)
                            End Try

                        End If

                    Catch exConnection As Exception
                        blnSuccess = False
                        strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exConnection, System.Reflection.MethodBase.GetCurrentMethod, "connection")

                    Finally
                        Database_CloseConnectionIfNeeded(connection, blnConnectionOpenedLocally, True)

                    End Try
                Else
                    blnSuccess = False
                    strFailureMessage = "Could not get connection."
                End If

            Catch ex As Exception
                blnSuccess = False
                strFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)

            Finally
                If Not threadController.HandleThreadExit() AndAlso blnSuccess Then
                    blnSuccess = False
                    strFailureMessage = "HandleThreadExit failed."
                End If
            End Try
        Else
            blnSuccess = False
            strFailureMessage = "HandleThreadEntry failed."
        End If

        ' Unlike the alert loop, a requested stop is not treated as success when reporting here.
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailureMessage)

    End Sub

    ''' <summary>
    ''' For each experiment column that needs score propagation, this function first settles the
    ''' column's place in its improvement chain. It then marks every linked task for an importance
    ''' update, and finally flags the column as propagated.
    ''' </summary>
    Private Function PropagateExperimentColumnScores(ByVal threadController As clsDPThreadController, _
                                                     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strFailureMessage As String = ""

        ' An empty query string counts as a failure, and no column is processed.
        Dim strSQLExpCols As String = clsDPExperimentColumn.QueryStringForScorePropagationNeeded()

        If strSQLExpCols <> "" Then
            Dim datasetExpCols As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                strSQLExpCols, _
                connection, _
                clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                True)

            If Not datasetExpCols Is Nothing Then
                Try

                    ' A failure or a stop ends the loop. Columns not yet reached stay unflagged.
                    While (Not datasetExpCols.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                        Dim experimentColumn As clsDPExperimentColumn = New clsDPExperimentColumn(datasetExpCols)
                        threadController.SetStatusText("Propagate " & experimentColumn.DisplayName, "", clsDPThreadController.StateEnum.Running)

                        ' If this new score has improved the Best Variation of a model then set the
                        ' old model score to Alternate State (and propagate its Task/Child Task scores)

                        If experimentColumn.ImprovementChainColumnID(False) > 0 Then
                            ' Reached only for columns in an improvement chain (chain ID above
                            ' zero). The database picks the column holding the chain's best score.
                            Dim dblOldScore As Double = 0
                            Dim iBestImprovementChainColumnID_NEW As Integer = Database_ExperimentColumnIDForBestImprovementChainScore( _
                                experimentColumn.ImprovementChainColumnID(False), _
                                dblOldScore, _
                                connection)
                            ' This column is now the chain's best. Nothing changes if it is
                            ' already marked BestVariation.
                            If iBestImprovementChainColumnID_NEW = experimentColumn.ID Then
                                If experimentColumn.ImprovementChainState <> clsDPExperimentColumn.ImprovementChainStateEnum.BestVariation Then
                                    If Not experimentColumn.SetImprovementChainState( _
                                        clsDPExperimentColumn.ImprovementChainStateEnum.BestVariation, connection) Then

                                        blnSuccess = False
                                        strFailureMessage = "Set to best failed."
                                    End If
                                    ' Runs even when setting this column to best failed. It passes
                                    ' the chain ID and this column's ID so that the previous best
                                    ' is marked to propagate its change.
                                    If Not Database_MarkToPropagatePreviousBestImprovementChainState( _
                                        experimentColumn.ImprovementChainColumnID(False), _
                                        CInt(experimentColumn.ID), _
                                        connection) Then

                                        blnSuccess = False
                                        strFailureMessage = "Clear old best failed."
                                    End If
                                End If
                            Else
                                ' When this column is not the best, only a column marked
                                ' BestVariation or InitialScore is demoted to AlternateVariation.
                                ' Any other state is left as it is.
                                If experimentColumn.ImprovementChainState = clsDPExperimentColumn.ImprovementChainStateEnum.BestVariation OrElse _
                                   experimentColumn.ImprovementChainState = clsDPExperimentColumn.ImprovementChainStateEnum.InitialScore Then

                                    If Not experimentColumn.SetImprovementChainState( _
                                        clsDPExperimentColumn.ImprovementChainStateEnum.AlternateVariation, connection) Then

                                        blnSuccess = False
                                        strFailureMessage = "Set to alternate failed."

                                    End If
                                End If
                            End If
                        End If

                        ' Selects the task columns for this experiment column, using the column's
                        ' last score update time and the Unset usage type.
                        Dim strSQLTaskCols As String = clsDPTaskColumn.QueryStringForExperimentColumnIDForScorePropagation(CInt(experimentColumn.ID), experimentColumn.LastScoreUpdateTime, clsDPTaskColumn.UsageTypeEnum.Unset)
                        If strSQLTaskCols <> "" Then
                            Dim datasetTaskCols As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                                strSQLTaskCols, _
                                connection, _
                                clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                                MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                                True)
                            If Not datasetTaskCols Is Nothing Then
                                Try

                                    While (Not datasetTaskCols.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                                        Dim taskcolumn As clsDPTaskColumn = New clsDPTaskColumn(datasetTaskCols)
                                        ' Each task is loaded by ID. A missing task counts as a
                                        ' failure and ends both loops.
                                        Dim task As clsDPTask = Database_TaskForID(CInt(taskcolumn.TaskID), connection)
                                        If Not task Is Nothing Then
                                            If Not task.SetImportanceUpdatePending(True, connection) Then
                                                blnSuccess = False
                                                strFailureMessage = "Could not update task ranking."
                                            End If

                                            ' Released only when the task was found.
                                            task.ReleaseResources()
                                        Else
                                            blnSuccess = False
                                            strFailureMessage = "Could not locate task."
                                        End If

                                        datasetTaskCols.MoveNext()
                                    End While

                                Catch exTaskCols As Exception
                                    blnSuccess = False
                                    strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exTaskCols, System.Reflection.MethodBase.GetCurrentMethod, "taskcol")

                                Finally
                                    datasetTaskCols.Close()
                                    datasetTaskCols = Nothing

                                End Try

                            Else
                                blnSuccess = False
                                strFailureMessage = "Could not open task column query."
                            End If
                        Else
                            blnSuccess = False
                            strFailureMessage = "Could not create task column query."
                        End If

                        ' The column is flagged as propagated only if every step for it succeeded
                        ' and no stop was requested. Otherwise it stays unflagged.
                        If blnSuccess AndAlso Not threadController.StopRequested(False) Then
                            blnSuccess = experimentColumn.SetScorePropagated(True, connection)
                        End If
                        datasetExpCols.MoveNext()
                    End While

                Catch exExpCols As Exception
                    blnSuccess = False
                    strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exExpCols, System.Reflection.MethodBase.GetCurrentMethod, "expcol")

                Finally
                    datasetExpCols.Close()
                    datasetExpCols = Nothing

                End Try
            Else
                blnSuccess = False
                strFailureMessage = "Could not open experiment column query."
            End If

        Else
            blnSuccess = False
            strFailureMessage = "Could not get experiment column query."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailureMessage)
        PropagateExperimentColumnScores = blnSuccess

    End Function

    ''' <summary>
    ''' For each task that needs score propagation and whose experiment is not deleted, this
    ''' function marks the tasks derived from it for an importance update. It then flags the source
    ''' task as propagated.
    ''' </summary>
    Private Function PropagateTaskScores(ByVal threadController As clsDPThreadController, _
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strFailureMessage As String = ""

        Dim strSQLTask As String = clsDPTask.QueryStringForScorePropagationNeeded()
        If strSQLTask <> "" Then
            Dim datasetTasks As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                strSQLTask, _
                connection, _
                clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                True)

            If Not datasetTasks Is Nothing Then
                Try

                    While (Not datasetTasks.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                        Dim task As clsDPTask = New clsDPTask(datasetTasks)
                        ' A task whose experiment is deleted is skipped. Its derived tasks are not
                        ' marked and it is not flagged as propagated, but it is still released.
                        If task.ExperimentState(connection) <> clsDPExperiment.ExperimentStateEnum.Deleted Then

                            threadController.SetStatusText("Propagate Task: " & task.DisplayName(Nothing), "", clsDPThreadController.StateEnum.Running)

                            ' Mark the tasks of subsequent iteration levels for an importance update.
                            Dim strSQLTasks As String = clsDPTask.QueryStringForSourceTaskIDForScorePropagation(CInt(task.ID), task.LastImportanceUpdateTime)

                            ' The query for derived tasks uses the source task's ID and its last
                            ' importance update time. An empty string counts as a failure.
                            If strSQLTasks <> "" Then
                                Dim datasetSubTasks As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                                    strSQLTasks, _
                                    connection, _
                                    clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                                    MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                                    True)
                                If Not datasetSubTasks Is Nothing Then
                                    Try

                                        ' A failed derived task ends this loop and, through
                                        ' blnSuccess, the outer one.
                                        While (Not datasetSubTasks.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                                            Dim subtask As clsDPTask = New clsDPTask(datasetSubTasks)

                                            If Not subtask.SetImportanceUpdatePending(True, connection) Then
                                                blnSuccess = False
                                                strFailureMessage = "Could not update task importance."
                                            End If

                                            subtask.ReleaseResources()

                                            datasetSubTasks.MoveNext()
                                        End While

                                    Catch exEvolvedTasks As Exception
                                        blnSuccess = False
                                        strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exEvolvedTasks, System.Reflection.MethodBase.GetCurrentMethod, "evolved task")

                                    Finally
                                        datasetSubTasks.Close()
                                        datasetSubTasks = Nothing

                                    End Try
                                Else
                                    blnSuccess = False
                                    strFailureMessage = "Could not open evolved task query."
                                End If
                            Else
                                blnSuccess = False
                                strFailureMessage = "Could not create evolved task query."
                            End If

                            ' The source task is flagged only after all its derived tasks were
                            ' marked successfully.
                            If blnSuccess AndAlso Not task.SetScorePropagated(True, connection) Then
                                blnSuccess = False
                                strFailureMessage = "Could not set RankingPropagated flag."
                            End If
                        End If
                        ' Released for every task row, whether or not it was skipped.
                        task.ReleaseResources()

                        datasetTasks.MoveNext()
                    End While

                Catch exExpCols As Exception
                    blnSuccess = False
                    strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exExpCols, System.Reflection.MethodBase.GetCurrentMethod, "expcol")

                Finally
                    datasetTasks.Close()
                    datasetTasks = Nothing

                End Try
            Else
                blnSuccess = False
                strFailureMessage = "Could not open task query."
            End If
        Else
            blnSuccess = False
            strFailureMessage = "Could not get task query."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailureMessage)
        PropagateTaskScores = blnSuccess

    End Function

    ''' <summary>
    ''' When any experiment has been adjusted, this function first refreshes the contribution-count
    ''' thresholds of active experiments. It then recomputes importance for every task pending an
    ''' update.
    ''' </summary>
    Private Function UpdateTasksPendingImportanceUpdates(ByVal threadController As clsDPThreadController, _
                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim strFailureMessage As String = ""

        ' Computed once, used to gate the threshold pre-pass, and then passed to each
        ' UpdateImportance call.
        Dim blnHaveAdjustedExperiments As Boolean = Database_HaveAdjustedExperiments(connection)
        If blnHaveAdjustedExperiments Then
            Dim strSQLExperiments As String = clsDPExperiment.QueryStringForActiveExperiments()
            If strSQLExperiments <> "" Then
                ' This query passes Nothing rather than the caller's connection.
                Dim datasetExperiments As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
                  strSQLExperiments, _
                  Nothing, _
                  clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
                  MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
                  True)
                If Not datasetExperiments Is Nothing Then
                    Try

                        ' This loop does not test blnSuccess, and it ignores the threshold call's
                        ' result. Exceptions are caught without changing blnSuccess, so the
                        ' pre-pass never affects the return value.
                        While (Not datasetExperiments.EOF AndAlso Not threadController.StopRequested(True))

                            Dim experiment As clsDPExperiment = New clsDPExperiment(datasetExperiments)
                            ' Thresholds are refreshed only for experiments whose adjust state is
                            ' not Off.
                            If experiment.AdjustExperimentState <> clsDPExperiment.AdjustExperimentStateEnum.Off Then
                                experiment.UpdateAdjustExperimentContributionCountThreshold(connection)
                            End If

                            datasetExperiments.MoveNext()
                        End While

                    Catch exExpCols As Exception

                    Finally
                        datasetExperiments.Close()
                        datasetExperiments = Nothing

                    End Try
                End If
            End If
        End If

        ' Runs whether or not the pre-pass ran. An empty query string counts as a failure.
        Dim strSQLTasks As String = clsDPTask.QueryStringForImportanceUpdatePending()
        If strSQLTasks <> "" Then
            Dim datasetTasks As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              strSQLTasks, _
              connection, _
              clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, _
              MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, _
              True)

            If Not datasetTasks Is Nothing Then
                Try

                    While (Not datasetTasks.EOF AndAlso blnSuccess AndAlso Not threadController.StopRequested(True))

                        Dim task As clsDPTask = New clsDPTask(datasetTasks)
                        ' A failed task stops the loop, and the message names that task.
                        If Not task.UpdateImportance(connection, False, blnHaveAdjustedExperiments) Then
                            blnSuccess = False
                            strFailureMessage = "Could not update task importance: " & task.DisplayName(Nothing)
                        End If
                        task.ReleaseResources()

                        datasetTasks.MoveNext()
                    End While

                Catch exExpCols As Exception
                    blnSuccess = False
                    strFailureMessage = clsDPMessage.GenerateExceptionMessageText(exExpCols, System.Reflection.MethodBase.GetCurrentMethod, "expcol")

                Finally
                    datasetTasks.Close()
                    datasetTasks = Nothing

                End Try
            Else
                blnSuccess = False
                strFailureMessage = "Could not open task query."
            End If
        Else
            blnSuccess = False
            strFailureMessage = "Could not get task query."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strFailureMessage)
        UpdateTasksPendingImportanceUpdates = blnSuccess

    End Function

#End Region

#Region "Delete Objects"

    ''' <summary>
    ''' Polled check that starts the object-deletion thread. It returns True when nothing needs to
    ''' start, and False only when the start failed.
    ''' </summary>
    Private Function DoServerProcessing_CheckForDeleteObjects( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing _
        ) As Boolean

        Dim blnSuccess As Boolean = True

        ' The deletion thread is started only when its controller does not exist yet or is not in
        ' use.
        If l_ThreadController_DeleteObjects Is Nothing OrElse Not l_ThreadController_DeleteObjects.IsInUse Then

            ' Unlike the score check, this one has no CanHandleCrucialProcessing gate; only the
            ' database's report decides.
            If Database_DeleteObjectsNeeded(connection) Then
                blnSuccess = StartAsynchProcessing_DeleteObjects()
            End If

        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod)
        DoServerProcessing_CheckForDeleteObjects = blnSuccess

    End Function

    ''' <summary>
    ''' Creates or reuses the deletion controller in the same way as the score starter. It starts
    ''' Thread_DeleteObjects on a named thread with the controller as its argument.
    ''' </summary>
    Private Function StartAsynchProcessing_DeleteObjects() As Boolean

        Dim blnSuccess As Boolean = True

        Try
            If l_ThreadController_DeleteObjects Is Nothing Then
                l_ThreadController_DeleteObjects = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.DeleteObjects)
            Else
                ' If Reuse returns False, no thread is started and False is returned.
                blnSuccess = l_ThreadController_DeleteObjects.Reuse()
            End If

            If blnSuccess Then
                ' The thread takes the controller's name, and the controller is the object that
                ' DoServerProcessing_CheckForDeleteObjects tests with IsInUse.
                Dim t As New Thread(New ParameterizedThreadStart(AddressOf Thread_DeleteObjects)) With {.Name = l_ThreadController_DeleteObjects.Name}
                t.Start(l_ThreadController_DeleteObjects)
            End If

        Catch ex As Exception
            blnSuccess = False
        End Try

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod)
        StartAsynchProcessing_DeleteObjects = blnSuccess

    End Function

#End Region

End Module
