' Shared database helpers that all go through the global g_DBAccess object and report failure by
' returning False, Nothing or 0 rather than throwing. Most lookups follow one path: a query string
' is built (usually by a static QueryString method on the entity class), opened through
' GetDataSetWrapper with a lock type and a 30-second setting, the first row is turned into an
' entity object, and the data set is closed in a Finally block. Schema helpers call ColumnExists
' with its create flag set so that missing columns are added. Message storage splits long text
' into linked rows and writes them under a module-level semaphore. An optional ByRef connection is
' passed unchanged to every database call, so a caller can keep all the work on one connection.
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Globalization

Partial Module modDPDatabase

    ''' <summary>
    ''' Parallel to StandardDecimalSymbolsEnumCharacterString by index: index 0 "Period" pairs with
    ''' ".", and index 1 "Comma" pairs with ",".
    ''' </summary>
    Public StandardDecimalSymbolsEnumDisplayString() As String = {"Period", "Comma"}
    Public StandardDecimalSymbolsEnumCharacterString() As String = {".", ","}
    ''' <summary>
    ''' Parallel to StandardColumnDelimitersEnumCharacterString by index, so index 2 "Tab" pairs
    ''' with vbTab and index 4 "Space" pairs with " ". Reordering one array without the other breaks
    ''' the pairing.
    ''' </summary>
    Public StandardColumnDelimitersEnumDisplayString() As String = {"Comma", "Semicolon", "Tab", "Pipe", "Space"}
    Public StandardColumnDelimitersEnumCharacterString() As String = {",", ";", vbTab, "|", " "}
    ''' <summary>
    ''' Date patterns in .NET custom format syntax, ordered with four-digit-year forms before their
    ''' two-digit-year equivalents.
    ''' </summary>
    Public StandardDateFormats() As String = {"yyyyMMdd", "yyMMdd", "yyyy-MM-dd", "M/d/yyyy", "MM/dd/yyyy", "d-M-yyyy", "dd-MM-yyyy", "yy-MM-dd", "M/d/yy", "MM/dd/yy", "d-M-yy", "dd-MM-yy"}
    ''' <summary>
    ''' Time patterns in .NET custom format syntax: "H"/"HH" are 24-hour forms and "h"/"hh" with
    ''' "tt" are 12-hour forms with an AM/PM designator.
    ''' </summary>
    Public StandardTimeFormats() As String = {"H:mm", "HH:mm", "H:mm:ss", "HH:mm:ss", "h:mm tt", "hh:mm tt", "h:mm:ss tt", "hh:mm:ss tt"}

    Private Const DELETE_TASKS_BLOCKSIZE As Integer = 1000
    Private Const PARAMETERS_ALLOWED_PARAMETERS_FLAG As String = "AllowedParametersFlag"
    Private Const PROCESSPREFIX_ADDIN As String = "AddIn"
    Private Const PROCESSGROUP_ADDIN As String = "Add-In Parms"
    Private Const PROJECT_SUFFIX_RERUN As String = "Re-run"
    Private Const STOPSTART_TASKS_BLOCKSIZE As Integer = 1000
    Private Const REBUILDINDEX_FRAGMENTATION_THRESHOLD As Double = 30
    Private Const ROWS_PER_UPDATE_IMPORT As Integer = 1000
    Private Const IMPORTCONVERSIONTIMEOUT_SECONDS As Integer = 300
    ''' <summary>
    ''' Maintenance thresholds come in tiers: the required limits (75 max, 30 average fragmentation,
    ''' 90 percent size) sit above the minor ones (50, 15, 75). MAINT_MINIMUM_PERCENTSIZE is the
    ''' lowest tier.
    ''' </summary>
    Private Const MAINT_REQUIRED_MAXFRAG As Double = 75
    Private Const MAINT_REQUIRED_AVGFRAG As Double = 30
    Private Const MAINT_MINOR_MAXFRAG As Double = 50
    Private Const MAINT_MINOR_AVGFRAG As Double = 15
    Private Const MAINT_REQUIRED_PERCENTSIZE As Double = 90
    Private Const MAINT_MINOR_PERCENTSIZE As Double = 75
    Private Const MAINT_MINIMUM_PERCENTSIZE As Double = 10

    ''' <summary>
    ''' Serializes message writes in Database_AddMessage, so that a top-level message and its
    ''' overflow parts are stored together without another writer interleaving.
    ''' </summary>
    Private l_Messages_Semaphore As New clsDPSemaphore("Messages", 60)

    ''' <summary>
    ''' Converts the numeric initialValue to the database's literal for colType, then lets
    ''' ColumnExists add the column if it is missing. Only bit, datetime, float, int and smallint
    ''' are accepted; any other type returns False without touching the database.
    ''' </summary>
    Public Function Database_AddColumn(tableName As String, columnName As String, colType As clsDPDatabaseAccess.ColumnDataTypeEnum, initialValue As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim initialValueString As String
        Dim result As Boolean = True

        If g_DBAccess IsNot Nothing Then
            initialValueString = ""
            Select Case colType
                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit
                    ' Any non-zero value counts as true, so 2 or -1 both produce
                    ' DatabaseValue_True.
                    If initialValue = 0 Then
                        initialValueString = g_DBAccess.DatabaseValue_False
                    Else
                        initialValueString = g_DBAccess.DatabaseValue_True
                    End If
                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime
                    ' A datetime column can only default to 1900-01-01, requested with
                    ' initialValue 0; any other number makes the call fail.
                    If initialValue = 0 Then
                        initialValueString = g_DBAccess.DatabaseValue_Date(New Date(1900, 1, 1), True)
                    Else
                        result = False
                    End If
                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_float
                    ' Invariant culture keeps the decimal point as "." on every locale, so 1.5
                    ' becomes "1.5" and not "1,5".
                    initialValueString = initialValue.ToString(CultureInfo.InvariantCulture)
                Case clsDPDatabaseAccess.ColumnDataTypeEnum.type_int,
                     clsDPDatabaseAccess.ColumnDataTypeEnum.type_smallint
                    ' Int rounds toward negative infinity, so 3.7 becomes "3" and -2.5 becomes
                    ' "-3".
                    initialValueString = Int(initialValue).ToString(CultureInfo.InvariantCulture)
                Case Else
                    result = False
            End Select
            If result Then
                Dim existingColType As String = ""
                ' The create flag is True, so a missing column is added with this type and
                ' default. existingColType receives the current type but is not examined here.
                result = g_DBAccess.ColumnExists(tableName, columnName, connection, True, colType, 0, initialValueString, existingColType)
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' String counterpart of Database_AddColumn: adds a char column of the given width with a
    ''' literal default through ColumnExists. It returns False only when g_DBAccess is missing or
    ''' ColumnExists reports failure.
    ''' </summary>
    Public Function Database_AddColumn_String(tableName As String, columnName As String, width As Integer, initialValueString As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean = True
        Dim existingColType As String = ""

        If g_DBAccess IsNot Nothing Then
            result = g_DBAccess.ColumnExists(tableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_char, width, initialValueString, existingColType)
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Ensures an enumeration lookup table has an int index column, a 50-character text column and,
    ''' when restrictionColumnName is not empty, an int restriction column. Each step runs only if
    ''' the previous one succeeded.
    ''' </summary>
    Public Function Database_AddEnumTable(tableName As String, indexColumnName As String, textColumnName As String, Optional restrictionColumnName As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean
        result = True
        Dim existingColType As String = ""

        If g_DBAccess IsNot Nothing Then
            If result Then
                ' The extra False, True arguments are passed only for the index column, which sets
                ' it apart from the text and restriction columns.
                result = g_DBAccess.ColumnExists(tableName, indexColumnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", existingColType, False, True)
            End If
            If result Then
                result = g_DBAccess.ColumnExists(tableName, textColumnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_char, 50, "", existingColType)
            End If
            If result And restrictionColumnName <> "" Then
                result = g_DBAccess.ColumnExists(tableName, restrictionColumnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", existingColType)
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Inserts or updates one row of an enum table, keyed by index. The real column names come from
    ''' EnumColumnNames, so the table must already have the layout that Database_AddEnumTable
    ''' creates.
    ''' </summary>
    Public Function Database_AddEnumValue(tableName As String, index As Integer, text As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean

        Dim indexColumnName As String
        Dim textColumnName As String
        Dim myDataSet As clsDPDataSetWrapper
        Dim sqlString As String
        Dim e As Exception

        result = True

        If g_DBAccess IsNot Nothing Then

            indexColumnName = ""
            textColumnName = ""
            result = g_DBAccess.EnumColumnNames(tableName, indexColumnName, textColumnName, connection)
            If result Then
                Dim sqlStringParts(10) As String
                sqlStringParts(0) = "SELECT "
                sqlStringParts(1) = tableName
                sqlStringParts(2) = ".* FROM "
                sqlStringParts(3) = tableName
                sqlStringParts(4) = " WHERE ((("
                sqlStringParts(5) = tableName
                sqlStringParts(6) = "."
                sqlStringParts(7) = indexColumnName
                sqlStringParts(8) = ")="
                sqlStringParts(9) = CStr(index)
                sqlStringParts(10) = "));"
                ' For table "Colors" with index column "ID" and index 3, this builds "SELECT
                ' Colors.* FROM Colors WHERE (((Colors.ID)=3));".
                sqlString = String.Concat(sqlStringParts)
                ' SingleRowUpdate locking is needed because the row is edited and written back
                ' through the same data set.
                myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.SingleRowUpdate, 30, True)
                If (myDataSet IsNot Nothing) Then
                    Try
                        ' No matching row exists, so a new one is added and its key is set. An
                        ' existing row keeps its key and only has its text overwritten.
                        If myDataSet.EOF() Then
                            'This data set is EMPTY (have to add a new one)
                            myDataSet.AddNew()
                            myDataSet.Value(indexColumnName, False) = index
                        End If
                        myDataSet.Value(textColumnName, False) = text
                        myDataSet.Update()
                    Catch e
                        result = False
                    End Try
                    ' Close runs outside the Try, but any exception from the edit is caught first,
                    ' so the data set is closed on both paths.
                    myDataSet.Close()
                    myDataSet = Nothing
                Else
                    result = False
                End If
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Chaining helper: a run of calls sharing one success flag stops writing after the first
    ''' failure. Each later call leaves success False and does nothing.
    ''' </summary>
    Public Sub Database_AddEnumValueWithCheck(ByRef success As Boolean, tableName As String, index As Integer, text As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        If success Then
            success = Database_AddEnumValue(tableName, index, text, connection)
        End If

    End Sub

    ''' <summary>
    ''' Stores a message in the Messages table, returning True for a message whose ID is already
    ''' non-zero without writing it again. Long text is split across linked part messages, or, past
    ''' 1000 characters for non-email severities, truncated and written in full to the application
    ''' log.
    ''' </summary>
    Public Function Database_AddMessage(newMessage As clsDPMessage, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim textRemainder As String
        Dim result As Boolean

        result = True

        If g_DBAccess IsNot Nothing Then
            If newMessage.Severity = clsDPMessage.MessageSeverity.Severity_Log Then
                If Not (newMessage.Text = "") Then
                    Dim category As String
                    Dim bar As Integer

                    category = "LOG"
                    textRemainder = newMessage.Text
                    ' A log text of the form "Category | rest" is split at the first " | ". The
                    ' check is bar > 0, so a separator at position 0 leaves the category as "LOG".
                    bar = textRemainder.IndexOf(" | ")
                    If bar > 0 Then
                        category = textRemainder.Substring(0, bar)
                        textRemainder = textRemainder.Substring(bar + " | ".Length)
                    End If
                End If
            ElseIf (newMessage IsNot Nothing) AndAlso (Not newMessage.Text.Trim() = "") Then
                Dim messagePart As clsDPMessage
                Dim messagePartList As List(Of clsDPMessage)
                Dim textTooLongErrorMessage As String
                Dim rightText As String

                If newMessage.ID = 0 Then
                    ' NEW MESSAGE: Create it
                    textRemainder = newMessage.Text
                    messagePartList = New List(Of clsDPMessage)
                    textTooLongErrorMessage = ""
                    ' Texts of 251 to 254 characters stay whole in one row, since the split only
                    ' starts above 254 characters.
                    If newMessage.Text.Length > 254 Then
                        ' Email-severity messages are always split in full, whatever their length.
                        ' Other severities are split only up to 1000 characters.
                        If newMessage.Text.Length <= 1000 OrElse newMessage.Severity = clsDPMessage.MessageSeverity.Severity_Email Then
                            ' Create additional messages to store the overflow
                            textRemainder = newMessage.Text.Substring(250)
                            ' Because the text is over 254 characters, the remainder after
                            ' character 250 is never empty, so the loop body always runs at least
                            ' once. For a 600-character text the parts are 250 and 100 characters
                            ' long, and the top row keeps the first 250.
                            Do
                                rightText = Left(textRemainder, 250)
                                messagePart = New clsDPMessage(rightText, newMessage.Severity, True)
                                messagePartList.Add(messagePart)
                                textRemainder = textRemainder.Substring(rightText.Length)
                            Loop While Not (textRemainder = "")
                            newMessage.Text = Left(newMessage.Text, 250)
                        Else
                            ' Message is too long: Point at the log
                            messagePart = New clsDPMessage("See log entry for complete message: " + My.Application.Log.DefaultFileLogWriter.FullLogFileName.ToString(), newMessage.Severity, True)
                            messagePartList.Add(messagePart)
                            textTooLongErrorMessage = newMessage.TimeStamp.ToString() + vbTab + newMessage.Text
                            ' The top row keeps 250 characters plus "...", 253 in all.
                            newMessage.Text = Left(newMessage.Text, 250) + "..."
                        End If
                    End If

                    ' A failed wait returns False and nothing is stored, neither the message nor
                    ' its parts.
                    If l_Messages_Semaphore.WaitOne(MethodBase.GetCurrentMethod()) Then
                        Try
                            ' Add the top message and change the text of the top-level message (since it no longer includes overflow)
                            If newMessage.Storage_Add(connection) Then
                                ' Add any additional messages and record the parent of each (including of the top-level message for each additional message)
                                For Each messagePart In messagePartList
                                    ' Storage_Add on the top message runs first, and newMessage.ID
                                    ' is read after it to give each part its parent ID. Parts are
                                    ' added only when the top message was stored.
                                    messagePart.PartOfMessageID = newMessage.ID
                                    messagePart.Storage_Add(connection)
                                Next
                            Else
                                result = False
                            End If

                            ' Write a too-long message in full to the log
                            If (Not (textTooLongErrorMessage = "")) Then
                                Dim eventType As TraceEventType

                                ' Error and debug-error severities map to trace errors, warnings
                                ' to warnings, and every other severity to information.
                                Select Case newMessage.Severity
                                    Case clsDPMessage.MessageSeverity.Severity_Error, clsDPMessage.MessageSeverity.Severity_Debug_Error
                                        eventType = TraceEventType.Error
                                    Case clsDPMessage.MessageSeverity.Severity_Warning
                                        eventType = TraceEventType.Warning
                                    Case Else
                                        eventType = TraceEventType.Information
                                End Select
                                ' The message ID is passed as the log entry's event id, which
                                ' links the log line to the truncated database row.
                                My.Application.Log.WriteEntry(textTooLongErrorMessage, eventType, CInt(newMessage.ID))
                                My.Application.Log.TraceSource.Flush()
                            End If
                        Catch ex As Exception
                            result = False
                        Finally
                            ' Released in Finally, so the semaphore is freed even when storage or
                            ' logging throws.
                            l_Messages_Semaphore.Release()
                        End Try
                    Else
                        result = False
                    End If
                Else
                    ' MESSAGE ALREADY EXISTS
                    result = True
                End If
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Applies one requested state to every computer row returned by QueryStringForAllComputers. A
    ''' failure for one computer sets the result to False but the loop continues with the rest; an
    ''' exception stops the loop.
    ''' </summary>
    Public Function Database_AllComputers_RequestState(requestState As clsDPComputer.RequestedStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim sqlString As String
        Dim result As Boolean

        result = True

        sqlString = clsDPComputer.QueryStringForAllComputers()
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            Dim myDataSet As clsDPDataSetWrapper
            Dim currentComputer As clsDPComputer

            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    While Not myDataSet.EOF()
                        ' Each clsDPComputer is built from the current row, so it must be
                        ' constructed before MoveNext advances the data set.
                        currentComputer = New clsDPComputer(myDataSet)
                        If Not currentComputer.SetRequestedState(requestState, connection) Then
                            result = False
                        End If
                        myDataSet.MoveNext()
                    End While
                Catch ex As Exception
                    result = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            Else
                result = False
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns the first row of the contribution query for this input and partial model index as an
    ''' object. It returns Nothing when there are no rows, when the data set cannot be opened, or
    ''' when reading the row throws.
    ''' </summary>
    Public Function Database_BestNeuralModelContributionlForInput(inputColumnID As Integer, Optional partialModelIndex As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPNeuralModelContribution
        Dim sqlString As String
        Dim result As clsDPNeuralModelContribution = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPNeuralModelContribution.QueryStringForInputIDAndPartialModelIndex(inputColumnID, partialModelIndex, True)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPNeuralModelContribution(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            End If
        Else
            success = False
        End If

        ' Discards any object that was built before the failure, so callers see either a complete
        ' result or Nothing.
        If Not success Then
            result = Nothing
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Same first-row pattern as Database_BestNeuralModelContributionlForInput, keyed by input
    ''' column and output column ID (0 by default).
    ''' </summary>
    Public Function Database_BestNeuralOutputContributionlForInput(inputColumnID As Integer, Optional outputColumnID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPNeuralOutputContribution
        Dim sqlString As String
        Dim result As clsDPNeuralOutputContribution = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPNeuralOutputContribution.QueryStringForInputID(inputColumnID, outputColumnID, True)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPNeuralOutputContribution(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            result = Nothing
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Same first-row pattern, keyed by input column and desiredID (0 by default), and returns
    ''' Nothing when no row or an error occurs.
    ''' </summary>
    Public Function Database_BestNeuralPotentialForInput(inputColumnID As Integer, Optional desiredID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPNeuralPotential
        Dim sqlString As String
        Dim result As clsDPNeuralPotential = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPNeuralPotential.QueryStringForInputID(inputColumnID, desiredID, True)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPNeuralPotential(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            result = Nothing
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Builds a clsDPModel from the first row of the best-ranked-model query for the experiment.
    ''' procClass defaults to NumberOfClasses and is passed straight into the query builder.
    ''' </summary>
    Public Function Database_BestRankedModelForExperimentID(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional procClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.NumberOfClasses) As clsDPModel
        Dim sqlString As String
        Dim result As clsDPModel = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPModel.QueryStringForBestRankedModelForExperiment(experimentID, procClass)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPModel(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            result = Nothing
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Same first-row pattern as Database_BestRankedModelForExperimentID, but the query is built
    ''' for one partial model index of the experiment.
    ''' </summary>
    Public Function Database_BestRankedPartialModelForExperimentID(experimentID As Integer, partialModelIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPModel
        Dim sqlString As String
        Dim result As clsDPModel = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPModel.QueryStringForBestPartialModelScoreForExperiment(experimentID, partialModelIndex)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPModel(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            result = Nothing
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Returns a clsDPTask built from the first row of the query for improving the experiment's
    ''' combined model, or Nothing when the query yields no row.
    ''' </summary>
    Public Function Database_BestTaskForImprovingCombinedModel(experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        Dim sqlString As String
        Dim result As clsDPTask = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim e As Exception
        Dim success As Boolean

        success = True

        sqlString = clsDPTask.QueryStringForBestTaskForImprovingCombinedModel(experimentID)
        If Not sqlString = "" AndAlso (g_DBAccess IsNot Nothing) Then
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If myDataSet IsNot Nothing Then
                Try
                    If Not myDataSet.EOF() Then
                        result = New clsDPTask(myDataSet)
                    End If
                Catch e
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            Else
                success = False
            End If
        Else
            success = False
        End If

        ' Return value
        Return result

    End Function

    ''' <summary>
    ''' Maintenance is allowed when no computer is actively processing. It is also allowed when
    ''' exactly one is active and the local engine reports Connected_Processing. Two or more active
    ''' computers always give False.
    ''' </summary>
    Public Function Database_CanPerformMaintenance(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim result As Boolean
        Dim numActiveComputers As Integer

        result = False
        numActiveComputers = Database_NumberOfActiveProcessingComputers(connection)
        If numActiveComputers = 0 Then
            result = True
        ElseIf numActiveComputers = 1 AndAlso modDPEngine.Engine_Status_LocalState() = clsDPComputer.ComputerStateEnum.Connected_Processing Then
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Empties the Messages table through ClearDatabaseTable. errorMessage is filled only when
    ''' g_DBAccess is missing, and the status text is cleared again after the call returns.
    ''' </summary>
    Public Function Database_ClearAllMessages(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional displayStatus As Boolean = False) As Boolean
        Dim result As Boolean

        result = True
        If g_DBAccess IsNot Nothing Then
            If displayStatus Then
                Status_SetGeneralStatusText("Clearing Messages")
            End If
            result = g_DBAccess.ClearDatabaseTable("Messages", "", False, connection)
            If displayStatus Then
                Status_ClearGeneralStatusText()
            End If
        Else
            result = False
            errorMessage = "Database not available."
        End If

        Return result

    End Function

    ''' <summary>
    ''' Loads one computer by ID. It returns Nothing when the row is missing or loading fails, and
    ''' General_GenerateFailMessage reports the collected error text.
    ''' </summary>
    Public Function Database_ComputerForComputerID(computerID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPComputer
        Dim result As clsDPComputer = Nothing
        Dim myDataSet As clsDPDataSetWrapper
        Dim sqlString As String
        Dim success As Boolean
        Dim errorMessage As String

        success = True

        ' GET COMPUTER INFO
        errorMessage = ""
        ' When g_DBAccess is missing, success stays True and result stays Nothing, so a fail
        ' message is not raised for that case.
        If g_DBAccess IsNot Nothing Then
            sqlString = clsDPComputer.QueryStringForID(computerID)
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If Not (myDataSet Is Nothing) Then
                Try
                    If Not (myDataSet.EOF()) Then
                        result = New clsDPComputer(myDataSet)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load computer.")
            End If
            If success = False Then
                result = Nothing
            End If
        End If
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage)

        Return result

    End Function

    ''' <summary>
    ''' Returns the ID of the first row from the online-computers query, or 0 when there is no row
    ''' or the load fails. The order of that query decides which computer owns maintenance.
    ''' </summary>
    Public Function Database_ComputerIDForMaintenanceOwnership(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim result As Integer
        Dim myDataSet As clsDPDataSetWrapper
        Dim sqlString As String
        Dim success As Boolean
        Dim errorMessage As String

        result = 0
        success = True

        ' GET LIST OF ONLINE COMPUTER INFO
        errorMessage = ""
        If g_DBAccess IsNot Nothing Then
            sqlString = clsDPComputer.QueryStringForOnlineComputers(False, True)
            myDataSet = g_DBAccess.GetDataSetWrapper(sqlString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True)
            If Not (myDataSet Is Nothing) Then
                Try
                    If Not (myDataSet.EOF()) Then
                        ' The ID column is read from the first row only; CInt throws on a
                        ' non-numeric value, which the Catch turns into a failure result of 0.
                        result = CInt(myDataSet.Value("ID", False))
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod())
                    success = False
                Finally
                    myDataSet.Close()
                    myDataSet = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load computer.")
            End If
        End If
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage)

        Return result

    End Function

End Module
