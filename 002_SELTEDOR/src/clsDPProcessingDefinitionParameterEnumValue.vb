''' <summary>
''' Represents one stored row that pairs a numeric value with a description under one of the
''' EnumeratorEnum groups, kept in its own table. It inherits its storage lifecycle from clsDPObject
''' and overrides the class-specific hooks for reading, writing, and checking columns and indices.
''' The constructors either reload the fields from a dataset wrapper or set the fields and then add
''' a new record. Shared functions build SELECT text to find rows by ID, by group ordered by value,
''' or by group and exact value.
''' </summary>
Friend Class clsDPProcessingDefinitionParameterEnumValue
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPProcessingDefinitionParameterEnumValue"
    Public Const Object_ClassFriendlyNameConst As String = "Processing Definition Parameter Enum Value"
    Public Const Storage_TableNameConst As String = "ProcessingDefinitionParameterEnumValues"

    ''' <summary>
    ''' None = 0 is the value Clear resets to, and the later members take 1, 2 and 3 implicitly.
    ''' These numbers are what goes into the integer EnumeratorID column and into the query strings
    ''' below.
    ''' </summary>
    Public Enum EnumeratorEnum
        None = 0
        CSW_OutputAxon
        CSW_LearningRule
        DefaultPriority
    End Enum

    ''' <summary>
    ''' Typed as the enum but exposed as Integer through EnumeratorID, so its setter stores whatever
    ''' integer it is given.
    ''' </summary>
    Protected m_EnumeratorID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
    Protected m_Description As String
    Protected m_Value As Double

    Public Const s_EnumeratorID As String = "EnumeratorID"
    Public Const s_Description As String = "Description"
    Public Const s_Value As String = "Value"

    Public Sub New()
        MyBase.New(False)
    End Sub

    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' The fields are assigned before Storage_Add so that the inserted record carries them. When
    ''' connection is omitted, Storage_Add receives Nothing.
    ''' </summary>
    Public Sub New(ByVal enumeratorID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, ByVal value As Double, ByVal description As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_EnumeratorID = enumeratorID
        m_Description = description
        m_Value = value

        Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' The return value comes from Clear_Object. The local fields are then reset to None, an empty
    ''' string and 0 whatever that result was.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Clear = Clear_Object()

        m_EnumeratorID = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
        m_Description = ""
        m_Value = 0
    End Function

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Object_ClassID = clsDPObject.ObjectClassIDEnum.ProcessingDefinitionParameterEnumValue
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' Only includeTypeForEmail has an effect here. For example, the description "Step" becomes
    ''' "Enum: Step". The other two flags are ignored.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Object_MessageSourceText = m_Description

            If includeTypeForEmail Then
                Object_MessageSourceText = "Enum: " & Object_MessageSourceText

            End If
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            ReportString = m_Description
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Description = m_Description
        End Get
    End Property

    ''' <summary>
    ''' Returns True without calling HandleChange when the text is unchanged. Otherwise it returns
    ''' HandleChange's result. Under VB string comparison, Nothing and "" count as equal, so
    ''' switching between them is not a change.
    ''' </summary>
    Public Function SetDescription(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        SetDescription = True

        If value <> m_Description Then
            m_Description = value

            SetDescription = HandleChange(connection)
        End If
    End Function

    ''' <summary>
    ''' Unlike SetDescription, this setter and the Value setter do not call HandleChange, so they
    ''' only change the in-memory fields.
    ''' </summary>
    Public Property EnumeratorID() As Integer
        Get
            EnumeratorID = m_EnumeratorID
        End Get
        Set(ByVal value As Integer)
            m_EnumeratorID = value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Value = m_Value
        End Get
        Set(ByVal value As Double)
            m_Value = value
        End Set
    End Property

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Storage_Reload_ClassSpecific = True

        ' The three column reads rely on implicit conversion to the field types. The column names
        ' must match those written in Storage_Write_ClassSpecific and created in
        ' Storage_VerifyTable_ClassSpecific.
        m_EnumeratorID = dataWrapper.Value(s_EnumeratorID, False)
        m_Description = dataWrapper.Value(s_Description, False)
        m_Value = dataWrapper.Value(s_Value, False)

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Storage_VerifyIndices_ClassSpecific = True

        ' Verifies index 1 over the EnumeratorID and Value columns. The trailing empty strings
        ' fill the unused column slots. The result is reported through the ByRef first argument,
        ' which starts as True.
        Call Database_VerifyIndexWithCheck(Storage_VerifyIndices_ClassSpecific, 1, Storage_TableName, connection, errorMessage, s_EnumeratorID, s_Value, "", "", "", "", "", "", "", "")

    End Function

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        Call Storage_VerifyColumn_Integer(success, connection, s_EnumeratorID, errorMessage, tableChanged, 0, False)
        ' The width 255 must stay in step with the limit passed to SetStringValue when writing.
        Call Storage_VerifyColumn_String(success, connection, s_Description, 255, errorMessage, tableChanged, "", False)
        Call Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0)

    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Storage_Write_ClassSpecific = True

        dataWrapper.Value(s_EnumeratorID, False) = m_EnumeratorID
        ' SetStringValue is given the same 255 limit as the column defined in
        ' Storage_VerifyTable_ClassSpecific.
        dataWrapper.SetStringValue(s_Description, m_Description, 255)
        dataWrapper.Value(s_Value, False) = m_Value

    End Function

    Public Shared Function QueryStringForID(ByVal id As Integer) As String

        ' The id is concatenated as a plain integer, for example id 7 gives "... = 7".
        QueryStringForID = "SELECT * FROM " & Storage_TableNameConst & _
                           " WHERE " & g_DBAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID, False) & " = " & id

    End Function

    Public Shared Function QueryStringForEnumeratorID(ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum) As String

        ' The enum is concatenated as its number, for example CSW_LearningRule gives "= 2". Rows
        ' come back in ascending order of Value.
        QueryStringForEnumeratorID = "SELECT * FROM " & Storage_TableNameConst & _
                                     " WHERE " & g_DBAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_EnumeratorID, False) & " = " & enumID & _
                                     " ORDER BY " & g_DBAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Value, False)

    End Function

    Public Shared Function QueryStringForValue(ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum, ByVal value As Double) As String

        ' The value is formatted through DatabaseValue_Double and matched by exact equality. A row
        ' is only found when the stored double equals it exactly.
        QueryStringForValue = "SELECT * FROM " & Storage_TableNameConst & _
                                     " WHERE " & g_DBAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_EnumeratorID, False) & " = " & enumID & _
                                     " AND " & g_DBAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Value, False) & " = " & g_DBAccess.DatabaseValue_Double(value)

    End Function


End Class
