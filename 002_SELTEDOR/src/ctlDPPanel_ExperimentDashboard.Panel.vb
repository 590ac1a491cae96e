' Runs the experiment dashboard panel. InitializeResources wraps each grid, docks and initializes
' the model and processing subpanels, and fills the settings combo boxes. UpdateContext reloads
' the experiment when CurrentExperimentID changes and points every grid wrapper at queries for the
' current experiment. On each tick while the panel is visible, HandleTimer refreshes the two
' overview grids and follows their top rows when auto-select is on, refreshes only the grid of the
' selected tab, then always updates the search tree, both subpanels and the status. Model and
' input selections all go through HandleNewModelSelection and HandleNewInputSelection, and each
' method gathers failures into success and errorMessage instead of throwing.
Partial Class ctlDPPanel_ExperimentDashboard
  Inherits ctlDPPanel

  ''' <summary>
  ''' Display names for BestOverTimeScaleEnum, read by the enum value as index, so they must stay in
  ''' the same order as BestOverTimeScaleEnumDivisor.
  ''' </summary>
  Public Shared BestOverTimeScaleEnumString() As String = {"Seconds", "Minutes", "Hours", "Days", "Weeks"}
  ''' <summary>
  ''' Seconds in one unit of each scale, indexed the same way; for example the Hours entry is 3600
  ''' and the Weeks entry is 7 * 86400 = 604800.
  ''' </summary>
  Public Shared BestOverTimeScaleEnumDivisor() As Integer = {1, 60, 3600, 86400, 604800}
  ''' <summary>
  ''' Labels for the experiment statistics, eleven entries in a fixed order.
  ''' </summary>
  Public Shared ExperimentStatisticsEnumString() As String = {"Elapsed Time", "Models Evaluated", "Time Since Best", "Models Since Best",
                                                              "Time In Plateau", "Models During Plateau", "Best Model Score", "Evolution from Parent", "Best Model Variations Tried", "Top Inputs Tried With Best", "Inputs Removed From Best"}

  Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean

    ' The base result seeds success and later steps only ever clear it, so a base failure is still
    ' reported even if everything below works.
    success = MyBase.InitializeResources(container, errorMessage, connection)

    Try
      ' Empty root of the internal search tree mirror; UpdateContext clears it whenever a
      ' different experiment is loaded.
      m_InternalSearchTreeBaseNode = New SearchTreeNode(0, "", 0, clsDPTask.TaskStateEnum.Unset, False)

      Dim modelGridComboColumns As New List(Of clsNDComboColumn)
      modelGridComboColumns.Add(clsDPModel.ComboColumnForModelState)
      modelGridComboColumns.Add(clsDPTask.ComboColumnForProcessingClass)
      ' Each wrapper gets the combo column definitions for the coded columns its grid shows; the
      ' two overview grids get none.
      m_GridWrapper_Models = New clsDPDataGridViewWrapper(dgvModelGrid, False, modelGridComboColumns)

      Dim inputGridComboColumns As New List(Of clsNDComboColumn)
      inputGridComboColumns.Add(clsDPExperimentColumn.ComboColumnForImprovementChainState)
      m_GridWrapper_Inputs = New clsDPDataGridViewWrapper(dgvInputs, False, inputGridComboColumns)

      m_GridWrapper_OverviewInputs = New clsDPDataGridViewWrapper(dgvOverviewInputs, False)
      m_GridWrapper_OverviewModels = New clsDPDataGridViewWrapper(dgvOverviewModels, False)

      Dim workUnitsGridComboColumns As New List(Of clsNDComboColumn)
      workUnitsGridComboColumns.Add(clsDPWorkUnit.ComboColumnForState)
      workUnitsGridComboColumns.Add(clsDPWorkUnit.ComboColumnForSpecialProcessingState_Accelerator)
      workUnitsGridComboColumns.Add(clsDPTask.ComboColumnForProcessingClass)
      m_GridWrapper_WorkUnits = New clsDPDataGridViewWrapper(dgvWorkQueue, False, workUnitsGridComboColumns)

      Dim tasksGridComboColumns As New List(Of clsNDComboColumn)
      tasksGridComboColumns.Add(clsDPTask.ComboColumnForState)
      tasksGridComboColumns.Add(clsDPTask.ComboColumnForProcessingClass)
      m_GridWrapper_WorkHistory = New clsDPDataGridViewWrapper(dgvWorkHistory, False, tasksGridComboColumns)

      m_Subpanel_Model.Dock = DockStyle.Fill
      ' The subpanel is docked into its split container before it is initialized, and it receives
      ' this panel as its container.
      sptBottom.Panel1.Controls.Add(m_Subpanel_Model)
      ' errorMessage is passed by reference, so the subpanel's own text comes back and is prefixed
      ' here; a later failure in this method replaces it, so only the last failure's text
      ' survives.
      If Not m_Subpanel_Model.InitializeResources(Me, errorMessage, connection) Then
        success = False
        errorMessage = "Model subpanel failed: " & errorMessage
      End If
      ' The model subpanel works on the Testing allocation set, the same set the models grid query
      ' uses in UpdateContext.
      m_Subpanel_Model.SetDataAllocationSet(clsDPDataAllocation.DataAllocationSetEnum.Testing)

      m_Subpanel_Processing.Dock = DockStyle.Fill
      sptBottomRight.Panel1.Controls.Add(m_Subpanel_Processing)
      If Not m_Subpanel_Processing.InitializeResources(Me, errorMessage, connection) Then
        success = False
        errorMessage = "Processing subpanel failed: " & errorMessage
      End If

      ' The best-over-time display starts at the Seconds scale; UpdateContext calls this again
      ' with Seconds on every context update.
      If Not InitializeBestOverTime(BestOverTimeScaleEnum.Seconds) Then
        success = False
        errorMessage = "InitializeBestOverTime failed."
      End If

      clsDPExperiment.ComboColumnForAdjustExperimentTriggerLevelForCombo().InitializeComboBox(Me.cboAdjustExperiment)

      clsDPExperiment.ComboColumnForHaltExperimentTriggerLevelForCombo().InitializeComboBox(Me.cboHaltExperiment)

      ' One evolution priority definition fills both the parameter and the topology priority
      ' combos, so the two share the same choices.
      clsDPExperiment.ComboColumnForEvolutionPriorityForCombo().InitializeComboBox(Me.cboEvolveParametersPriority)
      clsDPExperiment.ComboColumnForEvolutionPriorityForCombo().InitializeComboBox(Me.cboEvolveTopologyPriority)

      rtbExperimentStatus.SetToolTipControl(tipToolTip)

      ' Runs after every settings control has been filled.
      AdjustSettingsSectionHeights()

    Catch ex As Exception
      ' Any exception clears success and replaces errorMessage with text built from the exception
      ' and this method.
      success = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
    End Try

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)

    Return (success)
  End Function

  Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim errorMessage As String

    Dim needsClosed As Boolean

    Dim wasModelGridRefreshed As Boolean
    Dim wasInputGridRefreshed As Boolean
    Dim wasWorkHistoryGridRefreshed As Boolean
    Dim wasWorkUnitsGridRefreshed As Boolean

    success = MyBase.HandleTimer(connection)

    errorMessage = ""

    Try
      ' While the panel is hidden nothing is refreshed, and the result is just the base timer
      ' result.
      If PanelIsVisible() Then

        needsClosed = False
        ' needsClosed is filled by the open call and handed to the close call in the Finally
        ' block, which runs whether the work below succeeds or throws.
        If Database_OpenConnectionIfNeeded(connection, needsClosed) Then
          Try

            ' The overview grids are refreshed on every tick, whatever tab is shown, because
            ' BestModelID and BestInputID read their top rows.
            If Not m_GridWrapper_OverviewModels Is Nothing AndAlso Not m_Subpanel_Model Is Nothing Then
              If Not m_GridWrapper_OverviewModels.Refresh(0, False, False, m_Subpanel_Model.AutoselectBest, connection) Then
                success = False
                errorMessage = "m_GridWrapper_OverviewModels.Refresh failed"
              End If

              If m_Subpanel_Model.AutoselectBest Then
                ' The comparison runs after the refresh, so with auto-select on the current model
                ' follows the top row as it changes; when the IDs already match nothing is
                ' reselected.
                If CurrentModelID <> BestModelID() Then
                  If Not HandleNewModelSelection(BestModelID(), ItemSelectionSourceEnum.AutoselectBest) Then
                    success = False
                    errorMessage = "HandleNewModelSelection failed."
                  End If
                End If
              End If
            End If

            If Not m_GridWrapper_OverviewInputs Is Nothing Then
              If Not m_GridWrapper_OverviewInputs.Refresh(0, False, False, m_AutoselectBestInput, connection) Then
                success = False
                errorMessage = "m_GridWrapper_OverviewInputs.Refresh failed"
              End If

              ' Inputs use this panel's own auto-select flag, while models use the flag held by
              ' the model subpanel.
              If m_AutoselectBestInput Then
                If CurrentInputExperimentColumnID <> BestInputID() Then
                  If Not HandleNewInputSelection(BestInputID(), ItemSelectionSourceEnum.AutoselectBest, Nothing) Then
                    success = False
                    errorMessage = "HandleNewInputSelection failed."
                  End If
                End If
              End If
            End If

            ' Only the content of the selected tab is refreshed on each tick; the other tab grids
            ' wait until they are shown.
            If tctExperimentTabs.SelectedTab Is tabOverview Then

              If Not UpdateExperimentControls(connection) Then
                success = False
                errorMessage = "UpdateExperimentControls failed."
              End If

              ' The header and report texts are written only when every step so far succeeded and
              ' an experiment is loaded; otherwise the second text lines are cleared.
              If success = True AndAlso Not m_Experiment Is Nothing Then
                Dim header As String
                header = "Best Models"
                ' The header reads "Best Models (Base Model Pending)" until the experiment has a
                ' completed base model, then plain "Best Models"; it is compared first so the
                ' group text is assigned only when it changes.
                If Not Database_ExperimentHasCompletedBaseModel(CInt(m_Experiment.ID), connection) Then
                  header &= " (Base Model Pending)"
                End If
                If grpOverviewModels.Text <> header Then
                  grpOverviewModels.Text = header
                End If

                grpOverviewModels.Text2 = m_Experiment.ModelsEvaluatedReport(True, connection)
                grpOverviewInputs.Text2 = m_Experiment.InputsEvaluatedReport(True, connection)
              Else
                grpOverviewModels.ClearText2()
                grpOverviewInputs.ClearText2()
              End If

              If Not UpdateBestOverTime(connection) Then
                success = False
                errorMessage = "UpdateBestOverTime failed."
              End If

            ElseIf tctExperimentTabs.SelectedTab Is tabModels Then

              ' m_LocateID is shared by all four tab grids, so a pending locate target is consumed
              ' by whichever grid refreshes next; the flag starts False so only a refresh in this
              ' tick can clear it.
              wasModelGridRefreshed = False
              If Not m_GridWrapper_Models.Refresh(m_LocateID, wasModelGridRefreshed, False, False, connection) Then
                success = False
                errorMessage = "m_GridWrapper_Models.Refresh failed."
              End If
              If m_LocateID <> 0 Then
                ' set this to zero, so that we don't try to find the selected item again
                If wasModelGridRefreshed Then
                  m_LocateID = 0
                End If
              End If


            ElseIf tctExperimentTabs.SelectedTab Is tabInputs Then

              ' Same locate handling as the models grid, with its own refresh flag.
              wasInputGridRefreshed = False
              If Not m_GridWrapper_Inputs.Refresh(m_LocateID, wasInputGridRefreshed, False, False, connection) Then
                success = False
                errorMessage = "m_GridWrapper_Inputs.Refresh failed."
              End If
              If m_LocateID <> 0 Then
                ' set this to zero, so that we don't try to find the selected item again
                If wasInputGridRefreshed Then
                  m_LocateID = 0
                End If
              End If

            ElseIf tctExperimentTabs.SelectedTab Is tabWorkQueue Then

              ' Same locate handling, for the work queue grid.
              wasWorkUnitsGridRefreshed = False
              If Not m_GridWrapper_WorkUnits.Refresh(m_LocateID, wasWorkUnitsGridRefreshed, False, False, connection) Then
                success = False
                errorMessage = "m_GridWrapper_WorkUnits.Refresh failed."
              End If

              If m_LocateID <> 0 Then
                ' set this to zero, so that we don't try to find the selected item again
                If wasWorkUnitsGridRefreshed Then
                  m_LocateID = 0
                End If
              End If

            ElseIf tctExperimentTabs.SelectedTab Is tabWorkHistory Then

              ' Same locate handling, for the work history grid.
              wasWorkHistoryGridRefreshed = False
              If Not m_GridWrapper_WorkHistory.Refresh(m_LocateID, wasWorkHistoryGridRefreshed, False, False, connection) Then
                errorMessage = "m_GridWrapper_WorkHistory.Refresh failed."
                success = False
              End If

              If m_LocateID <> 0 Then
                ' set this to zero, so that we don't try to find the selected item again
                If wasWorkHistoryGridRefreshed Then
                  m_LocateID = 0
                End If
              End If

            ElseIf tctExperimentTabs.SelectedTab Is tabSearchTree Then

              ' nothing to do here. Done during rollover

            ElseIf tctExperimentTabs.SelectedTab Is tabSettings Then

              ' A failure here clears success but leaves errorMessage as it was.
              If Not UpdateExperimentActionsControls() Then
                success = False
              End If

              If m_ProcessingListRequiresUpdate Then
                ' The processing list text is rebuilt only while flagged; the flag is then read
                ' back from the experiment, so the label is rebuilt on later ticks only while the
                ' experiment still reports that it needs it.
                lblProcessingList.Text = m_Experiment.ProcessingDescription(Nothing)
                m_ProcessingListRequiresUpdate = m_Experiment.ProcessingListRequiresUpdate(False)
              End If

              If m_DataAllocationRequiresUpdate Then
                ' The data allocation display is redrawn only while m_DataAllocationRequiresUpdate
                ' is set.
                If Not UpdateDataAllocationDisplay(connection) Then
                  success = False
                End If
              End If

            End If

            ' this is needed for the tabSearchTree and also for the rollover, so we run this every time
            If Not UpdateSearchTree(tctExperimentTabs.SelectedTab Is tabSearchTree) Then
              errorMessage = "UpdateSearchTree failed."
              success = False
            End If

            ' this needs to be done every time to look for the "best" model updates
            If Not m_Subpanel_Model.HandleTimer(connection) Then
              success = False
              errorMessage = "m_Subpanel_Model failed."
            End If

            ' The processing subpanel is ticked on every pass, like the model subpanel above.
            If Not m_Subpanel_Processing.HandleTimer(connection) Then
              success = False
              errorMessage = "m_Subpanel_Processing failed."
            End If

            ' The status is updated last, after the grids and subpanels.
            If Not UpdateExperimentStatus(connection) Then
              success = False
              errorMessage = "UpdateExperimentStatus failed."
            End If

          Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
          Finally
            ' Closes the connection only as far as needsClosed from the open call says.
            Database_CloseConnectionIfNeeded(connection, needsClosed)
          End Try
        Else
          ' Without a connection no refresh runs at all in this tick.
          success = False
          errorMessage = "Could not get connection."
        End If

      End If
    Catch ex As Exception
      success = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
    End Try

    ' One report per tick, carrying only the most recent errorMessage even when several steps
    ' failed.
    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)

    Return (success)
  End Function

  Public Overrides Function RequestTab(tabNumber As Integer) As Boolean
    Dim success As Boolean

    success = True

    Try
      ' Numbers outside 0 to 6 leave the main tabs unchanged, and the method still returns True;
      ' for example RequestTab(7) selects nothing.
      If tabNumber >= 0 AndAlso tabNumber < 7 Then
        Me.tctExperimentTabs.SelectTab(tabNumber)
      End If
      ' Asking for tab 0 also resets the best-over-time tab control to its first page.
      If tabNumber = 0 Then
        Me.tctBestOverTime.SelectTab(0)
      End If

    Catch ex As Exception
      success = False
    End Try

    Return (success)
  End Function

  Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean

    success = MyBase.UpdateContext(connection)

    ' A hidden panel keeps its old queries and experiment; the next context update while visible
    ' brings them up to date.
    If PanelIsVisible() Then
      Try


        If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ExperimentDashboard, frmDPMain.InfoBoxLocationEnum.TopRight) Then
          success = False
        End If


        ' The experiment is reloaded only when none is held or its ID differs from
        ' CurrentExperimentID; a plain tab switch keeps the loaded object.
        If m_Experiment Is Nothing OrElse Not m_Experiment.ID = CurrentExperimentID Then
          m_Experiment = Database_ExperimentForID(CurrentExperimentID, connection)
          ' The load time, the partial model index reset to 0 and the cleared trees all belong to
          ' the newly loaded experiment.
          m_ExperimentLastLoadUTCTime = System.DateTime.UtcNow
          m_PartialModelIndexForModelGrid = 0

          m_InternalSearchTreeBaseNode.Clear()
          ' Both the internal tree and the TreeView are cleared, so nodes of the previous
          ' experiment cannot mix with the new one.
          tvSearchTree.Nodes.Clear()

          If Not UpdateSettingsTab() Then
            success = False
          End If
          If Not InitializeBestOverTime(BestOverTimeScaleEnum.Seconds) Then
            success = False
          End If
          If Not UpdatePartialModelControls(connection) Then
            success = False
          End If
        End If

        If Not m_Experiment Is Nothing Then
          ' The models grid query depends on the project type, the partial model index and the
          ' Testing allocation set.
          If Not m_GridWrapper_Models.SetQuery(clsDPModel.QueryStringForExperimentDisplay(CurrentExperimentID, m_Experiment.ProjectType(connection), m_PartialModelIndexForModelGrid, clsDPDataAllocation.DataAllocationSetEnum.Testing), connection, False, False) Then
            success = False
          End If

          If Not m_GridWrapper_OverviewModels.SetQuery(clsDPModel.QueryStringForExperimentDisplay_Brief(CurrentExperimentID, True), connection, False, False) Then
            success = False
          End If

          ' On the models tab the models grid's selection becomes the current model; on other tabs
          ' auto-select runs first and then a nonzero overview grid selection that differs from
          ' the current model is applied after it.
          If tctExperimentTabs.SelectedTab Is tabModels Then
            If Not m_GridWrapper_Models.SelectedID = 0 AndAlso Not CurrentModelID = m_GridWrapper_Models.SelectedID Then
              If Not HandleNewModelSelection(m_GridWrapper_Models.SelectedID, ItemSelectionSourceEnum.AutoselectBest) Then
                success = False
              End If
            End If
          Else
            If m_Subpanel_Model.AutoselectBest AndAlso CurrentModelID <> BestModelID() Then
              If Not HandleNewModelSelection(BestModelID(), ItemSelectionSourceEnum.AutoselectBest) Then
                success = False
              End If
            End If

            If Not m_GridWrapper_OverviewModels.SelectedID = 0 AndAlso Not CurrentModelID = m_GridWrapper_OverviewModels.SelectedID Then
              If Not HandleNewModelSelection(m_GridWrapper_OverviewModels.SelectedID, ItemSelectionSourceEnum.AutoselectBest) Then
                success = False
              End If
            End If
          End If

          ' Both input grids are re-pointed at the current experiment before the best input is
          ' checked, so BestInputID reads the overview input grid's top row.
          If Not m_GridWrapper_Inputs.SetQuery(clsDPExperimentColumn.QueryStringForExperimentFullInputDisplay(CurrentExperimentID, True), connection, False, False) Then
            success = False
          End If

          If Not m_GridWrapper_OverviewInputs.SetQuery(clsDPExperimentColumn.QueryStringForExperimentBriefInputDisplay(CurrentExperimentID, True), connection, False, False) Then
            success = False
          End If

          ' Same auto-select rule as in HandleTimer, here applied right after the queries change.
          If m_AutoselectBestInput Then
            If CurrentInputExperimentColumnID <> BestInputID() Then
              If Not HandleNewInputSelection(BestInputID(), ItemSelectionSourceEnum.AutoselectBest, Nothing) Then
                success = False
              End If
            End If
          End If

          ' The work queue and history queries are limited to both the current project and the
          ' current experiment.
          If Not m_GridWrapper_WorkUnits.SetQuery(clsDPWorkUnit.QueryStringForDisplay(CurrentProjectID, CurrentExperimentID), connection, False, False) Then
            success = False
          End If

          If Not m_GridWrapper_WorkHistory.SetQuery(clsDPTask.QueryStringForHistoryDisplay(CurrentProjectID, CurrentExperimentID), connection, False, False) Then
            success = False
          End If


        End If

        ' The subpanels get a context update even when no experiment could be loaded.
        If Not m_Subpanel_Model.UpdateContext(connection) Then
          success = False
        End If

        If Not m_Subpanel_Processing.UpdateContext(connection) Then
          success = False
        End If

        ' Every context update, including each tab switch, calls InitializeBestOverTime with the
        ' Seconds scale again.
        If Not InitializeBestOverTime(BestOverTimeScaleEnum.Seconds) Then
          success = False
        End If

      Catch ex As Exception
        ' Exceptions clear success but, unlike HandleTimer, pass no error text to the fail report.
        success = False
      End Try
    End If

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())

    Return (success)
  End Function

  Public Overrides Function ReleaseResources() As Boolean
    Dim success As Boolean

    ' The base release runs first; the subpanels are released after it.
    success = MyBase.ReleaseResources()

    Try
      ' Both the model and processing subpanels are released here.
      If Not m_Subpanel_Model Is Nothing AndAlso Not m_Subpanel_Model.ReleaseResources() Then
        success = False
      End If
      If Not m_Subpanel_Processing Is Nothing AndAlso Not m_Subpanel_Processing.ReleaseResources() Then
        success = False
      End If

    Catch ex As Exception
      success = False

    End Try

    General_GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())

    Return (success)
  End Function

  Private Sub tctExperimentTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tctExperimentTabs.SelectedIndexChanged
    ' A tab change runs a full context update, which re-sets every grid query and, on the models
    ' tab, adopts that grid's selection.
    UpdateContext()
  End Sub

  Private Sub lblExperimentStatus_Click(sender As Object, e As EventArgs) Handles lblExperimentStatus.Click
    ' Clicking the status label acts exactly like the pause/play button.
    Call btnPausePlay_Click(sender, e)
  End Sub
  Private Sub btnHandlePlateau_Click(sender As Object, e As EventArgs) Handles btnHandlePlateau.Click
    Dim success As Boolean
    Dim errorMessage As String
    Dim needsClosed As Boolean

    success = True
    errorMessage = ""
    If Not m_Experiment Is Nothing Then

      ' Handle Plateau runs only when the experiment is processing, has a completed base model and
      ' has AdjustExperimentState Off; the first two cases explain themselves in a message box,
      ' while a state other than Off does nothing and shows nothing.
      If m_Experiment.State <> clsDPExperiment.ExperimentStateEnum.Processing Then
        MsgBox("Handle Plateau is only available while the experiment is processing.", MsgBoxStyle.Information, "Handle Plateau Not Available")

      ElseIf Not Database_ExperimentHasCompletedBaseModel(CInt(m_Experiment.ID)) Then
        MsgBox("Handle Plateau is not available until the base model is completed.", MsgBoxStyle.Information, "Handle Plateau Not Available")

      ElseIf m_Experiment.AdjustExperimentState = clsDPExperiment.AdjustExperimentStateEnum.Off Then

        ' Exceptions are caught inside, so the wait cursor is always set back to Default below.
        Me.Cursor = Cursors.WaitCursor

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        needsClosed = False
        If Database_OpenConnectionIfNeeded(connection, needsClosed) Then
          Try
            If Not m_Experiment.AdjustExperiment(False,
                                                 True,
                                                 connection) Then
              success = False
              errorMessage = "Handle plateau failed."
            End If

            ' The status is updated here so the change shows at once instead of on the next tick.
            If Not UpdateExperimentStatus(connection) Then
              success = False
              errorMessage = "UpdateExperimentStatus failed."
            End If
          Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
          Finally
            Database_CloseConnectionIfNeeded(connection, needsClosed)
          End Try
        Else
          success = False
          errorMessage = "Could not get connection."
        End If

        Me.Cursor = Cursors.Default
      End If
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)
  End Sub

  Private Sub btnPausePlay_Click(sender As Object, e As EventArgs) Handles btnPausePlay.Click
    Dim success As Boolean
    Dim errorMessage As String

    Dim needsClosed As Boolean

    success = True
    errorMessage = ""

    If Not m_Experiment Is Nothing Then

      Me.Cursor = Cursors.WaitCursor

      Dim connection As clsDPDatabaseConnectionWrapper = Nothing
      needsClosed = False
      If Database_OpenConnectionIfNeeded(connection, needsClosed) Then
        Try

          ' The experiment is refreshed from storage before its State is read, so the toggle acts
          ' on the stored state rather than the cached one.
          m_Experiment.Storage_Refresh(connection)

          If m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Paused OrElse
             m_Experiment.State = clsDPExperiment.ExperimentStateEnum.Halted Then
            ' With no active processing computers the user is asked whether to resume processing
            ' on this computer; the cursor goes back to Default while the dialog is open.
            If Not Database_HaveActiveProcessingComputers(connection) Then
              Me.Cursor = Cursors.Default
              Dim prompt As New frmDPPromptYesNo("Restart Processing?",
                                                 "The processing on all available computers is paused." & vbCrLf & vbCrLf &
                                                 "Restart processing on this computer?")
              If prompt.ShowDialog() = DialogResult.Yes Then
                If Not Engine_Resume(False, False) Then
                  success = False
                  errorMessage = "Engine_Resume failed."
                End If
              End If
              Me.Cursor = Cursors.WaitCursor
            End If

            ' Checked again after the prompt: with an active computer the experiment moves to
            ' Processing and its tasks get the False flag; otherwise it is parked in
            ' PendingProcessor.
            If Database_HaveActiveProcessingComputers(connection) Then
              If m_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.Processing, connection) Then
                ' Tasks are changed only when SetState reported success.
                If Not Database_PauseOrResumeTasksForExperimentID(CInt(m_Experiment.ID), False, connection) Then
                  success = False
                  errorMessage = "PauseOrResumeTasksForExperimentID failed."
                End If
              End If
            Else
              m_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.PendingProcessor, connection)
            End If
          ElseIf m_Experiment.State >= clsDPExperiment.ExperimentStateEnum.Processing Then
            If m_Experiment.SetState(clsDPExperiment.ExperimentStateEnum.Paused, connection) Then
              If Not Database_PauseOrResumeTasksForExperimentID(CInt(m_Experiment.ID), True, connection) Then
                success = False
                errorMessage = "PauseOrResumeTasksForExperimentID 2 failed."
              End If
            End If
          End If

          ' The status is updated in every branch, including when nothing changed.
          If Not UpdateExperimentStatus(connection) Then
            success = False
            errorMessage = "UpdateExperimentStatus 2 failed."
          End If


        Catch ex As Exception
          success = False
          errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod())
        Finally
          Database_CloseConnectionIfNeeded(connection, needsClosed)
        End Try
      Else
        success = False
        errorMessage = "Could not get connection."
      End If

      Me.Cursor = Cursors.Default
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)

  End Sub

  Private Function BestInputID() As Integer
    ' The best input is whatever row sorts first in the brief overview input query, as of that
    ' grid's last refresh.
    Return m_GridWrapper_OverviewInputs.TopID
  End Function
  Private Function BestModelID() As Integer
    ' The best model is the top row of the brief overview model query, as of its last refresh.
    Return m_GridWrapper_OverviewModels.TopID
  End Function

  Private Function DesiredBestOverTimeScale(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As BestOverTimeScaleEnum
    Dim desiredScale As BestOverTimeScaleEnum
    Dim candidateScale As BestOverTimeScaleEnum

    Dim elapsedSeconds As Double

    ' Without an experiment the scale stays Seconds.
    desiredScale = BestOverTimeScaleEnum.Seconds
    If Not m_Experiment Is Nothing Then
      elapsedSeconds = m_Experiment.ProcessingSeconds(connection)

      ' Picks the largest scale whose span is exceeded more than three times, stopping at the
      ' first that is not. For 10,000 seconds, Minutes needs over 180 (yes) and Hours over 10,800
      ' (no), giving Minutes. For 300,000 seconds, Days needs over 259,200 (yes) and Weeks over
      ' 1,814,400 (no), giving Days. Exactly 180 seconds stays Seconds because the test is strict.
      For candidateScale = BestOverTimeScaleEnum.Minutes To BestOverTimeScaleEnum.Weeks
        If elapsedSeconds > BestOverTimeScaleEnumDivisor(candidateScale) * 3 Then
          desiredScale = candidateScale
        Else
          Exit For
        End If
      Next
    End If

    Return desiredScale
  End Function

  Private Function HandleNewInputSelection(newInputID As Integer, selectionSource As ItemSelectionSourceEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean

    success = True

    ' Choosing the input that is already current changes nothing, not even the auto-select flag.
    If CurrentInputExperimentColumnID <> newInputID Then
      CurrentInputExperimentColumnID = newInputID
      ' Picking any input other than the current best turns input auto-select off, and picking the
      ' best turns it back on.
      m_AutoselectBestInput = (newInputID = BestInputID())

      ' The overview grid and the full inputs grid are both synced to the new current input.
      If Not UpdateOverviewInputSelection() Then
        success = False
      End If

      If Not UpdateInputGridSelection() Then
        success = False
      End If

    End If

    Return (success)
  End Function

  Private Function HandleNewModelSelection(newModelID As Integer, selectionSource As ItemSelectionSourceEnum) As Boolean
    Dim success As Boolean

    success = True

    ' Choosing the model that is already current changes nothing.
    If CurrentModelID <> newModelID Then
      CurrentModelID = newModelID

      ' The same rule sets model auto-select: on only when the chosen model is the overview grid's
      ' top row.
      m_Subpanel_Model.AutoselectBest = (newModelID = BestModelID())

      ' The model subpanel gets its context update before both grids are synced to the new current
      ' model.
      If Not m_Subpanel_Model.UpdateContext() Then
        success = False
      End If

      If Not UpdateOverviewModelSelection() Then
        success = False
      End If

      If Not UpdateModelGridSelection() Then
        success = False
      End If

    End If

    Return (success)
  End Function

End Class
