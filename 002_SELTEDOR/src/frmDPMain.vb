' Runs the application's main window: it starts the processing engine, scales itself to the
' screen's DPI and working area, and hosts docked panels of which one is shown at a time.
' ChangeDisplay, ChangeDisplayOnReturn and SetCurrentPanelSelection switch panels, track the
' current project and experiment IDs, rebuild the breadcrumbs and hand the shown panel a database
' connection through UpdateContext. The slide-in main menu and drop-down information box animate
' with step and sleep values retuned from each run's duration. tmrMain drives engine processing,
' panel timer work, menu auto-close and status text; closing goes through a close-choice dialog
' unless m_CloseConfirmed is set.
Option Explicit On
Option Compare Binary

Imports System.Threading

Friend Class frmDPMain

    ''' <summary>
    ''' These captions are both the tray menu text built in mnuSystemTray_Opening and the values
    ''' mnuSystemTray_ItemClicked matches on, so a caption change here changes the menu and its
    ''' dispatch together.
    ''' </summary>
    Private Const SYSTRAY_VIEWINTERFACE As String = "View Processing Interface"
    Private Const SYSTRAY_PAUSEUNTILIDLE As String = "Pause Processing Until Idle"
    Private Const SYSTRAY_EXIT As String = "Shutdown and Exit"

    ''' <summary>
    ''' Bounds in milliseconds on the previous animation's duration: a run faster than the minimum
    ''' makes the next one slower (smaller step or more sleep), a run slower than the maximum makes
    ''' it faster. The maximum also caps a single animation loop, after which the panel jumps
    ''' straight to its target.
    ''' </summary>
    Private Const FLYIN_MIN_THRESHOLD As Integer = 50
    Private Const FLYIN_MAX_THRESHOLD As Integer = 250

    ''' <summary>
    ''' Minimum form size in design pixels. It is also the baseline for the menu and info box X
    ''' positions, which add (Me.Width - MINIMUM_WIDTH) to offsets laid out for an 800-pixel-wide
    ''' form.
    ''' </summary>
    Private Const MINIMUM_WIDTH As Integer = 800
    Private Const MINIMUM_HEIGHT As Integer = 600

    ''' <summary>
    ''' Autoscale dimensions the form was designed at. Load divides the current autoscale dimensions
    ''' by these to get the DPI ratio; for example a current width factor of 7.5 gives 800 * 7.5 / 6
    ''' = 1000 pixels of minimum width.
    ''' </summary>
    Private Const DESIGN_AUTOSCALEFACTOR_WIDTH As Single = 6.0!
    Private Const DESIGN_AUTOSCALEFACTOR_HEIGHT As Single = 13.0!

    ''' <summary>
    ''' Win32 call returning the asynchronous state of a key. The form calls it for the left mouse
    ''' button, sometimes discarding the result just to consume the pressed-since-last-call
    ''' indication, and tmrMain_Tick reads it to detect clicks while the menu is open.
    ''' </summary>
    Public Declare Auto Function GetAsyncKeyState Lib "user32.dll" (ByVal vKey As System.Windows.Forms.Keys) As Short

    ''' <summary>
    ''' Each value indexes both MainMenuEnumString and MainMenuDisplay, so all three must list
    ''' entries in the same order. Space entries are blank separator rows; TotalElements is the
    ''' entry count and is used as the loop bound.
    ''' </summary>
    Private Enum MainMenuEnum
        ViewHelp
        Space1
        ManageComputerSettings
        ManageProductLicenses
        RestoreInfoBoxes
        Space2
        ManageExternalData
        ManageDataAllocations
        ManageProcessingGroups
        Space3
        PurchaseSoftware
        ContactSupport
        ViewErrorLog
        Space4
        CloseMenu

        TotalElements
    End Enum

    ''' <summary>
    ''' Decides whether a menu entry is listed: Always unconditionally, EvalOnly only when
    ''' Engine_IsInEvaluationMode is true, LicensedOnly only when Engine_IsActivated is true.
    ''' </summary>
    Private Enum MainMenuDisplayTypeEnum
        Always
        EvalOnly
        LicensedOnly
    End Enum

    ''' <summary>
    ''' Each value indexes InfoBoxIndexEnumString and forms the persisted setting key "Info Box
    ''' State #n", so values must stay stable and aligned with the strings. None (0) maps to empty
    ''' text; NumberOfInfoBoxIndexes is the count used to bound loops.
    ''' </summary>
    Public Enum InfoBoxIndexEnum
        None = 0
        CreateExperiment
        CreateProject_NoData
        CreateProject_HaveData
        ErrorLog
        ExperimentDashboard
        ImportData
        Main_NoProjects
        Main_NoExperiments
        Main_NoProduction
        Main_HaveProduction
        ManageDataAllocations
        ManageExternalData
        ManageProcessingLists
        ManageSettings
        ProjectDashboard_NoExperiments
        ProjectDashboard_HaveExperiments
        RunProduction
        ViewColumns_Project
        ViewColumns_Experiment
        ViewOutputs_Project
        ViewOutputs_Experiment

        NumberOfInfoBoxIndexes
    End Enum

    ''' <summary>
    ''' TopCenter and TopRight differ only in the X offset SetInfoBox flies the box to; NotDisplayed
    ''' hides it.
    ''' </summary>
    Public Enum InfoBoxLocationEnum
        NotDisplayed
        TopCenter
        TopRight
    End Enum

    ''' <summary>
    ''' Persisted as integers in the computer settings; Ready (0) is also the default SetInfoBox
    ''' reads when no setting exists, so a box never dismissed is shown.
    ''' </summary>
    Public Enum InfoBoxStateEnum
        Ready
        Dismissed
    End Enum

    ''' <summary>
    ''' Display text per MainMenuEnum value. Empty strings are separator rows, which
    ''' lstMainMenu_MouseMove refuses to highlight; clicks are dispatched by enum value, not by this
    ''' text.
    ''' </summary>
    Public Shared MainMenuEnumString() As String = New String() {"View Help",
                                                                 "",
                                                                 "View Computer Settings",
                                                                 "Manage Product Licenses",
                                                                 "Restore Information Boxes",
                                                                 "",
                                                                 "Manage External Data",
                                                                 "Manage Data Allocations",
                                                                 "Manage Processing Lists",
                                                                 "",
                                                                 "Purchase Software",
                                                                 "Contact Support",
                                                                 "View Error Log",
                                                                 "",
                                                                 "Close Menu"}

    ''' <summary>
    ''' Visibility rule per MainMenuEnum entry, in enum order: only Manage Product Licenses is
    ''' LicensedOnly and only Purchase Software is EvalOnly. Hidden entries shift every later list
    ''' row up by one, which is why MainMenuEnumFromPoint must reapply the same filter to map a row
    ''' back to an entry.
    ''' </summary>
    Private Shared MainMenuDisplay() As MainMenuDisplayTypeEnum = New MainMenuDisplayTypeEnum() _
        {MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.LicensedOnly,
         MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always,
         MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.EvalOnly, MainMenuDisplayTypeEnum.Always,
         MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always, MainMenuDisplayTypeEnum.Always}

    ''' <summary>
    ''' Info box texts indexed by InfoBoxIndexEnum; the marker &lt;BR&gt; is turned into a line
    ''' break by SetInfoBox before display.
    ''' </summary>
    Public Shared InfoBoxIndexEnumString() As String = New String() _
        {"",
         "Experiments optimize models on a subset of your project data. Select the scope of the search, then press Create Experiment.",
         "Projects create a model of one or more columns in your data. Start by selecting Import New Data.",
         "Projects create a model of one or more columns in your data. Select the data, column, and settings to model, then press Create Project.",
         "The error log displays issues which have been encountered on any computer using this NeuroSolutions Infinity database.",
         "This dashboard displays the progress made by this experiment. The best model will automatically be displayed below.",
         "NeuroSolutions Infinity can import most data that is in a row/column format. Select the type of file or source, then select the data to import.",
         "Welcome to NeuroSolutions Infinity!<BR>To get started analyzing data, press Create New Project.",
         "Welcome to NeuroSolutions Infinity!<BR>Begin by selecting a previous project or creating a new one.",
         "Welcome to NeuroSolutions Infinity!<BR>Begin by selecting a previous project or experiment, or create a new one.",
         "Welcome to NeuroSolutions Infinity!<BR>Select a project or experiment to develop, or select a production model to run addtional data.",
         "Review and manage system and user data allocation schemes, as well as create new ones.",
         "Review and manage previously imported data.",
         "Review and manage system and user processing lists, as well as create new ones.",
         "Review and adjust settings for this computer.",
         "This dashboard displays the experiments which are being used to optimize models on your project data. Start by selecting Create Experiment.",
         "This dashboard displays the experiments used on this project data and the best models found by those experiments.",
         "Select data to run through the selected production model. After it is run, you can export the results to a file, Excel spreadsheet, or database table.",
         "Review the settings for the columns in this project.",
         "Review the settings for the columns in this experiment.",
         "View the outputs of this model on the project data.",
         "View the outputs of this model on the experiment data."}

    ''' <summary>
    ''' Index into m_Panel of the panel currently selected. Many methods dereference
    ''' m_Panel(m_CurrentPanelSelection) without a null check, so it must always name a panel that
    ''' InitializePanels created.
    ''' </summary>
    Private m_CurrentPanelSelection As ctlDPPanel.PanelTypeEnum = ctlDPPanel.PanelTypeEnum.MainDashboard

    ''' <summary>
    ''' Current context IDs, where 0 means none. The project, experiment and model properties
    ''' cross-check these against the database; ChangeDisplay writes the project and experiment
    ''' fields directly, bypassing those checks.
    ''' </summary>
    Private m_CurrentProjectID As Integer = 0
    Private m_CurrentExperimentID As Integer = 0
    Private m_CurrentInputExperimentColumnID As Integer = 0
    Private m_CurrentModelID As Integer = 0
    Private m_CurrentExternalDataSourceID As Integer = 0
    Private m_CurrentDataAllocationID As Integer = 0
    Private m_CurrentProcessingListID As Integer = 0
    Private m_CurrentProductionDefinitionID As Integer = 0

    ''' <summary>
    ''' One slot per panel type, filled by InitializePanels; any slot it does not assign stays
    ''' Nothing, which ReleaseResources and the panel loops check for.
    ''' </summary>
    Private m_Panel(ctlDPPanel.PanelTypeEnum.NumberOfPanelTypes - 1) As ctlDPPanel
    ''' <summary>
    ''' Once True, FormClosing no longer shows the close-choice dialog and the next tmrMain tick
    ''' exits the application.
    ''' </summary>
    Private m_CloseConfirmed As Boolean = False
    Private m_LastComputerState As clsDPComputer.ComputerStateEnum = clsDPComputer.ComputerStateEnum.Offline

    ''' <summary>
    ''' Filled through Engine_Initialize's ByRef argument during Load; a network error on its own
    ''' still lets the interface load.
    ''' </summary>
    Private m_HaveNetworkError As Boolean = False
    ''' <summary>
    ''' False when the engine or database failed to start; FormClosing then skips the close-choice
    ''' dialog and engine shutdown.
    ''' </summary>
    Private m_ClientInitialized As Boolean = False
    Private m_DisplayInitialized As Boolean = False

    ''' <summary>
    ''' Time of the last status label repaint, used by UpdateGeneralStatusText to allow at most one
    ''' repaint per second.
    ''' </summary>
    Private m_LastGeneralStatusRefreshUTCTime As Date = Date.UtcNow()

    ''' <summary>
    ''' Index whose dismissed state was checked by the last SetInfoBox call (the alternate index
    ''' when one was given); btnCloseInfo_Click persists the dismissal under this index.
    ''' </summary>
    Private m_CurrentInfoBoxIndex As InfoBoxIndexEnum = InfoBoxIndexEnum.None
    Private m_CurrentInfoBoxLocation As InfoBoxLocationEnum = InfoBoxLocationEnum.NotDisplayed
    ''' <summary>
    ''' Last location other than NotDisplayed that was requested, so RestoreInfoBoxes can bring the
    ''' current box back where it was after hiding it.
    ''' </summary>
    Private m_CurrentRequestedInfoBoxLocation As InfoBoxLocationEnum = InfoBoxLocationEnum.NotDisplayed

    ''' <summary>
    ''' Set by UpdateBreadcrumbs for crumbs that act as links; the MouseEnter handlers only apply
    ''' the blue underlined hover style when the matching flag is set.
    ''' </summary>
    Private m_Breadcrumb1HasLink As Boolean = False
    Private m_Breadcrumb2HasLink As Boolean = False
    Private m_Breadcrumb3HasLink As Boolean = False

    ''' <summary>
    ''' Set by tmrMain_Tick when it sees a left click while the menu is open; the following tick
    ''' hides the menu, and HideMenu clears the flag.
    ''' </summary>
    Private m_MenuClosePending As Boolean = False

    ''' <summary>
    ''' Self-tuning animation state for the info box: pixels moved per frame, milliseconds slept per
    ''' frame, and the duration of the last run, all adjusted by FlyInfoBox before each animation.
    ''' </summary>
    Private m_InfoBox_FlyIn_StepSize As Integer = 1
    Private m_InfoBox_FlyIn_SleepTime As Integer = 0
    Private m_InfoBox_FlyIn_LastMilliSpan As Integer = 0

    ''' <summary>
    ''' Same tuning state for the menu fly-in, starting at 10-pixel steps; the fly-out below keeps
    ''' its own independent copy.
    ''' </summary>
    Private m_MainMenu_FlyIn_StepSize As Integer = 10
    Private m_MainMenu_FlyIn_SleepTime As Integer = 0
    Private m_MainMenu_FlyIn_LastMilliSpan As Integer = 0

    Private m_MainMenu_FlyOut_StepSize As Integer = 10
    Private m_MainMenu_FlyOut_SleepTime As Integer = 0
    Private m_MainMenu_FlyOut_LastMilliSpan As Integer = 0


    ' Form Autoscale factors as compiled, used to adjust size to actual DPI
    Private m_AdjustedToAutoscaleFactor_Width As Single = DESIGN_AUTOSCALEFACTOR_WIDTH
    Private m_AdjustedToAutoscaleFactor_Height As Single = DESIGN_AUTOSCALEFACTOR_HEIGHT

    ''' <summary>
    ''' Startup sequence: register exception handlers, initialize the engine, scale the form to DPI
    ''' and screen size, build panels and menu, show the main dashboard, then restore the saved
    ''' window size and start tmrMain. Any failure before the interface is built shows a prompt and
    ''' exits instead.
    ''' </summary>
    Private Sub frmDPMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Try

            ' Set before engine initialization so code run during startup can already reach the
            ' main form through the global.
            g_MainForm = Me

            Dim currentDomain As System.AppDomain

            currentDomain = System.AppDomain.CurrentDomain
            ' Registered before Engine_Initialize so exceptions raised during initialization are
            ' also routed to the logging handlers.
            AddHandler currentDomain.UnhandledException, AddressOf UnhandledExceptionHandler
            AddHandler Application.ThreadException, AddressOf ThreadExceptionHandler

            m_HaveNetworkError = False
            Dim haveDatabaseError As Boolean = False
            ' A database error is treated as an initialization failure even when Engine_Initialize
            ' itself reports success.
            m_ClientInitialized = Engine_Initialize(m_HaveNetworkError, haveDatabaseError, errorMessage)
            If haveDatabaseError Then
                m_ClientInitialized = False
            End If

            ' A failure caused only by a network error does not abort loading; the interface comes
            ' up and tmrMain later disables it while the engine is offline. Any other failure,
            ' including a database error, sends Load down the exit path.
            If Not m_ClientInitialized AndAlso Not m_HaveNetworkError Then
                success = False
                errorMessage = "Database initialization failed: " & errorMessage
            End If

            Try

                Dim frmMaximumHeightInPixels As Integer
                Dim frmMaximumWidthInPixels As Integer
                Dim frmMinimumHeightInPixels As Integer
                Dim frmMinimumWidthInPixels As Integer

                ' The working area excludes the taskbar, so the form is fitted to the space a
                ' window can actually occupy.
                frmMaximumHeightInPixels = Screen.PrimaryScreen.WorkingArea.Height
                frmMaximumWidthInPixels = Screen.PrimaryScreen.WorkingArea.Width

                frmMinimumHeightInPixels = MINIMUM_HEIGHT
                frmMinimumWidthInPixels = MINIMUM_WIDTH

                ' Adjust the size to the current, unexpected DPI
                Dim formCurrentWidthInPixels As Integer
                Dim formCurrentHeightInPixels As Integer
                Dim currentAutoScaleWidth As Single
                Dim currentAutoScaleHeight As Single

                With Me.CurrentAutoScaleDimensions
                    currentAutoScaleWidth = .Width
                    currentAutoScaleHeight = .Height
                End With

                ' Current Size at time of compile
                formCurrentWidthInPixels = CInt(frmMinimumWidthInPixels * currentAutoScaleWidth / DESIGN_AUTOSCALEFACTOR_WIDTH)
                formCurrentHeightInPixels = CInt(frmMinimumHeightInPixels * currentAutoScaleHeight / DESIGN_AUTOSCALEFACTOR_HEIGHT)

                ' Don't let the user force an almost big window if the screen is smaller--shrink it and guarantee that this is possible
                If formCurrentWidthInPixels > frmMaximumWidthInPixels OrElse formCurrentHeightInPixels > frmMaximumHeightInPixels Then

                    Dim newForm_ScaleAdjustWidthRatioNeeded As Single
                    Dim newForm_ScaleAdjustHeightRatioNeeded As Single

                    newForm_ScaleAdjustWidthRatioNeeded = CSng(frmMaximumWidthInPixels / formCurrentWidthInPixels)
                    newForm_ScaleAdjustHeightRatioNeeded = CSng(frmMaximumHeightInPixels / formCurrentHeightInPixels)

                    Dim newForm_ScaleAdjustMinDimensionRatio As Single

                    newForm_ScaleAdjustMinDimensionRatio = Math.Min(newForm_ScaleAdjustWidthRatioNeeded, newForm_ScaleAdjustHeightRatioNeeded)

                    currentAutoScaleHeight *= newForm_ScaleAdjustMinDimensionRatio
                    currentAutoScaleWidth *= newForm_ScaleAdjustMinDimensionRatio

                    ' Scales every control by the same factor; the autoscale values are multiplied
                    ' by it above so the recomputed minimum size matches what Scale produced.
                    Me.Scale(New SizeF(newForm_ScaleAdjustMinDimensionRatio, newForm_ScaleAdjustMinDimensionRatio))
                    Me.PerformAutoScale()

                    formCurrentWidthInPixels = CInt(frmMinimumWidthInPixels * currentAutoScaleWidth / DESIGN_AUTOSCALEFACTOR_WIDTH)
                    formCurrentHeightInPixels = CInt(frmMinimumHeightInPixels * currentAutoScaleHeight / DESIGN_AUTOSCALEFACTOR_HEIGHT)
                End If

                With Me
                    ' Now scale to the current X/Y ratio in case the screen is weird or changes size.
                    Dim scaleCurrentWidthFactor As Single

                    ' Prevents the user from resizing below the scaled design size.
                    .MinimumSize = New Size(formCurrentWidthInPixels, formCurrentHeightInPixels)

                    ' Height ratio relative to the design height, applied to both axes of the
                    ' adjusted controls below; for example 750 / 600 = 1.25. When it is exactly 1
                    ' the adjustments are skipped.
                    scaleCurrentWidthFactor = formCurrentHeightInPixels / MINIMUM_HEIGHT

                    If scaleCurrentWidthFactor <> 1 Then
                        Dim oldHeight As Integer
                        Dim oldTop As Integer

                        oldTop = pnlFrame.Top
                        oldHeight = pnlFrame.Height
                        ' Moves the frame down in proportion and shrinks its height by the same
                        ' amount so its bottom edge stays put; with top 60 and factor 1.25 the top
                        ' becomes 75 and the height drops by 15.
                        pnlFrame.Top = CInt(pnlFrame.Top * scaleCurrentWidthFactor)
                        pnlFrame.Height = oldHeight - (pnlFrame.Top - oldTop)

                        btnHome.Height = CInt(btnHome.Height * scaleCurrentWidthFactor)
                        btnHome.Width = CInt(btnHome.Width * scaleCurrentWidthFactor)
                        pnlBreadcrumb1.Left = CInt(pnlBreadcrumb1.Left * scaleCurrentWidthFactor)

                        ' Menu Type
                        Dim oldWidth As Integer

                        oldWidth = btnMenu.Width
                        btnMenu.Height = CInt(btnMenu.Height * scaleCurrentWidthFactor)
                        btnMenu.Width = CInt(btnMenu.Width * scaleCurrentWidthFactor)
                        ' The button is enlarged leftward so its right edge keeps its position;
                        ' growing from 40 to 50 wide moves Left back by 10. The menu panel and
                        ' logo below are adjusted the same way.
                        btnMenu.Left -= btnMenu.Width - oldWidth
                        btnMenu.Top = CInt(btnMenu.Top * scaleCurrentWidthFactor)

                        pnlInfo.Height = CInt(pnlInfo.Height * scaleCurrentWidthFactor)
                        pnlInfo.Width = CInt(pnlInfo.Width * scaleCurrentWidthFactor)

                        oldWidth = pnlMainMenu.Width
                        pnlMainMenu.Height = CInt(pnlMainMenu.Height * scaleCurrentWidthFactor)
                        pnlMainMenu.Width = CInt(pnlMainMenu.Width * scaleCurrentWidthFactor)
                        pnlMainMenu.Left -= pnlMainMenu.Width - oldWidth
                        pnlMainMenu.Top = CInt(pnlMainMenu.Top * scaleCurrentWidthFactor)

                        oldWidth = pbxLogo.Width
                        pbxLogo.Height = CInt(pbxLogo.Height * scaleCurrentWidthFactor)
                        pbxLogo.Width = CInt(pbxLogo.Width * scaleCurrentWidthFactor)
                        pbxLogo.Left -= pbxLogo.Width - oldWidth
                    End If
                End With

            Catch ex As Exception
                success = False
                errorMessage = "Scaling failed: " & ex.Message
            End Try

            ' Panels must exist before the menu and the dashboard display are set up. Each step
            ' runs even if an earlier one failed, and each failure wraps the current errorMessage
            ' in its own prefix, so the last failing step's text leads the prompt.
            If success Then
                Dim allSuccess As Boolean = True

                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.LoadingInterface)

                If Not InitializePanels(errorMessage) Then
                    errorMessage = "Could not initialize panels: " & errorMessage
                    allSuccess = False
                End If

                If Not InitializeMainMenu(errorMessage) Then
                    errorMessage = "Could not initialize main menu: " & errorMessage
                    allSuccess = False
                End If

                ' forceUpdate is needed because InitializePanels already selected and showed the
                ' main dashboard, so without it ChangeDisplay would see an identical target and
                ' skip loading its context.
                If Not ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard, , , , errorMessage, True) Then
                    errorMessage = "Could not display main dashboard: " & errorMessage
                    allSuccess = False
                End If

                ' If there is a problem with the interface, keep going 
                If Not allSuccess Then
                    Dim frmPrompt As frmDPPromptOk

                    frmPrompt = New frmDPPromptOk("Problem Loading Interface",
                                                  "A problem was detected while loading the interface. The program will continue, but please contact support for assistance." & vbNewLine & vbNewLine &
                                                  errorMessage)
                    frmPrompt.ShowDialog()
                End If
            End If

            ' Exit path: dismisses the splash screen, reports the error unless a database error
            ' was already reported, and sets m_CloseConfirmed so FormClosing does not offer the
            ' close-choice dialog while the application exits.
            If Not success Then
                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.MainDisplayed)
                ' Failed to initialize, couldn't display real form.
                ' Have to go to a backup form to display an error message here
                If Not haveDatabaseError Then
                    Dim frmPrompt As frmDPPromptOk

                    ' There was a failure and we should show the error message.
                    ' If we got here because there was a database error, don't show 
                    ' the message because the database error has already been reported
                    frmPrompt = New frmDPPromptOk("Initialization Failed",
                                                  "Program could not be started:" & vbNewLine & vbNewLine & errorMessage & vbNewLine & vbNewLine &
                                                  "Please contact technical support.")
                    frmPrompt.ShowDialog()
                End If

                My.Application.SplashScreen = Nothing

                Me.Visible = False
                m_CloseConfirmed = True
                Application.Exit()
            Else
                ' Set initial state for window size, shouldn't be too small
                Dim lastWindowState As FormWindowState
                Dim lastWindowWidth As Integer
                Dim lastWindowHeight As Integer

                ' Restores the saved window state and size; a saved size is applied only when both
                ' dimensions meet the minimum, so for example a saved 700 by 900 is ignored and
                ' the designer size kept.
                lastWindowState = CType(GetComputerSetting("Last Window State", CInt(FormWindowState.Normal)), FormWindowState)
                lastWindowWidth = GetComputerSetting("Last Window Width", MINIMUM_WIDTH)
                lastWindowHeight = GetComputerSetting("Last Window Height", MINIMUM_HEIGHT)

                If lastWindowWidth >= MINIMUM_WIDTH AndAlso lastWindowHeight >= MINIMUM_HEIGHT Then
                    Width = lastWindowWidth
                    Height = lastWindowHeight
                End If

                If lastWindowState = FormWindowState.Maximized Then
                    ' Setting this in designer is ignored, and the default Windows Form settings cause the window to be
                    ' maximized with default Width/Height values on restore.
                    WindowState = lastWindowState
                End If

                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.MainDisplayed)

                ' Started only after a successful load; tmrMain_Tick drives engine processing and
                ' interface updates from here on.
                tmrMain.Enabled = True
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Persists the window state and, only while the window is Normal, its size, so a maximized
    ''' close keeps the last normal size for the next restore. The engine is then unpaused and shut
    ''' down before the panels and database access are released.
    ''' </summary>
    Private Sub frmDPMain_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Save window size and position
        SetComputerSetting("Last Window State", CInt(Me.WindowState))
        If Me.WindowState = FormWindowState.Normal Then
            ' Don't save these values if maximized, then we erase any 'normal' value.
            ' If there was no normal value, keep saving the current value, 
            '       which could be normal or maximized.
            SetComputerSetting("Last Window Width", Me.Width)
            SetComputerSetting("Last Window Height", Me.Height)
        End If

        Dim errorMessage As String = ""

        Engine_Pause(False)
        Engine_Shutdown(errorMessage, False)

        ReleaseResources()

    End Sub

    ''' <summary>
    ''' Intercepts closes until m_CloseConfirmed is set, and only when the engine initialized. A
    ''' user close shows the close-choice dialog; any other close reason shuts the engine down
    ''' without asking and shows a wait cursor while the close proceeds.
    ''' </summary>
    Private Sub frmDPMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim errorMessage As String
        Dim currentCloseMenu As frmDPCloseMenu

        If Not m_CloseConfirmed AndAlso m_ClientInitialized Then
            If e.CloseReason = CloseReason.UserClosing Then
                currentCloseMenu = New frmDPCloseMenu

                If currentCloseMenu.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Select Case currentCloseMenu.CloseAction
                        ' Keep processing in the background: the form goes to the tray and the
                        ' close is cancelled.
                        Case frmDPCloseMenu.CloseActionEnum.ContinueProcessing
                            MinimizeToSystemTray()
                            e.Cancel = True
                            Exit Sub

                        ' Same as continuing in the tray, but the engine is paused until idle.
                        Case frmDPCloseMenu.CloseActionEnum.DeferProcessingUntilIdle
                            MinimizeToSystemTray()
                            Engine_Pause(True)
                            e.Cancel = True
                            Exit Sub

                        ' The close is not cancelled here, so the form closes after the shutdown
                        ' call; with maintenance requested the window is first minimized to the
                        ' tray. An OK result with any action not listed falls through and also
                        ' lets the close proceed.
                        Case frmDPCloseMenu.CloseActionEnum.StopProcessing
                            If currentCloseMenu.MaintenanceRequested Then
                                MinimizeToSystemTray()
                            End If
                            ' This confirms exit but won't show any more menus.
                            errorMessage = ""
                            Engine_Shutdown(errorMessage, currentCloseMenu.MaintenanceRequested)
                            m_CloseConfirmed = True
                            Exit Sub
                    End Select
                Else
                    ' Dismissing the close-choice dialog without OK cancels the close.
                    e.Cancel = True
                End If
            Else
                errorMessage = ""
                Engine_Shutdown(errorMessage, False)
                Me.Cursor = Cursors.WaitCursor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets other code close the application without the close-choice dialog, since FormClosing
    ''' checks m_CloseConfirmed first; it always returns True.
    ''' </summary>
    Public Function ForceClosed() As Boolean
        m_CloseConfirmed = True
        Application.Exit()
        Return True
    End Function

    ''' <summary>
    ''' Releases every created panel, continuing after a failure, and returns False if any panel or
    ''' the database release failed or threw. g_DBAccess is set to Nothing afterwards, and
    ''' SetCurrentPanelSelection checks for that before using it.
    ''' </summary>
    Private Function ReleaseResources() As Boolean

        Dim success As Boolean = True

        Try
            For panelType As ctlDPPanel.PanelTypeEnum = ctlDPPanel.PanelTypeEnum.MainDashboard To ctlDPPanel.PanelTypeEnum.NumberOfPanelTypes - 1
                If m_Panel(panelType) IsNot Nothing Then

                    If Not m_Panel(panelType).ReleaseResources() Then
                        success = False
                    End If
                End If
            Next

            If g_DBAccess IsNot Nothing Then
                g_DBAccess.ReleaseResources()
                g_DBAccess = Nothing
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

