' Loads production-related records from the database through the shared g_DBAccess object:
' processing list items and their parameters, processing tree nodes, production definitions,
' outputs, column weights and routing tables. It also registers a computer, decides whether
' maintenance is due, checks whether score propagation is needed and maps an output column back to
' its source column. Most lookups follow one path. A class builds a query string, g_DBAccess
' returns a read-only data set wrapper, and the first row (or every row) becomes an object. The
' wrapper is closed in a Finally block, and General_GenerateFailMessage is called last with a
' success flag and any error text. A successful query with no rows returns Nothing or 0 without
' counting as a failure, while a missing database, a failed query or an exception clears both the
' result and the flag.
Imports System.Collections.Generic
Imports System.Reflection

Partial Module modDPDatabase

    ''' <summary>
    ''' Returns the processing list item matching both the list ID and the definition ID, or Nothing
    ''' when no row matches or any step fails.
    ''' </summary>
    Public Function Database_ProcessingListItemForListIDAndDefinitionID(
      ByVal listID As Integer,
      ByVal defID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItem

        ' Success flag handed to General_GenerateFailMessage at the end: it starts True and is set
        ' False on every failure path, while a query that returns no rows leaves it True.
        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        ' Default result, so a successful query with no rows returns Nothing.
        Database_ProcessingListItemForListIDAndDefinitionID = Nothing

        queryString = clsDPProcessingListItem.QueryStringForListIDAndDefinitionID(listID, defID)
        ' An empty query string and a missing g_DBAccess both skip the query and are reported as
        ' "Database not available."
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            ' Requests a read-only, no-lock data set for the query, passing along the caller's
            ' connection wrapper if one was given.
            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    ' Only the first row is used; any further rows are ignored.
                    If Not dataStatic.EOF Then
                        Database_ProcessingListItemForListIDAndDefinitionID = New clsDPProcessingListItem(dataStatic)
                    End If
                Catch ex As Exception
                    ' An exception while building the object is turned into message text here, and
                    ' the Finally block still closes the wrapper afterwards.
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    ' Runs on success and on exception alike, so the data set is always closed
                    ' before the fail message is generated.
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                ' A Nothing wrapper means the query itself failed, so the error text comes from
                ' g_DBAccess.GetLastError with a context label.
                errorMessage = g_DBAccess.GetLastError("Load list item.")
            End If

            ' Clears any object built before a failure, so callers only receive a result when the
            ' whole load succeeded.
            If Not useFailMessage Then
                Database_ProcessingListItemForListIDAndDefinitionID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        ' Reached on every path, with the success flag and whatever error text was collected.
        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Same load pattern as the list item lookup, keyed only by the parameter ID; the result is
    ''' Nothing when no row matches or on failure.
    ''' </summary>
    Public Function Database_ProcessingListItemParameterForID(
      ByVal parmID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItemParameter

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProcessingListItemParameterForID = Nothing

        ' An empty query string from the builder is treated the same as an unavailable database.
        queryString = clsDPProcessingListItemParameter.QueryStringForID(parmID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    ' Only the first returned row is turned into a parameter object.
                    If Not dataStatic.EOF Then
                        Database_ProcessingListItemParameterForID = New clsDPProcessingListItemParameter(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load list item.")
            End If

            If Not useFailMessage Then
                Database_ProcessingListItemParameterForID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Returns every parameter row for the given list item and definition parameter: an empty list
    ''' when the query returns no rows, and Nothing on any failure.
    ''' </summary>
    Public Function Database_ProcessingListItemParametersForListItemIDAndParameterID(
      ByVal listItemID As Integer,
      ByVal parmID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPProcessingListItemParameter)

        ' Created before anything else so that a successful query with no rows returns an empty
        ' list instead of Nothing.
        Database_ProcessingListItemParametersForListItemIDAndParameterID = New List(Of clsDPProcessingListItemParameter)

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        queryString = clsDPProcessingListItemParameter.QueryStringForListItemIDAndDefinitionParameterID(listItemID, parmID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    ' Walks all rows; MoveNext has to stay at the end of the loop body or the loop
                    ' never reaches EOF.
                    While Not dataStatic.EOF
                        Database_ProcessingListItemParametersForListItemIDAndParameterID.Add(New clsDPProcessingListItemParameter(dataStatic))

                        dataStatic.MoveNext()
                    End While
                Catch ex As Exception
                    ' If one row fails to load, the rows already added are discarded below because
                    ' the whole result becomes Nothing.
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load list item parameter.")
            End If

            If Not useFailMessage Then
                ' Nothing, rather than an empty list, is how callers can tell a failure from a
                ' query with no matching rows.
                Database_ProcessingListItemParametersForListItemIDAndParameterID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function
    ''' <summary>
    ''' Loads the experiment and asks it for its processing seconds over the same connection; a
    ''' missing experiment gives 0, so a zero result does not distinguish "not found" from "no
    ''' processing time".
    ''' </summary>
    Public Function Database_ProcessingSecondsForExperimentID(ByVal experimentID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Dim experiment As clsDPExperiment = Database_ExperimentForID(experimentID, connection)
        If Not experiment Is Nothing Then
            ' If ProcessingSeconds is fractional, CInt rounds to the nearest integer with halves
            ' going to the even number, so 2.5 becomes 2 and 3.5 becomes 4.
            Database_ProcessingSecondsForExperimentID = CInt(experiment.ProcessingSeconds(connection))
        Else
            Database_ProcessingSecondsForExperimentID = 0
        End If

    End Function

    ''' <summary>
    ''' Loads one processing tree node by ID, returning Nothing when no row matches or on failure.
    ''' </summary>
    Public Function Database_ProcessingTreeNodeForID(
      ByVal treeNodeID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingTreeNode

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProcessingTreeNodeForID = Nothing

        queryString = clsDPProcessingTreeNode.QueryStringForID(treeNodeID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        Database_ProcessingTreeNodeForID = New clsDPProcessingTreeNode(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                ' A Nothing wrapper means the query failed, and the text from GetLastError becomes
                ' the reported error.
                errorMessage = g_DBAccess.GetLastError("Load processing tree node.")
            End If

            If Not useFailMessage Then
                Database_ProcessingTreeNodeForID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Looks up a processing tree node by its system key string, with the same result rules as the
    ''' lookup by ID.
    ''' </summary>
    Public Function Database_ProcessingTreeNodeForSystemKey(
      ByVal key As String,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingTreeNode

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProcessingTreeNodeForSystemKey = Nothing

        queryString = clsDPProcessingTreeNode.QueryStringForSystemKey(key)
        ' The key is only used through the query builder; an empty query string it produces counts
        ' as an unavailable database.
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        Database_ProcessingTreeNodeForSystemKey = New clsDPProcessingTreeNode(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load processing tree node.")
            End If

            If Not useFailMessage Then
                Database_ProcessingTreeNodeForSystemKey = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Resolves a system tree node enum value to its database ID; 0 means not found or failed.
    ''' </summary>
    Public Function Database_ProcessingTreeNodeIDForSystemTreeNode(
      ByVal treeNode As clsDPProcessingTreeNode.SystemTreeNodeEnum,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProcessingTreeNodeIDForSystemTreeNode = 0

        ' The enum is first mapped to its key string, then the same key query used by
        ' Database_ProcessingTreeNodeForSystemKey runs.
        queryString = clsDPProcessingTreeNode.QueryStringForSystemKey(clsDPProcessingTreeNode.SystemTreeNodeEnumKey(treeNode))
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        ' A full tree node object is built only to read its ID from the first row.
                        Dim treeNodeItem As New clsDPProcessingTreeNode(dataStatic)
                        Database_ProcessingTreeNodeIDForSystemTreeNode = CInt(treeNodeItem.ID)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load processing tree node.")
            End If

            If Not useFailMessage Then
                ' Resets to 0 so that a failure never returns a partly obtained ID.
                Database_ProcessingTreeNodeIDForSystemTreeNode = 0
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function
    ''' <summary>
    ''' Returns the production definition for a model and weight type, using only the first matching
    ''' row, or Nothing when none matches or on failure.
    ''' </summary>
    Public Function Database_ProductionDefinitionForModelID(
      ByVal modelID As Integer,
      ByVal weightType As clsDPProductionDefinition.WeightTypeEnum,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionDefinition

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProductionDefinitionForModelID = Nothing

        queryString = clsDPProductionDefinition.QueryStringForModelIDAndWeightType(modelID, weightType)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    ' A query that returns no row leaves the result Nothing without marking a
                    ' failure.
                    If Not dataStatic.EOF Then
                        Database_ProductionDefinitionForModelID = New clsDPProductionDefinition(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load production definition.")
            End If

            If Not useFailMessage Then
                Database_ProductionDefinitionForModelID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Loads a production definition by its ID with the same first-row and failure rules as the
    ''' model lookup.
    ''' </summary>
    Public Function Database_ProductionDefinitionForID(
      ByVal defID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionDefinition

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProductionDefinitionForID = Nothing

        queryString = clsDPProductionDefinition.QueryStringForID(defID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        Database_ProductionDefinitionForID = New clsDPProductionDefinition(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load production definition.")
            End If

            If Not useFailMessage Then
                Database_ProductionDefinitionForID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Returns the definition's name through Database_ProductionDefinitionForID, or an empty string
    ''' when the definition is not found or could not be loaded; failure reporting happens inside
    ''' that call.
    ''' </summary>
    Public Function Database_ProductionDefinitionNameForID(
      ByVal defID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim productionDefinitionItem As clsDPProductionDefinition

        ' The caller's connection wrapper is passed on, so both calls use the same connection.
        productionDefinitionItem = Database_ProductionDefinitionForID(defID, connection)
        If Not productionDefinitionItem Is Nothing Then
            Database_ProductionDefinitionNameForID = productionDefinitionItem.Name
        Else
            Database_ProductionDefinitionNameForID = ""
        End If

    End Function

    ''' <summary>
    ''' Returns the production output matching a production definition and an external data source;
    ''' both IDs go into the query builder, and only the first row is read.
    ''' </summary>
    Public Function Database_ProductionOutputForProductionDefinitionAndExternalDataSource(
      ByVal defID As Integer,
      ByVal externalDataSourceID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionOutput

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        Database_ProductionOutputForProductionDefinitionAndExternalDataSource = Nothing

        ' The query builder receives the external data source ID as well as the definition ID, so
        ' the output must match both.
        queryString = clsDPProductionOutput.QueryStringForProductionDefinitionID(defID, externalDataSourceID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        Database_ProductionOutputForProductionDefinitionAndExternalDataSource = New clsDPProductionOutput(dataStatic)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load production definition.")
            End If

            If Not useFailMessage Then
                Database_ProductionOutputForProductionDefinitionAndExternalDataSource = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Loads the column weights for a production column; when createIfNotFound is True and the ID
    ''' is positive, a missing row produces a new weights object instead of Nothing.
    ''' </summary>
    Public Function Database_ProductionColumnWeightsForProductionColumnID(
      ByVal columnID As Integer,
      Optional ByVal createIfNotFound As Boolean = False,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionColumnWeights

        Dim useFailMessage As Boolean = True
        Dim errorMessage As String = String.Empty

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        ' Set only when the query succeeded and returned no row, which is the one case where a new
        ' weights object may be created.
        Dim noRecords As Boolean = False

        Database_ProductionColumnWeightsForProductionColumnID = Nothing

        queryString = clsDPProductionColumnWeights.QueryStringForProductionColumnID(columnID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then

            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then

                Try
                    If Not dataStatic.EOF Then
                        Database_ProductionColumnWeightsForProductionColumnID = New clsDPProductionColumnWeights(dataStatic)
                    Else
                        noRecords = True
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try

            Else
                useFailMessage = False
                errorMessage = g_DBAccess.GetLastError("Load ProductionColumn weights.")
            End If

            ' Create weights item if it was not found and creation is requested
            If noRecords Then
                ' Example: columnID 12 with no stored row and createIfNotFound True builds a new
                ' weights object for column 12 with an empty string argument; columnID 0, or
                ' createIfNotFound False, leaves the result Nothing.
                If createIfNotFound AndAlso columnID > 0 Then
                    Database_ProductionColumnWeightsForProductionColumnID = New clsDPProductionColumnWeights(columnID, "", connection)
                End If
            End If

            ' Still checked after the creation step, but noRecords is never set on an error path,
            ' so a newly created object is not cleared here.
            If Not useFailMessage Then
                Database_ProductionColumnWeightsForProductionColumnID = Nothing
            End If
        Else
            useFailMessage = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, errorMessage)

    End Function

    ''' <summary>
    ''' Finds the computer by name and updates its state, or creates it when it is absent, returning
    ''' its ID through computerID; the Boolean result is False if any step fails.
    ''' </summary>
    Public Function Database_RegisterComputer(
      ByVal computerName As String,
      ByVal computerType As clsDPComputer.ComputerTypeEnum,
      ByVal currentState As clsDPComputer.ComputerStateEnum,
      ByRef computerID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim dataStatic As clsDPDataSetWrapper
        Dim queryString As String

        ' Starts True and is turned False by each failure; the later creation and registration
        ' steps check it before running.
        Database_RegisterComputer = True

        ' Reset first so that a failure never leaves a stale ID in the caller's variable.
        computerID = 0
        If Not g_DBAccess Is Nothing Then
            queryString = clsDPComputer.QueryStringForComputerName(computerName)
            If queryString <> "" Then
                dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                          clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                          30,
                                                          True)
                If Not dataStatic Is Nothing Then
                    Try
                        ' For an existing row the ID is taken directly and only its status is
                        ' updated to currentState.
                        If Not dataStatic.EOF Then
                            Dim computerItem As New clsDPComputer(dataStatic)
                            computerID = CInt(computerItem.ID)

                            If Not computerItem.UpdateStatus(currentState, connection) Then
                                Database_RegisterComputer = False
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception is recorded only in the result, and no message text is
                        ' collected for it.
                        Database_RegisterComputer = False
                    Finally
                        dataStatic.Close()
                        dataStatic = Nothing
                    End Try
                Else
                    Database_RegisterComputer = False
                End If
            Else
                Database_RegisterComputer = False
            End If

            ' Reaching here with success and an ID of 0 means no row was found, so a new computer
            ' record is constructed from the name, type and state.
            If Database_RegisterComputer AndAlso computerID = 0 Then
                Dim computerItem As New clsDPComputer(computerName, computerType, currentState, connection)
                computerID = CInt(computerItem.ID)
            End If

            If Database_RegisterComputer AndAlso computerID > 0 Then
                ' The ID is stored and an info message posted only when it differs from
                ' g_DBAccess.DatabaseComputerID, so registering the same computer again posts
                ' nothing.
                If g_DBAccess.DatabaseComputerID <> computerID Then
                    g_DBAccess.DatabaseComputerID = computerID
                    ' The message includes the computer name, the application's product version
                    ' and g_DBAccess.ReportString.
                    General_GenerateMessage("Computer Online: " & computerName & ", Version: " & Application.ProductVersion & ", " & g_DBAccess.ReportString,
                                            clsDPMessage.MessageSeverity.Severity_Info,
                                            connection)
                End If
            End If
        Else
            Database_RegisterComputer = False
        End If

        ' The Boolean result itself serves as the success flag for the fail message.
        General_GenerateFailMessage(Database_RegisterComputer, MethodBase.GetCurrentMethod)

    End Function
    ''' <summary>
    ''' Decides whether maintenance is due from database size and index fragmentation;
    ''' minorAutoMaintenanceOnly tells the caller when only the lighter automatic maintenance was
    ''' triggered.
    ''' </summary>
    Public Function Database_RequiresMaintenance(
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
        Optional ByVal includeMinorAutoMaintenance As Boolean = False,
        Optional ByRef minorAutoMaintenanceOnly As Boolean = False) As Boolean

        Dim databaseSize As Double
        Dim avgFragmentation As Double
        Dim maxFragmentation As Double

        Database_RequiresMaintenance = False

        ' Reset at the start because this argument is ByRef and may still hold a value from an
        ' earlier call.
        minorAutoMaintenanceOnly = False

        ' Without g_DBAccess both outputs stay False.
        If Not g_DBAccess Is Nothing Then

            ' Check whether database size is above a threshold
            databaseSize = g_DBAccess.DatabasePercentMaxSize(connection) * 100
            ' databaseSize is a percentage: a fraction of 0.8 from DatabasePercentMaxSize becomes
            ' 80. Above MAINT_REQUIRED_PERCENTSIZE maintenance is required and fragmentation is
            ' not checked. Between the minimum and that level, or at exactly 0, fragmentation
            ' decides. Below the minimum and above 0, only the final check further down can apply.
            If databaseSize > MAINT_REQUIRED_PERCENTSIZE Then
                Database_RequiresMaintenance = True
            ElseIf databaseSize > MAINT_MINIMUM_PERCENTSIZE OrElse databaseSize = 0 Then
                ' Value of zero indicates database connection may have failed

                maxFragmentation = 0
                avgFragmentation = 0
                ' The fragmentation values are used only if Database_IndexFragmentation reports
                ' success; otherwise neither output changes in this block.
                If Database_IndexFragmentation(maxFragmentation, avgFragmentation, False, connection) Then
                    ' Fixed limits for full maintenance are a maximum above 75 or an average above
                    ' 30. For example, a maximum of 80 and an average of 10 require full
                    ' maintenance, with minorAutoMaintenanceOnly left False.
                    If maxFragmentation > 75 OrElse avgFragmentation > 30 Then
                        Database_RequiresMaintenance = True
                    ElseIf includeMinorAutoMaintenance Then
                        ' The lower MAINT_MINOR thresholds count only when the caller asked for
                        ' minor maintenance, and a hit marks the result as minor only.
                        If maxFragmentation > MAINT_MINOR_MAXFRAG OrElse
                           avgFragmentation > MAINT_MINOR_AVGFRAG Then
                            Database_RequiresMaintenance = True
                            minorAutoMaintenanceOnly = True
                        End If
                    End If
                End If

            End If

            ' Final fallback: with minor maintenance requested, a size above 75 percent still
            ' triggers minor-only maintenance. For example, 78 percent that did not exceed
            ' MAINT_REQUIRED_PERCENTSIZE and had low fragmentation returns True with
            ' minorAutoMaintenanceOnly True.
            If Not Database_RequiresMaintenance Then
                If includeMinorAutoMaintenance Then
                    ' Check again, either between min and required while minor auto maintenance is desired
                    ' or if database connection failed
                    If databaseSize > 75 Then
                        Database_RequiresMaintenance = True
                        minorAutoMaintenanceOnly = True
                    End If
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the routing table built from the project and experiment IDs, using only the first
    ''' row; on any failure the result stays Nothing and the fail message is generated without error
    ''' text.
    ''' </summary>
    Public Function Database_RoutingTableForProjectOrExperiment(
      ByVal projectID As Integer,
      ByVal experimentID As Integer,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProjectDataTable

        Dim queryString As String

        Dim dataStatic As clsDPDataSetWrapper
        Dim useFailMessage As Boolean = True

        Database_RoutingTableForProjectOrExperiment = Nothing

        queryString = clsDPProjectDataTable.QueryStringForRoutingTable(projectID, experimentID)
        If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
            dataStatic = g_DBAccess.GetDataSetWrapper(queryString, connection,
                                                      clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                      30,
                                                      True)
            If Not dataStatic Is Nothing Then
                Try
                    If Not dataStatic.EOF Then
                        Database_RoutingTableForProjectOrExperiment = New clsDPProjectDataTable(dataStatic)
                    End If
                Catch ex As Exception
                    ' The exception itself is not kept; only the flag records the failure.
                    useFailMessage = False
                Finally
                    dataStatic.Close()
                    dataStatic = Nothing
                End Try
            Else
                useFailMessage = False
            End If
        Else
            useFailMessage = False
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod)

    End Function

    ''' <summary>
    ''' Checks the database to see if score propagation is required
    ''' </summary>
    Public Function Database_ScorePropagationNeeded(
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim queryString As String
        Dim scoreQueryString As String

        Dim useFailMessage As Boolean = True
        Database_ScorePropagationNeeded = False

        queryString = clsDPExperimentColumn.QueryStringForScorePropagationNeeded
        scoreQueryString = clsDPTask.QueryStringForScorePropagationNeeded

        ' Both query strings must be non-empty and the database present; otherwise the check is
        ' reported as failed and returns False.
        If queryString <> "" AndAlso scoreQueryString <> "" AndAlso Not g_DBAccess Is Nothing Then
            ' Propagation is needed if either query returns data; OrElse skips the second query
            ' when the first one already has rows.
            If g_DBAccess.QueryHasData(queryString, connection, False, True) OrElse
               g_DBAccess.QueryHasData(scoreQueryString, connection, False, True) Then
                ' Even with pending data, the result is True only when no other thread or computer
                ' holds the "UpdateScores" semaphore, which keeps two score updates from running
                ' at the same time.
                If Not g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer("UpdateScores", connection) Then
                    Database_ScorePropagationNeeded = True
                End If
            End If
        Else
            useFailMessage = False
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod)

    End Function

    ''' <summary>
    ''' Attempts to return the source column name corresponding to the desired output column
    ''' </summary>
    ''' <param name="projectID">ProjectID to check</param>
    ''' <param name="outputColumnName">Name of output column to find source column for</param>
    ''' <param name="sourceTableName">Name of source table</param>
    ''' <param name="sourceColumnName">Name of source column</param>
    ''' <param name="sourceProjectColumn">Source column (to get LVOffsetDesired)</param>
    ''' <param name="connection">Optional connection wrapper (will be passed ByRef)</param>
    ''' <returns>True if success, False if an error</returns>
    Public Function Database_SourceColumnReferenceForDesiredColumn(
      ByVal projectID As Integer,
      ByVal outputColumnName As String,
      Optional ByRef sourceTableName As String = "",
      Optional ByRef sourceColumnName As String = "",
      Optional ByRef sourceProjectColumn As clsDPProjectColumn = Nothing,
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim queryString As String
        Dim message As String

        Dim dataStatic As clsDPDataSetWrapper
        Dim useFailMessage As Boolean = True

        message = ""

        ' The outputs are cleared first so that a failed lookup never leaves values from an
        ' earlier call in the caller's variables.
        sourceTableName = ""
        sourceColumnName = ""
        sourceProjectColumn = Nothing

        Dim projectDataTable As clsDPProjectDataTable
        ' Uses the project's data table with ExternalData_Clean usage; its table name is returned
        ' even when no column matches later.
        projectDataTable = Database_ProjectDataTableForProjectID(projectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)
        If Not projectDataTable Is Nothing Then
            sourceTableName = projectDataTable.TableName

            queryString = clsDPProjectColumn.QueryStringForProjectDataTableID(CInt(projectDataTable.ID))
            If queryString <> "" AndAlso Not g_DBAccess Is Nothing Then
                dataStatic = g_DBAccess.GetDataSetWrapper(queryString,
                                                          connection,
                                                          clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock,
                                                          30,
                                                          True)
                If Not dataStatic Is Nothing Then
                    Try
                        ' The loop stops at the first matching column, so when several names fit,
                        ' the earlier row wins.
                        While Not dataStatic.EOF AndAlso sourceColumnName = ""
                            Dim projectColumn As New clsDPProjectColumn(dataStatic)
                            ' Only columns with Input, Ignored or InputAndOffsetDesired usage can
                            ' be a source.
                            If projectColumn.Usage = clsDPProjectColumn.UsageTypeEnum.Input OrElse
                               projectColumn.Usage = clsDPProjectColumn.UsageTypeEnum.Ignored OrElse
                               projectColumn.Usage = clsDPProjectColumn.UsageTypeEnum.InputAndOffsetDesired Then

                                ' Output names are expected as the source name followed by " (+".
                                ' For example, with column "Temp" and output "Temp (+5)", 9 is
                                ' greater than 4 + 3 and the first 7 characters are "Temp (+", so
                                ' it matches. An output of exactly "Temp (+" fails the length
                                ' test, which also keeps Substring from throwing on short names.
                                If outputColumnName.Length > projectColumn.Name.Length + 3 AndAlso
                                   outputColumnName.Substring(0, projectColumn.Name.Length + 3) = projectColumn.Name & " (+" Then
                                    sourceColumnName = projectColumn.Name
                                    sourceProjectColumn = projectColumn
                                End If
                            End If
                            dataStatic.MoveNext()

                        End While
                        ' Reading every row without a match counts as a failure, reported with a
                        ' message naming the output column.
                        If sourceColumnName = "" Then
                            useFailMessage = False
                            message = "Could not locate source column reference for '" & outputColumnName & "'."
                        End If
                    Catch ex As Exception
                        useFailMessage = False
                        message = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
                    Finally
                        dataStatic.Close()
                        dataStatic = Nothing
                    End Try
                Else
                    useFailMessage = False
                    ' An empty context label is passed to GetLastError here.
                    message = "Could not get data wrapper: " & g_DBAccess.GetLastError("")
                End If
            Else
                useFailMessage = False
                message = "Could not generate query."
            End If
        Else
            useFailMessage = False
            message = "Project data table not available."
        End If

        General_GenerateFailMessage(useFailMessage, MethodBase.GetCurrentMethod, message)

        ' The success flag doubles as the return value, so True means a source column was found.
        Database_SourceColumnReferenceForDesiredColumn = useFailMessage

    End Function

End Module
