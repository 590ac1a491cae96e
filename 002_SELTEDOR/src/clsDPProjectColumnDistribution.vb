''' <summary>
''' Represents one stored distribution row that ties a project column to a class identifier, a data
''' allocation set, a display order and a row count, kept in the ProjectColumnDistributions table.
''' The parameterless constructor leaves every field at its default, the data-wrapper constructor
''' fills the fields from an existing row through the base Storage_Reload, and the full constructor
''' sets the fields and then inserts a new row through Storage_Add. The class-specific storage
''' overrides define the table's columns, indices and relationship and move the fields to and from a
''' row, all through the same s_ column-name constants. The shared functions build SELECT text that
''' finds rows by class identifier, in display order, or for a whole project column.
''' </summary>
Friend Class clsDPProjectColumnDistribution
	Inherits clsDPObject

	Public Const Object_ClassNameConst = "clsDPProjectColumnDistribution"
	Public Const Object_ClassFriendlyNameConst = "Project Column Distribution"

	Public Const Storage_TableNameConst = "ProjectColumnDistributions"

	Protected m_ProjectColumnID As Integer
	Protected m_ClassID As String
	Protected m_DataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum
	Protected m_RowCount As Long
	Protected m_DisplayOrder As Integer

	Public Const s_ProjectColumnID = "ProjectColumnID"
	Public Const s_ClassID = "ClassID" ' text
	Public Const s_DataAllocationSet = "DataAllocationSet"
	''' <summary>
	''' The row count is stored under the column name DistCount rather than RowCount, so queries and
	''' row access must use this constant and not the property name.
	''' </summary>
	Public Const s_RowCount = "DistCount"
	Public Const s_DisplayOrder = "DisplayOrder"

	Public Sub New()
		MyBase.New(False)

	End Sub

	Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)

		' No error message is requested here, and the result of the reload is not kept, so the
		' caller cannot tell from the constructor whether loading succeeded.
		Storage_Reload(dataWrapper, "")
	End Sub

	Public Sub New(ByVal projectColumnID As Integer, _
	  ByVal classID As String, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, _
	  ByVal displayOrder As Integer, ByVal rowCount As Long, _
	  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
		MyBase.New(False)

		m_ProjectColumnID = projectColumnID
		m_ClassID = classID
		m_DataAllocationSet = dataAllocationSet
		m_DisplayOrder = displayOrder
		m_RowCount = rowCount

		' The fields are set before this call because Storage_Add writes them into the new row; a
		' connection of Nothing is passed through to the base class as given.
		Storage_Add(connection, "")

	End Sub

	Public Overloads Overrides Function Clear() As Boolean
		Dim success As Boolean

		success = Clear_Object()

		m_ProjectColumnID = 0
		m_ClassID = ""
		' All is also the default allocation set in the shared query builders, so a cleared object
		' matches their default filter.
		m_DataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.All
		m_DisplayOrder = 0
		m_RowCount = 0

		Return success
	End Function

	Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
		Get
			Return clsDPObject.ObjectClassIDEnum.ProjectColumnDistribution
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassName() As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property

	''' <summary>
	''' Only the class identifier is used; useShortName and includeParents change nothing here, so
	''' for class "A" the result is "A", or "Distribution: A" when includeTypeForEmail is True.
	''' </summary>
	Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
		Get
			Dim messageSourceText As String = m_ClassID

			If includeTypeForEmail Then messageSourceText = "Distribution: " & messageSourceText

			Return messageSourceText

		End Get
	End Property

	Public Overrides ReadOnly Property ReportString() As String
		Get
			Return m_ClassID
		End Get
	End Property


	Public ReadOnly Property ClassID() As String
		Get
			Return m_ClassID
		End Get
	End Property

	''' <summary>
	''' The Integer display order is widened to Long on return.
	''' </summary>
	Public ReadOnly Property DisplayOrder() As Long
		Get
			Return m_DisplayOrder
		End Get
	End Property

	Public ReadOnly Property RowCount() As Long
		Get
			Return m_RowCount
		End Get
	End Property

	''' <summary>
	''' HandleChange runs only when the count actually differs, so setting the same value again does
	''' no storage work and reports success.
	''' </summary>
	Public Function SetRowCount(ByVal count As Long, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
		Dim success As Boolean = True

		If Not (count = m_RowCount) Then
			m_RowCount = count
			success = HandleChange(connection)
		End If

		Return success
	End Function

	Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
		Dim success As Boolean

		success = True

		' The column types must be convertible by these casts; a DBNull value in any of these
		' columns would make the conversion throw.
		m_ProjectColumnID = CInt(dataWrapper(s_ProjectColumnID))
		m_ClassID = CStr(dataWrapper(s_ClassID))
		m_DataAllocationSet = CInt(dataWrapper(s_DataAllocationSet))
		m_DisplayOrder = CInt(dataWrapper(s_DisplayOrder))
		m_RowCount = CLng(dataWrapper(s_RowCount))

		Return success

	End Function

	Public Overrides ReadOnly Property Storage_TableName() As String
		Get
			Return Storage_TableNameConst
		End Get
	End Property

	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean

		success = True

		' Index 1 covers the column, allocation set and class identifier that
		' QueryStringForClassID filters on, and index 2 covers the filter and sort key used by
		' QueryStringForDisplay.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProjectColumnID, s_DataAllocationSet, s_ClassID)
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ProjectColumnID, s_DataAllocationSet, s_DisplayOrder)

		Return success
	End Function

	Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean

		success = True

		' Links each row's ProjectColumnID to the ID of the ProjectColumns table, using the
		' Cascade relationship action.
		Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProjectColumnID, "ProjectColumns", clsDPObject.s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade)

		Return success
	End Function

	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

		Storage_VerifyColumn_Integer(success, connection, s_ProjectColumnID, errorMessage, tableChanged)
		' The 255-character width here matches the limit passed to SetStringValue in
		' Storage_Write_ClassSpecific.
		Storage_VerifyColumn_String(success, connection, s_ClassID, 255, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_DataAllocationSet, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_RowCount, errorMessage, tableChanged)
		Storage_VerifyColumn_Integer(success, connection, s_DisplayOrder, errorMessage, tableChanged)

	End Sub

	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
		Dim success As Boolean

		success = True

		dataWrapper(s_ProjectColumnID) = m_ProjectColumnID
		' SetStringValue receives the same 255 limit as the column definition, keeping the written
		' value within the verified width.
		dataWrapper.SetStringValue(s_ClassID, m_ClassID, 255)
		dataWrapper(s_DataAllocationSet) = m_DataAllocationSet
		dataWrapper(s_DisplayOrder) = m_DisplayOrder
		dataWrapper(s_RowCount) = m_RowCount

		Return success
	End Function

	'************************ Statics ***************************
	Public Shared Function QueryStringForClassID(ByVal projectColumnID As Integer, _
	 ByVal classID As String, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All) As String

		' The class identifier is embedded as a quoted SQL literal with each single quote doubled,
		' so a'b becomes 'a''b'; the allocation set is written as the text CStr produces for the
		' enum value.
		Return "SELECT * FROM ProjectColumnDistributions WHERE (" & _
		   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectColumnID) & " = " & projectColumnID & _
		   ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataAllocationSet) & " = " & CStr(dataAllocationSet) & _
		   ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ClassID) & " = '" & Replace(classID, "'", "''") & "')"
	End Function

	Public Shared Function QueryStringForDisplay(ByVal projectColumnID As Integer, _
	 Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All) As String

		' Returns every row for one project column and allocation set, sorted by display order in
		' the database's default ascending order.
		Return "SELECT * FROM ProjectColumnDistributions WHERE (" & _
		   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectColumnID) & " = " & projectColumnID & _
		   ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataAllocationSet) & " = " & CStr(dataAllocationSet) & _
		   ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayOrder)
	End Function

	Public Shared Function QueryStringForProjectColumnID(ByVal projectColumnID As Integer, Optional ByVal selectAllAllocationSets As Boolean = True, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All) As String

		Dim query As String

		query = "SELECT * FROM ProjectColumnDistributions WHERE (" & _
		   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectColumnID) & " = " & projectColumnID & _
		   ")"

		' Because selectAllAllocationSets defaults to True, the dataAllocationSet argument is
		' ignored unless the caller also passes False; for example, column 5 with False adds a
		' second condition on the allocation set.
		If Not selectAllAllocationSets Then
			query = query & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataAllocationSet) & " = " & CStr(dataAllocationSet) & ")"
		End If

		Return query
	End Function


End Class