#Region " Main Menu "

    ''' <summary>
    ''' Uses the default context IDs of 0, so going home clears the current project and experiment.
    ''' </summary>
    Private Sub btnHome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHome.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard)
    End Sub

    ''' <summary>
    ''' Escape closes the open menu first; only when the menu is hidden does it ask the current
    ''' panel to close itself.
    ''' </summary>
    Private Sub frmDPMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            If pnlMainMenu.Visible Then
                HideMenu()
            Else
                RequestCurrentDisplayClose()
            End If
        End If

    End Sub

#End Region

#Region " Control Display "

    ''' <summary>
    ''' Clears all slots, creates the panel controls, docks each into pnlFrame and calls its
    ''' InitializeResources. A failing panel does not stop the loop; the returned message names the
    ''' panel number of the last failure.
    ''' </summary>
    Private Function InitializePanels(ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        Dim panelIndex As ctlDPPanel.PanelTypeEnum

        Try
            For panelIndex = ctlDPPanel.PanelTypeEnum.MainDashboard To ctlDPPanel.PanelTypeEnum.NumberOfPanelTypes - 1
                m_Panel(panelIndex) = Nothing
            Next

            m_Panel(ctlDPPanel.PanelTypeEnum.MainDashboard) = New ctlDPPanel_MainDashboard
            m_Panel(ctlDPPanel.PanelTypeEnum.ProjectDashboard) = New ctlDPPanel_ProjectDashboard
            m_Panel(ctlDPPanel.PanelTypeEnum.ExperimentDashboard) = New ctlDPPanel_ExperimentDashboard
            m_Panel(ctlDPPanel.PanelTypeEnum.CreateExperiment) = New ctlDPPanel_CreateExperiment
            m_Panel(ctlDPPanel.PanelTypeEnum.CreateProject) = New ctlDPPanel_CreateProject
            m_Panel(ctlDPPanel.PanelTypeEnum.ImportData) = New ctlDPPanel_ImportData
            m_Panel(ctlDPPanel.PanelTypeEnum.ErrorLog) = New ctlDPPanel_ErrorLog
            m_Panel(ctlDPPanel.PanelTypeEnum.ViewColumns) = New ctlDPPanel_ViewColumns
            m_Panel(ctlDPPanel.PanelTypeEnum.ViewOutputs) = New ctlDPPanel_ViewOutputs

            m_Panel(ctlDPPanel.PanelTypeEnum.ManageDataAllocations) = New ctlDPPanel_ManageDataAllocations
            m_Panel(ctlDPPanel.PanelTypeEnum.ManageSettings) = New ctlDPPanel_ManageSettings
            m_Panel(ctlDPPanel.PanelTypeEnum.ManageExternalData) = New ctlDPPanel_ManageExternalData
            m_Panel(ctlDPPanel.PanelTypeEnum.ManageProcessingLists) = New ctlDPPanel_ManageProcessingLists
            m_Panel(ctlDPPanel.PanelTypeEnum.RunProduction) = New ctlDPPanel_RunProduction


            For panelIndex = ctlDPPanel.PanelTypeEnum.MainDashboard To ctlDPPanel.PanelTypeEnum.NumberOfPanelTypes - 1

                If m_Panel(panelIndex) IsNot Nothing Then

                    m_Panel(panelIndex).Dock = DockStyle.Fill
                    ' Only the main dashboard starts visible, matching the selection set after the
                    ' loop.
                    m_Panel(panelIndex).Visible = panelIndex = ctlDPPanel.PanelTypeEnum.MainDashboard

                    pnlFrame.Controls.Add(m_Panel(panelIndex))

                    If Not m_Panel(panelIndex).InitializeResources(Me, errorMessage, Nothing) Then
                        success = False
                        errorMessage = " Failed to initialized panel #" & CInt(panelIndex) & ": " & errorMessage
                    End If

                End If
            Next

            m_CurrentPanelSelection = ctlDPPanel.PanelTypeEnum.MainDashboard

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        End Try

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        InitializePanels = success

    End Function

    ''' <summary>
    ''' The current panel can veto leaving it through ExitingCurrentPanel, which is consulted only
    ''' when that panel is visible; a hidden current panel never blocks a change.
    ''' </summary>
    Private Function CanChangePanels() As Boolean

        If Not m_Panel(m_CurrentPanelSelection).Visible Then
            Return True

        ElseIf m_Panel(m_CurrentPanelSelection).ExitingCurrentPanel Then
            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Switches to panelType with the given context. A request for the panel already shown with the
    ''' same IDs is ignored unless forceUpdate is set. Panels whose PanelReturnsToStack is true skip
    ''' the current panel's veto and ignore the ID arguments. For others a changed ID forces a
    ''' reload: on ProjectDashboard for project 5, asking for ProjectDashboard with project 7
    ''' reloads the same panel with the new context.
    ''' </summary>
    Public Function ChangeDisplay(ByVal panelType As ctlDPPanel.PanelTypeEnum,
                        Optional ByVal contextProjectID As Integer = 0,
                        Optional ByVal contextExperimentID As Integer = 0,
                        Optional ByVal tabNumber As Integer = 0,
                        Optional ByRef errorMessage As String = "",
                        Optional ByVal forceUpdate As Boolean = False) As Boolean

        Dim success As Boolean = True

        Try

            If Not (panelType = m_CurrentPanelSelection AndAlso m_Panel(m_CurrentPanelSelection).Visible AndAlso
                         contextProjectID = m_CurrentProjectID AndAlso contextExperimentID = m_CurrentExperimentID AndAlso
                         Not forceUpdate) Then
                If m_Panel(panelType).PanelReturnsToStack OrElse CanChangePanels() Then
                    If Not m_Panel(panelType).PanelReturnsToStack Then
                        If contextProjectID <> m_CurrentProjectID OrElse contextExperimentID <> m_CurrentExperimentID Then
                            forceUpdate = True
                        End If
                        ' Writes the fields directly, bypassing the CurrentProjectID and
                        ' CurrentExperimentID property cross-checks.
                        m_CurrentProjectID = contextProjectID
                        m_CurrentExperimentID = contextExperimentID
                    End If

                    ' Hides any info box from the previous panel before switching.
                    SetInfoBox(InfoBoxIndexEnum.None, InfoBoxLocationEnum.NotDisplayed)

                    If Not SetCurrentPanelSelection(panelType, , tabNumber, errorMessage, forceUpdate) Then
                        success = False
                        errorMessage = "SetCurrentPanelSelection failed: " & errorMessage
                    End If
                Else
                    success = False
                    errorMessage = "Panel not changing."
                End If
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        End Try

        ChangeDisplay = success
    End Function

    ''' <summary>
    ''' Leaves the current panel after it agrees to exit. With no target, the current panel's return
    ''' stack is popped and that panel shown without pushing a new return entry or requesting a tab.
    ''' With a target, the stack entry is discarded and the target opened through ChangeDisplay.
    ''' </summary>
    Public Function ChangeDisplayOnReturn(Optional ByVal autoPanelType As ctlDPPanel.PanelTypeEnum = ctlDPPanel.PanelTypeEnum.Unset, Optional ByVal contextProjectID As Integer = 0, Optional ByVal contextExperimentID As Integer = 0) As Boolean
        Dim success As Boolean = True
        Dim notUsedErrorMessage As String

        Try
            If CanChangePanels() Then

                If autoPanelType = ctlDPPanel.PanelTypeEnum.Unset Then

                    If Not SetCurrentPanelSelection(m_Panel(m_CurrentPanelSelection).PopReturnStack, False) Then
                        success = False
                    End If
                Else
                    m_Panel(m_CurrentPanelSelection).PopReturnStack()
                    ' Going to CreateExperiment first opens the project dashboard, so
                    ' CreateExperiment's return stack receives ProjectDashboard and returning from
                    ' it lands on the project's dashboard.
                    If autoPanelType = ctlDPPanel.PanelTypeEnum.CreateExperiment Then
                        success = ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, contextProjectID, contextExperimentID, , notUsedErrorMessage)
                    End If

                    If success Then
                        success = ChangeDisplay(autoPanelType, contextProjectID, contextExperimentID, , notUsedErrorMessage)
                    End If
                End If

            Else
                success = False
            End If

        Catch ex As Exception
            success = False
            General_GenerateExceptionMessage(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        End Try

        Return success

    End Function

    ''' <summary>
    ''' Compares object identity with the selected panel, so it returns True for the selected panel
    ''' even while its Visible property is False.
    ''' </summary>
    Public Function PanelIsVisible(ByVal panel As ctlDPPanel) As Boolean
        If panel Is Nothing Then
            Return False
        Else
            Return panel Is m_Panel(m_CurrentPanelSelection)
        End If
    End Function

    ''' <summary>
    ''' Delegates to the current panel, which decides whether and how to close.
    ''' </summary>
    Public Sub RequestCurrentDisplayClose()
        m_Panel(m_CurrentPanelSelection).RequestCurrentDisplayClose()
    End Sub

    ''' <summary>
    ''' Performs the switch: hides the menu and the old panel, records the return path, updates the
    ''' selection and breadcrumbs, loads the new panel's context from the database, then shows the
    ''' new panel. A target equal to the visible current panel is skipped unless forceUpdate is set.
    ''' </summary>
    Private Function SetCurrentPanelSelection(ByVal newPanel As ctlDPPanel.PanelTypeEnum,
                                Optional ByVal pushReturnOnStack As Boolean = True,
                                Optional ByVal tabNumber As Integer = 0,
                                Optional ByRef errorMessage As String = "", _
                                Optional ByVal forceUpdate As Boolean = False) As Boolean

        Dim success As Boolean = True

        Try
            If Not (m_CurrentPanelSelection = newPanel AndAlso m_Panel(m_CurrentPanelSelection).Visible AndAlso
                         Not forceUpdate) Then
                If pnlMainMenu.Visible Then
                    HideMenu()
                End If

                m_Panel(m_CurrentPanelSelection).Visible = False

                ' A forced refresh of the same panel pushes nothing, so a panel never lands on its
                ' own return stack.
                If m_CurrentPanelSelection <> newPanel Then
                    If pushReturnOnStack Then
                        m_Panel(newPanel).PushReturnStack(m_CurrentPanelSelection)
                    End If
                End If

                ' Must be set before UpdateBreadcrumbs and UpdateContext, which both act on the
                ' selected panel.
                m_CurrentPanelSelection = newPanel

                If Not UpdateBreadcrumbs() Then
                    success = False
                    errorMessage = "Update Breadcrumbs failed."
                End If

                ' A tab is requested only for forward navigation; returns through
                ' ChangeDisplayOnReturn send no tab request.
                If pushReturnOnStack Then
                    m_Panel(m_CurrentPanelSelection).RequestTab(tabNumber)
                End If

                If g_DBAccess IsNot Nothing Then
                    Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                    Dim closeConnection As Boolean = False

                    ' closeConnection reports whether this call opened the connection, so
                    ' CloseConnectionIfNeeded closes it only then; the inner Try keeps the close
                    ' step reachable when UpdateContext throws.
                    If g_DBAccess.OpenConnectionIfNeeded(connection, closeConnection, True, False, "UpdateContext", 0) Then
                        Try
                            If Not m_Panel(m_CurrentPanelSelection).UpdateContext(connection) Then
                                success = False
                                errorMessage = "UpdateContext failed."
                            End If
                        Catch ex As Exception
                            success = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "Inner", "")
                        End Try

                        g_DBAccess.CloseConnectionIfNeeded(connection, closeConnection, True, False)
                    Else
                        success = False
                        errorMessage = "Could not open connection."
                    End If
                Else
                    success = False
                    errorMessage = "Database not available."
                End If

                ' The new panel is shown even when the context load failed, so the frame is not
                ' left empty.
                m_Panel(m_CurrentPanelSelection).Visible = True
            End If
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "Outer", "")
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Breadcrumb 1 leads back: from CreateExperiment or ImportData it asks the panel to close, and
    ''' from an experiment dashboard it opens the project dashboard with no experiment. The
    ''' ImportData crumb has no link flag, so it gets no hover style although a click still acts.
    ''' </summary>
    Private Sub lblBreadcrumb1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb1.Click

        Select Case m_CurrentPanelSelection
            Case ctlDPPanel.PanelTypeEnum.CreateExperiment
                RequestCurrentDisplayClose()
            Case ctlDPPanel.PanelTypeEnum.ExperimentDashboard
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, CurrentProjectID, 0)
            Case ctlDPPanel.PanelTypeEnum.ImportData
                RequestCurrentDisplayClose()
        End Select

    End Sub

    ''' <summary>
    ''' Breadcrumb 2 is the project-name link on the column and output views and opens that
    ''' project's dashboard.
    ''' </summary>
    Private Sub lblBreadcrumb2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb2.Click
        Dim errorMessage As String

        Select Case m_CurrentPanelSelection
            Case ctlDPPanel.PanelTypeEnum.ViewColumns
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, CurrentProjectID, 0, , errorMessage)
            Case ctlDPPanel.PanelTypeEnum.ViewOutputs
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ProjectDashboard, CurrentProjectID, 0, , errorMessage)
        End Select

    End Sub

    ''' <summary>
    ''' Breadcrumb 3 is the experiment-name link on the column and output views and closes the view.
    ''' </summary>
    Private Sub lblBreadcrumb3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb3.Click

        Select Case m_CurrentPanelSelection
            Case ctlDPPanel.PanelTypeEnum.ViewColumns
                RequestCurrentDisplayClose()
            Case ctlDPPanel.PanelTypeEnum.ViewOutputs
                RequestCurrentDisplayClose()
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Applies the link hover style only to crumbs UpdateBreadcrumbs flagged as links; each hover
    ''' builds a new Font from the current one.
    ''' </summary>
    Private Sub lblBreadcrumb1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb1.MouseEnter
        If m_Breadcrumb1HasLink Then
            lblBreadcrumb1.ForeColor = Color.Blue
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb1.Font, FontStyle.Underline)
            lblBreadcrumb1.Font = newFont
        End If
    End Sub

    ''' <summary>
    ''' Uses the underline as the marker of hover styling rather than the link flag, so leaving
    ''' always undoes whatever styling is present.
    ''' </summary>
    Private Sub lblBreadcrumb1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb1.MouseLeave
        If lblBreadcrumb1.Font.Underline Then
            lblBreadcrumb1.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb1.Font, FontStyle.Regular)
            lblBreadcrumb1.Font = newFont
        End If
    End Sub

    Private Sub lblBreadcrumb2_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb2.MouseEnter
        If m_Breadcrumb2HasLink Then
            lblBreadcrumb2.ForeColor = Color.Blue
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb2.Font, FontStyle.Underline)
            lblBreadcrumb2.Font = newFont
        End If
    End Sub

    Private Sub lblBreadcrumb2_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb2.MouseLeave
        If lblBreadcrumb2.Font.Underline Then
            lblBreadcrumb2.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb2.Font, FontStyle.Regular)
            lblBreadcrumb2.Font = newFont
        End If
    End Sub

    Private Sub lblBreadcrumb3_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb3.MouseEnter
        If m_Breadcrumb3HasLink Then
            lblBreadcrumb3.ForeColor = Color.Blue
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb3.Font, FontStyle.Underline)
            lblBreadcrumb3.Font = newFont
        End If
    End Sub

    Private Sub lblBreadcrumb3_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblBreadcrumb3.MouseLeave
        If lblBreadcrumb3.Font.Underline Then
            lblBreadcrumb3.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb3.Font, FontStyle.Regular)
            lblBreadcrumb3.Font = newFont
        End If
    End Sub

    ''' <summary>
    ''' Fills the three crumbs for the selected panel, resets hover styling and font size, then
    ''' shrinks all three fonts one point at a time until the last visible crumb ends left of the
    ''' logo. Sizes tried are 15.25, 14.25 and so on down to 8.25; if the crumbs still overlap at
    ''' 8.25 the function returns False with that size kept.
    ''' </summary>
    Private Function UpdateBreadcrumbs() As Boolean

        ' Summary: Returns true if breadcrumbs can be adjusted to fit without overlapping logo.

        Dim success As Boolean = True
        Dim rightMostBreadcrumbRight As Integer

        ' Cleared first so only the cases below can mark a crumb as a link.
        m_Breadcrumb1HasLink = False
        m_Breadcrumb2HasLink = False
        m_Breadcrumb3HasLink = False

        Select Case m_CurrentPanelSelection

            Case ctlDPPanel.PanelTypeEnum.CreateExperiment
                ' Name lookups query the database each time the breadcrumbs are rebuilt, including
                ' on every window resize.
                lblBreadcrumb1.Text = modDPDatabase.Database_ProjectNameForProjectID(m_CurrentProjectID, Nothing) & ":"
                lblBreadcrumb1.Visible = True
                m_Breadcrumb1HasLink = True
                lblBreadcrumb2.Text = "Create Experiment"
                lblBreadcrumb2.Visible = True
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.CreateProject
                lblBreadcrumb1.Text = "Create Project"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ErrorLog
                lblBreadcrumb1.Text = "Error Log"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ExperimentDashboard
                lblBreadcrumb1.Text = modDPDatabase.Database_ProjectNameForProjectID(m_CurrentProjectID, Nothing) & ":"
                lblBreadcrumb1.Visible = True
                m_Breadcrumb1HasLink = True
                lblBreadcrumb2.Text = modDPDatabase.Database_ExperimentNameForExperimentID(m_CurrentExperimentID, Nothing)
                lblBreadcrumb2.Visible = True
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ImportData
                lblBreadcrumb1.Text = "Import Data"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.MainDashboard

                ' Agent-only installations label the home panel differently.
                If Engine_IsAgentOnly() Then
                    lblBreadcrumb1.Text = "Agent Dashboard"
                Else
                    lblBreadcrumb1.Text = "Main Dashboard"
                End If
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False


            Case ctlDPPanel.PanelTypeEnum.ManageDataAllocations
                lblBreadcrumb1.Text = "Manage Data Allocations"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ManageSettings
                lblBreadcrumb1.Text = "View Computer Settings"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ManageExternalData
                lblBreadcrumb1.Text = "Manage External Data"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ManageProcessingLists
                lblBreadcrumb1.Text = "Manage Processing Lists"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ProjectDashboard
                lblBreadcrumb1.Text = modDPDatabase.Database_ProjectNameForProjectID(m_CurrentProjectID, Nothing)
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.RunProduction
                lblBreadcrumb1.Text = "Run Production Data:"
                lblBreadcrumb1.Visible = True
                lblBreadcrumb2.Text = modDPDatabase.Database_ProductionDefinitionNameForID(m_CurrentProductionDefinitionID, Nothing)
                lblBreadcrumb2.Visible = True
                lblBreadcrumb3.Visible = False

            Case ctlDPPanel.PanelTypeEnum.ViewColumns
                lblBreadcrumb1.Text = "View Columns:"
                lblBreadcrumb1.Visible = True
                ' Without a project context all three crumbs are hidden; with a project but no
                ' experiment only two are shown, and a trailing colon is added to the project name
                ' only when an experiment crumb follows.
                If CurrentProjectID > 0 Then
                    lblBreadcrumb2.Text = modDPDatabase.Database_ProjectNameForProjectID(m_CurrentProjectID, Nothing)
                    lblBreadcrumb2.Visible = True
                    m_Breadcrumb2HasLink = True
                    If CurrentExperimentID > 0 Then
                        lblBreadcrumb2.Text &= ":"
                        lblBreadcrumb3.Text = modDPDatabase.Database_ExperimentNameForExperimentID(m_CurrentExperimentID, Nothing)
                        lblBreadcrumb3.Visible = True
                        m_Breadcrumb3HasLink = True
                    Else
                        lblBreadcrumb3.Visible = False
                    End If
                Else
                    lblBreadcrumb1.Visible = False
                    lblBreadcrumb2.Visible = False
                    lblBreadcrumb3.Visible = False
                End If

            Case ctlDPPanel.PanelTypeEnum.ViewOutputs
                lblBreadcrumb1.Text = "View Data:"
                lblBreadcrumb1.Visible = True
                If CurrentProjectID > 0 Then
                    lblBreadcrumb2.Text = modDPDatabase.Database_ProjectNameForProjectID(m_CurrentProjectID, Nothing)
                    lblBreadcrumb2.Visible = True
                    m_Breadcrumb2HasLink = True
                    If CurrentExperimentID > 0 Then
                        lblBreadcrumb2.Text &= ":"
                        lblBreadcrumb3.Text = modDPDatabase.Database_ExperimentNameForExperimentID(m_CurrentExperimentID, Nothing)
                        lblBreadcrumb3.Visible = True
                        m_Breadcrumb3HasLink = True
                    Else
                        lblBreadcrumb3.Visible = False
                    End If
                Else
                    lblBreadcrumb1.Visible = False
                    lblBreadcrumb2.Visible = False
                    lblBreadcrumb3.Visible = False
                End If

            Case Else
                lblBreadcrumb1.Visible = False
                lblBreadcrumb2.Visible = False
                lblBreadcrumb3.Visible = False

        End Select

        ' Clears any hover styling carried over from the previous content, since the text under
        ' the pointer has just changed.
        If lblBreadcrumb1.Font.Underline Then
            lblBreadcrumb1.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb1.Font, FontStyle.Regular)
            lblBreadcrumb1.Font = newFont
        End If

        If lblBreadcrumb2.Font.Underline Then
            lblBreadcrumb2.ForeColor = Color.FromKnownColor(KnownColor.ControlText)
            Dim newFont As Font = New Drawing.Font(lblBreadcrumb2.Font, FontStyle.Regular)
            lblBreadcrumb2.Font = newFont
        End If

        ' BUGFIX 505 - Reformat labels to see if that fixes the pixel glitch
        If lblBreadcrumb1.Font.SizeInPoints < 15 Then
            lblBreadcrumb1.Font = New Font(lblBreadcrumb1.Font.FontFamily, 15.25!, lblBreadcrumb1.Font.Style)
            lblBreadcrumb2.Font = New Font(lblBreadcrumb2.Font.FontFamily, 15.25!, lblBreadcrumb2.Font.Style)
            lblBreadcrumb3.Font = New Font(lblBreadcrumb3.Font.FontFamily, 15.25!, lblBreadcrumb3.Font.Style)
        End If
        ' Repaints with the new fonts before the positions are measured below.
        lblBreadcrumb1.Refresh()
        lblBreadcrumb2.Refresh()
        lblBreadcrumb3.Refresh()

        ' BUGFIX 468 - Scale fonts as necessary

        Do

            ' PointToScreen applied to a label's Size treats its width and height as a client
            ' point, giving the screen X of the label's right edge; IIf evaluates every argument,
            ' so all three conversions run on each pass.
            rightMostBreadcrumbRight = CInt(IIf(lblBreadcrumb3.Visible, lblBreadcrumb3.PointToScreen(lblBreadcrumb3.Size).X,
                                           IIf(lblBreadcrumb2.Visible, lblBreadcrumb2.PointToScreen(lblBreadcrumb2.Size).X,
                                           lblBreadcrumb1.PointToScreen(lblBreadcrumb1.Size).X)))

            If rightMostBreadcrumbRight <= pbxLogo.PointToScreen(New Point(0, 0)).X Then
                Exit Do
            End If

            ' 8.25 points is the floor; reaching it while still overlapping ends the loop and
            ' reports failure.
            If lblBreadcrumb1.Font.SizeInPoints <= 8.25! Then
                success = False
                Exit Do
            End If

            Dim newFontSize As Single
            ' All three crumbs shrink together so they always share one size.
            newFontSize = lblBreadcrumb1.Font.SizeInPoints - 1
            lblBreadcrumb1.Font = New Font(lblBreadcrumb1.Font.FontFamily, newFontSize, lblBreadcrumb1.Font.Style)
            lblBreadcrumb2.Font = New Font(lblBreadcrumb2.Font.FontFamily, newFontSize, lblBreadcrumb2.Font.Style)
            lblBreadcrumb3.Font = New Font(lblBreadcrumb3.Font.FontFamily, newFontSize, lblBreadcrumb3.Font.Style)

            lblBreadcrumb1.Refresh()
            lblBreadcrumb2.Refresh()
            lblBreadcrumb3.Refresh()

        Loop

        Return success


    End Function

