' Loads a delimited text file into the local table of an external data source in one of two ways:
' the database server runs a BULK INSERT on the file, or the client reads the file line by line
' and writes each field through a data set wrapper. Both routines open a connection only when the
' caller passed none, close it in Finally, honour the thread controller's stop request, and record
' the outcome as the DataImported or DataImportFailed state. In the line-by-line path, each field
' goes to the string converter, which uses the null and boolean word tests at the end to turn text
' into bit, datetime, int, float or string values. When a value does not fit its column type, the
' converter changes that column's type in the data source's column list and raises a format-change
' flag, which ends the read loop and leaves the state unset.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Partial Friend Module modDPDatabase


    ''' <summary>
    ''' Import the file or folder to the table using the Bulk Insert SQL command.
    ''' </summary>
    ''' <param name="dataSourceEntry">The entry for the data source.</param>
    ''' <param name="connection">The connection to the database.</param>
    ''' <param name="errorMessage">A description of the error, if a problem occurs.</param>
    ''' <returns>True if the bulk insert succeeded.</returns>
    Public Function Database_ImportData_ImportFileToTable_BulkToTemp(ByRef dataSourceEntry As clsDPExternalDataSource,
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
                                    Optional threadController As clsDPThreadController = Nothing,
                                      Optional ByRef importProgess As Double = 0,
                                    Optional ByRef errorMessage As String = "") As Boolean

        ' returnValue starts True and each failing step clears it; it decides both the final state
        ' and whether a fail message is produced.
        Dim returnValue As Boolean
        returnValue = True
        errorMessage = ""

        ' myConnection becomes True only if Database_OpenConnectionIfNeeded opened a connection
        ' here, so the Finally block closes only a connection this routine owns and leaves a
        ' caller's connection open.
        Dim myConnection As Boolean = False

        If Database_OpenConnectionIfNeeded(connection, myConnection, True, True, "", 0) Then


            Try

                Dim sourceFilePath As String
                ' A temporary file name, when set, takes precedence over the configured source
                ' path.
                If dataSourceEntry.TemporaryFileName <> "" Then
                    sourceFilePath = dataSourceEntry.TemporaryFileName
                Else
                    sourceFilePath = dataSourceEntry.NonDatabase_SourceFilePath
                End If

                Dim myFileWasTemporarilyCopied As Boolean
                myFileWasTemporarilyCopied = False
                Dim bulkInsertFilePath As String
                bulkInsertFilePath = sourceFilePath
                If dataSourceEntry.TemporaryFileName <> "" Then bulkInsertFilePath = dataSourceEntry.TemporaryFileName

                ' BULK INSERT opens the path on the database server, not on this machine. The file
                ' is copied into the shared import directory only if all of these hold: this
                ' machine is not the server, the file is not already on the server's computer, a
                ' shared directory is configured, the file is not already in it, and that folder
                ' exists.
                If FileSystem_GetComputerName() <> g_DBAccess.ServerComputer _
                    AndAlso FileSystem_ComputerNameOfPath(bulkInsertFilePath) <> g_DBAccess.ServerComputer _
                    AndAlso g_DBAccess.ImportSharedDirectory(Nothing) <> "" _
                    AndAlso FileSystem_ExtractFilePathFromFileName(bulkInsertFilePath) <> g_DBAccess.ImportSharedDirectory(Nothing) _
                    AndAlso FileSystem_FolderExists(g_DBAccess.ImportSharedDirectory(Nothing), False, False, 10, 1.0F, True) Then

                    Dim copyPath As String
                    copyPath = g_DBAccess.ImportSharedDirectory(Nothing)
                    ' A trailing backslash is added when missing, so the copy target is the shared
                    ' directory followed by the file's name. The directory is known to be
                    ' non-empty from the test above, so Substring cannot start at a negative
                    ' index.
                    If copyPath.Substring(copyPath.Length - 1) <> "\" Then copyPath &= "\"
                    copyPath &= FileSystem_ExtractFileNameFromFilePath(bulkInsertFilePath, False)

                    If copyPath <> bulkInsertFilePath Then

                        Dim okay As Boolean
                        okay = True

                        Dim errorMessageLocal As String
                        errorMessageLocal = ""

                        ' A file already in the shared directory under the same name is removed
                        ' first. If that removal fails, the copy is skipped and the original path
                        ' is kept.
                        If FileSystem_FileExists(copyPath, False, 10, 1.0F, True) Then
                            If Not FileSystem_RemoveFile(copyPath, errorMessageLocal, False) Then
                                okay = False
                            End If
                        End If

                        If okay Then
                            errorMessageLocal = ""
                            ' Only a successful copy switches the bulk path and marks the copy for
                            ' deletion afterwards. A failed copy is silent and leaves the decision
                            ' to the visibility test below.
                            If FileSystem_CopyFile(bulkInsertFilePath, copyPath, errorMessageLocal, False, 10, 1.0F, False, False) Then
                                bulkInsertFilePath = copyPath
                                myFileWasTemporarilyCopied = True
                            End If
                        End If
                    End If
                End If

                Dim sourceFileIsReadableByServer As Boolean
                sourceFileIsReadableByServer = False

                ' The server is taken to be able to read the file only if it was copied to the
                ' shared directory, lies on the server's computer, or the source type is
                ' NetworkFile. Otherwise no SQL runs and the import fails with "not visible".
                If myFileWasTemporarilyCopied _
                    OrElse FileSystem_ComputerNameOfPath(bulkInsertFilePath) = g_DBAccess.ServerComputer _
                    OrElse dataSourceEntry.Type = clsDPExternalDataSource.ExternalDataSourceTypeEnum.NetworkFile Then

                    Dim sqlDateFormat As String
                    ' can specify a date style in case we are bulk inserting a date from and unrecognized representation, e.g. 19990528 -> 28 May 1999
                    If dataSourceEntry.HasDateColumn Then
                        ' SET DATEFORMAT applies to the database session, so it is sent on the
                        ' same connection as the BULK INSERT that follows; if it fails, the error
                        ' is only logged and the insert still runs.
                        sqlDateFormat = dataSourceEntry.TextFile_SQLDateFormat
                        If sqlDateFormat <> "" Then
                            Dim mySQL_set As String
                            mySQL_set = "SET DATEFORMAT " & sqlDateFormat

                            Dim dummyErrorMessageSet As String
                            dummyErrorMessageSet = ""
                            If Not g_DBAccess.ExecuteSQL(mySQL_set, dummyErrorMessageSet, connection, True, 30, False, False, 0) Then
                                General_GenerateMessage(mySQL_set & " failed: " & dummyErrorMessageSet, clsDPMessage.MessageSeverity.Severity_Debug_Error, connection)
                            End If
                        Else
                            ' With no SQL date format available, only a debug message is logged,
                            ' and the insert relies on the server's current date settings.
                            General_GenerateMessage("Could not determine SQL date format for " & dataSourceEntry.TextFile_DateFormat, clsDPMessage.MessageSeverity.Severity_Debug_Error, connection)
                        End If
                    End If

                    '' do the actual bulk insert
                    Dim mySQL As String

                    ' Single quotes in the path, separator and terminator are doubled so that each
                    ' stays inside its T-SQL string literal. For example, a path such as
                    ' C:\O'Neil\a.txt becomes 'C:\O''Neil\a.txt'.
                    mySQL = "BULK INSERT " & dataSourceEntry.LocalDataTableName(True) & " FROM '" & Replace(bulkInsertFilePath, "'", "''") & "' WITH ( FIELDTERMINATOR = '" & Replace(dataSourceEntry.TextFile_ColumnSeparator, "'", "''") & "',"
                    ' When no row terminator is configured, the clause is omitted and the server's
                    ' default terminator applies.
                    If dataSourceEntry.TextFile_RowTerminator <> "" Then
                        mySQL &= " ROWTERMINATOR = '" & Replace(dataSourceEntry.TextFile_RowTerminator, "'", "''") & "',"
                    End If
                    ' The row limits come straight from the entry; FirstRow 2 with LastRow 101
                    ' loads file rows 2 through 101. In BULK INSERT, a LASTROW of 0 means "up to
                    ' the end of the file".
                    mySQL &= " FIRSTROW = " & dataSourceEntry.NonDatabase_FirstRow & ", LASTROW = " & dataSourceEntry.NonDatabase_LastRow & ");"
                    Dim myErrorMessageBulk As String
                    myErrorMessageBulk = ""

                    If g_DBAccess.ExecuteSQL(mySQL, myErrorMessageBulk, connection, True, 0, False, False, 0) Then
                        sourceFileIsReadableByServer = returnValue
                    Else
                        returnValue = False
                        ' The server's own error text is kept after the prefix so the caller sees
                        ' why the insert failed.
                        errorMessage = "Bulk insert failed: " & myErrorMessageBulk
                    End If
                Else
                    returnValue = False
                    errorMessage = "File not visible to server for bulk insert."
                End If

                ' The temporary copy in the shared directory is deleted whether or not the insert
                ' succeeded; any error from the deletion is ignored.
                If myFileWasTemporarilyCopied Then
                    Dim dummyErrorMessage As String
                    dummyErrorMessage = ""
                    FileSystem_RemoveFile(bulkInsertFilePath, dummyErrorMessage, False)
                End If

                ' A stop request turns even a completed insert into a failure, so the state below
                ' becomes DataImportFailed.
                If Not threadController Is Nothing AndAlso threadController.StopRequested(False) Then
                    returnValue = False
                    errorMessage = "Stop requested."
                End If

            Catch ex As Exception
                returnValue = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
            Finally
                ' This runs even after an exception. A failure to close turns success into failure
                ' but does not replace an earlier, more specific message.
                If Not Database_CloseConnectionIfNeeded(connection, myConnection, True) Then
                    returnValue = False
                    If errorMessage = "" Then errorMessage = "Could not close connection."
                End If
            End Try
        Else
            returnValue = False
            errorMessage = "Could not open connection."
        End If

        ' The state is written on every path, including a failed open, so the data source always
        ' records the outcome of this attempt.
        If returnValue Then
            If Not dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImported, connection) Then
                returnValue = False
                errorMessage = "Could not set state to DataImported."
            End If
        Else
            If Not dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImportFailed, connection) Then
                ' The state error is appended rather than assigned, so the original reason for the
                ' failure is kept.
                errorMessage &= " Could not set state to DataImportFailed."
            End If
        End If

        ' The condition passed is success or a pending stop request, together with the collected
        ' error message.
        General_GenerateFailMessage(returnValue OrElse (Not threadController Is Nothing AndAlso threadController.StopRequested(False)), System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage, "")
        Return returnValue

    End Function


    ''' <summary>
    ''' Given a file path or a folder path specified in the dataSourceEntry, this routine opens the file and inserts the data directly into the
    ''' table (i.e. m_LocalDataTableName), line by line.
    ''' </summary>
    ''' <param name="dataSourceEntry">The entry for the data source.</param>
    ''' <param name="connection">The connection to the database.</param>
    ''' <param name="errorMessage">A description of the error, if a problem occurs.</param>
    ''' <returns>Whether the data loading completed successfully (true) or not (false).</returns>
    Public Function Database_ImportData_ImportFileToTable_LineByLine(ByRef dataSourceEntry As clsDPExternalDataSource,
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
                                    Optional threadController As clsDPThreadController = Nothing,
                                      Optional ByRef importProgess As Double = 0,
                                    Optional ByRef errorMessage As String = "",
                              Optional ByRef encounteredFormatChange As Boolean = False) As Boolean
        Dim returnValue As Boolean
        returnValue = True
        errorMessage = ""
        ' The flag is reset so that the caller sees only the type changes made during this run.
        encounteredFormatChange = False

        Dim myConnection As Boolean
        myConnection = False

        If Database_OpenConnectionIfNeeded(connection, myConnection, True, True, "", 0) Then
            Try

                Dim sourceFilePath As String
                If dataSourceEntry.TemporaryFileName <> "" Then
                    sourceFilePath = dataSourceEntry.TemporaryFileName
                Else
                    sourceFilePath = dataSourceEntry.NonDatabase_SourceFilePath
                End If

                ' The query is opened insert-only, just to get a wrapper for adding rows to the
                ' local table.
                Dim mySQL As String = "SELECT * FROM " & dataSourceEntry.LocalDataTableName(False)
                Dim temporaryTableWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(mySQL, connection, clsDPDataSetWrapper.LockTypeEnum.InsertOnly, 30, True, False)
                If Not temporaryTableWrapper Is Nothing Then
                    Try
                        importProgess = 0
                        ' Each row is later sent to Update as SingleRowInBulkChange, and the loop
                        ' ends with an AfterBulkChange update; 1000 is the rows-per-update figure
                        ' given to the wrapper for that bulk change.
                        temporaryTableWrapper.BulkChangeRowsPerUpdate = 1000

                        ' lineCounter is 1-based and counts every physical line read, blank ones
                        ' included, so FirstRow and LastRow refer to line numbers in the file.
                        Dim lineCounter As Integer = 1

                        ' File number 1 is released by FileClose in the inner Finally on every
                        ' path, including exceptions.
                        FileOpen(1, sourceFilePath, OpenMode.Input)
                        Dim myLine As String = ""
                        Try
                            ' The loop stops at end of file, after any field fails, on a stop
                            ' request, or as soon as a field changes its column type.
                            While Not EOF(1) AndAlso returnValue AndAlso (threadController Is Nothing OrElse Not threadController.StopRequested(False)) AndAlso Not encounteredFormatChange
                                myLine = LineInput(1)
                                If myLine <> "" AndAlso lineCounter >= dataSourceEntry.NonDatabase_FirstRow Then
                                    ' A LastRow of 0 means there is no upper limit.
                                    If dataSourceEntry.NonDatabase_LastRow = 0 OrElse lineCounter <= dataSourceEntry.NonDatabase_LastRow Then
                                        temporaryTableWrapper.AddNew()
                                        Dim myFields As String()
                                        myFields = SplitWithQuotes(myLine, dataSourceEntry.TextFile_ColumnSeparator)

                                        For i As Integer = LBound(myFields) To UBound(myFields)
                                            ' Extra fields beyond the column list are dropped, and
                                            ' missing trailing fields leave those columns unset.
                                            ' For example, with 5 columns, fields 6 and 7 of a
                                            ' 7-field line are ignored. Subtracting LBound maps
                                            ' each field to its column index.
                                            If i - LBound(myFields) < dataSourceEntry.m_ColumnList.Count Then
                                                If Not Database_ImportData_ImportStringValueToDataWrapper(stringValue:=myFields(i),
                                                                                                               dataWrapper:=temporaryTableWrapper,
                                                                                                               dataSourceEntry:=dataSourceEntry,
                                                                                                               columnListIndex:=i - LBound(myFields),
                                                                                                               errorMessage:=errorMessage,
                                                                                                               encounteredFormatChange:=encounteredFormatChange,
                                                                                                               connection:=connection) Then
                                                    returnValue = False
                                                    ' The row number is prefixed to the converter's
                                                    ' message; the remaining fields of the row are still
                                                    ' processed before the loop condition ends the read.
                                                    errorMessage = "Row #" & lineCounter & ": " & errorMessage
                                                End If
                                            End If
                                        Next i

                                        ' The new row is sent to Update even when a field failed
                                        ' or changed its column type.
                                        temporaryTableWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.SingleRowInBulkChange, False, "")

                                        temporaryTableWrapper.MoveNext()

                                        If dataSourceEntry.NonDatabase_LastRow > dataSourceEntry.NonDatabase_FirstRow Then
                                            importProgess = (lineCounter - dataSourceEntry.NonDatabase_FirstRow) / CDbl(dataSourceEntry.NonDatabase_LastRow - dataSourceEntry.NonDatabase_FirstRow)
                                        End If
                                    End If
                                End If

                                lineCounter += 1
                            End While

                            ' This final update is reached only when the loop ends without an
                            ' exception.
                            temporaryTableWrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.AfterBulkChange, False, "")

                        Catch ex As Exception
                            returnValue = False
                            ' The "inner" and "outer" tags show which Try caught the exception:
                            ' file reading, or the wrapper setup and cleanup.
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "inner", "")
                        Finally
                            FileClose(1)
                        End Try

                    Catch ex As Exception
                        returnValue = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "outer", "")
                    Finally
                        ' The wrapper is closed on every path once it has been opened.
                        temporaryTableWrapper.Close()
                        temporaryTableWrapper = Nothing
                    End Try
                Else
                    returnValue = False
                    errorMessage = "Could not open table '" & dataSourceEntry.LocalDataTableName(False) & "'."
                End If

                ' As in the bulk routine, a stop request overrides success.
                If Not threadController Is Nothing AndAlso threadController.StopRequested(False) Then
                    returnValue = False
                    errorMessage = "Stop requested."
                End If
            Catch ex As Exception
                returnValue = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
            Finally
                If Not Database_CloseConnectionIfNeeded(connection, myConnection, True) Then
                    returnValue = False
                    If errorMessage = "" Then errorMessage = "Could not close connection."
                End If
            End Try
        Else
            returnValue = False
            errorMessage = "Could not open connection."
        End If

        ' When a column type changed, no state is written and returnValue may still be True; the
        ' caller learns of the change only through encounteredFormatChange.
        If Not encounteredFormatChange Then
            If returnValue Then
                If Not dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImported, connection) Then
                    returnValue = False
                    errorMessage = "Could not set state to DataImported."
                End If
            Else
                If Not dataSourceEntry.SetState(clsDPExternalDataSource.ExternalDataSourceStateEnum.DataImportFailed, connection) Then
                    errorMessage &= " Could not set state to DataImportFailed."
                End If
            End If
        End If

        General_GenerateFailMessage(returnValue OrElse (Not threadController Is Nothing AndAlso threadController.StopRequested(False)), System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage, "")
        Return returnValue
    End Function


    ''' <summary>
    ''' Adapts an arbitrary object for the string converter: Nothing becomes an empty string, and
    ''' any other value goes through Convert.ToString (DBNull.Value also yields an empty string).
    ''' That empty string is stored as DBNull for every type except varchar and nvarchar.
    ''' </summary>
    Public Function Database_ImportData_ImportObjectValueToDataWrapper(
                                                    ByVal objectValue As Object,
                                                 ByRef dataWrapper As clsDPDataSetWrapper,
                                              ByRef dataSourceEntry As clsDPExternalDataSource,
                                                ByVal columnListIndex As Integer,
                                                ByRef errorMessage As String,
                                                ByRef encounteredFormatChange As Boolean,
                                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim stringValue As String
        stringValue = ""
        If Not objectValue Is Nothing Then stringValue = Convert.ToString(objectValue)
        Return Database_ImportData_ImportStringValueToDataWrapper(stringValue:=stringValue,
                                                            dataWrapper:=dataWrapper,
                                                            dataSourceEntry:=dataSourceEntry,
                                                            columnListIndex:=columnListIndex,
                                                            errorMessage:=errorMessage,
                                                            encounteredFormatChange:=encounteredFormatChange,
                                                            connection:=connection)
    End Function


    ''' <summary>
    ''' Writes one text value into a column of the current wrapper row, converted to the type the
    ''' data source's column list gives at columnListIndex, which must be a valid index. Returns
    ''' False on an error that cannot be handled; a type mismatch is reported through
    ''' encounteredFormatChange instead.
    ''' </summary>
    Public Function Database_ImportData_ImportStringValueToDataWrapper(
                                                      ByVal stringValue As String,
                                                 ByRef dataWrapper As clsDPDataSetWrapper,
                                              ByRef dataSourceEntry As clsDPExternalDataSource,
                                                ByVal columnListIndex As Integer,
                                                ByRef errorMessage As String,
                                                ByRef encounteredFormatChange As Boolean,
                                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean
        returnValue = True

        Dim columnName As String
        columnName = dataSourceEntry.m_ColumnList.Item(columnListIndex).m_Name

        Dim columnType As clsDPDatabaseAccess.ColumnDataTypeEnum
        columnType = dataSourceEntry.m_ColumnList.Item(columnListIndex).m_Type

        Dim columnMaximumWidth As Integer
        columnMaximumWidth = dataSourceEntry.m_ColumnList.Item(columnListIndex).m_MaxWidth

        ' Empty text becomes DBNull for every non-string column, while string columns store the
        ' empty string itself.
        If stringValue = "" _
            AndAlso columnType <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar _
            AndAlso columnType <> clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar Then

            dataWrapper(columnName, False) = DBNull.Value
        Else
            Try
                Select Case columnType

                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
                        ' Bit columns accept words and integers: "Y" or "2" become True, "N" or
                        ' "0" become False, and anything else becomes DBNull without an error.
                        If Database_ImportData_ValueIsBooleanTrue(stringValue) Then
                            dataWrapper(columnName, False) = True
                        ElseIf Database_ImportData_ValueIsBooleanFalse(stringValue) Then
                            dataWrapper(columnName, False) = False
                        Else
                            dataWrapper(columnName, False) = DBNull.Value
                        End If

                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                        Dim myDateFormat As String
                        ' The column's first valid date-time format, when present, overrides the
                        ' entry-wide format.
                        myDateFormat = dataSourceEntry.TextFile_DateTimeFormat
                        If dataSourceEntry.m_ColumnList.Item(columnListIndex).m_ValidDateTimeFormats IsNot Nothing AndAlso dataSourceEntry.m_ColumnList.Item(columnListIndex).m_ValidDateTimeFormats.Count > 0 Then
                            myDateFormat = dataSourceEntry.m_ColumnList.Item(columnListIndex).m_ValidDateTimeFormats.First
                        End If

                        Dim newDateTime As DateTime
                        newDateTime = DateTime.FromOADate(0)
                        Try
                            ' TryParseExact requires the text to match the format exactly under
                            ' DateProvider's culture; for example, the format yyyyMMdd accepts
                            ' 19990528 but not 1999-05-28.
                            If DateTime.TryParseExact(stringValue, myDateFormat, dataSourceEntry.DateProvider, DateTimeStyles.None, newDateTime) Then
                                dataWrapper(columnName, False) = newDateTime
                            Else
                                ' as last resort, try parsing as double (and perhaps it was stored in Julian / OADate format?)
                                Dim newOADate As Double
                                newOADate = 0
                                ' The numeric fallback reads the text as an OLE Automation date,
                                ' so 1.5 gives noon on 31 December 1899. FromOADate throws for
                                ' out-of-range values, and the Catch below turns that into a
                                ' failure.
                                If Double.TryParse(stringValue, NumberStyles.Any, dataSourceEntry.DecimalProvider, newOADate) Then
                                    dataWrapper(columnName, False) = DateTime.FromOADate(newOADate)
                                Else
                                    dataWrapper(columnName, False) = DBNull.Value
                                End If
                            End If
                        Catch ex As Exception
                            returnValue = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
                        End Try

                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_int
                        ' The wrapper's indexed value is passed ByRef, so Visual Basic writes the
                        ' parsed integer back into the column after the call.
                        If Not Integer.TryParse(stringValue, dataWrapper(columnName, False)) Then
                            If Database_ImportData_ValueIsNull(stringValue) Then
                                dataWrapper(columnName, False) = DBNull.Value
                            Else
                                Try
                                    Dim newFloatValue As Double
                                    newFloatValue = 0
                                    ' A non-integer value never converts the column in place:
                                    ' "3.5" switches the column to float and "abc" switches it to
                                    ' nvarchar. The flag then ends the caller's read loop.
                                    If Double.TryParse(stringValue, NumberStyles.Any, dataSourceEntry.DecimalProvider, newFloatValue) Then
                                        dataSourceEntry.m_ColumnList.Item(columnListIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                                    Else
                                        dataSourceEntry.m_ColumnList.Item(columnListIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                                    End If
                                    encounteredFormatChange = True
                                Catch ex As Exception
                                    returnValue = False
                                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")
                                End Try
                            End If
                        End If

                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                        ' NumberStyles.Any with DecimalProvider allows that culture's decimal and
                        ' group separators, signs and currency symbols. The parsed value is copied
                        ' back into the column, as for integers.
                        If Not Double.TryParse(stringValue, NumberStyles.Any, dataSourceEntry.DecimalProvider, dataWrapper(columnName, False)) Then
                            If Database_ImportData_ValueIsNull(stringValue) Then
                                dataWrapper(columnName, False) = DBNull.Value
                            Else
                                ' CHANGE THE COLUMN TYPE TO VARCHAR! then retry the update!
                                dataSourceEntry.m_ColumnList.Item(columnListIndex).m_Type = clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar
                                encounteredFormatChange = True
                            End If
                        End If

                    Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar, clsDPDatabaseAccess.ColumnDataTypeEnum.type_varchar
                        ' The value is stored before the width check, so a widened column receives
                        ' it in full.
                        dataWrapper(columnName, False) = stringValue
                        ' A value longer than the known width widens the table column and records
                        ' the new width, so later values are compared against it. For example,
                        ' with a width of 10 and a 14-character value, the column becomes 14 wide.
                        If stringValue.Length > columnMaximumWidth Then
                            ' column width is too narrow: increase it!
                            If g_DBAccess.ChangeColumnWidth(dataSourceEntry.LocalDataTableName(False), columnName, stringValue.Length, connection) Then
                                dataSourceEntry.m_ColumnList.Item(columnListIndex).m_MaxWidth = stringValue.Length
                            Else
                                returnValue = False
                                errorMessage = "Column '" & columnName & "' exceeds detected maximum length."
                            End If
                        End If
                    ' Other column types are left unset in the row.
                    Case Else
                End Select
            Catch ex As Exception
                ' basically, don't add value
                dataWrapper(columnName, False) = DBNull.Value
                ' Any conversion exception leaves the column null and reports the offending text
                ' in the message.
                returnValue = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "conversion of " & stringValue, "")
            End Try
        End If

        Return returnValue
    End Function


    ''' <summary>
    ''' Words only, with numbers excluded, so "0" or "1" do not count as boolean here even though
    ''' the bit conversion accepts them.
    ''' </summary>
    Public Function Database_ImportData_ValueIsBoolean(ByVal value As String) As Boolean
        Return Database_ImportData_ValueIsBooleanFalse(value, False) OrElse Database_ImportData_ValueIsBooleanTrue(value, False)
    End Function

    Public Function Database_ImportData_ValueIsBooleanFalse(ByVal value As String, Optional ByVal includeNumbers As Boolean = True) As Boolean
        ' Letters are upper-cased, so "no", "No" and "NO" all match.
        Select Case value.ToUpper
            Case "F", "FALSE", "NO", "N"
                Return True
            Case Else
                Dim valueAsInt As Integer = 0
                ' With includeNumbers, any integer is accepted, surrounding spaces included; only
                ' 0 counts as false. Without includeNumbers, control falls through to the final
                ' False.
                If includeNumbers Then
                    If Integer.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, valueAsInt) Then
                        Return valueAsInt = 0
                    Else
                        Return False
                    End If
                End If
        End Select
        Return False
    End Function

    Public Function Database_ImportData_ValueIsBooleanTrue(ByVal value As String, Optional ByVal includeNumbers As Boolean = True) As Boolean
        Select Case value.ToUpper
            Case "T", "TRUE", "YES", "Y"
                Return True
            Case Else
                Dim valueAsInt As Integer = 0
                If includeNumbers Then
                    If Integer.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, valueAsInt) Then
                        ' Any nonzero integer, for example "-1" or "2", counts as true.
                        Return valueAsInt <> 0
                    Else
                        Return False
                    End If
                End If
        End Select
        Return False
    End Function

    Public Function Database_ImportData_ValueIsNull(ByVal value As String) As Boolean
        ' Trimming and upper-casing make " n/a " match, and whitespace-only text counts as null
        ' through the empty case.
        Select Case value.ToUpper.Trim
            Case "NA", "N/A", "NR", "N/R", "?", "??", "???",
                "NIL", "NUL", "NULL", "UNKNOWN", "MISSING",
                ""
                Return True
            Case Else
                Return False
        End Select
    End Function

End Module
