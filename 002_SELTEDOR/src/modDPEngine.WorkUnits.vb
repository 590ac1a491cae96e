' Picks and runs work units and starts the engine's background threads. GetWorkUnitForProcessing
' holds the "ObtainWorkUnit" database semaphore while it scores one candidate per processing class
' for the experiment needing work. It marks the best candidate Running and stamps that
' experiment's last-claimed time. Worker threads started by
' DoServerProcessing_CheckForAvailableWorkUnits call it in a loop, perform the work, and put any
' unit still Running back to Pending. Neural potential calculation and data cleaning each run on
' one thread whose module-level controller is created once and reused, and a new thread starts
' only when that controller is absent or not in use. Every thread wraps its body in
' HandleThreadEntry/HandleThreadExit and reports failure through General_GenerateFailMessage
' unless a stop was requested.
Partial Module modDPEngine

#Region "Module-wide Variables"
#End Region

#Region "Threads"

#Region "Attributes"
#End Region

#Region "Common Functions"

    ''' <summary>
    ''' Returns Nothing when the semaphore is busy, nothing is claimable, a step fails or a stop is
    ''' requested. The ByRef connection is opened here if needed, and the caller's variable is set
    ''' to Nothing in the outer Finally, so a caller must not reuse it after the call.
    ''' </summary>
    Private Function GetWorkUnitForProcessing(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPWorkUnit

        Dim returnValue As clsDPWorkUnit = Nothing

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""
        Dim blnNeedToCloseConnection As Boolean = False
        ' Becomes True only when the database's per-class running counts add up to more than the
        ' active processor count. Delinquent units are then handled after the semaphore has been
        ' released, still on this connection.
        Dim blnHandleDelinquent As Boolean

        Dim lngExperimentIDNeedingWork As Integer

        Dim processingClassCount() As Integer

        Dim ts As Double
        Dim intLimitingCountMinimum As Integer
        Dim ts2 As Double

        Dim blnInitiallyPreprocessing As Boolean
        Dim blnHasFullModel As Boolean
        Dim blnGreedySearchProcessingExists As Boolean
        Dim eProcessingClass As clsDPTask.ProcessingClassEnum

        ' Everything below, including the semaphore and the delinquent handling, uses this one
        ' connection. If the semaphore is busy (NoWait), the whole claim block is skipped, Nothing
        ' is returned and no failure is reported, so a worker thread just sleeps and asks again.
        If modDPDatabase.Database_OpenConnectionIfNeeded(connection, blnNeedToCloseConnection, True, True, "", 0) Then

            Try
                blnHandleDelinquent = False

                '#Get semaphore to obtain work
                If g_DBAccess.GetSemaphore("ObtainWorkUnit", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, 3, False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                    Try
                        ' Gives the controller 60 seconds for the claim; the inner Finally clears
                        ' this timeout whatever happens.
                        threadController.TimeoutSecondsRemaining = 60

                        '# Check if server accelerator is enabled and no local accelerator device is free
                        Dim blnCheckAcceleratedWork As Boolean = Engine_HaveActiveAcceleratorOnServer() AndAlso (Not Engine_IsAcceleratorAvailable() OrElse (clsDPThreadController.NumberOfActiveAcceleratorThreads(True) >= GetComputerSetting("Accelerator Devices Enabled", 0)))

                        '# Get the next ExperimentID needing work
                        lngExperimentIDNeedingWork = Database_ExperimentIDNeedingProcessing(connection)

                        ' A positive ID scores candidates per class for that experiment. Otherwise
                        ' the fallback branch runs one unscored query with experiment -1 and
                        ' NumberOfClasses and takes its first row.
                        If (lngExperimentIDNeedingWork > 0) Then
                            ' Work units exist

                            blnHasFullModel = Database_ExperimentHasFullModel(lngExperimentIDNeedingWork, connection)

                            ' Five slots, indices 0 to 4, filled by
                            ' Database_GetProcessingClassCounts and indexed by enum value in the
                            ' class loops below.
                            ReDim processingClassCount(4)

                            ' Get the processing counts
                            If Not Database_GetProcessingClassCounts(processingClassCount, connection) Then
                                ' The loop still runs on whatever counts were filled, but a False
                                ' here blocks the claim below, so any candidate found is only
                                ' released.
                                blnSuccess = False
                            End If

                            ' Floored at 1 because this value divides both the scaling ratio and
                            ' the priority factor below.
                            Dim lngDatabaseActiveProcessorCount As Integer = Database_GetOverallActiveProcessorCount(connection)
                            If lngDatabaseActiveProcessorCount <= 0 Then
                                lngDatabaseActiveProcessorCount = 1
                            End If

                            ' Check if we are between stages with all threads in use
                            Dim intRunningThreadsCount As Integer = 0
                            For eProcessingClass = clsDPTask.ProcessingClassEnum.Preprocessing To clsDPTask.ProcessingClassEnum.Neural_GreedySearch
                                ' Negative counts are clamped to zero so they cannot lower the
                                ' total.
                                If processingClassCount(eProcessingClass) <= 0 Then processingClassCount(eProcessingClass) = 0
                                intRunningThreadsCount += processingClassCount(eProcessingClass)
                            Next eProcessingClass
                            ' Scales the counts down so they add up to about the processor count.
                            ' Example: counts 6, 4 and 2 (total 12) with 8 processors give factor
                            ' 8/12, so 4, 2.67 and 1.33 become 4, 3 and 1.
                            If intRunningThreadsCount > lngDatabaseActiveProcessorCount Then
                                ' Adjust the counts to the overall active processor count
                                For eProcessingClass = clsDPTask.ProcessingClassEnum.Preprocessing To clsDPTask.ProcessingClassEnum.Neural_GreedySearch
                                    ' CInt rounds to the nearest integer, and exact halves go to
                                    ' the even neighbour. Each scaled count stays at or below the
                                    ' processor count.
                                    processingClassCount(eProcessingClass) = CInt(processingClassCount(eProcessingClass) * (lngDatabaseActiveProcessorCount / intRunningThreadsCount))
                                Next eProcessingClass
                                ' Treats the excess of running work over processors as a sign of
                                ' stale Running units. One delinquent unit is then checked after
                                ' the semaphore is released.
                                blnHandleDelinquent = True
                            End If

                            ' Calculate the minimum count per class
                            intLimitingCountMinimum = CInt(Math.Min(intRunningThreadsCount, lngDatabaseActiveProcessorCount) / 4)

                            ' Without a full model the query is built for the initial
                            ' preprocessing stage.
                            blnInitiallyPreprocessing = Not blnHasFullModel

                            ' If this query returns rows, the Neural_GreedySearch class is skipped
                            ' in the loop below, so no greedy-search work unit is taken for this
                            ' experiment.
                            blnGreedySearchProcessingExists = g_DBAccess.QueryHasData(clsDPExperimentColumn.QueryStringForExperimentIDRequiringNeuralPotential(lngExperimentIDNeedingWork, 1, True), connection, True, True, Nothing)

                            ' Any finite score from the first candidate is greater than this, so
                            ' the first candidate found becomes the current best.
                            ts2 = Double.MinValue
                            For eProcessingClass = clsDPTask.ProcessingClassEnum.Preprocessing To clsDPTask.ProcessingClassEnum.Neural_GreedySearch

                                ' After a stop request the remaining classes are skipped, and the
                                ' claim step below also refuses to claim.
                                If Not threadController.StopRequested(False) Then

                                    If Not blnGreedySearchProcessingExists OrElse eProcessingClass <> clsDPTask.ProcessingClassEnum.Neural_GreedySearch Then

                                        ' One query per processing class. Only its first row is
                                        ' turned into a candidate.
                                        Dim strQuery As String = clsDPWorkUnit.QueryStringForAvailableWork(lngExperimentIDNeedingWork, eProcessingClass, blnInitiallyPreprocessing, blnCheckAcceleratedWork)

                                        ' Read-only and without locks; the semaphore is what keeps
                                        ' concurrent claimers apart.
                                        Dim dsWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
                                        If dsWrapper IsNot Nothing Then
                                            Try

                                                ' An empty result for a class leaves the current
                                                ' best unchanged.
                                                If Not dsWrapper.EOF() Then
                                                    ' Create a WorkUnit object for this work unit
                                                    Dim wu As New clsDPWorkUnit(dsWrapper)

                                                    ' Compute priority
                                                    ts = wu.Importance(connection)

                                                    ' Classes below the minimum get the fixed
                                                    ' multiplier. Others are scaled by their free share
                                                    ' of processors. Example: importance 10, 8
                                                    ' processors, count 2 and minimum 2 give 10 × (1 −
                                                    ' 2/8) = 7.5. A count of 8 gives 0. The factor stays
                                                    ' between 0 and 1 because each count here is at most
                                                    ' the processor count.
                                                    If processingClassCount(eProcessingClass) < intLimitingCountMinimum Then
                                                        ' Class does not have enough threads, so increase priority
                                                        ts = ts * GETWORK_MULTIPLIER_BELOW_MINIMUM
                                                    Else
                                                        ' Good number of threads normalized to lngDatabaseActiveProcessorCount, so decrease priority
                                                        ts = ts * (1 - processingClassCount(eProcessingClass) / lngDatabaseActiveProcessorCount)
                                                    End If

                                                    '# Modify priority for current CPU usage
                                                    '# Favor preprocessing when CPU usage is high

                                                    If eProcessingClass = clsDPTask.ProcessingClassEnum.Preprocessing AndAlso
                                                        Performance_CPUUsagePercent() > GETWORK_CPUTHROTTLE_CPUUSAGE_PERCENT Then

                                                        ' Doubles preprocessing scores only when CPU usage
                                                        ' is above the throttle percentage.
                                                        ts = ts * 2
                                                    End If

                                                    ' Track the highest priority work unit
                                                    If ts > ts2 Then
                                                        ' Only a strictly higher score wins, so on a tie the
                                                        ' earlier class keeps its place.
                                                        ts2 = ts

                                                        ' Record this WorkUnit for return
                                                        If returnValue IsNot Nothing Then
                                                            ' The replaced candidate has its resources released
                                                            ' before the reference is overwritten. Only the
                                                            ' current best is ever kept open.
                                                            returnValue.ReleaseResources()
                                                        End If
                                                        ' Candidates that lose are released in the Else
                                                        ' branch, so each candidate created is either kept
                                                        ' here or released.
                                                        returnValue = wu

                                                    Else
                                                        ' Lower priority work unit
                                                        wu.ReleaseResources()
                                                    End If

                                                End If

                                            Catch ex As Exception
                                                ' A failure in one class is recorded, but the
                                                ' remaining classes are still tried. The failure
                                                ' then blocks the claim, so whatever candidate was
                                                ' found is released.
                                                blnSuccess = False
                                                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner", "")

                                            Finally
                                                ' Closed in Finally so the dataset is released even
                                                ' when creating or scoring the candidate throws.
                                                dsWrapper.Close()
                                                dsWrapper = Nothing
                                            End Try

                                        Else
                                            ' A Nothing wrapper is treated as a database error and
                                            ' its text is kept for the fail message.
                                            blnSuccess = False
                                            strMessage = "Could not get work units: " & g_DBAccess.GetLastError("")
                                        End If


                                    End If

                                End If

                            Next eProcessingClass
                        Else

                            ' No work units exist

                            Dim strQuery As String = clsDPWorkUnit.QueryStringForAvailableWork(-1, clsDPTask.ProcessingClassEnum.NumberOfClasses, False, blnCheckAcceleratedWork)

                            ' Fallback path for when no experiment ID was returned. It uses the
                            ' same read-only dataset settings as the scored path.
                            Dim dsWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
                            If dsWrapper IsNot Nothing Then
                                Try

                                    ' The first row is taken as is, with no scoring or class
                                    ' balancing.
                                    If Not dsWrapper.EOF() Then
                                        ' Record this WorkUnit for return
                                        returnValue = New clsDPWorkUnit(dsWrapper)
                                    End If

                                Catch ex As Exception
                                    ' Records the failure, which later stops any candidate from
                                    ' being claimed.
                                    blnSuccess = False
                                    strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner", "")

                                Finally
                                    ' Closed in Finally as in the scored path, so the dataset is
                                    ' released even on error.
                                    dsWrapper.Close()
                                    dsWrapper = Nothing
                                End Try

                            Else
                                ' As above, a Nothing wrapper means the database error text is
                                ' kept for the fail message.
                                blnSuccess = False
                                strMessage = "Could not get work units: " & g_DBAccess.GetLastError("")
                            End If

                        End If

                        ' A unit is claimed only if every earlier step succeeded, no stop was
                        ' requested and the candidate is still Pending. Because this runs while
                        ' the semaphore is held, two callers of this method cannot both move the
                        ' same unit to Running.
                        If blnSuccess AndAlso Not threadController.StopRequested(False) AndAlso returnValue IsNot Nothing AndAlso returnValue.State = clsDPWorkUnit.WorkUnitStateEnum.Pending Then
                            '# Set the state of this work unit to Running (and check state of work unit)
                            If returnValue.State = clsDPWorkUnit.WorkUnitStateEnum.Pending Then
                                ' If SetState fails, the unit stays Pending in the returned
                                ' object. Because blnSuccess is now False, the experiment
                                ' timestamp below is not updated.
                                If Not returnValue.SetState(clsDPWorkUnit.WorkUnitStateEnum.Running, connection, "", True) Then
                                    blnSuccess = False
                                    strMessage = "Could not set work unit state to Running."
                                End If
                            Else
                                '# Work unit was taken by a different processor, so do not process it.
                                returnValue.ReleaseResources()
                                ' Clearing the reference makes the caller see no work.
                                returnValue = Nothing
                            End If

                        Else
                            '# No Work units so nothing to return
                            If returnValue IsNot Nothing Then
                                ' Any candidate not claimed, whether because of a failure, a stop
                                ' or a state other than Pending, is released here so no
                                ' dataset-backed object leaks.
                                returnValue.ReleaseResources()
                            End If
                            ' Clearing the reference means the caller never receives an unclaimed
                            ' unit.
                            returnValue = Nothing
                        End If

                        '#  Update experiment's time stamp to prevent other threads from repeatedly selecting the same experiment
                        If blnSuccess AndAlso Not threadController.StopRequested(False) AndAlso returnValue IsNot Nothing Then
                            '# Capture the experiment that just released a work unit
                            Dim intExperimentID As Integer = returnValue.ExperimentID(False, connection)
                            ' Zero is treated as no experiment, and the timestamp update is
                            ' skipped.
                            If intExperimentID <> 0 Then
                                '# Get Experiment object and update its last (now) processing time
                                Dim exp As clsDPExperiment = Database_ExperimentForID(intExperimentID, connection)
                                If exp IsNot Nothing Then
                                    ' Uses database time rather than the local clock so that all
                                    ' computers write timestamps on one time base.
                                    exp.SetLastWorkUnitClaimedTime(g_DBAccess.GetDatabaseTime(connection, False), connection)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        blnSuccess = False
                        strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "outer", "")

                    Finally
                        ' Runs in Finally so the semaphore is freed even when the claim throws.
                        ' Otherwise other workers would be locked out until the semaphore's
                        ' timeout.
                        g_DBAccess.ReleaseSemaphore("ObtainWorkUnit", connection, True, False, True)
                        threadController.ClearTimeout()
                    End Try

                End If

                ' Set delinquent statuses to pending
                If blnHandleDelinquent Then DoServerProcessing_HandleDelinquentWorkUnits(connection)

            Catch ex As Exception
                ' Covers both the claim block and the delinquent handling that follows the
                ' semaphore release.
                blnSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection", "")

            Finally
                ' The connection is closed only if this method opened it, then the ByRef variable
                ' is cleared.
                modDPDatabase.Database_CloseConnectionIfNeeded(connection, blnNeedToCloseConnection, True)
                connection = Nothing
            End Try

        Else
            blnSuccess = False
            ' Without a connection nothing is attempted, and Nothing is returned with a fail
            ' message.
            strMessage = "Could not get connection."
        End If

        ' Do we need to report a failed operation 
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

        '# Return the return value
        Return returnValue

    End Function

    ''' <summary>
    ''' Relies on the caller's open connection. Each call handles at most one unit: the first row of
    ''' the oldest-delinquent query, built from database time. Returns True when no row is found.
    ''' Returns False for an empty query string, a Nothing dataset, an exception or a failed reset.
    ''' </summary>
    Private Function DoServerProcessing_HandleDelinquentWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        '# Do not acquire a database connection, but use active connection provided by calling routine.
        Dim blnSuccess As Boolean = True
        ' Database time is used both to build the query and for the age check, so both use the
        ' same time base.
        Dim strQuery As String = clsDPWorkUnit.QueryStringForDelinquent_Oldest(g_DBAccess.GetDatabaseTime(connection, False))

        If strQuery <> "" Then
            Dim dsWrapper2 As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
            Dim wu As clsDPWorkUnit

            If dsWrapper2 IsNot Nothing Then
                Try

                    If Not dsWrapper2.EOF() Then

                        ' Create a WorkUnit object for this work unit
                        wu = New clsDPWorkUnit(dsWrapper2)

                        ' Only units still Running are reset. A unit in any other state is just
                        ' released.
                        If wu.State = clsDPWorkUnit.WorkUnitStateEnum.Running Then
                            ' Example: a unit whose last status update is 6 minutes older than
                            ' database time is reset. At 5 minutes or less it is left Running.
                            If g_DBAccess.GetDatabaseTime(connection, False).Subtract(wu.LastStatusUpdate).TotalMinutes > 5 Then
                                ' Set the work unit status back to pending
                                GenerateMessage("Setting delinquent work unit to pending, last status of " & wu.LastStatusUpdate & " of " & wu.PercentComplete.ToString("0.#") & "% on " & modDPDatabase.Database_ComputerNameForComputerID(wu.ComputerID, Nothing) & ": " & wu.ReportString, clsDPMessage.MessageSeverity.Severity_Info, Nothing, 0)
                                ' The result of SetState becomes this function's return value.
                                blnSuccess = wu.SetState(clsDPWorkUnit.WorkUnitStateEnum.Pending, connection, "", True)
                            End If
                        End If
                        ' Released whether or not the state was changed.
                        wu.ReleaseResources()

                    End If

                Catch ex As Exception
                    ' The exception is swallowed and only reported through the False return.
                    blnSuccess = False

                Finally
                    ' Closed in Finally so the dataset is released even when building the unit
                    ' throws.
                    dsWrapper2.Close()
                    dsWrapper2 = Nothing
                End Try

            Else
                blnSuccess = False
            End If
        Else
            blnSuccess = False
        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Brings the worker thread count in line with the normal-processing processor target. Example:
    ''' a target of 8 with 5 threads running starts 3 new threads. Starting stops at the first
    ''' thread that fails to start. Returns True when the counts already match.
    ''' </summary>
    Private Function DoServerProcessing_CheckForAvailableWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        ' Determine if more work threads are needed
        ' Adjust thread count as needed
        If clsDPThreadController.WorkUnitThreadCount > Engine_NumberOfProcessors_ForNormalProcessing(False, False) Then

            ' Thread reduction is delegated to the controller class, and its result is returned as
            ' this function's result.
            blnSuccess = clsDPThreadController.ReduceWorkThreads(Engine_NumberOfProcessors_ForNormalProcessing(False, False))

        ElseIf clsDPThreadController.WorkUnitThreadCount < Engine_NumberOfProcessors_ForNormalProcessing(False, False) Then
            ' The gap is computed once before the loop, so each pass starts exactly one thread.
            Dim intNewThreadsCount As Integer = Engine_NumberOfProcessors_ForNormalProcessing(False, False) - clsDPThreadController.WorkUnitThreadCount
            Dim intStartCount As Integer
            For intStartCount = 1 To intNewThreadsCount
                ' Any failure stops further starts, and the threads already started keep running.
                If Not StartAsynchProcessing_ProcessWorkUnits() Then
                    blnSuccess = False
                    Exit For
                End If
            Next
        End If

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Starts one worker thread and passes it a new ProcessWork controller through Thread.Start.
    ''' The thread runs Thread_ProcessWorkUnits.
    ''' </summary>
    Private Function StartAsynchProcessing_ProcessWorkUnits() As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        Try
            Dim objThread As New Threading.Thread(AddressOf Thread_ProcessWorkUnits)

            ' The number suffix is the current worker count plus one, e.g. "#4" when 3 are
            ' running.
            objThread.Name = clsDPThreadController.ThreadTypeEnumBriefString(2) & " #" & clsDPThreadController.WorkUnitThreadCount + 1
            objThread.Priority = Threading.ThreadPriority.AboveNormal
            ' Each worker gets its own controller, created here and handed over as the thread
            ' argument.
            objThread.Start(clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.ProcessWork))

        Catch ex As Exception
            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Worker loop: claims a unit, performs it and frees it, and repeats until a failure or a stop
    ''' request. An error in one unit ends this thread.
    ''' </summary>
    Private Sub Thread_ProcessWorkUnits(ByVal threadController As clsDPThreadController)

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        ' If entry handling fails, the thread does nothing, and only a fail message is produced.
        If threadController.HandleThreadEntry() Then

            Try
                Dim blnKeepProcessing As Boolean

                threadController.SetStatusText("Initializing", "", clsDPThreadController.StateEnum.Waiting)

                Dim lngIdleSeconds As Integer = 0
                blnKeepProcessing = True

                'Main loop for processing workunits
                While blnSuccess AndAlso blnKeepProcessing AndAlso Not threadController.StopRequested(True)

                    ' Passes Nothing so each claim opens its own connection and closes it again.
                    Dim wu As clsDPWorkUnit = GetWorkUnitForProcessing(threadController, Nothing)

                    If wu IsNot Nothing Then
                        ' Only a claimed (Running) unit is performed. Any other unit is just
                        ' released.
                        If wu.State = clsDPWorkUnit.WorkUnitStateEnum.Running Then
                            Try
                                '# Actual work processing -- pass in the threadController so we can abort command if needed.
                                If Not wu.PerformWork(threadController) Then
                                    blnSuccess = False
                                    strMessage = "PerformWork failed for " & wu.ReportString
                                End If

                            Catch ex As Exception
                                blnSuccess = False
                                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")

                            Finally
                                '# Release Work Unit
                                If wu.State = clsDPWorkUnit.WorkUnitStateEnum.Running Then
                                    ' A unit still Running after PerformWork returns or throws is
                                    ' put back to Pending, so another worker can pick it up. A
                                    ' unit that PerformWork moved out of Running is left in its
                                    ' new state.
                                    If Not wu.SetState(clsDPWorkUnit.WorkUnitStateEnum.Pending, Nothing, "", True) Then
                                        blnSuccess = False
                                        strMessage &= " Could not reset work unit state to Pending for " & wu.ReportString
                                    End If
                                End If
                            End Try
                        End If
                        ' Released on every path once processing ends, whether or not the work was
                        ' performed.
                        wu.ReleaseResources()

                    Else
                        threadController.SetStatusText("Waiting For Work", "", clsDPThreadController.StateEnum.Waiting)
                        ' When there is no work, the thread waits one second before the next claim
                        ' attempt, which limits semaphore and query traffic.
                        General_Status_Sleep(1, "", False, False, Nothing)
                    End If

                End While

            Catch ex As Exception
                blnSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "thread", "")

            Finally
                ' Called in Finally so exit handling runs even after an exception in the loop.
                If Not threadController.HandleThreadExit() Then
                    blnSuccess = False
                    strMessage &= " HandleThreadExit failed."
                End If

            End Try

        Else
            blnSuccess = False
            strMessage = "HandleThreadEntry failed."
        End If

        ' A requested stop hides any failure, so an intended shutdown is not reported as an error.
        General_GenerateFailMessage(blnSuccess OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

    End Sub

#End Region

#Region "NeuralPotential"

    ''' <summary>
    ''' Starts the potentials thread only when no controller exists or the existing one is not in
    ''' use, this computer can handle crucial processing, and the database reports potentials to
    ''' calculate. The And conditions are checked in that order. Returns True when nothing needed
    ''' starting.
    ''' </summary>
    Private Function DoServerProcessing_CheckForCalculatePotentials(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If l_ThreadController_CalculatePotentials Is Nothing OrElse Not l_ThreadController_CalculatePotentials.IsInUse Then

            If CanHandleCrucialProcessing(connection) AndAlso Database_NeedToCalculateNeuralPotentials(connection) Then

                ' The result of starting the thread becomes this function's result.
                blnSuccess = StartAsynchProcessing_CalculatePotentials()

            End If
        End If

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Keeps one module-level controller for this thread type. It is created on first use and reset
    ''' with Reuse afterwards, and the thread is not started if Reuse fails.
    ''' </summary>
    Private Function StartAsynchProcessing_CalculatePotentials() As Boolean

        Dim blnSuccess As Boolean = True

        Try

            If l_ThreadController_CalculatePotentials Is Nothing Then
                l_ThreadController_CalculatePotentials = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.CalculatePotential)
            Else
                blnSuccess = l_ThreadController_CalculatePotentials.Reuse()
            End If

            If blnSuccess Then
                Dim objThread As New Threading.Thread(AddressOf Thread_CalculatePotentials)
                objThread.Name = l_ThreadController_CalculatePotentials.Name
                ' The shared controller is passed as the thread argument, and the thread name
                ' matches the controller name.
                objThread.Start(l_ThreadController_CalculatePotentials)
            End If

        Catch ex As Exception
            ' The exception text is not kept; only the generic fail message is reported.
            blnSuccess = False
        End Try

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Holds the "CalculatePotentials" semaphore (NoWait, 5 + 3 = 8 minutes) and repeatedly goes
    ''' through all active experiments. It keeps going as long as active experiments exist. It ends
    ''' after 5 passes in a row with none, each followed by a 0.5 second sleep, or on a failure or
    ''' stop request.
    ''' </summary>
    Private Sub Thread_CalculatePotentials(ByVal threadController As clsDPThreadController)

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        If threadController.HandleThreadEntry() Then

            Try

                threadController.SetStatusText("Calculate Potentials", "", clsDPThreadController.StateEnum.Running)

                Const MINUTES_PER_CYCLE As Integer = 5
                Const CYCLES_PER_GO_FETCH As Integer = 5

                ' The semaphore timeout adds 3 minutes to this value, so the controller's timeout
                ' runs out before the semaphore's.
                Dim intTimeoutMinutes As Integer = MINUTES_PER_CYCLE

                '#Get semaphore to handle processing
                If g_DBAccess.GetSemaphore("CalculatePotentials", Nothing, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, intTimeoutMinutes + 3, False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

                    Try
                        threadController.TimeoutMinutesRemaining = intTimeoutMinutes

                        Dim cycleCount As Integer = 0
                        ' Any failure ends the loop after the current pass, because blnSuccess is
                        ' part of the condition.
                        While cycleCount < CYCLES_PER_GO_FETCH AndAlso blnSuccess AndAlso Not threadController.StopRequested(True)

                            Dim blnIdling As Boolean = False
                            Dim sSql As String = clsDPExperiment.QueryStringForActiveExperiments()

                            If sSql <> "" Then
                                Dim dsWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sSql, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
                                If dsWrapper IsNot Nothing Then

                                    Try

                                        If dsWrapper.EOF() Then
                                            ' An empty result counts as an idle pass toward the
                                            ' 5-pass limit.
                                            blnIdling = True
                                        Else
                                            ' Every experiment in the result is processed in turn,
                                            ' and the loop stops early only on a stop request, not
                                            ' on a failure.
                                            While Not dsWrapper.EOF() AndAlso Not threadController.StopRequested(True)
                                                ' Create an Experiment object for this experiment
                                                Dim e As New clsDPExperiment(dsWrapper)

                                                '# Update Neural Potential Ratio
                                                If Not e.UpdateNeuralPotentialRatio() Then
                                                    ' CalculatePendingNeuralPotentials still runs for
                                                    ' this experiment, and a later failure message
                                                    ' replaces this one.
                                                    blnSuccess = False
                                                    strMessage = "UpdateNeuralPotentialRatio failed."
                                                End If

                                                '# Calculate pending neural potentials
                                                If Not e.CalculatePendingNeuralPotentials(threadController) Then
                                                    blnSuccess = False
                                                    strMessage = "CalculatePendingNeuralPotentials failed."
                                                End If

                                                ' Without this call the loop would keep processing
                                                ' the same row.
                                                dsWrapper.MoveNext()
                                            End While
                                        End If

                                    Catch ex As Exception
                                        blnSuccess = False
                                        strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner", "")

                                    Finally
                                        ' Closed in Finally so the dataset is released even when
                                        ' an experiment throws.
                                        dsWrapper.Close()
                                        dsWrapper = Nothing
                                    End Try

                                Else
                                    ' A Nothing wrapper sets blnSuccess to False, which ends the
                                    ' cycle loop.
                                    blnSuccess = False
                                    strMessage = "Could not access experiments: " & g_DBAccess.GetLastError("")
                                End If

                            Else
                                ' An empty query string is treated as a failure and also ends the
                                ' cycle loop.
                                blnSuccess = False
                                strMessage = "Could not create query."
                            End If

                            If blnIdling Then
                                cycleCount += 1
                                General_Status_Sleep(0.5, "", False, False, Nothing)
                            Else
                                ' Any non-idle pass resets the count, so only consecutive idle
                                ' passes end the thread.
                                cycleCount = 0
                            End If
                        End While

                    Catch ex As Exception
                        blnSuccess = False
                        strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "outer", "")

                    Finally
                        ' Released in Finally so another computer can take over potential
                        ' calculation after this thread ends.
                        g_DBAccess.ReleaseSemaphore("CalculatePotentials", Nothing, True, False, True)
                    End Try

                End If

            Catch ex As Exception
                blnSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")

            Finally
                ' Called in Finally so the controller's exit handling runs on every path.
                If Not threadController.HandleThreadExit() Then
                    blnSuccess = False
                    strMessage &= " HandleThreadExit failed."
                End If

            End Try

        Else
            blnSuccess = False
            strMessage = "HandleThreadEntry failed."
        End If

        ' As in the worker thread, a requested stop hides any failure.
        General_GenerateFailMessage(blnSuccess OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

    End Sub

#End Region

#Region "Data Cleaning"

    ''' <summary>
    ''' Starts the cleaning thread only when no controller exists or the existing one is not in use,
    ''' and this computer can handle crucial processing. One of three conditions must also hold:
    ''' data cleaning is needed, data cleaning is delinquent, or experiment routing is needed.
    ''' OrElse skips the later database checks once one is True.
    ''' </summary>
    Private Function DoServerProcessing_CheckForDataCleaning(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If l_ThreadController_DataCleaning Is Nothing OrElse Not l_ThreadController_DataCleaning.IsInUse Then

            If CanHandleCrucialProcessing(connection) Then

                If Database_DataCleaningNeeded(connection) OrElse
                   Database_HaveDelinquentDataCleaning(connection) OrElse
                   Database_ExperimentRoutingNeeded(connection) Then

                    ' The result of starting the thread becomes this function's result.
                    blnSuccess = StartAsynchProcessing_PerformDataCleaning()
                End If
            End If
        End If

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Same create-once, Reuse-afterwards pattern as the potentials thread, using the module-level
    ''' data cleaning controller.
    ''' </summary>
    Private Function StartAsynchProcessing_PerformDataCleaning() As Boolean

        Dim blnSuccess As Boolean = True

        Try

            If l_ThreadController_DataCleaning Is Nothing Then
                l_ThreadController_DataCleaning = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.CleanData)
            Else
                blnSuccess = l_ThreadController_DataCleaning.Reuse()
            End If

            If blnSuccess Then
                Dim objThread As New Threading.Thread(AddressOf Thread_PerformDataCleaning)
                objThread.Name = l_ThreadController_DataCleaning.Name
                ' The thread takes the shared controller as its argument and its name as the
                ' thread name.
                objThread.Start(l_ThreadController_DataCleaning)
            End If

        Catch ex As Exception
            ' As in the potentials starter, only the generic fail message is reported.
            blnSuccess = False
        End Try

        ' Report failure (if success is false)
        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")

        ' Return success
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Runs project data cleaning and then experiment routing on one connection. Routing runs even
    ''' if cleaning failed. When both fail, only the routing message remains.
    ''' </summary>
    Private Sub Thread_PerformDataCleaning(ByVal threadController As clsDPThreadController)

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        If threadController.HandleThreadEntry() Then


            Try

                threadController.SetStatusText("Verifying Data", "", clsDPThreadController.StateEnum.Running)

                Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim blnNeedToCloseConnection As Boolean = False

                ' One connection serves both steps, and it is closed in the inner Finally only if
                ' it was opened here.
                If modDPDatabase.Database_OpenConnectionIfNeeded(connection, blnNeedToCloseConnection, True, True, "", 0) Then
                    Try
                        ' The controller is passed in so the cleaning step can check for stop
                        ' requests.
                        If Not DataCleaning_HandleProjectDataCleaning(connection, threadController) Then
                            blnSuccess = False
                            strMessage = "HandleProjectDataCleaning failed."
                        End If

                        ' Runs whatever the result of the cleaning step, and its message
                        ' overwrites the earlier one.
                        If Not DataCleaning_HandleExperimentRouting(connection, threadController) Then
                            blnSuccess = False
                            strMessage = "HandleExperimentRouting failed."
                        End If

                    Catch ex As Exception
                        blnSuccess = False
                        strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection", "")
                    Finally
                        ' Closed in Finally so the connection is released even when a step throws.
                        modDPDatabase.Database_CloseConnectionIfNeeded(connection, blnNeedToCloseConnection, True)
                        connection = Nothing
                    End Try
                Else
                    blnSuccess = False
                    strMessage = "Could not get connection."
                End If

            Catch ex As Exception
                blnSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")


            Finally
                ' Exit handling runs on every path, even after an exception.
                If Not threadController.HandleThreadExit() Then
                    blnSuccess = False
                    strMessage &= " HandleThreadExit failed."
                End If

            End Try

        Else
            blnSuccess = False
            strMessage = "HandleThreadEntry failed."
        End If


        ' As in the other threads, a requested stop hides any failure.
        General_GenerateFailMessage(blnSuccess OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod, strMessage, "")

    End Sub

#End Region

#End Region

End Module
