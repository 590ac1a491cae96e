' Stand-in for one SQL Server client connection (a "session"/SPID): login, SQL batches, RPC calls
' (sp_executesql with typed parameters and system procedures by name), Transaction Manager requests,
' attention (cancel), the reset-connection flag of pooled connections, and SQL Server's error
' messages. Every statement is carried out on PostgreSQL through one Npgsql connection.
Option Strict Off
Option Infer On

Imports System.Collections.Concurrent
Imports System.Data
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Npgsql

Public Class ParamValue
    Public Name As String
    Public Ordinal As Integer
    Public TypeInfo As TdsTypeInfo
    Public Value As Object
    Public IsOutput As Boolean
End Class

Public Class Session
    Private Shared s_NextSpid As Integer = 50

    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_Writer As New TdsWriter()
    Private ReadOnly m_Queue As New BlockingCollection(Of TdsMessage)()
    Private m_Pg As NpgsqlConnection
    Private m_Tx As NpgsqlTransaction
    Private m_TxDescriptor As Long
    Private m_TxCounter As Long
    Private ReadOnly m_Spid As Integer
    Private m_LoginDatabase As String = "master"
    Private m_Database As String = "master"
    Private m_FmtOnly As Boolean
    Private m_NoBrowseTable As Boolean
    Private m_NoCount As Boolean
    Private m_ScopeIdentity As Object = DBNull.Value
    Private m_RowCount As Long
    ''' <summary>
    ''' Values stored here by a variable assignment last for the whole session until a pooled reset
    ''' clears them, whereas a T-SQL variable ends with the batch that declared it.
    ''' </summary>
    Private ReadOnly m_Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_CommandLock As New Object()
    Private m_CurrentCommand As NpgsqlCommand
    Private m_AttentionPending As Boolean
    Private m_BatchHadError As Boolean

    Public Sub New(client As TcpClient)
        m_Client = client
        m_Client.NoDelay = True
        m_Stream = client.GetStream()
        m_Spid = Interlocked.Increment(s_NextSpid)
        m_Writer.Spid = m_Spid
    End Sub

    Public Sub Run()
        Try
            Dim reader As New TdsPacketReader(m_Stream)
            If Not Handshake(reader) Then Return
            Dim readerThread As New Thread(Sub() ReadLoop(reader)) With {.IsBackground = True}
            readerThread.Start()
            For Each msg In m_Queue.GetConsumingEnumerable()
                HandleMessage(msg)
            Next
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Log("session " & m_Spid & " ended: " & ex.ToString())
        Finally
            Try
                If m_Tx IsNot Nothing Then m_Tx.Rollback()
            Catch
            End Try
            Try
                m_Pg?.Dispose()
            Catch
            End Try
            m_Client.Close()
        End Try
    End Sub

    Private Sub ReadLoop(reader As TdsPacketReader)
        Try
            Do
                Dim msg = reader.ReadMessage()
                If msg Is Nothing Then Exit Do
                If msg.Type = PKT_ATTENTION Then
                    If Trace Then Log("[" & m_Spid & "] attention")
                    SyncLock m_CommandLock
                        m_AttentionPending = True
                        Try
                            m_CurrentCommand?.Cancel()
                        Catch
                        End Try
                    End SyncLock
                End If
                m_Queue.Add(msg)
            Loop
        Catch
        End Try
        ' The client has gone: a statement still waiting (on a lock, say) is cancelled.
        SyncLock m_CommandLock
            m_AttentionPending = True
            Try
                m_CurrentCommand?.Cancel()
            Catch
            End Try
        End SyncLock
        m_Queue.CompleteAdding()
    End Sub

    Friend Shared Sub Log(text As String)
        Console.Error.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " " & text)
    End Sub

    Private Shared ReadOnly Property Trace As Boolean
        Get
            Return Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") = "1"
        End Get
    End Property

