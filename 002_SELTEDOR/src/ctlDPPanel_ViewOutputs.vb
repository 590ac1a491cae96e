Imports System.Data
Imports System.Reflection

Partial Friend Class ctlDPPanel_ViewOutputs
    Inherits ctlDPPanel

#Region "Private Member Variables"

    ''' <summary>
    ''' Keep reference to model being displayed.
    ''' </summary>
    Private m_Model As clsDPModel = Nothing

    ''' <summary>
    ''' Holds all output data.
    ''' </summary>
    Private m_DataTable As New DataTable

    ''' <summary>
    ''' Holds confusion matrix data.
    ''' </summary>
    Private m_ConfusionTable As New DataTable

    ''' <summary>
    ''' Holds scatter plot data.
    ''' </summary>
    Private m_ScatterTable As New DataTable

    ''' <summary>
    ''' Allows determination of what is displayed.
    ''' </summary>
    Private m_DataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing

    ''' <summary>
    ''' Track if selection of the allocation set (testing or setaside) has changed.
    ''' </summary>
    Private m_LastDataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All

    ''' <summary>
    ''' Track when confusion matrix may need refreshing.
    ''' </summary>
    Private m_ConfusionMatrixMayNeedRefresh As Boolean

    ''' <summary>
    ''' Track when to perform special handling on first time confusion is displayed.
    ''' </summary>
    Private m_FirstConfusionMatrixDisplayed As Boolean

    ''' <summary>
    ''' Track that the scatter plot label formatting is still pending
    ''' </summary>
    Private m_ScatterPlotFormatPending As Boolean = False

    Private m_DataRetriever As DataRetriever

    ''' <summary>
    ''' A collection of rows retrieved from the database.
    ''' </summary>
    Private m_MemoryCache As Cache
#End Region

