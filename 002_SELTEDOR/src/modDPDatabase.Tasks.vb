' Reads task-related records through the shared g_DBAccess object. It resolves task IDs from
' experiment columns, models and work units, and loads tasks, task columns and task weights. Each
' loader builds a query string from a class's query builder, opens a read-only dataset wrapper on
' the optional connection, turns only the first row into an object, closes the wrapper in Finally,
' and passes its outcome to General_GenerateFailMessage. Other routines decide whether task
' evolution or generation is needed by checking pending-work queries and a named semaphore, and
' walk source-task chains. The last group verifies indexes, relationships and leftover prefixed
' tables; its WithCheck variants share a ByRef success flag, so once one step fails the later
' steps do nothing.
Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Collections.Generic
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Partial Friend Module modDPDatabase
    ' This module provides processing specific methods
    ' for loading and saving data to a database

    Public Function Database_SourceTaskIDForExperimentColumnID(experimentColumnID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        ' Returns 0 if not found, otherwise returns the task ID to which the experiment column ID is assigned

        Dim taskId = 0

        Dim query As String
        ' QueryStringForID may give an empty string, and then no query runs and 0 is returned.
        query = clsDPExperimentColumn.QueryStringForID(experimentColumnID)

        ' Every failure, including an exception while reading the row, returns 0, the same as not
        ' found; only an exception while reading the row raises a fail message.
        If query <> "" AndAlso g_DBAccess IsNot Nothing Then
            ' A Nothing dataset is not reported and leaves taskId at 0.
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If ds IsNot Nothing Then
                Try

                    ' Only the first row is read; a dataset already at EOF means no matching
                    ' column, which returns 0 with no fail message.
                    If Not ds.EOF Then
                        Dim column As New clsDPExperimentColumn(ds)
                        taskId = column.SourceTaskID
                    End If

                Catch ex As Exception
                    ' Report the exception; 0 is still returned
                    General_GenerateFailMessage(False, MethodBase.GetCurrentMethod(), clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", ""), "")
                Finally
                    ' Runs on both paths, so the wrapper is closed even when building the column
                    ' object throws.
                    ds.Close()
                    ds = Nothing
                End Try
            End If
        End If

        Return taskId
    End Function

    Public Function Database_SourceTaskIDForModelID(modelID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        ' Returns 0 if not found, otherwise returns the task ID to which the model ID is assigned

        Dim blnSuccess As Boolean
        Dim intTaskId As Integer
        Dim strQuery As String

        ' blnSuccess becomes False only when reading the row throws; an empty query, a missing
        ' g_DBAccess or a Nothing dataset leave it True, so those cases return 0 with no failure
        ' flagged.
        blnSuccess = True
        intTaskId = 0
        strQuery = clsDPModel.QueryStringForID(modelID)
        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    If Not ds.EOF Then
                        ' The temporary model is read only for TaskID, and ReleaseResources is
                        ' called on it before the With block drops it.
                        With New clsDPModel(ds)
                            intTaskId = .TaskID
                            .ReleaseResources()
                        End With
                    End If
                Catch ex As System.Exception
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            End If
        End If

        ' Called on every path with the success flag; the exception text is not kept, so only
        ' empty message strings are passed when the row read failed.
        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")
        Return intTaskId
    End Function

    Public Function Database_TaskWithHighestRawImportanceForExperimentPartialIndex(experimentID As Integer, modelPartialIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        ' Returns nothing if not found

        Dim blnSuccess As Boolean
        Dim objTask As clsDPTask
        Dim strQuery As String

        objTask = Nothing

        blnSuccess = True
        ' The query builder gets both the experiment ID and the partial index; the choice of the
        ' highest raw importance is left to that query, and only its first row is used.
        strQuery = clsDPTask.QueryStringForTaskWithHighestRawImportanceForExperimentPartialIndex(experimentID, modelPartialIndex)
        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    ' A query that runs but returns no row gives Nothing while blnSuccess stays
                    ' True, so not found differs from failure only in whether a fail message is
                    ' raised.
                    If Not ds.EOF Then
                        objTask = New clsDPTask(ds)
                    End If
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
            End If
        Else
            ' An empty query string or a missing g_DBAccess counts as a failure here, unlike the
            ' task ID lookups above, which return 0 silently in that case.
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")
        Return objTask
    End Function

    Public Function Database_TaskWithHighestRawImportanceFromSourceTaskID(sourceTaskID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        ' Returns nothing if not found

        Dim blnSuccess As Boolean
        Dim objTask As clsDPTask
        Dim strQuery As String

        objTask = Nothing

        blnSuccess = True
        ' Same pattern as the experiment variant, keyed only on the source task ID.
        strQuery = clsDPTask.QueryStringForTaskWithHighestRawImportanceFromSourceTaskID(sourceTaskID)
        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    If Not ds.EOF Then
                        objTask = New clsDPTask(ds)
                    End If
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
            End If
        Else
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")
        Return objTask
    End Function

    Public Function Database_SystemTreeNodeIDForProcessingTreeNodeID(treeNodeID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingTreeNode.SystemTreeNodeEnum
        Dim eResult As clsDPProcessingTreeNode.SystemTreeNodeEnum = clsDPProcessingTreeNode.SystemTreeNodeEnum.None

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String
        Dim objTreeNode As clsDPProcessingTreeNode

        blnSuccess = True
        strErrorMessage = ""

        ' Delegates the load to Database_ProcessingTreeNodeForID with the same connection and
        ' reads only SystemTreeNodeID from the result.
        objTreeNode = Database_ProcessingTreeNodeForID(treeNodeID, connection)
        If Not objTreeNode Is Nothing Then
            eResult = objTreeNode.SystemTreeNodeID
        Else
            blnSuccess = False
            strErrorMessage = "Tree node not found for ID#" & treeNodeID
        End If

        ' Makes the result None on failure whatever eResult held, so callers see None both for a
        ' missing node and for a failure.
        If Not blnSuccess Then eResult = clsDPProcessingTreeNode.SystemTreeNodeEnum.None
        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), strErrorMessage, "")
        Return eResult
    End Function

    Public Function Database_TaskColumnForOutputAtIndex(taskID As Integer, Optional subtaskNumber As Integer = 0, Optional outputIndex As Integer = 1, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTaskColumn
        ' Returns nothing if not found
        ' Set subtaskNumber to 0 to get the output from the sourceTaskID specified in the dbo.T_Tasks table

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String
        Dim taskColumn As clsDPTaskColumn = Nothing

        blnSuccess = True
        strErrorMessage = ""

        ' With the defaults, subtaskNumber 0 and outputIndex 1 ask for the first output of the
        ' task's source task.
        Dim strQuery As String = clsDPTaskColumn.QueryStringForSubtaskOutput(taskID, subtaskNumber, outputIndex)

        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    If Not ds.EOF Then
                        taskColumn = New clsDPTaskColumn(ds)
                    End If
                Catch ex As Exception
                    strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
                ' When no dataset comes back, the access layer's last error is fetched with a
                ' context label, so the fail message says what was being loaded.
                strErrorMessage = g_DBAccess.GetLastError("Load task column.")
            End If
        Else
            blnSuccess = False
            strErrorMessage = "Database not available."
        End If

        ' Drops any column object built before a failure, so a failure never returns an object.
        If Not blnSuccess Then taskColumn = Nothing

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), strErrorMessage, "")
        Return taskColumn
    End Function


#Region "Task Generation and Processing Functions"

    Public Function Database_TaskEvolutionNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns true if there is any need to evolve tasks (ie. pending changes to the database)
        ' Note that a global database access object must be defined (g_DBAccess)
        ' However, if a connection is passed in, it is used (instead of g_DBAccess)

        Dim query As String

        Dim blnSuccess As Boolean
        Dim blnNeeded As Boolean

        blnSuccess = True
        blnNeeded = False
        If Not g_DBAccess Is Nothing Then
            query = clsDPExperiment.QueryStringForPendingTaskEvolution
            ' The model query is built from the time that GetDatabaseTime reports for the
            ' database, so its cutoff is measured on the database's clock.
            Dim queryModels As String = clsDPModel.QueryStringForProjectProcessingRequired(g_DBAccess.GetDatabaseTime(connection, False))
            ' Both queries must build; if either is empty, the check counts as failed and False is
            ' returned.
            If query <> "" AndAlso queryModels <> "" Then
                ' OrElse skips the model query when pending experiments already show work.
                If g_DBAccess.QueryHasData(query, connection, False, True, Nothing) OrElse g_DBAccess.QueryHasData(queryModels, connection, False, True, Nothing) Then
                    ' Even with pending work, False is returned while the EvolveTasks semaphore is
                    ' held on another thread or computer; the semaphore is only checked here, not
                    ' taken.
                    If g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer("EvolveTasks", connection) Then
                        ' Do nothing
                    Else
                        blnNeeded = True
                    End If
                End If
            Else
                blnSuccess = False
            End If
        Else
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")
        ' False covers three cases: nothing to do, work held elsewhere, or a failure. Only the
        ' fail message marks the failure case.
        Return blnNeeded
    End Function

    Public Function Database_TaskGenerationNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns true if there is any need to generate tasks (ie. pending changes to the database)
        ' Note that a global database access object must be defined (g_DBAccess)
        ' However, if a connection is passed in, it is used (instead of g_DBAccess)

        Dim query As String
        Dim queryDelinquentWorkunits As String

        Dim blnSuccess As Boolean
        Dim blnNeeded As Boolean

        blnSuccess = True
        blnNeeded = False
        If Not g_DBAccess Is Nothing Then
            query = clsDPExperiment.QueryStringForPendingTaskGeneration
            ' Work units count as delinquent by a 15-minute window measured from the database
            ' time; either pending experiments or such work units make generation needed.
            queryDelinquentWorkunits = clsDPWorkUnit.QueryStringForDelinquent_Minutes(g_DBAccess.GetDatabaseTime(connection, False), 15)
            If query <> "" AndAlso queryDelinquentWorkunits <> "" Then
                If g_DBAccess.QueryHasData(query, connection, False, True, Nothing) OrElse g_DBAccess.QueryHasData(queryDelinquentWorkunits, connection, False, True, Nothing) Then
                    ' Checks the GenerateTasks semaphore, which is separate from EvolveTasks, so
                    ' generation and evolution are gated independently.
                    If g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer("GenerateTasks", connection) Then
                        ' Do nothing
                    Else
                        blnNeeded = True
                    End If
                End If
            Else
                blnSuccess = False
            End If
        Else
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), "", "")
        Return blnNeeded
    End Function

    Public Function Database_TaskForID(taskID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        ' Returns nothing if not found

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String
        Dim task As clsDPTask = Nothing

        blnSuccess = True
        strErrorMessage = ""

        Dim strQuery As String = clsDPTask.QueryStringForID(taskID)

        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    If Not ds.EOF Then
                        task = New clsDPTask(ds)
                    End If
                Catch ex As Exception
                    strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
                strErrorMessage = g_DBAccess.GetLastError("Load task.")
            End If
        Else
            blnSuccess = False
            strErrorMessage = "Database not available."
        End If

        If Not blnSuccess Then task = Nothing

        ' Reports under the fixed name DB_TaskForID rather than the reflected method name used
        ' elsewhere in this module.
        General_GenerateFailMessage(blnSuccess, "DB_TaskForID", strErrorMessage, "")
        Return task
    End Function

    Public Function Database_TaskForTaskVariationKey(taskVariationKey As String, experimentID As Integer, projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        ' Returns nothing if not found

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String
        Dim task As clsDPTask = Nothing

        blnSuccess = True
        strErrorMessage = ""

        ' The lookup is scoped by experiment and project IDs as well as the key; the key string
        ' goes to the query builder unchanged.
        Dim strQuery As String = clsDPTask.QueryStringForTaskVariationKey(taskVariationKey, experimentID, projectID)

        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try

                    If Not ds.EOF Then
                        task = New clsDPTask(ds)
                    End If

                Catch ex As Exception
                    strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
                strErrorMessage = g_DBAccess.GetLastError("Load task.")
            End If
        Else
            blnSuccess = False
            strErrorMessage = "Database not available."
        End If

        If Not blnSuccess Then task = Nothing

        General_GenerateFailMessage(blnSuccess, "Database_TaskForTaskVariationKey", strErrorMessage, "")
        Return task
    End Function

    Public Function Database_TaskIDForWorkUnitID(workUnitID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        ' Same shape as Database_SourceTaskIDForExperimentColumnID: every failure returns 0, and
        ' only an exception while reading the row is reported.
        Dim taskId = 0

        Dim query As String
        query = clsDPWorkUnit.QueryStringForID(workUnitID)

        If query <> "" AndAlso g_DBAccess IsNot Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If ds IsNot Nothing Then
                Try

                    If Not ds.EOF Then
                        ' Only TaskID is taken from the work unit, which is released at once.
                        With New clsDPWorkUnit(ds)
                            taskId = .TaskID
                            .ReleaseResources()
                        End With
                    End If
                Catch ex As Exception
                    ' Report the exception; 0 is still returned
                    General_GenerateFailMessage(False, MethodBase.GetCurrentMethod(), clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", ""), "")
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            End If
        End If

        Return taskId
    End Function

    Public Function Database_TaskIDIsInSourceChainForTask(checktaskID As Integer, potentialSourceTaskID As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Starts with checkTaskId and determines the source task ID
        ' If it is the same as potentialSourceTaskID, then returns true
        ' If not, then gets the source task of the source task
        ' To prevent unexpected circular references that would result in an infinite loop, we'll only follow 100 links in the source chain

        Dim blnMatchFound As Boolean = False
        Dim iterations As Integer = 0

        ' Example: task 50 has source 40, task 40 has source 30, and potentialSourceTaskID is 30.
        ' Pass one loads 50 and moves to 40, pass two loads 40 and moves to 30, and pass three
        ' matches. A task counts as being in its own chain, because equal IDs match before any
        ' load.
        Do While checktaskID > 0 AndAlso Not blnMatchFound AndAlso iterations < 100

            If checktaskID = potentialSourceTaskID Then
                blnMatchFound = True
            Else
                ' Each step is a full task load through Database_TaskForID, so a failed load also
                ' raises that method's fail message.
                Dim objTask = Database_TaskForID(checktaskID, connection)
                ' A missing task, or a source ID of 0 or less, ends the walk with False.
                If objTask Is Nothing Then
                    checktaskID = 0
                Else
                    checktaskID = CInt(objTask.SourceTaskID)
                End If
            End If
            iterations += 1
        Loop

        Return blnMatchFound
    End Function

    Public Function Database_TaskWeightsForTaskID(taskID As Integer, Optional createIfNotFound As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTaskWeights
        ' Returns nothing if not found

        Dim blnSuccess As Boolean
        Dim strErrorMessage As String
        Dim blnNotFound As Boolean

        Dim taskWeights As clsDPTaskWeights = Nothing

        blnSuccess = True
        strErrorMessage = ""
        blnNotFound = False

        Dim strQuery As String = clsDPTaskWeights.QueryStringForTaskID(taskID)

        If strQuery <> "" AndAlso Not g_DBAccess Is Nothing Then
            Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(strQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not ds Is Nothing Then
                Try
                    ' EOF is recorded apart from failure, so only a truly empty result can lead to
                    ' creating a default entry below.
                    If Not ds.EOF Then
                        taskWeights = New clsDPTaskWeights(ds)
                    Else
                        blnNotFound = True
                    End If

                Catch ex As Exception
                    strErrorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                    blnSuccess = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                blnSuccess = False
                strErrorMessage = g_DBAccess.GetLastError("Load task weights.")
            End If

            If blnNotFound Then
                ' Entry not found; create one, but don't save it
                If createIfNotFound AndAlso taskID > 0 Then
                    taskWeights = New clsDPTaskWeights(taskID, "", connection)
                End If
            End If

        Else
            blnSuccess = False
            strErrorMessage = "Database not available."
        End If

        ' A failure clears even a weights object already built, so callers never get a partial
        ' result.
        If Not blnSuccess Then taskWeights = Nothing

        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod(), strErrorMessage, "")
        Return taskWeights
    End Function

#End Region

#Region "Index and Relationship Creation Functions"

    Private Function Database_VerifyIndex(indexNumber As Integer, tableName As String, connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, column1 As String, Optional column2 As String = "", Optional column3 As String = "", Optional column4 As String = "", Optional column5 As String = "", Optional column6 As String = "", Optional column7 As String = "", Optional column8 As String = "", Optional column9 As String = "", Optional column10 As String = "") As Boolean
        ' The text in errorMessage will be modified if a problem occurs

        Dim success As Boolean = True

        ' Columns are collected in order, and the chain stops at the first empty optional column.
        ' For example, column1 X, column2 Y, column3 empty and column4 Z give {X, Y}, and Z is
        ' ignored.
        Dim indexColumns As String() = {
            column1
        }
        If column2 <> "" Then
            ReDim Preserve indexColumns(1)
            indexColumns(1) = column2
            If column3 <> "" Then
                ReDim Preserve indexColumns(2)
                indexColumns(2) = column3
                If column4 <> "" Then
                    ReDim Preserve indexColumns(3)
                    indexColumns(3) = column4
                    If column5 <> "" Then
                        ReDim Preserve indexColumns(4)
                        indexColumns(4) = column5
                        If column6 <> "" Then
                            ReDim Preserve indexColumns(5)
                            indexColumns(5) = column6
                            If column7 <> "" Then
                                ReDim Preserve indexColumns(6)
                                indexColumns(6) = column7
                                If column8 <> "" Then
                                    ReDim Preserve indexColumns(7)
                                    indexColumns(7) = column8
                                    If column9 <> "" Then
                                        ReDim Preserve indexColumns(8)
                                        indexColumns(8) = column9
                                        If column10 <> "" Then
                                            ReDim Preserve indexColumns(9)
                                            indexColumns(9) = column10
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Dim oldConnectionStringOpen As Boolean = False
        Dim created As Boolean = False

        ' The ByRef flag set here is handed to Database_CloseConnectionIfNeeded afterwards, so the
        ' close step can match what this open step did.
        If Database_OpenConnectionIfNeeded(connection, oldConnectionStringOpen, True, True, "", 0) Then
            Try
                ' The third argument is True only when indexNumber is 0; errorMessage is passed
                ' ByRef for CreateIndex to fill.
                success = g_DBAccess.CreateIndex(tableName, indexColumns, indexNumber = 0, indexNumber, True, 30, connection, errorMessage)
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
            End Try

            ' Placed after the Try, so it is reached whether CreateIndex returned or threw.
            Database_CloseConnectionIfNeeded(connection, oldConnectionStringOpen, True)
        Else
            success = False
            errorMessage = "Could not open connection."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Database_VerifyIndex = success
    End Function

    Public Sub Database_VerifyIndexWithCheck(ByRef success As Boolean, indexNumber As Integer, tableName As String, connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, column1 As String, Optional column2 As String = "", Optional column3 As String = "", Optional column4 As String = "", Optional column5 As String = "", Optional column6 As String = "", Optional column7 As String = "", Optional column8 As String = "", Optional column9 As String = "", Optional column10 As String = "")
        ' The text in errorMessage will be modified if a problem occurs

        If success Then
            ' Skipped once success is False, so a run of WithCheck calls stops doing work after
            ' the first failure, and errorMessage keeps that failure's text.
            success = Database_VerifyIndex(indexNumber, tableName, connection, errorMessage, column1, column2, column3, column4, column5, column6, column7, column8, column9, column10)
        End If
    End Sub

    Public Function Database_VerifyRelationship(fromTable As String, fromTableColumn As String, referencedTable As String, referencedTableColumn As String, connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, Optional actionOnDelete As clsDPDatabaseAccess.RelationshipActionEnum = clsDPDatabaseAccess.RelationshipActionEnum.NoAction, Optional actionOnUpdate As clsDPDatabaseAccess.RelationshipActionEnum = clsDPDatabaseAccess.RelationshipActionEnum.NoAction) As Boolean
        ' The text in errorMessage will be modified if a problem occurs

        Dim success As Boolean = True

        If Not g_DBAccess Is Nothing Then
            ' Creates the relationship only when none exists between these columns, so repeated
            ' checks do nothing. The existence check takes no delete or update actions, so an
            ' existing relationship is kept as is.
            If Not g_DBAccess.RelationshipExists(fromTable, fromTableColumn, referencedTable, referencedTableColumn, connection) Then
                success = g_DBAccess.CreateRelationship(fromTable, fromTableColumn, referencedTable, referencedTableColumn, actionOnDelete, actionOnUpdate, connection, errorMessage)
            End If
        Else
            ' A missing g_DBAccess returns False without setting errorMessage, and unlike
            ' Database_VerifyIndex no fail message is raised here.
            success = False
        End If

        Database_VerifyRelationship = success
    End Function

    Public Sub Database_VerifyRelationshipWithCheck(ByRef success As Boolean, fromTable As String, fromTableColumn As String, referencedTable As String, referencedTableColumn As String, connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, Optional actionOnDelete As clsDPDatabaseAccess.RelationshipActionEnum = clsDPDatabaseAccess.RelationshipActionEnum.NoAction, Optional actionOnUpdate As clsDPDatabaseAccess.RelationshipActionEnum = clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        ' The text in errorMessage will be modified if a problem occurs

        If success Then
            ' Same chaining rule as Database_VerifyIndexWithCheck: an earlier failure skips this
            ' step.
            success = Database_VerifyRelationship(fromTable, fromTableColumn, referencedTable, referencedTableColumn, connection, errorMessage, actionOnDelete, actionOnUpdate)
        End If
    End Sub

    Public Sub Database_VerifyTablePrefixDeleteWithCheck(tablePrefix As String, ByRef success As Boolean, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        ' This check does not look at the incoming success flag; it runs even after earlier
        ' WithCheck steps failed.
        If g_DBAccess Is Nothing Then
            success = False
            errorMessage = "Database not available."
            Exit Sub
        End If

        Dim tableNames As List(Of String) = Nothing
        ' tableNames is filled by TablesWithPrefix through its ByRef argument and is read only
        ' when that call returns True.
        If g_DBAccess.TablesWithPrefix(tablePrefix, tableNames, connection) Then
            ' Any leftover table makes success False even if every drop below succeeds; success is
            ' only ever lowered here, never set back to True.
            If tableNames.Count > 0 Then
                success = False
                If errorMessage <> "" Then
                    ' Messages are appended with a semicolon separator, so errorMessage X and
                    ' prefix T_tmp give X; T_tmp had residue.
                    errorMessage &= "; "
                End If
                errorMessage &= tablePrefix & " had residue"

                Dim blnDropSuccess = True
                ' Drops every listed table, going on past failures, and notes at the end whether
                ' any drop failed.
                For Each tableName In tableNames
                    If Not g_DBAccess.DeleteTable(tableName, connection) Then
                        blnDropSuccess = False
                    End If
                Next

                If Not blnDropSuccess Then
                    errorMessage &= " - could not clear"
                End If
            End If
        Else
            success = False
            ' The same separator rule applies when the table list itself could not be read.
            If errorMessage <> "" Then
                errorMessage &= "; "
            End If
            errorMessage &= "Could not get list of tables with " & tablePrefix
        End If
    End Sub

#End Region

End Module
