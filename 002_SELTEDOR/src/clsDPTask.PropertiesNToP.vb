Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.SqlClient

Imports System.Linq
Imports System.Runtime.CompilerServices


Partial Friend Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)

#Region "Constants"

#End Region

#Region "Member variables"

#End Region

#Region "Public properties"

    Public ReadOnly Property NumberOfWeights(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim nWeights As Integer = 0

            If Me.IsNeuralProcessing(connection) Then
                If Storage_LoadProcessingDefinition(True, connection) Then
                    If m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN _
                        OrElse m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM Then
                        ' PNN and SVM count (inputs + outputs) × training rows, e.g. (5 + 1) × 200
                        ' = 1200.
                        nWeights = (Me.NumberOfInputs(Nothing) + Me.NumberOfOutputs(Nothing)) * Me.NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False, Nothing, connection, 0)
                    Else
                        ' Other network types are counted from the layer parameters. A missing
                        ' layer count reads as 1, and zero or negative gives 0 weights.
                        Dim nNetworkLayers As Integer = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Count), 1, connection)
                        If nNetworkLayers > 0 Then
                            Dim nNetworkLayers2 As Integer
                            Dim nNodesPerLayer As Integer
                            ' nNodesPerLayer2 holds the NumberOfTaps_Count value. Only
                            ' when it is positive is the layer-1 count read; otherwise the
                            ' multiplier stays 1.
                            Dim nNodesPerLayer2 As Integer = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Count), 0, connection)
                            nNetworkLayers2 = 1
                            ' Parameters for numbered layers are named by the brief name with the
                            ' layer number appended, here 1.
                            If nNodesPerLayer2 > 0 Then nNetworkLayers2 = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Prefix) & 1, 1, Nothing)
                            nNodesPerLayer = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix) & 1, 0, Nothing)

                            ' First hidden layer: inputs × multiplier × nodes, plus one bias per
                            ' node. E.g. 4 inputs, multiplier 1 and 10 nodes give 40 + 10 = 50.
                            nWeights = Me.NumberOfInputs(Nothing) * nNetworkLayers2 * nNodesPerLayer _
                                        + nNodesPerLayer
                            If nNetworkLayers = 1 Then
                                ' A single hidden layer adds nodes × desired outputs, e.g. 10 × 2
                                ' = 20, for 70 in all.
                                nWeights += nNodesPerLayer * Me.NumberOfDesired(Nothing)
                            ElseIf nNetworkLayers = 2 Then
                                ' Assume just 2 layers
                                Dim nNodesPerLayer3 As Integer = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix) & 2, 0, Nothing)
                                ' Two hidden layers add the layer-1 to layer-2 weights, the
                                ' layer-2 biases and the layer-2 to output weights. E.g. 10 × 5 +
                                ' 5 + 5 × 2 = 65, for 115 in all with the 50 above.
                                nWeights += nNodesPerLayer * nNodesPerLayer3 _
                                                + nNodesPerLayer3 _
                                                + nNodesPerLayer3 * Me.NumberOfDesired(Nothing)
                            Else
                                ' Don't support 3 or more yet
                                nWeights = 0
                            End If
                        End If
                    End If
                End If
            End If

            ' 0 results when the task is not neural, the definition fails to load, or the layer
            ' count is 0 or below or 3 or more. SamplesToWeightsRatio then reports 0.
            Return nWeights
        End Get
    End Property

    Public ReadOnly Property OutputColumnsFromAllSubtasks(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As System.Collections.Generic.List(Of clsDPTaskColumn)
        Get
            ' Nothing means the columns could not be loaded, not that there are no outputs.
            If Me.Storage_LoadColumns(connection, False) Then
                Return m_OutputColumnsFromAllSubtasks
            End If

            Return Nothing
        End Get
    End Property

    ' Returns the output index of the specified experiment column
    ' Return -1 if not an output column
    Public ReadOnly Property OutputIndexOfExperimentColumnID(columnID As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            ' -1 also results when the columns fail to load.
            Dim retValue As Integer = -1
            If Me.Storage_LoadColumns(connection, False) Then
                Dim nOutputCount As Integer = 0
                ' The index is the position among the outputs of all subtasks in list order; the
                ' first matching column wins.
                For Each col In m_OutputColumnsFromAllSubtasks
                    If col.ExperimentColumnID = columnID Then
                        retValue = nOutputCount
                        Exit For
                    End If
                    nOutputCount += 1
                Next
            End If

            Return retValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the output table name
    ''' If the task has multiple subtasks, then uses the subtask number if non-zero (either to build the name, or specify a particular subtask)
    ''' </summary>
    ''' <param name="subtaskNumber">Specifies a subtask to examine; ignored if 0 or if the task doesn't have multiple subtasks</param>
    Public ReadOnly Property OutputTableName(Optional subtaskNumber As Integer = 0) As String
        Get
            Dim tableName As String = PREFIX_INTERNAL_DATA_TABLE & Me.ID

            ' Any positive subtaskNumber is appended, e.g. task 42 with subtask 3 gives
            ' "TaskOutput_42_3". 0 or a negative number gives "TaskOutput_42".
            If subtaskNumber > 0 Then
                tableName = tableName & "_" & subtaskNumber
            End If

            Return tableName
        End Get
    End Property

    Public Function OverrideEvolution(newSourceTaskID As Long, Optional evolutionType As EvolutionTypeEnum = EvolutionTypeEnum.None, Optional evolutionDesc As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True

        ' The change test runs on refreshed values. A new description alone, without a new source
        ' or evolution type, changes nothing.
        If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            ' CInt on the Long ID throws for values outside the Integer range. The Catch turns
            ' that into False, and the lock is still released.
            Try
                ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                If newSourceTaskID <> m_SourceTaskID OrElse (evolutionType <> EvolutionTypeEnum.None AndAlso evolutionType <> m_EvolutionType) Then
                    ' If we get here, then something is changing
                    m_SourceTaskID = CInt(newSourceTaskID)

                    ' None leaves the stored evolution type as it is.
                    If evolutionType <> EvolutionTypeEnum.None Then m_EvolutionType = evolutionType
                    ' A supplied description is stored with "*" appended, e.g. "crossover" becomes
                    ' "crossover*". "" keeps the old description.
                    If evolutionDesc <> "" Then m_EvolutionDescription = evolutionDesc & "*"

                    ' Importance is recomputed before the display name. Each step runs even if an
                    ' earlier one failed, and any failure makes the result False.
                    If Not Me.UpdateImportance(connection, True, True) Then bSuccess = False
                    If Not Me.UpdateDisplayName(connection) Then bSuccess = False

                    ' Keep this here as the last step before releasing the record lock
                    If Not Me.HandleChange(connection) Then bSuccess = False
                End If
            Catch ex As Exception
                bSuccess = False
            Finally
                Me.Storage_ReleaseRecordLock(connection)
            End Try
        Else
            bSuccess = False
        End If

        Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return bSuccess
    End Function

    Public ReadOnly Property Parameters(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As System.Collections.Generic.List(Of clsDPTaskParameter)
        Get
            ' Nothing means the parameters could not be loaded, not that there are none.
            If Me.Storage_LoadParameters(connection) Then
                Return m_Parameters
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ParameterCanBeEvolved(taskParameter As clsDPTaskParameter, Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional includeEqualMinMax As Boolean = False) As Boolean
        Get
            Dim bCanBeEvolved As Boolean = taskParameter.CanBeEvolved(NumberOfInputs(Nothing), connection, includeEqualMinMax)

            ' Contains is a substring match, so every parameter whose name includes the
            ' MomentumStepSize_Prefix brief name is covered.
            If bCanBeEvolved AndAlso Me.IsNeuralProcessing(Nothing) AndAlso taskParameter.Name(Nothing).Contains(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MomentumStepSize_Prefix)) Then
                ' Make sure the momentum parameters are only included when a momentum learning rule is used
                Dim learningRule As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule), -1, connection)

                ' A missing learning rule reads as -1, which is neither momentum rule, so momentum
                ' parameters are then not evolved.
                If learningRule <> clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Batch AndAlso learningRule <> clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Momentum_Online Then
                    bCanBeEvolved = False
                End If
            End If

            Return bCanBeEvolved
        End Get
    End Property

    Public ReadOnly Property ParameterName(processingDefinitionParameterID As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Me.Storage_LoadParameters(connection) Then
                For Each taskParameter In m_Parameters
                    If taskParameter.ProcessingDefinitionParameterID(connection) = processingDefinitionParameterID Then
                        Return taskParameter.Name(Nothing)
                    End If
                Next
            End If

            Return ""
        End Get
    End Property

    Public ReadOnly Property ParameterValue(processingDefinitionParameterID As Integer, Optional valueIfNotAvailable As Double = 0, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Me.Storage_LoadParameters(connection) Then
                ' The first match wins. A failed parameter load returns valueIfNotAvailable, just
                ' like an unknown ID.
                For Each taskParameter In m_Parameters
                    If taskParameter.ProcessingDefinitionParameterID(connection) = processingDefinitionParameterID Then
                        Return taskParameter.Value
                    End If
                Next
            End If

            Return valueIfNotAvailable
        End Get
    End Property

    Public ReadOnly Property ParameterValue(parameterName As String, Optional valueIfNotAvailable As Double = 0, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Me.Storage_LoadParameters(connection) Then
                For Each taskParameter In m_Parameters
                    If taskParameter.Name(Nothing) = parameterName Then
                        Return taskParameter.Value
                    End If
                Next
            End If

            Return valueIfNotAvailable
        End Get
    End Property

    Public Function SetParameterValue(processingDefinitionParameterID As Integer, value As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True
        If Me.Storage_LoadParameters(connection) Then
            Dim bFound As Boolean = False
            For Each taskParameter In m_Parameters
                If taskParameter.ProcessingDefinitionParameterID(connection) = processingDefinitionParameterID Then
                    ' An unchanged value is not written and still counts as success.
                    If taskParameter.Value <> value Then
                        bSuccess = taskParameter.SetValue(value, connection)
                    End If
                    bFound = True
                    Exit For
                End If
            Next
            ' An unknown ID fails the call without touching any parameter.
            If bSuccess AndAlso Not bFound Then
                ' Parameter ID wasn't found
                bSuccess = False
            End If
        Else
            bSuccess = False
        End If

        ' The display name is rebuilt only when one is already cached.
        If bSuccess AndAlso m_DisplayName <> "" Then
            bSuccess = Me.UpdateDisplayName(connection)
        End If

        Return bSuccess
    End Function

    Public Function SetParameterValue(parameterName As String, value As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True
        If Me.Storage_LoadParameters(connection) Then
            Dim bFound As Boolean = False
            For Each taskParameter In m_Parameters
                ' The first parameter with this exact name wins.
                If taskParameter.Name(Nothing) = parameterName Then
                    If taskParameter.Value <> value Then
                        bSuccess = taskParameter.SetValue(value, connection)
                    End If
                    bFound = True
                    Exit For
                End If
            Next
            If bSuccess AndAlso Not bFound Then
                ' Parameter name wasn't found
                bSuccess = False
            End If
        Else
            bSuccess = False
        End If

        If bSuccess AndAlso m_DisplayName <> "" Then
            bSuccess = Me.UpdateDisplayName(connection)
        End If

        Return bSuccess
    End Function

    Public ReadOnly Property ProcessingClass As ProcessingClassEnum
        Get
            Return m_ProcessingClass
        End Get
    End Property

    Public ReadOnly Property ProjectIfLoaded As clsDPProject
        Get
            Return m_Project
        End Get
    End Property

    Public ReadOnly Property ProjectID As Long
        Get
            Return m_ProjectID
        End Get
    End Property

    ' Returns "" if project ID is <=0 or project not found
    Public ReadOnly Property ProjectName(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim retStr As String = ""

            ' The project ID is checked first here, whereas ProjectType checks the experiment
            ' first. A task with both can take its name and its type from different sources.
            If m_ProjectID > 0 Then
                If Me.Storage_LoadProject(False, connection) Then
                    retStr = m_Project.Name
                End If
            ElseIf m_ExperimentID > 0 Then
                If Me.Storage_LoadExperiment(False, connection, False) Then
                    retStr = m_Experiment.ProjectName(Nothing)
                End If
            End If

            Return retStr
        End Get
    End Property

    ' Returns FunctionApproximation (the default) on failure
    Public ReadOnly Property ProjectType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.ProjectTypeEnum
        Get
            Dim retValue As clsDPProject.ProjectTypeEnum = clsDPProject.ProjectTypeEnum.FunctionApproximation
            ' The experiment takes precedence over the task's own project here, the reverse of
            ' ProjectName.
            If m_ExperimentID > 0 Then
                If Me.Storage_LoadExperiment(False, connection, False) Then
                    retValue = m_Experiment.ProjectType(Nothing)
                End If
            ElseIf m_ProjectID > 0 Then
                If Me.Storage_LoadProject(False, connection) Then
                    retValue = m_Project.ProjectType
                End If
            End If

            Return retValue
        End Get
    End Property

    Public ReadOnly Property ProcessingDefinitionID As Long
        Get
            Return m_ProcessingDefinitionID
        End Get
    End Property

    Public ReadOnly Property ProcessingDefinitionIfLoaded As clsDPProcessingDefinition
        Get
            Return m_ProcessingDefinition
        End Get
    End Property

    Public ReadOnly Property ProcessingFileName(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim retStr As String = ""

            If Me.Storage_LoadProcessingDefinition(False, connection) Then
                retStr = m_ProcessingDefinition.ProcessingFileName
            End If

            Return retStr
        End Get
    End Property

    Public ReadOnly Property ProcessingFilePassword(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim retStr As String = ""

            If Me.Storage_LoadProcessingDefinition(False, connection) Then
                retStr = m_ProcessingDefinition.ProcessingFilePassword
            End If

            Return retStr
        End Get
    End Property

    Public ReadOnly Property ProcessingInternalID(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Me.Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.InternalID
            End If

            Return 0
        End Get
    End Property

    Public ReadOnly Property ProcessingParameterList As Dictionary(Of String, String)
        Get
            Dim processingParameters As New Dictionary(Of String, String)

            Return processingParameters
        End Get
    End Property

    Public ReadOnly Property ProcessingEndTime As Date
        Get
            Return m_ProcessingEndTime
        End Get
    End Property

    Public ReadOnly Property ProcessingPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
        Get
            Return m_ProcessingPriority
        End Get
    End Property

    Public ReadOnly Property ProcessingStartTime As Date
        Get
            Return m_ProcessingStartTime
        End Get
    End Property

    Public Function SetProcessingStartTimeIfUnset(value As Date, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns True if no change necessary or SetProcessingStartTimeIfUnset is successful
        ' Returns False if an error

        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True

        If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                If value <> Date.FromOADate(0) AndAlso m_ProcessingStartTime = Date.FromOADate(0) Then
                    m_ProcessingStartTime = value

                    ' Keep this here as the last step before releasing the record lock
                    bSuccess = Me.HandleChange(connection)
                End If
            Catch ex As Exception
                bSuccess = False
            Finally
                Me.Storage_ReleaseRecordLock(connection)
            End Try
        Else
            bSuccess = False
        End If

        Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return bSuccess
    End Function

    Public ReadOnly Property ProcessingType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.ProcessingTypeEnum
        Get
            If Me.Storage_LoadProcessingDefinition(False, connection) Then
                Return m_ProcessingDefinition.ProcessingType
            End If

            Return clsDPProcessingDefinition.ProcessingTypeEnum.Unset
        End Get
    End Property

    Public ReadOnly Property Importance As Double
        Get
            Return m_Importance
        End Get
    End Property

    Public ReadOnly Property ImportanceBasisString As String
        Get
            Return m_ImportanceBasisString
        End Get
    End Property

    Public ReadOnly Property ImportanceUpdatePending As Boolean
        Get
            Return m_ImportanceUpdatePending
        End Get
    End Property

    Public Function SetImportanceUpdatePending(value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns True if no change necessary or change is successful
        ' Returns False if an error

        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True

        ' The value is checked once before locking to skip the lock when nothing changes. It is
        ' checked again after the refresh, because the reloaded value may already match.
        If value <> m_ImportanceUpdatePending Then
            If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
                Try
                    ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                    If value <> m_ImportanceUpdatePending Then
                        m_ImportanceUpdatePending = value

                        ' Keep this here as the last step before releasing the record lock
                        bSuccess = Me.HandleChange(connection)
                    End If
                Catch ex As Exception
                    bSuccess = False
                Finally
                    Me.Storage_ReleaseRecordLock(connection)
                End Try
            Else
                bSuccess = False
            End If
        End If

        Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return bSuccess
    End Function

    Public ReadOnly Property ImprovementDeclineCount As Integer
        Get
            ' A base model always gives 0. An output score of 0 counts as not yet scored and
            ' carries the input count. A better score resets the count to 0, an equal score adds
            ' 10 and a lower one adds 1. E.g. an input count of 2 gives 12 when unchanged and 3
            ' when declined.
            If m_ImprovementIsBaseModel Then
                Return 0
            ElseIf m_ImprovementOutputScore = 0 Then
                Return m_ImprovementInputDeclineCount
            ElseIf m_ImprovementOutputScore > m_ImprovementInputScore Then
                Return 0
            ElseIf m_ImprovementOutputScore = m_ImprovementInputScore Then
                Return m_ImprovementInputDeclineCount + 10
            Else
                Return m_ImprovementInputDeclineCount + 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' The texts mirror ImprovementDeclineCount: the "+10" shown for an unchanged score must match
    ''' the increment used there.
    ''' </summary>
    Public ReadOnly Property ImprovementDeclineDescription As String
        Get
            Select Case m_TaskState
                Case TaskStateEnum.Completed, TaskStateEnum.GarbageCollected
                    ' Unlike ImprovementDeclineCount, the unscored check comes before the
                    ' base-model check here, so a base model with no score yet shows "Completed".
                    If m_ImprovementOutputScore = 0 Then
                        ' Score not yet available
                        Dim strStatus As String = "Completed"
                        If m_ImprovementInputDeclineCount > 0 Then
                            ' ImprovementInputScore is zero (e.g. Input is the base model and OutputScore is zero), yet m_ImprovementInputDeclineCount > 0
                            ' This means the data is not complete
                            strStatus &= "(" & m_ImprovementInputDeclineCount & ")"
                        End If
                        Return strStatus
                    ElseIf m_ImprovementIsBaseModel Then
                        Return "Base Model " & m_ImprovementOutputScore.ToString("F3")
                    ElseIf m_ImprovementOutputScore > m_ImprovementInputScore Then
                        ' Improvement
                        Return "Improved " & m_ImprovementInputScore.ToString("F3") & "->" & m_ImprovementOutputScore.ToString("F3")
                    ElseIf m_ImprovementOutputScore = m_ImprovementInputScore Then
                        ' Unchanged
                        Return "Unchanged(" & m_ImprovementInputDeclineCount & "+" & 10 & ") " & m_ImprovementInputScore.ToString("F3") & "->" & m_ImprovementOutputScore.ToString("F3")
                    Else
                        ' Decline
                        Dim strStatus As String = "Declined(" & Me.ImprovementDeclineCount & ") " & m_ImprovementInputScore.ToString("F3") & "->" & m_ImprovementOutputScore.ToString("F3")
                        If m_ImprovementInputDeclineCount > 0 Then
                            strStatus &= ", Inputs:" & m_ImprovementInputDeclineCount
                            If m_ImprovementInputDeclineCountBasisString <> "" Then
                                strStatus &= " from " & m_ImprovementInputDeclineCountBasisString
                            End If
                        End If
                        Return strStatus
                    End If
                Case TaskStateEnum.Failed
                    Return "Failed"
                Case Else
                    Return "Queued"
            End Select

        End Get
    End Property

    Public ReadOnly Property ImprovementInputScore As Double
        Get
            Return m_ImprovementInputScore
        End Get
    End Property

    Public ReadOnly Property ImprovementOutputScore(Optional updateIfUnset As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            ' Track whether any errors occur so we know whether to commit or rollback the transaction
            Dim bSuccess As Boolean = True

            ' Skip this if the score is already set
            If m_ImprovementOutputScore = 0 Then
                ' This getter has side effects. With updateIfUnset it locks the record, computes
                ' the score and may save. Without it, the cached value, possibly 0, is returned.
                If updateIfUnset Then
                    If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
                        Try
                            ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                            Dim bScorePropagated As Boolean = False
                            If Me.UpdateImprovementOutputScore(False, connection, True, bScorePropagated) Then
                                If bScorePropagated Then
                                    ' When UpdateImprovementOutputScore sets bScorePropagated, the
                                    ' stored ScorePropagated flag is cleared and saved under the
                                    ' same lock.
                                    Dim bOldScorePropagated As Boolean = m_ScorePropagated
                                    m_ScorePropagated = False

                                    ' Keep this here as the last step before releasing the record lock
                                    If Not Me.HandleChange(connection) Then
                                        m_ScorePropagated = bOldScorePropagated
                                        bSuccess = False
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            bSuccess = False
                        Finally
                            Me.Storage_ReleaseRecordLock(connection)
                        End Try
                    Else
                        bSuccess = False
                    End If
                End If
            End If

            Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            ' The cached score is returned even when the lock or the update failed; 0 still means
            ' not yet scored.
            Return m_ImprovementOutputScore
        End Get
    End Property

    Public ReadOnly Property PredictionOffset(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim ret As Integer = 0
            ' Only the task's own project is read; a task with only an experiment gets 0.
            If m_ProjectID > 0 AndAlso Me.Storage_LoadProject(False, connection) Then
                ret = m_Project.PredictionOffset
            End If
            Return ret
        End Get
    End Property

    ' Returns Normal (the default) on failure
    Public ReadOnly Property PredictionType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.PredictionTypeEnum
        Get
            Dim retValue As clsDPProject.PredictionTypeEnum = clsDPProject.PredictionTypeEnum.Normal
            ' As in PredictionOffset, only the task's own project is read, not the experiment's.
            If m_ProjectID > 0 AndAlso Me.Storage_LoadProject(False, connection) Then
                retValue = m_Project.PredictionType
            End If
            Return retValue
        End Get
    End Property

    Public ReadOnly Property RawImportance As Double
        Get
            Return m_RawImportance
        End Get
    End Property

    Public ReadOnly Property SamplesToWeightsRatio(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            Dim ratio As Double = 0
            Dim numWeights As Integer = Me.NumberOfWeights(connection)
            ' Without a weight count the ratio stays 0 instead of dividing by zero. "/" is
            ' floating division, e.g. 1000 training rows / 115 weights ≈ 8.7.
            If numWeights > 0 Then
                Dim numSamples As Integer = Me.NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False, Nothing, connection, 0)
                ratio = numSamples / numWeights
            End If
            Return ratio
        End Get
    End Property

    Public ReadOnly Property ScorePropagated As Boolean
        Get
            Return m_ScorePropagated
        End Get
    End Property

    Public Function SetScorePropagated(value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Returns True if no change necessary or change is successful
        ' Returns False if an error

        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True

        If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                If value <> m_ScorePropagated Then
                    m_ScorePropagated = value

                    ' Keep this here as the last step before releasing the record lock
                    bSuccess = Me.HandleChange(connection)
                End If
            Catch ex As Exception
                bSuccess = False
            Finally
                Me.Storage_ReleaseRecordLock(connection)
            End Try
        Else
            bSuccess = False
        End If

        Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return bSuccess
    End Function

    Public ReadOnly Property SourceTaskID As Long
        Get
            Return m_SourceTaskID
        End Get
    End Property

    Public ReadOnly Property SourceTaskImportance(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            Dim retImportance As Double = 0
            ' 0 is returned when there is no source task or it fails to load, the same as a real
            ' importance of 0.
            If m_SourceTaskID > 0 Then
                If Me.Storage_LoadSourceTask(connection) Then

                    retImportance = m_SourceTask.Importance
                End If
            End If
            Return retImportance
        End Get
    End Property

    Public ReadOnly Property SpecialCaseType As SpecialCaseTypeEnum
        Get
            Return m_SpecialCaseType
        End Get
    End Property

    Public ReadOnly Property TaskState As TaskStateEnum
        Get
            Return m_TaskState
        End Get
    End Property

    Public Function SetTaskState(value As TaskStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional deferHandleChange As Boolean = False) As Boolean
        ' Returns True if no change necessary or change is successful
        ' Returns False if an error

        ' Track whether any errors occur so we know whether to commit or rollback the transaction
        Dim bSuccess As Boolean = True

        If Me.Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' Do this inside a try-finally block so the lock will be released when we are done, even when an error occurs
                If value <> m_TaskState Then
                    m_TaskState = value

                    If m_TaskState = TaskStateEnum.Completed Then
                        ' The end time comes from the database clock, matching the database-time
                        ' convention of m_ProcessingEndTime, not the local machine.
                        m_ProcessingEndTime = g_DBAccess.GetDatabaseTime(connection, False)
                    End If

                    ' With deferHandleChange, the new state and end time stay only in this object
                    ' until the caller runs HandleChange.
                    If Not deferHandleChange Then
                        ' Keep this here as the last step before releasing the record lock
                        bSuccess = Me.HandleChange(connection)
                    End If
                End If
            Catch ex As Exception
                bSuccess = False
            Finally
                Me.Storage_ReleaseRecordLock(connection)
            End Try
        Else
            bSuccess = False
        End If

        ' This runs outside the record lock and tests the requested value, not a change. The
        ' experiment fail count is incremented whenever Failed is requested, even if the task
        ' already was Failed or the update above failed.
        If value = TaskStateEnum.Failed AndAlso m_ExperimentID > 0 AndAlso Me.Storage_LoadExperiment(False, connection, False) Then
            ' Warning: Using this object's Connection like this can result in two .TaskState change transactions
            ' occurring simultaneously for the same task, or the same experiment
            ' This could result in a deadlock
            m_Experiment.IncrementFailCount(connection)
        End If

        Me.GenerateFailMessage(bSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return bSuccess
    End Function

    Public ReadOnly Property TaskVariationKey(Optional includeParameterKey As Boolean = True, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' A non-empty cached key is returned without rebuilding. "" means not yet built, so a
            ' failed build is retried on the next call.
            If includeParameterKey AndAlso m_TaskVariationKey <> "" Then Return m_TaskVariationKey
            If Not includeParameterKey AndAlso m_TaskVariationKeyNoParameters <> "" Then Return m_TaskVariationKeyNoParameters

            ' Use the contents of clsDPProcessingDefinition.TaskVariationKeySegment as the first part of task variation key
            Dim retKey As String = ""

            If Me.Storage_LoadProcessingDefinition(True, connection) AndAlso Me.Storage_LoadColumns(connection, False) Then
                ' Only continue if includeParameterKey is True and .Storage_LoadParameters is successful
                ' or if includeParameterKey is False
                If Not includeParameterKey OrElse Me.Storage_LoadParameters(connection) Then
                    retKey = m_ProcessingDefinition.TaskVariationKeySegment & ":"

                    ' Partial model combiners leave out the desired columns, so their keys differ
                    ' only in the parameter and input parts.
                    If Not Me.IsPartialModelCombiner(Nothing) Then
                        ' D: portion of key = desired column IDs (e.g. D12)
                        For Each col In m_DesiredColumns
                            retKey &= "D" & col.ExperimentColumnID
                        Next
                    End If

                    If includeParameterKey Then
                        ' P: portion of key = parameter key for subtaskNumber=0
                        Dim parameterKey As String = Me.TaskVariationKeyForParameters(0, Nothing)
                        If parameterKey <> "" Then
                            retKey &= "P(" & Me.TaskVariationKeyForParameters(0, Nothing) & ")"
                        End If
                    End If

                    ' I: portion of key = input column IDs (e.g. I12)
                    Dim inputCols As New System.Collections.Generic.List(Of Long)
                    For Each col In m_InputColumns
                        inputCols.Add(col.ExperimentColumnID)
                    Next
                    ' Sort the input cols if their order is not relevant
                    If Not Me.InputOrderRelevant(Nothing) Then
                        inputCols.Sort()
                    End If
                    For Each columnID As Integer In inputCols
                        retKey &= "I" & columnID
                    Next

                    If retKey.Length > clsDPTask.MAX_TASKKEY_LENGTH Then
                        ' Variation key is too long; need to shorten it

                        ' First drop the input list
                        retKey = retKey.Replace("I", "")

                        If retKey.Length > clsDPTask.MAX_TASKKEY_LENGTH Then
                            ' Still too long, instead drop the desired string
                            retKey = retKey.Replace("D", "")

                            ' Each pass folds the key down to the longer of str1 and str2. Keys up
                            ' to 510 characters split at 255, so one pass leaves exactly 255 (e.g.
                            ' 300 -> 255 + 45 -> 255). Longer keys are halved first (e.g. 600 ->
                            ' 300 + 300 -> 300, then 255). The loop ends once the key fits the
                            ' 255-character column.
                            Do While retKey.Length > clsDPTask.MAX_TASKKEY_LENGTH
                                Dim splitPosition As Integer = clsDPTask.MAX_TASKKEY_LENGTH
                                If retKey.Length > clsDPTask.MAX_TASKKEY_LENGTH * 2 Then
                                    ' CInt rounds half to even, so a 511-character key splits at
                                    ' 256 and leaves 256 characters for the next pass.
                                    splitPosition = CInt(retKey.Length / 2)
                                End If

                                ' Split retKey into two parts
                                Dim str1 As String = retKey.Substring(0, splitPosition)
                                Dim str2 As String = retKey.Substring(splitPosition)

                                ' Now shorten retKey, using the characters from str1 and str2
                                retKey = ""
                                For iChar As Integer = 0 To Math.Max(str1.Length, str2.Length) - 1
                                    retKey &= TaskVariationKey_CombineChars(str1, str2, iChar)
                                Next

                            Loop
                        End If
                    End If

                    ' Only a built key is cached. When any load fails, "" is returned and nothing
                    ' is stored.
                    If includeParameterKey Then
                        m_TaskVariationKey = retKey
                    Else
                        m_TaskVariationKeyNoParameters = retKey
                    End If

                End If
            End If

            Return retKey
        End Get

    End Property

#End Region

End Class
