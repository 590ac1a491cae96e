''' <summary>
''' Represents one node of a processing tree stored in the ProcessingTreeNodes table, holding a
''' display name, its parent node's ID, its position among siblings and a system key. The fixed
''' system nodes are described by SystemTreeNodeEnum together with three parallel shared arrays of
''' labels, keys and default priorities, all indexed by the enum value. SystemTreeNodeID maps a
''' stored key back to that enum. The storage overrides keep one column set in step: table
''' verification declares the four columns, and the reload and write hooks copy them through the
''' same name constants. Two indices back the parent and system-key lookups built by the shared
''' QueryString functions.
''' </summary>
Friend Class clsDPProcessingTreeNode
	Inherits clsDPObject

	''' <summary>
	''' Values run from None = 0 through NeuralNetworks_UserNetworks = 27 and index
	''' SystemTreeNodeEnumString, SystemTreeNodeEnumKey and SystemTreeNodeEnumDefaultPriority, so a
	''' member inserted here needs an entry at the same position in all three arrays.
	''' NumberOfSystemTreeNodes (28) is a count rather than a node, and it bounds the loop in
	''' SystemTreeNodeID.
	''' </summary>
	Public Enum SystemTreeNodeEnum
		None 'Not a valid entry
    Preprocessing
    Preprocessing_SingleValueTransforms
    Preprocessing_Rounding
    Preprocessing_MutliValueArithmetic
    Preprocessing_MutliValueSampling
    Preprocessing_InputProjections
    Preprocessing_LogicalComparisons
    Preprocessing_Trigonometry
    Preprocessing_DateTransforms
    Preprocessing_Temporal
    Preprocessing_Temporal_Values
    Preprocessing_Temporal_Averaging
    Preprocessing_Temporal_Comparisons
    Preprocessing_Temporal_Sampling
    Preprocessing_Temporal_Statistics
    Preprocessing_ThirdPartySoftware
    Preprocessing_UserFunctions
    NeuralNetworks
    NeuralNetworks_NonTemporal
    NeuralNetworks_NonTemporal_Common
    NeuralNetworks_NonTemporal_Extended
    NeuralNetworks_Temporal
    NeuralNetworks_Temporal_Common
    NeuralNetworks_Temporal_Regression
    NeuralNetworks_Temporal_Extended
    NeuralNetworks_ThirdPartySoftware
    NeuralNetworks_UserNetworks
    NumberOfSystemTreeNodes

	End Enum

#Region  "Object parameters"
  #Region  "Object scalar properties"


	''' <summary>
	''' Display labels per enum value. The leading spaces follow depth: none for Preprocessing and
	''' Neural Networks, one for their children, and two for grandchildren such as "  Values" under
	''' " Temporal".
	''' </summary>
	Public Shared SystemTreeNodeEnumString() As String =  {"", "Preprocessing", " Single Value Transforms", " Rounding", " Mutli-Value Arithmetic", " Mutli-Value Sampling", " Input Projection", " Logical Comparisons", " Trigonometry", " Date Transforms", " Temporal", "  Values", "  Averaging", "  Comparisons", "  Sampling", "  Statistics", " Third Party Software", " User Functions", "Neural Networks", " Non-Temporal", "  Common Networks", "  Extended Networks", " Temporal", "  Common Networks", "  Regression Networks", "  Extended Networks", " Third Party Software", " User Networks"}

	''' <summary>
	''' Stored keys per enum value. The underscore-separated prefixes repeat the parent chain, e.g.
	''' Pre_Temp_Stats under Pre_Temp under Pre. Each key must fit MAX_SYSTEMKEY_LENGTH, since that
	''' is the column width; the longest here, NN_NonTemp_Extended, has 19 characters.
	''' </summary>
	Public Shared SystemTreeNodeEnumKey() As String =  {"", "Pre", "Pre_Single", "Pre_Round", "Pre_Arith", "Pre_Sample", "Pre_Project", "Pre_Logical", "Pre_Trig", "Pre_Dates", "Pre_Temp", "Pre_Temp_Values", "Pre_Temp_Average", "Pre_Temp_Compare", "Pre_Temp_Sample", "Pre_Temp_Stats", "Pre_ThirdParty", "Pre_User", "NN", "NN_NonTemp", "NN_NonTemp_Common", "NN_NonTemp_Extended", "NN_Temp", "NN_Temp_Common", "NN_Temp_Regression", "NN_Temp_Extended", "NN_ThirdParty", "NN_User"}

	''' <summary>
	''' Default processing priority per enum value, in the same order as the other two arrays. Index
	''' 2 (Preprocessing_SingleValueTransforms) gets High, while grouping entries such as
	''' Preprocessing (1), Preprocessing_Temporal (10) and NeuralNetworks (18) get Unused.
	''' </summary>
	Public Shared SystemTreeNodeEnumDefaultPriority() As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = New clsDPProcessingDefinitionParameter.ProcessingPriorityEnum() {clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused, clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused}


	Public Const Object_ClassNameConst As String = "clsDPProcessingTreeNode"
	Public Const Object_ClassFriendlyNameConst As String = "Processing Tree Node"
	Public Const Storage_TableNameConst As String = "ProcessingTreeNodes"

  #End Region
  #End Region

  ''' <summary>
  ''' Width of the SystemKey column, used both when the table is verified and when the key is
  ''' written, so the two stay consistent.
  ''' </summary>
  Public Const MAX_SYSTEMKEY_LENGTH As Integer = 20