#Region "Login"

    Private Function Handshake(reader As TdsPacketReader) As Boolean
        Dim msg = reader.ReadMessage()
        If msg Is Nothing Then Return False
        If msg.Type = PKT_PRELOGIN Then
            ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
            Dim opts As New List(Of (Byte, Byte()))
            opts.Add((0, New Byte() {12, 0, &H7, &HD0, 0, 0}))
            opts.Add((1, New Byte() {2}))
            opts.Add((2, New Byte() {0}))
            opts.Add((3, BitConverter.GetBytes(m_Spid)))
            ' MARS is answered as off, so one connection cannot keep several active result sets as
            ' SQL Server allows.
            opts.Add((4, New Byte() {0}))
            Dim headerLen = opts.Count * 5 + 1
            Dim offset = headerLen
            For Each o In opts
                m_Writer.WriteByte(o.Item1)
                m_Writer.WriteByte(CByte(offset >> 8)) : m_Writer.WriteByte(CByte(offset And &HFF))
                m_Writer.WriteByte(0) : m_Writer.WriteByte(CByte(o.Item2.Length))
                offset += o.Item2.Length
            Next
            m_Writer.WriteByte(&HFF)
            For Each o In opts : m_Writer.WriteBytes(o.Item2) : Next
            m_Writer.Flush(m_Stream)
            msg = reader.ReadMessage()
            If msg Is Nothing Then Return False
        End If
        If msg.Type <> PKT_LOGIN7 Then Return False
        Return Login(msg.Data)
    End Function

    Private Function Login(d As Byte()) As Boolean
        Dim r As New TdsReader(d)
        Dim tdsVersion = BitConverter.ToUInt32(d, 4)
        Dim packetSize = BitConverter.ToInt32(d, 8)
        Dim field = Function(pos As Integer) As String
                        Dim ib = BitConverter.ToUInt16(d, pos), cch = BitConverter.ToUInt16(d, pos + 2)
                        If cch = 0 OrElse ib + cch * 2 > d.Length Then Return ""
                        Return Encoding.Unicode.GetString(d, ib, cch * 2)
                    End Function
        Dim user = field(40)
        Dim ibPwd = BitConverter.ToUInt16(d, 44), cchPwd = BitConverter.ToUInt16(d, 46)
        Dim pwdBytes(cchPwd * 2 - 1) As Byte
        For i = 0 To cchPwd * 2 - 1
            Dim b = d(ibPwd + i) Xor &HA5
            pwdBytes(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pwdBytes)
        Dim database = field(68)
        Dim cbSspi = BitConverter.ToUInt16(d, 80)
        If packetSize >= 512 AndAlso packetSize <= 32767 Then m_Writer.PacketSize = packetSize

        ' Windows (SSPI) logins are always refused here, though SQL Server accepts them; only SQL
        ' logins, checked as PostgreSQL roles, get in.
        If cbSspi > 0 OrElse user = "" Then
            m_Writer.Message(TOK_ERROR, 18452, 1, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
            m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
            m_Writer.Flush(m_Stream)
            Return False
        End If

        Try
            m_Pg = New NpgsqlConnection(Program.PgConnectionString(user, password))
            m_Pg.Open()
        Catch ex As PostgresException When ex.SqlState = "28P01" OrElse ex.SqlState = "28000"
            m_Writer.Message(TOK_ERROR, 18456, 1, 14, "Login failed for user '" & user & "'.")
            m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
            m_Writer.Flush(m_Stream)
            Return False
        End Try

        If database = "" Then database = "master"
        If Not SchemaExists(database) Then
            m_Writer.Message(TOK_ERROR, 4060, 1, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            m_Writer.Message(TOK_ERROR, 18456, 1, 14, "Login failed for user '" & user & "'.")
            m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
            m_Writer.Flush(m_Stream)
            Return False
        End If
        UseDatabase(database)
        m_LoginDatabase = database
        ApplyLockTimeout()

        m_Writer.EnvChange(1, database, "master")
        m_Writer.Message(TOK_INFO, 5701, 2, 0, "Changed database context to '" & database & "'.")
        m_Writer.EnvChangeBytes(7, COLLATION, New Byte() {})
        ' The language the client names in LOGIN7 is never read: every session is reported as
        ' us_english.
        m_Writer.EnvChange(2, "us_english", "")
        m_Writer.Message(TOK_INFO, 5703, 1, 0, "Changed language setting to us_english.")
        ' LOGINACK: interface, TDS version (as the client asked), program name and version
        Dim progName = "Microsoft SQL Server"
        m_Writer.WriteByte(TOK_LOGINACK)
        m_Writer.WriteUShort(1 + 4 + 1 + progName.Length * 2 + 4)
        m_Writer.WriteByte(1)
        Dim v = BitConverter.GetBytes(tdsVersion) : Array.Reverse(v)
        m_Writer.WriteBytes(v)
        m_Writer.WriteBVarchar(progName)
        m_Writer.WriteBytes(New Byte() {12, 0, &H7, &HD0})
        m_Writer.EnvChange(4, m_Writer.PacketSize.ToString(), m_Writer.PacketSize.ToString())
        m_Writer.Done(TOK_DONE, DONE_FINAL, 0, 0)
        m_Writer.Flush(m_Stream)
        Return True
    End Function

    ''' <summary>Mono's SqlClient drops the connection when a command times out instead of sending an
    ''' attention, so lock waits end on the server first (SQLSTANDIN_LOCK_TIMEOUT_MS, default 900 ms;
    ''' 0 waits without limit) with SQL Server's error 1222, which the program's retry logic knows.</summary>
    Private Sub ApplyLockTimeout()
        Dim ms = 900
        Dim envValue = Environment.GetEnvironmentVariable("SQLSTANDIN_LOCK_TIMEOUT_MS")
        If Not String.IsNullOrEmpty(envValue) Then Integer.TryParse(envValue, ms)
        Using cmd As New NpgsqlCommand("SET lock_timeout = " & Math.Max(0, ms), m_Pg)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function SchemaExists(name As String) As Boolean
        Using cmd As New NpgsqlCommand("SELECT tds.db_id(@n)", m_Pg)
            cmd.Parameters.AddWithValue("n", name)
            Dim o = cmd.ExecuteScalar()
            Return o IsNot Nothing AndAlso Not IsDBNull(o)
        End Using
    End Function

    Private Sub UseDatabase(name As String)
        Using cmd As New NpgsqlCommand("SELECT set_config('search_path', @p, false)", m_Pg)
            cmd.Parameters.AddWithValue("p", Translator.QuoteIdent(name) & ", tds, pg_catalog")
            cmd.ExecuteNonQuery()
        End Using
        m_Database = name
    End Sub

#End Region

#Region "Requests"

    Private Sub HandleMessage(msg As TdsMessage)
        If msg.Type = PKT_ATTENTION Then
            SyncLock m_CommandLock
                m_AttentionPending = False
            End SyncLock
            m_Writer.Done(TOK_DONE, DONE_ATTN, 0, 0)
            m_Writer.Flush(m_Stream)
            Return
        End If
        If (msg.Status And (ST_RESETCONNECTION Or ST_RESETSKIPTRAN)) <> 0 Then
            ResetConnection((msg.Status And ST_RESETSKIPTRAN) <> 0)
        End If
        SyncLock m_CommandLock
            If m_AttentionPending Then
                ' cancelled before it ran: the DONE(ATTN) reply follows when the attention is taken
                m_Writer.Done(TOK_DONE, DONE_FINAL, 0, 0)
                m_Writer.Flush(m_Stream)
                Return
            End If
        End SyncLock
        m_BatchHadError = False
        Try
            Select Case msg.Type
                Case PKT_SQLBATCH
                    Dim r As New TdsReader(msg.Data)
                    r.ReadAllHeaders()
                    Dim text = Encoding.Unicode.GetString(msg.Data, r.Pos, msg.Data.Length - r.Pos)
                    ExecuteBatch(text, Nothing, False)
                    m_Writer.Done(TOK_DONE, If(m_BatchHadError, DONE_ERROR, DONE_FINAL), 0, 0)
                Case PKT_RPC
                    HandleRpc(msg.Data)
                Case PKT_TRANSMGR
                    HandleTransactionManager(msg.Data)
                Case Else
                    WriteError(50000, 16, "The stand-in does not handle TDS message type " & msg.Type & ".")
                    m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
            End Select
        Catch ex As Exception
            Log("request failed: " & ex.ToString())
            WriteError(50000, 16, ex.Message)
            m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
        End Try
        m_Writer.Flush(m_Stream)
    End Sub

    Private Sub ResetConnection(keepTransaction As Boolean)
        If Not keepTransaction AndAlso m_Tx IsNot Nothing Then
            Try
                m_Tx.Rollback()
            Catch
            End Try
            m_Tx = Nothing
        End If
        m_FmtOnly = False : m_NoBrowseTable = False : m_NoCount = False
        m_ScopeIdentity = DBNull.Value
        m_Variables.Clear()
        m_Writer.EnvChangeBytes(18, New Byte() {}, New Byte() {})
        ApplyLockTimeout()
        If Not String.Equals(m_Database, m_LoginDatabase, StringComparison.OrdinalIgnoreCase) Then
            Dim old = m_Database
            UseDatabase(m_LoginDatabase)
            m_Writer.EnvChange(1, m_LoginDatabase, old)
        End If
    End Sub

    Private Shared ReadOnly ProcIds As New Dictionary(Of Integer, String) From {
        {1, "sp_cursor"}, {2, "sp_cursoropen"}, {3, "sp_cursorprepare"}, {4, "sp_cursorexecute"}, {5, "sp_cursorprepexec"},
        {6, "sp_cursorunprepare"}, {7, "sp_cursorfetch"}, {8, "sp_cursoroption"}, {9, "sp_cursorclose"}, {10, "sp_executesql"},
        {11, "sp_prepare"}, {12, "sp_execute"}, {13, "sp_prepexec"}, {14, "sp_prepexecrpc"}, {15, "sp_unprepare"}}

    Private Sub HandleRpc(data As Byte())
        Dim r As New TdsReader(data)
        r.ReadAllHeaders()
        While r.Remaining > 0
            Dim nameLen = r.ReadUShort()
            Dim procName As String
            If nameLen = &HFFFF Then
                Dim id = r.ReadUShort()
                ' Of these ids only sp_executesql is carried out; the cursor and prepare
                ' procedures reach ExecuteProcedure and answer error 2812, where SQL Server runs
                ' them.
                procName = If(ProcIds.ContainsKey(id), ProcIds(id), "proc" & id)
            Else
                procName = r.ReadUnicode(nameLen)
            End If
            r.ReadUShort() ' option flags
            Dim params As New List(Of ParamValue)
            While r.Remaining > 0 AndAlso r.Data(r.Pos) <> &HFF AndAlso r.Data(r.Pos) <> &H80 AndAlso r.Data(r.Pos) <> &HFE
                Dim p As New ParamValue With {.Ordinal = params.Count}
                p.Name = r.ReadBVarchar()
                Dim status = r.ReadByte()
                p.IsOutput = (status And 1) <> 0
                p.TypeInfo = TdsTypeInfo.Read(r)
                p.Value = p.TypeInfo.ReadValue(r)
                params.Add(p)
            End While
            RunRpc(procName, params)
            If r.Remaining > 0 Then r.ReadByte() ' batch separator
        End While
    End Sub

    Private Sub RunRpc(procName As String, params As List(Of ParamValue))
        m_BatchHadError = False
        Dim bare = procName
        If bare.Contains("."c) Then bare = bare.Substring(bare.LastIndexOf("."c) + 1)
        bare = bare.Trim("["c, "]"c)
        If String.Equals(bare, "sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim stmt = If(params.Count > 0, CStr(params(0).Value), "")
            Dim values As New Dictionary(Of String, ParamValue)(StringComparer.OrdinalIgnoreCase)
            For Each p In params.Skip(2)
                values(p.Name) = p
                If p.IsOutput Then m_Variables(p.Name) = p.Value
            Next
            ' SET options made inside sp_executesql end with it, as in SQL Server (SqlClient puts
            ' "SET FMTONLY ON; SET NO_BROWSETABLE ON;" in front of a schema query and never resets them).
            Dim saved = (m_FmtOnly, m_NoBrowseTable, m_NoCount)
            ExecuteBatch(stmt, values, True)
            m_FmtOnly = saved.Item1 : m_NoBrowseTable = saved.Item2 : m_NoCount = saved.Item3
            m_Writer.WriteByte(TOK_RETURNSTATUS) : m_Writer.WriteInt(If(m_BatchHadError, -6, 0))
            For Each p In params.Skip(2).Where(Function(x) x.IsOutput)
                Dim v As Object = Nothing
                If Not m_Variables.TryGetValue(p.Name, v) Then v = p.Value
                WriteReturnValue(p, v)
            Next
        Else
            Dim args = params.Select(Function(p) p.Value).ToList()
            ExecuteProcedure(bare, args, True)
            m_Writer.WriteByte(TOK_RETURNSTATUS) : m_Writer.WriteInt(If(m_BatchHadError, -6, 0))
        End If
        m_Writer.Done(TOK_DONEPROC, If(m_BatchHadError, DONE_ERROR, DONE_FINAL), &HE0, 0)
    End Sub

    Private Sub WriteReturnValue(p As ParamValue, value As Object)
        Dim ct = ColType.FromTypeInfo(p.TypeInfo)
        m_Writer.WriteByte(TOK_RETURNVALUE)
        m_Writer.WriteUShort(p.Ordinal)
        m_Writer.WriteBVarchar(p.Name)
        m_Writer.WriteByte(1)
        m_Writer.WriteInt(0)
        m_Writer.WriteUShort(1)
        ct.WriteTypeInfo(m_Writer)
        ct.WriteValue(m_Writer, value)
    End Sub

    Private Sub HandleTransactionManager(data As Byte())
        Dim r As New TdsReader(data)
        r.ReadAllHeaders()
        Dim requestType = r.ReadUShort()
        Select Case requestType
            Case 5 ' TM_BEGIN_XACT
                Dim iso = r.ReadByte()
                BeginTransaction(iso)
            Case 7 ' TM_COMMIT_XACT
                r.ReadBVarchar()
                Dim flags = If(r.Remaining > 0, r.ReadByte(), CByte(0))
                EndTransaction(True)
                If (flags And 1) <> 0 Then
                    Dim iso = If(r.Remaining > 0, r.ReadByte(), CByte(0))
                    BeginTransaction(iso)
                End If
            Case 8 ' TM_ROLLBACK_XACT
                r.ReadBVarchar()
                Dim flags = If(r.Remaining > 0, r.ReadByte(), CByte(0))
                EndTransaction(False)
                If (flags And 1) <> 0 Then
                    Dim iso = If(r.Remaining > 0, r.ReadByte(), CByte(0))
                    BeginTransaction(iso)
                End If
            Case 9 ' TM_SAVE_XACT
                Dim name = r.ReadBVarchar()
                ' A save point asked for outside a transaction is skipped without a word here,
                ' while SQL Server reports an error.
                If m_Tx IsNot Nothing Then m_Tx.Save(SavepointName(name))
            Case Else
                ' Distributed transaction requests are refused here, while SQL Server serves them
                ' through its distributed transaction coordinator.
                WriteError(8509, 16, "Distributed transactions are not available on this server (stand-in).")
                m_Writer.Done(TOK_DONE, DONE_ERROR, 0, 0)
                Return
        End Select
        m_Writer.Done(TOK_DONE, If(m_BatchHadError, DONE_ERROR, DONE_FINAL), 0, 0)
    End Sub

    Private Shared Function SavepointName(n As String) As String
        Return "u_" & New String(n.Where(Function(c) Char.IsLetterOrDigit(c)).ToArray()).ToLowerInvariant()
    End Function

    Private Sub BeginTransaction(iso As Byte)
        ' SQL Server nests BEGIN TRANSACTION and counts it in @@TRANCOUNT; here a second begin is
        ' an error, so the context's TranCount is only ever 0 or 1.
        If m_Tx IsNot Nothing Then
            WriteError(50000, 16, "A transaction is already open on this connection (nested transactions are not supported by the stand-in).")
            Return
        End If
        Dim level = IsolationLevel.ReadCommitted
        ' Level 0, which in TDS keeps the session's level, and level 1 (read uncommitted) both
        ' start read committed here; 5 (snapshot) becomes repeatable read, which PostgreSQL runs
        ' as snapshot isolation.
        Select Case iso
            Case 3 : level = IsolationLevel.RepeatableRead
            Case 4 : level = IsolationLevel.Serializable
            Case 5 : level = IsolationLevel.RepeatableRead
        End Select
        m_Tx = m_Pg.BeginTransaction(level)
        m_TxCounter += 1
        m_TxDescriptor = (CLng(m_Spid) << 32) Or m_TxCounter
        m_Writer.EnvChangeBytes(8, BitConverter.GetBytes(m_TxDescriptor), New Byte() {})
    End Sub

    Private Sub EndTransaction(commit As Boolean)
        If m_Tx Is Nothing Then
            If commit Then
                WriteError(3902, 16, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            Else
                WriteError(3903, 16, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
            End If
            Return
        End If
        Try
            If commit Then m_Tx.Commit() Else m_Tx.Rollback()
        Catch ex As PostgresException
            WriteMappedError(ex, Nothing)
        Finally
            m_Tx = Nothing
        End Try
        m_Writer.EnvChangeBytes(If(commit, CByte(9), CByte(10)), New Byte() {}, BitConverter.GetBytes(m_TxDescriptor))
    End Sub

#End Region

#Region "Statements"

    Private Function MakeContext() As TranslateContext
        Return New TranslateContext With {
            .Schema = m_Database.ToLowerInvariant(), .FmtOnly = m_FmtOnly, .Spid = m_Spid, .ScopeIdentity = m_ScopeIdentity,
            .RowCount = m_RowCount, .TranCount = If(m_Tx Is Nothing, 0, 1), .TableOid = AddressOf TableOid,
            .PrimaryKey = Function(table) Catalog.PrimaryKey(m_Pg, m_Database.ToLowerInvariant(), table),
            .LinkedServers = Catalog.LinkedServerNames()}
    End Function

    Private Function TableOid(schema As String, table As String) As Integer
        Using cmd As New NpgsqlCommand("SELECT c.oid::int FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = @s AND c.relname = @t", m_Pg)
            cmd.Parameters.AddWithValue("s", schema) : cmd.Parameters.AddWithValue("t", table)
            Dim o = cmd.ExecuteScalar()
            Return If(o Is Nothing OrElse IsDBNull(o), 0, CInt(o))
        End Using
    End Function

    Private Sub ExecuteBatch(text As String, params As Dictionary(Of String, ParamValue), inProc As Boolean)
        Dim doneToken = If(inProc, TOK_DONEINPROC, TOK_DONE)
        Dim stmts As List(Of List(Of Tok))
        Try
            stmts = Translator.SplitStatements(Translator.Tokenize(text))
        Catch ex As Exception
            WriteError(102, 15, "Incorrect syntax near '" & Left(text, 20) & "'.")
            m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
            m_BatchHadError = True
            Return
        End Try
        For Each stmt In stmts
            SyncLock m_CommandLock
                If m_AttentionPending Then Exit For
            End SyncLock
            Dim plan As StmtPlan
            Try
                ' Each statement is translated only when its turn comes, so when a later statement
                ' has a syntax error the earlier ones have already run; SQL Server compiles the
                ' whole batch first and runs none of it.
                plan = Translator.Translate(stmt, MakeContext())
            Catch ex As Exception
                Log("translate failed: " & Translator.Emit(stmt) & " : " & ex.ToString())
                Dim near = Translator.Sig(stmt).FirstOrDefault()
                WriteError(102, 15, "Incorrect syntax near '" & If(near IsNot Nothing, near.Text, "") & "'.")
                m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                m_BatchHadError = True
                Exit For
            End Try
            If Trace Then Log("[" & m_Spid & "] " & Translator.Emit(stmt).Trim() & "  =>  " & plan.Kind & ": " & plan.Sql)
            Dim ok = RunPlan(plan, params, doneToken)
            ' Any failed statement ends the batch here, while SQL Server goes on to the next
            ' statement after most statement-level errors (a key violation, say) unless XACT_ABORT
            ' is on.
            If Not ok Then
                m_BatchHadError = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Carries out one planned statement and writes its tokens; False on error.</summary>
    Private Function RunPlan(plan As StmtPlan, params As Dictionary(Of String, ParamValue), doneToken As Byte) As Boolean
        Select Case plan.Kind
            Case "nop"
                m_Writer.Done(doneToken, DONE_MORE, 0, 0)
                Return True
            Case "set"
                Return RunSet(plan, doneToken)
            Case "setvar"
                If m_FmtOnly Then
                    m_Writer.Done(doneToken, DONE_MORE, 0, 0) : Return True
                End If
                Return RunSql(plan.Sql, params, Sub(rdr)
                                                    If rdr.Read() Then m_Variables(plan.Arg1) = rdr.GetValue(0)
                                                End Sub, doneToken, &HC2, False)
            Case "use"
                If Not SchemaExists(plan.Arg1) Then
                    WriteError(911, 16, "Database '" & plan.Arg1 & "' does not exist. Make sure that the name is entered correctly.")
                    m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                    Return False
                End If
                Dim old = m_Database
                UseDatabase(plan.Arg1)
                m_Writer.EnvChange(1, plan.Arg1, old)
                m_Writer.Message(TOK_INFO, 5701, 1, 0, "Changed database context to '" & plan.Arg1 & "'.")
                m_Writer.Done(doneToken, DONE_MORE, 0, 0)
                Return True
            Case "createdb"
                If SchemaExists(plan.Arg1) Then
                    WriteError(1801, 16, "Database '" & plan.Arg1 & "' already exists. Choose a different database name.")
                    m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                    Return False
                End If
                Dim lname = plan.Arg1.ToLowerInvariant()
                If Not RunSql("CREATE SCHEMA " & Translator.QuoteIdent(lname), Nothing, Nothing, doneToken, &HC6, False) Then Return False
                Catalog.SetName(m_Pg, "", lname, "", plan.Arg1)
                Return True
            Case "dropdb"
                If Not SchemaExists(plan.Arg1) Then
                    WriteError(3701, 11, "Cannot drop the database '" & plan.Arg1 & "', because it does not exist or you do not have permission.")
                    m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                    Return False
                End If
                ' Only this session's own database counts as in use; SQL Server also refuses while
                ' any other connection is in the database, but here its schema is dropped from
                ' under that session.
                If String.Equals(plan.Arg1, m_Database, StringComparison.OrdinalIgnoreCase) Then
                    WriteError(3702, 16, "Cannot drop database """ & plan.Arg1 & """ because it is currently in use.")
                    m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                    Return False
                End If
                Dim lname = plan.Arg1.ToLowerInvariant()
                If Not RunSql("DROP SCHEMA " & Translator.QuoteIdent(lname) & " CASCADE", Nothing, Nothing, doneToken, &HC6, False) Then Return False
                Catalog.DropDatabaseNames(m_Pg, lname)
                Catalog.Invalidate()
                Return True
            Case "tran"
                Select Case plan.Arg1
                    ' BEGIN passes level 0, so the transaction starts read committed whatever SET
                    ' TRANSACTION ISOLATION LEVEL chose earlier, unlike SQL Server, where the
                    ' session's level holds.
                    Case "BEGIN" : BeginTransaction(0)
                    Case "COMMIT" : EndTransaction(True)
                    Case "ROLLBACK" : EndTransaction(False)
                End Select
                m_Writer.Done(doneToken, DONE_MORE, 0, 0)
                Return True
            Case "dbcc"
                ' Any other DBCC command, and a shrink inside a transaction, does nothing and
                ' reports success.
                If plan.Arg1 = "SHRINKDATABASE" OrElse plan.Arg1 = "SHRINKFILE" Then
                    ' PostgreSQL gives space back by vacuuming; VACUUM cannot run inside a transaction.
                    If m_Tx Is Nothing Then Return RunSql("VACUUM", Nothing, Nothing, doneToken, &HC6, False)
                End If
                m_Writer.Done(doneToken, DONE_MORE, 0, 0)
                Return True
            Case "exec"
                Dim args As New List(Of Object)
                For Each t In plan.Args
                    If t.Kind = TokKind.Str Then
                        args.Add(t.Value)
                    ElseIf t.Kind = TokKind.Num Then
                        args.Add(Decimal.Parse(t.Text, Globalization.CultureInfo.InvariantCulture))
                    ElseIf t.IsWord("NULL") Then
                        args.Add(DBNull.Value)
                    ElseIf t.Kind = TokKind.Word AndAlso t.Text.StartsWith("@") AndAlso params IsNot Nothing AndAlso params.ContainsKey(t.Text) Then
                        args.Add(params(t.Text).Value)
                    ElseIf t.IsSym("=") OrElse (t.Kind = TokKind.Word AndAlso t.Text.StartsWith("@")) Then
                        ' named argument: @server = 'x' (the names follow the documented order)
                    ElseIf t.Kind = TokKind.Word OrElse t.Kind = TokKind.QIdent Then
                        args.Add(Translator.NameOf_(t))
                    End If
                Next
                Dim before = m_BatchHadError
                m_BatchHadError = False
                ExecuteProcedure(plan.Arg1, args, False)
                Dim failed = m_BatchHadError
                m_BatchHadError = before Or failed
                m_Writer.Done(doneToken, If(failed, DONE_ERROR, 0) Or DONE_MORE, &HE0, 0)
                Return Not failed
            Case "bulk"
                Return BulkInsert(plan, doneToken)
            Case "unsupported"
                WriteError(50000, 16, plan.Arg1 & " is not supported by the SQL Server stand-in.")
                m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, 0, 0)
                Return False
        End Select

        ' "sql"
        If m_FmtOnly AndAlso Not plan.ReturnsRows Then
            m_Writer.Done(doneToken, DONE_MORE, 0, 0)
            Return True
        End If
        Dim sql = plan.Sql
        Dim identityColumn As String = Nothing
        If plan.Verb = "INSERT" AndAlso plan.InsertTable IsNot Nothing Then
            identityColumn = Catalog.IdentityColumn(m_Pg, plan.InsertSchema, plan.InsertTable)
            If identityColumn IsNot Nothing Then sql &= " RETURNING " & Translator.QuoteIdent(identityColumn)
        End If
        Dim ok As Boolean
        If identityColumn IsNot Nothing Then
            Dim n As Long = 0
            Dim last As Object = Nothing
            ok = RunSql(sql, params, Sub(rdr)
                                         While rdr.Read()
                                             n += 1 : last = rdr.GetValue(0)
                                         End While
                                     End Sub, doneToken, plan.CurCmd, True, plan, Function() n)
            If ok AndAlso last IsNot Nothing Then m_ScopeIdentity = last
        ElseIf plan.ReturnsRows Then
            ok = RunSql(sql, params, Sub(rdr) WriteResultSet(rdr, plan), doneToken, plan.CurCmd, True, plan)
        Else
            ok = RunSql(sql, params, Nothing, doneToken, plan.CurCmd, True, plan)
        End If
        If ok AndAlso (plan.IsDdl OrElse plan.Verb = "SELECTINTO") Then AfterDdl(plan)
        Return ok
    End Function

    ''' <summary>Runs one PostgreSQL statement (inside a savepoint when a transaction is open, so that
    ''' a failing statement leaves the transaction usable as SQL Server does) and writes its DONE.</summary>
    Private Function RunSql(sql As String, params As Dictionary(Of String, ParamValue), consume As Action(Of NpgsqlDataReader),
                            doneToken As Byte, curCmd As Integer, withCount As Boolean,
                            Optional plan As StmtPlan = Nothing, Optional countOverride As Func(Of Long) = Nothing) As Boolean
        Dim useSavepoint = m_Tx IsNot Nothing
        Dim cmd As New NpgsqlCommand(sql, m_Pg)
        cmd.CommandTimeout = 0
        If params IsNot Nothing Then
            For Each p In params.Values
                If sql.IndexOf(p.Name, StringComparison.OrdinalIgnoreCase) >= 0 Then cmd.Parameters.Add(MakeParameter(p))
            Next
        End If
        Dim rows As Long = 0
        Try
            If useSavepoint Then m_Tx.Save("tds_stmt")
            SyncLock m_CommandLock
                If m_AttentionPending Then Throw New OperationCanceledException()
                m_CurrentCommand = cmd
            End SyncLock
            Using rdr = cmd.ExecuteReader()
                If consume IsNot Nothing Then
                    consume(rdr)
                End If
                While rdr.Read() : End While
                Do While rdr.NextResult()
                    While rdr.Read() : End While
                Loop
                rows = rdr.RecordsAffected
                If plan IsNot Nothing AndAlso plan.ReturnsRows Then rows = m_LastResultRows
            End Using
            If countOverride IsNot Nothing Then rows = countOverride()
            If useSavepoint Then m_Tx.Release("tds_stmt")
        Catch ex As Exception When TypeOf ex Is PostgresException OrElse TypeOf ex Is OperationCanceledException OrElse TypeOf ex Is NpgsqlException
            SyncLock m_CommandLock
                m_CurrentCommand = Nothing
            End SyncLock
            ' After a deadlock (1205) only this statement is undone and the transaction stays
            ' open, whereas SQL Server rolls back the victim's whole transaction.
            If useSavepoint Then
                Try
                    m_Tx.Rollback("tds_stmt")
                Catch
                End Try
            End If
            Dim pex = TryCast(ex, PostgresException)
            If pex Is Nothing OrElse pex.SqlState <> "57014" Then
                If pex Is Nothing AndAlso Not TypeOf ex Is OperationCanceledException Then
                    Log("npgsql: " & ex.ToString())
                    WriteError(50000, 16, ex.Message)
                ElseIf pex IsNot Nothing Then
                    Log("[" & m_Spid & "] error " & pex.SqlState & " " & pex.MessageText & " in: " & sql)
                    WriteMappedError(pex, plan)
                End If
            End If
            m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, curCmd, 0)
            Return False
        Finally
            SyncLock m_CommandLock
                m_CurrentCommand = Nothing
            End SyncLock
            cmd.Dispose()
        End Try
        ' Only a count of 0 or more replaces @@ROWCOUNT, and SET, USE, transaction statements and
        ' no-ops never reach this line, so they leave it as it was; SQL Server resets it to 0
        ' after each of those.
        If rows >= 0 Then m_RowCount = rows
        Dim status = DONE_MORE
        If withCount AndAlso rows >= 0 AndAlso Not m_NoCount Then status = status Or DONE_COUNT
        m_Writer.Done(doneToken, status, curCmd, Math.Max(rows, 0))
        Return True
    End Function

    Private Function MakeParameter(p As ParamValue) As NpgsqlParameter
        Dim np As New NpgsqlParameter With {.ParameterName = p.Name}
        Dim v = p.Value
        Select Case p.TypeInfo.Type
            Case T_NVARCHAR, T_NCHAR, T_BIGVARCHR, T_BIGCHAR, T_NTEXT, T_TEXT, T_XML, T_CHAR, T_VARCHAR
                ' untyped text: PostgreSQL takes the type the statement needs (as SQL Server converts)
                np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Unknown
            Case T_INTN, T_INT4, T_INT2, T_INT8, T_INT1
                Select Case If(p.TypeInfo.MaxLength = 0, 4, p.TypeInfo.MaxLength)
                    Case 8 : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Bigint
                    Case 1, 2 : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Smallint
                    Case Else : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Integer
                End Select
                If p.TypeInfo.Type = T_INT8 Then np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Bigint
            Case T_BITN, T_BIT : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Boolean
            Case T_FLTN, T_FLT8, T_FLT4 : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Double
            Case T_DECIMALN, T_NUMERICN, T_MONEYN, T_MONEY, T_MONEY4, T_DECIMAL, T_NUMERIC : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Numeric
            Case T_DATETIMN, T_DATETIME, T_DATETIM4, T_DATETIME2N : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Timestamp
            Case T_DATEN : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Date
            Case T_DATETIMEOFFSETN : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.TimestampTz
                If TypeOf v Is DateTimeOffset Then v = CType(v, DateTimeOffset).UtcDateTime
            Case T_GUID : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Uuid
            Case T_BIGVARBIN, T_BIGBINARY, T_IMAGE, T_BINARY, T_VARBINARY : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Bytea
            Case T_TIMEN : np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Interval
        End Select
        If TypeOf v Is DateTime AndAlso np.NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Timestamp Then v = DateTime.SpecifyKind(CType(v, DateTime), DateTimeKind.Unspecified)
        np.Value = If(v, DBNull.Value)
        Return np
    End Function

    Private m_LastResultRows As Long

    ''' <summary>COLMETADATA (with TABNAME/COLINFO in browse mode) and the rows.</summary>
    Private Sub WriteResultSet(rdr As NpgsqlDataReader, plan As StmtPlan)
        Dim n = rdr.FieldCount
        m_LastResultRows = 0
        If n = 0 Then Return
        Dim schema = rdr.GetColumnSchema()
        Dim cols As New List(Of ColType)
        Dim tables As New List(Of String)
        Dim tableIndex(n - 1) As Integer
        For i = 0 To n - 1
            Dim c = schema(i)
            ' nullability of the table column (NOT NULL columns go out as fixed types), its table and name
            Dim origin = Catalog.ColumnOrigin(m_Pg, c.TableOID, c.ColumnAttributeNumber.GetValueOrDefault())
            Dim pgType = rdr.GetPostgresType(i)
            Dim ct = ColType.FromPostgres(pgType.InternalName, c.ColumnSize, c.NumericPrecision, c.NumericScale, If(origin Is Nothing, Nothing, CType(Not origin.NotNull, Boolean?)))
            Dim label = rdr.GetName(i)
            Dim baseCol = origin?.Column, baseTable = origin?.Table, baseSchema = origin?.Schema
            Dim display As String = Nothing
            If baseCol IsNot Nothing AndAlso baseTable IsNot Nothing AndAlso label = baseCol Then
                display = Catalog.GetName(baseSchema, baseTable, baseCol)
            End If
            If display Is Nothing AndAlso Not plan.Labels.TryGetValue(label, display) Then display = If(Catalog.GetAnyColumnName(label), label)
            If label = "?column?" Then display = ""   ' SQL Server leaves an expression without alias unnamed
            ct.Name = display
            ct.IsIdentity = origin IsNot Nothing AndAlso origin.IsIdentity
            ct.IsKey = origin IsNot Nothing AndAlso origin.IsKey
            tableIndex(i) = 0
            If baseTable IsNot Nothing AndAlso baseCol IsNot Nothing Then
                Dim tname = If(Catalog.GetName(baseSchema, baseTable, ""), baseTable)
                If Not String.Equals(baseSchema, m_Database, StringComparison.OrdinalIgnoreCase) AndAlso baseSchema <> "pg_catalog" Then
                    ' another database: three-part name so that generated statements reach it
                    tname = tname
                End If
                Dim k = tables.IndexOf(tname)
                If k < 0 Then tables.Add(tname) : k = tables.Count - 1
                tableIndex(i) = k + 1
                ct.BaseColumn = If(Catalog.GetName(baseSchema, baseTable, baseCol), baseCol)
                ct.Updatable = Not ct.IsIdentity
            Else
                ct.IsExpression = True
            End If
            cols.Add(ct)
        Next

        m_Writer.WriteByte(TOK_COLMETADATA)
        m_Writer.WriteUShort(n)
        For Each ct In cols
            m_Writer.WriteInt(0)
            Dim flags = 0
            If ct.Nullable Then flags = flags Or 1
            If ct.IsIdentity Then
                flags = flags Or &H10
            ElseIf ct.Updatable Then
                flags = flags Or &H8
            End If
            If m_NoBrowseTable AndAlso ct.IsKey Then flags = flags Or &H4000
            m_Writer.WriteUShort(flags)
            ct.WriteTypeInfo(m_Writer)
            m_Writer.WriteBVarchar(ct.Name)
        Next
        If m_NoBrowseTable Then
            Dim tabName As New TdsWriter()
            For Each t In tables
                tabName.WriteByte(1) : tabName.WriteUsVarchar(t)
            Next
            Dim tb = tabName.Buffer.ToArray()
            m_Writer.WriteByte(TOK_TABNAME) : m_Writer.WriteUShort(tb.Length) : m_Writer.WriteBytes(tb)
            Dim colInfo As New TdsWriter()
            For i = 0 To n - 1
                Dim ct = cols(i)
                colInfo.WriteByte(CByte(i + 1))
                colInfo.WriteByte(CByte(tableIndex(i)))
                Dim status = 0
                If ct.IsExpression Then status = status Or 4
                If ct.IsKey Then status = status Or 8
                Dim different = Not ct.IsExpression AndAlso ct.BaseColumn IsNot Nothing AndAlso ct.BaseColumn <> ct.Name
                If different Then status = status Or &H20
                colInfo.WriteByte(CByte(status))
                If different Then colInfo.WriteBVarchar(ct.BaseColumn)
            Next
            Dim cb = colInfo.Buffer.ToArray()
            m_Writer.WriteByte(TOK_COLINFO) : m_Writer.WriteUShort(cb.Length) : m_Writer.WriteBytes(cb)
        End If

        Dim rows As Long = 0
        Dim values(n - 1) As Object
        While rdr.Read()
            m_Writer.WriteByte(TOK_ROW)
            For i = 0 To n - 1
                Dim v As Object
                Try
                    v = rdr.GetValue(i)
                Catch ex As InvalidCastException
                    v = rdr.GetFieldValue(Of String)(i)
                Catch ex As OverflowException
                    v = rdr.GetFieldValue(Of String)(i)
                End Try
                cols(i).WriteValue(m_Writer, v)
            Next
            rows += 1
            If m_Writer.Buffer.Length > (1 << 20) Then m_Writer.FlushPartial(m_Stream)
        End While
        m_LastResultRows = rows
    End Sub

    Private Sub AfterDdl(plan As StmtPlan)
        Dim sch = If(plan.CreatedSchema, m_Database.ToLowerInvariant())
        Catalog.Invalidate(plan.Verb <> "ALTER")
        Try
            If plan.CreatedTable IsNot Nothing Then
                Catalog.SetName(m_Pg, sch, plan.CreatedTable, "", plan.CreatedTableOriginal)
                For Each c In plan.CreatedColumns
                    Catalog.SetName(m_Pg, sch, plan.CreatedTable, c.ToLowerInvariant(), c)
                Next
                If plan.Verb = "SELECTINTO" Then
                    Using cmd As New NpgsqlCommand("SELECT a.attname::text FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = @s AND c.relname = @t AND a.attnum > 0 AND NOT a.attisdropped", m_Pg)
                        cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", plan.CreatedTable)
                        Dim names As New List(Of String)
                        Using rdr = cmd.ExecuteReader()
                            While rdr.Read() : names.Add(rdr.GetString(0)) : End While
                        End Using
                        For Each a In names
                            Dim orig As String = Nothing
                            If Not plan.Labels.TryGetValue(a, orig) Then orig = If(Catalog.GetAnyColumnName(a), a)
                            Catalog.SetName(m_Pg, sch, plan.CreatedTable, a, orig)
                        Next
                    End Using
                End If
            End If
            If plan.AlteredTable IsNot Nothing Then
                For Each c In plan.CreatedColumns
                    Catalog.SetName(m_Pg, sch, plan.AlteredTable, c.ToLowerInvariant(), c)
                Next
            End If
            For Each t In plan.DroppedTables
                Catalog.DropTableNames(m_Pg, sch, t)
            Next
        Catch ex As Exception
            Log("name bookkeeping failed: " & ex.Message)
        End Try
    End Sub

    Private Function RunSet(plan As StmtPlan, doneToken As Byte) As Boolean
        Dim onOff = plan.Arg2.Trim().ToUpperInvariant()
        Dim isOn = onOff.StartsWith("ON")
        Select Case plan.Arg1
            Case "FMTONLY" : m_FmtOnly = isOn
            Case "NO_BROWSETABLE" : m_NoBrowseTable = isOn
            Case "NOCOUNT" : m_NoCount = isOn
            Case "DATEFORMAT"
                Dim style = Choose(onOff)
                Return RunSql("SET DateStyle = 'ISO, " & style & "'", Nothing, Nothing, doneToken, &HC2, False)
            Case "LOCK_TIMEOUT"
                Dim ms As Integer = 0
                Integer.TryParse(onOff, ms)
                ' In SQL Server SET LOCK_TIMEOUT 0 means no wait at all, but 0 turns PostgreSQL's
                ' lock_timeout off, so here it waits without limit, as -1 does.
                Return RunSql("SET lock_timeout = " & Math.Max(0, ms), Nothing, Nothing, doneToken, &HC2, False)
            Case "TRANSACTION"
                Dim level = "READ COMMITTED"
                If onOff.Contains("SERIALIZABLE") Then level = "SERIALIZABLE"
                If onOff.Contains("REPEATABLE") OrElse onOff.Contains("SNAPSHOT") Then level = "REPEATABLE READ"
                Return RunSql("SET SESSION CHARACTERISTICS AS TRANSACTION ISOLATION LEVEL " & level, Nothing, Nothing, doneToken, &HC2, False)
        End Select
        ' Any other SET option that reaches here, such as ANSI_NULLS or ARITHABORT, is accepted
        ' and has no effect.
        m_Writer.Done(doneToken, DONE_MORE, &HC2, 0)
        Return True
    End Function

    Private Shared Function Choose(fmt As String) As String
        Select Case fmt.Trim("'"c, " "c)
            Case "DMY", "DYM" : Return "DMY"
            Case "YMD", "YDM" : Return "YMD"
            Case Else : Return "MDY"
        End Select
    End Function

#End Region

#Region "Errors"

    Private Sub WriteError(number As Integer, severity As Byte, text As String)
        m_Writer.Message(TOK_ERROR, number, 1, severity, text)
        m_BatchHadError = True
    End Sub

    ''' <summary>PostgreSQL errors as the SQL Server errors (numbers and texts) the program knows.</summary>
    Private Sub WriteMappedError(ex As PostgresException, plan As StmtPlan)
        Dim q = Function(name As String) As String
                    If name Is Nothing Then Return ""
                    Dim o As String = Nothing
                    If plan IsNot Nothing AndAlso plan.Labels.TryGetValue(Catalog.PgName(name.ToLowerInvariant()), o) Then Return o
                    Return name
                End Function
        Dim quoted = Function() As String
                         Dim m = System.Text.RegularExpressions.Regex.Match(ex.MessageText, """([^""]+)""")
                         Return If(m.Success, m.Groups(1).Value, "")
                     End Function
        Select Case ex.SqlState
            Case "42P01" : WriteError(208, 16, "Invalid object name '" & q(If(ex.TableName, quoted())) & "'.")
            Case "42703" : WriteError(207, 16, "Invalid column name '" & q(If(ex.ColumnName, quoted())) & "'.")
            Case "42P07" : WriteError(2714, 16, "There is already an object named '" & q(quoted()) & "' in the database.")
            Case "42701" : WriteError(2705, 16, "Column names in each table must be unique. Column name '" & q(quoted()) & "' in table '" & q(ex.TableName) & "' is specified more than once.")
            Case "23505"
                If ex.ConstraintName IsNot Nothing AndAlso ex.ConstraintName.EndsWith("_pkey") Then
                    ' The duplicate value text is PostgreSQL's Detail ("Key (id)=(1) already
                    ' exists."), not SQL Server's bare value list, and the schema is always given
                    ' as dbo.
                    WriteError(2627, 14, "Violation of PRIMARY KEY constraint '" & ex.ConstraintName & "'. Cannot insert duplicate key in object 'dbo." & q(ex.TableName) & "'. The duplicate key value is " & If(ex.Detail, "") & ".")
                Else
                    WriteError(2601, 14, "Cannot insert duplicate key row in object 'dbo." & q(ex.TableName) & "' with unique index '" & If(ex.ConstraintName, "") & "'. The duplicate key value is " & If(ex.Detail, "") & ".")
                End If
            Case "23502" : WriteError(515, 16, "Cannot insert the value NULL into column '" & q(ex.ColumnName) & "', table '" & q(m_Database) & ".dbo." & q(ex.TableName) & "'; column does not allow nulls. INSERT fails.")
            Case "23503"
                Dim verb = If(plan IsNot Nothing, plan.Verb, "INSERT")
                ' SQL Server words a DELETE or UPDATE of a referenced row as a conflict with the
                ' REFERENCE constraint; here every 23503 names the FOREIGN KEY constraint, with
                ' the plan's verb.
                WriteError(547, 16, "The " & verb & " statement conflicted with the FOREIGN KEY constraint """ & ex.ConstraintName & """. The conflict occurred in database """ & m_Database & """, table ""dbo." & q(ex.TableName) & """.")
            Case "22012" : WriteError(8134, 16, "Divide by zero error encountered.")
            Case "22001" : WriteError(8152, 16, "String or binary data would be truncated.")
            Case "22P02", "22007", "22008" : WriteError(245, 16, "Conversion failed when converting the value to the requested data type: " & ex.MessageText)
            Case "22003" : WriteError(8115, 16, "Arithmetic overflow error converting expression to data type. " & ex.MessageText)
            Case "40P01" : WriteError(1205, 13, "Transaction (Process ID " & m_Spid & ") was deadlocked on lock resources with another process and has been chosen as the deadlock victim. Rerun the transaction.")
            Case "55P03" : WriteError(1222, 16, "Lock request time out period expired.")
            Case "42601" : WriteError(102, 15, "Incorrect syntax near '" & NearText(ex, plan) & "'. (" & ex.MessageText & ")")
            Case "42883" : WriteError(195, 15, ex.MessageText & " (not a recognized built-in function on the stand-in)")
            Case "42704" : If Not ex.MessageText.StartsWith("index") Then WriteError(2715, 16, "Column, parameter, or variable: " & ex.MessageText) : Exit Select
                WriteError(3701, 11, "Cannot drop the index '" & q(quoted()) & "', because it does not exist or you do not have permission.")
            Case "3F000" : WriteError(2760, 16, "The specified schema name """ & quoted() & """ either does not exist or you do not have permission to use it.")
            Case "2BP01" : WriteError(3726, 16, "Could not drop object because it is referenced by a FOREIGN KEY constraint. " & ex.MessageText)
            ' PostgreSQL errors with no entry above go out as error 50000 with the SQLSTATE
            ' appended, a number SQL Server gives only to RAISERROR messages.
            Case Else : WriteError(50000, 16, ex.MessageText & " [" & ex.SqlState & "]")
        End Select
    End Sub

    Private Shared Function NearText(ex As PostgresException, plan As StmtPlan) As String
        Dim m = System.Text.RegularExpressions.Regex.Match(ex.MessageText, "at or near ""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, "")
    End Function

#End Region

#Region "System procedures"

    ''' <summary>sp_spaceused, sp_configure, sp_rename and the linked-server procedures.</summary>
    Private Sub ExecuteProcedure(name As String, args As List(Of Object), asRpc As Boolean)
        Dim doneTok = TOK_DONEINPROC
        Dim a = Function(i As Integer) As String
                    If i < args.Count AndAlso args(i) IsNot Nothing AndAlso Not IsDBNull(args(i)) Then Return Convert.ToString(args(i), Globalization.CultureInfo.InvariantCulture)
                    Return Nothing
                End Function
        Select Case name.ToLowerInvariant()
            Case "sp_spaceused"
                If a(0) Is Nothing Then
                    ' The unallocated space and unused figures are always zero here, unlike SQL
                    ' Server's.
                    RunSql("SELECT tds.db_name()::varchar(128) AS database_name, " &
                           "to_char(greatest(sum(pg_total_relation_size(c.oid)), 0) / 1048576.0, 'FM9999999990.00') || ' MB' AS database_size, " &
                           "'0.00 MB'::varchar(18) AS ""unallocated space"" " &
                           "FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = current_schema() AND c.relkind IN ('r','p','m')",
                           Nothing, Sub(r) WriteResultSet(r, New StmtPlan()), doneTok, &HC1, True, New StmtPlan With {.ReturnsRows = True})
                    RunSql("SELECT (sum(pg_total_relation_size(c.oid)) / 1024)::bigint || ' KB' AS reserved, " &
                           "(sum(pg_relation_size(c.oid)) / 1024)::bigint || ' KB' AS data, " &
                           "(sum(pg_indexes_size(c.oid)) / 1024)::bigint || ' KB' AS index_size, '0 KB'::varchar(18) AS unused " &
                           "FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = current_schema() AND c.relkind IN ('r','p','m')",
                           Nothing, Sub(r) WriteResultSet(r, New StmtPlan()), doneTok, &HC1, True, New StmtPlan With {.ReturnsRows = True})
                Else
                    Dim p As New Dictionary(Of String, ParamValue) From {{"@t", New ParamValue With {.Name = "@t", .Value = a(0).Trim("["c, "]"c).ToLowerInvariant(), .TypeInfo = New TdsTypeInfo With {.Type = T_NVARCHAR}}}}
                    ' rows is PostgreSQL's planner estimate (reltuples), which can lag behind the
                    ' table's real count, unlike the count SQL Server's sp_spaceused reports.
                    RunSql("SELECT tds.nm(current_schema(), c.relname, '', c.relname)::varchar(128) AS name, greatest(c.reltuples, 0)::bigint::varchar(20) AS rows, " &
                           "(pg_total_relation_size(c.oid) / 1024)::bigint || ' KB' AS reserved, (pg_relation_size(c.oid) / 1024)::bigint || ' KB' AS data, " &
                           "(pg_indexes_size(c.oid) / 1024)::bigint || ' KB' AS index_size, '0 KB'::varchar(18) AS unused " &
                           "FROM pg_class c JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = current_schema() AND c.relname = CAST(@t AS text)",
                           p, Sub(r) WriteResultSet(r, New StmtPlan()), doneTok, &HC1, True, New StmtPlan With {.ReturnsRows = True})
                End If
            Case "sp_configure"
                Dim known = New Dictionary(Of String, Long()) From {
                    {"show advanced options", {0, 1, 0}}, {"max server memory (MB)", {128, 2147483647, 2147483647}},
                    {"min server memory (MB)", {0, 2147483647, 0}}, {"max degree of parallelism", {0, 32767, 0}}}
                Dim opt = If(a(0), "")
                Dim match = known.Keys.Where(Function(k) k.StartsWith(opt, StringComparison.OrdinalIgnoreCase)).ToList()
                If opt <> "" AndAlso match.Count = 0 Then
                    WriteError(15123, 16, "The configuration option '" & opt & "' does not exist, or it may be an advanced option.")
                    Return
                End If
                If a(1) IsNot Nothing Then
                    Dim p As New Dictionary(Of String, ParamValue) From {
                        {"@n", New ParamValue With {.Name = "@n", .Value = match(0), .TypeInfo = New TdsTypeInfo With {.Type = T_NVARCHAR}}},
                        {"@v", New ParamValue With {.Name = "@v", .Value = CLng(Decimal.Parse(a(1), Globalization.CultureInfo.InvariantCulture)), .TypeInfo = New TdsTypeInfo With {.Type = T_INT8}}}}
                    RunSql("INSERT INTO tds.config (name, value) VALUES (CAST(@n AS text), @v) ON CONFLICT (name) DO UPDATE SET value = EXCLUDED.value", p, Nothing, doneTok, &HC3, False)
                    m_Writer.Message(TOK_INFO, 15457, 1, 0, "Configuration option '" & match(0) & "' changed. Run the RECONFIGURE statement to install.")
                Else
                    Dim values = String.Join(" UNION ALL ", match.Select(Function(k) "SELECT " & Translator.QuoteLiteral(k) & "::varchar(35) AS name, " & known(k)(0) & " AS minimum, " & known(k)(1) & " AS maximum, " &
                        "coalesce((SELECT value FROM tds.config WHERE name = " & Translator.QuoteLiteral(k) & "), " & known(k)(2) & ")::int AS config_value, " &
                        "coalesce((SELECT value FROM tds.config WHERE name = " & Translator.QuoteLiteral(k) & "), " & known(k)(2) & ")::int AS run_value"))
                    If values = "" Then Return
                    RunSql(values, Nothing, Sub(r) WriteResultSet(r, New StmtPlan()), doneTok, &HC1, True, New StmtPlan With {.ReturnsRows = True})
                End If
            Case "sp_rename"
                Dim objName = If(a(0), "").Replace("[", "").Replace("]", "")
                Dim newName = If(a(1), "")
                Dim kind = If(a(2), "OBJECT").ToUpperInvariant()
                Dim sch = m_Database.ToLowerInvariant()
                If kind = "COLUMN" Then
                    Dim parts = objName.Split("."c)
                    Dim tbl = parts(parts.Length - 2).ToLowerInvariant(), col = parts(parts.Length - 1).ToLowerInvariant()
                    If RunSql("ALTER TABLE " & Translator.QuoteIdent(tbl) & " RENAME COLUMN " & Translator.QuoteIdent(col) & " TO " & Translator.QuoteIdent(newName), Nothing, Nothing, doneTok, &HC6, False) Then
                        Catalog.RenameColumn(m_Pg, sch, tbl, col, newName)
                    End If
                Else
                    Dim tbl = objName.Split("."c).Last().ToLowerInvariant()
                    If RunSql("ALTER TABLE " & Translator.QuoteIdent(tbl) & " RENAME TO " & Translator.QuoteIdent(newName), Nothing, Nothing, doneTok, &HC6, False) Then
                        Catalog.RenameTable(m_Pg, sch, tbl, newName)
                    End If
                End If
                Catalog.Invalidate()
                m_Writer.Message(TOK_INFO, 15477, 1, 0, "Caution: Changing any part of an object name could break scripts and stored procedures.")
            Case "sp_addlinkedserver"
                Dim p = LinkedParams(New String() {"@server", "@srvproduct", "@provider", "@datasrc", "@catalog"}, args)
                RunSql("INSERT INTO tds.linked_servers (name, product, provider, data_source, catalog) VALUES (lower(CAST(@a0 AS text)), CAST(@a1 AS text), CAST(@a2 AS text), CAST(@a3 AS text), CAST(@a4 AS text))", p, Nothing, doneTok, &HC3, False)
                Catalog.InvalidateLinkedServers()
            Case "sp_addlinkedsrvlogin"
                Dim p = LinkedParams(New String() {"@rmtsrvname", "@useself", "@locallogin", "@rmtuser", "@rmtpassword"}, args)
                RunSql("UPDATE tds.linked_servers SET login = CAST(@a3 AS text), password = CAST(@a4 AS text) WHERE name = lower(CAST(@a0 AS text))", p, Nothing, doneTok, &HC5, False)
            Case "sp_droplinkedsrvlogin"
                Dim p = LinkedParams(New String() {"@rmtsrvname", "@locallogin"}, args)
                RunSql("UPDATE tds.linked_servers SET login = NULL, password = NULL WHERE name = lower(CAST(@a0 AS text))", p, Nothing, doneTok, &HC5, False)
            Case "sp_dropserver"
                Dim p = LinkedParams(New String() {"@server", "@droplogins"}, args)
                Dim exists = Catalog.LinkedServerNames().Contains(If(a(0), "").ToLowerInvariant())
                If Not exists Then
                    WriteError(15015, 16, "The server '" & a(0) & "' does not exist. Use sp_helpserver to show available servers.")
                    Return
                End If
                RunSql("DELETE FROM tds.linked_servers WHERE name = lower(CAST(@a0 AS text))", p, Nothing, doneTok, &HC4, False)
                Catalog.InvalidateLinkedServers()
            Case "sp_testlinkedserver"
                Dim server = If(a(0), "").ToLowerInvariant()
                Dim ds = Catalog.LinkedServerSource(m_Pg, server)
                If ds Is Nothing Then
                    WriteError(7202, 11, "Could not find server '" & a(0) & "' in sys.servers. Verify that the correct server name was specified. If necessary, execute the stored procedure sp_addlinkedserver to add the server to sys.servers.")
                ElseIf Not Program.IsThisServer(ds) Then
                    WriteError(53, 16, "Named Pipes Provider: Could not open a connection to SQL Server [53]. OLE DB provider ""SQLNCLI11"" for linked server """ & a(0) & """ returned message ""Login timeout expired"".")
                End If
            Case "sp_columns_managed"
                ' SqlConnection.GetSchema("Columns") of SqlClient (catalog, owner, table, column):
                ' the columns of the database's tables in SQL Server's INFORMATION_SCHEMA form
                Dim p As New Dictionary(Of String, ParamValue)
                For i = 0 To 3
                    p("@a" & i) = New ParamValue With {.Name = "@a" & i, .Value = If(a(i), CObj(DBNull.Value)), .TypeInfo = New TdsTypeInfo With {.Type = T_NVARCHAR}}
                Next
                RunSql("SELECT table_catalog AS ""TABLE_CATALOG"", table_schema AS ""TABLE_SCHEMA"", table_name AS ""TABLE_NAME"", column_name AS ""COLUMN_NAME"", " &
                       "ordinal_position AS ""ORDINAL_POSITION"", column_default AS ""COLUMN_DEFAULT"", is_nullable::varchar(3) AS ""IS_NULLABLE"", data_type::varchar(128) AS ""DATA_TYPE"", " &
                       "character_maximum_length AS ""CHARACTER_MAXIMUM_LENGTH"", character_octet_length AS ""CHARACTER_OCTET_LENGTH"", numeric_precision::smallint AS ""NUMERIC_PRECISION"", " &
                       "CASE WHEN numeric_precision IS NOT NULL THEN 10::smallint END AS ""NUMERIC_PRECISION_RADIX"", numeric_scale AS ""NUMERIC_SCALE"", datetime_precision AS ""DATETIME_PRECISION"", " &
                       "NULL::varchar(128) AS ""CHARACTER_SET_CATALOG"", NULL::varchar(128) AS ""CHARACTER_SET_SCHEMA"", NULL::varchar(128) AS ""CHARACTER_SET_NAME"", NULL::varchar(128) AS ""COLLATION_CATALOG"", " &
                       "false AS ""IS_SPARSE"", false AS ""IS_COLUMN_SET"", false AS ""IS_FILESTREAM"" " &
                       "FROM tds_is.columns_of(coalesce(CAST(@a0 AS text), current_schema())) " &
                       "WHERE (CAST(@a1 AS text) IS NULL OR lower(CAST(@a1 AS text)) = 'dbo') AND (CAST(@a2 AS text) IS NULL OR table_name = CAST(@a2 AS tds.citext)) " &
                       "AND (CAST(@a3 AS text) IS NULL OR column_name = CAST(@a3 AS tds.citext)) ORDER BY table_name, ordinal_position",
                       p, Sub(r) WriteResultSet(r, New StmtPlan()), doneTok, &HC1, True, New StmtPlan With {.ReturnsRows = True})
            ' These return no result set at all, where SQL Server returns rows.
            Case "sp_who", "sp_who2", "sp_helpserver", "sp_helpdb"
                ' nothing the program reads
            Case Else
                WriteError(2812, 16, "Could not find stored procedure '" & name & "'.")
        End Select
    End Sub

    Private Function LinkedParams(names As String(), args As List(Of Object)) As Dictionary(Of String, ParamValue)
        Dim p As New Dictionary(Of String, ParamValue)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To names.Length - 1
            Dim v As Object = If(i < args.Count, args(i), DBNull.Value)
            If v IsNot Nothing AndAlso Not IsDBNull(v) Then v = Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)
            p("@a" & i) = New ParamValue With {.Name = "@a" & i, .Value = v, .TypeInfo = New TdsTypeInfo With {.Type = T_NVARCHAR}}
        Next
        Return p
    End Function

#End Region

#Region "BULK INSERT"

    ''' <summary>BULK INSERT table FROM 'file' WITH (FIELDTERMINATOR, ROWTERMINATOR, FIRSTROW, LASTROW):
    ''' reads the file on this machine and copies its rows into the table.</summary>
    Private Function BulkInsert(plan As StmtPlan, doneToken As Byte) As Boolean
        Dim s = plan.Args
        Dim fromIdx = s.FindIndex(Function(t) t.IsWord("FROM"))
        Dim tableToks = s.Skip(2).Take(fromIdx - 2).Where(Function(t) t.IsName).ToList()
        Dim table = Translator.NameOf_(tableToks.Last()).ToLowerInvariant()
        Dim schema = If(tableToks.Count >= 3 AndAlso Not tableToks(0).IsWord("dbo"), Translator.NameOf_(tableToks(0)).ToLowerInvariant(), m_Database.ToLowerInvariant())
        Dim path = s(fromIdx + 1).Value
        Dim fieldTerm = vbTab, rowTerm = vbLf
        Dim firstRow = 1, lastRow = Integer.MaxValue
        ' Options other than these four, such as KEEPNULLS or BATCHSIZE, are read past without
        ' effect.
        For i = fromIdx + 2 To s.Count - 3
            If s(i + 1).IsSym("=") Then
                Dim v = s(i + 2)
                Select Case s(i).Up
                    Case "FIELDTERMINATOR" : fieldTerm = Unescape(v.Value)
                    Case "ROWTERMINATOR" : rowTerm = Unescape(v.Value)
                    Case "FIRSTROW" : firstRow = CInt(v.Text)
                    Case "LASTROW" : lastRow = CInt(v.Text) : If lastRow <= 0 Then lastRow = Integer.MaxValue
                End Select
            End If
        Next
        If Not File.Exists(path) AndAlso File.Exists(path.Replace("\"c, "/"c)) Then path = path.Replace("\"c, "/"c)
        If Not File.Exists(path) Then
            WriteError(4860, 16, "Cannot bulk load. The file """ & path & """ does not exist or you don't have file access rights.")
            m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, &HC3, 0)
            Return False
        End If
        Dim text = File.ReadAllText(path)
        ' '\n' as a row terminator means a line end, with or without the carriage return.
        Dim lines As String()
        If rowTerm = vbLf OrElse rowTerm = vbCrLf Then
            lines = text.Replace(vbCrLf, vbLf).Split(vbLf(0))
        Else
            lines = text.Split(New String() {rowTerm}, StringSplitOptions.None)
        End If
        Dim columns As New List(Of String)
        Using cmd As New NpgsqlCommand("SELECT a.attname::text FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = @s AND c.relname = @t AND a.attnum > 0 AND NOT a.attisdropped ORDER BY a.attnum", m_Pg)
            cmd.Parameters.AddWithValue("s", schema) : cmd.Parameters.AddWithValue("t", table)
            Using rdr = cmd.ExecuteReader()
                While rdr.Read() : columns.Add(rdr.GetString(0)) : End While
            End Using
        End Using
        If columns.Count = 0 Then
            WriteError(208, 16, "Invalid object name '" & Translator.NameOf_(tableToks.Last()) & "'.")
            m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, &HC3, 0)
            Return False
        End If
        Dim useSavepoint = m_Tx IsNot Nothing
        Dim count As Long = 0
        Try
            If useSavepoint Then m_Tx.Save("tds_stmt")
            Dim copySql = "COPY " & Translator.QuoteIdent(schema) & "." & Translator.QuoteIdent(table) & " (" & String.Join(", ", columns.Select(Function(c) Translator.QuoteIdent(c))) & ") FROM STDIN"
            Using w = m_Pg.BeginTextImport(copySql)
                For rowNo = 1 To lines.Length
                    If rowNo < firstRow Then Continue For
                    If rowNo > lastRow Then Exit For
                    Dim line = lines(rowNo - 1)
                    If rowNo = lines.Length AndAlso line = "" Then Exit For
                    Dim fields = line.Split(New String() {fieldTerm}, StringSplitOptions.None)
                    If fields.Length > columns.Count Then
                        Throw New InvalidDataException("Bulk load data conversion error (truncation) for row " & rowNo & ", column " & columns.Count & " (" & columns.Last() & ").")
                    End If
                    Dim sb As New StringBuilder()
                    For c = 0 To columns.Count - 1
                        If c > 0 Then sb.Append(vbTab)
                        ' An empty or missing field always loads as NULL; SQL Server puts the
                        ' column default there unless KEEPNULLS is given.
                        If c >= fields.Length OrElse fields(c) = "" Then
                            sb.Append("\N")
                        Else
                            sb.Append(fields(c).Replace("\", "\\").Replace(vbTab, "\t").Replace(vbLf, "\n").Replace(vbCr, "\r"))
                        End If
                    Next
                    w.Write(sb.ToString() & vbLf)
                    count += 1
                Next
            End Using
            If useSavepoint Then m_Tx.Release("tds_stmt")
        Catch ex As Exception When TypeOf ex Is PostgresException OrElse TypeOf ex Is InvalidDataException OrElse TypeOf ex Is NpgsqlException
            If useSavepoint Then
                Try
                    m_Tx.Rollback("tds_stmt")
                Catch
                End Try
            End If
            If TypeOf ex Is PostgresException Then
                WriteError(4864, 16, "Bulk load data conversion error (type mismatch or invalid character for the specified codepage). " & CType(ex, PostgresException).MessageText)
            Else
                WriteError(4863, 16, ex.Message)
            End If
            m_Writer.Done(doneToken, DONE_ERROR Or DONE_MORE, &HC3, 0)
            Return False
        End Try
        m_RowCount = count
        m_Writer.Done(doneToken, DONE_MORE Or DONE_COUNT, &HC3, count)
        Return True
    End Function

    Private Shared Function Unescape(v As String) As String
        Select Case v
            Case "\t" : Return vbTab
            Case "\n" : Return vbLf
            Case "\r\n" : Return vbCrLf
            Case "\r" : Return vbCr
            Case "\0" : Return ChrW(0)
        End Select
        Return v.Replace("\t", vbTab).Replace("\n", vbLf).Replace("\r", vbCr)
    End Function

#End Region

End Class
