' Keeps the create-project panel's cleaning, desired-output, prediction and data-allocation
' settings in step with the project and its raw columns. Radio buttons, sliders and combo boxes
' push their values into m_Project or into each column, then refresh the dependent displays. Every
' pass over the columns uses a LoopState with RawProjectColumnsLoop_RepeatUntilCompleted as the
' outer loop and RawProjectColumnsLoop as the inner loop, and resets its counters at the top of
' each outer pass. HaveValidProject and UpdateAutosettingsWarning only read column usage and
' statistics; the setters are chained so a usage change flows on into the project name, type and
' state controls.
Option Explicit On
Option Strict Off

Imports System
Imports System.Data
Imports System.ServiceProcess
Imports System.Math
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Reflection

Partial Class ctlDPPanel_CreateProject
    Inherits ctlDPPanel

    ''' <summary>
    ''' Reads the cleaning radio buttons and slider into m_NullProcessing, m_OutlierProcessing and
    ''' m_OutlierDeviations, then applies them to every raw column. Returns False if any step fails,
    ''' but it keeps going so the other columns are still updated. With no raw columns it does
    ''' nothing and returns True.
    ''' </summary>
    Private Function UpdateCleaningSettings(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim wasOK As Boolean

        wasOK = True

        ' RemoveRow is the default for both settings, so it stays in force whenever the other
        ' radio buttons are unchecked.
        If (m_RawProjectColumns IsNot Nothing) AndAlso (m_RawProjectColumns.Count > 0) Then
            m_NullProcessing = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow
            If rdoNullsReplace.Checked = True Then
                m_NullProcessing = clsDPProjectColumn.MissingValueProcessingTypeEnum.SetToMean
            End If
            m_OutlierProcessing = clsDPProjectColumn.OutlierProcessingTypeEnum.RemoveRow
            If rdoOutliersClip.Checked = True Then
                m_OutlierProcessing = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold
            ElseIf rdoOutliersIgnore.Checked = True Then
                m_OutlierProcessing = clsDPProjectColumn.OutlierProcessingTypeEnum.Ignore
            End If
            ' The slider moves in half steps: a slider value of 5 gives 2.5 for
            ' m_OutlierDeviations.
            m_OutlierDeviations = tbOutlierThreshold.Value / 2

            ' While the data selection is being updated the statistics display is not refreshed
            ' here; the later RequestUpdateStatistics still runs if a column changed.
            If m_UpdatingDataSelection = False Then
                If UpdateStatisticsDisplay(connection) = False Then
                    wasOK = False
                End If
            End If

            Dim LoopC = New LoopState
            Dim hasChangedSelectionCount As Boolean = False

            ' hasChangedSelectionCount is reset on each outer pass, so only a change reported in
            ' the final pass triggers the statistics request below.
            Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                hasChangedSelectionCount = False
                Do While RawProjectColumnsLoop(LoopC)
                    Dim hasChanged As Boolean = False

                    If LoopC.m_Column Is Nothing Then
                        wasOK = False
                    Else
                        ' Each column reports through hasChanged whether the new settings altered
                        ' it; only a reported change leads to recomputing the statistics.
                        If LoopC.m_Column.UpdateCleaningSettings(m_NullProcessing, m_OutlierProcessing, m_OutlierDeviations, hasChanged) = False Then
                            wasOK = False
                        ElseIf hasChanged = True Then
                            hasChangedSelectionCount = True
                        End If

                    End If
                Loop
            Loop

            If hasChangedSelectionCount = True Then
                If RequestUpdateStatistics(False, connection) = False Then
                    wasOK = False
                End If
            End If

        End If

        UpdateCleaningSettings = wasOK
    End Function

    ''' <summary>
    ''' Each cleaning control reapplies the whole set of settings rather than just its own value.
    ''' </summary>
    Private Sub tbOutlierThreshold_Scroll(sender As Object, e As EventArgs) Handles tbOutlierThreshold.Scroll
        UpdateCleaningSettings()
    End Sub
    Private Sub rdoOutliersRemove_CheckedChanged(sender As Object, e As EventArgs) Handles rdoOutliersRemove.CheckedChanged
        UpdateCleaningSettings()
    End Sub
    Private Sub rdoOutliersClip_CheckedChanged(sender As Object, e As EventArgs) Handles rdoOutliersClip.CheckedChanged
        UpdateCleaningSettings()
    End Sub
    Private Sub rdoOutliersIgnore_CheckedChanged(sender As Object, e As EventArgs) Handles rdoOutliersIgnore.CheckedChanged
        UpdateCleaningSettings()
    End Sub
    Private Sub rdoNullsRemove_CheckedChanged(sender As Object, e As EventArgs) Handles rdoNullsRemove.CheckedChanged
        UpdateCleaningSettings()
    End Sub
    Private Sub rdoNullsReplace_CheckedChanged(sender As Object, e As EventArgs) Handles rdoNullsReplace.CheckedChanged
        UpdateCleaningSettings()
    End Sub
    ''' <summary>
    ''' Prediction controls depend on the sequential flag, so the desired-output controls are
    ''' rebuilt after it changes.
    ''' </summary>
    Private Sub chkDataIsSequential_CheckedChanged(sender As Object, e As EventArgs) Handles chkDataIsSequential.CheckedChanged
        If m_Project IsNot Nothing Then
            m_Project.SetDataIsSequential(chkDataIsSequential.Checked)
            UpdateDesiredControls()
        End If
    End Sub

    ''' <summary>
    ''' Keeps at most one of the two cleaning groups expanded: when both end up expanded, the group
    ''' that did not raise the event is collapsed. If that collapse changes the other group's size,
    ''' it raises that group's handler, which only finds one group expanded and re-stacks the
    ''' layout.
    ''' </summary>
    Private Sub grpCleaningNulls_SizeChanged(sender As Object, e As EventArgs) Handles grpCleaningNulls.SizeChanged
        If grpCleaningNulls.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded Then
            If grpCleaningOutliers.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded Then
                grpCleaningOutliers.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
            End If
        End If
        AdjustCleaningSectionHeights()
    End Sub
    Private Sub grpCleaningOutliers_SizeChanged(sender As Object, e As EventArgs) Handles grpCleaningOutliers.SizeChanged
        If grpCleaningNulls.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded Then
            If grpCleaningOutliers.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Expanded Then
                grpCleaningNulls.ExpansionState = ctlDPExpandableGroupBox.ExpansionStateEnum.Collapsed
            End If
        End If
        AdjustCleaningSectionHeights()
    End Sub
    ''' <summary>
    ''' Stacks the controls below the null-cleaning group with fixed gaps of 7, 7 and 2 pixels, so
    ''' growing or shrinking a group moves everything under it.
    ''' </summary>
    Private Sub AdjustCleaningSectionHeights()
        grpCleaningOutliers.Top = grpCleaningNulls.Bottom + 7
        chkDataIsSequential.Top = grpCleaningOutliers.Bottom + 7
        lblAutosettingsWarning.Top = chkDataIsSequential.Bottom + 2
    End Sub

    ''' <summary>
    ''' Shows a warning label that counts ignored columns and columns treated as symbolic
    ''' (unary-encoded with more than two unique values). For 1 ignored and 3 symbolic columns the
    ''' text is "1 column is being ignored. 3 columns are treated as symbolic. ". The label is
    ''' hidden when both counts are zero. The function always returns True.
    ''' </summary>
    Private Function UpdateAutosettingsWarning() As Boolean
        Dim wasOK As Boolean = True

        Dim errorMessage As String = ""
        Dim ignoredColumnCount As Integer = 0
        Dim symbolicColumnCount As Integer = 0

        ignoredColumnCount = 0
        symbolicColumnCount = 0

        Dim LoopC = New LoopState

        Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
            ignoredColumnCount = 0
            symbolicColumnCount = 0

            Do While RawProjectColumnsLoop(LoopC)
                If LoopC.m_Column IsNot Nothing Then
                    If LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Ignored Then
                        ignoredColumnCount += 1
                    ElseIf LoopC.m_Column.UnaryEncoded = True AndAlso LoopC.m_Column.Statistics_UniqueValueCount > 2 Then
                        symbolicColumnCount += 1
                    End If
                End If
            Loop
        Loop

        If (ignoredColumnCount > 0) Then
            errorMessage &= ignoredColumnCount & " column"
            If ignoredColumnCount > 1 Then
                errorMessage &= "s are"
            Else
                errorMessage &= " is"
            End If
            errorMessage &= " being ignored. "
        End If
        If (symbolicColumnCount > 0) Then
            errorMessage &= symbolicColumnCount & " column"
            If symbolicColumnCount > 1 Then
                errorMessage &= "s are"
            Else
                errorMessage &= " is"
            End If
            errorMessage &= " treated as symbolic. "
        End If

        If errorMessage <> "" Then
            lblAutosettingsWarning.Text = errorMessage
            lblAutosettingsWarning.Visible = True
        Else
            lblAutosettingsWarning.Visible = False
        End If

        Return wasOK
    End Function

    ''' <summary>
    ''' Checks the project in a fixed order and reports only the first failure in errorMessage,
    ''' which is cleared at entry. The order is: missing project or columns, then empty name, then
    ''' unset type, then no desired output, no inputs, all rows removed, and finally too many
    ''' encoded columns.
    ''' </summary>
    Private Function HaveValidProject(Optional ByRef errorMessage As String = "") As Boolean
        Dim haveValid As Boolean = True

        errorMessage = ""

        If (m_Project Is Nothing) OrElse (m_RawProjectColumns Is Nothing) OrElse (m_RawProjectColumns.Count = 0) Then
            haveValid = False
            errorMessage = "Internal Error."
        ElseIf m_Project.Name = "" Then
            haveValid = False
            errorMessage = "Project name required."
        ElseIf m_Project.ProjectType = clsDPProject.ProjectTypeEnum.Unset Then
            haveValid = False
            errorMessage = "Project type could not be determined."
        Else
            Dim haveDesiredOutput As Boolean = False
            Dim haveInputs As Boolean = False
            Dim haveAllNulls As Boolean
            Dim colCount As Integer
            Dim LoopC = New LoopState

            haveAllNulls = False
            colCount = 0

            ' All four results are reset on each outer pass, so they reflect only the last
            ' completed pass over the columns.
            Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                haveDesiredOutput = False
                haveInputs = False
                haveAllNulls = False
                colCount = 0
                Do While RawProjectColumnsLoop(LoopC)
                    If LoopC.m_Column IsNot Nothing Then
                        If LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Desired Then
                            haveDesiredOutput = True
                        ElseIf LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Input Then
                            haveInputs = True
                        ElseIf LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired Then
                            If chkPredict.Checked = True Then
                                haveDesiredOutput = True
                            End If
                            haveInputs = True
                        End If

                        ' A column whose null count or outlier count (low plus high) reaches
                        ' m_RowCount would remove every row when its RemoveRow option is active.
                        ' Both cases report the missing-value message.
                        If ((LoopC.m_Column.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow) AndAlso (LoopC.m_Column.Statistics_NullCount >= m_RowCount)) Then
                            haveAllNulls = True
                        ElseIf ((LoopC.m_Column.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.RemoveRow) AndAlso (LoopC.m_Column.Statistics_OutliersLow + LoopC.m_Column.Statistics_OutliersHigh >= m_RowCount)) Then
                            haveAllNulls = True
                        End If

                        ' Estimates the column count after encoding: a unary-encoded column with
                        ' more than two unique values adds one column per value. Three plain
                        ' columns plus one such column with 5 values give 8, which is compared
                        ' with g_DBAccess.MaximumColumnsPerTable.
                        If LoopC.m_Column.IsIgnored = False Then
                            If LoopC.m_Column.UnaryEncoded = True AndAlso LoopC.m_Column.Statistics_UniqueValueCount > 2 Then
                                colCount += LoopC.m_Column.Statistics_UniqueValueCount
                            Else
                                colCount += 1
                            End If
                        End If

                    End If
                Loop
            Loop

            If haveDesiredOutput = False Then
                haveValid = False
                errorMessage = "Desired output required."
            ElseIf haveInputs = False Then
                haveValid = False
                errorMessage = "No input columns are available."
            ElseIf haveAllNulls = True Then
                haveValid = False
                errorMessage = "All rows removed by missing value cleaning."
            ElseIf colCount > g_DBAccess.MaximumColumnsPerTable Then
                haveValid = False
                errorMessage = "Encoding would result in more than " & g_DBAccess.MaximumColumnsPerTable & " columns."
            End If
        End If
        Return haveValid
    End Function

    Private Function HaveRequiredFunctionality(ByRef errorMessage As String) As Boolean
        Dim wasOK As Boolean = True
        Return wasOK
    End Function

    ''' <summary>
    ''' Refills the desired-output combo with every non-ignored column name and selects the current
    ''' desired column. It then enables or resets the prediction controls depending on whether the
    ''' data is sequential. fromUsageChange suppresses forcing a default selection when the call
    ''' comes from a usage edit.
    ''' </summary>
    Private Function UpdateDesiredControls(Optional fromUsageChange As Boolean = False) As Boolean
        Dim wasOK As Boolean = True

        If m_Project IsNot Nothing Then
            Dim desiredCount As Integer = 0
            Dim lastSelectOne As Integer = -1

            'Setup desired output
            Dim LoopC = New LoopState

            ' The combo is cleared on each outer pass, so a repeated pass does not duplicate
            ' items.
            Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                desiredCount = 0
                lastSelectOne = -1
                cboDesiredColumn.Items.Clear()
                Do While RawProjectColumnsLoop(LoopC)
                    If (LoopC.m_Column IsNot Nothing) AndAlso (LoopC.m_Column.Usage <> clsDPProjectColumn.UsageTypeEnum.Ignored) Then
                        cboDesiredColumn.Items.Add(LoopC.m_Column.Name)
                        ' lastSelectOne ends as the combo index of the last desired column found.
                        If (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) OrElse (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
                            desiredCount += 1
                            lastSelectOne = cboDesiredColumn.Items.Count - 1
                        End If
                    End If
                Loop
            Loop

            If cboDesiredColumn.Items.Count > 0 Then
                grpDesired.Enabled = True

                ' With several desired columns a summary item such as "2 Different Columns" is
                ' appended and selected. m_MultipleDesiredDisplayed tells
                ' cboDesiredColumn_SelectedIndexChanged to ignore that last item.
                If desiredCount > 1 Then
                    cboDesiredColumn.Items.Add(desiredCount & " Different Columns")
                    lastSelectOne = cboDesiredColumn.Items.Count - 1
                    m_MultipleDesiredDisplayed = True
                Else
                    m_MultipleDesiredDisplayed = False
                End If
                ' When no column is desired and forcing is not deferred, the last combo item is
                ' selected. That selection change makes cboDesiredColumn_SelectedIndexChanged mark
                ' that column as desired; for columns A, B, C the index is 2 and C becomes
                ' desired.
                If (lastSelectOne = -1) AndAlso (fromUsageChange = False) AndAlso (m_DeferForcingDesired = False) Then
                    lastSelectOne = cboDesiredColumn.Items.Count - 1
                End If

                If (lastSelectOne > -1) Then
                    cboDesiredColumn.SelectedIndex = lastSelectOne
                End If
            Else
                grpDesired.Enabled = False
            End If

            'Setup Prediction Controls
            If (ProjectDataIsSequential() = True) AndAlso (m_ExternalDataSource IsNot Nothing) AndAlso (m_ExternalDataSource.DataIsSequential = True) Then
                ' The first time prediction becomes available it is turned on with an offset of
                ' one row; later calls keep the user's choice.
                If chkPredict.Enabled = False Then
                    chkPredict.Checked = True
                    nudPredictRows.Value = 1
                End If
                chkPredict.Enabled = True

                Dim isClassification As Boolean = False
                LoopC.Clear()
                Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                    isClassification = False
                    Do While RawProjectColumnsLoop(LoopC)
                        If LoopC.m_Column IsNot Nothing Then
                            If (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) OrElse (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
                                ' A unary-encoded or Boolean desired column makes the project a
                                ' classification, which locks the prediction type at index 0.
                                ' Otherwise index 2 is chosen and the user may change it.
                                If (LoopC.m_Column.UnaryEncoded = True) OrElse (LoopC.m_Column.ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues) Then
                                    isClassification = True
                                End If
                            End If
                        End If
                    Loop
                Loop
                If isClassification = True Then
                    cboPredictionType.SelectedIndex = 0
                    cboPredictionType.Enabled = False
                Else
                    cboPredictionType.SelectedIndex = 2
                    cboPredictionType.Enabled = True
                End If
                nudPredictRows.Enabled = True
                lblPredictRows.Enabled = True
            Else
                chkPredict.Enabled = False
                chkPredict.Checked = False
                cboPredictionType.Enabled = False
                cboPredictionType.SelectedIndex = 0
                nudPredictRows.Enabled = False
                nudPredictRows.Value = 1
                lblPredictRows.Enabled = False
            End If
        Else
            grpDesired.Enabled = False
        End If

        Return wasOK
    End Function

    Private Sub btnDesiredSettings_Click(sender As Object, e As EventArgs) Handles btnDesiredSettings.Click
        tctCreateProject.SelectedTab = tabCreateProjectData
    End Sub

    Private Sub lblDataSettingsLink_Click(sender As Object, e As EventArgs) Handles lblDataSettingsLink.Click
        tctCreateProject.SelectedTab = tabCreateProjectData
    End Sub
    Private Sub lblDataSettingsLink2_Click(sender As Object, e As EventArgs) Handles lblDataSettingsLink2.Click
        tctCreateProject.SelectedTab = tabCreateProjectData
    End Sub

    ''' <summary>
    ''' Makes the chosen combo item the only desired column: every other non-ignored column is set
    ''' to Input. The selected one becomes Desired, or InputAndOffsetDesired while prediction is
    ''' checked.
    ''' </summary>
    Private Sub cboDesiredColumn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDesiredColumn.SelectedIndexChanged
        If cboDesiredColumn.SelectedIndex > -1 Then
            If (m_RawProjectColumns IsNot Nothing) AndAlso (m_RawProjectColumns.Count > 0) Then
                ' Selecting the "N Different Columns" summary item changes nothing.
                If (m_MultipleDesiredDisplayed = False) OrElse (cboDesiredColumn.SelectedIndex < cboDesiredColumn.Items.Count - 1) Then
                    Dim text As String = cboDesiredColumn.Text
                    Dim i As Integer

                    i = 0
                    Dim LoopC = New LoopState

                    Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                        i = 0
                        Do While RawProjectColumnsLoop(LoopC)
                            If (LoopC.m_Column IsNot Nothing) Then
                                If LoopC.m_Column.Usage <> clsDPProjectColumn.UsageTypeEnum.Ignored Then
                                    ' When the combo text is empty, the column is matched by
                                    ' position instead. i counts only non-ignored columns, the
                                    ' same order in which UpdateDesiredControls filled the combo.
                                    If (LoopC.m_Column.DisplayName = text) OrElse ((text = "") AndAlso (i = cboDesiredColumn.SelectedIndex)) Then
                                        If (LoopC.m_Column.Usage <> clsDPProjectColumn.UsageTypeEnum.Desired) AndAlso (LoopC.m_Column.Usage <> clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
                                            If chkPredict.Checked = True Then
                                                LoopC.m_Column.SetUsage(clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired)
                                            Else
                                                LoopC.m_Column.SetUsage(clsDPProjectColumn.UsageTypeEnum.Desired)
                                            End If
                                        End If
                                    Else
                                        ' Any non-ignored column other than the chosen one is
                                        ' demoted to Input, including columns that were desired
                                        ' before.
                                        LoopC.m_Column.SetUsage(clsDPProjectColumn.UsageTypeEnum.Input)
                                    End If

                                    i += 1
                                End If
                            End If
                        Loop
                    Loop

                    ' Passing False defers the column-control refresh through
                    ' m_PendingColumnControlUpdate instead of rebuilding the combo from inside its
                    ' own event.
                    HandleDesiredChanged(False)

                End If
            End If
        End If
    End Sub

    Private Sub nudPredictRows_ValueChanged(sender As Object, e As EventArgs) Handles nudPredictRows.ValueChanged
        If m_Project IsNot Nothing Then
            m_Project.SetPredictionOffset(nudPredictRows.Value)
        End If
    End Sub

    ''' <summary>
    ''' Unchecking prediction sets the project's offset to 0; checking it again restores the offset
    ''' from nudPredictRows.
    ''' </summary>
    Private Sub chkPredict_CheckedChanged(sender As Object, e As EventArgs) Handles chkPredict.CheckedChanged
        If chkPredict.Checked = True Then
            nudPredictRows.Enabled = True
            lblPredictRows.Enabled = True
            If m_Project IsNot Nothing Then
                m_Project.SetPredictionOffset(nudPredictRows.Value)
            End If
        Else
            nudPredictRows.Enabled = False
            lblPredictRows.Enabled = False
            If m_Project IsNot Nothing Then
                m_Project.SetPredictionOffset(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The combo index is passed straight to the project as the prediction type. The offset is
    ''' re-sent and the default name rebuilt, because the name includes the type.
    ''' </summary>
    Private Sub cboPredictionType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPredictionType.SelectedIndexChanged
        If m_Project IsNot Nothing Then
            m_Project.SetPredictionType(cboPredictionType.SelectedIndex)
            m_Project.SetPredictionOffset(nudPredictRows.Value)
            UpdateDefaultProjectName()
        End If
    End Sub

    ''' <summary>
    ''' Called after a desired-column change. A change from the columns grid rebuilds the desired
    ''' combo at once, with forcing deferred so no column is auto-selected. A change from the combo
    ''' only flags m_PendingColumnControlUpdate. Either way the default name and state controls are
    ''' then refreshed.
    ''' </summary>
    Public Function HandleDesiredChanged(ByVal fromProjectColumnsGrid As Boolean) As Boolean
        Dim wasOK As Boolean = True

        If fromProjectColumnsGrid = True Then
            m_DeferForcingDesired = True
            wasOK = UpdateDesiredControls(True)
        Else
            m_PendingColumnControlUpdate = True
        End If

        If UpdateDefaultProjectName() = False Then
            wasOK = False
        End If

        If UpdateStateControls() = False Then
            wasOK = False
        End If

        Return wasOK
    End Function

    ''' <summary>
    ''' Builds the default project name from the data source name plus "." and each desired column's
    ''' name. It also sets the project type to Classification if any desired column is unary-encoded
    ''' or Boolean, otherwise to FunctionApproximation. The name is made unique through
    ''' Database_GenerateUniqueName, then stored in the project and the name text box.
    ''' </summary>
    Public Function UpdateDefaultProjectName() As Boolean
        Dim wasOK As Boolean = True
        Dim name As String

        Dim projectType As clsDPProject.ProjectTypeEnum
        name = ""

        If m_ExternalDataSource IsNot Nothing Then
            projectType = clsDPProject.ProjectTypeEnum.FunctionApproximation
            name = m_ExternalDataSource.DisplayName
            If m_Project IsNot Nothing Then
                Dim LoopC = New LoopState

                Do While RawProjectColumnsLoop_RepeatUntilCompleted(LoopC)
                    ' The name is restarted on each outer pass so column names are not appended
                    ' twice.
                    name = m_ExternalDataSource.DisplayName
                    Do While RawProjectColumnsLoop(LoopC)
                        If LoopC.m_Column IsNot Nothing Then
                            If (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) OrElse (LoopC.m_Column.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
                                name &= "." & LoopC.m_Column.Name
                                If (LoopC.m_Column.UnaryEncoded = True) OrElse (LoopC.m_Column.ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues) Then
                                    projectType = clsDPProject.ProjectTypeEnum.Classification
                                End If
                            End If
                        End If
                    Loop
                Loop
                ' With prediction on, source "Sales", desired column "Price", 3 rows and type
                ' index 2, the name becomes "Predict Sales.Price(+3,%Ch)". Type index 1 adds ",Ch"
                ' and index 0 adds nothing.
                If chkPredict.Checked = True Then
                    name = "Predict " & name & "(+" & nudPredictRows.Value
                    If cboPredictionType.SelectedIndex = 1 Then
                        name &= ",Ch"
                    ElseIf cboPredictionType.SelectedIndex = 2 Then
                        name &= ",%Ch"
                    End If
                    name &= ")"
                End If
                If m_Project.SetProjectType(projectType) = False Then
                    wasOK = False
                End If
            End If
        End If

        ' This runs even without a data source or project, so the text box is always refreshed.
        name = Database_GenerateUniqueName(name, "Projects", "Name", "", "", "State", 5)
        If m_Project IsNot Nothing Then
            m_Project.SetName(name)
        End If

        txtProjectName.Text = name

        Return wasOK
    End Function

    ''' <summary>
    ''' Returns False when there is no project, so callers need no null check.
    ''' </summary>
    Private Function ProjectDataIsSequential() As Boolean
        If m_Project IsNot Nothing Then
            Return m_Project.DataIsSequential
        Else
            Return False
        End If
    End Function

    Private Function InitializeResources_DataAllocations(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        InitializeResources_DataAllocations = LoadDataAllocations(connection)
    End Function
    ''' <summary>
    ''' Fills the custom-allocation combo with project allocations read from the database, then
    ''' selects one. A failed query or read returns False, but the combo is still initialized,
    ''' possibly empty.
    ''' </summary>
    Private Function LoadDataAllocations(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim wasOK As Boolean = True

        m_DataAllocationCombo = New clsNDComboColumn("", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
        Dim qryStr As String = clsDPDataAllocation.QueryStringForSelection(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, True)
        If qryStr <> "" Then
            Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryStr, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If dataSet IsNot Nothing Then
                Try
                    Dim dataAllocation As clsDPDataAllocation
                    Do Until dataSet.EOF
                        dataAllocation = New clsDPDataAllocation(dataSet)
                        m_DataAllocationCombo.AddComboValue(dataAllocation.ID, dataAllocation.Name)
                        dataSet.MoveNext()
                    Loop
                Catch ex As Exception
                    wasOK = False
                Finally
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                wasOK = False
            End If
        Else
            wasOK = False
        End If

        If m_DataAllocationCombo.InitializeComboBox(cboCustomAllocation) = True Then
            ' Restores the last custom allocation saved by
            ' cboCustomAllocation_SelectedIndexChanged, with CurrentDataAllocationID as the
            ' fallback. If no positive ID is found, the first item is selected when one exists.
            Dim id As Integer = GetComputerSetting("Last Custom Project Data Alloc ID", CurrentDataAllocationID)
            If id > 0 Then
                cboCustomAllocation.SelectedValue = id
            ElseIf cboCustomAllocation.Items.Count > 0 Then
                cboCustomAllocation.SelectedIndex = 0
            End If
        Else
            wasOK = False
        End If

        LoadDataAllocations = wasOK
    End Function

    ''' <summary>
    ''' Asks for the default project allocation that matches the slider position and the sequential
    ''' flag, then applies its ID. Any exception, including one from the lookup, is turned into a
    ''' False result.
    ''' </summary>
    Private Function SetDataAllocationToDefault(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim wasOK As Boolean = True

        Try
            Dim dataAllocation As clsDPDataAllocation = Database_DataAllocationForDefaults(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, tbAllocationSlider.Value, ProjectDataIsSequential, connection)
            wasOK = SetDataAllocationID(dataAllocation.ID)
        Catch ex As Exception
            wasOK = False
        End Try

        SetDataAllocationToDefault = wasOK
    End Function
    ''' <summary>
    ''' Stores the ID in the project and refreshes the allocation labels and charts. An m_Project of
    ''' Nothing raises an exception that the Catch turns into False.
    ''' </summary>
    Private Function SetDataAllocationID(ByVal id As Integer) As Boolean
        Dim wasOK As Boolean = True
        Try
            If m_Project.SetDataAllocationID(id) = False Then
                wasOK = False
            End If
            If UpdateDataAllocationDisplay() = False Then
                wasOK = False
            End If
        Catch ex As Exception
            wasOK = False
        End Try

        SetDataAllocationID = wasOK
    End Function

    ''' <summary>
    ''' Syncs the allocation controls with the two radio buttons and reapplies the default
    ''' allocation when the default option is chosen.
    ''' </summary>
    Private Function UpdateDataAllocationControls(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim wasOK As Boolean = True

        ' A custom choice with no custom allocations available falls back to the default option.
        ' Setting rdoDefaultAllocation.Checked raises its own handler, which also applies the
        ' default.
        If PanelIsVisible() = True Then
            If rdoCustomAllocation.Checked = True Then
                If cboCustomAllocation.Items.Count = 0 Then
                    rdoDefaultAllocation.Checked = True
                    rdoCustomAllocation.Checked = False
                End If
            End If
        End If

        ' The slider and its labels are usable only with the default option, and the combo only
        ' with the custom option.
        tbAllocationSlider.Enabled = rdoDefaultAllocation.Checked
        lblAllocationSliderMin.Enabled = rdoDefaultAllocation.Checked
        lblAllocationSliderMax.Enabled = rdoDefaultAllocation.Checked

        cboCustomAllocation.Enabled = rdoCustomAllocation.Checked

        If rdoDefaultAllocation.Checked = True Then
            wasOK = SetDataAllocationToDefault(connection)
        End If

        UpdateDataAllocationControls = wasOK
    End Function

    ''' <summary>
    ''' Shows the project's allocation: type, info and sequence text, total rows, and the label,
    ''' percentage and row count for segments 1 to 3 (training, validation, testing), plus the
    ''' charts. Without an allocation the labels go back to their blank or caption text. m_Project
    ''' must be set.
    ''' </summary>
    Private Function UpdateDataAllocationDisplay() As Boolean
        Dim wasOK As Boolean = True
        Dim allocation As clsDPDataAllocation

        allocation = m_Project.DataAllocation

        If allocation IsNot Nothing Then
            lblAllocationType.Text = allocation.DataAllocationTypeText
            lblAllocationInfo.Text = allocation.DataAllocationInfo
            lblDataSequence.Text = allocation.DataSequenceInfo

            ' The allocation gets the current remaining row count before the per-segment row
            ' counts are read, so those counts match the rows left after cleaning.
            allocation.SetTotalRows(RemainingRows)
            If RemainingRows() > 0 Then
                lblTotalRows.Text = RemainingRows() & " rows"
            Else
                lblTotalRows.Text = ""
            End If
            lblTraining.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 1)
            lblTrainingPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 1)
            lblTrainingRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 1)

            lblCrossVal.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 2)
            lblCrossValPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 2)
            lblCrossValRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 2)

            lblTesting.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Label, 3)
            lblTestingPercent.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.Percentage, 3)
            lblTestingRows.Text = allocation.DisplayValue(clsDPDataAllocation.DisplayValueEnum.RowCount, 3)

            allocation.DisplayAllocationChart(chtSegmentationPieChart, chtLeaveNOutBarChart)

        Else
            lblAllocationType.Text = ""
            lblAllocationInfo.Text = ""
            lblTraining.Text = "Training:"
            lblCrossVal.Text = "Validation:"
            lblTesting.Text = "Testing:"

            lblTrainingPercent.Text = ""
            lblTrainingRows.Text = ""
            lblCrossValPercent.Text = ""
            lblCrossValRows.Text = ""
            lblTotalRows.Text = ""
            lblTestingPercent.Text = ""
            lblTestingRows.Text = ""

            chtSegmentationPieChart.Series(0).Points.Clear()
        End If

        UpdateDataAllocationDisplay = wasOK
    End Function

    ''' <summary>
    ''' Passes the project's allocation ID through CurrentDataAllocationID before switching to the
    ''' allocation-management panel.
    ''' </summary>
    Private Sub btnAllocationSettings_Click(sender As Object, e As EventArgs) Handles btnAllocationSettings.Click
        If m_Project IsNot Nothing Then
            CurrentDataAllocationID = m_Project.DataAllocationID
        End If
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageDataAllocations, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Only the radio button that becomes checked acts; the one being unchecked raises the event
    ''' too and is ignored.
    ''' </summary>
    Private Sub rdoDefaultAllocation_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDefaultAllocation.CheckedChanged
        If rdoDefaultAllocation.Checked = True Then
            SetDataAllocationToDefault()
            UpdateDataAllocationControls()
        End If
    End Sub

    ''' <summary>
    ''' Each slider move picks a new default allocation immediately.
    ''' </summary>
    Private Sub tbAllocationSlider_Scroll(sender As Object, e As EventArgs) Handles tbAllocationSlider.Scroll
        SetDataAllocationToDefault()
    End Sub

    ''' <summary>
    ''' With no custom allocations to choose from, selecting the custom option opens the
    ''' allocation-management panel instead of applying one.
    ''' </summary>
    Private Sub rdoCustomAllocation_CheckedChanged(sender As Object, e As EventArgs) Handles rdoCustomAllocation.CheckedChanged
        If rdoCustomAllocation.Checked = True Then
            If cboCustomAllocation.Items.Count = 0 Then
                If m_Project IsNot Nothing Then
                    CurrentDataAllocationID = m_Project.DataAllocationID
                End If
                ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageDataAllocations, 0, 0, 0)
            Else
                SetDataAllocationID(cboCustomAllocation.SelectedValue)
            End If
            UpdateDataAllocationControls()
        End If
    End Sub

    ''' <summary>
    ''' Skips the event when nothing is selected or the value is 0. A valid choice is applied and
    ''' saved as the computer setting that LoadDataAllocations reads back.
    ''' </summary>
    Private Sub cboCustomAllocation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCustomAllocation.SelectedIndexChanged
        If cboCustomAllocation.SelectedIndex <> -1 Then
            If cboCustomAllocation.SelectedValue <> 0 Then
                SetDataAllocationID(cboCustomAllocation.SelectedValue)
                SetComputerSetting("Last Custom Project Data Alloc ID", cboCustomAllocation.SelectedValue)
            End If
        End If
    End Sub

End Class
