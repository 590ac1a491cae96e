' Handles the experiment-creation panel's settings controls: processing lists and levels, data
' allocation, experiment action triggers with a notification email, and the experiment columns
' grid. The flags m_InitializingResources, m_LoadingDisplay and m_HandlingGridEdit stop event
' handlers from writing back values that the code itself is setting. For data allocation,
' LoadDataAllocations fills the custom combo. Slider and radio changes go through
' SetDataAllocationToSelectedDefault into SetDataAllocationID, which syncs the combo,
' CurrentDataAllocationID, the experiment and then UpdateDataAllocationDisplay. For the grid,
' UpdateExperimentColumnsGrid rebinds and then reformats it; edits are committed at once,
' reformatted on value change and saved per row when editing ends.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Windows.Forms.DataVisualization.Charting

#End Region ' Imports

Partial Class ctlDPPanel_CreateExperiment
    Inherits ctlDPPanel

#Region "Project Functions"

    ''' <summary>
    ''' Leaves this panel for the processing-list management panel; lblSearchTree_Click goes to the
    ''' same place.
    ''' </summary>
    Private Sub btnProcessingSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProcessingSettings.Click
        ChangeDisplay(PanelTypeEnum.ManageProcessingLists, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Applies a newly chosen processing list to the experiment only for user changes, since the
    ''' combo is filled in code during resource initialization. Index -1 (nothing selected) and
    ''' value 0 are both skipped, so clearing the combo never sets a list ID of 0.
    ''' </summary>
    Private Sub cboCustomProcessing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboProcessingList.SelectedIndexChanged
        If Not m_InitializingResources Then
            If cboProcessingList.SelectedIndex <> -1 AndAlso cboProcessingList.SelectedValue <> 0 Then
                SetProcessingListID(CInt(cboProcessingList.SelectedValue), Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The preprocessing, neural and temporal level combos all go to SetProcessingLevels, so any
    ''' one change re-applies the levels together; skipped during initialization so that filling the
    ''' combos doesn't write back.
    ''' </summary>
    Private Sub cboPreprocessingLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPreprocessingLevel.SelectedIndexChanged
        If Not m_InitializingResources Then
            SetProcessingLevels(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Same path as the preprocessing and temporal level combos: any level change re-applies all
    ''' levels through SetProcessingLevels.
    ''' </summary>
    Private Sub cboNeuralLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboNeuralLevel.SelectedIndexChanged
        If Not m_InitializingResources Then
            SetProcessingLevels(Nothing)
        End If
    End Sub

#End Region ' Project Functions

#Region "Temporal Functions"

    ''' <summary>
    ''' Grouped with the other level combos; it also calls SetProcessingLevels only outside
    ''' initialization.
    ''' </summary>
    Private Sub cboTemporalLevel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTemporalLevel.SelectedIndexChanged
        If Not m_InitializingResources Then
            SetProcessingLevels(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The label works as a link to the same processing-list management panel as
    ''' btnProcessingSettings.
    ''' </summary>
    Private Sub lblSearchTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSearchTree.Click
        ChangeDisplay(PanelTypeEnum.ManageProcessingLists, 0, 0, 0)
    End Sub

#End Region ' Temporal Functions

#Region "Data Allocation Functions"

    ''' <summary>
    ''' With no experiment loaded this returns False, so the default-allocation lookup then treats
    ''' the data as non-sequential.
    ''' </summary>
    Private Function ExperimentDataIsSequential() As Boolean

        If m_Experiment IsNot Nothing Then
            Return m_Experiment.DataIsSequential()
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Fills the five level and trigger combos from clsDPExperiment's column definitions. OrElse
    ''' stops at the first InitializeComboBox that fails, so the combos after it stay uninitialized
    ''' and the function returns False.
    ''' </summary>
    Private Function InitializeResources_ComboBoxes() As Boolean

        ' Purpose: Initializes Factory and Experiment values on the combo boxes for display.

        Dim result As Boolean = True

        If Not clsDPExperiment.ComboColumnForNeuralProcessingLevelForCombo().InitializeComboBox(cboNeuralLevel) OrElse _
            Not clsDPExperiment.ComboColumnForPreprocessingLevelForCombo().InitializeComboBox(cboPreprocessingLevel) OrElse _
            Not clsDPExperiment.ComboColumnForTemporalProcessingLevelForCombo().InitializeComboBox(cboTemporalLevel) OrElse _
            Not clsDPExperiment.ComboColumnForAdjustExperimentTriggerLevelForCombo().InitializeComboBox(cboAdjustExperiment) OrElse _
            Not clsDPExperiment.ComboColumnForHaltExperimentTriggerLevelForCombo().InitializeComboBox(cboHaltExperiment) Then
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Delegates to LoadDataAllocations; the connection is passed ByRef so a caller's open
    ''' connection can be reused.
    ''' </summary>
    Private Function InitializeResources_DataAllocations( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        Dim result As Boolean = LoadDataAllocations(connection)

        Return result

    End Function

    ''' <summary>
    ''' Rebuilds m_DataAllocationCombo from scratch on each call, so reloading does not pile up
    ''' duplicate entries. Each experiment-usage allocation row adds one ID/name pair. A failure
    ''' sets result to False, but the combo is still initialized below with whatever rows were read
    ''' before it.
    ''' </summary>
    Private Function LoadDataAllocations( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        Dim result As Boolean = True
        Dim sql As String
        Dim dataset As clsDPDataSetWrapper
        Dim allocation As clsDPDataAllocation
        Dim lastCustomExprDataAllocID As Integer

        ' Get the data allocations for the combo box.
        m_DataAllocationCombo = New clsNDComboColumn("", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)

        ' An empty query string counts as a failure; the combo is then initialized with no items.
        sql = clsDPDataAllocation.QueryStringForSelection(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, True)
        If sql <> "" Then
            ' The rows are only read, so a read-only, no-lock dataset is requested.
            dataset = g_DBAccess.GetDataSetWrapper(sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If dataset IsNot Nothing Then
                ' Finally closes the dataset even when building an allocation from a row throws
                ' partway; the pairs added before that row stay in the combo.
                Try
                    Do While Not dataset.EOF
                        allocation = New clsDPDataAllocation(dataset)
                        m_DataAllocationCombo.AddComboValue( _
                            allocation.ID, allocation.Name)
                        dataset.MoveNext()
                    Loop
                Catch ex As Exception
                    result = False
                Finally
                    dataset.Close()
                    dataset = Nothing
                End Try
            Else
                result = False
            End If
        Else
            result = False
        End If

        ' Restores the last selection. The ID comes from the computer setting, and
        ' CurrentDataAllocationID is passed as its fallback. A positive ID is selected by value;
        ' otherwise the first item is chosen if there is one. For example, a stored value of 0
        ' with three allocations selects index 0.
        If m_DataAllocationCombo.InitializeComboBox(cboCustomAllocation) Then
            lastCustomExprDataAllocID = GetComputerSetting("Last Custom Expr Data Alloc ID", CurrentDataAllocationID)
            If lastCustomExprDataAllocID > 0 Then
                cboCustomAllocation.SelectedValue = lastCustomExprDataAllocID
            Else
                If cboCustomAllocation.Items.Count > 0 Then
                    cboCustomAllocation.SelectedIndex = 0
                End If
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Looks up the default allocation for the slider position and for whether the experiment data
    ''' is sequential, then applies its ID. If the lookup returns Nothing, reading .ID raises an
    ''' exception, and the Catch turns it into a failure message.
    ''' </summary>
    Private Function SetDataAllocationToSelectedDefault( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        Dim result As Boolean = True
        Dim errMsg As String = ""
        Dim existingExperimentDataAlloc As clsDPDataAllocation

        Try
            ' Get the default allocation given current settings.
            existingExperimentDataAlloc = Database_DataAllocationForDefaults( _
                clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, _
                tbAllocationSlider.Value, _
                ExperimentDataIsSequential(), _
                connection)

            ' The message includes the ID that could not be applied, for example
            ' "SetDataAllocationID to 7 failed."
            If Not SetDataAllocationID(existingExperimentDataAlloc.ID) Then
                result = False
                errMsg = "SetDataAllocationID to " & existingExperimentDataAlloc.ID & " failed."
            End If
        Catch ex As Exception
            result = False
            errMsg = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
        End Try

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, errMsg, "")

        Return result

    End Function

    ''' <summary>
    ''' Central point for changing the allocation. It selects the matching combo item, records
    ''' CurrentDataAllocationID, writes the ID to the experiment and refreshes the display. The
    ''' combo is changed only when an item with that ID exists; the ID is still applied otherwise.
    ''' Changing SelectedValue can raise cboCustomAllocation_SelectedIndexChanged, which calls back
    ''' here with the same ID.
    ''' </summary>
    Private Function SetDataAllocationID( _
        ByVal id As Integer) _
        As Boolean

        ' Purpose: Sets the Experiment's DataAllocationID and updates the UI.

        Dim result As Boolean = True
        Dim errMsg As String = ""
        Dim i As Integer

        Try
            ' Select the correct combo value.
            If cboCustomAllocation.Items.Count > 0 Then
                ' A linear scan compares each item's integer value, so an ID missing from the list
                ' leaves the current combo selection unchanged.
                For i = 0 To cboCustomAllocation.Items.Count - 1
                    If cboCustomAllocation.Items(i).Value_Integer = id Then
                        cboCustomAllocation.SelectedValue = id
                        Exit For
                    End If
                Next i
            End If

            ' Set the current allocation ID (so it can be used later).
            CurrentDataAllocationID = id

            ' Set the Experiment's alloc ID.
            If m_Experiment IsNot Nothing Then
                ' Both steps run even if the first fails; if both fail, errMsg holds the display
                ' failure message.
                If Not m_Experiment.SetDataAllocationID(id, Nothing) Then
                    result = False
                    errMsg = "Experiment.SetDataAllocationID failed"
                End If
                ' The display is refreshed from the experiment's stored allocation, so it reflects
                ' whatever SetDataAllocationID left in place.
                If Not UpdateDataAllocationDisplay() Then
                    result = False
                    errMsg = "UpdateDataAllocationDisplay failed"
                End If
            End If

        Catch ex As Exception
            result = False
            errMsg = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
        End Try

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, errMsg, "")

        Return result

    End Function

    ''' <summary>
    ''' Keeps the radio buttons, slider and combo consistent. Custom mode with an empty combo is
    ''' forced back to default while the panel is visible. The slider labels and slider are enabled
    ''' only in default mode and the combo only in custom mode. Default mode re-applies the slider's
    ''' default allocation.
    ''' </summary>
    Private Function UpdateDataAllocationControls( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        ' Purpose: Updates the controls on the panel.

        Dim result As Boolean = True

        If PanelIsVisible() AndAlso rdoCustomAllocation.Checked AndAlso (cboCustomAllocation.Items.Count = 0) Then
            ' Checking the default radio raises rdoDefaultAllocation_CheckedChanged at once, which
            ' applies the default and calls this method again before execution returns here.
            rdoDefaultAllocation.Checked = True
            rdoCustomAllocation.Checked = False
        End If

        ' Enable/disable control groups.
        tbAllocationSlider.Enabled = rdoDefaultAllocation.Checked
        lblAllocationSliderMin.Enabled = rdoDefaultAllocation.Checked
        lblAllocationSliderMax.Enabled = rdoDefaultAllocation.Checked
        cboCustomAllocation.Enabled = rdoCustomAllocation.Checked

        ' Set current allocation to panel controls
        If rdoDefaultAllocation.Checked Then
            ' Only default mode picks an allocation here; in custom mode the combo handlers apply
            ' the chosen ID.
            result = SetDataAllocationToSelectedDefault(connection)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Fills the allocation group from the experiment's allocation. Row totals are passed into the
    ''' allocation before its texts, per-segment values and charts are read. Segments 1, 2 and 3
    ''' feed the training, cross-validation and testing labels. Without an experiment or an
    ''' allocation the group is disabled and the labels keep their previous text. result is never
    ''' set to False here.
    ''' </summary>
    Private Function UpdateDataAllocationDisplay( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        ' Purpose: Update the data allocation display for the current experiment.

        Dim result As Boolean = True
        Dim errMsg As String = ""
        Dim dataAllocation As clsDPDataAllocation = Nothing

        If m_Experiment IsNot Nothing Then
            dataAllocation = m_Experiment.DataAllocation(connection)
            If dataAllocation IsNot Nothing Then
                grpDataAllocation.Enabled = True

                ' Arguments are, in order: project rows, experiment rows and the experiment's
                ' first data row.
                dataAllocation.SetTotalRows( _
                    m_Experiment.TotalProjectRows(connection), _
                    m_Experiment.TotalExperimentRows(connection), _
                    m_Experiment.ExperimentDataFirstRow(connection))

                lblAllocationType.Text = dataAllocation.DataAllocationTypeText
                lblAllocationInfo.Text = dataAllocation.DataAllocationInfo
                lblDataSequence.Text = dataAllocation.DataSequenceInfo
                lblTraining.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 1)
                lblTrainingPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 1)
                lblCrossVal.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 2)
                lblCrossValPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 2)
                lblTesting.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 3)
                lblTestingPercent.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 3)
                dataAllocation.DisplayAllocationChart(chtSegmentationPieChart, chtLeaveNOutBarChart)

                ' Zero experiment rows means the row counts are not available yet. The counts and
                ' totals are blanked, the pending label and progress bar are shown, and
                ' m_DataAllocationValuesPending records that state. Any positive count clears it
                ' and shows the per-segment row counts.
                If m_Experiment.TotalExperimentRows(connection) > 0 Then
                    lblTrainingRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 1)
                    lblCrossValRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 2)
                    lblTestingRows.Text = dataAllocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 3)

                    lblDataAllocationPending.Visible = False
                    prgCleaningProgress.Visible = False
                    m_DataAllocationValuesPending = False

                    lblUnderline.Visible = True
                    lblExperimentTotal.Visible = True
                    lblTotalRows.Text = m_Experiment.TotalExperimentRows(connection) & " rows"
                Else
                    lblTrainingRows.Text = ""
                    lblCrossValRows.Text = ""
                    lblTestingRows.Text = ""

                    lblDataAllocationPending.Visible = True
                    prgCleaningProgress.Visible = True
                    m_DataAllocationValuesPending = True

                    lblUnderline.Visible = False
                    lblExperimentTotal.Visible = False
                    lblTotalRows.Text = ""
                End If

                ' The set-aside lines appear only when the experiment uses some but not all
                ' project rows. With 1000 project rows and 800 experiment rows, 200 rows are set
                ' aside and the project total shows 1000 rows. With 1000 of 1000, or with 0
                ' experiment rows, the lines are hidden.
                If m_Experiment.TotalExperimentRows(connection) > 0 AndAlso m_Experiment.TotalExperimentRows(connection) < m_Experiment.TotalProjectRows(connection) Then
                    lblSetAside.Visible = True
                    lblSetAsideRows.Visible = True
                    lblSetAsideRows.Text = (m_Experiment.TotalProjectRows(connection) - m_Experiment.TotalExperimentRows(connection)) & " rows"

                    lblUnderline2.Visible = True
                    lblProjectTotal.Visible = True
                    lblProjectTotalRows.Visible = True
                    lblProjectTotalRows.Text = m_Experiment.TotalProjectRows(connection) & " rows"
                Else
                    lblSetAside.Visible = False
                    lblSetAsideRows.Visible = False

                    lblUnderline2.Visible = False
                    lblProjectTotal.Visible = False
                    lblProjectTotalRows.Visible = False
                End If
            Else
                ' The experiment has no allocation, so the group is disabled rather than cleared.
                grpDataAllocation.Enabled = False
            End If
        Else
            grpDataAllocation.Enabled = False
        End If

        GenerateFailMessage(result, MethodBase.GetCurrentMethod, errMsg)

        Return result

    End Function

    ''' <summary>
    ''' Copies the experiment's allocation ID into CurrentDataAllocationID before switching panels,
    ''' so the shared current ID matches the experiment.
    ''' </summary>
    Private Sub btnAllocationSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllocationSettings.Click
        If m_Experiment IsNot Nothing Then
            CurrentDataAllocationID = m_Experiment.DataAllocationID
        End If

        ChangeDisplay(PanelTypeEnum.ManageDataAllocations, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Only the radio being checked acts; the CheckedChanged raised when it is unchecked is
    ''' ignored. UpdateDataAllocationControls then applies the default a second time in default mode
    ''' and sets which controls are enabled.
    ''' </summary>
    Private Sub rdoDefaultAllocation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoDefaultAllocation.CheckedChanged
        If rdoDefaultAllocation.Checked Then
            SetDataAllocationToSelectedDefault()
            UpdateDataAllocationControls()
        End If
    End Sub

    ''' <summary>
    ''' Scroll fires for each slider step, so the default allocation is looked up and applied again
    ''' at every position.
    ''' </summary>
    Private Sub tbAllocationSlider_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbAllocationSlider.Scroll
        SetDataAllocationToSelectedDefault()
    End Sub

    ''' <summary>
    ''' Choosing custom with no allocations available sends the user to the allocation management
    ''' panel, first syncing CurrentDataAllocationID from the experiment. Otherwise the combo's
    ''' current selection is applied. UpdateDataAllocationControls then reverts to default mode if
    ''' the panel is still visible and the combo is still empty.
    ''' </summary>
    Private Sub rdoCustomAllocation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCustomAllocation.CheckedChanged
        If rdoCustomAllocation.Checked Then
            If cboCustomAllocation.Items.Count = 0 Then
                If m_Experiment IsNot Nothing Then
                    CurrentDataAllocationID = m_Experiment.DataAllocationID
                End If
                ChangeDisplay(PanelTypeEnum.ManageDataAllocations, 0, 0, 0)
            Else
                SetDataAllocationID(cboCustomAllocation.SelectedValue)
            End If
            UpdateDataAllocationControls()
        End If
    End Sub

    ''' <summary>
    ''' Same guards as the processing-list combo: nothing during initialization, and neither index
    ''' -1 nor value 0 is applied.
    ''' </summary>
    Private Sub cboCustomAllocation_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboCustomAllocation.SelectedIndexChanged
        If Not m_InitializingResources Then
            If cboCustomAllocation.SelectedIndex <> -1 AndAlso cboCustomAllocation.SelectedValue <> 0 Then
                SetDataAllocationID(cboCustomAllocation.SelectedValue)
            End If
        End If
    End Sub

#End Region ' Data Allocation Functions

#Region "Experiment Actions Functions"

    ''' <summary>
    ''' Loads the trigger levels and the email from the experiment while m_LoadingDisplay is set, so
    ''' the change handlers below don't send these values straight back to it. Finally clears the
    ''' flag even after an exception. Without an experiment the controls are disabled, but their
    ''' values are left as they were.
    ''' </summary>
    Private Function UpdateExperimentActionsControls() As Boolean

        ' Purpose: Handle display of Experiment Settings.

        Dim result As Boolean = True

        m_LoadingDisplay = True

        Try

            If m_Experiment IsNot Nothing Then
                ' The enum levels are converted to Integer to match the integer values held by the
                ' combos.
                cboAdjustExperiment.SelectedValue = CInt(m_Experiment.AdjustExperimentTriggerLevel)
                cboHaltExperiment.SelectedValue = CInt(m_Experiment.HaltExperimentTriggerLevel)
                lblAdjustExperiment.Enabled = True
                cboAdjustExperiment.Enabled = True
                lblHaltExperiment.Enabled = True
                cboHaltExperiment.Enabled = True

                txtEmail.Text = m_Experiment.NotificationEmail
                lblEmail.Enabled = True
                txtEmail.Enabled = True
            Else
                lblAdjustExperiment.Enabled = False
                cboAdjustExperiment.Enabled = False
                lblHaltExperiment.Enabled = False
                cboHaltExperiment.Enabled = False

                lblEmail.Enabled = False
                txtEmail.Enabled = False
            End If

        Catch ex As Exception
            result = False
        Finally
            m_LoadingDisplay = False
        End Try

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, "", "")

        Return result

    End Function

    ''' <summary>
    ''' Writes the adjust trigger level to the experiment only for user changes made while an
    ''' experiment is loaded.
    ''' </summary>
    Private Sub cboAdjustExperiment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAdjustExperiment.SelectedIndexChanged
        If Not m_InitializingResources AndAlso Not m_LoadingDisplay AndAlso m_Experiment IsNot Nothing Then
            m_Experiment.SetAdjustExperimentTriggerLevel(cboAdjustExperiment.SelectedValue, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same guards as the adjust trigger: not during initialization, not while loading the display,
    ''' and only with an experiment.
    ''' </summary>
    Private Sub cboHaltExperiment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboHaltExperiment.SelectedIndexChanged
        If Not m_InitializingResources AndAlso Not m_LoadingDisplay AndAlso m_Experiment IsNot Nothing Then
            m_Experiment.SetHaltExperimentTriggerLevel(cboHaltExperiment.SelectedValue, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each keystroke sends the text to SetNotificationEmail. When it is rejected, the controls are
    ''' reloaded from the experiment, so the box shows the stored email again. m_LoadingDisplay set
    ''' during that reload keeps this handler from firing again.
    ''' </summary>
    Private Sub txtEmail_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.TextChanged
        If Not m_InitializingResources AndAlso Not m_LoadingDisplay Then
            If Not m_Experiment.SetNotificationEmail(txtEmail.Text, Nothing) Then
                UpdateExperimentActionsControls()
            End If
        End If
    End Sub

#End Region ' Experiment Actions Functions

#Region "Experiment Column Display Functions"

    ''' <summary>
    ''' Enables both column groups and rebuilds the grid when an experiment exists; otherwise it
    ''' only disables them and leaves the grid's rows in place.
    ''' </summary>
    Private Function UpdateExperimentColumnsControls() As Boolean

        Dim result As Boolean = True

        If m_Experiment IsNot Nothing Then
            grpExperimentColumns.Enabled = True
            grpDistribution.Enabled = True

            result = UpdateExperimentColumnsGrid()
        Else
            grpExperimentColumns.Enabled = False
            grpDistribution.Enabled = False
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, "", "")

        Return result

    End Function

