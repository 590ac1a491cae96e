' Exposes a task's settings and derived facts by loading its related records (experiment, project,
' processing definition, columns, parameters, source task, processing list item) through the
' Storage_Load calls and reading from them. When a load fails, each accessor returns a fixed
' fallback such as Nothing, -1, 0, False or an Unset/None/Deleted/Unused enum value, so callers
' must tell these apart from real values. The three SetIsBestTask functions and DisplayName change
' state only while holding a record lock taken with Storage_RequestRecordLockAndRefresh, which a
' Finally block always releases. IsValidUnderExperimentFilters chains several of these accessors
' into one yes/no answer, and NumberOfRows keeps the training row count in m_NumberOfTrainingRows
' for later calls.
Option Strict On

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Management.Smo

Partial Friend Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)

#Region "State variables"

#End Region

#Region "Cached Data"
#End Region

#Region "Accessors"
    ''' <summary>
    ''' Starts from the experiment's condition information, then sets four entries from this task:
    ''' the parameters with brief-name indexes 1 and 10 read through ParameterValue, the weight
    ''' count converted to Double, and the samples-to-weights ratio. Returns Nothing when the
    ''' experiment cannot be loaded, and no entry is set in that case.
    ''' </summary>
    ReadOnly Property ConditionInformation(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItemParameter.ConditionInformationClass
        Get
            Dim returnValue As clsDPProcessingListItemParameter.ConditionInformationClass

            If Storage_LoadExperiment(False, connection, False) Then
                returnValue = m_Experiment.ConditionInformation(False, connection)
                returnValue(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.LearningRule) = ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(1), -1, connection)
                returnValue(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.OutputFunction) = ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(10), -1, connection)
                returnValue(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) = CDbl(NumberOfWeights(connection))
                returnValue(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) = SamplesToWeightsRatio(connection)
            Else
                returnValue = Nothing
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' The priority comes from the processing list item, evaluated against this task's
    ''' ConditionInformation. That argument is Nothing when the experiment fails to load, and it is
    ''' passed on unchanged; Unused is returned only when the list item itself cannot load.
    ''' </summary>
    ReadOnly Property ConditionalProcessingPriority(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
        Get
            If Storage_LoadProcessingListItem(True, connection) Then
                Return m_ProcessingListItem.ProcessingPriority(ConditionInformation(connection), connection)
            Else
                Return clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused
            End If
        End Get
    End Property

    ''' <summary>
    ''' The experiment takes precedence over the project. When m_ExperimentID is positive the
    ''' project is never consulted, even if the experiment fails to load. With neither ID positive
    ''' the result is Nothing.
    ''' </summary>
    ReadOnly Property DataAllocation(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation
        Get
            Dim returnValue As clsDPDataAllocation = Nothing

            If m_ExperimentID > 0 Then
                If Storage_LoadExperiment(False, connection, False) Then
                    returnValue = m_Experiment.DataAllocation(connection)
                End If
            ElseIf m_ProjectID > 0 AndAlso Storage_LoadProject(False, connection) Then
                returnValue = m_Project.DataAllocation(connection)
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the m_DesiredColumns list object itself, so a caller that adds to or removes from it
    ''' changes the task's own list.
    ''' </summary>
    ReadOnly Property DesiredColumns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPTaskColumn)
        Get
            If Storage_LoadColumns(connection, False) Then
                Return m_DesiredColumns
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The name is built only while m_DisplayName is empty. The record is locked and refreshed,
    ''' UpdateDisplayName runs, and HandleChange is called only when it succeeds. Exceptions are
    ''' caught and counted as failure, and the lock is released in Finally in every case. The getter
    ''' still returns m_DisplayName after a failure, which may then be empty.
    ''' </summary>
    ReadOnly Property DisplayName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim success As Boolean = True

            If m_DisplayName = "" Then
                If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
                    Try
                        If UpdateDisplayName(connection) Then
                            HandleChange(connection)
                        Else
                            success = False
                        End If
                    Catch ex As Exception
                        success = False
                    Finally
                        Storage_ReleaseRecordLock(connection)
                    End Try
                Else
                    success = False
                End If
            End If

            ' Runs on every call. success stays True when a name was already present, so only a
            ' failed attempt to build the name produces a failure report.
            GenerateFailMessage(success, MethodBase.GetCurrentMethod(), "", "")

            Return m_DisplayName
        End Get
    End Property

    Property EvolutionDescription() As String
        Get
            Return m_EvolutionDescription
        End Get
        Set(ByVal value As String)
            m_EvolutionDescription = value
        End Set
    End Property

    ReadOnly Property EvolutionType() As EvolutionTypeEnum
        Get
            Return m_EvolutionType
        End Get
    End Property

    ''' <summary>
    ''' Indexes m_OutputColumnsFromAllSubtasks, not the input columns. Any index outside 0..Count-1
    ''' gives -1, and so does a failure to load the columns; with three output columns, index 3
    ''' returns -1.
    ''' </summary>
    ReadOnly Property ExperimentColumnIDAtIndex(ByVal index As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim returnValue As Integer = -1

            If Storage_LoadColumns(connection, False) AndAlso index >= 0 AndAlso index < m_OutputColumnsFromAllSubtasks.Count Then
                returnValue = CInt(m_OutputColumnsFromAllSubtasks(index).ExperimentColumnID)
            End If

            Return returnValue
        End Get
    End Property

    ReadOnly Property ExperimentIfLoaded() As clsDPExperiment
        Get
            Return m_Experiment
        End Get
    End Property

    ''' <summary>
    ''' With useSourceTaskIfUnset, an unset ID (0) is resolved by asking the source task with the
    ''' same flag, so the lookup walks up the source chain. Example: task A has 0 and source B has
    ''' 0, and B's source C has 42, so A returns 42. If a source cannot be loaded, 0 is returned.
    ''' </summary>
    ReadOnly Property ExperimentID(Optional ByVal useSourceTaskIfUnset As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            Dim returnValue As Long

            returnValue = m_ExperimentID

            If m_ExperimentID = 0 AndAlso useSourceTaskIfUnset _
                    AndAlso SourceTaskID > 0 Then

                If Storage_LoadSourceTask(connection) Then
                    returnValue = m_SourceTask.ExperimentID(useSourceTaskIfUnset, connection)
                End If
            End If

            Return returnValue
        End Get
    End Property

    ReadOnly Property ExperimentName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim returnValue As String = ""

            If m_ExperimentID > 0 Then
                If Storage_LoadExperiment(False, connection, False) Then
                    returnValue = m_Experiment.Name
                End If
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' A task with its own experiment reports that experiment's state, or Deleted if it cannot be
    ''' loaded. Without one, it looks at a source task other than itself; the m_SourceTaskID
    ''' &lt;&gt; m_ID test prevents the task from asking itself. The result is Deleted when that
    ''' source is deleted or cannot be loaded, and otherwise Unset, even when the source has a live
    ''' experiment.
    ''' </summary>
    ReadOnly Property ExperimentState(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPExperiment.ExperimentStateEnum
        Get
            If m_ExperimentID > 0 Then
                If Storage_LoadExperiment(True, connection, True) Then
                    Return m_Experiment.State
                Else
                    Return clsDPExperiment.ExperimentStateEnum.Deleted
                End If
            ElseIf m_SourceTaskID > 0 AndAlso m_SourceTaskID <> m_ID Then
                If Storage_LoadSourceTask(connection) Then
                    If m_SourceTask.ExperimentState(connection) = clsDPExperiment.ExperimentStateEnum.Deleted Then
                        Return clsDPExperiment.ExperimentStateEnum.Deleted
                    Else
                        Return clsDPExperiment.ExperimentStateEnum.Unset
                    End If
                Else
                    Return clsDPExperiment.ExperimentStateEnum.Deleted
                End If
            Else
                Return clsDPExperiment.ExperimentStateEnum.Unset
            End If
        End Get
    End Property

    ''' <summary>
    ''' -1 marks an experiment that could not be loaded.
    ''' </summary>
    ReadOnly Property ExperimentDataFirstRow(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            If Storage_LoadExperiment(False, connection, False) Then
                Return m_Experiment.ExperimentDataFirstRow(connection, False)
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' The date literal is treated as "no completed evolution". Any other stored value counts as
    ''' completed, including DateTime.MinValue.
    ''' </summary>
    ReadOnly Property HasHadCompletedEvolve() As Boolean
        Get
            Return (m_LastCompleteEvolutionTime <> #12/30/1899#)
        End Get
    End Property

    ''' <summary>
    ''' Only the Completed state counts as having results; every other TaskStateEnum value returns
    ''' False.
    ''' </summary>
    ReadOnly Property HasResults() As Boolean
        Get
            Return ((m_TaskState = TaskStateEnum.Completed))
        End Get
    End Property

    ''' <summary>
    ''' Like DesiredColumns, this returns the field's own list, so changes made by a caller reach
    ''' m_InputColumns.
    ''' </summary>
    ReadOnly Property InputColumns(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPTaskColumn)
        Get
            If Storage_LoadColumns(connection, False) Then
                Return m_InputColumns
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the columns cannot load, whereas NumberOfInputs returns -1 in that case.
    ''' Callers needing to detect the failure should use NumberOfInputs.
    ''' </summary>
    ReadOnly Property InputCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadColumns(connection, False) Then
                Return m_InputColumns.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Linear search over the input columns that stops at the first match on ExperimentColumnID. It
    ''' returns False both when the ID is absent and when the columns cannot load.
    ''' </summary>
    ReadOnly Property InputIDIsUsed(ByVal inputID As Long, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Dim returnValue As Boolean = False

            If Storage_LoadColumns(connection, False) Then
                For Each column As clsDPTaskColumn In m_InputColumns
                    If column.ExperimentColumnID = inputID Then
                        returnValue = True
                        Exit For
                    End If
                Next
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' Same search as InputIDIsUsed, but it reads checkInput.ID. checkInput must not be Nothing
    ''' whenever the columns load, or the comparison throws.
    ''' </summary>
    ReadOnly Property InputIsUsed(ByVal checkInput As clsDPExperimentColumn, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Dim returnValue As Boolean = False

            If Storage_LoadColumns(connection, False) Then
                For Each column As clsDPTaskColumn In m_InputColumns
                    If column.ExperimentColumnID = checkInput.ID Then
                        returnValue = True
                        Exit For
                    End If
                Next
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' This accessor and the ones that follow it pass a flag straight through from the processing
    ''' definition. Each returns False, 0, None or -1 when the definition cannot be loaded.
    ''' </summary>
    ReadOnly Property InputOrderRelevant(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InputOrderRelevant
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property InputMustBeSequential(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InputMustBeSequential
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property InternalID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InternalID
            Else
                Return 0
            End If
        End Get
    End Property

    ReadOnly Property InternalNeuralNetworkType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.InternalNeuralNetworkEnum
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InternalNeuralNetworkType
            Else
                Return clsDPProcessingDefinition.InternalNeuralNetworkEnum.None
            End If
        End Get
    End Property

    ReadOnly Property InternalProcessingType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.InternalProcessingEnum
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InternalProcessingType
            Else
                Return clsDPProcessingDefinition.InternalProcessingEnum.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' Preferred only for neural processing whose learning-rule parameter (brief-name index 1)
    ''' equals LevenbergMarquardt and which has at least 50 weights. Example: 49 weights gives
    ''' False, 50 gives True. A non-neural task never reads the parameter.
    ''' </summary>
    Public Function IsAcceleratorPreferred(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim returnValue As Boolean = False

        If IsNeuralProcessing(connection) Then
            Dim learningRule As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum = CType(CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(1), -1, connection)), clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum)

            If learningRule = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.LevenbergMarquardt AndAlso NumberOfWeights(connection) >= 50 Then
                returnValue = True
            End If
        End If

        Return returnValue
    End Function

    ReadOnly Property IsBestTaskForBestModelSourceTask() As Boolean
        Get
            Return m_IsBestTaskForBestModelSourceTask
        End Get
    End Property

    ''' <summary>
    ''' The record is locked and refreshed before the comparison, so the new value is compared with
    ''' the stored one. An unchanged value returns True without calling UpdateImportance or
    ''' HandleChange. When the value changes, both calls are attempted even if the first fails, and
    ''' either failure makes the result False. If the lock cannot be obtained, the field is not
    ''' touched and False is returned.
    ''' </summary>
    Public Function SetIsBestTaskForBestModelSourceTask(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_IsBestTaskForBestModelSourceTask Then
                    m_IsBestTaskForBestModelSourceTask = value

                    If Not UpdateImportance(connection, True, True) Then
                        success = False
                    End If

                    If Not HandleChange(connection) Then
                        success = False
                    End If
                End If
            Catch ex As Exception
                success = False
            Finally
                ' Releasing in Finally keeps the lock from outliving an exception thrown by
                ' UpdateImportance or HandleChange.
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), "", "")

        Return success
    End Function

    ReadOnly Property IsBestTaskForImprovingCombinedModel() As Boolean
        Get
            Return m_IsBestTaskForImprovingCombinedModel
        End Get
    End Property

    ''' <summary>
    ''' Follows the same lock, compare, update-importance, HandleChange and release sequence as
    ''' SetIsBestTaskForBestModelSourceTask, applied to m_IsBestTaskForImprovingCombinedModel.
    ''' </summary>
    Public Function SetIsBestTaskForImprovingCombinedModel(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_IsBestTaskForImprovingCombinedModel Then
                    m_IsBestTaskForImprovingCombinedModel = value

                    If Not UpdateImportance(connection, True, True) Then
                        success = False
                    End If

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
            success = False
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), "", "")

        Return success
    End Function

    ReadOnly Property IsBestTaskForTestingUnderusedInputs() As Boolean
        Get
            Return m_IsBestTaskForTestingUnderusedInputs
        End Get
    End Property

    ''' <summary>
    ''' Same locked update sequence again, for m_IsBestTaskForTestingUnderusedInputs. A changed
    ''' value always triggers UpdateImportance before HandleChange.
    ''' </summary>
    Public Function SetIsBestTaskForTestingUnderusedInputs(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_IsBestTaskForTestingUnderusedInputs Then
                    m_IsBestTaskForTestingUnderusedInputs = value

                    If Not UpdateImportance(connection, True, True) Then
                        success = False
                    End If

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
            success = False
        End If

        GenerateFailMessage(success, MethodBase.GetCurrentMethod(), "", "")

        Return success
    End Function

    ReadOnly Property IsInputProjection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.IsInputProjection
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' A model is either neural processing or a partial model combiner, and each check loads the
    ''' processing definition separately.
    ''' </summary>
    ReadOnly Property IsModel(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Return IsNeuralProcessing(connection) OrElse IsPartialModelCombiner(connection)
        End Get
    End Property

    ReadOnly Property IsNeuralPotential(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.IsNeuralPotential
            Else
                Return False
            End If
        End Get
    End Property

    ReadOnly Property IsNeuralProcessing(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.IsNeuralProcessing
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only a positive partial index marks a partial model; 0 and negative values do not.
    ''' </summary>
    ReadOnly Property IsPartialModel() As Boolean
        Get
            Return m_ModelPartialIndex > 0
        End Get
    End Property

    ReadOnly Property IsPartialModelCombiner(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.IsPartialModelCombiner
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only for the PNN network type. Any other type, or a definition that fails to load,
    ''' gives False.
    ''' </summary>
    ReadOnly Property IsTrainingSetIncludingCrossVal(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProcessingDefinition(False, connection) AndAlso m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Applies its checks in order, and each check runs only while the result is still True:
    ''' priority thresholds for the experiment's level, sequential-input and depth limits, input
    ''' compatibility through CanUseInputs, parameter bounds, and finally the conditional priority
    ''' from the processing list item.
    ''' </summary>
    ReadOnly Property IsValidUnderExperimentFilters(ByVal preprocessingLevel As clsDPExperiment.PreprocessingLevelEnum, ByVal neuralProcessingLevel As clsDPExperiment.NeuralProcessingLevelEnum, ByVal temporalProcessingLevel As clsDPExperiment.TemporalProcessingLevelEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Dim returnValue As Boolean = True
            Dim maximumDepth As Integer

            ' Neural tasks need a higher ProcessingPriority as the neural level narrows.
            ' LimitedSettings needs at least 3, PartialSettings at least 2, and any other level at
            ' least 1; a priority of 2 under LimitedSettings is rejected.
            If IsNeuralProcessing(connection) Then
                Select Case neuralProcessingLevel
                    Case clsDPExperiment.NeuralProcessingLevelEnum.LimitedSettings
                        returnValue = CInt(ProcessingPriority) >= 3
                    Case clsDPExperiment.NeuralProcessingLevelEnum.PartialSettings
                        returnValue = CInt(ProcessingPriority) >= 2
                    Case Else
                        returnValue = CInt(ProcessingPriority) >= 1
                End Select

                ' Neural tasks whose inputs must be sequential are rejected when temporal
                ' processing is PreprocessingOnly or None.
                If returnValue AndAlso InputMustBeSequential(connection) AndAlso (temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.PreprocessingOnly OrElse temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.None) Then
                    returnValue = False
                End If
            Else
                ' Non-neural tasks use the preprocessing level. NoPreprocessing needs priority 4,
                ' Limited needs 3, Partial needs 2 and any other level needs 1. Only that last
                ' case allows inputs that are already processed to depth 1; NoPreprocessing,
                ' Limited and Partial all allow depth 0.
                maximumDepth = 0

                Select Case preprocessingLevel
                    Case clsDPExperiment.PreprocessingLevelEnum.NoPreprocessing
                        returnValue = CInt(ProcessingPriority) >= 4
                    Case clsDPExperiment.PreprocessingLevelEnum.LimitedPreprocessing
                        returnValue = CInt(ProcessingPriority) >= 3
                        maximumDepth = 0
                    Case clsDPExperiment.PreprocessingLevelEnum.PartialPreprocessing
                        returnValue = CInt(ProcessingPriority) >= 2
                        maximumDepth = 0
                    Case Else
                        returnValue = CInt(ProcessingPriority) >= 1
                        maximumDepth = 1
                End Select

                ' For non-neural tasks, sequential inputs are rejected under the NeuralOnly or
                ' None temporal levels, which is the mirror of the neural rule above.
                If returnValue AndAlso InputMustBeSequential(connection) Then
                    If temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.NeuralOnly OrElse temporalProcessingLevel = clsDPExperiment.TemporalProcessingLevelEnum.None Then
                        returnValue = False
                    End If
                End If

                ' Compares the deepest input column against the allowed depth. Example: an input
                ' at depth 1 under PartialPreprocessing (limit 0) rejects the task.
                If returnValue AndAlso MaximumInputProcessingDepth(connection) > maximumDepth Then
                    returnValue = False
                End If
            End If

            Dim inputs As List(Of clsDPExperimentColumn)
            Dim column As clsDPTaskColumn
            Dim parameter As clsDPTaskParameter

            ' The experiment columns behind the task's inputs are collected in input order and
            ' handed to the processing definition. If the definition or the columns cannot load,
            ' the task is rejected.
            If returnValue Then
                If Storage_LoadProcessingDefinition(False, connection) AndAlso Storage_LoadColumns(connection, False) Then
                    inputs = New List(Of clsDPExperimentColumn)

                    For Each column In InputColumns(connection)
                        inputs.Add(column.ExperimentColumn(connection))
                    Next

                    returnValue = m_ProcessingDefinition.CanUseInputs(inputs, False, False, connection)
                Else
                    returnValue = False
                End If
            End If

            ' Each evolvable parameter must lie within its bounds, which depend on the number of
            ' inputs; bounds that meet (PCA outputs of 2 inputs: 1 to 1) are checked too. The first
            ' value out of range rejects the task.
            If returnValue Then
                ' A failure to load the parameters rejects the task outright instead of skipping
                ' the bounds check.
                If Storage_LoadParameters(connection) Then
                    For Each parameter In m_Parameters
                        If ParameterCanBeEvolved(parameter, connection, True) Then
                            If parameter.Value < parameter.MinimumValue(NumberOfInputs(Nothing), connection) OrElse parameter.Value > parameter.MaximumValue(NumberOfInputs(Nothing), connection) Then
                                returnValue = False
                                Exit For
                            End If
                        End If
                    Next
                Else
                    returnValue = False
                End If
            End If

            ' Checked only for tasks on a processing list item. If the list item or experiment
            ' fails to load, this test is skipped and the earlier result stands. Only a
            ' conditional priority of Unused rejects the task.
            If returnValue AndAlso m_ProcessingListItemID > 0 AndAlso Storage_LoadProcessingListItem(True, connection) AndAlso Storage_LoadExperiment(False, connection, False) AndAlso ConditionalProcessingPriority(connection) = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused Then
                returnValue = False
            End If

            Return returnValue
        End Get
    End Property

    ReadOnly Property LastCompleteEvolutionTime() As DateTime
        Get
            Return m_LastCompleteEvolutionTime
        End Get
    End Property

    ReadOnly Property LastImportanceUpdateTime() As DateTime
        Get
            Return m_LastImportanceUpdateTime
        End Get
    End Property

    ''' <summary>
    ''' Returns the highest ProcessingDepth among the input columns. It is 0 when there are no
    ''' inputs or the columns cannot load, which is the same value as all inputs being unprocessed.
    ''' </summary>
    ReadOnly Property MaximumInputProcessingDepth(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim returnValue As Integer = 0
            Dim column As clsDPTaskColumn

            If Storage_LoadColumns(connection, False) Then
                For Each column In InputColumns(connection)
                    If column.ProcessingDepth(connection) > returnValue Then
                        returnValue = column.ProcessingDepth(connection)
                    End If
                Next
            End If

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' -1 means the processing definition could not be loaded, not a missing limit.
    ''' MinimumNumberOfInputs follows the same convention.
    ''' </summary>
    ReadOnly Property MaximumNumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.MaximumNumberOfInputs
            Else
                Return -1
            End If
        End Get
    End Property

    ReadOnly Property MinimumNumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.MinimumNumberOfInputs
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses the loaded source task when there is one. Otherwise it queries the database by
    ''' m_SourceTaskID on every call, because this path keeps no cached copy.
    ''' </summary>
    ReadOnly Property ModelForSourceTask(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPModel
        Get
            If m_SourceTask IsNot Nothing Then
                Return m_SourceTask.ModelForTask(connection)
            ElseIf m_SourceTaskID > 0 Then
                Return modDPDatabase.Database_ModelForTaskID(m_SourceTaskID, 0, connection)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' The model is cached in m_ModelForTask after the first lookup. A lookup that returns Nothing
    ''' is not cached, so it is repeated on the next call.
    ''' </summary>
    ReadOnly Property ModelForTask(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPModel
        Get
            If m_ModelForTask Is Nothing Then
                m_ModelForTask = modDPDatabase.Database_ModelForTaskID(m_ID, 0, connection)
            End If

            Return m_ModelForTask
        End Get
    End Property

    ReadOnly Property ModelPartialIndex() As Integer
        Get
            Return m_ModelPartialIndex
        End Get
    End Property

    ''' <summary>
    ''' -1 signals that the columns could not load; 0 is a real count of no desired columns.
    ''' </summary>
    ReadOnly Property NumberOfDesired(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadColumns(connection, False) Then
                Return m_DesiredColumns.Count
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' -1 signals that the columns could not load. IsValidUnderExperimentFilters passes this count
    ''' to the parameter bounds.
    ''' </summary>
    ReadOnly Property NumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadColumns(connection, False) Then
                Return m_InputColumns.Count
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' The output count depends on the processing type and defaults to 1. For internal support
    ''' types, a partial model combiner has one output per desired column and every other kind has
    ''' 0. Input projections (PCA, MDS, KMean, LLE, SOM) take the count from the parameter with
    ''' brief-name index 5. Other internal types keep 1, and CSWDLL neural types match the desired
    ''' count. A -1 from NumberOfDesired passes through unchanged.
    ''' </summary>
    ReadOnly Property NumberOfOutputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim returnValue As Integer

            Try
                returnValue = 1

                Select Case ProcessingType(connection)
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        Select Case InternalProcessingType(connection)
                            Case clsDPProcessingDefinition.InternalProcessingEnum.NeuralPotential
                                returnValue = 0
                            Case clsDPProcessingDefinition.InternalProcessingEnum.PartialModelCombiner
                                returnValue = NumberOfDesired(connection)
                            Case Else
                                returnValue = 0
                        End Select

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal
                        Select Case InternalProcessingType(connection)
                            Case clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_PCA,
                                 clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_MDS,
                                 clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_KMean,
                                 clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_LLE,
                                 clsDPProcessingDefinition.InternalProcessingEnum.InputProjection_SOM
                                returnValue = CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(5), 0, Nothing))
                        End Select

                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL,
                         clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        returnValue = NumberOfDesired(connection)
                End Select
            Catch ex As Exception
                returnValue = 0
                GenerateExceptionMessage(ex, MethodBase.GetCurrentMethod(), "", "")
            End Try

            Return returnValue
        End Get
    End Property

    ''' <summary>
    ''' -1 means the experiment could not be loaded.
    ''' </summary>
    ReadOnly Property NumberOfRawInputsToExperiment(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadExperiment(False, connection, False) Then
                Return m_Experiment.NumberOfRawInputs(connection)
            Else
                Return -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' A positive overrideTrainingSetRows wins for any allocation set, not only Training. Otherwise
    ''' a positive cached training count is returned without touching the data. Other requests
    ''' initialise m_Data and count the rows, passing along whether the training set includes
    ''' cross-validation rows.
    ''' </summary>
    ReadOnly Property NumberOfRows(Optional ByVal allocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All, Optional ByVal prescanIfUnknown As Boolean = False, Optional ByVal threadControllerForPrescan As clsDPThreadController = Nothing, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal overrideTrainingSetRows As Integer = 0) As Integer
        Get
            Dim returnValue As Integer

            If (allocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training AndAlso m_NumberOfTrainingRows > 0) OrElse overrideTrainingSetRows > 0 Then
                If overrideTrainingSetRows > 0 Then
                    returnValue = overrideTrainingSetRows
                Else
                    returnValue = m_NumberOfTrainingRows
                End If
            ElseIf Storage_InitializeData(connection) Then
                returnValue = m_Data.NumberOfRows(allocationSet, prescanIfUnknown, threadControllerForPrescan, connection, IsTrainingSetIncludingCrossVal(connection), overrideTrainingSetRows)

                ' Only a Training count computed without an override is cached. Example: the first
                ' Training call computes 800 and stores it, and later Training calls return 800 at
                ' once. A computed 0 is stored but never reused, because the cache is read only
                ' when it is positive.
                If allocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training AndAlso overrideTrainingSetRows = 0 Then
                    m_NumberOfTrainingRows = returnValue
                End If
            Else
                ' 0 is also returned when the data cannot be initialised, so callers cannot tell
                ' that case apart from an empty set.
                returnValue = 0
            End If

            Return returnValue
        End Get
    End Property
#End Region

End Class
