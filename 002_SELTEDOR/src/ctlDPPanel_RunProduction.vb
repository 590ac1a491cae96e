' Lets the user pick an external data table for the current production definition, checks it has
' the definition's required input columns, runs the production on a background thread and then
' offers an export of the output. A selection comes from UpdateContext or from the grid's
' SelectionChanged event into HandleNewDataSelection. That method loads the source and calls
' HandleNewOutputSelection, which sets m_ProductionState from the stored output table state.
' HandleTimer does the deferred work on each tick: it refreshes the source grid, builds the input
' and output grid queries flagged QueryPending, re-reads output during a run, and starts a new run
' once an old thread has stopped. The worker Thread_RunProduction reads m_SelectedExternalData and
' m_ProductionDefinition and writes m_ProductionState, which the UI thread also writes, and
' UpdateDisplay turns that state into tab, text and button settings. InitializeResources must run
' first, since the other methods use the grid wrappers it creates.
Imports System.Threading

Imports NSLibrary.Utility
Imports NSLibrary.DataDictionary
Imports NSLibrary.FileIO
Imports NSLibrary.DataTypes

Friend Class ctlDPPanel_RunProduction
    Inherits ctlDPPanel

    Private Enum InputDisplayStateEnum
        NoDataToDisplay
        QueryPending
        Updated
        InternalError
    End Enum

    ''' <summary>
    ''' Used for both the input and the output display state fields; QueryPending tells HandleTimer
    ''' to build that grid's query on its next tick.
    ''' </summary>
    Private Enum OutputDisplayStateEnum
        NoDataToDisplay
        QueryPending
        Running
        Completed
        InternalError
    End Enum

    ''' <summary>
    ''' Run state for the whole panel. HandleNewOutputSelection sets it from the output table's
    ''' stored state, the action button and the worker thread move it through a run, and
    ''' UpdateDisplay maps each value to tabs, status text and the action button.
    ''' </summary>
    Private Enum ProductionStateEnum
        NoDataSelected
        InvalidDataSelected
        ValidDataSelected
        RunRequested_PendingStop
        RunUnderway
        RunCompleted
        InternalError
    End Enum

    Private m_GridWrapper_ExternalData As clsDPDataGridViewWrapper = Nothing           'Maintains external data source grid data 
    Private m_GridWrapper_InputData As clsDPDataGridViewWrapper = Nothing             'Maintains input data grid data
    Private m_GridWrapper_OutputData As clsDPDataGridViewWrapper = Nothing            'Maintains output data grid data
    Private m_SelectedExternalData As clsDPExternalDataSource = Nothing                 'Points to the selected data provided by the user.  We only keep one
    Private m_ProductionDefinition As clsDPProductionDefinition = Nothing               'Points to the selected production definition
    ''' <summary>
    ''' Written by both the UI thread and the production thread. The thread only moves it away from
    ''' RunUnderway, so a value the UI set in the meantime is kept.
    ''' </summary>
    Private m_ProductionState As ProductionStateEnum = ProductionStateEnum.NoDataSelected
    ''' <summary>
    ''' Typed with OutputDisplayStateEnum; the values assigned to it are NoDataToDisplay,
    ''' QueryPending, Running and Completed.
    ''' </summary>
    Private m_InputDisplayState As OutputDisplayStateEnum = OutputDisplayStateEnum.NoDataToDisplay    'Set to allow the screen to reliably tell if it is displaying for the current state
    Private m_OutputDisplayState As OutputDisplayStateEnum = OutputDisplayStateEnum.NoDataToDisplay    'Set to allow the screen to reliably tell if it is displaying for the current state
    ''' <summary>
    ''' Created on the first run and reused for later runs through Reuse. Until then it is Nothing,
    ''' which RunProductionThread_IsInUse treats as not in use.
    ''' </summary>
    Private m_ThreadController_RunProduction As clsDPThreadController = Nothing


    Public Overrides Function PanelReturnsToStack() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Builds the three grid wrappers. Only the source grid gets a query here, with a combo column
    ''' for the source type. The input and output grids start empty and get their queries from
    ''' HandleTimer once a selection exists. A failure from the base call is kept as the result, and
    ''' an exception returns False with its text in errorMessage.
    ''' </summary>
    Public Overrides Function InitializeResources(container As frmDPMain, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        InitializeResources = MyBase.InitializeResources(container, errorMessage, connection)

        Try
            Dim lstColumns As New List(Of clsNDComboColumn)
            lstColumns.Add(clsDPExternalDataSource.ComboColumnForType)
            m_GridWrapper_ExternalData = New clsDPDataGridViewWrapper(dgvExternalData, False, lstColumns)
            m_GridWrapper_ExternalData.SetQuery(clsDPExternalDataSource.QueryStringForDisplay, connection, False, False)

            m_GridWrapper_InputData = New clsDPDataGridViewWrapper(dgvInputData, False, Nothing)

            m_GridWrapper_OutputData = New clsDPDataGridViewWrapper(dgvOutputData, False, Nothing)

        Catch ex As Exception
            InitializeResources = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")
        End Try

    End Function

    Public Overrides Function ExitingCurrentPanel() As Boolean
        ' HandleCancel has no conditions of its own, so leaving the panel is always allowed.
        If Me.HandleCancel Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Function HandleCancel() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs the panel's deferred work only while the panel is visible. A failing step sets the
    ''' result to False, but the later steps still run. The combined result goes to
    ''' GenerateFailMessage at the end, and an exception also ends up there as False.
    ''' </summary>
    Public Overrides Function HandleTimer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        HandleTimer = MyBase.HandleTimer(connection)

        Try
            If PanelIsVisible() Then
                ' Re-reads the source list and keeps CurrentExternalDataSourceID selected, so rows
                ' added or changed elsewhere show up.
                If Not m_GridWrapper_ExternalData.Refresh(CurrentExternalDataSourceID, False, True, False, connection) Then HandleTimer = False

                ' HandleNewDataSelection flags the input grid, and the query is built here. The
                ' pending flag is cleared on success and on failure, so a failing query is not
                ' retried on every tick.
                If m_InputDisplayState = OutputDisplayStateEnum.QueryPending Then
                    If m_SelectedExternalData IsNot Nothing Then
                        If m_GridWrapper_InputData.SetQuery(clsDPExternalDataSource.QueryStringForDataTableDisplay(m_SelectedExternalData), connection, False, False) Then
                            m_InputDisplayState = OutputDisplayStateEnum.Running
                        Else
                            m_InputDisplayState = OutputDisplayStateEnum.Completed
                            HandleTimer = False
                        End If
                    Else
                        m_InputDisplayState = OutputDisplayStateEnum.NoDataToDisplay
                    End If
                End If

                ' After a stop was requested for an old run, the new run starts only once that
                ' thread has left. Calling the button handler again then takes its not-in-use
                ' branch, clears the output and starts the worker.
                If m_ProductionState = ProductionStateEnum.RunRequested_PendingStop Then
                    If Not RunProductionThread_IsInUse() Then
                        btnProductionAction_Click(btnProductionAction, EventArgs.Empty)
                    End If
                ElseIf (m_ProductionState = ProductionStateEnum.RunUnderway) OrElse (m_ProductionState = ProductionStateEnum.RunCompleted) Then
                    Dim strQuery As String
                    ' A new output query is built when a selection change flagged it or the grid
                    ' has no query yet. An empty query clears the grid and leaves the state
                    ' QueryPending, so the next tick tries again.
                    If (m_OutputDisplayState = OutputDisplayStateEnum.QueryPending) OrElse (m_GridWrapper_OutputData.Query = "") Then
                        strQuery = m_ProductionDefinition.OutputQuery(m_SelectedExternalData.ID, True, False, connection)
                        If strQuery <> "" Then
                            If m_GridWrapper_OutputData.SetQuery(strQuery, connection, False, False) Then
                                If m_ProductionState = ProductionStateEnum.RunCompleted Then
                                    m_OutputDisplayState = OutputDisplayStateEnum.Completed
                                Else
                                    m_OutputDisplayState = OutputDisplayStateEnum.Running
                                End If
                            Else
                                HandleTimer = False
                                m_OutputDisplayState = OutputDisplayStateEnum.InternalError
                            End If
                        Else
                            If Not m_GridWrapper_OutputData.Clear Then HandleTimer = False
                            m_OutputDisplayState = OutputDisplayStateEnum.QueryPending
                        End If
                        If Not UpdateDisplay(connection) Then HandleTimer = False
                    Else
                        ' Once the query exists, the output grid is re-read on every tick while
                        ' the run is underway, and once more after it finishes. After that the
                        ' Completed display state stops further refreshes.
                        If (m_OutputDisplayState <> OutputDisplayStateEnum.Completed) OrElse (m_ProductionState = ProductionStateEnum.RunUnderway) Then
                            If Not m_GridWrapper_OutputData.Refresh(0, False, False, False, connection) Then
                                HandleTimer = False
                                m_OutputDisplayState = OutputDisplayStateEnum.InternalError
                            End If
                            If m_ProductionState = ProductionStateEnum.RunCompleted Then
                                m_OutputDisplayState = OutputDisplayStateEnum.Completed
                                UpdateDisplay(connection)
                            Else
                                m_OutputDisplayState = OutputDisplayStateEnum.Running
                            End If
                            If Not UpdateDisplay(connection) Then HandleTimer = False
                        End If
                    End If
                Else
                    ' Outside a run the output grid is emptied on every tick. The display is
                    ' redrawn only on the tick that leaves another display state, not on every
                    ' tick.
                    If Not m_GridWrapper_OutputData.Clear Then HandleTimer = False
                    If (m_OutputDisplayState <> OutputDisplayStateEnum.NoDataToDisplay) AndAlso (Not UpdateDisplay(connection)) Then HandleTimer = False
                    m_OutputDisplayState = OutputDisplayStateEnum.NoDataToDisplay
                End If

            End If

        Catch ex As Exception
            HandleTimer = False
        End Try

        GenerateFailMessage(HandleTimer, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

    End Function

    ''' <summary>
    ''' Brings the panel in line with the shared current IDs when it is shown. The definition is
    ''' reloaded only when CurrentProductionDefinitionID differs from the loaded one, and an ID of 0
    ''' or less drops it. The source grid is refreshed before the selection is applied, so the
    ''' wanted row exists to be selected.
    ''' </summary>
    Public Overrides Function UpdateContext(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        UpdateContext = MyBase.UpdateContext(connection)

        If Me.PanelIsVisible Then
            If Not SetInfoBox(frmDPMain.InfoBoxIndexEnum.RunProduction, frmDPMain.InfoBoxLocationEnum.TopRight) Then UpdateContext = False

            If CurrentProductionDefinitionID > 0 Then
                If (m_ProductionDefinition Is Nothing) OrElse (m_ProductionDefinition.ID <> CurrentProductionDefinitionID) Then
                    m_ProductionDefinition = modDPDatabase.Database_ProductionDefinitionForID(CurrentProductionDefinitionID, connection)
                    If m_ProductionDefinition IsNot Nothing Then
                        Me.grpExternalData.Text = "Select Data to Run for: " & m_ProductionDefinition.Name

                        ' Works out the run state again for the already selected data, now against
                        ' the newly loaded definition.
                        If Not HandleNewOutputSelection(connection) Then UpdateContext = False
                    Else
                        Me.grpExternalData.Text = "Select Data to Run"
                        UpdateContext = False
                    End If
                End If
            Else
                m_ProductionDefinition = Nothing
            End If

            ' The refresh keeps CurrentExternalDataSourceID selected, so the grid shows the row
            ' last chosen on this or another panel.
            Call m_GridWrapper_ExternalData.Refresh(CurrentExternalDataSourceID, False, True, False, connection)
            If m_ProductionDefinition IsNot Nothing Then
                ' The data last run with this definition is selected in the grid. Selecting the
                ' row lets the grid's SelectionChanged handler load it.
                If m_ProductionDefinition.LastExternalDataSourceID <> 0 Then
                    HandleNewDataSelection(m_ProductionDefinition.LastExternalDataSourceID, True, False, connection)
                End If
                ' With no data last run (a definition imported from a file), the row the refresh
                ' selected while selection changes were ignored is loaded here.
                HandleNewDataSelection(m_GridWrapper_ExternalData.SelectedID, False, False, connection)
            End If
            If Not UpdateDisplay(connection) Then UpdateContext = False
        End If

    End Function

    ''' <summary>
    ''' Both add buttons open the import panel with no IDs.
    ''' </summary>
    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        Call ChangeDisplay(ctlDPPanel.PanelTypeEnum.ImportData, 0, 0, 0)
    End Sub

    Private Sub btnAdd2_Click(sender As Object, e As EventArgs) Handles btnAdd2.Click
        Call ChangeDisplay(ctlDPPanel.PanelTypeEnum.ImportData, 0, 0, 0)
    End Sub

    Private Sub btnClose_Click(sender As System.Object, e As System.EventArgs) Handles btnClose.Click
        If Me.HandleCancel Then
            ChangeDisplayOnReturn(ctlDPPanel.PanelTypeEnum.Unset, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Events raised while the wrapper changes rows itself are skipped through
    ''' IgnoreSelectionChanges. No connection is passed, so the called methods work without one.
    ''' </summary>
    Private Sub dgvExternalData_SelectionChanged(sender As Object, e As EventArgs) Handles dgvExternalData.SelectionChanged
        If Not m_GridWrapper_ExternalData.IgnoreSelectionChanges Then
            HandleNewDataSelection(m_GridWrapper_ExternalData.SelectedID, False, False)
        End If
    End Sub

    ''' <summary>
    ''' Runs, stops or exports depending on state. In RunCompleted it opens the export dialog. If an
    ''' earlier production thread is still running, it asks that thread to stop and waits in
    ''' RunRequested_PendingStop until HandleTimer calls back here. Otherwise it clears the old
    ''' output, records this source as the definition's last used data and starts the worker. A
    ''' missing definition or selection becomes InternalError.
    ''' </summary>
    Private Sub btnProductionAction_Click(sender As System.Object, e As System.EventArgs) Handles btnProductionAction.Click
        If (m_ProductionDefinition IsNot Nothing) AndAlso (m_SelectedExternalData IsNot Nothing) Then
            If (m_ProductionState = ProductionStateEnum.RunCompleted) Then
                Dim frmSelect As New frmDPExportProduction(m_ProductionDefinition, m_SelectedExternalData.ID)
                frmSelect.ShowDialog()
            Else
                If RunProductionThread_IsInUse() Then
                    Call RunProductionThread_Stop()
                    m_ProductionState = ProductionStateEnum.RunRequested_PendingStop
                Else
                    Call m_GridWrapper_OutputData.Clear()                  'Clear existing display
                    ' Stored so that UpdateContext can select this source again the next time the
                    ' definition is shown.
                    Call m_ProductionDefinition.SetLastExternalDataSourceID(m_SelectedExternalData.ID, Nothing)
                    If RunProductionThread_Start() Then
                        m_ProductionState = ProductionStateEnum.RunUnderway
                    Else
                        m_ProductionState = ProductionStateEnum.InternalError
                    End If
                End If
            End If
        Else
            m_ProductionState = ProductionStateEnum.InternalError
        End If
        UpdateDisplay()
    End Sub

    Private Sub btnDataSettings_Click(sender As Object, e As EventArgs) Handles btnDataSettings.Click
        If m_SelectedExternalData IsNot Nothing Then
            ' Hands the selected source to the data management panel through the shared current
            ' ID.
            CurrentExternalDataSourceID = m_SelectedExternalData.ID
        End If
        ChangeDisplay(ctlDPPanel.PanelTypeEnum.ManageExternalData, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Sets m_ProductionState for the current definition and selection from the stored output
    ''' table, and flags the output grid for a new query. It returns True on every path; problems
    ''' show up as state instead.
    ''' </summary>
    Public Function HandleNewOutputSelection(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        HandleNewOutputSelection = True

        If m_ProductionDefinition IsNot Nothing Then
            If m_SelectedExternalData IsNot Nothing Then
                m_OutputDisplayState = OutputDisplayStateEnum.QueryPending
                grpProductionData.SetText2("Display Updating...", Color.OrangeRed)

                ' When no output table comes back, the data is checked for the required columns
                ' instead.
                Dim pOutputTable As clsDPProductionOutput = m_ProductionDefinition.OutputTableForExternalDataSource(m_SelectedExternalData.ID, False, connection)

                If pOutputTable IsNot Nothing Then
                    If pOutputTable.State = clsDPProductionOutput.ProductionOutputStateEnum.GenerationComplete Then
                        m_ProductionState = ProductionStateEnum.RunCompleted

                    ElseIf pOutputTable.State = clsDPProductionOutput.ProductionOutputStateEnum.GenerationUnderway Then
                        ' An underway mark from this computer with no live local thread cannot be
                        ' a real run here. It is reset to GenerationHalted_RequiresRestart, which
                        ' makes the next run clear the table first. An underway mark from another
                        ' computer, or one backed by this panel's running thread, shows as
                        ' RunUnderway.
                        If (pOutputTable.ComputerID = modDPEngine.MyComputerID) AndAlso (Not RunProductionThread_IsInUse()) Then
                            m_ProductionState = ProductionStateEnum.ValidDataSelected
                            pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.GenerationHalted_RequiresRestart, connection)
                        Else
                            m_ProductionState = ProductionStateEnum.RunUnderway
                        End If
                    Else
                        m_ProductionState = ProductionStateEnum.ValidDataSelected
                    End If
                Else
                    If Me.CanUseSelectedData(connection) Then
                        m_ProductionState = ProductionStateEnum.ValidDataSelected
                    Else
                        m_ProductionState = ProductionStateEnum.InvalidDataSelected
                    End If
                End If
            Else
                m_ProductionState = ProductionStateEnum.NoDataSelected
            End If
        Else
            m_ProductionState = ProductionStateEnum.InternalError
        End If

    End Function

    ''' <summary>
    ''' Makes externalDataID the selected source. Nothing happens if that ID is already selected,
    ''' unless reloadSelection is True; choosing ID 7 while 7 is loaded does nothing. ID 0 means
    ''' nothing is selected. With updateGridSelection True, the method only selects the matching
    ''' grid row and relies on the SelectionChanged handler calling back here with False to load the
    ''' entry. With False it loads the entry directly and publishes its ID as
    ''' CurrentExternalDataSourceID.
    ''' </summary>
    Public Function HandleNewDataSelection(externalDataID As Integer,
                                           Optional updateGridSelection As Boolean = True,
                                           Optional reloadSelection As Boolean = False,
                                           Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        HandleNewDataSelection = True

        If (m_SelectedExternalData Is Nothing) OrElse (m_SelectedExternalData.ID <> externalDataID) OrElse reloadSelection Then

            If externalDataID <> 0 Then
                If updateGridSelection Then
                    ' The loop stops at the first matching row whose second cell is visible, since
                    ' the current cell must be a visible one. A match with a hidden cell is
                    ' selected, but the search goes on.
                    For Each row As DataGridViewRow In dgvExternalData.Rows
                        If row.Cells("ID").Value = externalDataID Then
                            row.Selected = True
                            If row.Cells(1).Visible Then
                                dgvExternalData.CurrentCell = row.Cells(1)
                                Exit For
                            End If
                        End If
                    Next
                Else
                    CurrentExternalDataSourceID = externalDataID
                    m_SelectedExternalData = Database_GetExternalDataSourceEntryForID(externalDataID, connection)
                End If

                ' After the grid branch this holds whatever the SelectionChanged callback loaded.
                ' After the load branch it is Nothing if the database has no entry for the ID.
                If m_SelectedExternalData IsNot Nothing Then
                    grpProductionData.Text = "Selected Data: " & m_SelectedExternalData.DisplayName
                    ' The input grid's query is left for the next HandleTimer tick.
                    m_InputDisplayState = OutputDisplayStateEnum.QueryPending
                    If Not HandleNewOutputSelection(connection) Then HandleNewDataSelection = False
                Else
                    m_InputDisplayState = OutputDisplayStateEnum.NoDataToDisplay
                    m_ProductionState = ProductionStateEnum.NoDataSelected
                    If Not m_GridWrapper_InputData.Clear Then
                        HandleNewDataSelection = False
                        m_ProductionState = ProductionStateEnum.InternalError
                    End If
                    grpProductionData.Text = "No Data Selected"
                    grpProductionData.ClearText2()
                    'Can't be adding output to something that doesn't exist
                End If
            Else
                ' Forgotten, so that the row selected next loads even if it is the same one: the
                ' grid's first showing clears its selection, then selects the row again.
                m_SelectedExternalData = Nothing
                grpProductionData.Text = "No Data Selected"
                grpProductionData.ClearText2()
                m_ProductionState = ProductionStateEnum.NoDataSelected
            End If

            ' Reached only when the selection actually changed.
            If Not UpdateDisplay(connection) Then HandleNewDataSelection = False
        End If

    End Function


#Region " Column Handling "

    ''' <summary>
    ''' Returns True when each required input column of the definition has a column in the selected
    ''' data table with the same name and a data type that the production column accepts. Having no
    ''' required columns gives True. An exception, or failing to get a connection, gives False. The
    ''' connection is closed afterwards only if this call opened it.
    ''' </summary>
    Private Function CanUseSelectedData(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        CanUseSelectedData = True

        Dim blnOpenedConnection As Boolean = False
        If g_DBAccess.OpenConnectionIfNeeded(connection, blnOpenedConnection, True, False, "CanUseSelectedData", 0) Then
            Try
                Dim ICollExternal As List(Of clsDPDatabaseAccess.ColumnInfo) = m_SelectedExternalData.DataTableColumnList(connection)

                For Each pColumn As clsDPProductionColumn In m_ProductionDefinition.InputColumns(clsDPProductionDefinition.InputColumnGroupEnum.RequiredInputsOnly, connection)
                    'purpose of function is to determine if, for .InputColumnGroupEnum.RequiredInputsOnly  all columns that are required are present in the data table
                    'if we don't find one of the required columns, then we can't run
                    'to find it, we look at each column in the two lists to find a match
                    '   if it is in the right table with the right name and right data type, we're OK
                    Dim booFound As Boolean = False
                    For Each ExtColumn As clsDPDatabaseAccess.ColumnInfo In ICollExternal
                        If (ExtColumn.m_Column_Name = pColumn.Name) Then
                            If pColumn.CanBeUsedForProductionColumnDataType(ExtColumn.m_Data_Type) Then
                                booFound = True
                                Exit For
                            End If
                        End If
                    Next
                    If Not booFound Then
                        CanUseSelectedData = False
                        'we only exit this first For loop because the second for loop has nothing else to find . . .
                        Exit For
                    End If
                Next

            Catch ex As Exception
                CanUseSelectedData = False
            Finally
                g_DBAccess.CloseConnectionIfNeeded(connection, blnOpenedConnection, True, False)
            End Try
        Else
            CanUseSelectedData = False
        End If

    End Function


#End Region

    ''' <summary>
    ''' Maps m_ProductionState to the UI. The output tab exists only in RunUnderway and
    ''' RunCompleted. The tab-count checks mean repeated calls never add or remove it twice. Returns
    ''' True on every path.
    ''' </summary>
    Private Function UpdateDisplay(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        UpdateDisplay = True

        Select Case m_ProductionState
            Case ProductionStateEnum.NoDataSelected
                grpProductionData.SetText2("No data selected.", Color.OrangeRed)
                tctProductionData.SelectTab(0)
                If tctProductionData.TabPages.Count = 2 Then tctProductionData.TabPages.Remove(tabOutputData)
                dgvOutputData.Enabled = False
                btnProductionAction.Enabled = False
                btnProductionAction.Text = "Run Data"
            Case ProductionStateEnum.InvalidDataSelected
                grpProductionData.SetText2("Selected data does not have the required columns.", Color.OrangeRed)
                tctProductionData.SelectTab(0)
                If tctProductionData.TabPages.Count = 2 Then tctProductionData.TabPages.Remove(tabOutputData)
                dgvOutputData.Enabled = False
                btnProductionAction.Enabled = False
                btnProductionAction.Text = "Run Data"
            Case ProductionStateEnum.ValidDataSelected
                grpProductionData.ClearText2()
                tctProductionData.SelectTab(0)
                If tctProductionData.TabPages.Count = 2 Then tctProductionData.TabPages.Remove(tabOutputData)
                dgvOutputData.Enabled = False
                btnProductionAction.Enabled = True
                btnProductionAction.Text = "Run Data"
            Case ProductionStateEnum.RunRequested_PendingStop
                grpProductionData.SetText2("Waiting for previous production request to terminate.", Color.OrangeRed)
                tctProductionData.SelectTab(0)
                If tctProductionData.TabPages.Count = 2 Then tctProductionData.TabPages.Remove(tabOutputData)
                dgvOutputData.Enabled = False
                btnProductionAction.Enabled = False
                btnProductionAction.Text = "Run Pending"
            Case ProductionStateEnum.RunUnderway
                ' During a run the status text follows the output display state, so a failed
                ' output query shows as a display error while the run goes on.
                Select Case m_OutputDisplayState
                    Case OutputDisplayStateEnum.QueryPending
                        grpProductionData.SetText2("Display Updating...", Color.OrangeRed)
                    Case OutputDisplayStateEnum.Running
                        grpProductionData.SetText2("Running...", Color.OrangeRed)
                    Case Else
                        grpProductionData.SetText2("Display error detected", Color.OrangeRed)
                End Select
                If tctProductionData.TabPages.Count = 1 Then tctProductionData.TabPages.Add(tabOutputData)
                tctProductionData.SelectTab(1)
                dgvOutputData.Enabled = True
                btnProductionAction.Enabled = False
                btnProductionAction.Text = "Running Data"
            Case ProductionStateEnum.RunCompleted
                grpProductionData.ClearText2()
                If tctProductionData.TabPages.Count = 1 Then tctProductionData.TabPages.Add(tabOutputData)
                tctProductionData.SelectTab(1)
                dgvOutputData.Enabled = True
                btnProductionAction.Enabled = True
                btnProductionAction.Text = "Export Data"
            ' Covers InternalError; the tabs are left as they were.
            Case Else
                grpProductionData.SetText2("Internal error detected", Color.OrangeRed)
                dgvOutputData.Enabled = False
                btnProductionAction.Enabled = False
                btnProductionAction.Text = "Run Data"
        End Select

    End Function

#Region "Production Thread Management"

    ''' <summary>
    ''' A controller that was never created counts as not in use.
    ''' </summary>
    Private Function RunProductionThread_IsInUse() As Boolean
        If m_ThreadController_RunProduction IsNot Nothing Then
            RunProductionThread_IsInUse = m_ThreadController_RunProduction.IsInUse
        Else
            RunProductionThread_IsInUse = False
        End If
    End Function

    ''' <summary>
    ''' Starts the production worker on a new thread. It fails if the previous thread is still in
    ''' use or the existing controller cannot be reused. The controller is passed as the thread
    ''' argument, so the worker reports status and checks for stop requests on the same object this
    ''' panel polls.
    ''' </summary>
    Private Function RunProductionThread_Start() As Boolean

        RunProductionThread_Start = True

        If RunProductionThread_IsInUse() Then
            'This can't be!
            RunProductionThread_Start = False
        Else
            If m_ThreadController_RunProduction Is Nothing Then
                m_ThreadController_RunProduction = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.RunProduction)
            Else
                RunProductionThread_Start = m_ThreadController_RunProduction.Reuse()
            End If

            If RunProductionThread_Start Then
                Dim thrProduction = New Thread(AddressOf Thread_RunProduction)
                thrProduction.Name = m_ThreadController_RunProduction.Name
                thrProduction.Start(m_ThreadController_RunProduction)
            End If
        End If

    End Function

    ''' <summary>
    ''' Only signals the worker and does not wait for it. The worker sees the request between rows,
    ''' and HandleTimer notices when the thread has gone.
    ''' </summary>
    Private Function RunProductionThread_Stop() As Boolean

        If m_ThreadController_RunProduction IsNot Nothing Then
            Call m_ThreadController_RunProduction.RequestStop()
        End If

        RunProductionThread_Stop = True

    End Function

    ''' <summary>
    ''' Worker thread body for one production run. booIsStopping starts True, and any failed step
    ''' sets it False with a message, so at the end True means the run finished or stopped without
    ''' error. It reads the definition and selection that the UI thread changes, copies their IDs at
    ''' the start, and ends the loop if either one changes. The output table's stored state decides
    ''' whether to clear, resume or refuse. The state is written again at the end so the next run
    ''' and HandleNewOutputSelection know where things stand.
    ''' </summary>
    Private Sub Thread_RunProduction(threadController As clsDPThreadController)

        Dim booIsStopping As Boolean = True
        Dim strErrorMessage As String = ""

        If threadController.HandleThreadEntry Then
            Try
                threadController.SetStatusText("Running Production", "", clsDPThreadController.StateEnum.Running)

                If (m_ProductionDefinition IsNot Nothing) AndAlso (Not m_SelectedExternalData Is Nothing) Then
                    ' Copied here so the loop can detect a selection or definition that the UI
                    ' thread changed.
                    Dim lngExternalDataID As Integer = m_SelectedExternalData.ID
                    Dim lngProductionDefinitionID As Integer = m_ProductionDefinition.ID
                    Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                    Dim blnOpenedConnection As Boolean = False
                    ' The thread opens its own connection rather than using one from the UI side.
                    If Database_OpenConnectionIfNeeded(connection, blnOpenedConnection, True, True, "", 0) Then
                        Try
                            Dim pOutputTable As clsDPProductionOutput = m_ProductionDefinition.OutputTableForExternalDataSource(lngExternalDataID, True, connection)
                            If pOutputTable IsNot Nothing Then
                                ' A state that matches none of these cases leaves booIsStopping
                                ' True and the run goes ahead.
                                Select Case pOutputTable.State
                                    ' The restart states empty the output table, so production
                                    ' begins again from the first input row.
                                    Case clsDPProductionOutput.ProductionOutputStateEnum.GenerationHalted_RequiresRestart, clsDPProductionOutput.ProductionOutputStateEnum.RequiresRegeneration
                                        'clear target table and go for it
                                        If g_DBAccess.ClearDatabaseTable(pOutputTable.OutputTableName, "", False, connection) Then
                                            'we're OK
                                        Else
                                            booIsStopping = False
                                            strErrorMessage = "Could not clear previous data."
                                        End If

                                    Case clsDPProductionOutput.ProductionOutputStateEnum.GenerationUnderway
                                        ' An underway mark from this computer is taken as left
                                        ' over and the run continues.
                                        If pOutputTable.ComputerID = MyComputerID() Then
                                            'Suprised at this - but we'll assume it is from a crash
                                        Else
                                            booIsStopping = False
                                            strErrorMessage = "Output table already being generated on another computer."
                                        End If

                                    Case clsDPProductionOutput.ProductionOutputStateEnum.TableCreated, clsDPProductionOutput.ProductionOutputStateEnum.GenerationHalted_CanResume, clsDPProductionOutput.ProductionOutputStateEnum.GenerationComplete
                                        'Happy to be here

                                    Case clsDPProductionOutput.ProductionOutputStateEnum.Unset
                                        booIsStopping = False
                                        strErrorMessage = "Output table state = " & pOutputTable.State
                                End Select

                            Else
                                booIsStopping = False
                                strErrorMessage = "Output table not accessible."
                            End If

                            If booIsStopping Then
                                ' An already complete table is not run again; the thread ends with
                                ' success and the table state is left untouched.
                                If pOutputTable.State <> clsDPProductionOutput.ProductionOutputStateEnum.GenerationComplete Then
                                    'we need to get ready to go!
                                    If m_ProductionDefinition.InitializeProductionRun(connection, "") Then
                                        If pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.GenerationUnderway, connection) Then
                                            Try
                                                'This is the good part . . .
                                                If pOutputTable.SetComputerID(MyComputerID, connection) Then
                                                    Dim strSQLInput As String = "SELECT * FROM " & pOutputTable.InputTableName(Nothing)
                                                    Dim rs_Input As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQLInput, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                                                    If rs_Input IsNot Nothing Then
                                                        Try
                                                            Dim strSQLOutput As String = m_ProductionDefinition.OutputQuery(lngExternalDataID, True, True, connection)
                                                            Dim rsOutputData As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strSQLOutput, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly, 30, True, False)
                                                            If rsOutputData IsNot Nothing Then
                                                                Try
                                                                    ' When resuming, the input is advanced by as many
                                                                    ' rows as the output already holds. For example,
                                                                    ' with 120 output rows, processing continues from
                                                                    ' the 121st input row. This works because
                                                                    ' TableCreated and GenerationHalted_CanResume keep
                                                                    ' the earlier output.
                                                                    If (rsOutputData.RecordCount > 0) Then
                                                                        rs_Input.Move(rsOutputData.RecordCount, 0)
                                                                    End If
                                                                    'OK - here we go
                                                                    While booIsStopping AndAlso (Not rs_Input.EOF) AndAlso (Not threadController.StopRequested(False))
                                                                        'Confirm that we're still good to run -- that nothing changed
                                                                        If (m_SelectedExternalData Is Nothing) OrElse (m_SelectedExternalData.ID <> lngExternalDataID) OrElse _
                                                                                (m_ProductionDefinition Is Nothing) OrElse (m_ProductionDefinition.ID <> lngProductionDefinitionID) Then
                                                                            ' A change made on the UI thread ends the run as a
                                                                            ' failure, so output for the old selection is not
                                                                            ' carried on under the new one.
                                                                            booIsStopping = False
                                                                            strErrorMessage = "Selection changed."
                                                                        Else
                                                                            ' Produces output for the current input row. On
                                                                            ' failure the loop ends after moving past that row.
                                                                            If Not m_ProductionDefinition.RunProductionRowFromDataSetWrappers(rs_Input, rsOutputData, connection) Then
                                                                                booIsStopping = False
                                                                                strErrorMessage = "Could not process row."
                                                                            End If
                                                                        End If
                                                                        rs_Input.MoveNext()
                                                                    End While
                                                                    ' Output rows are written in bulk after the loop,
                                                                    ' also after a stop or a row failure, so rows
                                                                    ' produced before either are kept.
                                                                    rsOutputData.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange, False, "")
                                                                Catch ex As Exception
                                                                    booIsStopping = False
                                                                    strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "output table", "")
                                                                Finally
                                                                    rsOutputData.Close()
                                                                    rsOutputData = Nothing
                                                                End Try
                                                            Else
                                                                booIsStopping = False
                                                                strErrorMessage = "Could not open output data: " & pOutputTable.OutputTableName
                                                            End If
                                                        Catch ex As Exception
                                                            booIsStopping = False
                                                            strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "input table", "")
                                                        Finally
                                                            rs_Input.Close()
                                                            rs_Input = Nothing
                                                        End Try
                                                    Else
                                                        booIsStopping = False
                                                        strErrorMessage = "Could not open input data: " & pOutputTable.InputTableName(Nothing)
                                                    End If
                                                Else
                                                    booIsStopping = False
                                                    strErrorMessage = "Could not set computer ID."
                                                End If

                                            Catch ex As Exception
                                                booIsStopping = False
                                                strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner", "")
                                            Finally
                                                ' This ending state decides the next run. Any
                                                ' failure marks the table
                                                ' GenerationHalted_RequiresRestart, so the next run
                                                ' clears it. The panel state changes only if it is
                                                ' still RunUnderway, which keeps any state the UI
                                                ' thread set in the meantime.
                                                If Not booIsStopping Then
                                                    pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.GenerationHalted_RequiresRestart, Nothing)
                                                    If m_ProductionState = ProductionStateEnum.RunUnderway Then
                                                        m_ProductionState = ProductionStateEnum.InternalError
                                                    End If
                                                Else
                                                    ' threadController.StopRequested(False) being True here means the
                                                    ' loop ended on a stop request, not at end of input.
                                                    ' With TemporalBufferSize above zero the run is
                                                    ' marked to restart from scratch rather than resume.
                                                    If threadController.StopRequested(False) Then
                                                        If m_ProductionDefinition.TemporalBufferSize > 0 Then
                                                            booIsStopping = pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.GenerationHalted_RequiresRestart, Nothing)
                                                            If m_ProductionState = ProductionStateEnum.RunUnderway Then
                                                                m_ProductionState = ProductionStateEnum.ValidDataSelected
                                                            End If
                                                        Else
                                                            'Not specifically saved, but okay to start over
                                                            booIsStopping = pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.TableCreated, Nothing)
                                                            If m_ProductionState = ProductionStateEnum.RunUnderway Then
                                                                m_ProductionState = ProductionStateEnum.ValidDataSelected
                                                            End If
                                                        End If
                                                    Else
                                                        'if we get here, then we reached Completion!
                                                        booIsStopping = pOutputTable.SetState(clsDPProductionOutput.ProductionOutputStateEnum.GenerationComplete, Nothing)
                                                        If m_ProductionState = ProductionStateEnum.RunUnderway Then
                                                            m_ProductionState = ProductionStateEnum.RunCompleted
                                                        End If
                                                    End If
                                                    If Not booIsStopping Then strErrorMessage = "Could not set ending state."
                                                End If
                                            End Try
                                        Else
                                            booIsStopping = False
                                            strErrorMessage = "Could not set state to processing underway."
                                        End If
                                    Else
                                        booIsStopping = False
                                        strErrorMessage = "Could not initialize production run."
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            booIsStopping = False
                            strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection", "")
                        Finally
                            Database_CloseConnectionIfNeeded(connection, blnOpenedConnection, True)
                        End Try
                    Else
                        booIsStopping = False
                        strErrorMessage = "Could not get connection."
                    End If

                Else
                    booIsStopping = False
                    strErrorMessage = "Definition or data not available."
                End If
            Catch ex As Exception
                booIsStopping = False
                strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
            Finally
                ' A failed thread exit turns an otherwise good run into a failure.
                If Not threadController.HandleThreadExit Then
                    If booIsStopping Then
                        booIsStopping = False
                        strErrorMessage = "HandleThreadExit failed."
                    End If
                End If
            End Try
        Else
            booIsStopping = False
            strErrorMessage = "HandleThreadEntry failed."
        End If

        ' Catches failures that happen before the inner Finally could set the state, such as a
        ' missing connection or a failed thread entry.
        If (Not booIsStopping) AndAlso (m_ProductionState = ProductionStateEnum.RunUnderway) Then
            m_ProductionState = ProductionStateEnum.InternalError
        End If

        ' A failure that happens while a stop was requested is passed to
        ' General_GenerateFailMessage as success.
        General_GenerateFailMessage(booIsStopping OrElse threadController.StopRequested(False), System.Reflection.MethodInfo.GetCurrentMethod, strErrorMessage, "")

    End Sub

#End Region

End Class
