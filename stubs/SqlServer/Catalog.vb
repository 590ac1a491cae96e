' Stand-in for SQL Server's case-insensitive object names: PostgreSQL holds every name lower-cased
' and tds.names keeps the spelling the program gave tables, columns and databases, which result
' columns and the sys.* views give back. Also caches identity columns, primary keys, linked servers and
' what a result column of a table is (ColumnOrigin).
Option Strict Off
Option Infer On

Imports System.Collections.Concurrent
Imports Npgsql

Public Module Catalog
    Private ReadOnly s_Names As New ConcurrentDictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly s_AnyColumn As New ConcurrentDictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly s_Identity As New ConcurrentDictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly s_Keys As New ConcurrentDictionary(Of String, String())(StringComparer.Ordinal)
    Private ReadOnly s_Origins As New ConcurrentDictionary(Of UInteger, Dictionary(Of Short, TableColumn))
    Private s_Linked As HashSet(Of String)
    Private ReadOnly s_Lock As New Object()

    Private Function Key(sch As String, tbl As String, col As String) As String
        Return sch & "|" & PgName(tbl) & "|" & PgName(col)
    End Function

    ' A name as PostgreSQL stores it: its first 63 bytes (SQL Server allows 128 characters).
    Public Function PgName(name As String) As String
        If name Is Nothing OrElse Text.Encoding.UTF8.GetByteCount(name) <= 63 Then Return name
        Dim n = name.Length
        While Text.Encoding.UTF8.GetByteCount(name.Substring(0, n)) > 63 OrElse Char.IsHighSurrogate(name(n - 1))
            n -= 1
        End While
        Return name.Substring(0, n)
    End Function

    Public Sub Load(conn As NpgsqlConnection)
        Using cmd As New NpgsqlCommand("SELECT sch, tbl, col, name FROM tds.names", conn)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    s_Names(Key(r.GetString(0), r.GetString(1), r.GetString(2))) = r.GetString(3)
                    If r.GetString(2) <> "" Then s_AnyColumn(r.GetString(2)) = r.GetString(3)
                End While
            End Using
        End Using
    End Sub

    Public Function GetName(sch As String, tbl As String, col As String) As String
        Dim v As String = Nothing
        If sch Is Nothing OrElse tbl Is Nothing Then Return Nothing
        If s_Names.TryGetValue(Key(sch, tbl, If(col, "")), v) Then Return v
        Return Nothing
    End Function

    Public Function GetAnyColumnName(col As String) As String
        Dim v As String = Nothing
        If col IsNot Nothing AndAlso s_AnyColumn.TryGetValue(col, v) Then Return v
        Return Nothing
    End Function

    Public Sub SetName(conn As NpgsqlConnection, sch As String, tbl As String, col As String, name As String)
        Using cmd As New NpgsqlCommand("INSERT INTO tds.names (sch, tbl, col, name) VALUES (@s, @t, @c, @n) ON CONFLICT (sch, tbl, col) DO UPDATE SET name = EXCLUDED.name", conn)
            cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", PgName(tbl))
            cmd.Parameters.AddWithValue("c", PgName(col)) : cmd.Parameters.AddWithValue("n", name)
            cmd.ExecuteNonQuery()
        End Using
        s_Names(Key(sch, tbl, col)) = name
        If col <> "" Then s_AnyColumn(PgName(col)) = name
    End Sub

    Public Sub DropTableNames(conn As NpgsqlConnection, sch As String, tbl As String)
        tbl = PgName(tbl)
        Using cmd As New NpgsqlCommand("DELETE FROM tds.names WHERE sch = @s AND tbl = @t", conn)
            cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", tbl)
            cmd.ExecuteNonQuery()
        End Using
        For Each k In s_Names.Keys.Where(Function(x) x.StartsWith(sch & "|" & tbl & "|")).ToList()
            s_Names.TryRemove(k, Nothing)
        Next
    End Sub

    Public Sub DropDatabaseNames(conn As NpgsqlConnection, sch As String)
        Using cmd As New NpgsqlCommand("DELETE FROM tds.names WHERE sch = @s OR (sch = '' AND tbl = @s)", conn)
            cmd.Parameters.AddWithValue("s", sch)
            cmd.ExecuteNonQuery()
        End Using
        For Each k In s_Names.Keys.Where(Function(x) x.StartsWith(sch & "|") OrElse x = Key("", sch, "")).ToList()
            s_Names.TryRemove(k, Nothing)
        Next
    End Sub

    Public Sub RenameColumn(conn As NpgsqlConnection, sch As String, tbl As String, oldCol As String, newName As String)
        Using cmd As New NpgsqlCommand("DELETE FROM tds.names WHERE sch = @s AND tbl = @t AND col = @c", conn)
            cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", tbl) : cmd.Parameters.AddWithValue("c", oldCol)
            cmd.ExecuteNonQuery()
        End Using
        s_Names.TryRemove(Key(sch, tbl, oldCol), Nothing)
        SetName(conn, sch, tbl, newName.ToLowerInvariant(), newName)
    End Sub

    Public Sub RenameTable(conn As NpgsqlConnection, sch As String, tbl As String, newName As String)
        Dim lname = newName.ToLowerInvariant()
        Using cmd As New NpgsqlCommand("UPDATE tds.names SET tbl = @n WHERE sch = @s AND tbl = @t", conn)
            cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", tbl) : cmd.Parameters.AddWithValue("n", lname)
            cmd.ExecuteNonQuery()
        End Using
        For Each k In s_Names.Keys.Where(Function(x) x.StartsWith(sch & "|" & tbl & "|")).ToList()
            Dim v As String = Nothing
            If s_Names.TryRemove(k, v) Then s_Names(sch & "|" & lname & "|" & k.Substring((sch & "|" & tbl & "|").Length)) = v
        Next
        SetName(conn, sch, lname, "", newName)
    End Sub

    ''' <summary>After DDL: identity columns and primary keys may have changed. What a table's columns are
    ''' (ColumnOrigin) changes only with ALTER TABLE or a rename, not with CREATE, DROP or TRUNCATE of a
    ''' table (a new table or column is asked for when first seen).</summary>
    Public Sub Invalidate(Optional keepColumnOrigins As Boolean = False)
        s_Identity.Clear()
        s_Keys.Clear()
        If Not keepColumnOrigins Then s_Origins.Clear()
    End Sub

    ''' <summary>The table column a result column (table OID and column number of its RowDescription) reads:
    ''' what Npgsql's CommandBehavior.KeyInfo asks PostgreSQL for on every result set, asked here once per
    ''' table (see Invalidate). Nothing for an expression or a column of pg_catalog / information_schema.
    ''' The reader holds the session's connection, so a clone of it asks (as KeyInfo does).</summary>
    Public Function ColumnOrigin(session As NpgsqlConnection, tableOid As UInteger, attnum As Short) As TableColumn
        If tableOid = 0 Then Return Nothing
        Dim columns As Dictionary(Of Short, TableColumn) = Nothing
        Dim origin As TableColumn = Nothing
        If s_Origins.TryGetValue(tableOid, columns) AndAlso columns.TryGetValue(attnum, origin) Then Return origin
        columns = New Dictionary(Of Short, TableColumn)
        Using conn = CType(CType(session, ICloneable).Clone(), NpgsqlConnection)
            conn.Open()
            Using cmd As New NpgsqlCommand("SELECT a.attnum, n.nspname::text, c.relname::text, a.attname::text, a.attnotnull, " &
                                           "a.attidentity <> '' OR coalesce((SELECT pg_get_expr(d.adbin, d.adrelid) FROM pg_attrdef d WHERE d.adrelid = c.oid AND d.adnum = a.attnum), '') LIKE 'nextval(%', " &
                                           "EXISTS (SELECT 1 FROM pg_index i WHERE i.indrelid = c.oid AND i.indisprimary AND a.attnum = ANY (i.indkey)) " &
                                           "FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace " &
                                           "WHERE a.attrelid = @t AND a.attnum > 0 AND NOT a.attisdropped AND c.relkind IN ('r', 'v', 'm') AND n.nspname NOT IN ('pg_catalog', 'information_schema')", conn)
                cmd.Parameters.AddWithValue("t", NpgsqlTypes.NpgsqlDbType.Oid, tableOid)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        columns(r.GetInt16(0)) = New TableColumn With {.Schema = r.GetString(1), .Table = r.GetString(2), .Column = r.GetString(3),
                                                                         .NotNull = r.GetBoolean(4), .IsIdentity = r.GetBoolean(5), .IsKey = r.GetBoolean(6)}
                    End While
                End Using
            End Using
        End Using
        ' A table another session has just made or altered in its open transaction is asked for again next time.
        If columns.TryGetValue(attnum, origin) Then s_Origins(tableOid) = columns
        Return origin
    End Function

    ''' <summary>The identity column of a table, or Nothing.</summary>
    Public Function IdentityColumn(conn As NpgsqlConnection, sch As String, tbl As String) As String
        Dim k = sch & "|" & tbl
        Dim v As String = Nothing
        If s_Identity.TryGetValue(k, v) Then Return If(v = "", Nothing, v)
        Using cmd As New NpgsqlCommand("SELECT a.attname::text FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = @s AND c.relname = @t AND a.attidentity <> '' AND NOT a.attisdropped", conn)
            cmd.Parameters.AddWithValue("s", sch) : cmd.Parameters.AddWithValue("t", tbl)
            Dim o = cmd.ExecuteScalar()
            v = If(o Is Nothing OrElse IsDBNull(o), "", CStr(o))
        End Using
        s_Identity(k) = v
        Return If(v = "", Nothing, v)
    End Function

    ''' <summary>The primary-key columns of a table as a statement in database sch names it (PostgreSQL SQL),
    ''' quoted, in key order; none for a view or a table without a key.</summary>
    Public Function PrimaryKey(conn As NpgsqlConnection, sch As String, table As String) As String()
        Return s_Keys.GetOrAdd(sch & "|" & table, Function(k)
            Using cmd As New NpgsqlCommand("SELECT quote_ident(a.attname) FROM pg_index i CROSS JOIN LATERAL unnest(i.indkey) WITH ORDINALITY AS c(att, n) JOIN pg_attribute a ON a.attrelid = i.indrelid AND a.attnum = c.att WHERE i.indrelid = to_regclass(@t) AND i.indisprimary ORDER BY c.n", conn)
                cmd.Parameters.AddWithValue("t", table)
                Using r = cmd.ExecuteReader()
                    Dim key As New List(Of String)
                    While r.Read() : key.Add(r.GetString(0)) : End While
                    Return key.ToArray()
                End Using
            End Using
        End Function)
    End Function

    Public Class TableColumn
        Public Schema As String, Table As String, Column As String
        Public NotNull As Boolean, IsIdentity As Boolean, IsKey As Boolean
    End Class

    Public Function LinkedServerNames() As ICollection(Of String)
        SyncLock s_Lock
            If s_Linked Is Nothing Then
                s_Linked = New HashSet(Of String)
                Using conn As New NpgsqlConnection(Program.AdminConnectionString)
                    conn.Open()
                    Using cmd As New NpgsqlCommand("SELECT name FROM tds.linked_servers", conn)
                        Using r = cmd.ExecuteReader()
                            While r.Read() : s_Linked.Add(r.GetString(0)) : End While
                        End Using
                    End Using
                End Using
            End If
            Return New List(Of String)(s_Linked)
        End SyncLock
    End Function

    Public Sub InvalidateLinkedServers()
        SyncLock s_Lock
            s_Linked = Nothing
        End SyncLock
    End Sub

    Public Function LinkedServerSource(conn As NpgsqlConnection, name As String) As String
        Using cmd As New NpgsqlCommand("SELECT coalesce(data_source, name) FROM tds.linked_servers WHERE name = @n", conn)
            cmd.Parameters.AddWithValue("n", name)
            Dim o = cmd.ExecuteScalar()
            Return If(o Is Nothing OrElse IsDBNull(o), Nothing, CStr(o))
        End Using
    End Function
End Module
