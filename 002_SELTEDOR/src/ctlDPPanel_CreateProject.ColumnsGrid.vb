' Drives the project-columns grid of the create-project panel: it binds the grid to the raw
' project data, styles each cell from the row's own settings, and writes user edits back to the
' database row by row. Edits arrive through CellValueChanged for checkboxes and combo boxes and
' through CellEndEdit for other cells. Both go through SaveRowChanges, which reloads the raw data
' and then starts only the follow-up work that the changed settings need. Selecting a row draws
' the distribution chart and refreshes the highest/lowest value grids. The flags
' m_HandlingGridEdit and m_SavingGridChanges block re-entrant refreshes and saves,
' m_PendingColumnControlUpdate defers refreshes to later, and m_Semaphore_RawProjectData guards
' the shared raw table and column list.
Imports System.Reflection

Partial Friend Class ctlDPPanel_CreateProject
    Inherits ctlDPPanel

    ''' <summary>
    ''' Grid controls are only touched on the main thread. Called from any other thread, it just
    ''' sets m_PendingColumnControlUpdate and returns True, leaving the refresh to whichever code
    ''' later checks that flag. On the main thread the groups are enabled only when a project, a
    ''' non-empty raw column list and a raw data table all exist.
    ''' </summary>
    Private Function UpdateProjectColumnsControls() As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        If IsMainThread(0) Then
            If m_Project IsNot Nothing AndAlso
            m_RawProjectColumns IsNot Nothing AndAlso m_RawProjectColumns.Count > 0 AndAlso
            m_RawProjectDataTable IsNot Nothing Then
                grpProjectColumns.Enabled = True
                grpDistribution.Enabled = True
                Success = UpdateProjectColumnsGrid()
            Else
                grpProjectColumns.Enabled = False
                grpDistribution.Enabled = False
            End If
            ' Clearing the flag here marks the deferred request as served, so a later check of
            ' m_PendingColumnControlUpdate does not refresh the grid a second time.
            m_PendingColumnControlUpdate = False
        Else
            m_PendingColumnControlUpdate = True
        End If

        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), "", "")
        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Does nothing while m_HandlingGridEdit is set, so a save started from CellEndEdit cannot
    ''' rebind the grid under the row being edited. Binding and formatting failures are both folded
    ''' into the single Boolean result, and an exception also gives False.
    ''' </summary>
    Private Function UpdateProjectColumnsGrid() As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        Try

            If m_HandlingGridEdit = False Then
                If m_Project IsNot Nothing AndAlso
                m_RawProjectColumns IsNot Nothing AndAlso m_RawProjectColumns.Count > 0 AndAlso
                m_RawProjectDataTable IsNot Nothing Then
                    grpProjectColumns.Enabled = True
                    grpDistribution.Enabled = True

                    ' These combo column descriptions make Usage, ValueType, missing-value
                    ' processing, outlier processing and outlier deviations show as drop-downs
                    ' rather than as raw stored values.
                    Dim NewColumnList As New List(Of clsNDComboColumn)
                    NewColumnList.Add(clsDPProjectColumn.ComboColumnForUsageType(False))
                    NewColumnList.Add(clsDPProjectColumn.ComboColumnForValueType("ValueType"))
                    NewColumnList.Add(clsDPProjectColumn.ComboColumnForMissingValueProcessingType(False))
                    NewColumnList.Add(clsDPProjectColumn.ComboColumnForOutlierProcessingType(False))

                    NewColumnList.Add(clsDPProjectColumn.ComboColumnForOutlierProcessingDeviations(False))

                    ' Binds the grid through m_DataWrapper_ProjectColumns to the display query for
                    ' the current raw table's ID. A failure here is recorded, but the selection
                    ' and formatting steps below still run.
                    If UpdateContext_DataGridView(dgvProjectColumns, m_DataWrapper_ProjectColumns, clsDPProjectColumn.QueryStringForDisplay(m_RawProjectDataTable.ID), NewColumnList, True) = False Then
                        Success = False
                    End If

                    ' Picks the cell in the second column of the first row, but only when nothing
                    ' is selected and the grid holds more than one row.
                    If dgvProjectColumns.SelectedCells.Count = 0 AndAlso dgvProjectColumns.Rows.Count > 1 Then
                        dgvProjectColumns.Rows(0).Cells(1).Selected = True
                    End If

                    ' Formatting must follow binding, because it sets ReadOnly, combo style and
                    ' colours on the cells that the binding has just created.
                    If UpdateProjectColumnsGridFormatting() = False Then
                        Success = False
                    End If
                Else
                    grpProjectColumns.Enabled = False
                    grpDistribution.Enabled = False
                End If
            End If

        Catch ex As Exception
            Success = False
        End Try

        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), "", "")
        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Works cell by cell, because whether a cell is editable depends on that row's values. Grid
    ''' column names are translated to source column names through m_DataWrapper_ProjectColumns, so
    ''' the Select Case below matches database names, not display names. Skipped while
    ''' m_HandlingGridEdit is set, just as UpdateProjectColumnsGrid is.
    ''' </summary>
    Private Function UpdateProjectColumnsGridFormatting() As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True
        Dim MessageText As String = ""

        If m_HandlingGridEdit = False Then
            Try

                If dgvProjectColumns.Columns.Count > 0 Then
                    ' The ID column stays in the grid although hidden, because SaveRowChanges and
                    ' SelectionChanged read row.Cells("ID").
                    dgvProjectColumns.Columns("ID").Visible = False

                    Dim Row As DataGridViewRow
                    Dim ValueType As clsDPProjectColumn.ValueTypeEnum
                    Dim UsageType As clsDPProjectColumn.UsageTypeEnum
                    Dim IsNumeric As Boolean
                    Dim OutlierDeviationsSetToDefault As Boolean
                    Dim OutlierDeviationsBelowMinimum As Boolean
                    Dim UniqueValuesOverOne As Boolean
                    Dim IsBinaryColumn As Boolean
                    For Each Row In dgvProjectColumns.Rows
                        ValueType = Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("ValueType")).Value
                        UsageType = Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("Usage")).Value
                        ' Only DoubleValues and IntegerValues count as numeric. Any other value
                        ' type disables the outlier, null-count and statistics columns of that
                        ' row.
                        IsNumeric = (ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues OrElse ValueType = clsDPProjectColumn.ValueTypeEnum.IntegerValues)
                        OutlierDeviationsSetToDefault = Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("OutlierSetDeviationsToDefault")).Value
                        ' A deviation count of exactly 0 is what makes the explicit
                        ' minimum/maximum thresholds editable. For example, a numeric, non-unary
                        ' row with deviations 0 and the default box unchecked gets editable
                        ' thresholds; the same row with deviations 2 keeps them read-only.
                        OutlierDeviationsBelowMinimum = (Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("OutlierProcessingDeviations")).Value = 0)
                        ' A column with one distinct value or fewer keeps Usage and UnaryEncoded
                        ' read-only. For example, a unique count of 1 blocks both, whatever the
                        ' value type.
                        UniqueValuesOverOne = (Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("Statistics_UniqueValueCount")).Value > 1)
                        IsBinaryColumn = Row.Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("UnaryEncoded")).Value
                        Dim Column As DataGridViewColumn
                        Dim ColumnSourceName As String
                        Dim ColumnEnabled As Boolean
                        Dim ColumnHighlighted As Boolean
                        Dim ColumnEditable As Boolean
                        For Each Column In dgvProjectColumns.Columns
                            ' Starting values for each cell: enabled, not highlighted, read-only.
                            ' Any source column not named in the Select Case keeps these three
                            ' values.
                            ColumnEnabled = True
                            ColumnHighlighted = False
                            ColumnEditable = False
                            ColumnSourceName = m_DataWrapper_ProjectColumns.SourceColumnNameForColumnName(Column.Name)
                            Select Case ColumnSourceName
                                Case "Name"
                                    ColumnEnabled = True
                                Case "Usage"
                                    ColumnEditable = UniqueValuesOverOne
                                Case "ValueType"
                                    ColumnEnabled = True
                                Case "UnaryEncoded"
                                    ColumnEditable = IsNumeric AndAlso UniqueValuesOverOne
                                Case "Statistics_UniqueValueCount"
                                    ColumnEnabled = True
                                Case "Statistics_OutliersLow" 'ColumnEnabled: disabled if not numeric or if binary column
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                    ' A non-zero count flags the cell. For example, 3 low outliers
                                    ' in an enabled cell turns it pink.
                                    If Row.Cells(Column.Name).Value > 0 Then
                                        ColumnHighlighted = True
                                    End If
                                Case "Statistics_OutliersHigh" 'ColumnEnabled: disabled if not numeric or if binary column
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                    If Row.Cells(Column.Name).Value > 0 Then
                                        ColumnHighlighted = True
                                    End If
                                Case "Statistics_NullCount" 'ColumnEnabled: disabled if not numeric
                                    ColumnEnabled = IsNumeric
                                    If Row.Cells(Column.Name).Value > 0 Then
                                        ColumnHighlighted = True
                                    End If
                                Case "MissingValueProcessingType" 'ColumnEnabled: disabled if not numeric
                                    ColumnEditable = True
                                    ColumnEnabled = IsNumeric
                                Case "OutlierProcessingType" 'ColumnEnabled: disabled if not numeric or if binary column
                                    ColumnEditable = (IsNumeric AndAlso Not IsBinaryColumn)
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                Case "OutlierSetDeviationsToDefault" 'ColumnEnabled: disabled if not numeric or if binary column
                                    ColumnEditable = (IsNumeric AndAlso Not IsBinaryColumn)
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                Case "OutlierProcessingDeviations"
                                    ColumnEditable = (IsNumeric AndAlso Not OutlierDeviationsSetToDefault AndAlso Not IsBinaryColumn)
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                Case "OutlierMinimumThreshold"
                                    ColumnEditable = (IsNumeric AndAlso Not OutlierDeviationsSetToDefault AndAlso OutlierDeviationsBelowMinimum AndAlso Not IsBinaryColumn)
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                Case "OutlierMaximumThreshold"
                                    ColumnEditable = (IsNumeric AndAlso Not OutlierDeviationsSetToDefault AndAlso OutlierDeviationsBelowMinimum AndAlso Not IsBinaryColumn)
                                    ColumnEnabled = (IsNumeric AndAlso Not IsBinaryColumn)
                                Case "Statistics_Minimum"
                                    ColumnEnabled = IsNumeric
                                Case "Statistics_Maximum"
                                    ColumnEnabled = IsNumeric
                                Case "Statistics_Average"
                                    ColumnEnabled = IsNumeric
                                Case "Statistics_StandardDeviation"
                                    ColumnEnabled = IsNumeric
                            End Select
                            ' ReadOnly is set on the cell, not the column, because the same column
                            ' can be editable in one row and locked in another. SaveRowChanges
                            ' later uses this flag to decide which cells to write.
                            Row.Cells(Column.Name).ReadOnly = Not ColumnEditable
                            ' Read-only combo cells lose their drop-down button, so they look like
                            ' plain text and cannot be opened.
                            If dgvProjectColumns.Columns(Column.Index).GetType Is GetType(DataGridViewComboBoxColumn) Then
                                If Row.Cells(Column.Name).ReadOnly Then
                                    CType(Row.Cells(Column.Name), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                Else
                                    CType(Row.Cells(Column.Name), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                                End If
                            End If
                            Dim BackColor As Color
                            BackColor = System.Drawing.Color.White
                            ' Colour priority is: enabled and highlighted gives pink; otherwise
                            ' editable gives light blue; otherwise the row's usage decides, with
                            ' Desired or InputAndOffsetDesired giving green, Ignored giving gray
                            ' and everything else staying white. A disabled cell is never pink.
                            ' For example, a text column with 2 low outliers falls through to the
                            ' usage colour.
                            If ColumnEnabled AndAlso ColumnHighlighted <> False Then
                                BackColor = System.Drawing.Color.LightPink
                            Else
                                If ColumnEditable = True Then
                                    BackColor = System.Drawing.Color.LightBlue
                                Else
                                    Select Case UsageType
                                        Case clsDPProjectColumn.UsageTypeEnum.Desired, clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired
                                            BackColor = System.Drawing.Color.LightGreen
                                        Case clsDPProjectColumn.UsageTypeEnum.Ignored
                                            BackColor = System.Drawing.Color.LightGray
                                    End Select
                                End If
                            End If
                            Row.Cells(Column.Name).Style.BackColor = BackColor
                            ' Setting the text colour equal to the background hides the value of a
                            ' disabled cell without removing the cell.
                            If ColumnEnabled = False Then
                                Row.Cells(Column.Name).Style.ForeColor = Row.Cells(Column.Name).Style.BackColor
                            End If
                        Next
                    Next
                End If

            Catch ex As Exception
                Success = False
                MessageText = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
            End Try
        End If

        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), "", "")
        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Handling DataError keeps DataGridView from showing its default error dialog. Grid binding
    ''' errors are reported as warnings instead, and the edit is not aborted here.
    ''' </summary>
    Private Sub dgvProjectColumns_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvProjectColumns.DataError
        Dim MessageText As String = "CreateProject DataError: " & _
        clsDPMessage.GenerateExceptionMessageText(e.Exception, MethodBase.GetCurrentMethod(), "", "")
        General_GenerateMessage(MessageText, clsDPMessage.MessageSeverity.Severity_Warning, Nothing)
    End Sub

    ''' <summary>
    ''' m_HandlingGridEdit stays set for the whole save, so any grid refresh or formatting started
    ''' by the save returns at once. Finally clears the flag even if the save throws. An end-edit
    ''' arriving while the flag is already set is ignored and reported as success.
    ''' </summary>
    Private Sub dgvProjectColumns_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProjectColumns.CellEndEdit
        Dim Success As Boolean = True

        If m_HandlingGridEdit = False Then
            m_HandlingGridEdit = True
            Try
                Success = SaveRowChanges(dgvProjectColumns.Rows(e.RowIndex))
            Catch ex As Exception
                Success = False
            Finally
                m_HandlingGridEdit = False
            End Try
        End If

        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), "", "")
    End Sub

    ''' <summary>
    ''' Only checkbox and combo columns save here, which makes their changes take effect at once;
    ''' other cells are saved by CellEndEdit.
    ''' </summary>
    Private Sub dgvProjectColumns_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvProjectColumns.CellValueChanged
        If dgvProjectColumns.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxColumn) OrElse
        dgvProjectColumns.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewComboBoxColumn) Then
            ' Checking "set deviations to default" also writes m_OutlierDeviations into the
            ' deviations cell before the save, so both values reach the database together.
            If (dgvProjectColumns.Columns(e.ColumnIndex).Name = m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("OutlierSetDeviationsToDefault")) AndAlso
            dgvProjectColumns(e.ColumnIndex, e.RowIndex).Value Then
                dgvProjectColumns.Rows(e.RowIndex).Cells(m_DataWrapper_ProjectColumns.ColumnNameForSourceColumnName("OutlierProcessingDeviations")).Value = m_OutlierDeviations
            End If
            Call SaveRowChanges(dgvProjectColumns.Rows(e.RowIndex))
            ' Asks for a later refresh rather than reformatting now, because the saved row can
            ' change which cells of that row should be editable.
            m_PendingColumnControlUpdate = True
        End If
    End Sub

    Private Sub dgvProjectColumns_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvProjectColumns.CurrentCellDirtyStateChanged
        'This Event Function handles immediate update of Comboboxes
        'Otherwise, the user needs to change selection or click on a different cell
        If dgvProjectColumns.IsCurrentCellDirty Then
            ' CommitEdit pushes the pending value into the cell, which raises CellValueChanged and
            ' so triggers the save in the handler above.
            dgvProjectColumns.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Ignored while m_RefreshingDataGrid is set, so rebinding the grid does not redraw the
    ''' distribution for every row it passes through. A row whose ID reads as 0 is skipped.
    ''' </summary>
    Private Sub dgvProjectColumns_SelectionChanged(sender As Object, e As EventArgs) Handles dgvProjectColumns.SelectionChanged
        If m_RefreshingDataGrid = False Then
            If dgvProjectColumns.CurrentRow IsNot Nothing AndAlso dgvProjectColumns.CurrentRow.Cells("ID") IsNot Nothing Then
                Dim ColumnID As Integer
                ColumnID = dgvProjectColumns.CurrentRow.Cells("ID").Value
                If ColumnID <> 0 Then
                    HandleNewProjectColumnSelection(ColumnID, False, Nothing)
                End If
            End If
        End If
    End Sub

    Private Sub tctCreateProject_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tctCreateProject.SelectedIndexChanged
        ' Switching tabs only flags a refresh; the actual grid update is left to whichever code
        ' checks m_PendingColumnControlUpdate.
        m_PendingColumnControlUpdate = True
    End Sub

    ''' <summary>
    ''' Opens the project column's database row with a single-row update lock, copies every editable
    ''' cell into it, then updates and closes it. m_SavingGridChanges blocks a nested save, such as
    ''' one started by a value change raised during this save; the nested call returns True without
    ''' writing. When ID is 0 or less, no database write happens, but the reload below still runs
    ''' because Success stays True.
    ''' </summary>
    Private Function SaveRowChanges(row As DataGridViewRow) As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        If m_SavingGridChanges = False Then
            m_SavingGridChanges = True
            Try
                Dim ID As Integer = row.Cells("ID").Value
                Dim UpdateDistributions As Boolean = False
                Dim ReEvaluateOutliers As Boolean = False
                Dim ReEvaluateMissingValues As Boolean = False
                Dim ReEvaluateDeviationThreshold As Boolean = False
                Dim UpdateUnaryEncoding As Boolean = False

                Try
                    Dim ColumnSourceName As String
                    Dim DataWrapper As clsDPDataSetWrapper
                    If ID > 0 Then
                        ColumnSourceName = clsDPProjectColumn.QueryStringForID(ID)
                        If ColumnSourceName <> "" Then
                            DataWrapper = g_DBAccess.GetDataSetWrapper(ColumnSourceName, Nothing, _
                                                                    clsDPDataSetWrapper.LockTypeEnum.SingleRowUpdate, 30, True, False)
                            If DataWrapper IsNot Nothing Then
                                Try
                                    If DataWrapper.EOF = False Then
                                        Dim Column As DataGridViewColumn
                                        For Each Column In dgvProjectColumns.Columns
                                            ColumnSourceName = m_DataWrapper_ProjectColumns.SourceColumnNameForColumnName(Column.Name)
                                            ' Only cells that formatting left editable are
                                            ' written, so read-only statistics shown in the grid
                                            ' are never sent back to the database.
                                            If row.Cells(Column.Name).ReadOnly = False Then
                                                ' Each old value is compared before it is
                                                ' overwritten, only to decide which follow-up work
                                                ' is needed; the assignment below runs whether or
                                                ' not the value changed. For example, switching
                                                ' Usage from Ignored to Desired sets
                                                ' UpdateDistributions.
                                                If DataWrapper(ColumnSourceName, False) <> row.Cells(Column.Name).Value Then
                                                    Select Case ColumnSourceName
                                                        Case "Usage"
                                                            UpdateDistributions = True
                                                        Case "OutlierProcessingDeviations", "OutlierSetDeviationsToDefault"
                                                            ReEvaluateOutliers = True
                                                        Case "OutlierMaximumThreshold", "OutlierMinimumThreshold"
                                                            ReEvaluateDeviationThreshold = True
                                                        Case "UnaryEncoded"
                                                            UpdateUnaryEncoding = True
                                                        Case "OutlierProcessingType", "MissingValueProcessingType"
                                                            ReEvaluateMissingValues = True
                                                    End Select
                                                End If
                                                DataWrapper(ColumnSourceName, False) = row.Cells(Column.Name).Value
                                            End If
                                        Next
                                        ' Writes the edited row in one update after all cells have
                                        ' been copied into it, rather than one update per cell.
                                        DataWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.Normal, False, "")
                                    Else
                                        ' No row was found for this ID, so nothing was written and
                                        ' the follow-up steps below are skipped.
                                        Success = False
                                    End If
                                Catch ex As Exception
                                    Success = False
                                Finally
                                    ' Runs on success and failure alike, so the row lock taken by
                                    ' GetDataSetWrapper is released even when the copy or update
                                    ' throws.
                                    DataWrapper.Close()
                                    DataWrapper = Nothing
                                End Try
                            Else
                                Success = False
                            End If
                        Else
                            Success = False
                        End If
                    End If

                    'Statistics
                    'The following routine will save any changes necessary for Minimum, Maximum, Average, Standard Deviation,
                    If Success Then
                        ' The raw data is reloaded before any follow-up step, so distributions,
                        ' statistics and unary encoding all work from the just-saved settings. If
                        ' the reload fails, none of them run.
                        If ReloadRawProjectData() = False Then
                            Success = False
                        Else
                            If UpdateDistributions Then
                                ' A Usage change runs HandleDesiredChanged first; statistics are
                                ' then requested below because UpdateDistributions is also part of
                                ' that test.
                                If HandleDesiredChanged(True) = False Then
                                    Success = False
                                End If
                            End If

                            ' Statistics are recomputed only when one of the five change kinds was
                            ' detected. A save that changed none of these settings requests
                            ' nothing.
                            If (ReEvaluateMissingValues OrElse
                            ReEvaluateOutliers OrElse
                            ReEvaluateDeviationThreshold OrElse
                            UpdateDistributions OrElse
                            UpdateUnaryEncoding) = False Then
                                'Do nothing - no reason to update statistics based on the change
                            Else
                                If RequestUpdateStatistics(False, Nothing) = False Then
                                    Success = False
                                End If
                            End If

                            ' After a unary encoding change the same column stays selected, so
                            ' forceDisplayUpdate True is needed to redraw its distribution. The
                            ' pending flag makes the grid reformat later, since which cells are
                            ' editable depends on UnaryEncoded.
                            If UpdateUnaryEncoding Then
                                Dim DPProjectColumn As clsDPProjectColumn = Database_ProjectColumnForProjectColumnID(ID, Nothing)
                                If DPProjectColumn IsNot Nothing Then
                                    DPProjectColumn.HandleUnaryEncodingChanged(Nothing)
                                    HandleNewProjectColumnSelection(ID, True, Nothing)
                                End If
                                m_PendingColumnControlUpdate = True
                            End If
                        End If

                    End If

                Catch ex As Exception
                    Success = False
                End Try

            Finally
                m_SavingGridChanges = False
            End Try
        End If

        General_GenerateFailMessage(Success, MethodBase.GetCurrentMethod(), "", "")
        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Returns at once with True when the same column is chosen again without forceDisplayUpdate.
    ''' Otherwise it records the new ID, clears the chart and resets the previous column's highlight
    ''' in both value grids to white. It then plots the distribution unless the column holds dates.
    ''' An ID that does not resolve to a project column clears the value grids and returns False,
    ''' although m_SelectedProjectColumnID has already been updated.
    ''' </summary>
    Private Function HandleNewProjectColumnSelection(ByVal columnID As Integer, _
    Optional ByVal forceDisplayUpdate As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        If columnID <> m_SelectedProjectColumnID OrElse forceDisplayUpdate Then
            m_SelectedProjectColumnID = columnID
            chtDistribution.Series(0).Points.Clear()

            Dim ProjectColumn As clsDPProjectColumn = Database_ProjectColumnForProjectColumnID(m_SelectedProjectColumnID, Nothing)
            Dim QueryString As String
            Dim DataWrapper As clsDPDataSetWrapper
            If ProjectColumn IsNot Nothing Then
                m_GridWrapper_HighestValues.HighlightColumn(m_SelectedColumnName, System.Drawing.Color.White)
                m_GridWrapper_LowestValues.HighlightColumn(m_SelectedColumnName, System.Drawing.Color.White)
                m_SelectedColumnName = ProjectColumn.Name
                If ProjectColumn.IsDateData Then
                    grpDistribution.Enabled = False
                    grpDistribution.Text = "Distribution of Date Values Not Available"
                Else
                    grpDistribution.Enabled = True
                    grpDistribution.Text = "Distribution of Values for " & ProjectColumn.Name
                    ' QueryStringForDisplay is called with DataAllocationSetEnum.All, so the chart
                    ' is built from the distribution rows of every allocation set.
                    QueryString = clsDPProjectColumnDistribution.QueryStringForDisplay(m_SelectedProjectColumnID, clsDPDataAllocation.DataAllocationSetEnum.All)
                    If QueryString <> "" Then
                        ' The read lock type is not forward-only because the loop below rewinds
                        ' with MoveFirst for a second pass over the same rows.
                        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString, connection, _
                                                                clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly, 30, True, False)
                        If DataWrapper IsNot Nothing Then
                            Try
                                Dim ProjectColumnDistribution As clsDPProjectColumnDistribution
                                ' The first pass finds the first and last DisplayOrder that hold
                                ' any rows, and the second pass plots only tiers inside that
                                ' range. This trims empty tiers at both ends while keeping empty
                                ' tiers in the middle. For example, counts 0,4,0,7,0,0 for orders
                                ' 1 to 6 give min 2 and max 4, so orders 2, 3 and 4 are plotted.
                                Dim MaximumNonEmptyTierIndex As Integer = 0
                                Dim MinimumNonEmptyTierIndex As Integer = 0
                                Do While DataWrapper.EOF = False AndAlso Success <> False
                                    ProjectColumnDistribution = New clsDPProjectColumnDistribution(DataWrapper)
                                    If ProjectColumnDistribution.RowCount > 0 Then
                                        If MinimumNonEmptyTierIndex = 0 Then
                                            MinimumNonEmptyTierIndex = ProjectColumnDistribution.DisplayOrder
                                        End If
                                        MaximumNonEmptyTierIndex = ProjectColumnDistribution.DisplayOrder
                                    End If
                                    DataWrapper.MoveNext()
                                Loop
                                DataWrapper.MoveFirst()
                                Do While DataWrapper.EOF = False AndAlso Success <> False
                                    ProjectColumnDistribution = New clsDPProjectColumnDistribution(DataWrapper)
                                    If ProjectColumnDistribution.DisplayOrder >= MinimumNonEmptyTierIndex AndAlso _
                                     ProjectColumnDistribution.DisplayOrder <= MaximumNonEmptyTierIndex Then
                                        chtDistribution.Series(0).Points.AddXY(ProjectColumnDistribution.ClassID, ProjectColumnDistribution.RowCount)
                                    End If
                                    DataWrapper.MoveNext()
                                Loop
                            Catch ex As Exception
                                Success = False
                            Finally
                                DataWrapper.Close()
                                DataWrapper = Nothing
                            End Try
                        Else
                            Success = False
                        End If
                    Else
                        Success = False
                    End If
                End If
                ' The value grid is refreshed even for date columns, whose chart is disabled,
                ' because m_SelectedColumnName has already changed.
                UpdateValueGridIfVisible()
            Else
                Success = False
                grpDistribution.Enabled = False
                grpDistribution.Text = "Distribution of Values for Selected Column"
                m_GridWrapper_LowestValues.SetQuery("", Nothing, False, False)
                m_GridWrapper_HighestValues.SetQuery("", Nothing, False, False)
            End If
        End If

        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    Private Sub tctColumnDisplay_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tctColumnDisplay.SelectedIndexChanged
        UpdateValueGridIfVisible()
    End Sub

    ''' <summary>
    ''' Only the grid on the visible tab is re-queried; the other one is updated by
    ''' tctColumnDisplay_SelectedIndexChanged when its tab is shown. Both tabs use the same column
    ''' value query. The highest-values grid appends " DESC", which assumes the query ends in a sort
    ''' term that DESC can reverse. Always returns True.
    ''' </summary>
    Private Function UpdateValueGridIfVisible() As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        Dim QueryString As String
        If tctColumnDisplay.SelectedTab Is tabHighValues Then
            If m_ExternalDataSource IsNot Nothing Then
                QueryString = clsDPExternalDataSource.QueryStringForColumnValueDisplay(m_ExternalDataSource, m_SelectedColumnName)
                If QueryString <> "" Then
                    m_GridWrapper_HighestValues.SetQuery(QueryString & " DESC", Nothing, False, False)
                    ' Gold marks the selected column. HandleNewProjectColumnSelection resets it to
                    ' white before the selection moves to another column.
                    m_GridWrapper_HighestValues.HighlightColumn(m_SelectedColumnName, System.Drawing.Color.Gold)
                End If
            End If
        ElseIf tctColumnDisplay.SelectedTab Is tabLowValues Then
            If m_ExternalDataSource IsNot Nothing Then
                QueryString = clsDPExternalDataSource.QueryStringForColumnValueDisplay(m_ExternalDataSource, m_SelectedColumnName)
                If QueryString <> "" Then
                    m_GridWrapper_LowestValues.SetQuery(QueryString, Nothing, False, False)
                    m_GridWrapper_LowestValues.HighlightColumn(m_SelectedColumnName, System.Drawing.Color.Gold)
                End If
            End If
        End If

        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' The table and column list are cleared together under the semaphore, so no reader sees one
    ''' without the other. After this, UpdateProjectColumnsControls disables both groups. If the
    ''' semaphore cannot be taken, nothing is cleared and the result is False.
    ''' </summary>
    Private Function ReleaseRawProjectData() As Boolean
        Dim MyFunctionReturnValue As Boolean
        Dim Success As Boolean = True

        If m_Semaphore_RawProjectData.WaitOne("Release", False) = True Then
            Try
                m_RawProjectDataTable = Nothing
                m_RawProjectColumns = Nothing
                m_RawProjectDataLastUpdate = Now
            Catch ex As Exception
                Success = False
            Finally
                m_Semaphore_RawProjectData.Release()
            End Try
        Else
            Success = False
        End If

        MyFunctionReturnValue = Success
        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Returns -1 when the semaphore cannot be taken or the list is Nothing, which keeps those
    ''' cases apart from an empty list returning 0. Exceptions are swallowed and leave whatever
    ''' value was set before.
    ''' </summary>
    Private Function RawProjectColumnCount() As Integer
        Dim MyFunctionReturnValue As Integer = -1

        If m_Semaphore_RawProjectData.WaitOne("Release", False) = True Then
            Try
                If m_RawProjectColumns IsNot Nothing Then
                    MyFunctionReturnValue = m_RawProjectColumns.Count
                End If
            Catch ex As Exception

            Finally
                m_Semaphore_RawProjectData.Release()
            End Try
        End If

        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Searches the raw columns one by one by ID and returns Nothing when none matches.
    ''' </summary>
    Private Function RawProjectColumnForProjectColumnID(ByVal projectColumnID As Integer) As clsDPProjectColumn
        Dim MyFunctionReturnValue As clsDPProjectColumn = Nothing
        Dim State As LoopState

        State = New LoopState
        Do While RawProjectColumnsLoop_RepeatUntilCompleted(State)
            Do While RawProjectColumnsLoop(State)
                If State.m_Column IsNot Nothing AndAlso State.m_Column.ID = projectColumnID Then
                    MyFunctionReturnValue = State.m_Column
                    ' Setting ExitAndAbort makes RawProjectColumnsLoop_RepeatUntilCompleted return
                    ' False, so the outer loop ends once the inner loop returns.
                    State.m_LoopState = LoopStateEnum.ExitAndAbort
                End If
            Loop
        Loop

        Return MyFunctionReturnValue
    End Function

    ''' <summary>
    ''' Returns True only for Start or ExitAndRestart, so a Nothing state, or one set to
    ''' ExitAndAbort, ends the outer loop.
    ''' </summary>
    Private Function RawProjectColumnsLoop_RepeatUntilCompleted(ByVal state As LoopState) As Boolean
        Dim MyFunctionReturnValue As Boolean
        MyFunctionReturnValue = (state IsNot Nothing AndAlso (state.m_LoopState = LoopStateEnum.Start OrElse state.m_LoopState = LoopStateEnum.ExitAndRestart))
        Return MyFunctionReturnValue
    End Function

End Class
