' Builds a new experiment for the current project from this panel. It keeps one draft
' clsDPExperiment in m_Experiment, fills the processing and allocation controls from the database,
' and copies the user's choices into that draft. InitializeResources and UpdateContext load the
' lists and create the draft, and UpdateControlsToDefaults seeds the controls. The Create button
' validates the draft, turns targeted functions into real processing lists and passes the
' experiment to routing before switching to the dashboard. Cancel, a close request and leaving the
' panel all go through HandleCancel, which deletes a draft that was never submitted. Work flagged
' from other threads is done later by HandleTimer, and m_State decides which prompts, deletions
' and refreshes apply.
Partial Class ctlDPPanel_CreateExperiment
    Inherits ctlDPPanel


    '*************************************************************************************
    '' common tasks, such as loading processing lists and allocation sets, and verifying
    '' the validity of elements should go in here

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Public Overrides Function PanelReturnsToStack() As Boolean

        Return True
    End Function

    '-------------------------------------------------------------------------------------
    ' Called when leaving the panel. Ask the user whether to cancel the experiment
    '-------------------------------------------------------------------------------------
    Public Overrides Function ExitingCurrentPanel() As Boolean

        ' HandleCancel's result decides whether leaving goes ahead. If the user answers No to the
        ' cancel prompt, False is returned and the panel stays with its draft unchanged.
        If HandleCancel() Then
            Return True
        Else
            Return False
        End If

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Public Overrides Function InitializeResources(ByVal container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' m_InitializingResources stays True for the whole sequence. The Finally block lowers it,
        ' so it cannot stay set after an exception or an early Exit Try.
        m_InitializingResources = True

        Try

            ' Each step runs only if every earlier step succeeded. The first failure records its
            ' own message and leaves the Try, so errorMessage names exactly one step. For example,
            ' if the data allocations fail, the combo boxes, displays and context are never set
            ' up.
            If Not MyBase.InitializeResources(container, errorMessage, connection) Then
                success = False
                errorMessage = "Base failed."
                Exit Try
            End If

            If Not InitializeResources_DataGridView(dgvExperimentColumns, False, False) Then
                errorMessage = "dgvExperimentColumns failed."
                success = False
                Exit Try
            End If

            If Not InitializeResources_LoadProcessingLists(connection) Then
                errorMessage = "InitializeResources_LoadProcessingLists failed."
                success = False
                Exit Try
            End If

            If Not InitializeResources_DataAllocations(connection) Then
                errorMessage = "InitializeResources_DataAllocations failed."
                success = False
                Exit Try
            End If

            If Not InitializeResources_ComboBoxes() Then
                errorMessage = "InitializeResources_ComboBoxes failed."
                success = False
                Exit Try
            End If

            If Not UpdateProcessingDisplay(False, connection) Then
                errorMessage = "UpdateProcessingDisplay failed."
                success = False
                Exit Try
            End If

            If Not UpdateDataAllocationControls(connection) Then
                errorMessage = "UpdateAllocationControls failed."
                success = False
                Exit Try
            End If

            If Not UpdateExperimentActionsControls() Then
                errorMessage = "UpdateExperimentActionsControls failed."
                success = False
                Exit Try
            End If

            If Not UpdateContext(connection) Then
                errorMessage = "UpdateContext failed."
                success = False
                Exit Try
            End If


        Catch ex As Exception
            ' An unexpected exception replaces any step message with text built from the exception
            ' and this method.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
            success = False
        Finally
            m_InitializingResources = False
        End Try

        ' The failure is reported once here, however the Try ended.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
        Return success

    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Protected Function HandleCancel() As Boolean
        '---------------------------------------------------------------------------
        ' Notes:
        ' Clean up cache resources
        '---------------------------------------------------------------------------

        Dim success As Boolean = True

        ' Only states other than Unset, GeneratingExperiment and ExperimentSubmitted ask the user
        ' to confirm. In those three states the cleanup below runs without a prompt.
        If m_State <> ExperimentStateEnum.Unset AndAlso _
           m_State <> ExperimentStateEnum.GeneratingExperiment AndAlso
           m_State <> ExperimentStateEnum.ExperimentSubmitted Then

            Dim promptDlg As New frmDPPromptYesNo(frmDPPromptOk.DefaultCancelTitle("Create Experiment"), frmDPPromptOk.DefaultCancelDescription("Create Experiment"))
            ' Only an explicit No keeps the draft. Any other dialog result counts as agreement to
            ' cancel.
            If promptDlg.ShowDialog() = Windows.Forms.DialogResult.No Then
                success = False
            End If
        End If

        If success Then

            Me.Cursor = Cursors.WaitCursor
            Try

                Try

                    ' The statistics worker is stopped before the experiment it reports on is
                    ' deleted and released.
                    UpdateStatisticsThread_Stop()

                    If m_Experiment IsNot Nothing Then
                        ' A submitted experiment stays in storage and only a draft is deleted.
                        ' Either way the reference is dropped, so a later UpdateContext creates a
                        ' fresh draft.
                        If m_State <> ExperimentStateEnum.ExperimentSubmitted Then
                            m_Experiment.Storage_Delete()
                        End If
                        m_Experiment = Nothing
                    End If

                    ' Returning to Unset means a second cancel on the same panel goes through
                    ' without a prompt.
                    SetState(ExperimentStateEnum.Unset)

                Catch ex As Exception
                End Try

            Finally
                ' The wait cursor is always restored, even if cleanup threw.
                Me.Cursor = Cursors.Default
            End Try
        End If

        ' Returns True whenever the user agreed or no prompt was needed. Exceptions raised during
        ' cleanup are caught above and do not change this result.
        Return success
    End Function

    '-------------------------------------------------------------------------------------
    ' Handle looking for updates from other threads
    '-------------------------------------------------------------------------------------
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' The base class's timer work runs first and its result seeds success. Later steps can
        ' only lower it, and failMessage keeps the text of the last step that failed.
        Dim success As Boolean = MyBase.HandleTimer(connection)
        Dim failMessage As String = ""

        Try

            ' All timer work is skipped while the panel is hidden. The pending flags stay set and
            ' are acted on once the panel is visible again.
            If PanelIsVisible() Then
                '-----------------------------------------------------------
                ' Update the state controls if needed
                '-----------------------------------------------------------
                If m_PendingStateControlUpdate Then
                    ' UpdateStateControls sets m_PendingStateControlUpdate when it is called off
                    ' the main thread. Calling it here does the deferred enabling of the Create
                    ' button and clears the flag.
                    If Not UpdateStateControls() Then
                        success = False
                        failMessage = "UpdateStateControls failed."
                    End If
                End If

                '-----------------------------------------------------------
                ' Update the statistics plot if we are still active
                '-----------------------------------------------------------
                If m_State = ExperimentStateEnum.StatisticsReady Then
                    ' The statistics display is redrawn on every tick while the state is
                    ' StatisticsReady.
                    If Not UpdateStatisticsDisplay() Then
                        success = False
                        failMessage = "UpdateStatisticsDisplay failed."
                    End If
                End If

                '-----------------------------------------------------------
                ' Check if a request to update the statistics is pending
                '-----------------------------------------------------------
                If m_State = ExperimentStateEnum.UpdatingStatisticsPendingStop AndAlso
                   Not UpdateStatisticsThread_IsInUse() Then
                    ' A statistics request that is waiting for the previous worker to stop is sent
                    ' on the first tick where UpdateStatisticsThread_IsInUse reports the worker
                    ' free.
                    If Not RequestUpdateStatistics() Then
                        success = False
                        failMessage = "RequestUpdateStatistics failed."
                    End If
                End If

                '----------------------------------------------------------------
                ' Update data allocation values from the slider bar if we need to
                '----------------------------------------------------------------
                If m_DataAllocationValuesPending Then
                    ' Allocation values changed by the slider are applied on the tick, using the
                    ' timer's connection.
                    If Not UpdateDataAllocationDisplay(connection) Then
                        success = False
                        failMessage = "UpdateDataAllocationDisplay failed."
                    End If
                End If

                '----------------------------------------------------------------
                ' Check the processing list to see if it needs to be updated
                '----------------------------------------------------------------
                If m_ProcessingListRequiresUpdate Then
                    ' Passing onTimer True lets the experiment decide whether its list must be
                    ' refreshed. UpdateProcessingDisplay clears m_ProcessingListRequiresUpdate
                    ' only when the counts are available, so this call repeats every tick until
                    ' then.
                    If Not UpdateProcessingDisplay(True, connection) Then
                        success = False
                        failMessage = "UpdateProcessingDisplay failed."
                    End If
                End If

                '----------------------------------------------------------------
                ' Update our RAW to lanes cleaning status, if it is running
                '----------------------------------------------------------------
                If Me.prgCleaningProgress.Visible Then
                    ' The progress bar is visible only while cleaning is tracked. The returned
                    ' completion is multiplied by 100 for the bar, so 0.4 shows as 40.
                    Me.prgCleaningProgress.Value = 100 * Database_ProjectDataCleaningPercentComplete(m_Experiment.ProjectID, connection)
                End If

            End If

        Catch ex As Exception
            success = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        ' At most one fail message is produced per tick, carrying the last failure's text.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, failMessage)

        Return success

    End Function

    '-------------------------------------------------------------------------------------
    ' RequestCurrentDisplayClose is called when the user initiates an action to leave
    ' a panel. For createExperiment, we check if the user wants to cancel the experiment
    ' creation
    '-------------------------------------------------------------------------------------
    Public Overrides Sub RequestCurrentDisplayClose()

        ' Clicking the cancel button sends a close request through the same confirm-and-navigate
        ' path as the user pressing Cancel.
        btnCancel.PerformClick()

    End Sub

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Public Overrides Function RequestTab(tabNumber As Integer) As Boolean
        Dim success As Boolean = True

        Try

            ' Only tabs 0 and 1 can be selected. Any other number is ignored and the method still
            ' returns True.
            If tabNumber >= 0 AndAlso tabNumber < 2 Then
                tctCreateExperiment.SelectTab(tabNumber)
            End If

            If tabNumber = 0 Then
                tctCreateExperiment.SelectTab(0)
            End If

        Catch ex As Exception
            ' A failed selection returns False without producing a message.
            success = False
        End Try

        Return success
    End Function

    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' The base context update runs first. The panel-specific work below runs only while the
        ' panel is visible.
        Dim success As Boolean = MyBase.UpdateContext(connection)

        If PanelIsVisible() Then

            If Not Me.SetInfoBox(frmDPMain.InfoBoxIndexEnum.CreateExperiment, frmDPMain.InfoBoxLocationEnum.TopRight) Then
                success = False
            End If

            ' The draft is tied to the current project. It is recreated when there is none or when
            ' the project changed. For example, with a draft for project 5 and a current project
            ' of 7, CreateExperimentRecord deletes the project-5 draft unless it was submitted and
            ' builds one for 7. A project ID of 0 or less leaves any draft as it is.
            If CurrentProjectID > 0 Then

                If m_Experiment Is Nothing OrElse
                    m_Experiment.ProjectID <> CurrentProjectID Then

                    '----------------------------------------------
                    ' Create a new experiment for the project
                    '-----------------------------------------------
                    If Not CreateExperimentRecord(connection) Then
                        success = False
                    Else

                        ' The counts are refreshed only after a new draft was created, so the
                        ' labels reflect its defaults.
                        If Not UpdateProcessingDisplay(False, connection) Then
                            success = False
                        End If

                    End If

                End If

            End If

            ' The processing lists are reloaded on every visible context update, rebuilding both
            ' combo columns from the current database rows.
            If Not InitializeResources_LoadProcessingLists(connection) Then
                success = False
            End If

            '--------------------------------------------------------
            ' See if new data allocations have been created
            '--------------------------------------------------------
            If Not LoadDataAllocations(connection) Then
                success = False
            Else

                ' The allocation controls are rebuilt only after LoadDataAllocations succeeded.
                If Not UpdateDataAllocationControls(connection) Then
                    success = False
                End If

            End If

            ' A nonzero CurrentDataAllocationID is applied after the allocation reload above. A
            ' value of 0 leaves the current selection alone.
            If CurrentDataAllocationID <> 0 Then
                If Not SetDataAllocationID(CurrentDataAllocationID) Then
                    success = False
                End If
            End If

            ' The computer's default email is copied only into a draft whose address is empty, so
            ' an address already set is kept. The flag is cleared even when nothing was copied, so
            ' each request is handled once.
            If m_EmailSettingsBeingUpdated Then

                If MyComputerRecord() IsNot Nothing AndAlso
                   MyComputerRecord.Notification_DefaultEmail <> "" AndAlso
                   m_Experiment IsNot Nothing Then

                    If m_Experiment.NotificationEmail = "" Then
                        '-----------------------------------------
                        ' Update our default email address
                        '-----------------------------------------
                        txtEmail.Text = MyComputerRecord.Notification_DefaultEmail
                    End If
                End If

                m_EmailSettingsBeingUpdated = False

            End If

        End If

        ' The Create button state is refreshed on every call, whether or not the panel is visible.
        If Not UpdateStateControls() Then
            success = False
        End If

        Return success
    End Function


    '-------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------
    Public Overrides Function ReleaseResources() As Boolean

        Dim success As Boolean = MyBase.ReleaseResources()


        Try

            ' The statistics worker is stopped first. A failed stop lowers success but the release
            ' continues.
            If Not UpdateStatisticsThread_Stop() Then success = False

            '------------------------------------------------------------
            ' Release our datagridview columns
            '-------------------------------------------------------------
            If m_DataWrapper_ExperimentColumns IsNot Nothing Then
                ' The grid is detached before the wrapper is closed, so it no longer points at the
                ' closed data. The field is then cleared so a second release skips this block.
                dgvExperimentColumns.DataSource = Nothing
                m_DataWrapper_ExperimentColumns.Close()
                m_DataWrapper_ExperimentColumns = Nothing
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    '*************************************************************************************
    '' CREATE EXPERIMENT functions to create an experiment 

    '----------------------------------------------------------------------------------
    ' Create a new experiment record
    '----------------------------------------------------------------------------------
    Private Function CreateExperimentRecord(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' Any previous draft is deleted from storage through the given connection, unless it was
        ' already submitted.
        If m_Experiment IsNot Nothing Then
            If m_State <> ExperimentStateEnum.ExperimentSubmitted Then
                m_Experiment.Storage_Delete(, connection)
            End If
            m_Experiment = Nothing
        End If

        '-------------------------------------------------------------------------
        ' Create the new experiment record
        '-------------------------------------------------------------------------
        m_Experiment = New clsDPExperiment(CurrentProjectID, 0, 0, connection)

        ' Resetting the controls also writes the default processing list and levels into the new
        ' experiment through SetProcessingToDefault.
        If Not UpdateControlsToDefaults(connection) Then
            success = False
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Initiate the experiment
    '----------------------------------------------------------------------------------
    Private Sub btnCreateExperiment_Click(sender As Object, e As EventArgs) Handles btnCreateExperiment.Click

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        ' The busy cursor covers the whole handler. Each dialog path switches back to the default
        ' cursor before showing, and Finally restores it.
        Cursor = Cursors.WaitCursor
        Try
            ' A validation failure shows its own prompt and leaves success True, so it does not
            ' put the panel into InternalError.
            If Not HaveValidExperiment(errorMessage) Then
                Cursor = Cursors.Default
                Dim promptOkDlg As New frmDPPromptOk("Cannot Create Experiment", _
                                                     "The experiment could not be created." & _
                                                     vbCrLf & vbCrLf & _
                                                     errorMessage)
                promptOkDlg.ShowDialog()
                Exit Try
            End If

            If Not HaveRequiredFunctionality(errorMessage) Then
                Cursor = Cursors.Default
                Dim promptOkDlg As New frmDPPromptOk("Functionality Not Available", errorMessage)
                promptOkDlg.ShowDialog()
                Exit Try
            End If

            ' Targeted functions, held as negative IDs, are turned into real processing lists
            ' before the experiment is submitted.
            If Not CreateCustomProcessing() Then
                success = False
                errorMessage = "Could not create custom processing."
                Exit Try
            End If

            ' Moving the experiment to PendingRouting is what submits it. If this transition
            ' fails, the handler reports an error.
            If m_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.PendingRouting) Then

                ' If the engine is paused, the user is offered a resume. The experiment is
                ' submitted either way and waits until processing runs.
                If Not Engine_HaveActiveProcessing() Then
                    Cursor = Cursors.Default
                    Dim promptDlg As New frmDPPromptYesNo("Start Processing?",
                                                          "This experiment will not begin until processing is unpaused." & vbCrLf & vbCrLf &
                                                          "Would you like to start processing now?")

                    If promptDlg.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                        Engine_Resume()
                    End If

                    Cursor = Cursors.WaitCursor

                End If

                ' The Submitted state is set first so that no later cancel deletes the experiment.
                ' Its ID is read for the dashboard before the reference is cleared.
                SetState(ExperimentStateEnum.ExperimentSubmitted)

                ChangeDisplayOnReturn(PanelTypeEnum.ExperimentDashboard, Me.CurrentProjectID, m_Experiment.ID)

                ' Clearing the reference means the next context update on this panel starts a new
                ' draft.
                m_Experiment = Nothing

            Else
                success = False
                errorMessage = "Could not set state to Pending Routing."
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
        Finally
            Cursor = Cursors.Default
        End Try

        If Not success Then
            ' Only failures from processing, the state change or exceptions reach here. The panel
            ' enters InternalError and the error text is shown.
            SetState(ExperimentStateEnum.InternalError)

            Dim promptOkDlg As New frmDPPromptOk("Cannot Create Experiment",
                                                 "An error occurred. Please try again." & vbCrLf & vbCrLf &
                                                 errorMessage)
            promptOkDlg.ShowDialog()
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)

    End Sub

    '----------------------------------------------------------------------------------
    ' CANCEL button handler
    '----------------------------------------------------------------------------------
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' The panel navigates away, with Unset and zero IDs, only when HandleCancel agreed.
        ' Declining leaves everything as it was.
        If HandleCancel() Then
            ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
        End If

    End Sub

    '----------------------------------------------------------------------------------
    ' Text for experiment name box changed
    '----------------------------------------------------------------------------------
    Private Sub txtExperimentName_TextChanged(sender As Object, e As EventArgs) Handles txtExperimentName.TextChanged

        ' Each edit stores the name in the draft and re-evaluates the Create button. This also
        ' fires when UpdateControlsToDefaults writes the name.
        If m_Experiment IsNot Nothing Then
            m_Experiment.SetName(txtExperimentName.Text)
            UpdateStateControls()
        End If

    End Sub

    ''' <summary>
    ''' Replaces negative processing-list IDs, which stand for a single targeted processing
    ''' definition, with real list IDs. It does this for both the experiment and its experiment
    ''' column, and returns False if either lookup or save fails.
    ''' </summary>
    Private Function CreateCustomProcessing() As Boolean

        Dim success As Boolean = True

        '----------------------------------------------------------------------------------
        ' Create a custom processing list for our experiment if we are using a targeted
        ' function.
        '----------------------------------------------------------------------------------
        If m_Experiment.ProcessingListID < 0 Then
            ' Negating the stored ID gives the definition ID. For example, -17 becomes 17, and a
            ' returned list ID of 42 is saved to the experiment. A result of 0 or less fails.
            Dim processingListID As Integer = Database_ProcessingListIDForSingleProcessingDefID(-m_Experiment.ProcessingListID, True)
            If processingListID > 0 Then
                success = m_Experiment.SetProcessingListID(processingListID)
            Else
                success = False
            End If
        End If

        ' The experiment's columns are queried by experiment ID. An empty query string counts as
        ' failure.
        Dim sqlString As String = clsDPExperimentColumn.QueryStringForExperimentID(m_Experiment.ID)


        If sqlString <> "" Then
            Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
            If dataSet IsNot Nothing Then

                Try

                    '--------------------------------------------------------------------------------------
                    ' Load the first (and only) experiment column and see if it has a target processing 
                    ' function.
                    '--------------------------------------------------------------------------------------
                    Dim experimentColumn As New clsDPExperimentColumn(dataSet)

                    ' Only the row the data set is positioned on is read as the experiment's
                    ' column. A negative ID on it is resolved the same way as the experiment's
                    ' own.
                    If experimentColumn.ProcessingListID < 0 Then

                        Dim processingListID As Integer = Database_ProcessingListIDForSingleProcessingDefID(-experimentColumn.ProcessingListID, True)

                        If processingListID > 0 Then
                            If Not experimentColumn.SetProcessingListID(processingListID) Then success = False
                        Else
                            success = False
                        End If
                    End If

                Catch ex As Exception
                    success = False
                Finally
                    ' The data set is closed on both the success and the exception path.
                    dataSet.Close()
                    dataSet = Nothing
                End Try


            Else
                success = False
            End If
        Else
            success = False
        End If

        Return success

    End Function

    ''' <summary>
    ''' Only an actual change stores the new state and refreshes the Create button. Setting the same
    ''' value returns True without a refresh.
    ''' </summary>
    Private Function SetState(ByVal value As ExperimentStateEnum) As Boolean

        Dim success As Boolean = True

        If m_State <> value Then
            m_State = value
            success = UpdateStateControls()
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Reset the controls to their default values for a new experiment
    '----------------------------------------------------------------------------------
    Private Function UpdateControlsToDefaults(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' The three level combos get fixed starting selections. SetProcessingToDefault later
        ' copies them into the experiment through SetProcessingLevels.
        cboPreprocessingLevel.SelectedValue = Convert.ToInt32(4)
        cboNeuralLevel.SelectedValue = Convert.ToInt32(3)
        cboTemporalLevel.SelectedValue = Convert.ToInt32(2)

        rdoDefaultAllocation.Checked = True
        ' Minimum and Maximum are set before Value, so the starting value of 3 falls inside the 1
        ' to 5 range.
        tbAllocationSlider.Minimum = 1
        tbAllocationSlider.Maximum = 5
        tbAllocationSlider.Value = 3

        ' Writing the name fires TextChanged, which stores it back into the draft and refreshes
        ' the Create button.
        txtExperimentName.Text = m_Experiment.Name

        ' The processing default, the allocation default and the action controls are each
        ' attempted. A failure in one lowers success but does not skip the rest.
        If Not SetProcessingToDefault() Then
            success = False
        End If

        If Not SetDataAllocationToSelectedDefault(connection) Then
            success = False
        End If

        If Not UpdateExperimentActionsControls() Then
            success = False
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Enable the create button if the experiment is valid
    '----------------------------------------------------------------------------------
    Private Function UpdateStateControls() As Boolean

        Dim success As Boolean = True

        ' Controls are touched only on the main thread. Otherwise the flag hands the work to
        ' HandleTimer. The method always returns True.
        If IsMainThread(0) Then
            btnCreateExperiment.Enabled = HaveValidExperiment()
            m_PendingStateControlUpdate = False
        Else
            m_PendingStateControlUpdate = True
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Check that the experiment can be created
    '----------------------------------------------------------------------------------
    Private Function HaveValidExperiment(Optional ByRef errorMessage As String = "") As Boolean

        Dim success As Boolean = True

        ' The checks run in order and only the first failure's message is reported. For example,
        ' an empty name with zero networks reports only "Experiment name not set.".
        If m_Experiment Is Nothing Then
            success = False
            errorMessage = "Experiment object not found."
        ElseIf m_Experiment.Name = "" Then
            success = False
            errorMessage = "Experiment name not set."
        ElseIf m_Experiment.NeuralProcessingCount(Nothing) = 0 Then
            success = False
            errorMessage = "Selected processing filters do not include any neural networks."
        End If

        Return success

    End Function

    Private Function HaveRequiredFunctionality(ByRef errorMessage As String) As Boolean

        Dim success As Boolean = True

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Load the processing lists and targeted functions into the combo columns
    '----------------------------------------------------------------------------------
    Private Function InitializeResources_LoadProcessingLists(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim sqlString As String

        ' Both combo columns are rebuilt from scratch on each call. The grid column starts with a
        ' 0 "Default" entry, while the default combo holds only real lists.
        m_ProcessingComboForGrid = New clsNDComboColumn("ProcessingListID", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
        m_ProcessingComboForGrid.AddComboValue(0, "Default")

        m_ProcessingComboForDefault = New clsNDComboColumn("", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)

        sqlString = clsDPProcessingList.QueryStringForSelection()

        If sqlString <> "" Then
            Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
            If dataSet IsNot Nothing Then

                Try

                    ' Each row becomes a processing list whose positive ID and name are added to
                    ' both combos.
                    While Not dataSet.EOF()
                        Dim processingList As New clsDPProcessingList(dataSet)
                        m_ProcessingComboForDefault.AddComboValue(processingList.ID, processingList.Name)
                        m_ProcessingComboForGrid.AddComboValue(processingList.ID, processingList.Name)
                        dataSet.MoveNext()
                    End While

                Catch ex As Exception
                    success = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try

            End If
        Else
            success = False
        End If

        '----------------------------------------------------------------------------------
        ' Add the targeted functions to the grid's combo column
        '----------------------------------------------------------------------------------
        If success Then

            ' Definitions are read only if the lists loaded without error.
            sqlString = clsDPProcessingDefinition.QueryStringForSelection()

            If sqlString <> "" Then
                Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
                If dataSet IsNot Nothing Then

                    Try

                        While Not dataSet.EOF()
                            Dim processingDefinition As New clsDPProcessingDefinition(dataSet)
                            ' Only function definitions that are not internal support are offered.
                            ' Each is stored under its negated ID, so definition 12 appears as
                            ' -12. This keeps it from colliding with positive list IDs and lets
                            ' CreateCustomProcessing recognise it.
                            If processingDefinition.IsFunction AndAlso
                               processingDefinition.ProcessingType <> clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support Then
                                m_ProcessingComboForGrid.AddComboValue(-processingDefinition.ID, "(Targeted) " & processingDefinition.FullName & " only")
                            End If
                            dataSet.MoveNext()
                        End While

                    Catch ex As Exception
                        success = False
                    Finally
                        dataSet.Close()
                        dataSet = Nothing
                    End Try

                End If
            Else
                success = False
            End If

        End If

        ' The combo box is bound even after a failed query, with whatever values were added.
        If Not m_ProcessingComboForDefault.InitializeComboBox(cboProcessingList) Then
            success = False
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Copy the selected processing levels to the experiment
    '----------------------------------------------------------------------------------
    Private Function SetProcessingLevels(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim openedConnection As Boolean = False

        ' A connection is opened only if none was given. openedConnection records whether this
        ' call opened it, so Finally closes only a connection opened here.
        If Database_OpenConnectionIfNeeded(connection, openedConnection, True, True, "", 0) Then

            Try

                If m_Experiment IsNot Nothing Then

                    m_Experiment.SetNeuralProcessingLevel(CType(cboNeuralLevel.SelectedValue, clsDPExperiment.NeuralProcessingLevelEnum), connection)
                    m_Experiment.SetPreprocessingLevel(CType(cboPreprocessingLevel.SelectedValue, clsDPExperiment.PreprocessingLevelEnum), connection)

                    ' The temporal level is taken from its combo only for a prediction experiment.
                    ' Otherwise it is forced to None whatever the combo shows.
                    If m_Experiment.IsPrediction(connection) Then
                        m_Experiment.SetTemporalProcessingLevel(CType(cboTemporalLevel.SelectedValue, clsDPExperiment.TemporalProcessingLevelEnum), connection)
                    Else
                        m_Experiment.SetTemporalProcessingLevel(clsDPExperiment.TemporalProcessingLevelEnum.None, connection)
                    End If

                    ' The counts are refreshed after the levels change, because the levels feed
                    ' the preprocessing and network counts.
                    UpdateProcessingDisplay(False, connection)

                Else
                    success = False
                End If

            Catch ex As Exception
                success = False
            Finally
                Database_CloseConnectionIfNeeded(connection, openedConnection, True)
            End Try

        Else
            success = False
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Select the default processing list for the experiment's project type
    '----------------------------------------------------------------------------------
    Private Function SetProcessingToDefault(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try

            ' A draft with a set project type is required. Otherwise the method fails without
            ' touching the controls.
            If m_Experiment IsNot Nothing AndAlso
               m_Experiment.ProjectType(Nothing) <> clsDPProject.ProjectTypeEnum.Unset Then

                Dim defaultType As clsDPProcessingList.DefaultTypeEnum = clsDPProcessingList.DefaultTypeEnum.NonTemporal

                ' Prediction experiments get the Temporal default list and all others get
                ' NonTemporal.
                If m_Experiment IsNot Nothing AndAlso m_Experiment.IsPrediction(connection) Then
                    defaultType = clsDPProcessingList.DefaultTypeEnum.Temporal
                End If

                ' The database default is converted with CInt and applied through
                ' SetProcessingListID, which updates the combo, the current ID and the experiment
                ' together.
                success = SetProcessingListID(CInt(Database_ProcessingListIDForDefaultProcessing(defaultType, connection)), connection)

            Else
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        If success Then
            ' The levels are applied only after the list was set successfully, and their result
            ' does not change success.
            SetProcessingLevels(connection)
        End If

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Set the processing list of the experiment
    '----------------------------------------------------------------------------------
    Private Function SetProcessingListID(ByVal id As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try

            ' The combo, CurrentProcessingListID and the experiment all receive the same id, then
            ' the display is refreshed. A missing draft throws here and is returned as failure.
            cboProcessingList.SelectedValue = id
            CurrentProcessingListID = id

            If Not m_Experiment.SetProcessingListID(id, connection) Then
                success = False
            End If

            If Not UpdateProcessingDisplay(False, connection) Then
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    '----------------------------------------------------------------------------------
    ' Update the processing level controls and the function and network counts
    '----------------------------------------------------------------------------------
    Private Function UpdateProcessingDisplay(Optional ByVal onTimer As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' Temporal controls are enabled only for a prediction experiment. Otherwise they are
        ' disabled and the combo is reset to 1.
        If m_Experiment IsNot Nothing AndAlso m_Experiment.IsPrediction(connection) Then
            lblTemporalLevel.Enabled = True
            cboTemporalLevel.Enabled = True
        Else
            lblTemporalLevel.Enabled = False
            cboTemporalLevel.Enabled = False
            cboTemporalLevel.SelectedValue = Convert.ToInt32(1)
        End If

        If m_Experiment IsNot Nothing Then

            ' A pending list update or a negative count hides the counts and shows the
            ' requires-update label. m_ProcessingListRequiresUpdate is then set so HandleTimer
            ' calls again with onTimer True.
            If m_Experiment.ProcessingListRequiresUpdate(onTimer, connection) OrElse
               m_Experiment.PreprocessingCount(connection) < 0 OrElse
               m_Experiment.NeuralProcessingCount(connection) < 0 Then

                m_ProcessingListRequiresUpdate = True
                lblProcessingListRequriresUpdate.Visible = True
                lblFunctionCount.Visible = False
                lblFunctionCountMax.Visible = False
                lblFunctionCountLabel.Visible = False
                lblNetworkCount.Visible = False
                lblNetworkCountMax.Visible = False
                lblNetworkCountLabel.Visible = False

            Else

                m_ProcessingListRequiresUpdate = False
                lblProcessingListRequriresUpdate.Visible = False
                lblFunctionCount.Visible = True
                lblFunctionCountMax.Visible = True
                lblFunctionCountLabel.Visible = True
                lblNetworkCount.Visible = True
                lblNetworkCountMax.Visible = True
                lblNetworkCountLabel.Visible = True

                ' Each count is shown beside its maximum. For example, 3 of 10 networks displays
                ' as "3" and "/ 10".
                lblFunctionCount.Text = CStr(m_Experiment.PreprocessingCount(connection))
                lblFunctionCountMax.Text = "/ " & CStr(m_Experiment.PreprocessingAvailableCount(connection))
                lblNetworkCount.Text = CStr(m_Experiment.NeuralProcessingCount(connection))
                lblNetworkCountMax.Text = "/ " & CStr(m_Experiment.NeuralProcessingAvailableCount(connection))

            End If

        Else

            ' Without a draft, both counts show zero over totals read from the database. False in
            ' the first argument gives the function maximum and True gives the network maximum.
            m_ProcessingListRequiresUpdate = False
            lblProcessingListRequriresUpdate.Visible = False
            lblFunctionCount.Visible = True
            lblFunctionCountMax.Visible = True
            lblFunctionCountLabel.Visible = True
            lblNetworkCount.Visible = True
            lblNetworkCountMax.Visible = True
            lblNetworkCountLabel.Visible = True

            lblFunctionCount.Text = "0"
            lblFunctionCountMax.Text = "/ " & CStr(Database_ProcessingDefinitionCountOfType(False, True, connection))
            lblNetworkCount.Text = "0"
            lblNetworkCountMax.Text = "/ " & CStr(Database_ProcessingDefinitionCountOfType(True, True, connection))

        End If

        ' success is never lowered in this method, so it always returns True.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)

        Return success

    End Function

End Class
