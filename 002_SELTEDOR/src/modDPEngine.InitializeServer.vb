' Brings the engine's database up at startup and reports each stage as a Boolean result plus an
' error message. The entry function first has the shared access object built and the tables
' verified, retrying the connection when a database is being created. It then opens one connection
' and runs client registration, the version check, processing verification, default data
' allocation checks and performance monitor setup in that order, each gated on the previous stage
' succeeding. Progress goes to a prompt window during creation and to the splash screen otherwise.
' Module flags such as the version-verified and evaluate-as-agent flags persist between calls, and
' a failed creation deletes the new database from the server.
Option Strict On
Option Explicit On

Imports SelraDor.IO
Imports SelraDor.Math
Imports SelraDor.NeuralNetworks

Imports System.Management
Imports System.Threading
Imports System.Web.Services
Imports System.Reflection
Imports System.Security.Principal

Partial Friend Module modDPEngine

    '---------------------------------------------------------------------
    ' DPE Engine - Main Module
    '---------------------------------------------------------------------

    'The actual database connection information used to initialize the database 

    'We are in an Evaluation state and have no licensed computers 
    'and therefore will process as an agent

    '---------------------------------------------------------------------
    ' Startup: Verify Database
    '
    '   Verify that all required tables exist.
    '---------------------------------------------------------------------
    Private Function InitializeServer_AccessDatabase(ByVal creatingDatabase As Boolean, _
                                         Optional ByRef errorMessage As String = "") As Boolean

        ' success starts True and this function only ever clears it, so the first failure skips
        ' every later stage while errorMessage keeps the most recently set failure text.
        Dim success As Boolean = True

        ' errorMessage is ByRef, so it is reset here to keep a caller's earlier text from
        ' surviving a successful run.
        errorMessage = ""

        ' allowUpgrade is fixed to True and handed to the version check; waitToContinue is filled
        ' by that check through its ByRef parameter.
        Dim allowUpgrade As Boolean = True
        Dim waitToContinue As Boolean = False

        ' promptStatus stays Nothing unless a database is being created, and every later progress
        ' step tests it to choose between the prompt window and a splash screen status.
        Dim promptStatus As frmDPPromptStatus = Nothing

        ' When the login flag is not set, no form is shown and no connection is attempted; the
        ' function returns False with a message.
        If l_HaveLoginInformation Then

            If creatingDatabase Then
                promptStatus = New frmDPPromptStatus("Creating Database", _
                                        "Your NeuroSolutions Infinity database is being initialized. This may take a few minutes.", _
                                        True)
                promptStatus.Show()
                ' The maximum of 50 is the scale advanced by the IncrementStatus calls below and
                ' by the table verification, which receives the same form.
                promptStatus.SetStatusMaximum(50)
                Status_Sleep(0.1)
            Else
                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.AccessingDatabase)
            End If

            ' The outer Try catches failures from verification and connection handling alike, and
            ' its Finally runs the creation cleanup even after an exception.
            Try
                'verify database
                If Not InitializeServer_VerifyDatabase(errorMessage, creatingDatabase, promptStatus) Then
                    success = False
                    errorMessage = "Verify database failed: " & errorMessage
                Else
                    Dim dbConnected As Boolean = False
                    Dim dbConnection As clsDPDatabaseConnectionWrapper = Nothing
                    ' A connection separate from the one used during table verification is opened
                    ' here, and the dbConnected flag it sets is handed back to
                    ' Database_CloseConnectionIfNeeded in the Finally below.
                    If Database_OpenConnectionIfNeeded(dbConnection, dbConnected, True, True) Then
                        Try
                            'increment status
                            If promptStatus IsNot Nothing Then
                                ' In creation mode a False return from IncrementStatus counts as a
                                ' failure and stops the remaining stages.
                                If Not promptStatus.IncrementStatus() Then
                                    errorMessage = "Could not increment status."
                                    success = False
                                End If
                            Else
                                Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase_RegisterClient)
                            End If

                            'determine if we are in evaluation mode
                            If Engine_IsInEvaluationMode() AndAlso Database_HaveLicensedComputers(dbConnection) Then
                                l_EvaluateAsAgent = True
                            End If

                            'register client
                            If Not InitializeEngine_RegisterClient(errorMessage, dbConnection) Then
                                success = False
                                errorMessage = "Could not register client: " & errorMessage
                            End If

                            ' Each following stage sits inside If success, so a failure at any
                            ' point skips the rest but still reaches the Finally that closes the
                            ' connection.
                            If success Then
                                'increment status
                                If promptStatus IsNot Nothing Then
                                    If Not promptStatus.IncrementStatus() Then
                                        errorMessage = "Could not increment status."
                                        success = False
                                    End If
                                Else
                                    Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase_DatabaseVersion)
                                End If

                                'check/update database version
                                If Not InitializeServer_CheckDatabaseVersion(allowUpgrade, waitToContinue, dbConnection) Then
                                    success = False
                                    errorMessage = "Could not check database version."
                                End If
                            End If

                            If success Then
                                'increment status
                                If promptStatus IsNot Nothing Then
                                    If Not promptStatus.IncrementStatus() Then
                                        success = False
                                        errorMessage = "Could not increment status."
                                    End If
                                Else
                                    Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase_VerifyProcessing)
                                End If

                                'verify processing
                                If Not InitializeServer_VerifyProcessing(errorMessage, dbConnection) Then
                                    success = False
                                    errorMessage = "Verify processing definitions failed: " & errorMessage
                                End If
                            End If

                            If success Then
                                'increment status
                                If promptStatus IsNot Nothing Then
                                    If Not promptStatus.IncrementStatus() Then
                                        success = False
                                        errorMessage = "Could not increment status."
                                    End If
                                Else
                                    Engine_RequestSplashScreenStatus(frmDPSplashScreen.SplashScreenStatus.CheckingDatabase_DataAllocations)
                                End If

                                'verify default data allocations
                                If Not InitializeServer_VerifyDefaultDataAllocations(errorMessage, dbConnection) Then
                                    success = False
                                    errorMessage = "Verify default training sets failed: " & errorMessage
                                End If
                            End If

                            'initialize performance monitor
                            If success AndAlso Not InitializeEngine_PerformanceMonitor(errorMessage) Then
                                success = False
                                errorMessage = "Initialize performance monitor failed: " & errorMessage
                            End If

                            If success Then
                                'Set to previous state
                                Dim lastEngineState As clsDPComputer.ComputerStateEnum = CType(GetComputerSetting("Last Processing State", 0), clsDPComputer.ComputerStateEnum)

                                ' Example: a last state of Offline or ShutdownRequested restarts
                                ' the engine in Connected_Processing; any other stored value,
                                ' Connected_Processing included, starts it in Connected_Paused
                                ' with an info message naming that state.
                                If lastEngineState = clsDPComputer.ComputerStateEnum.Offline OrElse
                                lastEngineState = clsDPComputer.ComputerStateEnum.ShutdownRequested Then

                                    'Doesn't make sense to initialize system to a temporary state 
                                    SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Processing, True)

                                Else
                                    'For this initial launch - don't start up in Processing state - just sit paused
                                    Dim message As String = "Starting in paused state since last state is " & clsDPComputer.ComputerStateEnumString(lastEngineState) & "."
                                    GenerateMessage(message, clsDPMessage.MessageSeverity.Severity_Info)
                                    SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Paused, True)
                                End If

                                ' The status start time is recorded only after every stage
                                ' succeeded.
                                l_Status_StartTime = Now

                            ElseIf promptStatus IsNot Nothing AndAlso promptStatus.IsCancelled Then
                                errorMessage = "Initialization cancelled."
                            End If
                        Catch ex As Exception
                            success = False
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, , )
                        Finally
                            ' A close failure overrides both the result and the message, so an
                            ' otherwise successful run still returns False when the connection
                            ' cannot be closed.
                            If Not Database_CloseConnectionIfNeeded(dbConnection, dbConnected) Then
                                success = False
                                errorMessage = "Could not close connection."
                            End If
                        End Try
                    Else
                        errorMessage = "Could not obtain connection."
                        success = False
                    End If
                End If
            Catch ex As Exception
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, , )
                success = False
            Finally
                ' In creation mode the prompt form is closed on every path, and on any failure,
                ' cancellation included, the newly created database is deleted from the server.
                If creatingDatabase Then
                    If promptStatus IsNot Nothing Then promptStatus.Close()

                    If Not success Then
                        g_DBAccess.DeleteDatabaseOnServer()
                    End If
                End If
            End Try
        Else
            success = False
            errorMessage = "No database connection information."
        End If

        Return success
    End Function

    ''' <summary>
    ''' Reads the database version into l_DatabaseVersion, then asks the access object to check it,
    ''' passing allowUpgrade along and receiving waitToContinue back by reference. When no
    ''' connection is supplied, Database_OpenConnectionIfNeeded provides one, and the dbConnected
    ''' flag it sets is given to the close call afterwards.
    ''' </summary>
    Private Function InitializeServer_CheckDatabaseVersion(ByVal allowUpgrade As Boolean, _
                                                           ByRef waitToContinue As Boolean, _
                                                           Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Once a check has succeeded, l_DatabaseVersionVerified makes every later call return True
        ' at once without opening a connection.
        If l_DatabaseVersionVerified Then Return True

        Dim dbConnected As Boolean = False
        Dim success As Boolean = True
        ' errorMessage is local here, so failure text reaches General_GenerateFailMessage at the
        ' end but never the caller.
        Dim errorMessage As String = ""

        If Database_OpenConnectionIfNeeded(connection, dbConnected) Then
            Try
                ' The version is stored even when the CheckVersion call that follows fails.
                l_DatabaseVersion = CType(g_DBAccess.DatabaseVersion(connection), Integer)

                success = g_DBAccess.CheckVersion(connection, waitToContinue, allowUpgrade)
                If Not success Then
                    errorMessage = "Could not check/update database version."
                Else
                    ' The flag is set only after CheckVersion succeeds, so a failed check is
                    ' repeated on the next call.
                    l_DatabaseVersionVerified = True
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, , )
            End Try

            ' The close sits after the Try rather than in a Finally; because the Catch above
            ' swallows exceptions, it still runs on that path.
            If Not Database_CloseConnectionIfNeeded(connection, dbConnected) Then
                success = False
                errorMessage = "Could not close connection."
            End If
        Else
            success = False
            errorMessage = "Could not open connection."
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)
        Return success
    End Function

    ''' <summary>
    ''' Builds the shared g_DBAccess object from the startup server, authentication type, user name
    ''' and password fields, routes its generated messages to HandleMessageGenerated, and copies the
    ''' computer ID across when one is set. A later call finds g_DBAccess already assigned and does
    ''' nothing, so settings changed after the first call are not picked up; as written the function
    ''' returns True in every case.
    ''' </summary>
    Private Function InitializeServer_CreateDBAccess() As Boolean
        Dim success As Boolean = True

        If g_DBAccess Is Nothing Then
            g_DBAccess = New clsDPDatabaseAccess_SQLServer(l_Startup_DB_Server, _
                                            l_Startup_DB_AuthenticationType, _
                                            l_Startup_DB_Username, _
                                            l_Startup_DB_Password)
            ' The delegate is kept in a module field as well as being registered with the access
            ' object.
            l_DB_MessageGenerated_Delegate = AddressOf HandleMessageGenerated
            g_DBAccess.NotifyOnMessageGenerated(l_DB_MessageGenerated_Delegate)

            ' Only a positive ID is copied; otherwise the access object's DatabaseComputerID is
            ' left as it was.
            If l_MyComputerID > 0 Then g_DBAccess.DatabaseComputerID = l_MyComputerID
        End If

        Return success
    End Function

    ''' <summary>
    ''' Walks every default quality level from Fastest to Best and checks four default records for
    ''' each: experiment and project usage, each in sequential and non-sequential form, so N quality
    ''' levels make 4 × N checks. No failure stops the loop, so later records are still checked; the
    ''' result is False if any check failed, and errorMessage holds the text from the last failing
    ''' one.
    ''' </summary>
    Private Function InitializeServer_VerifyDefaultDataAllocations(Optional ByRef errorMessage As String = "", _
                                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Try
            For quality As clsDPDataAllocation.DefaultQualityEnum = clsDPDataAllocation.DefaultQualityEnum.Fastest To clsDPDataAllocation.DefaultQualityEnum.Best
                If Not InitializeServer_VerifyDefaultDataAllocationRecord(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, quality, True, errorMessage, connection) Then success = False
                If Not InitializeServer_VerifyDefaultDataAllocationRecord(clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation, quality, False, errorMessage, connection) Then success = False
                If Not InitializeServer_VerifyDefaultDataAllocationRecord(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, quality, True, errorMessage, connection) Then success = False
                If Not InitializeServer_VerifyDefaultDataAllocationRecord(clsDPDataAllocation.UsageTypeEnum.ProjectAllocation, quality, False, errorMessage, connection) Then success = False
            Next quality
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, , )
        End Try

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)
        Return success
    End Function

    ''' <summary>
    ''' Builds the system default allocation in memory for the given usage, quality and sequential
    ''' flag, then compares it with the stored record returned by
    ''' Database_DataAllocationForDefaults. With nothing stored, the new object is added; with a
    ''' stored record that is not equivalent, that existing record is reset through
    ''' SetToSystemDefaults and written back instead of a new one being added; an equivalent stored
    ''' record is left untouched.
    ''' </summary>
    Private Function InitializeServer_VerifyDefaultDataAllocationRecord(ByVal usage As clsDPDataAllocation.UsageTypeEnum, _
                                                                        ByVal quality As clsDPDataAllocation.DefaultQualityEnum, _
                                                                        ByVal sequential As Boolean, _
                                                                        Optional ByRef errorMessage As String = "", _
                                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        Try
            Dim newDataAllocation As clsDPDataAllocation = New clsDPDataAllocation(usage, quality, sequential, True, connection)
            Dim dbDataAllocation As clsDPDataAllocation = Database_DataAllocationForDefaults(usage, quality, sequential, connection)
            If dbDataAllocation Is Nothing Then
                If Not newDataAllocation.Storage_Add(connection) Then
                    success = False
                    errorMessage = "Could not add new default data allocation."
                End If
            Else
                If Not newDataAllocation.IsEquivalent(dbDataAllocation) Then
                    If dbDataAllocation.SetToSystemDefaults(usage, quality, sequential) Then
                        dbDataAllocation.Storage_Write(connection)
                    Else
                        success = False
                        errorMessage = "Could not update default data allocation."
                    End If
                End If
            End If
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, , )
        End Try

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)
        Return success
    End Function

    ''' <summary>
    ''' Ensures the shared access object exists, then opens a connection and runs
    ''' Database_VerifyTables, which also receives the prompt form for progress. Outside creation
    ''' mode a single failed open ends the function with False. In creation mode a failed open waits
    ''' one second through Status_Sleep and tries again, for at most five attempts.
    ''' </summary>
    Private Function InitializeServer_VerifyDatabase(Optional ByRef errorMessage As String = "", _
                                                Optional ByVal onCreate As Boolean = False, _
                                                Optional ByRef promptStatus As frmDPPromptStatus = Nothing) As Boolean

        Dim success As Boolean = True

        Try
            'initialize the server database access object first
            If Not InitializeServer_CreateDBAccess() Then
                success = False
                errorMessage = "InitializeServer_CreateDBAccess failed."
            End If

            If success Then
                Dim connectedCount As Integer = 0
                Dim sleep As Boolean = False
                ' The loop always runs once because connectedCount starts at 0, and it repeats
                ' only after a failed open in creation mode with fewer than five attempts made.
                ' Example: opens fail on attempts 1 to 4 and succeed on 5, so tables are verified
                ' on the fifth pass; if attempt 5 also fails, success becomes 5 < 5, which is
                ' False, and the loop ends.
                While connectedCount = 0 OrElse (sleep AndAlso connectedCount < 5)
                    connectedCount += 1
                    ' sleep is cleared at the start of each pass, so a successful open, or a
                    ' failure outside creation mode, ends the loop after that pass.
                    sleep = False
                    Dim dbConnected As Boolean = False
                    Dim dbConnection As clsDPDatabaseConnectionWrapper = Nothing
                    If Database_OpenConnectionIfNeeded(dbConnection, dbConnected, True, True, "", 60) Then
                        Try
                            'create/verify the required tables
                            If Not Database_VerifyTables(errorMessage, dbConnection, promptStatus) Then
                                success = False
                                errorMessage = "Database_VerifyTables failed: " & errorMessage
                            End If
                        Catch ex As Exception
                            success = False
                            ' The "inner" and "outer" labels in the exception text separate a
                            ' failure during table verification from one in setup or in the retry
                            ' loop itself.
                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "inner")
                        Finally
                            If Not Database_CloseConnectionIfNeeded(dbConnection, dbConnected) Then
                                success = False
                                errorMessage = "Could not close connection."
                            End If
                        End Try
                    Else
                        success = False
                        errorMessage = "Could not open database connection."

                        If onCreate Then
                            sleep = True
                            Status_Sleep(1, , True, True)
                            ' While creating, a failed open before the last attempt only schedules
                            ' another attempt. The error message set above is left in place.
                            success = (connectedCount < 5)
                        End If
                    End If
                End While
            End If
        Catch ex As Exception
            success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, "outer")
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Runs five sub-stages in a fixed order (tree nodes, parameter enums, definitions, default
    ''' lists, user lists) and stops at the first that fails, prefixing that stage's name to its
    ''' message. Definitions are verified before the default lists, which read every stored
    ''' definition back from the database.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing(Optional ByRef errorMessage As String = "", _
                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        'populate the tree nodes
        If Not InitializeServer_VerifyProcessing_TreeNodes(errorMessage, connection) Then
            errorMessage = "TreeNodes: " & errorMessage
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_ParameterEnums(errorMessage, connection) Then
            errorMessage = "ParameterEnums: " & errorMessage
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_Definitions(errorMessage, connection) Then
            errorMessage = "Definitions: " & errorMessage
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_DefaultLists(errorMessage) Then
            errorMessage = "DefaultLists: " & errorMessage
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_UserLists(errorMessage) Then
            errorMessage = "UserLists: " & errorMessage
            success = False
        End If

        ' General_GenerateFailMessage receives success and the message on every path, so whether
        ' anything is reported is decided inside it.
        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)
        Return success
    End Function

    ''' <summary>
    ''' Loads every processing definition and keeps only those of internal-function or internal
    ''' CSWDLL neural type. Then, for each default list type, it makes sure a list exists and, for
    ''' lists that need updating, verifies one list item per kept definition before updating the
    ''' list's counts and marking it up to date.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_DefaultLists(Optional ByRef errorMessage As String = "", _
                                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' The trace message is produced only while init tracing is active.
        If Engine_InitTraceActive() Then General_GenerateMessage("InitTrace: Verify Processing: Default Lists", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)

        ' generate processing lists for default parameter combinations
        Dim definitions As New List(Of clsDPProcessingDefinition)
        Dim queryString As String = clsDPProcessingDefinition.QueryStringForAllDefinitions()

        ' An empty query string counts as a failure before any database call is made.
        If queryString <> "" Then
            Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, MAXIMUM_WORKTIME_MAINTENANCE_MINUTES, True, False)
            If dataSet IsNot Nothing Then
                Try
                    ' Rows are read forward to EOF; each row is built into a definition before the
                    ' type filter, and MoveNext also runs for rows that are filtered out.
                    While Not dataSet.EOF AndAlso success
                        Dim definition As clsDPProcessingDefinition = New clsDPProcessingDefinition(dataSet)

                        'for non-end-user processing, we can only handle internal functions and csw as neural network
                        If (definition.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal OrElse _
                            definition.ProcessingType = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL) Then
                            definitions.Add(definition)
                        End If

                        dataSet.MoveNext()
                    End While
                Catch ex As Exception
                    success = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
                Finally
                    ' The dataset is closed whether reading finished normally or threw.
                    dataSet.Close()
                    dataSet = Nothing
                End Try
            Else
                success = False
                errorMessage = "Could not load definitions."
            End If
        Else
            success = False
            errorMessage = "Could not get definition query."
        End If

        If success Then
            ' Each default type from NonTemporal through Temporal gets its list,
            ' fetched from the database or newly created. Only lists reporting RequiresUpdate are
            ' rebuilt.
            For defaultType As clsDPProcessingList.DefaultTypeEnum = clsDPProcessingList.DefaultTypeEnum.NonTemporal To clsDPProcessingList.DefaultTypeEnum.Temporal
                Dim processingList As clsDPProcessingList = Database_ProcessingListForDefaultProcessing(defaultType, connection)
                ' A list not yet stored is created in memory for its default type, and its
                ' RequiresUpdate then decides whether it is built.
                If processingList Is Nothing Then processingList = New clsDPProcessingList(defaultType, connection)

                If processingList.RequiresUpdate Then
                    For Each definition As clsDPProcessingDefinition In definitions
                        ' A stub initialization failure sets success False, and the Exit For below
                        ' then ends the definition loop for this list.
                        If Not definition.InitializeListItemParameterStubs() Then
                            success = False
                            errorMessage = "Could not initialize list item parameter stubs."
                        End If

                        Dim systemTreeNodeID As clsDPProcessingTreeNode.SystemTreeNodeEnum = Database_SystemTreeNodeIDForProcessingTreeNodeID(definition.ProcessingTreeNodeID, connection)
                        Dim addDefinition As Boolean = True

                        ' Definitions needing sequential input are left out of the NonTemporal
                        ' list only, so such a definition is still verified for the Temporal list.
                        If definition.InputMustBeSequential AndAlso defaultType = clsDPProcessingList.DefaultTypeEnum.NonTemporal Then addDefinition = False
                        If addDefinition Then
                            ' The item check is skipped once success is False, and it receives the
                            ' list ID converted with CInt.
                            If success AndAlso Not InitializeServer_VerifyProcessing_Lists_VerifyListItem(CInt(processingList.ID), definition, errorMessage, connection) Then
                                success = False
                                errorMessage = "VerifyListItem failed: " & errorMessage
                            End If
                        End If

                        If Not success Then Exit For
                    Next definition

                    ' Counts are updated even after a failure in the item loop, but MarkUpToDate
                    ' runs only when everything succeeded. The outer loop does not stop on
                    ' failure: each later list that needs updating exits at its first definition,
                    ' has its counts updated and is left unmarked.
                    If Not processingList.UpdateCounts(connection) Then success = False
                    If success Then success = processingList.MarkUpToDate(connection)
                End If
            Next defaultType
        End If

        Return success
    End Function

    ''' <summary>
    ''' Verifies function definitions, then input projections, then neural networks, stopping at the
    ''' first failure. Each sub-call writes its own text into errorMessage, and the combined result
    ''' is reported once through General_GenerateFailMessage.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessing_Definitions(Optional ByRef errorMessage As String = "", _
                                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        If Engine_InitTraceActive() Then General_GenerateMessage("InitTrace: Verify Processing: Definitions", clsDPMessage.MessageSeverity.Severity_Debug_Info, connection)

        If Not InitializeServer_VerifyProcessing_Definitions_Functions(errorMessage, connection) Then
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_Definitions_InputProjections(errorMessage, connection) Then
            success = False
        ElseIf Not InitializeServer_VerifyProcessing_Definitions_NeuralNetworks(errorMessage, connection) Then
            success = False
        End If

        General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, errorMessage)
        Return success
    End Function

End Module
