' Holds the engine's shared per-computer state, including thread controllers, processor and
' throttling counters, local status, startup credentials and licensing. It also provides the
' public entry points that move the engine between startup, connected, maintenance and hibernating
' states. Switching databases shuts the engine down, drops the database access object, selects a
' new database, and falls back to the previous credentials if that fails. The timer handler runs
' automatic maintenance only on the computer that owns maintenance, and keeps a status dialog open
' while maintenance is active. Deployment evaluation counts live both in a computer setting and in
' a database global state, and each read reconciles them to the larger value. Each failure handler
' moves to its own hibernation state once, stamps the check time and stops all threads.
Option Explicit On

Imports System.Data.SqlClient
Imports NDMultithreading.clsNDThreadController
Imports System.Management

Imports NSErrors

Partial Module modDPEngine
    Private Const DELAY_WAITFORTHREADSHUTDOWN_INSECONDS As Integer = 10

    Public Const DEFAULT_SCREENSAVER_WAITTIME As Integer = 15

#Region "Command Options"
    Private Const COMMANDLINE_AUTO As String = "auto"
    Private Const COMMANDLINE_LOGIN As String = "login"
    Private Const COMMANDLINE_RESTART As String = "restart"
    Private Const COMMANDLINE_NDMODE As String = "ndmode"
    Private Const COMMANDLINE_INITTRACE As String = "inittrace"

    Private Const LOGININFO_SERVER As String = "server"
    Private Const LOGININFO_USER As String = "user"
    Private Const LOGININFO_PWD As String = "pwd"

#End Region

#Region "Engine Constants"
    Private Const MAXIMUM_PENDING_MESSAGES As Integer = 100

    Private Const MAXIMUM_EVALUATION_COMPUTERS As Integer = 2
    Private Const GETWORK_CPUTHROTTLE_CPUUSAGE_PERCENT As Single = 90
    Private Const GETWORK_MULTIPLIER_PREPROC_CPUTHROTTLE As Double = 2 'Additional wait multiplier when generating messages and in preprocessing stage.
    Private Const GETWORK_MULTIPLIER_BELOW_MINIMUM As Double = 10 '10 times slower when below minimum

    Private Const MAXIMUM_WORKTIME_CALCPOTENTIALS_MINUTES As Integer = 5
    Private Const MAXIMUM_WORKTIME_GARBAGECOLLECTION_MINUTES As Integer = 15
    Private Const MAXIMUM_WORKTIME_MAINTENANCE_MINUTES As Integer = 30
    Private Const MAXIMUM_WORKTIME_DELETEOBJECTS_MINUTES As Integer = 15
    Private Const MAXIMUM_WORKTIME_CLAIMDATACLEANING_MINUTES As Integer = 1
    Private Const MAXIMUM_WORKTIME_UPDATESCORES_MINUTES As Integer = 1
    Private Const MAXIMUM_WORKTIME_EVOLVE_SECONDS As Integer = 60
    Private Const MAXIMUM_WORKTIME_GENERATE_SECONDS As Integer = 60

    Private Const MINIMUM_RATIO_FORNONSPECIALPROCESSING As Double = 0.5 ' 1 / 2 of the processors must be free

    Private Const HIBERNATION_REPEAT_CHECK_SECONDS As Integer = 15
    Private Const HIBERNATION_COMPUTERLIMIT_END_SECONDS As Integer = 5

    Private Const AUTOMAINTENANCE_CHECKPERIOD_MINUTES As Integer = 15
    Private Const AUTOMAINTENANCE_FORCEIFACTIVE_MINUTES As Integer = 60
    Private Const AUTOMAINTENANCE_REQUIRED_DEFERIFRECENT_MINUTES As Integer = 180
    Private Const AUTOMAINTENANCE_MINOR_DEFERIFRECENT_MINUTES As Integer = 360

    Public Const EVOLVE_MAXIMUMTASKS As Integer = 100
    Public Const EVOLVE_MAXIMUMTASKSADDED As Integer = 1000

    Private Const THROTTLING_SAMPLES As Integer = 5

#End Region

#Region "Engine Reporting Constants"
    Private Const REPORT_DATABASEPERCENT As Double = 0.9
    Private Const REPORT_REPEAT_MINUTES As Integer = 15

#End Region

#Region "Engine Variables"
    Private l_DatabaseVersion As Integer
    Private l_DatabaseVersionVerified As Boolean

