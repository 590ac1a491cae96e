' Keeps the experiment dashboard's charts, grids and model search tree in step with the
' experiment. UpdateBestOverTime picks which tabs show for the experiment's state and project
' type. It then appends new model rows from the database to the ranking and metric charts, keeping
' a running best per metric in m_BestOverTime_BestValue and a resume point in
' m_BestOverTime_LastSeconds. Grid handlers turn user row picks into HandleNewModelSelection or
' HandleNewInputSelection calls, and the Update*GridSelection functions push the current selection
' back into the grids. A background thread builds the search tree into
' m_InternalSearchTreeBaseNode, and UpdateSearchTree starts that thread on request and copies its
' result into the TreeView when the thread's last update time passes the last shown time.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

Partial Friend Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

#Region "Best Over Time Subsystem"

    ''' <summary>
    ''' Returns False if the halt panel, chart reinitialization, query or read fails. With no
    ''' experiment loaded it does nothing and returns True. The connection is passed on to each
    ''' database call so they share it.
    ''' </summary>
    Private Function UpdateBestOverTime(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        If m_Experiment IsNot Nothing Then
            'Configured for experiment selection - may want to use other query for session-only if desired
            Dim desiredScale As BestOverTimeScaleEnum
            Dim blnDisplayHaltPage As Boolean = False
            ' States that have not started running, or were halted or paused, always show the halt
            ' page. Any other state shows it only when there is no best model yet and the
            ' experiment is not processing.
            Select Case m_Experiment.State
                Case clsDPExperiment.ExperimentStateEnum.Created,
                     clsDPExperiment.ExperimentStateEnum.PendingRouting,
                     clsDPExperiment.ExperimentStateEnum.CreatingRouting,
                     clsDPExperiment.ExperimentStateEnum.PendingProcessor,
                     clsDPExperiment.ExperimentStateEnum.Halted,
                     clsDPExperiment.ExperimentStateEnum.Paused
                    blnDisplayHaltPage = True
                Case Else
                    If Me.BestModelID() = 0 Then
                        If m_Experiment.IsProcessing(connection) AndAlso m_Experiment.State <> clsDPExperiment.ExperimentStateEnum.Paused Then
                            'No best model to display
                        Else
                            'Experiment not processing - show as halted
                            blnDisplayHaltPage = True
                        End If
                    End If
            End Select
            Dim scoreLabel As String
            Dim divisor As Integer

            If blnDisplayHaltPage Then
                ' The halt tab has to be the first tab. If it sits at a later index it is removed,
                ' reinserted at 0 and selected; if it is already at index 0 nothing changes.
                If tctBestOverTime.TabPages.IndexOf(tabHalt) > 0 Then
                    tctBestOverTime.TabPages.Remove(tabHalt)
                End If
                If Not tctBestOverTime.TabPages.Contains(tabHalt) Then
                    tctBestOverTime.TabPages.Insert(0, tabHalt)
                    tctBestOverTime.SelectedTab = tabHalt
                End If
            Else
                If tctBestOverTime.TabPages.Contains(tabHalt) Then
                    tctBestOverTime.TabPages.Remove(tabHalt)
                End If
            End If

            ' Function approximation projects drop the percent-correct and ROC tabs. For
            ' classification they are put back right after the score tab, so if tabScore is at
            ' index 1 they land at 2 and 3.
            If m_Experiment.ProjectType = clsDPProject.ProjectTypeEnum.FunctionApproximation Then
                If tctBestOverTime.TabPages.Contains(tabPercentCorrect) Then
                    tctBestOverTime.TabPages.Remove(tabPercentCorrect)
                End If
                If tctBestOverTime.TabPages.Contains(tabAreaUnderROC) Then
                    tctBestOverTime.TabPages.Remove(tabAreaUnderROC)
                End If
            Else
                'Classification
                Dim intTabIndex As Integer = tctBestOverTime.TabPages.IndexOf(tabScore)
                If Not tctBestOverTime.TabPages.Contains(tabPercentCorrect) Then
                    tctBestOverTime.TabPages.Insert(intTabIndex + 1, tabPercentCorrect)
                End If
                If Not tctBestOverTime.TabPages.Contains(tabAreaUnderROC) Then
                    tctBestOverTime.TabPages.Insert(intTabIndex + 2, tabAreaUnderROC)
                End If
            End If

            If blnDisplayHaltPage Then
                If Not UpdateHaltPanel(connection) Then
                    blnSuccess = False
                End If
            Else
                ' prgBigCleaningStatus is hidden whenever the halt page is not shown.
                prgBigCleaningStatus.Visible = False
            End If

            ' A change of time scale calls InitializeBestOverTime before any point is added, and
            ' the divisor is read only after that call, so new points use the new scale.
            desiredScale = DesiredBestOverTimeScale(connection)
            If desiredScale <> m_BestOverTime_Scale Then
                If Not InitializeBestOverTime(desiredScale) Then blnSuccess = False
            End If

            ' The divisor turns processing seconds into the chart's X unit. With a divisor of 60,
            ' a row at 150 seconds plots at X = 2.5.
            divisor = BestOverTimeScaleEnumDivisor(m_BestOverTime_Scale)

            ' The query receives m_BestOverTime_LastSeconds, the processing second of the last row
            ' plotted, together with the Testing allocation set. An empty query string counts as a
            ' failure.
            scoreLabel = clsDPModel.QueryStringForExperimentDisplay_BestOverTime(m_Experiment.ID, m_BestOverTime_LastSeconds, clsDPDataAllocation.DataAllocationSetEnum.Testing)
            If scoreLabel <> "" Then
                Dim ds As clsDPDataSetWrapper
                ds = g_DBAccess.GetDataSetWrapper(scoreLabel, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
                If ds IsNot Nothing Then
                    Try
                        'Loop Through record set until EOF 
                        'Update the best score so far and the points
                        While ds.EOF = False AndAlso blnSuccess <> False
                            Dim dblSeconds As Double = ds("ExperimentScoreProcessingSeconds")
                            Dim datX As Double = dblSeconds / divisor
                            Dim k As Boolean = False

                            ' Rows whose scope is PartialOutputs go only to series 2 of the
                            ' ranking chart. Every other row goes to series 1 and also updates the
                            ' running-best line in series 0 and the metric charts.
                            Dim currBestModel As Boolean = (ds("ModelScope") = clsDPModel.ModelScopeEnum.PartialOutputs)
                            Dim intSeriesIndex As Integer = 1
                            If currBestModel Then intSeriesIndex = 2

                            ' Walks back from the last point of the target series while points
                            ' share this X. A point tagged with the same model ID means the row
                            ' was plotted already, so reading a row again does not draw it twice.
                            ' The walk stops at the first point with a different X.
                            Dim intSeriesPointK As Integer = chtRanking.Series(intSeriesIndex).Points.Count - 1
                            While Not k AndAlso intSeriesPointK > -1 AndAlso chtRanking.Series(intSeriesIndex).Points(intSeriesPointK).XValue = datX
                                If chtRanking.Series(intSeriesIndex).Points(intSeriesPointK).Tag = ds("ID") Then
                                    'Duplicate
                                    k = True
                                Else
                                    intSeriesPointK -= 1
                                End If
                            End While

                            If Not k Then
                                Dim dblScore As Double = ds("ExperimentScore")

                                If currBestModel Then
                                    Dim objDataPoint As New DataPoint(datX, dblScore)
                                    objDataPoint.Tag = ds("ID")
                                    objDataPoint.ToolTip = ds("DisplayName")
                                    chtRanking.Series(2).Points.Add(objDataPoint)
                                Else
                                    'Best over all
                                    Dim objPoint As New DataPoint(datX, dblScore)
                                    objPoint.Tag = ds("ID")
                                    objPoint.ToolTip = ds("DisplayName")
                                    chtRanking.Series(1).Points.Add(objPoint)

                                    ' Series 0 of each chart is a running best: each full-model
                                    ' row adds a point at the higher of its score and the best so
                                    ' far. Scores 0.5, 0.4 and 0.7 add 0.5, 0.5 and 0.7 to series
                                    ' 0, while series 1 shows the raw 0.5, 0.4 and 0.7. The best
                                    ' carries over between refreshes in
                                    ' m_BestOverTime_BestValue(0).
                                    If dblScore < m_BestOverTime_BestValue(0) Then
                                        'Not a new best - line at top of previous best
                                        dblScore = m_BestOverTime_BestValue(0)
                                    Else
                                        'New best
                                        m_BestOverTime_BestValue(0) = dblScore
                                    End If

                                    chtRanking.Series(0).Points.AddXY(datX, dblScore)
                                End If

                                ' Percent correct, area under ROC and correlation use slots 1 to 3
                                ' of m_BestOverTime_BestValue, with the same higher-is-better
                                ' running best as the score.
                                If Not currBestModel Then
                                    dblScore = ds("PercentCorrect")
                                    Dim objPoint As New DataPoint(datX, dblScore)
                                    objPoint.Tag = ds("ID")
                                    objPoint.ToolTip = ds("DisplayName")
                                    chtPercentCorrect.Series(1).Points.Add(objPoint)
                                    If dblScore < m_BestOverTime_BestValue(1) Then
                                        'Not a new best - line at top of previous best
                                        dblScore = m_BestOverTime_BestValue(1)
                                    Else
                                        'New best
                                        m_BestOverTime_BestValue(1) = dblScore
                                    End If
                                    chtPercentCorrect.Series(0).Points.AddXY(datX, dblScore)

                                    dblScore = ds("AverageAreaUnderROCCurve")
                                    objPoint = New DataPoint(datX, dblScore)
                                    objPoint.Tag = ds("ID")
                                    objPoint.ToolTip = ds("DisplayName")
                                    chtAreaUnderROC.Series(1).Points.Add(objPoint)
                                    If dblScore < m_BestOverTime_BestValue(2) Then
                                        'Not a new best - line at top of previous best
                                        dblScore = m_BestOverTime_BestValue(2)
                                    Else
                                        'New best
                                        m_BestOverTime_BestValue(2) = dblScore
                                    End If
                                    chtAreaUnderROC.Series(0).Points.AddXY(datX, dblScore)

                                    dblScore = ds("AverageCorrelation")
                                    objPoint = New DataPoint(datX, dblScore)
                                    objPoint.Tag = ds("ID")
                                    objPoint.ToolTip = ds("DisplayName")
                                    chtCorrelation.Series(1).Points.Add(objPoint)
                                    If dblScore < m_BestOverTime_BestValue(3) Then
                                        'Not a new best - line at top of previous best
                                        dblScore = m_BestOverTime_BestValue(3)
                                    Else
                                        'New best
                                        m_BestOverTime_BestValue(3) = dblScore
                                    End If
                                    chtCorrelation.Series(0).Points.AddXY(datX, dblScore)

                                    dblScore = ds("AverageNormalizedMeanSquaredError")
                                    ' Error values that are infinite, NaN, or 1.5 and above are
                                    ' neither plotted nor allowed into the running best. Lower is
                                    ' better here, so the comparison is reversed: errors 0.3, 0.4
                                    ' and 0.2 give a best line of 0.3, 0.3 and 0.2 in slot 4.
                                    If Not Double.IsInfinity(dblScore) AndAlso Not Double.IsNaN(dblScore) AndAlso dblScore < 1.5 Then
                                        objPoint = New DataPoint(datX, dblScore)
                                        objPoint.Tag = ds("ID")
                                        objPoint.ToolTip = ds("DisplayName")
                                        chtNRMSE.Series(1).Points.Add(objPoint)
                                        If dblScore > m_BestOverTime_BestValue(4) Then
                                            'Not a new best - line at top of previous best
                                            dblScore = m_BestOverTime_BestValue(4)
                                        Else
                                            'New best
                                            m_BestOverTime_BestValue(4) = dblScore
                                        End If
                                        chtNRMSE.Series(0).Points.AddXY(datX, dblScore)
                                    End If

                                    ' Uses the same filter and lower-is-better rule as the squared
                                    ' error, with the running best kept in slot 5.
                                    dblScore = ds("AverageNormalizedMeanAbsoluteError")
                                    If Not Double.IsInfinity(dblScore) AndAlso Not Double.IsNaN(dblScore) AndAlso dblScore < 1.5 Then
                                        objPoint = New DataPoint(datX, dblScore)
                                        objPoint.Tag = ds("ID")
                                        objPoint.ToolTip = ds("DisplayName")
                                        chtNMAE.Series(1).Points.Add(objPoint)
                                        If dblScore > m_BestOverTime_BestValue(5) Then
                                            'Not a new best - line at top of previous best
                                            dblScore = m_BestOverTime_BestValue(5)
                                        Else
                                            'New best
                                            m_BestOverTime_BestValue(5) = dblScore
                                        End If
                                        chtNMAE.Series(0).Points.AddXY(datX, dblScore)
                                    End If
                                End If

                                ' The resume point is saved only for rows actually plotted. CInt
                                ' rounds it to whole seconds, with halves going to even, so 150.5
                                ' becomes 150.
                                m_BestOverTime_LastSeconds = CInt(dblSeconds)
                            End If
                            ds.MoveNext()
                        End While

                    Catch ex As Exception
                        ' Any exception while reading marks failure, and the Finally block still
                        ' closes the data set.
                        blnSuccess = False
                    Finally
                        'Close recordset
                        ds.Close()
                        ds = Nothing
                    End Try
                Else
                    blnSuccess = False
                End If
            Else
                blnSuccess = False
            End If
        End If

        Return blnSuccess

    End Function

    Private Sub chtRanking_GetToolTipText(ByVal sender As Object, ByVal e As System.Windows.Forms.DataVisualization.Charting.ToolTipEventArgs) Handles chtRanking.GetToolTipText

    End Sub

#End Region

    ''' <summary>
    ''' When the experiment supports partial models, this fills the selector with "Full Models",
    ''' "Best Partials" and one "Model Output #k" entry per partial model, and gives the panel a
    ''' height of 30. Otherwise it hides the selector and collapses the panel to 0. It always
    ''' returns True.
    ''' </summary>
    Private Function UpdatePartialModelControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        If m_Experiment IsNot Nothing AndAlso m_Experiment.CanUsePartialModels(connection) Then
            cmbPartialModelSelection.Visible = True
            lblPartialModelSelection.Visible = True
            pnlPartialModelControls.Height = 30
            cmbPartialModelSelection.Items.Clear()
            cmbPartialModelSelection.Items.Add("Full Models")
            cmbPartialModelSelection.Items.Add("Best Partials")
            For k As Integer = 1 To m_Experiment.NumberOfPartialModels(connection)
                cmbPartialModelSelection.Items.Add("Model Output #" & k)
            Next
            ' After Clear the selected index is -1, so choosing item 0 raises
            ' SelectedIndexChanged. That handler then sets the model grid query for full models.
            cmbPartialModelSelection.SelectedIndex = 0
        Else
            cmbPartialModelSelection.Visible = False
            lblPartialModelSelection.Visible = False
            pnlPartialModelControls.Height = 0
        End If
        Return blnSuccess
    End Function

#Region "Model Grid Logic"

    ''' <summary>
    ''' Ignores selection changes while the grid wrapper is suppressing them, when the models tab is
    ''' not the selected page, or when the row's ID is 0. Only picks on the shown models page reach
    ''' HandleNewModelSelection.
    ''' </summary>
    Private Sub dgvModels_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvModelGrid.SelectionChanged
        'This can be an automated refresh due to selection being cleared
        If dgvModelGrid.CurrentRow IsNot Nothing AndAlso Not m_GridWrapper_Models.IgnoreSelectionChanges AndAlso dgvModelGrid.CurrentRow.Cells("ID") IsNot Nothing Then
            'Only a true user action can cause the selection to be cleared to nothing so handle that case
            If tctExperimentTabs.SelectedTab Is tabModels Then
                Dim intModelID As Integer = dgvModelGrid.CurrentRow.Cells("ID").Value
                If intModelID <> 0 Then
                    HandleNewModelSelection(intModelID, ItemSelectionSourceEnum.PageGrid)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes CurrentModelID into the visible model grid. If SelectID cannot find the row, the grid
    ''' is refreshed around that ID. A hidden grid, or an ID of 0 or less, leaves the grid alone and
    ''' returns True; an exception returns False.
    ''' </summary>
    Private Function UpdateModelGridSelection() As Boolean
        Dim blnSuccess As Boolean = True
        If Me.CurrentModelID > 0 Then
            Try
                If m_GridWrapper_Models.GridIsVisible AndAlso Not m_GridWrapper_Models.SelectID(Me.CurrentModelID) Then
                    blnSuccess = m_GridWrapper_Models.Refresh(Me.CurrentModelID, False, False, False, Nothing)
                End If
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        Return blnSuccess
    End Function

    Private Sub cmbPartialModelSelection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPartialModelSelection.SelectedIndexChanged
        ' Maps the combo index to the grid's partial-model index. Item 0 "Full Models" gives 0,
        ' item 1 "Best Partials" gives -1, and item k+1 "Model Output #k" gives k, so item 3 gives
        ' 2.
        m_PartialModelIndexForModelGrid = cmbPartialModelSelection.SelectedIndex - 1
        If m_PartialModelIndexForModelGrid = -1 Then
            m_PartialModelIndexForModelGrid = 0
        ElseIf m_PartialModelIndexForModelGrid = 0 Then
            m_PartialModelIndexForModelGrid = -1
        End If
        ' The grid query is replaced with one for the chosen partial-model index, always for the
        ' Testing allocation set.
        m_GridWrapper_Models.SetQuery(clsDPModel.QueryStringForExperimentDisplay(Me.CurrentExperimentID, _
                                                                                m_Experiment.ProjectType, _
                                                                                m_PartialModelIndexForModelGrid, _
                                                                                clsDPDataAllocation.DataAllocationSetEnum.Testing))
        ' The current row is then announced again as a model selection, under the same models-tab
        ' and nonzero-ID rules as the grid's SelectionChanged handler.
        If dgvModelGrid.CurrentRow IsNot Nothing AndAlso dgvModelGrid.CurrentRow.Cells("ID") IsNot Nothing Then
            If tctExperimentTabs.SelectedTab Is tabModels Then
                Dim intModelID As Integer = dgvModelGrid.CurrentRow.Cells("ID").Value
                If intModelID <> 0 Then
                    HandleNewModelSelection(intModelID, ItemSelectionSourceEnum.PageGrid)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Input Grid Logic"

    ''' <summary>
    ''' Unlike the model grid, input selections are handled whichever experiment tab is showing.
    ''' Rows suppressed by the wrapper, or with ID 0, are ignored.
    ''' </summary>
    Private Sub dgvInputs_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvInputs.SelectionChanged
        'This can be an automated refresh due to selection being cleared
        If dgvInputs.CurrentRow IsNot Nothing AndAlso Not m_GridWrapper_Inputs.IgnoreSelectionChanges AndAlso dgvInputs.CurrentRow.Cells("ID") IsNot Nothing Then
            'Only a true user action can cause the selection to be cleared to nothing so handle that case
            Dim intExpInputColID As Integer = dgvInputs.CurrentRow.Cells("ID").Value
            If intExpInputColID <> 0 Then
                Me.HandleNewInputSelection(intExpInputColID, ItemSelectionSourceEnum.PageGrid, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the model with the best contribution for the input column and selects it as a
    ''' related-item selection. Returns False for an ID of 0 or less, or when no contribution is
    ''' found; otherwise it returns the selection's result.
    ''' </summary>
    Private Function SelectBestModelForInput(ByVal inputColumnID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        If inputColumnID > 0 Then
            Dim lngModelID As Integer = 0
            Dim objContribution As clsDPNeuralModelContribution
            objContribution = Database_BestNeuralModelContributionlForInput(inputColumnID, 0, connection)

            If objContribution IsNot Nothing Then
                lngModelID = objContribution.ModelID
                blnSuccess = HandleNewModelSelection(lngModelID, ItemSelectionSourceEnum.RelatedItemSelection)
            Else
                blnSuccess = False
            End If
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Follows the same pattern as UpdateModelGridSelection, but for the input grid, keyed on
    ''' CurrentInputExperimentColumnID.
    ''' </summary>
    Private Function UpdateInputGridSelection() As Boolean
        Dim blnSuccess As Boolean = True
        If Me.CurrentInputExperimentColumnID > 0 Then
            Try
                If m_GridWrapper_Inputs.GridIsVisible AndAlso Not m_GridWrapper_Inputs.SelectID(Me.CurrentInputExperimentColumnID) Then
                    blnSuccess = m_GridWrapper_Inputs.Refresh(Me.CurrentInputExperimentColumnID, False, False, False, Nothing)
                End If
            Catch ex As Exception
                blnSuccess = False
            End Try
        End If
        Return blnSuccess
    End Function

#End Region

#Region "Update the model search tree"

    ''' <summary>
    ''' A manual request clears any pending locate and disables the button. UpdateSearchTree enables
    ''' it again once the thread is idle and no redraw is due.
    ''' </summary>
    Private Sub btnUpdateSearchTree_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateSearchTree.Click
        Trace.TraceInformation(Now & ": TREE: Set m_UpdateSearchTreePending since manually requested " & ThreadName(0))
        m_UpdateSearchTreePending = True
        m_LocateID = 0
        btnUpdateSearchTree.Enabled = False
    End Sub

    ''' <summary>
    ''' When not in use, the "update search tree" thread simply updates the collection.  The subsequent calls to this function (UpdateSearchTree and
    ''' UpdateSearchTreeDisplay) handle updating to the tree on the display
    ''' </summary>
    Private Function UpdateSearchTree(ByVal includeDisplay As Boolean) As Boolean
        ' Runs in three steps. With includeDisplay it first decides whether a refresh is needed.
        ' It then starts the background thread if a refresh is pending. Finally, with
        ' includeDisplay, it either copies newer thread results into the TreeView or shows the
        ' status. Without includeDisplay only the pending flag is acted on.
        Dim blnSuccess As Boolean = True
        If includeDisplay Then
            ' A locate request for an ID not yet auto-triggered forces one refresh. Storing the ID
            ' in m_AutotriggeredTreeForID stops repeated refreshes for the same missing ID.
            ' Resetting the visible time to OADate 0 makes the next thread result count as new.
            If m_LocateID <> 0 AndAlso m_AutotriggeredTreeForID <> m_LocateID Then
                Trace.TraceInformation(Now & ": TREE: Set m_UpdateSearchTreePending since locate requested " & ThreadName(0))
                'Update the tree so we can potentially find the record we are looking for
                'Record selected that is not being displayed - refresh to try and find it
                m_UpdateSearchTreePending = True
                m_AutotriggeredTreeForID = m_LocateID
                m_LastVisibleSearchTreeUpdate = DateTime.FromOADate(0)
            ElseIf tvSearchTree.Nodes.Count = 0 AndAlso _
                Not UpdateSearchTreeThread_IsInUse() Then
                'Tree empty - wake up the thread to update it
                If m_LastVisibleSearchTreeUpdate = #12/30/1899# OrElse m_LastInternalSearchTreeUpdate <= m_LastVisibleSearchTreeUpdate Then
                    'Only request updating if the thread is not currently updating
                    If Not m_UpdateSearchTreeUpdating Then
                        Trace.TraceInformation(Now & ": TREE: Set m_UpdateSearchTreePending since tree empty on " & ThreadName(0))
                        m_UpdateSearchTreePending = True
                    End If
                End If
            End If
        End If

        If m_UpdateSearchTreePending Then
            Trace.TraceInformation(Now & ": TREE: Clear m_UpdateSearchTreePending to start on " & ThreadName(0))
            ' The flag is cleared before the in-use check, so a request made while the thread is
            ' running is consumed without starting another run.
            m_UpdateSearchTreePending = False
            If Not UpdateSearchTreeThread_IsInUse() Then
                'Tell the thread to update the collection.  We now get to rely on a
                'query that sorts the results; that will help this stuff work better
                Trace.TraceInformation(Now & ": TREE: Start Thread on " & ThreadName(0))
                UpdateSearchTreeThread_Start()
            End If
        End If

        If includeDisplay Then
            ' The display is redrawn only when the thread has produced results after the last
            ' redraw. m_UpdateSearchTreeUpdating keeps a second call from starting a redraw while
            ' one is running.
            If m_LastInternalSearchTreeUpdate > m_LastVisibleSearchTreeUpdate AndAlso Not m_UpdateSearchTreeUpdating Then
                'We have new information since last completed GUI update - go ahead and update GUI if showing this tab
                m_UpdateSearchTreeUpdating = True
                Try
                    'Update GUI
                    Trace.TraceInformation(Now & ": TREE: " & m_LastInternalSearchTreeUpdate.ToString() & " > " & m_LastVisibleSearchTreeUpdate.ToString() & " on " & ThreadName(0))
                    lblSearchTreeStatus.Visible = True
                    lblSearchTreeStatus.Text = "Updating display..."
                    prgUpdateSearchTree.Visible = False
                    General_Status_Sleep(0.1, "", False, False, Nothing)

                    Trace.TraceInformation(Now & ": TREE: m_LastVisibleSearchTreeUpdate=Now " & ThreadName(0))
                    ' The visible time is stamped before the copy starts. Results the thread
                    ' finishes during the copy therefore still compare as newer on the next call.
                    m_LastVisibleSearchTreeUpdate = Now

                    Trace.TraceInformation(Now & ": TREE: Redraw False on " & ThreadName(0))
                    ' Redraw is switched off around the copy so the tree does not repaint node by
                    ' node while many nodes are inserted or moved.
                    Interface_SetWindowRedraw(tvSearchTree.Handle, False)

                    ' The selected node's key is kept in m_LocateID so UpdateSearchTreeDisplay can
                    ' select it again after nodes move. That method clears the key once it is
                    ' matched.
                    If m_LocateID = 0 AndAlso tvSearchTree.SelectedNode IsNot Nothing Then m_LocateID = tvSearchTree.SelectedNode.Name

                    Trace.TraceInformation(Now & ": TREE: Update Display on " & ThreadName(0))
                    If Not Me.UpdateSearchTreeDisplay(m_InternalSearchTreeBaseNode, tvSearchTree.Nodes) Then blnSuccess = False

                    Trace.TraceInformation(Now & ": TREE: Redraw True on " & ThreadName(0))
                    Interface_SetWindowRedraw(tvSearchTree.Handle, True)
                    Trace.TraceInformation(Now & ": TREE: Refresh on " & ThreadName(0))
                    tvSearchTree.Refresh()

                    ' Once the copy ends, the selected node, whether kept or found by locate, is
                    ' expanded and scrolled into view.
                    If tvSearchTree.SelectedNode IsNot Nothing Then
                        tvSearchTree.SelectedNode.Expand()
                        tvSearchTree.SelectedNode.EnsureVisible()
                    End If
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    m_UpdateSearchTreeUpdating = False
                End Try
            ElseIf UpdateSearchTreeThread_IsInUse() Then
                lblSearchTreeStatus.Visible = True
                lblSearchTreeStatus.Text = "Scanning for updates..."
                If m_UpdateSearchTree_PercentComplete > 0 Then
                    prgUpdateSearchTree.Visible = True
                    ' Percent complete is a fraction, so 0.42 shows as 42 on the progress bar.
                    prgUpdateSearchTree.Value = m_UpdateSearchTree_PercentComplete * 100
                Else
                    prgUpdateSearchTree.Visible = False
                End If
                btnUpdateSearchTree.Enabled = False
            Else
                'Nothing to do here
                btnUpdateSearchTree.Enabled = True
                prgUpdateSearchTree.Visible = False
                ' The auto-triggered refresh for this ID has finished and UpdateSearchTreeDisplay
                ' did not clear m_LocateID, so the entry was not in the tree.
                If m_LocateID <> 0 AndAlso m_AutotriggeredTreeForID = m_LocateID Then
                    'We specifically wanted to locate an ID so we could select it and it still is not here
                    lblSearchTreeStatus.Visible = True
                    lblSearchTreeStatus.Text = "Entry Not Found"
                ElseIf m_LastVisibleSearchTreeUpdate > #12/30/1899# Then
                    lblSearchTreeStatus.Visible = True
                    lblSearchTreeStatus.Text = "Last Update: " & m_LastVisibleSearchTreeUpdate.ToShortTimeString()
                Else
                    lblSearchTreeStatus.Visible = False
                End If
            End If
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Recursively makes each TreeNodeCollection follow the order of the internal SearchTreeNode
    ''' children, keying TreeView nodes by ID. Each child is matched by key, renamed when its text
    ''' changed, moved to the same index k as the internal child, or inserted there when new. For
    ''' example, a collection [B, A] with internal order [A, B] moves A from 1 to 0 at k = 0, then
    ''' finds B already at 1.
    ''' </summary>
    Private Function UpdateSearchTreeDisplay(ByVal parentNode As SearchTreeNode, ByRef parentCollection As TreeNodeCollection) As Boolean
        Dim blnSuccess As Boolean = True
        Try
            Dim k As Integer = 0
            While k < parentNode.Nodes.Count AndAlso blnSuccess <> False
                'Update the node.  We will check to be sure nothing has changed and then update the tree 
                'on the parent node(s) appropriately if we need to remove or move the item.
                Dim snNode As SearchTreeNode
                snNode = parentNode.Nodes(k)
                Dim objTreeNode As TreeNode = Nothing
                If parentCollection.ContainsKey(snNode.ID) Then
                    Dim intKeyIndex As Integer = parentCollection.IndexOfKey(snNode.ID)
                    Dim newSelectionState As Boolean
                    objTreeNode = parentCollection.Item(intKeyIndex)
                    If objTreeNode.Text <> snNode.Name Then objTreeNode.Text = snNode.Name
                    ' A node found at a different index is removed and reinserted at k, and it
                    ' stays selected if it was selected before.
                    If intKeyIndex <> k Then
                        'Item moved
                        newSelectionState = objTreeNode.IsSelected
                        parentCollection.RemoveByKey(snNode.ID)
                        parentCollection.Insert(k, objTreeNode)
                        If newSelectionState Then tvSearchTree.SelectedNode = objTreeNode
                    End If
                Else
                    'Item not found - add it
                    objTreeNode = New TreeNode(snNode.Name)
                    objTreeNode.Name = snNode.ID
                    parentCollection.Insert(k, objTreeNode)
                End If
                ' When the node being located is reached it is selected and m_LocateID is cleared.
                ' UpdateSearchTree later reads that cleared value as the entry having been found.
                If m_LocateID <> 0 AndAlso snNode.ID = m_LocateID Then
                    tvSearchTree.SelectedNode = objTreeNode
                    m_LocateID = 0
                End If
                ' Children are synced the same way. A failure in any subtree ends the loop at this
                ' level on its next check.
                If Not Me.UpdateSearchTreeDisplay(snNode, objTreeNode.Nodes) Then blnSuccess = False
                k += 1
            End While
        Catch ex As Exception
            blnSuccess = False
        End Try

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")

        Return blnSuccess

    End Function

#Region "Update Search Tree Thread"
    ''' <summary>
    ''' True if this thread has been started and has ever run
    ''' </summary>
    Private Function UpdateSearchTreeThread_IsInUse() As Boolean
        ' A controller that was never created means the thread was never started.
        If m_ThreadController_UpdateSearchTree IsNot Nothing Then
            Return m_ThreadController_UpdateSearchTree.IsInUse
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fails without starting anything if the thread is already in use. The controller is created
    ''' on first use and otherwise must be reset by Reuse. The new thread is named after the
    ''' controller and receives it as its start argument.
    ''' </summary>
    Private Function UpdateSearchTreeThread_Start() As Boolean
        Dim blnSuccess As Boolean = True

        If UpdateSearchTreeThread_IsInUse() Then
            blnSuccess = False
        Else
            If m_ThreadController_UpdateSearchTree Is Nothing Then
                m_ThreadController_UpdateSearchTree = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.UpdateSearchTree)
            Else
                blnSuccess = m_ThreadController_UpdateSearchTree.Reuse
            End If
            If blnSuccess Then
                Dim thrNewThread As New Threading.Thread(AddressOf Thread_UpdateSearchTree)
                thrNewThread.Name = m_ThreadController_UpdateSearchTree.Name
                thrNewThread.Start(m_ThreadController_UpdateSearchTree)
            End If
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Only asks the controller to stop and does not wait for the thread. It returns True whether
    ''' or not a controller exists.
    ''' </summary>
    Private Function UpdateSearchTreeThread_Stop() As Boolean
        If m_ThreadController_UpdateSearchTree IsNot Nothing Then
            m_ThreadController_UpdateSearchTree.RequestStop()
        End If
        Dim blnSuccess As Boolean = True
        Return blnSuccess
    End Function
#End Region

#End Region

End Class
