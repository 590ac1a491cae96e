Option Explicit On
Option Strict On

Imports System.Reflection
Imports Microsoft.Win32

Partial Friend Class clsDPTask
  Inherits clsDPObject
  Implements IComparable(Of clsDPTask)

  ''' <summary>
  ''' The entries follow ProcessingClassEnum order (clsDPTask.EnumsAndQueries.vb). Reordering or inserting a
  ''' member means changing this array too.
  ''' </summary>
  Public Shared ProcessingClassEnumString As String() = {
    "Preprocessing",
    "Backelimimation",
    "Greedy Search",
    "Project Values"
    }

  ''' <summary>
  ''' This array has eleven entries and follows TaskStateEnum order (clsDPTask.EnumsAndQueries.vb), Unset
  ''' through GarbageCollected: "Started" is Generated_FirstPass, "Paused" Paused_FirstPass,
  ''' "Removed" GarbageCollected. Any state added must keep the array and the enum in step.
  ''' </summary>
  Public Shared TaskStateEnumString As String() = {
      "Unset",
      "Started",
      "Paused",
      "Second Pass",
      "Paused Pass 2",
      "",
      "",
      "Completed",
      "Failed",
      "Invalidated",
      "Removed"
  }


  Public Const Object_ClassNameConst As String = "clsDPTask"
  Public Const Object_ClassFriendlyNameConst As String = "Task"
  Public Const Storage_TableNameConst As String = "Tasks"
  Public Const PREFIX_INTERNAL_DATA_TABLE As String = "TaskOutput_"

  Public Const INITIAL_TARGET_RATIO_LAYER_PES As Double = 0.5
  Public Const PENALTY_IMPROVEMENTDECLINECOUNT As Double = 0.75   'The ImprovementDeclineCount is multiplied by this, and subtracted from 1, to discount rank based on neural results.
  Public Const PENALTY_IMPROVEMENTSCOREUNCHANGED As Integer = 10    'If the ImprovementScore does not change after training, discount the score by this number of epochs of training
  Public Const PENALTY_NOTBESTPARTIALMODEL As Double = 0.05

  Public Const TEMPORAL_WINDOW_MAX_PERCENT_OF_TRAINING_ROWS As Double = 0.5

  Public Const MINIMUM_DELAY_REPEAT_EVOLUTION_IN_SECONDS As Integer = 60
  Public Const MINIMUM_EVOLVE_DOUBLE_VARIATION As Double = 0.001
  Public Const MAX_VARIATIONS_EVOLVE_PARAMETERS As Integer = 1
  Public Const MAX_INCREMENTAL_INPUT_REMOVAL As Integer = 10 'Maximum number of inputs to remove incrementally in an evolution

  Public Const JOGEXPERIMENT_TOPINPUTSTOAVERAGE_MULTIPLIER As Integer = 2
  Public Const JOGEXPERIMENT_TOPINPUTSTOAVERAGE_MINIMUM As Integer = 20
  Public Const JOGEXPERIMENT_ADDITIONAL_TOPOLOGY_WEIGHT As Double = 0.1
  Public Const JOGEXPERIMENT_FIXEDNEURALCONTRIBUTIONTHRESHOLD As Double = 4

  Public Const EVOLVE_SAMPLES_MAXCOLUMNS As Integer = 100   'For evolve sampes, specifies the maximum number of sample columns
  Public Const EVOLVE_SAMPLES_MINPERCENT As Double = 0.1 'For evovle samples, specifies the minimum percentage of samples to use [0-1]; used if we have more than MAXCOLUMNS and MULTIPLIER, times number of columns
  Public Const EVOLVE_SAMPLES_MULTIPLIER As Integer = 2 'We'll use at lest MULTIPLIER x number of actives to train cases not used a second time

  Public Const UPDATEIMPORTANCE_DELAY_INSECONDS As Integer = 60

  Public Const MAX_TASKKEY_LENGTH As Integer = 255
  Public Const TASKKEY_COMBINE_MINCHAR As Integer = 48
  Public Const TASKKEY_COMBINE_MAXCHAR As Integer = 122
  ''' <summary>
  ''' The range is inclusive: 122 - 48 + 1 = 75.
  ''' </summary>
  Public Const TASKKEY_COMBINE_TOTALCHARS As Integer = TASKKEY_COMBINE_MAXCHAR - TASKKEY_COMBINE_MINCHAR + 1

  Public Const MAX_INPUTPROCESSINGDEPTH_BEST As Integer = 0
  Public Const MAX_INPUTPROCESSINGDEPTH_OPTIMAL As Integer = 0
  Public Const MAX_INPUTPROCESSINGDEPTH_EXTENDED As Integer = 1

  Public Const s_ExperimentID As String = "ExperimentID"
  Public Const s_ProjectID As String = "ProjectID"

  Public Const s_TaskState As String = "TaskState"
  Public Const s_DisplayName As String = "DisplayName"
  Public Const s_Importance As String = "Importance"
  Public Const s_RawImportance As String = "RawImportance"
  Public Const s_ImportanceBasisString As String = "ImportanceBasisString"
  Public Const s_ImportanceUpdatePending As String = "ImportanceUpdatePending"
  Public Const s_ImprovementInputDeclineCount As String = "ImprovementInputDeclineCount"
  Public Const s_ImprovementInputScore As String = "ImprovementInputScore"
  Public Const s_ImprovementOutputScore As String = "ImprovementOutputScore"
  Public Const s_ImprovementIsBaseModel As String = "ImprovementIsBaseModel"
  Public Const s_ScorePropagated As String = "ScorePropagated"
  Public Const s_SourceTaskID As String = "SourceTaskID"
  Public Const s_ModelPartialIndex As String = "ModelPartialIndex"
  Public Const s_IsBestTaskForImprovingCombinedModel As String = "IsBestTaskForImprovingCombinedModel"
  Public Const s_IsBestTaskForBestModelSourceTask As String = "IsBestTaskForBestModelSourceTask"
  Public Const s_IsBestTaskForTestingUnderusedInputs As String = "IsBestTaskForTestingUnderusedInputs"
  Public Const s_TaskVariationKey As String = "TaskVariationKey"
  Public Const s_TaskVariationKeyNoParameters As String = "TaskVariationKeyNoParameters"
  Public Const s_ProcessingListItemID As String = "ProcessingListItemID"
  Public Const s_ProcessingDefinitionID As String = "ProcessingDefinitionID"
  Public Const s_ProcessingPriority As String = "Priority"
  Public Const s_SpecialCaseType As String = "SpecialCaseType"

  Public Const s_ProcessingStartTime As String = "ProcessingStartTime"
  Public Const s_ProcessingEndTime As String = "ProcessingEndTime"
  Public Const s_LastCompleteEvolutionTime As String = "LastEvolutionTime"
  Public Const s_LastEmptyEvolutionInputChecksum As String = "LastEmptyEvolutionInputChecksum"
  Public Const s_ProcessingClass As String = "EvolutionClass"
  Public Const s_EvolutionType As String = "EvolutionType"
  Public Const s_EvolutionDescription As String = "EvolutionDescription"
  Public Const s_EvolutionTasksGenerated As String = "EvolutionTasksGenerated"
  Public Const s_SampleBasedPercentageGain As String = "SampleBasedPercentageGain"
  Public Const s_LastImportanceUpdateTime As String = "LastImportanceUpdateTime"

  Protected m_ExperimentID As Integer       'FK from experiment table
  Protected m_ProjectID As Integer          'FK from project table
  Protected m_DisplayName As String
  Protected m_TaskState As TaskStateEnum
  Protected m_Importance As Double
  Protected m_RawImportance As Double
  Protected m_ImportanceBasisString As String
  Protected m_ImportanceUpdatePending As Boolean
  Protected m_ImprovementInputDeclineCount As Integer    'Number of iterations where the score got worse; used to discount rank
  Protected m_ImprovementInputScore As Double
  Protected m_ImprovementOutputScore As Double
  Protected m_ImprovementIsBaseModel As Boolean
  Protected m_ScorePropagated As Boolean
  Protected m_SourceTaskID As Integer        'FK from task table, parent task ID.  For evolved inputs, it's the source, for evolved topology (where the topology modifies to include or exclude neurons), the parent is a model used to create the new topology
  Protected m_ModelPartialIndex As Integer  'One-based index into the model if the type is ModelPartialOutput.  Identifies which partial model is being tested
  Protected m_IsBestTaskForImprovingCombinedModel As Boolean
  Protected m_IsBestTaskForBestModelSourceTask As Boolean
  Protected m_IsBestTaskForTestingUnderusedInputs As Boolean
  Protected m_TaskVariationKey As String
  Protected m_TaskVariationKeyNoParameters As String
  Protected m_ProcessingListItemID As Integer
  Protected m_ProcessingDefinitionID As Integer
  Protected m_ProcessingPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
  Protected m_SpecialCaseType As SpecialCaseTypeEnum

  Protected m_ProcessingStartTime As Date
  Protected m_ProcessingEndTime As Date
  Protected m_LastCompleteEvolutionTime As Date
  Protected m_LastEmptyEvolutionInputChecksum As Integer
  Protected m_LastImportanceUpdateTime As Date
  Protected m_ProcessingClass As ProcessingClassEnum
  Protected m_EvolutionType As EvolutionTypeEnum       'One of several possible types of change we want to make to this task
  Protected m_EvolutionDescription As String           'Describes the change from the SourceTaskID, or other change description
  Protected m_EvolutionTasksGenerated As Integer            'When a task evolves, a number of tasks are generated.  This number varies due to things like variable division.
  Protected m_SampleBasedPercentageGain As Double

  Protected m_ProcessingDefinition As clsDPProcessingDefinition
  Protected m_ProcessingListItem As clsDPProcessingListItem
  Protected m_InputColumns As List(Of clsDPTaskColumn)
  Protected m_DesiredColumns As List(Of clsDPTaskColumn)
  Protected m_OutputColumnsFromAllSubtasks As List(Of clsDPTaskColumn)  'Writable internal column optionally populated when all subtasks are consolidated into one, to store and output the data
  Protected m_Parameters As List(Of clsDPTaskParameter)

  Protected m_Data As clsDPProcessingData

  Protected m_Experiment As clsDPExperiment
  Protected m_Project As clsDPProject
  Protected m_SourceTask As clsDPTask

  Protected m_ImprovementInputDeclineCountBasisString As String
  Protected m_NumberOfTrainingRows As Integer     'Number of rows in the training set (only normalized/prepared training data is stored so caching this number is valuable)
  Protected m_ModelForTask As clsDPModel         'A copy of the upstream model if needed to create a partial scorer task

  Protected m_ProjectLoadedLocally As Boolean           'Set to indicate the this project is instantiated locally, just for this instance.  It can be pointed to by more than one task.
  Protected m_ExperimentLoadedLocally As Boolean           'Set to indicate the this experiment is instantiated locally, just for this instance.  It can be pointed to by more than one task.
  Protected m_SourceTaskLoadedLocally As Boolean           'Set to indicate the this source task is instantiated locally, just for this instance.  It can be pointed to by more than one task.
  Protected m_ProcessingDefinitionLoadedLocally As Boolean           'Set to indicate the this proc def is instantiated locally, just for this instance.  It can be pointed to by more than one task.
  Protected m_ProcessingListItemLoadedLocally As Boolean           'Set to indicate the this list item is instantiated locally, just for this instance.  It can be pointed to by more than one task.

  Protected m_TaskWeights As clsDPTaskWeights

  Protected m_Evolve_CurrentBestModelTaskID As Integer   'ID of the task whose model is currently the best; not necessarily the top task if there is more than one possible input