#Region "Properties"

    Public Overrides Function PanelReturnsToStack() As Boolean
        Dim status As Boolean = True
        Return status
    End Function

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' This function allows for resources to be shared between the different
    ''' panels to improve performance.
    ''' </summary>
    ''' <param name="errorMessage">Blank if successful, otherwise contains error message.</param>
    ''' <param name="connection">The connection to make data requests against.</param>
    ''' <returns>TRUE if successful, FALSE otherwise.</returns>
    ''' <remarks>
    '''  Should be called immediately after creating panel
    ''' but before adding controls and calling InitializePanel.</remarks>
    Public Overrides Function InitializeResources(ByVal container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim status As Boolean

        status = MyBase.InitializeResources(container, errorMessage, connection)

        Try

            ' Bound here. UpdateDisplay_LoadConfusionMatrix clears and refills this same table
            ' rather than replacing it, and binds it again.
            dgvConfusionMatrix.DataSource = m_ConfusionTable

            dgvConfusionMatrix.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 8.25)
            dgvConfusionMatrix.DefaultCellStyle.Font = New Font("Segoe UI", 8.25)

            ' Initialize confusion matrix variables.
            m_ConfusionMatrixMayNeedRefresh = False
            ' With this False, the first successful confusion matrix load in UpdateContext queues
            ' one extra reload from HandleTimer.
            m_FirstConfusionMatrixDisplayed = False

        Catch ex As Exception
            status = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
        End Try

        Return status

    End Function

    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim status As Boolean

        status = MyBase.HandleTimer(connection)

        Try

            ' FormatChartLabels is tried again on each tick until it returns True.
            If m_ScatterPlotFormatPending Then
                m_ScatterPlotFormatPending = Not FormatChartLabels(chtScatterPlot)
            End If

            ' Need to see if should refresh the confusion matrix.
            If m_ConfusionMatrixMayNeedRefresh AndAlso PanelIsVisible() Then
                ' Cleared before loading, so a failed reload is reported once and not retried on
                ' every tick.
                m_ConfusionMatrixMayNeedRefresh = False
                If Not UpdateDisplay_LoadConfusionMatrix(connection) Then status = False
            End If

        Catch ex As Exception
            status = False
        End Try

        GenerateFailMessage(status, MethodBase.GetCurrentMethod())

        Return status

    End Function

    Public Overrides Sub RequestCurrentDisplayClose()
        ' Goes through the button so a requested close takes the same path as a user click.
        btnClose.PerformClick()
    End Sub

    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim status As Boolean

        Dim lastFailureReason As String = ""

        ' First call base class
        status = MyBase.UpdateContext(connection)
        ' Each later failure replaces lastFailureReason, so only the last one reaches lblStatus.
        If Not status Then lastFailureReason = "Base class failed."

        Try
            If PanelIsVisible() Then
                ' A positive experiment ID shows the Testing set. Otherwise the SetAside set is
                ' shown.
                If CurrentExperimentID > 0 Then
                    m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing

                    If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ViewOutputs_Experiment, frmDPMain.InfoBoxLocationEnum.TopRight) Then
                        status = False
                        lastFailureReason = "Experiment info failed."
                    End If

                Else
                    m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside

                    If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.ViewOutputs_Project, frmDPMain.InfoBoxLocationEnum.TopRight) Then
                        status = False
                        lastFailureReason = "Project info failed."
                    End If

                End If

                ' Handle new model
                If CurrentModelID > 0 Then

                    ' Reloads only for a new model or a changed allocation set.
                    ' m_LastDataAllocationSet is saved only after a model has loaded.
                    If m_Model Is Nothing OrElse m_Model.ID <> CurrentModelID OrElse m_DataAllocationSet <> m_LastDataAllocationSet Then

                        ' A lookup that returns Nothing skips everything below and leaves m_Model
                        ' as Nothing, so the next call tries again.
                        m_Model = Database_ModelForModelID(CurrentModelID, connection)

                        If Not m_Model Is Nothing Then

                            ' Display output table with scroll bars
                            grpOutputSheet.Text = m_Model.DisplayName & ", Desired Output, and Associated Inputs"

                            ' In case this is a classification model, set appropriate heading, and display confusion matrix.
                            ' Otherwise display a simple x-y plot of the desired versus modeled output.
                            If m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.SetAside AndAlso m_Model.ProjectAllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
                                ' A failure later in this call replaces this note with red error
                                ' text.
                                lblStatus.Visible = True
                                lblStatus.ForeColor = Color.Blue
                                lblStatus.Text = "Note: These results are for a composite Leave-N-Out model. They will be different from the production model for the same data."
                            Else
                                lblStatus.Visible = False
                            End If

                            ' Initialize data access
                            If Not m_Model.Storage_InitializeDataAccess(True, connection) Then
                                status = False
                                lastFailureReason = "Initialize data access failed."
                            End If

                            ' Loading continues even when data access initialisation failed.
                            ' Status is already False for the message at the end.
                            m_DataRetriever = New DataRetriever(m_Model.Data.RecallQuery(m_DataAllocationSet, True, True, True, True, True, , connection))
                            If g_DBAccess.QueryHasData(m_DataRetriever.Query, connection) Then

                                ' The m_DataRetriever can deal with an invalid query, so we check to make sure the query got columns successfully.
                                If m_DataRetriever.Columns(connection) IsNot Nothing Then

                                    ' Pages hold 50 rows. The constructor loads rows 0 to 99 at
                                    ' once and sets the page size shared by every Cache.
                                    m_MemoryCache = New Cache(m_DataRetriever, 50, connection)
                                    ' Rows and columns are rebuilt because each model can return a
                                    ' different column set.
                                    dgvOutputValues.Rows.Clear()
                                    dgvOutputValues.Columns.Clear()
                                    dgvOutputValues.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 8.25)
                                    dgvOutputValues.DefaultCellStyle.Font = New Font("Segoe UI", 8.25)
                                    ' Page queries keep the same select list as this schema query,
                                    ' so grid column indexes match the columns of each cached page
                                    ' table.
                                    For Each dataColumn As DataColumn In m_DataRetriever.Columns(connection)
                                        dgvOutputValues.Columns.Add(dataColumn.ColumnName, dataColumn.ColumnName)
                                    Next

                                    ' -1 means the count could not be worked out.
                                    Dim rowCount As Integer = m_DataRetriever.RowCount(connection)
                                    If rowCount >= 0 Then
                                        ' In virtual mode the grid stores no values. This count
                                        ' makes it ask dgvOutputValues_CellValueNeeded for each
                                        ' displayed cell.
                                        dgvOutputValues.RowCount = rowCount
                                    Else
                                        status = False
                                        lastFailureReason = "Cound not get retriever row count."
                                    End If
                                    dgvOutputValues.Invalidate()

                                Else
                                    status = False
                                    lastFailureReason = "Could not access retriever columns."
                                End If

                            Else
                                status = False
                                lastFailureReason = "Data is no longer available."
                            End If

                            ' From here down, only for classification projects.
                            If m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification Then

                                ' Display confusion matrix
                                grpOutputChart.Text = "Data Visualization: Confusion Matrix"
                                grpOutputChart.Text2 = "Columns=Desired"
                                dgvConfusionMatrix.Visible = True
                                chtScatterPlot.Visible = False

                                ' Update the confusion matrix display.
                                If Not UpdateDisplay_LoadConfusionMatrix(connection) Then
                                    status = False
                                    lastFailureReason = "Load confusion matrix failed."
                                Else

                                    ' Table has been created, Run this code only once
                                    If m_FirstConfusionMatrixDisplayed = False Then
                                        ' The first successful load also asks HandleTimer for one
                                        ' more load, done once the panel is visible.
                                        m_ConfusionMatrixMayNeedRefresh = True
                                        m_FirstConfusionMatrixDisplayed = True
                                    End If
                                End If
                            Else
                                ' In case this is NOT a classification model, set appropriate heading, and display scatter plot.

                                ' Display scatter plot
                                grpOutputChart.Text = "Data Visualization: Scatter Plot"
                                grpOutputChart.Text2 = "X-Axis=Desired"
                                dgvConfusionMatrix.Visible = False
                                chtScatterPlot.Visible = True


                                ' Plot union of training and test sets
                                m_ScatterTable = g_DBAccess.GetDataTable(m_Model.Data.RecallQuery(m_DataAllocationSet, False, True, True, False, False, , connection), connection)

                                ' Set data source for scatter plot
                                chtScatterPlot.Series(0).XValueMember = m_Model.Data.DesiredColumns(0).ColumnName
                                ' Only the first desired column and the first output column are
                                ' plotted.
                                chtScatterPlot.Series(0).YValueMembers = m_Model.Data.OutputColumns(0).ColumnName
                                chtScatterPlot.DataSource = m_ScatterTable
                                chtScatterPlot.DataBind()

                                ' Label formatting is left to HandleTimer, which retries until it
                                ' succeeds.
                                m_ScatterPlotFormatPending = True

                            End If

                            ' Save data allocation set, so will know when it changes.
                            m_LastDataAllocationSet = m_DataAllocationSet

                        End If
                    End If

                ElseIf Not m_Model Is Nothing Then
                    ' No model is selected, so the reference is dropped and selecting one later
                    ' forces a reload.
                    m_Model = Nothing

                End If

            Else
                ' While hidden, references are released. The next visible update reloads because
                ' m_Model is Nothing.
                m_Model = Nothing
                m_DataTable = Nothing
                m_ScatterTable = Nothing

            End If
        Catch ex As Exception
            status = False
            lastFailureReason = "Exception: " & ex.Message
        End Try

        ' Failure text replaces any note set earlier in this call.
        If Not status Then
            lblStatus.Visible = True
            lblStatus.ForeColor = Color.Red
            lblStatus.Text = "A problem occurred updating the display: " & lastFailureReason
        End If

        Return status

    End Function
