' Shows the parameters of one processing list item in an editable grid and writes each edit
' straight back into that live item. The constructor snapshots the item. OK then stores the edited
' item, and Cancel either restores the snapshot or deletes an item that was never stored.
' UpdateParameterGrid builds the columns once and rebuilds every row from the item. Cell events
' route edits through SaveRowChanges, which cannot rebuild the grid itself and instead raises a
' pending flag that the timer clears. Shared Boolean flags stop saving and loading from running
' inside each other.
Imports System.Reflection

Friend Class frmDPModifyParameters

    ''' <summary>
    ''' Cell positions used everywhere in the grid. They hold only because UpdateParameterGrid adds
    ''' its columns in exactly this order, so reordering either one breaks every cell lookup.
    ''' </summary>
    Private Enum ParameterGridColumn
        ID = 0
        Name = 1
        Value = 2
        VaryParameter = 3
        AddConditions = 4
        Condition1Type = 5
        Condition1Value = 6
        Condition2Type = 7
        Condition2Value = 8
        Condition3Type = 9
        Condition3Value = 10
    End Enum

    ''' <summary>
    ''' Gets its item by ID from the list, takes a backup for Cancel, and picks between edit and
    ''' view mode. A missing item leaves the form read-only.
    ''' </summary>
    Public Sub New(ByVal procList As clsDPProcessingList, ByVal listItemID As Int32)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_ProcessingList = procList
        ' When no item matches listItemID, m_ListItem stays Nothing, and the OK and Cancel
        ' handlers skip all storage calls.
        m_ListItem = m_ProcessingList.ProcessingListItemForID(listItemID)
        If (Not m_ListItem Is Nothing) Then
            ' The snapshot is taken before any edit, so Cancel can copy it back over the live
            ' item. An item not yet stored (ID 0) gets none, so Cancel deletes it.
            If (m_ListItem.ID <> 0) Then m_OriginalListItem = New clsDPProcessingListItem(m_ListItem, clsDPObject.CopyReasonEnum.MakeBackupCopy)
            ' Edit rights come from the list as a whole, not from the item, and they decide the
            ' title, the buttons and which grid cells can be edited.
            m_EditMode = m_ProcessingList.UserCanEdit()
            If (m_EditMode = True) Then
                lblTitle.Text = "Modify Settings for " & m_ListItem.ProcessingDefinition.FullName
            Else
                lblTitle.Text = "View Settings for " & m_ListItem.ProcessingDefinition.FullName
            End If
        Else
            lblTitle.Text = "View Settings for Selection"
        End If
        ' m_EditMode starts False, so both a view-only list and a missing item end up here: OK is
        ' hidden and Cancel becomes a plain Close.
        If (m_EditMode = False) Then
            btnOK.Visible = False
            btnCancel.Text = "Close"
        End If

    End Sub

#Region "Class Instance Variables"

    ''' <summary>
    ''' The list that owns the edited item; it also supplies the edit-rights check.
    ''' </summary>
    Protected m_ProcessingList As clsDPProcessingList = Nothing
    ''' <summary>
    ''' The live item: every grid edit changes it at once, before OK is pressed.
    ''' </summary>
    Protected m_ListItem As clsDPProcessingListItem = Nothing
    ''' <summary>
    ''' The backup taken in the constructor. Nothing means the item had ID 0, and Cancel treats it
    ''' as new.
    ''' </summary>
    Protected m_OriginalListItem As clsDPProcessingListItem = Nothing

    ''' <summary>
    ''' Raised only while the Load handler builds the grid wrapper.
    ''' </summary>
    Protected m_InitializingDisplay As Boolean = False
    ''' <summary>
    ''' Raised only for the duration of UpdateDisplay.
    ''' </summary>
    Protected m_UpdatingDisplay As Boolean = False

    ''' <summary>
    ''' Created in the Load handler around dgvParameters with the vary-parameter combo column.
    ''' </summary>
    Protected m_GridWrapper_Parameters As clsDPDataGridViewWrapper = Nothing
    ''' <summary>
    ''' Stops CellEndEdit from starting a second save while one is already in progress.
    ''' </summary>
    Protected m_HandlingGridEdit As Boolean = False
    ''' <summary>
    ''' Raised while SaveRowChanges writes to the item. UpdateParameterGrid checks it and returns
    ''' without doing anything, so the grid is never rebuilt under an edit.
    ''' </summary>
    Protected m_SavingGridChanges As Boolean = False
    ''' <summary>
    ''' True only when an item was found and the list allows editing; read by every cell-locking
    ''' decision.
    ''' </summary>
    Protected m_EditMode As Boolean = False
    ''' <summary>
    ''' Raised while rows are being filled. Filling raises CellValueChanged, and this flag keeps
    ''' SaveRowChanges from writing those programmatic values back into the item.
    ''' </summary>
    Protected m_LoadingGrid As Boolean = False
    ''' <summary>
    ''' Set by SaveRowChanges when it changed anything. It stays True until UpdateParameterGrid
    ''' succeeds, so the timer keeps retrying after a failure.
    ''' </summary>
    Protected m_UpdateParameterGridPending As Boolean = False

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Builds the grid wrapper and then fills the grid. A failure in the wrapper still lets the
    ''' grid load, and the outcome goes to General_GenerateFailMessage.
    ''' </summary>
    Private Sub frmDPModifyProcessing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim successful As Boolean = True

        m_InitializingDisplay = True
        Try

            ' The vary-parameter combo column is requested with False here, whereas
            ' UpdateParameterGrid passes Not m_EditMode when it builds its own grid column.
            Dim additionalColumns As New List(Of clsNDComboColumn)
            additionalColumns.Add(clsDPProcessingListItemParameter.ComboColumnForVaryParameterPriority(False))
            m_GridWrapper_Parameters = New clsDPDataGridViewWrapper(dgvParameters, False, additionalColumns)

        Catch ex As Exception
            successful = False
        Finally
            m_InitializingDisplay = False
        End Try

        ' Runs after the Finally block, so it is outside the initializing flag, and its own result
        ' does not affect the success flag.
        UpdateDisplay()

        General_GenerateFailMessage(successful, MethodBase.GetCurrentMethod(), "", "")

    End Sub

