' Stand-in for the Microsoft SQL Server service: listens on 127.0.0.1:1433 for the program's
' SqlClient connections and serves each one (Session.vb) from PostgreSQL 15, where a SQL Server
' database is a schema of the PostgreSQL database "sqlserver". Logins are PostgreSQL roles.
' Settings (environment): SQLSTANDIN_PORT (1433), SQLSTANDIN_PG_HOST (127.0.0.1), SQLSTANDIN_PG_PORT
' (5432), SQLSTANDIN_PG_DATABASE (sqlserver), SQLSTANDIN_ADMIN_USER / SQLSTANDIN_ADMIN_PASSWORD
' (sa / Stand-in.1433), SQLSTANDIN_TRACE=1 logs every statement and its translation.
Option Strict Off
Option Infer On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Npgsql

Public Module Program
    Private Function Env(name As String, fallback As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    Public Function PgConnectionString(user As String, password As String) As String
        Dim b As New NpgsqlConnectionStringBuilder With {
            .Host = Env("SQLSTANDIN_PG_HOST", "127.0.0.1"), .Port = CInt(Env("SQLSTANDIN_PG_PORT", "5432")),
            .Database = Env("SQLSTANDIN_PG_DATABASE", "sqlserver"), .Username = user, .Password = password,
            .Pooling = True, .MaxPoolSize = 200, .NoResetOnClose = False, .Timeout = 15, .CommandTimeout = 0,
            .ApplicationName = "SqlServerStandIn"}
        Return b.ConnectionString
    End Function

    Public ReadOnly Property AdminConnectionString As String
        Get
            Return PgConnectionString(Env("SQLSTANDIN_ADMIN_USER", "sa"), Env("SQLSTANDIN_ADMIN_PASSWORD", "Stand-in.1433"))
        End Get
    End Property

    ''' <summary>A linked server's data source that names this machine (the only server here).</summary>
    Public Function IsThisServer(dataSource As String) As Boolean
        Dim ds = dataSource.Trim().ToLowerInvariant()
        If ds.Contains(","c) Then ds = ds.Substring(0, ds.IndexOf(","c))
        If ds.Contains("\"c) Then ds = ds.Substring(0, ds.IndexOf("\"c))
        Return ds = "127.0.0.1" OrElse ds = "localhost" OrElse ds = "(local)" OrElse ds = "." OrElse ds = "" OrElse
               ds = Dns.GetHostName().ToLowerInvariant()
    End Function

    Public Function Main(args As String()) As Integer
        Dim port = CInt(Env("SQLSTANDIN_PORT", "1433"))
        Try
            Using conn As New NpgsqlConnection(AdminConnectionString)
                conn.Open()
                Dim script = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "catalog.sql"))
                Using cmd As New NpgsqlCommand(script, conn)
                    cmd.ExecuteNonQuery()
                End Using
                ' the script may just have created types (citext): Npgsql must learn them
                conn.ReloadTypes()
                Catalog.Load(conn)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine("SQL Server stand-in: PostgreSQL is not ready: " & ex.Message)
            Return 1
        End Try
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start(100)
        Console.Error.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
