' Drives one project's dashboard: an overview tab of experiments and top models, a
' model-comparison grid, and a settings tab for project name, notes and data allocation, with
' model and processing subpanels docked below. UpdateContext rebinds grid queries and reloads the
' project when the project changes or a refresh was deferred, while HandleTimer re-runs the
' queries of the tab on show and keeps the best model selected when auto-select is on. All grid
' clicks funnel into HandleNewExperimentSelection or HandleNewModelSelection, which own
' m_SelectedExperiment, m_SelectedModel and CurrentModelID and resync the other grids.
' InitializeResources must run before the timer or context calls, because they use the grid
' wrappers it creates.
Imports System.Reflection
Imports PLUSManaged

''' <summary>
''' Handles the display of the main dashboard screen.
''' </summary>
''' <remarks></remarks>
Friend Class ctlDPPanel_ProjectDashboard
    Inherits ctlDPPanel

#Region "Class Variables and Constructor"

    ''' <summary>
    ''' Members are numbered from zero, so Overview is 0, ModelComparison 1 and Settings 2, and
    ''' NumberOfTabs (3) serves only as the upper bound RequestTab checks against.
    ''' </summary>
    Public Enum TabEnum
        Overview
        ModelComparison
        Settings

        NumberOfTabs
    End Enum

    ''' <summary>
    ''' The three wrappers stay Nothing until InitializeResources binds them to their grids; most
    ''' methods below use them without a null check.
    ''' </summary>
    Private m_GridWrapper_Models As clsDPDataGridViewWrapper = Nothing
    Private m_GridWrapper_OverviewModels As clsDPDataGridViewWrapper = Nothing
    Private m_GridWrapper_OverviewExperiments As clsDPDataGridViewWrapper = Nothing

    Private m_Refreshing_Models As Boolean = False
    Private m_Subpanel_Processing As New ctlDPSubpanel_Processing
    Private m_Subpanel_Model As New ctlDPSubpanel_Model

    ''' <summary>
    ''' Cached selections: set by the HandleNew... methods and read by the buttons, context menus
    ''' and notes editor, so they must be cleared whenever the selected object stops being valid.
    ''' </summary>
    Private m_SelectedExperiment As clsDPExperiment = Nothing
    Private m_SelectedModel As clsDPModel = Nothing
    ''' <summary>
    ''' Compared against CurrentProjectID in UpdateContext to detect a project switch; Nothing
    ''' forces a full reload there.
    ''' </summary>
    Private m_Project As clsDPProject = Nothing

    ''' <summary>
    ''' Set by HandleTimer while the panel is hidden, so the next UpdateContext rebuilds everything
    ''' even if the project ID has not changed, and cleared once that rebuild starts.
    ''' </summary>
    Private m_RefreshDisplay As Boolean = False
    ''' <summary>
    ''' True only while UpdateOverviewExperimentSelection loads notes into rtbExperimentNotes, so
    ''' rtbExperimentNotes_TextChanged does not write the loaded text back to the experiment.
    ''' </summary>
    Private m_LoadingDisplay As Boolean = False