#Region " Property Implementations "

#End Region

  Public Sub New()
    MyBase.New(False)
  End Sub

  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)
    Storage_Reload(dataWrapper, "")
  End Sub

  Public Sub New(experiment As clsDPExperiment,
                 projectID As Integer,
                 processingDef As clsDPProcessingDefinition,
                 listItem As clsDPProcessingListItem,
                 inputList As List(Of clsDPExperimentColumn),
                 desiredList As List(Of clsDPExperimentColumn),
                 conditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass,
                 Optional modelPartialIndex As Integer = 0,
                 Optional specialCaseType As SpecialCaseTypeEnum = SpecialCaseTypeEnum.None,
                 Optional deferAddToDatabase As Boolean = False,
                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(deferAddToDatabase)
    Dim allOK As Boolean = True
    Dim maxImprovementScore As Double
    Dim inputSequenceCounter As Integer
    Dim exCol As clsDPExperimentColumn

    Try

      m_Experiment = experiment
      ' experiment.ID is read before any check, so experiment must be set. A Nothing experiment
      ' throws here, the Catch below marks the task invalid, and it is not stored.
      m_ExperimentID = CInt(experiment.ID)
      m_ProjectID = projectID
      m_ProcessingDefinition = processingDef
      If processingDef IsNot Nothing Then m_ProcessingDefinitionID = CInt(processingDef.ID) Else m_ProcessingDefinitionID = 0
      m_ProcessingListItem = listItem
      If listItem IsNot Nothing Then m_ProcessingListItemID = CInt(listItem.ID) Else m_ProcessingListItemID = 0
      m_InputColumns = New List(Of clsDPTaskColumn)
      m_DesiredColumns = New List(Of clsDPTaskColumn)
      m_OutputColumnsFromAllSubtasks = New List(Of clsDPTaskColumn)
      m_TaskState = TaskStateEnum.Generated_FirstPass
      m_ModelPartialIndex = modelPartialIndex

      ' An experiment ID of 0 means project processing, and processingDef is not consulted in that
      ' case. Otherwise processingDef must be set, because IsNeuralProcessing is read from it.
      If m_ExperimentID = 0 Then
        m_ProcessingClass = ProcessingClassEnum.ProjectProcessing
      Else
        If processingDef.IsNeuralProcessing Then
          ' For neural definitions inputList must be set, since Count is read here. More than 2
          ' inputs gives back elimination; 2 or fewer gives greedy search.
          If inputList.Count > 2 Then
            m_ProcessingClass = ProcessingClassEnum.Neural_BackElimination
          Else
            m_ProcessingClass = ProcessingClassEnum.Neural_GreedySearch
          End If
        Else
          m_ProcessingClass = ProcessingClassEnum.Preprocessing
        End If
      End If
      m_SpecialCaseType = specialCaseType

      'Figure out the SourceTaskID to use; the one with max past score... 
      'NOTE that if all inputs have a score of zero, then the first column is randomly incorporated, and not given the credit of the rest of the task
      inputSequenceCounter = 1
      m_SourceTaskID = 0
      ' Starting at -1 lets the first column with a score of zero or more win. The strict > keeps
      ' the earliest column on ties. If every score is below -1, SourceTaskID stays 0.
      maxImprovementScore = -1
      If inputList IsNot Nothing Then
        For Each exCol In inputList
          If exCol.ImprovementChainScore > maxImprovementScore Then
            If exCol.SourceTaskID > 0 Then
              m_SourceTaskID = exCol.SourceTaskID
            Else
              ' A column with no source task is recorded by its negated column ID, so a negative
              ' SourceTaskID names an experiment column rather than a task. For example, column 17
              ' with no source task gives -17.
              m_SourceTaskID = CInt(-exCol.ID)
            End If
            maxImprovementScore = exCol.ImprovementChainScore
          End If
          ' Columns are built before Storage_Add further down, so they receive CInt(Me.ID) as it
          ' stands before this task is added.
          m_InputColumns.Add(New clsDPTaskColumn(CInt(Me.ID), exCol, clsDPTaskColumn.UsageTypeEnum.Input, inputSequenceCounter, 0, deferAddToDatabase, connection))
          inputSequenceCounter += 1
        Next
      End If

      If desiredList IsNot Nothing Then
        ' The sequence numbering is one-based and restarts for desired columns. Input 1 and
        ' desired 1 can therefore coexist.
        inputSequenceCounter = 1
        For Each exCol In desiredList
          m_DesiredColumns.Add(New clsDPTaskColumn(CInt(Me.ID), exCol, clsDPTaskColumn.UsageTypeEnum.Desired, inputSequenceCounter, 0, deferAddToDatabase, connection))
          inputSequenceCounter += 1
        Next
      End If

      If listItem IsNot Nothing Then
        ' Without a list item no parameters are set, and the task is treated as mandatory.
        If Not Me.SetParametersToDefault(listItem, conditionInformation, deferAddToDatabase, connection) Then allOK = False
      Else
        m_ProcessingPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory
      End If

      ' A failure in either update marks the task invalid but does not stop the remaining steps.
      If Not Me.UpdateImprovementInputScore(connection, False, False) Then allOK = False

      If Not Me.UpdateImprovementInputDeclineCount(connection, False, False) Then allOK = False

    Catch ex As Exception
      allOK = False
    End Try

    ' An invalid task is never added to storage, whatever deferAddToDatabase says.
    If Not allOK Then
      Me.m_IsValid = False
    Else
      If Not deferAddToDatabase Then
        Me.Storage_Add(connection, "")
      End If
    End If

    ' The condition information is cleared whether or not construction succeeded.
    If conditionInformation IsNot Nothing Then conditionInformation.ClearTaskInformation()
  End Sub

  Public Sub New(sourceTask As clsDPTask,
                 copyReason As CopyReasonEnum,
                 evolutionType As EvolutionTypeEnum,
                 evolutionDescription As String,
                 Optional deferAddToDatabase As Boolean = False,
                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
                 Optional forParameterEvolution As Boolean = False,
                 Optional forProjectStatistics As Boolean = False,
                 Optional overrideProcessingListItem As clsDPProcessingListItem = Nothing,
                 Optional sourceConditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass = Nothing,
                 Optional specialCaseType As SpecialCaseTypeEnum = SpecialCaseTypeEnum.None,
                 Optional sampleBasedGain As Double = 0)
    MyBase.New(deferAddToDatabase)
    Dim allOK As Boolean = True

    If Not Copy(sourceTask, copyReason, connection) Then
      allOK = False
    End If
    ' m_SourceTask always becomes sourceTask, whatever Copy set. m_SourceTaskID keeps the value
    ' Copy assigned.
    m_SourceTask = sourceTask
    m_EvolutionType = evolutionType
    m_EvolutionDescription = evolutionDescription
    m_SpecialCaseType = specialCaseType
    m_SampleBasedPercentageGain = sampleBasedGain

    ' A topology evolution resets the cached training row count to 0.
    If evolutionType = EvolutionTypeEnum.Topology Then m_NumberOfTrainingRows = 0

    If forProjectStatistics Then
      ' An experiment ID of 0 with ProjectProcessing matches the rule the experiment-based
      ' constructor uses.
      m_ExperimentID = 0
      m_Experiment = Nothing
      m_ProcessingClass = ProcessingClassEnum.ProjectProcessing
    Else
      m_Experiment = sourceTask.m_Experiment
    End If

    If overrideProcessingListItem IsNot Nothing Then
      Me.m_ProcessingDefinitionID = overrideProcessingListItem.ProcessingDefinitionID
      ' Only the definition ID is taken from the override. The definition object copied from
      ' sourceTask is dropped so it cannot disagree with the new ID.
      m_ProcessingDefinition = Nothing
      Me.m_ProcessingListItemID = CInt(overrideProcessingListItem.ID)
      m_ProcessingListItem = overrideProcessingListItem
      ' The parameters copied from sourceTask are discarded before the defaults for the override
      ' list item are applied.
      m_Parameters = Nothing
      If Not Me.SetParametersToDefault(overrideProcessingListItem, sourceConditionInformation, deferAddToDatabase, connection) Then allOK = False
    End If

    If Not UpdateImprovementInputScore(connection, False, False) Then allOK = False
    If Not UpdateImprovementInputDeclineCount(connection, False, False) Then allOK = False

    If Not allOK Then
      Me.m_IsValid = False
    Else
      If Not deferAddToDatabase Then
        Me.Storage_Add(connection, "")
      End If
    End If

    ' The condition information is cleared on success and on failure alike.
    If sourceConditionInformation IsNot Nothing Then sourceConditionInformation.ClearTaskInformation()
  End Sub

  Public Overrides Function Clear() As Boolean
    Dim allOK As Boolean

    allOK = Clear_Object()

    m_ExperimentID = 0
    m_ProjectID = 0

    m_ProcessingListItemID = 0
    m_ProcessingDefinitionID = 0

    m_TaskState = TaskStateEnum.Unset
    m_Importance = 0
    m_RawImportance = 0
    m_ImportanceBasisString = ""
    m_ImportanceUpdatePending = False
    m_ImprovementInputDeclineCount = 0
    m_ImprovementInputScore = 0
    m_ImprovementOutputScore = 0
    m_ImprovementIsBaseModel = False
    ' A cleared task counts its score as already propagated.
    m_ScorePropagated = True
    m_SourceTaskID = 0
    m_ModelPartialIndex = 0
    m_IsBestTaskForImprovingCombinedModel = False
    m_IsBestTaskForBestModelSourceTask = False
    m_IsBestTaskForTestingUnderusedInputs = False
    m_TaskVariationKey = ""
    m_TaskVariationKeyNoParameters = ""
    m_DisplayName = ""
    m_ProcessingPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused
    m_SpecialCaseType = SpecialCaseTypeEnum.None
    ' #12/30/1899# is the OLE Automation zero date and marks these times as unset.
    m_ProcessingStartTime = #12/30/1899#
    m_ProcessingEndTime = #12/30/1899#
    m_LastCompleteEvolutionTime = #12/30/1899#
    m_LastImportanceUpdateTime = #12/30/1899#
    m_LastEmptyEvolutionInputChecksum = 0

    m_DesiredColumns = Nothing
    m_InputColumns = Nothing
    m_OutputColumnsFromAllSubtasks = Nothing
    m_ProcessingDefinition = Nothing
    m_ProcessingListItem = Nothing
    m_Parameters = Nothing

    m_Data = Nothing

    m_Experiment = Nothing
    m_SourceTask = Nothing
    ' A cleared task falls back to Preprocessing, the first member of the enum.
    m_ProcessingClass = ProcessingClassEnum.Preprocessing
    m_EvolutionDescription = ""
    m_EvolutionType = EvolutionTypeEnum.None
    m_EvolutionTasksGenerated = 0
    m_NumberOfTrainingRows = 0

    m_ModelForTask = Nothing

    m_ProjectLoadedLocally = False
    m_ExperimentLoadedLocally = False
    m_SourceTaskLoadedLocally = False
    m_ProcessingDefinitionLoadedLocally = False
    m_ProcessingListItemLoadedLocally = False

    m_Evolve_CurrentBestModelTaskID = 0

    m_SampleBasedPercentageGain = 0

    Return allOK
  End Function

  Public Function ClearTaskVariationKey() As Boolean
    Dim allOK As Boolean = True
    m_TaskVariationKey = ""
    m_TaskVariationKeyNoParameters = ""

    Return allOK
  End Function

  ''' <summary>
  ''' Ordering is by descending importance; otherTask must not be Nothing. For example, Me at 0.8
  ''' and other at 0.3 gives Math.Sign(-0.5) = -1, so Me sorts first. A NaN importance makes
  ''' Math.Sign throw ArithmeticException.
  ''' </summary>
  Public Function CompareTo(ByVal otherTask As clsDPTask) As Integer Implements IComparable(Of clsDPTask).CompareTo
    'Sort the tasks by importance, highest first
    Return Math.Sign(otherTask.m_Importance - Me.m_Importance)
  End Function

  ''' <summary>
  ''' Returns False when otherTask is Nothing, when StartCopy or EndCopy fails, or when an exception
  ''' occurs. GenerateFailMessage is called on every path.
  ''' </summary>
  Public Function Copy(otherTask As clsDPTask, copyReason As clsDPObject.CopyReasonEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim allOK As Boolean = True
    ' The activity text names the current step and is passed into the exception message, which
    ' helps locate a failure.
    Dim activity As String = ""
    Dim errMsg As String = ""

    If otherTask IsNot Nothing Then
      If Copy_StartCopy(otherTask, copyReason) Then
        'copyReason cases:
        '   If we are creating a seed from a sibling, copy the columns and parameters, set the task state to pass 1 and the source task to the sibling
        '   If we are exact copying the task, as in a locator or for display, copy the actual fields (not initial state).
        activity = "init"
        Try
          m_ExperimentID = otherTask.m_ExperimentID
          m_Experiment = otherTask.m_Experiment
          m_ProjectID = otherTask.m_ProjectID
          m_Project = otherTask.m_Project
          m_ProcessingDefinitionID = otherTask.m_ProcessingDefinitionID
          m_ProcessingDefinition = otherTask.m_ProcessingDefinition
          m_ProcessingListItemID = otherTask.m_ProcessingListItemID
          m_ProcessingListItem = otherTask.m_ProcessingListItem
          m_ProcessingPriority = otherTask.m_ProcessingPriority
          m_ModelPartialIndex = otherTask.m_ModelPartialIndex
          m_ProcessingClass = otherTask.m_ProcessingClass
          m_EvolutionDescription = otherTask.m_EvolutionDescription
          m_NumberOfTrainingRows = otherTask.m_NumberOfTrainingRows
          ' A seed from a sibling keeps its own special case type. Every other copy reason takes
          ' the sibling's.
          If copyReason <> CopyReasonEnum.CreateSeedFromSibling Then
            m_SpecialCaseType = otherTask.m_SpecialCaseType
          End If

          If copyReason = CopyReasonEnum.CreateSeedFromSibling Then
            activity = "create seed from sibling"
            ' A seed points back at the sibling itself and restarts at the first pass, rather than
            ' inheriting the sibling's state, importance or source.
            m_SourceTaskID = CInt(otherTask.ID)
            m_SourceTask = otherTask
            m_TaskState = TaskStateEnum.Generated_FirstPass

            activity = "LoadColumns"
            ' The sibling's columns are reloaded from storage first, so the copy reflects stored
            ' columns rather than the sibling's in-memory lists. If the load fails, the copy fails
            ' and parameters are not copied.
            If otherTask.Storage_LoadColumns(connection, False) Then
              activity = "Copy inputs"
              If otherTask.m_InputColumns IsNot Nothing Then
                m_InputColumns = New List(Of clsDPTaskColumn)
                For Each otherColumn As clsDPTaskColumn In otherTask.m_InputColumns
                  ' Each column and parameter is copied into a new object, so the seed never
                  ' shares column or parameter instances with the sibling.
                  m_InputColumns.Add(New clsDPTaskColumn(otherColumn, copyReason, True, connection))
                Next
              End If
              activity = "Copy desired"
              If otherTask.m_DesiredColumns IsNot Nothing Then
                activity = "New desired"
                m_DesiredColumns = New List(Of clsDPTaskColumn)
                activity = "For desired"
                For Each otherColumn As clsDPTaskColumn In otherTask.m_DesiredColumns
                  activity = "Add desired"
                  m_DesiredColumns.Add(New clsDPTaskColumn(otherColumn, copyReason, True, connection))
                Next
              End If
            Else
              allOK = False
              errMsg = "Load columns failed."
            End If

            If allOK Then
              activity = "LoadParameters"
              If otherTask.Storage_LoadParameters(connection) Then
                activity = "Copy parameters"
                If otherTask.m_Parameters IsNot Nothing Then
                  m_Parameters = New List(Of clsDPTaskParameter)
                  For Each otherParameter As clsDPTaskParameter In otherTask.m_Parameters
                    m_Parameters.Add(New clsDPTaskParameter(otherParameter, copyReason, True, connection))
                  Next
                End If
              Else
                allOK = False
                errMsg = "Load parameters failed."
              End If
            End If

          Else
            ' Columns and parameters are not copied in this branch, so this object keeps whatever
            ' lists it already held.
            activity = "Direct copy"
            m_SourceTaskID = otherTask.m_SourceTaskID
            m_SourceTask = otherTask.m_SourceTask
            m_TaskState = otherTask.m_TaskState
            m_Importance = otherTask.m_Importance
            m_RawImportance = otherTask.m_RawImportance
            m_ImportanceBasisString = otherTask.m_ImportanceBasisString
            m_ImportanceUpdatePending = otherTask.m_ImportanceUpdatePending
            m_IsBestTaskForImprovingCombinedModel = otherTask.m_IsBestTaskForImprovingCombinedModel
            m_IsBestTaskForBestModelSourceTask = otherTask.m_IsBestTaskForBestModelSourceTask
            m_IsBestTaskForTestingUnderusedInputs = otherTask.m_IsBestTaskForTestingUnderusedInputs

          End If

          activity = "ClearTaskVariationKey"
          ' The variation keys are never carried over by a copy, for either copy reason.
          If Not Me.ClearTaskVariationKey Then
            allOK = False
            errMsg = "ClearTaskVariationKey failed."
          End If

        Catch ex As Exception
          allOK = False
          errMsg = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod, activity, "")
        Finally
          ' EndCopy sits in Finally so that it always pairs with a successful StartCopy, even
          ' after an exception.
          If Not Copy_EndCopy(otherTask) Then
            allOK = False
            errMsg = "EndCopy failed."
          End If
        End Try

      Else
        allOK = False
        errMsg = "StartCopy failed."
      End If
    Else
      allOK = False
      errMsg = "otherTask unset."
    End If
    Me.GenerateFailMessage(allOK, MethodBase.GetCurrentMethod, errMsg, "")

    Copy = allOK
  End Function

  ''' <summary>
  ''' The base release runs first. Any exception stops the remaining releases and makes the result
  ''' False.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean
    Dim result As Boolean
    Dim tmpProcessingData As clsDPProcessingData
    Dim tmpExperiment As clsDPExperiment
    Dim tmpProject As clsDPProject
    Dim tmpProcessingDefinition As clsDPProcessingDefinition
    Dim tmpProcessingListItem As clsDPProcessingListItem
    Dim tmpSourceTask As clsDPTask
    Dim tmpInputColumn As clsDPTaskColumn
    Dim tmpDesiredColumn As clsDPTaskColumn
    Dim tmpOutputColumnFromAllSubtasks As clsDPTaskColumn
    Dim tmpParameter As clsDPTaskParameter
    Dim tmpTaskWeights As clsDPTaskWeights

    Dim ex As Exception

    result = MyBase.ReleaseResources

    Try
      If Me.m_Data IsNot Nothing Then
        ' Each reference is cleared before its release call, so this task stops referencing the
        ' object even if the release fails.
        tmpProcessingData = Me.m_Data
        m_Data = Nothing
        ' The processing data is always released, with this task passed as the releasing owner.
        If Not tmpProcessingData.ReleaseResources(Me) Then result = False
      End If

      If Me.m_Experiment IsNot Nothing Then
        tmpExperiment = Me.m_Experiment
        Me.m_Experiment = Nothing
        ' A shared object that was not loaded locally may still be used by other tasks, so it is
        ' only dropped here and not released.
        If Me.m_ExperimentLoadedLocally Then
          If Not tmpExperiment.ReleaseResources Then result = False
          Me.m_ExperimentLoadedLocally = False
        End If
      End If

      If Me.m_Project IsNot Nothing Then
        tmpProject = Me.m_Project
        Me.m_Project = Nothing
        If Me.m_ProjectLoadedLocally Then
          If Not tmpProject.ReleaseResources Then result = False
          Me.m_ProjectLoadedLocally = False
        End If
      End If

      If Me.m_ProcessingDefinition IsNot Nothing Then
        tmpProcessingDefinition = Me.m_ProcessingDefinition
        Me.m_ProcessingDefinition = Nothing
        If Me.m_ProcessingDefinitionLoadedLocally Then
          If Not tmpProcessingDefinition.ReleaseResources Then result = False
          Me.m_ProcessingDefinitionLoadedLocally = False
        End If
      End If

      If Me.m_ProcessingListItem IsNot Nothing Then
        tmpProcessingListItem = Me.m_ProcessingListItem
        Me.m_ProcessingListItem = Nothing
        If Me.m_ProcessingListItemLoadedLocally Then
          If Not tmpProcessingListItem.ReleaseResources Then result = False
          Me.m_ProcessingListItemLoadedLocally = False
        End If
      End If

      If Me.m_SourceTask IsNot Nothing Then
        tmpSourceTask = Me.m_SourceTask
        Me.m_SourceTask = Nothing
        If Me.m_SourceTaskLoadedLocally Then
          If Not tmpSourceTask.ReleaseResources Then result = False
          Me.m_SourceTaskLoadedLocally = False
        End If
      End If

      ' Columns, parameters and task weights belong to this task, so they are always released.
      If Me.m_InputColumns IsNot Nothing Then
        For Each tmpInputColumn In Me.m_InputColumns
          If Not tmpInputColumn.ReleaseResources Then result = False
        Next
        Me.m_InputColumns = Nothing
      End If

      If Me.m_DesiredColumns IsNot Nothing Then
        For Each tmpDesiredColumn In Me.m_DesiredColumns
          If Not tmpDesiredColumn.ReleaseResources Then result = False
        Next
        Me.m_DesiredColumns = Nothing
      End If

      If Me.m_OutputColumnsFromAllSubtasks IsNot Nothing Then
        For Each tmpOutputColumnFromAllSubtasks In Me.m_OutputColumnsFromAllSubtasks
          If Not tmpOutputColumnFromAllSubtasks.ReleaseResources Then result = False
        Next
        Me.m_OutputColumnsFromAllSubtasks = Nothing
      End If

      If Me.m_Parameters IsNot Nothing Then
        For Each tmpParameter In Me.m_Parameters
          If Not tmpParameter.ReleaseResources Then result = False
        Next
        Me.m_Parameters = Nothing
      End If


      If Me.m_TaskWeights IsNot Nothing Then
        tmpTaskWeights = Me.m_TaskWeights
        Me.m_TaskWeights = Nothing
        If Not tmpTaskWeights.ReleaseResources Then result = False
      End If

    Catch ex
      result = False
    End Try
    Return result

  End Function

#Region " IDataObject "

  Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
    Get
      Return ObjectClassIDEnum.Task
    End Get
  End Property

  Public Overrides ReadOnly Property Object_ClassName() As String
    Get
      Return Object_ClassNameConst
    End Get
  End Property

  Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
    Get
      Return Object_ClassFriendlyNameConst
    End Get
  End Property

  Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
    Get
      Dim result As String = Me.ReportString
      ' The "Task: " prefix is added only when the text is meant for email.
      If includeTypeForEmail Then result = "Task: " & result
      Return result
    End Get
  End Property

  Public Overrides ReadOnly Property ReportString As String
    Get
      ' An empty display name falls back to the ID, for example "Task #42".
      If Me.DisplayName <> "" Then
        Return Me.DisplayName
      Else
        Return "Task #" & CStr(m_ID)
      End If
    End Get
  End Property

#End Region


End Class
