' Runs the engine's background upkeep and state handling. Starter functions create or reuse a
' module-level thread controller and launch a worker thread that deletes pending objects, collects
' garbage or performs database maintenance. Each worker keeps the same order: HandleThreadEntry,
' open a connection, take a named database semaphore so only one worker of its kind runs, do the
' work, then release the semaphore, close the connection and call HandleThreadExit in nested
' Finally blocks. Failures clear a local success flag and set errorMsg, and
' General_GenerateFailMessage reports the outcome at the end. Other routines resume from
' hibernation, act on the state requested in this computer's record, and report idle status and
' the evaluation-mode computer limit.
Partial Module modDPEngine

#Region "Constants"

#End Region

#Region "Member Variables"

#End Region

#Region "Cleanup-Threads"

  ''' <summary>
  ''' Handles at most one abandoned project, one delete-pending project and one delete-pending
  ''' experiment per run, because each query reads only its first row. A later failure overwrites
  ''' errorMsg, so only the last message reaches General_GenerateFailMessage.
  ''' </summary>
  Private Sub Thread_DeleteObjects(ByVal threadController As clsDPThreadController)

    Dim success As Boolean = True
    Dim errorMsg As String = ""

    If (threadController.HandleThreadEntry) Then
      Try
        threadController.SetStatusText("Delete Objects", , clsDPThreadController.StateEnum.Running)

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        Dim connectionLockedHere As Boolean = False

        ' connectionLockedHere records what this call did when opening, and the same pair goes to
        ' Database_CloseConnectionIfNeeded in the Finally so the close step can tell whether this
        ' call opened it.
        If (Database_OpenConnectionIfNeeded(connection, connectionLockedHere)) Then
          Try
            '' Make sure that only one thread of this type is running on this computer.
            Dim semaphoreTimeout As Integer = 15
            ' The semaphore is held for semaphoreTimeout + 3, that is 18 minutes, while the
            ' controller below is given 15, leaving three minutes of slack. With NoWait, a False
            ' result skips all work and leaves success True, so nothing is reported as failed.
            If (g_DBAccess.GetSemaphore("DeleteObjects", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, semaphoreTimeout + 3)) Then
              Try
                threadController.TimeoutMinutesRemaining = semaphoreTimeout

                ' Delete abandoned projects for this computer.
                Dim abandonedQuery As String = clsDPProject.QueryStringForAbandoned(MyComputerID, g_MainForm.CurrentProjectID)
                ' An empty abandoned query is not an error and just skips this step, unlike the
                ' delete-pending queries below, where an empty query marks failure.
                If (abandonedQuery <> "") Then
                  Dim abandonedWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(abandonedQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True)
                  If (abandonedWrapper IsNot Nothing) Then
                    Try
                      If (Not abandonedWrapper.EOF) Then
                        Dim project As New clsDPProject(abandonedWrapper)
                        ' Only a project still in EntryCreated is moved to Deleted; a project in
                        ' any other state is left as it is.
                        If (project.State = clsDPProject.ProjectStateEnum.EntryCreated) Then
                          If (Not project.SetState(clsDPProject.ProjectStateEnum.Deleted, connection)) Then
                            success = False
                            errorMsg = "Could not set state on abandoned project " & project.Name & "."
                          End If
                        End If
                      End If
                    Catch ex As Exception
                      success = False
                      errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "abandonedWrapper", "")
                    Finally
                      ' Close runs in Finally so the data set is released even when building the
                      ' project throws.
                      abandonedWrapper.Close()
                      abandonedWrapper = Nothing
                    End Try
                  Else
                    success = False
                    errorMsg = "Abandoned project query failed."
                  End If
                End If

                Dim project2delete As clsDPProject = Nothing

                Dim query As String = clsDPProject.QueryStringForDeletePending()
                If (query <> "") Then
                  ' A missing wrapper here counts as a failure; project2delete then stays Nothing
                  ' and the deletion step below is skipped.
                  Dim projectWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True)
                  If (projectWrapper IsNot Nothing) Then
                    Try
                      If (Not projectWrapper.EOF) Then
                        project2delete = New clsDPProject(projectWrapper)
                      End If
                    Catch ex As Exception
                      success = False
                      errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "projectWrapper", "")
                    Finally
                      projectWrapper.Close()
                      projectWrapper = Nothing
                    End Try
                  Else
                    success = False
                    errorMsg = "Could not access projects: " & g_DBAccess.GetLastError("")
                  End If
                Else
                  success = False
                  errorMsg = "Could not access project query."
                End If

                ' This step runs even when the abandoned-project step failed. The project is
                ' deleted only when the running work-unit query for its ID returns no rows, so a
                ' project with running work units stays pending.
                If (project2delete IsNot Nothing) Then
                  If (Not g_DBAccess.QueryHasData(clsDPWorkUnit.QueryStringForProjectIDRunning(CInt(project2delete.ID)), connection, False, True)) Then
                    If (Not project2delete.Storage_Delete(, connection, threadController)) Then
                      success = False
                      errorMsg = "Project Storage_Delete failed."
                    End If
                  End If
                End If

                ' Experiments are only examined when every earlier step in this run succeeded.
                If (success) Then
                  Dim experiment2delete As clsDPExperiment = Nothing

                  query = clsDPExperiment.QueryStringForDeletePending()
                  If (query <> "") Then
                    Dim experimentWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True)
                    If (experimentWrapper IsNot Nothing) Then
                      Try
                        If (Not experimentWrapper.EOF) Then
                          experiment2delete = New clsDPExperiment(experimentWrapper)
                        End If
                      Catch ex As Exception
                        success = False
                        errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "experimentWrapper", "")
                      Finally
                        experimentWrapper.Close()
                        experimentWrapper = Nothing
                      End Try
                    Else
                      success = False
                      errorMsg = "Could not access experiments: " & g_DBAccess.GetLastError("")
                    End If
                  Else
                    success = False
                    errorMsg = "Could not access experiment query."
                  End If

                  If (experiment2delete IsNot Nothing) Then
                    ' Same guard as for projects, but checking for work units of this experiment's
                    ' ID in the Running state.
                    If (Not g_DBAccess.QueryHasData(clsDPWorkUnit.QueryStringForExperimentID(CInt(experiment2delete.ID), clsDPWorkUnit.WorkUnitStateEnum.Running), connection, False, True)) Then
                      If (Not experiment2delete.Storage_Delete(, connection, threadController)) Then
                        success = False
                        errorMsg = "Experiment Storage_Delete failed."
                      End If
                    End If
                  End If
                End If

              Catch ex As Exception
                success = False
                errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "outer", "")
              Finally
                ' Released in Finally so an exception after the semaphore was taken still frees
                ' it.
                g_DBAccess.ReleaseSemaphore("DeleteObjects", connection)
              End Try
            End If
          Catch ex As Exception
            success = False
            errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "connection", "")
          Finally
            Database_CloseConnectionIfNeeded(connection, connectionLockedHere)
          End Try
        Else
          success = False
          errorMsg = "Could not get connection."
        End If

      Catch ex As Exception
        success = False
        errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod)
      Finally
        ' HandleThreadExit is always called because it is the left operand; its failure only
        ' replaces errorMsg when no earlier failure was recorded.
        If (Not threadController.HandleThreadExit AndAlso success) Then
          success = False
          errorMsg = "HandleThreadExit failed."
        End If
      End Try
    Else
      success = False
      errorMsg = "HandleThreadEntry failed."
    End If

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod, errorMsg)

  End Sub

  ''' <summary>
  ''' Starts an asynchronous garbage collection only when no collection thread is in use and
  ''' Database_GarbageCollectionNeeded says one is due; otherwise it returns True without doing
  ''' anything.
  ''' </summary>
  Private Function DoServerProcessing_CheckForGarbageCollection(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    '' Perform garbage collection if enough time have passed.
    If (l_ThreadController_GarbageCollection Is Nothing OrElse
        Not l_ThreadController_GarbageCollection.IsInUse) Then
      If (Database_GarbageCollectionNeeded(connection)) Then
        success = StartAsynchProcessing_GarbageCollection()
      End If
    End If

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod)
    Return success

  End Function

  ''' <summary>
  ''' Creates the garbage-collection controller on first use and calls Reuse on later runs; if Reuse
  ''' returns False no thread is started. The thread takes the controller's name and receives the
  ''' controller as its start argument. An exception only clears success; its text is not kept.
  ''' </summary>
  Private Function StartAsynchProcessing_GarbageCollection() As Boolean

    Dim success As Boolean = True

    Try
      If (l_ThreadController_GarbageCollection Is Nothing) Then
        l_ThreadController_GarbageCollection = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.GarbageCollection)
      Else
        success = l_ThreadController_GarbageCollection.Reuse
      End If

      If (success) Then
        Dim myThread As New System.Threading.Thread(AddressOf Thread_GarbageCollection)
        myThread.Name = l_ThreadController_GarbageCollection.Name
        myThread.Start(l_ThreadController_GarbageCollection)
      End If

    Catch ex As System.Exception
      success = False
    End Try

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod)
    Return success

  End Function

  ''' <summary>
  ''' Runs each experiment's HandleGarbageCollection, then marks delinquent computers, and stamps
  ''' the Last Maintenance global state when a checkpoint was requested and all steps succeeded.
  ''' </summary>
  Private Sub Thread_GarbageCollection(ByVal threadController As clsDPThreadController)

    Dim success As Boolean = True
    Dim errorMsg As String = ""

    If (threadController.HandleThreadEntry) Then
      Try
        threadController.SetStatusText("Garbage Collection", , clsDPThreadController.StateEnum.Running)

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        Dim connectionLockedHere As Boolean = False

        If (Database_OpenConnectionIfNeeded(connection, connectionLockedHere)) Then
          Try
            '' Make sure that only one thread of this type is running on this computer.
            Dim semaphoreTimeout As Integer = 15
            If (g_DBAccess.GetSemaphore("GarbageCollection", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, semaphoreTimeout + 3)) Then
              Try
                Dim doCheckpoint As Boolean = False
                Dim dbPercentFull As Double = g_DBAccess.DatabasePercentMaxSize(connection)
                ' A checkpoint is requested only when the database is fuller than
                ' REPORT_DATABASEPERCENT and the stored stamp is the #1/1/1900# sentinel or more
                ' than 15 minutes old by database time. A stamp 20 minutes old gives 20 > 15 and
                ' sets doCheckpoint; one 10 minutes old does not.
                If (dbPercentFull > REPORT_DATABASEPERCENT) Then
                  Dim lastMaint As Date = g_DBAccess.GlobalStateAsDate("Last Maintenance", connection)
                  If (lastMaint = #1/1/1900# OrElse g_DBAccess.GetDatabaseTime(connection).Subtract(lastMaint).TotalMinutes > 15) Then
                    doCheckpoint = True
                  End If
                End If

                threadController.TimeoutMinutesRemaining = semaphoreTimeout

                Dim query As String = clsDPExperiment.QueryStringForAllExperiments()
                If (query <> "") Then
                  Dim experimentWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True)
                  If (experimentWrapper IsNot Nothing) Then
                    Try
                      ' The loop ends at the first failure, at end of data, or when a stop is
                      ' requested, so the remaining experiments are not handled in this run.
                      While (success AndAlso
                             Not experimentWrapper.EOF AndAlso
                             Not threadController.StopRequested(False))
                        Dim experiment As New clsDPExperiment(experimentWrapper)
                        ' A HandleGarbageCollection failure counts only while
                        ' threadController.StopRequested(False) is False. Once it turns True, the loop ends
                        ' without marking an error.
                        If (Not experiment.HandleGarbageCollection(threadController, connection, doCheckpoint) AndAlso Not threadController.StopRequested(False)) Then
                          success = False
                          errorMsg = "HandleGarbageCollection failed for " & experiment.Name & "."
                        End If
                        ' MoveNext runs even after a failure; the loop condition then ends the
                        ' loop.
                        experimentWrapper.MoveNext()
                      End While
                    Catch ex As Exception
                      success = False
                      errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "experimentWrapper", "")
                    Finally
                      experimentWrapper.Close()
                      experimentWrapper = Nothing
                    End Try
                  Else
                    success = False
                    errorMsg = "Could not perform garbage collection: " & g_DBAccess.GetLastError("")
                  End If
                Else
                  success = False
                  errorMsg = "Could not access experiment query."
                End If

                ' Cleanup delinquent computers.
                If (success) Then
                  query = clsDPComputer.QueryStringForDelinquent(g_DBAccess.GetDatabaseTime(connection))
                  If (query <> "") Then
                    Dim computersWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True)
                    If (computersWrapper IsNot Nothing) Then
                      Try
                        While (success AndAlso
                              Not computersWrapper.EOF AndAlso
                              Not threadController.StopRequested(False))
                          Dim computerRecord As New clsDPComputer(computersWrapper)
                          ' Each computer is logged before HandleDelinquent runs, so the log names
                          ' it even when the update fails.
                          General_GenerateMessage("Setting computer delinquent: " & computerRecord.ComputerName, clsDPMessage.MessageSeverity.Severity_Info)
                          If (Not computerRecord.HandleDelinquent(connection)) Then
                            success = False
                            errorMsg = "Could not set " & computerRecord.ComputerName & " to delinquent."
                          End If
                          computersWrapper.MoveNext()
                        End While
                      Catch ex As Exception
                        success = False
                        errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "computers")
                      Finally
                        computersWrapper.Close()
                        computersWrapper = Nothing
                      End Try
                    Else
                      success = False
                      errorMsg = "Could not get delinquent computers: " & g_DBAccess.GetLastError("")
                    End If
                  Else
                    success = False
                    errorMsg = "Could not get delinquent query."
                  End If
                End If

                ' Stamping only on success means a failed run keeps the old stamp, and the next
                ' run requests a checkpoint again if the database is still above the threshold.
                If (doCheckpoint) Then
                  If (success) Then
                    g_DBAccess.GlobalStateAsDate("Last Maintenance", connection) = g_DBAccess.GetDatabaseTime(connection)
                  End If
                End If

              Catch ex As Exception
                success = False
                errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "outer", "")
              Finally
                g_DBAccess.ReleaseSemaphore("GarbageCollection", connection)
              End Try
            End If
          Catch ex As Exception
            success = False
            errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "connection", "")
          Finally
            Database_CloseConnectionIfNeeded(connection, connectionLockedHere)
          End Try
        Else
          success = False
          errorMsg = "Could not get connection."
        End If

      Catch ex As Exception
        success = False
        errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod)
      Finally
        If (Not threadController.HandleThreadExit AndAlso success) Then
          success = False
          errorMsg = "HandleThreadExit failed."
        End If
      End Try
    Else
      success = False
      errorMsg = "HandleThreadEntry failed."
    End If

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod, errorMsg)

  End Sub

  ''' <summary>
  ''' Works like the garbage-collection starter, but when called on the main thread it first shows a
  ''' status dialog and disables the main form's interface, then launches the worker. When the main
  ''' form is missing or minimized, the dialog is shown without TopMost.
  ''' </summary>
  Private Function StartAsynchProcessing_Maintenance() As Boolean

    Dim success As Boolean = True

    Try
      If (l_ThreadController_Maintenance Is Nothing) Then
        l_ThreadController_Maintenance = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.Maintenance)
      Else
        success = l_ThreadController_Maintenance.Reuse
      End If

      If (success) Then
        If (IsMainThread) Then
          l_MaintenanceStatusDialog = New frmDPPromptStatus("Performing Maintenance", "")
          l_MaintenanceStatusDialog.Show()
          If (g_MainForm Is Nothing OrElse
              g_MainForm.WindowState = FormWindowState.Minimized) Then
            l_MaintenanceStatusDialog.TopMost = False
          End If
          If (g_MainForm IsNot Nothing AndAlso
              Not g_MainForm.IsDisabled) Then
            g_MainForm.DisableInterface()
          End If
        End If
        Dim myThread As New System.Threading.Thread(AddressOf Thread_Maintenance)
        myThread.Name = l_ThreadController_Maintenance.Name
        myThread.Start(l_ThreadController_Maintenance)
      End If

    Catch ex As System.Exception
      success = False
    End Try

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod)
    Return success

  End Function

  ''' <summary>
  ''' Runs Database_PerformMaintenance under the Maintenance semaphore, held for
  ''' MAXIMUM_WORKTIME_MAINTENANCE_MINUTES + 3 minutes. Unlike the other workers, not getting the
  ''' semaphore is reported as a failure.
  ''' </summary>
  Private Sub Thread_Maintenance(ByVal threadController As clsDPThreadController)

    Dim success As Boolean = True
    Dim errorMsg As String = ""

    If (threadController.HandleThreadEntry) Then
      Try
        threadController.SetStatusText("Maintenance", , clsDPThreadController.StateEnum.Running)

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        Dim connectionLockedHere As Boolean = False

        If (Database_OpenConnectionIfNeeded(connection, connectionLockedHere)) Then
          Try
            '' Make sure that only one thread of this type is running on this computer.
            Dim semaphoreTimeout As Integer = MAXIMUM_WORKTIME_MAINTENANCE_MINUTES
            If (g_DBAccess.GetSemaphore("Maintenance", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, semaphoreTimeout + 3)) Then
              Try
                threadController.TimeoutMinutesRemaining = semaphoreTimeout

                '' Start the maintenance here.
                If (l_MaintenanceStatusDialog Is Nothing) Then
                  Dim waitUntilUTC As Date = Date.UtcNow
                  While (l_MaintenanceStatusDialog Is Nothing AndAlso
                         Date.UtcNow.Subtract(waitUntilUTC).TotalSeconds < 5)
                    Sleep(500)
                  End While
                End If
                ' The result of Database_PerformMaintenance is not checked here; only an exception
                ' marks this run as failed.
                Database_PerformMaintenance(connection, threadController, l_MaintenanceStatusDialog)

              Catch ex As Exception
                success = False
                errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "outer", "")
              Finally
                g_DBAccess.ReleaseSemaphore("Maintenance", connection)
              End Try
            Else
              success = False
              errorMsg = "Maintenance currently being performed on another computer. (Will wait up to " & MAXIMUM_WORKTIME_MAINTENANCE_MINUTES & " minutes.)"
            End If
          Catch ex As Exception
            success = False
            errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "connection", "")
          Finally
            Database_CloseConnectionIfNeeded(connection, connectionLockedHere)
          End Try
        Else
          success = False
          errorMsg = "Could not get connection."
        End If

      Catch ex As Exception
        success = False
        errorMsg = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod)
      Finally
        If (Not threadController.HandleThreadExit AndAlso success) Then
          success = False
          errorMsg = "HandleThreadExit failed."
        End If
      End Try
    Else
      success = False
      errorMsg = "HandleThreadEntry failed."
    End If

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod, errorMsg)

  End Sub

#End Region


#Region "Hibernating & Resuming"

  ''' <summary>
  ''' Returns the negation of Database_HaveBetterActiveProcessor for the same connection.
  ''' </summary>
  Private Function CanHandleCrucialProcessing(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Return Not Database_HaveBetterActiveProcessor(connection)
  End Function

  ''' <summary>
  ''' Rechecks the hibernation cause at most every 15 seconds, with the #1/1/1900# sentinel forcing
  ''' the first check, and calls Engine_Resume(True) once the cause has cleared. It always returns
  ''' True.
  ''' </summary>
  Private Function DoServerProcessing_HandleHibernation(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    If (l_Hibernating_LastCheckUTCTime = #1/1/1900# OrElse
          Date.UtcNow.Subtract(l_Hibernating_LastCheckUTCTime).TotalSeconds > 15) Then
      Dim [resume] As Boolean = False
      ' A local state not listed here never sets resume, so the check only updates the timestamp.
      Select Case l_Status_LocalState
        Case clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit
          If (Not IsExceedingComputerLimit(connection)) Then
            [resume] = True
          End If

        Case clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError
          ' A positive DatabaseVersion is taken as a sign that the database can be reached again.
          If (g_DBAccess.DatabaseVersion() > 0) Then
            [resume] = True
          End If

        Case clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail,
             clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull
          ' Resumes when the database is below 99 percent of its maximum size; for example 0.98
          ' resumes, while 0.995 keeps hibernating.
          If (g_DBAccess.DatabasePercentMaxSize() < 0.99) Then
            [resume] = True
          End If

        Case clsDPComputer.ComputerStateEnum.Hibernating_Memory
          ' Garbage collection is forced before the memory reading is compared with the same 0.99
          ' threshold.
          Performance_ForceGarbageCollection()
          If (Performance_PercentComputerMemoryInUse() < 0.99) Then
            [resume] = True
          End If

      End Select

      ' The timestamp is updated whether or not the engine resumes, so the 15-second spacing also
      ' holds after checks that fail.
      l_Hibernating_LastCheckUTCTime = Date.UtcNow

      If ([resume]) Then
        GenerateMessage("Resuming after " & clsDPComputer.ComputerStateEnumString(l_Status_LocalState) & ".")
        Engine_Resume(True)
      End If
    End If

    Return success

  End Function

  ''' <summary>
  ''' Applies the state requested in this computer's record. With no record loaded it does nothing
  ''' and returns True.
  ''' </summary>
  Public Function DoServerProcessing_HandleRequestedState(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    If (l_MyComputerRecord IsNot Nothing) Then
      Select Case l_MyComputerRecord.RequestedState
        Case clsDPComputer.RequestedStateEnum.Offline
          If (g_MainForm IsNot Nothing) Then
            ' Going offline needs the main form; without one the request fails.
            success = g_MainForm.ForceClosed
          Else
            success = False
          End If
        Case clsDPComputer.RequestedStateEnum.Paused
          success = Engine_Pause()
        Case clsDPComputer.RequestedStateEnum.Processing
          success = Engine_Resume()

        Case clsDPComputer.RequestedStateEnum.StartMaintenance
          ' Maintenance is entered only from Connected_Processing or Connected_Waiting, and only
          ' after all threads stop; in any other state the request is ignored and True is
          ' returned. If the threads fail to stop, the state is left unchanged.
          If (l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Processing OrElse
              l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Waiting) Then
            If (Engine_StopAllThreads(True)) Then
              success = SetEngineState(clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance)
            Else
              success = False
            End If
          End If
        Case clsDPComputer.RequestedStateEnum.EndMaintenance
          ' Resuming from maintenance happens only when the engine is actually paused for
          ' maintenance; otherwise the request is ignored.
          If (l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance) Then
            success = Engine_Resume(, True)
          End If

        ' Any requested state not handled above counts as a failure.
        Case Else
          '' Unknown.
          success = False
      End Select
    End If

    Return success

  End Function

#End Region


#Region "Status - Public"

  ''' <summary>
  ''' Returns l_Status_LocalState, the same value the hibernation and requested-state handlers read.
  ''' </summary>
  Public Function EngineState() As clsDPComputer.ComputerStateEnum
    Return l_Status_LocalState
  End Function

  Public Function IsComputerIdle(Optional ByVal waitTime As Double = -1) As Boolean

    ' A negative waitTime, including the default -1, falls back to l_Computer_ScreensaverWaitTime.
    If (waitTime < 0) Then
      waitTime = l_Computer_ScreensaverWaitTime
    End If

    Dim result As Boolean = Performance_IsIdle(waitTime)

    ' An idle-detector error is reported only when the computer counts as idle and no such error
    ' has been reported yet. Setting l_Status_ReportedIdleError stops later reports while it stays
    ' set, and HadError is cleared.
    If (result AndAlso
        l_IdleDetector_HadError AndAlso
        Not l_Status_ReportedIdleError) Then
      General_GenerateMessage("Idle detector failing: " & l_IdleDetector_LastError, clsDPMessage.MessageSeverity.Severity_Info)
      l_Status_ReportedIdleError = True
      l_IdleDetector_HadError = False
    End If

    Return result

  End Function

  ''' <summary>
  ''' Applies only in evaluation mode; otherwise it returns False. The limit is exceeded when more
  ''' than two computers are actively processing, or when the second query, built with the extra
  ''' True argument, counts any row. Three active computers give 3 &gt; 2 and return True; two
  ''' active with none in the second query return False.
  ''' </summary>
  Public Function IsExceedingComputerLimit(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim result As Boolean = False

    If (Engine_IsInEvaluationMode()) Then
      Dim query As String = clsDPComputer.QueryStringForActiveProcessingComputers(g_DBAccess.GetDatabaseTime(connection))
      Dim queryExperimental As String = clsDPComputer.QueryStringForActiveProcessingComputers(g_DBAccess.GetDatabaseTime(connection), True)
      If (g_DBAccess.CountForSelectQuery(query, connection) > 2 OrElse
          g_DBAccess.CountForSelectQuery(queryExperimental, connection) > 0) Then
        result = True
      End If
    End If

    Return result

  End Function


#End Region

End Module
