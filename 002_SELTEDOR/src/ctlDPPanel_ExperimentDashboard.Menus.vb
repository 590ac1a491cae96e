' Runs the dashboard's right-click menus and refreshes its experiment status area. A right-click
' on a grid row or search-tree node selects it and stores its ID in m_ContextMenuID, which each
' menu handler then reads. Grid clicks also pop up that tab's menu at the cursor. Navigation
' handlers turn the stored ID into the kind of ID the target tab works with, switch
' tctExperimentTabs, put the result in m_LocateID and mostly zero m_AutotriggeredTreeForID, while
' copy handlers put the selected row's score text on the clipboard. UpdateExperimentStatus reloads
' m_Experiment when due, then fills the status text and afterwards the statistics list from it and
' the database.
Partial Friend Class ctlDPPanel_ExperimentDashboard
    Inherits ctlDPPanel

#Region " Windows Form Designer generated code "

#End Region

#Region " Members "

#End Region

#Region " Context Menus "


    ''' <summary>
    ''' Header-row clicks give RowIndex -1 and are ignored. The row is selected through the wrapper
    ''' first so that SelectedID, and later SelectedRowValue in the copy handlers, refer to the
    ''' clicked row rather than the previous selection.
    ''' </summary>
    Private Sub dgvInputs_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvInputs.CellMouseClick
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_Inputs.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_Inputs.SelectedID
            mnuInputsTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub
    ''' <summary>
    ''' Same pattern for the models grid: select the clicked row, remember its model ID for the
    ''' Models menu, then show the menu at the cursor.
    ''' </summary>
    Private Sub dgvModels_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvModelGrid.CellMouseClick
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_Models.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_Models.SelectedID
            mnuModelsTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub
    ''' <summary>
    ''' The stored work history ID is used unchanged as the locate ID on tab 5. This mirrors
    ''' mnuSearchTree_WorkList_Click, which sends a tree node ID unchanged to tab 4.
    ''' </summary>
    Private Sub dgvWorkHistory_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWorkHistory.CellMouseClick
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_WorkHistory.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_WorkHistory.SelectedID
            mnuWorkHistoryTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub
    ''' <summary>
    ''' Work queue rows store a work unit ID. mnuWorkQueueTab_SearchTree_Click maps it to its task,
    ''' and the Excel item loads the work unit itself.
    ''' </summary>
    Private Sub dgvWorkQueue_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvWorkQueue.CellMouseClick
        If (e.Button = MouseButtons.Right) AndAlso (e.RowIndex > -1) Then
            m_GridWrapper_WorkUnits.SelectRowIndex(e.RowIndex, True)
            m_ContextMenuID = m_GridWrapper_WorkUnits.SelectedID
            mnuWorkQueueTab.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub
    ''' <summary>
    ''' Nodes carry their ID in Name, which must parse as an integer or CInt throws. The ID may be
    ''' negative, standing for an experiment column that has no source task (see
    ''' mnuInputsTab_SearchTree_Click). No menu is shown here, and a left click leaves
    ''' m_ContextMenuID unchanged.
    ''' </summary>
    Private Sub tvSearchTree_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvSearchTree.NodeMouseClick
        If (e.Button = MouseButtons.Right) Then
            tvSearchTree.SelectedNode = e.Node
            m_ContextMenuID = CInt(e.Node.Name)
        End If
    End Sub


#End Region

#Region " Context Menu Handling "

#Region " Context Menu Handling - Overview Inputs "

    ''' <summary>
    ''' Each menu handler checks m_ContextMenuID &gt; 0, so an unset or negative ID does nothing.
    ''' </summary>
    Private Sub mnuOverviewInputs_BestContribution_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewInputs_BestContribution.Click

        If (m_ContextMenuID > 0) Then SelectBestModelForInput(m_ContextMenuID)

    End Sub
    ''' <summary>
    ''' The input's own ID is the locate ID on tab 2, the same tab mnuSearchTree_PotentialList_Click
    ''' uses for inputs.
    ''' </summary>
    Private Sub mnuOverviewInputs_PotentialInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewInputs_PotentialInputs.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 2
            m_LocateID = m_ContextMenuID
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    ''' <summary>
    ''' Here tab 4 is given a task ID, so the experiment column is first mapped to the task that
    ''' produced it.
    ''' </summary>
    Private Sub mnuOverviewInputs_WorkHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewInputs_WorkHistory.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 4
            m_LocateID = Database_SourceTaskIDForExperimentColumnID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    Private Sub mnuOverviewInputs_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewInputs_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = Database_SourceTaskIDForExperimentColumnID(m_ContextMenuID)
            ' When the column has no source task the lookup gives 0, and the negated column ID is
            ' used instead. For example, column 42 with no task gives -42, which
            ' mnuSearchTree_PotentialList_Click turns back into 42.
            If (m_LocateID = 0) Then m_LocateID = -m_ContextMenuID
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Overview Models "

    ''' <summary>
    ''' Model IDs go straight to tab 1, the tab mnuSearchTree_PotentialList_Click uses for models.
    ''' </summary>
    Private Sub mnuOverviewModels_PotentialModels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewModels_PotentialModels.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 1
            m_LocateID = m_ContextMenuID
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    ''' <summary>
    ''' Tabs 4 and 5 are both given task IDs, so the model is first mapped to its source task. There
    ''' is no negative fallback as there is for inputs.
    ''' </summary>
    Private Sub mnuOverviewModels_WorkHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewModels_WorkHistory.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 4
            m_LocateID = Database_SourceTaskIDForModelID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    Private Sub mnuOverviewModels_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOverviewModels_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = Database_SourceTaskIDForModelID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Models "

    ''' <summary>
    ''' Same mapping as the Overview Models menu, keyed by the Models grid's selected model ID.
    ''' </summary>
    Private Sub mnuModelsTab_WorkHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModelsTab_WorkHistory.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 4
            m_LocateID = Database_SourceTaskIDForModelID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    Private Sub mnuModelsTab_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModelsTab_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = Database_SourceTaskIDForModelID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Inputs "

    ''' <summary>
    ''' Same action as the overview item, keyed by the Inputs grid's selected column ID.
    ''' </summary>
    Private Sub mnuInputsTab_BestContribution_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInputsTab_BestContribution.Click

        If (m_ContextMenuID > 0) Then SelectBestModelForInput(m_ContextMenuID)

    End Sub
    Private Sub mnuInputsTab_WorkHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInputsTab_WorkHistory.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 4
            m_LocateID = Database_SourceTaskIDForExperimentColumnID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub
    ''' <summary>
    ''' Tab 3 is given a work unit ID, reached in two lookups: column, then its highest pending
    ''' neural task, then the work unit still needing processing for that task. When no pending task
    ''' exists (0), the tab is not changed at all.
    ''' </summary>
    Private Sub mnuInputsTab_WorkQueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInputsTab_WorkQueue.Click

        Dim intTaskID As Integer

        If (m_ContextMenuID > 0) Then
            intTaskID = Database_ExperimentColumnHighestPendingNeuralTaskID(m_ContextMenuID)
            If (intTaskID > 0) Then
                tctExperimentTabs.SelectedIndex = 3
                m_LocateID = Database_WorkUnitIDNeedingProcessingForTaskID(intTaskID)
                m_AutotriggeredTreeForID = 0
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same negative fallback as mnuOverviewInputs_SearchTree_Click, so inputs without a source
    ''' task can still be found in the tree.
    ''' </summary>
    Private Sub mnuInputsTab_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInputsTab_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = Database_SourceTaskIDForExperimentColumnID(m_ContextMenuID)
            If (m_LocateID = 0) Then m_LocateID = -m_ContextMenuID
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Work Queue "

    ''' <summary>
    ''' Loads the work unit by ID and shows the export dialog modally. The Finally disposes the
    ''' dialog and calls ReleaseResources on the work unit even if the dialog throws. frmDialog is
    ''' still Nothing if the constructor fails, hence the check.
    ''' </summary>
    Private Sub mnuWorkQueueTab_Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWorkQueueTab_Excel.Click

        Dim objWorkUnit As clsDPWorkUnit
        Dim frmDialog As frmDPExportMenuExcel

        If (m_ContextMenuID > 0) Then
            objWorkUnit = Database_WorkUnitForID(m_ContextMenuID)
            If (Not (objWorkUnit Is Nothing)) Then
                Try
                    frmDialog = New frmDPExportMenuExcel(objWorkUnit)
                    frmDialog.ShowDialog()
                Finally
                    If (Not (frmDialog Is Nothing)) Then frmDialog.Dispose()
                    objWorkUnit.ReleaseResources()
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Work queue IDs are work unit IDs, so they are mapped to the owning task before switching to
    ''' the search tree.
    ''' </summary>
    Private Sub mnuWorkQueueTab_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWorkQueueTab_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = Database_TaskIDForWorkUnitID(m_ContextMenuID)
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Work History "

    ''' <summary>
    ''' The work history ID is used as is, with no lookup.
    ''' </summary>
    Private Sub mnuWorkHistoryTab_SearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWorkHistoryTab_SearchTree.Click

        If (m_ContextMenuID > 0) Then
            tctExperimentTabs.SelectedIndex = 5
            m_LocateID = m_ContextMenuID
            m_AutotriggeredTreeForID = 0
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Search Tree "

    ''' <summary>
    ''' Only positive IDs pass, so negative input-column nodes do nothing here, and failed tasks do
    ''' nothing either. Completed tasks are located on tab 4 by their own ID. Any other state goes
    ''' to tab 3 by the work unit still needing processing. Unlike the other navigation handlers,
    ''' this one leaves m_AutotriggeredTreeForID untouched.
    ''' </summary>
    Private Sub mnuSearchTree_WorkList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSearchTree_WorkList.Click

        Dim objNode As SearchTreeNode

        If (m_ContextMenuID > 0) Then
            objNode = m_InternalSearchTreeBaseNode.NodeForID(m_ContextMenuID)
            If (Not (objNode Is Nothing)) AndAlso (objNode.TaskState <> clsDPTask.TaskStateEnum.Failed) Then
                If (objNode.TaskState = clsDPTask.TaskStateEnum.Completed) Then
                    tctExperimentTabs.SelectedIndex = 4
                    m_LocateID = m_ContextMenuID
                Else
                    tctExperimentTabs.SelectedIndex = 3
                    m_LocateID = Database_WorkUnitIDNeedingProcessingForTaskID(m_ContextMenuID)
                End If
            End If
        End If

    End Sub
    Private Sub mnuSearchTree_PotentialList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSearchTree_PotentialList.Click

        Dim objNode As SearchTreeNode

        ' The check is <> 0 rather than > 0 because negative node IDs are meaningful here. Only
        ' completed nodes navigate: models go to tab 1 through the model produced by the task, and
        ' inputs go to tab 2.
        If (m_ContextMenuID <> 0) Then
            objNode = m_InternalSearchTreeBaseNode.NodeForID(m_ContextMenuID)
            If (Not (objNode Is Nothing)) Then
                If (objNode.TaskState = clsDPTask.TaskStateEnum.Completed) Then
                    If (objNode.IsModel) Then
                        ' Model
                        tctExperimentTabs.SelectedIndex = 1
                        m_LocateID = Database_ModelIDForTaskID(m_ContextMenuID, 0)
                    Else
                        ' Input
                        tctExperimentTabs.SelectedIndex = 2
                        ' A negative ID is a column ID negated by the search-tree handlers, so -42
                        ' locates column 42. A positive ID is looked up as a source task instead.
                        If (m_ContextMenuID < 0) Then
                            m_LocateID = -m_ContextMenuID
                        Else
                            m_LocateID = Database_ExperimentColumnIDForSourceTaskID(m_ContextMenuID, 0, 1)
                        End If
                    End If
                End If
            End If
        End If

    End Sub

#End Region
#Region " Context Menu Handling - Copying Strings "

#Region " Context Menu Handling - Copying Strings : Work History "

    Private Sub mnuWorkHistoryTab_CopyRankingString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWorkHistoryTab_CopyRankingString.Click

        ' Copies the selected row's value joined to its basis text, e.g. "0.75 = a*b". It relies
        ' on the right-click having made the clicked row the selection.
        My.Computer.Clipboard.SetText(m_GridWrapper_WorkHistory.SelectedRowValue("Importance") & " = " & m_GridWrapper_WorkHistory.SelectedRowValue("ImportanceBasisString"))

    End Sub

#End Region
#Region " Context Menu Handling - Copying Strings : Inputs "

    Private Sub mnuInputsTab_CopyRankingString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInputsTab_CopyRankingString.Click

        ' Same format for the Inputs grid, built from its Score and ScoreBasisString columns.
        My.Computer.Clipboard.SetText(m_GridWrapper_Inputs.SelectedRowValue("Score") & " = " & m_GridWrapper_Inputs.SelectedRowValue("ScoreBasisString"))

    End Sub

#End Region
#Region " Context Menu Handling - Copying Strings : Work Queue "

    Private Sub mnuWorkQueueTab_CopyRankingString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWorkQueueTab_CopyRankingString.Click

        ' Same format for the work queue, built from the Importance columns as in the work history
        ' copy.
        My.Computer.Clipboard.SetText(m_GridWrapper_WorkUnits.SelectedRowValue("Importance") & " = " & m_GridWrapper_WorkUnits.SelectedRowValue("ImportanceBasisString"))

    End Sub

#End Region
#Region " Context Menu Handling - Copying Strings : Models "

    Private Sub mnuModelsTab_CopyRankingString_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModelsTab_CopyRankingString.Click

        ' Same format for the Models grid, built from the ExperimentScore columns.
        My.Computer.Clipboard.SetText(m_GridWrapper_Models.SelectedRowValue("ExperimentScore") & " = " & m_GridWrapper_Models.SelectedRowValue("ExperimentScoreBasisString"))

    End Sub

#End Region

#End Region

#End Region

#Region " Experiment Status "

    ''' <summary>
    ''' Reloads m_Experiment only when the last-load time equals the #12/30/1899# literal or more
    ''' than one second has passed; otherwise the loaded object is reused. The text and statistics
    ''' updates both run even if the first one fails. The result is False if either fails or
    ''' anything throws, and True when there is no experiment to show.
    ''' </summary>
    Private Function UpdateExperimentStatus(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim bolReturnValue As Boolean

        bolReturnValue = True
        Try

            ' Update The Experiment Object
            If ((m_ExperimentLastLoadUTCTime = #12/30/1899#) OrElse (Date.UtcNow.Subtract(m_ExperimentLastLoadUTCTime).TotalSeconds > 1)) Then
                m_Experiment = Database_ExperimentForID(Me.CurrentExperimentID, connection)
            End If

            If Not (m_Experiment Is Nothing) Then

                ' Update Current Status
                If (Not (UpdateExperimentStatus_Text(connection))) Then
                    bolReturnValue = False
                End If

                ' Update Statistics
                If (Not (UpdateExperimentStatus_Statistics(connection))) Then
                    bolReturnValue = False
                End If
            End If
        Catch ex As Exception
            bolReturnValue = False
        End Try

        Return bolReturnValue

    End Function
    ''' <summary>
    ''' Fills the eleven fixed rows of lvExperimentStatistics, plus an optional twelfth ND threshold
    ''' row, from m_Experiment and the best model. The best model is loaded only when BestModelID is
    ''' positive, and its resources are released before returning.
    ''' </summary>
    Private Function UpdateExperimentStatus_Statistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim bolReturnValue As Boolean
        Dim objModel As clsDPModel
        Dim bolChanged As Boolean
        Dim strItemValue() As String
        Dim strItemData() As String
        Dim intEnumIndex As Integer
        Dim lngTotalSeconds As Double
        Dim strCommand As String

        Dim intBestModelSeconds As Integer
        Dim intPlateauSeconds As Integer
        Dim bolValid As Boolean
        Dim intItemIndex As Integer

        bolReturnValue = True

        Try

            If (Not (m_Experiment Is Nothing)) Then

                objModel = Nothing
                If (Me.BestModelID > 0) Then
                    objModel = Database_ModelForModelID(Me.BestModelID, connection)
                End If

                ' Update the list
                Interface_SetWindowRedraw(lvExperimentStatistics.Handle, False)

                ' Create a new list
                ReDim strItemValue(11)
                ' Each value starts blank, so experiments not yet past CreatingRouting show empty
                ' rows rather than figures from an earlier call.
                For intEnumIndex = 0 To 10
                    strItemValue(intEnumIndex) = ""
                Next intEnumIndex

                ' Only display statistics after the experiment has been scheduled for 
                ' main processing (otherwise most of the statistics would show up 
                ' as processing paused for an unscheduled experiment)
                If (m_Experiment.State > clsDPExperiment.ExperimentStateEnum.CreatingRouting) Then

                    ' Total Processor Time
                    lngTotalSeconds = m_Experiment.ProcessingSeconds(connection)
                    ' lngTotalSeconds is the base for the elapsed-time rows below.
                    strItemValue(0) = FormatTimeInSeconds(lngTotalSeconds)

                    ' Models Evaluated
                    strItemValue(1) = CStr(m_Experiment.ModelsEvaluated(connection))
                    If (Me.BestModelID <> 0) Then

                        ' Time In Best
                        intBestModelSeconds = m_Experiment.TimeOfBestInSeconds(connection)
                        ' Shows time since the best model as total processing seconds minus the
                        ' best model's time, e.g. 3600 - 3000 = 600 seconds. A non-positive time
                        ' of best gives "n/a".
                        If (intBestModelSeconds > 0) Then strItemValue(2) = FormatTimeInSeconds(lngTotalSeconds - intBestModelSeconds) Else strItemValue(2) = "n/a"

                        ' Time In Plateau
                        intPlateauSeconds = m_Experiment.TimeOfPlateauInSeconds(0.1, connection)
                        ' Same subtraction for the plateau, with 0.1 passed as the plateau
                        ' argument. ModelsDuringPlateau gets the same 0.1, so the two plateau rows
                        ' use the same setting.
                        If (intPlateauSeconds > 0) Then strItemValue(4) = FormatTimeInSeconds(lngTotalSeconds - intPlateauSeconds) Else strItemValue(4) = "n/a"

                        ' Models Since Best
                        strCommand = clsDPModel.QueryStringForExperimentCount(m_Experiment.ID, intBestModelSeconds)
                        ' The count query is built from the experiment ID and intBestModelSeconds,
                        ' so it depends on the time of best having been read above.
                        strItemValue(3) = CStr(g_DBAccess.GetSingleValueAsLong(strCommand, connection, 0, 60, True, "ModelsSinceBest", False, False, False, ""))

                        ' Models During Plateau
                        strItemValue(5) = CStr(m_Experiment.ModelsDuringPlateau(0.1, connection))

                        ' Best Model End-State
                        If (Not (objModel Is Nothing)) Then

                            ' Model Variations Tried
                            strItemValue(8) = objModel.VariationsTriedString(connection)

                            ' Top 10 Input Replacements: Number Tried
                            strItemValue(9) = m_Experiment.BestModelTopInputsTriedReport(connection)

                            ' Input Removals: Number Tried
                            strItemValue(10) = m_Experiment.BestModelInputRemovalsTriedReport(connection)

                            ' Best Model Score.
                            strItemValue(6) = objModel.ExperimentScore.ToString("F3")

                            ' Improvement From Parent Model.
                            bolValid = False
                            ' bolValid is set through the ByRef argument. The F3 text is formatted
                            ' first, then gets a "+" prefix for non-negative values, so 0.25
                            ' becomes "+0.250" and -0.1 stays "-0.100". When bolValid is False the
                            ' text becomes "n/a" instead.
                            strItemValue(7) = objModel.ImprovementFromParentModel(bolValid, connection).ToString("F3")
                            If (bolValid) Then
                                If (objModel.ImprovementFromParentModel(bolValid, connection) >= 0) Then
                                    strItemValue(7) = "+" & strItemValue(7)
                                End If
                            Else
                                strItemValue(7) = "n/a"
                            End If

                        Else
                            ' No best model object was loaded, so each row that needs it shows
                            ' n/a.
                            strItemValue(8) = "n/a"
                            strItemValue(9) = "n/a"
                            strItemValue(10) = "n/a"

                            strItemValue(6) = "n/a"
                            strItemValue(7) = "n/a"

                        End If

                    Else

                        ' No best model yet: every row except processor time and models evaluated
                        ' shows n/a.
                        strItemValue(2) = "n/a"
                        strItemValue(4) = "n/a"
                        strItemValue(8) = "n/a"
                        strItemValue(9) = "n/a"
                        strItemValue(10) = "n/a"
                        strItemValue(6) = "n/a"
                        strItemValue(7) = "n/a"
                        strItemValue(3) = "n/a"
                        strItemValue(5) = "n/a"

                    End If

                End If

                ' If any have changed, refresh the grid
                bolChanged = False
                ReDim strItemData(1)
                ' Rows are created in index order. On the first call the list is empty, so Count
                ' equals the index at each step and all eleven rows are added with their labels.
                ' Later calls only rewrite changed values. This requires that nothing else adds or
                ' removes rows.
                For intItemIndex = 0 To 10
                    If (lvExperimentStatistics.Items.Count = intItemIndex) Then

                        ' Item not present - add it
                        strItemData(0) = ExperimentStatisticsEnumString(intItemIndex)
                        strItemData(1) = strItemValue(intItemIndex)

                        lvExperimentStatistics.Items.Add(New System.Windows.Forms.ListViewItem(strItemData))
                        bolChanged = True

                    Else

                        ' Item present - if data is changed, update it
                        If (lvExperimentStatistics.Items(intItemIndex).SubItems(1).Text <> strItemValue(intItemIndex)) Then
                            lvExperimentStatistics.Items(intItemIndex).SubItems(1).Text = strItemValue(intItemIndex)
                            bolChanged = True
                        End If

                    End If
                Next intItemIndex

                ' Adjust Inputs
                If (Engine_InNDMode() AndAlso (m_Experiment.AdjustExperimentState <> clsDPExperiment.AdjustExperimentStateEnum.Off)) Then

                    ' Add/Update the threshold
                    strItemData(0) = "ND:Input Threshold"
                    strItemData(1) = CStr(m_Experiment.AdjustExperimentContributionCountThreshold)
                    ' The threshold row is added only when exactly eleven rows exist and updated
                    ' only when exactly twelve do, so it always sits at index 11 after the fixed
                    ' rows.
                    If (lvExperimentStatistics.Items.Count = 11) Then
                        ' Item not present - add it
                        lvExperimentStatistics.Items.Add(New System.Windows.Forms.ListViewItem(strItemData))
                        bolChanged = True
                    ElseIf (lvExperimentStatistics.Items.Count = 12) Then
                        ' Item present - if data is changed, update it
                        If (lvExperimentStatistics.Items(11).SubItems(1).Text <> strItemData(1)) Then
                            lvExperimentStatistics.Items(11).SubItems(1).Text = strItemData(1)
                            bolChanged = True
                        End If
                    End If

                End If

                ' Update the list
                Interface_SetWindowRedraw(lvExperimentStatistics.Handle, True)
                ' Redraw is turned back on first, and Refresh is forced only when some row was
                ' added or changed.
                If (bolChanged) Then
                    lvExperimentStatistics.Refresh()
                End If

                ' Prepare to exit
                If (Not (objModel Is Nothing)) Then
                    objModel.ReleaseResources()
                End If

            End If

        Catch ex As Exception
            ' Redraw is turned back on here too, or a failure would leave the list frozen.
            Interface_SetWindowRedraw(lvExperimentStatistics.Handle, True)
            If (Not (objModel Is Nothing)) Then objModel.ReleaseResources()
            bolReturnValue = False
        End Try

        Return bolReturnValue

    End Function
    ''' <summary>
    ''' Writes the status paragraph, progress bar and Handle Plateau button for the experiment
    ''' state, between StartUpdate and EndUpdate on rtbExperimentStatus. The branches depend on the
    ''' state enum's ordering. States below CreatingRouting count as unscheduled, and any state
    ''' other than CreatingRouting or Halted counts as being processed.
    ''' </summary>
    Private Function UpdateExperimentStatus_Text(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim bolReturnValue As Boolean
        Dim bolAdjustEnabled As Boolean
        Dim bolAdjustPlateau As Boolean
        Dim strStageString As String

        Dim sngPercentComplete As Double

        bolReturnValue = True

        Try

            If (Not (m_Experiment Is Nothing)) Then

                ' Update Status Text
                rtbExperimentStatus.StartUpdate()
                ' Both flags stay False unless the processing branch finds a completed base model,
                ' so Handle Plateau is disabled in every other state.
                bolAdjustEnabled = False
                bolAdjustPlateau = False

                If (m_Experiment.State < clsDPExperiment.ExperimentStateEnum.CreatingRouting) Then

                    ' Experiment is not yet scheduled for processing
                    pnlExperimentStatusText.BackColor = SystemColors.Info

                    If (Engine_HaveActiveProcessing()) Then

                        ' Active processing will result in a scheduling - report the data cleaning status
                        sngPercentComplete = Database_ProjectDataCleaningPercentComplete(m_Experiment.ProjectID, connection)
                        ' The cleaning percentage is a fraction. Values strictly between 0 and 1
                        ' show the bar, e.g. 0.37 gives a bar value of 37. Values of 0 or less
                        ' mean cleaning has not begun, and 1 or more means it is finalizing.
                        If (sngPercentComplete > 0) AndAlso (sngPercentComplete < 1) Then

                            ' Data Cleaning Active
                            rtbExperimentStatus.AddText("The experiment is waiting for data cleaning to complete.")

                            ' Display the progress bar
                            prgPreModelStatus.Value = CInt(sngPercentComplete * 100)
                            prgPreModelStatus.Visible = True

                        Else

                            ' Data Cleaning Inactive
                            prgPreModelStatus.Visible = False

                            If (sngPercentComplete <= 0) Then

                                ' Data Cleaning Has Not Started
                                rtbExperimentStatus.AddText("The experiment is waiting for data cleaning to begin.")

                            Else

                                ' Data Cleaning Completing
                                rtbExperimentStatus.AddText("The experiment is waiting for data cleaning to finalize.")

                            End If

                        End If

                    Else

                        ' Inactive processing will result in the queue remaining the same and we will only schedule it after it
                        ' is selected
                        rtbExperimentStatus.AddText("The experiment will begin when processing is started.")

                    End If

                ElseIf (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.CreatingRouting) Then

                    ' Experiment is currently being routed
                    pnlExperimentStatusText.BackColor = SystemColors.Info
                    rtbExperimentStatus.AddText("The experiment data is being allocated.")

                ElseIf (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted) Then

                    ' Experiment is no longer being processed
                    pnlExperimentStatusText.BackColor = Color.Bisque
                    ' A halted experiment gets a Bisque background and the halt reason, followed
                    ' by the best model line if there is a best model.
                    rtbExperimentStatus.AddText(m_Experiment.HaltReasonString(connection))
                    If (Me.BestModelID <> 0) Then
                        ' The best model line gets the ShowBestModel action only when the model
                        ' subpanel is not auto-selecting the best model; otherwise action 0 is
                        ' passed.
                        rtbExperimentStatus.AddText(Me.UpdateExperimentStatus_BestModelStatusString(connection), CInt(IIf(m_Subpanel_Model.AutoselectBest, 0, RichTextActionEnum.ShowBestModel)), RichTextFontEnum.ItalicText)
                    Else
                        rtbExperimentStatus.AddText("First model not yet available.", 0, CType(-1, RichTextFontEnum))
                    End If
                    prgPreModelStatus.Visible = False

                Else

                    ' Experiment is being processed
                    pnlExperimentStatusText.BackColor = SystemColors.Info

                    ' Halt Pending
                    rtbExperimentStatus.AddText(m_Experiment.HaltPendingConditionString(connection), RichTextActionEnum.IndentText, 0, tooltip:=m_Experiment.ActionDescription(False, connection))

                    ' Best Model
                    rtbExperimentStatus.AddText(Me.UpdateExperimentStatus_BestModelStatusString(connection), CInt(IIf(m_Subpanel_Model.AutoselectBest, 0, RichTextActionEnum.ShowBestModel)), RichTextFontEnum.ItalicText)

                    ' List work being done
                    rtbExperimentStatus.AddText(Me.UpdateExperimentStatus_ActiveWorkStatusString(connection), RichTextActionEnum.RemoveLastCarriageReturn, RichTextFontEnum.ItalicText)

                    If (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Paused) Then

                        ' Paused
                        rtbExperimentStatus.AddText("This experiment is currently paused.", 0, RichTextFontEnum.ItalicText)
                        prgPreModelStatus.Visible = False

                    ElseIf (m_Experiment.State = clsDPExperiment.ExperimentStateEnum.PendingProcessor) Then

                        ' Paused
                        rtbExperimentStatus.AddText("All processing is currently paused.", 0, RichTextFontEnum.ItalicText)
                        prgPreModelStatus.Visible = False

                    Else

                        ' Processing
                        sngPercentComplete = 0

                        ' Before the base model completes, progress is read with the flag True and
                        ' labelled "Base". Afterwards it is read with False and labelled "Next",
                        ' or "Next full" when partial models can be used.
                        If (Database_ExperimentHasCompletedBaseModel(m_Experiment.ID, connection)) Then

                            ' Determine whether we can handle plateau/adjust inputs
                            If (m_Experiment.AdjustExperimentState = clsDPExperiment.AdjustExperimentStateEnum.Off) Then
                                ' With AdjustExperimentState Off the button offers Handle Plateau.
                                ' Any other value shows it as Handling Plateau in gold.
                                bolAdjustPlateau = True
                            Else
                                bolAdjustEnabled = True
                            End If

                            ' Residual
                            sngPercentComplete = Database_ExperimentHighestNeuralWorkUnitCompletionPercentage(m_Experiment.ID, False, connection)

                            If (m_Experiment.CanUsePartialModels(connection)) Then
                                strStageString = "Next full"
                            Else
                                strStageString = "Next"
                            End If

                        Else

                            ' Base
                            sngPercentComplete = Database_ExperimentHighestNeuralWorkUnitCompletionPercentage(m_Experiment.ID, True, connection)
                            strStageString = "Base"

                        End If

                        ' A fraction of 0 means pending, and 1 or more means completing. Values in
                        ' between show the bar and a whole percentage: for 0.456, CInt gives a bar
                        ' value of 46 and "P0" also rounds to 46.
                        If (sngPercentComplete = 0) Then
                            prgPreModelStatus.Visible = False
                            rtbExperimentStatus.AddText(strStageString & " model is pending processing.", 0, RichTextFontEnum.ItalicText)
                        ElseIf (sngPercentComplete < 1) Then
                            prgPreModelStatus.Value = CInt(sngPercentComplete * 100)
                            prgPreModelStatus.Visible = True
                            rtbExperimentStatus.AddText(strStageString & " model is " & sngPercentComplete.ToString("P0") & " complete.", 0, RichTextFontEnum.ItalicText)
                        Else
                            prgPreModelStatus.Visible = False
                            rtbExperimentStatus.AddText(strStageString & " model is completing processing.", 0, RichTextFontEnum.ItalicText)
                        End If

                    End If

                End If

                ' Handle Plateau button
                btnHandlePlateau.Enabled = (bolAdjustPlateau OrElse bolAdjustEnabled)

                ' UseVisualStyleBackColor must be False for the gold BackColor to show, and it is
                ' set back to True for the normal look.
                If (bolAdjustEnabled) Then
                    btnHandlePlateau.Text = "Handling Plateau"
                    btnHandlePlateau.UseVisualStyleBackColor = False
                    btnHandlePlateau.BackColor = Color.Gold
                Else
                    btnHandlePlateau.Text = "Handle Plateau"
                    btnHandlePlateau.BackColor = SystemColors.InactiveBorder
                    btnHandlePlateau.UseVisualStyleBackColor = True
                End If

                ' Set background color
                rtbExperimentStatus.BackColor = pnlExperimentStatusText.BackColor
                ' EndUpdate is also called in the Catch, so an exception cannot leave the text box
                ' in update mode.
                rtbExperimentStatus.EndUpdate()

            End If

        Catch ex As Exception
            rtbExperimentStatus.EndUpdate()
            bolReturnValue = False
        End Try

        Return bolReturnValue

    End Function

#End Region

End Class
