' Exposes the model's properties from P to W and the functions that change its promotion state,
' lifecycle state, weights and statistics. Most getters first load the related task, project,
' experiment, production definition, statistics or weights through a Storage_Load call. If that
' load fails, they return a fallback value instead of raising. Each mutator follows the same
' pattern: take the record lock and refresh, change fields, persist through HandleChange, and
' release the lock in Finally. Failures are reported through a success flag plus a fail message.
' FinalizeStatistics runs a fixed sequence: input sensitivities, per-set statistics, scores,
' contributions, display name and completion state, followed by autopromotion once the lock is
' released.
Option Strict On

Partial Friend Class clsDPModel
    Inherits clsDPObject

    ''' <summary>
    ''' Delegates to the loaded task and passes includeEqualMinMax through unchanged; if the task
    ''' cannot be loaded, the parameter is reported as not evolvable.
    ''' </summary>
    Public ReadOnly Property ParameterCanBeEvolved(taskParameter As clsDPTaskParameter, Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional includeEqualMinMax As Boolean = False) As Boolean
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task.ParameterCanBeEvolved(taskParameter, connection, includeEqualMinMax)
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property PartialIndex As Integer
        Get
            Return m_PartialIndex
        End Get
    End Property

    ''' <summary>
    ''' Reads the prediction type from the loaded project; on load failure it returns the enum
    ''' member whose value is zero, which callers cannot tell apart from a real value.
    ''' </summary>
    Public ReadOnly Property PredictionType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.PredictionTypeEnum
        Get
            If Storage_LoadProject(False, connection) Then
                Return m_Project.PredictionType
            Else
                Return CType(0, clsDPProject.PredictionTypeEnum)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Neural_GreedySearch when the task cannot be loaded, so a load failure looks
    ''' like an ordinary greedy-search task to callers.
    ''' </summary>
    Public ReadOnly Property ProcessingClass(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask.ProcessingClassEnum
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task.ProcessingClass
            Else
                Return clsDPTask.ProcessingClassEnum.Neural_GreedySearch
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the production definition cannot be loaded, so callers must check for
    ''' Nothing before using the result.
    ''' </summary>
    Public ReadOnly Property ProductionDefinition(Optional useProjectWeights As Boolean = True, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProductionDefinition
        Get
            If Storage_LoadProductionDefinition(useProjectWeights, False, connection, False, False, False) Then
                Return m_ProductionDefinition
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike the neighbouring properties, useProjectWeights is required here; the result is 0 when
    ''' the definition cannot be loaded.
    ''' </summary>
    Public ReadOnly Property ProductionDefinitionID(useProjectWeights As Boolean, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadProductionDefinition(useProjectWeights, False, connection, False, False, False) Then
                Return CInt(m_ProductionDefinition.ID)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ProductionDefinitionName(Optional useProjectWeights As Boolean = True, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadProductionDefinition(useProjectWeights, False, connection, False, False, False) Then
                Return m_ProductionDefinition.Name
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the allocation type through the project's DataAllocation; Standard is returned when
    ''' the project cannot be loaded.
    ''' </summary>
    Public ReadOnly Property ProjectAllocationType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation.AllocationTypeEnum
        Get
            If Storage_LoadProject(False, connection) Then
                Return m_Project.DataAllocation(connection).AllocationType
            Else
                Return clsDPDataAllocation.AllocationTypeEnum.Standard
            End If
        End Get
    End Property

    Public ReadOnly Property ProjectID As Integer
        Get
            Return m_ProjectID
        End Get
    End Property

    ''' <summary>
    ''' Looks up the project's clean external-data table by m_ProjectID and returns its ID, with no
    ''' project load needed.
    ''' </summary>
    Public ReadOnly Property ProjectDataTableID(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Return modDPDatabase.Database_ProjectDataTableIDForProjectID(m_ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Uses the raw external-data table rather than the clean one; 0 means no such table was found
    ''' for the project.
    ''' </summary>
    Public ReadOnly Property ProjectExternalDataSourceID(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim projectDataTable As clsDPProjectDataTable
            projectDataTable = modDPDatabase.Database_ProjectDataTableForProjectID(m_ProjectID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, Nothing)
            If projectDataTable IsNot Nothing Then
                Return CInt(projectDataTable.ExternalDataSourceID)
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ProjectName(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadProject(False, connection) Then
                Return m_Project.Name
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property ProjectScore As Double
        Get
            Return m_ProjectScore
        End Get
    End Property

    Public ReadOnly Property ProjectScoreBasisString As String
        Get
            Return m_ProjectScoreBasisString
        End Get
    End Property

    ''' <summary>
    ''' Derived only from m_NumberOfClasses, not from the project record: 3 classes gives
    ''' Classification, while 0 or any non-positive count gives FunctionApproximation.
    ''' </summary>
    Public ReadOnly Property ProjectType As clsDPProject.ProjectTypeEnum
        Get
            If m_NumberOfClasses > 0 Then
                Return clsDPProject.ProjectTypeEnum.Classification
            Else
                Return clsDPProject.ProjectTypeEnum.FunctionApproximation
            End If
        End Get
    End Property

    Public ReadOnly Property PromotionState As PromotionStateEnum
        Get
            Return m_PromotionState
        End Get
    End Property

    ''' <summary>
    ''' Delegated to the task; 0 is returned when the task cannot be loaded.
    ''' </summary>
    Public ReadOnly Property SamplesToWeightsRatio(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task.SamplesToWeightsRatio(connection)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Locks and refreshes first, so the comparison with m_PromotionState uses the stored value.
    ''' Setting the current value again changes nothing and still returns True.
    ''' </summary>
    Public Function SetPromotionState(value As PromotionStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_PromotionState Then
                    m_PromotionState = value

                    ' Matches tasks whose SourceTaskID is this model's task and whose
                    ' EvolutionClass is ProjectProcessing. These are paused or resumed together with the model.
                    Dim criteria As String = "(" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "EvolutionClass", False) & " = " & CStr(clsDPTask.ProcessingClassEnum.ProjectProcessing) & ") AND (" &
                        clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SourceTaskID", False) & " = " & CStr(m_TaskID) & ")"

                    ' Demotion pauses the model only when it is ProjectProcessingPending, and
                    ' pauses the matching tasks with it; models in any other state keep their
                    ' state.
                    If value = PromotionStateEnum.NotPromoted Then
                        If m_State = ModelStateEnum.ProjectProcessingPending Then
                            ' SetState is deferred so that the single HandleChange at the end
                            ' persists the promotion state and the model state together.
                            If Not SetState(ModelStateEnum.ProjectProcessingPaused, connection, True) Then
                                success = False
                            End If
                            If Not modDPDatabase.Database_PauseOrResumeTasksWithCriteria(criteria, True, connection) Then
                                success = False
                            End If
                        End If
                    Else
                        ' Every promotion, whatever the model's state, stamps the promotion time
                        ' from the database clock rather than the local clock.
                        m_PromotionTime = modDPGlobals.g_DBAccess.GetDatabaseTime(connection, False)
                        ' Only a paused model is resumed, which mirrors the demotion branch:
                        ' Paused returns to Pending and the matching tasks are resumed.
                        If m_State = ModelStateEnum.ProjectProcessingPaused Then
                            If Not SetState(ModelStateEnum.ProjectProcessingPending, connection, True) Then
                                success = False
                            End If
                            If Not modDPDatabase.Database_PauseOrResumeTasksWithCriteria(criteria, False, connection) Then
                                success = False
                            End If
                        End If
                    End If

                    ' HandleChange runs even if pausing or resuming failed above, so the new
                    ' promotion state is still persisted while the method reports False.
                    If Not HandleChange(connection) Then
                        success = False
                    End If
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            ' When the lock cannot be obtained, nothing is changed and False is returned.
            success = False
        End If

        Return success
    End Function

    Public ReadOnly Property PromotionTime As Date
        Get
            Return m_PromotionTime
        End Get
    End Property

    Public ReadOnly Property Report_ExperimentDescription(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadExperiment(False, connection) Then
                Return m_Experiment.Report_Description(Nothing)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Report_ProjectDataDescription(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadProject(False, connection) Then
                Return m_Project.Report_DataDescription(Nothing)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Report_ProjectDesiredDescription(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadProject(False, connection) Then
                Return m_Project.Report_DesiredDescription(Nothing)
            Else
                Return ""
            End If
        End Get
    End Property

    Public Function RequestGarbageCollection(Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional evolveSamplesMinPercent As Double = 0.1, Optional ByRef garbageCollectionCompleted As Boolean = False) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True

        errorMessage = ""
        ' Reset up front so that every early exit reports that no collection happened.
        garbageCollectionCompleted = False

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                Dim keepModel As Boolean = False

                ' Throttled by database time: the check runs if it has never run (the 1/1/1900
                ' sentinel) or if more than 5 minutes have passed. For example, with a last check
                ' at 10:00, a call at 10:04 does nothing and returns True, while a call at 10:06
                ' proceeds.
                If m_LastGarbageCollectionCheck = #1/1/1900# OrElse modDPGlobals.g_DBAccess.GetDatabaseTime(connection, False).Subtract(m_LastGarbageCollectionCheck).TotalMinutes > 5 Then
                    ' A partial-output model is kept if it holds the best experiment score for its
                    ' partial index, or if any output column's experiment column is used by an
                    ' active model. If data access cannot be initialized, this branch keeps
                    ' nothing.
                    If m_ModelScope = ModelScopeEnum.PartialOutputs Then
                        If m_IsBestExperimentScoreForPartialIndex Then
                            keepModel = True
                        ElseIf Storage_InitializeDataAccess(False, connection) Then
                            For Each column As clsDPProcessingDataColumn In m_Data.OutputColumns
                                If modDPDatabase.Database_ExperimentColumnIDUsedInActiveModel(CInt(column.ExperimentColumnID), connection) Then
                                    keepModel = True
                                End If
                            Next
                        End If
                    End If

                    ' The task makes the final decision. A task that cannot perform collection
                    ' keeps the model, and a task that fails to load also keeps it.
                    If Not keepModel Then
                        If Storage_LoadTask(connection) Then
                            keepModel = Not m_Task.CanPerformGarbageCollection(connection)
                        Else
                            keepModel = True
                        End If
                    End If

                    ' The steps run in order: clear the weights, then collect the task's garbage,
                    ' then mark the model GarbageCollected. Each step runs only if the previous
                    ' one succeeded, and the completed flag is set only after the state change
                    ' succeeds.
                    If Not keepModel Then
                        If Not SetWeightString("", connection) Then
                            success = False
                            errorMessage = "Clearing weights failed."
                        End If

                        If success Then
                            If Storage_LoadTask(connection) Then
                                If Not m_Task.RequestGarbageCollection(connection) Then
                                    success = False
                                    errorMessage = "Task garbage collection failed."
                                End If
                            Else
                                success = False
                                errorMessage = "Load task failed."
                            End If
                        End If

                        If success Then
                            ' The state is persisted immediately (not deferred). After this,
                            ' SetState and FinalizeStatistics refuse any further change to this
                            ' model.
                            If Not SetState(ModelStateEnum.GarbageCollected, connection, False) Then
                                success = False
                                errorMessage = "Could not set state."
                            Else
                                garbageCollectionCompleted = True
                            End If
                        End If
                    ElseIf Not SetLastGarbageCollectionCheck(connection) Then
                        success = False
                        errorMessage = "Could not set last garbage collection time."
                    End If
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
            errorMessage = "Could not lock record."
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Indexes the loaded statistics by allocation set; Score also fills the ByRef
    ''' scoreBasisString. The result is 0 when statistics cannot be loaded.
    ''' </summary>
    Public Function ScoreForAllocationSet(allocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByRef scoreBasisString As String = "", Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        If Storage_LoadStatistics(False, connection, False) Then
            Return m_Statistics(allocationSet).Score(scoreBasisString)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns 0 when the task cannot be loaded.
    ''' </summary>
    Public ReadOnly Property SourceTaskIDOfTask(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim sourceTaskID As Integer = 0
            If Storage_LoadTask(connection) Then
                sourceTaskID = CInt(m_Task.SourceTaskID)
            End If
            Return sourceTaskID
        End Get
    End Property

    Public ReadOnly Property State As ModelStateEnum
        Get
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' The GarbageCollected state is terminal: every request from it fails, even one that sets
    ''' GarbageCollected again, because this check comes before the equality test.
    ''' </summary>
    Public Function SetState(value As ModelStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional deferHandleChange As Boolean = False) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True

        errorMessage = ""

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If m_State = ModelStateEnum.GarbageCollected Then
                    success = False
                    errorMessage = "Setting to " & ModelStateEnumString_Brief(value) & " from GC"
                ElseIf (m_State = ModelStateEnum.ExperimentProcessingCompleted AndAlso value = ModelStateEnum.ExperimentProcessingPending) OrElse
                       (m_State = ModelStateEnum.ProjectProcessingCompleted AndAlso value = ModelStateEnum.ProjectProcessingPending) Then
                    success = False
                    errorMessage = "Setting to " & ModelStateEnumString_Brief(value) & " from " & ModelStateEnumString_Brief(m_State)
                ElseIf value <> m_State Then
                    m_State = value
                    ' With deferHandleChange set, the new state stays in memory only, and the
                    ' caller must call HandleChange itself, as SetPromotionState and
                    ' FinalizeStatistics do.
                    If Not deferHandleChange AndAlso Not HandleChange(connection) Then
                        success = False
                        errorMessage = "HandleChange failed."
                    End If
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
            errorMessage = "Could not get record lock."
        End If

        modDPGlobals.General_GenerateFailMessage(success, "Model.SetState", errorMessage, "")
        Return success
    End Function

    Public ReadOnly Property SubtaskNumber As Integer
        Get
            Return m_SubtaskNumber
        End Get
    End Property

    Public ReadOnly Property Task(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property TaskID As Integer
        Get
            Return m_TaskID
        End Get
    End Property

    ''' <summary>
    ''' The literal "ERROR" stands in for the topology name when the task cannot be loaded.
    ''' </summary>
    Public ReadOnly Property TopologyName(Optional brief As Boolean = True, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task.TopologyName(brief, connection)
            Else
                Return "ERROR"
            End If
        End Get
    End Property

    ''' <summary>
    ''' A new empty list is returned on load failure, so callers can iterate the result without a
    ''' null check.
    ''' </summary>
    Public ReadOnly Property TopologyParameters(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPTaskParameter)
        Get
            If Storage_LoadTask(connection) Then
                Return m_Task.Parameters(connection)
            Else
                Return New List(Of clsDPTaskParameter)
            End If
        End Get
    End Property

    Public ReadOnly Property VariationsCount(Optional completedOnly As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional evolutionType As clsDPTask.EvolutionTypeEnum = clsDPTask.EvolutionTypeEnum.None) As Integer
        Get
            ' The query is built from this model's experiment and task IDs and filtered by
            ' completedOnly and evolutionType; the database returns the count.
            Dim queryString As String = clsDPTask.QueryStringForVariationCount(m_ExperimentID, m_TaskID, completedOnly, evolutionType)
            Return CInt(modDPGlobals.g_DBAccess.GetSingleValueAsLong(queryString, connection, -1, 60, True, "VariationsCount", False, False, False, ""))
        End Get
    End Property

    Public ReadOnly Property VariationsTriedString(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim result As String
            ' Runs two count queries, completed first and then all; for example, 3 completed of 10
            ' gives "3/10".
            result = VariationsCount(True, connection).ToString() & "/" & VariationsCount(False, connection).ToString()
            ' "0/0" means no variations exist yet, so "Pending" is shown instead.
            If result = "0/0" Then
                result = "Pending"
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns "" when the weights cannot be loaded.
    ''' </summary>
    Public ReadOnly Property WeightString(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadWeights(connection, False) Then
                Return m_ModelWeights.WeightString
            Else
                Return ""
            End If
        End Get
    End Property

    Public Function SetWeightString(value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        ' The True flag is passed to the weights load only on this setter path; the loaded weights
        ' object stores the new string.
        If Storage_LoadWeights(connection, True) Then
            success = m_ModelWeights.SetWeightString(value, connection)
        Else
            ' If the weights cannot be loaded, only a request to clear them counts as success.
            ' This lets RequestGarbageCollection's clearing step succeed when there are no weights
            ' to load.
            success = (value = "")
        End If

        Return success
    End Function

    ''' <summary>
    ''' Builds a plain-text block of tab-separated label and value lines. Every statistic comes from
    ''' the Testing allocation set, and labels change to "Avg." wording when the model has more than
    ''' one output.
    ''' </summary>
    Public Function EmailSummary(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Dim summary As String = "Statistics" & vbCrLf & "--------------------" & vbCrLf
        Dim multipleOutputs As Boolean

        Try
            ' "F3" gives three decimals, so 0.87654 prints as 0.877.
            summary &= "Experiment Score: " & vbTab & ExperimentScore.ToString("F3") & vbCrLf

            multipleOutputs = NumberOfOutputs(connection) > 1

            ' Percent correct and ROC area apply only to classification, which ProjectType decides
            ' from the class count.
            If ProjectType = clsDPProject.ProjectTypeEnum.Classification Then
                ' "P3" multiplies by 100 and keeps three decimals, so 0.8765 prints as 87.650 with
                ' a culture-specific percent sign.
                summary &= "Percent Correct:  " & vbTab & Statistics_PercentCorrect(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("P3") & vbCrLf
                If multipleOutputs Then
                    summary &= "Avg. Area ROC:    "
                Else
                    summary &= "Area Under ROC:   "
                End If
                summary &= vbTab & Statistics_AverageAreaUnderROCCurve(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf
            End If

            If multipleOutputs Then
                summary &= "Avg. Correlation: "
            Else
                summary &= "Correlation:      "
            End If
            summary &= vbTab & Statistics_AverageCorrelation(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            summary &= "Max. Abs. Error:  " & vbTab & Statistics_MaximumAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            If multipleOutputs Then
                summary &= "Avg. MAE:         "
            Else
                summary &= "Mean Abs. Error:  "
            End If
            summary &= vbTab & Statistics_AverageMeanAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            If multipleOutputs Then
                summary &= "Avg. RMSE:        "
            Else
                summary &= "Root Mean Sq. Err:"
            End If
            summary &= vbTab & Statistics_AverageRootMeanSquaredError(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            If multipleOutputs Then
                summary &= "Avg. Norm. MAE:   "
            Else
                summary &= "Norm. MAE:        "
            End If
            summary &= vbTab & Statistics_AverageNormalizedMeanAbsoluteError(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            If multipleOutputs Then
                summary &= "Avg. Norm. RMSE:  "
            Else
                summary &= "Norm. RMSE:       "
            End If
            summary &= vbTab & Statistics_AverageNormalizedRootMeanSquaredError(clsDPDataAllocation.DataAllocationSetEnum.Testing, connection).ToString("F3") & vbCrLf

            summary &= "Weights:          " & vbTab & NumberOfWeights(connection) & vbCrLf
            summary &= "Samples/Weights:  " & vbTab & SamplesToWeightsRatio(connection).ToString("F3") & vbCrLf

            summary &= vbCrLf & "Inputs" & vbCrLf & "--------------------" & vbCrLf

            ' Each input is listed with its sensitivity formatted as a one-decimal percentage,
            ' followed by its display name.
            For Each input As clsDPModelInput In Inputs(connection)
                summary &= input.AveragePercentSensitivity.ToString("P1") & ": " & vbTab & input.DisplayName(Nothing) & vbCrLf
            Next
        Catch ex As Exception
            ' On an exception, the lines built so far are kept and the error text is appended, so
            ' a summary is always returned.
            summary &= vbCrLf & "Truncated due to error: " & ex.Message
        End Try

        Return summary
    End Function

    Public Function FinalizeStatistics(inputColumns As List(Of clsDPProcessingDataColumn), outputColumns As List(Of clsDPProcessingDataColumn), projectStatisticsAvailable As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True

        errorMessage = ""

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' A garbage-collected model has no weights left, so it is refused before any
                ' statistics work starts.
                If m_State = ModelStateEnum.GarbageCollected Then
                    success = False
                    errorMessage = "Garbage collected before statistics."
                Else
                    ' A failure here is recorded but does not stop statistics loading.
                    ' errorMessage can be overwritten by a later failure, so only the last message
                    ' is reported.
                    If Not FinalizeStatistics_Inputs(inputColumns, outputColumns, connection) Then
                        success = False
                        errorMessage = "FinalizeStatistics_Inputs failed."
                    End If

                    If Storage_LoadStatistics(True, connection, False) Then
                        ' The loop covers every enum value numerically from Training to Production
                        ' inclusive. It stops at the first set that is missing or fails to
                        ' finalize.
                        For allocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training To clsDPDataAllocation.DataAllocationSetEnum.Production
                            If m_Statistics(allocationSet) IsNot Nothing Then
                                If Not m_Statistics(allocationSet).FinalizeStatistics(outputColumns, connection) Then
                                    success = False
                                    errorMessage = "Statistics FinalizeStatistics failed."
                                    Exit For
                                End If
                            Else
                                success = False
                                errorMessage = "Statistics not allocated."
                                Exit For
                            End If
                        Next
                    Else
                        success = False
                        errorMessage = "LoadStatistics failed."
                    End If

                    ' Scores, contributions and display name are updated only while success holds,
                    ' in this order; the first failure skips all later steps.
                    If success AndAlso Not UpdateExperimentScore(connection, True) Then
                        success = False
                        errorMessage = "UpdateExperimentScore failed."
                    End If

                    If success AndAlso Not UpdateProjectScore(projectStatisticsAvailable, connection, True) Then
                        success = False
                        errorMessage = "UpdateProjectScore failed."
                    End If

                    If success AndAlso Not UpdateNeuralModelContributions(connection) Then
                        success = False
                        errorMessage = "UpdateNeuralModelContributions failed."
                    End If

                    If success AndAlso Not SetDisplayNameToDefault(connection, True) Then
                        success = False
                        errorMessage = "SetDisplayNameToDefault failed."
                    End If

                    ' projectStatisticsAvailable selects the completed state. The state is
                    ' deferred so that the one HandleChange below persists it along with the score
                    ' and display name changes.
                    If success Then
                        If projectStatisticsAvailable Then
                            If Not SetState(ModelStateEnum.ProjectProcessingCompleted, connection, True) Then
                                success = False
                                errorMessage = "Deferred set state ppc failed."
                            End If
                        ElseIf Not SetState(ModelStateEnum.ExperimentProcessingCompleted, connection, True) Then
                            success = False
                            errorMessage = "Deferred set state epc failed."
                        End If
                    End If

                    ' HandleChange runs even when earlier steps failed, so partial results are
                    ' persisted while False is returned.
                    If Not HandleChange(connection) Then
                        success = False
                        errorMessage = "Handle change failed."
                    End If
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
            errorMessage = "Could not get record lock."
        End If

        ' Autopromotion runs after the lock is released, and only on success for a model that has
        ' a positive experiment ID.
        If success AndAlso m_ExperimentID > 0 AndAlso Not AutopromoteBestModelForExperiment(m_ExperimentID, connection) Then
            success = False
            errorMessage = "AutopromoteBestModelForExperiment failed."
        End If

        modDPGlobals.General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Rebuilds this model's input records and normalizes their sensitivities; at least one input
    ''' column and one output column are required.
    ''' </summary>
    Public Function FinalizeStatistics_Inputs(inputColumns As List(Of clsDPProcessingDataColumn), outputColumns As List(Of clsDPProcessingDataColumn), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True
        Dim maxPercent As Double

        errorMessage = ""

        If inputColumns.Count > 0 AndAlso outputColumns.Count > 0 Then
            ' Stored inputs for this model ID are deleted first. If the delete fails, the
            ' type-specific routine still runs, but normalization is skipped.
            If modDPGlobals.g_DBAccess.QueryHasData(clsDPModelInput.QueryStringForModelID(m_ID), connection, False, True, Nothing) Then
                success = Storage_Delete_Inputs(errorMessage, connection, Nothing)
            End If

            ' m_Inputs is cleared before the type-specific routine fills it. If the routine adds
            ' nothing, the empty list later fails with "Maxpercent = 0.".
            m_Inputs = New List(Of clsDPModelInput)

            Select Case m_ModelType
                Case ModelTypeEnum.NeuralModel
                    If Not FinalizeStatistics_Inputs_NeuralModel(inputColumns, outputColumns, connection) Then
                        success = False
                        errorMessage = "FinalizeStatistics_Inputs_NeuralModel failed."
                    End If
                Case ModelTypeEnum.CombinedPartialModels
                    If Not FinalizeStatistics_Inputs_CombinedPartialModels(inputColumns, outputColumns, connection) Then
                        success = False
                        errorMessage = "FinalizeStatistics_Inputs_CombinedPartialModels failed."
                    End If
                Case ModelTypeEnum.CombinedSegments
                    If Not FinalizeStatistics_Inputs_CombinedSegments(inputColumns, outputColumns, connection) Then
                        success = False
                        errorMessage = "FinalizeStatistics_Inputs_CombinedSegments failed."
                    End If
                Case Else
                    success = False
                    errorMessage = "Unknown model type."
            End Select

            If success AndAlso m_Inputs IsNot Nothing Then
                ' Relative sensitivity is each input's percent divided by the largest percent. For
                ' example, 0.2, 0.5 and 0.1 become 0.4, 1.0 and 0.2.
                maxPercent = 0
                For Each input As clsDPModelInput In m_Inputs
                    If input.AveragePercentSensitivity > maxPercent Then
                        maxPercent = input.AveragePercentSensitivity
                    End If
                Next

                ' If no input has a positive percent, division is impossible and the method fails.
                If maxPercent > 0 Then
                    For Each input As clsDPModelInput In m_Inputs
                        ' A failing input does not stop the loop; the remaining inputs are still
                        ' updated.
                        If Not input.SetAverageRelativeSensitivity(input.AveragePercentSensitivity / maxPercent, connection) Then
                            success = False
                            errorMessage = "Override AverageRelativeSensitivity failed."
                        End If
                    Next
                Else
                    success = False
                    errorMessage = "Maxpercent = 0."
                End If
            ElseIf success Then
                success = False
                errorMessage = "Inputs unset."
            End If
        Else
            success = False
            ' The message records the counts, for example "0 inputs, 2 outputs".
            errorMessage = inputColumns.Count & " inputs, " & outputColumns.Count & " outputs"
        End If

        modDPGlobals.General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

End Class