#Region " Menu "

    ''' <summary>
    ''' Slides the menu in from the form's right edge to 534 pixels plus any width beyond the
    ''' minimum, so on a 1000-pixel-wide form it stops at Left 734. Exceptions are swallowed so a
    ''' failed animation does not interrupt the click.
    ''' </summary>
    Private Sub DisplayMenu()

        ' Display appropriate length information
        Try

            If Not pnlMainMenu.Visible Then
                FlyMenuPanel(Me.Width, pnlMainMenu.Top, 534 + (Me.Width - MINIMUM_WIDTH), pnlMainMenu.Top, True)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Clears any pending auto-close, slides the menu back to the right edge and parks the menu
    ''' button one and a half button widths from the right; with width 1000 and a 40-pixel button,
    ''' Left becomes 940.
    ''' </summary>
    Private Sub HideMenu()

        m_MenuClosePending = False
        Try

            If pnlMainMenu.Visible Then
                FlyMenuPanel(534 + (Me.Width - MINIMUM_WIDTH), pnlMainMenu.Top, Me.Width, pnlMainMenu.Top, False)
                btnMenu.Left = CInt(Me.Width - btnMenu.Width - btnMenu.Width / 2)

            End If

        Catch ex As Exception
            General_GenerateExceptionMessage(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Animates the menu from one position to another, tuning step and sleep from the previous run
    ''' of the same direction: under 50 ms the step drops by 1 down to 1 and then sleep grows by 1
    ''' ms; over 250 ms sleep drops first and then the step grows by 10. A 30 ms fly-in with step 10
    ''' makes the next fly-in use step 9.
    ''' </summary>
    Protected Function FlyMenuPanel(ByVal fromLeft As Integer, ByVal fromTop As Integer, ByVal toLeft As Integer, ByVal toTop As Integer, ByVal makeVisible As Boolean) As Boolean

        Dim success As Boolean = True
        Dim milliSpan As Integer
        Dim sleepTime As Integer
        Dim tickTime As Integer
        Dim stepSize As Integer

        Try

            pnlMainMenu.Top = fromTop
            pnlMainMenu.Left = fromLeft

            If makeVisible Then
                ' Adjust display to get best coordinates
                If m_MainMenu_FlyIn_LastMilliSpan < FLYIN_MIN_THRESHOLD Then
                    If m_MainMenu_FlyIn_StepSize > 1 Then
                        m_MainMenu_FlyIn_StepSize -= 1
                    Else
                        m_MainMenu_FlyIn_SleepTime += 1
                    End If
                ElseIf m_MainMenu_FlyIn_LastMilliSpan > FLYIN_MAX_THRESHOLD Then
                    If m_MainMenu_FlyIn_SleepTime > 0 Then
                        m_MainMenu_FlyIn_SleepTime -= 1
                    Else
                        m_MainMenu_FlyIn_StepSize += 10
                    End If
                End If
                stepSize = m_MainMenu_FlyIn_StepSize
                sleepTime = m_MainMenu_FlyIn_SleepTime
            Else
                ' Adjust display to get best coordinates
                If m_MainMenu_FlyOut_LastMilliSpan < FLYIN_MIN_THRESHOLD Then
                    If m_MainMenu_FlyOut_StepSize > 1 Then
                        m_MainMenu_FlyOut_StepSize -= 1
                    Else
                        m_MainMenu_FlyOut_SleepTime += 1
                    End If
                ElseIf m_MainMenu_FlyOut_LastMilliSpan > FLYIN_MAX_THRESHOLD Then
                    If m_MainMenu_FlyOut_SleepTime > 0 Then
                        m_MainMenu_FlyOut_SleepTime -= 1
                    Else
                        m_MainMenu_FlyOut_StepSize += 10
                    End If
                End If
                stepSize = m_MainMenu_FlyOut_StepSize
                sleepTime = m_MainMenu_FlyOut_SleepTime
            End If

            tickTime = Environment.TickCount

            ' Shown before the loop so the fly-in movement is visible; a fly-out hides the panel
            ' only after reaching its target.
            If makeVisible Then
                pnlMainMenu.Visible = True
            End If

            ' Each frame moves each axis one step toward its target and snaps once within a step.
            ' Past 250 ms the panel jumps to its target and sleeping stops, bounding the loop even
            ' on a slow machine.
            While Not (pnlMainMenu.Top = toTop AndAlso pnlMainMenu.Left = toLeft)
                If (Environment.TickCount - tickTime) > FLYIN_MAX_THRESHOLD Then
                    ' Stuck in a loop
                    pnlMainMenu.Top = toTop
                    pnlMainMenu.Left = toLeft

                    sleepTime = 0
                Else
                    ' Adjust Top
                    If Math.Abs(toTop - pnlMainMenu.Top) >= stepSize Then
                        pnlMainMenu.Top += Math.Sign(toTop - pnlMainMenu.Top) * stepSize
                    Else
                        pnlMainMenu.Top = toTop
                    End If

                    ' Adjust Left
                    If Math.Abs(toLeft - pnlMainMenu.Left) >= stepSize Then
                        pnlMainMenu.Left += Math.Sign(toLeft - pnlMainMenu.Left) * stepSize
                    Else
                        pnlMainMenu.Left = toLeft
                    End If

                End If

                pnlMainMenu.Refresh()

                ' The menu button tracks the panel's left edge each frame, overlapping it by 4
                ' pixels.
                btnMenu.Left = pnlMainMenu.Left - btnMenu.Width + 4 'Magic number based on what looks best on screen

                If sleepTime > 0 Then
                    System_Sleep(sleepTime)
                End If
            End While

            ' The run's duration is saved per direction and drives the tuning of the next run.
            milliSpan = Environment.TickCount - tickTime

            If makeVisible Then
                pnlMainMenu.Top = toTop
                pnlMainMenu.Left = toLeft
                m_MainMenu_FlyIn_LastMilliSpan = milliSpan
            Else
                pnlMainMenu.Visible = False
                m_MainMenu_FlyOut_LastMilliSpan = milliSpan
            End If

        Catch ex As Exception
            success = False
        End Try

        FlyMenuPanel = success

    End Function

    ''' <summary>
    ''' Toggles the menu. Clearing the selection prevents a stale highlighted row, and reading the
    ''' left button state consumes this click so the timer's first poll does not take it as a click
    ''' that should close the menu.
    ''' </summary>
    Private Sub btnMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMenu.Click

        Try
            If Not pnlMainMenu.Visible Then
                DisplayMenu()

                lstMainMenu.SelectedIndex = -1
                GetAsyncKeyState(Keys.LButton)
            Else
                HideMenu()
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnCloseMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        HideMenu()

    End Sub

    ''' <summary>
    ''' Maps the click to a menu entry rather than a list row, so hidden entries do not shift the
    ''' actions. Separator rows and clicks below the last row match no case and leave the menu open.
    ''' Product licenses hides the menu itself before showing the licensing dialog, so closeMenu
    ''' stays False there.
    ''' </summary>
    Private Sub lstMainMenu_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMainMenu.MouseClick
        Dim closeMenu As Boolean = False
        Dim errorMessage As String

        ' Consumes the click's pressed indication so tmrMain_Tick does not also treat it as a
        ' click to close the menu.
        GetAsyncKeyState(Keys.LButton)

        Select Case MainMenuEnumFromPoint(e.X, e.Y)
            Case MainMenuEnum.CloseMenu
                closeMenu = True
            Case MainMenuEnum.ContactSupport
                FileSystem_DisplayURLInBrowser("http://www.vendor.example/support/", True)
                closeMenu = True
            Case MainMenuEnum.ManageExternalData
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageExternalData)
                closeMenu = True
            Case MainMenuEnum.ManageProductLicenses
                HideMenu()
                General_Status_Sleep(0.1, "", False, False, Nothing)
                Engine_DisplayLicensingDialog()
            Case MainMenuEnum.ManageComputerSettings
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageSettings)
                closeMenu = True
            Case MainMenuEnum.RestoreInfoBoxes
                RestoreInfoBoxes()
                closeMenu = True
            Case MainMenuEnum.ManageProcessingGroups
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageProcessingLists)
                closeMenu = True
            Case MainMenuEnum.ManageDataAllocations
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageDataAllocations)
                closeMenu = True
            Case MainMenuEnum.PurchaseSoftware
                FileSystem_DisplayURLInBrowser("http://www.vendor.example/order/", True)
                closeMenu = True
            Case MainMenuEnum.ViewErrorLog
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ErrorLog)
                closeMenu = True
            Case MainMenuEnum.ViewHelp
                FileSystem_DisplayURLInBrowser("http://vendor.example/infinity/help/", True)
                closeMenu = True
        End Select

        If closeMenu Then
            HideMenu()
        End If

    End Sub

    ''' <summary>
    ''' Highlights the row under the pointer only if it is a real entry; separator rows and space
    ''' below the rows clear the selection. The AndAlso keeps the string lookup from running when no
    ''' row is under the pointer.
    ''' </summary>
    Private Sub lstMainMenu_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMainMenu.MouseMove

        Try
            Dim intI As Integer = lstMainMenu.IndexFromPoint(New Point(e.X, e.Y))
            Dim menuItem As MainMenuEnum = MainMenuEnumFromPoint(e.X, e.Y)

            If intI >= 0 AndAlso MainMenuEnumString(CInt(menuItem)) <> "" Then
                lstMainMenu.SelectedIndex = intI
            Else
                lstMainMenu.SelectedIndex = -1
            End If


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Fills the list with the entries passing their display rule, in enum order; separators are
    ''' added as blank rows so they keep their position.
    ''' </summary>
    Private Function InitializeMainMenu(ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True
        Dim overrideDisplay As Boolean
        Dim enumIndex As Integer

        Try

            lstMainMenu.Items.Clear()

            enumIndex = 0

            While enumIndex <= MainMenuEnum.TotalElements - 1
                overrideDisplay = True

                Select Case MainMenuDisplay(enumIndex)
                    Case MainMenuDisplayTypeEnum.EvalOnly
                        overrideDisplay = Engine_IsInEvaluationMode()
                    Case MainMenuDisplayTypeEnum.LicensedOnly
                        overrideDisplay = Engine_IsActivated()
                End Select

                If overrideDisplay Then
                    lstMainMenu.Items.Add(MainMenuEnumString(enumIndex))
                End If

                enumIndex += 1
            End While

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "heavyCPU", "")
        End Try

        InitializeMainMenu = success

    End Function

    ''' <summary>
    ''' Maps a point to a menu entry by walking the enum with the same display rules as
    ''' InitializeMainMenu and counting only listed entries until the counted row equals the row
    ''' under the point. Example: when not activated, entry 3 is hidden, so row 3 maps to
    ''' RestoreInfoBoxes. Returns -1 when no row is under the point.
    ''' </summary>
    Private Function MainMenuEnumFromPoint(ByVal x As Integer, ByVal y As Integer) As MainMenuEnum

        Dim haveEvaluation As Boolean = Engine_IsInEvaluationMode()
        Dim selectedIndex As Integer = -1
        Dim enumResult As MainMenuEnum = CType(-1, MainMenuEnum)
        Dim enumIndex As Integer
        Dim displayString As Boolean
        Dim menuIndex As Integer

        selectedIndex = lstMainMenu.IndexFromPoint(New Point(x, y))

        menuIndex = -1

        For enumIndex = 0 To MainMenuEnum.TotalElements - 1
            displayString = True

            Select Case MainMenuDisplay(enumIndex)
                Case MainMenuDisplayTypeEnum.EvalOnly
                    displayString = haveEvaluation
                Case MainMenuDisplayTypeEnum.LicensedOnly
                    displayString = Engine_IsActivated()
            End Select

            If displayString Then
                menuIndex += 1
                If menuIndex = selectedIndex Then
                    enumResult = CType(enumIndex, MainMenuEnum)
                    Exit For
                End If
            End If
        Next

        Return enumResult

    End Function

#End Region

#Region " Resize "

    ''' <summary>
    ''' An ordinary minimize keeps the taskbar button and hides the tray icon. Otherwise, once the
    ''' window handle exists, the normal size is saved on every resize and the breadcrumbs are
    ''' refitted to the new width.
    ''' </summary>
    Private Sub frmDPMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        If WindowState = FormWindowState.Minimized Then

            ShowInTaskbar = True
            icnNotifyIcon.Visible = False

        ElseIf Me.IsHandleCreated Then

            If Me.WindowState = FormWindowState.Normal Then
                SetComputerSetting("Last Window Width", Me.Width)
                SetComputerSetting("Last Window Height", Me.Height)
            End If

            UpdateBreadcrumbs()

        End If

    End Sub

#End Region

#Region " System Tray "

    ''' <summary>
    ''' Restores the window from the tray and swaps the tray icon back for the taskbar button.
    ''' </summary>
    Private Sub icnNotifyIcon_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles icnNotifyIcon.MouseDoubleClick

        Me.WindowState = FormWindowState.Normal

        ShowInTaskbar = True
        icnNotifyIcon.Visible = False

    End Sub

    ''' <summary>
    ''' Dispatches on caption text. Exit sets m_CloseConfirmed before Close, so FormClosing skips
    ''' the close-choice dialog and FormClosed shuts the engine down.
    ''' </summary>
    Private Sub mnuSystemTray_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnuSystemTray.ItemClicked

        Select Case e.ClickedItem.Text

            Case SYSTRAY_VIEWINTERFACE

                WindowState = FormWindowState.Normal

                ShowInTaskbar = True
                icnNotifyIcon.Visible = False

            Case SYSTRAY_PAUSEUNTILIDLE

                Engine_Pause(True)

            Case SYSTRAY_EXIT

                m_CloseConfirmed = True
                Me.Close()

        End Select

    End Sub

    ''' <summary>
    ''' The tray menu is rebuilt from scratch each time it opens, so items never accumulate across
    ''' openings.
    ''' </summary>
    Private Sub mnuSystemTray_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuSystemTray.Opening
        Dim errorMessage As String

        errorMessage = ""

        mnuSystemTray.Items.Clear()

        mnuSystemTray.Items.Add(SYSTRAY_VIEWINTERFACE)
        mnuSystemTray.Items.Add(SYSTRAY_PAUSEUNTILIDLE)

        mnuSystemTray.Items.Add(SYSTRAY_EXIT)

    End Sub

    ''' <summary>
    ''' The order matters: setting WindowState raises Resize, which shows the taskbar button and
    ''' hides the tray icon, and the two lines after it override that for tray mode.
    ''' </summary>
    Public Sub MinimizeToSystemTray()
        Me.WindowState = FormWindowState.Minimized

        ShowInTaskbar = False
        icnNotifyIcon.Visible = True
        icnNotifyIcon.Text = "NeuroSolutions Infinity"
    End Sub

#End Region

    ''' <summary>
    ''' Copies the engine's status text to the label, at most once per second since the last
    ''' refresh, hiding the label when the text is empty. Called off the main thread it changes
    ''' nothing and returns False. Example: a change 0.4 s after the last refresh is left for a
    ''' later tick past the one-second mark.
    ''' </summary>
    Private Function UpdateGeneralStatusText() As Boolean
        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Try
            If IsMainThread(0) Then

                If lblGeneralStatus.Text = Status_GeneralStatusText() Then
                    'Nothing changed, do nothing
                ElseIf (Date.UtcNow.Subtract(m_LastGeneralStatusRefreshUTCTime).TotalSeconds > 1) Then
                    If Status_GeneralStatusText() = "" Then
                        lblGeneralStatus.Visible = False
                    Else
                        lblGeneralStatus.Visible = True
                    End If
                    lblGeneralStatus.Text = Status_GeneralStatusText()
                    Me.Refresh()
                    m_LastGeneralStatusRefreshUTCTime = Date.UtcNow()
                End If
            Else
                success = False
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

        End Try

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        UpdateGeneralStatusText = success
    End Function

#Region " Object Sets and Gets "

    Public Property CurrentDataAllocationID() As Integer
        Get
            Return m_CurrentDataAllocationID
        End Get
        Set(ByVal value As Integer)
            m_CurrentDataAllocationID = value
        End Set
    End Property

    ''' <summary>
    ''' A positive experiment ID pulls the current project to the experiment's project and clears
    ''' the current model if it belongs to another experiment; 0 changes nothing else. The project
    ''' setter called here finds the experiment consistent and does not reset it.
    ''' </summary>
    Public Property CurrentExperimentID() As Integer
        Get
            Return m_CurrentExperimentID
        End Get

        Set(ByVal value As Integer)
            Dim updatedProjectID As Integer
            Dim updatedModelExperimentID As Integer

            m_CurrentExperimentID = value

            If m_CurrentExperimentID > 0 Then
                updatedProjectID = modDPDatabase.Database_ProjectIDForExperiment(m_CurrentExperimentID, Nothing)
                If m_CurrentProjectID <> updatedProjectID Then
                    CurrentProjectID = updatedProjectID
                End If

                If m_CurrentModelID > 0 Then
                    updatedModelExperimentID = modDPDatabase.Database_ExperimentIDForModel(m_CurrentModelID, Nothing)

                    If updatedModelExperimentID > 0 AndAlso updatedModelExperimentID <> m_CurrentExperimentID Then
                        CurrentModelID = 0
                    End If
                End If

            End If

        End Set
    End Property

    Public Property CurrentExternalDataSourceID() As Integer
        Get
            Return m_CurrentExternalDataSourceID
        End Get
        Set(ByVal value As Integer)
            m_CurrentExternalDataSourceID = value
        End Set
    End Property

    Public Property CurrentInputExperimentColumnID() As Integer
        Get
            Return m_CurrentInputExperimentColumnID
        End Get
        Set(ByVal value As Integer)
            m_CurrentInputExperimentColumnID = value
        End Set
    End Property

    Public Property CurrentModelID() As Integer
        Get
            Return m_CurrentModelID
        End Get
        Set(ByVal value As Integer)
            m_CurrentModelID = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the list ID also requests verification of that list through
    ''' InitializeServer_VerifyProcessing_RequestListIDVerification.
    ''' </summary>
    Public Property CurrentProcessingListID() As Integer
        Get
            Return m_CurrentProcessingListID
        End Get
        Set(ByVal value As Integer)
            m_CurrentProcessingListID = value
            InitializeServer_VerifyProcessing_RequestListIDVerification(value)
        End Set
    End Property

    Public Property CurrentProductionDefinitionID() As Integer
        Get
            Return m_CurrentProductionDefinitionID
        End Get
        Set(ByVal value As Integer)
            m_CurrentProductionDefinitionID = value
        End Set
    End Property

    ''' <summary>
    ''' A positive project ID clears the current experiment and model when the database says they
    ''' belong to another project; 0 leaves them unchanged. Clearing the experiment sets it to 0,
    ''' which stops any further cross-checking.
    ''' </summary>
    Public Property CurrentProjectID() As Integer
        Get
            Return m_CurrentProjectID
        End Get
        Set(ByVal value As Integer)
            Dim updatedProjectID As Integer

            m_CurrentProjectID = value

            If m_CurrentProjectID > 0 Then
                If m_CurrentExperimentID > 0 Then
                    updatedProjectID = modDPDatabase.Database_ProjectIDForExperiment(m_CurrentExperimentID, Nothing)

                    If m_CurrentProjectID <> updatedProjectID Then
                        CurrentExperimentID = 0
                    End If
                End If

                If m_CurrentModelID > 0 Then
                    updatedProjectID = modDPDatabase.Database_ProjectIDForModel(m_CurrentModelID, Nothing)

                    If m_CurrentProjectID <> updatedProjectID Then
                        CurrentModelID = 0
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region " Info Box "

    ''' <summary>
    ''' Animates the info box like FlyMenuPanel, with one shared tuning state for both directions
    ''' and a step that grows by 1 rather than 10 when runs are slow. The loop also gives up after
    ''' 250 ms and jumps to the target.
    ''' </summary>
    Protected Function FlyInfoBox(ByVal fromLeft As Integer, ByVal fromTop As Integer, ByVal toLeft As Integer, ByVal toTop As Integer, ByVal makeVisible As Boolean) As Boolean

        Dim success As Boolean = True
        Dim sleepTime As Integer
        Dim tickTime As Integer

        pnlInfo.Top = fromTop
        pnlInfo.Left = fromLeft

        ' Adjust display to get best coordinates
        If m_InfoBox_FlyIn_LastMilliSpan < FLYIN_MIN_THRESHOLD Then
            If m_InfoBox_FlyIn_StepSize > 1 Then
                m_InfoBox_FlyIn_StepSize -= 1
            Else
                m_InfoBox_FlyIn_SleepTime += 1
            End If
        ElseIf m_InfoBox_FlyIn_LastMilliSpan > FLYIN_MAX_THRESHOLD Then
            If m_InfoBox_FlyIn_SleepTime > 0 Then
                m_InfoBox_FlyIn_SleepTime -= 1
            Else
                m_InfoBox_FlyIn_StepSize += 1
            End If
        End If

        tickTime = Environment.TickCount
        sleepTime = m_InfoBox_FlyIn_SleepTime

        If makeVisible Then
            pnlInfo.Visible = True
        End If

        While Not (pnlInfo.Top = toTop AndAlso pnlInfo.Left = toLeft)
            If (Environment.TickCount - tickTime) > FLYIN_MAX_THRESHOLD Then
                pnlInfo.Top = toTop
                pnlInfo.Left = toLeft

                sleepTime = 0
            Else
                ' Adjust Top
                If Math.Abs(toTop - pnlInfo.Top) >= m_InfoBox_FlyIn_StepSize Then
                    pnlInfo.Top += Math.Sign(toTop - pnlInfo.Top) * m_InfoBox_FlyIn_StepSize
                Else
                    pnlInfo.Top = toTop
                End If

                If Math.Abs(toLeft - pnlInfo.Left) >= m_InfoBox_FlyIn_StepSize Then
                    pnlInfo.Left += Math.Sign(toLeft - pnlInfo.Left) * m_InfoBox_FlyIn_StepSize
                Else
                    pnlInfo.Left = toLeft
                End If

            End If

            pnlInfo.Refresh()

            If sleepTime > 0 Then
                System_Sleep(sleepTime)
            End If
        End While

        ' A fly-out hides the box only after it has moved off the top edge.
        If Not makeVisible Then
            pnlInfo.Visible = False
        End If

        m_InfoBox_FlyIn_LastMilliSpan = Environment.TickCount - tickTime

        FlyInfoBox = success

    End Function

    ''' <summary>
    ''' Shows an info box at a location unless its dismissal is persisted. When
    ''' alternateSettingsInfoBoxIndex is given, the dismissal key and the remembered index come from
    ''' it while the text still comes from requestedInfoBoxIndex. A box shown at another location
    ''' first flies up off screen; the new one then drops from above the form to Top 1.
    ''' </summary>
    Public Function SetInfoBox(ByVal requestedInfoBoxIndex As InfoBoxIndexEnum,
                               Optional ByVal requestedInfoBoxLocation As InfoBoxLocationEnum = InfoBoxLocationEnum.TopCenter,
                               Optional ByVal alternateSettingsInfoBoxIndex As InfoBoxIndexEnum = InfoBoxIndexEnum.None,
                               Optional ByVal overrideText As String = "") As Boolean
        ' Sets the current information displayed in the interface

        Dim success As Boolean = True
        Dim infoBoxIndex As InfoBoxIndexEnum

        Try
            ' NotDisplayed requests are not remembered, so RestoreInfoBoxes can reshow the box at
            ' its last real location.
            If requestedInfoBoxLocation <> InfoBoxLocationEnum.NotDisplayed Then
                m_CurrentRequestedInfoBoxLocation = requestedInfoBoxLocation
            End If


            infoBoxIndex = requestedInfoBoxIndex
            If alternateSettingsInfoBoxIndex <> InfoBoxIndexEnum.None Then
                infoBoxIndex = alternateSettingsInfoBoxIndex
            End If

            ' A persisted dismissal overrides the request; for example, "Info Box State #7" stored
            ' as Dismissed keeps that box hidden.
            If GetComputerSetting("Info Box State #" & CInt(infoBoxIndex), 0) = CInt(InfoBoxStateEnum.Dismissed) Then 'Dismissed Enum
                requestedInfoBoxLocation = InfoBoxLocationEnum.NotDisplayed
            End If

            ' Only a box already shown somewhere other than the requested location is flown out; a
            ' box re-requested at its same location skips this and drops in again from above.
            If m_CurrentInfoBoxLocation <> requestedInfoBoxLocation _
                AndAlso m_CurrentInfoBoxLocation <> InfoBoxLocationEnum.NotDisplayed Then

                Select Case m_CurrentInfoBoxLocation
                    Case InfoBoxLocationEnum.TopCenter, InfoBoxLocationEnum.TopRight
                        Me.FlyInfoBox(pnlInfo.Left, pnlInfo.Top, pnlInfo.Left, -pnlInfo.Height, False)
                End Select

                pnlInfo.Visible = False
                m_CurrentInfoBoxLocation = InfoBoxLocationEnum.NotDisplayed
            End If

            If overrideText <> "" Then
                lblInfo.Text = overrideText
            Else
                lblInfo.Text = InfoBoxIndexEnumString(CInt(requestedInfoBoxIndex))

            End If

            Do While lblInfo.Text.Contains("<BR>")
                lblInfo.Text = lblInfo.Text.Replace("<BR>", vbNewLine)
            Loop

            ' Adjusts the label's font to its new text before the box is shown.
            Interface_AdjustLabelFont(lblInfo, 0)

            m_CurrentInfoBoxIndex = infoBoxIndex

            Select Case requestedInfoBoxLocation

                Case InfoBoxLocationEnum.TopCenter
                    ' X is 227 plus the width beyond the minimum, so on a 1000-pixel-wide form the
                    ' box lands at Left 427; TopRight uses 445 in the same way.
                    FlyInfoBox(227 + (Me.Width - MINIMUM_WIDTH), 0 - pnlInfo.Height, 227 + (Me.Width - MINIMUM_WIDTH), 1, True)

                Case InfoBoxLocationEnum.TopRight
                    FlyInfoBox(445 + (Me.Width - MINIMUM_WIDTH), 0 - pnlInfo.Height, 445 + (Me.Width - MINIMUM_WIDTH), 1, True)

                Case InfoBoxLocationEnum.NotDisplayed
                    'Nothing to do here

            End Select

            m_CurrentInfoBoxLocation = requestedInfoBoxLocation

        Catch ex As Exception
            success = False

        End Try

        Return success

    End Function

    ''' <summary>
    ''' Marks every info box Ready, reshows the current box at its last requested location, and
    ''' clears the dismissal flags of all main dashboard reminder messages. It always returns True.
    ''' </summary>
    Public Function RestoreInfoBoxes() As Boolean
        Dim success As Boolean = True
        Dim infoBoxIndex As InfoBoxIndexEnum
        Dim reminderIndex As ctlDPPanel_MainDashboard.UpsellMessageEnum

        For infoBoxIndex = InfoBoxIndexEnum.CreateExperiment To InfoBoxIndexEnum.NumberOfInfoBoxIndexes - 1
            SetComputerSetting("Info Box State #" & CInt(infoBoxIndex), CInt(InfoBoxStateEnum.Ready)) 'Ready state enum value
        Next

        If m_CurrentInfoBoxIndex <> InfoBoxIndexEnum.None AndAlso m_CurrentRequestedInfoBoxLocation <> InfoBoxLocationEnum.NotDisplayed Then
            SetInfoBox(m_CurrentInfoBoxIndex, m_CurrentRequestedInfoBoxLocation)
        End If

        For reminderIndex = ctlDPPanel_MainDashboard.UpsellMessageEnum.None To ctlDPPanel_MainDashboard.UpsellMessageEnum.NumberOfMessages - 1
            SetComputerSetting("Reminder Dismissed #" & CInt(reminderIndex).ToString(), False)
        Next

        Return success
    End Function

    ''' <summary>
    ''' Persists the dismissal under the current index, then hides the box through SetInfoBox, which
    ''' now also finds that index dismissed.
    ''' </summary>
    Private Sub btnCloseInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCloseInfo.Click

        SetComputerSetting("Info Box State #" & CInt(m_CurrentInfoBoxIndex), CInt(InfoBoxStateEnum.Dismissed))
        SetInfoBox(m_CurrentInfoBoxIndex, InfoBoxLocationEnum.NotDisplayed)

    End Sub

#End Region

    ''' <summary>
    ''' pnlFrame's Enabled state is the marker for the whole interface being disabled.
    ''' </summary>
    Public Function IsDisabled() As Boolean
        IsDisabled = Not pnlFrame.Enabled
    End Function

    ''' <summary>
    ''' Disables the breadcrumb, panel frame, info box and menu areas and shows a wait cursor;
    ''' EnableInterface reverses exactly these.
    ''' </summary>
    Public Sub DisableInterface()

        pnlBreadcrumb1.Enabled = False
        pnlFrame.Enabled = False
        pnlInfo.Enabled = False
        pnlMainMenu.Enabled = False

        Me.Cursor = Cursors.WaitCursor

    End Sub

    Public Sub EnableInterface()

        pnlBreadcrumb1.Enabled = True
        pnlFrame.Enabled = True
        pnlInfo.Enabled = True
        pnlMainMenu.Enabled = True

        Me.Cursor = Cursors.Default

    End Sub

#Region "Exception Handling"

    ''' <summary>
    ''' Builds a log line with message, stack and target method; a missing exception yields a
    ''' placeholder text.
    ''' </summary>
    Private Function ExceptionMessage(ByVal ex As Exception) As String
        If ex IsNot Nothing Then
            Return "exception: " & ex.Message & ", Stack: " & ex.StackTrace & ", TargetSite: " & ex.TargetSite.ToString()
        Else
            Return "exception (no info available)"
        End If
    End Function
    ''' <summary>
    ''' Logs exceptions raised on the Windows Forms UI thread; if logging itself throws, the message
    ''' is shown in a message box instead.
    ''' </summary>
    Private Sub ThreadExceptionHandler(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
        Dim message As String = ExceptionMessage(e.Exception)
        Try
            General_GenerateMessage("StatusWindow: Thread " & message, clsDPMessage.MessageSeverity.Severity_Error, Nothing)
        Catch ex As Exception
            MsgBox(message, MsgBoxStyle.Exclamation, "Thread Exception")
        End Try
    End Sub

    ''' <summary>
    ''' Logs exceptions no other handler caught on any thread, with the same message box fallback
    ''' when logging fails.
    ''' </summary>
    Private Sub UnhandledExceptionHandler(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Dim message As String = ExceptionMessage(CType(e.ExceptionObject, Exception))
        Try
            General_GenerateMessage("StatusWindow: Unhandled " & message, clsDPMessage.MessageSeverity.Severity_Error, Nothing)
        Catch ex As Exception
            MsgBox(message, MsgBoxStyle.Exclamation, "Unhandled Exception")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Main heartbeat: after a confirmed close it disables the interface, stops itself and exits.
    ''' Otherwise it syncs the interface's enabled state with the engine state, auto-closes the menu
    ''' on a click, runs engine and current-panel timer work while the engine is not Offline, and
    ''' refreshes the status text when it differs.
    ''' </summary>
    Private Sub tmrMain_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMain.Tick
        Dim keyState As Short

        Try
            If m_CloseConfirmed Then
                DisableInterface()
                tmrMain.Enabled = False
                Application.Exit()
            Else
                ' Offline or ShutdownRequested disables the interface and stops this timer. Change
                ' Database starts it again, and the EnableInterface branch below then brings the
                ' interface back.
                If Engine_Status_LocalState() = clsDPComputer.ComputerStateEnum.ShutdownRequested OrElse _
                    Engine_Status_LocalState() = clsDPComputer.ComputerStateEnum.Offline Then
                    DisableInterface()
                    tmrMain.Enabled = False
                ElseIf IsDisabled() AndAlso Not Engine_IsMaintenanceDialogVisible() Then
                    EnableInterface()
                    tmrMain.Enabled = True
                End If

                If Engine_Status_LocalState() <> clsDPComputer.ComputerStateEnum.Offline Then 'If online 
                    ' Closing the menu takes two ticks: one tick notices a left-button state and
                    ' sets the pending flag, and the next tick hides the menu.
                    If pnlMainMenu.Visible Then
                        If m_MenuClosePending Then
                            HideMenu()
                        Else
                            'Close the menu if the user clicks
                            keyState = GetAsyncKeyState(Keys.LButton)
                            'Perform some bit level checks using binary and on the keyState
                            If keyState <> 0 AndAlso (Not (keyState And &H8000)) <> 0 Then
                                m_MenuClosePending = True
                            End If
                        End If
                    End If

                    ' Engine work runs before the current panel's timer handler on each tick.
                    Engine_DoProcessingOnTimer()

                    If m_Panel(m_CurrentPanelSelection) IsNot Nothing Then
                        m_Panel(m_CurrentPanelSelection).HandleTimer(Nothing)

                    End If

                End If

                ' UpdateGeneralStatusText applies its own one-second throttle, so a differing text
                ' may take several ticks to appear.
                If lblGeneralStatus.Text <> Status_GeneralStatusText() Then
                    UpdateGeneralStatusText()
                End If
            End If

        Catch ex As Exception
            General_GenerateExceptionMessage(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try

    End Sub
End Class
