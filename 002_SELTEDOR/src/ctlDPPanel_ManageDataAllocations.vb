' Lists data allocations in a grid and edits the one selected through combo boxes, numeric fields
' and a name box. m_SelectedAllocation is the state all handlers share: grid selection,
' UpdateContext, save and delete replace it, while add and copy change it in place. The edit
' handlers write a control value into it, and most then call UpdateModifyControls to redraw every
' control from it. Before pending changes are thrown away, HandleCancel and the selection and add
' handlers ask the user first. InitializeResources must run before HandleTimer, because it creates
' the grid wrapper that the timer refreshes.
Imports System.ComponentModel

Friend Class ctlDPPanel_ManageDataAllocations
    Inherits ctlDPPanel

#Region "Class Variables"

    ''' <summary>
    ''' Created in InitializeResources and stays Nothing until then; HandleTimer refreshes the grid
    ''' through it.
    ''' </summary>
    Private m_GridWrapper_DataAllocations As clsDPDataGridViewWrapper = Nothing
    ''' <summary>
    ''' Allocation currently shown in the edit controls, or Nothing when none is loaded. An ID of 0
    ''' marks an unsaved allocation, so save adds it instead of writing it and delete discards it
    ''' instead of removing it from storage.
    ''' </summary>
    Private m_SelectedAllocation As clsDPDataAllocation = Nothing
    ''' <summary>
    ''' Fixed row total passed to SetTotalRows so the percentages can be previewed as row counts; it
    ''' is shown as "1000 rows (sample)".
    ''' </summary>
    Private m_SampleRows As Integer = 1000


#End Region


#Region "ctlDPPanel Interface"

    Public Overrides Function PanelReturnsToStack() As Boolean

        Return True

    End Function


    Public Overrides Function InitializeResources(ByVal container As frmDPMain, _
                                                  Optional ByRef errorMessage As String = "", _
                                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' The base result is the starting value; later steps can only turn it to False, never back
        ' to True.
        Dim moduleValue As Boolean = MyBase.InitializeResources(container, errorMessage, connection)
        Try
            ' Combo columns init
            Dim comboColumns As List(Of clsNDComboColumn) = New List(Of clsNDComboColumn)
            ' These three column definitions are handed to the grid wrapper so the matching grid
            ' columns display as combo columns.
            comboColumns.Add(clsDPDataAllocation.ComboColumnForAllocationTypeForGrid)
            comboColumns.Add(clsDPDataAllocation.ComboColumnForSequenceForGrid)
            comboColumns.Add(clsDPDataAllocation.ComboColumnForUsageTypeForGrid)

            ' DataGridView component init
            m_GridWrapper_DataAllocations = New clsDPDataGridViewWrapper(dgvDataAllocations, False, comboColumns)
            Call m_GridWrapper_DataAllocations.SetQuery(clsDPDataAllocation.QueryStringForDisplay, connection, False, False)

            ' Local form component init
            ' * ComboBox (instead of ComboColumn) init
            Dim initAllocationTypeCombo As Boolean = Not clsDPDataAllocation.ComboColumnForAllocationTypeForCombo.InitializeComboBox(cboAllocationType)
            Dim initSequenceCombo As Boolean = Not clsDPDataAllocation.ComboColumnForSequenceForCombo.InitializeComboBox(cboSequence)
            Dim initUsageCombo As Boolean = Not clsDPDataAllocation.ComboColumnForUsageTypeForCombo.InitializeComboBox(cboUsage)
            If initAllocationTypeCombo Or initSequenceCombo Or initUsageCombo Then
                moduleValue = False
                errorMessage = "Initialize combos failed."
            End If

        Catch ex As Exception
            moduleValue = False
            ' An exception replaces any message set earlier with one built from the exception and
            ' this method.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        End Try
        Return moduleValue

    End Function


    ''' <summary>
    ''' The panel may be left only when HandleCancel agrees, so unsaved edits get the same prompt as
    ''' the close button.
    ''' </summary>
    Public Overrides Function ExitingCurrentPanel() As Boolean

        Dim moduleValue As Boolean = False
        If HandleCancel() Then
            moduleValue = True
        End If
        Return moduleValue

    End Function


    ''' <summary>
    ''' Returns True when nothing is selected, when there are no pending changes, or when the user
    ''' answers anything but No. On True it clears the selection, so the next UpdateContext reloads
    ''' from the remembered ID.
    ''' </summary>
    Protected Function HandleCancel() As Boolean

        Dim moduleValue As Boolean = True

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.HasPendingChanges Then
                Dim cancelDialog As New frmDPPromptYesNo(frmDPPromptOk.DefaultCancelTitle("Changes"), _
                                                         frmDPPromptOk.DefaultCancelDescription("Manage Data Allocations"))
                If cancelDialog.ShowDialog = Windows.Forms.DialogResult.No Then
                    moduleValue = False
                End If
            End If
        End If
        If moduleValue = True Then
            m_SelectedAllocation = Nothing
        End If
        Return moduleValue

    End Function

    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim moduleValue As Boolean = MyBase.HandleTimer(connection)

        Try
            If PanelIsVisible() Then     ' To avoid grid flicker when switching between panels.
                ' Refreshes the grid while keeping the remembered allocation selected; an
                ' exception is swallowed here and only turns the result to False, which
                ' GenerateFailMessage then receives.
                Call m_GridWrapper_DataAllocations.Refresh(Me.CurrentDataAllocationID, False, True, False, connection)
            End If
        Catch ex As Exception
            moduleValue = False
        End Try

        GenerateFailMessage(moduleValue, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        Return moduleValue

    End Function


    Public Overrides Sub RequestCurrentDisplayClose()

        ' Routes the request through the close button so it gets the same unsaved-changes check.
        btnClose.PerformClick()

    End Sub


    ''' <summary>
    ''' Runs only while the panel is visible. It reloads the remembered allocation, falls back to
    ''' the first grid row when none is remembered, and loads nothing when the grid is empty.
    ''' </summary>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim moduleValue As Boolean = MyBase.UpdateContext(connection)

        If Me.PanelIsVisible Then
            If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ManageDataAllocations, frmDPMain.InfoBoxLocationEnum.TopRight) Then
                moduleValue = False
            End If
            ' Example: after the current allocation is deleted, the remembered ID is reset to 0,
            ' so this falls through to the first row.
            If Not Me.CurrentDataAllocationID = 0 Then
                If Not HandleNewAllocationSelection(Me.CurrentDataAllocationID) Then
                    moduleValue = False
                End If
            Else
                If dgvDataAllocations.Rows.Count > 0 Then
                    If Not HandleNewAllocationSelection(dgvDataAllocations.Rows(0).Cells("ID").Value) Then
                        moduleValue = False
                    End If
                End If
            End If
        End If

        Return moduleValue

    End Function