#End Region

    ''' <summary>
    ''' Initializes the panel and sets up all connections and initial information. 
    ''' </summary>
    ''' <param name="errorMessage">(output, optional) Error message if there was a problem during the operation.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    ''' <remarks>This routine should be called immediately after instantiating any generic panel.</remarks>
    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean

        ' The base result is kept but can be overwritten with False by any later step; a later
        ' success never turns it back to True.
        returnValue = MyBase.InitializeResources(container, errorMessage, connection)

        Try
            m_GridWrapper_Models = New clsDPDataGridViewWrapper(dgvModels)

            Dim comboColumns As New List(Of clsNDComboColumn)
            comboColumns.Add(clsDPExperiment.ComboColumnForExperimentState)
            ' The experiments grid gets a combo column for the experiment state, built by
            ' clsDPExperiment, so that column shows through the supplied combo column definition.
            m_GridWrapper_OverviewExperiments = New clsDPDataGridViewWrapper(dgvOverviewExperiments, False, comboColumns)

            m_GridWrapper_OverviewModels = New clsDPDataGridViewWrapper(dgvOverviewModels)

            ' The model subpanel fills the first half of the bottom split container and the
            ' processing subpanel the second; both receive the same errorMessage variable, so a
            ' failure in the second replaces the text of the first.
            m_Subpanel_Model.Dock = DockStyle.Fill
            sptBottom.Panel1.Controls.Add(m_Subpanel_Model)
            If m_Subpanel_Model.InitializeResources(Me, errorMessage, connection) = False Then
                returnValue = False
                errorMessage = "Model subpanel failed: " & errorMessage
            End If
            ' Both the model subpanel and the models grid query in UpdateContext use the SetAside
            ' allocation set, so they describe the same data split.
            m_Subpanel_Model.SetDataAllocationSet(clsDPDataAllocation.DataAllocationSetEnum.SetAside)

            m_Subpanel_Processing.Dock = DockStyle.Fill
            sptBottom.Panel2.Controls.Add(m_Subpanel_Processing)
            If m_Subpanel_Processing.InitializeResources(Me, errorMessage, connection) = False Then
                returnValue = False
                errorMessage = "Processing subpanel failed: " & errorMessage
            End If

        Catch ex As Exception
            returnValue = False
            ' Any exception replaces the whole message with one built from the exception and this
            ' method, dropping any subpanel text gathered so far.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
        End Try

        Return returnValue

    End Function
    ''' <summary>
    ''' Runs on each timer tick: it refreshes the overview models grid every time, the grids of the
    ''' tab on show, both subpanels, and marks the display for a full rebuild when the panel is
    ''' hidden. Failures only turn the result False and are reported once through
    ''' GenerateFailMessage at the end.
    ''' </summary>
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean
        returnValue = MyBase.HandleTimer(connection)
        Try
            m_Refreshing_Models = True
            ' The overview models grid is refreshed whatever tab is on show, because BestModelID
            ' reads its top row and auto-select depends on it being current.
            If m_GridWrapper_OverviewModels IsNot Nothing AndAlso m_Subpanel_Model IsNot Nothing Then
                If m_GridWrapper_OverviewModels.Refresh(0, , , m_Subpanel_Model.AutoselectBest, connection) = False Then
                    returnValue = False
                End If
                m_Refreshing_Models = False
                ' After the refresh the top row may have changed; for example if auto-select is
                ' on, the current model is 12 and the top row is now 15, model 15 is selected and
                ' both grids resynced.
                If m_Subpanel_Model.AutoselectBest AndAlso CurrentModelID <> BestModelID() Then
                    If HandleNewModelSelection(BestModelID(), ModelSelectionSourceEnum.AutoselectBest) = False Then
                        returnValue = False
                    End If
                End If
            End If

            ' Only the tab on show re-runs its queries; the Settings tab is not refreshed on the
            ' timer.
            If tctProjectTabs.SelectedTab Is tabOverview Then
                If m_GridWrapper_OverviewExperiments.Refresh(0, , , False, connection) = False Then
                    returnValue = False
                End If

                If returnValue = True Then
                    ' The count query is asked for a single long, with 0 passed as the default; a
                    ' count of 7 shows "7 Models Evaluated", while 0 or less clears the second
                    ' caption.
                    Dim tempCount As Long = g_DBAccess.GetSingleValueAsLong(clsDPModel.QueryStringForProjectCount(CurrentProjectID), connection, 0, 60, True, "ProjectCount")
                    If tempCount > 0 Then
                        grpOverviewModels.SetText2(tempCount & " Models Evaluated")
                    Else
                        grpOverviewModels.ClearText2()
                    End If
                End If

                ' Update the experiment display
                If returnValue = True Then
                    returnValue = UpdateExperimentDisplay(connection)
                End If

                ' AutoSelect current experiment
                If returnValue = True AndAlso m_SelectedExperiment Is Nothing AndAlso m_GridWrapper_OverviewExperiments.SelectedID > 0 Then
                    returnValue = HandleNewExperimentSelection(m_GridWrapper_OverviewExperiments.SelectedID)
                End If

            ElseIf tctProjectTabs.SelectedTab Is tabModels Then
                ' On the comparison tab the models grid is refreshed and the same auto-select-best
                ' check as above is repeated, since that grid's selection also follows
                ' CurrentModelID.
                m_Refreshing_Models = True
                If m_GridWrapper_Models.Refresh(0, , , , connection) = False Then
                    returnValue = False
                End If
                m_Refreshing_Models = False
                If m_Subpanel_Model.AutoselectBest AndAlso CurrentModelID <> BestModelID() Then
                    If HandleNewModelSelection(BestModelID(), ModelSelectionSourceEnum.AutoselectBest) = False Then
                        returnValue = False
                    End If
                End If
            End If

            ' Subpanels are ticked on every call, even when an earlier step failed, so they keep
            ' running independently of this panel's errors.
            If m_Subpanel_Model.HandleTimer() = False Then returnValue = False
            If m_Subpanel_Processing.HandleTimer() = False Then returnValue = False

            ' While hidden, the data shown may go stale, so the flag makes the next UpdateContext
            ' do a full project reload rather than a light resync.
            If PanelIsVisible() = False Then
                m_RefreshDisplay = True
            End If

        Catch ex As Exception
            returnValue = False
        End Try

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod)
        Return returnValue

    End Function
    ''' <summary>
    ''' Tab numbers outside 0 to 2 are ignored but still return True; only an exception from
    ''' SelectTab gives False.
    ''' </summary>
    Public Overrides Function RequestTab(tabNumber As Integer) As Boolean
        Dim returnValue As Boolean = True
        Try
            If tabNumber >= 0 AndAlso tabNumber < TabEnum.NumberOfTabs Then
                tctProjectTabs.SelectTab(tabNumber)
            End If
        Catch ex As Exception
            returnValue = False
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Does nothing while the panel is hidden. When shown, it reloads project data if needed, syncs
    ''' the experiment selection, rebinds both model grid queries, picks the current model according
    ''' to the tab on show and auto-select, then updates both subpanels.
    ''' </summary>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean


        Dim returnValue As Boolean = MyBase.UpdateContext(connection)
        If PanelIsVisible() Then
            Me.SuspendLayout()

            ' A full rebuild happens on first use, on a project switch, or when HandleTimer found
            ' the panel hidden; otherwise only the experiment selection is resynced in the else
            ' branch.
            If m_Project Is Nothing OrElse m_Project.ID <> CurrentProjectID OrElse m_RefreshDisplay Then
                ' NEW PROJECT. Update all project-specific information and queries 
                m_Project = Database_ProjectForID(CurrentProjectID)
                m_RefreshDisplay = False

                'Project has changed, so is this experiment still valid?
                If m_SelectedExperiment IsNot Nothing AndAlso m_SelectedExperiment.ProjectID <> CurrentProjectID Then
                    m_SelectedExperiment = Nothing
                End If

                If m_GridWrapper_OverviewExperiments.SetQuery(clsDPExperiment.QueryStringForDisplay(CurrentProjectID), connection) = False Then
                    returnValue = False
                Else
                    HandleNewExperimentSelection(m_GridWrapper_OverviewExperiments.SelectedID)
                End If

                If UpdateOverviewExperimentSelection() = False Then returnValue = False
                If UpdateExperimentDisplay(connection) = False Then returnValue = False
                If UpdateSettingsTab(connection) = False Then returnValue = False


            Else
                ' Even without a reload, the cached experiment is brought in line with the grid's
                ' selection, since HandleNewExperimentSelection does nothing when the IDs already
                ' match.
                HandleNewExperimentSelection(m_GridWrapper_OverviewExperiments.SelectedID)
            End If

            ' Update the info boxes
            If m_GridWrapper_OverviewExperiments.RowCount > 0 Then
                If SetInfoBox(frmDPMain.InfoBoxIndexEnum.ProjectDashboard_HaveExperiments, frmDPMain.InfoBoxLocationEnum.TopCenter) = False Then
                    returnValue = False
                End If
            Else
                If SetInfoBox(frmDPMain.InfoBoxIndexEnum.ProjectDashboard_NoExperiments, frmDPMain.InfoBoxLocationEnum.TopCenter) = False Then
                    returnValue = False
                End If
            End If

            If m_Project IsNot Nothing Then

                ' Both model queries are rebound on every visible call, not only on a project
                ' switch; they depend on the project type and allocation set, so they need
                ' m_Project.
                If m_GridWrapper_Models.SetQuery(clsDPModel.QueryStringForProjectDisplay(CurrentProjectID, m_Project.ProjectType, 0, clsDPDataAllocation.DataAllocationSetEnum.SetAside), connection) = False Then
                    returnValue = False
                End If
                If m_GridWrapper_OverviewModels.SetQuery(clsDPModel.QueryStringForProjectDisplay_Brief(CurrentProjectID), connection) = False Then
                    returnValue = False
                End If

                ' On the comparison tab the models grid's selection wins. Elsewhere, auto-select
                ' runs first and then the overview grid's selection is applied; if that row is not
                ' the best, HandleNewModelSelection switches AutoselectBest off, so the check
                ' below does not undo the user's row. The AutoselectBest source means neither grid
                ' is skipped when resyncing.
                If tctProjectTabs.SelectedTab Is tabModels Then
                    If m_GridWrapper_Models.SelectedID <> 0 AndAlso CurrentModelID <> m_GridWrapper_Models.SelectedID Then
                        If HandleNewModelSelection(m_GridWrapper_Models.SelectedID, ModelSelectionSourceEnum.AutoselectBest) = False Then returnValue = False
                    End If
                Else
                    If m_Subpanel_Model.AutoselectBest AndAlso CurrentModelID <> BestModelID() Then
                        If HandleNewModelSelection(BestModelID, ModelSelectionSourceEnum.AutoselectBest) = False Then
                            returnValue = False
                        End If
                    End If
                    If m_GridWrapper_OverviewModels.SelectedID <> 0 AndAlso CurrentModelID <> m_GridWrapper_OverviewModels.SelectedID Then
                        If HandleNewModelSelection(m_GridWrapper_OverviewModels.SelectedID, ModelSelectionSourceEnum.AutoselectBest) = False Then
                            returnValue = False
                        End If
                    End If
                End If

                ' Final pass: if auto-select is still on after the grid selections, the best model
                ' replaces whatever they chose.
                If m_Subpanel_Model.AutoselectBest AndAlso CurrentModelID <> BestModelID() Then
                    If HandleNewModelSelection(BestModelID(), ModelSelectionSourceEnum.AutoselectBest) = False Then
                        returnValue = False
                    End If
                End If

                ' The model subpanel's allocation type follows the project's data allocation; this
                ' runs before the subpanel's own UpdateContext below so that update sees the new
                ' type.
                m_Subpanel_Model.SetAllocationType(m_Project.DataAllocation.AllocationType, connection)
            End If

            ' Subpanels are updated last so they see the CurrentModelID and selections settled
            ' above.
            If m_Subpanel_Model.UpdateContext(connection) = False Then returnValue = False

            If m_Subpanel_Processing.UpdateContext(connection) = False Then returnValue = False
            Me.ResumeLayout()

        End If


        Return returnValue

    End Function
    ''' <summary>
    ''' The base resources are released first, then each subpanel; a failure in one does not stop
    ''' the other from being released, it only makes the result False.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean

        Dim returnValue As Boolean

        returnValue = MyBase.ReleaseResources

        Try
            If m_Subpanel_Model IsNot Nothing AndAlso m_Subpanel_Model.ReleaseResources = False Then returnValue = False
            If m_Subpanel_Processing IsNot Nothing AndAlso m_Subpanel_Processing.ReleaseResources = False Then returnValue = False
        Catch ex As Exception
            returnValue = False
        End Try

        Return returnValue

    End Function

#Region "Tab Functions - Overview"

    ''' <summary>
    ''' Switching tabs reruns UpdateContext without a connection, which re-applies the model
    ''' selection rule for the new tab.
    ''' </summary>
    Private Sub tctProjectTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tctProjectTabs.SelectedIndexChanged
        UpdateContext()
    End Sub

    ''' <summary>
    ''' Handles addition of a new experiment
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAddExperiment_Click(sender As Object, e As EventArgs) Handles btnAddExperiment.Click
        ' Both add-experiment buttons and the context menu open the experiment-creation panel for
        ' the current project.
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.CreateExperiment, CurrentProjectID)
    End Sub
    Private Sub btnAddExperiment2_Click(sender As Object, e As EventArgs) Handles btnAddExperiment2.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.CreateExperiment, CurrentProjectID)
    End Sub
    ''' <summary>
    ''' Updates the experiment display.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateOverviewExperimentSelection() As Boolean
        ' Mirrors m_SelectedExperiment into the buttons, the notes editor and the experiments
        ' grid. With an experiment, its notes are loaded and its row is selected, and the result
        ' is SelectID's result; with none, the controls are disabled and cleared.
        UpdateOverviewExperimentSelection = True

        ' Raised before the notes editor is loaded and cleared in Finally, so even after an
        ' exception TextChanged events resume saving notes.
        m_LoadingDisplay = True
        Try
            If m_SelectedExperiment IsNot Nothing Then
                btnOpenExperiment.Enabled = True
                btnViewSettings.Enabled = True
                btnDeleteExperiment.Enabled = True
                rtbExperimentNotes.Enabled = True

                rtbExperimentNotes.Rtf = m_SelectedExperiment.Notes
                grpExperimentNotes.Text = "Notes on " & m_SelectedExperiment.Name

                UpdateOverviewExperimentSelection = m_GridWrapper_OverviewExperiments.SelectID(m_SelectedExperiment.ID)
            Else
                btnOpenExperiment.Enabled = False
                btnViewSettings.Enabled = False
                btnDeleteExperiment.Enabled = False
                rtbExperimentNotes.Enabled = False
                grpExperimentNotes.Text = "Notes"
                rtbExperimentNotes.Rtf = ""
            End If
        Catch ex As Exception
            UpdateOverviewExperimentSelection = False
        Finally
            m_LoadingDisplay = False
        End Try
    End Function

#End Region

#Region "Display experiments"
    ''' <summary>
    ''' Returns the ID of the model that should be considered best for comparison purposes. This is the best model for the experiment
    ''' if an experiment is selected or the best model overall.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BestModelID() As Integer
        ' The best model is whatever the overview models grid reports as its top ID, so it follows
        ' that grid's query and its last refresh; HandleTimer refreshes it before each comparison.
        Return m_GridWrapper_OverviewModels.TopID
    End Function
    ''' <summary>
    ''' Tells HandleNewModelSelection which grid started a selection, so that grid is not resynced
    ''' on itself; AutoselectBest and Unset resync both grids.
    ''' </summary>
    Private Enum ModelSelectionSourceEnum
        Unset
        AutoselectBest
        OverviewModels
        ModelsGrid
    End Enum
    ''' <summary>
    ''' Handles a new model being selected.
    ''' </summary>
    ''' <param name="newModelID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HandleNewModelSelection(newModelID As Integer, modelSelectionSource As ModelSelectionSourceEnum) As Boolean

        ' A repeat of the current ID does nothing and returns True. A new ID updates
        ' CurrentModelID and m_SelectedModel, sets AutoselectBest to whether the ID equals
        ' BestModelID, updates the model subpanel, then resyncs each grid except the source; for
        ' example a click on model 42 in the overview grid resyncs only the models grid.
        HandleNewModelSelection = True

        If CurrentModelID <> newModelID Then
            CurrentModelID = newModelID
            m_SelectedModel = Database_ModelForModelID(newModelID)

            ' Picking a model other than the top one turns auto-select off, and picking the top
            ' one turns it on, so later ticks only follow the best model while the user's choice
            ' is the best one.
            m_Subpanel_Model.AutoselectBest = (newModelID = BestModelID())
            If m_Subpanel_Model.UpdateContext = False Then HandleNewModelSelection = False

            If modelSelectionSource <> ctlDPPanel_ProjectDashboard.ModelSelectionSourceEnum.OverviewModels Then
                If UpdateOverviewModelSelection() = False Then HandleNewModelSelection = False
            End If

            If modelSelectionSource <> ctlDPPanel_ProjectDashboard.ModelSelectionSourceEnum.ModelsGrid Then
                If UpdateModelGridSelection() = False Then HandleNewModelSelection = False
            End If
        End If

    End Function
    Private Sub lblProcessingList_Click(sender As Object, e As EventArgs) Handles lblProcessingList.Click
        ' The experiment's processing list becomes the current processing list before the panel
        ' switches to list management.
        CurrentProcessingListID = m_SelectedExperiment.ProcessingListID
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageProcessingLists)
    End Sub
    Private Function UpdateOverviewModelSelection() As Boolean
        ' Skipped when no positive model ID is current. The Refresh result itself is not checked;
        ' only an exception gives False.
        UpdateOverviewModelSelection = True

        If CurrentModelID > 0 Then
            Try
                m_GridWrapper_OverviewModels.Refresh(CurrentModelID)
            Catch ex As Exception
                UpdateOverviewModelSelection = False
            End Try
        End If

    End Function

    ''' <summary>
    ''' Only right clicks on data rows count; RowIndex -1 is the header row. The clicked row is
    ''' selected first, and the menu items are then enabled from m_SelectedModel as it stands after
    ''' that selection.
    ''' </summary>
    Private Sub dgvOverviewModels_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvOverviewModels.CellMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex > -1 Then
            ' If we have a selected row AND we right-clicked on that row
            m_GridWrapper_OverviewModels.SelectRowIndex(e.RowIndex, True)

            If m_SelectedModel IsNot Nothing Then
                mitOpenExperimentForModel.Enabled = True
                mitOpenModelInNeuroSolutions.Enabled = True
                mitOpenModelInNeuroSolutionsForExcel.Enabled = True
                ' Partial-output models can never go on the production list. Others toggle between
                ' remove, when they already have a production definition, and add, which is
                ' refused for garbage-collected models.
                If m_SelectedModel.ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs Then
                    mitAddToProductionModelList.Enabled = False
                Else
                    mitAddToProductionModelList.Enabled = True
                    If m_SelectedModel.HasProductionDefinition() Then
                        mitAddToProductionModelList.Text = "Remove from Production Model List"
                        mitAddToProductionModelList.Enabled = True
                    Else
                        mitAddToProductionModelList.Text = "Add to Production Model List"
                        mitAddToProductionModelList.Enabled = (m_SelectedModel.State <> clsDPModel.ModelStateEnum.GarbageCollected)
                    End If
                End If

            Else
                m_SelectedModel = Nothing
                mitOpenExperimentForModel.Enabled = False
                mitAddToProductionModelList.Enabled = False
                mitAddToProductionModelList.Text = "Add to Production Model List"
                mitOpenModelInNeuroSolutions.Enabled = False
                mitOpenModelInNeuroSolutionsForExcel.Enabled = False
            End If

            ' The menu opens at the cursor's screen position rather than relative to the grid.
            mnuOverviewModels.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub

    Private Sub dgvOverviewModels_SelectionChanged(sender As Object, e As EventArgs) Handles dgvOverviewModels.SelectionChanged
        ' Ignored while the wrapper suppresses selection changes and when the overview tab is not
        ' on show, so programmatic resyncs and hidden grids do not change the current model.
        If dgvOverviewModels.CurrentRow IsNot Nothing AndAlso m_GridWrapper_OverviewModels.IgnoreSelectionChanges = False AndAlso dgvOverviewModels.CurrentRow.Cells("ID") IsNot Nothing AndAlso tctProjectTabs.SelectedTab Is tabOverview Then
            Dim selectedModelID As Integer = CInt(dgvOverviewModels.CurrentRow.Cells("ID").Value)
            ' An ID of 0 clears m_SelectedModel but leaves CurrentModelID untouched.
            If selectedModelID <> 0 Then
                HandleNewModelSelection(selectedModelID, ModelSelectionSourceEnum.OverviewModels)
            Else
                m_SelectedModel = Nothing
            End If
        End If
    End Sub

    Private Sub dgvOverviewExperiments_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgvOverviewExperiments.CellMouseClick
        ' As with the models grid, a right click first selects the clicked data row so the context
        ' menu acts on it.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso e.RowIndex > -1 Then
            ' If we have a selected row AND we right-clicked on that row
            m_GridWrapper_OverviewExperiments.SelectRowIndex(e.RowIndex, True)
            mnuExperimentList.Show(Cursor.Position.X, Cursor.Position.Y)
        End If
    End Sub

    Private Sub dgvOverviewExperiments_DoubleClick(sender As Object, e As EventArgs) Handles dgvOverviewExperiments.DoubleClick
        ' Double-clicking a row opens the experiment through the same path as the Open button,
        ' which returns without effect when no experiment is selected.
        btnOpenExperiment.PerformClick()
    End Sub
    Private Sub dgvOverviewExperiments_SelectionChanged(sender As Object, e As EventArgs) Handles dgvOverviewExperiments.SelectionChanged
        If dgvOverviewExperiments.CurrentRow IsNot Nothing AndAlso m_GridWrapper_OverviewExperiments.IgnoreSelectionChanges = False AndAlso dgvOverviewExperiments.CurrentRow.Cells("ID") IsNot Nothing Then
            ' The ID comes from the wrapper's SelectedID rather than the row cell; 0 is ignored so
            ' the current experiment stays selected.
            Dim selectedExperimentID As Integer = m_GridWrapper_OverviewExperiments.SelectedID
            If selectedExperimentID <> 0 Then
                HandleNewExperimentSelection(selectedExperimentID)
            End If
        End If
    End Sub
    Private Sub btnDeleteExperiment_Click(sender As Object, e As EventArgs) Handles btnDeleteExperiment.Click
        DeleteSelectedExperiment()
    End Sub
    Private Sub btnOpenExperiment_Click(sender As Object, e As EventArgs) Handles btnOpenExperiment.Click
        OpenSelectedExperiment()
    End Sub

    Private Sub btnViewSettings_Click(sender As Object, e As EventArgs) Handles btnViewSettings.Click
        ViewSelectedExperimentSettings()
    End Sub
    Private Sub rtbExperimentNotes_TextChanged(sender As Object, e As EventArgs) Handles rtbExperimentNotes.TextChanged
        ' Every edit is saved at once through SetNotes, except while m_LoadingDisplay shows the
        ' notes are being loaded.
        If m_SelectedExperiment IsNot Nothing AndAlso m_LoadingDisplay = False Then
            m_SelectedExperiment.SetNotes(rtbExperimentNotes.Rtf)
        End If
    End Sub

    ''' <summary>
    ''' Handles a new experiment being selected.
    ''' </summary>
    ''' <param name="newExperimentID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function HandleNewExperimentSelection(newExperimentID As Integer) As Boolean

        ' Reloads only when no experiment is cached or the ID differs, then refreshes the
        ' selection controls and the summary; both run without a connection.
        HandleNewExperimentSelection = True

        If m_SelectedExperiment Is Nothing OrElse m_SelectedExperiment.ID <> newExperimentID Then
            m_SelectedExperiment = Database_ExperimentForID(newExperimentID)

            If UpdateOverviewExperimentSelection() = False Then HandleNewExperimentSelection = False

            If UpdateExperimentDisplay() = False Then HandleNewExperimentSelection = False

        End If

    End Function
    Private Function UpdateExperimentDisplay(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Builds the title, processing summary and the model and input reports from the selected
        ' experiment, or placeholders and disabled groups when none is selected. Each label is
        ' written only when its text differs, so the repeated timer calls leave unchanged labels
        ' alone.
        Dim experimentTitle, modelCount, inputCount, processingSummary As String

        UpdateExperimentDisplay = True

        If m_SelectedExperiment IsNot Nothing Then
            experimentTitle = "Experiment: " & m_SelectedExperiment.Name
            processingSummary = m_SelectedExperiment.ProcessingDescription(connection)
            modelCount = m_SelectedExperiment.ModelsEvaluatedReport(False, connection)
            inputCount = m_SelectedExperiment.InputsEvaluatedReport(False, connection)

            grpSelectedExperiment.Enabled = True
            grpOverviewModels.Enabled = True
        Else
            experimentTitle = "Selected Experiment"
            processingSummary = ""
            modelCount = "..."
            inputCount = "..."

            grpSelectedExperiment.Enabled = False
            grpOverviewModels.Enabled = False

        End If

        If grpSelectedExperiment.Text <> experimentTitle Then
            grpSelectedExperiment.Text = experimentTitle
        End If

        If lblProcessingList.Text <> processingSummary Then
            lblProcessingList.Text = processingSummary
        End If
        If lblModelCount.Text <> modelCount Then
            lblModelCount.Text = modelCount
        End If
        If lblInputCount.Text <> inputCount Then
            lblInputCount.Text = inputCount
        End If
    End Function


#End Region

#Region "Overview Experiments Context Menu"
    Private Sub mitOpenExperiment_Click(sender As Object, e As EventArgs) Handles mitOpenExperiment.Click
        OpenSelectedExperiment()
    End Sub
    Private Sub mitViewExperimentSettings_Click(sender As Object, e As EventArgs) Handles mitViewExperimentSettings.Click
        ViewSelectedExperimentSettings()
    End Sub
    Private Sub mitDeleteExperiment_Click(sender As Object, e As EventArgs) Handles mitDeleteExperiment.Click
        DeleteSelectedExperiment()
    End Sub
    Private Sub mitCreateNewExperiment_Click(sender As Object, e As EventArgs) Handles mitCreateNewExperiment.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.CreateExperiment, CurrentProjectID)
    End Sub
    Private Sub mitViewResults_Click(sender As Object, e As EventArgs) Handles mitViewResults.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ViewOutputs)
    End Sub
    Private Sub mitOpenExperimentForModel_Click(sender As Object, e As EventArgs) Handles mitOpenExperimentForModel.Click
        ' Opens the dashboard of the experiment that produced the right-clicked model; models with
        ' experiment ID 0 are ignored.
        If m_SelectedModel IsNot Nothing AndAlso m_SelectedModel.ExperimentID <> 0 Then
            ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, CurrentProjectID, m_SelectedModel.ExperimentID)
        End If
    End Sub
    Private Sub mitAddToProductionModelList_Click(sender As Object, e As EventArgs) Handles mitAddToProductionModelList.Click
        ' The production list, open and export commands are handled by the model subpanel, which
        ' acts on the model it currently shows.
        If m_Subpanel_Model IsNot Nothing Then
            m_Subpanel_Model.HandleModelProductionListCommand()
        End If
    End Sub
    Private Sub mitOpenModelInNeuroSolutions_Click(sender As Object, e As EventArgs) Handles mitOpenModelInNeuroSolutions.Click
        If m_Subpanel_Model IsNot Nothing Then
            m_Subpanel_Model.HandleOpenModelInNeuroSolutions()
        End If
    End Sub
    Private Sub mitOpenModelInNeuroSolutionsForExcel_Click(sender As Object, e As EventArgs) Handles mitOpenModelInNeuroSolutionsForExcel.Click
        If m_Subpanel_Model IsNot Nothing Then
            m_Subpanel_Model.HandleOpenModelInNSExcel()
        End If
    End Sub
    Private Sub mitExportModelDataOrReportsToExcel_Click(sender As Object, e As EventArgs) Handles mitExportModelDataOrReportsToExcel.Click
        If m_Subpanel_Model IsNot Nothing Then
            m_Subpanel_Model.HandleWriteModelReportToExcel()
        End If
    End Sub
#End Region

#Region "Common Funtions"
    Private Function DeleteSelectedExperiment() As Boolean

        ' Needs two confirmations. On success the experiment is marked Deleted, its tasks are
        ' paused or resumed with True passed, the selection is cleared, the grid refreshed and the
        ' controls reset. Returns False when nothing is selected or an exception occurs.
        DeleteSelectedExperiment = True

        Try
            If m_SelectedExperiment IsNot Nothing Then
                Dim dlg As New frmDPPromptYesNo("Delete Experiment?", "Are you sure you want to delete the experiment '" & m_SelectedExperiment.Name & "'? ALL models and research associated with this experiment will be lost.")
                If dlg.ShowDialog() = DialogResult.Yes Then
                    Dim dlg2 As New frmDPPromptYesNo("Are you sure?", "Are you really sure you want to delete '" & m_SelectedExperiment.Name & "'?")
                    If dlg2.ShowDialog() = DialogResult.Yes Then
                        ' Buttons are disabled while the state change runs; Add is turned back on
                        ' afterwards, while Delete and Open stay off until
                        ' UpdateOverviewExperimentSelection below re-enables them if an experiment
                        ' is still selected.
                        btnDeleteExperiment.Enabled = False
                        btnOpenExperiment.Enabled = False
                        btnAddExperiment.Enabled = False

                        Try
                            ' Only a successful state change pauses the tasks and clears
                            ' m_SelectedExperiment; if SetState returns False, the experiment
                            ' stays selected.
                            If m_SelectedExperiment.SetState(clsDPExperiment.ExperimentStateEnum.Deleted) Then
                                Database_PauseOrResumeTasksForExperimentID(m_SelectedExperiment.ID, True)
                                m_SelectedExperiment = Nothing
                            End If
                        Catch ex As Exception
                            DeleteSelectedExperiment = False

                        End Try

                        btnDeleteExperiment.Enabled = False
                        btnOpenExperiment.Enabled = False
                        btnAddExperiment.Enabled = True
                        ' CurrentExperimentID is reset whenever no exception was caught, including
                        ' when SetState returned False.
                        If DeleteSelectedExperiment Then CurrentExperimentID = 0

                        ' The grid is refreshed before the controls are reset so the deleted row
                        ' is gone when the selection is mirrored.
                        m_GridWrapper_OverviewExperiments.Refresh()

                        UpdateOverviewExperimentSelection()
                        UpdateExperimentDisplay()

                    End If
                End If
            Else
                DeleteSelectedExperiment = False
            End If
        Catch ex As Exception
            DeleteSelectedExperiment = False
        End Try
    End Function
    Private Function OpenSelectedExperiment() As Boolean

        ' Opens the experiment dashboard for the selected experiment; False when none is selected
        ' or ChangeDisplay throws.
        OpenSelectedExperiment = True

        Try
            If m_SelectedExperiment IsNot Nothing Then
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, CurrentProjectID, m_SelectedExperiment.ID)
            Else
                OpenSelectedExperiment = False
            End If
        Catch ex As Exception
            OpenSelectedExperiment = False
        End Try
    End Function

    Private Function ViewSelectedExperimentSettings() As Boolean

        ' Same as OpenSelectedExperiment but passes 6 as an extra argument to ChangeDisplay.
        ViewSelectedExperimentSettings = True

        Try
            If m_SelectedExperiment IsNot Nothing Then
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ExperimentDashboard, CurrentProjectID, m_SelectedExperiment.ID, 6)
            Else
                ViewSelectedExperimentSettings = False
            End If
        Catch ex As Exception
            ViewSelectedExperimentSettings = False
        End Try
    End Function
#End Region

#Region "Tab Functions - Promoted Models"
    Private Function UpdateModelGridSelection() As Boolean

        ' Always returns True; the Refresh result is not checked.
        UpdateModelGridSelection = True

        m_GridWrapper_Models.Refresh(CurrentModelID)

    End Function
    Private Sub dgvModels_SelectionChanged(sender As Object, e As EventArgs) Handles dgvModels.SelectionChanged
        ' Only reacts on the comparison tab and when the wrapper is not suppressing selection
        ' changes; an ID of 0 is ignored.
        If dgvModels.CurrentRow IsNot Nothing AndAlso m_GridWrapper_Models.IgnoreSelectionChanges = False AndAlso dgvModels.CurrentRow.Cells("ID") IsNot Nothing AndAlso tctProjectTabs.SelectedTab Is tabModels Then
            Dim selectedModelID As Integer = CInt(dgvModels.CurrentRow.Cells("ID").Value)
            If selectedModelID <> 0 Then
                HandleNewModelSelection(selectedModelID, ModelSelectionSourceEnum.ModelsGrid)
            End If
        End If

    End Sub
#End Region

#Region "Tab Functions - Settings"
    Private Function UpdateSettingsTab(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Fills the settings tab from m_Project, or clears and disables it when there is no
        ' project. The data-allocation display is only updated when a project exists, since
        ' UpdateDataAllocationDisplay reads m_Project without a check.
        UpdateSettingsTab = True

        If m_Project IsNot Nothing Then
            txtProjectName.Text = m_Project.Name
            txtProjectName.Enabled = True
            rtbProjectNotes.Enabled = True
            rtbProjectNotes.Rtf = m_Project.Notes
            grpProjectNotes.Text = "Notes on " & m_Project.Name
            lblExternalData.Text = Database_ExternalDataNameForRawDataOfProjectID(m_Project.ID)
            ' An offset of 0 hides the label; 1 shows "1 Row in Advance", and any other value such
            ' as 3 shows "3 Rows in Advance".
            If m_Project.PredictionOffset = 0 Then
                lblPredictionOffset.Visible = False
            Else
                lblPredictionOffset.Visible = True
                If m_Project.PredictionOffset = 1 Then
                    lblPredictionOffset.Text = m_Project.PredictionOffset & " Row in Advance"
                Else
                    lblPredictionOffset.Text = m_Project.PredictionOffset & " Rows in Advance"
                End If

            End If

            If UpdateDataAllocationDisplay(connection) = False Then
                UpdateSettingsTab = False
            End If
        Else
            txtProjectName.Text = ""
            txtProjectName.Enabled = False
            lblExternalData.Text = ""
            rtbProjectNotes.Enabled = False
            grpProjectNotes.Text = "Notes"
            lblPredictionOffset.Visible = False
        End If
    End Function
    Private Function UpdateDataAllocationDisplay(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim allocation As clsDPDataAllocation

        UpdateDataAllocationDisplay = True


        ' Called only from UpdateSettingsTab with m_Project set; a project without a data
        ' allocation hides the whole group.
        allocation = m_Project.DataAllocation

        If allocation IsNot Nothing Then
            grpDataAllocationDisplay.Visible = True
            lblAllocationType.Text = allocation.DataAllocationTypeText
            lblAllocationInfo.Text = allocation.DataAllocationInfo
            lblDataSequence.Text = allocation.DataSequenceInfo

            ' The total row count is fetched through the connection and passed to the allocation
            ' before the row-count labels are read, so those counts use the current total.
            allocation.SetTotalRows(m_Project.TotalRows(connection))
            If m_Project.TotalRows > 0 Then
                lblTotalRows.Text = m_Project.TotalRows & " rows"
            Else
                lblTotalRows.Text = ""
            End If
            ' Segments 1, 2 and 3 feed the training, cross-validation and testing rows, each with
            ' a label, a percentage and a row count from DisplayValue.
            lblTraining.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 1)
            lblTrainingPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 1)
            lblTrainingRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 1)
            lblCrossVal.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 2)
            lblCrossValPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 2)
            lblCrossValRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 2)
            lblTesting.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 3)
            lblTestingPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 3)
            lblTestingRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 3)

            ' Both charts are drawn by the allocation itself, after its total row count is set.
            allocation.DisplayAllocationChart(chtSegmentationPieChart, chtLeaveNOutBarChart)
        Else
            grpDataAllocationDisplay.Visible = False
        End If


        Return UpdateDataAllocationDisplay

    End Function
    Private Sub txtProjectName_TextChanged(sender As Object, e As EventArgs) Handles txtProjectName.TextChanged
        ' Each change to the name box renames the project at once. An empty name is refused by
        ' restoring the stored name, which raises this event again but then matches and does
        ' nothing.
        If m_Project IsNot Nothing AndAlso m_Project.Name <> txtProjectName.Text Then
            If txtProjectName.Text = "" Then
                txtProjectName.Text = m_Project.Name
            Else
                m_Project.SetName(txtProjectName.Text)
            End If
        End If
    End Sub
    Private Sub lblExternalData_Click(sender As Object, e As EventArgs) Handles lblExternalData.Click
        ' The external data source is chosen only when a project exists, but the panel always
        ' switches to external-data management.
        If m_Project IsNot Nothing Then
            CurrentExternalDataSourceID = CInt(Database_ExternalDataIDForRawDataOfProjectID(m_Project.ID))
        End If
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageExternalData)
    End Sub
    Private Sub btnDeleteProject_Click(sender As Object, e As EventArgs) Handles btnDeleteProject.Click
        ' Needs two confirmations; only when the project's state change to Deleted succeeds are
        ' its tasks paused or resumed with True and the main dashboard shown.
        Dim dlg As New frmDPPromptYesNo("Delete Project?", "Are you sure you want to delete this project? ALL models and research associated with this project will be lost.")

        If dlg.ShowDialog() = DialogResult.Yes Then
            Dim dlg2 As New frmDPPromptYesNo("Are you sure?", "Are you really sure you want to delete this project?")
            If dlg2.ShowDialog() = DialogResult.Yes Then
                If m_Project.SetState(clsDPProject.ProjectStateEnum.Deleted) Then
                    Database_PauseOrResumeTasksForProjectID(m_Project.ID, True)
                    ChangeDisplay(ctlDPPanel.PanelTypeEnum.MainDashboard)
                End If
            End If
        End If
    End Sub

    Private Sub btnViewRawInputs_Click(sender As Object, e As EventArgs) Handles btnViewRawInputs.Click
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ViewColumns)
    End Sub

    Private Sub rtbProjectNotes_TextChanged(sender As Object, e As EventArgs) Handles rtbProjectNotes.TextChanged
        ' Project notes are saved on every change, with no loading guard like the one used for
        ' experiment notes.
        If m_Project IsNot Nothing Then
            m_Project.SetNotes(rtbProjectNotes.Rtf)
        End If
    End Sub

#End Region


End Class
