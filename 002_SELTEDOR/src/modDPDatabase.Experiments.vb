' Wraps database lookups and existence checks for experiments, experiment columns, tasks, models,
' column statistics and data allocations, all through the shared g_DBAccess object. Most functions
' get SQL from a static QueryStringFor... method on the matching entity class and then either open
' a data set wrapper and build one object from its first row, or ask QueryHasData for a yes/no
' answer, or read one scalar. Data set wrappers are closed in a Finally block, and failures end in
' Nothing, 0 or False, often reported through General_GenerateFailMessage. The ID and name helpers
' call the object loaders and pull one field from the result. The optional connection is passed
' ByRef through every call, so a caller can run all lookups on its own connection.
Imports System.Reflection

Partial Module modDPDatabase

	''' <summary>
	''' Builds a SQL aggregate that counts rows whose column equals the value. For example, column
	''' Color with value O'Neil and isString True gives SUM(CASE WHEN (&lt;quoted Color&gt; =
	''' 'O''Neil') THEN 1 ELSE 0 END). An empty column name returns an empty string, so callers can
	''' test for "" before adding the clause.
	''' </summary>
	Public Function Database_ColumnStatistics_ValueCount_Clause(
	 ByVal columnName As String,
	 ByVal value As String,
	 ByVal isString As Boolean) As String

		Dim queryString As String = ""

		If columnName <> "" Then
			queryString = "SUM(CASE WHEN "
			If (isString) Then
				' A null value becomes an empty string, and each single quote is doubled so the
				' text stays one SQL string literal.
				queryString &= "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " = '" & If(value, "").Replace("'", "''") & "')"
			Else
				' A non-string value is inserted exactly as given, so the caller must supply text
				' that is already a valid SQL literal, such as 42 or 3.5.
				queryString &= "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " = " & value & ")"
			End If
			queryString &= " THEN 1 ELSE 0 END)"
		End If

		Return queryString

	End Function

	''' <summary>
	''' When g_DBAccess already exists, serverName, authType, login and password are not used, and
	''' the check runs on the shared object. The result is whatever DatabaseExistsOnServer returns
	''' with True as its first argument. errorMessage is handed to both the constructor and that
	''' call.
	''' </summary>
	Public Function Database_CreateDatabaseOnServer(
	  ByVal serverName As String,
	  ByVal authType As clsDPDatabaseAccess.AuthenticationTypeEnum,
	  ByVal login As String,
	  ByVal password As String,
	  Optional ByRef errorMessage As String = "") As Boolean

		Dim wasSuccessful As Boolean = False

		If (g_DBAccess Is Nothing) Then
			' A temporary SQL Server access object is built from the arguments only because there
			' is no shared one yet. It is not stored in g_DBAccess.
			Dim localDBAccess As clsDPDatabaseAccess = New clsDPDatabaseAccess_SQLServer(serverName, authType, login, password, errorMessage)
			wasSuccessful = localDBAccess.DatabaseExistsOnServer(True, False, errorMessage)
		Else
			wasSuccessful = g_DBAccess.DatabaseExistsOnServer(True, False, errorMessage)
		End If

		Return wasSuccessful

	End Function

	''' <summary>
	''' Returns the allocation from the first row of the defaults query, or Nothing when there is no
	''' database, no row or a failure. Without a database, errorMessage stays empty, unlike the
	''' experiment loaders below.
	''' </summary>
	Public Function Database_DataAllocationForDefaults(
	 ByVal usage As clsDPDataAllocation.UsageTypeEnum,
	 ByVal quality As clsDPDataAllocation.DefaultQualityEnum,
	 ByVal sequential As Boolean,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation

		Dim item As clsDPDataAllocation = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Dim queryString As String = clsDPDataAllocation.QueryStringForDefaults(usage, quality, sequential)
			' The caller's connection is passed ByRef, so the query runs on the connection the
			' caller supplied.
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then
				Try
					' No row is not treated as a failure: item stays Nothing while success stays
					' True.
					If Not dataSetWrapper.EOF Then
						item = New clsDPDataAllocation(dataSetWrapper)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					' The wrapper is closed whether or not the constructor threw.
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load data allocation.")
			End If

			' Ensures that a failed load never hands back an object.
			If (Not success) Then
				item = Nothing
			End If

		Else
			success = False
		End If

		' Called on every path, with the current method's reflected name and the collected error
		' text.
		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return item

	End Function

	''' <summary>
	''' Same flow as the defaults loader, keyed by allocation ID. It returns Nothing for a missing
	''' row, a missing database or an error.
	''' </summary>
	Public Function Database_DataAllocationForID(
	 ByVal id As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation

		Dim item As clsDPDataAllocation = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Dim queryString As String = clsDPDataAllocation.QueryStringForID(id)
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then
				Try
					If Not dataSetWrapper.EOF Then
						item = New clsDPDataAllocation(dataSetWrapper)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load data allocation.")
			End If

			If (Not success) Then
				item = Nothing
			End If

		Else
			success = False
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return item

	End Function

	''' <summary>
	''' Returns 0 whenever the loader returns Nothing, so 0 means "no allocation" and cannot be told
	''' apart from a real ID of 0.
	''' </summary>
	Public Function Database_DataAllocationIDForDefaults(
	 ByVal usage As clsDPDataAllocation.UsageTypeEnum,
	 ByVal quality As clsDPDataAllocation.DefaultQualityEnum,
	 ByVal sequential As Boolean,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim id As Integer = 0
		Dim item As clsDPDataAllocation = Database_DataAllocationForDefaults(usage, quality, sequential, connection)
		If Not item Is Nothing Then
			id = CInt(item.ID)
		End If

		Return id

	End Function

	''' <summary>
	''' Always builds a fresh SQL Server access object from the arguments and ignores g_DBAccess.
	''' success is filled by the callee, and is set to False here only when the constructor or the
	''' check throws; exists then stays False.
	''' </summary>
	Public Function Database_DatabaseExistsOnServer(
	  ByVal serverName As String,
	  ByVal authType As clsDPDatabaseAccess.AuthenticationTypeEnum,
	  ByVal login As String,
	  ByVal password As String,
	  ByRef success As Boolean,
	  Optional ByRef errorMessage As String = "") As Boolean

		Dim exists As Boolean = False

		Try
			Dim localDBAccess As clsDPDatabaseAccess = New clsDPDatabaseAccess_SQLServer(serverName, authType, login, password, "")
			exists = localDBAccess.DatabaseExistsOnServer(False, success, errorMessage)
		Catch ex As Exception
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
			success = False
		End Try

		Return exists

	End Function

	''' <summary>
	''' Returns True only when the cleaning query returns at least one row. An empty query or a
	''' missing database gives False.
	''' </summary>
	Public Function Database_DataCleaningNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True
		Dim passed As Boolean = False

		Dim queryString As String = clsDPProjectDataTable.QueryStringForCleaningProcessing()

		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			passed = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
		Else
			success = False
		End If

		Return passed

	End Function

	''' <summary>
	''' Finds the table's index column through EnumColumnNames, then deletes the row with that index
	''' value. For example, table tblX, index column Idx and index 5 give DELETE FROM tblX WHERE
	''' (((tblX.Idx)=5));. tableName is concatenated directly, so it must be a literal table name.
	''' </summary>
	Public Function Database_DeleteEnumValue(
	 ByVal tableName As String,
	 ByVal index As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True

		If Not g_DBAccess Is Nothing Then

			Dim indexColumnName As String = ""
			Dim duplicateCheckExclusions As String = ""
			success = g_DBAccess.EnumColumnNames(tableName, indexColumnName, duplicateCheckExclusions, connection)

			If (success) Then

				Dim errorMessage As String = ""

				Dim queryString As String = "DELETE FROM " & tableName & " WHERE (((" & tableName & "." & indexColumnName & ")=" & index & "));"
				' The result of ExecuteSQL becomes the function's result. The error text it fills
				' stays local to this block.
				success = g_DBAccess.ExecuteSQL(queryString, errorMessage, connection, True, 30, False, False, 0)

			End If

		Else
			success = False
		End If

		Return success

	End Function

	''' <summary>
	''' True only when both pending-delete queries could be built and at least one of them returns
	''' rows. If either query string is empty, the result is False even when the other query found
	''' items.
	''' </summary>
	Public Function Database_DeleteObjectsNeeded(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim hasItems As Boolean
		Dim success As Boolean = True

		If Not g_DBAccess Is Nothing Then

			Dim queryString As String = clsDPProject.QueryStringForDeletePending()
			If queryString <> "" Then
				hasItems = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
			Else
				success = False
			End If

			queryString = clsDPExperiment.QueryStringForDeletePending()
			If queryString <> "" Then
				' OrElse skips the experiment query once the project query has already found rows.
				hasItems = hasItems OrElse g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
			Else
				success = False
			End If

		Else
			success = False
		End If

		Return success AndAlso hasItems

	End Function

	''' <summary>
	''' Loads the whole task only to read its display name, and releases it straight afterwards. A
	''' task that cannot be loaded gives "".
	''' </summary>
	Public Function Database_DisplayNameForTaskID(
	 ByVal taskID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

		Dim name As String

		Dim task As clsDPTask = Database_TaskForID(taskID, connection)
		If Not task Is Nothing Then
			name = task.DisplayName
			task.ReleaseResources()
		Else
			name = ""
		End If

		Return name

	End Function

	''' <summary>
	''' Same load pattern as the allocation loaders. A missing database here sets the text "Database
	''' not available." so the fail message has content.
	''' </summary>
	Public Function Database_ExperimentForID(
	 ByVal experimentID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperiment

		Dim item As clsDPExperiment = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			' Load the item.
			Dim queryString As String = clsDPExperiment.QueryStringForID(experimentID)
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then
				Try
					If Not dataSetWrapper.EOF Then
						item = New clsDPExperiment(dataSetWrapper)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load experiment.")
			End If

			If (Not success) Then
				item = Nothing
			End If

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return item

	End Function

	''' <summary>
	''' Loads the model, copies its ExperimentID, then releases the model. Returns 0 when the model
	''' cannot be loaded.
	''' </summary>
	Public Function Database_ExperimentIDForModel(
	 ByVal modelID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim experimentID As Integer

		Dim model As clsDPModel = Database_ModelForModelID(modelID, connection)
		If Not model Is Nothing Then
			experimentID = model.ExperimentID
			model.ReleaseResources()
		Else
			experimentID = 0
		End If

		Return experimentID

	End Function

	''' <summary>
	''' Same as the model variant, but reads ExperimentID from the task loaded by
	''' Database_TaskForID.
	''' </summary>
	Public Function Database_ExperimentIDForTask(
	 ByVal taskID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim experimentID As Integer

		Dim task As clsDPTask = Database_TaskForID(taskID, connection)
		If Not task Is Nothing Then
			experimentID = task.ExperimentID
			task.ReleaseResources()
		Else
			experimentID = 0
		End If

		Return experimentID

	End Function

	''' <summary>
	''' Loads one experiment column by ID. Nothing means not found, no database or an error.
	''' </summary>
	Public Function Database_ExperimentColumnForID(
	 ByVal experimentColumnID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperimentColumn

		Dim item As clsDPExperimentColumn = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			' Load the item.
			Dim queryString As String = clsDPExperimentColumn.QueryStringForID(experimentColumnID)
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then
				Try
					If Not dataSetWrapper.EOF Then
						item = New clsDPExperimentColumn(dataSetWrapper)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load experiment.")
			End If

			If (Not success) Then
				item = Nothing
			End If

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return item

	End Function

	''' <summary>
	''' Returns the ID of the first row of the best-chain-score query and writes that row's
	''' ImprovementChainScore into bestScore. When there is no row or a failure, it returns 0 and
	''' leaves bestScore at the caller's value. No fail message is generated here.
	''' </summary>
	Public Function Database_ExperimentColumnIDForBestImprovementChainScore(
	 ByVal chainColumnID As Integer,
	 Optional ByRef bestScore As Double = 0,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim colExpID As Integer = 0

		Dim success As Boolean = True

		Dim queryString As String = clsDPExperimentColumn.QueryStringForBestImprovementChainScore(chainColumnID)
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

			' Get the data.
			'=======================================================================================================
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then

				Try

					If Not (dataSetWrapper.EOF) Then
						Dim colExp As New clsDPExperimentColumn(dataSetWrapper)
						colExpID = CInt(colExp.ID)
						bestScore = colExp.ImprovementChainScore
					End If

				Catch
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try

			Else
				success = False
			End If
			'=======================================================================================================

		Else
			success = False
		End If

		Return colExpID

	End Function

	''' <summary>
	''' Finds the experiment column produced by one output of a source task, keyed by task ID,
	''' subtask number and output index. The outer Try also covers the query builder and
	''' GetDataSetWrapper, so their exceptions become a reported failure instead of escaping.
	''' </summary>
	Public Function Database_ExperimentColumnForSourceTaskID(
	 ByVal sourceTaskID As Integer,
	 ByVal subtaskNumber As Integer,
	 ByVal outputIndex As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperimentColumn

		Dim colExp As clsDPExperimentColumn = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Try

				' Load the item.
				Dim queryString As String = clsDPExperimentColumn.QueryStringForSourceTaskID(sourceTaskID, subtaskNumber, outputIndex)
				' An empty query string counts as a failure, with the message "Could not get
				' query."
				If queryString <> "" Then
					Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
					If Not dataSetWrapper Is Nothing Then
						Try
							If Not dataSetWrapper.EOF Then
								colExp = New clsDPExperimentColumn(dataSetWrapper)
							End If
						Catch ex As Exception
							errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
							success = False
						Finally
							dataSetWrapper.Close()
							dataSetWrapper = Nothing
						End Try
					Else
						success = False
						errorMessage = g_DBAccess.GetLastError("Load experiment column.")
					End If
				Else
					success = False
					errorMessage = "Could not get query."
				End If

				If (Not success) Then
					colExp = Nothing
				End If

			Catch ex As Exception
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
			End Try

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return colExp

	End Function

	''' <summary>
	''' Reads the TaskID field from the first row of the highest-pending-neural-task query. It
	''' returns 0 for no row, no query, no database or an error.
	''' </summary>
	Public Function Database_ExperimentColumnHighestPendingNeuralTaskID(
	 ByVal experimentColumnID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim taskID As Integer = 0

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Try

				Dim queryString As String = clsDPTaskColumn.QueryStringForExperimentColumnIDHighestPendingNeuralTaskID(experimentColumnID)
				If queryString <> "" Then
					Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
					If Not dataSetWrapper Is Nothing Then
						Try
							If Not dataSetWrapper.EOF Then
								' Only the TaskID field is read; no task object is built.
								taskID = CInt(dataSetWrapper("TaskID", False))
							End If
						Catch ex As Exception
							errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
							success = False
						Finally
							dataSetWrapper.Close()
							dataSetWrapper = Nothing
						End Try
					Else
						success = False
						errorMessage = g_DBAccess.GetLastError("Get task ID")
					End If
				Else
					success = False
					errorMessage = "Could not get query."
				End If

				If (Not success) Then
					taskID = 0
				End If

			Catch ex As Exception
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
			End Try

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return taskID

	End Function

	''' <summary>
	''' Wraps the column loader and returns its ID, or 0 when no column was loaded.
	''' </summary>
	Public Function Database_ExperimentColumnIDForSourceTaskID(
	 ByVal sourceTaskID As Integer,
	 ByVal subtaskNumber As Integer,
	 ByVal outputIndex As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim colExpID As Integer = 0

		Dim colExp As clsDPExperimentColumn = Database_ExperimentColumnForSourceTaskID(sourceTaskID, subtaskNumber, outputIndex, connection)
		If Not colExp Is Nothing Then
			colExpID = CInt(colExp.ID)
		End If

		Return colExpID

	End Function

	Public Function Database_ExperimentColumnIDUsedInActiveModel(
	  ByVal experimentColumnID As Integer,
	  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim used As Boolean

		Dim queryString As String = clsDPModelInput.QueryStringForExperimentColumnIDUsedInActiveModel(experimentColumnID)
		' A missing query or database therefore reports the column as used. False only ever comes
		' from a query that actually ran and found no rows.
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			used = g_DBAccess.QueryHasData(queryString, connection, True, True, Nothing)
		Else
			Return True		' If we don't know for sure, we assume the worst
		End If

		Return used

	End Function

	Public Function Database_ExperimentColumnIDUsedInActiveTask(
	  ByVal experimentColumnID As Integer,
	  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim used As Boolean

		Dim queryString As String = clsDPTaskColumn.QueryStringForExperimentColumnIDUsedInActiveTask(experimentColumnID)
		' Same rule as the model check: only a query that ran and found no rows yields False.
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			used = g_DBAccess.QueryHasData(queryString, connection, True, True, Nothing)
		Else
			Return True		' If we don't know for sure, we assume the worst
		End If

		Return used

	End Function

	''' <summary>
	''' Reads the AvgCount field of the query's single result as a Long and narrows it with CInt. A
	''' value outside the Integer range makes CInt throw, and that is not caught here. success and
	''' errorMessage are passed into the call and then feed the fail message.
	''' </summary>
	Public Function Database_ExperimentColumnNthHighestContributionCount(
	 ByVal experimentID As Integer,
	 ByVal numberOfColumns As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim nthHighestContributionCount As Integer = 0
		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Dim queryString As String = clsDPExperimentColumn.QueryStringForNthHighestContributionCountForExperiment(experimentID, numberOfColumns)
			nthHighestContributionCount = CInt(g_DBAccess.GetSingleValueAsLong(queryString, connection, 0, 60, success, "AvgCount", False, False, True, errorMessage))

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return nthHighestContributionCount

	End Function

	''' <summary>
	''' Loads the statistics row for one column and one data allocation set, building the full
	''' statistics object from the first row.
	''' </summary>
	Public Function Database_ExperimentColumnStatisticsForExperimentColumnIDAndDataAllocationSet(
	  ByVal experimentColumnID As Integer,
	  ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum,
	  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperimentColumnStatistics

		Dim statsID As clsDPExperimentColumnStatistics = Nothing

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			' Load the item.
			Dim queryString As String = clsDPExperimentColumnStatistics.QueryStringForExperimentColumnIDAndType(experimentColumnID, dataAllocationSet)
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then
				Try
					If Not dataSetWrapper.EOF Then
						statsID = New clsDPExperimentColumnStatistics(dataSetWrapper)
					End If
				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load statistics.")
			End If

			If (Not success) Then
				statsID = Nothing
			End If

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return statsID

	End Function

	''' <summary>
	''' Runs the same query as the loader above but reads only the ID field. This avoids building
	''' the object, and 0 means not found or failed.
	''' </summary>
	Public Function Database_ExperimentColumnStatisticsIDForExperimentColumnIDAndDataAllocationSet(
	 ByVal experimentColumnID As Integer,
	 ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

		Dim statsID As Integer = 0

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If Not g_DBAccess Is Nothing Then

			Dim queryString As String = clsDPExperimentColumnStatistics.QueryStringForExperimentColumnIDAndType(experimentColumnID, dataAllocationSet)
			Dim dataSetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
			If Not (dataSetWrapper) Is Nothing Then

				Try

					If Not (dataSetWrapper.EOF) Then
						statsID = CInt(dataSetWrapper("ID", False))
					End If

				Catch ex As Exception
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
					success = False
				Finally
					dataSetWrapper.Close()
					dataSetWrapper = Nothing
				End Try

			Else
				success = False
				errorMessage = g_DBAccess.GetLastError("Load statistics ID.")
			End If

			If Not success Then
				statsID = 0
			End If

		Else
			success = False
			errorMessage = "Database not available."
		End If

		General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")

		Return statsID

	End Function

	''' <summary>
	''' True when the full-model query returns rows. Unlike the "used in active" checks, a missing
	''' query or database gives False here.
	''' </summary>
	Public Function Database_ExperimentHasFullModel(ByVal experimentID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim hasItems As Boolean

		Dim queryString As String = clsDPModel.QueryStringForExperimentHasFullModel(experimentID)
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			hasItems = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
		Else
			hasItems = False
		End If

		Return hasItems

	End Function

	''' <summary>
	''' Same existence check as above, using the completed-base-model query.
	''' </summary>
	Public Function Database_ExperimentHasCompletedBaseModel(ByVal experimentID As Integer,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim hasItems As Boolean

		Dim queryString As String = clsDPModel.QueryStringForExperimentHasCompletedBaseModel(experimentID)
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			hasItems = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
		Else
			hasItems = False
		End If

		Return hasItems

	End Function

	''' <summary>
	''' True when a task with this display name exists in the experiment. The name and the
	''' neural-potential exclusion flag are both passed to the query builder.
	''' </summary>
	Public Function Database_ExperimentHasTaskName(
	 ByVal experimentID As Integer,
	 ByVal displayName As String,
	 Optional ByVal excludeNeuralPotentialTasks As Boolean = False,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim hasItems As Boolean

		Dim queryString As String = clsDPTask.QueryStringForDisplayNameInExperiment(experimentID, displayName, excludeNeuralPotentialTasks)
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			hasItems = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
		Else
			hasItems = False
		End If

		Return hasItems

	End Function

	''' <summary>
	''' True when the experiment has at least one task, optionally not counting neural potential
	''' tasks. An empty query or a missing database gives False.
	''' </summary>
	Public Function Database_ExperimentHasTasks(
	 ByVal experimentID As Integer,
	 Optional ByVal excludeNeuralPotentialTasks As Boolean = False,
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim hasItems As Boolean

		Dim queryString As String = clsDPTask.QueryStringForExperimentID(experimentID, excludeNeuralPotentialTasks)
		If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
			hasItems = g_DBAccess.QueryHasData(queryString, connection, False, True, Nothing)
		Else
			hasItems = False
		End If

		Return hasItems

	End Function

End Module