#End Region

#Region "OK and Cancel"

    ''' <summary>
    ''' Undoes all edits, because the grid has written each one into the live item as it happened.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        If (Not m_ListItem Is Nothing) Then
            ' No backup means the constructor saw ID 0, so the item is deleted; otherwise the
            ' backup is copied back over the item with the restore reason.
            If (m_OriginalListItem Is Nothing) Then
                'item was added
                m_ListItem.Storage_Delete("", Nothing, Nothing)
            Else
                'item was modified
                m_ListItem.Copy(m_OriginalListItem, clsDPObject.CopyReasonEnum.RestoreBackupCopy, Nothing)
            End If
        End If

        ' DialogResult is set before Close so the caller can tell a cancel apart from OK.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()

    End Sub

    ''' <summary>
    ''' Stores the item in its edited state. An ID of 0 means it has never been stored, so it is
    ''' added; otherwise it is written over the existing copy.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If (Not m_ListItem Is Nothing) Then
            ' With no item the button does nothing and the form stays open, but OK is hidden in
            ' that case anyway.
            If (m_ListItem.ID = 0) Then
                m_ListItem.Storage_Add(Nothing, "")
            Else
                m_ListItem.Storage_Write(Nothing, False, False, "")
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Wraps the grid load in the m_UpdatingDisplay flag and returns False if the load fails or
    ''' throws.
    ''' </summary>
    Private Function UpdateDisplay() As Boolean

        Dim successful As Boolean = True

        m_UpdatingDisplay = True
        Try

            If (UpdateParameterGrid() = False) Then successful = False

        Catch ex As Exception
            successful = False
        Finally
            m_UpdatingDisplay = False
        End Try

        Return successful

    End Function

    ''' <summary>
    ''' Finishes the refresh that SaveRowChanges requested. It runs from the timer, outside any grid
    ''' edit event, so m_SavingGridChanges is already clear and UpdateParameterGrid will not bail
    ''' out.
    ''' </summary>
    Private Sub tmrUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick

        If (m_UpdateParameterGridPending = True) Then UpdateParameterGrid()

    End Sub

