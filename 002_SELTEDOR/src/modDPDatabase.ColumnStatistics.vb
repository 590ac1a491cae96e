' Builds SQL aggregate statements for a single table column through the shared g_DBAccess object,
' in two forms. The plain functions check that the table name, column name and g_DBAccess are all
' present, build a complete SELECT, and run it for one scalar; if a check fails they return a
' fixed fallback without querying. The "_Clause" functions return only the aggregate expression,
' so a caller can put several statistics into one SELECT of its own. The counting functions can
' also restrict the count to a numbered row window by wrapping the table in a ROW_NUMBER subquery.
' A list function reads the distinct values of a column as normalised strings.
Imports NSDataManagers
Imports System.Math
Imports System.Globalization

Partial Module modDPDatabase

  '''<summary>
  ''' Gets the name of a computer given its database ID
  '''</summary>
  '''<param name="computerID">The database ID of the computer to get the name for</param>
  '''<param name="connection">A Database connection to use</param>
  '''<returns>The name of the computer</returns>
  Public Function Database_ComputerNameForComputerID(ByVal computerID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Dim record As clsDPComputer
    record = Database_ComputerForComputerID(computerID, connection)
    ' When no computer record comes back for the ID, a readable placeholder is built from the
    ' number itself, so ID 42 yields "Computer #42" instead of an empty name.
    If (record IsNot Nothing) Then
      Database_ComputerNameForComputerID = record.ReportString
    Else
      Database_ComputerNameForComputerID = "Computer #" & computerID
    End If
  End Function


  ''' <summary>
  ''' Escapes any closing bracket by doubling it, so the name stays one delimited identifier; for
  ''' example a]b becomes [a]]b].
  ''' </summary>
  Private Function BracketedName(ByVal name As String) As String
    Return "[" & Replace(name, "]", "]]") & "]"
  End Function

  ''' <summary>
  ''' Delegates to g_DBAccess when it exists. Without it, gotConnection is cleared and False is
  ''' returned, so callers see no open connection to release.
  ''' </summary>
  Public Function Database_CloseConnectionIfNeeded(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef gotConnection As Boolean, Optional ByVal allowErrorMessages As Boolean = True) As Boolean
    If (g_DBAccess IsNot Nothing) Then
      Database_CloseConnectionIfNeeded = g_DBAccess.CloseConnectionIfNeeded(connection, gotConnection, allowErrorMessages, False)
    Else
      gotConnection = False
      Database_CloseConnectionIfNeeded = False
    End If
  End Function

  ''' <summary>
  ''' Returns 0 when either name is empty or g_DBAccess is missing. For column Temp with a cast
  ''' type, the text becomes "SELECT AVG(CAST([Temp] AS &lt;type text&gt;)) AS AvgValue FROM
  ''' &lt;table&gt;". The cast changes the type the values are averaged in.
  ''' </summary>
  Public Function Database_ColumnStatistics_Average(ByVal tableName As String, ByVal columnName As String, Optional ByVal castType As clsDPDatabaseAccess.ColumnDataTypeEnum = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim query As String
    Database_ColumnStatistics_Average = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT AVG("
        If (castType <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) Then
          query = query & "CAST(" & BracketedName(columnName) & " AS " & clsDPDatabaseAccess.ColumnDataTypeEnumString(castType) & ")"
        Else
          query = query & BracketedName(columnName)
        End If
        ' The table name is appended exactly as passed, with no brackets. The caller must supply
        ' it already in the form the SQL needs.
        query = query & ") AS AvgValue FROM " & tableName
        Database_ColumnStatistics_Average = g_DBAccess.GetSingleValueAsDouble(query, connection, 0, 60, True, "AvgValue", False, False, "")
      End If
    End If
  End Function

  ''' <summary>
  ''' Produces the same AVG expression as the query form without a FROM part, for example
  ''' "AVG([Temp])". It returns an empty string when the column name is empty. It does not need
  ''' g_DBAccess.
  ''' </summary>
  Public Function Database_ColumnStatistics_Average_Clause(ByVal columnName As String, Optional ByVal castType As clsDPDatabaseAccess.ColumnDataTypeEnum = clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) As String
    Dim clause As String
    clause = ""
    If (columnName <> "") Then
      clause = "AVG("
      If (castType <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_unknown) Then
        clause = clause & "CAST(" & BracketedName(columnName) & " AS " & clsDPDatabaseAccess.ColumnDataTypeEnumString(castType) & ")"
      Else
        clause = clause & BracketedName(columnName)
      End If
      clause = clause & ")"
    End If
    Database_ColumnStatistics_Average_Clause = clause
  End Function

  ''' <summary>
  ''' Without a table, a column or g_DBAccess, the result is Double.MaxValue, not 0. A caller can
  ''' therefore tell a skipped query from a real maximum of zero.
  ''' </summary>
  Public Function Database_ColumnStatistics_Maximum(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim query As String
    Database_ColumnStatistics_Maximum = Double.MaxValue
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT MAX(" & BracketedName(columnName) & ") AS MaxValue FROM " & tableName
        Database_ColumnStatistics_Maximum = g_DBAccess.GetSingleValueAsDouble(query, connection, 0, 60, True, "Maximum", False, False, "")
      End If
    End If
  End Function
  ''' <summary>
  ''' Unlike the query form, builds the fragment unconditionally, with no check of the column name
  ''' or g_DBAccess.
  ''' </summary>
  Public Function Database_ColumnStatistics_Maximum_Clause(ByVal columnName As String) As String
    Database_ColumnStatistics_Maximum_Clause = "MAX(" & BracketedName(columnName) & ")"
  End Function


  ''' <summary>
  ''' Mirrors the maximum query, but the fallback is Double.MinValue when the inputs or g_DBAccess
  ''' are missing.
  ''' </summary>
  Public Function Database_ColumnStatistics_Minimum(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim query As String
    Database_ColumnStatistics_Minimum = Double.MinValue
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT MIN(" & BracketedName(columnName) & ") AS MinValue FROM " & tableName
        Database_ColumnStatistics_Minimum = g_DBAccess.GetSingleValueAsDouble(query, connection, 0, 60, True, "Minimum", False, False, "")
      End If
    End If
  End Function

  Public Function Database_ColumnStatistics_Minimum_Clause(ByVal columnName As String) As String
    Database_ColumnStatistics_Minimum_Clause = "MIN(" & BracketedName(columnName) & ")"
  End Function


  ''' <summary>
  ''' The column reference comes from ConstructColumnNameForQuery with the table name passed in, not
  ''' from BracketedName, so the reference can carry the table. The result is 0 when the query is
  ''' skipped.
  ''' </summary>
  Public Function Database_ColumnStatistics_NullCount(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
    Dim query As String
    Database_ColumnStatistics_NullCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(*) AS CountOfNulls FROM " & tableName & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", tableName, columnName, False) & " IS NULL)"
        Database_ColumnStatistics_NullCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "NullCount", False, False, False, "")
      End If
    End If
  End Function

  ''' <summary>
  ''' Counts nulls as a sum of 1s and 0s, not with a WHERE, so it can sit beside other aggregates in
  ''' one SELECT. For rows 5, NULL, NULL the sum is 2.
  ''' </summary>
  Public Function Database_ColumnStatistics_NullCount_Clause(ByVal columnName As String) As String
    Database_ColumnStatistics_NullCount_Clause = "SUM(CASE WHEN " & BracketedName(columnName) & " IS NULL " &
                                            "THEN 1 ELSE 0 END)"
  End Function


  ''' <summary>
  ''' Counts values strictly above the threshold when isMaximum is set and strictly below it
  ''' otherwise. A value equal to the threshold is never counted. lastRow = 0 (the default) counts
  ''' the whole table and ignores firstRow.
  ''' </summary>
  Public Function Database_ColumnStatistics_OutlierCount(ByVal tableName As String, ByVal columnName As String, ByVal threshold As Double, ByVal isMaximum As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0) As Long
    Dim query As String
    Database_ColumnStatistics_OutlierCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(*) AS CountOfOutliers"
        If (lastRow > 0) Then
          ' The subquery numbers rows with ORDER BY (SELECT NULL), so the numbering follows
          ' whatever order the engine returns. It exposes only ROWNUM and this one column, so the
          ' outer WHERE can refer to nothing else.
          query = query & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS ROWNUM, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " FROM " & g_DBAccess.ExplicitTableReference(tableName) & ") AS COUNTTAB"
        Else
          query = query & " FROM " & tableName
        End If
        If (isMaximum) Then
          ' The threshold is formatted by DatabaseValue_Double instead of concatenated directly,
          ' so the number reaches the SQL in the database's own literal form.
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " > " & g_DBAccess.DatabaseValue_Double(threshold) & ")"
        Else
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " < " & g_DBAccess.DatabaseValue_Double(threshold) & ")"
        End If
        ' The row filter is added with AND because a WHERE is already present. BETWEEN includes
        ' both ends, so firstRow 1 and lastRow 100 cover rows 1 through 100.
        If (lastRow > 0) Then
          query = query & " AND (ROWNUM BETWEEN " & firstRow & " AND " & lastRow & ")"
        End If
        Database_ColumnStatistics_OutlierCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "OutlierCount", False, False, False, "")
      End If
    End If
  End Function

  ''' <summary>
  ''' Returns an empty string when the column is empty or g_DBAccess is missing, because the
  ''' threshold has to be formatted through g_DBAccess. With threshold 10 and isMaximum True it
  ''' yields "SUM(CASE WHEN (&lt;col&gt; &gt; &lt;10&gt;) THEN 1 ELSE 0 END)".
  ''' </summary>
  Public Function Database_ColumnStatistics_OutlierCount_Clause(ByVal columnName As String, ByVal threshold As Double, ByVal isMaximum As Boolean) As String
    Database_ColumnStatistics_OutlierCount_Clause = ""
    If (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        Database_ColumnStatistics_OutlierCount_Clause = "SUM(CASE WHEN "
        If (isMaximum) Then
          Database_ColumnStatistics_OutlierCount_Clause = Database_ColumnStatistics_OutlierCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " > " & g_DBAccess.DatabaseValue_Double(threshold) & ")"
        Else
          Database_ColumnStatistics_OutlierCount_Clause = Database_ColumnStatistics_OutlierCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " < " & g_DBAccess.DatabaseValue_Double(threshold) & ")"
        End If
        Database_ColumnStatistics_OutlierCount_Clause = Database_ColumnStatistics_OutlierCount_Clause & " THEN 1 ELSE 0 END)"
      End If
    End If
  End Function


  ''' <summary>
  ''' Both bounds are always applied here. includeLow chooses &gt;= or &gt;, and includeHigh chooses
  ''' &lt;= or &lt;. With low 0, high 10, includeLow True and includeHigh False, the count covers 0
  ''' &lt;= value &lt; 10. Double.MinValue and Double.MaxValue are not treated specially, unlike in
  ''' the clause form.
  ''' </summary>
  Public Function Database_ColumnStatistics_RangeCount(ByVal tableName As String, ByVal columnName As String, ByVal lowValue As Double, ByVal highValue As Double, ByVal includeLow As Boolean, ByVal includeHigh As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0) As Long
    Dim query As String
    Database_ColumnStatistics_RangeCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(*) AS CountOfRange"
        If (lastRow > 0) Then
          query = query & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS ROWNUM, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " FROM " & g_DBAccess.ExplicitTableReference(tableName) & ") AS COUNTTAB"
        Else
          query = query & " FROM " & tableName
        End If
        ' The low bound opens the WHERE, so the high bound and the optional row window are both
        ' joined with AND.
        If (includeLow) Then
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " >= " & g_DBAccess.DatabaseValue_Double(lowValue) & ")"
        Else
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " > " & g_DBAccess.DatabaseValue_Double(lowValue) & ")"
        End If
        If (includeHigh) Then
          query = query & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " <= " & g_DBAccess.DatabaseValue_Double(highValue) & ")"
        Else
          query = query & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " < " & g_DBAccess.DatabaseValue_Double(highValue) & ")"
        End If
        If (lastRow > 0) Then
          query = query & " AND (ROWNUM BETWEEN " & firstRow & " AND " & lastRow & ")"
        End If
        Database_ColumnStatistics_RangeCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "RangeCount", False, False, False, "")
      End If
    End If
  End Function

  ''' <summary>
  ''' Double.MinValue and Double.MaxValue stand for an open bound, and that side of the test is left
  ''' out. With low = MinValue, high = 5 and includeHigh True, the result is "SUM(CASE WHEN
  ''' (&lt;col&gt; &lt;= &lt;5&gt;) THEN 1 ELSE 0 END)".
  ''' </summary>
  Public Function Database_ColumnStatistics_RangeCount_Clause(ByVal columnName As String, ByVal lowValue As Double, ByVal highValue As Double, ByVal includeLow As Boolean, ByVal includeHigh As Boolean) As String
    Database_ColumnStatistics_RangeCount_Clause = ""
    If (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        Database_ColumnStatistics_RangeCount_Clause = "SUM(CASE WHEN "
        If (lowValue <> Double.MinValue) Then
          If (includeLow) Then
            Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " >= " & g_DBAccess.DatabaseValue_Double(lowValue) & ")"
          Else
            Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " > " & g_DBAccess.DatabaseValue_Double(lowValue) & ")"
          End If
          ' AND is inserted only when a high bound will follow, so a clause with only a low bound
          ' does not end in a dangling AND.
          If (highValue <> Double.MaxValue) Then
            Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & " AND "
          End If
        End If
        If (highValue <> Double.MaxValue) Then
          If (includeHigh) Then
            Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " <= " & g_DBAccess.DatabaseValue_Double(highValue) & ")"
          Else
            Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " < " & g_DBAccess.DatabaseValue_Double(highValue) & ")"
          End If
        End If
        ' When both bounds are open, no comparison has been added yet. IS NOT NULL fills the CASE
        ' condition, so every non-null value is counted.
        If (lowValue = Double.MinValue) AndAlso (highValue = Double.MaxValue) Then
          Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " IS NOT NULL)"
        End If
        Database_ColumnStatistics_RangeCount_Clause = Database_ColumnStatistics_RangeCount_Clause & " THEN 1 ELSE 0 END)"
      End If
    End If
  End Function


  ''' <summary>
  ''' Uses the STDEV aggregate on the column and returns 0 when the query is skipped. That fallback
  ''' looks the same as a real deviation of zero.
  ''' </summary>
  Public Function Database_ColumnStatistics_StandardDeviation(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim query As String
    Database_ColumnStatistics_StandardDeviation = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT STDEV(" & BracketedName(columnName) & ") AS StDevValue FROM " & tableName
        Database_ColumnStatistics_StandardDeviation = g_DBAccess.GetSingleValueAsDouble(query, connection, 0, 60, True, "StDevValue", False, False, "")
      End If
    End If
  End Function

  Public Function Database_ColumnStatistics_StandardDeviation_Clause(ByVal columnName As String) As String
    Database_ColumnStatistics_StandardDeviation_Clause = "STDEV(" & BracketedName(columnName) & ")"
  End Function


  ''' <summary>
  ''' COUNT(DISTINCT ...) leaves out NULLs, so a column holding 1, 1, 2 and NULL counts 2. The
  ''' fallback when the query is skipped is 0.
  ''' </summary>
  Public Function Database_ColumnStatistics_UniqueValueCount(ByVal tableName As String, ByVal columnName As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
    Dim query As String
    Database_ColumnStatistics_UniqueValueCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(DISTINCT " & BracketedName(columnName) & ") AS CountOfUnique FROM " & tableName
        Database_ColumnStatistics_UniqueValueCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "UniqueCount", False, False, False, "")
      End If
    End If
  End Function

  Public Function Database_ColumnStatistics_UniqueValueCount_Clause(ByVal columnName As String) As String
    Database_ColumnStatistics_UniqueValueCount_Clause = "COUNT(DISTINCT " & BracketedName(columnName) & ")"
  End Function


  ''' <summary>
  ''' Returns the distinct values in ascending order, each as a string. An empty list comes back
  ''' when the names are empty, g_DBAccess is missing or no record set is returned. Unlike the other
  ''' queries, the table name is bracketed here too.
  ''' </summary>
  Public Function Database_ColumnStatistics_UniqueStringValues(ByVal tableName As String, ByVal columnName As String, Optional ByVal valueType As clsDPProjectColumn.ValueTypeEnum = clsDPProjectColumn.ValueTypeEnum.Unknown, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of String)
    Dim gotConnection As Boolean
    gotConnection = True
    Database_ColumnStatistics_UniqueStringValues = New List(Of String)
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        Dim query As String
        query = "SELECT DISTINCT " & BracketedName(columnName) & " FROM " & BracketedName(tableName) & " ORDER BY " & BracketedName(columnName)
        Dim recordSet As clsDPDataSetWrapper
        recordSet = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
        If (recordSet IsNot Nothing) Then
          Try
            Dim value As String
            ' gotConnection is set False by the outer Catch. Values added before a failure stay in
            ' the returned list.
            While Not (recordSet.EOF) AndAlso (gotConnection)
              ' The value is read once as a string, which is the result kept for Unknown and any
              ' other type not listed below.
              value = recordSet(columnName, False)
              Select Case valueType
                Case clsDPProjectColumn.ValueTypeEnum.BooleanValues
                  Dim boolValue As Boolean
                  ' Each conversion has its own Try, so a value that cannot be converted keeps the
                  ' raw string from above and the loop goes on.
                  Try
                    boolValue = recordSet(columnName, False)
                    value = g_DBAccess.DatabaseValue_Boolean(boolValue)
                  Catch ex As Exception
                  End Try

                Case clsDPProjectColumn.ValueTypeEnum.DoubleValues
                  Dim doubleValue As Double
                  Try
                    doubleValue = recordSet(columnName, False)
                    ' The invariant culture keeps the decimal separator fixed whatever the machine
                    ' culture, so 2.5 is always written "2.5".
                    value = doubleValue.ToString(CultureInfo.InvariantCulture)
                  Catch ex As Exception
                  End Try

                Case clsDPProjectColumn.ValueTypeEnum.IntegerValues
                  ' The variable is a 32-bit Integer despite its name. A stored value outside that
                  ' range fails the conversion and keeps its raw string.
                  Dim longValue As Integer
                  Try
                    longValue = recordSet(columnName, False)
                    value = longValue.ToString(CultureInfo.InvariantCulture)
                  Catch ex As Exception
                  End Try

                Case clsDPProjectColumn.ValueTypeEnum.DateValues
                  Dim dateValue As DateTime
                  Try
                    dateValue = recordSet(columnName, False)
                    ' Dates are written in the format from Format_Date_DBCompatible, so the
                    ' strings can go back into SQL text.
                    value = dateValue.ToString(g_DBAccess.Format_Date_DBCompatible(True), CultureInfo.InvariantCulture)
                  Catch ex As Exception
                  End Try
              End Select

              Database_ColumnStatistics_UniqueStringValues.Add(value)
              recordSet.MoveNext()
            End While

          Catch ex As Exception
            gotConnection = False
          Finally
            ' The Finally closes the record set whether the loop ends normally or by an exception.
            recordSet.Close()
            recordSet = Nothing
          End Try
        Else
          gotConnection = False
        End If
      End If
    End If
  End Function

  ''' <summary>
  ''' DatabaseValue_IsTrue and DatabaseValue_IsFalse are joined straight after the column name, so
  ''' they must supply the whole comparison, operator included. The row window works as in the
  ''' outlier count.
  ''' </summary>
  Public Function Database_ColumnStatistics_BooleanValueCount(ByVal tableName As String, ByVal columnName As String, ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0) As Long
    Dim query As String
    Database_ColumnStatistics_BooleanValueCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(*) AS CountOfValue"
        If (lastRow > 0) Then
          query = query & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS ROWNUM, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " FROM " & g_DBAccess.ExplicitTableReference(tableName) & ") AS COUNTTAB"
        Else
          query = query & " FROM " & tableName
        End If
        If (value) Then
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & g_DBAccess.DatabaseValue_IsTrue & ")"
        Else
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & g_DBAccess.DatabaseValue_IsFalse & ")"
        End If
        If (lastRow > 0) Then
          query = query & " AND (ROWNUM BETWEEN " & firstRow & " AND " & lastRow & ")"
        End If
        Database_ColumnStatistics_BooleanValueCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "BooleanCount", False, False, False, "")
      End If
    End If
  End Function

  ''' <summary>
  ''' Returns an empty string when the column is empty or g_DBAccess is missing, because the true or
  ''' false test text comes from g_DBAccess.
  ''' </summary>
  Public Function Database_ColumnStatistics_BooleanValueCount_Clause(ByVal columnName As String, ByVal value As Boolean) As String
    Database_ColumnStatistics_BooleanValueCount_Clause = ""
    If (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        Database_ColumnStatistics_BooleanValueCount_Clause = "SUM(CASE WHEN "
        If (value) Then
          Database_ColumnStatistics_BooleanValueCount_Clause = Database_ColumnStatistics_BooleanValueCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & g_DBAccess.DatabaseValue_IsTrue & ")"
        Else
          Database_ColumnStatistics_BooleanValueCount_Clause = Database_ColumnStatistics_BooleanValueCount_Clause & "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & g_DBAccess.DatabaseValue_IsFalse & ")"
        End If
        Database_ColumnStatistics_BooleanValueCount_Clause = Database_ColumnStatistics_BooleanValueCount_Clause & " THEN 1 ELSE 0 END)"
      End If
    End If
  End Function

  ''' <summary>
  ''' The value is compared by equality. Single quotes are doubled when it is quoted as text, so
  ''' O'Neil becomes 'O''Neil'. Counts are 0 when the query is skipped.
  ''' </summary>
  Public Function Database_ColumnStatistics_ValueCount(ByVal tableName As String, ByVal columnName As String, ByVal value As String, ByVal isString As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal firstRow As Integer = 1, Optional ByVal lastRow As Integer = 0) As Long
    Dim query As String
    Database_ColumnStatistics_ValueCount = 0
    If (tableName <> "") AndAlso (columnName <> "") Then
      If (g_DBAccess IsNot Nothing) Then
        query = "SELECT Count(*) AS CountOfValue"
        If (lastRow > 0) Then
          query = query & " FROM (SELECT ROW_NUMBER() OVER (ORDER BY (SELECT NULL)) AS ROWNUM, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " FROM " & g_DBAccess.ExplicitTableReference(tableName) & ") AS COUNTTAB"
        Else
          query = query & " FROM " & tableName
        End If
        If (isString) Then
          query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " = '" & Replace(value, "'", "''") & "')"
        Else
          Dim numericValue As Double
          ' A non-string value is put in unquoted only if it parses as an invariant float. The
          ' original text is inserted, not numericValue, so "1e3" stays 1e3. Since thousands
          ' separators are not allowed, "1,5" fails to parse and is compared as the quoted text
          ' '1,5'.
          If (Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, numericValue)) Then
            query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " = " & value & ")"
          Else
            query = query & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "", columnName, False) & " = '" & Replace(value, "'", "''") & "')"
          End If
        End If
        If (lastRow > 0) Then
          query = query & " AND (ROWNUM BETWEEN " & firstRow & " AND " & lastRow & ")"
        End If
        Database_ColumnStatistics_ValueCount = g_DBAccess.GetSingleValueAsLong(query, connection, -1, 60, True, "ColumnStats_ValueCount", False, False, False, "")
      End If
    End If
  End Function

End Module
