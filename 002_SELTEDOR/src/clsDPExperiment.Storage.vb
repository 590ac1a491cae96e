' Handles the experiment's database storage and change handling. Related project, processing-list
' and data-allocation records are loaded on demand into cached fields that other methods reuse.
' The condition information built from those records is also cached. The class deletes the
' experiment's children in a fixed order: tasks, then columns, then generated data tables. It
' reloads its fields from a dataset row and declares its table's indices and foreign-key
' relationships. Threshold updates run under a record lock that is always released, and then hand
' off to HandleChange.
Imports System.Data.SqlClient
Imports PLUSManaged

Partial Friend Class clsDPExperiment
    Inherits clsDPObject

#Region " Enums "

#End Region

#Region " Member Variables "

#End Region

#Region " Public Procedures "

    ''' <summary>
    ''' Reads every model row for this experiment and sets to NotPromoted any model that is not
    ''' already in that state. Returns False if the query is empty, no dataset comes back, an
    ''' exception is raised, or any single model fails to update. A failed model does not stop the
    ''' loop, so the remaining models are still processed.
    ''' </summary>
    Public Function UnpromoteAllModels(
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
        As Boolean

        Const METHOD_NAME As String = "UnpromoteAllModels"

        Dim query As String
        Dim dataWrapper As clsDPDataSetWrapper
        Dim model As clsDPModel
        Dim success As Boolean = True

        ' An empty query string is treated as failure rather than as an experiment with no models.
        query = clsDPModel.QueryStringForExperimentID(ID)

        If query <> "" Then

            dataWrapper = g_DBAccess.GetDataSetWrapper(query)
            If Not dataWrapper Is Nothing Then

                Try

                    While Not dataWrapper.EOF

                        model = New clsDPModel(dataWrapper)

                        ' AndAlso skips the write for models already in NotPromoted. A failed
                        ' write only clears success, so iteration carries on.
                        If model.PromotionState <> clsDPModel.PromotionStateEnum.NotPromoted AndAlso _
                            Not model.SetPromotionState(clsDPModel.PromotionStateEnum.NotPromoted, connection) Then success = False

                        ' Each model's resources are released before advancing, whether or not its
                        ' update succeeded.
                        model.ReleaseResources()

                        dataWrapper.MoveNext()

                    End While

                Catch ex As Exception

                    ' Models unpromoted before the exception keep their new state; nothing here
                    ' rolls them back.
                    success = False

                Finally

                    ' Runs on both the normal and exception paths, so the dataset wrapper is
                    ' closed however the loop ends.
                    dataWrapper.Close()
                    dataWrapper = Nothing

                End Try

            Else

                success = False

            End If

        Else

            success = False

        End If

        Return success

    End Function

#End Region

#Region " Private Procedures "

    ''' <summary>
    ''' Builds or refreshes the cached m_ConditionInformation. On first use it records accelerator
    ''' availability, whether the project is a classification or temporal project, a zero
    ''' project-processing flag, and training/TCV row counts from the data allocation. Input/output
    ''' counts are filled or marked unavailable only when the requested raw-inputs mode differs from
    ''' the mode last applied. Any failure discards the cache so the next call rebuilds it.
    ''' </summary>
    Private Function UpdateConditionInformation(
        Optional ByVal setInputsToTotalRaw As Boolean = False, _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "UpdateConditionInformation"

        Dim success As Boolean = True
        ' Example: the cache exists, was last built with raw inputs off, and this call passes
        ' True. dataChanged is then True and the counts get filled. The same call repeated gives
        ' False, and nothing below is redone.
        Dim dataChanged As Boolean = (setInputsToTotalRaw <> m_ConditionInformationSetToRawInputs)
        Dim inputColumns As List(Of clsDPExperimentColumn)
        Dim outputColumns As List(Of clsDPExperimentColumn)

        'Ensure updated allocation info is available
        If m_ConditionInformation Is Nothing Then

            ' A freshly built object has no input/output counts yet, so only a True request needs
            ' them filled. A False request leaves the new object's Inputs/Outputs values as
            ' constructed.
            dataChanged = setInputsToTotalRaw

            m_ConditionInformation = New clsDPProcessingListItemParameter.ConditionInformationClass()
            m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.AcceleratorAvailable) = Engine_HaveActiveAcceleratorOnServer()
            m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.ForClassificationProject) = (ProjectType(connection) = clsDPProject.ProjectTypeEnum.Classification)
            m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.ForProjectProcessing) = 0
            m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.ForTemporalProject) = IsPrediction(connection)

            ' Row counts come from the allocation only when an allocation ID is set. Otherwise
            ' TrainingRows and TCVRows stay unset and success remains True.
            If m_DataAllocationID > 0 Then

                If (Storage_LoadDataAllocation(connection)) Then

                    'Adjust allocation data if necessary
                    If m_DataAllocation.TrainingSetRows = 0 Then _
                        success = m_DataAllocation.SetTotalRows(TotalProjectRows(connection), TotalExperimentRows(connection), ExperimentDataFirstRow(connection))

                    ' A zero training count first triggers SetTotalRows with the project rows,
                    ' experiment rows and first experiment row. If the count is still zero
                    ' afterwards, the whole update fails.
                    If success AndAlso m_DataAllocation.TrainingSetRows > 0 Then

                        m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) = m_DataAllocation.TrainingSetRows
                        ' TCVRows is training plus cross-validation rows. For example, 700
                        ' training and 150 cross-validation rows give TrainingRows 700 and TCVRows
                        ' 850.
                        m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TCVRows) = m_DataAllocation.TrainingSetRows + m_DataAllocation.CrossValidationSetRows

                    Else

                        success = False

                    End If

                Else

                    success = False    'LoadDataAllocation() generates its own error message in this case

                End If

            End If

        End If

        If dataChanged Then

            m_ConditionInformationSetToRawInputs = setInputsToTotalRaw

            If setInputsToTotalRaw Then

                ' Inputs is the number of columns with Input usage and Outputs the number with
                ' Desired usage. A Nothing list for either fails the update.
                inputColumns = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Input, , , , connection)
                If Not inputColumns Is Nothing Then
                    m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Inputs) = inputColumns.Count
                Else
                    success = False
                End If


                outputColumns = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, , , , connection)
                If Not outputColumns Is Nothing Then
                    m_ConditionInformation.Value(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Outputs) = outputColumns.Count
                Else
                    success = False
                End If

            Else

                ' Turning raw-input mode off marks Inputs, Outputs, PNNWeights and SVMWeights as
                ' unavailable rather than setting them to zero.
                m_ConditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Inputs) = False
                m_ConditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Outputs) = False
                m_ConditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.PNNWeights) = False
                m_ConditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SVMWeights) = False

            End If

        End If

        If Not success Then
            ' A partially filled cache is never kept. The next call starts again from a new
            ' ConditionInformationClass.
            m_ConditionInformation = Nothing
        End If

        Return success

    End Function

#End Region

#Region " Class Interface - Handle Change "

    ''' <summary>
    ''' Computes a new contribution-count threshold from the value returned for this experiment with
    ''' N = 20, floored at 4. A result of 2 becomes 4; a result of 9 stays 9. If the threshold
    ''' differs from the stored one, it is stored under a record lock and handed to HandleChange.
    ''' </summary>
    Public Function UpdateAdjustExperimentContributionCountThreshold( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "UpdateAdjustExperimentContributionCountThreshold"

        Dim newThreshold As Integer
        Dim success As Boolean = True

        newThreshold = Database_ExperimentColumnNthHighestContributionCount(m_ID, 20, connection)
        If newThreshold < 4 Then newThreshold = 4

        ' An unchanged threshold returns True without taking the lock.
        If newThreshold <> m_AdjustExperimentContributionCountThreshold Then

            ' The comparison is repeated after the lock-and-refresh call. If the field already
            ' equals newThreshold at that point, nothing is written and HandleChange is not
            ' called.
            If Storage_RequestRecordLockAndRefresh(connection) Then

                Try

                    If newThreshold <> m_AdjustExperimentContributionCountThreshold Then

                        m_AdjustExperimentContributionCountThreshold = newThreshold

                        ' While experiment adjustment is active, a neural-only pending-task
                        ' priority update is requested before HandleChange runs.
                        If m_AdjustExperimentState <> AdjustExperimentStateEnum.Off Then
                            RequestPendingTaskPriorityUpdate(PendingTaskPriorityUpdateEnum.NeuralOnly, connection)
                        End If

                        success = HandleChange(connection)

                    End If

                Catch ex As Exception

                    success = False

                Finally

                    ' The lock is released even if HandleChange throws. When the lock request
                    ' itself fails, there is nothing to release and the method returns False.
                    Storage_ReleaseRecordLock(connection)

                End Try

            Else

                success = False

            End If

        End If

        Return success

    End Function

    ''' <summary>
    ''' For an experiment that is at least Created and not Deleted, flags each pending task for an
    ''' importance update. Only neural tasks are selected when the pending update is NeuralOnly. The
    ''' pending request is cleared only after every step succeeded, so a failed run leaves it set.
    ''' Experiments outside that state range return True and are left untouched.
    ''' </summary>
    Public Function UpdatePendingTaskImportanceOnThread( _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "UpdatePendingTaskImportanceOnThread"

        Dim query As String
        Dim dataWrapper As clsDPDataSetWrapper
        Dim task As clsDPTask
        Dim success As Boolean = True

        ' Relies on the enum's numeric order: states below Created are skipped, and Deleted is
        ' excluded explicitly.
        If m_State >= ExperimentStateEnum.Created AndAlso m_State <> ExperimentStateEnum.Deleted Then

            query = clsDPTask.QueryStringForPendingTasks(m_ID, m_PendingTaskPriorityUpdate = PendingTaskPriorityUpdateEnum.NeuralOnly)

            If query <> "" Then

                dataWrapper = g_DBAccess.GetDataSetWrapper(query, connection)
                If Not dataWrapper Is Nothing Then

                    Try

                        While Not dataWrapper.EOF

                            task = New clsDPTask(dataWrapper)

                            task.SetImportanceUpdatePending(True, connection)

                            dataWrapper.MoveNext()

                        End While

                    Catch ex As Exception

                        success = False

                    Finally

                        dataWrapper.Close()
                        dataWrapper = Nothing

                    End Try

                Else

                    success = False

                End If

            Else

                success = False

            End If

            ' Clears exactly the pending-update value that chose the query, and only when the
            ' flagging pass succeeded.
            If success Then success = ClearPendingTaskPriorityUpdate(m_PendingTaskPriorityUpdate, connection)

        End If

        Return success

    End Function

#End Region

#Region " Base-Class Overrides "

    ''' <summary>
    ''' Classes based on clsDPObject should override this and return True only if they support
    '''   record locking.
    ''' </summary>
    Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean

        ' Returns True unconditionally, which UpdateAdjustExperimentContributionCountThreshold
        ' depends on when it requests a record lock.
        Const METHOD_NAME As String = "Storage_ClassSupportsRecordLocking"

        Dim success As Boolean = True

        Return success

    End Function

    ''' <summary>
    ''' Deletes the experiment's children in three phases: tasks, then experiment columns, then the
    ''' project data tables this experiment generated. Each phase runs only if every earlier phase
    ''' succeeded. Within a phase, all rows are first read into a list and the wrapper is closed, so
    ''' no dataset wrapper is open while the deletes run. A stop request marks failure, and every
    ''' remaining item is skipped but still released.
    ''' </summary>
    Protected Overrides Function Storage_Delete_Children( _
        Optional ByRef errorMessage As String = "", _
        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
        Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean

        Const METHOD_NAME As String = "Storage_Delete_Children"

        Dim success As Boolean = True

        Dim tasks As List(Of clsDPTask)
        Dim query As String
        Dim dataWrapper As clsDPDataSetWrapper

        Dim columns As List(Of clsDPExperimentColumn)

        Dim tables As List(Of clsDPProjectDataTable)

        If success Then

            tasks = New List(Of clsDPTask)
            query = clsDPTask.QueryStringForExperimentID(ID, False)
            If query <> "" Then

                dataWrapper = g_DBAccess.GetDataSetWrapper(query)
                If Not dataWrapper Is Nothing Then

                    Try

                        While Not dataWrapper.EOF

                            tasks.Add(New clsDPTask(dataWrapper))

                            dataWrapper.MoveNext()

                        End While

                    Catch ex As Exception

                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "clsDPTask")

                    Finally

                        dataWrapper.Close()
                        dataWrapper = Nothing

                    End Try

                Else

                    success = False

                    errorMessage = "Could not access tasks: " & g_DBAccess.GetLastError

                End If

            Else

                success = False

                errorMessage = "Could not get clsDPTask query."

            End If

            If success Then

                ' A failed task delete clears success, but the loop continues. errorMessage is
                ' passed by reference to every delete, so it holds the most recent message
                ' written.
                For Each task As clsDPTask In tasks

                    If Not threadController Is Nothing AndAlso threadController.StopRequested Then
                        success = False
                    Else

                        If Not task.Storage_Delete(errorMessage, connection, threadController) Then _
                            success = False

                    End If

                    task.ReleaseResources()

                Next

            End If

        End If

        ' Columns are deleted only after every task delete succeeded without a stop request.
        If success Then

            columns = New List(Of clsDPExperimentColumn)
            query = clsDPExperimentColumn.QueryStringForExperimentID(ID)
            If query <> "" Then

                dataWrapper = g_DBAccess.GetDataSetWrapper(query)
                If Not dataWrapper Is Nothing Then

                    Try

                        While Not dataWrapper.EOF

                            columns.Add(New clsDPExperimentColumn(dataWrapper))

                            dataWrapper.MoveNext()

                        End While

                    Catch ex As Exception

                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "clsDPExperimentColumn")

                    Finally

                        dataWrapper.Close()
                        dataWrapper = Nothing

                    End Try

                Else

                    success = False

                    errorMessage = "Could not access columns: " & g_DBAccess.GetLastError

                End If

            Else

                success = False

                errorMessage = "Could not get clsDPExperimentColumn query."

            End If

            If success Then

                ' Same pattern as the task loop: a stop request or a failed delete clears success,
                ' and each column is released either way.
                For Each Column As clsDPExperimentColumn In columns

                    If Not threadController Is Nothing AndAlso threadController.StopRequested Then
                        success = False
                    Else

                        If Not Column.Storage_Delete(errorMessage, connection, threadController) Then _
                            success = False

                    End If

                    Column.ReleaseResources()

                Next

            End If

        End If

        If success Then

            tables = New List(Of clsDPProjectDataTable)
            ' Selects data tables by their generating experiment ID, not by ownership through a
            ' project.
            query = clsDPProjectDataTable.QueryStringForGeneratingExperimentID(ID)
            If query <> "" Then

                dataWrapper = g_DBAccess.GetDataSetWrapper(query)
                If Not dataWrapper Is Nothing Then

                    Try

                        While Not dataWrapper.EOF

                            tables.Add(New clsDPProjectDataTable(dataWrapper))

                            dataWrapper.MoveNext()

                        End While

                    Catch ex As Exception

                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "clsDPProjectDataTable")

                    Finally

                        dataWrapper.Close()
                        dataWrapper = Nothing

                    End Try

                Else

                    success = False

                    errorMessage = "Could not access data tables: " & g_DBAccess.GetLastError

                End If

            Else

                success = False

                errorMessage = "Could not get clsDPProjectDataTable query."

            End If

            If success Then

                ' Same pattern as the task loop: a stop request or a failed delete clears success,
                ' and each table is released either way.
                For Each table As clsDPProjectDataTable In tables

                    If Not threadController Is Nothing AndAlso threadController.StopRequested Then
                        success = False
                    Else

                        If Not table.Storage_Delete(errorMessage, connection, threadController) Then _
                            success = False

                    End If

                    table.ReleaseResources()

                Next

            End If

        End If

        ' Runs whether or not the deletes succeeded. The local experiment number is given back to
        ' the project only while the experiment is still in the Created state and the project
        ' loads.
        If m_State = ExperimentStateEnum.Created AndAlso Storage_LoadProject(, connection) Then
            m_Project.FreeLocalExperimentNumber(m_LocalExperimentNumber, connection)
        End If

        ' The first argument is False only for a failure with no stop request. For example,
        ' failure with no controller gives Not(True AndAlso True) = False. Failure with a stop
        ' requested gives Not(True AndAlso False) = True, so a stopped delete is reported like a
        ' success here.
        GenerateFailMessage(Not (Not success AndAlso (threadController Is Nothing OrElse Not threadController.StopRequested)), System.Reflection.MethodInfo.GetCurrentMethod(), errorMessage)

        Return success

    End Function

    ''' <summary>
    ''' Loads the data allocation once and caches it. A cached allocation returns True without
    ''' reloading. A missing ID fails with a message, and a lookup returning Nothing fails with an
    ''' empty message. m_DataAllocationLoadedLocally is set even when the lookup returns Nothing.
    ''' </summary>
    Protected Function Storage_LoadDataAllocation( _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "Storage_LoadDataAllocation"

        Dim strMessage As String = ""
        Dim success As Boolean = True

        If m_DataAllocation Is Nothing Then

            If m_DataAllocationID > 0 Then

                m_DataAllocation = Database_DataAllocationForID(m_DataAllocationID, connection)
                m_DataAllocationLoadedLocally = True
                If m_DataAllocation Is Nothing Then success = False

            Else

                success = False
                strMessage = "Data Allocation ID not set."

            End If

        End If

        GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), strMessage)

        Return success

    End Function

    ''' <summary>
    ''' forceReload discards the cached list before the lookup. A Nothing result from
    ''' Database_ProcessingListForID leaves success True, and only an unset ID counts as failure.
    ''' </summary>
    Protected Function Storage_LoadProcessingList( _
      Optional ByVal forceReload As Boolean = False, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "Storage_LoadProcessingList"

        Dim strMessage As String = ""
        Dim success As Boolean = True

        If forceReload AndAlso Not m_ProcessingList Is Nothing Then
            m_ProcessingList = Nothing
        End If

        If m_ProcessingList Is Nothing Then

            If m_ProcessingListID > 0 Then

                m_ProcessingList = Database_ProcessingListForID(m_ProcessingListID, connection)
                m_ProcessingListLoadedLocally = True

            Else

                success = False
                strMessage = "Processing List ID not set."

            End If

        End If

        GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), strMessage)

        Return success

    End Function

    ''' <summary>
    ''' Loads the project once by ID. When it is already loaded, forceRefresh refreshes the same
    ''' object in place instead of replacing it. Failure messages include the ID; for example, ID 12
    ''' gives "Project #12 not found."
    ''' </summary>
    Protected Function Storage_LoadProject( _
      Optional ByVal forceRefresh As Boolean = False, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const METHOD_NAME As String = "Storage_LoadProject"

        Dim strMessage As String = ""
        Dim success As Boolean = True

        If m_ProjectID > 0 Then

            If m_Project Is Nothing Then

                m_Project = Database_ProjectForID(m_ProjectID, connection)
                m_ProjectLoadedLocally = True

                If m_Project Is Nothing Then

                    success = False
                    strMessage = "Project #" & m_ProjectID & " not found."

                End If

            Else

                If forceRefresh Then

                    If Not m_Project.Storage_Refresh(connection) Then

                        success = False
                        strMessage = "Project refresh failed."

                    End If

                End If

            End If

        Else

            success = False
            strMessage = "Project ID not set."

        End If

        GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), strMessage)

        Return success

    End Function

    ''' <summary>
    ''' Copies each column of the current dataset row into the matching field, with no checks at
    ''' this level. The method always returns True.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific( _
      ByRef dataWrapper As clsDPDataSetWrapper, _
      ByRef errorMessage As String) As Boolean

        Const METHOD_NAME As String = "Storage_Reload_ClassSpecific"

        Dim success As Boolean = True

        m_Name = dataWrapper.Value(s_Name)
        m_ProjectID = dataWrapper.Value(s_ProjectID)
        m_ProcessingListID = dataWrapper.Value(s_ProcessingListID)
        m_State = dataWrapper.Value(s_State)
        m_DataAllocationID = dataWrapper.Value(s_DataAllocationID)
        m_LastTaskGeneration_Time = dataWrapper.Value(s_LastTaskGeneration_Time)
        m_LastTaskGeneration_SecondsAllocated = dataWrapper.Value(s_LastTaskGeneration_SecondsAllocated)
        m_LastTaskGeneration_MaximumInputs = dataWrapper.Value(s_LastTaskGeneration_MaximumInputs)
        m_LastTaskGeneration_Flags = dataWrapper.Value(s_LastTaskGeneration_Flags)
        m_LastTaskEvolution_Time = dataWrapper.Value(s_LastTaskEvolution_Time)
        m_LastTaskEvolution_SecondsAllocated = dataWrapper.Value(s_LastTaskEvolution_SecondsAllocated)
        m_LastTaskEvolution_MaximumInputs = dataWrapper.Value(s_LastTaskEvolution_MaximumInputs)
        m_LastTaskEvolution_Flags = dataWrapper.Value(s_LastTaskEvolution_Flags)
        m_FirstProcessingTime = dataWrapper.Value(s_FirstProcessingTime)
        m_LastPauseStartTime = dataWrapper.Value(s_LastPauseStartTime)
        m_LastWorkUnitClaimedTime = dataWrapper.Value(s_LastWorkUnitClaimedTime)
        m_TotalPreviousPauseSeconds = dataWrapper.Value(s_TotalPreviousPauseSeconds)
        m_NotificationEmail = dataWrapper.Value(s_NotificationEmail)
        m_Notes = dataWrapper.Value(s_Notes)
        m_LocalExperimentNumber = dataWrapper.Value(s_LocalExperimentNumber)
        m_LastLocalModelNumber = dataWrapper.Value(s_LastLocalModelNumber)
        m_LastLocalPartialModelNumber = dataWrapper.Value(s_LastLocalPartialModelNumber)
        m_HaltedReason = dataWrapper.Value(s_HaltedReason)
        m_NeuralProcessingLevel = dataWrapper.Value(s_NeuralProcessingLevel)
        m_PreprocessingLevel = dataWrapper.Value(s_PreprocessingLevel)
        m_TemporalProcessingLevel = dataWrapper.Value(s_TemporalProcessingLevel)
        m_NeuralPotentialRatio = dataWrapper.Value(s_NeuralPotentialRatio)
        m_NeuralPotentialRatioUpdateTime = dataWrapper.Value(s_NeuralPotentialRatioUpdateTime)
        m_EvolveNNTopologyPriority = dataWrapper.Value(s_EvolveNNTopologyPriority)
        m_EvolveNNParameterPriority = dataWrapper.Value(s_EvolveNNParameterPriority)
        m_HaltExperimentTriggerLevel = dataWrapper.Value(s_HaltExperimentTriggerLevel)
        m_AdjustExperimentTriggerLevel = dataWrapper.Value(s_AdjustExperimentTriggerLevel)
        m_AdjustExperimentState = dataWrapper.Value(s_AdjustExperimentState)
        m_AdjustExperimentContributionCountThreshold = dataWrapper.Value(s_AdjustExperimentContributionCountThreshold)
        m_FailCount = dataWrapper.Value(s_FailCount)
        m_PendingTaskPriorityUpdate = dataWrapper.Value(s_PendingTaskPriorityUpdate)

        Return success

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Declares four indices, numbered 1 to 4: (ProjectID, State, Name), (ProcessingListID),
    ''' (State, LastWorkUnitClaimedTime) and (AdjustExperimentState).
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific( _
      ByRef errorMessage As String, _
      ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Const METHOD_NAME As String = "Storage_VerifyIndices_ClassSpecific"

        Dim success As Boolean = True

        'Make sure that the appropriate indices have been built for this table
        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ProjectID, s_State, s_Name)
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_ProcessingListID)
        Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_State, s_LastWorkUnitClaimedTime)
        Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, s_AdjustExperimentState)

        Return success

    End Function

    ''' <summary>
    ''' Declares two foreign keys to the ID columns of the named tables. ProjectID to Projects uses
    ''' Cascade for its first action and NoAction for its second. DataAllocationID to
    ''' DataAllocations uses NoAction for both.
    ''' </summary>
    Protected Overrides Function Storage_VerifyRelationships_ClassSpecific( _
      ByRef errorMessage As String, _
      ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Const METHOD_NAME As String = "Storage_VerifyRelationships_ClassSpecific"

        Dim success As Boolean = True

        'Make sure that the appropriate relationships exist for this table
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_ProjectID, "Projects", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)
        Database_VerifyRelationshipWithCheck(success, Storage_TableName, s_DataAllocationID, "DataAllocations", s_ID, connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.NoAction, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

        Return success

    End Function

#End Region

End Class
