''' <summary>
''' Keeps one stored record per project data table (raw external data, its cleaned copy, a routing
''' table or generated data) and manages the physical database table that record names. A raw table
''' is paired with a cleaned sibling. The sibling's constructor builds its target columns through
''' PerformCleaning_CreateTargetTable and leaves it pending. Once the state has moved to
''' CleanData_Processing, PerformCleaning copies rows through PerformCleaning_GenerateData and
''' PerformCleaning_GenerateRow, applying missing-value, outlier, unary-encoding and
''' prediction-offset rules, and then updates experiment columns, the project and column statistics.
''' State changes go through SetState under a record lock, which enforces ownership by the cleaning
''' computer; PerformCleaning_UpdateStatus writes progress heartbeats and HandleDelinquent returns
''' stalled work to pending. Columns and the owning project are cached lazily by Storage_LoadColumns
''' and Storage_LoadProject and freed in ReleaseResources.
''' </summary>
Friend Class clsDPProjectDataTable
	Inherits clsDPObject
	Public Const Object_ClassNameConst As String = "clsDPProjectDataTable"
	Public Const Object_ClassFriendlyNameConst As String = "Project Data Table"
	''' <summary>
	''' Name of the storage table that holds these records, not of the data tables they describe;
	''' the shared QueryStringFor functions at the end all select from it.
	''' </summary>
	Public Const Storage_TableNameConst As String = "ProjectDataTables"

	''' <summary>
	''' Parts used to build physical table names. For example, a raw table "Sales" in project 7 gets
	''' a cleaned sibling named "Sales_Clean_ProjectID7", and a routing table for project 7 and
	''' experiment 3 is named "ProjectRouting_7_3".
	''' </summary>
	Public Const TableName_Suffix_Clean As String = "_Clean"
	Public Const TableName_Suffix_Project As String = "_ProjectID"
	Public Const TableName_Prefix_ProjectRouting As String = "ProjectRouting_"

	''' <summary>
	''' Column names of a physical routing table: each row links a SourceRow index to a TargetRow
	''' index and carries a Segment value, all created as integer columns by the routing
	''' constructor.
	''' </summary>
	Public Const s_Routing_SourceRow As String = "SourceRow"
	Public Const s_Routing_TargetRow As String = "TargetRow"
	Public Const s_Routing_Segment As String = "Segment"

	''' <summary>
	''' A CleanData_Processing table whose last status time is older than this many minutes of
	''' database time counts as stalled; HandleDelinquent and QueryStringForDelinquent both use it,
	''' so the query and the check agree.
	''' </summary>
	Public Const CLEANING_DELINQUENT_MINUTES As Integer = 15

	''' <summary>
	''' PerformCleaning_UpdateStatus writes progress only when more than this many seconds have
	''' passed since the last write, which keeps per-row calls from writing the record on every row.
	''' </summary>
	Public Const CLEANING_UPDATE_FREQUENCY_SECONDS As Integer = 1
	''' <summary>
	''' Seconds, measured on the local clock against m_LastProjectUpdate, between forced project
	''' refreshes during cleaning; each refresh is what detects that the project was deleted
	''' mid-run.
	''' </summary>
	Public Const CLEANING_UPDATE_PROJECT_SECONDS As Integer = 60

	Public Enum UsageTypeEnum
		Unset = 0
		ExternalData_Raw
		ExternalData_Clean
		RoutingTable
		GeneratedData
	End Enum
	''' <summary>
	''' Values are stored as integers in the State column and used as indexes into
	''' DataTableStateEnumString (RawData is 3, CleanData_PendingProcessing 5, CleanData_Processing
	''' 6, CleanData 7, GarbageCollected 8). A cleaned table starts Unset, becomes
	''' CleanData_PendingProcessing after its target table is built, is cleaned while
	''' CleanData_Processing and closes as CleanData; SetState refuses any change away from
	''' GarbageCollected.
	''' </summary>
	Public Enum DataTableStateEnum
		Unset = 0
		_Unused1_
		_Unused2_
		RawData
		CleanData_PendingColumns
		CleanData_PendingProcessing
		CleanData_Processing
		CleanData
		GarbageCollected
		CleanData_Failed
	End Enum
	''' <summary>
	''' Display text indexed by the numeric state value, ten entries for the ten enum values; it
	''' must keep the same order as DataTableStateEnum or SetState and PerformCleaning_UpdateStatus
	''' will report the wrong state names.
	''' </summary>
	Public Shared DataTableStateEnumString() As String = {"Unset",                    '  0
	 "Unset2",           ' 1
	 "Unset3",           ' 2
	  "RawData",
	 "CleanData_PendingColumns",
	  "CleanData_PendingProcessing",
	  "CleanData_Processing",
	  "CleanData",
	  "GarbageCollected",
	  "CleanData_Failed"}

	''' <summary>
	''' Physical table in the database that holds this table's rows; every SQL statement built in
	''' this class uses it unquoted.
	''' </summary>
	Protected m_TableName As String				' Name of the actual table.
	Protected m_State As DataTableStateEnum		' Current state
	Protected m_ProjectID As Integer			' Owning project ID
	Protected m_Usage As UsageTypeEnum
	''' <summary>
	''' Zero marks an internal table; only internal tables are dropped by RequestGarbageCollection
	''' and Storage_Delete_Children.
	''' </summary>
	Protected m_ExternalDataSourceID As Integer
	Protected m_GeneratingExperimentID As Integer
	Protected m_GeneratingTaskID As Integer
	''' <summary>
	''' On a cleaned table this holds the ID of its raw source; the cleaned-table constructor also
	''' writes the new cleaned ID back into the raw table's own field through
	''' SetSiblingProjectDataTableID.
	''' </summary>
	Protected m_SiblingProjectDataTableID As Integer
	''' <summary>
	''' Database time of the last progress heartbeat while cleaning; the sentinel date assigned in
	''' Clear means no heartbeat yet.
	''' </summary>
	Protected m_LastCleaningStatusTime As DateTime
	''' <summary>
	''' Stored as a fraction, not a percentage: 250 of 1000 rows gives 0.25, and a zero row count
	''' gives -1.
	''' </summary>
	Protected m_CleaningPercentComplete As Double
	''' <summary>
	''' Computer that currently owns CleanData_Processing; SetState sets it on entering that state
	''' and resets it to 0 on any other change.
	''' </summary>
	Protected m_CleaningComputerID As Integer

	''' <summary>
	''' Lazily loaded column definitions; Nothing means either not loaded yet or the last load
	''' failed, so the next Storage_LoadColumns call retries.
	''' </summary>
	Protected m_Columns As List(Of clsDPProjectColumn)		' Column definitions
	''' <summary>
	''' In-memory copy of a routing table filled by LoadIntoMemory; m_MemoryTableSortColumn records
	''' which routing column its rows are currently sorted by, so the Memory_ lookups re-sort only
	''' when needed.
	''' </summary>
	Protected m_MemoryDataTable As DataTable = Nothing

	Protected m_MemoryTableSortColumn As String

	''' <summary>
	''' Owning project, loaded on demand by Storage_LoadProject; m_LastProjectUpdate is the local
	''' time it was last loaded or refreshed.
	''' </summary>
	Protected m_Project As clsDPProject = Nothing
	Protected m_LastProjectUpdate As DateTime
	Protected m_ProjectLoadedLocally As Boolean

	''' <summary>
	''' Field names of the stored record; Storage_VerifyTable_ClassSpecific,
	''' Storage_Reload_ClassSpecific and Storage_Write_ClassSpecific must all use the same set.
	''' </summary>
	Public Const s_TableName As String = "TableName"
	Public Const s_State As String = "State"
	Public Const s_ProjectID As String = "ProjectID"
	Public Const s_Usage As String = "Usage"
	Public Const s_ExternalDataSourceID As String = "ExternalDataSourceID"
	Public Const s_GeneratingExperimentID As String = "GeneratingExperimentID"
	Public Const s_GeneratingTaskID As String = "GeneratingTaskID"
	Public Const s_SiblingProjectDataTableID As String = "SiblingProjectDataTableID"
	Public Const s_LastCleaningStatusTime As String = "LastCleaningStatusTime"
	Public Const s_CleaningPercentComplete As String = "CleaningPercentComplete"
	Public Const s_CleaningComputerID As String = "CleaningComputerID"

	''' <summary>
	''' Field that only Storage_VerifyRelationships_ClassSpecific still refers to, and only to
	''' remove its old relationship.
	''' </summary>
	Public Const s_LEGACY_GeneratingModelID As String = "GeneratingModelID"

	Public Sub New()
		MyBase.New(False)
	End Sub
	''' <summary>
	''' Fills the fields from the current row of an already positioned data set through
	''' Storage_Reload.
	''' </summary>
	Public Sub New(dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)

		' Call the load routine
		Storage_Reload(dataWrapper, "")
	End Sub
	' New table for project raw data
	Public Sub New(projectID As Integer, experimentID As Integer, taskID As Integer, externalDataSourceID As Integer, tableName As String, newUsage As UsageTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		' Writes the record straight away with Storage_Add; generated data is created already
		' CleanData because it never passes through cleaning, while every other usage starts as
		' RawData.
		MyBase.New(False)

		m_ProjectID = projectID
		m_GeneratingExperimentID = experimentID
		m_GeneratingTaskID = taskID
		m_ExternalDataSourceID = externalDataSourceID
		m_TableName = tableName
		m_Usage = newUsage
		If (m_Usage = UsageTypeEnum.GeneratedData) Then
			m_State = DataTableStateEnum.CleanData
		Else
			m_State = DataTableStateEnum.RawData
		End If
		Storage_Add(connection)
	End Sub
	' New table for project cleaned data
	Public Sub New(sourceTable As clsDPProjectDataTable, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(False)

		m_ProjectID = sourceTable.ProjectID
		m_ExternalDataSourceID = 0
		' The name is derived from the source, as in "Sales" becoming "Sales_Clean_ProjectID7", so
		' each raw table has one cleaned name per project.
		m_TableName = (sourceTable.TableName & TableName_Suffix_Clean) & TableName_Suffix_Project & m_ProjectID
		m_SiblingProjectDataTableID = sourceTable.ID
		m_State = DataTableStateEnum.Unset
		' Only a raw external table can be cleaned. The steps run in order: store the record,
		' require a positive ID, build the target table and columns, then link the raw table back.
		' A failed target build deletes the record just stored; every failure leaves ID 0 and
		' IsValid False, which callers must check.
		If (sourceTable.Usage = UsageTypeEnum.ExternalData_Raw) Then
			m_Usage = UsageTypeEnum.ExternalData_Clean
			If (Storage_Add(connection)) Then
				If (ID > 0L) Then
					If (PerformCleaning_CreateTargetTable(sourceTable, connection)) Then
						sourceTable.SetSiblingProjectDataTableID(ID, connection)
					Else
						Storage_Delete("", connection, Nothing)
						m_ID = 0
						m_IsValid = False
					End If
				Else
					m_ID = 0
					m_IsValid = False
				End If
			Else
				m_ID = 0
				m_IsValid = False
			End If
		Else
			m_ID = 0
			m_IsValid = False
		End If
	End Sub
	' New table for routing table
	Public Sub New(projectID As Integer, experimentID As Integer, _
	 rowSequenceArray() As Integer, rowSegmentArray() As Integer, _
	 Optional threadController As clsDPThreadController = Nothing, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		' Creates and fills a routing table in one step: store the record, ensure the three
		' integer routing columns exist, index SourceRow and TargetRow, then write one row per
		' entry of rowSequenceArray.
		MyBase.New(False)

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		m_ProjectID = projectID

		m_GeneratingExperimentID = experimentID

		' For example, project 7 with experiment 3 gives "ProjectRouting_7_3", and experiment 0
		' gives "ProjectRouting_7"; QueryStringForRoutingTable finds the record by project and
		' experiment.
		m_TableName = TableName_Prefix_ProjectRouting & projectID
		If (experimentID > 0) Then m_TableName &= "_" & experimentID

		m_Usage = UsageTypeEnum.RoutingTable

		success = Storage_Add(connection)
		If (success) Then
			' Each column check runs only if the previous step succeeded; the first failure stops
			' the chain and keeps errorMessage from that call.
			success = g_DBAccess.ColumnExists(m_TableName, s_Routing_SourceRow, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", errorMessage)
			If (Not success) Then
				success = False
			Else
				success = g_DBAccess.ColumnExists(m_TableName, s_Routing_TargetRow, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", errorMessage)
				If (Not success) Then
					success = False
				Else
					success = g_DBAccess.ColumnExists(m_TableName, s_Routing_Segment, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", errorMessage)
					If (Not success) Then
						success = False
					Else
						' Index slots 1 and 2 on the physical routing table cover the SourceRow
						' and TargetRow lookups used by the Memory_ functions and
						' Storage_Reload_RoutingTable.
						Database_VerifyIndexWithCheck(success, 1, _
						 m_TableName, connection, errorMessage, s_Routing_SourceRow)
						If (Not success) Then
							errorMessage = "Could not create index on source row column."
						Else
							Database_VerifyIndexWithCheck(success, 2, _
							 m_TableName, connection, errorMessage, s_Routing_TargetRow)
							If (Not success) Then errorMessage = "Could not create index on target row column."
						End If
					End If
				End If
			End If
		End If

		If (success) Then success = Storage_Write_RoutingTable(rowSequenceArray, rowSegmentArray, threadController, connection)

		' A stop request is not reported as a failure, but m_IsValid still ends False, so a
		' stopped build leaves an invalid object.
		GenerateFailMessage(success OrElse ((threadController IsNot Nothing) AndAlso threadController.StopRequested), _
		 System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		m_IsValid = success
	End Sub
	Public Overrides Function Clear() As Boolean
		' Resets every class field after the base reset; the sentinel date written to both time
		' fields is the "never" value tested in PerformCleaning_UpdateStatus. m_Project is not
		' touched here and is released only in ReleaseResources.
		Dim success As Boolean = Clear_Object()

		m_TableName = ""
		m_State = DataTableStateEnum.Unset
		m_ProjectID = 0
		m_Usage = UsageTypeEnum.Unset
		m_ExternalDataSourceID = 0
		m_GeneratingExperimentID = 0
		m_GeneratingTaskID = 0
		m_SiblingProjectDataTableID = 0
		m_LastCleaningStatusTime = #12/30/1899#
		m_LastProjectUpdate = #12/30/1899#
		m_CleaningPercentComplete = 0.0
		m_Columns = Nothing
		m_MemoryDataTable = Nothing
		m_MemoryTableSortColumn = ""
		m_CleaningComputerID = 0
		m_ProjectLoadedLocally = False

		Return success
	End Function
	Public Overrides Function ReleaseResources() As Boolean
		' Releases the base first, then the project and columns; any failed release turns the
		' result False without stopping the others.
		Dim success As Boolean = MyBase.ReleaseResources
		Try
			If (m_Project IsNot Nothing) Then
				' The field is cleared before the project is released, so even if the release
				' throws, this object no longer refers to the project.
				Dim tempProject As clsDPProject = m_Project
				m_Project = Nothing
				' A project obtained through Storage_LoadProject is flagged as loaded locally and
				' is released here; otherwise only the reference is dropped.
				If (m_ProjectLoadedLocally) Then
					If (Not tempProject.ReleaseResources()) Then success = False
					m_ProjectLoadedLocally = False
				End If
			End If
			If (m_Columns IsNot Nothing) Then
				For Each col As clsDPProjectColumn In m_Columns
					If (Not col.ReleaseResources()) Then success = False
				Next
				m_Columns = Nothing
			End If
		Catch ex As Exception
			success = False
		End Try
		Return success
	End Function
	Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
		Get
			Return clsDPObject.ObjectClassIDEnum.ProjectDataSource
		End Get
	End Property
	Public Overrides ReadOnly Property Object_ClassName As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property
	Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property
	Public Overrides ReadOnly Property Object_MessageSourceText( _
	 Optional ByVal useShortName As Boolean = False, _
	 Optional ByVal includeTypeForEmail As Boolean = False, _
	 Optional ByVal includeParents As Boolean = False) As String
		Get
			' Gives just the table name, prefixed with the type label when text is wanted for
			' email.
			Object_MessageSourceText = m_TableName

			If (includeTypeForEmail) Then Object_MessageSourceText = "Project Data Table: " & Object_MessageSourceText
		End Get
	End Property
	Public Overrides ReadOnly Property ReportString As String
		Get
			Return m_TableName
		End Get
	End Property
	Public ReadOnly Property CleaningPercentComplete() As Double
		Get
			Return m_CleaningPercentComplete
		End Get
	End Property
	''' <summary>
	''' Returns the cached list itself, so a caller that changes it changes the cache; after a
	''' failed load it returns a new empty list that is not cached.
	''' </summary>
	Public ReadOnly Property Columns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProjectColumn)
		Get
			If (Storage_LoadColumns(False, connection)) Then
				Return m_Columns
			Else
				Return New List(Of clsDPProjectColumn)
			End If
		End Get
	End Property
	''' <summary>
	''' Joins the display names of Desired columns only, such as "Price, Volume"; it is empty when
	''' there are none or the columns cannot load.
	''' </summary>
	Public ReadOnly Property DesiredColumnString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Get
			Dim result As String = ""
			If (Storage_LoadColumns(False, connection)) Then
				For Each col As clsDPProjectColumn In m_Columns
					If (col.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) Then
						If (result <> "") Then result &= ", "
						result &= col.DisplayName
					End If
				Next
			End If
			Return result
		End Get
	End Property
	Public ReadOnly Property ExternalDataSourceID() As Long
		Get
			Return m_ExternalDataSourceID
		End Get
	End Property
	Public ReadOnly Property InputColumns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProjectColumn)
		Get
			Dim result As New List(Of clsDPProjectColumn)

			If (Storage_LoadColumns(False, connection)) Then
				For Each col As clsDPProjectColumn In m_Columns
					' InputAndOffsetDesired columns count as inputs too, since they also feed a
					' separate offset target column.
					If (col.Usage = clsDPProjectColumn.UsageTypeEnum.Input Or col.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
						result.Add(col)
					End If
				Next
			End If

			Return result
		End Get
	End Property
	Public ReadOnly Property OffsetDesiredColumnSuffix(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Get
			' Falls back to " (+)" when the project cannot be loaded, so column names can still be
			' built without a project.
			If (Storage_LoadProject(False, connection)) Then
				Return m_Project.OffsetDesiredColumnSuffix
			Else
				Return " (+)"
			End If
		End Get
	End Property
	Public ReadOnly Property PredictionType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.PredictionTypeEnum
		Get
			' Falls back to Normal when the project cannot be loaded, which makes GenerateRow copy
			' offset values unchanged instead of deriving a change or ratio.
			If (Storage_LoadProject(False, connection)) Then
				Return m_Project.PredictionType
			Else
				Return clsDPProject.PredictionTypeEnum.Normal
			End If
		End Get
	End Property
	Public ReadOnly Property ProjectID() As Long
		Get
			Return m_ProjectID
		End Get
	End Property
	''' <summary>
	''' Builds one SELECT listing every column through ConstructColumnNameForQuery with its display
	''' name, table and stored name. Cleaned tables are ordered by their ID column, which
	''' GenerateRow numbers in output order; it returns an empty string when the columns cannot
	''' load.
	''' </summary>
	Public ReadOnly Property RecallQuery(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Get
			Dim result As String = ""
			If (Storage_LoadColumns(False, connection)) Then
				result = "SELECT "
				Dim first As Boolean = True
				For Each col As clsDPProjectColumn In m_Columns
					If (Not first) Then
						result &= ","
					Else
						first = False
					End If
					result &= clsDPDatabaseAccess.ConstructColumnNameForQuery(col.DisplayName, m_TableName, col.Name)
				Next
				result &= " FROM " & m_TableName
				If (m_Usage = UsageTypeEnum.ExternalData_Clean) Then result &= " ORDER BY ID"
			End If
			Return result
		End Get
	End Property
	Public ReadOnly Property SiblingProjectDataTableID() As Long
		Get
			Return m_SiblingProjectDataTableID
		End Get
	End Property
	Public Function SetSiblingProjectDataTableID(ByVal value As Long, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		If (Storage_RequestRecordLockAndRefresh(connection, True, True)) Then
			Try
				If (m_SiblingProjectDataTableID <> value) Then
					m_SiblingProjectDataTableID = value
					success = HandleChange(connection)
				End If
			Catch ex As Exception
				success = False
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
		End If
		Return success
	End Function
	Public ReadOnly Property State() As clsDPProjectDataTable.DataTableStateEnum
		Get
			Return m_State
		End Get
	End Property
	Public Function SetState(ByVal value As clsDPProjectDataTable.DataTableStateEnum, _
	 Optional ByVal requiredPreviousValue As clsDPProjectDataTable.DataTableStateEnum = DataTableStateEnum.Unset, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""
		If (Storage_RequestRecordLockAndRefresh(connection, True, True)) Then
			Try
				' GarbageCollected is terminal: once the physical table is gone, no state may
				' replace it.
				If (m_State = DataTableStateEnum.GarbageCollected) Then
					success = False
					errorMessage = "Cannot change from " & DataTableStateEnumString(m_State) & "(" & m_CleaningComputerID & ") to " & DataTableStateEnumString(value) & "(" & MyComputerID() & ")."
				ElseIf ((requiredPreviousValue <> DataTableStateEnum.Unset) AndAlso (m_State <> requiredPreviousValue)) Then
					success = False
					errorMessage = "Expected value " & DataTableStateEnumString(requiredPreviousValue) & " is " & DataTableStateEnumString(m_State) & "(" & m_CleaningComputerID & ")."
				ElseIf ((value = DataTableStateEnum.CleanData) AndAlso (m_State = DataTableStateEnum.CleanData_Processing) AndAlso (m_CleaningComputerID <> MyComputerID())) Then
					success = False
					errorMessage = "Cannot close cleaning since currently cleaning on " & Database_ComputerNameForComputerID(m_CleaningComputerID, connection) & "."
				ElseIf (value <> m_State) Then
					m_State = value
					' Entering Processing records this computer as owner and stamps the database
					' time as the first heartbeat, so HandleDelinquent measures staleness from the
					' start; every other state clears the owner.
					If (value = DataTableStateEnum.CleanData_Processing) Then
						m_CleaningComputerID = MyComputerID()
						m_LastCleaningStatusTime = g_DBAccess.GetDatabaseTime(connection)
					Else
						m_CleaningComputerID = 0
					End If
					If (Not HandleChange(connection)) Then
						success = False
						errorMessage = "HandleChange failed."
					End If
				End If
			Catch ex As Exception
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
			errorMessage = "Could not get record lock."
		End If
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	Public ReadOnly Property TableName() As String
		Get
			Return m_TableName
		End Get
	End Property
	''' <summary>
	''' Runs a fresh COUNT query on each read, with nothing cached, so loops should read it once.
	''' </summary>
	Public ReadOnly Property TotalRows(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
		Get
			Return g_DBAccess.GetSingleValueAsLong("SELECT Count(*) AS CountOfRows FROM " & m_TableName, connection, -1, 60, True, "TotalRows")
		End Get
	End Property
	Public ReadOnly Property Usage() As UsageTypeEnum
		Get
			Return m_Usage
		End Get
	End Property
	''' <summary>
	''' Returns True only when it actually moved a stalled CleanData_Processing table back to
	''' CleanData_PendingProcessing; a False result also covers the harmless cases of a fresh
	''' heartbeat, another state or a lock held by someone else.
	''' </summary>
	Public Function HandleDelinquent(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		If (Storage_RequestRecordLockAndRefresh(connection, True, True)) Then
			Try
				If (m_State = DataTableStateEnum.CleanData_Processing) Then
					' Both sides use database time, so clock differences between computers do not
					' matter: a heartbeat 20 minutes older than the database clock falls before
					' the 15-minute cutoff and is reclaimed.
					If (m_LastCleaningStatusTime < g_DBAccess.GetDatabaseTime(connection).AddMinutes(-CLEANING_DELINQUENT_MINUTES)) Then
						GenerateMessage("Setting delinquent cleaning to pending, last status of " & m_LastCleaningStatusTime & " on " & Database_ComputerNameForComputerID(m_CleaningComputerID, connection) & " older than " & CLEANING_DELINQUENT_MINUTES & " minutes.", _
										clsDPMessage.MessageSeverity.Severity_Warning)

						' The required previous state guards against the owner finishing or
						' changing the state between the checks above and this write.
						If (Not SetState(DataTableStateEnum.CleanData_PendingProcessing, DataTableStateEnum.CleanData_Processing, connection)) Then
							success = False
						End If
					Else
						success = False
					End If
				Else
					' No delinquency to take care of
					success = False
				End If
			Catch ex As Exception
				' Not much more we can do here.
				success = False
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			' Somebody else got to it before us. No problem.
			success = False
		End If
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, "")
		Return success
	End Function
	Public Function PerformCleaning(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim previousStatusText As String = ""
		' threadController must not be Nothing here, as it is used unconditionally; the previous
		' status text is saved so it can be restored at the end.
		threadController.SetStatusText("Create " & ReportString, previousStatusText)

		Dim success As Boolean = True
		Dim errorMessage As String = ""

		' Cleaning runs only after the state is CleanData_Processing, which SetState ties to this
		' computer; a table in any other state fails at once.
		If (m_State = DataTableStateEnum.CleanData_Processing) Then

			If (m_SiblingProjectDataTableID > 0) Then
				' Load up the raw data table
				Dim sourceTable As clsDPProjectDataTable = Database_ProjectDataTableForID(m_SiblingProjectDataTableID, connection)
				If (sourceTable IsNot Nothing) Then
					threadController.SetStatusText("Clean " & sourceTable.ReportString)

					If (success) Then
						success = PerformCleaning_GenerateData(sourceTable, threadController, connection)
						If (Not success) Then errorMessage = "Clean data generation failed."
					End If
				Else
					success = False
					errorMessage = "Could not locate source table."
				End If
			Else
				success = False
				errorMessage = "Source table not identified."
			End If

			If (success) Then
				' Closing requires the state still to be Processing, so a run reclaimed by
				' HandleDelinquent cannot mark the table clean.
				If (SetState(DataTableStateEnum.CleanData, DataTableStateEnum.CleanData_Processing, connection)) Then
					' Every experiment column linked to this table is marked ValuesAvailable. A
					' failure on one column is recorded, but the loop goes on with the rest.
					Dim queryText As String = clsDPExperimentColumn.QueryStringForProjectDataTableID(m_ID)
					If (queryText <> "") Then
						Dim wrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryText, connection)
						If (wrapper IsNot Nothing) Then
							Try
								While (Not wrapper.EOF)
									Dim column As New clsDPExperimentColumn(wrapper)

									If (Not column.SetState(clsDPExperimentColumn.ColumnStateEnum.ValuesAvailable, connection)) Then
										success = False
										errorMessage = "Could not set column state."
									End If

									wrapper.MoveNext()
								End While
							Catch ex As Exception
								success = False
								errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "column")
							Finally
								wrapper.Close()
								wrapper = Nothing
							End Try
						Else
							success = False
							errorMessage = "Could not access experiment columns: " & g_DBAccess.GetLastError()
						End If
					Else
						success = False
						errorMessage = "Could not get column query."
					End If
					' A forced refresh reads the current project record, so a deletion by another
					' computer during cleaning is seen before the project is set to DataCleaned.
					If (Storage_LoadProject(True, connection)) Then
						If (m_Project.State <> clsDPProject.ProjectStateEnum.Deleted) Then
							If (Not m_Project.SetState(clsDPProject.ProjectStateEnum.DataCleaned, connection)) Then
								success = False
								errorMessage = "Could not set state of project to DataCleaned."
							End If
						Else
							success = False
							errorMessage = "Project deleted during cleaning."
						End If
					Else
						success = False
						errorMessage = "Could not access project."
					End If
				Else
					success = False
					errorMessage = "Could not set state of project table to CleanData."
				End If
			End If

			If (success) Then

				If (Storage_LoadProject(False, connection)) Then

					' The project's first row is shifted by one for UpdateStatistics:
					' OptimizationFirstRow 0 with 100 optimization rows gives rows 1 to 100.
					Dim firstRow As Integer = m_Project.OptimizationFirstRow(connection) + 1
					Dim lastRow As Integer = firstRow + m_Project.OptimizationRows(connection) - 1

					' A first row below 1 is replaced by the empty range 1 to 0, for example when
					' OptimizationFirstRow is -1.
					If (firstRow < 1) Then
						firstRow = 1
						lastRow = 0
					End If

					Dim i As Integer = 1
					' Statistics are computed for each cleaned column over the training
					' allocation, passing its 1-based position; a stop request or any failure ends
					' the loop at that column.
					For Each col As clsDPProjectColumn In m_Columns
						If ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)) Then
							success = False
							errorMessage = "Thread stopped."
							Exit For
						End If

						If (Not col.UpdateStatistics(i, , connection, clsDPDataAllocation.DataAllocationSetEnum.Training, firstRow, lastRow, threadController, m_Project.OptimizationRows(connection))) Then
							success = False
							errorMessage = "Could not generate optimization distribution count for " & col.Name & "."
							Exit For
						End If

						i += 1
					Next
				Else
					success = False
					errorMessage = "Could not load project to run statistics."
				End If
			End If
		Else
			success = False
			errorMessage = "State not set to Processing."
		End If
		threadController.SetStatusText(previousStatusText)
		GenerateFailMessage(success OrElse threadController.StopRequested, _
		  System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Rebuilds the cleaned table's column definitions from the raw table's included columns, makes
	''' the physical table carry an indexed ID column and one column per definition, and finally
	''' moves the state to CleanData_PendingProcessing so that a cleaning run can pick the table up.
	''' </summary>
	Public Function PerformCleaning_CreateTargetTable(ByVal sourceTable As clsDPProjectDataTable, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""

		m_SiblingProjectDataTableID = sourceTable.ID

		' Create the columns
		If (Storage_LoadColumns(True, connection)) Then

			For Each col As clsDPProjectColumn In m_Columns
				If (Not col.Storage_Delete("", connection)) Then
					success = False
					errorMessage = "Could not delete previous columns."
				End If
			Next

			If (success) Then m_Columns.Clear()

		Else
			success = False
		End If

		If (success) Then

			' Add columns
			If (sourceTable.Storage_LoadColumns(True, connection)) Then

				' A raw table with no column definitions cannot produce a cleaned table.
				If (sourceTable.m_Columns.Count = 0) Then
					success = False
					errorMessage = "Source table does not have any columns defined."
				Else

					For Each raw In sourceTable.m_Columns
						If (raw.IsIncluded) Then
							Dim requestOffset As Boolean = False
							' A Desired column gets an extra offset column only for sequential
							' data with a positive prediction offset; GenerateRow fills such
							' columns from rows further ahead.
							If (raw.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) Then

								If (Storage_LoadProject(False, connection)) Then
									If (m_Project.DataIsSequential) Then
										If (m_Project.PredictionOffset > 0) Then requestOffset = True
									End If
								End If

							End If

							' A unary-encoded column is split by its distinct values read from the
							' raw table: exactly two values give one combined column, more than
							' two give one column per value, and fewer than two are an error.
							If (raw.UnaryEncoded()) Then
								Dim values As List(Of String) = _
								 Database_ColumnStatistics_UniqueStringValues(sourceTable.TableName, raw.Name, raw.ValueType, connection)
								' The two values are ordered so a recognisably true value comes
								' first. If the helpers treat "No" as false and "Yes" as true, the
								' values "No","Yes" become "Yes|No" with the zero flag cleared;
								' two values neither of which reads as true, like "Red","Blue",
								' stay "Red|Blue" with the zero flag set.
								If (values.Count = 2) Then
									Dim firstValue As String = values.First
									Dim secondValue As String = Nothing
									secondValue = values.Last
									Dim newIncludesZero As Boolean = True
									If (Database_ImportData_ValueIsBooleanTrue(firstValue)) Then
										' It's "True first. We consider the second value to be "Zero" / "False"
										newIncludesZero = False

									ElseIf (Database_ImportData_ValueIsBooleanFalse(firstValue) AndAlso _
									  Database_ImportData_ValueIsBooleanTrue(secondValue)) Then
										' The first is "false" and the second is "true". We swap things around.
										firstValue = secondValue
										secondValue = values.First
										newIncludesZero = False
									End If
									firstValue &= "|" & secondValue
									Dim modCol As New clsDPProjectColumn(ID, raw, PredictionType, firstValue, newIncludesZero, requestOffset, OffsetDesiredColumnSuffix(connection), connection)
									If (modCol.IsValid) Then
										m_Columns.Add(modCol)
									Else
										success = False
									End If
									' An InputAndOffsetDesired column gets a second definition
									' with the offset flag set; a Desired column that needs an
									' offset gets one with the final extra argument True. Either
									' way the target holds both the current value and the offset
									' value.
									If (raw.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
										modCol = New clsDPProjectColumn(ID, raw, PredictionType, firstValue, newIncludesZero, True, OffsetDesiredColumnSuffix(connection), connection)

										If (modCol.IsValid) Then
											m_Columns.Add(modCol)
										Else
											success = False
										End If
									ElseIf (requestOffset) Then
										modCol = New clsDPProjectColumn(ID, raw, PredictionType, firstValue, newIncludesZero, True, OffsetDesiredColumnSuffix(connection), connection, True)
										If (modCol.IsValid) Then
											m_Columns.Add(modCol)
										Else
											success = False
										End If
									End If
								Else

									' Each distinct value gets its own definition, plus the same
									' optional offset definition for that value as in the
									' two-value case.
									If (values.Count > 2) Then
										For Each additionalValue As String In values
											Dim modCol As New clsDPProjectColumn(ID, raw, PredictionType, additionalValue, True, requestOffset, OffsetDesiredColumnSuffix(connection), connection)
											If (modCol.IsValid) Then
												m_Columns.Add(modCol)
											Else
												success = False
											End If
											If (raw.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
												modCol = New clsDPProjectColumn(ID, raw, PredictionType, additionalValue, True, True, OffsetDesiredColumnSuffix(connection), connection)

												If (modCol.IsValid) Then
													m_Columns.Add(modCol)
												Else
													success = False
												End If
											ElseIf (requestOffset) Then
												modCol = New clsDPProjectColumn(ID, raw, PredictionType, additionalValue, True, True, OffsetDesiredColumnSuffix(connection), connection, True)
												If (modCol.IsValid) Then
													m_Columns.Add(modCol)
												Else
													success = False
												End If
											End If
										Next
									Else
										success = False
										errorMessage = "Could not get unary encoding values for " & raw.Name
									End If
								End If
							Else
								' A column that is not unary-encoded maps to one definition with
								' an empty encoding value, plus the same optional offset
								' definition.
								Dim modCol As New clsDPProjectColumn(ID, raw, PredictionType, "", True, requestOffset, OffsetDesiredColumnSuffix(connection), connection)
								If (modCol.IsValid) Then
									m_Columns.Add(modCol)
								Else
									success = False
								End If
								If (raw.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
									modCol = New clsDPProjectColumn(ID, raw, PredictionType, "", True, True, OffsetDesiredColumnSuffix(connection), connection)
									If (modCol.IsValid) Then
										m_Columns.Add(modCol)
									Else
										success = False
									End If
								ElseIf (requestOffset) Then
									modCol = New clsDPProjectColumn(ID, raw, PredictionType, "", True, True, OffsetDesiredColumnSuffix(connection), connection, True)
									If (modCol.IsValid) Then
										m_Columns.Add(modCol)
									Else
										success = False
									End If
								End If
							End If
						End If
					Next
				End If
			Else
				success = False
				errorMessage = "Could not load source columns."
			End If
		End If

		' Add the ID field if it doesn't exist
		If (success) Then
			' The ID column and its index slot 1 are ensured before the data columns, because
			' GenerateRow numbers every output row through it.
			If (Not g_DBAccess.ColumnExists(TableName, s_ID, connection, True, _
			  clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", errorMessage)) Then
				success = False
				errorMessage = "Could not create target table columns."
			End If
			If (success) Then
				Database_VerifyIndexWithCheck(success, 1, TableName, connection, errorMessage, s_ID)
				If (Not success) Then errorMessage = "Could not create index on target table ID field."
			End If
		End If

		' String columns cannot be stored in the cleaned table; each other column is ensured in
		' the physical table with the database type mapped from its value type.
		If (success) Then
			For Each col As clsDPProjectColumn In m_Columns
				If (col.ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues) Then
					success = False
					errorMessage = "String target column requested: " & col.Name
				Else
					If (Not g_DBAccess.ColumnExists(TableName, col.Name, connection, True, clsDPProjectColumn.ValueTypeEnumToColumnDataTypeEnum(col.ValueType), , , errorMessage)) Then
						success = False
						errorMessage = "Could not create target table columns."
					End If
				End If
			Next


		End If

		' We set it to pending
		If (success) Then
			' Passing the in-memory state as the required previous value makes the change fail if
			' the stored state was changed by someone else after this object was loaded.
			If (Not SetState(DataTableStateEnum.CleanData_PendingProcessing, m_State, connection)) Then
				success = False
				errorMessage = "Could not set state to CleanData."
			End If
		End If

		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	' Populate the cleaned table to match the raw table.
	Protected Function PerformCleaning_GenerateData(ByRef sourceTable As clsDPProjectDataTable, _
	 ByVal threadController As clsDPThreadController, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""

		' Both column lists must be loaded, because GenerateRow walks the source columns and looks
		' up derived target columns by RawProjectColumnID.
		If (Not Storage_LoadColumns(False)) OrElse (Not sourceTable.Storage_LoadColumns(False)) Then
			success = False
			errorMessage = "Could not load column definitions."
		Else
			' Row removal is checked per row only if at least one included column removes rows on
			' missing values; otherwise GenerateRow skips that scan entirely.
			Dim checkForRowRemoval As Boolean = False
			For Each col In sourceTable.m_Columns
				If (col.IsIncluded) Then
					If (col.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow) Then
						checkForRowRemoval = True
						Exit For
					End If
				End If
			Next
			' The zero-progress update also proves ownership, since PerformCleaning_UpdateStatus
			' fails unless the state is Processing on this computer.
			If (Not PerformCleaning_UpdateStatus(0, 100, connection)) Then
				success = False
				errorMessage = "Could not set initial status, may not own cleaning."
			ElseIf (Not Storage_ClearTable(errorMessage, connection)) Then
				success = False
				errorMessage = "Could not empty out target table: " & errorMessage
			ElseIf (Not Storage_LoadProject(, connection)) Then
				success = False
				errorMessage = "Could not access project."
			ElseIf (m_Project.State = clsDPProject.ProjectStateEnum.Deleted) Then
				success = False
				errorMessage = "Project is deleted."
				RequestGarbageCollection(connection)
			ElseIf (m_Project.DataAllocation(connection) Is Nothing) Then
				success = False
				errorMessage = "Could not access project data allocation."
			Else

				' Sequential data keeps source order and reads a second cursor ahead for offset
				' targets; other data is reordered through a routing table built first.
				If (m_Project.DataIsSequential) Then
					Dim sourceQuery As String = "SELECT * FROM " & sourceTable.TableName
					Dim sourceWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sourceQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly)
					If (sourceWrapper IsNot Nothing) Then
						Try
							Dim currentOutputRow As Integer
							Dim totalRowCount As Integer = sourceWrapper.RecordCount

							Dim offsetSourceWrapper As clsDPDataSetWrapper = Nothing
							' The second cursor is opened on the same query only when an offset is
							' needed; without it GenerateRow treats every offset value as missing.
							If (m_Project.PredictionOffset > 0) Then

								offsetSourceWrapper = g_DBAccess.GetDataSetWrapper(sourceQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
								If (offsetSourceWrapper Is Nothing) Then
									success = False
									errorMessage = "Could not access offset query: " & g_DBAccess.GetLastError()
								End If
							End If

							If (success) Then

								Try

									If (offsetSourceWrapper IsNot Nothing) Then
										' With a prediction offset of 3, the offset cursor starts
										' three rows ahead, so source row 0 is paired with row 3;
										' near the end this cursor reaches EOF and those offset
										' values become missing.
										For i As Integer = 1 To m_Project.PredictionOffset
											offsetSourceWrapper.MoveNext()
										Next
									End If

									Dim targetQuery As String = "SELECT * FROM " & TableName
									Dim targetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(targetQuery, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly)
									If (targetWrapper IsNot Nothing) Then
										Try

											' Starting at -1 makes the first written ID 0, because
											' GenerateRow increments before assigning.
											currentOutputRow = -1


											Dim i As Integer = 0
											' Progress is reported against rows read, not rows
											' written, so dropped rows still advance the
											' percentage.
											Do While ((Not sourceWrapper.EOF) AndAlso (success) AndAlso (Not threadController.StopRequested))
												If (Not PerformCleaning_GenerateRow(sourceTable, sourceWrapper, offsetSourceWrapper, targetWrapper, checkForRowRemoval, currentOutputRow)) Then
													success = False
													errorMessage = "PerformCleaning_GenerateRow failed."
												ElseIf (Not PerformCleaning_UpdateStatus(i, totalRowCount, connection)) Then
													success = False
													errorMessage = "PerformCleaning_UpdateStatus failed."
												End If

												sourceWrapper.MoveNext()
												If (offsetSourceWrapper IsNot Nothing) Then
													If (Not offsetSourceWrapper.EOF) Then offsetSourceWrapper.MoveNext()
												End If
												i += 1
											Loop

											' Rows added during the loop are flushed as one bulk
											' change here.
											targetWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange)

											If (threadController.StopRequested) Then
												success = False
												errorMessage = "Cleaning aborted on stop request."
											Else
												If (success) Then
													' A final update at the full row count records
													' completion; it is still subject to the one-second
													' throttle.
													If (Not PerformCleaning_UpdateStatus(totalRowCount, totalRowCount, connection)) Then
														success = False
														errorMessage = "Update Status failed."
													End If
												End If
											End If

										Catch ex As Exception
											success = False
											errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "target")
										Finally
											targetWrapper.Close()
											targetWrapper = Nothing
										End Try
									Else
										success = False
										errorMessage = "Could not open target table."
									End If

								Catch ex As Exception
									success = False
									errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "offsetsource")
								Finally
									If (offsetSourceWrapper IsNot Nothing) Then
										offsetSourceWrapper.Close()
										offsetSourceWrapper = Nothing
									End If
								End Try
							End If
						Catch ex As Exception
							success = False
							errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "source")
						Finally
							sourceWrapper.Close()
							sourceWrapper = Nothing
						End Try
					Else
						success = False
						errorMessage = "Could not open source table."
					End If
				Else
					' Non-sequential data, use a routing table
					If (Not m_Project.DataAllocation(Nothing).GenerateRoutingTable(m_ProjectID, 0, sourceTable, , , connection, threadController)) Then
						success = False
						errorMessage = "GenerateRoutingTable failed."
					Else
						Dim sourceQuery As String = "SELECT * FROM " & sourceTable.TableName
						Dim sourceWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sourceQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock_NotForwardOnly)
						If (sourceWrapper IsNot Nothing) Then
							Try
								Dim targetQuery As String = "SELECT * FROM " & TableName
								Dim targetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(targetQuery, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly)
								If (targetWrapper IsNot Nothing) Then
									Try
										Dim currentOutputRow As Integer = -1

										Dim totalRowCount As Integer = m_Project.DataAllocation(Nothing).RoutingTableTotalRows(connection)

										For i As Integer = 0 To totalRowCount - 1
											If (success) AndAlso (Not threadController.StopRequested) Then
												' A negative source row means the routing lookup had
												' no answer; that stops the loop after the current
												' pass.
												Dim sourceRow As Integer = m_Project.DataAllocation(Nothing).RoutingTableSourceRowForTargetRow(i, connection)
												If (sourceRow > -1) Then
													sourceWrapper.Move(sourceRow, 1)
												Else
													success = False
													errorMessage = "Routing table not available."
												End If

												' No offset cursor is passed, since offset targets
												' are only filled for sequential data.
												If (Not PerformCleaning_GenerateRow(sourceTable, sourceWrapper, Nothing, targetWrapper, checkForRowRemoval, currentOutputRow)) Then
													success = False
													errorMessage = "PerformCleaning_GenerateRow failed."
												Else
													If (Not PerformCleaning_UpdateStatus(i, totalRowCount, connection)) Then
														success = False
														errorMessage = "PerformCleaning_UpdateStatus failed."
													End If
												End If
											End If
											If (Not success) Then Exit For
										Next

										If (threadController.StopRequested) Then
											success = False
											errorMessage = "Cleaning aborted on stop request."
										Else
											If (success) Then
												targetWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange)
												If (Not PerformCleaning_UpdateStatus(totalRowCount, totalRowCount, connection)) Then
													success = False
													errorMessage = "Update Status failed."
												End If
											End If
										End If

									Catch ex As Exception
										success = False
										errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
									Finally
										targetWrapper.Close()
										targetWrapper = Nothing
									End Try
								Else
									success = False
									errorMessage = "Could not open target table."
								End If
							Catch ex As Exception
								success = False
								errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "outer")
							Finally
								sourceWrapper.Close()
								sourceWrapper = Nothing
							End Try
						Else
							success = False
							errorMessage = "Could not open source table."
						End If
					End If
				End If

			End If
		End If

		GenerateFailMessage(success OrElse threadController.StopRequested, _
		 System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Writes at most one cleaned row from the current source row. Rows can be dropped for missing
	''' or outlier values; missing values are filled by the column's rule; out-of-range numbers are
	''' clipped; unary columns are spread into true/false targets; and, for sequential data with an
	''' offset, the offset targets are filled from the offset cursor.
	''' </summary>
	Protected Function PerformCleaning_GenerateRow(sourceTable As clsDPProjectDataTable, _
	 sourceWrapper As clsDPDataSetWrapper, _
	 offsetSourceWrapper As clsDPDataSetWrapper, _
	 ByRef targetWrapper As clsDPDataSetWrapper, _
	  ByVal checkForRowRemoval As Boolean, _
	 Optional ByRef lastOutputID As Integer = 0) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""
		Try
			Dim addRow As Boolean = True
			' A row is dropped when an included column is null and set to remove rows, or when a
			' numeric, non-unary column set to remove outliers lies outside its thresholds; with
			' thresholds 0 to 100, a value of 120 drops the row.
			If (checkForRowRemoval) Then
				For Each sourceCol In sourceTable.m_Columns
					If (sourceCol.IsIncluded) Then
						If (CType(sourceWrapper.ValueIsNull(sourceCol.Name), Boolean)) Then
							If (sourceCol.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.RemoveRow) Then
								addRow = False
								Exit For
							End If
						Else
							If (Not sourceCol.UnaryEncoded) AndAlso ((sourceCol.ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues) OrElse (sourceCol.ValueType = clsDPProjectColumn.ValueTypeEnum.IntegerValues)) Then
								If (Not sourceCol.UnaryEncoded) AndAlso (sourceCol.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.RemoveRow) Then
									Select Case sourceCol.ValueType
										Case clsDPProjectColumn.ValueTypeEnum.IntegerValues
											If ((sourceWrapper(sourceCol.Name) < sourceCol.OutlierMinimumThreshold) OrElse (sourceWrapper(sourceCol.Name) > sourceCol.OutlierMaximumThreshold)) Then
												addRow = False
												Exit For
											End If
										Case clsDPProjectColumn.ValueTypeEnum.DoubleValues
											If ((sourceWrapper(sourceCol.Name) < sourceCol.OutlierMinimumThreshold) OrElse (sourceWrapper(sourceCol.Name) > sourceCol.OutlierMaximumThreshold)) Then
												addRow = False
												Exit For
											End If
									End Select
								End If
							End If
						End If
					End If
				Next
			End If

			If (addRow) Then
				targetWrapper.AddNew()
				' Dropped rows consume no ID, so IDs run without gaps: three kept rows get 0, 1
				' and 2 when lastOutputID starts at -1.
				lastOutputID += 1
				targetWrapper(s_ID) = lastOutputID
				For Each actualCol In sourceTable.m_Columns
					If (actualCol.IsIncluded) Then
						If (CType(sourceWrapper.ValueIsNull(actualCol.Name), Boolean)) Then
							' The actual column is missing. Set the target column to missing
							If (actualCol.UnaryEncoded) Then
								For Each targetCol In m_Columns
									If (targetCol.RawProjectColumnID = actualCol.ID) Then
										targetWrapper(targetCol.Name) = False
									End If
								Next
							Else
								' Only SetToMean is handled for missing non-unary values; any
								' other rule makes the row fail.
								If (actualCol.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.SetToMean) Then
									targetWrapper(actualCol.Name) = actualCol.Statistics_Average
								Else
									success = False
									errorMessage = "Unknown missing value processing type for " & actualCol.Name
								End If
							End If
						Else
							' Actual column has data
							If (actualCol.UnaryEncoded) Then
								For Each targetCol In m_Columns
									If (targetCol.RawProjectColumnID = actualCol.ID) Then
										' Each derived column is True only when the source value
										' equals that column's encoding source value.
										targetWrapper(targetCol.Name) = (sourceWrapper(actualCol.Name) = targetCol.UnaryEncodingSourceValue())
									End If
								Next
							Else
								' Clipping applies to non-date columns: with a maximum threshold
								' of 100, a value of 150 is written as 100.
								If (actualCol.ValueType <> clsDPProjectColumn.ValueTypeEnum.DateValues) AndAlso (actualCol.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold) AndAlso (sourceWrapper(actualCol.Name) < actualCol.OutlierMinimumThreshold) Then
									targetWrapper(actualCol.Name) = actualCol.OutlierMinimumThreshold
								ElseIf (actualCol.ValueType <> clsDPProjectColumn.ValueTypeEnum.DateValues) AndAlso (actualCol.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold) AndAlso (sourceWrapper(actualCol.Name) > actualCol.OutlierMaximumThreshold) Then
									targetWrapper(actualCol.Name) = actualCol.OutlierMaximumThreshold
								Else
									targetWrapper(actualCol.Name) = sourceWrapper(actualCol.Name)
								End If
							End If
						End If
						' Offset targets exist only for sequential data with a positive prediction
						' offset, matching how PerformCleaning_CreateTargetTable added them.
						If (m_Project.DataIsSequential) AndAlso (m_Project.PredictionOffset > 0) Then
							If (actualCol.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) OrElse (actualCol.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
								' The offset value counts as missing when the offset cursor is
								' absent or past its end, when its value is null, or, for derived
								' prediction types, when the current value is null, since no
								' change can be computed.
								If ((offsetSourceWrapper Is Nothing) OrElse (offsetSourceWrapper.EOF)) OrElse (CType(offsetSourceWrapper.ValueIsNull(actualCol.Name), Boolean)) OrElse ((m_Project.PredictionType <> clsDPProject.PredictionTypeEnum.Normal) AndAlso CType(sourceWrapper.ValueIsNull(actualCol.Name), Boolean)) Then
									' No source data available for this column. Set to missing

									If (actualCol.UnaryEncoded) Then
										For Each targetCol In m_Columns
											If (targetCol.RawProjectColumnID = actualCol.ID) AndAlso (targetCol.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) Then
												targetWrapper(targetCol.Name) = False
											End If
										Next
									Else
										' A missing offset value under SetToMean is the column
										' average for Normal prediction and 0 for derived types;
										' other rules write null.
										If (actualCol.MissingValueProcessingType = clsDPProjectColumn.MissingValueProcessingTypeEnum.SetToMean) Then
											If (m_Project.PredictionType = clsDPProject.PredictionTypeEnum.Normal) Then
												' Offset target names append the suffix to the raw
												' name, for example "Price (+)" when the default
												' suffix is used.
												targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = actualCol.Statistics_Average
											Else
												targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = 0
											End If
										Else
											targetWrapper.SetValueToNull(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection))
										End If
									End If
								Else
									' Source exists
									If (actualCol.UnaryEncoded) Then
										For Each targetCol In m_Columns
											If (targetCol.RawProjectColumnID = actualCol.ID) AndAlso (targetCol.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) Then
												' Only unary targets marked Desired take offset
												' values, so the current-value encodings of an
												' InputAndOffsetDesired column keep the current
												' row's value.
												targetWrapper(targetCol.Name) = (offsetSourceWrapper(actualCol.Name) = targetCol.UnaryEncodingSourceValue())
											End If
										Next
									Else
										If (actualCol.ValueType <> clsDPProjectColumn.ValueTypeEnum.DateValues) AndAlso (actualCol.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold) AndAlso (offsetSourceWrapper(actualCol.Name) < actualCol.OutlierMinimumThreshold) Then
											targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = actualCol.OutlierMinimumThreshold
										ElseIf (actualCol.ValueType <> clsDPProjectColumn.ValueTypeEnum.DateValues) AndAlso (actualCol.OutlierProcessingType = clsDPProjectColumn.OutlierProcessingTypeEnum.ClipToThreshold) AndAlso (offsetSourceWrapper(actualCol.Name) > actualCol.OutlierMaximumThreshold) Then
											targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = actualCol.OutlierMaximumThreshold
										Else
											If (m_Project.PredictionType = clsDPProject.PredictionTypeEnum.Normal) Then
												targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = offsetSourceWrapper(actualCol.Name)
											Else
												' For derived prediction types, the difference
												' between the offset and current values is used: 10
												' now and 12 ahead gives 2 for ChangeInValue, or 2 /
												' 10 = 0.2 for any other derived type.
												Dim derivedValue As Double
												Dim originalValue As Double = sourceWrapper(actualCol.Name)
												derivedValue = offsetSourceWrapper(actualCol.Name) - originalValue
												If (m_Project.PredictionType = clsDPProject.PredictionTypeEnum.ChangeInValue) Then
													targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = derivedValue
												Else
													' A current value of zero has no ratio, so the
													' target is set to null instead of dividing.
													If (originalValue = 0) Then
														targetWrapper.SetValueToNull(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection))
													Else
														targetWrapper(actualCol.Name & OffsetDesiredColumnSuffix(targetWrapper.Connection)) = derivedValue / originalValue
													End If
												End If
											End If
										End If
									End If
								End If
							End If
						End If
					End If
				Next
				targetWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange)
			End If
		Catch ex As Exception
			success = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
		End Try
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Writes cleaning progress under the record lock and doubles as an ownership check: it fails
	''' unless this computer owns the Processing state, so a reclaimed run stops at its next update.
	''' </summary>
	Private Function PerformCleaning_UpdateStatus(ByVal currentRow As Integer, ByVal rowCount As Integer, _
	 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""
		If (Storage_RequestRecordLockAndRefresh(connection, True, True)) Then
			Try
				If ((m_State = DataTableStateEnum.CleanData_Processing) AndAlso (m_CleaningComputerID = MyComputerID())) Then
					' A write happens when no heartbeat has been recorded yet (the sentinel date)
					' or more than the update frequency has elapsed; calls in between succeed
					' without writing.
					If ((m_LastCleaningStatusTime = #12/30/1899#) OrElse (g_DBAccess.GetDatabaseTime(connection).Subtract(m_LastCleaningStatusTime).TotalSeconds > CLEANING_UPDATE_FREQUENCY_SECONDS)) Then
						m_LastCleaningStatusTime = g_DBAccess.GetDatabaseTime(connection)
						If (rowCount > 0) Then
							m_CleaningPercentComplete = CType(currentRow, Double) / CType(rowCount, Double)
						Else
							m_CleaningPercentComplete = -1
						End If
						If (Not HandleChange(connection)) Then
							success = False
							errorMessage = "HandleChange failed."
						End If
						' Every project-refresh interval the project is reloaded with force; if
						' that fails or the project is deleted, the run fails so cleaning stops.
						If ((Now.Subtract(m_LastProjectUpdate).TotalSeconds > CLEANING_UPDATE_PROJECT_SECONDS) AndAlso ((Not Storage_LoadProject(True, connection)) OrElse (m_Project.State = clsDPProject.ProjectStateEnum.Deleted))) Then
							success = False
							errorMessage = "Project deleted during cleaning."
						End If
					End If
				Else
					success = False
					errorMessage = "State is " & DataTableStateEnumString(m_State) & " on " & Database_ComputerNameForComputerID(m_CleaningComputerID, connection)
				End If
			Catch ex As Exception
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
			errorMessage = "Could not get record lock."
		End If
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)

		Return success
	End Function
	''' <summary>
	''' Assigns each row a class number from its Desired and InputAndOffsetDesired values, in row
	''' order; on any failure or stop request it returns an empty array and sets success False.
	''' </summary>
	Public Function GetRowDesiredClassArray(threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef success As Boolean = True) As Integer()
		success = True
		Dim errorMessage As String = ""

		Dim result(0) As Integer

		If (Storage_LoadColumns(False)) Then

			Dim sourceQuery As String = "SELECT * FROM " & TableName
			Dim sourceWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sourceQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
			If (sourceWrapper IsNot Nothing) Then
				Try

					' The array is sized from a separate COUNT query taken before the rows are
					' read.
					Array.Resize(result, TotalRows(connection))
					Dim classList As New List(Of String)
					Dim currentRow As Integer = 0
					Do While ((Not sourceWrapper.EOF) AndAlso success)
						If ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)) Then
							success = False
							errorMessage = "Aborted on stop request."
						Else
							' The class key joins each non-null column's stratification key
							' between underscores, such as "_A_X_"; a row whose desired values are
							' all null gets "_".
							Dim className As String = "_"
							For Each col In m_Columns
								If (col.Usage = clsDPProjectColumn.UsageTypeEnum.Desired) OrElse (col.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired) Then
									If (Not sourceWrapper.ValueIsNull(col.Name)) Then
										className &= col.ValueStratificationKey(sourceWrapper(col.Name)) & "_"
									End If
								End If
							Next
							' Numbers are given in order of first appearance: the first distinct
							' key is 0, the next new one 1, and repeated keys reuse their number.
							If (classList.Contains(className)) Then
								result(currentRow) = classList.IndexOf(className)
							Else
								result(currentRow) = classList.Count
								classList.Add(className)
							End If
						End If
						currentRow += 1
						sourceWrapper.MoveNext()
					Loop
				Catch ex As Exception
					success = False
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
				Finally
					sourceWrapper.Close()
					sourceWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = "Could not open data table."
			End If
		Else
			success = False
			errorMessage = "Could not load column definitions."
		End If

		If (Not success) Then Array.Resize(result, 0)

		GenerateFailMessage(success OrElse ((threadController IsNot Nothing) AndAlso threadController.StopRequested), _
		 System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return result
	End Function
	''' <summary>
	''' Loads the whole routing table into memory for the Memory_ lookups. A table with a generating
	''' experiment is sorted by SourceRow and one without by TargetRow, and the sort column is
	''' recorded so lookups know the current order.
	''' </summary>
	Public Function LoadIntoMemory(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		Dim getSQL As String = "SELECT * FROM " & m_TableName
		If (m_GeneratingExperimentID <> 0) Then
			getSQL &= " ORDER BY " & s_Routing_SourceRow
			m_MemoryTableSortColumn = s_Routing_SourceRow
		Else
			getSQL &= " ORDER BY " & s_Routing_TargetRow
			m_MemoryTableSortColumn = s_Routing_TargetRow
		End If
		If (Not g_DBAccess Is Nothing) Then
			m_MemoryDataTable = g_DBAccess.GetDataTable(getSQL, connection)
			If (m_MemoryDataTable Is Nothing) Then
				success = False
			End If
		Else
			success = False
		End If

		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
		Return success
	End Function
	''' <summary>
	''' Looks up by position: the table is re-sorted by TargetRow if needed and the row at index
	''' targetRow supplies SourceRow. The result equals a key lookup only when stored target values
	''' run from 0 without gaps; with no table loaded it returns -1.
	''' </summary>
	Public Function Memory_SourceRowForTargetRow(ByVal targetRow As Long) As Long
		If (m_MemoryDataTable IsNot Nothing) Then
			If (m_MemoryTableSortColumn <> s_Routing_TargetRow) Then
				m_MemoryDataTable.DefaultView.Sort = s_Routing_TargetRow
				' Sorting the default view alone does not reorder Rows, so the sorted view is
				' copied into a new table that replaces the old one.
				m_MemoryDataTable = m_MemoryDataTable.DefaultView.ToTable
				m_MemoryTableSortColumn = s_Routing_TargetRow
			End If
			Return m_MemoryDataTable.Rows(targetRow).Item(s_Routing_SourceRow)
		Else
			Return -1
		End If
	End Function
	Public Function Memory_TargetRowForSourceRow(ByVal sourceRow As Long) As Long
		Dim errorMessage As String = ""

		' Out-of-range indexes return -1 instead of throwing; SourceRow values written by
		' Storage_Write_RoutingTable run 0 to n-1, so the positional lookup after sorting matches
		' them.
		If (m_MemoryDataTable IsNot Nothing) AndAlso (sourceRow >= 0) AndAlso (sourceRow < m_MemoryDataTable.Rows.Count) Then
			If (m_MemoryTableSortColumn <> s_Routing_SourceRow) Then
				m_MemoryDataTable.DefaultView.Sort = s_Routing_SourceRow
				m_MemoryDataTable = m_MemoryDataTable.DefaultView.ToTable
				m_MemoryTableSortColumn = s_Routing_SourceRow
			End If
			Memory_TargetRowForSourceRow = m_MemoryDataTable.Rows(sourceRow).Item(s_Routing_TargetRow)
			If (Memory_TargetRowForSourceRow < 0) Then
				errorMessage = "Target row " & Memory_TargetRowForSourceRow & " from table."
			End If
		Else
			Memory_TargetRowForSourceRow = -1
			If (m_MemoryDataTable Is Nothing) Then
				errorMessage = "Memory table not allocated."
			Else
				errorMessage = "Source row index " & sourceRow & " with " & m_MemoryDataTable.Rows.Count & " rows."
			End If
		End If
		' A negative result, from bad input or a negative stored value, is reported as a failure.
		GenerateFailMessage((Memory_TargetRowForSourceRow > -1), "ProjectDataTable.Memory_TargetRowForSourceRow", errorMessage)
	End Function
	Public Function Memory_TotalRows() As Long
		If (m_MemoryDataTable IsNot Nothing) Then
			Return m_MemoryDataTable.Rows.Count
		Else
			Return -1
		End If
	End Function
	''' <summary>
	''' Drops or empties an internal table's physical data and then marks the record
	''' GarbageCollected; external tables are refused, and a table already collected succeeds
	''' without any work.
	''' </summary>
	Public Function RequestGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""
		Try
			If (m_State <> DataTableStateEnum.GarbageCollected) Then
				If (m_ExternalDataSourceID = 0) Then
					' Internal Table
					If (g_DBAccess.TableExists(m_TableName, connection, False)) Then
						' If dropping the table fails, its rows are deleted instead, so the data
						' is gone either way.
						If (Not g_DBAccess.DeleteTable(m_TableName, connection)) Then
							If (Not g_DBAccess.ClearDatabaseTable(m_TableName, "", False, connection)) Then
								success = False
								errorMessage = "ClearDatabaseTable failed."
							End If
						End If
					Else
						success = False
						errorMessage = "TableExists failed."
					End If
				Else
					' External Data
					success = False
					errorMessage = "ExternalDataSourceID = " & m_ExternalDataSourceID
				End If
				If (success) Then
					' Unset here means no required previous state, so any current state can move
					' to GarbageCollected.
					If (Not SetState(DataTableStateEnum.GarbageCollected, DataTableStateEnum.Unset, connection)) Then
						success = False
						errorMessage = "SetState failed."
					End If
				End If
			End If

		Catch ex As Exception
			success = False
			errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
		End Try
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Enables the record lock used by SetState, SetSiblingProjectDataTableID, HandleDelinquent and
	''' PerformCleaning_UpdateStatus.
	''' </summary>
	Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean
		Return True
	End Function
	''' <summary>
	''' Deletes every row but keeps the table; an empty table name fails without running any SQL.
	''' </summary>
	Public Function Storage_ClearTable(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		If (TableName <> "") Then
			Dim deleteSQL As String = "DELETE FROM " & TableName
			If (Not g_DBAccess.ExecuteSQL(deleteSQL, errorMessage, connection)) Then success = False
		Else
			success = False
		End If

		Return success
	End Function
	''' <summary>
	''' Deletes all child column records, then drops the physical table only when it is internal;
	''' external data stays in place. A stop request marks failure but the loop continues through
	''' the remaining columns.
	''' </summary>
	Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
		Dim success As Boolean = True

		If (Storage_LoadColumns(False)) Then
			For Each col As clsDPProjectColumn In m_Columns
				If ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)) Then
					success = False
				ElseIf (Not col.Storage_Delete(errorMessage, connection, threadController)) Then
					success = False
				End If
			Next
		Else
			success = False
			errorMessage = "Storage_LoadColumns failed."
		End If

		If (m_ExternalDataSourceID = 0) Then
			If (g_DBAccess.TableExists(m_TableName, connection, False)) Then
				If (Not g_DBAccess.DeleteTable(m_TableName, connection)) Then
					success = False
					errorMessage = "Could not delete physical table."
				End If
			End If
		End If

		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
		Return success
	End Function
	''' <summary>
	''' Loads column definitions once and caches them; forceReload empties and refills the same
	''' list. On failure the cache is set to Nothing so callers never see a partly filled list.
	''' </summary>
	Protected Function Storage_LoadColumns(Optional ByVal forceReload As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		If ((m_Columns Is Nothing) OrElse (forceReload)) Then
			If (m_Columns Is Nothing) Then
				m_Columns = New List(Of clsDPProjectColumn)
			Else
				m_Columns.Clear()
			End If

			Dim queryText As String = clsDPProjectColumn.QueryStringForProjectDataTableID(ID)
			If (queryText <> "") Then
				Dim wrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryText, connection)
				If (wrapper IsNot Nothing) Then
					Try
						While (Not wrapper.EOF)
							Dim newColumn As New clsDPProjectColumn(wrapper)
							m_Columns.Add(newColumn)

							wrapper.MoveNext()
						End While
					Catch ex As Exception
						success = False
					Finally
						wrapper.Close()
						wrapper = Nothing
					End Try
				Else
					success = False
				End If
			Else
				success = False
			End If

			If (Not success) Then
				m_Columns = Nothing
			End If
		End If

		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
		Return success
	End Function
	''' <summary>
	''' Loads the owning project once and caches it; forceRefresh re-reads an already cached
	''' project. A project ID of zero or less fails. Each successful load or refresh stamps
	''' m_LastProjectUpdate, which PerformCleaning_UpdateStatus uses for its refresh interval.
	''' </summary>
	Protected Function Storage_LoadProject(Optional ByVal forceRefresh As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		Dim errorMessage As String = ""

		If (m_ProjectID > 0) Then
			If (m_Project Is Nothing) Then
				m_Project = Database_ProjectForID(m_ProjectID, connection)
				m_ProjectLoadedLocally = True
				If (m_Project Is Nothing) Then
					success = False
					errorMessage = "Project ID #" & m_ProjectID & " not found."
				Else
					m_LastProjectUpdate = Now
				End If
			ElseIf (forceRefresh) Then
				If (Not m_Project.Storage_Refresh(connection)) Then
					success = False
					errorMessage = "Project refresh failed."
				Else
					m_LastProjectUpdate = Now
				End If
				m_ProjectLoadedLocally = True
			End If
		Else
			success = False
			errorMessage = "Project ID unset."
		End If
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
		Dim success As Boolean = True

		' Reads every stored field back; the fields here must match the names and order checked in
		' Storage_VerifyTable_ClassSpecific and written in Storage_Write_ClassSpecific.
		m_TableName = dataWrapper.Value(s_TableName)
		m_State = dataWrapper.Value(s_State)
		m_ProjectID = dataWrapper.Value(s_ProjectID)
		m_Usage = dataWrapper.Value(s_Usage)
		m_ExternalDataSourceID = dataWrapper.Value(s_ExternalDataSourceID)
		m_GeneratingExperimentID = dataWrapper.Value(s_GeneratingExperimentID)
		m_GeneratingTaskID = dataWrapper.Value(s_GeneratingTaskID)
		m_SiblingProjectDataTableID = dataWrapper.Value(s_SiblingProjectDataTableID)
		m_LastCleaningStatusTime = dataWrapper.Value(s_LastCleaningStatusTime)
		m_CleaningPercentComplete = dataWrapper.Value(s_CleaningPercentComplete)
		m_CleaningComputerID = dataWrapper.Value(s_CleaningComputerID)

		Return success
	End Function
	Public Overrides ReadOnly Property Storage_TableName() As String
		Get
			Return Storage_TableNameConst
		End Get
	End Property
	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean = True

		' Six numbered index slots on the storage table. Slot 1 (State, LastCleaningStatusTime)
		' serves the pending and delinquent queries, and the others serve the lookups by source,
		' project, sibling and routing table.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_State, s_LastCleaningStatusTime)
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ExternalDataSourceID, s_Usage)
		Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_ProjectID, s_Usage)
		Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, s_SiblingProjectDataTableID)
		Database_VerifyIndexWithCheck(success, 5, Storage_TableName, connection, errorMessage, s_Usage, s_ProjectID, s_GeneratingExperimentID)
		Database_VerifyIndexWithCheck(success, 6, Storage_TableName, connection, errorMessage, s_ExternalDataSourceID, s_Usage)

		Return success
	End Function
	Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean = True

		' Project records cascade with the first action and take no action with the second; the
		' link to experiments and tasks is checked only when those tables exist.
		Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProjectID, "Projects", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
		Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ExternalDataSourceID, "ExternalDataSources", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
		If (g_DBAccess.TableExists("Experiments", connection)) Then Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_GeneratingExperimentID, "Experiments", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
		If (g_DBAccess.TableExists("Tasks", connection)) Then Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_GeneratingTaskID, "Tasks", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

		' Removes the old relationship on the legacy model field when it is still present.
		If (g_DBAccess.TableExists("Models", connection)) Then
			If (g_DBAccess.RelationshipExists(Storage_TableName, s_LEGACY_GeneratingModelID, "Models", s_ID, connection)) Then
				g_DBAccess.DeleteRelationship(Storage_TableName, s_LEGACY_GeneratingModelID, "Models", s_ID, connection)
			End If
		End If

		Return success
	End Function
	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
		' The 255-character limit matches the limit SetStringValue uses when writing the name.
		Storage_VerifyColumn_String(success, connection, s_TableName, 255, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_ProjectID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_Usage, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_ExternalDataSourceID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_GeneratingExperimentID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_GeneratingTaskID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_SiblingProjectDataTableID, errorMessage, tableChanged)
		Storage_VerifyColumn_Date(success, connection, s_LastCleaningStatusTime, errorMessage, tableChanged)
		Storage_VerifyColumn_Double(success, connection, s_CleaningPercentComplete, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_CleaningComputerID, errorMessage, tableChanged)
	End Sub
	''' <summary>
	''' Writes every field for storage; the True flag is passed for the four ID fields only.
	''' </summary>
	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
		Dim success As Boolean = True

		dataWrapper.SetStringValue(s_TableName, m_TableName, 255)
		dataWrapper.Value(s_State) = m_State
		dataWrapper.Value(s_ProjectID) = m_ProjectID
		dataWrapper.Value(s_Usage) = m_Usage
		dataWrapper.Value(s_ExternalDataSourceID, True) = m_ExternalDataSourceID
		dataWrapper.Value(s_GeneratingExperimentID, True) = m_GeneratingExperimentID
		dataWrapper.Value(s_GeneratingTaskID, True) = m_GeneratingTaskID
		dataWrapper.Value(s_SiblingProjectDataTableID, True) = m_SiblingProjectDataTableID
		dataWrapper.Value(s_LastCleaningStatusTime) = m_LastCleaningStatusTime
		dataWrapper.Value(s_CleaningPercentComplete) = m_CleaningPercentComplete
		dataWrapper.Value(s_CleaningComputerID) = m_CleaningComputerID

		Return success
	End Function
	''' <summary>
	''' Empties the table and writes one row per index: SourceRow is the index, TargetRow comes from
	''' rowSequenceArray and Segment from rowSegmentArray, which must be at least as long. For
	''' example, {2,0,1} gives the rows 0 to 2, 1 to 0 and 2 to 1.
	''' </summary>
	Public Function Storage_Write_RoutingTable(ByVal rowSequenceArray() As Integer, ByVal rowSegmentArray() As Integer, _
	 Optional ByVal threadController As clsDPThreadController = Nothing, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		Dim errorMessage As String = ""

		If (Not Storage_ClearTable(errorMessage, connection)) Then
			success = False
			errorMessage = "Could not empty out target table: " & errorMessage
		Else
			Dim targetQuery As String = "SELECT * FROM " & TableName
			Dim targetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(targetQuery, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly)
			If (targetWrapper IsNot Nothing) Then
				Try

					For i As Integer = 0 To rowSequenceArray.Count - 1
						If ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)) Then
							success = False
							errorMessage = "Cleaning aborted on stop request."
							Exit For
						End If

						targetWrapper.AddNew()
						targetWrapper(s_Routing_SourceRow) = i
						targetWrapper(s_Routing_TargetRow) = rowSequenceArray(i)
						targetWrapper(s_Routing_Segment) = rowSegmentArray(i)
						targetWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange)
					Next
					targetWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange)

				Catch ex As Exception
					success = False
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
				Finally
					targetWrapper.Close()
					targetWrapper = Nothing
				End Try
			Else
				success = False
				errorMessage = "Could not open target table."
			End If
		End If

		GenerateFailMessage(success OrElse ((threadController IsNot Nothing) AndAlso threadController.StopRequested), _
		  System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Reads the routing rows ordered by TargetRow into three arrays, so entry i belongs to the
	''' i-th smallest target row. The arrays are sized by a COUNT query run without the connection,
	''' and threadController must not be Nothing.
	''' </summary>
	Public Function Storage_Reload_RoutingTable(ByRef sourceSequenceArray() As Integer, ByRef targetSequenceArray() As Integer, ByRef rowSegmentArray() As Integer, _
	 ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True

		Dim errorMessage As String = ""

		Dim rowCount As Integer = TotalRows()
		Dim targetQuery As String = "SELECT * FROM " & TableName & " ORDER BY TargetRow"
		Dim targetWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(targetQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
		If (targetWrapper IsNot Nothing) Then
			Try
				Array.Resize(sourceSequenceArray, rowCount)
				Array.Resize(targetSequenceArray, rowCount)
				Array.Resize(rowSegmentArray, rowCount)
				Dim i As Integer = 0
				Do While ((Not targetWrapper.EOF) AndAlso (success) AndAlso (Not threadController.StopRequested))

					sourceSequenceArray(i) = targetWrapper(s_Routing_SourceRow)
					targetSequenceArray(i) = targetWrapper(s_Routing_TargetRow)
					rowSegmentArray(i) = targetWrapper(s_Routing_Segment)

					i += 1
					targetWrapper.MoveNext()
				Loop

			Catch ex As Exception
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
			Finally
				targetWrapper.Close()
				targetWrapper = Nothing
			End Try
		Else
			success = False
			errorMessage = "Could not open target table."
		End If

		GenerateFailMessage(success OrElse threadController.StopRequested, _
		  System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
		Return success
	End Function
	''' <summary>
	''' Selects tables waiting to be cleaned, written with the state's numeric value: State = 5.
	''' </summary>
	Public Shared Function QueryStringForCleaningProcessing() As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " = " & _
		      DataTableStateEnum.CleanData_PendingProcessing & ")"
	End Function
	''' <summary>
	''' Selects tables in Processing (State = 6) whose last heartbeat is older than the delinquency
	''' window before currentTime, matching the test in HandleDelinquent.
	''' </summary>
	Public Shared Function QueryStringForDelinquent(ByVal currentTime As Date) As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " = " & _
		      DataTableStateEnum.CleanData_Processing & ")" & " AND (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastCleaningStatusTime) & " < " & _
		      g_DBAccess.DatabaseValue_Date(currentTime.AddMinutes(-CLEANING_DELINQUENT_MINUTES)) & ")"
	End Function
	''' <summary>
	''' The usage filter is added only when a usage other than Unset is given;
	''' QueryStringForProjectID does the same.
	''' </summary>
	Public Shared Function QueryStringForExternalDataSourceID(ByVal externalDataSourceID As Integer, Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String
		QueryStringForExternalDataSourceID = _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExternalDataSourceID) & " = " & _
		      externalDataSourceID & ")"

		If (usage <> UsageTypeEnum.Unset) Then
			QueryStringForExternalDataSourceID &= " AND (" & _
			  clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage) & " = " & usage & ")"
		End If
	End Function
	Public Shared Function QueryStringForGeneratingExperimentID(ByVal experimentID As Integer) As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_GeneratingExperimentID) & " = " & _
		      experimentID & ")"
	End Function
	Public Shared Function QueryStringForGeneratingTaskID(ByVal taskID As Integer) As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_GeneratingTaskID) & " = " & _
		      taskID & ")"
	End Function
	''' <summary>
	''' Selects one record by its ID, whatever the parameter's name.
	''' </summary>
	Public Shared Function QueryStringForID(ByVal experimentColumnID As Integer) As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & _
		      experimentColumnID & ")"
	End Function
	Public Shared Function QueryStringForProjectID(ByVal projectID As Integer, Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String
		QueryStringForProjectID = _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID) & " = " & _
		      projectID & ")"
		If (usage <> UsageTypeEnum.Unset) Then
			QueryStringForProjectID &= " AND (" & _
			  clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage) & " = " & usage & ")"
		End If
	End Function
	''' <summary>
	''' Finds a routing table by usage 3 plus project and experiment; an experimentID of 0 matches
	''' tables built without an experiment, whose names carry no experiment suffix.
	''' </summary>
	Public Shared Function QueryStringForRoutingTable(ByVal projectID As Integer, ByVal experimentID As Integer) As Object
		Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		  clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage) & " = " & _
		    clsDPProjectDataTable.UsageTypeEnum.RoutingTable & ") AND (" & _
		  clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID) & " = " & _
		    projectID & ") AND (" & _
		  clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_GeneratingExperimentID) & " = " & _
		  experimentID & ")"
	End Function
	''' <summary>
	''' Finds the table whose sibling field points at the given ID, such as the cleaned table of a
	''' raw table.
	''' </summary>
	Public Shared Function QueryStringForSiblingDataTableID(ByVal siblingDataTableID As Integer) As String
		Return _
		  "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & _
		    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SiblingProjectDataTableID) & " = " & _
		      siblingDataTableID & ")"
	End Function
End Class
