' STAND-IN for SQL Server Management Objects (SMO, Microsoft.SqlServer.Management.Smo), of which
' SELTEDOR calls only SmoApplication.EnumAvailableSqlServers (clsDPDatabaseAccess_SQLServer.vb,
' LocalServerNameList). The NuGet package can't be restored here (its dependencies are not on the
' package feed). Like SMO, it asks the SQL Server Browser (SSRP, UDP port 1434) which instances
' answer; it asks the Browser of this machine (127.0.0.1) only, whether or not localOnly is set.

Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace Microsoft.SqlServer.Management.Smo

    Public NotInheritable Class SmoApplication

        Private Const SSRP_PORT As Integer = 1434
        Private Const SSRP_CLNT_UCAST_EX As Byte = 3
        Private Const SSRP_SVR_RESP As Byte = 5
        Private Const ANSWER_WAIT_MILLISECONDS As Integer = 1000

        Private Sub New()
        End Sub

        ''' <summary>
        ''' One row per instance that answered: Name (server or server\instance), Server, Instance,
        ''' IsClustered, Version, IsLocal. No answer gives an empty table.
        ''' </summary>
        Public Shared Function EnumAvailableSqlServers(ByVal localOnly As Boolean) As DataTable
            Dim table As New DataTable("SqlServers")
            table.Columns.Add("Name", GetType(String))
            table.Columns.Add("Server", GetType(String))
            table.Columns.Add("Instance", GetType(String))
            table.Columns.Add("IsClustered", GetType(Boolean))
            table.Columns.Add("Version", GetType(String))
            table.Columns.Add("IsLocal", GetType(Boolean))

            Using client As New UdpClient()
                client.Client.ReceiveTimeout = ANSWER_WAIT_MILLISECONDS
                client.Send(New Byte() {SSRP_CLNT_UCAST_EX}, 1, New IPEndPoint(IPAddress.Loopback, SSRP_PORT))
                Dim from As New IPEndPoint(IPAddress.Any, 0)
                Dim answer As Byte()
                Try
                    answer = client.Receive(from)
                Catch ex As SocketException
                    Return table
                End Try
                If answer.Length > 3 AndAlso answer(0) = SSRP_SVR_RESP Then
                    AddInstances(table, Encoding.ASCII.GetString(answer, 3, answer.Length - 3))
                End If
            End Using

            Return table
        End Function

        ' The answer lists instances as "Key;Value;...;;" records: ServerName, InstanceName,
        ' IsClustered, Version, then the protocols.
        Private Shared Sub AddInstances(ByVal table As DataTable, ByVal text As String)
            For Each record As String In text.Split(New String() {";;"}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts As String() = record.Split(";"c)
                Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To parts.Length - 2 Step 2
                    values(parts(i)) = parts(i + 1)
                Next
                If Not values.ContainsKey("ServerName") Then Continue For
                Dim server As String = values("ServerName")
                Dim instance As String = If(values.ContainsKey("InstanceName"), values("InstanceName"), "")
                Dim name As String = If(instance = "" OrElse instance.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase), server, server & "\" & instance)
                table.Rows.Add(name, server, instance,
                               values.ContainsKey("IsClustered") AndAlso values("IsClustered").Equals("Yes", StringComparison.OrdinalIgnoreCase),
                               If(values.ContainsKey("Version"), values("Version"), ""),
                               True)
            Next
        End Sub

    End Class

End Namespace