#Region "Processing Threads"
    ''' <summary>
    ''' Binds to the kernel32 Sleep function, which blocks the calling thread for the given number
    ''' of milliseconds.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="Sleep", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)>
    Private Sub Sleep(ByVal dwMilliseconds As Integer)
    End Sub

    Private l_ThreadController_BackgroundTimer As clsDPThreadController = Nothing
    Private l_ThreadController_CalculatePotentials As clsDPThreadController = Nothing
    Private l_ThreadController_DataCleaning As clsDPThreadController = Nothing
    Private l_ThreadController_DeleteObjects As clsDPThreadController = Nothing
    Private l_ThreadController_EvolveTasks As clsDPThreadController = Nothing
    Private l_ThreadController_GarbageCollection As clsDPThreadController = Nothing
    Private l_ThreadController_GenerateTasks As clsDPThreadController = Nothing
    Private l_ThreadController_Maintenance As clsDPThreadController = Nothing
    Private l_ThreadController_MonitorAlerts As clsDPThreadController = Nothing
    Private l_ThreadController_UpdateScores As clsDPThreadController = Nothing
#End Region

#Region "Computer Information"
    Private l_Processors_Available As Integer = 0
    Private l_Processors_Idle As Integer = 0
    Private l_Processors_NotIdle As Integer = 0

    Private l_Hibernating_LastCheckUTCTime As Date = Date.FromOADate(0)
    Private l_NumberOfAcceleratorsOnServer As Integer = 0

    ' - Throttling information
    Private l_Throttling_Needed As Boolean = False
    Private l_Throttling_LastUpdateUTCTime As Date = Date.FromOADate(0)
    ''' <summary>
    ''' In Visual Basic the value in the declaration is the upper index, so with THROTTLING_SAMPLES
    ''' = 5 this array has six slots, indices 0 to 5.
    ''' </summary>
    Private l_ThrottlingCPU_Counts(THROTTLING_SAMPLES) As Single
    Private l_ThrottlingCPU_Sum As Single = 0.0F

    ''' <summary>
    ''' Sized like the CPU array: six slots, indices 0 to 5.
    ''' </summary>
    Private l_ThrottlingMemory_Counts(THROTTLING_SAMPLES) As Single
    Private l_ThrottlingMemory_Sum As Single = 0.0F
    Private l_Throttling_Index As Integer = -1

    Private l_Computer_ScreensaverWaitTime As Double = DEFAULT_SCREENSAVER_WAITTIME

#Region "Engine State Information"
    Private l_DB_MessageGenerated_Delegate As clsDPDatabaseAccess.Delegate_MessageGenerated = Nothing

    Private l_HandlingError As Boolean = False
    Private l_HandlingErrorStatusReport As Boolean = False
    Private l_HandlingStatusReport As Boolean = False
    Private l_HaveLoginInformation As Boolean = False

    Private l_MyComputerID As Integer = 0
    Private l_MyComputerRecord As clsDPComputer = Nothing
    Private l_OpenFormCount As Integer = 0

    Private l_StartupMode As StartupModeType = StartupModeType.Startup_User

    ''' <summary>
    ''' Starts as PendingStartup. In that state the timer skips the background timer check and
    ''' Engine_HandleConnectionError does nothing. Engine_HaveActiveProcessing reports True only for
    ''' Connected_Processing or Connected_Waiting.
    ''' </summary>
    Private l_Status_LocalState As clsDPComputer.ComputerStateEnum = clsDPComputer.ComputerStateEnum.PendingStartup
    Private l_Status_LocalStateWasUnpaused As Boolean = False
    Private l_Status_LastDatabaseUpdate As Date = Date.FromOADate(0)

    Private l_Status_ReportedIdleError As Boolean = False
    Private l_Status_GeneralStatusText As String = ""
    Private l_Status_ProcessingStatusText As String = ""
    Private l_Status_StartTime As Date = Date.FromOADate(0)

#End Region

    ''' <summary>
    ''' Engine_ChangeDatabase snapshots these four values before selecting a new database and writes
    ''' them back if the selection fails.
    ''' </summary>
    Private l_Startup_DB_Server As String = ""
    Private l_Startup_DB_AuthenticationType As clsDPDatabaseAccess.AuthenticationTypeEnum = clsDPDatabaseAccess.AuthenticationTypeEnum.WindowsAuthentication
    Private l_Startup_DB_Username As String = ""
    Private l_Startup_DB_Password As String = ""

    Private l_RequiredProcessingListID As Integer = 0

    Private l_SplashScreenStatus As frmDPSplashScreen.SplashScreenStatus = frmDPSplashScreen.SplashScreenStatus.None

    Private l_Licensing As clsNDLicensing = Nothing
    ''' <summary>
    ''' Set when an evaluation copy sees active licenses. It is cleared only after the database
    ''' reports no licensed computers.
    ''' </summary>
    Private l_EvaluateAsAgent As Boolean = False

    ''' <summary>
    ''' Date.FromOADate(0) means the wait to leave computer-limit hibernation has not started. The
    ''' first tick within the limit stamps the current UTC time here.
    ''' </summary>
    Private l_ComputerLimitEndUTCTime As Date = Date.FromOADate(0)

    ''' <summary>
    ''' Non-Nothing exactly while the timer has the maintenance dialog open. The timer uses this to
    ''' decide whether to open or close the dialog.
    ''' </summary>
    Private l_MaintenanceStatusDialog As frmDPPromptStatus = Nothing
    ''' <summary>
    ''' Stays at Date.FromOADate(0) until the first timer tick with active processing. It is
    ''' restamped after each check and when the maintenance dialog closes, so the next check waits a
    ''' full period.
    ''' </summary>
    Private l_AutoMaintenanceCheckUTCTime As Date = Date.FromOADate(0)