#End Region ' Experiment Column Display Functions

#Region "Experiment Column Grid Functions"

    ''' <summary>
    ''' Skipped while m_HandlingGridEdit is set, so a row save in progress is not rebound under it.
    ''' The usage-type, value-type and raw-input-priority combo columns are always supplied; the
    ''' processing-list combo only when m_ProcessingComboForGrid exists. Formatting runs even if
    ''' binding failed.
    ''' </summary>
    Private Function UpdateExperimentColumnsGrid() As Boolean

        ' Purpose: Update the columns in the Experiment based on the Project.

        Dim result As Boolean = True
        Dim comboColumns As List(Of clsNDComboColumn)

        If Not m_HandlingGridEdit Then
            If m_Experiment IsNot Nothing Then
                grpExperimentColumns.Enabled = True
                grpDistribution.Enabled = True

                comboColumns = New List(Of clsNDComboColumn)
                comboColumns.Add(clsDPExperimentColumn.ComboColumnForUsageType)
                comboColumns.Add(clsDPExperimentColumn.ComboColumnForValueType)
                comboColumns.Add(clsDPExperimentColumn.ComboColumnForRawInputPriority(False))
                If m_ProcessingComboForGrid IsNot Nothing Then
                    comboColumns.Add(m_ProcessingComboForGrid)
                End If

                If Not UpdateContext_DataGridView( _
                        dgvExperimentColumns, _
                        m_DataWrapper_ExperimentColumns, _
                        clsDPExperimentColumn.QueryStringForExperimentCreationDisplay(m_Experiment.ID), _
                        comboColumns, _
                        True) Then
                    result = False
                End If

                If Not UpdateExperimentColumnsGridFormatting() Then
                    result = False
                End If
            Else
                grpExperimentColumns.Enabled = False
                grpDistribution.Enabled = False
            End If
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, "", "")

        Return result

    End Function

    ''' <summary>
    ''' Sets per-cell editability and colours from each row's usage type. DisplayName, UsageType and
    ''' ValueType stay read-only; RawInputPriority and ProcessingListID are editable only in Input
    ''' rows. Editable cells are light blue. Read-only cells are green in Desired rows, gray in
    ''' Ignored rows and white otherwise. Skipped during a row save.
    ''' </summary>
    Private Function UpdateExperimentColumnsGridFormatting() As Boolean

        ' Purpose: Cycle through the rows and cells in the grid, and set properties for
        '           Headings and formatting of columns and cells.

        Dim result As Boolean = True
        Dim errMsg As String = ""

        Dim row As DataGridViewRow
        Dim usageType As clsDPExperimentColumn.ColumnUsageTypeEnum
        Dim enableRow As Boolean
        Dim enableCell As Boolean
        Dim commitCell As Boolean
        Dim cellBackColor As Color
        Dim col As DataGridViewColumn

        If Not m_HandlingGridEdit Then
            Try
                If dgvExperimentColumns.Columns.Count > 0 Then

                    ' The ID column is hidden but kept, because
                    ' dgvExperimentColumns_SelectionChanged reads it.
                    dgvExperimentColumns.Columns("ID").Visible = False

                    For Each row In dgvExperimentColumns.Rows
                        ' Grid column names can differ from the source query's names; the wrapper
                        ' maps between them in both directions.
                        usageType = row.Cells(m_DataWrapper_ExperimentColumns.ColumnNameForSourceColumnName("UsageType")).Value

                        For Each col In dgvExperimentColumns.Columns
                            enableRow = True
                            enableCell = False
                            commitCell = False

                            ' Columns not named here keep enableRow True and enableCell False, so
                            ' they are read-only with visible text.
                            Select Case m_DataWrapper_ExperimentColumns.SourceColumnNameForColumnName(col.Name)
                                Case "DisplayName"
                                    enableRow = True

                                Case "UsageType"
                                    enableRow = True

                                Case "ValueType"
                                    enableRow = True

                                Case "RawInputPriority"
                                    If usageType = clsDPExperimentColumn.ColumnUsageTypeEnum.Input Then
                                        enableCell = True
                                    Else
                                        enableRow = False
                                    End If

                                Case "ProcessingListID"
                                    If usageType = clsDPExperimentColumn.ColumnUsageTypeEnum.Input Then
                                        enableCell = True
                                    Else
                                        enableRow = False
                                    End If
                            End Select

                            row.Cells(col.Name).ReadOnly = Not enableCell  ' can only edit if enabled
                            ' Read-only combo cells lose their drop-down button, so they don't
                            ' look editable.
                            If dgvExperimentColumns.Columns(col.Index).GetType Is GetType(DataGridViewComboBoxColumn) Then
                                If row.Cells(col.Name).ReadOnly Then
                                    CType(row.Cells(col.Name), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                Else
                                    CType(row.Cells(col.Name), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                                End If
                            End If

                            ' Format commit columns and columns either enabled or not
                            cellBackColor = Color.White
                            If commitCell Then
                                cellBackColor = Color.LightPink
                            ElseIf enableCell Then
                                cellBackColor = Color.LightBlue
                            Else
                                Select Case usageType
                                    Case clsDPExperimentColumn.ColumnUsageTypeEnum.Desired
                                        cellBackColor = Color.LightGreen
                                    Case clsDPExperimentColumn.ColumnUsageTypeEnum.Ignored
                                        cellBackColor = Color.LightGray
                                End Select
                            End If
                            row.Cells(col.Name).Style.BackColor = cellBackColor  ' changes background, but leaves text foreground color.
                            If Not enableRow Then
                                ' A cell disabled for its row gets text the same colour as its
                                ' background, hiding the value. For example, RawInputPriority in a
                                ' Desired row is green on green.
                                row.Cells(col.Name).Style.ForeColor = row.Cells(col.Name).Style.BackColor   ' keeps it from flashing on negligible mouse movement
                            End If
                        Next col
                    Next row
                End If
            Catch ex As Exception
                result = False
                errMsg = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "", "")
            End Try
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, errMsg, "")

        Return result

    End Function

    ''' <summary>
    ''' The grid raises DataError when a value cannot be converted or committed; it is reported as a
    ''' warning message instead of the grid's default error dialog.
    ''' </summary>
    Private Sub dgvProjectColumns_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvExperimentColumns.DataError
        Dim message As String = "CreateExperiment DataError: " & clsDPMessage.GenerateExceptionMessageText(e.Exception, MethodBase.GetCurrentMethod, "", "")
        General_GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Warning, Nothing)
    End Sub

    ''' <summary>
    ''' Saves the edited row with m_HandlingGridEdit set, so any grid refresh or reformat triggered
    ''' during the save is skipped. Finally resets the flag even if the save throws.
    ''' </summary>
    Private Sub dgvExperimentColumns_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvExperimentColumns.CellEndEdit
        Dim result As Boolean = True

        If Not m_HandlingGridEdit Then
            m_HandlingGridEdit = True
            Try
                result = SaveRowChanges_ExperimentColumnsGrid(dgvExperimentColumns.Rows(e.RowIndex))
            Catch ex As Exception
                result = False
            Finally
                m_HandlingGridEdit = False
            End Try
        End If

        General_GenerateFailMessage(result, MethodBase.GetCurrentMethod, "", "")

    End Sub

    Private Sub dgvExperimentColumns_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvExperimentColumns.CellValidating

    End Sub

    ''' <summary>
    ''' Reformats only after checkbox or combo changes, because those can change a row's usage type
    ''' and so which of its cells are editable. For example, switching UsageType from Input to
    ''' Desired makes RawInputPriority read-only and green.
    ''' </summary>
    Private Sub dgvExperimentColumns_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvExperimentColumns.CellValueChanged
        If dgvExperimentColumns.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxColumn) OrElse _
          dgvExperimentColumns.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewComboBoxColumn) Then
            UpdateExperimentColumnsGridFormatting()
        End If
    End Sub

    Private Sub dgvExperimentColumns_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvExperimentColumns.CurrentCellChanged

    End Sub

    ''' <summary>
    ''' Commits a dirty cell immediately, so checkbox and combo changes raise CellValueChanged, and
    ''' are reformatted, without waiting for the user to leave the cell.
    ''' </summary>
    Private Sub dgvExperimentColumns_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvExperimentColumns.CurrentCellDirtyStateChanged
        If dgvExperimentColumns.IsCurrentCellDirty Then
            dgvExperimentColumns.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Passes the current row's hidden ID to HandleNewExperimentColumnSelection; an ID of 0 is
    ''' skipped.
    ''' </summary>
    Private Sub dgvExperimentColumns_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvExperimentColumns.SelectionChanged
        Dim id As Integer

        If dgvExperimentColumns.CurrentRow IsNot Nothing AndAlso dgvExperimentColumns.CurrentRow.Cells("ID") IsNot Nothing Then
            id = dgvExperimentColumns.CurrentRow.Cells("ID").Value
            If id <> 0 Then
                HandleNewExperimentColumnSelection(id, Nothing)
            End If
        End If
    End Sub

#End Region ' Experiment Column Grid Functions

#Region "Control Actions"

    ''' <summary>
    ''' Switching tabs outside initialization rebuilds the experiment columns grid, so it reflects
    ''' any changes made while another tab was showing.
    ''' </summary>
    Private Sub tctCreateExperiment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tctCreateExperiment.SelectedIndexChanged
        If m_InitializingResources = False Then
            UpdateExperimentColumnsControls()
        End If
    End Sub

#End Region ' Control Actions

End Class
