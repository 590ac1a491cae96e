' Implements the SQL Server side of clsDPDatabaseAccess by building T-SQL text and running it
' through the base-class helpers ExecuteSQL, GetDataSetWrapper, QueryHasData and the
' GetSingleValueAs functions. The SQL covers schema changes (procedures, tables, columns,
' indexes), maintenance (backup, shrink, index rebuild and reorganize, memory release) and server
' discovery. Connection settings given to the constructor are kept in private fields and turned
' into an ADO.NET connection string by ConnectionString, which GetCommandObject uses when no
' connection wrapper is passed. When the server name is the LocalDB instance, the constructor,
' DatabaseExistsOnServer and ReleaseResources also create, start and stop that instance with
' SqlLocalDB.exe. Database size figures are cached for a minute by RefreshDatabaseSizes and read
' through DatabaseSizeInMB and DatabaseMaxSizeInMB.
Imports Microsoft.SqlServer.Management.Smo
Imports System.ServiceProcess
Imports System.Data.Common
Imports System.Reflection

''' <summary>
''' This module is one of two modules that communicate with the database.
''' </summary>
''' <remarks></remarks>
Friend Class clsDPDatabaseAccess_SQLServer
    Inherits clsDPDatabaseAccess

    ''' <summary>
    ''' Seconds a cached size reading stays fresh in RefreshDatabaseSizes; DatabaseExistsOnServer
    ''' also reuses it as the connect and query timeout for servers that are not LocalDB.
    ''' </summary>
    Private Const DATABASE_SIZE_REFRESH_IN_SECONDS As Integer = 60

    ''' <summary>
    ''' Instance name passed to SqlLocalDB.exe for Create and Stop; it has to match the instance
    ''' part of LOCALDB_SERVERNAME, or IsLocalDB would never recognize the instance that was
    ''' started.
    ''' </summary>
    Public Const LOCALDB_INSTANCENAME As String = "SelraDor"
    ''' <summary>
    ''' IsLocalDB compares the configured server name with this value case-insensitively, so only
    ''' this exact instance counts as LocalDB and any other name is treated as an ordinary server.
    ''' </summary>
    Public Const LOCALDB_SERVERNAME As String = "(localdb)\SelraDor"
    ''' <summary>
    ''' Bare file name that LocalDBExecutableName falls back to when none of the known tool folders
    ''' holds the executable.
    ''' </summary>
    Private Const LOCALDB_EXECUTABLENAME As String = "SqlLocalDB.exe"

    ''' <summary>
    ''' These three values match SQL Server limits: 900 bytes per index key, 4096 columns in a
    ''' SELECT list and 1024 columns in an ordinary table. Of the three, only the per-table limit is
    ''' exposed here, through MaximumColumnsPerTable.
    ''' </summary>
    Public Const DATABASE_MAXIMUM_BYTES_PER_INDEXKEY As Integer = 900
    Public Const DATABASE_MAXIMUM_COLUMNS_PER_SELECT As Integer = 4096
    Public Const DATABASE_MAXIMUM_COLUMNS_PER_TABLE As Integer = 1024

    ''' <summary>
    ''' Upper bound on how long ReleaseMemory polls MemoryInUse before it restores the original
    ''' memory cap.
    ''' </summary>
    Private Const RELEASE_MEMORY_WAIT_SECONDS = 10
    ''' <summary>
    ''' Floor in MB applied by SetMaxMemory, and through it by ReleaseMemory, so a cap requested
    ''' through these methods is raised to at least this value.
    ''' </summary>
    Private Const MINIMUM_DATABASE_MEMORY_IN_MB = 512

    ''' <summary>
    ''' Upper-cased by the constructor; the Server setter stores its value as given, which is why
    ''' IsLocalDB upper-cases both sides of its comparison.
    ''' </summary>
    Private m_SQL_ServerName As String = ""
    ''' <summary>
    ''' With SQL Server authentication, ConnectionString adds uid and pwd, except for LocalDB; any
    ''' other setting produces integrated security.
    ''' </summary>
    Private m_SQL_AuthenticationType As AuthenticationTypeEnum = AuthenticationTypeEnum.WindowsAuthentication
    Private m_SQL_Username As String = ""
    Private m_SQL_Password As String = ""

    ''' <summary>
    ''' Set in the constructor and exposed as DatabasePath. A value of "*" makes BackupDatabase
    ''' refuse to run and makes ConnectionString leave the database out.
    ''' </summary>
    Private m_DatabaseName As String = ""
    ''' <summary>
    ''' Used and maximum size in MB. RefreshDatabaseSizes sets both together on a successful refresh
    ''' and leaves both untouched when a refresh fails.
    ''' </summary>
    Private m_DatabaseSizeInMB As Double = 0
    Private m_DatabaseMaxSizeInMB As Double = 0
    ''' <summary>
    ''' UTC time of the last size refresh; the initial #12/30/1899# marks "never refreshed" and
    ''' forces the first call to query.
    ''' </summary>
    Private m_DatabaseSizeUTCTime As Date = #12/30/1899#

    ''' <summary>
    ''' Stores the connection settings, with an empty alternateDatabase selecting SelraDor. For
    ''' LocalDB it runs SqlLocalDB "Create" with -s, which creates the SelraDor instance when it is
    ''' missing and starts it, so the first connection finds the instance running.
    ''' </summary>
    Public Sub New(ByVal strSQLServername As String, Optional ByVal authType As clsDPDatabaseAccess.AuthenticationTypeEnum = clsDPDatabaseAccess.AuthenticationTypeEnum.WindowsAuthentication, Optional ByVal strUsername As String = "", Optional ByVal strPassword As String = "", Optional ByVal alternateDatabase As String = "")
        m_SQL_ServerName = strSQLServername.ToUpper
        m_SQL_AuthenticationType = authType
        m_SQL_Username = strUsername
        m_SQL_Password = strPassword

        If alternateDatabase <> "" Then
            m_DatabaseName = alternateDatabase
        Else
            m_DatabaseName = "SelraDor"
        End If

        If IsLocalDB Then
            FileSystem_ExecuteCommand(LocalDBExecutableName(), "Create """ & LOCALDB_INSTANCENAME & """ -s")
        End If
    End Sub

    Public Overrides Function AddQuery(ByVal queryName As String, ByVal sqlString As String, ByVal parameterString As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strErrorMessage As String = ""
        Dim strSql As String = ""

        Try
            If StoredProcedureExists(queryName, connection) = False Then
                ' parameterString is inserted verbatim between the name and AS, so it must already
                ' be a valid T-SQL parameter list or an empty string.
                strSql = "CREATE PROCEDURE " & queryName & " " & parameterString & " AS BEGIN " & sqlString & " END"
                blnSuccess = ExecuteSQL(strSql, strErrorMessage, connection)
            Else
                strSql = "ALTER PROCEDURE " & queryName & " " & parameterString & " AS BEGIN " & sqlString & " END"
                blnSuccess = ExecuteSQL(strSql, strErrorMessage, connection)
            End If
        Catch ex As Exception
            blnSuccess = False
            HandleException(ex, strSql, "AddQuery", False)
        End Try

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Writes a full or differential backup of DatabasePath to targetPath, a path on the database
    ''' server's disk. WITH FORMAT starts a new media set, so any backup already in that file is
    ''' overwritten rather than appended to.
    ''' </summary>
    Public Overrides Function BackupDatabase(ByVal targetPath As String, ByVal differentialOnly As Boolean, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSql As String

        ' "*" means no database is selected, so the backup is refused without running SQL or
        ' logging a message.
        If DatabasePath = "*" Then
            blnSuccess = False
        Else
            ' Single quotes in the path are doubled so that a path such as C:\it's\db.bak stays
            ' inside the string literal.
            strSql = "BACKUP DATABASE " & DatabasePath & " TO DISK = '" & Replace(targetPath, "'", "''") & "'"
            If differentialOnly Then
                strSql &= " WITH FORMAT, DIFFERENTIAL;"
            Else
                strSql &= " WITH FORMAT;"
            End If

            ' The 14400 passed here as the timeout is written out again in the failure message
            ' below, so both places must change together.
            blnSuccess = ExecuteSQL(strSql, errorMessage, connection, False, 14400)

            If blnSuccess = False Then
                GenerateMessage("BackupDatabase failed (with timeout " & 14400 & "): " & errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
            End If
        End If

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Redefines the column with the type text from ConvertDataTypeToString in one ALTER COLUMN.
    ''' Existing values must convert to the new type, otherwise SQL Server rejects the statement and
    ''' nothing changes.
    ''' </summary>
    Public Overrides Function ChangeColumnType(ByVal tableName As String, ByVal columnName As String, ByVal newtype As ColumnDataTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSql As String

        strSql = "ALTER TABLE [" & tableName & "] ALTER COLUMN [" & columnName & "] " & clsDPDatabaseAccess.ConvertDataTypeToString(newtype)
        blnSuccess = ExecuteSQL(strSql, , connection)

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Resizes a column to nvarchar of newWidth, but only when its current length differs. The
    ''' current length is read first through COLUMNPROPERTY.
    ''' </summary>
    Public Overrides Function ChangeColumnWidth(ByVal tableName As String, ByVal columnName As String, ByVal newWidth As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim intCurrentWidth As Long
        Dim strSql As String

        ' For character columns, PRECISION is the declared length in characters. For a missing
        ' table or column COLUMNPROPERTY yields NULL, so a zero result, the same as the default
        ' passed to GetSingleValueAsLong, is treated as "not found".
        strSql = "SELECT COLUMNPROPERTY( OBJECT_ID('" & tableName & "'),'" & columnName & "','PRECISION') AS 'Column Length'"
        intCurrentWidth = GetSingleValueAsLong(strSql, connection, 0, 60, True, "ChangeColumnWidth")

        ' Zero means the length could not be read, so no ALTER is attempted and False is returned.
        ' An equal width falls into the empty branch and returns True without touching the table.
        If intCurrentWidth = 0 Then
            blnSuccess = False
        ElseIf intCurrentWidth = newWidth Then
        Else
            ' The column becomes nvarchar whatever its previous type was. For example, a width
            ' change from 50 to 100 issues ALTER COLUMN [col] with the nvarchar text for 100.
            strSql = "ALTER TABLE [" & tableName & "] ALTER COLUMN [" & columnName & "] " & clsDPDatabaseAccess.ConvertDataTypeToString(ColumnDataTypeEnum.type_nvarchar, newWidth, True)
            blnSuccess = ExecuteSQL(strSql, , connection)
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Empties a table with TRUNCATE when possible. DELETE is used instead when a filter is given
    ''' or when the caller asks to avoid TRUNCATE.
    ''' </summary>
    Public Overrides Function ClearDatabaseTable(ByVal tableName As String, Optional ByVal whereClause As String = "", Optional ByVal avoidTruncate As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean
        Dim strSql As String

        ' whereClause is appended verbatim after the bracketed name, so it must include the WHERE
        ' keyword, e.g. "WHERE id > 10". TRUNCATE cannot filter rows, resets identity seeds and
        ' does not fire delete triggers, which is why a clause or avoidTruncate forces DELETE.
        If (avoidTruncate = True) Or (whereClause <> "") Then
            strSql = "DELETE FROM [" & tableName & "] " & whereClause
        Else
            strSql = "TRUNCATE TABLE [" & tableName & "]"
        End If

        blnSuccess = ExecuteSQL(strSql, , connection)
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Returns True when the column exists. With createIfNotFound it instead tries to make the
    ''' column: a missing table is created with this column as its only column, and an existing
    ''' table gets the column added. tableChanged reports whether the DDL succeeded. errorMessage
    ''' collects a prefixed reason on failure, which is logged only when creation was requested.
    ''' </summary>
    Public Overrides Function ColumnExists(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal createIfNotFound As Boolean = False, Optional ByVal colType As ColumnDataTypeEnum = ColumnDataTypeEnum.type_nvarchar, Optional ByVal charWidth As Integer = 0, Optional ByVal initialValueString As String = "", Optional ByRef errorMessage As String = "", Optional ByRef tableChanged As Boolean = False, Optional ByVal primaryKey As Boolean = False, Optional ByVal autoNumber As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = True
        Dim blnTableCreated As Boolean
        Dim strSql_Create As String
        Dim strCreateType As String
        Dim strSql_Alter As String
        Dim strAlterType As String
        Dim strMessageType As String

        ' The ByRef outputs are reset first so that a caller reusing its variables does not see
        ' values left over from an earlier call.
        errorMessage = ""
        tableChanged = False

        ' An existing column short-circuits everything: its type, width, key and initial value are
        ' neither checked nor changed, and the result is True.
        If ColumnExists_CheckOnly(tableName, columnName, connection) = False Then
            If createIfNotFound = True Then
                blnTableCreated = False
                ' TableExists is called without its create option, so it only checks; when the
                ' table is missing it is built here together with its first column.
                If TableExists(tableName, connection, False) = False Then
                    ' Note that this does not check for valid parameters on the CREATE TABLE request.
                    blnTableCreated = True
                    strSql_Create = "CREATE TABLE [" & tableName & "]"
                    ' (primaryKey Or autoNumber) is passed as the fourth argument of
                    ' ConvertDataTypeToString. An empty result means colType could not be mapped,
                    ' which is reported as an unknown column type.
                    strCreateType = clsDPDatabaseAccess.ConvertDataTypeToString(colType, charWidth, True, (primaryKey Or autoNumber))
                    If strCreateType <> "" Then
                        ' For column ID with autoNumber and primaryKey, this builds CREATE TABLE
                        ' [T] ([ID] <type> IDENTITY(1,1), PRIMARY KEY ([ID])), numbering rows from
                        ' 1 in steps of 1.
                        strSql_Create &= " ([" & columnName & "] " & strCreateType
                        If autoNumber Then
                            strSql_Create &= " IDENTITY(1,1)"
                        End If
                        If primaryKey Then
                            strSql_Create &= ", PRIMARY KEY ([" & columnName & "])"
                        End If
                        strSql_Create &= ")"

                        If ExecuteSQL(strSql_Create, errorMessage, connection) = False Then
                            ' The caller reports the failure, so no message is logged here.
                            blnSuccess = False
                            errorMessage = "Table create failed: " & errorMessage
                        Else
                            tableChanged = True
                        End If
                    Else
                        blnSuccess = False
                        errorMessage = "Unknown column type."
                    End If
                ElseIf (autoNumber = False) And (primaryKey = False) Then
                    strSql_Alter = "ALTER TABLE [" & tableName & "]"
                    ' Adding a column to an existing table uses the three-argument form of the
                    ' type conversion, without the key flag used at table creation.
                    strAlterType = clsDPDatabaseAccess.ConvertDataTypeToString(colType, charWidth, True)
                    If strAlterType <> "" Then
                        strSql_Alter &= " ADD [" & columnName & "] " & strAlterType

                        If ExecuteSQL(strSql_Alter, errorMessage, connection) = False Then
                            ' The caller reports the failure, so no message is logged here.
                            blnSuccess = False
                            errorMessage = "Column create failed: " & errorMessage
                        Else
                            tableChanged = True
                        End If
                    Else
                        blnSuccess = False
                        errorMessage = "Unknown column type."
                    End If
                Else
                    blnSuccess = False
                    errorMessage = "New autonumber or primarykey requested for existing table."
                End If

                ' Initialization runs only after a column has been added to an existing table,
                ' since only then can rows already exist. A freshly created table starts empty.
                If blnSuccess = True Then
                    If blnTableCreated Then
                        ' A new table has no rows to initialize.
                    Else
                        If autoNumber = True Then
                            ' Setting autonumber create-opts for an existing column doesn't affect anything.
                            ' Just need to leave the column be.
                        Else
                            If initialValueString <> "" Then
                                ' The two flags are True only for bit and datetime columns,
                                ' respectively, and are passed so that SetEntireColumnToValue
                                ' knows which of those kinds it is writing initialValueString
                                ' into.
                                If SetEntireColumnToValue(tableName, columnName, initialValueString, , (colType = ColumnDataTypeEnum.type_bit), (colType = ColumnDataTypeEnum.type_datetime), connection) = False Then
                                    blnSuccess = False
                                    errorMessage = "Failed to initialize " & columnName & " to " & initialValueString & "."
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                blnSuccess = False
                errorMessage = "Column not found (w/o create)."
            End If
        End If

        ' The prefix names the table, column and mode, for example "Column check for T.C
        ' (w/create) failed: Unknown column type.".
        If blnSuccess = False Then
            strMessageType = "Column check for " & tableName & "." & columnName
            If createIfNotFound Then strMessageType &= " (w/create)"
            errorMessage = strMessageType & " failed: " & errorMessage
        End If

        ' Only failures of create requests are logged. A plain existence check that finds nothing
        ' returns False as an ordinary answer.
        If blnSuccess = False Then
            If createIfNotFound Then
                GenerateMessage(errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
            End If
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Matches information_schema.columns by table and column name only, so a same-named table in
    ''' any schema counts. Quotes are doubled so that names containing apostrophes still match.
    ''' </summary>
    Protected Overrides Function ColumnExists_CheckOnly(ByVal tableName As String, ByVal columnName As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim strSql As String

        strSql = "SELECT * FROM information_schema.columns WHERE (((table_name)='" & Replace(tableName, "'", "''") & "') AND ((column_name)='" & Replace(columnName, "'", "''") & "'));"
        Return (QueryHasData(strSql, connection, False))
    End Function

    ''' <summary>
    ''' Makes sure a plain CREATE INDEX index, named by DefaultKeyOrIndexName, exists on exactly the
    ''' requested columns in the requested order. An existing index with different columns is
    ''' dropped and recreated. A matching index is kept, or, with forceRebuildIfExists, rebuilt when
    ''' it is more fragmented than the threshold, falling back to drop-and-create if the rebuild
    ''' fails. Every failure is logged once at the end, with a step prefix in errorMessage.
    ''' </summary>
    Public Overrides Function CreateIndex(ByVal tableName As String, ByVal columnNameArray() As String, ByVal makePrimaryKey As Boolean, Optional ByVal indexNumber As Integer = 0, Optional ByVal forceRebuildIfExists As Boolean = False, Optional ByVal rebuildFragmentationThreshold As Double = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
        ' indexID stays at this value when no index of that name is found, which is the signal to
        ' create the index below.
        Const INDEX_NONE = -1
        Dim blnSuccess As Boolean = True
        Dim indexName As String
        Dim strSql As String
        Dim indexID As Integer = -1
        Dim indexColumnsMatch As Boolean = False
        Dim dsWrapper As clsDPDataSetWrapper
        Dim dsIndexColumnList As clsDPDataSetWrapper
        Dim countIndexColumnList As Integer
        Dim thisFieldID As Integer
        Dim thisFieldName As String
        Dim itm As Integer

        errorMessage = ""
        indexName = DefaultKeyOrIndexName(tableName, columnNameArray, makePrimaryKey, indexNumber)
        If indexName = "" Then
            blnSuccess = False
            errorMessage = "Index name could not be generated."
        End If

        If blnSuccess Then
            strSql = "SELECT * " & _
            " FROM sys.indexes" & _
            " WHERE sys.indexes.object_id = OBJECT_ID(N'[dbo].[" & tableName & "]') AND sys.indexes.name = '" & indexName & "'"
            ' sys.indexes is filtered to the dbo table and the exact generated name; the first
            ' row's index_id identifies the index for the column comparison.
            dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
            If dsWrapper IsNot Nothing Then
                Try
                    If dsWrapper.EOF = False Then
                        indexID = dsWrapper("index_id")
                    End If
                Catch ex As Exception
                    blnSuccess = False
                    errorMessage = "Exception querying index: " & ex.Message
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            Else
                blnSuccess = False
                errorMessage = "Could not query indexes."
            End If
        End If

        ' Trace: a request for {A, B} against an index on A, B reads rows with index_column_id 1
        ' and 2 whose names match by position, so the index is kept. An index on A, B, C fails at
        ' the third row because the count passes 2. An index on A alone ends with a count of 1,
        ' below 2, and also fails.
        If indexID > INDEX_NONE Then
            ' We'll compare the fields just in case.  The name will "probably" be the same, but if the table changed the 
            ' column list could have changed or moved ordinally.

            strSql = "SELECT *" & _
            " FROM sys.index_columns" & _
            " INNER JOIN sys.columns ON sys.columns.column_id = sys.index_columns.column_id" & _
            " INNER JOIN sys.tables ON sys.columns.object_id = sys.tables.object_id" & _
            " WHERE sys.tables.name = '" & tableName & "' AND sys.index_columns.object_id = OBJECT_ID('[" & tableName & "]') AND sys.index_columns.index_id = " & indexID & _
            " ORDER BY sys.index_columns.index_column_id"

            dsIndexColumnList = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
            If dsIndexColumnList IsNot Nothing Then
                Try
                    indexColumnsMatch = True
                    countIndexColumnList = 0
                    ' The loop stops at the first mismatch, so the count can end short of the row
                    ' total; the check after the loop is harmless then because indexColumnsMatch
                    ' is already False.
                    While (dsIndexColumnList.EOF = False) And (indexColumnsMatch <> False)
                        countIndexColumnList += 1

                        ' Traps the situation where the index has more key fields than were requested.
                        If countIndexColumnList <= columnNameArray.Count Then
                            thisFieldID = dsIndexColumnList("index_column_id")
                            ' index_column_id must run 1, 2, 3 without gaps, and each name must
                            ' equal the requested column at the same position. Order matters, so
                            ' an index on B, A does not match a request for A, B.
                            If thisFieldID <> countIndexColumnList Then
                                indexColumnsMatch = False
                            Else
                                thisFieldName = dsIndexColumnList("name")
                                If thisFieldName <> columnNameArray(thisFieldID - 1) Then
                                    indexColumnsMatch = False
                                End If
                            End If
                        Else
                            indexColumnsMatch = False
                        End If

                        dsIndexColumnList.MoveNext()
                    End While

                    If countIndexColumnList < columnNameArray.Count Then
                        indexColumnsMatch = False
                    End If
                Catch ex As Exception
                    blnSuccess = False
                    errorMessage = "Exception querying index: " & ex.Message
                Finally
                    dsIndexColumnList.Close()
                    dsIndexColumnList = Nothing
                End Try
            Else
                blnSuccess = False
                errorMessage = "Could not query indexes."
            End If

            ' Only a successful read that found a mismatch drops the index; when the read itself
            ' failed, the existing index is left alone.
            If (blnSuccess And (indexColumnsMatch = False)) Then
                strSql = "DROP INDEX " & indexName & " ON " & tableName
                If ExecuteSQL(strSql, errorMessage, connection) Then
                    ' If we drop it, set id to NONE to allow recreate.
                    indexID = INDEX_NONE
                Else
                    blnSuccess = False
                    errorMessage = "Drop Previous: " & errorMessage
                End If
            End If
        End If

        ' Columns are bracketed and comma-joined in request order, e.g. CREATE INDEX IX ON T ([A],
        ' [B]). The index name and table name are inserted without brackets.
        If (blnSuccess = True) And (indexID = INDEX_NONE) Then
            strSql = "CREATE INDEX " & indexName & " ON " & tableName & " ("
            For itm = 0 To columnNameArray.Count - 1
                If itm > 0 Then
                    strSql &= ", "
                End If
                strSql &= "[" & columnNameArray(itm) & "]"
            Next
            strSql &= ")"
            If ExecuteSQL(strSql, errorMessage, connection) = False Then
                blnSuccess = False
                errorMessage = "Create: " & errorMessage
            End If
        ElseIf blnSuccess Then
            ' We won't double check for the primary key existence here and make it if it's missing.
            ' If the index exists, then we'll assume that it's also properly set up.

            ' If requested, rebuild the index when it is too fragmented.  If the rebuild fails,
            ' drop the index and create it again.
            If forceRebuildIfExists Then
                ' The threshold goes through CInt, which rounds to the nearest integer with ties
                ' to even, so 12.5 becomes 12 and 13.5 becomes 14.
                If RebuildIndex(tableName, indexName, CInt(rebuildFragmentationThreshold), connection) = False Then
                    ' On a failed rebuild, the index is dropped with DeleteIndex and then
                    ' recreated with the same statement the create branch builds.
                    If DeleteIndex(tableName, indexName, connection) Then
                        strSql = "CREATE INDEX " & indexName & " ON " & tableName & " ("
                        For itm = 0 To columnNameArray.Count - 1
                            If itm > 0 Then
                                strSql &= ", "
                            End If
                            strSql &= "[" & columnNameArray(itm) & "]"
                        Next
                        strSql &= ")"
                        If ExecuteSQL(strSql, errorMessage, connection) = False Then
                            blnSuccess = False
                            errorMessage = "Create(R): " & errorMessage
                        End If
                    Else
                        blnSuccess = False
                        errorMessage = "Drop Previous(R): " & errorMessage
                    End If
                End If
            End If
        End If

        If blnSuccess = False Then
            GenerateMessage("CreateIndex failed: " & errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Drops the column in one ALTER TABLE. SQL Server rejects this while an index, key or
    ''' constraint still references the column, so those must be removed first.
    ''' </summary>
    Public Overrides Function DeleteColumn(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSql As String

        strSql = "ALTER TABLE [" & tableName & "] DROP COLUMN [" & columnName & "]"
        blnSuccess = ExecuteSQL(strSql, , connection)

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Uses the table-qualified DROP INDEX form with both names bracketed, so names containing
    ''' spaces are accepted.
    ''' </summary>
    Public Overrides Function DeleteIndex(ByVal tableName As String, ByVal indexName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSql As String

        strSql = "DROP INDEX [" & indexName & "] ON [" & tableName & "]"
        blnSuccess = ExecuteSQL(strSql, , connection)

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Builds a SqlCommand for cmdText. With a wrapper, the command shares the wrapper's connection
    ''' and, when there is one, its transaction, since SQL Server refuses commands on a connection
    ''' with an open local transaction unless they are enlisted in it. Without a wrapper, a new
    ''' unopened SqlConnection is attached, built from ConnectionString with its defaults, which
    ''' names DatabasePath unless that is "*". Returns Nothing after HandleException if construction
    ''' fails.
    ''' </summary>
    Public Overrides Function GetCommandObject(Optional ByVal cmdText As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal allowErrorMessages As Boolean = True) As DbCommand
        Dim objCommand As DbCommand = Nothing

        Try
            If connection IsNot Nothing Then
                If connection.Transaction IsNot Nothing Then
                    objCommand = New SqlClient.SqlCommand(cmdText, connection.Connection, connection.Transaction)
                Else
                    objCommand = New SqlClient.SqlCommand(cmdText, connection.Connection)
                End If
            Else
                If cmdText <> "" Then
                    objCommand = New SqlClient.SqlCommand(cmdText)
                Else
                    objCommand = New SqlClient.SqlCommand
                End If

                objCommand.Connection = New SqlClient.SqlConnection
                ' We don't specify a database here so if we are doing global operations (like creating, deleting, backing up a database)
                ' it will not try to open the final database.
                objCommand.Connection.ConnectionString = ConnectionString
            End If

            ' CommandType.Text is the default.  We'll set this to StoredProcedure if the text doesn't contain a space character.
            ' This will be faster than searching the text for "EXECUTE " etc.
            If cmdText.Contains(" ") = False Then
                ' For example, "sp_spaceused" runs as a stored procedure and "SELECT 1" runs as
                ' text. An empty cmdText also has no space, so a command built without text is
                ' marked StoredProcedure.
                objCommand.CommandType = CommandType.StoredProcedure
            End If

            ' Fixed at 30 seconds for every command built here; a longer wait has to be set on the
            ' returned command.
            objCommand.CommandTimeout = 30
        Catch ex As Exception
            HandleException(ex, cmdText, "GetCommandObject", allowErrorMessages)
            objCommand = Nothing
        End Try

        Return objCommand
    End Function

    ''' <summary>
    ''' Reads the memory the server process reports in sys.dm_os_process_memory, converted from KB
    ''' to whole MB by integer division in SQL; for example, 1048575 KB gives 1023. Any failure,
    ''' including a missing row, returns 0, which ReleaseMemory treats as "not yet known".
    ''' </summary>
    Public Overrides Function MemoryInUse(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim dsWrapper As clsDPDataSetWrapper
        Dim strSql As String
        Dim intInUse As Integer = 0

        strSql = "SELECT (physical_memory_in_use_kb/1024) AS Memory_Used_in_MB FROM sys.dm_os_process_memory;"

        dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
        If dsWrapper IsNot Nothing Then
            Try
                If dsWrapper.EOF = False Then
                    intInUse = dsWrapper("Memory_Used_in_MB")
                End If
            Catch ex As Exception
            Finally
                dsWrapper.Close()
                dsWrapper = Nothing
            End Try
        End If

        Return intInUse
    End Function

    ''' <summary>
    ''' Returns the running "max server memory" value in MB and, through minValue and maxValue, the
    ''' allowed range that sp_configure reports. All three are 0 when the read fails.
    ''' </summary>
    Public Overrides Function MaxMemory(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef minValue As Integer = 0, Optional ByRef maxValue As Integer = 0) As Integer
        Dim dsWrapper As clsDPDataSetWrapper
        Dim strSql As String
        Dim intMax As Integer

        ' "max server memory" is an advanced option, and sp_configure lists it only after advanced
        ' options are shown and RECONFIGURE has run. The result of this step is ignored.
        strSql = "EXEC sp_configure 'show advanced options', 1 RECONFIGURE"
        ExecuteSQL(strSql, , connection)

        ' What are max and min
        strSql = "EXEC sp_configure 'max server memory'"
        dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
        intMax = 0
        minValue = 0
        maxValue = 0
        If dsWrapper IsNot Nothing Then
            Try
                If dsWrapper.EOF = False Then
                    'name, min, max, config, run
                    intMax = dsWrapper("run_value")
                    minValue = dsWrapper("minimum")
                    maxValue = dsWrapper("maximum")
                End If
            Catch ex As Exception
            Finally
                dsWrapper.Close()
                dsWrapper = Nothing
            End Try
        End If

        Return intMax
    End Function

    ''' <summary>
    ''' Sets the instance-wide memory cap, which affects every database on the server, and applies
    ''' it at once with RECONFIGURE. Requests below 512 MB are raised, so asking for 256 writes 512.
    ''' Showing advanced options first is needed for the same reason as in MaxMemory.
    ''' </summary>
    Public Overrides Function SetMaxMemory(valueInMB As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim strSql As String
        Dim blnSuccess As Boolean

        If valueInMB < MINIMUM_DATABASE_MEMORY_IN_MB Then
            valueInMB = MINIMUM_DATABASE_MEMORY_IN_MB
        End If

        strSql = "EXEC sp_configure 'show advanced options', 1 RECONFIGURE"
        ExecuteSQL(strSql, , connection)

        strSql = "EXEC sp_configure 'max server memory', " & valueInMB & " RECONFIGURE"
        blnSuccess = ExecuteSQL(strSql, , connection)

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Makes the server give memory back by lowering its cap to the reported minimum, at least 512
    ''' MB. It then waits up to RELEASE_MEMORY_WAIT_SECONDS for usage to fall and finally restores
    ''' the original cap. Nothing is logged, because the method can run while a connection is
    ''' closing in the middle of a log write.
    ''' </summary>
    Public Overrides Function ReleaseMemory(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        Dim maxMemoryVal As Integer

        Dim minValue As Integer = 0
        Dim maxValue As Integer = 0

        Dim rightNow As Date

        Dim blnQuiet As Boolean = False
        ' There are times when this procedure needs to be quiet - like during a connection close which
        ' is executing during write statement execution in the logging procedures.


        If blnQuiet = False Then
            ' In the past we would reduce the max_server_memory levels to a minimum here.
            ' The database was remote, and this degraded performance substantially.  We just want to release extra memory.
            ' We do want to set it back, however.
            maxMemoryVal = MaxMemory(connection, minValue, maxValue)
            ' A zero cap means MaxMemory could not read the setting, so nothing is lowered and
            ' there is no original value that could be lost.
            If maxMemoryVal > 0 Then
                If minValue < MINIMUM_DATABASE_MEMORY_IN_MB Then
                    minValue = MINIMUM_DATABASE_MEMORY_IN_MB
                End If
                If SetMaxMemory(minValue, connection) Then
                    ' Wait until value approaches the approximate minimum
                    Dim targetMemory As Integer
                    ' The wait target is 10% above the lowered cap: with minValue 512 the product
                    ' is 563.2, which is stored as 563 in the Integer.
                    targetMemory = minValue * 1.1
                    rightNow = Now
                    ' A reading of 0 means MemoryInUse failed, so polling continues instead of
                    ' ending early. MemoryInUse is queried up to twice per pass, and the
                    ' elapsed-time test ends the loop after about ten seconds in either case.
                    While ((MemoryInUse(connection) > targetMemory) OrElse (MemoryInUse(connection) = 0))
                        If Now.Subtract(rightNow).TotalSeconds >= RELEASE_MEMORY_WAIT_SECONDS Then
                            Exit While
                        Else
                            ' Allow other processes to run if we're stuck with high memory.
                            Status_Sleep(1, "Releasing Memory", True, True, connection)
                        End If
                    End While

                    ' Set Max memory back to original value.
                    If SetMaxMemory(maxMemoryVal, connection) = False Then
                        blnSuccess = False
                    End If
                    ' Cannot write messages here. This could be during a connection close which is leading to a final message write.
                Else
                    blnSuccess = False
                End If
            Else
                ' We'll just make these errors quiet for now.
                ' Cannot write messages here. Will get recursive logging and infinite loop.
                blnSuccess = False
            End If
        Else
            ' Do nothing - we're in a silent operation
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Rebuilds one named index, or every index on the table when indexName is empty or ALL, but
    ''' only when PercentFragmentationOfIndex reports more than fragmentationThreshold percent. With
    ''' the default threshold of 0, any fragmentation above zero triggers a rebuild, while an index
    ''' exactly at the threshold is left alone.
    ''' </summary>
    Public Overrides Function RebuildIndex(ByVal tableName As String, ByVal indexName As String, Optional ByVal fragmentationThreshold As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Does no checking of structure.  The index is rebuilt if it is more fragmented than the threshold.
        Dim blnSuccess As Boolean = True
        Dim strSql As String = ""
        Dim fragPercent As Double
        Dim strErrorMessage As String

        Try
            If indexName = "" Then
                indexName = "ALL"
            End If

            fragPercent = PercentFragmentationOfIndex(tableName, indexName, connection)
            If fragPercent < 0 Then
                ' If we didn't get a value, just rebuild. 
                ' Executing the query to check is harmless, costs very little time.
                ' Usually the errors could be because the index is not yet built.
                fragPercent = 100
            End If

            ' An unreadable fragmentation was turned into 100 above, so it triggers a rebuild for
            ' any threshold below 100. With threshold 30 and 42.6%, the index is rebuilt and the
            ' status text shows 43 after Math.Round.
            If fragPercent > fragmentationThreshold Then
                Status_SetGeneralStatusText("Rebuilding " & tableName & "." & indexName & " (" & Math.Round(fragPercent) & "% fragmented).")
                ' UCase makes "all" match as well; ALL stays unbracketed because it is a keyword
                ' in ALTER INDEX, while a real index name is bracketed.
                If UCase(indexName) <> "ALL" Then
                    indexName = "[" & indexName & "]"
                End If
                strSql = "ALTER INDEX " & indexName & " ON [" & tableName & "] REBUILD"
                strErrorMessage = ""
                blnSuccess = ExecuteSQL(strSql, strErrorMessage, connection, False)
                If blnSuccess = False Then
                    GenerateMessage("RebuildIndex for " & tableName & ":" & indexName & " failed: " & strErrorMessage, clsDPMessage.MessageSeverity.Severity_Error)
                End If
                Status_ClearGeneralStatusText()
            Else
                blnSuccess = True
            End If

        Catch ex As Exception
            blnSuccess = False
            HandleException(ex, strSql, "RebuildIndex", False)
        End Try

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Reads the used size and maximum size in MB at most once per DATABASE_SIZE_REFRESH_IN_SECONDS
    ''' and caches them. Within that window it returns True without querying, and callers read
    ''' whatever values were last stored. The maximum comes from the first data file, is limited for
    ''' Express edition, and is raised to at least the current sizes.
    ''' </summary>
    Protected Function RefreshDatabaseSizes(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim lastErrorMessage As String = ""
        Dim at As Double
        Dim am As Double
        Dim au As Double
        Dim sizeStr As String
        Dim unallocStr As String
        Dim strSql As String
        Dim dsWrapper As clsDPDataSetWrapper
        Dim sizeParts() As String
        Dim unallocParts() As String
        Dim dblBase As Double
        Dim dblDel As Double
        Dim fileStatus As Integer

        ' The sentinel date forces the first query. After that, any call more than 60 seconds
        ' after the last refresh, successful or not, queries again.
        If (m_DatabaseSizeUTCTime = #12/30/1899#) OrElse (DateTime.UtcNow.Subtract(m_DatabaseSizeUTCTime).TotalSeconds > DATABASE_SIZE_REFRESH_IN_SECONDS) Then

            ' Reset values to 0
            at = 0 : am = 0 : au = 0 : sizeStr = "" : unallocStr = ""

            ' Get minimal database information
            strSql = "sp_spaceused"
            ' sp_spaceused reports sizes as strings such as "250.00 MB". The number is parsed with
            ' the invariant culture, and the unit word decides the scaling to MB.
            dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
            If dsWrapper IsNot Nothing Then
                Try
                    If dsWrapper.EOF = False Then
                        sizeStr = dsWrapper("database_size")
                        unallocStr = dsWrapper("unallocated space")
                        sizeParts = sizeStr.Split(" "c)
                        unallocParts = unallocStr.Split(" "c)
                        dblBase = 0
                        dblDel = 0
                        ' Trace: database_size "2.5 GB" and unallocated space "512 KB" give 2560
                        ' MB and 0.5 MB, so the used size au becomes 2559.5 MB. A string without a
                        ' space-separated unit fails this test, and with it the whole refresh.
                        If (sizeParts.Count() > 1) AndAlso (unallocParts.Count() > 1) AndAlso Double.TryParse(sizeParts(0), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, dblBase) AndAlso Double.TryParse(unallocParts(0), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, dblDel) Then
                            Select Case sizeParts(1)
                                Case "MB" ' do nothing
                                Case "KB"
                                    dblBase = dblBase / 1024
                                Case "GB"
                                    dblBase = dblBase * 1024
                                Case "TB"
                                    dblBase = dblBase * 1048576
                                Case Else
                                    ' An unrecognized unit marks failure, but the second string is
                                    ' still checked so that both can end up in the error message.
                                    blnSuccess = False
                                    lastErrorMessage = "SizeString='" & sizeStr & "'"
                            End Select

                            Select Case unallocParts(1)
                                Case "MB" ' do nothing
                                Case "KB"
                                    dblDel = dblDel / 1024
                                Case "GB"
                                    dblDel = dblDel * 1024
                                Case "TB"
                                    dblDel = dblDel * 1048576
                                Case Else
                                    blnSuccess = False
                                    lastErrorMessage &= " UnallocString='" & unallocStr & "'"
                            End Select

                            If blnSuccess = True Then
                                au = dblBase - dblDel
                            End If
                        Else
                            blnSuccess = False
                            lastErrorMessage = "SizeString='" & sizeStr & "', UnallocString='" & unallocStr & "'"
                        End If
                    End If
                Catch ex As Exception
                    blnSuccess = False
                    lastErrorMessage = "Exception: " & ex.Message & ", SizeString='" & sizeStr & "', UnallocString='" & unallocStr & "'"
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            Else
                blnSuccess = False
                lastErrorMessage = "Could not open size wrapper: " & m_LastErrorMessage
            End If


            If blnSuccess Then
                ' Get maxsize information
                strSql = "SELECT * FROM sysfiles"
                dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
                If dsWrapper IsNot Nothing Then
                    Try
                        ' The loop stops at the first data file with a nonzero maxsize. A maxsize
                        ' of 0, meaning no growth, lets it continue to the next file. A maxsize of
                        ' -1, meaning unlimited growth, stops it, and am stays -1 because only
                        ' positive values are scaled.
                        While (dsWrapper.EOF = False) And (am = 0)
                            fileStatus = dsWrapper("status")
                            ' 0x2: disk file.  0x40: log file, which is not counted.
                            If ((fileStatus And 2) <> 0) AndAlso ((fileStatus And 64) = 0) Then
                                at = dsWrapper("size") / 128
                                am = dsWrapper("maxsize")
                                If am > 0 Then
                                    am = am / 128
                                End If
                            End If
                            dsWrapper.MoveNext()
                        End While
                    Catch ex As Exception
                        blnSuccess = False
                        lastErrorMessage = "MaxSize Exception: " & ex.Message
                    Finally
                        dsWrapper.Close()
                        dsWrapper = Nothing
                    End Try
                Else
                    blnSuccess = False
                    lastErrorMessage = "Could not open maxsize wrapper: " & m_LastErrorMessage
                End If
            End If

            If blnSuccess Then
                ' Now check to see if we're using Express edition.  If so, apply its size limit.
                ' See: http://msdn.microsoft.com/en-us/library/ms143432.aspx
                Dim engineEdition As Integer = 0
                Dim databaseVersionString As String = ""
                strSql = "SELECT product_version = SERVERPROPERTY('ProductVersion'), engine_edition = SERVERPROPERTY('EngineEdition')"
                dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
                If dsWrapper IsNot Nothing Then
                    Try
                        If dsWrapper.EOF = False Then
                            engineEdition = dsWrapper("engine_edition")
                            databaseVersionString = dsWrapper("product_version")
                        End If
                    Catch ex As Exception
                        blnSuccess = False
                        lastErrorMessage = "Version Exception: " & ex.Message
                    Finally
                        dsWrapper.Close()
                        dsWrapper = Nothing
                    End Try
                Else
                    blnSuccess = False
                    lastErrorMessage = "Could not open version wrapper: " & m_LastErrorMessage
                End If
                ' ENGINE EDITIONS
                ' 1 = Desktop Engine (Not available in SQL Server 2008)
                ' 2 = Standard
                ' 3 = Enterprise
                ' 4 = Express
                ' 5 = SQL Azure
                ' EXPRESS LIMITS
                ' 4GB before SQL Server 2008 R2 (10.50), 10GB from then on.
                If engineEdition = 4 Then
                    Dim versionNumber As Integer = 4
                    Dim parts() As String = Split(databaseVersionString, ".")
                    Dim versionNumberMajor As Integer = 0
                    Dim versionNumberMinor As Integer = 0
                    ' Trace: a version beginning "10.50." parses to major 10 and minor 50, so the
                    ' cap is 10 × 1024 = 10240 MB; "10.0." keeps the default 4, giving 4096 MB. An
                    ' unparsable version is logged and also keeps 4.
                    If (parts.Count > 1) AndAlso Integer.TryParse(parts(0), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, versionNumberMajor) AndAlso Integer.TryParse(parts(1), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, versionNumberMinor) Then
                        If (versionNumberMajor > 10) OrElse ((versionNumberMajor = 10) AndAlso (versionNumberMinor >= 50)) Then
                            versionNumber = 10
                        End If
                        ' Don't generate a message here - the sizecheck will extrapolate.
                    Else
                        General_GenerateMessage("Could not parse SQL Server product version: '" & databaseVersionString & "'", clsDPMessage.MessageSeverity.Severity_Error)
                    End If

                    ' Limit the max size to the Express edition limit for this version.
                    If (am = -1) OrElse (am > (versionNumber * 1024)) Then
                        ' An unlimited maximum (-1), or one above the edition cap, is replaced by
                        ' the cap, so the maximum reported for Express does not exceed what that
                        ' edition allows.
                        am = versionNumber * 1024
                        ' Don't generate a message here - the sizecheck will extrapolate.
                    End If
                End If
            End If

            If blnSuccess Then
                ' The maximum is raised to at least the allocated and used sizes, so 4200 MB used
                ' against a 4096 MB cap stores 4200 as the maximum. A maximum of 0 or -1 skips
                ' this and is stored as it is.
                If am > 0 Then
                    If at > am Then
                        am = at
                    End If
                    If au > am Then
                        am = au
                    End If
                End If

                m_DatabaseSizeInMB = au
                m_DatabaseMaxSizeInMB = am
                m_DatabaseSizeUTCTime = DateTime.UtcNow
            Else
                ' Even if an error, set the size information up
                ' so we don't do size queries at every call.
                m_DatabaseSizeUTCTime = DateTime.UtcNow
            End If
        Else
            ' do nothing - retrieve cached information.
        End If

        ' Runs on every path, including cache hits where blnSuccess is True. After a failed
        ' refresh the stored sizes are not cleared, so cache hits in the following minute return
        ' True with the earlier figures.
        General_GenerateFailMessage(blnSuccess, MethodBase.GetCurrentMethod, lastErrorMessage)

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Stops the SelraDor LocalDB instance without deleting it; the Create with -s in the
    ''' constructor or in DatabaseExistsOnServer can start it again.
    ''' </summary>
    Public Overrides Sub ReleaseResources()
        If IsLocalDB Then
            FileSystem_ExecuteCommand(LocalDBExecutableName(), "Stop """ & LOCALDB_INSTANCENAME & """")
        End If
    End Sub

    ''' <summary>
    ''' Renames a column through sp_rename. With failIfNotFound False, a missing old column counts
    ''' as already done and returns True, so the call can be repeated after the rename has happened.
    ''' With the default True, the rename is always attempted, and a missing column makes the
    ''' statement fail.
    ''' </summary>
    Public Overrides Function RenameColumn(ByVal tableName As String, ByVal oldName As String, ByVal newName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal failIfNotFound As Boolean = True) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strErrorMessage As String = ""
        Dim strSql As String
        Dim blnAlreadySatisfied As Boolean = False

        If failIfNotFound = False Then
            If ColumnExists(tableName, oldName, connection, , , , , strErrorMessage) = False Then
                blnAlreadySatisfied = True
            End If
        End If

        If blnAlreadySatisfied = False Then
            ' sp_rename takes "table.column" as one string, e.g. 'T.OldCol', plus the bare new
            ' name; brackets around the new name would become part of that name.
            strSql = "EXEC sp_rename '" & tableName & "." & oldName & "','" & newName & "','COLUMN'"
            blnSuccess = ExecuteSQL(strSql, strErrorMessage, connection)
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Maintains one index, or all indexes of the table when indexName is empty or ALL, in
    ''' fragmentation bands. Above 5% and up to 30% the index is reorganized. Above 30% it is
    ''' rebuilt, online on servers reported as Enterprise or Developer. At 5% or less, including -1
    ''' for unknown, nothing runs: errorMessage only records the level, and the result stays True.
    ''' </summary>
    Public Overrides Function ReorganizeIndex(ByVal tableName As String, ByVal indexName As String, ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSpecModifier As String
        Dim strSql As String
        Dim percentFragmentation As Double
        Dim blnHandledPreviously As Boolean
        Dim dsWrapper As clsDPDataSetWrapper
        Dim subErrorMessage As String
        Dim strIndex As String

        errorMessage = ""

        blnHandledPreviously = False
        ' The flag filled in here must be passed unchanged to CloseConnectionIfNeeded below, which
        ' pairs with this call on every path that opened successfully.
        blnSuccess = OpenConnectionIfNeeded(connection, blnHandledPreviously, , , "ReorganizeIndex:" & tableName & "." & indexName)

        If indexName = "" Then
            indexName = "ALL"
        End If

        If blnSuccess Then
            Try
                ' We replace REINDEX statement with ALTER INDEX.
                percentFragmentation = PercentFragmentationOfIndex(tableName, indexName, connection)

                'Alternates: ALTER INDEX REORG | REBUILD
                If UCase(indexName) <> "ALL" Then
                    indexName = "[" & indexName & "]"
                End If

                strSpecModifier = ""
                strSql = ""

                ' Trace: 18% fragmentation reorganizes, 45% rebuilds and 3% takes no action.
                If (percentFragmentation > 5 And percentFragmentation <= 30) Then
                    strSql = "REORGANIZE"
                    strSpecModifier = "Reorganizing"
                ElseIf percentFragmentation > 30 Then
                    If UsingEnterpriseEdition() Then
                        strSql = "REBUILD WITH (ONLINE = ON)"
                    Else
                        strSql = "REBUILD WITH (ONLINE = OFF)"
                    End If
                    strSpecModifier = "Rebuilding"
                End If

                ' We seem to be having many timeout errors on ALTER INDEX.
                ' Retry any index that fails.
                If strSql <> "" Then
                    strSql = "ALTER INDEX " & indexName & " ON [" & tableName & "] " & strSql
                    ' 600 is passed as the timeout for this ALTER INDEX.
                    blnSuccess = ExecuteSQL(strSql, errorMessage, connection, False, 600)
                Else
                    errorMessage = "No action. Fragmentation = " & percentFragmentation & "%"
                End If

                ' When the ALL form times out, detected by TIMEOUT in the upper-cased message,
                ' each index that has used pages is processed separately by recursion. The
                ' recursive calls pass a real name, so they cannot re-enter this branch. The loop
                ' stops at the first failure and appends its reason.
                If (blnSuccess = False) AndAlso (UCase(indexName) = "ALL") AndAlso (UCase(errorMessage).Contains("TIMEOUT")) Then
                    ' Process individual indexes.
                    blnSuccess = True
                    subErrorMessage = ""
                    strSql = "SELECT name,used FROM sysindexes WHERE id=OBJECT_ID(N'dbo." & tableName & "');"
                    dsWrapper = GetDataSetWrapper(strSql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock)
                    If dsWrapper IsNot Nothing Then
                        Try
                            While (dsWrapper.EOF = False) And (blnSuccess = True)
                                ' sysindexes also holds a heap row with no name; ValueHandleNull
                                ' turns that name into an empty string, which is skipped.
                                If (dsWrapper.ValueHandleNull("used", 0) > 0) Then
                                    strIndex = dsWrapper.ValueHandleNull("name", "")
                                    If strIndex <> "" Then
                                        blnSuccess = ReorganizeIndex(tableName, strIndex, subErrorMessage, connection)
                                        If blnSuccess = False Then
                                            errorMessage &= " (Retry error on " & strIndex & ": " & subErrorMessage & ")"
                                        End If
                                    End If
                                End If
                                dsWrapper.MoveNext()
                            End While
                        Catch ex As Exception
                            blnSuccess = False
                            errorMessage &= " (Retry exception: " & ex.Message & ")"
                        Finally
                            dsWrapper.Close()
                            dsWrapper = Nothing
                        End Try
                    Else
                        blnSuccess = False
                        errorMessage &= GetLastError("ReorganizeIndex")
                    End If
                End If
            Catch ex As Exception
                blnSuccess = False
                errorMessage = "Exception: " & ex.Message
            End Try

            ' A failure to close replaces any earlier message, even when the index work itself
            ' succeeded.
            If CloseConnectionIfNeeded(connection, blnHandledPreviously) = False Then
                blnSuccess = False
                errorMessage = "Could not close connection."
            End If
        Else
            errorMessage = "Could not open connection."
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Builds a short description such as "SQL Server Express (LocalDB) Version: " followed by the
    ''' product version, using the default connection because none is passed. If the query fails,
    ''' edition stays 0, and the text becomes "SQL Server EE0" with no version.
    ''' </summary>
    Public Overrides Function ReportString() As String
        ' The edition and version are read from SERVERPROPERTY, which is quick enough to be called often.

        ' We'll just use server and version information.
        Dim retVal As String = "SQL Server"
        Dim dsWrapper As clsDPDataSetWrapper
        Dim strSql As String
        Dim edition As Integer
        Dim databaseVersionString As String
        Try
            ' See comments above in RefreshDatabaseSizes.
            edition = 0
            databaseVersionString = ""
            strSql = "SELECT product_version = SERVERPROPERTY('ProductVersion'), engine_edition = SERVERPROPERTY('EngineEdition')"
            dsWrapper = GetDataSetWrapper(strSql)
            If dsWrapper IsNot Nothing Then
                Try
                    If dsWrapper.EOF = False Then
                        edition = dsWrapper("engine_edition")
                        databaseVersionString = dsWrapper("product_version")
                    End If
                Catch ex As Exception
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            End If
            ' 1 = Desktop Engine (Not available in SQL Server 2008)
            ' 2 = Standard
            ' 3 = Enterprise
            ' 4 = Express
            ' 5 = SQL Azure
            Select Case edition
                Case 1
                    retVal &= " Desktop"
                Case 2
                    retVal &= " Standard"
                Case 3
                    retVal &= " Enterprise"
                Case 4
                    retVal &= " Express"
                Case 5
                    retVal &= " Database"
                Case Else
                    retVal &= " EE" & edition
            End Select

            If IsLocalDB Then
                retVal &= " (LocalDB)"
            End If

            If databaseVersionString <> "" Then
                retVal &= " Version: " & databaseVersionString
            End If
        Catch ex As Exception
            ' Do nothing - keep retVal as it is.
        End Try

        Return (retVal)
    End Function

    ''' <summary>
    ''' The command must be a SqlCommand, because DirectCast throws InvalidCastException for any
    ''' other DbCommand. AddWithValue infers the SQL type from the .NET value, so a String becomes
    ''' an nvarchar parameter.
    ''' </summary>
    Public Overrides Sub SetCommandParameter(ByRef cmdObject As DbCommand, parameterName As String, value As Object)
        Dim objCmd As SqlClient.SqlCommand

        objCmd = DirectCast(cmdObject, SqlClient.SqlCommand)
        objCmd.Parameters.AddWithValue(parameterName, value)
    End Sub

    ''' <summary>
    ''' Runs DBCC SHRINKDATABASE (0), where 0 selects the current database, on a connection opened
    ''' for this call when the caller has none. The 3600 passed as the timeout is written out again
    ''' in the failure message.
    ''' </summary>
    Public Overrides Function ShrinkDatabase(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
        Dim blnSuccess As Boolean = True
        Dim blnHandledPreviously As Boolean
        Dim strSql As String = "DBCC SHRINKDATABASE (0)"

        ' Shrinking the database requires a single user operation. This does not work when other connections
        ' (not available to the caller) are open.  Thus we must make an exclusive connection.
        blnHandledPreviously = False
        blnSuccess = OpenConnectionIfNeeded(connection, blnHandledPreviously, , , "ShrinkDatabase")
        If blnSuccess = True Then
            Try
                blnSuccess = ExecuteSQL(strSql, errorMessage, connection, False, 3600)
            Catch ex As Exception
                blnSuccess = False
                HandleException(ex, strSql, "ShrinkDatabase", False)
                errorMessage = "Exception: " & ex.Message
            End Try
            If CloseConnectionIfNeeded(connection, blnHandledPreviously) = False Then
                blnSuccess = False
                errorMessage = "Could not close connection."
            End If
        Else
            errorMessage = "Could not open connection."
        End If

        If blnSuccess = False Then
            GenerateMessage("ShrinkDatabase failed (with timeout " & 3600 & "): " & errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
        End If

        Return blnSuccess
    End Function

    Public Overrides Sub ShrinkDatabaseSpaceReclaim(ByRef currentSize As Double, ByRef shrinkSize As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

    End Sub

    ''' <summary>
    ''' Returns True when the table exists, or when createIfNotFound is set and the CREATE TABLE
    ''' statement succeeds. In that statement the name is used without brackets.
    ''' </summary>
    Public Overrides Function TableExists(ByVal tableName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal createIfNotFound As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = True
        Dim strSql As String

        If TableExists_CheckOnly(tableName, connection) = False Then

            If createIfNotFound Then
                strSql = "CREATE TABLE " & tableName
                blnSuccess = ExecuteSQL(strSql, , connection)
            Else
                blnSuccess = False
            End If
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' information_schema.tables lists views as well as tables, in every schema, so a view or a
    ''' table in another schema with this name also counts as existing.
    ''' </summary>
    Protected Overrides Function TableExists_CheckOnly(ByVal tableName As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim strSql As String

        strSql = "SELECT * FROM information_schema.tables WHERE ((table_name)='" & Replace(tableName, "'", "''") & "');"
        Return (QueryHasData(strSql, connection, False))
    End Function

    ''' <summary>
    ''' Fills tableList with every table name, sorted, from the default database, a named database,
    ''' or a database on a linked server, using a prefix like [Srv].[Db].information_schema.tables.
    ''' The list is replaced at the start, so the caller never gets back its old contents.
    ''' </summary>
    Public Overrides Function TableListForDatabase(ByRef tableList As List(Of String), Optional databaseName As String = "", Optional linkedServerName As String = "") As Boolean
        ' If database name is provided, connection should be opened to server and given database.
        ' Otherwise, should use connection to default database.

        Dim blnSuccess As Boolean = True
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim strSql As String
        Dim dsWrapper As clsDPDataSetWrapper_SQLServer

        tableList = New List(Of String)
        connection = New clsDPDatabaseConnectionWrapper(Me, (databaseName <> ""))
        If connection.IsValid = True Then

            strSql = "SELECT [TABLE_NAME] FROM "
            If linkedServerName <> "" Then
                strSql &= "[" & linkedServerName & "]."
            End If

            If databaseName <> "" Then
                strSql &= "[" & databaseName & "]."
            End If
            strSql &= "information_schema.tables ORDER BY [TABLE_NAME];"

            dsWrapper = DirectCast(GetDataSetWrapper(strSql, connection), clsDPDataSetWrapper_SQLServer)
            If dsWrapper IsNot Nothing Then
                Try
                    ' Rows are appended in ORDER BY order. An exception leaves the names read so
                    ' far in the list and returns False; when GetDataSetWrapper returns Nothing,
                    ' the list stays empty and the result stays True.
                    While (dsWrapper.EOF = False) And (blnSuccess <> False)
                        tableList.Add(dsWrapper("TABLE_NAME"))
                        dsWrapper.MoveNext()
                    End While
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            End If
        Else
            blnSuccess = False
        End If

        connection = Nothing

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Reads SERVERPROPERTY('edition') and matches lower-cased substrings, so "Enterprise Edition
    ''' (64-bit)" matches. Developer counts as well, since it carries the Enterprise feature set,
    ''' including online index rebuilds, which is what ReorganizeIndex uses this for.
    ''' </summary>
    Public Function UsingEnterpriseEdition(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim strEdition As String
        Dim strSql As String
        Dim blnSuccess As Boolean = True

        strSql = "SELECT SERVERPROPERTY('edition');"
        strEdition = GetSingleValueAsString(strSql, connection, , , blnSuccess, "UsingEnterpriseEdition").ToLower

        Return (strEdition.Contains("enterprise") Or strEdition.Contains("developer"))
    End Function

    Public ReadOnly Property AuthenticationType() As AuthenticationTypeEnum
        Get
            Return m_SQL_AuthenticationType
        End Get
    End Property

    ''' <summary>
    ''' Builds the SqlClient connection string from the stored settings. For example, Windows
    ''' authentication to DBHOST\INST with database SelraDor and no timeout gives
    ''' "server=DBHOST\INST;Integrated Security=SSPI;database=SelraDor;Connect Timeout=15". LocalDB
    ''' always uses integrated security, even when SQL Server authentication is configured.
    ''' </summary>
    Public Overrides ReadOnly Property ConnectionString(Optional ByVal connectionPath As String = "", Optional ByVal excludeDatabaseReference As Boolean = False, Optional ByVal connectionTimeoutSeconds As Integer = 0, Optional ByVal obscurePassword As Boolean = False) As String
        Get
            Dim retVal As String
            ' ADO.Net System.Data.SqlClient
            retVal = "server=" & m_SQL_ServerName
            If (m_SQL_AuthenticationType = AuthenticationTypeEnum.SQLServerAuthentication) And (IsLocalDB = False) Then
                retVal &= ";uid=" & m_SQL_Username
                ' The masked form is only for logs or display; a string built this way cannot
                ' connect.
                If obscurePassword Then
                    retVal &= ";pwd=********"
                Else
                    retVal &= ";pwd=" & m_SQL_Password
                End If
            Else
                retVal &= ";Integrated Security=SSPI"
            End If

            ' Excluding the database makes the login's default database the connection target,
            ' which is what server-level work needs when the target database may not exist yet.
            If excludeDatabaseReference = False Then
                ' If a connection path is passed in, it takes priority.  Otherwise, try to use the default database path.
                If (connectionPath = "") AndAlso (DatabasePath <> "*") Then
                    connectionPath = DatabasePath
                End If
                If connectionPath <> "" Then
                    retVal &= ";database=" & connectionPath
                End If
            End If
            ' If no timeout specified, we'll default to 15 seconds.
            If connectionTimeoutSeconds > 0 Then
                retVal &= ";Connect Timeout=" & connectionTimeoutSeconds
            Else
                retVal &= ";Connect Timeout=" & 15
            End If
            Return retVal
        End Get
    End Property


    ''' <summary>
    ''' These four properties give the SQL text for booleans on this server: 0 and 1 as values, and
    ''' =0 and &lt;&gt;0 as comparison suffixes. For example, "WHERE Active" &amp;
    ''' DatabaseValue_IsTrue gives "WHERE Active&lt;&gt;0", which treats any nonzero value as true.
    ''' </summary>
    Public Overrides ReadOnly Property DatabaseValue_False As String
        Get
            ' SQL server needs 0 for an actual update.
            Return "0"
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseValue_IsFalse As String
        Get
            ' SQL server needs 0 for an actual update.
            Return "=0"
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseValue_IsTrue As String
        Get
            ' SQL server wants 1 for an actual update.
            Return "<>0"
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseValue_True As String
        Get
            ' SQL server needs 1 for an actual update.
            Return "1"
        End Get
    End Property

    ''' <summary>
    ''' Dates are written as quoted string literals, which SQL Server converts when it compares them
    ''' with date columns.
    ''' </summary>
    Public Overrides ReadOnly Property DateDelimiter As String
        Get
            Return "'"
        End Get
    End Property

    Public Overrides ReadOnly Property DatabasePath() As String
        Get
            Return m_DatabaseName
        End Get
    End Property

    ''' <summary>
    ''' Both size properties call RefreshDatabaseSizes, which queries at most once a minute, and
    ''' report 0 when that call fails. The maximum can also be -1 for a server that is not Express
    ''' and whose data file has unlimited growth.
    ''' </summary>
    Public Overrides ReadOnly Property DatabaseMaxSizeInMB(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If RefreshDatabaseSizes(connection) Then
                Return m_DatabaseMaxSizeInMB
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property DatabaseSizeInMB(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If RefreshDatabaseSizes(connection) Then
                Return m_DatabaseSizeInMB
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the exact (localdb)\SelraDor name counts; another LocalDB instance name is treated as
    ''' an ordinary server.
    ''' </summary>
    Public Overrides ReadOnly Property IsLocalDB As Boolean
        Get
            Return m_SQL_ServerName.ToUpper = LOCALDB_SERVERNAME.ToUpper
        End Get
    End Property

    ' Tests to see if the database server is running on the
    ' same computer as the NSI server.  If so, we may be
    ' able to do certain operations that usually fail when
    ' the database is on a different server, such as deleting
    ' the database.
    Public Overrides ReadOnly Property IsServerComputer As Boolean
        Get
            ' For LocalDB, ServerComputer returns this computer's name, so the comparison holds;
            ' for other servers it compares the host part of the configured name.
            Return (ServerComputer = FileSystem_GetComputerName)
        End Get
    End Property

    Public Overrides ReadOnly Property MaximumColumnsPerTable As Integer
        Get
            Return DATABASE_MAXIMUM_COLUMNS_PER_TABLE
        End Get
    End Property

    Public Property Password() As String
        Get
            Return m_SQL_Password
        End Get
        Set(ByVal Value As String)
            m_SQL_Password = Value
        End Set
    End Property

    ''' <summary>
    ''' The leading space lets the hint be appended directly after a table name in a SELECT. UPDLOCK
    ''' keeps update locks on the rows read until the transaction ends.
    ''' </summary>
    Public Overrides ReadOnly Property SelectStatementUpdateLock As String
        Get
            Return " WITH (UPDLOCK)"
        End Get
    End Property

    ''' <summary>
    ''' Changes here affect connection strings built afterwards. Unlike the constructor, the setter
    ''' does not upper-case the name.
    ''' </summary>
    Public Property Server() As String
        Get
            Return m_SQL_ServerName
        End Get
        Set(ByVal Value As String)
            m_SQL_ServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the part before any backslash, so "DBHOST\INST" gives "DBHOST" and a default-instance
    ''' name "DBHOST" stays unchanged. LocalDB always runs on this computer, so its name is used
    ''' instead.
    ''' </summary>
    Public Overrides ReadOnly Property ServerComputer() As String
        Get
            If IsLocalDB Then
                Return (FileSystem_GetComputerName)
            Else
                Return (m_SQL_ServerName.Split("\"c)(0))
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property ServerName As String
        Get
            Return m_SQL_ServerName
        End Get
    End Property

    ''' <summary>
    ''' Name of the server's current-time function, returned without parentheses.
    ''' </summary>
    Protected Overrides ReadOnly Property TimeQuery As String
        Get
            Return "GETDATE"
        End Get
    End Property

    Public Property Username() As String
        Get
            Return m_SQL_Username
        End Get
        Set(ByVal Value As String)
            m_SQL_Username = Value
        End Set
    End Property

    Public Overrides ReadOnly Property UsingSQLServer() As Boolean
        Get
            Return True
        End Get
    End Property

    ' Only returns false if the user is not authenticated to access the server by SQL Server profiles.
    Public Overrides Function CanAccessServer(Optional ByVal commandTimeout As Long = 60) As Boolean
        ' Creates a wrapper with the same True flag used for other server-level work and runs
        ' SELECT 1. A result of 1 is above the -1 default, so any failure to connect or query
        ' gives False.
        Dim blnSuccess As Boolean = False
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim sql As String


        connection = New clsDPDatabaseConnectionWrapper(Me, True)
        If connection.IsValid Then
            sql = "SELECT 1 AS Test"
            blnSuccess = (GetSingleValueAsLong(sql, connection, -1, commandTimeout, True, "CanAccessServer") > -1)
        End If
        connection = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Looks up m_DatabaseName on the server with DB_ID and optionally creates it. success reports
    ''' whether the check itself worked, separately from the found result. Up to three attempts are
    ''' made when the LocalDB instance cannot be created or the connection cannot be opened.
    ''' </summary>
    Public Overrides Function DatabaseExistsOnServer(Optional ByVal createIfNotFound As Boolean = False, Optional ByRef success As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean
        Dim blnFound As Boolean = False
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim strSql As String = ""
        Dim intTotalSeconds As Integer
        Dim intConnectSeconds As Integer
        Dim intTries As Integer
        Dim blnRetry As Boolean

        intTries = 0
        blnRetry = True
        ' Trace: if the first instance create fails, the loop sleeps 5 seconds and tries again.
        ' When the second create succeeds, it sleeps another 5 seconds before connecting, because
        ' intTries is 2. After a third failure blnRetry stays False, and the last error is
        ' returned.
        While (blnRetry = True)
            success = True
            blnRetry = False
            intTries += 1


            ' If we are not sure the database exists, we need to first make sure an instance EXISTS if possible.
            ' This only works with LocalDB.
            If IsLocalDB Then
                ' This always succeeds if the instance already exists.
                If FileSystem_ExecuteCommand(LocalDBExecutableName(), "Create """ & LOCALDB_INSTANCENAME & """ -s", errorMessage, False) = False Then
                    success = False
                    errorMessage = "Could not create localDB: " & errorMessage
                    If intTries < 3 Then
                        Status_Sleep(5)
                        blnRetry = True
                    End If
                ElseIf (intTries > 1) Then
                    Status_Sleep(5)
                End If
            End If

            If success Then
                connection = New clsDPDatabaseConnectionWrapper(Me, True)
                If connection.IsValid Then
                    ' Command timeout value for open could take a minute on some servers - but we don't really want
                    ' to hang that long.
                    intTotalSeconds = DATABASE_SIZE_REFRESH_IN_SECONDS
                    ' A remote server gets the 60 seconds of the size-refresh constant for both
                    ' connecting and querying; LocalDB gets 10.
                    If IsLocalDB Then
                        intTotalSeconds = 10
                    End If

                    intConnectSeconds = intTotalSeconds

                    If connection.Open(, intConnectSeconds) Then
                        Try
                            ' DB_ID returns NULL for an unknown database, which arrives as the -1
                            ' default, so only a real database ID counts as found.
                            strSql = "SELECT DB_ID('" & m_DatabaseName & "') as [DBID]"
                            blnFound = (GetSingleValueAsLong(strSql, connection, -1, intTotalSeconds, success, "DatabaseExistsOnServer") > -1)
                        Catch ex As Exception
                            success = False
                            errorMessage = "Exception getting DB_ID: " & ex.Message
                        Finally
                            ' .Close() - do not include .Dispose.
                            connection.Close()
                        End Try
                    Else
                        success = False
                        errorMessage = connection.LastErrorMessage
                        If intTries > 1 Then
                            errorMessage &= " (" & intTries & " attempts)"
                        End If
                        ' Open failures are retried while fewer than three attempts have been
                        ' made; there is no sleep between them unless LocalDB is in use.
                        blnRetry = (intTries < 3)
                    End If
                Else
                    success = False
                    errorMessage = "Could not create connection to server."
                End If

                ' CREATE DATABASE runs only when the existence check itself succeeded and found
                ' nothing; a failed check leaves the database reported as not found.
                If blnFound = False Then
                    If createIfNotFound Then
                        If success Then
                            strSql = "CREATE DATABASE " & m_DatabaseName
                            success = ExecuteSQL(strSql, errorMessage, connection)
                            If success Then
                                blnFound = True
                            End If
                        Else
                            ' leave not found
                        End If
                    Else
                        ' leave not found.
                    End If
                End If

                ' .Close() - do not include .Dispose.
                connection = Nothing
            Else
                ' do nothing
            End If
        End While

        Return blnFound
    End Function

    ''' <summary>
    ''' Lists the user database names on this server, sorted, or on a linked server through the
    ''' prefix, leaving out master, tempdb, model and msdb. dbList is replaced with a new list at
    ''' the start.
    ''' </summary>
    Public Overrides Function DatabaseListForServer(ByRef dbList As List(Of String), Optional ByVal linkedServerName As String = "") As Boolean
        Dim blnSuccess As Boolean = True
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim strSql As String
        Dim dsWrapper As clsDPDataSetWrapper_SQLServer

        dbList = New List(Of String)
        connection = New clsDPDatabaseConnectionWrapper(Me, True)
        If connection.IsValid = True Then

            strSql = "SELECT [name] FROM "
            If linkedServerName <> "" Then
                strSql &= "[" & linkedServerName & "]."
            End If

            strSql &= "master.dbo.sysdatabases WHERE name NOT IN ('master', 'tempdb', 'model', 'msdb') ORDER BY [name];"

            dsWrapper = DirectCast(GetDataSetWrapper(strSql, connection), clsDPDataSetWrapper_SQLServer)
            If dsWrapper IsNot Nothing Then
                Try
                    While (dsWrapper.EOF = False) And (blnSuccess <> False)
                        dbList.Add(dsWrapper("name"))
                        dsWrapper.MoveNext()
                    End While
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            End If
        Else
            blnSuccess = False
        End If

        connection = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Drops m_DatabaseName when DatabaseExistsOnServer finds it. That check runs without creation,
    ''' and its success flag becomes the result when the database is absent, so deleting a database
    ''' that does not exist returns True. SQL Server refuses DROP DATABASE while other sessions are
    ''' using the database.
    ''' </summary>
    Public Overrides Function DeleteDatabaseOnServer(Optional ByRef errorMessage As String = "") As Boolean
        Dim blnSuccess As Boolean = True
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim strSql As String
        Dim blnExists As Boolean

        connection = New clsDPDatabaseConnectionWrapper(Me, True)
        If connection.IsValid Then
            blnExists = DatabaseExistsOnServer(, blnSuccess, errorMessage)
            If blnExists Then
                strSql = "DROP DATABASE " & m_DatabaseName
                blnSuccess = ExecuteSQL(strSql, errorMessage, connection, False)
            End If
        Else
            blnSuccess = False
            errorMessage = "Could not create connection to server."
        End If
        connection = Nothing

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Returns avg_fragmentation_in_percent from sys.dm_db_index_physical_stats in LIMITED mode,
    ''' for all indexes of the table or for one index looked up by name in sysindexes. The result
    ''' stays -1 when a named index is not found or an exception occurs. Otherwise it comes from
    ''' GetSingleValueAsDouble, with 0 as the default and 300 as the timeout.
    ''' </summary>
    Public Overrides Function PercentFragmentationOfIndex(ByVal tableName As String, Optional ByVal indexName As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Dim blnSuccess As Boolean = True
        Dim errorMessage As String = ""
        Dim valueReturned As Double
        Dim indexSql As String

        ' This function is called on all tables when the database structure is verified.
        ' It returns -1 if the fragmentation could not be determined.

        If indexName = "" Then
            indexName = "ALL"
        End If

        indexSql = ""
        valueReturned = -1
        Try
            ' For ALL, the statistics function returns one row per index and partition, and the
            ' figure is whatever GetSingleValueAsDouble takes from that result; nothing is
            ' averaged here.
            If UCase(indexName) = "ALL" Then
                indexSql = "SELECT avg_fragmentation_in_percent AS frag" &
                    " FROM sys.dm_db_index_physical_stats(DB_ID(), OBJECT_ID(N'dbo." & tableName & "'), NULL, NULL, 'LIMITED');"
            Else
                Dim intIndexID As Integer = 0
                ' Check that the index exists before asking for its fragmentation.
                indexSql = "SELECT indid FROM sysindexes WHERE id=OBJECT_ID(N'dbo." & tableName & "') AND name='" & indexName & "';"
                intIndexID = GetSingleValueAsLong(indexSql, connection, 0, , blnSuccess, "PercentFragmentationOfIndex index ID of " & tableName & "." & indexName)
                If intIndexID > 0 Then
                    indexSql = "SELECT avg_fragmentation_in_percent AS frag" &
                        " FROM sys.dm_db_index_physical_stats(DB_ID(), OBJECT_ID(N'dbo." & tableName & "'), " & intIndexID & ", NULL, 'LIMITED');"
                Else
                    indexSql = ""
                    blnSuccess = False
                    errorMessage = "Index '" & indexName & "' not found."
                End If
            End If

            If indexSql <> "" Then
                valueReturned = GetSingleValueAsDouble(indexSql, connection, 0, 300, blnSuccess, "PercentFragmentationOfIndex of " & tableName & "." & indexName)
            End If

        Catch ex As Exception
            blnSuccess = False
            errorMessage = "Exception: " & ex.Message
            HandleException(ex, indexSql, "PercentFragmentationOfIndex", False)
        End Try

        If errorMessage <> "" Then
            GenerateMessage("PercentFragmentationOfIndex encountered error: " & errorMessage, clsDPMessage.MessageSeverity.Severity_Error)
        End If

        Return valueReturned
    End Function

    Public Overrides Function PrimaryDatabaseFilePath(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Return ("")
    End Function

    ''' <summary>
    ''' xtype 'P' limits the match to stored procedures, so a table or view with the same name does
    ''' not count; valueOnFail is handed to QueryHasData for the case where the query itself fails.
    ''' </summary>
    Protected Function StoredProcedureExists(ByVal storedProcedureName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal valueOnFail As Boolean = False) As Boolean
        Dim strSql As String
        strSql = "SELECT name FROM sysobjects " & " WHERE name='" & Replace(storedProcedureName, "'", "''") & "' AND xtype='P'"

        Return QueryHasData(strSql, connection, valueOnFail)
    End Function

    ''' <summary>
    ''' Same shape as TableListForDatabase, but reads procedure names from
    ''' information_schema.routines filtered to ROUTINE_TYPE 'PROCEDURE'.
    ''' </summary>
    Public Overrides Function StoredProcedureListForDatabase(ByRef queryList As List(Of String), Optional databaseName As String = "", Optional linkedServerName As String = "") As Boolean
        ' If database name is provided, connection should be opened to server and given database.
        ' Otherwise, should use connection to default database.

        Dim blnSuccess As Boolean = True
        Dim connection As clsDPDatabaseConnectionWrapper
        Dim strSql As String
        Dim dsWrapper As clsDPDataSetWrapper_SQLServer

        queryList = New List(Of String)
        connection = New clsDPDatabaseConnectionWrapper(Me, (databaseName <> ""))
        If connection.IsValid = True Then

            strSql = "SELECT [ROUTINE_NAME] FROM "

            If linkedServerName <> "" Then
                strSql &= "[" & linkedServerName & "]."
            End If

            If databaseName <> "" Then
                strSql &= "[" & databaseName & "]."
            End If

            strSql &= "information_schema.routines WHERE ROUTINE_TYPE = 'PROCEDURE' ORDER BY [ROUTINE_NAME];"

            dsWrapper = DirectCast(GetDataSetWrapper(strSql, connection), clsDPDataSetWrapper_SQLServer)
            If dsWrapper IsNot Nothing Then
                Try
                    While (dsWrapper.EOF = False) And (blnSuccess <> False)
                        queryList.Add(dsWrapper("ROUTINE_NAME"))
                        dsWrapper.MoveNext()
                    End While
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    dsWrapper.Close()
                    dsWrapper = Nothing
                End Try
            End If
        Else
            blnSuccess = False
        End If

        connection = Nothing

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Calls LocalServerNameList with localOnly False, so servers visible on the network count as
    ''' well as those on this computer. As a side effect, it can start and then stop or pause the
    ''' SQL Server Browser service.
    ''' </summary>
    Public Shared Function HaveLocalServer() As Boolean
        Return LocalServerNameList().Count > 0
    End Function

    ''' <summary>
    ''' Looks for SqlLocalDB.exe under the system drive's Program Files, in the 120, 110 and 100
    ''' tool folders in that order, and returns the first file that exists; with SystemDrive C:, the
    ''' first candidate is C:\Program Files\...\120\Tools\Binn\SqlLocalDB.exe. When none exists, it
    ''' returns the bare file name for FileSystem_ExecuteCommand to resolve.
    ''' </summary>
    Public Shared Function LocalDBExecutableName() As String
        Dim sysDriveLetter As String
        Dim strLocalDBExecutable As String

        ' Get the system drive letter.  Generally C:, but nice to handle all options.
        sysDriveLetter = System.Environment.GetEnvironmentVariable("SystemDrive")

        ' Check the known SQL Server tool folders, newest version first.
        strLocalDBExecutable = sysDriveLetter & "\Program Files\Microsoft SQL Server\120\Tools\Binn\SqlLocalDB.exe"

        If FileSystem_FileExists(strLocalDBExecutable, , 10, 1) Then
            Return strLocalDBExecutable
        End If


        strLocalDBExecutable = sysDriveLetter & "\Program Files\Microsoft SQL Server\110\Tools\Binn\SqlLocalDB.exe"

        If FileSystem_FileExists(strLocalDBExecutable, , 10, 1) Then
            Return strLocalDBExecutable
        End If

        strLocalDBExecutable = sysDriveLetter & "\Program Files\Microsoft SQL Server\100\Tools\Binn\SqlLocalDB.exe"

        If FileSystem_FileExists(strLocalDBExecutable, , 10, 1) Then
            Return strLocalDBExecutable
        End If

        Return LOCALDB_EXECUTABLENAME
    End Function

    ''' <summary>
    ''' Enumerates SQL Server instances through SMO, optionally only on this computer, and returns
    ''' their names sorted ascending. A stopped or paused SQL Server Browser service is started for
    ''' the enumeration and returned to its earlier state afterwards. Every error is swallowed, so a
    ''' failure simply yields a shorter or empty list.
    ''' </summary>
    Public Shared Function LocalServerNameList(Optional ByVal localOnly As Boolean = False) As List(Of String)
        Dim serverList As List(Of String)
        Dim sqlServerInstalls As DataTable
        Dim serverIndex As Integer
        Dim serverName As String
        Dim sqlBrowserServiceController As ServiceController
        Dim originalStatus As ServiceControllerStatus
        Dim blnUnpauseBrowserService As Boolean


        serverList = New List(Of String)

        ' If the browser service is not running, we need to temporarily start it to find the SQL Server list.
        blnUnpauseBrowserService = False
        Try
            sqlBrowserServiceController = New ServiceController("SQL Server Browser")
            originalStatus = sqlBrowserServiceController.Status
            ' The flag records that this call changed the service, so only a service started here
            ' is stopped or paused again at the end.
            If (originalStatus.Equals(ServiceControllerStatus.Stopped)) OrElse (originalStatus.Equals(ServiceControllerStatus.Paused)) Then
                sqlBrowserServiceController.Start()
                blnUnpauseBrowserService = True
            End If
        Catch ex As Exception
            ' Do nothing.
        End Try

        Try
            sqlServerInstalls = SmoApplication.EnumAvailableSqlServers(localOnly)
            ' The sort is applied to DefaultView, so the loop has to read DefaultView rows rather
            ' than the table's Rows to get names in sorted order.
            sqlServerInstalls.DefaultView.Sort = "Name ASC"
            For serverIndex = 0 To sqlServerInstalls.DefaultView.Count - 1
                serverName = sqlServerInstalls.DefaultView(serverIndex)("Name")
                serverList.Add(serverName)
            Next
        Catch ex As Exception
            ' ignore 
        End Try

        ' If we had to start the browser service, we should stop it now.
        If blnUnpauseBrowserService Then
            sqlBrowserServiceController = New ServiceController("SQL Server Browser")
            Try
                ' The status saved before starting decides the restore step: a service that was
                ' stopped is stopped again, and one that was paused is paused.
                If originalStatus.Equals(ServiceControllerStatus.Stopped) Then
                    sqlBrowserServiceController.Stop()
                Else
                    sqlBrowserServiceController.Pause()
                End If
            Catch ex As Exception
                ' Do nothing.
            End Try
        End If

        Return serverList

    End Function

End Class
