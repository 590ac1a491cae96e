' Loads, reloads and deletes the database state of a task. Related records (columns, parameters,
' experiment, project, processing definition, processing list item, source task and weights) are
' loaded lazily into member fields that stay Nothing until a load succeeds. Each list loader
' queries through g_DBAccess, reads a data set wrapper row by row into objects and closes the
' wrapper in a Finally. On failure it resets the list to Nothing so a later call retries.
' Storage_Delete_Children first loads parameters and columns so their lists can be walked, then
' removes work units, models, generated data tables, dependent tasks and weights, each later stage
' running only while nothing before it has failed. An optional connection is passed through every
' call so queries can share it, and an optional thread controller lets a stop request skip the
' remaining deletions.
Partial Class clsDPTask
    Inherits clsDPObject

#Region "Class Variables"

#End Region

#Region "Properties"

#End Region

#Region "Methods"

#Region "Storage"

    ''' <summary>
    ''' Gives the base class the name of the table this task is stored in, read from a constant
    ''' declared elsewhere in the class.
    ''' </summary>
    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Deletes the records that belong to this task, returning True only if every stage succeeded.
    ''' Each failure assigns errorMessage afresh, often wrapping the child's own text, and the ByRef
    ''' value is handed back to the caller. Parameter and column deletions run whenever their lists
    ''' load, while the work unit, model, data table, dependent task and weight stages each run only
    ''' if retVal is still True.
    ''' </summary>
    Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean
        Dim retVal As Boolean = True

        Try
            Dim taskName As String = DisplayName(Nothing)

            'Parameters
            If Storage_LoadParameters(connection) Then
                ' Reached only when the parameters loaded. A failed parameter load sets retVal to
                ' False, and deletion still moves on to the columns.
                For Each param As clsDPTaskParameter In m_Parameters
                    ' The stop check runs for each item and does not leave the loop, so after a
                    ' stop request every remaining parameter is skipped without deletion and
                    ' retVal stays False.
                    If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                        retVal = False
                        errorMessage = "Stop requested."
                    ElseIf Not param.Storage_Delete(errorMessage, connection, threadController) Then
                        retVal = False
                        ' The child's Storage_Delete received errorMessage by reference, so its
                        ' own explanation ends up after the parameter's ReportString in the
                        ' combined text.
                        errorMessage = "Could not delete parameter " & param.ReportString & ": " & errorMessage
                    End If
                Next
            Else
                retVal = False
                errorMessage = "Could not load parameters."
            End If

            'Columns
            If Storage_LoadColumns(connection, False) Then
                ' The three column lists follow the parameter pattern: stop check first, then
                ' delete, with a failure recorded but the loop carried on to the next column.
                For Each column As clsDPTaskColumn In m_InputColumns
                    If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                        retVal = False
                        errorMessage = "Stop requested."
                    ElseIf Not column.Storage_Delete(errorMessage, connection, threadController) Then
                        retVal = False
                        errorMessage = "Could not delete column " & column.ReportString & ": " & errorMessage
                    End If
                Next
                For Each column As clsDPTaskColumn In m_DesiredColumns
                    If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                        retVal = False
                        errorMessage = "Stop requested."
                    ElseIf Not column.Storage_Delete(errorMessage, connection, threadController) Then
                        retVal = False
                        errorMessage = "Could not delete column " & column.ReportString & ": " & errorMessage
                    End If
                Next
                ' The column load above was not forced, so an output list the task already held as
                ' empty is not queried again and this loop does nothing for it.
                For Each column As clsDPTaskColumn In m_OutputColumnsFromAllSubtasks
                    If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                        retVal = False
                        errorMessage = "Stop requested."
                    ElseIf Not column.Storage_Delete(errorMessage, connection, threadController) Then
                        retVal = False
                        errorMessage = "Could not delete column " & column.ReportString & ": " & errorMessage
                    End If
                Next
            Else
                ' Like a failed parameter load, a failed column load blocks every later stage.
                retVal = False
                errorMessage = "Could not load columns."
            End If

            'Work units
            If retVal Then
                ' Work units are found by a query on this task's ID rather than from a member
                ' list. Every row is turned into an object and the wrapper is closed before any
                ' delete runs, so no delete happens while the read set is still open.
                Dim workUnits As New List(Of clsDPWorkUnit)
                Dim queryString As String = clsDPWorkUnit.QueryStringForTaskID(ID)
                ' An empty query string counts as a failure of this stage, and that also stops the
                ' model, data table, dependent task and weight stages from running.
                If queryString <> "" Then
                    Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                workUnits.Add(New clsDPWorkUnit(dataWrapper))
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "clsDPWorkUnit", "")
                        Finally
                            ' Close runs in Finally, so the wrapper is released even when building
                            ' an object from a row throws. Rows read before the exception stay in
                            ' the list but are not deleted, because retVal is now False.
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not access work units: " & g_DBAccess.GetLastError("")
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get clsDPWorkUnit query."
                End If

                ' Deletion starts only if every row was read, so a partly read list is never acted
                ' on.
                If retVal Then
                    For Each workUnit As clsDPWorkUnit In workUnits
                        If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                            retVal = False
                            errorMessage = "Stop requested."
                        ElseIf Not workUnit.Storage_Delete(errorMessage, connection, threadController) Then
                            retVal = False
                            errorMessage = "Work unit delete failed: " & errorMessage
                        End If
                        ' ReleaseResources is called on each work unit whether its delete
                        ' succeeded, failed or was skipped after a stop request.
                        workUnit.ReleaseResources()
                    Next
                End If
            End If

            'Models
            If retVal Then
                ' Models go through the same read-all, close, then delete sequence as work units,
                ' and this stage is reached only if the work unit stage succeeded.
                Dim models As New List(Of clsDPModel)
                Dim queryString As String = clsDPModel.QueryStringForTaskID(ID)
                If queryString <> "" Then
                    Dim dataWrapper As clsDPDataSetWrapper
                    dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                models.Add(New clsDPModel(dataWrapper))
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "clsDPWorkUnit", "")
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not access models: " & g_DBAccess.GetLastError("")
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get clsDPModel query."
                End If

                ' A failed delete of one model does not end the loop; the remaining models are
                ' still attempted, and retVal reports the failure afterwards.
                If retVal Then
                    For Each model As clsDPModel In models
                        If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                            retVal = False
                            errorMessage = "Stop requested."
                        ElseIf Not model.Storage_Delete(errorMessage, connection, threadController) Then
                            retVal = False
                            errorMessage = "Model delete failed: " & errorMessage
                        End If
                        model.ReleaseResources()
                    Next
                End If
            End If

            'Data tables generated by this task
            If retVal Then
                ' Data tables are selected by the ID of the task that generated them, so tables
                ' this task produced are removed along with it.
                Dim queryString As String = clsDPProjectDataTable.QueryStringForGeneratingTaskID(ID)
                If queryString <> "" Then
                    Dim dataWrapper As clsDPDataSetWrapper
                    Dim dataTables As New List(Of clsDPProjectDataTable)
                    dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                dataTables.Add(New clsDPProjectDataTable(dataWrapper))
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "clsDPWorkUnit", "")
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not access data tables: " & g_DBAccess.GetLastError("")
                    End If

                    If retVal Then
                        For Each dataTable As clsDPProjectDataTable In dataTables
                            If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                                retVal = False
                            ElseIf Not dataTable.Storage_Delete(errorMessage, connection, threadController) Then
                                retVal = False
                                errorMessage = "clsDPProjectDataTable failed: " & errorMessage
                            End If
                            dataTable.ReleaseResources()
                        Next
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get clsDPProjectDataTable query."
                End If
            End If

            'Tasks that use this task as their source
            If retVal Then
                ' Tasks whose source task ID is this task's ID are read as full clsDPTask objects.
                ' Each is deleted through its own Storage_Delete with the same connection and
                ' thread controller.
                Dim queryString As String = QueryStringForProjectTaskWithSourceTaskID(ID)
                If queryString <> "" Then
                    Dim dataWrapper As clsDPDataSetWrapper
                    Dim tasks As New List(Of clsDPTask)
                    dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                tasks.Add(New clsDPTask(dataWrapper))
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "clsDPWorkUnit", "")
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not access tasks: " & g_DBAccess.GetLastError("")
                    End If

                    If retVal Then
                        For Each task As clsDPTask In tasks
                            If threadController IsNot Nothing AndAlso threadController.StopRequested(False) Then
                                retVal = False
                            ElseIf Not task.Storage_Delete(errorMessage, connection, threadController) Then
                                retVal = False
                                errorMessage = "clsDPTask failed: " & errorMessage
                            End If
                            ' As in the other stages, each dependent task's resources are released
                            ' after its delete attempt, whatever the outcome.
                            task.ReleaseResources()
                        Next
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get clsDPProjectDataTable query."
                End If
            End If

            'Weights
            If retVal AndAlso Storage_LoadWeights(connection, False) Then
                ' Storage_LoadWeights is called with createIfNotFound False, so no weights record
                ' is asked for just to be deleted. If it returns False, the If fails and the stage
                ' is skipped without changing retVal. The weights delete is given no thread
                ' controller.
                If Not m_TaskWeights.Storage_Delete(errorMessage, connection, Nothing) Then
                    retVal = False
                    errorMessage = "Could not delete weights: " & errorMessage
                End If
                ' The field is cleared even when the delete fails, so a later Storage_LoadWeights
                ' call queries the database again instead of reusing this object.
                m_TaskWeights = Nothing
            End If
        Catch ex As Exception
            ' An exception not caught by a stage's own handler skips every remaining stage and
            ' replaces errorMessage with the exception text.
            retVal = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        ' The first argument is True when the method succeeded or a stop was requested. For
        ' example, retVal False with StopRequested True passes True, the same value as success,
        ' while the method still returns False.
        GenerateFailMessage(retVal OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False)), Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return retVal
    End Function

    ''' <summary>
    ''' Creates the processing data object only on the first call; later calls leave m_Data
    ''' untouched, and every call returns True.
    ''' </summary>
    Protected Function Storage_InitializeData(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retVal As Boolean = True

        If m_Data Is Nothing Then
            Dim allocation As clsDPDataAllocation
            ' Without a data allocation the subtask number stays 0. Otherwise the allocation's
            ' SubtaskNumber is narrowed with CInt, which throws if the value does not fit in an
            ' Integer.
            Dim subtaskNumber As Integer = 0
            allocation = DataAllocation(connection)
            If allocation IsNot Nothing Then
                subtaskNumber = CInt(allocation.SubtaskNumber)
            End If
            m_Data = New clsDPProcessingData(Me, subtaskNumber, False, False, connection)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' load column metadata for this task
    ''' </summary>
    ''' <param name="connection">Optional parameter - if supplied it will be used for the database queries</param>
    ''' <param name="forceLoadOutputsIfEmpty">if true, will reload m_OutputColumnsFromAllSubtasks if its count is zero; this parameter is ignored if the list is already populated</param>
    ''' <returns>True if success, false if failure. Empty column lists are still considered a success.</returns>
    ''' <remarks>Since all of these columns tend to be completely filled when used, 
    ''' the entire contents of the list will be replaced on every load.
    ''' </remarks>
    Public Function Storage_LoadColumns(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional forceLoadOutputsIfEmpty As Boolean = False) As Boolean
        Const METHOD_NAME = "Storage_LoadColumns"
        Dim retVal As Boolean = True
        Dim errorMessage As String = ""
        Dim dataWrapper As clsDPDataSetWrapper
        Dim queryString As String

        ' Each list is queried only while it is Nothing, so a list already loaded, even an empty
        ' one, is kept as it is. Only the output list can be forced to reload when empty.
        If m_InputColumns Is Nothing Then
            ' The list is created before the query so rows can be added as they are read. On any
            ' failure it is reset to Nothing below, which lets the next call retry.
            m_InputColumns = New List(Of clsDPTaskColumn)
            queryString = clsDPTaskColumn.QueryStringForTaskID(ID, clsDPTaskColumn.UsageTypeEnum.Input)

            If queryString <> "" Then
                ' Retrieve data in a wrapper
                dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If dataWrapper IsNot Nothing Then
                    Try
                        While Not dataWrapper.EOF()
                            Dim obj As New clsDPTaskColumn(dataWrapper)
                            m_InputColumns.Add(obj)
                            dataWrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        retVal = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "inputs", "")
                    Finally
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    retVal = False
                    errorMessage = "Could not load input wrapper."
                End If
            Else
                retVal = False
                errorMessage = "Could not get input query."
            End If
            If retVal = False Then
                'If processing fails, wipe the list back to Nothing
                '    (which is how we flag that we haven't loaded it yet)
                m_InputColumns = Nothing
            End If
        End If

        ' A later list is loaded only if the earlier ones succeeded, so a failed input load leaves
        ' the desired and output lists as they were.
        If retVal Then
            If m_DesiredColumns Is Nothing Then
                m_DesiredColumns = New List(Of clsDPTaskColumn)
                queryString = clsDPTaskColumn.QueryStringForTaskID(ID, clsDPTaskColumn.UsageTypeEnum.Desired)

                If queryString <> "" Then
                    ' Retrieve data in a wrapper
                    dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                Dim obj As New clsDPTaskColumn(dataWrapper)
                                m_DesiredColumns.Add(obj)
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "desired", "")
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not load desired wrapper."
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get desired query."
                End If
                If retVal = False Then
                    'If processing fails, wipe the list back to Nothing
                    '    (which is how we flag that we haven't loaded it yet)
                    m_DesiredColumns = Nothing
                End If
            End If
        End If

        If retVal Then
            ' AndAlso binds tighter than OrElse, so the test reads "Nothing, or (empty and
            ' forced)". A loaded list with items is never reloaded here, and a loaded empty list
            ' is queried again only when forceLoadOutputsIfEmpty is True.
            If m_OutputColumnsFromAllSubtasks Is Nothing OrElse _
               m_OutputColumnsFromAllSubtasks.Count = 0 AndAlso forceLoadOutputsIfEmpty Then
                m_OutputColumnsFromAllSubtasks = New List(Of clsDPTaskColumn)
                queryString = clsDPTaskColumn.QueryStringForTaskID(ID, clsDPTaskColumn.UsageTypeEnum.Output)

                If queryString <> "" Then
                    ' Retrieve data in a wrapper
                    dataWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            While Not dataWrapper.EOF()
                                Dim obj As New clsDPTaskColumn(dataWrapper)
                                m_OutputColumnsFromAllSubtasks.Add(obj)
                                dataWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            retVal = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, Reflection.MethodBase.GetCurrentMethod(), "outputs", "")
                        Finally
                            dataWrapper.Close()
                            dataWrapper = Nothing
                        End Try
                    Else
                        retVal = False
                        errorMessage = "Could not load output wrapper."
                    End If
                Else
                    retVal = False
                    errorMessage = "Could not get output query."
                End If
                If retVal = False Then
                    'If processing fails, wipe the list back to Nothing
                    '    (which is how we flag that we haven't loaded it yet)
                    m_OutputColumnsFromAllSubtasks = Nothing
                End If
            End If
        End If

        'The end!
        GenerateFailMessage(retVal, METHOD_NAME, errorMessage)
        Return retVal
    End Function

    ''' <summary>
    ''' Call this after any connection/server failure suspected. May suppress the error message if no error found.
    ''' </summary>
    ''' <returns>False if experiment not found; true otherwise</returns>
    ''' <remarks>Always reloads if forceRefresh is true or experiment is not loaded</remarks>
    Protected Function Storage_LoadExperiment(Optional forceRefresh As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional suppressErrorOnNotFound As Boolean = False) As Boolean
        Const METHOD_NAME = "Storage_LoadExperiment"
        Dim retVal As Boolean = True
        Dim errorMessage As String = ""

        ' An ID of zero or less counts as not set, and the method fails without querying the
        ' database.
        If m_ExperimentID > 0 Then
            If m_Experiment Is Nothing Then
                ' m_ExperimentLoadedLocally is set even when the lookup returns Nothing. The next
                ' call then sees m_Experiment as Nothing and queries again.
                m_Experiment = Database_ExperimentForID(m_ExperimentID, connection)
                m_ExperimentLoadedLocally = True
                If m_Experiment Is Nothing Then
                    retVal = False
                    errorMessage = "Experiment not found."
                End If
            Else
                ' An experiment that is already loaded is refreshed only when forceRefresh is
                ' True; otherwise the call returns True without touching the database.
                If forceRefresh Then
                    'Reload experiment data from DB
                    If Not m_Experiment.Storage_Refresh(connection) Then
                        retVal = False
                        errorMessage = "Experiment refresh failed."
                    End If
                End If
            End If
        Else
            retVal = False
            errorMessage = "ExperimentID not set."
        End If

        ' The double negation reduces to retVal OrElse suppressErrorOnNotFound. With
        ' suppressErrorOnNotFound True, any failure, including an unset ID, reaches
        ' GenerateFailMessage as success while the return value stays False.
        GenerateFailMessage(Not ((Not retVal) AndAlso (Not suppressErrorOnNotFound)), Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return retVal
    End Function

    ''' <summary>
    ''' (Re)loads the parameter data.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>The entire list will be populated, resulting in all parameters being loaded.</remarks>
    Public Function Storage_LoadParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Const METHOD_NAME As String = "Storage_LoadParameters"
        Dim retVal As Boolean = True
        Dim queryString As String

        ' Parameters are loaded only while m_Parameters is Nothing, so once loaded the list is
        ' reused, and a second call returns True without a query.
        If m_Parameters Is Nothing Then
            m_Parameters = New List(Of clsDPTaskParameter)
            queryString = clsDPTaskParameter.QueryStringForTaskID(ID)

            If queryString <> "" Then
                Dim taskParameterData As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If taskParameterData IsNot Nothing Then
                    'Iterate over parameters in taskParameterData
                    Try
                        While Not taskParameterData.EOF()
                            Dim newParam As New clsDPTaskParameter(taskParameterData)
                            m_Parameters.Add(newParam)
                            taskParameterData.MoveNext()
                        End While
                    Catch ex As Exception
                        ' The exception is caught without producing any message text, so the
                        ' failure shows only through retVal and through the list being reset to
                        ' Nothing.
                        retVal = False
                    Finally
                        'Close the task param wrapper
                        taskParameterData.Close()
                        taskParameterData = Nothing
                    End Try
                Else
                    retVal = False
                End If
            Else
                retVal = False
            End If
            If retVal = False Then
                ' Resetting to Nothing makes callers such as Storage_Delete_Children retry the
                ' load rather than treat a partial list as complete.
                m_Parameters = Nothing
            End If
        End If

        'The end!
        GenerateFailMessage(retVal, Reflection.MethodBase.GetCurrentMethod())
        Return retVal
    End Function

    ''' <summary>
    ''' Fetches the processing definition by ID once and, when loadParameters is True, has it load
    ''' its own parameters. Fails when the ID is zero or less, when the lookup returns Nothing or
    ''' when the parameter load fails.
    ''' </summary>
    Protected Function Storage_LoadProcessingDefinition(Optional loadParameters As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retVal As Boolean = True

        If m_ProcessingDefinitionID > 0 Then
            If m_ProcessingDefinition Is Nothing Then
                m_ProcessingDefinition = Database_ProcessingDefinitionForID(m_ProcessingDefinitionID, connection)
                m_ProcessingDefinitionLoadedLocally = True
            End If
            ' This check sits outside the lookup branch, so a definition loaded by an earlier call
            ' still has its parameters loaded whenever loadParameters is True.
            If m_ProcessingDefinition IsNot Nothing Then
                If loadParameters Then
                    'Reload parameters from DB
                    If Not m_ProcessingDefinition.Storage_LoadParameters(connection) Then
                        retVal = False
                    End If
                End If
            Else
                retVal = False
            End If
        Else
            retVal = False
        End If

        GenerateFailMessage(retVal, "Storage_LoadProcDef")
        Return retVal
    End Function

    ''' <summary>
    ''' Follows the same pattern as Storage_LoadProcessingDefinition, applied to the processing list
    ''' item and its parameters, with its own fail message name.
    ''' </summary>
    Protected Function Storage_LoadProcessingListItem(Optional loadParameters As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retVal As Boolean = True

        If m_ProcessingListItemID > 0 Then
            If m_ProcessingListItem Is Nothing Then
                m_ProcessingListItem = Database_ProcessingListItemForID(m_ProcessingListItemID, connection)
                m_ProcessingListItemLoadedLocally = True
            End If

            If m_ProcessingListItem IsNot Nothing Then
                If loadParameters Then
                    'Reload parameters from DB
                    If Not m_ProcessingListItem.Storage_LoadParameters(connection) Then
                        retVal = False
                    End If
                End If
            Else
                retVal = False
            End If
        Else
            retVal = False
        End If

        GenerateFailMessage(retVal, "Storage_LoadProcItem")
        Return retVal
    End Function

    ''' <summary>
    ''' Call this after any connection/server failure suspected. May suppress the error message if no error found.
    ''' </summary>
    ''' <returns>True if task has project loaded, false if not</returns>
    ''' <remarks>Always reloads if forceRefresh is true or project is not loaded</remarks>
    Protected Function Storage_LoadProject(Optional forceRefresh As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim retVal As Boolean = True

        ' Unlike Storage_LoadExperiment, retVal comes straight from the lookup or the refresh
        ' result, and a failure is always passed to GenerateFailMessage, since nothing here can
        ' suppress it.
        If m_ProjectID > 0 Then
            If m_Project Is Nothing Then
                m_Project = Database_ProjectForID(m_ProjectID, connection)
                retVal = (m_Project IsNot Nothing)
                m_ProjectLoadedLocally = True
            Else
                If forceRefresh Then
                    'Reload project data from DB
                    retVal = m_Project.Storage_Refresh(connection)
                End If
            End If
        Else
            retVal = False
        End If

        GenerateFailMessage(retVal, Reflection.MethodBase.GetCurrentMethod())
        Return retVal
    End Function

    ''' <summary>
    ''' Will call Database_TaskForID() if task not already loaded.
    ''' </summary>
    Public Function Storage_LoadSourceTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns True at once when a source task is already held, and raises no fail message in
        ' any case. A task whose source ID is zero or less returns False.
        Dim retVal As Boolean = True

        If m_SourceTask Is Nothing Then
            If m_SourceTaskID > 0 Then
                m_SourceTask = Database_TaskForID(m_SourceTaskID, connection)
                retVal = (m_SourceTask IsNot Nothing)
                ' The flag is set even when no task was found for the ID, as the other loaders in
                ' this file also do.
                m_SourceTaskLoadedLocally = True
            Else
                retVal = False
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' The createIfNotFound flag is passed straight to Database_TaskWeightsForTaskID. It defaults
    ''' to True, while Storage_Delete_Children passes False.
    ''' </summary>
    Protected Function Storage_LoadWeights(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional createIfNotFound As Boolean = True) As Boolean
        Dim retVal As Boolean = True
        If m_TaskWeights Is Nothing Then
            m_TaskWeights = Database_TaskWeightsForTaskID(m_ID, createIfNotFound, connection)
            ' Returns True once weights are held. A Nothing result leaves m_TaskWeights as
            ' Nothing, so the next call queries again.
            retVal = (m_TaskWeights IsNot Nothing)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Copies one row of the task's table into the task's fields by column name, always returning
    ''' True. Nothing here catches exceptions, so a value a conversion cannot handle throws to the
    ''' caller, and fields assigned before that point keep their new values.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim retVal As Boolean = True

        m_ExperimentID = CInt(dataWrapper(s_ExperimentID, False))
        m_ProjectID = CInt(dataWrapper(s_ProjectID, False))
        ' Stored integers are cast straight to enum types. CType to an enum does not check that
        ' the number is a defined member, so an unknown code is kept as it is.
        m_TaskState = CType(CInt(dataWrapper(s_TaskState, False)), TaskStateEnum)
        m_DisplayName = CStr(dataWrapper(s_DisplayName, False))
        m_Importance = CDbl(dataWrapper(s_Importance, False))
        m_RawImportance = CDbl(dataWrapper(s_RawImportance, False))
        m_ImportanceBasisString = CStr(dataWrapper(s_ImportanceBasisString, False))
        m_ImportanceUpdatePending = CBool(dataWrapper(s_ImportanceUpdatePending, False))
        m_ImprovementInputDeclineCount = CInt(dataWrapper(s_ImprovementInputDeclineCount, False))
        m_ImprovementInputScore = CDbl(dataWrapper(s_ImprovementInputScore, False))
        m_ImprovementOutputScore = CDbl(dataWrapper(s_ImprovementOutputScore, False))
        m_ImprovementIsBaseModel = CBool(dataWrapper(s_ImprovementIsBaseModel, False))
        m_ScorePropagated = CBool(dataWrapper(s_ScorePropagated, False))
        m_SourceTaskID = CInt(dataWrapper(s_SourceTaskID, False))
        m_ModelPartialIndex = CInt(dataWrapper(s_ModelPartialIndex, False))
        m_IsBestTaskForImprovingCombinedModel = CBool(dataWrapper(s_IsBestTaskForImprovingCombinedModel, False))
        m_IsBestTaskForBestModelSourceTask = CBool(dataWrapper(s_IsBestTaskForBestModelSourceTask, False))
        m_IsBestTaskForTestingUnderusedInputs = CBool(dataWrapper(s_IsBestTaskForTestingUnderusedInputs, False))
        m_TaskVariationKey = CStr(dataWrapper(s_TaskVariationKey, False))
        m_TaskVariationKeyNoParameters = CStr(dataWrapper(s_TaskVariationKeyNoParameters, False))
        m_ProcessingListItemID = CInt(dataWrapper(s_ProcessingListItemID, False))
        m_ProcessingDefinitionID = CInt(dataWrapper(s_ProcessingDefinitionID, False))
        m_ProcessingPriority = CType(CInt(dataWrapper(s_ProcessingPriority, False)), clsDPProcessingDefinitionParameter.ProcessingPriorityEnum)
        m_SpecialCaseType = CType(CInt(dataWrapper(s_SpecialCaseType, False)), SpecialCaseTypeEnum)
        m_ProcessingStartTime = CDate(dataWrapper(s_ProcessingStartTime, False))
        m_ProcessingEndTime = CDate(dataWrapper(s_ProcessingEndTime, False))
        m_LastCompleteEvolutionTime = CDate(dataWrapper(s_LastCompleteEvolutionTime, False))
        m_LastImportanceUpdateTime = CDate(dataWrapper(s_LastImportanceUpdateTime, False))
        m_LastEmptyEvolutionInputChecksum = CInt(dataWrapper(s_LastEmptyEvolutionInputChecksum, False))
        m_ProcessingClass = CType(CInt(dataWrapper(s_ProcessingClass, False)), ProcessingClassEnum)
        m_EvolutionType = CType(CInt(dataWrapper(s_EvolutionType, False)), EvolutionTypeEnum)
        m_EvolutionDescription = CStr(dataWrapper(s_EvolutionDescription, False))
        m_EvolutionTasksGenerated = CInt(dataWrapper(s_EvolutionTasksGenerated, False))
        m_SampleBasedPercentageGain = CDbl(dataWrapper(s_SampleBasedPercentageGain, False))

        Return retVal
    End Function

#End Region

#End Region

End Class
