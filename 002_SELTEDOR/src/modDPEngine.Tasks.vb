' Runs the engine's background maintenance: it routes data for one experiment, cleans project data
' tables after handling delinquent ones, and starts worker threads that evolve tasks, generate
' tasks and monitor alerts. The routing, cleaning, evolution and generation passes each take a
' named database semaphore with NoWait, so while another holder has it the pass is skipped and
' still returns success. Routing and cleaning only claim a row inside the semaphore, by moving it
' to a processing state, and do the long work after the semaphore is released. If the row is still
' marked as processing afterwards, they reset it. Each DoServerProcessing_ check starts a worker
' only when its module-level thread controller is absent or not in use, and only when the database
' reports work. The StartAsynchProcessing_ function then creates or reuses that controller and
' passes it to a new thread, whose body opens its own connection and brackets the work with
' HandleThreadEntry and HandleThreadExit.
Imports System.Threading

Partial Module modDPEngine

#Region "Memeber Variables and Controllers"

#End Region

#Region "Database Cleanup"

    ''' <summary>
    ''' Routes data for at most one experiment per call, because only the first row of the pending
    ''' query is read. The experiment is claimed by setting CreatingRouting while ObtainDataRouting
    ''' is held. GenerateDataRouting runs only after the semaphore is released and the timeout is
    ''' cleared. The function returns True when the semaphore is busy or nothing is pending.
    ''' </summary>
    Private Function DataCleaning_HandleExperimentRouting(
      ByRef connection As clsDPDatabaseConnectionWrapper,
      ByVal threadController As clsDPThreadController) As Boolean

        Dim l_Success As Boolean = True
        Dim l_Detail As String = ""
        ' Stays Nothing unless a row was read; being non-Nothing later decides whether routing and
        ' the state reset run at all.
        Dim l_Experiment As clsDPExperiment = Nothing

        ' One-minute timeout that covers only the claim step; the semaphore call receives this
        ' plus 3, i.e. 1 + 3 = 4.
        Dim l_Timeout_Minutes As Integer = 1

        ' With NoWait, a semaphore held elsewhere skips the whole block, leaving l_Success True
        ' and l_Experiment Nothing, so the call ends quietly with success.
        If g_DBAccess.GetSemaphore(
          "ObtainDataRouting",
          connection,
          clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait,
          l_Timeout_Minutes + 3,
          False,
          clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

            Try

                'Obtained semaphore
                threadController.TimeoutMinutesRemaining = l_Timeout_Minutes

                'Perform experiment routing:
                Dim l_querystring As String = clsDPExperiment.QueryStringForPendingRouting

                ' An empty query string is treated as a failure, not as "no work".
                If l_querystring <> "" Then
                    'Obtain a datatable which contains the table objects of interest:
                    Dim l_DataTableWrapper As clsDPDataSetWrapper =
                      g_DBAccess.GetDataSetWrapper(
                        l_querystring,
                        connection,
                        clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                        MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                        True,
                        False)

                    If Not l_DataTableWrapper Is Nothing Then
                        'We got a datatable successfully
                        Try
                            'Load first row
                            'primary routing editing done in USED, we will complete the research data to tasks transformation here
                            If Not l_DataTableWrapper.EOF AndAlso Not threadController.StopRequested Then
                                ' Only this single row is used; other pending experiments wait for
                                ' later calls. A stop request leaves l_Experiment Nothing, so
                                ' nothing is claimed or reset.
                                l_Experiment = New clsDPExperiment(l_DataTableWrapper)
                                ' The state change happens while the semaphore is still held,
                                ' before the long routing work starts. On failure,
                                ' GenerateDataRouting is skipped below, but the CreatingRouting
                                ' reset check still runs.
                                If Not l_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.CreatingRouting, connection, False, #12/30/1899#) Then
                                    l_Success = False
                                    l_Detail = "Could not set experiment state to creating routing."
                                End If
                            End If

                        Catch ex As Exception
                            l_Success = False
                            l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "inner", "")
                        Finally
                            ' Closed in Finally so the result set is released even when building
                            ' the experiment or SetState throws.
                            l_DataTableWrapper.Close()

                            l_DataTableWrapper = Nothing
                        End Try
                    Else
                        l_Success = False

                        l_Detail = "Could not access experiments: " &
                                   g_DBAccess.GetLastError("")
                    End If
                Else
                    l_Success = False
                    l_Detail = "Could not create query."
                End If

            Catch ex As Exception
                l_Success = False
                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "outer", "")
            Finally

                ' Released in Finally so an exception in the query or claim step still frees the
                ' semaphore before routing work begins.
                g_DBAccess.ReleaseSemaphore(
                  "ObtainDataRouting",
                  connection,
                  True,
                  False,
                  True)
            End Try
        End If

        ' Runs whether or not the semaphore was obtained, so GenerateDataRouting below runs
        ' without the one-minute timeout set earlier.
        threadController.ClearTimeout()

        If Not l_Experiment Is Nothing Then

            If l_Success = True Then
                ' Status is updated only on the successful-claim path, right before the routing
                ' work.
                threadController.SetStatusText(
                  "Shuffling Experiment Data",
                  "",
                  clsDPThreadController.StateEnum.Running)
                If Not l_Experiment.GenerateDataRouting(
                    connection,
                    threadController) Then
                    l_Success = False
                    l_Detail = "GenerateDataRouting failed."
                End If
            End If

            ' Any experiment still in CreatingRouting after this point is put back to
            ' PendingRouting, even after success, so it does not stay claimed. The message records
            ' the cause, checking success first, then timeout, then stop, then plain failure.
            If l_Experiment.State = clsDPExperiment.ExperimentStateEnum.CreatingRouting Then
                Dim statusMessage = "Experiment routing exiting in CreatingRouting state, resetting to PendingRouting (after "
                If l_Success = True Then
                    statusMessage &= "success)."
                ElseIf threadController.HasTimedOut Then
                    statusMessage &= "timed out)."
                ElseIf threadController.StopRequested Then
                    statusMessage &= "stop requested)."
                Else
                    statusMessage &= "fail)."
                End If

                ' Every case here, including success, is logged at warning severity.
                GenerateMessage(statusMessage, clsDPMessage.MessageSeverity.Severity_Warning, Nothing, 0)
                If Not l_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.PendingRouting, connection, False, #12/30/1899#) Then
                    l_Success = False
                    l_Detail &= " Could not set state to PendingExpansion."
                End If
            End If

        End If

        ' The first argument is True when the work succeeded or a stop was requested, so a stopped
        ' run is passed the same value as a successful one.
        General_GenerateFailMessage(l_Success OrElse threadController.StopRequested,
                            Reflection.MethodBase.GetCurrentMethod, l_Detail, "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Processes project data cleaning
    ''' </summary>
    ''' <param name="connection">The connection information for communicating with the DB</param>
    ''' <returns>True for success; False if an error occurred</returns>
    ''' <remarks></remarks>
    Private Function DataCleaning_HandleProjectDataCleaning(
      ByRef connection As clsDPDatabaseConnectionWrapper,
      ByVal threadController As clsDPThreadController) As Boolean

        Dim l_Success As Boolean = True
        Dim l_Detail As String = ""
        ' Stays Nothing unless a table row was read; together with l_Success it gates the cleaning
        ' step after the semaphore is released.
        Dim l_Table As clsDPProjectDataTable = Nothing

        ' One-minute timeout covering the delinquent pass and the claim; the semaphore receives 1
        ' + 3 = 4.
        Dim l_Timeout_Minutes As Integer = 1

        ' With NoWait, a semaphore held elsewhere skips the delinquent pass and the claim
        ' entirely, and the function returns True.
        If g_DBAccess.GetSemaphore(
          "ObtainDataCleaning",
          connection,
          clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait,
          l_Timeout_Minutes + 3,
          False,
          clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

            ' The delinquent pass runs inside this Try, under the semaphore and the timeout. Its
            ' failure does not stop the query below, but it does prevent a table from being
            ' claimed.
            Try

                'Obtained semaphore
                threadController.TimeoutMinutesRemaining = l_Timeout_Minutes

                'Perform delinquent processing:
                If Not DataCleaning_HandleProjectDataCleaningDelinquent(connection, threadController) Then
                    l_Success = False
                    l_Detail = "HandleProjectDataCleaningDelinquent failed."
                End If

                'Perform data cleaning:
                Dim l_querystring As String = clsDPProjectDataTable.QueryStringForCleaningProcessing

                If l_querystring <> "" Then
                    'Obtain a datatable which contains the table objects of interest:
                    Dim l_DataTableWrapper As clsDPDataSetWrapper =
                      g_DBAccess.GetDataSetWrapper(
                        l_querystring,
                        connection,
                        clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                        MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                        True,
                        False)

                    If Not l_DataTableWrapper Is Nothing Then
                        'We got a datatable successfully
                        Try
                            'Load first row
                            ' A failed delinquent pass claims no table, since the cleaning below would not run.
                            If l_Success AndAlso Not l_DataTableWrapper.EOF AndAlso Not threadController.StopRequested Then
                                ' As with routing, only the first row is claimed per call.
                                l_Table = New clsDPProjectDataTable(l_DataTableWrapper)
                                ' SetState receives the new state followed by the pending state
                                ' the table is moving from; a False return leaves l_Table set but
                                ' blocks the cleaning step.
                                If Not l_Table.SetState(
                                  clsDPProjectDataTable.DataTableStateEnum.CleanData_Processing,
                                  clsDPProjectDataTable.DataTableStateEnum.CleanData_PendingProcessing,
                                  connection) Then
                                    l_Success = False
                                    l_Detail = "Could not set table state to Processing."
                                End If
                            End If

                        Catch ex As Exception
                            l_Success = False
                            l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "inner", "")
                        Finally
                            l_DataTableWrapper.Close()

                            l_DataTableWrapper = Nothing
                        End Try
                    Else
                        l_Success = False

                        l_Detail = "Could not access data: " &
                                   g_DBAccess.GetLastError("")
                    End If
                Else
                    l_Success = False
                    l_Detail = "Could not create query."
                End If

            Catch ex As Exception
                l_Success = False
                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "outer", "")
            Finally

                g_DBAccess.ReleaseSemaphore(
                  "ObtainDataCleaning",
                  connection,
                  True,
                  False,
                  True)
            End Try
        End If

        ' Cleared before PerformCleaning, so the one-minute timeout limits only the delinquent
        ' pass and the claim.
        threadController.ClearTimeout()

        ' Unlike routing, both the cleaning and the state check below run only after a successful
        ' claim; a failed claim gets no reset here.
        If l_Success = True AndAlso Not l_Table Is Nothing Then

            threadController.SetStatusText("Cleaning Project Data", "", clsDPThreadController.StateEnum.Running)

            If Not l_Table.PerformCleaning(
              threadController,
              connection) Then
                l_Success = False
                l_Detail = "PerformCleaning failed."
            End If

            ' A table still in CleanData_Processing after PerformCleaning is moved on. Success,
            ' timeout or stop resets it to CleanData_PendingProcessing with a warning. Any other
            ' failure marks it CleanData_Failed with an error.
            If l_Table.State = clsDPProjectDataTable.DataTableStateEnum.CleanData_Processing Then
                Dim l_messagetext As String
                Dim l_severity As clsDPMessage.MessageSeverity

                l_messagetext = "Project data cleaning exiting in processing state, resetting to pending (after "
                l_severity = clsDPMessage.MessageSeverity.Severity_Warning

                If l_Success = True Then
                    l_messagetext &= "success)."
                ElseIf threadController.HasTimedOut Then
                    l_messagetext &= "timed out)."
                ElseIf threadController.StopRequested Then
                    l_messagetext &= "stop requested)."
                Else
                    ' The text is replaced rather than appended here, so the error message carries
                    ' no "after" clause.
                    l_messagetext = "Project data cleaning failed."
                    l_severity = clsDPMessage.MessageSeverity.Severity_Error
                End If

                GenerateMessage(l_messagetext, l_severity, Nothing, 0)
                ' Severity doubles as the switch between the Failed path and the pending-reset
                ' path.
                If l_severity = clsDPMessage.MessageSeverity.Severity_Error Then
                    If Not l_Table.SetState(
                       clsDPProjectDataTable.DataTableStateEnum.CleanData_Failed,
                       clsDPProjectDataTable.DataTableStateEnum.CleanData_Processing,
                       connection) Then
                        l_Success = False
                        l_Detail &= " Could not set table state to Failed."
                    End If
                Else
                    If Not l_Table.SetState(
                       clsDPProjectDataTable.DataTableStateEnum.CleanData_PendingProcessing,
                       clsDPProjectDataTable.DataTableStateEnum.CleanData_Processing,
                       connection) Then
                        l_Success = False
                        l_Detail &= " Could not reset table state to PendingCleanProcessing."
                    End If
                End If
            End If

        End If

        General_GenerateFailMessage(l_Success OrElse threadController.StopRequested,
                            Reflection.MethodBase.GetCurrentMethod, l_Detail, "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Handles delinquent project data tables
    ''' </summary>
    ''' <param name="connection">The connection information for communicating with the DB</param>
    ''' <returns>True for success; False if an error occurred</returns>
    ''' <remarks></remarks>
    Private Function DataCleaning_HandleProjectDataCleaningDelinquent(
     ByRef connection As clsDPDatabaseConnectionWrapper,
     threadController As clsDPThreadController) As Boolean

        ' The delinquent query is built from time read from the database over this connection, not
        ' from the local clock.
        Dim l_querystring As String
        Dim l_Success As Boolean = True
        Dim l_Detail As String = ""

        'Perform delinquent processing:
        l_querystring = clsDPProjectDataTable.QueryStringForDelinquent(g_DBAccess.GetDatabaseTime(connection, False))

        If l_querystring <> "" Then
            'Obtain a datatable which contains the table objects of interest:
            Dim l_DataTableWrapper As clsDPDataSetWrapper =
                g_DBAccess.GetDataSetWrapper(
                    l_querystring,
                    connection,
                    clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                    MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                    True,
                    False)

            If Not l_DataTableWrapper Is Nothing Then
                'We got a datatable successfully
                Try
                    ' Every delinquent row is handled, not just the first. A failing row does not
                    ' stop the loop, so l_Detail keeps only the last failure. A stop request ends
                    ' the loop between rows.
                    Do While Not l_DataTableWrapper.EOF AndAlso Not threadController.StopRequested
                        ' Built from the wrapper's current row, which is why MoveNext must come
                        ' after it in each pass.
                        Dim l_Table As New clsDPProjectDataTable(l_DataTableWrapper)

                        If Not l_Table.HandleDelinquent(connection) Then
                            l_Success = False
                            l_Detail = "Could not handle delinquent."
                        End If

                        l_DataTableWrapper.MoveNext()

                    Loop
                Catch ex As Exception
                    l_Success = False
                    l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "delinquent", "")
                Finally
                    l_DataTableWrapper.Close()

                    l_DataTableWrapper = Nothing
                End Try
            Else
                l_Success = False
                l_Detail = "Could not access data: " &
                           g_DBAccess.GetLastError("")
            End If
        Else
            l_Success = False
            l_Detail = "Could not create query."
        End If

        ' Reports its own failure here; the caller also records its own detail for the same case.
        General_GenerateFailMessage(l_Success OrElse threadController.StopRequested,
                            Reflection.MethodBase.GetCurrentMethod, l_Detail, "")

        Return l_Success
    End Function