#Region "Parameter Grid"

    ''' <summary>
    ''' Finds the parameter through the hidden ID cell rather than the row index, because
    ''' filtered-out parameters leave gaps between grid rows and list positions.
    ''' </summary>
    Private Function ParameterForRow(ByVal row As DataGridViewRow) As clsDPProcessingListItemParameter

        Return m_ListItem.ParameterForID(row.Cells(ParameterGridColumn.ID).Value)

    End Function

    ''' <summary>
    ''' Reads every editable cell of one row, checks the value, and writes to the parameter only the
    ''' fields that differ. Nothing happens while a save or a grid load is running. An unreadable
    ''' cell throws, which is caught and turned into False.
    ''' </summary>
    Private Function SaveRowChanges(ByVal row As DataGridViewRow) As Boolean

        Dim successful As Boolean = True

        ' Inside this guard, a nested CellValueChanged raised by a setter returns at once instead
        ' of saving twice.
        If ((m_SavingGridChanges = False) AndAlso (m_LoadingGrid = False)) Then

            m_SavingGridChanges = True
            Try

                Dim parameter As clsDPProcessingListItemParameter
                Try

                    parameter = ParameterForRow(row)
                    If (Not parameter Is Nothing) Then

                        ' Text that cannot convert to Double throws here. The catch turns this
                        ' into a failed save and the parameter stays unchanged.
                        Dim varValue As Double = CType(row.Cells(ParameterGridColumn.Value).Value, Double)
                        Dim varParam As clsDPProcessingListItemParameter.VaryParameterPriorityEnum = CType(row.Cells(ParameterGridColumn.VaryParameter).Value, clsDPProcessingListItemParameter.VaryParameterPriorityEnum)

                        Dim cond1 As clsDPProcessingListItemParameter.ConditionTypeEnum = CType(row.Cells(ParameterGridColumn.Condition1Type).Value, clsDPProcessingListItemParameter.ConditionTypeEnum)
                        Dim cond2 As clsDPProcessingListItemParameter.ConditionTypeEnum = CType(row.Cells(ParameterGridColumn.Condition2Type).Value, clsDPProcessingListItemParameter.ConditionTypeEnum)
                        Dim cond3 As clsDPProcessingListItemParameter.ConditionTypeEnum = CType(row.Cells(ParameterGridColumn.Condition3Type).Value, clsDPProcessingListItemParameter.ConditionTypeEnum)

                        ' Nothing assigned to a Double gives 0. A condition whose type is None
                        ' therefore compares its value as 0, so switching a condition to None also
                        ' resets its stored value to 0.
                        Dim varCond1 As Double = Nothing
                        Dim varCond2 As Double = Nothing
                        Dim varCond3 As Double = Nothing

                        'condition value use different columns depending on the condition type
                        If (cond1 <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) Then varCond1 = CType(row.Cells(ParameterGridColumn.Condition1Value).Value, Double)
                        If (cond2 <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) Then varCond2 = CType(row.Cells(ParameterGridColumn.Condition2Value).Value, Double)
                        If (cond3 <> clsDPProcessingListItemParameter.ConditionTypeEnum.None) Then varCond3 = CType(row.Cells(ParameterGridColumn.Condition3Value).Value, Double)

                        'get parameter bounds
                        '  value is already enforced by the grid
                        If (parameter.ParameterType <> clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue) Then
                            ' Numeric values are checked against the first minimum and maximum.
                            ' For example, with a range of 0 to 10, an entry of 12 shows the
                            ' prompt and falls back to the current InitialValue, so that field
                            ' does not change.
                            If ((varValue < parameter.MinimumValue(0)) OrElse (varValue > parameter.MaximumValue(0))) Then
                                Dim prompt As New frmDPPromptOk("Value out of range.", parameter.FullName & " value restricted to " & parameter.MinimumValue(0) & " to " & parameter.MaximumValue(0) & ".")
                                prompt.ShowDialog()
                                ' Reverting to the stored value means the comparison below finds
                                ' no difference, so an out-of-range entry never reaches the
                                ' parameter.
                                varValue = parameter.InitialValue
                            End If
                            ' Integer parameters are rounded after the range check: 3.6 becomes 4.
                            ' Math.Round rounds halves to even, so 2.5 becomes 2 and not 3.
                            If (parameter.ParameterType = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer) Then
                                varValue = Math.Round(varValue)
                            End If
                        End If

                        ' Each setter runs only on a real change, and each change asks for a later
                        ' grid rebuild rather than calling one, because UpdateParameterGrid would
                        ' return at once while m_SavingGridChanges is set.
                        If (varValue <> parameter.InitialValue) Then
                            parameter.SetInitialValue(varValue)
                            m_UpdateParameterGridPending = True
                        End If
                        If (varParam <> parameter.VaryParameter) Then
                            parameter.SetVaryParameter(varParam)
                            m_UpdateParameterGridPending = True
                        End If
                        If (cond1 <> parameter.Condition1Type) Then
                            parameter.SetCondition1Type(cond1)
                            m_UpdateParameterGridPending = True
                        End If
                        If (varCond1 <> parameter.Condition1Value) Then
                            parameter.SetCondition1Value(varCond1)
                            m_UpdateParameterGridPending = True
                        End If
                        If (cond2 <> parameter.Condition2Type) Then
                            parameter.SetCondition2Type(cond2)
                            m_UpdateParameterGridPending = True
                        End If
                        If (varCond2 <> parameter.Condition2Value) Then
                            parameter.SetCondition2Value(varCond2)
                            m_UpdateParameterGridPending = True
                        End If
                        If (cond3 <> parameter.Condition3Type) Then
                            parameter.SetCondition3Type(cond3)
                            m_UpdateParameterGridPending = True
                        End If
                        If (varCond3 <> parameter.Condition3Value) Then
                            parameter.SetCondition3Value(varCond3)
                            m_UpdateParameterGridPending = True
                        End If

                    Else
                        successful = False
                    End If

                Catch ex As Exception
                    successful = False
                End Try

            Finally
                m_SavingGridChanges = False
            End Try

        End If

        ' The outcome is passed on to General_GenerateFailMessage even when the guard skipped the
        ' save, and in that case successful is still True.
        General_GenerateFailMessage(successful, MethodBase.GetCurrentMethod())

        Return successful

    End Function

    ''' <summary>
    ''' Adds the columns on first use, then clears and refills every row from the item, setting each
    ''' cell's read-only state and combo lists as it goes. With no parameters it removes both the
    ''' rows and the columns and disables the group.
    ''' </summary>
    Private Function UpdateParameterGrid() As Boolean

        Dim successful As Boolean = True

        ' Skipped during a save, and also when a load is already running, which happens because
        ' setting cell values below raises CellValueChanged again.
        If ((m_SavingGridChanges = False) AndAlso (m_LoadingGrid = False)) Then

            m_LoadingGrid = True

            Try

                ' Columns exist only while the item has parameters. The empty branch clears them,
                ' so the next call with parameters adds them again.
                If (m_ListItem.Parameters.Count > 0) Then

                    'add columns if needed
                    If (dgvParameters.Columns.Count = 0) Then

                        'ID column (read-only, hidden)
                        Dim IDColumn As New DataGridViewTextBoxColumn()
                        ' The ID column stays hidden but is what ParameterForRow reads back, so it
                        ' has to stay at position 0.
                        IDColumn.Name = "ID"
                        IDColumn.DataPropertyName = "ID"
                        IDColumn.ReadOnly = True
                        IDColumn.Visible = False
                        dgvParameters.Columns.Add(IDColumn)

                        'name column (read-only)
                        Dim NameColumn As New DataGridViewTextBoxColumn()
                        NameColumn.Name = "Parameter"
                        NameColumn.DataPropertyName = "Parameter"
                        NameColumn.ReadOnly = True
                        dgvParameters.Columns.Add(NameColumn)

                        'value column (always first type that is visible)
                        Dim InitialValueColumn As New DataGridViewTextBoxColumn()
                        InitialValueColumn.Name = "Initial Value"
                        InitialValueColumn.DataPropertyName = "Value"
                        InitialValueColumn.ReadOnly = False
                        dgvParameters.Columns.Add(InitialValueColumn)

                        'vary parameter column
                        Dim comboColumn As clsNDComboColumn = clsDPProcessingListItemParameter.ComboColumnForVaryParameterPriority(Not m_EditMode)
                        ' The combo list is fetched with Not m_EditMode, so the choices offered
                        ' can differ between edit and view mode.
                        Dim VaryParameterColumn As New DataGridViewComboBoxColumn()
                        VaryParameterColumn.Name = "Vary Parameter"
                        VaryParameterColumn.DataPropertyName = "Vary Parameter"
                        VaryParameterColumn.DisplayMember = comboColumn.DisplayMemberName
                        VaryParameterColumn.ValueMember = comboColumn.ValueMemberName
                        VaryParameterColumn.DataSource = comboColumn.ComboValueList
                        dgvParameters.Columns.Add(VaryParameterColumn)

                        'condition column
                        If (m_EditMode = True) Then
                            ' Only edit mode gets a clickable button column.
                            ' dgvParameters_CellContentClick reacts only to button columns, so
                            ' view mode cannot add or delete conditions.
                            Dim ConditionColumn As New DataGridViewButtonColumn
                            ConditionColumn.Name = "Conditions"
                            ConditionColumn.DataPropertyName = ""
                            dgvParameters.Columns.Add(ConditionColumn)
                        Else
                            Dim ConditionColumn As New DataGridViewTextBoxColumn
                            ConditionColumn.Name = ""
                            ConditionColumn.DataPropertyName = ""
                            ConditionColumn.ReadOnly = True
                            dgvParameters.Columns.Add(ConditionColumn)
                        End If

                        'appropriate condition/value columns
                        comboColumn = clsDPProcessingListItemParameter.ComboColumnForConditionType("", True, Not m_EditMode)

                        ' Each condition type column gets its own list from a separate call
                        ' instead of sharing one combo list.
                        Dim Condition1TypeColumn As New DataGridViewComboBoxColumn()
                        Condition1TypeColumn.Name = "Condition 1"
                        Condition1TypeColumn.DataPropertyName = "Condition1Type"
                        Condition1TypeColumn.DisplayMember = comboColumn.DisplayMemberName
                        Condition1TypeColumn.ValueMember = comboColumn.ValueMemberName
                        Condition1TypeColumn.DataSource = comboColumn.ComboValueList
                        dgvParameters.Columns.Add(Condition1TypeColumn)

                        Dim Condition1ValueColumn As New DataGridViewTextBoxColumn()
                        Condition1ValueColumn.Name = "Value 1"
                        Condition1ValueColumn.DataPropertyName = "Condition1Value"
                        Condition1ValueColumn.ReadOnly = False
                        dgvParameters.Columns.Add(Condition1ValueColumn)

                        ' A fresh list for the second condition column, fetched the same way as
                        ' the first.
                        comboColumn = clsDPProcessingListItemParameter.ComboColumnForConditionType("", True, Not m_EditMode)
                        Dim Condition2TypeColumn As New DataGridViewComboBoxColumn()
                        Condition2TypeColumn.Name = "Condition 2"
                        Condition2TypeColumn.DataPropertyName = "Condition2Type"
                        Condition2TypeColumn.DisplayMember = comboColumn.DisplayMemberName
                        Condition2TypeColumn.ValueMember = comboColumn.ValueMemberName
                        Condition2TypeColumn.DataSource = comboColumn.ComboValueList
                        dgvParameters.Columns.Add(Condition2TypeColumn)

                        Dim Condition2ValueColumn As New DataGridViewTextBoxColumn()
                        Condition2ValueColumn.Name = "Value 2"
                        Condition2ValueColumn.DataPropertyName = "Condition2Value"
                        Condition2ValueColumn.ReadOnly = False
                        dgvParameters.Columns.Add(Condition2ValueColumn)

                        comboColumn = clsDPProcessingListItemParameter.ComboColumnForConditionType("", True, Not m_EditMode)
                        Dim Condition3TypeColumn As New DataGridViewComboBoxColumn()
                        Condition3TypeColumn.Name = "Condition 3"
                        Condition3TypeColumn.DataPropertyName = "Condition3Type"
                        Condition3TypeColumn.DisplayMember = comboColumn.DisplayMemberName
                        Condition3TypeColumn.ValueMember = comboColumn.ValueMemberName
                        Condition3TypeColumn.DataSource = comboColumn.ComboValueList
                        dgvParameters.Columns.Add(Condition3TypeColumn)

                        Dim Condition3ValueColumn As New DataGridViewTextBoxColumn()
                        Condition3ValueColumn.Name = "Value 3"
                        Condition3ValueColumn.DataPropertyName = "Condition3Value"
                        Condition3ValueColumn.ReadOnly = False
                        dgvParameters.Columns.Add(Condition3ValueColumn)

                    End If

                    'clear grid
                    dgvParameters.Rows.Clear()

                    'update grid
                    For Each parameter As clsDPProcessingListItemParameter In m_ListItem.Parameters
                        ' Only parameters of these three optimization types get a row. Every other
                        ' parameter is left out of the grid and so cannot be edited here.
                        If ((parameter.OptimizableType = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InitializationValue) OrElse (parameter.OptimizableType = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue) OrElse (parameter.OptimizableType = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.ModifiableStaticValue)) Then

                            Dim enableConditions As Boolean
                            ' Rows.Count before the Add is the index of the row about to be added,
                            ' so rowIndex addresses the new row.
                            Dim rowIndex As Integer = dgvParameters.Rows.Count
                            dgvParameters.Rows.Add()

                            dgvParameters.Item(ParameterGridColumn.ID, rowIndex).Value = parameter.ID
                            dgvParameters.Item(ParameterGridColumn.Name, rowIndex).Value = parameter.FullName
                            ' An enum-valued parameter replaces its text cell with a combo cell of
                            ' its own values. The value written then has to be the integer key,
                            ' which is why it is converted from the stored Double.
                            If (parameter.ParameterType = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue) Then
                                Dim comboColumn As clsNDComboColumn = parameter.EnumValuesAsComboColumn()
                                If (Not comboColumn Is Nothing) Then
                                    Dim cell As New DataGridViewComboBoxCell()
                                    cell.DisplayMember = comboColumn.DisplayMemberName
                                    cell.ValueMember = comboColumn.ValueMemberName
                                    cell.DataSource = comboColumn.ComboValueList
                                    If (m_EditMode = False) Then cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                    dgvParameters.Item(ParameterGridColumn.Value, rowIndex) = cell
                                    ' Mono's cell collection inserts the new cell instead of replacing: drop the one pushed right.
                                    If dgvParameters.Rows(rowIndex).Cells.Count > dgvParameters.Columns.Count Then dgvParameters.Rows(rowIndex).Cells.RemoveAt(ParameterGridColumn.Value + 1)
                                    If (m_EditMode = False) Then cell.ReadOnly = True
                                End If
                                ' Convert.ToInt32 rounds to the nearest integer, halves to even,
                                ' so a stored 2.0 selects the entry with key 2.
                                dgvParameters.Item(ParameterGridColumn.Value, rowIndex).Value = Convert.ToInt32(parameter.InitialValue)
                            Else
                                dgvParameters.Item(ParameterGridColumn.Value, rowIndex).Value = parameter.InitialValue
                            End If
                            ' Combo cells match on the integer key, so the enum priority is stored
                            ' as an Int32.
                            dgvParameters.Item(ParameterGridColumn.VaryParameter, rowIndex).Value = Convert.ToInt32(parameter.VaryParameter)
                            ' An internal static value cannot have its priority changed, even in
                            ' edit mode. Hiding the drop-down arrow makes the locked cell look
                            ' like plain text.
                            If ((parameter.VaryParameter = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.InternalStaticValue) OrElse (m_EditMode = False)) Then
                                dgvParameters.Item(ParameterGridColumn.VaryParameter, rowIndex).ReadOnly = True
                                CType(dgvParameters.Item(ParameterGridColumn.VaryParameter, rowIndex), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                            End If

                            ' Conditions can be edited only in edit mode and only when at least
                            ' one condition exists. The no-conditions branch below turns this off
                            ' again.
                            enableConditions = m_EditMode
                            ' A parameter counts as having no conditions only if all three types
                            ' are None. A single set type gives the row a Delete button, which
                            ' then removes the conditions.
                            If ((parameter.Condition1Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (parameter.Condition2Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (parameter.Condition3Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None)) Then

                                'add condition button
                                If (m_EditMode = True) Then
                                    dgvParameters.Item(ParameterGridColumn.AddConditions, rowIndex).Value = "Add"
                                End If

                                'no conditions
                                dgvParameters.Item(ParameterGridColumn.Condition1Type, rowIndex).Value = Convert.ToInt32(0)
                                ' All three type cells get 0 so the combos show a value, and the
                                ' value cells stay empty.
                                dgvParameters.Item(ParameterGridColumn.Condition2Type, rowIndex).Value = Convert.ToInt32(0)
                                dgvParameters.Item(ParameterGridColumn.Condition3Type, rowIndex).Value = Convert.ToInt32(0)

                                ' With no conditions every condition cell gets locked below, so
                                ' the user has to press Add before choosing a condition type.
                                enableConditions = False

                            Else

                                'delete condition button
                                If (m_EditMode = True) Then
                                    dgvParameters.Item(ParameterGridColumn.AddConditions, rowIndex).Value = "Delete"
                                End If

                                'has conditions
                                UpdateParameterGrid_Condition(ParameterGridColumn.Condition1Type, rowIndex, CType(parameter.Condition1Type, clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum), parameter.Condition1Value)
                                ' Each call also rebuilds the value cell beside its type cell to
                                ' suit that condition type.
                                UpdateParameterGrid_Condition(ParameterGridColumn.Condition2Type, rowIndex, CType(parameter.Condition2Type, clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum), parameter.Condition2Value)
                                UpdateParameterGrid_Condition(ParameterGridColumn.Condition3Type, rowIndex, CType(parameter.Condition3Type, clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum), parameter.Condition3Value)

                            End If
                            ' Locks all six condition cells and hides their arrows. This happens
                            ' in view mode, or in edit mode when the parameter has no conditions.
                            If (enableConditions = False) Then
                                dgvParameters.Item(ParameterGridColumn.Condition1Type, rowIndex).ReadOnly = True
                                dgvParameters.Item(ParameterGridColumn.Condition1Value, rowIndex).ReadOnly = True
                                dgvParameters.Item(ParameterGridColumn.Condition2Type, rowIndex).ReadOnly = True
                                dgvParameters.Item(ParameterGridColumn.Condition2Value, rowIndex).ReadOnly = True
                                dgvParameters.Item(ParameterGridColumn.Condition3Type, rowIndex).ReadOnly = True
                                dgvParameters.Item(ParameterGridColumn.Condition3Value, rowIndex).ReadOnly = True

                                CType(dgvParameters.Item(ParameterGridColumn.Condition1Type, rowIndex), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                CType(dgvParameters.Item(ParameterGridColumn.Condition2Type, rowIndex), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                CType(dgvParameters.Item(ParameterGridColumn.Condition3Type, rowIndex), DataGridViewComboBoxCell).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                            End If

                        End If
                    Next

                    'set appropriate width
                    dgvParameters.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

                    'enable
                    grpParameters.Enabled = True

                Else

                    'clear everything
                    dgvParameters.Rows.Clear()
                    ' Removing the columns as well means the whole column set is rebuilt once
                    ' parameters appear again.
                    dgvParameters.Columns.Clear()

                    'disable
                    grpParameters.Enabled = False

                End If

                ' The pending flag is cleared only after a full rebuild. After an exception it
                ' stays set, so the next timer tick tries again.
                If (successful = True) Then
                    m_UpdateParameterGridPending = False
                End If

            Catch ex As Exception
                successful = False
            Finally
                ' Cleared in Finally so that an exception cannot leave SaveRowChanges blocked for
                ' good.
                m_LoadingGrid = False
            End Try

        End If

        General_GenerateFailMessage(successful, MethodBase.GetCurrentMethod())

        Return successful

    End Function

    ''' <summary>
    ''' Writes the condition type into its cell and fills the value cell to its right, which is
    ''' always typeColumnIndex + 1. Boolean and listed enum conditions get a combo cell; other
    ''' condition types get the number itself. Always returns True.
    ''' </summary>
    Private Function UpdateParameterGrid_Condition(ByVal typeColumnIndex As ParameterGridColumn, ByVal rowIndex As Integer, ByVal conditionType As clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum, ByVal conditionValue As Double) As Boolean

        Dim successful As Boolean = True

        ' Stored as an Int32 so the type combo can match it to its integer value member.
        dgvParameters.Item(typeColumnIndex, rowIndex).Value = Convert.ToInt32(conditionType)

        'need to change the condition value column as well
        Dim parameterEnumComboColumn As clsNDComboColumn = Nothing
        ' A boolean condition gets a fixed two-entry list, so a stored value of 1 shows as True
        ' and 0 shows as False.
        If (clsDPProcessingListItemParameter.ConditionTypeEnumValueType(conditionType) = clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum.BooleanValue) Then
            parameterEnumComboColumn = New clsNDComboColumn("EnumValues", clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
            parameterEnumComboColumn.AddComboValue(0, "False")
            parameterEnumComboColumn.AddComboValue(1, "True")
        ElseIf (clsDPProcessingListItemParameter.ConditionTypeEnumValueType(conditionType) = clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum.EnumValue) Then
            'special code (for SD) - numeric and boolean are handled easily
            Dim enumerator As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
            ' Only these two condition types have an enumerator to look up. Any other enum-valued
            ' type leaves it at None, gets no combo, and is written as a plain number below.
            Select Case conditionType
                Case clsDPProcessingListItemParameter.ConditionTypeEnum.LearningRule
                    enumerator = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_LearningRule
                Case clsDPProcessingListItemParameter.ConditionTypeEnum.OutputFunction
                    enumerator = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_OutputAxon
                Case Else
                    'ignore other type
            End Select
            ' The database is queried only when the enumerator's integer value is above zero.
            If (CType(enumerator, Int32) > 0) Then
                parameterEnumComboColumn = Database_ProcessingDefinitionParameterEnumValuesAsComboColumnForEnumeratorID(enumerator, Nothing)
            End If
        End If
        ' With a combo list in hand, the value cell is replaced, and the value is written as an
        ' integer key so the combo can match it.
        If (Not parameterEnumComboColumn Is Nothing) Then

            Dim cell As New DataGridViewComboBoxCell()
            cell.DisplayMember = parameterEnumComboColumn.DisplayMemberName
            cell.ValueMember = parameterEnumComboColumn.ValueMemberName
            cell.DataSource = parameterEnumComboColumn.ComboValueList
            If (m_EditMode = False) Then cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
            ' For the second condition the type is at 7 and the value at 8. If the Mono cell
            ' collection inserts, the cell pushed out lands at 9, which the next line removes.
            dgvParameters.Item(typeColumnIndex + 1, rowIndex) = cell
            ' Mono's cell collection inserts the new cell instead of replacing: drop the one pushed right.
            If dgvParameters.Rows(rowIndex).Cells.Count > dgvParameters.Columns.Count Then dgvParameters.Rows(rowIndex).Cells.RemoveAt(typeColumnIndex + 2)
            If (m_EditMode = False) Then cell.ReadOnly = True

            ' Convert.ToInt32 rounds the stored Double, so a value of 1.0 selects the entry with
            ' key 1.
            dgvParameters.Item(typeColumnIndex + 1, rowIndex).Value = Convert.ToInt32(conditionValue)

        ElseIf (conditionType <> clsDPProcessingListItemParameter.ConditionTypeValueTypeEnum.None) Then
            ' Numeric conditions keep the ordinary text cell and show the raw Double. A None type
            ' leaves the value cell untouched.
            dgvParameters.Item(typeColumnIndex + 1, rowIndex).Value = conditionValue
        End If

        ' The result is always True, and callers in UpdateParameterGrid ignore it.
        Return successful

    End Function

    ''' <summary>
    ''' Handles the per-row button, which reads Add or Delete. Adding runs straight away; deleting
    ''' asks for confirmation first. Both write to the item and then rebuild the grid at once.
    ''' </summary>
    Private Sub dgvParameters_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvParameters.CellContentClick

        'if add/delete conditions was clicked
        If (dgvParameters.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewButtonColumn)) Then

            'get the parameter
            Dim parameter As clsDPProcessingListItemParameter = ParameterForRow(dgvParameters.Rows(e.RowIndex))
            ' A row whose hidden ID matches no parameter is ignored.
            If (Not parameter Is Nothing) Then

                ' Uses the same test as the grid load, so the action taken always matches the
                ' button caption the row is showing.
                If ((parameter.Condition1Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (parameter.Condition2Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None) AndAlso (parameter.Condition3Type = clsDPProcessingListItemParameter.ConditionTypeEnum.None)) Then

                    'add condition
                    m_ListItem.AddParameterCondition(parameter, Nothing)
                    ' Called directly rather than through the pending flag, because no save is
                    ' running here and the rebuild proceeds.
                    UpdateParameterGrid()

                Else

                    'remove conditions (with prompt)
                    Dim prompt As New frmDPPromptYesNo("Delete Condition?", "Remove the following condition: " & vbCrLf & vbCrLf & parameter.ConditionString)
                    ' Anything other than Yes leaves the conditions and the grid as they are.
                    If (prompt.ShowDialog() = Windows.Forms.DialogResult.Yes) Then
                        m_ListItem.DeleteConditionalParameter(parameter)
                        UpdateParameterGrid()
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the row after any cell edit ends. The flag stops a second save from starting while the
    ''' first is still running, and the result goes to General_GenerateFailMessage.
    ''' </summary>
    Private Sub dgvParameters_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvParameters.CellEndEdit

        Dim successful As Boolean = True

        If (m_HandlingGridEdit = False) Then

            m_HandlingGridEdit = True

            Try

                successful = SaveRowChanges(dgvParameters.Rows(e.RowIndex))

            Catch ex As Exception
                successful = False
            Finally
                m_HandlingGridEdit = False
            End Try

        End If

        General_GenerateFailMessage(successful, MethodBase.GetCurrentMethod(), "", "")

    End Sub

    ''' <summary>
    ''' Combo and check box changes are saved here as soon as they are committed. The test uses the
    ''' column type, not the cell type, so an enum combo cell inside the text value column is saved
    ''' through CellEndEdit instead.
    ''' </summary>
    Private Sub dgvParameters_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvParameters.CellValueChanged

        'if a check box or combo box is used
        If ((dgvParameters.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewCheckBoxColumn)) OrElse (dgvParameters.Columns(e.ColumnIndex).GetType Is GetType(DataGridViewComboBoxColumn))) Then

            'save the row
            SaveRowChanges(dgvParameters.Rows(e.RowIndex))

        End If

    End Sub

    ''' <summary>
    ''' Commits a dirty cell at once, so a combo selection raises CellValueChanged immediately
    ''' instead of waiting until the user leaves the cell.
    ''' </summary>
    Private Sub dgvParameters_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvParameters.CurrentCellDirtyStateChanged

        If (dgvParameters.IsCurrentCellDirty = True) Then
            dgvParameters.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub
#End Region

End Class
