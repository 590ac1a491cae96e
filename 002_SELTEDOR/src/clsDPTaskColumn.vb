' Holds one row of the TaskColumns table, which ties a task to an experiment column with a usage
' (input, desired or output), a sequence and a subtask number. The constructors either reload from
' a data-set wrapper, copy another instance or take explicit values; the last two also add the row
' to the database unless told to defer. Most accessors first call Storage_LoadExperimentColumn,
' which fetches the experiment column by ID on first use and flags it as loaded locally, so that
' ReleaseResources and SetExperimentColumnID release only columns this object fetched itself. The
' Storage_ overrides describe the table's columns, indices and relationships to the base class.
' The shared QueryStringFor functions build SQL that selects rows by task, experiment column,
' usage and task state.
Option Strict On
Option Explicit On

Friend Class clsDPTaskColumn
    Inherits clsDPObject

    Public Const Object_ClassNameConst As String = "clsDPTaskColumn"
    Public Const Object_ClassFriendlyNameConst As String = "TaskColumn"

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Members
    '-----------------------------------------------------------------------------------------------------------------------------
    Protected m_TaskID As Integer
    ''' <summary>
    ''' Foreign key into ExperimentColumns. A value of 0 or less means no column, and every accessor
    ''' that needs the column then returns its fallback.
    ''' </summary>
    Protected m_ExperimentColumnID As Integer
    ''' <summary>
    ''' Stored and queried as its integer value, so 1 is Input, 2 is Desired and 3 is Output.
    ''' </summary>
    Protected m_Usage As UsageTypeEnum
    ''' <summary>
    ''' Held as Long but exposed through Sequence as Integer, where CInt throws OverflowException
    ''' for values outside the Integer range.
    ''' </summary>
    Protected m_Sequence As Long
    Protected m_SubtaskNumber As Integer

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Functions
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Sub New()
        ' Leaves every field at its default, so the ID is 0 and Usage is Unset until a reload or
        ' Copy fills them.
        MyBase.New(False)
    End Sub

    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        ' Storage_Reload is inherited and fills the fields through Storage_Reload_ClassSpecific
        ' below; any error text it produces is discarded.
        Call Storage_Reload(dataWrapper, "")
    End Sub

    Public Sub New(ByVal taskColumn As clsDPTaskColumn, ByVal copyReason As CopyReasonEnum, _
                   Optional ByVal deferAddToDatabase As Boolean = False, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        ' The base class is told up front whether the add is deferred. Copy must run before
        ' Storage_Add so that the row is written with the copied values.
        MyBase.New(deferAddToDatabase)
        Call Copy(taskColumn, copyReason)
        If Not deferAddToDatabase Then Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' When experimentColumn is supplied it is cached without being flagged as loaded locally, so
    ''' this object never releases it; the caller keeps ownership.
    ''' </summary>
    Public Sub New(ByVal taskID As Integer, ByVal experimentColumn As clsDPExperimentColumn, ByVal usage As UsageTypeEnum, ByVal sequence As Long, _
                   Optional ByVal subtaskNumber As Integer = 0, _
                   Optional ByVal deferAddToDatabase As Boolean = False, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(deferAddToDatabase)

        m_TaskID = taskID
        m_ExperimentColumn = experimentColumn
        ' A Nothing column gives ID 0. Because Storage_LoadExperimentColumn checks the ID before
        ' the cache, a supplied column whose own ID is 0 or less is likewise unreachable through
        ' the accessors.
        If experimentColumn IsNot Nothing Then
            m_ExperimentColumnID = CInt(experimentColumn.ID)
        Else
            m_ExperimentColumnID = 0
        End If
        m_Usage = usage
        m_Sequence = sequence
        m_SubtaskNumber = subtaskNumber

        ' Skipped when deferred; the caller must then add the row later or it exists only in
        ' memory.
        If Not deferAddToDatabase Then Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' Returns the result of the base Clear_Object. The field resets that follow cannot fail, and
    ''' the cached column reference is dropped and its local flag reset.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim result As Boolean

        result = Clear_Object()

        m_TaskID = 0
        m_ExperimentColumnID = 0
        m_Sequence = 0
        m_SubtaskNumber = 0
        m_Usage = UsageTypeEnum.Unset

        m_ExperimentColumn = Nothing
        m_ExperimentColumnLoadedLocally = False

        Return result
    End Function

    ''' <summary>
    ''' Field copy bracketed by Copy_StartCopy and Copy_EndCopy. A failed start, an exception during
    ''' the copy or a failed end each make the result False.
    ''' </summary>
    Public Function Copy(ByVal otherTaskColumn As clsDPTaskColumn, ByVal copyReason As CopyReasonEnum) As Boolean
        Dim result As Boolean = True

        Try
            If Copy_StartCopy(otherTaskColumn, copyReason) Then
                Try
                    m_TaskID = otherTaskColumn.m_TaskID
                    m_ExperimentColumnID = otherTaskColumn.m_ExperimentColumnID
                    ' The experiment column reference is shared with the source, but
                    ' m_ExperimentColumnLoadedLocally is not copied, so this copy treats the
                    ' column as borrowed and will not release it.
                    m_ExperimentColumn = otherTaskColumn.m_ExperimentColumn
                    m_Sequence = otherTaskColumn.m_Sequence
                    m_Usage = otherTaskColumn.m_Usage
                    m_SubtaskNumber = otherTaskColumn.m_SubtaskNumber

                Catch ex As Exception
                    result = False
                Finally
                    ' Runs in Finally so that the end-of-copy step happens even if assigning a
                    ' field throws.
                    If Not Copy_EndCopy(otherTaskColumn) Then result = False
                End Try
            Else
                result = False
            End If

        Catch ex As Exception
            result = False
        End Try

        ' Called on every path with the final result, so success and failure are both reported
        ' through the same helper.
        GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        Return result
    End Function

    ''' <summary>
    ''' Base resources are released first. A base failure is kept in the result while this class's
    ''' own cleanup still runs.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim result As Boolean = MyBase.ReleaseResources()

        Try
            If m_ExperimentColumn IsNot Nothing Then
                Dim experimentColumn As clsDPExperimentColumn
                experimentColumn = m_ExperimentColumn
                ' The field is cleared before the release call, so the reference is gone even if
                ' ReleaseResources throws.
                m_ExperimentColumn = Nothing
                ' Only a column that Storage_LoadExperimentColumn fetched is released; one handed
                ' in by a constructor or Copy is left to its owner.
                If m_ExperimentColumnLoadedLocally Then
                    If Not experimentColumn.ReleaseResources() Then result = False

                    m_ExperimentColumnLoadedLocally = False
                End If
            End If
        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Accessor Methods
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.TaskColumn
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
    ''' Only includeTypeForEmail affects the text. For m_ID 15 the result is "Task Column ID#15", or
    ''' "Task Column: Task Column ID#15" when that flag is set.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                                        Optional ByVal includeTypeForEmail As Boolean = False, _
                                                                        Optional ByVal includeParents As Boolean = False) As String
        Get
            Dim sourceText As String

            sourceText = "Task Column ID#" & m_ID
            If includeTypeForEmail Then sourceText = "Task Column: " & sourceText

            Return sourceText
        End Get
    End Property

    ' This is a long text description of the object suitable for display in a report
    Public Overrides ReadOnly Property ReportString() As String
        Get
            Dim str As String

            str = "Task Column ID#" & m_ID
            Return str
        End Get
    End Property

    ''' <summary>
    ''' This and the pass-through members below follow one pattern: load the experiment column on
    ''' demand and forward the call, or return a fixed fallback ("", 0, Nothing or an enum default)
    ''' when no column ID is set.
    ''' </summary>
    Public ReadOnly Property ColumnName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.ColumnName
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property DisplayName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.DisplayName
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property ExperimentColumn(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperimentColumn
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Widens the stored Integer to Long for callers; SetExperimentColumnID takes an Integer to
    ''' change it.
    ''' </summary>
    Public ReadOnly Property ExperimentColumnID() As Long
        Get
            Return CLng(m_ExperimentColumnID)
        End Get
    End Property

    Public Function SetExperimentColumnID(ByVal expColumnID As Integer, _
                                          Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True

        ' Setting the same ID again is a no-op that returns True without calling HandleChange.
        If m_ExperimentColumnID <> expColumnID Then
            m_ExperimentColumnID = expColumnID
            ' The old column is released only if this object loaded it, and the cache is then
            ' emptied so the next accessor call fetches the column for the new ID.
            If m_ExperimentColumnLoadedLocally AndAlso m_ExperimentColumn IsNot Nothing Then
                Call m_ExperimentColumn.ReleaseResources()
            End If
            m_ExperimentColumn = Nothing
            m_ExperimentColumnLoadedLocally = False

            ' The result of the whole call is whatever HandleChange reports for the changed
            ' object.
            result = HandleChange(connection)
        End If

        Return result
    End Function

    Public ReadOnly Property ImprovementChainColumnID(Optional ByVal setToSelfIfUnset As Boolean = False, _
                                                      Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.ImprovementChainColumnID(setToSelfIfUnset)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ImprovementChainScore(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.ImprovementChainScore
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ImprovementChainState(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperimentColumn.ImprovementChainStateEnum
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.ImprovementChainState
            Else
                Return clsDPExperimentColumn.ImprovementChainStateEnum.Unscored
            End If
        End Get
    End Property
    ''' <summary>
    ''' Forwards to the experiment column and treats any non-zero return as success. In VB,
    ''' CInt(True) is -1, so the Double returned is -1 on success and 0 on failure or when no column
    ''' ID is set.
    ''' </summary>
    Public Function SetImprovementChainState(ByVal improvementState As clsDPExperimentColumn.ImprovementChainStateEnum, _
                                             Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Dim result As Boolean = True

        If Storage_LoadExperimentColumn(connection) Then
            result = (m_ExperimentColumn.SetImprovementChainState(improvementState, connection) <> 0)
        Else
            result = False
        End If

        Return CDbl(CInt(result))
    End Function

    Public ReadOnly Property ImprovementDeclineCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.ImprovementDeclineCount(connection)
            Else
                Return 0
            End If
        End Get
    End Property

    ' Model number in the context of this "local" tree
    ' Returns 0 if we can't know
    Public ReadOnly Property LocalModelNumber(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim modelNumber As Integer = 0
            Dim taskIDForModel As Integer

            ' The model number is derived from the source task of the experiment column, so with
            ' no column ID, or a source task ID of 0 or less, the lookup is skipped and 0 is
            ' returned.
            taskIDForModel = SourceTaskID(connection)
            If taskIDForModel > 0 Then modelNumber = Database_LocalModelNumberForTaskID(taskIDForModel, connection)

            Return modelNumber
        End Get
    End Property

    ''' <summary>
    ''' Changes the usage in memory only. Unlike SetExperimentColumnID it calls no HandleChange, so
    ''' the new value reaches the database only when the row is written by some other path.
    ''' </summary>
    Public Function OverrideUsage(ByVal usage As UsageTypeEnum) As Boolean
        m_Usage = usage
        Return True
    End Function

    ''' <summary>
    ''' Returns -1 rather than 0 when no column ID is set, so callers can tell a missing column from
    ''' a depth of 0.
    ''' </summary>
    Public Function ProcessingDepth(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        If Storage_LoadExperimentColumn(connection) Then
            Return m_ExperimentColumn.ProcessingDepth
        Else
            Return -1
        End If
    End Function

    Public ReadOnly Property ProjectDataTableID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return CInt(m_ExperimentColumn.ProjectDataTableID)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property RawInputPriority(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.RawInputPriority
            Else
                Return clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular
            End If
        End Get
    End Property

    Public ReadOnly Property Score(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadExperimentColumn(connection) Then
                ' The empty string, zeros and Nothing are passed as fixed arguments; this wrapper
                ' offers no way to vary them.
                Return m_ExperimentColumn.Score("", 0, 0, Nothing)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property Sequence() As Integer
        Get
            Return CInt(m_Sequence)
        End Get
    End Property

    Public ReadOnly Property SourceTaskID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return CInt(m_ExperimentColumn.SourceTaskID)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property Statistics_Mean(Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training, _
                                             Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.Statistics_Mean(dataAllocationSet, connection)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' maxScore is ByRef and is handed straight to the experiment column, so any value it writes
    ''' comes back to the caller. With no column ID it is left unchanged and "" is returned. The
    ''' default set here is Testing, while Statistics_Mean and Statistics_StandardDeviation default
    ''' to Training.
    ''' </summary>
    Public Function Statistics_SamplesQuery(Optional ByRef maxScore As Double = 0, _
                                            Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing, _
                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        If Storage_LoadExperimentColumn(connection) Then
            Return m_ExperimentColumn.Statistics_SamplesQuery(maxScore, dataAllocationSet, connection)
        Else
            Return ""
        End If
    End Function

    Public ReadOnly Property Statistics_StandardDeviation(Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training, _
                                                          Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.Statistics_StandardDeviation(dataAllocationSet, connection)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the subtask number as text, for example "0" for a row that has no subtask.
    ''' </summary>
    Public ReadOnly Property SubtaskNumber() As String
        Get
            Return CStr(m_SubtaskNumber)
        End Get
    End Property

    Public ReadOnly Property TableName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.TableName(connection)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property TaskID() As Long
        Get
            Return CLng(m_TaskID)
        End Get
        Set(ByVal Value As Long)
            ' CInt throws OverflowException for Long values outside the Integer range; in-range
            ' values are stored unchanged.
            m_TaskID = CInt(Value)
        End Set
    End Property

    Public ReadOnly Property UnaryEncodingSourceValue(Optional ByVal returnTrueOnly As Boolean = False, _
                                                      Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadExperimentColumn(connection) Then
                Return m_ExperimentColumn.UnaryEncodingSourceValue(returnTrueOnly, connection)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Usage() As UsageTypeEnum
        Get
            Return m_Usage
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no column ID is set; otherwise it forwards with the second argument fixed
    ''' to True.
    ''' </summary>
    Public Function CanPerformGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean

        If Storage_LoadExperimentColumn(connection) Then
            result = m_ExperimentColumn.CanPerformGarbageCollection(connection, True)
        Else
            result = False
        End If

        Return result
    End Function
    ''' <summary>
    ''' Any exception from loading or forwarding is caught and turned into False, so callers only
    ''' ever see the Boolean.
    ''' </summary>
    Public Function RequestGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean

        result = True
        Try
            If Storage_LoadExperimentColumn(connection) Then
                result = m_ExperimentColumn.RequestGarbageCollection(connection, True, False)
            Else
                result = False
            End If
        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Storage
    '-----------------------------------------------------------------------------------------------------------------------------
    Protected m_ExperimentColumn As clsDPExperimentColumn
    ''' <summary>
    ''' True only while the cached column was fetched by Storage_LoadExperimentColumn.
    ''' ReleaseResources and SetExperimentColumnID use it to decide whether to release the cached
    ''' column.
    ''' </summary>
    Protected m_ExperimentColumnLoadedLocally As Boolean

    ''' <summary>
    ''' Returns False only when the ID is 0 or less. An already cached column is reused without
    ''' another database call, and on a cache miss it returns True after the lookup.
    ''' </summary>
    Public Function Storage_LoadExperimentColumn(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True

        ' If we have an ID but the actual column isn't loaded, then go ahead and load it
        If m_ExperimentColumnID <= 0 Then
            result = False
        ElseIf m_ExperimentColumn Is Nothing Then
            ' The optional connection is passed by reference to the lookup, so the caller's
            ' connection wrapper is used when one is supplied.
            m_ExperimentColumn = Database_ExperimentColumnForID(m_ExperimentColumnID, connection)
            m_ExperimentColumnLoadedLocally = True
        End If

        Return result
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Storage - Data
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Const Storage_TableNameConst As String = "TaskColumns"

    ''' <summary>
    ''' Unset doubles as "no filter" in the query builders below, which add a usage condition only
    ''' for the other values.
    ''' </summary>
    Public Enum UsageTypeEnum As Integer
        Unset = 0
        Input = 1
        Desired = 2
        Output = 3
    End Enum

    Public Const s_TaskID As String = "TaskID"
    Public Const s_ExperimentColumnID As String = "ExperimentColumnID"
    Public Const s_Sequence As String = "Sequence"
    Public Const s_Usage As String = "Usage"
    Public Const s_SubtaskNumber As String = "SubtaskNumber"

    ''' <summary>
    ''' Reads the five class columns by their s_ names. CType accepts any integer for Usage, so a
    ''' stored value outside 0 to 3 is kept as an unnamed enum value.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim result As Boolean = True

        m_TaskID = CInt(dataWrapper(s_TaskID))
        ' Only the ID is read here; the experiment column itself stays unloaded until an accessor
        ' needs it.
        m_ExperimentColumnID = CInt(dataWrapper(s_ExperimentColumnID))
        m_Sequence = CLng(dataWrapper(s_Sequence))
        m_Usage = CType(CInt(dataWrapper(s_Usage)), UsageTypeEnum)
        m_SubtaskNumber = CInt(dataWrapper(s_SubtaskNumber))

        Return result
    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Index 1 covers (ExperimentColumnID, Usage), the filter used by the experiment-column
    ''' queries. Index 2 covers (TaskID, Usage, SubtaskNumber, Sequence), which matches the filter
    ''' and ordering in QueryStringForSubtaskOutput and QueryStringForTaskID.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim result As Boolean = True

        Call Database_VerifyIndexWithCheck(result, 1, Storage_TableName, connection, errorMessage, s_ExperimentColumnID, s_Usage, "", "", "", "", "", "", "", "")
        Call Database_VerifyIndexWithCheck(result, 2, Storage_TableName, connection, errorMessage, s_TaskID, s_Usage, s_SubtaskNumber, s_Sequence, "", "", "", "", "", "")

        Return result
    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim result As Boolean = True

        ' We don't store the pointer to the source task, but the clsDPTask object does, so we want to cascade delete
        Call Database_VerifyRelationshipWithCheck(result, Storage_TableName, s_TaskID, "Tasks", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        ' We don't maintain a pointer to the Experiment Columns object, but it maintains one to the Task
        Call Database_VerifyRelationshipWithCheck(result, Storage_TableName, s_ExperimentColumnID, "ExperimentColumns", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        ' Each helper call updates result by reference, so one failed check turns the whole result
        ' False while the remaining checks still run.
        Return result
    End Function

    ''' <summary>
    ''' All five columns are verified as integer columns with default 0; the same success and
    ''' tableChanged flags are threaded through every call.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        Call Storage_VerifyColumn_Integer(success, connection, s_TaskID, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, s_ExperimentColumnID, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, s_Sequence, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, s_Usage, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, s_SubtaskNumber, errorMessage, tableChanged, 0, False)
    End Sub

    ''' <summary>
    ''' Refuses to write a row without a task (TaskID 0 or less): it returns False and leaves the
    ''' wrapper untouched, which keeps each stored row tied to a Tasks row.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim result As Boolean = True

        If m_TaskID <= 0 Then
            result = False
        Else
            dataWrapper(s_TaskID) = m_TaskID
            ' Unlike the other fields, ExperimentColumnID is written through the indexer with its
            ' second argument set to True.
            dataWrapper(s_ExperimentColumnID, True) = m_ExperimentColumnID
            dataWrapper(s_Sequence) = m_Sequence
            dataWrapper(s_Usage) = m_Usage
            dataWrapper(s_SubtaskNumber) = m_SubtaskNumber
        End If

        Return result
    End Function

    '-----------------------------------------------------------------------------------------------------------------------------
    ' Storage - Queries
    ' ID Query exists by default
    '-----------------------------------------------------------------------------------------------------------------------------

    Public Shared Function QueryStringForExperimentColumnID(ByVal expColID As Integer, Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String
        Dim querystring As String

        ' VB concatenation turns the integer and enum values into their numbers. For example,
        ' expColID 42 with usage Input yields "SELECT * FROM TaskColumns WHERE <column> = 42 AND
        ' (<usage column> = 1)".
        querystring = "SELECT * FROM TaskColumns WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & expColID
        If usage <> UsageTypeEnum.Unset Then
            querystring &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & usage & ")"
        End If

        Return querystring
    End Function

    Public Shared Function QueryStringForExperimentColumnIDForScorePropagation(ByVal expColID As Integer, ByVal lastScoreUpdateTime As Date, _
                                        Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String
        Dim querystring As String

        ' Joins TaskColumns to Tasks on TaskID so that filters can test the owning task's fields.
        querystring = "SELECT * FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & expColID & ")"
        If usage <> UsageTypeEnum.Unset Then
            querystring &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & usage & ")"
        End If
        ' The text from DatabaseValue_IsFalse follows the column name directly, so it supplies
        ' both the comparison and the value for this database.
        querystring &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "ImportanceUpdatePending", False) & g_DBAccess.DatabaseValue_IsFalse & ")"
        ' Keeps only tasks whose last importance update is strictly earlier than
        ' lastScoreUpdateTime, so tasks updated at or after that time are skipped.
        querystring &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "LastImportanceUpdateTime", False) & " < " & g_DBAccess.DatabaseValue_Date(lastScoreUpdateTime, True) & ")"

        Return querystring
    End Function

    ' Get the task columns representing inputs for an active task
    Public Shared Function QueryStringForExperimentColumnIDUsedInActiveTask(ByVal experimentColumnID As Integer) As String
        Dim querystring As String

        ' Usage <> Output keeps Unset, Input and Desired rows, and TaskState <> Completed keeps
        ' every task state except Completed.
        querystring = "SELECT * FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " <> " & UsageTypeEnum.Output & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & " <> " & clsDPTask.TaskStateEnum.Completed & ")"

        Return querystring
    End Function

    ' Get the pending task with the highest importance that takes the column specified by the experiment column ID as an input
    Public Shared Function QueryStringForExperimentColumnIDHighestPendingNeuralTaskID(ByVal experimentColumnID As Integer) As String
        Dim querystring As String

        ' TaskState < Processing_Feedforward relies on the numeric order of TaskStateEnum, so
        ' states placed before it count as pending. TOP 1 combined with ORDER BY Importance DESC
        ' selects the most important such task, limited to the two neural processing classes.
        querystring = "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & UsageTypeEnum.Input & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & " < " & clsDPTask.TaskStateEnum.Processing_Feedforward & ") AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", False) & " = " & clsDPTask.ProcessingClassEnum.Neural_BackElimination & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", False) & " = " & clsDPTask.ProcessingClassEnum.Neural_GreedySearch & ")) ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "Importance", False) & " DESC"

        Return querystring
    End Function

    ' Defines pending tasks with an input = specified experiment column
    Public Shared Function QueryStringForExperimentColumnIDPendingTasks(ByVal experimentColumnID As Integer) As String
        Dim querystring As String

        ' Same pending and input filter as the highest-pending query but without the neural-class
        ' filter, ordering or TOP 1. It selects only TaskID and returns every matching row.
        querystring = "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentColumnID, False) & " = " & experimentColumnID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & UsageTypeEnum.Input & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "TaskState", False) & " < " & clsDPTask.TaskStateEnum.Processing_Feedforward & ")"

        Return querystring
    End Function

    Public Shared Function QueryStringForSubtaskOutput(ByVal taskID As Integer, ByVal subtaskNumber As Integer, _
                                                       Optional ByVal specificIndex As Integer = 0) As String
        Dim queryString As String

        ' Usage is fixed to Output. For example, taskID 7 and subtaskNumber 2 with no
        ' specificIndex give "... TaskID = 7 AND Usage = 3 AND SubtaskNumber = 2 ORDER BY
        ' Sequence".
        queryString = "SELECT * FROM TaskColumns WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID & " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & UsageTypeEnum.Output & " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = " & subtaskNumber
        ' Any specificIndex of 0 or less selects the unfiltered, ordered form.
        If specificIndex > 0 Then
            ' If a specific result is wanted, return it only
            queryString &= " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Sequence, False) & " = " & specificIndex
        Else
            ' Otherwise, return all results in order
            queryString &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Sequence, False)
        End If

        Return queryString
    End Function

    Public Shared Function QueryStringForTaskID(ByVal taskID As Integer, Optional ByVal usage As UsageTypeEnum = UsageTypeEnum.Unset) As String
        Dim querystring As String

        ' Usage Unset returns every row for the task; any other usage adds an equality filter on
        ' its number, for example "= 2" for Desired.
        querystring = "SELECT * FROM TaskColumns WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & taskID
        If usage <> UsageTypeEnum.Unset Then
            querystring &= " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Usage, False) & " = " & usage
        End If

        Return querystring
    End Function

End Class
