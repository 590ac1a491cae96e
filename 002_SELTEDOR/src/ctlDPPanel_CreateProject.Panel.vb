Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

Imports PLUS.NSOptionVariableControl

Imports System.Math

Partial Class ctlDPPanel_CreateProject
    Inherits ctlDPPanel

    Public Overrides Function PanelReturnsToStack() As Boolean

        Dim blnSuccess As Boolean = True

        ' Always returns True.
        PanelReturnsToStack = blnSuccess

    End Function

    Public Overrides Function ExitingCurrentPanel() As Boolean

        Dim blnSuccess As Boolean

        If HandleCancel() Then
            ' Leaving is allowed only if HandleCancel succeeds, so declining the prompt keeps the
            ' panel open.
            ExitingCurrentPanel = True
        Else
            ExitingCurrentPanel = False
        End If

    End Function


    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not MyBase.InitializeResources(container, errorMessage, connection) Then
            blnSuccess = False
            errorMessage = "Base failed."
        ElseIf Not InitializeResources_DataGridView(dgvProjectColumns, False, False) Then
            blnSuccess = False
            errorMessage = "Project columns failed."
        End If

        'Initialize all grid wrappers, even if they are not visible
        m_GridWrapper_ExternalData = New clsDPDataGridViewWrapper(dgvExternalData, False, Nothing)
        m_GridWrapper_HighestValues = New clsDPDataGridViewWrapper(dgvHighestValues, False, Nothing)
        m_GridWrapper_LowestValues = New clsDPDataGridViewWrapper(dgvLowestValues, False, Nothing)

        ' The chain stops at the first failure, and errorMessage names that step.
        If Not InitializeCleaningSectionControls(connection) Then
            blnSuccess = False
            errorMessage = "InitializeCleaningSectionControls failed."

        ElseIf Not InitializeResources_DataAllocations(connection) Then
            blnSuccess = False
            errorMessage = "InitializeResources_DataAllocations failed."

        ElseIf Not UpdateContext(connection) Then
            blnSuccess = False
            errorMessage = "UpdateContext failed."

        ElseIf Not UpdateStateControls() Then
            blnSuccess = False
            errorMessage = "UpdateStateControls failed."

        Else
            ' The prediction type combo is filled only when every step above succeeded.
            If Not clsDPProject.ComboColumnForPredictionType("").InitializeComboBox(cboPredictionType) Then
                blnSuccess = False
                errorMessage = "InitializeComboBox failed."
            End If
        End If

        Call General_GenerateFailMessage(blnSuccess, Reflection.MethodInfo.GetCurrentMethod(), errorMessage, "")
        InitializeResources = blnSuccess

    End Function

    Protected Function HandleCancel() As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        ' Confirmation is asked only while a project is in progress. Answering No keeps the panel
        ' and its project.
        If m_State <> ProjectStateEnum.NoDataSelected AndAlso m_State <> ProjectStateEnum.ProjectSubmitted Then
            'Prompt user confirm
            Dim frmConfirm As New frmDPPromptYesNo(frmDPPromptOk.DefaultCancelTitle("Create Project"), _
                                                   frmDPPromptOk.DefaultCancelDescription("Create Project"))

            If frmConfirm.ShowDialog() = Windows.Forms.DialogResult.No Then blnSuccess = False

        End If

        If blnSuccess Then
            '10/02/13: This can be slow
            Me.Cursor = Cursors.WaitCursor

            ' Exceptions are swallowed so that a statistics thread stuck on the database cannot
            ' block cancelling.
            Try 'update statistics thread hangs if it cannot connect to the database. This should not prevent the user from cancelling the page.

                UpdateStatisticsThread_Stop()

                If Not (m_Project Is Nothing) Then
                    ' A submitted project is kept; only an unsubmitted one is deleted.
                    If m_State <> ProjectStateEnum.ProjectSubmitted Then
                        'Delete project
                        m_Project.Storage_Delete("", Nothing, Nothing)
                    End If

                    HandlePanelExit()

                End If

                ' Always returns to NoDataSelected, even after an exception above.
                SetState(ProjectStateEnum.NoDataSelected)

            Catch ex As Exception
            Finally
                '10/02/13: Make sure this is set when all work returns
                Me.Cursor = Cursors.Default
            End Try
        End If

        HandleCancel = blnSuccess

    End Function

    Private Function HandlePanelExit() As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        ' Drops the project, raw table and source references; nothing is deleted here.
        m_Project = Nothing
        m_RawProjectDataTable = Nothing
        m_ExternalDataSource = Nothing


        HandlePanelExit = blnSuccess

    End Function

    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim strMessage As String
        Dim strText As String

        'Do something at regular intervals
        'This function will be called regularly so long as the timer is enabled

        Dim blnSuccess As Boolean = MyBase.HandleTimer(connection)
        strMessage = ""

        Try


            ' Replays a selection that HandleNewDataSelection deferred because it was already
            ' busy.
            If m_PendingNewDataID <> 0 Then
                If Not HandleNewDataSelection(m_PendingNewDataID, connection) Then
                    blnSuccess = False
                    strMessage = "HandleNewDataSelection failed."
                End If

            End If

            If PanelIsVisible() Then

                'State changes must be handled in the timer for thread safety.
                ' Any changes to state may originate from another thread.
                If m_PendingStateControlUpdate Then
                    If Not UpdateStateControls() Then
                        blnSuccess = False
                        strMessage = "UpdateStateControls failed."
                    End If
                End If

                'Column control update handles its own thread safety, and can be included here
                ' the next time the controls are refreshed.
                If m_State = ProjectStateEnum.StatisticsReady Then
                    If Not UpdateStatisticsDisplay(connection) Then
                        blnSuccess = False
                        strMessage = "UpdateStatisticsDisplay failed."
                    End If

                    ' The delay text is hidden once statistics are ready.
                    rtbProjectDelay.Visible = False

                ElseIf Not m_RawProjectColumns Is Nothing Then
                    ' Maximum is raised to at least the progress value so that setting Value never
                    ' exceeds Maximum, which the ProgressBar rejects by throwing. For example,
                    ' with 40 columns and progress at 42 the maximum becomes 42 and the bar shows
                    ' full.
                    pbUpdate.Maximum = Math.Max(m_RawProjectColumns.Count(), m_UpdateStatisticsProgress)
                    pbUpdate.Value = m_UpdateStatisticsProgress

                    ' The estimate is shown only above 10 seconds; shorter waits hide the text
                    ' box.
                    If m_UpdateStatistics_TimeRemaining_Seconds > 10 Then
                        'Something is available for display
                        'Every time, the text may change. 
                        ' Potentially, as the access time may change.

                        strText = FormatTimeInSeconds(m_UpdateStatistics_TimeRemaining_Seconds)

                        'Only update when the text changes (for flicker.)
                        If strText <> m_UpdateStatistics_TimeRemaining_LastText Then
                            rtbProjectDelay.Clear()
                            rtbProjectDelay.AddText("The selected data is being pre-analyzed.", 0, 0, FontStyle.Bold, "")
                            rtbProjectDelay.AddText("Estimated time remaining: " & strText, 0, 2, FontStyle.Regular, "")
                            rtbProjectDelay.AddText("After pre-analysis has completed, you will be able to review and adjust project cleaning settings and create the project.", 0, 2, FontStyle.Regular, "")
                            rtbProjectDelay.AddText("This estimate may change signficantly if a previous analysis was cancelled.", 0, 2, FontStyle.Regular, "")
                            rtbProjectDelay.Visible = True
                            m_UpdateStatistics_TimeRemaining_LastText = strText
                        End If
                    Else
                        rtbProjectDelay.Visible = False
                    End If

                End If

                If m_PendingColumnControlUpdate Then
                    If Not UpdateProjectColumnsControls() Then
                        blnSuccess = False
                        strMessage = "UpdateProjectColumnsControls failed."
                    End If
                End If

                ' A stop was requested while the statistics thread was running. Statistics are
                ' restarted only after the thread reports it is no longer in use.
                If m_State = ProjectStateEnum.UpdatingStatisticsPendingStop _
                    AndAlso Not UpdateStatisticsThread_IsInUse() _
                    Then
                    If Not RequestUpdateStatistics(False, Nothing) Then
                        blnSuccess = False
                        strMessage = "RequestUpdateStatistics failed."
                    End If
                End If

            End If

        Catch ex As Exception

            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod(), "", "")

        End Try

        GenerateFailMessage(blnSuccess, MethodInfo.GetCurrentMethod(), strMessage, "")

        HandleTimer = blnSuccess

    End Function


    Public Overrides Sub RequestCurrentDisplayClose()
        ' Closing goes through the Cancel button so that the same confirmation and project
        ' deletion apply.
        btnCancel.PerformClick()
    End Sub


    Public Overrides Function RequestTab(ByVal tabNumber As Integer) As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        Try
            ' Only tabs 0 and 1 are selected; other numbers are ignored and still return True.
            If tabNumber >= 0 AndAlso tabNumber < 2 Then
                tctCreateProject.SelectTab(tabNumber)
            End If

            If tabNumber = 0 Then tctCreateProject.SelectTab(0)

        Catch ex As Exception
            blnSuccess = False
        End Try

        RequestTab = blnSuccess

    End Function

    ''' <summary>
    ''' Updates all components that depend upon the project ID in context
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = MyBase.UpdateContext(connection)

        If PanelIsVisible() Then

            'Update the external data grid
            If Not m_GridWrapper_ExternalData.SetQuery(clsDPExternalDataSource.QueryStringForSelection(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataAvailable), connection, False, False) Then
                blnSuccess = False
            End If

            If m_GridWrapper_ExternalData.GridIsVisible() Then


                '10/06/15: Very important: refreshing clears the selection and generates a selection event only if
                ' the grid was previously selected.
                If Not m_GridWrapper_ExternalData.Refresh(CurrentExternalDataSourceID, False, False, False, Nothing) Then
                    blnSuccess = False
                ElseIf CurrentExternalDataSourceID <> 0 Then
                    'Force a load of a valid value
                    If Not HandleNewDataSelection(CurrentExternalDataSourceID, connection) Then blnSuccess = False
                ElseIf m_GridWrapper_ExternalData.SelectedID > 0 Then
                    If Not HandleNewDataSelection(m_GridWrapper_ExternalData.SelectedID, connection) Then blnSuccess = False
                End If

            End If

            ' The info box depends on whether any data sources with available data exist.
            If m_GridWrapper_ExternalData.RowCount() > 0 Then
                'Have data, do not need the "import data" control set.
                If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.CreateProject_HaveData, frmDPMain.InfoBoxLocationEnum.TopCenter) Then blnSuccess = False

            Else
                'Show the "import data" control set
                If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.CreateProject_NoData, frmDPMain.InfoBoxLocationEnum.TopCenter) Then blnSuccess = False

            End If


            If Not LoadDataAllocations(connection) Then
                blnSuccess = False
            ElseIf Not UpdateDataAllocationControls(connection) Then
                blnSuccess = False
            End If

            ' The allocation selection is restored after LoadDataAllocations reloads the list.
            If CurrentDataAllocationID <> 0 Then
                'Restore its selection
                'Set the selected index based upon the requested current id
                If Not SetDataAllocationID(CurrentDataAllocationID) Then blnSuccess = False

            End If


        End If

        UpdateContext = blnSuccess

    End Function

    Public Overrides Function ReleaseResources() As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = MyBase.ReleaseResources()

        Try
            If Not UpdateStatisticsThread_Stop() Then blnSuccess = False

            If Not m_DataWrapper_ProjectColumns Is Nothing Then
                ' The grid is detached before its data wrapper is closed.
                dgvProjectColumns.DataSource = Nothing
                m_DataWrapper_ProjectColumns.Close()
                m_DataWrapper_ProjectColumns = Nothing
            End If

        Catch ex As Exception
            blnSuccess = False
        End Try

        ReleaseResources = blnSuccess

    End Function

    Private Sub btnCreateProject_Click(sender As System.Object, e As System.EventArgs) Handles btnCreateProject.Click


        Dim strMessage As String

        'Try to create the project
        Dim blnSuccess As Boolean = True
        strMessage = ""

        Dim frmMessage As frmDPPromptOk
        Dim frmConfirm As frmDPPromptYesNo

        '1/28/15: Problem: frmMessage opens in the background, triggering an exit from the panel, which 
        ' creates a cascade of warning windows followed by a null pointer error.


        Me.Cursor = Cursors.WaitCursor

        Try


            ' Relies on ProjectStateEnum values being ordered by progress.
            If m_State < ProjectStateEnum.StatisticsReady Then
                'Shouldn't happen, but just in case
                Me.Cursor = Cursors.Default
                frmMessage = New frmDPPromptOk("Cannot Create Project", "Statistics are not ready.")
                frmMessage.ShowDialog()
                Exit Try
            End If

            If Not HaveValidProject(strMessage) Then
                'Shouldn't happen, but just in case
                Me.Cursor = Cursors.Default
                frmMessage = New frmDPPromptOk("Cannot Create Experiment", "The experiment could not be created due to an experiment error: " & strMessage)
                frmMessage.ShowDialog()
                Exit Try
            End If

            'Test 'have required functionality' here regardless if it was at 'projecthasnecessarydata', which may not have been called with every change of the display
            If Not HaveRequiredFunctionality(strMessage) Then
                'Note: no final action has yet been taken. Potentially recoverable error.
                Me.Cursor = Cursors.Default
                frmMessage = New frmDPPromptOk("Functionality Not Available", strMessage)
                frmMessage.ShowDialog()
                Exit Try
            End If

            If Not (m_Project Is Nothing) Then
                ' The project is marked submitted before the clean table is built.
                If m_Project.SetState(clsDPProject.ProjectStateEnum.Submitted, Nothing) Then

                    'Force clean datatable creation. Don't want to rely upon asynchronous update here.
                    ' Could be annoying - causes hanging - but we will wait for a bit here
                    If Not m_RawProjectDataTable Is Nothing Then
                        ' Builds the clean table synchronously; an ID of 0 means creation failed.
                        If New clsDPProjectDataTable(m_RawProjectDataTable, Nothing).ID = 0 Then
                            blnSuccess = False
                            strMessage = "Clean data table could not be created."
                        End If
                    Else
                        blnSuccess = False
                        strMessage = "Raw data table not available."
                    End If

                    'Processing should be started after creation of the clean table
                    ' in case any problems occur there.
                    If Not Engine_HaveActiveProcessing() Then
                        ' The cursor is reset while the modal prompt is open and restored for the
                        ' remaining work.
                        Me.Cursor = Cursors.Default
                        frmConfirm = New frmDPPromptYesNo("Start Processing?", _
                            "Data cleaning will not begin until processing is unpaused." & vbCrLf & vbCrLf & _
                            "Would you like to start processing now?")

                        If frmConfirm.ShowDialog() = vbYes Then
                            Engine_Resume(False, False)
                        End If
                        Me.Cursor = Cursors.WaitCursor
                    End If

                    If blnSuccess Then
                        ' Moving the panel to ProjectSubmitted first means a later HandleCancel
                        ' will not delete the project that was just handed on.
                        If SetState(ProjectStateEnum.ProjectSubmitted) Then
                            ' The project ID is read here, before HandlePanelExit below clears
                            ' m_Project. Swapping these two steps would dereference Nothing.
                            Me.ChangeDisplayOnReturn(PanelTypeEnum.CreateExperiment, m_Project.ID, 0)

                            'Don't need this to be set, and can cause problems if it remains set
                            If Not HandlePanelExit() Then
                                strMessage = "Could not handle panel exit."
                            End If

                        Else
                            blnSuccess = False
                            strMessage = "Could not set panel state to project submitted."
                        End If
                    End If
                Else
                    blnSuccess = False
                    strMessage = "Could not set project state to submitted."
                End If

            Else
                blnSuccess = False
                strMessage = "Could not access project."
            End If

        Catch ex As Exception
            blnSuccess = False
            strMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod(), "", "")

        Finally
            Me.Cursor = Cursors.Default
        End Try


        ' Any failure above leaves the panel in InternalError and shows the collected message.
        If Not blnSuccess Then
            SetState(ProjectStateEnum.InternalError)
            Dim frmError As New frmDPPromptOk("Cannot Create Project", "An error occurred. Please try again." & vbCrLf & vbCrLf & strMessage)
            frmError.ShowDialog()
        End If

        General_GenerateFailMessage(blnSuccess, MethodInfo.GetCurrentMethod(), strMessage, "")

    End Sub


    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click

        If HandleCancel() Then

            'Return to the previous screen even if the user cancels
            ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)

        End If

    End Sub


    Private Sub txtProjectName_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProjectName.TextChanged

        If Not (m_Project Is Nothing) Then
            ' Ignored when no project exists.
            m_Project.SetName(txtProjectName.Text, Nothing)

            'Updating the name will enable the 'create' button
            UpdateStateControls()

        End If

    End Sub

    ''' <summary>
    ''' Sets the state in applicable controls. Resets them as little as possible.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SetState(ByVal value As ctlDPPanel_CreateProject.ProjectStateEnum) As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        ' Controls are updated only on a real change, so setting the same state again resets
        ' nothing.
        If m_State <> value Then
            m_State = value
            ''State changes inherently effect controls
            blnSuccess = UpdateStateControls()
        End If

        SetState = blnSuccess

    End Function

    ''' <summary>
    ''' Updates controls to match current state, taking care of thread safety.
    ''' This does not set the state of the controls - only the 'enabled'
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateStateControls() As Boolean

        Dim blnSuccess As Boolean = True
        Dim strMessage As String = ""

        'Disable/enable multiple controls based upon state


        If IsMainThread(0) Then

            ' These comparisons rely on ProjectStateEnum values being ordered by progress.
            grpCleaning.Enabled = (m_State > ProjectStateEnum.NoDataSelected)
            'Removal percentages: controls for setting >states depend on knowing the full set of data, not the currently removed set
            ' This should probably be disabled until the statistics are updated
            grpDesired.Enabled = (m_State > ProjectStateEnum.NoDataSelected)

            ' Allocation controls stay disabled when cleaning would leave no rows.
            grpDataAllocation.Enabled = (m_State > ProjectStateEnum.NoDataSelected AndAlso RemainingRows() > 0)
            btnCreateProject.Enabled = (m_State >= ProjectStateEnum.StatisticsReady AndAlso HaveValidProject(""))

            grpProjectColumns.Enabled = (m_State > ProjectStateEnum.NoDataSelected)
            grpDistribution.Enabled = (m_State > ProjectStateEnum.NoDataSelected)

            m_PendingStateControlUpdate = False

            'Additional updates that depend on the state
            If m_State < ProjectStateEnum.StatisticsReady Then
                'Disable button: statistics are not ready

                lblProjectValidityWarning.Text = "Create Project available after statistics calculated."
                lblProjectValidityWarning.ForeColor = Color.Blue
                lblProjectValidityWarning.Visible = True


            ElseIf Not HaveValidProject(strMessage) Then
                lblProjectValidityWarning.Text = strMessage
                lblProjectValidityWarning.ForeColor = Color.Red
                lblProjectValidityWarning.Visible = True

            Else
                'Enable button if the name is valid
                btnCreateProject.Enabled = True
                lblProjectValidityWarning.Visible = False

            End If

        Else
            ' Off the main thread the controls are not touched. The flag asks HandleTimer to
            ' repeat this update on the UI thread.
            m_PendingStateControlUpdate = True
        End If

        UpdateStateControls = blnSuccess

    End Function


    Private Sub btnImportData_Click(sender As System.Object, e As System.EventArgs) Handles btnImportData.Click
        ChangeDisplay(PanelTypeEnum.ImportData, 0, 0, 0)

    End Sub

    Private Sub btnImportData2_Click(sender As System.Object, e As System.EventArgs) Handles btnImportData2.Click
        ChangeDisplay(PanelTypeEnum.ImportData, 0, 0, 0)

    End Sub

    Private Sub btnDataSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnDataSettings.Click

        ' Records the source so that UpdateContext reloads it when this panel is shown again.
        If Not m_ExternalDataSource Is Nothing Then
            ''Request that this be loaded on return
            CurrentExternalDataSourceID = m_ExternalDataSource.ID
        End If

        ChangeDisplay(PanelTypeEnum.ManageExternalData, 0, 0, 0)

    End Sub

    Private Sub dgvExternalData_SelectionChanged(sender As Object, e As System.EventArgs) Handles dgvExternalData.SelectionChanged


        If Not dgvExternalData.CurrentRow() Is Nothing _
            AndAlso Not dgvExternalData.CurrentRow().Cells("ID") Is Nothing Then
            Dim intDataID As Integer = dgvExternalData.CurrentRow.Cells("ID").Value
            ' A zero ID is ignored.
            If intDataID <> 0 Then
                'Present in the data source control
                HandleNewDataSelection(intDataID, Nothing)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Handles the user selection of a data for the project, including initializing project
    ''' of no project is available.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HandleNewDataSelection(ByVal externalDataID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean
        Dim strMessage As String

        blnSuccess = True
        strMessage = ""

        ' Re-entrancy guard. A selection that arrives while one is being handled is only recorded,
        ' and HandleTimer replays it later. Only the most recent pending ID is kept.
        If m_UpdatingDataSelection Then
            'This data should be called again when m_UpdatingDataSelection becomes false
            m_PendingNewDataID = externalDataID
        Else

            m_UpdatingDataSelection = True

            ' Cleared before the work starts so that a selection arriving during this run can set
            ' it again and be replayed afterwards.
            m_PendingNewDataID = 0

            Try

                ' Selecting the source that is already loaded does nothing, so the project and its
                ' statistics are not rebuilt. An ID of 0 clears the selection instead.
                If m_ExternalDataSource Is Nothing OrElse m_ExternalDataSource.ID <> externalDataID Then

                    If externalDataID <> 0 Then

                        'Initialize a project and project info datatable. 
                        'Load it information from either the DB or from the datatable.
                        'If anything is available in the datatable before then, use its information.

                        'Start by handling clearing of settings for the control

                        If Not SetState(ProjectStateEnum.GeneratingProject) Then
                            blnSuccess = False
                            strMessage = "Failed to set state to GeneratingProject."
                        Else


                            m_ExternalDataSource = Database_GetExternalDataSourceEntryForID(externalDataID, Nothing)


                            If Not m_ExternalDataSource Is Nothing Then


                                lblSelectedData.Text = m_ExternalDataSource.DisplayName
                                lblSelectedData.Visible = True

                                chkDataIsSequential.Enabled = True

                                ' Defaults depend on the source. Sequential data replaces nulls
                                ' and clips outliers, while other data removes both.
                                If m_ExternalDataSource.DataIsSequential Then
                                    chkDataIsSequential.Checked = True
                                    rdoNullsReplace.Checked = True
                                    rdoOutliersClip.Checked = True
                                Else
                                    chkDataIsSequential.Checked = False
                                    rdoNullsRemove.Checked = True
                                    rdoOutliersRemove.Checked = True
                                End If

                                ' Each step runs only if all earlier ones succeeded, so strMessage
                                ' reports the first failure. Project data is refreshed before
                                ' statistics are requested.
                                If blnSuccess Then
                                    If Not UpdateProjectExternalData(connection) Then
                                        blnSuccess = False
                                        strMessage = "UpdateProjectExternalData failed."
                                    End If
                                End If

                                If blnSuccess Then
                                    If Not RequestUpdateStatistics(True, connection) Then
                                        blnSuccess = False
                                        strMessage = "RequestUpdateStatistics failed."
                                    End If
                                End If

                                If blnSuccess Then
                                    ' Reset for the newly selected data before the desired
                                    ' controls are updated.
                                    m_DeferForcingDesired = False
                                    If Not UpdateDesiredControls(False) Then
                                        blnSuccess = False
                                        strMessage = "UpdateDesiredControls failed."
                                    End If
                                End If

                                If blnSuccess Then
                                    If Not UpdateCleaningSettings(connection) Then
                                        blnSuccess = False
                                        strMessage = "UpdateCleaningSettings failed."
                                    End If
                                End If

                                If blnSuccess Then
                                    If Not UpdateDataAllocationControls(connection) Then
                                        blnSuccess = False
                                        strMessage = "UpdateDataAllocationControls failed."
                                    End If
                                End If

                                If blnSuccess Then
                                    If Not UpdateDefaultProjectName() Then
                                        blnSuccess = False
                                        strMessage = "UpdateDefaultProjectName failed."
                                    End If
                                End If


                            Else
                                blnSuccess = False
                                strMessage = "Data source not available."
                            End If

                        End If
                    Else
                        ' Going back to no selection drops the source reference but leaves
                        ' m_Project in place.
                        m_ExternalDataSource = Nothing


                        If Not SetState(ProjectStateEnum.NoDataSelected) Then
                            blnSuccess = False
                            strMessage = "Set state to NoDataSelected failed."
                        End If

                    End If

                End If

            Catch ex As Exception
                blnSuccess = False
                strMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod(), "", "")

            Finally
                ' Cleared even when an exception occurs; otherwise every later selection would
                ' only be queued and never handled.
                m_UpdatingDataSelection = False
            End Try

        End If

        GenerateFailMessage(blnSuccess, MethodInfo.GetCurrentMethod(), strMessage, "")

        HandleNewDataSelection = blnSuccess

    End Function
    Private Function RemainingRows() As Long

        Dim blnSuccess As Boolean = True

        ' Rows left after removals, or m_RowCount unchanged when that is zero or less. For
        ' example, 1000 rows with 30 null removals and 20 outlier removals gives 950.
        RemainingRows = m_RowCount
        If m_RowCount > 0 Then
            'Subtract columns removed
            If m_RemoveNullCount > 0 Then RemainingRows -= m_RemoveNullCount
            If m_RemoveOutlierCount > 0 Then RemainingRows -= m_RemoveOutlierCount
        End If


    End Function


    Private Function UpdateProjectExternalData(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean

        blnSuccess = True

        If Not m_ExternalDataSource Is Nothing Then


            ' A running statistics thread is stopped before the project's data is deleted and
            ' replaced beneath it.
            If UpdateStatisticsThread_IsInUse() Then
                If Not UpdateStatisticsThread_Stop() Then
                    blnSuccess = False
                End If
            End If

            ' The first selection creates and stores a project. Later selections reuse that
            ' project and delete only its associated data.
            If m_Project Is Nothing Then
                m_Project = New clsDPProject()
                m_Project.SetState(clsDPProject.ProjectStateEnum.EntryCreated, Nothing)
                m_Project.Storage_Add(connection, "")
            ElseIf blnSuccess Then
                'Clear out all assocaited project data
                blnSuccess = m_Project.Storage_Delete_ProjectData("", connection, Nothing)
            End If

            If blnSuccess Then

                'Clear out old data that no longer applies.
                'This is like restarting with a new project, but will be easier to follow this way
                If Not UpdateRawProjectTableAndData(connection) Then
                    blnSuccess = False
                Else
                    'The 'raw data table can change regardless, so long as the UpdateRawProjectTable succeeds
                    ' The column table will have already have been cleared out.
                    m_Project.SetDataIsSequential(m_ExternalDataSource.DataIsSequential, Nothing)
                    m_PendingColumnControlUpdate = True

                    ' Prediction settings are copied to the project only when prediction is
                    ' checked.
                    If (chkPredict.Checked) Then
                        m_Project.SetPredictionType(cboPredictionType.SelectedIndex, Nothing)
                        m_Project.SetPredictionOffset(nudPredictRows.Value, Nothing)
                    End If
                End If
            End If
        End If

        UpdateProjectExternalData = blnSuccess

    End Function

    Private Function InitializeCleaningSectionControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        'Initialize control values
        rdoNullsRemove.Checked = True
        rdoOutliersRemove.Checked = True

        ' Threshold slider range is 1 to 20, defaulting to 10.
        tbOutlierThreshold.Minimum = 1
        tbOutlierThreshold.Maximum = 20
        tbOutlierThreshold.TickFrequency = 1
        tbOutlierThreshold.Value = 10

        ' Both groups start collapsed. ExpansionHeight is the height used once a group is
        ' expanded.
        grpCleaningNulls.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        grpCleaningNulls.ExpansionHeight = 80

        grpCleaningOutliers.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
        grpCleaningOutliers.ExpansionHeight = 135

        ' Called after the expansion heights are set, since the layout depends on them.
        AdjustCleaningSectionHeights()

        'Based upon contents
        If Not UpdateStatisticsDisplay(connection) Then blnSuccess = False

        InitializeCleaningSectionControls = blnSuccess


    End Function


End Class
