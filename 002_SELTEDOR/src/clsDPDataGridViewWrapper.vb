''' <summary>
''' A wrapper for DataGridView objects to help standardize showing and manipulating the grid.
''' </summary>
Friend Class clsDPDataGridViewWrapper
    ''' <summary>
    ''' A header such as "Price@C2" shows as "Price" with format "C2". A header such as "Notes~300"
    ''' shows as "Notes" with fill weight 300.
    ''' </summary>
    Public Const HEADERCHAR_FORMAT As String = "@" 'Indicates format for the column header in the grid
    Public Const HEADERCHAR_WEIGHT As String = "~" 'Indicates weight for the column header in the grid

#Region "Variables"
    ''' <summary>
    ''' The grid we are wrapping
    ''' </summary>
    Private m_DataGridView As DataGridView

    ''' <summary>
    ''' A list of columns to handle as ComboBoxes
    ''' </summary>
    Private m_ComboColumns As List(Of clsNDComboColumn)

    ''' <summary>
    ''' The query that created the DataTable
    ''' </summary>
    Private m_Query As String

    ''' <summary>
    ''' Two DataTables to allow for smoother refresh
    ''' </summary>
    Private m_DataTable(1) As DataTable

    ''' <summary>
    ''' The checksum of the data from the last refresh
    ''' </summary>
    Private m_Checksum(1) As Int64

    ''' <summary>
    ''' Index in m_DataTable of the DataTable in use
    ''' </summary>
    Private m_ActiveDataTableIndex As Int32

    ''' <summary>
    ''' Whether or not to hide the grid selection
    ''' </summary>
    Private m_HideSelection As Boolean

    ''' <summary>
    ''' Whether or not to query has been changed since the last refresh
    ''' </summary>
    Private m_QueryChanged As Boolean

    ''' <summary>
    ''' Whether or not to ignore selection changes
    ''' </summary>
    Private m_IgnoreSelectionChanges As Boolean

    ''' <summary>
    ''' 0 means no ID has been remembered from a refresh yet.
    ''' </summary>
    Private m_LastRefreshSelectedID As Int32
    ''' <summary>
    ''' Set when column widths and weights must be recomputed on the next reload.
    ''' </summary>
    Private m_ReformatPending As Boolean
    ''' <summary>
    ''' Becomes True after the first full format of the columns.
    ''' </summary>
    Private m_InitialValuesLoaded As Boolean
#End Region

#Region "Construction and destruction"
    ''' <summary>
    ''' The standard constructor
    ''' </summary>
    ''' <param name="dataGrid">The DataGridView to wrap</param>
    ''' <param name="hideSelection"> Whether or not to hide the selection by changing selected colors to default.  Default false.</param>
    Public Sub New(ByVal dataGrid As DataGridView, Optional ByVal hideSelection As Boolean = False, Optional ByVal comboColumns As List(Of clsNDComboColumn) = Nothing)
        m_DataGridView = dataGrid
        m_ComboColumns = comboColumns
        m_HideSelection = hideSelection

        m_Query = ""
        m_DataTable(0) = Nothing
        m_DataTable(1) = Nothing
        ' A checksum of -1 and an active index of -1 mean no data is loaded, so the first Refresh
        ' always queries.
        m_Checksum(0) = -1
        m_Checksum(1) = -1
        m_ActiveDataTableIndex = -1

        m_QueryChanged = False
        m_LastRefreshSelectedID = 0
        m_ReformatPending = False
        m_InitialValuesLoaded = False

        ' This runs after m_HideSelection is set, because InitializeGridStyle reads it.
        InitializeGridStyle()

    End Sub

    ''' <summary>
    ''' Clears all references to this class in the application.
    ''' </summary>
    Public Function Clear() As Boolean
        ' A forced refresh with an empty query ignores visibility and empties the grid, whether or
        ' not the query was already empty.
        Return SetQuery("", Nothing, True)
    End Function

    Public Function ClearDisplayWithoutClearingQuery() As Boolean
        Dim functionReturnValue As Boolean = True

        ' Setting the active index back to -1 makes the next Refresh reload. m_QueryChanged is
        ' left as it is, so a deferred query change still rebuilds the columns later.
        m_DataGridView.DataSource = Nothing
        m_DataGridView.Columns.Clear()
        m_DataTable(0) = Nothing
        m_DataTable(1) = Nothing
        m_Checksum(0) = -1
        m_Checksum(1) = -1
        m_ActiveDataTableIndex = -1

        Return functionReturnValue
    End Function
#End Region

#Region "Miscellaneous private and protected functions"

    ''' <summary>
    ''' Returns if a control is visible or not
    ''' </summary>
    Protected Function ControlIsVisible(ByVal testControl As Control) As Boolean
        If testControl Is Nothing Then
            ControlIsVisible = False
        ElseIf testControl.GetType.IsSubclassOf(GetType(ctlDPPanel)) Then
            Dim focusedControlAsPanel As ctlDPPanel
            focusedControlAsPanel = TryCast(testControl, ctlDPPanel)
            If focusedControlAsPanel IsNot Nothing Then
                ControlIsVisible = focusedControlAsPanel.PanelIsVisible() 'Go by the panel rules here (some trickery)
            Else
                ControlIsVisible = True
            End If
        ElseIf testControl.Parent Is Nothing OrElse Not ControlIsVisible(testControl.Parent) Then
            ControlIsVisible = False
        ElseIf testControl.GetType() Is GetType(TabPage) Then 'We are in a TabPage -- test this specifically (the above test only tested the parent TabControl
            ' A TabPage counts as visible only while it is the selected tab of its parent
            ' TabControl.
            If testControl.Parent.GetType() Is GetType(TabControl) AndAlso CType(testControl.Parent, TabControl).SelectedTab Is testControl Then
                ControlIsVisible = True
            Else
                ControlIsVisible = False
            End If
        Else
            ControlIsVisible = True
        End If
    End Function

    ''' <summary>
    ''' Given a columnName from a recordset, provides the display column name for the grid
    ''' </summary>
    Public Function DisplayColumnNameFromColumnName(ByVal columnName As String, Optional ByRef formatString As String = "", Optional ByRef columnWeight As Integer = 100) As String
        Dim IndexOfFormatChar As Int32
        Dim currentNewColumnName = columnName
        IndexOfFormatChar = columnName.IndexOf(HEADERCHAR_FORMAT)
        formatString = ""
        If IndexOfFormatChar > -1 Then
            formatString = columnName.Substring(IndexOfFormatChar + 1)
            If formatString.IndexOf(HEADERCHAR_WEIGHT) > -1 Then formatString = formatString.Substring(0, formatString.IndexOf(HEADERCHAR_WEIGHT))
            currentNewColumnName = columnName.Substring(0, IndexOfFormatChar).Trim
        End If

        Dim IndexOfWeightChar As Int32
        Dim forWeight As String = ""
        IndexOfWeightChar = columnName.IndexOf(HEADERCHAR_WEIGHT)
        columnWeight = 100
        ' A weight that does not convert to an integer is ignored, and the default of 100 is kept.
        If IndexOfWeightChar > -1 Then
            forWeight = columnName.Substring(IndexOfWeightChar + 1)
            If forWeight.IndexOf(HEADERCHAR_FORMAT) > -1 Then forWeight = forWeight.Substring(0, forWeight.IndexOf(HEADERCHAR_FORMAT))
            If IndexOfFormatChar = -1 OrElse IndexOfWeightChar < IndexOfFormatChar Then currentNewColumnName = columnName.Substring(0, IndexOfWeightChar).Trim
            Try
                columnWeight = CInt(forWeight)
            Catch ex As Exception
            End Try

        End If

        Return currentNewColumnName

    End Function

    Public Function FirstVisibleColumnIndex() As Int32
        Dim returnValue As Int32 = -1

        For Each currentColumn As DataGridViewColumn In m_DataGridView.Columns
            If currentColumn.Visible Then
                ' This is the first visible column in collection order (Index), not display order.
                ' It is -1 when no column is visible.
                returnValue = currentColumn.Index
                Exit For
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns if the grid tree we are wrapping is visible or not.
    ''' </summary>
    Public Function GridIsVisible() As Boolean
        Dim returnValue As Boolean = False
        If m_DataGridView IsNot Nothing Then
            returnValue = ControlIsVisible(m_DataGridView)
        End If
        Return returnValue
    End Function

    Public Function HandleResize() As Boolean
        Dim functionReturnValue As Boolean = True

        Return functionReturnValue
    End Function

    Public Function HighlightColumn(ByVal columnName As String, ByVal backgroundColor As Color) As Boolean
        Dim functionReturnValue As Boolean = True
        Dim foundColumn As Boolean = False

        If m_ActiveDataTableIndex > -1 Then
            ' The name is matched against the raw DataTable column name, and the grid column at
            ' the same index is colored. The call returns False when no data is loaded or no
            ' column matches.
            For i As Int32 = 0 To m_DataTable(m_ActiveDataTableIndex).Columns.Count - 1
                If columnName = m_DataTable(m_ActiveDataTableIndex).Columns(i).ColumnName Then
                    m_DataGridView.Columns(i).DefaultCellStyle.BackColor = backgroundColor
                    foundColumn = True
                End If
            Next i
        End If

        If Not foundColumn Then
            functionReturnValue = False
        End If

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Initializes style for the grid
    ''' </summary>
    Public Function InitializeGridStyle() As Boolean
        Dim functionReturnValue As Boolean = True

        If m_DataGridView IsNot Nothing Then
            If m_HideSelection Then
                m_DataGridView.DefaultCellStyle.SelectionBackColor = m_DataGridView.DefaultCellStyle.BackColor
                m_DataGridView.DefaultCellStyle.SelectionForeColor = m_DataGridView.DefaultCellStyle.ForeColor
            End If
            ' Refresh builds every column itself, so auto-generation stays off to avoid a second
            ' set of bound columns.
            m_DataGridView.AutoGenerateColumns = False
            m_DataGridView.AllowUserToResizeColumns = True
            m_DataGridView.ColumnHeadersDefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 8.25)
            m_DataGridView.DefaultCellStyle.Font = New System.Drawing.Font("Segoe UI", 8.25)
            m_DataGridView.EditMode = DataGridViewEditMode.EditOnEnter
            m_DataGridView.ForeColor = System.Drawing.SystemColors.ControlText
            If Not m_HideSelection Then
                m_DataGridView.DefaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.ControlText
                m_DataGridView.DefaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.GradientInactiveCaption
            End If
        End If

        General_GenerateFailMessage(functionReturnValue, System.Reflection.MethodBase.GetCurrentMethod())
        Return functionReturnValue
    End Function

#End Region

#Region "Refresh-related functions"

    ''' <summary>
    ''' Redraws the DataGridView to match the new data.  Use this function if the content of the rows will have changed.
    ''' </summary>
    ''' <param name="updateSelectionID">If > 0, will select the grid row with the passed in ID</param>
    ''' <param name="connection">the DB connection to use if there is one.  If Nothing passed, simply acquires and release a connection from the pool.</param>
    ''' <param name="ignoreVisibility">If True, do not check for visibility, just refresh.</param>
    ''' <remarks>If the DataSource is handled within this control, then the DataSource in this class will be updated as well (usually with a new DataView if a filter/sort is set).</remarks>
    Public Function Refresh(Optional ByVal updateSelectionID As Int32 = 0, Optional ByRef selectionIDFound As Boolean = False, Optional ByVal onlyUpdateSelectionIDIfNoneSelected As Boolean = False, Optional ByVal ignoreVisibility As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim functionReturnValue As Boolean = True
        Dim failMessage As String = ""
        Dim dataSet As clsDPDataSetWrapper
        selectionIDFound = False

        Try

            ' A hidden grid is not queried at all and the call returns True. A later visible
            ' refresh does the work, and a pending query change is kept until then.
            If ignoreVisibility OrElse GridIsVisible() Then

                ' An empty query clears the grid but leaves m_Query empty, and later refreshes
                ' keep it cleared.
                If m_Query = "" Then
                    functionReturnValue = ClearDisplayWithoutClearingQuery()
                Else

                    'Create the DataTable time.
                    Dim currentChecksum As Int64
                    currentChecksum = g_DBAccess.ChecksumForSelectQuery(m_Query, connection)

                    'And we want to get the List filled if
                    'We have never run before at all
                    'The query has changed from when we last ran it as verified with the checksum
                    'The checksum calculate failed
                    'We are trying to change our selection.
                    If m_ActiveDataTableIndex = -1 OrElse currentChecksum <> m_Checksum(m_ActiveDataTableIndex) OrElse currentChecksum = -1 OrElse (updateSelectionID <> 0 AndAlso (m_LastRefreshSelectedID = 0 OrElse (Not onlyUpdateSelectionIDIfNoneSelected AndAlso updateSelectionID <> m_LastRefreshSelectedID))) Then

                        ' The new table is loaded into the slot that is not active, so the grid
                        ' stays bound to the current table until the load succeeds. Active -1 or 1
                        ' targets slot 0; active 0 targets slot 1. Apart from the reasons listed
                        ' above, a reload also happens when a selection ID is passed and either no
                        ' ID is remembered yet, or the caller wants a different ID and did not
                        ' limit the change to an empty selection.
                        Dim targetDataTable As Int32 = 0
                        If m_ActiveDataTableIndex = 0 Then
                            targetDataTable = 1
                        End If
                        m_DataTable(targetDataTable) = Nothing

                        dataSet = g_DBAccess.GetDataSetWrapper(m_Query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 5, True)
                        If dataSet IsNot Nothing Then
                            Try
                                If m_ActiveDataTableIndex = 0 Then
                                    targetDataTable = 1
                                End If

                                m_DataTable(targetDataTable) = dataSet.GetDataTable()
                                m_Checksum(targetDataTable) = currentChecksum

                                'Fill in the alternate column name from the query if set
                                If m_ComboColumns IsNot Nothing Then
                                    For Each currentComboColumn As clsNDComboColumn In m_ComboColumns
                                        currentComboColumn.AlternateColumnName = dataSet.ColumnNameForSourceColumnName(currentComboColumn.ColumnName)
                                    Next
                                End If
                            Catch ex As Exception
                                functionReturnValue = False
                                failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "GetDataTable")
                            Finally
                                dataSet.Close()
                                dataSet = Nothing
                            End Try
                        Else
                            functionReturnValue = False
                            failMessage = "Could not access query: " & g_DBAccess.GetLastError()
                        End If

                        If m_DataTable(targetDataTable) IsNot Nothing Then
                            m_DataGridView.SuspendLayout()
                            Dim savedDisplayIndex As Int32 = -1
                            Dim savedDisplayColumnIndex As Int32 = 0
                            ' The first displayed cell is read before rebinding, because setting
                            ' DataSource resets the scroll position.
                            If m_DataGridView.RowCount > 0 AndAlso m_DataGridView.FirstDisplayedCell IsNot Nothing Then
                                savedDisplayIndex = m_DataGridView.FirstDisplayedCell.RowIndex
                                savedDisplayColumnIndex = m_DataGridView.FirstDisplayedCell.ColumnIndex
                            End If

                            'Save the current selection if there is currently one.
                            Dim savedSelectedRowIndex As Int32 = -1
                            Dim savedSelectedColumnIndex As Int32 = -1
                            Dim savedSelectedID As Int32 = -1
                            ' With a hidden selection nothing is saved or restored, and SelectedID
                            ' returns 0.
                            If Not m_HideSelection Then
                                If m_DataGridView.SelectedRows.Count > 0 Then
                                    savedSelectedRowIndex = m_DataGridView.SelectedRows(0).Index
                                    ' The ID is saved only when the first grid column is "ID".
                                    ' Otherwise only row and column indexes are saved and
                                    ' restored.
                                    If m_DataGridView.Columns(0).Name = "ID" Then
                                        savedSelectedID = CInt(m_DataGridView.SelectedRows(0).Cells("ID").Value)
                                    End If
                                ElseIf m_DataGridView.SelectedCells.Count > 0 Then
                                    savedSelectedRowIndex = m_DataGridView.SelectedCells(0).RowIndex
                                    savedSelectedColumnIndex = m_DataGridView.SelectedCells(0).ColumnIndex
                                End If


                                ' A requested ID replaces the saved one, unless
                                ' onlyUpdateSelectionIDIfNoneSelected is set and a row with an ID
                                ' was already selected.
                                If updateSelectionID > 0 Then
                                    If Not onlyUpdateSelectionIDIfNoneSelected OrElse savedSelectedID = -1 Then
                                        savedSelectedID = updateSelectionID
                                    End If
                                End If
                            End If

                            'Remove selection changes for the grid
                            m_IgnoreSelectionChanges = True
                            ' The flag is raised before rebinding so handlers that check
                            ' IgnoreSelectionChanges skip the selection events the rebind fires.
                            ' Finally clears it even when binding throws.
                            Try
                                If m_QueryChanged OrElse m_ReformatPending Then
                                    If m_QueryChanged Then
                                        ' Columns are rebuilt only when the query changed. When
                                        ' only a reformat is pending, the existing columns are
                                        ' adjusted in place by index.
                                        m_DataGridView.ReadOnly = False
                                        m_DataGridView.Columns.Clear()
                                    End If


                                    ' One grid column is added per DataTable column, in the same
                                    ' order, so grid column i matches table column i. The
                                    ' reformat-only branch below and HighlightColumn both rely on
                                    ' this.
                                    For dtCurrentColumnIndex As Int32 = 0 To m_DataTable(targetDataTable).Columns.Count - 1
                                        Dim currentColumnName As String = m_DataTable(targetDataTable).Columns(dtCurrentColumnIndex).ColumnName
                                        Dim formatString As String = ""
                                        Dim columnWeight As Int32 = 100
                                        Dim displayColumnName As String = DisplayColumnNameFromColumnName(currentColumnName, formatString, columnWeight)

                                        If m_QueryChanged Then
                                            Dim columnWasSetAsComboBox As Boolean = False
                                            If m_ComboColumns IsNot Nothing Then
                                                For Each currentComboColumn As clsNDComboColumn In m_ComboColumns
                                                    ' The source name or the alias filled in from the
                                                    ' query both match. Exit For makes the first
                                                    ' matching entry win.
                                                    If currentComboColumn.ColumnName = currentColumnName OrElse currentComboColumn.AlternateColumnName = currentColumnName Then
                                                        Dim cbxColumn As New DataGridViewComboBoxColumn()
                                                        cbxColumn.Name = currentColumnName
                                                        cbxColumn.DataPropertyName = currentColumnName
                                                        cbxColumn.DisplayMember = currentComboColumn.DisplayMemberName
                                                        cbxColumn.ValueMember = currentComboColumn.ValueMemberName
                                                        cbxColumn.DataSource = currentComboColumn.ComboValueList
                                                        If currentComboColumn.IsReadOnly Then
                                                            cbxColumn.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing
                                                            cbxColumn.ReadOnly = True
                                                        Else
                                                            cbxColumn.ReadOnly = False
                                                        End If
                                                        m_DataGridView.Columns.Add(cbxColumn)
                                                        columnWasSetAsComboBox = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                            If Not columnWasSetAsComboBox Then
                                                ' Boolean columns become read-only check boxes.
                                                ' Check box and combo columns are named by the raw
                                                ' column name, while text columns use the display
                                                ' name with header markers removed.
                                                If m_DataTable(targetDataTable).Columns(dtCurrentColumnIndex).DataType Is GetType(Boolean) Then
                                                    Dim chkColumn As New DataGridViewCheckBoxColumn
                                                    chkColumn.Name = currentColumnName
                                                    chkColumn.DataPropertyName = currentColumnName
                                                    chkColumn.ReadOnly = True
                                                    m_DataGridView.Columns.Add(chkColumn)
                                                Else
                                                    Dim vColumn As New DataGridViewTextBoxColumn
                                                    vColumn.Name = displayColumnName
                                                    vColumn.DataPropertyName = currentColumnName

                                                    vColumn.ReadOnly = True
                                                    m_DataGridView.Columns.Add(vColumn)

                                                    ' The "ID" column is kept but hidden. RowIndexOfID,
                                                    ' SelectedID, TopID and the selection restore all
                                                    ' look up the cell named "ID".
                                                    If currentColumnName = "ID" Then
                                                        vColumn.Visible = False
                                                        vColumn.FillWeight = 1 'We want want to show ID in the grid if possible, but to make it as small as possible in case we set grid to Fill
                                                        vColumn.MinimumWidth = 2 ' Mono throws on a width below the minimum, and on a minimum below 2
                                                        vColumn.Width = 2
                                                        vColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                                                    Else
                                                        If formatString <> "" Then
                                                            vColumn.DefaultCellStyle.Format = formatString
                                                        End If
                                                        ' In Fill mode, non-string columns get a fixed 50 px
                                                        ' width and weight 10. String columns share the rest
                                                        ' by their header weight (default 100) with a 100 px
                                                        ' minimum.
                                                        If m_DataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill Then
                                                            If Not m_DataTable(targetDataTable).Columns(dtCurrentColumnIndex).DataType Is GetType(String) Then
                                                                vColumn.FillWeight = 10
                                                                vColumn.MinimumWidth = 50
                                                                vColumn.Width = 50 'This forces Fill to be so strong Access grids can rarely override (may happen on initial load) -- needed.
                                                                vColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                                                            Else
                                                                vColumn.FillWeight = columnWeight
                                                                vColumn.MinimumWidth = 100
                                                                vColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            If m_DataGridView.Columns.Count > dtCurrentColumnIndex Then
                                                If currentColumnName = "ID" Then
                                                    m_DataGridView.Columns(dtCurrentColumnIndex).Visible = False
                                                    m_DataGridView.Columns(dtCurrentColumnIndex).FillWeight = 1 'We want want to show ID in the grid if possible, but to make it as small as possible in case we set grid to Fill
                                                ElseIf m_DataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill Then
                                                    If Not m_DataTable(targetDataTable).Columns(dtCurrentColumnIndex).DataType Is GetType(String) Then
                                                        m_DataGridView.Columns(dtCurrentColumnIndex).FillWeight = 10
                                                    Else
                                                        m_DataGridView.Columns(dtCurrentColumnIndex).FillWeight = columnWeight
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Next dtCurrentColumnIndex

                                    m_DataGridView.DataSource = m_DataTable(targetDataTable)
                                    m_ActiveDataTableIndex = targetDataTable
                                    m_ReformatPending = False
                                    m_DataGridView.AutoResizeColumns() 'This is needed to force the column sizes upon refresh if the grid columns get reference before "Visibility" is changed on a type of form

                                    ' In Fill mode, widths worked out on an empty or hidden grid
                                    ' may not be final, so the next reload formats again.
                                    ' m_QueryChanged is cleared only after this test, so a new
                                    ' query in Fill mode always leaves one more reformat pending.
                                    If m_DataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill AndAlso (m_DataGridView.RowCount = 0 OrElse Not m_DataGridView.Visible OrElse m_QueryChanged) Then
                                        m_ReformatPending = True
                                    End If

                                    m_QueryChanged = False
                                    m_InitialValuesLoaded = True

                                Else 'Just set the data source without re-formatting, which is expensive
                                    m_DataGridView.DataSource = m_DataTable(targetDataTable)
                                    m_ActiveDataTableIndex = targetDataTable
                                    ' In the fast path the formatting stays as it is, but it is
                                    ' redone on the next full reload if the filled grid is empty
                                    ' or the grid is hidden.
                                    If (m_DataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill AndAlso m_DataGridView.RowCount = 0) OrElse Not m_DataGridView.Visible Then
                                        m_ReformatPending = True
                                    End If
                                End If

                                'Now restore selection or set first key if needed
                                If savedSelectedID > -1 Then
                                    For Each currentRow As DataGridViewRow In m_DataGridView.Rows
                                        If currentRow.Cells.Item("ID").Value = savedSelectedID Then
                                            currentRow.Selected = True
                                            savedSelectedRowIndex = -1
                                            ' Math.Max uses the saved column, or the first visible
                                            ' column when no column was saved (-1).
                                            m_DataGridView.CurrentCell = currentRow.Cells(Math.Max(savedSelectedColumnIndex, FirstVisibleColumnIndex()))
                                            selectionIDFound = True

                                            ' When the caller asked for a specific ID, the old
                                            ' scroll position is dropped so the grid can keep the
                                            ' selected row in view.
                                            If updateSelectionID > 0 Then
                                                savedDisplayIndex = -1
                                            End If

                                        End If
                                    Next
                                End If

                            Catch ex As Exception
                                functionReturnValue = False
                                failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "Reset")
                            Finally
                                m_IgnoreSelectionChanges = False
                            End Try

                            ' The index-based restore is clamped to the new sizes. For example,
                            ' saved row 7 with 5 rows left selects row 4. On an empty grid the
                            ' clamp gives -1 and nothing is selected.
                            If savedSelectedRowIndex > -1 Then
                                If savedSelectedRowIndex >= m_DataGridView.RowCount Then
                                    savedSelectedRowIndex = m_DataGridView.RowCount - 1
                                End If
                                If savedSelectedColumnIndex >= m_DataGridView.Columns.Count Then
                                    savedSelectedColumnIndex = m_DataGridView.Columns.Count - 1
                                End If

                                If savedSelectedRowIndex > -1 Then
                                    If savedSelectedColumnIndex > -1 Then
                                        If m_DataGridView.Item(savedSelectedColumnIndex, savedSelectedRowIndex).Visible Then
                                            m_DataGridView.Item(savedSelectedColumnIndex, savedSelectedRowIndex).Selected = True
                                        End If
                                    ElseIf m_DataGridView.Rows(savedSelectedRowIndex).Visible Then
                                        m_DataGridView.Rows(savedSelectedRowIndex).Selected = True
                                    End If
                                    m_DataGridView.CurrentCell = m_DataGridView.Rows(savedSelectedRowIndex).Cells(Math.Max(savedSelectedColumnIndex, FirstVisibleColumnIndex()))
                                    If updateSelectionID > 0 Then
                                        savedDisplayIndex = -1
                                    End If
                                End If
                            End If

                            ' Scrolling is restored to the old first row, clamped to the last row
                            ' if the table shrank.
                            If savedDisplayIndex >= 0 Then
                                If savedDisplayIndex < m_DataGridView.RowCount Then
                                    m_DataGridView.FirstDisplayedScrollingRowIndex = savedDisplayIndex
                                ElseIf m_DataGridView.RowCount > 0 Then
                                    m_DataGridView.FirstDisplayedScrollingRowIndex = m_DataGridView.RowCount - 1
                                End If
                            End If

                            ' Column 0 is already the default first column, so only a positive
                            ' index is restored.
                            If savedDisplayColumnIndex > 0 Then
                                If savedDisplayColumnIndex < m_DataGridView.ColumnCount Then
                                    m_DataGridView.FirstDisplayedScrollingColumnIndex = savedDisplayColumnIndex
                                ElseIf m_DataGridView.Columns.Count > 0 Then
                                    m_DataGridView.FirstDisplayedScrollingColumnIndex = m_DataGridView.ColumnCount - 1
                                End If
                            End If

                            ' Only positive IDs are remembered, so an empty selection keeps the
                            ' previous value for the reload test above.
                            If savedSelectedID > 0 Then 'We will use this if another Refresh is called with the same update ID
                                m_LastRefreshSelectedID = savedSelectedID
                            End If

                            m_DataGridView.ResumeLayout()
                        End If

                        ' A failed checksum still loads and shows the data, but the call reports
                        ' failure. -1 also never matches a stored checksum, so every refresh
                        ' reloads until the checksum works.
                        If currentChecksum = -1 Then
                            functionReturnValue = False
                            failMessage = "Checksum failed."
                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            functionReturnValue = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "Main")
        End Try

        General_GenerateFailMessage(functionReturnValue, System.Reflection.MethodBase.GetCurrentMethod(), failMessage)

        Return functionReturnValue
    End Function

