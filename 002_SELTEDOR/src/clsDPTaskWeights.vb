''' <summary>
''' Stores one row of the TaskWeights table: a free-form weight string attached to a task by TaskID.
''' Rows come from reloading a data set wrapper or from the task ID constructor, which calls
''' Storage_Add at once with no option to defer; the parameterless constructor writes nothing.
''' SetWeightString changes the field and calls HandleChange only when the text differs. The
''' Storage_* overrides declare an integer TaskID column, a memo column for the string, an index on
''' TaskID and a foreign key to Tasks using Cascade, and map both fields to and from the row.
''' </summary>
Friend Class clsDPTaskWeights
  Inherits clsDPObject

  '---------------------------------------------------------------------------
  ' Class constants
  '---------------------------------------------------------------------------
  Public Const Object_ClassNameConst As String = "clsDPTaskWeights"
  Public Const Object_ClassFriendlyNameConst As String = "Task Weights"
  Public Const Storage_TableNameConst As String = "TaskWeights"


  '---------------------------------------------------------------------------
  ' Class member variables
  '---------------------------------------------------------------------------
  Protected m_TaskID As Integer
  Protected m_WeightString As String


  '---------------------------------------------------------------------------
  ' Database storage variables
  '---------------------------------------------------------------------------
  Public Const s_TaskID As String = "TaskID"
  Public Const s_WeightString As String = "WeightString"


  Public Sub New()
    MyBase.New(False)
  End Sub

  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)

    Storage_Reload(dataWrapper, "")

  End Sub

  ''' <summary>
  ''' Always adds the row immediately; the weight string defaults to empty.
  ''' </summary>
  Public Sub New(ByVal taskID As Integer, Optional ByVal initialWeightString As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(False)

    m_TaskID = taskID
    m_WeightString = initialWeightString

    Storage_Add(connection, "")

  End Sub

  Public Overrides Function Clear() As Boolean

    Dim success As Boolean = Clear_Object()

    ' The string is reset to "" rather than Nothing.
    m_TaskID = Nothing
    m_WeightString = ""

    Return success

  End Function

  '---------------------------------------------------------------------------
  ' Properties: "Object identification"
  '---------------------------------------------------------------------------

#Region "Object - Properties"

  Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
    Get
      Return clsDPObject.ObjectClassIDEnum.TaskWeights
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

  Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
    Get

      Dim t As String

      ' With includeTypeForEmail, task 12 gives "Task Weights: 12".
      t = ReportString
      If includeTypeForEmail Then
        t = "Task Weights: " + t
      End If

      Return t

    End Get
  End Property

  Public Overrides ReadOnly Property ReportString() As String
    Get
      ' The Integer task ID is converted implicitly to String.
      Return m_TaskID
    End Get
  End Property

#End Region

  '---------------------------------------------------------------------------
  ' Properties: Direct data access
  '---------------------------------------------------------------------------

  Public ReadOnly Property WeightString() As String
    Get
      Return m_WeightString
    End Get
  End Property

  Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' VB string comparison treats Nothing and "" as equal, so switching between them does not call
    ' HandleChange.
    If value <> m_WeightString Then
      m_WeightString = value

      success = HandleChange(connection)
    End If

    Return success

  End Function

  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

    Dim success As Boolean = True

    m_TaskID = CInt(dataWrapper(s_TaskID, False))
    m_WeightString = CStr(dataWrapper(s_WeightString, False))

    Return success

  End Function

  Public Overrides ReadOnly Property Storage_TableName() As String
    Get
      Return Storage_TableNameConst
    End Get
  End Property


  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' A single index on TaskID supports the lookup in QueryStringForTaskID.
    Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_TaskID, "", "", "", "", "", "", "", "", "")

    Return success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' The foreign key to Tasks uses Cascade in the first action slot and NoAction in the second.
    Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_TaskID, "Tasks", clsDPObject.s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Return success

  End Function

  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    Storage_VerifyColumn_Integer(success, connection, s_TaskID, errorMessage, tableChanged, 0, False)
    ' A memo column allows long weight strings; the default is "".
    Storage_VerifyColumn_Memo(success, connection, s_WeightString, errorMessage, tableChanged, "")

  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    Dim success As Boolean = True

    ' Unlike the task parameter row, no check is made here, so a zero TaskID is written as it is.
    dataWrapper(s_TaskID, False) = m_TaskID
    dataWrapper(s_WeightString, False) = m_WeightString

    Return success

  End Function


  Public Shared Function QueryStringForTaskID(ByVal taskID As Integer) As String
    ' There is no ORDER BY, so several rows for one task come back in no set order.
    Return "SELECT * FROM TaskWeights WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID & ")"
  End Function
End Class
