''' <summary>
''' Holds one row of the TaskParameters table: a numeric value for a task, linked by ID to a
''' processing list item parameter record. Constructors either reload a row from a data set wrapper,
''' copy another instance, or seed the value from the list item parameter's InitialValue; the copy
''' and seed forms call Storage_Add at once unless told to defer. Most read-only properties fetch
''' the linked list item parameter on first use through Storage_LoadProcessingListItemParameter and
''' pass the request on to it, returning fixed fallbacks when the link cannot be loaded. The
''' Storage_* overrides define the columns, indices and foreign keys and map the three fields to and
''' from the row. ReleaseResources drops the cached link and releases it only when this object
''' fetched it itself.
''' </summary>
Friend Class clsDPTaskParameter
  Inherits clsDPObject

  '---------------------------------------------------------------------------
  ' Class constants
  '---------------------------------------------------------------------------
  Public Enum OwnerTypeEnum
    Unset = 0
    Task = 1
    WorkUnit = 2
  End Enum


  Public Const Object_ClassNameConst As String = "clsDPTaskParameter"
  Public Const Object_ClassFriendlyNameConst As String = "Task Parameter"
  Public Const Storage_TableNameConst As String = "TaskParameters"


  '---------------------------------------------------------------------------
  ' Class member variables
  '---------------------------------------------------------------------------
  Protected m_TaskID As Integer
  Protected m_ProcessingListItemParameterID As Integer
  Protected m_Value As Double

  ''' <summary>
  ''' Cached link object, filled on first use by Storage_LoadProcessingListItemParameter or shared
  ''' from another instance by Copy; the flag below records whether this object fetched it and so
  ''' must release it.
  ''' </summary>
  Protected m_ProcessingListItemParameter As clsDPProcessingListItemParameter
  Protected m_ProcessingListItemParameterLoadedLocally As Boolean

  '---------------------------------------------------------------------------
  ' Database storage variables
  '---------------------------------------------------------------------------
  Public Const s_TaskID As String = "TaskID"
  Public Const s_ProcessingListItemParameterID As String = "ProcessingListItemParameterID"
  Public Const s_Value As String = "Value"


  ''' <summary>
  ''' Leaves both IDs at zero and writes nothing; Storage_Write_ClassSpecific refuses to write until
  ''' the IDs are positive.
  ''' </summary>
  Public Sub New()
    MyBase.New(False)
  End Sub


  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)

    ' Fills the fields from the wrapper's current row; nothing is added to the database by this
    ' constructor.
    Storage_Reload(dataWrapper, "")

  End Sub

  Public Sub New(ByVal taskParameter As clsDPTaskParameter, ByVal copyReason As clsDPObject.CopyReasonEnum, Optional ByVal deferAddToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(deferAddToDatabase)

    ' Copy runs before the add so that the new row carries the copied task ID, link ID and value.
    Copy(taskParameter, copyReason)

    ' If not deferring add to database, then add the newly copied object
    If Not deferAddToDatabase Then Storage_Add(connection, "")

  End Sub

  ''' <summary>
  ''' listItemParm must not be Nothing, because its ID and InitialValue are read directly; the
  ''' object itself is not cached, so later property reads fetch it again by ID.
  ''' </summary>
  Public Sub New(ByVal taskID As Integer, ByVal listItemParm As clsDPProcessingListItemParameter, Optional ByVal deferAddToDatabase As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(deferAddToDatabase)

    m_TaskID = taskID
    m_ProcessingListItemParameterID = listItemParm.ID
    m_Value = listItemParm.InitialValue

    ' If not deferring add to database, then add the newly created object
    If Not deferAddToDatabase Then Storage_Add(connection, "")

  End Sub

  ''' <summary>
  ''' Only drops the cached link reference without releasing it; numeric fields become 0 and the
  ''' flag becomes False.
  ''' </summary>
  Public Overrides Function Clear() As Boolean

    Dim success As Boolean = Clear_Object()

    m_TaskID = Nothing
    m_ProcessingListItemParameterID = Nothing
    m_Value = Nothing

    m_ProcessingListItemParameter = Nothing
    m_ProcessingListItemParameterLoadedLocally = Nothing

    Return success

  End Function

  ''' <summary>
  ''' Copies the three stored fields and shares the other instance's cached link, but not its
  ''' loaded-locally flag, so a freshly constructed copy leaves releasing that shared object to the
  ''' original.
  ''' </summary>
  Public Function Copy(ByVal otherTaskParameter As clsDPTaskParameter, ByVal copyReason As clsDPObject.CopyReasonEnum) As Boolean

    Dim success As Boolean = True

    ' Okay, do copy
    If Copy_StartCopy(otherTaskParameter, copyReason) Then
      ' Copy_EndCopy sits in the Finally block so that it runs even if a field copy throws,
      ' pairing every successful Copy_StartCopy.
      Try

        m_TaskID = otherTaskParameter.m_TaskID
        m_ProcessingListItemParameterID = otherTaskParameter.m_ProcessingListItemParameterID
        m_ProcessingListItemParameter = otherTaskParameter.m_ProcessingListItemParameter
        m_Value = otherTaskParameter.m_Value

      Catch ex As Exception
        success = False
      Finally
        If Not Copy_EndCopy(otherTaskParameter) Then
          success = False
        End If

      End Try
    Else
      ' A refused start leaves every field untouched.
      success = False
    End If

    ' Runs on both outcomes and receives the success flag.
    GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

    Return success

  End Function

  ''' <summary>
  ''' The base release runs first; a failure there or below only clears success and does not stop
  ''' the rest.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean

    Dim success As Boolean

    success = MyBase.ReleaseResources

    Try
      If m_ProcessingListItemParameter IsNot Nothing Then
        Dim parmToRelease As clsDPProcessingListItemParameter

        ' The field is cleared before the release call, so the object no longer points at the link
        ' even if that release fails.
        parmToRelease = m_ProcessingListItemParameter
        m_ProcessingListItemParameter = Nothing

        ' A link received through Copy is not released here, since this object did not fetch it.
        If m_ProcessingListItemParameterLoadedLocally Then
          If Not parmToRelease.ReleaseResources Then success = False

          m_ProcessingListItemParameterLoadedLocally = False
        End If

      End If

    Catch ex As Exception
      success = False
    End Try

    Return success

  End Function

  '---------------------------------------------------------------------------
  ' Properties: "Object identification"
  '---------------------------------------------------------------------------

#Region "Object - Properties"

  Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
    Get
      Return clsDPObject.ObjectClassIDEnum.TaskParameter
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

      Dim txt As String

      ' Implicit Double-to-String conversion in the current culture, so 2.5 may appear as "2.5" or
      ' "2,5".
      txt = m_Value

      If includeTypeForEmail Then
        txt = "Value: " + txt
      End If

      Return txt
    End Get
  End Property

  Public Overrides ReadOnly Property ReportString() As String
    Get
      Dim txt As String

      ' For example, link ID 17 and value 0.25 give "17=0.25".
      txt = m_ProcessingListItemParameterID & "=" & m_Value

      Return txt
    End Get
  End Property

#End Region


  ''' <summary>
  ''' True only when the link loads, its VaryParameter is neither static kind, and the minimum and
  ''' maximum for numInputs differ; with minimum 1 and maximum 1 it is False unless
  ''' includeEqualMinMax is set.
  ''' </summary>
  Public ReadOnly Property CanBeEvolved(ByVal numInputs As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal includeEqualMinMax As Boolean = False) As Boolean
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        If m_ProcessingListItemParameter.VaryParameter <> clsDPProcessingListItemParameter.VaryParameterPriorityEnum.InternalStaticValue AndAlso
         m_ProcessingListItemParameter.VaryParameter <> clsDPProcessingListItemParameter.VaryParameterPriorityEnum.ModifiableStaticValue Then
          If m_ProcessingListItemParameter.MinimumValue(numInputs, connection) <> m_ProcessingListItemParameter.MaximumValue(numInputs, connection) OrElse includeEqualMinMax Then
            Return True
          End If
        End If
      End If

      Return False

    End Get
  End Property

  Public ReadOnly Property DisplayValue(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get
      Dim txt As String

      ' An unloaded link yields ParameterType Unset, which falls through to "ERR".
      Select Case ParameterType(connection)
        Case clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double
          ' Three decimals, e.g. 1.5 gives "1.500".
          txt = m_Value.ToString("F3")

        Case clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue
          ' The "#" format rounds to a whole number and gives an empty string for 0.
          txt = m_Value.ToString("#")

          If EnumeratorID(connection) > 0 Then
            Dim enm As clsDPProcessingDefinitionParameterEnumValue

            ' Looks up the enum entry whose value matches; its Description replaces the number.
            enm = Database_ProcessingDefinitionParameterEnumValueFromValue(EnumeratorID(connection), m_Value, Nothing)
            If enm IsNot Nothing Then
              txt = enm.Description
            Else
              ' With no matching entry, the enumerator, the rounded value and an asterisk are
              ' joined so that the unmatched value stands out.
              txt = EnumeratorID(connection) & m_Value.ToString("#") & "*"
            End If
          Else
            txt = m_Value.ToString("#")
          End If

        Case clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer
          txt = m_Value.ToString("#")

        Case Else
          txt = "ERR"

      End Select

      Return txt

    End Get
  End Property

  Public ReadOnly Property EnumeratorID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.EnumeratorID(connection)
      Else
        Return clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None
      End If

    End Get
  End Property

  Public ReadOnly Property FullName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.FullName(connection)
      Else
        Return ""
      End If

    End Get
  End Property


  ''' <summary>
  ''' Returns -1 when the link cannot be loaded, which callers cannot tell apart from a real maximum
  ''' of -1.
  ''' </summary>
  Public ReadOnly Property MaximumValue(ByVal numInputs As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.MaximumValue(numInputs, connection)
      Else
        Return -1
      End If

    End Get
  End Property

  ''' <summary>
  ''' Same -1 fallback as MaximumValue.
  ''' </summary>
  Public ReadOnly Property MinimumValue(ByVal numInputs As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.MinimumValue(numInputs, connection)
      Else
        Return -1
      End If

    End Get
  End Property

  Public ReadOnly Property Name(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.Name(connection)
      Else
        Return ""
      End If

    End Get
  End Property


  Public ReadOnly Property ParameterType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ParameterTypeEnum
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.ParameterType(connection)
      Else
        Return clsDPProcessingDefinitionParameter.ParameterTypeEnum.Unset
      End If

    End Get
  End Property

  ''' <summary>
  ''' Nothing converts to 0 for an Integer, so an unloaded link reads as ID 0.
  ''' </summary>
  Public ReadOnly Property ProcessingDefinitionParameterID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.ProcessingDefinitionParameterID
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public ReadOnly Property ProcessingListItemParameterID() As Integer
    Get
      Return m_ProcessingListItemParameterID
    End Get
  End Property


  ''' <summary>
  ''' Exposed as Long but stored in an Integer field, so setting it is a narrowing conversion.
  ''' </summary>
  Public Property TaskID() As Long
    Get
      Return m_TaskID
    End Get
    Set(ByVal value As Long)
      m_TaskID = value
    End Set
  End Property

  Public ReadOnly Property TaskVariationKeySegment() As String
    Get
      ' Invariant culture keeps the segment identical on every locale, e.g. 0.5 always gives
      ' "0.5".
      Return m_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Get
  End Property

  Public ReadOnly Property Value() As Double
    Get
      Return m_Value
    End Get
  End Property

  Public Function SetValue(ByVal newValue As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' The comparison is exact; an equal value returns True without calling HandleChange.
    If newValue <> m_Value Then
      m_Value = newValue

      success = HandleChange(connection)
    End If

    Return success

  End Function


  Public ReadOnly Property ValueStep(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.ValueStep(connection)
      Else
        Return 0
      End If

    End Get
  End Property

  Public ReadOnly Property VaryParameter(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItemParameter.VaryParameterPriorityEnum
    Get

      If Storage_LoadProcessingListItemParameter(connection) Then
        Return m_ProcessingListItemParameter.VaryParameter
      Else
        ' An unloaded link is reported as static, which also makes CanBeEvolved False.
        Return clsDPProcessingListItemParameter.VaryParameterPriorityEnum.InternalStaticValue
      End If

    End Get
  End Property

  Public Function OutputName() As String

    ' Current-culture formatting, unlike TaskVariationKeySegment.
    Return m_Value.ToString

  End Function

  Protected Function Storage_LoadProcessingListItemParameter(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' A link ID of zero or less never triggers a fetch and always reports failure.
    If m_ProcessingListItemParameterID > 0 Then
      If m_ProcessingListItemParameter Is Nothing Then
        m_ProcessingListItemParameter = Database_ProcessingListItemParameterForID(m_ProcessingListItemParameterID, connection)
        ' The flag is set even when the fetch returns Nothing; because the cache stays Nothing,
        ' the next call tries the fetch again.
        m_ProcessingListItemParameterLoadedLocally = True
      End If

      If m_ProcessingListItemParameter Is Nothing Then success = False
    Else
      success = False
    End If

    Return success

  End Function


  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

    Dim success As Boolean = True

    m_TaskID = CInt(dataWrapper(s_TaskID, False))
    m_ProcessingListItemParameterID = CInt(dataWrapper(s_ProcessingListItemParameterID, False))
    m_Value = CDbl(dataWrapper(s_Value, False))

    Return success

  End Function

  Public Overrides ReadOnly Property Storage_TableName() As String
    Get
      Return Storage_TableNameConst
    End Get
  End Property

  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' Index 1 covers TaskID with ID, matching the ordering in QueryStringForTaskID; index 2 serves
    ' QueryStringForProcessingListItemParameterID. Empty strings fill the unused column slots.
    Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_TaskID, s_ID, "", "", "", "", "", "", "", "")
    Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ProcessingListItemParameterID, "", "", "", "", "", "", "", "", "")

    Return success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

    Dim success As Boolean = True

    ' The link to Tasks uses Cascade in the first action slot, while the link to
    ' ProcessingListItemParameter uses NoAction in both slots.
    Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_TaskID, "Tasks", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
    Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProcessingListItemParameterID, "ProcessingListItemParameter", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Return success

  End Function

  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    Storage_VerifyColumn_Integer(success, connection, s_TaskID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Integer(success, connection, s_ProcessingListItemParameterID, errorMessage, tableChanged, 0, False)
    Storage_VerifyColumn_Double(success, connection, s_Value, errorMessage, tableChanged, 0)

  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    Dim success As Boolean = True

    ' A row without both a positive task ID and a positive link ID is not written, and the wrapper
    ' is left unchanged.
    If m_TaskID <= 0 OrElse
     m_ProcessingListItemParameterID <= 0 Then
      success = False
    Else
      dataWrapper(s_TaskID, False) = m_TaskID
      dataWrapper(s_ProcessingListItemParameterID, False) = m_ProcessingListItemParameterID
      dataWrapper(s_Value, False) = m_Value
    End If

    Return success

  End Function
  ''' <summary>
  ''' The integer ID is appended directly into the SQL text; the literal table name matches
  ''' Storage_TableNameConst.
  ''' </summary>
  Public Shared Function QueryStringForProcessingListItemParameterID(ByVal parameterID As Integer) As String
    Return ("SELECT * FROM TaskParameters WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListItemParameterID, False) & " = " & parameterID)
  End Function


  Public Shared Function QueryStringForTaskID(ByVal taskID As Integer) As String
    ' Ordering by ID gives the same row order on every call for a task.
    Return ("SELECT * FROM TaskParameters WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False))
  End Function
End Class