#End Region

#Region "Task Evolution"

    ''' <summary>
    ''' Starts the task-evolution worker only when no controller exists or it is not in use, crucial
    ''' processing is allowed, and the database reports evolution is needed. In every other case it
    ''' does nothing and returns True; only a failed start yields False.
    ''' </summary>
    Private Function DoServerProcessing_CheckForTaskEvolution(
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim l_Success As Boolean = True

        If l_ThreadController_EvolveTasks Is Nothing OrElse Not l_ThreadController_EvolveTasks.IsInUse Then
            ' connection may be Nothing; it is handed ByRef to both database checks unchanged.
            If CanHandleCrucialProcessing(connection) Then
                If Database_TaskEvolutionNeeded(connection) Then
                    l_Success = StartAsynchProcessing_EvolveTasks()
                End If
            End If
        End If

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Creates the evolve-tasks controller on first use and calls Reuse on it afterwards. It then
    ''' starts Thread_EvolveTasks on a new thread named after the controller, passing the controller
    ''' as the thread argument. If Reuse returns False, no thread is started.
    ''' </summary>
    Private Function StartAsynchProcessing_EvolveTasks() As Boolean

        Dim l_NewThread As Thread
        Dim l_Success As Boolean = True

        Try
            If l_ThreadController_EvolveTasks Is Nothing Then
                l_ThreadController_EvolveTasks = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.EvolveTasks)
            Else
                l_Success = l_ThreadController_EvolveTasks.Reuse()
            End If

            If l_Success Then
                l_NewThread = New Thread(New ParameterizedThreadStart(AddressOf Thread_EvolveTasks))
                l_NewThread.Name = l_ThreadController_EvolveTasks.Name
                l_NewThread.Start(l_ThreadController_EvolveTasks)
            End If

        Catch ex As Exception
            ' The exception itself is not passed on; the failure is reported below with empty
            ' detail.
            l_Success = False
        End Try

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Worker body for task evolution. It opens its own connection, takes the EvolveTasks
    ''' semaphore, and evolves each pending experiment within a shared 60-second budget. It stops at
    ''' the first failing experiment, at the end of the rows, or on a stop request.
    ''' </summary>
    Private Sub Thread_EvolveTasks(ByVal threadController As clsDPThreadController)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' This code executes on a different thread than all other
        ' asynch processing. Any data accessed here must either be
        ' SyncLocked, accessed with methods that are SyncLocked, or else be only
        ' within the context of this thread.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim l_Success As Boolean = True
        Dim l_Detail As String = ""

        'Attempt to Handle thread entry and exit code:
        If threadController.HandleThreadEntry Then
            Try
                threadController.SetStatusText("Evolve Tasks", "", clsDPThreadController.StateEnum.Running)

                Dim l_Connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim l_ConnIsNew = False

                ' l_ConnIsNew, set by this call, is passed back to
                ' Database_CloseConnectionIfNeeded in the Finally below so the close matches the
                ' open.
                If Database_OpenConnectionIfNeeded(l_Connection, l_ConnIsNew, True, True, "", 0) Then
                    Try

                        ' Whole-run budget in seconds. The semaphore value is Ceiling(60 / 60) + 3
                        ' = 4; raising this to 90 would give Ceiling(1.5) + 3 = 5.
                        Dim EVOLUTION_TIMEOUT_SECONDS As Integer = 60

                        If g_DBAccess.GetSemaphore(
                            "EvolveTasks",
                            l_Connection,
                            clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait,
                            Math.Ceiling(EVOLUTION_TIMEOUT_SECONDS / 60) + 3,
                            False,
                            clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                            Try
                                ' The overall deadline starts from UTC now, measured after the
                                ' semaphore was obtained.
                                Dim l_finalProcessDateTime As DateTime = DateTime.UtcNow.AddSeconds(EVOLUTION_TIMEOUT_SECONDS)
                                Dim l_experimentQuery = clsDPExperiment.QueryStringForPendingTaskEvolution()

                                ' This query alone uses the NotForwardOnly lock type, and it is
                                ' also the only result here whose RecordCount is read.
                                If l_experimentQuery <> "" Then
                                    'Obtain a datatable which contains the table objects of interest:
                                    Dim l_experimentData As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(
                                        l_experimentQuery,
                                        l_Connection,
                                        clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly,
                                        MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                                        True,
                                        False)

                                    If Not l_experimentData Is Nothing Then
                                        Try

                                            ' Experiment count used to split the budget; the
                                            ' division happens only inside the loop, which needs
                                            ' at least one row.
                                            Dim numExperiments = CInt(l_experimentData.RecordCount)
                                            Dim experimentProcessingEnd As Date

                                            ' Set before the loop so the first StopRequested check
                                            ' measures against the overall deadline.
                                            threadController.TimeoutUTCTime = l_finalProcessDateTime

                                            Do While Not l_experimentData.EOF AndAlso l_Success AndAlso Not threadController.StopRequested(True)

                                                Dim l_experiment = New clsDPExperiment(l_experimentData)
                                                Dim numTasks As Integer = 0

                                                'Make sure we don't time out before starting to evolve the next experiment
                                                experimentProcessingEnd = DateTime.UtcNow.AddSeconds(EVOLUTION_TIMEOUT_SECONDS / numExperiments)
                                                ' Each experiment gets an equal share counted from
                                                ' its own start, capped at the overall deadline.
                                                ' With 4 experiments each gets 15 seconds, but one
                                                ' starting 50 seconds in is capped to the remaining
                                                ' 10.
                                                If experimentProcessingEnd > l_finalProcessDateTime Then experimentProcessingEnd = l_finalProcessDateTime
                                                threadController.TimeoutUTCTime = experimentProcessingEnd

                                                ' The result feeds the loop condition, so a False
                                                ' here ends the run, and the remaining experiments
                                                ' wait for a later thread.
                                                l_Success = l_experiment.ExpandTasks_EvolveTasks(
                                                  threadController, numTasks, l_Connection)
                                                If Not l_Success Then
                                                    l_Detail = "ExpandTasks_EvolveTasks failed."
                                                End If

                                                l_experimentData.MoveNext()
                                                ' The overall deadline is restored so that the
                                                ' StopRequested check between experiments measures
                                                ' against the whole budget, not the slice just used.
                                                threadController.TimeoutUTCTime = l_finalProcessDateTime
                                            Loop
                                        Catch ex As Exception
                                            l_Success = False
                                            l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "experiment", "")
                                        Finally
                                            ' Closed in Finally whether the loop finished, stopped
                                            ' on failure, or threw.
                                            l_experimentData.Close()
                                            l_experimentData = Nothing
                                        End Try
                                    Else
                                        l_Success = False

                                        l_Detail = "Could not access experiments: " &
                                                   g_DBAccess.GetLastError("")
                                    End If
                                Else
                                    l_Success = False
                                    l_Detail = "Could not get experiment query."
                                End If
                            Catch ex As Exception
                                l_Success = False
                                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "outer", "")
                            Finally

                                ' Released before the connection is closed in the enclosing
                                ' Finally, since the release uses that connection.
                                g_DBAccess.ReleaseSemaphore(
                                  "EvolveTasks",
                                  l_Connection,
                                  True,
                                  False,
                                  True)
                            End Try
                        End If

                    Catch ex As Exception
                        l_Success = False
                        l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "connection", "")
                    Finally
                        ' Runs on every path after the open succeeded, including when the
                        ' semaphore was busy or an exception occurred.
                        Database_CloseConnectionIfNeeded(l_Connection, l_ConnIsNew, True)
                    End Try
                Else
                    l_Success = False
                    l_Detail = "Could not get connection."
                End If

            Catch ex As Exception
                l_Success = False
                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "", "")
            Finally
                ' HandleThreadExit is evaluated first, so it is always called once entry
                ' succeeded. An exit failure replaces the detail only when nothing earlier had
                ' failed.
                If Not threadController.HandleThreadExit AndAlso l_Success Then
                    l_Success = False
                    l_Detail = "HandleThreadExit failed."
                End If
            End Try
        Else
            'This construct is used because the end thread activities must be performed whether or not this execution succeeded
            l_Success = False
            l_Detail = "HandleThreadEntry failed."
        End If

        General_GenerateFailMessage(l_Success OrElse threadController.StopRequested,
                            Reflection.MethodBase.GetCurrentMethod, l_Detail, "")
    End Sub

#End Region

#Region "Task/Subtask Generation"

    ''' <summary>
    ''' Same gating as task evolution, using the generate-tasks controller and
    ''' Database_TaskGenerationNeeded; it returns True when the worker is busy or no generation is
    ''' needed.
    ''' </summary>
    Private Function DoServerProcessing_CheckForTaskGeneration(
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim l_Success As Boolean = True

        If l_ThreadController_GenerateTasks Is Nothing OrElse Not l_ThreadController_GenerateTasks.IsInUse Then
            If CanHandleCrucialProcessing(connection) Then
                If Database_TaskGenerationNeeded(connection) Then
                    l_Success = StartAsynchProcessing_GenerateTasks()
                End If
            End If
        End If

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Creates or reuses the generate-tasks controller and starts Thread_GenerateTasks on a thread
    ''' named after it, passing the controller as the thread argument.
    ''' </summary>
    Private Function StartAsynchProcessing_GenerateTasks() As Boolean

        Dim l_NewThread As Thread
        Dim l_Success As Boolean = True

        Try
            If l_ThreadController_GenerateTasks Is Nothing Then
                l_ThreadController_GenerateTasks = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.GenerateTasks)
            Else
                l_Success = l_ThreadController_GenerateTasks.Reuse()
            End If

            If l_Success Then
                l_NewThread = New Thread(New ParameterizedThreadStart(AddressOf Thread_GenerateTasks))
                l_NewThread.Name = l_ThreadController_GenerateTasks.Name
                l_NewThread.Start(l_ThreadController_GenerateTasks)
            End If

        Catch ex As Exception
            l_Success = False
        End Try

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Worker body for task generation. Under the GenerateTasks semaphore it expands tasks for each
    ''' experiment pending generation. Then, only if all of those succeeded, it returns delinquent
    ''' running work units to Pending.
    ''' </summary>
    Private Sub Thread_GenerateTasks(ByVal threadController As clsDPThreadController)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' This code executes on a different thread than all other
        ' asynch processing. Any data accessed here must either be
        ' SyncLocked, accessed with methods that are SyncLocked, or else be only
        ' within the context of this thread.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim l_Success As Boolean = True
        Dim l_Detail As String = ""

        'Attempt to Handle thread entry and exit code:
        If threadController.HandleThreadEntry Then
            Try
                threadController.SetStatusText("Generate Tasks", "", clsDPThreadController.StateEnum.Running)

                Dim l_Connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim l_ConnIsNew = False

                If Database_OpenConnectionIfNeeded(l_Connection, l_ConnIsNew, True, True, "", 0) Then
                    Try

                        ' Semaphore value is Ceiling(60 / 60) + 3 = 4, matching the evolve worker.
                        Dim GENERATION_TIMEOUT_SECONDS As Integer = 60

                        If g_DBAccess.GetSemaphore(
                         "GenerateTasks",
                         l_Connection,
                         clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait,
                         Math.Ceiling(GENERATION_TIMEOUT_SECONDS / 60) + 3,
                         False,
                         clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                            Try
                                ' One 60-second timeout set once for the whole run, unlike the
                                ' per-experiment slices used by task evolution.
                                threadController.TimeoutSecondsRemaining = GENERATION_TIMEOUT_SECONDS
                                ' The same l_Full variable is handed to every experiment's
                                ' ExpandTasks_GenerateTasks call in this run.
                                Dim l_Full As Boolean = False

                                'Process tasks from new experiments:
                                Dim l_querystring = clsDPExperiment.QueryStringForPendingTaskGeneration()

                                If l_querystring <> "" Then
                                    'Obtain a datatable which contains the table objects of interest:
                                    Dim l_DataTableWrapper As clsDPDataSetWrapper =
                                      g_DBAccess.GetDataSetWrapper(
                                        l_querystring,
                                        l_Connection,
                                        clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                        MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                                        True,
                                        False)

                                    If Not l_DataTableWrapper Is Nothing Then
                                        'We got a datatable successfully
                                        Try
                                            'Load first row
                                            Do While Not l_DataTableWrapper.EOF AndAlso l_Success AndAlso Not threadController.StopRequested(True)

                                                ' Built from the current row. A failed expansion
                                                ' ends the loop through l_Success without setting
                                                ' l_Detail.
                                                Dim l_Experiment As New clsDPExperiment(l_DataTableWrapper)
                                                Dim numTasks As Integer = 0

                                                'primary routing editing done in USED, we will complete the research data to tasks transformation here
                                                l_Success = l_Experiment.ExpandTasks_GenerateTasks(l_Full, threadController, numTasks, l_Connection)
                                                l_DataTableWrapper.MoveNext()

                                            Loop
                                        Catch ex As Exception
                                            l_Success = False
                                            l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "experiment", "")
                                        Finally
                                            l_DataTableWrapper.Close()

                                            l_DataTableWrapper = Nothing
                                        End Try
                                    Else
                                        l_Success = False

                                        l_Detail = "Could not access experiments: " &
                                                   g_DBAccess.GetLastError("")
                                    End If
                                Else
                                    l_Success = False
                                    l_Detail = "Could not get experiment query."
                                End If

                                ' Delinquent work units are handled only when every experiment
                                ' expanded successfully; any earlier failure skips this block.
                                If l_Success Then

                                    'Process delinquent work units:
                                    '=========================================================================
                                    l_querystring = clsDPWorkUnit.QueryStringForDelinquent_Minutes(g_DBAccess.GetDatabaseTime(l_Connection, False), 15)

                                    ' The delinquent query gets 15 as its minute count, measured
                                    ' against time read from the database.
                                    If l_querystring <> "" Then
                                        'Obtain a datatable which contains the table objects of interest:
                                        Dim l_DataTableWrapper As clsDPDataSetWrapper =
                                          g_DBAccess.GetDataSetWrapper(
                                            l_querystring,
                                            l_Connection,
                                            clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                            MAXIMUM_WORKTIME_MAINTENANCE_MINUTES,
                                            True,
                                            False)

                                        If Not l_DataTableWrapper Is Nothing Then
                                            'We got a datatable successfully
                                            Try
                                                Do While Not l_DataTableWrapper.EOF AndAlso l_Success AndAlso Not threadController.StopRequested(True)

                                                    Dim l_WorkUnit As New clsDPWorkUnit(l_DataTableWrapper)

                                                    ' Only Running units are changed; units in any other
                                                    ' state are just released and skipped.
                                                    If l_WorkUnit.State = clsDPWorkUnit.WorkUnitStateEnum.Running Then
                                                        ' PercentComplete is formatted with "0.#", so 40
                                                        ' prints as 40 and 37.46 as 37.5.
                                                        GenerateMessage(
                                                                "Setting delinquent work unit to pending, last status of " & l_WorkUnit.LastStatusUpdate & " of " & l_WorkUnit.PercentComplete.ToString("0.#") & "% on " &
                                                                Database_ComputerNameForComputerID(l_WorkUnit.ComputerID, Nothing) & ": " &
                                                                l_WorkUnit.ReportString,
                                                                clsDPMessage.MessageSeverity.Severity_Info, Nothing, 0)
                                                        ' A failed SetState ends the loop through l_Success,
                                                        ' leaving later rows for another run.
                                                        l_Success = _
                                                          l_WorkUnit.SetState(
                                                            clsDPWorkUnit.WorkUnitStateEnum.Pending,
                                                            l_Connection, "", True)
                                                    End If

                                                    ' Called for every row, Running or not, before
                                                    ' advancing.
                                                    l_WorkUnit.ReleaseResources()

                                                    l_DataTableWrapper.MoveNext()

                                                Loop

                                            Catch ex As Exception
                                                l_Success = False
                                                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "inner", "")
                                            Finally
                                                l_DataTableWrapper.Close()

                                                l_DataTableWrapper = Nothing
                                            End Try
                                        Else
                                            l_Success = False

                                            l_Detail = "Could not access work units: " &
                                                       g_DBAccess.GetLastError("")
                                        End If
                                    Else
                                        l_Success = False
                                        l_Detail = "Could not create query."
                                    End If
                                End If

                            Catch ex As Exception
                                l_Success = False
                                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "outer", "")
                            Finally
                                g_DBAccess.ReleaseSemaphore(
                                  "GenerateTasks",
                                  l_Connection,
                                  True,
                                  False,
                                  True)
                            End Try
                        End If
                    Catch ex As Exception
                        l_Success = False
                        l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "connection", "")
                    Finally
                        Database_CloseConnectionIfNeeded(l_Connection, l_ConnIsNew, True)
                    End Try
                Else
                    l_Success = False
                    l_Detail = "Could not get connection."
                End If

            Catch ex As Exception
                l_Success = False
                l_Detail = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod, "", "")
            Finally
                ' As in the evolve worker, exit handling always runs, and it overrides the detail
                ' only when the run had otherwise succeeded.
                If Not threadController.HandleThreadExit AndAlso l_Success Then
                    l_Success = False
                    l_Detail = "HandleThreadExit failed."
                End If
            End Try
        Else
            'This construct is used because the end thread activities must be performed whether or not this execution succeeded
            l_Success = False
            l_Detail = "HandleThreadEntry failed."
        End If

        General_GenerateFailMessage(l_Success OrElse threadController.StopRequested,
                            Reflection.MethodBase.GetCurrentMethod, l_Detail, "")
    End Sub

#End Region

#Region "Alert Monitoring"

    ''' <summary>
    ''' Starts the alert monitor only when its controller is absent or not in use, crucial
    ''' processing is allowed, and an experiment is active or project processing is required. The
    ''' second database check runs only when the first returns False.
    ''' </summary>
    Private Function DoServerProcessing_MonitorAlerts(
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim l_Success As Boolean = True

        If l_ThreadController_MonitorAlerts Is Nothing OrElse Not l_ThreadController_MonitorAlerts.IsInUse Then
            If CanHandleCrucialProcessing(connection) Then
                If Database_HaveActiveExperiments(connection) OrElse Database_ProjectProcessingRequired(connection) Then
                    l_Success = StartAsynchProcessing_MonitorAlerts()
                End If
            End If
        End If

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

    ''' <summary>
    ''' Same create-or-Reuse and thread start as the other workers, with Thread_MonitorAlerts as the
    ''' entry point receiving the controller.
    ''' </summary>
    Private Function StartAsynchProcessing_MonitorAlerts() As Boolean

        Dim l_NewThread As Thread
        Dim l_Success As Boolean = True

        Try
            If l_ThreadController_MonitorAlerts Is Nothing Then
                l_ThreadController_MonitorAlerts = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.MonitorAlerts)
            Else
                l_Success = l_ThreadController_MonitorAlerts.Reuse()
            End If

            If l_Success Then
                l_NewThread = New Thread(New ParameterizedThreadStart(AddressOf Thread_MonitorAlerts))
                l_NewThread.Name = l_ThreadController_MonitorAlerts.Name
                l_NewThread.Start(l_ThreadController_MonitorAlerts)
            End If
        Catch ex As Exception
            ' The exception is not passed on; the failure is reported below with empty detail.
            l_Success = False
        End Try

        General_GenerateFailMessage(l_Success, Reflection.MethodBase.GetCurrentMethod, "", "")

        Return l_Success
    End Function

#End Region

End Module
