' Keeps the experiment dashboard's in-memory search tree in step with the task records in the
' database, and drives the experiment settings tab. Thread_UpdateSearchTree runs on a worker
' thread, opens a connection and calls UpdateInternalSearchTree. That method reads the
' experiment's base tasks and hands each one to UpdateInternalSearchTreeNode, which adds or
' updates its node and recurses through each task's children under m_InternalSearchTreeBaseNode.
' Progress goes to m_UpdateSearchTree_PercentComplete and the finish time to
' m_LastInternalSearchTreeUpdate; m_LocateID marks a task the tree is expected to contain. The
' settings half copies experiment values into controls, writes user edits straight back to
' m_Experiment, and keeps the three expandable group boxes laid out so that one expanded box fills
' the free space.
Imports System.Diagnostics.Eventing.Reader
Imports System.Threading
Imports System.Windows.Forms.DataVisualization.Charting
Imports NSAutoClosingMessageBox


Partial Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel


    ''' <summary>
    ''' Worker-thread entry point. success stays True until a step fails, and only the first failure
    ''' sets resultMessage. HandleThreadExit is in the outer Finally, so the controller is marked
    ''' finished even if a step throws or the connection cannot be opened.
    ''' </summary>
    Private Sub Thread_UpdateSearchTree(ByVal threadController As clsDPThreadController)
        Dim success As Boolean = True
        Dim resultMessage As String = ""

        ' NOTE:  This handles entering the thread, and then makes sure we mark it as completed on the way back out
        If (threadController.HandleThreadEntry()) Then
            Try
                Dim connection As clsDPDatabaseConnectionWrapper
                Dim doneWithConnection As Boolean

                Try
                    ' Load our status so our controller knows what's going on if we interrupt in the middle.
                    threadController.SetStatusText("Update Search Tree", "", clsDPThreadController.StateEnum.Running)

                    connection = Nothing
                    doneWithConnection = False

                    ' Get the connection and signal that we are done with it.
                    If Not (Database_OpenConnectionIfNeeded(connection, doneWithConnection, True, True, "", 0)) Then
                        success = False
                        resultMessage = "Could not get connection."
                        Exit Try
                    End If

                    Try
                        success = UpdateInternalSearchTree(threadController, connection)
                    Catch ex As System.Exception
                        success = False
                        resultMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "connection", "")
                    Finally
                        ' Runs in Finally so the connection is released even when the tree update
                        ' throws. It receives the doneWithConnection flag from the open call.
                        Database_CloseConnectionIfNeeded(connection, doneWithConnection, True)
                    End Try
                Catch ex As System.Exception
                    success = False
                    resultMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "", "")
                End Try
            Finally
                ' A failed exit is reported only when nothing failed earlier, so an earlier and
                ' more specific error message is not overwritten.
                If (Not threadController.HandleThreadExit()) AndAlso (success) Then
                    success = False
                    resultMessage = "HandleThreadExit failed."
                End If
            End Try
        Else
            success = False
            resultMessage = "HandleThreadEntry failed."
        End If

        ' Passes success OrElse StopRequested. A run cut short by a stop request makes
        ' UpdateInternalSearchTree return False, and this keeps that from being reported as a
        ' failure.
        General_GenerateFailMessage(success OrElse threadController.StopRequested, Reflection.MethodBase.GetCurrentMethod(), resultMessage, "")
    End Sub


    ''' <summary>
    ''' Reads the base tasks for m_Experiment and passes each one to UpdateInternalSearchTreeNode
    ''' under m_InternalSearchTreeBaseNode. Returns False when the query string is empty, the data
    ''' set is Nothing, a stop is requested, or any node update fails. If m_LocateID was not
    ''' reached, it then tries to attach that task's chain.
    ''' </summary>
    Protected Function UpdateInternalSearchTree(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim querystring As String

        ' The progress fraction is reset before any database work, so readers see 0 until the
        ' first base task finishes.
        m_UpdateSearchTree_PercentComplete = 0.0

        Trace.TraceInformation(Now & ": TREE: UpdateInternalSearchTree Starting On " & ThreadName(0))

        querystring = clsDPTask.QueryStringForSearchTreeBase(m_Experiment.ID)

        ' First, find our LATEST base task.
        If (querystring <> "") Then
            Dim dataSetWrapper As clsDPDataSetWrapper

            dataSetWrapper = g_DBAccess.GetDataSetWrapper(querystring, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly, 30, True, False)

            If (dataSetWrapper IsNot Nothing) Then
                Dim currentTask As clsDPTask
                Dim maxTask As Integer
                Dim currentTaskIndex As Integer = 0
                Dim hadUpdate As Boolean = False
                Dim locatedLocateID As Boolean = False

                ' The base query uses the NotForwardOnly lock type and reads RecordCount up front,
                ' to use as the progress divisor. With zero records the loop never runs, so no
                ' division by zero happens.
                maxTask = dataSetWrapper.RecordCount

                ' The loop stops at the first failure or stop request, and the remaining base
                ' tasks are skipped.
                Do Until (dataSetWrapper.EOF) OrElse (Not success)
                    If (threadController.StopRequested) Then
                        success = False
                        Exit Do
                    End If

                    currentTask = New clsDPTask(dataSetWrapper)

                    success = UpdateInternalSearchTreeNode(m_InternalSearchTreeBaseNode, currentTask, hadUpdate, threadController, connection, locatedLocateID)

                    currentTaskIndex += 1

                    ' Integer / Integer gives a Double in VB. Example: with 4 base tasks, after
                    ' the second one the progress is 2 / 4 = 0.5.
                    m_UpdateSearchTree_PercentComplete = currentTaskIndex / maxTask

                    ' Resources are released after each task's subtree is built, because the task
                    ' object is not used again.
                    currentTask.ReleaseResources()

                    dataSetWrapper.MoveNext()
                Loop

                ' Runs when a locate target was set but no task visited above matched it. The loop
                ' walks from m_LocateID through SourceTaskID links, at most 10 lookups counted by
                ' locateIDQueryString, and logs each step. Example: 57 has source 40, and 40 has
                ' source 0; the walk stops with locateTask = task 40. Task 40 is then added, which
                ' recurses down toward 57.
                If (success) AndAlso (m_LocateID > 0) AndAlso Not (locatedLocateID) Then
                    Dim locateIDQueryString As Integer
                    Dim reasonText As String
                    Dim locateTask As clsDPTask = Nothing
                    Dim currentLocateID As Long

                    reasonText = "Locate ID not found, walking back"

                    currentLocateID = m_LocateID

                    locateIDQueryString = 0
                    ' The walk stops on a non-positive ID, so a chain that ends at a raw-input
                    ' column (negative ID) or at 0 is not followed further.
                    Do While (currentLocateID > 0) AndAlso (locateIDQueryString < 10)
                        locateTask = Database_TaskForID(currentLocateID, connection)

                        If (locateTask IsNot Nothing) Then
                            reasonText = reasonText & " - Task #" & currentLocateID & ": " & locateTask.DisplayName(Nothing)
                            currentLocateID = locateTask.SourceTaskID
                        Else
                            reasonText = reasonText & " - Task #" & currentLocateID & ": NOT FOUND"
                            currentLocateID = 0
                        End If

                        locateIDQueryString += 1
                    Loop

                    GenerateMessage(reasonText, clsDPMessage.MessageSeverity.Severity_Debug_Error, True)

                    If (locateTask IsNot Nothing) Then
                        ' The return value is ignored, so a failure here does not change this
                        ' method's result.
                        UpdateInternalSearchTreeNode(m_InternalSearchTreeBaseNode, locateTask, hadUpdate, threadController, connection, locatedLocateID)
                    End If
                End If

                ' The timestamp moves only when the tree actually changed and the whole pass
                ' succeeded.
                If (hadUpdate) Then
                    If (success) Then
                        Trace.TraceInformation(Now & ": TREE: m_LastInternalSearchTreeUpdate=Now on " & ThreadName(0))
                        m_LastInternalSearchTreeUpdate = Now
                    End If
                End If
            Else
                success = False
            End If
        Else
            success = False
        End If

        Return success
    End Function


    ''' <summary>
    ''' Recursive builder for one task. If SourceTaskID &lt;= 0, the task hangs under a synthetic
    ''' source node with that ID, created on first use. The method then climbs the ancestors to
    ''' reject a repeat ID, creates or updates the task's node, queries its children and recurses
    ''' into each. The first False ends processing all the way up the call chain.
    ''' </summary>
    Protected Function UpdateInternalSearchTreeNode(ByVal parentNode As SearchTreeNode, ByVal task As clsDPTask, ByRef hadUpdate As Boolean, ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef locatedLocateID As Boolean = False) As Boolean
        Dim success As Boolean = True
        Dim taskName As String
        Dim node As SearchTreeNode

        ' The flag is set before the stop check and passed ByRef through every recursion, so a
        ' match anywhere in the walk is visible to UpdateInternalSearchTree.
        If (m_LocateID > 0) AndAlso (m_LocateID = task.ID) Then
            locatedLocateID = True
        End If

        If (threadController.StopRequested) Then
            success = False
        Else
            ' A source ID of 0 groups tasks under a "Base Task" node. A negative ID names an
            ' experiment column whose ID is its absolute value. Example: SourceTaskID -12 looks up
            ' column 12.
            If (task.SourceTaskID <= 0) Then
                node = parentNode.NodeForID(task.SourceTaskID)

                If (node Is Nothing) Then
                    Dim sourceTaskName As String = "Base Task"
                    Dim score As Double = 0.0
                    Dim scoreBasisString As String = ""

                    If (task.SourceTaskID < 0) Then
                        Dim experimentColumn As clsDPExperimentColumn

                        experimentColumn = Database_ExperimentColumnForID(-task.SourceTaskID, connection)

                        If (experimentColumn IsNot Nothing) Then
                            ' The label shows the column's score to three decimals and marks it as
                            ' a raw input; the same score becomes the node's importance.
                            sourceTaskName = experimentColumn.DisplayName & " (" & experimentColumn.Score("", 0, 0, Nothing).ToString("F3") & ", Raw Input)"
                            score = experimentColumn.Score("", 0, 0, Nothing)
                            scoreBasisString = experimentColumn.ScoreBasisString
                        End If
                    End If

                    ' Synthetic source nodes are always created as Completed and with False for
                    ' the last flag, whatever the tasks under them.
                    node = New SearchTreeNode(task.SourceTaskID, sourceTaskName, score, clsDPTask.TaskStateEnum.Completed, False)
                    parentNode.AddChild(node)

                    hadUpdate = True
                End If

                ' Make all additions to this node.
                parentNode = node
            End If

            ' Now, fill in the details for our node.
            taskName = task.DisplayName(Nothing) & " (" & task.RawImportance.ToString("F3") & ", " & task.ImprovementDeclineDescription & ")"

            ' Climbs ParentNode links from the intended parent up to the root. If an ancestor
            ' already has this task's ID, the task would be its own ancestor; success becomes
            ' False, and that ends the whole update.
            node = parentNode
            ' Climb back up the tree, make sure it isn't already in here.
            Do Until (node Is Nothing) OrElse (Not success)
                If (node.ID = task.ID) Then
                    success = False
                Else
                    node = node.ParentNode
                End If
            Loop

            ' If success, either update the node, or create the node.
            If (success) Then
                Dim testNode As SearchTreeNode

                ' The existing node is looked up by ID under the parent, so a task seen again on a
                ' later refresh is updated instead of duplicated.
                testNode = parentNode.NodeForID(task.ID)

                If (testNode Is Nothing) Then
                    ' This node does not yet exist. Create it.
                    node = New SearchTreeNode(task.ID, taskName, task.RawImportance, task.TaskState, task.IsModel(connection))
                    parentNode.AddChild(node)
                    hadUpdate = True
                Else
                    ' This node does exist. Update it.
                    If (testNode.Name <> taskName) OrElse (testNode.Importance <> task.RawImportance) Then
                        testNode.Name = taskName
                        testNode.Importance = task.RawImportance
                        testNode.TaskState = task.TaskState

                        parentNode.SortNodes()
                        hadUpdate = True
                    End If

                    ' node now points at the existing entry, so the children below attach to it.
                    node = testNode
                End If

                ' Finally, add and update the children.
                Dim querystring As String = clsDPTask.QueryStringForSearchTreeChildren(m_Experiment.ID, task.ID)

                If (querystring <> "") Then

                    ' This query is only walked forward; unlike the base query, it needs no
                    ' RecordCount.
                    Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(querystring, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

                    If (dataSetWrapper IsNot Nothing) Then
                        Dim currentTask As clsDPTask

                        ' Each child recurses with node as its parent, so recursion depth equals
                        ' the depth of the task tree. An empty query string or a Nothing data set
                        ' fails this node.
                        Do Until (dataSetWrapper.EOF) OrElse (Not success)
                            currentTask = New clsDPTask(dataSetWrapper)

                            success = UpdateInternalSearchTreeNode(node, currentTask, hadUpdate, threadController, connection, locatedLocateID)
                            currentTask.ReleaseResources()

                            dataSetWrapper.MoveNext()
                        Loop
                    Else
                        success = False
                    End If
                Else
                    success = False
                End If
            End If
        End If

        Return success
    End Function


    ''' <summary>
    ''' Fills the settings tab from m_Experiment, or blanks and disables its fields when there is
    ''' none. A failure in the actions or data-allocation update makes the result False, but the
    ''' remaining fields are still filled.
    ''' </summary>
    Private Function UpdateSettingsTab() As Boolean
        Dim success As Boolean = True
        Dim connection As clsDPDatabaseConnectionWrapper

        If (m_Experiment IsNot Nothing) Then
            txtExperimentName.Text = m_Experiment.Name
            txtExperimentName.Enabled = True

            ' The flag is recalculated on every refresh, so it reflects the experiment's current
            ' state.
            m_ProcessingListRequiresUpdate = m_Experiment.ProcessingListRequiresUpdate(False, Nothing)
            lblProcessingList.Text = m_Experiment.ProcessingDescription(Nothing)

            ' Actions.
            If Not (UpdateExperimentActionsControls()) Then
                success = False
            End If

            ' Data Allocation
            connection = Nothing
            If Not (UpdateDataAllocationDisplay(connection)) Then
                success = False
            End If

            ' Notes.
            txtEmail.Text = m_Experiment.NotificationEmail
            lblEmail.Enabled = True
            txtEmail.Enabled = True

        Else
            txtExperimentName.Text = ""
            txtExperimentName.Enabled = False

            lblProcessingList.Text = "" ' You have to be on a processing list to use the experiment dashboard.

            lblEmail.Enabled = False
            txtEmail.Enabled = False

            ' With no experiment there is nothing pending, so the flag is cleared.
            m_ProcessingListRequiresUpdate = False
        End If

        Return success
    End Function


    ''' <summary>
    ''' Shows the experiment's data allocation: the row counts, the training, cross-validation and
    ''' testing split, and the charts. Returns False only when there is no experiment. A missing
    ''' allocation hides the group box and still returns True.
    ''' </summary>
    Private Function UpdateDataAllocationDisplay(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If (m_Experiment IsNot Nothing) Then

            ' Check for the real allocation first.
            If (m_Experiment.DataAllocationID > 0) Then
                Dim dataAllocation As clsDPDataAllocation = m_Experiment.DataAllocation(connection)

                If (dataAllocation IsNot Nothing) Then

                    ' The totals are loaded into the allocation first, so the labels and charts
                    ' filled below use current row counts.
                    dataAllocation.SetTotalRows(m_Experiment.TotalProjectRows(connection, False, False), m_Experiment.TotalExperimentRows(connection, False), m_Experiment.ExperimentDataFirstRow(connection, False))

                    ' With no experiment rows yet, the allocation is shown as pending, and
                    ' m_DataAllocationRequiresUpdate is set so a later refresh can fill it in.
                    If (m_Experiment.TotalExperimentRows(connection, False) <= 0) Then
                        lblDataAllocationPending.Visible = True
                        lblTotalRows.Text = ""
                        m_DataAllocationRequiresUpdate = True
                    Else
                        lblDataAllocationPending.Visible = False
                        lblTotalRows.Text = m_Experiment.TotalExperimentRows(Nothing, False) & " rows"
                        m_DataAllocationRequiresUpdate = False
                    End If

                    lblAllocationType.Text = dataAllocation.DataAllocationTypeText
                    lblAllocationInfo.Text = dataAllocation.DataAllocationInfo
                    lblDataSequence.Text = dataAllocation.DataSequenceInfo

                    lblTraining.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, clsDPDataAllocation.DataSetTypeEnum.Training)
                    lblTrainingPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, clsDPDataAllocation.DataSetTypeEnum.Training)
                    lblTrainingRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, clsDPDataAllocation.DataSetTypeEnum.Training)
                    lblCrossVal.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, clsDPDataAllocation.DataSetTypeEnum.CrossValidation)
                    lblCrossValPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, clsDPDataAllocation.DataSetTypeEnum.CrossValidation)
                    lblCrossValRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, clsDPDataAllocation.DataSetTypeEnum.CrossValidation)
                    lblTesting.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, clsDPDataAllocation.DataSetTypeEnum.Testing)
                    lblTestingPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, clsDPDataAllocation.DataSetTypeEnum.Testing)
                    lblTestingRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, clsDPDataAllocation.DataSetTypeEnum.Testing)

                    dataAllocation.DisplayAllocationChart(chtSegmentationPieChart, chtLeaveNOutBarChart)

                    ' The set-aside and project-total rows appear only when the experiment uses
                    ' some, but not all, of the project rows. Example: project 1000 and experiment
                    ' 800 show "200 rows" set aside and a total of "1000 rows".
                    If ((m_Experiment.TotalExperimentRows(connection, False) > 0) AndAlso (m_Experiment.TotalExperimentRows(connection, False) < m_Experiment.TotalProjectRows(connection, False, False))) Then
                        lblSetAside.Visible = True
                        lblSetAsideRows.Visible = True
                        lblSetAsideRows.Text = (m_Experiment.TotalProjectRows(connection, False, False) - m_Experiment.TotalExperimentRows(connection, False)) & " rows"

                        lblUnderline2.Visible = True
                        lblProjectTotal.Visible = True
                        lblProjectTotalRows.Visible = True
                        lblProjectTotalRows.Text = m_Experiment.TotalProjectRows(connection, False, False) & " rows"
                    Else
                        lblSetAside.Visible = False
                        lblSetAsideRows.Visible = False
                        lblUnderline2.Visible = False
                        lblProjectTotal.Visible = False
                        lblProjectTotalRows.Visible = False
                    End If

                Else
                    grpDataAllocationDisplay.Visible = False
                End If
            Else
                grpDataAllocationDisplay.Visible = False
            End If
        Else
            success = False
        End If

        Return success
    End Function


    ''' <summary>
    ''' An empty name is rejected by putting the stored name back. Setting Text raises this event
    ''' again, but then the names match and nothing more happens.
    ''' </summary>
    Private Sub txtExperimentName_TextChanged(sender As Object, e As EventArgs) Handles txtExperimentName.TextChanged
        If (m_Experiment IsNot Nothing) Then
            If (m_Experiment.Name <> txtExperimentName.Text) Then
                If (txtExperimentName.Text = "") Then
                    txtExperimentName.Text = m_Experiment.Name
                Else
                    m_Experiment.SetName(txtExperimentName.Text, Nothing)
                End If
            End If
        End If
    End Sub


    Private Sub btnViewRawInputs_Click(sender As Object, e As EventArgs) Handles btnViewRawInputs.Click
        ChangeDisplay(PanelTypeEnum.ViewColumns, 0, 0, 0)
    End Sub


    ''' <summary>
    ''' Needs two confirmations. The experiment is marked Deleted before its tasks are paused. The
    ''' pause and the return to the project dashboard happen only if that state change succeeds.
    ''' </summary>
    Private Sub btnDeleteExperiment_Click(sender As Object, e As EventArgs) Handles btnDeleteExperiment.Click
        Dim frmPrompt As New frmDPPromptYesNo("Delete Experiment?", "Are you sure you want to delete this experiment? ALL models and research associated with this experiment will be lost.")

        If (frmPrompt.ShowDialog() = DialogResult.Yes) Then
            frmPrompt = New frmDPPromptYesNo("Are you sure?", "Are you really sure you want to delete this experiment?")
            If (frmPrompt.ShowDialog() = DialogResult.Yes) Then
                Me.Cursor = Cursors.WaitCursor
                Try
                    ' This is process of deleting a experiment.

                    ' Mark it deleted so that nothing else touches it.
                    If (m_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.Deleted, Nothing, False, #12/30/1899#)) Then
                        ' OK, pause all of this experiment's tasks.
                        Database_PauseOrResumeTasksForExperimentID(m_Experiment.ID, True, Nothing)

                        ' Set us back to the project.
                        ChangeDisplay(PanelTypeEnum.ProjectDashboard, CurrentProjectID, 0, 0)
                    End If

                Catch ex As System.Exception
                    ' Exceptions are reported, not rethrown, and the Finally always restores the
                    ' cursor.
                    General_GenerateFailMessage(False, Reflection.MethodBase.GetCurrentMethod(), clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "", ""), "")
                Finally
                    Cursor = Cursors.Default
                End Try
            End If
        End If
    End Sub

    Private Sub lblProcessingList_Click(sender As Object, e As EventArgs) Handles lblProcessingList.Click
        If (m_Experiment IsNot Nothing) Then
            ' The current processing list is set before the panel switch.
            CurrentProcessingListID = m_Experiment.ProcessingListID

            ChangeDisplay(PanelTypeEnum.ManageProcessingLists, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Every text change is written to the experiment immediately; there is no separate save step.
    ''' </summary>
    Private Sub txtEmail_TextChanged(sender As Object, e As EventArgs) Handles txtEmail.TextChanged
        If (m_Experiment IsNot Nothing) Then
            m_Experiment.SetNotificationEmail(txtEmail.Text, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Accordion behaviour: when Actions expands, the other two boxes collapse. The
    ''' m_UpdatingSettingsSectionHeights guard stops the size changes made by
    ''' AdjustSettingsSectionHeights from re-entering this handler.
    ''' </summary>
    Private Sub grpActions_SizeChanged(sender As Object, e As EventArgs) Handles grpActions.SizeChanged
        If (Not m_UpdatingSettingsSectionHeights) Then
            If (grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                If (grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If

                If (grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If
            End If

            AdjustSettingsSectionHeights()
        End If
    End Sub

    ''' <summary>
    ''' Same accordion rule as the Actions handler, with Priorities as the box that stays open.
    ''' </summary>
    Private Sub grpPriorities_SizeChanged(sender As Object, e As EventArgs) Handles grpPriorities.SizeChanged
        If (Not m_UpdatingSettingsSectionHeights) Then
            If (grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                If (grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If

                If (grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If
            End If


            AdjustSettingsSectionHeights()
        End If
    End Sub

    ''' <summary>
    ''' Same accordion rule, with Notes as the box that stays open.
    ''' </summary>
    Private Sub grpNotes_SizeChanged(sender As Object, e As EventArgs) Handles grpNotes.SizeChanged
        If (Not m_UpdatingSettingsSectionHeights) Then
            If (grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                If (grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If

                If (grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded) Then
                    grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                End If
            End If

            AdjustSettingsSectionHeights()
        End If
    End Sub

    ''' <summary>
    ''' Lays out the three boxes with 7-pixel gaps, anchored to the top of the delete button.
    ''' Actions wins over Priorities, which wins over Notes. The expanded box stretches to fill the
    ''' space. Example: button Top 500 and Notes height 30 give Notes Top 463; with Priorities
    ''' height 30, Priorities Top is 426; with Actions Top 10, Actions Height is 409.
    ''' </summary>
    Private Sub AdjustSettingsSectionHeights()
        Dim showActions As Boolean
        Dim showPriorities As Boolean
        Dim showNotes As Boolean

        ' The flag is raised first, because the state and height changes below fire the
        ' SizeChanged handlers. It is cleared in Finally, even after a swallowed exception.
        m_UpdatingSettingsSectionHeights = True

        Try
            showActions = (grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded)
            showPriorities = (grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded)
            showNotes = (grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded)

            ' The email field and its label belong to the Actions box, so they show and hide with
            ' it.
            lblProcessingListLabel.Visible = showActions
            lblProcessingList.Visible = showActions
            lblAdjustExperiment.Visible = showActions
            cboAdjustExperiment.Visible = showActions
            lblHaltExperiment.Visible = showActions
            cboHaltExperiment.Visible = showActions
            txtEmail.Visible = showActions
            lblEmail.Visible = showActions

            lblEvolveParametersPriority.Visible = showPriorities
            cboEvolveParametersPriority.Visible = showPriorities
            lblEvolveTopologyPriority.Visible = showPriorities
            cboEvolveTopologyPriority.Visible = showPriorities

            rtbNotes.Visible = showNotes

            If (showActions) Then
                grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed

                grpNotes.Top = btnDeleteExperiment.Top - grpNotes.Height - 7
                grpPriorities.Top = grpNotes.Top - grpPriorities.Height - 7
                grpActions.Height = grpPriorities.Top - grpActions.Top - 7
                ' The stretched height is stored as ExpansionHeight.
                grpActions.ExpansionHeight = grpActions.Height
            ElseIf (showPriorities) Then
                grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                grpNotes.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed

                grpNotes.Top = btnDeleteExperiment.Top - grpNotes.Height - 7
                grpPriorities.Top = grpActions.Bottom + 7
                grpPriorities.Height = grpNotes.Top - grpPriorities.Top - 7
                grpPriorities.ExpansionHeight = grpPriorities.Height
            ElseIf (showNotes) Then
                grpActions.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
                grpPriorities.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed

                grpPriorities.Top = grpActions.Bottom + 7

                grpNotes.Top = grpPriorities.Bottom + 7
                grpNotes.Height = btnDeleteExperiment.Top - grpNotes.Top - 7
                grpNotes.ExpansionHeight = grpNotes.Height
            Else
                ' All boxes are collapsed, so Priorities and Notes are simply stacked below
                ' Actions.
                grpPriorities.Top = grpActions.Bottom + 7

                grpNotes.Top = grpPriorities.Bottom + 7
            End If
        Catch ex As System.Exception
            ' Eat it for now.
        Finally
            m_UpdatingSettingsSectionHeights = False
        End Try
    End Sub

    ''' <summary>
    ''' Pushes the experiment's trigger levels and evolution priorities into the four combo boxes. A
    ''' box is skipped if it already matches or if its list is open, so a refresh does not change a
    ''' selection the user is making. success is never set False, so this returns True.
    ''' </summary>
    Private Function UpdateExperimentActionsControls() As Boolean
        Dim success As Boolean = True

        If (m_Experiment IsNot Nothing) Then
            If (cboAdjustExperiment.SelectedValue <> Convert.ToInt32(m_Experiment.AdjustExperimentTriggerLevel)) AndAlso (Not cboAdjustExperiment.DroppedDown) Then cboAdjustExperiment.SelectedValue = Convert.ToInt32(m_Experiment.AdjustExperimentTriggerLevel)
            If (cboHaltExperiment.SelectedValue <> Convert.ToInt32(m_Experiment.HaltExperimentTriggerLevel)) AndAlso (Not cboHaltExperiment.DroppedDown) Then cboHaltExperiment.SelectedValue = Convert.ToInt32(m_Experiment.HaltExperimentTriggerLevel)
            If (cboEvolveParametersPriority.SelectedValue <> Convert.ToInt32(m_Experiment.EvolutionPriorityForType(clsDPTask.EvolutionTypeEnum.Parameters))) AndAlso (Not cboEvolveParametersPriority.DroppedDown) Then cboEvolveParametersPriority.SelectedValue = Convert.ToInt32(m_Experiment.EvolutionPriorityForType(clsDPTask.EvolutionTypeEnum.Parameters))
            If (cboEvolveTopologyPriority.SelectedValue <> Convert.ToInt32(m_Experiment.EvolutionPriorityForType(clsDPTask.EvolutionTypeEnum.Topology))) AndAlso (Not cboEvolveTopologyPriority.DroppedDown) Then cboEvolveTopologyPriority.SelectedValue = Convert.ToInt32(m_Experiment.EvolutionPriorityForType(clsDPTask.EvolutionTypeEnum.Topology))
        End If

        General_GenerateFailMessage(success, Reflection.MethodBase.GetCurrentMethod(), "", "")

        Return success
    End Function

    ''' <summary>
    ''' Writes the selection straight to the experiment. This also fires when
    ''' UpdateExperimentActionsControls sets the value, which writes back the value just read.
    ''' </summary>
    Private Sub cboAdjustExperiment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAdjustExperiment.SelectedIndexChanged
        If (m_Experiment IsNot Nothing) Then
            m_Experiment.SetAdjustExperimentTriggerLevel(cboAdjustExperiment.SelectedValue, Nothing)
        End If
    End Sub

    Private Sub cboHaltExperiment_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboHaltExperiment.SelectedIndexChanged
        If (m_Experiment IsNot Nothing) Then
            m_Experiment.SetHaltExperimentTriggerLevel(cboHaltExperiment.SelectedValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same write-through as the other combo handlers, for the topology evolution priority.
    ''' </summary>
    Private Sub cboEvolveTopologyPriority_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEvolveTopologyPriority.SelectedIndexChanged
        If (m_Experiment IsNot Nothing) Then
            m_Experiment.SetEvolutionPriorityForType(cboEvolveTopologyPriority.SelectedValue, clsDPTask.EvolutionTypeEnum.Topology, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same write-through, for the parameters evolution priority.
    ''' </summary>
    Private Sub cboEvolveParametersPriority_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboEvolveParametersPriority.SelectedIndexChanged
        If (m_Experiment IsNot Nothing) Then
            m_Experiment.SetEvolutionPriorityForType(cboEvolveParametersPriority.SelectedValue, clsDPTask.EvolutionTypeEnum.Parameters, Nothing)
        End If
    End Sub

    Private Sub rtbNotes_TextChanged(sender As Object, e As EventArgs) Handles rtbNotes.TextChanged
        If (m_Experiment IsNot Nothing) Then
            ' Notes are stored as RTF, so formatting survives the round trip.
            m_Experiment.SetNotes(rtbNotes.Rtf, Nothing)
        End If
    End Sub

    Private Sub sptSettings_Resize(sender As Object, e As EventArgs) Handles sptSettings.Resize
        ' The layout is recalculated when the container resizes; AdjustSettingsSectionHeights sets
        ' its own guard flag.
        AdjustSettingsSectionHeights()
    End Sub

    Private Sub dgvOverviewInputs_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvOverviewInputs.CellMouseClick
        ' Only a right-click on a data row opens the menu; RowIndex -1 is the header row. The row
        ' is selected first, so m_ContextMenuID holds its ID for the menu commands. The menu opens
        ' at the cursor's screen position.
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_OverviewInputs.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_OverviewInputs.SelectedID
            mnuInputsTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub

    Private Sub dgvOverviewModels_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvOverviewModels.CellMouseClick
        ' Same right-click handling as the inputs grid, for the models grid and its menu.
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_OverviewModels.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_OverviewModels.SelectedID
            mnuModelsTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub

End Class