#End Region

    Private l_InNDMode As Boolean = False
    Private l_InitTraceActive As Boolean = False
#End Region

    Public Function Engine_ChangeDatabase(Optional ByRef errorMessage As String = "") As Boolean
        Const PROCEDURE_NAME As String = "Engine_ChangeDatabase"
        Dim reportError As Boolean = True
        Dim returnValue As Boolean = True
        Dim prevServer As String

        errorMessage = ""

        Try
            ' The current database must shut down first. If it does not, the method exits without
            ' touching the connection, the state or the stored credentials.
            If Engine_Shutdown(errorMessage, False) = False Then
                returnValue = False
                errorMessage = "Could not shutdown previous database: " & errorMessage
                GoTo TidyUpAndExit
            End If

            ' Drops the old access object so that the selection starts without a live connection.
            ' The Nothing test after the selection also relies on this.
            If g_DBAccess IsNot Nothing Then
                Call g_DBAccess.ReleaseResources()
                g_DBAccess = Nothing
            End If

            ' In PendingStartup the timer skips background timer verification and connection
            ' errors are ignored while the switch is in progress.
            SetEngineState(clsDPComputer.ComputerStateEnum.PendingStartup, False)

            ' Keeps the current login so it can be restored if the new selection fails.
            prevServer = l_Startup_DB_Server

            Dim prevAuthType As clsDPDatabaseAccess.AuthenticationTypeEnum = l_Startup_DB_AuthenticationType
            Dim prevUsername As String = l_Startup_DB_Username
            Dim prevPassword As String = l_Startup_DB_Password

            Dim quietly As Boolean = False
            Dim tryReleaseResources As Boolean = False
            If Engine_SelectDatabase(quietly, tryReleaseResources, True) = False Then
                returnValue = False
                errorMessage = "Failed to select database."
            End If

            ' Also treats a selection that returns True but leaves no access object as a failure.
            If returnValue = False OrElse g_DBAccess Is Nothing Then
                'revert to previous login credentials to restart.
                l_Startup_DB_Server = prevServer
                l_Startup_DB_AuthenticationType = prevAuthType
                l_Startup_DB_Username = prevUsername
                l_Startup_DB_Password = prevPassword
                ' Writes the restored login back to the computer settings so that the stored
                ' last-used values match the database being reconnected.
                SetComputerSetting("Last Database", l_Startup_DB_Server, False)
                SetComputerSetting("Last AuthType", CInt(l_Startup_DB_AuthenticationType))
                SetComputerSetting("Last Login", l_Startup_DB_Username, False)
                SetComputerSetting("Last Settings", l_Startup_DB_Password, True)

                reportError = False
                Dim recoverActiveDatabaseQuietly As Boolean = False
                ' The method's result becomes the outcome of reconnecting to the previous
                ' database. It can therefore return True after a failed change, with errorMessage
                ' still holding the failure text.
                returnValue = InitializeServer_AccessDatabase(recoverActiveDatabaseQuietly, "")
            End If
        Catch ex As Exception
            ' An exception returns False with the exception text, and no reconnection to the
            ' previous database is attempted.
            returnValue = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        End Try

