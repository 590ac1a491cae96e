' Stand-in for the Microsoft SQL Server service: listens on 127.0.0.1:1433 for the program's
' SqlClient connections and serves each one (Session.vb) from PostgreSQL 15, where a SQL Server
' database is a schema of the PostgreSQL database "sqlserver". Logins are PostgreSQL roles.
' Settings (environment): SQLSTANDIN_PORT (1433), SQLSTANDIN_PG_HOST (127.0.0.1), SQLSTANDIN_PG_PORT
' (5432), SQLSTANDIN_PG_DATABASE (sqlserver), SQLSTANDIN_ADMIN_USER / SQLSTANDIN_ADMIN_PASSWORD
' (sa / Stand-in.1433), SQLSTANDIN_TRACE=1 logs every statement and its translation,
' SQLSTANDIN_BROWSER_PORT (1434): the SQL Server Browser's UDP port, where the stand-in names its instance.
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

    ''' <summary>The SQL Server Browser (SSRP, UDP 1434 on 127.0.0.1): answers an instance enumeration
    ''' request (CLNT_BCAST_EX 2, CLNT_UCAST_EX 3) with this machine's default instance on the TCP port, named
    ''' 127.0.0.1 (Mono's SqlClient cannot reach this machine by its name, error 40).
    ''' Another stand-in that already answers keeps the port.</summary>
    Private Sub Browser(tcpPort As Integer)
        Try
            Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, CInt(Env("SQLSTANDIN_BROWSER_PORT", "1434"))))
                Dim instances = "ServerName;127.0.0.1;InstanceName;MSSQLSERVER;IsClustered;No;Version;12.0.2000.8;tcp;" & tcpPort & ";;"
                Dim body = System.Text.Encoding.ASCII.GetBytes(instances)
                Dim answer = New Byte() {5, CByte(body.Length And &HFF), CByte(body.Length >> 8)}.Concat(body).ToArray()
                Do
                    Dim from As New IPEndPoint(IPAddress.Any, 0)
                    Dim request = udp.Receive(from)
                    If request.Length >= 1 AndAlso (request(0) = 2 OrElse request(0) = 3) Then udp.Send(answer, answer.Length, from)
                Loop
            End Using
        Catch ex As SocketException
            Console.Error.WriteLine("SQL Server Browser stand-in not started: " & ex.Message)
        End Try
    End Sub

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
        Call New Thread(Sub() Browser(port)) With {.IsBackground = True}.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run()) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module
