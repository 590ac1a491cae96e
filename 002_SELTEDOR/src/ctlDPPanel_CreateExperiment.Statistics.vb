' Saves edited rows of the experiment-columns grid back to the database, charts the training-set
' value distribution of the selected experiment column, and runs a statistics update on a worker
' thread. The update path is driven through m_State. RequestUpdateStatistics either asks a running
' worker to stop, which sets UpdatingStatisticsPendingStop, or sets UpdatingStatistics and starts
' Thread_UpdateStatistics through a created or reused thread controller. The worker advances the
' state to StatisticsReady. UpdateStatisticsDisplay later switches it to StatisticsDisplayed and
' refreshes the column controls. m_State is read and set from both the worker and the calling
' thread, and m_SavingGridChanges and m_SelectedExperimentColumnID keep the grid and chart
' handlers from repeating work.
Option Explicit On
Option Infer Off

Imports System.Threading

Partial Class ctlDPPanel_CreateExperiment
    Inherits ctlDPPanel

    ''#################################################################################################################################
    ''#################################################################################################################################
    ''#### Project data pane: Create experiment

    Private Enum ExperimentStateEnum
        ''' <summary>
        ''' States held in m_State. The update path goes UpdatingStatistics, then StatisticsReady
        ''' once the worker runs, then StatisticsDisplayed after the display refresh.
        ''' UpdatingStatisticsPendingStop marks a running worker that has been asked to stop.
        ''' </summary>
        Unset = 0
        GeneratingExperiment
        UpdatingStatisticsPendingStop
        UpdatingStatistics
        StatisticsReady
        StatisticsDisplayed
        ExperimentSubmitted
        InternalError
    End Enum
    Public Enum TabEnum
        ExperimentSettings
        DataSettings
        ''' <summary>
        ''' Not a real tab. With the implicit values 0 and 1 above it, this member equals 2, the
        ''' count of the members before it.
        ''' </summary>
        NumberOfTabs
    End Enum

    ''' <summary>
    ''' Save the changes made to a row in the datagridview to the data wrapper 
    ''' and then the database.
    ''' </summary>
    Private Function SaveRowChanges_ExperimentColumnsGrid(row As DataGridViewRow) As Boolean

        Const PROCEDURE_NAME As String = "SaveRowChanges_ExperimentColumnsGrid"

        Dim returnValue As Boolean = True
        Dim message As String = ""

        ' Guards against re-entry. A call made while a save is already running does nothing and
        ' returns True. The flag is cleared in the outer Finally, so an exception cannot leave it
        ' set.
        If (m_SavingGridChanges = False) Then
            m_SavingGridChanges = True
            Try

                Dim tempID As Integer

                Dim tempDataWrapper As clsDPDataSetWrapper
                Dim query As String

                Dim dataSaved As Boolean
                Dim cellOkay As Boolean
                Dim tempColumnNameInDatawrapper As String

                Try
                    ' An ID of zero or less skips the save and the method still returns True. For
                    ' example, an empty cell value converts to 0 through CInt.
                    tempID = CInt(row.Cells("ID").Value)

                    dataSaved = False
                    cellOkay = False
                    dataSaved = False
                    If (tempID > 0) Then
                        query = clsDPExperimentColumn.QueryStringForID(tempID)
                        If (query <> "") Then

                            ' Opens a single-row update wrapper on the record for this ID. Nothing
                            ' is passed as the connection here.
                            tempDataWrapper = g_DBAccess.GetDataSetWrapper( _
                            query, _
                          Nothing, clsDPDataSetWrapper.LockTypeEnum.SingleRowUpdate)
                            If (Not tempDataWrapper Is Nothing) Then
                                Try
                                    If (tempDataWrapper.EOF = False) Then

                                        Dim col As System.Windows.Forms.DataGridViewColumn
                                        For Each col In dgvExperimentColumns.Columns

                                            ' Grid column names can differ from the wrapper's
                                            ' source column names, so each grid column is mapped
                                            ' before its value is written.
                                            tempColumnNameInDatawrapper = m_DataWrapper_ExperimentColumns.SourceColumnNameForColumnName(col.Name)

                                            ''' Only update master dataset if the cell is editable
                                            If (row.Cells(col.Name).ReadOnly = False) Then
                                                ' Only editable cells are copied, so read-only grid
                                                ' columns never overwrite stored values.
                                                tempDataWrapper(tempColumnNameInDatawrapper, False) = row.Cells(col.Name).Value
                                            End If

                                        Next col

                                        ' Pushes the copied cell values for this one row to the
                                        ' database.
                                        tempDataWrapper.Update()
                                    Else
                                        returnValue = False
                                        message = "Data wrapper for experiment column #" & CStr(tempID) & " not found."
                                    End If
                                Catch ex As Exception
                                    returnValue = False
                                    message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "inner")
                                Finally
                                    ' The wrapper is closed whether the copy succeeded, found no
                                    ' row, or threw.
                                    tempDataWrapper.Close()
                                    tempDataWrapper = Nothing
                                End Try
                            Else
                                returnValue = False
                                message = "Could not access data: " & g_DBAccess.GetLastError
                            End If
                        Else
                            returnValue = False
                            message = "Could not get SQL query."
                        End If
                    End If
                Catch ex As Exception
                    returnValue = False
                    message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "outer")
                End Try
            Finally
                m_SavingGridChanges = False
            End Try
        End If

        ' Hands the outcome and the collected message to the shared fail-message routine. On
        ' success the message is still empty.
        General_GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod(), message)

        Return returnValue

    End Function

    ''' <summary>
    ''' The optional connection is passed through to every database lookup below, so a caller can
    ''' run them on one connection.
    ''' </summary>
    Private Function HandleNewExperimentColumnSelection(columnID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Const PROCEDURE_NAME As String = "HandleNewExperimentColumnSelection"

        Dim returnValue As Boolean = True
        Dim message As String = ""

        ''' Only act if the selected column has changed
        If (columnID <> m_SelectedExperimentColumnID) Then
            ' Reselecting the current column returns True at once and leaves the chart and group
            ' box as they are.
            m_SelectedExperimentColumnID = columnID

            ''' Clear the chart
            chtDistribution.Series(0).Points.Clear()

            ''' If we have a valid selected column, then display its distribution
            If (m_SelectedExperimentColumnID > 0) Then
                Dim tempColumn As clsDPExperimentColumn = Database_ExperimentColumnForID(CInt(m_SelectedExperimentColumnID), connection)
                If (Not tempColumn Is Nothing) Then
                    ' Date columns get no chart. The group is disabled and retitled instead.
                    If (tempColumn.IsDateData = True) Then
                        grpDistribution.Enabled = False
                        grpDistribution.Text = "Distribution of Date Values Not Available"
                    Else
                        grpDistribution.Enabled = True
                        grpDistribution.Text = "Distribution of Values for " & tempColumn.DisplayName

                        ' Distributions are stored per project column, so the experiment column is
                        ' mapped back through its project data table ID and column name.
                        Dim projectColumnID As Integer = CInt(Database_ProjectColumnIDForProjectDataTableIDAndColumnName(CInt(tempColumn.ProjectDataTableID), tempColumn.ColumnName, connection))
                        If (projectColumnID > 0) Then
                            Dim query As String
                            ' Only the Training allocation set is charted.
                            query = clsDPProjectColumnDistribution.QueryStringForDisplay(projectColumnID, clsDPDataAllocation.DataAllocationSetEnum.Training)
                            If (query <> "") Then
                                Dim tempDataWrapper As clsDPDataSetWrapper
                                ' A non-forward-only wrapper is needed because the rows are read
                                ' twice, with MoveFirst between the passes.
                                tempDataWrapper = g_DBAccess.GetDataSetWrapper( _
                                     query, _
                                     connection, _
                                     clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly)
                                If (Not tempDataWrapper Is Nothing) Then

                                    Dim minimumDisplayOrder As Integer
                                    Dim maximumDisplayOrder As Integer
                                    Dim tempDistribution As clsDPProjectColumnDistribution
                                    Dim distribution As clsDPProjectColumnDistribution

                                    Try

                                        ' The first pass finds the DisplayOrder range of classes
                                        ' with a nonzero RowCount, in the order the query returns
                                        ' them. A value of 0 means "not yet set". Example: orders
                                        ' 1 to 5 with counts 0, 4, 0, 7, 0 give a minimum of 2 and
                                        ' a maximum of 4.
                                        minimumDisplayOrder = 0
                                        maximumDisplayOrder = 0
                                        While (tempDataWrapper.EOF = False) AndAlso (returnValue <> False)
                                            tempDistribution = New clsDPProjectColumnDistribution(tempDataWrapper)
                                            If (tempDistribution.RowCount > 0) Then
                                                If (minimumDisplayOrder = 0) Then minimumDisplayOrder = CInt(tempDistribution.DisplayOrder)
                                                maximumDisplayOrder = CInt(tempDistribution.DisplayOrder)
                                            End If
                                            tempDataWrapper.MoveNext()
                                        End While

                                        tempDataWrapper.MoveFirst()
                                        While (tempDataWrapper.EOF = False) AndAlso (returnValue <> False)
                                            distribution = New clsDPProjectColumnDistribution(tempDataWrapper)
                                            ' Continuing the example, orders 2, 3 and 4 are
                                            ' plotted, including the empty class 3, while empty
                                            ' leading and trailing classes are dropped. If every
                                            ' count is zero, both bounds stay 0 and only rows with
                                            ' DisplayOrder 0 are plotted.
                                            If (distribution.DisplayOrder >= minimumDisplayOrder) AndAlso (distribution.DisplayOrder <= maximumDisplayOrder) Then
                                                ' X is the class ID and Y is the number of rows in
                                                ' that class.
                                                chtDistribution.Series(0).Points.AddXY(distribution.ClassID, distribution.RowCount)
                                            End If
                                            tempDataWrapper.MoveNext()
                                        End While


                                    Catch ex As Exception
                                        returnValue = False
                                        message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
                                    Finally
                                        tempDataWrapper.Close()
                                        tempDataWrapper = Nothing
                                    End Try
                                Else
                                    returnValue = False
                                    message = "Could not load project column distribution."
                                End If
                            Else
                                returnValue = False
                                message = "Could not generate project column distribution query."
                            End If
                        Else
                            returnValue = False
                            message = "Could not determine project column ID."
                        End If

                    End If
                Else
                    returnValue = False
                    message = "Could not get experiment column."

                    ' A failed lookup resets the group to its generic title and disables it, the
                    ' same as having no selection.
                    grpDistribution.Text = "Distribution of Values for Selected Column"
                    grpDistribution.Enabled = False
                End If
            Else
                grpDistribution.Text = "Distribution of Values for Selected Column"
                grpDistribution.Enabled = False
            End If

        End If

        General_GenerateFailMessage(returnValue, System.Reflection.MethodBase.GetCurrentMethod(), message)

        Return returnValue

    End Function

#Region "Update statistics thread"

    Private Function RequestUpdateStatistics() As Boolean
        Const PROCEDURE_NAME As String = "RequestUpdateStatistics"

        Dim returnValue As Boolean = True

        ' A request made while a worker is running does not start a second one. It asks the
        ' running worker to stop and records the pending stop.
        If (UpdateStatisticsThread_IsInUse()) Then
            ''' An update thread is running - request that it stop

            If (UpdateStatisticsThread_Stop()) Then
                returnValue = SetState(ExperimentStateEnum.UpdatingStatisticsPendingStop)
            Else
                returnValue = False
            End If
        Else
            ''' There is no update thread running - start one

            If (SetState(ExperimentStateEnum.UpdatingStatistics)) Then
                returnValue = UpdateStatisticsThread_Start()
            Else
                returnValue = False
            End If
        End If

        ' The display refresh runs after either branch, so the "Updating..." text follows the
        ' state just set.
        If (returnValue = True) Then
            ''' Textual changes required?
            returnValue = UpdateStatisticsDisplay()
        End If

        RequestUpdateStatistics = returnValue

        Return returnValue
    End Function


    ''' <summary>
    ''' Sets the text of the group to reflect the status of the update, or lack thereof
    ''' </summary>
    Private Function UpdateStatisticsDisplay() As Boolean
        Dim returnValue As Boolean = True

        ' Both updating states show the same text, including the state where a stop is pending.
        If (m_State = ExperimentStateEnum.UpdatingStatistics) _
        OrElse (m_State = ExperimentStateEnum.UpdatingStatisticsPendingStop) Then
            grpExperimentColumns.SetText2("Updating...", Color.OrangeRed)
        Else
            grpExperimentColumns.ClearText2()
        End If

        ' StatisticsReady is set by the worker thread. The switch to StatisticsDisplayed and the
        ' control refresh happen here, so ready results are shown only when this method next runs.
        If (m_State = ExperimentStateEnum.StatisticsReady) Then
            ''' The statistics are ready, so we update the controls to reflect the fact that they are being displayed
            If SetState(ExperimentStateEnum.StatisticsDisplayed) Then
                If (UpdateExperimentColumnsControls() = False) Then
                    returnValue = False
                End If
            Else
                returnValue = False
            End If
        End If

        UpdateStatisticsDisplay = returnValue
    End Function


    ''' <summary>
    ''' Tests to see if the update statistics thread is in use
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function UpdateStatisticsThread_IsInUse() As Boolean
        ' With no controller yet, no update thread has ever been started.
        If (m_ThreadController_UpdateStatistics Is Nothing) Then
            UpdateStatisticsThread_IsInUse = False
        Else
            UpdateStatisticsThread_IsInUse = m_ThreadController_UpdateStatistics.IsInUse
        End If
    End Function

    ''' <summary>
    ''' Starts the update statistics thread
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function UpdateStatisticsThread_Start() As Boolean

        Const PROCEDURE_NAME As String = "UpdateStatisticsThread_Start"


        Dim returnValue As Boolean = True

        ' Refuses to start a second worker while one is in use, and returns False.
        If (UpdateStatisticsThread_IsInUse() = True) Then
            returnValue = False
        Else

            ''' If we do not have a thread controller, create one.
            ''' Otherwise, re-use the one we have
            If (m_ThreadController_UpdateStatistics Is Nothing) Then
                ' The first start creates the controller and later starts reuse it. If Reuse
                ' fails, no thread is started and False is returned.
                m_ThreadController_UpdateStatistics = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.UpdateCleaningStatistics)
            Else
                returnValue = m_ThreadController_UpdateStatistics.Reuse()
            End If

            If returnValue Then

                ''' Start the thread
                Dim tempThread As New Thread(AddressOf Thread_UpdateStatistics)
                ' The controller is passed as the start argument, so the worker uses the same
                ' instance this control keeps in m_ThreadController_UpdateStatistics.
                tempThread.Name = m_ThreadController_UpdateStatistics.Name
                tempThread.Start(m_ThreadController_UpdateStatistics)

            End If
        End If

        UpdateStatisticsThread_Start = returnValue
    End Function


    ''' <summary>
    ''' Stops the update statistics thread
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function UpdateStatisticsThread_Stop() As Boolean
        ' Only requests a stop and does not wait for the thread. The method returns True even when
        ' there is no controller.
        If (Not m_ThreadController_UpdateStatistics Is Nothing) Then
            m_ThreadController_UpdateStatistics.RequestStop()
        End If

        Dim returnValue As Boolean = True
        UpdateStatisticsThread_Stop = returnValue
    End Function


    ''' <summary>
    ''' Thread Dispatcher method to update the statistics on the data.
    ''' The thread that runs this procedure can be aborted. This must
    ''' be done such that the state and existence of the thread are updated.
    ''' </summary>
    Private Sub Thread_UpdateStatistics(threadController As clsDPThreadController)
        Const PROCEDURE_NAME As String = "Thread_UpdateStatistics"

        Dim message As String = ""
        Dim succeeded As Boolean = True

        ' HandleThreadEntry and HandleThreadExit bracket the worker's work. Exit runs in Finally
        ' whenever entry succeeded.
        If (threadController.HandleThreadEntry()) Then

            Try

                ''' Set the status text of the thread
                threadController.SetStatusText("Update Statistics", "")

                ' Only a state that is still UpdatingStatistics advances. If a stop has since been
                ' requested and the state is UpdatingStatisticsPendingStop, it is left unchanged.
                If (m_State = ExperimentStateEnum.UpdatingStatistics) Then
                    If (Not SetState(ExperimentStateEnum.StatisticsReady)) Then
                        succeeded = False
                        message = "Could not set state to StatisticsReady."
                    End If
                End If

            Catch ex As Exception
                succeeded = False
                message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
            Finally
                ' A failed exit is reported only when nothing failed earlier, so the first failure
                ' message is kept.
                If Not threadController.HandleThreadExit() Then
                    If (succeeded = True) Then
                        ''' Do not overwrite an earlier failed success
                        succeeded = False
                        message = "HandleThreadExit failed."
                    End If
                End If
            End Try
        Else
            succeeded = False
            message = "HandleThreadEntry failed."
            ' An entry failure puts the control into InternalError, because the exit handling is
            ' skipped on this path.
            SetState(ExperimentStateEnum.InternalError)
        End If

        ' The outcome passed on is true when the run succeeded or a stop had been requested, so a
        ' failure after a stop request is not reported as a failure. This call runs on the worker
        ' thread.
        General_GenerateFailMessage(succeeded OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod(), message)
    End Sub

#End Region

End Class