#End Region

#Region "Event Handlers"

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ChangeDisplayOnReturn(PanelTypeEnum.Unset, 0, 0)
    End Sub

    Private Sub dgvOutputValues_CellValueNeeded(ByVal sender As Object, _
                                                ByVal e As DataGridViewCellValueEventArgs) _
                                                Handles dgvOutputValues.CellValueNeeded
        Try
            ' Runs for every displayed cell. If m_MemoryCache has not been built yet, or the
            ' lookup throws, the cell shows blank.
            e.Value = m_MemoryCache.RetrieveElement(e.RowIndex, e.ColumnIndex)
        Catch ex As Exception
            e.Value = ""
        End Try
    End Sub

    ''' <summary>
    ''' Create the confusion matrix. Should only be done if is NOT a regression problem.
    ''' Should only happen after a new project is loaded, or the data allocation or
    ''' model has changed.
    ''' </summary>
    Private Function UpdateDisplay_LoadConfusionMatrix(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim status As Boolean = True

        Try
            ' Clear old data. The grid is bound again once the columns are rebuilt: Mono's grid
            ' makes no columns for columns added to a table it is already bound to.
            dgvConfusionMatrix.DataSource = Nothing
            m_ConfusionTable.Clear()
            ' Columns are rebuilt because the number of classes can change between models.
            m_ConfusionTable.Columns.Clear()

            ' Configure colors
            dgvConfusionMatrix.DefaultCellStyle.ForeColor = SystemColors.ControlText
            ' Selection colours match the normal colours, so selecting a row does not hide the
            ' shading.
            dgvConfusionMatrix.DefaultCellStyle.SelectionForeColor = dgvConfusionMatrix.DefaultCellStyle.ForeColor
            dgvConfusionMatrix.DefaultCellStyle.SelectionBackColor = dgvConfusionMatrix.DefaultCellStyle.BackColor

            ' Get column headings, with blank in top left corner
            Dim newColumn As New DataColumn
            newColumn.DataType = System.Type.GetType("System.String")
            ' This is the blank header over the row-label column. DataTable column names must be
            ' unique, so a class label repeating another label or " " throws and the load returns
            ' False.
            newColumn.ColumnName = " "
            m_ConfusionTable.Columns.Add(newColumn)
            For i As Integer = 0 To m_Model.NumberOfClasses - 1
                newColumn = New DataColumn
                newColumn.DataType = System.Type.GetType("System.Double")
                newColumn.ColumnName = m_Model.ConfusionMatrixLabel(i, True, connection)
                m_ConfusionTable.Columns.Add(newColumn)
            Next i
            dgvConfusionMatrix.DataSource = m_ConfusionTable

            ' Turn off sorting for this table
            For Each col As DataGridViewColumn In dgvConfusionMatrix.Columns
                ' Sorting is disabled so the rows keep class order and the diagonal stays on the
                ' diagonal.
                col.SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' Get row headings and initialize to zero.
            Dim numOccurances As Long = 0
            Dim numOnDiagonal As Long = 0
            ' numTotal(c) sums grid column c + 1, all counts for first statistics index c.
            Dim numTotal() As Long = New Long(m_Model.NumberOfClasses - 1) {}
            For i As Integer = 0 To m_Model.NumberOfClasses - 1
                numTotal(i) = 0
            Next i
            Dim newRow As DataRow
            For row As Integer = 0 To m_Model.NumberOfClasses - 1
                newRow = m_ConfusionTable.NewRow
                newRow.Item(0) = m_Model.ConfusionMatrixLabel(row, False, connection)
                For col As Integer = 0 To m_Model.NumberOfClasses - 1
                    ' Increment one column for the dataset counts at the left.
                    newRow.Item(col + 1) = m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, col, row)
                    numTotal(col) = numTotal(col) + m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, col, row)
                    numOccurances = numOccurances + m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, col, row)
                    ' Track the number of correctly identified
                    If row = col Then
                        numOnDiagonal = numOnDiagonal + m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, col, row)
                    End If

                Next col
                m_ConfusionTable.Rows.Add(newRow)
            Next row

            ' Auto resize model columns to fit the data. Not sure how to just include the entries in the grid otherwise.
            dgvConfusionMatrix.AutoResizeColumns()

            ' Update shading and font color
            Dim newColor As Color = Color.White
            ' In this loop "row" is the first statistics index, which is the grid column, and
            ' "col" is the grid row. Item takes the column index first, so Item(row + 1, col) is
            ' the cell filled above with Statistics_ConfusionMatrix(set, row, col).
            For row As Integer = 0 To m_Model.NumberOfClasses - 1
                For col As Integer = 0 To m_Model.NumberOfClasses - 1
                    ' A column with no samples has no percentage and is shown light grey.
                    If numTotal(row) > 0 Then
                        ' This is the percent of the column total, 0 to 100. Example: 30 of a
                        ' column total of 40 on the diagonal gives 75 and colour (180, 236, 180),
                        ' while 8 of 40 off the diagonal gives 20 and colour (250, 235, 235).
                        ' Every component stays between 155 and 255.
                        Dim percentAmount As Double = CType(m_Model.Statistics_ConfusionMatrix(m_DataAllocationSet, row, col, connection), Double) / CType(numTotal(row), Double) * 100
                        If col = row Then
                            ' Make correct answers GREEN.
                            newColor = Color.FromArgb(CType(255 - percentAmount, Integer), CType(255 - percentAmount / 4, Integer), CType(255 - percentAmount, Integer))
                        Else
                            ' Make incorrect answers RED.
                            newColor = Color.FromArgb(CType(255 - percentAmount / 4, Integer), CType(255 - percentAmount, Integer), CType(255 - percentAmount, Integer))
                        End If
                        dgvConfusionMatrix.Item(row + 1, col).Style.BackColor = newColor
                    Else
                        dgvConfusionMatrix.Item(row + 1, col).Style.BackColor = Color.LightGray
                    End If

                    ' Set highlighted cells to same as base color.
                    dgvConfusionMatrix.Item(row + 1, col).Style.SelectionBackColor = dgvConfusionMatrix.Item(row + 1, col).Style.BackColor
                    dgvConfusionMatrix.Item(row + 1, col).Style.SelectionForeColor = dgvConfusionMatrix.Item(row + 1, col).Style.ForeColor

                Next col
            Next row

            ' Column 0 holds the class labels. Its selection colours are matched as well.
            For col As Integer = 0 To m_Model.NumberOfClasses - 1
                ' Don't highlight heading column
                dgvConfusionMatrix.Item(0, col).Style.SelectionBackColor = dgvConfusionMatrix.Item(0, col).Style.BackColor
                dgvConfusionMatrix.Item(0, col).Style.SelectionForeColor = dgvConfusionMatrix.Item(0, col).Style.ForeColor
            Next col

        Catch ex As Exception
            ' Any exception returns False with no further detail. Cells styled before it keep
            ' their colours.
            status = False
        End Try

        Return status

    End Function
#End Region

#Region "Private Class"

    ''' <summary>
    ''' This class allows any class to define a mechanism for retrieving pages of data. In this way we can
    ''' abstract the actual SQL statement used to load the data. This allows the form to minimize the amount
    ''' of data held in memory, since it can then dispose and the reload from the database server on demand.
    ''' </summary>
    Public Class DataRetriever
        Implements IDataPageRetriever

        Private m_Query As String
        ''' <summary>
        ''' -1 marks a count not yet worked out. A failed attempt also leaves -1, so it is tried
        ''' again on the next read.
        ''' </summary>
        Private m_RowCountValue As Integer = -1
        Private m_ColumnsValue As DataColumnCollection = Nothing

        Public Sub New(ByVal query As String)
            m_Query = query
        End Sub

        Public ReadOnly Property Columns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As DataColumnCollection
            Get
                Try
                    ' The full query runs once, only to learn its columns. A failure leaves
                    ' Nothing and is retried on the next read.
                    If m_ColumnsValue Is Nothing Then
                        Dim dataTable As DataTable = g_DBAccess.GetDataTable(m_Query, connection)
                        m_ColumnsValue = dataTable.Columns
                    End If
                Catch ex As Exception
                    m_ColumnsValue = Nothing
                End Try
                Return m_ColumnsValue
            End Get
        End Property

        Public ReadOnly Property Query() As String
            Get
                Return m_Query
            End Get
        End Property

        ''' <summary>
        ''' Tracks total row count available.
        ''' </summary>
        Public ReadOnly Property RowCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
            Get
                Try
                    If m_RowCountValue = -1 Then
                        ' The count comes from the row ID range in the query text: the value after
                        ' the last ">= " up to " AND ", and the value after the first "<= " up to
                        ' " ORDER ". Example: ">= 101 AND" with "<= 150 ORDER" gives 150 - 101 + 1
                        ' = 50 rows.
                        Dim startIndex As Integer = m_Query.LastIndexOf(">= ")
                        If startIndex > -1 Then
                            Dim endIndex As Integer = m_Query.IndexOf(" AND ", startIndex)
                            Dim startRowID As Integer = CInt(m_Query.Substring(startIndex + 3, endIndex - startIndex - 3))
                            Dim endRowID As Integer
                            startIndex = m_Query.IndexOf("<= ")
                            endIndex = m_Query.IndexOf(" ORDER ", startIndex)
                            endRowID = CInt(m_Query.Substring(startIndex + 3, endIndex - startIndex - 3))
                            m_RowCountValue = endRowID - startRowID + 1
                        ElseIf Not g_DBAccess Is Nothing Then
                            m_RowCountValue = CInt(g_DBAccess.CountForSelectQuery(m_Query, connection))
                        Else
                            m_RowCountValue = -1
                        End If
                    End If
                Catch ex As Exception
                    m_RowCountValue = -1
                End Try
                Return m_RowCountValue
            End Get
        End Property

        Public Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, _
                                         ByVal rowsPerPage As Integer, _
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As System.Data.DataTable _
               Implements IDataPageRetriever.SupplyPageOfData
            Try
                ' Check for missing query.
                If m_Query = "" Then Return Nothing

                ' Change the query filter to match the given page boundaries.
                Dim sqlStatement As String = "SELECT TOP " & rowsPerPage & " " & m_Query.Substring(7)
                Dim insertIndex, oldIndex, newIndex As Integer
                oldIndex = 0
                ' Only a query containing " WHERE " is paged. Any other query returns Nothing.
                insertIndex = sqlStatement.IndexOf(" WHERE ")
                If insertIndex > -1 Then
                    ' The lower row ID bound is moved forward by the page start. Example: ">= 101
                    ' AND" with lowerPageBoundary 50 and 50 rows per page gives "SELECT TOP 50 ...
                    ' >= 151 AND ...". Like RowCount, this treats row IDs as consecutive from the
                    ' first bound.
                    newIndex = sqlStatement.IndexOf(">= ", insertIndex)
                    If newIndex > -1 Then
                        Dim tempIndex As Integer = sqlStatement.IndexOf(" AND ", newIndex)
                        oldIndex = CInt(sqlStatement.Substring(newIndex + 3, tempIndex - newIndex - 3))
                        sqlStatement = sqlStatement.Substring(0, newIndex + 3) & _
                                       (oldIndex + lowerPageBoundary) & _
                                       sqlStatement.Substring(tempIndex)
                    Else
                        ' No lower row ID bound to move, so read up to the end of the page and
                        ' drop the rows before the page start.
                        sqlStatement = "SELECT TOP " & (lowerPageBoundary + rowsPerPage) & " " & m_Query.Substring(7)
                        Dim pageTable As DataTable = g_DBAccess.GetDataTable(sqlStatement, connection)
                        If pageTable IsNot Nothing Then
                            For i As Integer = Math.Min(lowerPageBoundary, pageTable.Rows.Count) - 1 To 0 Step -1
                                pageTable.Rows.RemoveAt(i)
                            Next i
                        End If
                        Return pageTable
                    End If

                    ' Load the data.
                    Return g_DBAccess.GetDataTable(sqlStatement, connection)

                Else
                    Return Nothing
                End If

            Catch ex As Exception
                General_GenerateExceptionMessage(ex, MethodBase.GetCurrentMethod)
                Return Nothing
            End Try
        End Function

    End Class

    ''' <summary>
    ''' This class stores a minimal number of table rows in memory, allowing the form to control the call backs in DataGridView.
    ''' </summary>
    Partial Public Class Cache

        ''' <summary>
        ''' Shared: constructing any Cache changes the page size for every Cache and for every
        ''' DataPage boundary calculation.
        ''' </summary>
        Private Shared rowsPerPageValue As Integer

        ''' <summary>
        ''' Adapter to load pages of data.
        ''' </summary>
        Private cachePages As DataPage()

        ''' <summary>
        ''' Reports data pages to the memory cache. This is here to seperate the SQL statement from the actual form
        ''' and the memory cache.
        ''' </summary>
        ''' <remarks>The interface allows the form to supply the data in any form, so we can define it within a couple lines
        ''' compared to building a class specifically to handle the first list of items.</remarks>
        Private dataSupply As IDataPageRetriever

#Region "Data Page - Nested Struct"
        ''' <summary>
        ''' A page holds one table and the row index range it covers. The range always spans a full
        ''' page, even when the table holds fewer rows.
        ''' </summary>
        Public Structure DataPage
            Public table As DataTable

            Private lowestIndexValue As Integer

            Private highestIndexValue As Integer

            Public Sub New(ByVal table As DataTable, _
                           ByVal rowIndex As Integer)
                Try
                    Me.table = table
                    ' Boundaries use the shared page size current at construction. Exceptions here
                    ' are swallowed.
                    lowestIndexValue = MapToLowerBoundary(rowIndex)
                    highestIndexValue = MapToUpperBoundary(rowIndex)
                Catch ex As Exception

                End Try

            End Sub

            Public ReadOnly Property LowestIndex() As Integer
                Get
                    Return lowestIndexValue
                End Get
            End Property

            Public ReadOnly Property HighestIndex() As Integer
                Get
                    Return highestIndexValue
                End Get
            End Property

            ''' <summary>
            ''' Example with 50 rows per page: row 137 maps to 100. A page size of zero or less maps
            ''' every row to 0.
            ''' </summary>
            Public Shared Function MapToLowerBoundary(ByVal rowIndex As Integer) As Integer
                Dim pageStartIndex As Integer = 0
                If rowsPerPageValue > 0 Then
                    pageStartIndex = (rowIndex \ rowsPerPageValue) * rowsPerPageValue
                End If
                Return pageStartIndex
            End Function

            Private Shared Function MapToUpperBoundary(ByVal rowIndex As Integer) As Integer
                Dim pageEndIndex As Integer = 0
                If rowsPerPageValue > 0 Then
                    ' Example with 50 rows per page: row 137 maps to 149.
                    pageEndIndex = MapToLowerBoundary(rowIndex) + rowsPerPageValue - 1
                End If
                Return pageEndIndex
            End Function

        End Structure
#End Region

#Region "Public Methods"

        Public Sub New(ByVal dataSupplier As IDataPageRetriever, _
                             ByVal rowsPerPage As Integer, _
                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
            Try
                Me.dataSupply = dataSupplier
                ' Must be set before LoadFirstTwoPages, which computes page bounds from it.
                rowsPerPageValue = rowsPerPage
                LoadFirstTwoPages(connection)
            Catch ex As Exception
            End Try
        End Sub

        Public Function RetrieveElement(ByVal rowIndex As Integer, _
                                        ByVal columnIndex As Integer, _
                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
            Dim pageElement As String = Nothing
            Dim element As String = ""
            ' Any exception returns an empty string rather than reaching the grid.
            Try
                If IfPageCached_ThenSetElement(rowIndex, columnIndex, pageElement) Then
                    element = pageElement
                Else
                    element = RetrieveData_CacheIt_ThenReturnElement(rowIndex, _
                                                                     columnIndex, _
                                                                     connection)
                End If
            Catch ex As Exception
            End Try
            Return element
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' If the row is held in one of the cached pages, return its element.
        ''' </summary>
        ''' <param name="rowIndex">row to look up</param>
        ''' <param name="columnIndex">column to look up</param>
        ''' <param name="element">set to the cached element when found</param>
        ''' <returns>TRUE if the element was found in the cache.</returns>
        Private Function IfPageCached_ThenSetElement(ByVal rowIndex As Integer, _
                                                     ByVal columnIndex As Integer, _
                                                     ByRef element As String) As Boolean
            Dim isCached As Boolean = False
            Try
                If IsRowCachedInPage(0, rowIndex) Then
                    ' Pages start at multiples of rowsPerPageValue, so the remainder is the row's
                    ' position in its page. Example: row 137 with 50 per page is row 37 of the
                    ' page starting at 100. A row past the end of a short page throws here and
                    ' counts as not cached.
                    element = cachePages(0).table.Rows(rowIndex Mod rowsPerPageValue).Item(columnIndex).ToString()
                    isCached = True
                ElseIf IsRowCachedInPage(1, rowIndex) Then
                    element = cachePages(1).table.Rows(rowIndex Mod rowsPerPageValue).Item(columnIndex).ToString()
                    isCached = True
                End If
            Catch ex As Exception
            End Try
            Return isCached
        End Function

        ''' <summary>
        ''' Loads the page that holds the row, puts it in place of the cached page farther from
        ''' the row, and returns the element from it. A row past the end of the data throws, which
        ''' RetrieveElement turns into an empty string.
        ''' </summary>
        Private Function RetrieveData_CacheIt_ThenReturnElement(ByVal rowIndex As Integer, _
                                                                ByVal columnIndex As Integer, _
                                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
            Dim table As DataTable = dataSupply.SupplyPageOfData(DataPage.MapToLowerBoundary(rowIndex), _
                                                                 rowsPerPageValue, _
                                                                 connection)
            cachePages(GetIndexToUnusedPage(rowIndex)) = New DataPage(table, rowIndex)

            Return table.Rows(rowIndex Mod rowsPerPageValue).Item(columnIndex).ToString()
        End Function

        Private Sub LoadFirstTwoPages(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
            Try
                ' The two pages cover rows 0 to 2 × rowsPerPageValue - 1, for example 0 to 99 for
                ' 50 per page.
                cachePages = New DataPage() {New DataPage(dataSupply.SupplyPageOfData(DataPage.MapToLowerBoundary(0), _
                                                                                      rowsPerPageValue, _
                                                                                      connection), _
                                                          0), _
                                             New DataPage(dataSupply.SupplyPageOfData(DataPage.MapToLowerBoundary(rowsPerPageValue), _
                                                                                      rowsPerPageValue, _
                                                                                      connection), _
                                                          rowsPerPageValue)}
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Determine which cached page lies farther from the given row, so that it can be replaced.
        ''' </summary>
        Private Function GetIndexToUnusedPage(ByVal rowIndex As Integer) As Integer
            Dim pageToUnload As Integer = 0
            Try
                ' Returns the page farther from rowIndex. Example: with pages 0–49 and 50–99 and
                ' row 230, the distances are 181 and 131, so page 0 is replaced. Returns 0 if
                ' anything throws.
                If rowIndex > cachePages(0).HighestIndex AndAlso _
                   rowIndex > cachePages(1).HighestIndex Then
                    Dim newHighDistToPage0 As Integer = rowIndex - cachePages(0).HighestIndex
                    Dim newHighDistToPage1 As Integer = rowIndex - cachePages(1).HighestIndex
                    If newHighDistToPage0 < newHighDistToPage1 Then
                        pageToUnload = 1
                    End If

                Else
                    Dim newLowDistToPage0 As Integer = cachePages(0).LowestIndex - rowIndex
                    Dim newLowDistToPage1 As Integer = cachePages(1).LowestIndex - rowIndex
                    If newLowDistToPage0 < newLowDistToPage1 Then
                        pageToUnload = 1
                    End If

                End If
            Catch ex As Exception
            End Try
            Return pageToUnload
        End Function

        ''' <summary>
        ''' Given a row index, is the row in the memory page?
        ''' </summary>
        ''' <param name="rowIndex">row to check for</param>
        Private Function IsRowCachedInPage(ByVal pageNumber As Integer, _
                                           ByVal rowIndex As Integer) As Boolean
            ' Both bounds are inclusive.
            If rowIndex > cachePages(pageNumber).HighestIndex OrElse _
                rowIndex < cachePages(pageNumber).LowestIndex Then
                Return False
            Else
                Return True
            End If
        End Function

#End Region
    End Class

#Region "IDataPageRetriever - Nested Interface"
    ''' <summary>
    ''' Cache asks for pages whose lowerPageBoundary is a multiple of rowsPerPage. DataRetriever
    ''' returns Nothing when it cannot build or run the page query.
    ''' </summary>
    Public Interface IDataPageRetriever

        Function SupplyPageOfData(ByVal lowerPageBoundary As Integer, _
                                  ByVal rowsPerPage As Integer, _
                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As System.Data.DataTable

    End Interface
#End Region

#End Region

End Class
