' Runs the engine's startup sequence and answers licensing, processor-limit, pause, resume,
' hibernation and shutdown queries through module-level fields shared across the partial module.
' Engine_Initialize drives startup in a fixed order: it stores the application path, parses the
' command line (which can set the l_Startup_DB_* login fields and l_HaveLoginInformation), creates
' l_Licensing, loads processor limits, checks activation, selects the database, enables the
' accelerator and test-loads a network DLL. Most licensing queries read l_Licensing and fall back
' to fixed answers until that object exists. Engine state lives in l_Status_LocalState, which is
' changed through SetEngineState and tested by the pause, resume and shutdown members before they
' act.
Partial Module modDPEngine

        ''' <summary>
        ''' Returns True only when every startup step passes. The three ByRef outputs are reset
        ''' first, so callers never see values from an earlier call. Once result is False, the
        ''' database, accelerator and DLL steps are skipped. Any exception is returned in
        ''' errorMessage with an "EI: " prefix.
        ''' </summary>
        Public Function Engine_Initialize(ByRef haveNetworkError As Boolean, ByRef loginCancelled As Boolean, ByRef errorMessage As String) As Boolean
        Dim result As Boolean = True

        errorMessage = ""

        loginCancelled = False
        haveNetworkError = False

        Try
            SetEngineState(clsDPComputer.ComputerStateEnum.PendingStartup, False)

            Call InitializeEngine_StoreApplicationPath()

            'Get command line settings
            If Not InitializeEngine_GetCommandLine() Then
                result = False
                errorMessage = "Command line settings failed."
            End If

            ' l_Licensing must be created after the command line is parsed, because it takes
            ' l_InNDMode, which a command-line switch can set. It must also exist before
            ' GetComputerSettings, which calls into it without a null check.
            l_Licensing = New clsNDLicensing(l_InNDMode)

            result = GetComputerSettings()

            Call Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingLicense)
            ' If the product is not fully activated, the registration dialog is shown modally.
            ' Cancelling it fails startup with loginCancelled set. Otherwise activation is checked
            ' again, and evaluation mode is now also accepted.
            If Not Engine_IsActivated() Then
                Dim registration As New frmDPRegistrationNeeded(l_Licensing)

                registration.ShowDialog()

                If registration.LicensingCancelled() Then
                    loginCancelled = True
                    result = False
                    errorMessage = "Licensing cancelled."
                Else
                    Call Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingLicense)
                    ' A failed activation is also reported through loginCancelled, so the caller
                    ' handles it the same way as a user cancel.
                    If Not Engine_IsActivatedOrInEvaluationMode() Then
                        loginCancelled = True
                        result = False
                        errorMessage = "Failed to activate software."
                    End If
                End If
            End If

            If result Then
                Call Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase)
                ' Passing False for forChangeDatabase means the saved or command-line login is
                ' tried before any server prompt is shown.
                If Not Engine_SelectDatabase(haveNetworkError, loginCancelled, False) Then
                    result = False
                    errorMessage = "Failed to select database."
                End If
            End If

            'Check for new accelerator install
            If result Then
                Dim accelMessage As String = ""
                ' The accelerator message is passed on as the error message on failure.
                If Not Engine_EnableAcceleratorIfNew(accelMessage) Then
                    result = False
                    errorMessage = accelMessage
                End If
            End If

            If result Then
                ' Loads the MLP_1 network only to prove the DLL can be loaded, and releases it at
                ' once. errorMessage is passed ByRef, so the callee's own text is kept; the
                ' generic text is used only when the callee left it empty.
                Dim testCSW As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, errorMessage)
                If testCSW Is Nothing Then
                    result = False
                    If errorMessage = "" Then errorMessage = "Could not load test CSW DLL."
                Else
                    testCSW.ReleaseResources()
                    testCSW = Nothing
                End If
            End If
            ' The splash screen advances only on full success. Any failure or cancel marks the
            ' engine StartupFailed.
            If result AndAlso Not loginCancelled Then
                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.LoadingInterface)
            Else
                SetEngineState(clsDPComputer.ComputerStateEnum.StartupFailed, False)
            End If
        Catch ex As Exception
            result = False
            errorMessage = "EI: " & clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        Return result
    End Function


    Public Function Engine_InitTraceActive() As Boolean
        Return l_InitTraceActive
    End Function

    Public Function Engine_InNDMode() As Boolean
        Return l_InNDMode
    End Function

    Public Function Engine_IsAcceleratorActivated() As Boolean
        If l_Licensing IsNot Nothing Then
            ' Level1 or any higher level of the Accelerator product counts as activated. This
            ' relies on the order of NDProductLevel values. The answer is False before l_Licensing
            ' exists.
            Return (l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Accelerator, #12/30/1899#, "", "", 0) >= clsNDLicensing_Enums.NDProductLevel.Level1)
        Else
            Return False
        End If
    End Function

    Public Function Engine_IsAcceleratorAvailable() As Boolean
        ' The accelerator is available only if it is activated and three saved settings agree: it
        ' is enabled, at least one device is enabled, and Device1 has an index of zero or more.
        ' The defaults (False, 0, -1) make it unavailable when the settings are missing. Because
        ' AndAlso short-circuits, the settings are not read when the accelerator is not activated.
        Return (Engine_IsAcceleratorActivated() AndAlso
            GetComputerSetting("Accelerator Enabled", False) AndAlso
            GetComputerSetting("Accelerator Devices Enabled", 0) > 0 AndAlso
            GetComputerSetting("Accelerator Device1", -1) >= 0)
    End Function

    Public Function Engine_IsActivatedOrInEvaluationMode() As Boolean
        ' Before l_Licensing exists this returns True, because Engine_IsInEvaluationMode treats
        ' missing licensing as evaluation.
        Return (Engine_IsActivated() OrElse Engine_IsInEvaluationMode())
    End Function
    Public Function Engine_IsActivated() As Boolean
        If l_Licensing IsNot Nothing Then
            Return (l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", 0) >= clsNDLicensing_Enums.NDProductLevel.Level1)
        Else
            Return False
        End If
    End Function
    Public Function Engine_IsActivatedClientInterface() As Boolean
        ' A beta build that is not agent-only is treated as activated whatever its license.
        ' Engine_IsAgentOnly returns False while l_Licensing is Nothing, so a beta build with no
        ' licensing object also gets True here. Otherwise Level2 or higher is needed.
        If Engine_IsBetaVersion() AndAlso Not Engine_IsAgentOnly() Then
            Return True
        Else
            If l_Licensing IsNot Nothing Then
                Return (l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", 0) >= clsNDLicensing_Enums.NDProductLevel.Level2)
            Else
                Return False
            End If
        End If

    End Function
    Public Function Engine_IsAgentOnly() As Boolean
        If l_Licensing IsNot Nothing Then
            ' Agent-only means the l_EvaluateAsAgent flag is set or the level is exactly Level1;
            ' higher levels are not agent-only. With no licensing object the answer is False, even
            ' when the flag is set.
            Return (l_EvaluateAsAgent OrElse l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", 0) = clsNDLicensing_Enums.NDProductLevel.Level1)
        Else
            Return False
        End If
    End Function
    Public Function Engine_IsBetaVersion() As Boolean
        If l_Licensing Is Nothing Then
            ' Before licensing exists, a version string starting with "0" marks a beta build:
            ' "0.9.2" is beta and "1.0.0" is not. After licensing exists, the check is a major
            ' version below 1.
            Return (System.Windows.Forms.Application.ProductVersion.Substring(0, 1) = "0")
        Else
            Return (l_Licensing.GetMajorVersion("") < 1)
        End If
    End Function
    Public Function Engine_IsDeploymentLicensed() As Boolean
        If l_Licensing IsNot Nothing Then
            Return (l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.InfinityDeploy, #12/30/1899#, "", "", 0) >= clsNDLicensing_Enums.NDProductLevel.Level1)
        Else
            Return False
        End If
    End Function
    Public Function Engine_IsInEvaluationMode() As Boolean
        If l_Licensing IsNot Nothing Then
            ' Only the exact Evaluation level counts. A missing licensing object returns True,
            ' unlike the other license queries.
            Return (l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", 0) = clsNDLicensing_Enums.NDProductLevel.Evaluation)
        Else
            Return True
        End If
    End Function
    Public Function Engine_IsHibernating() As Boolean
        ' True for any of the five Hibernating_* states. Engine_Resume with fromHibernationCheck
        ' can resume from every one of them.
        Return (l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError OrElse
            l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull OrElse
            l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail OrElse
            l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit OrElse
            l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_Memory)
    End Function


        Public Function Engine_IsMaintenanceDialogVisible() As Boolean
        Return (l_MaintenanceStatusDialog IsNot Nothing)
    End Function

    Public Function Engine_IsShuttingDown() As Boolean
        ' Both ShutdownRequested and Offline count, so the engine is treated as shutting down from
        ' the moment shutdown starts.
        Return (l_Status_LocalState = clsDPComputer.ComputerStateEnum.ShutdownRequested OrElse
        l_Status_LocalState = clsDPComputer.ComputerStateEnum.Offline)
    End Function

    Public Function Engine_LicensingInformation() As clsNDLicensing
        Return l_Licensing
    End Function

        ''' <summary>
        ''' Moves the idle limit (adjustIdle) or the active thread limit up or down by one, within 0
        ''' to l_Processors_Available. At a bound it returns False and changes nothing; for example,
        ''' with 4 available and the idle limit at 4, an increase is refused. A successful change is
        ''' saved as a setting.
        ''' </summary>
        Public Function Engine_NumberOfProcessors_Adjust(increase As Boolean, Optional adjustIdle As Boolean = False) As Boolean
            Dim result As Boolean = True

            If adjustIdle Then
                If increase Then
                    If l_Processors_Idle < l_Processors_Available Then
                        l_Processors_Idle += 1
                    Else
                        result = False
                    End If
                Else
                    If l_Processors_Idle > 0 Then
                        l_Processors_Idle -= 1
                    Else
                        result = False
                    End If
                End If
                If result Then
                    result = SetComputerSetting("Max Threads Idle", l_Processors_Idle)
                End If
            Else
                If increase Then
                    If l_Processors_NotIdle < l_Processors_Available Then
                        l_Processors_NotIdle += 1
                    Else
                        result = False
                    End If
                Else
                    If l_Processors_NotIdle > 0 Then
                        l_Processors_NotIdle -= 1
                    Else
                        result = False
                    End If
                End If
                If result Then
                    result = SetComputerSetting("Max Threads Active", l_Processors_NotIdle)
                End If
            End If

            ' Settings are reloaded even when the change was refused. GetComputerSettings re-reads
            ' the saved limits and caps them at the available count again.
            If Not Engine_ReacquireComputerSettings() Then
                result = False
            End If

            Return result
        End Function
    Public Function Engine_NumberOfProcessors_Available() As Int32
        Return l_Processors_Available
    End Function
    Public Function Engine_NumberOfProcessors_ForHeavyProcessing() As Int32
        ' Half of the current normal count, rounded by CInt, which rounds halves to even: 5 gives
        ' 2.5 and then 2, 3 gives 1.5 and then 2, and 1 gives 0.5 and then 0, which the next line
        ' raises to 1.
        Dim result As Int32 = CInt(Engine_NumberOfProcessors_ForNormalProcessing() / 2)
        If result = 0 Then result = 1
        Return result
    End Function
    Public Function Engine_NumberOfProcessors_ForNormalProcessing(Optional forNotIdleOnly As Boolean = False, Optional forIdleOnly As Boolean = False) As Int32
        ' Uses the idle limit when the computer is idle or forIdleOnly is set, but forNotIdleOnly
        ' overrides both. With both flags True, the active limit is returned.
        If IsComputerIdle(-1) OrElse forIdleOnly Then
            If Not forNotIdleOnly Then
                Return l_Processors_Idle
            End If
        End If

        Return l_Processors_NotIdle
    End Function
    Public Function Engine_NumberOfProcessors_Maximum() As Int32
        Return System.Environment.ProcessorCount
    End Function
    Public Function Engine_Pause(Optional untilIdle As Boolean = False) As Boolean
        ' Pausing is possible only from Connected_Processing or Connected_Waiting. In any other
        ' state, nothing changes and True is returned.
        If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Processing OrElse l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Waiting Then
            If untilIdle Then
                SetEngineState(clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle, True)
            Else
                SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Paused, True)
            End If

            ' The state is set before the threads are stopped. Passing False means the maintenance
            ' thread is asked to stop as well. The result comes from Engine_StopAllThreads, which
            ' also returns True when its wait times out.
            Return Engine_StopAllThreads(False)
        Else
            Return True
        End If
    End Function
    Public Function Engine_PerformMaintenance() As Boolean
            Dim result As Boolean = True

            ' Only starts maintenance asynchronously. The result says whether it started, not
            ' whether it finished.
            result = StartAsynchProcessing_Maintenance()

            Return result
        End Function

    Public Function Engine_ProductLevel(Optional productID As clsNDLicensing_Enums.RalmeLio = clsNDLicensing_Enums.RalmeLio.Infinity) As clsNDLicensing_Enums.NDProductLevel
        If l_Licensing IsNot Nothing Then
            ' Defaults to the Infinity product. Invalid is returned while l_Licensing does not
            ' exist.
            Return l_Licensing.GetProductActivationLevel(productID, #12/30/1899#, "", "", 0)
        Else
            Return clsNDLicensing_Enums.NDProductLevel.Invalid
        End If
    End Function

    Public Function Engine_ReacquireComputerSettings() As Boolean
        Return GetComputerSettings()
    End Function
    Public Sub Engine_RequestSplashScreenStatus(status As frmDPSplashScreen.SplashScreenStatus)
        ' Requests are applied only while the stored status is below ShowingApplication and a
        ' splash screen exists. Once ShowingApplication is reached, later requests are ignored.
        ' With no splash screen, the stored status is not updated either.
        If l_SplashScreenStatus < frmDPSplashScreen.SplashScreenStatus.ShowingApplication AndAlso My.Application.SplashScreen IsNot Nothing Then
            l_SplashScreenStatus = status
            Dim localSplash As frmDPSplashScreen
            localSplash = CType(My.Application.SplashScreen, frmDPSplashScreen)
            localSplash.UpdateDisplay(status)
        End If

    End Sub
    Public Function Engine_Resume(Optional fromHibernationCheck As Boolean = False, Optional forMaintenanceRestart As Boolean = False) As Boolean
        ' Paused states and Hibernating_ConnectionError always resume to Connected_Waiting.
        ' Connected_PausedForMaintenance resumes only with forMaintenanceRestart, and the other
        ' hibernation states only with fromHibernationCheck. Any other state returns False and is
        ' left unchanged.
        If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Paused OrElse l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle OrElse l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError Then
            SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Waiting, True)
            Return True
        ElseIf l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance AndAlso forMaintenanceRestart Then
            SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Waiting, True)
            Return True
        ElseIf fromHibernationCheck AndAlso Engine_IsHibernating() Then
            SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Waiting, True)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps trying logins and prompting for a server until one database access succeeds or the
    ''' user cancels the server dialog. A cancel returns True with loginCancelled set, so callers
    ''' must check that flag as well as the result.
    ''' </summary>
    Public Function Engine_SelectDatabase(ByRef haveNetworkError As Boolean, ByRef loginCancelled As Boolean, Optional forChangeDatabase As Boolean = False) As Boolean
        Dim result As Boolean = True
        Dim failMessage As String = ""

        loginCancelled = False
        haveNetworkError = False

        Try
            '------------------------------------------------------------------------------------------------------
            'If we have not already used the command line connection string...
            If Not l_HaveLoginInformation Then
                Try
                    l_Startup_DB_Server = GetComputerSetting("Last Database", "", False, True)
                    l_Startup_DB_AuthenticationType = GetComputerSetting("Last AuthType", 1)
                    l_Startup_DB_Username = GetComputerSetting("Last Login", "", False, True)
                    l_Startup_DB_Password = GetComputerSetting("Last Settings", "", True, True)
                    If l_Startup_DB_Server <> "" Then
                        l_HaveLoginInformation = True
                    End If
                Catch ex As Exception
                    'Potential for corruption
                End Try
            End If

            Dim isLooping As Boolean = True
            Dim isNewDB As Boolean = False
            Dim loopCount As Int32 = 0

            'If first loop failed, allow creating a new database
            While isLooping
                loopCount += 1
                If l_HaveLoginInformation AndAlso Not forChangeDatabase Then
                    If InitializeServer_AccessDatabase(isNewDB, failMessage) Then
                        isLooping = False
                    Else
                        ' Clearing the flag makes the prompt block below run in this same pass.
                        l_HaveLoginInformation = False
                        If isNewDB Then
                            Dim localPrompt As New frmDPPromptOk("Database Creation Failed", "Creation of the database failed." & vbCrLf & vbCrLf & failMessage)
                            localPrompt.ShowDialog()
                        ElseIf loopCount > 1 Then
                            Dim localPrompt As New frmDPPromptOk("Database Access Failed", "Could not access existing database. Please contact techincal support." & vbCrLf & vbCrLf & failMessage)
                            localPrompt.ShowDialog()
                        End If
                    End If
                End If
                If Not l_HaveLoginInformation OrElse forChangeDatabase Then
                    ' The existing database access object is released and cleared before a new
                    ' server is chosen.
                    If g_DBAccess IsNot Nothing Then
                        g_DBAccess.ReleaseResources()
                        g_DBAccess = Nothing
                    End If
                    Dim localServerSelect As New frmDPServerSelect
                    If localServerSelect.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        l_Startup_DB_Server = localServerSelect.Server
                        l_Startup_DB_AuthenticationType = localServerSelect.AuthenticationType
                        l_Startup_DB_Username = localServerSelect.Login
                        l_Startup_DB_Password = localServerSelect.Password
                        isNewDB = localServerSelect.IsNewDatabase
                        l_HaveLoginInformation = True
                    Else
                        loginCancelled = True
                        ' On cancel while changing database, the flag goes back to True. The login
                        ' fields still hold the earlier values, because dialog values are copied
                        ' only on OK. At startup the flag stays False.
                        l_HaveLoginInformation = forChangeDatabase
                        isLooping = False
                    End If
                    localServerSelect.Dispose()
                    ' Cleared so the next pass tries the newly chosen login instead of prompting
                    ' again.
                    forChangeDatabase = False
                End If
            End While
        Catch ex As Exception
            result = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        If result AndAlso Not loginCancelled Then
            Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase)
        Else
            ' A cancel also marks StartupFailed here, even when this method was called to change
            ' the database.
            SetEngineState(clsDPComputer.ComputerStateEnum.StartupFailed, False)
        End If

        Return result
    End Function
        ''' <summary>
        ''' Does its work only once. If the state is already ShutdownRequested or Offline, it
        ''' returns True with nothing done. Steps run in order: announce ShutdownRequested, stop
        ''' threads, log the offline message, mark Offline, run any maintenance, then release
        ''' database memory.
        ''' </summary>
        Public Function Engine_Shutdown(Optional ByRef errorMessage As String = "", Optional maintenanceRequested As Boolean = False) As Boolean
            Dim result As Boolean = True
            errorMessage = ""

            Try
                If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.ShutdownRequested AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Offline Then
                    SetEngineState(clsDPComputer.ComputerStateEnum.ShutdownRequested)
                    UpdateStatusOnServer()

                    If Not Engine_StopAllThreads() Then
                        result = False
                        errorMessage = "Could not stop threads."
                    End If
                    ' This check is separate from the call above, because Engine_StopAllThreads
                    ' returns True even after its wait times out. The active-thread report
                    ' replaces any earlier message.
                    If Not clsDPThreadController.AllThreadsStopped Then
                        result = False
                        errorMessage = "All threads not stopped: " & clsDPThreadController.ActiveThreadReport
                    End If

                    Dim message As String = "Computer Going Offline: " & FileSystem_GetComputerName() & ", Version: " & Application.ProductVersion
                    If g_DBAccess IsNot Nothing Then
                        message &= ", " & g_DBAccess.ReportString
                    End If
                    General_GenerateMessage(message)

                    SetEngineState(clsDPComputer.ComputerStateEnum.Offline)
                    UpdateStatusOnServer()

                    'Do maintenance now while offline so we don't conflict with another maintenance search
                    If maintenanceRequested Then
                        Engine_PerformMaintenance()

                        ' Sleeps once before polling, then waits with no timeout while the
                        ' maintenance controller exists and is in use. Shutdown therefore lasts as
                        ' long as maintenance runs.
                        Status_Sleep(1)
                        Do While l_ThreadController_Maintenance IsNot Nothing AndAlso l_ThreadController_Maintenance.IsInUse
                            Status_Sleep(1)
                        Loop
                    End If

                    If g_DBAccess IsNot Nothing Then
                        ' Memory is released only for a non-local database whose global state
                        ' "Release Database Memory" is True, and only when
                        ' Database_CanPerformMaintenance allows it.
                        If Not g_DBAccess.IsLocalDB AndAlso g_DBAccess.GlobalStateAsBoolean("Release Database Memory") Then
                            If Database_CanPerformMaintenance() Then
                                If Not g_DBAccess.ReleaseMemory() Then
                                    result = False
                                    errorMessage = "Could not release memory."
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                result = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try

            General_GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
            Return result
        End Function

    Public Function Engine_SplashScreenStatus() As frmDPSplashScreen.SplashScreenStatus
        Return l_SplashScreenStatus
    End Function
    ''' <summary>
    ''' Asks every thread to stop, optionally sparing the maintenance thread, then polls every half
    ''' second until they report stopped. The wait ends after GETWORK_MULTIPLIER_BELOW_MINIMUM
    ''' seconds. A timeout still returns True; only an exception gives False.
    ''' </summary>
    Public Function Engine_StopAllThreads(Optional excludeMaintenanceThread As Boolean = False) As Boolean
        Dim result As Boolean = True
        Dim failMessage As String = ""

        Try
            clsDPThreadController.RequestAllThreadsStop(excludeMaintenanceThread)

            Dim startWait As DateTime = DateTime.UtcNow

            While Not clsDPThreadController.AllThreadsStopped(excludeMaintenanceThread)
                If DateTime.UtcNow.Subtract(startWait).TotalSeconds >= GETWORK_MULTIPLIER_BELOW_MINIMUM Then
                    Exit While
                End If

                General_Status_Sleep(0.5, "", True, False, Nothing)
            End While
        Catch ex As Exception
            result = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        General_GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, failMessage, "")
        Return result
    End Function
    Public Function Engine_ThrottlingNeeded() As Boolean
        Return l_Throttling_Needed
    End Function
    Public Function Engine_Status_LocalState() As clsDPComputer.ComputerStateEnum
        Return l_Status_LocalState
    End Function

    Public Function Engine_Status_StartTime() As DateTime
        Return l_Status_StartTime
    End Function

    Private Function InitializeEngine_GetCommandLine() As Boolean
        Dim result As Boolean = True

        ' Element 0 is the program path, so parsing starts at index 1. Switches are compared in
        ' lower case, and the method always returns True.
        Dim splitCommand() As String = Environment.GetCommandLineArgs()
        If splitCommand.Length > 1 Then
            For ind As Int32 = 1 To splitCommand.Length - 1
                Select Case splitCommand(ind).ToLower
                    Case COMMANDLINE_NDMODE
                        l_InNDMode = True
                    Case COMMANDLINE_INITTRACE
                        l_InitTraceActive = True
                    Case COMMANDLINE_RESTART
                        l_StartupMode = StartupModeType.Startup_Restart

                        ' The wait happens during parsing, so any arguments after the restart
                        ' switch are handled only after it.
                        Status_Sleep(1, "Waiting to replace previous client...", True, False, Nothing)

                    Case Else
                        If splitCommand(ind).Length > 6 AndAlso splitCommand(ind).Substring(0, 5).ToLower = COMMANDLINE_LOGIN Then
                            ' The argument is taken to be "login" plus one separator character,
                            ' then the details, then one closing character: the first six
                            ' characters and the last one are dropped. For an argument of 20
                            ' characters this keeps the 13 characters from index 6 to index 18. An
                            ' argument must be longer than six characters to be read as a login.
                            Dim loginString As String = splitCommand(ind).Substring(6, splitCommand(ind).Length - 7)
                            ' Parts are split on commas, so a value cannot contain a comma. Parts
                            ' with no known key are ignored.
                            Dim loginParts() As String = loginString.Split(","c)
                            For Ind2 As Int32 = 0 To loginParts.Length - 1
                                If loginParts(Ind2).ToLower.StartsWith(LOGININFO_SERVER) Then
                                    ' Each part is matched with StartsWith and cut with
                                    ' Substring(key length + 1), so the key must open the part and
                                    ' be followed by exactly one separator character. Key text
                                    ' inside a value does not change how the part is taken.
                                    l_Startup_DB_Server = loginParts(Ind2).Substring(LOGININFO_SERVER.Length + 1).Trim
                                ElseIf loginParts(Ind2).ToLower.StartsWith(LOGININFO_USER) Then
                                    l_Startup_DB_Username = loginParts(Ind2).Substring(LOGININFO_USER.Length + 1).Trim
                                ElseIf loginParts(Ind2).ToLower.StartsWith(LOGININFO_PWD) Then
                                    l_Startup_DB_Password = loginParts(Ind2).Substring(LOGININFO_PWD.Length + 1).Trim
                                End If
                            Next
                            ' Set even when no part matched, so Engine_SelectDatabase skips the
                            ' saved login and first tries these fields, which may be empty.
                            l_HaveLoginInformation = True
                        ElseIf splitCommand(ind).ToLower = COMMANDLINE_AUTO Then
                            l_StartupMode = StartupModeType.Startup_Auto
                        End If
                End Select
            Next
        End If

        Return result
    End Function

        ''' <summary>
        ''' Clears the five-slot CPU and memory throttling history, their running sums, the slot
        ''' index and the throttling flag. Both count arrays must hold at least five entries.
        ''' </summary>
        Private Function InitializeEngine_PerformanceMonitor(Optional ByRef errorMessage As String = "") As Boolean
            Dim result As Boolean = True

            Try
                For Ind As Int32 = 0 To 4
                    l_ThrottlingCPU_Counts(Ind) = 0
                    l_ThrottlingMemory_Counts(Ind) = 0
                Next
                l_ThrottlingCPU_Sum = 0
                l_ThrottlingMemory_Sum = 0
                l_Throttling_Index = 0
                l_Throttling_Needed = False
            Catch ex As Exception
                result = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            End Try

            General_GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
            Return result
        End Function

        Private Function InitializeEngine_RegisterClient(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
            Dim result As Boolean = True

            Dim connectionOpenedLocally As Boolean = False
            ' A connection is opened only when the caller did not pass one, and the Finally block
            ' closes it only if it was opened here.
            If Database_OpenConnectionIfNeeded(connection, connectionOpenedLocally, True, True, "", 0) Then
                Try
                    ' Registers this computer by name, type and current state. This fills
                    ' l_MyComputerID, which is then used to load the full computer record.
                    If Not Database_RegisterComputer(FileSystem_GetComputerName(), MyComputerType(), l_Status_LocalState, l_MyComputerID, connection) Then
                        result = False
                        errorMessage = "Database_RegisterClient failed."
                    End If

                    If result Then
                        l_MyComputerRecord = Database_ComputerForComputerID(l_MyComputerID, connection)
                        If l_MyComputerRecord Is Nothing Then
                            result = False
                            errorMessage = "Computer record not found."
                        End If
                    End If
                Catch ex As Exception
                    result = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                Finally
                    ' A close failure sets its own message, which replaces an earlier error.
                    If Not Database_CloseConnectionIfNeeded(connection, connectionOpenedLocally, True) Then
                        result = False
                        errorMessage = "Could not close connection."
                    End If
                End Try
            Else
                errorMessage = "Could not obtain connection."
                result = False
            End If

            General_GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
            Return result
        End Function

        Private Function InitializeEngine_StoreApplicationPath() As Boolean
            Dim result As Boolean = SetComputerSetting("Application Path", Application.ExecutablePath, False)
            Return result
        End Function

    ''' <summary>
    ''' Sets the available processor count from the license and the machine, then loads the saved
    ''' active and idle limits, capped at that count.
    ''' </summary>
    Private Function GetComputerSettings() As Boolean
        Dim result As Boolean = True

        'Default to max processors
        Dim maxProcessors As Int32 = 0
        ' At Level3, maxProcessors is limited to between 1 and the machine's processor count: 16
        ' on an 8-processor machine gives 8, and 0 gives 1. Any other level uses the machine's
        ' full count.
        If l_Licensing.GetProductActivationLevel(clsNDLicensing_Enums.RalmeLio.Infinity, #12/30/1899#, "", "", maxProcessors) = clsNDLicensing_Enums.NDProductLevel.Level3 Then
            l_Processors_Available = Math.Min(Math.Max(maxProcessors, 1), Engine_NumberOfProcessors_Maximum())
        Else
            l_Processors_Available = Engine_NumberOfProcessors_Maximum()
        End If

        ' Both limits default to the available count when no setting is saved. The lines below cap
        ' only their upper end.
        l_Processors_NotIdle = GetComputerSetting("Max Threads Active", l_Processors_Available)
        l_Processors_Idle = GetComputerSetting("Max Threads Idle", l_Processors_Available)

        'Adjust settings to max
        If l_Processors_NotIdle > l_Processors_Available Then l_Processors_NotIdle = l_Processors_Available
        If l_Processors_Idle > l_Processors_Available Then l_Processors_Idle = l_Processors_Available

        Return result
    End Function

End Module
