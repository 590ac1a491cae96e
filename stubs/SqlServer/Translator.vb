' Stand-in for SQL Server's T-SQL language: turns the Transact-SQL statements the program sends into
' PostgreSQL statements (names, TOP, hints, functions, types, SELECT INTO, LIKE classes, ...), and
' recognises the statements the stand-in carries out itself (SET options, USE, CREATE DATABASE,
' EXEC of system procedures, BULK INSERT, DBCC, transactions).
Option Strict Off
Option Infer On

Imports System.Text

''' <summary>
''' Converts Transact-SQL into PostgreSQL text by tokenizing a batch, splitting it into statements
''' and planning each one. Each token keeps its source text, and a rewrite sets the token's Out
''' text, which Emit prefers over that source text. Several rewrites below fix a value, drop a
''' clause or map a type in ways that differ from SQL Server itself.
''' </summary>
Public Enum TokKind
    Word
    QIdent
    Str
    Num
    Sym
    WS
    Comment
End Enum

Public Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Value As String
    ''' <summary>The output text; Nothing means the token's default output.</summary>
    Public Out As String

    Public ReadOnly Property Up As String
        Get
            Return If(Kind = TokKind.Word, Text.ToUpperInvariant(), "")
        End Get
    End Property
    Public Function IsWord(w As String) As Boolean
        Return Kind = TokKind.Word AndAlso String.Equals(Text, w, StringComparison.OrdinalIgnoreCase)
    End Function
    Public Function IsSym(s As String) As Boolean
        Return Kind = TokKind.Sym AndAlso Text = s
    End Function
    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TokKind.QIdent OrElse (Kind = TokKind.Word AndAlso Not Text.StartsWith("@"))
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>What one statement is and how the session carries it out.</summary>
Public Class StmtPlan
    Public Kind As String = "sql"        ' sql, set, use, createdb, dropdb, exec, dbcc, bulk, tran, nop, setvar
    Public Sql As String = ""
    Public Tokens As List(Of Tok)
    Public Verb As String = ""           ' SELECT, INSERT, UPDATE, DELETE, ...
    Public CurCmd As Integer = &HC1
    Public ReturnsRows As Boolean
    Public Labels As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Public InsertSchema As String
    Public InsertTable As String
    Public IsDdl As Boolean
    ' Names to record in tds.names (original spelling)
    Public CreatedTable As String
    Public CreatedSchema As String
    Public CreatedTableOriginal As String
    Public CreatedColumns As New List(Of String)
    Public AlteredTable As String
    Public DroppedTables As New List(Of String)
    Public Arg1 As String
    Public Arg2 As String
    Public Args As New List(Of Tok)
    Public ForUpdate As Boolean
End Class

Public Class TranslateContext
    Public Schema As String = "master"
    Public FmtOnly As Boolean
    Public Spid As Integer
    Public ScopeIdentity As Object = DBNull.Value
    Public RowCount As Long
    Public TranCount As Integer
    ''' <summary>Looks up the object id (PostgreSQL oid) of a table: (schema or "", table) -> oid or 0.</summary>
    Public TableOid As Func(Of String, String, Integer)
    Public LinkedServers As ICollection(Of String) = New List(Of String)
    ''' <summary>The primary-key columns of a table (named as the statement names it), in key order.</summary>
    Public PrimaryKey As Func(Of String, String()) = Function(table) {}
End Class

Public Module Translator

    ''' <summary>
    ''' Some mappings behave unlike SQL Server. A tinyint column takes values outside 0 to 255,
    ''' which SQL Server rejects. A rowversion column is a plain bytea that nothing fills on insert
    ''' or update. A datetimeoffset value loses its original offset, because timestamptz keeps only
    ''' the instant. A sql_variant loses its base type. A datetime keeps whole milliseconds, while
    ''' SQL Server rounds datetime to steps of .000, .003 and .007 seconds.
    ''' </summary>
    Private ReadOnly TypeMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"nvarchar", "varchar"}, {"nchar", "char"}, {"ntext", "text"}, {"datetime", "timestamp(3)"}, {"datetime2", "timestamp"},
        {"smalldatetime", "timestamp(0)"}, {"tinyint", "smallint"}, {"money", "numeric(19,4)"}, {"smallmoney", "numeric(10,4)"},
        {"uniqueidentifier", "uuid"}, {"varbinary", "bytea"}, {"binary", "bytea"}, {"image", "bytea"}, {"bit", "boolean"},
        {"float", "double precision"}, {"sql_variant", "text"}, {"datetimeoffset", "timestamptz"}, {"sysname", "varchar(128)"},
        {"xml", "text"}, {"rowversion", "bytea"}}

    ''' <summary>
    ''' ISNULL becomes coalesce. SQL Server's ISNULL takes the type and length of its first
    ''' argument, while coalesce follows PostgreSQL's type resolution. DATALENGTH counts UTF-8 bytes
    ''' of the mapped varchar, whereas SQL Server counts two bytes per character of an nvarchar.
    ''' </summary>
    Private ReadOnly FuncMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"ISNULL", "coalesce"}, {"NEWID", "gen_random_uuid"}, {"STDEV", "stddev_samp"}, {"STDEVP", "stddev_pop"},
        {"VAR", "var_samp"}, {"VARP", "var_pop"}, {"CHECKSUM_AGG", "bit_xor"}, {"LOG10", "log"}, {"ATN2", "atan2"},
        {"RAND", "random"}, {"DATALENGTH", "octet_length"}, {"CHAR", "chr"}, {"NCHAR", "chr"}, {"SYSDATETIME", "tds.getdate"},
        {"GETUTCDATE", "tds.getutcdate"}, {"COUNT_BIG", "count"}, {"REPLICATE", "repeat"}}

    Private ReadOnly SysTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "sysfiles", "sysobjects", "sysindexes", "sysdatabases", "sysservers", "syscolumns"}

    Private ReadOnly HintWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "UPDLOCK", "ROWLOCK", "HOLDLOCK", "READPAST", "TABLOCK", "TABLOCKX", "PAGLOCK", "XLOCK", "READUNCOMMITTED",
        "READCOMMITTED", "SERIALIZABLE", "REPEATABLEREAD", "NOWAIT", "INDEX", "FASTFIRSTROW", "NOEXPAND", "FORCESEEK"}

    Private ReadOnly ClauseEnd As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "FROM", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "INTO", "FOR", "OPTION"}

    ' Words that give a SELECT an order or rows of its own, anywhere in it (ISNULL(MAX(ID), 0)): no key order is added.
    Private ReadOnly NoKeyOrder As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "DISTINCT", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT", "COUNT", "COUNT_BIG", "SUM", "MAX", "MIN", "AVG",
        "STDEV", "STDEVP", "VAR", "VARP", "CHECKSUM_AGG"}

#Region "Tokens"

    ' Reads a quoted name or string from its opening character at i to its closing character close,
    ' a doubled closing character standing for one; i ends just after the closing character.
    Private Function ReadQuoted(sql As String, ByRef i As Integer, close As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                i += 1 : Exit While
            End If
            sb.Append(sql(i)) : i += 1
        End While
        Return sb.ToString()
    End Function

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim i = 0, n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim start = i
            If Char.IsWhiteSpace(c) Then
                While i < n AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                list.Add(New Tok With {.Kind = TokKind.WS, .Text = sql.Substring(start, i - start)})
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf(0) : i += 1 : End While
                list.Add(New Tok With {.Kind = TokKind.Comment, .Text = sql.Substring(start, i - start)})
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                i = If(e < 0, n, e + 2)
                list.Add(New Tok With {.Kind = TokKind.Comment, .Text = sql.Substring(start, i - start)})
            ElseIf c = "["c Then
                Dim value = ReadQuoted(sql, i, "]"c)
                list.Add(New Tok With {.Kind = TokKind.QIdent, .Text = sql.Substring(start, i - start), .Value = value})
            ElseIf c = """"c Then
                Dim value = ReadQuoted(sql, i, """"c)
                list.Add(New Tok With {.Kind = TokKind.QIdent, .Text = sql.Substring(start, i - start), .Value = value})
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                If c <> "'"c Then i += 1
                Dim value = ReadQuoted(sql, i, "'"c)
                list.Add(New Tok With {.Kind = TokKind.Str, .Text = sql.Substring(start, i - start), .Value = value})
            ElseIf c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                i += 2
                While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                Dim hex = sql.Substring(start + 2, i - start - 2)
                list.Add(New Tok With {.Kind = TokKind.Num, .Text = sql.Substring(start, i - start), .Out = "'\x" & hex & "'::bytea"})
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                list.Add(New Tok With {.Kind = TokKind.Num, .Text = sql.Substring(start, i - start)})
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "@"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c) : i += 1 : End While
                list.Add(New Tok With {.Kind = TokKind.Word, .Text = sql.Substring(start, i - start)})
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "!<" OrElse two = "!>" OrElse two = "::" OrElse two = "||" Then
                    i += 2
                Else
                    i += 1
                End If
                list.Add(New Tok With {.Kind = TokKind.Sym, .Text = sql.Substring(start, i - start)})
            End If
        End While
        Return list
    End Function

    ''' <summary>Splits a batch into statements at semicolons (and before RECONFIGURE).</summary>
    Public Function SplitStatements(toks As List(Of Tok)) As List(Of List(Of Tok))
        Dim result As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth = 0
        Dim caseDepth = 0
        For Each t In toks
            If t.IsSym("(") Then depth += 1
            If t.IsSym(")") Then depth -= 1
            If t.IsWord("CASE") Then caseDepth += 1
            If t.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            If depth = 0 AndAlso t.IsSym(";") Then
                result.Add(cur) : cur = New List(Of Tok) : Continue For
            End If
            If depth = 0 AndAlso caseDepth = 0 AndAlso t.Kind = TokKind.Word AndAlso Sig(cur).Count > 0 Then
                Dim first = Sig(cur)(0)
                Dim prev = Sig(cur).Last()
                Dim u = t.Up
                ' T-SQL needs no semicolons: a new statement starts at these words.
                If u = "RECONFIGURE" OrElse
                   (u = "SET" AndAlso Not first.IsWord("UPDATE") AndAlso Not first.IsWord("ALTER") AndAlso Not first.IsWord("MERGE") AndAlso Not first.IsWord("SET")) OrElse
                   (first.IsWord("SET") AndAlso (prev.IsWord("ON") OrElse prev.IsWord("OFF")) AndAlso (u = "SET" OrElse u = "SELECT" OrElse u = "INSERT" OrElse u = "UPDATE" OrElse u = "DELETE" OrElse u = "EXEC" OrElse u = "EXECUTE")) Then
                    result.Add(cur) : cur = New List(Of Tok)
                End If
            End If
            cur.Add(t)
        Next
        result.Add(cur)
        result.RemoveAll(Function(s) Sig(s).Count = 0)
        Return result
    End Function

    Public Function Sig(toks As List(Of Tok)) As List(Of Tok)
        Return toks.Where(Function(t) t.Kind <> TokKind.WS AndAlso t.Kind <> TokKind.Comment).ToList()
    End Function

    Public Function QuoteIdent(name As String) As String
        Return """" & name.ToLowerInvariant().Replace("""", """""") & """"
    End Function

    Public Function QuoteLiteral(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Function Emit(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder()
        For Each t In toks
            If t.Out IsNot Nothing Then
                sb.Append(t.Out)
            Else
                Select Case t.Kind
                    Case TokKind.QIdent : sb.Append(QuoteIdent(t.Value))
                    Case TokKind.Str : sb.Append(QuoteLiteral(t.Value))
                    Case TokKind.Comment : sb.Append(" ")
                    Case Else : sb.Append(t.Text)
                End Select
            End If
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Index of the parenthesis closing the one at open (in a significant-token list).</summary>
    Private Function MatchParen(s As List(Of Tok), open As Integer) As Integer
        Dim depth = 0
        For i = open To s.Count - 1
            If s(i).IsSym("(") Then depth += 1
            If s(i).IsSym(")") Then
                depth -= 1
                If depth = 0 Then Return i
            End If
        Next
        Return s.Count - 1
    End Function

    ''' <summary>Name of an identifier token as the program wrote it.</summary>
    Public Function NameOf_(t As Tok) As String
        Return If(t.Kind = TokKind.QIdent, t.Value, t.Text)
    End Function

#End Region

    ''' <summary>Plans one statement.</summary>
    Public Function Translate(stmt As List(Of Tok), ctx As TranslateContext) As StmtPlan
        Dim plan As New StmtPlan With {.Tokens = stmt}
        Dim s = Sig(stmt)
        Dim first = s(0)
        plan.Verb = first.Up

        ' Labels: how the program spelled each name, to give result columns back that spelling.
        For i = 0 To s.Count - 1
            Dim t = s(i)
            If t.Kind = TokKind.QIdent OrElse (t.Kind = TokKind.Word AndAlso Not t.Text.StartsWith("@")) Then
                ' A [quoted] spelling wins over a bare word (CASE ... WHEN before [When]).
                Dim key = Catalog.PgName(NameOf_(t).ToLowerInvariant())
                If Not plan.Labels.ContainsKey(key) OrElse t.Kind = TokKind.QIdent Then plan.Labels(key) = NameOf_(t)
            ElseIf t.Kind = TokKind.Str AndAlso i > 0 AndAlso s(i - 1).IsWord("AS") Then
                plan.Labels(Catalog.PgName(t.Value.ToLowerInvariant())) = t.Value
            End If
        Next

        If plan.Verb.StartsWith("SP_") OrElse plan.Verb.StartsWith("XP_") Then
            ' a procedure named first in a batch runs without EXEC
            plan.Kind = "exec"
            plan.Arg1 = first.Text
            plan.Args = s.Skip(1).Where(Function(t) Not t.IsSym(",") AndAlso Not t.IsWord("RECONFIGURE")).ToList()
            Return plan
        End If
        Select Case plan.Verb
            Case "SET"
                If s.Count >= 2 AndAlso s(1).Text.StartsWith("@") Then
                    ' SET @x = expression
                    plan.Kind = "setvar"
                    plan.Arg1 = s(1).Text
                    Dim eq = s.FindIndex(Function(t) t.IsSym("="))
                    Dim exprToks = stmt.SkipWhile(Function(t) Not t.IsSym("=")).Skip(1).ToList()
                    RewriteExpressionTokens(exprToks, ctx, plan)
                    plan.Sql = "SELECT " & Emit(exprToks)
                    Return plan
                End If
                plan.Kind = "set"
                plan.Arg1 = If(s.Count > 1, NameOf_(s(1)).ToUpperInvariant(), "")
                plan.Arg2 = String.Join(" ", s.Skip(2).Select(Function(t) If(t.Kind = TokKind.Str, t.Value, t.Text)))
                Return plan
            Case "USE"
                plan.Kind = "use" : plan.Arg1 = NameOf_(s(1)) : Return plan
            ' These statements produce no SQL here. PRINT sends no message, CHECKPOINT does
            ' nothing, and an initial value in DECLARE @x int = 5 is not evaluated. SQL Server
            ' performs each of these.
            Case "RECONFIGURE", "PRINT", "DECLARE", "CHECKPOINT"
                plan.Kind = "nop" : Return plan
            Case "BEGIN"
                If s.Count >= 2 AndAlso (s(1).IsWord("TRAN") OrElse s(1).IsWord("TRANSACTION")) Then
                    plan.Kind = "tran" : plan.Arg1 = "BEGIN" : Return plan
                End If
            Case "COMMIT", "ROLLBACK"
                plan.Kind = "tran" : plan.Arg1 = plan.Verb : Return plan
            ' No savepoint is set, whereas SQL Server sets one that ROLLBACK TRANSACTION with that
            ' name returns to.
            Case "SAVE"
                plan.Kind = "nop" : Return plan
            Case "DBCC"
                plan.Kind = "dbcc" : plan.Arg1 = If(s.Count > 1, s(1).Up, "") : Return plan
            Case "BULK"
                plan.Kind = "bulk" : plan.Args = s : Return plan
            Case "EXEC", "EXECUTE"
                plan.Kind = "exec"
                plan.Arg1 = If(s.Count > 1, NameOf_(s(1)), "")
                ' dbo.sp_x / master..sp_x
                Dim k = 1
                While k + 1 < s.Count AndAlso s(k + 1).IsSym(".")
                    k += 2
                    While k < s.Count AndAlso s(k).IsSym(".") : k += 1 : End While
                    plan.Arg1 = NameOf_(s(k))
                End While
                plan.Args = s.Skip(k + 1).Where(Function(t) Not t.IsSym(",") AndAlso Not t.IsWord("RECONFIGURE")).ToList()
                Return plan
            Case "WAITFOR"
                plan.Kind = "sql"
                ' The third token is read as a length of time whether the second word is DELAY or
                ' TIME. SQL Server's WAITFOR TIME instead waits until that time of day.
                Dim ts = If(s.Count > 2, TimeSpan.Parse(s(2).Value), TimeSpan.Zero)
                plan.Sql = "SELECT pg_sleep(" & ts.TotalSeconds.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
                plan.Verb = "WAITFOR"
                Return plan
            Case "CREATE"
                If s.Count > 2 AndAlso s(1).IsWord("DATABASE") Then
                    plan.Kind = "createdb" : plan.Arg1 = NameOf_(s(2)) : Return plan
                End If
            Case "DROP"
                If s.Count > 2 AndAlso s(1).IsWord("DATABASE") Then
                    plan.Kind = "dropdb" : plan.Arg1 = NameOf_(s(2)) : Return plan
                End If
        End Select

        plan.Kind = "sql"
        Dim toks = New List(Of Tok)(stmt)
        RemoveHints(toks, plan)
        Select Case plan.Verb
            Case "SELECT", "WITH", "("
                plan.ReturnsRows = True
                plan.CurCmd = &HC1
            Case "INSERT"
                plan.CurCmd = &HC3
                FixInsert(toks, plan, ctx)
            Case "UPDATE"
                plan.CurCmd = &HC5
                FixUpdateSet(toks)
            Case "DELETE"
                plan.CurCmd = &HC4
                Dim ss = Sig(toks)
                If ss.Count > 1 AndAlso Not ss(1).IsWord("FROM") Then ss(1).Out = "FROM " & If(ss(1).Kind = TokKind.QIdent, QuoteIdent(ss(1).Value), ss(1).Text)
            Case "CREATE", "ALTER", "DROP", "TRUNCATE"
                plan.IsDdl = True
                plan.CurCmd = &HC6
        End Select

        RewriteExpressionTokens(toks, ctx, plan)

        Dim sq = Sig(toks)
        Select Case plan.Verb
            Case "SELECT", "WITH", "("
                TopAndInto(toks, plan, ctx)
            Case "CREATE"
                If sq.Count > 2 AndAlso sq(1).IsWord("TABLE") Then
                    CreateTable(sq, plan)
                ElseIf sq.Any(Function(t) t.IsWord("INDEX")) Then
                    CreateIndex(sq, plan, ctx)
                ElseIf sq.Count > 1 AndAlso (sq(1).IsWord("PROCEDURE") OrElse sq(1).IsWord("PROC")) Then
                    ' The statement is refused, whereas SQL Server creates the procedure.
                    plan.Kind = "unsupported" : plan.Arg1 = "CREATE PROCEDURE"
                End If
            Case "ALTER"
                If sq.Count > 2 AndAlso sq(1).IsWord("TABLE") Then
                    AlterTable(sq, plan)
                ElseIf sq.Count > 2 AndAlso sq(1).IsWord("INDEX") Then
                    plan.Kind = "sql"
                    Dim onIdx = sq.FindIndex(Function(t) t.IsWord("ON"))
                    Dim tableToks As New List(Of Tok) From {sq(onIdx + 1)}
                    Dim ti = onIdx + 2
                    While ti + 1 < sq.Count AndAlso sq(ti).IsSym(".") AndAlso sq(ti + 1).IsName
                        tableToks.Add(sq(ti)) : tableToks.Add(sq(ti + 1)) : ti += 2
                    End While
                    Dim tableSql = Emit(tableToks)
                    Dim tableName = NameOf_(tableToks.Last())
                    If sq(2).IsWord("ALL") Then
                        plan.Sql = "REINDEX TABLE " & tableSql
                    Else
                        plan.Sql = "REINDEX INDEX " & QuoteIdent(PgIndexName(NameOf_(sq(2)), tableName, ctx))
                    End If
                    Return plan
                ElseIf sq.Count > 1 AndAlso sq(1).IsWord("DATABASE") Then
                    ' Nothing is changed, whereas SQL Server applies the database option.
                    plan.Kind = "nop" : Return plan
                End If
            Case "DROP"
                If sq.Count > 2 AndAlso sq(1).IsWord("INDEX") Then
                    ' DROP INDEX name ON table | DROP INDEX table.name
                    Dim onIdx = sq.FindIndex(Function(t) t.IsWord("ON"))
                    Dim idxName As String, tableName As String
                    If onIdx > 0 Then
                        idxName = NameOf_(sq(onIdx - 1)) : tableName = NameOf_(sq(sq.Count - 1))
                    Else
                        idxName = NameOf_(sq(sq.Count - 1)) : tableName = NameOf_(sq(2))
                    End If
                    plan.Sql = "DROP INDEX " & QuoteIdent(PgIndexName(idxName, tableName, ctx))
                    Return plan
                ElseIf sq.Count > 2 AndAlso sq(1).IsWord("TABLE") Then
                    For i = 2 To sq.Count - 1
                        If sq(i).IsName AndAlso Not sq(i).IsWord("IF") AndAlso Not sq(i).IsWord("EXISTS") AndAlso (i + 1 >= sq.Count OrElse Not sq(i + 1).IsSym(".")) Then
                            plan.DroppedTables.Add(NameOf_(sq(i)).ToLowerInvariant())
                        End If
                    Next
                ElseIf sq.Count > 1 AndAlso (sq(1).IsWord("PROCEDURE") OrElse sq(1).IsWord("PROC")) Then
                    ' A procedure that does not exist is dropped without error, whereas SQL Server
                    ' raises one.
                    sq(1).Out = "PROCEDURE IF EXISTS"
                End If
            Case "TRUNCATE"
                sq(sq.Count - 1).Out = Emit({sq(sq.Count - 1)}) & " RESTART IDENTITY"
        End Select

        If plan.ForUpdate AndAlso plan.ReturnsRows AndAlso Not ctx.FmtOnly Then
            Dim ss = Sig(toks)
            Dim noLock = ss.Any(Function(t) t.IsWord("GROUP") OrElse t.IsWord("DISTINCT") OrElse t.IsWord("UNION") OrElse
                                          t.IsWord("COUNT") OrElse t.IsWord("OVER") OrElse t.IsWord("LEFT") OrElse t.IsWord("RIGHT") OrElse t.IsWord("FULL") OrElse t.IsWord("HAVING") OrElse t.IsWord("SUM") OrElse t.IsWord("MAX") OrElse t.IsWord("MIN") OrElse t.IsWord("AVG"))
            If Not noLock Then toks.Add(New Tok With {.Kind = TokKind.Sym, .Text = "", .Out = " FOR UPDATE"})
        End If

        plan.Sql = Emit(toks)
        If ctx.FmtOnly AndAlso plan.ReturnsRows Then
            plan.Sql = "SELECT * FROM (" & plan.Sql & ") AS fmtonly LIMIT 0"
        End If
        Return plan
    End Function

#Region "Statement forms"

    ''' <summary>Removes WITH (UPDLOCK, ROWLOCK ...) table hints; UPDLOCK becomes FOR UPDATE.</summary>
    Private Sub RemoveHints(toks As List(Of Tok), plan As StmtPlan)
        Dim i = 0
        While i < toks.Count
            If toks(i).IsWord("WITH") OrElse toks(i).IsSym("(") Then
                Dim j = i + 1
                While j < toks.Count AndAlso toks(j).Kind = TokKind.WS : j += 1 : End While
                Dim open = If(toks(i).IsSym("("), i, j)
                If open < toks.Count AndAlso toks(open).IsSym("(") Then
                    Dim k = open + 1
                    Dim allHints = True, any = False, upd = False
                    While k < toks.Count AndAlso Not toks(k).IsSym(")")
                        Dim t = toks(k)
                        If t.Kind = TokKind.Word Then
                            If HintWords.Contains(t.Text) Then
                                any = True
                                ' Every listed hint is dropped. NOLOCK therefore gives no dirty
                                ' reads, unlike SQL Server. HOLDLOCK, which SQL Server treats as
                                ' SERIALIZABLE shared locks, is handled here like UPDLOCK and
                                ' becomes FOR UPDATE.
                                If t.IsWord("UPDLOCK") OrElse t.IsWord("XLOCK") OrElse t.IsWord("HOLDLOCK") Then upd = True
                            Else
                                allHints = False
                            End If
                        ElseIf Not (t.Kind = TokKind.WS OrElse t.IsSym(",")) Then
                            allHints = False
                        End If
                        k += 1
                    End While
                    If any AndAlso allHints AndAlso k < toks.Count Then
                        For m = i To k
                            toks(m).Out = ""
                        Next
                        If upd Then plan.ForUpdate = True
                        i = k + 1 : Continue While
                    End If
                End If
            End If
            i += 1
        End While
    End Sub

    ''' <summary>INSERT t -> INSERT INTO t; notes the target table for SCOPE_IDENTITY.</summary>
    Private Sub FixInsert(toks As List(Of Tok), plan As StmtPlan, ctx As TranslateContext)
        Dim s = Sig(toks)
        Dim k = 1
        If s.Count > 1 AndAlso Not s(1).IsWord("INTO") Then
            s(1).Out = "INTO " & If(s(1).Kind = TokKind.QIdent, QuoteIdent(s(1).Value), s(1).Text)
        Else
            k = 2
        End If
        Dim parts As New List(Of String)
        While k < s.Count AndAlso (s(k).IsName OrElse s(k).IsSym("."))
            If s(k).IsName Then parts.Add(NameOf_(s(k)).ToLowerInvariant()) Else If k + 1 < s.Count AndAlso s(k + 1).IsSym(".") Then parts.Add("")
            k += 1
        End While
        If parts.Count > 0 Then
            plan.InsertTable = parts.Last()
            plan.InsertSchema = If(parts.Count >= 3 AndAlso parts(parts.Count - 3) <> "", parts(parts.Count - 3), ctx.Schema)
        End If
    End Sub

    ''' <summary>UPDATE t SET t.c = v: PostgreSQL takes no table name before a SET column.</summary>
    Private Sub FixUpdateSet(toks As List(Of Tok))
        Dim s = Sig(toks)
        Dim setIdx = s.FindIndex(Function(t) t.IsWord("SET"))
        If setIdx < 0 Then Return
        Dim depth = 0
        Dim itemStart = setIdx + 1
        For i = setIdx + 1 To s.Count - 1
            If s(i).IsSym("(") Then depth += 1
            If s(i).IsSym(")") Then depth -= 1
            If depth = 0 AndAlso (s(i).IsWord("FROM") OrElse s(i).IsWord("WHERE")) Then Exit For
            If i = itemStart Then
                ' name . name =  or  name . name . name =
                Dim j = i
                Dim dots As New List(Of Integer)
                While j + 2 < s.Count AndAlso s(j).IsName AndAlso s(j + 1).IsSym(".") AndAlso s(j + 2).IsName
                    dots.Add(j) : j += 2
                End While
                If dots.Count > 0 AndAlso j + 1 < s.Count AndAlso s(j + 1).IsSym("=") Then
                    For Each d In dots
                        s(d).Out = "" : s(d + 1).Out = ""
                    Next
                    s(j).Out = QuoteIdent(NameOf_(s(j)))
                End If
            End If
            If depth = 0 AndAlso s(i).IsSym(",") Then itemStart = i + 1
        Next
    End Sub

    ''' <summary>TOP n [PERCENT] -> LIMIT; SELECT ... INTO t -> CREATE TABLE t AS SELECT; alias = expr.</summary>
    Private Sub TopAndInto(toks As List(Of Tok), plan As StmtPlan, ctx As TranslateContext)
        Dim s = Sig(toks)
        ' Work from the innermost SELECT outwards so that positions stay valid.
        For i = s.Count - 1 To 0 Step -1
            If Not s(i).IsWord("SELECT") Then Continue For
            ' Scope of this SELECT: to the parenthesis that closes it or the end.
            Dim depth = 0, scopeEnd = s.Count - 1
            For j = i + 1 To s.Count - 1
                If s(j).IsSym("(") Then depth += 1
                If s(j).IsSym(")") Then
                    If depth = 0 Then scopeEnd = j - 1 : Exit For
                    depth -= 1
                End If
            Next
            Dim k = i + 1
            If k <= scopeEnd AndAlso (s(k).IsWord("DISTINCT") OrElse s(k).IsWord("ALL")) Then k += 1
            Dim limitText As String = Nothing
            If k <= scopeEnd AndAlso s(k).IsWord("TOP") Then
                Dim topTok = s(k)
                Dim nStart = k + 1, nEnd = k + 1
                If s(nStart).IsSym("(") Then nEnd = MatchParen(s, nStart)
                Dim nText = String.Join("", s.Skip(nStart).Take(nEnd - nStart + 1).Select(Function(t) If(t.Out, t.Text)))
                For m = k To nEnd : s(m).Out = "" : Next
                k = nEnd + 1
                Dim percent = False
                If k <= scopeEnd AndAlso s(k).IsWord("PERCENT") Then percent = True : s(k).Out = "" : k += 1
                ' WITH TIES is removed, so LIMIT cuts off rows tied with the last one, which SQL
                ' Server would also return.
                If k <= scopeEnd AndAlso s(k).IsWord("WITH") AndAlso k + 1 <= scopeEnd AndAlso s(k + 1).IsWord("TIES") Then s(k).Out = "" : s(k + 1).Out = "" : k += 2
                If percent Then
                    ' The rows of the FROM ... WHERE part of the same SELECT, counted, times n / 100, rounded up.
                    Dim fromIdx = -1, orderIdx = scopeEnd + 1
                    depth = 0
                    For j = k To scopeEnd
                        If s(j).IsSym("(") Then depth += 1
                        If s(j).IsSym(")") Then depth -= 1
                        If depth = 0 AndAlso fromIdx < 0 AndAlso s(j).IsWord("FROM") Then fromIdx = j
                        If depth = 0 AndAlso s(j).IsWord("ORDER") Then orderIdx = j : Exit For
                    Next
                    If fromIdx > 0 Then
                        Dim fromText = EmitRange(toks, s(fromIdx), s(orderIdx - 1))
                        limitText = " LIMIT (SELECT CEIL(COUNT(*) * (" & nText & ") / 100.0)::bigint " & fromText & ")"
                    End If
                Else
                    limitText = " LIMIT " & nText
                End If
            End If
            ' alias = expression items of the select list
            Dim itemStart = k
            depth = 0
            For j = k To scopeEnd
                If s(j).IsSym("(") Then depth += 1
                If s(j).IsSym(")") Then depth -= 1
                If depth = 0 AndAlso s(j).Kind = TokKind.Word AndAlso ClauseEnd.Contains(s(j).Text) Then
                    CheckAliasItem(s, itemStart, j - 1)
                    Exit For
                End If
                If depth = 0 AndAlso s(j).IsSym(",") Then
                    CheckAliasItem(s, itemStart, j - 1)
                    itemStart = j + 1
                End If
                If j = scopeEnd Then CheckAliasItem(s, itemStart, j)
            Next
            ' SELECT ... INTO name
            If i = 0 OrElse (plan.Verb = "WITH") Then
                depth = 0
                For j = k To scopeEnd
                    If s(j).IsSym("(") Then depth += 1
                    If s(j).IsSym(")") Then depth -= 1
                    If depth = 0 AndAlso s(j).IsWord("INTO") Then
                        Dim nameEnd = j + 1
                        While nameEnd + 2 <= scopeEnd AndAlso s(nameEnd + 1).IsSym(".") : nameEnd += 2 : End While
                        Dim nameToks = s.Skip(j + 1).Take(nameEnd - j).ToList()
                        Dim nameSql = String.Join("", nameToks.Select(Function(t) If(t.Out, Emit({t}))))
                        If nameEnd - j >= 5 AndAlso Not s(j + 1).IsWord("dbo") Then plan.CreatedSchema = NameOf_(s(j + 1)).ToLowerInvariant()
                        plan.CreatedTable = NameOf_(s(nameEnd)).ToLowerInvariant()
                        plan.CreatedTableOriginal = NameOf_(s(nameEnd))
                        For m = j To nameEnd : s(m).Out = "" : Next
                        s(i).Out = "CREATE TABLE " & nameSql & " AS SELECT"
                        plan.ReturnsRows = False
                        plan.IsDdl = True
                        plan.Verb = "SELECTINTO"
                        plan.CurCmd = &HC3
                        Exit For
                    End If
                    If depth = 0 AndAlso s(j).IsWord("FROM") Then Exit For
                Next
            End If
            If i = 0 AndAlso plan.Verb = "SELECT" AndAlso plan.ReturnsRows AndAlso Not ctx.FmtOnly Then
                s(scopeEnd).Out = If(s(scopeEnd).Out, Emit({s(scopeEnd)})) & KeyOrder(s.Skip(i + 1).Take(scopeEnd - i).ToList(), ctx)
            End If
            If limitText IsNot Nothing Then
                If ctx.FmtOnly AndAlso i = 0 Then limitText = " LIMIT 0"
                Dim last = s(scopeEnd)
                last.Out = If(last.Out, Emit({last})) & limitText
            End If
        Next
    End Sub

    ''' <summary>SQL Server reads a table with a clustered primary key in key order, and so gives the rows of a
    ''' SELECT of one table that names no order: " ORDER BY" that key for such a SELECT, else "".</summary>
    Private Function KeyOrder(s As List(Of Tok), ctx As TranslateContext) As String
        Dim q = s.Where(Function(t) t.Out Is Nothing OrElse t.Out <> "").ToList()
        Dim depth = 0, fromIdx = -1, whereIdx = q.Count
        For j = 0 To q.Count - 1
            If q(j).IsSym("(") Then depth += 1
            If q(j).IsSym(")") Then depth -= 1
            If q(j).Kind = TokKind.Word AndAlso NoKeyOrder.Contains(q(j).Text) Then Return ""
            If depth = 0 AndAlso fromIdx < 0 AndAlso q(j).IsWord("FROM") Then fromIdx = j
            If depth = 0 AndAlso whereIdx = q.Count AndAlso q(j).IsWord("WHERE") Then whereIdx = j
        Next
        If fromIdx < 0 OrElse fromIdx + 1 >= whereIdx OrElse Not q(fromIdx + 1).IsName Then Return ""
        Dim table = Emit({q(fromIdx + 1)})
        ' FROM table [[AS] alias] alone: no join, no second table, no table function
        Dim rest = q.Skip(fromIdx + 2).Take(whereIdx - fromIdx - 2).ToList()
        If table.Contains("(") OrElse Not rest.All(Function(t) t.IsName) OrElse rest.Count > If(rest.Count > 0 AndAlso rest(0).IsWord("AS"), 2, 1) Then Return ""
        Dim key = ctx.PrimaryKey(table)
        Dim qualifier = If(rest.Count > 0, Emit({rest.Last()}), table)
        Return If(key.Length = 0, "", " ORDER BY " & String.Join(", ", key.Select(Function(c) qualifier & "." & c)))
    End Function

    Private Function EmitRange(toks As List(Of Tok), a As Tok, b As Tok) As String
        Dim ia = toks.IndexOf(a), ib = toks.IndexOf(b)
        Return Emit(toks.Skip(ia).Take(ib - ia + 1))
    End Function

    Private Sub CheckAliasItem(s As List(Of Tok), a As Integer, b As Integer)
        If b - a >= 2 AndAlso (s(a).Kind = TokKind.QIdent OrElse (s(a).Kind = TokKind.Word AndAlso Not s(a).Text.StartsWith("@"))) AndAlso s(a + 1).IsSym("=") Then
            Dim aliasName = NameOf_(s(a))
            s(a).Out = "" : s(a + 1).Out = ""
            s(b).Out = If(s(b).Out, Emit({s(b)})) & " AS " & QuoteIdent(aliasName)
        End If
    End Sub

    ''' <summary>IDENTITY(a,b), CLUSTERED, ON [PRIMARY]; notes the names for tds.names.</summary>
    Private Sub CreateTable(s As List(Of Tok), plan As StmtPlan)
        Dim k = 2
        While k + 2 < s.Count AndAlso s(k + 1).IsSym(".") : k += 2 : End While
        plan.CreatedTable = NameOf_(s(k)).ToLowerInvariant()
        plan.CreatedTableOriginal = NameOf_(s(k))
        Dim open = k + 1
        If open >= s.Count OrElse Not s(open).IsSym("(") Then Return
        Dim close = MatchParen(s, open)
        Dim depth = 0, itemStart = open + 1
        For i = open + 1 To close
            If s(i).IsSym("(") Then depth += 1
            If s(i).IsSym(")") AndAlso i < close Then depth -= 1
            If i = itemStart AndAlso s(i).IsName AndAlso Not (s(i).IsWord("CONSTRAINT") OrElse s(i).IsWord("PRIMARY") OrElse s(i).IsWord("FOREIGN") OrElse s(i).IsWord("UNIQUE") OrElse s(i).IsWord("CHECK") OrElse s(i).IsWord("INDEX")) Then
                plan.CreatedColumns.Add(NameOf_(s(i)))
            End If
            If depth = 0 AndAlso s(i).IsSym(",") Then itemStart = i + 1
            FixColumnDefinitionToken(s, i)
        Next
        For i = close + 1 To s.Count - 1
            s(i).Out = ""   ' ON [PRIMARY], TEXTIMAGE_ON ...
        Next
    End Sub

    ''' <summary>Rewrites IDENTITY(seed, step), CLUSTERED and NONCLUSTERED at position i.</summary>
    Private Sub FixColumnDefinitionToken(s As List(Of Tok), i As Integer)
        If s(i).IsWord("IDENTITY") Then
            Dim seed = "1", stp = "1"
            If i + 1 < s.Count AndAlso s(i + 1).IsSym("(") Then
                Dim close = MatchParen(s, i + 1)
                Dim inner = s.Skip(i + 2).Take(close - i - 2).Where(Function(t) Not t.IsSym(",")).ToList()
                If inner.Count >= 1 Then seed = inner(0).Text
                If inner.Count >= 2 Then stp = inner(1).Text
                For m = i + 1 To close : s(m).Out = "" : Next
            End If
            ' GENERATED BY DEFAULT accepts explicit values without SET IDENTITY_INSERT. It also
            ' does not move its sequence past an inserted value. SQL Server does move the current
            ' identity past a higher explicit value.
            s(i).Out = "GENERATED BY DEFAULT AS IDENTITY (START WITH " & seed & " INCREMENT BY " & stp & ")"
        ElseIf s(i).IsWord("CLUSTERED") OrElse s(i).IsWord("NONCLUSTERED") Then
            s(i).Out = ""
        End If
    End Sub

    ''' <summary>CREATE INDEX name ON table (...): index names are per table in SQL Server, per schema here.</summary>
    Private Sub CreateIndex(s As List(Of Tok), plan As StmtPlan, ctx As TranslateContext)
        Dim idx = s.FindIndex(Function(t) t.IsWord("INDEX"))
        Dim onIdx = s.FindIndex(Function(t) t.IsWord("ON"))
        If idx < 0 OrElse onIdx < 0 Then Return
        For i = 1 To idx - 1
            If s(i).IsWord("CLUSTERED") OrElse s(i).IsWord("NONCLUSTERED") Then s(i).Out = ""
        Next
        Dim tableIdx = onIdx + 1
        While tableIdx + 2 < s.Count AndAlso s(tableIdx + 1).IsSym(".") : tableIdx += 2 : End While
        s(idx + 1).Out = QuoteIdent(PgIndexName(NameOf_(s(idx + 1)), NameOf_(s(tableIdx)), ctx))
        ' WITH (...) options and ON [filegroup] after the column list
        Dim open = tableIdx + 1
        If open < s.Count AndAlso s(open).IsSym("(") Then
            Dim close = MatchParen(s, open)
            For i = close + 1 To s.Count - 1
                If s(i).IsWord("INCLUDE") OrElse s(i).IsWord("WHERE") Then Exit For
                s(i).Out = ""
            Next
        End If
    End Sub

    Public Function PgIndexName(indexName As String, tableName As String, ctx As TranslateContext) As String
        Dim oid = ctx.TableOid(ctx.Schema, tableName.ToLowerInvariant())
        Return indexName.ToLowerInvariant() & "$" & oid
    End Function

    ''' <summary>ALTER TABLE: ADD a, b -> ADD a, ADD b; ALTER COLUMN c type [NOT] NULL -> TYPE ... USING, SET/DROP NOT NULL.</summary>
    Private Sub AlterTable(s As List(Of Tok), plan As StmtPlan)
        Dim k = 2
        While k + 2 < s.Count AndAlso s(k + 1).IsSym(".") : k += 2 : End While
        plan.AlteredTable = NameOf_(s(k)).ToLowerInvariant()
        Dim op = k + 1
        If op >= s.Count Then Return
        If s(op).IsWord("ADD") Then
            Dim depth = 0, itemStart = op + 1
            For i = op + 1 To s.Count - 1
                If s(i).IsSym("(") Then depth += 1
                If s(i).IsSym(")") Then depth -= 1
                If i = itemStart Then
                    Dim isConstraint = s(i).IsWord("CONSTRAINT") OrElse s(i).IsWord("PRIMARY") OrElse s(i).IsWord("FOREIGN") OrElse s(i).IsWord("UNIQUE") OrElse s(i).IsWord("CHECK")
                    If Not isConstraint Then plan.CreatedColumns.Add(NameOf_(s(i)))
                    If i > op + 1 Then s(i).Out = "ADD " & If(s(i).Out, Emit({s(i)}))
                End If
                If depth = 0 AndAlso s(i).IsSym(",") Then itemStart = i + 1
                FixColumnDefinitionToken(s, i)
            Next
        ElseIf s(op).IsWord("ALTER") AndAlso op + 2 < s.Count AndAlso s(op + 1).IsWord("COLUMN") Then
            Dim colTok = s(op + 2)
            Dim col = If(colTok.Out, Emit({colTok}))
            Dim typeEnd = s.Count - 1
            Dim nullText As String = Nothing
            If s(typeEnd).IsWord("NULL") Then
                If typeEnd - 1 > op + 2 AndAlso s(typeEnd - 1).IsWord("NOT") Then
                    nullText = ", ALTER COLUMN " & col & " SET NOT NULL" : s(typeEnd - 1).Out = "" : s(typeEnd).Out = "" : typeEnd -= 2
                Else
                    nullText = ", ALTER COLUMN " & col & " DROP NOT NULL" : s(typeEnd).Out = "" : typeEnd -= 1
                End If
            End If
            Dim typeText = String.Join(" ", s.Skip(op + 3).Take(typeEnd - op - 2).Select(Function(t) If(t.Out, Emit({t}))))
            typeText = typeText.Replace(" ( ", "(").Replace(" (", "(").Replace("( ", "(").Replace(" )", ")").Replace(" , ", ",")
            For m = op + 3 To typeEnd : s(m).Out = "" : Next
            colTok.Out = col & " TYPE " & typeText & " USING " & col & "::" & typeText & If(nullText, "")
        End If
    End Sub

#End Region

#Region "Expressions and names"

    ''' <summary>Names, functions, types, variables, literals and LIKE patterns, token by token.</summary>
    Public Sub RewriteExpressionTokens(toks As List(Of Tok), ctx As TranslateContext, plan As StmtPlan)
        Dim s = toks.Where(Function(t) t.Kind <> TokKind.WS AndAlso t.Kind <> TokKind.Comment AndAlso (t.Out Is Nothing OrElse t.Out.Length > 0)).ToList()
        Dim i = 0
        While i < s.Count
            Dim t = s(i)
            Dim nxt = If(i + 1 < s.Count, s(i + 1), Nothing)
            Dim prv = If(i > 0, s(i - 1), Nothing)
            If t.Out IsNot Nothing Then i += 1 : Continue While

            ' Name chains: a.b.c
            If t.IsName AndAlso nxt IsNot Nothing AndAlso nxt.IsSym(".") AndAlso Not (t.Kind = TokKind.Word AndAlso IsFunctionCall(s, i)) Then
                Dim parts As New List(Of Tok)
                Dim chainToks As New List(Of Tok) From {t}
                parts.Add(t)
                Dim j = i + 1
                While j < s.Count AndAlso s(j).IsSym(".")
                    If j + 1 < s.Count AndAlso s(j + 1).IsSym(".") Then
                        parts.Add(Nothing) : chainToks.Add(s(j)) : j += 1 : Continue While
                    End If
                    If j + 1 < s.Count AndAlso s(j + 1).IsName Then
                        chainToks.Add(s(j)) : chainToks.Add(s(j + 1)) : parts.Add(s(j + 1)) : j += 2
                    Else
                        Exit While
                    End If
                End While
                If parts.Count >= 2 Then
                    Dim isFunc = j < s.Count AndAlso s(j).IsSym("(")
                    For Each c In chainToks : c.Out = "" : Next
                    chainToks(0).Out = ChainSql(parts, ctx, isFunc, plan)
                    i = j : Continue While
                End If
            End If

            Select Case t.Kind
                Case TokKind.QIdent
                    t.Out = QuoteIdent(t.Value)
                Case TokKind.Str
                    If prv IsNot Nothing AndAlso prv.IsWord("AS") Then t.Out = QuoteIdent(t.Value)
                Case TokKind.Word
                    Dim u = t.Up
                    If u.StartsWith("@@") Then
                        t.Out = GlobalVariable(u, ctx)
                    ElseIf u.StartsWith("@") Then
                        ' parameter: left for Npgsql
                    ElseIf TypeMap.ContainsKey(t.Text) AndAlso (prv Is Nothing OrElse Not prv.IsSym(".")) AndAlso IsTypePosition(s, i) Then
                        i = RewriteType(s, i)
                        Continue While
                    ElseIf (u = "VARCHAR" OrElse u = "NVARCHAR" OrElse u = "VARBINARY") Then
                        i = RewriteType(s, i)
                        Continue While
                    ElseIf IsFunctionCall(s, i) Then
                        i = RewriteFunction(s, i, ctx, plan)
                        Continue While
                    ElseIf SysTables.Contains(t.Text) AndAlso (prv Is Nothing OrElse Not prv.IsSym(".")) Then
                        t.Out = "sys." & t.Text.ToLowerInvariant()
                    ElseIf u = "LIKE" AndAlso nxt IsNot Nothing AndAlso nxt.Kind = TokKind.Str AndAlso nxt.Value.Contains("[") Then
                        t.Out = "SIMILAR TO"
                        nxt.Out = QuoteLiteral(LikeToSimilar(nxt.Value))
                        i += 2 : Continue While
                    ElseIf u = "IDENTITY" AndAlso plan.Verb = "CREATE" OrElse u = "CLUSTERED" OrElse u = "NONCLUSTERED" Then
                        ' handled by CreateTable/AlterTable
                    End If
            End Select
            i += 1
        End While
    End Sub

    Private Function IsFunctionCall(s As List(Of Tok), i As Integer) As Boolean
        Return i + 1 < s.Count AndAlso s(i + 1).IsSym("(") AndAlso s(i).Kind = TokKind.Word
    End Function

    Private Function IsTypePosition(s As List(Of Tok), i As Integer) As Boolean
        ' After AS (CAST), after a column name in CREATE/ALTER, or as CONVERT's first argument.
        If i = 0 Then Return False
        Dim p = s(i - 1)
        If p.IsWord("AS") OrElse p.Kind = TokKind.QIdent OrElse p.IsSym("(") OrElse p.IsWord("COLUMN") OrElse p.IsWord("TYPE") Then Return True
        If p.Kind = TokKind.Word AndAlso i >= 2 AndAlso (s(i - 2).IsSym(",") OrElse s(i - 2).IsSym("(") OrElse s(i - 2).IsWord("ADD")) Then Return True
        Return False
    End Function

    ''' <summary>Maps a type name (and its length) at position i; returns the next position.</summary>
    Private Function RewriteType(s As List(Of Tok), i As Integer) As Integer
        Dim t = s(i)
        Dim mapped As String = Nothing
        If Not TypeMap.TryGetValue(t.Text, mapped) Then mapped = t.Text.ToLowerInvariant()
        If i + 3 < s.Count AndAlso s(i + 1).IsSym("(") AndAlso s(i + 2).IsWord("MAX") AndAlso s(i + 3).IsSym(")") Then
            t.Out = If(mapped = "bytea", "bytea", "text")
            s(i + 1).Out = "" : s(i + 2).Out = "" : s(i + 3).Out = ""
            Return i + 4
        End If
        If (mapped = "bytea" OrElse mapped = "double precision" OrElse mapped.Contains("(")) AndAlso i + 1 < s.Count AndAlso s(i + 1).IsSym("(") Then
            ' varbinary(n), float(n), datetime2(n)... drop the length PostgreSQL would refuse or read otherwise
            Dim close = MatchParen(s, i + 1)
            For m = i + 1 To close : s(m).Out = "" : Next
            ' The length is dropped, unlike in SQL Server. float(1) to float(24) becomes double
            ' precision, although SQL Server stores those as 4-byte real. datetime2(n) gets
            ' PostgreSQL's default of six fractional digits. varbinary(n) has no length limit.
            t.Out = If(mapped.StartsWith("timestamp"), "timestamp", mapped)
            Return close + 1
        End If
        t.Out = mapped
        Return i + 1
    End Function

    Private Function GlobalVariable(u As String, ctx As TranslateContext) As String
        Select Case u
            Case "@@SPID" : Return "CAST(" & ctx.Spid & " AS smallint)"
            ' This gives the same value as SCOPE_IDENTITY. SQL Server's @@IDENTITY also reflects
            ' identity values made by triggers in other scopes.
            Case "@@IDENTITY" : Return ScopeIdentitySql(ctx)
            Case "@@ROWCOUNT" : Return CStr(ctx.RowCount)
            Case "@@TRANCOUNT" : Return CStr(ctx.TranCount)
            ' The text is fixed, whereas SQL Server reports its real build and platform.
            ' @@SERVERNAME is likewise fixed.
            Case "@@VERSION" : Return "('Microsoft SQL Server 2014 (stand-in on ' || version() || ')')"
            Case "@@SERVERNAME" : Return "'LOCALHOST'"
            ' This is always 0, whereas SQL Server gives the error number of the previous
            ' statement.
            Case "@@ERROR" : Return "0"
            ' Any other @@ name becomes NULL, though SQL Server has values for names such as
            ' @@LANGUAGE.
            Case Else : Return "NULL"
        End Select
    End Function

    Private Function ScopeIdentitySql(ctx As TranslateContext) As String
        If ctx.ScopeIdentity Is Nothing OrElse IsDBNull(ctx.ScopeIdentity) Then Return "CAST(NULL AS numeric(38,0))"
        Return "CAST(" & Convert.ToString(ctx.ScopeIdentity, Globalization.CultureInfo.InvariantCulture) & " AS numeric(38,0))"
    End Function

    ''' <summary>Rewrites a function call starting at i; returns the position after the name.</summary>
    Private Function RewriteFunction(s As List(Of Tok), i As Integer, ctx As TranslateContext, plan As StmtPlan) As Integer
        Dim t = s(i)
        Dim u = t.Up
        Dim open = i + 1
        Dim close = MatchParen(s, open)
        Dim mapped As String = Nothing
        Select Case u
            Case "COUNT"
                t.Out = "CAST(count"
                s(close).Out = ") AS int)"
            Case "SCOPE_IDENTITY"
                t.Out = ScopeIdentitySql(ctx)
                For m = open To close : s(m).Out = "" : Next
                Return close + 1
            Case "GETDATE", "CURRENT_TIMESTAMP"
                t.Out = "tds.getdate"
            Case "CONVERT", "TRY_CONVERT"
                ' CONVERT(type, expr[, style]) -> CAST(expr AS type)
                Dim depth = 0, firstComma = -1, secondComma = -1
                For m = open + 1 To close - 1
                    If s(m).IsSym("(") Then depth += 1
                    If s(m).IsSym(")") Then depth -= 1
                    If depth = 0 AndAlso s(m).IsSym(",") Then
                        If firstComma < 0 Then firstComma = m Else If secondComma < 0 Then secondComma = m
                    End If
                Next
                If firstComma > 0 Then
                    RewriteType(s, open + 1)
                    Dim typeText = String.Join("", s.Skip(open + 1).Take(firstComma - open - 1).Select(Function(x) If(x.Out, Emit({x}))))
                    For m = open + 1 To firstComma : s(m).Out = "" : Next
                    If secondComma > 0 Then
                        ' The style argument is dropped. SQL Server uses it to choose date, money
                        ' and binary text formats, so such conversions here use PostgreSQL's
                        ' default text forms.
                        For m = secondComma To close - 1 : s(m).Out = "" : Next
                    End If
                    ' TRY_CONVERT becomes a plain CAST, which raises an error on a failed
                    ' conversion. SQL Server returns NULL in that case.
                    t.Out = "CAST"
                    s(close).Out = " AS " & typeText & ")"
                    Return open + 1
                End If
            Case "CAST", "TRY_CAST"
                ' TRY_CAST also becomes CAST, so a failed conversion raises an error instead of
                ' giving NULL as in SQL Server.
                t.Out = "CAST"
            Case "BINARY_CHECKSUM", "CHECKSUM"
                ' This returns a hash of the arguments joined by '|', not SQL Server's checksum
                ' values. CHECKSUM and BINARY_CHECKSUM also give the same result here, while SQL
                ' Server's CHECKSUM follows collation and BINARY_CHECKSUM does not.
                t.Out = "hashtext"
                s(open).Out = "(concat_ws('|', "
                s(close).Out = "))"
                If close = open + 2 AndAlso s(open + 1).IsSym("*") Then
                    ' BINARY_CHECKSUM(*): the whole row of the (first) table
                    Dim fromIdx = s.FindIndex(close, Function(x) x.IsWord("FROM"))
                    Dim rowIdx = fromIdx + 1
                    While rowIdx > 0 AndAlso rowIdx < s.Count AndAlso s(rowIdx).IsSym("(") : rowIdx += 1 : End While
                    If fromIdx > 0 AndAlso rowIdx < s.Count Then
                        ' the row of the first table (its alias when it has one); a chain's text is on its first token
                        While rowIdx + 2 < s.Count AndAlso s(rowIdx + 1).IsSym(".") AndAlso s(rowIdx + 2).IsName
                            rowIdx += 2
                        End While
                        Dim rowRef = QuoteIdent(NameOf_(s(rowIdx)))
                        ' FROM table alias: the alias names the row
                        If rowIdx + 1 < s.Count AndAlso s(rowIdx + 1).IsWord("AS") AndAlso rowIdx + 2 < s.Count Then rowRef = QuoteIdent(NameOf_(s(rowIdx + 2)))
                        s(open + 1).Out = rowRef & "::text"
                    Else
                        s(open + 1).Out = "''"
                    End If
                End If
            Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                If s(open + 1).Kind = TokKind.Word Then s(open + 1).Out = QuoteLiteral(s(open + 1).Text.ToLowerInvariant())
                t.Out = "tds." & t.Text.ToLowerInvariant()
                ' DATENAME calls the same function as DATEPART. SQL Server's DATENAME returns
                ' text, such as the month name.
                If u = "DATENAME" Then t.Out = "tds.datepart"
            Case "LOG"
                ' T-SQL LOG(x) is the natural logarithm; LOG(x, b) has a base.
                Dim hasComma = s.Skip(open).Take(close - open).Any(Function(x) x.IsSym(","))
                t.Out = If(hasComma, "tds.logb", "ln")
            Case "IIF"
                t.Out = "tds.iif"
            Case "LEN", "CHARINDEX", "ISNUMERIC", "ROUND", "SPACE", "SQUARE", "YEAR", "MONTH", "DAY", "DB_ID", "DB_NAME", "OBJECT_ID",
                 "COLUMNPROPERTY", "SERVERPROPERTY", "IDENT_CURRENT"
                t.Out = "tds." & t.Text.ToLowerInvariant()
            Case Else
                If FuncMap.TryGetValue(u, mapped) Then t.Out = mapped
        End Select
        Return i + 1
    End Function

    ''' <summary>A name chain (db.schema.table.column etc.) as PostgreSQL names.</summary>
    Private Function ChainSql(parts As List(Of Tok), ctx As TranslateContext, isFunc As Boolean, plan As StmtPlan) As String
        Dim names = parts.Select(Function(p) If(p Is Nothing, "", NameOf_(p))).ToList()
        Dim lower = names.Select(Function(n) n.ToLowerInvariant()).ToList()
        ' linked server: [server].[db].[dbo].[t] where the server is this stand-in
        If lower.Count >= 4 AndAlso ctx.LinkedServers.Contains(lower(0)) Then
            names.RemoveAt(0) : lower.RemoveAt(0)
        End If
        Dim sysIdx = lower.IndexOf("sys")
        If lower(0) = "sys" Then
            Return String.Join(".", lower)
        End If
        Dim isIdx = lower.IndexOf("information_schema")
        If isIdx = 0 Then
            Return "tds_is." & String.Join(".", lower.Skip(1))
        ElseIf isIdx = 1 AndAlso lower.Count = 3 Then
            Return "tds_is." & lower(2) & "_of(" & QuoteLiteral(lower(0)) & ") AS " & lower(2)
        End If
        If lower.Count >= 2 AndAlso (lower(0) = "master" OrElse lower(0) = "msdb") AndAlso (lower(1) = "dbo" OrElse lower(1) = "") AndAlso lower.Count = 3 AndAlso SysTables.Contains(lower(2)) Then
            Return "sys." & lower(2)
        End If
        If lower.Count >= 2 AndAlso lower(0) = "dbo" Then
            names.RemoveAt(0) : lower.RemoveAt(0)
        ElseIf lower.Count >= 3 AndAlso (lower(1) = "dbo" OrElse lower(1) = "") Then
            ' db.dbo.table[.column] -> "db"."table"
            names.RemoveAt(1) : lower.RemoveAt(1)
            If SysTables.Contains(lower(1)) Then Return "sys." & lower(1)
        End If
        If lower.Count = 1 AndAlso SysTables.Contains(lower(0)) Then Return "sys." & lower(0)
        If isFunc AndAlso lower.Count = 1 Then Return lower(0)
        Return String.Join(".", lower.Select(Function(n) QuoteIdent(n)))
    End Function

    ''' <summary>A T-SQL LIKE pattern with [..] classes as a SIMILAR TO pattern.</summary>
    Public Function LikeToSimilar(p As String) As String
        Dim sb As New StringBuilder()
        Dim inClass = False
        For Each c In p
            If inClass Then
                sb.Append(c)
                If c = "]"c Then inClass = False
            ElseIf c = "["c Then
                sb.Append(c) : inClass = True
            ElseIf "|*+?{}()".IndexOf(c) >= 0 Then
                sb.Append("\"c).Append(c)
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

#End Region

End Module
