' Provides database helpers for a shared module. They classify imported text values as dates or
' times by trying candidate formats, and total index fragmentation over a fixed list of storage
' tables. They also read a last status time and a local model number through g_DBAccess, and
' manage SQL Server linked servers and their login mappings with system stored procedures. Each
' database routine checks that g_DBAccess is set and passes the optional connection wrapper
' through. Every linked-server routine except AddServer requires
' Database_LinkedServers_ServerExists to find the server before running its command, so a server
' must be added before logins are added, tested or dropped.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Module modDPDatabase

	''' <summary>
	''' Returns True when the value parses exactly under at least one candidate format, and narrows
	''' dateTimeFormats to the formats that matched. The list is meant to be passed back in for each
	''' value of the same field. When it is Nothing it is built from StandardDateFormats and
	''' StandardTimeFormats, and each later call keeps only the formats this value also fits. Once
	''' no format matches, the list becomes empty rather than Nothing, so it is not rebuilt and
	''' every later call that reaches parsing returns False.
	''' </summary>
	Public Function Database_ImportData_ValueIsDateOrTime(ByVal value As String, ByRef dateTimeFormats As List(Of String)) As Boolean
		
		Dim valueIsDateOrTime As Boolean
		Dim dateTimeValue As Date
		Dim dateTimeParsed As Boolean
        Dim dateFormat As Integer
        Dim timeFormat As Integer
        Dim formatsList As List(Of String)
        Dim numericValue As Integer
		
		valueIsDateOrTime = False
		
        numericValue = 0
        ' A value takes the date path when it is an integer of exactly 6 or 8 characters, or when
        ' it contains a slash or hyphen anywhere. NumberStyles.Any accepts forms such as a leading
        ' sign, but the length test is on the raw text. For example "123456" and "1-2" go here,
        ' while "1234567" does not, and with no ":" it returns False without touching the list.
        If (Integer.TryParse(value, System.Globalization.NumberStyles.Any, _
                         System.Globalization.CultureInfo.InvariantCulture, _
                         numericValue) AndAlso _
            (value.Length = 6 OrElse value.Length = 8)) OrElse _
           value.Contains("/") OrElse value.Contains("-") Then

            'Make sure the field matches either a standard DaTAPLUS date format or a format recognized by
            '   SQL Server

            'Get date/time formats if necessary
            If dateTimeFormats Is Nothing Then

                ' The shape of the first value decides the list. If it contains ":", each date
                ' format is paired with each time format, joined by a space; otherwise only bare
                ' date formats are added. For example, 3 date formats and 2 time formats give 6
                ' combined entries. A later value of the other shape is still tested against
                ' whatever the list already holds.
                dateTimeFormats = New List(Of String)

                'Loop through all standard date/time formats
                For dateFormat = LBound(StandardDateFormats) To UBound(StandardDateFormats)

                    'Check whether the value has a time segment
                    If value.Contains(":") Then

                        'Loop through all standard time formats
                        For timeFormat = LBound(StandardTimeFormats) To UBound(StandardTimeFormats)
                            dateTimeFormats.Add(StandardDateFormats(dateFormat) & " " & StandardTimeFormats(timeFormat))
                        Next

                    Else
                        'Add only the date format
                        dateTimeFormats.Add(StandardDateFormats(dateFormat))
                    End If
                Next
            End If

            'Get all date formats by which this field's value can be parsed
            dateTimeValue = Date.FromOADate(0)
            ' Matches are gathered in a fresh list, so the caller's list is replaced only after
            ' all candidates were tried. TryParseExact with InvariantCulture and
            ' DateTimeStyles.None requires the whole string, separators included and with no
            ' surrounding whitespace, to fit the pattern.
            formatsList = New List(Of String)

            ' Every candidate is tried rather than stopping at the first match, so all formats a
            ' value fits survive; a 6-digit value can fit several patterns at once.
            For Each dateTimeFormat As String In dateTimeFormats
                dateTimeParsed = Date.TryParseExact(value, _
                                                    dateTimeFormat, _
                                                    System.Globalization.CultureInfo.InvariantCulture, _
                                                    Globalization.DateTimeStyles.None, _
                                                    dateTimeValue)
                If dateTimeParsed Then
                    valueIsDateOrTime = True
                    formatsList.Add(dateTimeFormat)
                End If
            Next dateTimeFormat

            ' Hands the narrowed list back through ByRef; if nothing matched it is now empty, not
            ' Nothing.
            dateTimeFormats = formatsList

        Else

            ' Values without date markers are tried only as times, and only when they contain ":".
            ' The time-only list is built once in the same way as the date list when the caller
            ' passes Nothing.
            If value.Contains(":") Then

                'Make sure the field matches either a standard DaTAPLUS time format or a format recognized by
                '   SQL Server

                'Get time formats if necessary
                If dateTimeFormats Is Nothing Then

                    dateTimeFormats = New List(Of String)

                    'Loop through all standard time formats
                    For timeFormat = LBound(StandardTimeFormats) To UBound(StandardTimeFormats)
                        dateTimeFormats.Add(StandardTimeFormats(timeFormat))
                    Next

                End If

                'Get all time formats by which this field's value can be parsed
                dateTimeValue = Date.FromOADate(0)
                formatsList = New List(Of String)

                ' Same narrowing as the date branch: each time format that parses the whole value
                ' is kept and the rest are dropped from the caller's list.
                For Each timeFormatText As String In dateTimeFormats
                    dateTimeParsed = DateTime.TryParseExact(value, _
                    timeFormatText, _
                    System.Globalization.CultureInfo.InvariantCulture, _
                    Globalization.DateTimeStyles.None, _
                    dateTimeValue)
                    If dateTimeParsed Then
                        valueIsDateOrTime = True
                        formatsList.Add(timeFormatText)
                    End If
                Next timeFormatText

                dateTimeFormats = formatsList
            End If
        End If

        Return valueIsDateOrTime
		
	End Function

	''' <summary>
	''' Returns True when fragmentation was read for every included table, setting maximum and
	''' maximumTable to the most fragmented one and average to the mean over the tables read. Each
	''' clsDP object is created only so its storage can report fragmentation. The sequence is fixed;
	''' once one read fails, the helper skips every later table, so the order decides which table is
	''' named in errorMessage.
	''' </summary>
	Public Function Database_IndexFragmentation(ByRef maximum As Double, ByRef average As Double, Optional ByVal includeMinorTables As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef maximumTable As String = "") As Boolean
		
		Dim count As Integer
		
		Dim success As Boolean
        Dim errorMessage As String
        Dim sum As Double
		
		Dim checkObject As clsDPObject
		
		success = True
        errorMessage = ""
		
        ' maximum starts at 0, so a table reading exactly 0 never becomes maximumTable; if every
        ' table reads 0, maximumTable stays empty.
        maximum = 0.0#
		maximumTable = ""
		
        sum = 0.0#
        count = 0

        'Classes
        checkObject = New clsDPDatabaseSemaphore
        ' Each call threads maximum, sum, count, maximumTable, success and errorMessage through
        ' ByRef, so every call sees the totals left by the previous one.
        Database_IndexFragmentation_Successive(checkObject, _
                                               includeMinorTables, _
                                               maximum, _
                                               sum, _
                                               count, _
                                               maximumTable, _
                                               success, _
                                               errorMessage, _
                                               connection)

        checkObject = New clsDPComputer
        Database_IndexFragmentation_Successive(checkObject, _
                                               includeMinorTables, _
                                               maximum, _
                                               sum, _
                                               count, _
                                               maximumTable, _
                                               success, _
                                               errorMessage, _
                                               connection)
		
		checkObject = New clsDPMessage
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingDefinition
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingDefinitionParameter
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingDefinitionParameterEnumValue
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingList
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingListItem
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingListItemParameter
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProcessingTreeNode
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPDataAllocation
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPExternalDataSource
        Database_IndexFragmentation_Successive(checkObject, _
        includeMinorTables, _
        maximum, _
        sum, _
        count, _
        maximumTable, _
        success, _
        errorMessage, _
        connection)
		
		checkObject = New clsDPProject
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProjectDataTable
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProjectColumn
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProjectColumnDistribution
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPExperiment
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPExperimentColumn
		' From here several types pass True instead of includeMinorTables, so their tables are
		' measured even when minor tables are excluded, as long as no earlier table failed.
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPExperimentColumnStatistics
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPExperimentColumnStatisticsCovariance
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)

		checkObject = New clsDPExperimentColumnStatisticsDistribution
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPExperimentColumnStatisticsPercentile
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)

        checkObject = New clsDPExperimentColumnStatisticsSample
        Database_IndexFragmentation_Successive(checkObject, _
        True, _
        maximum, _
        sum, _
        count, _
        maximumTable, _
        success, _
        errorMessage, _
        connection)

        checkObject = New clsDPInputColumn
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPTask
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPTaskColumn
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPTaskParameter
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPTaskWeights
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPWorkUnit
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPModel
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPModelInput
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPModelStatistics
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPModelStatisticsConfusion
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPModelWeights
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPNeuralOutputContribution
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPNeuralModelContribution
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPNeuralPotential
		Database_IndexFragmentation_Successive(checkObject, _
		True, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
				
		checkObject = New clsDPProductionDefinition
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPProductionColumn
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPProductionColumnInput
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPProductionColumnParameter
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
        checkObject = New clsDPProductionColumnWeights
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		checkObject = New clsDPProductionOutput
		Database_IndexFragmentation_Successive(checkObject, _
		includeMinorTables, _
		maximum, _
		sum, _
		count, _
		maximumTable, _
		success, _
		errorMessage, _
		connection)
		
		' Example: reads of 10, 30 and 20 give maximum 30 and average 20. If the second table
		' failed, only 10 was counted, so average is 10 and the result is False. When nothing was
		' counted, for instance because the first included table failed, average is -1 to mark
		' that no value exists.
		If count > 0 Then
            average = sum / count
		Else
			average = -1
		End If
		
        ' Receives the final success flag and the message from the first failing table along with
        ' this method's identity; it is called on success as well, with an empty message.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        'Assign function return value
		Database_IndexFragmentation = success
		
	End Function

    ''' <summary>
    ''' Adds one table's fragmentation to the running totals held by the caller, and does nothing
    ''' once success is False or when include is False. A reading of -1 or below marks failure and
    ''' records the table name in errorMessage. Otherwise the value goes into sum and count, and it
    ''' replaces maximum only when strictly larger, so on a tie the earlier table keeps
    ''' maximumTable.
    ''' </summary>
    Private Sub Database_IndexFragmentation_Successive(ByRef checkObject As clsDPObject, _
                                                       ByVal include As Boolean, _
                                                       ByRef maximum As Double, _
                                                       ByRef sum As Double, _
                                                       ByRef count As Double, _
                                                       ByRef maximumTable As String, _
                                                       ByRef success As Boolean, _
                                                       ByRef errorMessage As String, _
                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        Dim fragmentation As Double

        If success AndAlso include Then
            fragmentation = checkObject.Storage_IndexFragmentation(connection)
            If fragmentation > -1 Then

                If fragmentation > maximum Then
                    maximum = fragmentation
                    maximumTable = checkObject.Storage_TableName
                End If

                sum += fragmentation
                count += 1

            Else
                success = False
                errorMessage = "Fragmentation not available for " & checkObject.Storage_TableName
            End If
        End If

    End Sub
	
	''' <summary>
	''' Returns the time produced by clsDPComputer's last-processing-status query, or
	''' Date.FromOADate(0) when the query string is empty or g_DBAccess is Nothing. Callers can
	''' compare against that zero date to tell that no query ran.
	''' </summary>
	Public Function Database_LastProcessingComputerStatusTime(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Date

        Dim queryString As String
        Dim statusTime As DateTime

        statusTime = Date.FromOADate(0)

        'Get data structure values in a query string
        queryString = clsDPComputer.QueryStringForLastProcessingStatusTime()
		
        If queryString <> vbNullString AndAlso g_DBAccess IsNot Nothing Then
            statusTime = g_DBAccess.GetSingleValueAsDate(queryString, _
                                                          connection, _
                                                          30, _
                                                          True, _
                                                          "LastProcessingComputerStatusTime", _
                                                          False, _
                                                          False, _
                                                          "")
        End If
		
        Return statusTime

    End Function

    ''' <summary>
    ''' Maps the named linked server to a remote username and password with sp_addlinkedsrvlogin. It
    ''' passes useself 'false' and a null local login, which in SQL Server applies the mapping to
    ''' all local logins. It fails with a message when g_DBAccess is Nothing or
    ''' Database_LinkedServers_ServerExists does not find the server.
    ''' </summary>
    Public Function Database_LinkedServers_AddLogin_Username(ByVal serverName As String, _
                                                             ByVal username As String, _
                                                             ByVal password As String, _
                                                             Optional ByRef errorMessage As String = "", _
                                                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Adds a login credential to the given server

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            ' Server name, username and password each have single quotes doubled before being put
            ' into quoted literals, so a name like a'b is sent as 'a''b'.
            If Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                '  modify authentication credentials
                SQL = "sp_addlinkedsrvlogin '" & Replace(serverName, "'", "''") & "','false',null,'" & Replace(username, "'", "''") & "','" & Replace(password, "'", "''") & "'"
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 30, False, False, 0)

            Else
                success = False
                errorMessage = "Linked server entry for '" & serverName & "' does not exist."
            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_AddLogin_Username = success

    End Function

    ''' <summary>
    ''' Runs sp_addlinkedsrvlogin with useself 'true' and no local login, which in SQL Server lets
    ''' local logins connect to the linked server with their own credentials. It uses the same
    ''' existence and g_DBAccess checks as the username variant.
    ''' </summary>
    Public Function Database_LinkedServers_AddLogin_WindowsAuth(ByVal serverName As String, _
                                                                Optional ByRef errorMessage As String = "", _
                                                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Adds a login credential for windows authentication using the windows account used to run the service

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            If Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                '  modify authentication credentials
                SQL = "sp_addlinkedsrvlogin '" & Replace(serverName, "'", "''") & "','true'"
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 30, False, False, 0)

            Else
                success = False
                errorMessage = "Linked server entry for '" & serverName & "' does not exist."
            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_AddLogin_WindowsAuth = success

    End Function

    ''' <summary>
    ''' Registers the server by name with sp_addlinkedserver and no other options, so SQL Server's
    ''' defaults for that procedure apply. If ServerExists already finds the name, nothing is
    ''' executed and True is returned with errorMessage unchanged, so calling again for the same
    ''' name is not an error.
    ''' </summary>
    Public Function Database_LinkedServers_AddServer(ByVal serverName As String, _
                                                     Optional ByRef errorMessage As String = "", _
                                                     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Adds a new server to the linked servers list

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            ' Verify that server does not exist
            If Not Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                ' Add the server
                SQL = "sp_addlinkedserver '" & Replace(serverName, "'", "''") & "'"
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 30, False, False, 0)

            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_AddServer = success

    End Function

    ''' <summary>
    ''' Runs sp_droplinkedsrvlogin with only the server name, after confirming the server exists;
    ''' success is whatever ExecuteSQL reports for that command.
    ''' </summary>
    Public Function Database_LinkedServers_DropLogins(ByVal serverName As String, _
                                                      Optional ByRef errorMessage As String = "", _
                                                      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Drops all logins for the given server

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            If Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                ' Drop the logins
                SQL = "sp_droplinkedsrvlogin '" & Replace(serverName, "'", "''") & "'"
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 30, False, False, 0)

            Else
                success = False
                errorMessage = "Linked server entry for '" & serverName & "' does not exist."
            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_DropLogins = success

    End Function

    ''' <summary>
    ''' With 'droplogins', sp_dropserver removes the server together with its login mappings, so
    ''' Database_LinkedServers_DropLogins is not needed first. A missing server is reported as a
    ''' failure rather than ignored.
    ''' </summary>
    Public Function Database_LinkedServers_DropServer(ByVal serverName As String, _
                                                      Optional ByRef errorMessage As String = "", _
                                                      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Drops a server from the SQL server linked servers

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            If Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                'Drop the server
                SQL = "sp_dropserver '" & Replace(serverName, "'", "''") & "','droplogins'"
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 30, False, False, 0)

            Else
                success = False
                errorMessage = "Linked server entry for '" & serverName & "' does not exist."
            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_DropServer = success

    End Function

    ''' <summary>
    ''' Looks the name up in sys.servers, which lists linked servers as well as the local server
    ''' entry, so the local server's own name also counts as existing. Single quotes are doubled
    ''' inside the literal. It returns False when g_DBAccess is Nothing, and never sets
    ''' errorMessage, so callers word the missing-server message themselves.
    ''' </summary>
    Public Function Database_LinkedServers_ServerExists(ByVal serverName As String, _
                                                        Optional ByRef errorMessage As String = "", _
                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        'Declare local variables
        Dim serverExists As Boolean
        Dim SQL As String

        'Get server list 
        SQL = "SELECT * FROM SYS.SERVERS WHERE [NAME]='" & Replace(serverName, "'", "''") & "'"

        If Not g_DBAccess Is Nothing Then
            serverExists = g_DBAccess.QueryHasData(SQL, connection, False, True, Nothing)

        Else
            serverExists = False
        End If

        Database_LinkedServers_ServerExists = serverExists

    End Function

    ''' <summary>
    ''' Checks connectivity only for a server that ServerExists finds; otherwise it fails with the
    ''' same not-found message as the other linked-server routines.
    ''' </summary>
    Public Function Database_LinkedServers_TestServer(ByVal serverName As String, _
                                                      Optional ByRef errorMessage As String = "", _
                                                      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Tests the connectivity with a linked server

        Dim success As Boolean
        Dim SQL As String

        ' Set Defaults to success
        success = True

        If g_DBAccess IsNot Nothing Then

            If Database_LinkedServers_ServerExists(serverName, connection:=connection) Then
                ' The name is written as a bracketed identifier, with any "]" doubled, so "a]b"
                ' becomes [a]]b].
                SQL = "sp_testlinkedserver [" & Replace(serverName, "]", "]]") & "]"
                ' The fifth argument to ExecuteSQL is 1 here, where the other linked-server
                ' commands pass 30.
                success = g_DBAccess.ExecuteSQL(SQL, errorMessage, connection, True, 1, False, False, 0)

            Else
                success = False
                errorMessage = "Linked server entry for '" & serverName & "' does not exist."
            End If

        Else
            success = False
            errorMessage = "Database not available."
        End If

        ' Assign function result
        Database_LinkedServers_TestServer = success

    End Function
    ''' <summary>
    ''' Returns the first positive LocalModelNumber among the models selected by
    ''' clsDPModel.QueryStringForTaskID for taskID. It returns 0 when none is positive, the query
    ''' string is empty, g_DBAccess is Nothing or no data set comes back.
    ''' </summary>
    Public Function Database_LocalModelNumberForTaskID(ByVal taskID As Integer, _
                                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Dim localModelNumber As Integer
		Dim sql As String

        Dim modelData As clsDPDataSetWrapper
		
		localModelNumber = 0
		
        'Get data structure values in a query string
        sql = clsDPModel.QueryStringForTaskID(taskID)

        If sql <> vbNullString AndAlso g_DBAccess IsNot Nothing Then
            modelData = g_DBAccess.GetDataSetWrapper(sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If modelData IsNot Nothing Then

                ' Any exception while reading ends the scan, and the value found so far, possibly
                ' 0, is returned. Finally closes the data set on every path, including after an
                ' exception.
                Try
                    ' The loop stops at the first positive number, so later rows are not read, and
                    ' rows holding 0 or less are passed over. Each row is wrapped in a clsDPModel
                    ' whose resources are released before moving on.
                    Do While Not modelData.EOF AndAlso (localModelNumber = 0)
                        Dim dataModel As New clsDPModel(modelData)

                        If dataModel.LocalModelNumber > 0 Then localModelNumber = dataModel.LocalModelNumber
                        dataModel.ReleaseResources()

                        modelData.MoveNext()

                    Loop
                Catch ex As Exception

                Finally
                    modelData.Close()
                    modelData = Nothing
                End Try
            End If
        End If
		
		Database_LocalModelNumberForTaskID = localModelNumber
		
	End Function

End Module