#End Region


#Region "Control Events"

    ''' <summary>
    ''' Acts only when a saved allocation (ID not 0) is loaded; the object is reused in place
    ''' through ChangeToNew instead of a new one being created. Pending changes are discarded only
    ''' when the user answers something other than No.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        If m_SelectedAllocation IsNot Nothing AndAlso m_SelectedAllocation.ID <> 0 Then
            Dim cancel As Boolean = False
            If m_SelectedAllocation.HasPendingChanges Then
                Dim cancelDialog As New frmDPPromptYesNo("Cancel Changes?", _
                                                         "You are adding a new allocation." & vbCrLf & vbCrLf & _
                                                         "Throw away current changes?")
                If cancelDialog.ShowDialog = Windows.Forms.DialogResult.No Then
                    cancel = True
                End If
            End If
            If Not cancel Then
                m_SelectedAllocation.ChangeToNew()
                UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub btnAdd2_Click(sender As Object, e As EventArgs) Handles btnAdd2.Click

        ' Second add button shares the same logic.
        btnAdd_Click(sender, e)

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click

        If HandleCancel() Then
            ' Goes back to the previous display only when the user did not refuse to discard
            ' changes.
            ChangeDisplayOnReturn(ctlDPPanel.PanelTypeEnum.Unset, 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Only editable allocations can be deleted. For an unsaved one (ID 0), delete means discarding
    ''' it and reloading the remembered allocation, with the grid selection moved to it. A saved one
    ''' is removed from storage after confirmation.
    ''' </summary>
    Private Sub btnDeleteSelection_Click(sender As Object, e As EventArgs) Handles btnDeleteSelection.Click

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                If m_SelectedAllocation.ID = 0 Then
                    If Me.CurrentDataAllocationID <> 0 Then
                        ' The loaded ID (0) differs from the remembered ID, so this call passes
                        ' the selection check and reloads from the database.
                        HandleNewAllocationSelection(Me.CurrentDataAllocationID, True)
                    End If
                Else
                    Dim warningPrompt As New frmDPPromptYesNo("Delete Selection?", "Do you want to delete '" & m_SelectedAllocation.Name & "'?")
                    If warningPrompt.ShowDialog = Windows.Forms.DialogResult.Yes Then
                        ' Captured before the reference is cleared, so it can be compared with the
                        ' remembered ID below.
                        Dim nextID As Integer = CInt(m_SelectedAllocation.ID)
                        m_SelectedAllocation.Storage_Delete("", Nothing, Nothing)
                        m_SelectedAllocation = Nothing
                        If Me.CurrentDataAllocationID = nextID Then
                            ' Clearing the remembered ID makes the following UpdateContext select
                            ' the first grid row instead of the deleted allocation.
                            Me.CurrentDataAllocationID = 0
                        End If
                    End If
                End If
                ' Runs in both branches, so the display is rebuilt after a discard as well as
                ' after a deletion.
                UpdateContext()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rows whose ID is 0 are ignored. The handler passes False so that
    ''' HandleNewAllocationSelection does not reselect a grid row that is already selected.
    ''' </summary>
    Private Sub dgvDataAllocations_SelectionChanged(sender As Object, e As EventArgs) Handles dgvDataAllocations.SelectionChanged

        If dgvDataAllocations.CurrentRow IsNot Nothing Then
            If dgvDataAllocations.CurrentRow.Cells("ID") IsNot Nothing Then
                ' The cell value is converted implicitly to Integer.
                Dim newDataAllocationID As Integer = dgvDataAllocations.CurrentRow.Cells("ID").Value
                If newDataAllocationID <> 0 Then
                    Dim cancel As Boolean = False
                    If m_SelectedAllocation IsNot Nothing Then
                        If m_SelectedAllocation.HasPendingChanges Then
                            Dim cancelDialog As New frmDPPromptYesNo("Cancel Changes?", _
                                                                     "You have selected a new data allocation." & vbCrLf & vbCrLf & _
                                                                     "Throw away current changes?")
                            If cancelDialog.ShowDialog = Windows.Forms.DialogResult.No Then
                                cancel = True
                            End If
                        End If
                    End If
                    If Not cancel Then
                        HandleNewAllocationSelection(newDataAllocationID, False)
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub btnCopySelection_Click(sender As Object, e As EventArgs) Handles btnCopySelection.Click

        If m_SelectedAllocation IsNot Nothing Then
            ' The copy replaces the loaded allocation in place; the copy button is enabled only
            ' for a saved allocation with no pending changes.
            m_SelectedAllocation.ChangeToUnsavedCopy()
            UpdateModifyControls()
        End If

    End Sub

    ''' <summary>
    ''' Runs only for editable allocations with pending changes. newAllocationID starts as the
    ''' current ID and takes the assigned ID only if Storage_Add returns True. Example: a new
    ''' allocation whose add assigns ID 57 is reselected as 57 after the refresh. If the add fails,
    ''' the value stays 0.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                If m_SelectedAllocation.HasPendingChanges Then
                    Dim newAllocationID As Integer = CInt(m_SelectedAllocation.ID)
                    If m_SelectedAllocation.ID <> 0 Then        ' EXISTING RECORD - WRITE
                        m_SelectedAllocation.Storage_Write(Nothing, False, False, "")
                    Else                                        ' NEW RECORD - ADD
                        If m_SelectedAllocation.Storage_Add(Nothing, "") Then
                            newAllocationID = CInt(m_SelectedAllocation.ID)
                        End If
                    End If
                    ' Refreshes the panel first, then selects the saved record so the grid and the
                    ' edit controls show it.
                    UpdateContext()
                    HandleNewAllocationSelection(newAllocationID)
                End If
            End If
        End If

    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Name edits are stored without a redraw, so the group title keeps the old name
                ' until the allocation is reloaded.
                m_SelectedAllocation.SetName(txtName.Text)
            End If
        End If

    End Sub

    Private Sub cboUsage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUsage.SelectedIndexChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' The usage type affects which fields are shown and how they are labelled, so the
                ' controls are redrawn at once.
                m_SelectedAllocation.SetUsageType(cboUsage.SelectedValue)
                UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub cboAllocationType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAllocationType.SelectedIndexChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' The allocation type decides whether the leave-N-out group and segment count are
                ' shown, hence the redraw.
                m_SelectedAllocation.SetAllocationType(cboAllocationType.SelectedValue)
                UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub cboSequence_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSequence.SelectedIndexChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Sequence changes are redrawn too; being sequential hides the random seed field.
                m_SelectedAllocation.SetDataSequence(cboSequence.SelectedValue)
                UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub nudTrainingPasses_ValueChanged(sender As Object, e As EventArgs) Handles nudTrainingPasses.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Stored without a redraw because no other control depends on this value.
                m_SelectedAllocation.SetTrainingPassesPerIteration(nudTrainingPasses.Value)
            End If
        End If

    End Sub

    Private Sub nudRandomSeed_ValueChanged(sender As Object, e As EventArgs) Handles nudRandomSeed.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Stored without a redraw, like the training passes.
                m_SelectedAllocation.SetRandomizationSeed(nudRandomSeed.Value)
            End If
        End If

    End Sub

    Private Sub nudTraining_ValueChanged(sender As Object, e As EventArgs) Handles nudTraining.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Redraw recomputes the sample row labels and the charts from the new percentage.
                m_SelectedAllocation.SetTrainingSetPercent(nudTraining.Value)
                Call UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub nudCrossVal_ValueChanged(sender As Object, e As EventArgs) Handles nudCrossVal.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Same redraw as for the training percentage.
                m_SelectedAllocation.SetCrossValidationSetPercent(nudCrossVal.Value)
                Call UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub nudTesting_ValueChanged(sender As Object, e As EventArgs) Handles nudTesting.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Same redraw as for the training percentage.
                m_SelectedAllocation.SetTestingSetPercent(nudTesting.Value)
                Call UpdateModifyControls()
            End If
        End If

    End Sub

    Private Sub nudSegments_ValueChanged(sender As Object, e As EventArgs) Handles nudSegments.ValueChanged

        If m_SelectedAllocation IsNot Nothing Then
            If m_SelectedAllocation.UserCanEdit Then
                ' Redraw updates the leave-N-out chart for the new segment count.
                m_SelectedAllocation.SetLeaveNOutSegments(nudSegments.Value)
                Call UpdateModifyControls()
            End If
        End If

    End Sub


#End Region


#Region "Control Functionality - Population and State"

    ''' <summary>
    ''' Loads and shows the allocation for the given ID. A different, nonzero ID is remembered,
    ''' loaded from the database and drawn. The same ID as the loaded one is only redrawn. A
    ''' different ID of 0 changes nothing and returns True. The result is False when nothing could
    ''' be loaded.
    ''' </summary>
    Public Function HandleNewAllocationSelection(ByVal dataAllocationID As Integer, _
                                                 Optional ByVal updateGridSelection As Boolean = True) As Boolean

        Dim moduleValue As Boolean = True
        If (m_SelectedAllocation Is Nothing) OrElse (m_SelectedAllocation.ID <> dataAllocationID) Then
            If dataAllocationID <> 0 Then
                ' The grid search is skipped when the grid itself raised the selection, which also
                ' keeps SelectionChanged from being raised again from here.
                If updateGridSelection Then     ' Otherwise grid calls handler and selection passed is already selected
                    For Each row As DataGridViewRow In dgvDataAllocations.Rows
                        ' The loop stops at the first matching row whose column 1 is visible; if
                        ' that cell is hidden, the row is still selected but the current cell is
                        ' not moved.
                        If row.Cells("ID").Value = dataAllocationID Then
                            row.Selected = True
                            If row.Cells(1).Visible Then
                                dgvDataAllocations.CurrentCell = row.Cells(1)
                                Exit For
                            End If
                        End If
                    Next
                End If
                Me.CurrentDataAllocationID = dataAllocationID
                ' A failed lookup leaves the reference Nothing; UpdateModifyControls then returns
                ' False and disables the edit group.
                m_SelectedAllocation = Database_DataAllocationForID(dataAllocationID, Nothing)
                moduleValue = Me.UpdateModifyControls()
                If m_SelectedAllocation IsNot Nothing Then
                    grpModifyAllocation.Text = "Selected Data Allocation: " & m_SelectedAllocation.Name
                Else
                    grpModifyAllocation.Text = "Selected Data Allocation"
                End If
            End If
        Else
            moduleValue = Me.UpdateModifyControls()
            ' Reached only with an allocation loaded, because a Nothing reference always takes the
            ' first branch.
            grpModifyAllocation.Text = "Selected Data Allocation: " & m_SelectedAllocation.Name
        End If

        Return moduleValue

    End Function

    ''' <summary>
    ''' Copies every field of the loaded allocation into the controls and sets their enabled,
    ''' visible and caption states. It returns False only when nothing is loaded. Setting control
    ''' values here can raise the value-changed handlers above, which write the same values back
    ''' into the allocation.
    ''' </summary>
    Public Function UpdateModifyControls() As Boolean

        Dim moduleValue As Boolean = True

        If m_SelectedAllocation IsNot Nothing Then

            ' DataAllocation available - Display information and set control states
            grpModifyAllocation.Enabled = True

            cboUsage.SelectedValue = CInt(m_SelectedAllocation.UsageType)
            cboAllocationType.SelectedValue = CInt(m_SelectedAllocation.AllocationType)
            nudRandomSeed.Value = m_SelectedAllocation.RandomizationSeed
            nudTrainingPasses.Value = m_SelectedAllocation.TrainingPassesPerIteration
            txtName.Text = m_SelectedAllocation.Name

            ' The row counts shown below come from this fixed sample total, not from real data.
            Call m_SelectedAllocation.SetTotalRows(m_SampleRows, 0, 0)
            nudTraining.Value = m_SelectedAllocation.TrainingSetPercent
            nudCrossVal.Value = m_SelectedAllocation.CrossValidationSetPercent
            nudTesting.Value = m_SelectedAllocation.TestingSetPercent
            ' The segment count is loaded only for leave-N-out allocations; for other types the
            ' control keeps its previous value.
            If m_SelectedAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
                nudSegments.Value = m_SelectedAllocation.LeaveNOutSegments
            End If
            grpDataSegmentation.SetText2(m_SampleRows & " rows (sample)", Nothing)
            lblTrainingRows.Text = m_SelectedAllocation.TrainingSetRows & " rows"
            lblCrossValRows.Text = m_SelectedAllocation.CrossValidationSetRows & " rows"
            lblTestingRows.Text = m_SelectedAllocation.TestingSetRows & " rows"

            cboSequence.SelectedValue = CInt(m_SelectedAllocation.DataSequence)

            ' Both charts are drawn by the allocation itself from the values just set.
            m_SelectedAllocation.DisplayAllocationChart(chtSegmentationPieChart, chtLeaveNOutBarChart)

            ' The save button caption tells apart locked, existing and not-yet-stored allocations.
            If Not m_SelectedAllocation.UserCanEdit Then
                btnSave.Text = "Allocation Locked"
            Else
                If m_SelectedAllocation.ID <> 0 Then
                    btnSave.Text = "Modify Allocation"
                Else
                    btnSave.Text = "Create Allocation"
                End If
            End If

            Dim userCanEdit As Boolean = m_SelectedAllocation.UserCanEdit
            ' System allocations get a coloured notice in the group header; other allocations have
            ' it cleared.
            If m_SelectedAllocation.IsSystemAllocation Then
                grpModifyAllocation.SetText2("Non-Modifiable System Allocation", Color.OrangeRed)
            Else
                grpModifyAllocation.ClearText2()
            End If

            ' Enable/disable buttons and controls depending on object selected.
            cboUsage.Enabled = userCanEdit
            cboAllocationType.Enabled = userCanEdit
            nudRandomSeed.Enabled = userCanEdit
            nudTrainingPasses.Enabled = userCanEdit
            txtName.Enabled = userCanEdit
            nudTraining.Enabled = userCanEdit
            nudCrossVal.Enabled = userCanEdit
            nudTesting.Enabled = userCanEdit
            nudSegments.Enabled = userCanEdit
            cboSequence.Enabled = userCanEdit
            ' Only saved, editable allocations can be deleted.
            btnDeleteSelection.Enabled = userCanEdit AndAlso (m_SelectedAllocation.ID <> 0)
            ' Copying needs a saved allocation with nothing pending, so a copy always starts from
            ' the stored values.
            btnCopySelection.Enabled = (m_SelectedAllocation.ID <> 0) AndAlso Not (m_SelectedAllocation.HasPendingChanges)
            btnSave.Enabled = userCanEdit
            ' Add is offered only while a saved allocation is loaded; with an unsaved one (ID 0)
            ' both add buttons are disabled.
            btnAdd.Enabled = (m_SelectedAllocation.ID <> 0)
            btnAdd2.Enabled = (m_SelectedAllocation.ID <> 0)
            ' The random seed only matters when the data is not taken in sequence, so it is hidden
            ' for sequential allocations.
            nudRandomSeed.Visible = Not m_SelectedAllocation.IsSequential
            lblRandomSeed.Visible = Not m_SelectedAllocation.IsSequential
            grpLeaveNOut.Visible = (m_SelectedAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut)
            ' A project allocation of the standard type has no cross-validation set: that field
            ' and its labels are hidden, and the two remaining sets are renamed Optimize and
            ' Set-Aside. Every other combination restores all three sets and their usual names.
            If (m_SelectedAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ProjectAllocation) AndAlso (m_SelectedAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.Standard) Then
                nudCrossVal.Visible = False
                lblCrossVal.Visible = False
                lblCrossValRows.Visible = False
                lblTraining.Text = "Optimize"
                lblTesting.Text = "Set-Aside"
            Else
                nudCrossVal.Visible = True
                lblCrossVal.Visible = True
                lblCrossValRows.Visible = True
                lblTraining.Text = "Training"
                lblTesting.Text = "Testing"
            End If

        Else

            ' No selected data allocation - Turn off controls
            moduleValue = False
            ' With nothing loaded, the edit group is disabled, its notice cleared, copy and delete
            ' turned off, and the add buttons and seed field set back to their defaults.
            grpModifyAllocation.ClearText2()
            grpModifyAllocation.Enabled = False
            btnCopySelection.Enabled = False
            btnDeleteSelection.Enabled = False
            btnAdd.Enabled = True
            btnAdd2.Enabled = True
            nudRandomSeed.Visible = True
            lblRandomSeed.Visible = True

        End If

        Return moduleValue

    End Function


#End Region


End Class
