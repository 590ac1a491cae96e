' Represents a stored record that pairs a production definition with an external data source,
' tracks a generation state and a computer ID, and owns a physical output table whose name is
' derived from the record's ID. The three-argument constructor adds the record first, then builds
' the output table from the definition's columns, and only then moves the state to TableCreated.
' The base class's storage hooks read and write the four integer fields under the s_ column names,
' and deleting children drops the physical table. The external data source is loaded lazily and is
' released only when this object loaded it. The shared functions build SELECT strings against the
' ProductionOutputs table.
Imports System.Reflection
Imports NSLog

Friend Class clsDPProductionOutput
	Inherits clsDPObject


	''' <summary>
	''' Persisted as an integer in the State column; Unset is 0, so a new or cleared object reads as
	''' Unset.
	''' </summary>
	Enum ProductionOutputStateEnum

		Unset = 0
		TableCreated
		GenerationUnderway
		GenerationHalted_CanResume
		GenerationHalted_RequiresRestart
		GenerationComplete
		RequiresRegeneration

	End Enum

	Public Const Object_ClassNameConst As String = "clsDPProductionOutput"
	Public Const Object_ClassFriendlyNameConst As String = "Production Output"
	Public Const Storage_TableNameConst As String = "ProductionOutputs"

	''' <summary>
	''' OutputTableName appends the record ID to this prefix, so ID 42 gives "ProductionOutput_42".
	''' </summary>
	Public Const PREFIX_PRODUCTION_DATA_TABLE As String = "ProductionOutput_"


	'===========================================
	Protected m_ProductionDefinitionID As Integer
	Protected m_ExternalDataSourceID As Integer
	Protected m_State As ProductionOutputStateEnum
	Protected m_ComputerID As Integer
	Protected m_ExternalDataSource As clsDPExternalDataSource
	''' <summary>
	''' True only after Storage_LoadExternalDataSource fetched the source itself; ReleaseResources
	''' releases the source only in that case.
	''' </summary>
	Protected m_ExternalDataSourceLoadedLocally As Boolean

	Public Const s_ProductionDefinitionID As String = "ProductionDefinitionID"
	Public Const s_ExternalDataSourceID As String = "ExternalDataSourceID"
	Public Const s_State As String = "State"
	Public Const s_ComputerID As String = "ComputerID"

	Public Sub New()
		MyBase.New(False)
	End Sub

	Public Sub New(dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)

		Storage_Reload(dataWrapper, "")
	End Sub

	Public Sub New(productionDefinition As clsDPProductionDefinition, externalDataSourceID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(False)

		m_ProductionDefinitionID = CInt(productionDefinition.ID)
		m_ExternalDataSourceID = externalDataSourceID

		' OutputTableName depends on ID, so the table is built only after the record has been
		' added; if Storage_Add fails, m_IsValid is left as the base class set it.
		If Storage_Add(connection) Then

			If GenerateOutputTable(productionDefinition, connection) Then
				' Validity follows SetState, which persists the new state through HandleChange.
				m_IsValid = SetState(ProductionOutputStateEnum.TableCreated)
			Else
				m_IsValid = False
			End If
		End If

	End Sub

	Public Overrides Function Clear() As Boolean

		Dim result As Boolean = Clear_Object()

		' Assigning Nothing to these value fields sets them to 0 or False, so m_State becomes
		' Unset.
		m_ProductionDefinitionID = Nothing
		m_ExternalDataSourceID = Nothing
		m_State = Nothing
		m_ExternalDataSource = Nothing
		m_ExternalDataSourceLoadedLocally = Nothing
		m_ComputerID = Nothing

		Return result
	End Function

	Public Overrides Function ReleaseResources() As Boolean

		Dim success As Boolean = MyBase.ReleaseResources()

		Try

			If m_ExternalDataSource IsNot Nothing Then

				' The field is cleared before the release call, so the reference is dropped even
				' if the release throws; any exception only marks the result as failed.
				Dim existingObject As clsDPExternalDataSource = m_ExternalDataSource
				m_ExternalDataSource = Nothing

				If m_ExternalDataSourceLoadedLocally Then
					If Not existingObject.ReleaseResources Then
						success = False
					End If
					m_ExternalDataSourceLoadedLocally = False
				End If

			End If

		Catch ex As Exception
			success = False
		End Try

		Return success
	End Function

	Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
		Get
			Return ObjectClassIDEnum.ProductionOutput
		End Get
	End Property

	Overrides ReadOnly Property Object_ClassName() As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property

	Overrides ReadOnly Property Object_ClassFriendlyName() As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property

	Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String

		Get
			' With includeTypeForEmail set, definition 3 and data 7 give "Production Output:
			' Output For Def #3 and Data #7".
			Dim result As String = ReportString

			If includeTypeForEmail Then
				result = "Production Output: " & result
			End If

			Return result
		End Get

	End Property

	Overrides ReadOnly Property ReportString() As String

		Get
			Return "Output For Def #" & m_ProductionDefinitionID & " and Data #" & m_ExternalDataSourceID
		End Get

	End Property


	'===========================================
	ReadOnly Property ComputerID() As Integer
		Get
			ComputerID = m_ComputerID
		End Get
	End Property
	Function SetComputerID(value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True

		' Only a changed value is written through HandleChange; passing the current value returns
		' True with no write.
		If value <> m_ComputerID Then
			m_ComputerID = value
			success = HandleChange(connection)
		End If

		Return success

	End Function


	'===========================================

	ReadOnly Property ExternalDataSourceID() As Integer
		Get
			ExternalDataSourceID = m_ExternalDataSourceID
		End Get
	End Property

	ReadOnly Property InputTableName(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
		Get
			' Stays empty when the source cannot be loaded, for example when ExternalDataSourceID
			' is 0.
			InputTableName = ""

			If Storage_LoadExternalDataSource(connection) Then
				InputTableName = m_ExternalDataSource.LocalDataTableName()
			End If
		End Get
	End Property

	ReadOnly Property OutputTableName() As String
		Get
			OutputTableName = PREFIX_PRODUCTION_DATA_TABLE & ID
		End Get
	End Property

	ReadOnly Property ProductionDefinitionID() As Integer
		Get
			ProductionDefinitionID = m_ProductionDefinitionID
		End Get
	End Property

	'===========================================
	ReadOnly Property State() As ProductionOutputStateEnum
		Get
			State = m_State
		End Get
	End Property

	Function SetState(value As ProductionOutputStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True

		If value <> m_State Then
			m_State = value
			success = HandleChange(connection)
		End If

		Return success
	End Function

	'===========================================
	Protected Function GenerateOutputTable(productionDefinition As clsDPProductionDefinition, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True
		Dim failMessage As String = ""

		' One output column per production column: string columns get a length of 255, every other
		' type gets 0. The first column that ColumnExists rejects stops the loop, and failMessage
		' carries its text to GenerateFailMessage.
		For Each currColumn As clsDPProductionColumn In productionDefinition.Columns(Nothing)

			Dim varCharLength As Integer = 0
			If currColumn.ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues Then
				varCharLength = 255
			End If

			If Not g_DBAccess.ColumnExists(OutputTableName, currColumn.Name, connection, True, clsDPProjectColumn.ValueTypeEnumToColumnDataTypeEnum(currColumn.ValueType), varCharLength, "", failMessage, False, False, False) Then
				success = False
				Exit For
			End If

		Next

		GenerateFailMessage(success, MethodBase.GetCurrentMethod(), failMessage, "")

		Return success
	End Function


	'===========================================
	Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean

		Dim success As Boolean = True

		' A missing table counts as success, so deleting twice does not fail.
		If g_DBAccess.TableExists(OutputTableName, connection) Then

			If Not g_DBAccess.DeleteTable(OutputTableName, connection) Then
				success = False
				errorMessage = "Could not delete physical table."
			End If
		End If

		' The flag passed is False only when the delete failed and either there is no thread
		' controller or a stop was requested. A failure under a running controller that has not
		' been asked to stop passes True, while the method still returns False.
		GenerateFailMessage(Not ((success = False) AndAlso ((threadController Is Nothing) OrElse (threadController.StopRequested))), MethodBase.GetCurrentMethod(), errorMessage, "")

		Return success
	End Function

	'===========================================
	Protected Function Storage_LoadExternalDataSource(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

		Dim success As Boolean = True

		If m_ExternalDataSource Is Nothing Then
			' Comparing an Integer with Nothing compares it with 0, so ID 0 means there is no
			' source and the method returns False. An already loaded source returns True without
			' another lookup.
			If m_ExternalDataSourceID <> Nothing Then
				m_ExternalDataSource = Database_ExternalDataSourceForID(m_ExternalDataSourceID, connection)
				m_ExternalDataSourceLoadedLocally = True
			Else
				success = False
			End If
		End If

		Return success
	End Function

	Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

		Dim success As Boolean = True

		' Reads the same four columns that Storage_Write_ClassSpecific writes; State comes back as
		' an integer and is cast to the enum.
		m_ProductionDefinitionID = CInt(dataWrapper(s_ProductionDefinitionID, False))
		m_ExternalDataSourceID = CInt(dataWrapper(s_ExternalDataSourceID, False))
		m_State = CType(CInt(dataWrapper(s_State, False)), ProductionOutputStateEnum)
		m_ComputerID = CInt(dataWrapper(s_ComputerID, False))

		Return success
	End Function

	Overrides ReadOnly Property Storage_TableName As String
		Get
			Storage_TableName = Storage_TableNameConst
		End Get
	End Property

	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

		Dim success As Boolean = True

		' Indexes 1 and 2 cover the two ID columns that the shared query builders filter on;
		' success is passed ByRef, so either failure clears it.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProductionDefinitionID)
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ExternalDataSourceID)

		Return success
	End Function

	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

		' All four fields are stored as integer columns; success and tableChanged accumulate
		' across the calls.
		Storage_VerifyColumn_Integer(success, connection, s_ProductionDefinitionID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_ExternalDataSourceID, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_ComputerID, errorMessage, tableChanged)

	End Sub

	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

		Dim success As Boolean = True

		dataWrapper(s_ProductionDefinitionID, False) = m_ProductionDefinitionID
		dataWrapper(s_ExternalDataSourceID, False) = m_ExternalDataSourceID
		dataWrapper(s_State, False) = m_State
		dataWrapper(s_ComputerID, False) = m_ComputerID

		Return success
	End Function

	'===========================================
	Shared Function QueryStringForID(id As Integer) As String
		' The id is concatenated directly, so 5 gives "SELECT * FROM ProductionOutputs WHERE <ID
		' column> = 5", with the column formatted by ConstructColumnNameForQuery.
		Return "SELECT * FROM " & Storage_TableNameConst & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & id
	End Function

	Shared Function QueryStringForExternalDataSourceID(dataID As Integer) As String

		Dim queryString As String

		queryString = "SELECT * FROM " & Storage_TableNameConst & " WHERE ("
		queryString &= clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExternalDataSourceID) & " = " & dataID
		queryString &= ")"

		Return queryString
	End Function

	''' <summary>
	''' Omitting dataID leaves it at 0, so only the definition filter is applied.
	''' </summary>
	Shared Function QueryStringForProductionDefinitionID(defID As Integer, Optional dataID As Integer = Nothing) As String

		Dim queryString As String

		queryString = "SELECT * FROM " & Storage_TableNameConst & " WHERE ("
		queryString &= clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProductionDefinitionID) & " = " & defID
		queryString &= ")"

		' Only a positive dataID adds the second condition: defID 3 and dataID 7 give "WHERE
		' (<definition column> = 3) AND (<data source column> = 7)", and a dataID of 0 or less is
		' ignored.
		If (dataID > 0) Then
			queryString &= " AND ("
			queryString &= clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExternalDataSourceID) & " = " & dataID
			queryString &= ")"
		End If

		Return queryString
	End Function

End Class
