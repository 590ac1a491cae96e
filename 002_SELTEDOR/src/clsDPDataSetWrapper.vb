''' <summary>
''' Wraps one ADO.NET table, held in a private DataSet under the name WRAPPER_SOURCETABLE, behind a
''' record-set style cursor: a current row (m_DataRow) and its index are moved by the Move methods
''' and read or written through the default Value properties. Derived classes supply the
''' provider-specific adapter, command builder, adapter event handlers and command parameters. Each
''' constructor builds the adapter through CreateAdapter and then calls Refresh to fill the table,
''' retrying failures that HandleException judges transient. For locking types on SQL Server, the
''' query-string constructor injects a table hint into the query and begins a transaction, which
''' Close later commits. Edits set the deleted, inserted and updated flags, and Update uses them to
''' decide whether to push changes through the adapter; Close then disposes the data set, adapter
''' commands and connection.
''' </summary>
MustInherit Class clsDPDataSetWrapper

    ''' <summary>
    ''' Passed to Update. Normal and AfterBulkChange write pending changes at once, while
    ''' SingleRowInBulkChange writes only when BulkChangeRowsPerUpdate calls have accumulated.
    ''' </summary>
    Enum UpdateTypeEnum
        Normal
        SingleRowInBulkChange
        AfterBulkChange
    End Enum

    ''' <summary>
    ''' Chooses the SQL Server table hint that the query-string constructor inserts. SingleRowUpdate
    ''' adds UPDLOCK with ROWLOCK; the multi-row, Semaphore and ContentionSpot types add UPDLOCK;
    ''' the read-only types and InsertOnly add none, so they open no transaction.
    ''' </summary>
    Enum LockTypeEnum
        ReadOnly_NoLock
        ReadOnly_NoLock_NotForwardOnly
        InsertOnly
        SingleRowUpdate
        MultiRowUpdate
        MultiRowUpdate_NotForwardOnly
        Semaphore
        ContentionSpot
    End Enum

    ''' <summary>
    ''' Name of the single table that the adapter fills inside m_DataSet; every row, column and view
    ''' member looks this table up by name.
    ''' </summary>
    Protected Const WRAPPER_SOURCETABLE As String = "WrapperTable"
    ''' <summary>
    ''' Upper bound on attempts in each fill retry loop; a loop also stops early once
    ''' HandleException reports the error as not retryable.
    ''' </summary>
    Protected Const ADAPTER_RETRIES As Int16 = 5

    Protected m_Connection As clsDPDatabaseConnectionWrapper
    ''' <summary>
    ''' Filled in by OpenConnectionIfNeeded and passed back to CloseConnectionIfNeeded in Close.
    ''' </summary>
    Protected m_GotConnection As Boolean

    ''' <summary>
    ''' True only when this wrapper began the transaction itself; Close commits only in that case,
    ''' so a transaction already open on the passed connection is not committed here.
    ''' </summary>
    Protected m_StartedTransaction As Boolean

    Protected m_CommandObject As Common.DbCommand
    Protected m_Adapter As Common.DbDataAdapter
    Protected m_CommandBuilder As Common.DbCommandBuilder
    Protected m_DataSet As DataSet
    ''' <summary>
    ''' Current row used by Value, Delete and CopyDataToDataRow; set to Nothing whenever
    ''' m_DataRowIndex falls outside the table.
    ''' </summary>
    Protected m_DataRow As DataRow
    Protected m_DataRowIndex As Integer
    Protected m_DataRowDeleted As Boolean

    Protected m_Query As String

    ''' <summary>
    ''' Pending-change flags set by Delete, AddNew and the Value setters; Update writes only when at
    ''' least one is set and clears all three after a write.
    ''' </summary>
    Protected m_DataDeleted As Boolean
    Protected m_DataInserted As Boolean
    Protected m_DataUpdated As Boolean
    Protected m_LastErrorMessage As String
    Protected m_LastErrorNumber As Integer
    ''' <summary>
    ''' Set from the outcome of the last Refresh, so IsValid reports False until a fill has
    ''' succeeded.
    ''' </summary>
    Protected m_QueryValid As Boolean

    Protected m_LockType As LockTypeEnum
    Protected m_AllowRetries As Boolean
    Protected m_CommandTimeout As Integer
    Protected m_ReturnInsertedRowIdentityValue As Boolean
    Protected m_IdentityFieldName As String
    Protected m_DatabaseAccess As clsDPDatabaseAccess

    ''' <summary>
    ''' Update increments m_BulkChangeUpdatesSinceCommit on every call and resets it after a write;
    ''' in SingleRowInBulkChange mode a write happens once the count reaches
    ''' m_BulkChangeRowsPerUpdate.
    ''' </summary>
    Protected m_BulkChangeRowsPerUpdate As Integer
    Protected m_BulkChangeUpdatesSinceCommit As Integer

    ''' <summary>
    ''' One-slot semaphore so that only one Refresh at a time clears and refills the data set; Close
    ''' closes it.
    ''' </summary>
    Private m_Semaphore_Refresh As New Threading.Semaphore(1, 1)

    ''' <summary>
    ''' Builds the wrapper from a query string. For hinted lock types on SQL Server it rewrites the
    ''' query, opens a connection if needed and begins a transaction if none is open; it then
    ''' creates the adapter and fills the table. Failures along this path are recorded in
    ''' LastErrorMessage rather than raised here.
    ''' </summary>
    Sub New(ByVal databaseAccess As clsDPDatabaseAccess, ByVal query As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal lockType As LockTypeEnum = LockTypeEnum.ReadOnly_NoLock, Optional ByVal allowRetries As Boolean = True, Optional ByVal commandTimeout As Integer = 30, Optional ByVal forceADONET As Boolean = False, Optional ByVal allowDuringMaintenance As Boolean = False)

        ' Clear resets every field first, including m_DatabaseAccess, so the assignments below
        ' must follow it.
        Clear()

        Dim ok As Boolean

        m_DatabaseAccess = databaseAccess
        m_Connection = connection
        m_LockType = lockType
        m_AllowRetries = allowRetries
        m_CommandTimeout = commandTimeout
        ok = True

        ' With no database access object nothing is built and m_DataSet stays Nothing; most
        ' members then return their defaults, and EOF reports False in that state.
        If Not m_DatabaseAccess Is Nothing Then

            Dim prefixWorked As Boolean = False

            ' Hints are injected only for SQL Server; on other providers prefixWorked stays False,
            ' so no transaction is begun either.
            If m_DatabaseAccess.UsingSQLServer Then
                Dim Prefix As String = ""
                Select Case m_LockType
                    Case LockTypeEnum.SingleRowUpdate
                        Prefix = "WITH (UPDLOCK, ROWLOCK)"
                    Case LockTypeEnum.MultiRowUpdate
                        Prefix = "WITH (UPDLOCK)"
                    Case LockTypeEnum.MultiRowUpdate_NotForwardOnly
                        Prefix = "WITH (UPDLOCK)"
                    Case LockTypeEnum.Semaphore
                        Prefix = "WITH (UPDLOCK)"
                    Case LockTypeEnum.ContentionSpot
                        Prefix = "WITH (UPDLOCK)"
                    Case LockTypeEnum.InsertOnly
                        Prefix = ""
                End Select

                If Prefix <> "" Then
                    'Insert prefix in the query, however check first if it's based on an inner join, in which case adding a ROWLOCK hint generates an invalid query
                    If query.IndexOf("INNER JOIN") < 1 Then
                        ' The hint goes before the first " WHERE", else before " ORDER BY", else
                        ' before a semicolon. These searches are case-sensitive, and a match at
                        ' position 0 counts as not found. Example: "SELECT * FROM T WHERE A=1"
                        ' with SingleRowUpdate becomes "SELECT * FROM T WITH (UPDLOCK, ROWLOCK)
                        ' WHERE A=1".
                        Dim PrefixPoint As Int32 = query.IndexOf(" WHERE")
                        If PrefixPoint < 1 Then
                            PrefixPoint = query.IndexOf(" ORDER BY")
                            If PrefixPoint < 1 Then
                                PrefixPoint = query.IndexOf(";")
                                ' With none of the three markers, a semicolon is appended so that
                                ' the hint lands at the end. Example: "SELECT * FROM T" becomes
                                ' "SELECT * FROM T WITH (UPDLOCK) ;".
                                If PrefixPoint < 1 Then
                                    query &= ";"
                                    PrefixPoint = query.IndexOf(";")
                                End If
                            End If
                        End If

                        query = query.Substring(0, PrefixPoint) & " " & Prefix & " " & query.Substring(PrefixPoint)

                        ' Only a query that actually received a hint triggers the transaction
                        ' below; an INNER JOIN query under a locking type runs with no hint and no
                        ' transaction.
                        prefixWorked = True
                    End If

                End If
            End If

            Me.m_Query = query
            m_DataSet = New DataSet
            If prefixWorked Then
                ' Update locks taken by the hinted select are held until the transaction ends. The
                ' connection is therefore opened if needed, and a transaction begun only when none
                ' is already open on it, so that Close can commit it.
                ok = m_DatabaseAccess.OpenConnectionIfNeeded(m_Connection, m_GotConnection, True, allowDuringMaintenance, "DSWrapper:" & query, 0)
                If ok Then
                    If m_Connection.Transaction Is Nothing Then
                        If m_Connection.BeginTransaction() Then
                            m_StartedTransaction = True
                        Else
                            ok = False
                            m_LastErrorMessage = m_Connection.LastErrorMessage
                            m_LastErrorNumber = m_Connection.LastErrorNumber
                        End If
                    End If
                Else
                    ' ok is already False from OpenConnectionIfNeeded; LastErrorNumber keeps the
                    ' value set by Clear.
                    m_LastErrorMessage = "Could not create connection for read/write transaction."
                End If
            End If

            ' A successful CreateAdapter is followed by an initial Refresh, so the first row is
            ' current straight after construction.
            If ok Then
                If CreateAdapter(Me.m_DatabaseAccess) Then
                    Refresh()
                Else
                    m_LastErrorMessage = "CreateAdapter failed."
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Provider hooks. CreateAdapter must leave m_Adapter set, because Refresh, Update and IsValid
    ''' require it. Update calls CreateCommandBuilder before every write, and SetAdapterHandlers and
    ''' RemoveAdapterHandlers bracket each adapter update.
    ''' </summary>
    Protected MustOverride Function CreateAdapter(ByVal databaseAccess As clsDPDatabaseAccess, Optional ByVal withQuery As Boolean = True) As Boolean
    Protected MustOverride Function CreateCommandBuilder() As Boolean
    Protected MustOverride Sub SetAdapterHandlers()
    Protected MustOverride Sub RemoveAdapterHandlers()

    ''' <summary>
    ''' Builds the wrapper around a prepared command. The lock type stays ReadOnly_NoLock from
    ''' Clear, no hint or transaction is involved, and the timeout comes from the command. m_Query
    ''' stays empty, so the column-name lookups that search the query text return "".
    ''' </summary>
    Sub New(ByVal databaseAccess As clsDPDatabaseAccess, ByRef cmdObject As Common.DbCommand, Optional ByVal allowRetries As Boolean = True)

        Clear()

        Me.m_DatabaseAccess = databaseAccess
        Me.m_CommandObject = cmdObject
        m_AllowRetries = allowRetries
        m_CommandTimeout = cmdObject.CommandTimeout
        If Not Me.m_DatabaseAccess Is Nothing Then

            m_DataSet = New DataSet
            If CreateAdapter(Me.m_DatabaseAccess, True) Then
                Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets the cursor, change flags, error state and settings to their defaults. It does not
    ''' dispose or clear m_DataSet or m_Adapter, and it leaves m_BulkChangeUpdatesSinceCommit as it
    ''' is.
    ''' </summary>
    Sub Clear()

        Me.m_DatabaseAccess = Nothing

        m_DataRowIndex = 0
        m_DataDeleted = False
        m_DataInserted = False
        m_DataUpdated = False
        m_DataRowDeleted = False
        m_LastErrorMessage = ""
        m_LastErrorNumber = 0
        m_Connection = Nothing
        m_LockType = LockTypeEnum.ReadOnly_NoLock
        m_StartedTransaction = False
        m_GotConnection = False
        m_CommandObject = Nothing
        m_QueryValid = False
        Me.m_Query = ""
        m_AllowRetries = False
        m_CommandTimeout = 0
        m_BulkChangeRowsPerUpdate = 0

    End Sub

    ''' <summary>
    ''' The handler arrives as Object and is cast, so a delegate of another type raises
    ''' InvalidCastException. Nothing is attached while the data set has no table.
    ''' </summary>
    Sub AddHandlerForColumnChanged(ByVal delegateObject As Object)

        If m_DataSet.Tables.Count > 0 Then
            AddHandler m_DataSet.Tables(WRAPPER_SOURCETABLE).ColumnChanged, CType(delegateObject, DataColumnChangeEventHandler)
        End If

    End Sub

    Public Sub AddHandlerForTableNewRow(ByVal delegateObject As Object)
        If m_DataSet.Tables.Count > 0 Then
            AddHandler m_DataSet.Tables(WRAPPER_SOURCETABLE).TableNewRow, CType(delegateObject, DataTableNewRowEventHandler)
        End If
    End Sub

    ''' <summary>
    ''' Creates a row from the table's schema, appends it and makes it current at the last index; it
    ''' reaches the database only through a later Update.
    ''' </summary>
    Public Sub AddNew()
        If Not m_DataSet Is Nothing Then
            m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).NewRow()
            m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Add(m_DataRow)
            m_DataRowIndex = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count - 1
            m_DataInserted = True
        End If
    End Sub

    ''' <summary>
    ''' A DataRow belongs to the table that created it, so the row must come from NewRow on this
    ''' wrapper's table, or Rows.Add throws.
    ''' </summary>
    Public Sub AddNew(ByVal row As DataRow)
        If Not m_DataSet Is Nothing Then
            m_DataRow = row
            m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Add(m_DataRow)
            m_DataRowIndex = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count - 1
            m_DataInserted = True
        End If
    End Sub

    ''' <summary>
    ''' With the default of 0 set by Clear, SingleRowInBulkChange calls never write; pending changes
    ''' wait for an Update of another type.
    ''' </summary>
    Public Property BulkChangeRowsPerUpdate As Integer
        Get
            Return m_BulkChangeRowsPerUpdate
        End Get
        Set(value As Integer)
            m_BulkChangeRowsPerUpdate = value
        End Set
    End Property

    ''' <summary>
    ''' Commits the transaction this wrapper started, then disposes the table, data set, command
    ''' builder and each adapter command, closes the refresh semaphore and releases the connection.
    ''' The result is False only when the commit fails, and General_GenerateFailMessage receives
    ''' that outcome with the error text.
    ''' </summary>
    Public Function Close() As Boolean

        Dim result As Boolean
        Dim ok As Boolean

        ok = True

        If m_StartedTransaction Then
            'need commit
            If (Not m_Connection Is Nothing) AndAlso (Not m_Connection.Transaction Is Nothing) Then
                ' On failure the message is extended with the global connection count and how long
                ' this connection has been open.
                If Not m_Connection.CommitTransaction() Then
                    ok = False
                    m_LastErrorMessage = m_Connection.LastErrorMessage & " with " & g_DBAccess.ConnectionCount & " connections. Connection opened " & FormatTimeSpan(m_Connection.OpenUTCTime, Date.UtcNow, False) & " ago"
                    m_LastErrorNumber = m_Connection.LastErrorNumber
                End If
            End If
        End If

        m_DataRow = Nothing
        If Not m_DataSet Is Nothing Then        'clean up data set
            ' The named table may not exist when no fill succeeded; the collection's name indexer
            ' then returns Nothing.
            If Not m_DataSet.Tables(WRAPPER_SOURCETABLE) Is Nothing Then
                m_DataSet.Tables(WRAPPER_SOURCETABLE).Dispose()
            End If
            m_DataSet.Dispose()
            m_DataSet = Nothing
        End If
        If Not m_CommandBuilder Is Nothing Then
            m_CommandBuilder.Dispose()
            m_CommandBuilder = Nothing
        End If
        If Not m_Adapter Is Nothing Then
            If Not m_Adapter.SelectCommand Is Nothing Then
                ' Each command is detached from the connection before it is disposed; the
                ' connection itself is handed to CloseConnectionIfNeeded below.
                m_Adapter.SelectCommand.Connection = Nothing
                m_Adapter.SelectCommand.Dispose()
                m_Adapter.SelectCommand = Nothing
            End If
            If Not m_Adapter.UpdateCommand Is Nothing Then
                m_Adapter.UpdateCommand.Connection = Nothing
                m_Adapter.UpdateCommand.Dispose()
                m_Adapter.UpdateCommand = Nothing
            End If
            If Not m_Adapter.InsertCommand Is Nothing Then
                m_Adapter.InsertCommand.Connection = Nothing
                m_Adapter.InsertCommand.Dispose()
                m_Adapter.InsertCommand = Nothing
            End If
            If Not m_Adapter.DeleteCommand Is Nothing Then
                m_Adapter.DeleteCommand.Connection = Nothing
                m_Adapter.DeleteCommand.Dispose()
                m_Adapter.DeleteCommand = Nothing
            End If
            m_Adapter.Dispose()
            m_Adapter = Nothing
        End If
        ' After this, a Refresh on this instance would fail at WaitOne with
        ' ObjectDisposedException.
        m_Semaphore_Refresh.Close()

        If Not m_DatabaseAccess Is Nothing Then
            m_DatabaseAccess.CloseConnectionIfNeeded(m_Connection, m_GotConnection, True, False)
        End If
        m_Connection = Nothing
        m_GotConnection = False

        General_GenerateFailMessage(ok, "DataSetWrapper.Close", m_LastErrorMessage, "")
        result = ok

        Close = result
    End Function


    ''' <summary>
    ''' Counts the columns of the filled table; returns 0 when there is no data set.
    ''' </summary>
    Public Function ColumnCount() As Int64

        Dim result As Int64 = 0

        If Not m_DataSet Is Nothing Then
            result = m_DataSet.Tables(WRAPPER_SOURCETABLE).Columns.Count
        End If

        Return result

    End Function

    Function ColumnDataType(ByVal index As Integer) As Type

        ' String's type is the fallback when there is no data set.
        Dim result As Type = GetType(String)

        If Not m_DataSet Is Nothing Then
            result = m_DataSet.Tables(WRAPPER_SOURCETABLE).Columns(index).DataType
        End If

        Return result

    End Function

    ''' <summary>
    ''' Compares names case-insensitively by upper-casing both sides and stops at the first match.
    ''' The Boolean converts to the declared String return, so callers receive "True" or "False".
    ''' </summary>
    Function ColumnExists(ByVal name As String) As String

        Dim result As String = False

        If Not m_DataSet Is Nothing Then
            Dim dc As DataColumn
            For Each dc In m_DataSet.Tables(WRAPPER_SOURCETABLE).Columns
                result = (dc.ColumnName.ToUpper = name.ToUpper)
                If result Then Exit For
            Next
        End If

        Return result

    End Function

    Public Function ColumnName(ByVal index As Integer) As String

        Dim result As String = ""

        If Not m_DataSet Is Nothing Then
            ' Returns "" when there is no data set.
            result = m_DataSet.Tables(WRAPPER_SOURCETABLE).Columns(index).ColumnName
        End If

        Return result

    End Function

    ''' <summary>
    ''' Resolves against this wrapper's own query text.
    ''' </summary>
    Function ColumnNameForSourceColumnName(ByVal sourceName As String) As String

        Return ColumnNameForSourceColumnName(sourceName, m_Query)

    End Function

    ''' <summary>
    ''' Finds the bracketed alias that follows "[source] AS ". Example: in "SELECT [Cust] AS [Name]
    ''' FROM T", sourceName "Cust" (length 4) starts at location; location+4+6 is the alias's "[",
    ''' IndexOf("]") from there is 5, and Substring(start+1, 4) gives "Name". A bracketed source
    ''' without an alias maps to itself, and anything else gives "".
    ''' </summary>
    Shared Function ColumnNameForSourceColumnName(ByVal sourceName As String, ByVal query As String) As String

        Dim result As String

        If query.Contains("[" & sourceName & "] AS ") Then
            Dim location As Integer = query.IndexOf("[" & sourceName & "] AS ")
            Dim location2 As Int32 = query.Substring(location + sourceName.Length + 6).IndexOf("]")
            result = query.Substring(location + sourceName.Length + 6 + 1, location2 - 1)
        ElseIf query.Contains("[" & sourceName & "]") Then
            result = sourceName
        Else
            result = ""
        End If

        Return result

    End Function

    ''' <summary>
    ''' Nothing after Close, which clears this reference.
    ''' </summary>
    Function Connection() As clsDPDatabaseConnectionWrapper
        Return m_Connection
    End Function

    ''' <summary>
    ''' Copies by column name from the current row's table, so the target row needs every one of
    ''' those columns. Any failure, including having no current row, returns False; columns copied
    ''' before the failure keep their new values.
    ''' </summary>
    Public Function CopyDataToDataRow(ByRef toDataRow As DataRow) As Boolean

        Dim result As Boolean
        Dim Col As Integer
        Dim ColName As String
        Dim ok As Boolean

        ok = True

        Try
            For Col = 0 To m_DataRow.Table.Columns.Count - 1
                ColName = m_DataRow.Table.Columns(Col).ColumnName
                toDataRow(ColName) = m_DataRow(ColName)
            Next
        Catch ex As Exception
            ok = False
        End Try

        result = ok
        CopyDataToDataRow = result

    End Function

    ''' <summary>
    ''' RowFilter takes a DataView expression; an invalid one raises, which becomes False with the
    ''' exception text in errorMessage.
    ''' </summary>
    Function DefaultView_SetFilter(ByVal filterString As String, ByRef errorMessage As String) As Boolean

        Dim result As Boolean
        Dim ok As Boolean

        ok = True

        errorMessage = ""
        Try
            m_DataSet.Tables(WRAPPER_SOURCETABLE).DefaultView.RowFilter = filterString
        Catch ex As Exception
            ok = False
            errorMessage = "Exception: " & ex.Message
        End Try

        result = ok
        Return result

    End Function

    ''' <summary>
    ''' An empty sort string turns on ApplyDefaultSort, which orders by the primary key when the
    ''' table has one. Failures return False without a message.
    ''' </summary>
    Function DefaultView_SetSort(ByVal sortString As String) As Boolean

        Dim result As Boolean
        Dim ok As Boolean

        ok = True

        Try
            m_DataSet.Tables(WRAPPER_SOURCETABLE).DefaultView.Sort = sortString
            If sortString = "" Then
                m_DataSet.Tables(WRAPPER_SOURCETABLE).DefaultView.ApplyDefaultSort = True

            End If
        Catch ex As Exception
            ok = False
        End Try

        result = ok

        Return result

    End Function


    ''' <summary>
    ''' A row loaded from the database stays in Rows with state Deleted until Update, so the cursor
    ''' index is unchanged; a row added since the last Update is removed at once. Reading values
    ''' from a Deleted row throws DeletedRowInaccessibleException.
    ''' </summary>
    Public Sub Delete()
        If Not m_DataSet Is Nothing Then
            m_DataRow.Delete()
            m_DataRowDeleted = True
            m_DataDeleted = True
        End If
    End Sub


    ''' <summary>
    ''' True once the index reaches Rows.Count, for example after MoveNext past the last row, or at
    ''' once for an empty table. A negative index, or having no data set, gives False.
    ''' </summary>
    Public Function EOF() As Boolean

        Dim result As Boolean = False

        If Not m_DataSet Is Nothing Then
            result = m_DataRowIndex >= m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count
        End If

        EOF = result

    End Function

    ''' <summary>
    ''' Fills a caller-supplied data set with this wrapper's adapter. The target is cleared before
    ''' each attempt so that rows from a failed attempt are discarded; the result is True only if an
    ''' attempt completed.
    ''' </summary>
    Function FillDataSet(ByVal aDataSet As DataSet) As Boolean

        Dim result As Boolean
        Dim done As Boolean
        Dim ok As Boolean
        Dim Tries As Int16

        done = False
        ok = True

        Tries = 0
        Do While Not done And ok And Tries < ADAPTER_RETRIES

            Tries = Tries + 1

            Try
                aDataSet.Clear()
                m_Adapter.Fill(aDataSet)
                done = True
            Catch ex As Exception
                ' HandleException sets ok to False for errors other than timeouts or deadlocks, or
                ' when retries are off, which ends the loop.
                HandleException(ex, "FillDataSet", ok, Tries)
            End Try

        Loop

        result = done

        Return result

    End Function

    ''' <summary>
    ''' Same retry scheme as FillDataSet, applied to a single table.
    ''' </summary>
    Function FillDataTable(ByVal aDataTable As DataTable) As Boolean

        Dim result As Boolean
        Dim done As Boolean
        Dim ok As Boolean
        Dim Tries As Int16

        done = False
        ok = True

        Tries = 0
        Do While Not done And ok And Tries < ADAPTER_RETRIES

            Tries = Tries + 1

            Try
                aDataTable.Clear()
                m_Adapter.Fill(aDataTable)
                done = True
            Catch ex As Exception
                HandleException(ex, "FillDataTable", ok, Tries)
            End Try

        Loop

        result = done

        Return result

    End Function

    ''' <summary>
    ''' Returns m_DataSet as it is. Only when m_DataSet is Nothing (no database access at
    ''' construction, or after Close) does it create a new one and run the fill loop on a local
    ''' OleDbDataAdapter.
    ''' </summary>
    Public Function GetDataSet() As DataSet

        If m_DataSet Is Nothing Then
            m_DataSet = New DataSet

            Dim tries As Int16
            Dim ok As Boolean
            Dim localAdapter As New System.Data.OleDb.OleDbDataAdapter
            Dim done As Boolean

            done = False
            ok = True

            tries = 0
            Do While Not done And ok And tries < ADAPTER_RETRIES

                tries = tries + 1

                Try
                    localAdapter.Fill(m_DataSet, WRAPPER_SOURCETABLE)
                    done = True
                Catch ex As Exception
                    HandleException(ex, "GetDataSet", ok, tries)
                End Try

            Loop

        End If

        Return (m_DataSet)

    End Function

    ''' <summary>
    ''' Like GetDataSet, but on that path it also adds an empty table under the wrapper's name when
    ''' the fill left none, so the indexer below finds one.
    ''' </summary>
    Public Function GetDataTable() As DataTable

        If m_DataSet Is Nothing Then
            m_DataSet = New DataSet

            Dim tries As Int16
            Dim ok As Boolean
            Dim localAdapter As New System.Data.OleDb.OleDbDataAdapter
            Dim done As Boolean

            done = False
            ok = True

            tries = 0
            Do While Not done And ok And tries < ADAPTER_RETRIES

                tries = tries + 1

                Try
                    localAdapter.Fill(m_DataSet, WRAPPER_SOURCETABLE)
                    done = True
                Catch ex As Exception
                    HandleException(ex, "GetDataSet", ok, tries)
                End Try

            Loop

            If Not m_DataSet.Tables.Contains(WRAPPER_SOURCETABLE) Then
                m_DataSet.Tables.Add(WRAPPER_SOURCETABLE)
            End If

        End If

        Return (m_DataSet.Tables(WRAPPER_SOURCETABLE))

    End Function

    ''' <summary>
    ''' Requires a data set, an adapter and a successful last Refresh; Or evaluates all three.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return (Not ((m_DataSet Is Nothing) Or (m_Adapter Is Nothing) Or (Not m_QueryValid)))
    End Function

    ''' <summary>
    ''' Offsets the cursor by numRecords from the current row, from the first row (startEnum 1) or
    ''' from the last row (startEnum 2). Example with 5 rows: Move(-1, 2) sets the index to 4, then
    ''' 3, and row 3 becomes current; Move(2) from index 4 gives 6, which leaves no current row and
    ''' EOF True.
    ''' </summary>
    Public Sub Move(ByVal numRecords As Integer, Optional ByVal startEnum As Integer = 0)

        'startEnum values: 0=CurrentRow, 1=First Row, 2=Last Row
        If Not m_DataSet Is Nothing Then

            If startEnum = 1 Then       'MoveFirst
                m_DataRowIndex = 0
            ElseIf startEnum = 2 Then   'MoveLast
                m_DataRowIndex = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count - 1
            End If

            m_DataRowIndex = m_DataRowIndex + numRecords

            If m_DataRowIndex >= 0 And m_DataRowIndex < m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count Then
                m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows(m_DataRowIndex)
            Else
                m_DataRow = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Scans forward from the current row to the end, then wraps to the first row and stops before
    ''' the starting row, so each row is compared at most once. On success the match is current;
    ''' otherwise the cursor ends on the starting row, or at EOF if it started there. Comparison
    ''' goes through Value, so a null column matches "" or 0. An exception in the forward scan is
    ''' swallowed and the wrapped scan runs; an exception there propagates.
    ''' </summary>
    Public Function MoveToRowWithValue(ByVal keyColumn As String, ByVal keyValue As Object) As Boolean

        Dim result As Boolean = False
        Dim originalDataRowIndex As Long = m_DataRowIndex

        Try
            While Not EOF() And Not result
                If Me.Value(keyColumn) = keyValue Then
                    result = True
                Else
                    Me.MoveNext()
                End If
            End While

        Catch ex As Exception

        End Try

        If Not result Then
            'move back to the start of the data
            Me.MoveFirst()

            'Go to the original row as there is no point checking that row again
            While Not EOF() And Not result And m_DataRowIndex < originalDataRowIndex
                If Me.Value(keyColumn) = keyValue Then
                    result = True
                Else
                    Me.MoveNext()
                End If
            End While
        End If

        Return result

    End Function

    ''' <summary>
    ''' An empty table leaves index 0 with no current row, which EOF reports as True.
    ''' </summary>
    Public Sub MoveFirst()
        If Not m_DataSet Is Nothing Then
            m_DataRowIndex = 0
            If m_DataRowIndex < m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count Then
                m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows(m_DataRowIndex)
            Else
                m_DataRow = Nothing
            End If
        End If
    End Sub


    ''' <summary>
    ''' On an empty table the index becomes -1 with no current row, and EOF then reports False,
    ''' since -1 is not at least 0.
    ''' </summary>
    Public Sub MoveLast()
        If Not m_DataSet Is Nothing Then
            m_DataRowIndex = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count - 1
            If m_DataRowIndex > -1 Then
                m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows(m_DataRowIndex)
            Else
                m_DataRow = Nothing
            End If
        End If

    End Sub


    ''' <summary>
    ''' Advancing past the end leaves m_DataRow Nothing, so the Value getters then return Nothing.
    ''' </summary>
    Public Sub MoveNext()
        If Not m_DataSet Is Nothing Then
            m_DataRowIndex = m_DataRowIndex + 1
            If m_DataRowIndex < m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count Then
                m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows(m_DataRowIndex)
            Else
                m_DataRow = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Includes rows that are marked Deleted but not yet sent by Update, because those remain in
    ''' Rows.
    ''' </summary>
    Public Function RecordCount() As Int64

        Dim result As Int64 = 0

        If Not m_DataSet Is Nothing Then
            result = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count
        End If

        Return result

    End Function

    ''' <summary>
    ''' Clears and refills the table with the adapter's select command, applying m_CommandTimeout
    ''' before each attempt, and resets the cursor to the first row. Runs under m_Semaphore_Refresh
    ''' so that two threads cannot interleave the clear and the fill.
    ''' </summary>
    Public Function Refresh() As Boolean

        Dim result As Boolean
        Dim ok As Boolean

        ok = True

        If m_Semaphore_Refresh.WaitOne() Then
            Try

                m_DataRow = Nothing
                m_DataRowIndex = 0

                If Not m_DataSet Is Nothing And Not m_Adapter Is Nothing Then

                    ' Clear drops every row, including unsent edits, so pending changes must be
                    ' written with Update before a Refresh.
                    m_DataSet.Clear()

                    Dim tries As Int16 = 0
                    Dim retry As Boolean = True
                    Dim isTimeout As Boolean = False

                    ok = False

                    ' retry holds HandleException's verdict. It stays True only for timeout or
                    ' deadlock messages when m_AllowRetries is set, so those get up to five
                    ' attempts and anything else gets one.
                    Do While Not ok And retry And tries < ADAPTER_RETRIES
                        tries = tries + 1
                        isTimeout = False

                        Dim startTimeout As DateTime = Date.UtcNow
                        Try
                            m_Adapter.SelectCommand.CommandTimeout = m_CommandTimeout
                            m_Adapter.Fill(m_DataSet, WRAPPER_SOURCETABLE)
                            ok = True
                        Catch ex As Exception
                            HandleException(ex, "Refresh (Fill)", retry, tries)
                        End Try
                        ' Elapsed time is measured per attempt. If the last attempt outlasted the
                        ' command timeout, the error text is tagged as a probable timeout; for
                        ' example, with a 30 second timeout, an attempt that fails after 31
                        ' seconds sets isTimeout.
                        If m_CommandTimeout > 0 Then
                            If Date.UtcNow > startTimeout.AddSeconds(m_CommandTimeout) Then
                                isTimeout = True
                            End If
                        End If

                    Loop

                    ' A fill that returned no rows still counts as valid.
                    m_QueryValid = ok

                    ' The else branch is also reached when a successful fill returns zero rows;
                    ' any older stored message then gets the prefix and the query text.
                    If ok AndAlso (m_DataRowIndex < m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows.Count) Then
                        m_DataRow = m_DataSet.Tables(WRAPPER_SOURCETABLE).Rows(m_DataRowIndex)
                    ElseIf m_LastErrorMessage <> "" Then
                        m_LastErrorMessage = "Refresh returned no results: " & m_LastErrorMessage

                        If isTimeout Then m_LastErrorMessage = m_LastErrorMessage & " (Probable timeout)"

                        m_LastErrorMessage = m_LastErrorMessage & ", query: " & m_Adapter.SelectCommand.CommandText
                    End If
                Else
                    ' Reached when construction built no data set or adapter, or after Close.
                    m_LastErrorMessage = "Refresh called in closed state."
                    ok = False
                End If
            Finally
                m_Semaphore_Refresh.Release()
            End Try
        Else
            ok = False
        End If

        result = ok

        Refresh = result

    End Function

    ''' <summary>
    ''' Only the Modified state counts; Added and Deleted rows return False.
    ''' </summary>
    Function RowModified() As Boolean

        If Not m_DataRow Is Nothing Then
            RowModified = (m_DataRow.RowState = DataRowState.Modified)
        Else
            RowModified = False
        End If

    End Function

    ''' <summary>
    ''' Truncates to maxLength characters and then assigns through the Value setter; for example,
    ''' "ABCDEFG" with maxLength 5 stores "ABCDE". A Nothing name or value leaves the column
    ''' untouched; use SetValueToNull to store a database null.
    ''' </summary>
    Public Sub SetStringValue(ByVal name As String, ByVal newValue As String, ByVal maxLength As Integer)

        If Not name Is Nothing Then
            If Not newValue Is Nothing Then
                If newValue.Length > maxLength Then
                    Dim originalValue As String = newValue
                    newValue = newValue.Substring(0, maxLength)
                End If
                Value(name) = newValue
            End If
        End If

    End Sub

    ''' <summary>
    ''' Goes through the Value setter, which flags the row as updated only when the column was not
    ''' already null.
    ''' </summary>
    Public Sub SetValueToNull(ByVal name As String)

        If Not name Is Nothing Then
            Value(name) = DBNull.Value
        End If

    End Sub

    ''' <summary>
    ''' Maps the table column at index back to its name in the query text.
    ''' </summary>
    Function SourceColumnName(ByVal index As Integer) As String
        SourceColumnName = SourceColumnNameForColumnName(ColumnName(index))
    End Function

    Function SourceColumnNameForColumnName(ByVal columnName As String) As String
        SourceColumnNameForColumnName = SourceColumnNameForColumnNameInQuery(columnName, m_Query)
    End Function

    ''' <summary>
    ''' Reads backward from "AS [alias]" to the previous "[". Example: in "SELECT [Cust] AS [Name]
    ''' FROM T", location is 14, the last "[" before it is at 7, Substring(8, 7) gives "Cust] A",
    ''' and cutting at the first "]" leaves "Cust".
    ''' </summary>
    Shared Function SourceColumnNameForColumnNameInQuery(ByVal columnName As String, ByVal query As String) As String

        Dim result As String

        If query.Contains("AS [" & columnName & "]") Then
            Dim location As Integer = query.IndexOf("AS [" & columnName & "]")
            Dim location1 = query.Substring(0, location).LastIndexOf("[")

            result = query.Substring(location1 + 1, location - location1)

            Dim location2 = result.IndexOf("]")          'handle case with comment after column name
            result = result.Substring(0, location2)
        ElseIf query.Contains("[" & columnName & "]") Then
            result = columnName
        Else
            result = ""
        End If

        Return result

    End Function


    ''' <summary>
    ''' Writes pending inserts, updates and deletes through the adapter when there are any.
    ''' CreateCommandBuilder and SetAdapterHandlers from the derived class run first. When an
    ''' inserted row's identity is wanted, the identity settings are kept in protected fields for
    ''' the duration of the update, and the write runs while holding the database access object's
    ''' add-identity semaphore, which is released in Finally.
    ''' </summary>
    Public Sub Update(Optional ByVal updateType As UpdateTypeEnum = UpdateTypeEnum.Normal, Optional ByVal returnInsertedRowIdentityValue As Boolean = False, Optional ByVal identityFieldName As String = "")

        If Not m_DataSet Is Nothing And Not m_Adapter Is Nothing Then

            ' The counter grows on every call, including Normal ones, and resets only after an
            ' actual write. Example: with BulkChangeRowsPerUpdate 3, the third
            ' SingleRowInBulkChange call writes, and an AfterBulkChange call flushes whatever is
            ' left.
            m_BulkChangeUpdatesSinceCommit += 1

            If updateType <> UpdateTypeEnum.SingleRowInBulkChange OrElse (m_BulkChangeRowsPerUpdate > 0 AndAlso m_BulkChangeUpdatesSinceCommit >= m_BulkChangeRowsPerUpdate) Then

                If m_DataDeleted Or m_DataInserted Or m_DataUpdated Then
                    CreateCommandBuilder()

                    Me.m_ReturnInsertedRowIdentityValue = returnInsertedRowIdentityValue
                    Me.m_IdentityFieldName = identityFieldName

                    SetAdapterHandlers()

                    If returnInsertedRowIdentityValue AndAlso Not m_DatabaseAccess Is Nothing Then
                        m_DatabaseAccess.GetAddIdentityRowSemaphore()
                    End If

                    Try
                        Dim changedRows As Integer = m_Adapter.Update(m_DataSet, WRAPPER_SOURCETABLE)
                        If changedRows <= 0 Then
                            'no rows changed
                        End If
                    Catch ex As Exception
                        Throw ex
                    Finally
                        If returnInsertedRowIdentityValue AndAlso Not m_DatabaseAccess Is Nothing Then
                            m_DatabaseAccess.ReleaseAddIdentityRowSemaphore()
                        End If
                    End Try

                    RemoveAdapterHandlers()
                    Me.m_ReturnInsertedRowIdentityValue = False
                    Me.m_IdentityFieldName = ""

                    ' Clearing the flags after a successful write means the next Update with no
                    ' new edits does nothing.
                    m_DataDeleted = False
                    m_DataInserted = False
                    m_DataUpdated = False

                    m_BulkChangeUpdatesSinceCommit = 0
                End If

            End If

        End If

    End Sub

    Function ValueHandleNull(ByVal name As String, ByVal nullValue As Object) As Object

        Dim result As Object
        Dim Temp As Object

        Temp = Value(name)
        If IsDBNull(Temp) Then
            result = nullValue
        Else
            result = Temp
        End If

        Return result

    End Function


    ''' <summary>
    ''' Records the exception as the last error. The text includes the provider error code for
    ''' SqlClient and OleDb exceptions and the attempt number from the second attempt on, as in
    ''' "Exception in Refresh (Fill): msg (Err#n) (Attempt #2)". canRetry is True only when retries
    ''' are allowed and the message contains "timeout" or "deadlock", ignoring case.
    ''' </summary>
    Protected Sub HandleException(ByVal ex As Exception, ByVal location As String, ByRef canRetry As Boolean, ByVal attempts As Integer)

        m_LastErrorNumber = 0
        If TypeOf ex Is Data.SqlClient.SqlException Then
            Dim ose As Data.SqlClient.SqlException = ex
            m_LastErrorNumber = ose.ErrorCode
        ElseIf TypeOf ex Is Data.OleDb.OleDbException Then
            Dim ose As Data.OleDb.OleDbException = ex
            m_LastErrorNumber = ose.ErrorCode
        End If
        m_LastErrorMessage = "Exception in " & location & ": " & ex.Message
        If m_LastErrorNumber <> 0 Then
            m_LastErrorMessage = m_LastErrorMessage & " (Err#" & m_LastErrorNumber & ")"
        End If
        If attempts > 1 Then m_LastErrorMessage = m_LastErrorMessage & " (Attempt #" & attempts & ")"

        If m_AllowRetries Then
            canRetry = (ex.Message.ToLower.Contains("timeout") OrElse ex.Message.ToLower.Contains("deadlock"))
        Else
            canRetry = False
        End If

    End Sub

    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return (m_LastErrorMessage)
        End Get
    End Property

    Public ReadOnly Property LastErrorNumber() As Integer
        Get
            Return (m_LastErrorNumber)
        End Get
    End Property

    ''' <summary>
    ''' Setting the query also updates the adapter's select command text, but no hint is injected
    ''' and nothing is refetched until Refresh is called.
    ''' </summary>
    Public Property Query() As String
        Get
            Return (Me.m_Query)
        End Get
        Set(ByVal Value As String)
            Me.m_Query = Value
            If Not Me.m_Adapter Is Nothing AndAlso Not Me.m_Adapter.SelectCommand Is Nothing Then
                Me.m_Adapter.SelectCommand.CommandText = Me.m_Query
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads from the current row. A database null comes back as "" for strings, Date.FromOADate(0)
    ''' for dates and 0 for anything else, so only ValueIsNull can tell a null from these values;
    ''' with no current row the getter returns Nothing.
    ''' </summary>
    Default Property Value(ByVal name As String, Optional ByVal isNullableID As Boolean = False) As Object

        Get
            Dim result As Object = Nothing

            If Not m_DataRow Is Nothing Then result = m_DataRow(name)

            If result Is DBNull.Value Then
                If m_DataRow.Table.Columns(name).DataType Is GetType(String) Then
                    result = ""
                ElseIf m_DataRow.Table.Columns(name).DataType Is GetType(Date) Then
                    result = Date.FromOADate(0)
                Else
                    result = 0
                End If
            End If

            Return result
        End Get

        Set(ByVal newValue As Object)

            ' With isNullableID, a value of 0 is stored as a database null. Other values are
            ' written only when they differ from what the row holds, so m_DataUpdated marks real
            ' changes only. Example: setting "5" on an Int32 column holding 4 stores 5, while
            ' setting 4 changes nothing.
            Try

                If isNullableID AndAlso newValue = 0 Then
                    newValue = DBNull.Value
                End If

                If Not m_DataRow Is Nothing Then

                    If IsDBNull(newValue) Then
                        ' A null is written only over a non-null value, so repeated null
                        ' assignments do not flag the row as updated.
                        If Not IsDBNull(m_DataRow.Item(name)) Then
                            m_DataRow.Item(name) = newValue
                            m_DataUpdated = True
                        End If
                    Else
                        'Convert.ChangeType saves us having to work out if the value type (Int32, Double, etc) cannot hold the new value
                        If IsDBNull(m_DataRow.Item(name)) OrElse m_DataRow.Item(name) <> newValue Then
                            Dim tmp = Convert.ChangeType(newValue, m_DataRow.Table.Columns(name).DataType)
                            m_DataRow.Item(name) = tmp
                            m_DataUpdated = True
                        End If
                    End If
                End If

            Catch ex As Exception
                ' The error is recorded in LastErrorMessage before the exception is rethrown to
                ' the caller.
                HandleException(ex, "Setting column " & name & " to '" & newValue.ToString & "'", False, 0)
                Throw ex
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Also True when there is no current row, which lets callers tell a real null from the
    ''' defaults that the Value getter substitutes.
    ''' </summary>
    Public ReadOnly Property ValueIsNull(ByVal name As String) As Object
        Get
            Dim result As Object = False

            If m_DataRow Is Nothing OrElse m_DataRow(name) Is Nothing OrElse m_DataRow(name) Is DBNull.Value Then
                result = True
            End If

            Return result
        End Get
    End Property


    ''' <summary>
    ''' Same null substitution as the name-based getter, with the column addressed by position.
    ''' </summary>
    Default Property Value(ByVal index As Integer) As Object
        Get
            Dim result As Object = Nothing

            If Not m_DataRow Is Nothing Then result = m_DataRow(index)

            If result Is DBNull.Value Then

                If m_DataRow.Table.Columns(index).DataType Is GetType(String) Then
                    result = ""
                ElseIf m_DataRow.Table.Columns(index).DataType Is GetType(Date) Then
                    result = Date.FromOADate(0)
                Else
                    result = 0
                End If
            End If

            Return result
        End Get

        Set(ByVal newValue As Object)

            ' Compares before writing, like the name-based setter, but has no isNullableID option.
            ' Database nulls are stored as they are, and other values are converted to the
            ' column's type.
            Try

                If Not m_DataRow Is Nothing Then
                    If IsDBNull(m_DataRow.Item(index)) OrElse m_DataRow.Item(index) <> newValue Then
                        If IsDBNull(newValue) Then
                            m_DataRow.Item(index) = newValue
                        Else
                            Dim tmp = Convert.ChangeType(newValue, m_DataRow.Table.Columns(index).DataType)
                            m_DataRow.Item(index) = tmp
                        End If

                        m_DataUpdated = True
                    End If
                End If
            Catch ex As Exception
                HandleException(ex, "Setting column #" & index & " to '" & newValue.ToString & "'", False, 0)
                Throw ex
            End Try

        End Set

    End Property

    ''' <summary>
    ''' Implemented by derived classes for their provider's command parameters.
    ''' </summary>
    Public MustOverride Function SetCommandParameter(ByVal parameterName As String, ByVal value As Object) As Boolean

End Class