#End Region

#Region "Grid-related functions"

    Public ReadOnly Property IgnoreSelectionChanges() As Boolean
        Get
            Return m_IgnoreSelectionChanges
        End Get
    End Property

    Public ReadOnly Property InitialValuesLoaded() As Boolean
        Get
            Return m_InitialValuesLoaded
        End Get
    End Property

    Public ReadOnly Property Query() As String
        Get
            Return m_Query
        End Get
    End Property

    ''' <summary>
    ''' Sets a new query for the grid.
    ''' </summary>
    ''' <param name="newQuery">The new query we wish to use</param>
    ''' <param name="connection">the db connection to use if there is one</param>
    ''' <param name="forceRefresh">Whether or not to force a refresh even if query has not changed.</param>
    ''' <returns>True on success</returns>
    Public Function SetQuery(ByVal newQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional forceRefresh As Boolean = False, Optional ByVal deferRefresh As Boolean = False) As Boolean
        Dim functionReturnValue As Boolean = True

        Try
            ' An unchanged query without forceRefresh does nothing and returns True. forceRefresh
            ' is also passed as ignoreVisibility, so a forced refresh runs even on a hidden grid.
            If newQuery <> m_Query Then
                m_Query = newQuery
                m_QueryChanged = True
                ' With deferRefresh the grid is emptied now and the columns for the new query are
                ' built on the next Refresh.
                If deferRefresh Then
                    functionReturnValue = ClearDisplayWithoutClearingQuery()
                Else
                    functionReturnValue = Me.Refresh(0, False, False, forceRefresh, connection)
                End If
            Else
                If forceRefresh Then
                    functionReturnValue = Me.Refresh(0, False, False, forceRefresh, connection)
                End If
            End If
        Catch ex As Exception
            functionReturnValue = False
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Returns the number of rows currently in the grid.
    ''' </summary>
    Public ReadOnly Property RowCount() As Int32
        Get
            Return m_DataGridView.RowCount
        End Get
    End Property

    ''' <summary>
    ''' Returns the table row index of the row in the underlying gridRowCollection that holds the specified ID
    ''' </summary>
    Default Public ReadOnly Property [RowIndexOfID](ByVal id As Int32) As Int32
        Get
            ' This is the default property, so wrapper(id) gives the row index of the first row
            ' with that ID, or -1.
            Dim returnValue As Int32 = -1
            Dim currentRowIndex As Int32 = 0

            For Each currentRow As DataGridViewRow In m_DataGridView.Rows
                If currentRow.Cells.Item("ID").Value = id Then
                    returnValue = currentRowIndex
                    Exit For
                End If
                currentRowIndex += 1
            Next

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the currently selected ID in the grid.
    ''' </summary>
    Public ReadOnly Property SelectedID() As Int32
        Get
            ' 0 means no selection, or the selection is hidden. Selected rows are checked before
            ' the current row.
            Dim returnValue As Int32 = 0
            If Not m_HideSelection Then
                If m_DataGridView.SelectedRows.Count > 0 Then
                    If m_DataGridView.SelectedRows(0).Cells("ID") IsNot Nothing Then
                        returnValue = CInt(m_DataGridView.SelectedRows(0).Cells("ID").Value)
                    End If
                ElseIf m_DataGridView.CurrentRow IsNot Nothing AndAlso m_DataGridView.CurrentRow.Cells("ID") IsNot Nothing Then
                    returnValue = CInt(m_DataGridView.CurrentRow.Cells("ID").Value) 'this deals better with setting the value when a checkbox is changed
                End If
            End If
            Return returnValue
        End Get
    End Property

    Public ReadOnly Property SelectedRowValue(ByVal valueName As String) As String
        Get
            Dim returnValue As String = ""

            Dim failed As Boolean
            Try


                ' The requested name is mapped through the query to its column name, and header
                ' markers are stripped to find the grid column. Any failure returns "".
                Dim sourceColumnName As String = clsDPDataSetWrapper.ColumnNameForSourceColumnName(valueName, m_Query)
                Dim displayColumnName As String = DisplayColumnNameFromColumnName(sourceColumnName)
                If Not m_HideSelection Then
                    If m_DataGridView.SelectedRows.Count > 0 Then
                        If m_DataGridView.SelectedRows(0).Cells(displayColumnName) IsNot Nothing Then
                            returnValue = CStr(m_DataGridView.SelectedRows(0).Cells(displayColumnName).Value)
                        End If
                    ElseIf m_DataGridView.CurrentRow IsNot Nothing AndAlso m_DataGridView.CurrentRow.Cells(displayColumnName) IsNot Nothing Then
                        returnValue = CStr(m_DataGridView.CurrentRow.Cells(displayColumnName).Value) 'this deals better with setting the value when a checkbox is changed
                    End If
                End If

            Catch ex As Exception
                failed = True
            End Try

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Selects the row in the DataGridView that contains id.
    ''' </summary>
    ''' <remarks>
    ''' <para>Also makes sure the string is displayed at the top of the grid if possible.</para>
    ''' </remarks>
    Public Function SelectID(ByVal id As Int32) As Boolean
        Dim functionReturnValue As Boolean = True
        Dim failMessage As String = ""

        Try

            ' An ID that is not found makes this return False without changing the selection.
            Dim selectionIndex As Int32 = Me.RowIndexOfID(id)

            If selectionIndex >= 0 Then
                If Not Me.SelectRowIndex(selectionIndex) Then
                    functionReturnValue = False
                    failMessage = "SelectRowIndex failed."
                End If
            Else
                failMessage = "ID to select not found."
                functionReturnValue = False
            End If

        Catch ex As Exception
            functionReturnValue = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Selects the row in the grid with the index rowIndex
    ''' </summary>
    ''' <param name="rowIndex">The index of the row to be selected.</param>
    ''' <param name="handleSelectionChange">If True, acts as if user changed selection in the grid.  If Flase, will generally only change the grid and not the details panel.</param>
    ''' <returns>True on success.</returns>
    Public Function SelectRowIndex(ByVal rowIndex As Int32, Optional ByVal handleSelectionChange As Boolean = False) As Boolean
        Dim functionReturnValue As Boolean = True
        Dim failMessage As String = ""


        Try

            If rowIndex >= 0 AndAlso rowIndex < m_DataGridView.RowCount Then
                ' The caller's flag is saved and put back, so a call made during Refresh does not
                ' turn selection events back on early.
                Dim ignoreSelection As Boolean = m_IgnoreSelectionChanges
                m_IgnoreSelectionChanges = True
                Try
                If m_DataGridView.CurrentRow IsNot Nothing Then
                    m_DataGridView.CurrentRow.Selected = False
                End If
                m_DataGridView.Rows(rowIndex).Selected = True
                m_DataGridView.CurrentCell = m_DataGridView.Rows(rowIndex).Cells(FirstVisibleColumnIndex())
                ' Turning the current row's selection off and on with the flag cleared makes
                ' selection handlers run as if the user had chosen the row.
                If handleSelectionChange Then
                    m_IgnoreSelectionChanges = False
                    m_DataGridView.CurrentRow.Selected = False
                    m_DataGridView.CurrentRow.Selected = True
                End If
                Finally
                    m_IgnoreSelectionChanges = ignoreSelection
                End Try

            Else
                functionReturnValue = False
                failMessage = "Row index " & rowIndex & " out of range 0.." & m_DataGridView.RowCount & "."
            End If

        Catch ex As Exception
            functionReturnValue = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
        End Try

        General_GenerateFailMessage(functionReturnValue, System.Reflection.MethodBase.GetCurrentMethod(), failMessage)

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Returns the top ID of the grid.
    ''' </summary>
    Public ReadOnly Property TopID() As Int32
        Get
            ' An empty grid returns 0.
            Dim returnValue As Int32 = 0
            If m_DataGridView.RowCount > 0 Then
                If m_DataGridView.Rows(0).Cells("ID") IsNot Nothing Then
                    returnValue = CInt(m_DataGridView.Rows(0).Cells("ID").Value)
                End If
            End If
            Return returnValue
        End Get
    End Property

#End Region

End Class
