' Provides the shared base for database access, with subclasses supplying the engine-specific work
' through MustOverride members. It opens and closes connection wrappers on demand and counts them,
' runs SQL with retries, reads single values and lists through scalar queries and dataset
' wrappers, and stores typed settings as strings in a GlobalState name/value table. Many public
' methods take an optional ByRef connection: when it is Nothing they open one, set a local
' gotConnection flag and close it again before returning, so a connection the caller passes in
' stays open. Failures go through HandleError and HandleException, which record the last error,
' count timeouts and connection failures inside time windows, and report through the registered
' message delegate. Work between computers and threads is coordinated through semaphore rows in
' the database, which are taken with a lease and cleared on release.
Imports System.Globalization

''' <summary>
''' Defines the standard database access methods for SelraDor.
''' </summary>
''' <remarks></remarks>
Friend MustInherit Class clsDPDatabaseAccess
    Public Enum AuthenticationTypeEnum
        WindowsAuthentication = 0
        SQLServerAuthentication = 1
    End Enum

#Region "Enum Definitions"
    ''' <summary>
    ''' Index numbers that Storage_VerifyIndices passes to Database_VerifyIndexWithCheck. The
    ''' number names the index (table_number) and 0 would make the primary key, so the indexes of
    ''' one table take different numbers from 1 on.
    ''' </summary>
    Public Enum IndexEnum
        UniqueIndex = 1
        NonunqueIndex = 2
    End Enum
    ''' <summary>
    ''' The index number of a table's only index, whose verification drops and recreates an index
    ''' of that name on other columns.
    ''' </summary>
    Public Enum DuplicateIndexMode
        IndexDuplicateIndexDropOthers = 1
    End Enum
    Public Enum DatabaseMaintenanceStageEnum
        NotUnderway = 0 'Not currently known to be underway
        RequestedOnTimer = 1 'A maintenance process is requested on the side that has the Database_Maintenance semaphore (typically the server, requested on a timer)
        PreCompact = 2 'Maintenance is underway, but pre-compact procedures have not been completed yet
        DuringCompact = 3 'Maintenance procedures are currently being performed
        PostCompact = 4 'Maintenance procedures have completed
    End Enum
    'NOTE: These constants match up with the SQL Database and their order does not change during a version upgrade.
    'New values can be added before type_TotalNumberOfTypes but not inserted into the list.
    Public Enum ColumnDataTypeEnum
        ''' <summary>
        ''' Each value is also the index into ColumnDataTypeEnumString and
        ''' ColumnDataTypeEnumInternalType. The lookup loop in ColumnsInTable and the name lookup in
        ''' ConvertDataTypeToString both depend on the values staying contiguous from 0.
        ''' </summary>
        type_unknown = 0
        type_bigint = 1
        type_binary = 2
        type_bit = 3
        type_char = 4
        type_cursor = 5
        type_date_2008OrLater = 6
        type_datetime = 7
        type_datetime2_2008OrLater = 8 '(8 bytes fixed, little slower than datetime but much better range and smaller fraction, doesn't store timezone)
        type_datetimeoffset_2008OrLater = 9 '(10 bytes fixed, stores timezone but slower to enter values)
        type_decimal = 10
        type_float = 11
        type_hierarchyid_2008OrLater = 12
        type_image = 13
        type_int = 14
        type_money = 15
        type_nchar = 16
        type_ntext = 17
        type_numeric = 18
        type_nvarchar = 19
        type_real = 20
        type_smalldatetime = 21
        type_smallint = 22
        type_smallmoney = 23
        type_sql_variant = 24
        type_table = 25
        type_text = 26
        type_time_2008OrLater = 27
        type_timestamp = 28
        type_tinyint = 29
        type_uniqueidentifier = 30
        type_varbinary = 31
        type_varchar = 32
        type_xml = 33
        ''' <summary>
        ''' This is a count, not a type. The two lookup arrays have entries for indexes 0 through 33
        ''' only, so this value has no name or internal type of its own.
        ''' </summary>
        type_TotalNumberOfTypes = 34
    End Enum
    ''' <summary>
    ''' One row of the ColumnsInTable result. m_Character_Maximum_Length is 0 when the schema
    ''' reports no length. m_Data_Type stays type_unknown when the schema's DATA_TYPE text matches
    ''' no entry of ColumnDataTypeEnumString.
    ''' </summary>
    Public Structure ColumnInfo
        Dim m_Column_Name As String
        Dim m_Ordinal_Position As Integer
        Dim m_Is_Nullable As Boolean
        Dim m_Data_Type As ColumnDataTypeEnum
        Dim m_Character_Maximum_Length As Integer
    End Structure
    ''' <summary>
    ''' Both arrays are indexed by ColumnDataTypeEnum value, so entry order must follow the enum;
    ''' for example, index 19 is "nvarchar". The first array holds the engine's type names for DDL
    ''' and schema matching. The second folds each engine type into a smaller set: bigint, smallint
    ''' and tinyint give type_int; decimal, money, numeric and real give type_float; nchar and ntext
    ''' give type_nvarchar; char, text and xml give type_varchar; date, datetime2, time and
    ''' timestamp give type_datetime. Types such as cursor, sql_variant or uniqueidentifier give
    ''' type_unknown.
    ''' </summary>
    Public Shared ColumnDataTypeEnumString() As String = _
    New String() {"unknown", _
                "bigint", "binary", "bit", "char", "cursor", _
                "date", "datetime", "datetime2", "datetimeoffset", "decimal", "float", "hierarchyid", "image", _
                "int", "money", "nchar", "ntext", "numeric", "nvarchar", "real", _
                "smalldatetime", "smallint", "smallmoney", "sql_variant", "table", "text", "time", "timestamp", "tinyint", _
                "uniqueidentifier", "varbinary", "varchar", "xml"}
    'NOTE: This list ties to the ColumnDataTypeEnum above, and so the two cannot be independently modified
    Public Shared ColumnDataTypeEnumInternalType() As ColumnDataTypeEnum = _
    New ColumnDataTypeEnum() {ColumnDataTypeEnum.type_unknown, _
                                   ColumnDataTypeEnum.type_int, ColumnDataTypeEnum.type_bit, ColumnDataTypeEnum.type_bit, ColumnDataTypeEnum.type_varchar, ColumnDataTypeEnum.type_unknown, _
                                   ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_unknown, ColumnDataTypeEnum.type_float, ColumnDataTypeEnum.type_float, ColumnDataTypeEnum.type_unknown, ColumnDataTypeEnum.type_unknown, _
                                   ColumnDataTypeEnum.type_int, ColumnDataTypeEnum.type_float, ColumnDataTypeEnum.type_nvarchar, ColumnDataTypeEnum.type_nvarchar, ColumnDataTypeEnum.type_float, ColumnDataTypeEnum.type_nvarchar, ColumnDataTypeEnum.type_float, _
                                   ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_int, ColumnDataTypeEnum.type_float, ColumnDataTypeEnum.type_unknown, ColumnDataTypeEnum.type_unknown, ColumnDataTypeEnum.type_varchar, ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_datetime, ColumnDataTypeEnum.type_int, _
                                   ColumnDataTypeEnum.type_unknown, ColumnDataTypeEnum.type_bit, ColumnDataTypeEnum.type_varchar, ColumnDataTypeEnum.type_varchar}

    ''' <summary>
    ''' Signature of the handlers registered through NotifyOnMessageGenerated. GenerateMessage
    ''' builds a new clsDPMessage for each call and passes it to every registered handler.
    ''' </summary>
    Public Delegate Sub Delegate_MessageGenerated(ByRef message As clsDPMessage)
    ''' <summary>
    ''' Values index RelationshipActionEnumString. CreateRelationship turns SetNull (2) into "SET
    ''' NULL" in an ON DELETE or ON UPDATE clause, and NoAction emits no clause at all.
    ''' </summary>
    Public Enum RelationshipActionEnum
        NoAction = 0
        Cascade = 1
        SetNull = 2
        SetDefault = 3
    End Enum
    Public Shared RelationshipActionEnumString() As String = _
        New String() {"NO ACTION", "CASCADE", "SET NULL", "SET DEFAULT"}
#End Region

    ''' <summary>
    ''' Multicast list of message handlers. It is Nothing when no handler is registered, and
    ''' GenerateMessage then hands the text to HandleEmptyDelegate instead.
    ''' </summary>
    Protected m_Delegate_MessageGenerated As Delegate_MessageGenerated

#Region "Database constant definitions"

    'Database and table name constants:
    Protected Const GLOBALSTATE_INFINITY_DATABASE_VERSION As String = "Database Version"
    ''' <summary>
    ''' These are the keys of rows in the GlobalState table, read and written through
    ''' GlobalStateAsString and its typed wrappers. A key must fit the StateName width,
    ''' GLOBALSTATE_MAXLENGTH_NAME characters, that GlobalState_VerifyTableExists creates.
    ''' </summary>
    Protected Const GLOBALSTATE_IMPORT_SHARED_DIRECTORY As String = "Shared Import"
    Public Const GLOBALSTATE_LAST_MAINTENANCE_REQUIRED_DATE As String = "Last Maintenance Required"
    Public Const GLOBALSTATE_LAST_MAINTENANCE_PERFORMED_DATE As String = "Last Maintenance"
    Public Const GLOBALSTATE_LAST_GARBAGECOLLECTION_REPORT_DATE As String = "Last GC Report"
    Public Const GLOBALSTATE_DEPLOYMENT_COUNT As String = "ED Number"
    Public Const GLOBALSTATE_RELEASE_DATABASE_MEMORY As String = "Release Database Memory"
    Public Const MAXIMUM_MEMORY_LIMIT_IN_GB As Integer = 256
    Public Const DEFAULT_MEMORY_LIMIT_IN_GB As Integer = 4
    Protected Const DATABASE_NAME_NDINFINITY As String = "SelraDor"

    ''' <summary>
    ''' These set the failure windows. A timeout or connection failure more than RESETMINUTES after
    ''' the previous one restarts its count at 1. Reaching FAILIFREACH inside the window escalates
    ''' through Engine_HandleConnectionError and resets the count to 0. For example, ten timeouts
    ''' each within 15 minutes of the one before trigger escalation on the tenth.
    ''' </summary>
    Protected Const TIMEOUTERRORS_RESETMINUTES As Integer = 15
    Protected Const TIMEOUTERRORS_FAILIFREACH As Integer = 10
    Protected Const CONNECTIONERRORS_RESETMINUTES As Integer = 5
    Protected Const CONNECTIONERRORS_FAILIFREACH As Integer = 10

    Protected Const SEMAPHORE_ACCESS_PREFIX As String = "Access for "
    ''' <summary>
    ''' Lease length in minutes that CheckVersion asks for. Once it has passed,
    ''' GetSemaphoreWithCatch lets another client take the version-check semaphore as expired.
    ''' GetSemaphore also uses it as the wait limit.
    ''' </summary>
    Protected Const SEMAPHORE_DATABASE_VERSION_CHECK_MINUTES As Int16 = 5
    Protected Const SEMAPHORE_RELEASE_RETRY_ATTEMPTS As Int16 = 10
    Protected Const SEMAPHORE_RETRY_SECONDS As Int16 = 1
    Protected Const SEMAPHORE_USE_TRANSACTIONS As Boolean = True
    ''' <summary>
    ''' ExecuteSQL makes at most SQLRETRY_ATTEMPTS tries, with a SQLRETRY_SECONDS status sleep
    ''' between them. The AddIdentityRow in-memory semaphore is given the same count.
    ''' </summary>
    Protected Const SQLRETRY_ATTEMPTS As Int16 = 5
    Protected Const SQLRETRY_SECONDS As Int16 = 1
    Protected Const LOG_SEMAPHORE_OPERATIONS As Boolean = False

    Protected Const DISABLE_RETRY_IF_RETRIED_WITHIN_N_SECONDS As Int16 = 60

    ''' <summary>
    ''' These are the widths of the GlobalState StateName and StateValue columns. CleanObjectName
    ''' also reuses 255 as the highest character code it scans.
    ''' </summary>
    Protected Const GLOBALSTATE_MAXLENGTH_NAME As Integer = 50
    Protected Const GLOBALSTATE_MAXLENGTH_VALUE As Integer = 255
    Public Const MAXIMUM_COLUMN_NAME_WIDTH As Int16 = 128

    ''' <summary>
    ''' Timeouts are in seconds and must fit Int16, whose largest value is 32767.
    ''' BACKUP_COMMAND_TIMEOUT at 14400 is the largest here.
    ''' </summary>
    Public Const DEFAULT_CONNECTION_TIMEOUT As Int16 = 15
    Public Const BACKUP_COMMAND_TIMEOUT As Int16 = 14400 '4 hours
    Public Const DEFAULT_COMMAND_TIMEOUT As Int16 = 30
    Public Const SINGLEVALUE_COMMAND_TIMEOUT As Int16 = 60
    Public Const DELETE_COMMAND_TIMEOUT As Int16 = 600
    Public Const DATABASE_CHECKEXISTS_TIMEOUT As Int16 = 60
    Public Const DATABASE_CHECKEXISTS_TIMEOUT_LOCALDB As Int16 = 10
    Public Const EXTENDED_COMMAND_TIMEOUT As Int16 = 300
    Public Const INDEX_COMMAND_TIMEOUT As Int16 = 10 * 60
    Public Const SHRINK_COMMAND_TIMEOUT As Int16 = 3600 '60 minutes

    ''' <summary>
    ''' Base limit for connections opened by OpenConnectionIfNeeded; the effective cap is this plus
    ''' OpenFormCount(). For example, with 2 forms open the cap is 102, so the 103rd concurrent
    ''' connection is refused.
    ''' </summary>
    Protected Const LOCAL_MAX_CONNECTIONS As Int16 = 100

#End Region

#Region "Private attributes"
    ''' <summary>
    ''' Cached difference between the database clock and the local clock. GetDatabaseTime sets it
    ''' after its first successful query, and ResetFailCounts clears the flag so the next call
    ''' queries again.
    ''' </summary>
    Protected m_GotDatabaseTimeOffset As Boolean
    Protected m_DatabaseTimeOffset As TimeSpan

    ''' <summary>
    ''' Number of connection failures in the current window; HandleConnectionError increments and
    ''' resets it.
    ''' </summary>
    Protected m_ConnectionFailureErrors As Long

    'Infinity only allows a single process on a single thread in a given database to attempt to add an identity row at a time
    'This allows us to get the ID without having to allocation too many different ID fields from the different records.
    Private m_Semaphore_AddIdentityRow As New clsDPSemaphore("DBAccess.AddIdentityRow", SQLRETRY_ATTEMPTS)

    'computer info for the client using this DBAccess
    Protected m_ComputerID As Int32 = -1
    ''' <summary>
    ''' Only OpenConnectionIfNeeded increments it, and only for connections it creates.
    ''' CloseConnectionIfNeeded and a failed reopen decrement it, each guarded so it never drops
    ''' below 0.
    ''' </summary>
    Protected m_ConnectionCount As Int32 = 0 'If this somehow exceeds the max pool size, then our connections have leaked

    Protected m_LastReopenMessageTime As Date = Date.FromOADate(0)
    Protected m_CountSinceLastReopenMessage As Int32 = 0
    Protected m_TimeoutErrors As Long
    Protected m_LastTimeoutError As Date
    Protected m_LastConnectionFailure As Date
    ''' <summary>
    ''' These hold the details of the most recent HandleError call, which GetLastError formats for
    ''' callers.
    ''' </summary>
    Protected m_LastErrorMessage As String
    Protected m_LastErrorNumber As Long
    Protected m_LastErrorSQL As String
    ''' <summary>
    ''' HaveSevereError reads this flag, and ResetFailCounts clears it.
    ''' </summary>
    Protected m_HaveSevereError As Boolean
#End Region