#Region  "Object scalar properties"

  Protected m_Name As String
  Protected m_ParentNodeID As Integer
  ''' <summary>
  ''' Position among nodes sharing the same ParentNodeID; child queries sort on this column.
  ''' </summary>
  Protected m_SortOrder As Integer
  ''' <summary>
  ''' Text key that ties a stored row to one of the fixed system nodes; SystemTreeNodeID resolves it
  ''' against SystemTreeNodeEnumKey.
  ''' </summary>
  Protected m_SystemKey As String

#End Region

#Region  "Object constructors"

	Public Sub New()
		MyBase.New(False)
	End Sub

	Public Sub New(dataWrapper As clsDPDataSetWrapper)
		MyBase.New(False)
		' Loads the fields from the wrapper straight away, passing an empty string as the
		' error-message argument.
		Storage_Reload(dataWrapper, "")
	End Sub

#End Region

#Region  "Object cloning"


  Public Overrides Function Clear() As Boolean
    ' Base state is cleared first, and its result is returned after the four class fields are
    ' reset to empty strings and zero.
    Dim result As Boolean = Clear_Object()
    m_Name = ""
    m_ParentNodeID = 0
    m_SortOrder = 0
    m_SystemKey = ""
    Return result
  End Function
#End Region


#Region  "Object properties"

#Region  "Object cloning"

	Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
		Get
			Return ObjectClassIDEnum.ProcessingTreeNode
		End Get
	End Property

	Public Overrides ReadOnly Property Object_ClassName As String
		Get
			Return Object_ClassNameConst
		End Get
	End Property


	Public Overrides ReadOnly Property Object_ClassFriendlyName As String
		Get
			Return Object_ClassFriendlyNameConst
		End Get
	End Property

	Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
		Get
			' Only includeTypeForEmail changes the text, adding a prefix: a node named Rounding
			' yields "Parm: Rounding". The other two flags do not affect the result here.
			Dim result As String
			result = m_Name
			If includeTypeForEmail Then result = "Parm: " & result
			Return result
		End Get
	End Property

	Public Overrides ReadOnly Property ReportString As String
		Get
			Dim result As String
			result = m_Name
			Return result
		End Get
	End Property
#End Region

  Public Property Name As String
    Get
      Return m_Name
    End Get
    Set(value As String)
      m_Name = value
    End Set
  End Property
  Public Property ParentNodeID As Integer
    Get
      Return m_ParentNodeID
    End Get
    Set(value As Integer)
      m_ParentNodeID = value
    End Set
  End Property
  Public Property SortOrder As Integer
    Get
      Return m_SortOrder
    End Get
    Set(value As Integer)
      m_SortOrder = value
    End Set
  End Property

	Public ReadOnly Property SystemTreeNodeID As SystemTreeNodeEnum
		Get
			Dim index As SystemTreeNodeEnum
			Dim counter As SystemTreeNodeEnum

			index = SystemTreeNodeEnum.None
			' Linear search over every key position from None up to the last real node. The first
			' exact match wins, and a key found nowhere leaves the result at None. For m_SystemKey
			' = "Pre_Temp_Average" the loop stops at 12, Preprocessing_Temporal_Averaging.
			For counter = SystemTreeNodeEnum.None To SystemTreeNodeEnum.NumberOfSystemTreeNodes - 1
				If m_SystemKey = SystemTreeNodeEnumKey(counter) Then
					index = counter
					Exit For
				End If
			Next counter

			Return index
		End Get
	End Property

  Public Property SystemKey As String
    Get
      Return m_SystemKey
    End Get
    Set(value As String)
      m_SystemKey = value
    End Set
  End Property
#End Region

  Public Function Storage_InitializeFromParent(ByRef parentDefinition As clsDPProcessingDefinition) As Boolean
    Dim result As Boolean = True
    ' The flag starts True and is handed, together with this method's reflection info, to
    ' GenerateFailMessage before being returned.
    GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod)
    Return result
  End Function

  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
    Dim result As Boolean = True

    ' Column values are read through the same name constants that the write and table-verification
    ' overrides use, and they are converted with CStr and CInt.
    m_Name = CStr(dataWrapper(s_Name, False))
    m_ParentNodeID = CInt(dataWrapper(s_ParentNodeID, False))
    m_SortOrder = CInt(dataWrapper(s_SortOrder, False))
    m_SystemKey = CStr(dataWrapper(s_SystemKey, False))
    Return result
  End Function

	Public Const s_Name As String = "Name"
	Public Const s_ParentNodeID As String = "ParentNodeID"
	Public Const s_SortOrder As String = "SortOrder"
	Public Const s_SystemKey As String = "SystemKey"

  Public Overrides ReadOnly Property Storage_TableName As String
    Get
      Return Storage_TableNameConst
    End Get
  End Property


  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    Dim success As Boolean = True
    ' Index 1 covers ParentNodeID then SortOrder, matching the filter and ORDER BY of
    ' QueryStringForParentNodeID; index 2 covers SystemKey for QueryStringForSystemKey. Unused
    ' column slots are passed as empty strings, and success is threaded through both calls.
    Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ParentNodeID, s_SortOrder, "", "", "", "", "", "", "", "")
    Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_SystemKey, "", "", "", "", "", "", "", "", "")
    Return success
  End Function

  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
    ' The widths declared here, 255 for Name and MAX_SYSTEMKEY_LENGTH for SystemKey, match the
    ' limits passed to SetStringValue in Storage_Write_ClassSpecific. Changing one without the
    ' other lets the two disagree.
    Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "", False)
    Storage_VerifyColumn_Integer(success, connection, s_ParentNodeID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_SortOrder, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_String(success, connection, s_SystemKey, MAX_SYSTEMKEY_LENGTH, errorMessage, tableChanged, "", False)
  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
    Dim result As Boolean = True

    dataWrapper.SetStringValue(s_Name, m_Name, 255)
    ' The integers go through the indexer directly, while the two strings go through
    ' SetStringValue with their column widths.
    dataWrapper(s_ParentNodeID, False) = m_ParentNodeID
    dataWrapper(s_SortOrder, False) = m_SortOrder
    dataWrapper.SetStringValue(s_SystemKey, m_SystemKey, MAX_SYSTEMKEY_LENGTH)

    Return result
  End Function

  Public Shared Function QueryStringForID(id As Integer) As String
    ' The table name is written literally in the FROM clause but taken from Storage_TableNameConst
    ' for the column, so both must change together. The integer is concatenated unquoted: id 5
    ' gives a WHERE clause ending in " = 5".
    Dim result As String = "SELECT * FROM ProcessingTreeNodes WHERE " & _
      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & id
    Return result
  End Function
  Public Shared Function QueryStringForParentNodeID(nodeID As Integer) As String
    ' Selects the children of nodeID in sibling order, using the same two columns as index 1.
    Dim result As String = "SELECT * FROM ProcessingTreeNodes WHERE " & _
      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ParentNodeID, False) & " = " & nodeID & _
      " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SortOrder, False)
    Return result
  End Function
  Public Shared Function QueryStringForSystemKey(key As String) As String
    ' Each single quote in the key is doubled before the key is wrapped in quotes, so a key a'b
    ' becomes 'a''b' in the WHERE clause.
    Dim result As String = "SELECT * FROM ProcessingTreeNodes WHERE " & _
      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SystemKey, False) & " = '" & Replace(key, "'", "''") & "'"
    Return result
  End Function
End Class
