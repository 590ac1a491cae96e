' Provides the settings panel with four areas: worker-thread counts and start-with-Windows, e-mail
' notification (SMTP) settings kept on this computer's record, database server options, and the
' GPU accelerator library and device choices. InitializeResources fills every area once while
' m_LoadingSettings is raised, so change handlers that check the flag do not write the values they
' are being loaded with back out. After that, HandleTimer refreshes the database and processor
' displays on each tick while the panel is visible. It also carries out work that event handlers
' only flag: m_PendingAcceleratorCheckRead defers reading the device check boxes, and
' m_PendingAcceleratorControlUpdate requests a rebuild of the accelerator tab. Every accelerator
' query loads a test network module through Engine_GetTestCSWDLL, reads the library type and
' device count from it, and releases it again.
Partial Class ctlDPPanel_ManageSettings
    Inherits ctlDPPanel

#Region "Shelling Constants"
    ''' <summary>
    ''' File name of the helper executable, resolved under UtilitiesPath by
    ''' btnAcceleratorLibrarySwitch_Click and run with either "CUDA" or "OpenCL" as its argument to
    ''' swap which GPU support library is installed.
    ''' </summary>
    Public Const PROGRAM_CHANGEGPULIBRARY As String = "CopyGPUDLL.exe"
    Public Const GPUAPI_SUPPORT_ACTIVE As String = "gpuapi.dll"
    Public Const GPUAPI_SUPPORT_CUDA As String = "gpuapi_CUDA.dll"
    Public Const GPUAPI_SUPPORT_OPENCL As String = "gpuapi_OpenCL.dll"
#End Region

#Region "VariablesControlsLocks"
    ''' <summary>
    ''' Last active-worker count written to lblLiveWorkersCount. UpdateProcessorDisplay rewrites the
    ''' label only when the engine reports a different count, so timer ticks with no change leave
    ''' the control alone.
    ''' </summary>
    Private m_LastNumberOfThreads_Active As Integer = 0
    ''' <summary>
    ''' Same cache as m_LastNumberOfThreads_Active, but for the idle-worker count shown in
    ''' lblIdleWorkersCount.
    ''' </summary>
    Private m_LastNumberOfThreads_Idle As Integer = 0
    ''' <summary>
    ''' True only while InitializeResources is filling controls. Handlers that test it skip storing,
    ''' so assigning loaded values to text boxes, check boxes and spinners does not send those same
    ''' values back to the computer record, the database or the computer settings.
    ''' </summary>
    Private m_LoadingSettings As Boolean = False

    ''' <summary>
    ''' Raised by the accelerator check box and the library switch. On the next tick HandleTimer
    ''' calls LoadAcceleratorSettings, which clears the flag only after a rebuild that did not
    ''' throw, so a failed rebuild is retried on the following tick.
    ''' </summary>
    Private m_PendingAcceleratorControlUpdate As Boolean = False
    ''' <summary>
    ''' Library type found by the last LoadAcceleratorSettings: True when the test module reports
    ''' GetMultiCPURunAllowed, which this panel treats as OpenCL. The library switch reads it to
    ''' pick the other library as its target, and later to check whether the switch took effect.
    ''' </summary>
    Private m_OpenCLSupportActive As Boolean = False
    ''' <summary>
    ''' License state that the accelerator tab currently shows. HandleTimer compares it with
    ''' Engine_IsAcceleratorActivated on each tick, so a license that becomes active (or stops being
    ''' active) while the panel is open causes a rebuild.
    ''' </summary>
    Private m_AcceleratorLicenseDisplayed As Boolean = False
    ''' <summary>
    ''' Set by clbAcceleratorDevices_ItemCheck. The read is deferred to HandleTimer because
    ''' ItemCheck is raised before the list applies the new check state, so inside that handler
    ''' CheckedItems still shows the old selection.
    ''' </summary>
    Private m_PendingAcceleratorCheckRead As Boolean = False
#End Region

#Region "Rich Text Actions"
    ''' <summary>
    ''' Action codes attached to runs of text through rtbAcceleratorStatus.AddText. A mouse click is
    ''' mapped back to a code by ActionForPoint and dispatched by HandleRichTextAction. None marks
    ''' plain text and reaches that method's Case Else.
    ''' </summary>
    Enum RichTextActions
        None = 0

        Accelerator_Purchase = 1
        Accelerator_SwitchLibraries = 2
        Accelerator_Help = 3
        Accelerator_ContactSupport = 4
    End Enum
#End Region

#Region "Initialization"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Overrides Function PanelReturnsToStack() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Loads all four areas in order and runs each step even when an earlier one failed.
    ''' errorMessage keeps only the text of the last failing step. A failure from the base call
    ''' stays in result, because the later steps can only ever set result to False.
    ''' </summary>
    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True
        result = MyBase.InitializeResources(container, errorMessage, connection)
        ' Raised before any control is filled, so the change events fired by the assignments below
        ' find it set. The Finally block lowers it again even when a load throws.
        m_LoadingSettings = True
        Try
            If Not InitializeProcessorDisplay() Then
                errorMessage = "InitializeProcessorDisplay failed."
                result = False
            End If
            If Not LoadNotificationSettings() Then
                errorMessage = "LoadNotificationSettings failed."
                result = False
            End If
            If Not LoadDatabaseSettings(connection) Then
                errorMessage = "LoadDatabaseSettings failed."
                result = False
            End If
            'only load accelerator settings here since there is no delay
            If Not LoadAcceleratorSettings() Then
                errorMessage = "LoadAcceleratorSettings failed."
                result = False
            End If
        Catch ex As Exception
            result = False
            ' Exception text replaces any message left by an earlier failing step.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Finally
            m_LoadingSettings = False
        End Try
        ' Receives the combined result and the last message once for the whole method, instead of
        ' once per failing step.
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return result
    End Function

    ''' <summary>
    ''' Periodic refresh. Nothing beyond the base call runs when the base fails. Work is done only
    ''' while the panel is visible and database access exists, in this order: database settings,
    ''' processor counts, any deferred device-check read, then an accelerator rebuild when one was
    ''' requested or the license state changed.
    ''' </summary>
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim strErrorMessage As String = ""
        Dim result As Boolean = MyBase.HandleTimer(connection)
        If result Then
            Try
                If PanelIsVisible And g_DBAccess IsNot Nothing Then
                    If Not LoadDatabaseSettings() Then
                        strErrorMessage = "LoadDatabaseSettings failed."
                        result = False
                    End If
                    If Not UpdateProcessorDisplay() Then
                        strErrorMessage = "UpdateProcessorDisplay failed."
                        result = False
                    End If
                    ' The deferred device read runs before the rebuild below. That way the device
                    ' slots which LoadAcceleratorSettings reads to set the check marks already
                    ' hold the user's latest choice, and the rebuild does not restore the old
                    ' marks.
                    If m_PendingAcceleratorCheckRead Then
                        If Not UpdateAcceleratorDeviceSelection() Then
                            strErrorMessage = "UpdateAcceleratorDeviceSelection failed."
                            result = False
                        End If
                    End If
                    ' Example: the license is activated elsewhere while the tab shows "Not
                    ' Licensed". Engine_IsAcceleratorActivated now returns True,
                    ' m_AcceleratorLicenseDisplayed is still False, and the tab is rebuilt with
                    ' the licensed controls.
                    If m_PendingAcceleratorControlUpdate OrElse m_AcceleratorLicenseDisplayed <> Engine_IsAcceleratorActivated() Then
                        If Not LoadAcceleratorSettings() Then
                            strErrorMessage = "LoadAcceleratorSettings failed."
                            result = False
                        End If
                    End If
                End If
            Catch ex As Exception
                result = False
                strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            End Try
        Else
            strErrorMessage = "Base failed."
        End If
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod(), strErrorMessage)
        Return result
    End Function

    ''' <summary>
    ''' Closing goes through the close button, so an outside request and a user click both leave the
    ''' panel through btnClose_Click.
    ''' </summary>
    Public Overrides Sub RequestCurrentDisplayClose()
        btnClose.PerformClick()
    End Sub

    ''' <summary>
    ''' The upper-right info box is set only while the panel is visible. A failure there makes the
    ''' result False, but a failure from the base call is kept as well.
    ''' </summary>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = MyBase.UpdateContext(connection)
        'set the upper right corner text
        If PanelIsVisible AndAlso Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ManageSettings, frmDPMain.InfoBoxLocationEnum.TopRight) Then
            result = False
        End If

        Return result
    End Function

#End Region

#Region "Processing Tab"

#Region "Processors"

    ''' <summary>
    ''' The first display uses the same routine as the timer refresh. The cached counts start at 0,
    ''' so a label is first written as soon as the engine reports a nonzero count.
    ''' </summary>
    Private Function InitializeProcessorDisplay() As Boolean
        Dim result As Boolean = True
        If Not UpdateProcessorDisplay() Then
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Shows each count as used over available. Example: 3 active workers out of 8 available
    ''' processors gives "3/8". Each call also re-syncs the start-with-Windows check box with the
    ''' current AutostartWithWindows value.
    ''' </summary>
    Private Function UpdateProcessorDisplay() As Boolean
        Dim result As Boolean = True
        Dim errorMessage As String = ""
        Try
            ' The flag pairs (True, False) and (False, True) select the active and idle counts,
            ' matching the second argument that Engine_NumberOfProcessors_Adjust takes for idle.
            Dim processorsActive = Engine_NumberOfProcessors_ForNormalProcessing(True, False)
            If processorsActive <> m_LastNumberOfThreads_Active Then
                lblLiveWorkersCount.Text = processorsActive & "/" & Engine_NumberOfProcessors_Available()
                m_LastNumberOfThreads_Active = processorsActive
            End If
            Dim processorsIdle = Engine_NumberOfProcessors_ForNormalProcessing(False, True)
            If processorsIdle <> m_LastNumberOfThreads_Idle Then
                lblIdleWorkersCount.Text = processorsIdle & "/" & Engine_NumberOfProcessors_Available()
                m_LastNumberOfThreads_Idle = processorsIdle
            End If
            ' Assigning the value the check box already has raises no CheckedChanged, so this
            ' per-tick re-sync only triggers the handler when the stored preference really differs
            ' from the box.
            chkStartWithWindows.Checked = AutostartWithWindows
        Catch ex As Exception
            result = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return result
    End Function

    ''' <summary>
    ''' The four buttons call Engine_NumberOfProcessors_Adjust with an increase flag and an idle
    ''' flag, then redraw. The engine decides what it accepts, and the labels show the count it now
    ''' reports.
    ''' </summary>
    Private Sub btnLiveProcMinus_Click(sender As System.Object, e As System.EventArgs) Handles btnLiveProcMinus.Click
        Engine_NumberOfProcessors_Adjust(False, False)
        UpdateProcessorDisplay()
    End Sub

    Private Sub btnLiveProcPlus_Click(sender As System.Object, e As System.EventArgs) Handles btnLiveProcPlus.Click
        Engine_NumberOfProcessors_Adjust(True, False)
        UpdateProcessorDisplay()
    End Sub

    Private Sub btnIdleProcMinus_Click(sender As System.Object, e As System.EventArgs) Handles btnIdleProcMinus.Click
        Engine_NumberOfProcessors_Adjust(False, True)
        UpdateProcessorDisplay()
    End Sub

    Private Sub btnIdleProcPlus_Click(sender As System.Object, e As System.EventArgs) Handles btnIdleProcPlus.Click
        Engine_NumberOfProcessors_Adjust(True, True)
        UpdateProcessorDisplay()
    End Sub

    Private Sub chkStartWithWindows_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkStartWithWindows.CheckedChanged
        ' The value the user chose is kept before writing, so that a write the property refuses
        ' can be detected by reading the property back.
        Dim newValue As Boolean = chkStartWithWindows.Checked
        AutostartWithWindows = newValue
        UpdateProcessorDisplay()
        ' Trace when the registry write is refused: the user ticks the box, and
        ' AutostartWithWindows stays False. UpdateProcessorDisplay then unticks the box, which
        ' re-enters this handler with False; that inner call writes False, reads False, and shows
        ' no prompt. Back in the outer call, False differs from True, so the prompt appears once.
        If AutostartWithWindows <> newValue Then
            Dim prompt As New frmDPPromptOk("Cannot Update Registry", "Administrator priveleges are required to update the registry in order to set the program to auto-start.")
            prompt.ShowDialog()
        End If
    End Sub

#End Region

#Region "Notiifcation Settings"

    ''' <summary>
    ''' Copies this computer record's notification fields into the controls, then refreshes enabled
    ''' states and the copy-source list. When no record is loaded, the group is disabled and the
    ''' controls keep whatever they held. Called at start-up and again after a database change.
    ''' </summary>
    Private Function LoadNotificationSettings() As Boolean
        Dim result As Boolean = True
        'can only be done onced my computer var is loaded
        If MyComputerRecord() IsNot Nothing Then
            grpNotificationSettings.Enabled = True
            ' Each assignment below raises its change event, which calls
            ' StoreNotificationSettings. During InitializeResources that call stores nothing
            ' because m_LoadingSettings is set.
            txtDefaultEmail.Text = MyComputerRecord.Notification_DefaultEmail
            txtFromEmail.Text = MyComputerRecord.Notification_FromEmail
            txtHostName.Text = MyComputerRecord.Notification_SMTPHostName
            nudPort.Value = MyComputerRecord.Notification_SMTPPort
            chkServerRequiresAuth.Checked = MyComputerRecord.Notification_SMTPRequiresAuth
            txtAuthLoginName.Text = MyComputerRecord.Notification_SMTPLoginName
            txtAuthPassword.Text = MyComputerRecord.Notification_SMTPPassword
            If Not UpdateNotificationControls() Then
                result = False
            End If
        Else
            'cannot set, there is no my computer
            grpNotificationSettings.Enabled = False
        End If
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod())
        Return result
    End Function

    ''' <summary>
    ''' Writes all seven notification fields to the computer record in one call whenever any single
    ''' field changes, then refreshes the dependent controls. It returns False without storing while
    ''' settings are loading or when there is no computer record.
    ''' </summary>
    Private Function StoreNotificationSettings() As Boolean
        Dim result As Boolean = True

        If Not m_LoadingSettings AndAlso MyComputerRecord() IsNot Nothing Then
            MyComputerRecord.UpdateNotificationSettings(txtDefaultEmail.Text, txtFromEmail.Text, txtHostName.Text, nudPort.Value, chkServerRequiresAuth.Checked, txtAuthLoginName.Text, txtAuthPassword.Text, Nothing)
            If Not UpdateNotificationControls() Then
                result = False
            End If
        Else
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds the copy-source list and recomputes which controls are usable. Because every stored
    ''' change ends here, each keystroke in a notification field also re-queries the list of
    ''' computers.
    ''' </summary>
    Private Function UpdateNotificationControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True
        If Not LoadComputersWithSettingsCombo(connection) Then
            result = False
        End If
        lblAuthLoginName.Enabled = chkServerRequiresAuth.Checked
        txtAuthLoginName.Enabled = chkServerRequiresAuth.Checked
        lblAuthPassword.Enabled = chkServerRequiresAuth.Checked
        txtAuthPassword.Enabled = chkServerRequiresAuth.Checked
        ' Copying needs at least one other computer with settings. LoadComputersWithSettingsCombo
        ' leaves this computer out of the list.
        cmbNotificationCopySource.Enabled = (cmbNotificationCopySource.Items.Count > 0)
        btnNotificationCopy.Enabled = (cmbNotificationCopySource.Items.Count > 0)
        ' Example: host "smtp.gmail.com", both addresses filled, authentication ticked, login
        ' filled but password empty gives a disabled button. Unticking authentication enables it,
        ' because the login and password test is then skipped.
        btnTestEmail.Enabled = (txtDefaultEmail.Text <> "" AndAlso txtFromEmail.Text <> "" AndAlso txtHostName.Text <> "" AndAlso (Not chkServerRequiresAuth.Checked OrElse (txtAuthLoginName.Text <> "" AndAlso txtAuthPassword.Text <> "")))
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod())
        Return result
    End Function


    ''' <summary>
    ''' Each notification field stores on every change event, so typing saves one character at a
    ''' time and no separate save step exists.
    ''' </summary>
    Private Sub txtDefaultEmail_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtDefaultEmail.TextChanged
        StoreNotificationSettings()
    End Sub

    Private Sub txtFromEmail_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtFromEmail.TextChanged
        StoreNotificationSettings()
    End Sub

    Private Sub txtHostName_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtHostName.TextChanged
        StoreNotificationSettings()
    End Sub

    Private Sub nudPort_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudPort.ValueChanged
        StoreNotificationSettings()
    End Sub


    ''' <summary>
    ''' The test message goes to the text in txtDefaultEmail. SendNotificiation fills strError on
    ''' failure, and that text is shown to the user. On success the prompt names the record's stored
    ''' default address.
    ''' </summary>
    Private Sub btnTestEmail_Click(sender As System.Object, e As System.EventArgs) Handles btnTestEmail.Click
        If MyComputerRecord() IsNot Nothing Then
            Dim strError As String = ""
            If MyComputerRecord.SendNotificiation("Test E-mail", "This is a test notification.", txtDefaultEmail.Text, strError) Then
                Dim prompt As New frmDPPromptOk("Test E-Mail Sent", "A test email has been send to " & MyComputerRecord.Notification_DefaultEmail & ".")
                prompt.ShowDialog()
            Else
                Dim prompt As New frmDPPromptOk("Test E-Mail Failed", "Please check the settings, the test e-mail could not be sent: " & strError)
                prompt.ShowDialog()
            End If
        End If
    End Sub

    Private Sub chkServerRequiresAuth_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkServerRequiresAuth.CheckedChanged
        StoreNotificationSettings()
    End Sub

    Private Sub txtAuthLoginName_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtAuthLoginName.TextChanged
        StoreNotificationSettings()
    End Sub

    Private Sub txtAuthPassword_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtAuthPassword.TextChanged
        StoreNotificationSettings()
    End Sub

    Private Sub btnNotificationDefaults_Click(sender As System.Object, e As System.EventArgs) Handles btnNotificationDefaults.Click
        Dim proceed As Boolean = True

        ' Port 25 is the standard SMTP port. Any other port is taken to mean the settings were
        ' customised, so the user must confirm before they are overwritten.
        If nudPort.Value <> 25 Then
            Dim prompt As New frmDPPromptYesNo("Overwrite Settings?", "Overwrite current settings with default values?")
            proceed = (prompt.ShowDialog = Windows.Forms.DialogResult.Yes)
        End If

        If proceed Then
            ' The defaults fill the sender address only when it is empty, set port 25 and turn
            ' authentication off. The host name and login fields are left as they are.
            If txtFromEmail.Text = "" Then
                txtFromEmail.Text = "status_noreply@notify.example"
            End If
            nudPort.Value = 25
            chkServerRequiresAuth.Checked = False
        End If

        StoreNotificationSettings()
    End Sub

    ''' <summary>
    ''' Gmail preset: host smtp.gmail.com, port 587 (the SMTP submission port) and authentication
    ''' on. Placeholder addresses fill only empty fields, so values the user already typed are kept.
    ''' </summary>
    Private Sub btnNotificationGMail_Click(sender As System.Object, e As System.EventArgs) Handles btnNotificationGMail.Click
        Dim proceed As Boolean = True

        If nudPort.Value <> 25 Then
            Dim prompt As New frmDPPromptYesNo("Overwrite Settings?", "Overwrite current settings with defaults for gmail?")
            proceed = (prompt.ShowDialog = Windows.Forms.DialogResult.Yes)
        End If

        If proceed Then
            If txtFromEmail.Text = "" Then
                txtFromEmail.Text = "status_noreply@notify.example"
            End If
            If txtDefaultEmail.Text = "" Then
                txtDefaultEmail.Text = "youremail@gmail.com"
            End If
            txtHostName.Text = "smtp.gmail.com"
            nudPort.Value = 587
            chkServerRequiresAuth.Checked = True
            ' A login is derived only when none is set. It is the first address in the default
            ' list, which is the text before the first ';'. That address is used only if it
            ' contains "gmail" in any letter case.
            If txtAuthLoginName.Text = "" Then
                Dim defaultEmail As String = txtDefaultEmail.Text
                Dim firstSC As Integer = defaultEmail.IndexOf(";")
                If firstSC > -1 Then
                    defaultEmail = defaultEmail.Substring(0, firstSC)
                End If
                If defaultEmail.ToLower.Contains("gmail") Then
                    txtAuthLoginName.Text = defaultEmail
                Else
                    txtAuthLoginName.Text = "youremail@gmail.com"
                End If
            End If

            StoreNotificationSettings()
        End If
    End Sub

    Private Sub btnNotificationCopy_Click(sender As System.Object, e As System.EventArgs) Handles btnNotificationCopy.Click
        Dim result As Boolean = True

        ' Copies SMTP settings from the computer named in the combo box. The default recipient is
        ' not copied, so this computer keeps its own recipient address.
        Dim selection As String = cmbNotificationCopySource.Text
        If selection <> "" Then
            Dim queryString As String = clsDPComputer.QueryStringForComputerName(selection)
            If queryString <> "" Then
                Dim source As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If source IsNot Nothing Then
                    Try
                        If Not source.EOF Then
                            ' Only the first matching row is used. An empty result sets result to
                            ' False and changes nothing.
                            Dim computer As New clsDPComputer(source)

                            txtFromEmail.Text = computer.Notification_FromEmail
                            txtHostName.Text = computer.Notification_SMTPHostName
                            txtAuthLoginName.Text = computer.Notification_SMTPLoginName
                            txtAuthPassword.Text = computer.Notification_SMTPPassword
                            nudPort.Value = computer.Notification_SMTPPort
                            chkServerRequiresAuth.Checked = computer.Notification_SMTPRequiresAuth
                            result = StoreNotificationSettings()
                        Else
                            result = False
                        End If
                    Catch ex As Exception
                        result = False
                    Finally
                        ' The dataset is closed in Finally, so it is closed whether the copy
                        ' succeeds or throws.
                        source.Close()
                        source = Nothing
                    End Try
                Else
                    result = False
                End If
            Else
                result = False
            End If
        Else
            result = False
        End If
    End Sub

    ''' <summary>
    ''' Refills the copy-source list with computers that have notification settings. Nothing happens
    ''' at all when database access is missing.
    ''' </summary>
    Private Function LoadComputersWithSettingsCombo(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True

        If g_DBAccess IsNot Nothing Then
            ' The list is cleared before the query, so a failed query leaves it empty rather than
            ' stale, and UpdateNotificationControls then disables the copy controls.
            cmbNotificationCopySource.Items.Clear()

            Dim queryString As String = clsDPComputer.QueryStringForHasNotificationSettings()
            If queryString <> "" Then
                Dim source As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If source IsNot Nothing Then
                    Try
                        Do While Not source.EOF
                            Dim computer As New clsDPComputer(source)
                            ' This computer is left out, so it cannot be chosen as its own copy
                            ' source.
                            If computer.ID <> MyComputerID() Then
                                cmbNotificationCopySource.Items.Add(computer.ComputerName)
                            End If
                            source.MoveNext()
                        Loop
                    Catch ex As Exception
                        result = False
                    Finally
                        source.Close()
                        source = Nothing
                    End Try
                Else
                    result = False
                End If
            Else
                result = False
            End If
        End If

        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod())
        Return result
    End Function

#End Region

#Region "Database Settings Tab"

    ''' <summary>
    ''' Fills the database tab from g_DBAccess. When g_DBAccess is Nothing, every control keeps its
    ''' previous content and the result is still True.
    ''' </summary>
    Private Function LoadDatabaseSettings(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True
        Dim errorMessage As String = ""
        Try
            If g_DBAccess IsNot Nothing Then
                txtDatabaseName.Text = g_DBAccess.ServerName
                txtImportFolder.Text = g_DBAccess.ImportSharedDirectory(connection)
                txtDatabaseSize.Text = g_DBAccess.DatabaseSizeReport(connection)
                Dim maxMemory As Integer = g_DBAccess.MaxMemory(connection)
                ' MaxMemory is read in MB and rounded down to a half GB. Example: 5000 MB gives
                ' 5000/1024 = 4.88, times 2 = 9.77, floored to 9, halved to 4.5 GB.
                Dim maxMemoryGB As Double = Math.Floor(maxMemory / 1024 * 2) / 2
                ' A value of 0 or less, or above 256 GB, is shown as no limit: the box is
                ' unticked, the spinner is disabled and the spinner shows 4.
                If maxMemoryGB <= 0 OrElse maxMemoryGB > 256 Then
                    chkDatabaseMaxMemory.Checked = False
                    nudDatabaseMaxMemory.Enabled = False
                    nudDatabaseMaxMemory.Value = 4
                Else
                    chkDatabaseMaxMemory.Checked = True
                    nudDatabaseMaxMemory.Enabled = True
                    nudDatabaseMaxMemory.Value = maxMemoryGB
                End If
                ' For a local database the release-memory option is forced off and hidden. For any
                ' other server it reflects the global "Release Database Memory" state.
                If g_DBAccess.IsLocalDB Then
                    chkDatabaseReleaseMemory.Checked = False
                    chkDatabaseReleaseMemory.Enabled = False
                    chkDatabaseReleaseMemory.Visible = False
                Else
                    chkDatabaseReleaseMemory.Checked = g_DBAccess.GlobalStateAsBoolean("Release Database Memory", connection)
                    chkDatabaseReleaseMemory.Enabled = True
                    chkDatabaseReleaseMemory.Visible = True
                End If
            End If
        Catch ex As Exception
            result = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return result
    End Function

    Private Sub btnChangeDatabase_Click(sender As System.Object, e As System.EventArgs) Handles btnChangeDatabase.Click
        Dim errorMessage As String = ""
        ' The panel is disabled while the engine switches databases, so no setting can be edited
        ' against the database that is being replaced.
        Me.Enabled = False
        If Engine_ChangeDatabase(errorMessage) Then
            Me.Enabled = True
            ' The main timer stopped itself while the engine shut down; its next tick enables the
            ' main window again and restarts the engine's heartbeat on the database now in use.
            g_MainForm.tmrMain.Enabled = True
            ' The notification and database sections are reloaded because both read from the
            ' database now in use, through the computer record and g_DBAccess.
            LoadNotificationSettings()
            LoadDatabaseSettings()
        Else
            Dim prompt As New frmDPPromptOk("Change Database Failed", "A problem was encountered while trying to change databases: " & errorMessage & " The program will now close.")
            prompt.ShowDialog()
            ' A failed change has no database to continue with, so the application closes after
            ' the prompt.
            Windows.Forms.Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Maintenance runs only after an explicit Yes. The prompt warns that processing stops on all
    ''' active computers.
    ''' </summary>
    Private Sub btnRunMaintenance_Click(sender As System.Object, e As System.EventArgs) Handles btnRunMaintenance.Click
        Dim prompt As New frmDPPromptYesNo("Perform Maintenance", "This operation will stop SelraDor processing on all active computers and compress the database." & vbCrLf & vbCrLf & "Do you want to do this now?")
        If prompt.ShowDialog = Windows.Forms.DialogResult.Yes Then
            Engine_PerformMaintenance()
        End If
    End Sub

    Private Sub txtImportFolder_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtImportFolder.TextChanged
        Try
            If Not m_LoadingSettings Then
                ' Each edit is written straight to the database's import shared directory, except
                ' while settings are loading. An exception from the write is swallowed so typing
                ' can continue.
                g_DBAccess.ImportSharedDirectory() = txtImportFolder.Text
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnImportFolder_Click(sender As System.Object, e As System.EventArgs) Handles btnImportFolder.Click
        Try
            Dim prompt As New frmDPPromptYesNo("Set Import Folder?", "If your data files may be in a folder that cannot be seen by the computer running SQL Server, this option allows you to specify a shared directory on the server (or visible to the server) for files to be automatically copied to so that SQL Server can import them directly." & vbCrLf & vbCrLf & "Specify import folder?")
            If prompt.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                Dim browser As New FolderBrowserDialog
                If txtImportFolder.Text <> "" Then
                    browser.SelectedPath = txtImportFolder.Text
                Else
                    ' With no folder set yet, the browser starts at the database server computer's
                    ' UNC root, "\\" followed by ServerComputer.
                    browser.SelectedPath = "\\" & g_DBAccess.ServerComputer
                End If
                browser.Description = "Select a shared directory on the server (or visible to the server) for data files to automatically be copied to for import."
                browser.ShowNewFolderButton = True
                If browser.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' The chosen path goes into the text box, whose TextChanged handler stores it.
                    txtImportFolder.Text = browser.SelectedPath
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chkDatabaseMaxMemory_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDatabaseMaxMemory.CheckedChanged
        If Not m_LoadingSettings Then
            ' Ticked: the spinner's GB value is sent in MB. Example: 4.5 GB becomes 4.5 × 1024 =
            ' 4608.
            If chkDatabaseMaxMemory.Checked Then
                Dim newValueGB As Double = nudDatabaseMaxMemory.Value
                g_DBAccess.SetMaxMemory(newValueGB * 1024, Nothing)
            Else
                Dim maxMemory As Integer
                Dim maxMemoryMB As Integer = 0
                Dim maxMemoryPct As Integer = 0
                ' Unticked: MaxMemory is read again with its MB and percentage outputs, and the
                ' percentage output is what gets passed to SetMaxMemory.
                maxMemory = g_DBAccess.MaxMemory(Nothing, maxMemoryMB, maxMemoryPct)
                g_DBAccess.SetMaxMemory(maxMemoryPct, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spinner changes are sent only while the limit box is ticked, using the same GB-to-MB
    ''' conversion as the check box handler.
    ''' </summary>
    Private Sub nudDatabaseMaxMemory_ValueChanged(sender As System.Object, e As System.EventArgs) Handles nudDatabaseMaxMemory.ValueChanged
        If Not m_LoadingSettings Then
            If chkDatabaseMaxMemory.Checked Then
                Dim newValueGB As Double = nudDatabaseMaxMemory.Value
                g_DBAccess.SetMaxMemory(newValueGB * 1024, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the global "Release Database Memory" state, which LoadDatabaseSettings reads back for
    ''' non-local databases.
    ''' </summary>
    Private Sub chkDatabaseReleaseMemory_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDatabaseReleaseMemory.CheckedChanged
        If Not m_LoadingSettings Then
            g_DBAccess.GlobalStateAsBoolean("Release Database Memory") = chkDatabaseReleaseMemory.Checked
        End If
    End Sub

#End Region

#Region "Accelerator Tab"

    ''' <summary>
    ''' Rebuilds the accelerator tab from scratch: it clears the status text, shows the license
    ''' state, and loads a test module. If no module loads, every accelerator control is turned off.
    ''' Otherwise the module's library type and device count decide which controls are usable, and
    ''' the module is released at the end.
    ''' </summary>
    Private Function LoadAcceleratorSettings() As Boolean
        Dim result As Boolean = True
        Dim errorMessage As String = ""
        Try
            'show license type
            rtbAcceleratorStatus.ClearText()
            Dim allowed As Boolean = False
            ' allowed mirrors the license. It gates enabling the accelerator check box and adding
            ' the licensed help text below.
            If Engine_IsAcceleratorActivated() Then
                grpAccelerator.Text2 = "Licensed"
                m_AcceleratorLicenseDisplayed = True
                allowed = True
            Else
                grpAccelerator.Text2 = "Not Licensed"
                m_AcceleratorLicenseDisplayed = False
                rtbAcceleratorStatus.AddText("CaldeNex Accelerator harnesses the power of advanced graphics cards (GPU's) from AMD and NVIDIA to significantly reduce the processing time of the powerful Levenberg-Marquardt learning algorithm.", RichTextActions.None, 0, FontStyle.Regular, "")
                rtbAcceleratorStatus.AddText("CaldeNex Accelerator is currently not licensed on this computer.  ", RichTextActions.None, 2, FontStyle.Regular, "")
                rtbAcceleratorStatus.AddText("Click here for more information.", RichTextActions.Accelerator_Purchase, 1, FontStyle.Regular, "")
            End If

            '// Get the current module's status. //
            Dim lastStatus As String = ""
            ' A test network module is loaded only to query the installed library and its devices.
            ' Nothing means the library could not be loaded.
            Dim CSWModuleAccelerated As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.csw_Unlimited_LevenbergMarquardt, lastStatus)

            If CSWModuleAccelerated Is Nothing Then
                m_OpenCLSupportActive = False
                chkAcceleratorEnabled.Checked = False
                chkAcceleratorEnabled.Enabled = False
                chkAcceleratorDoublePrecision.Enabled = False
                clbAcceleratorDevices.Enabled = False
                clbAcceleratorDevices.Items.Clear()
                grpAcceleratorDevices.Text2 = "Support Not Available"

                If allowed Then
                    rtbAcceleratorStatus.AddText("CaldeNex Accelerator settings could not be accessed since the test CSW DLL could not be loaded.  ", RichTextActions.None, 0, FontStyle.Regular, "")
                    rtbAcceleratorStatus.AddText("Please contact technical support.", RichTextActions.Accelerator_ContactSupport, 2, FontStyle.Regular, "")
                End If
            Else

                '// Determine which library is active. //
                If CSWModuleAccelerated.GetMultiCPURunAllowed Then
                    ' A module that reports GetMultiCPURunAllowed is taken as OpenCL, anything
                    ' else as CUDA. The switch button is labelled with the other library.
                    m_OpenCLSupportActive = True
                    grpAcceleratorDevices.Text2 = "OpenCL Support Installed"
                    btnAcceleratorLibrarySwitch.Text = "Change to NVIDIA CUDA"
                Else
                    m_OpenCLSupportActive = False
                    grpAcceleratorDevices.Text2 = "CUDA Support Installed"
                    btnAcceleratorLibrarySwitch.Text = "Change to OpenCL"
                End If

                '// Configure devices. //
                Dim DeviceCount As Integer = CSWModuleAccelerated.GetGPUDeviceCount

                ' The accelerator can be enabled only with a license and at least one device. Its
                ' ticked state comes from the stored "Accelerator Enabled" setting, and without a
                ' license it is always unticked.
                If DeviceCount > 0 Then
                    chkAcceleratorEnabled.Enabled = allowed
                    chkAcceleratorEnabled.Checked = (allowed AndAlso GetComputerSetting("Accelerator Enabled", False))
                    If allowed Then
                        If CSWModuleAccelerated.GetMultiCPURunAllowed Then
                            rtbAcceleratorStatus.AddText("Available OpenCL devices are displayed.", RichTextActions.None, 0, FontStyle.Regular, "")
                            rtbAcceleratorStatus.AddText("If you are using an NVIDIA graphics card, click here to change to use the NVIDIA support libraries for faster performance.", RichTextActions.Accelerator_SwitchLibraries, 2, FontStyle.Regular, "")
                        Else
                            rtbAcceleratorStatus.AddText("Available NVIDIA CUDA devices are displayed.", RichTextActions.None, 0, FontStyle.Regular, "")
                        End If
                        rtbAcceleratorStatus.AddText("If you have additional graphics cards which are not being displayed, ", RichTextActions.None, 2, FontStyle.Regular, "")
                        rtbAcceleratorStatus.AddText("click here for information,", RichTextActions.Accelerator_Help, 0, FontStyle.Regular, "")
                        rtbAcceleratorStatus.AddText(" or ", RichTextActions.None, 0, FontStyle.Regular, "")
                        rtbAcceleratorStatus.AddText("contact support.", RichTextActions.Accelerator_ContactSupport, 0, FontStyle.Regular, "")
                    End If
                Else
                    chkAcceleratorEnabled.Enabled = False
                    chkAcceleratorEnabled.Checked = False
                    If allowed Then
                        If CSWModuleAccelerated.GetMultiCPURunAllowed Then
                            rtbAcceleratorStatus.AddText("No OpenCL devices could be located.", RichTextActions.None, 0, FontStyle.Regular, "")
                            rtbAcceleratorStatus.AddText("If you are using an NVIDIA graphics card, click here to change to use the NVIDIA support libraries.", RichTextActions.Accelerator_SwitchLibraries, 2, FontStyle.Regular, "")
                        Else
                            rtbAcceleratorStatus.AddText("No NVIDIA CUDA devices could be located.", RichTextActions.None, 0, FontStyle.Regular, "")
                            rtbAcceleratorStatus.AddText("If you are using an AMD graphics card, click here to change to use the OpenCL support libraries.", RichTextActions.Accelerator_SwitchLibraries, 2, FontStyle.Regular, "")
                        End If
                        rtbAcceleratorStatus.AddText("You may need to install additional libraries for your graphics card to be available.", RichTextActions.None, 2, FontStyle.Regular, "")
                        rtbAcceleratorStatus.AddText("Click here for assistance installing these libraries.", RichTextActions.Accelerator_Help, 2, FontStyle.Regular, "")
                        rtbAcceleratorStatus.AddText("If you cannot determine the problem, please contact technical support.", RichTextActions.Accelerator_ContactSupport, 2, FontStyle.Regular, "")
                    End If
                End If

                ' The device list and the double-precision box follow the accelerator box. The
                ' double-precision tick itself is loaded from its stored setting whether or not it
                ' is usable.
                clbAcceleratorDevices.Enabled = chkAcceleratorEnabled.Checked
                chkAcceleratorDoublePrecision.Enabled = chkAcceleratorEnabled.Checked
                chkAcceleratorDoublePrecision.Checked = GetComputerSetting("Accelerator Double", False)

                If DeviceCount > 0 Then
                    clbAcceleratorDevices.Enabled = (allowed AndAlso chkAcceleratorEnabled.Checked)
                    clbAcceleratorDevices.Items.Clear()

                    ' Devices are listed by index. A blank platform name becomes a one-based
                    ' label; for example, index 0 becomes "Device #1".
                    For i As Integer = 0 To DeviceCount - 1
                        Dim DeviceName As String = CSWModuleAccelerated.GetGPUPlatformName(i)
                        If DeviceName = "" Then
                            DeviceName = "Device #" & (i + 1)
                        End If
                        ' An item is ticked when its index matches any of the four stored device
                        ' slots. A slot holding -1 is empty and matches no index.
                        Dim checkval As Boolean = False
                        'also check old settings
                        If GetComputerSetting("Accelerator Device1", -1) = i OrElse GetComputerSetting("Accelerator Device2", -1) = i OrElse GetComputerSetting("Accelerator Device3", -1) = i OrElse GetComputerSetting("Accelerator Device4", -1) = i Then
                            checkval = True
                        End If
                        clbAcceleratorDevices.Items.Add(DeviceName, checkval)
                    Next
                Else
                    clbAcceleratorDevices.Enabled = False
                    clbAcceleratorDevices.Items.Clear()
                End If

                ' The test module is released once its values have been read.
                CSWModuleAccelerated.ReleaseResources()
                CSWModuleAccelerated = Nothing
            End If
            ' Cleared only after a rebuild that did not throw, so an exception leaves the request
            ' pending for the next tick.
            m_PendingAcceleratorControlUpdate = False
        Catch ex As Exception
            result = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return result
    End Function

    ''' <summary>
    ''' Turning the accelerator on is stored only after a test module loads and reports at least one
    ''' device. Otherwise a prompt appears and the stored setting is unchanged. Either way a rebuild
    ''' is flagged, so the next tick redraws the box from the stored setting and unticks it again if
    ''' enabling was refused.
    ''' </summary>
    Private Sub chkAcceleratorEnabled_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAcceleratorEnabled.CheckedChanged
        If Not m_LoadingSettings Then
            If chkAcceleratorEnabled.Checked Then
                '// Before turning on the Accelerator setting and applying all the changes, //
                '//   we should make sure that the selected module exists.                  //

                '// Get the current module's status. //
                Dim lastStatus As String = ""
                Dim CSWModuleAccelerated As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.csw_Unlimited_LevenbergMarquardt, lastStatus)

                If CSWModuleAccelerated Is Nothing Then
                    Dim prompt As New frmDPPromptOk("Support Not Accessible", "The required support for the selected library is not accessible. Please contact support for assistance.")
                    prompt.ShowDialog()
                Else
                    If CSWModuleAccelerated.GetGPUDeviceCount = 0 Then
                        Dim prompt As New frmDPPromptOk("No Devices Detected", "No GPU devices matching the installed support were detected. Please contact support for assistance.")
                        prompt.ShowDialog()
                    Else
                        SetComputerSetting("Accelerator Enabled", True)
                        ' When no device slot is stored yet, device 0 becomes the first slot and
                        ' the enabled count becomes 1, so enabling always leaves at least one
                        ' device selected.
                        If GetComputerSetting("Accelerator Device1", -1) = -1 Then
                            SetComputerSetting("Accelerator Device1", 0)
                            SetComputerSetting("Accelerator Devices Enabled", 1)
                        End If
                    End If
                    CSWModuleAccelerated.ReleaseResources()
                    CSWModuleAccelerated = Nothing
                End If
            Else
                SetComputerSetting("Accelerator Enabled", False)
            End If
            m_PendingAcceleratorControlUpdate = True
        End If
    End Sub

    ''' <summary>
    ''' The double-precision choice is stored directly and needs no rebuild.
    ''' </summary>
    Private Sub chkAcceleratorDoublePrecision_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAcceleratorDoublePrecision.CheckedChanged
        If Not m_LoadingSettings Then
            SetComputerSetting("Accelerator Double", chkAcceleratorDoublePrecision.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Swaps the GPU library by running the helper utility, which requires processing to be paused.
    ''' If the engine is already in one of the three paused states nothing is paused. Otherwise the
    ''' engine is paused first, asking the user only when it is actively processing. A refused or
    ''' failed pause means the utility is not run.
    ''' </summary>
    Private Sub btnAcceleratorLibrarySwitch_Click(sender As System.Object, e As System.EventArgs) Handles btnAcceleratorLibrarySwitch.Click
        If Not m_LoadingSettings Then
            Try
                Dim copyUtility As String = UtilitiesPath() & "\" & PROGRAM_CHANGEGPULIBRARY
                If FileSystem_FileExists(copyUtility, False, 10, 1.0F, True) Then
                    Dim pauseRequired As Boolean = False
                    Dim workersStopped As Boolean = False

                    ' Trace: in Connected_Processing, answering No leaves pauseRequired True and
                    ' workersStopped False, so the utility does not run. Any other state that is
                    ' not paused pauses without asking.
                    If Engine_Status_LocalState() <> clsDPComputer.ComputerStateEnum.Connected_Paused AndAlso Engine_Status_LocalState() <> clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle AndAlso Engine_Status_LocalState() <> clsDPComputer.ComputerStateEnum.Connected_PausedForMaintenance Then
                        pauseRequired = True
                        workersStopped = True
                        If Engine_Status_LocalState() = clsDPComputer.ComputerStateEnum.Connected_Processing Then
                            Dim prompt As New frmDPPromptYesNo("Pause Processing?", "Processing must be paused to change this setting." & vbCrLf & vbCrLf & "Pause processing now?")
                            If prompt.ShowDialog() = Windows.Forms.DialogResult.No Then
                                workersStopped = False
                            End If
                        End If

                        ' When the pause does not complete, Engine_Resume restores processing
                        ' before the failure prompt, and workersStopped is cleared so no second
                        ' resume happens later.
                        If workersStopped AndAlso Not Engine_Pause(False) Then
                            'abort pause
                            Engine_Resume(False, False)
                            Dim prompt As New frmDPPromptOk("Pause Failed", "Processing would not stop after brief delay." & vbCrLf & vbCrLf & "Please try again later.")
                            prompt.ShowDialog()
                            workersStopped = False
                        End If
                    End If

                    ' Runs the utility when the engine was already paused or this method paused it
                    ' successfully.
                    If Not pauseRequired OrElse workersStopped Then
                        Dim installType As String = ""
                        ' The target is the library that is not currently active, based on the
                        ' last LoadAcceleratorSettings.
                        If m_OpenCLSupportActive Then
                            installType = "CUDA"
                        Else
                            installType = "OpenCL"
                        End If

                        Dim errorMessage As String = ""
                        ' A utility that cannot be executed only produces a prompt, and no
                        ' verification follows.
                        If Not FileSystem_ExecuteCommand(copyUtility, installType, errorMessage, True, False) Then
                            Dim prompt As New frmDPPromptOk("Utility Failed", "The program to change the GPU library support could not be executed. Please contact support for assistance." & vbCrLf & vbCrLf & errorMessage)
                            prompt.ShowDialog()
                        Else
                            'test whether switch worked
                            Dim lastStatus As String = ""
                            ' The switch is verified by loading a fresh test module. Nothing means
                            ' the new library does not load.
                            Dim CSWModuleAccelerated As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.csw_Unlimited_LevenbergMarquardt, lastStatus)
                            If CSWModuleAccelerated Is Nothing Then
                                'wrong library
                                Dim prompt As New frmDPPromptOk("Change Failed", "The required support for " & installType & " is not installed. Undoing change. Please contact support for assistance.")
                                prompt.ShowDialog()
                                ' To undo, the utility is run again with the library that was
                                ' active before. Its result is not checked.
                                If m_OpenCLSupportActive Then
                                    installType = "OpenCL"
                                Else
                                    installType = "CUDA"
                                End If
                                FileSystem_ExecuteCommand(copyUtility, installType, "", True, False)
                            Else
                                ' A module that still reports the same library type as before
                                ' means the copy did not take effect.
                                If CSWModuleAccelerated.GetMultiCPURunAllowed = m_OpenCLSupportActive Then
                                    Dim prompt As New frmDPPromptOk("Change Failed", "The program to change the GPU library support was not able to change the support. Please contact support for assistance.")
                                    prompt.ShowDialog()
                                Else
                                    ' When the switch succeeds and devices exist but no slot is
                                    ' stored, device 0 becomes the first device, as in
                                    ' chkAcceleratorEnabled_CheckedChanged.
                                    If CSWModuleAccelerated.GetGPUDeviceCount > 0 AndAlso GetComputerSetting("Accelerator Device1", -1) = -1 Then
                                        SetComputerSetting("Accelerator Device1", 0)
                                        SetComputerSetting("Accelerator Devices Enabled", 1)
                                    End If
                                    UpdateAcceleratorDeviceSelection()
                                End If
                                CSWModuleAccelerated.ReleaseResources()
                                CSWModuleAccelerated = Nothing
                            End If
                        End If

                        'resume if were stopped
                        If workersStopped Then
                            ' Processing is resumed only if this method paused it. A pause the
                            ' user set earlier is left in place.
                            Engine_Resume(False, False)
                        End If
                        ' Every attempt that reached the utility flags a rebuild, so the tab shows
                        ' whichever library is now actually installed.
                        m_PendingAcceleratorControlUpdate = True
                    End If
                Else
                    Dim prompt As New frmDPPromptOk("Utility Not Found", "The program to change the GPU library support was not found. Please contact support for assistance.")
                    prompt.ShowDialog()
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the item's state changes, so the new selection is read later by
    ''' HandleTimer through UpdateAcceleratorDeviceSelection.
    ''' </summary>
    Private Sub clbAcceleratorDevices_ItemCheck(sender As System.Object, e As System.Windows.Forms.ItemCheckEventArgs) Handles clbAcceleratorDevices.ItemCheck
        If Not m_LoadingSettings Then
            m_PendingAcceleratorCheckRead = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the same help page as the Accelerator_Help text action.
    ''' </summary>
    Private Sub lblAcceleratorConfigHelp_Click(sender As System.Object, e As System.EventArgs) Handles lblAcceleratorConfigHelp.Click
        FileSystem_DisplayURLInBrowser("http://www.caldenex.com/products/cuda/how-to-cuda-opencl.html", True)
    End Sub

    ''' <summary>
    ''' The click position is mapped to the action of the text run under the pointer. Plain text
    ''' yields None, which HandleRichTextAction answers with False and no other effect.
    ''' </summary>
    Private Sub rtbAcceleratorStatus_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles rtbAcceleratorStatus.MouseClick
        HandleRichTextAction(rtbAcceleratorStatus.ActionForPoint(e.X, e.Y, 0, 0, ""))
    End Sub

    ''' <summary>
    ''' Returns False for None or any unlisted code. The switch action clicks the library button, so
    ''' it goes through the same pause and verification steps.
    ''' </summary>
    Private Function HandleRichTextAction(action As RichTextActions) As Boolean
        Dim result As Boolean = True
        Select Case action
            Case RichTextActions.Accelerator_ContactSupport
                FileSystem_DisplayURLInBrowser("http://www.caldenex.com/support/", True)
            Case RichTextActions.Accelerator_Help
                FileSystem_DisplayURLInBrowser("http://www.caldenex.com/products/cuda/how-to-cuda-opencl.html", True)
            Case RichTextActions.Accelerator_Purchase
                FileSystem_DisplayURLInBrowser("http://www.caldenex.com/products/cuda/", True)
            Case RichTextActions.Accelerator_SwitchLibraries
                btnAcceleratorLibrarySwitch.PerformClick()
            Case Else
                result = False
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Stores the ticked devices in up to four numbered slots. Trace with CUDA and items 0, 2 and 3
    ''' ticked: Device1=0, Device2=2, Device3=3, "Accelerator Devices Enabled"=3, and Device4 is
    ''' reset to -1. Under OpenCL only the first ticked item keeps a slot and later ticks are
    ''' removed. Under CUDA a fifth or later tick is removed.
    ''' </summary>
    Private Function UpdateAcceleratorDeviceSelection() As Boolean
        Dim result As Boolean = True
        Try
            Dim lastStatus As String = ""
            Dim CSWModuleAccelerated As clsNDCSWNetwork_Double = Engine_GetTestCSWDLL(clsDPProcessingDefinition.InternalNeuralNetworkEnum.csw_Unlimited_LevenbergMarquardt, lastStatus)
            If CSWModuleAccelerated IsNot Nothing Then
                Dim count As Integer = 0
                If clbAcceleratorDevices.CheckedItems.Count > 0 Then
                    For i As Integer = 0 To clbAcceleratorDevices.Items.Count - 1
                        If clbAcceleratorDevices.GetItemChecked(i) Then
                            count += 1
                            ' The first ticked item always takes slot 1, whichever library is
                            ' active.
                            If count = 1 Then
                                SetComputerSetting("Accelerator Device1", i)
                            ElseIf CSWModuleAccelerated.GetMultiCPURunAllowed Then
                                'only one device allowed with OpenCL, uncheck this device
                                clbAcceleratorDevices.SetItemChecked(i, False)
                            ElseIf count = 2 Then
                                SetComputerSetting("Accelerator Device2", i)
                            ElseIf count = 3 Then
                                SetComputerSetting("Accelerator Device3", i)
                            ElseIf count = 4 Then
                                SetComputerSetting("Accelerator Device4", i)
                            Else
                                'uncheck other devices
                                clbAcceleratorDevices.SetItemChecked(i, False)
                            End If
                        End If
                    Next
                End If
                ' Stores the count taken in the loop. The cascade below then resets every slot
                ' above that count to -1, and a count of 0 clears all four slots.
                SetComputerSetting("Accelerator Devices Enabled", count)
                If count < 4 Then
                    SetComputerSetting("Accelerator Device4", -1)
                    If count < 3 Then
                        SetComputerSetting("Accelerator Device3", -1)
                        If count < 2 Then
                            SetComputerSetting("Accelerator Device2", -1)
                            If count < 1 Then
                                SetComputerSetting("Accelerator Device1", -1)
                            End If
                        End If
                    End If
                End If
                ' Cleared after the loop because SetItemChecked inside it raises ItemCheck, which
                ' sets the flag again. If no test module loads, the flag stays set and the next
                ' tick retries the read.
                m_PendingAcceleratorCheckRead = False
                CSWModuleAccelerated.ReleaseResources()
                CSWModuleAccelerated = Nothing
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

#End Region

    ''' <summary>
    ''' RequestCurrentDisplayClose also ends here, through PerformClick on this button.
    ''' </summary>
    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        'returns to default panel
        ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
    End Sub

#End Region

End Class
