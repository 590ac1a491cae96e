' Computes and stores a task's importance score, which is a product of priority, data,
' similar-range and decline multipliers with fixed overrides for specially flagged tasks, scaled
' to a 0–100 style value. UpdateImportance first refreshes three improvement fields through
' UpdateImprovementInputScore, UpdateImprovementInputDeclineCount and
' UpdateImprovementOutputScore, then builds the score and a basis string recording how it was
' formed. Each of these updates holds the task's record lock for its duration, compares the new
' value with the stored field, and raises a shared changed flag so the caller can persist once
' through HandleChange. Storage_AddIfUniqueVariation uses a variation key either to add a new task
' (importance first, then record, columns, parameters and work units) or to redirect the evolution
' of an existing matching task. HandleLearningRuleChange seeds per-layer step sizes for momentum
' learning rules.
Option Explicit On

Imports System.Reflection

Partial Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)

    ''' <summary>
    ''' Returns False on any failure, after reporting it through GenerateFailMessage. deferUpdate
    ''' skips the final HandleChange so a caller can save the task itself, as
    ''' Storage_AddIfUniqueVariation does before the task is added. checkForAdjustedExperiments
    ''' gates the adjusted-experiment threshold and best-model checks below.
    ''' </summary>
    Public Function UpdateImportance(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferUpdate As Boolean = False, Optional ByVal checkForAdjustedExperiments As Boolean = True) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True
        errorMessage = ""

        ' The lock request also refreshes the record; the Finally block releases the lock on every
        ' path that obtained it, including exceptions.
        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                Dim scoreChanged As Boolean = False
                ' A task with no experiment gets fixed mandatory priority and importance 100
                ' without any scoring; this branch leaves m_RawImportance untouched and does not
                ' call HandleChange.
                If m_ExperimentID = 0 Then
                    m_ProcessingPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory
                    m_Importance = 100
                    m_ImportanceBasisString = "Promoted Model Statistics"
                ElseIf Not Storage_InitializeData(connection) Then
                    success = False
                    errorMessage = "Storage_InitializeData failed."
                ElseIf Not Storage_LoadProcessingDefinition(False, connection) Then
                    success = False
                    errorMessage = "LoadProcessingDefinition failed."
                Else
                    ' The helpers run in order and stop at the first failure; each defers
                    ' HandleChange and can only set scoreChanged to True. A failure sets success
                    ' False, but the importance below is still recomputed from the fields as they
                    ' currently stand.
                    If Not UpdateImprovementInputScore(connection, True, scoreChanged) Then
                        success = False
                        errorMessage = "UpdateImprovementInputScore failed."
                    ElseIf Not UpdateImprovementInputDeclineCount(connection, True, scoreChanged) Then
                        success = False
                        errorMessage = "UpdateImprovementInputDeclineCount failed."
                    ElseIf Not UpdateImprovementOutputScore(False, connection, True, scoreChanged) Then
                        success = False
                        errorMessage = "UpdateImprovementOutputScore failed."
                    End If

                    Dim rawImportance As Double = 0
                    Dim importance As Double = 0
                    Dim basisString As String = "0"

                    ' Neural potential tasks take a fixed raw importance of 1 (100 after scaling)
                    ' and skip every multiplier and override.
                    If IsNeuralPotential(Nothing) Then
                        rawImportance = 1
                        importance = rawImportance
                        basisString = "Potential"
                    Else
                        Dim priorityBasis As String = ""
                        Dim priorityMultiplier As Double = clsDPProcessingDefinitionParameter.ScoreMultiplierForPriority(m_ProcessingPriority, priorityBasis)

                        Dim sourceModel As clsDPModel = Nothing
                        ' Only model tasks get a source model; otherwise Nothing is passed into
                        ' the data multiplier.
                        If IsModel(connection) Then
                            sourceModel = ModelForSourceTask(connection)
                        End If

                        Dim sourceIsBestModel As Boolean = False
                        Dim sourceIsNotBestModel As Boolean = False
                        Dim adjustThreshold As Double = 0
                        ' The threshold comes from the loaded experiment, or is 4 when only the
                        ' database reports the experiment as adjusted. The best-model comparison
                        ' needs m_Experiment loaded, so on the database fallback path both source
                        ' flags stay False.
                        If checkForAdjustedExperiments AndAlso IsNeuralProcessing(connection) Then
                            If m_Experiment IsNot Nothing Then
                                adjustThreshold = m_Experiment.AdjustExperimentContributionCountThreshold
                            ElseIf modDPDatabase.Database_ExperimentIsAdjusted(m_ExperimentID, connection) Then
                                adjustThreshold = 4
                            End If
                            If adjustThreshold > 0 AndAlso m_SourceTaskID <> 0 AndAlso m_Experiment IsNot Nothing Then
                                If m_SourceTaskID = m_Experiment.BestModelTaskID(connection) Then
                                    sourceIsBestModel = True
                                Else
                                    sourceIsNotBestModel = True
                                End If
                            End If
                        End If

                        Dim evolutionWeight As Double = 0
                        ' Topology and Parameters weights come from the experiment, with Topology
                        ' getting an extra 0.1 while the experiment's adjust state is not Off;
                        ' SampleBased is fixed at 2. Any other type, or a failed experiment load,
                        ' leaves the weight at 0.
                        If m_EvolutionType = clsDPTask.EvolutionTypeEnum.Topology OrElse m_EvolutionType = clsDPTask.EvolutionTypeEnum.Parameters Then
                            If Storage_LoadExperiment(False, connection, False) Then
                                evolutionWeight = m_Experiment.EvolutionWeightForType(m_EvolutionType)
                                If m_EvolutionType = clsDPTask.EvolutionTypeEnum.Topology AndAlso m_Experiment.AdjustExperimentState <> clsDPExperiment.AdjustExperimentStateEnum.Off Then
                                    evolutionWeight += 0.1
                                End If
                            End If
                        ElseIf m_EvolutionType = clsDPTask.EvolutionTypeEnum.SampleBased Then
                            evolutionWeight = 2
                        End If

                        Dim dataBasis As String = ""
                        Dim dataMultiplier As Double = m_Data.ScoreMultiplier(dataBasis, IsModel(Nothing), m_ModelPartialIndex, sourceModel, m_EvolutionType, evolutionWeight, adjustThreshold, m_SpecialCaseType = clsDPTask.SpecialCaseTypeEnum.ForceTryInputs, m_SampleBasedPercentageGain, sourceIsNotBestModel, connection)

                        Dim similarMultiplier As Double = 1
                        Dim similarBasis As String = ""
                        ' The similar-range multiplier applies only when the processing definition
                        ' asks for a similar range; its basis records the multiplier to three
                        ' decimals.
                        If m_ProcessingDefinition.DesiredInputCharacteristic = clsDPProcessingDefinition.DesiredInputCharacteristicEnum.WantSimilarRange Then
                            similarMultiplier = m_Data.ScoreMultiplier_SimilarRange(connection)
                            similarBasis = "*Sim(" & similarMultiplier.ToString("F3") & ")"
                        End If

                        Dim declineMultiplier As Double = 1
                        Dim declineBasis As String = ""
                        ' The penalty compounds once per decline, so a count of 3 gives
                        ' PENALTY_IMPROVEMENTDECLINECOUNT cubed. It is skipped when the source is
                        ' the experiment's best model. The basis appends the per-source breakdown
                        ' built by UpdateImprovementInputDeclineCount, such as "Src(2)+ColA(1)".
                        If m_ImprovementInputDeclineCount > 0 AndAlso Not sourceIsBestModel Then
                            declineMultiplier = PENALTY_IMPROVEMENTDECLINECOUNT ^ m_ImprovementInputDeclineCount
                            declineBasis = "*Dec(" & PENALTY_IMPROVEMENTDECLINECOUNT & "^" & m_ImprovementInputDeclineCount & ")"
                            If m_ImprovementInputDeclineCountBasisString <> "" Then
                                declineBasis = declineBasis & ":" & m_ImprovementInputDeclineCountBasisString
                            End If
                        End If

                        ' Worked example: priority 1.5, data 0.8, similar 1 and decline 0.5 give
                        ' 0.6, which becomes raw importance 60 after scaling below.
                        rawImportance = priorityMultiplier * dataMultiplier * similarMultiplier * declineMultiplier
                        basisString = "Task(" & priorityBasis & "*" & dataBasis & similarBasis & declineBasis & ")"
                        importance = rawImportance

                        ' The flags replace the product with fixed values: 1 for best source, 0.99
                        ' for trying underused inputs, and 0.98 for the best partial model, giving
                        ' 100, 99 and 98 after scaling. Other partial models are penalised by
                        ' multiplication instead. Raw importance keeps the unadjusted product, so
                        ' for flagged tasks m_RawImportance differs from m_Importance.
                        If m_IsBestTaskForBestModelSourceTask Then
                            importance = 1
                            basisString &= "+BestSource"
                            If m_IsBestTaskForTestingUnderusedInputs Then
                                basisString &= "+TryInput"
                            End If
                        ElseIf m_IsBestTaskForTestingUnderusedInputs Then
                            importance = 0.99
                            basisString &= "+TryInput"
                        ElseIf m_ModelPartialIndex > 0 Then
                            If m_IsBestTaskForImprovingCombinedModel Then
                                importance = 0.98
                                basisString &= "+BestPartial"
                            Else
                                importance *= PENALTY_NOTBESTPARTIALMODEL
                                basisString = basisString & "*Part(" & PENALTY_NOTBESTPARTIALMODEL.ToString("F3") & ")"
                            End If
                        End If
                    End If

                    ' Any change reported by the three helpers marks the score as not yet
                    ' propagated.
                    If scoreChanged Then
                        m_ScorePropagated = False
                    End If

                    ' Both values are scaled by 100 here, after all multipliers and overrides; for
                    ' example, 0.99 becomes 99.
                    rawImportance *= 100
                    importance *= 100

                    ' The fields are written when a value or the basis differs, when a pending
                    ' update was flagged, or when a helper changed a score; the pending flag is
                    ' cleared here. The timestamp comes from the database clock rather than the
                    ' local one.
                    If importance <> m_Importance OrElse basisString <> m_ImportanceBasisString OrElse m_ImportanceUpdatePending OrElse scoreChanged Then
                        m_Importance = importance
                        m_RawImportance = rawImportance
                        m_ImportanceBasisString = basisString
                        m_ImportanceUpdatePending = False
                        m_LastImportanceUpdateTime = modDPGlobals.g_DBAccess.GetDatabaseTime(connection, False)
                        If Not deferUpdate AndAlso Not HandleChange(connection) Then
                            success = False
                            errorMessage = "HandleChange failed."
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The exception becomes the failure message; the lock is still released in
                ' Finally.
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
            errorMessage = "Could not obtain record lock."
        End If

        ' Called on success as well, with success passed in.
        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Sums improvement decline counts from the source task and from input columns fed by other
    ''' tasks, and records a base-model flag. Positive source IDs take the first branch. Zero and
    ''' negative IDs skip the source task, and the task counts as a base model only if it is itself
    ''' a model. A base model contributes no decline count.
    ''' </summary>
    Protected Function UpdateImprovementInputDeclineCount(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False, Optional ByRef cumulativeChangedFlag As Boolean = False) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True
        errorMessage = ""

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                Dim declineCount As Integer = 0
                Dim isBaseModel As Boolean = False
                Dim basisString As String = ""

                If m_SourceTaskID > 0 Then
                    If Storage_LoadSourceTask(connection) Then
                        ' A model built from a non-model source counts as a base model and takes
                        ' no count from its source; otherwise the source task's own decline count
                        ' is added.
                        If IsModel(connection) AndAlso Not m_SourceTask.IsModel(connection) Then
                            isBaseModel = True
                        ElseIf m_SourceTask.ImprovementDeclineCount > 0 Then
                            declineCount += m_SourceTask.ImprovementDeclineCount
                            If basisString <> "" Then
                                basisString &= "+"
                            End If
                            basisString = basisString & m_SourceTask.DisplayName(connection) & "(" & m_SourceTask.ImprovementDeclineCount & ")"
                        End If
                    Else
                        success = False
                        errorMessage = "Storage_LoadSourceTask failed."
                    End If
                Else
                    isBaseModel = IsModel(connection)
                End If

                If Not isBaseModel Then
                    If Storage_LoadColumns(connection, False) Then
                        For Each column As clsDPTaskColumn In m_InputColumns
                            ' Columns whose source is the main source task are skipped so its
                            ' count is not added twice. Each remaining column adds separately,
                            ' even when several share a task. Example: main source count 2 plus
                            ' two columns from another task with count 1 each gives declineCount
                            ' 4.
                            If column.SourceTaskID(connection) > 0 AndAlso column.SourceTaskID(connection) <> m_SourceTaskID AndAlso column.ImprovementDeclineCount(connection) > 0 Then
                                declineCount += column.ImprovementDeclineCount(connection)
                                If basisString <> "" Then
                                    basisString &= "+"
                                End If
                                basisString = basisString & column.DisplayName(connection) & "(" & column.ImprovementDeclineCount(connection) & ")"
                            End If
                        Next
                    Else
                        success = False
                        errorMessage = "Storage_LoadColumns failed."
                    End If
                End If

                ' Stores the values only when any of the three differs. The changed flag is only
                ' ever set to True, so callers can accumulate it across several helpers.
                If m_ImprovementIsBaseModel <> isBaseModel OrElse m_ImprovementInputDeclineCount <> declineCount OrElse m_ImprovementInputDeclineCountBasisString <> basisString Then
                    m_ImprovementIsBaseModel = isBaseModel
                    m_ImprovementInputDeclineCount = declineCount
                    m_ImprovementInputDeclineCountBasisString = basisString
                    cumulativeChangedFlag = True
                    If Not deferHandleChange AndAlso Not HandleChange(connection) Then
                        success = False
                    End If
                End If
            Catch ex As Exception
                ' The exception is turned into a failure with no message text.
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        ' A failure is forgiven when the owning experiment, or for an experiment-less task its
        ' project, is found deleted in the database. The same check appears in the other two
        ' update helpers.
        If Not success Then
            If m_ExperimentID > 0 AndAlso modDPDatabase.Database_ExperimentStateForExperimentID(m_ExperimentID, connection) = clsDPExperiment.ExperimentStateEnum.Deleted Then
                success = True
            ElseIf m_ExperimentID = 0 AndAlso m_ProjectID > 0 AndAlso modDPDatabase.Database_ProjectStateForProjectID(m_ProjectID, connection) = clsDPProject.ProjectStateEnum.Deleted Then
                success = True
            End If
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' A positive source ID takes the input score from the source task's output score. A negative
    ''' ID is the negated experiment column ID, so -17 selects the input column with
    ''' ExperimentColumnID 17 and uses its chain score. With ID 0, no matching column, or a failed
    ''' column load on the negative path, the score is 0 and no failure is reported.
    ''' </summary>
    Protected Function UpdateImprovementInputScore(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False, Optional ByRef cumulativeChangedFlag As Boolean = False) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True
        errorMessage = ""

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                Dim inputScore As Double = 0
                If m_SourceTaskID > 0 Then
                    If Storage_LoadSourceTask(connection) Then
                        inputScore = m_SourceTask.ImprovementOutputScore(True, connection)
                    Else
                        success = False
                        errorMessage = "Storage_LoadSourceTask failed."
                    End If
                ElseIf m_SourceTaskID < 0 AndAlso Storage_LoadColumns(connection, False) Then
                    For Each column As clsDPTaskColumn In m_InputColumns
                        ' If several columns match, the last one in the loop wins.
                        If column.ExperimentColumnID = -m_SourceTaskID Then
                            inputScore = column.ImprovementChainScore(connection)
                        End If
                    Next
                End If

                ' The change is recorded and persisted only when the score actually moved.
                If inputScore <> m_ImprovementInputScore Then
                    m_ImprovementInputScore = inputScore
                    cumulativeChangedFlag = True
                    If Not deferHandleChange AndAlso Not HandleChange(connection) Then
                        success = False
                        errorMessage = "Handle change failed."
                    End If
                End If
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
            errorMessage = "Could not get record lock."
        End If

        If Not success Then
            If m_ExperimentID > 0 AndAlso modDPDatabase.Database_ExperimentStateForExperimentID(m_ExperimentID, connection) = clsDPExperiment.ExperimentStateEnum.Deleted Then
                success = True
            ElseIf m_ExperimentID = 0 AndAlso m_ProjectID > 0 AndAlso modDPDatabase.Database_ProjectStateForProjectID(m_ProjectID, connection) = clsDPProject.ProjectStateEnum.Deleted Then
                success = True
            End If
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Outside completion, meaning onCompletion is False and the task is not Completed, nothing is
    ''' computed and True is returned. Otherwise potential tasks score 0, models use their model's
    ''' ExperimentScore (or 0 without one), and other tasks score from their subtask-0 output
    ''' columns.
    ''' </summary>
    Public Function UpdateImprovementOutputScore(ByVal onCompletion As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False, Optional ByRef cumulativeChangedFlag As Boolean = False) As Boolean
        Dim errorMessage As String
        Dim success As Boolean = True
        errorMessage = ""

        If onCompletion OrElse m_TaskState = clsDPTask.TaskStateEnum.Completed Then
            If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
                Try
                    Dim outputScore As Double = 0
                    If IsNeuralPotential(Nothing) Then
                        outputScore = 0
                    ElseIf IsModel(Nothing) Then
                        Dim model As clsDPModel = ModelForTask(connection)
                        If model IsNot Nothing Then
                            outputScore = model.ExperimentScore
                        Else
                            outputScore = 0
                        End If
                    ElseIf Storage_LoadColumns(connection, True) Then
                        Dim foundZeroScore As Boolean
                        Dim allDuplicates As Boolean = True
                        foundZeroScore = False
                        ' The -1 start marks that no subtask-0 column has been seen yet. A zero
                        ' chain score pins the result to 0 for the rest of the loop; otherwise the
                        ' maximum is kept. Scores 0.4 and 0.7 give 0.7, while 0.4, 0 and 0.7 give
                        ' 0.
                        outputScore = -1

                        For Each column As clsDPTaskColumn In m_OutputColumnsFromAllSubtasks
                            If CDbl(column.SubtaskNumber) = 0 Then
                                If column.ImprovementChainScore(Nothing) = 0 Then
                                    foundZeroScore = True
                                    outputScore = 0
                                ElseIf column.ImprovementChainScore(Nothing) > outputScore AndAlso Not foundZeroScore Then
                                    outputScore = column.ImprovementChainScore(Nothing)
                                End If

                                ' allDuplicates survives only if every subtask-0 column has a
                                ' nonzero chain score equal to the task's input score and a chain
                                ' column ID different from its own experiment column ID.
                                If column.ImprovementChainScore(Nothing) <> m_ImprovementInputScore OrElse column.ImprovementChainScore(Nothing) = 0 OrElse column.ImprovementChainColumnID(True, connection) = column.ExperimentColumnID Then
                                    allDuplicates = False
                                End If
                            End If
                        Next

                        ' If -1 remains, no subtask-0 column was found. The message distinguishes
                        ' having no output columns at all from having outputs only in other
                        ' subtasks. This failure also skips the duplicate marking, even though
                        ' allDuplicates is still True.
                        If outputScore < 0 Then
                            success = False
                            If m_OutputColumnsFromAllSubtasks.Count > 0 Then
                                errorMessage = "Non-neural output score not found."
                            Else
                                errorMessage = "Field outputs could not be found."
                            End If
                        End If

                        If success Then
                            If allDuplicates Then
                                ' Every subtask-0 column is marked DuplicateVariation; a single
                                ' failed mark fails the method, but the loop goes on marking the
                                ' rest.
                                For Each column As clsDPTaskColumn In m_OutputColumnsFromAllSubtasks
                                    If CDbl(column.SubtaskNumber) = 0 AndAlso Not column.SetImprovementChainState(clsDPExperimentColumn.ImprovementChainStateEnum.DuplicateVariation, connection) Then
                                        success = False
                                        errorMessage = "SetImprovementChainState failed."
                                    End If
                                Next
                            End If
                        End If
                    Else
                        success = False
                        errorMessage = "Load columns failed."
                    End If

                    ' The comparison runs whatever happened above, so the value reached there,
                    ' including a -1 left when no subtask-0 column was found, is what gets stored.
                    If outputScore <> m_ImprovementOutputScore Then
                        m_ImprovementOutputScore = outputScore
                        cumulativeChangedFlag = True
                        If Not deferHandleChange AndAlso Not HandleChange(connection) Then
                            success = False
                            errorMessage = "Handle change failed."
                        End If
                    End If
                Catch ex As Exception
                    success = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "", "")
                Finally
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                success = False
                errorMessage = "Could not get record lock."
            End If
        End If

        If Not success Then
            If m_ExperimentID > 0 AndAlso modDPDatabase.Database_ExperimentStateForExperimentID(m_ExperimentID, connection) = clsDPExperiment.ExperimentStateEnum.Deleted Then
                success = True
            ElseIf m_ExperimentID = 0 AndAlso m_ProjectID > 0 AndAlso modDPDatabase.Database_ProjectStateForProjectID(m_ProjectID, connection) = clsDPProject.ProjectStateEnum.Deleted Then
                success = True
            End If
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), errorMessage, "")
        Return success
    End Function

    ''' <summary>
    ''' Returns False for non-neural tasks and for any failed parameter write, while still
    ''' attempting every layer. A learning rule that reads as the default -1 matches neither
    ''' momentum rule, so nothing is set.
    ''' </summary>
    Public Function HandleLearningRuleChange(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If IsNeuralProcessing(connection) Then
            Dim learningRule As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum = CType(CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(1), -1, connection)), clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum)
            If learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch OrElse learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then
                Dim hiddenLayerCount As Integer = CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(6), 1, connection))
                ' The layer count is the hidden-layer count plus one, and step sizes shrink
                ' tenfold per layer, with online momentum a further ×0.01. With two hidden layers,
                ' batch gives 1, 0.1 and 0.01, and online gives 0.01, 0.001 and 0.0001.
                For layerIndex As Integer = 1 To hiddenLayerCount + 1
                    Dim stepSize As Double = 0.1 ^ (layerIndex - 1)
                    If learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then
                        stepSize *= 0.01
                    End If
                    ' Each layer's parameter name is the brief name with the layer index appended.
                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(4) & CStr(layerIndex), stepSize, connection) Then
                        success = False
                    End If
                Next
            End If
        Else
            success = False
        End If

        Return success
    End Function

    Public Overrides Function Storage_Add(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean
        Dim success As Boolean = True

        ' An empty display name is generated before the base add; if that fails, the record is not
        ' added.
        If m_DisplayName = "" AndAlso Not UpdateDisplayName(connection) Then
            success = False
            errorMessage = "Could not set display name."
        End If

        If success Then
            success = MyBase.Storage_Add(connection, errorMessage)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Returns False for an empty or over-long variation key, on any failed step, or on an
    ''' exception. Duplicates are looked up only for experiment tasks or when reuseProjectTasks is
    ''' set; otherwise the task is always added as new.
    ''' </summary>
    Public Function Storage_AddIfUniqueVariation(Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef existingTaskID As Integer = 0, Optional ByVal reuseProjectTasks As Boolean = False, Optional ByVal currentBestModelTaskID As Integer = 0) As Boolean
        Dim success As Boolean = True
        existingTaskID = 0

        Try
            Dim variationKey As String = TaskVariationKey(True, connection)
            If variationKey <> "" AndAlso variationKey.Length <= MAX_TASKKEY_LENGTH Then
                Dim existingTask As clsDPTask = Nothing
                If m_ExperimentID > 0 OrElse reuseProjectTasks Then
                    existingTask = modDPDatabase.Database_TaskForTaskVariationKey(variationKey, m_ExperimentID, m_ProjectID, connection)
                End If

                If existingTask Is Nothing Then
                    ' Importance is computed with HandleChange deferred because the record does
                    ' not exist yet. tasksAdded rises only after the record, columns, parameters
                    ' and work units all succeed.
                    If Not UpdateImportance(connection, True, True) Then
                        success = False
                    ElseIf Not Me.Storage_Add(connection) Then
                        success = False
                    ElseIf Not Storage_WriteColumns(connection) Then
                        success = False
                    ElseIf Not Storage_WriteParameters(connection) Then
                        success = False
                    End If

                    If success Then
                        success = GenerateWorkUnits(connection)
                    End If

                    If success Then
                        tasksAdded += 1
                    End If
                Else
                    existingTaskID = CInt(existingTask.ID)
                    If m_ExperimentID > 0 AndAlso m_SourceTaskID > 0 AndAlso existingTask.SourceTaskID > 0 Then
                        Dim overrideExisting As Boolean = False
                        Dim sameSourceTask As Boolean = False

                        ' Override rules: with the same source, the existing task is overridden
                        ' only for a different evolution type while its state is below 7.
                        ' Otherwise it is overridden when the new source is the current best
                        ' model, or when the existing task's source is not the best model and its
                        ' state is below 7.
                        If existingTask.SourceTaskID = m_SourceTaskID Then
                            If existingTask.EvolutionType <> m_EvolutionType AndAlso existingTask.TaskState < 7 Then
                                overrideExisting = True
                                sameSourceTask = True
                            End If
                        ElseIf m_SourceTaskID = currentBestModelTaskID Then
                            overrideExisting = True
                        ElseIf existingTask.SourceTaskID <> currentBestModelTaskID AndAlso existingTask.TaskState < 7 Then
                            overrideExisting = True
                        End If

                        ' No override happens when this task's source is in the existing task's
                        ' source chain. Importance is computed on this unsaved object only to
                        ' compare with the existing task.
                        If overrideExisting AndAlso Not modDPDatabase.Database_TaskIDIsInSourceChainForTask(m_SourceTaskID, CInt(existingTask.ID), connection) AndAlso UpdateImportance(connection, True, True) Then
                            ' AndAlso binds tighter than OrElse, so the existing task is
                            ' overridden when this importance is higher, or when the new source is
                            ' the current best model and differs from the existing source. Only a
                            ' change of source counts toward tasksAdded.
                            If Importance > existingTask.Importance OrElse m_SourceTaskID = currentBestModelTaskID AndAlso Not sameSourceTask Then
                                success = existingTask.OverrideEvolution(m_SourceTaskID, m_EvolutionType, m_EvolutionDescription, connection)
                                If success AndAlso Not sameSourceTask Then
                                    tasksAdded += 1
                                End If
                            End If
                        End If
                    End If
                    ' The existing task's resources are released whether or not it was overridden.
                    existingTask.ReleaseResources()
                End If
            Else
                success = False
            End If
        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Reports that this class supports record locking, which every update in this class requests.
    ''' </summary>
    Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean
        Return True
    End Function
End Class
