' Computes the row, missing-value and outlier counts for the panel's cleaning section on a
' background thread, and refreshes the controls from them. The raw column list in
' m_RawProjectColumns is guarded by m_Semaphore_RawProjectData. The two loaders rebuild it and
' stamp m_RawProjectDataLastUpdate, and RawProjectColumnsLoop steps a LoopState through it,
' restarting when that stamp is newer than the pass's start. RequestUpdateStatistics either starts
' Thread_UpdateStatistics or, if one is running, asks it to stop. The worker runs UpdateStatistics
' and then sets m_State to StatisticsReady, which the next UpdateStatisticsDisplay call turns into
' StatisticsDisplayed while refreshing the dependent controls.
Imports System.Threading

Partial Class ctlDPPanel_CreateProject
    Inherits ctlDPPanel

    ''' <summary>
    ''' NumberOfTabs is the count of real tabs, one past the last index, so it has to stay last and
    ''' take the next number when a tab is added.
    ''' </summary>
    Public Enum TabEnum
        ProjectSettings = 0
        DataSettings = 1
        NumberOfTabs = 2
    End Enum

    ''' <summary>
    ''' States of a LoopState driven by RawProjectColumnsLoop: Start and ExitAndRestart both make
    ''' the next call begin at index 0, Active advances one column per call, and Completed or
    ''' ExitAndAbort make every further call return False.
    ''' </summary>
    Public Enum LoopStateEnum
        Start
        Active
        Completed
        ExitAndRestart
        ExitAndAbort
    End Enum

    Private Enum CleaningSectionStateEnum
        Collapsed
        Expand_Nulls
        Expand_Outliers
    End Enum

    ''' <summary>
    ''' Order matters: UpdateStatisticsDisplay compares m_State with GeneratingProject using &gt;,
    ''' so every state listed after GeneratingProject lets the counts be shown.
    ''' </summary>
    Private Enum ProjectStateEnum
        NoDataSelected
        GeneratingProject
        UpdatingStatisticsPendingStop
        UpdatingStatistics
        StatisticsReady
        StatisticsDisplayed
        ProjectSubmitted
        InternalError
    End Enum


    ''' <summary>
    ''' Cursor for one pass over m_RawProjectColumns; m_Column carries the current column out of
    ''' each call, and m_StartTime is compared with m_RawProjectDataLastUpdate to detect a rebuild
    ''' during the pass.
    ''' </summary>
    Public Class LoopState
        Public m_LoopState As LoopStateEnum
        Public m_Index As Integer
        Public m_StartTime As DateTime
        Public m_Column As clsDPProjectColumn

        Public Sub New()
            Me.Clear()
        End Sub

        Public Sub Clear()
            m_LoopState = LoopStateEnum.Start
            m_Index = 0
            m_StartTime = Now
            m_Column = Nothing
        End Sub
    End Class

    'Update Statistics Thread

    'Raw Project Data

    'Update Statistics Thread

    Private Function RawProjectColumnsLoop(ByRef state As LoopState) As Boolean
        ' Advances state by one column and returns True while m_Column may hold the next column.
        ' With three columns, the call from Start sets index 0, the next two give 1 and 2, and the
        ' fourth finds 3 >= Count, sets Completed and returns False. If the semaphore isn't taken,
        ' True comes back with m_Column Nothing, which is why callers test m_Column before use.
        Dim success As Boolean = True

        If state Is Nothing Then
            success = False
        Else
            ' Cleared first so every False return, and the semaphore-miss case, leaves no column
            ' from an earlier step behind.
            state.m_Column = Nothing
            If state.m_LoopState = LoopStateEnum.Completed OrElse state.m_LoopState = LoopStateEnum.ExitAndAbort Then
                success = False
            Else
                If state.m_LoopState = LoopStateEnum.Start OrElse state.m_LoopState = LoopStateEnum.ExitAndRestart Then
                    state.m_Index = 0
                    state.m_LoopState = LoopStateEnum.Active
                    state.m_StartTime = Now
                ElseIf state.m_StartTime < m_RawProjectDataLastUpdate Then
                    state.m_LoopState = LoopStateEnum.ExitAndRestart
                    success = False
                Else
                    state.m_Index += 1
                End If

                If success AndAlso m_Semaphore_RawProjectData.WaitOne("Loop", False) Then
                    Try
                        ' Nothing here means the list was cleared by UpdateRawProjectTableAndData
                        ' and not rebuilt, which a restart can't cure, hence ExitAndAbort.
                        If m_RawProjectColumns Is Nothing Then
                            success = False
                            state.m_LoopState = LoopStateEnum.ExitAndAbort
                        ElseIf state.m_Index >= m_RawProjectColumns.Count Then
                            success = False
                            state.m_LoopState = LoopStateEnum.Completed
                        Else
                            state.m_Column = m_RawProjectColumns(state.m_Index)
                        End If
                    Catch ex As Exception
                        success = False
                        state.m_LoopState = LoopStateEnum.ExitAndAbort
                    Finally
                        m_Semaphore_RawProjectData.Release()
                    End Try
                End If
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Refills m_RawProjectColumns from the stored column rows of m_RawProjectDataTable under the
    ''' shared semaphore, reusing the list object when it exists. Returns False when the semaphore
    ''' isn't taken, the query string is empty, no data set comes back or reading a row throws; rows
    ''' read before a throw stay in the list.
    ''' </summary>
    Private Function ReloadRawProjectData() As Boolean
        Dim success As Boolean = True

        If m_Semaphore_RawProjectData.WaitOne("Reload", False) Then
            Try
                If m_RawProjectColumns Is Nothing Then
                    m_RawProjectColumns = New List(Of clsDPProjectColumn)
                Else
                    m_RawProjectColumns.Clear()
                End If

                Dim query As String = clsDPProjectColumn.QueryStringForProjectDataTableID(CInt(m_RawProjectDataTable.ID), clsDPProjectColumn.UsageTypeEnum.Unset)
                If query <> "" Then
                    Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataSet IsNot Nothing Then
                        Try
                            Do While Not dataSet.EOF() AndAlso success
                                m_RawProjectColumns.Add(New clsDPProjectColumn(dataSet))
                                dataSet.MoveNext()
                            Loop
                        Catch ex As Exception
                            success = False
                        Finally
                            ' Closed in Finally so a read error still closes the data set before
                            ' the semaphore is released.
                            dataSet.Close()
                            dataSet = Nothing
                        End Try
                    Else
                        success = False
                    End If
                Else
                    success = False
                End If

                ' Stamped after any rebuild attempt that doesn't throw, failed or not, so any
                ' active column pass restarts on its next step.
                m_RawProjectDataLastUpdate = Now
            Catch ex As Exception
                success = False
            Finally
                m_Semaphore_RawProjectData.Release()
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Creates a new raw data table record for the external data source and builds one Input column
    ''' per column the source reports, typed through ConvertDatabaseDataTypeToValueType. The first
    ''' invalid column ends the build with False, leaving the columns before it in the list.
    ''' </summary>
    Private Function UpdateRawProjectTableAndData(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If m_Semaphore_RawProjectData.WaitOne("Update", False) Then
            Try
                ' Cleared before rebuilding so that a throw below leaves Nothing, which makes
                ' RawProjectColumnsLoop abort instead of walking the previous table's columns.
                m_RawProjectDataTable = Nothing
                m_RawProjectColumns = Nothing

                m_RawProjectDataTable = New clsDPProjectDataTable(CInt(m_Project.ID), 0, 0, CInt(m_ExternalDataSource.ID), m_ExternalDataSource.LocalDataTableName(False), clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)
                If m_RawProjectDataTable IsNot Nothing Then
                    m_RawProjectColumns = New List(Of clsDPProjectColumn)
                    Dim columnList As List(Of clsDPDatabaseAccess.ColumnInfo) = m_ExternalDataSource.DataTableColumnList(connection)
                    For Each columnInfo As clsDPDatabaseAccess.ColumnInfo In columnList
                        Dim column As New clsDPProjectColumn(CInt(m_RawProjectDataTable.ID), columnInfo.m_Column_Name, clsDPProjectColumn.ConvertDatabaseDataTypeToValueType(columnInfo.m_Data_Type), clsDPProjectColumn.UsageTypeEnum.Input, Nothing)
                        If column.IsValid Then
                            m_RawProjectColumns.Add(column)
                        Else
                            success = False
                            Exit For
                        End If
                    Next
                End If

                ' Restarts any active column pass, in the same way as in ReloadRawProjectData.
                m_RawProjectDataLastUpdate = Now
            Catch ex As Exception
                success = False
            Finally
                m_Semaphore_RawProjectData.Release()
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Entry point for recomputing counts. With clearPrevious, all five counts go to -1, the value
    ''' the display treats as unknown. A running worker is only asked to stop and the state becomes
    ''' UpdatingStatisticsPendingStop, with no second thread started. Otherwise the state becomes
    ''' UpdatingStatistics before the thread starts, since the worker only computes while it sees
    ''' that state.
    ''' </summary>
    Private Function RequestUpdateStatistics(Optional clearPrevious As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If clearPrevious Then
            m_RowCount = -1
            m_OverallNullCount = -1
            m_OverallOutlierCount = -1
            m_RemoveNullCount = -1
            m_RemoveOutlierCount = -1
        End If

        If UpdateStatisticsThread_IsInUse() Then
            If UpdateStatisticsThread_Stop() Then
                success = SetState(ProjectStateEnum.UpdatingStatisticsPendingStop)
            Else
                success = False
            End If
        ElseIf SetState(ProjectStateEnum.UpdatingStatistics) Then
            success = UpdateStatisticsThread_Start()
        Else
            success = False
        End If

        ' The display is refreshed at once so the Updating... marker and progress bar show while
        ' the worker runs.
        If success Then
            success = UpdateStatisticsDisplay(connection)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Pushes the current counts, state and processing settings into the cleaning controls. Counts
    ''' show only once m_State is past GeneratingProject; -1 hides the row label or clears a group's
    ''' second text, and a count above zero is drawn in red.
    ''' </summary>
    Private Function UpdateStatisticsDisplay(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If m_State > ProjectStateEnum.GeneratingProject Then
            If m_RowCount > -1 Then
                lblRows_SelectedData.Visible = True
                lblRows_SelectedData.Text = m_RowCount & " Rows"
            Else
                lblRows_SelectedData.Visible = False
            End If

            If m_OverallNullCount > -1 Then
                grpCleaningNulls.Text2 = m_OverallNullCount & " Rows"
                If m_OverallNullCount > 0 Then
                    grpCleaningNulls.ForeColor2 = Color.Red
                Else
                    grpCleaningNulls.ForeColor2 = SystemColors.ControlText
                End If
            Else
                grpCleaningNulls.ClearText2()
            End If

            If m_OverallOutlierCount > -1 Then
                grpCleaningOutliers.Text2 = m_OverallOutlierCount & " Rows"
                If m_OverallOutlierCount > 0 Then
                    grpCleaningOutliers.ForeColor2 = Color.Red
                Else
                    grpCleaningOutliers.ForeColor2 = SystemColors.ControlText
                End If
            Else
                grpCleaningOutliers.ClearText2()
            End If
        End If

        If m_State = ProjectStateEnum.UpdatingStatistics OrElse m_State = ProjectStateEnum.UpdatingStatisticsPendingStop Then
            grpCleaning.SetText2("Updating...", Color.OrangeRed)
            pbUpdate.Visible = True
        Else
            grpCleaning.ClearText2()
            pbUpdate.Visible = False
        End If

        Select Case m_NullProcessing
            Case clsDPProjectColumn.MissingValueProcessingTypeEnum.Ignore
                grpCleaningNulls.Text = "Ignore Missing Values"
            Case clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow
                grpCleaningNulls.Text = "Remove Rows with Missing Values"
            Case clsDPProjectColumn.MissingValueProcessingTypeEnum.SetToMean
                grpCleaningNulls.Text = "Replace Missing Values"
        End Select

        Select Case m_OutlierProcessing
            Case clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold
                grpCleaningOutliers.Text = "Clip"
            Case clsDPProjectColumn.OutlierProcessingTypeEnum.Ignore
                grpCleaningOutliers.Text = "Ignore"
            Case clsDPProjectColumn.OutlierProcessingTypeEnum.RemoveRow
                grpCleaningOutliers.Text = "Remove Rows with"
        End Select
        ' Appended after the Select, so with RemoveRow and m_OutlierDeviations of 3 the heading
        ' reads Remove Rows with Outliers (>3 deviations).
        grpCleaningOutliers.Text &= " Outliers (>" & m_OutlierDeviations & " deviations)"

        If m_State = ProjectStateEnum.StatisticsReady Then
            ' The state changes first so a later call doesn't repeat this refresh; each updater
            ' below runs even if an earlier one fails, and any failure makes the result False.
            If SetState(ProjectStateEnum.StatisticsDisplayed) Then
                If Not UpdateProjectColumnsControls() Then
                    success = False
                End If
                If Not UpdateDesiredControls(False) Then
                    success = False
                End If
                If Not UpdateDataAllocationDisplay() Then
                    success = False
                End If
                If Not UpdateDataAllocationControls(connection) Then
                    success = False
                End If
                If Not UpdateAutosettingsWarning() Then
                    success = False
                End If
            Else
                success = False
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' False before the first start, when no controller exists yet.
    ''' </summary>
    Private Function UpdateStatisticsThread_IsInUse() As Boolean
        If m_ThreadController_UpdateStatistics IsNot Nothing Then
            Return m_ThreadController_UpdateStatistics.IsInUse
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates the controller on first use and reuses it afterwards; if Reuse fails no thread
    ''' starts. The controller names the new thread and is passed to it as its start argument. While
    ''' a previous worker still uses the controller, nothing starts and False is returned.
    ''' </summary>
    Private Function UpdateStatisticsThread_Start() As Boolean
        Dim success As Boolean = True

        If UpdateStatisticsThread_IsInUse() Then
            success = False
        Else
            If m_ThreadController_UpdateStatistics Is Nothing Then
                m_ThreadController_UpdateStatistics = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.UpdateCleaningStatistics)
            Else
                success = m_ThreadController_UpdateStatistics.Reuse()
            End If

            If success Then
                Dim updateThread As New Thread(AddressOf Thread_UpdateStatistics)
                updateThread.Name = m_ThreadController_UpdateStatistics.Name
                updateThread.Start(m_ThreadController_UpdateStatistics)
            End If
        End If

        Return success
    End Function

    ''' <summary>
    ''' Only requests a stop and returns without waiting, with True in every case, including when no
    ''' controller exists; the worker sees the request through its StopRequested checks.
    ''' </summary>
    Private Function UpdateStatisticsThread_Stop() As Boolean
        Dim success As Boolean = True

        If m_ThreadController_UpdateStatistics IsNot Nothing Then
            m_ThreadController_UpdateStatistics.RequestStop()
        End If

        Return success
    End Function

    ''' <summary>
    ''' Worker thread body. It opens a database connection if needed, runs UpdateStatistics only
    ''' while m_State is still UpdatingStatistics, and closes the connection in any case. On success
    ''' it moves the state to StatisticsReady for the display to pick up. HandleThreadEntry and
    ''' HandleThreadExit bracket the work, and a failed entry sets InternalError.
    ''' </summary>
    Private Sub Thread_UpdateStatistics(threadController As clsDPThreadController)
        Dim success As Boolean = True
        Dim message As String = ""

        If threadController.HandleThreadEntry() Then
            Try
                threadController.SetStatusText("Update Statistics", "", clsDPThreadController.StateEnum.Running)

                Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim connectionOpened As Boolean = False
                If Database_OpenConnectionIfNeeded(connection, connectionOpened, True, True, "", 0) Then
                    Try
                        ' When the state is UpdatingStatisticsPendingStop, the computation is
                        ' skipped, and the state test before SetState below then leaves the state
                        ' alone.
                        If m_State = ProjectStateEnum.UpdatingStatistics AndAlso Not UpdateStatistics(connection, threadController) Then
                            success = False
                            message = "UpdateStatistics failed."
                        End If
                    Catch ex As Exception
                        success = False
                        message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection", "")
                    Finally
                        Database_CloseConnectionIfNeeded(connection, connectionOpened, True)
                    End Try
                Else
                    success = False
                    message = "Could not get connection."
                End If

                If success AndAlso m_State = ProjectStateEnum.UpdatingStatistics AndAlso Not SetState(ProjectStateEnum.StatisticsReady) Then
                    success = False
                    message = "Could not set state to StatisticsReady."
                End If
            Catch ex As Exception
                success = False
                message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                ' A failing exit replaces the message only when nothing failed earlier, so the
                ' first failure's message is kept.
                If Not threadController.HandleThreadExit() AndAlso success Then
                    success = False
                    message = "HandleThreadExit failed."
                End If
            End Try
        Else
            success = False
            message = "HandleThreadEntry failed."
            SetState(ProjectStateEnum.InternalError)
        End If

        ' A failure is reported only when threadController.StopRequested(False) is False, the same check the
        ' loops use to stop.
        General_GenerateFailMessage(success OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod(), message, "")
    End Sub

    ''' <summary>
    ''' Counts the raw table's rows, updates each column's own statistics, and builds OR-joined SQL
    ''' conditions from the columns for four aggregate counts. When the project, table or columns
    ''' are missing, nothing is computed and True comes back, so the worker still marks statistics
    ''' ready with the counts already held.
    ''' </summary>
    Private Function UpdateStatistics(ByRef connection As clsDPDatabaseConnectionWrapper, threadController As clsDPThreadController) As Object
        Dim success As Boolean = True
        Dim message As String = ""
        Dim nullCondition As String = ""
        Dim removeNullCondition As String = ""
        Dim outlierCondition As String = ""
        Dim removeOutlierCondition As String = ""

        If m_Project IsNot Nothing AndAlso m_RawProjectDataTable IsNot Nothing AndAlso RawProjectColumnCount() > 0 Then
            Dim rowCountQuery As String = "SELECT Count(*) AS CountOfRows FROM " & m_RawProjectDataTable.TableName
            ' The row count is handed to every column's UpdateStatistics and is the total the
            ' display shows; CInt throws on a count past Integer range, which the worker's Catch
            ' turns into a message.
            m_RowCount = CInt(g_DBAccess.GetSingleValueAsLong(rowCountQuery, connection, -1, 60, True, "RowCount", False, False, False, ""))

            m_UpdateStatisticsProgress = 0
            Dim columnNumber As Integer = 1
            Dim maxColumnSeconds As Integer = 0
            m_UpdateStatistics_TimeRemaining_Seconds = 0

            Dim columnLoop As New LoopState()
            ' The outer loop runs the pass again after a restart, with the progress counter,
            ' column number and time estimate reset each time.
            Do While RawProjectColumnsLoop_RepeatUntilCompleted(columnLoop) AndAlso Not threadController.StopRequested(False)
                m_UpdateStatisticsProgress = 0
                columnNumber = 1
                maxColumnSeconds = 0
                m_UpdateStatistics_TimeRemaining_Seconds = 0

                ' Steps through columns until Completed, ExitAndRestart or ExitAndAbort, and
                ' checks for a stop request before each column.
                Do While RawProjectColumnsLoop(columnLoop) AndAlso Not threadController.StopRequested(False)
                    If columnLoop.m_Column IsNot Nothing Then
                        Dim startTime As DateTime = DateTime.UtcNow
                        ' A failing column sets success False but the pass goes on, so later
                        ' columns still update and message keeps the last failing column's name.
                        If Not columnLoop.m_Column.UpdateStatistics(columnNumber, m_OutlierDeviations, connection, clsDPDataAllocation.DataAllocationSetEnum.All, 1, 0, threadController, m_RowCount) Then
                            success = False
                            message = columnLoop.m_Column.Name & " UpdateStatistics failed."
                        Else
                            ' The estimate assumes each remaining column takes as long as the
                            ' slowest so far: with 10 columns, column 3 done and the slowest
                            ' taking 4 seconds, it is (10 - 3) * 4 = 28 seconds.
                            Dim columnSeconds As Integer = CInt(DateTime.UtcNow.Subtract(startTime).TotalSeconds)
                            If columnSeconds > maxColumnSeconds Then
                                maxColumnSeconds = columnSeconds
                            End If
                            m_UpdateStatistics_TimeRemaining_Seconds = (m_RawProjectColumns.Count - columnNumber) * maxColumnSeconds
                        End If

                        ' Ignored columns add nothing to any condition, so their nulls and
                        ' outliers are never counted.
                        If columnLoop.m_Column.Usage <> clsDPProjectColumn.UsageTypeEnum.Ignored Then
                            If nullCondition <> "" Then
                                nullCondition &= " OR "
                            End If
                            ' Each column adds one IS NULL test, so two columns give (a IS NULL)
                            ' OR (b IS NULL) with names from ConstructColumnNameForQuery, and a
                            ' row with nulls in both still counts once.
                            nullCondition &= "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", m_RawProjectDataTable.TableName, columnLoop.m_Column.Name, False) & " IS NULL)"

                            ' The removal count follows the column's own processing type, not the
                            ' panel-wide m_NullProcessing.
                            If columnLoop.m_Column.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow Then
                                If removeNullCondition <> "" Then
                                    removeNullCondition &= " OR "
                                End If
                                removeNullCondition &= "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", m_RawProjectDataTable.TableName, columnLoop.m_Column.Name, False) & " IS NULL)"
                            End If

                            ' Outlier tests apply only to numeric columns that aren't unary
                            ' encoded, using the thresholds the column's UpdateStatistics just
                            ' computed.
                            If columnLoop.m_Column.ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues OrElse columnLoop.m_Column.ValueType = clsDPProjectColumn.ValueTypeEnum.IntegerValues Then
                                If Not columnLoop.m_Column.UnaryEncoded Then
                                    ' The IS NOT NULL guard keeps nulls out of the outlier count;
                                    ' a value counts when it lies below the minimum or above the
                                    ' maximum threshold.
                                    Dim outlierTest As String = "((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", m_RawProjectDataTable.TableName, columnLoop.m_Column.Name, False) & " IS NOT NULL)"
                                    outlierTest &= " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", m_RawProjectDataTable.TableName, columnLoop.m_Column.Name, False) & " < " & g_DBAccess.DatabaseValue_Double(columnLoop.m_Column.OutlierMinimumThreshold) & ")"
                                    outlierTest &= " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", m_RawProjectDataTable.TableName, columnLoop.m_Column.Name, False) & " > " & g_DBAccess.DatabaseValue_Double(columnLoop.m_Column.OutlierMaximumThreshold) & ")))"

                                    If outlierCondition <> "" Then
                                        outlierCondition &= " OR "
                                    End If
                                    outlierCondition &= outlierTest

                                    If columnLoop.m_Column.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.RemoveRow Then
                                        If removeOutlierCondition <> "" Then
                                            removeOutlierCondition &= " OR "
                                        End If
                                        removeOutlierCondition &= outlierTest
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The counters advance even when m_Column is Nothing, so progress still moves
                    ' after a missed semaphore.
                    m_UpdateStatisticsProgress += 1
                    columnNumber += 1
                Loop
            Loop

            ' Aggregate queries run only after a fully successful, unstopped pass; otherwise the
            ' previous counts stay. An empty condition means no column qualified, giving 0 without
            ' a query, and a stop requested partway sets the later removal and outlier counts to
            ' 0.
            If success AndAlso Not threadController.StopRequested(False) Then
                If nullCondition <> "" Then
                    Dim nullQuery As String = "SELECT Count(*) AS CountOfNulls FROM " & m_RawProjectDataTable.TableName & " WHERE " & nullCondition
                    m_OverallNullCount = CInt(g_DBAccess.GetSingleValueAsLong(nullQuery, connection, -1, 60, True, "OverallNullCount", False, False, False, ""))
                Else
                    m_OverallNullCount = 0
                End If

                If removeNullCondition <> "" AndAlso Not threadController.StopRequested(False) Then
                    Dim removeNullQuery As String = "SELECT Count(*) AS CountOfNulls FROM " & m_RawProjectDataTable.TableName & " WHERE " & removeNullCondition
                    m_RemoveNullCount = CInt(g_DBAccess.GetSingleValueAsLong(removeNullQuery, connection, -1, 60, True, "RemoveNullCount", False, False, False, ""))
                Else
                    m_RemoveNullCount = 0
                End If

                If outlierCondition <> "" AndAlso Not threadController.StopRequested(False) Then
                    Dim outlierQuery As String = "SELECT Count(*) AS CountOfOutliers FROM " & m_RawProjectDataTable.TableName & " WHERE " & outlierCondition
                    m_OverallOutlierCount = CInt(g_DBAccess.GetSingleValueAsLong(outlierQuery, connection, -1, 60, True, "OverallOutlierCount", False, False, False, ""))
                Else
                    m_OverallOutlierCount = 0
                End If

                If removeOutlierCondition <> "" AndAlso Not threadController.StopRequested(False) Then
                    Dim removeOutlierQuery As String = "SELECT Count(*) AS CountOfOutliers FROM " & m_RawProjectDataTable.TableName & " WHERE " & removeOutlierCondition
                    m_RemoveOutlierCount = CInt(g_DBAccess.GetSingleValueAsLong(removeOutlierQuery, connection, -1, 60, True, "RemoveOutlierCount", False, False, False, ""))
                Else
                    m_RemoveOutlierCount = 0
                End If
            End If
        End If

        ' message holds the last column failure, if any; as in the worker, nothing is reported
        ' when the run was stopped.
        General_GenerateFailMessage(success OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod(), message, "")
        Return success
    End Function

End Class
