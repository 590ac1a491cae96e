' Runs the analysis and loading steps of an import panel on a worker thread, driven by m_State.
' Thread_AnalyzeData opens or reuses a database connection, then either tests the source server or
' prescans a text or Excel file, and then, while the state is LoadingData, calls the loader for
' the source type. The database and Excel loaders here end by moving the state to LoadingDisplay
' or InternalError, which ends that loop; LoadingRestart sends it back to LoadingData for another
' pass. The SQL Server copy depends on the linked-server fields that ConnectToSourceDatabase sets,
' and Excel data without a passed array is saved to a temporary CSV file and loaded through the
' text-file loader. Each method keeps one error message and reports it once, through
' General_GenerateFailMessage.
Partial Class ctlDPPanel_ImportData
    Inherits ctlDPPanel


#Region "Testing"

    ''' <summary>
    ''' Analysing should check the validity of all definitions. At the end, if 
    ''' all requirements are filled, the status can get promoted to OK.
    ''' </summary>
    Private Sub Thread_AnalyzeData(ByVal threadController As clsDPThreadController)

        ' success and errorMessage gather the outcome of every step below, and the single report
        ' at the end uses whichever message was written last.
        Dim success As Boolean = True
        Dim errorMessage As String = ""

        ' When entry handling fails, nothing else runs: neither the connection code nor
        ' HandleThreadExit is reached, and only "HandleThreadEntry failed." is reported.
        If (threadController.HandleThreadEntry()) Then
            Try
                threadController.SetStatusText("Analyze Data", "", clsDPThreadController.StateEnum.Running)

                Dim connection As clsDPDatabaseConnectionWrapper = Nothing
                Dim connectionPreexisting As Boolean = False

                ' connection and connectionPreexisting are filled here and handed unchanged to
                ' Database_CloseConnectionIfNeeded in the Finally below, which pairs that call
                ' with this one on every exit path.
                If (Database_OpenConnectionIfNeeded(connection, connectionPreexisting, True, True, "", 0)) Then
                    Try
                        ' Only the setup states are handled here; any other state falls through to
                        ' the load loop. For example, in Database_AutotestingConnection,
                        ' ConnectToSourceDatabase sets LoadingData when a table is named, so the
                        ' loop below copies the data in this same run.
                        Select Case (m_State)

                            Case ImportStateEnum.Database_AutotestingConnection
                                If (Not ConnectToSourceDatabase()) Then
                                    success = False
                                    errorMessage = "ConnectToSourceDatabase failed."
                                End If

                            ' Both autodetect and update-format states rescan the file. Any other
                            ' source type sets success to False, which also keeps the load loop
                            ' from starting.
                            Case ImportStateEnum.File_AutodetectingFormat, ImportStateEnum.File_UpdatingFormat
                                If (m_ImportSource = ImportSourceEnum.TextFile) Then
                                    If (Not Import_TextFile_PrescanFile(threadController, connection)) Then
                                        success = False
                                        errorMessage = "Import_TextFile_PrescanFile failed."
                                    End If
                                ElseIf (m_ImportSource = ImportSourceEnum.ExcelFile) Then
                                    If (Not Import_Excel_PrescanFile(threadController, connection)) Then
                                        success = False
                                        errorMessage = "Import_Excel_PrescanFile failed."
                                    End If
                                Else
                                    success = False
                                    errorMessage = "Import source not supported for format check."
                                End If

                        End Select

                        'Avoid entering infinite loops.
                        'See bug 10248.
                        While (success AndAlso m_State = ImportStateEnum.LoadingData)
                            ' Each pass calls one loader. The database and Excel loaders move the
                            ' state away from LoadingData, so the loop normally runs once. A
                            ' failure, including an unsupported source, sets success to False and
                            ' ends it.
                            Select Case (m_ImportSource)
                                Case ImportSourceEnum.ExcelFile
                                    ' Passing Nothing as sheetData makes the Excel loader save the
                                    ' sheet to a temporary CSV and load that file through the
                                    ' text-file path.
                                    If (Not Import_Excel_ImportDataToTable(threadController, connection, Nothing)) Then
                                        success = False
                                        errorMessage = "Import_Excel_ImportDataToTable failed."
                                    End If

                                Case ImportSourceEnum.SQLServerDatabase
                                    If (Not Import_Database_CopyDataToTable(threadController, connection)) Then
                                        success = False
                                        errorMessage = "Import_Database_CopyDataToTable failed."
                                    End If

                                Case ImportSourceEnum.TextFile
                                    If (Not Import_TextFile_ImportDataToTable(threadController, connection)) Then
                                        success = False
                                        errorMessage = "Import_TextFile_ImportDataToTable failed."
                                    End If

                                Case Else
                                    success = False
                                    errorMessage = "Unsupported source type."
                            End Select

                            ' A pass that leaves the state at LoadingRestart is set back to
                            ' LoadingData, so the While condition holds again and the load runs
                            ' once more. Any other resulting state exits the loop.
                            If (m_State = ImportStateEnum.LoadingRestart) Then
                                'Allow the state machine to restart. This part is meant to be
                                'iterative, even if it doesn't appear to be so at first sight.
                                If (Not SetState(ImportStateEnum.LoadingData, "")) Then
                                    success = False
                                    errorMessage = "Could not restart load."
                                End If

                            End If
                        End While

                    Catch ex As Exception
                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection", "")
                    Finally
                        ' Runs after an exception or a failed loader as well, so the connection
                        ' obtained above is handed back on every path.
                        Database_CloseConnectionIfNeeded(connection, connectionPreexisting, True)
                    End Try
                Else
                    success = False
                    errorMessage = "Could not get connection."
                End If

            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                ' HandleThreadExit sits in the Finally so that it pairs with HandleThreadEntry
                ' even after an exception. Its failure replaces only a successful result, so an
                ' earlier, more specific error message is kept.
                If Not threadController.HandleThreadExit Then
                    If success Then
                        success = False
                        errorMessage = "HandleThreadExit failed."
                    End If
                End If
            End Try
        Else
            success = False
            errorMessage = "HandleThreadEntry failed."
        End If

        'Don't check whether thread was stopped if the thread succeeded - otherwise
        'this type of thread can never succeed because it always gets stopped at the end.
        General_GenerateFailMessage(success OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Sub
#End Region

#Region "Copy data from SQL Server table to local table"

    ''' <summary>
    ''' Runs in Database_AutotestingConnection. An alternate server is entered as a linked server
    ''' of the program's own server (a server this panel entered before under another name is
    ''' dropped first), given the login of the chosen authentication and tested. The state then
    ''' becomes LoadingData when a table is named, else Database_ConnectionTested; a failed test
    ''' gives Database_DataAccessNotEnabled when the server refuses data access, else
    ''' Database_ConnectionFailed. Returns False only when the steps could not be carried out.
    ''' </summary>
    Private Function ConnectToSourceDatabase() As Boolean

        ' success tells whether the steps could be carried out, while connected tracks whether the
        ' server answered. A refused connection therefore still returns True after a failure state
        ' is set.
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        ' connected starts True, so an empty Database_Server skips all linked-server work and goes
        ' straight to the state choice below.
        Dim connected As Boolean = True

        Try
            ' With no data source, success is False, so no state is set at all below.
            If m_ExternalDataSource Is Nothing Then
                success = False
                errorMessage = "No data source."
            ElseIf m_ExternalDataSource.Database_Server <> "" Then
                Dim serverName As String = m_ExternalDataSource.Database_Server

                ' A linked server this panel created under an earlier name is dropped first. If
                ' the drop fails, the state stays Created, and the check below still goes on to
                ' the new server because the names differ.
                If m_LinkedServer_ServerState = LinkedServerStateEnum.Created AndAlso m_LinkedServer_ConnectedName <> serverName Then
                    If Database_LinkedServers_DropServer(m_LinkedServer_ConnectedName, "", Nothing) Then
                        m_LinkedServer_ServerState = LinkedServerStateEnum.None
                    End If
                End If
                ' Login state is reset on every call, so a login tested earlier cannot let the
                ' copy step run. It reaches Tested again only after this call's test succeeds.
                m_LinkedServer_LoginState = LinkedServerLoginStateEnum.None

                ' A name that already exists is marked AlreadyExisted rather than Created, so a
                ' later call never drops it. For example: Created for "A", then a call for "B":
                ' "A" is dropped (None), and if "B" exists it becomes AlreadyExisted.
                If m_LinkedServer_ServerState = LinkedServerStateEnum.None OrElse m_LinkedServer_ConnectedName <> serverName Then
                    If Database_LinkedServers_ServerExists(serverName) Then
                        m_LinkedServer_ServerState = LinkedServerStateEnum.AlreadyExisted
                    ElseIf Database_LinkedServers_AddServer(serverName, errorMessage, Nothing) Then
                        m_LinkedServer_ServerState = LinkedServerStateEnum.Created
                    Else
                        ' When adding fails, the login and test steps are skipped. connected being
                        ' False then leads to a failure state, not to a False return.
                        connected = False
                    End If
                End If
                ' The name is recorded even when adding failed, so the next call compares against
                ' it.
                m_LinkedServer_ConnectedName = serverName

                If connected Then
                    ' Windows authentication adds a login without credentials; every other type
                    ' passes the stored login and password.
                    If m_ExternalDataSource.Database_Server_AuthenticationType = clsDPDatabaseAccess.AuthenticationTypeEnum.WindowsAuthentication Then
                        connected = Database_LinkedServers_AddLogin_WindowsAuth(serverName, errorMessage, Nothing)
                    Else
                        connected = Database_LinkedServers_AddLogin_Username(serverName, m_ExternalDataSource.Database_Server_Login, m_ExternalDataSource.Database_Server_Password, errorMessage, Nothing)
                    End If
                End If

                If connected Then
                    m_LinkedServer_LoginState = LinkedServerLoginStateEnum.Created
                    ' Any test failure gives DataAccessDenied. The message text decides below
                    ' which failure state the panel shows.
                    If Database_LinkedServers_TestServer(serverName, errorMessage, Nothing) Then
                        m_LinkedServer_LoginState = LinkedServerLoginStateEnum.Tested
                    Else
                        m_LinkedServer_LoginState = LinkedServerLoginStateEnum.DataAccessDenied
                        connected = False
                    End If
                End If
            End If

            If success Then
                ' A stop request takes precedence over every outcome, including a good test. The
                ' result of SetState is not stored in success here, so the function still returns
                ' True.
                If m_ThreadController_ImportData IsNot Nothing AndAlso m_ThreadController_ImportData.StopRequested(False) Then
                    SetState(ImportStateEnum.InternalError, "Stop Requested")
                ElseIf Not connected Then
                    ' The search ignores case. For example, a server message containing "data
                    ' access" gives Database_DataAccessNotEnabled, while any other failure text
                    ' gives Database_ConnectionFailed.
                    If InStr(errorMessage, "DATA ACCESS", CompareMethod.Text) > 0 Then
                        SetState(ImportStateEnum.Database_DataAccessNotEnabled, errorMessage)
                    Else
                        SetState(ImportStateEnum.Database_ConnectionFailed, errorMessage)
                    End If
                ElseIf m_ExternalDataSource.Database_Table <> "" Then
                    success = SetState(ImportStateEnum.LoadingData, "")
                Else
                    success = SetState(ImportStateEnum.Database_ConnectionTested, "")
                End If
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Builds a SELECT ... INTO that creates the local table from the source table, running it on
    ''' the given connection, then moves a loading state to LoadingDisplay or InternalError. SELECT
    ''' INTO creates its target, so the statement fails if that table already exists.
    ''' </summary>
    Private Function Import_Database_CopyDataToTable(ByVal threadController As clsDPThreadController, _
                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Try
            ' Example: server S, database D and table T give "SELECT * INTO <local> FROM
            ' [S].[D].dbo.[T]". With no server, the result is "FROM [D].dbo.[T]"; with neither,
            ' "FROM [T]". The local name is inserted exactly as LocalDataTableName(False) returns
            ' it.
            Dim quertText As String = "SELECT * INTO " + m_ExternalDataSource.LocalDataTableName(False) + " FROM "

            If (m_ExternalDataSource.Database_Server <> "") Then
                ' Only a login tested by ConnectToSourceDatabase in this run allows the server
                ' prefix. Otherwise, success is False, the SQL is skipped and the state block
                ' below sets InternalError.
                If (m_LinkedServer_LoginState = LinkedServerLoginStateEnum.Tested) Then
                    ' Closing brackets are doubled, so a name such as a]b becomes [a]]b], which
                    ' SQL Server reads as the identifier a]b.
                    quertText += "[" + Replace(m_ExternalDataSource.Database_Server, "]", "]]") + "]."
                Else
                    success = False
                    errorMessage = "CopyDataToTable called with untested server."
                End If
            End If

            If (m_ExternalDataSource.Database_Name <> "") Then
                quertText += "[" + Replace(m_ExternalDataSource.Database_Name, "]", "]]") + "].dbo."
            End If

            quertText += "[" + Replace(m_ExternalDataSource.Database_Table, "]", "]]") + "]"

            If (success) Then
                success = g_DBAccess.ExecuteSQL(quertText, errorMessage, connection, True, 30, False, False, 0)
            End If

            'Update state.
            If ((m_State = ImportStateEnum.LoadingData) OrElse (m_State = ImportStateEnum.LoadingData_Slow)) Then

                If threadController.StopRequested(False) Then
                    SetState(ImportStateEnum.InternalError, "Stop Requested")
                ElseIf success Then
                    ' The result of SetState becomes the return value, so a refused transition
                    ' counts as a failure.
                    success = SetState(ImportStateEnum.LoadingDisplay, "")
                Else
                    SetState(ImportStateEnum.InternalError, errorMessage)
                End If
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

#End Region

#Region "Excel - load incrementally into a destination table"

    ''' <summary>
    ''' Create the destination table if needed, then add all data to
    ''' the destination table.
    ''' At the end, all data from the file will be loaded into the table
    ''' and should be ready for interactive analysis.
    ''' </summary>
    ''' <param name="sheetData">Pass the bulk data here to load it directly. If no data is passed, the sheet is saved to a temporary file and reimported.</param>
    Private Function Import_Excel_ImportDataToTable(ByVal threadController As clsDPThreadController, _
                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                    Optional ByVal sheetData As Object(,) = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Try
            If (Not Database_ImportData_CreateTable(Me.m_ExternalDataSource, False, connection, errorMessage)) Then
                success = False
                errorMessage = "Could not create target table: " + errorMessage
            Else
                ' Load the data.
                Dim importDirectlyFromSheet As Boolean = False
                ' No array selects the file route: importDirectlyFromSheet being True means the
                ' sheet goes through a CSV file on disk.
                If (sheetData Is Nothing) Then
                    importDirectlyFromSheet = True
                End If

                ' If we are loading a file directly, we generate a csv on disk, then reimport that
                ' text file, whereas if we are passed the excel data, we load it directly.
                If (Not importDirectlyFromSheet) Then

                    If (success) Then
                        ' The array is written into the table created above, with progress
                        ' reported through m_ImportProgress.
                        If (Not Database_ImportData_ImportArrayToTable(m_ExternalDataSource, sheetData, connection, threadController, m_ImportProgress, errorMessage, False)) Then
                            success = False
                            errorMessage = "Could not load array into table: " + errorMessage
                        End If
                    End If
                Else
                    sheetData = Nothing
                    ' The table created above is dropped before the CSV route, so the text-file
                    ' loader starts with no table under LocalDataTableName.
                    g_DBAccess.DeleteTable(m_ExternalDataSource.LocalDataTableName(False), connection)

                    Dim tempDataDirectory As String = ""

                    ' The shared import directory is used only when it is set and the folder check
                    ' passes; otherwise the local temp data path is used. A trailing backslash is
                    ' added to the shared path before it is combined with the file name.
                    If (g_DBAccess.ImportSharedDirectory(Nothing) <> "") AndAlso FileSystem_FolderExists(g_DBAccess.ImportSharedDirectory(Nothing), False, False, 10, 1.0F, True) Then
                        tempDataDirectory = g_DBAccess.ImportSharedDirectory(Nothing)

                        If (tempDataDirectory.Substring(tempDataDirectory.Length - 1, 1) <> "\") Then
                            tempDataDirectory += "\"
                        End If
                    Else
                        tempDataDirectory = GetTempDataPath()
                    End If

                    Dim temporaryFileName As String = System.IO.Path.Combine(tempDataDirectory, TEMPDATAFILENAME)

                    ' The path is put on the data source only for the text import and cleared
                    ' afterwards, and the file is deleted whether that import succeeded or not.
                    ' With no data source, the file is saved and deleted, nothing is loaded and
                    ' success stays True.
                    If Import_Excel_SaveSheetToCSV(temporaryFileName) Then

                        If (m_ExternalDataSource IsNot Nothing) Then
                            m_ExternalDataSource.TemporaryFileName = temporaryFileName

                            If (Not Import_TextFile_ImportDataToTable(threadController, connection)) Then
                                success = False
                                errorMessage = "Could not import temp file: " + errorMessage
                            End If
                        End If

                        FileSystem_RemoveFile(temporaryFileName, "", False)
                        If (m_ExternalDataSource IsNot Nothing) Then
                            m_ExternalDataSource.TemporaryFileName = ""
                        End If
                    Else
                        success = False
                        errorMessage = "Failed to save sheet to temp file."
                    End If

                End If
            End If

        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        'Update state.
        If ((m_State = ImportStateEnum.LoadingData) OrElse (m_State = ImportStateEnum.LoadingData_Slow)) Then

            If threadController.StopRequested(False) Then
                SetState(ImportStateEnum.InternalError, "Stop Requested")
            ElseIf success Then
                success = SetState(ImportStateEnum.LoadingDisplay, "")
            Else
                SetState(ImportStateEnum.InternalError, errorMessage)
            End If
        Else
            success = False
            errorMessage = "Not in importing state."
        End If

        ' A stop request suppresses the failure message, because the state has already been set to
        ' InternalError with "Stop Requested".
        General_GenerateFailMessage(success OrElse threadController.StopRequested(False), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function
#End Region

End Class
