' Data-access helpers for projects and for database maintenance, all working through the shared
' g_DBAccess object; almost every function returns False, Nothing, 0 or an empty value when that
' object is missing. The lookup functions share one pattern: build a query string through the
' matching class, open a read-only data set on the caller's connection, read only the first row,
' then close the data set in a Finally block. Maintenance runs a fixed sequence: it asks every
' computer to stop, waits for them, shrinks the database, defragments indices, records the time
' and then asks the computers to resume. Task pausing and resuming changes only the TaskState
' column, using paired state values.
Option Strict Off
Option Explicit On

Imports System.Reflection

Partial Module modDPDatabase

#Region "Methods"

	''' <summary>
	''' Opens the connection through g_DBAccess and returns whether a usable connection exists.
	''' connection and gotConnection are ByRef so the caller gets the wrapper and can tell whether
	''' it was opened here. connectionTimeoutSeconds defaults to Nothing, which is 0 for an Integer.
	''' </summary>
	Public Function Database_OpenConnectionIfNeeded(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef gotConnection As Boolean, Optional allowErrorMessages As Boolean = True, Optional setErrorFlagOnFail As Boolean = True, Optional errorLabel As String = "", Optional connectionTimeoutSeconds As Integer = Nothing) As Boolean
		Dim success As Boolean

		If g_DBAccess IsNot Nothing Then
			success = False
			Try
				' The inner call gets False for its own error-flag argument, so a failed open
				' raises the engine's connection error only once, from the check below. If it
				' throws, the exception is swallowed and success stays False.
				success = g_DBAccess.OpenConnectionIfNeeded(connection, gotConnection, allowErrorMessages, False, errorLabel, connectionTimeoutSeconds)
			Catch ex As Exception

			End Try
			' Engine_HandleConnectionError is reached only when the open failed and the caller
			' left setErrorFlagOnFail at True.
			If Not success Then
				If setErrorFlagOnFail Then
					Engine_HandleConnectionError("open fail")
				End If
			End If
		Else
			' With no database access object the ByRef outputs are cleared, so the caller never
			' keeps a stale wrapper.
			connection = Nothing
			gotConnection = False
			success = False
		End If

		Return success

	End Function

	''' <summary>
	''' Thin wrapper that narrows the task update to one experiment. The criteria text becomes, for
	''' example, "Tasks.ExperimentID=42".
	''' </summary>
	Public Function Database_PauseOrResumeTasksForExperimentID(experimentID As Integer, Optional pauseTasks As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = Database_PauseOrResumeTasksWithCriteria("Tasks.ExperimentID=" & experimentID, pauseTasks, connection)
		Return success
	End Function

	''' <summary>
	''' Same as the experiment version, but the filter is on Tasks.ProjectID.
	''' </summary>
	Public Function Database_PauseOrResumeTasksForProjectID(projectID As Integer, Optional pauseTasks As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = Database_PauseOrResumeTasksWithCriteria("Tasks.ProjectID=" & projectID, pauseTasks, connection)
		Return success
	End Function

	''' <summary>
	''' Moves tasks matching criteria between running and paused states in two bulk column updates.
	''' The first covers ordinary tasks and the second covers TaskMaker tasks. criteria is appended
	''' as raw SQL after " AND ", so it has to be a complete boolean condition on the Tasks table.
	''' </summary>
	Public Function Database_PauseOrResumeTasksWithCriteria(criteria As String, Optional pauseTasks As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim newState As String
		Dim filter As String

		If g_DBAccess IsNot Nothing Then
			If pauseTasks Then
				' Pausing affects only rows currently in Processing and moves them to
				' Paused_FirstPass. Resuming does the reverse, so tasks in any other state are
				' never touched.
				filter = "Tasks.TaskState=" & CType(clsDPTask.TaskStateEnum.Processing, Integer)
				newState = CType(clsDPTask.TaskStateEnum.Paused_FirstPass, Integer)
			Else
				filter = "Tasks.TaskState=" & CType(clsDPTask.TaskStateEnum.Paused_FirstPass, Integer)
				newState = CType(clsDPTask.TaskStateEnum.Processing, Integer)
			End If
			' For experiment 42 the filter reads "Tasks.TaskState=<Processing value> AND
			' Tasks.ExperimentID=42".
			filter &= " AND " & criteria
			success = g_DBAccess.SetEntireColumnToValue("Tasks", "TaskState", newState, filter, False, False, connection)

			' TaskMaker tasks have their own running and paused pair, so they need a separate
			' update rather than being folded into the first one.
			If pauseTasks Then
				filter = "Tasks.TaskState=" & CType(clsDPTask.TaskStateEnum.TaskMaker_Processing, Integer)
				newState = CType(clsDPTask.TaskStateEnum.TaskMaker_Paused, Integer)
			Else
				filter = "Tasks.TaskState=" & CType(clsDPTask.TaskStateEnum.TaskMaker_Paused, Integer)
				newState = CType(clsDPTask.TaskStateEnum.TaskMaker_Processing, Integer)
			End If
			filter &= " AND " & criteria
			' Non-short-circuit And makes the TaskMaker update run even when the first update
			' failed. The result is True only if both updates succeeded.
			success = success And g_DBAccess.SetEntireColumnToValue("Tasks", "TaskState", newState, filter, False, False, connection)
		Else
			success = False
		End If

		Return success

	End Function

	''' <summary>
	''' Runs full database maintenance and returns True only if every stage succeeded. promptStatus
	''' is optional; when it is given, it shows progress and is reset between stages.
	''' </summary>
	Public Function Database_PerformMaintenance(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing, Optional ByRef promptStatus As frmDPPromptStatus = Nothing) As Boolean
		Dim success As Boolean = True

		If g_DBAccess IsNot Nothing Then

			If promptStatus IsNot Nothing Then
				promptStatus.ResetStatus()
				promptStatus.Description = "Requesting processing stop..."
				promptStatus.SetThreadController(threadController)
			End If

			' If the StartMaintenance request fails, the wait, shrink and index stages are all
			' skipped, but EndMaintenance is still requested at the end.
			If Database_AllComputers_RequestState(clsDPComputer.RequestedStateEnum.StartMaintenance, connection) Then
				' Wait for all computers to be set to 'maintenance', or for a timeout of 2 minutes
				Dim startTime, nowTime As DateTime
				Dim deltaTime As TimeSpan
				Dim numComputers, numActiveComputers As Integer

				' Both counts are read once before the loop, so the progress bar starts with a
				' correct value and the loop is skipped when nothing is active.
				numComputers = Database_NumberOfComputers(connection)
				numActiveComputers = Database_NumberOfActiveProcessingComputers(connection)
				startTime = DateTime.UtcNow
				If promptStatus IsNot Nothing Then
					promptStatus.SetStatusMaximum(numComputers)
					' Progress counts stopped computers. For example, 5 computers with 2 still
					' active gives value 3 out of a maximum of 5.
					promptStatus.SetStatusValue(numComputers - numActiveComputers)
				End If

				' Polls the counts, sleeping between polls. The computer count is re-read on each
				' pass because computers may appear or disappear during the wait.
				While numActiveComputers > 0
					numComputers = Database_NumberOfComputers(connection)
					numActiveComputers = Database_NumberOfActiveProcessingComputers(connection)
					If promptStatus IsNot Nothing Then
						promptStatus.SetStatusMaximum(numComputers)
						promptStatus.SetStatusValue(numComputers - numActiveComputers)
					End If
					Status_Sleep(1)
					If numActiveComputers > 0 Then
						nowTime = DateTime.UtcNow
						deltaTime = nowTime.Subtract(startTime)
						' Elapsed time is measured from startTime in UTC, so clock-zone changes do
						' not affect it. After 120 seconds the loop ends with computers still
						' active.
						If deltaTime.TotalSeconds >= 2 * 60 Then	' Timeout is 2 minutes
							Exit While
						End If
					End If
				End While

				' A timeout leaves numActiveComputers above zero, which fails maintenance and
				' skips the shrink and index stages.
				success = (numActiveComputers = 0)

			Else
				success = False
			End If

			' The shrink blocks until it finishes, which is why the prompt warns that a cancel
			' request is only processed afterwards.
			If success Then
				'Shrink the database
				If promptStatus IsNot Nothing Then
					promptStatus.ResetStatus()
					promptStatus.Description = "Shrinking Database..." & vbCrLf & vbCrLf & "(Any cancel requests will be processed after shrink has completed.)"
				End If
				' The database size is logged both before and after the shrink, so the log shows
				' how much space was recovered. A failed shrink still logs the "complete" line but
				' clears success.
				GenerateMessage_Common("Performing Maintenance: Shrinking database from " & g_DBAccess.DatabaseSizeReport(connection), clsDPMessage.MessageSeverity.Severity_Info, Nothing)
				If Not g_DBAccess.ShrinkDatabase(connection) Then
					success = False
				End If
				GenerateMessage_Common("Performing Maintenance: Shrinking database complete. Now " & g_DBAccess.DatabaseSizeReport(connection), clsDPMessage.MessageSeverity.Severity_Info, Nothing)
				If promptStatus IsNot Nothing Then
					promptStatus.ResetStatus()
				End If
			End If

			' Index maintenance runs only if the shrink succeeded.
			If success Then
				' Defragment indices if needed
				Dim maxFragmentationPercent As Double = 0
				Dim averageFragmentationPercent As Double = 0
				Dim tableNameLine As String = ""
				Dim messageText As String

				' Fragmentation is measured before and after Database_MaintainIndices only for the
				' log messages. A failed measurement just omits its message and does not change
				' success.
				If Database_IndexFragmentation(maxFragmentationPercent, averageFragmentationPercent, False, connection, tableNameLine) Then
					messageText = "Performing Maintenance: Defragmenting indices: Maximum=" & maxFragmentationPercent.ToString("F0") & "%, Average=" & averageFragmentationPercent.ToString("F0") & "%"
					GenerateMessage_Common(messageText, clsDPMessage.MessageSeverity.Severity_Info, Nothing)
				End If

				' threadController and promptStatus are passed down, so the index work can report
				' progress and be cancelled through the same controller.
				If Not Database_MaintainIndices(connection, threadController, promptStatus) Then
					success = False
				End If

				If Database_IndexFragmentation(maxFragmentationPercent, averageFragmentationPercent, False, connection, tableNameLine) Then
					messageText = "Performing Maintenance: Defragmenting indices complete: Maximum=" & maxFragmentationPercent.ToString("F0") & "%, Average=" & averageFragmentationPercent.ToString("F0") & "%"
					GenerateMessage_Common(messageText, clsDPMessage.MessageSeverity.Severity_Info, Nothing)
				End If

			End If


			' The maintenance timestamps are written only after every earlier stage succeeded,
			' using database time rather than local time.
			If success Then
				g_DBAccess.GlobalStateAsDate("Last Maintenance", connection) = g_DBAccess.GetDatabaseTime(connection)
				' 1899-12-30 is the zero date of the OLE Automation date scheme, so "Last
				' Maintenance Required" is reset to that base value.
				g_DBAccess.GlobalStateAsDate("Last Maintenance Required", connection) = New DateTime(1899, 12, 30)
			End If

			If promptStatus IsNot Nothing Then
				promptStatus.ResetStatus()
				promptStatus.Description = "Restarting computers..."
			End If

			' Runs whenever g_DBAccess exists, whatever happened earlier, so computers are told to
			' resume even after a timeout or a failed stage. A failure here also fails the whole
			' call.
			If Not Database_AllComputers_RequestState(clsDPComputer.RequestedStateEnum.EndMaintenance, connection) Then
				success = False
			End If
		Else
			success = False
		End If

		Return success

	End Function

	''' <summary>
	''' Returns the project column for an ID, or Nothing when the query is empty, no row is found or
	''' reading the row throws.
	''' </summary>
	Public Function Database_ProjectColumnForProjectColumnID(projectColumnID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectColumn
		Dim projectColumn As clsDPProjectColumn = Nothing
		Dim qryString As String = clsDPProjectColumn.QueryStringForID(projectColumnID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					' Only the first row is used. An empty result returns Nothing without any
					' error message.
					If Not ds.EOF Then
						projectColumn = New clsDPProjectColumn(ds)
					End If
				Catch ex As Exception
				Finally
					' The data set is closed on every path, including after a swallowed exception,
					' so the connection is not left with an open reader.
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectColumn
	End Function

	''' <summary>
	''' Same lookup as by ID, but keyed on the data table ID plus the column name.
	''' </summary>
	Public Function Database_ProjectColumnForProjectDataTableIDAndColumnName(projectDataTableID As Integer, columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectColumn
		Dim projectColumn As clsDPProjectColumn = Nothing
		Dim qryString As String = clsDPProjectColumn.QueryStringForProjectDataTableIDAndColumnName(projectDataTableID, columnName)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						projectColumn = New clsDPProjectColumn(ds)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectColumn
	End Function

	''' <summary>
	''' Returns 0 when no column matches or on any error, so callers can treat 0 as not found.
	''' </summary>
	Public Function Database_ProjectColumnIDForProjectDataTableIDAndColumnName(projectDataTableID As Integer, columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
		Dim projectColumnID As Long = 0
		Dim qryString As String = clsDPProjectColumn.QueryStringForProjectDataTableIDAndColumnName(projectDataTableID, columnName)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						Dim projectColumn As New clsDPProjectColumn(ds)
						projectColumnID = projectColumn.ID
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectColumnID
	End Function

	''' <summary>
	''' Gets the projectColumn name for the specified ProjectColumnID from the database
	''' </summary>
	''' <param name="projectColumnID">The Project Column ID.</param>
	''' <param name="connection">The database connection.</param>
	''' <returns>If successful, returns the project column name; an empty string if an error</returns>
	Public Function Database_ProjectColumnNameForProjectColumnID(ByVal projectColumnID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Dim projectColumnName = ""
		Dim projectColumn As clsDPProjectColumn

		' Reuses the full column lookup, so any failure there becomes an empty string here.
		projectColumn = Database_ProjectColumnForProjectColumnID(projectColumnID, connection)
		If projectColumn IsNot Nothing Then
			projectColumnName = projectColumn.Name
		End If

		Return projectColumnName

	End Function

	Public Function Database_ProjectDataCleaningPercentComplete(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
		' Only the cleaned external-data table is consulted. A project without one reports 0
		' percent rather than an error.
		Dim projectDataTable = Database_ProjectDataTableForProjectID(projectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)
		If projectDataTable IsNot Nothing Then
			Return projectDataTable.CleaningPercentComplete
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Gets the projectDataTable from the database for a given projectDataTable ID.
	''' </summary>
	''' <param name="projectDataTableID">The ID of the projectDataTable to get.</param>
	''' <param name="connection">The database connection to use, or Nothing to create a temporary connection.</param>
	''' <returns>If successful, a clsDPProjectDataTable object; null if an error.</returns>
	Public Function Database_ProjectDataTableForID(ByVal projectDataTableID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectDataTable
		Dim projectDataTable As clsDPProjectDataTable = Nothing
		Dim qryString As String = clsDPProjectDataTable.QueryStringForID(projectDataTableID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						projectDataTable = New clsDPProjectDataTable(ds)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectDataTable
	End Function

	''' <summary>
	''' Gets the projectDataTable from the database for a given project ID.
	''' </summary>
	''' <param name="projectID">The project ID.</param>
	''' <param name="usage">The usage type associated with the project ID.</param>
	''' <param name="connection">The database connection to use, or Nothing to create a temporary connection.</param>
	''' <returns>If successful, a clsDPProjectDataTable object; null if an error.</returns>
	Public Function Database_ProjectDataTableForProjectID(ByVal projectID As Integer, Optional usage As clsDPProjectDataTable.UsageTypeEnum = clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectDataTable
		Dim projectDataTable As clsDPProjectDataTable = Nothing
		Dim qryString As String = clsDPProjectDataTable.QueryStringForProjectID(projectID, usage)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						projectDataTable = New clsDPProjectDataTable(ds)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectDataTable
	End Function

	''' <summary>
	''' Same query as Database_ProjectDataTableForProjectID. It returns the ID converted to Integer,
	''' or 0 when no table of that usage exists or on error.
	''' </summary>
	Public Function Database_ProjectDataTableIDForProjectID(ByVal projectID As Integer, Optional usage As clsDPProjectDataTable.UsageTypeEnum = clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
		Dim projectDataTableID As Integer = 0
		Dim qryString As String = clsDPProjectDataTable.QueryStringForProjectID(projectID, usage)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						Dim projectDataTable As New clsDPProjectDataTable(ds)
						projectDataTableID = CType(projectDataTable.ID, Integer)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectDataTableID
	End Function

	''' <summary>
	''' Gets the projectDataTable name for the specified projectDataTableID from the database
	''' </summary>
	''' <param name="projectDataTableID">The ID of the projectDataTable to get.</param>
	''' <param name="connection">The database connection to use, or Nothing to create a temporary connection.</param>
	''' <returns>If successful, returns the projectDataTable name; an empty string if an error</returns>
	Public Function Database_ProjectDataTableNameForID(ByVal projectDataTableID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Dim projectDataTableName = ""
		Dim qryString As String = clsDPProjectDataTable.QueryStringForID(projectDataTableID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						' Reads the TableName field straight from the row without building a
						' clsDPProjectDataTable object.
						projectDataTableName = CType(ds("TableName"), String)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return projectDataTableName

	End Function

	Public Function Database_ProjectDataTableStateForID(projectDataTableID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectDataTable.DataTableStateEnum
		' Starts as Unset, so a missing row, an unavailable database or a read error all return
		' Unset.
		Dim dataTableState As clsDPProjectDataTable.DataTableStateEnum = clsDPProjectDataTable.DataTableStateEnum.Unset
		Dim qryString As String = clsDPProjectDataTable.QueryStringForID(projectDataTableID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						' The stored State number is cast directly to the enum, with no check that
						' it is a defined member.
						dataTableState = CType(ds("State"), clsDPProjectDataTable.DataTableStateEnum)
					End If
				Catch ex As Exception
				Finally
					ds.Close()
					ds = Nothing
				End Try
			End If
		End If

		Return dataTableState
	End Function

	''' <summary>
	''' Builds display labels for the unary-encoding values of the project's Desired columns. When
	''' the same value appears on more than one column, each copy is prefixed with its column name,
	''' so every label can be told apart.
	''' </summary>
	Public Function Database_ProjectDesiredUnaryEncodingValues(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of String)

		Dim success As Boolean = True
		Dim encodingValuesList As New List(Of String)
		Dim encodingProjectColumnIDs As New List(Of Integer)
		' Desired columns hang off the raw external-data table. If that table does not exist, the
		' ID is 0, no query runs and the result is an empty list.
		Dim rawProjectDataTableID As Integer = Database_ProjectDataTableIDForProjectID(projectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw)

		If rawProjectDataTableID > 0 Then
			Dim projectColumnQueryResult As String
			Dim projectColumnDS As clsDPDataSetWrapper

			projectColumnQueryResult = clsDPProjectColumn.QueryStringForProjectDataTableID(rawProjectDataTableID, clsDPProjectColumn.UsageTypeEnum.Desired)
			If projectColumnQueryResult <> "" AndAlso g_DBAccess IsNot Nothing Then
				' Retrieve the desired ProjectColumn list
				projectColumnDS = g_DBAccess.GetDataSetWrapper(projectColumnQueryResult, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
				If projectColumnDS IsNot Nothing Then
					Try
						' First cycle - get the ProjectColumns
						While Not projectColumnDS.EOF AndAlso success
							' The two lists are filled in step, so index i of
							' encodingProjectColumnIDs always belongs to index i of
							' encodingValuesList. The later name lookup depends on this.
							encodingValuesList.Add(projectColumnDS("UnaryEncodingSourceValue"))
							encodingProjectColumnIDs.Add(projectColumnDS("RawProjectColumnID"))

							' Move to next item
							projectColumnDS.MoveNext()
						End While
					Catch ex As Exception
						' Both lists are cleared on error, so a partial read never produces a
						' partial result, and the failure is reported as a message.
						success = False
						encodingValuesList.Clear()
						encodingProjectColumnIDs.Clear()
						General_GenerateFailMessage(False, MethodBase.GetCurrentMethod(), clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", ""), "")
					Finally
						projectColumnDS.Close()
						projectColumnDS = Nothing
					End Try
				Else
					success = False
				End If
			Else
				success = False
			End If
		End If

		' A single value holding a pipe stands for a two-way encoding. For example, "Yes|No"
		' becomes "Yes" and "No", split at the first pipe only.
		If encodingValuesList.Count = 1 Then
			' See if the lone entry has a pipe symbol
			Dim loneEntry As String = encodingValuesList(0)
			Dim splitLoc As Integer = loneEntry.IndexOf("|")
			If splitLoc > -1 Then
				encodingValuesList.Clear()
				encodingValuesList.Add(loneEntry.Substring(0, splitLoc))
				encodingValuesList.Add(loneEntry.Substring(splitLoc + 1))
				' Keeps the ID list the same length as the value list after the split. The second
				' value gets ID 0.
				encodingProjectColumnIDs.Add(0)		' add a dummy value
			End If
		End If

		' Find the duplicates in encodingValuesList
		Dim duplicateFlags() As Boolean
		' Sized from 0 to Count, so it has one more slot than there are values. The loop below
		' sets only the slots that are used.
		ReDim duplicateFlags(0 To encodingValuesList.Count)
		Dim i, j As Integer
		For i = 0 To encodingValuesList.Count - 1
			duplicateFlags(i) = False
		Next
		' Pairwise comparison marks both members of every equal pair. The comparison uses the =
		' operator on strings, which follows the Option Compare setting.
		For i = 0 To encodingValuesList.Count - 2
			For j = i + 1 To encodingValuesList.Count - 1
				If encodingValuesList.Item(i) = encodingValuesList.Item(j) Then
					' We found a duplicate
					duplicateFlags(i) = True
					duplicateFlags(j) = True
				End If
			Next j
		Next i

		Dim encodingValues As New List(Of String)

		For i = 0 To encodingValuesList.Count - 1
			If duplicateFlags(i) Then		' Prepend the project column name to disambiguate the duplicates
				' Example: values ["A","B","A"] with IDs [5,6,7] give ["<name of 5>:A","B","<name
				' of 7>:A"]. The name is fetched per duplicate with one query each.
				encodingValues.Add(Database_ProjectColumnNameForProjectColumnID(encodingProjectColumnIDs.Item(i)) & ":" & encodingValuesList.Item(i))
			Else
				encodingValues.Add(encodingValuesList.Item(i))
			End If
		Next i


		' The working lists are cleared before returning. The caller receives only the new
		' encodingValues list.
		encodingValuesList.Clear()
		encodingProjectColumnIDs.Clear()

		Return encodingValues

	End Function

	''' <summary>
	''' Gets the project from the database for a given ID.
	''' </summary>
	''' <param name="projectID">The ID of the project to get.</param>
	''' <returns>If successful, a clsDPProject object; null if an error.</returns>
	Public Function Database_ProjectForID(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject
		Dim proj As clsDPProject = Nothing
		Dim ds As clsDPDataSetWrapper = Nothing
		Dim currentMethod As MethodBase = Reflection.MethodBase.GetCurrentMethod()
		Dim errorMessage As String = ""
		Dim success As Boolean = True
		Dim qryString As String = clsDPProject.QueryStringForID(projectID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			ds = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					' An empty result leaves proj as Nothing but success True, so a missing
					' project produces no failure message.
					If Not ds.EOF Then
						proj = New clsDPProject(ds)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, currentMethod)
					success = False
				Finally
					ds.Close()
					ds = Nothing
				End Try
			Else
				success = False
				' A null data set is reported using the database layer's last error text, labelled
				' "Load project."
				errorMessage = g_DBAccess.GetLastError("Load project.")
			End If
			If Not success Then
				proj = Nothing
			End If
		Else
			success = False
			errorMessage = "Database not available."
		End If

		' Called on every path with the success flag and message, so reporting is decided in one
		' place.
		General_GenerateFailMessage(success, currentMethod, errorMessage)

		Return proj

	End Function

	''' <summary>
	''' Gets the ProjectID associated with a given experiment.
	''' </summary>
	''' <param name="experimentID">The experiment ID.</param>
	Public Function Database_ProjectIDForExperiment(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
		' Loads the whole experiment only to read its ProjectID. It returns 0 when the experiment
		' cannot be loaded.
		Dim exper = Database_ExperimentForID(experimentID, connection)
		If exper IsNot Nothing Then
			Return exper.ProjectID
		Else
			Return 0
		End If
	End Function

	Public Function Database_ProjectIDForModel(modelID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
		Dim modl As clsDPModel = Database_ModelForModelID(modelID, connection)
		If modl IsNot Nothing Then
			Dim loc = modl.ProjectID
			' The model's resources are released before returning, because only its ProjectID is
			' needed here.
			modl.ReleaseResources()
			Return loc
		Else
			Return 0
		End If
	End Function

	Public Function Database_ProjectIDForTask(taskID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
		Dim task As clsDPTask = Database_TaskForID(taskID, connection)
		If task IsNot Nothing Then
			Dim loc = task.ProjectID
			task.ReleaseResources()
			' The task's ProjectID is converted to Integer after its resources have been released.
			Return CType(loc, Integer)
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Uses the same query and error reporting as Database_ProjectForID, but returns only the name.
	''' It returns an empty string on failure or when no row is found.
	''' </summary>
	Public Function Database_ProjectNameForProjectID(projectID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Dim projectName As String = ""
		Dim ds As clsDPDataSetWrapper = Nothing
		Dim currentMethod As MethodBase = Reflection.MethodBase.GetCurrentMethod()
		Dim errorMessage As String = ""
		Dim success As Boolean = True
		Dim qryString As String = clsDPProject.QueryStringForID(projectID)

		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			ds = g_DBAccess.GetDataSetWrapper(qryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)

			If ds IsNot Nothing Then
				Try
					If Not ds.EOF Then
						Dim proj As New clsDPProject(ds)
						projectName = proj.Name
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, currentMethod)
					success = False
				Finally
					ds.Close()
					ds = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load project.")
			End If
		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, currentMethod, errorMessage)

		Return projectName
	End Function

	''' <summary>
	''' Determines if there is any Data in any Model table that needs to be processed (for example, Encoding should be computed)
	''' </summary>
	''' <returns>True if Fitting is required</returns>
	Public Function Database_ProjectProcessingRequired(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		If g_DBAccess Is Nothing Then
			Return False
		End If
		' The query is built from the database clock rather than the local clock, so the
		' time-based condition matches the server. The result is True as soon as the query returns
		' any row.
		Dim qryString As String = clsDPModel.QueryStringForProjectProcessingRequired(g_DBAccess.GetDatabaseTime(connection))
		If qryString <> "" AndAlso g_DBAccess IsNot Nothing Then
			Return g_DBAccess.QueryHasData(qryString)
		Else
			Return False
		End If
	End Function

#End Region


End Module
