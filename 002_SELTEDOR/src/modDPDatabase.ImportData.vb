' Holds the database checks and the import steps for external data sources, all run through the
' shared g_DBAccess object. Each Database_Have… function asks a class for a query string and
' reports whether running it returns any row. It gives False when the string is empty or there is
' no database access. The import functions take a clsDPExternalDataSource and work on its column
' list (m_ColumnList) and its table names. Each uses a flag that starts True and is cleared on any
' failure, then records the outcome on the entry through SetState. HandleTextNullConversion reads
' from the table named by LocalDataTableName(True) and creates the one named by
' LocalDataTableName() from it.
Imports System.Reflection

Partial Module modDPDatabase

    ''' <summary>
    ''' The query is built from the database server's time, not the local clock. This requires
    ''' g_DBAccess up front, so with no database access the result is False before any query string
    ''' is built.
    ''' </summary>
    Public Function Database_HaveActiveProcessingComputers(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim sqlString As String
        If g_DBAccess Is Nothing Then Return result
        sqlString = clsDPComputer.QueryStringForActiveProcessingComputers( _
          g_DBAccess.GetDatabaseTime(connection))
        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Unlike the time-based checks, this one builds its query from the maximum processor count and
    ''' the throttling flag without touching the database. g_DBAccess is only checked just before
    ''' the query runs.
    ''' </summary>
    Public Function Database_HaveBetterActiveProcessor(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim sqlString As String

        sqlString = clsDPComputer.QueryStringForBetterActiveProcessor(Engine_NumberOfProcessors_Maximum(), Engine_ThrottlingNeeded())

        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If

        Return result

    End Function

    ''' <summary>
    ''' Like the active-computer check, this passes the database's current time to the query builder
    ''' and returns False early when g_DBAccess is absent.
    ''' </summary>
    Public Function Database_HaveDelinquentDataCleaning(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim sqlString As String
        If g_DBAccess Is Nothing Then Return result
        sqlString = clsDPProjectDataTable.QueryStringForDelinquent(g_DBAccess.GetDatabaseTime(connection))

        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If
        Return result
    End Function

    Public Function Database_HaveAdjustedExperiments(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim sqlString As String
        sqlString = clsDPExperiment.QueryStringForHaveAdjustedExperiments
        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns True when the licensed-computers query yields at least one row. It reports through
    ''' General_GenerateFailMessage before returning.
    ''' </summary>
    Public Function Database_HaveLicensedComputers( _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim failFlag As Boolean = True
        Dim result As Boolean = False
        Dim sqlString As String

        sqlString = clsDPComputer.QueryStringForLicensedComputers()
        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If

        General_GenerateFailMessage(failFlag, MethodBase.GetCurrentMethod, "")
        Return result

    End Function

    ''' <summary>
    ''' activeDisplaysOnly is passed straight to the query builder to narrow which online computers
    ''' count.
    ''' </summary>
    Public Function Database_HaveOnlineComputers( _
      Optional ByVal activeDisplaysOnly As Boolean = False, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim result As Boolean = False
        Dim sqlString As String

        sqlString = clsDPComputer.QueryStringForOnlineComputers(activeDisplaysOnly)

        If sqlString <> "" Then
            If g_DBAccess IsNot Nothing Then
                result = g_DBAccess.QueryHasData(sqlString, connection)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Prepares the import table column by column and records TableCreated or TableCreationFailed
    ''' on the entry. If recording TableCreated fails, the result becomes a failure. A failure to
    ''' record TableCreationFailed only extends the message.
    ''' </summary>
    Public Function Database_ImportData_CreateTable( _
      ByRef dataSourceEntry As clsDPExternalDataSource, _
      Optional ByVal forTempTable As Boolean = False, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
      Optional ByRef errorMessage As String = "") As Boolean

        Dim failFlag As Boolean = True
        errorMessage = ""

        ' The checks run in this order, and the first one that fails sets the message.
        ' EnsureColumnNamesUnique runs only after the table name and column count pass.
        If dataSourceEntry.LocalDataTableName() = "" Then
            failFlag = False
            errorMessage = "Table name not set."
        ElseIf dataSourceEntry.m_ColumnList.Count = 0 Then
            failFlag = False
            errorMessage = "No columns defined."
        ElseIf dataSourceEntry.EnsureColumnNamesUnique = False Then
            failFlag = False
            errorMessage = "Failed to make column names unique."
        Else
            If g_DBAccess IsNot Nothing Then
                For Each column As clsDPExternalDataSource.Import_Column In dataSourceEntry.m_ColumnList
                    ' ColumnExists is given the column's import type and width for the temp or
                    ' final table, depending on forTempTable. A False from it ends the whole loop,
                    ' leaving errorMessage as ColumnExists filled it.
                    If g_DBAccess.ColumnExists(dataSourceEntry.LocalDataTableName(forTempTable), column.m_Name, _
                       connection, True, column.ImportType(forTempTable), column.ImportWidth, "", errorMessage, False, False, False) Then
                        ' column is now set up
                    Else
                        failFlag = False
                        ' Jumps past the remaining columns, so columns after the failing one are
                        ' not processed.
                        GoTo Done
                    End If
                Next
            Else
                failFlag = False
                errorMessage = "Database not available."
            End If
        End If
Done:

        If failFlag Then
            If dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.TableCreated, connection) Then
                ' state set
            Else
                failFlag = False
                errorMessage = "Could not set state to TableCreated."
            End If
        Else
            If dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.TableCreationFailed, connection) Then
                ' state set
            Else
                ' Appended to any earlier message; the result stays a failure.
                errorMessage &= " Couldnot set state to TableCreationFailed."
            End If
        End If
        General_GenerateFailMessage(failFlag, MethodBase.GetCurrentMethod(), errorMessage)
        Return failFlag

    End Function

    ''' <summary>
    ''' Always targets the non-temp table name and returns False when there is no database access.
    ''' </summary>
    Public Function Database_ImportData_DeleteTable( _
      ByRef dataSourceEntry As clsDPExternalDataSource, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        If g_DBAccess IsNot Nothing Then
            Return g_DBAccess.DeleteTable(dataSourceEntry.LocalDataTableName, connection)
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Doubles every closing bracket so the name can sit inside [ ] in SQL Server, e.g. "a]b"
    ''' becomes "a]]b" and is then written as [a]]b].
    ''' </summary>
    Private Function Database_ImportData_EscapeIdentifier(ByVal name As String) As String
        Return Replace(name, "]", "]]")
    End Function

    ''' <summary>
    ''' Builds the typed table from the text staging table in two passes. Pass one promotes integer
    ''' columns to float when needed. Pass two copies every column with SELECT … INTO, casting
    ''' numeric columns. Example: an int column holding "3", "2.5" and "n/a" becomes float because
    ''' of "2.5", and "n/a" ends up NULL.
    ''' </summary>
    Public Function Database_ImportData_HandleTextNullConversion(ByRef dataSourceEntry As clsDPExternalDataSource, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
      Optional ByVal threadController As clsDPThreadController = Nothing, _
      Optional ByRef importProgess As Double = 0.0#, _
      Optional ByRef statusMessage As String = "", _
      Optional ByRef errorMessage As String = "") As Boolean

        Dim failFlag As Boolean = True
        errorMessage = ""
        statusMessage = ""

        Dim wasOpen As Boolean = False
        ' wasOpen records whether the connection was already open, so the Finally block closes
        ' only a connection this call opened.
        If Database_OpenConnectionIfNeeded(connection, wasOpen) Then
            Try

                For Each column As clsDPExternalDataSource.Import_Column In dataSourceEntry.m_ColumnList
                    If column.IsInteger Then
                        Dim columnName As String = Database_ImportData_EscapeIdentifier(column.m_Name)
                        ' The LIKE pattern matches values containing any character other than
                        ' minus, plus, space or a digit. Paired with ISNUMERIC = 1, it finds
                        ' values such as "2.5" or "1E3" that SQL Server accepts as numbers but an
                        ' int cast would reject. TOP 1 is enough because one such row decides the
                        ' type.
                        Dim sqlToTestForFloat As String = "SELECT TOP 1 [" & columnName & "] FROM [" & Database_ImportData_EscapeIdentifier(dataSourceEntry.LocalDataTableName(True)) & "]"
                        sqlToTestForFloat &= " WHERE ([" & columnName & "] LIKE '%[^-+ 0-9]%')"
                        sqlToTestForFloat &= " AND (ISNUMERIC([" & columnName & "]) = 1)"
                        If g_DBAccess.QueryHasData(sqlToTestForFloat, connection) Then
                            ' The type change is made on the in-memory column, so the CAST built
                            ' in the second pass uses float for this column.
                            column.m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                        End If
                    End If
                Next

                Dim sql As String = "SELECT "
                Dim isFirst As Boolean = True
                For Each column As clsDPExternalDataSource.Import_Column In dataSourceEntry.m_ColumnList
                    Dim columnName As String = Database_ImportData_EscapeIdentifier(column.m_Name)
                    If isFirst = False Then
                        sql &= ", "
                    End If
                    ' Wrapping the CAST in CASE ISNUMERIC turns non-numeric text into NULL instead
                    ' of letting one bad value make the whole statement fail. The AS alias keeps
                    ' the original column name in the new table.
                    If column.IsNumeric Then
                        sql &= "CASE ISNUMERIC([" & columnName & "]) WHEN 1 THEN CAST([" & columnName & "] AS " & _
                          clsDPDatabaseAccess.ColumnDataTypeEnumString(column.m_Type) & ") ELSE NULL END AS [" & columnName & "]"
                    Else
                        sql &= "[" & columnName & "]"
                    End If
                    isFirst = False
                Next
                ' SELECT … INTO creates the destination table itself, so the statement fails if a
                ' table with that name already exists.
                sql &= " INTO [" & Database_ImportData_EscapeIdentifier(dataSourceEntry.LocalDataTableName()) & "]"
                sql &= " FROM [" & Database_ImportData_EscapeIdentifier(dataSourceEntry.LocalDataTableName(True)) & "]"

                If g_DBAccess.ExecuteSQL(sql, errorMessage, Nothing, True, 5 * 60, False, False) Then
                Else
                    failFlag = False
                End If

            Catch ex As Exception
                failFlag = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
            Finally
                ' A close failure turns the result into a failure but keeps any earlier, more
                ' specific error message.
                If Database_CloseConnectionIfNeeded(connection, wasOpen) = False Then
                    failFlag = False
                    If errorMessage = "" Then
                        errorMessage = "Could not close connection."
                    End If
                Else
                    ' Close OK
                End If
            End Try

        Else
            ' Connection open fail
            failFlag = False
            errorMessage = "Could not open connection."
        End If

        ' A pending stop request is passed to the fail-message helper as True, the same value a
        ' success passes.
        General_GenerateFailMessage(failFlag OrElse ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)), MethodBase.GetCurrentMethod(), errorMessage)

        Return failFlag

    End Function

    ''' <summary>
    ''' Appends one table row per array row from NonDatabase_FirstRow to the last row, matching
    ''' array columns to m_ColumnList by position. Values are written in bulk batches, and
    ''' DataImported or DataImportFailed is recorded at the end. encounteredFormatChange comes only
    ''' from the per-value helper.
    ''' </summary>
    Public Function Database_ImportData_ImportArrayToTable(ByRef dataSourceEntry As clsDPExternalDataSource, _
      valueArray As Object(,), _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
      Optional ByVal threadController As clsDPThreadController = Nothing, _
      Optional ByRef importProgess As Double = 0.0#, _
      Optional ByRef errorMessage As String = "", _
      Optional ByRef encounteredFormatChange As Boolean = False) As Boolean

        Dim sql As String
        Dim dataSet As clsDPDataSetWrapper
        Dim failFlag As Boolean = True
        errorMessage = ""
        encounteredFormatChange = False

        Dim wasOpen As Boolean = False
        If Database_OpenConnectionIfNeeded(connection, wasOpen) Then
            Try
                sql = "SELECT * FROM " & dataSourceEntry.LocalDataTableName
                dataSet = g_DBAccess.GetDataSetWrapper(sql, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly, 30, True)

                ' The first dimension of valueArray is the row index, so offset is used directly
                ' as an array row number.
                Dim offset As Integer = dataSourceEntry.NonDatabase_FirstRow
                If dataSet IsNot Nothing Then
                    Try
                        importProgess = 0.0#

                        ' Rows are sent in batches of 1000. The AfterBulkChange update after the
                        ' loop writes out whatever remains of the last batch.
                        dataSet.BulkChangeRowsPerUpdate = 1000

                        Dim lastRowIndex As Integer = 0
                        ' A LastRow of 0 means "up to the array's upper bound". A larger explicit
                        ' value than the bound clears failFlag before the loop, so no rows are
                        ' added.
                        If dataSourceEntry.NonDatabase_LastRow <> 0 Then
                            lastRowIndex = dataSourceEntry.NonDatabase_LastRow
                            If lastRowIndex > UBound(valueArray, 1) Then
                                failFlag = False
                                errorMessage = "Last row is " & lastRowIndex & ", array upper bound is " & UBound(valueArray, 1)
                            End If
                        Else
                            lastRowIndex = UBound(valueArray, 1)
                        End If

                        ' Stops at the last row, at the first failed value, or when a stop is
                        ' requested. Rows already added are still flushed by the update after the
                        ' loop.
                        Do While offset <= lastRowIndex AndAlso failFlag AndAlso ((threadController Is Nothing) OrElse (threadController.StopRequested = False))
                            dataSet.AddNew()
                            For columnIndex As Integer = LBound(valueArray, 2) To UBound(valueArray, 2)
                                ' Array columns beyond the column list are skipped. Array column c
                                ' maps to list item c - LBound(valueArray, 2), so LBound 1 with c
                                ' = 3 uses item 2.
                                If columnIndex - LBound(valueArray, 2) < dataSourceEntry.m_ColumnList.Count Then
                                    Dim columnName As String = dataSourceEntry.m_ColumnList.Item(columnIndex - LBound(valueArray, 2)).m_Name
                                    Dim columnType As clsDPDatabaseAccess.ColumnDataTypeEnum = dataSourceEntry.m_ColumnList.Item(columnIndex - LBound(valueArray, 2)).m_Type
                                    Dim columnMaxWidth As Integer = dataSourceEntry.m_ColumnList.Item(columnIndex - LBound(valueArray, 2)).m_MaxWidth
                                    Dim value As Object = valueArray(offset, columnIndex)
                                    ' Nothing is stored as DBNull without any type conversion.
                                    If value Is Nothing Then
                                        dataSet.Value(columnName) = DBNull.Value
                                    Else
                                        Try
                                            Dim conversionError As Boolean = False
                                            ' Bit, varchar and nvarchar always go to the helper.
                                            ' Datetime, int and float try a direct conversion
                                            ' first and fall back to the helper only on error.
                                            Select Case columnType
                                                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
                                                    conversionError = True
                                                ' If parsing as a date fails, the value is read as
                                                ' an OLE Automation serial, where the whole part
                                                ' counts days and the fraction gives the time of
                                                ' day.
                                                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                                                    Dim datetimeError As Boolean = False
                                                    Try
                                                        dataSet.Value(columnName) = Convert.ToDateTime(value)
                                                    Catch ex As Exception
                                                        datetimeError = True
                                                    End Try
                                                    If datetimeError Then
                                                        Try
                                                            Dim oaValue As Double
                                                            oaValue = Convert.ToDouble(value)
                                                            dataSet.Value(columnName) = DateTime.FromOADate(oaValue)
                                                        Catch ex As Exception
                                                            conversionError = True
                                                        End Try
                                                    End If
                                                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
                                                    Try
                                                        ' Convert.ToInt32 rounds a Double to the nearest
                                                        ' even integer, so 2.5 stores 2 and 3.5 stores 4. A
                                                        ' string such as "2.5" throws instead and goes to
                                                        ' the helper.
                                                        Dim newValue As Integer = Convert.ToInt32(value)
                                                        dataSet.Value(columnName) = newValue
                                                    Catch ex As Exception
                                                        conversionError = True
                                                    End Try
                                                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                                                    Try
                                                        Dim newValue As Double = Convert.ToDouble(value)
                                                        dataSet.Value(columnName) = newValue
                                                    Catch ex As Exception
                                                        conversionError = True
                                                    End Try
                                                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar, _
                                                    clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                                                    conversionError = True
                                            End Select

                                            If conversionError Then
                                                ' The helper receives the zero-based column list
                                                ' index. When it fails, its message is prefixed with
                                                ' the array row, e.g. "Row #12: …".
                                                If Database_ImportData_ImportObjectValueToDataWrapper(value, dataSet, dataSourceEntry, columnIndex - LBound(valueArray, 2), errorMessage, encounteredFormatChange, connection) Then
                                                    ' success
                                                Else
                                                    failFlag = False
                                                    errorMessage = "Row #" & offset & ": " & errorMessage
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' Any exception from conversion or the helper blanks
                                            ' this cell and ends the import after the current row.
                                            dataSet.Value(columnName) = DBNull.Value
                                            failFlag = False
                                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "conversion of " & value.ToString)
                                        End Try
                                    End If
                                End If
                            Next
                            ' Each row is handed to the bulk change here. Writing happens every
                            ' BulkChangeRowsPerUpdate rows and in the final update.
                            dataSet.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange)
                            dataSet.MoveNext()
                            ' Progress is (offset - first) / (last - first): first 1, last 101,
                            ' offset 51 gives 0.5. When first equals last, 1.0 is used, which
                            ' avoids dividing by zero.
                            importProgess = If(lastRowIndex = dataSourceEntry.NonDatabase_FirstRow, 1.0#, (offset - dataSourceEntry.NonDatabase_FirstRow) / (lastRowIndex - dataSourceEntry.NonDatabase_FirstRow))
                            offset += 1
                        Loop

                        dataSet.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange)

                    Catch ex As Exception
                        failFlag = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "outer")
                    Finally
                        ' The data set is closed whether the loop finished, failed or threw.
                        dataSet.Close()
                        dataSet = Nothing
                    End Try
                Else
                    ' fail
                    failFlag = False
                    errorMessage = "Could not open table '" & dataSourceEntry.LocalDataTableName & "'."
                End If

                ' A stop request replaces any earlier message with "Stop requested." and marks the
                ' import failed, even if every row was already written.
                If (threadController IsNot Nothing) AndAlso (threadController.StopRequested) Then
                    failFlag = False
                    errorMessage = "Stop requested."
                Else
                    ' OK
                End If

            Catch ex As Exception
                failFlag = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
            Finally
                If Database_CloseConnectionIfNeeded(connection, wasOpen) = False Then
                    failFlag = False
                    If errorMessage = "" Then
                        errorMessage = "Could not close connection."
                    End If
                Else
                    ' Close OK
                End If
            End Try
        Else
            ' open fail 
            failFlag = False
            errorMessage = "Could not open connection."
        End If

        ' Only a fully successful import is recorded as DataImported. If that state cannot be
        ' saved, the result becomes a failure.
        If failFlag Then
            ' success 
            If dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImported, connection) Then
                ' okay
            Else
                failFlag = False
                errorMessage = "Could not set state to DataImported."
            End If
        Else
            ' failed
            If dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImportFailed, connection) Then
                ' OK
            Else
                ' Appended to the existing message; the result stays a failure.
                errorMessage &= " Could not set state to DataImportFailed."
            End If
        End If

        ' As in the conversion step, a stop request is passed to the fail-message helper as True,
        ' the same as success.
        General_GenerateFailMessage(failFlag OrElse ((threadController IsNot Nothing) AndAlso (threadController.StopRequested)), MethodBase.GetCurrentMethod(), errorMessage)

        Return failFlag
    End Function

End Module