#Region "Initialization and cleanup"
    ''' <summary>
    ''' Starts with the failure counters, the last-error text and the time-offset cache all cleared.
    ''' </summary>
    Public Sub New()
        ResetFailCounts()
    End Sub
    ''' <summary>
    ''' Adds or removes one message handler. Each call with removeNotification False adds one more
    ''' entry, so a handler registered twice is invoked twice per message. Delegate.Remove takes out
    ''' the last matching entry and yields Nothing once the list is empty, which returns
    ''' GenerateMessage to its no-handler path.
    ''' </summary>
    Public Sub NotifyOnMessageGenerated(ByVal value As Delegate_MessageGenerated, Optional ByVal removeNotification As Boolean = False)
        If removeNotification Then
            'remove the delegate for the event
            m_Delegate_MessageGenerated = CType([Delegate].Remove(m_Delegate_MessageGenerated, value), Delegate_MessageGenerated)
        Else
            'only add the delegate once
            If m_Delegate_MessageGenerated Is Nothing Then
                m_Delegate_MessageGenerated = value
            Else
                m_Delegate_MessageGenerated = CType([Delegate].Combine(m_Delegate_MessageGenerated, value), Delegate_MessageGenerated)
            End If
        End If
    End Sub
#End Region

#Region "Connection handling"
    ''' <summary>
    ''' Closes only a connection that the caller opened itself, as signalled by the gotConnection
    ''' flag from OpenConnectionIfNeeded; a connection passed in from further up stays open. On the
    ''' finalize path the wrapper reference is dropped without calling Close. gotConnection is
    ''' cleared on both paths, so a repeated call with the same flag does nothing.
    ''' </summary>
    Public Function CloseConnectionIfNeeded(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef gotConnection As Boolean, Optional ByVal allowErrorMessages As Boolean = True, Optional ByVal onFinalize As Boolean = False) As Boolean
        Dim success As Boolean = True
        If Not connection Is Nothing And gotConnection Then
            If Not onFinalize Then
                success = CloseConnection(connection, allowErrorMessages)
            Else
                If allowErrorMessages Then GenerateMessage("CloseConnectionIfNeeded called for open connection from Finalize.", clsDPMessage.MessageSeverity.Severity_Error)
                connection = Nothing
            End If
            gotConnection = False
            If success Then
                ' The connection count drops only when closing succeeded and never below 0. If
                ' closing fails, the count keeps the connection.
                If m_ConnectionCount > 0 Then m_ConnectionCount -= 1
            End If
        End If
        Return success
    End Function
    ''' <summary>
    ''' Chainable form of ColumnExists. Once success is False the check is skipped, so several calls
    ''' can share one flag. Work stops at the first failure and the flag stays False, which is how
    ''' GlobalState_VerifyTableExists checks four columns in a row.
    ''' </summary>
    Public Sub ColumnExistsWithCheck(ByRef success As Boolean, ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal createIfNotFound As Boolean = False, Optional ByVal colType As ColumnDataTypeEnum = ColumnDataTypeEnum.type_nvarchar, Optional ByVal charWidth As Integer = 0, Optional ByVal initialValueString As String = "", Optional ByRef errorMessage As String = "", Optional ByRef tableChanged As Boolean = False, Optional ByVal primaryKey As Boolean = False, Optional ByVal autoNumber As Boolean = False)
        'Verifies whether the column exists in the table
        If success = True Then
            success = ColumnExists(tableName, columnName, connection, createIfNotFound, colType, charWidth, initialValueString, errorMessage, tableChanged, primaryKey, autoNumber)
        End If
    End Sub
    ''' <summary>
    ''' Reads the ADO.NET "Columns" schema collection for the table and returns one ColumnInfo per
    ''' column in ordinal order. An exception returns False and leaves listOfColumns with the rows
    ''' added before it. A table with no columns, or one that does not exist, gives an empty list
    ''' and True.
    ''' </summary>
    Public Function ColumnsInTable(ByVal tableName As String, ByRef listOfColumns As List(Of ColumnInfo), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        listOfColumns = New List(Of ColumnInfo)
        Dim gotConnection As Boolean = False
        success = OpenConnectionIfNeeded(connection, gotConnection, True, False, "ColumnsInTable:" & tableName)
        If success Then
            Try
                ' The four slots are catalog, schema, table and column. Only the table slot is
                ' filled, so tables of that name in any schema of the database are all included.
                Dim restrictions(3) As String
                restrictions(2) = tableName
                Dim schemaTable As DataTable = connection.GetSchema("Columns", restrictions)
                If schemaTable IsNot Nothing Then
                    ' Sorting the view and copying it with distinct set to True puts the rows in
                    ' ORDINAL_POSITION order and drops any exactly duplicated rows.
                    schemaTable.DefaultView.Sort = "ORDINAL_POSITION"
                    schemaTable = schemaTable.DefaultView.ToTable(True)
                    For Each row As DataRow In schemaTable.Rows
                        Dim info As New ColumnInfo
                        ' CHARACTER_MAXIMUM_LENGTH is DBNull for types without a length; SQL
                        ' Server reports -1 for the max types such as nvarchar(max).
                        If IsDBNull(row("CHARACTER_MAXIMUM_LENGTH")) Then
                            info.m_Character_Maximum_Length = 0
                        Else
                            info.m_Character_Maximum_Length = CInt(row("CHARACTER_MAXIMUM_LENGTH"))
                        End If
                        info.m_Column_Name = CStr(row("COLUMN_NAME"))
                        info.m_Data_Type = ColumnDataTypeEnum.type_unknown
                        Dim dataTypeName As String = CStr(row("DATA_TYPE"))
                        ' Linear search over the 34 names at indexes 0 to 33. A name that is not
                        ' in the array, or that differs from it in case, keeps type_unknown.
                        For typeIndex As Integer = 0 To 33
                            If dataTypeName = ColumnDataTypeEnumString(typeIndex) Then
                                info.m_Data_Type = CType(typeIndex, ColumnDataTypeEnum)
                                Exit For
                            End If
                        Next typeIndex
                        Dim nullableText As String = CStr(row("IS_NULLABLE"))
                        ' The schema reports "YES" or "NO", and any text other than exactly "YES"
                        ' counts as not nullable.
                        info.m_Is_Nullable = (nullableText = "YES")
                        info.m_Ordinal_Position = CInt(row("ORDINAL_POSITION"))
                        listOfColumns.Add(info)
                    Next row
                End If
            Catch ex As Exception
                success = False
            End Try
            ' A failure to close turns an otherwise successful read into False.
            If Not CloseConnectionIfNeeded(connection, gotConnection) Then success = False
        End If
        Return success
    End Function
    Public MustOverride Function TableExists(ByVal tableName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal createIfNotFound As Boolean = False) As Boolean
    Protected MustOverride Function TableExists_CheckOnly(ByVal tableName As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    ''' <summary>
    ''' Waits on the in-memory clsDPSemaphore field, not a database row, so it serialises only
    ''' identity inserts made through this object. ExecuteSQLWithErrorCatch takes it before the
    ''' insert and releases it through ReleaseAddIdentityRowSemaphore in a Finally block.
    ''' </summary>
    Public Function GetAddIdentityRowSemaphore() As Boolean
        Return m_Semaphore_AddIdentityRow.WaitOne(System.Reflection.MethodBase.GetCurrentMethod, "", False)
    End Function

    ''' <summary>
    ''' Handles two cases. With no connection it creates and opens a new wrapper, sets gotConnection
    ''' and counts it, so the caller must later pass the same flag to CloseConnectionIfNeeded. With
    ''' an existing connection it reopens it only if it is Closed or Broken, and it leaves
    ''' gotConnection False so the caller does not close a connection it did not open.
    ''' </summary>
    Public Function OpenConnectionIfNeeded(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef gotConnection As Boolean, Optional ByVal allowErrorMessages As Boolean = True, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal errorLabel As String = "", Optional ByVal connectionTimeoutSeconds As Integer = 0) As Boolean

        Dim success As Boolean = True
        ' Clearing the flag first means a False return never leaves the caller believing it owns a
        ' connection.
        gotConnection = False

        If success And connection Is Nothing Then
            ' Refuses a new connection once the count reaches the limit plus the open-form count.
            If m_ConnectionCount >= LOCAL_MAX_CONNECTIONS + OpenFormCount() Then success = False 'failsafe, but allow the number of open forms to rise above the number of connections

            If success Then
                Try
                    connection = New clsDPDatabaseConnectionWrapper(Me, False)
                    If connection.IsValid Then
                        success = connection.Open("", connectionTimeoutSeconds)
                    Else
                        success = False
                    End If
                Catch ex As Exception
                    success = False
                End Try

                If success Then
                    gotConnection = True
                    ' The count rises only here, for a connection this call created; the matching
                    ' decrement happens when the caller closes with gotConnection.
                    m_ConnectionCount += 1
                Else
                    ' A half-built wrapper is discarded, so callers see Nothing whenever the open
                    ' failed.
                    connection = Nothing
                End If
            End If
        ElseIf Not connection Is Nothing Then
            ' An open connection passes through untouched; only a closed or broken one is reopened
            ' with the requested timeout.
            If connection.State = ConnectionState.Closed OrElse connection.State = ConnectionState.Broken Then
                Dim closedState As String = "closed"
                If connection.State = ConnectionState.Broken Then closedState = "broken"
                Dim errorMessage As String = "OpenConnectionIfNeeded called with " & closedState & " connection object"
                If errorLabel <> "" Then errorMessage &= " for '" & errorLabel & "'"
                errorMessage &= ", "
                'Try to reopen the connection
                Try
                    connection.Open("", connectionTimeoutSeconds)
                    If connection.State <> ConnectionState.Open Then
                        ' Open can report failure through State and the wrapper's last-error
                        ' fields instead of throwing. Both paths go to the shared error handling,
                        ' so timeouts and connection failures are counted.
                        HandleError(connection.LastErrorNumber, connection.LastErrorMessage, "", "", allowErrorMessages)
                        success = False
                    End If
                Catch ex As Exception
                    HandleException(ex, "", "Reopening Connection", allowErrorMessages)
                    success = False
                End Try
                ' The single-line If puts both statements under the condition. On failure the
                ' caller's reference is cleared and the connection count is decremented if it is
                ' above 0.
                If Not success Then connection = Nothing : If m_ConnectionCount > 0 Then m_ConnectionCount -= 1
            End If
        End If
        ' Final guard that ties a True result to a non-Nothing connection.
        If success = True AndAlso (connection Is Nothing) Then success = False
        Return success
    End Function
    Public Sub ReleaseAddIdentityRowSemaphore()
        m_Semaphore_AddIdentityRow.Release()
    End Sub

    ''' <summary>
    ''' Closes the wrapper unless it is already closed, then reopens it with the default timeout.
    ''' True means only that neither Close nor Open threw; the wrapper's State is not examined
    ''' afterwards. With Nothing it returns False.
    ''' </summary>
    Public Function RefreshConnection(ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean = True
        If connection IsNot Nothing Then
            Try
                If connection.State <> ConnectionState.Closed Then connection.Close()
                connection.Open("", 0)
            Catch ex As Exception
                success = False
            End Try
        Else
            success = False
        End If
        Return success
    End Function

    Public Function VerifyOpenConnection(ByRef connection As clsDPDatabaseConnectionWrapper, Optional ByVal location As String = "") As Boolean
        'Verifies that the given connection was open, and reopens it if needed
        'If it cannot open an existing connection successfully, then return FALSE.
        Dim success As Boolean = True
        If connection IsNot Nothing Then
            ' Open states are left alone; only Closed or Broken trigger a reopen. Unlike
            ' OpenConnectionIfNeeded, a failed reopen keeps the caller's reference and does not
            ' change the connection count.
            If connection.State = ConnectionState.Closed OrElse connection.State = ConnectionState.Broken Then
                Dim closedState As String = "closed"
                If connection.State = ConnectionState.Broken Then closedState = "broken"
                Dim errorMessage As String = "VerifyOpenConnection called with " & closedState & " connection object"
                If location <> "" Then errorMessage &= " for '" & location & "'"
                errorMessage &= ", "
                Try
                    connection.Open("", 0)
                    If connection.State <> ConnectionState.Open Then
                        ' The text built above becomes the prefix recorded by HandleError.
                        ' allowErrorMessages keeps its default of False, so no message reaches the
                        ' delegate and only GetLastError shows the failure.
                        HandleError(connection.LastErrorNumber, connection.LastErrorMessage, "", errorMessage)
                        success = False
                    End If
                Catch ex As Exception
                    HandleException(ex, "", errorMessage)
                    success = False
                End Try
            End If
        Else
            success = False
        End If
        Return success
    End Function

#End Region

#Region "MustOverride methods that need to be overridden in the server and client classes"
    Public MustOverride Function AddQuery(ByVal queryName As String, ByVal sqlString As String, ByVal parameterString As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Public MustOverride Function BackupDatabase(ByVal targetPath As String, ByVal differentialOnly As Boolean, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean 'If possible, write a full or differential backup of the database to a file with the specified path
    Public MustOverride Function ChangeColumnType(ByVal tableName As String, ByVal columnName As String, ByVal newtype As ColumnDataTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Public MustOverride Function ChangeColumnWidth(ByVal tableName As String, ByVal columnName As String, ByVal newWidth As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Public MustOverride Function ClearDatabaseTable(ByVal tableName As String, Optional ByVal whereClause As String = "", Optional ByVal avoidTruncate As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Public MustOverride Function ColumnExists(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal createIfNotFound As Boolean = False, Optional ByVal colType As ColumnDataTypeEnum = ColumnDataTypeEnum.type_nvarchar, Optional ByVal charWidth As Integer = 0, Optional ByVal initialValueString As String = "", Optional ByRef errorMessage As String = "", Optional ByRef tableChanged As Boolean = False, Optional ByVal primaryKey As Boolean = False, Optional ByVal autoNumber As Boolean = False) As Boolean
    Protected MustOverride Function ColumnExists_CheckOnly(ByVal tableName As String, ByVal columnName As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    Public MustOverride Function CreateIndex(ByVal tableName As String, ByVal columnNameArray() As String, ByVal makePrimaryKey As Boolean, Optional ByVal indexNumber As Int32 = 0, Optional ByVal forceRebuildIfExists As Boolean = False, Optional ByVal rebuildFragmentationThreshold As Double = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
    Public MustOverride Function DeleteColumn(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Public MustOverride Function DeleteIndex(ByVal tableName As String, ByVal indexName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    ''' <summary>
    ''' Callers in this class treat a Nothing result as failure and test for it before use.
    ''' </summary>
    Public MustOverride Function GetCommandObject(Optional ByVal cmdText As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal allowErrorMessages As Boolean = True) As System.Data.Common.DbCommand
    Public MustOverride Function PrimaryDatabaseFilePath(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String 'Implement this for each subclass of DBAccess
    Public MustOverride Function RenameColumn(ByVal tableName As String, ByVal oldName As String, ByVal newName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal failIfNotFound As Boolean = True) As Boolean
    Public MustOverride Sub SetCommandParameter(ByRef cmdObject As Data.Common.DbCommand, ByVal parameterName As String, ByVal value As Object)
    Public MustOverride Function ShrinkDatabase(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
    Public MustOverride Sub ShrinkDatabaseSpaceReclaim(ByRef currentSize As Double, ByRef shrinkSize As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    Public MustOverride Function TableListForDatabase(ByRef tableList As List(Of String), Optional ByVal databaseName As String = "", Optional ByVal linkedServerName As String = "") As Boolean
    Public MustOverride Function StoredProcedureListForDatabase(ByRef queryList As List(Of String), Optional ByVal databaseName As String = "", Optional ByVal linkedServerName As String = "") As Boolean
    Public MustOverride Function CanAccessServer(Optional ByVal commandTimeout As Long = 60) As Boolean
    Public MustOverride Function DatabaseExistsOnServer(Optional ByVal createIfNotFound As Boolean = False, Optional ByRef success As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean
    Public MustOverride Function DatabaseListForServer(ByRef dbList As List(Of String), Optional ByVal linkedServerName As String = "") As Boolean
    Public MustOverride Function DeleteDatabaseOnServer(Optional ByRef errorMessage As String = "") As Boolean

    Public MustOverride ReadOnly Property ConnectionString(Optional ByVal connectionPath As String = "", Optional ByVal excludeDatabaseReference As Boolean = False, Optional ByVal connectionTimeoutSeconds As Integer = 0, Optional ByVal obscurePassword As Boolean = False) As String
    ''' <summary>
    ''' Literal SQL text for boolean values. SetEntireColumnToValue and DatabaseValue_Boolean insert
    ''' these directly into statements.
    ''' </summary>
    Public MustOverride ReadOnly Property DatabaseValue_False() As String
    Public MustOverride ReadOnly Property DatabaseValue_IsFalse() As String
    Public MustOverride ReadOnly Property DatabaseValue_IsTrue() As String
    Public MustOverride ReadOnly Property DatabaseValue_True() As String
    ''' <summary>
    ''' Wrapped around date literals by DatabaseValue_Date and SetEntireColumnToValue.
    ''' SetEntireColumnToValue also uses it to detect values that are already delimited.
    ''' </summary>
    Public MustOverride ReadOnly Property DateDelimiter() As String
    Public MustOverride ReadOnly Property DatabasePath() As String
    ''' <summary>
    ''' DatabasePercentMaxSize treats a maximum of -1 as unlimited and 0 as unknown.
    ''' </summary>
    Public MustOverride ReadOnly Property DatabaseMaxSizeInMB(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Public MustOverride ReadOnly Property DatabaseSizeInMB(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Public MustOverride ReadOnly Property MaximumColumnsPerTable() As Integer
    Public MustOverride ReadOnly Property SelectStatementUpdateLock() As String
    Public MustOverride ReadOnly Property ServerComputer() As String
    Public MustOverride ReadOnly Property ServerName() As String
    ''' <summary>
    ''' Name of a SQL function given without parentheses. GetDatabaseTime appends "()" and selects
    ''' it.
    ''' </summary>
    Protected MustOverride ReadOnly Property TimeQuery() As String

#End Region

#Region "Overridable methods with default implementations"
    ''' <summary>
    ''' These defaults describe an engine with no memory, fragmentation or index-maintenance
    ''' support. They return 0, False or -1, except ReorganizeIndex, which returns True so callers
    ''' see no failure.
    ''' </summary>
    Public Overridable Function MemoryInUse(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim returnValue As Integer = 0
        Return returnValue
    End Function
    Public Overridable Function MaxMemory(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef minValue As Integer = 0, Optional ByRef maxValue As Integer = 0) As Integer
        Dim returnValue As Integer = 0
        minValue = 0
        maxValue = 0
        Return returnValue
    End Function
    Public Overridable Function SetMaxMemory(ByVal valueInMB As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = False
        Return returnValue
    End Function
    Public Overridable Function ReleaseMemory(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = False
        Return returnValue
    End Function
    ''' <summary>
    ''' A result of -1 means the fragmentation is unknown.
    ''' </summary>
    Public Overridable Function PercentFragmentationOfIndex(ByVal tableName As String, Optional ByVal indexName As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Dim returnValue As Double = -1
        Return returnValue
    End Function
    Public Overridable Function RebuildIndex(ByVal tableName As String, ByVal indexName As String, Optional ByVal fragmentationThreshold As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = False
        Return returnValue
    End Function
    Public Overridable Sub ReleaseResources()  'Override this for each subclass of DBAccess to close the connection pool
    End Sub
    Public Overridable Function ReorganizeIndex(ByVal tableName As String, ByVal indexName As String, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True
        Return returnValue
    End Function
    ''' <summary>
    ''' Subclasses can append the usage report of their own semaphores to this base text.
    ''' </summary>
    Public Overridable Function ReportSemaphoreUsage() As String
        Dim returnValue As String = ""
        returnValue &= m_Semaphore_AddIdentityRow.ReportUsage("")
        Return returnValue
    End Function
    Public Overridable Function ReportString() As String
        Dim returnValue As String = "Unknown Database Engine"
        Return returnValue
    End Function
#End Region

#Region "Low level SQL execution routines"
    ''' <summary>
    ''' Idempotent. It checks sys.foreign_keys for the generated constraint name and runs ALTER
    ''' TABLE only when that name is absent, returning True if it already exists. For example,
    ''' Orders.CustomerID referencing Customers.ID with Cascade on delete gives "ALTER TABLE Orders
    ''' ADD CONSTRAINT FK_Orders_Customers_ID FOREIGN KEY (CustomerID) REFERENCES Customers (ID) ON
    ''' DELETE CASCADE". Names are concatenated unquoted.
    ''' </summary>
    Public Function CreateRelationship(ByVal fromTable As String, ByVal fromTableColumn As String, ByVal referencedTable As String, ByVal referencedTableColumn As String, Optional ByVal actionOnDelete As RelationshipActionEnum = RelationshipActionEnum.NoAction, Optional ByVal actionOnUpdate As RelationshipActionEnum = RelationshipActionEnum.NoAction, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
        Dim success As Boolean = True
        If Not RelationshipExists(fromTable, fromTableColumn, referencedTable, referencedTableColumn, connection) Then
            Dim sql As String = "ALTER TABLE " & fromTable & " ADD CONSTRAINT " & RelationshipName(fromTable, fromTableColumn, referencedTable, referencedTableColumn) & " FOREIGN KEY (" & fromTableColumn & ") REFERENCES " & referencedTable & " (" & referencedTableColumn & ")"
            If actionOnDelete <> RelationshipActionEnum.NoAction Then sql &= " ON DELETE " & RelationshipActionEnumString(actionOnDelete)
            If actionOnUpdate <> RelationshipActionEnum.NoAction Then sql &= " ON UPDATE " & RelationshipActionEnumString(actionOnUpdate)
            success = ExecuteSQL(sql, errorMessage, connection)
        End If
        Return success
    End Function
    ''' <summary>
    ''' Holds the naming rules that DeleteIndexNumber relies on. A primary key is "aaaaa" + table +
    ''' "_PK". A numbered index is table + "_" + number, so Orders with 2 gives "Orders_2".
    ''' Otherwise the non-blank column names are joined by "_", so {"A", "", "B"} gives "A_B" with
    ''' no table name in it.
    ''' </summary>
    Public Function DefaultKeyOrIndexName(ByVal tableName As String, ByVal columnNameArray() As String, ByVal makePrimaryKey As Boolean, Optional ByVal indexNumber As Int32 = 0) As String
        Dim tRetVal As String = ""
        If makePrimaryKey Then
            tRetVal = "aaaaa" & tableName & "_PK"
        Else
            If indexNumber > 0 Then
                tRetVal = tableName & "_" & indexNumber
            Else
                ' LBound and UBound make any array base work, and empty entries add no separator.
                For colIndex As Integer = LBound(columnNameArray) To UBound(columnNameArray)
                    If columnNameArray(colIndex) <> "" Then
                        If tRetVal <> "" Then
                            tRetVal &= "_"
                        End If
                        tRetVal &= columnNameArray(colIndex)
                    End If
                Next colIndex
            End If
        End If
        Return tRetVal
    End Function
    ''' <summary>
    ''' The placeholder column array holds a single blank, so an indexNumber of 0 or below produces
    ''' an empty index name to delete.
    ''' </summary>
    Public Function DeleteIndexNumber(ByVal tableName As String, ByVal indexNumber As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        'Delete a database index if we previously created it using this same indexNumber (returns TRUE if it's no longer there)
        Dim defaultKeyName As String = DefaultKeyOrIndexName(tableName, New String() {""}, False, indexNumber)
        Return DeleteIndex(tableName, defaultKeyName, connection)
    End Function
    ''' <summary>
    ''' Drops the constraint by the same generated name that CreateRelationship used, without an
    ''' existence check, so a missing constraint shows up as an ExecuteSQL failure.
    ''' </summary>
    Public Function DeleteRelationship(ByVal fromTable As String, ByVal fromTableColumn As String, ByVal referencedTable As String, ByVal referencedTableColumn As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim sqlString As String = "ALTER TABLE " & fromTable & " DROP CONSTRAINT " & RelationshipName(fromTable, fromTableColumn, referencedTable, referencedTableColumn)
        success = ExecuteSQL(sqlString, , connection)
        Return success
    End Function

    ''' <summary>
    ''' With allowRetries False a single attempt is made, so dropping a table that is not there
    ''' fails at once without sleeping between retries.
    ''' </summary>
    Public Function DeleteTable(ByVal tableName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Return ExecuteSQL("DROP TABLE " & tableName, , connection, False)
    End Function

    ''' <summary>
    ''' Retry loop around ExecuteSQLWithErrorCatch. Another attempt is made only while the inner
    ''' call reports, through its ByRef flag, that retrying is possible. allowRetries False stops
    ''' after the first attempt whatever that flag says. errorMessage and identityValue hold what
    ''' the last attempt set.
    ''' </summary>
    Public Function ExecuteSQL(ByVal sqlString As String, Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal allowRetries As Boolean = True, Optional ByVal commandTimeout As Int64 = 30, Optional ByVal forMaintenance As Boolean = False, Optional ByVal returnIdentityValue As Boolean = False, Optional ByRef identityValue As Long = 0) As Boolean

        'NOTE: This function returns true on success, but it also calls handleerror for any fail
        Dim loopCount As Int16 = 0
        Dim success As Boolean = False
        Dim retry As Boolean = True
        ' The loop ends on success, when retrying is off, or after SQLRETRY_ATTEMPTS attempts.
        While Not success And retry And loopCount < SQLRETRY_ATTEMPTS
            loopCount += 1
            success = ExecuteSQLWithErrorCatch(sqlString, retry, errorMessage, connection, commandTimeout, forMaintenance, returnIdentityValue, identityValue)
            If Not allowRetries Then retry = False
            ' Sleeps only when another attempt will actually follow, so the last failure returns
            ' without delay.
            If Not success And retry And loopCount < SQLRETRY_ATTEMPTS Then Call General_Status_Sleep(SQLRETRY_SECONDS, "Waiting on Database (ExSQL)", False, True, connection)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Runs the query as a scalar and treats a Nothing result, meaning no rows, as empty. A first
    ''' column that is NULL comes back as DBNull, not Nothing, so it counts as data. valueOnFail is
    ''' returned when no connection or command object can be had, or when ExecuteScalar throws.
    ''' success reports only exceptions and stays True when the connection could not be opened.
    ''' </summary>
    Public Function QueryHasData(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Boolean = False, Optional ByRef success As Boolean = True, Optional ByVal cmdObject As Data.Common.DbCommand = Nothing) As Boolean
        Dim isEmpty As Boolean = Not valueOnFail
        success = True
        Dim gotConnection As Boolean = False
        If OpenConnectionIfNeeded(connection, gotConnection, True, False, "QueryHasData:" & query) Then
            Try
                ' A command passed in by the caller is used as it is; query is then used only in
                ' error reports.
                If cmdObject Is Nothing Then cmdObject = GetCommandObject(query, connection, True)
                If cmdObject IsNot Nothing Then
                    If cmdObject.ExecuteScalar Is Nothing Then
                        isEmpty = True
                    Else
                        isEmpty = False
                    End If
                End If
            Catch ex As Exception
                HandleException(ex, query, "QueryHasData")
                success = False
            End Try
            ' The result of closing is not checked, so a close failure does not change the answer.
            CloseConnectionIfNeeded(connection, gotConnection)
        End If
        Return Not isEmpty
    End Function
    ''' <summary>
    ''' Looks up the generated constraint name in the dbo schema. No match returns no row, so
    ''' QueryHasData gives False, which is also the value on failure.
    ''' </summary>
    Public Function RelationshipExists(ByVal fromTable As String, ByVal fromTableColumn As String, ByVal referencedTable As String, ByVal referencedTableColumn As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim sqlString As String = "SELECT * FROM sys.foreign_keys WHERE object_id = OBJECT_ID(N'[dbo].[" & RelationshipName(fromTable, fromTableColumn, referencedTable, referencedTableColumn) & "]') AND parent_object_id = OBJECT_ID(N'[dbo].[" & fromTable & "]')"
        Return QueryHasData(sqlString, connection, False)
    End Function
    ''' <summary>
    ''' The name is built from the two tables and the referenced column only; fromTableColumn takes
    ''' no part. For example, Orders.BillTo and Orders.ShipTo both referencing Addresses.ID give the
    ''' same name, FK_Orders_Addresses_ID.
    ''' </summary>
    Public Function RelationshipName(ByVal fromTable As String, ByVal fromTableColumn As String, ByVal referencedTable As String, ByVal referencedTableColumn As String) As String
        Return "FK_" & fromTable & "_" & referencedTable & "_" & referencedTableColumn
    End Function
    ''' <summary>
    ''' Sets one column for all rows, or for those matching whereClause, with a single UPDATE. If
    ''' that fails, it falls back to updating row by row through a multi-row-update dataset wrapper.
    ''' valueString goes into the SQL as it is, so string values must already be quoted. isBoolean
    ''' maps the value to the engine's true or false literal, and isDate wraps it in DateDelimiter.
    ''' </summary>
    Public Function SetEntireColumnToValue(ByVal tableName As String, ByVal columnName As String, ByVal valueString As String, Optional ByVal whereClause As String = "", Optional ByVal isBoolean As Boolean = False, Optional ByVal isDate As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        If isBoolean Then
            ' "0", the engine's false literal, "false" or "f" in any case mean False. Anything
            ' else becomes the true literal, including "No" or an empty string.
            If valueString = "0" OrElse valueString = DatabaseValue_False OrElse valueString.ToLower = "false" OrElse valueString.ToLower = "f" Then
                valueString = DatabaseValue_False
            Else
                valueString = DatabaseValue_True
            End If
        ElseIf isDate Then
            ' The value is wrapped only if it does not already start with the delimiter, so a
            ' pre-delimited value is not doubled. An empty value stays empty.
            If valueString <> "" AndAlso valueString.Substring(0, 1) <> DateDelimiter Then
                valueString = DateDelimiter & valueString & DateDelimiter
            End If
            ' A value that is only midnight, written "12:00:00 AM", is replaced by the date
            ' 12/30/1899, which this class also uses as its empty date (see GlobalStateAsDate).
            If valueString = DateDelimiter & "12:00:00 AM" & DateDelimiter Then
                valueString = DateDelimiter & "12/30/1899" & DateDelimiter
            End If
        End If

        Dim sqlString As String
        Try
            ' The column is qualified with the table name, and whereClause is appended as raw SQL.
            sqlString = "UPDATE " & tableName & " SET " & tableName & "." & columnName & "=" & valueString
            If whereClause <> "" Then sqlString &= " WHERE " & whereClause
            sqlString &= ";"
            ' One attempt (allowRetries False) with EXTENDED_COMMAND_TIMEOUT of 300 seconds, since
            ' a failure here goes straight to the row-by-row fallback instead of to the retry
            ' sleeps.
            success = ExecuteSQL(sqlString, errorMessage, connection, False, EXTENDED_COMMAND_TIMEOUT)
        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
        End Try

        'If the bulk update failed, update the rows one at a time
        If Not success Then
            ' Reset so that the fallback's own outcome decides the result. errorMessage keeps the
            ' bulk failure text, and fallback errors are appended after it.
            success = True
            sqlString = "SELECT " & tableName & "." & columnName & " FROM " & tableName
            If whereClause <> "" Then sqlString &= " WHERE " & whereClause
            sqlString &= ";"
            Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.MultiRowUpdate)
            If qData IsNot Nothing Then
                Try
                    While Not qData.EOF
                        ' Each visited row gets the same text that the UPDATE used and is written
                        ' with the SingleRowInBulkChange update type. One AfterBulkChange update
                        ' follows the loop.
                        qData(columnName, False) = valueString
                        qData.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange, False, "")
                        qData.MoveNext()
                    End While
                    qData.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange, False, "")
                Catch ex As Exception
                    errorMessage &= ", Exception: " & ex.Message
                    success = False
                Finally
                    ' Closed in Finally so the updating wrapper is released even after an
                    ' exception.
                    qData.Close()
                    qData = Nothing
                End Try
            Else
                errorMessage &= ", Could not access data."
                success = False
            End If
        End If

        ' Reported at debug-error severity, with both the bulk and the fallback error texts.
        If Not success Then
            Dim message As String = "Setting " & tableName & "." & columnName
            If whereClause <> "" Then message &= " where " & whereClause
            message = message & " to " & valueString & " failed: " & errorMessage
            GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Debug_Error)
        End If
        Return success
    End Function
#End Region

#Region "DataSet, and DataTable wrapper classes and related methods"

    ''' <summary>
    ''' Query form. It builds a read-only wrapper, which reports its own construction failures,
    ''' fills the caller's DataSet, and closes the wrapper in Finally. It returns False when the
    ''' wrapper could not be built or the fill failed or threw.
    ''' </summary>
    Public Function FillDataSet(ByVal aDataSet As Data.DataSet, ByVal sqlQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        'Uses recordSet.fill to retrieve a dataset using a query rather than an already executed data set.
        'sqlQuery should be a select SQL statement
        Dim success As Boolean = True
        Dim dsWrapper As clsDPDataSetWrapper = GetDataSetWrapper(sqlQuery, connection)
        If Not (dsWrapper Is Nothing) Then
            Try
                success = dsWrapper.FillDataSet(aDataSet)
            Catch ex As Exception
                HandleException(ex, sqlQuery, "FillDataSet")
                success = False
            Finally
                dsWrapper.Close()
                dsWrapper = Nothing
            End Try
        Else
            success = False
        End If
        Return success
    End Function
    ''' <summary>
    ''' Command form. No connection argument is taken; the command object carries everything the
    ''' wrapper uses, and its CommandText is what error reports show.
    ''' </summary>
    Public Function FillDataSet(ByVal aDataSet As Data.DataSet, ByRef cmdObject As Data.Common.DbCommand) As Boolean
        'Uses recordSet.fill to retrieve a dataset using a command object rather than an already executed data set.
        'The command object should have its sqlString set for a select SQL statement
        Dim success As Boolean = True
        Dim dsWrapper As clsDPDataSetWrapper = GetDataSetWrapper(cmdObject)
        If Not (dsWrapper Is Nothing) Then
            Try
                success = dsWrapper.FillDataSet(aDataSet)
            Catch ex As Exception
                HandleException(ex, cmdObject.CommandText, "FillDataSet")
                success = False
            Finally
                dsWrapper.Close()
                dsWrapper = Nothing
            End Try
        Else
            success = False
        End If
        Return success
    End Function
    Public Function FillDataTable(ByVal aDataTable As Data.DataTable, ByVal sqlQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        'Uses dataTable.fill to retrieve a datatable using a query rather than an already executed data set.
        'sqlQuery should be a select SQL statement
        'Returns FALSE if the information could not be retreived
        'Returns TRUE if the information could be retrieved,
        ' though it may still be empty
        Dim success As Boolean = True
        Dim dsWrapper As clsDPDataSetWrapper = GetDataSetWrapper(sqlQuery, connection)
        If Not (dsWrapper Is Nothing) Then
            Try
                success = dsWrapper.FillDataTable(aDataTable)
            Catch ex As Exception
                HandleException(ex, sqlQuery, "FillDataTable")
                success = False
            Finally
                dsWrapper.Close()
                dsWrapper = Nothing
            End Try
        Else
            success = False
        End If
        Return success
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty DataSet on failure, so callers can tell a query with no
    ''' rows, which gives empty tables, from a query that failed.
    ''' </summary>
    Public Function GetDataSet(ByVal sqlQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Data.DataSet
        'Returns a filled dataset object, or Nothing on failure
        'sqlQuery should be a select SQL statement
        Dim qDataSet As New Data.DataSet
        Dim success As Boolean = FillDataSet(qDataSet, sqlQuery, connection)
        If Not success Then qDataSet = Nothing
        Return qDataSet
    End Function
    Public Function GetDataSet(ByRef cmdObject As Data.Common.DbCommand) As Data.DataSet
        'Returns a filled dataset object, or Nothing on failure
        'The command object's sqlString should be a select SQL statement
        Dim qDataSet As New Data.DataSet
        Dim success As Boolean = FillDataSet(qDataSet, cmdObject)
        If Not success Then qDataSet = Nothing
        Return qDataSet
    End Function

    ''' <summary>
    ''' Constructs the SQL Server wrapper type whatever the subclass. A wrapper that reports itself
    ''' invalid is recorded through HandleError, closed and replaced by Nothing, so callers receive
    ''' either a usable wrapper or Nothing. HandleError's allowErrorMessages stays False there, so
    ''' only GetLastError shows that failure. Callers in this class close every wrapper they
    ''' receive, usually in Finally.
    ''' </summary>
    Public Function GetDataSetWrapper(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal lockType As clsDPDataSetWrapper.LockTypeEnum = clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, Optional ByVal commandTimeout As Integer = DEFAULT_COMMAND_TIMEOUT, Optional ByVal allowRetries As Boolean = True, Optional ByVal allowDuringMaintenance As Boolean = False) As clsDPDataSetWrapper

        Dim returnValue As clsDPDataSetWrapper = Nothing
        Try
            returnValue = New clsDPDataSetWrapper_SQLServer(Me, query, connection, lockType, allowRetries, commandTimeout, allowDuringMaintenance)
            If Not returnValue.IsValid Then
                HandleError(returnValue.LastErrorNumber, returnValue.LastErrorMessage, query, "GetDataSetWrapper Failed: ")
                Try
                    returnValue.Close() 'this method handles closing the object directly so we don't need to free it
                Catch ex As Exception
                End Try
                returnValue = Nothing
            End If
        Catch ex As Exception
            HandleException(ex, query, "GetDataSetWrapper")
            returnValue = Nothing
        End Try
        Return returnValue

    End Function
    ''' <summary>
    ''' Follows the same validity check and Nothing-on-failure rule as the query overload, for a
    ''' prepared command. allowRetries is passed through to the wrapper.
    ''' </summary>
    Public Function GetDataSetWrapper(ByRef cmdObject As Data.Common.DbCommand, Optional ByVal allowRetries As Boolean = True) As clsDPDataSetWrapper

        Dim returnValue As clsDPDataSetWrapper = Nothing
        Try
            returnValue = New clsDPDataSetWrapper_SQLServer(Me, cmdObject, allowRetries)
            If Not returnValue.IsValid Then
                HandleError(returnValue.LastErrorNumber, returnValue.LastErrorMessage, cmdObject.CommandText, "GetDataSetWrapper Failed: ")
                Try
                    returnValue.Close() 'this method handles closing the object directly so we don't need to free it
                Catch ex As Exception
                End Try
                returnValue = Nothing
            End If
        Catch ex As Exception
            HandleException(ex, cmdObject.CommandText, "GetDataSetWrapper")
            returnValue = Nothing
        End Try
        Return returnValue

    End Function

    ''' <summary>
    ''' Follows the same Nothing-on-failure rule as GetDataSet, for a single DataTable.
    ''' </summary>
    Public Function GetDataTable(ByVal sqlQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Data.DataTable
        'Returns a filled datatable object, or Nothing on failure
        'sqlQuery should be a select SQL statement
        Dim qDataTable As New Data.DataTable
        Dim success As Boolean = FillDataTable(qDataTable, sqlQuery, connection)
        If Not success Then qDataTable = Nothing
        Return qDataTable
    End Function
#End Region

#Region "SQL functions allowing concurrent access to the database that leverage exposed low-level functionality where needed"
    ''' <summary>
    ''' The result has one entry per condition, in the order of listOfConditions. A value that fails
    ''' conversion gives valueOnFail. Nothing or DBNull gives 0 when returnZeroOnNull is set,
    ''' otherwise valueOnFail, which is an Int64 widened to Double. The list is replaced with a new
    ''' empty one before the query runs, so it stays empty when the query fails.
    ''' </summary>
    Public Function GetListOfValuesAsDoubles(ByVal tableName As String, ByVal listOfConditions As List(Of String), ByRef listOfValues As List(Of Double), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Int64 = 0, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal returnZeroOnNull As Boolean = False, Optional ByRef errorMessage As String = "", Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0, Optional ByVal rowRangeColumnName As String = "") As Boolean
        'Function calls GetListOfValuesAsObjects, then converts the values to doubles (or uses the supplied value on fail).
        Dim success As Boolean
        Dim listOfObjects As List(Of Object) = Nothing
        listOfValues = New List(Of Double)
        success = GetListOfValuesAsObjects(tableName, listOfConditions, listOfObjects, connection, commandTimeout, errorLabel, suppressErrorMessages, allowDuringMaintenance, "double", errorMessage, firstRow, lastRow, rowRangeColumnName)
        If success Then
            Try
                For Each value As Object In listOfObjects
                    Dim doubleValue As Double = 0
                    If Not value Is Nothing AndAlso Not (IsDBNull(value)) Then
                        Try
                            doubleValue = Convert.ToDouble(value)
                        Catch ex As Exception
                            doubleValue = valueOnFail
                        End Try
                    Else
                        If returnZeroOnNull Then
                            doubleValue = 0
                        Else
                            doubleValue = valueOnFail
                        End If
                    End If
                    listOfValues.Add(doubleValue)
                Next value
            Catch ex As Exception
                success = False
                HandleException(ex, , errorLabel, Not suppressErrorMessages)
            End Try
        End If
        Return success
    End Function
    ''' <summary>
    ''' Same shape as GetListOfValuesAsDoubles, but producing Int64 values. The rounding and range
    ''' rules in the note below apply to each entry.
    ''' </summary>
    Public Function GetListOfValuesAsLongs(ByVal tableName As String, ByVal listOfConditions As List(Of String), ByRef listOfValues As List(Of Long), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Int64 = 0, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal returnZeroOnNull As Boolean = False, Optional ByRef errorMessage As String = "", Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0, Optional ByVal rowRangeColumnName As String = "") As Boolean
        'Function calls GetListOfValuesAsObjects, then converts the values to longs (or uses the supplied value on fail).
        Dim success As Boolean
        Dim listOfObjects As List(Of Object) = Nothing
        listOfValues = New List(Of Long)
        success = GetListOfValuesAsObjects(tableName, listOfConditions, listOfObjects, connection, commandTimeout, errorLabel, suppressErrorMessages, allowDuringMaintenance, "long", errorMessage, firstRow, lastRow, rowRangeColumnName)
        If success Then
            Try
                For Each value As Object In listOfObjects
                    Dim longValue As Long = 0
                    If Not value Is Nothing AndAlso Not (IsDBNull(value)) Then
                        Try
                            ' Values go through Convert.ToInt64, so a value outside the Int64
                            ' range becomes valueOnFail, and fractions round
                            ' to even: 2.5 gives 2 and 3.5 gives 4.
                            longValue = Convert.ToInt64(value)
                        Catch ex As Exception
                            longValue = valueOnFail
                        End Try
                    Else
                        If returnZeroOnNull Then
                            longValue = 0
                        Else
                            longValue = valueOnFail
                        End If
                    End If
                    listOfValues.Add(longValue)
                Next value
            Catch ex As Exception
                success = False
                HandleException(ex, , errorLabel, Not suppressErrorMessages)
            End Try
        End If
        Return success
    End Function
    ''' <summary>
    ''' Builds one SELECT whose columns are the given SQL expressions aliased VALUE1, VALUE2 and so
    ''' on, reads the wrapper's current row and returns one object per expression, in order.
    ''' Expressions are inserted raw, so aggregates that yield a single row fit this pattern. For
    ''' example, {"COUNT(*)", "MAX([Qty])"} on Orders gives "SELECT COUNT(*) AS VALUE1, MAX([Qty])
    ''' AS VALUE2 FROM Orders".
    ''' </summary>
    Public Function GetListOfValuesAsObjects(ByVal tableName As String, ByVal listOfConditions As List(Of String), ByRef listOfValues As List(Of Object), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal valueTypeString As String = "", Optional ByRef errorMessage As String = "", Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0, Optional ByVal rowRangeColumnName As String = "") As Boolean

        'Complete function needs to be error-wrapped
        'If lastRow is >0, it will build a range of firstRow to lastRow based on the rowRangeColumn
        Dim success As Boolean = True
        listOfValues = New List(Of Object)
        Try
            'Build the errorLabel from the inputs
            If errorLabel <> "" Then
                ' Uses the same label scheme as GetSingleValueAsObject: for example, label "X"
                ' with type "double" and timeout 60 gives "GetListOfValuesAsObjects for X as
                ' double (TO=60)".
                errorLabel = "GetListOfValuesAsObjects for " & errorLabel
            Else
                errorLabel = "GetListOfValuesAsObjects"
            End If
            If valueTypeString <> "" Then
                errorLabel &= " as " & valueTypeString
            End If
            errorLabel &= " (TO=" & commandTimeout & ")"

            'Build the SQL query string
            Dim sqlQuery As String = "SELECT "
            Dim columnNumber As Integer = 1
            For Each thisCondition As String In listOfConditions
                If columnNumber > 1 Then sqlQuery &= ", "
                sqlQuery &= thisCondition & " AS VALUE" & columnNumber
                columnNumber += 1
            Next thisCondition
            ' Row-range form. It numbers the rows of rowRangeColumnName in the fully qualified
            ' table with ROW_NUMBER in no defined order, then keeps ROWNUM from firstRow to
            ' lastRow, so the outer expressions can refer only to ROWNUM and that one column. For
            ' example, rows 1 to 100 of column Qty give "... FROM (SELECT ROW_NUMBER() OVER (ORDER
            ' BY (SELECT NULL)) AS ROWNUM, [Qty] FROM [db].[dbo].[Orders]) AS COUNTTAB WHERE
            ' (ROWNUM BETWEEN 1 AND 100)". A lastRow of 0 uses the plain FROM form.
            If lastRow > 0 Then
                sqlQuery &= " FROM (SELECT ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS ROWNUM, " & ConstructColumnNameForQuery("", "", rowRangeColumnName) & " FROM " & g_DBAccess.ExplicitTableReference(tableName) & ") AS COUNTTAB"
                sqlQuery &= " WHERE (ROWNUM BETWEEN " & firstRow & " AND " & lastRow & ")"
            Else
                sqlQuery &= " FROM " & tableName
            End If

            'Process parameters and execute the query
            Dim gotConnection As Boolean = False
            ' Here commandTimeout becomes the timeout for opening a new connection. The wrapper
            ' below is built with its default command timeout.
            If OpenConnectionIfNeeded(connection, gotConnection, True, allowDuringMaintenance, errorLabel & " '" & sqlQuery & "'", commandTimeout) Then
                Try
                    ' The wrapper comes from the global g_DBAccess instance, not from this object,
                    ' using the same connection.
                    Dim qData As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sqlQuery, connection)
                    If Not (qData Is Nothing) Then
                        Try
                            ' Reads the wrapper's current row by zero-based position, so VALUEn is
                            ' at index n-1; further rows are ignored.
                            For columnNumber = 1 To listOfConditions.Count
                                listOfValues.Add(qData(columnNumber - 1))
                            Next columnNumber
                        Catch ex As Exception
                            success = False
                            errorMessage = "Exception: " & ex.Message
                            HandleException(ex, sqlQuery, errorLabel, Not suppressErrorMessages)
                        Finally
                            qData.Close()
                            qData = Nothing
                        End Try
                    Else
                        success = False
                        errorMessage = "Could not get data wrapper."
                    End If
                Catch ex As Exception
                    success = False
                    errorMessage = "Exception: " & ex.Message
                    ' The last argument skips timeout counting when the caller asked for a timeout
                    ' shorter than SINGLEVALUE_COMMAND_TIMEOUT (60 s). For example, a 10-second
                    ' probe that times out does not push toward the escalation threshold.
                    HandleException(ex, sqlQuery, errorLabel, Not suppressErrorMessages, (commandTimeout < SINGLEVALUE_COMMAND_TIMEOUT))
                End Try
                CloseConnectionIfNeeded(connection, gotConnection)
            Else
                success = False
                errorMessage = "Could not open connection."
                If Not suppressErrorMessages Then GenerateMessage(errorLabel & " could not open connection: " & sqlQuery, clsDPMessage.MessageSeverity.Severity_Error)
            End If
        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
            HandleException(ex, , errorLabel, Not suppressErrorMessages)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' The typed single-value readers below share one pattern. GetSingleValueAsObject runs the
    ''' scalar query and sets success. The reader then converts the value, returning valueOnFail on
    ''' Nothing, DBNull or a failed conversion and setting errorMessage in those cases, while
    ''' success still reflects only the query. Convert.ToBoolean accepts numbers, where any non-zero
    ''' value is True, and "True" or "False" in any case.
    ''' </summary>
    Public Function GetSingleValueAsBoolean(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Boolean = False, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean
        Dim sourceVariableValue As Object = GetSingleValueAsObject(query, connection, commandTimeout, success, errorLabel, suppressErrorMessages, allowDuringMaintenance, "boolean", errorMessage)
        Dim booleanValue As Boolean
        If Not sourceVariableValue Is Nothing AndAlso Not (IsDBNull(sourceVariableValue)) Then
            Try
                booleanValue = Convert.ToBoolean(sourceVariableValue)
            Catch ex As Exception
                booleanValue = valueOnFail
                errorMessage = "Exception: " & ex.Message
            End Try
        Else
            booleanValue = valueOnFail
            errorMessage = "Value is null."
        End If
        Return booleanValue
    End Function
    ''' <summary>
    ''' There is no valueOnFail parameter: failure gives Date.FromOADate(0), the zero date
    ''' 12/30/1899, which GetDatabaseTime tests for. The default timeout is DEFAULT_COMMAND_TIMEOUT
    ''' (30 s) rather than 60.
    ''' </summary>
    Public Function GetSingleValueAsDate(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal commandTimeout As Int64 = DEFAULT_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByRef errorMessage As String = "") As Date
        Dim sourceVariableValue As Object = GetSingleValueAsObject(query, connection, commandTimeout, success, errorLabel, suppressErrorMessages, allowDuringMaintenance, "date", errorMessage)
        Dim dateValue As Date
        If Not sourceVariableValue Is Nothing AndAlso Not (IsDBNull(sourceVariableValue)) Then
            Try
                dateValue = Convert.ToDateTime(sourceVariableValue)
            Catch ex As Exception
                dateValue = Date.FromOADate(0)
                errorMessage = "Exception: " & ex.Message
            End Try
        Else
            dateValue = Date.FromOADate(0)
            errorMessage = "Value is null."
        End If
        Return dateValue
    End Function
    ''' <summary>
    ''' DBNull and a missing row both give valueOnFail, so a NULL reads as 0 only when valueOnFail
    ''' is 0.
    ''' </summary>
    Public Function GetSingleValueAsDouble(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Double = 0, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByRef errorMessage As String = "") As Double
        Dim sourceVariableValue As Object = GetSingleValueAsObject(query, connection, commandTimeout, success, errorLabel, suppressErrorMessages, allowDuringMaintenance, "double", errorMessage)
        Dim doubleValue As Double
        If Not sourceVariableValue Is Nothing AndAlso Not (IsDBNull(sourceVariableValue)) Then
            Try
                doubleValue = Convert.ToDouble(sourceVariableValue)
            Catch ex As Exception
                doubleValue = valueOnFail
                errorMessage = "Exception: " & ex.Message
            End Try
        Else
            doubleValue = valueOnFail
            errorMessage = "Value is null."
        End If
        Return doubleValue
    End Function
    ''' <summary>
    ''' returnZeroOnNull gives 0 for a NULL or missing value without setting errorMessage, while a
    ''' failed conversion still gives valueOnFail. CountForSelectQuery and ChecksumForSelectQuery
    ''' pass -1 here to tell a failure from a real zero.
    ''' </summary>
    Public Function GetSingleValueAsLong(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Int64 = 0, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal returnZeroOnNull As Boolean = False, Optional ByRef errorMessage As String = "") As Int64
        Dim sourceVariableValue As Object = GetSingleValueAsObject(query, connection, commandTimeout, success, errorLabel, suppressErrorMessages, allowDuringMaintenance, "long", errorMessage)

        Dim longValue As Long
        If Not sourceVariableValue Is Nothing AndAlso Not (IsDBNull(sourceVariableValue)) Then
            Try
                ' Convert.ToInt64 limits the result to the Int64 range, matching the return type;
                ' larger values give valueOnFail. Fractions round to even, so 2.5 gives
                ' 2.
                longValue = Convert.ToInt64(sourceVariableValue)
            Catch ex As Exception
                longValue = valueOnFail
                errorMessage = "Exception: " & ex.Message
            End Try
        Else
            If returnZeroOnNull Then
                longValue = 0
            Else
                longValue = valueOnFail
                errorMessage = "Value is null."
            End If
        End If
        Return longValue
    End Function
    ''' <summary>
    ''' Opens a connection if needed, runs ExecuteScalar with the given command timeout and returns
    ''' the first column of the first row. The result is Nothing when there are no rows or on
    ''' failure, and DBNull for a NULL value. errorLabel is extended with the caller's label, the
    ''' type and the timeout: label "X" with type "long" and timeout 60 gives
    ''' "GetSingleValueAsObject for X as long (TO=60)".
    ''' </summary>
    Public Function GetSingleValueAsObject(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByVal valueTypeString As String = "", Optional ByRef errorMessage As String = "") As Object

        'NOTE: This only handles queries that are SELECT queries.
        '      It does not work on SQL Execution queries.
        Dim sourceVariableValue As Object = Nothing
        success = True
        Try
            'Build the errorLabel from the inputs
            If errorLabel <> "" Then
                errorLabel = "GetSingleValueAsObject for " & errorLabel
            Else
                errorLabel = "GetSingleValueAsObject"
            End If
            If valueTypeString <> "" Then
                errorLabel &= " as " & valueTypeString
            End If
            errorLabel &= " (TO=" & commandTimeout & ")"

            'Process parameters and execute the query
            Dim gotConnection As Boolean = False
            If OpenConnectionIfNeeded(connection, gotConnection, True, allowDuringMaintenance, errorLabel & " '" & query & "'", commandTimeout) Then
                Try
                    Dim cmdObject As Data.Common.DbCommand = GetCommandObject(query, connection, True)
                    If Not (cmdObject Is Nothing) Then
                        cmdObject.CommandTimeout = commandTimeout
                        sourceVariableValue = cmdObject.ExecuteScalar
                    Else
                        success = False
                        errorMessage = "Could not access command object."
                        If Not suppressErrorMessages Then GenerateMessage(errorLabel & " could not access command object: " & query, clsDPMessage.MessageSeverity.Severity_Error)
                    End If
                Catch ex As Exception
                    success = False
                    errorMessage = "Exception: " & ex.Message
                    HandleException(ex, query, errorLabel, Not suppressErrorMessages, (commandTimeout < SINGLEVALUE_COMMAND_TIMEOUT))
                End Try
                CloseConnectionIfNeeded(connection, gotConnection)
            Else
                success = False
                errorMessage = "Could not open connection."
                If Not suppressErrorMessages Then GenerateMessage(errorLabel & " could not open connection: " & query, clsDPMessage.MessageSeverity.Severity_Error)
            End If
        Catch ex As Exception
            success = False
            errorMessage = "Exception: " & ex.Message
            HandleException(ex, query, errorLabel, Not suppressErrorMessages)
        End Try
        Return sourceVariableValue
    End Function
    ''' <summary>
    ''' Convert.ToString formats numbers and dates with the current culture, so a decimal value can
    ''' come back with a comma as its separator on some machines.
    ''' </summary>
    Public Function GetSingleValueAsString(ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As String = "", Optional ByVal commandTimeout As Int64 = SINGLEVALUE_COMMAND_TIMEOUT, Optional ByRef success As Boolean = True, Optional ByVal errorLabel As String = "", Optional ByVal suppressErrorMessages As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False, Optional ByRef errorMessage As String = "") As String
        Dim sourceVariableValue As Object = GetSingleValueAsObject(query, connection, commandTimeout, success, errorLabel, suppressErrorMessages, allowDuringMaintenance, "string", errorMessage)
        Dim stringResult As String
        If Not sourceVariableValue Is Nothing AndAlso Not (IsDBNull(sourceVariableValue)) Then
            Try
                stringResult = Convert.ToString(sourceVariableValue)
            Catch ex As Exception
                stringResult = valueOnFail
                errorMessage = "Exception: " & ex.Message
            End Try
        Else
            stringResult = valueOnFail
            errorMessage = "Value is null."
        End If
        Return stringResult
    End Function

    ''' <summary>
    ''' Turns a SELECT into a checksum over the same rows so callers can detect changes without
    ''' fetching the data. The query is upper-cased, and any ROW_NUMBER() OVER column and every " AS
    ''' alias" in the select list are removed. A "SELECT TOP n" query then selects BINARY_CHECKSUM
    ''' per row and combines the values on the client; any other query drops ORDER BY and asks the
    ''' server for CHECKSUM_AGG(BINARY_CHECKSUM(columns)). -1 means failure, and an empty result
    ''' gives 0.
    ''' </summary>
    Public Function ChecksumForSelectQuery(ByVal sourceQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim checksum As Long = -1
        Try
            ' Upper-casing makes the keyword searches below independent of case; the shortest
            ' query accepted is 15 characters.
            Dim query As String = sourceQuery.ToUpper.Trim
            If query.Length > 14 AndAlso query.Substring(0, 7) = "SELECT " Then
                Dim fromPosition As Integer = query.IndexOf(" FROM ")
                If fromPosition > -1 Then
                    'Remove any ROW_NUMBER column
                    Dim rowNumberPosition As Integer = query.IndexOf("ROW_NUMBER() OVER (")
                    ' The test is above 0 rather than above -1 because position 0 holds "SELECT".
                    ' The ROW_NUMBER column is cut up to the next comma before FROM, or up to FROM
                    ' if it is the last column. For example, "SELECT ROW_NUMBER() OVER (ORDER BY
                    ' ID) AS RN, A, B FROM T" becomes "SELECT  A, B FROM T".
                    If rowNumberPosition > 0 Then
                        Dim commaPosition As Integer = query.Substring(0, fromPosition).IndexOf(",", rowNumberPosition)
                        If commaPosition > -1 AndAlso commaPosition < fromPosition Then
                            query = query.Substring(0, rowNumberPosition) & query.Substring(commaPosition + 1)
                        Else
                            query = query.Substring(0, rowNumberPosition) & query.Substring(fromPosition)
                        End If
                    End If

                    'Remove the column aliases
                    Dim loopCount As Integer = 0
                    fromPosition = query.IndexOf(" FROM ")
                    Dim asPosition As Integer = query.Substring(0, fromPosition).IndexOf(" AS ")
                    ' Removes each " AS alias" from the select list. It scans forward from the "
                    ' AS " to the next comma or " FROM " outside square brackets and deletes the
                    ' text before that point. For example, "SELECT A AS [X, Y], B AS C FROM T"
                    ' becomes "SELECT A, B FROM T". The loop is capped at 1000 passes, and an
                    ' unmatched "]" stops it with success False.
                    While asPosition > -1 AndAlso loopCount < 1000 AndAlso fromPosition > 0 AndAlso success
                        Dim endPosition As Integer = 0
                        Dim bracketDepth As Integer = 0
                        Dim charPosition As Integer = asPosition + 3
                        While endPosition = 0 AndAlso success
                            If query.Substring(charPosition, 1) = "," Then
                                If bracketDepth = 0 Then endPosition = charPosition
                            ElseIf query.Substring(charPosition, 1) = "[" Then
                                bracketDepth += 1
                            ElseIf query.Substring(charPosition, 1) = "]" Then
                                If bracketDepth > 0 Then
                                    bracketDepth -= 1
                                Else
                                    success = False
                                End If
                            ElseIf query.Substring(charPosition, 6) = " FROM " AndAlso bracketDepth = 0 Then
                                endPosition = charPosition
                            End If
                            charPosition += 1
                        End While
                        ' The comma or " FROM " at endPosition is kept; only the " AS alias" text
                        ' before it is removed.
                        query = query.Substring(0, asPosition) & query.Substring(endPosition)
                        fromPosition = query.IndexOf(" FROM ")
                        If fromPosition > 0 Then
                            asPosition = query.Substring(0, fromPosition).IndexOf(" AS ")
                        Else
                            success = False
                            errorMessage = "FROM missing from: " & query
                        End If
                        loopCount += 1
                    End While

                    ' Goes on only when no alias is left. TOP queries are handled on the client,
                    ' because CHECKSUM_AGG in the select list would aggregate every matching row
                    ' rather than just the top n.
                    If success AndAlso asPosition = -1 Then
                        If query.Substring(0, 11) = "SELECT TOP " Then
                            ' topEndPosition is the space after the count, searched from index 12,
                            ' which is also where a one-digit count ends. For example, "SELECT TOP
                            ' 10 A, B FROM T" becomes "SELECT TOP 10 BINARY_CHECKSUM(A, B ) AS
                            ' 'CSUM' FROM T".
                            Dim topEndPosition As Integer = query.IndexOf(" ", 12)
                            query = query.Substring(0, topEndPosition + 1) & "BINARY_CHECKSUM(" & query.Substring(topEndPosition + 1, fromPosition - topEndPosition) & ") AS 'CSUM'" & query.Substring(fromPosition)
                            checksum = 0
                            Dim addNext As Boolean = True
                            Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(query, connection)
                            If qData IsNot Nothing Then
                                Try
                                    ' Adding and subtracting in turn makes row order matter:
                                    ' checksums 7, 3, 5 give 7 - 3 + 5 = 9, while 3, 7, 5 give 1.
                                    ' An exception while reading sets the result to -1. If no
                                    ' wrapper could be built, the result stays 0.
                                    While Not qData.EOF
                                        If addNext Then
                                            checksum += qData("CSUM", False)
                                        Else
                                            checksum -= qData("CSUM", False)
                                        End If
                                        addNext = Not addNext
                                        qData.MoveNext()
                                    End While
                                Catch ex As Exception
                                    checksum = -1
                                Finally
                                    qData.Close()
                                    qData = Nothing
                                End Try
                            End If
                        Else
                            ' ORDER BY is cut off because an ORDER BY on plain columns is not
                            ' valid beside an aggregate. The select list between "SELECT " and "
                            ' FROM " then goes inside the checksum functions: "SELECT A, B FROM T
                            ' ORDER BY A" gives "SELECT CHECKSUM_AGG(BINARY_CHECKSUM(A, B)) FROM
                            ' T".
                            Dim orderByPosition As Integer = query.IndexOf(" ORDER BY ")
                            If orderByPosition > -1 Then query = query.Substring(0, orderByPosition)
                            query = query.Substring(0, 7) & "CHECKSUM_AGG(BINARY_CHECKSUM(" & query.Substring(7, fromPosition - 7) & "))" & query.Substring(fromPosition)
                            Dim querySuccess As Boolean = True
                            ' Runs with valueOnFail -1, messages on and allowDuringMaintenance
                            ' True. CHECKSUM_AGG over no rows returns NULL, which also arrives as
                            ' -1, so a -1 is checked against CountForSelectQuery. Zero rows give a
                            ' checksum of 0; otherwise the query runs once more with
                            ' allowDuringMaintenance False under the label
                            ' ChecksumForSelectQuery2.
                            checksum = GetSingleValueAsLong(query, connection, -1, SINGLEVALUE_COMMAND_TIMEOUT, querySuccess, "ChecksumForSelectQuery", False, True, False)
                            If checksum = -1 Then
                                If CountForSelectQuery(sourceQuery, connection) = 0 Then
                                    checksum = 0
                                Else
                                    checksum = GetSingleValueAsLong(query, connection, -1, SINGLEVALUE_COMMAND_TIMEOUT, querySuccess, "ChecksumForSelectQuery2", False, False, False)
                                End If
                            End If
                        End If
                    ElseIf success Then
                        success = False
                        errorMessage = "Has persistent AS statement: " & query
                    End If
                Else
                    success = False
                    errorMessage = "Missing FROM statement: " & query
                End If
            Else
                success = False
                errorMessage = "Not a SELECT query: " & query
            End If
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        End Try
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return checksum
    End Function
    ''' <summary>
    ''' Replaces the select list with COUNT(*) and drops ORDER BY. For example, "SELECT A, B FROM T
    ''' WHERE X=1 ORDER BY A" gives "SELECT COUNT(*)  FROM T WHERE X=1". A TOP n clause goes with
    ''' the select list, so the count covers all matching rows. The result is -1 when the query
    ''' could not be parsed or run.
    ''' </summary>
    Public Function CountForSelectQuery(ByVal sourceQuery As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim count As Long = -1
        Try
            Dim query As String = sourceQuery.ToUpper.Trim
            If query.Length > 14 AndAlso query.Substring(0, 7) = "SELECT " Then
                Dim fromPosition As Integer = query.IndexOf(" FROM ")
                If fromPosition > -1 Then
                    query = "SELECT COUNT(*) " & query.Substring(fromPosition)
                    Dim rowNumberPosition As Integer = query.IndexOf("ROW_NUMBER() OVER (")
                    If rowNumberPosition > 0 Then
                        Dim commaPosition As Integer = query.Substring(0, fromPosition).IndexOf(",", rowNumberPosition)
                        If commaPosition > -1 AndAlso commaPosition < fromPosition Then
                            query = query.Substring(0, rowNumberPosition) & query.Substring(commaPosition + 1)
                        Else
                            query = query.Substring(0, rowNumberPosition) & query.Substring(fromPosition)
                        End If
                    End If
                    Dim orderByPosition As Integer = query.IndexOf(" ORDER BY ")
                    If orderByPosition > -1 Then query = query.Substring(0, orderByPosition)
                    Dim querySuccess As Boolean = True
                    count = GetSingleValueAsLong(query, connection, -1, SINGLEVALUE_COMMAND_TIMEOUT, querySuccess, "CountForSelectQuery", False, False, False)
                    ' GetSingleValueAsLong returns -1 for a NULL. That is mapped to 0 when the
                    ' query itself succeeded, while a real query failure stays -1.
                    If count = -1 AndAlso querySuccess Then count = 0
                Else
                    success = False
                    errorMessage = "Missing FROM statement: " & query
                End If
            Else
                success = False
                errorMessage = "Not a SELECT query: " & query
            End If
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        End Try
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return count
    End Function
    ''' <summary>
    ''' Picks two columns of a lookup-style table by name suffix. The last column ending in "Value"
    ''' becomes indexColumnName, and the last ending in "Name" or "Display" becomes textColumnName.
    ''' A role still empty is then filled with the first column, in schema order, not already
    ''' chosen. For example, columns ID, Code, Description give index ID and text Code.
    ''' </summary>
    Public Function EnumColumnNames(ByVal tableName As String, ByRef indexColumnName As String, ByRef textColumnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        indexColumnName = ""
        textColumnName = ""
        Dim gotConnection As Boolean = False
        success = OpenConnectionIfNeeded(connection, gotConnection, True, False, "MF_EnumColumnNames:" & tableName)
        If success Then
            Try
                Dim restrictions(3) As String
                restrictions(2) = tableName
                Dim schemaTable As DataTable = connection.GetSchema("Columns", restrictions)
                If schemaTable IsNot Nothing Then
                    ' The array is sized Rows.Count because VB array bounds are inclusive, which
                    ' leaves one more slot than there are rows; the last slot is never read.
                    Dim columnUsed(schemaTable.Rows.Count) As Boolean
                    For rowIndex As Integer = 0 To schemaTable.Rows.Count - 1
                        columnUsed(rowIndex) = True
                        Dim columnName As String = CStr(schemaTable.Rows(rowIndex)("COLUMN_NAME"))
                        If Len(columnName) >= 5 AndAlso Right(columnName, 5) = "Value" Then
                            indexColumnName = columnName
                        ElseIf Len(columnName) >= 4 AndAlso Right(columnName, 4) = "Name" Then
                            textColumnName = columnName
                        ElseIf Len(columnName) >= 4 AndAlso Right(columnName, 7) = "Display" Then
                            textColumnName = columnName
                        Else
                            columnUsed(rowIndex) = False
                        End If
                    Next rowIndex
                    If indexColumnName = "" Then
                        For rowIndex As Integer = 0 To schemaTable.Rows.Count - 1
                            If Not columnUsed(rowIndex) Then
                                indexColumnName = CStr(schemaTable.Rows(rowIndex)("COLUMN_NAME"))
                                columnUsed(rowIndex) = True
                                Exit For
                            End If
                        Next rowIndex
                    End If
                    If textColumnName = "" Then
                        For rowIndex As Integer = 0 To schemaTable.Rows.Count - 1
                            If Not columnUsed(rowIndex) Then
                                textColumnName = CStr(schemaTable.Rows(rowIndex)("COLUMN_NAME"))
                                columnUsed(rowIndex) = True
                                Exit For
                            End If
                        Next rowIndex
                    End If
                Else
                    success = False
                End If
            Catch ex As Exception
                success = False
            End Try
            If Not CloseConnectionIfNeeded(connection, gotConnection) Then success = False
        End If
        Return success
    End Function
    ''' <summary>
    ''' Reads the "Tables" schema collection, which on SQL Server lists views as well as tables, and
    ''' keeps the names that start with prefix; an empty prefix keeps them all. It returns False
    ''' when the database reports no tables at all, or when an exception or a close failure occurs.
    ''' </summary>
    Public Function TablesWithPrefix(ByVal prefix As String, ByRef listOfTables As List(Of String), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        listOfTables = New List(Of String)
        Dim gotConnection As Boolean = False
        success = OpenConnectionIfNeeded(connection, gotConnection, True, False, "TablesWithPrefix:" & prefix)
        If success Then
            Try
                Dim schemaTable As DataTable = connection.GetSchema("Tables")
                If schemaTable IsNot Nothing Then
                    For Each row As DataRow In schemaTable.Rows
                        Dim tableName As String = CStr(row("TABLE_NAME"))
                        If tableName.Length >= prefix.Length AndAlso tableName.Substring(0, prefix.Length) = prefix Then
                            listOfTables.Add(tableName)
                        End If
                    Next row
                End If
                If schemaTable.Rows.Count = 0 Then success = False
            Catch ex As Exception
                success = False
            End Try
            If Not CloseConnectionIfNeeded(connection, gotConnection) Then success = False
        End If
        Return success
    End Function
#End Region

#Region "functions dealing with the database's internal time"
    ''' <summary>
    ''' The first call, or any call with forceResync, queries the server clock and caches its
    ''' difference from the local clock; later calls add that offset to Now without a query. For
    ''' example, if the server says 10:00:05 when local Now is 10:00:00, the offset is +5 s and a
    ''' later local 11:00:00 gives 11:00:05. If the query fails, local Now is returned and nothing
    ''' is cached, so the next call tries again.
    ''' </summary>
    Public Function GetDatabaseTime(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal forceResync As Boolean = False) As Date
        Dim success As Boolean = True

        If m_GotDatabaseTimeOffset AndAlso Not forceResync Then
            Return Now + m_DatabaseTimeOffset
        Else
            Dim sqlGetTime As String = "SELECT " & TimeQuery & "() AS Result;"
            Dim dbTime As Date = GetSingleValueAsDate(sqlGetTime, connection, , success, "GetDatabaseTime")
            If dbTime <> Date.FromOADate(0) Then
                m_DatabaseTimeOffset = dbTime - Now
                m_GotDatabaseTimeOffset = True
            Else
                dbTime = Now
            End If
            Return dbTime
        End If
    End Function
#End Region

#Region "Functions to assist the individual databases which will not work on all database types"
    ''' <summary>
    ''' Checks the columns of the GlobalState and GlobalStateXML tables, and with createIfNotFound
    ''' creates them: StateName is a key of GLOBALSTATE_MAXLENGTH_NAME characters, StateValue is
    ''' nvarchar(255) in GlobalState and ntext in GlobalStateXML. The shared flag stops at the first
    ''' failing column, and errorMessage collects that column's text.
    ''' </summary>
    Public Function GlobalState_VerifyTableExists(Optional ByVal createIfNotFound As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = True
        Try
            Dim gotConnection As Boolean = False
            Dim errorMessage As String = ""
            returnValue = OpenConnectionIfNeeded(connection, gotConnection, True, False, "GS_VerifyTableExists")
            If returnValue Then
                Try
                    'Make sure that the global state table and the necessary columns exists
                    ColumnExistsWithCheck(returnValue, "GlobalState", "StateName", connection, createIfNotFound, ColumnDataTypeEnum.type_nvarchar, GLOBALSTATE_MAXLENGTH_NAME, , errorMessage, , True)
                    ColumnExistsWithCheck(returnValue, "GlobalState", "StateValue", connection, createIfNotFound, ColumnDataTypeEnum.type_nvarchar, GLOBALSTATE_MAXLENGTH_VALUE, , errorMessage, , False)
                    ColumnExistsWithCheck(returnValue, "GlobalStateXML", "StateName", connection, createIfNotFound, ColumnDataTypeEnum.type_nvarchar, GLOBALSTATE_MAXLENGTH_NAME, , errorMessage, , True)
                    ColumnExistsWithCheck(returnValue, "GlobalStateXML", "StateValue", connection, createIfNotFound, ColumnDataTypeEnum.type_ntext, 0, , errorMessage, , False)
                Catch ex As Exception
                    returnValue = False
                End Try
                If Not CloseConnectionIfNeeded(connection, gotConnection) Then returnValue = False
            End If
        Catch ex As Exception
            returnValue = False
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Single quotes in stateName are doubled so the name stays inside the string literal. Deleting
    ''' a name that is not there still succeeds as a statement.
    ''' </summary>
    Public Function GlobalState_DeleteState(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim sql As String = "DELETE FROM GlobalState WHERE GlobalState.StateName='" & Replace(stateName, "'", "''") & "'"
        If Not ExecuteSQL(sql, , connection) Then success = False
        Return success
    End Function

    ''' <summary>
    ''' Stored as CStr of the Boolean, that is "True" or "False". An empty or missing value writes
    ''' defaultValue back, so the row exists afterwards, and returns it. Any text other than exactly
    ''' "True" reads as False, including "true" or "1".
    ''' </summary>
    Public Property GlobalStateAsBoolean(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal defaultValue As Boolean = False) As Boolean
        Get
            Dim stateValue As String = GlobalStateAsString(stateName, connection)
            If stateValue = "" Then
                GlobalStateAsString(stateName, connection) = CStr(defaultValue)
                Return defaultValue
            ElseIf stateValue = "True" Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            GlobalStateAsString(stateName, connection) = CStr(value)
        End Set
    End Property
    ''' <summary>
    ''' An empty string stands for the zero date 12/30/1899 in both directions. The setter stores ""
    ''' for that date, and the getter returns it for an empty, missing or unparsable value. Other
    ''' dates are stored as invariant-culture text in the form MM/dd/yyyy HH:mm:ss, so reading does
    ''' not depend on the machine's locale.
    ''' </summary>
    Public Property GlobalStateAsDate(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Date
        Get
            Dim returnValue As Date = #12/30/1899#
            Dim stateValue As String = GlobalStateAsString(stateName, connection)
            If stateValue = "" Then
                returnValue = #12/30/1899#
            ElseIf Not Date.TryParse(stateValue, CultureInfo.InvariantCulture, DateTimeStyles.None, returnValue) Then
                returnValue = #12/30/1899#
            End If
            Return returnValue
        End Get
        Set(ByVal value As Date)
            If value = #12/30/1899# Then
                GlobalStateAsString(stateName, connection) = ""
            Else
                GlobalStateAsString(stateName, connection) = value.ToString(CultureInfo.InvariantCulture)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A missing, empty or unparsable value reads as 0. With NumberStyles.Any and the invariant
    ''' culture, text such as "1,234.5" or "1E3" parses.
    ''' </summary>
    Public Property GlobalStateAsDouble(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            Dim returnValue As Double = 0
            Dim stateValue As String = GlobalStateAsString(stateName, connection)
            If Not Double.TryParse(stateValue, NumberStyles.Any, CultureInfo.InvariantCulture, returnValue) Then
                returnValue = 0
            End If
            Return returnValue
        End Get
        Set(ByVal value As Double)
            GlobalStateAsString(stateName, connection) = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property
    ''' <summary>
    ''' Unlike the Boolean property, a missing value returns defaultValue without writing it. The
    ''' reassignment after a failed TryParse matters because TryParse sets returnValue to 0.
    ''' NumberStyles.Any accepts "1,000" and "2.0" but rejects "2.5", whose fractional part is not
    ''' zero.
    ''' </summary>
    Public Property GlobalStateAsLong(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal defaultValue As Long = 0) As Long
        Get
            Dim returnValue As Long = defaultValue
            Dim stateValue As String = GlobalStateAsString(stateName, connection)
            If stateValue = "" Then
                returnValue = defaultValue
            ElseIf Not Long.TryParse(stateValue, NumberStyles.Any, CultureInfo.InvariantCulture, returnValue) Then
                returnValue = defaultValue
            End If
            Return returnValue
        End Get
        Set(ByVal value As Long)
            GlobalStateAsString(stateName, connection) = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property
    ''' <summary>
    ''' The getter reads StateValue through a scalar query, and a missing row or NULL gives "". The
    ''' setter opens the row with a single-row update lock, adds it with StateName if it does not
    ''' exist, sets StateValue and writes it back. Failures there only produce a message. A value
    ''' must fit the GLOBALSTATE_MAXLENGTH_VALUE width that GlobalState_VerifyTableExists creates.
    ''' </summary>
    Public Property GlobalStateAsString(ByVal stateName As String, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim sqlString As String = "SELECT GlobalState.StateValue FROM GlobalState WHERE (((GlobalState.StateName)='" & Replace(stateName, "'", "''") & "'));"
            Return GetSingleValueAsString(sqlString, connection, "", SINGLEVALUE_COMMAND_TIMEOUT)
        End Get
        Set(ByVal value As String)
            Dim sqlString As String = "SELECT GlobalState.* FROM GlobalState WHERE (((GlobalState.StateName)='" & Replace(stateName, "'", "''") & "'));"
            Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.SingleRowUpdate)
            If qData IsNot Nothing Then
                Try
                    If qData.EOF Then
                        qData.AddNew()
                        qData("StateName", False) = stateName
                    End If
                    qData("StateValue", False) = value
                    qData.Update(clsDPDataSetWrapper.UpdateTypeEnum.Normal, False, "")
                Catch ex As Exception
                    GenerateMessage("Exception setting global state '" & stateName & "' to '" & value & "': " & ex.Message, clsDPMessage.MessageSeverity.Severity_Error)
                Finally
                    qData.Close()
                    qData = Nothing
                End Try
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Turns arbitrary text into a name usable for tables, columns, relationships and indexes.
    ''' Every character other than letters, digits, "_", "@", "#" and "$" becomes "_". Unless
    ''' asSuffix is set, a leading character other than a letter, "_", "@" or "#" gets "_" put in
    ''' front of it. For example, "2nd Qtr-Sales" gives "_2nd_Qtr_Sales", or "2nd_Qtr_Sales" as a
    ''' suffix.
    ''' </summary>
    Public Shared Function CleanObjectName(ByVal objectName As String, Optional ByVal asSuffix As Boolean = False) As String
        'Replace disallowed characters with an underscore
        'changes made, false positive tests
        '#, $, @, _ are fine in table, field, relationship, index names
        'changes made, false negative tests
        '" is not allowed anywhere in the name
        '-  is not allowed as the first character in the name
        Dim returnValue As String = objectName
        ' The bound reuses 255 from GLOBALSTATE_MAXLENGTH_VALUE as the highest character code.
        ' Codes above 127 come from Chr in the system code page, so which non-ASCII characters are
        ' replaced depends on that code page.
        For ascVal As Integer = 0 To GLOBALSTATE_MAXLENGTH_VALUE
            If Not (ascVal >= 97 And ascVal <= 122) Then        'a-z
                If Not (ascVal >= 65 And ascVal <= 90) Then     'A-Z
                    If Not (ascVal >= 48 And ascVal <= 57) Then 'digits (not as leading character)
                        If Not (ascVal = 95 Or ascVal = 64 Or ascVal = 35 Or ascVal = 36) Then 'these values have been verified good in all positions
                            returnValue = returnValue.Replace(Chr(ascVal), "_")
                        End If
                    End If
                End If
            End If
        Next ascVal
        If Not asSuffix Then
            If returnValue.Length > 0 Then
                Dim ascVal As Integer = Asc(returnValue.Substring(0, 1))
                If Not (ascVal >= 97 And ascVal <= 122) Then        'a-z
                    If Not (ascVal >= 65 And ascVal <= 90) Then     'A-Z
                        If Not (ascVal = 95 Or ascVal = 64 Or ascVal = 35) Then 'these values have been verified good as first characters
                            returnValue = "_" & returnValue
                        End If
                    End If
                End If
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' For example, ("Total", "Orders", "Qty", True) gives "[Orders].[Qty] AS [Total],"; with no
    ''' table and no alias the result is just "[Qty]".
    ''' </summary>
    Public Shared Function ConstructColumnNameForQuery(ByVal aliasName As String, ByVal tableName As String, ByVal columnName As String, Optional ByVal endNameWithComma As Boolean = False) As String
        Dim returnValue As String = ""
        If tableName <> "" Then
            returnValue = "[" & tableName & "].[" & columnName & "]"
        Else
            returnValue = "[" & columnName & "]"
        End If
        If aliasName <> "" Then returnValue &= " AS [" & aliasName & "]"
        If endNameWithComma Then returnValue &= ","
        Return returnValue
    End Function

    ''' <summary>
    ''' operation is inserted raw between the two operands, both qualified by the same table. For
    ''' example, ("Net", "Orders", "Qty", "Price", "*") gives "([Orders].[Qty]*[Orders].[Price]) AS
    ''' [Net],". The trailing comma is on by default here, unlike ConstructColumnNameForQuery.
    ''' </summary>
    Public Shared Function ConstructMathColumnForQuery(ByVal aliasName As String, ByVal tableName As String, ByVal columnName1 As String, ByVal columnName2 As String, ByVal operation As String, Optional ByVal endNameWithComma As Boolean = True) As String
        Dim returnValue As String = "("
        If tableName <> "" Then
            returnValue &= "[" & tableName & "].[" & columnName1 & "]"
        Else
            returnValue &= "[" & columnName1 & "]"
        End If
        returnValue &= operation
        If tableName <> "" Then
            returnValue &= "[" & tableName & "].[" & columnName2 & "]"
        Else
            returnValue &= "[" & columnName2 & "]"
        End If
        returnValue &= ")"
        If aliasName <> "" Then returnValue &= " AS [" & aliasName & "]"
        If endNameWithComma Then returnValue &= ","
        Return returnValue
    End Function

    ''' <summary>
    ''' Produces DDL type text from ColumnDataTypeEnumString. Most types give their bare name.
    ''' nvarchar and varchar need a positive size, otherwise the result is "" as for type_unknown,
    ''' and an empty result never gets a NULL clause. For example, (nvarchar, 50, True) gives
    ''' "nvarchar(50) NULL", (int, 0, True, True) gives "int NOT NULL", and (varchar, 0) gives "".
    ''' Sizes given for other types, such as char or decimal, are ignored.
    ''' </summary>
    Public Shared Function ConvertDataTypeToString(ByVal dataType As ColumnDataTypeEnum, Optional ByVal definedSize As Integer = 0, Optional ByVal includeDefaultNullSetting As Boolean = False, Optional ByVal forceNotNullable As Boolean = False) As String
        Dim returnValue As String
        Dim canBeNull As Boolean = Not forceNotNullable
        returnValue = ColumnDataTypeEnumString(dataType)
        Select Case dataType
            Case ColumnDataTypeEnum.type_unknown
                returnValue = ""
            Case ColumnDataTypeEnum.type_nvarchar, ColumnDataTypeEnum.type_varchar
                If definedSize > 0 Then
                    returnValue &= "(" & definedSize & ")"
                Else
                    returnValue = ""
                End If
        End Select
        If returnValue <> "" Then
            If includeDefaultNullSetting Then
                If Not canBeNull Then returnValue &= " NOT"
                returnValue &= " NULL"
            End If
        End If

        Return returnValue

    End Function

#Region "Database value formatting"
    Public ReadOnly Property DatabaseValue_Boolean(ByVal valueToTranslate As Boolean) As String
        Get
            If valueToTranslate Then
                Return DatabaseValue_True
            Else
                Return DatabaseValue_False
            End If
        End Get
    End Property
    ''' <summary>
    ''' The output is DateDelimiter, then the date in Format_Date_DBCompatible, then DateDelimiter.
    ''' The invariant culture keeps the AM and PM designators as "AM" and "PM" on every machine, and
    ''' with includeTimeFormat False only the yyyy-MM-dd part is written.
    ''' </summary>
    Public ReadOnly Property DatabaseValue_Date(ByVal dateValue As Date, Optional ByVal includeTimeFormat As Boolean = True) As String
        Get
            Return DateDelimiter & dateValue.ToString(Format_Date_DBCompatible(includeTimeFormat), CultureInfo.InvariantCulture) & DateDelimiter
        End Get
    End Property
    Public ReadOnly Property DatabaseValue_Double(ByVal doubleValue As Double) As String
        Get
            Return doubleValue.ToString(CultureInfo.InvariantCulture)
        End Get
    End Property
    ''' <summary>
    ''' Uses a 12-hour clock with a designator, so 14:05 prints as "02:05:00 PM"; subclasses can
    ''' override the format for their engine.
    ''' </summary>
    Public Overridable ReadOnly Property Format_Date_DBCompatible(Optional ByVal includeTimeFormat As Boolean = True) As String
        Get
            Dim returnValue As String = "yyyy-MM-dd"
            If includeTimeFormat Then returnValue &= " hh:mm:ss tt"
            Return returnValue
        End Get
    End Property
#End Region

#Region "Database version and configuration Functions"
    ''' <summary>
    ''' Guarded by the "Database Version Check" database semaphore, so one client at a time compares
    ''' the stored version with 13. Below 13 with allowUpgrade, an existing database (version above
    ''' 0) is migrated after a Yes/No prompt, while a version of 0 migrates without asking. On an
    ''' idle computer the upgrade is not done: waitToContinue is set and the result is a "declined"
    ''' failure. Above 13 the method shows a notice, sets waitToContinue and fails. Exactly 13
    ''' succeeds with nothing done.
    ''' </summary>
    Public Function CheckVersion(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef waitToContinue As Boolean, ByVal allowUpgrade As Boolean) As Boolean
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        If GetSemaphore("Database Version Check", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.WaitUnlessStopped, SEMAPHORE_DATABASE_VERSION_CHECK_MINUTES, False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then
            Try
                Dim version As Long = DatabaseVersion(connection)
                If version < 13 Then
                    If allowUpgrade Then
                        If version > 0 Then
                            If IsComputerIdle(-1) Then
                                waitToContinue = True
                                success = True
                                allowUpgrade = False
                            Else
                                ' The prompt is modal and blocks this thread while the version
                                ' semaphore is held. Other clients can take the semaphore once its
                                ' 5-minute lease has passed.
                                Dim prompt As New frmDPPromptYesNo("Upgrade Database?", "This version of SelraDor needs to upgrade your database. Any previous versions will no longer be able to use it." & vbCrLf & vbCrLf & "Upgrade the database now?")
                                If prompt.ShowDialog = DialogResult.No Then allowUpgrade = False
                            End If
                        End If
                        If allowUpgrade Then
                            ' MigrateDB starts from the stored version cast to its enum. The
                            ' version row is set to 13 only after it succeeds, so a failed
                            ' migration leaves the old number and the next check tries again.
                            success = MigrateDB(CType(CInt(version), modDPDatabase_MigrateDB.DatabaseVersionEnum), connection)
                            If success Then
                                GlobalStateAsLong(GLOBALSTATE_INFINITY_DATABASE_VERSION, connection, 0) = 13
                            End If
                        Else
                            success = False
                            errorMessage = "Version upgrade declined."
                        End If
                    Else
                        success = False
                        errorMessage = "Version upgrade not permitted."
                    End If
                ElseIf version > 13 Then
                    Dim prompt As New frmDPPromptOk("Software Out-of-Date", "This version of SelraDor is expecting an older version of the database." & vbCrLf & vbCrLf & "Another client has updated the database with new information. Please make sure all clients are running the same version of the software.")
                    prompt.ShowDialog()
                    waitToContinue = True
                    success = False
                    errorMessage = "Software out of date."
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
            Finally
                ' Released in Finally, so a failed upgrade or an exception does not keep other
                ' clients waiting for the whole lease.
                ReleaseSemaphore("Database Version Check", connection, True, False, True)
            End Try
        Else
            success = False
            errorMessage = "Could not get version check semaphore."
        End If
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return success
    End Function
    ''' <summary>
    ''' A Long property over an Int32 field. A value below 1 means there is no ID, which makes
    ''' GetSemaphore and ReleaseSemaphore refuse unless the caller allows it.
    ''' </summary>
    Public Property DatabaseComputerID() As Long
        Get
            Return m_ComputerID
        End Get
        Set(ByVal value As Long)
            m_ComputerID = value
        End Set
    End Property
    Public ReadOnly Property ConnectionCount() As Integer
        Get
            Return m_ConnectionCount
        End Get
    End Property
    ''' <summary>
    ''' Returns a fraction, not a percent: 500 MB of 2000 MB gives 0.25. The result is 0 when either
    ''' size is 0 (unknown) and -1 when the maximum is -1 (unlimited). Both sizes are rounded to
    ''' whole megabytes by CInt first.
    ''' </summary>
    Public ReadOnly Property DatabasePercentMaxSize(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            Dim currentSizeInMB As Integer = CInt(DatabaseSizeInMB(connection))
            Dim maximumSizeInMB As Integer = CInt(DatabaseMaxSizeInMB(connection))
            If currentSizeInMB = 0 OrElse maximumSizeInMB = 0 Then
                Return 0
            ElseIf maximumSizeInMB = -1 Then 'database can grow to consume the drive it is on
                Return -1
            Else
                Return (CDbl(currentSizeInMB) / CDbl(maximumSizeInMB))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the sizes through the global g_DBAccess instance rather than this object. For example,
    ''' 500 MB used of 2000 MB gives "500MB / 2000MB (25%)", with the percent formatted as P0 in the
    ''' current culture. A maximum of 0 or -1 gives "500MB (no maximum)", and no size at all gives
    ''' "n/a".
    ''' </summary>
    Public ReadOnly Property DatabaseSizeReport(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim currentSizeInMB As Integer = CInt(g_DBAccess.DatabaseSizeInMB(connection))
            Dim result As String
            If currentSizeInMB > 0 Then
                Dim maxSizeInMB As Integer = CInt(g_DBAccess.DatabaseMaxSizeInMB(connection))
                Dim percentMax As Double = g_DBAccess.DatabasePercentMaxSize(connection)
                result = currentSizeInMB & "MB"
                If maxSizeInMB > 0 Then
                    result &= " / " & maxSizeInMB & "MB (" & percentMax.ToString("P0") & ")"
                Else
                    result &= " (no maximum)"
                End If
            Else
                result = "n/a"
            End If
            Return result
        End Get
    End Property
    ''' <summary>
    ''' The result is 0 when no version row exists or its text cannot be parsed; CheckVersion then
    ''' migrates without prompting.
    ''' </summary>
    Public ReadOnly Property DatabaseVersion(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Int64
        Get
            Return GlobalStateAsLong(GLOBALSTATE_INFINITY_DATABASE_VERSION, connection, 0)
        End Get
    End Property
    Public ReadOnly Property HaveOpenConnection() As Boolean
        Get
            Return (m_ConnectionCount > 0)
        End Get
    End Property
    Public Property ImportSharedDirectory(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Return GlobalStateAsString(GLOBALSTATE_IMPORT_SHARED_DIRECTORY, connection)
        End Get
        Set(ByVal value As String)
            GlobalStateAsString(GLOBALSTATE_IMPORT_SHARED_DIRECTORY, connection) = value
        End Set
    End Property
    ''' <summary>
    ''' Subclasses override these to describe their engine; the base class answers False to each.
    ''' </summary>
    Public Overridable ReadOnly Property IsLocalDB As Boolean
        Get
            Dim returnValue As Boolean = False
            Return returnValue
        End Get
    End Property
    Public Overridable ReadOnly Property IsServerComputer As Boolean
        Get
            Dim returnValue As Boolean = False
            Return returnValue
        End Get
    End Property
    Public Overridable ReadOnly Property UsingSQLServer As Boolean
        Get
            Dim returnValue As Boolean = False
            Return returnValue
        End Get
    End Property
#End Region

#Region "Database access routines for internal use in database server classes"

    ''' <summary>
    ''' A connection that is already Closed is just dropped. If Close throws, the caller's reference
    ''' is kept and the exception is recorded under the action "ReleaseConnection".
    ''' </summary>
    Protected Function CloseConnection(ByRef connection As clsDPDatabaseConnectionWrapper, Optional ByVal allowErrorMessages As Boolean = True) As Boolean
        'only set connection object to NOTHING after closing it
        'Returns FALSE on error, TRUE on success
        Dim success As Boolean = True
        Try
            If Not connection Is Nothing Then
                If connection.State <> ConnectionState.Closed Then connection.Close()
                connection = Nothing
            End If
        Catch ex As Exception
            HandleException(ex, , "ReleaseConnection", allowErrorMessages)
            success = False
        End Try
        Return success
    End Function

    Protected Function ExecuteSQLWithErrorCatch(ByVal sqlString As String, ByRef canRetry As Boolean, ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper, Optional ByVal commandTimeout As Int64 = DEFAULT_COMMAND_TIMEOUT, Optional ByVal forMaintenance As Boolean = False, Optional ByVal returnIdentityValue As Boolean = False, Optional ByRef identityValue As Long = 0) As Boolean

        'NOTE: This function returns true on success, but it also already calls handleerror for any fail
        Dim success As Boolean = True

        canRetry = False
        Dim gotConnection As Boolean = False
        If OpenConnectionIfNeeded(connection, gotConnection, True, forMaintenance, "ExecuteSQL:" & sqlString) Then
            Try
                Dim cmdObject As Data.Common.DbCommand = GetCommandObject(sqlString, connection)
                If Not (cmdObject Is Nothing) Then
                    ' The in-memory AddIdentityRow semaphore is held from before the insert until
                    ' after the identity has been read. Inserts through this object that return an
                    ' identity therefore run one at a time.
                    If returnIdentityValue Then GetAddIdentityRowSemaphore()
                    Try
                        cmdObject.CommandTimeout = commandTimeout
                        cmdObject.ExecuteNonQuery()
                        If returnIdentityValue Then
                            cmdObject.CommandText = "SELECT @@IDENTITY"
                            ' @@IDENTITY is the last identity value made in this session in any
                            ' table, including values made by triggers. A result of 0 counts as
                            ' failure, and a NULL result makes CLng throw into the Catch.
                            identityValue = CLng(cmdObject.ExecuteScalar)
                            success = (identityValue <> 0)
                        End If
                    Catch ex As Exception
                        errorMessage = "General exception executing SQL: " & ex.Message & " with timeout " & commandTimeout & " for SQL: " & cmdObject.CommandText
                        success = False
                    Finally
                        If returnIdentityValue Then ReleaseAddIdentityRowSemaphore()
                        cmdObject.Dispose()
                        cmdObject = Nothing
                    End Try
                Else
                    errorMessage = "Could not get cmdObject."
                    success = False
                End If
            Catch ex As Exception
                errorMessage = "Exception: " & ex.Message
                success = False
            End Try

            'Close connection, but take care of errors with that
            If Not CloseConnectionIfNeeded(connection, gotConnection, True) Then
                success = False
                errorMessage = "Could not close connection."
            End If
        Else
            success = False
            errorMessage = "Could not open connection."
        End If

        Return success
    End Function

#End Region

#Region "Name generation"
    ''' <summary>
    ''' Example: "Orders" gives "[SelraDor].[dbo].[Orders]" (DatabasePath, the database this access
    ''' object was made for), naming that database whatever the connection's current database is.
    ''' The name is bracketed but not escaped.
    ''' </summary>
    Public Function ExplicitTableReference(ByVal tablename As String) As String
        Return "[" & DatabasePath & "].[dbo].[" & tablename & "]"
    End Function
#End Region

#Region "Error handling"
    ''' <summary>
    ''' Wraps the text in a clsDPMessage, with the optional connection, and invokes every registered
    ''' handler. With no handler it goes to HandleEmptyDelegate instead. Any exception from building
    ''' or handling the message is caught here, so reporting does not break the database operation
    ''' that called it.
    ''' </summary>
    Protected Sub GenerateMessage(ByVal text As String, Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        Try
            If Not m_Delegate_MessageGenerated Is Nothing Then
                Dim infinityMessage As New clsDPMessage(text, severity, True, connection)
                m_Delegate_MessageGenerated(infinityMessage)
            Else
                HandleEmptyDelegate("MessageGenerated: " & text)
            End If
        Catch ex As Exception
            'Do Nothing
        End Try
    End Sub
    ''' <summary>
    ''' For example, location "GetSemaphore" gives "GetLastError (GetSemaphore):
    ''' &lt;prefix&gt;&lt;description&gt; (err#N) (N), with SQL: &lt;sql&gt;". The number appears
    ''' twice because m_LastErrorMessage already ends with it.
    ''' </summary>
    Public Function GetLastError(Optional ByVal location As String = "") As String
        Dim returnValue As String = "GetLastError"
        returnValue &= " (" & location & "): "
        If m_LastErrorMessage = "" Then
            returnValue &= "No error information available."
        Else
            returnValue = returnValue & m_LastErrorMessage & " (" & m_LastErrorNumber & "), with SQL: " & m_LastErrorSQL
        End If
        Return returnValue
    End Function
    ''' <summary>
    ''' Counts connection failures in a time window. The initial zero date, or a gap of more than
    ''' CONNECTIONERRORS_RESETMINUTES, restarts the count at 1. Reaching
    ''' CONNECTIONERRORS_FAILIFREACH escalates and resets the count, and allowErrorMessages is ByRef
    ''' so the caller also sees it switched on.
    ''' </summary>
    Protected Sub HandleConnectionError(Optional ByRef allowErrorMessages As Boolean = False)
        If Math.Abs(DateDiff(DateInterval.Minute, Now, m_LastConnectionFailure)) > CONNECTIONERRORS_RESETMINUTES Then
            m_ConnectionFailureErrors = 1
        Else
            m_ConnectionFailureErrors += 1
        End If
        m_LastConnectionFailure = Now
        If m_ConnectionFailureErrors >= CONNECTIONERRORS_FAILIFREACH Then
            allowErrorMessages = True
            Call Engine_HandleConnectionError("connection errors")
            m_ConnectionFailureErrors = 0
        End If
    End Sub
    Protected Sub HandleConsistencyError(ByVal description As String)
        Call Engine_HandleDatabaseFail("consistency error")
    End Sub
    Protected Sub HandleEmptyDelegate(ByVal delegateName As String)
        'Do Nothing
    End Sub

    ''' <summary>
    ''' Central error sink. It records the number, the prefixed description and the SQL for
    ''' GetLastError. It then sorts the error by number or by phrases in the description into
    ''' timeout or deadlock, connection failure, consistency check, or out of memory, and feeds the
    ''' matching counter or escalation. A message goes out only when messagePrefix is non-empty and
    ''' messages are allowed: the full text and SQL go to the application log, and a shorter message
    ''' points to that log file.
    ''' </summary>
    Protected Sub HandleError(ByVal number As Long, ByVal description As String, Optional ByVal sqlString As String = "", Optional ByVal messagePrefix As String = "", Optional ByVal allowErrorMessages As Boolean = False, Optional ByVal ignoreTimeoutErrors As Boolean = False)
        m_LastErrorNumber = number
        m_LastErrorMessage = messagePrefix & description & " (err#" & number & ")"
        m_LastErrorSQL = sqlString

        ' The first matching branch wins, so a description that contains both a timeout phrase and
        ' "Connection failure" counts only as a timeout. ignoreTimeoutErrors skips the timeout
        ' counter but still keeps the later branches from running.
        If number = -2147217871 OrElse number = -2144677259 OrElse _
        description.Contains("0x80040E31") OrElse description.Contains("0x802AD275") OrElse description.Contains("Timeout expired") OrElse description.Contains("Lock request time out period expired") OrElse description.Contains("deadlocked on lock") Then
            If Not ignoreTimeoutErrors Then HandleTimeoutError(allowErrorMessages, sqlString)
        ElseIf description.Contains("0x80131904") OrElse description.Contains("Connection failure") OrElse description.Contains("Named Pipes Provider") OrElse _
        description.Contains("An error has occurred while establishing a connection to the server.") Then
            HandleConnectionError(allowErrorMessages)
        ElseIf description.Contains("DBCC CHECKDB") Then
            ' Consistency and out-of-memory errors switch messages on whatever the caller asked
            ' for.
            allowErrorMessages = True
            HandleConsistencyError(description)
        ElseIf number = -2147024882 OrElse description.Contains("0x8007000E") OrElse description.Contains("System resource exceeded.") Then
            allowErrorMessages = True
            HandleOutOfMemoryError()
        End If

        Dim severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error
        ' With an empty prefix no message is sent even for these errors; the counters, the
        ' escalations and the last-error fields are the only effects.
        If messagePrefix <> "" Then
            If allowErrorMessages Then
                Dim message As String = messagePrefix & description
                If number <> 0 Then message &= " (err#" & number & ")"
                message &= "."
                Try
                    ' Logging failures are ignored, so the message is still sent, just without the
                    ' pointer to the log file.
                    Dim logMessage As String = Now & vbTab & message & vbCrLf & sqlString
                    My.Application.Log.WriteEntry(logMessage, TraceEventType.Error, 0)
                    message = message & " See log entry for complete message: " & My.Application.Log.DefaultFileLogWriter.FullLogFileName.ToString
                Catch ex As Exception
                    'Ignore any error here
                End Try
                GenerateMessage(message, severity)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adapts an exception for HandleError. The number is ErrorCode, the HRESULT, for SqlClient and
    ''' OleDb exceptions and 0 for others. The prefix is "Exception during &lt;action&gt;: ", which
    ''' is never empty, so a message goes out whenever allowErrorMessages is True.
    ''' </summary>
    Protected Sub HandleException(ByVal ex As Exception, Optional ByVal sqlString As String = "", Optional ByVal action As String = "", Optional ByVal allowErrorMessages As Boolean = False, Optional ByVal ignoreTimeoutErrors As Boolean = False)
        Dim message As String = ex.Message
        Dim messageNumber As Integer = 0

        If TypeOf (ex) Is System.Data.SqlClient.SqlException Then
            Dim exSql As System.Data.SqlClient.SqlException = ex
            messageNumber = exSql.ErrorCode
        ElseIf TypeOf (ex) Is System.Data.OleDb.OleDbException Then
            Dim exOle As System.Data.OleDb.OleDbException = ex
            messageNumber = exOle.ErrorCode
        End If
        HandleError(messageNumber, message, sqlString, "Exception during " & action & ": ", allowErrorMessages, ignoreTimeoutErrors)
    End Sub
    Protected Sub HandleOutOfMemoryError()
        Call Engine_HandleMemoryError("")
    End Sub
    ''' <summary>
    ''' Works like HandleConnectionError, but with a window of TIMEOUTERRORS_RESETMINUTES and timed
    ''' by GetDatabaseTime, which needs no query once the clock offset is cached. The escalation
    ''' text gives the count and the last query, for example "10 timeouts, check indices, last
    ''' query: SELECT ...".
    ''' </summary>
    Protected Sub HandleTimeoutError(Optional ByRef allowErrorMessages As Boolean = False, Optional ByVal lastQuery As String = "")
        Dim databaseTime As Date = GetDatabaseTime()
        If Math.Abs(DateDiff(DateInterval.Minute, databaseTime, m_LastTimeoutError)) > TIMEOUTERRORS_RESETMINUTES Then
            m_TimeoutErrors = 1
        Else
            m_TimeoutErrors += 1
        End If
        m_LastTimeoutError = databaseTime
        If m_TimeoutErrors >= TIMEOUTERRORS_FAILIFREACH Then
            allowErrorMessages = True
            Dim message As String = m_TimeoutErrors & " timeouts, check indices"
            If lastQuery <> "" Then message &= ", last query: " & lastQuery

            Call Engine_HandleConnectionError(message)
            m_TimeoutErrors = 0
        End If
    End Sub
    Public Function HaveSevereError() As Boolean
        Return m_HaveSevereError
    End Function
    ''' <summary>
    ''' Clears the timeout and connection windows, the last-error text and the cached clock offset,
    ''' so the next GetDatabaseTime queries the server again. m_LastErrorNumber keeps its value.
    ''' </summary>
    Protected Sub ResetFailCounts()
        m_TimeoutErrors = 0
        m_LastTimeoutError = Date.FromOADate(0)
        m_HaveSevereError = False
        m_GotDatabaseTimeOffset = False
        m_ConnectionFailureErrors = 0
        m_LastConnectionFailure = Date.FromOADate(0)
        m_LastErrorMessage = ""
        m_LastErrorSQL = ""
    End Sub


#End Region

#Region "Database Index handling"
    ''' <summary>
    ''' Packs up to ten column names into an array and passes it, with the index number and the
    ''' primary-key and rebuild settings, to the engine's CreateIndex. Packing stops at the first
    ''' empty optional name, so later names are ignored: ("A", "B", "", "D") builds {"A", "B"}.
    ''' column1 is always included. An exception from CreateIndex becomes False with a debug-level
    ''' message.
    ''' </summary>
    Public Function VerifyIndex(ByVal tableName As String, ByVal makePrimaryKey As Boolean, ByVal indexNumber As Int32, ByVal forceRebuildIfExists As Boolean, ByVal rebuildFragmentationThreshold As Double, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByVal column1 As String, Optional ByVal column2 As String = "", Optional ByVal column3 As String = "", Optional ByVal column4 As String = "", Optional ByVal column5 As String = "", Optional ByVal column6 As String = "", Optional ByVal column7 As String = "", Optional ByVal column8 As String = "", Optional ByVal column9 As String = "", Optional ByVal column10 As String = "") As Boolean
        'Verifies whether the index specified with the fields is or is not on the database.
        'sets success, and returns success.
        ' Then, create the specified index.
        ' if you try to change an existing index, change the parameters here and then change them in the MigrateDB.VerifyDatabaseRelationship too
        Dim success As Boolean = True
        Dim columnArray() As String = {column1} 'Initializes the array with first column
        If column2 <> "" Then
            ReDim Preserve columnArray(1)
            columnArray(1) = column2
            If column3 <> "" Then
                ReDim Preserve columnArray(2)
                columnArray(2) = column3
                If column4 <> "" Then
                    ReDim Preserve columnArray(3)
                    columnArray(3) = column4
                    If column5 <> "" Then
                        ReDim Preserve columnArray(4)
                        columnArray(4) = column5
                        If column6 <> "" Then
                            ReDim Preserve columnArray(5)
                            columnArray(5) = column6
                            If column7 <> "" Then
                                ReDim Preserve columnArray(6)
                                columnArray(6) = column7
                                If column8 <> "" Then
                                    ReDim Preserve columnArray(7)
                                    columnArray(7) = column8
                                    If column9 <> "" Then
                                        ReDim Preserve columnArray(8)
                                        columnArray(8) = column9
                                        If column10 <> "" Then
                                            ReDim Preserve columnArray(9)
                                            columnArray(9) = column10
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Try
            success = CreateIndex(tableName, columnArray, makePrimaryKey, indexNumber, forceRebuildIfExists, rebuildFragmentationThreshold, connection, errorMessage)
        Catch ex As Exception
            success = False
            GenerateMessage("Exception during VerifyIndex for " & tableName & ": " & ex.Message, clsDPMessage.MessageSeverity.Severity_Debug_Error)
        End Try
        Return success
    End Function
    ''' <summary>
    ''' Chainable like ColumnExistsWithCheck: once success is False, later calls do nothing, so a
    ''' list of index checks can share one flag and one errorMessage.
    ''' </summary>
    Public Sub Database_VerifyIndexWithCheck(ByRef success As Boolean, ByVal tableName As String, ByVal makePrimaryKey As Boolean, ByVal indexNumber As Int32, ByVal forceRebuildIfExists As Boolean, ByVal rebuildFragmentationThreshold As Double, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByVal column1 As String, Optional ByVal column2 As String = "", Optional ByVal column3 As String = "", Optional ByVal column4 As String = "", Optional ByVal column5 As String = "", Optional ByVal column6 As String = "", Optional ByVal column7 As String = "", Optional ByVal column8 As String = "", Optional ByVal column9 As String = "", Optional ByVal column10 As String = "")
        'Verifies whether the index exists in the table
        If success = True Then
            success = VerifyIndex(tableName, makePrimaryKey, indexNumber, forceRebuildIfExists, rebuildFragmentationThreshold, connection, errorMessage, column1, column2, column3, column4, column5, column6, column7, column8, column9, column10)
        End If
    End Sub

#End Region

#Region "Database semaphores"
    ''' <summary>
    ''' Takes a named database semaphore row for this computer and thread, trying again until
    ''' maxMinutes pass. NoWait tries once; WaitUnlessStopped keeps trying until
    ''' Status_StopImmediately reports a stop; any other wait type keeps trying until the deadline.
    ''' Each failed try sleeps a random 0.5 to 1 second so competing clients do not retry in step.
    ''' maxMinutes is also written as the lease, after which other callers may take the semaphore.
    ''' </summary>
    Public Function GetSemaphore(ByVal semaphoreName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal semaphoreWaitType As clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum = clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.WaitUnlessStopped, Optional ByVal maxMinutes As Int16 = 1, Optional ByVal allowNoComputerID As Boolean = False, Optional ByVal errorReporting As clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum = clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) As Boolean
        Dim gotSemaphore As Boolean = False
        ' A computer ID of 1 or more is required unless allowNoComputerID is set; without one,
        ' GetSemaphoreWithCatch records -1 as the holder.
        If m_ComputerID < 1 AndAlso Not allowNoComputerID Then
            If errorReporting <> clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportNone Then
                GenerateMessage("GetSemaphore called for " & semaphoreName & " with no computer ID.", clsDPMessage.MessageSeverity.Severity_Error)
            End If
            gotSemaphore = False
        Else
            Dim ownerComputerID As Integer = 0
            Dim ownerThreadID As Integer = 0
            Dim lastOwnerComputerID As Integer = 0
            Dim lastOwnerThreadID As Integer = 0
            Dim ownerCount As Integer = 0
            Dim loopCount As Integer = 0
            Dim keepTrying As Boolean = True
            ' UtcNow keeps the deadline from shifting with daylight-saving changes in local time.
            Dim endTime As Date = Date.UtcNow.AddSeconds(maxMinutes * 60)
            Dim errorMessage As String = ""
            Dim severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error
            While Not gotSemaphore And keepTrying
                loopCount += 1
                If connection IsNot Nothing AndAlso connection.State = ConnectionState.Closed Then
                    GenerateMessage("MF_GetSemaphore connection closed with loopCount=" & loopCount, clsDPMessage.MessageSeverity.Severity_Debug_Error)
                End If
                gotSemaphore = GetSemaphoreWithCatch(semaphoreName, connection, maxMinutes, ownerComputerID, ownerThreadID, errorReporting <> clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportNone, errorMessage)
                If Not gotSemaphore Then
                    ' ownerCount counts changes of holder across tries by comparing each holder
                    ' with the previous one. Holders A, A, B, A give 3.
                    If ownerComputerID <> 0 Then
                        If ownerComputerID <> lastOwnerComputerID OrElse ownerThreadID <> lastOwnerThreadID Then
                            ownerCount += 1
                            lastOwnerComputerID = ownerComputerID
                            lastOwnerThreadID = ownerThreadID
                        End If
                    End If
                    Select Case semaphoreWaitType
                        Case clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait
                            keepTrying = False
                        Case clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.WaitUnlessStopped
                            keepTrying = Not Status_StopImmediately(False)
                    End Select
                    ' A failure with owner 0 means the row could not be read or taken, not that
                    ' someone holds it, so waiting would not help; the loop stops and the text
                    ' says so.
                    If keepTrying AndAlso ownerComputerID = 0 Then
                        keepTrying = False
                        errorMessage &= " FAILED WITHOUT IDENTIFYING A CURRENT OWNER."
                    End If
                    If keepTrying Then
                        ' Randomize reseeds from the timer, and Rnd returns a value in [0, 1), so
                        ' the pause is 500 to just under 1000 ms.
                        Randomize()
                        Dim sleepMilliseconds As Double = 500 + 500 * Rnd()
                        General_Status_Sleep(sleepMilliseconds / 1000, "Waiting #" & loopCount & " for Semaphore: " & semaphoreName, True, True, connection)
                        ' The deadline is checked after each sleep, so no new attempt starts once
                        ' it has passed.
                        keepTrying = (Date.UtcNow < endTime)
                        ' The wait summary and warning severity are used when all failures are to
                        ' be reported or at most one holder was seen. Otherwise only the last
                        ' attempt's own error text, if any, is reported at error severity.
                        If Not keepTrying AndAlso (errorReporting = clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll Or ownerCount < 2) Then
                            errorMessage = errorMessage & "Waited " & maxMinutes & " minutes with " & loopCount & " attempts. Held by " & ownerCount & " other clients."
                            severity = clsDPMessage.MessageSeverity.Severity_Warning
                        End If
                    End If
                End If
            End While
            If Not gotSemaphore Then
                Dim allowErrorMessages As Boolean = (errorReporting <> clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportNone)
                ' A failure with no holder ever seen is counted as a connection error.
                If ownerCount = 0 Then HandleConnectionError(allowErrorMessages)
                If allowErrorMessages AndAlso errorMessage <> "" Then
                    GenerateMessage("Failed to get semaphore '" & semaphoreName & "': " & errorMessage, severity)
                End If
            End If
        End If
        Return gotSemaphore
    End Function
    ''' <summary>
    ''' Makes one attempt on the semaphore row, read with the Semaphore lock type. A missing row is
    ''' inserted and taken. An existing row is taken when it is free (holder 0), already held by
    ''' this computer and thread, or held past HeldSince plus MaximumMinutes by database time;
    ''' otherwise the method returns False and passes back the current holder. For example, a row
    ''' held since 10:00 with 5 minutes is taken at database time 10:06, with a "Stealing
    ''' delinquent" warning naming the previous holder.
    ''' </summary>
    Protected Function GetSemaphoreWithCatch(ByVal semaphoreName As String, ByRef connection As clsDPDatabaseConnectionWrapper, ByVal maxMinutes As Int16, ByRef currentOwnerComputerID As Integer, ByRef currentOwnerThreadID As Integer, ByVal allowErrorMessages As Boolean, ByRef errorMessage As String) As Boolean
        Dim success As Boolean = True
        errorMessage = ""
        currentOwnerComputerID = 0
        currentOwnerThreadID = 0
        Dim computerID As Integer = m_ComputerID
        If computerID <= 0 Then computerID = -1
        Dim retry As Boolean = True
        Dim addedNew As Boolean = False
        Dim attemptCount As Integer = 0
        Dim heldSince As Date
        While retry
            retry = False
            attemptCount += 1
            Dim query As String = clsDPDatabaseSemaphore.QueryStringForSemaphoreName(semaphoreName)
            Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.Semaphore)
            If qData IsNot Nothing Then
                Dim takeSemaphore As Boolean = False
                Try
                    If qData.EOF Then
                        qData.AddNew()
                        qData("Name", False) = semaphoreName
                        takeSemaphore = True
                        addedNew = True
                    Else
                        currentOwnerComputerID = CInt(qData("HeldByComputerID", False))
                        currentOwnerThreadID = CInt(qData("HeldByThreadID", False))
                        ' Taking the row again needs the same computer and the same thread. A
                        ' computer ID of -1 never matches, so a caller without an ID cannot take
                        ' back its own hold before the lease expires.
                        If currentOwnerComputerID = 0 OrElse (currentOwnerComputerID = computerID AndAlso computerID <> -1 AndAlso currentOwnerThreadID = CurrentThreadID()) Then
                            takeSemaphore = True
                        Else
                            heldSince = CDate(qData("HeldSince", False))
                            Dim heldMinutes As Int16 = CShort(qData("MaximumMinutes", False))
                            ' Expiry uses database time on both sides, since HeldSince is written
                            ' with GetDatabaseTime, so differences between client clocks do not
                            ' matter.
                            If GetDatabaseTime(connection) > heldSince.AddSeconds(heldMinutes * 60) Then
                                takeSemaphore = True
                            Else
                                success = False
                            End If
                        End If
                    End If
                    If takeSemaphore Then
                        qData("HeldByComputerID", False) = computerID
                        qData("HeldByThreadID", False) = CurrentThreadID()
                        qData("HeldSince", False) = GetDatabaseTime(connection)
                        qData("MaximumMinutes", False) = maxMinutes
                        qData.Update(clsDPDataSetWrapper.UpdateTypeEnum.Normal, False, "")
                    End If
                Catch ex As Exception
                    errorMessage = "Exception: " & ex.Message
                    success = False
                    ' A failure right after inserting a new row on the first attempt gets one more
                    ' attempt, which reads the row as it then stands; a second failure is final.
                    If addedNew AndAlso attemptCount = 1 Then
                        retry = True
                        success = True
                    End If
                End Try
                qData.Close()
                qData = Nothing
            Else
                ' GetDataSetWrapper has already recorded its failure through HandleError, so
                ' GetLastError describes it.
                errorMessage = GetLastError("GetSemaphore")
                success = False
            End If
        End While
        If allowErrorMessages Then
            ' Success with a non-zero owner means the row was taken from another holder, or taken
            ' again by the same thread, and either case is reported as a warning.
            If success AndAlso currentOwnerComputerID > 0 Then
                If currentOwnerComputerID = computerID AndAlso currentOwnerThreadID = CurrentThreadID() Then
                    errorMessage = "Re-getting already owned database semaphore: " & semaphoreName
                Else
                    errorMessage = "Stealing delinquent database semaphore from " & Database_ComputerNameForComputerID(currentOwnerComputerID, connection) & "/" & currentOwnerThreadID & ": " & semaphoreName & " from " & heldSince.ToString & ", now " & GetDatabaseTime(connection).ToString
                End If
                GenerateMessage(errorMessage, clsDPMessage.MessageSeverity.Severity_Warning, connection)
            End If
        End If
        Return success
    End Function
    ''' <summary>
    ''' A read-only, single-attempt check that never takes the semaphore. It returns False when
    ''' there is no computer ID, no row or any error; clsDPDatabaseSemaphore makes the decision from
    ''' the row.
    ''' </summary>
    Public Function IsSemaphoreHeldOnAnotherThreadOrComputer(ByVal semaphoreName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim isHeld As Boolean = False
        If m_ComputerID > 0 Then
            Dim query As String = clsDPDatabaseSemaphore.QueryStringForSemaphoreName(semaphoreName)
            Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, DEFAULT_COMMAND_TIMEOUT, False)
            If qData IsNot Nothing Then
                Try
                    If Not qData.EOF Then
                        Dim semaphore As New clsDPDatabaseSemaphore(qData)
                        isHeld = semaphore.IsHeldOnAnotherThreadOrComputer(m_ComputerID, CurrentThreadID())
                    End If
                Catch ex As Exception
                End Try
                qData.Close()
                qData = Nothing
            End If
        End If
        Return isHeld
    End Function
    ''' <summary>
    ''' Checks the ID requirement, then makes one release attempt and reports a failure. A semaphore
    ''' held by someone else is not a failure: the method returns True and, with
    ''' generateMessageOnNotHeld, only gives a warning.
    ''' </summary>
    Public Function ReleaseSemaphore(ByVal semaphoreName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal generateMessageOnNotHeld As Boolean = True, Optional ByVal allowNoClientID As Boolean = False, Optional ByVal allowErrorMessages As Boolean = True) As Boolean
        Dim released As Boolean
        If m_ComputerID < 1 AndAlso Not allowNoClientID Then
            If allowErrorMessages Then
                GenerateMessage("ReleaseSemaphore called for " & semaphoreName & " with no client ID.", clsDPMessage.MessageSeverity.Severity_Error)
            End If
            released = False
        Else
            Dim success As Boolean = False
            Dim generalError As Boolean = False
            Dim errorMessage As String = ""
            ' A closed connection only produces a debug notice; the release is still attempted.
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Closed Then
                GenerateMessage("MF_ReleaseSemaphore called with closed connection.", clsDPMessage.MessageSeverity.Severity_Debug_Error)
            End If
            success = ReleaseSemaphoreWithCatch(semaphoreName, connection, generateMessageOnNotHeld, generalError, allowErrorMessages, errorMessage)
            If Not success And allowErrorMessages Then
                GenerateMessage("Failed to release semaphore '" & semaphoreName & "': " & errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
            End If
            released = success
        End If
        Return released
    End Function
    ''' <summary>
    ''' Clears the holder, setting computer and thread to 0, when the row is held by -1 (a holder
    ''' without an ID) or by this computer and thread. HeldSince and MaximumMinutes are left as they
    ''' are, and a holder of 0 counts as not held. A missing row returns False without generalError;
    ''' a read or update error returns False with generalError set.
    ''' </summary>
    Protected Function ReleaseSemaphoreWithCatch(ByVal semaphoreName As String, ByRef connection As clsDPDatabaseConnectionWrapper, ByVal generateMessageOnNotHeld As Boolean, ByRef generalError As Boolean, ByVal allowErrorMessages As Boolean, ByRef errorMessage As String) As Boolean
        Dim success As Boolean = True
        Dim ownerComputerID As Integer = 0
        Dim ownerThreadID As Integer = 0
        Dim notHeld As Boolean = False
        errorMessage = ""
        Dim computerID As Integer = m_ComputerID
        If computerID <= 0 Then computerID = -1
        generalError = False
        Dim query As String = clsDPDatabaseSemaphore.QueryStringForSemaphoreName(semaphoreName)
        Dim qData As clsDPDataSetWrapper = GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.Semaphore)
        If qData IsNot Nothing Then
            Try
                If qData.EOF Then
                    errorMessage = "Semaphore not found: " & semaphoreName
                    success = False
                Else
                    ownerComputerID = CInt(qData("HeldByComputerID", False))
                    ownerThreadID = CInt(qData("HeldByThreadID", False))
                    If ownerComputerID = -1 OrElse (ownerComputerID = computerID AndAlso ownerThreadID = CurrentThreadID()) Then
                        qData("HeldByComputerID", False) = 0
                        qData("HeldByThreadID", False) = 0
                        qData.Update(clsDPDataSetWrapper.UpdateTypeEnum.Normal, False, "")
                    Else
                        notHeld = True
                    End If
                End If
            Catch ex As Exception
                errorMessage = "Exception: " & ex.Message
                success = False
                generalError = True
            End Try
            qData.Close()
            qData = Nothing
        Else
            errorMessage = GetLastError("ReleaseSemaphore")
            success = False
            generalError = True
        End If
        If allowErrorMessages Then
            If notHeld Then
                If generateMessageOnNotHeld Then
                    ' Owner 0 means the semaphore is already free; otherwise the message names the
                    ' holder's computer and thread.
                    If ownerComputerID = 0 Then
                        errorMessage = "ReleaseSemaphore: semaphore not owned by any computer: " & semaphoreName
                    Else
                        errorMessage = "ReleaseSemaphore: semaphore owned by " & Database_ComputerNameForComputerID(ownerComputerID, connection) & "/" & ownerThreadID & ": " & semaphoreName
                    End If
                    GenerateMessage(errorMessage, clsDPMessage.MessageSeverity.Severity_Warning)
                End If
            End If
        End If
        Return success
    End Function
#End Region

End Class