' Reached both by falling through and by the jump after a failed shutdown.
TidyUpAndExit:
        Return returnValue
    End Function
    Public Function Engine_ClearEvaluationMode(Optional clearRegistrationInformation As Boolean = False)
        ' Returns whatever ClearEvaluation gives for RalmeLio.Infinity. l_Licensing must already
        ' be set or the call raises a NullReferenceException.
        Engine_ClearEvaluationMode = l_Licensing.ClearEvaluation(clsNDLicensing_Enums.RalmeLio.Infinity, "")

        ' Registry registration data is removed only when asked, and only after the evaluation has
        ' been cleared.
        If clearRegistrationInformation Then
            l_Licensing.ClearRegistrationFromRegistry()
        End If
    End Function
    Public Function Engine_ClearLicenseServerPasswordConfirmed()
        Engine_ClearLicenseServerPasswordConfirmed = l_Licensing.ClearLicenseServerPasswordConfirmed()
    End Function
    Public Function Engine_DeploymentEvaluationsClear() As Boolean
        Const PROCEDURE_NAME As String = "Engine_DeploymentEvaluationsClear"
        Dim reportError As Boolean = True
        Dim returnValue As Boolean = True

        ' Resets both copies of the count. The result reflects only the computer-setting write,
        ' and g_DBAccess must be set for the database write.
        returnValue = SetComputerSetting("Connection Error Count", 0)
        g_DBAccess.GlobalStateAsLong("ED Number", Nothing, 0L) = 0L

        Engine_DeploymentEvaluationsClear = returnValue
    End Function
    Public Function Engine_DeploymentEvaluationsCount() As Integer
        Const PROCEDURE_NAME As String = "Engine_DeploymentEvaluationsCount"

        Dim returnValue As Integer
        Dim cswCount As Integer
        Dim edNumber As Integer = 0

        ' Without a database connection, the database copy is read as 0.
        If g_DBAccess IsNot Nothing Then
            edNumber = CInt(g_DBAccess.GlobalStateAsLong("ED Number", Nothing, 0L))
        End If

        cswCount = GetComputerSetting("Connection Error Count", 0)
        ' Reconciles the two counters to the larger one and writes it to the lower side. For
        ' example, a setting of 2 and a database value of 4 leave both at 4 and return 4.
        If edNumber > cswCount Then
            cswCount = edNumber
            SetComputerSetting("Connection Error Count", cswCount)
        ElseIf cswCount > edNumber Then
            edNumber = cswCount
            g_DBAccess.GlobalStateAsLong("ED Number", Nothing, 0L) = edNumber
        End If

        Engine_DeploymentEvaluationsCount = edNumber
    End Function
    Public Function Engine_DeploymentEvaluationsIncrement() As Boolean
        Const PROCEDURE_NAME As String = "Engine_DeploymentEvaluationsIncrement"
        Dim reportError As Boolean = True
        Dim returnValue As Boolean = True
        Dim errorCount As Integer

        ' Reading the count first brings both copies to the larger value. For example, a setting
        ' of 3 and a database value of 2 become 3, and then both are written as 4.
        errorCount = Engine_DeploymentEvaluationsCount()

        If errorCount >= 0 Then
            errorCount = errorCount + 1
            returnValue = SetComputerSetting("Connection Error Count", errorCount)
            g_DBAccess.GlobalStateAsLong("ED Number", Nothing, 0L) = errorCount
        End If

        Engine_DeploymentEvaluationsIncrement = returnValue
    End Function
    Public Function Engine_DeploymentEvaluationsRemaining() As Integer
        Const PROCEDURE_NAME As String = "Engine_DeploymentEvaluationsRemaining"

        Dim returnValue As Integer
        Dim maxEvaluations As Integer
        Dim edNumber As Integer

        maxEvaluations = 0
        ' The allowance is 3 in evaluation mode and 10 otherwise.
        If Engine_IsInEvaluationMode() Then
            maxEvaluations = 3
        Else
            maxEvaluations = 10
        End If

        edNumber = Engine_DeploymentEvaluationsCount()

        ' Never negative: in evaluation mode with a count of 5, this gives Max(3 - 5, 0) = 0.
        returnValue = Math.Max(maxEvaluations - edNumber, 0)

        Engine_DeploymentEvaluationsRemaining = returnValue
    End Function
    Public Sub Engine_DisplayLicensingDialog()
        ' The level is captured before the modal dialog, because the dialog can change the
        ' license.
        Dim prevProductLevel As clsNDLicensing_Enums.NDProductLevel = Engine_ProductLevel(clsNDLicensing_Enums.RalmeLio.Infinity)
        Dim frmDialog As frmDPRegistrationInformation

        frmDialog = New frmDPRegistrationInformation(Engine_LicensingInformation())

        Call frmDialog.ShowDialog()

        ' Only a drop from Evaluation or higher to below Evaluation closes the program. A level
        ' that stays at or above Evaluation leaves it running.
        If prevProductLevel >= clsNDLicensing_Enums.NDProductLevel.Evaluation AndAlso Engine_ProductLevel(clsNDLicensing_Enums.RalmeLio.Infinity) < clsNDLicensing_Enums.NDProductLevel.Evaluation Then
            Dim frmPrompt As frmDPPromptOk
            frmPrompt = New frmDPPromptOk("License Released", "The license to this software is no longer held. The program will now close.")
            Call frmPrompt.ShowDialog()

            g_MainForm.ForceClosed()
        End If
    End Sub
    Public Sub Engine_DisplayNotAvailableInAgent()
        ' Evaluation copies are offered a purchase page in the browser, while other copies are
        ' offered the licensing dialog.
        If Engine_IsInEvaluationMode() Then
            Dim yesNoDialog As frmDPPromptYesNo

            yesNoDialog = New frmDPPromptYesNo("Purchase License?", "Access to project and production settings are not available from trial version when the database is shared with licensed versions." & vbNewLine & vbNewLine & "Would you like to purchase the software now?")

            If yesNoDialog.ShowDialog() = System.Windows.Forms.DialogResult.Yes Then
                Call FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
            End If
        Else
            Dim yesNoDialog As frmDPPromptYesNo

            yesNoDialog = New frmDPPromptYesNo("Update Agent?", "Access to project and production settings are not available from Agent-only activations." & vbNewLine & vbNewLine & "Would you like to upgrade this machine?")

            If yesNoDialog.ShowDialog() = System.Windows.Forms.DialogResult.Yes Then
                Call Engine_DisplayLicensingDialog()
            End If
        End If

    End Sub

    Public Function Engine_DoProcessingOnTimer() As Boolean
        Const PROCEDURE_NAME As String = "Engine_DoProcessingOnTimer"
        Dim reportError As Boolean = True
        Dim returnValue As Boolean = True
        Dim errorMessage As String = ""

        Try

            If g_DBAccess IsNot Nothing Then
                ' The background timer is checked in every state except ShutdownRequested and
                ' PendingStartup. A failure marks the result False, but the maintenance logic
                ' below still runs.
                If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.ShutdownRequested AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.PendingStartup AndAlso DoServerProcessing_VerifyBackgroundTimer() = False Then
                    returnValue = False
                    errorMessage = "VerifyBackgroundTimer failed."
                End If

                Dim foundComputerID As Integer
                Dim maintenanceRequired As Boolean
                Dim lastMaintenanceRequired As Date
                Dim minutesSinceLastMaintenanceRequired As Double
                Dim lastMaintenance As Date
                Dim minutesSinceLastMaintenance As Double

                ' Automatic maintenance is considered only while this computer is
                ' Connected_Processing or Connected_Waiting.
                If Engine_HaveActiveProcessing() Then
                    ' The first tick only stamps the time, so the first check comes one full
                    ' period (15 minutes) later rather than immediately.
                    If l_AutoMaintenanceCheckUTCTime = Date.FromOADate(0) Then
                        'First Time - wait until scheduled check.
                        l_AutoMaintenanceCheckUTCTime = Date.UtcNow
                    ElseIf Date.UtcNow.Subtract(l_AutoMaintenanceCheckUTCTime).TotalMinutes > AUTOMAINTENANCE_CHECKPERIOD_MINUTES Then
                        l_AutoMaintenanceCheckUTCTime = Date.UtcNow

                        ' Only the computer that the database names as maintenance owner performs
                        ' the checks; all other computers skip them.
                        foundComputerID = Database_ComputerIDForMaintenanceOwnership(Nothing)
                        If foundComputerID = l_MyComputerID Then
                            'perform checks
                            Dim runningComputerOnly As Boolean = False
                            maintenanceRequired = Database_RequiresMaintenance(Nothing, True, runningComputerOnly)
                            If maintenanceRequired Then
                                ' While any computer counts as online, maintenance is deferred
                                ' entirely and only a debug message is written.
                                If Database_HaveOnlineComputers(True, Nothing) = False Then
                                    Dim doMaintenance As Boolean = True
                                    ' If processing computers are active and runningComputerOnly
                                    ' is set, this round is skipped and the stored requirement
                                    ' time is cleared.
                                    If Database_HaveActiveProcessingComputers(Nothing) Then
                                        If runningComputerOnly Then
                                            'Special Case.  Computer waiting for processing is sufficient for online,
                                            'but maintenance can run, since processing is not running.
                                            doMaintenance = False
                                            g_DBAccess.GlobalStateAsDate("Last Maintenance Required", Nothing) = Date.FromOADate(0)
                                        Else
                                            lastMaintenanceRequired = g_DBAccess.GlobalStateAsDate("Last Maintenance Required", Nothing)
                                            ' The first detection only stores the database time.
                                            ' Later ticks force maintenance once 60 minutes have
                                            ' passed: a stamp at 10:00 defers at 10:45 but
                                            ' proceeds at 11:05.
                                            If lastMaintenanceRequired = Date.FromOADate(0) Then
                                                doMaintenance = False
                                                g_DBAccess.GlobalStateAsDate("Last Maintenance Required", Nothing) = g_DBAccess.GetDatabaseTime(Nothing, False)
                                            Else
                                                ' Database time is used so that the comparison
                                                ' shares a clock with the value stored at the first
                                                ' detection.
                                                minutesSinceLastMaintenanceRequired = g_DBAccess.GetDatabaseTime(Nothing, False).Subtract(lastMaintenanceRequired).TotalMinutes
                                                If minutesSinceLastMaintenanceRequired < AUTOMAINTENANCE_FORCEIFACTIVE_MINUTES Then
                                                    doMaintenance = False
                                                    GenerateMessage("Maintenance required, but deferring for active processing.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                                End If
                                            End If
                                        End If
                                    End If

                                    If doMaintenance Then
                                        ' Even when maintenance is allowed, it is deferred if the
                                        ' last maintenance ran less than 180 minutes ago by the
                                        ' database clock.
                                        lastMaintenance = g_DBAccess.GlobalStateAsDate("Last Maintenance", Nothing)
                                        If lastMaintenance <> Date.FromOADate(0) Then
                                            minutesSinceLastMaintenance = g_DBAccess.GetDatabaseTime(Nothing, False).Subtract(lastMaintenance).TotalMinutes
                                            If minutesSinceLastMaintenance < AUTOMAINTENANCE_REQUIRED_DEFERIFRECENT_MINUTES Then
                                                doMaintenance = False
                                                GenerateMessage("Maintenance required, but deferring since performed recently.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                            End If
                                        End If

                                        ' In the runningComputerOnly case a longer 360-minute
                                        ' window also applies, without a message. For example, a
                                        ' last maintenance 200 minutes ago passes the 180 test but
                                        ' is still deferred here.
                                        If lastMaintenance <> Date.FromOADate(0) Then
                                            If runningComputerOnly Then
                                                minutesSinceLastMaintenance = g_DBAccess.GetDatabaseTime(Nothing, False).Subtract(lastMaintenance).TotalMinutes
                                                If minutesSinceLastMaintenance < AUTOMAINTENANCE_MINOR_DEFERIFRECENT_MINUTES Then
                                                    doMaintenance = False
                                                End If
                                            End If
                                        End If
                                    End If

                                    If doMaintenance Then
                                        If runningComputerOnly Then
                                            GenerateMessage("Maintenance requested since idle, auto-initiating now.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                        Else
                                            GenerateMessage("Maintenance required, auto-initiating now.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                        End If

                                        Call Engine_PerformMaintenance()
                                    End If
                                Else
                                    GenerateMessage("Maintenance required, but deferring since have active computer displays.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                End If
                            Else
                                ' Clearing the stamp when maintenance is no longer required makes
                                ' a later requirement start a fresh 60-minute wait.
                                If g_DBAccess.GlobalStateAsDate("Last Maintenance Required", Nothing) <> Date.FromOADate(0) Then
                                    GenerateMessage("Maintenance no longer required.", clsDPMessage.MessageSeverity.Severity_Debug_Info, Nothing, 0)
                                    g_DBAccess.GlobalStateAsDate("Last Maintenance Required", Nothing) = Date.FromOADate(0)
                                End If
                            End If
                        End If
                    End If
                End If

                Try
                    ' The dialog covers both the paused-for-maintenance state and a busy
                    ' maintenance thread controller. The inner Try keeps a dialog failure from
                    ' escaping the outer handler.
                    If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance OrElse (l_ThreadController_Maintenance IsNot Nothing AndAlso l_ThreadController_Maintenance.IsInUse) Then
                        If l_MaintenanceStatusDialog Is Nothing Then
                            ' The main interface is disabled before the modeless dialog appears,
                            ' so the user cannot act during maintenance.
                            If g_MainForm IsNot Nothing AndAlso g_MainForm.IsDisabled() = False Then
                                Call g_MainForm.DisableInterface()
                            End If

                            l_MaintenanceStatusDialog = New frmDPPromptStatus("Performing Maintenance", "", True, Nothing)
                            l_MaintenanceStatusDialog.Show()
                        End If
                    Else
                        If l_MaintenanceStatusDialog IsNot Nothing Then
                            Call l_MaintenanceStatusDialog.Close()
                            l_MaintenanceStatusDialog = Nothing
                            ' Restamping the check time when maintenance ends delays the next
                            ' automatic check by a full period.
                            l_AutoMaintenanceCheckUTCTime = Date.UtcNow

                            If g_MainForm IsNot Nothing AndAlso g_MainForm.IsDisabled() Then
                                Call g_MainForm.EnableInterface()
                            End If
                        End If
                    End If
                Catch ex As Exception
                    returnValue = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

                End Try
            End If
        Catch ex As Exception
            returnValue = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        End Try

        ' Runs on every tick, passing the overall result and any collected error text.
        Call General_GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Engine_DoProcessingOnTimer = returnValue
    End Function
    Public Function Engine_EnableAcceleratorIfNew(Optional ByRef errorMessage As String = "") As Boolean
        Const PROCEDURE_NAME As String = "Engine_EnableAcceleratorIfNew"
        Dim reportError As Boolean = True
        Dim returnValue As Boolean

        returnValue = True

        Try
            ' The setting default of -1 means it has never been written, so the probe runs only
            ' until the accelerator is enabled. When no device is found the setting stays
            ' unwritten and the probe repeats on the next call.
            If Engine_IsAcceleratorActivated() AndAlso GetComputerSetting("Accelerator Enabled", -1) = -1 Then
                Dim pathName As String
                ' Uses the SigmaPi_GeneticAlgorithm network library in the same CSW DLL folder
                ' that Engine_GetTestCSWDLL uses.
                pathName = FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(clsDPProcessingDefinition.InternalNeuralNetworkEnum.SigmaPi_GeneticAlgorithm) & ".dll")

                Dim networkTester As clsNDCSWNetwork_Double
                networkTester = New clsNDCSWNetwork_Double(pathName, "nsmlpswd")

                ' Enables the accelerator only if the library loaded without error and reports at
                ' least one GPU device. It then enables a single device, index 0.
                If networkTester.m_NetworkError = clsNDCSWNetwork.NetworkErrorEnum.None AndAlso networkTester.GetGPUDeviceCount() > 0 Then
                    'Accelerator found, enable silently.
                    SetComputerSetting("Accelerator Enabled", True)
                    SetComputerSetting("Accelerator Devices Enabled", 1)
                    SetComputerSetting("Accelerator Device1", 0)
                End If
                ' The test network is released whether or not a device was found.
                Call networkTester.ReleaseResources()
            End If
        Catch ex As Exception
            returnValue = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        Call General_GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Engine_EnableAcceleratorIfNew = returnValue
    End Function
    Public Function Engine_GetTestCSWDLL(Optional internalNetworkID As clsDPProcessingDefinition.InternalNeuralNetworkEnum = clsDPProcessingDefinition.InternalNeuralNetworkEnum.MLP_1, Optional ByRef errorMessage As String = "") As clsNDCSWNetwork_Double
        Const PROCEDURE_NAME As String = "Engine_GetTestCSWDLL"
        Dim reportError As Boolean = True
        Dim returnValue As clsNDCSWNetwork_Double = Nothing
        Dim pathName As String

        errorMessage = ""

        ' The library file name comes from the network enum value, with ".dll" appended.
        pathName = FileSystem_PathNameOfFileInFolder(CSWDLLPath(False), clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(CInt(internalNetworkID)) & ".dll")
        If FileSystem_FileExists(pathName, False, 10, 1.0F, True) Then
            returnValue = New clsNDCSWNetwork_Double(pathName, "nsmlpswd")
            ' A load error produces Nothing plus a message, so the caller gets either a loaded
            ' network object to hold or Nothing with errorMessage set.
            If returnValue.m_NetworkError <> clsNDCSWNetwork.NetworkErrorEnum.None Then
                errorMessage = "CSW DLL Test Failed with "
                ' Negative codes are shown as "Error #" with the sign flipped, so -7 becomes
                ' "Error #7". Other codes use their enum text.
                If CInt(returnValue.m_NetworkError) < 0 Then
                    errorMessage = errorMessage & "Error #" & CStr(-CInt(returnValue.m_NetworkError))
                Else
                    errorMessage = errorMessage & clsNDCSWNetwork.NetworkErrorEnumString(CInt(returnValue.m_NetworkError))
                End If

                errorMessage = errorMessage & " for DLL: " & pathName
                ' The failed object is released before the method returns Nothing.
                Call returnValue.ReleaseResources()
                returnValue = Nothing
            End If
        Else
            errorMessage = "CSW DLL Test file missing: " & pathName
        End If

        Engine_GetTestCSWDLL = returnValue
    End Function
    Public Function Engine_HandleActiveComputerCounts(activeComputers As Integer, activeLicenses As Integer, activeAccelerators As Integer) As Boolean
        Dim returnValue As Boolean = True

        ' Stored on every call, whatever the mode; Engine_HaveActiveAcceleratorOnServer reads this
        ' value.
        l_NumberOfAcceleratorsOnServer = activeAccelerators

        ' Outside evaluation mode only the accelerator count is recorded, and the result is always
        ' True.
        If Engine_IsInEvaluationMode() Then
            ' Any active license makes an evaluation copy run as an agent and hibernate. The state
            ' test ensures that threads are stopped and the message is written only once.
            If activeLicenses > 0 Then
                l_EvaluateAsAgent = True
                l_ComputerLimitEndUTCTime = Date.FromOADate(0)

                If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit Then
                    SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit, True)

                    Call Engine_StopAllThreads(False)

                    GenerateMessage("Hibernating evaluation version since have active license.", clsDPMessage.MessageSeverity.Severity_Info, Nothing, 0)
                End If
            Else
                ' The agent flag is cleared only once the database reports no licensed computers.
                If l_EvaluateAsAgent Then
                    If Database_HaveLicensedComputers(Nothing) = False Then
                        l_EvaluateAsAgent = False
                    End If
                End If

                ' More than MAXIMUM_EVALUATION_COMPUTERS (2) active computers, so 3 or more, puts
                ' an evaluation copy into computer-limit hibernation.
                If activeComputers > MAXIMUM_EVALUATION_COMPUTERS Then
                    If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit Then
                        SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit, True)
                        Call Engine_StopAllThreads(False)

                        GenerateMessage("Hibernating evaluation version since have " & activeComputers & " active computers.", clsDPMessage.MessageSeverity.Severity_Info, Nothing, 0)

                    End If
                Else
                    If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit Then
                        'Check if back online randomly for 0 - 5 seconds.
                        If l_ComputerLimitEndUTCTime = Date.FromOADate(0) Then
                            l_ComputerLimitEndUTCTime = Date.UtcNow
                        ElseIf Date.UtcNow.Subtract(l_ComputerLimitEndUTCTime).TotalSeconds > HIBERNATION_COMPUTERLIMIT_END_SECONDS + CInt(Math.Floor(Rnd() * HIBERNATION_COMPUTERLIMIT_END_SECONDS)) Then
                            Call Engine_Resume(True, False)
                        End If
                    End If
                End If
            End If

        End If

        Engine_HandleActiveComputerCounts = returnValue
    End Function
    Public Sub Engine_HandleConnectionError(Optional reason As String = "")
        Try
            ' Ignored while PendingStartup, as during a database change, and while already in this
            ' state, so repeated errors give one message and one thread stop.
            If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.PendingStartup Then

                If reason <> "" Then reason = " (" & reason & ")"

                ' The reason, if given, is wrapped in parentheses inside the message.
                GenerateMessage("Hibernating due to database connection issues" & reason & ".", clsDPMessage.MessageSeverity.Severity_Warning, Nothing, 0)

                SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError, True)
                l_Hibernating_LastCheckUTCTime = Date.UtcNow
                ' The check time is stamped before stopping threads, and any exception is
                ' swallowed so that callers in error paths are not disturbed further.
                Call Engine_StopAllThreads(False)
            End If
        Catch ex As Exception
            'Ignore error.
        End Try

    End Sub
    Public Sub Engine_HandleDatabaseFail(Optional reason As String = "")
        Try
            ' Unlike the connection-error handler, this one also acts during PendingStartup. It
            ' skips only when already hibernating for database failure.
            If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail Then
                If reason <> "" Then reason = " (" & reason & ")"

                GenerateMessage("Hibernating due to database failure" & reason & ".", clsDPMessage.MessageSeverity.Severity_Warning, Nothing, 0)

                SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail, True)
                l_Hibernating_LastCheckUTCTime = Date.UtcNow
                Call Engine_StopAllThreads(False)
            End If
        Catch ex As Exception
            'ignore error
        End Try
    End Sub
    Public Sub Engine_HandleDatabaseFull(Optional reason As String = "")
        Try
            ' Same pattern as the other hibernation handlers: one message and one thread stop per
            ' entry into this state, with exceptions swallowed.
            If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull Then
                If reason <> "" Then reason = " (" & reason & ")"

                GenerateMessage("Hibernating due to database being full" & reason & ".", clsDPMessage.MessageSeverity.Severity_Warning, Nothing, 0)

                SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull, True)
                l_Hibernating_LastCheckUTCTime = Date.UtcNow
                Call Engine_StopAllThreads(False)

            End If
        Catch ex As Exception
            'ignore error
        End Try
    End Sub
    Public Sub Engine_HandleMemoryError(Optional reason As String = "")
        Try
            ' Acts in any state other than memory hibernation, including PendingStartup.
            If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Hibernating_Memory Then
                If reason <> "" Then reason = " (" & reason & ")"

                GenerateMessage("Hibernating due to out of memory errors" & reason & ".", clsDPMessage.MessageSeverity.Severity_Warning, Nothing, 0)

                SetEngineState(clsDPComputer.ComputerStateEnum.Hibernating_Memory, True)
                l_Hibernating_LastCheckUTCTime = Date.UtcNow
                Call Engine_StopAllThreads(False)

            End If
        Catch ex As Exception
            'ignore error
        End Try

    End Sub
    Public Function Engine_HaveActiveAcceleratorOnServer() As Boolean
        ' Uses the accelerator count last reported to Engine_HandleActiveComputerCounts, which is
        ' 0 before any report.
        Engine_HaveActiveAcceleratorOnServer = l_NumberOfAcceleratorsOnServer > 0
    End Function
    Public Function Engine_HaveActiveProcessing() As Boolean
        Dim returnValue As Integer

        ' The Integer is converted with CBool, so 0 gives False and 1 gives True.
        If l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Connected_Processing AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.Connected_Waiting Then
            returnValue = 0
        Else
            returnValue = 1
        End If

        Engine_HaveActiveProcessing = CBool(returnValue)
    End Function

    Public Function Engine_HaveGeneralError() As Boolean
        ' Any state that Engine_IsHibernating treats as hibernating is reported as a general
        ' error.
        Return Engine_IsHibernating()
    End Function
End Module
