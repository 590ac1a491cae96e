' Wraps a SqlConnection and its optional transaction, records failures as a message and number
' instead of throwing, and keeps the UTC times when the connection was opened and when the
' transaction began. Open builds the connection string through the clsDPDatabaseAccess object,
' opens the connection if needed, and then has that object run SELECT @@SPID over this same
' wrapper to record the session ID. BeginTransaction, GetSchema and the Connection accessor all
' pass through VerifyConnectionOpen, which reopens a closed connection by calling Open with
' default arguments. Most failures surface only as a False or Nothing result plus
' LastErrorMessage, so callers must check the result.
Option Strict On

Imports System.Data.SqlClient
Imports System.Data.Common

Class clsDPDatabaseConnectionWrapper
    ' This class wraps the SqlConnection object and tracks associated information,
    '  such as last log time and number of database actions.
    ' It does not enforce the maximum activity level.

    Protected m_Connection As SqlConnection
    ''' <summary>
    ''' Nothing when no transaction is active; set by BeginTransaction and cleared only by a
    ''' successful CommitTransaction or by Clear.
    ''' </summary>
    Protected m_Transaction As DbTransaction

    Protected m_LastErrorMessage As String
    Protected m_LastErrorNumber As Integer

    Protected m_DBAccess As clsDPDatabaseAccess
    Protected m_ExcludeDatabaseReference As Boolean

    ' The Session ID (SPID) for this connection
    Protected m_SPID As Integer

    ' if open, the time at which the connection was first opened.
    ' if closed, value is not defined
    Protected m_OpenUTCTime As DateTime

    ' if the connection has an active transaction, this is the time the transaction was opened;
    '  otherwise, value is not defined 
    Protected m_TransactionUTCTime As DateTime

    ''' <summary>
    ''' Clear runs first so every field starts from its default; without a dbAccess no SqlConnection
    ''' is created, so IsValid is False and Open, Close and VerifyConnectionOpen all report an
    ''' incorrect state.
    ''' </summary>
    Public Sub New(dbAccess As clsDPDatabaseAccess, Optional excludeDatabaseReference As Boolean = False)
        Clear()
        m_DBAccess = dbAccess
        m_ExcludeDatabaseReference = excludeDatabaseReference
        If Not m_DBAccess Is Nothing Then
            m_Connection = New SqlConnection()
        Else
            m_Connection = Nothing
        End If
        m_Transaction = Nothing
    End Sub

    ''' <summary>
    ''' Only drops the references: it does not close the connection or end a pending transaction,
    ''' and afterwards IsValid is False.
    ''' </summary>
    Public Sub Clear()
        m_Connection = Nothing
        m_Transaction = Nothing

        m_LastErrorMessage = ""
        m_LastErrorNumber = 0

        m_DBAccess = Nothing
        m_ExcludeDatabaseReference = False

        m_SPID = 0

        ' 12/30/1899 marks both times as undefined; CommitTransaction resets the transaction time
        ' to the same value.
        m_OpenUTCTime = #12/30/1899#
        m_TransactionUTCTime = #12/30/1899#
    End Sub

    Public Function BeginTransaction() As Boolean
        Dim result As Boolean

        ' A closed connection is reopened here, so the transaction may start on a fresh session
        ' whose SPID Open has just re-read.
        result = VerifyConnectionOpen("BeginTransaction")
        If result Then
            Try
                m_Transaction = m_Connection.BeginTransaction()
                m_TransactionUTCTime = DateTime.UtcNow
                ' On a just-created transaction this fails only if its Connection is already
                ' Nothing; the transaction object is kept even then.
                If Not CheckTransaction() Then
                    m_LastErrorMessage = "Transaction started without connection."
                    result = False
                End If
            Catch ex As Exception
                HandleException(ex, "BeginTransaction")
                result = False
            End Try
        End If

        Return result
    End Function

    ''' <summary>
    ''' False only when a transaction exists but its Connection is Nothing, which SqlTransaction
    ''' reports once it has been committed, rolled back or its connection closed; no transaction at
    ''' all counts as True.
    ''' </summary>
    Public Function CheckTransaction() As Boolean
        Dim result As Boolean
        If (Not m_Transaction Is Nothing) AndAlso m_Transaction.Connection Is Nothing Then
            result = False
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when it actually closes a connection that was not closed; m_Transaction is
    ''' left set, so a later CommitTransaction fails with the lost-connection message.
    ''' </summary>
    Public Function Close() As Boolean
        Dim result As Boolean

        result = False
        If Not m_Connection Is Nothing Then
            Try
                If Not m_Connection.State = System.Data.ConnectionState.Closed Then
                    m_Connection.Close()
                    result = True
                Else
                    m_LastErrorMessage = "Connection already closed."
                End If
            Catch ex As Exception
                HandleException(ex, "Close")
                result = False
            End Try
        Else
            m_LastErrorMessage = "Close called in incorrect state."
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' On failure m_Transaction stays set, so a later call commits the same transaction object
    ''' again.
    ''' </summary>
    Public Function CommitTransaction() As Boolean
        Dim result As Boolean

        result = True
        If m_Transaction Is Nothing Then
            result = False
            m_LastErrorMessage = "Commit called in incorrect state."
        Else
            If m_Transaction.Connection Is Nothing Then
                result = False
                m_LastErrorMessage = "Transaction connection lost. May have been closed on timeout."
            Else
                Try
                    m_Transaction.Commit()
                    m_Transaction = Nothing
                    m_TransactionUTCTime = #12/30/1899#
                    result = True
                Catch ex As Exception
                    result = False
                    HandleException(ex, "CommitTransaction")
                End Try
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when the connection cannot be reopened or the schema query throws;
    ''' LastErrorMessage tells which.
    ''' </summary>
    Public Function GetSchema(name As String) As DataTable
        Dim result As DataTable = Nothing
        Dim openResult As Boolean = VerifyConnectionOpen("GetSchema")
        If openResult Then
            Try
                result = m_Connection.GetSchema(name)
            Catch ex As Exception
                HandleException(ex, "GetSchema")
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' The "(R)" label keeps this overload's error messages apart from the single-argument
    ''' GetSchema.
    ''' </summary>
    Public Function GetSchema(name As String, restrictions As String()) As DataTable
        Dim result As DataTable = Nothing
        Dim openResult As Boolean = VerifyConnectionOpen("GetSchema(R)")
        If openResult Then
            Try
                result = m_Connection.GetSchema(name, restrictions)
            Catch ex As Exception
                HandleException(ex, "GetSchema(R)")
            End Try
        End If
        Return result
    End Function

    ''' <summary>
    ''' Builds "Exception (#n) during action: text", where the number part appears only for a
    ''' SqlException or OleDbException with a non-zero ErrorCode; for example, ErrorCode 5 during
    ''' Close gives "Exception (#5) during Close: " followed by the exception message.
    ''' </summary>
    Protected Sub HandleException(ex As Exception, Optional action As String = "")
        Dim ex1 As SqlException
        Dim ex2 As OleDb.OleDbException
        Dim exMsg As String

        ' Reset first so that a non-database exception does not keep the previous error number.
        m_LastErrorNumber = 0

        exMsg = ex.Message
        If TypeOf (ex) Is SqlException Then
            ex1 = CType(ex, SqlException)
            m_LastErrorNumber = ex1.ErrorCode
        ElseIf TypeOf (ex) Is OleDb.OleDbException Then
            ex2 = CType(ex, OleDb.OleDbException)
            m_LastErrorNumber = ex2.ErrorCode
        End If

        m_LastErrorMessage = "Exception"
        If Not m_LastErrorNumber = 0 Then
            m_LastErrorMessage &= " (#" & CStr(m_LastErrorNumber) & ")"
        End If
        m_LastErrorMessage &= " during " & action & ": " & ex.Message

    End Sub

    ''' <summary>
    ''' Returns True unless the wrapper lacks a connection or database access object, or an
    ''' exception is raised while setting the connection string, opening, or reading the SPID.
    ''' </summary>
    Public Function Open(Optional connectionPath As String = "", Optional connectionTimeoutSeconds As Integer = 0) As Boolean
        Dim result As Boolean

        result = True

        If Not m_Connection Is Nothing AndAlso Not m_DBAccess Is Nothing Then
            Try
                m_Connection.ConnectionString = m_DBAccess.ConnectionString(connectionPath, m_ExcludeDatabaseReference, connectionTimeoutSeconds, False)

                ' The open time is recorded before Open is called, so it is set even if the open
                ' attempt then throws.
                If Not Me.State = System.Data.ConnectionState.Open Then
                    'Open the connection
                    m_OpenUTCTime = DateTime.UtcNow
                    m_Connection.Open()
                End If

                ' Record the current session ID for this connection
                m_SPID = CInt(m_DBAccess.GetSingleValueAsLong("SELECT @@SPID", Me, 0, 60, True, "Open.SPID", False, False, False, ""))
            Catch ex As Exception
                ' The error label embeds the connection string built again with its last argument
                ' set to True, not the string assigned before connecting.
                result = False
                HandleException(ex, "Open w/ String=" & m_DBAccess.ConnectionString(connectionPath, m_ExcludeDatabaseReference, connectionTimeoutSeconds, True))
            End Try
        Else
            m_LastErrorMessage = "Open called in incorrect state."
            result = False
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reopening uses Open's defaults (empty path, timeout 0), not the arguments of any earlier
    ''' Open call; on failure the label is prefixed, e.g. "GetSchema could not reopen connection:
    ''' Exception during Open w/ String=...".
    ''' </summary>
    Protected Function VerifyConnectionOpen(label As String) As Boolean
        Dim result As Boolean

        If Not m_Connection Is Nothing Then
            If m_Connection.State = System.Data.ConnectionState.Open Then
                result = True
            Else
                result = Open()
                If Not result Then
                    m_LastErrorMessage = label & " could not reopen connection: " & m_LastErrorMessage
                End If
            End If
        Else
            result = False
            m_LastErrorMessage = label & " called in incorrect state."
        End If

        Return result
    End Function

    ''' <summary>
    ''' The result of the reopen attempt is ignored, so callers may receive a closed connection or
    ''' Nothing and should check State or LastErrorMessage.
    ''' </summary>
    Public ReadOnly Property Connection() As SqlClient.SqlConnection
        Get
            VerifyConnectionOpen("Connection accessor")
            Return m_Connection
        End Get
    End Property

    ''' <summary>
    ''' Checks only that a SqlConnection object exists, not that it is open.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return Not (m_Connection Is Nothing)
        End Get
    End Property

    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return m_LastErrorMessage
        End Get
    End Property

    Public ReadOnly Property LastErrorNumber() As Integer
        Get
            Return m_LastErrorNumber
        End Get
    End Property

    Public ReadOnly Property OpenUTCTime() As DateTime
        Get
            Return m_OpenUTCTime
        End Get
    End Property

    ''' <summary>
    ''' Reports Closed when no SqlConnection exists, so the state check in Open works in either
    ''' case.
    ''' </summary>
    Public ReadOnly Property State() As ConnectionState
        Get
            If Not m_Connection Is Nothing Then
                Return m_Connection.State
            Else
                Return ConnectionState.Closed
            End If
        End Get
    End Property

    ''' <summary>
    ''' The cast holds because m_Transaction is only ever assigned from
    ''' SqlConnection.BeginTransaction; it returns Nothing when no transaction is active.
    ''' </summary>
    Public ReadOnly Property Transaction() As SqlTransaction
        Get
            Return CType(m_Transaction, SqlTransaction)
        End Get
    End Property

    ''' <summary>
    ''' Meaningful only while Transaction is not Nothing; otherwise it holds the 12/30/1899 marker.
    ''' </summary>
    Public ReadOnly Property TransactionUTCTime() As DateTime
        Get
            Return m_TransactionUTCTime
        End Get
    End Property

End Class
