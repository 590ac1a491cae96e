' Holds the model's database side: it loads related records into member fields on demand, deletes
' dependent records before the model row goes, maps a database row onto the model's fields,
' declares the table's indices and foreign keys, and writes the allocated data sets out as CSV
' files. Most loaders query only when their field is Nothing and reuse the cached object after
' that. Callers learn the outcome from a Boolean rather than an exception, and most methods also
' pass it to GenerateFailMessage. Export needs Storage_InitializeDataAccess to have built m_Data,
' which in turn needs a positive task ID. Child deletion removes inputs and statistics first, then
' contributions, weights and both production definitions, and skips those later steps once a step
' has failed.
#Region " Imports "

Imports System.ServiceModel

#End Region

Partial Friend Class clsDPModel
    Inherits clsDPObject

#Region " Data Storage "

#Region " Workers "

    ''' <summary>
    ''' Each file path comes from joining targetDirectory with fileNameRoot plus a fixed suffix. For
    ''' example, directory "out" and root "m7" give "out\m7_TrainingInput.csv". The paths are handed
    ''' back through the ByRef arguments so the caller can open the files that were written.
    ''' </summary>
    Public Function ExportTrainingDataFiles(ByVal targetDirectory As String, _
                                  ByVal fileNameRoot As String, _
                                  ByRef inputFilePath_Training As String, _
                                  ByRef inputFilePath_CrossVal As String, _
                                  ByRef inputFilePath_Testing As String, _
                                  ByRef desiredFilePath_Training As String, _
                                  ByRef desiredFilePath_CrossVal As String, _
                                  ByRef desiredFilePath_Testing As String, _
                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                  Optional ByVal convertBooleansToNumbers As Boolean = False) As Boolean

        '---------------------------------------------------------------
        ' Export the model's training data into the specified
        ' file(s)
        '---------------------------------------------------------------
        Dim success As Boolean = True

        ' Storage_InitializeDataAccess is called here with its defaults, without the connection
        ' argument. If it fails, the ByRef path arguments keep whatever the caller passed in, and
        ' the method returns False without writing anything.
        If Storage_InitializeDataAccess() Then

            inputFilePath_Training = IO.Path.Combine(targetDirectory, fileNameRoot & "_TrainingInput.csv")
            inputFilePath_Testing = IO.Path.Combine(targetDirectory, fileNameRoot & "_TestingInput.csv")
            desiredFilePath_Training = IO.Path.Combine(targetDirectory, fileNameRoot & "_TrainingDesired.csv")
            desiredFilePath_Testing = IO.Path.Combine(targetDirectory, fileNameRoot & "_TestingDesired.csv")

            ' When the training set already includes cross-validation rows, no separate
            ' cross-validation files are made. Both cross-validation paths are set to "" so the
            ' caller can test for that case.
            If Not IsTrainingSetIncludingCrossVal(connection) Then
                inputFilePath_CrossVal = IO.Path.Combine(targetDirectory, fileNameRoot & "_CrossValInput.csv")
                desiredFilePath_CrossVal = IO.Path.Combine(targetDirectory, fileNameRoot & "_CrossValDesired.csv")
            Else
                inputFilePath_CrossVal = ""
                desiredFilePath_CrossVal = ""
            End If

            ' A second call chooses which export branch runs. The paths set above assume that this
            ' call returns the same value as the first one.
            If IsTrainingSetIncludingCrossVal(connection) Then
                ' This branch writes four files: input and desired data for the combined training
                ' and cross-validation set, and for the testing set. Input files pass the flag
                ' pair True, False and desired files pass False, True. Each later export runs only
                ' if the earlier one succeeded.
                If Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.TrainingAndCrossVal, _
                                      inputFilePath_Training, _
                                      True, False, False, False, , _
                                      convertBooleansToNumbers) Then
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Testing, _
                                          inputFilePath_Testing, _
                                          True, False, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.TrainingAndCrossVal, _
                                          desiredFilePath_Training, _
                                          False, True, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Testing, _
                                          desiredFilePath_Testing, _
                                          False, True, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed
                    ' After all four writes succeed, control jumps past both failure labels
                    ' straight to the return.
                    GoTo ExportCompleted
                End If
' Control reaches this point either by a GoTo or by falling through when the first export returns
' False. Files that were already written stay on disk.
DataExportFailed:
                success = False
            Else
                ' This branch writes six files, an input and a desired file for each of the
                ' training, cross-validation and testing sets. They are written in the same order
                ' as the branch above, with all inputs before any desired data.
                If Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Training, _
                                      inputFilePath_Training, _
                                      True, False, False, False, , _
                                      convertBooleansToNumbers) Then
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, _
                                          inputFilePath_CrossVal, _
                                          True, False, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed2
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Testing, _
                                          inputFilePath_Testing, _
                                          True, False, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed2
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Training, _
                                          desiredFilePath_Training, _
                                          False, True, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed2
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, _
                                          desiredFilePath_CrossVal, _
                                          False, True, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed2
                    If Not Data.ExportDataToFile(clsDPDataAllocation.DataAllocationSetEnum.Testing, _
                                          desiredFilePath_Testing, _
                                          False, True, False, False, , _
                                          convertBooleansToNumbers) Then GoTo DataExportFailed2
                    GoTo ExportCompleted
                End If
' This is the failure target for the six-file branch. Like the label above, it is also reached by
' falling through when the first write fails.
DataExportFailed2:
                success = False
            End If
        Else
            ' This path runs when data access could not be set up, for example when m_TaskID is 0.
            success = False
        End If
' The jumps to this label skip the failure assignments, so success keeps the True it started with.
ExportCompleted:
        Return success

    End Function

#End Region

#Region " Setup "

    ''' <summary>
    ''' m_Data is rebuilt when it is missing or when it was built with a different source-tree
    ''' setting. For example, if m_Data was loaded with InputSourceTreeLoaded False and this is
    ''' called with includeSourceTree True, a new clsDPProcessingData replaces it. If it already
    ''' matches, nothing is reloaded.
    ''' </summary>
    Public Function Storage_InitializeDataAccess( _
                Optional ByVal includeSourceTree As Boolean = False, _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        '---------------------------------------------------------------
        ' Initializes data access.  False if unable to initialize
        ' connection.
        '---------------------------------------------------------------
        Dim success As Boolean = True

        If m_Data Is Nothing OrElse m_Data.InputSourceTreeLoaded <> includeSourceTree Then
            ' A new data object is built only when m_TaskID is positive. Otherwise the call fails
            ' and any existing m_Data is left as it was, even if its source-tree setting does not
            ' match.
            If m_TaskID > 0 Then
                m_Data = New clsDPProcessingData(Me, includeSourceTree, connection)
            Else
                success = False
            End If
        End If

        ' Passes the outcome and this method's identity to the shared failure reporter. No message
        ' text is given.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

#End Region

#Region " Data Storage "

    Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean

        '---------------------------------------------------------------
        ' Returns true if this class supports record locks
        ' through the database utility  
        '---------------------------------------------------------------

        Return True

    End Function

    ''' <summary>
    ''' Deletes dependent data
    ''' </summary>
    ''' <param name="errorMessage"></param>
    ''' <param name="connection"></param>
    Protected Overrides Function Storage_Delete_Children( _
                Optional ByRef errorMessage As String = "", _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        ' Any failed step sets success to False, and every later step guarded by "If success" is
        ' then skipped. The inputs and statistics steps run whatever the outcome.
        Dim success As Boolean = True

        ' If input deletion fails, statistics deletion still runs, but contributions, weights and
        ' production definitions are skipped.
        If Not Storage_Delete_Inputs(errorMessage, connection, threadController) Then
            success = False
            errorMessage = "Could not delete inputs: " & errorMessage
        End If

        ' createOnNotFound is False so that missing statistics rows are not created only to be
        ' deleted. If any one set is missing, the loader returns False, and no statistics are
        ' deleted at all, even for sets that did load.
        If Storage_LoadStatistics(False, connection) Then
            For outputSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training _
             To clsDPDataAllocation.DataAllocationSetEnum.Production
                ' Each output set from Training through Production is deleted in enum order. Each
                ' failure adds a prefix to the shared ByRef message, which is then passed into the
                ' next delete call.
                If Not m_Statistics(outputSet).Storage_Delete(errorMessage, connection, threadController) Then
                    success = False
                    errorMessage = "Could not delete statistics: " & errorMessage
                End If
            Next
        End If

        If success Then
            ' All contributions are read into a list and the reader is closed before any of them
            ' is deleted. Deletion therefore never runs while the result set is still open.
            Dim contributions As New List(Of clsDPNeuralModelContribution)
            Dim query As String = clsDPNeuralModelContribution.QueryStringForModelID(ID)
            If query <> "" Then
                Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection)
                If dataWrapper IsNot Nothing Then
                    Try
                        Do Until dataWrapper.EOF
                            contributions.Add(New clsDPNeuralModelContribution(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                        ' If the read fails partway, the contributions already added are not
                        ' deleted, because the delete loop below runs only on success.
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "clsDPWorkUnit", "")
                    Finally
                        ' The reader is closed whether reading succeeded or threw.
                        dataWrapper.Close() : dataWrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = "Could not access model contributions: " & g_DBAccess.GetLastError()
                End If

            Else
                success = False
                errorMessage = "Could not get clsDPWorkUnit query."
            End If
            If success Then
                ' The stop check runs once per contribution, and the loop never exits early. After
                ' a stop is requested, each remaining contribution is skipped and the message
                ' stays "Stop requested."
                For Each Contribution As clsDPNeuralModelContribution In contributions
                    If threadController IsNot Nothing _
                    AndAlso threadController.StopRequested() Then
                        success = False
                        errorMessage = "Stop requested."
                    Else
                        If Not Contribution.Storage_Delete(errorMessage, connection, threadController) Then
                            success = False
                            errorMessage = "Contribution delete failed: " & errorMessage
                        End If
                    End If
                Next
            End If
        End If

        If success Then
            ' createIfNotFound is False, so weights are never created here. When none exist, the
            ' loader returns False and this step is skipped without any error.
            If Storage_LoadWeights(connection, False) Then
                If Not m_ModelWeights.Storage_Delete(errorMessage, connection) Then
                    success = False
                    errorMessage = "Could not delete weights: " & errorMessage
                End If
                ' The cached weights are dropped even when their delete failed, so the next access
                ' reloads from the database.
                m_ModelWeights = Nothing
            End If
        End If

        ' The project-weights definition is deleted first, then the experiment-weights one. The
        ' second runs only if the first succeeded. A definition that does not exist counts as
        ' success.
        If success Then
            success = Storage_DeleteProductionDefinition(True, errorMessage, connection, threadController)
        End If
        If success Then
            success = Storage_DeleteProductionDefinition(False, errorMessage, connection, threadController)
        End If

        ' AndAlso binds tighter than OrElse, so failure is not reported when a stop was requested
        ' through a supplied threadController.
        GenerateFailMessage(success OrElse threadController IsNot Nothing AndAlso threadController.StopRequested(), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return success

    End Function

    Protected Function Storage_Delete_Inputs( _
                Optional ByRef errorMessage As String = "", _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        ' If the inputs cannot be loaded, nothing is deleted and the method still returns True.
        Dim success As Boolean = True

        If Storage_LoadInputs(connection) Then
            ' Every input is tried even after an earlier one fails. A failure replaces the
            ' detailed ByRef message with fixed text. m_Inputs keeps its list after the deletes.
            For Each currentInput As clsDPModelInput In m_Inputs
                If Not currentInput.Storage_Delete(errorMessage, connection, threadController) Then
                    success = False
                    errorMessage = "Could not delete inputs."
                End If
            Next
        End If

        GenerateFailMessage(success OrElse threadController IsNot Nothing AndAlso threadController.StopRequested(), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return success

    End Function

    Public Function Storage_DeleteProductionDefinition( _
                Optional ByVal useProjectWeights As Boolean = True, _
                Optional ByRef errorMessage As String = "", _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

        ' A missing definition counts as success, because a failed load leaves success True. A
        ' definition that is found but fails IsValid also makes the load return False, so it is
        ' not deleted either, and this method still returns True.
        Dim success As Boolean = True

        ' createIfNotFound is False, so a definition is never created just to be deleted. The
        ' not-found message is also left off, since issueMessageOnNotFound is not passed.
        If Storage_LoadProductionDefinition(useProjectWeights, False, connection) Then
            If m_ProductionDefinition.Storage_Delete(errorMessage, connection, threadController) Then
                ' The field is cleared only after a successful delete. A failed delete leaves the
                ' definition cached.
                m_ProductionDefinition = Nothing
            Else
                success = False
            End If
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadExperiment( _
                    Optional ByVal forceRefresh As Boolean = False, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' The experiment is fetched only on the first call. Later calls reuse it unless
        ' forceRefresh asks the cached object to refresh itself. A fresh fetch is never refreshed
        ' as well.
        Dim success As Boolean = True

        If m_ExperimentID > 0 Then
            If m_Experiment Is Nothing Then
                m_Experiment = Database_ExperimentForID(m_ExperimentID, connection)
                ' The locally-loaded flag is set whether or not the lookup found an experiment.
                m_ExperimentLoadedLocally = True
                success = (m_Experiment IsNot Nothing)
            ElseIf forceRefresh Then
                success = m_Experiment.Storage_Refresh(connection)
            End If
        Else
            ' A non-positive m_ExperimentID fails at once without querying.
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadInputs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' The list is built once. A later call with m_Inputs already set returns True without
        ' touching the database.
        Dim success As Boolean = True
        If m_Inputs Is Nothing Then

            m_Inputs = New List(Of clsDPModelInput)
            Dim query = clsDPModelInput.QueryStringForModelID(m_ID)
            If query <> "" Then
                ' The query is opened as a read-only, no-lock result set.
                Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If dataWrapper IsNot Nothing Then
                    Try
                        Do Until dataWrapper.EOF
                            m_Inputs.Add(New clsDPModelInput(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                    Finally
                        dataWrapper.Close() : dataWrapper = Nothing
                    End Try
                Else
                    success = False
                End If
            Else
                success = False
            End If
            ' A failed load clears the list, so the next call retries instead of keeping a partial
            ' list. A model with no input rows ends up with an empty list and True.
            If Not success Then m_Inputs = Nothing
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadProductionDefinition( _
                Optional ByVal useProjectWeights As Boolean = True, _
                Optional ByVal createIfNotFound As Boolean = False, _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                Optional ByVal forceRefresh As Boolean = False, _
                Optional ByVal issueMessageOnNotFound As Boolean = False, _
                Optional ByRef wasNewDefinitionCreated As Boolean = False) As Boolean

        ' The out flag wasNewDefinitionCreated is reset first, so it is True only when this call
        ' created and kept a new definition.
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim issueNotFoundError As Boolean = True
        wasNewDefinitionCreated = False

        ' A cached definition is reused only if its weight type matches the request. For example,
        ' if a project-weights definition is cached and useProjectWeights is False, the cache is
        ' replaced by a query for ExperimentWeights.
        If m_ProductionDefinition Is Nothing _
        OrElse m_ProductionDefinition.UsesProjectWeights <> useProjectWeights Then

            Dim type As clsDPProductionDefinition.WeightTypeEnum = clsDPProductionDefinition.WeightTypeEnum.ExperimentWeights
            If useProjectWeights Then type = clsDPProductionDefinition.WeightTypeEnum.ProjectWeights

            ' The cached definition is overwritten by the query result before the Nothing check. A
            ' failed lookup therefore clears the cache.
            m_ProductionDefinition = Database_ProductionDefinitionForModelID(ID, type, connection)
            If m_ProductionDefinition Is Nothing Then
                If createIfNotFound Then
                    ' A newly built definition that is not valid is deleted again and dropped, so
                    ' no invalid new definition stays cached.
                    m_ProductionDefinition = New clsDPProductionDefinition(Me, useProjectWeights, connection)
                    If Not m_ProductionDefinition.IsValid Then
                        m_ProductionDefinition.Storage_Delete("", connection, Nothing)
                        m_ProductionDefinition = Nothing
                        success = False
                        errorMessage = "Production definition was not valid."
                    Else
                        wasNewDefinitionCreated = True
                    End If
                Else
                    success = False
                    errorMessage = "Production definition not found."
                    ' This is the only place where the failure message can be suppressed, and only
                    ' when the caller did not ask for it.
                    issueNotFoundError = issueMessageOnNotFound
                End If
            End If
        ElseIf forceRefresh Then
            ' forceRefresh takes effect only on a cache hit. A fresh load is not refreshed again.
            success = m_ProductionDefinition.Storage_Refresh(connection)
        End If

        ' Validity is checked on every successful path, including a cache hit. An invalid
        ' definition stays in m_ProductionDefinition while the method returns False.
        If success Then
            If Not m_ProductionDefinition.IsValid Then
                success = False
                errorMessage = "Production definition not valid."
            End If
        End If

        If issueNotFoundError Then
            GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        End If
        Return success

    End Function

    Protected Function Storage_LoadProject( _
                    Optional ByVal forceRefresh As Boolean = False, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        ' A non-positive m_ProjectID fails without a query. Otherwise the project is loaded once
        ' and refreshed only on request, in the same way as the experiment loader.
        If m_ProjectID > 0 Then
            If m_Project Is Nothing Then
                m_Project = Database_ProjectForID(m_ProjectID, connection)
                ' The locally-loaded flag is set even when the lookup returns Nothing.
                m_ProjectLoadedLocally = True
                success = (m_Project IsNot Nothing)
            ElseIf forceRefresh Then
                success = m_Project.Storage_Refresh(connection)
            End If
        Else
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadStatistics( _
                Optional ByVal createOnNotFound As Boolean = True, _
                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                Optional ByVal issueMessageOnNotFound As Boolean = False) As Boolean

        Dim success As Boolean = True
        Dim showError As Boolean = True
        ' m_Statistics is indexed by the allocation-set enum, from Training through Production.
        ' Each slot loads on its own, and the loop keeps going after a failure, so other sets
        ' still get filled.
        For outputSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training _
         To clsDPDataAllocation.DataAllocationSetEnum.Production
            If m_Statistics(outputSet) Is Nothing Then
                Dim query As String = clsDPModelStatistics.QueryStringForModelIDAndType(m_ID, outputSet)
                If query <> "" Then
                    Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(query, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If dataWrapper IsNot Nothing Then
                        Try
                            If Not dataWrapper.EOF Then
                                ' Only the first row of the result is used for a set.
                                m_Statistics(outputSet) = New clsDPModelStatistics(dataWrapper)
                            Else
                                If createOnNotFound Then
                                    ' When no row exists, new statistics are built from the model
                                    ' ID, the set and m_NumberOfClasses. m_NumberOfClasses must
                                    ' already have been loaded.
                                    m_Statistics(outputSet) = New clsDPModelStatistics(m_ID, outputSet, m_NumberOfClasses, connection)
                                Else
                                    success = False
                                    ' Once any set is missing and messages were not requested,
                                    ' showError stays False. No failure message is then issued for
                                    ' this call, even if another set failed for a different
                                    ' reason.
                                    showError = issueMessageOnNotFound
                                End If
                            End If
                        Catch ex As Exception
                            success = False
                        Finally
                            dataWrapper.Close() : dataWrapper = Nothing
                        End Try
                    Else
                        success = False
                    End If
                Else
                    success = False
                End If
            End If
        Next

        If showError Then GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        ' The task is loaded once with no refresh option. A non-positive m_TaskID fails without a
        ' query.
        If m_TaskID > 0 Then
            If m_Task Is Nothing Then
                m_Task = Database_TaskForID(m_TaskID, connection)
                success = (m_Task IsNot Nothing)
                m_TaskLoadedLocally = True
            End If
        Else
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success

    End Function

    Protected Function Storage_LoadWeights( _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                    Optional ByVal createIfNotFound As Boolean = True) As Boolean

        ' There is no failure message here. Callers such as Storage_Delete_Children treat a False
        ' result as "no weights to handle".
        Dim success As Boolean = True
        If m_ModelWeights Is Nothing Then
            ' createIfNotFound is passed through, so the default call may create weights for a
            ' model that has none.
            m_ModelWeights = Database_ModelWeightsForModelID(m_ID, createIfNotFound, connection)
            success = (m_ModelWeights IsNot Nothing)
        End If

        Return success

    End Function

    Protected Overrides Function Storage_Reload_ClassSpecific( _
                ByRef dataWrapper As clsDPDataSetWrapper, _
                ByRef errorMessage As String) As Boolean

        '---------------------------------------------------------------
        ' Fetches properties for this object from the database
        '---------------------------------------------------------------

        Dim success As Boolean = True

        '---------------------------------------------------------------
        ' Load properties.
        '---------------------------------------------------------------
        m_DisplayName = CType(dataWrapper.Value(s_DisplayName), String)
        ' Copying the IDs does not clear the cached experiment, project, task or other loaded
        ' objects. Those keep whatever they held before the reload.
        m_ExperimentID = CType(dataWrapper.Value(s_ExperimentID), Integer)
        m_ProjectID = CType(dataWrapper.Value(s_ProjectID), Integer)
        m_SubtaskNumber = CType(dataWrapper.Value(s_SubtaskNumber), Integer)
        ' m_TaskID gates Storage_InitializeDataAccess and Storage_LoadTask. A value of 0 or less
        ' makes both of them fail.
        m_TaskID = CType(dataWrapper.Value(s_TaskID), Integer)
        m_ModelScope = CType(dataWrapper.Value(s_ModelScope), clsDPModel.ModelScopeEnum)
        m_ModelType = CType(dataWrapper.Value(s_ModelType), clsDPModel.ModelTypeEnum)
        m_State = CType(dataWrapper.Value(s_State), clsDPModel.ModelStateEnum)
        m_PartialIndex = CType(dataWrapper.Value(s_PartialIndex), Integer)
        m_PromotionState = CType(dataWrapper.Value(s_PromotionState), clsDPModel.PromotionStateEnum)
        m_PromotionTime = CType(dataWrapper.Value(s_PromotionTime), Date)
        ' m_NumberOfClasses sizes any statistics that Storage_LoadStatistics creates.
        m_NumberOfClasses = CType(dataWrapper.Value(s_NumberOfClasses), Integer)
        m_NumberOfOutputs = CType(dataWrapper.Value(s_NumberOfOutputs), Integer)
        m_NumberOfWeights = CType(dataWrapper.Value(s_NumberOfWeights), Integer)
        m_TrainingEpochs = CType(dataWrapper.Value(s_TrainingEpochs), Integer)
        m_TrainingEpochOfBest = CType(dataWrapper.Value(s_TrainingEpochOfBest), Integer)
        m_TrainingSeconds = CType(dataWrapper.Value(s_TrainingSeconds), Integer)
        m_LastGarbageCollectionCheck = CType(dataWrapper.Value(s_LastGarbageCollectionCheck), Date)
        m_ExperimentScore = CType(dataWrapper.Value(s_ExperimentScore), Double)
        m_ExperimentScoreBasisString = CType(dataWrapper.Value(s_ExperimentScoreBasisString), String)
        m_ExperimentScoreProcessingSeconds = CType(dataWrapper.Value(s_ExperimentScoreProcessingSeconds), Integer)
        m_ProjectScore = CType(dataWrapper.Value(s_ProjectScore), Double)
        m_ProjectScoreBasisString = CType(dataWrapper.Value(s_ProjectScoreBasisString), String)
        m_LocalModelNumber = CType(dataWrapper.Value(s_LocalModelNumber), Integer)
        m_IsBestExperimentScoreForPartialIndex = CType(dataWrapper.Value(s_IsBestExperimentScoreForPartialIndex), Boolean)

        ' success never changes from True. A failure can only show up as an exception thrown from
        ' one of the casts above.
        Return success

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            ' The table name comes from a class constant, so the index and relationship checks
            ' below all target the same table.
            Return Storage_TableNameConst
        End Get
    End Property

    Protected Overrides Function Storage_VerifyIndices_ClassSpecific( _
            ByRef errorMessage As String, _
            ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        '---------------------------------------------------------------
        ' Purpose: Verifies indices 
        '---------------------------------------------------------------
        Dim success As Boolean = True

        ' Each call receives success ByRef. Every index is still checked after an earlier one
        ' fails, and success then stays False. Column lists are padded with "" to fill the ten
        ' column arguments.
        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_State, s_SubtaskNumber, s_ModelScope, s_ExperimentScore, s_ID, "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, _
                                   s_ProjectID, s_State, s_SubtaskNumber, s_ModelScope, "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, _
                                   s_TaskID, s_SubtaskNumber, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_State, s_SubtaskNumber, s_ModelScope, s_PromotionState, s_ExperimentScore, s_ID, "", "", "")
        Database_VerifyIndexWithCheck(success, 5, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_State, s_SubtaskNumber, s_ExperimentScoreProcessingSeconds, "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 6, Storage_TableName, connection, errorMessage, _
                                   s_ProjectID, s_PromotionState, s_State, s_SubtaskNumber, s_ModelScope, s_ProjectScore, s_ExperimentScore, s_ID, "", "")
        Database_VerifyIndexWithCheck(success, 8, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_SubtaskNumber, s_ModelScope, s_ExperimentScore, "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 9, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_SubtaskNumber, s_ModelScope, s_PartialIndex, s_State, s_ExperimentScore, "", "", "", "")
        Database_VerifyIndexWithCheck(success, 10, Storage_TableName, connection, errorMessage, _
                                   s_ProjectID, s_PromotionState, s_State, s_SubtaskNumber, s_ModelScope, s_ProjectScore, s_ExperimentScore, s_ID, "", "")
        Database_VerifyIndexWithCheck(success, 11, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_IsBestExperimentScoreForPartialIndex, s_ExperimentScore, "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 12, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_PartialIndex, s_IsBestExperimentScoreForPartialIndex, "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 13, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_State, s_SubtaskNumber, s_PartialIndex, "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 14, Storage_TableName, connection, errorMessage, _
                                   s_ExperimentID, s_State, s_SubtaskNumber, s_ExperimentScore, s_ExperimentScoreProcessingSeconds, "", "", "", "", "")

        '---------------------------------------------------------------
        ' Return result
        '---------------------------------------------------------------
        Return success

    End Function

    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific( _
            ByRef errorMessage As String, _
            ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        '---------------------------------------------------------------
        ' Verifies database relationships.
        '---------------------------------------------------------------
        Dim success As Boolean = True

        ' Of the three relationships, only the project link passes Cascade as its first action.
        ' The experiment and task links pass NoAction for both actions.
        Database_VerifyRelationshipWithCheck(success, _
                                    Storage_TableName, s_ProjectID, "Projects", s_ID, _
                                    connection, errorMessage, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.Cascade, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Database_VerifyRelationshipWithCheck(success, _
                                    Storage_TableName, s_ExperimentID, "Experiments", s_ID, _
                                    connection, errorMessage, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.NoAction, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Database_VerifyRelationshipWithCheck(success, _
                                    Storage_TableName, s_TaskID, "Tasks", s_ID, _
                                    connection, errorMessage, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.NoAction, _
                                    clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        ' success reports all three relationship checks together, because each call receives it
        ' ByRef.
        Return success

    End Function

#End Region

#End Region

End Class
